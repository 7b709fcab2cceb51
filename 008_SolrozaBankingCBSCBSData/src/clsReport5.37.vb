' Builds two banking reports from account tables, writing separate SQL for Oracle and SQL Server
' according to DBType. GetExcessBalanceData copies accounts of base types 2, 3 and 4 into a
' scratch table with a unique name, fills in balance figures there and returns the rows whose
' running balance is below the negative of their drawing power. The scratch table is dropped in
' every case. GetNPARegister turns its filter arguments into SQL fragments, loads accounts that
' carry an NPA code and binds them to a Crystal Reports document. It produces either a detailed
' register with a grouped provision summary subreport, or a condensed classification listing.
Imports System.Configuration
Imports System.Data.OleDb
Imports System.math
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport5
    Inherits clsCommon


    ''' <summary>
    ''' Returns accounts whose balance, after today's unreversed transactions, is more negative than
    ''' their drawing power allows. A pBranchId of zero or less covers all branches.
    ''' </summary>
    Public Function GetExcessBalanceData(ByVal pBranchId As Integer) As DataTable

        Dim SelectQuery As String
        Dim ExcessAmtTblName As String
        Dim BranchCondition As String = ""

        Try
            ' Seeds Rnd so the table-name suffix below differs between runs. With the time stamp,
            ' this keeps concurrent callers from sharing a scratch table.
            Randomize()

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' On Oracle the scratch table is an ordinary table, so any leftover table with the
                ' same name is dropped before it is created.
                ExcessAmtTblName = "ExcessAmt" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                DropTableExist(ExcessAmtTblName, True)
            Else
                ' The leading # makes this a SQL Server local temporary table, visible only to the
                ' connection that creates it.
                ExcessAmtTblName = "#ExcessAmt" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
            End If

            ' The branch number is appended straight into the WHERE clause, so it must be a plain
            ' integer.
            If pBranchId > 0 Then
                BranchCondition = " and AC.BranchCode = " & pBranchId
            End If

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle CREATE TABLE AS SELECT takes column types from the select expressions.
                ' The 9999999999.0000 literals give Balance and ExcessAmount a numeric type wide
                ' enough for the values the later UPDATE writes. Crdr codes 1–3 are summed into
                ' TotCr and 4–6 into TotDr, and rows with status 1 are left out.
                SelectQuery = " Create table " & ExcessAmtTblName & " " & _
                                "as select ac.BranchCode, ac.name, ac.BaseType," & _
                                "ac.AcType,ac.CurrencyCode, ac.AcNo, ac.OpeningBalance ,am.pendingClg, " & _
                                "(Select NVL(Sum(Amount),0) as TotCr from Dailytransactions where Crdr in (1,2,3) and status <> 1 and acno=ac.acno) as TotCr, " & _
                                "(Select NVL(Sum(Amount),0) as TotDr from Dailytransactions where Crdr in (4,5,6) and status <> 1 and acno=ac.acno) as TotDr, " & _
                                "9999999999.0000 Balance, 9999999999.0000 as ExcessAmount, " & _
                                "(Select " & GetIsNullForSQL() & "(sum(DrawingPower),0) as DrawingPower from LimitAccount where NVL(status,0) <> 9 and acno=ac.acno) as DrawingPower " & _
                                "from Accounts Ac, AccountMaster AM where Ac.AcNo = AM.AcNo " & _
                                "and ac.basetype in (2,3,4) " & _
                                BranchCondition & " order by ac.acno"
            Else


                ' The SQL Server version also adds pending ECS file rows (transcode 22 as credit,
                ' 66 as debit) that are neither processed nor authorised. It uses UNION ALL of two
                ' sums, so both sources count. When the BankShortName setting matches one specific
                ' value, pendingClg is fixed at zero instead of being read from AccountMaster.
                SelectQuery = "select ac.BranchCode, ac.name, ac.BaseType," & _
                                "ac.AcType,ac.CurrencyCode, ac.AcNo, ac.OpeningBalance ," & IIf((ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "DORSAFEN", "cast(0 as money) as pendingClg,", "am.pendingClg,") & _
                                "TotCr = (select sum(totcr) from (Select isnull(Sum(Amount),0) as TotCr from Dailytransactions where Crdr in (1,2,3) and status <> 1 and acno=ac.acno " & vbTab & _
                                "union all" & vbTab & _
                                "Select isnull(Sum(EcsTransAmount),0) as TotCr from ecsrbifiledtl e where  e.EcsTranscode= 22 and e.DestAcno=ac.acno and ISNULL(e.status,0)=0 and ISNULL(e.authorised,0)=0) x), " & _
                                "Totdr = (select sum(totdr) from (Select isnull(Sum(Amount),0) as TotDr from Dailytransactions where Crdr in (4,5,6) and status <> 1 and acno=ac.acno " & vbTab & _
                                "union all" & vbTab & _
                                "Select isnull(Sum(EcsTransAmount),0) as Totdr from ecsrbifiledtl e where  e.EcsTranscode= 66 and e.DestAcno=ac.acno and ISNULL(e.status,0)=0 and ISNULL(e.authorised,0)=0) y), " & _
                                "cast(0 as money) Balance, cast(0 as money) as ExcessAmount, " & _
                                "DrawingPower=(Select isnull(sum(DrawingPower),0) as DrawingPower from LimitAccount where IsNull(status,0) <> 9 and acno=ac.acno) " & _
                                " Into " & ExcessAmtTblName & " " & _
                                "from Accounts Ac, AccountMaster AM where Ac.AcNo = AM.AcNo " & _
                                "and ac.basetype in (2,3,4) " & _
                                BranchCondition & " order by ac.acno"
            End If

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(SelectQuery, True, 180)
            Else
                ExecuteQuery(SelectQuery, False, 180)

            End If

            ' Logs the staging SQL before the filtered read. A failed staging query has already
            ' thrown by this point, so the log holds only statements that ran.
            AddToLog("GetExcessBalanceData", SelectQuery)

            ' This first read only checks whether any account had activity today. Accounts with
            ' neither credits nor debits are never reported.
            Dim ExcessTbl As DataTable = OpenDataTable("Select * from " & ExcessAmtTblName & " Where (TotCr <> 0 Or TotDr <> 0)", ExcessAmtTblName, False)

            ' The UPDATE is skipped when no account moved, which saves a full pass over an idle
            ' table.
            If ExcessTbl.Rows.Count > 0 Then

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' ExcessAmount is the shortfall beyond the limit. For example, with
                    ' OpeningBalance -50000, pendingClg 0, TotCr 2000, TotDr 10000 and
                    ' DrawingPower 55000, the running balance is -58000 and ExcessAmount = -55000
                    ' - (-58000) = 3000. Balance keeps only the opening figure less pending
                    ' clearing.
                    ExecuteQuery("Update " & ExcessAmtTblName & " set  Balance = OpeningBalance - pendingClg, ExcessAmount = (DrawingPower * -1) - (OpeningBalance-pendingClg+TotCr-TotDr)", True, 180)
                Else
                    ExecuteQuery("Update " & ExcessAmtTblName & " set  Balance = OpeningBalance - pendingClg, ExcessAmount = (DrawingPower * -1) - (OpeningBalance-pendingClg+TotCr-TotDr)", False, 180)
                End If

            End If

            ' The excess condition is repeated inline rather than read from ExcessAmount, so rows
            ' are filtered the same way whether or not the UPDATE ran. Debit balances are
            ' negative, which is why the limit is compared as DrawingPower * -1.
            ExcessTbl = OpenDataTable("Select * from " & ExcessAmtTblName & " where (TotCr <> 0 Or TotDr <> 0) and (OpeningBalance-pendingClg+TotCr-TotDr) < (DrawingPower * -1) Order By AcNo", ExcessAmtTblName, True)

            Return (ExcessTbl)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetExcessBalanceData", g_modName, True)
        Finally
            ' The table is removed on success and on failure alike. When no name was built, the
            ' drop is skipped.
            If Not ExcessAmtTblName.Trim = "" Then
                DropTableExist(ExcessAmtTblName, True)
            End If
        End Try

    End Function


    ''' <summary>
    ''' Builds the NPA register report. blnData is set to False when the query finds no rows and to
    ''' True on success. When the report definition cannot be loaded, the method returns Nothing and
    ''' leaves blnData unchanged. mDetail chooses between the detailed register (report 10106) and
    ''' the condensed listing (report 10107).
    ''' </summary>
    Public Function GetNPARegister(ByRef blnData As Boolean, ByVal dblLStAcno As Double, ByVal dblLEndAcno As Double, ByVal vrLStDate As Date, ByVal mWorkingDate As Date, ByVal mBranchID As Integer, ByVal mUserID As String, ByVal mTerminalID As Integer, ByVal mStatus As Integer, ByVal mNpaCodeFrom As Integer, ByVal mNpaCodeTo As Integer, Optional ByVal mDetail As Boolean = True, Optional ByVal intFromAcType As Integer = 0, Optional ByVal intToAcType As Integer = 0, Optional ByVal NotIncludeCreditBalance As Integer = 0) As ReportDocument

        Dim mcall As New clsCallReport
        Dim mSQuery As String = ""
        Dim mrsRecord As New DataTable
        Dim mrsRecord1 As New DataTable
        Dim SubReptDt As DataTable = Nothing
        Dim mBrCondition2 As String = ""
        Dim LangidQuery As String = ""
        Dim mBrCondition3 As String = ""
        Dim mBrCondition1 As String = ""
        Dim mLastTrfStr As String = ""

        ' The UI culture name becomes the language id used to look up account status descriptions.
        ' EN-US is the fallback.
        Dim tmpCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        LangidQuery = tmpCulture.TextInfo.CultureName

        ' Net recovery is read from the monthly transaction table for the day before the report
        ' date, not from the date itself.
        Dim BackDayManTrans As String = GetTrnMonthTableName(DateAdd(DateInterval.Day, -1, vrLStDate), True)

        Try
            GetNPARegister = Nothing
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.Oracle


                    ' On Oracle a zero mStatus adds no status filter at all. Status 9 selects only
                    ' those rows. Any other value also keeps rows at status 9 whose closingdate
                    ' falls after the report date, and then requires that exact status.
                    If Not mStatus = 0 Then
                        If mStatus = 9 Then
                            mLastTrfStr = mLastTrfStr & " and a.status = 9 "
                        Else
                            mLastTrfStr = " and ((NVL(a.status,0)<>9 or (a.status = 9 and a.closingdate>'" & GetDateStringForSQL(vrLStDate, False) & "'))"
                            mLastTrfStr = mLastTrfStr & " and a.status = " & mStatus & ")"
                        End If
                    End If


                Case EnumClass.DataBaseTypeEnum.SQLServer

                    ' Unlike the Oracle branch, a zero mStatus here still limits rows to those not
                    ' at status 9, or at status 9 with a closing date after the report date.
                    If Not mStatus = 0 Then
                        If mStatus = 9 Then
                            mLastTrfStr = mLastTrfStr & " and a.status = 9 "
                        Else
                            mLastTrfStr = " and ((isnull(a.status,0)<>9 or (a.status = 9 and a.closingdate>'" & GetDateStringForSQL(vrLStDate, False) & "'))"
                            mLastTrfStr = mLastTrfStr & " and a.status = " & mStatus & ")"
                        End If
                    Else
                        mLastTrfStr = " and ((isnull(a.status,0)<>9 or (a.status = 9 and a.closingdate>'" & GetDateStringForSQL(vrLStDate, False) & "')))"
                    End If

            End Select

            ' The NPA code range applies only when both bounds are non-zero. A single bound on its
            ' own is ignored.
            If Not mNpaCodeFrom = 0 And Not mNpaCodeTo = 0 Then
                mBrCondition2 = mBrCondition2 & " And NPACode between " & mNpaCodeFrom & " and " & mNpaCodeTo
            End If

            ' The account type range likewise needs both bounds above zero.
            If intFromAcType > 0 And intToAcType > 0 Then
                mBrCondition2 = mBrCondition2 & " And A.AcType between " & intFromAcType & " and " & intToAcType & " "
            End If


            ' A value of 1 keeps only accounts whose ClearBalance is negative. Any other value
            ' adds no filter.
            If NotIncludeCreditBalance = 1 Then
                mBrCondition3 = " and a.AcNo Not in (SElect AcNo From accountMaster where ClearBalance >= 0)"
            Else
                mBrCondition3 = " "
            End If


            If mDetail Then

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' One row per NPA account in the range and opened by the report date. Interest
                    ' is the interest applied minus received (intnature 1) in the twelve months up
                    ' to the NPA date. netrecovery is the authorised credits since the NPA date
                    ' less outward returns from the start of the back-day table.
                    mSQuery = " Select NPACode,(   select NVL(l.Name,'') from" & vbTab & "NPASubCodeMst l   where NVL(l.NPAcode,0) = NVL(am.NPACode,0) and NVL(l.NPASubcode,-1) = NVL(am.NPASubcode,-1) and rownum<2) as NPASubcodeDescr " & _
                                " , a.BranchCode,NVL(np.classification,'') as npadescr, a.Acno, at.Alphacode ,a.name, clearbalance as Principle, " & _
                                " NVL((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between add_months(am.npadate,-12) and am.npadate and acno = am.acno),0) " & _
                                " - NVL((Select sum(Amountrec) from interestmaster where intnature =1 and intapplydate between add_months(am.npadate,-12) and am.npadate and acno = am.acno),0)  as Interest " & _
                                ", NVL((Select sum(sd.valuen) from SecurityData sd where sd.acno = a.acno and sd.fieldnumber = 99) ,0) as Security, " & _
                                " am.npadate, interestind7 AS NPAINT , NVL(np.amtprorate ,0) as NPAProvision, " & _
                                " NVL((Select sum(Amount) from LimitAccount la where  la.acno = a.acno),0) as sanctionamount, " & _
                                "(Select min(sanctiondate) from LimitAccount la where  la.acno = a.acno) as sanctiondate , (NVL((Select sum(Amount) from " & BackDayManTrans & " where " & _
                                "status = 0 and authorised = 1 and crdr in (1,2,3) and acno = am.acno and trndate >= am.npadate ),0) - NVL((Select sum(o.Amount) from outwardreturn o where o.acno = am.acno and o.trndate >= " & _
                                "(select min(trndate) from " & BackDayManTrans & ") and status = 0 and authorised = 1),0)) as " & _
                                " netrecovery " & _
                                ",NVL((Select Descr From Accountstatus where code = a.status and UPPER(langid) = '" & LangidQuery.ToUpper.Trim & "'),(Select Descr From Accountstatus where code = a.status and UPPER(langid) = 'EN-US')) as AcStatus " & _
                                " from accounts a left outer join loandetails l on l.acno = a.acno , " & _
                                " Accounttype at , accountmaster am left outer join iNPAParameter np on np.code = npacode and nvl(np.Npasubcode,-1) = " & _
                                " nvl(am.Npasubcode,-1) where (at.code = a.actype And a.acno = am.acno And  NVL(npacode, 0) > 0) and at.currencycode = a.currencycode " & mLastTrfStr & " and a.acno between " & dblLStAcno & " and " & _
                                dblLEndAcno & mBrCondition2 & mBrCondition3 & " And A.OpeningDate <= '" & GetDateStringForSQL(vrLStDate, False) & "'  order by NpaCode, a.acno"
                Else

                    ' The same detail query in SQL Server syntax. It also returns accumulatedint,
                    ' which the Oracle version does not.
                    mSQuery = "Select NPACode ,(  select top 1  isnull(l.Name,'') from" & vbTab & "NPASubCodeMst l   where isnull(l.NPAcode,0) = isnull(am.NPACode,0) and isnull(l.NPASubcode,-1) = isnull(am.NPASubcode,-1)) as NPASubcodeDescr " & _
                                ", a.BranchCode,isnull(np.classification,'') as npadescr, a.Acno, at.Alphacode ,a.name, clearbalance as Principle,isnull(accumulatedint,0) accumulatedint,  " & _
                                "isnull((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between dateadd(year, -1, am.npadate) and am.npadate and acno = am.acno),0) " & _
                                " - isnull((Select sum(Amountrec) from interestmaster where intnature =1 and intapplydate between dateadd(year, -1, am.npadate) and am.npadate and acno = am.acno),0)  as Interest " & _
                                ", isnull((Select sum(sd.valuen) from SecurityData sd where sd.acno = a.acno and sd.fieldnumber = 99) ,0) as Security, " & _
                                " am.npadate, interestind7 AS NPAINT , isnull(np.amtprorate ,0) as NPAProvision, " & _
                                " isnull((Select sum(Amount) from LimitAccount la where  la.acno = a.acno),0) as sanctionamount, " & _
                                "(Select min(sanctiondate) from LimitAccount la where  la.acno = a.acno) as sanctiondate , (" & _
                                "isnull((Select sum(Amount) from " & BackDayManTrans & " where " & _
                                "status = 0 and authorised = 1 and crdr in (1,2,3) and acno = am.acno and trndate >= am.npadate ),0) - isnull((Select sum(o.Amount) from outwardreturn o where o.acno = am.acno and o.trndate >= " & _
                                "(select min(trndate) from " & BackDayManTrans & ") and status = 0 and authorised = 1),0)) as " & _
                                " netrecovery " & _
                                ",isnull((Select Descr From Accountstatus where code = a.status and UPPER(langid) = '" & LangidQuery.ToUpper.Trim & "'),(Select Descr From Accountstatus where code = a.status and UPPER(langid) = 'EN-US')) as AcStatus " & _
                                " from accounts a left outer join loandetails l on l.acno = a.acno , " & _
                                " Accounttype at , accountmaster am left outer join iNPAParameter np on np.code = am.npacode and isnull(np.Npasubcode,-1) = " & _
                                " isnull(am.Npasubcode,-1) where (at.code = a.actype And a.acno = am.acno And  isnull(npacode, 0) > 0) and at.currencycode = a.currencycode " & mLastTrfStr & " and a.acno between " & dblLStAcno & " and " & _
                                dblLEndAcno & mBrCondition2 & mBrCondition3 & " And A.OpeningDate <= '" & GetDateStringForSQL(vrLStDate, False) & "' order by NpaCode, a.acno"

                End If

                AddToLog("GetNPARegister", mSQuery)

                mrsRecord = OpenDataTable(mSQuery, "", True)
                AddToLog("GetNPARegister", mSQuery)

                ' The credit-balance filter is built again against the ab alias so it also applies
                ' inside the wrapped summary query.
                If NotIncludeCreditBalance = 1 Then
                    mBrCondition1 = " and ab.Acno Not in (SElect AcNo From accountMaster where ClearBalance >= 0)"
                Else
                    mBrCondition1 = " "
                End If

                ' The detail query is wrapped and grouped by NPA code, subcode, branch, type and
                ' provision rate. PrinProv is computed per account from net = abs(Principle) -
                ' Interest. For Principle -100000 and Interest 10000, net is 90000. With NPA code
                ' 2 at a 10 rate, the provision is 9000. With a code above 2 and no security, it
                ' is 90000. With security 40000 at a 20 rate, it is 8000 + 50000 = 58000. Credit
                ' balances give 0.
                mSQuery = "Select  NPACode,NPASubcodeDescr, Branchcode, npadescr, Alphacode, Sum(x.Principle) as PrincAmt, " & _
                            "(Sum(abs(Principle)) - Sum(Interest)) as Balance , Sum(Interest) as interest ,sum(Security) as Security, " & _
                            "sum(npaint) as npaint, (NPAProvision) as NPAProvision, sum(sanctionamount) as sanctionamount, Count(*) as NoofAc, " & _
                            " Sum(PrinProv) as NewPrinProv " & _
                            "From (" & _
                            "SELECT  ab.NPACode, ab.NPASubcodeDescr ,ab.BranchCode,ab.npadescr,ab.Acno,ab.Alphacode,ab.name,ab.Principle,ab.Interest,ab.Security,ab.npadate, " & _
                            vbTab & " ab.NPAINT,ab.NPAProvision,ab.sanctionamount,ab.sanctiondate,ab.netrecovery,ab.AcStatus, " & _
                            vbTab & "(case when Principle > 0 then 0 " & _
                            "         when NPAcode=2 then ((abs(Principle) - Interest)* NPAProvision / 100) " & _
                            " " & vbTab & "      when npacode > 2 and security = 0 then (abs(Principle) - Interest) " & _
                            vbTab & "      when security < (abs(Principle) - Interest) then " & _
                            vbTab & vbTab & "(Security * NPAProvision /100) + ((abs(Principle) - Interest) - Security)             Else " & _
                            vbTab & vbTab & "((abs(Principle) - Interest)* NPAProvision / 100) " & _
                            vbTab & "end )as PrinProv " & _
                            " From (" & Microsoft.VisualBasic.Left(mSQuery, Len(mSQuery) - 25) & ") ab where 1=1 " & mBrCondition1 & " ) x group by NPACode,NPASubcodeDescr, Branchcode, npadescr, Alphacode,NPAProvision"

                ' The summary is loaded before the empty check, so it runs even when the detail
                ' query returns nothing.
                mrsRecord1 = OpenDataTable(mSQuery, "", True)
                AddToLog("GetNPARegister-", mSQuery)

                ' With no detail rows, no report is built and the caller sees blnData False.
                If mrsRecord.Rows.Count <= 0 Then
                    blnData = False
                    GetNPARegister = Nothing
                    Exit Function
                End If

                If mcall.GetReport(10106, EnumClass.RptFileTypeEnum.File, True) Then
                    ' Header text objects are filled inside a catch-all, so a report layout
                    ' without one of these objects still renders.
                    Try

                        DirectCast(mcall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                        DirectCast(mcall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtuserid"), TextObject).Text = "User ID : " & mUserID & "/" & mTerminalID
                        DirectCast(mcall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("text15"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                        DirectCast(mcall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = "NPA Report From A/c No " & dblLStAcno & " To " & dblLEndAcno & " AS On " & vrLStDate.ToString("dd/MM/yyyy")

                    Catch ex As Exception
                    End Try

                    ' Loads rows for the security-date subreport: field 96 entries with a value,
                    ' excluding status 9.
                    SubReptDt = OpenDataTable("Select Acno, valued From SecurityData where fieldNumber = 96 and " & GetIsNullForSQL() & "(Status,0) <> 9 and valued is not null ", "", True)

                    mcall.m_Report.Database.Tables(0).SetDataSource(mrsRecord)

                    ' If the layout has no rptSecurityDate subreport, the error is ignored and the
                    ' main report still builds.
                    Try
                        mcall.m_Report.Subreports("rptSecurityDate").Database.Tables(0).SetDataSource(SubReptDt)
                    Catch exSub As Exception
                    End Try

                Else
                    GetNPARegister = Nothing
                    Exit Function
                End If

                mcall.m_Report.Database.Tables(0).SetDataSource(mrsRecord)
                ' The grouped provision rows feed the summary subreport. Unlike the security
                ' subreport, a missing NPAAcSummary.rpt is not caught here, so it fails the whole
                ' call.
                mcall.m_Report.Subreports("NPAAcSummary.rpt").Database.Tables(0).SetDataSource(mrsRecord1)

            Else



                ' The condensed listing covers base types 4 and 5. Accounts with no NPA code are
                ' labelled Standard Assets and joined to parameter code 1. Balances count as zero
                ' when positive, have accumulated interest added and are divided by 100000.
                ' Newclearbalance keeps the sign. The account range, opening date and
                ' credit-balance filters are not used in this branch.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    mSQuery = "Select (case when NVL(npacode,0) = 0 then 1 else NVL(stdassets,0) end) as stdassets, (case when NVL(npacode,0) = 0 then 'Standard Assets' else cast(np.classification as varchar(12)) end) classification," & _
                             " NVL(npacode,0) as npacode, am.acno, abs((case when am.clearbalance > 0 then 0 else am.clearbalance end) + NVL(am.accumulatedint,0)) /100000 as clearbalance , " & _
                             " ((NVL(am.clearbalance,0) + NVL(am.accumulatedint,0)) / 100000) as Newclearbalance  , cast(NVL(np.amtprorate,0) as float) as npaper, " & _
                             "NVL((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between add_months(am.npadate,-12) and am.npadate " & _
                             "and acno = am.acno and NVL(AmountRec,0) <> NVL(Amount,0) )/100000,0) as InterestOld, " & _
                             "                                                  NVL((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between add_months(am.npadate,-12) and am.npadate " & _
                             "and acno = am.acno) - NVL((Select sum(Amountrec) from interestmaster where intnature =1 and intapplydate between add_months(am.npadate,-12) and am.npadate and acno = am.acno),0),0)/100000 as Interest, " & _
                             " NVL((Select sum(sd.valuen) from  SecurityData sd where sd.acno = am.acno and sd.fieldnumber = 99 and NVL(sd.valuen,0) <> 0 ),0) as Security ,( " & _
                             "select  nvl(l.Name,'') from" & vbTab & "NPASubCodeMst l   where(nvl(l.NPAcode, -1) = nvl(am.NPACode, -1)) " & _
                             " and nvl(l.NPASubcode,-1) = nvl(np.NPASubcode,-1))  as NPASubcodeDescr " & _
                             "  from accountmaster am left outer join inpaparameter np on np.code = (case when npacode = 0 or npacode is null then 1 else npacode end) " & _
                             "and nvl(np.Npasubcode,-1) = nvl(am.Npasubcode,-1) , accounts a where basetype in (4,5) " & mLastTrfStr & _
                             " and am.acno = a.acno " & mBrCondition2 & " order by npacode, a.acno "
                Else


                    ' The SQL Server form of the condensed query. InterestOld counts only entries
                    ' whose received amount differs from the applied amount, while Interest nets
                    ' the two.
                    mSQuery = "Select (case when isnull(npacode,0) = 0 then 1 else isnull(stdassets,0) end) as stdassets, (case when isnull(npacode,0) = 0 then 'Standard Assets' else np.classification end) classification," & _
                             " isnull(npacode,0) as npacode, am.acno, abs((case when am.clearbalance > 0 then 0 else am.clearbalance end) + isnull(am.accumulatedint,0)) /100000 as clearbalance , " & _
                             " ((isnull(am.clearbalance,0) + isnull(am.accumulatedint,0)) / 100000) as Newclearbalance  , npaper = cast(isnull(np.amtprorate,0) as float) , " & _
                             "isnull((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between dateadd(year, -1, am.npadate)  " & _
                             " and am.npadate and acno = am.acno and IsNull(AmountRec,0) <> IsNull(Amount,0) )/100000,0) as InterestOld, " & _
                             "                                                  Isnull((Select sum(Amount) from interestmaster where intnature =1 and intapplydate between dateadd(year, -1, am.npadate)  " & _
                             " and am.npadate and acno = am.acno) - Isnull((Select sum(Amountrec) from interestmaster where intnature =1 and intapplydate between dateadd(year, -1, am.npadate) and am.npadate and acno = am.acno),0),0)" & _
                             "/100000 as Interest, " & _
                             " isnull((Select sum(sd.valuen) from  SecurityData sd where sd.acno = am.acno and sd.fieldnumber = 99 and isnull(sd.valuen,0) <> 0 ),0) as Security ,( " & _
                             "select  isnull(l.Name,'') from" & vbTab & "NPASubCodeMst l   where(isnull(l.NPAcode, -1) = isnull(am.NPACode, -1)) " & _
                             " and isnull(l.NPASubcode,-1) = isnull(np.NPASubcode,-1))  as NPASubcodeDescr " & _
                             "  from accountmaster am left outer join inpaparameter np on np.code = (case when npacode = 0 or npacode is null then 1 else npacode end) " & _
                             "and isnull(np.Npasubcode,-1) = isnull(am.Npasubcode,-1) , accounts a where basetype in (4,5) " & mLastTrfStr & _
                             " and am.acno = a.acno " & mBrCondition2 & " order by npacode, a.acno "

                End If

                mrsRecord = OpenDataTable(mSQuery, "", True)

                AddToLog("GetNPARegister", mSQuery)

                ' As in the detailed branch, an empty result returns Nothing with blnData False.
                If mrsRecord.Rows.Count <= 0 Then
                    blnData = False
                    GetNPARegister = Nothing
                    Exit Function
                End If

                If mcall.GetReport(10107, EnumClass.RptFileTypeEnum.File, True) Then
                    Try

                        ' This layout keeps its header objects at the definition level, not in a
                        ' named page header area. Failures are still swallowed.
                        DirectCast(mcall.m_Report.ReportDefinition.ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                        DirectCast(mcall.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "User ID : " & mUserID & "/" & mTerminalID
                        DirectCast(mcall.m_Report.ReportDefinition.ReportObjects("text3"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                        DirectCast(mcall.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "NPA Report From A/c No " & dblLStAcno & " To " & dblLEndAcno & " AS On " & vrLStDate.ToString("dd/MM/yyyy")

                    Catch ex As Exception
                    End Try
                Else
                    GetNPARegister = Nothing
                    Exit Function
                End If

                mcall.m_Report.Database.Tables(0).SetDataSource(mrsRecord)

            End If

            ' blnData becomes True only once the main table has its data source.
            blnData = True
            GetNPARegister = mcall.m_Report

            mrsRecord = Nothing
            mcall = Nothing

        Catch ex As Exception
            ' Every other failure is rethrown wrapped by LANVOVEXError with the method name, so
            ' callers see one exception type.
            Throw LANVOVEXError(ex, "GetNPARegister", g_modName, True)
        End Try

    End Function


End Class
