' Builds the day-end blocker report for one branch: it counts every category of entry still
' awaiting authorisation and returns one string that lists each category with a non-zero count.
' Each count comes from a helper of this class or from an inline scalar SQL query run through
' ExecuteScalar. Each hit is appended as "count label^code|", so callers can split the result on
' "|" and then on "^". Some blocks run only for certain bank natures from getBankNature() or for
' certain BankShortName app settings. The ByRef CanGoAhead flag is True only when nothing was
' found, which is what lets day end proceed.
Imports System.Configuration
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dBranchDayEnd
    Inherits DataCommon

    ''' <summary>
    ''' Returns the concatenated "count label^code|" entries and sets CanGoAhead as a second output.
    ''' mWorkingDate defaults to Nothing, which for a Date is the minimum date; the zero-balance and
    ''' ECS helpers receive that value unchanged when the caller omits it. BranchID is passed ByRef
    ''' but only ever read here, as the branch filter for every count.
    ''' </summary>
    Public Function GetUnAuthorisedListForDayEnd(ByRef BranchID As Integer, ByRef CanGoAhead As Boolean, Optional ByVal mWorkingDate As Date = Nothing) As String
        Dim UnAuthoData As DataTable
        Dim UnAuthoTrnString As String
        '''' Get List of Unautho Vouchers
        Dim oData As dAuthorisation
        Dim TotUnAutho As Integer
        ' Starts empty, so an empty result after all checks is what marks the branch as clear.
        Dim UnAuthoInstMsg As String = ""

        ' CanGoAhead is cleared before any query runs, so if a query throws and the exception is
        ' rethrown, the caller's flag is left False rather than holding a stale True.
        CanGoAhead = False
        Try
            TotUnAutho = CreditCashUnAuthoVouchers(BranchID)
            ' Worked example: if the helper returns 3, the string gains "3 Credit Cash vouchers ^"
            ' followed by the TranType.CrVoucher enum's numeric value and "|". A count of 0 adds
            ' nothing, so only categories with pending items appear.
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Credit Cash vouchers ^" & TranType.CrVoucher & "|"

            TotUnAutho = DebitCashUnAuthoVouchers(BranchID)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Debit Cash vouchers ^" & TranType.DrVoucher & "|"

            TotUnAutho = DebitClearingUnAuthoVouchers(BranchID)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Debit Clearing vouchers ^" & TranType.DrBCVoucher & "|"

            TotUnAutho = TermDepositUnAuthoVouchers(BranchID)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Term Deposit vouchers ^" & TranType.DepositTrn & "|"

            oData = New dAuthorisation
            ' Transfer vouchers have no count helper; the pending daily-transaction authorisation
            ' list is fetched from dAuthorisation and its row count is used instead. A Nothing
            ' table is treated as a count of 0.
            UnAuthoData = oData.GetList(BranchID, AuthoIDEnum.DailyTransactions, Nothing, Nothing, Nothing, "", 0, 0, False, 0, 0)
            If Not UnAuthoData Is Nothing AndAlso UnAuthoData.Rows.Count > 0 Then
                TotUnAutho = UnAuthoData.Rows.Count
            Else
                TotUnAutho = 0
            End If
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Transfer vouchers ^" & TranType.TransferTrn & "|"
            ' The table is only needed for its row count, so it is disposed as soon as that count
            ' has been taken.
            If Not UnAuthoData Is Nothing Then
                UnAuthoData.Dispose()
                UnAuthoData = Nothing
            End If

            ' The categories up to this point are keyed by TranType values; from the account
            ' checks onward the code after "^" comes from AuthoIDEnum, ECSEnumMstType or literal
            ' strings.
            TotUnAutho = ValidTrnUnMarkSprVouchers(BranchID)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Valid Trn Vouchers ^" & TranType.ValidTrn & "|"

            '''' Get List of Unautho Vouchers done by seniors only
            TotUnAutho = CashierTrnUnAuthoVouchers(BranchID)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Cashier vouchers^" & TranType.TransferFromCashier & "|"

            '''' Get List of account Unautho Vouchers
            TotUnAutho = AccountsUnAuthoVouchers(BranchID, AuthoIDEnum.AT_PROCESSOVER_ACCOUNTS)
            ' The AuthoIDEnum value passed to the helper selects what to count, while a different
            ' AuthoIDEnum value is written after "^". For example, the processed-over-accounts
            ' count is reported under the AccountOpening code.
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " New Account(s) Opened^" & AuthoIDEnum.AccountOpening & "|"
            TotUnAutho = AccountsUnAuthoVouchers(BranchID, AuthoIDEnum.AT_CLOSE_ACCOUNTS)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Account(s) Corrected^" & AuthoIDEnum.AccountCorrectionAutho & "|"

            '''' Get List of Customer Unautho Vouchers
            TotUnAutho = CustomersUnAuthoVouchers(BranchID, AuthoIDEnum.AT_UN_FREEZE_CUSTOMER)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " New Customer(s) Opened^" & AuthoIDEnum.customeropen & "|"
            TotUnAutho = CustomersUnAuthoVouchers(BranchID, AuthoIDEnum.AT_Freeze_Customer)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Customer Correction^" & AuthoIDEnum.CustomerCorrectionAutho & "|"

            '''' Get List of Unautho ChequeBook Issue and Delete
            TotUnAutho = ChequeBookUnAuthoVouchers(BranchID, AuthoIDEnum.chequebookIssue)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Cheque-Book Issued^" & AuthoIDEnum.chequebookIssue & "|"
            TotUnAutho = ChequeBookUnAuthoVouchers(BranchID, AuthoIDEnum.ChequeBookDelete)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Chequd-Book Deleted^" & AuthoIDEnum.ChequeBookDelete & "|"

            '''' Get List of Unautho StopPayment Instructions
            TotUnAutho = StopPaymentUnAuthoVouchers(BranchID, AuthoIDEnum.StopPaymentspecific)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Stoppayment Instruction(s)^" & AuthoIDEnum.StopPaymentspecific & "|"
            TotUnAutho = StopPaymentUnAuthoVouchers(BranchID, AuthoIDEnum.StopPayRevokeIssue)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Stoppayment Reversal(s)^" & AuthoIDEnum.StopPayRevokeIssue & "|"

            '''' Get List of Unautho Limit Instructions
            TotUnAutho = LimitAddCorrUnAuthoVouchers(BranchID, AuthoIDEnum.LimitAccount)
            ' Here too the query key (LimitAccount or LimitAccountDeletion) and the reported code
            ' (NewLimitSanctioned or LimitCorrectionAutho) are different enum members.
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " New Limit(s)^" & AuthoIDEnum.NewLimitSanctioned & "|"
            TotUnAutho = LimitAddCorrUnAuthoVouchers(BranchID, AuthoIDEnum.LimitAccountDeletion)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Limit(s) Corrected^" & AuthoIDEnum.LimitCorrectionAutho & "|"

            '''' Get List of Unautho Lien Noting and Lien Corr
            TotUnAutho = LienNotingCancelUnAuthoVouchers(BranchID, AuthoIDEnum.LienNoting)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Lien Noting/Corr entries^" & AuthoIDEnum.LienNoting & "|"
            TotUnAutho = LienNotingCancelUnAuthoVouchers(BranchID, AuthoIDEnum.LienRelease)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Lien(s) Reversal entries^" & AuthoIDEnum.LienRelease & "|"


            TotUnAutho = StandingInstrUnAuthoVouchers(BranchID, AuthoIDEnum.StandingInstructionAdd)

            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " New Standing Inst entries^" & AuthoIDEnum.StandingInstructionAdd & "|"

            TotUnAutho = StandingInstrUnAuthoVouchers(BranchID, AuthoIDEnum.StandingInstructionCancellationAutho)

            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Standing Inst Corr/Del entries^" & AuthoIDEnum.StandingInstructionCancellationAutho & "|"


            '''' Get List of Unautho OCC Booking and Purchase Status
            TotUnAutho = OCCBookingPurchUnAuthoVouchers(BranchID, AuthoIDEnum.OCCBooking)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " OCC Booking entries^" & AuthoIDEnum.OCCBooking & "|"
            TotUnAutho = OCCBookingPurchUnAuthoVouchers(BranchID, AuthoIDEnum.OCCPurchase)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " OCC Purchased entries^" & AuthoIDEnum.OCCPurchase & "|"

            '''' Get List of Unautho OBC Booking and Purchase Discount Status
            TotUnAutho = OBCBkPurchDiscUnAuthoVouchers(BranchID, AuthoIDEnum.OBCEntryAuthorise)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " OBC Booking entries^" & AuthoIDEnum.OBCEntryAuthorise & "|"
            TotUnAutho = OBCBkPurchDiscUnAuthoVouchers(BranchID, AuthoIDEnum.OBCPurchase)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " OBC Purchased entries^" & AuthoIDEnum.OBCPurchase & "|"
            TotUnAutho = OBCBkPurchDiscUnAuthoVouchers(BranchID, AuthoIDEnum.OBCDiscountAuthorise)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " OBC Discounted entries^" & AuthoIDEnum.OBCDiscountAuthorise & "|"

            '''' Get List of Unautho OCC/OBC Receive Status
            TotUnAutho = OCCOBCReceiveUnAuthoVouchers(BranchID, AuthoIDEnum.OCCOBCReceipt)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " OCC/OBC Receipt entries^" & AuthoIDEnum.OCCOBCReceipt & "|"

            '''' Get List of Unautho ICC Bkg Cancel and ICC Discount
            TotUnAutho = ICCBkgCancelUnAuthoVouchers(BranchID, AuthoIDEnum.ICCEntryAuthorise)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " ICC Booking entries^" & AuthoIDEnum.ICCEntryAuthorise & "|"
            TotUnAutho = ICCBkgCancelUnAuthoVouchers(BranchID, AuthoIDEnum.ICCChequeCancellationAuthorise)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " ICC Cancelled entries^" & AuthoIDEnum.ICCChequeCancellationAuthorise & "|"

            '''' Get List of Unautho IBC Bkg Cancel Receive and DD/MT Issue
            TotUnAutho = IBCBkgCancelRcvUnAuthoVouchers(BranchID, AuthoIDEnum.IBCEntryAuthorise)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " IBC Booking entries^" & AuthoIDEnum.IBCEntryAuthorise & "|"
            TotUnAutho = IBCBkgCancelRcvUnAuthoVouchers(BranchID, AuthoIDEnum.IBCChequeCancellationAuthorise)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " IBC Cancelled entries^" & AuthoIDEnum.IBCChequeCancellationAuthorise & "|"
            TotUnAutho = IBCBkgCancelRcvUnAuthoVouchers(BranchID, AuthoIDEnum.IBCChequeReceivedAuthorise)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " IBC Chq Recd entries^" & AuthoIDEnum.IBCChequeReceivedAuthorise & "|"

            '''' Get List of Unautho ICC/IBC Remittance Counts
            TotUnAutho = ICCIBCRemitUnAuthoVouchers(BranchID)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " ICC/IBC Remit. entries^" & AuthoIDEnum.ICCRemitToOwnBR & "|"

            ''''Cust Credit Line
            TotUnAutho = GetUnAuthoCustCreditLine(BranchID)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Customer Credit-Lines Entries^" & AuthoIDEnum.CreditLineCustBased & "|"

            '''' Get List of Unautho Account Closing Counts
            TotUnAutho = GetUnAuthorisedAcClosingEntries(BranchID)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " A/c Closed Entries^" & AuthoIDEnum.AccountClosing & "|"

            '''' Get List of Unautho FD-Renewal Counts
            TotUnAutho = GetUnAuthorisedFDList(BranchID, 1)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " FD-Renewal Entries^" & AuthoIDEnum.DDSTDRenewal & "|"

            '''' Get List of Unautho FD-Date Change Counts
            TotUnAutho = GetUnAuthorisedFDList(BranchID, 2)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " FD-Date Change Entries^" & AuthoIDEnum.DDSTDDateChange & "|"

            '''' Get List of Unautho FD-Rate Change Counts
            TotUnAutho = GetUnAuthorisedFDList(BranchID, 3)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " FD-Rate Change Entries^" & AuthoIDEnum.DDSTDADNewIntRate & "|"

            '''' Get List of Unautho FD-Correction Counts
            TotUnAutho = GetUnAuthorisedFDList(BranchID, 4)
            If TotUnAutho <> 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " FD-Correction Entries^" & AuthoIDEnum.DDSTDCorrection & "|"

            '''' DD Cancellation
            TotUnAutho = GetUnAuthorisedDDPOCancellation(BranchID, 2)
            If TotUnAutho > 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " PO-Cancellation Entries^" & AuthoIDEnum.POCancel & "|"

            TotUnAutho = GetUnAuthorisedDDPOCancellation(BranchID, 1)
            If TotUnAutho > 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " DD-Cancellation Entries^" & AuthoIDEnum.DDCancel & "|"

            '''' Zero Balance Account Open
            If mWorkingDate <> #12:00:00 AM# AndAlso getBankNature() <> BankNatureEnum.BMCB AndAlso getBankNature() <> BankNatureEnum.NonProfit AndAlso getBankNature() <> BankNatureEnum.NAMASTE AndAlso getBankNature() <> BankNatureEnum.UrbanCooperativeBank Then
                If getBankNature() = BankNatureEnum.NUTFB Then
                    TotUnAutho = GetAccountOpenWithzerobalance(BranchID, mWorkingDate)
                    ' The codes in this block are string literals rather than enum values, so a
                    ' consumer that parses the code must treat them the same way as the
                    ' enum-derived numbers.
                    If TotUnAutho > 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " A/c Open With 0 Balance Entries^" & "999" & "|"

                    '''' For InterBranch Transfer
                    TotUnAutho = GetInterBranchNotApprovedData(BranchID, mWorkingDate)
                    If TotUnAutho > 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Inter Branch Not Approved/Acknowledge Transactions^" & "101" & "|"

                    '''' For TDS
                    TotUnAutho = GetECSReversalUnauthoRec(BranchID)
                    If TotUnAutho > 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " TDS Reversal Authorisation ^" & "4716" & "|"
                End If
            End If
            '''' ECS Credit Un Authorised Entries
            TotUnAutho = GetECSCreditUnAuthorisedListForDayEnd(BranchID, mWorkingDate)
            If TotUnAutho > 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " ECS-Credit Entries^" & ECSEnumMstType.ECSCredit & "|"

            '''' ECS Debit Un Authorised Entries
            TotUnAutho = GetECSDebitUnAuthorisedListForDayEnd(BranchID, mWorkingDate)
            If TotUnAutho > 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " ECS-Debit Entries^" & ECSEnumMstType.ECSDebit & "|"

            ' CFA borrowing and advance transactions are counted only when the bank nature is CFA.
            If getBankNature() = BankNatureEnum.CFA Then
                ''Finding un authorisation check in day end
                TotUnAutho = GetCFATransactionBorrowing(BranchID, mWorkingDate)
                If TotUnAutho > 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " CFA Transactions Borrowing Entries^" & AuthoIDEnum.CFATransaction & "|"
                ''Finding un authorisation check in day end
                TotUnAutho = GetCFATransactionAdvance(BranchID, mWorkingDate)
                If TotUnAutho > 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " CFA Transactions Advance Entries^" & AuthoIDEnum.CFATransactionAdvance & "|"
            End If

            '''' Customer Document Received Entries
            If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "VALVATIA" AndAlso Not (getBankNature() = BankNatureEnum.ZENTAVIA Or getBankNature() = BankNatureEnum.NAMASTE Or getBankNature() = BankNatureEnum.JPSF) Then
                Dim SqlStr As String = ""
                Dim objTotalUnAutho As Object
                ' GetIsNullForSQL() supplies the null-substitute function name, so
                ' "(s.Authorised,0) = 0" also matches rows whose Authorised flag is NULL. The join
                ' to Customer restricts the count to customers of this branch.
                SqlStr = "select count(s.custid) from Customer c, CustomerDocReceived s " &
                        " where  c.code=s.custid and c.branchcode=" & BranchID &
                        " and " & GetIsNullForSQL() & "(s.Authorised,0) = 0"

                ' If ExecuteScalar returned Nothing, calling ToString on it would throw, and the
                ' Catch below would wrap that exception. Val turns the scalar text into a number,
                ' for example "4" into 4, which is then stored in the Integer count.
                objTotalUnAutho = ExecuteScalar(SqlStr, True)
                TotUnAutho = Val(objTotalUnAutho.ToString)
                If TotUnAutho > 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Customer Document Received^" & "1002" & "|"
            End If
            ' Customer Document Received is also counted in the VALVATIA block above with the same
            ' query. That block is skipped for these three natures, so code 1002 is listed only
            ' once.
            If getBankNature() = BankNatureEnum.ZENTAVIA Or getBankNature() = BankNatureEnum.NAMASTE Or getBankNature() = BankNatureEnum.JPSF Then
                Dim objSqlStr As String = ""
                Dim objTotalUnAutho As Object
                If getBankNature() = BankNatureEnum.ZENTAVIA Then
                    ''Buffering thumb impressions
                    objSqlStr = "select count(distinct t.BatchId) from thumbimpressions t" _
                                & " Where " & GetIsNullForSQL() + "(t.Authorised,0)=0" _
                                & " and t.BranchCode=" & BranchID
                    objTotalUnAutho = ExecuteScalar(objSqlStr, True)
                    TotUnAutho = Val(objTotalUnAutho.ToString)
                    If TotUnAutho > 0 Then
                        UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Thumb Impressions^" & "1001" & "|"
                    End If
                End If
                '''' Customer Document Received Entries With including GuardianSignatures
                objSqlStr = "select count(s.custid) from Customer c, CustomerDocReceived s " _
                        & " where  c.code=s.custid and c.branchcode=" & BranchID _
                        & " and " & GetIsNullForSQL() + "(s.Authorised,0) = 0"

                objTotalUnAutho = ExecuteScalar(objSqlStr, True)
                TotUnAutho = Val(objTotalUnAutho.ToString)
                If TotUnAutho > 0 Then
                    UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Customer Document Received^" & "1002" & "|"
                End If

                ''Guardian Signatures
                objSqlStr = "select count(*) from Customer C,GuardianSignatures t" _
                        & " Where t.CustNo=C.Code and " & GetIsNullForSQL() + "(t.Authorised,0)=0" _
                        & " and t.BranchCode=" & BranchID
                objTotalUnAutho = ExecuteScalar(objSqlStr, True)
                TotUnAutho = Val(objTotalUnAutho.ToString)
                If TotUnAutho > 0 Then
                    UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Guardian Signatures^" & "1003" & "|"
                End If

                ''New Changes To Authorise Guarantee
                objSqlStr = "Select Count(*)" _
                              & " from Accounts Ac, GuaranteeIssue G" _
                              & " Where g.acno=ac.acno and ac.authorised=0 and " & GetIsNullForSQL() + "(G.Status,0) = 1" _
                              & " And " & GetIsNullForSQL() + "(G.Authorised,0) = 0 " _
                              & " And G.BranchCode=" & BranchID

                objTotalUnAutho = ExecuteScalar(objSqlStr, True)
                TotUnAutho = Val(objTotalUnAutho.ToString)
                If TotUnAutho > 0 Then
                    UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Guarantee Issue^" & "1004" & "|"
                End If

                ''New Changes To Authorise Guarantee Extend 
                objSqlStr = "Select Count(*)" _
                              & " from GuaranteeIssue G" _
                              & " Where " & GetIsNullForSQL() + "(G.Status,0) = 3 " _
                              & " And " & GetIsNullForSQL() + "(G.ExtendAuthorised,0) = 0" _
                              & " And " & GetIsNullForSQL() + "(G.Authorised,0) = 0" _
                              & " And G.BranchCode=" & BranchID
                objTotalUnAutho = ExecuteScalar(objSqlStr, True)
                TotUnAutho = Val(objTotalUnAutho.ToString)
                If TotUnAutho > 0 Then
                    UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Guarantee Extended^" & "1006" & "|"
                End If

                ''New Changes To Authorise Guarantee Cancel 
                objSqlStr = "Select Count(*)" _
                              & " from GuaranteeIssue G" _
                              & " Where " & GetIsNullForSQL() + "(G.Authorised,0) = 1 And " & GetIsNullForSQL() + "(G.Status,0) = 9" _
                              & " And " & GetIsNullForSQL() + "(G.CancelAuthorised,0) = 0 and g.canceloperator is not null And G.BranchCode=" & BranchID

                objTotalUnAutho = ExecuteScalar(objSqlStr, True)
                TotUnAutho = Val(objTotalUnAutho.ToString)
                If TotUnAutho > 0 Then
                    UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Guarantee Cancelled^" & "1007" & "|"
                End If

                ''New Changes To Authorise Guarantee Revoke 
                objSqlStr = "Select Count(*)" _
                              & " from GuaranteeIssue G" _
                              & " Where " & GetIsNullForSQL() + "(G.Authorised,0) = 1 And " & GetIsNullForSQL() + "(G.Status,0) = 7" _
                              & " And " & GetIsNullForSQL() + "(G.RevokeAuthorised,0) = 0 And G.BranchCode=" & BranchID

                objTotalUnAutho = ExecuteScalar(objSqlStr, True)
                TotUnAutho = Val(objTotalUnAutho.ToString)
                If TotUnAutho > 0 Then
                    UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Guarantee Revoked^" & "1008" & "|"
                End If

                ''New Changes To Authorise Guarantee Retire 
                objSqlStr = "Select Count(*)" _
                              & " from GuaranteeIssue G" _
                              & " Where " & GetIsNullForSQL() + "(G.Authorised,0) = 1 And " & GetIsNullForSQL() + "(G.Status,0) = 8" _
                              & " And " & GetIsNullForSQL() + "(G.RetireAuthorised,0) = 0 And G.BranchCode=" & BranchID

                objTotalUnAutho = ExecuteScalar(objSqlStr, True)
                TotUnAutho = Val(objTotalUnAutho.ToString)
                If TotUnAutho > 0 Then
                    UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Guarantee Retire^" & "1009" & "|"
                End If

                ''New Changes To Authorise Guarantee Invoke 
                objSqlStr = "Select Count(*)" _
                              & " from GuaranteeIssue G" _
                              & " Where " & GetIsNullForSQL() + "(G.Authorised,0) = 1 And " & GetIsNullForSQL() + "(G.Status,0) = 6" _
                              & " And " & GetIsNullForSQL() + "(G.InvokeAuthorised,0) = 0 And G.BranchCode=" & BranchID

                objTotalUnAutho = ExecuteScalar(objSqlStr, True)
                TotUnAutho = Val(objTotalUnAutho.ToString)
                If TotUnAutho > 0 Then
                    UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Guarantee Invoke^" & "1010" & "|"
                End If

                ''New Changes To Authorise Guarantee Limit
                objSqlStr = "select Count(*) From Accounts Ac, GuaranteeLimit a" _
                        & " Where a.acno=ac.acno and ac.authorised=0 and " & GetIsNullForSQL() + "(a.Authorised, 0) = 0 And a.BranchCode=" & BranchID
                objTotalUnAutho = ExecuteScalar(objSqlStr, True)
                TotUnAutho = Val(objTotalUnAutho.ToString)
                If TotUnAutho > 0 Then
                    UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Guarantee Limit^" & "1011" & "|"
                End If

                ''New Changes To Authorise Guarantee Margin Change
                objSqlStr = "Select Count(*)" _
                              & " from GuaranteeMarginChange where " & GetIsNullForSQL() + "(Authorised,0) = 0 " _
                              & " and " & GetIsNullForSQL() + "(Status,0) = 0" _
                              & " and BranchCode=" & BranchID

                objTotalUnAutho = ExecuteScalar(objSqlStr, True)
                TotUnAutho = Val(objTotalUnAutho.ToString)
                If TotUnAutho > 0 Then
                    UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Guarantee Margin Change^" & "1012" & "|"
                End If

                ''Customer signature history data check
                If getBankNature() = BankNatureEnum.NAMASTE Then
                    ' The explicit "=0 or is null" test matches the same rows as the
                    ' GetIsNullForSQL form used elsewhere.
                    objSqlStr = "select count(*) from custsignhistory ch where  ch.branchcode=" & BranchID & " and  (ch.authorised=0 or ch.authorised is null)"
                    objTotalUnAutho = ExecuteScalar(objSqlStr, True)
                    TotUnAutho = Val(objTotalUnAutho.ToString)
                    If TotUnAutho > 0 Then
                        UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Customer Signature^" & "4202" & "|"
                    End If
                    'Signatories Signature
                    objSqlStr = "Select count(*) from Signatures a   Where " & GetIsNullForSQL() + "(a.Authorised,0) = 0 and " _
                            & "" & GetIsNullForSQL() + "(a.Acno,0)<>0 and " _
                            & "" & GetIsNullForSQL() + "(a.SignatoriesNo,0)<> 0 and " _
                            & "" & GetIsNullForSQL() + "(a.EmpCode,'')='' and a.BranchCode = " & BranchID

                    objTotalUnAutho = ExecuteScalar(objSqlStr, True)
                    TotUnAutho = Val(objTotalUnAutho.ToString)
                    If TotUnAutho > 0 Then
                        UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Signatories Signature^" & "4205" & "|"
                    End If
                    ' StatementByEmail is filtered by branch through the joined account's
                    ' BranchCode, and the join to users keeps only rows whose operator exists in
                    ' that table.
                    objSqlStr = "select count(*) from StatementByEmail s, accounts a,users u  where " & GetIsNullForSQL() + "(s.authorised ,0) <> 0 and a.acno=s.acno and s.oprator=u.code and " & " a.BranchCode = " & BranchID

                    objTotalUnAutho = ExecuteScalar(objSqlStr, True)
                    TotUnAutho = Val(objTotalUnAutho.ToString)
                    If TotUnAutho > 0 Then
                        UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Statement By e-Mail Allotment^" & "79792" & "|"
                    End If

                    ' Mobile Banking Activation 
                    objSqlStr = "Select count(*) from customer c,users u where c.CorrectionOpr=u.code  and c.authorised=16  and c.branchcode=" & BranchID

                    objTotalUnAutho = ExecuteScalar(objSqlStr, True)
                    TotUnAutho = Val(objTotalUnAutho.ToString)
                    If TotUnAutho > 0 Then
                        UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & " Mobile Banking Activation^" & "79767" & "|"
                    End If
                End If
            End If

            ''Day End Unautho check for Power Cash Conversion
            If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MHC" Then
                Dim SqlPowerCash As String = ""
                ' The branch filter comes from the joined account (a.branchcode), not from the
                ' conversion table.
                SqlPowerCash = "select count(*) from MHCJPSTOPEL m,accounts a,users u where m.jpsacno =a.acno and m.opr=u.code and " _
                    & "" & GetIsNullForSQL() + "(m.authorised,0) = 0 and a.branchcode = " & BranchID
                Dim objPowerCash As Object
                objPowerCash = ExecuteScalar(SqlPowerCash, True)
                TotUnAutho = Val(objPowerCash.ToString)
                If TotUnAutho > 0 Then UnAuthoInstMsg = UnAuthoInstMsg & TotUnAutho & "A/c Convert from JPS To PEL^" & "79978" & "|"
            End If


            ' Every appended entry starts with a count above zero, so any hit makes the trimmed
            ' text non-empty. CanGoAhead becomes True only when no check appended anything.
            If Trim(UnAuthoInstMsg) <> "" Then
                CanGoAhead = False
            Else
                CanGoAhead = True
            End If
            ' Trim removes only surrounding whitespace, so the trailing "|" of the last entry
            ' remains. For example, hits of 3 and 2 give "3 Credit Cash vouchers ^x|2 Transfer
            ' vouchers ^y|", where x and y stand for the two codes.
            UnAuthoTrnString = UnAuthoInstMsg.Trim
        Catch ex As Exception
            ' Every failure, from a helper or from SQL, is rethrown wrapped with this method's
            ' name and gModuleName. No partial string is returned, and CanGoAhead stays False.
            Throw LANVOVEXError(ex, "GetUnAuthorisedListForDayEnd", gModuleName, True)
        End Try
        ' An empty string here means the branch has nothing pending in any of the checked
        ' categories.
        Return UnAuthoTrnString
    End Function

End Class
