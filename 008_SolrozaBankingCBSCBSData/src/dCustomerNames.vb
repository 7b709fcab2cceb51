' Reads and saves CustomerNames rows through the inherited DataCommon helpers, and each method
' rethrows failures through LANVOVEXError.
Option Explicit On
Option Strict On

Imports Solroza.Banking.CBS.Enums

Public Class dCustomerNames
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
    Const TableName As String = "CustomerNames"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerNames"

    ''' <summary>
    ''' A caller may pass its own query in sQuery. When it is blank, the default query by code is
    ''' built, and because the parameter is ByRef, it is written back to the caller's variable.
    ''' </summary>
    Public Function GetRecord(ByVal CustomerCode As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where code = " & CustomerCode
            End If
            Return Me.OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Saves all pending changes in dt as they are, with no key numbers assigned here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bSuccess As Boolean = False
        Try
            bSuccess = Me.UpdateDataTable(dt, True)
        Catch ex As Exception
            bSuccess = False
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return bSuccess
    End Function
End Class
