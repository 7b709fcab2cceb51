' Builds Crystal Reports pay order scroll reports for the bank common module. A code from 41 to 45
' picks a report template and a SQL query over pay order transactions, joined to voucher, user,
' transaction type and remittance tables. Each case loads its template and builds branch,
' instrument and amount filters. It then joins a part over monthlytransactions for days before the
' working date with a part over dailytransactions for the working date itself. The rows are bound
' to the template's first table, header and footer text objects are filled, and the caller reads
' blndata to learn whether any rows came back.
#Region "Imports"

Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports System.Data
Imports System.Transactions

#End Region

Partial Public Class clsReport5
    Inherits clsCommon


#Region "Bank Common Report"

#Region "Scroll Report Generation:"

    ''' <summary>
    ''' Returns the loaded report or Nothing. When the query yields no rows, blndata becomes False
    ''' and Nothing is returned; after a filled report is built, blndata becomes True. Nothing is
    ''' also returned, with blndata untouched, when GetReport cannot load the template. A code
    ''' outside 41 to 45 matches no case, so m_Report is returned as a new clsCallReport holds it
    ''' and blndata stays as passed in. Dates arrive as Object and are converted with CDate at each
    ''' use, so a value CDate cannot convert raises an error that the outer Catch rethrows.
    ''' </summary>
    Public Function GetBCPOScroll(ByRef blndata As Boolean, ByVal mintScrollRep As Short, _
                                   ByVal StlngBranchCode As Integer, ByVal EnlngBranchCode As Integer, ByVal mvarStDate As Object, ByVal mvarEnDate As Object, _
                                   ByVal mdblStAcNo As Double, ByVal mdblEndAcNo As Double, ByVal mcurStAmt As Decimal, ByVal mcurEnAmt As Decimal, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        'Commission, Crossing Marking, Protection Number

        Dim dtReport As New DataTable
        ' Loads the template through GetReport and owns m_Report, the ReportDocument that is
        ' filled and returned.
        Dim clsCallReport As New clsCallReport
        Dim strBasequery As String
        Dim strFilter As String
        Dim strBranchFilter As String
        ' Collects the full SQL text: one or two SELECTs, joined by Union All when there are two,
        ' followed by one ORDER BY.
        Dim stSql As New StringBuilder
        Dim strCriteria As String = ""
        ' Text for the report title: the scroll name and period, with any instrument and amount
        ' range appended.
        Dim strBalanceBasis As String = ""
        Dim strDateString As String = ""
        Try
            If (CDate(mvarStDate) <> mWorkingDate) Then
                strDateString = "monthlytransactions"
            Else
                strDateString = "dailytransactionS"
            End If
            ' Every case follows the same sequence: load the template, set the title, build
            ' filters, assemble the monthly and daily parts, run, log, bind and label. Codes 41
            ' and 42 share template 149 and one query, while 43, 44 and 45 use templates 150, 151
            ' and 152.
            Select Case mintScrollRep
                Case 41, 42
                    ' GetReport must succeed before m_Report is touched below; on failure the
                    ' function returns Nothing at once.
                    If clsCallReport.GetReport(149, RptFileTypeEnum.Template, True) = False Then Return Nothing 'Bank Common Scroll--> Pay Order Issue
                    If mintScrollRep = 41 Then
                        strBalanceBasis = "Pay Order Issue Scroll between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy") 'Bank Common Scroll--> Pay Order Issue
                    ElseIf mintScrollRep = 42 Then
                        strBalanceBasis = "Pay Order Cancelled Scroll between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")  'Bank Common Scroll--> Pay Order Cancelled
                    End If
                    ' The same column list heads both halves of any Union All, so a column added
                    ' here appears in both parts and keeps their shapes matching. Status is
                    ' wrapped with the function from GetIsNullForSQL so that a null status comes
                    ' back as 0.
                    strBasequery = " select p.trndate,p.branchcode as branchcode, d.vouchernumber, e.name TRANSACTIONTYPE, p.acno as acno,p.alphaseries,p.instrumentnumber as instrumentnumber, " & _
                                     " p.accountparticular, p.favouring,p.amount,p.commission,p.crossingmarking, " & _
                                     " p.paymentdate,  " & GetIsNullForSQL() & "(p.status, 0) as status ,p.duplicatealpha,p.duplicateinstno,p.protectionnumber,p.duplicatedate, " & _
                                     " p.crdr,p.remmittername,op.alphacode as opr,sp.alphacode as sup,d.CurrencyCode "
                    ' A user at a branch other than HOBRANCHCODE sees only their own branch, and
                    ' the branch range arguments are ignored; only the head office uses
                    ' StlngBranchCode to EnlngBranchCode.
                    If (mBranchCode <> HOBRANCHCODE) Then
                        strBranchFilter = " and p.branchcode = " & mBranchCode & ""
                    Else
                        strBranchFilter = " and p.branchCode between " & StlngBranchCode & " and " & EnlngBranchCode
                    End If
                    ' The instrument range applies when either bound is above zero. With 0 and
                    ' 500, the clause keeps rows whose instrumentfrom is between 0 and 500, and
                    ' also rows with no instrumentfrom at all.
                    If (mdblStAcNo > 0 Or mdblEndAcNo > 0) Then
                        strCriteria = " and (p.instrumentfrom between " & mdblStAcNo & " and " & mdblEndAcNo & " or p.instrumentfrom  is null) "
                        strBalanceBasis = strBalanceBasis & "A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
                    Else
                        strCriteria = ""
                    End If

                    ' The amount range is used when either bound is positive. With 0 and 10000 it
                    ' keeps amounts from 0 to 10000 inclusive, since SQL between includes both
                    ' ends. Both ranges are also added to the title text.
                    If (mcurStAmt > 0 Or mcurEnAmt > 0) Then
                        strFilter = " and p.amount between " & mcurStAmt & " and " & mcurEnAmt
                        strBalanceBasis = strBalanceBasis & " Amount Between " & mcurStAmt & " To " & mcurEnAmt
                    Else
                        strFilter = ""
                    End If
                    ' The cancelled scroll adds status 2 to the branch filter, so the condition
                    ' reaches both halves of the query. Code 41 has no status condition and lists
                    ' every printed, authorised pay order in the period.
                    If mintScrollRep = 42 Then
                        strBranchFilter = strBranchFilter & " and  " & GetIsNullForSQL() & "(p.status,0)=2 "
                    End If
                    stSql.Length = 0
                    ' Days before the working date are read from monthlytransactions, so this part
                    ' is emitted only when the period starts earlier. The joins require an
                    ' authorised contra voucher, a printed pay order and a remittance detail of
                    ' subtype BC.
                    If (CDate(mvarStDate) < mWorkingDate) Then
                        stSql.Append(strBasequery & " from payordertransactions p,monthlytransactions d," & _
                                        " users op,users sp, transactiontype e,trnremitdetails b " & _
                                        " Where p.branchcode = d.branchcode And p.Auto = d.Auto And p.TrnDate = d.TrnDate  And p.acno = d.acno And p.operator = op.Code " & _
                                        " and p.supervisor=sp.code  and d.type = e.code and p.auto = b.auto  and p.trndate =b.trndate and p.branchcode = b.branchcode  and p.acno = b.acno  and d.authorised=1 and" & _
                                        " d.vouchertype =" & VoucherTypesEnum.ContraVoucher & " and p.printedstatus =1 and b.subtrcode ='BC' " & _
                                        " and p.TrnDate Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & _
                                        strBranchFilter & strCriteria & strFilter)
                    End If
                    ' Example with working date 05/03: period 01/03 to 05/03 gives monthly, Union
                    ' All, daily; period 05/03 to 05/03 gives the daily part alone; period 01/03
                    ' to 04/03 gives the monthly part alone.
                    If (CDate(mvarStDate) < mWorkingDate) And CDate(mvarEnDate) = mWorkingDate Then
                        stSql.Append(" Union All ")
                    End If
                    ' Rows for the working date are read from dailytransactions, so this part is
                    ' emitted only when the period ends on the working date.
                    If CDate(mvarEnDate) = mWorkingDate Then
                        stSql.Append(strBasequery & " from payordertransactions p,dailytransactions d," & _
                                        " users op,users sp, transactiontype e,trnremitdetails b " & _
                                        " Where p.branchcode = d.branchcode And p.Auto = d.Auto And p.TrnDate = d.TrnDate  And p.acno = d.acno And p.operator = op.Code " & _
                                        " and p.supervisor=sp.code  and d.type = e.code and p.auto = b.auto  and p.trndate =b.trndate and p.branchcode = b.branchcode  and p.acno = b.acno  and d.authorised=1 and" & _
                                        " d.vouchertype =" & VoucherTypesEnum.ContraVoucher & " and p.printedstatus =1 and b.subtrcode ='BC' " & _
                                        " and p.TrnDate Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & _
                                        strBranchFilter & strCriteria & strFilter)
                    End If
                    ' The ORDER BY follows the last part and sorts the combined result by the
                    ' aliased branchcode and instrumentnumber.
                    stSql.Append(" order by branchcode,instrumentnumber")
                    dtReport = OpenDataTable(stSql.ToString, "", True)
                    ' Logging happens after OpenDataTable returns, so a query that raises an error
                    ' never reaches AddToLog.
                    AddToLog("GetBCPOScroll-" & mintScrollRep, stSql.ToString)
                    ' No rows means no report: blndata is cleared and Nothing is returned rather
                    ' than an empty template.
                    If (dtReport.Rows.Count <= 0) Then blndata = False : Return Nothing
                    ' Binds the rows to the template's first table; the selected column names are
                    ' what that template's fields are matched against.
                    clsCallReport.m_Report.Database.Tables(0).SetDataSource(dtReport)
                    ' Errors while setting these text objects are swallowed, so a template lacking
                    ' one of the named objects still yields a report and blndata still becomes
                    ' True.
                    Try
                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        
                        ' The title ends with the working date in dd/MM/yyyy form, not the period
                        ' end date.
                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strBalanceBasis & ", As On Date " & mWorkingDate.ToString("dd/MM/yyyy")

                        ' Shows the user id and terminal separated by a backslash, for example
                        ' User Id :ABC\3.
                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :" & Userid & "\" & TerminalId

                        ' The footer shows the machine's current date and time at generation,
                        ' which need not match the working date.
                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    Catch ex As Exception

                    End Try
                    blndata = True
                Case 43
                    ' Duplicate scroll: pay orders with status 8 that have a remittransaction row
                    ' marked isduplicateauthorised.
                    If clsCallReport.GetReport(150, RptFileTypeEnum.Template, True) = False Then Return Nothing 'Bank Common Scroll--> Pay Order Duplicate
                    strBalanceBasis = "Pay Order Duplicate Scroll between period : " & CDate(mvarStDate).ToString("dd/MM/yyyy") & " To " & CDate(mvarEnDate).ToString("dd/MM/yyyy")
                    stSql.Length = 0
                    ' Commission comes from remittransaction chargeamount, and the remitter name
                    ' is aliased as name. Template 150 therefore receives a column set that
                    ' differs from the one used for codes 41 and 42.
                    strBasequery = " select p.trndate, p.duplicateinstno, p.duplicatedate, p.branchcode as branchcode, d.vouchernumber, " & _
                    " e.name TRANSACTIONTYPE, p.instrumentnumber as instrumentnumber, " & _
                                     " p.accountparticular, p.favouring,p.amount, " & _
                                     " c.chargeamount as commission,p.crossingmarking,p.protectionnumber," & _
                                     " p.crdr,p.remmittername as name, " & _
                                     " p.status, op.alphacode as opr,sp.alphacode as sup,d.CurrencyCode "

                    If (mBranchCode <> HOBRANCHCODE) Then
                        strBranchFilter = " and p.branchcode = " & mBranchCode & ""
                    Else
                        strBranchFilter = " and p.branchCode between " & StlngBranchCode & " and " & EnlngBranchCode
                    End If
                    If (mdblStAcNo > 0 Or mdblEndAcNo > 0) Then
                        strCriteria = " and (p.instrumentfrom between " & mdblStAcNo & " and " & mdblEndAcNo & " or p.instrumentfrom  is null) "
                        strBalanceBasis = strBalanceBasis & "A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
                    Else
                        strCriteria = ""
                    End If

                    If (mcurStAmt > 0 Or mcurEnAmt > 0) Then
                        strFilter = " and p.amount between " & mcurStAmt & " and " & mcurEnAmt
                        strBalanceBasis = strBalanceBasis & " Amount Between " & mcurStAmt & " To " & mcurEnAmt
                    Else
                        strFilter = ""
                    End If
                    ' Uses the same monthly and daily split as codes 41 and 42. Operator and
                    ' supervisor come from the remittransaction row, which is matched to the pay
                    ' order by branch, instrument number, and an instrument date equal to trndate.
                    If (CDate(mvarStDate) < mWorkingDate) Then
                        stSql.Append(strBasequery & " from payordertransactions p,monthlytransactions d," & _
                                        "users op,users sp,transactiontype e, " & _
                                        " trnremitdetails b,remittransaction c" & _
                                        " Where p.branchcode = d.branchcode And d.Auto = p.Auto And p.TrnDate = d.TrnDate  And p.acno = d.acno" & _
                                        " and p.auto = b.auto  and p.trndate =b.trndate and p.branchcode = b.branchcode  and p.acno = b.acno " & _
                                        " and p.branchcode =c.branchcode and p.instrumentnumber =c.instrumentnumber " & _
                                        " and p.trndate = c.instrumentdate and subtrcode ='BC'  And c.operator = op.Code " & _
                                        " and c.supervisor=sp.code  and d.type = e.code  and p.printedstatus =1 and p.status =8 and " & _
                                        "c.isduplicateauthorised =1  and d.authorised=1 and d.vouchertype =" & VoucherTypesEnum.ContraVoucher & _
                                        " and p.TrnDate Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & _
                                        strBranchFilter & strCriteria & strFilter)
                    End If
                    ' Union All goes only between two emitted parts, using the same date tests as
                    ' the surrounding If blocks.
                    If (CDate(mvarStDate) < mWorkingDate) And CDate(mvarEnDate) = mWorkingDate Then
                        stSql.Append(" Union All ")
                    End If
                    If CDate(mvarEnDate) = mWorkingDate Then
                        stSql.Append(strBasequery & " from payordertransactions p,dailytransactions d,users op,users sp," & _
                                        "transactiontype e, " & _
                                        " trnremitdetails b,remittransaction c " & _
                                        " Where p.branchcode = d.branchcode And d.Auto = p.Auto And p.TrnDate = d.TrnDate And p.acno = d.acno" & _
                                        " and p.auto = b.auto  and p.trndate =b.trndate and p.branchcode = b.branchcode  and p.acno = b.acno " & _
                                        " and p.branchcode =c.branchcode and p.instrumentnumber =c.instrumentnumber " & _
                                        " and p.trndate = c.instrumentdate and subtrcode ='BC'  And c.operator = op.Code " & _
                                        " and c.supervisor=sp.code  and d.type = e.code  and p.printedstatus =1 and p.status =8 and " & _
                                        "c.isduplicateauthorised =1  and d.authorised=1 and d.vouchertype =" & VoucherTypesEnum.ContraVoucher & _
                                        " and p.TrnDate Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & _
                                        strBranchFilter & strCriteria & strFilter)
                    End If
                    stSql.Append(" order by branchcode,instrumentnumber")
                    dtReport = OpenDataTable(stSql.ToString, "", True)
                    AddToLog("GetBCPOScroll-" & mintScrollRep, stSql.ToString)
                    ' Handles an empty result the same way as the earlier cases.
                    If (dtReport.Rows.Count <= 0) Then blndata = False : Return Nothing
                    clsCallReport.m_Report.Database.Tables(0).SetDataSource(dtReport)
                    Try
                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strBalanceBasis & ", As On Date " & mWorkingDate.ToString("dd/MM/yyyy")

                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :" & Userid & "\" & TerminalId

                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    Catch ex As Exception

                    End Try
                    blndata = True
                Case 44
                    ' Paid scroll: filters on paymentdate instead of trndate and keeps only pay
                    ' orders whose status equals TranStatusEnum.Cleared.
                    If clsCallReport.GetReport(151, RptFileTypeEnum.Template, True) = False Then Return Nothing 'Bank Common Scroll--> Pay Order Paid
                    ' The title dates here come from GetDateStringForSQL rather than dd/MM/yyyy,
                    ' so they appear in whatever form that helper produces.
                    strBalanceBasis = "Pay Order Paid Scroll between period : " & GetDateStringForSQL(CDate(mvarStDate), False) & " To " & GetDateStringForSQL(CDate(mvarEnDate), False)

                    If (mBranchCode <> HOBRANCHCODE) Then
                        ' These filters use the alias po, which matches the table aliases in the
                        ' query below.
                        strBranchFilter = " and po.branchcode = " & mBranchCode & ""
                    Else
                        strBranchFilter = " and po.branchCode between " & StlngBranchCode & " and " & EnlngBranchCode
                    End If
                    If (mdblStAcNo > 0 Or mdblEndAcNo > 0) Then
                        strCriteria = " and (po.instrumentfrom between " & mdblStAcNo & " and " & mdblEndAcNo & " or po.instrumentfrom  is null) "
                        strBalanceBasis = strBalanceBasis & "A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
                    Else
                        strCriteria = ""
                    End If

                    If (mcurStAmt > 0 Or mcurEnAmt > 0) Then
                        strFilter = " and po.amount between " & mcurStAmt & " and " & mcurEnAmt
                        strBalanceBasis = strBalanceBasis & " Amount Between " & mcurStAmt & " To " & mcurEnAmt
                    Else
                        strFilter = ""
                    End If

                    ' The monthly part takes opr and spr from the pay order's paid operator and
                    ' paid supervisor. The daily part takes them from the daily voucher row, so
                    ' these columns come from different sources depending on the table a row was
                    ' read from.
                    strBasequery = " select po.paymentdate,po.branchcode as branchcode, dt.vouchernumber, po.instrumentnumber as instrumentnumber, " & _
                                        " opr.alphacode opr,  spr.alphacode spr, po.amount, po.acno, trn.name transactiontype,dt.CurrencyCode "

                    ' This test uses <=, so the monthly part also runs when the period starts on
                    ' the working date. The dt.status check keeps only vouchers whose status is 0
                    ' or null.
                    If (CDate(mvarStDate) <= mWorkingDate) Then
                        stSql.Length = 0
                        stSql.Append(strBasequery & _
                        " from payordertransactions po,monthlytransactions dt,transactiontype trn,users opr,users spr, " & _
                        " trnremitdetails b" & _
                        " Where po.branchcode = dt.branchcode And po.Auto = dt.Auto And po.TrnDate = dt.TrnDate And po.acno = dt.acno  and dt.type = trn.code and po.paidoperator = opr.code" & _
                        " and po.paidsupervisor = spr.code  and po.auto = b.auto and po.trndate =b.trndate" & _
                        " and po.branchcode = b.branchcode  and po.acno = b.acno and b.subtrcode ='BC' " & _
                        " and po.paymentdate" & _
                        " Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & _
                        " and po.paymentdate  is not null  and po.status =" & TranStatusEnum.Cleared & _
                        " and  " & GetIsNullForSQL() & "(dt.status,0) =0 and dt.authorised =1 " & _
                        " and dt.vouchertype =" & VoucherTypesEnum.ContraVoucher & strBranchFilter & strCriteria & strFilter)
                    End If
                    

                    ' The join is added when both the monthly part and the daily part below are
                    ' emitted.
                    If (CDate(mvarStDate) <= mWorkingDate) And ((CDate(mvarStDate) = mWorkingDate) Or CDate(mvarEnDate) = mWorkingDate) Then
                        ' Example with working date 05/03: periods 05/03 to 05/03 and 01/03 to
                        ' 05/03 both emit monthly, Union All and daily; 01/03 to 04/03 emits the
                        ' monthly part alone.
                        stSql.Append(" Union All ")
                    End If
                    ' The daily part runs when either end of the period is the working date.
                    If (CDate(mvarStDate) = mWorkingDate) Or CDate(mvarEnDate) = mWorkingDate Then
                        stSql.Append(strBasequery & _
                        " from payordertransactions po,dailytransactions dt,transactiontype trn,users opr,users spr, " & _
                        " trnremitdetails b " & _
                        " Where po.branchcode = dt.branchcode And po.Auto = dt.Auto And po.TrnDate = dt.TrnDate And po.acno = dt.acno  and dt.type = trn.code" & _
                        " and dt.operator = opr.code and dt.supervisor = spr.code " & _
                        " and po.auto = b.auto and po.trndate =b.trndate and po.branchcode = b.branchcode  and po.acno = b.acno and b.subtrcode ='BC' " & _
                        " and po.paymentdate" & _
                        " Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & _
                        " and po.paymentdate  is not null  and po.status =" & TranStatusEnum.Cleared & _
                        " and   " & GetIsNullForSQL() & "(dt.status,0) =0 and dt.authorised =1 " & _
                        " and dt.vouchertype =" & VoucherTypesEnum.ContraVoucher & strBranchFilter & strCriteria & strFilter)
                    End If
                    stSql.Append(" order by branchcode,instrumentnumber")
                    dtReport = OpenDataTable(stSql.ToString, "", True)
                    AddToLog("GetBCPOScroll-" & mintScrollRep, stSql.ToString)
                    ' Handles an empty result the same way as the other cases.
                    If (dtReport.Rows.Count <= 0) Then blndata = False : Return Nothing
                    clsCallReport.m_Report.Database.Tables(0).SetDataSource(dtReport)
                    Try
                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        
                        ' This title appends mWorkingDate in the default Date string form, not
                        ' dd/MM/yyyy as in the other cases.
                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strBalanceBasis & ", As On Date : " & mWorkingDate

                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :" & Userid & "\" & TerminalId

                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    Catch ex As Exception

                    End Try
                    blndata = True
                Case 45
                    ' Stop payment scroll: pay orders still at TranStatusEnum.Pending that have a
                    ' draftlost entry of type BC with the same branch, instrument number and issue
                    ' date.
                    If clsCallReport.GetReport(152, RptFileTypeEnum.Template, True) = False Then Return Nothing 'Bank Common Scroll--> Pay Order Stop Payment
                    strBalanceBasis = "Pay Order Stop Payment Scroll between period : " & GetDateStringForSQL(CDate(mvarStDate), False) & " To " & GetDateStringForSQL(CDate(mvarEnDate), False)

                    ' stoppaydate comes from the draftlost transactiondate, and opr and spr are
                    ' the draftlost operator and supervisor.
                    strBasequery = "select a.auto,a.branchcode as branchcode, b.vouchernumber, a.instrumentnumber as instrumentnumber, " & _
                                    " a.protectionnumber, a.trndate, a.amount, d.name transactiontype, a.remmittername as name, " & _
                                    " a.favouring,a.crossingmarking, f.alphacode opr, g.alphacode spr,c.transactiondate as stoppaydate,b.CurrencyCode "
                    If (mBranchCode <> HOBRANCHCODE) Then
                        strBranchFilter = " and a.branchcode = " & mBranchCode & ""
                    Else
                        strBranchFilter = " and a.branchCode between " & StlngBranchCode & " and " & EnlngBranchCode
                    End If
                    If (mdblStAcNo > 0 Or mdblEndAcNo > 0) Then
                        strCriteria = " and (a.instrumentfrom between " & mdblStAcNo & " and " & mdblEndAcNo & " or a.instrumentfrom  is null) "
                        strBalanceBasis = strBalanceBasis & "A/c No Between " & mdblStAcNo & " To " & mdblEndAcNo
                    Else
                        strCriteria = ""
                    End If

                    If (mcurStAmt > 0 Or mcurEnAmt > 0) Then
                        strFilter = " and a.amount between " & mcurStAmt & " and " & mcurEnAmt
                        strBalanceBasis = strBalanceBasis & " Amount Between " & mcurStAmt & " To " & mcurEnAmt
                    Else
                        strFilter = ""
                    End If
                    If (CDate(mvarStDate) < mWorkingDate) Then
                        stSql.Length = 0
                        stSql.Append(strBasequery & " from payordertransactions a, monthlytransactions b," & _
                              "transactiontype d, users f, users g ,trnremitdetails h,draftlost c " & _
                              " Where a.Auto = b.Auto And a.TrnDate = b.TrnDate And a.acno = b.acno And a.branchcode = b.branchcode " & _
                              " and b.type = d.code and c.Operator = f.Code And c.Supervisor = g.Code " & _
                              " and  a.Auto = h.Auto And a.TrnDate = h.TrnDate And a.branchcode = h.branchcode And a.acno = h.acno " & _
                              " and a.branchcode =c.branchcode and a.instrumentnumber =c.instrumentnumber and a.trndate = c.issuedate " & _
                              " and h.subtrcode ='BC' and c.ddmttt='BC' " & _
                              " and a.status = " & TranStatusEnum.Pending & " and  " & GetIsNullForSQL() & "(b.status,0) =0  and b.authorised =1" & _
                              " and b.vouchertype =" & VoucherTypesEnum.ContraVoucher & " and a.TrnDate Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & _
                              strBranchFilter & strCriteria & strFilter)
                    End If
                    ' Union All is added when the start differs from the working date and the
                    ' period ends on it, for example 01/03 to 05/03 with working date 05/03.
                    If (CDate(mvarStDate) <> mWorkingDate) And CDate(mvarEnDate) = mWorkingDate Then
                        stSql.Append(" Union All ")
                    End If
                    If CDate(mvarEnDate) = mWorkingDate Then
                        stSql.Append(strBasequery & " from payordertransactions a, dailytransactions b," & _
                              "transactiontype d, users f, users g ,trnremitdetails h,draftlost c " & _
                              " Where a.Auto = b.Auto And a.TrnDate = b.TrnDate And a.acno = b.acno And a.branchcode = b.branchcode " & _
                              " and b.type = d.code and c.Operator = f.Code And c.Supervisor = g.Code " & _
                              " and  a.Auto = h.Auto And a.TrnDate = h.TrnDate And a.branchcode = h.branchcode And a.acno = h.acno " & _
                              " and a.branchcode =c.branchcode and a.instrumentnumber =c.instrumentnumber and a.trndate = c.issuedate " & _
                              " and h.subtrcode ='BC' and c.ddmttt='BC' " & _
                              " and a.status = " & TranStatusEnum.Pending & " and  " & GetIsNullForSQL() & "(b.status,0) =0  and b.authorised =1" & _
                              " and b.vouchertype =" & VoucherTypesEnum.ContraVoucher & " and a.TrnDate Between '" & GetDateStringForSQL(CDate(mvarStDate), False) & "' and '" & GetDateStringForSQL(CDate(mvarEnDate), False) & "' " & _
                              strBranchFilter & strCriteria & strFilter)
                    End If

                    ' The combined result is sorted by branch and instrument number, the same
                    ' order as the other scrolls.
                    stSql.Append(" order by branchcode,instrumentnumber")
                    dtReport = OpenDataTable(stSql.ToString, "", True)
                    AddToLog("GetBCPOScroll-" & mintScrollRep, stSql.ToString)
                    ' Handles an empty result the same way as the other cases.
                    If (dtReport.Rows.Count <= 0) Then blndata = False : Return Nothing
                    clsCallReport.m_Report.Database.Tables(0).SetDataSource(dtReport)
                    Try
                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        
                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strBalanceBasis & ", As On Date " & mWorkingDate.ToString("dd/MM/yyyy")

                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :" & Userid & "\" & TerminalId

                        CType(clsCallReport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    Catch ex As Exception

                    End Try
                    blndata = True
            End Select
            ' Reached after a case finishes with data, or directly for a code that matched no
            ' case.
            Return clsCallReport.m_Report
        Catch ex As Exception
            ' Any error, including SQL and report failures, is wrapped by LANVOVEXError with the
            ' method and module names and rethrown, so callers never receive Nothing for an error.
            Throw LANVOVEXError(ex, "GetBCPOScroll", g_modName, True)
        End Try
    End Function
#End Region

#End Region

End Class
