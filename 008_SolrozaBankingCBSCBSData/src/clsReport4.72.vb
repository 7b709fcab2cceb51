' Builds report documents for banking positions, outstanding balances and voucher prints, and
' computes service tax with its voucher breakup. Each report method builds a SQL string, fills a
' DataTable through OpenDataTable, and binds it to the first table of a template loaded by
' clsCallReport.GetReport. It then writes header text objects and returns the report. A report
' method that finds no rows sets the ByRef blnData flag to False and returns Nothing, so callers
' must check the flag before using the result. ToCodeList normalises comma-separated type codes
' before they go into an SQL IN list. GetServicetaxNew returns the tax amount and builds a
' caret/pipe voucher string through a ByRef parameter.
Imports System.Data.OracleClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.HttpContext
Imports System.Math
Imports System.Transactions
Imports System.Web
Imports System.Security
Imports System.Security.Cryptography
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Groups accounts by branch name, customer type and currency code, counting accounts and
    ''' summing balances converted by each currency's NotRate. The ranges for account type, currency
    ''' number code and branch are all inclusive, and only accounts with BaseType 5 are included.
    ''' Rows with status 9 or AUTHORISED 1 are excluded, and PROCESSOVER must be 1.
    ''' </summary>
    Public Function GetCurrencyandBranchwisePosition(ByRef blnData As Boolean, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal pFBranch As Long, ByVal pTBranch As Long, ByVal pFCurrency As Long, ByVal pTCurrency As Long, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal BaseCurrency As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSQLStr As String
        Dim mrepds As New DataTable
        Dim mRepObj As New clsCallReport
        Try
            ' The query runs only when the template loads; otherwise mrepds stays the empty table
            ' created above, and the row check below returns Nothing.
            If mRepObj.GetReport(13339, Solroza.Banking.CBS.Enums.EnumClass.RptFileTypeEnum.RPTRDLC, True) = True Then
                ' Although Currency is left-joined, the e.NumCode range test in WHERE fails on a
                ' missing currency row, so accounts without a matching currency drop out. A
                ' balance of 500 with NotRate 2 adds 1000 to ClearBalance.
                mSQLStr = "SElect a.Name as BranchName, " & _
                          " case " & GetIsNullForSQL() & "(b.CustomerType,0) when 1 then 'Individual' " & _
                          " when 2 then 'NRI' when 3 then 'Corporate' " & _
                          " when 4 then 'Trust' when 5 then 'HighNetWorthIndividual' " & _
                          " when 6 then 'Society' " & _
                          " Else  'Not Define' " & _
                          " end  as CustomerType,e.Code as CurrencyCode " & _
                          " ,  Count(c.acno) as TotalRecord,  sum(" & GetIsNullForSQL() & "(d.ClearBalance,0)* " & GetIsNullForSQL() & "(e.NotRate,0)) as ClearBalance  " & _
                          " from BranchMaster a,Customer b,Accounts c " & _
                          " Left Outer Join Currency e on(c.CurrencyCode = e.Code) " & _
                          " ,  AccountMaster d " & _
                          " where(c.AcNo = d.AcNo And c.CustomerNumber = b.Code) " & _
                          " and c.BranchCode = a.Code " & _
                          " and c.BaseType = 5 and " & GetIsNullForSQL() & "(c.status,0) <> 9 and   " & GetIsNullForSQL() & "(c.AUTHORISED,0) <> 1 " & _
                          " and " & GetIsNullForSQL() & "(c.PROCESSOVER,0) = 1 and c.AcType >= " & pFAcType & " and c.AcType <= " & pTAcType & " and e.NumCode >= " & pFCurrency & " and e.NumCode <= " & pTCurrency & " and c.BranchCode >= " & pFBranch & " and c.BranchCode <= " & pTBranch & " " & _
                          " group by a.Name,b.CustomerType,e.Code "
                mrepds = OpenDataTable(mSQLStr, "", True)
            End If
            ' The SQL is logged even when the template failed to load, in which case mSQLStr was
            ' never assigned.
            AddToLog("GetCurrencyandBranchwisePosition", mSQLStr)
            If mrepds.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                ' These text objects sit in the first section of the ReportHeaderArea1 area, so
                ' the template must define that area and these names or DirectCast/Item throws.
                DirectCast(mRepObj.m_Report.ReportDefinition.Areas.Item("ReportHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "Borrowers Wise and Branch Wise Total Position Of Loan As On Date " & mworkingdate & " and Report in BaseCurrency - " & BaseCurrency & " "
                DirectCast(mRepObj.m_Report.ReportDefinition.Areas.Item("ReportHeaderArea1").Sections(0).ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
                DirectCast(mRepObj.m_Report.ReportDefinition.Areas.Item("ReportHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text = userid & " / " & terminalid
                mRepObj.m_Report.Database.Tables(0).SetDataSource(mrepds)
                blnData = True
                Return mRepObj.m_Report
            End If
        Catch ex As Exception
            ' Any failure, including a missing text object, is rethrown wrapped by LANVOVEXError
            ' with a context label and module name.
            Throw LANVOVEXError(ex, "GetPeriodWiseSanctionRep", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists per-account balances with the interest rate in force on mStartDate and their
    ''' Rate*Balance product, limited to the account type codes in strSelection. Leaving
    ''' strSelection at its default of "" makes ToCodeList throw, and the Catch wraps that error.
    ''' </summary>
    Public Function GEtOutstandingBalProduct(ByRef blnData As Boolean, ByVal pCurr As String, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal mStartDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal StrTitle As String, ByVal pIsBorrowerType As Boolean, Optional ByVal strSelection As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mrepds As New DataTable
        Dim mRepObj As New clsCallReport
        Dim mSQLStr As String = String.Empty
        Dim CurrencySelectionCriteria As String
        Dim strTitle2 As String = ""
        Dim borrowertype As String = ""
        Try
            ' For "ALL" the criteria variable is never assigned; a Nothing string concatenates as
            ' empty, so no currency filter is added. Quotes are doubled so a code such as O'X
            ' stays one SQL literal.
            If pCurr <> "ALL" Then
                CurrencySelectionCriteria = " and a.CurrencyCode = '" & pCurr.Replace("'", "''") & "'"
            End If

            If mRepObj.GetReport(10257, RptFileTypeEnum.RPTBankSpecific, True) = True Then


                ' When the start date is the working date, the current clear balance from
                ' accountmaster is used and accounts with zero opening balance are skipped.
                ' Otherwise the balance is taken from history.
                If mStartDate = mworkingdate Then
                    ' The outer query computes Product and a per-type OldActype, which is the
                    ' prefix before '-' of the smallest OldAcno among all accounts of that type.
                    ' Rate comes from the first ratetype 2 row whose period covers mStartDate;
                    ' accounts with interestinddr 9 get 0.
                    mSQLStr = "Select Code,Accountname,Balance,A.AcNo,Rate,Alphacode,Rate*Balance as Product,Rate as RateDisp," & _
                                    "OldActype=(select min(substring(iam1.OldAcno,1,charindex('-',iam1.OldAcno) - 1)) from accountmapping iam1 " & _
                    "where iam1.OldAcno=(select MIN(iam2.OldAcno) from accountmapping iam2, accounts a2 where a2.Actype=a.code and iam2.Acno=a2.acno)),AcOrder from " & _
                                   "(select Code,Accountname,  isnull(m.clearbalance,0) as Balance , " & _
                                    " a.AcNo,case when m.interestinddr <> 9 then (select top 1 rate1 from intratemaster where ratetype = 2 and acno = a.acno " & _
                                    " and startingdate <='" & GetDateStringForSQL(mStartDate, False) & "'  and endingdate >='" & GetDateStringForSQL(mStartDate, False) & "' order by startingdate )" & _
                                    " else 0 end as Rate, " & _
                                    " AlphaCode,0 as Product,substring(b.OldAcno,1,charindex('-',b.OldAcno) - 1) as OldActype,isnull(t.NoofAutomaticRenewal,0) as AcOrder from accounts a ,accounttype t,accountmaster m,accountmapping b " & _
                                    "where a.actype= t.code " & _
                                    " and m.acno = a.acno and a.acno = b.acno "
                    ' Borrower reports keep only types flagged isborrowertype 1; both cases
                    ' exclude borroweractype 990.
                    If pIsBorrowerType = True Then
                        mSQLStr = mSQLStr & " and isnull(isborrowertype,0) = 1  and isnull(borroweractype,0) <> 990 "
                    Else
                        mSQLStr = mSQLStr & " and isnull(isborrowertype,0) = 0 and isnull(borroweractype,0) <> 990 "
                    End If
                    mSQLStr = mSQLStr & " and t.code in (" & ToCodeList(strSelection) & ") "
                    mSQLStr = mSQLStr & CurrencySelectionCriteria & " and isnull(openingbalance,0) <> 0  ) a where balance <> 0"

                Else
                    ' Balance is the opening balance of the earliest balances row dated strictly
                    ' after mStartDate, which is the closing position on that date. Without such a
                    ' row it falls back to the account's openingbalance.
                    mSQLStr = "Select Code,Accountname,Balance,A.AcNo,Rate,Alphacode,Rate*Balance as Product,Rate as RateDisp," & _
                                    "OldActype=(select min(substring(iam1.OldAcno,1,charindex('-',iam1.OldAcno) - 1)) from accountmapping iam1 " & _
                    "where iam1.OldAcno=(select MIN(iam2.OldAcno) from accountmapping iam2, accounts a2 where a2.Actype=a.code and iam2.Acno=a2.acno)),AcOrder from " & _
                                   "(select Code,Accountname,  isnull((select top 1 openingbalance from balances where trndate >'" & mStartDate.ToString("dd-MMM-yyyy", System.Globalization.CultureInfo.InvariantCulture) & "' and acno = a.acno order by trndate),a.openingbalance) as Balance , " & _
                                    " a.AcNo,case when m.interestinddr <> 9 then (select top 1 rate1 from intratemaster where ratetype = 2 and acno = a.acno " & _
                                    " and startingdate <='" & GetDateStringForSQL(mStartDate, False) & "'  and endingdate >='" & GetDateStringForSQL(mStartDate, False) & "' order by startingdate )" & _
                                    " else 0 end as Rate, " & _
                                    " AlphaCode,0 as Product,substring(b.OldAcno,1,charindex('-',b.OldAcno) - 1) as OldActype,isnull(t.NoofAutomaticRenewal,0) as AcOrder from accounts a ,accounttype t , accountmapping b,accountmaster m " & _
                                    "where a.actype= t.code and a.acno =b.acno and m.acno = a.acno "
                    If pIsBorrowerType = True Then
                        mSQLStr = mSQLStr & " and isnull(isborrowertype,0) = 1 and isnull(borroweractype,0) <> 990 "
                    Else
                        ' Unlike the same-day branch, the non-borrower case here also drops types
                        ' whose borroweractype is 0 or null.
                        mSQLStr = mSQLStr & " and isnull(isborrowertype,0) = 0 and isnull(borroweractype,0) <> 0 and isnull(borroweractype,0) <> 990 "
                    End If
                    mSQLStr = mSQLStr & " and t.code in (" & ToCodeList(strSelection) & ") "
                    mSQLStr = mSQLStr & CurrencySelectionCriteria & " ) a where balance <> 0"
                End If


                mrepds = mRepObj.OpenDataTable(mSQLStr, mrepds, "", True)
            End If

            If mrepds.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                ' The bank name here is a fixed literal rather than gStrRepHeader, and the text
                ' objects are looked up on the whole report definition, not on one area.
                DirectCast(mRepObj.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = "Example Cooperative Lender"
                DirectCast(mRepObj.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = StrTitle
                mRepObj.m_Report.Database.Tables(0).SetDataSource(mrepds)
                blnData = True
                Return mRepObj.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOutstandingBalProduct", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Parses each comma-separated item as a Long and rejoins the results, so only integers reach
    ''' the IN list. For example, " 12, 7,003" becomes "12,7,3". An empty item or a non-number
    ''' throws FormatException, and a value beyond Long's range throws OverflowException.
    ''' </summary>
    Private Function ToCodeList(ByVal pList As String) As String
        Dim mItems() As String = pList.Split(","c)
        For i As Integer = 0 To mItems.Length - 1
            mItems(i) = Long.Parse(mItems(i).Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", mItems)
    End Function

    ''' <summary>
    ''' Lists vouchers posted on iTrnDate for accounts sAcNo through eAcNo inclusive, excluding rows
    ''' with status 1. Credits are CrDr 3 or less and debits are CrDr 4 or more.
    ''' </summary>
    Public Function GetPrintForMultipleVoucher(ByRef blnData As Boolean, ByVal iTrnDate As Date, ByVal sAcNo As Long, ByVal eAcNo As Long, _
                                               ByVal iVoucherType As Short, ByVal iWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer, ByVal pRptType As Short) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mRepObj As clsCallReport
        Dim mRepDS As DataTable
        Try
            Dim mStr As String
            Dim VTrn As String = "DailyTransactions"
            ' Transactions for the working date live in DailyTransactions. Earlier dates are read
            ' from a monthly table named "Trn" plus GetMonthName of the month plus the four-digit
            ' year.
            If iWorkingDate <> iTrnDate Then
                VTrn = "Trn" & GetMonthName(iTrnDate.Month, True) & iTrnDate.Year
            End If
            mStr = " Select A.Name As AccountName, A.AcNo, DT.CrDr, DT.Amount, DT.Particulars, " & _
                      " Case When DT.CrDr <=3 Then 'Credit' Else 'Debit' End CreditDebit, DT.ChequeNumber " & _
                      " From Accounts A, " & VTrn & " DT " & _
                      " Where A.AcNo = DT.AcNo  And DT.TrnDate = '" & GetDateStringForSQL(iTrnDate, False) & "' And " & GetIsNullForSQL() & "(DT.Status,0) <> 1 " & _
                      " And A.AcNo Between " & sAcNo & " And " & eAcNo
            ' iVoucherType 1 keeps credits only and 2 keeps debits only; any other value keeps
            ' both.
            If iVoucherType = 1 Then
                mStr = mStr & " And DT.CrDr <= 3 "
            ElseIf iVoucherType = 2 Then
                mStr = mStr & " And DT.CrDr >= 4 "
            End If
            ' pRptType 1 keeps every row of any batch that has a manual voucher in the account
            ' range on that date, so the other legs of those batches print too. Values other than
            ' 0 or 1 add no filter.
            If pRptType = 0 Then
                '0 : For Computerised Voucher Print
                mStr = mStr & " and DT.VoucherTakenFrom=" & VoucherTypeEnum.Computerised
            ElseIf pRptType = 1 Then
                mStr = mStr & " and DT.TDBatchNumber in " & _
                                " (Select TDBatchNumber from " & VTrn & " where TrnDate = '" & GetDateStringForSQL(iTrnDate, False) & "' " & _
                                " And VoucherTakenFrom=" & VoucherTypeEnum.Manual & " And " & GetIsNullForSQL() & "(Status,0) <> 1 " & _
                                " And AcNo Between " & sAcNo & " And " & eAcNo & " )"
            End If
            mStr = mStr & " Order By DT.CrDr, DT.AcNo  " ''11/03/2009, sorting crdr wise then account 
            ' The data is fetched before the template is loaded, so an empty result returns
            ' without loading a report.
            mRepDS = OpenDataTable(mStr, "", True)
            If mRepDS.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            mRepObj = New clsCallReport
            If mRepObj.GetReport(13357, RptFileTypeEnum.RPTRDLC, True) Then
                mRepObj.m_Report.Database.Tables(0).SetDataSource(mRepDS)
                ' A template lacking these text objects still yields a report; the lookup errors
                ' are discarded.
                Try
                    DirectCast(mRepObj.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
                    DirectCast(mRepObj.m_Report.ReportDefinition.ReportObjects.Item("txtTrnDate"), TextObject).Text = iTrnDate.ToString("dd/MM/yyyy")
                Catch ex As Exception
                End Try
                blnData = True
                Return mRepObj.m_Report
            Else
                blnData = False
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GLPLFinalHeadMappingReport", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns the service tax plus add-ons for the charge pInOutComm_Chg, using the first pattern
    ''' row whose ValidTo is on or after pWorkingDate and whose FromRS..ToRS band contains the
    ''' charge. The tax is 0 when no row matches, the matching row has a zero percentage, or no
    ''' pattern exists. pServiceTaxApplicable is always set True.
    ''' </summary>
    Public Function GetServicetaxNew(ByVal mTaxCode As Short, ByVal mTaxPatcode As Short, ByVal pRetPLAcno As Double, _
                                     ByVal pWorkingDate As Object, ByVal pInOutComm_Chg As Decimal, ByRef pOutSTaxVoucherInfo As String, _
                                     Optional ByRef pServiceTaxApplicable As Boolean = False, Optional ByVal lockerTrn As Short = 0, Optional ByVal mForReceivable As Boolean = False, Optional ByVal pSTaxAmt As Decimal = 0) As Decimal
        Try
            Dim pInServiceTaxAmt As Decimal = 0
            Dim pOutServiceTaxAmtDr As Decimal = 0
            Dim pOutServiceTaxAmt As Decimal = 0
            Dim pOutPLAcno As Double = 0

            Dim ptaxrate As Single = 0
            Dim ptaxexm As Single = 0
            Dim ptaxround As Decimal = 0
            Dim pTaxFlat As Decimal = 0
            Dim pTaxPercent As Single = 0
            Dim mStaxColl As DataTable
            Dim mTaxPatBal As DataTable
            Dim mRow As DataRow
            Dim mRow_STaxAddOns As DataRow
            pOutServiceTaxAmt = 0
            pOutServiceTaxAmtDr = 0
            pOutSTaxVoucherInfo = ""
            pServiceTaxApplicable = True
            Dim objTaxPats As New dSTaxPatterns
            mTaxPatBal = objTaxPats.GetListByTaxCode_PatternCode(mTaxCode, mTaxPatcode)
            ' Leaving here returns the Decimal default of 0; the Finally block still runs on the
            ' empty voucher string.
            If mTaxPatBal.Rows.Count = 0 Then Exit Function
            For Each mRow In mTaxPatBal.Rows
                If IsDBNull(mRow("ValidTo")) = False Then
                    If mRow("ValidTo") >= pWorkingDate Then
                        If mRow("ToRS") >= pInOutComm_Chg And mRow("FromRS") <= pInOutComm_Chg Then
                            pTaxFlat = IIf(IsDBNull(mRow.Item("Flat")) = True, 0, mRow.Item("Flat"))
                            pTaxPercent = IIf(IsDBNull(mRow.Item("Percentage")) = True, 0, mRow.Item("Percentage"))
                            ptaxround = IIf(IsDBNull(mRow.Item("Round")) = True, 0, mRow.Item("Round"))
                            ptaxexm = IIf(IsDBNull(mRow.Item("Exemption")) = True, 0, mRow.Item("Exemption"))
                            ' A positive flat amount overrides the percentage. Otherwise, for a
                            ' charge of 1000 at 12 percent the tax is 120, and a 50 percent
                            ' exemption then lowers it to 60.
                            If pTaxFlat > 0 Then
                                pInServiceTaxAmt = pTaxFlat
                            ElseIf pTaxPercent = 0 Then
                                pOutServiceTaxAmt = 0
                                pOutServiceTaxAmtDr = 0
                                Exit Function
                            Else
                                pInServiceTaxAmt = pInOutComm_Chg * pTaxPercent / 100
                            End If
                            If ptaxexm > 0 Then pInServiceTaxAmt = pInServiceTaxAmt - (pInServiceTaxAmt * ptaxexm / 100)
                            '------------Change For Locker------------
                            '------------Change For Locker------------
                            If lockerTrn = 1 AndAlso getBankNature() = 10 AndAlso pSTaxAmt > 0 Then
                                pInServiceTaxAmt = pSTaxAmt
                            End If
                            '------------Change For Locker------------
                            '------------Change For Locker------------
                            pOutServiceTaxAmt = pInServiceTaxAmt
                            If lockerTrn <> 1 OrElse getBankNature() <> 10 Then
                                ' pInOutComm_Chg is ByVal, so this net-of-tax charge is used only
                                ' for the placeholder that the Finally block replaces.
                                pInOutComm_Chg = pInOutComm_Chg - pInServiceTaxAmt
                            End If
                            ' Records are separated by "|" and fields by "^". The first record
                            ' carries the ¥ placeholder, later replaced by the remaining charge,
                            ' and pRetPLAcno.
                            pOutSTaxVoucherInfo = 0 & "^" & 0 & "^" & 0 & "^¥^" & 0 & "^" & pRetPLAcno & "|"
                            ' The main tax record is rounded when the pattern's Round is positive.
                            ' Its GL field is still 0 here because pOutPLAcno is set only for
                            ' add-ons.
                            pOutSTaxVoucherInfo = pOutSTaxVoucherInfo & mRow.Item("TaxCode") & "^" & mRow.Item("TaxPatCode") & "^" & 0 & "^" & IIf(ptaxround > 0, System.Math.Round(pInServiceTaxAmt), pInServiceTaxAmt) & "^" & pOutPLAcno & "^" & pRetPLAcno & "|"

                            Dim objTaxAddOn As New dSTaxAddOns
                            Dim dtTaxAddOns As DataTable
                            dtTaxAddOns = objTaxAddOn.GetListByTax_PatternCode(mTaxCode, mTaxPatcode)
                            If dtTaxAddOns.Rows.Count <> 0 Then
                                Dim pAddOnAmount As Decimal
                                Dim pAddOnRate As Single
                                Dim pAddOnExempt As Single
                                For Each mRow_STaxAddOns In dtTaxAddOns.Rows
                                    pAddOnAmount = 0
                                    pAddOnRate = IIf(IsDBNull(mRow_STaxAddOns.Item("Rate")) = True, 0, mRow_STaxAddOns.Item("Rate"))
                                    pAddOnExempt = IIf(IsDBNull(mRow_STaxAddOns.Item("Exemption")) = True, 0, mRow_STaxAddOns.Item("Exemption"))
                                    If pAddOnRate > 0 Then
                                        ' Each add-on is a percentage of the main tax. For a tax
                                        ' of 120 and a rate of 2, 2.4 is added to the total and
                                        ' taken off the charge, which is floored at 0.
                                        pOutServiceTaxAmt = pOutServiceTaxAmt + (pInServiceTaxAmt * pAddOnRate / 100)
                                        pAddOnAmount = pInServiceTaxAmt * pAddOnRate / 100
                                        pInOutComm_Chg = pInOutComm_Chg - pAddOnAmount
                                        If pInOutComm_Chg < 0 Then pInOutComm_Chg = 0
                                    End If
                                    ' Exemption scales back the add-on in the total and in its
                                    ' record, but the charge keeps the full deduction. With a 50
                                    ' percent exemption, the total becomes 121.2 and the charge
                                    ' from 1000 becomes 877.6.
                                    If pAddOnExempt > 0 And pAddOnRate > 0 Then
                                        pOutServiceTaxAmt = pOutServiceTaxAmt - (pInServiceTaxAmt * pAddOnRate / 100 * pAddOnExempt / 100)
                                        pAddOnAmount = pAddOnAmount - (pInServiceTaxAmt * pAddOnRate / 100 * pAddOnExempt / 100)
                                    End If
                                    ' Only add-ons with a positive net amount get a record. Their
                                    ' GL account is RecGlAcNo for receivables and GlAcNo
                                    ' otherwise, with null mapped to 0.
                                    If pAddOnAmount > 0 Then
                                        If mForReceivable = True Then
                                            pOutPLAcno = IIf(IsDBNull(mRow_STaxAddOns.Item("RecGlAcNo")) = True, 0, mRow_STaxAddOns.Item("RecGlAcNo"))
                                        Else
                                            pOutPLAcno = IIf(IsDBNull(mRow_STaxAddOns.Item("GlAcNo")) = True, 0, mRow_STaxAddOns.Item("GlAcNo"))
                                        End If
                                        pOutSTaxVoucherInfo = pOutSTaxVoucherInfo & mRow_STaxAddOns.Item("TaxAddONItemCode") & "^" & mTaxPatcode & "^" & 0 & "^" & pAddOnAmount & "^" & pOutPLAcno & "^" & pRetPLAcno & "|"
                                    End If
                                Next
                            End If
                            ' Math.Round on a Decimal rounds halves to even, so 120.5 becomes 120.
                            ' The add-on records stay unrounded.
                            If ptaxround > 0 Then pOutServiceTaxAmt = System.Math.Round(pOutServiceTaxAmt)
                            ' Jumping out after the first matching row means later rows in the
                            ' pattern are never considered.
                            GoTo ExitLine
                        End If
                    End If
                End If
            Next
ExitLine:
            Return pOutServiceTaxAmt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetServicetaxNew", g_modName, True)
        Finally
            ' Runs on every exit, including errors, so the ¥ placeholder always receives the
            ' charge left after the tax and add-on deductions, as text.
            pOutSTaxVoucherInfo = Replace(pOutSTaxVoucherInfo, "¥", pInOutComm_Chg)
        End Try
    End Function

End Class
