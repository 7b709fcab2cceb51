' Builds NPA register and society reports by putting SQL text together, running it through
' OpenDataTable from the base class, and then either binding the rows to a Crystal Reports
' document or reshaping them into a new DataTable. The NPA register picks one iNPAAcMaster row per
' account according to a report type, loads report 13625 and fills its header text objects before
' binding the data. The two society views walk parent rows, run a count query and a limit query
' for each row, and append "Total : " rows (plus one "Grand Total : " row in the society view).
' Queries switch on DBType for null handling and outer-join syntax, and they filter Purpose rows
' by the current UI culture name.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Threading

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns the loaded report bound to the query rows, or Nothing. blnData is set to False when
    ''' the query finds no rows and to True once data is bound. When GetReport fails, the function
    ''' returns Nothing and leaves blnData as the caller passed it. Any exception is wrapped and
    ''' rethrown.
    ''' </summary>
    Public Function GetNPARegisterAUCB(ByRef blnData As Boolean, ByVal dblLStAcno As Double, ByVal dblLEndAcno As Double, ByVal mRepType As Short, ByVal mWorkingDate As Date, _
                        ByVal mBranchID As Integer, ByVal mUserID As String, ByVal mTerminalID As Integer, ByVal vrLStDate As Date, _
                        ByVal vrLEnDate As Date, ByVal pBaseType As Short) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        '------------------------------------
        'This is for the Report of NPA Ac.
        'Created on 31 Mar 05
        'Report Code : 13625 .dll : clsReport5.vb
        '------------------------------------
        Dim objCallReport As New clsCallReport
        Dim rsTable As DataTable
        Dim rsParam As DataTable
        Dim rsTable1 As DataTable
        Dim stSQL As String = ""
        Dim strCond As String

        rsTable = New DataTable
        rsParam = New DataTable
        rsTable1 = Nothing
        strCond = ""


        Try
            '-------------------
            GetNPARegisterAUCB = Nothing
            '-------------------
            Select Case mRepType
                ' Type 1 keeps accounts with status 9 whose closing date falls in the period. For
                ' each account it takes only the latest iNPAAcMaster row (highest auto), and only
                ' when that row's NPACode is above 1.
                Case 1 ' closed
                    strCond = " and a.status = 9 " & _
                             "and a.closingdate between '" & GetDateStringForSQL(vrLStDate, False) & "' and '" & GetDateStringForSQL(vrLEnDate, False) & "' " & _
                             " and na.auto = (select max(na1.auto) from iNPAAcMaster na1 where na1.acno=na.acno)" & _
                             " and na.NPACode > 1"

                ' Type 2 keeps accounts that are not status 9 or were closed after the period end.
                ' It picks the earliest iNPAAcMaster row with npacode above 1 and requires that
                ' row's effdate to lie in the period. Example: rows auto 10 (code 1), 11 (code 3,
                ' in period) and 12 (code 4) give row 11, so the account is listed once.
                Case 2 ' new
                    strCond = " and (a.status<>9 or (a.status = 9 and a.closingdate>'" & GetDateStringForSQL(vrLEnDate, False) & "'))" & _
                              " and na.auto = (select min(na1.auto) from iNPAAcMaster na1 where na1.acno=na.acno and na1.npacode>1) " & _
                              " and na.effdate between '" & GetDateStringForSQL(vrLStDate, False) & "' and '" & GetDateStringForSQL(vrLEnDate, False) & "' "
                ' Type 3 sets na to the latest row effective on or before the start date, which
                ' must have code above 1. It sets naNext to the latest row effective on or before
                ' the end date, which must have code 1 or less. So an account listed here had a
                ' code above 1 as of the first date but not as of the second. The naNext alias
                ' exists only because of the extra join added for type 3 below. Any other mRepType
                ' leaves strCond empty, so no status or period filter applies.
                Case 3 ' npa as on
                    strCond = " and (a.status<>9 or (a.status = 9 and a.closingdate>'" & GetDateStringForSQL(vrLEnDate, False) & "')) " & _
                              " and na.auto = (select max(na1.auto) from iNPAAcMaster na1 where na1.acno=na.acno and na1.effdate <= '" & GetDateStringForSQL(vrLStDate, False) & "') " & _
                              " and na.npacode > 1 " & _
                              " and naNext.auto = (select max(na1.auto) from iNPAAcMaster na1 where na1.acno=na.acno and na1.effdate <= '" & GetDateStringForSQL(vrLEnDate, False) & "') " & _
                              " and naNext.npacode <= 1 and na.acno=naNext.acno "
            End Select

            ' A pBaseType of 4 or 5 restricts to that base type. Any other value, including 0,
            ' accepts both 4 and 5.
            If pBaseType = 4 Then
                strCond += " and a.basetype=4 "
            ElseIf pBaseType = 5 Then
                strCond += " and a.basetype=5 "
            Else
                strCond += " and (a.basetype=4 or a.basetype=5) "
            End If


            ' npa is the parameter row for the historical na.NPACode and npa1 is the one for the
            ' current am.NPACode. Each sub-code name comes from a correlated subquery in which
            ' GetIsNullForSQL maps a null sub-code to -1, so a null matches a null; it yields an
            ' empty string when nothing matches. lm collapses the limitaccount rows that are not
            ' status 9 into one row per account: summed amount, earliest sanction date and latest
            ' renewal date.
            stSQL = " select a.CustomerNumber " & _
                    ",a.Acno " & _
                    ",a.Name " & _
                    ", a.closingdate" & _
                    ", na.effdate" & _
                    ", na.DateofCal " & _
                    ",na.NpaReasion1 " & _
                    ",na.NpaReasion2  " & _
                    ",  na.NpaReasion3 " & _
                    ",na.NpaReasion4 " & _
                    ",na.NpaReasion5 " & _
                    ",na.NpaReasion6 " & _
                    ",na.NpaReasion7 " & _
                    ",na.NpaReasion8 " & _
                    ",  na.NpaReasion9 " & _
                    ",na.NpaReasion10 " & _
                    ",na.NpaReasion11" & _
                    ",  am.ClearBalance" & _
                    ",a.AcType " & _
                    ", at.AlphaCode" & _
                    ",  na.NPACode, " & GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = na.NPACode and " & GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(na.npasubcode,-1) ),'') as NpaSubDesc " & _
                    ",npa.Classification " & _
                    ",  am.NPACode as NewNPACode, " & GetIsNullForSQL() & "((select Name  From NPASubCodeMst where npacode = am.NPACode and " & GetIsNullForSQL() & "(npasubcode,-1) = " & GetIsNullForSQL() & "(am.npasubcode,-1) ),'') as NewNpaSubDesc " & _
                    ",npa1.Classification as NewClassification" & _
                    ",  lm.lmtAmount" & _
                    ",lm.lmtsanctiondate" & _
                    ",lm.lmtRenewaldate" & _
                    ",am.interestind7" & _
                    ",am.Penalinterestind7" & _
                    ",ld.firstinstdate" & _
                    " from  Accounts a " & _
                    ",iNPAAcMaster na" & _
                    ",iNPAParameter npa " & _
                    ",AccountType at, " & _
                    " AccountMaster am left outer join iNPAParameter npa1 on am.npacode=npa1.code " & _
                    " left outer join (select acno,sum(amount) as lmtAmount,min(sanctiondate) lmtsanctiondate,max(Renewaldate) lmtRenewaldate from limitaccount where status<>9 " & _
                    " group by acno) lm on am.acno=lm.acno "
            ' The naNext join must be present whenever strCond comes from type 3, because that
            ' condition refers to naNext.
            If mRepType = 3 Then
                stSQL = stSQL & " left outer join (select auto,acno,npacode,effdate from iNPAAcMaster) naNext on am.acno=naNext.acno "
            End If

            ' Both parameter rows must cover the account type through their StartAcType..EndAcType
            ' range. Rows with na.Status 9 are dropped, with a null status treated as 0. The
            ' account range is inclusive at both ends.
            stSQL = stSQL & " left outer join loandetails ld on am.acno=ld.acno " & _
                    " where a.acno = na.acno" & _
                    " And na.acno = am.acno  and a.Actype = at.Code And UPPER(a.CurrencyCode)=UPPER(at.CurrencyCode)  and na.npacode=npa.code  and " & GetIsNullForSQL() & "(na.Status,0) <> 9 " & strCond & _
                    " and a.acno between " & dblLStAcno & " and " & dblLEndAcno & _
                    " and a.actype between npa1.StartAcType and npa1.EndAcType " & _
                         " and a.actype between npa.StartAcType and npa.EndAcType  " & _
                     " order by a.acno "


            ' The SQL text is logged only after the query has run, so a failing query is reported
            ' through the catch block instead.
            rsTable = OpenDataTable(stSQL, "", True)
            AddToLog("GetNPARegister", stSQL)
            ' An empty result returns Nothing before any report is loaded, so callers must check
            ' blnData or Nothing before showing anything.
            If rsTable.Rows.Count <= 0 Then
                blnData = False
                GetNPARegisterAUCB = Nothing
                '---------------
                Exit Function
                '------------
            Else
                ' GetReport loads layout 13625 into m_Report. A False result means no layout is
                ' available, and the function returns Nothing.
                If objCallReport.GetReport(13625, 1, True) Then
                    ' Errors while setting text objects or the formula are swallowed, so a layout
                    ' that lacks one of these names still gets its data bound below.
                    Try
                        CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserID & "/" & mTerminalID
                        ' The printed system date is the machine's current date, not mWorkingDate.
                        CType(objCallReport.m_Report.ReportDefinition.ReportObjects("text3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")

                        If mRepType = 1 Then
                            CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "NPA Report (Closed in Given period) From A/c No " & dblLStAcno & " To " & dblLEndAcno & " for closing date between " & vrLStDate.ToString("dd/MM/yyyy") & " and " & vrLEnDate.ToString("dd/MM/yyyy")
                        ElseIf mRepType = 2 Then
                            CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "NPA Report (New NPA in Given period) From A/c No " & dblLStAcno & " To " & dblLEndAcno & " for NPA date between " & vrLStDate.ToString("dd/MM/yyyy") & " and " & vrLEnDate.ToString("dd/MM/yyyy")
                        ElseIf mRepType = 3 Then
                            ' Type 3 has one as-of date and one later check date, so the title
                            ' repeats the start date on both sides of "between" and names the end
                            ' date separately.
                            CType(objCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "NPA Report (NPA As on Given Date) From A/c No " & dblLStAcno & " To " & dblLEndAcno & " for NPA date between " & vrLStDate.ToString("dd/MM/yyyy") & " and " & vrLStDate.ToString("dd/MM/yyyy") & ", But Not NPA As On " & vrLEnDate.ToString("dd/MM/yyyy")
                        End If

                        ' The layout receives the report type through the RepType formula so it
                        ' can vary its output per type.
                        objCallReport.m_Report.DataDefinition.FormulaFields("RepType").Text = mRepType
                    Catch ex As Exception
                    End Try
                Else
                    GetNPARegisterAUCB = Nothing
                    '---------------
                    Exit Function
                    '------------
                End If

            End If



            ' All columns go to the layout's first table; the field names in the layout must match
            ' the query's aliases.
            objCallReport.m_Report.Database.Tables(0).SetDataSource(rsTable)
            blnData = True

            '-------------------------------------------
            GetNPARegisterAUCB = objCallReport.m_Report
            '-------------------------------------------
            rsTable = Nothing
            ' Only local references are cleared here; the caller owns the returned report object.
            objCallReport = Nothing


        Catch ex As Exception
            ' Exceptions are wrapped by LANVOVEXError with the method name and g_modName and then
            ' rethrown, so callers never get a partly built report.
            Throw LANVOVEXError(ex, "GetNPARegisterAUCB", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one row per account of each customer with basetype 6 whose account type has
    ''' socormemtype 1 or 3. A "Total : " row follows each customer that has such accounts, and a
    ''' final "Grand Total : " row ends the table. The table is built in memory and returned; no
    ''' report object is involved.
    ''' </summary>
    Public Function GetSocietyView(ByRef blnData As Boolean, ByVal BranchCode As Integer, ByVal mWorkingDate As Date) As DataTable
        '------------------------------------
        'This is for the Report of a Society
        'Created on 17 Aug 05
        'Report Code : 13765 .dll : clsReport5.vb
        '------------------------------------
        Dim stSQL As String = ""
        Dim rsTable1 As New DataTable
        Dim rsTable As New DataTable
        Dim rsTable2 As New DataTable
        Dim rsTable3 As New DataTable
        Dim rsTable4 As New DataTable
        Dim strLangID As String = ""

        Try
            ' The culture name is trimmed, upper-cased and compared with UPPER(p.langid), so an
            ' account whose purpose has no Purpose row for the current UI culture does not appear.
            Dim objcultureInfo As CultureInfo = Thread.CurrentThread.CurrentUICulture
            strLangID = objcultureInfo.TextInfo.CultureName
            objcultureInfo = Nothing

            ' The layout matches the member view's table except for OpeningDate. Name holds the
            ' customer name on account rows and the label on total rows.
            rsTable2.Columns.Add(New DataColumn("Name", GetType(String)))
            rsTable2.Columns.Add(New DataColumn("Acno", GetType(String)))
            rsTable2.Columns.Add(New DataColumn("AcType", GetType(String)))
            rsTable2.Columns.Add(New DataColumn("Descr", GetType(String)))
            rsTable2.Columns.Add(New DataColumn("NoOfMember", GetType(Integer)))
            rsTable2.Columns.Add(New DataColumn("Limit", GetType(Double)))
            rsTable2.Columns.Add(New DataColumn("LimitDate", GetType(Date)))
            rsTable2.Columns.Add(New DataColumn("DrawingPower", GetType(Double)))
            rsTable2.Columns.Add(New DataColumn("DPEffectiveDate", GetType(Date)))
            rsTable2.Columns.Add(New DataColumn("Principle", GetType(Double)))
            rsTable2.Columns.Add(New DataColumn("Balance", GetType(Double)))
            rsTable2.Columns.Add(New DataColumn("DueAmount", GetType(Double)))

            ' Customers are the outer loop, in code order, so each customer's accounts and
            ' subtotal appear together.
            rsTable = OpenDataTable("select code,name from customer where basetype=6 order by code", "", True)

            Dim drRow As DataRow
            Dim drRow2 As DataRow
            Dim drRow3 As DataRow
            Dim intCnt As Integer
            ' Tot* values are per-customer subtotals that are reset after each customer. GrdTot*
            ' values keep accumulating across every customer.
            Dim TotLimit As Double
            Dim TotDP As Double
            Dim TotPrinciple As Double
            Dim TotClrBal As Double
            Dim TotDue As Double
            Dim GrdTotLimit As Double
            Dim GrdTotDP As Double
            Dim GrdTotPrinciple As Double
            Dim GrdTotClrBal As Double
            Dim GrdTotDue As Double

            For Each drRow In rsTable.Rows
                ' The Oracle branch uses NVL and the (+) outer join; the other uses isnull and the
                ' *= outer join. In both, an account without a LoanDetails row still appears, with
                ' zero loan figures.
                If DBType = DataBaseTypeEnum.Oracle Then
                    stSQL = "select b.alphacode as Type" & _
                            ",a.Name" & _
                            ",a.acno" & _
                            ",p.descr" & _
                            ",b.accountname" & _
                            ",clearbalance" & _
                            ",NVL(ld.Principle,0) as Principle" & _
                            ",NVL(ld.DuePrinciple,0) as DuePrinciple" & _
                            ",NVL(ld.DueInterest,0) as DueInterest" & _
                            ",NVL(ld.DueCharges,0) as DueCharges" & _
                            ",NVL(ld.duepenal,0) as DuePenal " & _
                            " from accountmaster am,accounttype b,Purpose p,LoanDetails LD," & _
                            " accounts a , accountcodes ac" & _
                            " where a.acno = ld.acno(+) and" & _
                            " am.acno = a.acno and" & _
                            " am.acno = ac.acno and" & _
                            " a.actype =b.code and" & _
                            " b.socormemtype in(1,3) and p.code=ac.purpose and " & _
                            " a.customernumber=" & Val(drRow("Code")) & " and UPPER(p.langid) ='" & strLangID.Trim.ToUpper & "'" & _
                            " order by a.acno "
                Else
                    stSQL = "select b.alphacode as Type" & _
                            ",a.Name" & _
                            ",a.acno" & _
                            ",p.descr" & _
                            ",b.accountname" & _
                            ",clearbalance" & _
                            ",isnull(ld.Principle,0) as Principle" & _
                            ",isnull(ld.DuePrinciple,0) as DuePrinciple" & _
                            ",isnull(ld.DueInterest,0) as DueInterest" & _
                            ",isnull(ld.DueCharges,0) as DueCharges" & _
                            ",isnull(ld.duepenal,0) as DuePenal " & _
                            " from accountmaster am,accounttype b,Purpose p,LoanDetails LD," & _
                            " accounts a , accountcodes ac" & _
                            " where a.acno *= ld.acno and" & _
                            " am.acno = a.acno and" & _
                            " am.acno = ac.acno and" & _
                            " a.actype =b.code and" & _
                            " b.socormemtype in(1,3) and p.code=ac.purpose and " & _
                            " a.customernumber=" & Val(drRow("Code")) & " and UPPER(p.langid) ='" & strLangID.Trim.ToUpper & "'" & _
                            " order by a.acno "
                End If

                ' rsTable1 is replaced by a fresh result for every customer, so rows from the
                ' previous customer do not carry over.
                rsTable1.Clear()
                rsTable1 = OpenDataTable(stSQL, "", True)
                AddToLog("GetSocietyView", stSQL)
                intCnt = 0
                For Each drRow2 In rsTable1.Rows
                    drRow3 = rsTable2.NewRow
                    drRow3("Name") = drRow("Name")
                    drRow3("Acno") = drRow2("Acno")
                    drRow3("AcType") = drRow2("Type")
                    drRow3("Descr") = drRow2("Descr")

                    ' The member count includes every account pointing at this society account,
                    ' whatever its status. The limit query below counts only members not in status
                    ' 9.
                    stSQL = "select count(*) as NoofMem from accounts where societyacno =" & drRow2("Acno")
                    rsTable4.Clear()
                    rsTable4 = OpenDataTable(stSQL, "", True)
                    If rsTable4.Rows.Count > 0 Then
                        drRow3("NoOfMember") = rsTable4.Rows(0)("NoofMem")
                    End If
                    ' Takes the first limit (limitnumber 1) of each member account under this
                    ' society that is not status 9, together with that member's balance and
                    ' principal. The totals therefore describe the members, not the society
                    ' account itself.
                    stSQL = "select a.Amount,a.effectivedate,a.drawingpower,a.dpeffectivedate,b.ClearBalance ,ld.Principle" & _
                            " from limitaccount a left outer Join AccountMaster b on (a.acno = b.AcNo)" & _
                            " left outer Join LoanDetails ld on(a.acno = ld.AcNo)" & _
                            " where a.acno in (select acno from accounts where societyacno=" & drRow2("Acno") & " and status <> 9)" & _
                            " and limitnumber=1"

                    rsTable3.Clear()
                    rsTable3 = OpenDataTable(stSQL, "", True)
                    AddToLog("GetSocietyView-", stSQL)
                    Dim DblTotlmt As Double
                    Dim DblTotDP As Double
                    ' Sums are taken only when at least one member limit row exists; otherwise
                    ' Limit, DrawingPower, Principle and Balance stay empty for this row. For
                    ' Balance and Principle, Val(sum & "") turns a null sum into 0: DBNull & ""
                    ' gives "", and Val("") is 0.
                    If rsTable3.Rows.Count > 0 Then
                        DblTotlmt = rsTable3.Compute("Sum(Amount)", "")
                        DblTotDP = rsTable3.Compute("Sum(DrawingPower)", "")
                        drRow3("Limit") = DblTotlmt
                        TotLimit += DblTotlmt
                        GrdTotLimit += DblTotlmt
                        drRow3("DrawingPower") = DblTotDP
                        TotDP += DblTotDP
                        GrdTotDP += DblTotDP

                        drRow3("Balance") = Val(rsTable3.Compute("Sum(ClearBalance)", "") & "")
                        TotClrBal += Val(rsTable3.Compute("Sum(ClearBalance)", "") & "")
                        GrdTotClrBal += Val(rsTable3.Compute("Sum(ClearBalance)", "") & "")

                        drRow3("Principle") = Val(rsTable3.Compute("Sum(Principle)", "") & "")
                        TotPrinciple += Val(rsTable3.Compute("Sum(Principle)", "") & "")
                        GrdTotPrinciple += Val(rsTable3.Compute("Sum(Principle)", "") & "")
                    End If

                    ' The due amount comes from the society account's own loan figures, which
                    ' NVL/isnull already turned into zeros. Example: 1000 principal + 200 interest
                    ' + 0 charges + 50 penal = 1250.
                    drRow3("DueAmount") = drRow2("DuePrinciple") + drRow2("DueInterest") + drRow2("DueCharges") + drRow2("DuePenal")
                    TotDue += drRow3("DueAmount")
                    GrdTotDue += drRow3("DueAmount")

                    rsTable2.Rows.Add(drRow3)
                Next

                ' The subtotal row is added only for customers that returned accounts. Its Acno,
                ' AcType and Descr stay empty.
                If rsTable1.Rows.Count > 0 Then
                    drRow3 = rsTable2.NewRow
                    drRow3("Name") = "Total : "
                    drRow3("Limit") = TotLimit
                    drRow3("DrawingPower") = TotDP
                    drRow3("Principle") = TotPrinciple
                    drRow3("Balance") = TotClrBal
                    drRow3("DueAmount") = TotDue
                    rsTable2.Rows.Add(drRow3)
                End If
                ' Subtotals are reset for every customer, including one with no accounts, so the
                ' next customer starts at zero.
                TotLimit = 0
                TotDP = 0
                TotPrinciple = 0
                TotClrBal = 0
                TotDue = 0
            Next

            ' The grand total is added only when at least one row exists, so a society-free result
            ' comes back as an empty table with the column layout.
            If rsTable2.Rows.Count > 0 Then
                drRow3 = rsTable2.NewRow
                drRow3("Name") = "Grand Total : "
                drRow3("Limit") = GrdTotLimit
                drRow3("DrawingPower") = GrdTotDP
                drRow3("Principle") = GrdTotPrinciple
                drRow3("Balance") = GrdTotClrBal
                drRow3("DueAmount") = GrdTotDue
                rsTable2.Rows.Add(drRow3)
            End If

            Return rsTable2

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSocietyView", g_modName, True)
        Finally
            ' rsTable2 is not cleared because it is the returned value.
            stSQL = ""
            rsTable4 = Nothing
            rsTable3 = Nothing
            rsTable = Nothing
            rsTable1 = Nothing
        End Try
    End Function

    'View Only for Societies
    Public Function GetSocietyMemberView(ByRef blnData As Boolean, ByVal BranchCode As Integer, ByVal mWorkingDate As Date, _
                                         Optional ByVal mSocietyAcNo As Long = 0, Optional ByVal LimitDateReq As Boolean = False, _
                                         Optional ByVal OnlyNameDisplay As Boolean = False) As DataTable
        '------------------------------------
        'This is for the Report of a Member of a Society
        'Created on 17 Aug 05
        'Report Code : 13765 .dll : clsReport5.vb
        '------------------------------------
        Dim stSQL As String = ""
        ' Returns one row per member account (socormemtype 2 or 4, status not 9), limited to one
        ' society when mSocietyAcNo is above 0. A single "Total : " row ends the table. Unlike the
        ' society view, Limit and DrawingPower come from each member's own first limit.
        Dim rsTable As New DataTable
        Dim rsTable1 As New DataTable
        Dim rsTable2 As New DataTable
        Dim rsTable3 As New DataTable
        Dim strLangID As String = ""

        Try
            Dim objcultureInfo As CultureInfo = Thread.CurrentThread.CurrentUICulture
            strLangID = objcultureInfo.TextInfo.CultureName
            objcultureInfo = Nothing

            ' Same columns as the society view plus OpeningDate, so both tables can feed the same
            ' grid layout.
            rsTable1.Columns.Add(New DataColumn("Name", GetType(String)))
            rsTable1.Columns.Add(New DataColumn("Acno", GetType(String)))
            rsTable1.Columns.Add(New DataColumn("AcType", GetType(String)))
            rsTable1.Columns.Add(New DataColumn("Descr", GetType(String)))
            rsTable1.Columns.Add(New DataColumn("NoOfMember", GetType(Integer)))
            rsTable1.Columns.Add(New DataColumn("Limit", GetType(Double)))
            rsTable1.Columns.Add(New DataColumn("LimitDate", GetType(Date)))
            rsTable1.Columns.Add(New DataColumn("DrawingPower", GetType(Double)))
            rsTable1.Columns.Add(New DataColumn("DPEffectiveDate", GetType(Date)))
            rsTable1.Columns.Add(New DataColumn("Principle", GetType(Double)))
            rsTable1.Columns.Add(New DataColumn("Balance", GetType(Double)))
            rsTable1.Columns.Add(New DataColumn("DueAmount", GetType(Double)))
            rsTable1.Columns.Add(New DataColumn("OpeningDate", GetType(Date)))

            Dim drRow2 As DataRow
            Dim drRow As DataRow
            Dim TotLimit As Double
            Dim TotDP As Double
            Dim TotPrinciple As Double
            Dim TotClrBal As Double
            Dim TotDue As Double
            Dim GrdTotLimit As Double
            Dim GrdTotDP As Double
            Dim GrdTotPrinciple As Double
            Dim GrdTotClrBal As Double
            Dim GrdTotDue As Double

            ' The two branches differ only in NVL versus isnull; both use an ANSI left outer join
            ' to LoanDetails.
            If DBType = DataBaseTypeEnum.Oracle Then
                stSQL = "select b.alphacode as Type" & _
                            ",a.Name" & _
                            ",a.acno" & _
                            ",p.descr" & _
                            ",b.accountname" & _
                            ",clearbalance" & _
                            ",NVL(ld.Principle,0) as Principle" & _
                            ",NVL(ld.DuePrinciple,0) as DuePrinciple" & _
                            ",NVL(ld.DueInterest,0) as DueInterest" & _
                            ",NVL(ld.DueCharges,0) as DueCharges" & _
                            ",NVL(ld.duepenal,0) as DuePenal" & _
                            ",a.openingdate " & _
                            " from accountmaster am,accounttype b,Purpose p," & _
                            "accounts a left outer join LoanDetails LD " & _
                            " on a.acno = ld.acno , accountcodes ac" & _
                            " where am.acno = a.acno and am.acno = ac.acno" & _
                            " and a.actype =b.code and p.code=ac.purpose" & _
                            " and b.socormemtype in(2,4) " & _
                            " and a.status <> 9  "
            Else
                stSQL = "select b.alphacode as Type" & _
                        ",a.Name" & _
                        ",a.acno" & _
                        ",p.descr" & _
                        ",b.accountname" & _
                        ",clearbalance" & _
                        ",isnull(ld.Principle,0) as Principle" & _
                        ",isnull(ld.DuePrinciple,0) as DuePrinciple" & _
                        ",isnull(ld.DueInterest,0) as DueInterest" & _
                        ",isnull(ld.DueCharges,0) as DueCharges" & _
                        ",isnull(ld.duepenal,0) as DuePenal" & _
                        ",a.openingdate " & _
                        " from accountmaster am,accounttype b,Purpose p," & _
                        " accounts a left outer join LoanDetails LD" & _
                        " on a.acno = ld.acno , accountcodes ac" & _
                        " where am.acno = a.acno and am.acno = ac.acno" & _
                        " and a.actype =b.code and p.code=ac.purpose" & _
                        " and b.socormemtype in(2,4)" & _
                        " and a.status <> 9 "
            End If
            ' With 0, the default, or a negative value, members of every society are returned. For
            ' example, 1234 adds "and SocietyAcno =1234".
            If mSocietyAcNo > 0 Then
                stSQL = stSQL & " and  SocietyAcno =" & mSocietyAcNo
            End If
            ' The language filter and ORDER BY are appended after the optional society filter so
            ' that ORDER BY stays at the end of the statement.
            stSQL = stSQL & " and UPPER(p.langid) ='" & strLangID.ToUpper.Trim & "'" & _
                            " order by a.acno "
            rsTable.Clear()
            rsTable = OpenDataTable(stSQL, "", True)
            AddToLog("GetSocietyMemberView", stSQL)

            For Each drRow In rsTable.Rows
                drRow2 = rsTable1.NewRow
                drRow2("Name") = drRow("Name")
                drRow2("Acno") = drRow("Acno")
                drRow2("AcType") = drRow("Type")
                drRow2("Descr") = drRow("Descr")
                drRow2("OpeningDate") = drRow("OpeningDate")

                ' Counts accounts whose society account is this member account, whatever their
                ' status.
                stSQL = "select count(*) as NoofMem from accounts where societyacno =" & drRow("Acno")
                rsTable3.Clear()
                rsTable3 = OpenDataTable(stSQL, "", True)
                If rsTable3.Rows.Count > 0 Then
                    drRow2("NoOfMember") = rsTable3.Rows(0)("NoofMem")
                End If
                ' Only the member's first limit (limitnumber 1) is read, and only the first
                ' returned row is used.
                stSQL = "select Amount,effectivedate,drawingpower,dpeffectivedate,RenewalDate from limitaccount where acno=" & drRow("Acno") & " and limitnumber=1"
                rsTable2.Clear()
                rsTable2 = OpenDataTable(stSQL, "", True)
                AddToLog("GetSocietyMemberView-", stSQL)
                If rsTable2.Rows.Count > 0 Then
                    drRow2("Limit") = rsTable2.Rows(0)("Amount")
                    TotLimit += rsTable2.Rows(0)("Amount")
                    GrdTotLimit += rsTable2.Rows(0)("Amount")
                    ' LimitDate is filled with the renewal date, not the effective date, and only
                    ' when LimitDateReq is True; otherwise it stays null.
                    If LimitDateReq Then
                        drRow2("LimitDate") = rsTable2.Rows(0)("RenewalDate")
                    End If
                    drRow2("DrawingPower") = rsTable2.Rows(0)("DrawingPower")
                    TotDP += rsTable2.Rows(0)("DrawingPower")
                    GrdTotDP += rsTable2.Rows(0)("DrawingPower")
                End If

                ' Principal, balance and due parts come from the main query, so they are filled
                ' for every member, even one without a limit row.
                drRow2("Principle") = drRow("Principle")
                TotPrinciple += drRow("Principle")
                GrdTotPrinciple += drRow("Principle")

                drRow2("Balance") = drRow("ClearBalance")
                TotClrBal += drRow("ClearBalance")
                GrdTotClrBal += drRow("ClearBalance")

                ' Example: due principal 500, interest 80, charges 0 and penal 20 give a DueAmount
                ' of 600, which is added to the running total.
                drRow2("DueAmount") = drRow("DuePrinciple") + drRow("DueInterest") + drRow("DueCharges") + drRow("DuePenal")
                TotDue += drRow2("DueAmount")
                GrdTotDue += drRow2("DueAmount")

                rsTable1.Rows.Add(drRow2)
            Next

            ' The total row is added only when the query returned members; an empty result gives a
            ' table with columns and no rows.
            If rsTable.Rows.Count > 0 Then
                drRow2 = rsTable1.NewRow
                drRow2("Name") = "Total : "
                drRow2("Limit") = TotLimit
                drRow2("DrawingPower") = TotDP
                drRow2("Principle") = TotPrinciple
                drRow2("Balance") = TotClrBal
                drRow2("DueAmount") = TotDue
                rsTable1.Rows.Add(drRow2)
            End If

            Return rsTable1

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPARegister", g_modName, True)
        Finally
            ' rsTable1 is left intact because it is the returned table.
            stSQL = ""
            rsTable3 = Nothing
            rsTable2 = Nothing
            rsTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns distinct customer name and number pairs that own at least one account flagged
    ''' societymember = 1, not status 9, whose account type has SocOrMemType above 0. The pairs are
    ''' ordered by name in a table named "SocietyList". If an exception occurs, it is caught and the
    ''' function returns Nothing.
    ''' </summary>
    Public Function GetSocietyList() As DataTable
        Dim rsTable As DataTable
        Dim strTable As String = ""

        Try
            Dim strSQL As String
            Dim stTableName As String
            stTableName = "SocietyList"
            strSQL = "select distinct  c.name, m.customernumber from accounts m, accounttype t ,customer c " & _
                " Where m.AcType = t.Code And m.societymember = 1  and c.code=m.customernumber" & _
                " and m.status <> 9 " & _
                " And t.SocOrMemType > 0 order by c.name "
            rsTable = OpenDataTable(strSQL, stTableName, True)

            Return rsTable

        Catch ex As Exception

        End Try
    End Function

End Class
