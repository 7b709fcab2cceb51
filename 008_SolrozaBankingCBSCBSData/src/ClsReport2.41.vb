' Builds Crystal Reports documents for banking reports by composing SQL text, running it through
' OpenDataTable and binding the resulting DataTable to a template loaded by
' clsCallReport.GetReport. Each public report method builds its filters and query string, logs the
' query through AddToLog, fetches rows, binds them to the template's first table, and then fills
' header text objects and toggles suppression inside an inner Try whose errors are ignored. Each
' method returns Nothing when the query finds no rows or the template fails to load.
' GetInternetTranIDWiseRep and GetLoanInterestRegister also report through a ByRef Boolean whether
' rows were found. GetSubQueryForLang supplies a language-aware lookup subquery for joined
' description tables, and the four properties pass straight through to the gbl-prefixed fields.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.OleDb
Imports System.data.OracleClient
Imports System.Configuration
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Sums TransactionAmount from dailydepositTransaction per agent for an account-number range
    ''' and a transaction-date range, optionally for one currency, and returns the loaded report or
    ''' Nothing.
    ''' </summary>
    Public Function getAgentFDSummaryReport(ByVal dblStAcNo As Long, ByVal dblEnAcNo As Long, ByVal varStDate As Date, ByVal varEnDate As Date, ByVal varMatStDate As Date, ByVal varMatEnDate As Date, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mCurrencyCode As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim vRep As clsCallReport
        Dim dt As New DataTable
        Dim mCmdText As String = ""
        Dim TDDtl As String
        Dim BranchCode As String
        vRep = New clsCallReport

        ' Both strings start empty so that later concatenation works when no branch filter or
        ' title suffix is added.
        BranchCode = ""
        TDDtl = ""

        Try
            getAgentFDSummaryReport = Nothing

            ' A branch other than HOBRANCHCODE is limited to its own agents, while HOBRANCHCODE
            ' sees all branches.
            If mBranchCode <> HOBRANCHCODE Then
                BranchCode = " and a.branchcode =" & mBranchCode
            End If

            ' The account range is always appended as bare numbers, so 1001 and 1500 give " and
            ' b.acno between 1001 and  1500". BranchCode therefore always begins with " and" and
            ' can be placed straight after the WHERE conditions.
            BranchCode = BranchCode & " and b.acno between " & dblStAcNo & " and  " & dblEnAcNo

            ' The template is loaded before any query runs. If loading fails, control jumps to
            ' ExitTag and the Nothing set above is returned.
            If vRep.GetReport(267, RptFileTypeEnum.PDF, True) = False Then GoTo ExitTag

            ' TDDtl is still empty here, so the title becomes the fixed text plus a trailing
            ' space, followed by the date range added next.
            TDDtl = "Agent Wise FD Summary Report " & TDDtl

            TDDtl = TDDtl & " And For the Date From : " & GetDateStringForSQL(varStDate, False) & " To " & GetDateStringForSQL(varEnDate, False)

            ' Joins agents to their deposit transactions on code and branch, then to the account
            ' and its account type, where the currencies must match case-insensitively. Commission
            ' is a constant 0 column, and BETWEEN makes both dates inclusive.
            mCmdText = "select a.code as AgentCode,a.AgentName,a.AccountCode,sum(TransactionAmount) as Amt,0 as Commission,At.AlphaCode,At.CurrencyCode " & _
                        " from dailyAgent a,dailydepositTransaction b,AccountType at,Accounts ac  " & _
                        " Where a.Code = b.AgentCode And a.branchcode = b.branchcode and b.acno =ac.acno and at.Code = ac.Actype and UPPER(at.CurrencyCode) = UPPER(ac.CurrencyCode) and  " & _
                        "b.transactiondate between '" & GetDateStringForSQL(varStDate, False) & "' and '" & GetDateStringForSQL(varEnDate, False) & "' "

            ' An empty mCurrencyCode means all currencies. Any quote in the value is doubled, so
            ' O'X becomes 'O''X' and stays one literal.
            If (mCurrencyCode <> "") Then
                mCmdText = mCmdText & " and UPPER(at.currencycode) ='" & Replace(mCurrencyCode.ToUpper, "'", "''") & "' "
            End If

            ' Grouping includes a.branchcode, so the same agent code in two branches yields two
            ' rows, each with its own Amt total.
            mCmdText = mCmdText & BranchCode & " group by a.branchcode,a.code,a.agentName,a.AccountCode,At.AlphaCode,At.CurrencyCode "
            ' Rows are ordered by account type alpha code and currency, so the report can group on
            ' them.
            mCmdText = mCmdText & " order by At.AlphaCode,At.CurrencyCode "

            dt = New DataTable
            AddToLog("getAgentFDSummaryReport", mCmdText)
            dt = OpenDataTable(mCmdText, "", True)

            ' With zero rows, execution falls through to ExitTag, so this path and a failed
            ' template load both return Nothing.
            If dt.Rows.Count > 0 Then
                Try

                    ' The report's first database table takes its data from the query result, so
                    ' the report fields must match the selected column aliases.
                    vRep.m_Report.Database.Tables(0).SetDataSource(dt)

                    CType(vRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(vRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = TDDtl
                    CType(vRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid

                    ' Text9 in the second header section and the commission1 detail field are
                    ' hidden, since the Commission column is always 0.
                    vRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(2).ReportObjects.Item("Text9").ObjectFormat.EnableSuppress = True

                    vRep.m_Report.ReportDefinition.Areas("DetailsArea1").Sections(1).ReportObjects.Item("commission1").ObjectFormat.EnableSuppress = True

                Catch ex2 As Exception

                End Try
                ' The report is returned even if any header change above failed, because ex2 is
                ' caught and ignored.
                getAgentFDSummaryReport = vRep.m_Report
                dt = Nothing
                vRep = Nothing

                Exit Function
            End If

ExitTag:
            Exit Function

        Catch ex As Exception
            ' Errors outside the inner Try are wrapped by LANVOVEXError with this method's name
            ' and rethrown.
            Throw LANVOVEXError(ex, "getAgentFDSummaryReport", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Wraps the text in single quotes and replaces each carriage return with '+Chr(13)+', then
    ''' drops line feeds. For example, A, CR, LF, B becomes 'A'+Chr(13)+'B'.
    ''' </summary>
    Private Function getlinebreak(ByVal strString As String) As String
        Dim strResult As String
        strResult = "'" & Replace(strString, Chr(13), "'+Chr(13)+'") & "'"
        strResult = Replace(strResult, Chr(10), "")
        getlinebreak = strResult
    End Function

#Region "Properties"

    ''' <summary>
    ''' Code to get or set branch name
    ''' </summary>
    Property gBranchName() As String

        Get
            ' Each of these four properties only reads or assigns its matching gbl field, so a
            ' value set here is what the getter and any other reader of that field see next.
            gBranchName = gblBranchName
        End Get
        Set(ByVal value As String)
            gblBranchName = value
        End Set
    End Property
    ''' <summary>
    ''' Code to get or set branch city
    ''' </summary>
    Property gBranchCity() As String
        Get
            gBranchCity = gblBranchCity
        End Get
        Set(ByVal value As String)
            gblBranchCity = value
        End Set
    End Property
    ''' <summary>
    ''' Code to get or set bankname
    ''' </summary>
    Property gBankName() As String
        Get
            gBankName = gblBankName
        End Get
        Set(ByVal value As String)
            gblBankName = value
        End Set
    End Property
    ''' <summary>
    ''' Code to get or set branchState
    ''' </summary>
    Property gBranchState() As String
        Get
            gBranchState = gblBranchState
        End Get
        Set(ByVal value As String)
            gblBranchState = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Lists authorised, non-cancelled rows of type 11 for one scroll date, optionally for one
    ''' currency. blndata is set to True when the report is returned and to False when no rows are
    ''' found.
    ''' </summary>
    Public Function GetInternetTranIDWiseRep(ByRef blndata As Boolean, ByVal pFromCurrency As String, ByVal mScrollDate As Date, ByVal intTranOpt As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mReport As New clsCallReport
        Dim mRecTable As String = ""

        Dim MTxnTableDtls As New DataTable
        Dim BranchCode As String
        Dim CurrencyDtl As String
        Dim CurrencyDtl1 As String
        Dim mTbName As String
        BranchCode = ""
        CurrencyDtl = ""
        CurrencyDtl1 = ""

        Try
            GetInternetTranIDWiseRep = Nothing

            ' "ALL" in any letter case turns the currency filter off. CurrencyDtl uses alias a for
            ' the outer query, and CurrencyDtl1 is unaliased for the option 2 inner subquery.
            If UCase(pFromCurrency) <> "ALL" Then
                CurrencyDtl = " and UPPER(a.CurrencyCode) = '" & Replace(pFromCurrency.ToUpper, "'", "''") & "'"
                CurrencyDtl1 = " and UPPER(currencycode) = '" & Replace(pFromCurrency.ToUpper, "'", "''") & "'"
            End If

            If intTranOpt = 1 Then
                ' Only a scroll date equal to the working date reads DailyTransactions. Any other
                ' date reads MonthlyTransactions.
                If mScrollDate <> mWorkingDate Then
                    mTbName = "MonthlyTransactions"
                    ' The function named by GetIsNullForSQL makes a null status count as 0. Rows
                    ' with a nonzero fritransindicator or a listed vouchertakenfrom value are
                    ' excluded. Operator and supervisor are empty placeholder columns.
                    mRecTable = " select 0 as DepartmentStatus, a.Auto as recno,a.TDBatchNumber, a.acno,b.name,a.Particulars," & _
                    "a.amount ,  '' Operator ,'' supervisor,a.CurrencyCode as tCurrency, " & _
                    " b.currencycode as aCurrency,a.currencyamount,a.crdr  from  " & mTbName & " a, " & _
                    "Accounts b Where a.acno = b.acno and  " & GetIsNullForSQL() & "(a.status,0) = 0 And a.Authorised = 1 " & _
                    " and a.TrnDate =  '" & GetDateStringForSQL(mScrollDate, False) & "' and a.actype= b.actype " & _
                    " and (a.fritransindicator is null or a.fritransindicator = 0)  and a.vouchertakenfrom not in (191,192,195,201) " & _
                    " and a.type=11 " & CurrencyDtl

                Else
                    mRecTable = " select 0 as DepartmentStatus, a.Auto as recno,a.TDBatchNumber, a.acno,b.name,a.Particulars," & _
                                 "a.amount ,  '' Operator ,'' supervisor,a.CurrencyCode as tCurrency, " & _
                                 " b.currencycode as aCurrency,a.currencyamount,a.crdr  from DailyTransactions a, Accounts b " & _
                                 " Where a.acno = b.acno and " & GetIsNullForSQL() & "(a.status,0) = 0 And a.Authorised = 1 " & _
                                 " and a.TrnDate =  '" & GetDateStringForSQL(mScrollDate, False) & "' and a.actype= b.actype " & _
                                 " and (a.fritransindicator is null or a.fritransindicator = 0)  and a.vouchertakenfrom not in (191,192,195,201)" & _
                                 " and a.type=11 " & CurrencyDtl
                End If
            End If

            ' Option 2 first finds the distinct batch numbers whose transactioncode is this branch
            ' but differs from their own branchcode, with fundstrf=1, authorised, status 0 and an
            ' account in BranchHoAccounts. It then returns every authorised type 11 row in those
            ' batches for the scroll date.
            If intTranOpt = 2 Then
                If mScrollDate <> mWorkingDate Then
                    mTbName = "MonthlyTransactions"
                    mRecTable = "select 0 as DepartmentStatus, a.TrnDate ,a.Auto as recno,a.TDBatchNumber, a.acno,b.name,a.Particulars," & _
                                   "a.amount ,  '' Operator ,'' supervisor,a.CurrencyCode as tCurrency, b.currencycode as aCurrency,a.currencyamount, a.crdr" & _
                                   " from " & mTbName & " a ,  Accounts b, (select distinct tdbatchnumber from " & mTbName & _
                                   " where transactioncode= " & mBranchCode & _
                                   " and transactioncode<>branchcode" & _
                                   " and fundstrf=1 and authorised=1 " & _
                                   " and " & GetIsNullForSQL() & "(status,0)=0 and trndate='" & GetDateStringForSQL(mScrollDate, False) & "'" & CurrencyDtl1 & _
                                   " and acno in (select Hoaccountnumber from BranchHoAccounts ))c" & _
                                   " where a.tdbatchnumber=c.tdbatchnumber and   a.type=11 and a.acno=b.acno and a.actype=b.actype and a.Authorised = 1 and " & GetIsNullForSQL() & "(a.status,0)=0 and a.TrnDate =  '" & GetDateStringForSQL(mScrollDate, False) & "' and a.actype= b.actype   " & CurrencyDtl & " "
                Else
                    mRecTable = "select 0 as DepartmentStatus, a.TrnDate ,a.Auto as recno,a.TDBatchNumber, a.acno,b.name,a.Particulars," & _
                                  "a.amount ,  '' Operator ,'' supervisor,a.CurrencyCode as tCurrency, b.currencycode as aCurrency,a.currencyamount,a.crdr " & _
                                  " from dailytransactions a ,  Accounts b, (select distinct tdbatchnumber from dailytransactions" & _
                                  " where transactioncode= " & mBranchCode & _
                                  " and transactioncode<>branchcode and fundstrf=1 and authorised=1 and " & GetIsNullForSQL() & "(status,0)=0 " & CurrencyDtl1 & _
                                  " and acno in (select Hoaccountnumber from BranchHoAccounts ))c" & _
                                  " where a.tdbatchnumber=c.tdbatchnumber and a.acno=b.acno  and a.actype=b.actype and a.Authorised = 1 and " & GetIsNullForSQL() & "(a.status,0)=0 and  a.type=11 and a.TrnDate =  '" & GetDateStringForSQL(mScrollDate, False) & "' and a.actype= b.actype   " & CurrencyDtl & ""
                End If
            End If

            ' A branch other than HOBRANCHCODE is filtered on branchcode for option 1 and on
            ' TransactionCode otherwise. The filter follows the currency condition in the outer
            ' WHERE.
            If mBranchCode <> HOBRANCHCODE Then
                If intTranOpt = 1 Then
                    mRecTable = mRecTable & " and a.branchcode=" & mBranchCode
                Else
                    mRecTable = mRecTable & " and a.TransactionCode =" & mBranchCode
                End If

            End If

            ' Ordering by batch, then crdr descending, then Auto keeps each batch's entries
            ' together in a stable order.
            mRecTable = mRecTable & " order by a.tdbatchnumber,a.crdr desc,a.auto "

            AddToLog("GetInternetTranIDWiseRep", mRecTable)

            MTxnTableDtls = OpenDataTable(mRecTable, "", True)

            ' When there are no rows, the template is never loaded and the caller gets Nothing
            ' with blndata False.
            If MTxnTableDtls.Rows.Count <= 0 Then
                blndata = False
                GetInternetTranIDWiseRep = Nothing
                Exit Function
            End If

            ' If the template fails to load, Nothing is returned and blndata keeps whatever value
            ' the caller passed in.
            If mReport.GetReport(9010, RptFileTypeEnum.PDF, True) Then
                mReport.m_Report.Database.Tables(0).SetDataSource(MTxnTableDtls)

                Try
                    CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & "/" & terminalid
                    ' The header is stamped with the server's current date and time, for example
                    ' 05/03/2024 and 14:07.
                    CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")

                Catch ex As Exception
                End Try

                ' The success path jumps to ExitTag3, which sets the flag and returns the report.
                GoTo ExitTag3
            Else
                GetInternetTranIDWiseRep = Nothing
                Exit Function
            End If

ExitTag3:
            blndata = True
            GetInternetTranIDWiseRep = mReport.m_Report
            MTxnTableDtls = Nothing
            mReport = Nothing

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInternetTranIDWiseRep", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists InterestMaster entries applied within a date range for accounts in a number range and
    ''' branch. mIntOption 1 shows credits (intnature above 2), 2 shows debits (intnature 1 or 2,
    ''' labelled Debit or Penal), and 3 shows both. The optional twentyFrom and twentyTo restrict
    ''' the list to a TwentyPoint code range.
    ''' </summary>
    Public Function GetLoanInterestRegister(ByRef blnData As Boolean, ByVal dblLStAcno As Double, ByVal dblLEndAcno As Double, ByVal vrLStDate As Date, ByVal vrLEndDate As Date, ByVal mWorkingDate As Date, ByVal mBranchID As Integer, ByVal mUserID As String, ByVal mTerminalID As Integer, ByVal mIntOption As Integer, ByVal mIncludeClose As Boolean, ByVal mDetail As Boolean, ByVal mIncludeZero As Boolean, Optional ByVal twentyFrom As String = "", Optional ByVal twentyTo As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim vRep As New clsCallReport
        Dim mCmdText As String = ""
        Dim vTbl As New DataTable
        Dim mEndCmd As String
        Dim vlanguageCode As String
        Try
            vlanguageCode = ""
            ' The current UI culture name, such as en-US, selects the description language for the
            ' TwentyPoint join.
            Dim CI As System.Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
            vlanguageCode = CI.TextInfo.CultureName


            GetLoanInterestRegister = Nothing

            If mIntOption = 1 Then
                ' The TwentyPoint columns are used only when both bounds are given. Otherwise
                ' empty tpcode and tpDesc columns keep the same column set for the report.
                If twentyFrom <> String.Empty And twentyTo <> String.Empty Then
                    ' An intnature of 3 with Amount 40 gives Credit 40 and a Debit of 0. Under
                    ' option 2, an intnature of 2 with Amount 40 gives Debit 40 and the type
                    ' Penal.
                    mCmdText = "Select TwentyPoint.code tpcode,TwentyPoint.descr tpDesc,a.actype,at.alphacode, " & " a.acno, a.name, m.EffDate as Trndate, case when m.Intnature Not in (1,2) then 'Credit' when m.intnature = 1 then 'Debit' else 'Penal' end Type," & " case When m.intnature > 2 then m.Amount else 0 end Credit, 0 as Debit "
                Else
                    mCmdText = "Select '' tpcode,'' tpDesc,a.actype,at.alphacode, " & " a.acno, a.name, m.EffDate as Trndate, case when m.Intnature Not in (1,2) then 'Credit' when m.intnature = 1 then 'Debit' else 'Penal' end Type," & " case When m.intnature > 2 then m.Amount else 0 end Credit, 0 as Debit "
                End If

                ' mEndCmd closes the derived table opened by the wrapper added when zero rows are
                ' excluded, and drops rows whose shown amount is 0.
                mEndCmd = " ) x where x.Credit <> 0 order by x.Acno , x.TrnDate"
            ElseIf mIntOption = 2 Then
                If twentyFrom <> String.Empty And twentyTo <> String.Empty Then
                    mCmdText = "Select TwentyPoint.code tpcode,TwentyPoint.descr tpDesc,a.actype,at.alphacode, " & " a.acno, a.name, m.EffDate as Trndate,case when m.Intnature Not in (1,2) then 'Credit' when m.intnature = 1 then 'Debit' else 'Penal' end Type, case When m.intnature in (1,2) then m.Amount else 0 end Debit, 0 as Credit"
                Else
                    mCmdText = "Select '' tpcode,'' tpDesc,a.actype,at.alphacode, " & " a.acno, a.name, m.EffDate as Trndate,case when m.Intnature Not in (1,2) then 'Credit' when m.intnature = 1 then 'Debit' else 'Penal' end Type, case When m.intnature in (1,2) then m.Amount else 0 end Debit, 0 as Credit"
                End If

                mEndCmd = " ) x where x.Debit <> 0 order by x.Acno , x.TrnDate"
            ElseIf mIntOption = 3 Then
                If twentyFrom <> String.Empty And twentyTo <> String.Empty Then
                    mCmdText = "Select TwentyPoint.code tpcode,TwentyPoint.descr tpDesc,a.actype,at.alphacode," & " a.acno, a.name, m.EffDate as Trndate, case when m.Intnature Not in (1,2) then 'Credit' when m.intnature = 1 then 'Debit' else 'Penal' end Type," & " case When m.intnature in (1,2) then m.Amount else 0 end Debit, case When m.intnature > 2 then m.Amount else 0 end Credit"
                Else
                    mCmdText = "Select  '' tpcode,'' tpDesc,a.actype,at.alphacode," & " a.acno, a.name, m.EffDate as Trndate, case when m.Intnature Not in (1,2) then 'Credit' when m.intnature = 1 then 'Debit' else 'Penal' end Type," & " case When m.intnature in (1,2) then m.Amount else 0 end Debit, case When m.intnature > 2 then m.Amount else 0 end Credit"
                End If

                mEndCmd = " ) x where x.Debit <> 0 or x.Credit <> 0 order by x.Acno , x.TrnDate"
            End If

            ' Clear balance and the highest Rate1 with ratetype 2 are fetched per account as
            ' scalar subqueries.
            mCmdText = mCmdText & ",(select clearbalance from accountmaster where acno=a.acno) clearbalance, " _
                & "(select max(Rate1) from IntRatemaster where ratetype=2 and acno=a.acno) intrate "
            ' The left join keeps accounts with no interest entry in the period. The CASE
            ' expressions give those accounts 0 amounts, so the mEndCmd filter removes them unless
            ' mIncludeZero is True.
            mCmdText = mCmdText & " from Accounts a left outer join InterestMaster m on a.acno = m.acno and m.IntApplydate between '" _
                & GetDateStringForSQL(vrLStDate, False) & "' and '" & GetDateStringForSQL(vrLEndDate, False) & "' left outer join Accounttype at on  at.code = a.actype "

            ' The inner joins keep only accounts that have an AccountCodes row whose TwentyPoint
            ' code resolves through the language subquery.
            If twentyFrom <> String.Empty And twentyTo <> String.Empty Then
                mCmdText = mCmdText & " inner join AccountCodes ac on ac.Acno = a.Acno "
                mCmdText = mCmdText & " inner join " & GetSubQueryForLang("TwentyPoint ", vlanguageCode) & " on TwentyPoint.code = ac.TwentyPoint "
            End If


            ' The branch filter here always applies, with no HOBRANCHCODE exception.
            mCmdText = mCmdText & " where a.acno between " & dblLStAcno & " and " & dblLEndAcno & " and a.branchcode =" & mBranchID & ""

            If twentyFrom <> String.Empty And twentyTo <> String.Empty Then
                ' Val turns "5" and "12" into between 5 and 12. Text that does not start with a
                ' number gives 0.
                mCmdText = mCmdText & " and TwentyPoint.code between  " & Val(twentyFrom) & " and " & Val(twentyTo) & ""
            End If

            ' Accounts with status 9 are left out unless mIncludeClose is True. A null status
            ' counts as 0.
            If mIncludeClose = False Then
                mCmdText = mCmdText & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
            End If

            ' When zero rows are excluded, the whole query becomes "Select * from ( ... ) x where
            ' ...", ordered by account and date. When they are kept, the rows are ordered by
            ' IntApplyDate instead.
            If mIncludeZero = False Then
                mCmdText = "Select * from ( " & mCmdText & mEndCmd
            Else
                mCmdText = mCmdText & " order by m.IntApplyDate"
            End If

            AddToLog("GetLoanInterestRegister", mCmdText)

            vTbl = OpenDataTable(mCmdText, "", True)

            If vTbl.Rows.Count <= 0 Then
                blnData = False
                GetLoanInterestRegister = Nothing
                Exit Function
            End If

            If vRep.GetReport(10105, RptFileTypeEnum.PDF, True) Then
                vRep.m_Report.Database.Tables(0).SetDataSource(vTbl)
                Try
                    CType(vRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(vRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserID & "/" & mTerminalID
                    CType(vRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects.Item("text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")

                    CType(vRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Interest Report From A/c No " & dblLStAcno & " To " & dblLEndAcno & " For The Period " & vrLStDate.ToString("dd/MM/yyyy") & " To " & vrLEndDate.ToString("dd/MM/yyyy")

                    ' When mDetail is False, the detail section is hidden and only grouped and
                    ' total sections print.
                    If mDetail = False Then
                        vRep.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                    Else
                        vRep.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                    End If

                    ' All debit, credit and total objects are shown first, so each call starts
                    ' from a known state. Option 1 then hides the debit and total objects, option
                    ' 2 hides the credit and total objects, and option 3 leaves all of them
                    ' visible.
                    vRep.m_Report.ReportDefinition.ReportObjects("Text7").ObjectFormat.EnableSuppress = False
                    vRep.m_Report.ReportDefinition.ReportObjects("Debit1").ObjectFormat.EnableSuppress = False

                    vRep.m_Report.ReportDefinition.ReportObjects("SumOfDebit1").ObjectFormat.EnableSuppress = False
                    vRep.m_Report.ReportDefinition.ReportObjects("SumOfDebit2").ObjectFormat.EnableSuppress = False

                    vRep.m_Report.ReportDefinition.ReportObjects("Text6").ObjectFormat.EnableSuppress = False
                    vRep.m_Report.ReportDefinition.ReportObjects("Credit1").ObjectFormat.EnableSuppress = False
                    vRep.m_Report.ReportDefinition.ReportObjects("SumOfCredit1").ObjectFormat.EnableSuppress = False
                    vRep.m_Report.ReportDefinition.ReportObjects("SumOfCredit2").ObjectFormat.EnableSuppress = False

                    vRep.m_Report.ReportDefinition.ReportObjects("Text2").ObjectFormat.EnableSuppress = False
                    vRep.m_Report.ReportDefinition.ReportObjects("mTotal1").ObjectFormat.EnableSuppress = False
                    vRep.m_Report.ReportDefinition.ReportObjects("SumOfmTotal1").ObjectFormat.EnableSuppress = False
                    vRep.m_Report.ReportDefinition.ReportObjects("SumOfmTotal2").ObjectFormat.EnableSuppress = False

                    If mIntOption = 1 Then
                        vRep.m_Report.ReportDefinition.ReportObjects("Text7").ObjectFormat.EnableSuppress = True
                        vRep.m_Report.ReportDefinition.ReportObjects("Debit1").ObjectFormat.EnableSuppress = True
                        vRep.m_Report.ReportDefinition.ReportObjects("SumOfDebit1").ObjectFormat.EnableSuppress = True
                        vRep.m_Report.ReportDefinition.ReportObjects("SumOfDebit2").ObjectFormat.EnableSuppress = True
                        vRep.m_Report.ReportDefinition.ReportObjects("Text2").ObjectFormat.EnableSuppress = True
                        vRep.m_Report.ReportDefinition.ReportObjects("mTotal1").ObjectFormat.EnableSuppress = True
                        vRep.m_Report.ReportDefinition.ReportObjects("SumOfmTotal1").ObjectFormat.EnableSuppress = True
                        vRep.m_Report.ReportDefinition.ReportObjects("SumOfmTotal2").ObjectFormat.EnableSuppress = True
                    ElseIf mIntOption = 2 Then
                        vRep.m_Report.ReportDefinition.ReportObjects("Text6").ObjectFormat.EnableSuppress = True
                        vRep.m_Report.ReportDefinition.ReportObjects("Credit1").ObjectFormat.EnableSuppress = True
                        vRep.m_Report.ReportDefinition.ReportObjects("SumOfCredit1").ObjectFormat.EnableSuppress = True
                        vRep.m_Report.ReportDefinition.ReportObjects("SumOfCredit2").ObjectFormat.EnableSuppress = True
                        vRep.m_Report.ReportDefinition.ReportObjects("Text2").ObjectFormat.EnableSuppress = True
                        vRep.m_Report.ReportDefinition.ReportObjects("mTotal1").ObjectFormat.EnableSuppress = True
                        vRep.m_Report.ReportDefinition.ReportObjects("SumOfmTotal1").ObjectFormat.EnableSuppress = True
                        vRep.m_Report.ReportDefinition.ReportObjects("SumOfmTotal2").ObjectFormat.EnableSuppress = True
                    End If

                Catch ex As Exception
                End Try
                GoTo ExitReport
            Else
                GetLoanInterestRegister = Nothing
                Exit Function
            End If

ExitReport:
            ' The report is reached only after a successful template load, so blnData is True
            ' exactly when a document is returned.
            blnData = True
            GetLoanInterestRegister = vRep.m_Report
            vTbl = Nothing
            vRep = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanInterestRegister", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Appends a query to a log file, but only when MQuery equals "Query".
    ''' </summary>
    Private Sub AddToLog(ByVal pFunctionName As String, _
            ByVal pQuery As String)

        Dim FileNo As Short
        Dim ErrFilePath As String

        If MQuery <> "Query" Then Exit Sub
        FileNo = FreeFile()

        ' The folder comes from the QueryType app setting, mapped through the current HttpContext,
        ' so this needs a web request context. The folder is created if it does not exist.
        ErrFilePath = System.Web.HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("QueryType"))

        If Directory.Exists(ErrFilePath) = True Then

        Else
            Dim di As DirectoryInfo = Directory.CreateDirectory(ErrFilePath)
        End If

        ' Each call opens ClsReport2.log for append under a free file number, writes a separator,
        ' the time, the function name and the query, and then closes the file.
        FileOpen(FileNo, ErrFilePath & "\ClsReport2.log", OpenMode.Append)

        PrintLine(FileNo, "--------" & vbNewLine & Now() & vbNewLine & pFunctionName & vbNewLine & pQuery)

        FileClose(FileNo)

    End Sub

    ''' <summary>
    ''' Returns a derived table with Code and Descr columns, aliased with the given table name so
    ''' callers can keep writing TableName.code. Descr comes from the row whose LangID matches the
    ''' requested language and falls back to the EN-US row's Descr.
    ''' </summary>
    Private Function GetSubQueryForLang(ByVal TableName As String, ByVal LangCode As String) As String

        ' An empty or null table name yields an empty string. Otherwise the name is trimmed, so
        ' "TwentyPoint " becomes "TwentyPoint" in both the FROM clause and the alias.
        If String.IsNullOrEmpty(TableName) Then
            Return ""
        Else
            TableName = TableName.Trim
        End If

        ' A null, empty or blank language code falls back to en-US. It is then uppercased, so
        ' fr-fr and FR-FR both match LangID FR-FR.
        If String.IsNullOrEmpty(LangCode) Then
            LangCode = "en-US"
        End If
        If LangCode.Trim = "" Then
            LangCode = "en-US"
        End If

        LangCode = LangCode.Trim.ToUpper

        Return "(SELECT a.Code as Code," & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr FROM " & _
                    TableName & " a LEFT OUTER JOIN " & TableName & " b ON a.Code=b.Code AND UPPER(b.LangID)='" & LangCode & "' " & _
                    "WHERE UPPER(a.LangID)='EN-US') " & TableName
    End Function

End Class
