' Assembles a multi-section daily bank profile as plain text lines and hands them to a Crystal
' Reports template. GetBankProfile loads report template 207 through clsCallReport, takes dtShow's
' columns from a customer query, then adds headings, blank form rows and figures section by
' section. It appends some lines itself through StringToRs and passes dtShow to section helpers
' such as PrintAcSummaryList, ChequeStock, StopPaySumm, LimitSumm, BillSumm, DDIssueSumm and
' BCIssueSumm for others. Most figures come from count and sum queries run through OpenDataTable
' and logged with AddToLog, with separate SQL text for Oracle and for the other database type,
' chosen by DBType. Rows reach the report in the order they are appended, so the printed layout
' follows the order of the calls.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports System.String

Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient

Partial Public Class clsReport3
    Inherits clsCommon

    ''' <summary>
    ''' Builds the bank profile report as one text column of fixed-width lines, each appended to
    ''' dtShow in section order, then binds it to the loaded template. Returns Nothing when the
    ''' template or a section helper fails, or when dtShow has no rows. blndata is set True only on
    ''' success and False only when dtShow is empty. Any other exception leaves through LANVOVEXError.
    ''' </summary>
    Public Function GetBankProfile(ByRef blndata As Boolean, ByVal WorkingDate As Date, ByVal StDate As Date, ByVal Enddate As Date, ByVal mbranchcode As Integer, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Const SUBNAME As String = "GetBankProfile"

        ' dtShow is the single table that every section writes into and that is finally bound to
        ' the template, so any helper that receives it must add rows at its end to keep the
        ' sections in order.
        Dim dtShow As New DataTable
        ' dtBal is scratch storage that each query below overwrites, so a value must be read from
        ' it before the next OpenDataTable call replaces it.
        Dim dtBal As New DataTable
        Dim sqlStr As String
        Dim retVal As Boolean
        Dim I As Integer, intCnt As Integer, mact_clg As Integer, mact_new As Integer
        Dim mclsRep As clsCallReport, mSqlSvr As clsSqlServer
        Dim drTmp As DataRow
        Dim clscount As Decimal, clsamt As Decimal, newcount As Decimal, newamt As Decimal, discount As Decimal, disamt As Decimal
        Dim openingchq As Decimal, openingamt As Decimal

        Dim dttot As Date, dtnew As Date, dtcls As Date
        Dim IntTot As Integer, IntNew As Integer, IntCls As Integer
        Dim string1 As String
        Dim pendcnt As Integer, intpnd As Integer, oldpnd As Integer
        Dim MAtamt As Decimal
        Dim closingbal As Decimal
        Dim mrtnString As String

        ' mclsRep holds the loaded template; its m_Report is what gets filled and returned at the
        ' end, so it must be created and loaded before any section is built.
        mSqlSvr = New clsSqlServer
        mclsRep = New clsCallReport

        Try

            ' The template is loaded first so that a missing or unloadable report file stops the
            ' work before any query runs; in that case Nothing is returned and blndata is left
            ' untouched.
            If Not mclsRep.GetReport(207, EnumClass.RptFileTypeEnum.CrystalReportFile, True) Then
                Return Nothing
            End If

            ' The four columns of this customer query (code, scode and two copies of
            ' customerremarks, as descr and descr1) give dtShow the column shape that table 0 of
            ' the template receives in SetDataSource below.
            sqlStr = "select code ,code as scode ,customerremarks as descr, customerremarks as descr1 from customer where code =0"
            Call AddToLog(SUBNAME, sqlStr)
            dtShow = OpenDataTable(sqlStr, "", True)
            ' An empty string is appended before the first heading, giving the report a leading
            ' blank line.
            retVal = StringToRs(dtShow, "")
            retVal = StringToRs(dtShow, "1.  Staff Attendance Status     Officer       Cashier           Clerk          Sub-Staff    ")
            retVal = StringToRs(dtShow, "--------------------------------------------------------------------------------------------")
            retVal = StringToRs(dtShow, "             Present         _____________    _______________   _____________  _____________")
            retVal = StringToRs(dtShow, "             On Leave        _____________    _______________   _____________  _____________")
            retVal = StringToRs(dtShow, "             _______________________________________________________________________________")
            retVal = StringToRs(dtShow, "             Total           ")
            retVal = StringToRs(dtShow, "             _______________________________________________________________________________")
            retVal = StringToRs(dtShow, "2.  Accounts Status     Opening         New Opened      A/c's Closed    Total A/c    Opening Bal        Closing Bal ")
            ' Section 2 figures come from PrintAcSummaryList, which gets dtShow, StDate and two
            ' zeros; a False result abandons the whole report and returns Nothing, leaving blndata
            ' unchanged.
            If Not PrintAcSummaryList(dtShow, StDate, 0, 0) Then
                Return Nothing
            End If
            '' print cheque summary information
            retVal = StringToRs(dtShow, "4.  Cheque Book Status        Opening             Received              Issued          Total Cheque Books")
            retVal = StringToRs(dtShow, "----------------------------------------------------------------------------------------------------------")
            ' Cheque-book figures for the StDate to Enddate range come from ChequeStock, which
            ' writes into dtShow itself; a False result abandons the whole report.
            If Not ChequeStock(dtShow, StDate, Enddate, 0) Then
                Return Nothing
            End If
            '' print stop payment
            retVal = StringToRs(dtShow, "5.  Stop payment Status                 Opening             New Issued      Rev./Canc.     Total ")
            retVal = StringToRs(dtShow, "-------------------------------------------------------------------------------------------------")
            ' Stop-payment figures for the range come from StopPaySumm, with the same
            ' abort-on-False rule as the other section helpers.
            If Not StopPaySumm(dtShow, StDate, Enddate, 0, 0) Then
                Return Nothing
            End If
            ''' print Inoperative A/c 
            retVal = StringToRs(dtShow, "6.  Inoperative A/c's Status        Opening ")
            ' The status 2 count is taken per base type, with basetype 3 printed as Current Ac and
            ' basetype 2 as Saving Ac under the Inoperative heading.
            sqlStr = "select count(*) as cnt from accounts where basetype =3 and status =" & 2
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) Then
                If dtBal.Rows.Count > 0 Then
                    ' count(*) without GROUP BY returns exactly one row, so this branch is taken
                    ' whenever OpenDataTable gives back a table; the count is then placed after a
                    ' ten-space indent and the label.
                    mrtnString = VB.Space(10) & "Current Ac " & setStrVal((dtBal.Rows(0)("cnt")), 20, 0)
                End If
            End If
            ' If dtBal is Nothing or empty, mrtnString is not reassigned here, and whatever value
            ' it held before is what this call appends.
            retVal = StringToRs(dtShow, mrtnString)

            ' Same query as the Current line above but for basetype 2, printed with the Saving Ac
            ' label.
            sqlStr = "select count(*) as cnt from accounts where basetype =2 and status =" & 2
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) Then
                If dtBal.Rows.Count > 0 Then
                    mrtnString = VB.Space(10) & "Saving Ac  " & setStrVal((dtBal.Rows(0)("cnt")), 20, 0)
                End If
            End If
            retVal = StringToRs(dtShow, mrtnString)
            retVal = StringToRs(dtShow, "7.  Dorment A/c's  Status       ")
            ' Status 3 counts go under the Dormant heading; unlike section 6, each line is
            ' appended inside its own If, so nothing is added for a query that yields no table or
            ' no rows, and Saving is listed before Current.
            sqlStr = "select count(*) as cnt from accounts where basetype =2 and status =" & 3
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) Then
                If dtBal.Rows.Count > 0 Then
                    retVal = StringToRs(dtShow, VB.Space(10) & "Saving Ac  " & setStrVal((dtBal.Rows(0)("cnt")), 20, 0))
                End If
            End If

            sqlStr = "select count(*) as cnt from accounts where basetype =3 and status =" & 3
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) Then
                If dtBal.Rows.Count > 0 Then
                    retVal = StringToRs(dtShow, VB.Space(10) & "Current Ac " & setStrVal((dtBal.Rows(0)("cnt")), 20, 0))

                End If
            End If
            retVal = StringToRs(dtShow, "        ______________________________________________________________________________")

            retVal = StringToRs(dtShow, "8.  Bank Guarantee Status       Opening        New Issued           Ren.Due              Total")
            retVal = StringToRs(dtShow, "----------------------------------------------------------------------------------------------")
            ' The Oracle text gets all three guarantee counts from one pass with CASE sums:
            ' opening counts issue dates before StDate, New counts issue dates within StDate to
            ' Enddate, and Clos counts expiry dates within the same range, each skipping status 9
            ' with nvl treating null status as 0.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sqlStr = " select sum(Case When nvl(status,0) <> 9  And issuedate < '" & GetDateStringForSQL(StDate, False) & "' then 1 else 0 end )  as tot, " _
                       & " Sum(Case When nvl(status,0) <> 9 and issuedate between '" & GetDateStringForSQL(StDate, False) & "' And '" & GetDateStringForSQL(Enddate, False) & "' then 1 else 0 end) As New, " _
                       & " sum(Case When nvl(status,0) <> 9 and expirydate between '" & GetDateStringForSQL(StDate, False) & "' And '" & GetDateStringForSQL(Enddate, False) & "' then 1 else 0 end ) As Clos " _
                       & " from GuaranteeIssue "
            Else
                ' The other database branch computes the opening count in the outer query and New
                ' and Clos as independent scalar subqueries over the whole GuaranteeIssue table,
                ' so all three figures arrive in one row just as in the Oracle text.
                sqlStr = "select count(*) as tot,new =(select count(*) from  GuaranteeIssue  where IsNull(status,0) <> 9 and issuedate between '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "'), " _
                         & " clos=(select count(*) from  GuaranteeIssue where IsNull(status,0) <> 9 and  expirydate between '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "') " _
                         & " from GuaranteeIssue where IsNull(status,0) <> 9 and issuedate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' "

            End If

            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            ' These integers collect the guarantee counts; starting them at zero keeps the printed
            ' line at zero for any column whose value is missing.
            Dim clsnewcnt As Integer, clsnewcls As Integer, clsnewnew As Integer
            clsnewcnt = 0
            clsnewcls = 0
            clsnewnew = 0
            If Not IsNothing(dtBal) Then
                If dtBal.Rows.Count > 0 Then
                    For I = 0 To dtBal.Rows.Count - 1
                        ' Concatenating with an empty string turns a DBNull into an empty string,
                        ' and Val of that gives 0, so a null column adds nothing instead of
                        ' raising an error.
                        clsnewcnt = clsnewcnt + (VB.Val(dtBal.Rows(I)("tot") & ""))
                        clsnewnew = clsnewnew + (VB.Val(dtBal.Rows(I)("New") & ""))
                        clsnewcls = clsnewcls + (VB.Val(dtBal.Rows(I)("clos") & ""))
                    Next
                    ''''' OpeningBal +newamt,clsamt,clsbal,closing balance
                    retVal = StringToRs(dtShow, "        No.'s           " & setStrVal(clsnewcnt, 14, 0) & setStrVal(clsnewnew, 14, 0) & setStrVal(clsnewcls, 22, 0) & setStrVal(clsnewcnt + clsnewnew - clsnewcls, 18, 0))
                End If
            End If
            ' The Oracle text stacks three subqueries, each filling one of tot, new or clos with
            ' an amount sum and zeros elsewhere, and the outer Sum folds them into one row; the
            ' other branch reaches the same one-row shape with scalar subqueries.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sqlStr = " Select Sum(tot) as tot,sum(new) as new,sum(Clos) as Clos From " _
                       & "(select sum(amount) as tot, 0 as new,0 as clos  from GuaranteeIssue where nvl(status,0) <> 9 and issuedate < '" & GetDateStringForSQL(StDate, False) & "' " _
                       & " Union " _
                       & " select 0 as tot, sum(amount) as new,0 as clos  from  GuaranteeIssue where nvl(status,0) <> 9  and issuedate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' " _
                       & " Union " _
                       & " select 0 as tot, 0 as new,sum(amount) as clos from  GuaranteeIssue where nvl(status,0) <> 9  and expirydate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "')"
            Else
                sqlStr = "select sum(amount) as tot,new =(select sum(amount) from  GuaranteeIssue  where IsNull(status,0) <> 9 and issuedate between '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "'), " _
                       & " clos=(select sum(amount) from  GuaranteeIssue where IsNull(status,0) <> 9 and  expirydate between '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "') " _
                       & " from GuaranteeIssue where IsNull(status,0) <> 9 and issuedate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' "
            End If

            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            Dim censtot As Decimal, cennew As Decimal, cenclos As Decimal
            censtot = 0
            cennew = 0
            cenclos = 0
            If Not IsNothing(dtBal) Then
                If dtBal.Rows.Count > 0 Then
                    With dtBal
                        If .Rows.Count > 0 Then
                            For Each drTmp In dtBal.Rows
                                ' SUM returns NULL when no guarantee matches, so IsDBNull swaps
                                ' that for 0 before adding; the loop still totals every row even
                                ' though each query here returns one.
                                censtot = censtot + (IIf(IsDBNull(drTmp("tot")) = True, 0, drTmp("tot")))
                                cennew = cennew + (IIf(IsDBNull(drTmp("New")) = True, 0, drTmp("New")))
                                cenclos = cenclos + (IIf(IsDBNull(drTmp("clos")) = True, 0, drTmp("clos")))
                            Next
                        End If
                    End With
                End If
            End If
            ''''' OpeningBal +newamt,clsamt,clsbal,closing balance
            retVal = StringToRs(dtShow, "        Amount          " & setStrVal(censtot, 14, 2) & setStrVal(cennew, 14, 2) & setStrVal(cenclos, 22, 2) & setStrVal(censtot + cennew - cenclos, 18, 2))

            retVal = StringToRs(dtShow, "9.  Letter Credit Status        ")
            retVal = StringToRs(dtShow, "        No,s            _____________     _______________    _____________     _______________")
            retVal = StringToRs(dtShow, "        Amount          _____________     _______________    _____________     _______________")
            retVal = StringToRs(dtShow, "        ______________________________________________________________________________________")

            retVal = StringToRs(dtShow, "10. Deposit OverDue          Opening     New OverDue    Rev.from OD       Total Overdue")


            ' Overdue deposits: opening counts unclosed deposits that matured before StDate, new
            ' counts unclosed deposits maturing within the range, and clos counts status 9
            ' deposits that closed within the range after their maturity date.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sqlStr = " Select Sum(tot) as tot,sum(new) as new,sum(Clos) as Clos From " _
                       & "( select count(*) as tot, 0 as new, 0 as clos from depositmaster where nvl(status,0) <> 9 and maturitydate < '" & GetDateStringForSQL(StDate, False) & "' " _
                       & " Union " _
                       & " select 0 as tot, count(*) as new, 0 as clos from depositmaster where nvl(status,0) <> 9 and maturitydate between  '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' " _
                       & " Union " _
                       & " select 0 as tot, 0 as new, count(*) as clos from depositmaster where  status = 9 and maturitydate < closingdate and closingdate between  '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "') "
            Else
                ' In the other database branch the new and clos subqueries run over the whole
                ' depositmaster table, independent of the outer filter, so they match the Oracle
                ' union figures.
                sqlStr = "select count(*) as tot, new =(select count(*) from depositmaster  where IsNull(status,0) <> 9 and maturitydate between  '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "'), " _
                       & "clos=(select count(*) from depositmaster where  status = 9 and maturitydate < closingdate and closingdate between  '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "')  " _
                       & "from depositmaster where IsNull(status,0) <> 9 and maturitydate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' "
            End If

            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            Dim ovnewcnt As Integer, ovnewcls As Integer, ovnewnew As Integer
            ovnewcnt = 0
            ovnewcls = 0
            ovnewnew = 0
            If Not IsNothing(dtBal) Then
                If dtBal.Rows.Count > 0 Then
                    With dtBal
                        If .Rows.Count > 0 Then
                            For Each drTmp In dtBal.Rows
                                ovnewcnt = ovnewcnt + (VB.Val(drTmp("tot") & ""))
                                ovnewnew = ovnewnew + (VB.Val(drTmp("New") & ""))
                                ovnewcls = ovnewcls + (VB.Val(drTmp("clos") & ""))
                            Next
                        End If
                    End With
                    MAtamt = (IIf(IsDBNull(ovnewcnt) = True, 0, ovnewcnt) + IIf(IsDBNull(ovnewnew) = True, 0, ovnewnew)) - IIf(IsDBNull(ovnewcls) = True, 0, ovnewcls)
                    ' The total column is computed inline as opening plus new minus reversed; for
                    ' example 12 opening, 4 new and 3 closed after maturity give 13.
                    retVal = StringToRs(dtShow, "        No.of A/c's   " & setStrVal(ovnewcnt, 15, 0) & setStrVal(ovnewnew, 16, 0) & setStrVal(ovnewcls, 16, 0) & setStrVal(ovnewcnt + ovnewnew - ovnewcls, 16, 0))
                End If
            End If


            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sqlStr = " Select Sum(tot) as tot,sum(new) as new,sum(Clos) as Clos From " _
                       & "( select sum(maturityamount) as tot, 0 as new, 0 as clos from depositmaster where nvl(status,0) <> 9 and maturitydate < '" & GetDateStringForSQL(StDate, False) & "' " _
                       & " Union " _
                       & " select 0 as tot, sum(maturityamount) as new, 0 as clos from depositmaster where nvl(status,0) <> 9 and maturitydate between  '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' " _
                       & " Union " _
                       & " select 0 as tot, 0 as new, sum(maturityamount) as clos from depositmaster where  status = 9 and maturitydate < closingdate and closingdate between  '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "') "
            Else
                ' The same three overdue groups as the count query, but each sums maturityamount
                ' instead of counting rows.
                sqlStr = "select sum(maturityamount) as tot, new =(select sum(maturityamount) from depositmaster  where IsNull(status,0) <> 9 and maturitydate between  '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "'),  " _
                       & "clos=(select sum(maturityamount) from depositmaster where  status = 9 and maturitydate < closingdate and  closingdate between  '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "')  " _
                       & "from depositmaster where IsNull(status,0) <> 9 " _
                       & "and maturitydate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' "
            End If

            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            Dim ovtot As Decimal, ovnew As Decimal, ovclos As Decimal
            ovtot = 0
            ovnew = 0
            ovclos = 0
            If Not IsNothing(dtBal) Then
                If dtBal.Rows.Count > 0 Then
                    With dtBal
                        If .Rows.Count > 0 Then

                            For Each drTmp In dtBal.Rows
                                ovtot = ovtot + (IIf(IsDBNull(drTmp("tot")) = True, 0, drTmp("tot")))
                                ovnew = ovnew + (IIf(IsDBNull(drTmp("New")) = True, 0, drTmp("New")))
                                ovclos = ovclos + (IIf(IsDBNull(drTmp("clos")) = True, 0, drTmp("clos")))
                            Next
                            ''''' OpeningBal +newamt,clsamt,clsbal,closing balance
                            MAtamt = (IIf(IsDBNull(ovtot) = True, 0, ovtot) + IIf(IsDBNull(ovnew) = True, 0, ovnew)) - IIf(IsDBNull(ovclos) = True, 0, ovclos)
                            ' MAtamt is opening plus new minus reversed amounts, each already
                            ' null-safe; with 50000.00 opening, 8000.00 new and 6000.00 reversed
                            ' the total column shows 52000.00.
                            retVal = StringToRs(dtShow, "        Amount        " & setStrVal(ovtot, 15, 2) & setStrVal(ovnew, 16, 2) & setStrVal(ovclos, 16, 2) & setStrVal(MAtamt, 16, 2))

                        End If
                    End With

                End If
            End If
            retVal = StringToRs(dtShow, "        ___________________________________________________________________________________")
            retVal = StringToRs(dtShow, "11. Income Leakage Status      Charges         Interest            Commission        Exchange   ")
            retVal = StringToRs(dtShow, "        Default               _____________    _______________   _______________   _____________")
            retVal = StringToRs(dtShow, "        Actual Charged        _____________    _______________   _______________   _____________")
            retVal = StringToRs(dtShow, "        Any Difference        _____________    _______________   _______________   _____________")
            retVal = StringToRs(dtShow, "12. Loan Application Status     Opening        New Received       Sanctioned        Net Pending")
            retVal = StringToRs(dtShow, "        No.'s                 _____________   _______________    _______________   _____________")
            retVal = StringToRs(dtShow, "        Amount                _____________   _______________    _______________   _____________")
            retVal = StringToRs(dtShow, "        ________________________________________________________________________________________")

            retVal = StringToRs(dtShow, "13. Office Purchasing Bill Payment  ")
            retVal = StringToRs(dtShow, "                               Till Date Due   Todays            Old Paid           Total Pending")
            retVal = StringToRs(dtShow, "        No. of Bills           ____________   _______________    _______________    _____________")
            retVal = StringToRs(dtShow, "        Amount                 ____________   _______________    _______________    _____________")
            retVal = StringToRs(dtShow, "")
            retVal = StringToRs(dtShow, "        _________________________________________________________________________________________")
            retVal = StringToRs(dtShow, "14. O/W Clearing Send       No. of Cheqs.   Amount      ")
            ' Outward clearing takes authorised crdr 2 transactions within the range and groups
            ' them by clgtype, so one line is appended for each clearing type found, and none when
            ' no such transaction exists.
            sqlStr = " select  clgtype,count(*) as cnt,sum(amount) as amt from ClearingTransactions  where crdr = 2 and authorised = 1 and trndate between  '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' group by clgtype "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) Then
                If dtBal.Rows.Count > 0 Then
                    For Each drTmp In dtBal.Rows
                        retVal = StringToRs(dtShow, "        Clg Type - " & setStrVal((drTmp("clgtype")), 3, 0) & setStrVal((drTmp("cnt")), 15, 0) & setStrVal((drTmp("Amt")), 15, 2))
                    Next
                End If
            End If
            retVal = StringToRs(dtShow, "        _____________________________________________________________________________________")
            retVal = StringToRs(dtShow, "15. I/W Clearing Received")
            ' Inward clearing is two fixed rows joined with Union All: one labelled 1 from crdr 5
            ' daily transactions on StDate and one labelled 6 from InwardReturn on StDate. Each
            ' part is an ungrouped count, so both rows always come back, even with zero counts.
            sqlStr = " select '1' as clgtype,count(*) as cnt,sum(amount) as amt from dailytransactions where trndate ='" & GetDateStringForSQL(StDate, False) & "' and authorised = 1 and crdr =5 " _
                  & " Union All " _
                  & " select '6' as clgtype ,count(*) as cnt,sum(amount) as amt from InwardReturn where trndate ='" & GetDateStringForSQL(StDate, False) & "' and authorised = 1 "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) Then
                If dtBal.Rows.Count > 0 Then
                    For Each drTmp In dtBal.Rows
                        retVal = StringToRs(dtShow, "        Clg Type - " & setStrVal((drTmp("clgtype")), 3, 0) & setStrVal((drTmp("cnt")), 15, 0) & setStrVal((drTmp("Amt")), 15, 2))
                    Next
                End If
            End If
            retVal = StringToRs(dtShow, "        _____________________________________________________________________________________")
            retVal = StringToRs(dtShow, "16. Customer Cr. Line Status       Opening       Sanctioned      Exhausted       Total")
            ' Credit-line counts: amt counts lines not at status 9 that started before StDate,
            ' used counts lines with a positive usedamount that started before StDate whatever
            ' their status, and new counts lines starting exactly on StDate.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sqlStr = " Select Sum(Amt) amt, Sum(Used) Used,Sum(New) New From (" _
                       & " select count(*) as amt,0 as used,0 as new from CustomerCreditLine where nvl(status,0) <> 9 and startdate < '" & GetDateStringForSQL(StDate, False) & "' " _
                       & " Union " _
                       & " select 0 as amt,count(*) as used,0 as new from CustomerCreditLine  where usedamount > 0 and startdate < '" & GetDateStringForSQL(StDate, False) & "' " _
                       & " union " _
                       & " select 0 as amt,0 as used,count(*) as new from CustomerCreditLine where startdate = '" & GetDateStringForSQL(StDate, False) & "') "
            Else
                sqlStr = "select count(*) as amt, used= (select count(*) from CustomerCreditLine  where usedamount > 0 and startdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "'),  " _
                       & "new =(select count(*) from CustomerCreditLine where startdate = '" & StDate.ToString(SQLDATEFORMAT(False)) & "')  " _
                       & "from CustomerCreditLine where IsNull(status,0) <> 9 and startdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' "

            End If
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            Dim ccoldobal As Integer, ccold As Integer, ccnew As Integer
            ccoldobal = 0
            ccold = 0
            ccnew = 0
            If Not IsNothing(dtBal) Then
                If dtBal.Rows.Count > 0 Then
                    With dtBal
                        If .Rows.Count > 0 Then
                            For Each drTmp In dtBal.Rows
                                ccoldobal = ccoldobal + (VB.Val(drTmp("Amt") & ""))
                                ccold = ccold + (VB.Val(drTmp("used") & ""))
                                ccnew = ccnew + (VB.Val(drTmp("New") & ""))
                            Next
                        End If
                    End With
                    ' The three counts are printed in the order opening, used, new.
                    retVal = StringToRs(dtShow, "        No. of Customer    " & setStrVal(ccoldobal, 14, 0) & setStrVal(ccold, 18, 0) & setStrVal(ccnew, 14, 0))
                End If

            End If
            ' Same three credit-line groups as the counts above but summing amount for the opening
            ' and new groups and usedamount for the used group.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sqlStr = " Select Sum(Amt) Amt, Sum(Used) Used, Sum(New) New From " _
                       & "( select sum(amount)as amt,0 as used,0 as new from CustomerCreditLine where nvl(status,0) <> 9 and startdate < '" & GetDateStringForSQL(StDate, False) & "' " _
                       & " union " _
                       & " select 0 as amt,sum(usedamount) as used, 0 as new from CustomerCreditLine  where usedamount > 0 and startdate < '" & GetDateStringForSQL(StDate, False) & "' " _
                       & " union " _
                       & " select 0 as amt, 0 as used,sum(amount) as new from CustomerCreditLine where startdate = '" & GetDateStringForSQL(StDate, False) & "') "
            Else
                sqlStr = "select sum(amount) as amt, used= (select sum(usedamount) from CustomerCreditLine  where usedamount > 0 and startdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "'),  " _
                       & "new =(select sum(amount) from CustomerCreditLine where startdate = '" & StDate.ToString(SQLDATEFORMAT(False)) & "')  " _
                       & "from CustomerCreditLine where IsNull(status,0) <> 9 and startdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "'"
            End If
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            Dim ccTotamt As Decimal, ccTotold As Decimal, ccTotnew As Decimal
            ccTotamt = 0
            ccTotold = 0
            ccTotnew = 0
            If Not IsNothing(dtBal) Then
                If dtBal.Rows.Count > 0 Then
                    With dtBal
                        If .Rows.Count > 0 Then
                            For Each drTmp In dtBal.Rows
                                ccTotamt = ccTotamt + (IIf(IsDBNull(drTmp("Amt")) = True, 0, drTmp("Amt")))
                                ccTotold = ccTotold + (IIf(IsDBNull(drTmp("used")) = True, 0, drTmp("used")))
                                ccTotnew = ccTotnew + (IIf(IsDBNull(drTmp("New")) = True, 0, drTmp("New")))
                            Next
                        End If
                    End With
                End If
            End If
            ' The amount line is built from a fresh run of the same SQL and reads row 0 directly,
            ' so the printed values are the raw query columns rather than the null-safe sums
            ' gathered just above.
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) Then
                If dtBal.Rows.Count > 0 Then
                    ' Column names such as Amt and New match the query's amt and new because
                    ' DataTable column lookup by name falls back to a case-insensitive match.
                    retVal = StringToRs(dtShow, "        Amount             " & setStrVal(dtBal.Rows(0)("Amt"), 14, 2) & setStrVal(dtBal.Rows(0)("used"), 18, 2) & setStrVal(dtBal.Rows(0)("New"), 14, 2))
                End If
            End If
            retVal = StringToRs(dtShow, "        ___________________________________________________________________________________________")
            dtShow.NewRow()
            retVal = StringToRs(dtShow, "17. Limit Status")
            retVal = StringToRs(dtShow, "      A./c's                    Opening     New Issued       Cancelled     Expired     Total")
            ' Limit figures come from LimitSumm for the range; as with the other helpers, False
            ' abandons the whole report and returns Nothing.
            If Not LimitSumm(dtShow, StDate, Enddate, 0, 0) Then
                Return Nothing
            End If
            retVal = StringToRs(dtShow, "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")
            dtShow.NewRow()
            retVal = StringToRs(dtShow, "18. Outward Bills Status            Todays Added                      Upto Date")
            retVal = StringToRs(dtShow, "                             Realised         Amount      No. Of Bills     Realised          Amount")
            ' Outward bill figures come from BillSumm; a False result abandons the whole report.
            If Not BillSumm(dtShow, StDate, Enddate, 0, 0) Then
                Return Nothing
            End If

            dtShow.NewRow()
            retVal = StringToRs(dtShow, "20. Locker Status:     Appl.Pending      Alloted     Surrender     Rent Due      Today Oprted    Total")
            ' The locker line starts with a zero in the first column, then the allotted,
            ' surrendered, rent-due and operated counts are added one after another, each only if
            ' its query returns rows.
            mrtnString = setStrVal(0, 20, 0)

            ' Allotted counts lockers with alloteddate equal to StDate and status 1;
            ' GetIsNullForSQL supplies the null-replacement function name placed before
            ' (status,0), so the same SQL text serves both database types.
            sqlStr = " select count(*) as alloted from locker where alloteddate='" & GetDateStringForSQL(StDate, False) & "' and " & GetIsNullForSQL() & "(status,0)=1 "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            ' And evaluates both operands, so a Nothing table still reaches dtBal.Rows here and
            ' raises an exception. The outer Catch then rethrows it through LANVOVEXError. The same
            ' applies to every later test written with And.
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                mrtnString = mrtnString + setStrVal((dtBal.Rows(0)("alloted")), 20, 0)
            End If
            ' Surrender uses the same allotment-date filter as the allotted count but with status
            ' 9.
            sqlStr = "select count(*) as surnder from locker where alloteddate='" & GetDateStringForSQL(StDate, False) & "' and " & GetIsNullForSQL() & "(status,0)=9 "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                mrtnString = mrtnString + setStrVal((dtBal.Rows(0)("surnder")), 15, 0)
            End If
            ' Rent due counts locker accounts whose duedate is on or before StDate and whose
            ' status is not 9.
            sqlStr = " select count(*) as rentdue from lockeraccount where duedate<='" & GetDateStringForSQL(StDate, False) & "' and " & GetIsNullForSQL() & "(status,0)<>9 "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                mrtnString = mrtnString + setStrVal((dtBal.Rows(0)("rentdue")), 13, 0)
            End If
            ' Today operated counts locker accounts whose last operation date equals StDate and
            ' whose status is 1.
            sqlStr = "select count(*) as todayoperate from lockeraccount where lastoperationdate='" & GetDateStringForSQL(StDate, False) & "' and " & GetIsNullForSQL() & "(status,0)=1 "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                mrtnString = mrtnString + setStrVal((dtBal.Rows(0)("todayoperate")), 16, 0)
            End If
            retVal = StringToRs(dtShow, "No.'s  " & mrtnString)
            retVal = StringToRs(dtShow, "__________________________________________________________________________________________________")
            retVal = StringToRs(dtShow, "21. User  Status    New Added   Deleted     Total Users       Expired       Disabled    Login Failed")
            '' get total operating A/c
            sqlStr = " select count(*) as opeing from users where creationdate='" & GetDateStringForSQL(StDate, False) & "' and authorised=1 and indicator=0 "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                mrtnString = " No.'s   " & setStrVal((dtBal.Rows(0)("opeing")), 18, 0)
            End If
            ' get total Deleted Account
            sqlStr = "select count(*) as delte from users where modificationdate='" & GetDateStringForSQL(StDate, False) & "' and indicator=9 "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                mrtnString = mrtnString & setStrVal(dtBal.Rows(0)("delte"), 12, 0)
            End If

            '' get total user Account
            sqlStr = "select count(*) as tot from users where indicator<>9 "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                mrtnString = mrtnString & setStrVal(dtBal.Rows(0)("tot"), 18, 0)
            End If
            '' get total Account
            sqlStr = "select count(*) as expired from users where duedate <='" & GetDateStringForSQL(StDate, False) & "' and indicator=0 "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                mrtnString = mrtnString & setStrVal(dtBal.Rows(0)("expired"), 12, 0)
            End If
            '' get total Account
            sqlStr = "select count(*) as disable from users where disabled=1 "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                mrtnString = mrtnString & setStrVal(dtBal.Rows(0)("disable"), 15, 0)
            End If


            ' The login failure window runs from StDate up to but not including StDate plus one
            ' day, so it covers the whole calendar day whatever the time of the stored starttime.
            sqlStr = " select count(*) loginfail from loginhistory  h,users u where u.code = h.userid and status = 0 and starttime >= '" & GetDateStringForSQL(StDate, False) & "' and starttime < '" & GetDateStringForSQL(StDate.AddDays(1), False) & "' "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                mrtnString = mrtnString & setStrVal(dtBal.Rows(0)("loginfail"), 14, 0)
            End If
            retVal = StringToRs(dtShow, mrtnString)
            retVal = StringToRs(dtShow, "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")
            retVal = StringToRs(dtShow, "22. Flexi Deposit Status    Opening         To              From            Total          Nil Deposit")
            retVal = StringToRs(dtShow, "    No.Of a/c 's            _____________   _____________   _____________   _____________  _____________")
            retVal = StringToRs(dtShow, "    Amount                  _____________   _____________   _____________   _____________  _____________")
            retVal = StringToRs(dtShow, "                            ____________________________________________________________________________")
            retVal = StringToRs(dtShow, "23. Demand Draft Status     Issued           Paid      Cancelled   Re-Validated       Returned")
            ' Demand draft figures come from DDIssueSumm for the range; False abandons the whole
            ' report.
            If Not DDIssueSumm(dtShow, StDate, Enddate, 0, 0) Then
                Return Nothing
            End If
            retVal = StringToRs(dtShow, "24. Banker Cheque/P.O.")
            ' Banker cheque figures come from BCIssueSumm, which takes one fewer trailing argument
            ' than DDIssueSumm; False abandons the whole report.
            If Not BCIssueSumm(dtShow, StDate, Enddate, 0) Then
                Return Nothing
            End If

            retVal = StringToRs(dtShow, "        ___________________________________________________________________________________")
            retVal = StringToRs(dtShow, "25. Profit / Loss Status             Todays                              Upto Date    ")
            retVal = StringToRs(dtShow, "                           Income           Expenses              Income             Expenses          Net Position")
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Today's figures sum daily transaction amounts over two account-number ranges for
                ' actype 2, the upper range as income and the lower as expence; the Oracle text
                ' cross joins the expence subquery and groups by it so that it can sit beside the
                ' aggregate.
                sqlStr = " select sum(a.amount) as income , b.expence " _
                    & " from dailytransactions a, " _
                    & " (select sum(amount) as expence from dailytransactions  " _
                    & " where actype =2 and acno between 9999002000001 and 9999002050000 ) b " _
                    & " where a.actype =2 and a.acno between 9999002050001 and 9999002099999" _
                    & " group by b.expence "
            Else
                sqlStr = "select sum(amount) as income ," _
                     & "(select sum(amount) from dailytransactions  " _
                     & " where actype =2 and acno between 9999002000001 and 9999002050000) as expence from dailytransactions where actype =2 and acno between 9999002050001 and 9999002099999 "
            End If
            dtBal = OpenDataTable(sqlStr, "", True)
            Call AddToLog(SUBNAME, sqlStr)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                ' mrtnString is reset here to hold today's income and expence; the upto-date
                ' figures are appended to it after the next query.
                mrtnString = "      Amount " & setStrVal(dtBal.Rows(0)("Income"), 20, 2) & setStrVal(dtBal.Rows(0)("expence"), 20, 2)
            End If
            ' Upto-date figures use the same two ranges but sum closingbalance from branchglpl
            ' instead of daily amounts.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sqlStr = " select sum(a.closingbalance) as income,b.expence " _
                     & " from branchglpl a," _
                     & "(select sum(closingbalance) as expence  from branchglpl where acno between 9999002000001 and 9999002050000) b " _
                     & " where a.acno between 9999002050001 and 9999002099999  group by b.expence "
            Else
                sqlStr = " select sum(closingbalance) as income," _
                       & "expence =(select sum(closingbalance) " _
                       & " from branchglpl where acno between 9999002000001 and 9999002050000) " _
                       & " from branchglpl where acno between 9999002050001 and 9999002099999 "
            End If
            dtBal = OpenDataTable(sqlStr, "", True)
            Call AddToLog(SUBNAME, sqlStr)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                ' Val of each value concatenated with an empty string turns a null sum into 0; net
                ' position is income minus expence, for example 1500.00 income and 900.00 expence
                ' give 600.00.
                mrtnString = mrtnString & setStrVal(VB.Val(dtBal.Rows(0)("Income") & ""), 20, 2) & setStrVal(VB.Val(dtBal.Rows(0)("expence") & ""), 20, 2) & setStrVal(VB.Val(dtBal.Rows(0)("Income") & "") - (VB.Val(dtBal.Rows(0)("expence") & "")), 20, 2)
            End If
            retVal = StringToRs(dtShow, mrtnString)
            retVal = StringToRs(dtShow, "        _______________________________________________________________________________")
            retVal = StringToRs(dtShow, "26. Cashier Status                       Receipt            Payment             Closing")
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Cashier receipt is the sum of crdr 1 amounts and payment the sum of crdr 4
                ' amounts, both limited to authorised rows with status 0 (null counted as 0) and
                ' type below 26; the closing figure is the closingbalance of a single branchglpl
                ' account.
                sqlStr = " select sum(a.amount) cr ,b.dr,c.bal from dailytransactions a, " _
                       & "(select sum(amount) as dr from dailytransactions where authorised =1 and nvl(status,0) =0 and type <26 and crdr = 4) b, " _
                       & " (select sum(closingbalance) as bal from branchglpl where acno =9999001051101 ) c " _
                       & " where a.authorised =1 and nvl(a.status,0) =0 and a.type <26 and a.crdr = 1 group by b.dr,c.bal "

            Else
                sqlStr = "select sum(amount) cr ,dr = (select sum(amount) from dailytransactions where authorised =1 and IsNull(status,0) =0 and type <26 and crdr = 4), " _
                      & " bal =(select sum(closingbalance) from branchglpl where acno =9999001051101 ) " _
                      & " from dailytransactions where authorised =1 and IsNull(status,0) =0 and type <26 and crdr = 1 "
            End If
            dtBal = OpenDataTable(sqlStr, "", True)
            Call AddToLog(SUBNAME, sqlStr)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                retVal = StringToRs(dtShow, "        Amount              " & setStrVal((dtBal.Rows(0)("cr")), 20, 2) & setStrVal((dtBal.Rows(0)("dr")), 20, 2) & setStrVal((dtBal.Rows(0)("bal")), 20, 2))
            End If

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The Oracle count query groups by b.dr, so when there are no crdr 1 rows it
                ' returns no row and no count line is appended, whereas the ungrouped query in the
                ' other branch returns one row of zeros.
                sqlStr = " select count(*) cr ,b.dr from dailytransactions a, " _
                       & "(select count(*) as dr from dailytransactions where authorised =1 and nvl(status,0) =0 and type <26 and crdr = 4) b " _
                       & " where authorised =1 and nvl(status,0) =0 and type <26 and crdr = 1 group by b.dr"
            Else
                sqlStr = "select count(*) cr ,dr = (select count(*) from dailytransactions where authorised =1 and IsNull(status,0) =0 and type <26 and crdr = 4) " _
                       & " from dailytransactions where authorised =1 and IsNull(status,0) =0 and type <26 and crdr = 1 "
            End If
            dtBal = OpenDataTable(sqlStr, "", True)
            Call AddToLog(SUBNAME, sqlStr)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                retVal = StringToRs(dtShow, "        No. of Transaction  " & setStrVal((dtBal.Rows(0)("cr")), 20, 0) & setStrVal((dtBal.Rows(0)("dr")), 20, 0))
            End If
            retVal = StringToRs(dtShow, "___________________________________________________________________________________________")
            ' increament on rel 1.1
            retVal = StringToRs(dtShow, "27. Duplicate Receipt Status            Issued            Paid      Upto Date")
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Duplicate receipts look only at deposits printed more than once: pcnt counts
                ' closed ones (status 9), totcnt counts those deposited before StDate, and cnt
                ' counts unclosed ones deposited before StDate.
                sqlStr = " select count(*) as pcnt, b.totcnt,c.cnt " _
                       & " from depositmaster a, " _
                       & "(select count(*) as totcnt from depositmaster " _
                       & " where fdrprinted >1 and depositdate < '" & GetDateStringForSQL(StDate, False) & "') b, " _
                       & " (select count(*) as cnt from depositmaster where fdrprinted >1 and nvl(status,0) <>9 and depositdate < '" & GetDateStringForSQL(StDate, False) & "') c" _
                       & " where fdrprinted >1 and status =9 group by b.totcnt,c.cnt "
            Else
                sqlStr = "select count(*) as pcnt, totcnt = (select count(*) from depositmaster " _
                       & " where fdrprinted >1 and depositdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "'), " _
                       & " cnt = (select count(*) from depositmaster where  fdrprinted >1 and isNull(status,0) <>9 and depositdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "') " _
                       & " from depositmaster where fdrprinted >1 and status =9 "
            End If
            dtBal = OpenDataTable(sqlStr, "", True)
            Call AddToLog(SUBNAME, sqlStr)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                ' The columns are printed as cnt, pcnt, totcnt, in that order, under the Issued,
                ' Paid and Upto Date headings.
                retVal = StringToRs(dtShow, "        No. of Deposits.        " & setStrVal((dtBal.Rows(0)("cnt")), 15, 0) & setStrVal((dtBal.Rows(0)("pcnt")), 15, 0) & setStrVal((dtBal.Rows(0)("totcnt")), 15, 0))
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The amount version sums depositamount over the same three groups as the count
                ' query just above.
                sqlStr = "select sum(a.depositamount) as pamt, b.totamt,c.amt " _
                       & " from depositmaster a, " _
                       & "(select sum(depositamount) as totamt from depositmaster " _
                       & " where fdrprinted >1 and depositdate < '" & GetDateStringForSQL(StDate, False) & "') b, " _
                       & " (select sum(depositamount) as amt from depositmaster where  fdrprinted >1 and nvl(status,0) <>9 and depositdate < '" & GetDateStringForSQL(StDate, False) & "') c " _
                       & " where a.fdrprinted >1 and a.status =9 group by b.totamt,c.amt"
            Else
                sqlStr = "select sum(depositamount) as pamt, totamt = (select sum(depositamount) from depositmaster " _
                       & " where fdrprinted >1 and depositdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "'), " _
                       & " amt = (select sum(depositamount) from depositmaster where  fdrprinted >1 and IsNull(status,0) <>9 and depositdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "') " _
                       & " from depositmaster where fdrprinted >1 and status =9 "
            End If
            dtBal = OpenDataTable(sqlStr, "", True)
            Call AddToLog(SUBNAME, sqlStr)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                retVal = StringToRs(dtShow, "        Amount                  " & setStrVal((dtBal.Rows(0)("Amt")), 15, 2) & setStrVal((dtBal.Rows(0)("pamt")), 15, 2) & setStrVal((dtBal.Rows(0)("totamt")), 15, 2))
            End If


            '' End Or Rel 1.1
            retVal = StringToRs(dtShow, "        _____________________________________________________________________________________")
            retVal = StringToRs(dtShow, "28. NPA  Status              No.of A/c      Interest Amt.          Provision Amt.")
            ' NPA status is three Union All branches labelled by the ind text, covering base types
            ' 2 and 3, base type 4 and base type 5. Each counts distinct account numbers and sums
            ' baseamount and provision for provisions below status 8 on accounts whose npacode is
            ' above 1, whose npanature is not 2 and whose status is not 9.
            sqlStr = " select 'SB / CA   ' as ind,count(distinct s.acno) as cnt,sum(baseamount) as bamt,sum(provision) as pr" _
                 & " from   npaprovisionmaster n LEFT OUTER JOIN accounts s ON n.acno=s.acno,accountmaster am  where  s.acno = am.acno and am.npacode > 1 and npanature <> 2 and n.status <8 and " & _
                GetIsNullForSQL() & "(s.status,0) <> 9 and basetype in(2,3) " _
                 & " Union All " _
                 & " select 'CC / OD   ' as ind,count(distinct s.acno) as cnt,sum(baseamount) as bamt,sum(provision) as pr " _
                 & " from npaprovisionmaster n LEFT OUTER JOIN accounts s ON n.acno =s.acno,accountmaster am where  s.acno = am.acno and am.npacode > 1 and npanature <> 2 and n.status <8 and " & _
                GetIsNullForSQL() & "(s.status,0) <> 9 and basetype in(4) " _
                 & " Union All " _
                 & " select 'LOAN   ' as ind,count(distinct s.acno) as cnt,sum(baseamount) as bamt,sum(provision) as pr " _
                 & " from npaprovisionmaster n LEFT OUTER JOIN accounts s ON n.acno=s.acno,accountmaster am where  s.acno = am.acno and am.npacode > 1 and npanature <> 2 and n.status <8 and " & _
                GetIsNullForSQL() & "(s.status,0) <> 9 and basetype in(5) "

            dtBal = OpenDataTable(sqlStr, "", True)
            Call AddToLog(SUBNAME, sqlStr)
            Dim FRow As DataRow
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                For Each FRow In dtBal.Rows
                    ' Each NPA row prints its label through setStrLen at 15, then the count and
                    ' the two amounts, after a five-space indent.
                    retVal = StringToRs(dtShow, VB.Space(5) & setStrLen(FRow("ind"), 15) & setStrVal(FRow("cnt"), 18, 0) & setStrVal(FRow("bamt"), 18, 2) & setStrVal(FRow("pr"), 18, 2))

                Next
            End If
            dtShow.NewRow()
            retVal = StringToRs(dtShow, "29. Third Party Product Status     No.of  Trans.   Amount          A/c Balance")
            retVal = StringToRs(dtShow, "        Life Insurance Policy     ______________   ______________  ______________")
            retVal = StringToRs(dtShow, "        R B I Bond                ______________   ______________  ______________")

            dtShow.NewRow()
            retVal = StringToRs(dtShow, "30. Government Collections")
            ' Government collections join daily transactions with status 0 to glpl accounts whose
            ' AccountNature is the ReceiptPayment value, giving one row per GL account and name
            ' ordered by name, with a transaction count, the summed amount and the summed
            ' clearbalance.
            sqlStr = " select c.name,count(a.auto) as NoOfTrn,sum(a.amount) as Amount,b.acno ,sum(b.clearbalance) as ClearBalance" _
                    & " from dailytransactions a,glpl b,Accounts c where b.AccountNature = " & GLPLAccountNatureEnum.ReceiptPayment & _
                    " And a.acno = b.acno and " & GetIsNullForSQL() & "(a.status,0)=0 and b.acno=c.acno" _
                    & " group by b.acno,c.name order by name "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                For Each drTmp In dtBal.Rows
                    retVal = StringToRs(dtShow, VB.Space(7) & setStrLen(CStr(drTmp("Name")), 20) & setStrVal(drTmp("NoOfTrn"), 18, 0) & setStrVal(drTmp("Amount"), 18, 2) & setStrVal(drTmp("CLearBalance"), 18, 2))
                Next
            End If
            dtShow.NewRow()
            retVal = StringToRs(dtShow, "31. Utility Collections")
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Utility collections take daily transactions on accountNature 10 accounts that
                ' have a remittance detail with instrumentfrom above 0, and group them by
                ' instrumentfrom; the name and balance come from accounts and accountmaster
                ' matched on instrumentfrom, through left joins in the Oracle text and scalar
                ' subqueries in the other.
                sqlStr = "select l.instrumentfrom ,count(*) as cnt,sum(l.amount) as amt,m.name,n.bal " _
                      & " from (select a.trndate,a.acno,a.amount,a.crdr,a.type,a.particulars,a.chequenumber,a.chequedate,a.vouchernumber, " _
                      & " a.scrollid,a.entrytime,a.authorised,b.Favouring , b.BCRemarks, b.RemmiterName, " _
                      & " d.servicetype , d.Descr, b.InstrumentFrom " _
                      & " from dailytransactions a,trnremitdetails b,glpl c,utilityMaster d  Where a.acno = b.acno And a.acno = c.acno And a.acno = d.acno " _
                      & " and nvl(a.status,0)=0 and c.accountNature=10  and b.instrumentfrom>0) l " _
                      & " LEFT OUTER JOIN " _
                      & " (select acno,name from accounts ) m " _
                      & " ON l.instrumentfrom=m.acno " _
                      & " LEFT OUTER JOIN " _
                      & " (select acno,clearbalance as bal from accountmaster ) n " _
                      & " ON l.instrumentfrom=n.acno group by l.instrumentfrom,m.name,n.bal "
            Else
                sqlStr = "select instrumentfrom ,count(*) as cnt,sum(amount) as amt, " _
                      & " (select name from accounts where acno = instrumentfrom) as name ," _
                      & "(select clearbalance from accountmaster where acno = instrumentfrom) as bal " _
                      & " from (select a.trndate,a.acno,a.amount,a.crdr,a.type,a.particulars,a.chequenumber,a.chequedate,a.vouchernumber, " _
                      & " a.scrollid,a.entrytime,a.authorised,b.Favouring , b.BCRemarks, b.RemmiterName, " _
                      & " d.servicetype , d.Descr, b.InstrumentFrom" _
                      & " from dailytransactions a,trnremitdetails b,glpl c,utilityMaster d  Where a.acno = b.acno And a.acno = c.acno And a.acno = d.acno " _
                      & " and IsNull(a.status,0)=0 and c.accountNature=10  and b.instrumentfrom>0) as l group by instrumentfrom "
            End If
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            ' AndAlso stops after the IsNothing test, so here a Nothing table skips the block
            ' instead of reaching Rows.
            If Not IsNothing(dtBal) AndAlso dtBal.Rows.Count > 0 Then
                For Each drTmp In dtBal.Rows
                    retVal = StringToRs(dtShow, VB.Space(5) & setStrLen(CStr(drTmp("Name")), 25) & setStrVal(drTmp("cnt"), 15, 0) & setStrVal(drTmp("Amt"), 18, 2) & setStrVal(drTmp("bal"), 18, 2))
                Next
            End If
            retVal = StringToRs(dtShow, "        _____________________________________________________________________________________")
            ' * Added on 15-03-2008
            '******************************
            sqlStr = " select count(b.acno) as NoOfAccount,sum(b.amount) as TotalAmount " _
                    & " from transactiontype a,dailytransactions b Where b.Type = 23 And b.Type = a.Code  and " & GetIsNullForSQL() & "(status,0)=0 and b.authorised=1 group by a.name "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) Then
                ' With no matching transactions only the padded heading is appended; otherwise the
                ' count and amount of the first group follow it, each passed through setStrLen.
                If dtBal.Rows.Count = 0 Then
                    retVal = StringToRs(dtShow, setStrLen("32. Back Date Correction Status", 43))
                Else
                    retVal = StringToRs(dtShow, setStrLen("32. Back Date Correction Status", 43) & setStrLen((dtBal.Rows(0)("NoOfAccount")), 11) & setStrLen((dtBal.Rows(0)("TotalAmount")), 15))
                End If
            End If
            '********************************
            retVal = StringToRs(dtShow, "33. ATM Transactions Status      ______________  ______________")
            retVal = StringToRs(dtShow, "34. Debit Card Transaction       ______________  ______________")
            retVal = StringToRs(dtShow, "35. Customer Info. Change        ______________")
            retVal = StringToRs(dtShow, "        _________________________________________________________________________________")
            retVal = StringToRs(dtShow, "36. Transaction Rejected        No.of A/c        Amount")
            ' Rejected transactions are those with status 1 that carry a RejectCode; the
            ' single-row result is printed after a 25-column indent.
            sqlStr = " select count(auto) as NoofAc,sum(amount) as Total from dailytransactions  Where status = 1 And RejectCode Is Not Null "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                retVal = StringToRs(dtShow, Space(25) & setStrVal((dtBal.Rows(0)("NoOfAc")), 15, 0) & setStrVal(dtBal.Rows(0)("Total"), 15, 2))
            End If
            retVal = StringToRs(dtShow, "        __________________________________________________________________________________")
            ' * Added (10-04-2008)(Calim 2896)
            sqlStr = " select count(distinct acno) as cnt,Sum(amount) as amt from dailytransactions where status = 9 and crdr < 4  and acno in(select acno from accountmaster where npacode  > 1 ) "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                retVal = StringToRs(dtShow, "                               No Of A/C's      Total")
                retVal = StringToRs(dtShow, setStrLen("37. NPA Recovery", 25) & setStrVal((dtBal.Rows(0)("cnt")), 15, 0) & setStrVal(dtBal.Rows(0)("Amt"), 15, 2))
            End If

            ' Unexecuted standing instructions use WorkingDate, not StDate: those whose next
            ' maturity date is WorkingDate and whose last execution is earlier than WorkingDate.
            sqlStr = " select count(*) as NoofAc,sum(amount) as Amount from standinginstruction  where  nextmaturitydate='" & GetDateStringForSQL(WorkingDate, False) & "' and lastexecutedon<'" & GetDateStringForSQL(WorkingDate, False) & "' "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                retVal = StringToRs(dtShow, setStrLen("38. SI - Unexecuted", 25) & setStrVal((dtBal.Rows(0)("NoOfAc")), 15, 0) & setStrVal(dtBal.Rows(0)("Amount"), 15, 2))
            End If


            retVal = StringToRs(dtShow, "        ___________________________________________________________________________________")
            '' * Added on 15-03-2008
            '******************************

            sqlStr = " select count(*) as cnt from accountmaster am,accounts s where am.acno =s.acno and s.basetype in(2,3) " _
                   & " and clearbalance < (select minimumamount from accounttype where accounttype.code= s.actype And UPPER(accounttype.CurrencyCode)=UPPER(s.CurrencyCode)) "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                retVal = StringToRs(dtShow, "39. Below Minimum Balance       Todays                       ")
                retVal = StringToRs(dtShow, "        No Of A/c's         " & setStrVal(dtBal.Rows(0)("cnt"), 20, 0))
            End If
            retVal = StringToRs(dtShow, "        ____________________________________________________________________________________")
            retVal = StringToRs(dtShow, "40. Loan Insatallment Due Status    Old Due Paid    Upto Date")

            ' Loan instalment due counts base type 4 accounts at status 9 whose next instalment
            ' date is before StDate.
            sqlStr = " select count(*) as cnt from loandetails l ,accounts s where l.acno =s.acno and nextinstdate <'" & GetDateStringForSQL(StDate, False) & "' and status =9 and basetype =4 "
            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                retVal = StringToRs(dtShow, "        No Of A/c's    " & setStrVal(dtBal.Rows(0)("cnt"), 20, 0))
            End If

            retVal = StringToRs(dtShow, "41. RD Insatallment Due Status      No Of Accounts  Total Due Amt")
            sqlStr = " select count(*) as cnt from depositmaster where installmentduedate <'" & GetDateStringForSQL(StDate, False) & "' and status =9 and scheme =81 "

            ' RD instalments due select deposits whose scheme's schemenature is R in the account's
            ' currency, with an instalment due on WorkingDate, paid date earlier than WorkingDate
            ' and status below 9.
            sqlStr = " select count(b.acno) as NoOfAc,sum(b.InstallmentAmount) as TotalAmt " _
                   & " from AccountType a,depositmaster b,Accounts ac where UPPER(a.schemenature)='R' and b.acno=ac.acno and UPPER(a.CurrencyCode)=UPPER(ac.CurrencyCode) and a.code=b.scheme" _
                   & " and b.installmentduedate ='" & GetDateStringForSQL(WorkingDate, False) & "'" _
                   & " and installmentpaiddate < '" & GetDateStringForSQL(WorkingDate, False) & "'" _
                   & " and b.status<9 "

            Call AddToLog(SUBNAME, sqlStr)
            dtBal = OpenDataTable(sqlStr, "", True)
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                ' Both count and total amount are printed with zero decimals after a 30-column
                ' indent.
                retVal = StringToRs(dtShow, Space(30) & setStrVal(dtBal.Rows(0)("NoOfAc"), 15, 0) & setStrVal(dtBal.Rows(0)("totalAmt"), 15, 0))

            End If
            retVal = StringToRs(dtShow, "        ____________________________________________________________________________________")
            retVal = StringToRs(dtShow, "42. A/c Transfered Status       Transfer To       Transfer From")
            retVal = StringToRs(dtShow, "           No Of A/c's          _____________     ________________")
            retVal = StringToRs(dtShow, "        ____________________________________________________________________________________")
            retVal = StringToRs(dtShow, "43. OverDrawn / Under Discretion            Upto Date")
            retVal = StringToRs(dtShow, "                           Ag.Clg          OverDrawn")
            retVal = StringToRs(dtShow, "        No Of A/c's        _____________   ______________")
            retVal = StringToRs(dtShow, "        Amount             _____________   ______________")

            retVal = StringToRs(dtShow, "        ___________________________________________________________________________________")
            retVal = StringToRs(dtShow, "44. Vouchers        Credit                                       Debit")
            retVal = StringToRs(dtShow, "           Cash       Clearing      Transfer         Cash       Clearing     Transfer    Todays's ")
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sqlStr = "select d.crdr,count(*) cnt,e.amt" _
                       & " from dailytransactions d, " _
                       & " (select crdr,sum(amount) as amt from dailytransactions " _
                       & " where authorised =1 and nvl(status,0) =0 and type <26 group by crdr ) e " _
                       & " where d.authorised =1 and nvl(d.status,0) =0 and d.type <26 and d.crdr = e.crdr " _
                       & " group by d.crdr,e.amt order by d.crdr "
            Else
                ' Vouchers are grouped by crdr over authorised, status 0, type below 26
                ' transactions and ordered by crdr, so the columns come out in crdr order; the
                ' amount for each group comes from a correlated subquery, or in the Oracle text
                ' from a joined grouped subquery.
                sqlStr = "select crdr,count(*) cnt ," _
                       & "amt = (select sum(amount) from dailytransactions " _
                       & " where authorised =1 and IsNull(status,0) =0 and type <26 and crdr = d.crdr) " _
                       & " from dailytransactions d where authorised =1 and IsNull(status,0) =0 and type <26 group by crdr order by crdr "
            End If

            dtBal = OpenDataTable(sqlStr, "", True)
            Call AddToLog(SUBNAME, sqlStr)
            ' The count line holds one column per crdr value present plus a running total; for
            ' example groups with 10, 4 and 6 vouchers print 10, 4, 6 and then 20. The number of
            ' columns depends on how many crdr groups exist.
            mrtnString = Space(3)
            clsamt = 0
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                For Each drTmp In dtBal.Rows

                    mrtnString = mrtnString & setStrVal(drTmp("cnt"), 14, 0)
                    clsamt = clsamt + VB.Val(drTmp("cnt") & "")
                Next
            End If
            retVal = StringToRs(dtShow, mrtnString & setStrVal(clsamt, 14, 0))

            ' The amount line reuses the same dtBal rows, so its columns line up with the count
            ' line above, and clsamt is reset so that the total sums amounts only.
            mrtnString = Space(3)
            clsamt = 0
            If Not IsNothing(dtBal) And dtBal.Rows.Count > 0 Then
                For Each drTmp In dtBal.Rows
                    mrtnString = mrtnString & setStrVal(drTmp("Amt"), 14, 2)
                    clsamt = clsamt + VB.Val(drTmp("Amt") & "")
                Next
            End If
            retVal = StringToRs(dtShow, mrtnString & setStrVal(clsamt, 14, 2))

            retVal = StringToRs(dtShow, "        ____________________________________________________________________________________________")

            ' An empty dtShow is the only case in which blndata is explicitly set to False before
            ' Nothing is returned.
            If dtShow.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            With mclsRep.m_Report
                ' Binding happens after every section has been appended, so the template sees all
                ' rows in the order they were added.
                .Database.Tables(0).SetDataSource(dtShow)

                ' Header and footer text objects are set inside their own Try whose empty Catch
                ' ignores a missing or misnamed object, so the report is still returned without
                ' them.
                Try

                    ' The footer stamp is the current local time in the dd/MMM/yyyy hh:mm tt
                    ' format, not the report's working date.
                    CType(mclsRep.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Now.ToString("dd/MMM/yyyy hh:mm tt")

                    ' The header shows the user and terminal joined by a slash, then
                    ' gStrRepHeader, then the title with WorkingDate in dd/MM/yyyy form.
                    CType(mclsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                    CType(mclsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(mclsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Bank Profile   as on date " & WorkingDate.ToString("dd/MM/yyyy")
                Catch ex As Exception

                End Try
            End With

            ' blndata becomes True only on this path, after the report has been bound and its
            ' labels set.
            blndata = True
            Return mclsRep.m_Report
        Catch ex As Exception
            ' Any failure in the body is rethrown as the exception LANVOVEXError builds from ex,
            ' SUBNAME and g_modName.
            Throw LANVOVEXError(ex, SUBNAME, g_modName, True)
        End Try

    End Function


End Class
