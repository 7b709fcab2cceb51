' Builds a one-customer profile report as a Crystal Reports document. Each section (account, stop
' payment, guarantee, deposit, clearing, credit line, limit, bill, locker, NPA, instruction and
' voucher figures) is rendered as preformatted text lines, with setStrVal padding the numbers so
' they sit under the column headings. GETCustomerProfile seeds a DataTable from the customer row,
' then for each section passes a heading and its value lines to StringToRs in print order. Most
' sections run one aggregate statement, picked by DBType, with one form for Oracle and another for
' other databases. The finished table becomes the data source of the report obtained from
' clsCallReport.GetReport, and the page header and footer text objects are then filled in.
Option Strict Off
Imports System.Math
Imports System.Web.HttpContext
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports VB = Microsoft.VisualBasic
Imports LanvovexCKBarcode128
Imports CBSEnum = Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport3
    Inherits clsCommon

    ''' <summary>
    ''' Returns the filled report, or Nothing. blndata is set True on success and False only when dt
    ''' ends up with no rows; the other early Nothing returns leave blndata as the caller passed it.
    ''' StDate and Enddate bound the period figures, WorkingDate drives the standing-instruction and
    ''' RD checks and the title, and userid and terminalid go into the page header.
    ''' </summary>
    Function GETCustomerProfile(ByRef blndata As Boolean, ByVal WorkingDate As Date, ByVal StDate As Date, ByVal Enddate As Date, ByVal mCustNo As Long, mbranchcode As Integer, userid As String, terminalid As Integer) As ReportDocument
        ' Passed to every AddToLog call and to LANVOVEXError, so logged statements and wrapped
        ' errors can be traced to this method.
        Const Proc = "GETCustomerProfile"
        Dim dt As New DataTable
        Dim dt1 As New DataTable
        Dim db As New clsSqlServer
        Dim clsRep As New clsCallReport
        Dim dr As DataRow
        Dim blnOK As Boolean
        ' These counters and totals are shared by several sections; each section resets the ones
        ' it uses to zero before summing, so reordering sections does not carry figures across.
        Dim i, A_Totdays, Num_Used, Num_New As Integer
        Dim Num_Total, Num_AddUp, Num_CloseDay As Integer
        Dim tmpd, A_Total, a_Amount, b_total, a_cnt2, a_ToDays, On_Total, Num_Open As Decimal
        Dim strsql, Str3 As String

        Try
            ' The report definition must load before any query runs; if it does not, the method
            ' returns Nothing without touching blndata.
            If clsRep.GetReport(13536, 1, True) = False Then
                Return Nothing
            End If
            ' dt is first filled from this query, so its columns (code, scode, descr, descr1) are
            ' the columns of the table later bound to the report. Every later StringToRs call
            ' passes this same dt with one line of text.
            strsql = "select code ,code as scode ,customerremarks as descr, customerremarks as descr1 from customer where code =" & mCustNo
            AddToLog(Proc, strsql)
            dt = OpenDataTable(strsql, "", True)
            blnOK = StringToRs(dt, "")
            ' The character positions in this heading line are matched by the setStrVal widths
            ' used for the values beneath it, so changing a heading's spacing needs the widths
            ' changed as well.
            blnOK = StringToRs(dt, "    Accounts Status     Opening         New Opened      A/c's Closed    Total A/c    Opening Bal        Closing Bal ")
            ' A False result from any of the section helpers (PrintAcSummaryList, StopPaySumm,
            ' LimitSumm, BillSumm) abandons the whole report and returns Nothing.
            If PrintAcSummaryList(dt, StDate, 0, mCustNo) = False Then
                Return Nothing
            End If

            blnOK = StringToRs(dt, "    Stop payment Status                 Opening             New Issued      Rev./Canc.     Total ")
            blnOK = StringToRs(dt, "-------------------------------------------------------------------------------------------------")

            If StopPaySumm(dt, StDate, Enddate, 0, mCustNo) = False Then
                Return Nothing
            End If
            blnOK = StringToRs(dt, "    Inoperative A/c's Status        Opening ")

            ' basetype 3 is printed under the Current label and basetype 2 under the Saving label.
            ' count(*) always yields one row, so a customer with no such accounts gets a 0.
            strsql = "select count(*) as cnt from accounts where basetype =3 and status =" & CBSEnum.AccountStatusEnum.InOperativeAccount & " and customernumber = " & mCustNo
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
                Str3 = Space(10) & "Current Ac " & setStrVal(dt1.Rows(0)("cnt"), 20, 0)
            End If
            blnOK = StringToRs(dt, Str3)
            strsql = "select count(*) as cnt from accounts where basetype =2 and status =" & CBSEnum.AccountStatusEnum.InOperativeAccount & " and customernumber = " & mCustNo
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
                Str3 = Space(10) & "Saving Ac  " & setStrVal(dt1.Rows(0)("cnt"), 20, 0)
            End If
            blnOK = StringToRs(dt, Str3)
            ' The dormant counts use the PartDormant status. Unlike the inoperative lines above,
            ' each line is added only inside its If block.
            blnOK = StringToRs(dt, "    Dorment A/c's  Status       ")
            strsql = "select count(*) as cnt from accounts where basetype =2 and status =" & CBSEnum.AccountStatusEnum.PartDormant & " and customernumber = " & mCustNo
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
                blnOK = StringToRs(dt, Space(10) & "Saving Ac  " & setStrVal(dt1.Rows(0)("cnt"), 20, 0))
            End If
            strsql = "select count(*) as cnt from accounts where basetype =3 and status =" & CBSEnum.AccountStatusEnum.PartDormant & " and customernumber = " & mCustNo
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
                blnOK = StringToRs(dt, Space(10) & "Current Ac " & setStrVal(dt1.Rows(0)("cnt"), 20, 0))
            End If
            blnOK = StringToRs(dt, "        ______________________________________________________________________________")
            blnOK = StringToRs(dt, "    Bank Guarantee Status       Opening        New Issued           Ren.Due              Total")
            blnOK = StringToRs(dt, "----------------------------------------------------------------------------------------------")
            ' Oracle form: one pass over the customer's non-closed guarantees (status other than
            ' 9), with CASE counting into three buckets. Example: with StDate 1st and Enddate
            ' 31st, a guarantee issued on the 1st falls in New, not in the opening tot, because
            ' between is inclusive while opening uses strictly earlier dates. One expiring on the
            ' 31st counts in Clos.
            If DBType = CBSEnum.DataBaseTypeEnum.Oracle Then
                strsql = " select sum(Case When nvl(status,0) <> 9  And issuedate < '" & GetDateStringForSQL(StDate, False) & "' then 1 else 0 end )  as tot,  " & _
                    "Sum(Case When nvl(status,0) <> 9 and issuedate between '" & GetDateStringForSQL(StDate, False) & "' And '" & GetDateStringForSQL(Enddate, False) & "' then 1 else 0 end) As New,  " & _
                    "sum(Case When nvl(status,0) <> 9 and expirydate between '" & GetDateStringForSQL(StDate, False) & "' And '" & GetDateStringForSQL(Enddate, False) & "' then 1 else 0 end ) As Clos " & _
                    " from GuaranteeIssue where acno in(select acno from accounts where customernumber = " & mCustNo & ")"

            Else
                ' Non-Oracle form: the outer count(*) is the opening figure and the two scalar
                ' subqueries supply new and clos. Because the outer select is an aggregate without
                ' group by, exactly one row comes back.
                strsql = "select count(*) as tot," & _
                "new =(select count(*) from  GuaranteeIssue  where IsNull(status,0) <> 9 and issuedate between '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "' and  acno in(select acno from accounts where customernumber = " & mCustNo & ")), " & _
                " clos=(select count(*) from  GuaranteeIssue where IsNull(status,0) <> 9 and  expirydate between '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & "))  " & _
                "from GuaranteeIssue where IsNull(status,0) <> 9 and issuedate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & ")"
            End If
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            Num_Total = 0
            Num_AddUp = 0
            Num_CloseDay = 0
            If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
                ' Both statement forms return a single row, so the loop simply reads it. Val(x &
                ' "") turns a DBNull into an empty string and then 0.
                For A_Totdays = 0 To dt1.Rows.Count - 1
                    Num_Total = Num_Total + Val(dt1.Rows(A_Totdays)("tot") & "")
                    Num_AddUp = Num_AddUp + Val(dt1.Rows(A_Totdays)("New") & "")
                    Num_CloseDay = Num_CloseDay + Val(dt1.Rows(A_Totdays)("clos") & "")
                Next
                ' The last column is opening plus new minus expiring. For example, 4 opening, 2
                ' new and 1 expiring prints 5. The widths 14, 14, 22 and 18 place the values under
                ' the heading above.
                blnOK = StringToRs(dt, "        No.'s           " & setStrVal(Num_Total, 14, 0) & setStrVal(Num_AddUp, 14, 0) & setStrVal(Num_CloseDay, 22, 0) & setStrVal(Num_Total + Num_AddUp - Num_CloseDay, 18, 0))
            End If
            If DBType = CBSEnum.DataBaseTypeEnum.Oracle Then
                ' Oracle form: three single-row selects each carry one real measure and zeros in
                ' the other two columns, and the outer Sum folds them into one row. Union's
                ' duplicate removal could merge two branches only if all three values matched,
                ' which with the zero placeholders means all-zero rows, so the totals are
                ' unaffected.
                strsql = " Select Sum(tot) as tot,sum(new) as new,sum(Clos) as Clos From (select sum(amount) as tot, " & _
                    "0 as new,0 as clos  from GuaranteeIssue where nvl(status,0) <> 9 and issuedate < '" & GetDateStringForSQL(StDate, False) & "' and  " & _
                    "acno in(select acno from accounts where customernumber = " & mCustNo & ") Union  " & _
                    "select 0 as tot, sum(amount) as new,0 as clos  from  GuaranteeIssue where nvl(status,0) <> 9  " & _
                    "and issuedate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' and " & _
                    "acno in(select acno from accounts where customernumber = " & mCustNo & ") Union  " & _
                    "select 0 as tot, 0 as new,sum(amount) as clos from  GuaranteeIssue where nvl(status,0) <> 9  and expirydate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' and " & _
                    "acno in(select acno from accounts where customernumber = " & mCustNo & "))"

            Else
                ' sum(amount) yields NULL when no guarantee matches, which the DBNull checks in
                ' the following loop treat as 0.
                strsql = "select sum(amount) as tot," & _
                    "new =(select sum(amount) from  GuaranteeIssue  where IsNull(status,0) <> 9 and issuedate between '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & ")), " & _
                    " clos=(select sum(amount) from  GuaranteeIssue where IsNull(status,0) <> 9 and  expirydate between '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & "))  " & _
                    "from GuaranteeIssue where IsNull(status,0) <> 9 and issuedate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & ")"
            End If
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            A_Total = 0.0
            a_Amount = 0.0
            b_total = 0.0
            If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
                With dt1
                    If .Rows.Count > 0 Then
                        For Each dr In dt1.Rows
                            A_Total = A_Total + IIf(IsDBNull(dr("tot")), 0, dr("tot"))
                            a_Amount = a_Amount + IIf(IsDBNull(dr("New")), 0, dr("New"))
                            b_total = b_total + IIf(IsDBNull(dr("clos")), 0, dr("clos"))
                        Next
                    End If
                End With
            End If
            ' Same arithmetic as the count line, printed to two decimals. For example, 10000
            ' opening, 5000 new and 2000 expiring prints 13000.00 in the last column.
            blnOK = StringToRs(dt, "        Amount          " & setStrVal(A_Total, 14, 2) & setStrVal(a_Amount, 14, 2) & setStrVal(b_total, 22, 2) & setStrVal(A_Total + a_Amount - b_total, 18, 2))
            blnOK = StringToRs(dt, "        ______________________________________________________________________________________")
            blnOK = StringToRs(dt, "    Deposit Matured          Opening     New OverDue    Rev.from OD       Total Overdue")
            If DBType = CBSEnum.DataBaseTypeEnum.Oracle Then
                ' Matured-deposit buckets: tot counts open deposits (status other than 9) whose
                ' maturity date is before StDate, new counts those maturing within the period, and
                ' clos counts deposits closed (status 9) after their maturity date with the
                ' closing date inside the period. These match the Opening, New OverDue and
                ' Rev.from OD headings.
                strsql = " Select Sum(tot) as tot,sum(new) as new,sum(Clos) as Clos From ( " & _
                    "select count(*) as tot, 0 as new, 0 as clos from depositmaster " & _
                    "where nvl(status,0) <> 9 and maturitydate < '" & GetDateStringForSQL(StDate, False) & "' " & _
                    "and acno in(select acno from accounts where customernumber = " & mCustNo & " )  Union  " & _
                    "select 0 as tot, count(*) as new, 0 as clos from depositmaster where nvl(status,0) <> 9 and maturitydate between  '" & GetDateStringForSQL(StDate, False) & "' " & _
                    "and '" & GetDateStringForSQL(Enddate, False) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & ") " & _
                    "Union  " & _
                    "select 0 as tot, 0 as new, count(*) as clos from depositmaster " & _
                    "where  status = 9 and maturitydate < closingdate " & _
                    "and closingdate between  '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' " & _
                    "and acno in(select acno from accounts where customernumber = " & mCustNo & ")) "

            Else
                ' Non-Oracle form of the same three buckets. The outer count(*) is the opening
                ' figure and always returns a single row.
                strsql = "select count(*) as tot, " & _
                "new =(select count(*) from depositmaster  where IsNull(status,0) <> 9 and maturitydate between  '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & ")), " & _
                "clos=(select count(*) from depositmaster where  status = 9 and maturitydate < closingdate and closingdate between  '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & "))  " & _
                "from depositmaster where IsNull(status,0) <> 9 and maturitydate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & ")"
            End If
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            Num_Total = 0
            Num_AddUp = 0
            Num_CloseDay = 0
            If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
                With dt1
                    If .Rows.Count > 0 Then
                        For Each dr In dt1.Rows
                            Num_Total = Num_Total + Val(dr("tot") & "")
                            Num_AddUp = Num_AddUp + Val(dr("New") & "")
                            Num_CloseDay = Num_CloseDay + Val(dr("clos") & "")
                        Next
                    End If
                End With
                ' The overdue total is opening plus newly matured minus those closed after
                ' maturity. For example, 3 + 2 - 1 prints 4.
                On_Total = IIf(IsDBNull(Num_Total), 0, Num_Total) + IIf(IsDBNull(Num_AddUp), 0, Num_AddUp) - IIf(IsDBNull(Num_CloseDay), 0, Num_CloseDay)
                ' These widths (15, 16, 16, 16) differ from the guarantee lines because they are
                ' aligned to the deposit heading.
                blnOK = StringToRs(dt, "        No.of A/c's   " & setStrVal(Num_Total, 15, 0) & setStrVal(Num_AddUp, 16, 0) & setStrVal(Num_CloseDay, 16, 0) & setStrVal(On_Total, 16, 0))
            End If
            If DBType = CBSEnum.DataBaseTypeEnum.Oracle Then
                ' Same filters as the count query, summing maturityamount instead of counting
                ' rows.
                strsql = " Select Sum(tot) as tot,sum(new) as new,sum(Clos) as Clos From ( " & _
                    "select sum(maturityamount) as tot, 0 as new, 0 as clos from depositmaster " & _
                    "where nvl(status,0) <> 9 and maturitydate < '" & GetDateStringForSQL(StDate, False) & "' " & _
                    "and acno in(select acno from accounts where customernumber = " & mCustNo & ") Union  " & _
                    "select 0 as tot, sum(maturityamount) as new, 0 as clos from depositmaster where nvl(status,0) <> 9 and maturitydate between  '" & GetDateStringForSQL(StDate, False) & "' " & _
                    "and '" & GetDateStringForSQL(Enddate, False) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & ") " & _
                    "Union  " & _
                    "select 0 as tot, 0 as new, sum(maturityamount) as clos from depositmaster " & _
                    "where  status = 9 and maturitydate < closingdate " & _
                    "and closingdate between  '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' " & _
                    "and acno in(select acno from accounts where customernumber = " & mCustNo & ")) "

            Else
                strsql = "select sum(maturityamount) as tot, " & _
                "new =(select sum(maturityamount) from depositmaster  where IsNull(status,0) <> 9 and maturitydate between  '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & ")), " & _
                " clos=(select sum(maturityamount) from depositmaster where  status = 9 and maturitydate < closingdate and  closingdate between  '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & "))  " & _
                "from depositmaster where IsNull(status,0) <> 9 and maturitydate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & ")"
            End If
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            A_Total = 0.0
            a_Amount = 0.0
            b_total = 0.0
            If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
                With dt1
                    If .Rows.Count > 0 Then
                        For Each dr In dt1.Rows
                            A_Total = A_Total + IIf(IsDBNull(dr("tot")), 0, dr("tot"))
                            a_Amount = a_Amount + IIf(IsDBNull(dr("New")), 0, dr("New"))
                            b_total = b_total + IIf(IsDBNull(dr("clos")), 0, dr("clos"))
                        Next

                        ' Computed inside the row check, so the Amount line is printed only when
                        ' the query returned a row.
                        On_Total = IIf(IsDBNull(A_Total), 0, A_Total) + IIf(IsDBNull(a_Amount), 0, a_Amount) - IIf(IsDBNull(b_total), 0, b_total)
                        blnOK = StringToRs(dt, "        Amount        " & setStrVal(A_Total, 15, 2) & setStrVal(a_Amount, 16, 2) & setStrVal(b_total, 16, 2) & setStrVal(On_Total, 16, 2))
                    End If
                End With
            End If
            blnOK = StringToRs(dt, "    O/W Clearing Send       No. of Cheqs.   Amount      ")
            ' Outward clearing: authorised rows with crdr 2 dated within the period, grouped by
            ' clgtype. One line is printed per clearing type, and none at all when the customer
            ' has no such rows.
            strsql = " select  clgtype,count(*) as cnt,sum(amount) as amt from ClearingTransactions  where crdr = 2 and authorised = 1 and trndate between  '" & _
                GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & ") group by clgtype "
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
                For Each dr In dt1.Rows
                    blnOK = StringToRs(dt, "        Clg Type - " & setStrVal(dr("clgtype"), 3, 0) & setStrVal(dr("cnt"), 15, 0) & setStrVal(dr("Amt"), 15, 2))
                Next
            End If
            blnOK = StringToRs(dt, "        _____________________________________________________________________________________")
            blnOK = StringToRs(dt, "    I/W Clearing Received")
            ' Inward clearing looks only at StDate, not the full period. Row '1' comes from
            ' dailytransactions with crdr 5, and row '6' from InwardReturn. Each branch is an
            ' aggregate joined by Union All, so both lines always print, even when their counts
            ' are 0.
            strsql = " select '1' as clgtype,count(*) as cnt,sum(amount) as amt from dailytransactions where trndate ='" & GetDateStringForSQL(StDate, False) & "' and authorised = 1 and crdr =5" & _
                  " and acno in(select acno from accounts where customernumber = " & mCustNo & ")  Union All " & _
                  " select '6' as clgtype ,count(*) as cnt,sum(amount) as amt from InwardReturn where trndate ='" & GetDateStringForSQL(StDate, False) & "' and authorised = 1 and acno in(select acno from accounts where customernumber = " & mCustNo & ") "
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
                For Each dr In dt1.Rows
                    blnOK = StringToRs(dt, "        Clg Type - " & setStrVal(dr("clgtype"), 3, 0) & setStrVal(dr("cnt"), 15, 0) & setStrVal(dr("Amt"), 15, 2))
                Next
            End If
            blnOK = StringToRs(dt, "        _____________________________________________________________________________________")
            blnOK = StringToRs(dt, "    Customer Cr. Line Status       Opening       Sanctioned      Exhausted       Total")
            If DBType = CBSEnum.DataBaseTypeEnum.Oracle Then
                ' Credit-line counts: Amt carries the count of live lines (status other than 9)
                ' started before StDate, used counts lines with usedamount above zero started
                ' before StDate, with no status filter, and new counts lines starting exactly on
                ' StDate.
                strsql = " Select Sum(Amt) amt, Sum(Used) Used,Sum(New) New From ( " & _
                    "select count(*) as amt,0 as used,0 as new from CustomerCreditLine where nvl(status,0) <> 9 and startdate < '" & GetDateStringForSQL(StDate, False) & "' and custno = " & mCustNo & _
                    " Union  " & _
                "select 0 as amt,count(*) as used,0 as new from CustomerCreditLine  where usedamount > 0 and startdate < '" & GetDateStringForSQL(StDate, False) & "' and custno = " & mCustNo & _
                " union  " & _
                "select 0 as amt,0 as used,count(*) as new from CustomerCreditLine where startdate = '" & GetDateStringForSQL(StDate, False) & "' and custno = " & mCustNo & ") "


            Else
                ' Non-Oracle form: the outer count(*) is the opening figure and the two subqueries
                ' add used and new, giving one row.
                strsql = "select count(*) as amt, " & _
                    "used= (select count(*) from CustomerCreditLine  where usedamount > 0 and startdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and custno = " & mCustNo & "), " & _
                    " new =(select count(*) from CustomerCreditLine where startdate = '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and custno = " & mCustNo & ")  " & _
                    "from CustomerCreditLine where IsNull(status,0) <> 9 and startdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and custno = " & mCustNo

            End If
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            i = 0
            Num_Used = 0
            Num_New = 0
            If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
                With dt1
                    If .Rows.Count > 0 Then
                        For Each dr In dt1.Rows
                            ' i serves here as the count accumulator, because the Amt column holds
                            ' a count in this query.
                            i = i + Val(dr("Amt") & "")
                            Num_Used = Num_Used + Val(dr("used") & "")
                            Num_New = Num_New + Val(dr("New") & "")
                        Next
                    End If
                End With
                blnOK = StringToRs(dt, "        No. of Customer    " & setStrVal(i, 14, 0) & setStrVal(Num_Used, 18, 0) & setStrVal(Num_New, 14, 0))
            End If
            If DBType = CBSEnum.DataBaseTypeEnum.Oracle Then
                ' Same three conditions as the count query, now summing amount for the opening and
                ' new columns and usedamount for the used column.
                strsql = " Select Sum(Amt) Amt, Sum(Used) Used, Sum(New) New From ( " & _
                    "select sum(amount)as amt,0 as used,0 as new from CustomerCreditLine " & _
                    "where nvl(status,0) <> 9 and startdate < '" & GetDateStringForSQL(StDate, False) & "' and custno = " & mCustNo & " union " & _
                    " select 0 as amt,sum(usedamount) as used, 0 as new from CustomerCreditLine  where usedamount > 0 and startdate < '" & GetDateStringForSQL(StDate, False) & "' and custno = " & mCustNo & " union  " & _
               "select 0 as amt, 0 as used,sum(amount) as new from CustomerCreditLine where startdate = '" & GetDateStringForSQL(StDate, False) & "' and custno = " & mCustNo & ") "
            Else
                strsql = "select sum(amount) as amt, " & _
                    "used= (select sum(usedamount) from CustomerCreditLine  where usedamount > 0 and startdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and custno = " & mCustNo & "), " & _
                    " new =(select sum(amount) from CustomerCreditLine where startdate = '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and custno = " & mCustNo & ")  " & _
                    "from CustomerCreditLine where IsNull(status,0) <> 9 and startdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and custno = " & mCustNo
            End If
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            a_cnt2 = 0
            tmpd = 0
            a_ToDays = 0
            If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
                With dt1
                    If .Rows.Count > 0 Then
                        For Each dr In dt1.Rows
                            a_cnt2 = a_cnt2 + IIf(IsDBNull(dr("Amt")), 0, dr("Amt"))
                            a_ToDays = a_ToDays + IIf(IsDBNull(dr("used")), 0, dr("used"))
                            tmpd = tmpd + IIf(IsDBNull(dr("New")), 0, dr("New"))
                        Next
                    End If
                End With
            End If
            ' The Amount line takes Amt, used and New from row 0 of a second run of the same
            ' statement, handing the column values to setStrVal as read.
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
                blnOK = StringToRs(dt, "        Amount             " & setStrVal(dt1.Rows(0)("Amt"), 14, 2) & setStrVal(dt1.Rows(0)("used"), 18, 2) & setStrVal(dt1.Rows(0)("New"), 14, 2))
            End If
            blnOK = StringToRs(dt, "        ___________________________________________________________________________________________")
            dt.NewRow()
            '5. Limit Status
            blnOK = StringToRs(dt, "    Limit Status")
            ' The rows beneath this heading come from LimitSumm, which is given the full period
            ' and the customer number.
            blnOK = StringToRs(dt, "      A./c's                    Opening     New Issued       Cancelled     Expired     Total")
            If LimitSumm(dt, StDate, Enddate, 0, mCustNo) = False Then
                Return Nothing
            End If
            blnOK = StringToRs(dt, "~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~")
            dt.NewRow()
            '6. Outward Bills Status
            blnOK = StringToRs(dt, "    Outward Bills Status            Todays Added                      Upto Date")
            ' The rows beneath this heading come from BillSumm, which is given the full period and
            ' the customer number.
            blnOK = StringToRs(dt, "                             Realised         Amount      No. Of Bills     Realised          Amount")
            If BillSumm(dt, StDate, Enddate, 0, mCustNo) = False Then
                Return Nothing
            End If
            dt.NewRow()
            '8.  Locker Status:     Appl.Pending      Alloted     Surrender     Rent Due      Today Oprted    Total
            blnOK = StringToRs(dt, "    Locker Status:     Appl.Pending      Alloted     Surrender     Rent Due      Today Oprted    Total")
            ' The Appl.Pending column is always printed as 0, padded to width 20. The other locker
            ' columns are appended to Str3 one at a time below.
            Str3 = (setStrVal(0, 20, 0))
            ' Lockers with status 1 and an allotment date equal to StDate. The text returned by
            ' GetIsNullForSQL is placed directly before (status,0), forming the function call in
            ' the SQL.
            strsql = " select count(*) as alloted from locker where alloteddate='" & GetDateStringForSQL(StDate, False) & "' and " & GetIsNullForSQL() & "(status,0)=1 and acno in(select acno from accounts where customernumber = " & mCustNo & ") "
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) And dt1.Rows.Count > 0 Then
                Str3 = Str3 & setStrVal(dt1.Rows(0)("alloted"), 20, 0)
            End If
            ' Surrender count: lockers with status 9 whose allotment date is StDate.
            strsql = "select count(*) as surnder from locker where alloteddate='" & GetDateStringForSQL(StDate, False) & "' and " & GetIsNullForSQL() & "(status,0)=9  and acno in(select acno from accounts where customernumber = " & mCustNo & ") "
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) And dt1.Rows.Count > 0 Then
                Str3 = Str3 & setStrVal(dt1.Rows(0)("surnder"), 15, 0)
            End If
            ' Rent due: locker accounts not closed (status other than 9) whose due date is on or
            ' before StDate.
            strsql = " select count(*) as rentdue from lockeraccount where duedate<='" & GetDateStringForSQL(StDate, False) & "' and " & GetIsNullForSQL() & "(status,0)<>9  and acno in(select acno from accounts where customernumber = " & mCustNo & ") "
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) And dt1.Rows.Count > 0 Then
                Str3 = Str3 & setStrVal(dt1.Rows(0)("rentdue"), 13, 0)
            End If
            ' Operated today: active locker accounts (status 1) whose last operation date equals
            ' StDate.
            strsql = "select count(*) as todayoperate from lockeraccount where lastoperationdate='" & GetDateStringForSQL(StDate, False) & "' and " & GetIsNullForSQL() & "(status,0)=1 and acno in(select acno from accounts where customernumber = " & mCustNo & ")"
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) And dt1.Rows.Count > 0 Then
                Str3 = Str3 & setStrVal(dt1.Rows(0)("todayoperate"), 16, 0)
            End If
            ' The widths 20, 20, 15, 13 and 16 appended above line the values up under the locker
            ' heading.
            blnOK = StringToRs(dt, "No.'s  " & Str3)
            blnOK = StringToRs(dt, "__________________________________________________________________________________________________")
            blnOK = StringToRs(dt, "___________________________________________________________________________________________")
            ' 10 Duplicate Receipt Status
            blnOK = StringToRs(dt, "    Duplicate Receipt Status            Issued            Paid      Upto Date")
            ' Deposits with fdrprinted above 1 are the ones counted here. pcnt counts closed ones
            ' (status 9), totcnt counts all deposited before StDate, and cnt counts those still
            ' open deposited before StDate. In this Oracle form, the grouped join returns no row
            ' when the customer has no closed deposit of this kind, so the No. of Deposits line is
            ' then omitted.
            If DBType = CBSEnum.DataBaseTypeEnum.Oracle Then
                strsql = " select count(*) as pcnt, b.totcnt,c.cnt " & _
                    " from depositmaster a, (select count(*) as totcnt " & _
                    "from depositmaster  where fdrprinted >1 and depositdate < '" & GetDateStringForSQL(StDate, False) & "' " & _
                    "and acno in(select acno from accounts where customernumber = " & mCustNo & ")) b, " & _
                    " (select count(*) as cnt from depositmaster where fdrprinted >1 and nvl(status,0) <>9 and depositdate < '" & GetDateStringForSQL(StDate, False) & "' " & _
                    "and acno in(select acno from accounts where customernumber = " & mCustNo & ")) c where fdrprinted >1 " & _
                    "and status =9 and a.acno in(select acno from accounts where customernumber = " & mCustNo & ") group by b.totcnt,c.cnt "

            Else
                ' The non-Oracle form has no group by, so it always returns one row even when pcnt
                ' is 0.
                strsql = "select count(*) as pcnt, " & _
                "totcnt = (select count(*) from depositmaster  where fdrprinted >1 and depositdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & ")), " & _
                " cnt = (select count(*) from depositmaster where  fdrprinted >1 and isNull(status,0) <>9 and depositdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & "))  " & _
                "from depositmaster where fdrprinted >1 and status =9 and acno in(select acno from accounts where customernumber = " & mCustNo & ") "
            End If
            ' In this section the statement is logged after it runs, so a statement that fails to
            ' run reaches the outer Catch without a log entry.
            dt1 = OpenDataTable(strsql, "", True)
            AddToLog(Proc, strsql)
            If Not IsNothing(dt1) And dt1.Rows.Count > 0 Then
                ' The column order is Issued = cnt, Paid = pcnt, Upto Date = totcnt, which is not
                ' the order in which the query produces them.
                blnOK = StringToRs(dt, "        No. of Deposits.        " & setStrVal(dt1.Rows(0)("cnt"), 15, 0) & setStrVal(dt1.Rows(0)("pcnt"), 15, 0) & setStrVal(dt1.Rows(0)("totcnt"), 15, 0))
            End If
            If DBType = CBSEnum.DataBaseTypeEnum.Oracle Then
                ' Same three sets as the count query, summing depositamount and aliased pamt,
                ' totamt and amt for the Amount line.
                strsql = "select sum(a.depositamount) as pamt, b.totamt,c.amt " & _
                    " from depositmaster a, (select sum(depositamount) as totamt " & _
                    "from depositmaster  where fdrprinted >1 and depositdate < '" & GetDateStringForSQL(StDate, False) & "' " & _
                    "and acno in(select acno from accounts where customernumber = " & mCustNo & ")) b, " & _
                    " (select sum(depositamount) as amt from depositmaster where  fdrprinted >1 and nvl(status,0) <>9 and depositdate < '" & GetDateStringForSQL(StDate, False) & "' " & _
                    "and acno in(select acno from accounts where customernumber = " & mCustNo & ")) c " & _
                    " where a.fdrprinted >1 " & _
                    "and a.status =9 and a.acno in(select acno from accounts where customernumber = " & mCustNo & ") group by b.totamt,c.amt"
            Else

                strsql = "select sum(depositamount) as pamt, " & _
                        "totamt = (select sum(depositamount) from depositmaster  where fdrprinted >1 and depositdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & ")), " & _
                        " amt = (select sum(depositamount) from depositmaster where  fdrprinted >1 and IsNull(status,0) <>9 and depositdate < '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and acno in(select acno from accounts where customernumber = " & mCustNo & "))  " & _
                        "from depositmaster where fdrprinted >1 and status =9 and acno in(select acno from accounts where customernumber = " & mCustNo & ")"
            End If
            dt1 = OpenDataTable(strsql, "", True)
            AddToLog(Proc, strsql)
            If Not IsNothing(dt1) And dt1.Rows.Count > 0 Then
                blnOK = StringToRs(dt, "        Amount                  " & setStrVal(dt1.Rows(0)("Amt"), 15, 2) & setStrVal(dt1.Rows(0)("pamt"), 15, 2) & setStrVal(dt1.Rows(0)("totamt"), 15, 2))
            End If
            blnOK = StringToRs(dt, "        _____________________________________________________________________________________")
            blnOK = StringToRs(dt, "28. NPA  Status              No.of A/c      Interest Amt.          Provision Amt.")
            ' NPA figures in three aggregate branches: basetypes 2 and 3, basetype 4, and basetype
            ' 5. Each branch requires npacode above 1, npanature other than 2, a provision status
            ' below 8 and an account not closed. Each branch is an aggregate without group by
            ' joined by Union All, so three lines always print.
            strsql = " select 'SB / CA   ' as ind,count(distinct s.acno) as cnt,sum(baseamount) as bamt,sum(provision) as pr from " & _
                "  inpaprovisionmaster n LEFT OUTER JOIN accounts s ON n.acno=s.acno," & _
                "accountmaster am " & _
                " where  s.acno = am.acno and am.npacode > 1 and npanature <> 2 and n.status <8 and " & GetIsNullForSQL() & "(s.status,0) <> 9 and basetype in(2,3)" & _
                " and s.customernumber = " & mCustNo & _
                " Union All " & _
                " select 'CC / OD   ' as ind,count(distinct s.acno) as cnt,sum(baseamount) as bamt,sum(provision) as pr  from " & _
                "inpaprovisionmaster n LEFT OUTER JOIN accounts s ON n.acno =s.acno," & _
                "accountmaster am" & _
                " where  s.acno = am.acno and am.npacode > 1 and npanature <> 2 and n.status <8 and " & GetIsNullForSQL() & "(s.status,0) <> 9 and basetype in(4)" & _
                " and s.customernumber = " & mCustNo & _
                " Union All " & _
                " select 'LOAN   ' as ind,count(distinct s.acno) as cnt,sum(baseamount) as bamt,sum(provision) as pr  from " & _
                "inpaprovisionmaster n LEFT OUTER JOIN accounts s ON n.acno=s.acno," & _
                "accountmaster am" & _
                " where  s.acno = am.acno and am.npacode > 1 and npanature <> 2 and n.status <8 and " & GetIsNullForSQL() & "(s.status,0) <> 9 and basetype in(5)" & _
                " and s.customernumber = " & mCustNo
            dt1 = OpenDataTable(strsql, "", True)
            AddToLog(Proc, strsql)
            If Not IsNothing(dt1) And dt1.Rows.Count > 0 Then
                For Each dr In dt1.Rows
                    ' setStrLen pads the branch label to 15 characters so the count and amounts
                    ' sit under their headings.
                    blnOK = StringToRs(dt, Space(5) & setStrLen(dr("ind"), 15) & setStrVal(dr("cnt"), 18, 0) & setStrVal(dr("bamt"), 18, 2) & setStrVal(dr("pr"), 18, 2))
                Next
            End If
            blnOK = StringToRs(dt, "  Transaction Rejected        No.of A/c        Amount")
            ' Rejected transactions are those with status 1 and a RejectCode, counted across the
            ' customer's accounts with no date condition.
            strsql = " select count(auto) as NoofAc,sum(amount) as Total from dailytransactions  Where status = 1 And RejectCode Is Not Null and acno in(select acno from accounts where customernumber = " & mCustNo & ") "
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) And dt1.Rows.Count > 0 Then
                blnOK = StringToRs(dt, Space(25) & setStrVal(dt1.Rows(0)("NoOfAc"), 15, 0) & setStrVal(dt1.Rows(0)("Total"), 15, 2))
            End If

            blnOK = StringToRs(dt, "        __________________________________________________________________________________")

            ' NPA recovery: transactions with status 0, crdr below 4 and type below 26 on the
            ' customer's accounts whose npacode is above 1.
            strsql = " select count(distinct acno) as cnt,Sum(amount) as amt from dailytransactions where status = 0 and crdr < 4 and type <26  and acno in(select acno from accountmaster where npacode  > 1 ) and acno in(select acno from accounts where customernumber = " & mCustNo & ")"


            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) And dt1.Rows.Count > 0 Then
                ' The column heading is written only when the query returns a row, so it and its
                ' value line appear together.
                blnOK = StringToRs(dt, "                               No Of A/C's      Total")
                blnOK = StringToRs(dt, setStrLen("    NPA Recovery", 25) & setStrVal(dt1.Rows(0)("cnt"), 15, 0) & setStrVal(dt1.Rows(0)("Amt"), 15, 2))

            End If
            ' Standing instructions due on WorkingDate (not StDate) that were last executed before
            ' it, limited to instructions whose debit account belongs to the customer.
            strsql = " select count(*) as NoofAc,sum(amount) as Amount from standinginstruction  where  nextmaturitydate='" & GetDateStringForSQL(WorkingDate, False) & "' and lastexecutedon<'" & GetDateStringForSQL(WorkingDate, False) & "' and debitacno in(select acno from accounts where customernumber = " & mCustNo & ") "
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) And dt1.Rows.Count > 0 Then
                blnOK = StringToRs(dt, setStrLen("    SI - Unexecuted", 25) & setStrVal(dt1.Rows(0)("NoOfAc"), 15, 0) & setStrVal(dt1.Rows(0)("Amount"), 15, 2))
            End If
            blnOK = StringToRs(dt, "        ___________________________________________________________________________________")
            ' Counts savings and current accounts (basetypes 2 and 3) whose clearbalance is below
            ' the minimumamount of their account type. The type is matched on code and on currency
            ' code, compared case-insensitively.
            strsql = " select count(*) as cnt from accountmaster am,accounts s where am.acno =s.acno and s.basetype in(2,3) " & _
                " and clearbalance < (select minimumamount from accounttype where accounttype.code= s.actype And UPPER(accounttype.CurrencyCode)=UPPER(s.CurrencyCode)) and  s.customernumber =" & mCustNo
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) And dt1.Rows.Count > 0 Then
                blnOK = StringToRs(dt, "    Below Minimum Balance       Todays                       ")
                blnOK = StringToRs(dt, "        No Of A/c's         " & setStrVal(dt1.Rows(0)("cnt"), 20, 0))
            End If
            blnOK = StringToRs(dt, "        ____________________________________________________________________________________")
            blnOK = StringToRs(dt, "    Loan Insatallment Due Status    Old Due Paid    Upto Date")
            ' Loan accounts (basetype 4) with status 9 whose next instalment date is before
            ' StDate.
            strsql = " select count(*) as cnt from loandetails l ,accounts s where l.acno =s.acno and nextinstdate <'" & GetDateStringForSQL(StDate, False) & "' and status =9 and basetype =4 and s.customernumber =" & mCustNo
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) And dt1.Rows.Count > 0 Then
                blnOK = StringToRs(dt, "        No Of A/c's    " & setStrVal(dt1.Rows(0)("cnt"), 20, 0))
            End If
            blnOK = StringToRs(dt, "    RD Insatallment Due Status      No Of Accounts  Total Due Amt")
            ' RD instalments: deposits whose scheme nature is 'R', due on WorkingDate, last paid
            ' before WorkingDate, and with status below 9. TotalAmt is printed with 0 decimals.
            strsql = " select count(b.acno) as NoOfAc,sum(b.InstallmentAmount) as TotalAmt " & _
                " from AccountType a,depositmaster b,Accounts ac where UPPER(a.schemenature)='R' and b.acno=ac.acno and UPPER(a.CurrencyCode)=UPPER(ac.CurrencyCode)" & _
                " and a.code=b.scheme and b.installmentduedate ='" & GetDateStringForSQL(WorkingDate, False) & "' and installmentpaiddate < '" & GetDateStringForSQL(WorkingDate, False) & "' and b.status<9 " & _
                " and ac.customernumber = " & mCustNo
            AddToLog(Proc, strsql)
            dt1 = OpenDataTable(strsql, "", True)
            If Not IsNothing(dt1) And dt1.Rows.Count > 0 Then
                blnOK = StringToRs(dt, Space(30) & setStrVal(dt1.Rows(0)("NoOfAc"), 15, 0) & setStrVal(dt1.Rows(0)("totalAmt"), 15, 0))
            End If
            blnOK = StringToRs(dt, "        ___________________________________________________________________________________")
            blnOK = StringToRs(dt, "    Vouchers        Credit                                       Debit")
            blnOK = StringToRs(dt, "           Cash       Clearing      Transfer         Cash       Clearing     Transfer    Todays's ")

            If DBType = CBSEnum.DataBaseTypeEnum.Oracle Then
                ' One row per crdr value among authorised, active transactions with type below 26,
                ' sorted by crdr so the counts come out in ascending crdr order.
                strsql = "select crdr,count(*) cnt ,sum(amount) as amt   from dailytransactions d" & _
                   " where authorised =1 and nvl(status,0) =0 and type <26 and acno in(select acno from accounts where customernumber = " & mCustNo & ") group by crdr order by crdr "
            Else
                strsql = "select crdr,count(*) cnt ,sum(amount) as amt   from dailytransactions d" & _
                   " where authorised =1 and IsNull(status,0) =0 and type <26 and acno in(select acno from accounts where customernumber = " & mCustNo & ") group by crdr order by crdr "
            End If
            dt1 = OpenDataTable(strsql, "", True)
            AddToLog(Proc, strsql)
            ' Each count is placed in the next 14-wide column in crdr order, so values fall under
            ' the heading columns only when every crdr value is present. For example, if crdr 2
            ' has no rows, the crdr 3 count prints under the second heading.
            Str3 = Space(3)
            Num_Open = 0
            If Not IsNothing(dt1) And dt1.Rows.Count > 0 Then
                For Each dr In dt1.Rows
                    Str3 = Str3 & setStrVal(dr("cnt"), 14, 0)
                    Num_Open = Num_Open + Val(dr("cnt") & "")
                Next
            End If
            ' The count line ends with the grand total of all counts, printed in the Todays's
            ' column.
            blnOK = StringToRs(dt, Str3 & setStrVal(Num_Open, 14, 0))
            Str3 = Space(3)
            Num_Open = 0

            ' Reuses the same grouped rows to build the amount line, in the same crdr order as the
            ' counts.
            If Not IsNothing(dt1) And dt1.Rows.Count > 0 Then
                For Each dr In dt1.Rows
                    Str3 = Str3 & setStrVal(dr("Amt"), 14, 2)
                    Num_Open = Num_Open + Val(dr("Amt") & "")
                Next
            End If
            blnOK = StringToRs(dt, Str3)
            blnOK = StringToRs(dt, "        ____________________________________________________________________________________________")

            ' blndata False is the signal for an empty result, as distinct from the Nothing
            ' returned when a helper or the report load fails.
            If dt.Rows.Count <= 0 Then

                blndata = False
                Return Nothing
            End If

            With clsRep.m_Report
                ' The text lines in dt become the rows of the report's first table. The layout
                ' comes entirely from the fixed-width padding built above.
                .Database.Tables(0).SetDataSource(dt)
                ' Errors while setting these text objects are caught and ignored, so a report
                ' definition lacking any of the named objects still returns with its data.
                Try
                    ' The footer shows the time the report was generated, not WorkingDate.
                    DirectCast(clsRep.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Now.ToString("dd/MMM/yyyy hh:mm tt")
                    DirectCast(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                    DirectCast(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' The title carries the customer number and WorkingDate, formatted as
                    ' dd/MM/yyyy.
                    DirectCast(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Customer Profile for Customer No : " & mCustNo & " as on date " & WorkingDate.ToString("dd/MM/yyyy")

                Catch ex As Exception

                End Try

            End With
            blndata = True
            Return clsRep.m_Report

        Catch ex As Exception
            ' Any failure in the method is wrapped by LANVOVEXError with the procedure and module
            ' names and rethrown, so blndata is not set on this path.
            Throw LANVOVEXError(ex, Proc, g_modName, True)
        End Try
    End Function


End Class
