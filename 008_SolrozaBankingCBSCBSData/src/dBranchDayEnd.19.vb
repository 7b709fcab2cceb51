' Builds the daily branch-wise deposit report as a Crystal report document. When the requested
' date equals the working date, it drops and rebuilds the work tables MWBReport, MWBReportSPL and
' MWDReportOver from live Accounts, DailyTransactions, currency and branchglpl rows, then reads
' them back joined to branchmaster. For any other date it reads the same columns from the matching
' History tables, filtered by trndate. On SQL Server the statements run as a few large batches; on
' Oracle each statement runs through its own ExecuteQuery call. The two result tables feed the
' rptBranchWiseSplDep report and its OverAllDepPosition.rpt subreport, and blndata tells the
' caller whether a report came back.
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.Page
Imports System.Math
Imports System.Transactions
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums

Partial Public Class dBranchDayEnd
    Inherits DataCommon

#Region "Daily & Monthly Sp Report Open till Present is Same Code as On Today Monthly Report which is quoting from DayEnd in cDayEnd Report"

    ''' <summary>
    ''' Returns the loaded report with both data sources bound, or Nothing with blndata set to False
    ''' when there are no main rows or the report cannot be loaded. pTrnDate is the report date and
    ''' decides between live recomputation and history. workingdate is compared with it and printed.
    ''' userid and terminalid only appear in the header. bankingMethod chooses the branch range: 0
    ''' for all branches, 1 for codes up to 5000, 2 for codes from 5001 upward.
    ''' </summary>
    Public Function GetDailyReportData(ByRef blndata As Boolean, ByVal pTrnDate As Date, ByVal workingdate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal bankingMethod As Int16) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Rows for the main report: Rep 1 rows from the MWBReport family and Rep 2 rows from the
        ' MWBReportSPL family.
        Dim tDataSet As DataTable
        ' Rows for the OverAllDepPosition.rpt subreport, one per branch, with counts and converted
        ' balances.
        Dim dDataSet As DataTable
        Dim cls As clsCallReport
        ' One builder is reused for several SQL texts; it is cleared with Length = 0 before each
        ' new text is built.
        Dim sb = New Text.StringBuilder
        ' Holds the Oracle statements one at a time. It starts as Nothing, and in VB concatenating
        ' onto Nothing with & yields just the right-hand text, so the first statement builds
        ' normally.
        Dim query As String
        ' Subquery text that fetches the USD NotRate from currency; it is pasted into every
        ' statement that converts balances.
        Dim Notquery As String = ""

        Dim dateString As String
        Dim prevmonth As String
        Dim branchfil As String


        cls = New clsCallReport
        ' The report date as text for the quoted date comparisons in every query, both against
        ' openingdate and against trndate.
        dateString = GetDateStringForSQL(pTrnDate, False)
        ' Holds the report date itself in dd/MM/yyyy form and is reused for several header and
        ' subreport labels.
        prevmonth = pTrnDate.ToString("dd/MM/yyyy")
        ' An empty filter means no branch restriction when bankingMethod is 0 or any unlisted
        ' value.
        branchfil = ""

        Try


            ' The filter is appended only to the queries that seed each work table. Every later
            ' update joins on branchcode, so branches outside the range never get a row. For
            ' example, bankingMethod 1 adds " and branchcode < 5001 ", and a branch with code 5003
            ' is then absent from every column of the report.
            Select Case bankingMethod
                Case 0
                Case 1
                    branchfil = " and branchcode < 5001 "
                Case 2
                    branchfil = " and branchcode > 5000 "
            End Select

            ' Only SQL Server and Oracle are handled. Both branches build tables with the same
            ' names so the report binding after this block stays the same.
            If DBType = DataBaseTypeEnum.SqlServer Then

                ' On the working date the figures are recomputed from live tables. For earlier
                ' dates they come from stored History snapshots keyed by trndate.
                If pTrnDate = workingdate Then
                    Notquery = "select NotRate  from currency where code='USD'"

                    ' The work tables are dropped first because SELECT INTO and CREATE TABLE AS
                    ' both fail when the target table already exists.
                    DropTableExist("MWBReport", True)

                    DropTableExist("MWBReportSPL", True)
                    DropTableExist("MWDReportOver", True)


                    ' Seeds one row per branch from AFN accounts of type 112 opened before the
                    ' report date whose authorised value, with null read as 0, equals 0. A branch
                    ' with no such accounts gets no row, and none of the later updates can add it.
                    sb.Append("select branchcode , count(*) as TotalAc,0 afaAccount, 0 USDAc into MWBReport ")
                    sb.Append("from Accounts Where openingdate <'" & dateString & "'" & branchfil & " and Actype in(112) and Currencycode ='AFN' and " & GetIsNullForSQL() & "(authorised,0)=0 group by branchcode; ")
                    ' Adds the count of USD type 111 accounts opened before the date. The UPDATE
                    ' ... FROM join leaves a branch unchanged when it has none.
                    sb.Append("Update MWBReport Set TotalAc  = TotalAc + isnull(b.actotal,0) From MWBReport m ,(select branchcode , count(*) as Actotal from Accounts  Where openingdate <'" & dateString & "' and Actype in(111) and Currencycode ='USD' and " & GetIsNullForSQL() & "(authorised,0)=0 group by branchcode) b where m.branchcode = b.branchcode;  ")
                    ' Counts AFN type 112 accounts opened exactly on the report date. A branch
                    ' with none keeps the seeded 0.
                    sb.Append("Update MWBReport Set afaAccount  = b.actotal  From MWBReport m ,(select branchcode , count(*) as Actotal from Accounts where Currencycode ='AFN' and Actype in(112) and openingdate ='" & dateString & "' and " & GetIsNullForSQL() & "(authorised,0)=0 Group by Branchcode) b where m.branchcode = b.branchcode;  ")
                    ' Counts USD type 111 accounts opened exactly on the report date, so the
                    ' "before" and "on" counts never overlap.
                    sb.Append(" Update MWBReport set USDAc = b.usdAccount from MWBReport m , (Select Branchcode,count(*) as usdAccount from Accounts where Currencycode ='USD' and Actype in(111) and  openingdate ='" & dateString & "' and " & GetIsNullForSQL() & "(authorised,0)=0 Group by Branchcode ) b where m.Branchcode = b.branchcode; ")

                    ' Folds the same-day openings into the total. For example, 40 AFN plus 10 USD
                    ' accounts before the date, with 2 AFN and 1 USD opened on it, gives TotalAc
                    ' 50 before this step and 53 after.
                    sb.Append(" Update  MWBReport Set TotalAc = isnull(TotalAc,0) + isnull(AFAAccount,0) + isnull(USDAc,0) ; ")

                    ' Columns are added in stages after the seed. The final m.* union depends on
                    ' this table and MWBReportSPL having their columns in the same order, so add
                    ' any new column to both tables at the same point.
                    sb.Append(" Alter Table MWBReport Add OPbal   Money,OpBalConv Money;")
                    sb.Append(" Update MWBReport Set Opbal  = B.Opbal ")
                    ' Opening balance is the sum of openingbalance over the same pre-date AFN type
                    ' 112 accounts used for the seed count.
                    sb.Append(" From MWBReport m ,(select branchcode , sum(openingbalance) as opbal from Accounts ")
                    sb.Append(" Where openingdate <'" & dateString & "' and Actype in(112) and Currencycode ='AFN' and " & GetIsNullForSQL() & "(authorised,0)=0 group by branchcode) b where m.branchcode = b.branchcode;")

                    sb.Append(" Alter Table MWBReport Add DrAFA Money , CrAFA   Money  , AFATotalBal money,AFAConvTotalBal money;")
                    ' Debits take type 112 rows with crdr above 3 and credits take rows with crdr
                    ' below 4, so for integer crdr each row lands in exactly one side. Only Status
                    ' 0 rows with authorised 1 count. The query has no date condition, so every
                    ' qualifying row in DailyTransactions is summed.
                    sb.Append(" Update MWBReport Set DrAFA = b.DrBal From MWBReport m , (Select branchcode , Sum(Amount) as DrBal from DailyTransactions Where Actype in(112) and crdr > 3 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode;")
                    sb.Append(" Update MWBReport Set CrAFA = b.CrBal From MWBReport m , (Select branchcode , Sum(Amount) as CrBal from DailyTransactions Where Actype in(112) and crdr < 4 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode;")
                    ' Nulls count as zero, so a branch with no transactions gets its opening
                    ' balance. For example, 1,000,000 + 200,000 credits - 50,000 debits gives
                    ' 1,150,000.
                    sb.Append(" Update MWBReport Set AFATotalBal = " & GetIsNullForSQL() & "(Opbal,0) + " & GetIsNullForSQL() & "(CrAFA,0) - " & GetIsNullForSQL() & "(DrAFa,0) ;")
                    ' Both AFN figures are divided by the single USD NotRate row. With a NotRate
                    ' of 70, 1,150,000 becomes 16,428.57. A null rate leaves the converted columns
                    ' null, and a zero rate raises a division error that ends the whole batch.
                    sb.Append(" update MWBReport Set AFAConvTotalBal = (AFATotalBal/a.NotRate),OpBalConv = (OpBal/a.NotRate) from (" & Notquery & ") a ; ")

                    ' USD columns use the same Opbal + Cr - Dr formula on type 111, without any
                    ' conversion.
                    sb.Append(" Alter Table MWBReport Add USDOPbal Money , DrUSD Money , CrUSD   Money  , USDTotalBal money;")
                    sb.Append(" Update MWBReport Set USDOpbal  = B.Opbal From MWBReport m ,(select branchcode , sum(openingbalance) as opbal from Accounts Where openingdate <'" & dateString & "' and Actype in(111) and Currencycode ='USD' and " & GetIsNullForSQL() & "(authorised,0)=0 group by branchcode) b where m.branchcode = b.branchcode;")

                    sb.Append(" Update MWBReport Set DrUSD = b.DrBal From MWBReport m , (Select branchcode , Sum(Amount) as DrBal from DailyTransactions Where Actype in(111) and crdr > 3 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode;")
                    sb.Append(" Update MWBReport Set CrUSD = b.CrBal From MWBReport m , (Select branchcode , Sum(Amount) as CrBal from DailyTransactions Where Actype in(111) and crdr < 4 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode;")
                    sb.Append(" Update MWBReport Set USDTotalBal = " & GetIsNullForSQL() & "(USDOpbal,0) + " & GetIsNullForSQL() & "(CrUSD,0) - " & GetIsNullForSQL() & "(DrUSD,0) ;")

                    ' Repeats the MWBReport construction for AFN type 110 and USD type 109 into
                    ' MWBReportSPL, again seeded only from branches with pre-date AFN accounts.
                    sb.Append(" Select Branchcode,count(*) as TotalAc ,0 afaAccount, 0 USDAc into MWBReportSPL ")
                    sb.Append(" from Accounts  Where openingdate <'" & dateString & "' " & branchfil & " and Actype in(110) and Currencycode ='AFN' and " & GetIsNullForSQL() & "(authorised,0)=0 group by branchcode; ")
                    ' isnull on TotalAc here guards the addition even though the seed count is
                    ' never null.
                    sb.Append(" Update MWBReportSPL Set TotalAc  = isnull(TotalAc,0) + isnull(b.actotal,0) From MWBReportSPL m ,(select branchcode , count(*) as Actotal from Accounts  Where openingdate <'" & dateString & "' and Actype in(109) and Currencycode ='USD' and " & GetIsNullForSQL() & "(authorised,0)=0 group by branchcode) b where m.branchcode = b.branchcode ; ")
                    sb.Append(" Update MWBReportSPL set USDAc = b.usdAccount from MWBReportSPL m , (Select Branchcode,count(*) as usdAccount from Accounts where Currencycode ='USD' and Actype in(109) and openingdate ='" & dateString & "' and " & GetIsNullForSQL() & "(authorised,0)=0 Group by Branchcode ) b  where m.Branchcode = b.branchcode; ")
                    sb.Append(" Update MWBReportSPL set afaAccount = b.afaAccount from MWBReportSPL m , (Select Branchcode,count(*) as afaAccount from Accounts where Currencycode ='AFN' and Actype in(110) and openingdate ='" & dateString & "' and " & GetIsNullForSQL() & "(authorised,0)=0 Group by Branchcode) b  where m.Branchcode = b.branchcode; ")

                    ' Same fold as in MWBReport: the same-day AFN and USD openings are added to
                    ' the pre-date count.
                    sb.Append(" Update  MWBReportSPL Set TotalAc = isnull(TotalAc,0) + isnull(AFAAccount,0) + isnull(USDAc,0) ; ")

                    sb.Append(" Alter Table MWBReportSPL Add OPbal   Money,OpBalConv Money;")
                    sb.Append(" Update MWBReportSPL Set Opbal  = B.Opbal From MWBReportSPL m ,(select branchcode , sum(openingbalance) as opbal from Accounts Where openingdate <'" & dateString & "' and Actype in(110) and Currencycode ='AFN' and " & GetIsNullForSQL() & "(authorised,0)=0 group by branchcode) b where m.branchcode = b.branchcode;")

                    sb.Append(" Alter Table MWBReportSPL Add DrAFA Money , CrAFA   Money  , AFATotalBal money,AFAConvTotalBal money;")
                    sb.Append(" Update MWBReportSPL Set DrAFA = b.DrBal From MWBReportSPL m , (Select branchcode , Sum(Amount) as DrBal from DailyTransactions Where Actype in(110) and crdr > 3 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode;")
                    sb.Append(" Update MWBReportSPL Set CrAFA = b.CrBal From MWBReportSPL m , (Select branchcode , Sum(Amount) as CrBal from DailyTransactions Where Actype in(110) and crdr < 4 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode;")
                    sb.Append(" Update MWBReportSPL Set AFATotalBal = " & GetIsNullForSQL() & "(Opbal,0) + " & GetIsNullForSQL() & "(CrAFA,0) - " & GetIsNullForSQL() & "(DrAFa,0) ;")
                    ' Conversion happens here, before the null clean-up below, so OpBalConv is
                    ' computed from Opbal as it stands at this point.
                    sb.Append(" update MWBReportSPL Set AFAConvTotalBal = (AFATotalBal/a.NotRate),OpBalConv = (OpBal/a.NotRate) from (" & Notquery & ") a;")

                    sb.Append(" Alter Table MWBReportSPL Add USDOPbal Money , DrUSD Money , CrUSD   Money  , USDTotalBal money;")
                    sb.Append(" Update MWBReportSPL Set USDOpbal  = B.Opbal From MWBReportSPL m ,(select branchcode , sum(openingbalance) as opbal from Accounts Where openingdate <'" & dateString & "' and Actype in(109) and Currencycode ='USD' and " & GetIsNullForSQL() & "(authorised,0)=0 group by branchcode) b where m.branchcode = b.branchcode;")
                    sb.Append(" Update MWBReportSPL Set DrUSD = b.DrBal From MWBReportSPL m , (Select branchcode , Sum(Amount) as DrBal from DailyTransactions Where Actype in(109) and crdr > 3 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode ;")
                    sb.Append(" Update MWBReportSPL Set CrUSD = b.CrBal From MWBReportSPL m , (Select branchcode , Sum(Amount) as CrBal from DailyTransactions Where Actype in(109) and crdr < 4 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode;")
                    sb.Append(" Update MWBReportSPL Set USDTotalBal = " & GetIsNullForSQL() & "(USDOpbal,0) + " & GetIsNullForSQL() & "(CrUSD,0) - " & GetIsNullForSQL() & "(DrUSD,0);")
                    ' Replaces remaining nulls with 0 in the listed MWBReportSPL columns, so those
                    ' cells show 0 rather than blank where a branch had no matching accounts or
                    ' transactions.
                    sb.Append(" Update MWBReportSPL set Opbal = 0 where opbal is null;Update MWBReportSPL set DRAFA = 0 where DRAFA is null;")
                    sb.Append(" Update MWBReportSPL set CRAFA = 0 where CRAFA is null;Update MWBReportSPL set USDOpbal = 0 where USDOpbal is null;")
                    sb.Append(" Update MWBReportSPL set DRUSD = 0 where DRUSD is null;Update MWBReportSPL set CRUSD = 0 where CRUSD is null;")

                    ' Rep 1 and Rep 2 let the report tell the two tables apart, and the ordering
                    ' keeps Rep 1 rows first. BranchName joins the code and the name, so code 101
                    ' with name Main gives "101 Main". The inner join drops any branch missing
                    ' from branchmaster.
                    sb.Append(" select 1 as Rep,cast(code as varchar)+' '+ Name BranchName,m.* from MWBReport m,branchmaster b where m.branchcode = b.code ")
                    sb.Append(" union all")
                    sb.Append(" select 2 as Rep,cast(code as varchar)+' '+ Name BranchName,m.* from MWBReportSPL m,branchmaster b where m.branchcode = b.code order by rep,branchcode;")
                    ' The whole batch, including drops, builds and the final select, is sent as
                    ' one command text.
                    tDataSet = OpenDataTable(sb.ToString, "", True)
                    ' With no main rows, the method stops before building the subreport data. The
                    ' work tables stay in place until the next working-date run drops them.
                    If tDataSet.Rows.Count = 0 Then
                        blndata = False
                        Return Nothing
                    End If

                    sb.Length = 0

                    'MWDReportOver
                    sb.Append(" Select Branchcode ,Count(*) as TotalAc,0 NewAc Into MWDReportOver from Accounts where Basetype in(2,3,6) " & branchfil & "  and actype not in(select code from accounttype where subtypeind=2) and Status <> 9 and " & GetIsNullForSQL() & "(authorised,0)=0 group by branchcode;")

                    ' MWDReportOver is seeded per branch with the count of accounts of base types
                    ' 2, 3 and 6 that are not of a subtypeind 2 account type and not in Status 9.
                    ' NewAc then counts the subset opened on the report date; branches without any
                    ' keep 0.
                    sb.Append(" Update MWDReportOver Set NewAc = b.NewAc From MWDReportOver  M ,(Select Branchcode ,Count(*) as NewAc from Accounts where Basetype in(2,3,6) and actype not in(select code from accounttype where subtypeind=2) and Openingdate ='" & dateString & "' and Status <> 9 and " & GetIsNullForSQL() & "(authorised,0)=0 group by branchcode) B where m.branchcode = b.branchcode;")

                    ' Columns are added one group at a time, and each is filled by the statement
                    ' that follows it.
                    sb.Append(" alter Table MWDReportOver Add OLDBal money;")

                    ' OLDBal sums the branchglpl opening balances of the GL accounts tied to those
                    ' base types. Each balance is multiplied by its currency's NotRate, with 1
                    ' when the rate is null, then the total is divided by the USD rate. For
                    ' example, a sum of 7,000,000 with a USD rate of 70 gives 100,000. Rows are
                    ' grouped by branchglpl's own branch code.
                    sb.Append(" Update MWDReportOver Set OLDBal = b.Opbal/(select NotRate  from currency where code='usd') From MWDReportOver  M ,(Select g.Branchcode ,SUM(isnull(g.OpeningBalance,0) * isnull(c.Notrate,1) ) as Opbal  from Accounts a,Currency C , branchglpl g where a.currencycode = c.code and a.Status <> 9 and a.acno = g.acno and a.acno in(select GLaccountnumber from accounttype where  Basetype in(2,3,6)) and ISNULL(a.authorised,0)=0 group by g.branchcode ) b where m.branchcode = b.branchcode;")
                    'MWDReportOver Today Balance
                    sb.Append(" Alter Table MWDReportOver Add TodayBal Money;")
                    ' TodayBal uses the same conversion as OLDBal, applied to closingbalance
                    ' instead of openingbalance.
                    sb.Append(" Update MWDReportOver set Todaybal = (isnull(b.clbal,0) / (select NotRate  from currency where code='usd')) from MWDReportOver m , (Select g.Branchcode , Sum(isnull(g.closingbalance,0) * isnull(c.Notrate,1)) as clbal  From accounts a,currency c , branchglpl g Where a.currencycode = c.code and a.acno = g.acno and a.acno in(select GLaccountnumber from accounttype where  Basetype in(2,3,6)) and a.Status <> 9 and ISNULL(a.authorised,0)=0 Group by g.Branchcode) b Where M.branchcode = b.branchcode; ")

                    'MWDReportOver Transactions
                    sb.Append(" Alter Table MWDReportOver Add DrCashTot int , CrCashTot int;")
                    ' These are row counts of Auto, not amounts: crdr 4 counts into DrCashTot and
                    ' crdr 1 into CrCashTot. Rows are skipped when vouchertakenfrom is 201, when
                    ' the voucher type is 1038 or 1065, or when the account appears as a
                    ' hoaccountnumber or imprestGLAc in branchhoaccounts.
                    sb.Append(" Update MWDReportOver Set DrCashTot = b.DrCash From MWDReportOver m , (Select branchcode , count(Auto) as DrCash from DailyTransactions Where crdr = 4 and Status = 0 and authorised = 1 and vouchertakenfrom <> 201 and vouchertype not in (1038,1065) and acno not in (select hoaccountnumber from branchhoaccounts) and acno not in (select imprestGLAc from branchhoaccounts) group by branchcode) b where m.branchcode = b.branchcode;")
                    sb.Append(" Update MWDReportOver Set CrCashTot = b.CrCash From MWDReportOver m , (Select branchcode , count(Auto) as CrCash from DailyTransactions Where crdr = 1 and Status = 0 and authorised = 1 and vouchertakenfrom <> 201 and vouchertype not in (1038,1065) and acno not in (select hoaccountnumber from branchhoaccounts) and acno not in (select imprestGLAc from branchhoaccounts) group by branchcode) b where m.branchcode = b.branchcode;")

                    sb.Append(" Alter Table MWDReportOver Add DrTransferTot int , CrTransferTot int ;")
                    ' Transfer counts use crdr 6 for debits and 3 for credits, with the same
                    ' exclusions as the cash counts.
                    sb.Append(" Update MWDReportOver Set DrTransferTot = b.DrTransfer From MWDReportOver m , (Select branchcode , count(Auto) as DrTransfer from DailyTransactions  Where crdr = 6 and Status = 0 and authorised = 1 and vouchertakenfrom <> 201 and vouchertype not in (1038,1065) and acno not in (select hoaccountnumber from branchhoaccounts) and acno not in (select imprestGLAc from branchhoaccounts) group by branchcode) b where m.branchcode = b.branchcode; ")
                    sb.Append(" Update MWDReportOver Set CrTransferTot = b.CrTransfer From MWDReportOver m , (Select branchcode , count(Auto) as CrTransfer from DailyTransactions Where crdr = 3 and Status = 0 and authorised = 1 and vouchertakenfrom <> 201 and vouchertype not in (1038,1065) and acno not in (select hoaccountnumber from branchhoaccounts) and acno not in (select imprestGLAc from branchhoaccounts) group by branchcode) b where m.branchcode = b.branchcode;")

                    sb.Append(" Alter Table MWDReportOver Add DrTot int, CrTot int;")
                    ' Branches without transactions have null counts, which read as 0. For
                    ' example, 12 debit cash rows plus 5 debit transfer rows gives DrTot 17.
                    sb.Append(" Update MWDReportOver Set DrTot = " & GetIsNullForSQL() & "(DrTransferTot,0) + " & GetIsNullForSQL() & "(DrCashTot,0) ,CrTot = " & GetIsNullForSQL() & "(CrTransferTot,0) + " & GetIsNullForSQL() & "(CrCashTot,0);")

                    ' Total is every counted debit and credit row for the branch.
                    sb.Append(" select cast(code as varchar)+' '+ Name BranchName,m.*," & GetIsNullForSQL() & "(DrTot,0)+ " & GetIsNullForSQL() & "(CrTot,0) Total from MWDReportOver m,branchmaster b where m.branchcode = b.code order by branchcode;")
                    ' No empty check is made here, so an empty subreport still produces a report.
                    dDataSet = OpenDataTable(sb.ToString, "", True)

                Else

                    ' The history path repeats the bankingMethod range inline on m.branchcode
                    ' instead of using branchfil, and adds a trndate match. The Rep 1 and Rep 2
                    ' union has the same shape as the live path.
                    sb.Append(" select 1 as Rep,cast(code as varchar)+' '+ Name BranchName,m.* from MWBReportHistory m,branchmaster b where m.branchcode = b.code " & IIf(bankingMethod = 0, "", IIf(bankingMethod = 1, " and m.branchcode < 5001 ", " and m.branchcode > 5000 ")) & " and trndate='" & dateString & "' ")
                    sb.Append(" union all")
                    sb.Append(" select 2 as Rep,cast(code as varchar)+' '+ Name BranchName,m.* from MWBReportSPLHistory m,branchmaster b where m.branchcode = b.code " & IIf(bankingMethod = 0, "", IIf(bankingMethod = 1, " and m.branchcode < 5001 ", " and m.branchcode > 5000 ")) & " and trndate='" & dateString & "' order by rep,branchcode;")
                    tDataSet = OpenDataTable(sb.ToString, "", True)
                    ' No snapshot for that date and range means no report.
                    If tDataSet.Rows.Count = 0 Then
                        blndata = False
                        Return Nothing
                    End If

                    sb.Length = 0
                    ' Subreport rows come from MWDReportOverHistory with the same range and date
                    ' filter.
                    sb.Append(" select cast(code as varchar)+' '+ Name BranchName,m.*," & GetIsNullForSQL() & "(DrTot,0)+ " & GetIsNullForSQL() & "(CrTot,0) Total from MWDReportOverHistory m,branchmaster b where m.branchcode = b.code " & IIf(bankingMethod = 0, "", IIf(bankingMethod = 1, " and m.branchcode < 5001 ", " and m.branchcode > 5000 ")) & "  and trndate='" & dateString & "' order by branchcode;")
                    dDataSet = OpenDataTable(sb.ToString, "", True)
                End If

            ElseIf DBType = DataBaseTypeEnum.Oracle Then

                ' The Oracle path follows the same steps. Each statement runs on its own, and most
                ' updates use correlated subqueries wrapped in nvl(...,0) rather than UPDATE ...
                ' FROM, so every row is written and missing matches become 0 instead of staying
                ' null.
                If pTrnDate = workingdate Then
                    Notquery = "select NotRate  from currency where code='USD'"

                    ' The tables are dropped so that CREATE TABLE AS below can recreate them.
                    DropTableExist("MWBReport", True)

                    DropTableExist("MWBReportSPL", True)
                    DropTableExist("MWDReportOver", True)


                    ' CREATE TABLE AS takes the place of SELECT INTO. branchfil restricts the seed
                    ' here just as on SQL Server.
                    query = query & "Create Table MWBReport as  select branchcode , count(*) as TotalAc,0 afaAccount, 0 USDAc  "
                    query = query & "from Accounts Where openingdate <'" & dateString & "'" & branchfil & " and Actype in(112) and Currencycode ='AFN' and " & GetIsNullForSQL() & "(authorised,0)=0 group by branchcode "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    ' The correlation MWBReport.branchcode = b.branchcode ties each count to its
                    ' own row. A branch with no USD accounts adds 0.
                    query = query & "Update MWBReport Set TotalAc  = TotalAc + nvl((select count(b.acno)  from Accounts b  Where b.openingdate <'" & dateString & "' and b.Actype in(111) and b.Currencycode ='USD' and " & GetIsNullForSQL() & "(authorised,0)=0 and  MWBReport.branchcode = b.branchcode ),0)   "
                    ExecuteQuery(query, True, 180)

                    query = ""
                    query = query & "Update MWBReport Set afaAccount  = nvl((select  count(b.AcNo)  from Accounts b where b.Currencycode ='AFN' and b.Actype in(112) and b.openingdate ='" & dateString & "' and " & GetIsNullForSQL() & "(b.authorised,0)=0 and  MWBReport.branchcode = b.branchcode ),0)  "
                    ExecuteQuery(query, True, 180)


                    query = ""
                    query = query & " Update MWBReport set USDAc = nvl((Select count(b.AcNo)  from Accounts b where b.Currencycode ='USD' and b.Actype in(111) and  b.openingdate ='" & dateString & "' and " & GetIsNullForSQL() & "(b.authorised,0)=0  and  MWBReport.Branchcode = b.branchcode ),0)  "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    ' Same fold of same-day AFN and USD openings into TotalAc as on SQL Server.
                    query = query & " Update  MWBReport Set TotalAc = nvl(TotalAc,0) + nvl(AFAAccount,0) + nvl(USDAc,0)  "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    ' Oracle's ALTER here adds one column per statement, each as Number(18,2).
                    query = query & " Alter Table MWBReport Add OPbal   Number(18,2)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReport Add OpBalConv  Number(18,2)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReport Set Opbal  =  "
                    query = query & "  nvl((select sum(b.openingbalance) as opbal from Accounts b "
                    query = query & " Where b.openingdate <'" & dateString & "' and b.Actype in(112) and b.Currencycode ='AFN' and " & GetIsNullForSQL() & "(b.authorised,0)=0 and  MWBReport.branchcode = b.branchcode ),0)  "
                    ExecuteQuery(query, True, 180)

                    query = ""
                    query = query & " Alter Table MWBReport Add DrAFA Number(18,2) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReport Add  CrAFA   NUmber(18,2)  "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReport Add  AFATotalBal NUmber(18,2) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReport Add  AFAConvTotalBal NUmber(18,2)"
                    ExecuteQuery(query, True, 180)

                    query = ""
                    ' Debit and credit sums split on crdr above 3 and below 4, using the same rule
                    ' as the SQL Server path.
                    query = query & " Update MWBReport Set DrAFA = nvl((Select  Sum(b.Amount)  from DailyTransactions b Where b.Actype in(112) and b.crdr > 3 and b.Status = 0 and b.authorised = 1 and  MWBReport.branchcode = b.branchcode),0) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReport Set CrAFA = nvl((Select Sum(b.Amount) as CrBal from DailyTransactions b Where b.Actype in(112) and b.crdr < 4 and b.Status = 0 and b.authorised = 1 and MWBReport.branchcode = b.branchcode),0) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    ' nvl on each term keeps the arithmetic from turning null, matching the SQL
                    ' Server formula.
                    query = query & " Update MWBReport Set AFATotalBal = " & GetIsNullForSQL() & "(Opbal,0) + " & GetIsNullForSQL() & "(CrAFA,0) - " & GetIsNullForSQL() & "(DrAFa,0) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    ' The USD rate query sits inline as a scalar divisor, so it must return
                    ' exactly one row.
                    query = query & " update MWBReport Set AFAConvTotalBal = (AFATotalBal/(" & Notquery & "))  "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " update MWBReport Set OpBalConv = (OpBal/(" & Notquery & "))  "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReport Add USDOPbal Number(18,2) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReport Add  DrUSD Number(18,2)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReport Add  CrUSD   Number(18,2)  "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReport Add   USDTotalBal Number(18,2)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReport Set USDOpbal  = nvl((select  sum(b.openingbalance)  from Accounts b Where b.openingdate <'" & dateString & "' and b.Actype in(111) and b.Currencycode ='USD' and " & GetIsNullForSQL() & "(b.authorised,0)=0 and MWBReport.branchcode = b.branchcode ),0)   "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReport Set DrUSD = nvl((Select  Sum(b.Amount)  from DailyTransactions b Where b.Actype in(111) and b.crdr > 3 and b.Status = 0 and b.authorised = 1 and  MWBReport.branchcode = b.branchcode),0)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReport Set CrUSD = nvl((Select  Sum(b.Amount)  from DailyTransactions b Where b.Actype in(111) and b.crdr < 4 and Status = 0 and b.authorised = 1 and MWBReport.branchcode = b.branchcode),0) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReport Set USDTotalBal = " & GetIsNullForSQL() & "(USDOpbal,0) + " & GetIsNullForSQL() & "(CrUSD,0) - " & GetIsNullForSQL() & "(DrUSD,0) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    ' MWBReportSPL is built the same way for AFN type 110 and USD type 109.
                    query = query & " Create Table MWBReportSPL as  Select Branchcode,count(*) as TotalAc ,0 afaAccount, 0 USDAc   "
                    query = query & " from Accounts  Where openingdate <'" & dateString & "' " & branchfil & " and Actype in(110) and Currencycode ='AFN' and " & GetIsNullForSQL() & "(authorised,0)=0 group by branchcode "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReportSPL Set TotalAc  = nvl(TotalAc,0) + nvl((select count(b.acno)  from Accounts b  Where b.openingdate <'" & dateString & "' and b.Actype in(109) and b.Currencycode ='USD' and " & GetIsNullForSQL() & "(b.authorised,0)=0 and  MWBReportSPL.branchcode = b.branchcode),0)    "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReportSPL set USDAc = nvl((Select count(b.AcNo) from Accounts b where b.Currencycode ='USD' and b.Actype in(109) and b.openingdate ='" & dateString & "' and " & GetIsNullForSQL() & "(b.authorised,0)=0 and  MWBReportSPL.Branchcode = b.branchcode),0)  "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReportSPL set afaAccount = nvl((Select count(b.AcNo)  from Accounts b where b.Currencycode ='AFN' and b.Actype in(110) and b.openingdate ='" & dateString & "' and " & GetIsNullForSQL() & "(b.authorised,0)=0 and MWBReportSPL.Branchcode = b.branchcode),0)  "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update  MWBReportSPL Set TotalAc = nvl(TotalAc,0) + nvl(AFAAccount,0) + nvl(USDAc,0)  "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReportSPL Add OpBalConv Number(18,2)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReportSPL Add OPbal   Number(18,2)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReportSPL Set Opbal  = nvl((select sum(b.openingbalance)  from Accounts b Where b.openingdate <'" & dateString & "' and b.Actype in(110) and b.Currencycode ='AFN' and " & GetIsNullForSQL() & "(b.authorised,0)=0 and MWBReportSPL.branchcode = b.branchcode),0) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReportSPL Add DrAFA Number(18,2) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReportSPL Add CrAFA   Number(18,2) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReportSPL Add AFATotalBal Number(18,2) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReportSPL Add AFAConvTotalBal Number(18,2)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReportSPL Set DrAFA = nvl((Select Sum(b.Amount)  from DailyTransactions b Where b.Actype in(110) and b.crdr > 3 and b.Status = 0 and b.authorised = 1 and MWBReportSPL.branchcode = b.branchcode),0) "
                    ExecuteQuery(query, True, 180)

                    query = ""
                    query = query & " Update MWBReportSPL Set CrAFA = nvl((Select Sum(b.Amount)  from DailyTransactions b Where b.Actype in(110) and b.crdr < 4 and b.Status = 0 and b.authorised = 1 and MWBReportSPL.branchcode = b.branchcode),0) "
                    ExecuteQuery(query, True, 180)

                    query = ""
                    query = query & " Update MWBReportSPL Set AFATotalBal = " & GetIsNullForSQL() & "(Opbal,0) + " & GetIsNullForSQL() & "(CrAFA,0) - " & GetIsNullForSQL() & "(DrAFa,0) "
                    ExecuteQuery(query, True, 180)

                    query = ""
                    query = query & " update MWBReportSPL Set AFAConvTotalBal = (AFATotalBal/(" & Notquery & ")) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " update MWBReportSPL Set OpBalConv = (OpBal/(" & Notquery & ")) "
                    ExecuteQuery(query, True, 180)

                    query = ""
                    query = query & " Alter Table MWBReportSPL Add USDOPbal Number(18,2) "
                    ExecuteQuery(query, True, 180)

                    query = ""
                    query = query & " Alter Table MWBReportSPL Add  DrUSD Number(18,2)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReportSPL Add  CrUSD   Number(18,2) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWBReportSPL Add USDTotalBal Number(18,2)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReportSPL Set USDOpbal  = nvl((select sum(b.openingbalance) from Accounts b Where b.openingdate <'" & dateString & "' and b.Actype in(109) and b.Currencycode ='USD' and " & GetIsNullForSQL() & "(b.authorised,0)=0 and  MWBReportSPL.branchcode = b.branchcode),0) "
                    ExecuteQuery(query, True, 180)

                    query = ""
                    query = query & " Update MWBReportSPL Set DrUSD = nvl((Select Sum(b.Amount)  from DailyTransactions b Where b.Actype in(109) and b.crdr > 3 and b.Status = 0 and b.authorised = 1 and  MWBReportSPL.branchcode = b.branchcode),0) "
                    ExecuteQuery(query, True, 180)

                    query = ""
                    query = query & " Update MWBReportSPL Set CrUSD = nvl((Select Sum(b.Amount)  from DailyTransactions b Where b.Actype in(109) and b.crdr < 4 and b.Status = 0 and b.authorised = 1 and MWBReportSPL.branchcode = b.branchcode),0) "
                    ExecuteQuery(query, True, 180)

                    query = ""
                    query = query & " Update MWBReportSPL Set USDTotalBal = " & GetIsNullForSQL() & "(USDOpbal,0) + " & GetIsNullForSQL() & "(CrUSD,0) - " & GetIsNullForSQL() & "(DrUSD,0)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    ' Zeroes the remaining nulls in the listed MWBReportSPL columns, as on SQL
                    ' Server.
                    query = query & " Update MWBReportSPL set Opbal = 0 where opbal is null"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReportSPL set DRAFA = 0 where DRAFA is null"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReportSPL set CRAFA = 0 where CRAFA is null"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReportSPL set USDOpbal = 0 where USDOpbal is null"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReportSPL set DRUSD = 0 where DRUSD is null"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWBReportSPL set CRUSD = 0 where CRUSD is null"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    ' The bankingMethod range is also applied here on the joined rows, on top of
                    ' the seed filter.
                    query = query & " select 1 as Rep,cast(code as varchar2(50))+' '+ Name BranchName,m.* from MWBReport m,branchmaster b" & _
                    " where m.branchcode = b.code " & IIf(bankingMethod = 0, "", IIf(bankingMethod = 1, " and m.branchcode < 5001 ", " and m.branchcode > 5000 "))
                    query = query & " union all "
                    query = query & " select 2 as Rep,cast(code as varchar2(50))+' '+ Name BranchName,m.* from MWBReportSPL m,branchmaster b" & _
                    " where m.branchcode = b.code " & IIf(bankingMethod = 0, "", IIf(bankingMethod = 1, " and m.branchcode < 5001 ", " and m.branchcode > 5000 "))

                    ' Empty main rows end the method with blndata False, as in the other paths.
                    tDataSet = OpenDataTable(query, "", True)
                    If tDataSet.Rows.Count = 0 Then
                        blndata = False
                        Return Nothing
                    End If

                    sb.Length = 0

                    'MWDReportOver
                    query = ""
                    ' Seeds the per-branch count of base type 2, 3 and 6 accounts not in Status 9,
                    ' restricted by branchfil.
                    query = query & " create table MWDReportOver as  Select Branchcode ,Count(*) as TotalAc,0 NewAc  from Accounts where Basetype in(2,3,6) " & branchfil & " and Status <> 9 and " & GetIsNullForSQL() & "(authorised,0)=0 group by branchcode"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    ' NewAc counts same-day openings through the correlated subquery, with 0 where
                    ' a branch has none.
                    query = query & " Update MWDReportOver Set NewAc = nvl((Select Count(b.AcNo)  from Accounts b where b.Basetype in(2,3,6) and b.Openingdate ='" & dateString & "' and b.Status <> 9 and " & GetIsNullForSQL() & "(b.authorised,0)=0 and MWDReportOver.branchcode = b.branchcode),0) "
                    ExecuteQuery(query, True, 180)

                    query = ""
                    query = query & " alter Table MWDReportOver Add OLDBal Number(18,2)"
                    ExecuteQuery(query, True, 180)

                    query = ""
                    query = query & "  Update MWDReportOver Set OLDBal = nvl((Select a.Branchcode ,SUM(a.OpeningBalance * nvl(c.Notrate,1)   ) as Opbal from Accounts a,Currency C where a.currencycode = c.code   and a.Basetype in(2,3,6) and a.Status <> 9 and nvl  (a.authorised,0)=0 and  MWDReportOver.branchcode = b.branchcode ),0)/(select NotRate   from currency where code='usd')  "
                    ExecuteQuery(query, True, 180)

                    query = ""
                    query = query & " Alter Table MWDReportOver Add TodayBal Number(18,2)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWDReportOver set Todaybal = b.clbal /(select NotRate  from currency where code='usd') "
                    ExecuteQuery(query, True, 180)

                    query = ""
                    ' Adds outstanding deposit value to TodayBal: Depositamount + InterestAmount -
                    ' InterestPaid per deposit, converted through its currency rate and the USD
                    ' rate. Deposits count when they are not Status 9, or when they are Status 9
                    ' but closed after the report date.
                    query = query & " Update MWDReportOver set Todaybal = Todaybal + (Select sum(((" & GetIsNullForSQL() & "(dm.Depositamount,0) + " & GetIsNullForSQL() & "(dm.InterestAmount,0) - " & GetIsNullForSQL() & "(dm.InterestPaid,0)) * nvl(c.Notrate,1))/ ((select NotRate  from currency where code='usd')))"
                    query = query & " From Depositmaster dm,accounts a,currency c where dm.acno = a.acno and a.currencycode = c.code and " & GetIsNullForSQL() & "(a.authorised,0)=0 and (dm.Status <> 9 or (dm.Status = 9 and dm.Closingdate >'" & dateString & "')) and  MWDReportOver.branchcode = a.branchcode ) "
                    ExecuteQuery(query, True, 180)

                    query = ""
                    ' Count columns are Numeric(18,2) on this path.
                    query = query & " Alter Table MWDReportOver Add DrCashTot Numeric(18,2) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWDReportOver Add  CrCashTot Numeric(18,2) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    ' Cash counts use crdr 4 and 1, with the same exclusions as on SQL Server.
                    query = query & " Update MWDReportOver Set DrCashTot = nvl((Select  count(b.Auto) from DailyTransactions b Where b.crdr = 4 and b.Status = 0 and b.authorised = 1 and b.vouchertakenfrom <> 201 and b.vouchertype not in (1038,1065) and b.acno not in (select hoaccountnumber from branchhoaccounts) and b.acno not in (select imprestGLAc from branchhoaccounts) and  MWDReportOver.branchcode = b.branchcode),0) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWDReportOver Set CrCashTot = nvl((Select count(b.Auto)  from DailyTransactions b Where b.crdr = 1 and b.Status = 0 and b.authorised = 1 and b.vouchertakenfrom <> 201 and b.vouchertype not in (1038,1065) and b.acno not in (select hoaccountnumber from branchhoaccounts) and b.acno not in (select imprestGLAc from branchhoaccounts) and  MWDReportOver.branchcode = b.branchcode),0)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWDReportOver Add  CrTransferTot Numeric(18,2) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWDReportOver Add DrTransferTot Numeric(18,2)  "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    ' Transfer counts use crdr 6 and 3.
                    query = query & " Update MWDReportOver Set DrTransferTot = nvl((Select count(b.Auto)  from DailyTransactions b  Where b.crdr = 6 and b.Status = 0 and b.authorised = 1 and b.vouchertakenfrom <> 201 and b.vouchertype not in (1038,1065) and b.acno not in (select hoaccountnumber from branchhoaccounts) and b.acno not in (select imprestGLAc from branchhoaccounts) and MWDReportOver.branchcode = b.branchcode),0) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWDReportOver Set CrTransferTot = nvl((Select count(b.Auto)  from DailyTransactions b Where b.crdr = 3 and b.Status = 0 and b.authorised = 1 and b.vouchertakenfrom <> 201 and b.vouchertype not in (1038,1065) and b.acno not in (select hoaccountnumber from branchhoaccounts) and b.acno not in (select imprestGLAc from branchhoaccounts) and  MWDReportOver.branchcode = b.branchcode),0) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWDReportOver Add DrTot Numeric(18,2)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Alter Table MWDReportOver Add CrTot Numeric(18,2)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    ' CrTot and DrTot are filled by separate statements, each treating null as 0.
                    query = query & " Update MWDReportOver Set CrTot = " & GetIsNullForSQL() & "(CrTransferTot,0) + " & GetIsNullForSQL() & "(CrCashTot,0)"
                    ExecuteQuery(query, True, 180)
                    query = ""
                    query = query & " Update MWDReportOver Set DrTot = " & GetIsNullForSQL() & "(DrTransferTot,0) + " & GetIsNullForSQL() & "(DrCashTot,0) "
                    ExecuteQuery(query, True, 180)
                    query = ""
                    ' Same branch-labelled select with the Total column as on SQL Server.
                    query = query & " select cast(code as varchar2(50))+' '+ Name BranchName,m.*," & GetIsNullForSQL() & "(DrTot,0)+ " & GetIsNullForSQL() & "(CrTot,0) Total from MWDReportOver m,branchmaster b where m.branchcode = b.code order by branchcode"
                    dDataSet = OpenDataTable(query, "", True)
                Else

                    ' Oracle history read from MWBReportHistory and MWBReportSPLHistory, filtered
                    ' by range and trndate.
                    sb.Append(" select 1 as Rep,cast(code as varchar2(50))+' '+ Name BranchName,m.* from MWBReportHistory m,branchmaster b where m.branchcode = b.code " & IIf(bankingMethod = 0, "", IIf(bankingMethod = 1, " and m.branchcode < 5001 ", " and m.branchcode > 5000 ")) & " and trndate='" & dateString & "' ")
                    sb.Append(" union all")
                    sb.Append(" select 2 as Rep,cast(code as varchar2(50))+' '+ Name BranchName,m.* from MWBReportSPLHistory m,branchmaster b where m.branchcode = b.code " & IIf(bankingMethod = 0, "", IIf(bankingMethod = 1, " and m.branchcode < 5001 ", " and m.branchcode > 5000 ")) & " and trndate='" & dateString & "' ;")
                    tDataSet = OpenDataTable(sb.ToString, "", True)

                    ' No snapshot rows means no report.
                    If tDataSet.Rows.Count = 0 Then
                        blndata = False
                        Return Nothing
                    End If

                    sb.Length = 0

                    ' Subreport history rows come from MWDReportOverHistory with the same filters.
                    sb.Append(" select cast(code as varchar2(50))+' '+ Name BranchName,m.*," & GetIsNullForSQL() & "(DrTot,0)+ " & GetIsNullForSQL() & "(CrTot,0) Total from MWDReportOverHistory m,branchmaster b where m.branchcode = b.code " & IIf(bankingMethod = 0, "", IIf(bankingMethod = 1, " and m.branchcode < 5001 ", " and m.branchcode > 5000 ")) & " and trndate='" & dateString & "' order by branchcode;")
                    dDataSet = OpenDataTable(sb.ToString, "", True)
                End If


            End If

            ' The report is loaded only after both data tables exist. A load failure returns
            ' Nothing with blndata False.
            If cls.GetReport(ReportId.rptBranchWiseSplDep, RptFileTypeEnum.CustomizedServerReports, True) Then
                With cls.m_Report.ReportDefinition
                    ' The main report's first table receives the Rep 1 and Rep 2 rows.
                    cls.m_Report.Database.Tables(0).SetDataSource(tDataSet)

                    DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBankTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "" 'Not printed on the Top, Printed on Bordered Stationary
                    ' The title shows the report date with the month written out in full.
                    DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRptTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Daily Report As On " & pTrnDate.ToString("dd MMMM yyyy")
                    ' Assigning the Date to Text converts it with the current culture's default
                    ' date format.
                    DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtWorkingDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = workingdate
                    ' The header shows the user and terminal joined by a slash, for example
                    ' "teller1/3".
                    DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                    ' The AFN and USD column headings pair the report date with the currency code.
                    DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("AFN"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = prevmonth + " AFN "
                    DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("USD"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = prevmonth + " USD "
                    DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("TodayAfn"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = prevmonth
                    DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("TodayUsd"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = prevmonth
                    ' The previous-balance heading is the day before the report date, in
                    ' dd/MM/yyyy.
                    DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("TotalUsDPrevious"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = DateAdd(DateInterval.Day, -1, pTrnDate).ToString("dd/MM/yyyy")
                    DirectCast(.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("TotalUsDToday"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = prevmonth

                End With

            Else
                blndata = False
                Return Nothing
            End If

            ' The subreport gets dDataSet. This line runs only when the main report loaded,
            ' because the failure path has already returned.
            cls.m_Report.OpenSubreport("OverAllDepPosition.rpt").Database.Tables(0).SetDataSource(dDataSet)

            ' The subreport labels show the day before the report date and the report date itself.
            DirectCast(cls.m_Report.Subreports("OverAllDepPosition.rpt").ReportDefinition.ReportObjects.Item("SubPreviouDayBal"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = DateAdd(DateInterval.Day, -1, pTrnDate).ToString("dd/MM/yyyy")
            DirectCast(cls.m_Report.Subreports("OverAllDepPosition.rpt").ReportDefinition.ReportObjects.Item("SubTodayBal"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = prevmonth

            ' Reached only when the main rows were found and the report was bound, so the caller
            ' can rely on the returned document.
            blndata = True

            Return cls.m_Report

        Catch ex As Exception
            ' Any failure, including a SQL error part-way through a build, is passed to
            ' LANVOVEXError with the method name and gModuleName, and the exception it returns is
            ' thrown to the caller.
            Throw LANVOVEXError(ex, "GetDailyReportData", gModuleName, True)
        End Try

    End Function


#End Region

End Class
