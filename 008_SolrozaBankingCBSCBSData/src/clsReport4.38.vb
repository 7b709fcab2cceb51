' Builds a Crystal cash credit register for the limit accounts of one branch, filtered by account
' number, account type, security nature and a date range. GetCreditCashReg first stages one row
' per account in a table named after the terminal, using a single SELECT written separately for
' Oracle and SQL Server. It then fills each row's Product and AvgBal, reads the staged rows back,
' and adds each account's list of stock months. Joint names, insurance, surety and mortgage rows
' are loaded into separate tables for the subreports. The staging table has to exist before the
' key, the per-account loop and the re-read, and the Finally block drops it.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums


Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns the loaded report document, or Nothing with blnData set to False when the report
    ''' file cannot be loaded or the staged query gives no rows. Every From/To pair is used with
    ''' BETWEEN, so both ends are included. mworkingdate picks the transaction table and appears in
    ''' the title. terminalid makes the work-table names unique for each terminal.
    ''' </summary>
    Public Function GetCreditCashReg(ByRef blnData As Boolean, ByVal FSecNature As Integer, ByVal TsecNature As Integer, _
            ByVal FsecName As String, ByVal TsecName As String, ByVal FromACNo As Double, _
            ByVal ToACNo As Double, ByVal FromDate As Date, ByVal ToDate As Date, _
            ByVal FACtype As Integer, ByVal TACtype As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument


        Dim i As Integer
        Dim STR As String
        ' tblData first holds the staged rows being edited and is later replaced by the re-read
        ' copy that is bound to the main report.
        Dim tblData As New DataTable() : Dim tmpTable As DataTable
        Dim product As Decimal
        Dim rptClass As clsCallReport
        Dim cmd As OracleCommand
        Dim dbParamater() As SqlParameter
        Dim J As Integer
        Dim tblMain As DataTable = New DataTable
        Dim tblJointNames As DataTable = New DataTable
        Dim tblInsurance As DataTable = New DataTable
        rptClass = New clsCallReport
        ' The name stays empty until GetReport succeeds, so the Finally block drops nothing when
        ' the report never loaded.
        Dim tablename As String = ""
        Dim tmptable1 As DataTable = New DataTable
        Dim stockstr As String
        Dim strjointnames As String
        Dim strsurety As String
        Dim strmortgage As String
        Dim SubmittedStock As String = String.Empty
        Dim mtype As String
        Dim strInsurance As String = String.Empty
        Dim tmptableSurety As DataTable = New DataTable
        Dim tmptableMortgage As DataTable = New DataTable
        Dim tblInsuranceDetail As DataTable = New DataTable
        Dim STR1 As String
        Try
            ' 9177 selects the report layout that clsCallReport loads. Every later step writes
            ' into rptClass.m_Report, so nothing runs when loading fails.
            If rptClass.GetReport(9177, EnumClass.RptFileTypeEnum.FILE_RPT, True) = True Then

                ' raHeader is passed empty to both GetSubQueryForLang calls that build the
                ' SecurityNature and LimitNature joins.
                Dim raHeader As String = ""
                ' On SQL Server the # prefix makes a session-local temp table. On Oracle the name
                ' is an ordinary table, so the terminal id suffix is the only thing that keeps two
                ' terminals apart.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    tablename = "tmpCrCashReg" & terminalid.ToString
                Else
                    tablename = "#tmpCrCashReg" & terminalid.ToString
                End If
                ' This removes a table left over from an earlier run on the same terminal, because
                ' the CREATE TABLE or SELECT INTO below fails if the name already exists.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    DeleteDummyTable(tablename)
                Else
                    DropTempTableExist(tablename, False)
                End If

                ' The table for credits defaults to MonthlyTransactions. For a range from the 1st
                ' to the 20th of one month, with the working date on the 25th, the month table
                ' from GetTrnMonthTableName is used. When FromDate equals the working date the
                ' first test fails and MonthlyTransactions stays.
                mtype = "MonthlyTransactions"
                If FromDate <> mworkingdate And FromDate.Month = ToDate.Month And FromDate.Year = ToDate.Year Then
                    mtype = GetTrnMonthTableName(FromDate, True)

                End If
                ' A range that crosses months always reads MonthlyTransactions, even if the first
                ' test picked a month table.
                If FromDate.Month <> ToDate.Month Then
                    mtype = "MonthlyTransactions"
                End If
                ' This test runs last, so a single-day report on the working date always reads
                ' DailyTransactions.
                If FromDate = ToDate And FromDate = mworkingdate Then
                    mtype = "DailyTransactions"
                End If


                ' Oracle creates the staging table straight from the SELECT. Only limit number 1
                ' with TodAtInt null or 0 is joined. Stock figures come from the StockTransaction
                ' row at the latest TrnDate with BookDebts set. Crtotal adds the chosen table's
                ' credits to the DailyTransactions credits on ToDate. The "1 = 0" clause removes
                ' that second part when the chosen table is already DailyTransactions, so those
                ' rows are not counted twice.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    STR = "Create Table " & tablename & " as " & _
                            "SELECT A.BranchCode, A.Acno, A.Actype, A.BaseType, A.CustomerNumber, " & _
                            "A.Name, A.OpeningDate, Cust.Name AS CustomerName, Cust.ShortName, " & _
                            " nvl(LA.Amount, 0) AS Amount, LA.SanctionDate, LA.DrawingPower, LA.InspDate," & _
                            " SecurityNature.Descr AS SecNature, Cust.Office, " & _
                            " Cust.Resaddress1 as Officeaddress1, Cust.Resaddress2 as Officeaddress2, " & _
                            "Cust.Resaddress3 as Officeaddress3,Cust.ResPin as offpin, " & _
                            " Cust.Rescity as offcity, Cust.ResPhone1 as offphone1, " & _
                            "Cust.Resphone2 as  offphone2, Cust.OffFax, LA.RenewalDate AS DueDate, " & _
                            " LimitNature.descr AS LimitNature, AT.AlphaCode AS ACTypeName,AT.AccountName, " & _
                            "am.clearbalance ,am.crturnover, La.Renewaldate " & _
                            " ,st.trndate as trndate " & _
                            ", st.stockvalue as stockvalue " & _
                            " , st.stockdate as stockdate " & _
                            ", st.bookdebts as bookdebts " & _
                            ", owr.amount as  TotalOutward " & _
                            ", iwr.amount as TotalInward " & _
                            " , owr.NoOfRec as NoOutward " & _
                            " , iwr.NoOfRec as NoInward, Lanvovex_MonthsBetween('" & GetDateStringForSQL(FromDate, False) & "',to_date('" & GetDateStringForSQL(ToDate, False) & "')+ 1) as StockMonTotal," & _
                            "  NoSub.StockSubmitted as  StockNotSubmitted " & _
                               ", ' ' as MonStock ,cast(0 as number) as Product , cast(0 as number) as AvgBal, " & _
                            " a.CurrencyCode ,SecurityNature.Descr as SecurityNature" & _
                            ", amt.amount  as Crtotal ,bal.noofrec as AcCrNoDay, ins.insuranceamount , ins1.renewaldate as InsuranceDate " & _
                            "FROM " & _
                                " Accounts A " & _
                                "left Outer join (select a.acno, Lanvovex_MonthsBetween('" & GetDateStringForSQL(FromDate, False) & "',to_date('" & GetDateStringForSQL(ToDate, False) & "') + 1 )- count(s.trndate) as  StockSubmitted from StockTransaction s ,Accounts a " & _
                               "where s.BookDebts is not null and s.acno=a.acno " & _
                               "and s.TrnDate Between '" & GetDateStringForSQL(FromDate, False) & " ' and '" & GetDateStringForSQL(ToDate, False) & "' Group " & _
                               " by a.acno ) NoSub " & _
                               "on nosub.acno = a.acno " & _
                               " left outer join (Select * From StockTransaction st where bookdebts is not null " & _
                               " and Acno Between " & FromACNo & " and " & ToACNo & " and TrnDate  = (Select Max(TrnDate) From StockTransaction where " & _
                               "Acno = st.acno and bookdebts is not null)) st on st.acno = a.acno " & _
                               "left  outer join (Select Acno, nvl(sum(Amount),0) " & _
                               "as Amount From (select Acno , nvl(Sum(nvl(Amount,0)),0) as Amount  " & _
                               "from " & mtype & " m  where m.TrnDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "'" & _
                               " and m.acno between " & FromACNo & " and " & ToACNo & " and m.crdr < 4 " & _
                               " and m.status = 0 and m.authorised = 1 and m.type < 26 and m.BranchCode = " & mbranchcode & _
                               " group by acno union all  " & _
                               " select Acno, nvl(Sum(nvl(Amount,0)),0) as Amount from DailyTransactions m  where m.TrnDate between '" & GetDateStringForSQL(ToDate, False) & "'  and '" & GetDateStringForSQL(ToDate, False) & "'" & IIf(mtype = "DailyTransactions", " and 1 = 0", "") & _
                               " and m.acno between " & FromACNo & " and " & ToACNo & " and m.crdr < 4 and m.status = 0 and m.authorised = 1 and m.type < 26 and m.BranchCode = " & mbranchcode & " group by acno)a" & _
                               " group by acno) amt on amt.acno = a.acno" & _
                               " left outer join (select Acno, nvl(sum(amount),0) as Amount, nvl(Count(amount),0)  as NoOfRec from OutwardReturn " & _
                               "where Acno Between " & FromACNo & " and " & ToACNo & " and TrnDate Between '" & GetDateStringForSQL(FromDate, False) & "' And '" & GetDateStringForSQL(ToDate, False) & "' group by acno) owr" & _
                               " on owr.acno = a.acno" & _
                               " Left outer join (select Acno, nvl(sum(amount),0) as Amount, nvl(Count(amount),0) as NoOfRec from InwardReturn where  TrnDate Between '" & GetDateStringForSQL(FromDate, False) & "' And '" & ToDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                               "And Acno between " & FromACNo & " and " & ToACNo & " group by acno) iwr" & _
                               " on  iwr.acno = a.acno" & _
                            " left outer join (Select Acno, nvl(count(*),0) as NoOfRec From Balances where Acno Between " & FromACNo & " And " & ToACNo & " And Trndate Between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' and ClosingBalance >=0 and branchCode = " & mbranchcode & _
                            " group by acno) bal on bal.acno = a.acno " & _
                            " Left Outer Join (select Acno, InsuranceAmount from insurancemaster im where Acno between " & FromACNo & " and " & ToACNo & " and InsuranceDate =(Select Max(InsuranceDate) From Insurancemaster where im.acno  = acno)) ins on ins.acno =a.acno Left Outer Join (select Acno, renewaldate from insurancemaster im where Acno between " & FromACNo & " and " & ToACNo & " and renewaldate =(Select Max(renewaldate) From  Insurancemaster where im.acno = acno)) " & _
                            " ins1 on ins1.acno =a.acno " & _
                            "INNER JOIN Customer Cust ON A.CustomerNumber = Cust.Code " & _
                            " inner join accountmaster am on  a.acno=am.acno and a.branchcode=am.branchcode" & _
                            " INNER JOIN LimitAccount LA ON A.BranchCode = LA.Branchcode " & _
                            "AND A.Acno = LA.AcNo " & _
                            " INNER JOIN " & GetSubQueryForLang("SecurityNature", raHeader) & " on LA.securitycode = SecurityNature.code " & _
                            " Inner JOIN " & GetSubQueryForLang("LimitNature", raHeader) & " on LA.LimitNature = LimitNature.code " & _
                            "  Inner Join AccountType AT ON A.Actype = AT.Code AND A.BaseType = AT.BaseType " & _
                          "where a.acno between " & FromACNo & " and " & ToACNo & " and a.branchcode = " & mbranchcode & " and a.actype between " & FACtype & "" & _
                          " and " & TACtype & " And nvl(A.status, 0) <> 9  and SecurityNature.code between " & FSecNature & " and " & TsecNature & " and la.limitnumber=1 and nvl(la.TodAtInt,0) = 0 " & _
                          " order by a.acno "
                Else
                    ' The SQL Server form computes the per-account figures with correlated
                    ' subqueries instead of joins. The limit row used is the lowest limitnumber
                    ' with status other than 9 and TodAtInt null or 0. StockMonTotal is the month
                    ' count from FromDate to the day after ToDate: a range from the 1st of one
                    ' month to the last day of the third month gives 3. StockNotSubmitted
                    ' subtracts the stock rows with BookDebts in the range, so 3 months with 2
                    ' rows gives 1. Accounts with no such rows get null.
                    STR = " SELECT A.BranchCode, A.Acno, A.Actype, A.BaseType, A.CustomerNumber, " & _
                    "A.Name, A.OpeningDate, Cust.Name AS CustomerName, Cust.ShortName, " & _
                    " ISNULL(LA.Amount, 0) AS Amount, LA.SanctionDate, LA.DrawingPower, LA.InspDate," & _
                    " SecurityNature.Descr AS SecNature, Cust.Office, " & _
                    "Cust.Resaddress1 as Officeaddress1,  Cust.Resaddress2 as Officeaddress2, " & _
                    "Cust.Resaddress3 as Officeaddress3,Cust.ResPin as offpin, " & _
                    "Cust.Rescity as offcity, Cust.ResPhone1 as offphone1, " & _
                    "Cust.Resphone2 as  offphone2, Cust.OffFax, LA.RenewalDate AS DueDate, " & _
                    " LimitNature.descr AS LimitNature, AT.AlphaCode AS ACTypeName,AT.AccountName   " & _
                    ", am.clearbalance ,am.crturnover,La.Renewaldate" & _
                    " , trndate = (select top 1 trndate from StockTransaction where bookdebts is not null " & _
                    " and acno =a.acno order by TrnDate desc ) " & _
                    " , stockvalue = (select top 1 stockvalue from StockTransaction where bookdebts is not null " & _
                    " and acno =a.acno order by TrnDate desc )  " & _
                    " , stockdate= (select top 1 stockdate from StockTransaction where bookdebts is not null " & _
                    " and acno =a.acno order by TrnDate desc ) " & _
                    " ,bookdebts = (select top 1 bookdebts from StockTransaction where bookdebts is not null " & _
                    " and acno =a.acno order by TrnDate desc ) " & _
                    " ,TotalOutward=(select isnull(sum(amount),0)as TotalOutwardReturn from OutwardReturn where acno=a.acno and TrnDate Between '" & FromDate.ToString(SQLDATEFORMAT(False)) & "' And '" & ToDate.ToString(SQLDATEFORMAT(False)) & "') " & _
                    " ,TotalInward=(select isnull(sum(amount),0)as TotalInwardReturn from InwardReturn where  acno=a.acno and TrnDate Between '" & FromDate.ToString(SQLDATEFORMAT(False)) & "' And '" & ToDate.ToString(SQLDATEFORMAT(False)) & "') " & _
                    " ,NoOutward=(select isnull(Count(amount),0)as NoOutward from OutwardReturn where acno=a.acno and TrnDate Between '" & FromDate.ToString(SQLDATEFORMAT(False)) & "' And '" & ToDate.ToString(SQLDATEFORMAT(False)) & "') " & _
                    " ,NoInward=(select isnull(Count(amount),0)as NoInward from InwardReturn where  acno=a.acno and TrnDate Between '" & FromDate.ToString(SQLDATEFORMAT(False)) & "' And '" & ToDate.ToString(SQLDATEFORMAT(False)) & "') " & _
                    " , StockMonTotal = (select  datediff(m,'" & FromDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(d,1,'" & ToDate.ToString(SQLDATEFORMAT(False)) & "')))" & _
                    ", NoSub.StockSubmitted as  StockNotSubmitted " & _
                    ",InsuranceAmount=(select top 1 InsuranceAmount from insurancemaster where acno=a.acno order by InsuranceDate desc)  " & _
                    " ,InsuranceDate=(select top 1 renewaldate from insurancemaster where acno=a.acno order by renewaldate desc) " & _
                     ", ' ' as MonStock ,cast(0 as money) as Product , cast(0 as money) as AvgBal," & _
                    "a.CurrencyCode ,SecurityNature.Descr as SecurityNature " & _
                    " , Crtotal = ( select isnull((select Sum(Isnull(Amount,0)) "
                    ' Crtotal counts only credits, meaning crdr below 4, status 0, authorised 1
                    ' and type below 26, from the chosen transaction table. The next line adds the
                    ' same kind of credits from DailyTransactions dated on ToDate, unless the chosen
                    ' table is already DailyTransactions.
                    STR = STR & " from " & mtype & " m where   m.TrnDate between '" & FromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & ToDate.ToString(SQLDATEFORMAT(False)) & "' and m.acno =a.acno  and m.crdr < 4   and m.status = 0 and m.authorised = 1 and m.type < 26 and m.BranchCode = " & mbranchcode & "  ),0)"
                    ' AcCrNoDay counts the Balances rows for the account in the range whose
                    ' ClosingBalance is zero or more, filtered by branch. The INTO clause sits in
                    ' the middle of the SELECT, which is where SELECT INTO creates the staging
                    ' table.
                    STR = STR & " +   isnull((select Sum(Isnull(Amount,0))  from DailyTransactions m  where   m.TrnDate between '" & ToDate.ToString(SQLDATEFORMAT(False)) & "' and '" & ToDate.ToString(SQLDATEFORMAT(False)) & "' and m.acno =a.acno  and m.crdr < 4   and m.status = 0 and m.authorised = 1 and m.type < 26 and m.BranchCode = " & mbranchcode & IIf(mtype = "DailyTransactions", " and 1 = 0", "") & " ),0)  ) " & _
                    " , AcCrNoDay = ( select top 1   Count(*)  from Balances where acno = a.acno and trndate between '" & FromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & ToDate.ToString(SQLDATEFORMAT(False)) & "' and ClosingBalance >=0   and  branchCode = " & mbranchcode & "  )  " & _
                    " into " & tablename & _
                    " FROM  Accounts AS A left Outer join (select a.acno, datediff(m,'" & FromDate.ToString(SQLDATEFORMAT(False)) & "',dateadd(d,1,'" & ToDate.ToString(SQLDATEFORMAT(False)) & "'))- count(s.trndate) as StockSubmitted from StockTransaction s ,Accounts a " & _
                    "where s.BookDebts is not null and s.acno=a.acno and s.TrnDate Between '" & FromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & ToDate.ToString(SQLDATEFORMAT(False)) & "' Group " & _
                    " by a.acno ) " & _
                    "  NoSub on nosub.acno = a.acno " & _
                    " INNER JOIN  Customer AS Cust ON " & _
                    " A.CustomerNumber = Cust.Code inner join accountmaster am on " & _
                    " a.acno=am.acno and a.branchcode=am.branchcode " & _
                    " INNER JOIN (select LA1.acno,LA1.limitnumber,LA1.TodAtInt, ISNULL(LA1.Amount, 0) AS Amount, LA1.SanctionDate, LA1.DrawingPower, LA1.InspDate, LA1.Renewaldate,LA1.securitycode ,LA1.Branchcode,LA1.LimitNature " & _
                    "             from limitaccount LA1 where limitnumber=(select min(limitnumber) from limitaccount  where acno=la1.acno and status<>9 and isnull(TodAtInt,0) = 0)) " & _
                    " AS LA ON A.BranchCode = LA.Branchcode " & _
                    "AND A.Acno = LA.AcNo INNER  " & _
                    " JOIN " & GetSubQueryForLang("SecurityNature", raHeader) & " on LA.securitycode = SecurityNature.code " & _
                    " Inner  " & _
                    " JOIN " & GetSubQueryForLang("LimitNature", raHeader) & " on LA.LimitNature = LimitNature.code " & _
                    " Inner Join " & _
                    " AccountType AS AT ON A.Actype = AT.Code AND A.BaseType = AT.BaseType " & _
                    " where a.acno between " & FromACNo & " and " & ToACNo & " and a.branchcode=" & mbranchcode & " and a.actype between " & FACtype & "" & _
                    " and " & TACtype & "  and Isnull(A.status,0)<>9 " & _
                    " and SecurityNature.code between " & FSecNature & " and " & TsecNature & "" & _
                    " order by a.acno "

                End If
                ' Both branches run the same statement text. Only the flag passed to ExecuteQuery
                ' differs by database.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ExecuteQuery(STR, True, 180)
                Else
                    ExecuteQuery(STR, False, 180)
                End If
                ' The primary key allows only one staged row per AcNo. A duplicate makes the ALTER
                ' raise, and that error reaches the Catch block.
                STR = "alter table " & tablename & " ADD CONSTRAINT PK_" & tablename & " primary key(AcNo) "
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ExecuteQuery(STR, True, 180)
                Else
                    ExecuteQuery(STR, False, 180)
                End If

                ' STR keeps this SELECT after the loop, and the later log call and re-read both
                ' use it.
                STR = "Select * from " & tablename
                tblData = OpenDataTable(STR, tablename, False)

                ' The average-balance work table is dropped before the loop and again after each
                ' account, so each call to vstlspCalc_Avg_Bal starts from an empty table.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    DeleteDummyTable("TmpAvgBalForCrCashReg" & terminalid.ToString)
                Else
                    DropTableExist("TmpAvgBalForCrCashReg" & terminalid.ToString, False)
                End If
                ' Each staged account gets its own Product from FindProduct and its own average
                ' balance. It is one procedure call for each row, with FromAcNo and ToAcNo both
                ' set to that account.
                For Each dRow As DataRow In tblData.Rows
                    product = FindProduct(dRow.Item("AcNo"), FromDate, ToDate)
                    dRow.Item("Product") = product
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                        ' The Oracle call passes six parameters and has no branch code or base
                        ' type. The account's CurrencyCode is passed as the base currency.
                        cmd = New OracleCommand
                        cmd.Parameters.Add("FromAcNo", OracleType.Number).Value = dRow.Item("AcNo")
                        cmd.Parameters.Add("ToAcNo", OracleType.Number).Value = dRow.Item("AcNo")
                        cmd.Parameters.Add("FromDate", OracleType.DateTime).Value = FromDate
                        cmd.Parameters.Add("ToDate", OracleType.DateTime).Value = ToDate
                        cmd.Parameters.Add("BaseCurrency", OracleType.VarChar).Value = dRow.Item("CurrencyCode")
                        cmd.Parameters.Add("TmpTableName", OracleType.VarChar).Value = "TmpAvgBalForCrCashReg" & terminalid.ToString
                        tmpTable = OpenDataTableWithSP_Oracle("vstlspCalc_Avg_Bal", cmd, 0)
                    Else
                        ' ReDim to 7 creates the eight slots filled below. The SQL Server
                        ' procedure also takes the row's branch code and base type.
                        ReDim dbParamater(7)
                        dbParamater(0) = GetDBParameterWithoutCMD("@FromAcNo", System.Data.DbType.Double, dRow.Item("AcNo"), ParameterDirection.Input)
                        dbParamater(1) = GetDBParameterWithoutCMD("@ToAcNo", System.Data.DbType.Double, dRow.Item("AcNo"), ParameterDirection.Input)
                        dbParamater(2) = GetDBParameterWithoutCMD("@FromDate", System.Data.DbType.DateTime, FromDate, ParameterDirection.Input)
                        dbParamater(3) = GetDBParameterWithoutCMD("@ToDate", System.Data.DbType.DateTime, ToDate, ParameterDirection.Input)
                        dbParamater(4) = GetDBParameterWithoutCMD("@BaseCurrency", System.Data.DbType.String, dRow.Item("CurrencyCode"), ParameterDirection.Input)
                        dbParamater(5) = GetDBParameterWithoutCMD("@TmpTableName", System.Data.DbType.String, "TmpAvgBalForCrCashReg" & terminalid.ToString, ParameterDirection.Input)
                        dbParamater(6) = GetDBParameterWithoutCMD("@Branchcode", System.Data.DbType.String, dRow.Item("BranchCode"), ParameterDirection.Input)
                        dbParamater(7) = GetDBParameterWithoutCMD("@Basetype", System.Data.DbType.String, dRow.Item("BaseType"), ParameterDirection.Input)
                        tmpTable = OpenDataTableWithStoredProc("vstlspCalc_Avg_Bal", dbParamater, False, 0, False)

                    End If
                    ' Only the first row of the work table is read: RowNum < 2 on Oracle, TOP 1 on
                    ' SQL Server.
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                        tmpTable = OpenDataTable("Select * from TmpAvgBalForCrCashReg" & terminalid.ToString & " Where RowNum < 2", "TmpAvgBalForCrCashReg" & terminalid.ToString, True)
                    Else
                        tmpTable = OpenDataTable("Select Top 1 * from TmpAvgBalForCrCashReg" & terminalid.ToString, "TmpAvgBalForCrCashReg" & terminalid.ToString, False)
                    End If
                    ' With no result row, AvgBal keeps the 0 cast into it by the staging SELECT.
                    ' Val of the value concatenated with "" turns a null avgbalance into 0.
                    If tmpTable.Rows.Count > 0 Then
                        dRow.Item("AvgBal") = Val(tmpTable.Rows(0).Item("avgbalance") & "")
                    End If
                    dbParamater = Nothing
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        DeleteDummyTable("TmpAvgBalForCrCashReg" & terminalid.ToString)
                    Else
                        DropTableExist("TmpAvgBalForCrCashReg" & terminalid.ToString, False)
                    End If
                Next
                ' The edited Product and AvgBal values are handed to UpdateDataTableOpenConn
                ' before the staging table is read again.
                UpdateDataTableOpenConn(tblData)
                Dim mfieldObj1 As TextObject
                ' text21 in the page header holds the title, built from the account range, both
                ' dates in dd/MM/yyyy and the working date.
                mfieldObj1 = CType(rptClass.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text21"), TextObject)
                mfieldObj1.Text = "Cash Credit Renewal Details Report " & FromACNo & " To " & ToACNo & _
                " From Date " & FromDate.ToString("dd/MM/yyyy") & " To " & ToDate.ToString("dd/MM/yyyy") & _
                " As on " & mworkingdate
            Else
                blnData = False
                Return Nothing
            End If

            Call AddToLog("GetCreditCashReg", STR)

            ' Because STR is still the SELECT from the staging table, this fresh tblData holds the
            ' rows as they stand after the update. With no rows the method stops and reports no
            ' data.
            tblData = OpenDataTable(STR, "", True)
            If tblData.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            J = tblData.Rows.Count

            ' For each account, Monstock gets a text list of the months in the range for which
            ' stock with book debts was submitted.
            For i = 0 To J - 1

                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    cmd = New OracleCommand

                    ' The Oracle procedure returns the list through an output parameter of up to
                    ' 4000 characters. A DBNull output is stored as an empty string.
                    cmd.CommandText = "lanvovex_stockSubmittedString"
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Connection = getConnObj()
                    cmd.Parameters.Add("p_AcNo", OracleType.Number).Value = tblData.Rows(i)("AcNo")
                    cmd.Parameters.Add("p_Fromtrndate", OracleType.DateTime).Value = GetDateStringForSQL(FromDate, False)
                    cmd.Parameters.Add("p_Totrndate", OracleType.DateTime).Value = GetDateStringForSQL(ToDate, False)
                    cmd.Parameters.Add("p_SubmittedStock", OracleType.VarChar, 4000).Direction = ParameterDirection.Output
                    cmd.ExecuteNonQuery()

                    tblData.Rows(i).Item("Monstock") = IIf(IsDBNull(cmd.Parameters("p_SubmittedStock").Value), "", cmd.Parameters("p_SubmittedStock").Value)
                Else

                    ' The batch appends "month-name year," for every matching StockTransaction
                    ' row, using stockMth only to get the month name and stockYr for the year. Two
                    ' rows give two pairs joined by a comma, and Substring cuts off the trailing
                    ' comma. With no rows it selects an empty string.
                    stockstr = " Declare @Name as Varchar(5000) " & _
                              " Set @Name = '' " & _
                              " SELECT @Name = @Name + Datename(month,cast(stockMth as varchar) + '/01/2008') " & _
                              " +' '+ Datename(Year, '01/01/'+ cast(stockYr as varchar)) " & _
                              " + ','  FROM StockTransaction " & _
                              " WHERE BookDebts Is Not null and trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' And acno = " & tblData.Rows(i).Item("AcNo") & "  " & _
                              " if (@Name <> '' )  " & _
                              " SELECT Substring(@Name,1,Len(@Name)-1)  as stocksubmitted " & _
                              " else  " & _
                              " SELECT ''  as stocksubmitted"

                    tmptable1 = OpenDataTable(stockstr, "", True)
                    ' Row 0 always exists here because both IF branches of the batch select
                    ' exactly one row.
                    tblData.Rows(i)("Monstock") = tmptable1.Rows(0).Item("stocksubmitted")
                End If
            Next

            ' This query has no filter, so the JointNamesSub subreport receives every row of
            ' jointnames.
            strjointnames = "select auto,Acno,BranchCode,Name from jointnames "
            tblJointNames = OpenDataTable(strjointnames, "", True)


            ' Insurance rows are matched to their slab remarks on account, security code and
            ' security serial number. Rows with status 9 in either table are skipped, and each
            ' account's rows are sorted newest insurance first. GetIsNullForSQL supplies the
            ' null-replacing function name for the current database.
            STR1 = " select a.acno, i.InsuranceAmount ,i.renewaldate,Ia.Remarks " & _
                          " from insuranceDetails  i,Accounts a,InsuranceSlabDetails Ia " & _
                          "where i.acno=a.acno  " & _
                          " and a.acno between  " & FromACNo & " and " & ToACNo & " " & _
                          " and ia.SecurityCode = i.SecurityCode and i.Acno = ia.Acno" & _
                          " and i.SecuritySrNo = ia.SecuritySrNo " & _
                          " and i.SecurityCode between  " & FSecNature & " and " & TsecNature & " " & _
                          " and " & GetIsNullForSQL() & "(i.status,0) <> 9 and " & GetIsNullForSQL() & "(Ia.Status,0) <> 9 " & _
                          "order by  a.acno , i.InsuranceDate desc "
            tblInsuranceDetail = OpenDataTable(STR1, "", True)
            ' The left joins keep surety account rows even when no surety master or customer
            ' matches, in which case code and name come back null.
            strsurety = "select s.acno,c.code,c.Name from suretyaccount s " & _
                                " left outer join suretymaster sm on (s.suretycode = sm.auto) " & _
                               " and sm.branchcode = s.branchcode " & _
                               " left outer join customer c on sm.custno = c.code " & _
                               " where s.acno between " & FromACNo & " and " & ToACNo & " and s.branchcode= " & mbranchcode & "" & _
                               " and   " & GetIsNullForSQL() & "(s.status,0) <> 9 order by s.Acno "

            tmptableSurety = OpenDataTable(strsurety, "", True)
            strsurety = String.Empty
            ' DISTINCT gives each security id once per account. Rows whose securityid is 0 or
            ' null, or whose status is 9, are left out.
            strmortgage = " Select distinct sd.securityid,sd.acno,sm.mortgageNo  from securitydata sd ,securitymaster sm " & _
            "where sd.securityid = sm.securityid and sd.acno between " & FromACNo & " and " & ToACNo & " " & _
            " and  " & GetIsNullForSQL() & "(sd.status,0) <> 9 and " & GetIsNullForSQL() & "(sd.securityid,0) <> 0 order by sd.acno "
            tmptableMortgage = OpenDataTable(strmortgage, "", True)
            ' The main table and the JointNamesSub and Insurance subreports are bound outside the
            ' inner Try, so a failure there reaches the outer Catch.
            rptClass.m_Report.Database.Tables(0).SetDataSource(tblData)
            rptClass.m_Report.Subreports("JointNamesSub").Database.Tables(0).SetDataSource(tblJointNames)

            rptClass.m_Report.Subreports("Insurance").Database.Tables(0).SetDataSource(tblInsuranceDetail)
            ' Errors while binding the surety and mortgage subreports are swallowed. The report is
            ' still returned without those two tables.
            Try
                rptClass.m_Report.Subreports("rptSuretyAc").Database.Tables(0).SetDataSource(tmptableSurety)
                rptClass.m_Report.Subreports("rsMortGage").Database.Tables(0).SetDataSource(tmptableMortgage)

            Catch ex As Exception

            End Try


            ' text20 gets the global report header. text22 and text23 show the machine's current
            ' date and time and the user and terminal.
            CType(rptClass.m_Report.ReportDefinition.Sections(1).ReportObjects("text20"), TextObject).Text = gStrRepHeader
            CType(rptClass.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text22"), TextObject).Text = "system date : " & Now.ToString("dd/MM/yyyy") & "  " & TimeOfDay.ToString("HH:mm")
            CType(rptClass.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text23"), TextObject).Text = "user id     : " & userid & " / " & terminalid

            ' blnData becomes True only on this path, after all binding is done.
            blnData = True
            Return rptClass.m_Report

        Catch ex As Exception
            ' Every failure is wrapped by LANVOVEXError and rethrown, and the staging table is
            ' still dropped in Finally.
            Throw LANVOVEXError(ex, "GetCreditCashReg", g_modName, True)
        Finally
            ' The staging table is dropped whenever its name was set, on success or after an
            ' exception. The same DeleteDummyTable call is used on both databases.
            If tablename.Trim.Length <> 0 Then
                DeleteDummyTable(tablename)
            End If
        End Try
    End Function

End Class
