' Helpers of the partial DataCommon class that sit between business code and the database. They
' cover quarter arithmetic on a transaction date, small lookups on accounts, account types, branch
' running numbers and bank parameters, and setup tasks that create a stored procedure, check an
' Oracle sequence or drop a table from tempdb. Queries are written per DBType and mostly run
' through the class's own ExecuteScalar, ExecuteQuery or OpenDataTable, and most methods pass any
' exception to LANVOVEXError with the method name and a class label before throwing what it
' returns. ProcessForexDayBegin is the one routine that opens its own connection, to a subsystem
' database whose connection string ForexConnectionString reads from a file, and it then clears
' that subsystem's lock flag through the main connection. GetValidChqPeriod keeps the cheque
' validity period in the field shtValidChequePrd between calls.
Option Explicit On
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.Common
Imports System.Text
Imports System.Security.Permissions
Imports System.Configuration

Imports Solroza.Banking.CBS.Enums
Imports Solroza.General

Partial Public Class DataCommon

#Region "Business Date"

    ''' <summary>
    ''' Maps the month to a quarter of a financial year that starts in April, so April to June is 1
    ''' and January to March is 4. For example, a date in February gives 4 and one in August gives
    ''' 2.
    ''' </summary>
    Protected Function GetFinYearQuarterNumber(ByVal dtTrndate As Date) As Byte
        Dim MyMonth As Byte
        Try
            MyMonth = dtTrndate.Month()
            Select Case MyMonth
                Case 1, 2, 3
                    GetFinYearQuarterNumber = 4
                Case 4, 5, 6
                    GetFinYearQuarterNumber = 1
                Case 7, 8, 9
                    GetFinYearQuarterNumber = 2
                Case 10, 11, 12
                    GetFinYearQuarterNumber = 3
            End Select

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFinYearQuarterNumber", "BusinessCommon", True)
        End Try
    End Function

    ''' <summary>
    ''' Returns through the ByRef arguments the first and last day of the calendar quarter holding
    ''' dtTrndate, always within that date's own year. Unlike GetFinYearQuarterNumber these are
    ''' calendar quarters, so a date in August yields 1 July and 30 September. Both outputs are set
    ''' for every date because the four cases cover months 1 to 12.
    ''' </summary>
    Protected Sub GetQuarterStEnDate(ByVal dtTrndate As Date, ByRef dtStDate As Date, ByRef dtEndDate As Date)
        Dim MyMonth As Byte
        Dim MyYear As Integer
        Try
            MyMonth = dtTrndate.Month()
            MyYear = dtTrndate.Year()

            Select Case MyMonth
                Case 1, 2, 3
                    dtStDate = CDate("01/01/" & MyYear)
                    dtEndDate = CDate("31/03/" & MyYear)
                Case 4, 5, 6
                    dtStDate = CDate("01/04/" & MyYear)
                    dtEndDate = CDate("30/06/" & MyYear)
                Case 7, 8, 9
                    dtStDate = CDate("01/07/" & MyYear)
                    dtEndDate = CDate("30/09/" & MyYear)
                Case 10, 11, 12
                    dtStDate = CDate("01/10/" & MyYear)
                    dtEndDate = CDate("31/12/" & MyYear)
            End Select
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetQuarterStEnDate", "BusinessCommon", True)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Returns True on any non-Oracle database without querying. On Oracle it counts matching rows
    ''' in user_objects, so only sequences owned by the connected schema are found. A count of zero
    ''' falls through and returns the default False.
    ''' </summary>
    Public Function CheckSequenceExists(ByVal pSequenceName As String) As Boolean
        'Function is used for Oracle data base only. Function should be executed
        'after opening the connection to the database.
        Dim lngCount As Long
        Dim pQuery As String
        Try
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Single quotes are doubled so the name stays one SQL literal, and UPPER matches
                ' the upper-case form Oracle stores for unquoted identifiers.
                pQuery = "select Count(*) from user_objects where object_Type ='SEQUENCE' and  object_name =UPPER('" & Replace(pSequenceName, "'", "''") & "') "
                lngCount = ExecuteScalar(pQuery, True)
                If lngCount > 0 Then
                    CheckSequenceExists = True
                    Exit Function
                End If
            Else
                CheckSequenceExists = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckSequenceExists", "DataCommon", True)
        End Try
    End Function

    ''' <summary>
    ''' Recreates the procedure that writes one intapplieddetails row per account and interest apply
    ''' date, choosing Oracle or SQL Server syntax by DBType, and returns True once the text has
    ''' been executed.
    ''' </summary>
    Public Function CreateIntdetailusUpdateStoredProc(ByRef poutErrMsg As String) As Boolean
        'Stored procedure to save detail of interest applied.
        Try

            ' The SQL Server text uses CREATE PROCEDURE, which fails if the procedure already
            ' exists, so any existing one is dropped first; the Oracle text uses CREATE OR
            ' REPLACE.
            If CheckStoredProcedureExists("VSTL_UpdateDetailforSBInt") Then
                DropStoredProcedure("VSTL_UpdateDetailforSBInt")
            End If
            Dim sql As New Text.StringBuilder
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.ORACLE
                    sql.AppendLine("CREATE OR REPLACE PROCEDURE VSTL_UpdateDetailforSBInt ")
                    sql.AppendLine(" (   ")
                    sql.AppendLine(" Acno IN NUMBER, ")
                    sql.AppendLine(" pIntApplyDate in date, ")
                    sql.AppendLine(" pBrCode in NUMBER, ")
                    sql.AppendLine(" pIntFromDate in date,  ")
                    sql.AppendLine(" pToDate in date, ")
                    sql.AppendLine(" pCrIntAmt in number, ")
                    sql.AppendLine(" pDrIntAmt in number, ")
                    sql.AppendLine(" pPenalIntAmt in number, ")
                    sql.AppendLine(" pAgClgAmt in number, ")
                    sql.AppendLine(" pFLDSIQInt in number, ")
                    sql.AppendLine(" pIntAccumAmt in number, ")
                    sql.AppendLine(" pIntInd7 in number, ")
                    sql.AppendLine(" pDrIntInd in smallint, ")
                    sql.AppendLine(" pCrIntInd in smallint, ")
                    sql.AppendLine(" pPnlIntInd in smallint, ")
                    sql.AppendLine(" pTaxOnDrInt in number, ")
                    sql.AppendLine(" pTaxOnCrInt in number ")
                    sql.AppendLine(" )   ")
                    sql.AppendLine(" AS   ")
                    sql.AppendLine(" v_err_code NUMBER; ")
                    sql.AppendLine(" v_err_msg VARCHAR2(200); ")
                    sql.AppendLine(" BEGIN ")
                    ' Inside PL/SQL a bare acno would resolve to the table column and compare it
                    ' with itself, deleting every row for that date; qualifying it with the
                    ' procedure name makes it refer to the parameter. Deleting before inserting
                    ' means re-running interest for the same account and date replaces the earlier
                    ' row.
                    sql.AppendLine(" delete from intapplieddetails where acno=VSTL_UpdateDetailforSBInt.Acno and intapplydate=pIntApplyDate; ")
                    sql.AppendLine(" begin ")
                    ' Values are matched to columns by position, so the column list and the values
                    ' list must be changed together; agclginterest sits after penalinterestind in
                    ' both.
                    sql.AppendLine(" Insert into intapplieddetails(acno,branchcode,intfromdate,inttodate,intapplydate,crinterest,drinterest,penalinterest,fldsiqinterest,accuminterest,ind7interest,crinterestind,drinterestind,penalinterestind,agclginterest,taxoncrint,taxondrint) ")
                    sql.AppendLine(" values(Acno,pBrCode,pIntFromDate,pToDate,pIntApplyDate,pCrIntAmt,pDrIntAmt,pPenalIntAmt,pFLDSIQInt,pIntAccumAmt,pIntInd7,pCrIntInd,pDrIntInd,pPnlIntInd,pAgClgAmt,pTaxOnCrInt,pTaxOnDrInt); ")
                    sql.AppendLine(" End; ")
                    sql.AppendLine(" EXCEPTION ")
                    sql.AppendLine(" WHEN OTHERS ")
                    sql.AppendLine(" THEN ")
                    sql.AppendLine(" v_err_code := SQLCODE; ")
                    sql.AppendLine(" v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                    ' Any failure is re-raised as application error -20000 carrying the first 200
                    ' characters of the original message, so the caller receives it as an
                    ' exception.
                    sql.AppendLine(" RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                    sql.AppendLine(" END; ")
                Case EnumClass.DataBaseTypeEnum.SQLSERVER
                    sql.AppendLine("CREATE PROCEDURE [dbo].[VSTL_UpdateDetailforSBInt]  ")
                    sql.AppendLine(" (   ")
                    sql.AppendLine(" @Acno numeric(15,0), ")
                    sql.AppendLine(" @pIntApplyDate datetime,  ")
                    sql.AppendLine(" @pBrCode integer,  ")
                    sql.AppendLine(" @pIntFromDate datetime,  ")
                    sql.AppendLine(" @pToDate datetime,  ")
                    sql.AppendLine(" @pCrIntAmt money,  ")
                    sql.AppendLine(" @pDrIntAmt money,  ")
                    sql.AppendLine(" @pPenalIntAmt money,  ")
                    sql.AppendLine(" @pAgClgAmt money,  ")
                    sql.AppendLine(" @pFLDSIQInt money,  ")
                    sql.AppendLine(" @pIntAccumAmt money,  ")
                    sql.AppendLine(" @pIntInd7 money,  ")
                    sql.AppendLine(" @pDrIntInd smallint,  ")
                    sql.AppendLine(" @pCrIntInd smallint,  ")
                    sql.AppendLine(" @pPnlIntInd smallint,  ")
                    sql.AppendLine(" @pTaxOnDrInt money,  ")
                    sql.AppendLine(" @pTaxOnCrInt money  ")
                    sql.AppendLine(" )   ")
                    sql.AppendLine(" With ENCRYPTION    ")
                    sql.AppendLine(" AS   ")
                    sql.AppendLine(" declare @poutErrMsg     varchar(2000)   ")
                    sql.AppendLine(" Declare @ErrorMessage    NVARCHAR(4000),   ")
                    sql.AppendLine(" @ErrorNumber     INT,   ")
                    sql.AppendLine(" @ErrorSeverity   INT,   ")
                    sql.AppendLine(" @ErrorState      INT,   ")
                    sql.AppendLine(" @ErrorLine       INT,   ")
                    sql.AppendLine(" @ErrorProcedure  NVARCHAR(200);   ")
                    sql.AppendLine(" SET NOCOUNT ON   ")
                    sql.AppendLine(" BEGIN TRY   ")
                    ' Same delete-then-insert order as the Oracle text; here the @ prefix already
                    ' separates parameters from column names.
                    sql.AppendLine(" delete from intapplieddetails where acno=@Acno and intapplydate=@pIntApplyDate  ")
                    sql.AppendLine(" begin ")
                    sql.AppendLine(" Insert into intapplieddetails(acno,branchcode,intfromdate,inttodate,intapplydate,crinterest,drinterest,penalinterest,fldsiqinterest,accuminterest,ind7interest,crinterestind,drinterestind,penalinterestind,agclginterest,taxoncrint,taxondrint)  ")
                    sql.AppendLine(" values(@Acno,@pBrCode,@pIntFromDate,@pToDate,@pIntApplyDate,@pCrIntAmt,@pDrIntAmt,@pPenalIntAmt,@pFLDSIQInt,@pIntAccumAmt,@pIntInd7,@pCrIntInd,@pDrIntInd,@pPnlIntInd,@pAgClgAmt,@pTaxOnCrInt,@pTaxOnDrInt)  ")
                    sql.AppendLine(" End")
                    sql.AppendLine(" End Try ")
                    sql.AppendLine(" BEGIN CATCH   ")
                    sql.AppendLine(" SET NOCOUNT OFF   ")
                    sql.AppendLine(" SELECT    ")
                    sql.AppendLine(" @ErrorMessage=ERROR_MESSAGE(),   ")
                    sql.AppendLine(" @ErrorNumber = ERROR_NUMBER(),   ")
                    sql.AppendLine(" @ErrorSeverity = ERROR_SEVERITY(),   ")
                    sql.AppendLine(" @ErrorState = ERROR_STATE(),   ")
                    sql.AppendLine(" @ErrorLine = ERROR_LINE(),   ")
                    sql.AppendLine(" @ErrorProcedure = ISNULL(ERROR_PROCEDURE(), '-');   ")
                    sql.AppendLine(" select @poutErrMsg=ERROR_MESSAGE()    ")
                    ' Rethrows the captured message with the original severity and state 1,
                    ' passing number, severity, state, procedure and line as substitution
                    ' arguments, so the caller's exception carries the original message.
                    sql.AppendLine(" RAISERROR ")
                    sql.AppendLine(" (   ")
                    sql.AppendLine(" @ErrorMessage,   ")
                    sql.AppendLine(" @ErrorSeverity,    ")
                    sql.AppendLine(" 1,")
                    sql.AppendLine(" @ErrorNumber,  ")
                    sql.AppendLine(" @ErrorSeverity,  ")
                    sql.AppendLine(" @ErrorState, ")
                    sql.AppendLine(" @ErrorProcedure,  ")
                    sql.AppendLine(" @ErrorLine  ")
                    sql.AppendLine(" );   ")
                    sql.AppendLine(" END CATCH   ")
            End Select
            Me.ExecuteQuery(sql.ToString, True, 180)
            sql = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateIntdetailusUpdateStoredProc", "DataCommon", True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the account's currencycode, or an empty string when no row or a null code comes
    ''' back. pAcno is a Double concatenated into the SQL, so it appears in its default string form.
    ''' </summary>
    Public Function GetAcCurrency(ByVal pAcno As Double) As String
        'Function is used to fetch the currency code of the account passed

        Dim obj
        Try

            obj = ExecuteScalar("select currencycode from accounts where acno=" & pAcno, True)
            If obj Is Nothing OrElse IsDBNull(obj) Then
                obj = ""
            End If

            Return obj

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcCurrency", "DataCommon", True)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads basetype from accounttype for the given code and returns 0 when no row or a null comes
    ''' back. Without a currency only the first matching row is read, using RowNum &lt; 2 on Oracle
    ''' and TOP 1 elsewhere. With a currency the match on CurrencyCode is case-insensitive because
    ''' both sides are upper-cased.
    ''' </summary>
    Public Function GetBaseTypeNew(ByVal AcType As Short, Optional ByVal CurrencyCode As String = "") As Short
        'Function is used to fetch the base type from Accounttype table based on the AccountType passed

        Dim obj
        Dim sSql As String = String.Empty
        Try

            If String.IsNullOrEmpty(CurrencyCode) OrElse CurrencyCode.Trim = "" Then
                ' value is not passed for Currency 
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    sSql = "select basetype from (select basetype from accounttype where code = " & AcType & ") WHERE RowNum < 2"
                Else
                    sSql = "select top 1 basetype from accounttype where code = " & AcType
                End If
            Else
                'For the EEFC Account added the currency condition
                sSql = "select basetype from accounttype where code = " & AcType & " AND UPPER(CurrencyCode)='" & CurrencyCode.ToUpper.Replace("'", "''") & "'"
            End If
            obj = ExecuteScalar(sSql, True)
            If obj Is Nothing OrElse IsDBNull(obj) Then
                Return 0
            Else
                Return CShort(obj)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeNew", "Datacommon", True)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works out the next number from BranchRunningNumbers without writing it back: a LastRunningNo
    ''' of 41 gives 42, and a missing row or null gives 1. Because nothing is stored, repeated calls
    ''' return the same number until another routine updates LastRunningNo.
    ''' </summary>
    Public Function GetNextBranchRunningNoWithoutUpdate(ByVal BranchCode As Integer, ByVal RunningNoCode As String) As Double
        'This function will return the running no generated for the branch. If the running no is not available 
        'for the branch then the running no will be 1.

        Dim obj
        Dim sSql As String
        Try
            ' Trimming first keeps spaces around the argument from preventing a match.
            RunningNoCode = RunningNoCode.Trim
            sSql = "SELECT LastRunningNo FROM BranchRunningNumbers WHERE RunningNoCode='" & RunningNoCode.Replace("'", "''") & "' AND BranchCode=" & BranchCode
            obj = ExecuteScalar(sSql, True)
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return 1
            Else
                Return CDbl(obj) + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBranchRunningNoWithoutUpdate", "DataCommon", True)
        End Try
    End Function
    ''' <summary>
    ''' Extracts the account-type digits from a 13-digit account number; zero, or any number whose
    ''' trimmed Str form is not 13 characters, gives 0. Str puts a leading space before positive
    ''' values, which Trim removes before the length check.
    ''' </summary>
    Public ReadOnly Property gAccountType(ByVal AcnoID As Double) As Integer
        Get
            Dim iBrCode As Double
            Dim iAcnt As Integer
            Dim iTemp As Integer

            If AcnoID = 0 Then
                gAccountType = 0
                Exit Property
            End If
            If Len(Trim(Str(AcnoID))) <> 13 Then
                gAccountType = 0
                Exit Property
            End If
            ' The branch value from gBranchCode is scaled by 10^9 and subtracted, then the
            ' remainder is divided by 10^6 and truncated. If gBranchCode gave 1234 for
            ' 1234567890123, the remainder is 567890123 and the type is 567.
            iBrCode = gBranchCode(AcnoID)
            iBrCode = iBrCode * 1000000000
            iTemp = AcnoID - iBrCode
            iAcnt = Int(iTemp / 1000000)
            gAccountType = iAcnt
            Exit Property
        End Get
    End Property
    ''' <summary>
    ''' Begins the day for a subsystem chosen by pForexTreasuryCams. It opens a separate connection
    ''' from ForexConnectionString, rolls the dates in Fcontrol only for code 1, then clears the
    ''' matching lock in BankParameters through the main connection. The connection is opened for
    ''' every code, so the subsystem's connection file must exist even when no Fcontrol update runs;
    ''' otherwise the exception comes before the lock is cleared.
    ''' </summary>
    Public Function ProcessForexDayBegin(ByVal pWorkingDate As Object, ByVal pForexTreasuryCams As Integer) As Boolean
        'Purpose        :Single function to process forex day begin.
        Dim tdbConn As System.Data.Common.DbConnection
        Dim tCommand As DbCommand
        Dim ConCounter As Integer = 0
        Dim pSql As String = ""

        Try

            ' The provider class follows DBType, so the subsystem database is opened with the same
            ' kind of client as the main one.
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.SQLSERVER
                    If tdbConn Is Nothing Then tdbConn = New System.Data.SqlClient.SqlConnection
                Case EnumClass.DataBaseTypeEnum.MSACCESS
                    If tdbConn Is Nothing Then tdbConn = New System.Data.OleDb.OleDbConnection
                Case EnumClass.DataBaseTypeEnum.ORACLE
                    If tdbConn Is Nothing Then tdbConn = New System.Data.OracleClient.OracleConnection
                Case EnumClass.DataBaseTypeEnum.MySQL
                    If tdbConn Is Nothing Then tdbConn = New System.Data.Odbc.OdbcConnection
            End Select

            If tdbConn.State <> ConnectionState.Open Then
                tdbConn.ConnectionString = ForexConnectionString(DBType, pForexTreasuryCams)
                tdbConn.Open()
            End If


            If pForexTreasuryCams = 1 Then
                ' Sets flag 'B', moves the stored current date into gp_lastDate and makes the
                ' working date the new current date. The subquery gives a single value only when
                ' all Fcontrol rows share one gp_currentDate.
                pSql = "Update Fcontrol Set Gp_dayendflag = 'B' , " & _
                           " gp_lastDate = (SELECT distinct gp_currentDate FROM Fcontrol) , " & _
                           " gp_CurrentDate = '" & GetDateStringForSQL(CDate(pWorkingDate), False) & "'"
            End If

            If pSql.Trim <> "" Then


                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    tCommand = New System.Data.SqlClient.SqlCommand(pSql, tdbConn)
                ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    tCommand = New System.Data.OracleClient.OracleCommand(pSql, tdbConn)
                ElseIf DBType = EnumClass.DataBaseTypeEnum.MSACCESS Then
                    tCommand = New System.Data.OleDb.OleDbCommand(pSql, tdbConn)
                ElseIf DBType = EnumClass.DataBaseTypeEnum.MySQL Then
                    tCommand = New System.Data.Odbc.OdbcCommand(pSql, tdbConn)
                End If

            End If
            ' tCommand stays Nothing for codes other than 1, so nothing runs on the subsystem
            ' connection then.
            If Not tCommand Is Nothing Then tCommand.ExecuteNonQuery()
            pSql = "Update BankParameters set "
            ' Code 2 and any unlisted value fall through to the treasury lock.
            If pForexTreasuryCams = 1 Then
                pSql = pSql & " ForexSystemLock = 0"
            ElseIf pForexTreasuryCams = 3 Then
                pSql = pSql & " CamsSystemLock = 0"
            ElseIf pForexTreasuryCams = 4 Then
                pSql = pSql & " InsuranceSystemLock = 0"
            Else
                pSql = pSql & " TreasurySystemLock = 0"
            End If
            ExecuteQuery(pSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ProcessForexDayBegin", "DataCommon", True)
        Finally


            ' The command is disposed and the subsystem connection closed whether the updates
            ' succeed or fail.
            If Not tCommand Is Nothing Then tCommand.Dispose()
            tCommand = Nothing
            If tdbConn.State = ConnectionState.Open Then tdbConn.Close()

        End Try

    End Function
    ''' <summary>
    ''' Builds the path of a per-subsystem file under the DBCONNFILEPATH app setting, or under the
    ''' application's base directory when the key is absent. It returns the string that
    ''' clsFunctions.GetStringFromEncryptedFile reads from that file. A key that is present but
    ''' blank raises an error, as does a missing file. File names use the same code mapping as
    ''' ProcessForexDayBegin, with any code other than 1, 3 or 4 taking the treasury file.
    ''' </summary>
    Private ReadOnly Property ForexConnectionString(ByVal dbtype As EnumClass.DataBaseTypeEnum, ByVal pForexTreasuryCams As Integer) As String
        'Purpose        : To get Forex Connection String.
        Get
            Dim pConnStr As String = ""
            Dim pStringFromEncryptedFile As String = ""
            Dim pFilePath As String = ""
            Dim pDBConnFileName As String = ""
            'For Retrieving string for Binary File 
            Dim objFun As clsFunctions


            If IsNothing(ConfigurationManager.AppSettings("DBCONNFILEPATH")) Then
                pFilePath = AppDomain.CurrentDomain.BaseDirectory
            Else
                pFilePath = ConfigurationManager.AppSettings("DBCONNFILEPATH") & ""
            End If


            If String.IsNullOrEmpty(pFilePath) OrElse pFilePath.Trim = "" Then
                Throw New Exception("DBCONNFILEPATH is not set in config file.")
            End If

            objFun = New clsFunctions
            If pForexTreasuryCams = 1 Then
                pDBConnFileName = pFilePath & "\" & "forexdbconn.txt"
            ElseIf pForexTreasuryCams = 3 Then
                pDBConnFileName = pFilePath & "\" & "camsdbconn.txt"
            ElseIf pForexTreasuryCams = 4 Then
                pDBConnFileName = pFilePath & "\" & "Insurancedbconn.txt"
            Else
                pDBConnFileName = pFilePath & "\" & "treasurydbconn.txt"
            End If


            If IO.File.Exists(pDBConnFileName) Then
                'Open the encrypted file to get the encrypted string

                'For Retrieving string for Binary File 
                pStringFromEncryptedFile = objFun.GetStringFromEncryptedFile((pDBConnFileName))
                pConnStr = pStringFromEncryptedFile
            Else
                pConnStr = ""
                objFun = Nothing
                Throw New Exception(pDBConnFileName & " not found")

            End If
            objFun = Nothing
            Return pConnStr
        End Get

    End Property
    ''' <summary>
    ''' Drops a table from tempdb when sysobjects lists a user table of exactly that name, and
    ''' returns True on every path that does not throw. Null or blank names and the names
    ''' dailytransactions, currency and accounts return at once. Names starting with TRNJAN to
    ''' TRNDEC are only logged through SaveAlerLog and left in place.
    ''' </summary>
    Public Function DropTempTableExist(ByVal TableName As String, Optional ByVal pCloseConn As Boolean = True) As Boolean
        'Purpose        :To drop the temporary table if it exists.

        Dim sSql, pErrorString As String
        Dim dt As DataTable
        Try
            'If Table Name is string.Empty or null
            'or name is on of these then return true.
            If TableName Is Nothing OrElse TableName.Trim = "" OrElse _
            TableName.Trim.ToLower = "dailytransactions" OrElse _
            TableName.Trim.ToLower = "currency" OrElse _
            TableName.Trim.ToLower = "accounts" Then
                Return True
            End If
            ' Only the first six upper-cased characters are compared, so any suffix after a month
            ' prefix is covered as well.
            pErrorString = Left(TableName.ToUpper, 6)
            Select Case pErrorString
                Case "TRNJAN", "TRNFEB", "TRNMAR", "TRNAPR", "TRNMAY", "TRNJUN", "TRNJUL", "TRNAUG", "TRNSEP", "TRNOCT", "TRNNOV", "TRNDEC"
                    SaveAlerLog("Trying to Drop :" & TableName)
                    Return True
            End Select
            dt = New DataTable
            ' Quotes are doubled for the literal here, and in the DROP any ] is doubled inside the
            ' brackets so the name stays one identifier.
            sSql = " select * from tempdb..sysobjects where name = '" & TableName.Replace("'", "''") & "' and xtype = 'U' "
            dt = OpenDataTable(sSql, "", pCloseConn)
            If dt.Rows.Count <> 0 Then
                sSql = "Drop Table tempdb..[" & TableName.Replace("]", "]]") & "]"
                ExecuteQuery(sSql, pCloseConn, 180)
            End If
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DropTempTableExist", "DataCommom", True)
        End Try

    End Function

    ''' <summary>
    ''' Returns the cheque validity period, querying chqValidPeriod from bankparameters only when
    ''' the cached shtValidChequePrd is 0 or the TestMode app setting is "1". Otherwise the cached
    ''' value comes back with no query. A null column returns 0 and leaves the cache at 0, so the
    ''' next call queries again.
    ''' </summary>
    Protected Function GetValidChqPeriod() As Short
        Dim pExecute
        Try
            If shtValidChequePrd = 0 OrElse (ConfigurationManager.AppSettings("TestMode") & "").Trim = "1" Then
                pExecute = ExecuteScalar("select chqValidPeriod from bankparameters", True)
                If Not IsDBNull(pExecute) Then
                    shtValidChequePrd = CShort(pExecute)
                    Return shtValidChequePrd
                Else
                    Return CShort(0)
                End If
            Else
                Return shtValidChequePrd
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidChqPeriod", "DataCommon", True)
        End Try

    End Function

End Class
