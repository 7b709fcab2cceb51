' Reads and saves KPI master rows in KPIMst, treating Status 9 as deleted. DeleteRecord sets that
' status, and GetRecord and GetList both skip such rows. InsertUpdateRecord gives new rows codes
' from GetNextAutoNo when it saves them.
Imports System.Data

Public Class dKPIMst
    Inherits DataCommon

#Region "Class Level Variables & Constants"
    Private Const TableName As String = "KPIMst"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dKPIMst"
#End Region


    Public Function GetRecord(ByVal pCode As Long) As DataTable
        Dim dt As DataTable = Nothing
        Try
            ' The function name from GetIsNullForSQL wraps Status with a default of 0, so rows
            ' with a null Status still pass the filter.
            Dim sQuery As String = "SELECT *  FROM {0} WHERE Code={1} AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            sQuery = String.Format(sQuery, TableName, pCode)
            dt = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return dt
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bResult As Boolean = False
        Dim nextCode As Long
        Try
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' The next number is fetched only at the first Added row, so a save without
                    ' new rows makes no lookup. Later new rows count on from it, for example 7, 8,
                    ' 9.
                    If nextCode = 0 Then
                        nextCode = GetNextAutoNo(TableName, "Code")
                    End If
                    dr("Code") = nextCode
                    nextCode = nextCode + 1
                End If
            Next
            bResult = UpdateDataTable(dt)
            InsertUpdateRecord = bResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim sQuery As String = String.Format("SELECT * FROM {0} WHERE " & GetIsNullForSQL() & "(Status,0) <> 9 ORDER BY Code", TableName)
            dt = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return dt
    End Function
    Public Function DeleteRecord(ByVal pCode As Integer) As Boolean
        Try
            ' The row is marked deleted instead of removed, so its Code stays in the table and any
            ' KPIEntry rows under it remain.
            Dim sSql = "update KPIMst set status = 9 where Code = " & pCode & " "
            ExecuteQuery(sSql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function
End Class
