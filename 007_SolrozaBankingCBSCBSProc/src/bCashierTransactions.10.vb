' Turns the cashier state held in this class into posted entries, along with the checks and
' acknowledgements around them. Both stored-procedure builders copy the cashier fields, the note
' and coin counts and a daily-transaction image into a new dTransactions object. They pass it to
' dCashierTransactions, and on success they store the returned cashier auto, scroll id and daily
' auto in the class fields. GenerateVaultTransactions then posts a vault and teller GL pair and
' rewrites the cashier row named by that stored auto, so it needs objDCashier and mvarAuto set
' first. TellerToTellerAck authorises or rejects a transfer and then adjusts cash or
' denominations, and Dispose releases the objects the class holds.
Imports iCBSEnums = Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData.dCashierTransactions
Imports Solroza.Banking.CBS.CBSData.dTransactions

Partial Public Class bCashierTransactions
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Posts a cashier transaction through Proc_InsertTrans_SP. The cashier half comes from this
    ''' object's fields and the daily half from MyDailyTrn, which must be set before the call,
    ''' because reading its members while it is Nothing throws and lands in the Catch. On success,
    ''' mvarAuto, mvarScrollID and mvarDailyAuto receive the values read back from objDCashSP. On
    ''' failure, ErrorStr gets the data layer's message, or a generic one ending in the '|'
    ''' separator.
    ''' </summary>
    Private Function GenerateTransEntries_SP() As Boolean

        '*********************************************************************************
        'Purpose      : It Internally Calls SP for Maiking Entries
        'Parameters   : Takes Values Which Are Internally Calculated and Generates Entries
        'Date Written : 07/05/2000
        'Date Changed : 26/08/2000
        '*********************************************************************************

        objDCashSP = New CBSData.dTransactions
        Try

            With objDCashSP
                .TrnDate = mvarTrnDate
                .BranchCode = mvarBranchCode
                .Acno = mvarAcNo
                .DepositNumber = mvarDepositNumber
                .CashierNumber = CashierNumber
                .Amount = Amount
                .CashierID = CashierID
                .TokenID = TokenID
                .ScrollID = ScrollID
                '----------------------------------------------------------------
                .C10000 = C10000
                ' Counts from C10000 down to Coin10 are copied unchanged, so the procedure
                ' receives the same denominations that IsValidDenominationsMatch checks against
                ' Amount.
                .C5000 = C5000
                .C2000 = C2000
                .C1000 = C1000
                .C500 = C500
                .C200 = C200
                .C100 = C100
                .C50 = C50
                .C25 = C25
                .C20 = C20
                .C10 = C10
                .C5 = C5
                .C2 = C2
                .C1 = C1
                .Coins = Coins
                .C250 = C250
                .Coin1 = Coin1
                .Coin2 = Coin2
                .Coin5 = Coin5
                .Coin10 = Coin10
                '-----------------------------------------------------------------
                .OptionID = OptionId
                .CrDr = mvarCrDr
                .DailyAuto = DailyAuto
                .Status = Status
                .Authorised = Authorised
                .EntryNode = EntryNode
                .ToCashierNo = ToCashierNo
                .RecdByCashier = RecdByCashier
                .CurrencyCode = mvarCurrencyCode
                .CurrencyRate = mvarCurrencyRate
                .CurrencyAmount = mvarCurrencyAmount
                .C99 = mvarC99
                '----------------------------------------------------------------
                .dlyAcno = mvarAcNo
                ' The dly fields describe the daily row written alongside the cashier row.
                ' Account, branch and date repeat the cashier values so both rows refer to the
                ' same posting.
                .dlyBranchCode = mvarBranchCode
                .dlyTrnDate = mvarTrnDate
                .dlyAuto = 0
                .dlyChequeNo = MyDailyTrn.ChequeNumber
                ' A cheque date that IsDate rejects, such as Nothing, falls back to the
                ' transaction date, so a date is always sent.
                If (IsDate(MyDailyTrn.ChequeDate) = True) Then
                    .dlyChequeDate = MyDailyTrn.ChequeDate
                Else
                    .dlyChequeDate = mvarTrnDate
                End If
                .dlyValueDate = mvarTrnDate
                .dlyTransactionCode = mvarBranchCode
                .dlyVoucherType = MyDailyTrn.VoucherType
                .dlyVoucherTakenFrom = MyDailyTrn.VoucherTakenFrom
                .dlyOperator = mvarCashierID
                .dlyStatus = iCBSEnums.EnumClass.StatusTypeEnum.Normal '' 0
                ' Daily rows from this path go out as normal and authorised, with the
                ' authorisation node equal to the entry node.
                .dlyAuthorised = iCBSEnums.EnumClass.AuthorisedEnum.Authorised '' 1
                .dlyTrnAmount = MyDailyTrn.Amount
                .dlyCurrencyAmt = MyDailyTrn.Amount
                .dlyCurrencyCode = mvarCurrencyCode
                .dlyCurrencyRate = mvarCurrencyRate
                .DepositNumber = mvarDepositNumber
                .dlyTrnProcessType = iCBSEnums.EnumClass.TransProcessEnum.Cashier
                .dlyScrollID = iCBSEnums.EnumClass.DefaultValues.Zero
                .dlyTDBatchNo = iCBSEnums.EnumClass.DefaultValues.Zero
                .dlyAuto = iCBSEnums.EnumClass.DefaultValues.Zero
                .dlyCrDr = CType(MyDailyTrn.CrDr, iCBSEnums.EnumClass.TransactionNatureEnum)
                .dlyTrnType = MyDailyTrn.TrnType
                .dlyParticulars = MyDailyTrn.Particulars
                .dlyFundsTrf = iCBSEnums.EnumClass.TransFunds.CashierTransactions
                .dlyEntryNode = MyDailyTrn.EntryNode
                .dlyAuthoNode = MyDailyTrn.EntryNode
                .dlyLoanAdjIndicator = MyDailyTrn.LoanAdjIndicator
                .dlyDenominationFlag = 1
                '
                If CType(MyDailyTrn.VoucherType, iCBSEnums.EnumClass.VoucherTypesEnum) = iCBSEnums.EnumClass.VoucherTypesEnum.Pointer AndAlso MyDailyTrn.PointerTrans IsNot Nothing Then
                    ' Remitter and beneficiary details, and the sub-transfer code PTR, are sent
                    ' only when the voucher type is Pointer and a bPointerTransactions object is
                    ' attached. Otherwise these dly fields are not assigned here.
                    Dim objPtr As bPointerTransactions = MyDailyTrn.PointerTrans
                    objDCashSP.dlyCommission = objPtr.Commission
                    objDCashSP.dlySubTrfCode = "PTR"
                    objDCashSP.dlyRemmiterName = objPtr.RemitterName
                    objDCashSP.dlyBeneficiary = objPtr.BeneficiaryName
                    objDCashSP.dlyPtrParticulars = MyDailyTrn.Particulars
                    objDCashSP.dlyPtrRefNo = objPtr.ReferenceNumber
                    objDCashSP.dlyPtrRemAdd1 = objPtr.RemAdd1
                    objDCashSP.dlyPtrRemAdd2 = objPtr.RemAdd2
                    objDCashSP.dlyPtrRemAdd3 = objPtr.RemAdd3
                    objDCashSP.dlyRemCellPhoneNo = objPtr.RemCellPhoneNo
                    objDCashSP.dlyRemOccupation = objPtr.RemOccupation
                    objDCashSP.dlyRemIdentityNo = objPtr.RemIdentityNo
                    objDCashSP.dlyBenfAdd1 = objPtr.BenfAdd1
                    objDCashSP.dlyBenfAdd2 = objPtr.BenfAdd2
                    objDCashSP.dlyBenfAdd3 = objPtr.BenfAdd3
                    objDCashSP.dlyBenfCellPhoneNo = objPtr.BenfCellPhoneNo
                    objDCashSP.dlyBenfOccupation = objPtr.BenfOccupation
                    objDCashSP.dlyBenfIdentityNo = objPtr.BenfIdentityNo
                    '
                    objPtr = Nothing
                End If
                '
            End With
            '
            If (objDCashier Is Nothing) Then
                ' objDCashier is created once and kept on the object, so GenerateVaultTransactions
                ' can later use it to read and rewrite the cashier row.
                objDCashier = New Solroza.Banking.CBS.CBSData.dCashierTransactions
            End If

            If objDCashier.Proc_InsertTrans_SP(objDCashSP) = True Then
                ' These three values are what later steps use to find the posted cashier and daily
                ' rows.
                mvarAuto = objDCashSP.CashierAuto
                mvarScrollID = objDCashSP.dlyScrollID
                mvarDailyAuto = objDCashSP.dlyAuto
                Return True
            Else
                If objDCashSP.ErrorStr = "" Then
                    ErrorStr = "Error While Generating Entries, Please Do It Again.|"
                Else
                    ErrorStr = objDCashSP.ErrorStr
                End If
                Return False
            End If

        Catch ex As Exception
            ' ErrorStr is filled before the result of LANVOVEXError is thrown, so a caller that
            ' catches the exception can still read the message.
            GenerateTransEntries_SP = False
            If objDCashSP.ErrorStr = "" Then
                ErrorStr = "Error While Generating Entries, Please Do It Again.|"
            Else
                ErrorStr = objDCashSP.ErrorStr
            End If

            Throw LANVOVEXError(ex, "GenerateTransEntries_SP", gModuleName)
        End Try
    End Function
    ' Head Cashier Vault Transactions
    Private Function GenerateVaultTransactions(ByVal dblTellerGLAcno As Long,
                                               ByRef lngScrollID As Integer,
                                               ByRef lngTDBatchNumber As Integer) As Boolean
        ' Posts a head-cashier vault movement and, when bank parameters require it, the opposite
        ' entry on the teller GL account dblTellerGLAcno. It returns True when VaultCode is 0 or
        ' every required insert succeeds, and False when the vault record is missing or an insert
        ' fails. Example: OptionId 5 with Amount 1000 debits the vault GL by 1000 and credits the
        ' teller GL by 1000; any other OptionId reverses both sides.
        Dim blnDone As Boolean = False
        Try
            'If Vault Code not found Then No Vault Entries
            If VaultCode = 0 Then
                Return True
            End If

            Dim objVaultMaster As New bVaultMaster
            If objVaultMaster.GetRecord(VaultCode) = False Then Return False

            Dim objBankParameter As New bBankParameters
            ' Only TellerGLAcEntryReqd is read from the bank parameters; it decides whether the
            ' teller GL entry is made.
            objBankParameter.GetRecord()

            Dim objVaultTrn As New bVaultTransactions

            With objVaultTrn
                'Option Id For Debit and Credit is 5 and 8 both
                If OptionId = 5 Then
                    ' OptionId 5 maps to a vault credit and 8 to a vault debit. Any other value
                    ' leaves the vault OptionId unassigned here.
                    .OptionId = iCBSEnums.EnumClass.VaultTrnOptionID.Credit
                ElseIf OptionId = 8 Then
                    .OptionId = iCBSEnums.EnumClass.VaultTrnOptionID.Debit
                End If
                .AcNo = objVaultMaster.GLAcNo
                .VaultCode = objVaultMaster.Code
                .BranchCode = objVaultMaster.BranchCode
                .CurrencyCode = objVaultMaster.CurrencyCode
                .C10000 = C10000
                .C5000 = C5000
                .C2000 = C2000
                .C1000 = C1000
                .C500 = C500
                .C200 = C200
                .C100 = C100
                .C50 = C50
                .C25 = C25
                .C20 = C20
                .C10 = C10
                .C5 = C5
                .C2 = C2
                .C1 = C1
                .Coins = Coins
                .C250 = C250
                .Coin1 = Coin1
                .Coin2 = Coin2
                .Coin5 = Coin5
                .Coin10 = Coin10
                .Amount = Amount
                .EntryNode = EntryNode
                .UserID = CashierID
                .TrnDate = TrnDate
                .ToVaultCode = 0
            End With

            If IsNothing(objVaultTrn.MyDailyTrn) Then
                ' The vault entry is built on this one daily-transaction instance, which is reused
                ' below for the teller GL entry.
                objVaultTrn.MyDailyTrn = New bDailyTransactions
            End If

            With objVaultTrn.MyDailyTrn
                'Account No and Code
                .AcNo = objVaultMaster.GLAcNo
                'BranchCode
                .BranchCode = objVaultMaster.BranchCode
                'Amount
                .Amount = Amount
                'Particulars
                If OptionId = 5 Then
                    ' The particulars name the teller account, and the vault side is debited only
                    ' when OptionId is 5.
                    .Particulars = "Head Cashier Receive Entry Against Teller A/c# " & dblTellerGLAcno
                    .CrDr = iCBSEnums.EnumClass.TransactionNatureEnum.Debit
                Else
                    .Particulars = "Head Cashier Payment Entry Against Teller A/c# " & dblTellerGLAcno
                    .CrDr = iCBSEnums.EnumClass.TransactionNatureEnum.Credit
                End If
                .TrnDate = TrnDate
                .TrnType = iCBSEnums.EnumClass.TransactionTypeEnum.GL
                'VoucherType
                .VoucherType = iCBSEnums.EnumClass.VoucherTypesEnum.HCVault
                .VoucherTakenFrom = iCBSEnums.EnumClass.ModuleTypesEnum.HeadCasher
                'Operator
                .OperatorID = CashierID
                'CashierOption
                .CashierOption = iCBSEnums.EnumClass.VaultTrnOptionID.Debit
                .EntryNode = EntryNode
                .CurrencyCode = objVaultMaster.CurrencyCode
                .TrnProcessType = iCBSEnums.EnumClass.TransProcessEnum.Cashier
            End With

            With objVaultTrn
                ' If the vault insert returns False, blnDone stays False and the teller GL entry
                ' is skipped.
                If .InsertUpdateRecord(iCBSEnums.EnumClass.DataUpdateEnum.Insert) = True Then
                    'Generate Tteller Gl Entry
                    If objBankParameter.TellerGLAcEntryReqd = 1 Then
                        ' The teller entry reuses the vault's MyDailyTrn and changes only the
                        ' account, cashier link, voucher fields, particulars and side. Amount,
                        ' date, branch, currency and entry node therefore carry over from the
                        ' vault entry.
                        With .MyDailyTrn
                            'Account No and Code
                            .AcNo = dblTellerGLAcno
                            'CashierAuto
                            .CashierAuto = Auto
                            'VoucherType
                            .VoucherType = iCBSEnums.EnumClass.VoucherTypesEnum.Cashier
                            .VoucherTakenFrom = iCBSEnums.EnumClass.ModuleTypesEnum.CASHIERMODULE

                            If OptionId = 5 Then
                                .Particulars = "Head Cashier Receive Entry Against Vault A/c# " & objVaultMaster.GLAcNo
                                .CrDr = iCBSEnums.EnumClass.TransactionNatureEnum.Credit
                            Else
                                .Particulars = "Head Cashier Payment Entry Against Vault A/c# " & objVaultMaster.GLAcNo
                                .CrDr = iCBSEnums.EnumClass.TransactionNatureEnum.Debit
                            End If
                            'Posted Diractly for Multi Entry
                            If GetBankNature() <> iCBSEnums.EnumClass.BankNatureEnum.OBTERO_Bank_Ltd AndAlso
                               GetBankNature() <> iCBSEnums.EnumClass.BankNatureEnum.Multi_Entry AndAlso
                               GetBankNature() <> iCBSEnums.EnumClass.BankNatureEnum.LORRETOR_Bank AndAlso
                               GetBankNature() <> iCBSEnums.EnumClass.BankNatureEnum.LORVIRA_Bank Then
                                ' For bank natures outside the four tested, the teller entry is
                                ' inserted unauthorised with node 0. The tested natures keep
                                ' whatever authorisation values the object already holds.
                                .Authorised = 0
                                .AuthorisationNode = 0
                            End If
                            ' A False from this insert leaves blnDone False without setting
                            ' ErrorStr here.
                            If .InsertUpdateRecord(iCBSEnums.EnumClass.DataUpdateEnum.Insert) = True Then
                                ' Updating daily auto number in cashier
                                rsMain = objDCashier.GetRecord(mvarAuto, mvarTrnDate, mvarBranchCode)
                                ' The cashier row found by mvarAuto, trnDate and branch gets the
                                ' teller entry's ScrollID and TrnAuto, linking it to that daily
                                ' row. This requires objDCashier to exist, mvarAuto to name an
                                ' existing row as GenerateTransEntries_SP leaves it, and a first
                                ' row to be returned. rsMain is replaced here.
                                With rsMain
                                    .Rows(0)("ScrollID") = objVaultTrn.MyDailyTrn.ScrollID
                                    .Rows(0)("DailyAuto") = objVaultTrn.MyDailyTrn.TrnAuto
                                End With

                                blnDone = objDCashier.InsertUpdateRecord(rsMain)
                                If Not blnDone Then ErrorStr = "Error While Generating Entries, Please Do It Again.|"
                            End If
                        End With
                    Else
                        blnDone = True
                    End If
                End If
            End With

        Catch ex As Exception
            ' Exceptions go to LANVOVEXError with the method and module names, and its result is
            ' thrown, so callers see an exception rather than False.
            Throw LANVOVEXError(ex, "GenerateVaultTransactions", gModuleName)
        End Try
        Return blnDone
    End Function

    ''' <summary>
    ''' Decides whether posting GL account pAcno from branch pTrnBrCode is an allowed inter-branch
    ''' entry. Example: branch 3 posting to an account operated by branch 7 with InterBranchAllowed
    ''' 1 returns True and sets pOutOperatingBrCode to 7. An account operated by branch 3, or by 0,
    ''' or one with no GL record returns False with no message. InterBranchAllowed 0 returns False
    ''' and adds Trn0463. On every False path, pOutOperatingBrCode keeps its incoming value.
    ''' </summary>
    Private Function isGLPLInterBranchAc(ByVal pTrnBrCode As Integer,
                                         ByVal pAcno As Double,
                                         Optional ByRef pOutOperatingBrCode As Integer = 0) As Boolean

        Dim objGLPL As bGLPL
        Try
            objGLPL = New bGLPL
            isGLPLInterBranchAc = False
            If (objGLPL.GetRecord(pAcno)) Then

                'If the BranchCode Has No Value Then
                If (objGLPL.OperatedByBranchCode = 0) Then Exit Function

                'If AC Branch And Entry Branch is same then No Need To Continue
                If (objGLPL.OperatedByBranchCode = pTrnBrCode) Then Exit Function

                'If the InterBranchAllowed Is Not Set Then
                If (objGLPL.InterBranchAllowed = 0) Then
                    ' The message is appended rather than assigned, so earlier messages in
                    ' ErrorStr are kept, separated by '|'.
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0463") & "|" 'You Can Not Allowed InterBranch GL Entry
                    Exit Function
                End If

                isGLPLInterBranchAc = True
                pOutOperatingBrCode = objGLPL.OperatedByBranchCode

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isGLPLInterBranchAc", gModuleName)
        Finally
            ' The Finally disposes the bGLPL object on every exit, including the Exit Function
            ' paths and thrown exceptions. The null check covers New bGLPL itself failing.
            If (objGLPL IsNot Nothing) Then
                objGLPL.Dispose()
            End If
            objGLPL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks that the note and coin counts add up to Amount. Each count is multiplied by its face
    ''' value, but Coins is added as it stands, so it holds an amount. Example: C1000 1, C500 1,
    ''' C200 1, C20 1 and C10 1 total 1730, so Amount 1730 returns True, while Amount 1720 returns
    ''' False and sets ErrorStr.
    ''' </summary>
    Public Function IsValidDenominationsMatch() As Boolean
        'Purpose     : Calculate Denomination Total

        Dim dblTotalDeno As Decimal
        Dim cashflag As Boolean = False
        Try

            ' A zero amount passes without looking at the counts, even if some counts are nonzero.
            If Amount = 0 Then
                Return True
            End If

            dblTotalDeno = CDec(C1 * 1) + (C2 * 2) + (C5 * 5) + (C10 * 10) _
            + (C20 * 20) + (C25 * 25) + (C50 * 50) + (C100 * 100) + (C200 * 200) _
            + (C500 * 500) + (C1000 * 1000) _
            + (C2000 * 2000) + (C5000 * 5000) + (C10000 * 10000) + Coins

            ' The second group of denominations is added separately. CDec on the first term of
            ' each statement keeps the running total a Decimal.
            dblTotalDeno += CDec(C250 * 250) + (Coin1 * 1) + (Coin2 * 2) + (Coin5 * 5) + (Coin10 * 10)

            If Amount = dblTotalDeno Then
                cashflag = True
            Else
                cashflag = False
                ' This message is assigned, not appended, so it replaces any earlier ErrorStr
                ' text.
                ErrorStr = "Transaction Amount and Denominations Total Does not match"
            End If

            Return cashflag

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDenominationsMatch", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Posts a teller-to-teller transfer through Proc_TellerToTellerTrf_SP. The cashier half is
    ''' built as in GenerateTransEntries_SP, but the daily half does not read MyDailyTrn. It is a GL
    ''' debit of mvarAmount with voucher type Cashier, cheque number 0 and empty particulars, and it
    ''' also carries mvarIsReversed. Readback of auto, scroll id and daily auto, and the error
    ''' handling, match the other builder.
    ''' </summary>
    Private Function GenerateTellerToTellerThru_SP() As Boolean

        '*********************************************************************************
        'Purpose      : It Internally Calls SP for Maiking Entries
        'Parameters   : Takes Values Which Are Internally Calculated and Generates Entries
        'Date Written : 01-jan-2011
        '*********************************************************************************

        objDCashSP = New CBSData.dTransactions
        Try

            With objDCashSP
                .TrnDate = mvarTrnDate
                .BranchCode = mvarBranchCode
                .Acno = mvarAcNo
                .DepositNumber = mvarDepositNumber
                .CashierNumber = CashierNumber
                .Amount = Amount
                .CashierID = CashierID
                .TokenID = TokenID
                .ScrollID = ScrollID
                '----------------------------------------------------------------
                .C10000 = C10000
                .C5000 = C5000
                .C2000 = C2000
                .C1000 = C1000
                .C500 = C500
                .C200 = C200
                .C100 = C100
                .C50 = C50
                .C25 = C25
                .C20 = C20
                .C10 = C10
                .C5 = C5
                .C2 = C2
                .C1 = C1
                .Coins = Coins
                .C250 = C250
                .Coin1 = Coin1
                .Coin2 = Coin2
                .Coin5 = Coin5
                .Coin10 = Coin10
                '-----------------------------------------------------------------
                .OptionID = OptionId
                .CrDr = mvarCrDr
                .DailyAuto = DailyAuto
                .Status = Status
                .Authorised = Authorised
                .EntryNode = EntryNode
                .ToCashierNo = ToCashierNo
                .RecdByCashier = RecdByCashier
                .CurrencyCode = mvarCurrencyCode
                .CurrencyRate = mvarCurrencyRate
                .CurrencyAmount = mvarCurrencyAmount
                .C99 = mvarC99
                '----------------------------------------------------------------
                .dlyAcno = mvarAcNo
                .dlyBranchCode = mvarBranchCode
                .dlyTrnDate = mvarTrnDate
                .dlyAuto = 0
                .dlyChequeNo = 0
                .dlyChequeDate = mvarTrnDate
                .dlyValueDate = mvarTrnDate
                .dlyTransactionCode = mvarBranchCode
                .dlyVoucherType = iCBSEnums.EnumClass.VoucherTypesEnum.Cashier
                .dlyVoucherTakenFrom = iCBSEnums.EnumClass.ModuleTypesEnum.CASHIERMODULE
                .dlyOperator = mvarCashierID
                .dlyStatus = iCBSEnums.EnumClass.StatusTypeEnum.Normal '' 0
                .dlyAuthorised = iCBSEnums.EnumClass.AuthorisedEnum.Authorised '' 1
                .dlyTrnAmount = mvarAmount
                .dlyCurrencyAmt = mvarAmount
                .dlyCurrencyCode = mvarCurrencyCode
                .dlyCurrencyRate = mvarCurrencyRate
                ' This later assignment overrides the mvarDepositNumber set above, so the
                ' procedure receives zero.
                .DepositNumber = iCBSEnums.EnumClass.DefaultValues.Zero
                .dlyTrnProcessType = iCBSEnums.EnumClass.TransProcessEnum.Cashier
                .dlyScrollID = iCBSEnums.EnumClass.DefaultValues.Zero
                .dlyTDBatchNo = iCBSEnums.EnumClass.DefaultValues.Zero
                .dlyAuto = iCBSEnums.EnumClass.DefaultValues.Zero
                .dlyCrDr = iCBSEnums.EnumClass.TransactionNatureEnum.Debit
                .dlyTrnType = iCBSEnums.EnumClass.TransactionTypeEnum.GL
                .dlyParticulars = ""
                .dlyFundsTrf = iCBSEnums.EnumClass.TransFunds.CashierTransactions
                .dlyEntryNode = mvarEntryNode
                .dlyAuthoNode = mvarEntryNode
                ' Of the two procedure builders, only this one sets IsReversed.
                .IsReversed = mvarIsReversed
            End With
            '
            If (objDCashier Is Nothing) Then
                objDCashier = New Solroza.Banking.CBS.CBSData.dCashierTransactions
            End If

            If (objDCashier.Proc_TellerToTellerTrf_SP(objDCashSP) = True) Then
                mvarAuto = objDCashSP.CashierAuto
                mvarScrollID = objDCashSP.dlyScrollID
                mvarDailyAuto = objDCashSP.dlyAuto
                Return True
            Else
                If (objDCashSP.ErrorStr = String.Empty) Then
                    ErrorStr = "Error While Generating Entries, Please Do It Again.|"
                Else
                    ErrorStr = objDCashSP.ErrorStr
                End If
                Return False
            End If

        Catch ex As Exception
            GenerateTellerToTellerThru_SP = False
            If (objDCashSP.ErrorStr = "") Then
                ErrorStr = "Error While Generating Entries, Please Do It Again.|"
            Else
                ErrorStr = objDCashSP.ErrorStr
            End If

            Throw LANVOVEXError(ex, "GenerateTellerToTellerThru_SP", gModuleName)
        End Try
    End Function

#Region " IDisposable Support "

    ''' <summary>
    ''' Releases owned objects once and tells the garbage collector that this instance needs no
    ''' finalization.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposed flag turns repeated calls into no-ops. The daily-transaction and multiple-cash
    ''' objects are disposed only on the disposing path, while references are cleared and rsMain is
    ''' emptied and disposed on either path.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposed = False Then

            If disposing Then
                If (PostDailyTrn IsNot Nothing) Then
                    PostDailyTrn.Dispose()
                End If
                If (MyDailyTrn IsNot Nothing) Then
                    MyDailyTrn.Dispose()
                End If
                If (MyMultipleCash IsNot Nothing) Then
                    MyMultipleCash.Dispose()
                End If
            End If

            disposed = True
            PostDailyTrn = Nothing
            MyDailyTrn = Nothing
            MyMultipleCash = Nothing
            objDCashier = Nothing
            MyCashierObj = Nothing
            MyTrnCurrConvObj = Nothing
            MYTrnSelectedBidObj = Nothing

            If (rsMain IsNot Nothing) Then
                If (rsMain.Rows.Count <> 0) Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Acknowledges a teller-to-teller transfer. It loads cashier row lngCashierAuto for the branch
    ''' and date, marks authorisation in a way chosen by bank nature, passes or rejects the daily
    ''' batch for that row's scroll id, then updates cash or reverses denominations. It returns
    ''' False when the row is missing or PassTransferBatch fails. The cashier-side updates are
    ''' issued before the batch outcome is known.
    ''' </summary>
    Public Function TellerToTellerAck(ByVal iBranchId As Integer, _
                                    ByVal vTrnDate As Object, _
                                    ByVal lngDlyAuto As Integer, _
                                    ByVal lngCashierAuto As Integer, _
                                    ByVal iSpr As Integer, _
                                    ByVal iAuthoNode As Short, _
                                    ByVal OptionForAutho As iCBSEnums.EnumClass.TransactionPassRejectEnum) As Boolean

        ' A separate instance does the final cash update so the row loaded into Me is not
        ' overwritten. It is disposed in the Finally.
        Dim objCashierTrn As New bCashierTransactions
        Dim objDCashierServer As New CBSData.dCashierTransactions
        Try

            TellerToTellerAck = False
            If (GetRecord(lngCashierAuto, vTrnDate, iBranchId) = True) Then
                SetTrnSubOption()
                If (GetBankNature() = iCBSEnums.EnumClass.BankNatureEnum.AXIS_Bank) Then
                    'Update Cashier Only authorisation flag for Ack
                    If OptionForAutho = (iCBSEnums.EnumClass.TransactionPassRejectEnum.Reject) Then
                        ' For the first bank nature tested, a reject marks the row Rejected, and
                        ' in both cases Authorised is set before the update. A failed update only
                        ' sets ErrorStr, and processing continues.
                        Me.Status = (Solroza.Banking.CBS.Enums.EnumClass.TransactionStatusEnum.Rejected)
                    End If
                    Me.Authorised = iCBSEnums.EnumClass.AuthorisedEnum.Authorised
                    If (Me.InsertUpdateRecord(iCBSEnums.EnumClass.DataUpdateEnum.Update, False) = False) Then
                        Me.ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0162")
                    End If
                    'Update Cashier Only authorisation flag for Ack
                    Try
                        If OptionForAutho = (iCBSEnums.EnumClass.TransactionPassRejectEnum.Reject) Then
                            ' The data layer then applies a reject-specific or pass-specific
                            ' adjustment, keyed by auto, amount, date, branch and cashier. The
                            ' inner Catch rethrows unchanged, so the outer Catch still hands the
                            ' exception to LANVOVEXError.
                            objDCashierServer.UpdateAutoirseForTellertoTellerTrfForReject(Me.Auto, Me.Amount, Me.TrnDate, Me.BranchCode, Me.CashierID)
                        Else
                            objDCashierServer.UpdateAutoirseForTellertoTellerTrf(Me.Auto, Me.Amount, Me.TrnDate, Me.BranchCode, Me.CashierID)
                        End If
                    Catch ex As Exception
                        Throw
                    End Try
                ElseIf (GetBankNature() = iCBSEnums.EnumClass.BankNatureEnum.LORRETOR_Bank OrElse
                         GetBankNature() = iCBSEnums.EnumClass.BankNatureEnum.LORVIRA_Bank OrElse
                         GetBankNature() = iCBSEnums.EnumClass.BankNatureEnum.OBTERO_Bank_Ltd OrElse
                         GetBankNature() = iCBSEnums.EnumClass.BankNatureEnum.Multi_Entry OrElse
                         TellerToTellerAckReq()) Then
                    ' For these natures, or when TellerToTellerAckReq() returns True,
                    ' authorisation is updated by scroll id in the data layer instead of rewriting
                    ' this row.
                    objDCashierServer.UpdateAutoirseByScrollId(CType(Me.TrnDate, Date), Me.ScrollID, lngCashierAuto, iBranchId)
                Else
                    Me.Authorised = iCBSEnums.EnumClass.AuthorisedEnum.Authorised
                    If (Me.InsertUpdateRecord(iCBSEnums.EnumClass.DataUpdateEnum.Update, False) = False) Then
                        Me.ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0162")
                    End If
                End If

                ' Daily row lngDlyAuto is read into PostDailyTrn and given supervisor and node.
                ' The batch itself is passed or rejected by uDailyTransactions, using this cashier
                ' row's ScrollID and branch.
                PostDailyTrn = New bDailyTransactions
                Dim iScroll As Integer, iTDBatchNumber As Integer, sAutoParticulars As String
                With PostDailyTrn
                    If .GetRecord(iBranchId, vTrnDate, lngDlyAuto) Then
                        iScroll = .ScrollID
                        iTDBatchNumber = .TDBatchNumber
                        sAutoParticulars = .Particulars
                    End If
                    .Supervisor = iSpr
                    .AuthorisationNode = iAuthoNode
                    Dim objDly As New uDailyTransactions
                    objDly.Supervisor = iSpr
                    objDly.AuthorisationNode = iAuthoNode
                    TellerToTellerAck = objDly.PassTransferBatch(OptionForAutho, Me.ScrollID, Me.BranchCode, Nothing)
                    ' On failure the batch error is copied and False is returned. The cash and
                    ' denomination updates below are skipped, but the Finally still runs.
                    If Not TellerToTellerAck Then
                        ErrorStr = objDly.ErrorStr
                        Return False
                    End If
                End With

                ' On pass, the row is reloaded and updated as a cash debit. Any option other than
                ' pass or reject skips both updates.
                If OptionForAutho = iCBSEnums.EnumClass.TransactionPassRejectEnum.Pass Then
                    ' Updating Cashiers Authorisation Flag
                    If objCashierTrn.GetRecord(lngCashierAuto, vTrnDate, iBranchId) Then
                        objCashierTrn.CrDr = iCBSEnums.EnumClass.TransactionNatureEnum.CashDebit
                        objCashierTrn.UpdateCashier()
                    End If
                ElseIf OptionForAutho = iCBSEnums.EnumClass.TransactionPassRejectEnum.Reject Then
                    'update amount for reverse means credit from Head cashier payment grid
                    If (GetBankNature() = iCBSEnums.EnumClass.BankNatureEnum.OBTERO_Bank_Ltd _
                OrElse GetBankNature() = iCBSEnums.EnumClass.BankNatureEnum.Multi_Entry _
                OrElse GetBankNature() = iCBSEnums.EnumClass.BankNatureEnum.LORRETOR_Bank _
                OrElse GetBankNature() = iCBSEnums.EnumClass.BankNatureEnum.LORVIRA_Bank) Then
                        ' For the four listed natures, the row to reverse is found by scroll id,
                        ' flagged with blnFromTellerToTellerAckReject and updated as a cash debit;
                        ' other banks reload by cashier auto and call DenominationReverse. This
                        ' list omits the TellerToTellerAckReq() test used above, so that test does
                        ' not affect the reject path.
                        If objCashierTrn.GetRecordByScrollIdForTellertoTellerRev(Me.ScrollID) Then
                            objCashierTrn.blnFromTellerToTellerAckReject = True
                            objCashierTrn.CrDr = iCBSEnums.EnumClass.TransactionNatureEnum.CashDebit
                            objCashierTrn.UpdateCashier()
                        End If
                    Else
                        If objCashierTrn.GetRecord(lngCashierAuto, vTrnDate, iBranchId) Then
                            objCashierTrn.DenominationReverse()
                        End If
                    End If
                End If
                ' PassTransferBatch has succeeded by this point. Callers get True whenever the
                ' cashier record was found, the batch passed and nothing threw.
                TellerToTellerAck = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "TellerToTellerAck", gModuleName)
        Finally
            ' PostDailyTrn is a class field, so it is cleared after disposal and Dispose will not
            ' touch it again.
            If (PostDailyTrn IsNot Nothing) Then
                PostDailyTrn.Dispose()
                PostDailyTrn = Nothing
            End If
            If (objCashierTrn IsNot Nothing) Then
                objCashierTrn.Dispose()
                objCashierTrn = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Loads onto this object the cashier row the data layer returns for the scroll id, replacing
    ''' rsMain, then fills properties, denomination counts and cashier type from it. mvarOldOptionId
    ''' keeps the option as loaded. When no row comes back it returns False, and rsMain still holds
    ''' the empty result.
    ''' </summary>
    Public Function GetRecordByScrollIdForTellertoTellerRev(ByVal intScollId As Integer) As Boolean
        Try
            Dim objDCashierServer As New CBSData.dCashierTransactions
            rsMain = objDCashierServer.GetRecordByScrollIdForTellertoTellerRev(intScollId)
            If (rsMain.Rows.Count <> 0) Then
                FillProperties()

                FillDenominationValues()
                CashierType = GetCashierType(BranchCode, CashierNumber)
                mvarOldOptionId = mvarOptionID
                GetRecordByScrollIdForTellertoTellerRev = True
            Else
                GetRecordByScrollIdForTellertoTellerRev = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByScrollIdForTellertoTellerRev", gModuleName)
        End Try
    End Function

    'To Extract Data for TellerToTellerTransfer Voucher from Processed Dataset
    Public Function GetTellerToTellerTrfVoucherData(ByVal currCode As String, ByVal userId As String, ByVal dailyAuto As Long) As DataTable
        ' Pass-through to the data layer. Exceptions are handed to LANVOVEXError and its result is
        ' thrown.
        Dim objDCashierServer As New CBSData.dCashierTransactions
        Try
            GetTellerToTellerTrfVoucherData = objDCashierServer.GetTellerToTellerTrfVoucherData(currCode, userId, dailyAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTellerToTellerTrfVoucherData", gModuleName)
        End Try
    End Function

    'To Extract Data for Cashier HCR Voucher from Processed Dataset
    Public Function GetCashierHCRVoucherData(ByVal tellerCurr As String, ByVal OperatorId As Integer, ByVal dailyAuto As Long) As DataTable
        ' Same pass-through pattern, keyed by teller currency, operator id and daily auto.
        Dim objDCashierServer As New CBSData.dCashierTransactions
        Try
            GetCashierHCRVoucherData = objDCashierServer.GetCashierHCRVoucherData(tellerCurr, OperatorId, dailyAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashierHCRVoucherData", gModuleName)
        End Try
    End Function

End Class
