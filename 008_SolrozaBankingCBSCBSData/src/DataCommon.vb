' Gives data classes one database access layer. It reads encrypted connection strings from files,
' opens a per-instance connection of the provider chosen by the DBTYPE setting, and over it runs
' queries, scalars, parameterised commands, adapter-based table saves and SQL Server bulk copies.
' Most methods open that connection through cnOpen and close it through cnClose unless a flag
' keeps it open. The overloads taking a connection and a transaction run on the caller's objects
' and leave them open. Those objects come from GetTransactionObject. Connection strings are cached
' in shared fields, so every instance uses them once loaded.
Imports System.Configuration
Imports System.Data.OleDb

Imports System.Data.SqlClient
Imports System.Data.OracleClient


Imports System.Drawing.Color
Imports System.Drawing.SystemIcons

Imports System.ComponentModel.TypeConverter
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Globalization

Imports Solroza.Banking.CBS.Enums



Partial Public Class DataCommon

    ''' <summary>
    ''' The one connection the instance methods work on. cnOpen creates it lazily, and cnClose
    ''' disposes it and sets it to Nothing, so the next cnOpen builds a fresh object. Any method
    ''' that closes it closes it for every other pending use on this instance, including a
    ''' transaction begun by GetTransactionObject.
    ''' </summary>
    Private Conn As Common.DbConnection

    ''' <summary>
    ''' Shared across all instances, so setting it True sends every later connection to the Islamic
    ''' string. If that string is still empty, the ConnectionString property reloads all connection
    ''' files on its next read.
    ''' </summary>
    Public Shared blnUseIslamicDataServer As Boolean = False
    ''' <summary>
    ''' Cached connection strings, loaded together by the ConnectionString property; an empty main
    ''' string is what triggers the first load.
    ''' </summary>
    Private Shared DBConnString As String = ""
    Private Shared DBSignConnString As String = ""
    Private Shared DBMobileConnString As String = ""
    Private Shared DBReportConnString As String = ""
    ''' <summary>
    ''' These shared fields keep one value per application domain, common to every DataCommon
    ''' instance.
    ''' </summary>
    Private Shared shtBankNature As Short = 0
    Private Shared DBIslamicDataConnString As String = ""
    Private Shared shtValidChequePrd As Short = 0
    Private Shared blnActypeWiseChg As Boolean
    Private Shared blnActypeWiseChgAssign As Boolean
    Private Shared dtRuleMaster As DataTable

    ''' <summary>
    ''' Fixed at construction from the DBTYPE setting; it decides which provider classes cnOpen,
    ''' GetDataCommand, GetDataAdapter and ExecuteScalar create.
    ''' </summary>
    Public ReadOnly DBType As EnumClass.DataBaseTypeEnum
    Private sServerName As String
    Private Const cstKeyGenID As String = "CHECKSUM_KEY_PLACEHOLDER"

    Public ReadOnly usCulture As CultureInfo
    ''' <summary>
    ''' Returns False here. A derived class can override it to send its connections to the mobile
    ''' string, which the ConnectionString property checks after the sign string and before the
    ''' reporting one.
    ''' </summary>
    Protected Overridable ReadOnly Property UseMobileServer As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Overridable like UseMobileServer; when True it wins over every other choice in the
    ''' ConnectionString property.
    ''' </summary>
    Protected Overridable ReadOnly Property UseSignServer As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Loads the connection strings in three cases: when the main one is empty, when the TestMode
    ''' setting is 1 (then on every read), or when the Islamic server is wanted but its string is
    ''' still empty. It then picks one string in the order sign, mobile, reporting, Islamic, main.
    ''' </summary>
    Private ReadOnly Property ConnectionString(ByVal pDbType As EnumClass.DataBaseTypeEnum) As String
        Get
            ' Appending "" turns a missing setting into an empty string before Trim. With TestMode
            ' at 1, every open rereads every file, so edits to the files take effect on the next
            ' connection.
            If DBConnString = "" OrElse (ConfigurationManager.AppSettings("TestMode") & "").Trim() = "1" _
                OrElse (DBIslamicDataConnString.Trim() = "" AndAlso blnUseIslamicDataServer) Then

                Dim objEncrypt As Solroza.General.clsFunctions
                Dim sFile As String = ""
                Dim strBankAppPath As String = ""
                ' A missing DBCONNFILEPATH key falls back to the application base directory.
                ' Example: a key set to "  " passes this test and fails on the next check instead
                ' of falling back.
                If IsNothing(ConfigurationManager.AppSettings("DBCONNFILEPATH")) Then
                    strBankAppPath = AppDomain.CurrentDomain.BaseDirectory
                Else
                    strBankAppPath = ConfigurationManager.AppSettings("DBCONNFILEPATH") & ""
                End If
                If String.IsNullOrEmpty(strBankAppPath) OrElse strBankAppPath.Trim() = "" Then Throw New Exception("DBCONNFILEPATH is not set in config file.")
                objEncrypt = New Solroza.General.clsFunctions

                ' The main file is required; when it is absent the read fails and the cached main
                ' string keeps its earlier value.
                sFile = strBankAppPath & "\cbsdbconn.txt"
                If System.IO.File.Exists(sFile) Then
                    DBConnString = objEncrypt.GetStringFromEncryptedFile(sFile)
                Else
                    objEncrypt = Nothing
                    Throw New Exception(sFile & " not found")
                End If

                ' The sign, mobile and reporting files are optional; each missing one falls back
                ' to the main string just read.
                sFile = strBankAppPath & "\cbsdbconnsign.txt"
                If System.IO.File.Exists(sFile) Then
                    DBSignConnString = objEncrypt.GetStringFromEncryptedFile(sFile)
                Else
                    DBSignConnString = DBConnString
                End If

                sFile = strBankAppPath & "\cbsdbconnmobile.txt"
                If System.IO.File.Exists(sFile) Then
                    DBMobileConnString = objEncrypt.GetStringFromEncryptedFile(sFile)
                Else
                    DBMobileConnString = DBConnString
                End If

                sFile = strBankAppPath & "\cbsdbconnreport.txt"
                If System.IO.File.Exists(sFile) Then
                    DBReportConnString = objEncrypt.GetStringFromEncryptedFile(sFile)
                Else
                    DBReportConnString = DBConnString
                End If

                ' The Islamic file is read only while the flag is set; otherwise its string keeps
                ' its earlier value.
                If blnUseIslamicDataServer Then

                    sFile = strBankAppPath & "\cbsdbconnIslamic.txt"
                    If System.IO.File.Exists(sFile) Then
                        DBIslamicDataConnString = objEncrypt.GetStringFromEncryptedFile(sFile)
                    Else
                        DBIslamicDataConnString = DBConnString
                    End If

                End If

                objEncrypt = Nothing

            End If
            ' Order matters: an instance whose UseSignServer is True gets the sign string even
            ' when it also asks for the reporting server or the Islamic flag is set.
            If UseSignServer Then
                Return DBSignConnString
            End If
            If UseMobileServer Then
                Return DBMobileConnString
            End If
            If UseReportingServer Then
                Return DBReportConnString
            End If
            If blnUseIslamicDataServer Then
                Return DBIslamicDataConnString
            End If
            Return DBConnString
        End Get
    End Property
    Protected ReadOnly Property UseReportingServer() As Boolean
        Get
            Return blnUseReportingServer
        End Get
    End Property
    ''' <summary>
    ''' Set once by the constructor; True gives the reporting string unless the sign or mobile
    ''' overrides take precedence.
    ''' </summary>
    Private blnUseReportingServer As Boolean
    ''' <summary>
    ''' The public constructor always uses the normal server; only derived classes can reach the
    ''' reporting one through the protected overload.
    ''' </summary>
    Public Sub New()
        Me.New(False)


    End Sub
    ''' <summary>
    ''' DBTYPE is read once, so changing that setting later does not affect this instance.
    ''' DATABASESERVER is stored as read, and is Nothing when the key is missing.
    ''' </summary>
    Protected Sub New(ByVal pUseReportingServer As Boolean)
        blnUseReportingServer = pUseReportingServer
        DBType = GetDBType()
        sServerName = ConfigurationManager.AppSettings("DATABASESERVER")
        usCulture = New CultureInfo("en-US")
    End Sub
    ''' <summary>
    ''' Makes sure Conn exists and is open. The connection string is assigned only while the
    ''' connection is not open, because ADO.NET refuses a new string on an open connection. Each
    ''' reopen rereads the ConnectionString property, so a TestMode reload takes effect then.
    ''' </summary>
    Private Sub cnOpen()
        Try
            ' GetDBType always returns one of these four values, so Conn is set after this Select.
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.SQLSERVER
                    If Conn Is Nothing Then
                        Conn = New SqlConnection
                    End If
                Case EnumClass.DataBaseTypeEnum.DB2
                    If Conn Is Nothing Then
                        Conn = New OleDbConnection
                    End If
                Case EnumClass.DataBaseTypeEnum.ORACLE
                    If Conn Is Nothing Then
                        Conn = New OracleConnection
                    End If
                Case EnumClass.DataBaseTypeEnum.MYSQL
                    If Conn Is Nothing Then
                        Conn = New Odbc.OdbcConnection
                    End If

            End Select
            If Conn.State <> ConnectionState.Open Then
                Conn.ConnectionString = ConnectionString(DBType)
                Conn.Open()

            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "cnOpen", "DataCommon", True)
        End Try

    End Sub
    ''' <summary>
    ''' Hands out the open instance connection without closing it. The caller ends with cnClose, and
    ''' any self-closing method called on this instance in between closes it too.
    ''' </summary>
    Public Function getConnObj() As Common.DbConnection
        Try
            cnOpen()
            Return Conn
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "getConnObj", "DataCommon", True)
        End Try
    End Function
    ''' <summary>
    ''' Unlike cnOpen, this builds a separate connection on each call that Conn and cnClose never
    ''' see, so the caller closes and disposes it.
    ''' </summary>
    Protected Function cnOpenSP() As Common.DbConnection
        Dim connSP As Common.DbConnection
        Try
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.SQLSERVER
                    If connSP Is Nothing Then
                        connSP = New SqlConnection
                    End If
                Case EnumClass.DataBaseTypeEnum.DB2
                    If connSP Is Nothing Then
                        connSP = New OleDbConnection
                    End If
                Case EnumClass.DataBaseTypeEnum.ORACLE
                    If connSP Is Nothing Then
                        connSP = New OracleConnection
                    End If
                Case EnumClass.DataBaseTypeEnum.MYSQL
                    If connSP Is Nothing Then
                        connSP = New Odbc.OdbcConnection
                    End If

            End Select
            If connSP.State <> ConnectionState.Open Then
                connSP.ConnectionString = ConnectionString(DBType)
                connSP.Open()
                Return connSP
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "cnOpenSP", "DataCommon", True)
        End Try
    End Function
    ''' <summary>
    ''' Calling it when Conn is already Nothing does nothing, which is why methods may call it from
    ''' both a Catch and a Finally.
    ''' </summary>
    Public Sub cnClose()
        Try
            If Conn IsNot Nothing Then
                If Conn.State <> ConnectionState.Closed Then Conn.Close()
                Conn.Dispose()
                Conn = Nothing
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "cnClose", "DataCommon", True)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Fills a DataSet with one query, first removing any table of the same name so its old rows
    ''' and columns are not merged with the new result. Passing pCloseConn False keeps Conn open for
    ''' further calls; the caller then closes it with cnClose.
    ''' </summary>
    Protected Function OpenDataSet(ByVal TableName As String, ByVal strQuery As String, Optional ByVal ds As DataSet = Nothing, Optional ByVal pCloseConn As Boolean = True) As DataSet
        Dim da As Common.DbDataAdapter
        Dim dt As DataTable
        Try
            If ds Is Nothing Then
                ds = New DataSet
            End If
            ' Example: a set already holding "Accounts" loses that table here and Fill recreates
            ' it from the query, so repeated calls with the same name do not pile up rows.
            If TableName.Trim <> "" Then
                If ds.Tables.Count > 0 Then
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
            ' With a blank name, the adapter's default table mapping picks the destination table
            ' inside the set.
            If TableName.Trim <> "" Then
                da.Fill(ds, TableName)
            Else
                da.Fill(ds)
            End If
            Return ds
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "OpenDataSet", "DataCommon", True)
        Finally
            If dt IsNot Nothing Then
                dt.Dispose()
            End If

            If da IsNot Nothing Then
                da.Dispose()
            End If

            dt = Nothing
            da = Nothing
            If pCloseConn Then
                cnClose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same as the other overload without a table name, but it always closes Conn afterwards, even
    ''' if the caller opened it through getConnObj.
    ''' </summary>
    Protected Function OpenDataSet(ByVal strQuery As String, Optional ByVal ds As DataSet = Nothing) As DataSet
        Dim da As Common.DbDataAdapter
        Dim dt As DataTable
        Try
            If ds Is Nothing Then
                ds = New DataSet
            End If
            cnOpen()
            da = GetDataAdapter(strQuery)
            da.Fill(ds)

            Return ds
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "OpenDataSet", "DataCommon", True)
        Finally
            If dt IsNot Nothing Then
                dt.Dispose()
            End If

            If da IsNot Nothing Then
                da.Dispose()
            End If

            dt = Nothing
            da = Nothing
            cnClose()

        End Try
    End Function
    ''' <summary>
    ''' Saves with the SELECT * form; the two-argument overload does the work and closes Conn.
    ''' </summary>
    Protected Function UpdateDataTable(ByRef dt As System.Data.DataTable) As Boolean

        Try
            Return UpdateDataTable(dt, False)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UpdateDataTable", "DataCommon", True)
        End Try
    End Function
    ''' <summary>
    ''' Saves like UpdateDataTable but leaves Conn open, so several tables can be saved in a row
    ''' before the caller runs cnClose. Errors carry the table name and are labelled
    ''' UpdateDataTable.
    ''' </summary>
    Protected Function UpdateDataTableOpenConn(ByRef dt As System.Data.DataTable) As Boolean
        Dim objcb As Common.DbCommandBuilder
        Dim objda As Common.DbDataAdapter
        Try
            cnOpen()
            ' The select is built from the table name only to give the command builder a source
            ' for its insert, update and delete statements, so dt.TableName must be the database
            ' table name.
            Dim strSQL As String = "SELECT * FROM " & dt.TableName

            objda = GetDataAdapter(strSQL)
            objcb = GetCommandBuilder(objda)
            objda.Update(dt)
            dt.AcceptChanges()
            Return True
        Catch ex As Exception
            ex.Data.Add("TableName", dt.TableName)
            Throw basGen.LANVOVEXError(ex, "UpdateDataTable", "DataCommon", True)
        Finally
            If objda IsNot Nothing Then
                objda.Dispose()
            End If
            If objcb IsNot Nothing Then
                objcb.Dispose()
            End If

            objda = Nothing
            objcb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' For Complete Details (objcb.GetDeleteCommand & objcb.GetInsertCommand are either not defined or Null)
    ''' </summary>
    ''' <param name="dt"></param>
    ''' <param name="UseFieldNames"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function UpdateDataTable(ByRef dt As System.Data.DataTable, ByVal UseFieldNames As Boolean) As Boolean
        Dim objcb As Common.DbCommandBuilder
        Dim objda As Common.DbDataAdapter
        Try
            cnOpen()
            Dim strSQL As String
            ' True takes the select from dbHelper.GetSelectQuery for the table name instead of
            ' SELECT *.
            If UseFieldNames = True Then
                strSQL = dbHelper.GetSelectQuery(dt.TableName)
            Else
                strSQL = "SELECT * FROM " & dt.TableName
            End If
            objda = GetDataAdapter(strSQL)
            objcb = GetCommandBuilder(objda)


            ' Update sends one statement per added, changed or deleted row. The command builder,
            ' obtained just before, is still alive at this point and is disposed only in the
            ' Finally.
            objda.Update(dt)

            ' AcceptChanges marks every row unchanged, so a second save of the same table sends
            ' nothing again.
            dt.AcceptChanges()
            Return True
        Catch ex As Exception
            ' The table name goes into ex.Data before wrapping, so the reported error shows which
            ' table failed.
            ex.Data.Add("TableName", dt.TableName)

            Throw basGen.LANVOVEXError(ex, "UpdateDataTable", "DataCommon", True)
        Finally
            cnClose()
            If objda IsNot Nothing Then
                objda.Dispose()
            End If
            If objcb IsNot Nothing Then
                objcb.Dispose()
            End If

            objda = Nothing
            objcb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies every row of dt into pTableName with SqlBulkCopy on Conn, for SQL Server only. For
    ''' other database types nothing is written and the function returns False, the Boolean default.
    ''' Without column mappings SqlBulkCopy matches columns by position, so dt's column order must
    ''' follow the destination table's.
    ''' </summary>
    Protected Function BulkInsertTable(ByRef dt As System.Data.DataTable, pTableName As String) As Boolean

        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                cnOpen()

                Dim bulkCopy As System.Data.SqlClient.SqlBulkCopy
                bulkCopy = New SqlClient.SqlBulkCopy(DirectCast(Conn, SqlClient.SqlConnection))

                bulkCopy.DestinationTableName = pTableName

                ' A timeout of 0 lets the copy run with no time limit.
                bulkCopy.BulkCopyTimeout = 0
                bulkCopy.WriteToServer(dt)

                Return True
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "BulkInsertTable", "DataCommon", True)
        Finally
            ' Conn is closed for every database type, also when no copy ran.
            cnClose()
        End Try
    End Function

    ''' <summary>
    ''' Works like the two-argument UpdateDataTable but has no Catch. The provider's own exception
    ''' reaches the caller unwrapped and without the table name in its Data, while the Finally still
    ''' disposes and closes.
    ''' </summary>
    Protected Function UpdateDataTableWithOutCatch(ByRef dt As System.Data.DataTable, ByVal UseFieldNames As Boolean) As Boolean
        Dim objcb As Common.DbCommandBuilder
        Dim objda As Common.DbDataAdapter
        Try
            cnOpen()
            Dim strSQL As String
            If UseFieldNames = True Then
                strSQL = dbHelper.GetSelectQuery(dt.TableName)
            Else
                strSQL = "SELECT * FROM " & dt.TableName
            End If
            objda = GetDataAdapter(strSQL)
            objcb = GetCommandBuilder(objda)

            objda.Update(dt)

            dt.AcceptChanges()
            Return True

        Finally
            If objda Is Nothing = False Then
                objda.Dispose()
            End If
            If objcb Is Nothing = False Then
                objcb.Dispose()
            End If
            cnClose()
            objda = Nothing
            objcb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves inside the caller's transaction: the adapter runs on pConnObj, and nothing here opens,
    ''' closes, commits or rolls back. Those steps stay with the caller that got both objects from
    ''' GetTransactionObject.
    ''' </summary>
    Protected Function UpdateDataTable(ByRef dt As System.Data.DataTable, ByVal UseFieldNames As Boolean, ByVal pConnObj As Common.DbConnection, ByVal pTransObj As Common.DbTransaction) As Boolean
        Dim objcb As Common.DbCommandBuilder
        Dim objda As Common.DbDataAdapter
        Try
            Dim strSQL As String
            If UseFieldNames = True Then
                strSQL = dbHelper.GetSelectQuery(dt.TableName)
            Else
                strSQL = "SELECT * FROM " & dt.TableName
            End If
            objda = GetDataAdapter(strSQL, pConnObj)
            ' The command builder's generated statements take their connection and transaction
            ' from the select command, so this assignment is what puts the inserts, updates and
            ' deletes inside the transaction.
            objda.SelectCommand.Transaction = pTransObj
            objcb = GetCommandBuilder(objda)
            objda.Update(dt)


            dt.AcceptChanges()
            Return True
        Catch ex As Exception
            ex.Data.Add("TableName", dt.TableName)

            Throw basGen.LANVOVEXError(ex, "UpdateDataTable", "DataCommon", True)
        Finally
            If objda IsNot Nothing Then
                objda.Dispose()
            End If
            objda = Nothing
            If objcb IsNot Nothing Then
                objcb.Dispose()
            End If
            objcb = Nothing

        End Try
    End Function
    ''' <summary>
    ''' pSQL gives the select the command builder works from, so the save can target a query rather
    ''' than the whole table. pIsTableName True ignores pSQL and uses SELECT * on dt.TableName.
    ''' </summary>
    Protected Function UpdateDataTable(ByRef dt As System.Data.DataTable, ByVal pSQL As String, Optional pIsTableName As Boolean = False) As Boolean
        Dim objcb As Common.DbCommandBuilder
        Dim objda As Common.DbDataAdapter
        Try
            cnOpen()
            Dim strSQL As String
            If pIsTableName = True Then
                strSQL = "SELECT * FROM " & dt.TableName
            Else
                strSQL = pSQL
            End If
            objda = GetDataAdapter(strSQL)
            objcb = GetCommandBuilder(objda)
            objda.Update(dt)
            dt.AcceptChanges()
            Return True
        Catch ex As Exception
            ex.Data.Add("TableName", dt.TableName)
            Throw basGen.LANVOVEXError(ex, "UpdateDataTable", "DataCommon", True)
        Finally
            cnClose()
            If objda IsNot Nothing Then
                objda.Dispose()
            End If

            objda = Nothing
            If objcb IsNot Nothing Then
                objcb.Dispose()
            End If
            objcb = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs a non-query on Conn and returns the affected row count. The timeout is in seconds, 180
    ''' by default; 0 or a negative value keeps the provider's default. On failure Conn is closed
    ''' even when CloseTheConnection is False, and the query text is added to the error label.
    ''' </summary>
    Protected Function ExecuteQuery(ByVal strQuery As String, Optional ByVal CloseTheConnection As Boolean = True, Optional pQryTimeOut As Short = 180) As Integer
        Dim ocmd As Common.DbCommand
        Dim iRows As Integer = 0
        ' cnOpen sits outside the Try, so an open failure arrives wrapped only by cnOpen's own
        ' handler, under the name cnOpen.
        cnOpen()
        Try
            ocmd = GetDataCommand(strQuery)
            If pQryTimeOut > 0 Then
                ocmd.CommandTimeout = pQryTimeOut
            End If
            If ocmd IsNot Nothing Then
                iRows = ocmd.ExecuteNonQuery
            End If
            Return iRows
        Catch ex As Exception


            cnClose()
            Throw basGen.LANVOVEXError(ex, "ExecuteQuery -" & strQuery, "DataCommon", True)


        Finally
            If ocmd IsNot Nothing Then
                ocmd.Dispose()
            End If
            ocmd = Nothing
            If CloseTheConnection Then
                cnClose()
            End If

        End Try

    End Function
    ''' <summary>
    ''' Runs the statement on the caller's connection and transaction and leaves both open; Conn is
    ''' not touched.
    ''' </summary>
    Protected Function ExecuteQuery(ByVal strQuery As String, ByVal pConnObj As Common.DbConnection, ByVal pTransObj As Common.DbTransaction) As Integer
        Dim ocmd As Common.DbCommand
        Dim iRows As Integer = 0
        Try
            ocmd = GetDataCommand(strQuery, pConnObj)
            If ocmd IsNot Nothing Then
                ocmd.Transaction = pTransObj
                iRows = ocmd.ExecuteNonQuery
            End If
            Return iRows
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "ExecuteQueryOverLoaded -" & strQuery, "DataCommon", True)
        Finally
            If ocmd IsNot Nothing Then
                ocmd.Dispose()
            End If
            ocmd = Nothing
        End Try
    End Function
    'Suppress Error log generation
    Protected Function ExecuteQueryForErrorLog(ByVal strQuery As String, Optional ByVal CloseTheConnection As Boolean = True, Optional pQryTimeOut As Short = 180) As Integer
        ' Matches ExecuteQuery, except that the error label omits the query text and the last
        ' argument to basGen.LANVOVEXError is False.
        Dim ocmd As Common.DbCommand
        Dim iRows As Integer = 0
        cnOpen()
        Try
            ocmd = GetDataCommand(strQuery)
            If pQryTimeOut > 0 Then
                ocmd.CommandTimeout = pQryTimeOut
            End If
            If ocmd IsNot Nothing Then
                iRows = ocmd.ExecuteNonQuery
            End If
            Return iRows
        Catch ex As Exception


            cnClose()
            Throw basGen.LANVOVEXError(ex, "ExecuteQuery", "DataCommon", False)


        Finally
            If ocmd IsNot Nothing Then
                ocmd.Dispose()
            End If
            ocmd = Nothing
            If CloseTheConnection Then
                cnClose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Begins a transaction on Conn and returns Conn through pOutConnObject. The caller passes both
    ''' to the overloads taking a connection and transaction, commits or rolls back, then calls
    ''' cnClose. Any self-closing method called on this instance before that closes the connection
    ''' under the open transaction.
    ''' </summary>
    Protected Function GetTransactionObject(ByRef pOutConnObject As Common.DbConnection) As Common.DbTransaction
        Try
            cnOpen()
            pOutConnObject = Conn
            Return Conn.BeginTransaction
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetTransactionObject", "DataCommon", True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the first column of the first row. That is Nothing when the query returns no rows
    ''' and DBNull.Value when the value itself is null. The first SqlCommand is replaced by the one
    ''' for DBType.
    ''' </summary>
    Protected Function ExecuteScalar(ByVal strQuery As String, Optional ByVal CloseTheConnection As Boolean = True) As Object
        Dim ocmd As Common.DbCommand
        Dim oValue As Object = Nothing
        cnOpen()
        Try
            ocmd = New SqlClient.SqlCommand
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ocmd = New SqlClient.SqlCommand(strQuery, Conn)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ocmd = New OracleClient.OracleCommand(strQuery, Conn)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.DB2 Then
                ocmd = New OleDb.OleDbCommand(strQuery, Conn)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.MYSQL Then
                ocmd = New Odbc.OdbcCommand(strQuery, Conn)
            End If
            oValue = ocmd.ExecuteScalar()
            Return oValue
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "ExecuteScalar - " & strQuery, "DataCommon", True)

        Finally
            If ocmd IsNot Nothing Then
                ocmd.Dispose()
            End If

            ocmd = Nothing
            If CloseTheConnection Then
                cnClose()
            End If

        End Try

    End Function
    ''' <summary>
    ''' DirectCast requires pConnObj and pTransObj to be of the provider type matching DBType; a
    ''' mismatched object throws InvalidCastException, which is wrapped like any other error. A
    ''' Nothing transaction casts to Nothing, and the query then runs outside a transaction.
    ''' </summary>
    Protected Function ExecuteScalar(ByVal strQuery As String, ByVal pConnObj As Common.DbConnection, ByVal pTransObj As Common.DbTransaction) As Object
        Dim ocmd As Common.DbCommand
        Dim oValue As Object = Nothing
        Try
            ocmd = New SqlClient.SqlCommand
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ocmd = New SqlClient.SqlCommand(strQuery, DirectCast(pConnObj, SqlClient.SqlConnection), DirectCast(pTransObj, SqlClient.SqlTransaction))
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ocmd = New OracleClient.OracleCommand(strQuery, DirectCast(pConnObj, OracleClient.OracleConnection), DirectCast(pTransObj, OracleClient.OracleTransaction))
            ElseIf DBType = EnumClass.DataBaseTypeEnum.DB2 Then
                ocmd = New OleDb.OleDbCommand(strQuery, DirectCast(pConnObj, OleDb.OleDbConnection), DirectCast(pTransObj, OleDb.OleDbTransaction))
            ElseIf DBType = EnumClass.DataBaseTypeEnum.MYSQL Then
                ocmd = New Odbc.OdbcCommand(strQuery, DirectCast(pConnObj, Odbc.OdbcConnection), DirectCast(pTransObj, Odbc.OdbcTransaction))
            End If
            oValue = ocmd.ExecuteScalar()
            Return oValue
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "ExecuteScalarOverloaded - " & strQuery, "DataCommon", True)
        Finally
            If ocmd Is Nothing = False Then
                ocmd.Dispose()
            End If
            ocmd = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs a command the caller built, attaching Conn to it. Conn is opened here only when it does
    ''' not exist yet, and it stays open unless CloseConn is True. A Nothing command returns 0
    ''' without touching the connection.
    ''' </summary>
    Protected Function ExecuteCommand(ByRef mCommand As Common.DbCommand, Optional ByVal CloseConn As Boolean = False) As Integer
        Try
            Dim iRows As Integer = 0
            If mCommand IsNot Nothing Then
                If Conn Is Nothing Then
                    cnOpen()
                End If

                mCommand.Connection = Conn
                iRows = mCommand.ExecuteNonQuery
            End If

            Return iRows
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "ExecuteCommand", "DataCommon", True)
        Finally
            If CloseConn Then
                cnClose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Maps the DBTYPE setting, in any letter case, to a provider: MSSQL, MYSQL, ORACLE or DB2. A
    ''' missing key or any other value, including one with surrounding spaces, leaves SQLSERVER.
    ''' </summary>
    Private Function GetDBType() As EnumClass.DataBaseTypeEnum
        Dim strvalue As String = ""
        GetDBType = EnumClass.DataBaseTypeEnum.SQLSERVER

        If ConfigurationManager.AppSettings("DBTYPE") IsNot Nothing Then

            strvalue = ConfigurationManager.AppSettings("DBTYPE").ToUpper
            If strvalue = "MSSQL" Then
                GetDBType = EnumClass.DataBaseTypeEnum.SQLSERVER
            ElseIf strvalue = "MYSQL" Then
                GetDBType = EnumClass.DataBaseTypeEnum.MYSQL
            ElseIf strvalue = "ORACLE" Then
                GetDBType = EnumClass.DataBaseTypeEnum.ORACLE
            ElseIf strvalue = "DB2" Then
                GetDBType = EnumClass.DataBaseTypeEnum.DB2
            End If
        End If

    End Function
    ''' <summary>
    ''' Runs a parameterised select on the instance connection and closes it. The adapter fills
    ''' the table the way OpenDataTable does, so the rows can be saved back with UpdateDataTable.
    ''' </summary>
    Protected Function OpenCommandTable(ByVal cmd As Common.DbCommand, ByVal pTableName As String) As DataTable
        ' The provider factory is looked up from cmd.Connection, so cmd must already have a
        ' connection. Fill opens that connection if it is closed and closes it again afterwards;
        ' cnClose here closes only Conn.
        Dim dt As New DataTable(pTableName)
        Try
            Using da As Common.DbDataAdapter = Common.DbProviderFactories.GetFactory(cmd.Connection).CreateDataAdapter()
                da.SelectCommand = cmd
                da.Fill(dt)
            End Using
            Return dt
        Finally
            cnClose()
        End Try
    End Function
    ''' <summary>
    ''' Runs sql with the values bound in order to @p0, @p1, ... and returns the rows. Columns are
    ''' left writable, since callers fill computed columns row by row.
    ''' </summary>
    Protected Function OpenParamTable(ByVal pTableName As String, ByVal sql As String, ByVal ParamArray pValues() As Object) As DataTable
        ' GetDataCommand opens Conn and binds the command to it, so the reader runs on Conn, which
        ' the Finally closes even on error.
        Dim dt As New DataTable(pTableName)
        Dim cmd As Common.DbCommand = Nothing
        Try
            cmd = GetDataCommand(sql)
            AddParams(cmd, pValues)
            Using rd As Common.DbDataReader = cmd.ExecuteReader()
                dt.Load(rd)
            End Using
            ' Load takes column flags from the reader's schema, which is what can leave a column
            ' read-only.
            For Each col As DataColumn In dt.Columns
                col.ReadOnly = False
            Next
            Return dt
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
            cnClose()
        End Try
    End Function

    ''' <summary>Runs an update with the values bound in order to @p0, @p1, ... and returns the rows changed.</summary>
    Protected Function ExecuteParamQuery(ByVal sql As String, ByVal ParamArray pValues() As Object) As Integer
        ' Like OpenParamTable, it binds on Conn through GetDataCommand and closes Conn in the
        ' Finally. Errors from running the statement reach the caller unwrapped.
        Dim cmd As Common.DbCommand = Nothing
        Try
            cmd = GetDataCommand(sql)
            AddParams(cmd, pValues)
            Return cmd.ExecuteNonQuery()
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
            cnClose()
        End Try
    End Function

    ''' <summary>
    ''' Numbers the added rows of one save by key: a key's first row takes pStoredNext(), the next
    ''' number after those already stored, and each later row of that key the number after the last
    ''' one given, since the rows before it are not stored yet. pGiven holds the last number per key.
    ''' </summary>
    Protected Shared Function NextNumberInSave(Of TKey)(ByVal pGiven As System.Collections.Generic.Dictionary(Of TKey, Integer), ByVal pKey As TKey, ByVal pStoredNext As Func(Of Integer)) As Integer
        ' Example: for a new key "A" whose pStoredNext returns 5, the first row gets 5, the next
        ' row of "A" gets 6 and the one after 7. A new key "B" calls pStoredNext once, say getting
        ' 2. pStoredNext runs at most once per key for the life of pGiven, so one dictionary
        ' should cover exactly one save.
        Dim lastGiven As Integer
        If pGiven.TryGetValue(pKey, lastGiven) Then
            lastGiven += 1
        Else
            lastGiven = pStoredNext()
        End If
        pGiven(pKey) = lastGiven
        Return lastGiven
    End Function

    ''' <summary>Binds the values in order to @p0, @p1, ...; Nothing goes in as DBNull.</summary>
    Protected Sub AddParams(ByVal cmd As Common.DbCommand, ByVal pValues() As Object)
        ' Example: three values give @p0, @p1 and @p2 in that order. A ParamArray call with no
        ' values gives an empty array and adds no parameter.
        For i As Integer = 0 To pValues.Length - 1
            Dim prm As Common.DbParameter = cmd.CreateParameter()
            prm.ParameterName = "@p" & i
            ' If() keeps the value unless it is Nothing, in which case DBNull.Value is sent, since
            ' ADO.NET treats a Nothing parameter value as not supplied rather than SQL NULL.
            prm.Value = If(pValues(i), DBNull.Value)
            cmd.Parameters.Add(prm)
        Next
    End Sub

    ''' <summary>
    ''' Fills dtTable from strSQL on Conn, creating the table when the caller passes Nothing. The
    ''' same table comes back through both the ByRef argument and the return value. pCloseConn False
    ''' keeps Conn open for the next call.
    ''' </summary>
    Public Function OpenDataTable(ByVal strSQL As String, ByRef dtTable As DataTable, Optional ByVal TableName As String = "", Optional ByVal pCloseConn As Boolean = True) As DataTable
        Dim objDA As Common.DbDataAdapter
        Try
            cnOpen()

            If IsNothing(dtTable) Then dtTable = New DataTable

            objDA = GetDataAdapter(strSQL)
            ' Fill adds to any rows already in a table passed by reference. The name is set
            ' afterwards, so the default "" clears any earlier name, except on a table that
            ' belongs to a DataSet, which keeps its name.
            objDA.Fill(dtTable)
            If TableName <> "" OrElse dtTable.DataSet Is Nothing Then dtTable.TableName = TableName
            Return dtTable
        Catch ex As Exception

            ' Only the server and database names go into the error data, not the full connection
            ' string.
            If Conn IsNot Nothing AndAlso Not String.IsNullOrEmpty(Conn.ConnectionString) Then
                ex.Data.Add("ConnString", "Server=" & Conn.DataSource & ";Database=" & Conn.Database)
            End If
            ex.Data.Add("TableName", TableName)
            Throw basGen.LANVOVEXError(ex, "OpenDataTable -" & strSQL, "DataCommon", True)
        Finally
            If pCloseConn Then
                cnClose()
            End If
            If objDA IsNot Nothing Then
                objDA.Dispose()
            End If

            objDA = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Opens Conn and returns a command for DBType bound to it. A blank query returns a SqlCommand
    ''' with no text or connection, whatever DBType is.
    ''' </summary>
    Protected Function GetDataCommand(ByVal strQuery As String) As Common.DbCommand

        Dim com As Common.DbCommand = Nothing
        cnOpen()

        Try
            com = New SqlClient.SqlCommand
            If strQuery.Trim() <> "" Then

                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    com = New SqlClient.SqlCommand(strQuery, Conn)
                ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    com = New OracleClient.OracleCommand(strQuery, Conn)
                ElseIf DBType = EnumClass.DataBaseTypeEnum.DB2 Then
                    com = New OleDb.OleDbCommand(strQuery, Conn)
                ElseIf DBType = EnumClass.DataBaseTypeEnum.MYSQL Then
                    com = New Odbc.OdbcCommand(strQuery, Conn)
                End If
            End If
            Return com
        Catch ex As Exception


            Throw basGen.LANVOVEXError(ex, "GetDataCommond", "DataCommon", True)
        Finally

        End Try


    End Function
    ''' <summary>
    ''' Builds the command on the caller's connection without opening anything; pConnObj must be the
    ''' connection type of DBType's provider.
    ''' </summary>
    Private Function GetDataCommand(ByVal strQuery As String, ByVal pConnObj As Common.DbConnection) As Common.DbCommand

        Dim com As Common.DbCommand = Nothing

        Try
            com = New SqlClient.SqlCommand

            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                com = New SqlClient.SqlCommand(strQuery, pConnObj)

            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                com = New OracleClient.OracleCommand(strQuery, pConnObj)

            ElseIf DBType = EnumClass.DataBaseTypeEnum.DB2 Then
                com = New OleDb.OleDbCommand(strQuery, pConnObj)

            ElseIf DBType = EnumClass.DataBaseTypeEnum.MYSQL Then
                com = New Odbc.OdbcCommand(strQuery, pConnObj)

            End If

            Return com
        Catch ex As Exception


            Throw basGen.LANVOVEXError(ex, "GetDataCommondOverLoaded", "DataCommon", True)
        Finally

        End Try


    End Function
    ''' <summary>
    ''' Builds the adapter on Conn, which must already exist; every caller in this class runs cnOpen
    ''' before asking for an adapter.
    ''' </summary>
    Private Function GetDataAdapter(ByVal strSQL As String) As Common.DbDataAdapter
        Dim objDA As Common.DbDataAdapter
        Try
            objDA = New SqlClient.SqlDataAdapter
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                objDA = New SqlClient.SqlDataAdapter(strSQL, DirectCast(Conn, SqlConnection))
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                objDA = New OracleClient.OracleDataAdapter(strSQL, DirectCast(Conn, OracleConnection))
            ElseIf DBType = EnumClass.DataBaseTypeEnum.MYSQL Then
                objDA = New Odbc.OdbcDataAdapter(strSQL, DirectCast(Conn, Odbc.OdbcConnection))
            ElseIf DBType = EnumClass.DataBaseTypeEnum.DB2 Then
                objDA = New System.Data.OleDb.OleDbDataAdapter(strSQL, DirectCast(Conn, OleDbConnection))

            End If

            Return objDA
        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetDataAdapter", "DataCommon", True)
        Finally
            ' Clearing the local does not change the result, because Return has already taken the
            ' adapter before Finally runs.
            objDA = Nothing

        End Try

    End Function

End Class
