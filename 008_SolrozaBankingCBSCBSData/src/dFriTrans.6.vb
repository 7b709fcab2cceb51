' Records foreign-currency purchase and sale rows, matches sales against open purchases to work
' out realised gain or loss, and reads data for period-end jobs: forex voucher posting, unclaimed
' accounts, bad-debt provision and GL revaluation date checks. GetRealisedGainLoss loads unlinked
' sales and open purchases, consumes purchase balances in IsBoxBalance then Auto order, records
' each allocation through AddMappingRow, saves purchases, sales and mappings in that order, then
' copies the still-open purchases into CurrPurPosition for the working date. With Option Strict
' Off, column values read as Object are converted implicitly, and the arithmetic and comparisons
' on them rely on that.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Partial Public Class dFriTrans
    Inherits DataCommon

    ''' <summary>
    ''' Builds one row in dt, which may be a purchase or a sales table, and adds it. BalAmount
    ''' starts at the full Amount so that GetRealisedGainLoss can later consume it, except under FX
    ''' policy 2, where the row gets a ProfitLoss at once and BalAmount 0.
    ''' </summary>
    Private Sub AddRow(ByRef dt As DataTable, ByVal pDailyAuto As Integer, ByVal pTrnDate As Object, ByVal pBranchCode As Integer, _
                       ByVal pTransactionCode As Integer, ByVal pTDBatchNumber As Integer, ByVal pScrollID As Integer, _
                       ByVal pCrDr As Integer, ByVal pCurrencyCode As String, ByVal pAmount As Double, _
                       ByVal pRate As Double, ByVal pToCurrency As String, ByVal pToRate As Double, _
                       ByVal pToAmount As Double, ByVal IsCurrencyConverstion As Boolean, ByVal pFxPolicyType As Integer, _
                       ByVal pNotRate As Double, ByVal pApplCableRateDate As Object, ByVal pBaseCurrencyCode As String)

        Dim dr As DataRow
        Try
            dr = dt.NewRow
            dr("DailyAuto") = pDailyAuto
            dr("TrnDate") = pTrnDate
            dr("BranchCode") = pBranchCode
            dr("TransactionCode") = pTransactionCode
            dr("TDBatchNumber") = pTDBatchNumber
            dr("ScrollID") = pScrollID
            dr("CrDr") = pCrDr
            dr("CurrencyCode") = pCurrencyCode
            dr("Amount") = pAmount

            If pFxPolicyType = 2 Then
                ' FormatNumber rounds to 2 decimals and may insert grouping commas, e.g. 1234.567
                ' gives "1,234.57". Stripping the commas leaves "1234.57", which the column
                ' converts. Only the stored rate is rounded; the ProfitLoss formulas below still
                ' use the unrounded pRate.
                dr("Rate") = FormatNumber(pRate, 2).Replace(",", "")
                dr("ToRate") = FormatNumber(pToRate, 2).Replace(",", "")
            Else
                dr("Rate") = pRate
                dr("ToRate") = pToRate
            End If

            dr("BalAmount") = pAmount
            dr("ToCurrency") = pToCurrency

            ' When the target currency is not the base currency, the caller's ToAmount is replaced
            ' by Amount times Rate rounded to 2 places, e.g. 100 at 1.5 gives 150.00. The
            ' ProfitLoss formulas below then use this value.
            If pBaseCurrencyCode.Trim.ToUpper <> pToCurrency.Trim.ToUpper Then
                pToAmount = FormatNumber(pAmount * pRate, 2).Replace(",", "")
            End If
            dr("ToAmount") = pToAmount
            dr("Remarks") = IIf(IsCurrencyConverstion, "Currency Conversion", "Cross Currency")
            ' These columns are filled only if dt has them, so the same routine works for tables
            ' with different schemas.
            If dt.Columns.Contains("BaseBalance") Then
                dr("RefAuto") = ""
                dr("ProfitLoss") = 0
                dr("BaseBalance") = 0
                dr("VoucherPosting") = 0
            End If
            If dt.Columns.Contains("IsBoxBalance") Then
                dr("IsBoxBalance") = 0
            End If

            ' Only on Oracle is Auto assigned here, taken from SEQ_CURRENCYPURCHASE whatever table
            ' dt is.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                dr("Auto") = GetNextSequenceValue("SEQ_CURRENCYPURCHASE")
            End If

            If pFxPolicyType = 2 Then
                dr("NotRate") = pNotRate
                If dt.TableName.Trim.ToUpper = "CURRENCYPURCHASE" Then
                    ' Purchase gain is the margin between NotRate and Rate plus any ToAmount above
                    ' Amount times Rate. Example: Amount 100, Rate 1.50, NotRate 1.55, ToAmount
                    ' 152 (base equals target currency) gives 100*0.05 + (152-150) = 7.00.
                    dr("ProfitLoss") = FormatNumber(pAmount * (pNotRate - pRate) + (pToAmount - pAmount * pRate), 2).Replace(",", "")
                ElseIf dt.TableName.Trim.ToUpper = "CURRENCYSALES" Then
                    ' Sales mirror the purchase formula. Example: Amount 100, Rate 1.55, NotRate
                    ' 1.50, ToAmount 150 gives 100*0.05 + (155-150) = 10.00.
                    dr("ProfitLoss") = FormatNumber(pAmount * (pRate - pNotRate) + (pAmount * pRate - pToAmount), 2).Replace(",", "")
                End If
                dr("VoucherPosting") = 0
                ' A zero BalAmount keeps policy-2 rows out of the BalAmount > 0 pool that
                ' GetRealisedGainLoss matches against. A VoucherPosting of 0 leaves them for
                ' GetrealizedForexBalance to pick up.
                dr("BalAmount") = 0
                ' A value that cannot be cast to DateTime throws here, and the Catch rethrows it
                ' through LANVOVEXError.
                dr("ApplCableRateDate") = CType(pApplCableRateDate, DateTime)
            End If

            dt.Rows.Add(dr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRow", gModuleName, True)
        Finally
            dr = Nothing
        End Try
    End Sub

    '----------------------------------------------------
    ''' <summary>
    ''' 'This function is used by Realised Forex Balance
    ''' </summary>
    Public Function GetRealisedGainLoss(ByVal pWorkingDate As Object, ByRef objErrorMessage As String) As Boolean
        ' Returns True on success; every failure is rethrown, so False is never returned. A sale
        ' is matched only if its branch's open balance for that currency, plus the box balance of
        ' all branches for that currency, covers its Amount. Example: sale 300 at 1.60 against A
        ' (bal 100 at 1.50) then B (bal 250 at 1.55). A is used up, adding 100*0.10 = 10. B drops
        ' to 50, adding 200*0.05 = 10. RefAuto becomes "A^B", ProfitLoss 20, BaseBalance
        ' 300*1.60+20 = 500.
        Dim pQuery As String
        Dim dtCitySales As New DataTable
        Dim dtCurrencyPurchase As New DataTable
        Dim dtCurrencyPurSaleMapping As New DataTable
        Dim PurchaseSortCriteria As String = ""
        Dim drNew() As DataRow

        Dim drPurchase As DataRow
        Dim bRet As Boolean
        Dim dProfitLoss As Double
        Dim sRefNo As String

        Dim dBalSalesAmount As Double = 0

        Dim bIsAdjBoxBalOnDaily As Boolean = False
        Dim dBoxBal, dCurBalance As Object
        Dim lNextSeqNo As Long

        Try
            SaveErrorLog1("1 >>  GetRealisedGainLoss")

            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                ' Selects only sales not yet linked to purchases, where RefAuto is null or empty.
                ' The Oracle form compares with a space because Oracle stores an empty string as
                ' null.
                pQuery = "select * from CURRENCYSALES  where " & GetIsNullForSQL() & "(cast(RefAuto as varchar),'') = '' order by auto"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                pQuery = "select * from CURRENCYSALES  where " & GetIsNullForSQL() & "(cast(RefAuto as varchar2(10)),' ') = ' ' order by auto"
            End If
            dtCitySales = OpenDataTable(pQuery, "CURRENCYSALES", True)
            dtCitySales.TableName = "CURRENCYSALES"

            SaveErrorLog1("2 >>  start fx policy parameter")

            pQuery = "SELECT " & GetIsNullForSQL() & "(AdjBoxBalOnDaily,0) as AdjBoxBalOnDaily FROM fxpolicyparameter"
            ' When this parameter is set, a sale may only consume purchases dated on or before the
            ' sale.
            bIsAdjBoxBalOnDaily = CBool(ExecuteScalar(pQuery, True))

            SaveErrorLog1("3 >>  check box balance")

            If dtCitySales Is Nothing = False AndAlso dtCitySales.Rows.Count > 0 Then
                ' The same IsBoxBalance, Auto order is used for every Select below, so branch
                ' purchases are used oldest first and box-balance rows come last.
                pQuery = "select * from currencypurchase  where " & GetIsNullForSQL() & "(BalAmount,0) > 0 order by IsBoxBalance,auto"
                dtCurrencyPurchase = OpenDataTable(pQuery, "currencypurchase", True)
                dtCurrencyPurchase.TableName = "currencypurchase"

                SaveErrorLog1("4 >> " & dtCurrencyPurchase.Rows.Count.ToString)

                'get the structure of table
                pQuery = "SELECT * FROM CurrencyPurSaleMapping where 1 = 2"
                ' The 1 = 2 filter returns no rows but gives the mapping table its schema, so
                ' AddMappingRow can add new rows.
                dtCurrencyPurSaleMapping = OpenDataTable(pQuery, "CurrencyPurSaleMapping", True)
                dtCurrencyPurSaleMapping.TableName = "CurrencyPurSaleMapping"

                SaveErrorLog1("4 >> ")

                For i As Integer = 0 To dtCitySales.Rows.Count - 1
                    SaveErrorLog1("5 >> ")

                    dProfitLoss = 0
                    sRefNo = ""
                    ' These are reset per sale; a GoTo re-entry skips this point and keeps the
                    ' leftover amount.
                    dBalSalesAmount = 0

                    ' The date condition is compared inside the DataTable filter against the
                    ' sale's TrnDate rendered as text.
                    PurchaseSortCriteria = "BranchCode = " & dtCitySales.Rows(i)("BranchCode") & " " & " and CurrencyCode = '" & dtCitySales.Rows(i)("CurrencyCode") & "' " & " and BalAmount > 0 "
                    If bIsAdjBoxBalOnDaily Then
                        PurchaseSortCriteria = PurchaseSortCriteria & " and TrnDate <= '" & dtCitySales.Rows(i)("TrnDate") & "'"
                    End If

                    ' Compute returns DBNull when no rows match; the IsNumeric checks turn that
                    ' into 0.
                    dBoxBal = dtCurrencyPurchase.Compute("Sum(BalAmount)", PurchaseSortCriteria & " " & " and IsBoxBalance = 0 ")
                    ' Box balance is pooled across every branch; only the currency is filtered.
                    dCurBalance = dtCurrencyPurchase.Compute("Sum(BalAmount)", "CurrencyCode = '" & dtCitySales.Rows(i)("CurrencyCode") & "' " & " and BalAmount > 0 " & " and IsBoxBalance = 1")
                    dBoxBal = IIf(IsNumeric(dBoxBal) = False, 0, dBoxBal)
                    dCurBalance = IIf(IsNumeric(dCurBalance) = False, 0, dCurBalance)

                    'get how the row is selected
                    drNew = dtCurrencyPurchase.Select(PurchaseSortCriteria, "IsBoxBalance,Auto")
                    If drNew.Length = 0 Then
' Jumped to from below when branch purchases did not cover the sale. The pool is reselected as
' box-balance rows of the same currency from any branch.
SelectBoxBalance:
                        drNew = dtCurrencyPurchase.Select("CurrencyCode = '" & dtCitySales.Rows(i)("CurrencyCode") & "' " & " and BalAmount > 0 " & " and IsBoxBalance = 1", "IsBoxBalance,Auto")
                    End If


                    ' Only on the first pass is dBalSalesAmount 0, so it is loaded with the sale
                    ' Amount then. After a GoTo it holds the unmatched remainder.
                    If dBalSalesAmount = 0 Then dBalSalesAmount = dtCitySales.Rows(i)("Amount")

                    ' A sale whose coverable balance is short is skipped entirely, leaving RefAuto
                    ' empty so a later run picks it up again.
                    If dBoxBal + dCurBalance < dBalSalesAmount Then Continue For

                    For Each drPurchase In drNew
                        SaveErrorLog1("6 >> " & drPurchase("Auto").ToString)
                        drPurchase.BeginEdit()
                        sRefNo = sRefNo & drPurchase("Auto").ToString & "^"
                        ' Equal amounts consume both sides and stop. A larger sale consumes this
                        ' purchase and moves to the next one. A smaller sale reduces this
                        ' purchase's balance and stops. Each branch adds the matched amount times
                        ' (sale rate minus purchase rate) and writes one mapping row.
                        If dBalSalesAmount - drPurchase("BalAmount") = 0 Then
                            dProfitLoss = dProfitLoss + (dBalSalesAmount * (dtCitySales.Rows(i)("Rate") - drPurchase("Rate")))
                            'Assign record to the Mapping Table 
                            Call AddMappingRow(dtCurrencyPurSaleMapping, drPurchase("Auto"), dtCitySales.Rows(i)("Auto"), dBalSalesAmount, dBalSalesAmount, drPurchase("Rate"), dtCitySales.Rows(i)("Rate"))
                            drPurchase("BalAmount") = 0
                            dBalSalesAmount = 0
                            drPurchase.EndEdit()
                            Exit For
                        ElseIf dBalSalesAmount - drPurchase("BalAmount") > 0 Then
                            dBalSalesAmount = dBalSalesAmount - drPurchase("BalAmount")
                            dProfitLoss = dProfitLoss + (drPurchase("BalAmount") * (dtCitySales.Rows(i)("Rate") - drPurchase("Rate")))
                            Call AddMappingRow(dtCurrencyPurSaleMapping, drPurchase("Auto"), dtCitySales.Rows(i)("Auto"), drPurchase("BalAmount"), drPurchase("BalAmount"), drPurchase("Rate"), dtCitySales.Rows(i)("Rate"))
                            drPurchase("BalAmount") = 0
                            drPurchase.EndEdit()
                        ElseIf dBalSalesAmount - drPurchase("BalAmount") < 0 Then
                            drPurchase("BalAmount") -= dBalSalesAmount
                            dProfitLoss = dProfitLoss + (dBalSalesAmount * (dtCitySales.Rows(i)("Rate") - drPurchase("Rate")))
                            Call AddMappingRow(dtCurrencyPurSaleMapping, drPurchase("Auto"), dtCitySales.Rows(i)("Auto"), dBalSalesAmount, dBalSalesAmount, drPurchase("Rate"), dtCitySales.Rows(i)("Rate"))
                            dBalSalesAmount = 0
                            drPurchase.EndEdit()
                            Exit For
                        End If
                    Next

                    ' A remaining amount sends control back to reselect box-balance rows, with the
                    ' sufficiency check evaluated again.
                    If dBalSalesAmount > 0 Then GoTo SelectBoxBalance

                    If drNew.Length > 0 Then
                        ' Drops the trailing "^" separator from the purchase Auto list.
                        dtCitySales.Rows(i)("RefAuto") = Left(sRefNo, sRefNo.Length - 1)
                        dtCitySales.Rows(i)("ProfitLoss") = CDbl(FormatNumber(dProfitLoss, 2).Replace(",", ""))
                        ' BaseBalance is the sale valued at its own rate plus the rounded realised
                        ' gain.
                        dtCitySales.Rows(i)("BaseBalance") = (dtCitySales.Rows(i)("Amount") * dtCitySales.Rows(i)("Rate")) + CDbl(FormatNumber(dProfitLoss, 2).Replace(",", ""))
                    End If
                Next i
                SaveErrorLog1("7 >> Start Updating Purchase Table")
                ' Purchases are saved before sales and mappings so the reduced balances are stored
                ' first.
                Call UpdateDataTable(dtCurrencyPurchase)

                SaveErrorLog1("8 >> Start Updating Sales Table")
                Call UpdateDataTable(dtCitySales)

                SaveErrorLog1("9 >> Start Updating Mapping Table")
                Call UpdateDataTable(dtCurrencyPurSaleMapping)

                objErrorMessage = ""

                SaveErrorLog1("11 >> Complete")
            Else
                objErrorMessage = "There is no Record to Process"
                SaveErrorLog1("12 >> No row")
            End If

            ' The CurrPurPosition snapshot is taken whether or not any sale was processed.
            lNextSeqNo = 0
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                pQuery = "select nvl(max(auto),0) from CurrPurPosition"
                ' Because the insert below gives explicit values, Oracle rows are numbered
                ' max(auto)+rownum.
                lNextSeqNo = ExecuteScalar(pQuery, True)
            End If

            SaveErrorLog1("10 >> Start CurrPurPosition")
            pQuery = "Insert into CurrPurPosition select "

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                pQuery = pQuery & " " & lNextSeqNo & "+ rownum, "
            End If

            ' The insert has no column list, so the select's column order, working date first,
            ' must match CurrPurPosition's column order.
            pQuery = pQuery & "'" & GetDateStringForSQL(pWorkingDate, False) & "',Auto as PurAtuo,DailyAuto,TrnDate,BranchCode," & _
              "  TransactionCode,TDBatchNumber,ScrollID,CrDr,CurrencyCode,Amount,Rate,BalAmount,IsBoxBalance,ToCurrency,ToRate,ToAmount,Remarks " & _
                      " from currencypurchase where " & GetIsNullForSQL() & "(BalAmount,0) > 0 order by Auto"
            Call ExecuteQuery(pQuery, True, 180)

            bRet = True

        Catch ex As Exception
            SaveErrorLog1("Error >> " & ex.Message.ToString)
            Throw LANVOVEXError(ex, "GetRealisedGainLoss", gModuleName, True)
        Finally

            dtCurrencyPurchase = Nothing
            dtCitySales = Nothing
            dtCurrencyPurSaleMapping = Nothing
        End Try
        Return bRet

    End Function
    '----------------------------------------------------

    Private Sub AddMappingRow(ByRef dt As DataTable, ByVal pPurAuto As Integer, ByVal pSalAuto As Integer, ByVal pPurAmount As Double, ByVal pSalAmount As Double,
                    ByVal pPurchaseRate As Double, ByVal pSalesRate As Double)
        Try
            ' Holds one allocation: a purchase Auto, a sale Auto, the amount moved (same on both
            ' sides) and both rates.
            Dim dr As DataRow = dt.NewRow

            dr("PurAuto") = pPurAuto
            dr("SalAuto") = pSalAuto
            dr("PurAmount") = pPurAmount
            dr("SalAmount") = pSalAmount
            dr("PurchaseRate") = pPurchaseRate
            dr("SalesRate") = pSalesRate
            dt.Rows.Add(dr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddPurSalesRow", gModuleName, True)
        End Try
    End Sub

    Public Function GetrealizedForexBalance(ByRef pFxPolicyType As String) As DataTable
        Dim returnTable As New DataTable
        Dim pQuery As String
        Try
            ' The policy is returned through the ByRef string. Comparing it with 2 relies on
            ' implicit conversion under Option Strict Off.
            pQuery = "SELECT " & GetIsNullForSQL() & "(FxPolicyType,0) FROM FxPolicyParameter"
            pFxPolicyType = ExecuteScalar(pQuery, True)

            If pFxPolicyType = 2 Then
                ' Policy 2 unions unposted purchase rows (Type 1) and sales rows (Type 2) that
                ' have a nonzero ProfitLoss, purchases first, each ordered by Auto. Other policies
                ' read sales only.
                pQuery = "select * from (  select " & pFxPolicyType & " as FxPolicyType,  1 as Type,Auto,branchcode,ProfitLoss,VoucherPosting, " & _
                            "  Amount,Rate,NotRate,TDBatchNumber,ScrollId  FROM CurrencyPurchase " & _
                            " where " & GetIsNullForSQL() & "(VoucherPosting, 0) = 0  and " & GetIsNullForSQL() & "(ProfitLoss,0) <> 0 " & _
                            " union all  select " & pFxPolicyType & " as FxPolicyType,  2 as Type,Auto,branchcode,ProfitLoss,VoucherPosting, " & _
                            " Amount,Rate,NotRate,TDBatchNumber,ScrollId " & _
                            " FROM CurrencySales " & _
                            " where " & GetIsNullForSQL() & "(VoucherPosting, 0) = 0 " & _
                            " and " & GetIsNullForSQL() & "(ProfitLoss,0) <> 0) tab order by type,auto "
            Else
                pQuery = "select * from currencysales  where " & GetIsNullForSQL() & "(VoucherPosting,0) = 0  and " & GetIsNullForSQL() & "(ProfitLoss,0) <> 0"
            End If

            ' The result table is named after this instance's TableName.
            returnTable = OpenDataTable(pQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetrealizedForexBalance", gModuleName, True)
        Finally
            pQuery = ""
        End Try
        Return returnTable
    End Function

    Public Sub UpdateSalesPurchaseVouchFlag(ByVal pQuery As String)
        Try
            ' Runs the caller's statement as given, with a 180-second timeout.
            Call ExecuteQuery(pQuery, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSalesPurchaseVouchFlag", gModuleName, True)
        End Try
    End Sub

    '----------------------------------------------------
    ''' <summary>
    ''' Use in unclaimed account
    ''' </summary>
    Public Function GetRecordsForUnclaimedAccounts(ByVal mWorkingDate As Object) As DataTable

        Dim returnTable As New DataTable
        Dim pQuery As String
        Try
            ' Picks accounts not at status 9 whose type has a nonzero npaactype that is itself an
            ' account type code, and a nonzero UnClaimedPeriod. The months since the last
            ' operation must reach that period. datediff(m, ...) counts month boundaries, so a
            ' last operation in January checked in July gives 6, which meets a period of 6.
            pQuery = "select a.*,t.npaactype ,b.Name as AccountName ," & _
                                "t.alphacode as AcType ,b.CurrencyCode from accountmaster a,accounttype t,accounts b " & _
                    " where a.acno = b.acno And t.code = b.actype And t.currencycode = b.currencycode And b.status <> 9 " & _
                    " and  t.npaactype <> 0 and t.npaactype in(select code from accounttype) " & _
                    " and t.UnClaimedPeriod <> 0 and  datediff(m,lastoperationdate,'" & _
                    CDate(mWorkingDate).ToString(SQLDATEFORMAT(False)) & "') >=t.UnClaimedPeriod "

            returnTable = OpenDataTable(pQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForUnclaimedAccounts", gModuleName, True)
        Finally
            pQuery = ""
        End Try
        Return returnTable

    End Function
    '----------------------------------------------------

    '----------------------------------------------------
    ''' <summary>
    ''' This function is used by Provision For Bad Debts
    ''' </summary>
    Public Function GetRecordsForProvisonOfBadDebts(ByVal mWorkingDate As Object) As DataTable

        Dim pQuery As String
        Dim returnTable As New DataTable
        Try
            ' The inner query totals only negative clear balances per branch, account type and
            ' currency. It joins loan type settings and that branch's parameters, including
            ' LastProvAmt, and keeps groups whose next provision date is on or before the working
            ' date.
            pQuery = "select a.*,c.LastProvAmt,b.* " & _
                    " from accounttypeloan b,(select a.branchcode,a.actype,a.currencycode,sum(clearbalance) as Balance" & _
                    " from accounts a,accountmaster b, accounttypeloan c" & _
                    " where a.acno=b.acno and a.status <> 9 and clearbalance < 0  and a.actype = c.actype" & _
                    " and a.currencycode= c.currencycode  group by a.actype,a.currencycode,a.branchcode) a ,accounttypebranchparameters c " & _
                    " where(a.actype = b.actype And a.currencycode = b.currencycode)  and a.actype = c.code" & _
                    " and a.currencycode= c.currencycode  and a.branchcode = c.branchcode  and nextprovdate <= '" & _
                    GetDateStringForSQL(CDate(mWorkingDate), False) & "' "

            returnTable = OpenDataTable(pQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForProvisonOfBadDebts", gModuleName, True)
        Finally
            pQuery = ""
        End Try
        Return returnTable
    End Function
    '----------------------------------------------------
    ''' <summary>
    ''' This function is used by GL Revaluation
    ''' </summary>
    Public Function ValidateGLRevaluationDate(ByVal pPreviousStartDate As Date, ByVal pStartDate As Date, ByVal pEndDate As Date, ByRef pErrorMessage As String) As Boolean
        Dim pQuery As String
        Dim bIsRegDate As Boolean = False 'Flag to check if regional date is applicable
        Dim pStartOfPreviousMonth As String
        Dim dtRegionDateMst As DataTable
        Dim pNewMonth As String

        pStartOfPreviousMonth = ""
        Try
            pQuery = "SELECT " & GetIsNullForSQL() & "(ShowSecondDate,0) as RegionDate FROM BankParameters"
            bIsRegDate = CBool(ExecuteScalar(pQuery, True))

            If Not bIsRegDate Then
                ' Calendar rule: the previous start is the first of a month. Start is exactly one
                ' month later. End is the last day of the start's month, e.g. the 30th for a
                ' 30-day month. Whole Date values are compared, so a time part also fails.
                If pPreviousStartDate <> DateSerial(pPreviousStartDate.Year, pPreviousStartDate.Month, 1) Then
                    pErrorMessage = "Previous Date Should be First Day Of Month : " & DateSerial(pPreviousStartDate.Year, pPreviousStartDate.Month, 1).ToString("dd/MM/yyyy")
                    Return False
                End If

                If pStartDate <> pPreviousStartDate.AddMonths(1) Then
                    pErrorMessage = "Start Date Should be : " & pPreviousStartDate.AddMonths(1).ToString("dd/MM/yyyy")
                    Return False
                End If
                If pEndDate <> DateSerial(pStartDate.Year, pStartDate.Month, Date.DaysInMonth(pStartDate.Year, pStartDate.Month)) Then
                    pErrorMessage = "End Date Should be : " & DateSerial(pStartDate.Year, pStartDate.Month, Date.DaysInMonth(pStartDate.Year, pStartDate.Month)).ToString("dd/MM/yyyy")
                    Return False
                End If
            End If

            If bIsRegDate Then
                ' Regional-calendar rule: the previous start's RegionDateMst row gives its
                ' regional day, month and year.
                pQuery = "Select * from RegionDateMst where EnglishDate = '" & GetDateStringForSQL(pPreviousStartDate, False) & "'"
                dtRegionDateMst = OpenDataTable(pQuery, "", True)

                ' Rows(0) assumes the previous start date exists in RegionDateMst. A missing
                ' row throws and is rethrown through LANVOVEXError. A non-numeric RegionDay is
                ' treated as 0 and fails the check.
                If IIf(Not IsNumeric(dtRegionDateMst.Rows(0)("RegionDay")), 0, dtRegionDateMst.Rows(0)("RegionDay")) <> 1 Then
                    pErrorMessage = "Previous Date Should be First Day Of Month"
                    Return False
                End If

                ' Builds the next regional month's first day as "year/MM/01". Month 12 rolls over
                ' to year+1 and month 01; month 4 of year Y gives "Y/05/01".
                If dtRegionDateMst.Rows(0)("RegionMonth") = 12 Then
                    pNewMonth = (Val(dtRegionDateMst.Rows(0)("RegionYear")) + 1).ToString & "/01/01"
                Else
                    pNewMonth = Val(dtRegionDateMst.Rows(0)("RegionYear")).ToString & "/" & (Val(dtRegionDateMst.Rows(0)("RegionMonth")) + 1).ToString("00") & "/01"
                End If

                ' GetRegionDateString must format dates the same way for this text comparison to
                ' succeed.
                If pNewMonth <> GetRegionDateString(pStartDate) Then
                    pErrorMessage = "Invalid First Date"
                    Return False
                End If

                ' Keeps "year/MM/" so that the LIKE below matches every day of that regional
                ' month.
                pStartOfPreviousMonth = pNewMonth.Split("/"c)(0) & "/" & pNewMonth.Split("/"c)(1) & "/"

                pQuery = "select max(EnglishDate) from RegionDateMst where regiondate like '" & pStartOfPreviousMonth & "%'"
                ' The end date must be the last English date within that regional month.
                If pEndDate <> ExecuteScalar(pQuery, True) Then
                    pErrorMessage = "Invalid First Date"
                    Return False
                End If

            End If


            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidateGLRevaluationDate", gModuleName, True)
        End Try
    End Function

End Class
