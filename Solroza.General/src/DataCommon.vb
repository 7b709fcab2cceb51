' Wraps ADO.NET data access for SQL Server, Oracle, MySQL and Access behind one class. The
' provider is chosen when the object is constructed, from the FDBTYPE or DBTYPE app setting. Most
' query methods go through cnOpen, which lazily creates one connection per instance of the
' matching provider type and opens it with a connection string read from a file. They then build
' provider-specific commands and adapters through GetDataCommand, GetDataAdapter and
' GetCommandBuilder. Many methods close that shared connection when they finish; the overloads
' with a close flag, getConnObj, UpdateDataTableOpenConn and GetTransactionObject leave it open,
' so the caller must end the sequence with cnClose. Caught failures are logged and rewrapped by
' LANVOVEXError, and several query paths first pass their SQL through ReplaceIsNull so ISNULL can
' be written once for every provider.
Imports System.Configuration
Imports System.Data.OracleClient
Imports System.Data.Common
Imports System.Security.Cryptography
Imports System.Globalization
Imports MySql.Data.MySqlClient

''' <summary>
''' An instance holds at most one live connection in Conn, and its methods open, reuse and clear
''' that same field. Two threads, or two interleaved call sequences that each expect their own
''' connection, would therefore close or reuse each other's connection.
''' </summary>
Public Class DataCommon

    ''' <summary>
    ''' Created on first use by cnOpen and set back to Nothing by cnClose. Every method that needs
    ''' the database reads it through cnOpen, so it must hold an object of the provider type that
    ''' matches DBType.
    ''' </summary>
    Private Conn As Data.Common.DbConnection
    ''' <summary>
    ''' Read on every call to pick provider classes. It is set once in New from configuration.
    ''' Because cnOpen builds a new connection object only when Conn is Nothing, a change here
    ''' reaches the connection only after cnClose has cleared it.
    ''' </summary>
    Public DBType As DataBaseTypeEnum
    Private sServerName As String
    ''' <summary>
    ''' Selects the connection-string file inside the configured folder. Left empty, the
    ''' ConnectionString property falls back to KeyCheckDBConn.txt.
    ''' </summary>
    Public pDBConnFileName As String = String.Empty

    ''' <summary>
    ''' GetDBType never returns dbNone; a missing or unrecognised setting yields dbSQLServer.
    ''' </summary>
    Public Enum DataBaseTypeEnum
        dbNone = 0
        dbSQLServer = 1
        dbOracle = 2
        dbMySQL = 3
        dbDB2 = 4      ' Table in Database should be capital
        dbAccess = 5
    End Enum

    Private Const cstKeyGenID As String = "CHECKSUM_KEY_PLACEHOLDER"

    ''' <summary>
    ''' Getting connection string from secured file 
    ''' </summary>
    ''' <param name="dbtype"></param>
    ''' <value>String</value>
    ''' <returns>DB connection string</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property ConnectionString(ByVal dbtype As DataBaseTypeEnum) As String
        Get
            ' The dbtype argument does not enter the lookup, so every provider reads the same
            ' file.
            Dim DBConnStr As String = ""
            Dim pConFileName As String = ""
            Dim vDBPath As String = ""

            ' Read DB Path from Web/Non Web Application Config File
            If IsNothing(System.Configuration.ConfigurationManager.AppSettings("DBCONNFILEPATH")) Then
                ' Without a DBCONNFILEPATH app setting, the folder of the running application is
                ' used. Appending an empty string to the setting turns a Nothing value into an
                ' empty string for the check below.
                vDBPath = System.AppDomain.CurrentDomain.BaseDirectory
            Else
                vDBPath = System.Configuration.ConfigurationManager.AppSettings("DBCONNFILEPATH") & ""
            End If

            ' An empty or whitespace-only DBCONNFILEPATH stops here with a plain Exception.
            ' cnOpen's Catch then wraps it with LANVOVEXError.
            If (String.IsNullOrEmpty(vDBPath)) OrElse vDBPath.Trim = "" Then
                Throw New Exception("DBCONNFILEPATH is not set in config file.")
            End If
            ' The folder and file name are joined with a single backslash. For a folder setting of
            ' App\Cfg and an empty pDBConnFileName the result is App\Cfg\KeyCheckDBConn.txt. A
            ' folder value that already ends in a backslash therefore gives a doubled separator.
            If (pDBConnFileName.Trim = "") Then
                pConFileName = vDBPath & "\KeyCheckDBConn.txt"
            Else
                pConFileName = vDBPath & "\" & pDBConnFileName
            End If

            ' The whole content of the file is turned into the connection string by
            ' GetStringFromEncryptedFile. A missing file raises an exception that names the full
            ' path that was tried.
            If My.Computer.FileSystem.FileExists(pConFileName) Then
                Dim objFuncs As New clsFunctions
                DBConnStr = objFuncs.GetStringFromEncryptedFile(pConFileName)
                objFuncs = Nothing
            Else
                Throw New Exception(pConFileName & " not found")
            End If
            Return DBConnStr
        End Get
    End Property
    ''' <summary>
    ''' Fixes the provider for the lifetime of the object. Code that needs a different provider must
    ''' set DBType before the first cnOpen, or after cnClose.
    ''' </summary>
    Public Sub New()
        DBType = Me.GetDBType()
    End Sub

    ''' <summary>
    ''' Creates the provider connection only when Conn is Nothing. It assigns the connection string
    ''' and opens only when the connection is not already open, so repeated calls within one
    ''' sequence reuse one open connection.
    ''' </summary>
    Private Sub cnOpen()
        Try
            Select Case DBType
                Case DataBaseTypeEnum.dbSQLServer
                    If (Conn Is Nothing) Then
                        Conn = New Data.SqlClient.SqlConnection
                    End If
                Case DataBaseTypeEnum.dbDB2
                    If (Conn Is Nothing) Then
                    End If
                Case DataBaseTypeEnum.dbOracle
                    If (Conn Is Nothing) Then
                        Conn = New Data.OracleClient.OracleConnection
                    End If
                Case DataBaseTypeEnum.dbMySQL
                    If (Conn Is Nothing) Then
                        Conn = New MySqlConnection
                    End If
                ' Access is handled apart from the others: the OLE DB connection receives its
                ' string in the constructor. The Exit Sub skips the shared open step below, which
                ' would otherwise assign the string a second time.
                Case DataBaseTypeEnum.dbAccess
                    If Conn Is Nothing Then
                        Conn = New System.Data.OleDb.OleDbConnection(Me.ConnectionString(DataBaseTypeEnum.dbAccess))
                    End If
                    If Conn.State <> System.Data.ConnectionState.Open Then
                        Conn.Open()
                    End If
                    Exit Sub
            End Select
            ' The connection string is set only while the connection is not open, because most
            ' providers refuse a new string on an open connection.
            If (Conn.State <> ConnectionState.Open) Then
                Conn.ConnectionString = Me.ConnectionString(DBType)
                Conn.Open()
            End If
        Catch ex As Exception
            ' Any failure here, including a missing connection file, reaches callers already
            ' wrapped. Callers wrap it again in their own Catch, adding one more inner level per
            ' layer.
            Throw (LANVOVEXError(ex, "cnOpen", "DataCommon"))
        End Try
    End Sub

    'Solve the problem of  errors faced when two concurrent dll functions use the same connection object
    Public Function getConnObj() As DbConnection
        'opens db connection and returns connection obj
        Try
            ' Returns the same object held in Conn, not a copy. A later call on this instance that
            ' runs cnClose also closes the connection the caller is holding.
            cnOpen()
            Return Conn
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "getConnObj", "DataCommon"))
        End Try
    End Function

    ''' <summary>
    ''' Unlike cnOpen, this builds a separate connection that is not stored in Conn, so cnClose
    ''' never touches it and the caller owns its lifetime.
    ''' </summary>
    Protected Function cnOpenSP() As DbConnection
        Dim mCn As DbConnection
        Try
            Select Case DBType
                Case DataBaseTypeEnum.dbSQLServer
                    If (mCn Is Nothing) Then
                        mCn = New Data.SqlClient.SqlConnection
                    End If
                Case DataBaseTypeEnum.dbDB2
                    If (mCn Is Nothing) Then
                    End If
                Case DataBaseTypeEnum.dbMySQL
                    If (mCn Is Nothing) Then
                        mCn = New MySqlConnection
                    End If
            End Select
            If (mCn.State <> ConnectionState.Open) Then
                mCn.ConnectionString = Me.ConnectionString(DBType)
                mCn.Open()
                Return mCn
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "cnOpenSP", "DataCommon"))
        End Try
    End Function
    ''' <summary>
    ''' Safe to call repeatedly: it does nothing when Conn is already Nothing.
    ''' </summary>
    Public Sub cnClose()
        Try
            If (Conn Is Nothing) = False Then
                If Not (Conn.State = ConnectionState.Closed) Then
                    Conn.Close()
                    ' Close and Dispose run only for a connection that is not already closed.
                    ' Either way the field is cleared below, so the next cnOpen builds a fresh
                    ' object and rereads the connection string.
                    Conn.Dispose()
                End If
                Conn = Nothing
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "cnClose", "DataCommon"))
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Fills a named table into a new or supplied DataSet. pCloseConn = False keeps the shared
    ''' connection open for a following call.
    ''' </summary>
    Protected Function OpenDataSet(ByVal TableName As String, ByVal strQuery As String, Optional ByVal ds As DataSet = Nothing, Optional ByVal pCloseConn As Boolean = True) As DataSet
        '/////////////////////////////////////////////////////////////
        '   OpenDataSet(TableName, strQuery, ds, pCloseConn)
        '
        'parameters:
        '   TableName as String
        '   strQuery as String
        '   ds as DataSet
        '   pCloseConn as Boolean
        'returns:
        '   DataSet
        '/////////////////////////////////////////////////////////////
        Dim da As DbDataAdapter
        Dim dt As DataTable
        Try
            If (ds Is Nothing) Then
                ds = New DataSet
            End If
            ' A table with the same name is dropped first, so a refill replaces the earlier rows.
            ' Without this step, Fill would merge the new rows into the existing table.
            If (TableName).Trim <> "" Then
                If (ds.Tables.Count > 0) Then
                    For Each dt In ds.Tables
                        If dt.TableName = TableName Then
                            ds.Tables.Remove(dt.TableName)
                            Exit For
                        End If
                    Next
                End If
            End If

            cnOpen()
            da = GetDataAdapter(strQuery)
            ' With a blank TableName the adapter uses its default table naming, so the supplied
            ' DataSet may gain another table rather than reuse one.
            If (TableName).Trim <> "" Then
                da.Fill(ds, TableName)
            Else
                da.Fill(ds)
            End If
            Return (ds)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "OpenDataSet", "DataCommon"))
        Finally
            dt = Nothing
            da = Nothing
            ' Runs on success and on failure alike. With pCloseConn = False the connection stays
            ' open even after an exception, and the caller must still call cnClose.
            If pCloseConn = True Then
                cnClose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Public form that always closes the connection afterwards. It does not remove or rename
    ''' existing tables, so filling into a supplied DataSet adds to it.
    ''' </summary>
    Public Function OpenDataSet(ByVal strQuery As String, Optional ByVal ds As DataSet = Nothing) As DataSet
        '/////////////////////////////////////////////////////////////
        '   OpenDataSet(strQuery, ds)
        '
        'parameters:
        '   strQuery as String
        '   ds as DataSet
        'returns:
        '   DataSet
        '/////////////////////////////////////////////////////////////
        Dim da As DbDataAdapter
        Dim dt As DataTable
        Try
            If (ds Is Nothing) Then
                ds = New DataSet
            End If

            cnOpen()
            da = GetDataAdapter(strQuery)
            da.Fill(ds)
            Return (ds)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "OpenDataSet", "DataCommon"))
        Finally
            dt = Nothing
            da = Nothing
            cnClose()
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the two-argument overload, which opens and then closes the shared connection.
    ''' </summary>
    Public Function UpdateDataTable(ByRef dt As DataTable) As Boolean
        '/////////////////////////////////////////////////////////////
        '   UpdateDataTable(dt)
        '
        'parameters:
        '   dt as DataTable
        'returns:
        '   Boolean value True/False denotes success or faliure respectively
        '/////////////////////////////////////////////////////////////
        Try
            UpdateDataTable = UpdateDataTable(dt, False)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "UpdateDataTable", "DataCommon"))
        End Try
    End Function

    ''' <summary>
    ''' Same update path as UpdateDataTable, but the connection is left open for further calls on
    ''' this instance. The caller must end with cnClose.
    ''' </summary>
    Public Function UpdateDataTableOpenConn(ByRef dt As DataTable) As Boolean
        '/////////////////////////////////////////////////////////////
        '   UpdateDataTable(dt)
        '
        'parameters:
        '   dt as DataTable
        'returns:
        '   Boolean value True/False denotes success or faliure respectively
        '/////////////////////////////////////////////////////////////
        Dim vstrSelectQuery As String
        Dim da As DbDataAdapter
        Dim cb As DbCommandBuilder
        Try

            cnOpen()
            ' The select statement is built only so the command builder can derive INSERT, UPDATE
            ' and DELETE statements. It requires dt.TableName to be the database table's name; the
            ' command builder also needs a primary key on that table to generate updates and
            ' deletes.
            vstrSelectQuery = "SELECT * FROM " & dt.TableName
            da = GetDataAdapter(vstrSelectQuery)
            ' The returned builder is not used directly. Creating it bound to the adapter is what
            ' gives da.Update the generated commands.
            cb = GetCommandBuilder(da)
            da.Update(dt)
            ' Marks every row unchanged after the write, so calling Update again with the same
            ' table sends nothing.
            dt.AcceptChanges()
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "UpdateDataTable", "DataCommon"))
        Finally

            da = Nothing
            cb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The UseFieldNames argument is overwritten before use and does not change the outcome. The
    ''' connection is closed in Finally whether or not the update succeeds.
    ''' </summary>
    Public Function UpdateDataTable(ByRef dt As DataTable, ByVal UseFieldNames As Boolean) As Boolean
        '/////////////////////////////////////////////////////////////
        '   UpdateDataTable(dt, UseFieldNames)
        '
        'parameters:
        '   dt as DataTable
        'returns:
        '   Boolean value True/False denotes success or faliure respectively
        '/////////////////////////////////////////////////////////////
        Dim vstrSelectQuery As String
        Dim da As DbDataAdapter
        Dim cb As DbCommandBuilder
        Try
            UseFieldNames = False
            cnOpen()
            vstrSelectQuery = "SELECT * FROM " & dt.TableName
            da = GetDataAdapter(vstrSelectQuery)
            cb = GetCommandBuilder(da)
            da.Update(dt)
            dt.AcceptChanges()
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "UpdateDataTable", "DataCommon"))
        Finally
            cnClose()
            da = Nothing
            cb = Nothing
        End Try
    End Function

    'For updating database for specific fields
    Public Function UpdateDataTable(ByRef dt As DataTable, ByVal pSQL As String, Optional ByVal pIsTableName As Boolean = False) As Boolean
        '/////////////////////////////////////////////////////////////
        '   UpdateDataTable(dt, pSQL, pIsTableName)
        '
        'parameters:
        '   dt as DataTable
        'returns:
        '   Boolean value True/False denotes success or faliure respectively
        '/////////////////////////////////////////////////////////////
        Dim vstrSelectQuery As String
        Dim da As DbDataAdapter
        Dim cb As DbCommandBuilder
        Try

            ' The connection is opened before the adapter is built because GetDataAdapter binds
            ' the adapter to the current Conn object.
            cnOpen()
            vstrSelectQuery = pSQL
            ' By default pSQL is used as the select statement for the command builder, so a caller
            ' can restrict the columns the generated commands touch. pIsTableName = True ignores
            ' pSQL and uses every column of dt.TableName.
            If pIsTableName = True Then
                vstrSelectQuery = "SELECT * FROM " & dt.TableName
            End If
            da = GetDataAdapter(vstrSelectQuery)
            cb = GetCommandBuilder(da)
            da.Update(dt)
            dt.AcceptChanges()
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "UpdateDataTable", "DataCommon"))
        Finally
            cnClose()
            da = Nothing
            cb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs a non-query statement and returns the affected-row count that the provider reports.
    ''' CloseTheConnection = False keeps the connection for the next statement. pQryTimeOut is in
    ''' seconds and defaults to 180.
    ''' </summary>
    Public Function ExecuteQuery(ByVal strQuery As String, Optional ByVal CloseTheConnection As Boolean = True, Optional ByVal pQryTimeOut As Int16 = 180) As Integer
        '/////////////////////////////////////////////////////////////
        '   ExecuteQuery(strQuery, CloseTheConnection, pQryTimeOut)
        'parameters:
        '   strQuery as String
        '   CloseTheConnection as Boolean
        '   pQryTimeOut as Int16
        'returns:
        '   number of rows affected
        '/////////////////////////////////////////////////////////////
        Dim RowsAffected As Integer = 0
        Dim mCommand As Data.Common.DbCommand
        ' cnOpen runs outside the Try, so an open failure is wrapped once by cnOpen and not again
        ' here.
        cnOpen()
        strQuery = ReplaceIsNull(strQuery)
        Try
            mCommand = GetDataCommand(strQuery)
            ' Zero or a negative timeout leaves the provider's default in place instead of setting
            ' it.
            If pQryTimeOut > 0 Then
                mCommand.CommandTimeout = pQryTimeOut
            End If
            If Not mCommand Is Nothing Then
                RowsAffected = mCommand.ExecuteNonQuery
            End If
            Return RowsAffected
        Catch ex As Exception
            ' On failure the connection is closed even when CloseTheConnection is False, so a
            ' caller chaining statements must reopen before the next one.
            cnClose()
            Throw (LANVOVEXError(ex, "ExecuteQuery", "DataCommon"))
        Finally
            mCommand = Nothing
            If CloseTheConnection Then
                cnClose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs on a caller-supplied connection and transaction instead of Conn. It never opens or
    ''' closes on success, leaving commit, rollback and closing to the caller.
    ''' </summary>
    Protected Function ExecuteQuery(ByVal strQuery As String, ByVal pConnObj As DbConnection, ByVal pTransObj As DbTransaction) As Integer
        '/////////////////////////////////////////////////////////////
        '   ExecuteQuery(strQuery, pConnObj, pTransObj)
        'parameters:
        '   strQuery as String
        '   pConnObj as DbConnection object
        '   pTransObj as DbTransaction object
        'returns:
        '   number of rows affected
        '/////////////////////////////////////////////////////////////
        Dim RowsAffected As Integer = 0
        Dim dbComm As DbCommand
        strQuery = ReplaceIsNull(strQuery)
        Try
            dbComm = GetDataCommand(strQuery, pConnObj)
            If Not dbComm Is Nothing Then
                ' The transaction must be attached to the command. Most providers reject a command
                ' that runs on a connection with a pending transaction without naming that
                ' transaction.
                dbComm.Transaction = pTransObj
                RowsAffected = dbComm.ExecuteNonQuery
            End If
            Return RowsAffected
        Catch ex As Exception
            ' On failure the caller's transaction is rolled back and its connection closed before
            ' the exception is rethrown. The caller must not commit or reuse either object
            ' afterwards.
            If Not pTransObj Is Nothing Then
                pTransObj.Rollback()
            End If
            If Not pConnObj Is Nothing Then
                If pConnObj.State = ConnectionState.Open Then
                    pConnObj.Close()
                End If
                pConnObj = Nothing
            End If
            Throw (LANVOVEXError(ex, "ExecuteQueryOverLoaded", "DataCommon"))
        Finally
            dbComm = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Opens the shared connection, hands it out through pOutConnObject and starts a transaction on
    ''' it. Every method that calls cnClose ends this connection, so while the transaction is
    ''' pending the caller should use only the overload of ExecuteQuery that takes the connection
    ''' and transaction.
    ''' </summary>
    Protected Function GetTransactionObject(ByRef pOutConnObject As DbConnection) As DbTransaction
        '/////////////////////////////////////////////////////////////
        '   GetTransactionObject(pOutConnObject)
        'parameters:
        '   pOutConnObject As DbConnection
        'returns:
        '   Function Returns the Transaction Object
        '/////////////////////////////////////////////////////////////
        Try
            cnOpen()
            pOutConnObject = Conn
            Return Conn.BeginTransaction
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetTransactionObject", "DataCommon"))
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row. The result is Nothing when the query returns no
    ''' rows and DBNull.Value when that value is NULL, and the connection is always closed
    ''' afterwards.
    ''' </summary>
    Public Function ExecuteScalar(ByVal strQuery As String) As Object
        '/////////////////////////////////////////////////////////////
        '   ExecuteScalar(strQuery)
        'parameters:
        '   strQuery as String
        ' returns:
        '   object - value
        '/////////////////////////////////////////////////////////////
        Dim mCommand As DbCommand
        Dim mScalarValue As Object = Nothing
        cnOpen()
        strQuery = ReplaceIsNull(strQuery)
        Try
            ' A plain SqlCommand is the starting value, so a DBType without a branch below reaches
            ' ExecuteScalar on a command with no text or connection.
            mCommand = New SqlClient.SqlCommand
            If DBType = DataBaseTypeEnum.dbSQLServer Then
                mCommand = New SqlClient.SqlCommand(strQuery, CType(Conn, SqlClient.SqlConnection))
            ElseIf DBType = DataBaseTypeEnum.dbOracle Then
                mCommand = New OracleClient.OracleCommand(strQuery, CType(Conn, OracleClient.OracleConnection))
            ElseIf DBType = DataBaseTypeEnum.dbDB2 Then                  ' Table in Database should be capital
            ElseIf DBType = DataBaseTypeEnum.dbMySQL Then
                mCommand = New MySqlCommand(strQuery, CType(Conn, MySqlConnection))
            ElseIf DBType = DataBaseTypeEnum.dbAccess Then
                mCommand = New OleDb.OleDbCommand(strQuery, CType(Conn, OleDb.OleDbConnection))
            End If
            mScalarValue = mCommand.ExecuteScalar()
            Return mScalarValue
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "ExecuteScalar", "DataCommon"))
        Finally
            mCommand = Nothing
            cnClose()
        End Try
    End Function

    ''' <summary>
    ''' Runs a caller-built command on the shared connection. CloseConn defaults to False, so unlike
    ''' ExecuteQuery the connection stays open unless asked.
    ''' </summary>
    Protected Function ExecuteCommand(ByRef mCommand As DbCommand, Optional ByVal CloseConn As Boolean = False) As Integer
        '/////////////////////////////////////////////////////////////
        '   ExecuteCommand(mCommand, CloseConn)
        'parameters:
        '   mCommand as DBCommand
        'returns:
        '   return integer values 0,positive or negative values
        '/////////////////////////////////////////////////////////////
        Dim RowsAffected As Integer = 0

        Try
            RowsAffected = 0
            If Not mCommand Is Nothing Then
                ' cnOpen is called only when no connection object exists. An existing Conn is
                ' attached as it stands, so a sequence that reaches this point must have left it
                ' open.
                If Conn Is Nothing Then
                    cnOpen()
                End If
                mCommand.Connection = Conn
                RowsAffected = mCommand.ExecuteNonQuery()
            End If
            Return RowsAffected
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "ExecuteCommand", "DataCommon"))
        Finally
            If CloseConn = True Then
                Me.cnClose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' FDBTYPE takes priority over DBTYPE, and the value is compared case-insensitively through
    ''' ToUpper. For example, FDBTYPE set to mysql gives dbMySQL. FDBTYPE set to an unknown word
    ''' gives dbSQLServer, and DBTYPE is not consulted at all.
    ''' </summary>
    Private Function GetDBType() As DataBaseTypeEnum
        Dim DBTypeStr As String = ""
        Dim pDBType As DataBaseTypeEnum = DataBaseTypeEnum.dbSQLServer
        ' Only the presence of FDBTYPE decides which key is read; its value is not checked before
        ' that choice is made.
        If (System.Configuration.ConfigurationManager.AppSettings("FDBTYPE") Is Nothing) = False Then
            DBTypeStr = System.Configuration.ConfigurationManager.AppSettings("FDBTYPE").ToUpper
            If (DBTypeStr = "MSSQL") Then
                pDBType = DataBaseTypeEnum.dbSQLServer
            ElseIf (DBTypeStr = "MYSQL") Then
                pDBType = DataBaseTypeEnum.dbMySQL
            ElseIf (DBTypeStr = "ORACLE") Then
                pDBType = DataBaseTypeEnum.dbOracle
            ElseIf (DBTypeStr = "DB2") Then ' Table in Database should be capital
                pDBType = DataBaseTypeEnum.dbDB2
            ElseIf (DBTypeStr = "ACCESS") Then
                pDBType = DataBaseTypeEnum.dbAccess
            End If
        ElseIf (System.Configuration.ConfigurationManager.AppSettings("DBTYPE") Is Nothing) = False Then
            DBTypeStr = System.Configuration.ConfigurationManager.AppSettings("DBTYPE").ToUpper
            If (DBTypeStr = "MSSQL") Then
                pDBType = DataBaseTypeEnum.dbSQLServer
            ElseIf (DBTypeStr = "MYSQL") Then
                pDBType = DataBaseTypeEnum.dbMySQL
            ElseIf (DBTypeStr = "ORACLE") Then
                pDBType = DataBaseTypeEnum.dbOracle
            ElseIf (DBTypeStr = "DB2") Then ' Table in Database should be capital
                pDBType = DataBaseTypeEnum.dbDB2
            ElseIf (DBTypeStr = "ACCESS") Then
                pDBType = DataBaseTypeEnum.dbAccess
            End If
        End If
        Return pDBType
    End Function

    ''' <summary>
    ''' Fills the caller's table, or a new one when dtTable is Nothing, and returns the same object.
    ''' The SQL is not passed through ReplaceIsNull here, unlike in the protected overload.
    ''' </summary>
    Public Function OpenDataTable(ByVal strSQL As String, ByRef dtTable As DataTable, Optional ByVal TableName As String = "") As DataTable
        '/////////////////////////////////////////////////////////////
        '   Function Name   : OpenDataTable
        '   Description     : The query will be passed in to get a DataTable
        '   Return Value    : DataTable
        '   Arguments       : (1)Query to be executed
        '/////////////////////////////////////////////////////////////
        Dim da As DbDataAdapter
        Try
            cnOpen()
            If IsNothing(dtTable) Then dtTable = New DataTable
            da = GetDataAdapter(strSQL)
            da.Fill(dtTable)
            ' A table that belongs to a DataSet keeps its name when TableName is empty. A
            ' standalone table always takes TableName, so an empty argument leaves it with an
            ' empty name.
            If TableName <> "" OrElse dtTable.DataSet Is Nothing Then dtTable.TableName = TableName
            Return dtTable
        Catch ex As Exception

            ' The connection string in use is attached to the exception's Data under the key
            ' ConnString before the exception is wrapped.
            If (Not Me.Conn Is Nothing) AndAlso (Not String.IsNullOrEmpty(Me.Conn.ConnectionString)) Then
                ex.Data.Add("ConnString", Me.Conn.ConnectionString)
            End If
            Throw (LANVOVEXError(ex, "OpenDataTable", "DataCommon"))
        Finally
            cnClose()
            da = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Opens the shared connection itself, so callers such as ExecuteQuery work even when they did
    ''' not open first. The command is bound to that connection.
    ''' </summary>
    Protected Function GetDataCommand(ByVal strQuery As String) As DbCommand
        '/////////////////////////////////////////////////////////////
        '   Function Name   : GetDataCommand
        '   Description     : Creates Data Command Interface
        '   Return Value    : Command Interface
        '   Arguments       : (1) Query Parameter
        '   Modified        : Resource release added
        '/////////////////////////////////////////////////////////////
        Dim mCommand As DbCommand = Nothing

        cnOpen()

        Try
            mCommand = New SqlClient.SqlCommand
            ' A blank query returns a bare SqlCommand with no text or connection instead of a
            ' provider command.
            If strQuery.Trim <> "" Then
                If DBType = DataBaseTypeEnum.dbSQLServer Then
                    mCommand = New SqlClient.SqlCommand(strQuery, CType(Conn, SqlClient.SqlConnection))
                ElseIf DBType = DataBaseTypeEnum.dbOracle Then
                    mCommand = New OracleClient.OracleCommand(strQuery, CType(Conn, OracleClient.OracleConnection))
                ElseIf DBType = DataBaseTypeEnum.dbDB2 Then ' Table in Database should be capital
                ElseIf DBType = DataBaseTypeEnum.dbMySQL Then
                    mCommand = New MySqlCommand(strQuery, CType(Conn, MySqlConnection))
                ElseIf DBType = DataBaseTypeEnum.dbAccess Then
                    mCommand = New OleDb.OleDbCommand(strQuery, CType(Conn, OleDb.OleDbConnection))
                End If
            End If
            Return (mCommand)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetDataCommond", "DataCommon"))
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Binds the command to the caller's connection and does not open it. The connection must
    ''' already be open before the command executes.
    ''' </summary>
    Private Function GetDataCommand(ByVal strQuery As String, ByVal pConnObj As DbConnection) As DbCommand
        '/////////////////////////////////////////////////////////////
        '   Function Name   : GetDataCommand
        '   Description     : Creates Data Command Interface Overloaded
        '   Return Value    : Command Interface
        '   Arguments       : (1) Query Parameter,
        '                     (2) Connection Object
        '   Modified        : Resource release added
        '/////////////////////////////////////////////////////////////
        Dim mCommand As DbCommand = Nothing

        Try
            mCommand = New SqlClient.SqlCommand
            If DBType = DataBaseTypeEnum.dbSQLServer Then
                mCommand = New SqlClient.SqlCommand(strQuery, CType(pConnObj, SqlClient.SqlConnection))
            ElseIf DBType = DataBaseTypeEnum.dbOracle Then
                mCommand = New OracleClient.OracleCommand(strQuery, CType(pConnObj, OracleClient.OracleConnection))
            ElseIf DBType = DataBaseTypeEnum.dbDB2 Then ' Table in Database should be capital
            ElseIf DBType = DataBaseTypeEnum.dbMySQL Then
                mCommand = New MySqlCommand(strQuery, CType(pConnObj, MySqlConnection))
            End If
            Return (mCommand)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetDataCommondOverLoaded", "DataCommon"))
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds an adapter of the provider type over the current Conn. Callers must run cnOpen first
    ''' so Conn is not Nothing.
    ''' </summary>
    Private Function GetDataAdapter(ByVal strSQL As String) As DbDataAdapter
        '/////////////////////////////////////////////////////////////
        '   Function Name   : GetDataAdapter (Private Function)
        '   Description     : Creates a DataAdapter & returns
        '   Return Value    : DataAdapter
        '   Arguments       : (1) SQL Select Query
        '   Modified        : Dispose added
        '/////////////////////////////////////////////////////////////
        Dim mAdapter As DbDataAdapter
        Try
            mAdapter = New SqlClient.SqlDataAdapter
            If DBType = DataBaseTypeEnum.dbSQLServer Then
                mAdapter = New SqlClient.SqlDataAdapter(strSQL, CType(Conn, SqlClient.SqlConnection))
            ElseIf DBType = DataBaseTypeEnum.dbOracle Then
                mAdapter = New OracleClient.OracleDataAdapter(strSQL, CType(Conn, OracleClient.OracleConnection))
            ElseIf DBType = DataBaseTypeEnum.dbMySQL Then
                mAdapter = New MySqlDataAdapter(strSQL, CType(Conn, MySqlConnection))
            ElseIf DBType = DataBaseTypeEnum.dbDB2 Then ' Table in Database should be capital
            ElseIf DBType = DataBaseTypeEnum.dbAccess Then
                mAdapter = New OleDb.OleDbDataAdapter(strSQL, CType(Conn, OleDb.OleDbConnection))
            End If
            Return mAdapter
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetDataAdapter", "DataCommon"))
        Finally
            ' Clearing the local variable in Finally does not affect the adapter, because the
            ' Return value has already been taken.
            mAdapter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Wraps an existing command, which must already be of the provider-specific command class. The
    ''' CType casts throw when the command type and DBType disagree.
    ''' </summary>
    Private Function GetDataAdapter(ByVal cmd As DbCommand) As DbDataAdapter
        '/////////////////////////////////////////////////////////////
        '   Function Name   : GetDataAdapter Overloaded(private)
        '   Description     : Creates a DataAdapter & returns
        '   Return Value    : DataAdapter
        '   Arguments       : (1) ComamndObject
        '   Modified        : Dispose added
        '/////////////////////////////////////////////////////////////
        Dim mAdapter As DbDataAdapter
        Try
            mAdapter = New SqlClient.SqlDataAdapter
            If DBType = DataBaseTypeEnum.dbSQLServer Then
                mAdapter = New SqlClient.SqlDataAdapter(CType(cmd, SqlClient.SqlCommand))
            ElseIf DBType = DataBaseTypeEnum.dbOracle Then
                mAdapter = New OracleClient.OracleDataAdapter(CType(cmd, OracleClient.OracleCommand))
            ElseIf DBType = DataBaseTypeEnum.dbMySQL Then
                mAdapter = New MySqlDataAdapter(CType(cmd, MySqlCommand))
            ElseIf DBType = DataBaseTypeEnum.dbDB2 Then ' Table in Database should be capital
            End If
            Return mAdapter
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetDataAdapter", "DataCommon"))
        Finally
            mAdapter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The builder for SQL Server is chosen by its own If, and the Oracle and MySQL choices are
    ''' made in a second block. The Oracle or MySQL builder therefore replaces the default
    ''' SqlCommandBuilder only for those two types.
    ''' </summary>
    Private Function GetCommandBuilder(ByVal da As DbDataAdapter) As DbCommandBuilder
        '/////////////////////////////////////////////////////////////
        '   Function Name   : GetCommandBuilder (Private Function)
        '   Description     : Creates a CommandBuilder & returns
        '   Return Value    : Command Builder
        '   Arguments       : (1) DataAdapter
        '   Modified        : Dispose added
        '/////////////////////////////////////////////////////////////
        Dim mCommandBuilder As DbCommandBuilder
        Try
            mCommandBuilder = New SqlClient.SqlCommandBuilder
            If DBType = DataBaseTypeEnum.dbSQLServer Then
                mCommandBuilder = New SqlClient.SqlCommandBuilder(CType(da, SqlClient.SqlDataAdapter))
            End If
            If DBType = DataBaseTypeEnum.dbOracle Then
                mCommandBuilder = New OracleClient.OracleCommandBuilder(CType(da, OracleClient.OracleDataAdapter))
            ElseIf DBType = DataBaseTypeEnum.dbMySQL Then
                mCommandBuilder = New MySqlCommandBuilder(CType(da, MySqlDataAdapter))
            ElseIf DBType = DataBaseTypeEnum.dbDB2 Then
            End If
            Return mCommandBuilder
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetCommandBuilder", "DataCommon"))
        Finally
            mCommandBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a new DataTable on every call. pCloseConn = False lets several reads share one open
    ''' connection.
    ''' </summary>
    Protected Function OpenDataTable(ByVal strSQL As String, Optional ByVal TableName As String = "", Optional pCloseConn As Boolean = True) As DataTable
        '/////////////////////////////////////////////////////////////
        '   Function Name   : OpenDataTable(overloaded function)
        '   Description     : The query will be passed into to get Datatable
        '   Arguments       : (1) Query to be executed
        '   Modified        : First parameter name changed from SQL -to- strSQL
        '                     Dispose and nothing added
        '/////////////////////////////////////////////////////////////
        Dim oDT As New DataTable
        Dim da As DbDataAdapter
        Try
            cnOpen()
            ' Unlike the public overload, this one rewrites ISNULL for the provider, so the same
            ' query text can be used on every database.
            strSQL = ReplaceIsNull(strSQL)
            da = GetDataAdapter(strSQL)
            da.Fill(oDT)
            If (TableName).Trim <> "" Then
                oDT.TableName = TableName
            End If
            Return oDT
        Catch ex As Exception

            If (Not Me.Conn Is Nothing) AndAlso (Not String.IsNullOrEmpty(Me.Conn.ConnectionString)) Then
                ex.Data.Add("ConnString", Me.Conn.ConnectionString)
            End If
            Throw (LANVOVEXError(ex, "OpenDataTable", "DataCommon"))
        Finally
            If pCloseConn = True Then cnClose()
            da = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the column named Auto with no condition.
    ''' </summary>
    Public Function GetNextAutoNo(ByVal TableName As String) As Integer
        '/////////////////////////////////////////////////////////////
        '   Function Name   : GetNextAutoNo
        '   Arguments       : (1)Table Name
        '   Modified        : Function overloaded
        '/////////////////////////////////////////////////////////////
        Try
            GetNextAutoNo = GetNextAutoNo(TableName, "Auto", "")
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetNextAutoNo", "DataCommon"))
        End Try
    End Function
    ''' <summary>
    ''' Returns one more than the current maximum of the field. For example, a maximum of 41 gives
    ''' 42, and an empty table, where MAX returns NULL, gives 1. The value is only read here, so
    ''' nothing is reserved for the caller.
    ''' </summary>
    Public Function GetNextAutoNo(ByVal TableName As String, ByVal FieldName As String, Optional ByVal pCondition As String = "") As Integer
        '/////////////////////////////////////////////////////////////
        '   Function Name   : GetNextAutoNo(Public Overloaded)
        '   Description     : Gets the next number after the maximum of the field
        '   Return Value    : Next number
        '   Arguments       : (1)Table Name, (2) Field Name, (3) Condition
        '/////////////////////////////////////////////////////////////
        Dim mReturn As Integer = 0
        Dim AutoNo As Object
        Dim strsQL As String

        Try
            ' A missing or blank field name falls back to the column Auto.
            If IsNothing(FieldName) OrElse FieldName.Trim.Length = 0 Then
                FieldName = "Auto"
            End If
            ' pCondition is appended directly after the table name, so it must start with a space,
            ' for example " WHERE BranchCode=3".
            strsQL = "SELECT MAX(" & FieldName & ") AS AutoNo FROM " & TableName & pCondition
            AutoNo = ExecuteScalar(strsQL)
            ' The maximum is converted with CInt, so a non-integer or out-of-range maximum raises
            ' an error, which is then wrapped.
            If IsDBNull(AutoNo) = False Then
                mReturn = CInt(AutoNo)
            End If
            mReturn = mReturn + 1
            Return (mReturn)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetNextAutoNo", "DataCommon"))
        End Try
    End Function

    ''' <summary>
    ''' Same idea as GetNextAutoNo for the column Code, read through OpenDataTable: NULL gives 1,
    ''' and otherwise the maximum plus one.
    ''' </summary>
    Public Function GetNextCodeNo(ByVal TableName As String) As Integer
        '/////////////////////////////////////////////////////////////
        '   Function Name   : GetNextCodeNo
        '   Description     : Gets the next number after the maximum Code
        '   Return Value    : Next code number
        '   Arguments       : (1) Table Name
        '/////////////////////////////////////////////////////////////
        Dim dt As New DataTable
        Dim strsQL As String
        Try
            strsQL = "Select Max(Code) As AutoNo From " + TableName
            dt = OpenDataTable(strsQL, TableName, True)
            ' An aggregate query without GROUP BY returns exactly one row, so reading row 0 is
            ' safe even when the table is empty.
            If dt.Rows(0).IsNull(0) = True Then
                Return 1
            Else
                GetNextCodeNo = CInt(dt.Rows(0)("AutoNo") + 1)
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetNextCodeNo", "DataCommon"))
        Finally
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Joins every cell into text, columns separated by ColumnDelimeter and rows by RowDelimeter.
    ''' For rows (1, A) and (2, B) the result is 1^A|2^B. Nothing and an empty table both give an
    ''' empty string.
    ''' </summary>
    Public Function GetStrings(ByVal dt As DataTable, Optional ByVal ColumnDelimeter As String = "^", Optional ByVal RowDelimeter As String = "|") As String
        '/////////////////////////////////////////////////////////////
        '   Function Name   : GetStrings
        '   Description     : Will get column & Row as string & separte by ^ & |
        '   Return Value    : Will return string separated by ^ & |
        '   Arguments       : (1)DataTable object
        '   Modiefied       :Column & row delimeter parameterized,return type changed from bool --> string
        '/////////////////////////////////////////////////////////////
        Dim ColData As String = ""
        Dim RowData As String = ""
        Dim DataRow As DataRow
        Dim DataColumn As DataColumn
        Try
            If dt Is Nothing Then
                GetStrings = ""
                Exit Function
            End If
            If dt.Rows.Count = 0 Then
                GetStrings = ""
                Exit Function
            End If
            For Each DataRow In dt.Rows
                For Each DataColumn In dt.Columns
                    ' Each value is added through ToString, so a NULL cell becomes an empty field,
                    ' and a delimiter inside a value is not escaped.
                    ColData = ColData & DataRow.Item(DataColumn).ToString & ColumnDelimeter
                Next
                If ColData.Length > 0 Then
                    ' Only the last character is removed, so for the text to end cleanly each
                    ' delimiter must be one character long.
                    ColData = Left(ColData, ColData.Length - 1)
                End If
                RowData = RowData + ColData + RowDelimeter
                ColData = ""
            Next
            If RowData.Length > 0 Then
                RowData = Left(RowData, RowData.Length - 1)
            End If
            GetStrings = RowData
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetStrings", "DataCommon"))
        End Try
    End Function

    'Replace IsNull in SP Extraction Query depending on database type
    Public Function ReplaceIsNull(ByVal strQuery As String) As String

        'Replacing Inbuilt MS-SQL Function to Upper Case for all Databases
        Dim intPos As Integer = InStr(UCase(strQuery), "ISNULL")
        ' First every spelling of isnull, in any case, is rewritten to upper-case ISNULL, so the
        ' provider replacement below needs only one form. Any occurrence is matched, including one
        ' inside a longer word.
        While intPos > 0
            strQuery = Left(strQuery, intPos - 1) & "ISNULL" & Mid(strQuery, intPos + 6)
            ' The search resumes one character past the last match. The replacement has the same
            ' length as the text it replaces, so positions stay valid.
            intPos = InStr(intPos + 1, UCase(strQuery), "ISNULL")
        End While

        ' For example, select isNull(a,0) becomes select IFNULL(a,0) on MySQL and select NVL(a,0)
        ' on Oracle. SQL Server and Access keep ISNULL.
        If DBType = DataBaseTypeEnum.dbMySQL Then
            strQuery = Replace(strQuery, UCase("ISNULL"), "IFNULL")
        ElseIf DBType = DataBaseTypeEnum.dbOracle Then
            strQuery = Replace(strQuery, UCase("ISNULL"), "NVL")
        ElseIf DBType = DataBaseTypeEnum.dbDB2 Then ' Table in Database should be capital
            strQuery = Replace(strQuery, UCase("ISNULL"), "COALESCE")
        End If
        Return strQuery
    End Function

    Public Function RunSPReturnRS(ByVal StoredProcName As String, ByVal ParamArray params() As Object) As DataTable
        '/////////////////////////////////////////////////////////////
        '   Function Name   : RunSPReturnRS
        '   Description     : will provide with a data table
        '   Return Value    : DataTable
        '   Arguments       : (1) Sp Name (2) params
        '   Modified        : Dispose added
        '/////////////////////////////////////////////////////////////
        Dim DT As New DataTable
        Dim mCommand As DbCommand
        Dim Adapater As DbDataAdapter

        Try
            If DBType = DataBaseTypeEnum.dbSQLServer Then
                mCommand = New SqlClient.SqlCommand
                Dim pSingleParam As SqlClient.SqlParameter
                For i As Integer = 0 To params.Length - 1
                    pSingleParam = New SqlClient.SqlParameter(params(i)(0).ToString(), params(i)(3))
                    pSingleParam.Size = CType(params(i)(2), Integer)
                    mCommand.Parameters().Add(pSingleParam)
                Next
            ElseIf DBType = DataBaseTypeEnum.dbDB2 Then ' Table in Database should be capital
                mCommand = New OleDb.OleDbCommand
                Dim pSingleParam As OleDb.OleDbParameter
                For i As Integer = 0 To params.Length - 1
                    pSingleParam = New OleDb.OleDbParameter(params(i)(0).ToString(), params(i)(3))
                    pSingleParam.Size = CType(params(i)(2), Integer)
                    mCommand.Parameters().Add(pSingleParam)
                Next
            ElseIf DBType = DataBaseTypeEnum.dbOracle Then
            Else
                mCommand = New Odbc.OdbcCommand()
            End If
            ' The command text is the procedure name and not SQL, so ReplaceIsNull is not applied
            ' here.
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.CommandText = StoredProcName
            cnOpen()
            mCommand.Connection = Conn
            ' The adapter comes from the command overload of GetDataAdapter, which casts the
            ' command to the provider type matching DBType.
            Adapater = GetDataAdapter(mCommand)
            Adapater.Fill(DT)
            Return DT
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "RunSPReturnRS", "DataCommon"))
        Finally
            cnClose()
        End Try
    End Function
    '''<summary>
    ''' Run Stored proedure with passing parameter. First Parameter is the name of the Stored Procedure
    ''' </summary>
    ''' <param name="StoredProcName"></param>
    ''' <param name="params"></param>
    ''' <returns></returns>
    ''' <remarks>Will add parameters to the sp</remarks>
    Public Function RunStoredProcessDt(ByVal StoredProcName As String, _
                           ByVal params(,) As Object) As Boolean
        ' Runs the procedure and fills a local table. Only True or an exception reaches the
        ' caller; the rows are not returned.
        Dim mCommand As DbCommand
        Dim DT As New DataTable
        Dim Adapater As DbDataAdapter
        Try
            RunStoredProcessDt = False
            If DBType = DataBaseTypeEnum.dbSQLServer Then
                mCommand = New SqlClient.SqlCommand
                Dim pSingleParam As SqlClient.SqlParameter
                ' params is a two-dimensional array with one row per parameter: column 0 holds the
                ' name, column 2 the size and column 3 the value. UBound gives the last row index,
                ' so an array of two rows loops twice.
                For i As Integer = 0 To UBound(params)
                    pSingleParam = New SqlClient.SqlParameter(params(i, 0).ToString(), params(i, 3))
                    pSingleParam.Size = CInt(params(i, 2))
                    mCommand.Parameters().Add(pSingleParam)
                Next
            ElseIf DBType = DataBaseTypeEnum.dbDB2 Then ' Table in Database should be capital
                mCommand = New OleDb.OleDbCommand
                Dim pSingleParam As OleDb.OleDbParameter
                For i As Integer = 0 To UBound(params)
                    pSingleParam = New OleDb.OleDbParameter(params(i, 0).ToString(), params(i, 3))
                    pSingleParam.Size = CInt(params(i, 2))
                    mCommand.Parameters().Add(pSingleParam)
                Next
            ElseIf DBType = DataBaseTypeEnum.dbOracle Then
            Else
                mCommand = New Odbc.OdbcCommand()
            End If
            mCommand.CommandType = CommandType.StoredProcedure
            mCommand.CommandText = StoredProcName
            cnOpen()
            mCommand.Connection = Conn
            Adapater = GetDataAdapter(mCommand)
            Adapater.Fill(DT)
            RunStoredProcessDt = True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "RunSPReturnRS", "DataCommon"))
        Finally
            ' Closes only when the connection is still open at this point.
            If Conn.State = ConnectionState.Open Then cnClose()
        End Try
    End Function
    Private Sub SetParameters(ByRef mCommand As DbCommand, ByVal ParamArray ArgParams() As Object)
        '/////////////////////////////////////////////////////////////
        '   Function Name   : SetParameters
        '   Description     : Reads parameter values from a ParamArray
        '   Return Value    : void
        '   Arguments       : (1) ParamArray (Object) & Command Object
        '   Modified        : Length changed to Upper Bound in the loop
        '/////////////////////////////////////////////////////////////
        Dim i As Integer
        Dim DI As Object
        Dim arrDI As Object = ArgParams(0)
        ' The first argument is treated as an array of items. Only items with exactly four
        ' elements, index 0 to 3, are looked at.
        For i = LBound(arrDI) To UBound(arrDI)
            If UBound(arrDI(i)) = 3 Then
                ' Element 3 is mapped to DI: an empty string and a negative number both become
                ' DBNull.Value, and any other value is kept as it is.
                If TypeName(arrDI(i)(3)) = "String" Then
                    DI = IIf(arrDI(i)(3) = "", DBNull.Value, arrDI(i)(3))
                ElseIf IsNumeric(arrDI(i)(3)) Then
                    DI = IIf(arrDI(i)(3) < 0, DBNull.Value, arrDI(i)(3))
                Else
                    DI = arrDI(i)(3)
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Applies the same four-element rule as SetParameters: an empty string or a negative number
    ''' maps to DBNull.Value.
    ''' </summary>
    Private Sub CollectParamsODBC(ByRef ODBCCmd As Odbc.OdbcCommand, ByVal ParamArray ArgParams() As Object)
        '/////////////////////////////////////////////////////////////
        '   Function Name   : CollectParamsODBC
        '   Description     : Reads parameter values from a ParamArray
        '   Return Value    : void
        '   Arguments       : (1) ParamArray (Object) & ODBCCommand Object
        '/////////////////////////////////////////////////////////////
        Dim i As Integer
        Dim DI As Object
        Dim arrDI As Object = ArgParams(0)
        For i = LBound(arrDI) To UBound(arrDI)
            If UBound(arrDI(i)) = 3 Then
                If TypeName(arrDI(i)(3)) = "String" Then
                    DI = IIf(arrDI(i)(3) = "", DBNull.Value, arrDI(i)(3))
                ElseIf IsNumeric(arrDI(i)(3)) Then
                    DI = IIf(arrDI(i)(3) < 0, DBNull.Value, arrDI(i)(3))
                Else
                    DI = arrDI(i)(3)
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Drops the table only when the catalogue query finds it. Oracle matches the name in upper
    ''' case and SQL Server matches user tables (xtype U).
    ''' </summary>
    Public Function DropTableExist(ByVal TableName As String) As Boolean
        Try
            Dim strSQLNotExisTab, strSQL As String
            Dim dtNot_ExistTab As New DataTable
            If DBType = DataBaseTypeEnum.dbOracle Then
                strSQLNotExisTab = " select * from tab where Tname = '" & Replace(UCase(TableName), "'", "''") & "' and TabType = 'TABLE'"
            ElseIf DBType = DataBaseTypeEnum.dbSQLServer Then
                strSQLNotExisTab = " select * from sysobjects where name = '" & Replace(TableName, "'", "''") & "' and xtype = 'U' "
            Else
                strSQLNotExisTab = ""
            End If
            ' The catalogue query runs with ReplaceIsNull through the protected OpenDataTable and
            ' closes the connection before the drop runs.
            dtNot_ExistTab = OpenDataTable(strSQLNotExisTab, , True)

            If dtNot_ExistTab.Rows.Count <> 0 Then
                strSQL = "Drop Table " & TableName
                ExecuteQuery(strSQL)
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "DropTableExist", "DataCommom"))

        End Try
    End Function

    ''' <summary>
    ''' The result is the fixed name MonthlyTransactions for any date. The month and year locals do
    ''' not enter the return value.
    ''' </summary>
    Public Function GetMthlyTrnForDate(ByVal pDate As Date) As String
        Dim pMth As String
        Dim pYr As String
        Try
            pMth = MonthName(pDate.Month, True)
            pYr = pDate.Year
            Return ("MonthlyTransactions")
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetMthlyTrnForDate", "DataCommom"))

        End Try
    End Function

    Public Function GetMonYearForDate(ByVal pDate As Date) As String
        Dim pMonth As String
        Dim pYr As String
        Try
            pMonth = Month(pDate)
            pYr = pDate.Year
            ' The result is year, then a bar, then the month without leading zero. For example, 5
            ' March 2024 gives 2024|3.
            Return (pYr & "|" & pMonth)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetMthlyTrnForDate", "DataCommom"))
        End Try
    End Function

    ''' <summary>
    ''' Month 1 to 12 maps to its last day. Any other month falls through the Case Else, and the
    ''' function returns the default Date value.
    ''' </summary>
    Public Function GetMonthEndDate(ByVal pMonth As Int16, ByVal pYear As Int16) As Date
        Try
            Select Case pMonth
                Case 1, 3, 5, 7, 8, 10, 12 'Check the following ranges (>0 And <=31)
                    Return (New Date(pYear, pMonth, 31))
                Case 4, 6, 9, 11      'Check the following ranges (>0 And <=30)
                    Return (New Date(pYear, pMonth, 30))
                Case 2
                    ' The leap-year test is divisibility by 4 only. For example, 2024 Mod 4 = 0
                    ' gives 29 February, and 2023 gives 28 February.
                    If (pYear Mod 4 = 0) Then     'Check the following ranges (>0 And <=29)
                        Return (New Date(pYear, pMonth, 29))
                    Else                        'Check the following ranges (>0 And <=28)
                        Return (New Date(pYear, pMonth, 28))
                    End If
                Case Else
                    'do nothing
            End Select
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetMonthEndDate", "DataCommom"))
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the catalogue count, or for other providers the first value read, is above
    ''' zero. For SQL Server and Oracle the argument is the table name to look for. For Access,
    ''' MySQL and DB2 the queries always target vclientdetails, whatever the argument.
    ''' </summary>
    Public Function CheckTableExists(ByVal pMonthTrnTblName As String) As Boolean
        Dim strQuery As String = ""
        Dim pCount As Integer
        Dim pReturn As Boolean
        Try

            If DBType = DataBaseTypeEnum.dbSQLServer Then
                strQuery = "select count(*) from sysobjects where name = '" & Replace(pMonthTrnTblName, "'", "''") & "' And XType='U'"
            ElseIf DBType = DataBaseTypeEnum.dbOracle Then
                strQuery = "select count(*) from tab where Tname = '" & Replace(UCase(pMonthTrnTblName), "'", "''") & "' and TabType = 'TABLE'"
            ElseIf DBType = DataBaseTypeEnum.dbAccess Or DBType = DataBaseTypeEnum.dbMySQL Then
                strQuery = "select * from vclientdetails"
            ElseIf DBType = DataBaseTypeEnum.dbDB2 Then
                strQuery = "SELECT name FROM sysibm.systables WHERE UPPER(name) = 'VCLIENTDETAILS'"
            End If

            pCount = ExecuteScalar(strQuery)
            If pCount > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Only Access and MySQL errors become False; other providers rethrow a wrapped error.
            If DBType = DataBaseTypeEnum.dbAccess Or DBType = DataBaseTypeEnum.dbMySQL Then
                Return False
            End If
            Throw (LANVOVEXError(ex, "CheckTableExists", "DataCommom"))
        End Try
    End Function

    Public Sub CheckAndCreateClientDetailsTable()
        Dim strSQL As String = String.Empty
        Dim dt As DataTable
        Try
            'create client details table 
            If Not CheckTableExists("vclientdetails") Then
                ' Each provider gets its own CREATE TABLE statement, each with a primary key on
                ' product ID and application-server name.
                If DBType = DataBaseTypeEnum.dbSQLServer Then
                    strSQL = "CREATE TABLE [dbo].[vClientDetails](" + _
                    "[ProductID] [smallint] NOT NULL," + _
                    "[RelCode] [varchar](50) NULL," + _
                    "[SName] [varchar](100) NULL," + _
                    "[AppSerName] [varchar](100) NOT NULL, " + _
                    "[EData] [varchar](500) NULL," + _
                    "[RegDate] [datetime] NULL, " + _
                    "[HeaderID] [smallint] NULL," + _
                    "[CDKey] [varchar](100) NULL, " + _
                    " CONSTRAINT [PK_vClientDetails] PRIMARY KEY CLUSTERED" + _
                    "([ProductID], [AppSerName] ASC)WITH" + _
                    " (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]" + _
                    ") ON [PRIMARY]"
                    ExecuteQuery(strSQL)
                End If
                If DBType = DataBaseTypeEnum.dbOracle Then
                    strSQL = "CREATE TABLE vclientdetails (productid number(10) not null , relcode varchar2(50) null, sname varchar2(100) null, appsername varchar2(100) null, edata varchar2(500) null, regdate date null, headerid number(10) null, CDKey varchar2(100) null, CONSTRAINT pk_vclientdetails PRIMARY KEY (productid, appsername))"
                    ExecuteQuery(strSQL)
                ElseIf DBType = DataBaseTypeEnum.dbDB2 Then ' Table in Database should be capital
                    strSQL = "CREATE TABLE vclientdetails (productid INTEGER NOT NULL, relcode VARCHAR(50) null, sname VARCHAR(100) null, appsername VARCHAR(100) NOT NULL, edata VARCHAR(500) null, regdate date null, headerid INTEGER null, CDKey VARCHAR(100) null, PRIMARY KEY (productid, appsername))"
                    ExecuteQuery(strSQL)
                ElseIf DBType = DataBaseTypeEnum.dbAccess Then
                    strSQL = "CREATE TABLE vclientdetails (productid integer, relcode char(50), sname char(100), appsername char(100), edata text, regdate datetime null, headerid integer null, CONSTRAINT pk_vclientdetails PRIMARY KEY (productid, appsername))"
                    ExecuteQuery(strSQL)
                ElseIf DBType = DataBaseTypeEnum.dbMySQL Then
                    strSQL = "CREATE TABLE  vclientdetails (`ProductID` smallint(5) NOT NULL,`RelCode` varchar(50) DEFAULT NULL,`SName` varchar(100) DEFAULT NULL,`AppSerName` varchar(100) NOT NULL,`EData` varchar(500) DEFAULT NULL,`RegDate` datetime DEFAULT NULL,`HeaderID` smallint(5) DEFAULT NULL,`CDKey` varchar(100) DEFAULT NULL,PRIMARY KEY (`ProductID`,`AppSerName`)) ENGINE=InnoDB DEFAULT CHARSET=latin1;"
                    ExecuteQuery(strSQL)
                End If
            Else 'table already present
                ' For an existing SQL Server table, the CDKey column is added when sys.columns
                ' does not list it. This brings older tables to the current layout.
                If DBType = DataBaseTypeEnum.dbSQLServer Then
                    strSQL = "select * from sys.columns where Name = N'CDKey' and Object_ID = Object_ID(N'vClientDetails')"
                    ' dt is Nothing here and is passed ByRef, so OpenDataTable creates the table
                    ' and hands it back.
                    OpenDataTable(strSQL, dt)
                    If dt.Rows.Count = 0 Then
                        strSQL = "ALTER TABLE vClientDetails ADD CDKey VARCHAR(100) NULL"
                        ExecuteQuery(strSQL)
                    End If
                    dt = Nothing
                End If
                'no action needed for oracle & Access
            End If
        Catch ex As Exception
        End Try
    End Sub
    'Table name is MonthlyTransactions for all months, so this function returns MonthlyTransactions
    Public Function GetMonthTableName(ByVal myDate As Object) As String
        ' The date argument is not read; every date maps to the same table name.
        Dim myTableName As String

        myTableName = "MonthlyTransactions"
        GetMonthTableName = myTableName
    End Function

    ''' <summary>
    ''' Reads the stored last running number for a branch and code and returns it plus one. For
    ''' example, a stored 7 gives 8, and a missing row or NULL gives 1. Nothing is written back, so
    ''' two calls without an update in between return the same number.
    ''' </summary>
    Public Function GetNextBatchNumber(ByVal pTableName As String, ByVal pBranchCode As Long, ByVal pRunningNoCode As String) As Integer
        Dim strsQL As String
        Dim dt As DataTable = New DataTable
        Dim pCount As Integer
        Try
            ' The branch code is a number placed in quotes and the running-number code has its
            ' single quotes doubled, but the table name is inserted as given.
            strsQL = " Select lastrunningno as NewValue from " & pTableName & " where branchcode = '" & CStr(pBranchCode) & "'  and   RunningNoCode = '" & Replace(pRunningNoCode, "'", "''") & "'"
            dt = OpenDataTable(strsQL, , True)
            pCount = 0
            If dt.Rows.Count > 0 AndAlso IsDBNull(dt.Rows(0)(0)) = False Then
                pCount = dt.Rows(0)(0)
            End If
            pCount = pCount + 1
            Return pCount
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetNextBatchNumber", "DataCommom"))
        Finally
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the WorkingDate cell of the branch row. It may be a date or DBNull.Value, and the
    ''' result is also DBNull.Value when no branch row matches.
    ''' </summary>
    Public Function GetWorkingDate(ByVal pBrCode As Long) As Object
        Dim strSQL As String
        Dim dt As New DataTable
        Dim obj As Object

        Try
            strSQL = "Select WorkingDate from BranchMaster where Code = " & pBrCode
            dt = OpenDataTable(strSQL, , True)
            obj = Nothing
            If dt.Rows.Count > 0 Then
                obj = dt.Rows(0).Item("WorkingDate")
            Else
                obj = DBNull.Value
            End If
            Return obj
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetWorkingDate", "DataCommom"))
        Finally
            dt = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds a separate connection that is not stored in Conn, opens it and, for the listed
    ''' providers, starts a transaction on it. Both objects are returned through the ByRef
    ''' arguments, and the caller must commit or roll back and close them.
    ''' </summary>
    Public Sub OpenConnection(ByRef ObjDBConn As Object, ByRef ObjDBTran As Object)

        Try
            ' SQL Server and Oracle use an OLE DB connection and MySQL uses an ODBC connection
            ' here, unlike the native provider classes cnOpen uses. The connection-string file
            ' must therefore suit the provider that this method picks.
            If DBType = DataBaseTypeEnum.dbSQLServer Or DBType = DataBaseTypeEnum.dbOracle Then
                ObjDBConn = New OleDb.OleDbConnection
                ObjDBConn.ConnectionString = Me.ConnectionString(DBType)
            ElseIf DBType = DataBaseTypeEnum.dbMySQL Then
                ObjDBConn = New Odbc.OdbcConnection
                ObjDBConn.ConnectionString = Me.ConnectionString(DBType)
            End If
            ' A connection passed in already open is closed first, so the connection string can be
            ' reassigned before reopening.
            If (ObjDBConn.State = ConnectionState.Open) Then
                ObjDBConn.Close()
            End If
            ObjDBConn.ConnectionString = Me.ConnectionString(DBType)
            ObjDBConn.Open()
            ' Access gets no transaction, so ObjDBTran is left as passed in.
            If DBType = DataBaseTypeEnum.dbSQLServer Or DBType = DataBaseTypeEnum.dbOracle Or DBType = DataBaseTypeEnum.dbMySQL Then
                ObjDBTran = CType(ObjDBConn, DbConnection).BeginTransaction()
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "OpenConnection", "DataCommom"))
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 for zero and for any value whose trimmed Str text is not 13 characters long.
    ''' Otherwise it returns the digits above the last nine.
    ''' </summary>
    Public Function gBranchCode(ByVal AcnoID As Double) As Long
        'retrun the BranchID FROM the AcNumber ID 
        'if acnoid is 000 000 000 000 the formula is NOT applicable 
        'if acnoid is 101 102 589 325 the formula returns 101 
        'if invalid acnoid number or not 12 digit number returns 0
        If AcnoID = 0 Then
            gBranchCode = 0
        ElseIf Len(Trim(Str(AcnoID))) <> 13 Then
            gBranchCode = 0
        Else
            ' Dividing by 1000000000 and taking Int drops the last nine digits. For example,
            ' 1234567890123 gives 1234.
            gBranchCode = Int(AcnoID / 1000000000)
        End If
    End Function

    ''' <summary>
    ''' Returns a .NET date format pattern for building date literals. Access and any unlisted type
    ''' keep dd-MMM-yyyy.
    ''' </summary>
    Protected Function SQLDATEFORMAT(Optional ByVal WithQuote As Boolean = False) As String
        '/////////////////////////////////////////////////////////////
        '   Function Name   : SQLDATEFORMAT
        '   Description     : Used for storing the date in the required date format.
        '/////////////////////////////////////////////////////////////
        Dim pDateFormat As String
        pDateFormat = "dd-MMM-yyyy"
        Select Case DBType
            Case DataBaseTypeEnum.dbSQLServer
                ' Without quotes, SQL Server gets month first. For example, 5 March 2024 formats
                ' as 03/05/2024.
                If WithQuote = True Then
                    pDateFormat = "'MM/dd/yyyy'"
                Else
                    pDateFormat = "MM/dd/yyyy"
                End If
            Case DataBaseTypeEnum.dbOracle
                ' For Oracle, MySQL and DB2 the returned pattern includes double-quote characters
                ' around the same day-month-year layout.
                pDateFormat = """dd-MMM-yyyy"""
            Case DataBaseTypeEnum.dbMySQL
                pDateFormat = """dd-MMM-yyyy"""
            Case DataBaseTypeEnum.dbDB2
                pDateFormat = """dd-MMM-yyyy"""
        End Select
        Return pDateFormat
    End Function

    ''' <summary>
    ''' Date.MinValue stands for no date. GetDateForDB and GetDateFromDB convert between it and
    ''' DBNull.
    ''' </summary>
    Public Function IsDateNull(ByVal dt As DateTime) As Boolean
        If IsNothing(dt) OrElse dt = Date.MinValue Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sends DBNull.Value instead of Date.MinValue, so an unset date is stored as NULL.
    ''' </summary>
    Public Function GetDateForDB(ByVal dt As Date) As Object
        If IsDateNull(dt) Then
            Return DBNull.Value
        Else
            Return dt
        End If
    End Function

    ''' <summary>
    ''' Maps NULL back to Date.MinValue, so a round trip through GetDateForDB and this function
    ''' keeps an empty date empty.
    ''' </summary>
    Public Function GetDateFromDB(ByVal dt As Object) As Date
        If IsDBNull(dt) Then
            Return Date.MinValue
        Else
            Return CType(dt, Date)
        End If
    End Function


    Public Function GetINIBranchCode() As Integer
        Dim myTmpBranchcode As String
        myTmpBranchcode = GetINIValue("BranchDetails", "Code")
        ' Val keeps the leading numeric part of the text. For example, 12abc gives 12, while an
        ' empty or non-numeric value gives 0, which is replaced by 9999.
        myTmpBranchcode = Val(myTmpBranchcode)
        If Val(myTmpBranchcode) = 0 Then
            GetINIBranchCode = 9999
        Else
            GetINIBranchCode = myTmpBranchcode
        End If
    End Function

    Private Function GetINIValue(ByVal SecHeader As String, ByVal KeyName As String) As String
        ''Use this Func when you need to get 
        '' ini variables like mousepointer & Functionkeys
        '' or any other general application variables

        Dim myLen As Integer
        Dim BufDest As String
        Dim BufLen As Integer
        Dim GetINIValueTmp As String
        BufLen = 1024
        BufDest = Space(BufLen)
        GetINIValueTmp = ""
        ' The result stays an empty string unless myLen is positive, and it is trimmed before it
        ' is returned.
        If myLen > 0 Then
            GetINIValueTmp = Left(BufDest, myLen)
        End If
        GetINIValue = Trim(GetINIValueTmp)
    End Function
    '''' <summary>
    ''Function to drop the existing view in SQL server
    '''' </summary>
    '''' <param name="strViewName">The View Name to be deleted</param>
    '''' <returns>Boolean>
    Public Function DropView(ByVal strViewName As String) As Boolean
        Dim strSQL As String = ""
        Dim dtView As DataTable
        Try
            ' Only SQL Server (xtype v) and Oracle (TabType VIEW) get a catalogue query. The
            ' Oracle lookup upper-cases the name.
            If DBType = DataBaseTypeEnum.dbSQLServer Then
                strSQL = "select * from sysobjects where name = '" & Replace(strViewName, "'", "''") & "' and xtype='v'"
            ElseIf DBType = DataBaseTypeEnum.dbOracle Then
                strSQL = " select * from tab where Tname = '" & Replace(UCase(strViewName), "'", "''") & "' and TabType = 'VIEW'"
            End If

            dtView = New DataTable
            ' The view is dropped only when the lookup returns rows, so a missing view still gives
            ' True.
            dtView = OpenDataTable(strSQL, "DT", True)
            If dtView.Rows.Count <> 0 Then
                strSQL = "drop view " & strViewName
                ExecuteQuery(strSQL)
            End If

            Return True

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "DropView", "DataCommom"))
        Finally
            dtView = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The view name and query are joined into the statement as given. ExecuteQuery then applies
    ''' ReplaceIsNull to the whole text and closes the connection.
    ''' </summary>
    Public Function CreateView(ByVal strViewNm As String, ByVal strQuery As String) As Boolean
        Try
            ExecuteQuery("Create View " & strViewNm & " As " & strQuery)
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "CreateView", "DataCommom"))
        End Try
    End Function

    ''' <summary>
    ''' Object overload: anything that IsDate rejects, any value equal to Date.MinValue, and any
    ''' failed conversion all count as no date.
    ''' </summary>
    Public Function IsDateNull(ByVal dt As Object) As Boolean
        '/////////////////////////////////////////////////////////////
        '   Function Name   : IsDateNull(function)
        '   Description     : Function determines whether the date is nothing or not.
        '   Return Value    : returns a Boolean value
        '   Arguments       : Date Object
        '/////////////////////////////////////////////////////////////
        Dim dt2 As Date
        Try
            If Not IsDate(dt) Then
                Return True
            End If
            dt2 = CType(dt, DateTime)
            If dt2 = Date.MinValue Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Public access to the protected SQLDATEFORMAT, with the same quote option.
    ''' </summary>
    Public Function GetSQLDateFormatString(Optional ByVal WithQuote As Boolean = False) As String
        Return SQLDATEFORMAT(WithQuote)
    End Function

    ''' <summary>
    ''' Reads LastRunningNo for the branch and code and stores and returns the value plus one. For
    ''' example, 7 becomes 8. When no row exists, a row with 0 is inserted first, and 1 is stored
    ''' and returned.
    ''' </summary>
    Public Function GetNextBranchRunningNo(ByVal BranchCode As Integer, ByVal RunningNoCode As String) As Double
        'Gets the next running number for a Branch from the BranchRunningNumbers table.
        'Used for Voucher numbering, Batch Numbering etc
        Dim strSQL As String
        Dim objMax As Object
        Dim dMaxNo As Double

        Try
            RunningNoCode = RunningNoCode.Trim()
            dMaxNo = 1

            strSQL = "SELECT LastRunningNo FROM BranchRunningNumbers WHERE RunningNoCode='" & Replace(RunningNoCode, "'", "''") & "' AND BranchCode=" & BranchCode

            objMax = ExecuteScalar(strSQL)

            ' ExecuteScalar gives Nothing when no row matches and DBNull.Value when the column is
            ' NULL. Both cases add the row and start at 1.
            If IsNothing(objMax) OrElse IsDBNull(objMax) Then
                'Added for Branch Added after initial setup
                AddNextBranchRunningNo(BranchCode, RunningNoCode)
                dMaxNo = 1          'Assumed only first time for a branch
            Else
                dMaxNo = CDbl(objMax) + 1
            End If

            'Update for next usage
            strSQL = "UPDATE BranchRunningNumbers SET LastRunningNo=" & dMaxNo & " WHERE RunningNoCode='" & Replace(RunningNoCode, "'", "''") & "' AND BranchCode=" & BranchCode
            ' The read above and this update are separate statements, and each opens and closes
            ' the connection on its own.
            ExecuteQuery(strSQL)

            Return dMaxNo

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetNextBranchRunningNo", "DataCommon"))
        End Try

    End Function

    ''' <summary>
    ''' Inserts a starting row with LastRunningNo 0 for the branch and code. The code is trimmed and
    ''' its single quotes are doubled.
    ''' </summary>
    Public Function AddNextBranchRunningNo(ByVal BranchCode As Integer, ByVal RunningNoCode As String) As Boolean
        'Added for Branch Added after initial setup
        Dim bRetValue As Boolean = False

        Try
            Dim strSQL As String = String.Format("INSERT INTO BranchRunningNumbers(BranchCode,RunningNoCode,LastRunningNo) VALUES({0},'{1}',0)", BranchCode, Replace(RunningNoCode.Trim(), "'", "''"))
            ExecuteQuery(strSQL)
            bRetValue = True

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "AddNextBranchRunningNo", "DataCommon"))
        End Try
        Return bRetValue
    End Function

    ''' <summary>
    ''' Shared by all instances. Random is not thread-safe, so every call draws from it under this
    ''' lock.
    ''' </summary>
    Private Shared ReadOnly mRandLock As New Object
    Private Shared ReadOnly mSharedRandom As New Random

    Public Shared Function GetRandomString() As String
        Dim pNum As Integer = 0
        Dim strDateTime As String = ""
        SyncLock mRandLock
            ' Random.Next excludes its upper bound, so the number is between 1 and 999999998,
            ' written without leading zeros.
            pNum = mSharedRandom.Next(1, 999999999)
            ' The date and time follow the number on a 12-hour clock (hh), down to ten-thousandths
            ' of a second. Because the number has no fixed width, the total length varies.
            strDateTime = pNum.ToString + DateTime.Now.ToString("ddMMyyyyhhmmssffff")
        End SyncLock
        Return strDateTime
    End Function

    Public Function GetRegionDateString(ByRef PassDate As Date) As String
        Dim dt As New DataTable
        Dim strQuery As String = ""
        ' The English date is written as a literal in the provider's SQLDATEFORMAT pattern without
        ' the quote option. The query returns the first column of the first matching row, or an
        ' empty string when there is none.
        strQuery = "select  regionDate from RegionDateMst where englishdate = '" & PassDate.ToString(SQLDATEFORMAT(False)) & "'"
        dt = OpenDataTable(strQuery, , True)
        If dt.Rows.Count > 0 Then
            strQuery = dt.Rows(0)(0)
        Else
            strQuery = ""
        End If
        Return strQuery
    End Function

    Public Function CheckStoredProcedureExists(ByVal pStoredProcName As String) As Boolean
        Dim strQuery As String
        Dim pCount As Long
        Try
            If DBType = DataBaseTypeEnum.dbSQLServer Then
                strQuery = " select name from sysobjects where name = '" & Replace(pStoredProcName, "'", "''") & "' And XType='P'"
            ElseIf DBType = DataBaseTypeEnum.dbOracle Then
                strQuery = " select Tname from tab where Tname = '" & Replace(UCase(pStoredProcName), "'", "''") & "' and TabType = 'STOREDPROCEDURE'"
            End If
            ' Any returned row counts as existing. When no row is found, the function ends without
            ' an explicit Return and gives False.
            pCount = OpenDataTable(strQuery, , True).Rows.Count
            If pCount <> 0 Then
                Return True
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "CheckStoredProcedureExists", "DataCommon"))
        End Try
    End Function

    ''' <summary>
    ''' Drops the procedure only when the catalogue lookup finds it, and returns True whether or not
    ''' anything was dropped.
    ''' </summary>
    Public Function DropStoredProcedure(ByVal strSPName As String) As Boolean
        Dim strSQL As String
        Dim dtView As DataTable
        Try
            If DBType = DataBaseTypeEnum.dbSQLServer Then
                strSQL = "select * from sysobjects where name = '" & Replace(strSPName, "'", "''") & "' and xtype='P'"
            ElseIf DBType = DataBaseTypeEnum.dbOracle Then
                strSQL = " select * from tab where Tname = '" & Replace(UCase(strSPName), "'", "''") & "' and TabType = 'PROCEDURE'"
            End If
            dtView = New DataTable
            dtView = OpenDataTable(strSQL, , True)
            If dtView.Rows.Count <> 0 Then
                strSQL = "drop procedure " & strSPName
                ExecuteQuery(strSQL)
            End If
            Return True
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "DropStoredProcedure", "DataCommon"))
        End Try
    End Function
    ''' <summary>
    ''' Creates the parameter through cmd.CreateParameter, so it has the command's provider type. It
    ''' is not added to cmd.Parameters; the caller must add it.
    ''' </summary>
    Protected Function GetDBParameter(ByRef cmd As DbCommand, ByVal pName As String, ByVal pDBType As DbType, ByVal pValue As Object, Optional ByVal pParaDirection As ParameterDirection = ParameterDirection.Input) As DbParameter
        Try
            Dim pParam As DbParameter = cmd.CreateParameter()
            pParam.ParameterName = pName
            pParam.DbType = pDBType
            pParam.Direction = pParaDirection
            pParam.Value = pValue
            Return pParam
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetDBParameter", "DataCommon"))
        End Try
    End Function
    ''' <summary>
    ''' MySQL also gets ISNULL here. A query built with it and run through ExecuteQuery,
    ''' ExecuteScalar or the protected OpenDataTable is rewritten to IFNULL by ReplaceIsNull.
    ''' </summary>
    Public Function GetIsNullForSQL() As String
        If Me.DBType = DataBaseTypeEnum.dbOracle Then
            Return "NVL"
        Else
            Return "ISNULL"
        End If
    End Function

    ''' <summary>
    ''' Only Oracle gets SUBSTR. Every other provider gets SUBSTRING, which this class does not
    ''' rewrite later.
    ''' </summary>
    Public Function GetSubStringForSQL() As String
        If Me.DBType = DataBaseTypeEnum.dbOracle Then
            Return "SUBSTR"
        Else
            Return "SUBSTRING"
        End If
    End Function

    ''' <summary>
    ''' Builds a query returning every EN-US row of the table, with its description taken from the
    ''' row of the current UI language when one exists and from the English row otherwise. For
    ''' example, under fr-FR a row with a French description shows it, and one without shows the
    ''' English text.
    ''' </summary>
    Public Function GetSubQueryForLangDesc(ByVal TableName As String, ByVal DescrField As String, ByVal DescrAlias As String, ByVal PKField As String) As String
        '/////////////////////////////////////////////////////////////
        '   GetSubQueryForLangDesc
        '   Function to subttitute Language Keys
        '   for returning Queries for Fetching data
        '
        'parameters:    TableName, DescrField, DescrAlias, PKField
        'returns:       a string with the Query appended
        '/////////////////////////////////////////////////////////////
        Dim strQuery As String = String.Empty
        Try
            Dim pLangID As String = String.Empty

            ' The language is read from the current thread's UI culture. An empty name falls back
            ' to en-US, and the result is upper-cased to match the UPPER(LangID) comparisons in
            ' the query.
            pLangID = System.Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim
            If String.IsNullOrEmpty(pLangID) Then
                pLangID = "en-US"
            End If
            pLangID = pLangID.ToUpper.Trim

            ' The ISNULL here is adapted to the provider only if the caller runs the query through
            ' a method that applies ReplaceIsNull.
            strQuery = "SELECT a.*,ISNULL(b." & DescrField & ",a." & DescrField & ") AS " & DescrAlias & " FROM " & TableName & " a LEFT OUTER JOIN " & TableName & " b ON a." & PKField & "=b." & PKField & " AND UPPER(b.LangID)='" & pLangID & "' WHERE UPPER(a.LangID)='EN-US'"

            Return strQuery

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetSubQueryForLangDesc", "DataCommon"))
        End Try
    End Function

    ''' <summary>
    ''' Appends one entry to a file per day in the ErrorLogPath folder. Each entry starts with a
    ''' 12-hour timestamp line followed by the message.
    ''' </summary>
    Private Sub SaveErrorLog(ByVal strLog As String)
        Dim ErrorPath As String = ConfigurationSettings.AppSettings("ErrorLogPath").ToString
        Dim LoggingFile As IO.StreamWriter
        Dim LoggingFileName As String
        ' Trailing slashes are removed so the backslash added below is the only separator. For
        ' example, a path of Logs\ gives Logs\d05032024.txt on 5 March 2024.
        LoggingFileName = ErrorPath.TrimEnd("/"c, "\"c)
        ' The en-US culture fixes the digits and AM/PM text, whatever the thread's culture is.
        LoggingFileName = LoggingFileName + "\d" + Date.Now.ToString("ddMMyyyy", New System.Globalization.CultureInfo("en-US")) + ".txt"
        strLog = Date.Now.ToString("hh:mm:ss tt", New System.Globalization.CultureInfo("en-US")) + vbCrLf + strLog
        If (IO.File.Exists(LoggingFileName)) Then
            LoggingFile = IO.File.AppendText(LoggingFileName)
        Else
            LoggingFile = IO.File.CreateText(LoggingFileName)
        End If
        LoggingFile.WriteLine(strLog)
        'Close the stream and Release the resources
        LoggingFile.Close()
        LoggingFile.Dispose()
        LoggingFile = Nothing
        'Logging Code Ends
    End Sub

    ''' <summary>
    ''' Logs the error when ErrorLogPath is set, then returns a new Exception with the same message,
    ''' the original as InnerException and Source set to class.method. Nested callers wrap again: an
    ''' error in ExecuteScalar called from GetNextAutoNo surfaces with Source
    ''' DataCommon.GetNextAutoNo and an inner Source of DataCommon.ExecuteScalar, and each layer
    ''' writes its own log entry.
    ''' </summary>
    Public Function LANVOVEXError(ByVal ex As Exception, ByVal pSource As String, ByVal pClassName As String) As Exception
        If IsNothing(ex) Then Return Nothing
        Dim pErrMsg As String = ""
        Dim pInnerException As Exception = Nothing
        Try
            'Logs error information to a text log file chosen by user
            Try
                ' Logging runs only when the setting exists and is not blank. Any failure while
                ' writing the log is discarded, so logging never replaces the original error.
                If (ConfigurationSettings.AppSettings("ErrorLogPath") IsNot Nothing) AndAlso (ConfigurationSettings.AppSettings("ErrorLogPath").Trim().Length > 0) Then
                    pErrMsg = pClassName & "." & pSource + " --> " + ex.Source
                    pInnerException = ex.InnerException
                    ' The log line chains the Source of each inner exception, outermost first,
                    ' before the message. Stack-trace line breaks are turned into semicolons so
                    ' the trace stays on one line.
                    While pInnerException IsNot Nothing
                        pErrMsg += " --> " & pInnerException.Source

                        pInnerException = pInnerException.InnerException
                    End While

                    pErrMsg += " --> " & ex.Message
                    If Not String.IsNullOrEmpty(ex.StackTrace) AndAlso ex.StackTrace.Trim().Replace(vbCrLf, ";").Length > 0 Then
                        pErrMsg += vbCrLf & ex.StackTrace.Trim().Replace(vbCrLf, ";")
                    End If
                    SaveErrorLog(pErrMsg)
                End If
            Catch ex7 As Exception

            End Try
        Finally
        End Try

        ' The original exception is always kept as InnerException, so callers can reach the
        ' provider's own error by walking the inner chain.
        LANVOVEXError = New Exception(ex.Message, ex)
        LANVOVEXError.Source = pClassName + "." + pSource
    End Function

End Class
