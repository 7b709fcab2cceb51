' Reads and saves a customer's CustAdditionalInfo rows through the DataCommon helpers, building a
' select by customer code unless the caller passes its own query.
Imports System.Data
Imports System.Data.OracleClient

Public Class dCustAdditonalInfo
    Inherits DataCommon

    Const TableName As String = "CustAdditionalInfo"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustAdditonalInfo"

    Public Function GetRecord(ByVal CustomerCode As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' sQuery is ByRef, so when it is blank the built query is handed back to the caller; a
            ' non-blank query is run as given and CustomerCode is ignored.
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where code = " & CustomerCode
            End If
            Dim dt As DataTable = OpenDataTable(sQuery, TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim res As Boolean = False

        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            res = False
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function
End Class
