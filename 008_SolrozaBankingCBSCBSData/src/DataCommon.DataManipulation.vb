' Runs a SQL query into a new DataTable through the class's shared connection and adapter helpers,
' either directly or with the reporting-server flag set while the query runs. On failure, the
' server, database and table name are attached to the exception before it is rethrown through
' LANVOVEXError, and the connection is closed afterwards unless the caller asks to keep it.
Option Explicit On

Imports System.Data.Common
Imports System.Data.OracleClient

Partial Public Class DataCommon

#Region "Methods that returns Values"

#Region "Fetching data"

    ''' <summary>
    ''' Passing pCloseConn as False leaves the connection open, so the caller can run more queries
    ''' on it and must close it later.
    ''' </summary>
    Protected Function OpenDataTableForErrorLog(strSQL As String, Optional ByVal TableName As String = "",
                                                Optional ByVal pCloseConn As Boolean = True) As DataTable
        Dim rsData As DbDataAdapter
        Dim pdtTable As New DataTable
        Try
            cnOpen()
            rsData = GetDataAdapter(strSQL)
            rsData.Fill(pdtTable)
            ' A blank TableName keeps the DataTable's default name.
            If TableName.Trim <> "" Then
                pdtTable.TableName = TableName
            End If
            Return pdtTable
        Catch ex As Exception
            ' Only the data source and database name are recorded, not the full connection string.
            If Not Conn Is Nothing AndAlso Not String.IsNullOrEmpty(Conn.ConnectionString) Then
                ex.Data.Add("ConnString", "Server=" & Conn.DataSource & ";" & "Database=" & Conn.Database)
            End If
            ex.Data.Add("TableName", TableName)
            Throw LANVOVEXError(ex, "OpenDataTable", "DataCommon", False)
        Finally
            If pCloseConn Then cnClose()
            If Not rsData Is Nothing Then
                rsData.Dispose()
            End If
            rsData = Nothing
            ' Clearing the local does not affect the caller, because Return has already captured
            ' the table reference before Finally runs.
            pdtTable = Nothing
        End Try
    End Function

    Protected Function OpenDataTableForReportingServer(strSQL As String, Optional ByVal TableName As String = "",
                                                Optional ByVal pCloseConn As Boolean = True) As DataTable
        Dim rsData As DbDataAdapter
        Dim pdtTable As New DataTable
        Try
            ' The flag is a class field, so it is cleared in Finally to keep it set for this call
            ' only, even when the query fails.
            blnUseReportingServer = True
            cnOpen()
            rsData = GetDataAdapter(strSQL)
            rsData.Fill(pdtTable)
            If TableName.Trim <> "" Then
                pdtTable.TableName = TableName
            End If
            Return pdtTable
        Catch ex As Exception
            If Not Conn Is Nothing AndAlso Not String.IsNullOrEmpty(Conn.ConnectionString) Then
                ex.Data.Add("ConnString", "Server=" & Conn.DataSource & ";" & "Database=" & Conn.Database)
            End If
            ex.Data.Add("TableName", TableName)
            Throw LANVOVEXError(ex, "OpenDataTableForReportingServer", "DataCommon", True)
        Finally
            blnUseReportingServer = False
            If pCloseConn Then cnClose()
            If Not rsData Is Nothing Then
                If Not rsData.SelectCommand Is Nothing Then
                    ' Unlike the error-log variant, this path also disposes the adapter's select
                    ' command.
                    rsData.SelectCommand.Dispose()
                End If
                rsData.Dispose()
            End If
            rsData = Nothing
        End Try
    End Function
#End Region

#End Region
End Class
