' Reads and closes login records in the LoginLog table for a terminal and user pair, on Oracle or
' another server as chosen by DBType from the inherited DataCommon. The per-terminal GetRecord
' overload and UpdateLoginLog both act on the row with the highest Auto for that pair, so they see
' the same latest session. Queries are built as SQL text, and every method passes its errors
' through basGen.LANVOVEXError before rethrowing.
Imports System.Data
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Public Class dLogInHistory
    Inherits DataCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLogInHistory"
    Private Const TableName As String = "LoginLog"

    ''' <summary>
    ''' When sQuery is given, it is used as the whole query text and RecordNumber is ignored;
    ''' otherwise the single row whose auto equals RecordNumber is read.
    ''' </summary>
    Public Function GetRecord(ByRef RecordNumber As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            GetRecord = OpenDataTable(If(IsNothing(sQuery), "select " & dbHelper.GetFieldNames(TableName) & " from LoginLog where auto = " & RecordNumber, CStr(sQuery)), TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetRecord(ByVal pTerminalNo As Integer, ByVal pUserID As Integer) As DataTable
        Try
            Dim sQuery As String
            ' Both branches return at most the latest row for the pair: Oracle wraps the ordered
            ' query and keeps RowNum 1, and the other form uses TOP 1; with Auto values 7 and 12,
            ' both give the 12 row, and no match gives an empty table.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sQuery = "SELECT * FROM (SELECT " & dbHelper.GetFieldNames(TableName) & " FROM LoginLog WHERE TerminalNo = " & pTerminalNo & " AND UserID=" & pUserID & _
                           " ORDER BY Auto DESC) WHERE RowNum < 2"
            Else
                sQuery = "SELECT TOP 1 " & dbHelper.GetFieldNames(TableName) & " FROM LoginLog WHERE TerminalNo = " & pTerminalNo & " AND UserID=" & pUserID & _
                           " ORDER BY Auto DESC"
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function UpdateLoginLog(ByVal pTerminalNo As Integer, ByVal pUserID As Integer) As Boolean
        Try
            ' The end time comes from the database clock (sysdate or getdate()), and only the
            ' max(auto) row for the pair is changed; True is returned even when no row matched.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery("update LoginLog set endtime = sysdate where TerminalNo = " & pTerminalNo & " AND UserID=" & pUserID & _
                                 " and auto in(select max(auto) from  loginlog where TerminalNo = " & pTerminalNo & " AND UserID=" & pUserID & ")", True, 180)
            Else
                ExecuteQuery("update LoginLog set endtime = getdate() where TerminalNo = " & pTerminalNo & " AND UserID=" & pUserID & _
                                 " and auto in(select max(auto) from  loginlog where TerminalNo = " & pTerminalNo & " AND UserID=" & pUserID & ")", True, 180)
            End If
            Return True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UpdateLoginLog", gModuleName, True)
        End Try
    End Function
    ' Plain form, as the other data classes save a loaded table: the rows of rs are written back
    ' to LoginLog.
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
