' Reads and saves the markaccloseparameter rows for one account type and currency: GetRecord loads
' them into a DataTable that the caller edits and then hands back to InsertUpdateRecord to write.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Imports System.Data
Imports System.Data.OracleClient
Public Class dMarkAcCloseParameter
    Inherits DataCommon
    Private Const TableName As String = "markaccloseparameter"

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dmarkaccloseparameter"

    Public Function GetRecord(ByVal acType As Integer, ByVal currencyCode As String) As DataTable
        Dim sQuery As String = ""
        Try
            ' Single quotes in the currency code are doubled so the value stays inside the SQL
            ' literal; the account type is an integer and goes into the text unquoted.
            sQuery = "Select * from markaccloseparameter" & _
                " where actype= " & acType & " and currency='" & Replace(currencyCode, "'", "''") & "'"
            Return OpenDataTable(sQuery, TableName, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetRecord", gModuleName, True)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class
