' Builds one of four deposit scroll reports as a Crystal Reports document, selected by a numeric
' scroll code. GetDepositScroll loads a report template through clsCallReport, builds an Oracle
' SQL string, applies branch, account-number and amount filters, runs the query, binds the rows to
' the report's first table, and fills the header and footer text objects. The ByRef blndata flag
' tells the caller whether rows were found, and the return value carries the report object. Code
' 30 differs from the others: it splits the old and new description fields of the change history
' into separate columns in a table built locally before binding.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Transactions
Imports System.Data
Imports System.Data.OracleClient
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Codes 27 and 28 share report template 39 and differ only in query and column captions, code
    ''' 30 uses template 145 and code 24 uses template 21. Returns Nothing when the template fails
    ''' to load or the query returns no rows. The branch range is used only when mBranchCode equals
    ''' HOBRANCHCODE, and the account and amount ranges are applied only when either bound is above
    ''' zero.
    ''' </summary>
    Public Function GetDepositScroll(ByRef blndata As Boolean, ByVal mintScrollRep As Short, _
                            ByVal StlngBranchCode As Int32, ByVal EnlngBranchCode As Int32, _
                            ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mdblStAcNo As Double, _
                            ByVal mdblEndAcNo As Double, ByVal mcurStAmt As Decimal, ByVal mcurEnAmt As Decimal, _
                            ByVal mIntTableCode As Short, ByVal mWorkingDate As DateTime, _
                            ByVal mBranchCode As Integer, _
                            ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Holds the query result bound to the report; for code 30 it is instead built column by
        ' column from odtData1.
        Dim odtData As New DataTable
        ' Receives the raw change-history rows for code 30 before they are reshaped into odtData.
        Dim odtData1 As New DataTable
        Dim ocrReport As New clsCallReport
        Dim strSQL As New StringBuilder
        Dim strHead As String = ""
        Try
            ' Any code other than 24, 27, 28 or 30 skips every case and reaches the final Return
            ' with blndata set True, but without GetReport having been called or any data bound.
            Select Case mintScrollRep
                'case  Code Type (int)
                'RPT 3.2.1 deposit part & premature closed during the period
                Case 27, 28
                    ' When the template does not load, the Else returns Nothing and leaves blndata
                    ' as the caller passed it.
                    If ocrReport.GetReport(39, RptFileTypeEnum.Crystal, True) = True Then
                        If mintScrollRep = 27 Then
                            ' Clears the builder so that each branch begins from an empty query.
                            strSQL.Length = 0
                            ' Selects deposits whose closing date falls in the period and lies
                            ' before the maturity date, restricted to rows whose status is 9 after
                            ' null handling with a default of 0. Closing date and amount are
                            ' aliased as partwithdrawaldate and partwithdrawal, so both codes
                            ' return the same column names to the shared template. Operator and
                            ' supervisor here come from the accounts row.
                            strSQL.Append("select a.branchcode,c.customernumber,a.acno,a.depositnumber,a.receiptnumber,c.name, " & _
                                          "c.openingdate,a.depositamount,a.depositdate,a.periodmonth,a.perioddays, " & _
                                          "a.closingdate as partwithdrawaldate,a.closingamount as partwithdrawal,a.interestrate,a.interestpaid, " & _
                                          "a.maturityamount,a.maturitydate,u1.alphacode as Opr, u2.alphacode as Spr,b.code,b.Alphacode,b.CurrencyCode from depositmaster a,accounttype b,accounts c, users u1, users u2  " & _
                                          "Where  Upper(b.CurrencyCode) = Upper(c.CurrencyCode) and  b.code=c.actype and a.Scheme = b.Code And a.acno = c.acno  and c.operator =u1.code and c.supervisor = u2.code ")
                            strSQL.Append(" and a.closingdate between '" & GetDateStringForSQL(mvarStDate, False) & _
                                          "' and '" & GetDateStringForSQL(mvarEnDate, False) & _
                                          "'  and (a.closingdate is not null and a.closingdate < a.maturitydate  and   " & GetIsNullForSQL() & "(a.status,0)=9) ")
                            ' The title text is built alongside the SQL so that each optional
                            ' filter added below can append a description of itself.
                            strHead = "Deposit Pre-Matured During the period " & mvarStDate.ToString("dd/MM/yyyy") & " To " & mvarEnDate.ToString("dd/MM/yyyy")
                        ElseIf mintScrollRep = 28 Then
                            strSQL.Length = 0
                            ' Selects deposits with a part-withdrawal date in the period and a
                            ' status other than 9. The query joins DailyTransactions on account
                            ' and deposit number, and operator and supervisor come from the
                            ' transaction row rather than from the account row. Only transaction
                            ' rows whose status, defaulted to 0, equals 0 are included.
                            strSQL.Append(" select a.branchcode,c.customernumber,a.acno,a.depositnumber,a.receiptnumber,c.name, " & _
                                          "c.openingdate,a.depositamount,a.depositdate,a.periodmonth,a.perioddays,  " & _
                                          "a.partwithdrawaldate,a.partwithdrawal,a.interestrate,a.interestpaid,  " & _
                                          "a.maturityamount,a.maturitydate,u1.alphacode as Opr, u2.alphacode as Spr,b.code,b.Alphacode,b.currencyCode  " & _
                                          "from depositmaster a,accounttype b,accounts c, users u1, users u2,DailyTransactions d  " & _
                                          "Where  " & GetIsNullForSQL() & "(d.status,0) = 0 and  Upper(b.CurrencyCode) = Upper(c.CurrencyCode) and b.code=c.actype and a.Scheme = b.Code And a.acno = c.acno  " & _
                                          "and d.operator =u1.code and d.supervisor = u2.code " & _
                                          " and a.partwithdrawaldate between '" & GetDateStringForSQL(mvarStDate, False) & "'" & _
                                          " and '" & GetDateStringForSQL(mvarEnDate, False) & _
                                          "'  and a.partwithdrawaldate is not null  and   " & GetIsNullForSQL() & "(a.status,0)<>9 " & _
                                          " and a.acno = d.acno and d.acno = c.acno and d.depositnumber = a.depositnumber  ")
                            strHead = "Deposit Part Withdrawal During the period " & mvarStDate.ToString("dd/MM/yyyy") & " To " & mvarEnDate.ToString("dd/MM/yyyy")
                        End If

                        ' A user outside the head-office branch is limited to their own branch,
                        ' and the StlngBranchCode and EnlngBranchCode range is ignored.
                        If mBranchCode <> HOBRANCHCODE Then
                            strSQL.Append(" and a.branchcode =" & mBranchCode)
                        Else
                            strSQL.Append(" and a.branchcode between " & StlngBranchCode & " and " & EnlngBranchCode)
                        End If
                        ' If either bound is positive, both are used as given. For example, a
                        ' start of 0 and an end of 500 produce "acno between 0 and 500". A start
                        ' above the end matches nothing, which leads to the empty-result return
                        ' below.
                        If mdblStAcNo > 0 Or mdblEndAcNo > 0 Then
                            strSQL.Append(" and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo)
                            strHead = strHead & " A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
                        End If
                        ' This works the same way as the account filter. A start of 1000 and an
                        ' end of 0 produce "between 1000 and 0", which returns no rows.
                        If mcurStAmt > 0 Or mcurEnAmt > 0 Then
                            strSQL.Append(" and a.depositamount between " & mcurStAmt & " and " & mcurEnAmt)
                            strHead = strHead & " Amount Between " & mcurStAmt & " To " & mcurEnAmt
                        End If

                        ' The GROUP BY lists every selected column and uses no aggregate, so it
                        ' works as a DISTINCT. For code 28 this collapses the duplicate rows
                        ' produced when one deposit joins several DailyTransactions rows.
                        If mintScrollRep = 28 Then
                            strSQL.Append(" group by a.acno,a.branchcode,c.customernumber,a.depositnumber,a.receiptnumber,c.name, " & _
                                          "c.openingdate,a.depositamount,a.depositdate,a.periodmonth,a.perioddays, " & _
                                          "a.partwithdrawaldate,a.partwithdrawal,a.interestrate,a.interestpaid, " & _
                                          "a.maturityamount,a.maturitydate,u1.alphacode , u2.AlphaCode , b.Code, b.AlphaCode, b.currencyCode " & _
                                          "order by b.AlphaCode,a.branchcode, a.acno")
                        Else
                            ' For code 27 the grouping includes the real closingdate and
                            ' closingamount columns, because those are what the aliased output
                            ' columns read from.
                            strSQL.Append(" group by a.closingdate,a.closingamount,a.acno,a.branchcode,c.customernumber,a.depositnumber,a.receiptnumber,c.name,c.openingdate,a.depositamount,a.depositdate,a.periodmonth,a.perioddays," & _
                                          "a.partwithdrawaldate,a.partwithdrawal,a.interestrate,a.interestpaid, " & _
                                          "a.maturityamount,a.maturitydate,u1.alphacode , u2.AlphaCode , b.Code, b.AlphaCode, b.currencyCode " & _
                                          "order by b.AlphaCode,a.branchcode, a.acno")
                        End If

                        ' The returned DataTable is bound directly to the template, so the
                        ' selected column names must match what template 39 reads.
                        odtData = OpenDataTable(strSQL.ToString, , True)
                        ' Writes the final SQL to the log under a key that ends with the scroll
                        ' code.
                        AddToLog("GetLimitIssueScroll-" & mintScrollRep, strSQL.ToString)
                        ' With no rows, the method reports no data through blndata and returns
                        ' Nothing instead of an empty report.
                        If odtData.Rows.Count <= 0 Then
                            blndata = False
                            Return Nothing
                        End If

                        ' Only the first table of the template is bound. The data is supplied to
                        ' it directly instead of the template running its own query.
                        ocrReport.m_Report.Database.Tables(0).SetDataSource(odtData)

                        ' Every label assignment sits in one Try with an empty Catch. If a named
                        ' report object is missing or is not a TextObject, the remaining
                        ' assignments are skipped, but the report is still returned with its data.
                        Try
                            CType(ocrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                            CType(ocrReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSystemDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            CType(ocrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "User Id : " & Userid & "/" & TerminalId
                            ' The shared template's two column captions are relabelled to show
                            ' whether the date and amount columns hold pre-maturity closure or
                            ' part-withdrawal values.
                            If mintScrollRep = 27 Then
                                CType(ocrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strHead & ", As on Date " & mWorkingDate.ToString("dd/MM/yyyy")
                                CType(ocrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = "Pre-Mat Dt."
                                CType(ocrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text3"), TextObject).Text = "Pre-Mat Amt"
                            ElseIf mintScrollRep = 28 Then
                                CType(ocrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strHead & ", As on Date " & mWorkingDate.ToString("dd/MM/yyyy")
                                CType(ocrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = "Part-With Dt."
                                CType(ocrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text3"), TextObject).Text = "Part-With Amt"
                            End If

                        Catch ex As Exception

                        End Try
                    Else
                        Return Nothing
                    End If
                Case 30
                    ' Template 145 is used for the deposit-extension report, which is built from
                    ' the change history.
                    If ocrReport.GetReport(145, RptFileTypeEnum.Crystal, True) = True Then
                        strSQL.Length = 0
                        ' Joins each deposit to its changehistory rows where firstcode is 3 and
                        ' tablecode equals mIntTableCode, with Corrdate in the period. Olddesc and
                        ' Newdesc are carried raw and split below. Both the deposit and the
                        ' account must have a status other than 9, with null treated as 0.
                        strSQL.Append("select a.branchcode,b.customerNumber,a.acno,a.depositnumber,a.receiptnumber,b.name, " & _
                                " a.depositdate, c.corrdate as extdate,a.depositamount,  op.Alphacode as Opr,Sp.Alphacode as SPR,c.olddesc,c.newdesc,at.code,at.AlphaCode,at.CurrencyCode " & _
                                " from depositmaster a,accounts b,changehistory c,users Op,users Sp,AccountType at  " & _
                                "Where at.code = b.Actype and  Upper(at.CurrencyCode) = Upper(b.CurrencyCode) and a.acno = b.acno And a.acno = c.acno And a.DepositNumber = c.DepositNumber " & _
                                " And c.Operator = op.Code And c.Supervisor = Sp.Code  and  " & _
                                GetIsNullForSQL() & "(a.status,0)<>9 and  " & GetIsNullForSQL() & "(b.status,0)<>9 and c.firstcode =" & 3 & _
                                " and c.tablecode = " & mIntTableCode & " and c.Corrdate between '" & _
                                GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' ")
                        strHead = "Deposit Extended Between " & mvarStDate.ToString("dd/MM/yyyy") & " To " & mvarEnDate.ToString("dd/MM/yyyy")

                        If mBranchCode <> HOBRANCHCODE Then
                            strSQL.Append(" and a.branchcode = " & mBranchCode)
                        Else
                            strSQL.Append(" and a.branchcode between " & StlngBranchCode & " and " & EnlngBranchCode)
                        End If
                        If mdblStAcNo > 0 Or mdblEndAcNo > 0 Then
                            strSQL.Append(" and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo)
                            strHead = strHead & "A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
                        End If
                        If mcurStAmt > 0 Or mcurEnAmt > 0 Then
                            strSQL.Append(" and a.depositamount between " & mcurStAmt & " and " & mcurEnAmt)
                            strHead = strHead & " Amount Between " & mcurStAmt & " To " & mcurEnAmt
                        End If
                        ' Orders by branch, customer and account. This ordering passes through to
                        ' the reshaped table because rows are copied in sequence.
                        strSQL.Append(" order by a.branchcode,b.customernumber,a.acno,at.AlphaCode ")

                        ' The raw result goes into odtData1 and is never bound itself. Only the
                        ' reshaped odtData reaches the report.
                        odtData1 = OpenDataTable(strSQL.ToString, , True)
                        AddToLog("GetLimitIssueScroll-" & mintScrollRep, strSQL.ToString)

                        ' The schema is built by hand because the old and new values exist only
                        ' inside the delimited description strings. Each split value then needs a
                        ' typed column of its own.
                        odtData.Columns.Add("BranchCode", System.Type.GetType("System.Int32"))
                        odtData.Columns.Add("acno", System.Type.GetType("System.Double"))

                        odtData.Columns.Add("CustomerNumber", System.Type.GetType("System.Int32"))
                        odtData.Columns.Add("depositnumber", System.Type.GetType("System.Int32"))
                        odtData.Columns.Add("receiptnumber", System.Type.GetType("System.String"))
                        odtData.Columns.Add("name", System.Type.GetType("System.String"))

                        odtData.Columns.Add("depositdate", System.Type.GetType("System.DateTime"))
                        odtData.Columns.Add("ExtDate", System.Type.GetType("System.DateTime"))
                        odtData.Columns.Add("DepositAmount", System.Type.GetType("System.Decimal"))

                        odtData.Columns.Add("oldperioddays", System.Type.GetType("System.Int32"))
                        odtData.Columns.Add("newperioddays", System.Type.GetType("System.Int32"))
                        odtData.Columns.Add("oldperiodmonth", System.Type.GetType("System.Int32"))
                        odtData.Columns.Add("newperiodmonth", System.Type.GetType("System.Int32"))
                        odtData.Columns.Add("oldmaturityamount", System.Type.GetType("System.Decimal"))
                        odtData.Columns.Add("newmaturityamount", System.Type.GetType("System.Decimal"))
                        odtData.Columns.Add("oldmaturitydate", System.Type.GetType("System.DateTime"))
                        odtData.Columns.Add("newmaturitydate", System.Type.GetType("System.DateTime"))
                        odtData.Columns.Add("oldintrate", System.Type.GetType("System.Double"))
                        odtData.Columns.Add("newintrate", System.Type.GetType("System.Double"))
                        odtData.Columns.Add("OPR", System.Type.GetType("System.String"))
                        odtData.Columns.Add("SPR", System.Type.GetType("System.String"))
                        odtData.Columns.Add("Code", System.Type.GetType("System.Int32"))
                        odtData.Columns.Add("Alphacode", System.Type.GetType("System.String"))
                        odtData.Columns.Add("CurrencyCode", System.Type.GetType("System.String"))

                        Dim arrOld As Object
                        Dim arrNew As Object
                        Dim odrData As DataRow
                        ' Produces one output row per change-history row. Plain columns are copied
                        ' as they are, and the description fields are split into old and new
                        ' pairs.
                        For Each drRow As DataRow In odtData1.Rows
                            odrData = odtData.NewRow
                            odrData("BranchCode") = drRow("BranchCode")
                            odrData("acno") = drRow("acno")
                            odrData("CustomerNumber") = drRow("CustomerNumber")
                            odrData("DepositNumber") = drRow("DepositNumber")
                            odrData("ReceiptNumber") = drRow("ReceiptNumber")
                            odrData("Name") = drRow("Name")
                            odrData("depositdate") = drRow("depositdate")
                            odrData("extdate") = drRow("extdate")
                            odrData("DepositAmount") = drRow("DepositAmount")

                            ' Each description is split on "^" into positional fields. Index 0
                            ' holds the period in days, 1 the period in months, 2 the maturity
                            ' date, 3 the interest rate and 4 the maturity amount. A description
                            ' with fewer than five fields raises an index exception, which the
                            ' outer Catch rethrows.
                            arrOld = Split(drRow("Olddesc"), "^")
                            arrNew = Split(drRow("Newdesc"), "^")

                            ' Val turns the numeric text into a number. For example, an Olddesc of
                            ' "90^3^x^7.5^10250" gives oldperioddays 90 and oldperiodmonth 3.
                            odrData("oldperioddays") = Val(IIf(IsDBNull(arrOld(0)), 0, arrOld(0)))
                            odrData("newperioddays") = Val(IIf(IsDBNull(arrNew(0)), 0, arrNew(0)))
                            odrData("oldperiodmonth") = Val(IIf(IsDBNull(arrOld(1)), 0, arrOld(1)))
                            odrData("newperiodmonth") = Val(IIf(IsDBNull(arrNew(1)), 0, arrNew(1)))
                            ' Field 4 is the maturity amount. In the same example, Val("10250")
                            ' gives oldmaturityamount 10250.
                            odrData("oldmaturityamount") = Val(IIf(IsDBNull(arrOld(4)), 0, arrOld(4)))
                            odrData("newmaturityamount") = Val(IIf(IsDBNull(arrNew(4)), 0, arrNew(4)))
                            ' The maturity date and interest rate, fields 2 and 3, are assigned
                            ' without Val. The DataTable converts the text to the column's
                            ' DateTime or Double type as it is stored.
                            odrData("oldmaturitydate") = IIf(IsDBNull(arrOld(2)), "", arrOld(2))
                            odrData("newmaturitydate") = IIf(IsDBNull(arrNew(2)), "", arrNew(2))
                            odrData("oldintrate") = IIf(IsDBNull(arrOld(3)), "", arrOld(3))
                            odrData("newintrate") = IIf(IsDBNull(arrNew(3)), "", arrNew(3))
                            odrData("opr") = drRow("opr")
                            odrData("spr") = drRow("spr")
                            odrData("Code") = drRow("Code")
                            odrData("AlphaCode") = drRow("AlphaCode")
                            odrData("currencycode") = drRow("currencycode")

                            ' Each row is added only after all of its fields are set, so a
                            ' conversion failure in any field stops the whole report through the
                            ' outer Catch.
                            odtData.Rows.Add(odrData)
                        Next

                        ' This check is needed because odtData is filled only by the loop, which
                        ' adds nothing when the query returned no rows.
                        If odtData.Rows.Count <= 0 Then
                            blndata = False
                            Return Nothing
                        End If

                        ocrReport.m_Report.Database.Tables(0).SetDataSource(odtData)

                        Try
                            ' Template 145 names its objects txtbrname, txtSysdate and txtuser,
                            ' not the names template 39 uses. The same empty-Catch rule applies.
                            CType(ocrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                            CType(ocrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strHead & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                            CType(ocrReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                            CType(ocrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & Userid & "/" & TerminalId
                        Catch EX1 As Exception

                        End Try
                        ' Code 30 sets the flag itself, and the common path after the Select sets
                        ' it again.
                        blndata = True
                    Else
                        Return Nothing
                    End If
                Case 24
                    ' Template 21 is used for deposits opened during the period.
                    If ocrReport.GetReport(21, RptFileTypeEnum.Crystal, True) = True Then
                        strSQL.Length = 0
                        ' Selects active deposits, meaning status other than 9 with null as 0,
                        ' whose deposit date falls in the period. Account number, type and
                        ' operator names are aliased to macno, mactype, operator and supervisor,
                        ' which are the column names this template reads.
                        strSQL.Append(" select a.acno as macno, a.branchcode, b.alphacode as mactype, c.customernumber, " & _
                                      " c.name,a.periodmonth,a.perioddays,a.depositamount,a.interestrate,a.maturityamount,  " & _
                                      "a.maturitydate,a.receiptnumber,a.depositnumber,u1.alphacode as operator,  " & _
                                      "u2.alphacode as supervisor, c.openingdate,a.depositdate,c.ledger,b.code,b.CurrencyCode  " & _
                                      "from depositmaster a, accounttype b, accounts c, users u1, users u2  " & _
                                      "Where b.code=c.Actype  and  Upper(b.currencycode) =  Upper(c.currencycode) and a.acno = c.acno And a.scheme = b.Code And c.Operator = u1.Code And c.Supervisor = u2.Code  and  " & GetIsNullForSQL() & "(a.status,0)<>9 and a.depositdate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' ")
                        strHead = "New Deposit Opened Scroll Between Date " & mvarStDate.ToString("dd/MM/yyyy") & " To " & mvarEnDate.ToString("dd/MM/yyyy")

                        If mBranchCode <> HOBRANCHCODE Then
                            strSQL.Append(" and a.branchcode = " & mBranchCode)
                        Else
                            strSQL.Append(" and a.branchcode between " & StlngBranchCode & " and " & EnlngBranchCode)
                        End If
                        If mdblStAcNo > 0 Or mdblEndAcNo > 0 Then
                            strSQL.Append(" and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo)
                            strHead = strHead & "A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
                        End If
                        If mcurStAmt > 0 Or mcurEnAmt > 0 Then
                            strSQL.Append(" and a.depositamount between " & mcurStAmt & " and " & mcurEnAmt)
                            strHead = strHead & " Amount Between " & mcurStAmt & " To " & mcurEnAmt
                        End If
                        ' Orders by account number only, unlike the other codes, which also sort
                        ' by account type and branch.
                        strSQL.Append(" order by a.acno ")

                        odtData = OpenDataTable(strSQL.ToString, , True)
                        AddToLog("GetLimitIssueScroll-" & mintScrollRep, strSQL.ToString)

                        ' An empty result is reported through blndata and returns Nothing, as in
                        ' the other cases.
                        If odtData.Rows.Count <= 0 Then
                            blndata = False
                            Return Nothing
                        End If

                        ocrReport.m_Report.Database.Tables(0).SetDataSource(odtData)

                        Try
                            ' Fills the bank header, the title with the working date, the user and
                            ' terminal, and the system date and time. A failure partway through
                            ' leaves the remaining labels at their template defaults.
                            CType(ocrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                            CType(ocrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strHead & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                            CType(ocrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                            CType(ocrReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        Catch EX1 As Exception

                        End Try
                        blndata = True
                    Else
                        Return Nothing
                    End If
            End Select
            ' All successful cases reach this line and return the loaded report with its data
            ' source set.
            blndata = True
            Return ocrReport.m_Report

        Catch ex As Exception
            ' Any exception from building, querying or reshaping is passed to LANVOVEXError along
            ' with the method and module names, and the result is thrown to the caller.
            Throw LANVOVEXError(ex, "GetDepositScroll", g_modName, True)
        End Try
    End Function

End Class
