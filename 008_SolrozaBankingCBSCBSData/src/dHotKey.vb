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
''' Data access for the HotKey table. Keys are looked up without regard to case.
''' </summary>
Public Class dHotKey
    Inherits DataCommon

#Region " Private constants..."

    Private Const TableName As String = "HotKey"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dHotKey"

#End Region

#Region " Public function to get and insert a record..."
    ''' <summary>
    ''' Gets a particular record of the table HotKey as per the given condition.
    ''' </summary>
    ''' <param name="HotKey">A unique string.</param>
    ''' <returns>On success function returns a DataTable containing the desired record, else throws an Exception.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetRecord(ByVal HotKey As String) As DataTable

        Dim rs As DataTable = Nothing
        Dim strSQLQuery As String

        Try

            ' The key is trimmed, upper-cased and quote-doubled, then compared with
            ' UPPER(HotKey), so " f2" and "F2" find the same row. HotKey must not be Nothing.
            strSQLQuery = dbHelper.GetSelectQuery(TableName) & " WHERE UPPER(HotKey)='" & HotKey.Trim.ToUpper.Replace("'", "''") & "'"

            rs = OpenDataTable(strSQLQuery, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try

        Return rs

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

            ' No key is generated here; every row must already carry its HotKey value from the
            ' caller.
            InsertUpdateRecord = UpdateDataTable(dt, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)

        End Try

    End Function
#End Region

#Region " Public function to get records..."
    ''' <summary>
    ''' Gets the HotKey list.
    ''' </summary>
    ''' <returns>On success function returns a DataTable containing the complete HotKey list.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetList() As DataTable

        Dim rs As DataTable = Nothing
        Dim strSQLQuery As String

        Try

            strSQLQuery = dbHelper.GetSelectQuery(TableName) & " ORDER BY HotKey"

            rs = OpenDataTable(strSQLQuery, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)

        End Try

        Return rs

    End Function
#End Region

End Class

''--------------------------------------------------------------------------------------------------
