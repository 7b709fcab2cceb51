' Builds a Crystal Reports NPA register for a range of loan and advance accounts (account base
' types 4 and 5) as on a chosen date, on either Oracle or SQL Server. The parameters are first
' turned into SQL fragments: extra WHERE conditions, an NPA interest expression, an optional
' historical-classification join and a WITH clause. These fragments are spliced into one of
' several query texts, chosen by database type and report variant, so they must be built before
' any query text that uses them. The rows returned by OpenDataTable are bound to table 0 of a
' layout loaded by id through clsCallReport, after its header text objects are filled. In the
' detail path the same query text is then wrapped as a derived table to feed summary subreports,
' so its column names and ORDER BY wording must stay in step with those wrappers.
Imports System.Math
Imports Solroza.Banking.CBS.Enums
Imports System.Configuration
Imports System.Transactions
Imports System.Globalization
Imports System.Threading
Imports System.Text

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns a bound NPA report for accounts dblLStAcno..dblLEndAcno as on vrLStDate, or Nothing
    ''' with blnData False when no rows match. When vrLStDate equals mWorkingDate, live balances are
    ''' used; otherwise balances are rebuilt from history. mDetail picks the detail variants, and
    ''' otherwise mForAcTypeSumm picks the account-type summary over the classification summary.
    ''' </summary>
    Public Function GetNPARegisterForMaha(ByRef blnData As Boolean, dblLStAcno As Double, dblLEndAcno As Double, vrLStDate As Date, mWorkingDate As Date, mBranchID As Integer, mUserID As String, mTerminalID As Integer, mStatus As Integer, mNpaCode As Integer, Optional mDetail As Boolean = True, Optional intFromAcType As Integer = 0, Optional intToAcType As Integer = 0, Optional mToNPACode As Integer = 0, Optional mCreditBal As Boolean = False, Optional mchkClasiiNpa As Boolean = False, Optional mChkSecUnSec As Short = 0, Optional MChkNewSumm As Boolean = False, Optional mForAcTypeSumm As Boolean = False, Optional slabWiseSummary As Short = 0, Optional slab1 As Decimal = 0, Optional slab2 As Decimal = 0, Optional NonPerformanceLoanRep As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Layout id used by the detail path only. The two summary paths pass their own fixed ids
        ' to GetReport.
        Dim mReportID As Short
        ' Loads the Crystal layout by id. Its m_Report is the ReportDocument that gets filled,
        ' bound and returned.
        Dim rptSTD As New clsCallReport
        ' Title prefix for the detail header. The non-performance variant replaces it, and the
        ' summary headers write their own literal title instead.
        Dim strRptName As String = "NPA Report "
        ' Select expression for the NPAINT column. It is spliced unchanged into every detail query
        ' on both databases.
        Dim stradv As String
        ' Holds the subreport query text. It wraps the already-built detail query rather than
        ' repeating its filters.
        Dim mTmon As String
        ' Financial-year bounds. They are assigned only in the two classification detail branches,
        ' just before the queries that read them.
        Dim dtFrom As DateTime, dtTo As DateTime
        ' Rows bound to table 0 of the main layout. Its row count decides between returning a
        ' report and returning Nothing.
        Dim dtdata As New DataTable
        ' Rows for whichever subreport is being fed. The same variable is reused for the account
        ' summary and for the slab summary.
        Dim dt As New DataTable
        Dim strQuery As String = ""
        ' Filled only in the slab variant, where it becomes the complement query for the
        ' NPASlabSummary subreport.
        Dim sb As StringBuilder
        sb = New StringBuilder
        Dim strOraLang As String = ""
        ' Holds either the i2 historical-classification join or a single space, so it can be
        ' concatenated into FROM clauses in every case.
        Dim strFirstPart As String = ""
        ' Starts empty, so when no optional filter is requested nothing is appended after the
        ' account-number range.
        Dim sbAmount As String = ""
        ' Prefixed only onto Oracle query texts. The SQL Server queries reach later balance rows
        ' with top 1 subqueries instead.
        Dim strInline1With As String = ""
        ' Month-table name read by the netrecovery sums. In the account-type summary it is
        ' overwritten with a join clause or an empty string.
        Dim strExtraTrnTable As String = ""
        ' Name of the per-run temp table. Finally reads it again, even on paths that never create
        ' the table.
        Dim mTempTbl As String = ""
        Dim strDrInterest As String = ""
        Dim intBankNature As Short
        Dim cm As CultureInfo

        ' Read once here. The value later chooses whether the i2 historical join is used and which
        ' NPAINT expression is selected.
        intBankNature = getBankNature()
        ' Appending "" turns a missing setting into an empty string, so ToUpper cannot fail on
        ' Nothing.
        If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "MIDETIA" Then
            ' drinterest is zeroed for loans whose InstallmentType is non-zero. Only the general
            ' SQL Server detail query uses this expression.
            strDrInterest = " case " & GetIsNullForSQL() & "(l.InstallmentType,0) When 0 then am.drinterest else 0 End drinterest "
        Else
            ' Every other bank selects the raw column.
            strDrInterest = " am.drinterest "
        End If

        ' The UI culture name is matched against Accountstatus.langid. If that language has no
        ' row, the en-US description is used.
        cm = Thread.CurrentThread.CurrentUICulture
        ' CultureName is placed verbatim inside a quoted literal in the status lookups. For
        ' example, an en-US UI culture makes both lookups fall on the same row.
        strOraLang = cm.TextInfo.CultureName

        ' The month table is chosen for the day before the as-on date. The netrecovery sums read
        ' it both as a source and for the earliest trndate.
        strExtraTrnTable = GetTrnMonthTableName(DateAdd(DateInterval.Day, -1, vrLStDate), True)


        ' Stays empty unless mChkSecUnSec is 1 or 2. It is spliced into the Oracle
        ' non-classification detail query and the SQL Server slab and general queries, but not
        ' into the classification or summary queries.
        Dim strAcTypeOper As String = ""

        ' Any failure inside is rethrown through LANVOVEXError, and the Finally block still runs
        ' its database-specific cleanup.
        Try
            ' Set first so every early Exit Function returns Nothing.
            GetNPARegisterForMaha = Nothing

            ' This temp table holds financial-year credits for the classification detail query.
            ' Time, a random 0..999 and the terminal id go into the name to keep concurrent runs
            ' apart. On SQL Server the # prefix makes it a session temp table.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Example: at 14:05:09, with Rnd giving 0.4217 and terminal 7, the name is
                ' TmpMonTrans0205094217. The hh format gives a 12-hour hour (02), and Int
                ' truncates 421.7 to 421.
                mTempTbl = "TmpMonTrans" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & mTerminalID
            Else
                ' Built the same way, with a leading # on SQL Server.
                mTempTbl = "#TmpMonTrans" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & mTerminalID
            End If

            ' sbAmount gathers extra WHERE conditions, each starting with "and", so it can be
            ' appended straight after the account-number range. A status of 0 means no status
            ' filter.
            If mStatus <> 0 Then
                ' Example: mStatus 3 gives " and a.status = 3".
                sbAmount = " and a.status = " & mStatus
            End If
            ' A range applies only when both NPA codes are non-zero, and a lone from-code gives an
            ' exact match. A lone to-code with mNpaCode 0 adds no NPA filter.
            If mNpaCode <> 0 And mToNPACode <> 0 Then
                ' Example: mNpaCode 2 and mToNPACode 4 with no status filter give " And am.NPACode
                ' between 2 And 4". BETWEEN includes both ends, so codes 2, 3 and 4 pass.
                sbAmount = IIf(sbAmount = "", " And am.NPACode between " & mNpaCode & " And " & mToNPACode, sbAmount & " and am.NPACode BetWeen " & mNpaCode & " And " & mToNPACode)
            ElseIf mNpaCode <> 0 Then
                ' Example: mNpaCode 3 alone gives " And am.NPACode =3".
                sbAmount = IIf(sbAmount = "", " And am.NPACode =" & mNpaCode, sbAmount & " and am.NPACode = " & mNpaCode)
            End If
            ' For JCB back-dated runs the NPA filter must test the historical code from the i2
            ' join, not the current code on accountmaster. This only works in query text that
            ' includes that join.
            If intBankNature = EnumClass.BankNatureEnum.JCB And mWorkingDate <> vrLStDate Then
                ' Every am.NPACode already in sbAmount becomes i2.NPACode. The classification
                ' summary later turns i2. back into am., because that query has no i2 join.
                sbAmount = Replace(sbAmount, "am.NPACode", "i2.NPACode")
            End If

            ' Both bounds must be positive before any type filter is added wherever sbAmount is
            ' used. If either is 0, all types in base types 4 and 5 are kept.
            If intFromAcType > 0 And intToAcType > 0 Then
                ' Example: types 11 and 15 give " And A.AcType between 11 and 15 ".
                sbAmount = sbAmount & " And A.AcType between " & intFromAcType & " and " & intToAcType & " "
            End If
            If mCreditBal = True Then
                ' When the as-on date is the working date, the live balance column is tested
                ' directly.
                If mWorkingDate = vrLStDate Then
                    ' Only a balance below zero passes, so an account with a zero or positive
                    ' balance is dropped from the report.
                    sbAmount = sbAmount & " And ClearBalance < 0 "
                Else

                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' The balance is below zero on the as-on date. The Oracle form reads
                        ' inline1, which only the WITH clause of the query it is appended to can
                        ' supply.
                        sbAmount = sbAmount & " And NVL((select closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(vrLStDate, False) & "' and rownum<2), " & _
                                                  " NVL((select inline1.openingbalance from inline1 where inline1.acno=a.acno and rownum<2),a.openingbalance)) < 0 "
                    Else
                        ' On SQL Server the fallback reads balances directly. Ordering by trndate
                        ' makes top 1 pick the earliest row after the as-on date, so no WITH
                        ' clause is needed.
                        sbAmount = sbAmount & " And isnull((select top 1 closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(vrLStDate, False) & "'), " & _
                                                  " isnull((select top 1 openingbalance from balances where acno=a.acno and trndate >'" & GetDateStringForSQL(vrLStDate, False) & "' order by trndate),a.openingbalance)) < 0 "

                    End If
                End If
            End If

            ' The Oracle WITH clause that supplies inline1 to the back-dated balance lookups and to
            ' the Oracle credit-balance filter in sbAmount.
            strInline1With = " with inline1 as (SELECT   acno,openingbalance" & _
                                "  FROM balances WHERE trndate >'" & GetDateStringForSQL(vrLStDate, False) & "' ORDER BY trndate) "

            ' 1 or 2 filters IsOpenEndedFD to that value, and any other value leaves the filter
            ' off.
            If mChkSecUnSec = 1 Or mChkSecUnSec = 2 Then
                ' Example: mChkSecUnSec 2 gives " and at.IsOpenEndedFD = 2 ".
                strAcTypeOper = " and at.IsOpenEndedFD = " & mChkSecUnSec & "  "
            End If

            stradv = ""

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' Example: interestind7 1200 with a null penalinterestind7 gives NPAINT 1200,
                ' because NVL turns the null into 0.
                stradv = " NVL(interestind7,0) + NVL(penalinterestind7,0) AS NPAINT "
            Else
                ' Same sum on SQL Server, with ISNULL in place of NVL.
                stradv = " ISNULL(interestind7,0) + ISNULL(penalinterestind7,0) AS NPAINT"

            End If

            ' Assigned after the DB-specific form, so for this bank nature NpaInterest is always
            ' added to NPAINT on either database.
            If intBankNature = EnumClass.BankNatureEnum.SongyaBankingsystem Then
                ' GetIsNullForSQL supplies the null-replacing function for the active database.
                ' Example: interestind7 1200, NpaInterest 800 and penalinterestind7 300 give
                ' NPAINT 2300.
                stradv = " (" & GetIsNullForSQL() & "(interestind7,0) + " & GetIsNullForSQL() & "(NpaInterest,0) + " & GetIsNullForSQL() & "(penalinterestind7,0)) AS NPAINT"
            End If

            ' The slab variant later replaces this choice with 13435. NonPerformanceLoanRep 1
            ' selects 13654 only when the new summary is off.
            If mDetail = True Then
                ' Classification on selects 10192. Otherwise the new summary selects 10187, and
                ' the remaining case selects 10144, or 13654 when NonPerformanceLoanRep is 1.
                If mchkClasiiNpa = False Then
                    If MChkNewSumm = True Then
                        mReportID = 10187
                    Else
                        mReportID = 10144
                        If NonPerformanceLoanRep = 1 Then
                            mReportID = 13654
                        End If
                    End If
                Else
                    mReportID = 10192
                End If

                ' The Oracle detail queries use old-style (+) outer joins on loandetails and
                ' iNPAParameter. An account with no loan row or no parameter row is therefore
                ' still listed, with nulls in those columns.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                    ' Non-classification Oracle detail: one row per account with a positive NPA
                    ' code, ordered by NPA code and then account number.
                    If mchkClasiiNpa = False Then
                        ' The text starts with the WITH clause so that inline1 is visible both to
                        ' the back-dated Principle and to the Oracle credit filter carried in
                        ' sbAmount.
                        strQuery = strInline1With
                        ' NPASubcodeDescr compares the NVL of both codes against 0, so a null
                        ' subcode on both sides still finds its name.
                        strQuery = strQuery & "Select at.accountname, NVL(at.IsOpenEndedFD,0) as IsOpenEndedFD ,at.code, NPACode ,( select  NVL(l.Name,'') " & _
                                            "from	NPASubCodeMst l   where(NVL(l.NPAcode, 0) = NVL(am.NPACode, 0))  and NVL(l.NPASubcode,0) = NVL(am.NPASubcode,0))  as NPASubcodeDescr" & _
                                            ", a.BranchCode,NVL(np.classification,'') as npadescr, a.Acno, at.Alphacode ,a.name,"
                        If mWorkingDate = vrLStDate Then
                            ' Live balance taken from clearbalance when the as-on date is the
                            ' working date.
                            strQuery = strQuery & " clearbalance as Principle, "
                        Else
                            ' For a back-dated run the balance is rebuilt in order of preference.
                            ' First comes the closing balance on that date, then the opening
                            ' balance of a later balances row through inline1, and last the
                            ' account's opening balance. rownum<2 keeps a single row per lookup.
                            strQuery = strQuery & " NVL((select closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(vrLStDate, False) & "' and rownum<2)," & _
                                                " NVL((select inline1.openingbalance from inline1 where inline1.acno=a.acno and rownum<2),a.openingbalance)) as Principle,"
                        End If

                        ' Interest is interest applied minus interest recovered, for intnature 1
                        ' rows in the 365 days up to npadate. Example: applied 12000 and recovered
                        ' 4500 give Interest 7500. Oracle subtracts 365 days, so across a leap day
                        ' this window is one day shorter than the SQL Server calendar-year window.
                        strQuery = strQuery & " NVL((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between am.npadate-365 and am.npadate" & _
                                              " and acno = am.acno),0)  - NVL((Select sum(Amountrec) from interestmaster where intnature =1 and intapplydate between am.npadate-365 and am.npadate" & _
                                             " and acno = am.acno),0)  as Interest ," & _
                                             " NVL((Select sum(sd.valuen) from SecurityData sd where sd.acno = a.acno and sd.fieldnumber = 99) ,0) as Security, " & _
                                             " am.npadate, " & stradv & " , NVL(np.amtprorate ,0) as NPAProvision, " & _
                                             " NVL((Select sum(Amount) from LimitAccount la where  la.acno = a.acno and NVL(la.status,0) <> 9),0) as sanctionamount, " & _
                                             "(Select min(sanctiondate) from LimitAccount la where  la.acno = a.acno) as sanctiondate," & _
                                             "(Select min(renewaldate) from LimitAccount la where  la.acno = a.acno and NVL(la.status,0)<>9 and la.authorised=0 ) as LimitExpiryDate ," & _
                                             " (NVL((Select sum(Amount) from " & strExtraTrnTable & " where status = 0 and authorised = 1 and crdr in (1,2,3) and acno = am.acno and trndate >= am.npadate ),0)" & _
                                             " - NVL((Select sum(o.Amount) from outwardreturn o where o.acno = am.acno and o.trndate >= (select min(trndate)" & _
                                             " from " & strExtraTrnTable & ") and status = 0 and authorised = 1),0)) as  netrecovery ,(Select min(Documentdate) from LimitAccount la where " & _
                                             " la.acno = a.acno and nvl(la.status,0)<>9 and la.authorised=0 ) as DocumentDate ," & _
                                             "NVL((Select Descr From Accountstatus where code = a.status and langid = '" & strOraLang & "')," & _
                                             "(Select Descr From Accountstatus where code = a.status and langid = 'en-US')) as AcStatus," & _
                                             "a.Openingdate AS Openingdate, NVL((NVL(l.DueInstalment,0) - NVL(l.PaidInstalment,0)),0) as oDUInstall,am.drinterest,am.accumulatedint" & _
                                             " from accounts a, loandetails l, Accounttype at ," & _
                                             "  accountmaster am, iNPAParameter np " & _
                                             " where a.acno=l.acno(+) and at.code = a.actype and at.currencycode = a.currencycode " & _
                                             " And a.acno = am.acno And am.npacode = np.code(+) and am.NPASubcode = np.NPASubcode(+) " & _
                                             " and NVL(npacode, 0) > 0 and ((NVL(a.status,0) <> 9) or (NVL(a.status,0)=9 and a.Closingdate >= '" & GetDateStringForSQL(vrLStDate, False) & "')) and a.acno between " & dblLStAcno & " and " & dblLEndAcno & sbAmount & " " & strAcTypeOper & " and at.basetype in (4,5) order by NpaCode, a.acno"

                    Else
                        Dim intMonth As Short

                        ' The financial year runs April to March. February 2024 gives
                        ' 01/04/2023..31/03/2024, and May 2024 gives 01/04/2024..31/03/2025.
                        intMonth = Month(mWorkingDate)
                        ' January to March belong to the financial year that began the previous
                        ' April.
                        If intMonth <= 3 Then
                            ' CDate reads these strings under the current culture, so they mean 1
                            ' April and 31 March only where the date format puts the day first.
                            dtFrom = CDate("01/04/" & Year(mWorkingDate) - 1)
                            dtTo = CDate("31/03/" & Year(mWorkingDate))
                        Else
                            dtFrom = CDate("01/04/" & Year(mWorkingDate))
                            dtTo = CDate("31/03/" & Year(mWorkingDate) + 1)
                        End If

                        ' Same WITH prefix as the other Oracle query, so inline1 is available to
                        ' the back-dated Principle below.
                        strQuery = strInline1With

                        ' Each overdue figure is due minus received. Example: DueInterest 9000 and
                        ' RecInterest 6000 give overInt 3000, and a missing loandetails row gives
                        ' 0 everywhere.
                        strQuery = strQuery & "Select NVL(l.InstalmentAmount,0) as InstalmentAmount ,NVL((NVL(l.DueInterest,0) - NVL(l.RecInterest,0)),0) as overInt, " & _
                                            " NVL((NVL(l.dueprinciple,0) - NVL(l.recprinciple,0)),0) as overPrincipal, " & _
                                            " NVL((NVL(l.DueCharges,0) - NVL(l.RecCharges,0)),0) as overCharges, " & _
                                            " NVL((NVL(l.DueInstalment,0) - NVL(l.PaidInstalment,0)),0) as oDUInstall," & _
                                            "NVL(l.NumberOfInst,0) as NumberOfInst, " & _
                                            " NVL((select sum(amount) from interestmaster where intapplydate between '" & GetDateStringForSQL(dtFrom, False) & "' And '" & GetDateStringForSQL(dtTo, False) & "' and acno = am.acno),0) as FinIntAmt , NPACode ,( select  NVL(l.Name,'') " & _
                                "from	NPASubCodeMst l   where(NVL(l.NPAcode, 0) = NVL(am.NPACode, 0))  and NVL(l.NPASubcode,0) = NVL(am.NPASubcode,0))  as NPASubcodeDescr" & _
                                            "  , a.BranchCode,NVL(np.classification,'') as npadescr, a.Acno, at.Alphacode ,a.name, "

                        If mWorkingDate = vrLStDate Then
                            strQuery = strQuery & " clearbalance as Principle, "
                        Else
                            ' Same three-step balance fallback as the non-classification Oracle
                            ' query.
                            strQuery = strQuery & " NVL((select closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(vrLStDate, False) & "' and rownum<2)," & _
                                                " NVL((select inline1.openingbalance from inline1 where inline1.acno=a.acno and rownum<2),a.openingbalance)) as Principle,"
                        End If
                        ' Here npadate is the earliest RenewalDate among limit rows whose status
                        ' is not 9 and whose authorised flag is 0. The accountmaster value is kept
                        ' alongside as npadate1.
                        strQuery = strQuery & "NVL((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between am.npadate-365 and am.npadate" & _
                                              " and acno = am.acno),0)  - NVL((Select sum(Amountrec) from interestmaster where intnature =1 and intapplydate between am.npadate-365 and am.npadate" & _
                                             " and acno = am.acno),0)  as Interest ," & _
                                             " NVL((Select sum(sd.valuen) from SecurityData sd where sd.acno = a.acno and sd.fieldnumber = 99) ,0) as Security, " & _
                                             " am.npadate as npadate1,(SELECT MIN(RenewalDate) FROM LimitAccount l WHERE l.AcNo=a.AcNo AND NVL(l.Status,0)<> 9 AND l.Authorised=0) AS npadate , " & stradv & " , NVL(np.amtprorate ,0) as NPAProvision, " & _
                                             " NVL((Select sum(Amount) from LimitAccount la where  la.acno = a.acno),0) as sanctionamount, " & _
                                             " (Select min(docRenewaldate) from LimitAccount la where  la.acno = a.acno) as DocumentRenDate, " & _
                                             "  (Select min(sanctiondate) from LimitAccount la where  la.acno = a.acno) as sanctiondate," & _
                                             "(Select min(renewaldate) from LimitAccount la where  la.acno = a.acno and nvl(la.status,0)<>9 and la.authorised=0) as LimitExpiryDate ," & _
                                             " (NVL((Select sum(Amount) from " & strExtraTrnTable & " where status = 0 and authorised = 1 and crdr in (1,2,3) and acno = am.acno and trndate >= am.npadate ),0)" & _
                                             " - NVL((Select sum(o.Amount) from outwardreturn o where o.acno = am.acno and o.trndate >= (select min(trndate)" & _
                                             " from " & strExtraTrnTable & ") and status = 0 and authorised = 1),0)) as  netrecovery ,(Select min(Documentdate) from LimitAccount la where " & _
                                             " la.acno = a.acno and nvl(la.status,0)<>9 and la.authorised=0 ) as DocumentDate ," & _
                                             " (NVL((Select sum(Amount) from MonthlyTransactions where status = 0 and authorised = 1 and crdr in (1,2,3) and acno = am.acno and trndate between '" & GetDateStringForSQL(dtFrom, False) & "' And '" & GetDateStringForSQL(dtTo, False) & "' ),0)" & _
                                             " - NVL((Select sum(o.Amount) from outwardreturn o where o.acno = am.acno and o.trndate between '" & GetDateStringForSQL(dtFrom, False) & "' And '" & GetDateStringForSQL(dtTo, False) & "'" & _
                                             " and status = 0 and authorised = 1),0)) as Fin_YearCredit " & _
                                              " , NVL((Select Descr From Accountstatus where code = a.status and langid = '" & strOraLang & "')," & _
                                             "(Select Descr From Accountstatus where code = a.status and langid = 'en-US')) as AcStatus," & _
                                             "a.Openingdate AS Openingdate,am.drinterest,am.accumulatedint" & _
                                             " from accounts a, loandetails l, Accounttype at ," & _
                                             "  accountmaster am, iNPAParameter np " & _
                                             " where a.acno=l.acno(+) and at.code = a.actype and at.currencycode = a.currencycode " & _
                                             " And a.acno = am.acno And am.npacode = np.code(+) and am.NPASubcode = np.NPASubcode(+) " & _
                                             " and NVL(npacode, 0) > 0 and ((NVL(a.status,0) <> 9) or (NVL(a.status,0)=9 and a.Closingdate >= '" & GetDateStringForSQL(vrLStDate, False) & "')) and a.acno between " & dblLStAcno & " and " & dblLEndAcno & sbAmount & " order by NpaCode, a.acno"

                    End If

                Else

                    If intBankNature = EnumClass.BankNatureEnum.JCB And mWorkingDate <> vrLStDate Then
                        ' For a back-dated JCB run, i2 supplies the classification in force on the
                        ' as-on date. It takes the inpaacmaster row with the highest auto among
                        ' rows dated on or before vrLStDate. If that row is reversed or has no
                        ' npacode, the inner join drops the account entirely.
                        strFirstPart = " inner join (select  n1.acno,n1.NpaCode,n1.NPASubcode from inpaacmaster n1 where n1.Auto=(select max(auto) " & _
                        "from inpaacmaster where acno=n1.Acno and dateofcal<='" & GetDateStringForSQL(vrLStDate, False) & "' and acno between " & dblLStAcno & " and " & dblLEndAcno & ") and (IsReversed=0 or IsReversed is null) and npacode is not null) i2 on i2.acno=a.acno "
                    Else
                        ' A single space keeps the FROM clauses well formed when no historical
                        ' join is needed.
                        strFirstPart = " "
                    End If

                    ' Non-classification SQL Server detail, built as either the slab variant or
                    ' the general variant.
                    If mchkClasiiNpa = False Then


                        ' In the slab variant, strQuery keeps only balances inside slab1..slab2,
                        ' both ends inclusive. sb carries the same base with the opposite test.
                        ' Example: slab1 100000 and slab2 500000 send 100000..500000 to the main
                        ' report, and below 100000 or above 500000 to the NPASlabSummary
                        ' subreport.
                        If slabWiseSummary = 1 Then
                            ' Overrides the id chosen above for this variant.
                            mReportID = 13435

                            ' The constant slabSummary column tells the layout which variant built
                            ' the rows. The general variant selects 2 instead.
                            strQuery = "Select 1 slabSummary,at.accountname, isnull(at.IsOpenEndedFD,0) as IsOpenEndedFD ,at.code, am.NPACode ,( select  " & GetIsNullForSQL() & "(l.Name,'') " & _
                                                   "from	NPASubCodeMst l   where(" & GetIsNullForSQL() & "(l.NPAcode, 0) = " & GetIsNullForSQL() & "(am.NPACode, 0))  and " & _
                                                   GetIsNullForSQL() & "(l.NPASubcode,0) = " & GetIsNullForSQL() & "(am.NPASubcode,0))  as NPASubcodeDescr" & _
                                                   ", a.BranchCode,isnull(np.classification,'') as npadescr, a.Acno, at.Alphacode ,a.name,"
                            If mWorkingDate = vrLStDate Then
                                strQuery = strQuery & " clearbalance as Principle, "
                            Else
                                ' Same fallback as the Oracle form, using top 1 in place of
                                ' rownum.
                                strQuery = strQuery & " isnull((select top 1 closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(vrLStDate, False) & "'), " & _
                                                    " isnull((select top 1 openingbalance from balances where acno=a.acno and trndate >'" & GetDateStringForSQL(vrLStDate, False) & "' order by trndate),a.openingbalance)) as Principle ,"
                            End If

                            ' dateadd(year, -1, ...) steps back one calendar year. Example:
                            ' npadate 28/02/2025 gives the window 28/02/2024..28/02/2025, which
                            ' includes 29/02/2024.
                            strQuery = strQuery & " isnull((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between dateadd(year, -1, am.npadate)" & _
                                                  " and am.npadate and acno = am.acno),0)  - isnull((Select sum(Amountrec) from interestmaster where intnature =1" & _
                                                  " and intapplydate between dateadd(year, -1, am.npadate) and am.npadate and acno = am.acno),0)  as Interest ," & _
                                                  " isnull((Select sum(sd.valuen) from SecurityData sd where sd.acno = a.acno and sd.fieldnumber = 99) ,0) as Security, " & _
                                                  " am.npadate, " & stradv & " , isnull(np.amtprorate ,0) as NPAProvision, " & _
                                                  " isnull((Select sum(Amount) from LimitAccount la where  la.acno = a.acno and isnull(la.status,0) <> 9),0) as sanctionamount, " & _
                                                    "(Select min(sanctiondate) from LimitAccount la where  la.acno = a.acno) as sanctiondate," & _
                                                  "(Select min(renewaldate) from LimitAccount la " & _
                                                    "where  la.acno = a.acno and IsNull(la.status,0)<>9 and la.authorised=0) as LimitExpiryDate ," & _
                                                  " (isnull((Select sum(Amount) from " & strExtraTrnTable & " where status = 0 and authorised = 1 and " & _
                                                    "crdr in (1,2,3) and acno = am.acno and trndate >= am.npadate ),0)" & _
                                                  " - isnull((Select sum(o.Amount) from outwardreturn o where o.acno = am.acno and o.trndate >= (select min(trndate)" & _
                                                  " from " & strExtraTrnTable & ") and status = 0 and authorised = 1),0)) as  netrecovery ,(Select min(Documentdate) from LimitAccount la where " & _
                                                  " la.acno = a.acno and IsNull(la.status,0)<>9 and la.authorised=0 ) as DocumentDate ," & _
                                                  "isnull((Select Descr From Accountstatus where code = a.status and langid = '" & strOraLang & "')," & _
                                                  "(Select Descr From Accountstatus where code = a.status and langid = 'en-US')) as AcStatus," & _
                                                  "a.Openingdate AS Openingdate,am.drinterest" & _
                                                  "  from accounts a inner join accountmaster am on a.acno = am.acno " & strFirstPart & " left outer join" & _
                                                  " iNPAParameter np on np.code = am.NPACode and " & GetIsNullForSQL() & "(np.NPASubcode,0) = " & GetIsNullForSQL() & "(am.NPASubcode,0) " & _
                                                  " left outer join loandetails l on l.acno = a.acno,AccountType at" & _
                                                  " where (at.code = a.actype And  isnull(am.NPACode, 0) > 0) and at.currencycode = a.currencycode" & _
                                                  " and ((IsNull(a.status,0) <> 9) or (IsNull(a.status,0)=9 and a.Closingdate >= '" & GetDateStringForSQL(vrLStDate, False) & "')) and a.acno between " & dblLStAcno & " and " & dblLEndAcno & sbAmount & " " & strAcTypeOper & " and at.basetype in (4,5) "
                            ' sb must take strQuery here, after the shared filters and before the
                            ' inside-slab condition and ORDER BY. Otherwise the complement text
                            ' would contradict the slab condition.
                            sb.Append(strQuery)
                            ' Live case: the slab test reads clearbalance directly.
                            If mWorkingDate = vrLStDate Then
                                ' Example: slab1 100000 and slab2 500000 give " and clearbalance
                                ' between 100000 and 500000".
                                strQuery = strQuery & " and clearbalance between " & slab1 & " and " & slab2
                                ' The parentheses stop the OR from binding with the AND conditions
                                ' already in the text.
                                sb.Append(" and (clearbalance < " & slab1 & " or clearbalance > " & slab2 & ")")
                            Else
                                ' Back-dated case: the Principle fallback expression is repeated
                                ' inside the slab test, because a select alias cannot be
                                ' referenced in WHERE.
                                strQuery = strQuery & " and (isnull((select top 1 closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(vrLStDate, False) & "'), " & " isnull((select top 1 openingbalance from balances where acno=a.acno and trndate >'" & GetDateStringForSQL(vrLStDate, False) & "' order by trndate),a.openingbalance))) between " & slab1 & " and " & slab2
                                ' The complement opens one outer parenthesis around both halves of
                                ' the OR, then repeats the balance expression for the below-slab1
                                ' half.
                                sb.Append(" and ((isnull((select top 1 closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(vrLStDate, False) & "'), ")
                                ' The first half closes with "< slab1 or", so an account below
                                ' slab1 goes to the subreport.
                                sb.Append(" isnull((select top 1 openingbalance from balances where acno=a.acno and trndate >'" & GetDateStringForSQL(vrLStDate, False) & "' order by trndate),a.openingbalance))) < " & slab1 & " or ")
                                ' Second copy of the balance expression, used for the above-slab2
                                ' half.
                                sb.Append(" (isnull((select top 1 closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(vrLStDate, False) & "'), ")
                                ' The final parenthesis closes the OR group opened at the start of
                                ' the complement.
                                sb.Append(" isnull((select top 1 openingbalance from balances where acno=a.acno and trndate >'" & GetDateStringForSQL(vrLStDate, False) & "' order by trndate),a.openingbalance))) > " & slab2 & " ) ")

                            End If

                            ' Only strQuery gets an ORDER BY. sb is later wrapped as a derived
                            ' table, and no ORDER BY is ever added to it.
                            strQuery = strQuery & " order by am.NPACode, a.acno"
                        Else
                            ' The general detail variant adds provision rates, instalment data,
                            ' phone, member number, latest action code, NPA reasons and instalment
                            ' frequency.
                            strQuery = "Select 2 slabSummary,at.accountname, isnull(at.IsOpenEndedFD,0) as IsOpenEndedFD ,at.code, am.NPACode ,( select  " & GetIsNullForSQL() & "(l.Name,'') " & _
                                                   "from	NPASubCodeMst l   where(" & GetIsNullForSQL() & "(l.NPAcode, 0) = " & GetIsNullForSQL() & "(am.NPACode, 0))  and " & _
                                                   GetIsNullForSQL() & "(l.NPASubcode,0) = " & GetIsNullForSQL() & "(am.NPASubcode,0))  as NPASubcodeDescr" & _
                                                   ", a.BranchCode,isnull(np.classification,'') as npadescr, a.Acno, at.Alphacode ,a.name,"
                            If mWorkingDate = vrLStDate Then
                                strQuery = strQuery & " clearbalance as Principle, "
                            Else
                                ' Same fallback as the slab variant.
                                strQuery = strQuery & " isnull((select top 1 closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(vrLStDate, False) & "'), " & _
                                                    " isnull((select top 1 openingbalance from balances where acno=a.acno and trndate >'" & GetDateStringForSQL(vrLStDate, False) & "' order by trndate),a.openingbalance)) as Principle ,"
                            End If

                            ' Beyond the slab columns, this adds the interest and unsecured
                            ' provision rates from iNPAParameter, the instalment type and the
                            ' drinterest expression chosen at the top.
                            strQuery = strQuery & " isnull((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between dateadd(year, -1, am.npadate)" & _
                                                  " and am.npadate and acno = am.acno),0)  - isnull((Select sum(Amountrec) from interestmaster where intnature =1" & _
                                                  " and intapplydate between dateadd(year, -1, am.npadate) and am.npadate and acno = am.acno),0)  as Interest ," & _
                                                  " isnull((Select sum(sd.valuen) from SecurityData sd where sd.acno = a.acno and sd.fieldnumber = 99) ,0) as Security, " & _
                                                  " am.npadate, " & stradv & " , isnull(np.amtprorate ,0) as NPAProvision, isnull(np.intprorate,0) as NPAProvisionIntRate, isnull(np.unsecamtprovrate,0) as NPAProvisionUnSecuredRate, " & _
                                                  " isnull((Select sum(Amount) from LimitAccount la where  la.acno = a.acno and isnull(la.status,0) <> 9),0) as sanctionamount, " & _
                                                    "(Select min(sanctiondate) from LimitAccount la where  la.acno = a.acno) as sanctiondate," & _
                                                  "(Select min(renewaldate) from LimitAccount la " & _
                                                    "where  la.acno = a.acno and IsNull(la.status,0)<>9 and la.authorised=0 ) as LimitExpiryDate ," & _
                                                  " (isnull((Select sum(Amount) from " & strExtraTrnTable & " where status = 0 and authorised = 1 and " & _
                                                    "crdr in (1,2,3) and acno = am.acno and trndate >= am.npadate ),0)" & _
                                                  " - isnull((Select sum(o.Amount) from outwardreturn o where o.acno = am.acno and o.trndate >= (select min(trndate)" & _
                                                  " from " & strExtraTrnTable & ") and status = 0 and authorised = 1),0)) as  netrecovery ,(Select min(Documentdate) from LimitAccount la where " & _
                                                  " la.acno = a.acno and IsNull(la.status,0)<>9 and la.authorised=0 ) as DocumentDate ," & _
                                                  " isnull((Select Descr From Accountstatus where code = a.status and langid = '" & strOraLang & "')," & _
                                                  "(Select Descr From Accountstatus where code = a.status and langid = 'en-US')) as AcStatus," & _
                                                  "a.Openingdate AS Openingdate, " & strDrInterest & ",isnull(l.DueInstalment,0) - isnull(l.PaidInstalment,0) as oDUInstall, " & GetIsNullForSQL() & "(l.installmenttype,0) As InstallmentType," & _
                                                  "cs.resphone1  ,(select top 1 case when isnull(npareasion1,0) > 0 then '1,' else '' end + " & _
                                                  "case when isnull(npareasion2,0) > 0 then '2,' else '' end + case when isnull(npareasion3,0) > 0 then '3,' else '' end + " & _
                                                  "case when isnull(npareasion4,0) > 0 then '4,' else '' end + case when isnull(npareasion5,0) > 0 then '5,' else '' end + " & _
                                                  "case when isnull(npareasion6,0) > 0 then '6,' else '' end + case when isnull(npareasion7,0) > 0 then '7,' else '' end + " & _
                                                  "case when isnull(npareasion8,0) > 0 then '8,' else '' end +  case when isnull(npareasion9,0) > 0 then '9,' else '' end + " & _
                                                  "case when isnull(npareasion10,0) > 0 then '10,' else '' end from  inpaacmaster i where i.acno= a.acno and isnull(i.status,0) <> 9 and isnull(i.isreversed,0) = 0 )" & _
                                                  " npareasons  " & _
                                                  " ,l.Instalmentamount,(select top 1 a.shortdescr from trndirectchargesentry t,actioncode a where t.actioncode = a.code " & _
                                                  "and acno =  am.acno order by trndate desc ) as ActionCode,cs.memberNo, " & _
                                                  " case when at.basetype = 4 then 'N' else (case when InstFrequency = 30 then 'M' when InstFrequency = 90 then 'Q' when InstFrequency = 180 then 'H' when InstFrequency = 365 then 'Y' else 'N' end) end as InstFreq" & _
                                                  ",at.code as AcType,am.accumulatedint "

                            ' Adds the ratetype 2 rate in force on the as-on date, taking the most
                            ' recently created one, and renames the title. This variant later
                            ' skips both summary subreports.
                            If NonPerformanceLoanRep = 1 Then
                                ' Example: two rate rows that both cover the as-on date yield the
                                ' rate1 of the one created later. With no covering row, intrate is
                                ' null.
                                strQuery = strQuery & " ,(select top 1 isnull(rate1,0) rate1 from intratemaster where ratetype=2 and acno =  am.acno and '" & GetDateStringForSQL(vrLStDate, False) & "' " & _
                                " between startingdate and endingdate order by creationdate desc) intrate "
                                ' With this title, the header reads "Non Performance Loan Report
                                ' From A/c No …".
                                strRptName = "Non Performance Loan Report "
                            End If
                            ' The inner join on customer drops any account whose customernumber
                            ' matches no customer code. The parameter join also requires a.actype
                            ' between startactype and endactype. When no parameter row passes, the
                            ' np columns are null and the isnull wrappers read them as 0 or ''.
                            strQuery = strQuery & " from accounts a inner join accountmaster am on a.acno = am.acno " & _
                                                "inner join customer cs on a.customernumber = cs.code " & strFirstPart & " " & _
                                                " left outer join iNPAParameter np on np.code = am.NPACode and " & GetIsNullForSQL() & "(np.NPASubcode,0) = " & GetIsNullForSQL() & "(am.NPASubcode,0)  and a.actype between startactype and endactype" & _
                                                "  left outer join loandetails l on l.acno = a.acno" & _
                                                ", Accounttype at " & _
                                                " where (at.code = a.actype And  isnull(am.NPACode, 0) > 0) and at.currencycode = a.currencycode" & _
                                                " and ((IsNull(a.status,0) <> 9) or (IsNull(a.status,0)=9 and a.Closingdate >= '" & GetDateStringForSQL(vrLStDate, False) & "')) and a.acno between " & dblLStAcno & " and " & dblLEndAcno & sbAmount & " " & strAcTypeOper & " and at.basetype in (4,5) " & _
                                                "order by am.NPACode, a.acno"
                        End If
                        ' Replace compares case-sensitively by default. Only the exact spellings
                        ' "am.NPACode" and "am.NPASubcode" move to the i2 columns, so new SQL that
                        ' should follow the as-on classification must use that casing.
                        If intBankNature = EnumClass.BankNatureEnum.JCB And mWorkingDate <> vrLStDate Then
                            strQuery = Replace(strQuery, "am.NPACode", "i2.NPACode")
                            strQuery = Replace(strQuery, "am.NPASubcode", "i2.NPASubcode")
                        End If
                    Else
                        Dim intMonth As Short

                        ' The financial year comes from mWorkingDate, not vrLStDate, so a
                        ' back-dated run still uses the year of the working date.
                        intMonth = Month(mWorkingDate)
                        ' Example: mWorkingDate 15/01/2025 gives 01/04/2024..31/03/2025, and
                        ' 10/05/2025 gives 01/04/2025..31/03/2026.
                        If intMonth <= 3 Then
                            dtFrom = CDate("01/04/" & Year(mWorkingDate) - 1)
                            dtTo = CDate("31/03/" & Year(mWorkingDate))
                        Else
                            dtFrom = CDate("01/04/" & Year(mWorkingDate))
                            dtTo = CDate("31/03/" & Year(mWorkingDate) + 1)
                        End If

                        ' Financial-year credits are pre-summed per account into the temp table,
                        ' which the main query left-joins as Mt. Outward returns for the year are
                        ' subtracted there, not here.
                        strQuery = " select sum(Amount) MTAmount,MT.Acno  into " & mTempTbl & " from MonthlyTrnView MT,accountmaster am ,accounts a " & strFirstPart & " " & _
                                    " where mt.status = 0 and mt.authorised = 1 and mt.crdr in (1,2,3) and MT.acno = am.acno and MT.acno = a.acno and MT.trndate between '" & GetDateStringForSQL(dtFrom, False) & "' And '" & GetDateStringForSQL(dtTo, False) & "' " & _
                                    "  and isnull(am.NPACode, 0) > 0 and IsNull(a.status,0) <> 9  and a.acno between " & dblLStAcno & " and " & dblLEndAcno & sbAmount & _
                                    " group by MT.acno  "

                        ' The temp table has to be filled before the main query, which left-joins
                        ' it as Mt. Both calls pass 180 as the third argument.
                        If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                            ExecuteQuery(strQuery, True, 180)
                        Else
                            ExecuteQuery(strQuery, False, 180)

                        End If

                        ' This query joins per-account aggregated derived tables rather than
                        ' running scalar subqueries per row. The left joins keep accounts with no
                        ' matching rows, and isnull turns their missing totals into 0.
                        strQuery = "Select c.ResAddress1,c.ResAddress2,c.ResAddress3,c.Rescity,c.ResPin," & _
                                   "c.ResPhone1,c.CellPhone," & _
                                   "l.LoanMaturityDate,l.DuePrinciple,l.DueInterest,l.DueInstalment, " & GetIsNullForSQL() & _
                                     "(l.InstalmentAmount,0) as InstalmentAmount ," & GetIsNullForSQL() & _
                                     "((" & GetIsNullForSQL() & "(l.DueInterest,0) - " & GetIsNullForSQL() & "(l.RecInterest,0)),0) as overInt,  " & _
                                     GetIsNullForSQL() & _
                                     "((" & GetIsNullForSQL() & "(l.dueprinciple,0) - " & GetIsNullForSQL() & "(l.recprinciple,0)),0) as overPrincipal,  " & _
                                     GetIsNullForSQL() & _
                                     "((" & GetIsNullForSQL() & "(l.DueCharges,0) - " & GetIsNullForSQL() & "(l.RecCharges,0)),0) as overCharges,  " & _
                                     GetIsNullForSQL() & _
                                     "((" & GetIsNullForSQL() & "(l.DueInstalment,0) - " & GetIsNullForSQL() & "(l.PaidInstalment,0)),0) as oDUInstall," & _
                                     GetIsNullForSQL() & _
                                     "(l.NumberOfInst,0) as NumberOfInst, " & _
                                     " isnull(imFinIntAmt.FinIntAmt,0) FinIntAmt, " & _
                                     " am.NPACode ,ISNULL(NSM.Name,'') NPASubcodeDescr, " & _
                                     " a.BranchCode,isnull(np.classification,'') as npadescr, a.Acno, at.Alphacode ,a.name, "

                        ' Same choice between the live balance and the rebuilt balance as the
                        ' other detail queries.
                        If mWorkingDate = vrLStDate Then
                            strQuery = strQuery & " clearbalance as Principle, "
                        Else
                            ' Same three-step fallback: closing balance on the day, then the next
                            ' later opening balance, then the account opening balance.
                            strQuery = strQuery & " isnull((select top 1 closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(vrLStDate, False) & "'), " & _
                                                    " isnull((select top 1 openingbalance from balances where acno=a.acno and trndate >'" & GetDateStringForSQL(vrLStDate, False) & "' order by trndate),a.openingbalance)) as Principle ,"
                        End If
                        ' netrecovery is trnAmout minus otAmount from the joins below. Example:
                        ' credits of 80000 since the NPA date and returns of 5000 give 75000.
                        ' Fin_YearCredit applies the same subtraction to the temp-table sum and
                        ' the year's returns.
                        strQuery = strQuery & GetIsNullForSQL() & "((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between dateadd(year, -1, am.npadate)" & _
                                                  " and am.npadate and acno = am.acno),0)  - " & GetIsNullForSQL() & "((Select sum(Amountrec) from interestmaster where intnature =1" & _
                                                  " and intapplydate between dateadd(year, -1, am.npadate) and am.npadate and acno = am.acno),0)  as Interest , " & _
                                                  "isnull(sd.Security,0) as Security, " & _
                                                  " am.npadate as npadate1,lNpadate.npadate , " & _
                                                  stradv & " , isnull(np.amtprorate ,0) as NPAProvision, " & _
                                                  "   LimitAc.sanctionamount, " & _
                                                  " LimitAc.DocumentRenDate, " & _
                                                  "  LimitAc.sanctiondate," & _
                                                  "LimitAc.LimitExpiryDate ," & _
                                                  " LimitAc.documentdate , " & _
                                                  " (isnull(t.trnAmout,0) - isnull(ow.otAmount,0)) netrecovery, " & _
                                                  " (isnull(MT.MTAmount,0) - isnull(o.oAmount,0)) Fin_YearCredit, " & _
                                                  " isnull(AST.Descr,'') AcStatus," & _
                                                  "a.Openingdate AS Openingdate," & _
                                                  "am.drinterest," & _
                                                  "am.accumulatedint" & _
                                                  "  from accounts a" & _
                                                  " left outer join loandetails l on l.acno = a.acno" & _
                                                  " left outer join (Select sum(sd.valuen) security ,sd.acno from SecurityData sd,accounts  a " & _
                                                   "where sd.acno = a.acno and sd.fieldnumber = 99 group by sd.acno) sd on sd.acno = a.acno " & _
                                                    "  Left Outer join (" & GetSubQueryForLangDesc("Accountstatus", "Descr", "Descr1", "Code") & ") AST on AST.code = a.status  " & _
                                                   " left outer join (SELECT MIN(RenewalDate) npadate,l.acno FROM LimitAccount l,accounts a WHERE l.AcNo=a.AcNo " & _
                                                   "AND ISNULL(l.Status,0)<> 9 AND l.Authorised=0 group by l.acno) lNpadate on lNpadate.acno = a.acno " & _
                                                  " left outer join (Select la.acno,sum(Amount) SanctionAmount,min(la.docRenewaldate) as DocumentRenDate, " & _
                                                  " min(la.sanctiondate) as sanctiondate,min(la.renewaldate) as LimitExpiryDate ,min(la.documentdate) as documentdate  from LimitAccount la,accounts a where la.acno = a.acno and " & GetIsNullForSQL() & "(la.status,0)<>9 and la.authorised=0 group by la.acno) LimitAc on LimitAc.acno = a.acno " & _
                                                  "  inner join accountmaster am on am.acno=a.acno " & _
                                                  " left outer join (select sum(amount) FinIntAmt,im.acno from interestmaster im,accountmaster am where intapplydate between '" & GetDateStringForSQL(dtFrom, False) & "' And '" & GetDateStringForSQL(dtTo, False) & "' " & _
                                                " and im.acno = am.acno group by im.acno) imFinIntAmt on imFinIntAmt.acno = am.acno " & _
                                                " left outer join (Select sum(Amount) trnAmout,t.acno from " & strExtraTrnTable & " t,accountmaster am where status = 0 and authorised = 1 and crdr in (1,2,3) " & _
                                                " and t.acno = am.acno and t.trndate >= am.npadate group by t.acno) t on t.acno = am.acno " & _
                                                " left outer join (Select sum(o.Amount) otAmount,o.acno from outwardreturn o ,accountmaster am " & _
                                                " where o.acno = am.acno and o.trndate >= (select min(trndate)" & _
                                                " from " & strExtraTrnTable & ") and status = 0 and authorised = 1 group by o.acno) ow on ow.acno = am.acno " & _
                                                " left outer join (Select sum(o.Amount) oAmount,o.acno from outwardreturn o,accountmaster am where o.acno = am.acno  " & _
                                                " and o.trndate between '" & GetDateStringForSQL(dtFrom, False) & "' And '" & GetDateStringForSQL(dtTo, False) & "'" & _
                                                " and status = 0 and authorised = 1 group by o.acno) o on o.acno = am.acno " & _
                                                " left outer join " & mTempTbl & " Mt" & _
                                                " on Mt.acno = am.acno  " & strFirstPart & _
                                                " left outer join iNPAParameter np on np.code = am.NPACode and " & GetIsNullForSQL() & "(np.NPASubcode,0) = " & GetIsNullForSQL() & "(am.NPASubcode,0) " & _
                                                " left outer join NPASubCodeMst NSM on ISNULL(NSM.NPAcode, 0) = ISNULL(am.NPACode, 0)  and ISNULL(NSM.NPASubcode,0) = ISNULL(am.NPASubcode,0) " & _
                                                " ,Customer c,Accounttype at  " & _
                                                " where  a.customernumber=c.code and at.code = a.actype And  isnull(am.NPACode, 0) > " & _
                                                "0 and at.currencycode = a.currencycode and ((IsNull(a.status,0) <> 9) or (IsNull(a.status,0)=9 and a.Closingdate >= '" & GetDateStringForSQL(vrLStDate, False) & "')) and a.acno between " & dblLStAcno & " and " & dblLEndAcno & sbAmount & _
                                                " order by am.NPACode, a.acno"
                    End If

                    ' Covers the classification branch as well. For the general branch it changes
                    ' nothing, since no am.NPACode text remains after the first rewrite.
                    If intBankNature = EnumClass.BankNatureEnum.JCB And mWorkingDate <> vrLStDate Then
                        strQuery = Replace(strQuery, "am.NPACode", "i2.NPACode")
                        strQuery = Replace(strQuery, "am.NPASubcode", "i2.NPASubcode")

                    End If
                End If

                ' Logged before running, so the text reaches the log even when the query fails.
                AddToLog("GetNPARegisterForMaha", strQuery)
                ' A DBType matching neither case leaves dtdata as the empty table created at the
                ' start, which then reads as no data.
                Select Case DBType
                    Case EnumClass.DataBaseTypeEnum.Oracle
                        dtdata = OpenDataTable(strQuery, "", True)
                    Case EnumClass.DataBaseTypeEnum.SQLServer
                        dtdata = OpenDataTable(strQuery, dtdata, "", False)
                End Select

                AddToLog("GetNPARegisterForMaha", strQuery)

                ' With no rows, blnData is False and no report is loaded.
                If dtdata.Rows.Count <= 0 Then
                    blnData = False
                    GetNPARegisterForMaha = Nothing
                    Exit Function
                Else
                    ' If the layout fails to load, Nothing is returned and blnData keeps the value
                    ' the caller passed in.
                    If rptSTD.GetReport(mReportID, EnumClass.RptFileTypeEnum.Rpt, True) = False Then
                        ' Leaving here skips the binding, and Finally still performs its cleanup.
                        GetNPARegisterForMaha = Nothing
                        Exit Function
                    End If

                    ' A layout lacking one of these text objects throws. The error is swallowed so
                    ' the report still prints, but the header lines after the missing object are
                    ' not set.
                    Try
                        ' gStrRepHeader supplies the bank-name line. All four objects are looked
                        ' up in section index 1 of PageHeaderArea1.
                        DirectCast(rptSTD.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        DirectCast(rptSTD.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserID & "/" & mTerminalID
                        ' Today is the machine date, not mWorkingDate or vrLStDate.
                        DirectCast(rptSTD.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                        ' Example: accounts 1001 to 2000 as on 31/03/2024 give "NPA Report From
                        ' A/c No 1001 To 2000 AS On 31/03/2024".
                        DirectCast(rptSTD.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strRptName & "From A/c No " & dblLStAcno & " To " & dblLEndAcno & " AS On " & vrLStDate.ToString("dd/MM/yyyy")
                    Catch ex As Exception
                    End Try

                    ' The main table is bound after the header text is set and before any
                    ' subreport is fed.
                    rptSTD.m_Report.Database.Tables(0).SetDataSource(dtdata)
                    ' The non-performance variant binds no subreport data.
                    If NonPerformanceLoanRep <> 1 Then
                        mTmon = ""
                        ' Within this block, the account summary subreport is fed for every
                        ' non-slab variant, the classification variant included.
                        If slabWiseSummary <> 1 Then

                            ' The detail query is wrapped as a derived table, and SQL Server
                            ' rejects ORDER BY inside a derived table without TOP. The three
                            ' spellings cover the SQL Server detail text, the text after the i2
                            ' rewrite and the Oracle detail text. Replace is case-sensitive, so a
                            ' new ORDER BY must match one of these exactly.
                            strQuery = Replace(strQuery, "order by am.NPACode, a.acno", "")
                            strQuery = Replace(strQuery, "order by i2.NPACode, a.acno", "")
                            strQuery = Replace(strQuery, "order by NpaCode, a.acno", "")
                            ' PrinProv is the per-account principal provision, and its case order
                            ' matters. A balance above zero gets no provision. NPACode 2 takes the
                            ' rate on the net amount, where net is abs(Principle) − Interest.
                            ' Higher codes with no security take the full net. Security below net
                            ' takes the rate on the security plus the whole uncovered part.
                            ' Anything else takes the rate on net. Example: Principle −500000 and
                            ' Interest 50000 give net 450000; with Security 300000 and rate 25
                            ' that is 75000 + 150000 = 225000. Grouping also by NPAProvision puts
                            ' each provision rate on its own row.
                            mTmon = "Select  NPACode,NPASubcodeDescr, Branchcode, npadescr, Alphacode, Sum(x.Principle) as PrincAmt," & _
                                        " (Sum(abs(Principle)) - Sum(Interest)) as Balance , Sum(Interest) as interest ,sum(Security) as Security, sum(npaint) as npaint," & _
                                        " (NPAProvision) as NPAProvision, sum(sanctionamount) as sanctionamount, Count(*) as NoofAc, " & _
                                        " Sum(PrinProv) as NewPrinProv, sum(drinterest) as drinterest,sum(accumulatedint) accumulatedint From (SELECT  ab.NPACode, NPASubcodeDescr " & _
                                        ",ab.BranchCode,ab.npadescr,ab.Acno,ab.Alphacode,ab.name,ab.Principle,ab.Interest,ab.Security,ab.npadate, 	 ab.NPAINT,ab.NPAProvision,ab.sanctionamount,ab.sanctiondate,ab.netrecovery,ab.AcStatus, 	(case when Principle > 0 then 0          when NPAcode=2 then ((abs(Principle) - Interest)* NPAProvision / 100)  	      when npacode > 2 and security = 0 then (abs(Principle) - Interest) 	      when security < (abs(Principle) - Interest) then 		(Security * NPAProvision /100) + ((abs(Principle) - Interest) - Security)             Else 		((abs(Principle) - Interest)* NPAProvision / 100) 	end )as PrinProv, drinterest,accumulatedint" & _
                                        "  From (" & strQuery & ") ab ) x group by NPACode,NPASubcodeDescr, Branchcode, npadescr, Alphacode,NPAProvision"
                            ' Balance is Sum(abs(Principle)) minus Sum(Interest). Example:
                            ' Principles −300000 and −200000 with Interest 20000 and 30000 give
                            ' Balance 450000. Another DBType leaves dt empty.
                            Select Case DBType
                                Case EnumClass.DataBaseTypeEnum.Oracle
                                    dt = OpenDataTable(mTmon, "", True)
                                Case EnumClass.DataBaseTypeEnum.SQLServer
                                    dt = OpenDataTable(mTmon, dt, "", False)
                            End Select
                            ' The summary text is logged only after it has been run.
                            AddToLog("GetNPARegisterForMaha-", mTmon)
                            ' The subreport is found by the name "NPAAcSummaryForMaha.rpt", which
                            ' must match the name inside the layout.
                            rptSTD.m_Report.Subreports("NPAAcSummaryForMaha.rpt").Database.Tables(0).SetDataSource(dt)
                        End If
                        ' The slab subreport is fed only outside the classification variant, which
                        ' is the only place sb is filled.
                        If mchkClasiiNpa = False Then
                            If slabWiseSummary = 1 Then
                                ' The slab subreport gets the accounts outside slab1..slab2. The
                                ' slab bounds go into formula fields as text.
                                mTmon = "SELECT  NPACode, NPASubcodeDescr ,BranchCode,Principle,Interest,sanctionamount  From (" & sb.ToString & ") ab "

                                ' Same database dispatch as the main query.
                                Select Case DBType
                                    Case EnumClass.DataBaseTypeEnum.Oracle
                                        dt = OpenDataTable(mTmon, "", True)
                                    Case EnumClass.DataBaseTypeEnum.SQLServer
                                        dt = OpenDataTable(mTmon, dt, "", False)
                                End Select

                                ' NPASlabSummary receives NPA code, subcode name, branch,
                                ' Principle, Interest and sanctionamount for the out-of-slab
                                ' accounts.
                                rptSTD.m_Report.Subreports("NPASlabSummary").Database.Tables(0).SetDataSource(dt)
                                ' The decimal bounds are converted to text for the formula fields.
                                ' For example, 100000 becomes "100000".
                                rptSTD.m_Report.Subreports("NPASlabSummary").DataDefinition.FormulaFields("Slab1").Text = slab1
                                rptSTD.m_Report.Subreports("NPASlabSummary").DataDefinition.FormulaFields("Slab2").Text = slab2


                            End If
                        End If


                    End If


                End If
            Else

                ' Account-type summary. sbAmount and strExtraTrnTable are reused here as a select
                ' expression and a join, so the filters built earlier do not reach this query.
                If mForAcTypeSumm = True Then
                    ' The account-type summary ignores mDetail's other flags and builds its own
                    ' single query.
                    If vrLStDate = mWorkingDate Then
                        ' Live case: each group sums the clearbalance of its accounts.
                        sbAmount = " sum(am.clearbalance) as balance "
                        ' No join is needed when live balances are read.
                        strExtraTrnTable = ""
                    Else
                        ' A back-dated balance is the opening balance of the first balances row
                        ' after the as-on date for the same branch, falling back to the account's
                        ' opening balance.
                        sbAmount = " sum(" & GetIsNullForSQL() & "(b.openingbalance,a.openingbalance)) as balance  "

                        ' The nested select finds the first trndate after the as-on date for each
                        ' account and branch, and the b1 row on that date supplies openingbalance.
                        ' Example: later rows on 02/04 and 05/04 after an as-on date of 31/03 give
                        ' the 02/04 opening balance.
                        strExtraTrnTable = " LEFT OUTER JOIN (select b1.acno,b1.openingbalance from balances b1 where b1.trndate=(select min(b2.trndate) from balances b2 where b2.trndate>'" & _
                                            GetDateStringForSQL(vrLStDate, False) & "' and b2.acno=b1.acno and b2.branchcode=b1.branchcode)) b on b.acno = a.acno "
                    End If

                    ' Both type and NPA ranges always apply here, so the caller must give real
                    ' bounds. The distinct on code and classification stops parameter rows that
                    ' share both from counting one account more than once. Accounts opened after
                    ' the as-on date are left out.
                    strQuery = "Select act.code, act.accountname, count(a.acno) as NoOfAc, n.code as npacode, n.classification, " & _
                            " " & sbAmount & _
                            " From Accounts a " & strExtraTrnTable & ", AccountMaster am, Accounttype act,  (select distinct code,Classification from INPAPARAMETER) n " & _
                            " where a.acno = am.acno and act.code = a.actype and (a.status <> 9 or (a.status = 9 and a.closingdate >= '" & GetDateStringForSQL(vrLStDate, False) & "')) " & _
                            " and a.openingdate <= '" & GetDateStringForSQL(vrLStDate, False) & "' and act.basetype in (4,5) and am.npacode = n.code " & _
                            " and act.code between " & intFromAcType & " and " & intToAcType & " and a.acno between " & dblLStAcno & " and " & dblLEndAcno & " and " & _
                            GetIsNullForSQL() & "(am.npacode,1) between " & mNpaCode & " and " & mToNPACode

                    ' Same sign rule as above: only balances below zero on the as-on date.
                    If mCreditBal = True Then
                        ' Live case: the same sign test applied to clearbalance.
                        If vrLStDate = mWorkingDate Then
                            strQuery = strQuery & " and am.clearbalance < 0 "
                        Else
                            ' Back-dated case: the test uses the same expression that is summed,
                            ' so an account with no later balances row is tested on
                            ' a.openingbalance.
                            strQuery = strQuery & " And " & GetIsNullForSQL() & "(b.openingbalance,a.openingbalance) < 0  "
                        End If
                    End If

                    ' Gives one row per account type and classification, ordered by type code and
                    ' then NPA code.
                    strQuery = strQuery & " group by act.code, act.accountname, n.code, n.classification Order by act.code, n.code"

                    Select Case DBType
                        Case EnumClass.DataBaseTypeEnum.Oracle
                            dtdata = OpenDataTable(strQuery, "", True)
                        Case EnumClass.DataBaseTypeEnum.SQLServer
                            dtdata = OpenDataTable(strQuery, dtdata, "", False)
                    End Select

                    ' Same empty-result handling as the detail path.
                    If dtdata.Rows.Count <= 0 Then
                        blnData = False
                        GetNPARegisterForMaha = Nothing
                        Exit Function
                    Else
                        ' This variant always loads layout 10341.
                        If rptSTD.GetReport(10341, EnumClass.RptFileTypeEnum.Rpt, True) = False Then
                            GetNPARegisterForMaha = Nothing
                            Exit Function
                        End If

                        Try
                            ' In this layout the text objects are looked up directly in
                            ' ReportDefinition.ReportObjects, not by area and section.
                            DirectCast(rptSTD.m_Report.ReportDefinition.ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            DirectCast(rptSTD.m_Report.ReportDefinition.ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserID & "/" & mTerminalID
                            ' The date object in this layout is named txtDate.
                            DirectCast(rptSTD.m_Report.ReportDefinition.ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                            DirectCast(rptSTD.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "NPA Report From A/c No " & dblLStAcno & " To " & dblLEndAcno & " AS On " & vrLStDate.ToString("dd/MM/yyyy")

                        Catch ex As Exception
                        End Try

                        ' One table is bound, and no subreport is fed in this variant.
                        rptSTD.m_Report.Database.Tables(0).SetDataSource(dtdata)

                    End If
                Else

                    ' Classification summary. Accounts with no NPA code join parameter code 1 and
                    ' are labelled Standard Assets with stdassets 1.
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                        ' Oracle classification summary covering accounts of base types 4 and 5
                        ' with status other than 9, including those with no NPA code, narrowed by
                        ' sbAmount. Amounts are divided by 100000. Example: clearbalance −250000
                        ' with accumulatedint 50000 gives clearbalance 2 and Newclearbalance −2. A
                        ' positive balance counts as 0 in clearbalance.
                        strQuery = "Select ( select  " & GetIsNullForSQL() & "(l.Name,'') " & _
                                                    "from	NPASubCodeMst l   where(" & GetIsNullForSQL() & "(l.NPAcode, 0) = " & GetIsNullForSQL() & "(am.NPACode, 0))  and " & _
                                                    GetIsNullForSQL() & "(l.NPASubcode,0) = " & GetIsNullForSQL() & "(am.NPASubcode,0))  as NPASubcodeDescr, " & _
                                                    " (case when NVL(npacode,0) = 0 then 1 else NVL(stdassets,0) end) as stdassets," & _
                                                    " (case when NVL(npacode,0) = 0 then 'Standard Assets' else to_char(np.classification) end) classification," & _
                                                    " NVL(npacode,0) as npacode, am.acno, abs((case when am.clearbalance > 0 then 0 else am.clearbalance end) + NVL(am.accumulatedint,0)) /100000 as clearbalance , " & _
                                                    " ((NVL(am.clearbalance,0) + NVL(am.accumulatedint,0)) / 100000) as Newclearbalance " & _
                                                    " , cast(NVL(np.amtprorate,0) as float) as npaper," & _
                                                    " NVL((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between add_months(am.npadate,-12)" & _
                                                    " and am.npadate and acno = am.acno and NVL(AmountRec,0) <> NVL(Amount,0) )/100000,0) as InterestOld, " & _
                                                    "                                                  " & _
                                                   "NVL((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between add_months(am.npadate,-12)" & _
                                                     " and am.npadate and acno = am.acno) - NVL((Select sum(Amountrec) from interestmaster where intnature =1" & _
                                                    " and intapplydate between add_months(am.npadate,-12) and am.npadate and acno = am.acno),0),0)/100000 as Interest, " & _
                                                    " NVL((Select sum(sd.valuen) from  SecurityData sd where sd.acno = am.acno and sd.fieldnumber = 99 and NVL(sd.valuen,0) <> 0 ),0) as Security" & _
                                                    " from accountmaster am left outer join inpaparameter np on np.code = (case when npacode = 0 or npacode is null then 1 else npacode end) and " & GetIsNullForSQL() & "(np.NPASubCode,0) = " & GetIsNullForSQL() & "(am.NPASubcode,0) " & _
                                                    ", accounts a where basetype in (4,5) and NVL(a.status,0) <> 9 and am.acno = a.acno " & Replace(sbAmount & "", "i2.", "am.") & " order by NpaCode, a.acno "
                        ' The WITH clause is prefixed once the text is complete, so inline1 exists
                        ' if the Oracle credit filter in sbAmount refers to it.
                        strQuery = strInline1With & strQuery
                    Else
                        ' SQL Server form of the same summary. Balances come from am.clearbalance
                        ' whatever vrLStDate is, while sbAmount still brings the status, NPA, type
                        ' and credit filters. InterestOld counts only interest rows not fully
                        ' received; for example, rows of 6000 fully received and 4000 partly
                        ' received give 0.04.
                        strQuery = "Select ( select  " & GetIsNullForSQL() & "(l.Name,'') " & _
                                                    "from	NPASubCodeMst l   where(" & GetIsNullForSQL() & "(l.NPAcode, 0) = " & GetIsNullForSQL() & "(am.NPACode, 0))  and " & _
                                                    GetIsNullForSQL() & "(l.NPASubcode,0) = " & GetIsNullForSQL() & "(am.NPASubcode,0))  as NPASubcodeDescr, " & _
                                                    " (case when isnull(npacode,0) = 0 then 1 else isnull(stdassets,0) end) as stdassets," & _
                                                    " (case when isnull(npacode,0) = 0 then 'Standard Assets' else np.classification end) classification," & _
                                                    " isnull(npacode,0) as npacode, am.acno, abs((case when am.clearbalance > 0 then 0 else am.clearbalance end) + isnull(am.accumulatedint,0)) /100000 as clearbalance , " & _
                                                    " ((isnull(am.clearbalance,0) + isnull(am.accumulatedint,0)) / 100000) as Newclearbalance " & _
                                                    " , npaper = cast(isnull(np.amtprorate,0) as float) ," & _
                                                    " isnull((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between dateadd(year, -1, am.npadate) " & _
                                                    "  and am.npadate and acno = am.acno and IsNull(AmountRec,0) <> IsNull(Amount,0) )/100000,0) as InterestOld, " & _
                                                    "                                                  " & _
                                                   "Isnull((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between dateadd(year, -1, am.npadate) " & _
                                                     "  and am.npadate and acno = am.acno) - " & _
                                                     "Isnull((Select sum(Amountrec) from interestmaster where intnature =1 and intapplydate " & _
                                                     "between dateadd(year, -1, am.npadate) and am.npadate and acno = am.acno),0),0)/100000 as Interest, " & _
                                                    " isnull((Select sum(sd.valuen) from  SecurityData sd where sd.acno = am.acno and sd.fieldnumber = 99 and isnull(sd.valuen,0) <> 0 ),0) as Security,am.drinterest" & _
                                                    " from accountmaster am left outer join inpaparameter np on np.code = (case when npacode = 0 or npacode is null then 1 else npacode end) and " & GetIsNullForSQL() & "(np.NPASubCode,0) = " & GetIsNullForSQL() & "(am.NPASubcode,0) " & _
                                                    ", accounts a where basetype in (4,5) and IsNull(a.status,0) <> 9 and am.acno = a.acno " & Replace(sbAmount & "", "i2.", "am.") & " order by NpaCode, a.acno "
                    End If

                    ' Same database dispatch as the other queries.
                    Select Case DBType
                        Case EnumClass.DataBaseTypeEnum.Oracle
                            dtdata = OpenDataTable(strQuery, "", True)
                        Case EnumClass.DataBaseTypeEnum.SQLServer
                            dtdata = OpenDataTable(strQuery, dtdata, "", False)
                    End Select

                    ' Unlike the detail path, the text is logged only after the query has run.
                    AddToLog("GetNPARegisterForMaha", strQuery)
                    If dtdata.Rows.Count <= 0 Then
                        blnData = False
                        GetNPARegisterForMaha = Nothing
                        Exit Function
                    Else
                        ' This variant always loads layout 10107.
                        If rptSTD.GetReport(10107, EnumClass.RptFileTypeEnum.Rpt, True) = False Then
                            GetNPARegisterForMaha = Nothing
                            Exit Function
                        End If

                        Try
                            DirectCast(rptSTD.m_Report.ReportDefinition.ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            DirectCast(rptSTD.m_Report.ReportDefinition.ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserID & "/" & mTerminalID
                            ' The date object in this layout is named text3.
                            DirectCast(rptSTD.m_Report.ReportDefinition.ReportObjects("text3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                            DirectCast(rptSTD.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "NPA Report From A/c No " & dblLStAcno & " To " & dblLEndAcno & " AS On " & vrLStDate.ToString("dd/MM/yyyy")

                        Catch ex As Exception

                        End Try

                        ' One table is bound, with no subreport data.
                        rptSTD.m_Report.Database.Tables(0).SetDataSource(dtdata)

                    End If
                End If
            End If

            ' blnData is True only on this path, after a report has been loaded and bound.
            blnData = True
            ' Reached only after one of the three variants has bound its rows.
            GetNPARegisterForMaha = rptSTD.m_Report
            ' Setting these locals to Nothing drops only this method's references. The returned
            ' ReportDocument stays reachable through the caller.
            dtdata = Nothing
            rptSTD = Nothing

        Catch ex As Exception
            ' The exception goes to LANVOVEXError with the method name and g_modName, and the
            ' result is thrown. blnData keeps the value the caller passed in.
            Throw LANVOVEXError(ex, "GetNPARegisterForMaha", g_modName, True)
        Finally
            ' Finally runs on every exit, including the early Exit Function paths and exceptions.
            ' On Oracle the temp table name is dropped here. On SQL Server the #-prefixed table
            ' belongs to the session, so it is not dropped by name.
            sb = Nothing
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.Oracle
                    ' Called on every Oracle exit, including variants that never created the
                    ' table.
                    DropTableExist(mTempTbl, True)
                Case EnumClass.DataBaseTypeEnum.SQLServer
                    ' cnClose runs on every SQL Server exit, whichever variant ran and whether or
                    ' not it failed.
                    cnClose()
            End Select
        End Try
    End Function

End Class
