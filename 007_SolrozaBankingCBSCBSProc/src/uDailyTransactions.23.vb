' Handles the loan side of daily transactions and posts reversal vouchers for loan receipts and
' loan debits, working through the shared transaction fields of the partial class. Each reversal
' method fills AcNo, Amount, CrDr, VoucherType and related fields, calls InsertUpdateRecord, and
' then writes a special transaction row through MySplTrnObj. The second voucher in a method reuses
' whatever fields the first one left set. UpdateLoanTranasaction reads the same fields, plus the
' mvarLoan* receipt split, to write a loan transaction row and add the amounts into
' Accounts.LoanDetails before recomputing paid instalments. isValidLoanDisbAmount checks a
' disbursement against the repayment schedule, the drawing power and the allotment limit, and
' appends a message to ErrorStr for each failure.
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns True without touching anything when the voucher comes from computerised instalments
    ''' or day begin, or when the voucher type or TrnType falls outside the handled set. Otherwise
    ''' the final result is the outcome of the loan detail update, or of the disbursement schedule
    ''' update for LoanByCashTransfer.
    ''' </summary>
    Private Function UpdateLoanTranasaction() As Boolean

        'Update Transaction accordingly.....
        Dim Success As Boolean
        Dim MyTrnLoanObj As New bTrnLoanDetails

        Try

            UpdateLoanTranasaction = True
            If (VoucherTakenFrom = ModuleTypesEnum.ComputerisedInstallment) Or (VoucherTakenFrom = ModuleTypesEnum.DayBegin) Then 'For computerised Instalment TrnDetails Updating from DayBegin, we dont have that entry in TrnLoanDetails Table
            Else
                ' Only loan repayments, loan-by-cash-transfer and loan charges vouchers are
                ' handled, and TrnType 23 is excluded even for those types.
                If (VoucherType = VoucherTypesEnum.ReceiptLoanRepay Or _
                    VoucherType = VoucherTypesEnum.LoanByCashTransfer Or _
                    VoucherType = VoucherTypesEnum.LoanChargesVoucher) And _
                    TrnType <> 23 Then

                    MyTrnLoanObj = New bTrnLoanDetails
                    With MyTrnLoanObj
                        .Acno = AcNo
                        .BranchCode = BranchCode
                        .DailyAuto = Auto_Renamed
                        .TrnDate = TrnDate
                        ' On the side ordered above Credit, the amount goes to Principle for a
                        ' transfer disbursement or to DueCharges for a charges voucher; a
                        ' repayment instead carries the split shown below.
                        If CrDr > TransactionNatureEnum.Credit Then
                            If (VoucherType = VoucherTypesEnum.LoanByCashTransfer) Then
                                .Principle = Amount
                            End If

                            If (VoucherType = VoucherTypesEnum.LoanChargesVoucher) Then
                                .DueCharges = Amount
                            End If
                        End If
                        ' The receipt split comes from the mvarLoan* and mvarLateInt* fields,
                        ' which must be filled before this runs; nothing here checks that the
                        ' parts add up to Amount.
                        If (VoucherType = VoucherTypesEnum.ReceiptLoanRepay) Then
                            .RecCharges = mvarLoanRecCharges
                            .RecInterest = mvarLoanRecInterest
                            .RecPenal = mvarLoanRecPenal
                            .RecPrinciple = mvarLoanRecPrinciple

                            .LateIntDue = mvarLateIntDue
                            .LateIntRec = mvarLateIntRec
                        End If

                        ' The loan transaction row is written only at confirmation after final
                        ' posting for an online entry. With PostOffLine set no row is written, but
                        ' Success stays True, so the balances below are still updated.
                        If (TrnProcessType = TransProcessEnum.ConfirmationAfterFinalPosting) And PostOffLine = False Then
                            Success = .InsertUpdateRecord(DataUpdateEnum.Insert)
                        Else
                            Success = True
                        End If
                        ' Balances move either at final-posting confirmation of a transaction not
                        ' flagged offline, or whenever PostOffLine is set.
                        If (Success = True) And _
                        ((TrnProcessType = TransProcessEnum.ConfirmationAfterFinalPosting And mvarOffLineInd <> OffLineIndEnum.OffLineTransaction) Or (PostOffLine = True)) Then
                            If CrDr <= TransactionNatureEnum.Credit Then
                                Select Case VoucherType
                                    Case VoucherTypesEnum.ReceiptLoanRepay
                                        ' Adds this receipt's parts, taken from the row just
                                        ' built, onto the running received totals of the loan.
                                        Accounts.LoanDetails.RecPrinciple = Accounts.LoanDetails.RecPrinciple + .RecPrinciple
                                        Accounts.LoanDetails.RecCharges = Accounts.LoanDetails.RecCharges + .RecCharges
                                        Accounts.LoanDetails.RecPenal = Accounts.LoanDetails.RecPenal + .RecPenal
                                        Accounts.LoanDetails.RecInterest = Accounts.LoanDetails.RecInterest + .RecInterest

                                        Accounts.LoanDetails.LateIntDue = Accounts.LoanDetails.LateIntDue + .LateIntDue
                                        Accounts.LoanDetails.LateIntRec = Accounts.LoanDetails.LateIntRec + .LateIntRec

                                End Select
                            ElseIf CrDr > TransactionNatureEnum.Credit Then
                                Select Case VoucherType
                                    Case VoucherTypesEnum.LoanByCashTransfer
                                        ' A disbursement raises the outstanding principal and
                                        ' stamps the last disbursement date with this
                                        ' transaction's date.
                                        Accounts.LoanDetails.Principle = Accounts.LoanDetails.Principle + Amount
                                        Accounts.LoanDetails.LastDisbDate = TrnDate
                                    Case VoucherTypesEnum.LoanChargesVoucher
                                        Accounts.LoanDetails.DueCharges = Accounts.LoanDetails.DueCharges + Amount
                                End Select
                            End If
                            ' Skipped when InstalmentAmount is zero, which also keeps the
                            ' divisions below from dividing by zero.
                            If Accounts.LoanDetails.InstalmentAmount <> 0 Then
                                Dim DueTotal As Decimal, RecTotal As Decimal

                                ' Type 0 compares all due and received components; any other type
                                ' compares principal alone.
                                If Accounts.LoanDetails.InstallmentType = 0 Then 'Fixed Install Including Interest
                                    DueTotal = Accounts.LoanDetails.DuePrinciple + Accounts.LoanDetails.DueInterest + Accounts.LoanDetails.DueCharges + Accounts.LoanDetails.DuePenal
                                    RecTotal = Accounts.LoanDetails.RecPrinciple + Accounts.LoanDetails.RecInterest + Accounts.LoanDetails.RecCharges + Accounts.LoanDetails.RecPenal
                                Else
                                    DueTotal = Accounts.LoanDetails.DuePrinciple
                                    RecTotal = Accounts.LoanDetails.RecPrinciple
                                End If

                                ' Shortfall example: DueInstalment 5, DueTotal 5000, RecTotal
                                ' 2500, InstalmentAmount 1000 gives 5 - 2.5 = 2.5, and Int floors
                                ' that to 2 paid instalments.
                                If DueTotal >= RecTotal Then
                                    Accounts.LoanDetails.PaidInstalment = CInt(Int(Accounts.LoanDetails.DueInstalment - ((DueTotal - RecTotal) / Accounts.LoanDetails.InstalmentAmount)))
                                Else
                                    ' Excess example: DueInstalment 5, DueTotal 5000, RecTotal
                                    ' 6500, InstalmentAmount 1000 gives 5 + 1.5 = 6.5, floored to
                                    ' 6.
                                    Accounts.LoanDetails.PaidInstalment = CInt(Int(Accounts.LoanDetails.DueInstalment + ((RecTotal - DueTotal) / Accounts.LoanDetails.InstalmentAmount)))
                                End If
                                If VoucherType = VoucherTypesEnum.ReceiptLoanRepay Then 'Mark entry of paid date in l_R_S table
                                    ' The amount passed to the schedule is the receipt less its
                                    ' penal part; a receipt that is all penal, or smaller than the
                                    ' penal part, marks no date.
                                    If (Amount - mvarLoanRecPenal) >= 0 Then
                                        'Marking can only be done IF some amt is recd against current installment
                                        'Do not mark this date for PI installment
                                        'Pass the actual paid principal portion of the Total Alloted Amount(adjusted wrt interest)

                                        UpdateLoanTranasaction = Accounts.LoanDetails.MarkPaidDateInRepaySchd(AcNo, Amount - mvarLoanRecPenal, Accounts.LoanDetails.InstalmentAmount, TrnDate, 0, False)
                                    End If

                                    'real paid upon this day for interest subsidy loans
                                    UpdateLoanTranasaction = MarkUsedAmountInDisbSchd() 'Mark Adjustment Of Disb Amount Agst Principal,Inside Function
                                End If
                            End If

                            ' Writes the changed loan balances and PaidInstalment back; this
                            ' result becomes the function's return value unless the disbursement
                            ' schedule update replaces it.
                            Success = Accounts.LoanDetails.InsertUpdateRecord(DataUpdateEnum.Update)

                            ' This test reads mvarVoucherType rather than VoucherType.
                            If mvarVoucherType = VoucherTypesEnum.LoanByCashTransfer Then
                                Success = UpdateDisbursementSchedule()
                            End If
                            UpdateLoanTranasaction = Success
                        End If

                    End With
                End If
            End If
            MyTrnLoanObj = Nothing
        Catch ex As Exception
            ' Any failure is wrapped with the method name and module name and rethrown, so callers
            ' see an exception rather than False.
            Throw LANVOVEXError(ex, "UpdateLoanTranasaction", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Starts True and runs every check, so several failures can add several messages to ErrorStr,
    ''' each ending with "|". An exception returns False without adding a message.
    ''' </summary>
    Private Function isValidLoanDisbAmount() As Boolean

        'To check the disbursement amount, not exceeds the repayment schedule,
        'the drawing power and the amount available for allotment

        Dim MyTotalPrevAmt As Decimal
        Dim Kount As Short
        Dim MyInstallmentType As Short
        Dim MyClsLoanDet As New bLoanDetails 'UPDATED LOAN ACCOUNT BALANCES

        Try

            MyClsLoanDet = New bLoanDetails
            isValidLoanDisbAmount = True

            ' The schedule check runs only when the loan record exists and has at least one
            ' schedule row; otherwise it passes silently.
            If MyClsLoanDet.GetRecord(AcNo) = True Then 'NEW LOAN AMOUNT
                MyInstallmentType = MyClsLoanDet.InstallmentType
                MyClsLoanDet.MyLoanRepaymentSchColl.GetRecords(AcNo)
                If MyClsLoanDet.MyLoanRepaymentSchColl.Count > 0 Then

                    ' Schedule items are read 1-based. Type 0 schedules sum the principal break-up
                    ' of each row, and other types sum the whole row amount.
                    For Kount = 1 To MyClsLoanDet.MyLoanRepaymentSchColl.Count
                        If MyInstallmentType = 0 Then
                            MyTotalPrevAmt += MyClsLoanDet.MyLoanRepaymentSchColl.Item(Kount).PrincipleBreakUp
                        Else
                            MyTotalPrevAmt += MyClsLoanDet.MyLoanRepaymentSchColl.Item(Kount).Amount
                        End If
                    Next

                    ' Example: three rows of 10000 give a limit of 30000, so an existing principal
                    ' of 25000 plus a new 6000 (31000) fails.
                    If (MyClsLoanDet.Principle + Amount) > MyTotalPrevAmt Then
                        isValidLoanDisbAmount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0380") & "|"
                    End If
                End If
            End If

            ' Loads the account when no screen has filled Accounts; the drawing power check below
            ' needs AccountMaster.
            If Accounts Is Nothing Then 'WHEN UPDATING FROM PASSBOOK WITHOUT ANY MAIN SCREEN
                Accounts = New bAccounts
                Accounts.GetRecord(AcNo, Nothing, 0, 0.0F, True, True)
            End If

            ' The amount alone is compared with the drawing power; the existing principal is not
            ' added here.
            If Amount > Accounts.AccountMaster.DrawingPower Then
                isValidLoanDisbAmount = False
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0381"), Accounts.AccountMaster.DrawingPower) & "|"

            End If

            ' The allotment limit is fetched for the working date and checked only for these two
            ' process types, and it is kept in MaxLoanDisbAmtAvailable.
            If TrnProcessType = TransProcessEnum.ConfirmationWithFinalPosting Or _
                TrnProcessType = TransProcessEnum.ConfirmationAfterFinalApproval Then
                'First Entry must be Passed by MainScreen for anyform, then here check whether Transaction is done
                'From MainScreen for Allotment Case

                MaxLoanDisbAmtAvailable = GetMaxLoanDisbAmtForAllotment(AcNo, TrnDate)
                If (Amount) > (MaxLoanDisbAmtAvailable) Then
                    isValidLoanDisbAmount = False
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0382"), MaxLoanDisbAmtAvailable) & "|"
                End If
            End If
            MyClsLoanDet = Nothing
        Catch ex As Exception
            isValidLoanDisbAmount = False
        End Try
    End Function

    ''' <summary>
    ''' Posts two vouchers for the same amount: a debit on the original account, then a loan
    ''' repayment receipt on the new account. Each is followed by a special transaction row. Returns
    ''' False with nothing posted when the original loan detail row is not found or the first voucher
    ''' fails, and False on any exception.
    ''' </summary>
    Public Function MarkLoanInstallmentReversal(ByVal lgBranchId As Integer, ByVal dblOrgAcno As Double, ByVal dblNewAcno As Double, _
                                                ByVal lgOrgRecNo As Integer, ByVal vrOrgTrnDate As Object, ByVal crTrnAmt As Decimal, ByVal lgOpr As Integer, ByVal lgEntryNode As Integer) As Boolean

        'Cover Agst Dr Trn to be reversed
        '+Agst CR Trn

        Dim Success As Boolean
        ' Holds the branch working date, which is used for the posting and cheque dates instead of
        ' the original transaction date.
        Dim OrgTrnDate As Object = Nothing
        Dim MyTrnLoanObj As New bTrnLoanDetails
        Try
            MyTrnLoanObj = New bTrnLoanDetails
            MySplTrnObj = New bTrnSpl

            ' The original loan transaction row is looked up by original date, record number and
            ' branch; when it is missing, the method posts nothing and returns its default False.
            If MyTrnLoanObj.GetRecord(vrOrgTrnDate, lgOrgRecNo, lgBranchId) = True Then
                MarkLoanInstallmentReversal = True

                OrgTrnDate = FetchWorkingDate(lgBranchId) 'Always Record in Accounts as Working Date
                AcNo = dblOrgAcno
                BranchCode = lgBranchId
                TrnDate = OrgTrnDate
                CrDr = TransactionNatureEnum.Debit
                ' The first voucher is a debit on the original account, posted as a journal
                ' foreclosure from financial accounting with final posting.
                TrnType = TrnTypeCashEnum.CashCredit      'Cash CR - Account Closed By Cash Trf
                Amount = crTrnAmt
                Operator_Renamed = lgOpr
                EntryNode = lgEntryNode
                VoucherType = VoucherTypesEnum.JournalForeclosure
                VoucherTakenFrom = ModuleTypesEnum.FinAccounting

                Particulars = "Loan Inst Reversal Voucher Agst Rec:" & lgOrgRecNo

                ChequeDate = OrgTrnDate
                TrnProcessType = TransProcessEnum.ConfirmationWithFinalPosting

                ' The insert uses the class's shared fields as set above, and Auto_Renamed and
                ' ScrollID are read afterwards for the messages and the special row.
                Success = InsertUpdateRecord(DataUpdateEnum.Insert)


                If Success = True Then
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0384"), Auto_Renamed))
                Else
                    MarkLoanInstallmentReversal = False
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0385")) 'Account Closing Outward Trn failed
                    ' Leaves the Try block straight away, so no special row and no second voucher
                    ' are written.
                    Exit Try
                End If
                'Terminating call for Special Transaction
                With MySplTrnObj
                    ' The special row joins the original date, record number, amount and the
                    ' original row's received principal, charges, penal and interest with Chr(28)
                    ' separators, and it is marked Reversed under the voucher's ScrollID.
                    .Particulars = vrOrgTrnDate & Chr(28) & lgOrgRecNo & Chr(28) & crTrnAmt & Chr(28) & MyTrnLoanObj.RecPrinciple & Chr(28) & MyTrnLoanObj.RecCharges & Chr(28) & MyTrnLoanObj.RecPenal & Chr(28) & MyTrnLoanObj.RecInterest
                    .ScrollID = ScrollID
                    .Status = TransactionStatusEnum.Reversed
                    ' The result of this insert does not affect the return value.
                    UpdateSpecialTransaction(DataUpdateEnum.Insert)
                End With


                ' Clears Auto_Renamed so the second voucher does not carry the first voucher's
                ' value. BranchCode, TrnDate, TrnType, operator, entry node, source module and
                ' cheque date all carry over unchanged.
                Auto_Renamed = 0
                AcNo = dblNewAcno
                Amount = crTrnAmt
                CrDr = TransactionNatureEnum.Credit
                ' The second voucher credits the new account as a loan repayment receipt for the
                ' same amount.
                VoucherType = VoucherTypesEnum.ReceiptLoanRepay
                TrnProcessType = TransProcessEnum.ConfirmationWithFinalPosting
                Particulars = "Loan Install Recv Voucher Thru Rev,Agst Rec:" & lgOrgRecNo & " And Agst Dr A/c:" & dblOrgAcno

                ' When this insert fails the method returns False, but the first voucher and its
                ' special row stay as posted.
                Success = InsertUpdateRecord(DataUpdateEnum.Insert)

                If Success = True Then
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0387"), Auto_Renamed))
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0514"), ScrollID))
                    'Terminating call for Loan Special Transaction
                    With MySplTrnObj
                        ' Writes the same particulars as the first special row, now under the
                        ' second voucher's ScrollID.
                        .Particulars = vrOrgTrnDate & Chr(28) & lgOrgRecNo & Chr(28) & crTrnAmt & Chr(28) & MyTrnLoanObj.RecPrinciple & Chr(28) & MyTrnLoanObj.RecCharges & Chr(28) & MyTrnLoanObj.RecPenal & Chr(28) & MyTrnLoanObj.RecInterest
                        .ScrollID = ScrollID
                        .Status = TransactionStatusEnum.Reversed
                        UpdateSpecialTransaction(DataUpdateEnum.Insert)
                    End With

                Else
                    MarkLoanInstallmentReversal = False
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0515")) 'Account Closing Inward Trn failed
                End If

            End If

        Catch ex As Exception
            MarkLoanInstallmentReversal = False
        End Try
    End Function

    ''' <summary>
    ''' intLoanInd picks interest (1), penal (2) or charges (3). The sign of crTrnAmt picks the
    ''' direction, and its absolute value is posted. The method returns True with nothing posted
    ''' when the original row is missing, False when the first voucher fails or on any exception,
    ''' and otherwise the outcome of the last insert.
    ''' </summary>
    Public Function MarkLoanInt_Pen_ChgReversal(ByVal intLoanInd As Short, ByVal lgBranchId As Integer, ByVal dblAcNo As Double, _
                                        ByVal lgOrgRecNo As Integer, ByVal vrOrgTrnDate As Object, ByVal crTrnAmt As Decimal, ByVal lgOpr As Integer, ByVal lgEntryNode As Integer) As Boolean


        'Reverse Cover and Add Debit Interest in Actual A/c , as its Recd
        Dim OrgTrnDate As Object = Nothing
        Dim Success As Boolean
        Dim IntPayableGLAccount As Double
        Dim trnAuto As Integer
        Dim trnScrollID As Integer
        ' Used as a flag: 1 when crTrnAmt is negative, 0 otherwise.
        Dim CrAmt As Short

        Dim MyClsAccountType As New bAccountType
        Dim MyClnTrnLoanObj As New bTrnLoanDetails

        Try
            MyClnTrnLoanObj = New bTrnLoanDetails
            MySplTrnObj = New bTrnSpl

            MyClsAccountType = New bAccountType

            ' The interest payable GL account comes from the account's type and currency; it stays
            ' 0 when the type record is not found, and then no contra voucher is raised.
            If MyClsAccountType.GetRecord(gAccountType(dblAcNo), gAcCurrency(dblAcNo)) = True Then
                IntPayableGLAccount = MyClsAccountType.InterestPayableAccount
            End If

            OrgTrnDate = FetchWorkingDate(lgBranchId) 'Always Record in Accounts as Working Date
            ' Starts True, so a missing original row leads to a True return with nothing posted.
            Success = True

            If crTrnAmt < 0 Then
                CrAmt = 1 'Debit
            Else
                CrAmt = 0
            End If

            If MyClnTrnLoanObj.GetRecord(vrOrgTrnDate, lgOrgRecNo, lgBranchId) = True Then
                'Reversing cHING Trn, Cancelation of Interest ,
                'Fully Paid Accounts cannot be reversed, bcz inst till date itself no any type Rec entry is there
                AcNo = dblAcNo
                BranchCode = lgBranchId
                TrnDate = OrgTrnDate

                ' Example: crTrnAmt -250 credits 250 to the loan account and later debits 250 to
                ' the GL account; crTrnAmt 250 posts the opposite sides.
                CrDr = IIf(CrAmt = 1, TransactionNatureEnum.Credit, TransactionNatureEnum.Debit)

                TrnType = TrnTypeCashEnum.CashCredit
                Amount = Math.Abs(crTrnAmt)
                Operator_Renamed = lgOpr
                EntryNode = lgEntryNode
                TrnProcessType = TransProcessEnum.ConfirmationWithFinalPosting

                ' Any other intLoanInd leaves VoucherType and Particulars as the earlier use of
                ' the shared fields left them.
                If intLoanInd = 1 Then
                    VoucherType = VoucherTypesEnum.LoanDebitIntCancellation
                    Particulars = "Loan Dr Int Reversal Voucher Agst Rec:" & lgOrgRecNo
                ElseIf intLoanInd = 2 Then
                    VoucherType = VoucherTypesEnum.LoanDebitPenalCancellation
                    Particulars = "Loan Dr Penal Int Reversal Voucher Agst Rec:" & lgOrgRecNo
                ElseIf intLoanInd = 3 Then
                    VoucherType = VoucherTypesEnum.LoanDebitChargesCancellation
                    Particulars = "Loan Dr Charges Reversal Voucher Agst Rec:" & lgOrgRecNo
                End If

                VoucherTakenFrom = ModuleTypesEnum.FinAccounting

                ChequeDate = OrgTrnDate
                Success = InsertUpdateRecord(DataUpdateEnum.Insert)

                If Success = True Then

                    ' The first voucher's number and scroll are kept because the fields are reset
                    ' for the contra voucher.
                    trnAuto = Auto_Renamed
                    trnScrollID = ScrollID
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0384"), Auto_Renamed))
                Else
                    MarkLoanInt_Pen_ChgReversal = False
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0385"))    'Account Closing Outward Trn failed
                    ' Returns False straight away, so no special row or contra voucher is written.
                    Exit Function
                End If

                'Terminating call for Special Transaction
                With MySplTrnObj
                    ' Unlike the instalment reversal, this row records the original row's due
                    ' principal, charges, penal and interest rather than the received amounts.
                    .Particulars = vrOrgTrnDate & Chr(28) & lgOrgRecNo & Chr(28) & Math.Abs(crTrnAmt) & Chr(28) & MyClnTrnLoanObj.DuePrinciple & Chr(28) & MyClnTrnLoanObj.DueCharges & Chr(28) & MyClnTrnLoanObj.DuePenal & Chr(28) & MyClnTrnLoanObj.DueInterest
                    .ScrollID = ScrollID
                    .Status = TransactionStatusEnum.Reversed
                    UpdateSpecialTransaction(DataUpdateEnum.Insert)
                End With

                ' The contra voucher goes on the interest payable account, on the side opposite
                ' the loan voucher, for the same absolute amount.
                If IntPayableGLAccount > 0 Then
                    'Raise Contra Transaction on IntPayable A/c of same amt, reversed int,as Recd
                    Auto_Renamed = 0
                    AcNo = IntPayableGLAccount
                    BranchCode = lgBranchId
                    TrnDate = OrgTrnDate

                    VoucherType = VoucherTypesEnum.ContraVoucher
                    VoucherTakenFrom = ModuleTypesEnum.FinAccounting
                    CrDr = IIf(CrAmt = 1, TransactionNatureEnum.Debit, TransactionNatureEnum.Credit)
                    Amount = Math.Abs(crTrnAmt)

                    ' Shares the first voucher's scroll, so both vouchers report under one
                    ' ScrollID.
                    ScrollID = trnScrollID

                    ChequeDate = OrgTrnDate

                    TrnProcessType = TransProcessEnum.ConfirmationWithFinalPosting

                    If intLoanInd = 1 Then
                        ' Contra particulars refer to the new loan voucher's number, not to the
                        ' original record number.
                        Particulars = "Loan Dr Int Reversal Voucher Agst Rec:" & trnAuto
                    ElseIf intLoanInd = 2 Then
                        Particulars = "Loan Dr Penal Int Reversal Voucher Agst Rec:" & trnAuto
                    ElseIf intLoanInd = 3 Then
                        Particulars = "Loan Dr Charges Reversal Voucher Agst Rec:" & trnAuto
                    End If

                    ' A failure here is not reported by a message, but it makes the return value
                    ' False.
                    Success = InsertUpdateRecord(DataUpdateEnum.Insert)
                    If Success = True Then
                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0395"), Auto_Renamed)) 'Loan Interest Installment Reversal Voucher
                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0514"), trnScrollID)) 'Loan Interest Installment Reversal Voucher
                    End If
                End If

            End If
            ' Reached on success of every posted step, and also when the original row was missing;
            ' a bare Catch returns the default False on any exception.
            MarkLoanInt_Pen_ChgReversal = Success
            MyClnTrnLoanObj = Nothing

            MyClsAccountType = Nothing
        Catch
        End Try
    End Function

End Class
