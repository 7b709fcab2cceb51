' Builds three Crystal loan reports by running SQL against the banking tables, loading the rows
' into a DataTable and binding that table to a report template fetched through clsCallReport. Each
' public function returns Nothing when no rows are found. Otherwise it sets the template's header
' text objects and returns the ReportDocument with blnData set to True. GetLoanCRARLien and
' GetMonthlyDemandCollection first fill a '#' temporary table and then query it, so the creating
' statement has to run before the statement that reads it. All failures are wrapped by
' LANVOVEXError and thrown again.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports Solroza.CBS.Functions
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text

Partial Public Class clsReport4
    Inherits clsCommon
    ''' <summary>
    ''' Lists loan accounts with a negative clear balance in an account-number range, together with
    ''' the same customers' other accounts and their deposits. Every row carries the same sixteen
    ''' columns, and only the column group of its own account type is filled. The caller reads
    ''' blnData to tell "no rows" (False) apart from a returned report (True).
    ''' </summary>
    Public Function GetLoanCRARLien(ByRef blnData As Boolean, _
                          ByVal pBranchcode As Integer, _
                          ByVal mFromAcno As Double, _
                          ByVal mToAcno As Double, _
                          ByVal mWorkingDate As DateTime, _
                          ByVal mUserId As String, _
                          ByVal mTerminalId As Integer, Optional ByVal mNotDispzeroBal As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dsTemp As DataTable
        Dim rsTemp As DataTable
        Dim m_Report As New clsCallReport
        Dim gstrSQL As String
        Dim mTmptblNm As String
        Dim BankNature As BankNatureEnum
        Try
            ' The bank nature is read once and used below to switch SQL fragments on and off.
            BankNature = getBankNature()
            ' The '#' prefix makes a SQL Server temporary table. Adding the terminal id and a
            ' timestamp to the seconds gives separate names to runs from different terminals or at
            ' different times.
            mTmptblNm = "#tmpCRAR" & mTerminalId & Now.ToString("ddMMyyhhmmss")

            ' SELECT ... INTO creates the temporary table from the loan rows. The constant columns
            ' fix its schema so that the later UNION ALL branches, which fill different columns,
            ' line up with it.
            gstrSQL = "select a.branchcode,a.customernumber,a.acno,a.name,am.clearbalance,am.interestind7," & _
                    "am.penalinterestind7,am.npainterest," & _
                    "9999999999999 as sbacno,0.00 as sbbalance,9999999999999 as caacno," & _
                    "0 as  cabalance,9999999999999  as pigmyacno, 0 as PigmyBalance ,9999999999999 as DepAcno,0 as DepBalance " & _
                    " into " & mTmptblNm & " from accountmaster am ,accounts a where " & _
                    "a.acno = am.acno and a.status <> 9 and a.basetype in(4,5)  "

            ' Passing 0 or HOBRANCHCODE leaves the branch filter off, so every branch is included.
            If pBranchcode <> 0 And pBranchcode <> HOBRANCHCODE Then gstrSQL = gstrSQL & " and a.branchcode = " & pBranchcode
            ' For this one bank nature, some account types are left out of the loan set.
            If BankNature = BankNatureEnum.BankOfIndia Then
                gstrSQL = gstrSQL & " AND A.ACTYPE not in(106,265,267) "
            End If
            gstrSQL = gstrSQL & " and a.acno between " & mFromAcno & " and  " & mToAcno

            ' Only debit-balance loans are kept. Every later branch takes its customers from this
            ' temporary table, so loans with a zero or positive balance also drop their customers'
            ' other accounts.
            gstrSQL = gstrSQL & " and am.clearbalance < 0 "

            ' The temporary table has to exist before the next query runs, because that query both
            ' selects from it and uses it in subqueries. The 180 passed here is handed to
            ' ExecuteQuery along with the statement.
            ExecuteQuery(gstrSQL, False, 180)

            ' The first branch returns the loan rows again unchanged. The following branches add,
            ' for the same customers, accounts of base types 2 and 3, and each puts its number and
            ' clear balance in its own column pair.
            gstrSQL = "select * from  " & mTmptblNm & "  union all " & _
                    "select a.branchcode,Customernumber, 9999999999999 as acno,a.name,0 as clearbalance,0 as interestind7," & _
                    "0 as penalinterestind7,0 as npainterest,  " & _
                    " a.acno as SbAcno,clearbalance as SBBalance,9999999999999 as caacno," & _
                    "0 as  cabalance,9999999999999  as pigmyacno, 0 as PigmyBalance ,9999999999999 as DepAcno,0 as DepBalance " & _
                    "from accounts a,accountmaster am  where a.acno = am.acno and a.basetype =2 and a.status <> 9 " & _
                     " and customernumber in(select customernumber from  " & mTmptblNm & ")   union all " & _
                    "select a.branchcode,Customernumber, 9999999999999 as acno,a.name,0 as clearbalance,0 as interestind7," & _
                    "0 as penalinterestind7,0 as npainterest,   " & _
                    "9999999999999 as SbAcno,0 as SBBalance ,a.acno as CAAcno,clearbalance as CABalance " & _
                    ",9999999999999  as pigmyacno, 0 as PigmyBalance ,9999999999999 as DepAcno,0 as DepBalance  " & _
                    " from accounts a,accountmaster am  where a.acno = am.acno and a.basetype =3 and a.status <> 9 " & _
                    " "
            ' The AND is appended while the base-type-3 branch is still open, so the actype filter
            ' limits only that branch and not the whole union.
            If BankNature = BankNatureEnum.BankOfIndia Then
                gstrSQL = gstrSQL & " AND A.ACTYPE = 16 "
            End If
            ' The two base-type-6 branches split deposits by the scheme nature of their account
            ' type. A deposit is dropped if it has an active lien (indicator other than 9) for an
            ' account outside the temporary table. PigmyBalance is deposit − part withdrawal +
            ' interest − interest paid − cumulative tax, for example 10000 − 2000 + 500 − 100 − 50
            ' = 8350.
            gstrSQL = gstrSQL & " and customernumber in(select customernumber from  " & mTmptblNm & ") " & _
                     "union all " & _
                    "select a.branchcode,Customernumber, 9999999999999 as acno,a.name,0 as clearbalance,0 as interestind7," & _
                    "0 as penalinterestind7,0 as npainterest,  " & _
                    "9999999999999 as SbAcno,0 as SBBalance ,9999999999999 as CAAcno,0 as CABalance " & _
                    ",a.acno as PigmyAcno,(isnull(dEPOSITAMOUNT,0) -isnull(PARTWITHDRAWAL,0) + isnull(INTERESTAMOUNT,0)-isnull(INTERESTPAID,0)-isnull(cummulativetax,0)) as PigmyBalance,9999999999999 as DepAcno,0 as DepBalance  " & _
                     "from accounts a,DEPOSITMASTER am  where a.acno = am.acno and a.basetype =6 and a.status <> 9 and am.status <> 9" & _
                     " and scheme in(select code from accounttype where basetype = 6 and schemenature = 'D') " & _
                     " and customernumber in(select customernumber from  " & mTmptblNm & ")" & _
                     " and am.acno not in(select acno  from lien where lienforaccount not in(select acno from  " & mTmptblNm & " ) and isnull(indicator,0) <> 9) " & _
                     " union all " & _
                    "select a.branchcode,Customernumber, 9999999999999 as acno,a.name,0 as clearbalance,0 as interestind7," & _
                    "0 as penalinterestind7,0 as npainterest,  " & _
                    "9999999999999 as SbAcno,0 as SBBalance ,9999999999999 as CAAcno,0 as CABalance " & _
                    ",9999999999999 as PigmyAcno,0 as PigmyBalance,a.acno as DepAcno,case when isnull(InterestIndicator,0) = 1 then (isnull(dEPOSITAMOUNT,0) -isnull(PARTWITHDRAWAL,0) + isnull(INTERESTAMOUNT,0)-isnull(INTERESTPAID,0)-isnull(cummulativetax,0))  else isnull(dEPOSITAMOUNT,0) end as DepBalance " & _
                     "from accounts a,DEPOSITMASTER am  where a.acno = am.acno and a.basetype =6 and a.status <> 9 and am.status <> 9" & _
                     " and scheme in(select code from accounttype where basetype = 6 and schemenature = 'F') " & _
                     " and customernumber in(select customernumber from  " & mTmptblNm & ")" & _
                     " and am.acno not in(select acno  from lien where lienforaccount not in(select acno from  " & mTmptblNm & " ) and isnull(indicator,0) <> 9) "
            ' For every other bank nature, this adds deposits that another customer holds but that
            ' carry an active lien for one of the listed loans. Such a row carries the depositor's
            ' customer number, not the borrower's.
            If BankNature <> BankNatureEnum.BankOfIndia Then
                gstrSQL = gstrSQL & " union all select a.branchcode,a.CustomerNumber, 9999999999999 as acno,a.name,0 as clearbalance,0 as interestind7," & _
                "0 as penalinterestind7,0 as npainterest,  " & _
                "9999999999999 as SbAcno,0 as SBBalance ,9999999999999 as CAAcno,0 as CABalance " & _
                ",9999999999999 as PigmyAcno,0 as PigmyBalance,a.acno as DepAcno,case when isnull(InterestIndicator,0) = 1 then (isnull(dEPOSITAMOUNT,0) -isnull(PARTWITHDRAWAL,0) + isnull(INTERESTAMOUNT,0)-isnull(INTERESTPAID,0)-isnull(cummulativetax,0))  else isnull(dEPOSITAMOUNT,0) end as DepBalance  " & _
                 "from accounts a,DEPOSITMASTER am,lien l, " & mTmptblNm & " t   where a.acno = am.acno and a.basetype =6 and a.status <> 9 and am.status <> 9" & _
                 " and scheme in(select code from accounttype where basetype = 6 and schemenature = 'F') " & _
                "  and a.acno=l.acno and am.depositnumber =l.DepositNumber and l.LienForAccount =t.Acno" & _
                 " and isnull(indicator,0) <> 9 " & _
                 " and a.CustomerNumber <> t.CustomerNumber "
            End If

            ' ORDER BY applies to the whole union result and groups each customer's rows together.
            gstrSQL = gstrSQL & " order by customernumber,Acno,SbAcno,CaAcno,PigmyAcno,DepAcno "

            ' An empty result ends the method before any report template is loaded.
            dsTemp = OpenDataTable(gstrSQL, dsTemp, "", True)
            If dsTemp.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            ' If the template cannot be loaded, the method returns Nothing and blnData keeps the
            ' value the caller passed in.
            If m_Report.GetReport(ACReports.rptLoanAcLienCRAR, RptFileTypeEnum.Crystal, True) Then
                With m_Report
                    Try
                        ' Errors from missing or renamed text objects are swallowed, so a changed
                        ' template still produces a report, just without these headings.
                        CType(.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
                        CType(.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Loan Lien accounts - Deposit amount Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                        CType(.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                    Catch ex As Exception
                    End Try
                End With
            Else
                Return Nothing
            End If

            ' The report reads only its first table, and that table gets the union result.
            m_Report.m_Report.Database.Tables.Item(0).SetDataSource(dsTemp)

            blnData = True
            Return m_Report.m_Report
        Catch ex As Exception
            ' Any failure in the query or report steps reaches the caller as the wrapped
            ' exception, never as a Nothing return.
            Throw LANVOVEXError(ex, "GetLoanCRARLien", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Builds a loan demand, collection and balance summary for one month, with one row per account
    ''' type (AlphaCode, actype). Types of the given baseType are included when their code is
    ''' between mFromAcType and mToActype. With the default zeros, only code 0 qualifies. SQL
    ''' amounts are changed to absolute values and mapped to the wider column set the template
    ''' expects.
    ''' </summary>
    Public Function GetMonthlyDemandCollection(ByRef blnData As Boolean, ByVal mStDate As DateTime, ByVal mEndDate As DateTime, ByVal mworkingdate As DateTime, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal baseType As Short, ByVal detSumm As Short, Optional ByVal mFromAcType As Integer = 0, Optional ByVal mToActype As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sbSQL As New StringBuilder
        Dim rsTemp As New DataTable
        Dim dtTmp As New DataTable
        Dim dtr As DataRow
        Dim dtr1 As DataRow
        Dim TrnMonthTableName As String
        Dim CrReport As New clsCallReport
        Dim StartDte As String
        Dim EndDte As String
        Dim mTmpbl As String = ""
        ' The transaction table is chosen from the start date alone, so every collection figure
        ' comes from that month's table. nullVal holds the SQL null-replacement function name that
        ' is placed before each "(expr,0)" below.
        TrnMonthTableName = GetTrnMonthTableName(mStDate, True)
        StartDte = ""
        EndDte = ""
        Dim nullVal As String = ""
        nullVal = GetIsNullForSQL()
        StartDte = GetDateStringForSQL(mStDate, False)
        EndDte = GetDateStringForSQL(mEndDate, False)


        Try
            If CrReport.GetReport(ACReports.rptMonthlyDemandCollection, RptFileTypeEnum.CrystalLandscape, True) Then
                ' The temporary-table name mixes the clock time, a random number from 0 to 999 and
                ' the terminal id, so concurrent runs get different names.
                mTmpbl = "#tmpBalances" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                ' Copies every loan account's closing balances dated before the start date. The
                ' aggregate query reads this table, so it must be created first.
                sbSQL.Append(" select a.acno,b.closingbalance into " & mTmpbl & " from balances b inner join accounts a on b.acno = a.acno and a.basetype=" & BaseTypeEnum.LoanAccounts & " ")
                sbSQL.Append(" where trndate < '" & StartDte & "' order by a.acno,b.trndate desc ")
                ExecuteQuery(sbSQL.ToString, False, 180)
                sbSQL.Length = 0

                sbSQL.Append(" select AlphaCode ,actype,sum(PrevMonPrinciple) PrevMonPrinciple,sum(prevmonInt) prevmonInt,sum(DemandArrPrincple) DemandArrPrincple,sum(DemandArrInt) DemandArrInt, ")
                sbSQL.Append(" sum(DemandCurrPrinciple) DemandCurrPrinciple,sum(DemandCurrInt) DemandCurrInt,sum(CollPrincipleAmt) CollPrincipleAmt,sum(CollintAmount) CollintAmount from ( ")
                sbSQL.Append(" Select a.Acno, a.Name , at.AlphaCode ,a.basetype,a.actype, ")
                ' Opening principal is the first closing-balance row that the temporary table
                ' returns for the account.
                sbSQL.Append(" (select top 1 closingbalance from " & mTmpbl & " where acno = a.acno) PrevMonPrinciple , ")
                ' Opening interest is interest in the account master plus interest collected this
                ' month minus interest applied this month, for example 400 + 100 − 150 = 350.
                sbSQL.Append(" (" & nullVal & "(am.interestind7,0) + " & nullVal & "(CollInt.intamount,0)) - " & nullVal & "(currmonthint.intamount,0)  prevmonInt, ")
                sbSQL.Append(" " & nullVal & "(o.OverDue,0) as DemandArrPrincple,  ")
                ' Current principal demand is 0 when the loan matured before the end date or its
                ' first installment falls after it. Otherwise it is the installment amount.
                sbSQL.Append(" " & nullVal & "(totoutint.prevmonInt,0) DemandArrInt , case when ((l.loanmaturitydate < '" & EndDte & "') or (l.firstinstdate > '" & EndDte & "')) then 0 else l.instalmentamount end DemandCurrPrinciple, ")
                sbSQL.Append(" " & nullVal & "(currmonthint.intamount,0) DemandCurrInt,(" & nullVal & "(CollPrin.princpleamount,0)-" & nullVal & "(CollInt.intamount,0)) CollPrincipleAmt," & nullVal & "(CollInt.intamount,0) CollintAmount ")

                sbSQL.Append(" From accounts a inner join accountmaster am on a.acno = am.acno ")
                sbSQL.Append(" inner join  accounttype at on at.code = a.actype and at.basetype = " & baseType)
                ' Accounts with status 9 are still counted if their closing date is after the
                ' start date, so loans closed during the month keep their figures.
                sbSQL.Append(" and (status <> 9 or status = 9 and closingdate > '" & StartDte & "')  ")
                sbSQL.Append(" and at.code between " & mFromAcType & " and " & mToActype & " ")
                sbSQL.Append(" inner join loandetails l on a.acno = l.acno ")
                ' Arrears principal is the overdue amount recorded on the start date. Accounts
                ' without a history row get 0 through the outer join and null replacement.
                sbSQL.Append(" left outer join overduehistory o on a.acno = o.acno and o.trndate = '" & StartDte & "' ")
                ' Arrears interest is the unpaid part (amount − amountrec) of interest entries
                ' with status 0 applied before the start date.
                sbSQL.Append(" left outer join (select sum(amount-amountrec) prevmonInt,acno  from interestmaster where status=0 and intapplydate<'" & StartDte & "' group by acno ) totoutint  on a.acno = totoutint.acno ")
                sbSQL.Append(" left outer join (select sum(amount) intamount,acno from " & TrnMonthTableName & " where type=21 and crdr=6 and status=0 and authorised=1 group by acno) DemandCurrInt on a.acno = DemandCurrInt.acno ")
                sbSQL.Append(" left outer join (select sum(amount) princpleamount,acno from " & TrnMonthTableName & " where crdr<4 and type < 26  and status=0 and authorised=1 group by acno) CollPrin on a.acno = CollPrin.acno ")
                sbSQL.Append(" left outer join (select sum(amount) intamount,acno from " & TrnMonthTableName & " where type=26 and crdr=3 and status=0 and authorised=1 group by acno) CollInt on a.acno = CollInt.acno ")
                ' Current interest demand is all interest applied from the start date to the end
                ' date, inclusive.
                sbSQL.Append(" left outer join (select acno,sum(amount) intamount from interestmaster where intapplydate between '" & StartDte & "' and '" & EndDte & "' group by acno) currmonthint on a.acno = currmonthint.acno ")
                ' The outer query totals each figure for each account type, so a result row stands
                ' for a type and not for a single account.
                sbSQL.Append(" )a group by AlphaCode ,actype ")

                ' The full SQL text is logged before it runs.
                AddToLog("GetMonthlyDemandCollection", sbSQL.ToString)
                rsTemp = OpenDataTable(sbSQL.ToString, "", True)
                ' An empty result returns here without changing blnData.
                If IsNothing(rsTemp) OrElse rsTemp.Rows.Count = 0 Then
                    Return Nothing
                Else
                    ' The columns match the report's field set. AcNo, Name and basetype are never
                    ' filled below and stay DBNull, because the query returns only type-level
                    ' totals.
                    With dtTmp
                        With .Columns
                            .Add(New DataColumn("AcNo", GetType(System.Int64)))
                            .Add(New DataColumn("Name", GetType(System.String)))
                            .Add(New DataColumn("AlphaCode", GetType(System.String)))
                            .Add(New DataColumn("basetype", GetType(System.Int16)))
                            .Add(New DataColumn("actype", GetType(System.Int64)))
                            .Add(New DataColumn("PrevMonPrinciple", GetType(Decimal)))
                            .Add(New DataColumn("prevmonInt", GetType(Decimal)))
                            .Add(New DataColumn("DemandArrPrincple", GetType(Decimal)))
                            .Add(New DataColumn("DemandArrInt", GetType(Decimal)))
                            .Add(New DataColumn("DemandCurrPrinciple", GetType(Decimal)))
                            .Add(New DataColumn("DemandCurrInt", GetType(Decimal)))
                            .Add(New DataColumn("TotamDemandPrinciple", GetType(Decimal)))
                            .Add(New DataColumn("TotamDemandInterest", GetType(Decimal)))
                            .Add(New DataColumn("CollArrPrincple", GetType(Decimal)))
                            .Add(New DataColumn("CollArrInt", GetType(Decimal)))
                            .Add(New DataColumn("CollCurrPrinciple", GetType(Decimal)))
                            .Add(New DataColumn("CollCurrInt", GetType(Decimal)))
                            .Add(New DataColumn("TotamCollPrinciple", GetType(Decimal)))
                            .Add(New DataColumn("TotamCollInterest", GetType(Decimal)))
                        End With
                    End With

                    Dim lComOthDrCash As Decimal = 0
                    Dim lComOthCrCash As Decimal = 0
                    Dim lTransfInt As Decimal = 0
                    Dim lBxCashCol As Decimal = 0
                    Dim lBxCsahInt As Decimal = 0

                    ' Val on the value concatenated with "" turns a DBNull into 0, and Abs removes
                    ' the sign, so a debit of −1500 becomes 1500.
                    For Each dtr In rsTemp.Rows
                        lComOthDrCash = System.Math.Abs(Val(dtr("DemandArrPrincple") & ""))
                        lTransfInt = System.Math.Abs(Val(dtr("DemandArrInt") & ""))
                        lBxCashCol = System.Math.Abs(Val(dtr("CollPrincipleAmt") & ""))
                        lBxCsahInt = System.Math.Abs(Val(dtr("CollintAmount") & ""))

                        dtr1 = dtTmp.NewRow
                        dtr1("AlphaCode") = dtr("AlphaCode") & ""
                        dtr1("actype") = dtr("actype") & ""
                        dtr1("PrevMonPrinciple") = System.Math.Abs(Val(dtr("PrevMonPrinciple") & ""))
                        dtr1("prevmonInt") = System.Math.Abs(Val(dtr("prevmonInt") & ""))
                        dtr1("DemandArrPrincple") = System.Math.Abs(Val(dtr("DemandArrPrincple") & ""))
                        dtr1("DemandArrInt") = System.Math.Abs(Val(dtr("prevmonInt") & ""))
                        dtr1("DemandCurrPrinciple") = System.Math.Abs(Val(dtr("DemandCurrPrinciple") & ""))
                        dtr1("DemandCurrInt") = System.Math.Abs(Val(dtr("DemandCurrInt") & ""))
                        ' With Option Strict Off these late-bound Object values are added as
                        ' numbers. For example, 1500 arrears plus 2000 current gives 3500.
                        dtr1("TotamDemandPrinciple") = dtr1("DemandArrPrincple") + dtr1("DemandCurrPrinciple")
                        dtr1("TotamDemandInterest") = dtr1("DemandArrInt") + dtr1("DemandCurrInt")
                        dtr1("CollArrPrincple") = lComOthDrCash
                        dtr1("CollCurrPrinciple") = lBxCashCol
                        dtr1("CollArrInt") = lTransfInt
                        dtr1("CollCurrInt") = lBxCsahInt
                        ' Both collection totals are always written as zero here.
                        dtr1("TotamCollPrinciple") = 0
                        dtr1("TotamCollInterest") = 0
                        dtTmp.Rows.Add(dtr1)
                    Next
                End If
            End If

            ' This covers both an empty loop and a template that failed to load, since dtTmp then
            ' has no rows.
            If dtTmp.Rows.Count = 0 Then blnData = False : Return Nothing

            Try
                ' Header errors are ignored as in the other reports. detSumm is passed as text to
                ' the report's formula field of the same name.
                CType(CrReport.m_Report.ReportDefinition.ReportObjects.Item("txtBnkName"), TextObject).Text = gStrRepHeader
                CType(CrReport.m_Report.ReportDefinition.ReportObjects.Item("RepTitle"), TextObject).Text = " Monthly Demand Collection and Balance for the Month of " & MonthName(mStDate.Month, False) & "-" & mStDate.Year
                CrReport.m_Report.DataDefinition.FormulaFields.Item("detSumm").Text = detSumm
            Catch ex As Exception

            End Try
            ' The report's first table is bound to the built DataTable and not to the raw SQL
            ' result.
            CrReport.m_Report.Database.Tables.Item(0).SetDataSource(dtTmp)
            blnData = True
            Return CrReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMonthlyDemandCollection", g_modName, True)
        Finally
            ' The Finally block runs on every exit, including the early returns, and clears and
            ' disposes both local tables.
            If Not IsNothing(rsTemp) Then
                rsTemp.Rows.Clear()
                rsTemp.Clear()
                rsTemp.Dispose()
                rsTemp = Nothing
            End If
            If Not IsNothing(dtTmp) Then
                dtTmp.Rows.Clear()
                dtTmp.Clear()
                dtTmp.Dispose()
                dtTmp = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Lists debit-balance loan accounts in an account-number range, by customer. For each account
    ''' it shows security value, guarantor balance and interest and charges due, and each of these
    ''' as a whole-number percentage of the loan's absolute clear balance.
    ''' </summary>
    Public Function GetCompromiseLoanDetails(ByRef blnData As Boolean, _
                                          ByVal pBranchcode As Integer, _
                                          ByVal mFromAcno As Double, _
                                          ByVal mToAcno As Double, _
                                          ByVal mWorkingDate As DateTime, _
                                          ByVal mUserId As String, _
                                          ByVal mTerminalId As Integer, Optional ByVal mNotDispzeroBal As Boolean = False, Optional ByVal pNPAAcOnly As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim dsTemp As DataTable
        Dim m_Report As New clsCallReport
        Dim gstrSQL As String
        Try

            ' Percent equals value × 100 / |clear balance|, rounded, for example 60000 × 100 /
            ' 80000 = 75. The clearbalance < 0 filter keeps the divisor from being zero. An
            ' account with no security, guarantor or dues row gets NULL for both the amount and
            ' its percentage. Guarantor balances are totalled per surety customer, and that total
            ' is kept only when it is positive. Dues are kept only when dues minus receipts is
            ' positive.
            gstrSQL = "select  s.customernumber,s.name,a.acno,a.clearbalance,b.secVal, round((b.secval * 100)/abs(a.clearbalance),0)  as RealisableValOfSec,GuarantorBal" & _
                    ",round((GuarantorBal * 100)/abs(a.clearbalance),0)  as GuarantorWorth,IntChgDue,round((IntChgDue * 100)/abs(a.clearbalance),0)  as IntChgDuePer " & _
                    " from accountmaster a  ,accounts s " & _
                    " left outer join (select acno,sum(valuen) as SecVal from securitydata where fieldnumber = 99 and status <> 9 group by acno ) b on s.acno=b.acno " & _
                    " left outer join  (SELECT sm.custno,sum(AM.ClearBalance) AS GuarantorBal FROM Accounts A,AccountMaster AM,SuretyMaster SM,SuretyAccount SA " & _
                    " WHERE A.Authorised=0 AND isnull(A.Status,0)<>9 AND A.ProcessOver=1 AND A.Acno=AM.Acno AND SA.SuretyCode=SM.Auto AND SA.Acno=A.Acno group by sm.custno having sum(AM.ClearBalance)>0 ) C on c.custno=s.customernumber " & _
                    " left outer join  (select acno,sum((isnull(dueinterest,0) + isnull(duecharges,0) + isnull(duepenal,0) " & _
                    " + isnull(duesilentinterest,0) + isnull(duesilentcharges,0)) -(isnull(Recinterest,0) + isnull(Reccharges,0) + isnull(Recpenal,0) " & _
                    " + isnull(recsilentinterest,0) + isnull(duesilentcharges,0))) as IntChgDue " & _
                    " from loandetails group by acno having sum((isnull(dueinterest,0) + isnull(duecharges,0) + isnull(duepenal,0) " & _
                    " + isnull(duesilentinterest,0) + isnull(duesilentcharges,0)) -(isnull(Recinterest,0) + isnull(Reccharges,0) + isnull(Recpenal,0) " & _
                    " + isnull(recsilentinterest,0) + isnull(duesilentcharges,0)))>0 ) d on d.acno=s.acno " & _
                    " where s.acno = a.acno And s.status <> 9 And s.basetype = " & BaseTypeEnum.LoanAccounts & " " & _
                    " and a.clearbalance<0 " & _
                    " and a.acno between " & mFromAcno & " and " & mToAcno & " "

            ' When pNPAAcOnly is set, the list is limited to accounts whose npacode is greater
            ' than 1.
            If pNPAAcOnly = True Then
                gstrSQL = gstrSQL & " and a.npacode >1 "
            End If


            gstrSQL = gstrSQL & " order by s.customernumber,a.acno"

            ' An empty result sets blnData to False before any template is loaded.
            dsTemp = OpenDataTable(gstrSQL, dsTemp, "", True)
            If dsTemp.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            ' If the template fails to load, the method returns Nothing and leaves blnData
            ' unchanged.
            If m_Report.GetReport(ACReports.rptCompromiseLoanDetails, RptFileTypeEnum.Crystal, True) Then
                With m_Report
                    Try
                        CType(.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
                        CType(.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Compromise Loan Details Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                        CType(.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                    Catch ex As Exception
                    End Try
                End With
            Else
                Return Nothing
            End If

            ' The query result is bound directly as the report's first table.
            m_Report.m_Report.Database.Tables.Item(0).SetDataSource(dsTemp)

            blnData = True
            Return m_Report.m_Report
        Catch ex As Exception
            ' Errors are wrapped with this method's name and thrown again.
            Throw LANVOVEXError(ex, "GetCompromiseLoanDetails", g_modName, True)
        End Try
    End Function
End Class
