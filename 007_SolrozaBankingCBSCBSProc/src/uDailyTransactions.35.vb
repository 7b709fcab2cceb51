' Posts the side records that go with a daily transaction voucher: service tax log rows, the two
' legs of a cross-currency posting through nostro GL accounts, teller account vouchers, and the
' cashier transaction linked to a voucher. The voucher-generating functions load the instance's
' mvar fields as the current record and call InsertUpdateRecord. Each call therefore overwrites
' whatever voucher the object held before, and later steps read fields such as mvarAuto and
' mvarScrollID back from it. The nostro check appends messages to ErrorStr and returns False,
' while the voucher generator raises NotifyEventMsg for monetary accounts. All failures from the
' data layer are rethrown through LANVOVEXError, tagged with the procedure name.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class uDailyTransactions
    Inherits BusinessCommon


#Region "Service Tax"

    'Insert all the charges details of each service tax pattern into table SBTaxApplyLog
    Private Function ApplyServiceTaxLog(ByVal pUpdateMode As DataUpdateEnum) As Boolean
        Const ProcName As String = "ApplyServiceTaxLog"
        Dim dbTaxApplyLog As New bSTaxApplyLog
        Dim dbTaxApplyLogCls As dSTaxApplyLog
        Dim vCurPos As Short
        Dim lCurIntPos As Short
        Dim mArr As Object
        Dim mArrInner As Object

        dbTaxApplyLogCls = New dSTaxApplyLog
        lCurIntPos = 0
        Try
            ' An empty or whitespace-only ServiceTaxVoucherInfo means there is no tax to log, so
            ' the function returns True without writing any rows.
            If String.IsNullOrEmpty(Me.ServiceTaxVoucherInfo) = True OrElse Me.ServiceTaxVoucherInfo.Trim.Length = 0 Then
                ApplyServiceTaxLog = True
                Exit Function
            End If


            ' One log object is reused for every row; each pass overwrites its fields and inserts
            ' a new record.
            dbTaxApplyLog = New bSTaxApplyLog

            ''STOnTotalAmount|5^0000^3^0.00|10^0000^5^0.00|6^0000^2^0.00|1^0000^0^22.88|
            'TotalAmount^5^0000^
            'STType^Pattern^TaxCode^Amount

            mArr = Split(ServiceTaxVoucherInfo, "|")

            ' The string ends with a trailing "|", so Split yields a final empty element that the
            ' loop skips by stopping at UBound - 1. For example, "a^..|b^..|" splits into three
            ' elements, UBound is 2, and only rows 0 and 1 are processed.
            For vCurPos = 0 To UBound(mArr) - 1
                ' Each row needs at least six caret-separated fields:
                ' ChargesType^Pattern^TaxCode^Charges^LedgerCode^PLAcNo. A shorter row raises an
                ' index error, which is rethrown through LANVOVEXError.
                mArrInner = Split(mArr(vCurPos), "^")

                ' The header fields come from the current voucher held in this object, so every
                ' row carries the same branch, date, auto number and amount. This must be called
                ' while mvarAuto holds the number of the voucher the tax belongs to.
                With dbTaxApplyLog
                    .BranchCode = mvarBranchCode
                    .RefDate = mvarTrnDate
                    .RefNo = mvarAuto
                    .Amount = mvarAmount

                    ' Val reads only the leading numeric part and gives 0 for text with none.
                    ' CShort then fails for values above 32767.
                    .ChargesType = CShort(Val(mArrInner(0)))
                    ' Passing through Val drops leading zeros, so a pattern field of "0000" is
                    ' stored as "0" and "05" as "5".
                    .PatternNo = CStr(Val(mArrInner(1)))    'Hence this value is used in the ServiceTaxCalc.vb of intranet
                    .TaxCode = CShort(Val(mArrInner(2)))
                    ' Unlike the fields around it, Charges uses CDec on the raw text, so a
                    ' non-numeric amount throws instead of becoming 0.
                    .Charges = CDec(mArrInner(3))
                    .LedgerCode = Val(mArrInner(4))
                    .PLAcNo = Val(mArrInner(5))

                    ' The party account, terminal, time and user are taken from the authorisation
                    ' context of the voucher being processed.
                    .PartyAcno = mvarAcNo
                    .TerminalID = mvarAuthorisationNode
                    .OprRunDate = mvarAuthorisationTime
                    .OprUserId = mvarSupervisor
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
            Next

            dbTaxApplyLogCls = Nothing
            dbTaxApplyLog = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function
#End Region

    'Generate cross currency vouchers at each currency level
    Private Function GenCrossCurrencyVouchers(ByVal pBranchCode As Integer, ByVal pTrnDate As Object, _
                        ByVal pAcno As Double, ByVal pstrAcCurrencyCode As String, ByVal pCrDr As Short, _
                        ByVal pstrTrnCurrencyCode As String, ByVal pcrCurrencyAmt As Decimal, _
                        ByVal pcrTrnAmt As Decimal, ByVal pcrCurrencyRate As Decimal, ByVal plgScrollID As Integer, _
                        ByVal pintTrnType As Short, ByVal pintVchTp As Short, ByVal pintVchTakenFr As Short, _
                        ByVal pintAuthoNode As Short, ByVal plgSpr As Integer, ByVal pRecordNo As Integer,
                         ByVal pTDBatchNo As Integer, ByRef poutlgNewTrfScrollID As Integer, ByVal lngOpr As Long) As Boolean

        Const ProcName As String = "GenCrossCurrencyVouchers"
        Dim dblAcBaseCurrencyNostro As Double 'Nostro account of the account currency
        Dim dblTrnBaseCurrencyNostro As Double    'Nostro account of the transaction currency
        Dim blnOk As Boolean
        Dim lngNewTrfScrollID As Integer
        Dim lngNewAuto As Integer
        Dim objCurrency As New bCurrency
        Dim blnNonMonetaryGLCurrency As Boolean

        lngNewTrfScrollID = 0
        lngNewAuto = 0
        Try
            GenCrossCurrencyVouchers = False
            blnOk = False

            'Vouchers for non monetary GL/PL a/c transactions are to be posted in GL codes specified at Currency level non monetary gain loss gl code and non monetary nostro gl.
            blnNonMonetaryGLCurrency = False
            ' The non-monetary flag is only evaluated for GL/PL accounts. It selects which nostro
            ' field of the currency master is used for both currencies.
            If IsGLPLAccount(pAcno) Then
                blnNonMonetaryGLCurrency = IsNonMoneytaryGLPLAccount(pAcno)
            End If

            objCurrency = New bCurrency
            ' The same currency object is reused for both lookups. If GetRecord fails for a
            ' currency, its nostro stays 0 and is treated as missing by the checks below.
            If objCurrency.GetRecord(pstrAcCurrencyCode) Then dblAcBaseCurrencyNostro = IIf(blnNonMonetaryGLCurrency, objCurrency.NonMonetaryNostroGLAc, objCurrency.NostroGLAcno)
            If objCurrency.GetRecord(pstrTrnCurrencyCode) Then dblTrnBaseCurrencyNostro = IIf(blnNonMonetaryGLCurrency, objCurrency.NonMonetaryNostroGLAc, objCurrency.NostroGLAcno)

            ' When either nostro is missing, no voucher is posted and the function returns False.
            ' For non-monetary accounts the message is added to ErrorStr and execution falls
            ' through; for monetary accounts a notification is raised and the function exits at
            ' once.
            If dblAcBaseCurrencyNostro = 0 And dblTrnBaseCurrencyNostro > 0 Then
                If blnNonMonetaryGLCurrency Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0650"), pstrAcCurrencyCode) & "|"
                Else
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0532"), pstrAcCurrencyCode))
                    exit Function
                End If
            ElseIf dblAcBaseCurrencyNostro > 0 And dblTrnBaseCurrencyNostro = 0 Then
                If blnNonMonetaryGLCurrency Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0653"), pstrTrnCurrencyCode) & "|"
                Else
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0533"), pstrTrnCurrencyCode))
                    exit Function
                End If
            ElseIf dblAcBaseCurrencyNostro = 0 And dblTrnBaseCurrencyNostro = 0 Then
                If blnNonMonetaryGLCurrency Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0654"), pstrAcCurrencyCode, pstrTrnCurrencyCode) & "|"
                Else
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0534"))
                    exit Function
                End If
            Else
                ' With both nostros present, the first leg is posted to the account currency's
                ' nostro. It uses the transaction amount together with the caller's currency
                ' amount and rate.
                mvarBranchCode = pBranchCode
                mvarTrnDate = pTrnDate
                mvarAcNo = dblAcBaseCurrencyNostro
                mvarAmount = pcrTrnAmt
                mvarCurrencyCode = pstrTrnCurrencyCode
                mvarCurrencyAmount = pcrCurrencyAmt
                mvarCurrencyRate = pcrCurrencyRate
                ' This leg takes the opposite side of the original entry. Natures whose enum value
                ' is at most TransferCredit become TransferDebit and all others become
                ' TransferCredit, so the result depends on the enum ordering.
                If pCrDr <= TransactionNatureEnum.TransferCredit Then
                    mvarCrDr = TransactionNatureEnum.TransferDebit
                Else
                    mvarCrDr = TransactionNatureEnum.TransferCredit
                End If
                mvarTrnType = TransactionTypeEnum.Transfer
                ' This overwrites the Transfer type set on the line above, so the caller's
                ' transaction type is what gets posted.
                mvarTrnType = pintTrnType

                ' Only transfer natures keep the caller's scroll id; cash and clearing natures
                ' post this leg with scroll id 0.
                If pCrDr = TransactionNatureEnum.TransferCredit Or pCrDr = TransactionNatureEnum.TransferDebit Then mvarScrollID = plgScrollID Else mvarScrollID = 0
                mvarTDBatchNumber = pTDBatchNo
                mvarVoucherType = pintVchTp
                mvarVoucherTakenFrom = pintVchTakenFr
                ' Vouchers originating from the exchange counter are always posted as payment
                ' vouchers, whatever type the caller passed.
                If mvarVoucherTakenFrom = ModuleTypesEnum.ExchangeCounterModule Then mvarVoucherType = VoucherTypesEnum.PaymentVoucher
                mvarParticulars = "Cross Currency Trans For Base Currency A/c# " & pAcno & ", Against Trans#" & pRecordNo
                mvarAuthorised = ChequeStatusEnum.NotCleared
                mvarOperator = lngOpr
                mvarSupervisor = plgSpr
                mvarEntryNode = pintAuthoNode
                mvarAuthorisationNode = pintAuthoNode
                mvarAuthorisationTime = Now
                mvarSystemGenerated = 1
                TrnProcessType = TransProcessEnum.CrossCurrency
                mvarChequeNumber = 0

                ' The scroll id and auto number are read back from the instance after a successful
                ' insert, and the scroll id is returned to the caller through
                ' poutlgNewTrfScrollID.
                blnOk = Me.InsertUpdateRecord(DataUpdateEnum.Insert)
                If blnOk Then
                    lngNewTrfScrollID = mvarScrollID
                    poutlgNewTrfScrollID = lngNewTrfScrollID
                    lngNewAuto = mvarAuto
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0454"), pstrAcCurrencyCode, lngNewAuto, VB6.Format(mvarAmount, "0.0000"), pAcno))
                    ' The second leg goes to the transaction currency's nostro with the original
                    ' nature. The transaction type is derived from that nature (transfer, cash or
                    ' clearing); any other nature keeps the type from the first leg.
                    mvarAcNo = dblTrnBaseCurrencyNostro : mvarCrDr = pCrDr : If mvarCrDr = TransactionNatureEnum.TransferCredit Or mvarCrDr = TransactionNatureEnum.TransferDebit Then mvarTrnType = TransactionTypeEnum.Transfer
                    If mvarCrDr = TransactionNatureEnum.CashCredit Or mvarCrDr = TransactionNatureEnum.CashDebit Then mvarTrnType = TransactionTypeEnum.CASH
                    If mvarCrDr = TransactionNatureEnum.ClearingCredit Or mvarCrDr = TransactionNatureEnum.ClearingDebit Then mvarTrnType = TransactionTypeEnum.CLEARING
                    ' This leg is expressed in the transaction currency itself at rate 1. For
                    ' example, with pcrCurrencyAmt 100 both the amount and the currency amount are
                    ' 100, while the first leg carried pcrTrnAmt at pcrCurrencyRate.
                    mvarAmount = pcrCurrencyAmt : mvarCurrencyCode = pstrTrnCurrencyCode : mvarCurrencyAmount = mvarAmount : mvarCurrencyRate = 1
                    mvarParticulars = "Cross Currency Trans For A/c# " & pAcno & ", Against Trans# " & pRecordNo
                    ' The caller's scroll id is restored for this leg regardless of nature, unlike
                    ' the first leg.
                    mvarScrollID = plgScrollID
                    mvarTDBatchNumber = pTDBatchNo
                    mvarSystemGenerated = 1
                    TrnProcessType = TransProcessEnum.CrossCurrency
                    mvarChequeNumber = 0

                    blnOk = Me.InsertUpdateRecord(DataUpdateEnum.Insert)
                    If blnOk Then
                        lngNewAuto = mvarAuto
                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0535"), pstrTrnCurrencyCode, lngNewAuto, VB6.Format(mvarAmount, "0.0000")))
                    End If
                End If
            End If

            objCurrency = Nothing
            ' The result reflects the last insert attempted, or False when a nostro was missing.
            GenCrossCurrencyVouchers = blnOk
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function

    'Check if the currencies involved in a cross currency transactions are enabled with associated GL/nostro account numbers
    Private Function CheckNostroAcExists(ByVal pstrAcCurrency As String, ByVal pstrTransCurrency As String, ByVal pAcNo As Long) As Boolean
        Const ProcName As String = "CheckNostroAcExists"
        Dim dblNostroAcno As Double
        Dim dblTrnNostroAcno As Double
        Dim objCurrency As New bCurrency

        Dim blnNonMonetaryGLCurrency As Boolean

        Try
            blnNonMonetaryGLCurrency = False
            ' This uses the same non-monetary rule as GenCrossCurrencyVouchers, so the check and
            ' the posting look at the same nostro fields.
            If IsGLPLAccount(pAcNo) Then
                blnNonMonetaryGLCurrency = IsNonMoneytaryGLPLAccount(pAcNo)
            End If

            objCurrency = New bCurrency
            If objCurrency.GetRecord(pstrAcCurrency) Then dblNostroAcno = IIf(blnNonMonetaryGLCurrency, objCurrency.NonMonetaryNostroGLAc, objCurrency.NostroGLAcno)
            If objCurrency.GetRecord(pstrTransCurrency) Then dblTrnNostroAcno = IIf(blnNonMonetaryGLCurrency, objCurrency.NonMonetaryNostroGLAc, objCurrency.NostroGLAcno)

            ' The checks run in a fixed order and the first match wins, so at most one message is
            ' appended per call. Each message is terminated with "|", which lets ErrorStr
            ' accumulate messages across calls.
            If dblNostroAcno = 0 And dblTrnNostroAcno > 0 Then
                If blnNonMonetaryGLCurrency Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0650"), pstrAcCurrency) & "|"
                Else
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0448"), pstrAcCurrency) & "|"
                End If
                CheckNostroAcExists = False : Exit Function
            ElseIf dblTrnNostroAcno = 0 And dblNostroAcno > 0 Then
                If blnNonMonetaryGLCurrency Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0653"), pstrTransCurrency) & "|"
                Else
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0448"), pstrTransCurrency) & "|"
                End If
                CheckNostroAcExists = False : Exit Function
            ElseIf dblNostroAcno = 0 And dblTrnNostroAcno = 0 Then
                If blnNonMonetaryGLCurrency Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0654"), pstrAcCurrency, pstrTransCurrency) & "|"
                Else
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0449"), pstrAcCurrency, pstrTransCurrency) & "|"
                End If
                CheckNostroAcExists = False : Exit Function
            ElseIf dblNostroAcno > 0 And Trim(gAccountName(dblNostroAcno)) = "" Then
                If blnNonMonetaryGLCurrency Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0651"), pstrAcCurrency) & "|"
                Else
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0450"), pstrAcCurrency) & "|"
                End If
                CheckNostroAcExists = False : Exit Function
            ElseIf dblTrnNostroAcno > 0 And Trim(gAccountName(dblTrnNostroAcno)) = "" Then
                If blnNonMonetaryGLCurrency Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0651"), pstrTransCurrency) & "|"
                Else
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0450"), pstrTransCurrency) & "|"
                End If
                CheckNostroAcExists = False : Exit Function
            End If

            objCurrency = Nothing
            ' This is reached when neither currency is missing a nostro and each positive nostro
            ' resolves to an account name.
            CheckNostroAcExists = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function

    'Gets the teller account number depending on the teller entry flag
    Private Function GetTellerGLAcno(ByVal pBranchchId As Integer, _
                ByVal pUserID As Integer, ByVal pCurrencyCode As String, ByRef poutTellerAcno As Double) As Boolean
        Const ProcName As String = "GetTellerGLAcno"
        Dim objBankParameters As New bBankParameters

        objBankParameters = New bBankParameters

        Try
            GetTellerGLAcno = True
            ' The output is reset to 0 so that a caller sees 0 whenever no cashier record is
            ' found.
            poutTellerAcno = 0 : sMsg = ""

            'Is teller entry flag off
            If objBankParameters.GetRecord() Then
                ' False is returned only when the bank parameters record exists and teller GL
                ' entries are switched off. A missing parameters record lets the lookup proceed.
                If objBankParameters.TellerGLAcEntryReqd = 0 Then GetTellerGLAcno = False : Exit Function
            End If

            Dim objCashier As New bCashierAccounts
            ' The cashier record is keyed by branch, user and currency. If none matches, the
            ' function still returns True with an account number of 0, so callers must test the
            ' number as well as the result.
            If objCashier.GetRecord(pBranchchId, pUserID, pCurrencyCode) Then
                poutTellerAcno = objCashier.TellerGLAcNo
            End If


            objBankParameters = Nothing

            GetTellerGLAcno = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function

    'Generate teller account vouchers for violating transactions
    Public Function GenerateTellerAcEntry(ByVal pBranchCode As Integer, ByVal pTrnDate As Object, _
                ByVal pAcno As Double, ByVal pCrDr As TransactionNatureEnum, ByVal pAmount As Decimal, _
                ByVal pScrollId As Integer, ByVal pTDBatchNo As Integer, ByVal pEntryNode As Integer, _
                ByVal pOperator As Integer, ByVal pDailyAuto As Integer, ByVal pCashierNo As Integer) As Boolean
        Const ProcName As String = "GenerateTellerAcEntry"
        Dim objAccounts As New bAccounts

        objAccounts = New bAccounts
        Try
            ' An account that cannot be read is treated as nothing to post: the function returns
            ' True and no voucher is written.
            If Not objAccounts.GetRecord(pAcno, Nothing, 0, 0.0F, True, True) Then GenerateTellerAcEntry = True : Exit Function

            objAccounts = Nothing

            ' Loading these fields replaces the voucher currently held by this instance, so any
            ' caller state stored in these fields must be saved first.
            mvarAcNo = pAcno
            mvarTrnDate = pTrnDate
            mvarBranchCode = pBranchCode

            mvarVoucherType = VoucherTypesEnum.TellerAccountVchr
            mvarVoucherTakenFrom = ModuleTypesEnum.DailyTransactions
            mvarAmount = pAmount
            ' The voucher currency is taken from the account's own currency, not passed in by the
            ' caller.
            mvarCurrencyCode = gAcCurrency(mvarAcNo)
            mvarCrDr = CType(pCrDr, TransactionNatureEnum)
            mvarTrnType = TransactionTypeEnum.CASH
            mvarAuthorised = ChequeStatusEnum.NotCleared
            mvarStatus = 0
            mvarEntryNode = pEntryNode
            mvarOperator = pOperator
            ' The entry node and operator are also used as the authorisation node and supervisor.
            ' The system-generated voucher is still inserted with the not-cleared status.
            mvarAuthorisationNode = pEntryNode
            mvarSupervisor = pOperator
            mvarSystemGenerated = 1
            mvarScrollID = pScrollId
            mvarTDBatchNumber = pTDBatchNo
            ' The cashier link is cleared so this voucher is not tied to a cashier transaction.
            mvarCashierAuto = 0
            TrnProcessType = TransProcessEnum.CrossCurrency
            mvarChequeNumber = 0

            ' The function's result is the insert result, so a failed insert is reported as False
            ' rather than thrown.
            GenerateTellerAcEntry = Me.InsertUpdateRecord(DataUpdateEnum.Insert)

            objAccounts = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function

    'Gets the cashier trasaction details for the currency exchanges and denomination
    Private Function GetCashierTrnDetails(Optional ByVal dt As DataTable = Nothing) As Boolean
        Const ProcName As String = "GetCashierTrnDetails"
        Try
            ' Only cash and transfer credits and debits look for a cashier record; clearing and
            ' other natures return True without a lookup.
            If CrDr = TransactionNatureEnum.CashCredit Or CrDr = TransactionNatureEnum.TransferCredit Or _
                CrDr = TransactionNatureEnum.CashDebit Or CrDr = TransactionNatureEnum.TransferDebit Then
                ' The lookup runs for vouchers from the daily transactions module or ones already
                ' linked to a cashier. The loaded record replaces CashierTrn, and False is
                ' returned when no record matches the cashier auto, date and transaction code.
                If VoucherTakenFrom = ModuleTypesEnum.DailyTransactions Or mvarCashierAuto > 0 Then
                    CashierTrn = New bCashierTransactions
                    With CashierTrn
                        If Not .GetRecord(CashierAuto, TrnDate, TransactionCode) Then GetCashierTrnDetails = False : Exit Function
                    End With
                End If
            End If

            GetCashierTrnDetails = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, ProcName, g_modName)
        End Try
    End Function

End Class
