' Reads and saves DocumentDetails rows for one account and limit number through the DataCommon
' helpers, with failures rethrown via LANVOVEXError under this module's name.
Imports System.Data

Public Class dDocumentDetails
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDocumentDetails"

    Protected Const TableName As String = "DocumentDetails"

    Public Function GetRecord(ByRef AccountNumber As Double, ByRef LimitNo As Short,
                                Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim sQry As String
            ' A non-blank sQuery replaces the Acno and LimitNumber filter. A Nothing sQuery makes
            ' Trim throw, and the error is rethrown.
            If sQuery.Trim = "" Then
                sQry = dbHelper.GetSelectQuery(TableName) & " Where Acno=" & AccountNumber & " And LimitNumber=" & LimitNo

            Else
                sQry = sQuery
            End If
            GetRecord = OpenDataTable(sQry, dt, TableName)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try

            ' The edited table goes to UpdateDataTable as is; no keys are assigned here.
            InsertUpdateRecord = UpdateDataTable(dt)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

End Class
