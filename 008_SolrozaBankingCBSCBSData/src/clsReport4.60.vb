' Builds Crystal Reports documents for four registers: a loss-loan register that splits each
' loan's outstanding principal into good and bad parts using its repayment schedule, an interest
' rate change report from a caller-supplied table, a term deposit statement with transaction, lien
' and nominee subreports, and an ATM reconciliation list. Each function loads a numbered layout
' through clsCallReport.GetReport, fills DataTables from SQL built out of its arguments, binds
' them to the report's tables, writes header text objects and returns the report. The ByRef flag
' tells the caller whether rows were found. Exceptions that reach a function's outer handler are
' rethrown wrapped by LANVOVEXError with that function's name.
Option Strict Off
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Utilities.CBSFunctions

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Classifies every loan account with outstanding principal as of mDate and returns report
    ''' 10194. Total holds the outstanding amount, Bad holds the part judged lost, and Good holds
    ''' the remainder. It returns Nothing with blnData False when no account qualifies.
    ''' </summary>
    Public Function GetLossLoanReg(ByRef blnData As Boolean, ByVal mDate As Date, _
                                ByVal loanType As Short, ByVal Category As Short, ByVal reportType As Short, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mCriteria As String
        Dim IsNotDefaulterFlag As Boolean
        Dim Days As Long
        Dim LossAmount As Double
        Dim dr As DataRow
        Dim irr As DataRow
        Dim dt As DataTable
        Dim dtData As DataTable
        Dim repTable As String
        Dim RecovAmt As Double
        Dim ClsRep As clsCallReport
        Dim RecPrinciple As Double
        Dim StrTrn As String = "", StrDepAc As String = ""
        Dim dtRecPrinciple As DataTable
        ' Appending the terminal id gives each terminal its own work-table name. The Finally block
        ' drops this table on every exit path.
        repTable = "tmpLossLoan" & terminalid
        ClsRep = New clsCallReport
        RecovAmt = 0
        LossAmount = 0
        RecPrinciple = 0
        Dim LoanSactAmount As Double = 0
        Dim loanaccbals As Double
        Days = 0
        loanaccbals = 0
        dt = New DataTable
        dtData = New DataTable
        dtRecPrinciple = New DataTable
        IsNotDefaulterFlag = False
        Try

            ' The head-office branch sees every branch. Any other branch is limited to its own
            ' accounts.
            If Not mbranchcode = HOBRANCHCODE Then
                mCriteria = mCriteria & mCriteria & " and a.branchcode = " & mbranchcode
            End If

            'New Code to involve Sanction Amount

            StrDepAc = "select a.AcNo,A.Name,a.Actype,AT.AccountName as LoanTypeName, (" & GetIsNullForSQL() & "(LA.LoanSactioned,0) - " & GetIsNullForSQL() & "(TR.RecPriciple,0)) Total," & GetIsNullForSQL() & "(TR.RecPriciple,0) RecPrinciple from accounts a " & _
                    "left outer join (select sum(Amount) LoanSactioned,acno from limitaccount l where " & GetIsNullForSQL() & "(Status,0) <> 9 and (select Openingdate from accounts where l.acno=acno) <= '" & GetDateStringForSQL(mDate, False) & "' group by acno) LA " & _
                    "on A.Acno = La.Acno " & _
                    " left outer join (select sum(RecPrinciple) RecPriciple,acno from trnloandetails where " & GetIsNullForSQL() & "(Status,0) =0 and trndate<='" & mDate.ToString(GetSQLDateFormatString(False)) & "' group by acno) TR on A.Acno = TR.Acno,Accounttype AT " & _
                    " where a.Actype = AT.Code " & _
                    "and A.Basetype = 5 and  (" & GetIsNullForSQL() & "(a.Status,0) <> 9 and a.openingdate <= '" & GetDateStringForSQL(mDate, False) & "' or (a.closingdate > '" & GetDateStringForSQL(mDate, False) & "' and " & GetIsNullForSQL() & "(a.Status,0) = 9)) " & _
                    " and (" & GetIsNullForSQL() & "(LA.LoanSactioned,0) - " & GetIsNullForSQL() & "(TR.RecPriciple,0)) > 0 "

            ' The query above selects loan accounts (Basetype 5) that were open on mDate, meaning
            ' not closed, or closed only after mDate. It sums sanctioned limits and recovered
            ' principal up to mDate and keeps only accounts where sanction minus recovery is above
            ' zero. A loanType of 0 means all loan types.
            If Not loanType = 0 Then
                StrDepAc += " and at.code=" & loanType
            End If
            StrDepAc += mCriteria
            dt = OpenDataTable(StrDepAc, "", True)

            ' The column layout matches the row fields filled below. Only the type names differ
            ' between Oracle and the other engine.
            If DBType = DataBaseTypeEnum.ORACLE Then
                StrDepAc = "CREATE TABLE [" & repTable & "] (" & "AcNo Number NULL," & _
                       "Name varchar(100) NULL," & _
                       "Actype Number,LoanTypeName varchar(100) NULL, " & _
                       "Total Number default 0, RecPrinciple Number default 0,Good Number default 0, Bad Number default 0,FdLoans Number default 0,Renewed Number default 0,SubStandard Number default 0)"
            Else
                StrDepAc = "CREATE TABLE [" & repTable & "] (" & _
                   "[AcNo] [Bigint] NULL," & _
                   "[Name] [varchar] (100) NULL," & _
                   "[Actype] [int]," & _
                   "[LoanTypeName] [varchar] (100) NULL, " & _
                   "[Total] [Money] default 0, [RecPrinciple] [money] default 0,[Good] [Money] default 0, [Bad] [money] default 0,[FdLoans] [Money] default 0,[Renewed] [money] default 0,[SubStandard] [Money] default 0)"
            End If
            ExecuteQuery(StrDepAc, True, 180)
            ' The 1<>1 filter returns no rows, so dtData gets only the work table's column layout.
            ' The classified rows are kept in memory and bound to the report directly.
            dtData = OpenDataTable("select * from " & repTable & " where 1<>1", "", True)

            For Each dr In dt.Rows
                'Only instalments up to mDate are checked, because instalments beyond mDate are paid in advance before the loss loan is allocated
                RecovAmt = 0
                If Not IsDBNull(dr("RecPrinciple")) Then
                    RecPrinciple = CDbl(dr("RecPrinciple"))
                Else
                    RecPrinciple = 0
                End If

                ' "Total" is sanction minus recovered principal, so LoanSactAmount is the
                ' outstanding balance and not the sanctioned amount.
                LoanSactAmount = CDbl(dr("Total"))
                ' With no recovered principal at all, the whole outstanding balance is treated as
                ' loss (the Else branch).
                If RecPrinciple > 0 Then

                    StrTrn = "select " & GetIsNullForSQL() & "(PrincipleBreakup,0) PrincipleBreakup,InstalmentDate," & _
                            "AcNo from loanrepaymentsschedule l where " & _
                            "isnull(Status,0) <> 9 and " & _
                            "instalmentdate <= '" & mDate.ToString(GetSQLDateFormatString(False)) & "' and " & _
                            "AcNo = " & dr("Acno") & _
                            " order by l.acno"

                    dtRecPrinciple = OpenDataTable(StrTrn, "", True)

                    ' An account that has recoveries but no scheduled instalments due by mDate is
                    ' also treated as wholly lost.
                    If Not dtRecPrinciple.Rows.Count = 0 Then

                        LossAmount = 0
                        ' These defaults stand if the loop ends without reaching the recovered
                        ' amount. That happens when recoveries exceed every instalment due so far,
                        ' and then the whole balance is good.
                        loanaccbals = LoanSactAmount
                        ' Scheduled principal is accumulated instalment by instalment until it
                        ' reaches the recovered principal. The instalment where this happens is
                        ' the first one not fully covered by repayments.
                        For Each drg As DataRow In dtRecPrinciple.Rows
                            If Not IsDBNull(drg("PrincipleBreakup")) Then
                                RecovAmt = RecovAmt + drg("PrincipleBreakup")
                            End If
                            If RecPrinciple <= RecovAmt Then
                                IsNotDefaulterFlag = True
                            Else
                                IsNotDefaulterFlag = False
                            End If
                            If IsNotDefaulterFlag Then
                                ' Example: the outstanding balance is 10000, 3000 has been
                                ' recovered, and instalments of 2000 each fell due 103, 73, 42 and
                                ' 14 days before mDate. The running total reaches 4000 at the
                                ' second instalment, and Days is 73.
                                Days = DateDiff(DateInterval.Day, CDate(drg("InstalmentDate")), mDate)
                                ' If the uncovered instalment is more than 90 days overdue, the
                                ' whole outstanding balance becomes Bad and Good becomes 0.
                                If Days > 90 Then
                                    LossAmount = LoanSactAmount
                                    loanaccbals = 0
                                    Exit For
                                Else
                                    ' Otherwise the loss is the scheduled principal from the
                                    ' uncovered instalment onward. In the example that is 2000×3 =
                                    ' 6000 Bad and 10000−6000 = 4000 Good. The Compute filter
                                    ' always matches at least the current instalment.
                                    LossAmount = CDbl(dtRecPrinciple.Compute("sum(PrincipleBreakUp)", "InstalmentDate >='" & drg("InstalmentDate") & "'"))
                                    loanaccbals = LoanSactAmount - LossAmount
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        LossAmount = LoanSactAmount
                        loanaccbals = 0
                    End If
                Else
                    LossAmount = LoanSactAmount
                    loanaccbals = 0
                End If

                ' FdLoans, Renewed and SubStandard exist in the layout but are always written as
                ' zero here.
                irr = dtData.NewRow
                irr("AcNo") = dr("AcNo")
                irr("Name") = dr("Name")
                irr("Actype") = dr("Actype")
                irr("LoanTypeName") = dr("LoanTypeName")
                irr("Total") = LoanSactAmount
                irr("Good") = loanaccbals
                irr("Bad") = LossAmount
                irr("RecPrinciple") = RecPrinciple
                irr("FdLoans") = 0
                irr("Renewed") = 0
                irr("SubStandard") = 0
                dtData.Rows.Add(irr)
            Next

            ' This early return still passes through Finally, so the work table is dropped.
            If dtData.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' If the layout cannot be loaded, Nothing is returned and blnData keeps the caller's
            ' value.
            If ClsRep.GetReport(10194, RptFileTypeEnum.CrystalReport, True) Then
                ' Any failure while binding data or setting layout and header text is passed on, and
                ' no report is returned.
                Try
                    With ClsRep.m_Report
                        .Database.Tables(0).SetDataSource(dtData)
                        ' Type 1 hides detail rows and shows only group footers, with the first
                        ' two column headings relabelled for a per-loan-type summary. Type 2 shows
                        ' detail rows under group headers. Types 3 and 4 keep the layout as
                        ' designed.
                        Select Case reportType
                            Case 1
                                ClsRep.m_Report.ReportDefinition.Sections.Item("DetailSection1").SectionFormat.EnableSuppress = True
                                ClsRep.m_Report.ReportDefinition.Sections.Item("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                                ClsRep.m_Report.ReportDefinition.Sections.Item("GroupFooterSection1").SectionFormat.EnableSuppress = False
                                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("txtAcNo"), TextObject).Text = "Sr No"
                                CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("txtName"), TextObject).Text = "Loan Type"
                            Case 2
                                ClsRep.m_Report.ReportDefinition.Sections.Item("DetailSection1").SectionFormat.EnableSuppress = False
                                ClsRep.m_Report.ReportDefinition.Sections.Item("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                                ClsRep.m_Report.ReportDefinition.Sections.Item("GroupFooterSection1").SectionFormat.EnableSuppress = True
                            Case 3
                            Case 4
                        End Select
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("txtBrName"), TextObject).Text = gStrRepHeader
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("txtUserID"), TextObject).Text = "User : " & userid & "/" & terminalid
                        ' The title shows mDate twice: once as the regional date looked up in
                        ' regiondatemst for that English date, and once in month/day/year form.
                        CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "LOSS LOAN REGISTER AS ON " & CDate(ExecuteScalar("select regiondate from regiondatemst where englishdate='" & mDate.ToString(SQLDATEFORMAT(False)) & "'", True)).ToString("yyyy/MM/dd") & "  " & mDate.ToString("MM/dd/yyyy")
                    End With
                Catch ex As Exception
                    Throw
                End Try
            Else
                Return Nothing
            End If
            blnData = True

            Return ClsRep.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLossLoanReg", g_modName, True)
        Finally
            ' The drop runs after success, after the no-data return and after a failure, because
            ' the work table is created on every call.
            DropTableExist(repTable, True)
        End Try


    End Function

    ''' <summary>
    ''' Binds a table the caller has already built to report 10199 and sets the title, bank header
    ''' and user/terminal text. No row count is checked, so blnData becomes True whenever the layout
    ''' loads.
    ''' </summary>
    Public Function GetInterestRateChangeM(ByRef blnData As Boolean, ByVal dt As System.Data.DataTable, ByVal mRepTitle As String, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim ClsRep As clsCallReport
        ClsRep = New clsCallReport
        Try
            ' When the layout fails to load, control falls out of the function, which returns
            ' Nothing with blnData unchanged.
            If ClsRep.GetReport(10199, RptFileTypeEnum.CrystalReport, True) Then
                With ClsRep.m_Report
                    .Database.Tables(0).SetDataSource(dt)
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = mRepTitle
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBankNM"), TextObject).Text = gStrRepHeader
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUserID"), TextObject).Text = userid & " / " & terminalid
                    blnData = True
                End With
                Return ClsRep.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterestRateChangeM", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Produces report 10206, a term deposit statement for a range of account numbers and deposit
    ''' numbers in one branch. The main table comes from depositmaster, and three subreports carry
    ''' transactions in the date range, liens and nominees. mCurrencyCode and mStatus are optional
    ''' narrowing filters, where an empty string or 0 means no filter.
    ''' </summary>
    Public Function GetTDStateMent(ByRef blndata As Boolean, _
        ByVal mStAcNo As Double, _
        ByVal mEnAcNo As Double, _
        ByVal varStDate As Date, _
        ByVal varEnDate As Date, _
        ByVal mStDepositN As Integer, _
        ByVal mEndDepositN As Integer, _
        ByVal mBranchCode As Integer, _
        ByVal mWorkingDate As Date, _
        ByVal UserID As String, _
        ByVal TerminalId As Integer, _
        Optional ByVal mCurrencyCode As String = "", _
        Optional ByVal mStatus As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt As New DataTable
        Dim dtLiens As DataTable
        Dim dtTrns As New DataTable
        Dim dtNominee As DataTable = New DataTable
        Dim clsRep As clsCallReport = New clsCallReport
        Dim Strsql As String
        Dim StrStatus As String = String.Empty
        Dim StrSql1 As String = String.Empty


        Try

            ' The layout is loaded before any query runs, so a missing layout costs no database
            ' work.
            If Not clsRep.GetReport(10206, RptFileTypeEnum.CrystalReport, True) Then
                Return Nothing
            End If
            ' Each deposit row is enriched with customer address, guardian, account type and
            ' account status description. The left joins keep deposits that lack a customer,
            ' guardian or status match.
            Strsql = "select a.Status,st.descr, at.code," & _
                     "at.AlphaCode,at.AccountName, c.code ,c.Name," & _
                     "c.ResAddress1 as Radd1,c.ResAddress2 as Radd2, " & _
                     " c.ResAddress3 as Radd3,c.rescity as Rcity," & _
                     "c.respin as Rpin,c.sex,c.birthdate, " & _
                     " gu.Name as GurdianName, DM.Acno,DM.Depositnumber," & _
                     "DM.DepositDate,DM.ReceiptNumber,DM.MaturityDate," & GetIsNullForSQL() & _
                     "(DM.periodmonth,0) as periodmonth," & GetIsNullForSQL() & _
                     "(DM.PeriodDays,0) as PeriodDays,DM.InterestRate,DM.DepositAmount,DM.MaturityAmount, " & _
                     " " & GetIsNullForSQL() & _
                     "(DM.PartWithDrawalTotal,0) as PartWithDrawalTotal,DM.InterestAmount,DM.InterestPaidDate," & GetIsNullForSQL() & _
                     "(DM.PenalAmount,0) as PenalAmount " & _
                     " from depositmaster DM " & _
                     " inner join" & vbTab & "accounts A on Dm.acno = A.acno and a.branchcode = dm.branchcode  " & _
                     " left outer join customer c on c.code = a.customerNumber " & _
                     " left outer join guardian gu on a.acno =gu.acno and gu.BranchCode = a.BranchCode  " & _
                     " left outer join Accounttype at on a.actype = at.code " & _
                     " left outer join accountstatus St on a.Status = st.code and st.code > 0 " & _
                     " where DM.branchcode = " & mBranchCode & _
                     " and  DM.acno between " & mStAcNo & " and " & mEnAcNo & _
                     " and dm.DepositNumber between " & mStDepositN & " and " & mEndDepositN & " "

            ' mStatus filters on the account's status, not the deposit's, with a null status
            ' counted as 0.
            If mStatus <> 0 Then
                StrStatus = " and " & GetIsNullForSQL() & "(a.Status,0) = " & mStatus & " "

            End If
            Strsql = Strsql & StrStatus
            If mBranchCode <> HOBRANCHCODE Then
                Strsql = Strsql & " and A.branchcode = " & mBranchCode
            End If
            ' The currency comparison ignores case. Single quotes are doubled so the value stays
            ' inside the SQL literal.
            If mCurrencyCode <> "" Then
                Strsql = Strsql & " and UPPER(at.currencycode) ='" & Replace(mCurrencyCode.ToUpper, "'", "''") & "' "
            End If


            ' Only authorised transactions with status 0 in the date range are listed. They are
            ' matched by both account and deposit number ranges.
            StrSql1 = " select trndate as trnasactiondate,Particulars,Auto,Depositnumber," & _
                      "Acno,crdr,Amount,Actype,VoucherType from monthlytransactions " & _
                      " where branchcode = " & mBranchCode & _
                      " and acno between " & mStAcNo & " and " & mEnAcNo & _
                      " and trndate between '" & GetDateStringForSQL(varStDate, False) & "' and '" & GetDateStringForSQL(varEnDate, False) & "' and Status = 0 and Authorised = 1 and" & _
                      " DepositNumber between " & mStDepositN & " and " & mEndDepositN & " "
            dtTrns = OpenDataTable(StrSql1, "", True)
            StrSql1 = String.Empty
            ' Nominees and liens are restricted by account range only, not by deposit number
            ' range. The DepositNumber column is returned so the subreports can link rows
            ' themselves.
            StrSql1 = " Select Name,BranchCode,Acno,DepositNumber,relation from Nominees " & _
                      " where branchcode = " & mBranchCode & _
                      " and acno between " & mStAcNo & "  and " & mEnAcNo & " "
            dtNominee = OpenDataTable(StrSql1, "", True)
            StrSql1 = " select Auto,Acno,lienForAccount,DepositNumber,NotingDate as date,Amount as lienAmount ,EffectiveDate as Validity  from lien" & vbTab & "where branchcode = " & mBranchCode & _
                      " and acno between " & mStAcNo & "  and " & mEnAcNo & " and auto > 0 "
            dtLiens = OpenDataTable(StrSql1, "", True)

            ' Subreport binding failures are swallowed, so a layout without these subreports still
            ' yields the main statement.
            Try
                clsRep.m_Report.Subreports("rptTrns").Database.Tables(0).SetDataSource(dtTrns)
                clsRep.m_Report.Subreports("rptLien").Database.Tables(0).SetDataSource(dtLiens)
                clsRep.m_Report.Subreports("rptNominee").Database.Tables(0).SetDataSource(dtNominee)
            Catch ex As Exception
            End Try

            ' Only the main deposit query is logged, and it is logged before execution, so it is
            ' recorded even if the query fails.
            AddToLog("GetTDStateMent", Strsql)
            dt = OpenDataTable(Strsql, "", True)

            ' The subreports are already bound at this point, but with no deposit rows nothing is
            ' returned and blndata is False.
            If dt.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            clsRep.m_Report.Database.Tables(0).SetDataSource(dt)
            ' Header text failures are ignored as well. The report is returned even if some text
            ' objects are missing from the layout.
            Try
                CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtbankname"), TextObject).Text = gStrRepHeader
                CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "Term Depo. Statement / Ledger From A/c No Between " & mStAcNo & " To " & mEnAcNo & " and From " & varStDate.ToString("dd/MM/yyyy") & " and " & varEnDate.ToString("dd/MM/yyyy") & " As on  " & mWorkingDate.ToString("dd/MM/yyyy") & " "
                ' The footer date comes from mWorkingDate, while the time comes from the machine
                ' clock.
                CType(clsRep.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtSysdate"), TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex As Exception
            End Try

            blndata = True

            Return clsRep.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTDStateMent", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists ATM switch transactions whose business date lies between mTrnDate and mToTrndate, for
    ''' report 10214. Passing "ALL" as pCurr includes every currency. Otherwise only rows whose
    ''' switch currency code matches pCurr are included.
    ''' </summary>
    Public Function GetATMRECONCILIATION(ByRef blnData As Boolean, ByVal pCurr As String, ByVal mTrnDate As Date, ByVal mToTrndate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dtATMRECON As New DataTable
        Dim strSql1 As String
        Dim StrCurr As String
        Dim ClsRep As clsCallReport
        ClsRep = New clsCallReport
        Try
            ' For "ALL", StrCurr stays unassigned and adds nothing to the query text.
            If pCurr <> "ALL" Then
                StrCurr = " and cr.Code  = '" & Replace(pCurr, "'", "''") & "'"
            End If

            If ClsRep.GetReport(10214, RptFileTypeEnum.CrystalReport, True) Then
                ' Rows join the audit trail to switch message details on auto, resolve the
                ' currency from the numeric code in field49, and look up the card's BIN from its
                ' first eight characters. Only action code 0 is kept. Card type 99, message 420
                ' and status 9 are excluded. The engine-specific expression takes the first eight
                ' characters on both Oracle and the other engine.
                strSql1 = " Select cr.code, t.msgidcode,t.BusinessDate,t.Trndate ,s.field32,t.AuditSrNo,t.cardNo,t.Amount,s.field15 " & _
                          " from trnaudit t " & _
                          " inner join ATMSwitchMsgDetails s on s.auto = t.auto " & _
                          " left outer join currency Cr on cr.Numcode = s.field49 " & _
                          " left outer join mastercardaccounts mc on " & IIf(DBType = DataBaseTypeEnum.ORACLE, "Substr(t.cardno,0,8)", "left(t.cardno,8)") & " = mc.binseries  " & _
                          " where t.actioncode=0 and t.businessdate between '" & GetDateStringForSQL(mTrnDate, False) & "' and '" & GetDateStringForSQL(mToTrndate, False) & "' and t.auto > 0 and " & GetIsNullForSQL() & "(mc.cardtype,0) <> 99 " & StrCurr & " " & _
                          " and t.msgidcode <> 420 and t.status <> 9 " & _
                          " order by t.BusinessDate,t.auditSrno "
                dtATMRECON = OpenDataTable(strSql1, "", True)
            End If
            ' The query text is logged even when the layout failed to load and no query was run.
            AddToLog("GetATMRECONCILIATION", strSql1)
            ' A failed layout load leaves the table empty, so that case also returns Nothing with
            ' blnData False.
            If dtATMRECON.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            CType(ClsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "ATM RECONCILIATION REPORT"
            CType(ClsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtbankname"), TextObject).Text = gStrRepHeader
            CType(ClsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text = userid & " / " & terminalid
            ClsRep.m_Report.Database.Tables(0).SetDataSource(dtATMRECON)
            blnData = True
            Return ClsRep.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetATMRECONCILIATION", g_modName, True)
        End Try
    End Function

End Class
