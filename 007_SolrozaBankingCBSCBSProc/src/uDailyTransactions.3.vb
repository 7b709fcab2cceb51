' Moves one daily-transaction record between this class's property fields and data rows, and gives
' the record its running numbers. FillRs writes the fields into a row supplied by the caller.
' GetRecord and GetRecordFromMonthly go the other way: they fetch a row into rsMain, then
' FillProperties and the Get...Details loaders fill the fields and related detail from it.
' AssignScrollID draws scroll, batch and transaction numbers from the running-number store before
' the record is saved. Every method catches its failure and rethrows it through LANVOVEXError with
' its own name and g_modName.
#Region "Namespaces"

Imports System.Configuration
Imports Solroza.Banking.CBS.CBSData
Imports VB = Microsoft.VisualBasic

#End Region

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

#Region "Fill the DataRow from Properties"
    ''' <summary>
    ''' Copies every property into the matching column of dr, and returns without doing anything
    ''' when dr is Nothing. Most optional numeric and text columns turn a zero or empty value into
    ''' DBNull, so the row holds no value rather than 0 or "". Key and amount columns such as
    ''' BranchCode, Acno, Amount and WorkingBalance are written as they stand, even when zero.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)

        Try
            If IsNothing(dr) Then Exit Sub

            dr("TrnDate") = IIf(IsDateNull(TrnDate), DBNull.Value, TrnDate)
            dr("BranchCode") = BranchCode
            dr("Acno") = AcNo
            dr("DepositNumber") = DepositNumber
            dr("Status") = Status
            dr("Type") = IIf(mvarTrnType = 0, DBNull.Value, mvarTrnType)
            dr("CrDr") = CrDr
            dr("Amount") = Amount
            dr("WorkingBalance") = WorkingBalance
            dr("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
            dr("AcType") = IIf(AcType = 0, DBNull.Value, AcType)
            dr("LedgerNumber") = IIf(LedgerNumber = 0, DBNull.Value, LedgerNumber)
            dr("ChequeNumber") = IIf(ChequeNumber = 0, DBNull.Value, ChequeNumber)
            dr("ChequeAlpha") = IIf(ChequeAlpha = "", DBNull.Value, ChequeAlpha)
            ' Any ChequeDate that IsDate does not accept, such as a blank string, is stored as
            ' DBNull rather than raising a conversion error.
            dr("ChequeDate") = IIf(Not IsDate(ChequeDate), DBNull.Value, ChequeDate)
            dr("PassingIndicator") = IIf(PassingIndicator = 0, DBNull.Value, PassingIndicator)
            dr("LoanAdjIndicator") = IIf(LoanAdjIndicator = 0, DBNull.Value, LoanAdjIndicator)
            dr("FriTransIndicator") = FriTransIndicator
            dr("VoucherNumber") = IIf(VoucherNumber = 0, 0, VoucherNumber)
            dr("VoucherTakenFrom") = IIf(VoucherTakenFrom = 0, DBNull.Value, VoucherTakenFrom)
            dr("VoucherType") = IIf(VoucherType = 0, DBNull.Value, VoucherType)
            dr("ScrollID") = IIf(ScrollID = 0, DBNull.Value, ScrollID)
            dr("TokenID") = IIf(TokenID = "", DBNull.Value, TokenID)
            dr("CashierOption") = CashierOption
            dr("DenominationFlag") = DenominationFlag
            dr("TDBatchNumber") = IIf(TDBatchNumber = 0, DBNull.Value, TDBatchNumber)
            dr("CashierAuto") = CashierAuto
            dr("AdviceFlag") = IIf(AdviceFlag = 0, DBNull.Value, AdviceFlag)
            dr("SystemGenerated") = IIf(SystemGenerated = 0, DBNull.Value, SystemGenerated)
            dr("CorrectionInd") = IIf(CorrectionInd = 0, DBNull.Value, CorrectionInd)
            dr("CorrectionTime") = IIf(Not IsDate(CorrectionTime), DBNull.Value, CorrectionTime)
            dr("CorrectionOperator") = IIf(CorrectionOperator = 0, DBNull.Value, CorrectionOperator)
            dr("CorrectionAuthoriser") = IIf(CorrectionAuthoriser = 0, DBNull.Value, CorrectionAuthoriser)
            dr("CorrectionNode") = IIf(CorrectionNode = 0, DBNull.Value, CorrectionNode)
            ' A missing, DBNull or blank ValueDate falls back to TrnDate, so the column is never
            ' left empty while TrnDate is set. For example, an empty ValueDate on a transaction
            ' dated 5 March stores 5 March.
            dr("ValueDate") = IIf(IsNothing(ValueDate) OrElse IsDBNull(ValueDate) OrElse Trim(ValueDate) = "", TrnDate, ValueDate)
            dr("PrintedInPassBook") = IIf(PrintedInPassBook = 0, DBNull.Value, PrintedInPassBook)
            dr("EntryTime") = EntryTime
            dr("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            ' AuthorisationTime uses the same missing, DBNull or blank test as ValueDate but
            ' stores DBNull instead of a fallback.
            dr("AuthorisationTime") = IIf(IsNothing(AuthorisationTime) OrElse IsDBNull(AuthorisationTime) OrElse Trim(AuthorisationTime) = "", DBNull.Value, AuthorisationTime)
            dr("AuthorisationNode") = IIf(AuthorisationNode = 0, DBNull.Value, AuthorisationNode)
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            ' VB gives -1 when it turns True into a number, so that value is stored as 1. The
            ' property itself is changed, so it still reads 1 after this call.
            If Authorised = -1 Then Authorised = 1
            ' Unlike the optional columns above, a missing Authorised, channel or print value is
            ' written as 0, not DBNull.
            dr("Authorised") = IIf(IsNothing(Authorised) OrElse IsDBNull(Authorised), 0, Authorised)
            dr("ChannelID") = IIf(IsNothing(mvarChannelID) OrElse IsDBNull(mvarChannelID), 0, mvarChannelID)
            dr("ChannelSubID") = IIf(IsNothing(mvarChannelSubID) OrElse IsDBNull(mvarChannelSubID), 0, mvarChannelSubID)
            ' Appending "" and calling Val makes a missing "stopalert" setting read as 0. When the
            ' setting is 1 and no advice print was asked for (0), PrintAdvice becomes 2. In every
            ' other case it takes the field's value, or 0 if that is missing.
            If Val(ConfigurationManager.AppSettings("stopalert") & "") = 1 AndAlso mvarPrintAdvice = 0 Then
                dr("PrintAdvice") = 2
            Else
                dr("PrintAdvice") = IIf(IsNothing(mvarPrintAdvice) OrElse IsDBNull(mvarPrintAdvice), 0, mvarPrintAdvice)
            End If
            dr("PrintVoucher") = IIf(IsNothing(mvarPrintVoucher) OrElse IsDBNull(mvarPrintVoucher), 0, mvarPrintVoucher)
            dr("PrintReceipt") = IIf(IsNothing(mvarPrintReceipt) OrElse IsDBNull(mvarPrintReceipt), 0, mvarPrintReceipt)
            dr("PrintImmediate") = IIf(IsNothing(mvarPrintImmediate) OrElse IsDBNull(mvarPrintImmediate), 0, mvarPrintImmediate)
            dr("TransactionCode") = IIf(IsNothing(mvarTransactionCode) OrElse IsDBNull(mvarTransactionCode), 0, mvarTransactionCode)
            dr("RejectCode") = IIf(RejectCode = 0, DBNull.Value, RejectCode)
            dr("ActualCharge") = ActualCharge
            dr("OffLineInd") = mvarOffLineInd
            dr("FundsTrf") = mvarFundsTrf
            dr("DeleteFlag") = mvarDeleteFlag
            dr("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
            dr("CurrencyRate") = mvarCurrencyRate
            dr("CurrencyAmount") = mvarCurrencyAmount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Loads from the monthly data and fills only the remittance details. Returns False when no
    ''' row is found. Errors are raised to the caller.
    ''' </summary>
    Public Function GetRecordFromMonthly(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim dTxs As New CBSData.dDailytransactions
        Try
            Dim blnResult As Boolean
            dTxs = New CBSData.dDailytransactions
            ' The query sends fixed empty, Nothing and False arguments to the data layer. On a
            ' hit, rsMain keeps the row that FillProperties reads next.
            rsMain = dTxs.GetRecordFromMonthly(pBranchId, pTrnDate, pAuto, "", Nothing, False)
            ' With zero rows, blnResult stays False and no property is touched, so fields from any
            ' earlier load remain.
            If rsMain.Rows.Count <> 0 Then
                blnResult = True
                FillProperties()
                ' Only the remittance details are loaded here. Clearing, IBIT, locker, government
                ' and utility details, and the account lookup, happen only in GetRecord.
                GetRemitDetails(dt)
            End If
            dTxs = Nothing
            Return blnResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordFromMonthly", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns False when no row is found. Errors are raised to the caller. The return value does
    ''' not depend on whether the account lookup succeeds.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal TDate As Date, ByVal AutoID As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim dTxs As New CBSData.dDailytransactions


        Try
            Dim blnResult As Boolean
            ' The description is cleared first, so it reads empty when no row is found.
            mvarTrnTypeDesc = ""
            dTxs = New CBSData.dDailytransactions
            rsMain = dTxs.GetRecord(BranchID, TDate, AutoID, "", Nothing)

            If rsMain.Rows.Count <> 0 Then
                ' The record starts as valid for cashier correction. The flag is cleared further
                ' down when the row has a denomination flag of 1 or a non-zero status.
                mvarValidForCashierCorrTrn = True
                FillProperties()
                mvarTrnTypeDesc = gTrnTypeDesc(mvarTrnType)

                ' Accounts is created on first use and reused by later calls on the same object.
                If Accounts Is Nothing Then Accounts = New bAccounts
                With Accounts
                    ' The detail loaders run only when the account lookup succeeds. If it fails,
                    ' the method still returns True, because the row itself was found.
                    If .GetRecord(AcNo, DepositNumber, 0, 0, True, True) Then
                        GetClgDetails(dt)
                        GetRemitDetails(dt)
                        GetIBITDetails(dt)
                        GetLockerTrnDetails(dt)

                        If VoucherType = Enums.EnumClass.VoucherTypesEnum.SalaryDisbursalVoucher Then GetGovtDetails(dt)
                        If VoucherType = Enums.EnumClass.VoucherTypesEnum.OTHERSVOUCHER Then
                            GetUtilityDetails(dt)
                        End If

                        ' Other-payment detail is fetched by the same AutoID, date and branch as
                        ' the transaction itself.
                        If VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.OtherPayment Then
                            If OtherPayment Is Nothing Then OtherPayment = New bTrnOthPayment
                            OtherPayment.GetRecord(AutoID, TrnDate, BranchCode)
                        End If
                    End If
                End With

                blnResult = True
                If mvarDenominationFlag = 1 Then mvarValidForCashierCorrTrn = False
                If mvarStatus <> 0 Then mvarValidForCashierCorrTrn = False
                If blnResult Then
                    ' A positive cheque number is kept in OldChequeNumber, and the number of times
                    ' that cheque came back for the account is counted. A loaded token is kept in
                    ' the same way in OldTokenNumber.
                    If ChequeNumber > 0 Then
                        OldChequeNumber = ChequeNumber
                        NoofTimesChequeReturned = getHowManyTimesChequeReturn(AcNo, ChequeNumber)
                    End If
                    If TokenID <> "" Then OldTokenNumber = TokenID
                End If
            End If
            dTxs = Nothing
            Return blnResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Picks a running-number series from the transaction nature in mvarCrDr and draws the next
    ''' value only when mvarScrollID is still 0. A scroll ID already set is kept, and natures not
    ''' listed leave it unchanged. Both transfer debit and transfer credit draw from one shared
    ''' transfer series.
    ''' </summary>
    Private Sub AssignScrollID()

        Dim RN As New CBSData.dRunningNumbers
        Try
            RN = New CBSData.dRunningNumbers

            Select Case Val(mvarCrDr)
                Case Enums.EnumClass.TransactionNatureEnum.CashDeposit
                    'Scroll Number for Cash Debit Transaction
                    If mvarScrollID = 0 Then mvarScrollID = RN.NextNumber(Enums.EnumClass.RunningNumbersEnum.RunningNumbers_CashPayIn_ScrollNumber)
                Case Enums.EnumClass.TransactionNatureEnum.CashWithdrawal
                    'Scroll Number for Cash Credit Transaction
                    If mvarScrollID = 0 Then mvarScrollID = RN.NextNumber(Enums.EnumClass.RunningNumbersEnum.RunningNumbers_CashReceipt_ScrollNumber)
                Case Enums.EnumClass.TransactionNatureEnum.ClearingDebit
                    'Scroll Number for Clearing Debit Transaction
                    If mvarScrollID = 0 Then mvarScrollID = RN.NextNumber(Enums.EnumClass.RunningNumbersEnum.RunningNumbers_DebitClearing_ScrollNumber)
                Case Enums.EnumClass.TransactionNatureEnum.ClearingCredit
                    'Scroll Number for Clearing Credit Transaction
                    If mvarScrollID = 0 Then mvarScrollID = RN.NextNumber(Enums.EnumClass.RunningNumbersEnum.RunningNumbers_CreditClearing_ScrollNumber)
                Case Enums.EnumClass.TransactionNatureEnum.TransferDebit, Enums.EnumClass.TransactionNatureEnum.TransferCredit
                    'Scroll Number for Transfer Transaction
                    If mvarScrollID = 0 Then mvarScrollID = RN.NextNumber(Enums.EnumClass.RunningNumbersEnum.RunningNumbers_Transfer_ScrollNumber)
            End Select

            ' Or here does not short-circuit, so both sides are evaluated. Any voucher not taken
            ' from the term deposit module gets a fresh batch number, even when mvarTDBatchNumber
            ' is already set; for example, 5 is replaced by the next number. A term deposit
            ' voucher gets one only when it is an FDR interest payment with no batch number yet.
            If mvarVoucherTakenFrom <> Enums.EnumClass.ModuleTypesEnum.TermDepositModule Or _
               (mvarVoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.TermDepositModule And _
               mvarVoucherType = Enums.EnumClass.VoucherTypesEnum.FDRInterestPayment And mvarTDBatchNumber = 0) Then

                mvarTDBatchNumber = RN.NextNumber(Enums.EnumClass.RunningNumbersEnum.TDBatchNumber)
            End If
            ' A transaction code of 0 defaults to the branch code; for example, branch 12 with no
            ' code gives transaction code 12.
            If mvarTransactionCode = 0 Then
                mvarTransactionCode = mvarBranchCode
            End If
            RN = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AssignScrollID", g_modName)
        End Try

    End Sub

End Class
