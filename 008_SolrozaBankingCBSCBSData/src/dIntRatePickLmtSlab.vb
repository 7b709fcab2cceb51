' Looks up and saves IntRatePickLmtSlab rows, matching keys case-insensitively with doubled
' apostrophes. GetLimitForCode uses SearchBasisEnum to match FKSlab or PKLmtSlab directly, take
' one character of a longer code as the slab key, or match FKSlab by prefix. Failures are rethrown
' through LANVOVEXError.
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dIntRatePickLmtSlab
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIntRatePickLmtSlab"

    Protected Const TableName As String = "IntRatePickLmtSlab"

    Public Function GetRecord(ByRef PrimKey As String, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim sSql As String
            If IsNothing(sQuery) Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where UPPER(PKLmtSlab) = '" & PrimKey.ToUpper.Replace("'", "''") & "' "
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The default CodeNumber, and any basis not handled below, adds no where clause, so every slab
    ''' row is returned.
    ''' </summary>
    Public Function GetLimitForCode(ByVal pCode As String, Optional pSearchBaisis As SearchBasisEnum = SearchBasisEnum.CodeNumber) As DataTable
        Try
            Dim sSql As String
            Dim FindCode As String
            sSql = dbHelper.GetSelectQuery(TableName) & " "
            If pSearchBaisis = SearchBasisEnum.FETCH_BY_COMMONCODE Then
                sSql = sSql & " where UPPER(FKSlab) = '" & pCode.ToUpper.Replace("'", "''") & "' "
            ElseIf pSearchBaisis = SearchBasisEnum.FETCH_BY_BASICKEY Then
                sSql = sSql & " where UPPER(PKLmtSlab) = '" & pCode.ToUpper.Replace("'", "''") & "' "
            ElseIf pSearchBaisis = SearchBasisEnum.FETCH_BY_FULLKEY Then
                ' Takes only the fifteenth character: "ABCDEFGHIJKLMNOP" gives "O". A code shorter
                ' than fifteen characters gives an empty key.
                FindCode = Mid(pCode, 15, 1)
                sSql = sSql & " where UPPER(PKLmtSlab) = '" & FindCode.ToUpper.Replace("'", "''") & "' "
            ElseIf pSearchBaisis = SearchBasisEnum.CustomerNoNumber Then
                ' Uses the first five characters as a LIKE prefix: "12345678" matches every FKSlab
                ' starting with "12345". A % or _ in those characters also acts as a wildcard.
                FindCode = Left(pCode, 5)
                sSql = sSql & " where UPPER(FKSlab) like '" & FindCode.ToUpper.Replace("'", "''") & "%' "
            End If

            GetLimitForCode = OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitForCode", gModuleName)
        End Try
    End Function


End Class
