Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums


''' <summary>
''' Data access for per-user hot key assignments, keyed by hot key and user id.
''' </summary>
Public Class dHotKeyUser
    Inherits DataCommon

#Region " Private constants..."

    Private Const TableName As String = "HotKeyUser"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dHotKeyUser"

#End Region

#Region " Public function to get and insert a record..."
    ''' <summary>
    ''' Gets a particular record of the table HotKeyUser as per the given condition.
    ''' </summary>
    ''' <param name="HotKey">A unique string.</param>
    ''' <param name="UserId">Primary Key filed.</param>
    ''' <returns>On success function returns a DataTable containing the desired record, else throws an Exception.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetRecord(ByVal HotKey As String, ByVal UserID As Integer) As DataTable

        Dim rs As DataTable = Nothing
        Dim strSQLQuery As String

        Try

            ' The key match ignores case and surrounding blanks, as in dHotKey. HotKey must
            ' not be Nothing.
            strSQLQuery = dbHelper.GetSelectQuery(TableName) & " WHERE UPPER(HotKey)='" & HotKey.Trim.ToUpper.Replace("'", "''") & "' " & _
                            "AND UserId=" & UserID

            rs = OpenDataTable(strSQLQuery, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try

        GetRecord = rs

    End Function

    ''' <summary>
    ''' Inserts or updates record(s) in the table(s) DataTable.
    ''' </summary>
    ''' <param name="dt">A DataTable that is to be inserted or updated.</param>
    ''' <returns>On success the function returns a True after successful insert or update or false.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function InsertUpdateRecord(ByVal dt As DataTable) As Boolean

        Try

            ' Rows are saved as given. HotKey and UserId must already be filled in by the
            ' caller.
            InsertUpdateRecord = UpdateDataTable(dt, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)

        End Try

    End Function
#End Region

#Region " Public function(s) to get record(s)..."

    ''' <summary>
    ''' Gets the Hot Key list for a specific user.
    ''' </summary>
    ''' <param name="UserID">A integer field.</param>
    ''' <returns>On success function returns a DataTable containing the Hot Key list for a user, else throws an Exception.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetList(ByVal UserID As Integer) As DataTable

        Dim rs As DataTable = Nothing
        Dim strSQLQuery As String

        Try

            ' Returns only this user's keys, sorted by HotKey. A user with no keys yields no
            ' rows.
            strSQLQuery = dbHelper.GetSelectQuery(TableName) & " WHERE UserID=" & UserID & " ORDER BY HotKey"

            rs = OpenDataTable(strSQLQuery, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)

        End Try

        GetList = rs

    End Function

#End Region

#Region " Delete function..."

    ''' <summary>
    ''' Deletes a Hot Key for a user.
    ''' </summary>
    ''' <param name="HotKey">A unique string field.</param>
    ''' <param name="UserID">A integer field.</param>
    ''' <returns>On success this function returns True, else throws an Exception.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function Delete(ByVal HotKey As String, ByVal UserID As Integer) As Boolean

        Dim blnRetValue As Boolean = False
        Dim strSQLQuery As String

        Try

            ' Removes every row for this user whose key matches regardless of case.
            strSQLQuery = "DELETE FROM HotKeyUser WHERE " & _
                            "UPPER(HotKey)='" & HotKey.Trim.ToUpper.Replace("'", "''") & "' AND UserId=" & UserID

            ExecuteQuery(strSQLQuery, True, 180)

            ' The affected-row count is not checked, so True is returned even when no row
            ' matched.
            blnRetValue = True

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try

        Delete = blnRetValue

    End Function

#End Region

End Class

''--------------------------------------------------------------------------------------------------
