' Holds posting helpers for daily transactions: service tax logging, cross-currency conversion and
' voucher generation, loading a record for viewing, and teller GL entries. The voucher-generating
' methods fill the shared mvar fields of the current instance and then call InsertUpdateRecord, so
' each generated voucher replaces whatever transaction this object held before. Cross-currency
' work has two steps. CheckNostroAcExists first validates the nostro GL accounts of both
' currencies and appends any message to ErrorStr. GenCrossCurrencyVouchers then posts the nostro
' and exchange-difference legs as system-generated slave vouchers. Every method except
' ConvertAmtByNotionalRate wraps failures through LANVOVEXError with its own name and g_modName.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Writes one service tax log row per charge in ServiceTaxVoucherInfo. Returns True when there
    ''' is nothing to log. Any failure is rethrown through LANVOVEXError.
    ''' </summary>
    Private Function ApplyServiceTaxLog(ByVal pUpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            ' A denomination entry from the cashier also skips the delete of earlier log rows
            ' below, and it still reports success.
            If IsDenoEntryFromCashier Then
                Return True 'no need service tax log entry for deno entry
            End If
            Dim objsTaxApplyLog As New bSTaxApplyLog
            Dim objsTaxLogData As dSTaxApplyLog
            Dim strSTAP As Object
            Dim lngbtnCount As Short
            Dim lngicnt As Short = 0
            Dim strArrSTax As Object
            ' On a modification update, the log rows stored for this branch, reference number and
            ' date are deleted first. This runs before the empty check, so an edit that removes
            ' every charge still clears the old rows.
            If pUpdateMode = EnumClass.DataUpdateEnum.Update Then
                If TrnProcessType = TransProcessEnum.Modification Then
                    objsTaxLogData = New dSTaxApplyLog
                    objsTaxLogData.DeleteRecordsByRefNo_Date(mvarBranchCode, mvarAuto, mvarTrnDate)
                End If
            End If
            ' IsNullOrEmpty already covers the empty case, so the Trim check adds the
            ' whitespace-only value.
            If String.IsNullOrEmpty(ServiceTaxVoucherInfo) OrElse ServiceTaxVoucherInfo.Trim.Length = 0 Then
                Return True
            End If
            ' Charges are separated by '|'. Each charge's fields are separated by '^', in the
            ' order charge type, pattern, tax code, charge amount, ledger code and P&L account.
            strArrSTax = Split(ServiceTaxVoucherInfo, "|")
            ' The loop stops at UBound - 1, so the piece after the last '|' is never logged. For
            ' example, 'A|B|' splits into three pieces and logs A and B. A charge with fewer than
            ' six '^' fields fails on indexing and surfaces through the catch.
            For lngbtnCount = 0 To UBound(strArrSTax) - 1
                strSTAP = Split(strArrSTax(lngbtnCount), "^")
                ' One bSTaxApplyLog instance is reused, with every field reassigned before each
                ' insert. Amount, party account, terminal and operator come from the current
                ' transaction, not from the charge string.
                With objsTaxApplyLog
                    .BranchCode = mvarBranchCode
                    .RefDate = mvarTrnDate
                    .RefNo = mvarAuto
                    .Amount = mvarAmount
                    .ChargesType = Val(strSTAP(0))
                    .PatternNo = Val(strSTAP(1))
                    .TaxCode = Val(strSTAP(2))
                    ' Charges takes the raw text, while the other numeric fields go through Val,
                    ' which gives 0 for text that does not start with a number.
                    .Charges = strSTAP(3)
                    .LedgerCode = Val(strSTAP(4))
                    .PLAcNo = Val(strSTAP(5))
                    .PartyAcno = mvarAcNo
                    .TerminalID = mvarEntryNode
                    .OprRunDate = mvarEntryTime
                    .OprUserId = mvarOperator
                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                End With
            Next
            objsTaxLogData = Nothing
            objsTaxApplyLog = Nothing
            Return True
        Catch Excp As Exception
            Throw LANVOVEXError(Excp, "ApplyServiceTaxLog", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Converts pTransAmt from the transaction currency into the account currency and returns it
    ''' rounded. pouttransCCyRate, poutBuyRate and poutSellRate are both input and output. A
    ''' non-zero incoming cross rate is applied directly, and non-zero incoming buy or sell rates
    ''' override the currency-table rates. On return the three hold the rates actually used, and the
    ''' cross rate is written back when it was computed here.
    ''' </summary>
    Private Function GetTransAmtConverToAcCurrency(ByVal pTransAmt As Decimal, ByVal pBaseCurrency As String, ByVal pTransAmtCurrency As String, ByVal pAcCurrency As String, ByRef pouttransCCyRate As Decimal, ByVal pCrDr As Short, ByRef poutBuyRate As Decimal, ByRef poutSellRate As Decimal) As Decimal
        Try
            Dim objCurrency As New bCurrency
            Dim decbuyingRateTransCurr As Decimal
            Dim decSellingRateAcCurr As Decimal
            Dim dblAmtRoundOff As Double
            Dim decOrgTrnAmt As Decimal
            ' The caller's cross rate seeds the transaction-side rate. The currency table replaces
            ' it only when no rate was passed or the voucher comes from frmSNT. Because And does
            ' not short-circuit, GetRecord runs for the transaction currency in every case.
            decbuyingRateTransCurr = pouttransCCyRate
            If objCurrency.GetRecord(pTransAmtCurrency) = True And (pouttransCCyRate = 0 Or mvarVoucherTakenFrom = EnumClass.ModuleTypesEnum.frmSNT) Then
                ' Debit natures take the transaction currency's buying rate and credit natures its
                ' selling rate, with the transfer variants using the transfer rates. Any other
                ' nature keeps the seeded value.
                If pCrDr = TransactionNatureEnum.Debit Then
                    decbuyingRateTransCurr = objCurrency.BuyingRate
                ElseIf pCrDr = TransactionNatureEnum.TransferDebit Then
                    decbuyingRateTransCurr = objCurrency.TransferBuyingRate
                ElseIf pCrDr = TransactionNatureEnum.Credit Then
                    decbuyingRateTransCurr = objCurrency.SellingRate
                ElseIf pCrDr = TransactionNatureEnum.TransferCredit Then
                    decbuyingRateTransCurr = objCurrency.TransferSellingRate
                End If
            End If
            ' The same bCurrency object is reloaded with the account currency, whose rate is taken
            ' in the opposite direction. If this lookup fails, the account-side rate and the
            ' round-off stay 0, so the amount is left unconverted when no cross rate was passed.
            If objCurrency.GetRecord(pAcCurrency) = True Then
                'buy and sell rate direction is different for cross currency trn
                If pCrDr = TransactionNatureEnum.Debit Then
                    decSellingRateAcCurr = objCurrency.SellingRate
                ElseIf pCrDr = TransactionNatureEnum.TransferDebit Then
                    decSellingRateAcCurr = objCurrency.TransferSellingRate
                ElseIf pCrDr = TransactionNatureEnum.Credit Then
                    decSellingRateAcCurr = objCurrency.BuyingRate
                ElseIf pCrDr = TransactionNatureEnum.TransferCredit Then
                    decSellingRateAcCurr = objCurrency.TransferBuyingRate
                End If
                ' frmSNT vouchers round with the forex round-off setting; all others use the
                ' ordinary rate round-off.
                If mvarVoucherTakenFrom = EnumClass.ModuleTypesEnum.frmSNT Then
                    dblAmtRoundOff = objCurrency.ForexRateRoundOff
                Else
                    dblAmtRoundOff = objCurrency.RateRoundOff
                End If
            End If
            ' Caller-supplied rates win over the table. For natures below Credit, the buy rate
            ' replaces the transaction-side rate and the sell rate replaces the account-side rate.
            ' For the rest the roles swap, which mirrors the swap made when the rates are written
            ' back.
            If poutBuyRate <> 0 Then
                If pCrDr < TransactionNatureEnum.Credit Then
                    decbuyingRateTransCurr = poutBuyRate
                Else
                    decSellingRateAcCurr = poutBuyRate
                End If
            End If
            If poutSellRate <> 0 Then
                If pCrDr < TransactionNatureEnum.Credit Then
                    decSellingRateAcCurr = poutSellRate
                Else
                    decbuyingRateTransCurr = poutSellRate
                End If
            End If
            ' Debit-side natures return the transaction-side rate as buy and the account-side rate
            ' as sell; credit-side natures return them the other way round.
            If pCrDr <= TransactionNatureEnum.TransferDebit Then
                poutBuyRate = decbuyingRateTransCurr
                poutSellRate = decSellingRateAcCurr
            Else
                poutBuyRate = decSellingRateAcCurr
                poutSellRate = decbuyingRateTransCurr
            End If
            decOrgTrnAmt = pTransAmt
            ' With no cross rate, the amount is trans × transaction rate ÷ account rate, and the
            ' derived cross rate is returned: 100 at rates 80 and 40 gives 200 and a cross rate of
            ' 2. A zero account rate leaves the amount as passed and the cross rate at 0. With a
            ' cross rate of 1.5 passed in, 100 becomes 150, and the table rates affect only the
            ' returned buy and sell values.
            If pouttransCCyRate = 0 Then
                If decSellingRateAcCurr <> 0 Then
                    decOrgTrnAmt = (pTransAmt * decbuyingRateTransCurr) / decSellingRateAcCurr
                    pouttransCCyRate = (decbuyingRateTransCurr / decSellingRateAcCurr)
                End If
            Else
                decOrgTrnAmt = (pTransAmt * pouttransCCyRate)
            End If
            decOrgTrnAmt = AmountRoundOff(decOrgTrnAmt, dblAmtRoundOff, False) 'need to round off for correct account balance
            'during bo-sysdate mode cross ccy vchr generate so - changing increasing or decreasing account amount not possible
            'so holding debit origin curr amt as cr amt for foreign remittance same as frm forex remittance in cash primary form
            If mvarVoucherTakenFrom = EnumClass.ModuleTypesEnum.frmSNT AndAlso mvarCurrencyAmount > 0 Then
                decOrgTrnAmt = mvarCurrencyAmount
            End If

            Return decOrgTrnAmt
        Catch Excp As Exception
            Throw LANVOVEXError(Excp, "GetTransAmtConverToAcCurrency", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Plain multiplication with no rounding: 250 at a notional rate of 0.4 returns 100.
    ''' </summary>
    Private Function ConvertAmtByNotionalRate(ByVal pTrnAmt As Decimal, ByVal pNotRate As Decimal) As Decimal
        Return (pTrnAmt * pNotRate)
    End Function

    ''' <summary>
    ''' Returns True when both currencies have usable nostro GL accounts and False otherwise,
    ''' appending one '|'-terminated message to ErrorStr for the first problem found. Non-monetary
    ''' GL/PL accounts use the non-monetary nostro column and message set. Every other account,
    ''' including monetary GL/PL accounts, uses the ordinary nostro column.
    ''' </summary>
    Private Function CheckNostroAcExists(ByVal pstrAcCurrency As String, ByVal pstrTransCurrency As String, ByVal pAcNo As Long) As Boolean
        Try
            Dim blnNonMonetaryGLPL As Boolean
            Dim blnIssueFound As Boolean = True
            Dim lngNostroAcno As Double
            Dim lngTransCurrNostroAcno As Double

            ' blnNonMonetaryGLPL stays False unless pAcNo is a GL/PL account, so other accounts
            ' always use the ordinary nostro.
            If IsGLPLAccount(pAcNo) Then
                blnNonMonetaryGLPL = IsNonMoneytaryGLPLAccount(pAcNo)
            End If

            Dim objGLAccount As bAccounts
            Dim objCurrency As New bCurrency
            ' If a currency record is not found, its nostro number stays 0 and is reported the
            ' same way as a currency with no nostro configured.
            If objCurrency.GetRecord(pstrAcCurrency) Then
                lngNostroAcno = IIf(blnNonMonetaryGLPL = True, objCurrency.NonMonetaryNostroGLAc, objCurrency.NostroGLAcno)
            End If

            If objCurrency.GetRecord(pstrTransCurrency) Then
                lngTransCurrNostroAcno = IIf(blnNonMonetaryGLPL = True, objCurrency.NonMonetaryNostroGLAc, objCurrency.NostroGLAcno)
            End If

            ' The three zero cases are exclusive: only the account currency missing, only the
            ' transaction currency missing, or both missing. The last case produces a single
            ' message naming both currencies.
            If lngNostroAcno = 0 And lngTransCurrNostroAcno > 0 Then
                blnIssueFound = False
                If blnNonMonetaryGLPL Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0650"), pstrAcCurrency) & "|"
                Else
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0448"), pstrAcCurrency) & "|"
                End If
            ElseIf lngTransCurrNostroAcno = 0 And lngNostroAcno > 0 Then
                blnIssueFound = False
                If blnNonMonetaryGLPL Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0653"), pstrTransCurrency) & "|"
                Else
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0448"), pstrTransCurrency) & "|"
                End If
            ElseIf lngNostroAcno = 0 And lngTransCurrNostroAcno = 0 Then
                blnIssueFound = False
                If blnNonMonetaryGLPL Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0654"), pstrAcCurrency, pstrTransCurrency) & "|"
                Else
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0449"), pstrAcCurrency, pstrTransCurrency) & "|"
                End If
            Else
                ' When both nostros are configured, each must exist as an account record with base
                ' type BaseGroup; the account-currency nostro is checked first.
                If lngNostroAcno > 0 Then
                    objGLAccount = New bAccounts
                    If objGLAccount.GetOnlyAccountsRecord(lngNostroAcno) = False Then
                        blnIssueFound = False
                        If blnNonMonetaryGLPL Then
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0651"), pstrAcCurrency) & "|"
                        Else
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0450"), pstrAcCurrency) & "|"
                        End If

                    Else
                        If objGLAccount.BaseType <> BaseTypeEnum.BaseGroup Then
                            blnIssueFound = False
                            If blnNonMonetaryGLPL Then
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0652"), pstrAcCurrency) & "|"
                            Else
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0451"), pstrAcCurrency) & "|"
                            End If
                        End If
                    End If
                End If

                ' The transaction-currency nostro is checked only if the first one passed, so at
                ' most one message is appended per call.
                If blnIssueFound AndAlso lngTransCurrNostroAcno > 0 Then
                    objGLAccount = New bAccounts
                    If objGLAccount.GetOnlyAccountsRecord(lngTransCurrNostroAcno) = False Then
                        blnIssueFound = False
                        If blnNonMonetaryGLPL Then
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0651"), pstrTransCurrency) & "|"
                        Else
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0450"), pstrTransCurrency) & "|"
                        End If

                    Else
                        If objGLAccount.BaseType <> BaseTypeEnum.BaseGroup Then
                            blnIssueFound = False
                            If blnNonMonetaryGLPL Then
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0652"), pstrTransCurrency) & "|"
                            Else
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0451"), pstrTransCurrency) & "|"
                            End If
                        End If
                    End If
                End If
            End If
            objGLAccount = Nothing
            objCurrency = Nothing
            Return blnIssueFound
        Catch Excp As Exception
            Throw LANVOVEXError(Excp, "CheckNostroAcExists", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts the balancing legs of a cross-currency transaction on pAcno by reusing this instance's
    ''' fields. The legs are a transfer voucher on the account-currency nostro opposite to pCrDr, an
    ''' exchange-difference voucher on pAcno when the posted amount differs from pcrTrnAmt, and a
    ''' voucher on the transaction-currency nostro. Each leg is authorised, system generated, a
    ''' slave and inserted through InsertUpdateRecord, with progress reported via NotifyEventMsg.
    ''' </summary>
    Private Function GenCrossCurrencyVouchers(ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByVal pAcno As Long, ByVal pstrAcCurrencyCode As String, ByVal pCrDr As Short, ByVal pstrTrnCurrencyCode As String, ByVal pcrCurrencyAmt As Decimal, ByVal pcrTrnAmt As Decimal, ByVal pcrCurrencyRate As Decimal, ByVal plgScrollID As Integer, ByVal pintTrnType As Short, ByVal pintVchTp As Short, ByVal pintVchTakenFr As Short, ByVal pintAuthoNode As Short, ByVal plgSpr As Integer, ByVal pRecordNo As Integer, ByVal pTDBatchNo As Integer, ByRef poutlgNewTrfScrollID As Integer, Optional ByVal blnIsInterBranchCrossCurrency As Boolean = False, Optional ByVal lngOpr As Long = 0) As Boolean

        Try
            Dim blnNonMonetaryGLPL As Boolean
            Dim lngNostroAcno As Double
            Dim lngTransCurrNostroAcno As Double
            Dim blnIsUpdateSuccess As Boolean
            Dim lngAuto As Integer
            Dim lngScrollID As Integer
            ' Nostro selection follows the same rules as CheckNostroAcExists: the non-monetary
            ' column only for non-monetary GL/PL accounts, and 0 when a currency record is not
            ' found.
            If IsGLPLAccount(pAcno) Then
                blnNonMonetaryGLPL = IsNonMoneytaryGLPLAccount(pAcno)
            End If
            Dim objCurrency As New bCurrency
            If objCurrency.GetRecord(pstrAcCurrencyCode) Then
                lngNostroAcno = IIf(blnNonMonetaryGLPL = True, objCurrency.NonMonetaryNostroGLAc, objCurrency.NostroGLAcno)
            End If

            If objCurrency.GetRecord(pstrTrnCurrencyCode) Then
                lngTransCurrNostroAcno = IIf(blnNonMonetaryGLPL = True, objCurrency.NonMonetaryNostroGLAc, objCurrency.NostroGLAcno)
            End If

            ' Only the case where neither currency has a nostro stops generation here. The
            ' non-monetary case appends to ErrorStr, the other case raises a notification, and
            ' Exit Function returns the default False.
            If lngNostroAcno = 0 And lngTransCurrNostroAcno = 0 Then
                If blnNonMonetaryGLPL Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0654"), pstrAcCurrencyCode, pstrTrnCurrencyCode) & "|"
                Else
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0452"))
                End If
                Exit Function
            End If

            ' From here the branch, date, account and amount fields of this instance are
            ' overwritten, so any transaction it held before is replaced.
            mvarBranchCode = pBranchCode
            mvarTrnDate = pTrnDate

            mvarAcNo = lngNostroAcno

            ' The original amount is posted only when it is non-zero and an original buy or sell
            ' rate is present; otherwise pcrTrnAmt is used. For example, an original amount of 100
            ' with a buy rate set, against a pcrTrnAmt of 105, posts 100 and leaves a difference
            ' of 5.
            If mvarOrigAmount <> 0 Then
                If mvarOrigCurrencyBuyingRate > 0 OrElse mvarOrigCurrencySellingRate > 0 Then
                    mvarAmount = mvarOrigAmount
                Else
                    mvarAmount = pcrTrnAmt
                End If
            Else
                mvarAmount = pcrTrnAmt
            End If

            mvarCurrencyCode = pstrAcCurrencyCode
            mvarCurrencyAmount = mvarAmount
            mvarCurrencyRate = 1
            ' The nostro leg takes the opposite transfer nature to the customer leg: natures up to
            ' TransferDebit become TransferCredit, and all others become TransferDebit.
            If pCrDr <= TransactionNatureEnum.TransferDebit Then
                mvarCrDr = TransactionNatureEnum.TransferCredit
            Else
                mvarCrDr = TransactionNatureEnum.TransferDebit
            End If

            ' Only transfer natures carry the caller's scroll ID; other natures post this leg with
            ' 0.
            If pCrDr = TransactionNatureEnum.TransferDebit Or pCrDr = TransactionNatureEnum.TransferCredit Then
                mvarScrollID = plgScrollID
            Else
                mvarScrollID = 0
            End If

            mvarTrnType = TransactionTypeEnum.Transfer
            mvarTDBatchNumber = pTDBatchNo
            mvarVoucherType = pintVchTp
            mvarVoucherTakenFrom = pintVchTakenFr
            ' frmMC vouchers are posted with the PayCommission voucher type whatever pintVchTp
            ' says.
            If mvarVoucherTakenFrom = EnumClass.ModuleTypesEnum.frmMC Then
                mvarVoucherType = EnumClass.VoucherTypesEnum.PayCommission
            End If
            mvarParticulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0453"), pAcno, pRecordNo)
            ' When the original amount was used, the particulars also record the transaction
            ' amount and both original rates.
            If mvarAmount <> pcrTrnAmt Then
                mvarParticulars = mvarParticulars & " Exchange Orig Amt: " & pcrTrnAmt & " BuyRate: " & mvarOrigCurrencyBuyingRate & " SellRate: " & mvarOrigCurrencySellingRate
            End If

            mvarAuthorised = EnumClass.YesNoEnum.Yes
            mvarOperator = lngOpr
            mvarSupervisor = plgSpr
            mvarEntryNode = pintAuthoNode
            mvarAuthorisationNode = pintAuthoNode
            mvarSystemGenerated = 1
            TrnProcessType = TransProcessEnum.Slave
            mvarChequeNumber = 0

            blnCheckForCrossCCy = False
            blnIsUpdateSuccess = InsertUpdateRecord(DataUpdateEnum.Insert)

            ' The remaining legs are posted only if the nostro leg was inserted. mvarAuto and
            ' mvarScrollID are read right after that insert, so poutlgNewTrfScrollID gets the
            ' scroll ID as it stands after that insert.
            If blnIsUpdateSuccess Then
                lngAuto = mvarAuto
                lngScrollID = mvarScrollID
                poutlgNewTrfScrollID = lngScrollID
                RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0454"), pstrAcCurrencyCode, lngAuto, VB6.Format(mvarAmount, "0.0000"), pAcno))

                ' The exchange difference goes to the customer account pAcno. It becomes
                ' TransferDebit when the transaction amount exceeds the posted one, otherwise
                ' TransferCredit. Example: pcrTrnAmt 105 against 100 posted on a TransferCredit
                ' nostro leg gives a TransferDebit of 5.
                If mvarAmount <> pcrTrnAmt Then
                    mvarAcNo = pAcno
                    If pcrTrnAmt > mvarAmount Then
                        If mvarCrDr = TransactionNatureEnum.TransferCredit Then
                            mvarCrDr = TransactionNatureEnum.TransferDebit
                        End If
                    Else
                        If mvarCrDr = TransactionNatureEnum.TransferDebit Then
                            mvarCrDr = TransactionNatureEnum.TransferCredit
                        End If
                    End If

                    mvarAmount = Math.Abs(pcrTrnAmt - mvarAmount)
                    mvarCurrencyAmount = mvarAmount
                    mvarParticulars = "Exchange Diff. Amount Against Cross Currency Trans# " & pRecordNo & ", Orig Amt: " & VB6.Format(pcrTrnAmt, "0.0000")
                    ' The transaction-currency leg below does not depend on this insert's result,
                    ' because blnIsUpdateSuccess is reassigned by the next insert.
                    blnIsUpdateSuccess = InsertUpdateRecord(DataUpdateEnum.Insert)
                End If
                ' On the transaction-currency nostro leg, inter-branch cases use the transfer
                ' nature on the same side as pCrDr, and other cases use pCrDr itself. The
                ' transaction type is then derived from that nature as transfer, clearing or cash;
                ' a nature matching none of these keeps Transfer from the first leg.
                mvarAcNo = lngTransCurrNostroAcno
                If blnIsInterBranchCrossCurrency = True Then
                    If pCrDr <= TransactionNatureEnum.TransferDebit Then
                        mvarCrDr = TransactionNatureEnum.TransferDebit
                    Else
                        mvarCrDr = TransactionNatureEnum.TransferCredit
                    End If
                Else
                    mvarCrDr = pCrDr
                End If
                If mvarCrDr = TransactionNatureEnum.TransferDebit Or mvarCrDr = TransactionNatureEnum.TransferCredit Then
                    mvarTrnType = TransactionTypeEnum.Transfer
                End If

                If mvarCrDr = TransactionNatureEnum.ClearingDebit Or mvarCrDr = TransactionNatureEnum.ClearingCredit Then
                    mvarTrnType = TransactionTypeEnum.CLEARING
                End If

                If mvarCrDr = TransactionNatureEnum.Debit Or mvarCrDr = TransactionNatureEnum.Credit Then
                    mvarTrnType = TransactionTypeEnum.CASH
                End If

                ' This leg posts pcrCurrencyAmt in the transaction currency at rate 1.
                ' Inter-branch cases reuse the scroll ID produced by the first insert so the legs
                ' share it; other cases use plgScrollID.
                mvarAmount = pcrCurrencyAmt
                mvarCurrencyCode = pstrTrnCurrencyCode
                mvarCurrencyAmount = mvarAmount
                mvarCurrencyRate = 1
                If blnIsInterBranchCrossCurrency = True Then
                    mvarScrollID = lngScrollID
                Else
                    mvarScrollID = plgScrollID
                End If
                mvarTDBatchNumber = pTDBatchNo
                mvarParticulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0455"), pAcno, pRecordNo)

                TrnProcessType = TransProcessEnum.Slave
                mvarChequeNumber = 0

                blnIsUpdateSuccess = InsertUpdateRecord(DataUpdateEnum.Insert)

                If blnIsUpdateSuccess Then
                    lngAuto = mvarAuto
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0535"), pstrTrnCurrencyCode, lngAuto, VB6.Format(mvarAmount, "0.0000")))
                End If
            End If
            ' True is returned once the nostro check has passed, whatever the insert results;
            ' those show up only through the notifications.
            Return True
        Catch Excp As Exception
            Throw LANVOVEXError(Excp, "GenCrossCurrencyVouchers", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads one transaction into rsMain and this instance's properties for display, then pulls the
    ''' voucher's related details if the account can be read. Returns True when a row is found, even
    ''' if the account lookup fails, and the implicit False when no row matches.
    ''' </summary>
    Public Function GetRecordForView(ByVal BranchID As Integer, ByVal TrnDate As Object, ByVal pAutoNo As Integer, ByVal pWorkingDate As Object) As Boolean
        Try
            mvarTrnTypeDesc = ""
            Dim ObjData As New Solroza.Banking.CBS.CBSData.dDailytransactions
            rsMain = ObjData.GetRecordForView(BranchID, TrnDate, pAutoNo, pWorkingDate)
            If rsMain.Rows.Count <> 0 Then
                mvarValidForCashierCorrTrn = True
                FillProperties()
                ' The type description is looked up from the transaction type that FillProperties
                ' has just loaded, so this must follow it.
                mvarTrnTypeDesc = gTrnTypeDesc(mvarTrnType)
                ' Accounts is created on first use and reused by later calls.
                If Accounts Is Nothing Then Accounts = New bAccounts
                With Accounts
                    If .GetRecord(AcNo, DepositNumber, 0, 0, True, True) = True Then
                        ' These four detail loaders run whenever the account is read. The ones
                        ' below are limited to specific voucher types or, for OtherPayment, to
                        ' frmPSB vouchers.
                        GetClgDetails(Nothing)
                        GetRemitDetails(Nothing)
                        GetIBITDetails(Nothing)
                        GetLockerTrnDetails(Nothing)
                        If mvarVoucherType = EnumClass.VoucherTypesEnum.GovtPay Then
                            GetGovtDetails(Nothing)
                        End If
                        If mvarVoucherType = EnumClass.VoucherTypesEnum.UtilityPayment Then
                            GetUtilityDetails(Nothing)
                        End If
                        If mvarVoucherType = EnumClass.VoucherTypesEnum.ThirdPartyPayment Then
                            GetThirdPartyProdTrn(Nothing)
                        End If
                        If mvarVoucherType = EnumClass.VoucherTypesEnum.EmpFamilyPension Or mvarVoucherType = EnumClass.VoucherTypesEnum.SuperannuationPrt Then
                            GetPensionPayment()
                        End If
                        If mvarVoucherTakenFrom = EnumClass.ModuleTypesEnum.frmPSB Then
                            OtherPayment.GetRecord(pAutoNo, Me.TrnDate, BranchCode)
                        End If

                        If mvarVoucherType = EnumClass.VoucherTypesEnum.PtrGold Or mvarVoucherType = EnumClass.VoucherTypesEnum.PtrOther Then
                            GetPointerTrn()
                        End If
                        SetInterBrOrgAcDetails()
                    End If
                End With
                Return True
            End If
        Catch Excp As Exception
            Throw LANVOVEXError(Excp, "GetRecordForView", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts one authorised, system-generated cash voucher on a teller GL account as a slave
    ''' transaction and returns InsertUpdateRecord's result. A missing account or a zero amount
    ''' posts nothing but returns True, so callers treat both as success.
    ''' </summary>
    Public Function GenerateTellerAcEntry(ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByVal pAcno As Double, ByVal pCrDr As EnumClass.TransactionNatureEnum, ByVal pAmount As Decimal, ByVal pScrollID As Integer, ByVal pTDBatchNo As Integer, ByVal pEntryNode As Integer, ByVal pOperator As Integer, ByVal pDailyAuto As Integer, ByVal pCashierNo As Integer, Optional ByVal iSpr As Integer = 0) As Boolean
        Dim objAccount As New bAccounts
        Try
            If objAccount.GetOnlyAccountsRecord(pAcno) = False Then
                Return True
            End If
            If pAmount = 0 Then Return True
            objAccount = Nothing
            mvarAcNo = pAcno
            mvarTrnDate = pTrnDate
            mvarBranchCode = pBranchCode
            mvarVoucherType = EnumClass.VoucherTypesEnum.TellCashPayment
            mvarVoucherTakenFrom = EnumClass.ModuleTypesEnum.frmTELL
            mvarAmount = pAmount
            mvarDepositNumber = 0
            ' The currency comes from the account, not from the caller. The deposit number,
            ' status, cheque and cashier auto fields are reset so values left by an earlier
            ' voucher in this object do not carry over.
            mvarCurrencyCode = gAcCurrency(mvarAcNo)
            mvarCrDr = pCrDr
            mvarTrnType = EnumClass.TransactionTypeEnum.CASH
            mvarAuthorised = EnumClass.YesNoEnum.Yes
            mvarStatus = 0
            mvarEntryNode = pEntryNode
            mvarOperator = pOperator
            mvarAuthorisationNode = pEntryNode
            mvarSupervisor = iSpr
            mvarSystemGenerated = 1
            mvarScrollID = pScrollID
            mvarCashierAuto = 0
            mvarTDBatchNumber = pTDBatchNo
            mvarChequeNumber = 0
            'not required cashier auto no here
            TrnProcessType = TransProcessEnum.Slave
            Return InsertUpdateRecord(DataUpdateEnum.Insert)
        Catch Excp As Exception
            Throw LANVOVEXError(Excp, "GenerateTellerAcEntry", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the data layer with no extra checks; any exception is wrapped through
    ''' LANVOVEXError.
    ''' </summary>
    Public Function CheckAnyTellerGLEntryFnd(ByVal pBranchId As Integer, ByVal pTrnDate As Object) As Boolean
        Try
            Dim ObjData As New Solroza.Banking.CBS.CBSData.dDailytransactions
            Return ObjData.CheckAnyTellerGLEntryFnd(pBranchId, pTrnDate)
        Catch Excp As Exception
            Throw LANVOVEXError(Excp, "CheckAnyTellerGLEntryFnd", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the teller GL account for a branch, user and currency through poutTellerAcno, which
    ''' is 0 when none applies. The function result is True on every path that does not throw.
    ''' </summary>
    Private Function GetTellerGLAcno(ByVal pBranchchId As Integer, ByVal pUserID As Integer, ByVal pCurrencyCode As String, ByRef poutTellerAcno As Double) As Boolean

        Try
            Dim objBankParameters As New bBankParameters
            GetTellerGLAcno = True
            poutTellerAcno = 0
            ' The lookup is skipped only when the bank parameters are read and say teller GL
            ' entries are not required. If the parameters cannot be read, the cashier account is
            ' still consulted.
            If Not objBankParameters.GetRecord() OrElse objBankParameters.TellerGLAcEntryReqd <> YesNoEnum.No Then
                Dim objcashieracc As New bCashierAccounts
                ' Without a cashier account record for this branch, user and currency, the output
                ' stays 0.
                If objcashieracc.GetRecord(pBranchchId, pUserID, pCurrencyCode) Then
                    poutTellerAcno = objcashieracc.TellerGLAcNo
                End If
            End If
            objBankParameters = Nothing
        Catch Excp As Exception
            Throw LANVOVEXError(Excp, "GetTellerGLAcno", g_modName)
        End Try
    End Function

End Class
