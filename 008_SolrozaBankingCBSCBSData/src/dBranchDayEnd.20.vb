' Builds per-branch end-of-day summary tables in the database, archives them by date, and provides
' two branch lookups. GetDailyReportDataForDayEnd recreates the work tables MWBReport,
' MWBReportSPL and MWDReportOver from Accounts, DailyTransactions and the branch GL tables, using
' two long batches of SQL statements. It reads each batch's final result back, then replaces that
' date's rows in the matching history tables with copies of the work tables.
' GetPendingChequeBookRequest counts open RequestQueue rows, and GetCustSignPhotoNotRecd runs a
' stored procedure chosen by DBType; all three methods rethrow failures through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient

Partial Public Class dBranchDayEnd
    Inherits DataCommon

    ''' <summary>
    ''' Returns False only when the first batch's combined branch listing has no rows; in that case
    ''' MWDReportOver is never built and no history is written. The working date is compared two
    ''' ways: accounts opened before it form the existing base, and accounts opened exactly on it
    ''' are counted as new.
    ''' </summary>
    Public Function GetDailyReportDataForDayEnd(ByVal workingdate As Date) As Boolean
        Dim stsql As New System.Text.StringBuilder
        Dim rsData As DataTable
        Dim rs As DataTable
        Dim stDate As String
        ' Holds query text, not a value: it is embedded later as derived table a, so every update
        ' using it divides by the NotRate of the currency row with code usd.
        Dim currentNPR As String = ""

        ' Formatted once and placed inside single quotes in every date comparison of the first two
        ' batches.
        stDate = GetDateStringForSQL(workingdate, False)
        Try
            currentNPR = "select NotRate  from currency where code='usd'"
            ' The SELECT INTO statements below create these same three tables, and SELECT INTO
            ' fails when its target table already exists, so these calls come before either batch.
            DropTableExist("MWBReport", True)
            DropTableExist("MWBReportSPL", True)
            DropTableExist("MWDReportOver", True)

            'holds the data for MWB daily report
            stsql.Append("select branchcode , count(*) as TotalAc,0 afaAccount, 0 USDAc into MWBReport " & _
             "from Accounts Where openingdate <'" & stDate & "' and Actype in(112) " & _
             "and Currencycode ='AFN' and isnull(authorised,0)=0 group by branchcode; ")

            ' Only branches with type 112 AFN accounts opened before the date get a row from the
            ' SELECT INTO. Every later update joins on branchcode, so a branch having only type
            ' 111 USD accounts never appears here.
            stsql.Append("Update MWBReport Set TotalAc  = TotalAc + isnull(b.actotal,0) From MWBReport m ," & _
                         "(select branchcode , count(*) as Actotal from Accounts  Where openingdate <'" & stDate & _
                         "' and Actype in(111) and Currencycode ='USD' and isnull(authorised,0)=0 " & _
                         "group by branchcode) b where m.branchcode = b.branchcode;  ")

            ' Counts type 112 AFN accounts opened on the working date itself; branches with no
            ' match keep the 0 seeded by the SELECT INTO.
            stsql.Append("Update MWBReport Set afaAccount  = b.actotal  From MWBReport m ,(select branchcode , count(*) as Actotal " & _
                          "from Accounts where Currencycode ='AFN' and Actype in(112) and openingdate ='" & stDate & "' and isnull(authorised,0)=0 " & _
                          "Group by Branchcode) b where m.branchcode = b.branchcode;  ")

            ' Same as the previous step for type 111 USD accounts opened on the working date.
            stsql.Append(" Update MWBReport set USDAc = b.usdAccount from MWBReport m , (Select Branchcode,count(*) as usdAccount " & _
                            "from Accounts where Currencycode ='USD' and Actype in(111) and  " & _
                            "openingdate ='" & stDate & "' and isnull(authorised,0)=0 " & _
                            "Group by Branchcode ) b where m.Branchcode = b.branchcode; ")

            ' Folds the new-account counts into the total. Example: 10 older AFN and 3 older USD
            ' accounts give 13; with 2 new AFN and 1 new USD the total becomes 16.
            stsql.Append(" Update  MWBReport Set TotalAc = isnull(TotalAc,0) + isnull(AFAAccount,0) + isnull(USDAc,0) ; ")

            ' The SELECT INTO defined only the count columns, so each balance column is added with
            ' ALTER TABLE before the updates that fill it.
            stsql.Append(" Alter Table MWBReport Add OPbal   Money,OpBalConv Money;")
            stsql.Append(" Update MWBReport Set Opbal  = B.Opbal ")
            stsql.Append(" From MWBReport m ,(select branchcode , sum(openingbalance) as opbal from Accounts ")
            stsql.Append(" Where openingdate <'" & stDate & "' and Actype in(112) and Currencycode ='AFN' and isnull(authorised,0)=0 group by branchcode) b where m.branchcode = b.branchcode;")
            stsql.Append(" Alter Table MWBReport Add DrAFA Money , CrAFA   Money  , AFATotalBal money,AFAConvTotalBal money;")
            ' Rows with crdr above 3 are summed as debits and rows below 4 as credits, so each
            ' transaction row with a crdr value lands on exactly one side. Only rows with Status 0
            ' and authorised 1 count.
            stsql.Append(" Update MWBReport Set DrAFA = b.DrBal " & _
                         "From MWBReport m , (Select branchcode , Sum(Amount) as DrBal from DailyTransactions " & _
                         "Where Actype in(112) and crdr > 3 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode;")
            stsql.Append(" Update MWBReport Set CrAFA = b.CrBal From MWBReport m " & _
                         ", (Select branchcode , Sum(Amount) as CrBal from DailyTransactions " & _
                         "Where Actype in(112) and crdr < 4 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode;")
            ' Example: opening 5000, credits 700, debits 200 give 5500. The isnull calls let a
            ' branch with no transactions keep its opening balance rather than turn null.
            stsql.Append(" Update MWBReport Set AFATotalBal = isnull(Opbal,0) + isnull(CrAFA,0) - isnull(DrAFa,0) ;")
            ' Example: AFATotalBal 5500 with a usd NotRate of 55 gives 100. If the currency table
            ' has no usd row, derived table a is empty and no row is updated. A null OpBal stays
            ' null in OpBalConv.
            stsql.Append(" update MWBReport Set AFAConvTotalBal = (AFATotalBal/a.NotRate),OpBalConv = (OpBal/a.NotRate) from (" & currentNPR & ") a ; ")

            ' The USD block repeats the AFN steps for type 111 accounts, but it has no
            ' converted-total column.
            stsql.Append(" Alter Table MWBReport Add " & _
                            "USDOPbal Money , DrUSD Money , CrUSD   Money  , USDTotalBal money;")
            stsql.Append(" Update MWBReport Set USDOpbal  = B.Opbal " & _
                         "From MWBReport m ,(select branchcode , sum(openingbalance) as opbal from Accounts " & _
                         "Where openingdate <'" & stDate & "' and Actype in(111) and Currencycode ='USD' and isnull(authorised,0)=0 " & _
                         "group by branchcode) b where m.branchcode = b.branchcode;")
            stsql.Append(" Update MWBReport Set DrUSD = b.DrBal From MWBReport m " & _
                         ", (Select branchcode , Sum(Amount) as DrBal from DailyTransactions " & _
                         "Where Actype in(111) and crdr > 3 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode;")
            stsql.Append(" Update MWBReport Set CrUSD = b.CrBal From MWBReport m " & _
                         ", (Select branchcode , Sum(Amount) as CrBal from DailyTransactions " & _
                         "Where Actype in(111) and crdr < 4 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode;")
            ' Same formula as AFATotalBal, using the USD columns.
            stsql.Append(" Update MWBReport Set USDTotalBal = isnull(USDOpbal,0) + isnull(CrUSD,0) - isnull(DrUSD,0) ;")

            'MWBReportSPL
            stsql.Append(" Select Branchcode,count(*) as TotalAc ,0 afaAccount, 0 USDAc into MWBReportSPL " & _
                          " from Accounts  Where openingdate <'" & stDate & "' and Actype in(110) and Currencycode ='AFN' and isnull(authorised,0)=0 group by branchcode; ")

            ' MWBReportSPL follows the MWBReport pattern with type 110 for AFN and type 109 for
            ' USD. Again, only branches seeded from type 110 accounts get a row.
            stsql.Append(" Update MWBReportSPL Set TotalAc  = isnull(TotalAc,0) + isnull(b.actotal,0) From MWBReportSPL m ,(select branchcode , count(*) as Actotal from Accounts  Where openingdate <'" & stDate & "' and Actype in(109) and Currencycode ='USD' and isnull(authorised,0)=0 group by branchcode) b where m.branchcode = b.branchcode ; ")

            ' This step and the next run in the opposite order from the MWBReport block. They are
            ' independent, so the order does not change the results.
            stsql.Append(" Update MWBReportSPL set USDAc = b.usdAccount from MWBReportSPL m , " & _
                          "(Select Branchcode,count(*) as usdAccount from Accounts where Currencycode ='USD' " & _
                          "and Actype in(109) and openingdate ='" & stDate & "' and isnull(authorised,0)=0 Group by Branchcode ) b " & _
                          " where m.Branchcode = b.branchcode; ")
            stsql.Append(" Update MWBReportSPL set afaAccount = b.afaAccount from MWBReportSPL m , " & _
                         "(Select Branchcode,count(*) as afaAccount from Accounts where Currencycode ='AFN' " & _
                         "and Actype in(110) and openingdate ='" & stDate & "' and isnull(authorised,0)=0 Group by Branchcode) b " & _
                         " where m.Branchcode = b.branchcode; ")

            ' Must run after both new-account counts are set, or the new accounts would be missing
            ' from TotalAc.
            stsql.Append(" Update  MWBReportSPL Set TotalAc = isnull(TotalAc,0) + isnull(AFAAccount,0) + isnull(USDAc,0) ; ")

            'calculate the balance of spl
            stsql.Append(" Alter Table MWBReportSPL Add OPbal   Money,OpBalConv Money;")
            stsql.Append(" Update MWBReportSPL Set Opbal  = B.Opbal " & _
                        "From MWBReportSPL m ,(select branchcode , sum(openingbalance) as opbal from Accounts " & _
                        "Where openingdate <'" & stDate & "' and Actype in(110) and Currencycode ='AFN' and isnull(authorised,0)=0 " & _
                        "group by branchcode) b where m.branchcode = b.branchcode;")
            stsql.Append(" Alter Table MWBReportSPL Add DrAFA Money , CrAFA   Money  , AFATotalBal money,AFAConvTotalBal money;")
            stsql.Append(" Update MWBReportSPL Set DrAFA = b.DrBal " & _
                        "From MWBReportSPL m , (Select branchcode , Sum(Amount) as DrBal from DailyTransactions " & _
                        "Where Actype in(110) and crdr > 3 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode;")
            stsql.Append(" Update MWBReportSPL Set CrAFA = b.CrBal From MWBReportSPL m " & _
                        ", (Select branchcode , Sum(Amount) as CrBal from DailyTransactions " & _
                        "Where Actype in(110) and crdr < 4 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode;")
            stsql.Append(" Update MWBReportSPL Set AFATotalBal = isnull(Opbal,0) + isnull(CrAFA,0) - isnull(DrAFa,0) ;")
            ' Uses the same usd NotRate division as the MWBReport block.
            stsql.Append(" update MWBReportSPL Set AFAConvTotalBal = (AFATotalBal/a.NotRate),OpBalConv = (OpBal/a.NotRate) from (" & currentNPR & ") a;")

            stsql.Append(" Alter Table MWBReportSPL Add " & _
                            "USDOPbal Money , DrUSD Money , CrUSD   Money  , USDTotalBal money;")
            stsql.Append(" Update MWBReportSPL Set USDOpbal  = B.Opbal From MWBReportSPL m ,(select branchcode , sum(openingbalance) as opbal from Accounts Where openingdate <'" & stDate & "' and Actype in(109) and Currencycode ='USD' and isnull(authorised,0)=0 group by branchcode) b where m.branchcode = b.branchcode;")
            stsql.Append(" Update MWBReportSPL Set DrUSD = b.DrBal From MWBReportSPL m " & _
                        ", (Select branchcode , Sum(Amount) as DrBal from DailyTransactions Where Actype in(109) and crdr > 3 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode ;")
            stsql.Append(" Update MWBReportSPL Set CrUSD = b.CrBal From MWBReportSPL m " & _
                        ", (Select branchcode , Sum(Amount) as CrBal from DailyTransactions Where Actype in(109) and crdr < 4 and Status = 0 and authorised = 1 group by branchcode) b where m.branchcode = b.branchcode;")
            stsql.Append(" Update MWBReportSPL Set USDTotalBal = isnull(USDOpbal,0) + isnull(CrUSD,0) - isnull(DrUSD,0);")

            ' Nulls are replaced with 0 only in MWBReportSPL. MWBReport rows for branches without
            ' transactions therefore still carry nulls in the same columns.
            stsql.Append(" Update MWBReportSPL set Opbal = 0 where opbal is null;Update MWBReportSPL set DRAFA = 0 where DRAFA is null;")
            stsql.Append(" Update MWBReportSPL set CRAFA = 0 where CRAFA is null;Update MWBReportSPL set USDOpbal = 0 where USDOpbal is null;")
            stsql.Append(" Update MWBReportSPL set DRUSD = 0 where DRUSD is null;Update MWBReportSPL set CRUSD = 0 where CRUSD is null;")

            ' UNION ALL matches columns by position, so m.* from both tables lines up only because
            ' both were built with identical columns in identical order. Rep tags the source table
            ' (1 or 2). The inner join drops branches missing from branchmaster. BranchName joins
            ' code and name, e.g. code 12 and name Main give 12 Main.
            stsql.Append(" select 1 as Rep,cast(code as varchar)+' '+ Name BranchName,m.* from MWBReport m,branchmaster b where m.branchcode = b.code ")
            stsql.Append(" union all")
            stsql.Append(" select 2 as Rep,cast(code as varchar)+' '+ Name BranchName,m.* from MWBReportSPL m,branchmaster b where m.branchcode = b.code order by rep,branchcode;")

            ' The whole first batch, from the table creation to the final select, runs in this
            ' single call.
            rs = OpenDataTable(stsql.ToString, "", True)

            ' Leaves the freshly built MWBReport and MWBReportSPL in place but stops before the
            ' MWD step and the history writes.
            If rs.Rows.Count = 0 Then
                Return False
            End If

            ' Clears the builder so the next batch starts empty.
            stsql.Length = 0
            'Daily Report Over
            'This will hold the data for MWD Report
            stsql.Append(" Select Branchcode ,Count(*) as TotalAc,0 NewAc Into MWDReportOver from Accounts where Basetype in(2,3,6) and actype not in(select code from accounttype where subtypeind=2) " & _
                         "and Status <> 9 and isnull(authorised,0)=0 group by branchcode;")

            ' Uses the same filters as the seeding SELECT INTO (base types 2, 3 and 6, no
            ' subtypeind 2 account types, Status not 9), restricted to accounts opened on the
            ' working date.
            stsql.Append(" Update MWDReportOver Set NewAc = b.NewAc From MWDReportOver  M ,(Select Branchcode ,Count(*) as NewAc from Accounts " & _
                         "where Basetype in(2,3,6) and actype not in(select code from accounttype where subtypeind=2) and Openingdate ='" & stDate & "' and Status <> 9 and isnull(authorised,0)=0 group by branchcode) B " & _
                         "where m.branchcode = b.branchcode;")
            stsql.Append(" alter Table MWDReportOver Add OLDBal money;")
            ' Each branchglpl opening balance is multiplied by its account currency's NotRate (1
            ' when null) and summed per branchglpl branch, then divided by the usd NotRate.
            ' Example: 550 at a null rate plus 10 at rate 55 sum to 1100, and 1100 / 55 gives 20.
            stsql.Append(" Update MWDReportOver Set OLDBal = b.Opbal/(select NotRate  from currency where code='usd') From MWDReportOver  M ,(Select g.Branchcode ,SUM(isnull(g.OpeningBalance,0) * isnull(c.Notrate,1) ) as Opbal " & _
                         " from Accounts a,Currency C , branchglpl g where a.currencycode = c.code and a.Status <> 9 and a.acno = g.acno and a.acno in(select GLaccountnumber " & _
                         "from accounttype where  Basetype in(2,3,6)) and ISNULL(a.authorised,0)=0" & _
                         " group by g.branchcode ) b where m.branchcode = b.branchcode;")

            stsql.Append(" Alter Table MWDReportOver Add TodayBal Money;")
            ' Same conversion as OLDBal but with closingbalance; a null sum becomes 0 before the
            ' division.
            stsql.Append(" Update MWDReportOver set Todaybal = (isnull(b.clbal,0) / (select NotRate  from currency where code='usd')) from MWDReportOver m " & _
                         ", (Select g.Branchcode , Sum(isnull(g.closingbalance,0) * isnull(c.Notrate,1)) as clbal  " & _
                         "From accounts a,currency c , branchglpl g Where a.currencycode = c.code and a.acno = g.acno " & _
                         "and a.acno in(select GLaccountnumber from accounttype where  Basetype in(2,3,6)) and a.Status <> 9 " & _
                         "and ISNULL(a.authorised,0)=0 " & _
                         "Group by g.Branchcode) b Where M.branchcode = b.branchcode;")

            ' These columns hold counts of transactions (count of Auto), not amounts, hence int.
            ' Cash debits use crdr 4 and cash credits crdr 1. Rows are excluded when
            ' vouchertakenfrom is 201, vouchertype is 1038 or 1065, or the account is a
            ' head-office or imprest account in branchhoaccounts.
            stsql.Append(" Alter Table MWDReportOver Add DrCashTot int , CrCashTot int;")
            stsql.Append(" Update MWDReportOver Set DrCashTot = b.DrCash From MWDReportOver m , (Select branchcode , count(Auto) as DrCash " & _
                            "from DailyTransactions Where crdr = 4 and Status = 0 and authorised = 1 and vouchertakenfrom <> 201 and vouchertype not in (1038,1065)  and acno not in " & _
                            "(select hoaccountnumber from branchhoaccounts) and acno not in (select imprestGLAc from branchhoaccounts) group by branchcode) b where m.branchcode = b.branchcode;")

            stsql.Append(" Update MWDReportOver Set CrCashTot = b.CrCash From MWDReportOver m , (Select branchcode , count(Auto) as CrCash " & _
                        "from DailyTransactions Where crdr = 1 and Status = 0 and authorised = 1 and vouchertakenfrom <> 201 and vouchertype not in (1038,1065) and acno not in " & _
                        "(select hoaccountnumber from branchhoaccounts) and acno not in (select imprestGLAc from branchhoaccounts) group by branchcode) b where m.branchcode = b.branchcode;")

            ' Transfers use crdr 6 for debits and crdr 3 for credits, with the same exclusions as
            ' the cash counts.
            stsql.Append(" Alter Table MWDReportOver Add DrTransferTot int , CrTransferTot int ;")
            stsql.Append(" Update MWDReportOver Set DrTransferTot = b.DrTransfer From MWDReportOver m , (Select branchcode , count(Auto) as DrTransfer " & _
                         "from DailyTransactions  Where crdr = 6 and Status = 0 and authorised = 1 and vouchertakenfrom <> 201 and vouchertype not in (1038,1065) and acno not in (select hoaccountnumber from branchhoaccounts)" & _
                         " and acno not in (select imprestGLAc from branchhoaccounts) group by branchcode) b where m.branchcode = b.branchcode; ")
            stsql.Append(" Update MWDReportOver Set CrTransferTot = b.CrTransfer From MWDReportOver m , (Select branchcode , count(Auto) as CrTransfer " & _
                        "from DailyTransactions Where crdr = 3 and Status = 0 and authorised = 1 and vouchertakenfrom <> 201 and vouchertype not in (1038,1065) and acno not in " & _
                        "(select hoaccountnumber from branchhoaccounts) and acno not in (select imprestGLAc from branchhoaccounts) group by branchcode) b where m.branchcode = b.branchcode;")

            stsql.Append(" Alter Table MWDReportOver Add DrTot int, CrTot int;")
            ' Example: 4 transfer debits and no cash debits (null) give a DrTot of 4.
            stsql.Append(" Update MWDReportOver Set DrTot = isnull(DrTransferTot,0) + isnull(DrCashTot,0) ,CrTot = isnull(CrTransferTot,0) + isnull(CrCashTot,0);")

            ' Total adds debit and credit counts, e.g. DrTot 4 and CrTot 7 give 11.
            stsql.Append(" select cast(code as varchar)+' '+ Name BranchName,m.*,isnull(DrTot,0)+ isnull(CrTot,0) Total from MWDReportOver m,branchmaster b where m.branchcode = b.code order by branchcode;")

            ' Runs the whole second batch in one call.
            rsData = OpenDataTable(stsql.ToString, "", True)

            'Insert into History Table
            stsql.Length = 0
            ' Removes any rows already archived for this date, so running day end again for the
            ' same date replaces the history instead of adding duplicates.
            stsql.Append("delete from MWBReportHistory where trndate='" & GetDateStringForSQL(workingdate, False) & "'")
            ExecuteQuery(stsql.ToString, True, 180)
            stsql.Length = 0
            stsql.Append("delete from MWBReportSPLHistory where trndate='" & GetDateStringForSQL(workingdate, False) & "'")
            ExecuteQuery(stsql.ToString, True, 180)
            stsql.Length = 0
            stsql.Append("delete from MWDReportOverHistory where trndate='" & GetDateStringForSQL(workingdate, False) & "'")
            ExecuteQuery(stsql.ToString, True, 180)

            stsql.Length = 0

            stsql.Append("delete from MWBReportHistory where trndate='" & GetDateStringForSQL(workingdate, False) & "'")
            ExecuteQuery(stsql.ToString, True, 180)
            stsql.Length = 0
            stsql.Append("delete from MWBReportSPLHistory where trndate='" & GetDateStringForSQL(workingdate, False) & "'")
            ExecuteQuery(stsql.ToString, True, 180)
            stsql.Length = 0
            stsql.Append("delete from MWDReportOverHistory where trndate='" & GetDateStringForSQL(workingdate, False) & "'")
            ExecuteQuery(stsql.ToString, True, 180)

            stsql.Length = 0

            ' SELECT * appends TrnDate after the work-table columns. Each history table must
            ' therefore have the same columns in the same order, followed by the date column. The
            ' three inserts run together in one call.
            stsql.Append("insert into MWBReportHistory select *,'" & GetDateStringForSQL(workingdate, False) & "' TrnDate from MWBReport;")
            stsql.Append("insert into MWBReportSPLHistory select *,'" & GetDateStringForSQL(workingdate, False) & "' TrnDate from MWBReportSPL;")

            stsql.Append("insert into MWDReportOverHistory select *,'" & GetDateStringForSQL(workingdate, False) & "' TrnDate from MWDReportOver;")

            ExecuteQuery(stsql.ToString, True, 180)

            ' Reached only after both batches and the history copy have completed without an
            ' exception.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDailyReportDataForDayEnd", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Counts RequestQueue rows for the branch whose Status is 0 or null. The null-check function
    ''' name comes from GetIsNullForSQL and is placed in front of the (Status,0) arguments. A DBNull
    ''' result is returned as 0.
    ''' </summary>
    Public Function GetPendingChequeBookRequest(ByVal lgBranchId As Integer, ByVal pDate As Date) As Integer
        Dim PQueue As Object
        Dim sSql As String
        Try
            If pDate = Date.MinValue Then pDate = CDate(GetWorkingDate(lgBranchId))
            sSql = " Select Count(*) From RequestQueue  Where " & GetIsNullForSQL() & "(Status,0) = 0 " & _
                   " And BranchCode = " & CStr(lgBranchId)
            PQueue = ExecuteScalar(sSql, True)
            If IsDBNull(PQueue) Then
                Return 0
            End If
            Return CType(PQueue, Integer)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingTellerToTellerAck", gModuleName, True)
        End Try
    End Function

    Public Function GetCustSignPhotoNotRecd(ByVal mvrReportFor As Date, ByVal mBranchCode As Integer) As System.Data.DataTable
        Dim dtCustSignPhoto As System.Data.DataTable = Nothing
        Dim strTableName As String = ""
        Dim lcOpCommand As Data.OracleClient.OracleCommand = Nothing
        Dim lsStoredProcName As String
        Try
            ' Builds a table name for the procedure from the 12-hour clock time and a random
            ' number from 0 to 999. Example: 03:15:42 with Rnd 0.4567 gives tmpSign031542456.
            strTableName = "tmpSign" & Now.ToString("hhmmss") & Microsoft.VisualBasic.Int(Rnd() * 1000)


            ' The Oracle path passes arguments through an OracleCommand and reads the rows from
            ' the io_cv1 output cursor. The same branch code is passed as both the from and the to
            ' branch.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                lsStoredProcName = "VSTL_REPEXCPSignPhotoNotRecvd"
                lcOpCommand = New Data.OracleClient.OracleCommand
                lcOpCommand.Parameters.Add("P_TemTable", OracleClient.OracleType.VarChar).Value = strTableName
                lcOpCommand.Parameters.Add("p_WorkingDate", OracleClient.OracleType.DateTime).Value = mvrReportFor
                lcOpCommand.Parameters.Add("p_branchcode", OracleClient.OracleType.Number).Value = mBranchCode
                lcOpCommand.Parameters.Add("p_tobranchcode", OracleClient.OracleType.Number).Value = mBranchCode
                lcOpCommand.Parameters.Add("io_cv1", OracleClient.OracleType.Cursor).Direction = ParameterDirection.Output
                dtCustSignPhoto = OpenDataTableWithSP_Oracle(lsStoredProcName, lcOpCommand, 0)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' Dim lspPAram(4) makes five slots, 0 through 4: four inputs plus a return-value
                ' parameter, with the branch code again used for both branch arguments.
                Dim lspPAram(4) As SqlClient.SqlParameter
                lspPAram(0) = GetDBParameterWithoutCMD("@TemTable", System.Data.DbType.String, strTableName, ParameterDirection.Input)
                lspPAram(1) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                lspPAram(2) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                lspPAram(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                lspPAram(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                dtCustSignPhoto = OpenDataTableWithStoredProc("VSTL_REPEXCPSignaturesPhotoNotRecevied", lspPAram, False, 0, True)
            End If

            ' If DBType is neither Oracle nor SQL Server, no procedure runs and Nothing is
            ' returned.
            Return dtCustSignPhoto
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustSignPhotoNotRecd", gModuleName, True)
        End Try
    End Function

End Class
