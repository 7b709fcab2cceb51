' Builds one SQL query for a register of accounts with a debit balance in an account-number range,
' runs it, and returns a Crystal Reports document bound to the result. The dates are prepared
' first. A read date, moved back to the previous month-end when the grace option is on, decides
' which of two query shapes is built, and a year-end date feeds the year-count slab columns. The
' historical shape rebuilds each balance and its limit totals from the balances and limitaccount
' tables as of the read date, while the current shape reads live balances from accountmaster and
' joins each limit row; each shape has an Oracle and a SQL Server wording. Option flags add or
' blank surety, recovery-interest and blnIsForGB columns and append NPA, overdue, currency and
' account-range filters before the rows are ordered by account. The layout and file type are then
' picked from mSummary and blnIsForGB, and header text and object visibility are set on the loaded
' layout.
Option Strict Off
Option Explicit On

Imports System.Configuration
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Builds the advance overdue register for accounts mStartAcNo..mEndAcNo and returns the bound
    ''' report. If the query finds no rows, it sets blnData False and returns Nothing. Any failure
    ''' is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetAdvanceOverDueRegister(ByRef blnData As Boolean, ByVal mStartAcNo As Long, ByVal mEndAcNo As Long, _
                                              ByVal mDueDate As Date, ByVal blnSurityName As Boolean, ByVal blnSurityAddress As Boolean, _
                                              ByVal blnOverDue As Boolean, ByVal blnNotOverDue As Boolean, ByVal blnWithOutNPA As Boolean, _
                                              ByVal mAsOnDate As Date, ByVal mWorkingdate As Date, ByVal mBranchCode As Integer, _
                                              ByVal mCheckGracePrd As Boolean, Optional ByVal vAsondate As Date = Nothing, _
                                              Optional ByVal mUndebitInt As Short = 0, Optional ByVal mSummary As Short = 0, _
                                              Optional ByVal mBaseType As Short = 0, Optional ByVal mWithRecovery As Boolean = False, _
                                              Optional ByVal mCurrency As String = "", Optional ByVal blnIsForGB As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Holds the query result that becomes the report's data source; the column aliases built
        ' below are the names the layout's fields bind to.
        Dim mTable As DataTable
        ' Query text, grown by concatenation in both branches; each fragment relies on the one
        ' before it ending with a comma, a join or a condition so that the pieces line up.
        Dim tmpSQL As String

        ' Layout number handed to clsCallReport.GetReport, chosen only after the query returns
        ' rows, from mSummary and blnIsForGB.
        Dim mRegister As Integer
        Dim mReport As clsCallReport
        Dim curMonth As Short
        ' End date for the NewGroupSlab and NewDiffyear year counts, derived from mAsOnDate below.
        Dim mDate As Date

        Dim mCurrentLang As String
        Dim mcultreInfo As System.Globalization.CultureInfo

        Try
            ' The UI culture name captured here is later passed to GetSubQueryForLang, which
            ' builds the industry and sector description subqueries joined when blnIsForGB is set.
            mCurrentLang = ""
            mcultreInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            mCurrentLang = mcultreInfo.TextInfo.CultureName
            mcultreInfo = Nothing

            Dim mAsOnDateForMC As Date

            ' mAsOnDateForMC is the read date at which balances, limits and interest rates are
            ' taken; it equals mAsOnDate unless the grace option moves it back.
            mAsOnDateForMC = mAsOnDate

            ' With the grace option the read date becomes the last day of the month before
            ' mAsOnDate: 15-Mar-2024 gives 29-Feb-2024, and 10-Jul-2023 gives 30-Jun-2023.
            If mCheckGracePrd = True Then
                ' January is handled on its own because Date.DaysInMonth rejects month 0, so
                ' 15-Jan-2024 gives 31-Dec-2023 of the previous year.
                If mAsOnDate.Month = 1 Then
                    mAsOnDateForMC = DateSerial(mAsOnDate.Year - 1, 12, Date.DaysInMonth(mAsOnDate.Year - 1, 12))
                Else
                    mAsOnDateForMC = DateSerial(mAsOnDate.Year, mAsOnDate.Month - 1, Date.DaysInMonth(mAsOnDate.Year, mAsOnDate.Month - 1))
                End If
            End If



            ' mDate becomes 31 March of the following year for April to December, and stays
            ' mAsOnDate for January to March: 15-Jul-2023 gives 31-Mar-2024, while 20-Feb-2024
            ' stays 20-Feb-2024.
            curMonth = Month(mAsOnDate)
            If curMonth > 3 Then
                ' The date is built from its parts, so the thread culture does not matter.
                mDate = DateSerial(Year(mAsOnDate) + 1, 3, 31)
            Else
                mDate = mAsOnDate
            End If

            ' Chooses the query shape. When the read date differs from the working date, balances
            ' are rebuilt from the balances table as of that date; when they match, the live
            ' balances in accountmaster and each limit row are read directly. Without the grace
            ' option this reduces to comparing mAsOnDate with mWorkingdate.
            If mAsOnDateForMC <> mWorkingdate Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                    ' Outer select over the derived table tab. GroupSlab buckets the months from
                    ' RenewalDate to vAsondate: more than 60 gives 6, 37 to 60 gives 3, 25 to 36
                    ' gives 2, 13 to 24 gives 1, and anything else gives 0. A renewal 30 months
                    ' back therefore gets 2, and a missing RenewalDate falls to 0 through NVL.
                    tmpSQL = "select " + _
                             " case " + _
                             " when NVL(MONTHS_BETWEEN(TO_DATE('" & GetDateStringForSQL(vAsondate, False) & "'),TO_DATE(RenewalDate)),0)  >  60 then 6" + _
                             " when   NVL(MONTHS_BETWEEN(TO_DATE('" & GetDateStringForSQL(vAsondate, False) & "'),TO_DATE(RenewalDate)),0) between 37 and 60 then  3" + _
                             " when   NVL(MONTHS_BETWEEN(TO_DATE('" & GetDateStringForSQL(vAsondate, False) & "'),TO_DATE(RenewalDate)),0) between 25 and 36 then  2" + _
                             " when   NVL(MONTHS_BETWEEN(TO_DATE('" & GetDateStringForSQL(vAsondate, False) & "'),TO_DATE(RenewalDate)),0) between 13 and 24 then  1" + _
                             " else 0 end as GroupSlab, " + _
                              " Case when TO_CHAR(TO_DATE(RenewalDate),'MM') < 4 then " + _
                              "  case when NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) - 1  > 5 then 6   " + _
                               " When NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) - 1 between 3 and 5 then 3 " + _
                               " When NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) - 1 between 2 and 3 then 2  " + _
                               " When NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) - 1 between 1 and 2 then 1  else 0 end  " + _
                               " else " + _
                               " case when NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) > 5 then 6   " + _
                               " When NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) between 3 and 5 then 3  " + _
                               " When NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) between 2 and 3 then 2   " + _
                               " When NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) between 1 and 2 then 1  else 0 end  " + _
                               " end as NewGroupSlab,  " + _
                               " NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(vAsondate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) as Diffyear," + _
                               " case when TO_CHAR(TO_DATE(RenewalDate),'MM') < 4 then  " + _
                               " NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) else " + _
                               " NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) - 1 " + _
                               " end as NewDiffyear, " + _
                               " tab.* from (select at.Code,at.AlphaCode,at.AccountName,am.InsuranceChg,am.UnrecoverCharg,am.InterestInd7 , am.PenalInterestInd7," + _
                    "a.acno,c.name,c.MemberNo as MemberNo, c.resaddress1,c.resaddress2,c.resaddress3,c.rescity, " + _
                    " c.respin,c.resphone1,c.resphone2,"

                Else

                    ' SQL Server form of the same columns, where DATEDIFF(month) counts month
                    ' boundaries crossed. NewGroupSlab counts calendar years from RenewalDate to
                    ' mDate, one fewer when the renewal falls in January to March, then maps more
                    ' than 5 to 6, 3 to 5 to 3, 2 to 2 and 1 to 1. With mDate 31-Mar-2024, a
                    ' renewal in Feb-2021 gives 3 minus 1, slab 2, and one in Jun-2021 gives slab
                    ' 3.
                    tmpSQL = "select " + _
                            " case " + _
                            " when isnull(DATEDIFF(month,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(vAsondate, False) & "' as datetime)),0)  >  60 then 6" + _
                            " when   isnull(DATEDIFF(month,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(vAsondate, False) & "' as datetime)),0) between 37 and 60 then  3" + _
                            " when   isnull(DATEDIFF(month,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(vAsondate, False) & "' as datetime)),0) between 25 and 36 then  2" + _
                            " when   isnull(DATEDIFF(month,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(vAsondate, False) & "' as datetime)),0) between 13 and 24 then  1" + _
                            " else 0 end as GroupSlab, " + _
                             " Case when month(RenewalDate) < 4 then " + _
                             "  case when isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) - 1  > 5 then 6   " + _
                              " When isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) - 1 between 3 and 5 then 3 " + _
                              " When isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) - 1 between 2 and 3 then 2  " + _
                              " When isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) - 1 between 1 and 2 then 1  else 0 end  " + _
                              " else " + _
                              " case when isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) > 5 then 6   " + _
                              " When isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) between 3 and 5 then 3  " + _
                              " When isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) between 2 and 3 then 2   " + _
                              " When isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) between 1 and 2 then 1  else 0 end  " + _
                              " end as NewGroupSlab,  "

                    ' With blnIsForGB the column still named Diffyear holds the days between
                    ' RenewalDate and vAsondate rather than calendar years; the Oracle form always
                    ' gives years.
                    If blnIsForGB Then
                        tmpSQL += " isnull(DATEDIFF(day,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(vAsondate, False) & "' as datetime)),0) as Diffyear, "
                    Else
                        tmpSQL += " isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(vAsondate, False) & "' as datetime)),0) as Diffyear, "
                    End If
                    ' NewDiffyear is the plain year count from RenewalDate to mDate for renewals
                    ' dated January to March, and one less for later months, so mDate 31-Mar-2024
                    ' with a renewal in Jun-2021 gives 2.
                    tmpSQL += " case when month(RenewalDate) < 4 then " + _
                               " isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) else " + _
                              " isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) - 1 " + _
                               " end as NewDiffyear, " + _
                               " * from (select at.Code,at.AlphaCode,at.AccountName,am.InsuranceChg,am.UnrecoverCharg,am.InterestInd7 , am.PenalInterestInd7," + _
                    "a.acno,c.name,c.MemberNo as MemberNo, c.resaddress1,c.resaddress2,c.resaddress3,c.rescity, " + _
                    " c.respin,c.resphone1,c.resphone2,"

                End If
                ' When a surety flag is off, the same aliases are filled with empty strings, so
                ' the column list handed to the report is identical either way. The surety join
                ' itself yields one row per active surety, so an account with two sureties appears
                ' twice.
                If blnSurityName = True Then
                    tmpSQL &= " cs.Name as sur_name,cs.MemberNo as Sur_MemNo, "
                Else
                    tmpSQL &= " '' as sur_name,'' as Sur_MemNo, "
                End If

                If blnSurityAddress = True Then
                    tmpSQL &= " cs.ResAddress1 as sur_ResAddress1,cs.ResAddress2 as sur_ResAddress2, " & _
                                " cs.ResAddress3 as sur_ResAddress3,cs.ResCity as sur_ResCity, " & _
                                " cs.respin as sur_respin, " & _
                                " cs.resphone1 as sur_resphone1,cs.resphone2 as sur_resphone2, "
                Else
                    tmpSQL &= " '' as sur_ResAddress1,'' as sur_ResAddress2, " & _
                                " '' as sur_ResAddress3,'' as sur_ResCity, " & _
                                " '' as sur_respin, " & _
                                " '' as sur_resphone1,'' as sur_resphone2, "
                End If


                ' Limit figures per account are taken only from limits not in status 9, with
                ' authorised 0, and sanctioned on or before the read date or with no sanction
                ' date. DrawingPower further keeps only limits whose renewal date is after the
                ' read date or empty. renewaldate and SanctionDate are the earliest dates among
                ' the kept limits. Overdue is that unexpired drawing power less the absolute
                ' rebuilt balance: drawing power 500000 against a balance of -620000 gives
                ' -120000.
                tmpSQL &= " (select " + GetIsNullForSQL() + "(sum(l.amount), 0) from limitaccount l where l.acno=a.acno and " + GetIsNullForSQL() + "(l.status,0)<>9 and l.authorised=0 and (l.SanctionDate is null or l.SanctionDate<='" & GetDateStringForSQL(mAsOnDateForMC, False) & "')) Amount, " + _
                          " (select " + GetIsNullForSQL() + "(sum(l.DrawingPower), 0) from limitaccount l where l.acno=a.acno and " + GetIsNullForSQL() + "(l.status,0)<>9 and l.authorised=0 and (l.SanctionDate is null or l.SanctionDate<='" & GetDateStringForSQL(mAsOnDateForMC, False) & "') and (l.Renewaldate is null or l.Renewaldate>'" & GetDateStringForSQL(mAsOnDateForMC, False) & "') ) DrawingPower," + _
                          " (select min(l.renewaldate) from limitaccount l where l.acno=a.acno and " + GetIsNullForSQL() + "(l.status,0)<>9 and l.authorised=0 and (l.SanctionDate is null or l.SanctionDate<='" & GetDateStringForSQL(mAsOnDateForMC, False) & "')) renewaldate, i.rate1, z.openingbalance as clearbalance, " + _
                          " (select min(l.SanctionDate) from limitaccount l where l.acno=a.acno and " + GetIsNullForSQL() + "(l.status,0)<>9 and l.authorised=0  and (l.SanctionDate is null or l.SanctionDate<='" & GetDateStringForSQL(mAsOnDateForMC, False) & "')) SanctionDate  , a.OpeningDate, am.npadate, " + _
                          " (select " + GetIsNullForSQL() + "(sum(l.DrawingPower), 0) from limitaccount l where l.acno=a.acno and " + GetIsNullForSQL() + "(l.status,0)<>9 and l.authorised=0 and (l.SanctionDate is null or l.SanctionDate<='" & GetDateStringForSQL(mAsOnDateForMC, False) & "') and (l.Renewaldate is null or l.Renewaldate>'" & GetDateStringForSQL(mAsOnDateForMC, False) & "') ) - abs(z.openingbalance) as Overdue "
                ' RecoveryInterest takes the interestmaster row with intnature 1 at the account's
                ' latest IntApplyDate and reports the larger of Amount and AmountRec, so 1200
                ' charged and 1500 recovered shows 1500. The layout's recovery label is toggled to
                ' match after binding.
                If mWithRecovery Then
                    tmpSQL &= " ,(Select case when Amount < AmountRec then AmountRec else Amount end from interestmaster i where intapplydate = (Select Max(IntApplyDate) from InterestMaster i1 where i1.acno = i.acno and intnature = 1) and intnature = 1 and i.Acno = a.acno) as RecoveryInterest "
                End If
                ' The lien amount comes from the lien join and reads 0 when the account has no
                ' lien row outside indicator 9.
                tmpSQL &= ", A.CurrencyCode," + GetIsNullForSQL() + "(le.amount,0) lienamount "

                ' Extra columns for the blnIsForGB layout; they depend on the Branchmaster,
                ' accountcodes and language subquery joins, which are added further down only
                ' under the same flag.
                If blnIsForGB Then
                    tmpSQL &= " ,ac.industry,ac.prioritysector,Industry.descr as industryDescr,Sector.descr as  SectorDescr,c.cellphone,c.cellno1,c.cellno2,a.branchcode,bm.name as Branchname ,"
                    '-------------------------------------- Excess Date-------------------------------

                    tmpSQL &= " (select MAX(trndate) as ODueDate from balances b where acno = a.acno and closingbalance<0 and abs(closingbalance) > (select sum(drawingpower) as DP from limitaccount where acno=b.Acno  and status <> 9 ) ) as DPExcessDate "

                    ' DPExcessDate, added just before this, is the latest trndate on which the
                    ' account's closing balance was negative and larger in size than the summed
                    ' drawing power of its limits outside status 9. DueDate repeats mAsOnDate on
                    ' every row as a date column.
                    tmpSQL &= " ,cast('" & GetDateStringForSQL(mAsOnDate, False) & "' as Date) as DueDate "

                End If

                ' Oracle FROM clause. The derived table z gives each account's balance as of the
                ' read date, trying in turn: the closing balance dated exactly that day at the
                ' branch, the opening balance of the first later balance row, the account's own
                ' opening balance, and finally 0. With no row on 31-Dec-2023 but a row on
                ' 03-Jan-2024 opening at -45000, the result is -45000. Oracle takes that first
                ' later row through an ordered inline view filtered by ROWNUM.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    tmpSQL = tmpSQL & " from Accounts a ,customer c , " + _
                 " (select ac.acno," + GetIsNullForSQL() + "((select b.closingbalance " + _
                  " from balances b where b.acno = ac.acno and b.trndate ='" & _
                            GetDateStringForSQL(mAsOnDateForMC, False) & "' and b.branchcode = " & mBranchCode & "),  " + _
                             GetIsNullForSQL() + "(Select * From (select b.openingbalance from balances b  " + _
            "	where b.acno = ac.acno and b.trndate > '" & GetDateStringForSQL(mAsOnDateForMC, False) & _
                  "' 	and b.branchcode = " & mBranchCode & " order by b.trndate) a where RowNum <= 1)," + GetIsNullForSQL() + "((select Openingbalance from Accounts x where x.acno = ac.acno and x.branchcode = " & mBranchCode & "),0))) openingbalance from accounts ac ) z," +
                 "accounttype at  ,accountmaster am " + _
                  " left outer join SuretyAccount sa on sa.Acno = am.Acno and nvl(sa.status,0)<>9 left outer join SuretyMaster s on s.auto = sa.SuretyCode  " + _
                  " left outer join lien le on am.acno = le.acno and nvl(le.indicator,0) <> 9  " + _
                  " left outer join customer cs on cs.code = s.CustNo  " + _
                  " left outer join IntRateMaster i on am.acno = i.acno  And i.ratetype = 2  and '" & GetDateStringForSQL(mAsOnDateForMC, False) & "' between i.startingdate and i.endingdate "
                Else
                    ' The SQL Server form reads z, the limit subqueries and the rate join at
                    ' mAsOnDateForMC.
                    tmpSQL = tmpSQL & " from Accounts a ,customer c , " + _
                " (select ac.acno," + GetIsNullForSQL() + "((select b.closingbalance " + _
                 " from balances b where b.acno = ac.acno and b.trndate ='" & _
                           GetDateStringForSQL(mAsOnDateForMC, False) & "' and b.branchcode = " & mBranchCode & "),  " + _
                            GetIsNullForSQL() + "((select top 1 b.openingbalance from balances b  " + _
          "	where b.acno = ac.acno and b.trndate > '" & GetDateStringForSQL(mAsOnDateForMC, False) & _
                 "' 	and b.branchcode = " & mBranchCode & " order by b.trndate)," + GetIsNullForSQL() + "((select Openingbalance from Accounts x where x.acno = ac.acno and x.branchcode = " & mBranchCode & "),0))) openingbalance from accounts ac ) z," +
                 "accounttype at  ,accountmaster am " + _
                  " left outer join SuretyAccount sa on sa.Acno = am.Acno and isnull(sa.status,0)<>9 left outer join SuretyMaster s on s.auto = sa.SuretyCode " + _
                  " left outer join lien le on am.acno = le.acno and isnull(le.indicator,0) <> 9  " + _
                  " left outer join customer cs on cs.code = s.CustNo  " + _
                  " left outer join IntRateMaster i on am.acno = i.acno  And i.ratetype = 2  and '" & GetDateStringForSQL(mAsOnDateForMC, False) & "' between i.startingdate and i.endingdate "
                End If
                ' Because these are inner joins, an account lacking a Branchmaster or accountcodes
                ' match drops out when blnIsForGB is set. The industry and sector descriptions
                ' stay optional through left joins.
                If blnIsForGB Then
                    tmpSQL &= " inner join Branchmaster bm on am.branchcode = bm.code "
                    tmpSQL &= " inner join accountcodes ac on am.acno = ac.acno "
                    tmpSQL &= " LEFT OUTER JOIN " & GetSubQueryForLang("industry", mCurrentLang) & "  ON ac.industry = industry.code "
                    tmpSQL &= " LEFT OUTER JOIN " & GetSubQueryForLang("Sector", mCurrentLang) & "  ON ac.prioritysector = sector.code "
                End If
                ' Inner filter: keeps accounts that are open, or closed on or after mAsOnDate,
                ' that were opened by mAsOnDate and that carry a debit balance in z. These tests
                ' use mAsOnDate itself, while balances and limits use the read date.
                tmpSQL = tmpSQL + " where z.acno = a.acno and  am.Acno = a.acno and a.customernumber = c.code and a.Actype = at.Code " + _
                       " and (" & GetIsNullForSQL() & "(a.Status,0)<>9  or (" & GetIsNullForSQL() & "(a.Status,0) = 9 and a.closingdate>='" & _
                             GetDateStringForSQL(mAsOnDate, False) & "'))  and z.openingbalance < 0 and a.openingdate <='" & _
                             GetDateStringForSQL(mAsOnDate, False) & "'"
                ' mBaseType 0 leaves every base type in; any other value restricts the rows to
                ' that one.
                If mBaseType <> 0 Then
                    tmpSQL = tmpSQL + " and a.BaseType = " & CStr(mBaseType)
                End If
                ' The currency filter is skipped for ALL or a blank value. String.Concat turns
                ' Nothing into an empty string so Trim cannot fail, and embedded quotes are
                ' doubled before the code is placed inside the literal.
                If mCurrency <> "ALL" And String.Concat(mCurrency, "").Trim() <> "" Then
                    tmpSQL = tmpSQL + " and A.CurrencyCode='" + mCurrency.Replace("'", "''") + "'"
                End If

                ' Closes tab so that the account range and the later filters can refer to its
                ' computed columns, such as Overdue and renewaldate, by alias.
                tmpSQL = tmpSQL & " ) tab "
                ' The range is inclusive at both ends: 100 to 200 keeps accounts 100 and 200.
                tmpSQL = tmpSQL & " where acno between " & mStartAcNo & "  and " & mEndAcNo

                ' Accounts carrying an NPA date are dropped only when blnWithOutNPA is set.
                If blnWithOutNPA = True Then
                    tmpSQL = tmpSQL & " and npadate is null"
                End If

                ' Setting both flags, or neither, adds no status filter. Overdue alone keeps
                ' renewal dates on or before the read date. Not-overdue alone keeps rows whose
                ' Overdue is zero or more, so drawing power 500000 against a balance of -480000
                ' passes with 20000.
                If blnOverDue = True And blnNotOverDue = True Then

                Else
                    If blnOverDue = True Then
                        tmpSQL = tmpSQL + " And Renewaldate <= '" & GetDateStringForSQL(mAsOnDateForMC, False) & "' "
                    End If

                    If blnNotOverDue = True Then
                        tmpSQL = tmpSQL + " And OverDue >= 0"
                    End If
                End If
                ' When the BankShortName setting, upper-cased, matches the name in the code, only
                ' renewals on or after the read date remain; together with the overdue-only
                ' filter, that leaves renewal dates equal to the read date.
                If String.Concat(ConfigurationManager.AppSettings("BankShortName"), "").ToUpper = "PELMETEC" Then
                    tmpSQL = tmpSQL + " And Renewaldate >= '" & GetDateStringForSQL(mAsOnDateForMC, False) & "' "
                End If
            Else

                ' Current-date branch: the same slab columns are computed inside the derived table
                ' this time, and the outer select passes every column through.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                    tmpSQL = "select * from (select " + _
                             "       case when NVL(MONTHS_BETWEEN(TO_DATE('" & GetDateStringForSQL(vAsondate, False) & "'),TO_DATE(RenewalDate)),0) >  60 then 6" + _
                             " when   NVL(MONTHS_BETWEEN(TO_DATE('" & GetDateStringForSQL(vAsondate, False) & "'),TO_DATE(RenewalDate)),0) between 37 and 60 then  3" + _
                             " when   NVL(MONTHS_BETWEEN(TO_DATE('" & GetDateStringForSQL(vAsondate, False) & "'),TO_DATE(RenewalDate)),0) between 25 and 36 then  2" + _
                             " when   NVL(MONTHS_BETWEEN(TO_DATE('" & GetDateStringForSQL(vAsondate, False) & "'),TO_DATE(RenewalDate)),0) between 13 and 24 then  1" + _
                             " else 0 end as GroupSlab, " + _
                             " Case when TO_CHAR(TO_DATE(RenewalDate),'MM') < 4 then " + _
                             "  case when NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) - 1  > 5 then 6   " + _
                              " When NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) - 1 between 3 and 5 then 3 " + _
                              " When NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) - 1 between 2 and 3 then 2  " + _
                              " When NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) - 1 between 1 and 2 then 1  else 0 end  " + _
                              " else " + _
                              " case when NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) > 5 then 6   " + _
                              " When NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) between 3 and 5 then 3  " + _
                              " When NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) between 2 and 3 then 2   " + _
                              " When NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) between 1 and 2 then 1  else 0 end  " + _
                              " end as NewGroupSlab,  " + _
                              " case when TO_CHAR(TO_DATE(RenewalDate),'MM') < 4 then  " + _
                               " NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) else " + _
                               " NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(mDate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0) - 1 end as NewDiffyear, " + _
                           " NVL(TO_CHAR(TO_DATE('" & GetDateStringForSQL(vAsondate, False) & "'),'YYYY')- TO_CHAR(TO_DATE(RenewalDate),'YYYY'),0)  Diffyear,at.Code,at.AlphaCode,at.AccountName," + _
                           " am.InsuranceChg,am.UnrecoverCharg,am.InterestInd7 , am.PenalInterestInd7,a.acno,c.name,c.MemberNo as MemberNo," + _
                           "c.resaddress1,c.resaddress2,c.resaddress3,c.rescity, " + _
                           " c.respin,c.resphone1,c.resphone2,"
                Else

                    tmpSQL = "select * from (select " + _
                             " case " + _
                             " when isnull(DATEDIFF(month,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(vAsondate, False) & "' as datetime)),0)  >  60 then 6" + _
                             " when   isnull(DATEDIFF(month,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(vAsondate, False) & "' as datetime)),0) between 37 and 60 then  3" + _
                             " when   isnull(DATEDIFF(month,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(vAsondate, False) & "' as datetime)),0) between 25 and 36 then  2" + _
                             " when   isnull(DATEDIFF(month,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(vAsondate, False) & "' as datetime)),0) between 13 and 24 then  1" + _
                             " else 0 end as GroupSlab, " + _
                              " Case when month(RenewalDate) < 4 then " + _
                              "  case when isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) - 1  > 5 then 6   " + _
                               " When isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) - 1 between 3 and 5 then 3 " + _
                               " When isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) - 1 between 2 and 3 then 2  " + _
                               " When isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) - 1 between 1 and 2 then 1  else 0 end  " + _
                               " else " + _
                               " case when isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) > 5 then 6   " + _
                               " When isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) between 3 and 5 then 3  " + _
                               " When isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) between 2 and 3 then 2   " + _
                               " When isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) between 1 and 2 then 1  else 0 end  " + _
                               " end as NewGroupSlab,  " + _
                               " case when month(RenewalDate) < 4 then  " + _
                               " isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) else " + _
                               " isnull(DATEDIFF(year,cast(RenewalDate as datetime),cast('" & GetDateStringForSQL(mDate, False) & "' as datetime)),0) - 1 end as NewDiffyear, "
                    ' Without isnull here, Diffyear is null when RenewalDate is null; with
                    ' blnIsForGB it again counts days rather than years.
                    If Not blnIsForGB Then
                        tmpSQL = tmpSQL & " DATEDIFF(year,cast(RenewalDate as datetime),'" & GetDateStringForSQL(vAsondate, False) & "') Diffyear,at.Code,at.AlphaCode,at.AccountName," & _
                                 " am.InsuranceChg,am.UnrecoverCharg,am.InterestInd7 , am.PenalInterestInd7,a.acno,c.name,c.MemberNo as MemberNo," & _
                                 "c.resaddress1,c.resaddress2,c.resaddress3,c.rescity, "
                    Else
                        tmpSQL = tmpSQL & " DATEDIFF(day,cast(RenewalDate as datetime),'" & GetDateStringForSQL(vAsondate, False) & "') Diffyear,at.Code,at.AlphaCode,at.AccountName," & _
                                " am.InsuranceChg,am.UnrecoverCharg,am.InterestInd7 , am.PenalInterestInd7,a.acno,c.name,c.MemberNo as MemberNo," & _
                                "c.resaddress1,c.resaddress2,c.resaddress3,c.rescity, "
                    End If

                    tmpSQL = tmpSQL + " c.respin,c.resphone1,c.resphone2,"
                End If


                ' Same surety columns and empty-string alternatives as the historical branch,
                ' keeping the column set the report binds to unchanged.
                If blnSurityName = True Then
                    tmpSQL &= " cs.Name as sur_name,cs.MemberNo as Sur_MemNo, "
                Else
                    tmpSQL &= " '' as sur_name,'' as Sur_MemNo, "
                End If

                If blnSurityAddress = True Then
                    tmpSQL &= " cs.ResAddress1 as sur_ResAddress1,cs.ResAddress2 as sur_ResAddress2, " & _
                                " cs.ResAddress3 as sur_ResAddress3,cs.ResCity as sur_ResCity, " & _
                                " cs.respin as sur_respin, " & _
                                " cs.resphone1 as sur_resphone1,cs.resphone2 as sur_resphone2, "
                Else
                    tmpSQL &= " '' as sur_ResAddress1,'' as sur_ResAddress2, " & _
                                " '' as sur_ResAddress3,'' as sur_ResCity, " & _
                                " '' as sur_respin, " & _
                                " '' as sur_resphone1,'' as sur_resphone2, "
                End If
                ' Limit values come from a single joined LimitAccount row rather than sums, and
                ' clearbalance is the live balance in accountmaster. An account with two
                ' qualifying limits therefore yields two rows, and one with none keeps null limit
                ' columns.
                tmpSQL &= " l.Amount,l.DrawingPower,l.RenewalDate,i.rate1, am.clearbalance, " + _
              " l.SanctionDate, a.OpeningDate, am.npadate, "

                ' Here overdue is the whole balance once the limit's renewal date is on or before
                ' the working date. Otherwise it is the positive excess of the balance over
                ' drawing power, and it is 0 when RenewalDate is null. With drawing power 300000
                ' and a balance of -350000, it is -350000 for an expired limit and 50000 for a
                ' live one.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    tmpSQL &= " case " + _
                                  "    when  L.RenewalDate - to_date('" & GetDateStringForSQL(mWorkingdate, False) & "')  <= 0 then " + _
                                  "         am.clearbalance" + _
                                  "     when  L.RenewalDate - to_date('" & GetDateStringForSQL(mWorkingdate, False) & "')  > 0 then " + _
                                  "         case " + _
                                  "             when (l.DrawingPower - abs(am.clearbalance)) < 0 then " + _
                                  "                 -(l.DrawingPower - abs(am.clearbalance)) " + _
                                  "         else " + _
                                  "             0 " + _
                                  "        End " + _
                                  " else " + _
                                  "     0 " + _
                                  " end as overdue "
                Else
                    ' DATEDIFF(DAY, working date, RenewalDate) is zero or negative when the
                    ' renewal falls on or before the working date, matching the Oracle date
                    ' subtraction above.
                    tmpSQL &= " case " + _
                                  "    when  DATEDIFF(DAY,'" & GetDateStringForSQL(mWorkingdate, False) & "',L.RenewalDate)  <= 0 then " + _
                                  "         am.clearbalance" + _
                                  "     when  DATEDIFF(DAY,'" & GetDateStringForSQL(mWorkingdate, False) & "',L.RenewalDate)  > 0 then " + _
                                  "         case " + _
                                  "             when (l.DrawingPower - abs(am.clearbalance)) < 0 then " + _
                                  "                 -(l.DrawingPower - abs(am.clearbalance)) " + _
                                  "         else " + _
                                  "             0 " + _
                                  "        End " + _
                                  " else " + _
                                  "     0 " + _
                                  " end as overdue "
                End If

                If mWithRecovery Then
                    tmpSQL &= " ,(Select case when Amount < AmountRec then AmountRec else Amount end from interestmaster i where intapplydate = (Select Max(IntApplyDate) from InterestMaster i1 where i1.acno = i.acno and intnature = 1) and intnature = 1 and i.Acno = a.acno) as RecoveryInterest "
                End If

                tmpSQL = tmpSQL + " , A.CurrencyCode," + GetIsNullForSQL() + "(le.amount,0) lienamount "

                ' DPExcessDate and DueDate keep the names used in the historical branch, but here
                ' DPExcessDate comes from the dpex derived table joined below.
                If blnIsForGB Then
                    tmpSQL &= " , ac.industry,ac.prioritysector,Industry.descr as industryDescr,Sector.descr as SectorDescr,c.cellphone,c.cellno1,c.cellno2,a.branchcode,bm.name as Branchname, "
                    tmpSQL &= " dpex.excessdate  as DPExcessDate "
                    tmpSQL &= " , cast('" & GetDateStringForSQL(mAsOnDate, False) & "' as Date) as DueDate "
                End If

                ' The left join keeps accounts with no limit; only limits outside status 9 with a
                ' nonzero amount are joined.
                tmpSQL = tmpSQL + " from Accounts a left outer join LimitAccount l on a.acno = l.acno and l.status <> 9 and l.Amount <> 0 "
                If blnIsForGB Then
                    ' dpex gives the latest trndate in balances for accounts whose live
                    ' accountmaster balance is a debit larger in size than drawing power net of
                    ' liens. For example, 400000 drawing power with a 50000 lien gives 350000, and
                    ' a balance of -380000 qualifies. Other accounts get a null DPExcessDate.
                    tmpSQL += " left outer join (select b.acno,max(trndate) excessdate from balances b   inner join (select (isnull(sum(l.drawingpower),0) - sum(isnull(le.amount,0))) as DP,l.acno from limitaccount  l left outer join lien le on l.acno = le.acno and isnull(le.indicator,0) <> 9 where l.status <> 9 group by l.acno) Dpexcess " & _
                              "  on b.acno = dpexcess.acno inner join accountmaster am on b.acno = am.acno and am.ClearBalance<0 and abs(ClearBalance) > isnull(Dpexcess.dp,0) group by b.acno) dpex on a.acno = dpex.acno "
                End If
                ' These inner joins drop accounts missing an account type, an accountmaster row or
                ' a customer.
                tmpSQL += " inner join Accounttype at on a.actype = at.code " & _
                          " inner join accountmaster am on am.Acno = a.acno " & _
                          " inner join customer c on a.customernumber = c.code "
                If blnIsForGB Then
                    tmpSQL += " inner join Branchmaster bm on a.branchcode = bm.code "
                    tmpSQL += " inner join accountcodes ac on a.acno = ac.acno "
                End If


                ' The rate row must be of type 2 and cover the read date. The surety and lien
                ' joins can repeat an account once per matching row.
                tmpSQL = tmpSQL + " left outer join IntRateMaster i on a.acno = i.acno And i.ratetype = 2  and '" & GetDateStringForSQL(mAsOnDateForMC, False) & "' between i.startingdate and i.endingdate " + _
                          " left outer join SuretyAccount sa on sa.Acno = a.Acno and " & GetIsNullForSQL() & "(sa.status,0)<>9 " & _
                          " left outer join SuretyMaster s on s.auto = sa.SuretyCode " & _
                          " left outer join lien le on a.acno = le.acno and " & GetIsNullForSQL() & "(le.indicator,0) <> 9 " & _
                          " left outer join customer cs on cs.code = s.CustNo "

                If blnIsForGB Then
                    tmpSQL &= " LEFT OUTER JOIN " & GetSubQueryForLang("industry", mCurrentLang) & "  ON ac.industry = industry.code "
                    tmpSQL &= " LEFT OUTER JOIN " & GetSubQueryForLang("Sector", mCurrentLang) & "  ON ac.prioritysector = sector.code "
                End If


                ' Unlike the historical branch, closed accounts are excluded outright, only base
                ' type 4 is read, mBaseType is not consulted, and a debit live balance is
                ' required.
                tmpSQL = tmpSQL & " where " & GetIsNullForSQL() & "(a.Status,0)<>9  and am.ClearBalance < 0 and a.Basetype = 4 "


                ' With blnIsForGB the overdue split compares the balance with the sanctioned
                ' amount less lien rather than drawing power. An amount of 500000 with a 100000
                ' lien puts a -450000 balance in the overdue set and a -350000 balance in the
                ' not-overdue set.
                If blnIsForGB Then

                    If blnOverDue = True Then
                        tmpSQL &= " and abs(am.ClearBalance) > (isnull(l.amount,0) -isnull(le.amount,0)) "
                    End If

                    If blnNotOverDue = True Then
                        tmpSQL &= " and abs(am.ClearBalance) < (isnull(l.amount,0) -isnull(le.amount,0)) "
                    End If

                End If

                If mCurrency <> "ALL" And String.Concat(mCurrency, "").Trim() <> "" Then
                    tmpSQL = tmpSQL + " and A.CurrencyCode='" + mCurrency.Replace("'", "''") + "'"
                End If
                ' Closes tab and applies the inclusive account range on its acno alias.
                tmpSQL = tmpSQL & " ) tab  where acno between " & mStartAcNo & "  and " & mEndAcNo & " "

                If blnWithOutNPA = True Then
                    tmpSQL = tmpSQL & " and npadate is null"
                End If

                If blnOverDue = True And blnNotOverDue = True Then

                Else
                    ' Overdue-only uses a strict comparison here, so a renewal dated exactly on
                    ' the read date is left out, whereas the historical branch keeps it.
                    ' blnIsForGB runs rely on the balance tests above instead.
                    If Not blnIsForGB Then
                        If blnOverDue = True Then
                            tmpSQL = tmpSQL & " And Renewaldate < '" & GetDateStringForSQL(mAsOnDateForMC, False) & "' "
                        End If
                    End If

                    If blnNotOverDue = True Then
                        ' Expired limits give a negative overdue and an excess over drawing power a
                        ' positive one, so this keeps only rows within an unexpired limit.
                        tmpSQL = tmpSQL + " And OverDue = 0"
                    End If
                End If
            End If
            ' The inner test repeats the branch choice, so only the historical query receives this
            ' condition here; the current-date query is never filtered on the setting.
            If String.Concat(ConfigurationManager.AppSettings("BankShortName"), "").ToUpper = "PELMETEC" Then
                If mAsOnDateForMC <> mWorkingdate Then
                    tmpSQL = tmpSQL + " And Renewaldate >= '" & GetDateStringForSQL(mAsOnDateForMC, False) & "' "

                End If
            End If

            ' Rows of one account, repeated by multiple limits, sureties or liens, come out next
            ' to each other.
            tmpSQL = tmpSQL & " order by acno "



            mTable = New DataTable
            ' The table returned by OpenDataTable replaces the empty one created just before.
            mTable = OpenDataTable(tmpSQL, "", True)

            ' An empty result ends the call before any layout is loaded, so callers must check
            ' blnData or the Nothing return.
            If mTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' mSummary 1 picks the summary register whatever blnIsForGB says. Otherwise blnIsForGB
            ' picks its own register, and every other run gets the default one.
            mReport = New clsCallReport
            If mSummary = 1 Then
                mRegister = 10189
            Else
                If blnIsForGB Then
                    mRegister = 13485
                Else
                    mRegister = 10141
                End If
            End If
            ' blnIsForGB requests Excel output and every other run requests PDF. If loading the
            ' layout fails, the function exits returning Nothing without assigning blnData, so the
            ' caller's value stands.
            If mReport.GetReport(mRegister, IIf(blnIsForGB, EnumClass.RptFileTypeEnum.Excel, EnumClass.RptFileTypeEnum.PDF), True) = False Then Exit Function
            ' Binding through the first table means the column names produced above are what the
            ' layout's fields resolve to.
            mReport.m_Report.Database.Tables(0).SetDataSource(mTable)

            With mReport.m_Report.ReportDefinition
                ' Formatting is best effort. Each block catches and discards its own exceptions,
                ' and the outer Try discards the rest, so a layout lacking one of these objects
                ' still comes back bound.
                Try
                    Try
                        ' mUndebitInt 1 unhides the InterestInd71 field in the second group
                        ' header. Any other value blanks the txtUnDebitInt caption in the third
                        ' section of the page header instead.
                        If mUndebitInt = 1 Then
                            mReport.m_Report.ReportDefinition.Areas("GroupHeaderArea2").Sections(0).ReportObjects.Item("InterestInd71").ObjectFormat.EnableSuppress = False
                        Else
                            CType(mReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(2).ReportObjects.Item("txtUnDebitInt"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ""
                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        ' The recovery label is shown exactly when the RecoveryInterest column was
                        ' selected.
                        If mWithRecovery Then
                            mReport.m_Report.ReportDefinition.ReportObjects("lblInterestRec").ObjectFormat.EnableSuppress = False
                        Else
                            mReport.m_Report.ReportDefinition.ReportObjects("lblInterestRec").ObjectFormat.EnableSuppress = True
                        End If
                    Catch ex As Exception

                    End Try
                    ' The bank name header comes from gStrRepHeader.
                    CType(.ReportObjects("txtBkName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

                    ' The second date appears only when the grace option moved the read date away
                    ' from the working date, and Not is inserted only when not-overdue alone was
                    ' chosen. For example, 15-Jan-2024 with grace gives a title ending "as On Date
                    ' 15-Jan-2024 for Date 31-Dec-2023", with month names following the current
                    ' culture.
                    If mAsOnDateForMC <> mWorkingdate And mCheckGracePrd = True Then
                        CType(.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Advance " & IIf(blnNotOverDue And Not blnOverDue, "Not", "") & " Over Due Regeister as On Date " & mAsOnDate.ToString("dd-MMM-yyyy") & " for Date " & mAsOnDateForMC.ToString("dd-MMM-yyyy")
                    Else
                        CType(.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Advance " & IIf(blnNotOverDue And Not blnOverDue, "Not", "") & " Over Due Regeister as On Date " & mAsOnDate.ToString("dd-MMM-yyyy")
                    End If

                    ' The currency group header and footer are shown only for all-currency runs,
                    ' where rows of several currencies can appear together.
                    If mCurrency = "ALL" Or String.Concat(mCurrency, "").Trim() = "" Then
                        Try
                            mReport.m_Report.ReportDefinition.Sections("GroupHeaderSection3").SectionFormat.EnableSuppress = False
                            mReport.m_Report.ReportDefinition.Sections("GroupFooterSection3").SectionFormat.EnableSuppress = False
                        Catch ex As Exception

                        End Try
                    End If
                Catch ex As Exception

                End Try
            End With
            ' blnData is set True only on this path.
            blnData = True
            Return mReport.m_Report

        Catch ex As Exception
            ' Exceptions from the formatting blocks never reach here because they are swallowed
            ' above; query, load and binding errors do.
            Throw LANVOVEXError(ex, "GetAdvanceOverDueRegister", g_modName, True)
        End Try
    End Function

End Class
