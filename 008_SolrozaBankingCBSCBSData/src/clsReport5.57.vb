' Builds a Crystal Reports document listing cash-credit and loan accounts (base types 4 and 5)
' that carry an NPA code, either from the account master's live NPA code or from rows of
' iNPAProjectedAcMaster, optionally as summaries. Filter arguments first become SQL fragments
' (mSWhere, mSAcStatus, mSAc_Closed), and mGroup picks the grouping columns. mProposedOnGoing then
' chooses one of two query builders, and MChkNewSumm decides whether extra summary queries run for
' the subreports. The finished tables are bound to a report template loaded by number through
' clsCallReport, after its header text objects are filled. The report is handed back to the
' caller, with blnData telling whether any rows were found.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns Nothing when the main table comes back empty (blnData set False) or when the
    ''' template cannot be loaded; otherwise it returns the filled report and sets blnData True.
    ''' dblLStAcno/dblLEndAcno and intFromAcType/intToAcType are inclusive ranges. vrLStDate is the
    ''' "as on" date used for balances and cut-offs, and mWorkingDate is the current business date.
    ''' When vrLStDate equals mWorkingDate, live balances are read instead of reconstructing history
    ''' from Balances. Every SQL value is concatenated into the text rather than passed as a
    ''' parameter.
    ''' </summary>
    Function GetProposedNPAList(ByRef blnData As Boolean, ByVal dblLStAcno As Double, ByVal dblLEndAcno As Double, ByVal vrLStDate As Date, ByVal mWorkingDate As Date, ByVal mBranchID As Integer, ByVal mUserID As String, ByVal mTerminalID As Integer, ByVal mStatus As Integer, ByVal mNpaCode As Integer, ByVal mDetail As Boolean, ByVal intFromAcType As Integer, ByVal intToAcType As Integer, ByVal mToNPACode As Integer, ByVal mChkSecUnSec As Short, ByVal MChkNewSumm As Boolean, ByVal mRepTitle As String, ByVal Above1lacs As Short, ByVal mGroup As Short, ByVal mLastNPA As Boolean, ByVal mProposedOnGoing As Boolean, Optional ByVal mNPAReason As Short = 0, Optional ByVal mNPAReasonDescr As String = "", Optional ByVal mFromBrcode As Integer = 0, Optional ByVal mToBrCode As Integer = 0) As ReportDocument
        'Function for producing NPA report of the given date
        Dim objRptCall As New clsCallReport
        ' Report template number passed to GetReport. 10286 is kept for the non-summary list built
        ' from iNPAProjectedAcMaster. It becomes 13338 for the NPA-code list from the account
        ' master, 13337 when that list is summarised, and 13336 for the projected class summary.
        Dim TmpCrpt As Short
        ' Data source for the report's main table. It holds either the account list, the grouped
        ' summary, or the class/subclass grid, depending on the mode.
        Dim TmpTable As DataTable = New DataTable
        Dim TmpRTable As DataTable = New DataTable
        ' Holds the bucket totals bound to subreport NPA1; it is only filled when MChkNewSumm is
        ' True.
        Dim TmpSTable As DataTable
        ' Portfolio-wide totals bound to subreport NPA2, filled only in the summarised
        ' account-master mode.
        Dim TmpCTable As DataTable
        ' Per-class counts and balances bound to subreport NPA3, filled only in the summarised
        ' account-master mode.
        Dim TmpDTable As DataTable
        ' Extra WHERE conditions shared by both list queries, each starting with " and" so it can
        ' be appended straight after other predicates.
        Dim mSWhere As String = ""
        ' Text of the summary queries; it is reassigned for each query in turn and run
        ' immediately, so only the last text survives.
        Dim mSCounter As String = ""
        ' The main query, built up piece by piece. The grouping prefix is assigned first and every
        ' later step appends to it, so the order of the appends is the order of the SQL clauses.
        Dim mSNPAActype As String = ""
        ' Culture name of the UI thread, used to pick the account-status description in the
        ' report's language.
        Dim strLangID As String = ""
        ' Optional condition on at.IsOpenEndedFD, appended only to the two list queries and not to
        ' the summary queries.
        Dim mSAcStatus As String = String.Empty
        ' Optional condition comparing each account's summed LimitAccount amount with 100000,
        ' appended only to the two list queries.
        Dim mSAc_Closed As String = String.Empty
        Dim objCulture As System.Globalization.CultureInfo
        Dim mReportName As String = "Monthlytransactions"

        ' The UI culture is used, not the formatting culture, so the status text follows the
        ' user's language setting.
        objCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
        ' TextInfo.CultureName gives a name such as "en-US". The query upper-cases it to compare
        ' with AccountStatus.langid, falling back to EN-US rows when no row matches.
        strLangID = objCulture.TextInfo.CultureName

        Try
            ' Starts the result at Nothing so that any early exit below hands back no report.
            GetProposedNPAList = Nothing

            ' A status of 0 means no filter; any other value must equal a.status exactly.
            If mStatus <> 0 Then
                mSWhere = " and a.status = " & mStatus
            End If

            ' When both codes are non-zero they form an inclusive range; with mNpaCode 2,
            ' mToNPACode 4 and mProposedOnGoing False this adds "and am.NPAProjectedCode BetWeen 2
            ' And 4". The live am.NPACode is used instead when mProposedOnGoing is True. If only
            ' mToNPACode is non-zero, no NPA-code filter is added at all.
            If mNpaCode <> 0 And mToNPACode <> 0 Then '---- For Projected
                If mProposedOnGoing = False Then
                    mSWhere = mSWhere & " and am.NPAProjectedCode BetWeen " & mNpaCode & " And " & mToNPACode
                Else '---- For Actual
                    mSWhere = mSWhere & " and am.NPACode BetWeen " & mNpaCode & " And " & mToNPACode
                End If
            Else
                ' A lone mNpaCode becomes an equality test on the same column that the range case
                ' would use.
                If mNpaCode <> 0 Then
                    If mProposedOnGoing = False Then '---- For Projected
                        mSWhere = mSWhere & " and am.NPAProjectedCode = " & mNpaCode
                    Else '---- For Actual
                        mSWhere = mSWhere & " and am.NPACode = " & mNpaCode
                    End If
                End If
            End If

            ' The account-type range is applied only when both bounds are positive; a zero or
            ' negative bound leaves all types in this list query. The summary queries further down
            ' still apply the range unconditionally.
            If intFromAcType > 0 And intToAcType > 0 Then
                mSWhere = mSWhere & " And A.AcType between " & intFromAcType & " and " & intToAcType & " "
            End If
            ' The reason number is glued onto the column name. For example, mNPAReason 3 gives
            ' "NPAReasion3 = 1", matching the NpaReasion1 to NpaReasion10 flag columns read in the
            ' projected-master query. The column is unqualified, so it must resolve uniquely among
            ' the joined tables.
            If mNPAReason <> 0 Then
                mSWhere = mSWhere & " And NPAReasion" & mNPAReason & " = 1 "
            End If
            ' Only the values 1 and 2 filter on IsOpenEndedFD; 0 or any other value leaves the
            ' condition out.
            If mChkSecUnSec = 1 Or mChkSecUnSec = 2 Then
                mSAcStatus = " and at.IsOpenEndedFD = " & mChkSecUnSec & "  "
            End If

            ' Default template, kept only when the projected-master branch runs without summary.
            TmpCrpt = 10286
            ' Above1lacs 2 adds no condition. Otherwise the account's LimitAccount amounts,
            ' excluding status 9 rows, are summed with a null total treated as 0. Value 0 keeps
            ' totals up to 100000 and any other value keeps totals above it. An account with no
            ' limit rows sums to 0, so it lands in the "up to 100000" group; 150000 in two live
            ' limits lands in the other.
            mSAc_Closed = " " & IIf(Above1lacs = 2, "", " and " & GetIsNullForSQL() & "((Select sum(Amount) from LimitAccount la where la.acno = a.acno and " & GetIsNullForSQL() & "(la.status,0) <> 9),0)  " & IIf(Above1lacs = 0, " <= 100000", " > 100000 ") & " ") & " "
            ' mGroup decides what fills GroupCode and GroupName. 0 and 5 give NULLs, 2 gives the
            ' provision rate, 4 gives the recovery staff member and 7 gives the account type. 1, 3
            ' and 6 read a "grp" description table that each branch joins later, so the prefix and
            ' those joins must stay in step.
            If mGroup = 0 Or mGroup = 5 Then
                ' ReportDate is emitted as a string literal of vrLStDate, so every row carries the
                ' same report date.
                mSNPAActype = "Select '" & GetDateStringForSQL(vrLStDate, False) & "' as ReportDate, NULL as GroupCode, NULL as GroupName, "
            ElseIf mGroup = 1 Or mGroup = 3 Or mGroup = 6 Then
                mSNPAActype = "Select '" & GetDateStringForSQL(vrLStDate, False) & "' as ReportDate,  grp.code as GroupCode, grp.descr as GroupName, "
            ElseIf mGroup = 2 Then
                mSNPAActype = "Select  '" & GetDateStringForSQL(vrLStDate, False) & "' as ReportDate, AmtProRate as GroupCode, 'Provision Rate' as GroupName, "
            ElseIf mGroup = 4 Then
                mSNPAActype = "Select  '" & GetDateStringForSQL(vrLStDate, False) & "' as ReportDate, arm.EmployeeCode as GroupCode, arm.EmployeeName as GroupName, "
            ElseIf mGroup = 7 Then
                mSNPAActype = "Select  '" & GetDateStringForSQL(vrLStDate, False) & "' as ReportDate, a.AcType as GroupCode, at.AlphaCode as GroupName, "
            End If

            ' This branch takes NPA status from the account master's own NPA code and overrides
            ' the caller's title with one built from mWorkingDate in dd/MM/yyyy.
            If mProposedOnGoing = True Then
                TmpCrpt = 13338
                mRepTitle = "On Going NPA Report As on " & mWorkingDate.ToString("dd/MM/yyyy")
                ' For the summary, the per-account select built below becomes a derived table.
                ' Rows are counted and summed per group and account type; the "From (" opened here
                ' is closed at the group-by appended near the end of this branch.
                If MChkNewSumm Then
                    mSNPAActype = "Select groupcode, groupname, count(acno) as noofrec, accountname, code, sum(sanctionamount) as sanctionamount, sum(" & GetIsNullForSQL() & "(interest,0)) as Interest, sum(" & GetIsNullForSQL() & "(Provision,0)) as Principle,  sum(recovered) as recovered,sum(odamount) as odamount, sum(clearbalance) as clearbalance, sum(sbbalance) as sbbalance From (" & mSNPAActype
                    TmpCrpt = 13337
                End If

                ' NPACODE here is months in NPA: days from npaDate to the report date divided by
                ' 30.42, then rounded, so 181 days gives 5.95, which rounds to 6. Base type 4
                ' takes sanction, dates and instalment from the LimitAccount totals; other
                ' accounts take them from LoanDetails. Instalment frequency 30/90/180/365 maps to
                ' M/Q/H/Y, and anything else to C. Recovered counts a limit's balance only when
                ' its renewal date is over 90 days before the report date. ODAmount is dues minus
                ' recoveries, floored at 0: dues 6000 and recoveries 4500 give 1500.
                mSNPAActype = mSNPAActype & IIf(MChkNewSumm, 1, 0) & " as Summary, a.Acno, a.Name, round(datediff(day,am.npaDate, '" & GetDateStringForSQL(vrLStDate, False) & "') / 30.42 ,0) as NPACODE , am.npadate, at.accountname, at.code, " _
                & " case when at.basetype = 4 then lm.limit else l.principle end  as SanctionAmount, Sanctiondate,  " _
                & " case when at.basetype = 4 then DisbDate else lastDisbDate end as DisbursementDate, " _
                & " case when at.basetype = 4 then LimitRnDate else LoanMaturityDAte end  as DueDate, " _
                & " case when at.basetype = 4 then 'C' else (case when InstFrequency = 30 then 'M' when InstFrequency = 90 then 'Q' when InstFrequency = 180 then 'H' when InstFrequency = 365 then 'Y' else 'C' end) end as InstType," _
                & " case when at.basetype = 4 then lm.limit else instalmentAmount end as InstalmentAmount, sd1.valuen as Securityvalue, sd1.securitydescr, sd1.securitydate , " _
                & " i.rate1 as Rate, im.Interest, Provision, " _
                & "case when a.basetype = 4 then " & vbTab & "(case when Limitrndate < '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -90, vrLStDate), False) & "' then clearbalance else 0 end) else " & GetIsNullForSQL() _
                & "(DueSilentInterest,0) +  " & GetIsNullForSQL() & "(lnr.amount,0) end as Recovered, AmtProRate, EmployeeCode as StaffCode, h.descr as health , " _
                & " case when at.baseType = 4 then am.clearbalance else case when (" & GetIsNullForSQL() & "(l.dueprinciple ,0) + " & GetIsNullForSQL() & "(l.dueinterest,0) + " & GetIsNullForSQL() & "(l.duecharges,0) + " & GetIsNullForSQL() & "(l.duepenal,0)) - (" & GetIsNullForSQL() & "(l.recprinciple,0) + " & GetIsNullForSQL() & "(l.recinterest,0) + " & GetIsNullForSQL() & "(l.reccharges,0) + " & GetIsNullForSQL() & "(l.recpenal,0)) > 0 then (" & GetIsNullForSQL() & "(l.dueprinciple ,0) + " & GetIsNullForSQL() & "(l.dueinterest,0) + " & GetIsNullForSQL() & "(l.duecharges,0) + " & GetIsNullForSQL() & "(l.duepenal,0)) - (" & GetIsNullForSQL() & "(l.recprinciple,0) + " & GetIsNullForSQL() & "(l.recinterest,0) + " & GetIsNullForSQL() & "(l.reccharges,0) + " & GetIsNullForSQL() & "(l.recpenal,0)) else 0 end end as ODAmount, am.DrServiceChgAcno"

                ' For a past date, the closing balance is recovered as the opening balance of the
                ' first Balances row after vrLStDate. SBBalance for the linked DrServiceChgAcno
                ' account falls back to its current AccountMaster balance when no later movement
                ' exists.
                If vrLStDate = mWorkingDate Then
                    mSNPAActype = mSNPAActype & ", abs(am.clearbalance) as ClearBalance, (Select Clearbalance From Accountmaster where acno = am.DrServiceChgAcno) as SBBalance "
                Else
                    mSNPAActype = mSNPAActype & ", (Select abs(b1.Openingbalance) From Balances b1 where Acno = a.acno and TrnDate = (Select min(Trndate) From Balances b2 where b1.acno = b2.acno and b1.branchcode = b2.branchCode and trndate >'" & GetDateStringForSQL(vrLStDate, False) & "') and BranchCode = a.branchCode) as ClearBalance, " & GetIsNullForSQL() & "((Select abs(b1.Openingbalance) From Balances b1 where Acno = am.DrServiceChgAcno and TrnDate = (Select min(Trndate) From Balances b2 where b1.acno = b2.acno and b1.branchcode = b2.branchCode and trndate >'" & GetDateStringForSQL(vrLStDate, False) & "') and BranchCode = a.branchCode),(Select abs(Clearbalance) From Accountmaster where acno = am.DrServiceChgAcno) ) as SBBalance "
                End If

                ' The joins gather several figures per account. lnr holds unpaid instalment
                ' principal due more than 90 days before the report date, i holds rate rows of
                ' type 2 still open after the working date, and im holds interest applied less
                ' recovered up to the report date. pr holds provisions of nature 2 or 3 less
                ' reversals, sd1 holds the latest non-cancelled valued security (field 99) with
                ' its date from field 96, and lm holds limit totals. inpaparameter is matched on
                ' code, subcode and characters 5 to 7 of the account number, which for
                ' 1001023000045 gives 023.
                mSNPAActype = mSNPAActype & " From Accounts a Left Outer Join LoanDetails l on a.acno = l.acno " _
                & " left Outer join AccountRecoveryMst arm on arm.acno = a.acno " _
                & " Left outer join (Select Acno, sum(principlebreakup) as amount From LoanRepaymentsschedule where paymentdate is null and instalmentdate  < '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -90, vrLStDate), False) _
                & "' group by acno) lnr on lnr.acno = a.acno " _
                & " Left outer Join (Select * from intratemaster where ratetype = 2 and EndingDate > '" & GetDateStringForSQL(mWorkingDate, False) _
                & "') i on i.acno  = a.acno " _
                & " left Outer Join (Select Acno, " & GetIsNullForSQL() & "(Sum(" & GetIsNullForSQL() & "(Amount,0)),0) - " & GetIsNullForSQL() & "(Sum(" & GetIsNullForSQL() & "(AmountRec,0)),0) as Interest from interestmaster where IntApplyDate <= '" & GetDateStringForSQL(vrLStDate, False) & "' and intnature = 1 group by acno) im on im.acno = a.acno " _
                & " Left Outer join (Select Acno, " & GetIsNullForSQL() & "(Sum(" & GetIsNullForSQL() & "(Provision,0)),0) - " & GetIsNullForSQL() & "(sum(" & GetIsNullForSQL() & "(reversAmount,0)),0) as Provision from inpaprovisionmaster where dateofcalculation <= '" & GetDateStringForSQL(vrLStDate, False) & "' and npanature in (2,3) and status <> 9 group by acno) pr on pr.acno = a.acno " _
                & " Left Outer join (Select Acno, case when  securitybasecode =2 then 'Gold Details(Incl.Silver Details)' when  securitybasecode =3 then 'Government Securities(NSC/KVP/IVP)' when  securitybasecode =4 then 'Premises Details' when  securitybasecode =5 then 'Shares & Stocks(Incl.Debentures/Relief Bonds)' when  securitybasecode =6 then 'Term Deposit Receipts Details' when   securitybasecode =7 then 'Pledge/Hypothecation Details' when  securitybasecode =8 then 'Higher Purchase Details'  when  securitybasecode =9 then 'Ware House Receipts' when  securitybasecode =10 then 'Surety Loan'  when securitybasecode =11 then 'LIC Policies' when  securitybasecode =12 then 'Documentary Bills Purchase(Incl.Clean)'  when  securitybasecode =13  then 'Foreign Bills Purchase' when  securitybasecode =14 then 'Agro Crops/Grass Fodder/Milk & Cattle'  when  securitybasecode =15 then 'Furniture & Fixtures/Computer etc.' when  securitybasecode =16 then 'UTI Capital Gains'  when  securitybasecode =17 then 'Raw Material stock in Details' when  securitybasecode =18 then 'Plant & Machinery' when  securitybasecode =19  then 'Vehicle Loan' when  securitybasecode =20 then 'Agr. Farm Machinary Security' when  securitybasecode =21 then 'Agr. Fisheries Security' when  securitybasecode =22 then 'Agr. Land Security' when  securitybasecode =23 then 'Agr. Live Stock Security' when  securitybasecode =24 then 'Book Debt Security' when  securitybasecode =27 then 'Income Details' else '' end as Securitydescr, " _
                & " valuen, " _
                & " (Select max(valued) as valued from securitydata where acno = a.acno and serialnumber = a.serialnumber and securitybasecode = a.securitybasecode and Securitycode = a.securitycode and limitnumber = a.limitnumber and " & GetIsNullForSQL() & "(status,0) <> 9 and fieldnumber = 96) as securitydate " _
                & "From securityData a where fieldnumber = 99 and " & GetIsNullForSQL() & "(valuen,0) <> 0 and " & GetIsNullForSQL() & "(status ,0) <> 9  and serialnumber = " _
                & "(Select max(serialnumber) from Securitydata b where a.acno = b.acno and fieldnumber = 99 and " & GetIsNullForSQL() & "(valuen,0) <> 0 and " & GetIsNullForSQL() & "(status ,0) <> 9)) sd1 on sd1.acno = a.acno " _
                & " left outer Join (Select Acno, Sum(Amount) as limit, min(SanctionDate) as SanctionDate, max(renewalDate) as LimitRnDate, Min(EffectiveDate) as DisbDate From LimitAccount where " & GetIsNullForSQL() & "(status ,0) <> 9 Group by acno) lm on lm.acno = a.acno, Accounttype at ,  AccountMaster am " _
                & " Left Outer join inpaparameter inpa on am.npacode = inpa.code and am.npasubcode = inpa.npasubcode and substring(cast(acno as varchar(20)),5,3) between startactype and endactype  , AccountCodes acs " _
                & "Left Outer join (" & GetSubQueryForLangDesc("HEALTH", "Descr", "Descr1", "Code") & ") h on h.code = acs.health "
                'mGroup=1, For Grouping of Accounts Based on Authority Code
                If mGroup = 1 Then
                    ' Group 1 describes each account by its authority code from AccountCodes, in
                    ' the report language.
                    mSNPAActype = mSNPAActype & " " _
                    & " left outer join (" & GetSubQueryForLangDesc("Authority", "Descr", "Descr1", "Code") & ") grp on grp.code = acs.authority "
                ElseIf mGroup = 3 Then
                    ' Group 3 uses the credit grade held in AccountCodes.
                    mSNPAActype = mSNPAActype & " " _
                    & " left outer join (" & GetSubQueryForLangDesc("GradeMaster", "Descr", "Descr1", "Code") & ") grp on grp.code = acs.CreditGrade "
                ElseIf mGroup = 6 Then
                    ' Group 6 adds Customer as acs1 and uses its area code. The link from acs1 to
                    ' the account is added in the WHERE clause below, without which every customer
                    ' row would pair with every account.
                    mSNPAActype = mSNPAActype & " , Customer acs1 " _
                    & "left outer join (" & GetSubQueryForLangDesc("Area", "Descr", "Descr1", "Code") & ") grp on grp.code = acs1.AreaCode "
                End If

                ' Restricts the list to base types 4 and 5 and links accounts to their master row
                ' and account type in the matching currency.
                mSNPAActype = mSNPAActype & " where at.Basetype in (4,5) and a.acno = am.acno  and a.actype = at.code and at.currencycode = a.currencycode"

                ' Keeps accounts with an NPA code above 1 that are open, or that were closed on or
                ' after the report date. The account range and the earlier fragments are added
                ' here. Because the inpaparameter conditions sit in the WHERE clause, accounts
                ' without a matching parameter row are dropped even though that table is
                ' outer-joined.
                mSNPAActype = mSNPAActype & " And " & GetIsNullForSQL() & "(am.npacode, 0) > 1 and at.currencycode = a.currencycode and ((" & GetIsNullForSQL() & "(a.status,0) <> 9) or (" & GetIsNullForSQL() & "(a.status,0)=9 and a.Closingdate >= '" & GetDateStringForSQL(vrLStDate, False) & " ')) and a.acno between " & dblLStAcno & " and " & dblLEndAcno & mSWhere & " " & mSAcStatus & " " & mSAc_Closed & " and Inpa.Code = am.NPACode and inpa.npasubcode = am.npasubcode and a.branchcode = am.branchcode  and acs.Acno = a.acno "
                ' A head-office caller sees the inclusive branch range mFromBrcode to mToBrCode;
                ' any other branch sees only its own accounts.
                Select Case mBranchID
                    Case HOBRANCHCODE
                        mSNPAActype = mSNPAActype & " and a.branchcode between  " & mFromBrcode & " and " & mToBrCode
                    Case Else
                        mSNPAActype = mSNPAActype & " and a.branchcode = " & mBranchID
                End Select


                ' Completes the Customer join used for area grouping by matching the customer
                ' number.
                If mGroup = 6 Then
                    mSNPAActype = mSNPAActype & " and acs1.Code = a.customernumber "
                End If
                ' Limits the NPA date to the previous financial year, April to March. For a
                ' working date in January to March of year Y the window is 1 Apr of Y-2 to 31 Mar
                ' of Y-1. For April to December of year Y it is 1 Apr of Y-1 to 31 Mar of Y.
                If mLastNPA = True Then 'This Block for npa account group By Code and LO  
                    mSNPAActype = mSNPAActype & " and am.npadate between '" & GetDateStringForSQL(CDate("01-Apr-" & IIf(mWorkingDate.Month >= 1 And mWorkingDate.Month <= 3, mWorkingDate.Year - 2, mWorkingDate.Year - 1)), False) & "' and '" & GetDateStringForSQL(CDate("31-Mar-" & IIf(mWorkingDate.Month >= 1 And mWorkingDate.Month <= 3, mWorkingDate.Year - 1, mWorkingDate.Year)), False) & "'"
                End If
                ' Summary mode closes the derived table and groups it; the list mode sorts by NPA
                ' code, then account number.
                If MChkNewSumm = True Then
                    mSNPAActype = mSNPAActype & "  ) a group by  groupcode, groupname, accountname, code"
                Else
                    mSNPAActype = mSNPAActype & "  order by am.NpaCode, a.acno"
                End If
            Else 'For Actual
                ' This branch reads NPA rows from iNPAProjectedAcMaster (NPAM), so NPA code,
                ' sanction limit and overdue figures come from those rows rather than from the
                ' live account master.
                mSNPAActype = mSNPAActype & IIf(MChkNewSumm, 1, 0) & " as Summary, "
                ' Description lists the reason flags set on the NPAM row, with a trailing comma;
                ' flags 2 and 5 set give "2,5,". Oracle needs nvl and || for concatenation, while
                ' the other database path uses isnull and +.
                If DBType = DataBaseTypeEnum.Oracle Then
                    mSNPAActype = mSNPAActype & " NVL(case when NPAM.NpaReasion1 = 1 then '1,'  end ,'') ||  " _
                                              & "nvl(case when NPAM.NpaReasion2 = 1 then '2,'  end ,'') || " _
                                              & "nvl(case when NPAM.NpaReasion3 = 1 then '3,'  end ,'')  ||  " _
                                              & "nvl(case when NPAM.NpaReasion4 = 1 then '4,'  end ,'') || " _
                                              & "nvl(case when NPAM.NpaReasion5 = 1 then '5,'  end ,'')  ||  " _
                                              & "nvl(case when NPAM.NpaReasion6 = 1 then '6,'  end ,'') || " _
                                              & "nvl(case when NPAM.NpaReasion7 = 1 then '7,'  end ,'')  || " _
                                              & "nvl(case when NPAM.NpaReasion8 = 1 then '8,'  end ,'') || " _
                                              & "nvl(case when NPAM.NpaReasion9 = 1 then '9,'  end ,'')  || " _
                                              & "nvl(case when NPAM.NpaReasion10 = 1 then '10,'  end ,'') as Description,"
                Else
                    ' Same reason string as the Oracle form, built with isnull and + so that unset
                    ' flags add empty text instead of NULL.
                    mSNPAActype = mSNPAActype & " isnull(case when NPAM.NpaReasion1 = 1 then '1,'  end ,'') +  " _
                                              & "isnull(case when NPAM.NpaReasion2 = 1 then '2,'  end ,'') + " _
                                              & "isnull(case when NPAM.NpaReasion3 = 1 then '3,'  end ,'')  +  " _
                                              & "isnull(case when NPAM.NpaReasion4 = 1 then '4,'  end ,'') + " _
                                              & "isnull(case when NPAM.NpaReasion5 = 1 then '5,'  end ,'')  +  " _
                                              & "isnull(case when NPAM.NpaReasion6 = 1 then '6,'  end ,'') + " _
                                              & "isnull(case when NPAM.NpaReasion7 = 1 then '7,'  end ,'')  +  " _
                                              & "isnull(case when NPAM.NpaReasion8 = 1 then '8,'  end ,'') + " _
                                              & "isnull(case when NPAM.NpaReasion9 = 1 then '9,'  end ,'')  +  " _
                                              & "isnull(case when NPAM.NpaReasion10 = 1 then '10,'  end ,'') as Description,"
                End If

                ' The two dates are joined into the text with VB's default date-to-string
                ' conversion, not GetDateStringForSQL, so their format follows the current
                ' culture. The classification description comes from the matched inpaparameter
                ' row, or is blank.
                mSNPAActype = mSNPAActype & "'" & mWorkingDate & "' as mWorkingDate,'" & vrLStDate & "' as ForDate, am.DrServiceChgAcno, " & GetIsNullForSQL() & "(ARM.EmployeeCode,0) as EmployeeCode, at.accountname, " & GetIsNullForSQL() & "(at.IsOpenEndedFD,0) as IsOpenEndedFD ,at.code, NPAM.NPACode, a.BranchCode," _
                                 & GetIsNullForSQL() & "(np.classification,'') as npadescr, a.Acno, at.Alphacode ,a.name,sd1.valuen as Securityvalue, sd1.securitydescr, sd1.securitydate , "
                ' On the working date, the balances are the live ones: the account's own balance
                ' and that of its linked DrServiceChgAcno account.
                If mWorkingDate = vrLStDate Then
                    mSNPAActype = mSNPAActype & " clearbalance as Principle, "
                    mSNPAActype = mSNPAActype & " (select clearbalance from accountmaster where acno = am.DrServiceChgAcno and branchcode = a.branchcode) as RefPrinciple , "
                Else
                    ' For a past date, Principle is taken from one of three sources, tried in
                    ' order. First the closing balance on that exact date, then the opening
                    ' balance of the next later Balances row, and finally the account's opening
                    ' balance. RefPrinciple follows the same order for the linked account, ending
                    ' at 0 on Oracle. Oracle reaches "first row" through nested selects with
                    ' rownum<2.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        mSNPAActype = mSNPAActype & " nvl((select closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(vrLStDate, False) & "'), " _
                                    & " nvl((select openingbalance from (select openingbalance from balances where acno=a.acno and trndate >'" & GetDateStringForSQL(vrLStDate, False) & "' order by trndate) where rownum<2),a.openingbalance)) as Principle ,"
                        mSNPAActype = mSNPAActype & " nvl((select closingbalance from (select closingbalance from balances where acno=am.DrServiceChgAcno and trndate='" & GetDateStringForSQL(vrLStDate, False) & "') where rownum<2), " _
                                    & " nvl((select openingbalance from (select openingbalance from balances where acno=am.DrServiceChgAcno and trndate >'" & GetDateStringForSQL(vrLStDate, False) & "' order by trndate) where rownum<2),0)) as RefPrinciple ,"
                    Else
                        ' Here TOP 1 with ORDER BY trndate picks the earliest later Balances row.
                        ' RefPrinciple's last fallback is the linked account's current balance,
                        ' looked up with 0 in place of a null link.
                        mSNPAActype = mSNPAActype & " isnull((select top 1 closingbalance from balances where acno=a.acno and trndate='" & GetDateStringForSQL(vrLStDate, False) & "'), " _
                                    & " isnull((select top 1 openingbalance from balances where acno=a.acno and trndate >'" & GetDateStringForSQL(vrLStDate, False) & "' order by trndate),a.openingbalance)) as Principle ,"
                        mSNPAActype = mSNPAActype & " isnull((select top 1 closingbalance from balances where acno=isnull(am.DrServiceChgAcno,0) and trndate='" & GetDateStringForSQL(vrLStDate, False) & "'), " _
                                    & " isnull((select top 1 openingbalance from balances where acno=isnull(am.DrServiceChgAcno,0) and trndate >'" & GetDateStringForSQL(vrLStDate, False) & "' order by trndate),(Select clearbalance from accountmaster where acno = isnull(am.DrServiceChgAcno,0)))) as RefPrinciple ,"
                    End If
                End If

                ' Interest comes from intm and Security is the summed value of valued securities.
                ' NPAINT adds five interest and charge fields, each null counted as 0. Above1Lac
                ' is 0 for a sanction limit up to 100000 and 1 above it, and netrecovery is always
                ' 0. AcStatus prefers the user's language and falls back to the EN-US description.
                mSNPAActype = mSNPAActype & " intm.Interest as Interest , " & GetIsNullForSQL() & "(sd.Security,0) as Security, " _
                & " am.npadate, " & GetIsNullForSQL() & "(np.amtprorate ,0) as NPAProvision, " & _
                 "  (" & GetIsNullForSQL() & "(interestind7,0) + " & GetIsNullForSQL() & "(NPAInterest,0) + " & GetIsNullForSQL() & "(penalinterestind7,0) + " & GetIsNullForSQL() & "(InsuranceChg,0) + " & GetIsNullForSQL() & "(UnrecoverCharg,0)) NPAINT , " _
                & " (case when " & GetIsNullForSQL() & "(NPAM.SanctionLimit,0) <= 100000 then 0 else 1 end ) as Above1Lac, " _
                & " " & GetIsNullForSQL() & "(limit.limit,0) as sanctionamount, " _
                & " limit.sanctiondate as sanctiondate,limit.renewaldate as LimitExpiryDate , " _
                & " 0 netrecovery ," & GetIsNullForSQL() & "((Select Descr From Accountstatus where code = a.status and UPPER(langid) = '" & strLangID.ToUpper().Trim() & "'),(Select Descr From Accountstatus where code = a.status and UPPER(langid) = 'EN-US')) as AcStatus,a.Openingdate AS Openingdate," & GetIsNullForSQL() & "(NPAM.OverDueAmt,0) ODAmount,npam.OverdueInterest,npam.OverduePenal,npam.OverduePenal,npam.effdate,npam.MinAmtToRecover "
                ' Oracle uses comma joins with (+) outer-join markers. The WHERE clause is left
                ' open with "and (" so that the shared predicate appended after this block can
                ' complete it.
                If DBType = DataBaseTypeEnum.Oracle Then
                    mSNPAActype = mSNPAActype & " from accounts a, iNPAProjectedAcMaster NPAM, " _
                    & " Accounttype at, accountmaster am , iNPAParameter np, AccountRecoveryMst ARM ,inpaReason Inpa " _
                    & "where a.acno = NPAM.acno(+) and at.code = a.actype and a.acno = am.acno and am.npacode = np.code(+) and am.Acno = ARM.AcNo(+) and ( "
                Else
                    ' getBankNature() returning 20 selects a variant whose latest-security join
                    ' also requires the security base code to equal the account type's security
                    ' type. Accounttype is therefore joined before that subquery, as its columns
                    ' are needed in the ON clause.
                    If (getBankNature() = 20) Then
                        ' An NPAM row joins only for the same account and branch, with status 1 or
                        ' 2 and not reversed. sd totals all valued, non-cancelled securities per
                        ' account, and limit totals the live limits with earliest sanction and
                        ' renewal dates.
                        mSNPAActype = mSNPAActype & " from accounts a left outer join iNPAProjectedAcMaster NPAM on a.acno = NPAM.acno" _
                                                    & " and a.branchcode = NPAM.Branchcode and (" & GetIsNullForSQL() _
                                                    & "(NPAM.status,0)=1 or " & GetIsNullForSQL() & "(NPAM.status,0)=2) and (NPAM.isreversed=0 or NPAM.isreversed is null) " _
                                                    & " Left Outer Join (Select Acno, sum(sd.valuen) as Security from SecurityData sd where sd.fieldnumber = 99" _
                                                    & " and " & GetIsNullForSQL() & "(sd.status,0) <> 9 group by sd.acno ) sd on sd.acno = a.acno " _
                                                    & "  Left Outer join (Select Acno, Sum(Amount) as limit, min(sanctiondate) as SanctionDate,  min(renewaldate)  as renewalDate from LimitAccount la where " _
                                                    & GetIsNullForSQL() & "(la.status,0) <> 9 group by acno) limit on limit.acno = a.acno " _
                                                    & " inner join Accounttype at on at.code = a.actype  " _
                                                    & " Left Outer join (Select Acno, securitybasecode, case when  securitybasecode =2 then 'Gold Details(Incl.Silver Details)' when  securitybasecode =3 then 'Government Securities(NSC/KVP/IVP)' when  securitybasecode =4 then 'Premises Details' when  securitybasecode =5 then 'Shares & Stocks(Incl.Debentures/Relief Bonds)' when  securitybasecode =6 then 'Term Deposit Receipts Details' when   securitybasecode =7 then 'Pledge/Hypothecation Details' when  securitybasecode =8 then 'Higher Purchase Details'  when  securitybasecode =9 then 'Ware House Receipts' when  securitybasecode =10 then 'Surety Loan'  when securitybasecode =11 then 'LIC Policies' when  securitybasecode =12 then 'Documentary Bills Purchase(Incl.Clean)'  when  securitybasecode =13  then 'Foreign Bills Purchase' when  securitybasecode =14 then 'Agro Crops/Grass Fodder/Milk & Cattle'  when  securitybasecode =15 then 'Furniture & Fixtures/Computer etc.' when  securitybasecode =16 then 'UTI Capital Gains'  when  securitybasecode =17 then 'Raw Material stock in Details' when  securitybasecode =18 then 'Plant & Machinery' when  securitybasecode =19  then 'Vehicle Loan' when  securitybasecode =20 then 'Agr. Farm Machinary Security' when  securitybasecode =21 then 'Agr. Fisheries Security' when  securitybasecode =22 then 'Agr. Land Security' when  securitybasecode =23 then 'Agr. Live Stock Security' when  securitybasecode =24 then 'Book Debt Security' when  securitybasecode =27 then 'Income Details' else '' end as Securitydescr, " _
                                                    & " valuen, " _
                                                    & " (Select max(valued) as valued  from securitydata where acno = a.acno and serialnumber = a.serialnumber and securitybasecode = a.securitybasecode and Securitycode = a.securitycode and limitnumber = a.limitnumber and " _
                                                    & GetIsNullForSQL() & "(status,0) <> 9 and fieldnumber = 96) as securitydate " _
                                                    & "From securityData a where fieldnumber = 99" & _
                                                    " and " & GetIsNullForSQL() & "(valuen,0) <> 0 and " & GetIsNullForSQL() & "(status ,0) <> 9  and serialnumber = " _
                                                    & "(Select max(serialnumber) from Securitydata b where a.acno = b.acno and fieldnumber = 99 and " & GetIsNullForSQL() & "(valuen,0) <> 0 and " & GetIsNullForSQL() & "(status ,0) <> 9)) sd1 on sd1.acno = a.acno and securitybasecode = at.securitytype "

                        ' intm sums interest applied less recovered over the year ending at the
                        ' projected date. Only NPAM rows that are live, unreversed and carry an
                        ' NPA code above 0 count.
                        mSNPAActype = mSNPAActype & " left outer join (Select sum(Amount)-sum(Amountrec) interest,i.acno from interestmaster i inner join iNPAProjectedAcMaster ina on i.acno = ina.acno "
                        mSNPAActype = mSNPAActype & " and (" & GetIsNullForSQL() & "(ina.status,0)=1 or " & GetIsNullForSQL() & "(ina.status,0)=2) and (ina.isreversed=0 or ina.isreversed is null) and " & GetIsNullForSQL() & "(ina.npacode, 0) > 0 "
                        mSNPAActype = mSNPAActype & " and i.intnature =1 and i.intapplydate between dateadd(year, -1, ina.projecteddate) and ina.projecteddate group by i.acno) intm on intm.acno = a.acno "
                        ' The parameter row is matched on the NPAM code and subcode and on the
                        ' account-number type digits. inpaReason is added as a plain comma join,
                        ' so its match condition lives in the shared WHERE predicate.
                        mSNPAActype = mSNPAActype & " inner join accountmaster am on a.acno = am.acno left outer join iNPAParameter np on np.code = NPAM.npacode " _
                                               & " and np.npasubcode = NPAM.npasubcode and substring(cast(am.acno as varchar(20)),5,3) between startactype and endactype" _
                                                & " left outer join AccountRecoveryMst ARM on ARM.AcNo = am.Acno,inpaReason Inpa "
                        'mGroup=1, For Grouping of Accounts Based on Account Officer
                        If mGroup = 1 Then
                            mSNPAActype = mSNPAActype & " , AccountCodes acs " _
                                & "left outer join (" & GetSubQueryForLangDesc("Authority", "Descr", "Descr1", "Code") & ") grp on grp.code = acs.authority "
                        ElseIf mGroup = 3 Then
                            ' Group 3 takes the grade description through
                            ' AccountCodes.CreditGrade.
                            mSNPAActype = mSNPAActype & " , AccountCodes acs " _
                                & "left outer join (" & GetSubQueryForLangDesc("GradeMaster", "Descr", "Descr1", "Code") & ") grp on grp.code = acs.CreditGrade "
                        ElseIf mGroup = 6 Then
                            ' Group 6 reuses the alias acs for Customer, which is why the WHERE
                            ' clause tests acs.Code rather than acs.Acno for this group.
                            mSNPAActype = mSNPAActype & " , Customer acs " _
                                & "left outer join (" & GetSubQueryForLangDesc("Area", "Descr", "Descr1", "Code") & ") grp on grp.code = acs.AreaCode "
                        End If
                    Else
                        ' Path for other bank natures: the latest-security join is not tied to the
                        ' account type, so Accounttype can be joined after the interest subquery.
                        mSNPAActype = mSNPAActype & " from accounts a left outer join iNPAProjectedAcMaster NPAM on a.acno = NPAM.acno" _
                                                    & " and a.branchcode = NPAM.Branchcode and (" & GetIsNullForSQL() _
                                                    & "(NPAM.status,0)=1 or " & GetIsNullForSQL() & "(NPAM.status,0)=2) and (NPAM.isreversed=0 or NPAM.isreversed is null) " _
                                                    & " Left Outer Join (Select Acno, sum(sd.valuen) as Security from SecurityData sd where sd.fieldnumber = 99" _
                                                    & " and " & GetIsNullForSQL() & "(sd.status,0) <> 9 group by sd.acno ) sd on sd.acno = a.acno " _
                                                    & "  Left Outer join (Select Acno, Sum(Amount) as limit, min(sanctiondate) as SanctionDate,  min(renewaldate)  as renewalDate from LimitAccount la where " _
                                                    & GetIsNullForSQL() & "(la.status,0) <> 9 group by acno) limit on limit.acno = a.acno " _
                                                    & " Left Outer join (Select Acno, case when  securitybasecode =2 then 'Gold Details(Incl.Silver Details)' when  securitybasecode =3 then 'Government Securities(NSC/KVP/IVP)' when  securitybasecode =4 then 'Premises Details' when  securitybasecode =5 then 'Shares & Stocks(Incl.Debentures/Relief Bonds)' when  securitybasecode =6 then 'Term Deposit Receipts Details' when   securitybasecode =7 then 'Pledge/Hypothecation Details' when  securitybasecode =8 then 'Higher Purchase Details'  when  securitybasecode =9 then 'Ware House Receipts' when  securitybasecode =10 then 'Surety Loan'  when securitybasecode =11 then 'LIC Policies' when  securitybasecode =12 then 'Documentary Bills Purchase(Incl.Clean)'  when  securitybasecode =13  then 'Foreign Bills Purchase' when  securitybasecode =14 then 'Agro Crops/Grass Fodder/Milk & Cattle'  when  securitybasecode =15 then 'Furniture & Fixtures/Computer etc.' when  securitybasecode =16 then 'UTI Capital Gains'  when  securitybasecode =17 then 'Raw Material stock in Details' when  securitybasecode =18 then 'Plant & Machinery' when  securitybasecode =19  then 'Vehicle Loan' when  securitybasecode =20 then 'Agr. Farm Machinary Security' when  securitybasecode =21 then 'Agr. Fisheries Security' when  securitybasecode =22 then 'Agr. Land Security' when  securitybasecode =23 then 'Agr. Live Stock Security' when  securitybasecode =24 then 'Book Debt Security' when  securitybasecode =27 then 'Income Details' else '' end as Securitydescr, " _
                                                    & " valuen, " _
                                                    & " (Select max(valued) as valued  from securitydata where acno = a.acno and serialnumber = a.serialnumber and securitybasecode = a.securitybasecode and Securitycode = a.securitycode and limitnumber = a.limitnumber and " _
                                                    & GetIsNullForSQL() & "(status,0) <> 9 and fieldnumber = 96) as securitydate " _
                                                    & "From securityData a where fieldnumber = 99" & _
                                                    " and " & GetIsNullForSQL() & "(valuen,0) <> 0 and " & GetIsNullForSQL() & "(status ,0) <> 9  and serialnumber = " _
                                                    & "(Select max(serialnumber) from Securitydata b where a.acno = b.acno and fieldnumber = 99 and " & GetIsNullForSQL() & "(valuen,0) <> 0 and " & GetIsNullForSQL() & "(status ,0) <> 9)) sd1 on sd1.acno = a.acno "

                        ' Same one-year interest window as the other bank-nature path, tied to
                        ' each live NPAM row's projected date.
                        mSNPAActype = mSNPAActype & " left outer join (Select sum(Amount)-sum(Amountrec) interest,i.acno from interestmaster i inner join iNPAProjectedAcMaster ina on i.acno = ina.acno "
                        mSNPAActype = mSNPAActype & " and (" & GetIsNullForSQL() & "(ina.status,0)=1 or " & GetIsNullForSQL() & "(ina.status,0)=2) and (ina.isreversed=0 or ina.isreversed is null) and " & GetIsNullForSQL() & "(ina.npacode, 0) > 0 "
                        mSNPAActype = mSNPAActype & " and i.intnature =1 and i.intapplydate between dateadd(year, -1, ina.projecteddate) and ina.projecteddate group by i.acno) intm on intm.acno = a.acno "
                        ' Accounttype, accountmaster, the parameter row and recovery staff are
                        ' joined here, and inpaReason is added by comma.
                        mSNPAActype = mSNPAActype & " inner join Accounttype at on at.code = a.actype " _
                                                & " inner join accountmaster am on a.acno = am.acno left outer join iNPAParameter np on np.code = NPAM.npacode " _
                                               & " and np.npasubcode = NPAM.npasubcode and substring(cast(am.acno as varchar(20)),5,3) between startactype and endactype" _
                                                & " left outer join AccountRecoveryMst ARM on ARM.AcNo = am.Acno,inpaReason Inpa "
                        'mGroup=1, For Grouping of Accounts Based on Account Officer
                        If mGroup = 1 Then
                            ' Group 1 description by authority code, joined the same way as in the
                            ' other bank-nature path.
                            mSNPAActype = mSNPAActype & " , AccountCodes acs " _
                                & "left outer join (" & GetSubQueryForLangDesc("Authority", "Descr", "Descr1", "Code") & ") grp on grp.code = acs.authority "
                        ElseIf mGroup = 3 Then
                            mSNPAActype = mSNPAActype & " , AccountCodes acs " _
                                & "left outer join (" & GetSubQueryForLangDesc("GradeMaster", "Descr", "Descr1", "Code") & ") grp on grp.code = acs.CreditGrade "
                        ElseIf mGroup = 6 Then
                            mSNPAActype = mSNPAActype & " , Customer acs " _
                                & "left outer join (" & GetSubQueryForLangDesc("Area", "Descr", "Descr1", "Code") & ") grp on grp.code = acs.AreaCode "
                        End If
                    End If

                    ' Opens the parenthesis that the shared predicate's first condition closes, so
                    ' both SQL paths end with the same unbalanced "(" as the Oracle text.
                    mSNPAActype = mSNPAActype & " where ( "
                End If
                ' NPAM is outer-joined, so requiring its NPA code above 0 removes accounts without
                ' a qualifying NPAM row. The rest matches the other branch: open accounts, or
                ' accounts closed on or after the report date, within both ranges and base types 4
                ' and 5. The reason table must match the NPAM code.
                mSNPAActype = mSNPAActype & " " & GetIsNullForSQL() & "(NPAM.npacode, 0) > 0) and at.currencycode = a.currencycode and ((" & GetIsNullForSQL() & "(a.status,0) <> 9) or (" & GetIsNullForSQL() & "(a.status,0)=9 and a.Closingdate >= '" & GetDateStringForSQL(vrLStDate, False) & " ')) and a.acno between " & dblLStAcno & " and " & dblLEndAcno & mSWhere & " " & mSAcStatus & " " & mSAc_Closed & " and at.basetype in (4,5) and Inpa.Code = NPAM.NPACode and a.branchcode = am.branchcode "

                ' Same branch scoping as the account-master branch: head office gets the range,
                ' others their own branch.
                Select Case mBranchID
                    Case HOBRANCHCODE
                        mSNPAActype = mSNPAActype & " and a.branchcode between  " & mFromBrcode & " and " & mToBrCode
                    Case Else
                        mSNPAActype = mSNPAActype & " and a.branchcode = " & mBranchID
                End Select

                ' Only the account's latest unreversed NPAM row is used, and only if its effective
                ' date is on or before the report date. If the latest row is dated after the
                ' report date, the account drops out rather than falling back to an older row.
                mSNPAActype = mSNPAActype & " and npam.EffDate <='" & GetDateStringForSQL(vrLStDate, False) & "' and npam.EffDate = (select MAX(effdate) from iNPAProjectedAcMaster where AcNo=npam.Acno and (isreversed=0 or isreversed is null) ) "
                ' Supplies the join condition for the comma-joined acs table chosen by mGroup
                ' above.
                If mGroup = 1 Or mGroup = 3 Then
                    mSNPAActype = mSNPAActype & " and acs.Acno = a.acno "
                ElseIf mGroup = 6 Then
                    mSNPAActype = mSNPAActype & " and acs.Code = a.customernumber "
                End If
                ' Keeps NPA dates on or before the last 31 March already passed at the working
                ' date: 31 Mar of Y-1 in January to March of year Y, otherwise 31 Mar of Y. Unlike
                ' the other branch, there is no lower bound.
                If mLastNPA = True Then 'This Block for npa account group By Code and LO  
                    mSNPAActype = mSNPAActype & " and am.npadate <= '" & GetDateStringForSQL(CDate("31-Mar-" & IIf(mWorkingDate.Month >= 1 And mWorkingDate.Month <= 3, mWorkingDate.Year - 1, mWorkingDate.Year)), False) & "'"
                End If
                ' Sorted by the NPAM code, then by account number within each code.
                mSNPAActype = mSNPAActype & "  order by NPAM.NpaCode, a.acno"
            End If

            ' Writes the finished main query text to the log under this function's name before it
            ' runs.
            AddToLog("GetProposedNPAList", mSNPAActype)

            ' In the projected summary mode the list query is not run, because TmpTable is filled
            ' with the class/subclass grid further down.
            If mProposedOnGoing = False And MChkNewSumm = True Then
            Else
                ' Runs the main query and keeps the result as the main report table.
                TmpTable = OpenDataTable(mSNPAActype, "", True)
            End If

            ' The summarised account-master mode needs three more tables, one for each of the
            ' subreports NPA1, NPA2 and NPA3.
            If mProposedOnGoing = True And MChkNewSumm = True Then
                ' NPA1 data splits accounts into two buckets by sanction amount: up to 100000 is
                ' type 0, above is type 1, so 100000 counts as 0 and 100001 as 1. For each bucket
                ' it gives count, interest plus provision, recovered and balance. This query uses
                ' the account and type ranges but not the branch, NPA-code or other list filters,
                ' and Recovered uses the report date itself rather than 90 days before it.
                mSCounter = "Select sum(case when Limittype = 0 then 1 else 0 end) as noofrec, " _
                & "sum(case when Limittype = 0 then " & GetIsNullForSQL() & "(interest,0) + " & GetIsNullForSQL() _
                & "(Provision,0) else 0 end) as Provision,   sum(case when Limittype = 0 then recovered else 0 end) as recovered, " _
                & "sum(case when Limittype = 0 then  clearbalance else 0 end) as clearbalance, sum(case when Limittype = 1 then 1 else 0 end) as noofrec1, " _
                & " sum(case when Limittype = 1 then " & GetIsNullForSQL() & "(interest,0) + " & GetIsNullForSQL() _
                & "(Provision,0)  else 0 end) as Provision1, sum(case when Limittype = 1 then recovered else 0 end)" & vbTab & "as recovered1, " _
                & " sum(case when Limittype = 1 then clearbalance else 0 end)" & vbTab & "as clearbalance1" _
                & " from (" _
                & "Select case when (case when  at.basetype = 4 then lm.limit else l.principle end ) <= 100000 then 0 else 1 end as LimitType, " _
                & " case when at.basetype = 4 then lm.limit else l.principle end  as SanctionAmount, im.Interest, " _
                & " Provision, am.npadate," _
                & "case when a.basetype = 4 then" _
                & " (case when Limitrndate < '" & GetDateStringForSQL(vrLStDate, False) & "' " _
                & " then clearbalance else 0 end) else " & GetIsNullForSQL() & "(DueSilentInterest,0) +  " _
                & GetIsNullForSQL() & "(lnr.amount,0) end as Recovered, abs(am.clearbalance) as ClearBalance" _
                & " From Accounts a Left Outer Join  LoanDetails l on a.acno = l.acno " _
                & " Left outer join (Select Acno, sum(principlebreakup) as amount From  LoanRepaymentsschedule" _
                & " where paymentdate is null and instalmentdate  < '" & GetDateStringForSQL(vrLStDate, False) & "' group by acno) lnr on lnr.acno = a.acno" _
                & " left Outer Join (Select Acno, " & GetIsNullForSQL() & "(Sum(" & GetIsNullForSQL() & "(Amount,0)),0) - " & GetIsNullForSQL() & "(Sum(" & GetIsNullForSQL() & "(AmountRec,0)),0) " _
                & " as Interest from interestmaster where IntApplyDate <= '" & GetDateStringForSQL(vrLStDate, False) & "' and " _
                & " intnature = 1 group by acno) im on im.acno = a.acno " _
                & " Left Outer join (Select Acno, " & GetIsNullForSQL() & "(Sum(" & GetIsNullForSQL() & "(Provision,0)),0) - " & GetIsNullForSQL() & "(sum(" & GetIsNullForSQL() & "(reversAmount,0)),0) as Provision" _
                & " from inpaprovisionmaster where dateofcalculation <= '" & GetDateStringForSQL(vrLStDate, False) & "' and npanature in (2,3) and status <> 9 group by" _
                & " acno) pr on pr.acno  = a.acno " _
                & " left outer Join (Select Acno, Sum(Amount) as limit, min(SanctionDate) as SanctionDate,  max(renewalDate) as LimitRnDate," _
                & " Min(EffectiveDate) as DisbDate From LimitAccount where " & GetIsNullForSQL() & "(status ,0) <> 9 Group by acno) lm on lm.acno = a.acno,  AccountMaster am  ," _
                & " Accounttype at " _
                & " where  at.Basetype in (4,5) and a.acno = am.acno  and a.actype = at.code and  at.currencycode = a.currencycode" _
                & " and at.currencycode = a.currencycode and ((" & GetIsNullForSQL() & "(a.status,0) <> 9) or (" & GetIsNullForSQL() & "(a.status,0)=9 and a.Closingdate >= '" & GetDateStringForSQL(vrLStDate, False) & "')) and a.branchcode = am.branchcode and am.npacode > 1 AND A.ACNO BETWEEN " & dblLStAcno & " And " & dblLEndAcno & " And a.Actype between " & intFromAcType & " And " & intToAcType & ") a"
                ' This OpenDataTable overload takes the target table as its second argument and
                ' returns the filled table.
                TmpSTable = OpenDataTable(mSCounter, TmpSTable, "", True)

                ' NPA2 data covers every base-type 4 or 5 account in the ranges, NPA or not. It
                ' gives total count and balance, the balance and count with NPA code above 1, and
                ' interest split between NPA (code above 1) and overdue (code 1 or null). Penal
                ' interest and charges are also included.
                mSCounter = "Select Count(*) AS NOOFREC, Sum(ClearBalance) AS BALANCE, sum(case when NPACODE > 1 then ClearBalance else 0 end ) AS NPABALANCE, sum(Case when NPACODE > 1 then 1 else 0 end ) AS NPAAC, sum(case when npacode > 1 then interestind7 else 0 end ) NPAINT, sum(case when " & GetIsNullForSQL() & "(npacode,0) <= 1 then interestind7 else 0 end ) ODINT, sum(penalinterestind7) AS PENAL, Sum(unrecovercharg + insurancechg) AS CHARGE From AccountMaster am, Accounts a where (" & GetIsNullForSQL() & "(a.status,0) <> 9  or (" & GetIsNullForSQL() & "(a.status,0) = 9 and a.closingdate > = '" & GetDateStringForSQL(vrLStDate, False) & "') ) and am.acno = a.acno and a.Basetype in (4,5)  and a.acno between " & dblLStAcno & " and " & dblLEndAcno & " And A.Actype between " & intFromAcType & " And " & intToAcType
                TmpCTable = OpenDataTable(mSCounter, TmpCTable, "", True)

                ' NPA3 data assigns each NPA account a class. Class 1 is an NPA date before the
                ' report date. Class 2 is a cash-credit limit renewal before that date, or a loan
                ' whose due instalments exceed those paid. Class 3 covers the rest. Counts and
                ' balances are split by the same 100000 sanction buckets, and only classes that
                ' have accounts appear.
                mSCounter = "Select class, sum(case when Limittype = 0 then 1 else 0 end) as noofrec, sum(case when Limittype = 0 then clearbalance else 0 end) as clearbalance, " _
                & " sum(case when Limittype = 1 then 1 else 0 end) as noofrec1, sum(case when Limittype = 1 then clearbalance else 0 end) as clearbalance1 " _
                & " from (" _
                & " Select case when (case when at.basetype = 4 then lm.limit else l.principle end ) <= 100000 then 0 else 1 end as LimitType, " _
                & " case when at.basetype = 4 then lm.limit else l.principle end  as SanctionAmount, " _
                & " am.npadate, " _
                & " case when am.npadate < '" & GetDateStringForSQL(vrLStDate, False) & "' then 1 when at.basetype = 4 and LimitRnDate < '" & GetDateStringForSQL(vrLStDate, False) & "' then 2 when at.basetype = 5 and  l.DueInstalment > l.Paidinstalment then 2 else 3 end as Class, abs(am.clearbalance) as ClearBalance From Accounts a " _
                & "  Left Outer Join LoanDetails l on a.acno = l.acno" _
                & " left outer Join (Select Acno, Sum(Amount) as limit, min(SanctionDate) as SanctionDate, " _
                & " max(renewalDate) as LimitRnDate, Min(EffectiveDate) as DisbDate From LimitAccount where " & GetIsNullForSQL() & "(status ,0) <> 9 Group by acno) lm " _
                & " on lm.acno = a.acno,  AccountMaster am  , Accounttype at  where at.Basetype in (4,5) and a.acno = am.acno " _
                & " and a.actype = at.code  and at.currencycode = a.currencycode and at.currencycode = a.currencycode and " _
                & "((" & GetIsNullForSQL() & "(a.status,0) <> 9) or (" & GetIsNullForSQL() & "(a.status,0)=9 and a.Closingdate >= '" & GetDateStringForSQL(vrLStDate, False) & "')) and a.branchcode = am.branchcode" _
                & " and am.npacode > 1 And a.Actype between " & intFromAcType & " And " & intToAcType
                ' The branch scope is added inside the derived table, before it is closed and
                ' grouped by class.
                Select Case mBranchID
                    Case HOBRANCHCODE
                        mSCounter = mSCounter & " and a.branchcode between  " & mFromBrcode & " and " & mToBrCode
                    Case Else
                        mSCounter = mSCounter & " and a.branchcode = " & mBranchID
                End Select
                mSCounter = mSCounter & ") a" _
                & " group by class"

                ' Result feeds subreport NPA3.
                TmpDTable = OpenDataTable(mSCounter, TmpDTable, "", True)
            ElseIf mProposedOnGoing = False And MChkNewSumm = True Then
                mSCounter = "Select a.class , a.ClassSub, sum(case when odamount is null then 0 else 1 end ) as noofrec, " _
                & "Sum(SanctionAmount) as SanctionAmount, " _
                & "sum(" & GetIsNullForSQL() & "(interest,0) + " & GetIsNullForSQL() & "(Provision,0)) as Provision, " _
                & "sum(recovered) as recovered, sum(clearbalance) as clearbalance, sum(odamount) as odamount, " _
                & " Sum(NPAINT) + sum(ODINT) + Sum(Penal) as IntRec " _
                & "from ( Select a.*, LimitType , SanctionAmount ,Interest ,Provision ,npadate,Recovered" _
                & " ,ClearBalance,NPAINT,ODINT,PENAL,ODAmount from ( Select 1 as Class, 1 as Classsub union all Select 1 as Class, 2 as Classsub" _
                & " union all Select 1 as Class, 3 as Classsub union all Select 1 as Class, 4 as Classsub union all Select 2 as Class, 1 as Classsub" _
                & " union all Select 2 as Class, 2 as Classsub union all Select 2 as Class, 3 as Classsub union all Select 2 as Class, 4 as Classsub" _
                & " union all Select 3 as Class, 1 as Classsub union all Select 3 as Class, 2 as Classsub union all Select 3 as Class, 3 as Classsub" _
                & " union all Select 3 as Class, 4 as Classsub union all Select 4 as Class, 1 as Classsub union all Select 4 as Class, 2 as Classsub" _
                & " union all Select 4 as Class, 3 as Classsub union all Select 4 as Class, 4 as Classsub) a   left outer join (Select case when (case when  at.basetype = 4 then " _
                & GetIsNullForSQL() & "(NPAM.SanctionLimit,0) else l.principle end )  <= 100000 then 0 else 1 end as LimitType,   case when at.basetype = 4 then " _
                & GetIsNullForSQL() & "(NPAM.SanctionLimit,0) else l.principle end  as SanctionAmount, im.Interest,   Provision, " _
                & " am.npadate,case when a.basetype = 4 then (case when Limitrndate < '" & GetDateStringForSQL(vrLStDate, False) _
                & "' then clearbalance  else 0 end)  else " & GetIsNullForSQL() & "(DueSilentInterest,0) +  " _
                & GetIsNullForSQL() & "(lnr.amount,0) end as Recovered, abs(am.clearbalance)  as ClearBalance ," _
                & " (case when npaprojectedcode > 1 then interestind7 else 0 end ) NPAINT, " _
                & " (case when " & GetIsNullForSQL() & "(npaprojectedcode,0)  <= 1 then interestind7 else 0 end ) ODINT, " _
                & " (penalinterestind7) AS PENAL, case when at.baseType = 4 then am.clearbalance else case when " _
                & GetIsNullForSQL() & "(NPAM.OverDueAmt,0) > 0 then " & GetIsNullForSQL() & "(NPAM.OverDueAmt,0) " _
                & " else 0 end end as ODAmount, case when npadate < '" & GetDateStringForSQL(vrLStDate.AddYears(-1), False) & "' then 1 " _
                & vbTab & "when (Select Count(*) From SecurityData where Acno = a.acno and Securitybasecode = 2 and SecurityType = 0 and Status <> 9) >0 then 2 " _
                & "  When (case when  at.basetype = 4 then " _
                & GetIsNullForSQL() & "(NPAM.SanctionLimit,0) else l.principle end ) <= 100000 then 3 else 4 end " _
                & " as Class, case when NPAProjectedCode < = 1  then 1  when duesilentinterest > 0" _
                & " and (case when at.baseType = 4 then am.clearbalance else case when " & GetIsNullForSQL() & "(NPAM.OverDueAmt,0) " _
                & " > 0 then " & GetIsNullForSQL() & "(NPAM.OverDueAmt,0)  else 0 end end) <= 0 then 2 " _
                & " when duesilentinterest <= 0 and case when at.baseType = 4 then am.clearbalance else case when " & GetIsNullForSQL() & "(NPAM.OverDueAmt,0) > 0 then " _
                & GetIsNullForSQL() & "(NPAM.OverDueAmt,0) else 0 end  end > 0 then 3 else 4 end as ClassSub" _
                & " From Accounts a  Left Outer Join  LoanDetails l on a.acno = l.acno" _
                & " left outer join iNPAProjectedAcMaster NPAM on a.acno = NPAM.acno and a.branchcode = NPAM.Branchcode and (" _
                & GetIsNullForSQL() & "(NPAM.status,0)=1 or " & GetIsNullForSQL() _
                & "(NPAM.status,0)=2) and (NPAM.isreversed=0 or NPAM.isreversed is null) Left outer join " _
                & " (Select Acno, sum(principlebreakup) as amount From  LoanRepaymentsschedule " _
                & " where paymentdate is null and instalmentdate  < '" & GetDateStringForSQL(vrLStDate, False) _
                & "' group by acno) lnr on lnr.acno = a.acno  left Outer Join (Select Acno, " _
                & GetIsNullForSQL() & "(Sum(" & GetIsNullForSQL() & "(Amount,0)),0) - " & GetIsNullForSQL() & "(Sum(" _
                & GetIsNullForSQL() & "(AmountRec,0)),0)  as Interest  " _
                & " from interestmaster where IntApplyDate <= '" & GetDateStringForSQL(vrLStDate, False) _
                & "' and  intnature = 1 group by acno) im on im.acno = a.acno   Left Outer join " _
                & "(Select Acno, " & GetIsNullForSQL() & "(Sum(" & GetIsNullForSQL() & "(Provision,0)),0) - " _
                & GetIsNullForSQL() & "(sum(" & GetIsNullForSQL() & "(reversAmount,0)),0) as Provision" _
                & " from inpaprovisionmaster where dateofcalculation <= '" & GetDateStringForSQL(vrLStDate, False) & "'" _
                & " and npanature in (2,3) and status <> 9 group by acno) pr on pr.acno  = a.acno  " _
                & " left outer Join (Select Acno, Sum(Amount) as limit,  min(SanctionDate) as SanctionDate,  max(renewalDate) as LimitRnDate," _
                & " Min(EffectiveDate) as DisbDate From LimitAccount where " _
                & GetIsNullForSQL() & "(status ,0) <> 9 Group by acno) lm on lm.acno = a.acno,  AccountMaster am  " _
                & " left outer join iNPAParameter np on  np.code = npaProjectedcode  and np.npasubcode = am.npasubcode" _
                & " and substring(cast(am.acno as varchar(20)),5,3) between startactype and  endactype , Accounttype at  " _
                & " where  a.Status <> 9 and at.Basetype in (4,5) and a.acno = am.acno  and a.actype = at.code and  " _
                & " at.currencycode = a.currencycode and at.currencycode = a.currencycode and " _
                & "((" & GetIsNullForSQL() & "(a.status,0) <> 9) or (" _
                & GetIsNullForSQL() & "(a.status,0)=9 and a.Closingdate >= '" & GetDateStringForSQL(vrLStDate, False) _
                & "')) and a.branchcode = am.branchcode   and am.npaprojectedcode > 1 AND A.ACNO BETWEEN " _
                & dblLStAcno & " And" _
                & " " & dblLEndAcno & " and A.Actype between " & intFromAcType & " And " & intToAcType & " ) b" _
                & " on a.class = b.class and a.classsub = b.classsub) a" _
                & " group by a.class, a.classsub"
                ' Clears and drops whatever TmpTable holds before it receives the grid.
                If Not IsNothing(TmpTable) Then
                    TmpTable.Rows.Clear()
                    TmpTable = Nothing
                End If
                ' The grid becomes the main table. Since it always yields the 16 class pairs, the
                ' empty-table check below cannot stop this mode.
                TmpTable = OpenDataTable(mSCounter, TmpTable, "", True)

                ' NPA1 data for the projected summary uses the same 100000 buckets as the other
                ' mode, but a cash-credit account's sanction comes from the NPAM sanction limit.
                ' NPA interest, overdue interest and penal are added per bucket, plus one overall
                ' balance. The closed-account test here is dated by mWorkingDate, not the report
                ' date.
                mSCounter = "Select sum(case when Limittype = 0 then 1 else 0 end) as noofrec, " _
                & "sum(case when Limittype = 0 then " & GetIsNullForSQL() & "(interest,0) + " & GetIsNullForSQL() _
                & "(Provision,0) else 0 end) as Provision,   sum(case when Limittype = 0 then recovered else 0 end) " _
                & " as recovered, sum(case when Limittype = 0 then  clearbalance else 0 end) as clearbalance, " _
                & "sum(case when Limittype = 1 then 1 else 0 end) " _
                & " as noofrec1,  sum(case when Limittype = 1 then " & GetIsNullForSQL() & "(interest,0) + " & GetIsNullForSQL() _
                & "(Provision,0)  else 0 end) " _
                & " as Provision1, sum(case when Limittype = 1 then recovered else 0 end)" & vbTab & "as recovered1, " _
                & " sum(case when Limittype = 1 then clearbalance else 0 end) " _
                & " as clearbalance1 ,Sum(case when Limittype = 0 then NPAINT else 0 end) as NPAINT, sum(case when " _
                & "Limittype = 0 then ODINT else 0 end) as ODINT, " _
                & " Sum(case when Limittype = 0 then Penal else 0 end) as Penal, Sum(case when Limittype = 1" _
                & " then NPAINT else 0 end) as NPAINT1, " _
                & " sum(case when Limittype = 1 then ODINT else 0 end) as ODINT1, " _
                & "Sum(case when Limittype = 1 then Penal else 0 end) as Penal1, " _
                & " Sum(ClearBalance) as NetClearbalance from " _
                & "(Select case when (case when  at.basetype = 4 then " _
                & "ISNULL(NPAM.SanctionLimit,0) " _
                & " else l.principle end ) <= 100000 then 0 else 1 end as LimitType, " _
                & " case when at.basetype = 4 then ISNULL(NPAM.SanctionLimit,0) else l.principle end  as SanctionAmount, " _
                & " im.Interest, " _
                & " Provision,  am.npadate," _
                & "case when a.basetype = 4 then" _
                & " (case when Limitrndate < '" & GetDateStringForSQL(vrLStDate, False) & "' " _
                & " then clearbalance else 0 end) else " & GetIsNullForSQL() & "(DueSilentInterest,0) +  " _
                & GetIsNullForSQL() & "(lnr.amount,0) end as Recovered, " _
                & " abs(am.clearbalance) as ClearBalance ," _
                & "(case when npaprojectedcode > 1 then interestind7 else 0 end ) NPAINT, " _
                & "(case when " & GetIsNullForSQL() & "(npaprojectedcode,0) <= 1 then interestind7 else 0 end ) ODINT, " _
                & "(penalinterestind7) AS PENAL" _
                & " From Accounts a Left Outer Join  LoanDetails l on a.acno = l.acno " _
                & " left outer join iNPAProjectedAcMaster NPAM on a.acno = NPAM.acno and a.branchcode = NPAM.Branchcode" _
                & " and (" & GetIsNullForSQL() & "(NPAM.status,0)=1 or " & GetIsNullForSQL() & "(NPAM.status,0)=2) and" _
                & " (NPAM.isreversed=0 or NPAM.isreversed is null)  Left outer join (Select Acno, sum(principlebreakup) as amount" _
                & " From  LoanRepaymentsschedule where paymentdate is null and  instalmentdate  < '" _
                & GetDateStringForSQL(vrLStDate, False) & "' group by acno) lnr on lnr.acno = a.acno" _
                & " left Outer Join (Select Acno, " & GetIsNullForSQL() & "(Sum(" & GetIsNullForSQL() & "(Amount,0)),0)" _
                & " - " & GetIsNullForSQL() & "(Sum(" & GetIsNullForSQL() & "(AmountRec,0)),0)  as Interest " _
                & " from interestmaster where IntApplyDate <= '" & GetDateStringForSQL(vrLStDate, False) _
                & "' and  intnature = 1 group by acno) im on im.acno = a.acno " _
                & "  Left Outer join (Select Acno, " & GetIsNullForSQL() & "(Sum(" & GetIsNullForSQL() & "(Provision,0)),0) - " _
                & GetIsNullForSQL() & "(sum(" & GetIsNullForSQL() & "(reversAmount,0)),0) as Provision" _
                & " from inpaprovisionmaster where dateofcalculation <= '" & GetDateStringForSQL(vrLStDate, False) _
                & "'  and npanature in (2,3) and status <> 9 group by acno) pr on pr.acno  = a.acno " _
                & " left outer Join (Select Acno, Sum(Amount) as limit, min(SanctionDate)  as SanctionDate, " _
                & " max(renewalDate) as LimitRnDate, Min(EffectiveDate) as DisbDate From LimitAccount where " _
                & GetIsNullForSQL() & "(status ,0) <> 9 Group by acno) lm on lm.acno = a.acno, " _
                & " AccountMaster am  left outer join iNPAParameter np on np.code = npaProjectedcode " _
                & " and  np.npasubcode = am.npasubcode and substring(cast(am.acno as varchar(20)),5,3)" _
                & " between startactype and endactype , Accounttype at " _
                & " where  a.Status <> 9  and at.Basetype in (4,5) and a.acno = am.acno  and a.actype = at.code and " _
                & " at.currencycode = a.currencycode" _
                & " and at.currencycode = a.currencycode  and ((" & GetIsNullForSQL() & "(a.status,0) <> 9)" _
                & " or (" & GetIsNullForSQL() & "(a.status,0)=9 and a.Closingdate >= '" & GetDateStringForSQL(mWorkingDate, False) & "')) and a.branchcode = " _
                & "am.branchcode and am.npaprojectedcode > 1 AND A.ACNO BETWEEN " & dblLStAcno & " And " & dblLEndAcno _
                & " And a.Actype between " & intFromAcType & " And " & intToAcType & ") a"

                ' Loads the bucket table and switches to the projected-summary template.
                TmpSTable = OpenDataTable(mSCounter, TmpSTable, "", True)
                TmpCrpt = 13336
            End If

            ' No main rows means no report: blnData is set False and Nothing is returned before
            ' any template is loaded.
            If TmpTable.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            ' GetReport loads the numbered template into objRptCall.m_Report. On failure Nothing
            ' is returned and blnData keeps the value the caller passed in.
            If objRptCall.GetReport(TmpCrpt, RptFileTypeEnum.Basic, True) = False Then
                Return Nothing
            End If

            ' Header objects are looked up by name in the first page-header section. Any missing
            ' object raises an error that this block swallows, so the remaining header fields
            ' after it stay unset but the report is still produced.
            Try
                ' Bank name shown at the top of every page comes from gStrRepHeader.
                CType(objRptCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects.Item("txtbankname"), TextObject).Text = gStrRepHeader
                ' The reason text is added to the title only when a reason code was chosen and its
                ' description is not blank.
                If mNPAReason <> 0 And Not mNPAReasonDescr.Trim() = "" Then
                    CType(objRptCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects.Item("txtRepTitle"), TextObject).Text = mRepTitle & " For Reason " & mNPAReasonDescr
                Else
                    CType(objRptCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects.Item("txtRepTitle"), TextObject).Text = mRepTitle
                End If
                ' Shows the requesting user and terminal as "User ID : user/terminal".
                CType(objRptCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects.Item("txtuserid"), TextObject).Text = "User ID : " & mUserID & "/" & mTerminalID
                ' Prints the machine's current date, not the working date or report date.
                CType(objRptCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects.Item("text15"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
            Catch ex As Exception
            End Try

            ' The main table is always bound to the template's first table, whatever mode built
            ' it.
            objRptCall.m_Report.Database.Tables(0).SetDataSource(TmpTable)
            ' Subreports are bound by name. A template lacking one of them raises an error that is
            ' ignored, which leaves any later subreports in this block unbound.
            If mProposedOnGoing = True And MChkNewSumm = True Then
                Try
                    objRptCall.m_Report.Subreports.Item("NPA1").Database.Tables(0).SetDataSource(TmpSTable)
                    objRptCall.m_Report.Subreports.Item("NPA2").Database.Tables(0).SetDataSource(TmpCTable)
                    objRptCall.m_Report.Subreports.Item("NPA3").Database.Tables(0).SetDataSource(TmpDTable)
                Catch ex As Exception
                End Try
            ElseIf mProposedOnGoing = False And MChkNewSumm = True Then
                ' The projected summary template has only NPA1 to fill, with the bucket totals.
                Try
                    objRptCall.m_Report.Subreports.Item("NPA1").Database.Tables(0).SetDataSource(TmpSTable)
                Catch ex As Exception
                End Try
            ElseIf mProposedOnGoing = False And MChkNewSumm = False Then
                ' In the projected list, the NPAReason subreport, when the template has it, gets
                ' the code and description of every reason. This lets the comma-separated codes in
                ' Description be read against their text.
                Try
                    If objRptCall.m_Report.Subreports.Count > 0 Then
                        If objRptCall.m_Report.Subreports.Item("NPAReason").IsSubreport Then
                            Dim NPAReasonDt As DataTable = New DataTable
                            NPAReasonDt = OpenDataTable(" select Code,Description from iNPAReason ", "", True)
                            objRptCall.m_Report.Subreports.Item("NPAReason").Database.Tables(0).SetDataSource(NPAReasonDt)
                            NPAReasonDt = Nothing
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If

            ' Reached only after data was found and the template loaded, so blnData True always
            ' comes with a non-null report.
            blnData = True
            ' The loaded report object is returned to the caller, and the local references to it
            ' and its data are dropped.
            GetProposedNPAList = objRptCall.m_Report
            TmpTable = Nothing
            objRptCall = Nothing
        Catch ex As Exception
            ' Any error from query building, data access or report loading is wrapped by
            ' LANVOVEXError with this function's name and g_modName, then rethrown. blnData may
            ' keep the caller's value in that case.
            Throw LANVOVEXError(ex, "GetProposedNPAList", g_modName, True)
        End Try
    End Function

End Class
