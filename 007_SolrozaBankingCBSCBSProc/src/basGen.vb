' Shared data access and utility helpers: opens a per-thread OLE DB connection from app settings,
' reads query results into DataTables or DataSets, writes row changes back and runs non-query SQL.
' Each data helper calls cnOpen, does its work, and calls cnClose in Finally. Any failure is
' passed through LANVOVEXError, which logs it and returns a wrapped exception for the helper to
' throw. The rest builds fixed HTML page fragments and provides lenient conversions that return 0
' instead of throwing, plus small helpers for branch codes, collection keys and day clamping.
Imports System.IO
Imports System.Data.OleDb
Imports System.Configuration
Imports System.Globalization
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Module basGen
    ''' <summary>
    ''' Supplies the class part of the "class.method" name that LANVOVEXError writes into log
    ''' entries and into the wrapped exception's Source.
    ''' </summary>
    Private Const modName As String = "basGen"
    <ThreadStatic()> Public Conn As OleDbConnection
    Private Const ERRORLOGFILE As String = "Error.log"
    Public gAdocnMain As Data.ConnectionState
    ''' <summary>
    ''' Unlike Conn this field is not thread-static, so it is shared by all threads; cnOpen rebuilds
    ''' it in full before each use.
    ''' </summary>
    Private ConnectStr As String = ""
    Public ReadOnly Property DataBaseName() As DataBaseTypeEnum
        Get
            ' The DBType key must exist, because Trim is called on its value. Values are compared
            ' after trimming and upper-casing, and anything other than SQL or ORACLE, including
            ' blank, maps to SQLSERVER.
            Select Case UCase(ConfigurationManager.AppSettings("DBType").Trim)
                Case "SQL"
                    DataBaseName = DataBaseTypeEnum.SQLSERVER
                Case "ORACLE"
                    DataBaseName = DataBaseTypeEnum.ORACLE
                Case Else
                    DataBaseName = DataBaseTypeEnum.SQLSERVER
            End Select
        End Get
    End Property
    Public Function cnOpen() As Boolean
        Try
            ' The provider and catalog are fixed; only the user, password and server come from the
            ' USERID, PWD and DATABASESERVER settings.
            ConnectStr = "Provider=SQLOLEDB.1;Persist Security Info=False;User ID=" & ConfigurationManager.AppSettings("USERID") & ";Password=" & ConfigurationManager.AppSettings("PWD") & ";Initial Catalog=CBSNET;Data Source=" & ConfigurationManager.AppSettings("DATABASESERVER")

            If Trim(ConnectStr) = "" Or ConnectStr Is Nothing Then
                Throw New ArgumentNullException("CnOpen", "Connection string not defined.")
            End If

            If Conn Is Nothing Then Conn = New OleDb.OleDbConnection
            ' Conn is one connection per thread, shared by every caller on that thread. An open one is closed here and
            ' reopened, and each helper closes it in Finally. Do not call these helpers while
            ' another is still using Conn.
            If Conn.State = ConnectionState.Open Then Conn.Close()
            Conn.ConnectionString = ConnectStr
            Conn.Open()

        Catch ex As Exception
            ' Open failures such as a bad server or login are logged and rethrown with Source
            ' "basGen.cnOpen", so the calling helper's log entry shows that source in its chain.
            Throw LANVOVEXError(ex, "cnOpen", modName)
        End Try
    End Function
    ''' <summary>
    ''' Closes Conn if it is open and then disposes it. The reference stays in Conn, so the next
    ''' cnOpen finds it set and assigns its connection string again.
    ''' </summary>
    Public Function cnClose() As Boolean
        Try
            If Not Conn Is Nothing AndAlso Conn.State = ConnectionState.Open Then
                Conn.Close()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "cnclose", modName)
        Finally
            If Not Conn Is Nothing Then Conn.Dispose()
        End Try
    End Function
    Public Function LANVOVEXError(ByVal ex As Exception, ByVal pSource As String, ByVal pClassName As String) As Exception
        ' A Nothing exception produces Nothing and nothing is logged.
        If IsNothing(ex) Then Return Nothing
        Dim strlog As String = ""
        Dim x As Exception : x = Nothing
        Try
            ' Both the dated file and the database row are written only when ErrorLogPath is set
            ' and non-blank; otherwise the exception is only wrapped.
            If Not ConfigurationManager.AppSettings("ErrorLogPath") Is Nothing AndAlso ConfigurationManager.AppSettings("ErrorLogPath").Trim.Length > 0 Then
                ' Builds "class.method --> source --> inner sources... --> message". For example,
                ' OpenDataSet wrapping cnOpen's exception gives "basGen.OpenDataSet -->
                ' basGen.cnOpen --> <provider source> --> <message>", so an error passing through
                ' two helpers is logged once by each.
                strlog = pClassName & "." & pSource & " --> " & ex.Source
                x = ex.InnerException
                While Not x Is Nothing
                    strlog &= " --> " & x.Source
                    x = x.InnerException
                End While
                strlog &= " --> " & ex.Message
                ' ChgHistTable and ChgHistField are optional entries in ex.Data; when non-blank,
                ' each is appended in quotes so the log names the table and field involved.
                If Not ex.Data.Item("ChgHistTable") Is Nothing AndAlso ex.Data.Item("ChgHistTable").ToString.Trim.Length > 0 Then
                    strlog &= ", ChgHistTable = """ & ex.Data.Item("ChgHistTable") & """"
                End If
                If Not ex.Data.Item("ChgHistField") Is Nothing AndAlso ex.Data.Item("ChgHistField").ToString.Trim.Length > 0 Then
                    strlog &= ", ChgHistField = """ & ex.Data.Item("ChgHistField") & """"
                End If
                ' The stack trace goes on one extra line, with its CRLFs turned into ";" so each
                ' frame stays inside the same entry.
                If (Not String.IsNullOrEmpty(ex.StackTrace)) AndAlso ex.StackTrace.Trim.Replace(vbCrLf, ";").Length > 0 Then
                    strlog &= vbCrLf & ex.StackTrace.Trim.Replace(vbCrLf, ";")
                End If
                SaveErrorLog(strlog)
                SaveErrorLogToData(strlog, pClassName, pSource)
            End If
        Catch ex1 As Exception
        Finally
        End Try
        ' This step runs even when logging failed, because the Catch above swallows every logging
        ' error. The result keeps the original message and has ex as InnerException, and callers
        ' Throw it.
        LANVOVEXError = New Exception(ex.Message, ex)
        LANVOVEXError.Source = pClassName & "." & pSource
    End Function
    Private Sub SaveErrorLogToData(ByVal strLog As String, strClassName As String, strFunctionName As String)
        Dim objdBankMaster As New CBSData.dBankMaster
        Try
            ' The class and function names are passed as separate arguments next to the full text.
            objdBankMaster.SaveErrorLogToData(0, EnumErrorLogType.ErrorLog, strClassName, strFunctionName, strLog, "", 0, "")
        Catch ex As Exception
            ' If the database write fails, the text is already in the dated file, written by the
            ' caller. No exception leaves this method.
        Finally
            objdBankMaster = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Writes "path----&gt;source---&gt;message" to the Windows Application event log as an Error
    ''' with event id 10011 under the source "LANVOVEX CoreBanking". Unlike LANVOVEXError, nothing
    ''' here is caught.
    ''' </summary>
    Public Sub WriteErrorLog(ByVal ex As Exception, ByVal ErrorPath As String)
        Dim strlog As String = ""
        strlog = ErrorPath & "---->" & ex.Source & "--->" & ex.Message
        Dim eventLog As System.Diagnostics.EventLog
        eventLog = New System.Diagnostics.EventLog("Application")
        eventLog.Source = "LANVOVEX CoreBanking"
        eventLog.WriteEntry(strlog, EventLogEntryType.Error, 10011)
        eventLog.Dispose()
        eventLog = Nothing

    End Sub

    ''' <summary>
    ''' Fills a DataTable from strQuery and returns it, creating the table when none is passed.
    ''' </summary>
    Public Function OpenDataSet(ByVal TableName As String, ByVal strQuery As String, Optional ByVal dt As Data.DataTable = Nothing) As Data.DataTable
        Try
            ' VB's Trim turns Nothing into "", so a Nothing query is rejected here as well. The
            ' throw is inside Try, so it is also logged and wrapped.
            If Trim(strQuery) = "" Then
                Throw New ArgumentNullException("OpenDataset", "No value for the Query")
            End If
            ' A table that is passed in is filled in place: its existing rows stay, and fetched
            ' rows are added, or refresh rows with the same primary key if one is defined.
            If dt Is Nothing Then
                dt = New Data.DataTable
            End If
            ' The connection is already open, so Fill leaves it open; cnClose in Finally then
            ' closes and disposes it.
            cnOpen()

            Dim DS As Data.DataSet
            DS = New Data.DataSet()

            Dim AdapterLoad As OleDbDataAdapter = New OleDbDataAdapter(strQuery, Conn)
            AdapterLoad.Fill(dt)

            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "OpenDataSet", modName)
        Finally
            cnClose()
        End Try
    End Function
    ''' <summary>
    ''' Fill names the tables "Table", "Table1" and so on, one per result set. They must be renamed
    ''' to real table names before UpdateDataSet, which builds its SELECT from each table's name.
    ''' </summary>
    Public Function OpenDataSet(ByVal strQuery As String, Optional ByVal ds As Data.DataSet = Nothing) As Data.DataSet
        Try
            If Trim(strQuery) = "" Then
                Throw New ArgumentNullException("OpenDataset", "No value for the Query")
            End If
            If ds Is Nothing Then
                ds = New Data.DataSet
            End If
            cnOpen()

            Dim AdapterLoad As OleDbDataAdapter = New OleDbDataAdapter(strQuery, Conn)
            AdapterLoad.Fill(ds)

            Return ds

        Catch ex As Exception
            Throw LANVOVEXError(ex, "OpenDataset", modName)
        Finally
            cnClose()
        End Try
    End Function
    ''' <summary>
    ''' Saves pending row changes for the chosen tables in ds on one open connection and returns the
    ''' same DataSet.
    ''' </summary>
    Public Function UpdateDataSet(ByVal ds As Data.DataSet, Optional ByVal TableName As String = "*") As Data.DataSet
        Try
            cnOpen()
            Dim strQuery As String
            For Each Rs As Data.DataTable In ds.Tables
                ' TableName is searched case-insensitively for each table's name. For example,
                ' "Accounts,Branch" selects a table named Branch because InStr returns 10, not 0;
                ' any table whose name is a substring of the list is selected too. "*" selects
                ' every table.
                If InStr(TableName, Rs.TableName, CompareMethod.Text).ToString <> "0" Or TableName = "*" Then
                    ' The SELECT only gives the command builder the schema. The builder needs a
                    ' primary key or unique column in it to generate UPDATE and DELETE.
                    strQuery = "select * from " & Rs.TableName
                    Dim AdapterUpdate As OleDbDataAdapter = New OleDbDataAdapter(strQuery, Conn)
                    Dim CB As OleDbCommandBuilder = New OleDbCommandBuilder(AdapterUpdate)
                    ' Deletes are sent first, then edits, then inserts, so a row deleted and
                    ' re-added with the same key is removed before it is inserted. No transaction
                    ' wraps these calls, so rows saved before a failure stay saved.
                    AdapterUpdate.Update(Rs.Select(Nothing, Nothing, Data.DataViewRowState.Deleted))
                    AdapterUpdate.Update(Rs.Select(Nothing, Nothing, Data.DataViewRowState.ModifiedCurrent))
                    AdapterUpdate.Update(Rs.Select(Nothing, Nothing, Data.DataViewRowState.Added))
                End If
            Next
            Return ds

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDataset", modName)
        Finally
            cnClose()
        End Try

    End Function
    ''' <summary>
    ''' Same steps as UpdateDataSet for a single table. It returns True on success, throws on
    ''' failure, and logs errors under the name UpdateDataset.
    ''' </summary>
    Public Function UpdateDataTable(ByRef dtTable As Data.DataTable, Optional ByVal TableName As String = "*") As Boolean
        Try
            cnOpen()
            Dim strQuery As String
            If InStr(TableName, dtTable.TableName, CompareMethod.Text).ToString <> "0" Or TableName = "*" Then
                strQuery = "select * from " & dtTable.TableName
                Dim AdapterUpdate As OleDbDataAdapter = New OleDbDataAdapter(strQuery, Conn)
                Dim CB As OleDbCommandBuilder = New OleDbCommandBuilder(AdapterUpdate)
                AdapterUpdate.Update(dtTable.Select(Nothing, Nothing, Data.DataViewRowState.Deleted))
                AdapterUpdate.Update(dtTable.Select(Nothing, Nothing, Data.DataViewRowState.ModifiedCurrent))
                AdapterUpdate.Update(dtTable.Select(Nothing, Nothing, Data.DataViewRowState.Added))
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDataset", modName)
        Finally
            cnClose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the provider's affected-row count, which is -1 for statements such as DDL that
    ''' affect no rows.
    ''' </summary>
    Public Function ExecuteQuery(ByVal strQuery As String) As Integer
        Try
            If Trim(strQuery) = "" Then
                Throw New ArgumentNullException("ExecuteQuery", "No value for the Query")
            End If
            cnOpen()
            Dim Command As OleDbCommand : Command = New OleDbCommand(strQuery, Conn)
            Dim i As Integer
            i = Command.ExecuteNonQuery()
            ' cnClose runs again in Finally. That second call finds Conn already closed and only
            ' disposes it again.
            cnClose()
            Return i
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ExecuteQuery", modName)
        Finally
            cnClose()
        End Try
    End Function
    ''' <summary>
    ''' Builds the top menu bar as an HTML table. Entry pages (blnEntry True) get width 770 and
    ''' other pages 796; on any error the result is "".
    ''' </summary>
    Public Function ReplaceToolbarTag(ByVal blnEntry As Boolean) As String
        Try
            Dim strToolBar As String
            If Not blnEntry Then
                strToolBar = "<TABLE width=796 BORDER=0 CELLPADDING=1 CELLSPACING=0 bgcolor='#669999'>" & vbCrLf
            Else
                strToolBar = "<TABLE width=770 BORDER=0 CELLPADDING=1 CELLSPACING=0 bgcolor='#669999'>" & vbCrLf
            End If
            strToolBar &= "<tr valign='top'>" & vbCrLf
            ' Holds nine menu cells, from Front Office to Controls, whose links call Show(n) and
            ' Hide(n) with n from 1 to 9 on hover, separated by "|" cells.
            strToolBar &= "<SPAN ID='menubar'><td align=center valign=center width='5' bgcolor='#3A6DA5' height='12'><a name='text'><font  color='#FFFFFF' size='1' face='Tahoma'>|</font></a></td> <td align=center valign=center width=81 bgcolor='#3A6DA5' height='12'><A onmouseover=Show(1) onmouseout=Hide(1) href='#'><font size='1' color='#FFFFFF' face='Tahoma'>Front Office</font></a></td> <td align=center valign=center width='5' bgcolor='#3A6DA5' height='12'><font face='Tahoma' size='1' color='#FFFFFF'>|</font></td> <td align=center valign=center width=76 bgcolor='#3A6DA5' height='12'><A onmouseover=Show(2) onmouseout=Hide(2) href='#'><font color='#FFFFFF' face='Tahoma' size='1'>Services</font></a></td> <td align=center valign=center width='5' bgcolor='#3A6DA5' height='12'><font face='Tahoma' size='1' color='#FFFFFF'>|</font> <td align=center valign=center width='84' bgcolor='#3A6DA5' height='12'><A onmouseover=Show(3) onmouseout=Hide(3) href='#'><font size='1' color='#FFFFFF' face='Tahoma'>Back Office</font></A></td> <td align=center valign=center width='3' bgcolor='#3A6DA5' height='12'><font face='Tahoma' size='1' color='#FFFFFF'>|</font></td> <td align=center valign=center width='69' bgcolor='#3A6DA5' height='12'><A onmouseover=Show(4) onmouseout=Hide(4) href='#'><font color='#FFFFFF' face='Tahoma' size='1'>Query</font></a></td> <td align=center valign=center width='4' bgcolor='#3A6DA5' height='12'><font face='Tahoma' size='1' color='#FFFFFF'>|</font></td> <td align=center valign=center width='124' bgcolor='#3A6DA5' height='12'><A onmouseover=Show(5) onmouseout=Hide(5) href='#'><font color='#FFFFFF' face='Tahoma' size='1'>Post Business Hours</font></a></td> <td align=center valign=center width='4' bgcolor='#3A6DA5' height='12'><font face='Tahoma' size='1' color='#FFFFFF'>|</font></td> <td align=center valign=center width='80' bgcolor='#3A6DA5' height='12'><A onmouseover=Show(6) onmouseout=Hide(6) href='#'><font color='#FFFFFF' face='Tahoma' size='1'>Periodicals</font></a></td> <td align=center valign=center width='6' bgcolor='#3A6DA5' height='12'><font face='Tahoma' size='1' color='#FFFFFF'>|</font></td> <td align=center valign=center width='72' bgcolor='#3A6DA5' height='12'><A onmouseover=Show(7) onmouseout=Hide(7) href='#'><font color='#FFFFFF' face='Tahoma' size='1'>Registers</font></a></td> <td align=center valign=center width='5' bgcolor='#3A6DA5' height='12'><font face='Tahoma' size='1' color='#FFFFFF'>|</font></td> <td align=center valign=center width='112' bgcolor='#3A6DA5' height='12'><A onmouseover=Show(8) onmouseout=Hide(8) href='#'><font color='#FFFFFF' face='Tahoma' size='1'>First Time Creation</font></a></td> <td align=center valign=center width='7' bgcolor='#3A6DA5' height='12'><font face='Tahoma' size='1' color='#FFFFFF'>|</font></td> <td align=center valign=center width='68' bgcolor='#3A6DA5' height='12'><A onmouseover=Show(9) onmouseout=Hide(9) href='#'><font color='#FFFFFF' face='Tahoma' size='1'>Controls</font></a></td><td align=center valign=center width='5' bgcolor='#3A6DA5' height='12'><font face='Tahoma' size='1' color='#FFFFFF'>|</font></td></SPAN> "
            ' The Toolbar1.js script tag is appended after the table.
            strToolBar &= "</tr>" & vbCrLf & "</TABLE>" & vbCrLf & "<SCRIPT language=javascript src='JavaScripts/Toolbar1.js'>" & vbCrLf & "</SCRIPT>" & vbCrLf
            Return strToolBar
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Opens the page frame: a centred title bar with strTitle inserted as given, then a second
    ''' table whose content cell is left open. ReplaceDtlRepCloseTag supplies the matching close, so
    ''' page content goes between the two.
    ''' </summary>
    Public Function ReplaceTitleTag(ByVal strTitle As String) As String
        Try
            Dim strTagName As String
            strTagName = "<center>" & vbCrLf & _
            "<table border='0' cellpadding='0' cellspacing='0' width='700'>" & vbCrLf & _
            "<tr>" & vbCrLf & _
            "<td width='100%' bgcolor='#3a6da5' height='18'>" & vbCrLf & _
            "<p align='center'><font size='2' face='Tahoma' color='#ffffff'><b>" & strTitle & "</b></font></p></td>" & vbCrLf & _
            "</tr>" & vbCrLf & _
                "<tr>" & vbCrLf & _
                "<td width='100%' bgcolor = '#a9c4e0' height='1'>" & vbCrLf & _
                "&nbsp;</td></tr>" & vbCrLf & _
                "</table>" & vbCrLf & _
                "<table border='0' cellpadding='0' cellspacing='0' width='700' bgcolor='#a9c4e0'>" & vbCrLf & _
               "<tr>" & vbCrLf & _
                "<td width='2%'>&nbsp;</td><td>" & vbCrLf
            Return strTagName
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function ReplaceDtlRepCloseTag() As String
        Try
            Dim strTagName As String
            ' Closes the content cell, row and table left open by ReplaceTitleTag, adds a button
            ' row with a submit button named C1 labelled Cancel, and closes the center tag.
            strTagName = "<BR></td><td width='2%'>&nbsp;</td></tr></table>" & vbCrLf & _
                         "<TABLE cellSpacing=0 cellPadding=0 width='700' border=0 bgcolor='#a9c4e0'>" & vbCrLf & _
                         "<TBODY>" & vbCrLf & _
                         "<TR bgcolor='#f7f7fb'>" & vbCrLf & _
                         "<TD width='25%'>&nbsp;</TD>" & vbCrLf & _
                         "<TD width='20%'>&nbsp;</TD>" & vbCrLf & _
                         "<TD width='20%'>&nbsp;</TD>" & vbCrLf & _
                         "<TD width='20%'>&nbsp;</TD>" & vbCrLf & _
                         "<TD width='15%'>&nbsp;</TD>" & vbCrLf & _
                         "</TR>" & vbCrLf & _
                         "<TR bgcolor='#a9c4e0'>" & vbCrLf & _
                         "<TD width='25%'>&nbsp;</TD>" & vbCrLf & _
                         "<TD width='20%'>&nbsp;</TD>" & vbCrLf & _
                         "<TD width='20%'>&nbsp;</TD>" & vbCrLf & _
                         "<TD width='20%'>&nbsp;</TD>" & vbCrLf & _
                         "<TD width='15%'>&nbsp;</TD>" & vbCrLf & _
                         "</TR>" & vbCrLf & _
                         "<TR>" & vbCrLf & _
                         "<TD width='25%'>&nbsp;</TD>" & vbCrLf & _
                         "<TD width='20%'>&nbsp</td>" & vbCrLf & _
                         "<TD width='20%'><input type='submit' value='Cancel' name='C1' tabIndex=0 ></TD>" & vbCrLf & _
                         "<TD width='20%'>&nbsp;</TD>" & vbCrLf & _
                         "<TD width='15%'>&nbsp;</TD>" & vbCrLf & _
                         "</TR>" & vbCrLf & _
                         "<TR>" & vbCrLf & _
                         "<TD width='25%'>&nbsp;</TD>" & vbCrLf & _
                         "<TD width='20%'>&nbsp;</TD>" & vbCrLf & _
                         "<TD width='20%'>&nbsp;</TD>" & vbCrLf & _
                         "<TD width='20%'>&nbsp;</TD>" & vbCrLf & _
                         "<TD width='15%'>&nbsp;</TD>" & vbCrLf & _
                         "</TR>" & vbCrLf & _
                         "</TBODY>" & vbCrLf & _
                         "</TABLE><BR>" & vbCrLf & _
                         "</center>" & vbCrLf

            Return strTagName
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns the leading digits of a 13-digit account id, and 0 for zero or any other length.
    ''' </summary>
    Public ReadOnly Property gBranchCode(ByVal AcnoID As Double) As Long
        Get
            If AcnoID = 0 Then Return 0
            ' Str puts a leading space before positive numbers, so it is trimmed before the length
            ' is checked.
            If Len(Trim(Str(AcnoID))) <> 13 Then Return 0
            ' For example, 1234000000567 / 1000000000 = 1234.000000567, and Int keeps 1234, the
            ' first four digits.
            gBranchCode = Int(AcnoID / 1000000000)
        End Get
    End Property
    Private Sub SaveErrorLog(ByVal strLog As String)
        Try
            Dim strFileName As String
            ' Slashes are trimmed from the end of ErrorLogPath before "\" is added. This gives
            ' <ErrorLogPath>\b<yyyyMMdd>.txt, one file per day. A missing key throws here and is
            ' ignored.
            strFileName = (ConfigurationManager.AppSettings("ErrorLogPath").ToString).TrimEnd("/"c, "\"c)
            strFileName = strFileName & "\" & "b" & DateTime.Now.ToString("yyyyMMdd", New CultureInfo("en-US")) & ".txt"
            ' Each entry starts with a 12-hour time with AM/PM in en-US format and ends with blank
            ' lines that separate entries.
            strLog = DateTime.Now.ToString("hh:mm:ss tt", New CultureInfo("en-US")) & vbCrLf & strLog & vbCrLf & vbCrLf & vbCrLf
            ' AppendAllText creates the day's file if it is missing. A missing directory throws,
            ' and the empty Catch ignores it.
            File.AppendAllText(strFileName, strLog)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Lenient conversion: Nothing, blank or DBNull gives 0, a Boolean gives 1 or 0, and anything
    ''' else is parsed. An unexpected exception also ends with the default 0.
    ''' </summary>
    Public Function GetShortValue(ByVal s As Object) As Int16
        Dim i As Int16 = 0
        Try
            If s Is Nothing Then Return 0
            ' DBNull.ToString is "", so DBNull gives 0 here even without an explicit check.
            If s.ToString.Trim = "" Then Return 0
            If s.GetType.ToString = "Boolean" Or s.GetType.ToString = "System.Boolean" Then
                If CBool(s) Then Return 1
                Return 0
            Else
                ' TryParse sets i to 0 when it fails, so "12.5" or an out-of-range "40000" gives 0
                ' rather than a rounded or truncated value.
                Int16.TryParse(CStr(s), i)
                Return i
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Same rules as GetShortValue with an Integer result and an explicit DBNull check.
    ''' </summary>
    Public Function GetIntegerValue(ByVal s As Object) As Integer
        Dim i As Integer = 0
        Try
            If s Is Nothing Then Return 0
            If IsDBNull(s) Then Return 0
            If s.ToString.Trim = "" Then Return 0
            If s.GetType.ToString = "Boolean" Or s.GetType.ToString = "System.Boolean" Then
                If CBool(s) Then Return 1
                Return 0
            Else
                ' Text such as "3000000000" overflows Integer, so TryParse fails and 0 is
                ' returned.
                Integer.TryParse(CStr(s), i)
                Return i
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Same rules as GetIntegerValue with a Long result.
    ''' </summary>
    Public Function GetLongValue(ByVal s As Object) As Long
        Dim lngVal As Long = 0
        Try
            If s Is Nothing Then Return 0
            If IsDBNull(s) Then Return 0
            If s.ToString.Trim = "" Then Return 0
            If s.GetType.ToString = "Boolean" Or s.GetType.ToString = "System.Boolean" Then
                If CBool(s) Then Return 1
                Return 0
            Else
                ' Decimal text such as "12.0" fails the integer parse and gives 0.
                Long.TryParse(CStr(s), lngVal)
                Return lngVal
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Same rules as GetShortValue with a Double result. Parsing uses the current culture, so the
    ''' decimal separator depends on the thread's culture.
    ''' </summary>
    Public Function GetDoubleValue(ByVal s As Object) As Double
        Dim dblVal As Double
        Try
            If s Is Nothing Then Return 0
            If s.ToString.Trim = "" Then Return 0
            If s.GetType.ToString = "Boolean" Or s.GetType.ToString = "System.Boolean" Then
                If CBool(s) Then Return 1
                Return 0
            Else
                Double.TryParse(CStr(s), dblVal)
                Return dblVal
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Unlike the others, there is no blank-text check. Decimal.TryParse fails on "" anyway, so
    ''' blank still gives 0.
    ''' </summary>
    Public Function GetDecimalValue(ByVal s As Object) As Decimal
        Dim dblVal As Decimal
        Try
            If s Is Nothing Then Return 0
            If IsDBNull(s) Then Return 0
            If s.GetType.ToString = "Boolean" Or s.GetType.ToString = "System.Boolean" Then
                If CBool(s) Then Return 1
                Return 0
            Else
                Decimal.TryParse(CStr(s), dblVal)
                Return dblVal
            End If
        Catch ex As Exception

        End Try
    End Function
    ' Posts a single voucher the way the record-by-record path does (Insert mode). False leaves
    ' the error in ErrorStr.
    Public Function InsertThruSP(ByRef pDailyTrn As bDailyTransactions) As Boolean
        Return pDailyTrn.InsertUpdateRecord(DataUpdateEnum.Insert)
    End Function
    ''' <summary>
    ''' The first collection key from Count + 1 up that is not in use, so Collection.Add gets a
    ''' unique key after a middle item was removed.
    ''' </summary>
    Public Function NextFreeKey(ByVal col As Collection) As Integer
        ' For example, after the third of four items is removed, Count is 3 and keys "1", "2" and
        ' "4" remain, so the search starts at 4, finds it taken and returns 5.
        NextFreeKey = col.Count + 1
        Do While col.Contains(CStr(NextFreeKey))
            NextFreeKey = NextFreeKey + 1
        Loop
    End Function
    Public Function DayOfMonthOrLast(ByVal y As Integer, ByVal m As Integer, ByVal d As Integer) As Date
        ' The day is capped at the month's length, so d = 31 in a 28-day February gives the 28th.
        ' A month outside 1 to 12, or a day below 1, still throws.
        Return New Date(y, m, Math.Min(d, Date.DaysInMonth(y, m)))
    End Function
End Module
