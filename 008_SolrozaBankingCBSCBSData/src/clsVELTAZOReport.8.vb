' Builds two Crystal Reports documents from banking tables: a yearly return over one
' April-to-March window, and a report of account counts and balances at three snapshot dates. Each
' method picks an Oracle or a T-SQL form of the same query by DBType and loads the rows with
' OpenDataTable. When no rows come back it returns Nothing; otherwise it loads a layout through
' clsCallReport, binds a table as its data source and fills its header text objects. The ByRef
' blnData flag becomes True only after a report has been bound, so callers should read it together
' with the returned ReportDocument.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.CBSData.basGen


Partial Public Class clsVELTAZOReport
    Inherits clsCommon

    ''' <summary>
    ''' Covers account types of basetype 5 with code between mFromType and mToType. Each type gets
    ''' one row with its recoveries, five provision sums and its GL closing balance as of mForDate.
    ''' </summary>
    Public Function GetYearlyReturnINCA(ByRef blnData As Boolean, ByVal mFromType As Integer, ByVal mToType As Integer, ByVal mForDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument
        Dim drRow As DataRow
        Dim dtReport As DataTable, dtBalance As DataTable

        Dim strSQL As String
        Try
            ' Both branches must yield the same column names, because the copy loop below reads
            ' them by name; change them together.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' The window runs from 1 April of the year before mForDate's calendar year to 31
                ' March of that year. mForDate 15-Jun-2024 gives 01-Apr-2023 to 31-Mar-2024, and
                ' so does 15-Feb-2024, since only Year(mForDate) is used. Recover sums authorised
                ' monthlytransactions with Status 0, crdr below 4 and type below 26 posted to the
                ' type's GL account. Each provision column sums npaprovisionmaster.netamount for
                ' one npacode, 1 to 5 in column order, and NVL turns an empty sum into 0.
                strSQL = "select t.code,t.alphacode,t.GLaccountnumber , NVL((select sum(amount) from  monthlytransactions where Status = 0 " _
                                    & "and crdr < 4 and type < 26 and authorised = 1 and acno =  t.glaccountnumber and TrnDate between '01-Apr-" & Year(mForDate) - 1 & "' " _
                                    & "and '31-Mar-" & Year(mForDate) & "'),0) as Recover, " _
                                    & " NVL((select sum(netamount) from npaprovisionmaster where  cast(substr(cast(acno as varchar(20)),5,3) as integer) = t.code and npacode = 1 and  dateofcalculation between '01-Apr-" & Year(mForDate) - 1 & "' and '31-Mar-" & Year(mForDate) & "'),0) as ssa , NVL((select sum(netamount) from npaprovisionmaster " _
                                    & "where cast(substr(cast (acno as varchar(20)),5,3) as integer) = t.code and npacode = 2 and dateofcalculation between '01-Apr-" & Year(mForDate) - 1 & "' and '31-Mar-" & Year(mForDate) & "'),0) as " _
                                    & " OneYear , NVL((select sum(netamount)  from npaprovisionmaster where cast(substr(cast(acno as varchar(20)),5,3) as integer) = t.code " _
                                    & " and npacode = 3 and dateofcalculation between '01-Apr-" & Year(mForDate) - 1 & "' and '31-Mar-" & Year(mForDate) & "'),0) as ThreeYear , NVL((select sum(netamount) from npaprovisionmaster where cast(substr(cast(acno as varchar(20)),5,3) as integer) = t.code and npacode = 4 and dateofcalculation " _
                                    & " between '01-Apr-" & Year(mForDate) - 1 & "' and '31-Mar-" & Year(mForDate) & "'),0) as  DA ,  " _
                                    & " NVL((select sum(netamount) from npaprovisionmaster where cast(substr(cast(acno as varchar(20)),5,3)  as integer) = t.code and npacode = 5 and dateofcalculation between '01-Apr-" & Year(mForDate) - 1 & "'  and '31-Mar-" & Year(mForDate) & "'),0)as LossAssets " _
                                    & " from accounttype t where t.basetype in (5) and t.code between " & mFromType & " and " & mToType & " order by t.code"
            Else
                ' This is the same query in T-SQL form, with isnull, substring and alias =
                ' expression. In both forms a provision row belongs to an account type when
                ' characters 5 to 7 of its account number, read as an integer, equal the type
                ' code: acno 100102300045 gives "023", so 23.
                strSQL = "select t.code,t.alphacode,t.GLaccountnumber , Recover=isnull((select sum(amount) from  monthlytransactions where Status = 0 " _
                                    & "and crdr < 4 and type < 26 and authorised = 1 and acno =  t.glaccountnumber and TrnDate between '01-Apr-" & Year(mForDate) - 1 & "' " _
                                    & "and '31-Mar-" & Year(mForDate) & "'),0), ssa = isnull((select sum(netamount) from npaprovisionmaster where  cast(substring(cast(acno as varchar(20)),5,3) as integer) = t.code and npacode = 1 and  dateofcalculation between '01-Apr-" & Year(mForDate) - 1 & "' and '31-Mar-" & Year(mForDate) & "'),0), OneYear = isnull((select sum(netamount) from npaprovisionmaster " _
                                    & "where cast(substring(cast (acno as varchar(20)),5,3) as integer) = t.code and npacode = 2 and dateofcalculation between '01-Apr-" & Year(mForDate) - 1 & "' and '31-Mar-" & Year(mForDate) & "'),0), " _
                                    & "ThreeYear = isnull((select sum(netamount)  from npaprovisionmaster where cast(substring(cast(acno as varchar(20)),5,3) as integer) = t.code " _
                                    & " and npacode = 3 and dateofcalculation between '01-Apr-" & Year(mForDate) - 1 & "' and '31-Mar-" & Year(mForDate) & "'),0), DA = isnull((select sum(netamount) from npaprovisionmaster where cast(substring(cast(acno as varchar(20)),5,3) as integer) = t.code and npacode = 4 and dateofcalculation " _
                                    & " between '01-Apr-" & Year(mForDate) - 1 & "' and '31-Mar-" & Year(mForDate) & "'),0), " _
                                    & "LossAssets =  isnull((select sum(netamount) from npaprovisionmaster where cast(substring(cast(acno as varchar(20)),5,3)  as integer) = t.code and npacode = 5 and dateofcalculation between '01-Apr-" & Year(mForDate) - 1 & "'  and '31-Mar-" & Year(mForDate) & "'),0)" _
                                    & " from accounttype t where t.basetype in (5) and t.code between " & mFromType & " and " & mToType & " order by t.code"
            End If

            dtReport = New DataTable
            ' The table returned by OpenDataTable is kept, so dtReport refers to the loaded result
            ' rather than the empty table created above.
            dtReport = OpenDataTable(strSQL, dtReport, "", True)

            ' dtBalance is built only when the query returned rows. With none it stays Nothing,
            ' and the check after this block returns before it is used.
            If dtReport.Rows.Count > 0 Then
                dtBalance = New DataTable
                dtBalance.Columns.Add("Code", GetType(Integer))
                dtBalance.Columns.Add("AcType", GetType(String))
                dtBalance.Columns.Add("GlAcno", GetType(Long))
                dtBalance.Columns.Add("YRclosingbal", GetType(Double))
                dtBalance.Columns.Add("Recovered", GetType(Double))
                dtBalance.Columns.Add("FreshCredit", GetType(Double))
                dtBalance.Columns.Add("BalPlus", GetType(Double))
                dtBalance.Columns.Add("AssetsSSA", GetType(Double))
                dtBalance.Columns.Add("Doubltful1year", GetType(Double))
                dtBalance.Columns.Add("Doubltful3year", GetType(Double))
                dtBalance.Columns.Add("DA3Year", GetType(Double))
                dtBalance.Columns.Add("LossAssets", GetType(Double))
                Dim dtDlyBalance As DataTable
                ' Loads the whole Balances snapshot for BranchCode 9999 at the latest TrnDate on
                ' or before mForDate in one query, so each type's closing balance becomes a keyed
                ' lookup rather than a query per row. If no snapshot exists for mForDate itself,
                ' the closest earlier one is used.
                dtDlyBalance = OpenDataTable("Select * From Balances where BranchCode = 9999 and TrnDate = (Select max(TrnDate) from Balances where BranchCode = 9999 and TrnDate <='" & mForDate.ToString(SQLDATEFORMAT(False)) & "')", dtDlyBalance, "mTmpBalance" & mTerminalId, True)
                ' Keying the table on Acno lets Rows.Find below match by account number. Find
                ' returns Nothing when the GL account has no row in that snapshot.
                dtDlyBalance.PrimaryKey = New DataColumn() {dtDlyBalance.Columns("Acno")}

                Dim foundRows As DataRow
                ' Copies each query row into the report table under the column names defined
                ' above.
                For Each dr As DataRow In dtReport.Rows
                    drRow = dtBalance.NewRow
                    drRow("code") = dr("Code")
                    drRow("actype") = dr("AlphaCode")
                    drRow("glacno") = dr("GLaccountnumber")
                    drRow("recovered") = dr("Recover")
                    drRow("AssetsSSA") = dr("ssa")
                    drRow("Doubltful1year") = dr("OneYear")
                    drRow("Doubltful3year") = dr("ThreeYear")
                    drRow("DA3Year") = dr("da")
                    drRow("LossAssets") = dr("LossAssets")
                    ' Looks up the type's GL account in the snapshot through the primary key set
                    ' above.
                    foundRows = dtDlyBalance.Rows.Find(dr("GLAccountNumber"))
                    If foundRows Is Nothing = False Then
                        drRow("yrClosingBal") = foundRows.Item("ClosingBalance")
                    Else
                        ' A GL account absent from the snapshot gets 0 rather than DBNull.
                        drRow("yrClosingBal") = 0
                    End If
                    dtBalance.Rows.Add(drRow)
                Next
            End If
            ' When no account type matched, return Nothing without loading a report and leave
            ' blnData as the caller set it.
            If dtReport.Rows.Count <= 0 Then
                GetYearlyReturnINCA = Nothing
                Exit Function
            End If
            Dim mRepObj As clsCallReport
            mRepObj = New clsCallReport
            ' If GetReport returns False, nothing is bound, the function's return value stays at
            ' its default Nothing and blnData is not set.
            If mRepObj.GetReport(11078, Enums.EnumClass.RptFileTypeEnum.RPT_RPT, True) = True Then
                ' Binds the built table to the report's first table before the report is handed
                ' back.
                mRepObj.m_Report.Database.Tables(0).SetDataSource(dtBalance)
                ' Report objects are looked up by name. A name missing from the layout makes the
                ' CType fail, and the error goes to the Catch block.
                CType(mRepObj.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                CType(mRepObj.m_Report.ReportDefinition.ReportObjects("Text19"), TextObject).Text = mUserId & " / " & mTerminalId
                ' The title repeats the query window: mForDate 15-Jun-2024 prints From :
                ' 01/04/2023 To 31/03/2024, followed by the two type bounds.
                CType(mRepObj.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = "Yearly Return On INCA From : " & DateSerial(mForDate.Year - 1, 4, 1).ToString("dd/MM/yyyy") & " To " & DateSerial(mForDate.Year, 3, 31).ToString("dd/MM/yyyy") & "  And From A/c Type : " & mFromType & " And " & mToType
                GetYearlyReturnINCA = mRepObj.m_Report
                blnData = True
            End If
        Catch ex As Exception
            ' Any failure is rethrown as the exception LANVOVEXError returns for it, tagged with
            ' the method name and g_modName.
            Throw LANVOVEXError(ex, "GetYearlyReturnINCA", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reports account counts and balances at three dates: mForDate, the end of the month before
    ''' it, and the same day one year earlier. With mLoanAdvance True it lists each account type of
    ''' basetype 4 or 5 whose code lies in mFromType..mToType. Otherwise it gives one row per
    ''' deposit group of basetype 2, 3 and 6, with balances taken from the types' GL accounts.
    ''' </summary>
    Public Function GetLoanAdvanceReport(ByRef blnData As Boolean, ByVal mFromType As Integer, ByVal mToType As Integer, ByVal mForDate As DateTime, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As DateTime, ByVal mLoanAdvance As Boolean) As ReportDocument
        Dim mCurrMonthDate As Date, mPrevMonthDate As Date, mPrevYearDate As Date
        Dim strSQL As String
        ' Dropping the time part keeps the current-month snapshot on the calendar date of
        ' mForDate.
        mCurrMonthDate = mForDate.Date
        ' Day 0 of a month is the last day of the month before: 15-Jun-2024 gives 31-May-2024, and
        ' 10-Jan-2024 gives 31-Dec-2023.
        mPrevMonthDate = DateSerial(mForDate.Year, mForDate.Month, 0)
        ' Goes one year back on the same day: 15-Jun-2024 gives 15-Jun-2023, and 29-Feb-2024 gives
        ' 28-Feb-2023.
        mPrevYearDate = mForDate.Date.AddYears(-1)
        Try
            Dim mRepObj As New clsCallReport
            Dim dt As New DataTable
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' There are three union-all legs, one per snapshot date D. Each leg fills only its
                ' own pair of count and balance columns and puts 0 in the others, and the outer
                ' sum by code merges them into one row per account type. An account counts at D
                ' when it was opened on or before D and either its closingdate is after D or its
                ' status is not 9.
                If mLoanAdvance = True Then
                    ' Each account's balance is the OpeningBalance of the latest Balances row
                    ' dated after D, meaning trndate at or after D plus one day, newest first,
                    ' first row. When no such row exists, the account's own openingbalance is
                    ' used. Oracle picks that row with ROWNUM on an ordered inline view.
                    strSQL = "Select Code, Accountname, sum(prevyearac) as prevyear, sum(prevyearbal) as prevyearbal, sum(prevmonthac) as prevmonth,  sum(prevmonthbal) as prevmonthbal, sum(currmonthac) as currmonth, sum(currmonthbal) as currmonthbal from  (  Select actype, count(*) as prevyearac,sum(openingbalance) as prevyearbal, 0 as prevmonthac, 0 as prevmonthbal,  0 as currmonthac, 0 as currmonthbal from ( Select A.Actype,  NVL((SElect * From (Select OpeningBalance  From Balances where acno = a.acno and trndate >= '" _
                                & mPrevYearDate.AddDays(1).ToString(SQLDATEFORMAT(False)) _
                                & "' order by trndate desc) Where RowNum<2) as  Openingbalance  ,a.openingbalance) from accounts a where a.openingdate <= '" _
                                & GetDateStringForSQL(mPrevYearDate, False) _
                                & "' and a.basetype in (4,5)  and (a.closingdate > '" _
                                & GetDateStringForSQL(mPrevYearDate, False) _
                                & "' or a.status <> 9) ) a group by actype union all Select  actype, 0 as prevyearac, 0 as prevyearbal, count(*) as prevmonthac,sum(openingbalance) as prevmonthbal, 0 as currmonthac, 0 as currmonthbal from (Select A.Actype,  Openingbalance = NVL((Select * From (Select  OpeningBalance From Balances where  acno = a.acno and trndate >= '" _
                                & mPrevMonthDate.AddDays(1).ToString(SQLDATEFORMAT(False)) _
                                & "' order by trndate desc)Where RowNum<=1) as OpeningBalance,  a.openingbalance) from accounts a where a.openingdate <= '" _
                                & GetDateStringForSQL(mPrevMonthDate, False) _
                                & "' and  a.basetype in (4,5) and (a.closingdate > '" _
                                & GetDateStringForSQL(mPrevMonthDate, False) _
                                & "' or a.status <> 9)) a  group by actype union all Select actype,  0 as prevyearac, 0 as prevyearbal, 0 as prevmonthac, 0 as prevmonthbal,  count(*) as currmonthac,sum(openingbalance) as currmonthbal from ( Select A.Actype,  NVL(( SElect * From (Select  OpeningBalance From Balances where acno = a.acno and trndate >= '" _
                                & mCurrMonthDate.AddDays(1).ToString(SQLDATEFORMAT(False)) _
                                & "' order by trndate desc)Where Rownum<=1) as Openingbalance ,a.openingbalance) from accounts a where a.openingdate <= '" _
                                & GetDateStringForSQL(mCurrMonthDate, False) _
                                & "' and a.basetype in (4,5) and (a.closingdate > '" _
                                & GetDateStringForSQL(mCurrMonthDate, False) _
                                & "' or a.status <> 9)) a  group by actype) a, accounttype at where a.actype = at.code and at.code between " _
                                & mFromType & " and " & mToType _
                                & " group by code, accountname  order by code"
                Else
                    ' In the deposit form, the CASE labels basetype 2 as Saving Bank, 3 as Current
                    ' Account and anything else in the filter (6) as Term Deposit, and code is
                    ' fixed at 0. Balances are summed per group, made positive with abs and shown
                    ' in units of 100000 at two decimals, so a summed GL balance of -12345678
                    ' becomes 123.46.
                    strSQL = "Select 0 as code, (case basetype when 2 then 'Saving Bank' when 3 then 'Current Account'  else 'Term Deposit' end) as AccountName ,  sum(prevyear) as prevyear, sum(prevmonth) as prevmonth, sum(currmonth) as currmonth,  cast(abs(sum(prevyearbal)/100000) as numeric(10,2)) as prevyearbal, cast(abs(sum(prevmonthbal)/100000) as decimal(10,2)) as prevmonthbal ,  cast(abs(sum(currmonthbal)/100000) as numeric(10,2)) as currmonthbal from ( Select Basetype,  (Select count(*) from accounts where basetype = at1.basetype and openingdate < ='" _
                                & GetDateStringForSQL(mPrevYearDate, False) _
                                & "'  and actype = at1.code and (closingdate> '" _
                                & GetDateStringForSQL(mPrevYearDate, False) _
                                & "' or status <> 9)) as prevyear,  (Select count(*) from accounts where basetype = at1.basetype and openingdate < ='" _
                                & GetDateStringForSQL(mPrevMonthDate, False) _
                                & "'  and actype = at1.code and (closingdate > '" _
                                & GetDateStringForSQL(mPrevMonthDate, False) _
                                & "' or status <> 9) )as prevmonth ,  (Select count(*) from accounts where basetype = at1.basetype and openingdate < ='" _
                                & GetDateStringForSQL(mCurrMonthDate, False) _
                                & "'  and actype = at1.code and (closingdate> '" _
                                & GetDateStringForSQL(mCurrMonthDate, False) _
                                & "' or status <> 9)) as currmonth,  (SElect * from(Select closingbalance from balances where Trndate<='" _
                                & GetDateStringForSQL(mPrevYearDate, False) _
                                & "'  and acno = at.glaccountnumber order by trndate desc)Where RowNum<=1) as prevYearbal ,   (Select * From (Select  closingbalance from balances where Trndate <='" _
                                & GetDateStringForSQL(mPrevMonthDate, False) _
                                & "'  and acno = at.glaccountnumber order by trndate desc)Where RowNum <=1) as prevmonthbal ,   (Select * From (Select closingbalance from balances where Trndate <='" _
                                & GetDateStringForSQL(mCurrMonthDate, False) _
                                & "'  and acno = at.glaccountnumber Order By TrnDate Desc)Where RowNum <=1) as currmonthbal  from  ( Select b.glaccountnumber, a.code  from accounttype a  left outer join (Select distinct glaccountnumber , (Select  code from accounttype where glaccountnumber is not null  and glaccountnumber = at.glaccountnumber and RowNum<=1) as code from accounttype at ) b  on b.code = a.code where a.glaccountnumber is not null  and basetype in(2,3,6) ) at,accounttype at1 where basetype in (2,3,6) and at1.code = at.code) b  group by basetype "
                End If
            ElseIf mLoanAdvance = True Then
                ' This is the T-SQL form of the loan query, with the same three legs, TOP 1 in
                ' place of ROWNUM and isnull in place of NVL. Dates here go through SQLDATEFORMAT,
                ' while the Oracle form formats most of them with GetDateStringForSQL, so a change
                ' to date formatting must touch both.
                strSQL = "Select Code, Accountname, sum(prevyearac) as prevyear, sum(prevyearbal) as prevyearbal, sum(prevmonthac) as prevmonth,  sum(prevmonthbal) as prevmonthbal, sum(currmonthac) as currmonth, sum(currmonthbal) as currmonthbal from  (  Select actype, count(*) as prevyearac,sum(openingbalance) as prevyearbal, 0 as prevmonthac, 0 as prevmonthbal,  0 as currmonthac, 0 as currmonthbal from ( Select A.Actype,  Openingbalance = isnull((Select Top 1 OpeningBalance  From Balances where acno = a.acno and trndate >= '" _
                            & mPrevYearDate.AddDays(1).ToString(SQLDATEFORMAT(False)) _
                            & "' order by trndate desc) ,a.openingbalance) from accounts a where a.openingdate <= '" _
                            & mPrevYearDate.ToString(SQLDATEFORMAT(False)) _
                            & "' and a.basetype in (4,5)  and (a.closingdate > '" _
                            & mPrevYearDate.ToString(SQLDATEFORMAT(False)) _
                            & "' or a.status <> 9) ) a group by actype union all Select  actype, 0 as prevyearac, 0 as prevyearbal, count(*) as prevmonthac,sum(openingbalance) as prevmonthbal, 0 as currmonthac, 0 as currmonthbal from (Select A.Actype,  Openingbalance = isnull((Select Top 1 OpeningBalance From Balances where  acno = a.acno and trndate >= '" _
                            & mPrevMonthDate.AddDays(1).ToString(SQLDATEFORMAT(False)) _
                            & "' order by trndate desc),  a.openingbalance) from accounts a where a.openingdate <= '" _
                            & mPrevMonthDate.ToString(SQLDATEFORMAT(False)) _
                            & "' and  a.basetype in (4,5) and (a.closingdate > '" _
                            & mPrevMonthDate.ToString(SQLDATEFORMAT(False)) _
                            & "' or a.status <> 9)) a  group by actype union all Select actype,  0 as prevyearac, 0 as prevyearbal, 0 as prevmonthac, 0 as prevmonthbal,  count(*) as currmonthac,sum(openingbalance) as currmonthbal from ( Select A.Actype, Openingbalance = isnull((Select  Top 1 OpeningBalance From Balances where acno = a.acno and trndate >= '" _
                            & mCurrMonthDate.AddDays(1).ToString(SQLDATEFORMAT(False)) _
                            & "' order by trndate desc),a.openingbalance) from accounts a where a.openingdate <= '" _
                            & mCurrMonthDate.ToString(SQLDATEFORMAT(False)) _
                            & "' and a.basetype in (4,5) and (a.closingdate > '" _
                            & mCurrMonthDate.ToString(SQLDATEFORMAT(False)) _
                            & "' or a.status <> 9)) a  group by actype) a, accounttype at where a.actype = at.code and at.code between " _
                            & mFromType & " and " & mToType _
                            & " group by code, accountname  order by code"
            Else
                ' The innermost derived table gives a GL account only to the one code its inner
                ' select picks for each GL number. Other types sharing that GL get a null GL,
                ' their balance subqueries return null and SUM ignores them, so a shared GL
                ' balance is counted once while account counts still cover every type. Each
                ' balance is the GL closingbalance on the latest TrnDate on or before the snapshot
                ' date.
                strSQL = "Select 0 as code, AccountName = (case basetype when 2 then 'Saving Bank' when 3 then 'Current Account'  else 'Term Deposit' end),  sum(prevyear) as prevyear, sum(prevmonth) as prevmonth, sum(currmonth) as currmonth,  cast(abs(sum(prevyearbal)/100000) as decimal(10,2)) as prevyearbal, cast(abs(sum(prevmonthbal)/100000) as decimal(10,2)) as prevmonthbal ,  cast(abs(sum(currmonthbal)/100000) as decimal(10,2)) as currmonthbal from ( Select Basetype,  prevyear = (Select count(*) from accounts where basetype = at1.basetype and openingdate < ='" _
                            & mPrevYearDate.ToString(SQLDATEFORMAT(False)) _
                            & "'  and actype = at1.code and (closingdate> '" _
                            & mPrevYearDate.ToString(SQLDATEFORMAT(False)) _
                            & "' or status <> 9)),  prevmonth = (Select count(*) from accounts where basetype = at1.basetype and openingdate < ='" _
                            & mPrevMonthDate.ToString(SQLDATEFORMAT(False)) _
                            & "'  and actype = at1.code and (closingdate > '" _
                            & mPrevMonthDate.ToString(SQLDATEFORMAT(False)) _
                            & "' or status <> 9) ),  currmonth = (Select count(*) from accounts where basetype = at1.basetype and openingdate < ='" _
                            & mCurrMonthDate.ToString(SQLDATEFORMAT(False)) _
                            & "'  and actype = at1.code and (closingdate> '" _
                            & mCurrMonthDate.ToString(SQLDATEFORMAT(False)) _
                            & "' or status <> 9)),  prevYearbal =  (Select top 1 closingbalance from balances where Trndate<='" _
                            & mPrevYearDate.ToString(SQLDATEFORMAT(False)) _
                            & "'  and acno = at.glaccountnumber order by trndate desc) ,   prevmonthbal = (Select top 1 closingbalance from balances where Trndate <='" _
                            & mPrevMonthDate.ToString(SQLDATEFORMAT(False)) _
                            & "'  and acno = at.glaccountnumber order by trndate desc) ,   currmonthbal = (Select top 1 closingbalance from balances where Trndate <='" _
                            & mCurrMonthDate.ToString(SQLDATEFORMAT(False)) _
                            & "'  and acno = at.glaccountnumber Order By TrnDate Desc) from  ( Select b.glaccountnumber, a.code  from accounttype a  left outer join (Select distinct glaccountnumber , (Select top 1 code from accounttype where glaccountnumber is not null  and glaccountnumber = at.glaccountnumber) as code from accounttype at ) b  on b.code = a.code where a.glaccountnumber is not null  and basetype in(2,3,6) ) at,accounttype at1 where basetype in (2,3,6) and at1.code = at.code) b  group by basetype "
            End If
            ' The same DataTable is filled and reassigned; an empty result means no report.
            dt = OpenDataTable(strSQL, dt, "", True)
            ' Returns Nothing and leaves blnData as the caller set it.
            If dt.Rows.Count <= 0 Then
                GetLoanAdvanceReport = Nothing
                Exit Function
            End If

            ' As in the yearly return, a False from GetReport leaves the result Nothing and
            ' blnData unset.
            If mRepObj.GetReport(11083, Enums.EnumClass.RptFileTypeEnum.RPT_CRYSTAL, True) = True Then
                mRepObj.m_Report.Database.Tables(0).SetDataSource(dt)

                CType(mRepObj.m_Report.ReportDefinition.ReportObjects("txtBank"), TextObject).Text = gStrRepHeader

                CType(mRepObj.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                ' The date is joined with &, so it uses the default date conversion for the
                ' current culture. Because the time part is midnight, only the date appears.
                CType(mRepObj.m_Report.ReportDefinition.ReportObjects("txtPrevYear"), TextObject).Text = "As On " & mPrevYearDate
                ' Month labels use MMM-yyyy, so 31-May-2024 prints as May-2024.
                CType(mRepObj.m_Report.ReportDefinition.ReportObjects("txtPrevMonth"), TextObject).Text = "Previous Month " & mPrevMonthDate.ToString("MMM-yyyy")
                CType(mRepObj.m_Report.ReportDefinition.ReportObjects("txtCurrMonth"), TextObject).Text = "Current Month " & mCurrMonthDate.ToString("MMM-yyyy")

                ' Both modes share one layout. The title and the choice of suppressed footer tell
                ' them apart, with exactly one of the two report footers left visible.
                If mLoanAdvance = True Then
                    CType(mRepObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Loan Advance Report as On " & mCurrMonthDate.ToString("MMM-yyyy")
                    mRepObj.m_Report.ReportDefinition.Sections("ReportFooterSection1").SectionFormat.EnableSuppress = True
                    mRepObj.m_Report.ReportDefinition.Sections("ReportFooterSection2").SectionFormat.EnableSuppress = False
                Else
                    CType(mRepObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Business Budget (To be Submitted on or before 5th of Every Month) (Position to reach this office for the month of  " & mCurrMonthDate.ToString("MMM-yyyy")
                    mRepObj.m_Report.ReportDefinition.Sections("ReportFooterSection1").SectionFormat.EnableSuppress = False
                    mRepObj.m_Report.ReportDefinition.Sections("ReportFooterSection2").SectionFormat.EnableSuppress = True
                End If
                GetLoanAdvanceReport = mRepObj.m_Report
                blnData = True
            End If
        Catch ex As Exception
            ' Failures are rethrown through LANVOVEXError with this method's name.
            Throw LANVOVEXError(ex, "GetLoanAdvanceReport", g_modName, True)
        End Try
    End Function

End Class
