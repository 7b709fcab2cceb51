' Fetches DeliveryChannelRights rows for one account number and saves edited tables back through
' UpdateDataTable.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS

Public Class dDeliveryChannelRights
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDeliveryChannelRights"
    Protected Const TableName As String = "DeliveryChannelRights"

    ''' <summary>
    ''' pAcno is appended as " where AcNo = " followed by the number, unless a non-blank sQuery
    ''' replaces the whole query.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Double, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim qry As String
            If sQuery.Trim = "" Then
                qry = dbHelper.GetSelectQuery(TableName) & " where AcNo = " & pAcno
            Else
                qry = sQuery
            End If

            Return OpenDataTable(qry, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' No key values are assigned here, so rows reach UpdateDataTable exactly as the caller filled
    ''' them.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
End Class
