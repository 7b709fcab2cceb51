Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Functions
Imports System.Text
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Class dGLPL
    Inherits DataCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in each Catch, so wrapped exceptions carry this
    ''' module path for tracing.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGLPL"

    ''' <summary>
    ''' Used as the table name handed to OpenDataTable, as the source table for
    ''' dbHelper.GetSelectQuery in GetRecord, and as the join table in the receipt-payment selects
    ''' when no single branch is chosen.
    ''' </summary>
    Protected Const TableName As String = "GLPL"

    ''' <summary>
    ''' Passes the reporting-server flag straight to DataCommon; the parameterless overload passes
    ''' False.
    ''' </summary>
    Public Sub New(ByVal pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
    End Sub

    'default constructor not using reporting server
    Public Sub New()
        MyBase.New(False)
    End Sub

    ''' <summary>
    ''' Returns account number and name of GL accounts (basetype 1) with authorised = 0 whose GLPL
    ''' nature equals the enum, sorted by account number. The enum is concatenated as its integer
    ''' value.
    ''' </summary>
    Public Function GetList(ByRef glAcNature As GLPLAccountNatureEnum) As DataTable
        Dim mstr As String = ""
        Dim mdt As New DataTable
        Try
            mstr = "select a.acno,a.name from accounts a,glpl g where a.authorised=0 and a.basetype=1 and a.acno=g.acno"
            mstr += " and g.accountnature=" & glAcNature & " order by a.acno"
            mdt = OpenDataTable(mstr, TableName)
            GetList = mdt
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName)
        Finally
            ' Clearing the local does not affect the caller, because the function result already
            ' holds the table reference.
            mdt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same listing as GetList but for an inclusive nature range of 11 through 21, so nature 21 is
    ''' included and 22 is not.
    ''' </summary>
    Public Function GetAccountNatureList() As DataTable
        Dim mstr As String = ""
        Dim mdt As New DataTable
        Try
            mstr = "select a.acno,a.name from accounts a,glpl g where a.authorised=0 and a.basetype=1 and a.acno=g.acno"
            mstr &= " and g.accountnature >= 11 and g.accountnature <=21 order by a.acno"
            mdt = OpenDataTable(mstr, TableName)
            GetAccountNatureList = mdt
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' When sQuery is blank the GLPL select built by dbHelper is filtered on acno; a non-blank
    ''' sQuery is run unchanged and AccountID is then ignored. The dt argument takes no part in the
    ''' query.
    ''' </summary>
    Public Function GetRecord(ByRef AccountID As Long, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim mstrSQL As String
        Try
            If sQuery.Trim = "" Then
                mstrSQL = dbHelper.GetSelectQuery(TableName) + " where acno = " & AccountID
            Else
                mstrSQL = sQuery
            End If

            GetRecord = OpenDataTable(mstrSQL, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the inherited UpdateDataTable and returns its result; any exception is wrapped
    ''' with this method's name.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Builds the receipt-payment Crystal report. intAcType 1 or 2 selects that actype, 3 both, and
    ''' 4 a base-type range. The query yields per account an opening balance, receipts (crdr below
    ''' 4), payments (crdr above 3) and a closing balance, reading monthly history for dates before
    ''' the working date and daily transactions for the working date. Rows are then optionally
    ''' converted to pConsoleCurrency, scaled, given balance-sheet group names and bound to the
    ''' template. blndata tells whether rows were found; Nothing is returned when there are none or
    ''' the template cannot be loaded.
    ''' </summary>
    Public Function RecPaymemtRep(ByRef blndata As Boolean, _
                         ByVal varStDate As Date, ByVal varEnDate As Date, ByVal varWorkingDate As Date, _
                         ByVal intAcType As Int16, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, _
                         ByVal userid As String, ByVal terminalid As Integer, Optional ByVal pBranchCode As Integer = 0, _
                         Optional ByVal pZeroBal As Integer = 0, Optional ByVal crt As Short = 0, _
                         Optional ByVal mCrDrBal As Boolean = False, Optional ByVal intFromBaseType As String = "", _
                         Optional ByVal intToBaseType As String = "", Optional ByVal mFromAcNo As Double = 0, Optional ByVal mToAcno As Double = 0, _
                         Optional ByVal pCurrencyCode As String = "", Optional ByVal pConsoleCurrency As String = "", Optional ByVal pFiguresIn As Integer = 0, _
                         Optional ByVal pGLPLType As String = "", Optional ByVal pDetSummary As Int16 = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim intBankId As Long
        Dim sqlStr As String = ""
        Dim r_SQL As String = ""
        Dim tempStr As String = ""
        Dim rsTrn As DataTable
        Dim rsCurrency As DataTable
        Dim rsBR As DataTable
        Dim rsBS As DataTable
        Dim BaseratesRow() As DataRow
        Dim mrowBS() As DataRow
        Dim mrowBR() As DataRow
        Dim rpt As clsCallReport
        Dim dblMultpfact As Decimal
        Dim neRow() As DataRow
        Dim lngFigureRatio As Long
        Dim BranchCommStr, BranchCommStr1 As String
        Dim BranchCommDetails As String
        Dim tempTblName As String

        rpt = New clsCallReport
        BranchCommStr = ""
        BranchCommStr1 = ""
        ' tempTblName starts empty so the Finally block only drops a table when the Oracle branch
        ' has actually named one.
        tempTblName = ""
        intBankId = 0
        BranchCommDetails = String.Empty

        Try
            ' Appending "" turns a Nothing argument into an empty string before Trim; "ALL" in any
            ' letter case is then mapped to empty, which means no currency filter and a title
            ' reading "for All Currency".
            pCurrencyCode = (pCurrencyCode & "").Trim.ToUpper
            'chk currency code
            If pCurrencyCode = "ALL" Then
                pCurrencyCode = ""
            End If

            ' Type 4 splices the base-type bounds into BETWEEN, so they are first reduced to
            ' plain numbers. A non-numeric bound throws FormatException, which surfaces
            ' through LANVOVEXError.
            If intAcType = 4 Then
                intFromBaseType = ToNumericList(intFromBaseType)
                intToBaseType = ToNumericList(intToBaseType)
            End If

            ' The bank nature value is emitted as a constant BankCode column on every result row.
            intBankId = getBankNature()

            ' Types 1 and 2 restrict to one actype and type 3 to both; type 4 adds nothing here
            ' because its filter is built later from the base-type bounds, and any other value
            ' leaves actype unfiltered.
            Select Case intAcType
                Case 1
                    tempStr = " and actype =1 "
                Case 2
                    tempStr = " and actype =2 "
                Case 3
                    tempStr = " and actype in (1,2) "
                    ' Only when the configured BankShortName setting matches the literal does type
                    ' 3 also drop the GL accounts mapped to account type code 2.
                    If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "XYZB" Then
                        tempStr = tempStr & " and a.acno not in (select GLaccountnumber from accounttype where code=2 and GLaccountnumber is not null) "
                    End If
            End Select

            ' pGLPLType is a comma-separated list of balance-sheet types; ToNumericList reparses
            ' each entry as a number, so "3, 4" becomes "3,4" and a non-numeric entry throws
            ' before any SQL runs.
            If pGLPLType <> "" Then
                tempStr = tempStr & " and a.acno in (select acno from glpl where balancesheettype in (" & ToNumericList(pGLPLType) & ")) "
            End If

            ' The account-number range applies only when both bounds are non-zero, no single
            ' branch is chosen (9999) and the type is not 4; a range with one bound left at 0 is
            ' ignored entirely.
            If mFromAcNo <> 0 And mToAcno <> 0 And pBranchCode = 9999 AndAlso intAcType <> 4 Then
                tempStr = tempStr & " and a.acno between " & mFromAcNo & " and " & mToAcno
            End If

            ' Two branch filters are kept: the unaliased one for transaction tables and the
            ' b-qualified one for the GLPL or Branchglpl join in the final select. With 9999 both
            ' stay empty, so no branch restriction is applied.
            If pBranchCode <> 9999 Then
                BranchCommStr = " and BranchCode = " & pBranchCode & " "
                BranchCommStr1 = " and b.BranchCode = " & pBranchCode & " "
            End If


            ' SQL Server path: #tmp is a session temporary table, so the staging statements and
            ' the final select that reads it have to run on the same open connection.
            If DBType = DataBaseTypeEnum.sqlserver Then
                ' Only a start date before the working date creates #tmp from monthlytrnview with
                ' SELECT INTO, taking authorised rows with status 0 or null and type below 26 or
                ' null for the whole period.
                If varStDate < varWorkingDate Then
                    If intAcType = 4 Then
                        ' For type 4 tempStr is overwritten rather than appended, so the actype,
                        ' pGLPLType and account-range filters built above do not reach the staged
                        ' rows; only GL accounts whose account type lies in the base-type range
                        ' are kept.
                        tempStr = " and acno in (Select GLAccountNumber from AccountType where BaseType Between " & intFromBaseType & " and " & intToBaseType & ") "
                    End If
                    sqlStr = "select amount,acno,branchcode,type,authorised,status,crdr,trndate into #tmp from monthlytrnview a " & _
                         " where trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & _
                         "'  and authorised=1 and IsNull(status,0)=0" & _
                         " and (type<26 or type is null) " & BranchCommStr & tempStr
                    ExecuteQuery(sqlStr)
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''' for inter UG branch
                ElseIf intAcType = 4 Then
                    ' The always-false condition creates an empty #tmp with Dailytransactions'
                    ' column layout, so the type 4 insert below has a table to fill when no
                    ' history is needed.
                    sqlStr = "select amount,acno,branchcode,type,authorised,status,crdr,trndate into #tmp from Dailytransactions   where 1=2 "
                    ExecuteQuery(sqlStr)
                End If

                ' VB's And binds tighter than Or, so this reads (end is the working date and start
                ' is earlier) or type 4. Example: start and end both on the working date with type
                ' 1 gives False, so nothing is staged and the query is later redirected to
                ' Dailytransactions.
                If varEnDate = varWorkingDate And varStDate < varWorkingDate Or intAcType = 4 Then
                    If intAcType = 4 Then
                        tempStr = "(select GLAccountNumber from accounttype " & _
                                    " where BaseType Between " & intFromBaseType & " and " & intToBaseType & ")"
                        ' For non-GL accounts each posting is re-keyed to the GL account number of
                        ' its account type, so customer transactions roll up under that GL
                        ' account; GL accounts (basetype 1) keep their own number. Only rows of
                        ' pBranchCode itself are taken, and both halves of the OR use the same
                        ' base-type set.
                        sqlStr = "Insert into #tmp select d.amount," & _
                                    "case when at.basetype<>1 then at.GLAccountNumber else a.acno end as acno,d.branchcode," & _
                                     "d.type,d.authorised,d.status,d.crdr,d.trndate from Dailytransactions d, AccountType at, " & _
                                     "Accounts a  where a.AcType=at.Code and a.CurrencyCode=at.CurrencyCode and d.acno=a.acno and " & _
                                     "d.trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & _
                                     "'  and d.authorised=1 and IsNull(d.status,0)=0 and (d.type<26 or d.type is null) " & _
                                     " and d.BranchCode = " & pBranchCode & " and " & _
                                     "((at.BaseType<>1 and at.GLAccountNumber in " & _
                                     tempStr & ") Or (at.BaseType=1 and a.acno in " & tempStr & _
                                     ") )"
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''
                    Else
                        ' The working-day rows are appended to the monthly rows already in #tmp,
                        ' with the same authorisation, status, type, branch and account filters.
                        sqlStr = "Insert into #tmp select amount,acno,branchcode,type,authorised,status,crdr,trndate from Dailytransactions a " & _
                                  " where trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & _
                                  "'  and authorised=1 and IsNull(status,0)=0" & " and (type<26 or type is null) " & BranchCommStr & tempStr
                    End If
                    ExecuteQuery(sqlStr)
                End If

                ' For type 4 the final select is limited to account numbers present in #tmp, which
                ' after the re-keying above are GL account numbers.
                If intAcType = 4 Then
                    tempStr = " and a.acno in (Select AcNo from #tmp)"
                End If

                ' opbal takes the first balances row on or after the start for pBranchCode and
                ' falls back to the account's own opening balance; Receive and Payment sum #tmp by
                ' crdr; closebal is the last balances row inside the period and stays null when
                ' none exists. The CASE swaps balance-sheet types 3 and 4 and leaves others
                ' unchanged. With one branch the offsite balance comes from Branchglpl, otherwise
                ' from GLPL.
                sqlStr = "select " & intBankId & " as BankCode, ac.code as AcType, ac.AccountName, ac.alphacode, ac.currencycode,a.acno,a.Name, " & _
                         " case balancesheettype when 3 then 4 when 4 then 3 else balancesheettype end balancesheettype, SubGroupAuto, " & _
                         " opbal=IsNull((select top 1 Openingbalance from balances where acno=a.acno And BranchCode = " & pBranchCode & " and trndate >= '" & GetDateStringForSQL(varStDate) & "' order by trndate),a.openingbalance), " & _
                         " Receive=(select sum(Amount) from #tmp where acno=a.acno " & _
                         BranchCommStr & " " & _
                         " and (type<26 or type is null) and authorised=1 and IsNull(status,0)=0 and crdr<4 " & _
                         " and trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "'), " & _
                         " Payment=(select sum(Amount) from #tmp where acno=a.acno " & _
                         BranchCommStr & " " & _
                         " and (type<26 or type is null) and authorised=1 and IsNull(status,0)=0 and crdr>3 " & _
                         " and trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "'), " & _
                         " closebal=(select top 1 closingbalance from balances where acno=a.acno and BranchCode = " & pBranchCode & " " & _
                         " and trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "' order by trndate desc), " & _
                         "b.offsitebalance " & _
                         " from AccountType ac, Accounts a left outer join " & IIf(pBranchCode <> 9999, "Branchglpl", TableName) & " b on a.acno = b.acno and b.BranchCode = " & pBranchCode & IIf(pBranchCode <> 9999, " left outer join glpl g on b.acno = g.acno ", "") & _
                         " where a.AcType = ac.code " & _
                         " and a.currencycode=ac.currencycode and IsNull(a.status,0) <>9  " & _
                         BranchCommStr1 & tempStr

                ' Single quotes in the code are doubled so the value stays one SQL literal.
                If pCurrencyCode <> "" Then sqlStr += " and ac.CurrencyCode='" & pCurrencyCode.Replace("'", "''") & "' "

                ' r_SQL is the same query with every #tmp reference pointed at Dailytransactions,
                ' for the case where nothing was staged.
                r_SQL = sqlStr.Replace("#tmp", "Dailytransactions")
                ' A start before the working date means #tmp holds the data, so the #tmp query
                ' runs as built. Otherwise types other than 4 never created #tmp and switch to
                ' r_SQL, while type 4 keeps the #tmp query because that table was created empty
                ' and filled from Dailytransactions.
                If varStDate < varWorkingDate Then GoTo EndSQL
                If intAcType <> 4 Then
                    sqlStr = r_SQL
                End If
            ElseIf DBType = DataBaseTypeEnum.oracle Then
                ''''''''''''''''''''

                tempTblName = "tmpRP" & Now.ToString("ddMMyyhhmmss") & Int(Rnd() * 1000) & terminalid
                ' Same staging rule as on SQL Server: CREATE TABLE AS SELECT from monthlytrnview
                ' only when the period starts before the working date.
                If varStDate < varWorkingDate Then
                    If intAcType = 4 Then
                        tempStr = " and acno in (Select GLAccountNumber from AccountType where BaseType Between " & intFromBaseType & " and " & intToBaseType & ") "
                    End If
                    sqlStr = "Create table " & tempTblName & " As select amount,acno,branchcode,type,authorised,status,crdr,trndate from monthlytrnview  " & _
                         " where trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & _
                         "'  and authorised=1 and NVL(status,0)=0" & _
                         " and (type<26 or type is null) " & BranchCommStr & tempStr
                    ExecuteQuery(sqlStr, True)
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''' for inter UG branch
                ElseIf intAcType = 4 Then
                    ' The always-false condition gives an empty table with Dailytransactions'
                    ' columns for type 4 when no history is needed.
                    sqlStr = "Create table " & tempTblName & " As " & _
                                     "select amount,acno,branchcode,type,authorised,status,crdr,trndate from Dailytransactions   where 1=2 "
                    ExecuteQuery(sqlStr, False)
                End If

                ' Same precedence as the SQL Server test: (end is the working date and start
                ' earlier) or type 4.
                If varEnDate = varWorkingDate And varStDate < varWorkingDate Or intAcType = 4 Then
                    If intAcType = 4 Then
                        tempStr = "(select GLAccountNumber from accounttype " & _
                                    " where BaseType Between " & intFromBaseType & " and " & intToBaseType & ")"
                        sqlStr = "Insert into #tmp select d.amount," & _
                                    "case when at.basetype<>1 then at.GLAccountNumber else a.acno end as acno,d.branchcode," & _
                                     "d.type,d.authorised,d.status,d.crdr,d.trndate from Dailytransactions d, AccountType at, " & _
                                     "Accounts a  where a.AcType=at.Code and a.CurrencyCode=at.CurrencyCode and d.acno=a.acno and " & _
                                     "d.trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & _
                                     "'  and d.authorised=1 and IsNull(d.status,0)=0 and (d.type<26 or d.type is null) " & _
                                     BranchCommStr & " and " & _
                                     "((at.BaseType<>1 and at.GLAccountNumber in " & _
                                     tempStr & ") Or (at.BaseType=1 and a.acno in " & tempStr & _
                                     ") )"
                    Else
                        ' Adds the working-day rows to the Oracle staging table, using NVL where
                        ' SQL Server uses IsNull.
                        sqlStr = "Insert into " & tempTblName & "  select amount,acno,branchcode,type,authorised,status," & _
                                  "crdr,trndate from Dailytransactions   where trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & _
                               "'  and authorised=1 and NVL(status,0)=0 and (type<26 or type is null) " & _
                               BranchCommStr & tempStr
                    End If
                    ExecuteQuery(sqlStr, True)
                End If


                ' Type 4 limits the final select to the account numbers found in the staging
                ' table.
                If intAcType = 4 Then
                    tempStr = " and a.acno in (Select AcNo from " & tempTblName & ")"
                End If


                ' Oracle form of the summary select: nested selects filtered by ROWNUM < 2 stand
                ' in for TOP 1, and currency codes are compared with UPPER on both sides. Unlike
                ' the SQL Server select, balancesheettype is returned without swapping 3 and 4.
                sqlStr = "select " & intBankId & " as BankCode, ac.code as AcType, ac.AccountName, ac.alphacode, ac.currencycode,a.acno,a.Name, " & _
                         " balancesheettype, SubGroupAuto, " & _
                         " NVL((select * from (select b.openingbalance from balances b, accounts a1 where b.acno=a1.acno and NVL(a1.status,0) <>9 " & _
                         " and a1.actype in (1,2) " & BranchCommStr1 & " " & _
                             " and b.trndate >= '" & GetDateStringForSQL(varStDate) & "' order by b.trndate) where rownum < 2),a.openingbalance) as opbal, " & _
                         " (select sum(Amount) from " & tempTblName & " where acno=a.acno " & _
                         BranchCommStr & " " & _
                         " and (type<26 or type is null) and authorised=1 and NVL(status,0)=0 and crdr<4 " & _
                         " and trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "') as Receive, " & _
                         " (select sum(Amount) from " & tempTblName & " where acno=a.acno " & _
                         BranchCommStr & " " & _
                         " and (type<26 or type is null) and authorised=1 and NVL(status,0)=0 and crdr>3 " & _
                         " and trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "') as Payment, " & _
                         " (select * from (select b.closingbalance from balances b, accounts a1 where b.acno=a1.acno and NVL(a1.status,0) <>9 " & _
                         " and a1.actype in (1,2) " & BranchCommStr1 & " " & _
                            " and b.trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & _
                            "' order by trndate desc) where rownum < 2) as closebal , b.offsitebalance " & _
                         "from AccountType ac, Accounts a Left outer Join " & IIf(pBranchCode <> 9999, "Branchglpl", TableName) & " b on  a.acno = b.acno " & _
                         "and b.BranchCode = " & pBranchCode & _
                         IIf(pBranchCode <> 9999, " left outer join glpl g on b.acno = g.acno ", "") & _
                         " where a.AcType = ac.code  and UPPER(a.currencycode)=UPPER(ac.currencycode) and NVL(a.status,0) <>9  " & _
                         BranchCommStr1 & tempStr

                If pCurrencyCode <> "" Then sqlStr += " and ac.CurrencyCode='" & pCurrencyCode.Replace("'", "''") & "' "

                ' Same redirection as on SQL Server: the staging table name is replaced by
                ' Dailytransactions in the copy used when nothing was staged.
                r_SQL = sqlStr.Replace(tempTblName, "Dailytransactions")
                If varStDate < varWorkingDate Then GoTo EndSQL
                If intAcType <> 4 Then
                    sqlStr = r_SQL
                End If
                ''''''''''''''''''''''''''''''''''
            ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then

                If varStDate < varWorkingDate Then
                    sqlStr = "select distinct " & intBankId & " as BankCode, ac.code as AcType, ac.AccountName, ac.alphacode, ac.currencycode,a.acno,a.Name,  " & _
                             "opbal=(select top 1 openingbalance from balances where acno=a.acno " & _
                              " and trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "' order by trndate asc), " & _
                             " Receive=(select sum(Amount) from monthlytrnview where acno=a.acno " & _
                             " and (type<26 or type is null) and authorised=1 and IsNull(status,0)=0" & _
                             " and crdr<4  and trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "'), " & _
                             " Payment=(select sum(Amount) from monthlytrnview where acno=a.acno " & _
                             " and (type<26 or type is null) and authorised=1 and IsNull(status,0)=0" & _
                             " and crdr>3  and trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "'), " & _
                             " closebal=(select top 1 closingbalance from balances where acno=a.acno " & _
                              " and trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "' order by trndate desc) " & _
                             " from Accounts a, AccountType ac where a.AcType = ac.code " & _
                             " and a.currencycode=ac.currencycode and IsNull(a.status,0) <>9 " & tempStr
                End If
                If varStDate < varWorkingDate And varEnDate = varWorkingDate Then
                    sqlStr &= " union all "
                End If
                If varEnDate = varWorkingDate Then
                    sqlStr &= "select distinct " & intBankId & " as BankCode, ac.code as AcType, ac.AccountName, ac.alphacode, ac.currencycode,a.acno,a.Name,  " & _
                             "opbal=(select top 1 openingbalance from balances where acno=a.acno " & _
                              " and trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "' order by trndate asc), " & _
                             " Receive=(select sum(Amount) from dailytransactions where acno=a.acno " & _
                             " and (type<26 or type is null) and authorised=1 and IsNull(status,0)=0" & _
                             " and crdr<4  and trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "'), " & _
                             " Payment=(select sum(Amount) from dailytransactions where acno=a.acno " & _
                             " and (type<26 or type is null) and authorised=1 and IsNull(status,0)=0" & _
                             " and crdr>3  and trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "'), " & _
                             " closebal=(select top 1 closingbalance from balances where acno=a.acno " & _
                              " and trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "' order by trndate desc) " & _
                             " from Accounts a, AccountType ac where a.AcType = ac.code and a.currencycode=ac.currencycode " & _
                             " and IsNull(a.status,0) <>9 " & tempStr
                End If
            End If

' Both dialect branches meet here with sqlStr holding either the staged-table query or its
' Dailytransactions copy.
EndSQL:
            rsTrn = OpenDataTable(sqlStr, TableName)

            ' An empty result sets blndata False and returns Nothing before any report work; the
            ' Finally block still drops the Oracle table and closes the connection.
            If Not IsNothing(rsTrn) Then
                If rsTrn.Rows.Count <= 0 Then
                    blndata = False
                    RecPaymemtRep = Nothing
                    Exit Function
                End If
            End If


            ' Only the literal "ALL" skips conversion; the default empty pConsoleCurrency also
            ' enters this block. Scaling to thousands or millions happens only here, so "ALL" also
            ' leaves amounts unscaled.
            If pConsoleCurrency <> "ALL" Then
                If pCurrencyCode = "" Then
                    BranchCommDetails = " for All Currency"
                Else
                    BranchCommDetails = " for Currency " & pCurrencyCode
                End If
                BranchCommDetails &= " Converted to " & pConsoleCurrency

                ' A period ending on the working date uses current rates from Currency; earlier
                ' periods use the latest CurrencyHistory snapshot on or before the end date and
                ' fall back to current rates when history has none.
                If varEnDate = varWorkingDate Then
                    rsCurrency = OpenDataTable("Select Code,NotRate from Currency")
                Else
                    rsCurrency = OpenDataTable("Select Code,NotRate from CurrencyHistory where applcableratedate=(Select MAX(applcableratedate) " & _
                        "from CurrencyHistory where applcableratedate<='" & GetDateStringForSQL(varEnDate) & "')")
                    If rsCurrency.Rows.Count = 0 Then
                        rsCurrency = OpenDataTable("Select Code,NotRate from Currency")
                    End If
                End If
                ' A missing or zero console-currency rate leaves the divisor at 1, which also
                ' keeps the division below from dividing by zero.
                BaseratesRow = rsCurrency.Select("Code='" & pConsoleCurrency & "' ")
                If BaseratesRow.Length > 0 AndAlso CDbl(BaseratesRow(0)("NotRate").ToString) <> 0 Then
                    dblMultpfact = BaseratesRow(0)("NotRate")
                Else
                    dblMultpfact = 1
                End If
                ' pFiguresIn 1 divides by 1,000 and 2 by 1,000,000; any other value keeps full
                ' amounts and adds no title suffix.
                lngFigureRatio = 1
                If pFiguresIn = 1 Then
                    lngFigureRatio = 1000
                    BranchCommDetails &= " (Amount in Thousands)"
                ElseIf pFiguresIn = 2 Then
                    lngFigureRatio = 1000000
                    BranchCommDetails &= " (Amount in Millions)"
                End If

                ' A foreign-currency amount is multiplied by its own currency's rate and divided
                ' by the console rate. Example: opbal 100 in a currency with rate 80 and console
                ' rate 2 gives 100 × 80 / 2 = 4000, then 4 with pFiguresIn 1. Rows whose currency
                ' has no rate keep their amount but are still scaled.
                For Each mRow As DataRow In rsTrn.Rows
                    If mRow("CurrencyCode").ToString <> pConsoleCurrency Then
                        neRow = rsCurrency.Select("Code='" & mRow("CurrencyCode") & "' ")
                        If neRow.Length > 0 Then
                            mRow("opbal") = Val(mRow("opbal").ToString) * Val(neRow(0)("NotRate").ToString) / dblMultpfact
                            mRow("Receive") = Val(mRow("Receive").ToString) * Val(neRow(0)("NotRate").ToString) / dblMultpfact
                            mRow("Payment") = Val(mRow("Payment").ToString) * Val(neRow(0)("NotRate").ToString) / dblMultpfact
                            mRow("closebal") = Val(mRow("closebal").ToString) * Val(neRow(0)("NotRate").ToString) / dblMultpfact
                        End If
                    End If
                    ' Val of a null column's text is 0, so null receipts, payments or balances
                    ' become 0 here.
                    mRow("opbal") = Val(mRow("opbal").ToString) / lngFigureRatio
                    mRow("Receive") = Val(mRow("Receive").ToString) / lngFigureRatio
                    mRow("Payment") = Val(mRow("Payment").ToString) / lngFigureRatio
                    mRow("closebal") = Val(mRow("closebal").ToString) / lngFigureRatio
                Next
            End If
            ' The four group columns are always added so the report's field set is constant; they
            ' are filled only for types 1 to 3.
            rsTrn.Columns.Add(New DataColumn("GrpCode", GetType(Integer)))
            rsTrn.Columns.Add(New DataColumn("GrpDescr", GetType(String)))
            rsTrn.Columns.Add(New DataColumn("SubGrpCode", GetType(Integer)))
            rsTrn.Columns.Add(New DataColumn("SubGrpDescr", GetType(String)))
            If (intAcType = 1 Or intAcType = 2 Or intAcType = 3) Then
                rsBS = OpenDataTable("Select Auto,GroupId,SubGroupCode,Descr,IndexId from BalanceSheetSubGroupMst")
                rsBR = OpenDataTable("Select Code,Descr,IndexId from BalanceSheetGroupMst")
                If rsBS.Rows.Count > 0 And rsBR.Rows.Count > 0 Then
                    For Each mRow As DataRow In rsTrn.Rows
                        ' SubGroupAuto points to a balance-sheet sub-group row whose GroupId
                        ' points to the group row; no matching sub-group leaves all four columns
                        ' null, and a missing group leaves only the group pair null.
                        mrowBS = rsBS.Select("Auto=" & Val(mRow("SubGroupAuto").ToString) & "")
                        If mrowBS.Length > 0 Then
                            mRow("SubGrpCode") = mrowBS(0)("SubGroupCode")
                            mRow("SubGrpDescr") = mrowBS(0)("Descr")
                            mrowBR = rsBR.Select("Code=" & Val(mrowBS(0)("GroupId").ToString) & "")
                            If mrowBR.Length > 0 Then
                                mRow("GrpCode") = mrowBR(0)("Code")
                                mRow("GrpDescr") = mrowBR(0)("Descr")
                            End If
                        End If
                    Next mRow
                End If
            End If
            Dim lngReportId As Integer
            ' mCrDrBal chooses the template variant that carries credit and debit balances.
            lngReportId = IIf(mCrDrBal, ReportId.MultiCurrencyReceiptPaymentBaseTypeWise_witCrDrBal, ReportId.MultiCurrencyReceiptPaymentBaseTypeWise)
            ' When balance-sheet types were requested a fixed report id replaces the enum choice;
            ' the DetSumm formula and group-wise title below are applied only for that id.
            If pGLPLType <> "" Then
                lngReportId = 13743
            End If

            ' If the template cannot be loaded the method returns Nothing with blndata False,
            ' after the Finally cleanup.
            If rpt.GetReport(lngReportId, RptFileTypeEnum.crystal) Then
                With rpt.m_Report
                    Dim rptDef As CrystalDecisions.CrystalReports.Engine.ReportDefinition = .ReportDefinition
                    .Database.Tables(0).SetDataSource(rsTrn)

                    ' Header text objects are looked up by name in the first section of
                    ' PageHeaderArea1; a template lacking any of them makes this throw, and the
                    ' exception is wrapped like any other.
                    Dim lblBankName As CrystalDecisions.CrystalReports.Engine.TextObject = CType(rptDef.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject)
                    lblBankName.Text = pblBankName & "," & pblBranchName & "," & pblCityName

                    Dim usr As CrystalDecisions.CrystalReports.Engine.TextObject = CType(rptDef.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject)
                    usr.Text = "User Id : " & userid & "/" & terminalid

                    ' The title depends on the type; for the group-wise report id it is
                    ' overwritten again below.
                    If intAcType = 4 Then
                        Dim lblType As CrystalDecisions.CrystalReports.Engine.TextObject = CType(rptDef.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject)
                        lblType.Text = " Product wise Receipt Payment Report" & BranchCommDetails & " from Date : " & Format(varStDate, "dd/MM/yyyy") & " To " & Format(varEnDate, "dd/MM/yyyy")
                    Else
                        Dim lblType As CrystalDecisions.CrystalReports.Engine.TextObject = CType(rptDef.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject)
                        lblType.Text = " Receipt Payment Report" & BranchCommDetails & " from Date : " & Format(varStDate, "dd/MM/yyyy") & " To " & Format(varEnDate, "dd/MM/yyyy")
                    End If

                    ' The template's formulas receive the numeric options as text, so zero-balance
                    ' and turnover display are decided inside the report.
                    .DataDefinition.FormulaFields.Item("ShowZeroBal").Text = pZeroBal
                    .DataDefinition.FormulaFields.Item("WithTurnOver").Text = crt
                    If lngReportId = 13743 Then
                        .DataDefinition.FormulaFields.Item("DetSumm").Text = pDetSummary
                        Dim lblType As CrystalDecisions.CrystalReports.Engine.TextObject = CType(rptDef.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject)
                        lblType.Text = "Group Wise Receipt Payment Report" & BranchCommDetails & " from Date : " & Format(varStDate, "dd/MM/yyyy") & " To " & Format(varEnDate, "dd/MM/yyyy")
                    End If

                End With
            Else
                blndata = False
                Return Nothing
            End If
            blndata = True
            RecPaymemtRep = rpt.m_Report

        Catch exp As Exception
            Throw LANVOVEXError(exp, "RecPaymemtRep", gModuleName)
        Finally
            ' The helper tables are cleared and disposed on every exit; rsTrn is left alone
            ' because it was handed to the returned report as its data source.
            If Not rsCurrency Is Nothing Then
                rsCurrency.Rows.Clear()
                rsCurrency.Clear()
                rsCurrency.Dispose()
            End If

            If Not rsBS Is Nothing Then
                rsBS.Rows.Clear()
                rsBS.Clear()
                rsBS.Dispose()
                rsBS = Nothing
            End If
            If Not rsBR Is Nothing Then
                rsBR.Rows.Clear()
                rsBR.Clear()
                rsBR.Dispose()
                rsBR = Nothing
            End If
            mrowBR = Nothing
            mrowBS = Nothing

            ' tempTblName is set only on the Oracle path, so only that ordinary table is ever
            ' dropped here.
            If tempTblName <> "" Then DropTableExist(tempTblName, True)

            cnClose()
        End Try
    End Function

    ''' <summary>
    ''' Builds the base-type receipt-payment report. Filters on base type, account range, a "low and
    ''' high" base-type text and branch are shared by the staging statements and the summary select.
    ''' Transactions are staged in a timestamp-named table and summed per account by crdr, and
    ''' opening and closing balances come from chains of fallbacks. Rows then get the same currency
    ''' conversion, scaling and grouping as RecPaymemtRep before binding; blndata is False and
    ''' Nothing is returned when no rows match or the template is missing.
    ''' </summary>
    Public Function RecPaymentBaseType(ByRef blndata As Boolean, _
                                       ByVal varStDate As Date, ByVal varEnDate As Date, ByVal varWorkingDate As Date, _
                                       ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, _
                                       ByVal userid As String, ByVal terminalid As Integer, ByVal pBranchCode As Integer, _
                                       Optional ByVal pZeroBal As Integer = 0, Optional ByVal crt As Short = 0, _
                                       Optional ByVal mCrDrBal As Boolean = False, Optional ByVal pBaseType As Int16 = 0, _
                                       Optional ByVal pFromAcNo As Long = 0, Optional ByVal pToAcNo As Long = 0, _
                                       Optional ByVal pCurrencyCode As String = "", Optional ByVal pConsoleCurrency As String = "", _
                                       Optional ByVal pFiguresIn As Integer = 0, Optional ByVal productWise As String = "") _
                                       As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sqlStr As New Text.StringBuilder
        Dim tempStr As New Text.StringBuilder
        Dim tempTblName As New Text.StringBuilder
        Dim intBankId As Long = 0
        Dim ReportTitle As New Text.StringBuilder
        Dim rsTrn As Data.DataTable
        Dim rsCurrency As Data.DataTable
        Dim rsBR As Data.DataTable
        Dim rsBS As Data.DataTable
        Dim BaseratesRow() As Data.DataRow
        Dim mrowBS() As Data.DataRow
        Dim mrowBR() As Data.DataRow
        Dim rpt As clsCallReport
        Dim dblMultpfact As Decimal
        Dim neRow() As Data.DataRow
        Dim lngFigureRatio As Long
        Dim BranchCommDetails As String

        BranchCommDetails = String.Empty
        Try
            ' Same normalisation as RecPaymemtRep: Nothing becomes empty, and "ALL" means no
            ' currency filter.
            pCurrencyCode = (pCurrencyCode & "").Trim.ToUpper
            'chk currency code
            If pCurrencyCode = "ALL" Then
                pCurrencyCode = ""
            End If

            intBankId = getBankNature()

            ' Every condition uses alias a for Accounts, and the staging statements and the
            ' summary select all join Accounts as a, so one builder serves all three.
            If pBaseType <> 0 Then
                tempStr.Append(" and a.BaseType=" & pBaseType)
            End If
            ' Both bounds must be positive; a range with one bound at zero is ignored.
            If pFromAcNo > 0 And pToAcNo > 0 Then
                tempStr.Append(" and a.acno between " & pFromAcNo & " and " & pToAcNo)
            End If
            If productWise.Trim.Length > 0 Then
                ' productWise is "low and high" with any spacing and letter case of "and".
                ' Example: "3 AND 7" splits into "3" and "7" and yields " and a.BaseType between 3
                ' and 7"; text without exactly one "and" throws ArgumentException, and a
                ' non-numeric bound throws FormatException from ToNumericList.
                Dim mRange() As String = System.Text.RegularExpressions.Regex.Split(productWise.Trim, "\s+and\s+", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If mRange.Length <> 2 Then
                    Throw New ArgumentException("Invalid base type range.", "productWise")
                End If
                tempStr.Append(" and a.BaseType between " & ToNumericList(mRange(0)) & " and " & ToNumericList(mRange(1)))
            End If

            ' Zero, negative values and 9999 all leave the branch unrestricted.
            If pBranchCode > 0 Then
                If pBranchCode <> 9999 Then
                    tempStr.Append(" and a.branchcode = " & pBranchCode)
                End If
            End If

            If DBType = DataBaseTypeEnum.sqlserver Then
                ' The # prefix makes a session temporary table; the name adds the timestamp with
                ' hundredths, a random number below 1000 and the terminal id.
                tempTblName.Append("#tmp" & Now.ToString("ddMMyyhhmmssff") & Int(Rnd() * 1000) & terminalid)
                ' Before the working date, monthly transactions for the period are copied with
                ' SELECT INTO, which also creates the table; otherwise the always-false condition
                ' creates it empty with Dailytransactions' columns.
                If varStDate < varWorkingDate Then
                    sqlStr.Append("select m.amount,m.acno,m.branchcode,m.type,m.authorised,m.status,m.crdr,m.trndate into " & tempTblName.ToString & " from monthlytransactions m, Accounts a ")
                    sqlStr.Append(" where m.acno=a.acno and m.trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "' ")
                    sqlStr.Append(" and m.authorised=1 and IsNull(m.status,0)=0 and (m.type<26 or m.type is null) ")
                    sqlStr.Append(tempStr)
                    ExecuteQuery(sqlStr.ToString)
                Else
                    sqlStr.Append("select amount,acno,branchcode,type,authorised,status,crdr,trndate into " & tempTblName.ToString & " from Dailytransactions   where 1=2 ")
                    ExecuteQuery(sqlStr.ToString)
                End If
                ' Setting Length to 0 empties the builder so it can hold the next statement.
                sqlStr.Length = 0
                ' The daily insert runs whether or not history was staged, with the same filters.
                sqlStr.Append("Insert into " & tempTblName.ToString & " select m.amount,m.acno,m.branchcode,m.type,m.authorised,m.status,m.crdr,m.trndate from Dailytransactions m, Accounts a ")
                sqlStr.Append(" where m.acno=a.acno and m.trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "' ")
                sqlStr.Append(" and m.authorised=1 and IsNull(m.status,0)=0 and (m.type<26 or m.type is null) ")
                sqlStr.Append(tempStr)
                ExecuteQuery(sqlStr.ToString)
                ' The index on (acno, crdr) including amount matches the per-account sums below,
                ' which filter on acno and crdr and add amount.
                ExecuteQuery("Create index ix_" & tempTblName.ToString.Replace("#", "") & " on " & tempTblName.ToString & " (acno,crdr) include(amount)")
                sqlStr.Length = 0
                sqlStr.Append("select " & intBankId & " as BankCode, ac.code as AcType, ac.AccountName, ac.alphacode, ac.currencycode,a.acno,a.Name, ")
                ' opbal is the first balances row on or after the start for the account's own
                ' branch, then the Accounts opening balance, then 0.
                sqlStr.Append(" opbal=isnull((select isnull((select top 1 openingbalance from balances where acno=a.acno and branchcode=a.branchcode and trndate>='" & GetDateStringForSQL(varStDate) & "' order by trndate), (select openingbalance from accounts where acno=a.acno))),0),    ")
                ' Receive and Payment default to 0 for accounts without staged rows, unlike
                ' RecPaymemtRep where they stay null until conversion.
                sqlStr.Append(" Receive=isnull((select sum(Amount) from " & tempTblName.ToString & " where acno=a.acno and crdr<4),0), ")
                sqlStr.Append(" Payment=isnull((select sum(Amount) from " & tempTblName.ToString & " where acno=a.acno and crdr>3),0), ")
                ' closebal tries the balances row dated exactly on the end date for the account's
                ' branch, then the opening balance of the first later balances row, then
                ' accountmaster.clearbalance, then 0. Example: no row on the end date but one two
                ' days later with opening 500 gives 500.
                sqlStr.Append(" closebal=isnull((select isnull((select closingbalance from balances where acno=a.acno and branchcode=a.branchcode and trndate='" & GetDateStringForSQL(varEnDate) & "'), isnull((select top 1 openingbalance from balances where acno=a.acno and trndate>'" & GetDateStringForSQL(varEnDate) & "' order by trndate),(select clearbalance from accountmaster where acno=a.acno)))),0), ")
                ' offsitebalance and balancesheettype are constant 0 here; accounts with
                ' subtypeind 2 or status 9 are left out.
                sqlStr.Append(" 0 as offsitebalance,0 balancesheettype from AccountType ac, Accounts a where a.AcType = ac.code and isnull(subtypeind,0) <> 2 and a.currencycode=ac.currencycode and IsNull(a.status,0) <>9 ")
                sqlStr.Append(tempStr)
                ' Only positive account numbers are reported on SQL Server; the Oracle select has
                ' no such condition.
                sqlStr.Append(" and a.acno > 0 ")
            ElseIf DBType = DataBaseTypeEnum.oracle Then

                ' Oracle uses an ordinary table with the same naming scheme, dropped in Finally.
                tempTblName.Append("tmpRP" & Now.ToString("ddMMyyhhmmssff") & Int(Rnd() * 1000) & terminalid)
                If varStDate < varWorkingDate Then
                    sqlStr.Append("Create table ")
                    sqlStr.Append(tempTblName.ToString)
                    sqlStr.Append(" As select m.amount,m.acno,m.branchcode,m.type,m.authorised,m.status,m.crdr,m.trndate from monthlytransactions m, Accounts a ")
                    sqlStr.Append(" where m.acno=a.acno and m.trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "' ")
                    sqlStr.Append(" and m.authorised=1 and NVL(m.status,0)=0 and (m.type<26 or m.type is null) ")
                    sqlStr.Append(tempStr)
                    ExecuteQuery(sqlStr.ToString, True)
                Else
                    sqlStr.Append("Create table ")
                    sqlStr.Append(tempTblName.ToString)
                    sqlStr.Append(" As select amount,acno,branchcode,type,authorised,status,crdr,trndate from Dailytransactions   where 1=2 ")
                    ExecuteQuery(sqlStr.ToString)
                End If
                sqlStr.Length = 0
                sqlStr.Append("Insert into ")
                sqlStr.Append(tempTblName.ToString)
                sqlStr.Append(" select m.amount,m.acno,m.branchcode,m.type,m.authorised,m.status,m.crdr,m.trndate from Dailytransactions m, Accounts a ")
                sqlStr.Append(" where m.acno=a.acno and m.trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "' ")
                sqlStr.Append(" and m.authorised=1 and NVL(m.status,0)=0 and (m.type<26 or m.type is null) ")
                sqlStr.Append(tempStr)
                ExecuteQuery(sqlStr.ToString, True)
                sqlStr.Length = 0
                ' Four CTEs over balances feed the fallbacks: inline1 closing balances before the
                ' start, newest first; inline2 opening balances from the start, oldest first;
                ' inline3 closing balances up to the end; inline4 opening balances after the end.
                sqlStr.Append("with inline1 as (select acno,closingbalance from balances where trndate<'" & GetDateStringForSQL(varStDate) & "' order by trndate desc),")
                sqlStr.Append("inline2 as (select acno,openingbalance from balances where trndate>='" & GetDateStringForSQL(varStDate) & "' order by trndate),")
                sqlStr.Append("inline3 as (select acno,closingbalance from balances where trndate<='" & GetDateStringForSQL(varEnDate) & "' order by trndate desc),")
                sqlStr.Append("inline4 as (select acno,openingbalance from balances where trndate>'" & GetDateStringForSQL(varEnDate) & "' order by trndate)")
                sqlStr.Append("select " & intBankId & " as BankCode, ac.code as AcType, ac.AccountName, ac.alphacode, ac.currencycode,a.acno,a.Name, ")
                ' opbal prefers the last closing balance before the start, then the first opening
                ' balance from the start, then the Accounts opening balance, then 0; unlike the
                ' SQL Server path it ignores branch and has the extra closing-before-start step.
                sqlStr.Append(" nvl((nvl((select closingbalance from inline1 where inline1.acno=a.acno and rownum<2), nvl((select openingbalance from inline2 where inline2.acno=a.acno and rownum<2),(select openingbalance from accounts where acno=a.acno)))),0) as opbal, ")
                sqlStr.Append(" nvl((select sum(Amount) from ")
                sqlStr.Append(tempTblName.ToString)
                sqlStr.Append(" where acno=a.acno and crdr<4),0) as Receive, ")
                sqlStr.Append(" nvl((select sum(Amount) from ")
                sqlStr.Append(tempTblName.ToString)
                sqlStr.Append(" where acno=a.acno and crdr>3),0) as Payment, ")
                ' closebal is the closing balance on or before the end, then the opening balance
                ' after it, then accountmaster.clearbalance, then 0.
                sqlStr.Append(" nvl((nvl((select closingbalance from inline3 where inline3.acno=a.acno and rownum<2), nvl((select openingbalance from inline4 where inline4.acno=a.acno and rownum<2),(select clearbalance from accountmaster where acno=a.acno)))),0) as closebal, ")
                sqlStr.Append(" 0 as offsitebalance,0 balancesheettype from AccountType ac, Accounts a where a.AcType = ac.code and nvl(subtypeind,0) <> 2 and UPPER(a.currencycode)=UPPER(ac.currencycode) and NVL(a.status,0) <>9  ")
                sqlStr.Append(tempStr)
            End If

            ' Both dialect selects end in WHERE conditions, so the currency condition can be
            ' appended to either; quotes are doubled.
            If pCurrencyCode <> "" Then sqlStr.Append(" and ac.CurrencyCode='" & pCurrencyCode.Replace("'", "''") & "' ")

            rsTrn = OpenDataTable(sqlStr.ToString, TableName)

            ' Empty result: blndata False and Nothing returned, while Finally still drops the
            ' table and closes the connection.
            If Not IsNothing(rsTrn) Then
                If rsTrn.Rows.Count <= 0 Then
                    blndata = False
                    RecPaymentBaseType = Nothing
                    Exit Function
                End If
            End If

            ReportTitle.Append("Receipt Payment Report")

            ' Same rule as RecPaymemtRep: only "ALL" skips conversion and scaling, the default
            ' empty string does not.
            If pConsoleCurrency <> "ALL" Then
                If pCurrencyCode = "" Then
                    BranchCommDetails = " for All Currency"
                Else
                    BranchCommDetails = " for Currency " & pCurrencyCode
                End If
                BranchCommDetails &= " Converted to " & pConsoleCurrency

                If varEnDate = varWorkingDate Then
                    rsCurrency = OpenDataTable("Select Code,NotRate from Currency")
                Else
                    rsCurrency = OpenDataTable("Select Code,NotRate from CurrencyHistory where applcableratedate=(Select MAX(applcableratedate) " & _
                        "from CurrencyHistory where applcableratedate<='" & GetDateStringForSQL(varEnDate) & "')")
                    If rsCurrency.Rows.Count = 0 Then
                        rsCurrency = OpenDataTable("Select Code,NotRate from Currency")
                    End If
                End If
                ' A missing or zero console rate leaves the divisor at 1.
                BaseratesRow = rsCurrency.Select("Code='" & pConsoleCurrency & "' ")
                If BaseratesRow.Length > 0 AndAlso CDbl(BaseratesRow(0)("NotRate").ToString) <> 0 Then
                    dblMultpfact = BaseratesRow(0)("NotRate")
                Else
                    dblMultpfact = 1
                End If
                lngFigureRatio = 1
                If pFiguresIn = 1 Then
                    lngFigureRatio = 1000
                    BranchCommDetails &= " (Amount in Thousands)"
                ElseIf pFiguresIn = 2 Then
                    lngFigureRatio = 1000000
                    BranchCommDetails &= " (Amount in Millions)"
                End If

                ' Per row: amount × own rate ÷ console rate when the currencies differ, then ÷ the
                ' figure ratio. Example: Receive 250 at rate 4 with console rate 1 and millions
                ' gives 1000 ÷ 1,000,000 = 0.001.
                For Each mRow As DataRow In rsTrn.Rows
                    If mRow("CurrencyCode").ToString <> pConsoleCurrency Then
                        neRow = rsCurrency.Select("Code='" & mRow("CurrencyCode") & "' ")
                        If neRow.Length > 0 Then
                            mRow("opbal") = Val(mRow("opbal").ToString) * Val(neRow(0)("NotRate").ToString) / dblMultpfact
                            mRow("Receive") = Val(mRow("Receive").ToString) * Val(neRow(0)("NotRate").ToString) / dblMultpfact
                            mRow("Payment") = Val(mRow("Payment").ToString) * Val(neRow(0)("NotRate").ToString) / dblMultpfact
                            mRow("closebal") = Val(mRow("closebal").ToString) * Val(neRow(0)("NotRate").ToString) / dblMultpfact
                        End If
                    End If
                    mRow("opbal") = Val(mRow("opbal").ToString) / lngFigureRatio
                    mRow("Receive") = Val(mRow("Receive").ToString) / lngFigureRatio
                    mRow("Payment") = Val(mRow("Payment").ToString) / lngFigureRatio
                    mRow("closebal") = Val(mRow("closebal").ToString) / lngFigureRatio
                Next
            End If
            ' The group columns are always present but only filled for base type 1.
            rsTrn.Columns.Add(New DataColumn("GrpCode", GetType(Integer)))
            rsTrn.Columns.Add(New DataColumn("GrpDescr", GetType(String)))
            rsTrn.Columns.Add(New DataColumn("SubGrpCode", GetType(Integer)))
            rsTrn.Columns.Add(New DataColumn("SubGrpDescr", GetType(String)))
            ' Only base type 1 looks up groups, through the same sub-group to group chain as
            ' RecPaymemtRep.
            If pBaseType = 1 Then
                rsBS = OpenDataTable("Select Auto,GroupId,SubGroupCode,Descr,IndexId from BalanceSheetSubGroupMst")
                rsBR = OpenDataTable("Select Code,Descr,IndexId from BalanceSheetGroupMst")
                If rsBS.Rows.Count > 0 And rsBR.Rows.Count > 0 Then
                    For Each mRow As DataRow In rsTrn.Rows
                        mrowBS = rsBS.Select("Auto=" & Val(mRow("SubGroupAuto").ToString) & "")
                        If mrowBS.Length > 0 Then
                            mRow("SubGrpCode") = mrowBS(0)("SubGroupCode")
                            mRow("SubGrpDescr") = mrowBS(0)("Descr")
                            mrowBR = rsBR.Select("Code=" & Val(mrowBS(0)("GroupId").ToString) & "")
                            If mrowBR.Length > 0 Then
                                mRow("GrpCode") = mrowBR(0)("Code")
                                mRow("GrpDescr") = mrowBR(0)("Descr")
                            End If
                        End If
                    Next mRow
                End If
            End If

            ReportTitle.Append(BranchCommDetails)
            ReportTitle.Append(", BaseType ")
            ' Base types 2 through 6 add a name; 1, 0 and other values leave the title ending at
            ' "BaseType".
            Select Case pBaseType
                Case 3
                    ReportTitle.Append(" Current")
                Case 2
                    ReportTitle.Append(" Saving")
                Case 4
                    ReportTitle.Append(" Advance")
                Case 5
                    ReportTitle.Append(" Loan")
                Case 6
                    ReportTitle.Append(" Term Deposit")
            End Select

            ' The account range is shown only under the same both-positive rule used for the
            ' filter.
            If pFromAcNo > 0 And pToAcNo > 0 Then
                ReportTitle.Append(", AcNo Between " & pFromAcNo & " and " & pToAcNo)
            End If
            ReportTitle.Append(", Date Between " & Format(varStDate, "dd/MM/yyyy") & " To " & Format(varEnDate, "dd/MM/yyyy"))

            rpt = New clsCallReport
            ' Unlike RecPaymemtRep there is no group-wise override; mCrDrBal alone chooses between
            ' the two templates.
            If rpt.GetReport(IIf(mCrDrBal, ReportId.MultiCurrencyReceiptPaymentBaseTypeWise_witCrDrBal, ReportId.MultiCurrencyReceiptPaymentBaseTypeWise), RptFileTypeEnum.crystal) Then
                With rpt.m_Report
                    Dim rptDef As CrystalDecisions.CrystalReports.Engine.ReportDefinition = .ReportDefinition
                    .Database.Tables(0).SetDataSource(rsTrn)

                    Dim lblBankName As CrystalDecisions.CrystalReports.Engine.TextObject = CType(rptDef.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject)
                    lblBankName.Text = pblBankName & "," & pblBranchName & "," & pblCityName

                    Dim usr As CrystalDecisions.CrystalReports.Engine.TextObject = CType(rptDef.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject)
                    usr.Text = "User Id : " & userid & "/" & terminalid

                    Dim lblType As CrystalDecisions.CrystalReports.Engine.TextObject = CType(rptDef.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject)
                    lblType.Text = ReportTitle.ToString

                    .DataDefinition.FormulaFields.Item("ShowZeroBal").Text = pZeroBal
                    .DataDefinition.FormulaFields.Item("WithTurnOver").Text = crt

                End With
            Else
                blndata = False
                Return Nothing
            End If
            blndata = True
            RecPaymentBaseType = rpt.m_Report

        Catch exp As Exception
            Throw LANVOVEXError(exp, "RecPaymentBaseType", gModuleName)
        Finally
            ' Cleanup runs on every exit, including the early empty-result return.
            If Not rsCurrency Is Nothing Then
                rsCurrency.Rows.Clear()
                rsCurrency.Clear()
                rsCurrency.Dispose()
            End If

            If Not rsBS Is Nothing Then
                rsBS.Rows.Clear()
                rsBS.Clear()
                rsBS.Dispose()
                rsBS = Nothing
            End If
            If Not rsBR Is Nothing Then
                rsBR.Rows.Clear()
                rsBR.Clear()
                rsBR.Dispose()
                rsBR = Nothing
            End If
            mrowBR = Nothing
            mrowBS = Nothing

            ' Both dialects named a table here, so it is dropped for either; the builders are then
            ' emptied and released.
            If tempTblName.ToString.Trim <> "" Then DropTableExist(tempTblName.ToString.Trim, True)
            cnClose()
            rpt = Nothing
            rsTrn = Nothing
            sqlStr.Length = 0
            sqlStr = Nothing
            tempStr.Length = 0
            tempStr = Nothing
            tempTblName.Length = 0
            tempTblName = Nothing
            ReportTitle.Length = 0
            ReportTitle = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reports accounts mapped to group name MONITORY in AccountGroupMapping, compared upper-cased.
    ''' On SQL Server transactions go to #tmp, one row per account goes to #tmp2, and a chain of
    ''' UPDATEs fills opening balance, receipts and payments split by crdr, and closing balance.
    ''' Oracle computes the same columns except the cash, clearing and transfer splits in one
    ''' select. The rows feed the main report and, when present, its subreport.
    ''' </summary>
    Public Function MonitoryGroupWiseReport(ByRef blndata As Boolean, _
                                       ByVal varStDate As Date, ByVal varEnDate As Date, ByVal varWorkingDate As Date, _
                                       ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, _
                                       ByVal userid As String, ByVal terminalid As Integer, ByVal pBranchCode As Integer, _
                                       Optional ByVal pZeroBal As Integer = 0, Optional ByVal crt As Short = 0, _
                                       Optional ByVal cash As Int16 = 0, Optional ByVal clearing As Int16 = 0, _
                                       Optional ByVal transfer As Int16 = 0, Optional ByVal allTransactions As Int16 = 0) _
                                        As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim intBankId As Long
        Dim CondStr As String
        Dim sqlStr As String = ""
        Dim rpt As clsCallReport
        Dim BranchCommStr, BranchCommStr1 As String
        Dim tempTblName As String = ""
        Dim rsTrn As DataTable

        rpt = New clsCallReport
        BranchCommStr = ""
        BranchCommStr1 = ""
        intBankId = 0

        Try
            intBankId = getBankNature()

            ' A single branch filters transactions on that branch and takes offsite balance from
            ' GLPL; 9999 accepts any positive branch code and joins Branchglpl rows whose branch
            ' code is 9999.
            If pBranchCode <> 9999 Then
                BranchCommStr = " and BranchCode = " & pBranchCode & " "
                BranchCommStr1 = " left outer join glpl g on a.acno = g.acno "
            Else
                BranchCommStr = " and BranchCode > 0 "
                BranchCommStr1 = " left outer join Branchglpl g on a.acno = g.acno and g.branchcode=" & pBranchCode
            End If

            If DBType = DataBaseTypeEnum.sqlserver Then
                ' History is staged from MonthlyTrnView only when the start is before the working
                ' date; auto > 0 is required only for these monthly rows.
                If varStDate < varWorkingDate Then
                    sqlStr = "select amount,m.acno,branchcode,type,authorised,status,crdr,trndate into #tmp from MonthlyTrnView M " & _
                             " inner join (Select AcNo from AccountGroupMapping where Upper(GroupName)='MONITORY') A on M.acno = A.acno " & _
                             " where trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "' " & _
                             " and authorised=1 and (status=0 or status is null) and (type<26 or type is null) and auto>0 " & BranchCommStr

                    ' The crdr filter is built only when allTransactions is 0 and at least one of
                    ' cash, clearing or transfer is positive; otherwise every crdr value passes.
                    If allTransactions = 0 Then
                        If cash > 0 OrElse clearing > 0 OrElse transfer > 0 Then
                            CondStr = ""
                            ' 7, 8 and 9 expand to a pair of crdr values (1 and 4, 2 and 5, 3 and
                            ' 6); any other positive value is used as a single crdr. Example: cash
                            ' 7 and transfer 3 give " and ( crdr = 1 or crdr = 4 or crdr = 3 )".
                            If cash > 0 AndAlso cash <> 7 Then
                                CondStr &= " and ( crdr = " & cash
                            ElseIf cash = 7 Then
                                CondStr &= " and ( crdr = 1 or crdr = 4"
                            End If

                            ' Whichever option comes first opens the bracket with "and ("; later
                            ' ones join with "or".
                            If clearing > 0 AndAlso clearing <> 8 Then
                                If CondStr.Trim.Length > 0 Then
                                    CondStr &= " or crdr = " & clearing
                                Else
                                    CondStr &= " and ( crdr = " & clearing
                                End If
                            ElseIf clearing = 8 Then
                                If CondStr.Trim.Length > 0 Then
                                    CondStr &= " or crdr = 2 or crdr = 5"
                                Else
                                    CondStr &= " and ( crdr = 2 or crdr = 5"
                                End If
                            End If

                            If transfer > 0 AndAlso transfer <> 9 Then
                                If CondStr.Trim.Length > 0 Then
                                    CondStr &= " or crdr = " & transfer
                                Else
                                    CondStr &= " and (crdr = " & transfer
                                End If
                            ElseIf transfer = 9 Then
                                If CondStr.Trim.Length > 0 Then
                                    CondStr &= " or crdr = 3 or crdr = 6"
                                Else
                                    CondStr &= " and ( crdr = 3 or crdr = 6"
                                End If
                            End If

                            ' The bracket is always closed, and this code runs only when at least
                            ' one option was positive, so an opening bracket always exists.
                            CondStr &= " )"
                            sqlStr &= CondStr
                        End If
                    End If
                    ExecuteQuery(sqlStr)
                Else
                    ' For a start on the working date #tmp is created empty with
                    ' Dailytransactions' columns through the always-false condition.
                    sqlStr = "select amount,acno,branchcode,type,authorised,status,crdr,trndate into #tmp from Dailytransactions   where trndate='" & GetDateStringForSQL(varStDate) & "' and branchcode=0 and auto=0 and 1=2"
                    ExecuteQuery(sqlStr)
                End If

                ' Working-day rows for MONITORY accounts are added in every case, with the crdr
                ' filter rebuilt below by the same rules.
                sqlStr = "Insert into #tmp select amount,M.acno,branchcode,type,authorised,status,crdr,trndate from Dailytransactions M " & _
                             " inner join (Select AcNo from AccountGroupMapping where Upper(GroupName)='MONITORY') A on M.acno = A.acno " & _
                             " where trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & _
                             "'  and authorised=1 and IsNull(status,0)=0 and (type<26 or type is null) " & BranchCommStr

                If allTransactions = 0 Then
                    If cash > 0 OrElse clearing > 0 OrElse transfer > 0 Then
                        CondStr = ""
                        If cash > 0 AndAlso cash <> 7 Then
                            CondStr &= " and ( crdr = " & cash
                        ElseIf cash = 7 Then
                            CondStr &= " and ( crdr = 1 or crdr = 4"
                        End If

                        If clearing > 0 AndAlso clearing <> 8 Then
                            If CondStr.Trim.Length > 0 Then
                                CondStr &= " or crdr = " & clearing
                            Else
                                CondStr &= " and ( crdr = " & clearing
                            End If
                        ElseIf clearing = 8 Then
                            If CondStr.Trim.Length > 0 Then
                                CondStr &= " or crdr = 2 or crdr = 5"
                            Else
                                CondStr &= " and ( crdr = 2 or crdr = 5"
                            End If
                        End If

                        If transfer > 0 AndAlso transfer <> 9 Then
                            If CondStr.Trim.Length > 0 Then
                                CondStr &= " or crdr = " & transfer
                            Else
                                CondStr &= " and (crdr = " & transfer
                            End If
                        ElseIf transfer = 9 Then
                            If CondStr.Trim.Length > 0 Then
                                CondStr &= " or crdr = 3 or crdr = 6"
                            Else
                                CondStr &= " and ( crdr = 3 or crdr = 6"
                            End If
                        End If

                        CondStr &= " )"
                        sqlStr &= CondStr
                    End If
                End If

                ExecuteQuery(sqlStr)

                ' Six single-column indexes on #tmp serve the per-account updates; each name
                ' carries a timestamp suffix.
                sqlStr = "create nonclustered index ix_tmpAC" & Now.ToString("ddhhmmssff") & " on #tmp (acno)"
                ExecuteQuery(sqlStr)
                sqlStr = "create nonclustered index ix_tmpTP" & Now.ToString("ddhhmmssff") & " on #tmp (type)"
                ExecuteQuery(sqlStr)
                sqlStr = "create nonclustered index ix_tmpAU" & Now.ToString("ddhhmmssff") & " on #tmp (authorised)"
                ExecuteQuery(sqlStr)
                sqlStr = "create nonclustered index ix_tmpST" & Now.ToString("ddhhmmssff") & " on #tmp (status)"
                ExecuteQuery(sqlStr)
                sqlStr = "create nonclustered index ix_tmpCD" & Now.ToString("ddhhmmssff") & " on #tmp (crdr)"
                ExecuteQuery(sqlStr)
                sqlStr = "create nonclustered index ix_tmpDT" & Now.ToString("ddhhmmssff") & " on #tmp (trndate)"
                ExecuteQuery(sqlStr)

                ' #tmp2 holds one row per account with status not 9 that has staged transactions.
                ' opbal and closebal start null so each fallback update below fills only rows
                ' still null; the turnover columns start at 0.
                sqlStr = "select distinct a.acno,a.basetype, " & _
                         " cast(null as money) as opbal,cast(0 as money) as Receive,cast(0 as money) as Payment,cast(null as money) as closebal " & _
                         " ,cast(0 as money) as CashReceive,cast(0 as money) as ClearingReceive,cast(0 as money) as TransferReceive " & _
                         " ,cast(0 as money) as CashPayment,cast(0 as money) as ClearingPayment,cast(0 as money) as TransferPayment " & _
                         " into #tmp2 from Accounts a where IsNull(a.status,0) <>9 " & _
                         " and a.acno in (Select AcNo from #tmp)"
                ExecuteQuery(sqlStr)

                sqlStr = "create nonclustered index ix_tmp2AC" & Now.ToString("ddhhmmssff") & " on #tmp2 (acno)"
                ExecuteQuery(sqlStr)
                sqlStr = "create nonclustered index ix_tmp2BT" & Now.ToString("ddhhmmssff") & " on #tmp2 (basetype)"
                ExecuteQuery(sqlStr)

                ' Opening balance for GL accounts (basetype 1), in order: the opening balance on
                ' the first balances date on or after the start for pBranchCode, then the closing
                ' balance on the last date before it. Example: rows on day 5 (opening 100) and day
                ' 1 (closing 90) with a start on day 3 give 100, and the day 1 row is not used.
                sqlStr = "Update t2 set opbal=(select b.openingbalance from balances b where b.acno=t2.acno And b.BranchCode = " & pBranchCode & " and b.trndate=" & _
                         "(select MIN(trndate) from balances b1 where b1.acno=b.Acno and b1.BranchCode=b.Branchcode and b1.TrnDate>='" & GetDateStringForSQL(varStDate) & "')) " & _
                         " from #tmp2 t2 where t2.basetype=1 and opbal is null "
                ExecuteQuery(sqlStr)
                sqlStr = "Update t2 set opbal=(select b.closingbalance from balances b where b.acno=t2.acno And b.BranchCode = " & pBranchCode & " and b.trndate=" & _
                        "(select MAX(trndate) from balances b1 where b1.acno=b.Acno and b1.BranchCode=b.Branchcode and b1.TrnDate<'" & GetDateStringForSQL(varStDate) & "')) " & _
                        " from #tmp2 t2 where t2.basetype=1 and opbal is null "
                ExecuteQuery(sqlStr)

                ' Last fallback for GL accounts: the Accounts opening balance when all branches
                ' are chosen, else the Branchglpl opening balance for that branch.
                If pBranchCode = 9999 Then
                    sqlStr = "Update t2 set opbal=a.openingbalance  " & _
                            " from #tmp2 t2, accounts a where a.acno=t2.acno and t2.basetype=1 and opbal is null "
                Else
                    sqlStr = "Update t2 set opbal=(select g.openingbalance from branchglpl g where g.branchcode=" & pBranchCode & " and g.acno=t2.acno) " & _
                            " from #tmp2 t2, accounts a where a.acno=t2.acno and t2.basetype=1 and opbal is null "
                End If
                ExecuteQuery(sqlStr)

                ' Non-GL accounts use the same two balances steps but with the account's own
                ' branch, then the Accounts opening balance.
                sqlStr = "Update t2 set opbal=(select b.openingbalance from balances b where b.acno=t2.acno and b.branchcode=a.branchcode and b.trndate=" & _
                         "(select MIN(trndate) from balances b1 where b1.acno=b.Acno and b1.BranchCode=b.Branchcode and b1.TrnDate>='" & GetDateStringForSQL(varStDate) & "')) " & _
                         " from #tmp2 t2, accounts a where a.acno=t2.acno and t2.basetype>1 and opbal is null "
                ExecuteQuery(sqlStr)
                sqlStr = "Update t2 set opbal=(select b.closingbalance from balances b where b.acno=t2.acno and b.branchcode=a.branchcode and b.trndate=" & _
                        "(select MAX(trndate) from balances b1 where b1.acno=b.Acno and b1.BranchCode=b.Branchcode and b1.TrnDate<'" & GetDateStringForSQL(varStDate) & "')) " & _
                        " from #tmp2 t2, accounts a where a.acno=t2.acno and t2.basetype>1 and opbal is null "
                ExecuteQuery(sqlStr)
                sqlStr = "Update t2 set opbal=a.openingbalance  " & _
                         " from #tmp2 t2, accounts a where a.acno=t2.acno and t2.basetype>1 and opbal is null "
                ExecuteQuery(sqlStr)

                '' Get the Receipt Amount group by Crdr type ''
                sqlStr = "Update t2 set Receive=(select sum(t.Amount) from #tmp t where t.acno=t2.acno " & BranchCommStr & _
                       "  and (t.type<26 or t.type is null) and t.authorised=1 and IsNull(t.status,0)=0 and t.crdr<4 " & _
                       " and t.trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "') " & _
                       " from #tmp2 t2 "
                ExecuteQuery(sqlStr)
                ' Receipt updates: Receive sums crdr below 4, CashReceive crdr 1, ClearingReceive
                ' 2, TransferReceive 3. The unqualified BranchCode in BranchCommStr binds to #tmp
                ' because #tmp2 has no such column. An account without matching rows gets null,
                ' replacing the initial 0.
                sqlStr = "Update t2 set CashReceive=(select sum(t.Amount) from #tmp t where t.acno=t2.acno " & BranchCommStr & _
                       "  and (t.type<26 or t.type is null) and t.authorised=1 and IsNull(t.status,0)=0 and t.crdr=1 " & _
                       " and t.trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "') " & _
                       " from #tmp2 t2 "
                ExecuteQuery(sqlStr)
                sqlStr = "Update t2 set ClearingReceive=(select sum(t.Amount) from #tmp t where t.acno=t2.acno " & BranchCommStr & _
                       "  and (t.type<26 or t.type is null) and t.authorised=1 and IsNull(t.status,0)=0 and t.crdr=2 " & _
                       " and t.trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "') " & _
                       " from #tmp2 t2 "
                ExecuteQuery(sqlStr)
                sqlStr = "Update t2 set TransferReceive=(select sum(t.Amount) from #tmp t where t.acno=t2.acno " & BranchCommStr & _
                       "  and (t.type<26 or t.type is null) and t.authorised=1 and IsNull(t.status,0)=0 and t.crdr=3 " & _
                       " and t.trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "') " & _
                       " from #tmp2 t2 "
                ExecuteQuery(sqlStr)

                '' Get the Payment Amount group by Crdr type ''
                sqlStr = "Update t2 set Payment=(select sum(t.Amount) from #tmp t where t.acno=t2.acno " & BranchCommStr & _
                       "  and (t.type<26 or t.type is null) and t.authorised=1 and IsNull(t.status,0)=0 and t.crdr>3 " & _
                       " and t.trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "') " & _
                       " from #tmp2 t2 "
                ExecuteQuery(sqlStr)
                ' Payments mirror receipts: Payment is crdr above 3, CashPayment 4,
                ' ClearingPayment 5, TransferPayment 6.
                sqlStr = "Update t2 set CashPayment=(select sum(t.Amount) from #tmp t where t.acno=t2.acno " & BranchCommStr & _
                       "  and (t.type<26 or t.type is null) and t.authorised=1 and IsNull(t.status,0)=0 and t.crdr=4 " & _
                       " and t.trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "') " & _
                       " from #tmp2 t2 "
                ExecuteQuery(sqlStr)
                sqlStr = "Update t2 set ClearingPayment=(select sum(t.Amount) from #tmp t where t.acno=t2.acno " & BranchCommStr & _
                       "  and (t.type<26 or t.type is null) and t.authorised=1 and IsNull(t.status,0)=0 and t.crdr=5 " & _
                       " and t.trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "') " & _
                       " from #tmp2 t2 "
                ExecuteQuery(sqlStr)
                sqlStr = "Update t2 set TransferPayment=(select sum(t.Amount) from #tmp t where t.acno=t2.acno " & BranchCommStr & _
                       "  and (t.type<26 or t.type is null) and t.authorised=1 and IsNull(t.status,0)=0 and t.crdr=6 " & _
                       " and t.trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "') " & _
                       " from #tmp2 t2 "
                ExecuteQuery(sqlStr)

                ' Closing balance for GL accounts: the opening balance of the first balances date
                ' after the end, then the closing balance of the last date on or before the end,
                ' then GLPL clear balance or Branchglpl closing balance. When both exist, an
                ' opening balance after the end wins over a closing balance on the end date.
                sqlStr = "Update t2 set closebal=(select b.openingbalance from balances b where b.acno=t2.acno and b.branchcode=" & pBranchCode & _
                         " and b.trndate=(select MIN(trndate) from balances b1 where b1.acno=b.Acno and b1.BranchCode=b.Branchcode and b1.TrnDate>'" & GetDateStringForSQL(varEnDate) & "')) " & _
                         " from #tmp2 t2 where t2.basetype=1 and closebal is null "
                ExecuteQuery(sqlStr)
                sqlStr = "Update t2 set closebal=(select b.closingbalance from balances b where b.acno=t2.acno and b.branchcode=" & pBranchCode & _
                        " and b.trndate=(select MAX(trndate) from balances b1 where b1.acno=b.Acno and b1.BranchCode=b.Branchcode and b1.TrnDate<='" & GetDateStringForSQL(varEnDate) & "')) " & _
                        " from #tmp2 t2 where t2.basetype=1 and closebal is null "
                ExecuteQuery(sqlStr)
                If pBranchCode = 9999 Then
                    sqlStr = "Update t2 set closebal=(select g.clearbalance from glpl g where g.acno=t2.acno) " & _
                            " from #tmp2 t2, accounts a where a.acno=t2.acno and t2.basetype=1 and closebal is null "
                Else
                    sqlStr = "Update t2 set closebal=(select g.closingbalance from branchglpl g where g.branchcode=" & pBranchCode & " and g.acno=t2.acno) " & _
                            " from #tmp2 t2, accounts a where a.acno=t2.acno and t2.basetype=1 and closebal is null "
                End If
                ExecuteQuery(sqlStr)

                ' Non-GL accounts use the same two steps with the account's own branch, then
                ' accountmaster.clearbalance for that branch.
                sqlStr = "Update t2 set closebal=(select b.openingbalance from balances b where b.acno=t2.acno and b.branchcode=a.branchcode and b.trndate=" & _
                         "(select MIN(trndate) from balances b1 where b1.acno=b.Acno and b1.BranchCode=b.Branchcode and b1.TrnDate>'" & GetDateStringForSQL(varEnDate) & "')) " & _
                         " from #tmp2 t2, accounts a where a.acno=t2.acno and t2.basetype>1 and closebal is null "
                ExecuteQuery(sqlStr)
                sqlStr = "Update t2 set closebal=(select b.closingbalance from balances b where b.acno=t2.acno and b.branchcode=a.branchcode and b.trndate=" & _
                         "(select MAX(trndate) from balances b1 where b1.acno=b.Acno and b1.BranchCode=b.Branchcode and b1.TrnDate<='" & GetDateStringForSQL(varEnDate) & "')) " & _
                         " from #tmp2 t2, accounts a where a.acno=t2.acno and t2.basetype>1 and closebal is null "
                ExecuteQuery(sqlStr)
                sqlStr = "Update t2 set closebal=(select m.clearbalance from accountmaster m where m.branchcode=a.branchcode and m.acno=a.acno) " & _
                         " from #tmp2 t2, accounts a where a.acno=t2.acno and t2.basetype>1 and closebal is null "
                ExecuteQuery(sqlStr)


                ' SubGroupName comes from the mapping and offsitebalance from the branch-dependent
                ' join; an account with several mapping rows appears once per row.
                sqlStr = "select " & intBankId & " as BankCode, ac.code as AcType, ac.AccountName, ac.alphacode, ac.currencycode,a.acno,a.Name, " & _
                        " t.opbal, t.Receive, t.Payment, t.closebal,t.CashReceive, t.ClearingReceive,t.TransferReceive, t.CashPayment,t.ClearingPayment, t.TransferPayment, " & _
                        " g.offsitebalance,ag.SubGroupName " & _
                        " from AccountType ac, #tmp2 t, Accounts a Inner Join AccountGroupMapping ag on a.acno=ag.acno " & BranchCommStr1 & _
                        "  where a.AcType = ac.code  and a.currencycode=ac.currencycode and a.acno=t.acno "
                ''Group wise mapping changed to Sub Group wise mapping

            ElseIf DBType = DataBaseTypeEnum.oracle Then

                ' The Oracle table is named from the timestamp, a random number and the terminal
                ' id, and dropped in Finally.
                tempTblName = "tmpRP" & Now.ToString("ddMMyyhhmmss") & Int(Rnd() * 1000) & terminalid
                If varStDate < varWorkingDate Then
                    ' Oracle staging tests MONITORY membership with IN instead of a join and does
                    ' not apply the cash, clearing and transfer options.
                    sqlStr = "Create table " & tempTblName & " As select amount,acno,branchcode,type,authorised,status,crdr,trndate from MonthlyTrnView " & _
                         " where trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & _
                         "'  and authorised=1 and NVL(status,0)=0" & _
                         " and (type<26 or type is null) " & BranchCommStr & " and acno in (Select AcNo from AccountGroupMapping where Upper(GroupName)='MONITORY') "
                    ExecuteQuery(sqlStr, True)
                Else
                    sqlStr = "Create table " & tempTblName & " As " & _
                             "select amount,acno,branchcode,type,authorised,status,crdr,trndate from Dailytransactions   where 1=2 "
                    ExecuteQuery(sqlStr)
                End If

                sqlStr = "Insert into " & tempTblName & "  select amount,acno,branchcode,type,authorised,status," & _
                              "crdr,trndate from Dailytransactions   where trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & _
                           "'  and authorised=1 and NVL(status,0)=0 and (type<26 or type is null) " & BranchCommStr & " and acno in (Select AcNo from AccountGroupMapping where Upper(GroupName)='MONITORY') "
                ExecuteQuery(sqlStr, True)

                ' Opening balance: GL accounts take the last closing balance before the start for
                ' pBranchCode; others take the last closing before the start, then the first
                ' opening from the start, then accountmaster.clearbalance. Closing balance follows
                ' the same pattern around the end date.
                sqlStr = "select " & intBankId & " as BankCode, ac.code as AcType, ac.AccountName, ac.alphacode, ac.currencycode,a.acno,a.Name,  " & _
                         "case when a.basetype=1 then (select Closingbalance from (select Closingbalance from balances where acno=a.acno And BranchCode = " & pBranchCode & " and trndate < '" & GetDateStringForSQL(varStDate) & "' order by trndate desc) where rownum<2) " & _
                         "            else (select nvl((select closingbalance from (select closingbalance from balances where acno=a.acno and trndate<'" & GetDateStringForSQL(varStDate) & _
                         "' order by trndate desc) where rownum<2), nvl((select openingbalance from (select openingbalance from balances where acno=a.acno and trndate>='" & GetDateStringForSQL(varStDate) & "' order by trndate) where rownum<2),(select clearbalance from accountmaster where acno=a.acno)))) end as opbal, " & _
                         " (select sum(Amount) from " & tempTblName & " where acno=a.acno " & BranchCommStr & _
                         "  and (type<26 or type is null) and authorised=1 and NVL(status,0)=0 and crdr<4 " & _
                         " and trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "') as Receive, " & _
                         " (select sum(Amount) from " & tempTblName & " where acno=a.acno " & _
                         BranchCommStr & _
                         "  and (type<26 or type is null) and authorised=1 and NVL(status,0)=0 and crdr>3 " & _
                         " and trndate between '" & GetDateStringForSQL(varStDate) & "' and '" & GetDateStringForSQL(varEnDate) & "') as Payment, " & _
                         " case when a.basetype=1 then (select Closingbalance from (select Closingbalance from balances where acno=a.acno And BranchCode = " & pBranchCode & " and trndate <= '" & GetDateStringForSQL(varEnDate) & "' order by trndate desc) where rownum<2) " & _
                         "            else (select nvl((select closingbalance from (select closingbalance from balances where acno=a.acno and trndate<='" & GetDateStringForSQL(varEnDate) & _
                         "' order by trndate desc) where rownum<2), nvl((select openingbalance from (select openingbalance from balances where acno=a.acno and trndate>'" & GetDateStringForSQL(varEnDate) & "' order by trndate) where rownum<2),(select clearbalance from accountmaster where acno=a.acno)))) end as closebal,  g.offsitebalance,ag.SubGroupName from AccountType ac, Accounts a Inner Join AccountGroupMapping ag on a.acno=ag.acno " & BranchCommStr1 & _
                         " where a.AcType = ac.code  and UPPER(a.currencycode)=UPPER(ac.currencycode) and NVL(a.status,0) <>9  " & _
                         " and a.acno in (Select AcNo from " & tempTblName & ")"
                ''Group wise mapping changed to Sub Group wise mapping

            End If

            ' Both dialects end here with sqlStr holding the summary select.
            rsTrn = OpenDataTable(sqlStr, TableName)

            ' A GoTo out of the Try still runs Finally, so the Oracle table is dropped and the
            ' connection closed before ExitProcedure.
            If Not IsNothing(rsTrn) Then
                If rsTrn.Rows.Count <= 0 Then
                    blndata = False
                    MonitoryGroupWiseReport = Nothing
                    GoTo ExitProcedure
                End If
            End If

            If rpt.GetReport(ReportId.MonitorySummaryReport, RptFileTypeEnum.crystal) Then
                With rpt.m_Report
                    Dim rptDef As CrystalDecisions.CrystalReports.Engine.ReportDefinition = .ReportDefinition
                    .Database.Tables(0).SetDataSource(rsTrn)

                    Dim lblBankName As CrystalDecisions.CrystalReports.Engine.TextObject = CType(rptDef.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject)
                    lblBankName.Text = pblBankName & "," & pblBranchName & "," & pblCityName

                    Dim usr As CrystalDecisions.CrystalReports.Engine.TextObject = CType(rptDef.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject)
                    usr.Text = "User Id : " & userid & "/" & terminalid

                    Dim lblType As CrystalDecisions.CrystalReports.Engine.TextObject = CType(rptDef.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject)
                    lblType.Text = " Monitory Group Wise Receipt Payment Report from Date : " & Format(varStDate, "dd/MM/yyyy") & " To " & Format(varEnDate, "dd/MM/yyyy")

                    .DataDefinition.FormulaFields.Item("ShowZeroBal").Text = pZeroBal
                    .DataDefinition.FormulaFields.Item("WithTurnOver").Text = crt

                    ' The same rows feed the subreport; any error here, such as the template
                    ' lacking that subreport, is swallowed so the main report is still returned.
                    Try
                        rpt.m_Report.Subreports.Item("MonetaryGroupBalanceSumm").Database.Tables(0).SetDataSource(rsTrn)
                    Catch ex As Exception

                    End Try


                End With
            Else
                blndata = False
                Return Nothing
            End If
            blndata = True
            MonitoryGroupWiseReport = rpt.m_Report
            Exit Function

        Catch exp As Exception
            Throw LANVOVEXError(exp, "MonitoryGroupWoseReport", gModuleName)
        Finally
            If tempTblName <> "" Then DropTableExist(tempTblName, True)

            cnClose()
        End Try

' Target of the empty-result jump; the function result is Nothing at this point.
ExitProcedure:
    End Function

    ''' <summary>
    ''' Sums dailytransactions rows for one account with authorised = 0, status 0 and type below 26:
    ''' credits (crdr below 4) into ShadowCR and debits (crdr above 3) into ShadowDR.
    ''' </summary>
    Public Sub GetShadowBalances(ByVal Acno As Double,
                           ByRef ShadowCR As Decimal, ByRef ShadowDR As Decimal)
        Dim mdt As New DataTable
        Dim mstr As String
        Try
            ' Both outputs are zeroed first, so no rows, a null sum or an empty table all leave 0.
            ShadowCR = 0
            ShadowDR = 0
            ' The database's null function turns the sum over no rows into 0.
            mstr = "select " & GetIsNullForSQL() & "(sum(amount),0) from dailytransactions" & _
                   " where crdr < 4 and status = 0 and authorised = 0 and type < 26" & _
                   " and acno =  " + CStr(Acno)
            mdt = OpenDataTable(mstr, TableName)
            If Not mdt Is Nothing Then
                If Not mdt.Rows.Count = 0 And Not IsDBNull(mdt.Rows(0).Item(0)) Then
                    ShadowCR = CDec(mdt.Rows(0).Item(0))
                End If
            End If
            mdt = Nothing

            mstr = "select " & GetIsNullForSQL() & "(sum(amount),0) from dailytransactions" & _
                   " where crdr > 3  and status = 0 and authorised = 0 and type < 26" & _
                   " and acno =  " + CStr(Acno)
            mdt = OpenDataTable(mstr, TableName)
            If Not mdt Is Nothing Then
                If Not mdt.Rows.Count = 0 And Not IsDBNull(mdt.Rows(0).Item(0)) Then
                    ShadowDR = CDec(mdt.Rows(0).Item(0))
                End If
            End If
            mdt = Nothing
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetShadowBalances", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Changes GLPL.clearbalance by an amount whose sign depends on process type and crdr:
    ''' MakeClear adds credits and subtracts debits, InitTrans does the opposite. Example:
    ''' clearbalance 1000, crdr 1, amount 500 gives 1500 under MakeClear and 500 under InitTrans. A
    ''' null balance counts as 0.
    ''' </summary>
    Public Function UpdateBalanceThruTrn(ByVal pAcno As Double, ByVal pAmount As Decimal, _
                                         ByVal pCrDr As Int16, ByVal pTrnProcessType As TransProcessEnum) As Boolean
        Dim msqlstr As String = ""
        Try
            UpdateBalanceThruTrn = True

            If pTrnProcessType = TransProcessEnum.MakeClear Then
                If pCrDr < 4 Then
                    msqlstr = "update glpl set clearbalance=" & GetIsNullForSQL() & "(clearbalance,0) + " & pAmount & _
                            " where acno=" & pAcno
                ElseIf pCrDr > 3 Then
                    msqlstr = "update glpl set clearbalance=" & GetIsNullForSQL() & "(clearbalance,0) - " & pAmount & _
                            " where acno=" & pAcno
                End If
            End If

            If pTrnProcessType = TransProcessEnum.InitTrans Then
                If pCrDr < 4 Then
                    msqlstr = "update glpl set clearbalance=" & GetIsNullForSQL() & "(clearbalance,0) - " & pAmount & _
                            " where acno=" & pAcno
                ElseIf pCrDr > 3 Then
                    msqlstr = "update glpl set clearbalance=" & GetIsNullForSQL() & "(clearbalance,0) + " & pAmount & _
                            " where acno=" & pAcno
                End If
            End If

            ' The function returns True whenever no exception is raised.
            ExecuteQuery(msqlstr, True)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "UpdateBalanceThruTrn", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists accounts with status not 9 and authorised = 0 for the pointer screens, from Branchglpl
    ''' for a branch or GLPL when pBranchCode is 0. Any pInd other than 1 or 2 leaves nature
    ''' unfiltered.
    ''' </summary>
    Public Function GetPointerAcList(ByVal pInd As Int32, ByVal pBranchCode As Integer) As DataTable
        Dim mdt As New DataTable
        Dim accessoper As String
        Dim tempTable As String
        Dim tempCond As String

        Try
            If pBranchCode <> 0 Then
                tempTable = " BranchGLPL "
                tempCond = " and G.BranchCode = " & pBranchCode & " "
            Else
                tempTable = " GLPL "
                tempCond = ""
            End If

            If pInd = 1 Then    'For Group I op. by branch
                tempCond &= " and G.AccountNature Between 12 and 21 "
            ElseIf pInd = 2 Then    'For Group I op. by HO
                tempCond &= " and G.AccountNature Between 22 and 31 "
            End If

            accessoper = "select A.acno,A.name from Accounts A, " & tempTable & " G where A.acno=G.acno and " & GetIsNullForSQL() & "(A.Status,0)<>9 and A.Authorised=0 " & tempCond & " order by A.AcNo"
            mdt = OpenDataTable(accessoper)

            GetPointerAcList = mdt

        Catch exp As Exception
            ' Errors are not rethrown: the caller receives Nothing and must check for it.
            mdt = Nothing
            GetPointerAcList = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reads pointer transactions for one account. intPrnChk True returns detail rows for report
    ''' types 1 to 4; False returns per-day totals. mbranchcode 9999 widens the branch filter to
    ''' mstBrCode through mEndBrCode. Errors return Nothing instead of throwing.
    ''' </summary>
    Public Function GetPointerRep(ByVal intRepType As Integer, ByVal intPrnChk As Boolean, _
                                  ByVal StDate As Object, ByVal Endate As Object, _
                                  ByVal pTDate As Object, ByVal pEnDate As Object, _
                                  ByVal mbranchcode As Integer, ByVal intAcNameCode As Double, _
                                  ByVal mWorkingDate As Object, Optional ByVal mOutStDate As Object = Nothing, _
                                  Optional ByVal mstBrCode As Integer = 0, Optional ByVal mEndBrCode As Integer = 0) As DataTable

        Dim str As String
        str = ""
        Dim mdt As New DataTable
        Dim mBrCode As String = ""
        Try
            If mbranchcode <> 9999 Then           ' Means Transactions  of LOCAL Branch
                mBrCode = "And BranchCode = " & mbranchcode & " "
            Else
                mBrCode = "And BranchCode between " & mstBrCode & " and " & mEndBrCode & ""
            End If

            If intPrnChk Then                                    'IF report prints Daily Receipt of perticuler day
                Select Case intRepType
                    Case 1                                         'Outstanding
                        ' Outstanding as of mOutStDate: not cancelled, dated on or before it, with
                        ' status 0 or null, or status 1 with RefdailyDate after it. AgingDays
                        ' counts days from TrnDate to the as-of date by date subtraction on Oracle
                        ' and DateDiff on SQL Server. Example: TrnDate on the 1st and as-of on the
                        ' 11th gives 10.
                        If DBType = DataBaseTypeEnum.oracle Then
                            str = " Select RemBrCode , BranchCode ,CancelRefDAte,TrnDate, BeneficiaryName , ReferenceNumber ,Amount ,Status ,RemitterName ," & _
                                    "   to_date('" & GetDateStringForSQL(mOutStDate) & "')-Trndate as AgingDays ,sendtogateway ,currencyCode " & _
                                    "       from pointertransactions where (NVL(Status,0)=0  or (Status = 1 and RefdailyDate > '" & GetDateStringForSQL(mOutStDate) & "' ))  and CancelRefDAte is Null and  Trndate <='" & GetDateStringForSQL(mOutStDate) & "'  "
                            str &= mBrCode & " and Acno =  " & intAcNameCode & ""
                        Else
                            str = " Select RemBrCode , BranchCode ,CancelRefDAte,TrnDate, BeneficiaryName , ReferenceNumber ,Amount ,Status ,RemitterName ,  " & _
                                  " DateDiff(Day,Trndate,'" & GetDateStringForSQL(mOutStDate) & "' ) as AgingDays ,sendtogateway ,currencyCode " & _
                                  "       from pointertransactions where (" & GetIsNullForSQL() & "(Status,0)=0  or (Status = 1 and RefdailyDate > '" & GetDateStringForSQL(mOutStDate) & "' ))  and CancelRefDAte is Null and  Trndate <='" & GetDateStringForSQL(mOutStDate) & "'  "
                            str &= mBrCode & " and Acno =  " & intAcNameCode & ""
                        End If
                    Case 2                                         'Cancelation
                        ' Cancelled: sent to gateway, cancel date in pTDate..pEnDate and
                        ' transaction date in StDate..Endate; AgingDays is fixed at 0, as in types
                        ' 3 and 4.
                        str = "select RemBrCode , BranchCode ,CancelRefDAte,TrnDate, BeneficiaryName , ReferenceNumber ,Amount ,Status,RemitterName ,0 as AgingDays ,sendtogateway ,currencyCode " & _
                              "     from pointertransactions where  sendtogateway = 1  and  CancelRefDAte  between '" & GetDateStringForSQL(pTDate) & "'  and '" & GetDateStringForSQL(pEnDate) & "' and Trndate between '" & GetDateStringForSQL(StDate) & "'  and '" & GetDateStringForSQL(Endate) & "' "
                        str &= mBrCode & " and Acno =  " & intAcNameCode & ""
                    Case 3                                         'Transit
                        ' In transit: status 1, not cancelled, with both RefDailyDate and TrnDate
                        ' in StDate..Endate.
                        str = "select RemBrCode , BranchCode ,CancelRefDAte,TrnDate, BeneficiaryName , ReferenceNumber ,Amount ,Status ,RemitterName ,0 as AgingDays ,sendtogateway ,currencyCode " & _
                              "     from pointertransactions where status = 1 and CancelRefDAte is Null and   refDailyDate between '" & GetDateStringForSQL(StDate) & "'  and '" & GetDateStringForSQL(Endate) & "' and    Trndate between '" & GetDateStringForSQL(StDate) & "'  and '" & GetDateStringForSQL(Endate) & "' "
                        str &= mBrCode & " and Acno =  " & intAcNameCode & ""
                    Case 4                                         'LOCAL PENDANCY
                        ' Three sets: status 0 uncancelled items dated in range; status 1 items
                        ' cancelled in pTDate..pEnDate; status 1 uncancelled items whose
                        ' RefDailyDate is in range. The first join is UNION ALL, but the final
                        ' UNION removes duplicate rows from the whole result.
                        str = "select RemBrCode , BranchCode ,CancelRefDAte ,TrnDate , BeneficiaryName , ReferenceNumber ,Amount ,Status ,RemitterName ,0 as AgingDays ,sendtogateway ,currencyCode " & _
                                  "     from pointertransactions where " & GetIsNullForSQL() & "(status,0)= 0 and CancelRefDAte is Null and   Trndate between '" & GetDateStringForSQL(StDate) & "'  and '" & GetDateStringForSQL(Endate) & "'   " & _
                                  "" & mBrCode & " and Acno =  " & intAcNameCode & " " & _
                                  " union all select RemBrCode , BranchCode ,CancelRefDAte ,TrnDate , BeneficiaryName , ReferenceNumber ,Amount ,Status ,RemitterName  ,0 as AgingDays ,sendtogateway ,currencyCode  " & _
                                  "    from pointertransactions where  " & GetIsNullForSQL() & "(status,0)= 1 and  CancelRefDAte  between '" & GetDateStringForSQL(pTDate) & "'  and '" & GetDateStringForSQL(pEnDate) & "' and " & _
                                  " Trndate between '" & GetDateStringForSQL(StDate) & "'  and '" & GetDateStringForSQL(Endate) & "'   " & _
                                  "" & mBrCode & " and Acno =  " & intAcNameCode & " " & _
                                  " Union select RemBrCode , BranchCode ,CancelRefDAte ,TrnDate , BeneficiaryName , ReferenceNumber ,Amount ,Status ,RemitterName ,0 as AgingDays ,sendtogateway ,currencyCode " & _
                                  "     from pointertransactions where " & GetIsNullForSQL() & "(status,0)= 1 and CancelRefDAte is Null and   refDailyDate between '" & GetDateStringForSQL(StDate) & "'  and '" & GetDateStringForSQL(Endate) & "' and  Trndate between '" & GetDateStringForSQL(StDate) & "'  and '" & GetDateStringForSQL(Endate) & "'  " & _
                                  "" & mBrCode & " and Acno =  " & intAcNameCode & ""
                End Select
                ' Every detail type is sorted by branch and then date.
                str &= " order by  BranchCode ,TrnDate  "

                mdt = OpenDataTable(str)                              ' Returns the required Data

            Else                                                 ' IF report prints sum of the transactions of gien days
                ' Summary mode counts and sums per date, status, cancel date and branch; the count
                ' comes back in a column named BeneficiaryName.
                str = "  select count(*) as BeneficiaryName,sum(amount)as Amount ,Status,Trndate ,cancelrefdate,BranchCode   from pointertransactions where  TrnDate Between '" & GetDateStringForSQL(StDate) & "'  and '" & GetDateStringForSQL(Endate) & "'  " & _
                      mBrCode & " and Acno =  " & intAcNameCode & " group by trndate,status,cancelrefdate,BranchCode "
                mdt = OpenDataTable(str)
            End If

            GetPointerRep = mdt

        Catch exp As Exception
            mdt = Nothing
            GetPointerRep = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Transit-nature GL accounts with status not 9; pForBranchCode above 0 restricts to accounts
    ''' operated by that branch, and a currency code restricts case-insensitively with quotes
    ''' doubled.
    ''' </summary>
    Public Function GetListForCashInTransit(ByVal pForBranchCode As Int64, _
                                    ByVal pCurrencyCode As String) As DataTable

        Try
            Dim tempstr As String = "select a.acno,a.name,g.operatedbybranchcode from accounts a,glpl g where a.acno=g.acno and " & GetIsNullForSQL() & "(a.status,0)<>9 and g.accountnature=" & GLAccountNatureEnum.Transit
            If pForBranchCode > 0 Then tempstr += " and g.operatedbybranchcode=" & pForBranchCode
            If pCurrencyCode <> "" Then tempstr += " and UPPER(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
            tempstr += " order by a.acno"
            Return OpenDataTable(tempstr, "CashinTrnsList")
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForCashInTransit", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Transit GL accounts that have open cash-in-transit rows from the given remitting branch,
    ''' with status, received-by-branch and send-to-gateway all 0 or null. An account with several
    ''' such rows appears once per row.
    ''' </summary>
    Public Function GetListForCashInTransitForCancel(ByVal pForBranchCode As Int64) As DataTable

        Try

            Dim tempstr As String
            tempstr = "select a.acno,a.name,g.operatedbybranchcode  from accounts a,glpl g ,trncashintransit p where a.acno=g.acno and ISNULL(a.status,0)<>9  and g.accountnature=" & GLAccountNatureEnum.Transit & "  and p.acno=a.acno  and p.rembrcode= " & pForBranchCode & " and (p.status is null or p.status=0) and (p.recdbybranch=0 or p.recdbybranch is null)" & "  and (p.sendtogateway=0 or p.sendtogateway is null) order by a.acno "
            Return OpenDataTable(tempstr, "GetListForCashInTransitForCancel")
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForCashInTransitForCancel", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns rows only when the account is a GL account (actype 1, basetype 1) with nature 1, so
    ''' an empty table means it does not qualify. The SQL Server form returns every column after the
    ''' nature; the Oracle form only the nature.
    ''' </summary>
    Public Function GetGLAccountNature(ByVal pAcno As Double) As DataTable
        Dim str As String = ""
        Dim mData As New DataTable
        Try

            If DBType = DataBaseTypeEnum.oracle Then
                str = "select  g.Accountnature from  glpl G,Accounts a  where g.acno = " & pAcno & " And g.Accountnature = 1 " & _
                    " and g.acno = a.acno and a.actype = 1 and a.basetype = 1 "
            Else
                str = "select  Accountnature, * from  glpl G,Accounts a  where g.acno = " & pAcno & " And g.Accountnature = 1 " & _
                    " and g.acno = a.acno and a.actype = 1 and a.basetype = 1 "
            End If
            mData = OpenDataTable(str, TableName)
            GetGLAccountNature = (mData)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetGLAccountNature", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Same test for balance-sheet type 3, actype 2 and basetype 1, with status not 9 and
    ''' authorised = 1.
    ''' </summary>
    Public Function GetGLAccountNaturePl(ByVal pAcno As Double) As DataTable
        Dim str As String = ""
        Dim mData As New DataTable
        Try
            If DBType = DataBaseTypeEnum.oracle Then
                str = "select g.Accountnature from  glpl G,Accounts a  " & _
                      "  where g.acno = " & pAcno & " And  g.BalanceSheetType = 3 " & _
                      " and g.acno = a.acno and a.actype = 2  " & _
                      " and a.basetype = 1 " & _
                      " and nvl(a.status,0) <> 9 and a.Authorised = 1"

            Else
                str = "select  Accountnature ,* from  glpl G,Accounts a  " & _
                     "  where g.acno = " & pAcno & " And  g.BalanceSheetType = 3 " & _
                     " and g.acno = a.acno and a.actype = 2  " & _
                     " and a.basetype = 1 " & _
                     " and IsNull(a.status,0) <> 9 and a.Authorised = 1"
            End If
            mData = OpenDataTable(str, TableName)
            GetGLAccountNaturePl = mData
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetGLAccountNaturePl", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Builds ledger statement rows for accounts pFromAc..pToAc. With pOnlyNillTrnAc it returns one
    ''' placeholder row per account with no balances in the period. Otherwise it stages working-day
    ''' and monthly transactions into a per-terminal table, groups them, and computes a running
    ''' balance in memory. Oracle uses an ordinary table dropped in Finally; SQL Server uses a #
    ''' table.
    ''' </summary>
    Public Function GetStatementLedgerPrinting(ByVal pBranchCode As Integer, _
                                    ByVal pWorkingDate As Date, _
                                    ByVal pFromAc As Int64, ByVal pToAc As Int64, _
                                    ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pCloseInd As Int16, _
                                    ByVal pOnlyNillTrnAc As Boolean, ByVal pTerminalId As Integer, ByVal pUserId As Integer) As DataTable
        Dim drIterator As DataRow
        Dim dtResult As DataTable
        Dim ledgerTableName As String
        Dim sqlstrTrn As String
        Dim sqlstr As String = ""
        Dim tempSql As String = ""
        dtResult = New DataTable

        Try
            ' The table name carries the terminal id, so runs from different terminals use
            ' separate tables.
            If DBType = DataBaseTypeEnum.oracle Then
                ledgerTableName = "LedgerPrinting" & pTerminalId
            ElseIf DBType = DataBaseTypeEnum.sqlserver Then
                ledgerTableName = "#LedgerPrinting" & pTerminalId
            End If

            ' A leftover table from an earlier run on the same terminal is removed first, because
            ' the CREATE TABLE and SELECT INTO below need the name free.
            DropTableExist(ledgerTableName, True)

            ' Nil path: accounts in range with no balances row between the two dates, each given
            ' one "No Transactions" row whose opbal is the opening of the first balances date
            ' after pToDate, else the account's opening balance.
            If pOnlyNillTrnAc = True Then

                If DBType = DataBaseTypeEnum.oracle Then
                    tempSql = "create table " & ledgerTableName & " as select a.acno,'" & pToDate & "' as tdate,' ' as trntype,'No Transactions' as particulars, 0 as chequenumber,0 as depositnumber,0 as crdr,'c' crdr1,0 as amount,0 as recno,0 as branchcode, 0 as custno,a.name, nvl((select * from (select openingbalance) from balances where trndate>'" & GetDateStringForSQL(pToDate) & "' and acno=a.acno order by trndate) where rownum < 2),a.openingbalance) opbal, nvl(a.openingbalance,0) clbal,0 as credit,0 as debit,nvl(a.openingbalance,0) balance,a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype,'' as Emailid,'' as ValueDate  from accounts a,accounttype at where a.actype=at.code and a.currencycode=at.currencycode and " & _
                             "  a.acno not in (select distinct acno from balances where acno between " & pFromAc & " and " & pToAc & " and trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "') and a.acno between " & pFromAc & " and " & pToAc

                    If pCloseInd = 0 Then       ' Processing Only Live Accounts
                        tempSql &= " and nvl(a.status,0)<>9"
                    End If

                    tempSql &= " order by acno"
                    ExecuteQuery(tempSql, True)

                    ' clbal is then copied from opbal, so placeholder rows show the same opening
                    ' and closing figure.
                    tempSql = "update " & ledgerTableName & " set clbal=opbal"
                    ExecuteQuery(tempSql, True)
                Else
                    tempSql = "select a.acno,'" & pToDate & "' as tdate,' ' as trntype,'No Transactions' as particulars, 0 as chequenumber,0 as depositnumber,0 as crdr, crdr1='c',0 as amount,0 as recno,0 as branchcode, 0 as custno,a.name, opbal=isnull((select top 1 isnull(openingbalance,0) from balances where trndate>'" & GetDateStringForSQL(pToDate) & "' and acno=a.acno order by trndate),a.openingbalance), clbal=isnull(a.openingbalance,0),0 as credit,0 as debit, balance=isnull(a.openingbalance,0),a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype,'' as Emailid,'' as ValueDate into " & ledgerTableName & " from accounts a,accounttype at where a.actype=at.code and a.currencycode=at.currencycode and " & _
                             "  a.acno not in (select distinct acno from balances where acno between " & pFromAc & " and " & pToAc & " and trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "') and a.acno between " & pFromAc & " and " & pToAc

                    If pCloseInd = 0 Then       ' Processing Only Live Accounts
                        tempSql &= " and IsNull(a.status,0)<>9"
                    End If

                    tempSql &= " order by acno"
                    ExecuteQuery(tempSql)

                    tempSql = "update " & ledgerTableName & " set clbal=opbal"
                    ExecuteQuery(tempSql)
                End If
                ' This select runs after the If block ends, at the bottom of the Try, and only for
                ' the nil path.
                tempSql = "select * from " & ledgerTableName & _
                         " order by acno,tdate,recno"
            Else
                If DBType = DataBaseTypeEnum.oracle Then
                    ' Working-day part from dailytransactions: authorised, status 0 or null, type
                    ' below 27 or null, contra-cash vouchers excluded; credit and debit are split
                    ' by crdr, clbal comes from accountmaster or else GLPL clear balance, and this
                    ' part has no date condition.
                    sqlstrTrn = "create table " & ledgerTableName & " as" & _
                        " select d.acno as acno,d.trndate as tdate,nvl((select name from transactiontype where code=d.type),'') trntype,d.particulars," & _
                        " d.chequenumber,d.depositnumber,d.crdr,case when d.crdr<4 then 'c' else 'd' end crdr1,d.amount," & _
                        "d.auto as recno,d.branchcode,a.name,0 as custno, a.openingbalance as opbal,nvl(nvl((select nvl(clearbalance,0) from accountmaster" & _
                        " where acno=a.acno),(select nvl(clearbalance,0) from glpl where acno=a.acno)),0)" & _
                        " clbal, case when crdr<4 then amount else 0 end credit,case when crdr>3 then amount else 0 end debit,nvl(a.openingbalance,0) balance,a.basetype as basetype," & _
                        " a.currencycode,at.alphacode,at.code as atype,'' as Emailid,d.ValueDate,br.alphacode as bralpha from dailytransactions d,accounts a,accounttype at,branchmaster br where d.branchcode=br.code and" & _
                        " a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno and d.authorised=1 and nvl(d.status,0)=0" & _
                        " and (d.type<27 or d.type is null) and d.acno between " & pFromAc & " and " & pToAc & " and d.vouchertype<>" & VoucherTypesEnum.VchType_ContraCash

                    If pCloseInd = 0 Then       ' Processing Only Live Accounts
                        sqlstrTrn &= " and nvl(a.status,0)<>9"
                    End If

                    ' The branch filter is added only when pBranchCode is not 9999 and at least
                    ' one bound exceeds its fixed threshold; lower account ranges are never
                    ' filtered by branch.
                    If pFromAc > 9.999001E+12 Or pToAc > 999900100000.0 Then
                        If pBranchCode <> 9999 Then
                            sqlstrTrn = sqlstrTrn & " and d.branchcode=" & pBranchCode
                        End If
                    End If
                Else
                    sqlstrTrn = "select d.acno as acno,d.trndate as tdate,trntype=isnull((select name from transactiontype where code=d.type),'')," & _
                         "d.particulars, d.chequenumber,d.depositnumber,d.crdr, crdr1= case when d.crdr<4 then 'c' else 'd' end,d.amount," & _
                         "d.auto as recno,d.branchcode,a.name,0 as custno, a.openingbalance as opbal,clbal=isnull(isnull((select isnull(clearbalance,0) from accountmaster" & _
                         " where acno=a.acno),(select isnull(clearbalance,0) from glpl where acno=a.acno)),0)," & _
                         " credit=case when crdr<4 then amount else 0 end,debit=case when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0),a.basetype as basetype," & _
                         " a.currencycode,at.alphacode,at.code as atype,'' as Emailid,d.ValueDate,br.alphacode as bralpha into " & ledgerTableName & " from dailytransactions d,accounts a,accounttype at,branchmaster br where d.branchcode=br.code and" & _
                         " a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno and d.authorised=1 and IsNull(d.status,0)=0" & _
                         " and (d.type<27 or d.type is null) and d.acno between " & pFromAc & " and " & pToAc & " and d.vouchertype<>" & VoucherTypesEnum.VchType_ContraCash

                    If pCloseInd = 0 Then
                        sqlstrTrn &= " and IsNull(a.status,0)<>9"       ' Processing Only Live Accounts
                    End If

                    If pFromAc > 9.999001E+12 Or pToAc > 999900100000.0 Then
                        If pBranchCode <> 9999 Then
                            sqlstrTrn = sqlstrTrn & " and d.branchcode=" & pBranchCode
                        End If
                    End If
                End If

                ' Monthly tables are read only when either date is before the working date.
                If pFromDate < pWorkingDate Or pToDate < pWorkingDate Then
                    If DBType = DataBaseTypeEnum.oracle Then
                        ' When either date equals the working date the monthly select will follow
                        ' the daily CREATE ... AS select in a UNION ALL, so it gets no CREATE of
                        ' its own; otherwise it creates the table itself.
                        If pFromDate = pWorkingDate Or pToDate = pWorkingDate Then
                            sqlstr = ""
                        Else
                            sqlstr = " create table " & ledgerTableName & " AS "
                        End If

                        ' Oracle monthly rows take opbal and clbal from the monthly transaction
                        ' row itself.
                        sqlstr &= "select m.acno as acno,m.trndate as tdate,nvl((select name from transactiontype where code=m.type),'') trntype,m.particulars," & _
                            " m.chequenumber,m.depositnumber,m.crdr,case when m.crdr<4 then 'c' else 'd' end crdr1,m.amount,m.auto as recno,m.branchcode,a.name," & _
                            "0 as custno, m.openingbalance as opbal,m.closingbalance as clbal,case when crdr<4 then amount else 0 end credit," & _
                            "case when crdr>3 then amount else 0 end debit,nvl(a.openingbalance,0) balance,a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype, '' as EmailId,m.ValueDate,br.alphacode as bralpha "

                        sqlstr &= " from monthlytransactions m,accounts a,accounttype at,branchmaster br where m.branchcode=br.code and " & _
                                  " a.actype=at.code and a.currencycode=at.currencycode and m.acno=a.acno and m.authorised=1" & _
                                  " and nvl(m.status,0)=0 and (m.type<27 or m.type is null) and m.acno between " & pFromAc & " and " & pToAc & " and m.vouchertype<>" & VoucherTypesEnum.VchType_ContraCash & _
                                  " and m.trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "'"

                        If pCloseInd = 0 Then       ' Processing Only Live Accounts
                            sqlstr &= " and nvl(a.status,0)<>9"
                        End If

                        If pFromAc > 9.999001E+12 Or pToAc > 999900100000.0 Then
                            If pBranchCode <> 9999 Then
                                sqlstr = sqlstr & " and m.branchcode=" & pBranchCode
                            End If
                        End If
                    Else

                        Dim tblName As String
                        Dim tblName2 As String
                        ' Two # tables hold the monthly rows and the balances rows for the range,
                        ' named from the timestamp, a random number and the terminal id.
                        tblName2 = "#tmpMonthTrn" & Now.ToString("ddMMyyhhmmssff") & Int(Rnd() * 1000) & pTerminalId
                        tblName = "#tmpMonthBal" & Now.ToString("ddMMyyhhmmssff") & Int(Rnd() * 1000) & pTerminalId

                        sqlstr = "select * into " & tblName2 & " from MonthlyTrnView m" & _
                                 " where m.authorised=1 and IsNull(m.status,0)=0 and (m.type<27 or m.type is null) and m.acno between " & pFromAc & " and " & pToAc & " and m.vouchertype<>" & VoucherTypesEnum.VchType_ContraCash & _
                                 " and m.trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "'"
                        ExecuteQuery(sqlstr)

                        sqlstr = "select * into " & tblName & " from balances m where  m.acno between " & pFromAc & " and " & pToAc & _
                                 " and m.trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "'"
                        ExecuteQuery(sqlstr)

                        ' Each monthly row is joined to the balances row of the same account and
                        ' date for its opbal and clbal.
                        sqlstr = "select m.acno as acno,m.trndate as tdate,trntype=isnull((select name from transactiontype where code=m.type),'')," & _
                                "m.particulars, m.chequenumber,m.depositnumber,m.crdr,crdr1=case when m.crdr<4 then 'c' else 'd' end,m.amount," & _
                                "m.auto as recno,m.branchcode,a.name,0 as custno, b.openingbalance as opbal,b.closingbalance as clbal," & _
                                "credit=case when crdr<4 then amount else 0 end,debit=case when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0),a.basetype as basetype," & _
                                " a.currencycode,at.alphacode,at.code as atype, '' as EmailId,m.ValueDate,br.alphacode as bralpha "

                        ' INTO goes on this select only when it is not to be unioned after the
                        ' daily select, whose own INTO then creates the table.
                        If pFromDate = pWorkingDate Or pToDate = pWorkingDate Then
                        Else
                            sqlstr &= " into " & ledgerTableName
                        End If

                        ' Account numbers above the threshold must also match on branch in the
                        ' balances join; lower numbers match on account and date only.
                        sqlstr &= " from " & tblName2 & " m INNER JOIN " & tblName & " AS b" & _
                                " ON m.Acno = b.Acno AND m.TrnDate = b.TrnDate AND (m.Acno > 9999000000000" & _
                                " AND m.BranchCode = b.Branchcode" & _
                                " OR m.Acno < 9999000000000) ,accounts a,accounttype at,branchmaster br where m.branchcode=br.code and " & _
                                " a.actype=at.code and a.currencycode=at.currencycode and m.acno=a.acno and m.authorised=1" & _
                                " and IsNull(m.status,0)=0 and (m.type<27 or m.type is null) and m.acno between " & pFromAc & " and " & pToAc & " and m.vouchertype<>" & VoucherTypesEnum.VchType_ContraCash & _
                                " and m.trndate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "'"


                        If pCloseInd = 0 Then       ' Processing Only Live Accounts
                            sqlstr = sqlstr & " and IsNull(a.status,0)<>9"
                        End If

                        If pFromAc > 9.999001E+12 Or pToAc > 999900100000.0 Then
                            If pBranchCode <> 9999 Then
                                sqlstr = sqlstr & " and m.branchcode=" & pBranchCode
                            End If
                        End If
                    End If
                End If

                ' Both dates on the working date: only the daily part is used.
                If pFromDate = pWorkingDate And pToDate = pWorkingDate Then
                    tempSql = sqlstrTrn
                    sqlstr = ""
                End If

                ' A range ending on the working date puts the daily part first with the monthly
                ' part unioned after it; a range wholly before the working date leaves tempSql
                ' empty, so only the monthly statement is used.
                If pFromDate < pWorkingDate And pToDate = pWorkingDate Then
                    tempSql = sqlstrTrn
                End If

                If sqlstr <> "" Then
                    If tempSql <> "" Then
                        tempSql = tempSql & " UNION ALL " & sqlstr
                    Else
                        tempSql = sqlstr
                    End If
                End If

                ' The ORDER BY applies to the whole staging statement, union included.
                tempSql = tempSql & " order by acno,tdate,recno"

                If DBType = DataBaseTypeEnum.oracle Then
                    ExecuteQuery(tempSql, True)
                ElseIf DBType = DataBaseTypeEnum.sqlserver Then
                    ExecuteQuery(tempSql)
                End If

                ' Rows sharing account, date, branch, direction and the other grouped columns are
                ' summed into one line; the summed balance column is overwritten by the running
                ' balance below.
                tempSql = "select acno,tdate,crdr1, branchcode,name,opbal,clbal, sum(credit) as credit,sum(debit) as debit," & _
                     "sum(amount) as amount,sum(balance) as balance,basetype,currencycode, alphacode,atype,bralpha " & _
                    " from " & ledgerTableName & " Group by acno, tdate, branchcode, crdr1, name, opbal, clbal, basetype, currencycode, " & _
                    " alphacode, atype, bralpha order by acno,tdate, crdr1"

                ' Particulars is not part of the grouped select, so the added column starts null
                ' on every row.
                dtResult = OpenDataTable(tempSql)

                ' Adding column particulars to record the starting of the statement.

                dtResult.Columns.Add(New DataColumn("Particulars", GetType(String)))
                Dim nillbal As Decimal

                If pOnlyNillTrnAc Then

                Else

                    Dim prevAcno As Double = 0
                    For Each drIterator In dtResult.Rows
                        ' The running balance restarts at opbal on the first row and whenever the
                        ' account changes, with a null opbal read as 0; each credit row adds its
                        ' amount and each debit row subtracts it. Example: opbal 1000, a credit of
                        ' 200 then a debit of 50 gives 1200, then 1150.
                        If prevAcno = 0 Or prevAcno <> drIterator("AcNo") Then
                            nillbal = 0
                            nillbal = IIf(IsDBNull(drIterator("opbal")), 0, drIterator("opbal"))
                        End If
                        'crdr1
                        nillbal += IIf(drIterator("CrDr1") = "c", drIterator("Amount"), -drIterator("Amount"))
                        drIterator("Balance") = nillbal


                        ' Because Particulars starts null, rows read "By - " for credits and "To -
                        ' " for debits.
                        If drIterator("crdr1") = "c" Then
                            drIterator("Particulars") = "By - " & IIf(IsDBNull(drIterator("Particulars")), "", drIterator("Particulars"))
                        Else
                            drIterator("Particulars") = "To - " & IIf(IsDBNull(drIterator("Particulars")), "", drIterator("Particulars"))
                        End If

                        prevAcno = drIterator("AcNo")
                    Next

                End If

                Return dtResult

            End If      'If pOnlyNillTrnAc = True Then

            ' Reached only by the nil path; the grouped path has already returned.
            dtResult = OpenDataTable(tempSql, TableName)
            Return dtResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatementLedgerPrinting", gModuleName)

        Finally
            ' Oracle drops its ledger table here; on SQL Server no table is dropped explicitly and
            ' the connection is closed.
            If DBType = DataBaseTypeEnum.oracle Then
                DropTableExist(ledgerTableName, True)
            ElseIf DBType = DataBaseTypeEnum.sqlserver Then
                cnClose()
            End If

            ' Clearing the local does not change the table already handed back by Return.
            dtResult = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Pointer account list for reports, always from Branchglpl joined to GLPL; DISTINCT collapses
    ''' repeats from several branch rows of one account. Errors return Nothing.
    ''' </summary>
    Public Function GetPointerAcListRep(ByVal pInd As Int32, ByVal pBranchCode As Integer, _
                                        Optional ByVal tBranchCode As Integer = 0, Optional ByVal mSessionBranchCode As Integer = 0) As DataTable

        Dim mdt As New DataTable
        Dim accessoper As String
        Dim tempTable As String
        Dim tempCond As String

        Try
            tempTable = " BranchGLPL "

            ' A session branch other than 9999 requires both the Branchglpl branch and GLPL's
            ' operating branch to equal pBranchCode; at 9999 both must lie in
            ' pBranchCode..tBranchCode.
            If mSessionBranchCode <> 9999 Then            ' this is for sinchronisation of GL and Pointer Branch
                tempCond = " and G.BranchCode = " & pBranchCode & " and GL.OperatedByBranchCode = " & pBranchCode & " "
            Else
                tempCond = " and G.BranchCode Between " & pBranchCode & " and " & tBranchCode & " and GL.OperatedByBranchCode Between " & pBranchCode & " and " & tBranchCode & " "
            End If

            ' Any pInd other than 1 or 2 adds no nature condition.
            If pInd = 1 Then    'For Group I op. by branch
                tempCond &= " and G.AccountNature Between 12 and 21 "
            ElseIf pInd = 2 Then    'For Group I op. by HO
                tempCond &= " and G.AccountNature Between 22 and 31 "
            End If

            accessoper = "select distinct A.acno,A.name from Accounts A, " & tempTable & " G ,GLPL GL where A.acno=G.acno" & _
                         " and " & GetIsNullForSQL() & "(A.Status,0)<>9 and A.Authorised=0 and gl.acno = g.acno and gl.acno = a.acno  " & tempCond & " order by A.AcNo"
            mdt = OpenDataTable(accessoper)

            GetPointerAcListRep = mdt

        Catch exp As Exception
            mdt = Nothing
            GetPointerAcListRep = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists GL accounts (actype 1, basetype 1) of one nature, optionally narrowed to a single
    ''' account.
    ''' </summary>
    Public Function GetGLACNatureWise(ByVal pAcno As Double, _
                                      ByVal pAccountNature As Integer) As DataTable

        Dim mData As New DataTable
        Dim mstr As String = ""
        Try
            Dim condition As String
            ' When pAcno is 0 or less, condition stays Nothing, which concatenates as empty, so
            ' every account of that nature is returned.
            If pAcno > 0 Then
                condition = " And  g.acno = " & pAcno & " "
            End If
            If DBType = DataBaseTypeEnum.oracle Then
                mstr = "select  g.acno,a.Name,g.Accountnature from  glpl G,Accounts a " & _
                       " where g.Accountnature = " & pAccountNature & " " & _
                       " and g.acno = a.acno and a.actype = 1 and a.basetype = 1 " & condition & "  "
            Else
                mstr = "select  g.acno,a.Name,g.Accountnature, * from  glpl G,Accounts a " & _
                       " where g.Accountnature = " & pAccountNature & " " & _
                       " and g.acno = a.acno and a.actype = 1 and a.basetype = 1 " & condition & "  "
            End If
            mData = OpenDataTable(mstr, TableName)
            GetGLACNatureWise = (mData)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetGLACNatureWise", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the name of an account with actype 2 only, or an empty string when none matches.
    ''' </summary>
    Public Function GetOnlyAccName(ByVal dblAcNo As Double) As String
        Dim mdata As New DataTable
        Dim str As String
        Try
            str = "select name from accounts where acno=" & dblAcNo & " And  actype = 2"
            mdata = OpenDataTable(str, "accounts")
            If mdata.Rows.Count <> 0 Then
                GetOnlyAccName = mdata.Rows(0)("Name").ToString
            Else
                GetOnlyAccName = ""
            End If
        Catch exp As Exception
            mdata = Nothing
            Throw LANVOVEXError(exp, "GetOnlyAcName", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' GL accounts of the given account type that have no GlplHeadMapping row.
    ''' </summary>
    Public Function GetListHeadACNo(ByVal pType As Integer) As DataTable
        Dim mstrOptQ As String = ""

        Try
            mstrOptQ = " Select a.Acno , a.Name from Accounts a,GLPL G where a.basetype  = 1 " & _
                        "  and a.acno = g.acno and a.Actype = " & pType & " and a.acno not in (select Acno from GlplHeadMapping) "
            Return OpenDataTable(mstrOptQ, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListHeadACNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' True when a vault with status not 9 already has the same base type, type, currency and
    ''' branch; the currency is trimmed and compared upper-cased. Passing the record's own Code
    ''' excludes it, so editing vault 5 with Code 5 is not flagged against itself; Code 0 checks all
    ''' rows.
    ''' </summary>
    Public Function CheckRecord(ByRef VaultBaseType As Double, ByVal VaultType As Double, _
                                ByVal CurrencyCode As String, ByVal BranchCode As Double, _
                                Optional ByVal Code As Integer = 0) As Boolean
        Dim mstrOptQ As String = ""
        Dim mdataTable As DataTable
        Try
            mdataTable = New DataTable
            mstrOptQ = "Select Code from VaultMaster where VaultBaseType = " & VaultBaseType & _
            " and VaultType = " & VaultType & _
            " and UPPER(CurrencyCode) = '" & (CurrencyCode & "").Trim.ToUpper.Replace("'", "''") & "' and BranchCode = " & BranchCode & " and status <> 9 "
            If Code <> 0 Then
                mstrOptQ += " and Code <> " & Code & ""
            End If
            mdataTable = OpenDataTable(mstrOptQ, mdataTable)
            If mdataTable.Rows.Count <> 0 Then
                CheckRecord = True
            Else
                CheckRecord = False
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "CheckRecord", gModuleName)
        Finally
            mdataTable = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists GL accounts with status not 9 in one balance-sheet type, group and sub-group, with a
    ''' Checked column from the FX-policy or revaluation flag and null read as 0. The group must
    ''' share the account's balance-sheet type and the sub-group must belong to that group.
    ''' </summary>
    Public Function GetGLPLRevaluationMappingData(ByVal pBSType As Integer, ByVal pBSGroup As Integer, _
                                                  ByVal pBSSubGroup As Integer, ByVal pFxPolicy As Boolean) As DataTable
        Dim mstrOptQ As String = ""
        Try
            If pFxPolicy Then
                mstrOptQ = "select " + GetIsNullForSQL() + "(g.FxPolicyApplicable,0) as Checked,g.acno,a.name from glpl g "
            Else
                mstrOptQ = "select " + GetIsNullForSQL() + "(g.ReValuationApplicable,0) as Checked,g.acno,a.name from glpl g "
            End If
            mstrOptQ += " inner join BalanceSheetGroupMst bg " & _
                        " on bg.BalanceSheetType = g.BalanceSheetType " & _
                        " inner join BalanceSheetSubGroupMst bsg " & _
                        " on G.subgroupauto = bsg.auto " & _
                        " and bsg.GroupID = bg.Code " & _
                        " inner join accounts a " & _
                        " on G.ACNO = A.ACNO " & _
                        " WHERE(" + GetIsNullForSQL() + "(A.status, 0) <> 9)  and g.BalanceSheetType = " & pBSType & "  " & _
                        " and bg.Code = " & pBSGroup & "  and G.subgroupauto = " & pBSSubGroup & " "
            Return OpenDataTable(mstrOptQ)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetGLPLRevaluationMappingData", gModuleName)
        Finally
            mstrOptQ = ""
        End Try
    End Function
    ''' <summary>
    ''' Sets the chosen flag to 1 for accounts in pAllow and to 0 for those in pNotAllow. Each list
    ''' is comma-separated, with or without brackets, and is normalised by ToNumericInList; blank
    ''' lists are skipped and a non-numeric entry throws before its own statement runs.
    ''' </summary>
    Public Function SetGLPLRevaluation(ByVal pAllow As String, ByVal pNotAllow As String, ByVal pFxPolicy As Boolean) As Boolean
        Dim mstrOptQ As String = ""
        Try
            If pAllow.Trim <> "" Then
                mstrOptQ = "Update GLPL set " & IIf(pFxPolicy, "FxPolicyApplicable", "ReValuationApplicable") & " = 1 where AcNo in " & ToNumericInList(pAllow)
                ExecuteQuery(mstrOptQ, True)
            End If

            If pNotAllow.Trim <> "" Then
                mstrOptQ = "Update GLPL set " & IIf(pFxPolicy, "FxPolicyApplicable", "ReValuationApplicable") & " = 0 where AcNo in " & ToNumericInList(pNotAllow)
                ExecuteQuery(mstrOptQ, True)
            End If
            SetGLPLRevaluation = True
        Catch exp As Exception
            Throw LANVOVEXError(exp, "SetGLPLRevaluation", gModuleName)
        Finally
            mstrOptQ = ""
        End Try
    End Function
    ''' <summary>
    ''' Reads IsNonMonetaryAc; a missing row or null counts as 0, only 1 gives True and any other
    ''' value gives False.
    ''' </summary>
    Public Function IsNonMoneytaryGLPLAccount(ByVal pAcNo As Long) As Boolean
        Dim mstrOptQ As String = ""
        Dim mresult As Object
        Try
            mstrOptQ = "select IsNonMonetaryAc from GLPL where acno=" & pAcNo
            mresult = ExecuteScalar(mstrOptQ, True)
            If IsNothing(mresult) OrElse IsDBNull(mresult) Then mresult = 0
            IsNonMoneytaryGLPLAccount = IIf(mresult = 1, True, False)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "IsNonMoneytaryGLPLAccount", gModuleName)
        Finally
            mresult = Nothing
        End Try
    End Function

    ''' <summary>
    ''' One row per branch except 9999, with S.AcNo filled where the account is stopped for that
    ''' branch and null where access is allowed. A positive city code takes precedence over the zone
    ''' code; with neither, every branch is listed.
    ''' </summary>
    Public Function GetAccessAllowEntries(ByVal pAcNo As Long, ByVal pCityCode As Integer, ByVal pZoneCode As Integer) As DataTable
        Dim mdata As New Text.StringBuilder
        Try

            mdata.Append("Select B.Code,S.AcNo,S.BranchCode,B.AlphaCode From BranchMaster B Left Outer join StopAccountAccessForBranch S on b.code=s.branchcode and S.AcNo=" & pAcNo)
            mdata.Append(" Where b.code<>9999 ")
            If pCityCode > 0 Then
                mdata.Append(" and B.Code in (Select Code from BranchMaster where citycode=" & pCityCode & ") ")
            ElseIf pZoneCode > 0 Then
                mdata.Append(" and B.Code in (Select b.Code from BranchMaster b, cities c, Regions r " & _
                                " where b.citycode=c.code and c.Region=r.code and r.zone = " & pZoneCode & ") ")
            End If

            Return OpenDataTable(mdata.ToString)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetAccessAllowEntries", gModuleName)
        Finally
            If Not mdata Is Nothing Then
                mdata.Length = 0
                mdata = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Replaces the stop rows of one account within a city, a zone or everywhere with the rows of
    ''' pdt, and logs each change to ChangeHistory under one batch id. The order matters: snapshot
    ''' the old rows, delete them, write pdt, then compare snapshot and table to log both directions
    ''' of change.
    ''' </summary>
    Public Function UpdateAccessAllowEntries(ByVal pAcNo As Long, ByVal pCityCode As Integer, ByVal pZoneCode As Integer, ByRef pdt As DataTable, ByVal pOprId As Integer, ByVal pNodeId As Integer) As Boolean
        Dim mdata As New Text.StringBuilder
        Dim mqry As New Text.StringBuilder
        Dim mtmpTab As String
        Dim mResult As Integer
        Try

            Dim BR As New dRunningNumbers
            Dim brno As RunningNumbersEnum = RunningNumbersEnum.ChangeHistoryBatchId

            ' One batch id from the running-number source ties together every history row written
            ' by this call.
            mResult = BR.NextNumber(brno)

            ''insert old values in tmpTab for comparision
            If DBType = DataBaseTypeEnum.oracle Then
                ' Oracle keeps the snapshot in an ordinary table named by time of day; SQL Server
                ' uses a # table. Finally drops either.
                mtmpTab = "tmpStopAccess" & Now.ToString("hhmmssff")
                mqry.Append("Create Table " & mtmpTab & " as Select * from StopAccountAccessForBranch where acno=" & pAcNo)
            Else
                mtmpTab = "#tmpStopAccess" & Now.ToString("hhmmssff")
                mqry.Append("select * into " & mtmpTab & " from StopAccountAccessForBranch where acno=" & pAcNo)
            End If
            ' The snapshot and the delete below use the same city or zone scope, so the comparison
            ' covers exactly the rows being replaced.
            If pCityCode > 0 Then
                mqry.Append(" and BranchCode in (Select Code from BranchMaster where citycode=" & pCityCode & ")")
            ElseIf pZoneCode > 0 Then
                mqry.Append(" and BranchCode in (Select b.Code from BranchMaster b, cities c, Regions r " & _
                                " where b.citycode=c.code and c.Region=r.code and r.zone = " & pZoneCode & ")")
            End If
            ExecuteQuery(mqry.ToString)

            mdata.Append("Delete From StopAccountAccessForBranch Where AcNo=" & pAcNo)
            If pCityCode > 0 Then
                mdata.Append(" and BranchCode in (Select Code from BranchMaster where citycode=" & pCityCode & ")")
            ElseIf pZoneCode > 0 Then
                mdata.Append(" and BranchCode in (Select b.Code from BranchMaster b, cities c, Regions r " & _
                                " where b.citycode=c.code and c.Region=r.code and r.zone = " & pZoneCode & ")")
            End If

            ExecuteQuery(mdata.ToString)
            ' The table name is set so the update helper writes pdt's rows into the stop table.
            pdt.TableName = "StopAccountAccessForBranch"
            UpdateDataTableOpenConn(pdt)

            ''Insert into history table StopAccessForBranch changes 

            mqry.Length = 0
            ' Snapshot rows whose account is no longer stopped for that branch are logged as Stop
            ' to Allow, dated with that branch's working date; the operator id is also recorded as
            ' supervisor and rows are marked authorised.
            mqry.Append("insert into ChangeHistory (BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, newvalue, " & _
                         "NewDesc, Acno, DepositNumber, Corrdate, Operator, Supervisor, Authorised, FirstCode, SecondCode, " & _
                         "Node) Select 9999, " & mResult & ", 521 , 0 , 'Stop', 'Old Value : Stop', 'Allow' , " & _
                         "'New Value : Allow' , AcNo, 0, b.workingdate, " & pOprId & " as Operator, " & _
                         "" & pOprId & " as Supervisor, 1 as Authorised, a.acno as FirstCode, BranchCode as SecondCode, " & pNodeId & _
                         " from " & mtmpTab & " a,BranchMaster b where b.Code=a.BranchCode and a.acno not in (select b.acno from StopAccountAccessForBranch b where b.branchcode=a.branchcode)")
            ExecuteQuery(mqry.ToString)


            mqry.Length = 0
            ' Current stop rows whose account is missing from the snapshot for the same branch are
            ' logged as Allow to Stop.
            mqry.Append("insert into ChangeHistory (BranchCode, BatchId, TableCode, FieldCode, Oldvalue, OldDesc, newvalue, " & _
                         "NewDesc, Acno, DepositNumber, Corrdate, Operator, Supervisor, Authorised, FirstCode, SecondCode, " & _
                         "Node) Select 9999, " & mResult & ", 521 , 0 , 'Allow', 'Old Value : Allow', 'Stop' , " & _
                         "'New Value : Stop' , AcNo, 0, b.workingdate, " & pOprId & " as Operator, " & _
                         "" & pOprId & " as Supervisor, 1 as Authorised,  a.acno as FirstCode, BranchCode as SecondCode, " & pNodeId & _
                         " from StopAccountAccessForBranch a,BranchMaster b where b.Code=a.BranchCode and a.acno not in (select b.acno from " & mtmpTab & " b where b.branchcode=a.branchcode) ")
            ExecuteQuery(mqry.ToString)

            UpdateAccessAllowEntries = True
        Catch exp As Exception
            Throw LANVOVEXError(exp, "UpdateAccessAllowEntries", gModuleName)
        Finally
            ' Drops the snapshot and closes the connection on every exit.
            DropTableExist(mtmpTab, True)
            cnClose()
            If Not mdata Is Nothing Then
                mdata.Length = 0
                mdata = Nothing
            End If
            If Not mqry Is Nothing Then
                mqry.Length = 0
                mqry = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' True unless at least one stop row exists for the account and branch; a null or zero count
    ''' means access is allowed.
    ''' </summary>
    Public Function IsAccessAllowByBranch(ByVal pAcNo As Long, ByVal pBranchCode As Integer) As Boolean
        Dim mresult As Object
        Try
            mresult = ExecuteScalar("Select Count(*) From StopAccountAccessForBranch Where AcNo=" & pAcNo & " and BranchCode=" & pBranchCode, True)
            If Not mresult Is Nothing Then
                If IsDBNull(mresult) Then
                ElseIf mresult = 0 Then
                Else
                    IsAccessAllowByBranch = False
                    Exit Function
                End If
            End If
            IsAccessAllowByBranch = True
        Catch exp As Exception
            Throw LANVOVEXError(exp, "IsAccessAllowByBranch", gModuleName)
        Finally
            mresult = Nothing
        End Try
    End Function

    Public Function ValidInterBranchGlAcForReport(ByVal GLAcno As Int64) As Boolean
        Dim mqry As String = ""
        Try
            ' Adds three counts: matches on hoaccountnumber, matches on hoacforinterbranch, and
            ' type 1 RemitBrParameters rows with this accountcode. Example: a single
            ' hoaccountnumber match and nothing else gives 1, so True.
            mqry = "select  " & _
                    "(select count(*) from branchhoaccounts where hoaccountnumber=" & GLAcno & ") " & _
                    " +  (select count(*) from branchhoaccounts where hoacforinterbranch=" & GLAcno & ") " & _
                    " +  (select count(*) from RemitBrParameters where accountcode=" & GLAcno & " and type=1) "

            If (ExecuteScalar(mqry, True)) > 0 Then
                ValidInterBranchGlAcForReport = True
            Else
                ValidInterBranchGlAcForReport = False
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "ValidInterBranchGlAcForReport", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns OperatedByBranchCode and InterBranchAllowed with nulls read as 0; an unknown account
    ''' gives an empty table.
    ''' </summary>
    Public Function getIsGLPLInterBranchAc(ByVal dblAcno As Double) As DataTable
        Dim msqlstr As String
        Try
            msqlstr = "select " & GetIsNullForSQL() & "(OperatedByBranchCode,0) as OperatedByBranchCode," & _
                GetIsNullForSQL() & "(InterBranchAllowed,0) as InterBranchAllowed " & _
                    "from glpl  where acno = " + CStr(dblAcno)
            getIsGLPLInterBranchAc = OpenDataTable(msqlstr)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "getIsGLPLInterBranchAc", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Turns comma-separated text into invariant-culture numbers joined by commas. Example: " 3, 4
    ''' " gives "3,4". An empty or non-numeric entry throws FormatException, so blank input throws
    ''' too; because splitting comes first, "1,000" gives "1,0".
    ''' </summary>
    Private Shared Function ToNumericList(ByVal pList As String) As String
        Dim parts() As String = (pList & "").Split(","c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = Decimal.Parse(parts(i).Trim, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' Accepts "(1,2)" or "1,2" and returns "(1,2)", stripping one outer bracket pair before the
    ''' entries are checked.
    ''' </summary>
    Private Shared Function ToNumericInList(ByVal pList As String) As String
        Dim mList As String = (pList & "").Trim
        If mList.StartsWith("(") AndAlso mList.EndsWith(")") Then
            mList = mList.Substring(1, mList.Length - 2)
        End If
        Return "(" & ToNumericList(mList) & ")"
    End Function

    ''' <summary>
    ''' True when IsMonthlyIncomeGL is positive; a null value or missing row becomes empty text,
    ''' which Val reads as 0.
    ''' </summary>
    Public Function IsAccountMonthlyIncomeGL(ByVal pAcNo As Long) As Boolean
        Try
            Dim res As Object = ExecuteScalar("select IsMonthlyIncomeGL from GLPL where acno=" & pAcNo, True)
            If Val(res & "") > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAccountMonthlyIncomeGL", gModuleName)
        End Try
    End Function
End Class
