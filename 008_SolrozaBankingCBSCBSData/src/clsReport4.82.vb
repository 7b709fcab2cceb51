' Builds loan and deposit reports by composing SQL text, running it through OpenDataTable and, for
' the report functions, binding the rows to a Crystal report template loaded through
' clsCallReport.GetReport. Each report function returns the loaded report with blnData set to
' True, or Nothing with blnData set to False when the template does not load or the query returns
' no rows. GetAnnualDemandDetail also reshapes its rows in memory, applying each account's
' collections first to interest and then to principal. It relies on GetAccountTypeList to turn the
' caller's account-type list into plain integers before that list is placed inside three IN
' clauses. GetAdvanceInterestChequeQuery returns a plain DataTable and does not use a report
' template.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Transactions
Imports System.Collections.Generic
Imports System.Globalization

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns report 13470 for the period mStDate to mEndDate, covering accounts of one base type
    ''' whose types appear in mActypeStr. The list must hold at least one integer: an empty list
    ''' fails in GetAccountTypeList, and that ArgumentException comes back wrapped by LANVOVEXError.
    ''' When detSumm is 1 the group header and detail sections are suppressed, so only the summary
    ''' sections show.
    ''' </summary>
    Public Function GetAnnualDemandDetail(ByRef blnData As Boolean, ByVal mStDate As DateTime, ByVal mEndDate As DateTime, _
    ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, _
    ByVal terminalid As Integer, ByVal baseType As Short, ByVal detSumm As Short, Optional ByVal mActypeStr As String = "") As ReportDocument
        Const PROC_NAME As String = "GetAnnualDemandDetail"
        Dim sqlstr As New StringBuilder
        Dim dtReport As New DataTable
        Dim dtRepTemp As New DataTable
        Dim row As DataRow

        Dim s2 As New clsCallReport
        Dim mStr1, mstr2, mStr As String
        mstr2 = ""
        mStr = ""
        mStr1 = ""

        Dim mIntAmt, mAdvAmt, mTrnAmt As Decimal
        Dim mLoanPrincipleAmt, mLoanIntAmt As Decimal
        Dim mAdvPrincipleAmt, mAdvIntAmt As Decimal
        Dim mBalPrincipleAmt, mBalIntAmt As Decimal

        ' mStr1 holds the SQL null-replacement function name, so each use such as mStr1 &
        ' "(DuePrinciple,0)" reads a NULL column as zero.
        mStr1 = GetIsNullForSQL()

        ' Both dates are formatted once and reused as quoted literals in the snapshot join, the
        ' schedule range and the transaction range, so all three use the same period bounds.
        mstr2 = GetDateStringForSQL(mStDate, False)

        mStr = GetDateStringForSQL(mEndDate, False)

        Try
            ' When the template does not load, this block is skipped, dtRepTemp stays empty, and
            ' the row-count check below returns Nothing.
            If s2.GetReport(13470, RptFileTypeEnum.Crystal, True) = True Then

                ' Replaces the caller's text with a canonical comma-separated integer list before
                ' the SQL is built from it.
                mActypeStr = GetAccountTypeList(mActypeStr)

                sqlstr.Append(" Select a.Acno, a.Name , at.AlphaCode ,a.basetype,a.actype, ")

                ' Arrears are due minus received, with NULLs read as zero, so an account with no
                ' snapshot row on the start date gets 0 arrears rather than NULL.
                sqlstr.Append(" " & mStr1 & "(DuePrinciple,0) - " & mStr1 & "(RecPrinciple  ,0) as PrincipleArr,  ")

                sqlstr.Append(" " & mStr1 & "(DueInterest,0) - " & mStr1 & "(RecInterest,0) as InterestArr , ")

                sqlstr.Append(" LR.Principle PrincipleCurr,LR.Interest IntCurr,trn.amount ")

                sqlstr.Append(" From accounts a inner join  accounttype at on at.code = a.actype and at.basetype = " & baseType)

                ' Keeps open accounts plus accounts closed after the period start, so an account
                ' closed during the period still shows its demand.
                sqlstr.Append(" and (status <> 9 or status = 9 and closingdate > '" & mstr2 & "')  ")

                sqlstr.Append(" and at.code in (" & mActypeStr & ") ")

                ' A left join on the exact start date, so accounts without a snapshot on that date
                ' still appear in the result.
                sqlstr.Append(" left outer join overduehistory o on a.acno = o.acno and o.trndate = '" & mstr2 & "' ")

                ' LR totals the scheduled principal and interest of instalments falling between
                ' the two dates, giving each account's current demand for the period.
                sqlstr.Append(" left outer join (Select L.Acno, " & mStr1 & "(sum(L.PrincipleBreakup),0) as Principle, " & mStr1 & "(Sum(L.Interest),0) as Interest ")

                sqlstr.Append(" from LoanRepaymentsSchedule L inner join accounts a on  a.basetype = " & baseType & " and L.Acno = a.AcNo and a.actype  in (" & mActypeStr & ")" & " and instalmentdate between '" & mstr2 & "' and '" & mStr & "'  ")

                sqlstr.Append(" group by L.acno) LR on a.acno = LR.acno  ")

                sqlstr.Append(" left outer join ( ")

                ' trn totals authorised, status-0 transactions with crdr of 3 or less in the
                ' period, and this total is the collection split up in the loop below.
                sqlstr.Append(" Select m.Acno, Sum(m.Amount) as Amount From MonthlyTrnView m , Accounttype at ")

                sqlstr.Append(" where crdr <= 3 and status = 0 and authorised = 1 and basetype = " & baseType)

                sqlstr.Append(" and  trndate between '" & mstr2 & "' and '" & mStr & "' and at.code = m.actype and at.code in (" & mActypeStr & ") ")

                sqlstr.Append(" group by m.acno) trn on a.acno = trn.acno ")

                ' Ordering by account number fixes the order in which rows are copied into
                ' dtRepTemp and bound to the report.
                sqlstr.Append(" order by a.acno ")
                AddToLog(PROC_NAME, sqlstr.ToString)

                dtReport = OpenDataTable(sqlstr.ToString, "", True)
                If IsNothing(dtReport) OrElse dtReport.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                ' The report is bound to this in-memory table rather than to the raw query result,
                ' because the advance and allocation columns are computed here.
                With dtRepTemp.Columns
                    .Add(New DataColumn("AcNo", GetType(Long)))
                    .Add(New DataColumn("Name", GetType(String)))
                    .Add(New DataColumn("AlphaCode", GetType(String)))
                    .Add(New DataColumn("basetype", GetType(Int16)))
                    .Add(New DataColumn("actype", GetType(Long)))
                    .Add(New DataColumn("PrincipleArr", GetType(Decimal)))
                    .Add(New DataColumn("InterestArr", GetType(Decimal)))
                    .Add(New DataColumn("PrincipleCurr", GetType(Decimal)))
                    .Add(New DataColumn("IntCurr", GetType(Decimal)))
                    .Add(New DataColumn("PrincipleAdvance", GetType(Decimal)))
                    .Add(New DataColumn("IntAdvance", GetType(Decimal)))
                    .Add(New DataColumn("PrincipleBalance", GetType(Decimal)))
                    .Add(New DataColumn("IntBalance", GetType(Decimal)))
                End With


                mLoanPrincipleAmt = 0
                mLoanIntAmt = 0
                mAdvPrincipleAmt = 0
                mAdvIntAmt = 0
                mAdvAmt = 0
                mIntAmt = 0
                mBalPrincipleAmt = 0
                mBalIntAmt = 0
                mTrnAmt = 0

                For Each dr As DataRow In dtReport.Rows

                    ' Appending "" turns DBNull into an empty string and Val("") gives 0, so
                    ' missing arrears, schedule or transaction amounts become 0 instead of raising
                    ' an error.
                    mLoanPrincipleAmt = CDec(Val(dr("PrincipleArr") & ""))
                    mLoanIntAmt = CDec(Val(dr("InterestArr") & ""))
                    mAdvPrincipleAmt = CDec(Val(dr("PrincipleCurr") & ""))
                    mAdvIntAmt = CDec(Val(dr("IntCurr") & ""))
                    mTrnAmt = CDec(Val(dr("Amount") & ""))

                    row = dtRepTemp.NewRow()

                    ' The text values are converted to each column's declared type when they are
                    ' stored in the row.
                    row("AcNo") = dr("Acno") & ""

                    row("Name") = dr("Name") & ""
                    row("AlphaCode") = dr("AlphaCode") & ""
                    row("basetype") = dr("basetype") & ""
                    row("actype") = dr("actype") & ""
                    row("PrincipleArr") = mLoanPrincipleAmt
                    row("InterestArr") = mLoanIntAmt
                    row("PrincipleCurr") = mAdvPrincipleAmt
                    row("IntCurr") = mAdvIntAmt

                    ' Collections go to total interest (arrears plus current) first. Example:
                    ' interest 100+50, principal 200+300, collected 700. Interest takes 150 and
                    ' leaves 550; principal takes 500 and leaves 50, which becomes the advance.
                    ' When collections are equal to or below the interest due, the else branch
                    ' takes the whole amount and nothing is left for principal.
                    If mTrnAmt > mLoanIntAmt + mAdvIntAmt Then
                        mBalIntAmt = mLoanIntAmt + mAdvIntAmt
                        mTrnAmt = mTrnAmt - (mLoanIntAmt + mAdvIntAmt)
                    Else
                        mBalIntAmt = mTrnAmt
                        mTrnAmt = 0
                    End If

                    ' Principal receives only what is left after interest. The strict comparison
                    ' means an exact match lands in the else branch, which gives the same totals.
                    If mTrnAmt > mLoanPrincipleAmt + mAdvPrincipleAmt Then
                        mBalPrincipleAmt = mLoanPrincipleAmt + mAdvPrincipleAmt
                        mTrnAmt = mTrnAmt - (mLoanPrincipleAmt + mAdvPrincipleAmt)
                    Else
                        mBalPrincipleAmt = mTrnAmt
                        mTrnAmt = 0
                    End If

                    ' Any remainder after interest and principal are fully covered is reported as
                    ' a principal advance. Otherwise the advance is 0, so a value from the
                    ' previous row cannot carry over.
                    If mTrnAmt > 0 Then
                        mAdvAmt = mTrnAmt
                    Else
                        mAdvAmt = 0
                    End If

                    row("PrincipleAdvance") = mAdvAmt
                    ' mIntAmt is set to 0 before the loop and never changed, so IntAdvance is 0 on
                    ' every row.
                    row("IntAdvance") = mIntAmt
                    ' The two balance columns receive the part of the collection applied to each
                    ' head, not the demand still unpaid.
                    row("PrincipleBalance") = mBalPrincipleAmt
                    row("IntBalance") = mBalIntAmt

                    dtRepTemp.Rows.Add(row)

                Next


            End If


            ' Catches both a template that did not load and an empty result, so the caller always
            ' gets Nothing with blnData False in those cases.
            If dtRepTemp.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' Unlike the block that follows, these lookups are not individually guarded, so a
            ' missing text object fails the whole call through the outer Catch.
            CType(s2.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
            CType(s2.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid

            Try
                ' The title reuses the SQL-formatted date strings, so the dates appear in that
                ' format rather than in a display format.
                CType(s2.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), TextObject).Text = " Demanc Collection BAlance Report for the Period from " & (mstr2) & " to " & (mStr)

                ' Sections 3 and 4 are suppressed or shown only after their kind is confirmed as
                ' group header and detail. A template with a different layout is left unchanged,
                ' and any error here is ignored.
                If detSumm = 1 Then
                    If s2.m_Report.ReportDefinition.Sections(3).Kind = CrystalDecisions.Shared.AreaSectionKind.GroupHeader Then
                        s2.m_Report.ReportDefinition.Sections(3).SectionFormat.EnableSuppress = True
                    End If
                    If s2.m_Report.ReportDefinition.Sections(4).Kind = CrystalDecisions.Shared.AreaSectionKind.Detail Then
                        s2.m_Report.ReportDefinition.Sections(4).SectionFormat.EnableSuppress = True
                    End If
                Else
                    If s2.m_Report.ReportDefinition.Sections(3).Kind = CrystalDecisions.Shared.AreaSectionKind.GroupHeader Then
                        s2.m_Report.ReportDefinition.Sections(3).SectionFormat.EnableSuppress = False
                    End If
                    If s2.m_Report.ReportDefinition.Sections(4).Kind = CrystalDecisions.Shared.AreaSectionKind.Detail Then
                        s2.m_Report.ReportDefinition.Sections(4).SectionFormat.EnableSuppress = False
                    End If
                End If

            Catch ex As Exception

            End Try
            s2.m_Report.Database.Tables(0).SetDataSource(dtRepTemp)
            blnData = True
            Return s2.m_Report


        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName, True)
        Finally
            ' The Finally block runs after the Return statements above too, so both tables are
            ' cleared and disposed on every path.
            If Not IsNothing(dtReport) Then
                dtReport.Rows.Clear()
                dtReport.Clear()
                dtReport.Dispose()
                dtReport = Nothing
            End If
            If Not IsNothing(dtRepTemp) Then
                dtRepTemp.Rows.Clear()
                dtRepTemp.Clear()
                dtRepTemp.Dispose()
                dtRepTemp = Nothing
            End If
        End Try


    End Function



    ''' <summary>
    ''' Parses each comma-separated entry as an integer, with surrounding spaces and single quotes
    ''' removed, and rebuilds the list. Example: "'1', 2 ,'03'" becomes "1,2,3". An empty or blank
    ''' entry, such as the middle one in "1,,2", or any non-numeric entry raises ArgumentException.
    ''' A leading sign is accepted, so "+4" becomes "4".
    ''' </summary>
    Private Function GetAccountTypeList(ByVal pActypeStr As String) As String
        Dim codes As New List(Of String)
        For Each part As String In (pActypeStr & "").Split(","c)
            Dim code As Long
            If Not Long.TryParse(part.Trim().Trim("'"c).Trim(), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, code) Then
                Throw New ArgumentException("Invalid account type list.", "mActypeStr")
            End If
            codes.Add(code.ToString(CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", codes)
    End Function

    ''' <summary>
    ''' Returns report 13474 listing open loan accounts within the account-type and account-number
    ''' ranges whose overdue instalment count lies between mDueInst and mToDueInst. Because the
    ''' default upper bound is 0, a caller must pass mToDueInst at least as large as mDueInst for
    ''' any row to match.
    ''' </summary>
    Public Function GetLoanDefaultStatement(ByRef blnData As Boolean, ByVal pFAcType As Int32, _
    ByVal PTAcType As Int32, ByVal pFAcNo As Double, ByVal pTAcno As Double, ByVal mDueInst As Int32, _
    ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, _
    ByVal terminalid As Integer, Optional ByVal pIncludeSilent As Boolean = False, _
    Optional ByVal mToDueInst As Int32 = 0) As ReportDocument

        Const PROC_NAME As String = "GetLoanDefaultStatement"
        Dim sqlstr As New StringBuilder
        Dim dtReport As DataTable
        Dim s2 As New clsCallReport



        Try
            If s2.GetReport(13474, RptFileTypeEnum.CrystalDB, True) = True Then

                ' The two queries differ only in that this one adds interestind7 and
                ' penalinterestind7 to the Interest and Penal totals.
                If pIncludeSilent = True Then
                    ' lm is left-joined, so loans with no limit records still appear, with a NULL
                    ' sanction date and limit. LAstTrndate and Remarks come from correlated
                    ' subqueries run for each account.
                    sqlstr.Append(" select at.alphacode,at.accountname,at.code,a.acno,a.name,c.memberno,lm.sanctiondate," & _
                    "lm.limitamount,l.instalmentamount,l.numberofinst," & _
                    "am.clearbalance,drinterestappldate," & _
                    "(select max(trndate) from balances where acno = a.acno) as LAstTrndate,   " & _
                        "" & GetIsNullForSQL() & "(l.dueprinciple,0)- " & GetIsNullForSQL() & "(l.recprinciple,0) as Principle," & _
                        "" & GetIsNullForSQL() & "(l.dueinterest,0)-" & GetIsNullForSQL() & "(l.recinterest,0) + " & GetIsNullForSQL() & "(am.drinterest,0) + " & GetIsNullForSQL() & "(am.interestind7,0)  as Interest,  " & _
                        "" & GetIsNullForSQL() & "(l.duepenal,0) -" & GetIsNullForSQL() & "(l.recpenal,0) + " & GetIsNullForSQL() & "(am.penalinterest,0) + " & GetIsNullForSQL() & "(am.penalinterestind7,0)  as Penal  ," & _
                        "" & GetIsNullForSQL() & "(l.duecharges,0)-" & GetIsNullForSQL() & "(l.reccharges,0) as Charges ," & _
                        "" & GetIsNullForSQL() & "(l.DueInstalment,0) -  " & GetIsNullForSQL() & "(l.paidinstalment,0) as OdueInst,(select top 1 descr from activitycode where code = ac.activitycode) as Remarks  " & _
                     "from accounts a, accountmaster am,accountcodes ac,customer c,accounttype at,loandetails l  " & _
                      "left outer join (select acno,min(sanctiondate) as Sanctiondate,sum(amount) as limitamount from limitaccount group by acno) lm on lm.acno =l.acno " & _
                      " where a.acno = am.acno And l.acno = am.acno and ac.acno =a.acno " & _
                      "And a.customernumber = c.code And at.code = a.actype And at.currencycode = a.currencycode " & _
                     " and a.actype between " & pFAcType & " and " & PTAcType & _
                     " and a.acno between " & pFAcNo & " and " & pTAcno & _
                       " and (" & GetIsNullForSQL() & "(l.DueInstalment,0)  - " & GetIsNullForSQL() & "(l.paidinstalment,0)) between " & mDueInst & " and " & mToDueInst & " and a.status <> 9 order by a.acno ")
                Else


                    sqlstr.Append(" select at.alphacode,at.accountname,at.code,a.acno,a.name,c.memberno,lm.sanctiondate," & _
                    "lm.limitamount,l.instalmentamount,l.numberofinst," & _
                    "am.clearbalance,drinterestappldate," & _
                    "(select max(trndate) from balances where acno = a.acno) as LAstTrndate,   " & _
                     "" & GetIsNullForSQL() & "(l.dueprinciple,0)-" & GetIsNullForSQL() & "(l.recprinciple,0) as Principle," & _
                        "" & GetIsNullForSQL() & "(l.dueinterest,0)-" & GetIsNullForSQL() & "(l.recinterest,0)+ " & GetIsNullForSQL() & "(am.drinterest,0) as Interest,  " & _
                        "" & GetIsNullForSQL() & "(l.duepenal,0) -" & GetIsNullForSQL() & "(l.recpenal,0) + " & GetIsNullForSQL() & "(am.penalinterest,0) as Penal  ," & _
                        "" & GetIsNullForSQL() & "(l.duecharges,0)-" & GetIsNullForSQL() & "(l.reccharges,0) as Charges ," & _
                        "" & GetIsNullForSQL() & "(l.DueInstalment,0) -  " & GetIsNullForSQL() & "(l.paidinstalment,0) as OdueInst,(select top 1 descr from activitycode where code = ac.activitycode) as Remarks  " & _
                     "from accounts a, accountmaster am,accountcodes ac,customer c,accounttype at,loandetails l  " & _
                      "left outer join (select acno,min(sanctiondate) as Sanctiondate,sum(amount) as limitamount from limitaccount group by acno) lm on lm.acno =l.acno " & _
                      " where a.acno = am.acno And l.acno = am.acno and ac.acno =a.acno " & _
                      "And a.customernumber = c.code And at.code = a.actype And at.currencycode = a.currencycode " & _
                     " and a.actype between " & pFAcType & " and " & PTAcType & _
                     " and a.acno between " & pFAcNo & " and " & pTAcno & _
                       " and (" & GetIsNullForSQL() & "(l.DueInstalment,0)  - " & GetIsNullForSQL() & "(l.paidinstalment,0)) between " & mDueInst & " and " & mToDueInst & " and a.status <> 9 order by a.acno ")

                End If

                AddToLog(PROC_NAME, sqlstr.ToString)

                ' The result is bound directly to the report, so the column aliases in the query
                ' are what the template receives.
                dtReport = OpenDataTable(sqlstr.ToString, "", True)

                If dtReport.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                ' The data source is bound before the header texts are set, so a missing text
                ' object, whose error is ignored, still leaves a usable report.
                s2.m_Report.Database.Tables(0).SetDataSource(dtReport)
                Try

                    CType(s2.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Account TypeWise NPA Balance Report As On " & mworkingdate.ToString("dd/MM/yyyy")
                    CType(s2.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(s2.m_Report.ReportDefinition.ReportObjects("txtUserId"), TextObject).Text = userid & " / " & terminalid
                    ' CStr formats the working date in the current culture, while the title above
                    ' uses an explicit dd/MM/yyyy pattern.
                    CType(s2.m_Report.ReportDefinition.ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & CStr(mworkingdate) & " Time : " & TimeOfDay.ToString("HH:mm")
                Catch ex As Exception

                End Try
            Else
                ' Reached only when the template does not load; no query is run in that case.
                blnData = False
                Return Nothing
            End If
            blnData = True
            Return s2.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName, True)
        End Try

    End Function


    ''' <summary>
    ''' Returns report 13490 listing loans in the account range whose sanctioned amount is at least
    ''' pAmt, either as on the working date or as on an earlier snapshot date. The query runs before
    ''' the template is loaded, so an empty result returns Nothing without loading the template.
    ''' </summary>
    Public Function GetLoanSactionAboveOneLakh(ByRef blnData As Boolean, ByVal pCurrencyCode As String, ByVal pDate As Date, ByVal pAmt As Decimal, ByVal pFromAcNo As Long, ByVal pEndAcNo As Long, ByVal pWorkingDate As Date, ByVal pBranchCode As Short, ByVal pUserId As String, ByVal pTerminalId As Integer) As ReportDocument

        Const PROC_NAME As String = "GetLoanSactionAboveOneLakh"

        Dim sqlstr As New StringBuilder
        Dim dtReport As New DataTable
        Dim s2 As New clsCallReport
        Dim ObjValue As Object

        Try
            With sqlstr

                ' A date other than the working date is moved to the latest OverDueHistory
                ' snapshot on or before it. Example: a request for the 15th with snapshots on the
                ' 10th and 20th uses the 10th. If no snapshot exists, pDate stays as given.
                If Date.Compare(pDate, pWorkingDate) <> 0 Then
                    ObjValue = ExecuteScalar("Select Max(TrnDate) from OverDueHistory where trndate <= '" & GetDateStringForSQL(pDate, False) & "' ", True)
                    If Not IsNothing(ObjValue) AndAlso Not IsDBNull(ObjValue) Then
                        pDate = CDate(ObjValue)
                    End If
                End If

                ''As on Current date
                If Date.Compare(pDate, pWorkingDate) = 0 Then

                    ' Live branch: the sanction amount is the sum of limits whose status is not 9,
                    ' and the outstanding balance is the current clear balance.
                    .Append("select at.Code,at.AlphaCode,at.currencycode,a.Acno,a.Name, " & _
                            " li.SancDate,li.SancAmt,l.Principle as DisbAmt,am.ClearBalance as OutstandingBalance, " & _
                            " l.DueInstalment,l.PaidInstalment, " & _
                            " l.InstalmentAmount,l.FirstInstDate " & _
                            " from LoanDetails l, Accounts a, accounttype at, AccountMaster am, " & _
                            " (Select li.AcNo,Min(li.SanctionDate) as SancDate, " & _
                               "   SUM(li.Amount)  as SancAmt   " & _
                               " From LimitAccount li where " & GetIsNullForSQL() & "(li.status,0)<>9 group by li.acno) li " & _
                            " where li.AcNo=a.Acno and a.status <> 9 " & _
                            " and l.Acno=a.Acno and a.acno=am.acno and a.Actype=at.Code and a.CurrencyCode=at.CurrencyCode " & _
                            " and a.acno between " & pFromAcNo & " and " & pEndAcNo & _
                            " and li.SancAmt >= " & pAmt)

                Else
                    'As on Past Date
                    .Append(" select at.Code,at.AlphaCode,at.currencycode,a.Acno,a.Name, " & _
                            " li.SancDate,o.LimitAmount as SancAmt,o.Principle as DisbAmt,b.closingbalance as OutstandingBalance, " & _
                            " o.DueInstalment,o.PaidInstalment, " & _
                            " l.InstalmentAmount,l.FirstInstDate " & _
                            " from LoanDetails l,OverDueHistory o, Accounts a, accounttype at, balances b,  " & _
                            " (Select li.AcNo,Min(li.SanctionDate) as SancDate   " & _
                               " From LimitAccount li where " & GetIsNullForSQL() & "(li.status,0)<>9 group by li.acno) li " & _
                            " where li.AcNo=a.Acno and (a.status<>9 or a.closingdate > '" & GetDateStringForSQL(pDate, False) & "') " & _
                            " and l.Acno=a.Acno and l.acno=o.acno and a.Actype=at.Code and a.CurrencyCode=at.CurrencyCode " & _
                            " and a.acno = b.acno and a.branchcode=b.branchcode and b.trndate=o.trndate " & _
                            " and o.TrnDate='" & GetDateStringForSQL(pDate, False) & "' " & _
                            " and a.acno between " & pFromAcNo & " and " & pEndAcNo & _
                            " and o.LimitAmount >= " & pAmt)
                End If

                ' The currency filter is appended after either branch, which works because both
                ' queries end in a WHERE condition with no ORDER BY. A blank code or "ALL" means
                ' no filter, and quotes are doubled before the code is placed in the literal.
                pCurrencyCode = (pCurrencyCode & "").Trim.ToUpper
                If pCurrencyCode <> "" AndAlso pCurrencyCode <> "ALL" Then
                    .Append(" and at.CurrencyCode='" & pCurrencyCode.Replace("'", "''") & "' ")
                End If

                dtReport = OpenDataTable(.ToString, "", True)
                If dtReport.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                If s2.GetReport(13490, RptFileTypeEnum.Crystal, True) = True Then

                    s2.m_Report.Database.Tables(0).SetDataSource(dtReport)
                    Try

                        CType(s2.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gblBankName & " ," & gblBranchName
                        ' The title shows pDate after the snapshot move, so it states the date the
                        ' figures actually come from.
                        CType(s2.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Loan Saction Above " & pAmt.ToString("0.00") & " As On " & pDate.ToString("dd/MM/yyyy", usCulture) & " For AcNo Between " & pFromAcNo & " and " & pEndAcNo
                        CType(s2.m_Report.ReportDefinition.ReportObjects("txtUserId"), TextObject).Text = "UserId : " & pUserId & "/" & pTerminalId
                        CType(s2.m_Report.ReportDefinition.ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & pWorkingDate.ToString("dd/MM/yyyy", usCulture) & " Time : " & TimeOfDay.ToString("HH:mm")
                    Catch ex As Exception

                    End Try
                    blnData = True
                    Return s2.m_Report

                Else
                    blnData = False
                    Return Nothing
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName, True)
        Finally
            ' Runs on every exit and empties the builder after the query has been used.
            If Not IsNothing(sqlstr) Then
                sqlstr.Remove(0, sqlstr.Length)
                sqlstr.Length = 0
                sqlstr = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns the advance-interest cheques for the account and cheque-date ranges. The paid-date
    ''' range is applied only when both paid dates are set, since a Date compared with Nothing tests
    ''' for its default value. PaidStatus 1 keeps paid cheques, 2 keeps unpaid ones, and any other
    ''' value keeps both.
    ''' </summary>
    Public Function GetAdvanceInterestChequeQuery(ByVal sAcNo As Double, ByVal eAcNo As Double, ByVal sChequeDate As Date, ByVal eChequeDate As Date, ByVal sChequePaidDate As Date, ByVal eChequePaidDate As Date, ByVal PaidStatus As Int16) As DataTable
        Dim mSqlstr As String = ""
        Try

            ' A NULL PaidStatus is read as 0, so such cheques are labelled UnPaid and match the
            ' unpaid filter below.
            mSqlstr = " Select F.AcNo, A.Name As AccountName, F.DepositNo, F.ChequeNo, F.ChequeDate, " & _
                        " F.ChequeAmount, F.PaidDate, Case IsNull(F.PaidStatus,0) When 1 Then 'Paid' Else 'UnPaid' End PaidUnpaid " & _
                        " From ForwardIntChq F, Accounts A " & _
                        " Where F.AcNo = A.AcNo " & _
                        " And F.AcNo Between " & sAcNo & " And " & eAcNo & _
                        " And F.ChequeDate Between '" & GetDateStringForSQL(sChequeDate, False) & "' and '" & GetDateStringForSQL(eChequeDate, False) & "' "
            'Checking for null added
            If Not sChequePaidDate = Nothing And Not eChequePaidDate = Nothing Then
                mSqlstr = mSqlstr & " And F.PaidDate Between '" & GetDateStringForSQL(sChequePaidDate, False) & "' and '" & GetDateStringForSQL(eChequePaidDate, False) & "' "
            End If

            If PaidStatus = 1 Then
                mSqlstr = mSqlstr & " And IsNull(F.PaidStatus,0) = 1 "
            ElseIf PaidStatus = 2 Then
                mSqlstr = mSqlstr & " And IsNull(F.PaidStatus,0) = 0 "
            End If

            mSqlstr = mSqlstr & " Order by F.AcNo "

            Return (OpenDataTable(mSqlstr, "", True))


        Catch ex As Exception
            ' The procedure name is passed as a literal and the module name as an empty string.
            Throw LANVOVEXError(ex, "GetAdvanceInterestChequeQuery", "", True)
        End Try
    End Function

End Class
