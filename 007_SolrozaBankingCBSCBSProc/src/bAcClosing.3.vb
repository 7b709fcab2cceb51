' Authorises or rejects a pending account closure. The closing request row read through dAcClosing
' supplies the amounts, settlement mode, operator and charges. On pass, the code first validates
' the settlement mode and the transfer account. Then, inside a TransactionScope, one shared
' bDailyTransactions object posts paired vouchers for remittance, the settlement transfer leg,
' closing and balance charges, listed charges, accrued interest and charges, TDS, pending charges
' and the final settlement. After that it marks the account, the account master, the request, the
' status history, the customer, the cards and any pledged security as closed. On reject it
' restores the old status and cancels any remittance or cashier entry.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports System.Configuration

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bAcClosing : Inherits BusinessCommon

    ''' <summary>
    ''' Returns True when the closure was passed or rejected, and False when validation fails, with
    ''' the reason appended to ErrorStr. pnSpr is recorded as supervisor on the vouchers and status
    ''' rows, and pCloseNodeId as the entry and authorisation node. pntPassReject chooses between
    ''' the posting path and the restore path. The function name doubles as the result variable, so
    ''' branches that only assign PassReject still reach the final Return.
    ''' </summary>
    Public Function PassReject( _
                                ByVal pnSpr As Integer, _
                                ByVal pAcNo As Double, _
                                ByVal pntPassReject As TransactionPassRejectEnum, _
                                ByVal pCloseNodeId As Integer) As Boolean

        ' Declared before the Try so the Finally block can clear and dispose it. It is only filled
        ' when the final settlement carries a cashier entry.
        Dim dtCashierTrn As DataTable
        Dim intModDrIndCode As Integer
        Dim intAgClgIntRate As Decimal
        Dim intModifyRate As Decimal
        Dim intPenelIntRate As Decimal
        Dim intIndCode As Integer
        Dim CoustomerNo As Integer
        Dim oCashierTrnData As dCashierTransactions
        Dim lngServiceTaxVNo As Long
        Dim iBranch As Integer
        ' When IsBCPO is 1, these three are filled from the existing remittance transaction: the
        ' principal amount, commission plus exchange, and the scroll id that the later vouchers
        ' and PassTransferBatch reuse.
        Dim tmpTotal As Decimal
        Dim dblTotAmount As Decimal
        Dim iTrnNo As Integer

        Dim dtAcclosing As DataTable
        Dim dtPL As DataTable
        Dim intModCrIndCode As Integer
        Dim intCrRate As Decimal
        Dim dAmount As Decimal
        Dim strGradePattern As String
        Dim strChgDetails As String
        Dim dtLoanDetail As DataTable
        Dim oCustomerData As dCustomer
        Dim dRow As DataRow

        ' Used only through its GetRecord and InsertUpdateRecord calls on the request table. The
        ' request is re-read more than once below so each write starts from the stored row.
        Dim oAccountData As New dAccounts
        ' One instance carries every voucher in this method. Each block assigns the fields it
        ' needs before calling InsertUpdateRecord. Fields a block does not assign keep whatever
        ' the object holds from the previous block, such as ChequeAlpha, ScrollID, PayOrderType or
        ' CashierAuto.
        Dim oDailyTrans As New bDailyTransactions
        Dim oBrGradeCharges As New bBrGradeAcTypeCharges
        Dim oBranch As New bBranchMaster
        Dim oAccType As New bAccountType
        Dim oAcClosingData As New dAcClosing
        Dim oAcClosing As New bAcClosing
        Dim oChargeCalc As New bChargeCalc
        ' Stays 0 unless both charge pattern columns on the request are non-blank. It then rides
        ' as ActualCharge on the closing charge vouchers and is passed to the income record.
        Dim dblServiceCharges As Decimal = 0
        '--------------------------------------------

        Try
            ' Seconds allowed for the transaction scope. The pass path builds a TimeSpan of 0
            ' hours, 0 minutes and 60 seconds from it.
            Const TimeOutDefault As Integer = 60

            Dim time As TimeSpan
            Dim ScopeOpt As TransactionScopeOption
            Dim AccountClosingDate As Date

            ' Reads the closing request for this account. Both paths read row 0 of this table
            ' repeatedly, so the request must exist before anything else happens.
            dtAcclosing = oAcClosingData.GetRecord(pAcNo, "")

            ' A missing table or an empty one stops both pass and reject with Msg0243 appended to
            ' ErrorStr, before any write.
            If dtAcclosing Is Nothing OrElse dtAcclosing.Rows.Count = 0 Then

                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0243")
                PassReject = False
                Return False

            End If

            ' A non-zero ClosingAmount needs both an option type and a settlement mode. Val of a
            ' null column joined to "" is 0, so null counts as unset. For example, ClosingAmount
            ' 500 with a null ClosingCrDr fails here. Because And does not short-circuit, all
            ' three Val calls run every time.
            If Val(dtAcclosing.Rows(0)("ClosingAmount") & "") <> 0 And (Val(dtAcclosing.Rows(0)("OptionType") & "") = 0 Or Val(dtAcclosing.Rows(0)("ClosingCrDr") & "") = 0) Then
                ErrorStr = ErrorStr & "Transaction Type is Not Set" & "|"
                PassReject = False
                Return False
            End If

            ' Is 1 only when there is an amount to settle and a mode is recorded. A zero-amount
            ' closure skips every transfer-account check below.
            Dim iNeedToUpdateAmt As Integer = If(Val(dtAcclosing.Rows(0)("ClosingAmount") & "") = 0 OrElse IsDBNull(dtAcclosing.Rows(0)("ClosingCrDr")), 0, 1)

            ' Only the Credit and Debit modes involve a transfer account, so only those are
            ' validated; cash and clearing modes pass straight through. Option Strict Off lets the
            ' Object column be compared to the enum members without a cast.
            If CBool(iNeedToUpdateAmt) AndAlso CBool(dtAcclosing.Rows(0)("ClosingCrDr") = TransactionNatureEnum.Credit Or dtAcclosing.Rows(0)("ClosingCrDr") = TransactionNatureEnum.Debit) Then


                ' A transfer mode needs a target account. Val turns a null or blank
                ' ClosingTrsfAcNo into 0, which is rejected here while the amount is non-zero.
                If Val(dtAcclosing.Rows(0)("ClosingTrsfAcNo") & "") = 0 _
                    AndAlso Val(dtAcclosing.Rows(0)("ClosingAmount") & "") <> 0 Then
                    ErrorStr = ErrorStr & "Transfer A/c No. is invalid !" & "|"
                    PassReject = False
                    Return False

                End If

                ' Working date used for the balance check below. It is fetched again after
                ' validation and dates every voucher posted on pass. CloseDate from the request is
                ' kept separately for interest periods, the cashier lookup and the customer
                ' record.
                AccountClosingDate = FetchWorkingDate(0)

                ' The settlement cannot transfer into the account being closed. The comparison is
                ' late-bound, between the row's Object value and the Double argument.
                If dtAcclosing.Rows(0)("ClosingTrsfAcNo") = pAcNo Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0132") & "|" ' "Transfer Account Can not be this Account|"
                    PassReject = False
                    Return False

                End If

                'check if enough balance is availabel in the account

                'Check to see whether the account is valid

                If oDailyTrans.Accounts.GetRecord(dtAcclosing.Rows(0)("ClosingTrsfAcNo"), Nothing, 0, 0, True, True) Then
                    ' GetRecord only loads the transfer account; IsValidAccount decides whether it
                    ' may be used. Either failure refuses the closure before anything is posted.
                    If oDailyTrans.Accounts.IsValidAccount Then
                        'You can transfer amount to Saving or Current account only
                        If oDailyTrans.Accounts.BaseType = 2 Or _
                                             oDailyTrans.Accounts.BaseType = 3 Or _
                                             oDailyTrans.Accounts.BaseType = 4 Or _
                                             oDailyTrans.Accounts.BaseType = 1 Then

                        Else
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0133") & "|" ' "You can transfer amount to Saving or Current account only|"
                            PassReject = False
                            Return False

                        End If

                        ' Only a debit on the transfer account can leave its balance short, so
                        ' only that mode is tested. A credit into the transfer account needs no
                        ' balance check.
                        If dtAcclosing.Rows(0)("ClosingCrDr") = TransactionNatureEnum.Debit Then

                            ' These fields prepare oDailyTrans for IsValidForBalanceShort only.
                            ' Nothing is inserted here, and the pass path overwrites all of them
                            ' before the first voucher.
                            With oDailyTrans

                                .BranchCode = iBranch

                                .AcNo = Val(dtAcclosing.Rows(0)("ClosingTrsfAcNo") & "")

                                .TrnDate = AccountClosingDate

                                .Amount = Val(dtAcclosing.Rows(0)("ClosingAmount") & "")


                                .CrDr = TransactionNatureEnum.Debit
                                .Particulars = ""

                                .TrnType = 3
                                .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                                .Supervisor = dtAcclosing.Rows(0)("ClosingOperator")
                                .EntryTime = TimeOfDay
                                .ChequeNumber = 0
                                .ChequeDate = CloseDate
                                .Authorised = 1
                                .SystemGenerated = 1
                                .EntryNode = 1
                                .AuthorisationTime = Now
                                .AuthorisationNode = 1
                                .DenominationFlag = 1
                                .TrnProcessType = TransProcessEnum.SystemProcess
                                .VoucherTakenFrom = ModuleTypesEnum.Vouchers
                                .VoucherType = VoucherTypesEnum.BDAC

                                ' On failure, the transfer account's error and warning texts are
                                ' appended together and the closure is refused.
                                If .IsValidForBalanceShort = False Then
                                    ErrorStr = ErrorStr & "Transfer A/c No : " & .ErrorStr & .WarningMessages ' "Transfer A/c No : " & .ErrorStr & .WarningMessages
                                    PassReject = False
                                    Return False

                                End If

                            End With
                        End If
                    Else
                        ' Reached when the transfer account loads but IsValidAccount rejects it.
                        ' The account object's own error text follows the Msg0131 message.
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0131") & oDailyTrans.Accounts.ErrorStr & "|" ' "Invalid Account No: " & oDailyTrans.Accounts.ErrorStr & "|"
                        PassReject = False
                        Return False

                    End If
                Else
                    ' Reached when the transfer account cannot be loaded at all.
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0131") & "|" ' "Invalid Account No|"
                    PassReject = False
                    Return False
                End If

            End If

            ' Acno and CloseDate are class members, not locals. Acno is the account every
            ' closing-side voucher below posts to. CloseDate is the request's own closing date,
            ' which is distinct from the working date used as TrnDate.
            Acno = pAcNo
            CloseDate = GetDateFromDB(dtAcclosing.Rows(0)("ClosingDate"))
            ' Every voucher in both paths is booked under this branch, which comes from the
            ' request rather than from the account record.
            iBranch = dtAcclosing.Rows(0)("ClosingBranch")

            ' Loads the closing account into oDailyTrans.Accounts, then its account type. oAccType
            ' supplies the GL accounts used by the interest, charge and TDS pairs below, so it
            ' must be loaded before any posting.
            oDailyTrans.Accounts.GetRecord(pAcNo, Nothing, 0, 0, True, True)
            oAccType.GetRecord(oDailyTrans.Accounts.AcType, oDailyTrans.Accounts.CurrencyCode)

            ' Fetched again because the validation block only sets it for the transfer modes.
            AccountClosingDate = FetchWorkingDate(0)

            ' Pass posts vouchers and closes the account inside a transaction scope. The Else
            ' branch restores the account without a scope.
            If pntPassReject = TransactionPassRejectEnum.Pass Then

                time = New TimeSpan(0, 0, TimeOutDefault)

                ' With ACCLOSESCOPE set to "1", the closure joins or creates an ambient
                ' transaction, so vouchers and status updates commit or roll back together. With
                ' any other value or no key it uses Suppress: the work runs outside any ambient
                ' transaction and Complete does not group it.
                If ConfigurationManager.AppSettings.Get("ACCLOSESCOPE") = "1" Then
                    ScopeOpt = TransactionScopeOption.Required
                Else
                    ScopeOpt = TransactionScopeOption.Suppress
                End If


                ' The 60-second timeout covers the whole posting sequence. Under Required, an
                ' exception raised before Complete leaves the scope uncompleted, and disposing it
                ' at End Using rolls the work back.
                Using txScope As New TransactionScope(ScopeOpt, time)

                    ' Starts as success. Inside the scope only a failed BCPO PassTrn near the end
                    ' clears it.
                    PassReject = True

                    ' BCPO requests already have a transaction recorded under DailyTrnNo. This
                    ' block reads its amount, charges and scroll id, then passes its batch.
                    If Val(dtAcclosing.Rows(0)("IsBCPO") & "") = 1 Then

                        With oDailyTrans
                            ' Looks the transaction up by request branch, request closing date and
                            ' DailyTrnNo, using 0 when DailyTrnNo is null. Supervisor and node are
                            ' set on the loaded object so the pass below records this authoriser.
                            If .GetRecord(dtAcclosing.Rows(0)("ClosingBranch"), CloseDate, IIf(IsDBNull(dtAcclosing.Rows(0)("DailyTrnNo")), 0, dtAcclosing.Rows(0)("DailyTrnNo")), Nothing, Nothing) Then
                                ' Commission plus exchange is the extra amount to debit from the
                                ' closing account. tmpTotal keeps the principal for the settlement
                                ' step later.
                                dblTotAmount = .RemitDetails.Commission + .RemitDetails.Exchange
                                iTrnNo = .ScrollID
                                tmpTotal = .Amount
                                .Supervisor = pnSpr
                                .AuthorisationNode = pCloseNodeId
                            End If
                            ' strVoucherStr gains one entry per voucher: TrnAuto, " : ", AcNo,
                            ' three spaces, Amount, then Cr when CrDr is below CashDebit and Dr
                            ' otherwise, closed by "|". For example, TrnAuto 501, AcNo 1002003 and
                            ' Amount 250 with a Cr direction give "501 : 1002003   250Cr|".
                            strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                        End With

                        ' When charges exist, a separate commission debit is posted and then the
                        ' principal is handled. With no charges, only the existing batch is
                        ' passed.
                        If dblTotAmount > 0 Then

                            With oDailyTrans

                                .BranchCode = iBranch
                                .AcNo = Acno
                                .TrnDate = AccountClosingDate

                                ' The Decimal is never DBNull, so this always assigns dblTotAmount
                                ' itself.
                                .Amount = IIf(IsDBNull(dblTotAmount), 0, dblTotAmount)
                                .CrDr = TransactionNatureEnum.Debit
                                .TrnType = 3
                                .Particulars = " Transfer for Commission on PO/DD while Ac closing : AcNo = " & .RemitDetails.Acno
                                .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                                .VoucherType = VoucherTypesEnum.BDAC
                                .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                                .EntryTime = TimeOfDay
                                .EntryNode = pCloseNodeId
                                .AuthorisationTime = Now
                                .AuthorisationNode = pCloseNodeId
                                .DenominationFlag = 1
                                ' Reusing the remittance scroll id places this debit in the same
                                ' batch that PassTransferBatch authorises below.
                                .ScrollID = iTrnNo
                                .ChequeDate = .TrnDate
                                .TrnProcessType = TransProcessEnum.AccountClosing

                                ' With Option Strict Off, a Decimal used as a condition converts
                                ' to Boolean. Any non-zero amount, positive or negative, posts; 0
                                ' skips. The same test guards most vouchers below.
                                If .Amount Then
                                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                        strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                    End If
                                End If

                            End With

                            ' Principal leg: the amount ends as tmpTotal, the principal read from
                            ' the remittance, debited from the closing account under the same
                            ' scroll id.
                            With oDailyTrans

                                .BranchCode = iBranch
                                .AcNo = Acno
                                .TrnDate = AccountClosingDate

                                .Amount = IIf(IsDBNull(dblTotAmount), 0, dblTotAmount) + tmpTotal
                                .Amount = tmpTotal
                                .CrDr = TransactionNatureEnum.Debit
                                .TrnType = 3
                                .Particulars = " Transfer for PO/DD on Ac close : AcNo = " & .RemitDetails.Acno
                                .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                                .VoucherType = VoucherTypesEnum.BDAC
                                .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                                .EntryTime = TimeOfDay
                                .EntryNode = pCloseNodeId
                                .AuthorisationTime = Now
                                .AuthorisationNode = pCloseNodeId
                                .DenominationFlag = 1
                                .ScrollID = iTrnNo
                                .ChequeDate = .TrnDate
                                .TrnProcessType = TransProcessEnum.AccountClosing

                                If .Amount Then

                                    If Val(dtAcclosing.Rows(0)("IsBCPO") & "") <> 1 Then

                                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                            .Supervisor = pnSpr
                                            .AuthorisationNode = pCloseNodeId
                                            If .PassTransferBatch(TransactionPassRejectEnum.Pass, iTrnNo, iBranch, Nothing) Then
                                            End If

                                            strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"

                                        End If
                                    Else
                                        ' No new voucher is inserted on this branch. The batch
                                        ' under iTrnNo is passed, and the object's current values
                                        ' are logged to strVoucherStr.
                                        .PassTransferBatch(TransactionPassRejectEnum.Pass, iTrnNo, iBranch, Nothing)
                                        strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"

                                    End If
                                End If

                            End With
                        Else
                            ' Without commission or exchange, the batch under iTrnNo is passed
                            ' without adding any voucher.
                            With oDailyTrans
                                .PassTransferBatch(TransactionPassRejectEnum.Pass, iTrnNo, iBranch, Nothing)
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                            End With
                        End If
                    End If

                    ' Posts the leg on the transfer account for settlement codes 3 and 6, which
                    ' the final settlement block maps to Debit and Credit. It runs only for
                    ' non-BCPO requests with a non-zero amount. IsDBNull is tested first with
                    ' OrElse, so a null IsBCPO counts as non-BCPO and is never compared.
                    If ((Val(dtAcclosing.Rows(0)("ClosingCrDr") & "") = 3 Or Val(dtAcclosing.Rows(0)("ClosingCrDr") & "") = 6) And (IsDBNull(dtAcclosing.Rows(0)("IsBCPO")) OrElse dtAcclosing.Rows(0)("IsBCPO") <> 1)) AndAlso IIf(IsDBNull(dtAcclosing.Rows(0)("ClosingAmount")), 0, Math.Abs(Val(dtAcclosing.Rows(0)("ClosingAmount") & ""))) <> 0 Then

                        With oDailyTrans

                            .BranchCode = iBranch
                            ' A null transfer account becomes 0. The transfer modes were already
                            ' checked for a non-zero account during validation.
                            .AcNo = IIf(IsDBNull(dtAcclosing.Rows(0)("ClosingTrsfAcNo")), 0, dtAcclosing.Rows(0)("ClosingTrsfAcNo"))
                            .TrnDate = AccountClosingDate

                            ' Math.Abs makes a negative stored amount post as a positive figure,
                            ' so the direction comes only from CrDr.
                            .Amount = IIf(IsDBNull(dtAcclosing.Rows(0)("ClosingAmount")), 0, Math.Abs(Val(dtAcclosing.Rows(0)("ClosingAmount") & "")))
                            ' Assigns the stored settlement code directly. The final settlement
                            ' block, by contrast, converts codes 1 to 6 into enum members.
                            .CrDr = dtAcclosing.Rows(0)("ClosingCrDr")
                            ' The request's particulars follow the fixed text. The whole string is
                            ' trimmed and cut to 200 characters.
                            .Particulars = Left(("A/c Close - Final Settlement Amount" & " " & dtAcclosing.Rows(0)("particulars").ToString()).Trim, 200)

                            ' A zero or null request TrnType falls back to type 3.
                            If Val(dtAcclosing.Rows(0)("TrnType") & "") = 0 Then
                                .TrnType = 3
                            Else
                                .TrnType = Val(dtAcclosing.Rows(0)("TrnType") & "")
                            End If

                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay

                            ' Cheque details apply only when this leg is a debit and the request
                            ' has a non-blank cheque number. Otherwise the voucher uses cheque 0
                            ' dated on the transaction date.
                            If .CrDr = TransactionNatureEnum.Debit Then

                                If IsDBNull(dtAcclosing.Rows(0)("ClosingChequeNo")) OrElse Trim(dtAcclosing.Rows(0)("ClosingChequeNo")) = "" Then
                                    .ChequeNumber = 0
                                    .ChequeDate = .TrnDate
                                Else
                                    .ChequeAlpha = dtAcclosing.Rows(0)("ClosingChequeAlpha").ToString
                                    .ChequeNumber = dtAcclosing.Rows(0)("ClosingChequeNo")
                                    .ChequeDate = GetDateFromDB(dtAcclosing.Rows(0)("ClosingChequeDate"))
                                End If
                            Else
                                .ChequeNumber = 0
                                .ChequeDate = .TrnDate
                            End If

                            .Authorised = 1
                            .SystemGenerated = 1
                            .EntryNode = pCloseNodeId

                            .AuthorisationTime = Now
                            .AuthorisationNode = pCloseNodeId
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC

                            ' The insert result is not tested; the entry is appended to
                            ' strVoucherStr either way.
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                            strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                        End With

                    End If


                    With oDailyTrans.Accounts

                    End With

                    With oDailyTrans

                        ' Pattern and sub-pattern from the request drive the run-time charge
                        ' calculation. Null columns become empty strings so the Trim calls below
                        ' work on text.
                        strGradePattern = IIf(IsDBNull(dtAcclosing.Rows(0)("CloseChgPatt")), "", dtAcclosing.Rows(0)("CloseChgPatt"))
                        strChgDetails = IIf(IsDBNull(dtAcclosing.Rows(0)("CloseChgSubPatt")), "", dtAcclosing.Rows(0)("CloseChgSubPatt"))

                        ' Both values must be non-blank, otherwise dblServiceCharges stays 0.
                        ' Charge code 13 here is the same code used below to look up the PL
                        ' account for closing charges.
                        If strGradePattern.Trim <> "" And strChgDetails.Trim <> "" Then
                            dblServiceCharges = oChargeCalc.GetRunTimeChgForPatternSubPattern(Acno, 13, strGradePattern, strChgDetails, 0, 0, 0, gBranchCode(Acno), False, False, 0, 0, "", "", 0, False, 0, 0)
                        End If


                        ' Fixed closing charge, debited from the account. The amount is the
                        ' request's ClosingCharges, or 0 when null.
                        .BranchCode = iBranch
                        .AcNo = Acno
                        .TrnDate = AccountClosingDate
                        .ChequeNumber = 0
                        .ChequeDate = .TrnDate
                        .Amount = IIf(IsDBNull(dtAcclosing.Rows(0)("ClosingCharges")), 0, dtAcclosing.Rows(0)("ClosingCharges"))
                        .CrDr = TransactionNatureEnum.Debit
                        .TrnType = 3
                        .Particulars = " Closing Charges : AcNo = " & dtAcclosing.Rows(0)("Acno")
                        .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                        .Supervisor = pnSpr
                        .EntryTime = TimeOfDay
                        .Authorised = 1
                        .SystemGenerated = 1
                        .EntryNode = pCloseNodeId
                        .AuthorisationTime = Now
                        .AuthorisationNode = pCloseNodeId
                        .DenominationFlag = 1
                        .TrnProcessType = TransProcessEnum.AccountClosing
                        .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                        .VoucherType = VoucherTypesEnum.BDAC
                        ' ActualCharge carries the computed run-time charge beside the posted
                        ' amount. It is reset to 0 after the insert so later vouchers on the
                        ' shared object do not carry it.
                        If .Amount Then
                            .ActualCharge = dblServiceCharges
                            strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                            .InsertUpdateRecord(DataUpdateEnum.Insert)

                            ' Keeps this voucher's TrnAuto. The per-charge loop below may
                            ' overwrite it, and the final value is saved as DailyTrnNo on the
                            ' request.
                            trnDailtAuto = oDailyTrans.TrnAuto
                            .ActualCharge = 0


                        End If
                    End With


                    With oDailyTrans

                        ' Resolves the PL account for charge code 13 through the branch's grade
                        ' and the account type. The same oBrGradeCharges result also feeds the
                        ' periodical, minimum balance and average balance credits until the
                        ' per-charge loop reloads it.
                        oBranch.GetRecord(.Accounts.BranchCode)
                        oBrGradeCharges.GetRecord(Val(oBranch.BranchGrade), .Accounts.AcType, 13)
                        ' Reloads the account master. The accrued interest and charge figures read
                        ' further down come from this record.
                        .Accounts.AccountMaster.GetRecord(pAcNo, True)
                        ' The PL credit is posted only when a PL account is configured; the debit
                        ' above is posted either way.
                        If Val(CStr(oBrGradeCharges.PLAcNo) & "") > 0 Then
                            .BranchCode = iBranch
                            .AcNo = oBrGradeCharges.PLAcNo

                            .TrnDate = AccountClosingDate
                            .ChequeNumber = 0
                            .ChequeDate = .TrnDate
                            .Amount = IIf(IsDBNull(dtAcclosing.Rows(0)("ClosingCharges")), 0, dtAcclosing.Rows(0)("ClosingCharges"))
                            .CrDr = TransactionNatureEnum.Credit
                            .TrnType = 3
                            .Particulars = " Closing Charges : AcNo = " & dtAcclosing.Rows(0)("Acno")
                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .EntryNode = pCloseNodeId
                            .AuthorisationTime = Now
                            .AuthorisationNode = pCloseNodeId
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC

                            ' The request's ServiceTaxVoucherInfo is attached only when this
                            ' object's default member, indexed by the PL account, returns 2.
                            ' Otherwise the field is cleared.
                            If Me(oBrGradeCharges.PLAcNo) = 2 Then
                                .ServiceTaxVoucherInfo = dtAcclosing.Rows(0)("ServiceTaxVoucherInfo") & ""
                            Else
                                .ServiceTaxVoucherInfo = ""
                            End If

                            If .Amount Then
                                .ActualCharge = dblServiceCharges
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                                ' Records the credit in the income record with the request's
                                ' pattern, sub-pattern, computed charge and posted amount. The
                                ' leading 1 and the 38 are passed as they stand.
                                AddRecToIncomeLekage(1, .BranchCode, .TrnDate, .TrnAuto, dtAcclosing.Rows(0)("Acno"), .AcNo, .CrDr, .Particulars, 38, dtAcclosing.Rows(0)("CloseChgPatt").ToString, dtAcclosing.Rows(0)("CloseChgSubPatt").ToString, dblServiceCharges, .Amount, 0, 0)
                                .ActualCharge = 0

                            End If
                            ' Cleared after the block so later vouchers on the shared object do
                            ' not inherit it.
                            .ServiceTaxVoucherInfo = ""
                        End If
                    End With

                    ' Periodical closing charges use the same debit-then-PL-credit pairing as the
                    ' fixed charge, but without ActualCharge or an income record.
                    With oDailyTrans
                        .BranchCode = iBranch
                        .AcNo = Acno
                        .TrnDate = AccountClosingDate
                        .ChequeNumber = 0
                        .ChequeDate = .TrnDate
                        .Amount = IIf(IsDBNull(dtAcclosing.Rows(0)("ClosingPeriodChg")), 0, dtAcclosing.Rows(0)("ClosingPeriodChg"))
                        .CrDr = TransactionNatureEnum.Debit
                        .TrnType = 3
                        .Particulars = " Periodical Closing Charges : AcNo = " & dtAcclosing.Rows(0)("Acno")
                        .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                        .Supervisor = pnSpr
                        .EntryTime = TimeOfDay
                        .Authorised = 1
                        .SystemGenerated = 1
                        .DenominationFlag = 1
                        .EntryNode = pCloseNodeId
                        .AuthorisationTime = Now
                        .AuthorisationNode = pCloseNodeId
                        .TrnProcessType = TransProcessEnum.AccountClosing
                        .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                        .VoucherType = VoucherTypesEnum.BDAC

                        If .Amount Then
                            strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If
                    End With

                    ' Uses the charge code 13 PL account loaded for the fixed closing charge.
                    With oDailyTrans
                        If Val(CStr(oBrGradeCharges.PLAcNo) & "") > 0 Then
                            .BranchCode = iBranch
                            .AcNo = oBrGradeCharges.PLAcNo
                            .TrnDate = AccountClosingDate
                            .ChequeNumber = 0
                            .ChequeDate = .TrnDate
                            .Amount = IIf(IsDBNull(dtAcclosing.Rows(0)("ClosingPeriodChg")), 0, dtAcclosing.Rows(0)("ClosingPeriodChg"))
                            .CrDr = TransactionNatureEnum.Credit
                            .TrnType = 3
                            .Particulars = " Periodical Closing Charges : AcNo = " & dtAcclosing.Rows(0)("Acno")
                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .EntryNode = pCloseNodeId
                            .AuthorisationTime = Now
                            .AuthorisationNode = pCloseNodeId
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                        End If
                    End With

                    ' Minimum balance charge from MinBalChg, debited from the account. A null or
                    ' zero value posts nothing.
                    With oDailyTrans
                        .BranchCode = iBranch
                        .AcNo = Acno
                        .TrnDate = AccountClosingDate
                        .ChequeNumber = 0
                        .ChequeDate = .TrnDate
                        .Amount = IIf(IsDBNull(dtAcclosing.Rows(0)("MinBalChg")), 0, dtAcclosing.Rows(0)("MinBalChg"))
                        .CrDr = TransactionNatureEnum.Debit
                        .TrnType = 3
                        .Particulars = "Minimum Balance - Closing Charges : AcNo = " & dtAcclosing.Rows(0)("Acno")
                        .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                        .Supervisor = pnSpr
                        .EntryTime = TimeOfDay
                        .Authorised = 1
                        .SystemGenerated = 1
                        .DenominationFlag = 1
                        .EntryNode = pCloseNodeId
                        .AuthorisationTime = Now
                        .AuthorisationNode = pCloseNodeId
                        .TrnProcessType = TransProcessEnum.AccountClosing
                        .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                        .VoucherType = VoucherTypesEnum.BDAC
                        If .Amount Then
                            strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If
                    End With

                    ' PL credit for the minimum balance charge, again keyed on the charge code 13
                    ' lookup.
                    With oDailyTrans
                        If Val(CStr(oBrGradeCharges.PLAcNo) & "") > 0 Then
                            .BranchCode = iBranch
                            .AcNo = oBrGradeCharges.PLAcNo
                            .TrnDate = AccountClosingDate
                            .ChequeNumber = 0
                            .ChequeDate = .TrnDate
                            .Amount = IIf(IsDBNull(dtAcclosing.Rows(0)("MinBalChg")), 0, dtAcclosing.Rows(0)("MinBalChg"))
                            .CrDr = TransactionNatureEnum.Credit
                            .TrnType = 3
                            .Particulars = "Minimum Balance - Closing Charges : AcNo = " & dtAcclosing.Rows(0)("Acno")
                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .EntryNode = pCloseNodeId
                            .AuthorisationTime = Now
                            .AuthorisationNode = pCloseNodeId
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                        End If

                    End With

                    ' The amount comes from AvgBalChg. The matching PL credit below needs the same
                    ' positive PLAcNo.
                    With oDailyTrans 'Avg Bal Charge
                        .BranchCode = iBranch
                        .AcNo = Acno
                        .TrnDate = AccountClosingDate
                        .ChequeNumber = 0
                        .ChequeDate = .TrnDate
                        .Amount = IIf(IsDBNull(dtAcclosing.Rows(0)("AvgBalChg")), 0, dtAcclosing.Rows(0)("AvgBalChg"))
                        .CrDr = TransactionNatureEnum.Debit
                        .TrnType = 3
                        .Particulars = "Average Balance - Closing Charges : AcNo = " & dtAcclosing.Rows(0)("Acno")
                        .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                        .Supervisor = pnSpr
                        .EntryTime = TimeOfDay
                        .Authorised = 1
                        .SystemGenerated = 1
                        .DenominationFlag = 1
                        .EntryNode = pCloseNodeId
                        .AuthorisationTime = Now
                        .AuthorisationNode = pCloseNodeId
                        .TrnProcessType = TransProcessEnum.AccountClosing
                        .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                        .VoucherType = VoucherTypesEnum.BDAC
                        If .Amount Then
                            strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If
                    End With

                    With oDailyTrans 'Avg Bal Charge
                        If Val(CStr(oBrGradeCharges.PLAcNo) & "") > 0 Then
                            .BranchCode = iBranch
                            .AcNo = oBrGradeCharges.PLAcNo
                            .TrnDate = AccountClosingDate
                            .ChequeNumber = 0
                            .ChequeDate = .TrnDate
                            .Amount = IIf(IsDBNull(dtAcclosing.Rows(0)("AvgBalChg")), 0, dtAcclosing.Rows(0)("AvgBalChg"))
                            .CrDr = TransactionNatureEnum.Credit
                            .TrnType = 3
                            .Particulars = "Average Balance - Closing Charges : AcNo = " & dtAcclosing.Rows(0)("Acno")
                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .EntryNode = pCloseNodeId
                            .AuthorisationTime = Now
                            .AuthorisationNode = pCloseNodeId
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                        End If
                    End With

                    ' Loads the extra closing charges marked applicable with a non-zero amount for
                    ' this account, joined to the charge master. Acno is placed into the SQL text
                    ' as a number.
                    dtLoanDetail = New dLoanDetails().OpenDataTableNew("select a.ChargesNo,Description,a.ChargesAmount from AcCloseCharges a,chargesmaster m where a.ChargesNo =m.ChargesNo  and acno = " & Acno & " and a.Applicable = 1 and a.ChargesAmount <> 0", "")
                    ' For each charge row, the account is debited first. Then the PL account is
                    ' looked up by that row's charge number, so a charge without a configured PL
                    ' account still debits the account.
                    For Each dr As DataRow In dtLoanDetail.Rows
                        With oDailyTrans
                            .BranchCode = iBranch
                            .AcNo = Acno
                            .TrnDate = AccountClosingDate
                            .ChequeNumber = 0
                            .ChequeDate = .TrnDate
                            .Amount = Val(dr("ChargesAmount") & "")
                            .CrDr = TransactionNatureEnum.Debit
                            .TrnType = 3
                            .Particulars = " Closing Charges : AcNo = " & dtAcclosing.Rows(0)("Acno")
                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .EntryNode = pCloseNodeId
                            .AuthorisationTime = Now
                            .AuthorisationNode = pCloseNodeId
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC

                            ' trnDailtAuto ends as the TrnAuto of the last row debited here,
                            ' replacing the fixed closing charge value.
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                                trnDailtAuto = oDailyTrans.TrnAuto
                                .ActualCharge = 0
                            End If
                        End With

                        With oDailyTrans

                            oBranch.GetRecord(.Accounts.BranchCode)
                            ' Replaces the charge code 13 lookup with this row's ChargesNo.
                            ' Nothing after the loop reads oBrGradeCharges.
                            oBrGradeCharges.GetRecord(Val(oBranch.BranchGrade), .Accounts.AcType, Val(dr("ChargesNo") & ""))
                            .Accounts.AccountMaster.GetRecord(pAcNo, True)
                            If Val(CStr(oBrGradeCharges.PLAcNo) & "") > 0 Then
                                .BranchCode = iBranch
                                .AcNo = oBrGradeCharges.PLAcNo
                                .TrnDate = AccountClosingDate
                                .ChequeNumber = 0
                                .ChequeDate = .TrnDate
                                .Amount = Val(dr("ChargesAmount") & "")
                                .CrDr = TransactionNatureEnum.Credit
                                .TrnType = 3
                                .Particulars = " Closing Charges : AcNo = " & dtAcclosing.Rows(0)("Acno")
                                .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                                .Supervisor = pnSpr
                                .EntryTime = TimeOfDay
                                .Authorised = 1
                                .SystemGenerated = 1
                                .EntryNode = pCloseNodeId
                                .AuthorisationTime = Now
                                .AuthorisationNode = pCloseNodeId
                                .DenominationFlag = 1
                                .TrnProcessType = TransProcessEnum.AccountClosing
                                .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                                .VoucherType = VoucherTypesEnum.BDAC
                                If .Amount Then
                                    strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                                    .ActualCharge = 0
                                End If
                                .ServiceTaxVoucherInfo = ""
                            End If
                        End With

                    Next

                    ' dNewDate supplies the interest application table. A row is added to it only
                    ' when credit interest is posted below.
                    Dim oNewDateDatta As New dNewDate
                    Dim dtIntModify As DataTable

                    Dim dtLastModifDate As Object

                    dtIntModify = oNewDateDatta.GetIntAppDetailsRs

                    ' Posts each accrued figure held on the account master as a pair on the shared
                    ' object: one leg on the closing account and the opposite leg on a GL account
                    ' from oAccType. Rates, indicator codes and the last application date are
                    ' collected along the way for the interest application row.
                    With oDailyTrans

                        ' Accrued debit interest is debited from the account and credited to
                        ' InterestReceivedAccount, both with transaction type 21.
                        If .Accounts.AccountMaster.DrInterest > 0 Then

                            intModifyRate = .Accounts.AccountMaster.DrInterest
                            dtLastModifDate = .Accounts.AccountMaster.DrInterestApplDate

                            intModDrIndCode = .Accounts.AccountMaster.InterestIndDr


                            .BranchCode = iBranch
                            .AcNo = Acno
                            .ChequeNumber = 0
                            ' ChequeDate is taken before TrnDate is assigned on the next line, so
                            ' it uses the date still on the object from the previous voucher.
                            .ChequeDate = .TrnDate
                            .TrnDate = AccountClosingDate
                            .Amount = IIf(IsDBNull(.Accounts.AccountMaster.DrInterest), 0, .Accounts.AccountMaster.DrInterest)
                            .CrDr = TransactionNatureEnum.Debit
                            .TrnType = 21

                            ' Bank nature 11 changes only the particulars text; the postings are
                            ' the same for every nature.
                            If GetBankNature() = 11 Then
                                .Particulars = " Current OD Interest on Account"

                            Else
                                .Particulars = " Interest on Account "

                            End If

                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If

                            .BranchCode = iBranch
                            .AcNo = oAccType.InterestReceivedAccount
                            .TrnDate = AccountClosingDate
                            .Amount = IIf(IsDBNull(.Accounts.AccountMaster.DrInterest), 0, .Accounts.AccountMaster.DrInterest)
                            .CrDr = TransactionNatureEnum.Credit
                            .TrnType = 21

                            If GetBankNature() = 11 Then
                                .Particulars = " Current OD Interest on Account " & .Accounts.AcNo
                            Else
                                .Particulars = " Interest on Account : " & .Accounts.AcNo
                            End If

                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                        End If


                        ' Second debit interest figure, posted the same way. Each block that sets
                        ' intModifyRate overwrites it, so the application row receives the last of
                        ' them.
                        If .Accounts.AccountMaster.InterestInd7 > 0 Then

                            intModifyRate = .Accounts.AccountMaster.InterestInd7
                            dtLastModifDate = .Accounts.AccountMaster.DrInterestApplDate

                            intModDrIndCode = .Accounts.AccountMaster.InterestIndDr


                            .BranchCode = iBranch

                            .AcNo = Acno
                            .TrnDate = AccountClosingDate
                            .ChequeNumber = 0
                            .ChequeDate = .TrnDate

                            .Amount = IIf(IsDBNull(.Accounts.AccountMaster.InterestInd7), 0, .Accounts.AccountMaster.InterestInd7)
                            .CrDr = TransactionNatureEnum.Debit
                            .TrnType = 21
                            If GetBankNature() = 11 Then
                                .Particulars = " OD Interest on Account"
                            Else
                                .Particulars = " Interest Ind7 on Account"
                            End If

                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If


                            .BranchCode = iBranch
                            .AcNo = oAccType.InterestReceivedAccount
                            .TrnDate = AccountClosingDate
                            .ChequeNumber = 0
                            .ChequeDate = .TrnDate
                            .Amount = IIf(IsDBNull(.Accounts.AccountMaster.InterestInd7), 0, .Accounts.AccountMaster.InterestInd7)
                            .CrDr = TransactionNatureEnum.Credit
                            .TrnType = 21
                            If GetBankNature() = 11 Then
                                .Particulars = " OD Interest on Account"
                            Else
                                .Particulars = " Interest Ind7 on Account "
                            End If


                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)

                                'roll back intrest entries

                                If GetBankNature() = 11 Then
                                    ' For bank nature 11, after the income credit the same amount
                                    ' is also debited from InterestPayableAccount and credited to
                                    ' InterestReceivableGLAcno with type 3. These entries are not
                                    ' added to strVoucherStr.
                                    .AcNo = oAccType.InterestPayableAccount
                                    .CrDr = TransactionNatureEnum.Debit
                                    .TrnType = 3

                                    ' Particulars are appended rather than replaced, so the second
                                    ' entry carries both suffixes. For example: " OD Interest on
                                    ' Account Payable Revers For A/c 7001 Receivable Revers For
                                    ' A/c 7002".
                                    .Particulars = .Particulars & " Payable Revers For A/c " & .AcNo
                                    .VoucherType = VoucherTypesEnum.BDAC
                                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                                    .AcNo = oAccType.InterestReceivableGLAcno
                                    .CrDr = TransactionNatureEnum.Credit
                                    .TrnType = 3
                                    .Particulars = .Particulars & " Receivable Revers For A/c " & .AcNo
                                    .VoucherType = VoucherTypesEnum.BDAC
                                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                                End If

                            End If

                        End If

                        'OD interest
                        If GetBankNature() = 11 AndAlso .Accounts.AccountMaster.PenalInterestInd7 > 0 Then

                            ' Extra interest is posted only for bank nature 11. It uses the same
                            ' pair, and the reversal runs against the penal interest payable and
                            ' receivable GL accounts.
                            intModifyRate = .Accounts.AccountMaster.PenalInterestInd7
                            dtLastModifDate = .Accounts.AccountMaster.DrInterestApplDate

                            intModDrIndCode = .Accounts.AccountMaster.InterestIndDr


                            .BranchCode = iBranch

                            .AcNo = Acno
                            .TrnDate = AccountClosingDate
                            .ChequeNumber = 0
                            .ChequeDate = .TrnDate

                            .Amount = IIf(IsDBNull(.Accounts.AccountMaster.PenalInterestInd7), 0, .Accounts.AccountMaster.PenalInterestInd7)
                            .CrDr = TransactionNatureEnum.Debit
                            .TrnType = 21
                            .Particulars = " Extra Interest on Account"

                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If

                            ' The income side of the extra interest also goes to
                            ' InterestReceivedAccount; only the reversal uses the penal GL
                            ' accounts.
                            .BranchCode = iBranch
                            .AcNo = oAccType.InterestReceivedAccount
                            .TrnDate = AccountClosingDate
                            .ChequeNumber = 0
                            .ChequeDate = .TrnDate
                            .Amount = IIf(IsDBNull(.Accounts.AccountMaster.PenalInterestInd7), 0, .Accounts.AccountMaster.PenalInterestInd7)
                            .CrDr = TransactionNatureEnum.Credit
                            .TrnType = 21
                            .Particulars = " Extra Interest from Account " & Acno
                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)

                                'roll back intrest entries

                                If GetBankNature() = 11 Then
                                    .AcNo = oAccType.PenalIntPayableAccount
                                    .CrDr = TransactionNatureEnum.Debit
                                    .TrnType = 3

                                    .Particulars = .Particulars & " Payable Revers For A/c " & .AcNo
                                    .VoucherType = VoucherTypesEnum.BDAC
                                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                                    .AcNo = oAccType.PenalIntReceivableGLAcno
                                    .CrDr = TransactionNatureEnum.Credit
                                    .TrnType = 3
                                    .Particulars = .Particulars & " Receivable Revers For A/c " & .AcNo
                                    .VoucherType = VoucherTypesEnum.BDAC
                                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                                End If
                            End If

                        End If

                        ' Unrecovered charges are settled for bank natures 11 and 20: the account
                        ' is debited with type 15 and ChargeReceivedAccount is credited.
                        If GetBankNature() = 11 OrElse GetBankNature() = 20 Then
                            If .Accounts.AccountMaster.UnrecoverCharg > 0 Then

                                intModifyRate = .Accounts.AccountMaster.UnrecoverCharg

                                .BranchCode = iBranch

                                .AcNo = Acno
                                .TrnDate = AccountClosingDate
                                .ChequeNumber = 0
                                .ChequeDate = .TrnDate


                                .Amount = IIf(IsDBNull(.Accounts.AccountMaster.UnrecoverCharg), 0, .Accounts.AccountMaster.UnrecoverCharg)
                                .CrDr = TransactionNatureEnum.Debit
                                .TrnType = 15
                                .Particulars = " Other Charges on Account"

                                .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                                .Supervisor = pnSpr
                                .EntryTime = TimeOfDay
                                .Authorised = 1
                                .SystemGenerated = 1
                                .DenominationFlag = 1
                                .TrnProcessType = TransProcessEnum.AccountClosing
                                .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                                .VoucherType = VoucherTypesEnum.BDAC

                                If .Amount Then
                                    strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                                End If


                                .BranchCode = iBranch
                                .AcNo = oAccType.ChargeReceivedAccount
                                .TrnDate = AccountClosingDate
                                .ChequeNumber = 0
                                .ChequeDate = .TrnDate
                                .Amount = IIf(IsDBNull(.Accounts.AccountMaster.UnrecoverCharg), 0, .Accounts.AccountMaster.UnrecoverCharg)
                                .CrDr = TransactionNatureEnum.Credit
                                .TrnType = 15
                                .Particulars = " Other Charges from Account " & Acno
                                .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                                .Supervisor = pnSpr
                                .EntryTime = TimeOfDay
                                .Authorised = 1
                                .SystemGenerated = 1
                                .DenominationFlag = 1
                                .TrnProcessType = TransProcessEnum.AccountClosing
                                .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                                .VoucherType = VoucherTypesEnum.BDAC
                                If .Amount Then
                                    strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                                    ' Repeats the nature test of the enclosing block. When the
                                    ' credit posts, charges payable is debited and charges
                                    ' receivable is credited with type 3, each with the
                                    ' particulars accumulated so far.
                                    If GetBankNature() = 11 OrElse GetBankNature() = 20 Then
                                        .AcNo = oAccType.ChargesPayableAcno
                                        .CrDr = TransactionNatureEnum.Debit
                                        .TrnType = 3
                                        .Particulars = .Particulars & " Payable Revers For A/c " & .AcNo
                                        .VoucherType = VoucherTypesEnum.BDAC
                                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                                        .AcNo = oAccType.ChargesReceivableAcno
                                        .CrDr = TransactionNatureEnum.Credit
                                        .TrnType = 3
                                        .Particulars = .Particulars & " Receivable Revers For A/c " & .AcNo
                                        .VoucherType = VoucherTypesEnum.BDAC
                                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End If
                                    ' Nature 20 only: a further credit of the same amount to the
                                    ' closing account itself, with type 31 and voucher type BISP.
                                    ' The particulars keep growing from the reversal entries.
                                    If GetBankNature() = 20 Then
                                        .AcNo = Acno
                                        .CrDr = TransactionNatureEnum.Credit
                                        .TrnType = 31
                                        .Particulars = .Particulars & " Charges" & Acno
                                        .VoucherType = VoucherTypesEnum.BISP
                                        .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                                        .InsertUpdateRecord(DataUpdateEnum.Insert)

                                    End If


                                End If
                            End If

                        End If

                        'insurance charges
                        If GetBankNature() = 11 AndAlso .Accounts.AccountMaster.InsuranceChg > 0 Then

                            ' Insurance charges, nature 11 only. The first insert credits the
                            ' account with type 32. The same voucher is then inserted again as a
                            ' debit with type 15, so the account receives both legs.
                            intModifyRate = .Accounts.AccountMaster.InsuranceChg

                            .BranchCode = iBranch

                            .AcNo = Acno
                            .TrnDate = AccountClosingDate
                            .ChequeNumber = 0
                            .ChequeDate = .TrnDate


                            .Amount = IIf(IsDBNull(.Accounts.AccountMaster.InsuranceChg), 0, .Accounts.AccountMaster.InsuranceChg)
                            .CrDr = TransactionNatureEnum.Credit

                            .TrnType = 32
                            .Particulars = " Insurance Charges on Account"

                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC

                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)


                                .CrDr = TransactionNatureEnum.Debit
                                .TrnType = 15
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                            ' Tests only the amount and the nature, so it follows the inserts
                            ' above. It credits InsuranceChgReceivableAcno with type 3 and the
                            ' accumulated particulars.
                            If .Amount <> 0 AndAlso GetBankNature() = 11 Then

                                .AcNo = oAccType.InsuranceChgReceivableAcno
                                .CrDr = TransactionNatureEnum.Credit
                                .TrnType = 3
                                .Particulars = .Particulars & " Receivable Revers For A/c " & .AcNo
                                .VoucherType = VoucherTypesEnum.BDAC
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                        End If

                        'NPA interest
                        If GetBankNature() = 11 AndAlso .Accounts.AccountMaster.NPAInterest > 0 Then

                            ' NPA interest, nature 11 only: debit the account, credit
                            ' InterestReceivedAccount. If the credit posts, NPAPayable is debited
                            ' and NPAReceivable is credited.
                            intModifyRate = .Accounts.AccountMaster.NPAInterest

                            .BranchCode = iBranch

                            .AcNo = Acno
                            .TrnDate = AccountClosingDate
                            .ChequeNumber = 0
                            .ChequeDate = .TrnDate

                            .Amount = IIf(IsDBNull(.Accounts.AccountMaster.NPAInterest), 0, .Accounts.AccountMaster.NPAInterest)
                            .CrDr = TransactionNatureEnum.Debit
                            .TrnType = 21
                            .Particulars = " NPA Interest on Account"

                            'Debit the amount to the account


                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC

                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If

                            .BranchCode = iBranch
                            .AcNo = oAccType.InterestReceivedAccount


                            .TrnDate = AccountClosingDate
                            .ChequeNumber = 0
                            .ChequeDate = .TrnDate
                            .Amount = IIf(IsDBNull(.Accounts.AccountMaster.NPAInterest), 0, .Accounts.AccountMaster.NPAInterest)
                            .CrDr = TransactionNatureEnum.Credit
                            .TrnType = 21
                            .Particulars = " NPA Interest from Account " & Acno


                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)

                                If GetBankNature() = 11 Then
                                    .AcNo = oAccType.NPAPayable
                                    .CrDr = TransactionNatureEnum.Debit
                                    .TrnType = 3
                                    .Particulars = .Particulars & " Payable Revers For A/c " & .AcNo
                                    .VoucherType = VoucherTypesEnum.BDAC
                                    .InsertUpdateRecord(DataUpdateEnum.Insert)

                                    .AcNo = oAccType.NPAReceivable
                                    .CrDr = TransactionNatureEnum.Credit
                                    .TrnType = 3
                                    .Particulars = .Particulars & " Receivable Revers For A/c " & .AcNo
                                    .VoucherType = VoucherTypesEnum.BDAC
                                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                                End If
                            End If
                        End If

                        ' Penal interest applies to every bank nature: debit the account and
                        ' credit PenalInterestAccount. Its rate and indicator go into their own
                        ' variables, not into intModifyRate.
                        If .Accounts.AccountMaster.PenalInterest > 0 Then

                            intPenelIntRate = .Accounts.AccountMaster.PenalInterest

                            intIndCode = .Accounts.AccountMaster.InterestIndPenal

                            .BranchCode = iBranch
                            .AcNo = Acno
                            .TrnDate = AccountClosingDate
                            .ChequeNumber = 0
                            .ChequeDate = .TrnDate

                            .Amount = IIf(IsDBNull(.Accounts.AccountMaster.PenalInterest), 0, .Accounts.AccountMaster.PenalInterest)

                            .CrDr = TransactionNatureEnum.Debit
                            .TrnType = 21


                            If GetBankNature() = 11 Then
                                .Particulars = " Current extra Interest on Account"
                            Else
                                .Particulars = " Penal Interest on Account"
                            End If
                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                            .BranchCode = iBranch
                            .AcNo = oAccType.PenalInterestAccount
                            .TrnDate = AccountClosingDate
                            .Amount = IIf(IsDBNull(.Accounts.AccountMaster.PenalInterest), 0, .Accounts.AccountMaster.PenalInterest)
                            .CrDr = TransactionNatureEnum.Credit
                            .TrnType = 21
                            If GetBankNature() = 11 Then
                                .Particulars = " Current extra Interest on Account : " & .Accounts.AcNo
                            Else
                                .Particulars = " Penal Interest on Account : " & .Accounts.AcNo
                            End If

                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If
                        End If
                        ' Credit interest runs the other way: credit the account, debit
                        ' InterestPaidAccount. dtLastModifDate is overwritten here with the credit
                        ' application date, so the application row's start date comes from it.
                        If .Accounts.AccountMaster.CrInterest > 0 Then

                            intCrRate = .Accounts.AccountMaster.CrInterest
                            dtLastModifDate = .Accounts.AccountMaster.CrInterestApplDate
                            intModCrIndCode = .Accounts.AccountMaster.InterestIndCr

                            .BranchCode = iBranch
                            .AcNo = Acno
                            .TrnDate = AccountClosingDate
                            .ChequeNumber = 0
                            .ChequeDate = .TrnDate

                            .Amount = IIf(IsDBNull(.Accounts.AccountMaster.CrInterest), 0, .Accounts.AccountMaster.CrInterest)
                            .CrDr = TransactionNatureEnum.Credit
                            .TrnType = 21
                            .Particulars = " Interest on Account"
                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC

                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If

                            .BranchCode = iBranch
                            ' The interest paid GL is the debit side; it comes from the account
                            ' type loaded before the scope.
                            .AcNo = oAccType.InterestPaidAccount

                            .TrnDate = AccountClosingDate
                            .Amount = IIf(IsDBNull(.Accounts.AccountMaster.CrInterest), 0, .Accounts.AccountMaster.CrInterest)
                            .CrDr = TransactionNatureEnum.Debit
                            .TrnType = 21
                            .Particulars = " Interest on Account : " & .Accounts.AcNo

                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)


                                ' An application row is written only when the interest paid debit
                                ' has an amount. It records the period plus the rates and
                                ' indicators collected above.
                                dRow = dtIntModify.NewRow
                                dRow("AcNo") = Acno
                                dRow("BranchCode") = iBranch
                                'updation of intfromdate and inttodate
                                If Not IsDBNull(dtLastModifDate) Or Not IsDBNull(.Accounts.OpeningDate) Then
                                    ' IntFromDate is the day after the last credit interest
                                    ' application, or the day after the opening date when no
                                    ' application date is recorded. For example, a last
                                    ' application on the 10th gives the 11th. When both dates are
                                    ' null the column is left unset.
                                    dRow("IntFromDate") = DateAdd(DateInterval.Day, 1, IIf(IsDBNull(dtLastModifDate), .Accounts.OpeningDate, dtLastModifDate))
                                End If
                                ' The period ends, and is applied, on the request's closing date
                                ' rather than on the working date.
                                dRow("IntToDate") = CloseDate
                                dRow("IntApplyDate") = CloseDate

                                dRow("CrInterest") = intCrRate
                                dRow("CrInterestInd") = intModCrIndCode

                                ' Holds the last value assigned among the debit interest, Ind7,
                                ' extra interest, unrecovered charge, insurance and NPA blocks
                                ' that ran. With DrInterest 40 and InterestInd7 15, it writes 15.
                                dRow("DrInterest") = intModifyRate

                                dRow("PenalInterest") = intPenelIntRate
                                ' intAgClgIntRate is not assigned anywhere in this method, so this
                                ' column receives 0.
                                dRow("AgClgInterest") = intAgClgIntRate
                                dRow("drinterestind") = intModDrIndCode
                                dRow("penalinterestind") = intIndCode
                                dtIntModify.Rows.Add(dRow)

                                ' Saves the table holding the one row added above through
                                ' dNewDate.
                                oNewDateDatta.UpdateRecord(dtIntModify)
                            End If
                        End If

                        ' Tax on credit interest: debit the account and credit
                        ' TDSPayableGLAccount, both with type 3.
                        If .Accounts.AccountMaster.TaxOnCrInt > 0 Then
                            .BranchCode = iBranch
                            .AcNo = Acno
                            .TrnDate = AccountClosingDate
                            .ChequeNumber = 0
                            .ChequeDate = .TrnDate
                            .Amount = IIf(IsDBNull(.Accounts.AccountMaster.TaxOnCrInt), 0, .Accounts.AccountMaster.TaxOnCrInt)
                            .CrDr = TransactionNatureEnum.Debit
                            .TrnType = 3
                            .Particulars = " TDS On Credit Interest -Account Close"
                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                                ' Keeps the TrnAuto of the account's TDS debit. AddRecToTDSMaster
                                ' receives it as the voucher reference.
                                lngServiceTaxVNo = .TrnAuto
                            End If

                            .BranchCode = iBranch
                            .AcNo = oAccType.TDSPayableGLAccount
                            .TrnDate = AccountClosingDate
                            .Amount = IIf(IsDBNull(.Accounts.AccountMaster.TaxOnCrInt), 0, .Accounts.AccountMaster.TaxOnCrInt)
                            .CrDr = TransactionNatureEnum.Credit
                            .TrnType = 3
                            .Particulars = " TDS On Credit Interest -Account Close " & Acno
                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr
                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .VoucherTakenFrom = ModuleTypesEnum.RemittanceModule
                            .VoucherType = VoucherTypesEnum.BDAC
                            If .Amount Then
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End If

                            ' Passes the credit interest, which is still on the master because
                            ' zeroing happens later. It also passes the amount on the object,
                            ' which is the TDS credit just set, and the debit voucher number.
                            AddRecToTDSMaster(Acno, .Accounts.AccountMaster.CrInterest, .Amount, 0, 0, lngServiceTaxVNo)

                        End If
                    End With

                    'pending charges

                    If Val(dtAcclosing.Rows(0)("Pendingcharges") & "") <> 0 Then
                        ' Spreads the request's Pendingcharges total over the pending charge rows
                        ' in the order they are returned. Each row takes up to its own PendingChg,
                        ' and anything left after all rows goes to the account closing charges GL.
                        Dim dbltot As Decimal

                        dtPL = oAcClosingData.GetPedingChargesForVchGen(Acno)
                        dAmount = Val(dtAcclosing.Rows(0)("Pendingcharges") & "")

                        For Each drPL As DataRow In dtPL.Rows
                            ' The test is strictly greater. With a total of 150 and rows of 100
                            ' and 80, the first row takes 100 and leaves 50, and the second takes
                            ' 50 and leaves 0. With a total of exactly 100, the first row takes
                            ' all of it through the Else branch. Rows after the total reaches 0
                            ' get a dbltot of 0, and this block inserts without an amount test.
                            If dAmount > Val(drPL("PendingChg") & "") Then
                                dbltot = Val(drPL("PendingChg") & "")
                                dAmount = dAmount - Val(drPL("PendingChg") & "")
                            Else
                                dbltot = dAmount
                                dAmount = 0
                            End If
                            ' These vouchers set no VoucherType, VoucherTakenFrom or
                            ' DenominationFlag, so they use the values the shared object holds
                            ' from the earlier blocks.
                            With oDailyTrans
                                .BranchCode = iBranch
                                .AcNo = Acno
                                .TrnDate = AccountClosingDate
                                .EntryNode = pCloseNodeId
                                .AuthorisationTime = Now
                                .AuthorisationNode = pCloseNodeId
                                .Amount = dbltot
                                .Particulars = Trim(drPL("description") & "") & " Pending Charges"
                                .CrDr = TransactionNatureEnum.Debit
                                .TrnType = 3
                                .ChequeNumber = 0
                                .ChequeDate = .TrnDate
                                .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                                .Supervisor = pnSpr
                                .EntryTime = TimeOfDay
                                .Authorised = 1
                                .SystemGenerated = 1
                                .TrnProcessType = TransProcessEnum.AccountClosing
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                ' The same amount, date and particulars are reused for the credit
                                ' to the row's own PL account.
                                .AcNo = Val(drPL("PLAcNo") & "")
                                .CrDr = TransactionNatureEnum.Credit
                                .SystemGenerated = 1
                                .TrnProcessType = TransProcessEnum.AccountClosing
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                            End With
                        Next

                        ' The remainder is booked here. For example, a total of 200 against rows
                        ' of 100 and 80 leaves 20, debited from the account and credited to
                        ' AccountClosingChargesAccount.
                        If dAmount > 0 Then
                            With oDailyTrans
                                .BranchCode = iBranch
                                .AcNo = Acno
                                .TrnDate = AccountClosingDate
                                .EntryNode = pCloseNodeId
                                .AuthorisationTime = Now
                                .AuthorisationNode = pCloseNodeId
                                .Amount = dAmount
                                .Particulars = "Pending Charges"
                                .CrDr = TransactionNatureEnum.Debit
                                .TrnType = 3
                                .ChequeNumber = 0
                                .ChequeDate = .TrnDate
                                .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                                .Supervisor = pnSpr
                                .EntryTime = TimeOfDay
                                .Authorised = 1
                                .SystemGenerated = 1
                                .TrnProcessType = TransProcessEnum.AccountClosing
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"
                                .AcNo = oAccType.AccountClosingChargesAccount
                                .CrDr = TransactionNatureEnum.Credit
                                .SystemGenerated = 1
                                .TrnProcessType = TransProcessEnum.AccountClosing
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                                strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"

                            End With
                        End If

                    End If

                    ' The final settlement runs only for a positive ClosingAmount. A negative
                    ' amount posts nothing here, although the transfer leg above used its absolute
                    ' value.
                    If IIf(IsDBNull(dtAcclosing.Rows(0)("ClosingAmount")), 0, dtAcclosing.Rows(0)("ClosingAmount")) > 0 Then

                        With oDailyTrans

                            .BranchCode = iBranch
                            .AcNo = Acno
                            .TrnDate = AccountClosingDate

                            .EntryNode = pCloseNodeId
                            .AuthorisationTime = Now
                            .AuthorisationNode = pCloseNodeId
                            ' BCPO requests settle the remittance principal read at the start,
                            ' with pay order type 3. Other requests settle the request amount.
                            If Val(dtAcclosing.Rows(0)("IsBCPO") & "") = 1 Then
                                .Amount = IIf(IsDBNull(tmpTotal), 0, tmpTotal)
                                .PayOrderType = 3
                            Else
                                .Amount = IIf(IsDBNull(dtAcclosing.Rows(0)("ClosingAmount")), 0, dtAcclosing.Rows(0)("ClosingAmount"))
                            End If
                            .Particulars = "A/c Close - Final Settlement Amount"

                            ' Code 6 adds the transfer account number to the particulars.
                            If Val(dtAcclosing.Rows(0)("ClosingCrDr") & "") = 6 Then
                                .Particulars = .Particulars & " Trsf from " & dtAcclosing.Rows(0)("ClosingTrsfAcNo")
                            End If

                            ' ClosingChequeNo here is the class member, not the request column
                            ' that supplies the cheque details below.
                            If Trim(ClosingChequeNo) = "" Then
                                .Particulars = .Particulars & " By Withdrawal Slip !"
                            End If

                            ' Maps settlement codes to directions: 1 cash debit, 2 clearing debit,
                            ' 3 debit, 4 cash credit, 5 clearing credit, 6 credit. Any other code
                            ' leaves CrDr as the previous voucher set it.
                            If Val(dtAcclosing.Rows(0)("ClosingCrDr") & "") = 1 Then
                                .CrDr = TransactionNatureEnum.CashDebit
                            ElseIf Val(dtAcclosing.Rows(0)("ClosingCrDr") & "") = 2 Then
                                .CrDr = TransactionNatureEnum.ClearingDebit
                            ElseIf Val(dtAcclosing.Rows(0)("ClosingCrDr") & "") = 3 Then
                                .CrDr = TransactionNatureEnum.Debit
                            ElseIf Val(dtAcclosing.Rows(0)("ClosingCrDr") & "") = 4 Then
                                .CrDr = TransactionNatureEnum.CashCredit
                            ElseIf Val(dtAcclosing.Rows(0)("ClosingCrDr") & "") = 5 Then
                                .CrDr = TransactionNatureEnum.ClearingCredit
                            ElseIf Val(dtAcclosing.Rows(0)("ClosingCrDr") & "") = 6 Then
                                .CrDr = TransactionNatureEnum.Credit
                            End If
                            ' For BCPO requests this overrides whatever direction the mapping
                            ' chose.
                            If Val(dtAcclosing.Rows(0)("IsBCPO") & "") = 1 Then
                                .CrDr = TransactionNatureEnum.Debit
                            End If
                            ' Cash directions get type 1 and all others type 3. A positive TrnType
                            ' on the request replaces either value further down.
                            .TrnType = IIf(.CrDr = TransactionNatureEnum.CashCredit Or .CrDr = TransactionNatureEnum.CashDebit, 1, 3)

                            ' Cheque details from the request apply to debit and cash debit
                            ' settlements that carry a non-blank cheque number. Credits always use
                            ' cheque 0.
                            If .CrDr = TransactionNatureEnum.Debit OrElse .CrDr = TransactionNatureEnum.CashDebit Then

                                If IsDBNull(dtAcclosing.Rows(0)("ClosingChequeNo")) OrElse Trim(dtAcclosing.Rows(0)("ClosingChequeNo")) = "" Then
                                    .ChequeNumber = 0
                                    .ChequeDate = .TrnDate
                                Else
                                    .ChequeAlpha = dtAcclosing.Rows(0)("ClosingChequeAlpha").ToString
                                    .ChequeNumber = dtAcclosing.Rows(0)("ClosingChequeNo")
                                    .ChequeDate = GetDateFromDB(dtAcclosing.Rows(0)("ClosingChequeDate"))
                                End If
                            Else
                                .ChequeNumber = 0
                                .ChequeDate = .TrnDate
                            End If

                            If Val(dtAcclosing.Rows(0)("TrnType") & "") > 0 Then
                                .TrnType = Val(dtAcclosing.Rows(0)("TrnType") & "")
                            End If

                            ' A null token number becomes an empty string.
                            .TokenID = IIf(IsDBNull(dtAcclosing.Rows(0)("TokenNo")), "", dtAcclosing.Rows(0)("TokenNo"))
                            .OperatorID = dtAcclosing.Rows(0)("ClosingOperator")
                            .Supervisor = pnSpr

                            .EntryTime = TimeOfDay
                            .Authorised = 1
                            .SystemGenerated = 1

                            ' For cash settlement (code 1), the voucher is linked to the cashier
                            ' entry and DenominationFlag is 1 only when CashierAuto is positive;
                            ' otherwise the flag is 0. Every other mode uses 1.
                            If Val(dtAcclosing.Rows(0)("ClosingCrDr") & "") = 1 Then
                                If Val(dtAcclosing.Rows(0)("CashierAuto") & "") > 0 Then
                                    .CashierAuto = dtAcclosing.Rows(0)("CashierAuto")
                                    .DenominationFlag = 1
                                Else
                                    .DenominationFlag = 0
                                End If

                            Else
                                .DenominationFlag = 1
                            End If

                            .TrnProcessType = TransProcessEnum.AccountClosing
                            .InsertUpdateRecord(DataUpdateEnum.Insert)

                            ' This test covers any mode with a positive CashierAuto. The cashier
                            ' row is fetched by CashierAuto, request closing date and branch. It
                            ' then takes the new voucher's TrnAuto, ScrollID and Amount and is
                            ' marked authorised.
                            If Val(dtAcclosing.Rows(0)("CashierAuto").ToString) > 0 Then
                                oCashierTrnData = New dCashierTransactions

                                dtCashierTrn = oCashierTrnData.GetRecord(Val(dtAcclosing.Rows(0)("CashierAuto").ToString), CloseDate, iBranch, "")


                                If Not dtCashierTrn Is Nothing AndAlso dtCashierTrn.Rows.Count > 0 Then

                                    dtCashierTrn.Rows(0)("DailyAuto") = .TrnAuto
                                    dtCashierTrn.Rows(0)("ScrollID") = .ScrollID
                                    dtCashierTrn.Rows(0)("Amount") = .Amount
                                    dtCashierTrn.Rows(0)("Authorised") = 1

                                    oCashierTrnData.InsertUpdateRecord(dtCashierTrn)
                                End If
                            End If

                            strVoucherStr = strVoucherStr & .TrnAuto & " : " & .AcNo & "   " & .Amount & IIf(.CrDr < TransactionNatureEnum.CashDebit, "Cr", "Dr") & "|"

                        End With

                    End If

                    ' For BCPO requests, the recorded transaction is passed under the interest
                    ' payment authorisation id. A failure only sets the result to False, and the
                    ' steps below, including Complete, still run.
                    If Val(dtAcclosing.Rows(0)("IsBCPO") & "") <> 0 Then

                        With oDailyTrans

                            If .GetRecord(ClosingBranch, CloseDate, IIf(IsDBNull(dtAcclosing.Rows(0)("DailyTrnNo")), 0, dtAcclosing.Rows(0)("DailyTrnNo")), Nothing, Nothing) Then

                                If .PassTrn(ClosingBranch, IIf(IsDBNull(dtAcclosing.Rows(0)("DailyTrnNo")), 0, dtAcclosing.Rows(0)("DailyTrnNo")), AuthoIDEnum.InterestPayment, 0, False) = False Then

                                    PassReject = False

                                End If

                            End If


                        End With
                    End If


                    ' Stores trnDailtAuto as the request's DailyTrnNo through the business object.
                    ' vblnResult is overwritten by the account update that follows.
                    With oAcClosing

                        If .GetRecord(pAcNo) Then
                            .DailyTrnNo = trnDailtAuto
                            vblnResult = .InsertUpdateRecord(DataUpdateEnum.Update)
                        End If

                    End With

                    ' Marks the account closed and authorised by pnSpr, and captures the customer
                    ' number for the customer update later. MarkLimitAsClose runs only after the
                    ' account update succeeds.
                    With oDailyTrans.Accounts

                        If .GetRecord(pAcNo, Nothing, 0, 0, True, True) Then
                            CoustomerNo = .CustomerNumber
                            .Status = AccountStatusEnum.AccountClosed
                            .IsClosingAuthorised = 1
                            .ClosingSupervisor = pnSpr
                            vblnResult = .InsertUpdateRecord(DataUpdateEnum.Update)
                            If vblnResult Then
                                vblnResult = MarkLimitAsClose()
                            End If
                        End If
                    End With

                    ' Must follow every voucher block, because those blocks read these accrued
                    ' figures from the master. All are zeroed and both interest application dates
                    ' set to the working date.
                    With oDailyTrans.Accounts.AccountMaster

                        If .GetRecord(pAcNo, True) Then
                            .ClosingCharges = 0
                            .DrInterest = 0
                            .DrInterestApplDate = AccountClosingDate
                            .InterestInd7 = 0
                            .PenalInterestInd7 = 0
                            .UnrecoverCharg = 0
                            .InsuranceChg = 0
                            .NPAInterest = 0
                            .PenalInterest = 0
                            .CrInterest = 0
                            .CrInterestApplDate = AccountClosingDate
                            .TaxOnCrInt = 0
                            .InsertUpdateRecord(DataUpdateEnum.Update)
                        End If
                    End With

                    ' Re-read because the account and the request were updated above. This fresh
                    ' row supplies oldStatus for the history entry and is then saved with the
                    ' closed status.
                    dtAcclosing = oAcClosingData.GetRecord(pAcNo, "")

                    ' update status as closed
                    Dim AcStatusChangeHistoryTable As DataTable
                    Dim AcstatusChangeHistoryrow As DataRow
                    Dim oAccountFreez As New dAccountFreez
                    ' Builds one status history row on the table shape returned by
                    ' GetAcStatusChangeHistoryRecord.
                    AcStatusChangeHistoryTable = oAccountFreez.GetAcStatusChangeHistoryRecord
                    AcstatusChangeHistoryrow = AcStatusChangeHistoryTable.NewRow
                    AcstatusChangeHistoryrow("AcNo") = pAcNo
                    ' The old status comes from the request row, not from the account record.
                    AcstatusChangeHistoryrow("OldStatus") = dtAcclosing.Rows(0)("oldStatus")
                    AcstatusChangeHistoryrow("NewStatus") = AccountStatusEnum.AccountClosed
                    AcstatusChangeHistoryrow("EntryDate") = AccountClosingDate
                    AcstatusChangeHistoryrow("EntryTime") = Now
                    ' EntryOpr uses the class member ClosingOperator, while the vouchers use the
                    ' request's ClosingOperator column.
                    AcstatusChangeHistoryrow("EntryOpr") = ClosingOperator
                    AcstatusChangeHistoryrow("EntryNode") = pCloseNodeId
                    AcstatusChangeHistoryrow("ChangeType") = dAccountFreez.AcStatusChangeType.AccountClose
                    AcstatusChangeHistoryrow("Supervisor") = pnSpr
                    AcStatusChangeHistoryTable.Rows.Add(AcstatusChangeHistoryrow)
                    oAccountFreez.AddInAcStatusChangeHistory(AcStatusChangeHistoryTable)
                    oAccountFreez = Nothing
                    AcStatusChangeHistoryTable.Rows.Clear()
                    AcStatusChangeHistoryTable.Clear()
                    AcStatusChangeHistoryTable.Dispose()
                    AcStatusChangeHistoryTable = Nothing

                    ' The same closed status, authorisation flag and supervisor are written to the
                    ' request row.
                    dtAcclosing.Rows(0)("Status") = AccountStatusEnum.AccountClosed
                    dtAcclosing.Rows(0)("IsClosingAuthorised") = 1
                    dtAcclosing.Rows(0)("ClosingSupervisor") = pnSpr

                    oAcClosingData.InsertUpdateRecord(dtAcclosing)

                    ' end of update of status as closed

                    'update of closingdeta in customer

                    If CoustomerNo > 0 Then
                        ' The customer's last account close date is set from the request closing
                        ' date, not from the working date.
                        oCustomerData = New dCustomer()
                        oCustomerData.UpdateLastAcCloseDateForCustomer(CoustomerNo, CloseDate)
                    End If

                    'Marking Zep card No as deactive
                    Call New dCustomerCards().UpdateStatusByAccountNumber(pAcNo, pnSpr, pCloseNodeId, CardProductionStatus.CardClosedStatus)

                    'Closing lock for trn for Gold pleadge
                    Select Case oDailyTrans.Accounts.BaseType
                        ' Base types 4 and 5 have their security marking closed for this account.
                        Case 4, 5
                            Dim odata As New dSecurityData()
                            ' Any exception from the security update is swallowed, so it cannot
                            ' abort the scope before Complete.
                            Try
                                odata.CloseMarkingForAcClose(Acno, 0)

                            Catch ex As Exception
                            End Try
                            odata = Nothing
                    End Select

                    ' Complete is the last step inside the scope. Under Required, everything above
                    ' commits when Using ends.
                    If Not txScope Is Nothing Then
                        txScope.Complete()
                    End If

                End Using

                ' Runs after the scope is disposed, so it is outside that transaction. Mark 1
                ' records the pass, and any error is ignored.
                Try


                    oAcClosingData.UpdateMarkForAcclose(Acno, 1)


                Catch ex As Exception

                End Try


            Else

                ' Reject restores the account's previous status, sets IsClosingAuthorised to 9 and
                ' clears the closing date. The result depends only on whether this update
                ' succeeds.
                With oDailyTrans.Accounts

                    If .GetRecord(pAcNo, Nothing, 0, 0, True, True) Then

                        .Status = .OldStatus
                        .IsClosingAuthorised = 9
                        .ClosingSupervisor = pnSpr
                        .ClosingDate = DBNull.Value
                        If .InsertUpdateRecord(DataUpdateEnum.Update) Then
                            PassReject = True
                        Else
                            PassReject = False
                        End If

                        ' For BCPO requests, the recorded transaction is also rejected, under the
                        ' account closing authorisation id.
                        If Val(dtAcclosing.Rows(0)("IsBCPO") & "") = 1 Then
                            oDailyTrans.RejectTrn(dtAcclosing.Rows(0)("ClosingBranch"), IIf(IsDBNull(dtAcclosing.Rows(0)("DailyTrnNo")), 0, dtAcclosing.Rows(0)("DailyTrnNo")), DeleteSourceEnum.Reject, AuthoIDEnum.AccountClosing, Nothing)
                        End If

                    End If
                End With
                ' Reads the request row again and writes the same restored status, flag 9 and
                ' supervisor onto it.
                dtAcclosing = oAcClosingData.GetRecord(pAcNo, "")
                dtAcclosing.Rows(0)("Status") = dtAcclosing.Rows(0)("OldStatus")
                dtAcclosing.Rows(0)("IsClosingAuthorised") = 9
                dtAcclosing.Rows(0)("ClosingSupervisor") = pnSpr
                oAcClosingData.InsertUpdateRecord(dtAcclosing)

                ' A cashier entry tied to the request is rejected through the class's CashierTrn
                ' object, which is created on first use.
                If Val(dtAcclosing.Rows(0)("CashierAuto") & "") > 0 Then

                    If CashierTrn Is Nothing Then
                        CashierTrn = New bCashierTransactions

                    End If

                    ' Set before Reject, which also receives the request closing date and the
                    ' branch.
                    CashierTrn.OnlyDenominationEntry = True
                    CashierTrn.Reject(iBranch, CloseDate, 0, dtAcclosing.Rows(0)("CashierAuto"), pnSpr, pCloseNodeId)

                End If

                ' Mark 2 records the reject; errors are ignored.
                Try
                    oAcClosingData.UpdateMarkForAcclose(Acno, 2)

                Catch ex As Exception

                End Try
            End If

        Catch ex As Exception
            ' Any exception from either path, including those raised inside the scope, is wrapped
            ' by LANVOVEXError with the method name and gModuleName and then thrown.
            Throw LANVOVEXError(ex, "PassReject", gModuleName)

        Finally
            ' Runs on success and failure alike, releasing the cashier table only when the
            ' settlement step filled it.
            If Not oCashierTrnData Is Nothing Then
                oCashierTrnData = Nothing
            End If
            If Not dtCashierTrn Is Nothing Then
                dtCashierTrn.Rows.Clear()
                dtCashierTrn.Clear()
                dtCashierTrn.Dispose()
                dtCashierTrn = Nothing
            End If

        End Try

        ' Returns the value held in the function name: True on a completed pass or a successful
        ' reject update, False otherwise.
        Return PassReject

    End Function


End Class
