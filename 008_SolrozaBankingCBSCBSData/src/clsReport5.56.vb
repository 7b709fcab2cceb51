' Builds three Crystal Reports documents: a dividend register, a cash-in-transit alert listing and
' an NPA register with a provision summary. Each method follows the same steps. It assembles SQL
' text with the shared helpers `GetIsNullForSQL` and `GetDateStringForSQL`, chooses Oracle or
' other syntax from `DBType`, and loads rows through `OpenDataTable`. It then binds them to a
' layout that `clsCallReport.GetReport` has loaded and fills the header text objects. `blnData` is
' set to True only after rows were found and bound. Any exception is rewrapped by `LANVOVEXError`
' with the method name and rethrown.
#Region "Imports"
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Picks a transaction source table from the date range and a report id and heading from
    ''' `progId`. It then runs one or two dividend queries, joined by UNION, against
    ''' `trndividenddtl`. A dividend row counts only when its debit account, scroll and batch match
    ''' an authorised transaction with status 0.
    ''' </summary>
    Public Function GetDistBankDividendRep(ByRef blnData As Boolean, ByVal progId As Integer, ByVal pFAcNo As Long, ByVal pTAcNo As Long, ByVal mStTrnDt As Date, ByVal mEndTrnDt As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short,
                                           ByVal userid As String, ByVal terminalid As Integer, Optional ByVal showDetailSection As Boolean = False, Optional ByVal societyCustNo As Integer = 0, Optional ByVal memberName As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mReportId As Integer                               'Holds the Report ID.
        Dim strsql As New StringBuilder               'To hold Select SQL query.
        Dim dt As New DataTable
        Dim mTrnMonthTableName As String = ""
        Dim rptHeading As String
        Dim objCall As New clsCallReport
        Try

            ' A single day equal to the working date reads only today's postings from
            ' `DailyTransactions`.
            If CBool(mStTrnDt = mEndTrnDt And mStTrnDt = mworkingdate) Then
                mTrnMonthTableName = "DailyTransactions"
            End If

            ' A range that starts before the working date and stays inside one calendar month
            ' reads that month's table. Example: 5 Mar to 18 Mar gives the March table from
            ' `GetTrnMonthTableName`.
            If mStTrnDt <> mworkingdate And mStTrnDt.Month = mEndTrnDt.Month And mStTrnDt.Year = mEndTrnDt.Year Then
                mTrnMonthTableName = GetTrnMonthTableName(mStTrnDt, True)
            End If

            ' A range crossing a month or year boundary, such as 25 Feb to 10 Mar, uses
            ' `monthlytrnview` and overrides any name set above.
            If mStTrnDt.Month <> mEndTrnDt.Month Or mStTrnDt.Year <> mEndTrnDt.Year Then
                mTrnMonthTableName = "monthlytrnview"
            End If


            ' Only these three program ids are mapped. Any other value leaves `mReportId` at 0 and
            ' the heading unassigned.
            Select Case progId
                Case 79432
                    mReportId = 10255
                    rptHeading = "Statement showing the allocation of Dividend received through CFA's  On Govt. Share Contribution to Share Capital of Agri Primaries Register AS On " & (mworkingdate.ToString("dd/MM/yyyy"))
                Case 79433
                    mReportId = 10256
                    rptHeading = "District Bank Wise Member Wise Dividend Register AS On " & mworkingdate.ToString("dd/MM/yyyy")
                Case 79662
                    mReportId = 13436
                    rptHeading = "Soceity Member Dividend Statement for AcNo Between  " & pFAcNo & " and  " & pTAcNo & " and TranDate between " & mStTrnDt.ToString("dd/MM/yyyy") + "' and '" + mEndTrnDt.ToString("dd/MM/yyyy")

            End Select

            ' When the layout cannot be loaded, no query runs, `dt` stays empty, and the row check
            ' below returns Nothing with `blnData` False.
            If objCall.GetReport(mReportId, RptFileTypeEnum.CrystalReport, True) = True Then


                ' Clears the builder so the query text starts empty.
                strsql.Length = 0

                ' The current-day part runs only when the range ends on the working date, because
                ' only then can today's postings fall inside it. The member name comes from a left
                ' outer join, so an unmatched member account yields ''.
                If mEndTrnDt = mworkingdate Then
                    strsql.Append(" select a.CustomerNumber,a.name,td.societyacno,td.memberacno,td.amount,td.year,td.rate,td.trndate,td.particulars,td.resolutionno ")
                    strsql.Append(" ," & GetIsNullForSQL() & "(b.name,'') memberName ")
                    strsql.Append(" from trndividenddtl td left outer join accounts b on td.memberacno=b.acno and  b.status <> 9,accounts a,dailytransactions DT ")
                    Select Case progId
                        Case 79662
                            ' Program 79662 selects one society by customer number and one member
                            ' by exact name. Single quotes in the name are doubled for the SQL
                            ' literal. Because `b.name` is tested in WHERE, dividend rows without
                            ' a matched member account drop out here.
                            strsql.Append(" where a.customernumber= " & societyCustNo & " and  b.name ='" & Replace(memberName, "'", "''") & "'")
                        Case Else
                            strsql.Append(" where td.societyacno between " & pFAcNo & " and  " & pTAcNo)
                    End Select


                    ' Both date bounds are formatted by `GetDateStringForSQL` and compared as
                    ' quoted literals.
                    strsql.Append(" and td.trndate between '" & GetDateStringForSQL(mStTrnDt, False) & "' and '" & GetDateStringForSQL(mEndTrnDt, False) & "'")
                    strsql.Append(" and td.societyacno = a.acno and td.dracno = dt.acno ")
                    strsql.Append(" and td.scrollid = dt.scrollid and td.tdbatchnumber= dt.tdbatchnumber ")
                    strsql.Append(" and " & GetIsNullForSQL() & "(a.status,0) <> 9 and DT.authorised = 1 and " & GetIsNullForSQL() & "(DT.Status,0) = 0 ")
                End If

                ' UNION is added only when both parts are built. Example: 1 Mar to 20 Mar with
                ' working date 20 Mar combines today's rows with the month-table rows, and UNION
                ' drops identical rows.
                If (mStTrnDt <> mworkingdate) AndAlso (mEndTrnDt = mworkingdate) Then
                    strsql.Append(" union ")
                End If

                ' The historical part reads `mTrnMonthTableName`, so the table chosen above must
                ' be set whenever the start date differs from the working date. It also requires
                ' the transaction date to match the dividend date and `dt.type` to be at most 26.
                If mStTrnDt <> mworkingdate Then
                    strsql.Append(" select a.CustomerNumber,a.name,td.societyacno,td.memberacno,td.amount,td.year,td.rate,td.trndate,td.particulars,td.resolutionno")
                    strsql.Append(" ," & GetIsNullForSQL() & "(b.name,'') memberName from  ")
                    strsql.Append(" trndividenddtl td left outer join accounts b on td.memberacno=b.acno and  b.status <> 9,accounts a," & mTrnMonthTableName & " DT ")
                    Select Case progId
                        Case 79662
                            strsql.Append(" where a.customernumber= " & societyCustNo & " and  b.name ='" & Replace(memberName, "'", "''") & "'")

                        Case Else
                            strsql.Append(" where td.societyacno between " & pFAcNo & " and  " & pTAcNo)
                            ' In the range case, the society account itself must also lie between
                            ' `pFAcNo` and `pTAcNo`.
                            strsql.Append(" And a.acno between " & pFAcNo & " And " & pTAcNo)
                    End Select
                    strsql.Append(" and td.trndate between '" & GetDateStringForSQL(mStTrnDt, False) & "' and '" & GetDateStringForSQL(mEndTrnDt, False) & "'")
                    strsql.Append(" and a.status <> 9 and DT.authorised = 1 and DT.Status = 0  and dt.type <=26 ")
                    strsql.Append(" and dt.trndate = td.trndate ")
                    strsql.Append(" and td.societyacno = a.acno and td.dracno = dt.acno ")
                    strsql.Append(" and td.scrollid = dt.scrollid and td.tdbatchnumber= dt.tdbatchnumber ")
                End If
                ' Oracle sorts by the bare output column names. Other databases sort by the
                ' table-qualified names.
                If DBType = DataBaseTypeEnum.Oracle Then
                    strsql.Append(" Order by CustomerNumber,societyacno")
                Else
                    strsql.Append(" Order by a.CustomerNumber,td.societyacno")
                End If
                dt = OpenDataTable(strsql.ToString, "", True)
            End If
            ' The SQL is logged even when nothing was found. If `GetReport` failed, the builder is
            ' empty.
            AddToLog("GetDistBankDividendRep", strsql.ToString)
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' `showDetailSection` decides whether per-row detail lines print. When it is False,
            ' only the other sections of the layout are shown.
            If showDetailSection = True Then
                objCall.m_Report.ReportDefinition.Sections.Item("DetailSection1").SectionFormat.EnableSuppress = False
            Else
                objCall.m_Report.ReportDefinition.Sections.Item("DetailSection1").SectionFormat.EnableSuppress = True
            End If

            ' These names must exist in the layout. A failed lookup raises, and the Catch rewraps
            ' the error.
            CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = rptHeading
            CType(objCall.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
            CType(objCall.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & "/" & terminalid

            ' The rows feed the layout's first database table, so the column names above must
            ' match the fields that table expects.
            objCall.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            Return objCall.m_Report

        Catch ex As Exception
            ' All failures, including SQL errors and missing report objects, leave through
            ' `LANVOVEXError`.
            Throw LANVOVEXError(ex, "GetDistBankDividendRep", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists cash-in-transit alerts for one date from `cashintransitalert`, with the operator's
    ''' `AlphaCode` looked up through `users`. The listing is narrowed by branch and transaction
    ''' type and shown in report 10276.
    ''' </summary>
    Public Function GetLimitOverDrawnCashInTransit(ByRef blnData As Boolean, ByVal pDate As Object, _
                                                      ByVal pTransType As Integer, ByVal mworkingdate As Date, _
                                                      ByVal mbranchcode As Short, _
                                                      ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strBranch As String
        Dim strsql As String
        Dim dt As New DataTable
        Dim objCall As New clsCallReport

        Try
            ' A branch other than head office sees only its own alerts. For head office
            ' `strBranch` stays Nothing, which concatenates as an empty string, so all branches
            ' are listed.
            If mbranchcode <> HOBRANCHCODE Then
                strBranch = " and c.branchcode = " & mbranchcode & " "
            End If

            If objCall.GetReport(10276, RptFileTypeEnum.CrystalReport, True) = True Then

                ' `dbHelper.GetFieldNames` expands every column of the alert table under alias
                ' `c`.
                strsql = " select " & dbHelper.GetFieldNames("cashintransitalert", "c") & ",u.AlphaCode from cashintransitalert c,users u where c.opr = u.code "

                ' For Oracle, the formatted date string is upper-cased before it is compared with
                ' `Trndate`.
                If DBType = DataBaseTypeEnum.Oracle Then
                    strsql = strsql & " and Trndate = '" & GetDateStringForSQL(CDate(pDate), False).ToUpper & "'" & strBranch
                Else
                    strsql = strsql & " and TrnDate ='" & GetDateStringForSQL(CDate(pDate), False) & "'" & strBranch
                End If
                ' Types 1 and 2 filter on `TrnType`. Type 3, or any other value, adds no filter,
                ' so both types appear.
                Select Case pTransType
                    Case 1
                        strsql = strsql & " and TrnType=1"
                    Case 2
                        strsql = strsql & " and TrnType=2"
                    Case 3
                End Select

                ' Unlike the other two methods, the empty check sits inside the successful-load
                ' branch. Nothing is bound when no rows match.
                dt = OpenDataTable(strsql, "", True)
                If dt.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                objCall.m_Report.Database.Tables(0).SetDataSource(dt)

                CType(objCall.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(objCall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Limit Over Drawn Cash In Transait Report on " & CDate(pDate).ToString("dd/MM/yyyy")
                CType(objCall.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Trim(userid) & "/" & Trim(Str(terminalid))
                ' The system-date box shows the working date passed in, not the machine date.
                CType(objCall.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mworkingdate.ToString("dd/MM/yyyy")

            Else
                blnData = False
                Return Nothing
            End If
            blnData = True
            Return objCall.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitOverDrawnCashInTransit", g_modName, True)
        Finally
            ' Only the local reference is cleared. The returned `ReportDocument` is still held by
            ' the caller.
            objCall = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Produces the NPA register in two passes. The first builds per-account detail with balance,
    ''' interest, security, recoveries and limits. The second wraps that same SQL into per-NPA-code
    ''' totals with computed provisions. Detail feeds the main report and totals feed its summary
    ''' subreport.
    ''' </summary>
    Public Function GetNRBNpaRegister(ByRef blnData As Boolean, ByVal dblLStAcno As Double, ByVal dblLEndAcno As Double, _
                                         ByVal vrLStDate As Date, ByVal mWorkingDate As Date, _
                                         ByVal mBranchID As Integer, ByVal mUserID As String, _
                                         ByVal mTerminalID As Integer, ByVal mStatus As Integer, _
                                         ByVal mNpaCode As Integer, Optional ByVal mDetail As Boolean = True, Optional ByVal intFromAcType As Integer = 0, _
                                         Optional ByVal intToAcType As Integer = 0, Optional ByVal mToNPACode As Integer = 0, _
                                         Optional ByVal MChkNewSumm As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument


        Dim m_Report As New clsCallReport
        Dim strsql As String = ""
        Dim dt As New DataTable
        Dim dt1 As New DataTable
        Dim strCondition As String = ""
        Dim repNo As Short
        Dim strLang As String = ""
        Dim mRegionCode As String = String.Empty
        ' The UI culture name is later used to fetch the account-status description in the user's
        ' language, falling back to EN-US.
        Dim cultInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        strLang = cultInfo.TextInfo.CultureName
        Dim tablename As String
        ' Selects the transaction table for the day before the report date. Example: `vrLStDate` 1
        ' Apr gives the March table, which `netrecovery` reads.
        tablename = GetTrnMonthTableName(DateAdd(DateInterval.Day, -1, vrLStDate), True)

        Try
            Dim FinYearStartdate As DateTime
            Dim FinYearToDate As DateTime
            Dim code As Short

            ' Stays Nothing unless every step through the final assignment succeeds.
            GetNRBNpaRegister = Nothing
            ' Status 0 means all statuses.
            If mStatus <> 0 Then
                strCondition = " and a.status = " & mStatus
            End If

            ' Example: codes 2 and 4 give BETWEEN 2 AND 4, and code 3 with an upper code of 0
            ' gives = 3. When the first code is 0, only the `npacode` > 0 rule below applies.
            If mNpaCode <> 0 And mToNPACode <> 0 Then
                strCondition = strCondition & " And NPACode between " & mNpaCode & " And " & mToNPACode
            ElseIf mNpaCode <> 0 Then
                strCondition = strCondition & " And NPACode =" & mNpaCode
            End If

            ' The account-type range is applied only when both bounds are positive.
            If intFromAcType > 0 And intToAcType > 0 Then
                strCondition = strCondition & " And A.AcType between " & intFromAcType & " and " & intToAcType & " "
            End If


            repNo = 10277
            ' The financial year runs from April to March. Example: working date 15 Feb 2024 gives
            ' 01/04/2023 to 31/03/2024, and 10 May 2024 gives 01/04/2024 to 31/03/2025. The
            ' string-to-date conversion depends on the current culture reading day first.
            code = Month(mWorkingDate)

            If code <= 3 Then
                FinYearStartdate = "01/04/" & Year(mWorkingDate) - 1
                FinYearToDate = "31/03/" & Year(mWorkingDate)
            Else
                FinYearStartdate = "01/04/" & Year(mWorkingDate)
                FinYearToDate = "31/03/" & Year(mWorkingDate) + 1
            End If

            ' `MChkNewSumm` is emitted as a constant `Summary` column. Each overdue figure is due
            ' minus received, with nulls counted as 0. `FinIntAmt` totals interest applied within
            ' the financial year.
            strsql = "Select " & MChkNewSumm & " as Summary, " & GetIsNullForSQL() & "(l.InstalmentAmount,0) as InstalmentAmount ," & _
                            GetIsNullForSQL() & "((" & GetIsNullForSQL() & "(l.DueInterest,0) - " & GetIsNullForSQL() & "(l.RecInterest,0)),0) as overInt,  " & _
                        GetIsNullForSQL() & "((" & GetIsNullForSQL() & "(l.dueprinciple,0) - " & GetIsNullForSQL() & "(l.recprinciple,0)),0) as overPrincipal,  " & _
                        GetIsNullForSQL() & "((" & GetIsNullForSQL() & "(l.DueCharges,0) - " & GetIsNullForSQL() & "(l.RecCharges,0)),0) as overCharges,  " & _
                        GetIsNullForSQL() & "((" & GetIsNullForSQL() & "(l.DueInstalment,0) - " & GetIsNullForSQL() & "(l.PaidInstalment,0)),0) as oDUInstall," & _
                        GetIsNullForSQL() & "(l.NumberOfInst,0) as NumberOfInst,  (" & _
                           GetIsNullForSQL() & "(l.DueInterest,0)) as Dueinterest, " & _
                       GetIsNullForSQL() & "((" & GetIsNullForSQL() & "(l.DueInterest,0) + " & GetIsNullForSQL() & "(l.DueCharges,0) + " & GetIsNullForSQL() & "(l.DuePrinciple,0)),0) as DueAmount,   " & _
                       GetIsNullForSQL() & "((select sum(amount) from interestmaster where intapplydate between '" & GetDateStringForSQL(FinYearStartdate, False) & "' And '" & _
                       GetDateStringForSQL(FinYearToDate, False) & "' and acno = am.acno),0) as FinIntAmt , NPACode, a.BranchCode," & _
                       GetIsNullForSQL() & "(np.classification,'') as npadescr, a.Acno, at.Alphacode ,a.name, "

            ' On the working date, principal is the live `clearbalance`. For an earlier date it is
            ' that day's closing balance, or else the opening balance of the next later balance
            ' row, or else the account's opening balance. Oracle limits subqueries with
            ' `rownum<2`, and others use `top 1`.
            If mWorkingDate = vrLStDate Then
                strsql = strsql & " clearbalance as Principle, "
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                strsql = strsql & " nvl((select closingbalance from (select closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(vrLStDate, False) & "') where rownum<2), " & _
                         " nvl((select openingbalance from (select openingbalance from balances where acno=a.acno and trndate >'" & GetDateStringForSQL(vrLStDate, False) & "' order by trndate) where rownum<2),a.openingbalance)) as Principle ,"
            Else
                strsql = strsql & " isnull((select top 1 closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(vrLStDate, False) & "'), " & _
                         " isnull((select top 1 openingbalance from balances where acno=a.acno and trndate >'" & GetDateStringForSQL(vrLStDate, False) & "' order by trndate),a.openingbalance)) as Principle ,"

            End If


            ' Interest is nature-1 interest applied in the twelve months up to the NPA date, minus
            ' the amount recovered against it. Only the date-arithmetic syntax differs between
            ' databases.
            If DBType = DataBaseTypeEnum.Oracle Then
                strsql = strsql & GetIsNullForSQL() & "((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between add_months(am.npadate,-12) and am.npadate and acno = am.acno),0)  - " & _
                   GetIsNullForSQL() & "((Select sum(Amountrec) from interestmaster where intnature =1 and intapplydate between add_months(am.npadate,-12) and am.npadate and acno = am.acno),0) "
            Else
                strsql = strsql & GetIsNullForSQL() & "((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between dateadd(year, -1, am.npadate) and am.npadate and acno = am.acno),0)  - " & _
                   GetIsNullForSQL() & "((Select sum(Amountrec) from interestmaster where intnature =1 and intapplydate between dateadd(year, -1, am.npadate) and am.npadate and acno = am.acno),0) "

            End If

            ' Security sums field 99 of `SecurityData`. `netrecovery` is credits of type 1–3 since
            ' the NPA date in the month table, less outward returns. `Fin_YearCredit` does the
            ' same over the financial year from `MonthlyTransactions`. Limit dates are also mapped
            ' to region dates through `RegionDateMst`.
            strsql = strsql & " as Interest , " & _
                       GetIsNullForSQL() & "((Select sum(sd.valuen) from SecurityData sd where sd.acno = a.acno and sd.fieldnumber = 99) ,0) as Security,  am.npadate, " & _
                       GetIsNullForSQL() & "(interestind7,0) + " & GetIsNullForSQL() & "(penalinterestind7,0) AS NPAINT , " & _
                       GetIsNullForSQL() & "(np.amtprorate ,0) as NPAProvision,  " & _
                       GetIsNullForSQL() & "((Select sum(Amount) from LimitAccount la where  la.acno = a.acno),0) as sanctionamount,  " & _
                       "(Select min(docRenewaldate) from LimitAccount la where  la.acno = a.acno) as DocumentRenDate,  " & _
                       " (Select min(sanctiondate) from LimitAccount la where  la.acno = a.acno) as sanctiondate,(Select min(renewaldate) from LimitAccount la where  la.acno = a.acno) as LimitExpiryDate , (" & _
                       GetIsNullForSQL() & "((Select sum(Amount) from " & tablename & " where status = 0 and authorised = 1 and crdr in (1,2,3) and acno = am.acno and trndate >= am.npadate ),0) - " & GetIsNullForSQL() & _
                       "((Select sum(o.Amount) from outwardreturn o where o.acno = am.acno and o.trndate >= (select min(trndate) from " & tablename & ") and status = 0 and authorised = 1),0)) as  netrecovery , (" & _
                       GetIsNullForSQL() & "((Select sum(Amount) from MonthlyTransactions where status = 0 and authorised = 1 and crdr in (1,2,3) and acno = am.acno and trndate between '" & _
                       GetDateStringForSQL(FinYearStartdate, False) & "' And '" & GetDateStringForSQL(FinYearToDate, False) & "' ),0) - " & _
                       GetIsNullForSQL() & "((Select sum(o.Amount) from outwardreturn o where o.acno = am.acno and o.trndate between '" & _
                       GetDateStringForSQL(FinYearStartdate, False) & "' And '" & GetDateStringForSQL(FinYearToDate, False) & "' and status = 0 and authorised = 1),0)) as Fin_YearCredit  , " & _
                       GetIsNullForSQL() & "((Select Descr From Accountstatus where code = a.status and UPPER(langid) = '" & strLang.ToUpper.Trim & "'),(Select Descr From Accountstatus where code = a.status and UPPER(langid) = 'EN-US')) as AcStatus,a.Openingdate AS Openingdate, " & _
                       "(select  regionDate from RegionDateMst where englishdate = (Select min(sanctiondate) from LimitAccount la where  la.acno = a.acno))regSanctionDate,  " & _
                       "(select  regionDate from RegionDateMst where englishdate = (Select min(renewaldate) from LimitAccount la where  la.acno = a.acno))regLimitExpireDate,a.customerNumber,at.AccountName "

            ' Both join forms keep accounts that have no loan-detail row or no matching NPA
            ' parameter. Those columns then read as null and are turned into 0 or ''.
            If DBType = DataBaseTypeEnum.Oracle Then
                strsql = strsql & " from accounts a, loandetails l,  Accounttype at , accountmaster am , iNPAParameter np  where a.acno = l.acno(+) and npacode = np.code(+) and  (at.code = a.actype And a.acno = am.acno And "
            Else
                strsql = strsql & " from accounts a left outer join loandetails l on l.acno = a.acno ,  Accounttype at , accountmaster am left outer join iNPAParameter np on np.code = npacode where (at.code = a.actype And a.acno = am.acno And "
            End If

            ' Only accounts with a positive NPA code, status other than 9, and the currency of
            ' their account type are included. This ORDER BY must stay the last text in `strsql`.
            strsql = strsql & " " & GetIsNullForSQL() & "(npacode, 0) > 0) and at.currencycode = a.currencycode and " & _
                GetIsNullForSQL() & "(a.status,0) <> 9 and a.acno between " & dblLStAcno & " and " & dblLEndAcno & strCondition & " order by NpaCode, a.acno"

            AddToLog("GetNRBNpaRegister", strsql)
            dt = OpenDataTable(strsql, "", True)

            AddToLog("GetNRBNpaRegister", strsql)

            ' Reuses the detail SQL as a derived table. `Left(..., Len - 25)` strips exactly the
            ' 25-character " order by NpaCode, a.acno" suffix, so any change to that suffix must
            ' keep this length in step. The exposure used for provision is |Principle| − Interest.
            strsql = "Select  NPACode, Branchcode, npadescr, Alphacode, Sum(x.Principle) as PrincAmt, (Sum(abs(Principle)) - Sum(Interest)) as Balance , " & _
            "Sum(Interest) as interest ,sum(Security) as Security, sum(npaint) as npaint, (NPAProvision) as NPAProvision, " & _
            "sum(sanctionamount) as sanctionamount, Count(*) as NoofAc,  Sum(PrinProv) as NewPrinProv " & _
            "From (SELECT  ab.NPACode,ab.BranchCode,ab.npadescr,ab.Acno,ab.Alphacode,ab.name,ab.Principle,ab.Interest,ab.Security,ab.npadate, " & _
                  vbTab & " ab.NPAINT,ab.NPAProvision,ab.sanctionamount,ab.sanctiondate,ab.netrecovery,ab.AcStatus, " & _
                  vbTab & "(case when Principle > 0 then 0 " & _
                  "         when NPAcode=2 then ((abs(Principle) - Interest)* NPAProvision / 100)  " & _
                  vbTab & "      when npacode > 2 and security = 0 then (abs(Principle) - Interest) " & _
                  vbTab & "      when security < (abs(Principle) - Interest) then " & _
                  vbTab & vbTab & "(Security * NPAProvision /100) + ((abs(Principle) - Interest) - Security)  " & _
                  "           Else " & _
                  vbTab & vbTab & "((abs(Principle) - Interest)* NPAProvision / 100) " & _
                  vbTab & "end )as PrinProv " & _
            " From (" & _
            Left(strsql, Len(strsql) - 25) & _
            ") ab ) x group by NPACode, Branchcode, npadescr, Alphacode,NPAProvision"

            dt1 = OpenDataTable(strsql, "", True)
            AddToLog("GetNRBNpaRegister", strsql)
            ' Only the detail table is checked for rows, so the summary may be empty while the
            ' report is still produced.
            If dt.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            ' The layout is loaded as `ExcelFile`. Errors while filling the header texts are
            ' swallowed, so a layout missing one of these objects still yields a report.
            If m_Report.GetReport(repNo, RptFileTypeEnum.ExcelFile, True) = True Then
                Try
                    CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserID & "/" & mTerminalID
                    CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                    CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Customer Wise Classified Loan Loss Provision Description "
                    CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtSubRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                    " AS On " & GetRegionDateString(vrLStDate, True, 1, "", True) & "   " & vrLStDate.ToString("dd/MM/yyyy")

                Catch ex As Exception
                End Try
            Else
                ' A failed load returns Nothing without touching `blnData`.
                Return Nothing
            End If

            m_Report.m_Report.Database.Tables(0).SetDataSource(dt)
            ' The summary rows are bound to the subreport by its file name, which must match the
            ' name embedded in the layout.
            m_Report.m_Report.Subreports("NPAAcSummaryForMaha.rpt").Database.Tables(0).SetDataSource(dt1)

            blnData = True
            GetNRBNpaRegister = m_Report.m_Report
            dt = Nothing
            m_Report = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNRBNpaRegister", g_modName, True)
        End Try
    End Function


End Class
