' Reads and saves rows of the DelCnlHORights table through the DataCommon base helpers, and
' rethrows any failure wrapped by LANVOVEXError with the method and module name. GetRecord returns
' either the whole table or the rows of a caller's own query.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS

Public Class dDelCnlHoRight
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDelCnlHoRight"
    Protected Const TableName As String = "DelCnlHORights"

    Public Function GetRecord(Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim qry As String
            ' A query of only spaces counts as empty, so it also falls back to selecting every
            ' row.
            If sQuery.Trim = "" Then
                ' With no sQuery, all rows are returned.
                qry = dbHelper.GetSelectQuery("DelCnlHORights")
            Else
                ' The caller's query is run as given, so its result need not come from this table.
                qry = sQuery
            End If

            Return OpenDataTable(qry, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Saves the rows as they stand; no key is assigned here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
