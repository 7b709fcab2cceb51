' Builds the Branch Profile Crystal report for one branch as a fixed-width text listing, one
' printed line per DataTable row. GetBranchProfile goes through the numbered sections in order.
' For each one it appends a heading, then either blank underscore rulings for manual entry,
' figures from its own count and sum queries, or the rows added by a shared summary helper that is
' handed the same table. Most queries are written twice, once for Oracle and once for SQL Server,
' and DBType picks one; both forms return the same column names, so the formatting code after them
' is shared. A helper returning False, or a report definition that fails to load, ends the method
' with Nothing. When every section has been appended, the table becomes the report's data source,
' the header and footer text is stamped, and blndata tells the caller whether a report came back.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Math
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient

Partial Public Class clsReport3
    Inherits clsCommon


    ''' <summary>
    ''' StDate and Enddate bound the range-based sections, such as guarantees, deposits, clearing
    ''' and limits. Several sections use StDate alone as the day being reported (lockers, users,
    ''' credit lines, inward clearing), while WorkingDate drives the dormancy test, standing
    ''' instructions, RD dues and the header caption; it is read but never reassigned here. userid
    ''' and terminalid appear only in the page header. blndata is set only at the two exits that
    ''' reach the end of the section list, so an early Return Nothing leaves the caller's value
    ''' untouched.
    ''' </summary>
    Public Function GetBranchProfile(ByRef blndata As Boolean, ByVal BrCode As Integer, ByRef WorkingDate As Date, ByVal StDate As Date, ByVal Enddate As Date, ByVal userid As String, ByVal terminalid As Int32) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Receives the return value of every StringToRs call; each assignment overwrites the last
        ' and the value is never tested, so a failed append does not stop the report.
        Dim blnCurrency As Boolean
        ' row serves the per-row loops of the clearing, NPA, government and utility sections; row1
        ' and row2 are the two separate passes over the voucher rows in section 44.
        Dim row, row1, row2 As DataRow
        ' Holds the derived total, opening plus new minus closed, for the deposit-overdue count
        ' and amount lines, with DBNull parts counted as zero.
        Dim dblAmount As Decimal
        ' rsTemp accumulates every printed line and is finally bound to the report. rsrep is
        ' replaced by each OpenDataTable call, so a section reads only the result of its own
        ' query.
        Dim rsTemp, rsrep As DataTable
        rsTemp = New DataTable
        rsrep = New DataTable
        Dim clsCallReportObj As New clsCallReport
        Dim clsSqlServerObj As New clsSqlServer
        Dim strSql As String
        Dim strStringToPrint As String
        ' Running total for section 44, reset to zero between the count pass and the amount pass
        ' so the two totals do not mix.
        Dim dec As Decimal

        Try

            ' Loads the report definition into clsCallReportObj.m_Report, which is later given
            ' rsTemp as its data. If loading fails, nothing is queried and the caller gets Nothing
            ' with blndata unchanged.
            If (clsCallReportObj.GetReport(207, 1, True) = False) Then Return Nothing


            ' The where code = 0 filter exists to get a table with the four columns code, scode,
            ' descr and descr1. The printed lines are added to this table and it is bound to the
            ' report's first table at the end; any row the query does match stays ahead of the
            ' printed lines.
            strSql = "select code ,code as scode ,customerremarks as descr, customerremarks as descr1 from customer where code =0"
            AddToLog("GetBranchProfile", strSql)
            rsTemp = OpenDataTable(strSql, "", True)

            ' An empty string adds a blank first line. The following literal lines form section 1,
            ' whose underscore fields are left for manual entry because no query backs them.
            blnCurrency = StringToRs(rsTemp, "")
            blnCurrency = StringToRs(rsTemp, "1.  Staff Attendance Status     Officer       Cashier           Clerk          Sub-Staff    ")
            blnCurrency = StringToRs(rsTemp, "---------------------------------------------------------------------------------------------")
            blnCurrency = StringToRs(rsTemp, "             Present         _____________    _______________   _____________  _____________")
            blnCurrency = StringToRs(rsTemp, "             On Leave        _____________    _______________   _____________  _____________")
            blnCurrency = StringToRs(rsTemp, "             _______________________________________________________________________________")
            blnCurrency = StringToRs(rsTemp, "             Total           ")
            blnCurrency = StringToRs(rsTemp, "             _______________________________________________________________________________")

            ' Section 2 writes only its heading here. The account rows come from
            ' PrintAcSummaryList, which is given StDate alone, the branch and a 0 argument.
            blnCurrency = StringToRs(rsTemp, "2.  Accounts Status     Opening         New Opened      A/c's Closed    Total A/c    Opening Bal        Closing Bal ")
            blnCurrency = StringToRs(rsTemp, "-------------------------------------------------------------------------------------------------------------------")
            ' Every helper call below follows the same rule: it receives rsTemp at this point in
            ' the sequence, and a False result abandons the whole report with Nothing, discarding
            ' the sections already built.
            If (PrintAcSummaryList(rsTemp, StDate, BrCode, 0) = False) Then Return Nothing

            blnCurrency = StringToRs(rsTemp, "3.  Cheque Book Status        Opening             Received              Issued          Total Cheque Books")
            blnCurrency = StringToRs(rsTemp, "----------------------------------------------------------------------------------------------------------")

            ' Unlike the account summary above, ChequeStock is given both ends of the period as
            ' well as the branch.
            If (ChequeStock(rsTemp, StDate, Enddate, BrCode) = False) Then Return Nothing

            blnCurrency = StringToRs(rsTemp, "4.  Stop payment Status                 Opening             New Issued      Rev./Canc.     Total ")
            blnCurrency = StringToRs(rsTemp, "-------------------------------------------------------------------------------------------------")
            ' StopPaySumm gets the same period, the branch and a trailing 0, matching the argument
            ' pattern of PrintAcSummaryList.
            If (StopPaySumm(rsTemp, StDate, Enddate, BrCode, 0) = False) Then Return Nothing

            ' Section 5 needs sixteen figures: a count and a clearbalance sum for each of four
            ' conditions, once for basetype 3 and once for basetype 2 with actype 5. All of them
            ' come back as one row. The Oracle form builds that row from scalar subqueries over
            ' dual and compares dates with to_date on the GetDateStringForSQL text of WorkingDate.
            ' The last four columns use each account type's dormentperiod, reached by joining
            ' Accounts to AccountType on BaseType and on Actype = code, and leave out rows whose
            ' status is 9.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = " select (select count(*) from Accounts where basetype =3 and status =2) InOpCurTot, " & _
                " (select sum(clearbalance) from Accounts , AccountMaster where basetype =3 and status =2 and Accounts.acno = AccountMaster.Acno) InOpCurAmt, " & _
                " (select count(*) from Accounts where basetype =2 and actype=5 and status =2) InOpSavTot, " & _
                " (select sum(clearbalance) from Accounts , AccountMaster where basetype =2 and actype=5 and status =2 and Accounts.acno = AccountMaster.Acno) InOpSavAmt, " & _
                " (select count(*) from Accounts where basetype =3 and status =7) WSCurTot, " & _
                " (select sum(clearbalance) from Accounts, AccountMaster where basetype =3 and status =7 and Accounts.acno = AccountMaster.Acno) WSCurAmt, " & _
                " (select count(*) from Accounts where basetype =2 and actype=5 and status =7) WSSavTot, " & _
                " (select sum(clearbalance) from Accounts, AccountMaster where basetype =2 and actype=5 and status =7 and Accounts.acno = AccountMaster.Acno) WSSavAmt, " & _
                " (select count(*) from Accounts where basetype =3 and status =8) OSCurTot, " & _
                " (select sum(clearbalance) from Accounts, AccountMaster where basetype =3 and status =8 and Accounts.acno = AccountMaster.Acno) OSCurAmt, " & _
                " (select count(*) from Accounts where basetype =2 and actype=5 and status =8) OSSavTot, " & _
                " (select sum(clearbalance) from Accounts, AccountMaster where basetype =2 and actype=5 and status =8 and Accounts.acno = AccountMaster.Acno) OSSavAmt, " & _
                " (select count(*) from Accounts, AccountMaster, AccountType where Accounts.basetype =3 and nvl(status,0)<>9 and Accounts.acno = AccountMaster.Acno " & _
                " and Accounts.BaseType=AccountType.BaseType and Actype=AccountType.code and (lastoperationdate -to_date('" & _
                GetDateStringForSQL(WorkingDate, False) & "'))>AccountType.dormentperiod) DCurTot, " & _
                " (select sum(clearbalance) from Accounts, AccountMaster,AccountType where AccountType.basetype =3 and nvl(status,0)<>9 and " & _
                " Accounts.BaseType=AccountType.BaseType and " & _
                " Actype=AccountType.code and Accounts.acno = AccountMaster.Acno and (lastoperationdate - to_date('" & _
                GetDateStringForSQL(WorkingDate, False) & "'))>AccountType.dormentperiod) DCurAmt, " & _
                " (select count(*) from Accounts,AccountMaster, AccountType where Accounts.basetype =2 and actype=5 and nvl(status,0)<>9 and Accounts.BaseType=AccountType.BaseType " & _
                " and Actype=AccountType.code and Accounts.acno = AccountMaster.Acno and (lastoperationdate-to_date('" & _
                GetDateStringForSQL(WorkingDate, False) & "'))>AccountType.dormentperiod) DSavTot, " & _
                " (select sum(clearbalance) from Accounts, AccountMaster, AccountType where Accounts.basetype =2 and actype=5 and nvl(status,0)<>9 and Accounts.BaseType=AccountType.BaseType " & _
                " and Actype=AccountType.code and Accounts.acno = AccountMaster.Acno and (lastoperationdate-to_date('" & _
                GetDateStringForSQL(WorkingDate, False) & "'))>AccountType.dormentperiod) DSavAmt " & _
                " from dual"
            Else
                ' The SQL Server form uses T-SQL's alias = subquery syntax, so no FROM clause is
                ' needed, and IsNull in place of nvl. In the D columns, datediff(day,
                ' lastoperationdate, WorkingDate) > dormentperiod keeps accounts idle longer than
                ' their type allows. For example, an account last operated 400 days before
                ' WorkingDate whose type has a dormentperiod of 365 is counted; at 300 days it is
                ' not.
                strSql = " select InOpCurTot=(select count(*) from Accounts where basetype =3 and status =2), " & _
                " InOpCurAmt=(select sum(clearbalance) from Accounts , AccountMaster where basetype =3 and status =2 and Accounts.acno = AccountMaster.Acno), " & _
                " InOpSavTot=(select count(*) from Accounts where basetype =2 and actype=5 and status =2), " & _
                " InOpSavAmt=(select sum(clearbalance) from Accounts , AccountMaster where basetype =2 and actype=5 and status =2 and Accounts.acno = AccountMaster.Acno), " & _
                " WSCurTot=(select count(*) from Accounts where basetype =3 and status =7), " & _
                " WSCurAmt=(select sum(clearbalance) from Accounts, AccountMaster where basetype =3 and status =7 and Accounts.acno = AccountMaster.Acno), " & _
                " WSSavTot=(select count(*) from Accounts where basetype =2 and actype=5 and status =7), " & _
                " WSSavAmt=(select sum(clearbalance) from Accounts, AccountMaster where basetype =2 and actype=5 and status =7 and Accounts.acno = AccountMaster.Acno), " & _
                " OSCurTot=(select count(*) from Accounts where basetype =3 and status =8), " & _
                " OSCurAmt=(select sum(clearbalance) from Accounts, AccountMaster where basetype =3 and status =8 and Accounts.acno = AccountMaster.Acno), " & _
                " OSSavTot=(select count(*) from Accounts where basetype =2 and actype=5 and status =8), " & _
                " OSSavAmt=(select sum(clearbalance) from Accounts, AccountMaster where basetype =2 and actype=5 and status =8 and Accounts.acno = AccountMaster.Acno), " & _
                " DCurTot=(select count(*) from Accounts, AccountMaster, AccountType where Accounts.basetype =3 and IsNull(status,0)<>9 and Accounts.acno = AccountMaster.Acno " & _
                " and Accounts.BaseType=AccountType.BaseType and Actype=AccountType.code and datediff(day,lastoperationdate,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')>AccountType.dormentperiod), " & _
                " DCurAmt=(select sum(clearbalance) from Accounts, AccountMaster,AccountType where AccountType.basetype =3 and IsNull(status,0)<>9 and " & _
                " Accounts.BaseType=AccountType.BaseType and " & _
                " Actype=AccountType.code and Accounts.acno = AccountMaster.Acno and datediff(day,lastoperationdate,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')>AccountType.dormentperiod), " & _
                " DSavTot=(select count(*) from Accounts,AccountMaster, AccountType where Accounts.basetype =2 and actype=5 and IsNull(status,0)<>9 and Accounts.BaseType=AccountType.BaseType " & _
                " and Actype=AccountType.code and Accounts.acno = AccountMaster.Acno and datediff(day,lastoperationdate,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')>AccountType.dormentperiod), " & _
                " DSavAmt=(select sum(clearbalance) from Accounts, AccountMaster, AccountType where Accounts.basetype =2 and actype=5 and IsNull(status,0)<>9 and Accounts.BaseType=AccountType.BaseType " & _
                " and Actype=AccountType.code and Accounts.acno = AccountMaster.Acno and datediff(day,lastoperationdate,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')>AccountType.dormentperiod) "
            End If

            ' The result is read straight through Rows(0) below with no Nothing or row-count
            ' check. A scalar-subquery select returns exactly one row, and counts that find
            ' nothing come back as 0.
            rsrep = OpenDataTable(strSql, "", True)

            ' Section 5 prints two blocks, Current Ac from the basetype 3 columns and Saving Ac
            ' from the basetype 2 / actype 5 columns. Each block has a No.'s line and an Amount
            ' line whose four fields follow the heading order: status 2, status 7, status 8, then
            ' the dormancy test.
            blnCurrency = StringToRs(rsTemp, "5.  A/c's Operation        Inoperative    Withdrawl Stoped     Operation Stoped     Dorment ")
            blnCurrency = StringToRs(rsTemp, "----------------------------------------------------------------------------------------------------------")
            strStringToPrint = Space(10) & "Current Ac "
            blnCurrency = StringToRs(rsTemp, strStringToPrint)
            ' setStrVal gives each count a 6-wide field, and the Space runs between fields line
            ' the figures up under the four heading words. Moving a heading word means adjusting
            ' these gaps to match.
            strStringToPrint = Space(10) & "No.'s " & Space(16) & setStrVal(rsrep.Rows(0).Item("InOpCurTot"), 6, 0) & Space(14) & setStrVal(rsrep.Rows(0).Item("WSCurTot"), 6, 0) & Space(15) & setStrVal(rsrep.Rows(0).Item("OSCurTot"), 6, 0) & Space(6) & setStrVal(rsrep.Rows(0).Item("DCurTot"), 6, 0)
            blnCurrency = StringToRs(rsTemp, strStringToPrint)
            ' VB6.Format with "0.00" prints each sum to two decimals, so 1234.5 becomes 1234.50,
            ' before it goes into a 10-wide field. The gaps here are narrower than on the count
            ' line to make room for the wider values.
            strStringToPrint = Space(10) & "Amount " & Space(11) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("InOpCurAmt"), "0.00"), 10, 0) & Space(10) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("WSCurAmt"), "0.00"), 10, 0) & Space(11) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("OSCurAmt"), "0.00"), 10, 0) & Space(2) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("DCurAmt"), "0.00"), 10, 0)
            blnCurrency = StringToRs(rsTemp, strStringToPrint)
            strStringToPrint = Space(10) & "Saving Ac  "
            blnCurrency = StringToRs(rsTemp, strStringToPrint)
            strStringToPrint = Space(10) & "No.'s " & Space(16) & setStrVal(rsrep.Rows(0).Item("InOpSavTot"), 6, 0) & Space(14) & setStrVal(rsrep.Rows(0).Item("WSSavTot"), 6, 0) & Space(15) & setStrVal(rsrep.Rows(0).Item("OSSavTot"), 6, 0) & Space(6) & setStrVal(rsrep.Rows(0).Item("DSavTot"), 6, 0)
            blnCurrency = StringToRs(rsTemp, strStringToPrint)
            ' The savings amount line uses 8-wide fields with gaps 2 wider than the
            ' current-account line, which keeps the same starting columns for shorter values.
            strStringToPrint = Space(10) & "Amount " & Space(13) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("InOpSavAmt"), "0.00"), 8, 0) & Space(12) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("WSSavAmt"), "0.00"), 8, 0) & Space(13) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("OSSavAmt"), "0.00"), 8, 0) & Space(4) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("DSavAmt"), "0.00"), 8, 0)
            blnCurrency = StringToRs(rsTemp, strStringToPrint)

            blnCurrency = StringToRs(rsTemp, "        __________________________________________________________________________________________________")

            ' Section 8 prints two data lines, counts then amounts. Each line has opening (issued
            ' before StDate), new (issuedate inside the period), clos (expirydate inside the
            ' period) and a derived total, all limited to this branch and to rows whose status is
            ' not 9.
            blnCurrency = StringToRs(rsTemp, "8.  Bank Guarantee Status       Opening        New Issued           Ren.Due              Total")
            blnCurrency = StringToRs(rsTemp, "----------------------------------------------------------------------------------------------")

            ' On Oracle, the new and clos figures come from one-row derived tables b and c joined
            ' to the outer count. They must appear in GROUP BY to be selected next to count(*).
            ' Because of that grouping, the statement returns no row when no guarantee was issued
            ' before StDate, and the Rows.Count test below then skips the line. This pattern
            ' recurs in most Oracle branches below.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = "select count(*) as tot,b.new,c.clos from GuaranteeIssue a, " & _
                " (select count(*) as new from  GuaranteeIssue where nvl(status,0) <> 9 and branchcode =" & BrCode & " and issuedate between '" & _
                 GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "') b, " & _
                 " (select count(*) as clos from  GuaranteeIssue where nvl(status,0) <> 9 and branchcode=" & BrCode & " and expirydate between '" & _
                 GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "') c " & _
                 " where nvl(status,0) <> 9 and branchcode =" & _
                 BrCode & " and issuedate < '" & GetDateStringForSQL(StDate, False) & "'  group by b.new,c.clos "
            Else
                ' The SQL Server form uses scalar subqueries for new and clos over an ungrouped
                ' count, so it returns exactly one row even when every count is zero. Dates are
                ' written with SQLDATEFORMAT rather than GetDateStringForSQL.
                strSql = "select count(*) as tot,(select count(*) from  GuaranteeIssue  where IsNull(status,0) <> 9 and branchcode =" & BrCode & " and issuedate between '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & _
                 Enddate.ToString(SQLDATEFORMAT(False)) & "') as new, " & _
                 " (select count(*) from  GuaranteeIssue where isNull(status,0) <> 9 and  branchcode=" & BrCode & " and expirydate between '" & _
                  StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "') as clos " & _
                  " from GuaranteeIssue where isNull(status,0) <> 9 and branchcode =" & BrCode & " and issuedate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' "
            End If

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)

            ' This guards against OpenDataTable returning Nothing as well as an empty result,
            ' which is what the grouped Oracle form produces when there is no opening data.
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    ' The total field is tot + New - clos, worked out late-bound on the row
                    ' Objects, which Option Strict Off allows. For example, 10 opening plus 3 new
                    ' minus 2 expired prints 11. Counts cannot be null, so no DBNull guard is used
                    ' here, unlike the amount line.
                    blnCurrency = StringToRs(rsTemp, "        No.'s           " & setStrVal(rsrep.Rows(0).Item("tot"), 14, 0) & setStrVal(rsrep.Rows(0).Item("New"), 14, 0) & setStrVal(rsrep.Rows(0).Item("clos"), 22, 0) & setStrVal(rsrep.Rows(0).Item("tot") + rsrep.Rows(0).Item("New") - rsrep.Rows(0).Item("clos"), 18, 0))
                End If
            End If

            ' This is the amount version of the guarantee query: the same three filters, but
            ' summing amount instead of counting rows. On Oracle any of the sums can come back
            ' null when no row matches.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = " select sum(amount) as tot,b.new,c.clos  from GuaranteeIssue a," & _
                "(select sum(amount) as new from  GuaranteeIssue  where nvl(status,0) <> 9 and branchcode =" & BrCode & " and issuedate between '" & _
                GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "') b, " & _
                " (select sum(amount) as clos from  GuaranteeIssue where nvl(status,0) <> 9 and  branchcode=" & BrCode & " and expirydate between '" & _
                GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "') c " & _
                " where nvl(status,0) <> 9 and branchcode =" & BrCode & " and issuedate < '" & GetDateStringForSQL(StDate, False) & _
                "'  group by b.new,c.clos "
            Else
                ' On SQL Server, every sum is wrapped in isnull(...,0), so an empty match prints
                ' 0.00 instead of a null field.
                strSql = "select isnull(sum(amount),0) as tot,isnull((select sum(amount) from  GuaranteeIssue  where IsNull(status,0) <> 9 and branchcode =" & BrCode & " and issuedate between '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & _
                Enddate.ToString(SQLDATEFORMAT(False)) & "'),0) as new, " & _
                " isnull((select sum(amount) from  GuaranteeIssue where IsNull(status,0) <> 9 and  branchcode=" & BrCode & " and expirydate between '" & _
                StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "'),0) as clos " & _
                " from GuaranteeIssue where isNull(status,0) <> 9 and branchcode =" & BrCode & " and issuedate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' "
            End If

            rsrep = OpenDataTable(strSql, "", True)

            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    ' The total amount wraps each part in IIf(IsDBNull(...), 0, ...) so a null
                    ' Oracle sum counts as zero. For example, opening 50000.00 plus new 20000.00
                    ' minus expired 15000.00 prints 55000.00. IIf evaluates both branches; that is
                    ' harmless here because reading a DBNull item does not throw.
                    blnCurrency = StringToRs(rsTemp, "        Amount          " & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("tot"), "0.00"), 17, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("New"), "0.00"), 17, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("clos"), "0.00"), 24, 0) & Space(10) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(IIf(IsDBNull(rsrep.Rows(0)("tot")), 0, rsrep.Rows(0)("tot")) + IIf(IsDBNull(rsrep.Rows(0)("New")), 0, rsrep.Rows(0)("New")) - IIf(IsDBNull(rsrep.Rows(0)("clos")), 0, rsrep.Rows(0)("clos")), "0.00"), 21, 0))
                End If
            End If

            ' Section 9 has no data source; its number and amount fields are blank rulings for
            ' manual entry.
            blnCurrency = StringToRs(rsTemp, "9.  Letter Credit Status        ")

            blnCurrency = StringToRs(rsTemp, "        No,s            _____________     _______________    _____________     _______________")

            blnCurrency = StringToRs(rsTemp, "        Amount          _____________     _______________    _____________     _______________")

            blnCurrency = StringToRs(rsTemp, "        ______________________________________________________________________________________")

            ' Section 10 counts deposits with status other than 9 that matured before StDate
            ' (opening) or inside the period (new), and those closed (status 9) after maturity
            ' with closingdate inside the period (clos). The total is opening plus new minus clos.
            blnCurrency = StringToRs(rsTemp, "10. Deposit OverDue          Opening     New OverDue    Rev.from OD       Total Overdue")

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = " select count(*) as tot,b.new,c.clos from depositmaster a, " & _
                "(select count(*) as new from depositmaster  where branchcode =" & BrCode & " and nvl(status,0) <> 9 and maturitydate between  '" & _
                GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "') b ," & _
                "(select count(*) as clos from depositmaster where branchcode =" & BrCode & " and status = 9 and maturitydate < closingdate" & _
                " and closingdate between  '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "') c " & _
                " where branchcode =" & BrCode & " and nvl(status,0) <> 9 and maturitydate < '" & _
                GetDateStringForSQL(StDate, False) & "' group by b.new,c.clos "
            Else
                ' The SQL Server form again returns exactly one row, so the count line is printed
                ' even when every figure is 0.
                strSql = "select count(*) as tot, (select count(*) from depositmaster  where branchcode =" & BrCode & " and IsNull(status,0) <> 9 and maturitydate between  '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & _
                Enddate.ToString(SQLDATEFORMAT(False)) & "') as new , " & _
                " (select count(*) from depositmaster where branchcode =" & BrCode & " and status = 9 and maturitydate < closingdate and closingdate between  '" & StDate.ToString(SQLDATEFORMAT(False)) & _
                "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "') as clos  from depositmaster where branchcode =" & _
                BrCode & " and isNull(status,0) <> 9 and maturitydate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' "
            End If

            rsrep = OpenDataTable(strSql, "", True)

            ' Unlike the neighbouring sections, only the row count is tested here before rsrep is
            ' read.
            If rsrep.Rows.Count > 0 Then
                ' For example, 12 overdue at the start, 5 newly overdue and 4 closed after
                ' maturity gives dblAmount = 13. IsDBNull guards are kept even though count(*)
                ' itself is never null.
                dblAmount = IIf(IsDBNull(rsrep.Rows(0)("tot")), 0, rsrep.Rows(0)("tot")) + IIf(IsDBNull(rsrep.Rows(0)("New")), 0, rsrep.Rows(0)("New")) - IIf(IsDBNull(rsrep.Rows(0)("clos")), 0, rsrep.Rows(0)("clos"))

                blnCurrency = StringToRs(rsTemp, "        No.of A/c's   " & setStrVal(rsrep.Rows(0).Item("tot"), 15, 0) & setStrVal(rsrep.Rows(0).Item("New"), 16, 0) & setStrVal(rsrep.Rows(0).Item("clos"), 16, 0) & setStrVal(dblAmount, 16, 0))
            End If

            ' The same three deposit filters are used again, now summing maturityamount, so the
            ' amount line lines up under the count line.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = " select sum(maturityamount) as tot,b.new,c.clos from depositmaster a, " & _
                " (select sum(maturityamount) as new from depositmaster  where branchcode =" & BrCode & " and nvl(status,0) <> 9 and maturitydate between  '" & _
                GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "') b , " & _
                " (select sum(maturityamount) as clos from depositmaster where branchcode =" & BrCode & " and status = 9 and maturitydate < closingdate and  closingdate between  '" & _
                GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & _
                "') c  where branchcode =" & BrCode & " and nvl(status,0) <> 9 and maturitydate < '" & GetDateStringForSQL(StDate, False) & "'  group by b.new,c.clos "
            Else
                strSql = "select isnull(sum(maturityamount),0) as tot, isnull((select sum(maturityamount) from depositmaster  where branchcode =" & BrCode & " and IsNull(status,0) <> 9 and maturitydate between  '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & _
                    Enddate.ToString(SQLDATEFORMAT(False)) & "'),0) as new , " & _
                    " isnull((select sum(maturityamount) from depositmaster where branchcode =" & BrCode & " and status = 9 and maturitydate < closingdate and  closingdate between  '" & StDate.ToString(SQLDATEFORMAT(False)) & _
                    "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "'),0) as clos  from depositmaster where branchcode =" & _
                    BrCode & " and IsNull(status,0) <> 9 and maturitydate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' "
            End If

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then

                    dblAmount = IIf(IsDBNull(rsrep.Rows(0)("tot")), 0, rsrep.Rows(0)("tot")) + IIf(IsDBNull(rsrep.Rows(0)("New")), 0, rsrep.Rows(0)("New")) - IIf(IsDBNull(rsrep.Rows(0)("clos")), 0, rsrep.Rows(0)("clos"))

                    ' dblAmount is reused for the derived amount total. It goes through the same
                    ' "0.00" format as the other three fields, and the field widths (18, then 19)
                    ' are set to start under the count line's columns.
                    blnCurrency = StringToRs(rsTemp, "        Amount        " & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("tot"), "0.00"), 18, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("New"), "0.00"), 19, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("clos"), "0.00"), 19, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(dblAmount, "0.00"), 19, 0))
                End If
            End If
            blnCurrency = StringToRs(rsTemp, "        ___________________________________________________________________________________")
            ' Sections 11 to 13 are static templates: headings and underscore rulings with no
            ' query behind them.
            blnCurrency = StringToRs(rsTemp, "11. Income Leakage Status      Charges         Interest            Commission        Exchange   ")

            blnCurrency = StringToRs(rsTemp, "        Default               _____________    _______________   _______________   _____________")

            blnCurrency = StringToRs(rsTemp, "        Actual Charged        _____________    _______________   _______________   _____________")

            blnCurrency = StringToRs(rsTemp, "        Any Difference        _____________    _______________   _______________   _____________")

            blnCurrency = StringToRs(rsTemp, "12. Loan Application Status     Opening        New Received       Sanctioned        Net Pending")

            blnCurrency = StringToRs(rsTemp, "        No.'s                 _____________   _______________    _______________   _____________")

            blnCurrency = StringToRs(rsTemp, "        Amount                _____________   _______________    _______________   _____________")

            blnCurrency = StringToRs(rsTemp, "        ________________________________________________________________________________________")
            blnCurrency = StringToRs(rsTemp, "13. Office Purchasing Bill Payment  ")
            blnCurrency = StringToRs(rsTemp, "                               Till Date Due   Todays            Old Paid           Total Pending")

            blnCurrency = StringToRs(rsTemp, "        No. of Bills           ____________   _______________    _______________    _____________")

            blnCurrency = StringToRs(rsTemp, "        Amount                 ____________   _______________    _______________    _____________")

            blnCurrency = StringToRs(rsTemp, "")
            blnCurrency = StringToRs(rsTemp, "        _________________________________________________________________________________________")

            ' Section 14 prints one line per result row, showing the clearing type, cheque count
            ' and amount.
            blnCurrency = StringToRs(rsTemp, "14. O/W Clearing Send      No. of Cheqs.   Amount      ")

            ' GetIsNullForSQL is spliced in as the function applied to (expr,0), so this one
            ' statement serves both database types without a DBType branch. Rows are grouped by
            ' clgtype, lotno and lotdate, but only clgtype is printed, so one clearing type with
            ' two lots yields two lines that carry the same type label.
            strSql = " select " & GetIsNullForSQL() & "(clgtype,0) as clgtype ,count(*) as cnt," & GetIsNullForSQL() & "(sum(amount),0) as amt, " & GetIsNullForSQL() & "(lotno,0) as lotno,lotdate " & _
            " from ClearingTransactions where crdr = 2 and authorised = 1 and branchcode =" & BrCode & " and trndate between  '" & _
                GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' group by clgtype,lotno,lotdate "

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    ' The loop skips cleanly when no outward clearing was authorised in the
                    ' period. The Rows.Count test above only guards against an empty table.
                    For Each row In rsrep.Rows
                        blnCurrency = StringToRs(rsTemp, "        Clg Type - " & setStrVal(row.Item("clgtype"), 3, 0) & setStrVal(row.Item("cnt"), 15, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(row.Item("Amt"), "0.00"), 18, 0))
                    Next
                End If
            End If

            blnCurrency = StringToRs(rsTemp, "        _____________________________________________________________________________________")
            blnCurrency = StringToRs(rsTemp, "15. I/W Clearing Received")

            ' Section 15 unions two ungrouped aggregates, so it returns exactly two rows, labelled
            ' '1' and '6'. The first comes from dailytransactions with crdr 5 and the second from
            ' InwardReturn, both limited to StDate's trndate rather than the whole period, with
            ' missing sums turned into 0.
            strSql = " select '1' as clgtype,count(*) as cnt," & GetIsNullForSQL() & "(sum(amount),0) as amt from dailytransactions where branchcode =" & BrCode & " and trndate ='" & _
                    GetDateStringForSQL(StDate, False) & "' and authorised = 1 and crdr =5 " & _
                     " Union All select '6' as clgtype ,count(*) as cnt," & GetIsNullForSQL() & "(sum(amount),0) as amt from InwardReturn where branchcode =" & _
                     BrCode & " and trndate ='" & GetDateStringForSQL(StDate, False) & "' and authorised = 1 "

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    For Each row In rsrep.Rows
                        ' The amount field here is 19 wide, one more than in the outward clearing
                        ' loop, which shifts the amounts one column to the right.
                        blnCurrency = StringToRs(rsTemp, "        Clg Type - " & setStrVal(row.Item("clgtype"), 3, 0) & setStrVal(row.Item("cnt"), 15, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(row.Item("Amt"), "0.00"), 19, 0))
                    Next
                End If
            End If

            blnCurrency = StringToRs(rsTemp, "        _____________________________________________________________________________________")
            ' Section 16 prints a count line and an amount line for customer credit lines. The
            ' first field covers lines that started before StDate with status other than 9, the
            ' second covers lines started before StDate with usedamount above 0, and the third
            ' covers lines starting exactly on StDate.
            blnCurrency = StringToRs(rsTemp, "16. Customer Cr. Line Status          Opening          Sanctioned         Exhausted       ")

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = " select count(*) as amt,b.used,c.new  from CustomerCreditLine a, " & _
                " (select count(*) as used from CustomerCreditLine  where usedamount > 0 and branchcode =" & BrCode & " and startdate < '" & _
                GetDateStringForSQL(StDate, False) & "') b, " & _
                " (select count(*) as new from CustomerCreditLine where branchcode =" & BrCode & " and startdate = '" & GetDateStringForSQL(StDate, False) & "') c " & _
                " where branchcode =" & BrCode & " and NVl(status,0) <> 9 and startdate < '" & GetDateStringForSQL(StDate, False) & "'  group by b.used,c.new "
            Else
                ' Only the outer count filters out status 9; the used and new subqueries count
                ' every status.
                strSql = "select count(*) as amt, (select count(*) from CustomerCreditLine where usedamount > 0 and branchcode =" & BrCode & " and startdate < '" & _
                 StDate.ToString(SQLDATEFORMAT(False)) & "') as used, (select count(*) from CustomerCreditLine where branchcode =" & BrCode & " and startdate = '" & _
                 StDate.ToString(SQLDATEFORMAT(False)) & _
                 "') as new from CustomerCreditLine where branchcode =" & BrCode & " and ISNULL(status,0) <> 9 and startdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' "
            End If

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)

            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    ' The fields are printed in the order Amt, used, New, which maps them
                    ' one-to-one onto the three heading columns after the label.
                    blnCurrency = StringToRs(rsTemp, "        No. of Customer    " & setStrVal(rsrep.Rows(0).Item("Amt"), 17, 0) & setStrVal(rsrep.Rows(0).Item("used"), 21, 0) & setStrVal(rsrep.Rows(0).Item("New"), 17, 0))
                End If
            End If

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = " select sum(amount) as amt,b.used,c.new from CustomerCreditLine a, " & _
                 " (select sum(usedamount) as used from CustomerCreditLine where usedamount > 0 and branchcode =" & BrCode & " and startdate < '" & GetDateStringForSQL(StDate, False) & "') b, " & _
                 " (select sum(amount) as new from CustomerCreditLine where branchcode =" & BrCode & " and startdate = '" & _
                 GetDateStringForSQL(StDate, False) & "') c " & " where branchcode =" & BrCode & _
                 " and nvl(status,0) <> 9 and startdate < '" & GetDateStringForSQL(StDate, False) & "' group by b.used,c.new "
            Else
                ' The amount form sums amount for the opening and new figures but usedamount for
                ' the used figure, each wrapped in isnull on SQL Server.
                strSql = "select isnull(sum(amount),0) as amt, isnull((select sum(usedamount) from CustomerCreditLine where usedamount > 0 and branchcode =" & _
                 BrCode & " and startdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "'),0) as used, isnull((select sum(amount) from CustomerCreditLine where branchcode =" & _
                 BrCode & " and startdate = '" & StDate.ToString(SQLDATEFORMAT(False)) & "'),0) as new from CustomerCreditLine where branchcode =" & BrCode & " and IsNull(status,0) <> 9 and startdate < '" & _
                 StDate.ToString(SQLDATEFORMAT(False)) & "'"
            End If

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    blnCurrency = StringToRs(rsTemp, "        Amount             " & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("Amt"), "0.00"), 17, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("used"), "0.00"), 21, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("New"), "0.00"), 17, 0))
                End If
            End If

            blnCurrency = StringToRs(rsTemp, "        ___________________________________________________________________________________________")

            blnCurrency = StringToRs(rsTemp, "17. Limit Status")


            blnCurrency = StringToRs(rsTemp, "      A./c's                    Opening     New Issued       Cancelled     Expired     Total")
            ' Section 17's rows come from LimitSumm, called with the period, the branch and 0. A
            ' False result ends the method with Nothing.
            If (LimitSumm(rsTemp, StDate, Enddate, BrCode, 0) = False) Then Return Nothing


            blnCurrency = StringToRs(rsTemp, "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")
            blnCurrency = StringToRs(rsTemp, "18. Outward Bills Status            Todays Added                      Upto Date")
            blnCurrency = StringToRs(rsTemp, "                             Realised         Amount      No. Of Bills     Realised          Amount")

            ' BillSumm fills section 18 under its two-line heading, with the same arguments and
            ' the same abort-on-False rule.
            If (BillSumm(rsTemp, StDate, Enddate, BrCode, 0) = False) Then Return Nothing
            blnCurrency = StringToRs(rsTemp, "20. Locker Status:     Appl.Pending      Alloted     Surrender     Rent Due      Today Oprted    Total")
            blnCurrency = StringToRs(rsTemp, "------------------------------------------------------------------------------------------------------")
            ' The first locker column, Appl.Pending, has no query and always shows 0. Each later
            ' query appends one fixed-width field, so if a query's table comes back Nothing or
            ' empty, that field is missing and the figures after it move left.
            strStringToPrint = setStrVal(0, 20, 0)

            ' Locker allotments are counted only where alloteddate equals StDate and status, with
            ' null read as 0, is 1.
            strSql = "select count(*) as alloted from locker where alloteddate='" & _
             GetDateStringForSQL(StDate, False) & "' and " & GetIsNullForSQL() & "(status,0)=1 and branchcode =" & BrCode
            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    strStringToPrint += setStrVal(rsrep.Rows(0).Item("alloted"), 20, 0)
                End If
            End If

            ' The surrender count uses the same alloteddate = StDate filter as the allotment count
            ' but looks for status 9.
            strSql = "select count(*) as surnder from locker where alloteddate='" & _
             GetDateStringForSQL(StDate, False) & "' and " & GetIsNullForSQL() & "(status,0)=9 and branchcode =" & BrCode
            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    strStringToPrint += setStrVal(rsrep.Rows(0).Item("surnder"), 15, 0)
                End If
            End If

            ' Rent due counts locker accounts whose duedate is on or before StDate and whose
            ' status is not 9, so overdue rent from earlier days is included as well.
            strSql = "select count(*) as rentdue from lockeraccount where duedate<='" & _
             GetDateStringForSQL(StDate, False) & "' and " & GetIsNullForSQL() & "(status,0)<>9 and branchcode =" & BrCode
            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    strStringToPrint += setStrVal(rsrep.Rows(0).Item("rentdue"), 13, 0)
                End If
            End If

            ' Today's operations count lockeraccount rows whose lastoperationdate equals StDate.
            ' The column ahead of the Total heading is never filled.
            strSql = "select count(*) as todayoperate from lockeraccount where lastoperationdate='" & _
             GetDateStringForSQL(StDate, False) & "' and " & GetIsNullForSQL() & "(status,0)=1 and branchcode =" & BrCode
            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    strStringToPrint += setStrVal(rsrep.Rows(0).Item("todayoperate"), 16, 0)
                End If
            End If

            ' The assembled locker fields are written as a single line after the "No.'s" label.
            blnCurrency = StringToRs(rsTemp, "No.'s  " & strStringToPrint)
            blnCurrency = StringToRs(rsTemp, "__________________________________________________________________________________________________")

            blnCurrency = StringToRs(rsTemp, "21. User  Status    New Added   Deleted     Total Users       Expired       Disabled    Login Failed")

            ' Section 21 is built into one line from six single-figure queries. This first
            ' assignment replaces the locker text held in strStringToPrint, and every later query
            ' appends to it.
            strSql = "select count(*) as opeing from users where creationdate='" & GetDateStringForSQL(StDate, False) & "' and authorised=1 and indicator=0 and branchcode =" & BrCode

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    strStringToPrint = " No.'s   " & setStrVal(rsrep.Rows(0).Item("opeing"), 18, 0)
                End If
            End If

            ' Deletions are users with indicator 9 whose modificationdate equals StDate.
            strSql = "select count(*) as delte from users where modificationdate='" & GetDateStringForSQL(StDate, False) & "' and indicator=9 and branchcode =" & BrCode

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    strStringToPrint += setStrVal(rsrep.Rows(0).Item("delte"), 12, 0)
                End If
            End If


            ' The total-users figure has no date filter; it counts every user of the branch whose
            ' indicator is not 9.
            strSql = "select count(*) as tot from users where indicator<>9 and branchcode =" & BrCode
            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    strStringToPrint += setStrVal(rsrep.Rows(0).Item("tot"), 18, 0)
                End If
            End If

            ' Expired counts active users (indicator 0) whose duedate is on or before StDate.
            strSql = "select count(*) as expired from users where duedate <='" & GetDateStringForSQL(StDate, False) & "' and indicator=0 and branchcode =" & BrCode
            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    strStringToPrint += setStrVal(rsrep.Rows(0).Item("expired"), 12, 0)
                End If
            End If

            ' The disabled count takes no date, so it reflects the current flag for every user of
            ' the branch.
            strSql = "select count(*) as disable from users where disabled=1 and branchcode =" & BrCode
            AddToLog("GetBranchProfile", strSql)

            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    strStringToPrint += setStrVal(rsrep.Rows(0).Item("disable"), 15, 0)
                End If
            End If

            ' Failed logins are counted over the half-open range from StDate to StDate plus one
            ' day. This catches every starttime on that day whatever its time part; an equality
            ' test against the date would only match midnight.
            strSql = "select count(*) loginfail from loginhistory  h,users u where u.code = h.userid and status = 0 and starttime >= '" & GetDateStringForSQL(StDate, False) & "' and starttime < '" & GetDateStringForSQL(StDate.AddDays(1), False) & "' and branchcode =" & BrCode

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    strStringToPrint += setStrVal(rsrep.Rows(0).Item("loginfail"), 14, 0)
                End If
            End If

            ' All six user fields are written as one row. A query that returned no table leaves
            ' its field out, shifting the rest left.
            blnCurrency = StringToRs(rsTemp, strStringToPrint)

            blnCurrency = StringToRs(rsTemp, "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")
            ' Section 22 is a static template with blank fields for manual entry.
            blnCurrency = StringToRs(rsTemp, "22. Flexi Deposit Status    Opening         To              From            Total          Nil Deposit")
            blnCurrency = StringToRs(rsTemp, "    No.Of a/c 's            _____________   _____________   _____________   _____________  _____________")
            blnCurrency = StringToRs(rsTemp, "    Amount                  _____________   _____________   _____________   _____________  _____________")
            blnCurrency = StringToRs(rsTemp, "                            ____________________________________________________________________________")
            blnCurrency = StringToRs(rsTemp, "23. Demand Draft Status     Issued           Paid      Cancelled   Re-Validated       Returned")

            ' DDIssueSumm supplies the rows under the section 23 heading. A False result abandons
            ' the report.
            If (DDIssueSumm(rsTemp, StDate, Enddate, BrCode, 0) = False) Then Return Nothing

            blnCurrency = StringToRs(rsTemp, "24. Banker Cheque/P.O.")
            ' BCIssueSumm is called without the trailing 0 that the other summary helpers take; a
            ' False result also abandons the report.
            If (BCIssueSumm(rsTemp, StDate, Enddate, BrCode) = False) Then Return Nothing

            blnCurrency = StringToRs(rsTemp, "        ___________________________________________________________________________________")
            blnCurrency = StringToRs(rsTemp, "25. Profit / Loss Status             Todays                              Upto Date    ")
            blnCurrency = StringToRs(rsTemp, "                           Income           Expenses              Income             Expenses          Net Position")

            ' Today's income and expence are sums of dailytransactions amounts for actype 2 within
            ' two acno ranges: the higher range is read as income and the lower as expence. On
            ' Oracle the expence figure comes from derived table b, grouped so it can sit next to
            ' the income sum.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = " select sum(amount) as income ,b.expence from dailytransactions a, " & _
                " (select sum(amount) as expence from dailytransactions  where branchcode =" & BrCode & " and actype =2 and acno between 9999002000001 and 9999002050000) b " & _
                " where branchcode =" & BrCode & " and actype =2 and acno between 9999002050001 and 9999002099999 group by b.expence "
            Else
                strSql = " select isnull(sum(amount),0) as income ,isnull((select sum(amount) from dailytransactions  " & _
                        " where branchcode =" & BrCode & " and actype =2 and acno between 9999002000001 and 9999002050000),0) as expence" & _
                        " from dailytransactions  where branchcode =" & BrCode & " and actype =2 and acno between 9999002050001 and 9999002099999 "
            End If


            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    ' This assignment starts the section 25 line from scratch with today's two
                    ' figures. If the query yields no row, strStringToPrint still holds the last
                    ' user-status text, and the next block appends to it.
                    strStringToPrint = "      Amount " & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("Income"), "0.00"), 20, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("expence"), "0.00"), 20, 0)
                End If
            End If

            ' The up-to-date figures use the same two acno ranges but sum closingbalance from
            ' branchglpl instead of transaction amounts.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = " select sum(closingbalance) as income,b.expence " & _
                " from branchglpl a, (select sum(closingbalance) as expence  from branchglpl where branchcode = " & BrCode & _
                " and acno between 9999002000001 and 9999002050000) b " & _
                " where branchcode = " & BrCode & " and acno between 9999002050001 and 9999002099999  group by b.expence"
            Else
                strSql = "select isnull(sum(closingbalance),0) as income,isnull((select sum(closingbalance) from branchglpl where branchcode = " & BrCode & _
                " and acno between 9999002000001 and 9999002050000),0) as expence from branchglpl where branchcode = " & BrCode & _
                " and acno between 9999002050001 and 9999002099999 "
            End If

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    ' The net position is up-to-date income minus expence, with DBNull counted as
                    ' 0. For example, income 1500.00 and expence 900.00 give 600.00. Today's
                    ' figures are not part of the net.
                    strStringToPrint = strStringToPrint + setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("Income"), "0.00"), 20, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("expence"), "0.00"), 20, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(IIf(IsDBNull(rsrep.Rows(0)("Income")), 0, rsrep.Rows(0)("Income")) - IIf(IsDBNull(rsrep.Rows(0)("expence")), 0, rsrep.Rows(0)("expence")), "0.00"), 20, 0)
                End If
            End If
            blnCurrency = StringToRs(rsTemp, strStringToPrint)

            blnCurrency = StringToRs(rsTemp, "        _______________________________________________________________________________")
            blnCurrency = StringToRs(rsTemp, "26. Cashier Status                       Receipt            Payment             Closing")

            ' Section 26 gives receipts as the sum of crdr 1 amounts and payments as the sum of
            ' crdr 4 amounts, both authorised, with status 0 (null read as 0) and type below 26.
            ' The closing figure is the branchglpl closingbalance of one fixed acno.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = "select sum(amount) cr, b.dr,c.bal from dailytransactions a, " & _
                " (select sum(amount) as dr from dailytransactions where branchcode =" & BrCode & _
                " and authorised =1 and nvl(status,0) =0 and type <26 and crdr = 4) b , " & _
                " (select closingbalance as bal from branchglpl where acno =9999001051101 and branchcode =" & BrCode & ") c " & _
                " where branchcode =" & BrCode & " and authorised =1 and nvl(status,0) =0 " & _
                "and type <26 and crdr = 1  group by b.dr,c.bal "
            Else
                strSql = " select isnull(sum(amount),0) cr ,isnull((select sum(amount) from dailytransactions where branchcode =" & BrCode & _
                " and authorised =1 and IsNull(status,0) =0 and type <26 and crdr = 4),0) as dr, " & _
                " isnull((select closingbalance from branchglpl where acno =9999001051101 and branchcode =" & BrCode & "),0) as bal " & _
                " from dailytransactions where branchcode =" & BrCode & _
                " and authorised =1 and IsNull(status,0) =0 and type <26 and crdr = 1 "
            End If

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    ' The three amounts share 22-wide fields so they sit under Receipt, Payment
                    ' and Closing.
                    blnCurrency = StringToRs(rsTemp, "        Amount              " & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("cr"), "0.00"), 22, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("dr"), "0.00"), 22, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("bal"), "0.00"), 22, 0))
                End If
            End If


            ' The count line reuses the receipt and payment filters with count(*) in place of
            ' sum(amount), so each count matches the amount above it.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = "select count(*) cr,b.dr from dailytransactions a, " & _
                " (select count(*) as dr from dailytransactions where branchcode =" & BrCode & _
                " and authorised =1 and nvl(status,0) =0 and type <26 and crdr = 4) b " & _
                " where branchcode =" & BrCode & " and authorised =1 and status =0 " & _
                "and type <26 and crdr = 1   group by b.dr "
            Else
                strSql = "select count(*) cr ,(select count(*) from dailytransactions where branchcode =" & BrCode & _
                " and authorised =1 and isnull(status,0) =0 and type <26 and crdr = 4) as dr from dailytransactions where branchcode =" & BrCode & _
                " and authorised =1 and IsNull(status,0) =0 and type <26 and crdr = 1 "
            End If

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    blnCurrency = StringToRs(rsTemp, "        No. of Transaction  " & setStrVal(rsrep.Rows(0).Item("cr"), 20, 0) & setStrVal(rsrep.Rows(0).Item("dr"), 20, 0))
                End If
            End If

            blnCurrency = StringToRs(rsTemp, "___________________________________________________________________________________________")
            blnCurrency = StringToRs(rsTemp, "27. Duplicate Receipt Status                Issued              Paid         Upto Date")

            ' Section 27 works on deposits with fdrprinted above 1. pcnt counts those with status
            ' 9, totcnt those with depositdate before StDate, and cnt those before StDate whose
            ' status is not 9.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = " select count(*) as pcnt,b.totcnt,c.cnt from depositmaster a, " & _
                " (select count(*) as totcnt from depositmaster where branchcode =" & BrCode & _
                " and fdrprinted >1 and depositdate < '" & GetDateStringForSQL(StDate, False) & _
                "') b ,  (select count(*) as cnt from depositmaster where branchcode =" & BrCode & " and fdrprinted >1 and nvl(status,0) <>9 and depositdate < '" & _
                GetDateStringForSQL(StDate, False) & "') c " & _
                " where branchcode =" & BrCode & " and fdrprinted >1 and status =9 group by b.totcnt,c.cnt "
            Else
                strSql = " select count(*) as pcnt, (select count(*) from depositmaster where branchcode =" & BrCode & _
                " and fdrprinted >1 and depositdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "') as totcnt , " & _
                "(select count(*) from depositmaster where branchcode =" & BrCode & " and fdrprinted >1 and IsNull(status,0) <>9 and depositdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "') as cnt" & _
                " from depositmaster where branchcode =" & BrCode & " and fdrprinted >1 and status =9 "
            End If

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)

            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    ' The fields go out as cnt, pcnt, totcnt under the Issued, Paid and Upto Date
                    ' headings, so the printed order differs from the select order.
                    blnCurrency = StringToRs(rsTemp, "        No. of Deposits.        " & setStrVal(rsrep.Rows(0).Item("cnt"), 18, 0) & setStrVal(rsrep.Rows(0).Item("pcnt"), 18, 0) & setStrVal(rsrep.Rows(0).Item("totcnt"), 18, 0))
                End If
            End If


            ' The amount line repeats the three deposit filters, summing depositamount into amt,
            ' pamt and totamt in the same printed order as the count line.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = " select sum(depositamount) as pamt,b.totamt,c.amt from depositmaster a, " & _
                "(select sum(depositamount) as totamt from depositmaster  where branchcode =" & BrCode & _
                " and fdrprinted >1 and depositdate < '" & GetDateStringForSQL(StDate, False) & "') b, " & _
                " (select sum(depositamount) as amt from depositmaster where branchcode =" & BrCode & "  and fdrprinted >1 and nvl(status,0) <>9 and depositdate < '" & _
                GetDateStringForSQL(StDate, False) & "') c " & _
                " where branchcode =" & BrCode & " and fdrprinted >1 and status =9 group by b.totamt,c.amt "
            Else
                strSql = " select isnull(sum(depositamount),0) as pamt, isnull((select sum(depositamount) from depositmaster  where branchcode =" & BrCode & _
                " and fdrprinted >1 and depositdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "'),0) as totamt, " & _
                " isnull((select sum(depositamount) from depositmaster where branchcode =" & BrCode & "  and fdrprinted >1 and IsNull(status,0) <>9 and depositdate < '" & _
                    StDate.ToString(SQLDATEFORMAT(False)) & "'),0) as amt " & _
                " from depositmaster where branchcode =" & BrCode & " and fdrprinted >1 and status =9 "
            End If

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    blnCurrency = StringToRs(rsTemp, "        Amount                  " & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("Amt"), "0.00"), 18, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("pamt"), "0.00"), 18, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("totamt"), "0.00"), 18, 0))
                End If
            End If
            blnCurrency = StringToRs(rsTemp, "        _____________________________________________________________________________________")
            blnCurrency = StringToRs(rsTemp, "28. NPA  Status              No.of A/c      Interest Amt.          Provision Amt.")

            ' Section 28 unions three ungrouped aggregates: basetype 2 and 3, basetype 4, and
            ' basetype 5. That gives exactly one row per group, labelled by ind. Each row counts
            ' distinct accounts with npacode above 1 and sums the provision master's baseamount
            ' and provision.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = " select 'SB / CA   ' as ind,count(distinct s.acno) as cnt,sum(baseamount) as bamt,sum(provision) as pr " & _
                 " from  npaprovisionmaster n RIGHT OUTER JOIN accounts s ON n.acno=s.acno,accountmaster am " & _
                 " where  s.acno = am.acno and s.branchcode =" & BrCode & " and am.npacode > 1 and npanature <> 2 and n.status <8 " & _
                 "and nvl(s.status,0) <> 9 and basetype in(2,3) " & _
                  " Union All  select 'CC / OD   ' as ind,count(distinct s.acno) as cnt,sum(baseamount) as bamt,sum(provision) as pr " & _
                 " from npaprovisionmaster n RIGHT OUTER JOIN accounts s ON n.acno =s.acno,accountmaster am where " & _
                 " s.acno = am.acno and s.branchcode =" & BrCode & _
                 " and am.npacode > 1 and npanature <> 2 and n.status <8 and nvl(s.status,0) <> 9 and basetype in(4) " & _
                 " Union All  select 'LOAN   ' as ind,count(distinct s.acno) as cnt,sum(baseamount) as bamt,sum(provision) as pr " & _
                 " from npaprovisionmaster n RIGHT OUTER JOIN accounts s ON n.acno=s.acno,accountmaster am where " & _
                 " s.acno = am.acno and s.branchcode =" & BrCode & _
                 " and am.npacode > 1 and npanature <> 2 and n.status <8 and nvl(s.status,0) <> 9 and basetype in(5) "
            Else
                strSql = "select 'SB / CA   ' as ind,count(distinct s.acno) as cnt,sum(baseamount) as bamt,sum(provision) as pr " & _
                        " from  npaprovisionmaster n RIGHT OUTER JOIN accounts s ON n.acno=s.acno,accountmaster am " & _
                        " where  s.acno = am.acno and s.branchcode =" & BrCode & " " & _
                       " and am.npacode > 1 and npanature <> 2 and n.status <8 and IsNull(s.status,0) <> 9 and basetype in(2,3)" & _
                       " Union All " & _
                       " select 'CC / OD   ' as ind,count(distinct s.acno) as cnt,sum(baseamount) as bamt,sum(provision) as pr " & _
                        " from npaprovisionmaster n RIGHT OUTER JOIN accounts s ON n.acno =s.acno,accountmaster am where " & _
                        " s.acno = am.acno and s.branchcode =" & BrCode & _
                        " and am.npacode > 1 and npanature <> 2 and n.status <8 and IsNull(s.status,0) <> 9 and basetype in(4) " & _
                        " Union All" & _
                       " select 'LOAN   ' as ind,count(distinct s.acno) as cnt,sum(baseamount) as bamt,sum(provision) as pr " & _
                        " from npaprovisionmaster n RIGHT OUTER JOIN accounts s ON n.acno=s.acno,accountmaster am where " & _
                        " s.acno = am.acno and s.branchcode =" & BrCode & _
                        " and am.npacode > 1 and npanature <> 2 and n.status <8 and IsNull(s.status,0) <> 9 and basetype in(5) "
            End If

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    For Each row In rsrep.Rows
                        ' setStrLen pads the ind label to 15 characters so the three rows line up.
                        ' The baseamount and provision sums are printed as they come back, without
                        ' the "0.00" format used elsewhere.
                        blnCurrency = StringToRs(rsTemp, Space(5) & setStrLen(row.Item("ind"), 15) & setStrVal(row.Item("cnt"), 18, 0) & setStrVal(row.Item("bamt"), 20, 0) & setStrVal(row.Item("pr"), 20, 0))
                    Next
                End If
            End If
            blnCurrency = StringToRs(rsTemp, "        _____________________________________________________________________________________")
            ' Section 29 is a static template with blank fields.
            blnCurrency = StringToRs(rsTemp, "29. Third Party Product Status     No.of  Trans.   Amount          A/c Balance")

            blnCurrency = StringToRs(rsTemp, "        Life Insurance Policy     ______________   ______________  ______________")

            blnCurrency = StringToRs(rsTemp, "        R B I Bond                ______________   ______________  ______________")

            blnCurrency = StringToRs(rsTemp, "30. Government Collections")
            ' Section 30 lists one row per glpl account whose AccountNature is 6. Each row has the
            ' account name, the number of status-0 transactions of this branch, their summed
            ' amount and the summed clearbalance, ordered by name. The balance is summed across
            ' that account's joined transaction rows.
            strSql = " select c.name,count(a.auto) as NoOfTrn," & GetIsNullForSQL() & "(sum(a.amount),0) as Amount,b.acno ," & GetIsNullForSQL() & "(sum(b.clearbalance),0) as ClearBalance" & _
            " from dailytransactions a,glpl b,Accounts c where  b.AccountNature = " & 6 & " And a.acno = b.acno " & _
             " and a.branchcode=" & BrCode & " and " & GetIsNullForSQL() & "(a.status,0)=0 and b.acno=c.acno group by b.acno,c.name order by name "
            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    For Each row In rsrep.Rows
                        blnCurrency = StringToRs(rsTemp, Space(7) & setStrLen(row.Item("Name"), 20) & setStrVal(row.Item("NoOfTrn"), 18, 0) & setStrVal(row.Item("Amount"), 20, 0) & setStrVal(row.Item("CLearBalance"), 20, 0))
                    Next
                End If
            End If
            blnCurrency = StringToRs(rsTemp, "31. Utility Collections")
            ' Section 31 groups utility postings, meaning glpl accountNature 10 rows that join
            ' trnremitdetails and utilityMaster with instrumentfrom above 0, by instrumentfrom.
            ' The Oracle form gets the name and balance through left outer joins, so an
            ' instrumentfrom with no matching account prints an empty name.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = " select l.instrumentfrom ,count(*) as cnt,sum(amount) as amt,m.name,n.bal " & _
                " from (select a.trndate,a.acno,a.amount,a.crdr,a.type,a.particulars,a.chequenumber,a.chequedate,a.vouchernumber,  a.scrollid,a.entrytime,a.authorised,b.Favouring , b.BCRemarks, b.RemmiterName, " & _
                " d.servicetype , d.Descr, b.InstrumentFrom  from dailytransactions a,trnremitdetails b,glpl c,utilityMaster d  Where a.acno = b.acno" & _
                " And a.acno = c.acno And a.acno = d.acno  and nvl(a.status,0)=0 and c.accountNature=10  and b.instrumentfrom>0) l " & _
                 " LEFT OUTER JOIN  (select acno,name from accounts ) m " & _
                 " ON l.instrumentfrom=m.acno " & _
                 " LEFT OUTER JOIN  (select acno,clearbalance as bal from accountmaster )n " & _
                 " ON l.instrumentfrom=n.acno " & _
                 " group by l.instrumentfrom,m.name,n.bal "
            Else
                ' The SQL Server form gets name and bal through scalar subqueries keyed on
                ' instrumentfrom, so only instrumentfrom needs to be in GROUP BY.
                strSql = "select instrumentfrom ,count(*) as cnt,sum(amount) as amt," & _
                " (select name from accounts where acno = instrumentfrom) as name ,(select clearbalance from accountmaster where acno = instrumentfrom)as bal" & _
                " from (select a.trndate,a.acno,a.amount,a.crdr,a.type,a.particulars,a.chequenumber,a.chequedate,a.vouchernumber," & _
                " a.scrollid,a.entrytime,a.authorised,b.Favouring , b.BCRemarks, b.RemmiterName," & _
                " d.servicetype , d.Descr, b.InstrumentFrom from dailytransactions a,trnremitdetails b,glpl c,utilityMaster d" & _
                " Where a.acno = b.acno And a.acno = c.acno" & _
                " And a.acno = d.acno and IsNull(a.status,0)=0 and c.accountNature=10  and b.instrumentfrom>0) as l" & _
                " group by instrumentfrom "
            End If

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    For Each row In rsrep.Rows
                        blnCurrency = StringToRs(rsTemp, Space(5) & setStrLen(row.Item("Name"), 25) & setStrVal(row.Item("cnt"), 15, 0) & setStrVal(row.Item("Amt"), 20, 0) & setStrVal(row.Item("bal"), 20, 0))
                    Next
                End If
            End If
            blnCurrency = StringToRs(rsTemp, "        _____________________________________________________________________________________")
            ' Transactions of type 23 are grouped by the transaction type's name. With no matching
            ' rows the grouped query returns nothing, and the else branch prints the heading
            ' alone.
            strSql = " select count(b.acno) as NoOfAccount," & GetIsNullForSQL() & "(sum(b.amount),0) as TotalAmount " & _
                      " from transactiontype a,dailytransactions b Where b.Type = 23 And b.Type = a.Code " & _
                       " and " & GetIsNullForSQL() & "(status,0)=0 and b.authorised=1 and b.branchcode=" & BrCode & " group by a.name "
            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    ' Only the first row is printed. Count and amount go through setStrLen, so the
                    ' amount is not given the "0.00" format.
                    blnCurrency = StringToRs(rsTemp, setStrLen("32. Back Date Correction Status", 43) & setStrLen(rsrep.Rows(0).Item("NoOfAccount"), 11) & setStrLen(rsrep.Rows(0).Item("TotalAmount"), 15))
                Else
                    blnCurrency = StringToRs(rsTemp, setStrLen("32. Back Date Correction Status", 43))
                End If
            End If

            blnCurrency = StringToRs(rsTemp, "33. ATM Transactions Status      ______________  ______________")
            blnCurrency = StringToRs(rsTemp, "34. Debit Card Transaction       ______________  ______________")
            blnCurrency = StringToRs(rsTemp, "35. Customer Info. Change        ______________")
            blnCurrency = StringToRs(rsTemp, "        _________________________________________________________________________________")
            blnCurrency = StringToRs(rsTemp, "36. Transaction Rejected        No.of A/c        Amount")

            ' This is an ungrouped aggregate, so it returns exactly one row even when nothing
            ' matches, which is why Rows(0) is read here without a count check.
            strSql = " select count(auto) as NoofAc," & GetIsNullForSQL() & _
            "(sum(amount),0) as Total from dailytransactions  Where status = 1 And RejectCode Is Not Null and branchcode= " & BrCode

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            blnCurrency = StringToRs(rsTemp, Space(25) & setStrVal(rsrep.Rows(0).Item("NoOfAc"), 15, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("Total"), "0.00"), 17, 0))
            blnCurrency = StringToRs(rsTemp, "        __________________________________________________________________________________")

            ' NPA recovery counts distinct accounts and sums amounts for this branch's
            ' transactions with status 9 and crdr below 4, on accounts whose npacode is above 1.
            ' As an ungrouped aggregate it always gives one row.
            strSql = " select count(distinct acno) as cnt," & GetIsNullForSQL() & "(Sum(amount),0) as amt from dailytransactions where branchcode =" & BrCode & " and status = 9" & _
            " and crdr < 4 and acno in(select acno from accountmaster where npacode  > 1 ) "
            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)

            blnCurrency = StringToRs(rsTemp, "                               No Of A/C's      Total")
            blnCurrency = StringToRs(rsTemp, setStrLen("37. NPA Recovery", 25) & setStrVal(rsrep.Rows(0).Item("cnt"), 15, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("Amt"), "0.00"), 17, 0))

            ' Unexecuted standing instructions are those of this branch due exactly on WorkingDate
            ' and last executed before it.
            strSql = " select count(*) as NoofAc," & GetIsNullForSQL() & _
            "(sum(amount),0) as Amount from standinginstruction  where  nextmaturitydate='" & GetDateStringForSQL(WorkingDate, False) & "' and lastexecutedon<'" & _
            GetDateStringForSQL(WorkingDate, False) & "' and branchcode=" & BrCode
            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    blnCurrency = StringToRs(rsTemp, setStrLen("38. SI - Unexecuted", 25) & setStrVal(rsrep.Rows(0).Item("NoOfAc"), 15, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("Amount"), "0.00"), 17, 0))
                Else
                    blnCurrency = StringToRs(rsTemp, setStrLen("38. SI - Unexecuted", 25))
                End If
            End If
            blnCurrency = StringToRs(rsTemp, "        ___________________________________________________________________________________")
            ' An account of basetype 2 or 3 is counted when its clearbalance is below the
            ' minimumamount of the AccountType row that matches its actype and,
            ' case-insensitively, its currency code.
            strSql = " select count(*) as cnt from accountmaster am,accounts s where am.acno =s.acno and s.branchcode =" & BrCode & " and s.basetype in(2,3) and clearbalance < (select minimumamount from accounttype where code= s.actype And UPPER(CurrencyCode)=UPPER(s.CurrencyCode)) "
            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            blnCurrency = StringToRs(rsTemp, "39. Below Minimum Balance       Todays                       ")
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    blnCurrency = StringToRs(rsTemp, "        No Of A/c's         " & setStrVal(rsrep.Rows(0).Item("cnt"), 20, 0))
                Else
                    blnCurrency = StringToRs(rsTemp, "        No Of A/c's         ")
                End If
            End If
            blnCurrency = StringToRs(rsTemp, "        ____________________________________________________________________________________")
            blnCurrency = StringToRs(rsTemp, "40. Loan Insatallment Due Status    Old Due Paid    Upto Date")
            ' Section 40 counts loan details of basetype 4 accounts with status 9 whose
            ' nextinstdate falls before StDate. Only the number of accounts is printed.
            strSql = " select count(*) as cnt from loandetails l ,accounts s where l.acno =s.acno and s.branchcode =" & BrCode & " and nextinstdate <'" & GetDateStringForSQL(StDate, False) & "' and status =9 and basetype =4 "
            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    blnCurrency = StringToRs(rsTemp, "        No Of A/c's    " & setStrVal(rsrep.Rows(0).Item("cnt"), 20, 0))
                Else
                    blnCurrency = StringToRs(rsTemp, "        No Of A/c's    ")
                End If
            End If
            blnCurrency = StringToRs(rsTemp, "41. RD Insatallment Due Status      No Of Accounts  Total Due Amt")

            ' RD dues join AccountType rows whose schemenature is 'R' in any case, on code =
            ' scheme. They keep deposits with installmentduedate equal to WorkingDate,
            ' installmentpaiddate before it, and status below 9.
            strSql = " select count(b.acno) as NoOfAc," & GetIsNullForSQL() & _
              "(sum(b.InstallmentAmount),0) as TotalAmt from AccountType a,depositmaster b " & _
             "where UPPER(a.schemenature)='R' and a.code=b.scheme and b.installmentduedate ='" & _
             GetDateStringForSQL(WorkingDate, False) & "' and installmentpaiddate < '" & GetDateStringForSQL(WorkingDate, False) & "' and b.status<9 and b.branchcode=" & BrCode

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    ' The count and total due amount are indented by 30 spaces to sit under their
                    ' heading words.
                    blnCurrency = StringToRs(rsTemp, Space(30) & setStrVal(rsrep.Rows(0).Item("NoOfAc"), 15, 0) & setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(rsrep.Rows(0).Item("totalAmt"), "0.00"), 15, 0))
                End If
            End If

            blnCurrency = StringToRs(rsTemp, "        ____________________________________________________________________________________")
            ' Sections 42 and 43 are static templates with blank fields.
            blnCurrency = StringToRs(rsTemp, "42. A/c Transfered Status       Transfer To       Transfer From")
            blnCurrency = StringToRs(rsTemp, "           No Of A/c's          _____________     ________________")
            blnCurrency = StringToRs(rsTemp, "        ____________________________________________________________________________________")
            blnCurrency = StringToRs(rsTemp, "43. OverDrawn / Under Discretion            Upto Date")
            blnCurrency = StringToRs(rsTemp, "                           Ag.Clg          OverDrawn")
            blnCurrency = StringToRs(rsTemp, "        No Of A/c's        _____________   ______________")
            blnCurrency = StringToRs(rsTemp, "        Amount             _____________   ______________")
            blnCurrency = StringToRs(rsTemp, "        ___________________________________________________________________________________")
            blnCurrency = StringToRs(rsTemp, "44. Vouchers        Credit                                       Debit")
            blnCurrency = StringToRs(rsTemp, "           Cash       Clearing      Transfer         Cash       Clearing     Transfer    Todays's ")
            ' Section 44 needs one count and one amount per crdr value, in ascending crdr order.
            ' The Oracle form joins a per-crdr sum table e; the SQL Server form uses a correlated
            ' subquery on d.crdr. Both apply the authorised, status 0 and type below 26 filters.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSql = " select d.crdr,count(*) cnt,e.amt from dailytransactions d " & _
                " LEFT OUTER JOIN " & _
                " (select crdr,sum(amount) as amt from dailytransactions " & _
                 " where branchcode =" & BrCode & " and authorised =1 and nvl(status,0) =0 and type <26 group by crdr ) e " & _
                 " ON d.crdr=e.crdr " & _
                 " where d.branchcode =" & BrCode & " and d.authorised =1 and nvl(d.status,0) =0 and d.type < 26 " & _
                 " group by d.crdr,e.amt order by d.crdr "
            Else
                strSql = "select crdr,count(*) cnt ," & _
                "isnull((select sum(amount) from dailytransactions where branchcode =" & BrCode & _
                " and authorised =1 and isNull(status,0) =0 and type <26 and crdr = d.crdr),0) as amt" & _
                " from dailytransactions d where branchcode =" & BrCode & _
                " and authorised =1 and IsNull(status,0) =0 and type <26 group by crdr order by crdr "
            End If

            AddToLog("GetBranchProfile", strSql)
            rsrep = OpenDataTable(strSql, "", True)
            ' strStringToPrint and dec are reset here because they still hold values from earlier
            ' sections.
            strStringToPrint = Space(3)
            dec = 0
            If IsNothing(rsrep) = False Then
                If rsrep.Rows.Count > 0 Then
                    ' Columns are filled by position. For example, counts 10, 4 and 7 for three
                    ' crdr values print those three fields followed by a total of 21. A crdr value
                    ' with no transactions produces no row, so the next value moves into its
                    ' column.
                    For Each row1 In rsrep.Rows
                        strStringToPrint += setStrVal(row1.Item("cnt"), 14, 0)
                        dec += row1.Item("cnt")
                    Next
                    blnCurrency = StringToRs(rsTemp, strStringToPrint & setStrVal(dec, 14, 0))
                    strStringToPrint = Space(3)
                    dec = 0
                    ' The second pass builds the amount line in the same crdr order and sums the
                    ' amounts into dec for the final field. On SQL Server an empty per-crdr sum
                    ' has already been turned into 0 by isnull.
                    For Each row2 In rsrep.Rows
                        strStringToPrint += setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(row2.Item("Amt"), "0.00"), 17, 0)
                        dec += row2.Item("Amt")
                    Next
                    strStringToPrint += setStrVal(Microsoft.VisualBasic.Compatibility.VB6.Format(dec, "0.00"), 17, 0)
                End If
            End If
            ' When the voucher query gives no rows, this writes a line of three spaces in place of
            ' the amounts.
            blnCurrency = StringToRs(rsTemp, strStringToPrint)
            blnCurrency = StringToRs(rsTemp, "        ____________________________________________________________________________________________")
            ' This exit returns Nothing only when no line at all has been added to rsTemp.
            If rsTemp.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            With clsCallReportObj.m_Report
                ' The accumulated lines become the data of the report's first table.
                .Database.Tables(0).SetDataSource(rsTemp)

                ' The inner Try swallows any failure to find or cast these named text objects, so
                ' a report definition without one of them still prints. The timestamp,
                ' user/terminal, gStrRepHeader and WorkingDate caption may then be missing.
                Try
                    CType(clsCallReportObj.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Now().ToString("dd/MMM/yyyy hh:mm tt")
                    CType(clsCallReportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                    CType(clsCallReportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(clsCallReportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Branch Profile   as on date " & WorkingDate.ToString("dd/MMM/yyyy")
                Catch ex As Exception

                End Try

            End With

            ' blndata is set True only here, after the data source is bound, so the caller can
            ' tell a produced report from the empty-table exit above.
            blndata = True
            Return clsCallReportObj.m_Report

        Catch ex As Exception
            ' Every failure in the queries or formatting ends here and is re-thrown through
            ' LANVOVEXError with the method name and g_modName. blndata keeps the value the caller
            ' passed in.
            Throw LANVOVEXError(ex, "GetBranchProfile", g_modName, True)
        End Try

    End Function


End Class
