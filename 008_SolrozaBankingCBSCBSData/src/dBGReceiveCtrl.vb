' Reads and saves the BGReceiveCtrl table through the shared DataCommon helpers, and rethrows
' failures wrapped by LANVOVEXError.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dBGReceiveCtrl
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBGReceiveCtrl"
    Protected Const TableName As String = "BGReceiveCtrl"

    ''' <summary>
    ''' Unlike dBGReceive.GetRecord, there is no key, so a blank sQuery reads every row of
    ''' BGReceiveCtrl.
    ''' </summary>
    Public Function GetRecord(Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strQuery As String
        Try
            If sQuery.Trim = "" Then
                strQuery = dbHelper.GetSelectQuery(TableName)
            Else
                strQuery = sQuery
            End If
            Return (OpenDataTable(strQuery, dt, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Assigns no Auto value, so rows go to UpdateDataTable exactly as the caller filled them.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return (UpdateDataTable(dt))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
End Class
