' Authorises or rejects all rows of a multiple-slip clearing group as one unit, and supplies
' helpers that test whether an account can bear return charges, post the vouchers for interest and
' charge legs, and set the return fields on a clearing detail record. The group methods load the
' rows into the shared table rsMain through objTrans, point the shared row drMain at the first row
' and call FillProperties, so the class fields describe the group before any check runs. A failed
' check writes a message to ErrorStr and leaves the method with False. Only after every check
' passes are the rows stamped and written back with a single InsertUpdateRecord call. The voucher
' helper reuses one bDailyTransactions object for each leg it saves, so the order of its steps
' decides which fields each leg inherits from the one before.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData


Partial Public Class uCleringTransactions
    Inherits BusinessCommon


    ''' <summary>
    ''' Builds a transfer-debit voucher for the return charge on pAcno, using the class's date,
    ''' type, cheque date, branch, currency and batch fields and the return operator as both
    ''' operator and supervisor. It then returns whatever IsPassing reports for that voucher, so the
    ''' answer depends on the same passing rules a real debit would face.
    ''' </summary>
    Private Function IsBalAvailableForChg(pAcno As Object, pChgAmt As Object) As Boolean
        Dim objDaily As bDailyTransactions
        Try
            IsBalAvailableForChg = False
            objDaily = New bDailyTransactions
            With objDaily
                .AcNo = pAcno
                .TrnDate = TrnDate
                .TrnType = TrnType
                .Amount = pChgAmt
                .VoucherType = VoucherTypesEnum.TransferDebit
                .VoucherTakenFrom = ModuleTypesEnum.Pigmy
                .ChequeDate = ChequeDate
                .ChequeNumber = 0
                .CrDr = TransactionNatureEnum.AccountReceivableDebit
                .Particulars = "Return Charges"
                .OperatorID = mvarReturnOperator
                .Supervisor = mvarReturnOperator
                .EntryNode = EntryNode
                .EntryTime = Now
                .ScrollID = dblTrfBatchNo
                .TrnProcessType = TransProcessEnum.OnlineProcess
                .BranchCode = BranchCode
                .CurrencyCode = CurrencyCode
                IsBalAvailableForChg = .IsPassing(0, mvarReturnOperator, "")
            End With
        Catch ex As Exception
            ' Any exception is rethrown through LANVOVEXError, tagged with the method name and
            ' module name, so callers see one wrapped error type.
            Throw LANVOVEXError(ex, "IsBalAvailableForChg", g_modName)
        Finally
            ' The Finally clause releases the voucher object whether IsPassing succeeded or threw.
            objDaily = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes every slip sharing RecordNo, TranDate, BranchID and acno in one go. Checks run in a
    ''' fixed order: rows exist, not yet authorised, not rejected, operator differs from supervisor,
    ''' supervisor is a known user, grade order, branch limit, then the authoriser's own limit. Only
    ''' then are loan shadow values and disbursement usage updated row by row, and the whole table
    ''' saved.
    ''' </summary>
    Public Function PassTrnForMultipleSlipClg(ByVal BranchID As Integer, ByVal RecordNo As String, ByVal TranDate As Object, ByVal acno As Long, Optional ByRef vGlobalAutho As Object = Nothing) As Boolean

        Dim blnAuthority As Boolean

        Dim decTrnAmount As Decimal

        Dim intAuthoriserGrade As Integer
        Dim intOperatorGrade As Integer

        Dim intSupervisor As Integer
        Dim shtNode As Short


        Dim objUser As bUsers
        Dim objPassingLevel As New bPassingLevel
        Dim objBranch As New dBranchMaster
        Dim intAuthoLevel As Integer
        Dim objAcMaster As New bAccounts

        Dim deccharges As Decimal
        Dim decIntPaid As Decimal
        Dim decPrincpalPaid As Decimal
        Dim decPenalCharges As Decimal

        Dim decMaxAuthority As Decimal
        Dim blnGlobalAutho As Boolean

        Try
            ' INITIALISING THE VERIABLE
            PassTrnForMultipleSlipClg = False
            ' These shared flags are cleared here and again at the end, but the early Exit
            ' Function paths skip the final reset.
            blnPass = False
            blnReject = False
            blnSamePassingUsr = False

            ' IF GLOBALLY AUTHORIZER CALLING THIS METHOD
            blnGlobalAutho = False
            If Not IsNothing(vGlobalAutho) Then
                blnGlobalAutho = True
            End If


            ' PUTTING THE USER IN A VARIABLE
            intSupervisor = mvarSupervisor
            ' PASSING FOLLOWING PROPERTIES TO PASSING
            shtNode = mvarAuthorisationNode
            ' INITIALISING THIS VARIABLE (THIS VARIABLE WILL BE USED TO UPDATE THE RS)
            blnPass = True

            ' TAKING THE LOAN RECOVERY DETAILS IN VARIABLE
            decPrincpalPaid = mvarLoanRecPrinciple
            ' Loan recovery amounts are copied to locals, and both the locals and the class fields
            ' are zeroed after a successful save, so the next call does not reuse them.
            deccharges = mvarLoanRecCharges
            decIntPaid = mvarLoanRecInterest
            decPenalCharges = mvarLoanRecPenal

            ' INITIALISING RS OF THE CLS
            If objTrans Is Nothing Then
                ' objTrans is created only when absent. RejectTrnForMultipleSlipClg sets it to
                ' Nothing, so a call after a rejection builds a new one here.
                objTrans = New dClearingTransactions
            End If
            '
            rsMain = objTrans.GetMultipleSlipClgAutho(RecordNo, TranDate, BranchID, acno, Nothing)
            '
            If rsMain.Rows.Count = 0 Then
                PassTrnForMultipleSlipClg = False
                ' Messages are appended with a "|" separator, so ErrorStr can hold several
                ' messages from successive calls.
                ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0259") + "|" '"Clearing transaction has been deleted by another user for passing"
            Else
                ' POPULATNG THE CLASS WITH RS
                drMain = rsMain.Rows(0)
                ' The first row alone fills the class fields, so the status, operator, branch and
                ' currency checks below judge the whole group by that row.
                FillProperties()

                '=======================================================================
                'Proceed for Passing
                '=======================================================================

                If mvarAuthorised = 1 Then
                    PassTrnForMultipleSlipClg = False
                    ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0260") + "|" '"Downloaded Record has already been authorised by another user"
                    Exit Function
                End If

                If mvarStatus = 1 Then
                    PassTrnForMultipleSlipClg = False
                    ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0261") + "|" '"this transaction is rejected"
                    Exit Function
                End If


                ' The user who entered the slips may not pass them; intSupervisor comes from
                ' mvarSupervisor set before the call.
                If mvarOperator = intSupervisor Then
                    PassTrnForMultipleSlipClg = False
                    ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0262") + "|" '"Operator and Supervisor cannot be the same"
                    Exit Function
                End If


                objUser = New bUsers

                '=======================================================================================================================================
                ' User in which login is to be checked if he is authorized for transaction
                '============================================================================================================================================

                blnAuthority = objUser.GetRecord(intSupervisor)

                ' GetRecord returning False means the supervisor ID was not found, so no passing
                ' authority can be read.
                If blnAuthority = False Then
                    ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0263") + "|" '"Not a valid User. Transaction cannot be authorised by you as you do not have any passing authority"
                    PassTrnForMultipleSlipClg = False
                    Exit Function
                End If


                ' The supervisor's grade must be read now, because the next GetRecord reloads the
                ' same objUser with the operator's record.
                intAuthoriserGrade = objUser.PassingLevel

                blnAuthority = objUser.GetRecord(Operator_Renamed)
                ' It is important to take the grade of the authoriser and the tran owner

                If blnAuthority = True Then

                    intOperatorGrade = objUser.PassingLevel
                    ' A numerically higher grade than the operator's is refused; for example,
                    ' authoriser 3 against operator 2 fails, while 2 against 2 passes. If the
                    ' operator's record is not found, this check is skipped.
                    If intAuthoriserGrade > intOperatorGrade Then
                        ErrorStr &= GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0264") + "|" '"You have left the authorisation activity to a lesser authority"
                        PassTrnForMultipleSlipClg = False
                        Exit Function
                    End If

                End If

                objUser = Nothing
                ' The branch grade and currency select a passing-level record with no user level.
                ' If such a record exists, the group total must not exceed its limit for the
                ' current CrDr nature.
                objPassingLevel = New bPassingLevel
                '================================================================================================================
                ' This methiod will returen the level and representative for a branch

                intAuthoLevel = objBranch.GetBranchGrade(mvarBranchCode)
                ' This method will chack if the tranaction amnt is less with respect to amnt due to the gradewise of branch 

                blnAuthority = objPassingLevel.GetRecord(PL_Level.None, intAuthoLevel, mvarCurrencyCode)
                PassTrnForMultipleSlipClg = False
                ' Summing up the all the tran amnounts of for rs and asigning it to the variable

                decTrnAmount = CDec(rsMain.Compute("sum(amount)", ""))
                ' authorising the transcation to its desired levelss

                If blnAuthority Then
                    ' Example: two slips of 4000 and 6000 sum to 10000. Against a branch limit of
                    ' 8000 the group is refused and Msg0265 is filled with 8000. Compute sums the
                    ' amount column over all rows because the filter is empty.
                    If decTrnAmount > objPassingLevel(CrDr, False) Then
                        ErrorStr &= String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0265"), objPassingLevel(CrDr, False)) + "|"
                        'this transaction need higher level passing"
                        PassTrnForMultipleSlipClg = False
                        Exit Function
                    End If
                End If


                ' A second lookup uses the authoriser's own grade. Its limit is compared with the
                ' same group total, so a supervisor cannot pass a group larger than their grade
                ' allows even when the branch limit permits it.
                blnAuthority = objPassingLevel.GetRecord(intAuthoriserGrade, intAuthoLevel, mvarCurrencyCode)
                decMaxAuthority = CDec(objPassingLevel(CrDr, False))

                ' Example: a total of 10000 against a personal limit of 7500 fails with Msg0266
                ' showing 7500; a total equal to the limit passes.
                If decTrnAmount > decMaxAuthority Then
                    ErrorStr &= String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0266"), decMaxAuthority) + "|"
                    PassTrnForMultipleSlipClg = False
                    Exit Function
                End If

                ' taking the rs property into variable
                For Each drMain In rsMain.Rows
                    ' The loop variable is the class field drMain, so each row in turn refills the
                    ' class fields. After the loop, drMain refers to the last row.
                    FillProperties()

                    ' For loan recovery vouchers, setLoanRecValues runs first, so the shadow
                    ' update below receives this row's principal, interest, charges and penal
                    ' amounts.
                    If mvarVoucherType = VoucherTypesEnum.LoanRecovery Then
                        setLoanRecValues()
                    End If

                    ' The disbursement schedule is marked only after the shadow update succeeds.
                    ' If either step fails, the method stops with Msg0267 naming this row's
                    ' mvarAuto, and the table is not saved.
                    blnAuthority = objTrans.UpdateShadowValuesInLoan(1, mvarAcNo, mvarLoanRecPrinciple, mvarLoanRecInterest, mvarLoanRecCharges, mvarLoanRecPenal)
                    If blnAuthority Then blnPass = MarkUsedAmountInDisbSchd(1) 'Mark Used amount in Disb Schedule
                    If Not (blnAuthority And blnPass) Then
                        PassTrnForMultipleSlipClg = False
                        ErrorStr &= String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0267"), mvarAuto) + "|"
                        Exit Function
                    End If

                    ' FillRs writes the class fields back into the row, and the authorisation
                    ' columns are then set over it, so those values come from this method rather
                    ' than from the fields.
                    FillRs()
                    ' updating the rs with supervisr and authorisation properties

                    drMain("Supervisor") = intSupervisor
                    drMain("AuthorisationNode") = shtNode
                    drMain("AuthorisationTime") = Now

                    drMain("Authorised") = 1

                Next

                ' inserting the rs in the variable if true
                blnAuthority = objTrans.InsertUpdateRecord(rsMain)

                ' All rows are persisted in one InsertUpdateRecord call. On failure, ErrorStr is
                ' replaced rather than appended to.
                If Not blnAuthority Then
                    PassTrnForMultipleSlipClg = False
                    ErrorStr = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0267"), mvarAuto) '"Transaction No. " & mvarAuto & " could not be authorised"
                Else
                    ' Success is reported only after the save, and the loan recovery amounts are
                    ' then cleared.
                    PassTrnForMultipleSlipClg = True
                    ' making the params to Zero

                    mvarLoanRecCharges = 0
                    mvarLoanRecPenal = 0
                    mvarLoanRecPrinciple = 0
                    mvarLoanRecInterest = 0

                    deccharges = 0
                    decIntPaid = 0
                    decPenalCharges = 0
                    decPrincpalPaid = 0

                End If

            End If

            ' This reset is reached only by the paths that do not Exit Function early.
            blnPass = False
            blnReject = False
            blnSamePassingUsr = False

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassTrnForMultipleSlipClg", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Rejects every slip of the group identified by RecordNo, TranDate, BranchID and acNo, after
    ''' the same existence, authorised and rejected checks used for passing. Each row is marked with
    ''' the reject code, supervisor, node and time, and the table is saved in one call.
    ''' </summary>
    Public Function RejectTrnForMultipleSlipClg(ByVal BranchID As Integer, ByVal RecordNo As String, ByVal TranDate As Object, ByVal acNo As Long) As Boolean

        '=======================================================================
        'Define all variables here
        '=======================================================================
        Dim shtCode As Short
        Dim intSupervisor As Integer
        Dim shtNode As Short
        Dim FunctionReturn As Boolean

        Try
            '=======================================================================

            'Initialise varaiables here
            '=======================================================================
            RejectTrnForMultipleSlipClg = False
            blnPass = False
            blnReject = False


            intSupervisor = CorrectionAuthoriser
            shtNode = CorrectionNode


            ' These assignments replace the two above, so the supervisor, node and reject code all
            ' come from the class properties set by the caller.
            intSupervisor = Supervisor
            shtNode = AuthorisationNode
            shtCode = RejectCode

            If objTrans Is Nothing Then
                objTrans = New dClearingTransactions
            End If

            ' The same group query as the passing method is used, so a group can be passed or
            ' rejected only as a whole.
            rsMain = objTrans.GetMultipleSlipClgAutho(RecordNo, TranDate, BranchID, acNo, Nothing)

            If rsMain.Rows.Count = 0 Then
                FunctionReturn = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0259") ' "Clearing transaction has been deleted by another user for passing"
            Else
                drMain = rsMain.Rows(0)
                FillProperties()
                ' As in passing, only the first row's Authorised and Status are tested before
                ' every row is changed.
                If Authorised = 1 Then
                    FunctionReturn = False
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0260") ' "Downloaded Record has already been authorised by another user"
                    Exit Function
                End If
                If Status = 1 Then
                    FunctionReturn = False
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0261") ' "this transaction is rejected"
                    Exit Function
                End If


                ' Rejection sets both Authorised and Status to 1, the same values the checks above
                ' test, so a later pass or reject on this group stops at those checks.
                For Each drMain In rsMain.Rows

                    drMain("RejectCode") = shtCode
                    drMain("Supervisor") = intSupervisor
                    drMain("AuthorisationNode") = shtNode
                    drMain("AuthorisationTime") = Now
                    drMain("Authorised") = 1
                    drMain("Status") = 1
                Next
                ' Unlike the passing method, ErrorStr is assigned here rather than appended to.
                FunctionReturn = objTrans.InsertUpdateRecord(rsMain)
                If FunctionReturn = False Then
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0268") '"Some Problem in updating the Records. Hence Transaction Rejection Failed"
                End If
            End If
            ' The early Exit Function paths return the False set at the start. The empty-result
            ' and save-failure paths return FunctionReturn.
            RejectTrnForMultipleSlipClg = FunctionReturn
            ' objTrans and rsMain are released after every path that reaches here, so the next
            ' call recreates objTrans.
            objTrans = Nothing
            rsMain = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectTrnForMultipleSlipClg", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Posts up to three legs from one source transaction pObjDaily, chosen by bytIntIndtype: the
    ''' party payable leg (type 1, not after reversal), a party effect leg (apex bank or receivable
    ''' party debit), and then either a receivable GL leg (type 1, not after reversal) or a profit
    ''' and loss leg. Each leg is saved by sSaveDailyTrn with the same object.
    ''' </summary>
    Private Sub subGenVoucherFORAB(ByVal pObjDaily As Object, ByVal dblGlPayableacno As Double, ByVal dblReceivableGlacno As Double, ByVal dblIntPlAcno As Double, ByVal decVchAmt As Decimal, ByVal bytIntIndtype As Byte, ByVal intOprId As Integer, ByVal bytBaseType As Byte, Optional ByVal blnintAfterRev As Boolean = False, Optional ByVal strAcCurrency As String = "", Optional ByVal blnCashCrossCurrency As Boolean = False, Optional ByVal blnIsReceivablePartyDebit As Boolean = False)
        Try
            '====================================================================================================================
            Dim strNarration As String

            Dim bnatBankNature As BankNatureEnum = GetBankNature()

            ' Codes 1 to 7 each pick a narration. Any other code leaves strNarration as Nothing,
            ' so later narrations become just their suffix.
            If bytIntIndtype = 1 Then
                strNarration = "Interest Receivable"
            ElseIf bytIntIndtype = 2 Then
                strNarration = "Silent Penal"
            ElseIf bytIntIndtype = 3 Then
                strNarration = "Silent Charges"
            ElseIf bytIntIndtype = 4 Then
                strNarration = "NPA Interest"
            ElseIf bytIntIndtype = 5 Then
                strNarration = "Insurance Charges"
            ElseIf bytIntIndtype = 6 Then
                strNarration = "Current Interest"
            ElseIf bytIntIndtype = 7 Then
                strNarration = "Penal Interest"
            End If

            ' One object serves every leg. Fields not reset before a later save, such as Amount,
            ' BranchCode and ScrollID, carry over unchanged.
            Dim objTransaction As New bDailyTransactions
            With objTransaction

                If strAcCurrency <> "" Then
                    .CurrencyCode = strAcCurrency
                Else
                    .CurrencyCode = strAcCurrency
                End If
                .AcNo = pObjDaily("AcNo")
                .CrDr = pObjDaily("crdr")
                ' Interest-like codes 1, 2, 4, 6 and 7 force the Internal nature over the source
                ' nature. Codes 3 and 5 keep the source nature with a charge type.
                If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then 'Locker Interest
                    .TrnType = TransactionTypeEnum.Int_On_Deposit_Payable
                    .CrDr = TransactionNatureEnum.Internal
                ElseIf bytIntIndtype = 3 Then
                    .TrnType = TransactionTypeEnum.ChargesGenerated
                ElseIf bytIntIndtype = 5 Then
                    .TrnType = TransactionTypeEnum.InsuranceChargesGenerated
                End If
                .Amount = decVchAmt
                .Particulars = strNarration
                '---- VchType
                If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then  'Locker Interest
                    .VoucherType = VoucherTypesEnum.vbSystemIntFree
                ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Then
                    ' For charge codes, the voucher type depends on the charge base. A base other
                    ' than TransactionBase or SlabBase leaves VoucherType unset.
                    If bytBaseType = ChargeBaseTypeEnum.TransactionBase Then
                        .VoucherType = VoucherTypesEnum.vbChargesByTransfer
                    ElseIf bytBaseType = ChargeBaseTypeEnum.SlabBase Then
                        .VoucherType = VoucherTypesEnum.vbSystemCharges
                    End If
                End If
                .CashierAuto = 0
                ' The branch is derived from the source account number through gBranchCode rather
                ' than taken from the class's branch.
                .BranchCode = gBranchCode(pObjDaily("acno"))
                .VoucherTakenFrom = pObjDaily("VoucherTakenFrom")
                .ScrollID = pObjDaily("ScrollID")
                .TDBatchNumber = pObjDaily("TDBatchNumber")
                .OperatorID = intOprId
                .AuthorisationNode = pObjDaily("EntryNode")
                .EntryNode = pObjDaily("EntryNode")
                .Supervisor = intOprId
                .SystemGenerated = 1
            End With


            '=========================================================================================
            'This code for Party/Sehkari Inrest Receivable
            'To generate only Party From Account for receivable interest

            If (bytIntIndtype = 1 And Not blnintAfterRev) Then
                ' The first leg, on the party account, is written only for interest receivable
                ' (code 1) when not posting after a reversal.
                sSaveDailyTrn(objTransaction)
            End If

            ' The party effect leg is written for apex banks or when blnIsReceivablePartyDebit is
            ' set. It overrides the nature, type, narration and voucher type of the reused object.
            If bnatBankNature = BankNatureEnum.ApexBank Or blnIsReceivablePartyDebit = True Then
                With objTransaction
                    .AcNo = pObjDaily("AcNo")
                    .CrDr = TransactionNatureEnum.AccountReceivableCredit


                    If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then 'Locker Interest
                        .TrnType = TransactionTypeEnum.Int_On_Deposit_Effect
                    ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Then
                        .TrnType = TransactionTypeEnum.ChargesEffect
                    End If

                    .Particulars = strNarration & " Party Effect"

                    If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then 'Locker Interest
                        ' Code 1 gets party interest and code 2 penal interest. Codes 4, 6 and 7
                        ' fall to TransferDebit.
                        If bytIntIndtype = 1 Then
                            .VoucherType = VoucherTypesEnum.vbPartyInterest
                        ElseIf bytIntIndtype = 2 Then
                            .VoucherType = VoucherTypesEnum.Penal_Interest
                        ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Then
                            .VoucherType = VoucherTypesEnum.vbChargesEffect
                        Else
                            .VoucherType = VoucherTypesEnum.TransferDebit
                        End If
                    ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Then
                        If bytBaseType = ChargeBaseTypeEnum.TransactionBase Then
                            .VoucherType = VoucherTypesEnum.vbChargesByTransfer
                        ElseIf bytBaseType = ChargeBaseTypeEnum.SlabBase Then
                            .VoucherType = VoucherTypesEnum.vbSystemCharges
                        End If
                        .SystemGenerated = 1
                    End If

                    ' For a receivable party debit, the nature follows the source: External
                    ' becomes AccountReceivableDebit, and AccountReceivableDebit becomes
                    ' AccountReceivableCredit. Other source natures keep AccountReceivableCredit.
                    If blnIsReceivablePartyDebit = True Then
                        If pObjDaily("crdr") = TransactionNatureEnum.External Then
                            .CrDr = TransactionNatureEnum.AccountReceivableDebit
                        ElseIf pObjDaily("crdr") = TransactionNatureEnum.AccountReceivableDebit Then
                            .CrDr = TransactionNatureEnum.AccountReceivableCredit
                        End If
                    End If


                End With
                sSaveDailyTrn(objTransaction)
            End If
            '===========================================================================================

            objTransaction.crdr = pObjDaily("crdr")

            ' After the nature was reset to the source value, code 1 outside reversal posts the
            ' offsetting leg to the receivable GL account and then leaves the method.
            If bytIntIndtype = 1 And Not blnintAfterRev Then
                With objTransaction
                    .AcNo = dblReceivableGlacno

                    If blnCashCrossCurrency = True Then
                        If pObjDaily("crdr") = TransactionNatureEnum.External Or pObjDaily("crdr") = TransactionNatureEnum.AccountReceivableCredit Then
                            ' Because CrDr was just set to the source nature, adding 2 here gives
                            ' the source nature plus 2, and only for External or
                            ' AccountReceivableCredit sources.
                            .CrDr += 2
                        End If
                    ElseIf bnatBankNature = BankNatureEnum.ApexBank Then

                        If pObjDaily("crdr") = TransactionNatureEnum.External Or pObjDaily("crdr") = TransactionNatureEnum.AccountReceivableCredit Then
                            .CrDr = pObjDaily("crdr") + 2

                        Else
                            .CrDr = pObjDaily("crdr")

                        End If

                    Else
                        .CrDr = pObjDaily("crdr")
                    End If

                    ' The transaction type is derived from the final nature: Debit for the Debit
                    ' nature and Credit for every other value.
                    If .CrDr = TransactionNatureEnum.Debit Then
                        .TrnType = TransactionTypeEnum.Debit
                    Else
                        .TrnType = TransactionTypeEnum.Credit
                    End If

                    ' For a receivable party debit, the type is forced to the interest effect type
                    ' after the Debit/Credit choice above. External or receivable-credit natures
                    ' get the source nature plus 2, so the offset is applied only once.
                    If blnIsReceivablePartyDebit = True Then
                        .TrnType = TransactionTypeEnum.Int_On_Deposit_Effect
                        If pObjDaily("crdr") = TransactionNatureEnum.External Or pObjDaily("crdr") = TransactionNatureEnum.AccountReceivableCredit Then
                            .CrDr = pObjDaily("crdr") + 2
                        End If
                    End If


                    ' Voucher type 1 and SystemGenerated 0 replace the values left by earlier
                    ' legs.
                    .Particulars = strNarration & " Revers"
                    .VoucherType = 1
                    .SystemGenerated = 0
                End With
                sSaveDailyTrn(objTransaction)


                ' Exiting here keeps the profit and loss leg from being written for interest
                ' receivable.
                Exit Sub
            Else
                '==========================================================================
                '========Insert Record For Income And Expenditure
                With objTransaction
                    ' Every case except code 1 outside reversal ends with a leg on the interest or
                    ' profit and loss account.
                    .AcNo = dblIntPlAcno

                    If blnCashCrossCurrency = True Or bnatBankNature = BankNatureEnum.ApexBank Then
                        If pObjDaily("crdr") = TransactionNatureEnum.External Or pObjDaily("crdr") = TransactionNatureEnum.AccountReceivableCredit Then
                            ' For cross-currency or apex cases, natures other than External and
                            ' AccountReceivableCredit keep the source nature restored just before.
                            .CrDr += 2
                        End If
                    Else
                        .CrDr = pObjDaily("crdr")
                    End If

                    If .CrDr = TransactionNatureEnum.Debit Then
                        .TrnType = TransactionTypeEnum.Debit
                    Else
                        .TrnType = TransactionTypeEnum.Credit
                    End If

                    ' No space is inserted, so code 2 gives the narration "Silent PenalPL Credit".
                    .Particulars = strNarration & "PL Credit"
                    .VoucherType = 1
                    .SystemGenerated = 0
                End With
                sSaveDailyTrn(objTransaction)
                '==========================================================================
            End If
            Exit Sub

        Catch ex As Exception
            ' Errors are wrapped under the module name "BusinessCommon" rather than g_modName.
            Throw LANVOVEXError(ex, "subGenVoucherFORAB", "BusinessCommon")
        End Try
    End Sub

    ''' <summary>
    ''' Finds the clearing detail by the class's BranchCode, ValueDate and ValueAuto, and saves it
    ''' with the return indicator set, the current ReturnCharges and WorkingDate as the credit date.
    ''' </summary>
    Private Function UpdateTrnClgDetails() As Boolean

        Dim objTrnClgDetails As bTrnClgDetails
        Try
            objTrnClgDetails = New bTrnClgDetails


            ' When no record matches, nothing is written and the function returns its default
            ' False.
            If objTrnClgDetails.GetRecord(BranchCode, ValueDate, ValueAuto) Then
                objTrnClgDetails.ReturnIndicator = 1
                objTrnClgDetails.ReturnCharges = ReturnCharges
                objTrnClgDetails.CreditDate = WorkingDate
                ' The result of the update is returned directly, so a failed save is reported as
                ' False instead of raising an exception.
                UpdateTrnClgDetails = objTrnClgDetails.InsertUpdateRecord(DataUpdateEnum.Update)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateTrnClgDetails", g_modName)
        Finally
            objTrnClgDetails = Nothing
        End Try

    End Function
End Class
