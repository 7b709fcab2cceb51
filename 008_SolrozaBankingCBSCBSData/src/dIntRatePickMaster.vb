' Reads and saves IntRatePickMaster rows by code through the inherited DataCommon helpers,
' rethrowing failures through LANVOVEXError with gModuleName.
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dIntRatePickMaster
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIntRatePickMaster"

    Protected Const TableName As String = "IntRatePickMaster"

    Public Function GetRecord(ByRef PrimKey As String, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try

            Dim sSql As String
            If IsNothing(sQuery) Then
                ' Upper-casing both sides makes the match case-insensitive, so "ab1" finds a
                ' stored "AB1"; apostrophes are doubled to keep the key one literal. A supplied
                ' sQuery replaces this text.
                sSql = dbHelper.GetSelectQuery(TableName) & " where UPPER(code) = '" & PrimKey.ToUpper.Replace("'", "''") & "' "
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

End Class
