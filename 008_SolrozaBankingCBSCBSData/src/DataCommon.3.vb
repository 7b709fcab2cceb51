' Helpers on the shared data-access class that check for and drop database objects, pick the table
' that holds transactions for a date, hand out running numbers and format dates for SQL. Most
' methods build a SQL string whose catalog query depends on DBType: sysobjects for SQL Server, and
' tab, cat or user_objects for Oracle. They run it through OpenDataTable, ExecuteScalar or
' ExecuteQuery, passing a close-connection flag so a caller can keep one connection open across
' several calls. Values compared in WHERE clauses have their single quotes doubled, while names
' placed into DROP and CREATE statements go in as given. Exceptions are wrapped by LANVOVEXError
' and rethrown.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Configuration
Imports System.Globalization
Imports System.Threading
Partial Public Class DataCommon

#Region " Public Function "
    ''' <summary>
    ''' Returns True on every path that does not throw, whether or not anything was dropped. A name
    ''' that is Nothing or blank, or that trims and lower-cases to dailytransactions, currency or
    ''' accounts, is never dropped. A name whose first six upper-case characters are TRN plus a
    ''' month abbreviation is only logged, so "TrnJan..." gives "TRNJAN", which writes an alert and
    ''' returns. "TrnTemp" gives "TRNTEM", which falls to Case Else and goes on to the real drop
    ''' logic.
    ''' </summary>
    Public Function DropTableExist(ByVal TableName As String, Optional ByVal pCloseConn As Boolean = True) As Boolean
        Try
            ' The Nothing check comes first so Trim is never called on a null reference.
            If Not TableName Is Nothing Then
                If TableName.Trim = "" Then
                    GoTo FuncExit
                ElseIf TableName.Trim.ToLower = "dailytransactions" Then
                    GoTo FuncExit
                ElseIf TableName.Trim.ToLower = "currency" Then
                    GoTo FuncExit
                ElseIf TableName.Trim.ToLower = "accounts" Then
                    GoTo FuncExit
                End If
            Else
                GoTo FuncExit
            End If

            Dim strSQL As String
            ' Left returns the whole string when it is shorter than six characters, so short names
            ' still reach the Select.
            Dim strLeft As String = Microsoft.VisualBasic.Left(TableName.ToUpper, 6)
            ' The twelve month cases have empty bodies, so they fall out of the Select to the
            ' alert below. Only names with other prefixes jump to Nextstep.
            Select Case strLeft
                Case "TRNJAN"
                Case "TRNFEB"
                Case "TRNMAR"
                Case "TRNAPR"
                Case "TRNMAY"
                Case "TRNJUN"
                Case "TRNJUL"
                Case "TRNAUG"
                Case "TRNSEP"
                Case "TRNOCT"
                Case "TRNNOV"
                Case "TRNDEC"
                Case Else
                    GoTo Nextstep
            End Select

            ' Only month-prefixed names reach this line. Protected names jump straight to FuncExit
            ' and skip the alert.
            SaveAlerLog("Trying to Drop :" & TableName)
' Protected and month-prefixed names both end here with True, and no SQL is run.
FuncExit:
            Return True
Nextstep:
            If DBType = DataBaseTypeEnum.SQLSERVER And TableName.StartsWith("#") Then
                ' A # table lives in tempdb, out of this database's sysobjects, and only on this
                ' session's connection, so it is looked up and dropped in one statement.
                ExecuteQuery("if object_id('tempdb.." & Replace(TableName, "'", "''") & "') is not null drop table " & TableName, pCloseConn, 180)
                Return True
            End If
            Dim dt As New DataTable

            ' Oracle's tab view holds unquoted names in upper case, so the name is upper-cased
            ' before the comparison. For any other DBType the query string stays empty.
            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = " select * from tab where Tname = '" & UCase(Replace(TableName, "'", "''")) & "' and TabType = 'TABLE'"
            ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
                strSQL = " select * from sysobjects where name = '" & Replace(TableName, "'", "''") & "' and xtype = 'U' "
            Else
                strSQL = ""
            End If
            dt = OpenDataTable(strSQL, "", pCloseConn)
            ' The drop runs only when the catalog lookup returned a row, so a missing table is not
            ' an error.
            If dt.Rows.Count <> 0 Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Oracle's PURGE removes the table at once instead of keeping it in the
                    ' recycle bin.
                    strSQL = "Drop Table " & TableName & " purge "
                Else
                    strSQL = "Drop Table " & TableName
                End If
                ExecuteQuery(strSQL, pCloseConn, 180)
                ' Added here for checking table drop
                If DBType = DataBaseTypeEnum.SQLSERVER And Not TableName.StartsWith("#") Then
                    ' After a SQL Server drop, a line with the time and the table name is appended
                    ' to a per-day file named hashtmp plus yyyyMMdd plus .txt in the ErrorLogPath
                    ' folder.
                    Dim strPath As String = System.Configuration.ConfigurationManager.AppSettings("ErrorLogPath").ToString
                    ' Slashes are trimmed from the end, so exactly one separator comes before
                    ' the file name.
                    Dim strFile As String = strPath.TrimEnd(New Char() {"/", "\"})
                    ' Both timestamps use the en-US culture, so the digits and the AM/PM marker do
                    ' not change with the server's regional settings.
                    strFile = strFile & "\hashtmp" & DateTime.Now.ToString("yyyyMMdd", New CultureInfo("en-US")) & ".txt"
                    IO.File.AppendAllText(strFile, DateTime.Now.ToString("hh:mm:ss tt", New CultureInfo("en-US")) & ":" & TableName & vbNewLine)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DropTableExist", "DataCommom", True)
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Returns the fixed name MonthlyTransactions whatever pDate is.
    ''' </summary>
    Public Function GetMthlyTrnForDate(ByVal pDate As Date) As String
        Try
            Dim sMthName As String = GetMonthName(pDate.Month, True)
            Dim sYear As String = pDate.Year
            GetMthlyTrnForDate = "MonthlyTransactions"
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMthlyTrnForDate", "DataCommom", True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the year, a pipe, then the month number without a leading zero, so a March date
    ''' gives the year followed by "|3".
    ''' </summary>
    Function GetMonYearForDate(ByVal pDate As Date) As String
        Try
            Dim sMthName As String = Month(pDate)
            Dim sYear As String = pDate.Year
            Return sYear & "|" & sMthName
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMthlyTrnForDate", "DataCommom", True)
        End Try
    End Function
    ''' <summary>
    ''' Month lengths come from the case table. February gets 29 days whenever pYear divides by 4. A
    ''' month outside 1 to 12 matches no case, so the function falls through and returns the default
    ''' Date.
    ''' </summary>
    Public Function GetMonthEndDate(ByVal pMonth As Short, ByVal pYear As Short) As Date
        Try
            Select Case pMonth
                Case 1, 3, 5, 7, 8, 10, 12
                    Return New Date(pYear, pMonth, 31)
                Case 4, 6, 9, 11
                    Return New Date(pYear, pMonth, 30)
                Case 2
                    If pYear Mod 4 = 0 Then
                        Return New Date(pYear, pMonth, 29)
                    Else
                        Return New Date(pYear, pMonth, 28)
                    End If
            End Select
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMonthEndDate", "DataCommom", True)
        End Try
    End Function
    ''' <summary>
    ''' Counts user tables with exactly this name and always closes the connection afterwards. The
    ''' overload below lets the caller choose whether to close it.
    ''' </summary>
    Public Function CheckTableExists(ByVal pMonthTrnTblName As String) As Boolean
        Try
            Dim strSQL As String = ""
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                strSQL = "select count(*) from sysobjects where name = '" & Replace(pMonthTrnTblName, "'", "''") & "' And XType='U'"
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                strSQL = "select count(*) from tab where Tname = '" & UCase(Replace(pMonthTrnTblName, "'", "''")) & "' and TabType = 'TABLE'"
            End If
            ' Only the SQLSERVER and Oracle types build a query; for any other type the SQL string
            ' stays empty.
            Dim iCount As Integer = ExecuteScalar(strSQL, True)
            ' Any count above zero means the table exists.
            If iCount > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckTableExists", "DataCommom", True)
        End Try
    End Function
    ''' <summary>
    ''' Same lookup as the overload above, but CloseTheConnection decides whether the connection
    ''' stays open for a following call.
    ''' </summary>
    Public Function CheckTableExists(ByVal pMonthTrnTblName As String, ByVal CloseTheConnection As Boolean) As Boolean
        Try
            Dim strSQL As String = ""
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                strSQL = "select count(*) from sysobjects where name = '" & Replace(pMonthTrnTblName, "'", "''") & "' And XType='U'"
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                strSQL = "select count(*) from tab where Tname = '" & UCase(Replace(pMonthTrnTblName, "'", "''")) & "' and TabType = 'TABLE'"
            End If
            Dim iCount As Integer = ExecuteScalar(strSQL, CloseTheConnection)
            If iCount > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckTableExists", "DataCommom", True)
        End Try
    End Function
    ''' <summary>
    ''' Ignores myDate and returns the same table name for every input.
    ''' </summary>
    Public Function GetMonthTableName(ByVal myDate As Object) As String
        Return "MonthlyTransactions"
    End Function
    ''' <summary>
    ''' Reads the stored last running number for the branch and code from pTableName and returns it
    ''' plus one, without writing anything back. A stored 41 gives 42. No row, or a NULL value,
    ''' gives 1.
    ''' </summary>
    Public Function GetNextBatchNumber(ByVal pTableName As String, ByVal pBranchCode As Long, ByVal pRunningNoCode As String) As Integer
        Dim dt As DataTable
        Try
            ' The branch code is numeric, so it is appended without quotes. Only the
            ' running-number code is quoted and escaped.
            Dim strSQL As String = " Select lastrunningno as NewValue from " & pTableName & _
                " where branchcode = " & pBranchCode & "  and   RunningNoCode = '" & Replace(pRunningNoCode, "'", "''") & "'"
            dt = OpenDataTable(strSQL, "", True)
            Dim iRunning As Integer = 0
            If dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0).Item(0)) Then
                iRunning = CType(dt.Rows(0).Item(0), Integer)
            End If
            iRunning += 1
            Return iRunning
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchNumber", "DataCommom", True)
        Finally
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The scalar is returned unconverted as Object, so callers must handle a missing row or a NULL
    ''' working date themselves.
    ''' </summary>
    Public Function GetWorkingDate(ByVal pBrCode As Long) As Object
        Try
            Dim sSql As String
            sSql = "Select WorkingDate from BranchMaster where Code = " & pBrCode
            GetWorkingDate = ExecuteScalar(sSql, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetWorkingDate", "DataCommom", True)
        End Try
    End Function

    ''' <summary>
    ''' Builds an OleDb connection for MSAccess or Oracle and an Odbc connection for Odbc. It hands
    ''' both the connection and the transaction back through the ByRef parameters, then sets the
    ''' connection string and opens the connection.
    ''' </summary>
    Public Sub OpenConnection(ByRef ObjDBConn As Object, ByRef ObjDBTran As Object)
        Try

            If DBType = DataBaseTypeEnum.MSAccess Or DBType = DataBaseTypeEnum.Oracle Then
                ObjDBConn = New OleDb.OleDbConnection
                ObjDBTran = CType(ObjDBConn, OleDb.OleDbConnection).BeginTransaction
                ObjDBConn.ConnectionString = ConnectionString(DBType)
            ElseIf DBType = DataBaseTypeEnum.Odbc Then
                ObjDBConn = New Odbc.OdbcConnection
                ObjDBTran = CType(ObjDBConn, Odbc.OdbcConnection).BeginTransaction
                ObjDBConn.ConnectionString = ConnectionString(DBType)
            End If
            ' ADO.NET refuses a ConnectionString change on an open connection, so the connection
            ' is closed before the string is reset and reopened.
            If ObjDBConn.State = ConnectionState.Open Then ObjDBConn.Close()
            ObjDBConn.ConnectionString = ConnectionString(DBType)
            ObjDBConn.Open()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "OpenConnection", "DataCommom", True)
        End Try
    End Sub
    ''' <summary>
    ''' Expects a 13-digit account id whose first four digits are the branch. Dividing by 10^9 and
    ''' taking Int keeps those digits, so 1234000000567 gives 1234. Zero, or any other digit count,
    ''' gives 0.
    ''' </summary>
    Function gBranchCode(ByVal AcnoID As Double) As Int64
        If AcnoID = 0 Then
            gBranchCode = 0
        ElseIf Len(Trim$(Str$(AcnoID))) <> 13 Then
            gBranchCode = 0
        Else
            gBranchCode = Int(AcnoID / 1000000000)
        End If
    End Function

    'This function returns only the SQL Date Format which may be used in Code or SQL Statements
    Protected Function SQLDATEFORMAT(Optional ByVal WithQuote As Boolean = False) As String
        ' The dd-MMM-yyyy default also covers DB types the Select does not list, such as MSAccess.
        Dim strDateFormat As String = "dd-MMM-yyyy"
        Select Case DBType
            ' SQL Server (its branches query sysobjects, the SQL Server catalog). Here the
            ' month comes first.
            Case DataBaseTypeEnum.SQLSERVER
                If WithQuote = True Then
                    strDateFormat = "'MM/dd/yyyy'"
                Else
                    strDateFormat = "MM/dd/yyyy"
                End If
            Case DataBaseTypeEnum.Oracle
                If WithQuote = True Then
                    strDateFormat = "'dd-MMM-yyyy'"
                Else
                    strDateFormat = "dd-MMM-yyyy"
                End If
            ' Odbc and MySQL share the Oracle day-month-year pattern.
            Case DataBaseTypeEnum.Odbc, DataBaseTypeEnum.MySQL
                If WithQuote = True Then
                    strDateFormat = "'dd-MMM-yyyy'"
                Else
                    strDateFormat = "dd-MMM-yyyy"
                End If
        End Select
        SQLDATEFORMAT = strDateFormat
    End Function

    ''' <summary>
    ''' Formats with usCulture, so the MMM month abbreviation does not depend on the thread's
    ''' current culture. For Oracle, the 5th of January gives "05-Jan-" followed by the year.
    ''' </summary>
    Public Function GetDateStringForSQL(ByVal dt As Date, Optional ByVal WithQuote As Boolean = False) As String
        Dim strDateFormatForSQLDB As String

        strDateFormatForSQLDB = SQLDATEFORMAT(WithQuote)
        Return dt.ToString(strDateFormatForSQLDB, usCulture)
    End Function
    ''' <summary>
    ''' Date is a value type, so IsNothing is False here. dt = Nothing compares against the default
    ''' Date, so only that default value counts as null.
    ''' </summary>
    Public Function IsDateNull(ByVal dt As Date) As Boolean

        If IsNothing(dt) OrElse dt = Nothing Then
            Return True
        End If

        Return False

    End Function
    ''' <summary>
    ''' Turns the default Date into DBNull so an unset date is stored as NULL.
    ''' </summary>
    Public Function GetDateForDB(ByVal dt As Date) As Object
        If (IsDateNull(dt) = True) Then Return DBNull.Value
        Return dt
    End Function
    ''' <summary>
    ''' The reverse mapping turns DBNull into the default Date. Any other value must convert to
    ''' Date, or CType throws.
    ''' </summary>
    Public Function GetDateFromDB(ByVal dt As Object) As Date
        If (IsDBNull(dt)) Then Return Nothing
        Return CType(dt, Date)
    End Function
    ''' <summary>
    ''' Val turns the INI text into a number, so an empty or non-numeric value gives 0, and 0 is
    ''' replaced by 9999.
    ''' </summary>
    Function GetINIBranchCode() As Integer
        Dim sBrCode As String = GetINIValue("BranchDetails", "Code")
        sBrCode = Val(sBrCode)
        If Val(sBrCode) = 0 Then
            Return 9999
        Else
            Return sBrCode
        End If
    End Function

    ''' <summary>
    ''' Returns the first RetLen characters of a 1024-space buffer, trimmed, or an empty string when
    ''' RetLen is not positive.
    ''' </summary>
    Private Function GetINIValue(ByVal SecHeader As String, ByVal KeyName As String) As String
        Dim strTmpRtnString As String
        Dim strReturnString As String
        Dim lSize As Integer

        lSize = 1024
        strTmpRtnString = Space$(lSize)
        Dim RetLen As Integer
        If RetLen > 0 Then
            strReturnString = Microsoft.VisualBasic.Left$(strTmpRtnString, RetLen)
        Else
            strReturnString = ""
        End If
        GetINIValue = Trim$(strReturnString)
    End Function

    ''' <summary>
    ''' Looks the view up by name (xtype v on SQL Server, TabType VIEW on Oracle) and drops it only
    ''' if found. It returns True either way unless a call throws.
    ''' </summary>
    Public Function DropView(ByVal strViewName As String, Optional ByVal pCloseConn As Boolean = True) As Boolean
        Dim dt As DataTable
        Try
            Dim strSQL As String = ""
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                strSQL = "select * from sysobjects where name = '" & Replace(strViewName, "'", "''") & "' and xtype='v'"
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                strSQL = " select * from tab where Tname = '" & UCase(Replace(strViewName, "'", "''")) & "' and TabType = 'VIEW'"
            End If
            dt = New DataTable
            dt = OpenDataTable(strSQL, "DT", pCloseConn)
            If dt.Rows.Count <> 0 Then
                strSQL = "drop view " & strViewName
                ExecuteQuery(strSQL, pCloseConn, 180)
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DropView", "DataCommom", True)
        Finally
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works only for Oracle, where sequences are listed in the Cat view. For every other DBType no
    ''' SQL runs and the result is True.
    ''' </summary>
    Public Function DropSequence(ByVal strSequenceName As String) As Boolean
        Dim dt As DataTable
        Try
            Dim strSQL As String = ""
            If DBType = DataBaseTypeEnum.Oracle Then
                strSQL = " select * from Cat where Table_Name = '" & UCase(Replace(strSequenceName, "'", "''")) & "' and Table_Type = 'SEQUENCE'"
                dt = New DataTable
                dt = OpenDataTable(strSQL, "DT", True)
                If dt.Rows.Count <> 0 Then
                    strSQL = "drop SEQUENCE " & strSequenceName
                    ExecuteQuery(strSQL, True, 180)
                End If
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DropSequence", "DataCommom", True)
        Finally
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' strQuery is appended after "As" as the view body. Creating a view whose name already exists
    ''' fails, so DropView is the step to call first when the view is being rebuilt.
    ''' </summary>
    Public Function CreateView(ByVal strViewNm As String, ByVal strQuery As String) As Boolean
        Try
            ExecuteQuery("Create View " & strViewNm & " As " & strQuery, True, 180)
            CreateView = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateView", "DataCommom", True)
        End Try
    End Function
    ''' <summary>
    ''' Picks the table that holds transactions for pTrnDate. The working date maps to
    ''' DailyTransactions. A date on or before FirstMthTrnLastTrnDate maps to the configured
    ''' first-month table, when both fields are set. Any other date maps to "Trn" followed by
    ''' GetMonthName's abbreviation and the year.
    ''' </summary>
    Public Function GetTrnMonthTableName(ByVal pTrnDate As Date, Optional ByVal pCloseConn As Boolean = True) As String
        Try
            Dim dt As DataTable = OpenDataTable("select " & dbHelper.GetFieldNames("bankparameters") & " from bankparameters", "BankParam", pCloseConn)
            Dim pFirstMthTrnTableName As String = ""
            Dim pFirstMthTrnLastTrndate As Date = Nothing
            Dim pWorkingDate As Date = Nothing
            Dim ReturnMUnTrnTblName As String

            ' With no bankparameters row, the fields keep their defaults: an empty table name and
            ' default dates.
            If dt.Rows.Count > 0 Then
                pFirstMthTrnTableName = IIf(IsDBNull(dt.Rows(0).Item("FirstMthTrnTableName")), "", dt.Rows(0).Item("FirstMthTrnTableName"))
                pFirstMthTrnLastTrndate = IIf(IsDBNull(dt.Rows(0).Item("FirstMthTrnLastTrnDate")), Nothing, dt.Rows(0).Item("FirstMthTrnLastTrnDate"))
                pWorkingDate = IIf(IsDBNull(dt.Rows(0).Item("WorkingDate")), Nothing, dt.Rows(0).Item("WorkingDate"))
            End If
            ' This test comes first, so the working date maps to DailyTransactions even when it
            ' also falls inside the first-month table's range.
            If pTrnDate = pWorkingDate Then
                ReturnMUnTrnTblName = "DailyTransactions"
                GetTrnMonthTableName = ReturnMUnTrnTblName
                Exit Function
            End If
            ' A blank table name or an unset last date skips the first-month table, and the
            ' month-based name is built instead.
            If Trim(pFirstMthTrnTableName) <> "" AndAlso pFirstMthTrnLastTrndate <> Nothing Then
                If pFirstMthTrnLastTrndate >= pTrnDate Then
                    ReturnMUnTrnTblName = pFirstMthTrnTableName
                End If
            End If
            ' ReturnMUnTrnTblName is still Nothing when no earlier branch set it, and VB's Trim
            ' turns Nothing into an empty string, so this test catches it.
            If Trim(ReturnMUnTrnTblName) = "" Then
                ReturnMUnTrnTblName = "Trn"
                ReturnMUnTrnTblName += GetMonthName(pTrnDate.Month, True)
                ReturnMUnTrnTblName += CStr(pTrnDate.Year)
            End If
            dt = Nothing
            GetTrnMonthTableName = ReturnMUnTrnTblName
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTrnMonthTableName", "DataCommom", True)
        End Try
    End Function
    ''' <summary>
    ''' Same selection as GetTrnMonthTableName, but dates are checked with IsDateNull before any
    ''' comparison. The month abbreviation comes from ToString("MMM") under the current thread
    ''' culture.
    ''' </summary>
    Public Function GetTrnMonthTableName1(ByVal pTrnDate As Date) As String
        Try
            Dim dt As New DataTable
            Dim dst As New DataSet
            dt = OpenDataTable("select  " & dbHelper.GetFieldNames("bankparameters") & " from bankparameters", dt, "", True)
            Dim pFirstMthTrnTableName As String = ""
            Dim pFirstMthTrnLastTrndate As Date = Nothing
            Dim pWorkingDate As Date = Nothing
            Dim ReturnMUnTrnTblName As String
            If dt.Rows.Count > 0 Then
                With dt.Rows(0)
                    pFirstMthTrnTableName = IIf(IsDBNull(.Item("FirstMthTrnTableName")), "", .Item("FirstMthTrnTableName"))
                    pFirstMthTrnLastTrndate = IIf(IsDBNull(.Item("FirstMthTrnLastTrnDate")), Nothing, .Item("FirstMthTrnLastTrnDate"))
                    pWorkingDate = IIf(IsDBNull(.Item("WorkingDate")), "", .Item("WorkingDate"))
                End With
            End If
            ' A default pTrnDate or WorkingDate never matches here, so two unset dates do not
            ' select DailyTransactions.
            If Not IsDateNull(pTrnDate) AndAlso Not IsDateNull(pWorkingDate) AndAlso pTrnDate = pWorkingDate Then
                ReturnMUnTrnTblName = "DailyTransactions"
                GetTrnMonthTableName1 = ReturnMUnTrnTblName
                Exit Function
            End If
            If Trim(pFirstMthTrnTableName) <> "" AndAlso Not IsDateNull(pFirstMthTrnLastTrndate) AndAlso Not IsDateNull(pTrnDate) AndAlso pFirstMthTrnLastTrndate >= pTrnDate Then
                ReturnMUnTrnTblName = pFirstMthTrnTableName
            End If
            If Trim(ReturnMUnTrnTblName) = "" Then
                ReturnMUnTrnTblName = "Trn"
                ReturnMUnTrnTblName += pTrnDate.ToString("MMM")
                ReturnMUnTrnTblName += pTrnDate.ToString("yyyy")
            End If
            GetTrnMonthTableName1 = ReturnMUnTrnTblName
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTrnMonthTableName", "DataCommom", True)
        End Try
    End Function
    ''' <summary>
    ''' Treats as null anything IsDate rejects (Nothing, DBNull, a string that is not a date), the
    ''' default Date, and any value whose conversion throws. So "abc" and DBNull.Value both give
    ''' True.
    ''' </summary>
    Public Function IsDateNull(ByVal dt As Object) As Boolean

        Try
            If IsDate(dt) = False Then
                Return True
            End If
            If CType(dt, Date) = Nothing Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Return True
        End Try

    End Function

    Public Function GetSQLDateFormatString(Optional ByVal WithQuote As Boolean = False) As String
        Return SQLDATEFORMAT(WithQuote)
    End Function

    ''' <summary>
    ''' Reads the branch's last number for the trimmed code, adds one and writes the new value back
    ''' before returning it, so a stored 7 returns 8 and leaves 8 stored. With no row, a row
    ''' starting at 0 is inserted first, and the update then stores 1.
    ''' </summary>
    Public Function GetNextBranchRunningNo(ByVal BranchCode As Integer, ByVal RunningNoCode As String) As Double
        Dim strSQL As String
        Dim RetVal As Object
        Dim RunningNo As Double = 1
        Try
            RunningNoCode = RunningNoCode.Trim

            strSQL = "SELECT LastRunningNo FROM BranchRunningNumbers WHERE RunningNoCode='" & Replace(RunningNoCode, "'", "''") & "' AND BranchCode=" & BranchCode

            RetVal = ExecuteScalar(strSQL, True)
            ' A missing row and a NULL value are handled the same way, by creating the counter
            ' row.
            If IsNothing(RetVal) OrElse IsDBNull(RetVal) Then
                AddNextBranchRunningNo(BranchCode, RunningNoCode)
                RunningNo = 1
            Else
                RunningNo = CType(RetVal, Double) + 1
            End If

            ' RunningNo is a Double, but whole numbers print without a decimal point, so the
            ' UPDATE gets a plain integer literal.
            strSQL = "UPDATE BranchRunningNumbers SET LastRunningNo=" & RunningNo & " WHERE RunningNoCode='" & Replace(RunningNoCode, "'", "''") & "' AND BranchCode=" & BranchCode
            ExecuteQuery(strSQL, True, 180)
            Return RunningNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBranchRunningNo", "DataCommon", True)
        End Try
    End Function
    ''' <summary>
    ''' Seeds the counter row at 0 with the trimmed code, so the next GetNextBranchRunningNo call
    ''' returns 1.
    ''' </summary>
    Public Function AddNextBranchRunningNo(ByVal BranchCode As Integer, ByVal RunningNoCode As String) As Boolean
        AddNextBranchRunningNo = False
        Try
            Dim strSQL As String

            strSQL = String.Format("INSERT INTO BranchRunningNumbers(BranchCode,RunningNoCode,LastRunningNo) VALUES({0},'{1}',0)", BranchCode, Replace(RunningNoCode.Trim, "'", "''"))
            ExecuteQuery(strSQL, True, 180)
            AddNextBranchRunningNo = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddNextBranchRunningNo", "DataCommon", True)
        End Try
    End Function
    ''' <summary>
    ''' Joins a random number from 1 to 999999998 (the upper bound of Next is exclusive) with a
    ''' ddMMyyyyhhmmssffff timestamp. The hour is 12-hour with no AM/PM marker. The number is not
    ''' padded, so the length of the result varies.
    ''' </summary>
    Public Shared Function GetRandomString() As String
        Dim RndGen As Random
        Dim RandomNumber As Integer = 0
        Dim RandomString As String = ""
        With Thread.CurrentThread
            SyncLock Thread.CurrentThread
                RndGen = New Random
                RandomNumber = RndGen.Next(1, 999999999)
                RandomString = RandomNumber.ToString() & Date.Now.ToString("ddMMyyyyhhmmssffff")
            End SyncLock
        End With
        GetRandomString = RandomString
    End Function

    ''' <summary>
    ''' Looks up the region-calendar date for PassDate in RegionDateMst. The formatted date is
    ''' wrapped in quotes here because GetDateStringForSQL is called without them. No matching row
    ''' gives an empty string.
    ''' </summary>
    Public Function GetRegionDateString(ByRef PassDate As Date) As String
        Dim strSQl As String = ""

        Dim CDt As New DataTable
        Dim strRegionDate As String = ""

        strSQl &= "select  regionDate from RegionDateMst"
        strSQl &= " where englishdate = '"
        strSQl &= GetDateStringForSQL(PassDate, False) & "'"
        CDt = OpenDataTable(strSQl, "", True)


        If CDt.Rows.Count > 0 Then
            strRegionDate = CDt.Rows(0)(0)
        End If
        Return strRegionDate
    End Function

    ''' <summary>
    ''' Counts procedures with this name (XType P on SQL Server, and user_objects with the name
    ''' upper-cased on Oracle). A count above zero returns True. Otherwise the function ends without
    ''' a Return and yields False.
    ''' </summary>
    Public Function CheckStoredProcedureExists(ByVal pStoredProcName As String) As Boolean
        Try
            Dim strSQL As String
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                strSQL = " select Count(*) from sysobjects where name = '" & Replace(pStoredProcName, "'", "''") & "' And XType='P'"
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                strSQL = "select Count(*) from user_objects where object_Type ='PROCEDURE' and  object_name =UPPER('" & Replace(pStoredProcName, "'", "''") & "') "
            End If
            Dim lngcount As Long = ExecuteScalar(strSQL, True)
            If lngcount > 0 Then
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckStoredProcedureExists", "DataCommon", True)
        End Try
    End Function

#End Region

End Class
