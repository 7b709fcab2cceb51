' Builds three Crystal report documents: a sweep register from transaction rows, a customer's
' balances across four product types, and a vault cash status by currency and denomination. Each
' method follows the same path. It loads a numbered report template through
' clsCallReport.GetReport, then fills the report's tables from SQL or dCustomer data, then writes
' header text objects. It returns the ReportDocument and signals through the ByRef flag whether
' data was found. Any exception is wrapped by LANVOVEXError and rethrown, so failures reach the
' caller as exceptions rather than as a False flag.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text
Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns the filled report with blndata True only when the template loads and the query
    ''' returns rows; otherwise blndata is False and Nothing is returned.
    ''' </summary>
    Public Function GetSweepRegister(ByRef blndata As Boolean, ByVal mStartDate As DateTime, ByVal mEndDate As DateTime, ByVal mBranchCode As Integer, ByVal mWorkingDate As DateTime, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mCurrencyCode As String = "", Optional ByVal repTitle As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dtrecvpay As New DataTable
        Dim clsRep As New clsCallReport
        Dim sbSQL As New System.Text.StringBuilder
        Dim s As New clsSqlServer
        Dim tabname As String = ""
        Dim strSecondHead1 As String = ""
        Dim strSecondHead As String = "", reptitle1 As String = ""
        Try

            If clsRep.GetReport(13378, RptFileTypeEnum.Crystal, True) Then
                'Report is in Place
                If mStartDate = mEndDate AndAlso mStartDate = mWorkingDate Then
                    ' Only a one-day range that is also the working date reads DAILYTRANSACTIONS.
                    ' Any other range goes to MONTHLYTRANSACTIONS, including a single past day
                    ' where start equals end but not the working date.
                    tabname = "DAILYTRANSACTIONS"
                Else
                    tabname = "MONTHLYTRANSACTIONS"
                End If
                ' Pairs each transaction row (DA) with one account chosen from the same batch,
                ' branch and date (DB), which gives FromAcNo and ToAcNo; both accounts are joined
                ' to Accounts for their names.
                sbSQL.Append(" SELECT DA.ACNO As FromAcNo, DB.ACNO As ToAcNo, DA.AMOUNT, DA.PARTICULARS, DA.TDBATCHNUMBER, DA.CURRENCYCODE, A.Name As FromAcName, A1.Name As ToAcName  ")
                sbSQL.Append(" FROM " & tabname & " DA, ")
                ' Derived table DB has one row per batch, branch and trade date, carrying the ACNO
                ' picked by TOP 1 from that group.
                sbSQL.Append(" (SELECT DA.TDBATCHNUMBER,DA.BRANCHCODE,DA.TRNDATE,(SELECT TOP 1 ACNO FROM " & tabname & " ")
                sbSQL.Append(" WHERE TDBATCHNUMBER = DA.TDBATCHNUMBER AND DA.BRANCHCODE =BRANCHCODE AND DA.TRNDATE = TRNDATE ) ACNO ")
                sbSQL.Append(" FROM " & tabname & " DA GROUP BY DA.TDBATCHNUMBER,DA.BRANCHCODE,DA.TRNDATE ) DB, Accounts A, Accounts A1 ")
                sbSQL.Append(" WHERE DA.TDBATCHNUMBER = DB.TDBATCHNUMBER And DA.AcNo = A.AcNo And DB.AcNo = A1.AcNo ")
                ' The inequality removes the row whose account was picked for DB. For example, a
                ' batch with rows for accounts A, B and C where B is picked yields two lines, A to
                ' B and C to B.
                sbSQL.Append(" AND DA.BRANCHCODE =DB.BRANCHCODE AND DA.TRNDATE = DB.TRNDATE AND DA.ACNO <> DB.ACNO ")
                ' BETWEEN makes both ends of the range inclusive; both dates are rendered by
                ' GetDateStringForSQL with False.
                sbSQL.Append(" AND DA.TRNDATE between '" & GetDateStringForSQL(mStartDate, False) & "' AND ")
                sbSQL.Append("'" & GetDateStringForSQL(mEndDate, False) & " '")
                sbSQL.Append(" AND DA.VoucherTakenFrom = " & 1069 & " ")
                ' An empty currency code means no currency filter. Otherwise both sides are
                ' uppercased so the match ignores case, and single quotes are doubled so the value
                ' stays inside the SQL literal.
                If mCurrencyCode <> "" Then sbSQL.Append(" and UPPER(DA.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' ")
                sbSQL.Append(" ORDER BY DA.TDBATCHNUMBER ")
                AddToLog("GetSweepRegister", sbSQL.ToString)
                dtrecvpay = OpenDataTable(sbSQL.ToString, "", True)
                ' With no rows the template is loaded but not returned, and blndata is False.
                If dtrecvpay.Rows.Count <= 0 Then blndata = False : Return Nothing : Exit Function
                '-------------------------------------
                clsRep.m_Report.Database.Tables(0).SetDataSource(dtrecvpay)
                ' Header writes sit in their own Try whose Catch is empty, so a template lacking
                ' one of these text objects still returns the report with its data.
                Try
                    'To Set Heading
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BankBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' strSecondHead1, reptitle1 and strSecondHead are still empty here, so the
                    ' title is just the range and the working date. The range uses a month
                    ' abbreviation while the working date uses a numeric month.
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Sweep Register From Date " & mStartDate.ToString("dd/MMM/yyyy") & strSecondHead1 & " To " & mEndDate.ToString("dd/MMM/yyyy") & reptitle1 & ", As On " & mWorkingDate.ToString("dd/MM/yyyy") & strSecondHead
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserID & " / " & TerminalId
                Catch ex As Exception
                End Try
                blndata = True
                Return clsRep.m_Report
            Else
                blndata = False : Return Nothing
            End If
        Catch ex As Exception
            ' Exceptions from the query or from binding are wrapped and rethrown, so blndata is
            ' not set on this path.
            Throw LANVOVEXError(ex, "GetSweepRegister", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Fetches saving, current, loan and term deposit balances for one customer from
    ''' dCustomer.GroupBalances and binds them to the main report and four named subreports. When
    ''' the template fails to load it returns Nothing and leaves the caller's blnData as it was.
    ''' </summary>
    Public Function GetCustGroupBalRep(ByRef blnData As Boolean, ByVal CustomerNo As Long, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim _Report As New clsCallReport
        Dim tblCurrent As DataTable
        Dim tblSaving As DataTable
        Dim tblLoan As DataTable
        Dim tblTermDep As DataTable
        Dim CustomerDA As New dCustomer
        Try
            If _Report.GetReport(13385, RptFileTypeEnum.Crystal, True) = False Then
                GetCustGroupBalRep = Nothing
                Exit Function
            End If

            tblSaving = CustomerDA.GroupBalances(CustomerNo, TypeOfProductEnum.Saving)

            ' The saving table is bound as the main report's data source as well as to its own
            ' subreport below.
            _Report.m_Report.Database.Tables(0).SetDataSource(tblSaving)

            If tblSaving.Rows.Count > 0 Then
                Dim drow As DataRow
                For Each drow In tblSaving.Rows
                    Try
                        ' Working fund is ClearBalance + PendingClg + DraftClg - FreezingAmount +
                        ' AccumulatedInt + ShadowCr - ShadowDr + DrawingPower. For example, 1000 +
                        ' 200 + 0 - 300 + 10 + 50 - 20 + 0 gives 940. Here a row that fails keeps
                        ' its old wFund and the loop continues.
                        drow("wFund") = Val(drow("ClearBalance")) + Val(drow("PendingClg")) + Val(drow("DraftClg")) - Val(drow("FreezingAmount")) + Val(drow("AccumulatedInt")) + Val(drow("ShadowCr")) - Val(drow("ShadowDr")) + Val(drow("DrawingPower"))
                    Catch ex As Exception
                    End Try
                Next
            End If
            tblCurrent = CustomerDA.GroupBalances(CustomerNo, TypeOfProductEnum.Current)
            If tblCurrent.Rows.Count > 0 Then
                Dim drow As DataRow
                For Each drow In tblCurrent.Rows
                    ' Same formula as the saving loop, but without a per-row Try, so a failing row
                    ' here aborts the whole report through the outer Catch.
                    drow("wFund") = Val(drow("ClearBalance")) + Val(drow("PendingClg")) + Val(drow("DraftClg")) - Val(drow("FreezingAmount")) + Val(drow("AccumulatedInt")) + Val(drow("ShadowCr")) - Val(drow("ShadowDr")) + Val(drow("DrawingPower"))
                Next
            End If
            ' Subreports are looked up by name, so each name must exist in the template or the
            ' lookup throws into the outer Catch.
            _Report.m_Report.Subreports.Item("CustGroupBal_Saving").Database.Tables(0).SetDataSource(tblSaving)
            _Report.m_Report.Subreports.Item("CustGroupBal_Current").Database.Tables(0).SetDataSource(tblCurrent)
            ' Loan and term deposit tables are bound as returned, with no wFund computed.
            tblLoan = CustomerDA.GroupBalances(CustomerNo, TypeOfProductEnum.Loan)
            _Report.m_Report.Subreports.Item("CustGroupBal_Loan").Database.Tables(0).SetDataSource(tblLoan)
            tblTermDep = CustomerDA.GroupBalances(CustomerNo, TypeOfProductEnum.TermDeposit)
            _Report.m_Report.Subreports.Item("CustGroupBal_TermDep").Database.Tables(0).SetDataSource(tblTermDep)
            ' These header writes are not wrapped in an inner Try, so a missing text object aborts
            ' the report, unlike the other two methods.
            CType(_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Customer Group Balance Report For Customer No " & CustomerNo
            CType(_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            blnData = True : Return _Report.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustGroupBalRep", g_modName, True)
        Finally
            ' Runs on every exit, including the early exit when the template fails to load.
            tblLoan = Nothing
            tblTermDep = Nothing
            tblSaving = Nothing
            tblCurrent = Nothing
            CustomerDA = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Reads vault and cashier totals per currency, reshapes the denomination counts into a Single
    ''' Notes / Bonds grid with one column per currency, and writes opening, closing, payment and
    ''' receipt figures into header text objects.
    ''' </summary>
    Public Function GetValutStatusRep(ByRef blndata As Boolean, ByVal brName As String, ByVal branchCode As Integer, ByVal mWorkingDate As DateTime, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsRep As New clsCallReport
        Dim ds As New DataSet()
        Dim sbSQL As New System.Text.StringBuilder
        Dim s As New clsSqlServer
        Dim DtSummary As DataTable
        Dim DtVault As DataTable
        Dim Head As String = "", strSecondHead1 As String = ""
        Dim strSecondHead As String = "", reptitle1 As String = ""
        Try
            If clsRep.GetReport(13387, RptFileTypeEnum.Crystal, True) Then
                'Report is in Place
                Dim tmpIsNull As String = GetIsNullForSQL()
                ' One batch holds two statements separated by a semicolon, giving two result
                ' tables. The first has per-currency vault sums with counts for denominations
                ' c1000 down to c1, and the second has cashier totals. Each SUM is wrapped by the
                ' null function from GetIsNullForSQL so empty sums become 0.
                sbSQL.Append(" select vm.currencycode," & tmpIsNull & "(sum(vb.openingbalance),0) openingbalance," & tmpIsNull & "(sum(vb.closingbalance),0) closingbalance," & tmpIsNull & "(sum(vb.c1000),0) c1000," & tmpIsNull & "(sum(vb.c500),0) c500," & tmpIsNull & "(sum(vb.c200),0) c200," & tmpIsNull & "(sum(vb.c100),0) c100," & tmpIsNull & "(sum(vb.c50),0) c50," & tmpIsNull & "(sum(vb.c20),0) c20," & tmpIsNull & "(sum(vb.c10),0) c10," & tmpIsNull & "(sum(vb.c5),0) c5," & tmpIsNull & "(sum(vb.c2),0) c2," & tmpIsNull & "(sum(vb.c1),0) c1 ")
                sbSQL.Append(" from vaultbalances vb inner join vaultmaster vm on vb.vaultcode =  vm.code ")
                ' A positive branchCode is added to the join's ON condition; zero or less means
                ' all branches.
                If branchCode > 0 Then sbSQL.Append(" and branchcode=" & branchCode)
                sbSQL.Append(" group by currencycode order by currencycode ")
                sbSQL.Append("; select currencycode," & tmpIsNull & "(sum(credit),0) Receipt," & tmpIsNull & "(sum(debit),0) payment ")
                sbSQL.Append(" from cashier  ")
                ' The cashier query filters by branch in a WHERE clause, under the same
                ' positive-only rule.
                If branchCode > 0 Then sbSQL.Append(" where branchcode=" & branchCode)
                sbSQL.Append(" group by currencycode order by currencycode ")
                AddToLog("GetValutStatusRep", sbSQL.ToString)
                ds = OpenDataSet(sbSQL.ToString)
                ' DtSummary holds the vault result and DtVault holds the cashier receipt and
                ' payment totals.
                DtSummary = ds.Tables(0)
                DtVault = ds.Tables(1)

                Dim dtrow As DataRow
                Dim dt As New DataTable
                Dim drow As DataRow = Nothing
                Dim drow1 As DataRow = Nothing
                ' In-memory table for the report: one integer column per currency, the
                ' denomination in Notes, and the row label in NotDescr.
                dt.Columns.Add("AFN", GetType(System.Int32))
                dt.Columns.Add("EUR", GetType(System.Int32))
                dt.Columns.Add("USD", GetType(System.Int32))
                dt.Columns.Add("Notes", GetType(System.Int32))
                dt.Columns.Add("NotDescr", GetType(System.String))
                ' Every column except the currency code and the two balances is a denomination
                ' column, and each one adds two rows to dt: a Single Notes row and a Bonds row.
                For Each col As DataColumn In DtSummary.Columns
                    Select Case col.ColumnName.ToUpper
                        Case "CURRENCYCODE"
                        Case "OPENINGBALANCE"
                        Case "CLOSINGBALANCE"
                        Case Else
                            drow = dt.NewRow
                            drow1 = dt.NewRow
                            Dim lngSum As Long
                            Dim lngSum1 As Integer
                            Dim lngSum2 As Integer
                            Dim getnotes As Integer = 0

                            ' The denomination comes from the column name with C removed. For
                            ' example, "c500" becomes "C500", then "500", then 500 through
                            ' implicit conversion.
                            getnotes = Replace(col.ColumnName.ToUpper, "C", "")

                            ' Each currency row fills only its own column, so a currency absent
                            ' from DtSummary leaves that column DBNull in both rows.
                            For Each dtrow In DtSummary.Rows
                                lngSum = 0
                                lngSum1 = 0
                                lngSum2 = 0
                                If IsDBNull(dtrow.Item(col.ColumnName)) Then lngSum = 0 Else lngSum = dtrow.Item(col.ColumnName)
                                ' Rows with currency code AFG are written to the AFN column.
                                If dtrow.Item("CurrencyCode") = "AFG" Then
                                    If lngSum > 0 Then
                                        ' The remainder below 100 goes to the Single Notes row and
                                        ' the whole hundreds go to the Bonds row. For example,
                                        ' 1234 gives 34 and 12. A zero or negative sum gives 0 in
                                        ' both rows.
                                        lngSum1 = lngSum Mod 100
                                        ' Subtracting the remainder first makes the division exact
                                        ' before the result is stored in an Integer.
                                        lngSum2 = (lngSum - lngSum1) / 100
                                        drow.Item("AFN") = lngSum1
                                        drow1.Item("AFN") = lngSum2
                                    Else
                                        drow.Item("AFN") = 0
                                        drow1.Item("AFN") = 0

                                    End If
                                End If
                                If dtrow.Item("CurrencyCode") = "EUR" Then
                                    If lngSum > 0 Then
                                        lngSum1 = lngSum Mod 100
                                        lngSum2 = (lngSum - lngSum1) / 100
                                        drow.Item("EUR") = lngSum1
                                        drow1.Item("EUR") = lngSum2
                                    Else
                                        drow.Item("EUR") = 0
                                        drow1.Item("EUR") = 0

                                    End If
                                End If

                                If dtrow.Item("CurrencyCode") = "USD" Then
                                    If lngSum > 0 Then
                                        lngSum1 = lngSum Mod 100
                                        lngSum2 = (lngSum - lngSum1) / 100
                                        drow.Item("USD") = lngSum1
                                        drow1.Item("USD") = lngSum2
                                    Else
                                        drow.Item("USD") = 0
                                        drow1.Item("USD") = 0
                                    End If
                                End If
                            Next
                            ' Both rows of a pair carry the same denomination so the report can
                            ' group them.
                            drow.Item("Notes") = getnotes
                            drow1.Item("Notes") = getnotes

                            drow.Item("NotDescr") = "Single Notes"
                            drow1.Item("NotDescr") = "Bonds"
                            dt.Rows.Add(drow)
                            dt.Rows.Add(drow1)
                    End Select
                Next

                Dim OpeningBalAFG As Long = 0
                Dim ClosingBalAFG As Long = 0
                Dim OpeningBalEUR As Long = 0
                Dim ClosingBalEUR As Long = 0
                Dim OpeningBalUSD As Long = 0
                Dim ClosingBalUSD As Long = 0
                ' Opening and closing balances come from the first vault row of each currency, and
                ' stay 0 when that currency has no row.
                Dim drowOpenAFG() As DataRow = DtSummary.Select("CurrencyCode='AFG'")
                Dim drowOpenEUR() As DataRow = DtSummary.Select("CurrencyCode='EUR'")
                Dim drowOpenUSD() As DataRow = DtSummary.Select("CurrencyCode='USD'")
                If drowOpenAFG.Length > 0 Then OpeningBalAFG = drowOpenAFG(0).Item("openingbalance") : ClosingBalAFG = drowOpenAFG(0).Item("closingbalance")
                If drowOpenEUR.Length > 0 Then OpeningBalEUR = drowOpenEUR(0).Item("openingbalance") : ClosingBalEUR = drowOpenEUR(0).Item("closingbalance")
                If drowOpenUSD.Length > 0 Then OpeningBalUSD = drowOpenUSD(0).Item("openingbalance") : ClosingBalUSD = drowOpenUSD(0).Item("closingbalance")

                Dim PaymentAFG As Long = 0
                Dim ReceiptAFG As Long = 0
                Dim PaymentEUR As Long = 0
                Dim ReceiptEUR As Long = 0
                Dim PaymentUSD As Long = 0
                Dim ReceiptUSD As Long = 0
                ' Payment is the summed cashier debit and Receipt the summed credit, taken from
                ' the first row per currency and left at 0 when absent.
                Dim drowPayRecAFG() As DataRow = DtVault.Select("CurrencyCode='AFG'")
                Dim drowPayRecEUR() As DataRow = DtVault.Select("CurrencyCode='EUR'")
                Dim drowPayRecUSD() As DataRow = DtVault.Select("CurrencyCode='USD'")
                If drowPayRecAFG.Length > 0 Then PaymentAFG = drowPayRecAFG(0).Item("payment") : ReceiptAFG = drowPayRecAFG(0).Item("Receipt")
                If drowPayRecEUR.Length > 0 Then PaymentEUR = drowPayRecEUR(0).Item("payment") : ReceiptEUR = drowPayRecEUR(0).Item("Receipt")
                If drowPayRecUSD.Length > 0 Then PaymentUSD = drowPayRecUSD(0).Item("payment") : ReceiptUSD = drowPayRecUSD(0).Item("Receipt")
                ' The SELECT always has ten denomination columns, so dt gets twenty rows even when
                ' both queries return nothing.
                If dt.Rows.Count <= 0 Then blndata = False : Return Nothing : Exit Function
                '-------------------------------------
                clsRep.m_Report.Database.Tables(0).SetDataSource(dt)
                ' The Long totals are converted implicitly to text. As in the sweep register, a
                ' missing header object is ignored by the empty Catch.
                Try
                    'To Set Heading
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BankBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' The title ends with the weekday name of the working date, such as Monday.
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Cash Status for the " & brName & " as on " & mWorkingDate.ToString("dd MMM yyyy") & " for " & mWorkingDate.DayOfWeek.ToString
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserID & " / " & TerminalId

                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("opBalAFG"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = OpeningBalAFG
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("paymentAFG"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = PaymentAFG
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("receiptAFG"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ReceiptAFG
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("clgBalAFG"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ClosingBalAFG

                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("opBalEUR"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = OpeningBalEUR
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("paymentEUR"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = PaymentEUR
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("receiptEUR"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ReceiptEUR
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("clgBalEUR"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ClosingBalEUR

                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("opBalUSD"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = OpeningBalUSD
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("paymentUSD"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = PaymentUSD
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("receiptUSD"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ReceiptUSD
                    CType(clsRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("clgBalUSD"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ClosingBalUSD
                Catch ex As Exception
                End Try
                blndata = True
                Return clsRep.m_Report
            Else
                blndata = False : Return Nothing
            End If
        Catch ex As Exception
            ' Query, reshaping and binding failures are wrapped and rethrown with this method's
            ' name.
            Throw LANVOVEXError(ex, "GetValutStatusRep", g_modName, True)
        Finally
            ' Releases the dataset, both result tables and the builder on every exit path.
            ds = Nothing
            DtVault = Nothing
            DtSummary = Nothing
            sbSQL = Nothing
        End Try
    End Function
End Class
