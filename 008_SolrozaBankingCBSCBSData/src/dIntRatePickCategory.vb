' Looks up and saves IntRatePickCategory rows, matching codes case-insensitively by upper-casing
' both the column and the argument. GetCategoryForCode uses SearchBasisEnum to pick the column to
' match, or cuts the category key out of a longer code. Failures are rethrown through
' LANVOVEXError.
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dIntRatePickCategory
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIntRatePickCategory"

    Protected Const TableName As String = "IntRatePickCategory"

    Public Function GetRecord(ByRef PrimKey As String, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim sSql As String
            If IsNothing(sQuery) Then
                ' Apostrophes in PrimKey are doubled so the key stays one SQL literal; PrimKey is
                ' passed ByRef but left unchanged.
                sSql = dbHelper.GetSelectQuery(TableName) & " where UPPER(PKCategory) = '" & PrimKey.ToUpper.Replace("'", "''") & "' "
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
    ''' The default CodeNumber, and any basis not handled below, adds no where clause, so the whole
    ''' table is returned.
    ''' </summary>
    Public Function GetCategoryForCode(ByVal pCode As String, Optional pSearchBaisis As SearchBasisEnum = SearchBasisEnum.CodeNumber) As DataTable
        Try
            Dim sSql As String
            Dim FindCode As String
            sSql = dbHelper.GetSelectQuery(TableName) & " "
            If pSearchBaisis = SearchBasisEnum.FETCH_BY_COMMONCODE Then
                sSql = sSql & " where UPPER(FKCode) = '" & pCode.ToUpper.Replace("'", "''") & "' "
            ElseIf pSearchBaisis = SearchBasisEnum.FETCH_BY_BASICKEY Then
                sSql = sSql & " where UPPER(PKCategory) = '" & pCode.ToUpper.Replace("'", "''") & "' "
            ElseIf pSearchBaisis = SearchBasisEnum.FETCH_BY_FULLKEY Then
                ' Mid is 1-based, so this takes four characters from the sixth: "AB12CXYZW9" gives
                ' "XYZW". A code of five characters or fewer gives an empty string.
                FindCode = Mid(pCode, 6, 4)
                sSql = sSql & " where UPPER(PKCategory) = '" & FindCode.ToUpper.Replace("'", "''") & "' "
            End If

            GetCategoryForCode = OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCategoryForCode", gModuleName)
        End Try
    End Function

End Class
