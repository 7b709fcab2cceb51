' Applies a daily voucher's effect to account balances and deposit records, and handles cheque
' follow-up for debit entries. UpdateAccounts sends the work to objTrans and AddNewDeposit. The
' UpdateAccountsInsertMode and UpdateAccountsUpdateMode families instead edit the records already
' loaded in Accounts (GLPL, AccountMaster or DepositMaster) and save each one with
' InsertUpdateRecord in update mode. All of them read shared class state: amount, CrDr nature,
' process type, status, voucher type and the offline indicator, so these must be set before any
' call. Every method wraps its exceptions with LANVOVEXError, so callers see one error shape.
#Region " Option Statements "

Option Strict On
Option Explicit On

#End Region

#Region " Imports Statements "

Imports System
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Configuration

Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

#End Region

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

#Region " Class level Constants "

#End Region

#Region " Class level Declarations "

#End Region

#Region " Public Enumerations "

#Region "Properties"

#End Region

#Region "Class level Declarations"
#End Region

#End Region

#Region " Private Methods & Functions "

#Region " UpdateAccounts.. "

    ''' <summary>
    ''' Chooses between objTrans.UpdateBalance, objTrans.MarkDepositAsClosed,
    ''' objTrans.UpdateAccountMastForInd7Int and AddNewDeposit using UpdateMode, process type,
    ''' status and voucher type. The result starts as True, so a combination that matches no branch
    ''' reports success without writing anything.
    ''' </summary>
    Private Function UpdateAccounts(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            UpdateAccounts = True

            ' Offline entries return True here before either mode is checked, so every later test
            ' of mvarOffLineInd in this method sees an entry that is not offline.
            If mvarOffLineInd = OffLineIndEnum.OffLine Then
                Exit Function
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' Only Normal-status entries that are authorised or posted through journals move
                ' balances at insert time; other statuses fall through with True.
                If (TrnProcessType = TransProcessEnum.Authorisation Or TrnProcessType = TransProcessEnum.TransThroughJournals) _
                And _
                    (mvarStatus = StatusTypeEnum.Normal) Then
                    ' A recovery-loan voucher posts no balance. A deposit is added only when the
                    ' voucher did not come from the loans module and the branch code equals the
                    ' transaction code; otherwise the result stays True.
                    If (mvarVoucherType = VoucherTypesEnum.RecoveryLoans Or mvarVoucherType = VoucherTypesEnum.RecoveryLoans) Then
                        'and voucher is recover loan for direct transfer
                        If Not VoucherTakenFrom = ModuleTypesEnum.LoansAndAdvances And mvarBranchCode = mvarTransactionCode Then _
                        UpdateAccounts = AddNewDeposit(False, False)
                    Else
                        ' Any other voucher type sends the account, nature, amount, process type,
                        ' base type and branch to UpdateBalance, and that result becomes the
                        ' return value.
                        UpdateAccounts = objTrans.UpdateBalance(mvarAcNo, CShort(mvarCrDr), mvarAmount, TrnProcessType, CShort(mvarBaseType), mvarBranchCode)
                    End If
                ElseIf (TrnProcessType = TransProcessEnum.TransInComplete) And (mvarStatus = StatusTypeEnum.Normal) Then
                    ' Incomplete inserts change no balance here. Only a recovery-loan voucher from
                    ' outside the loans module creates its deposit at entry, and unlike the
                    ' authorised path above there is no branch-code check.
                    If (mvarVoucherType = VoucherTypesEnum.RecoveryLoans Or mvarVoucherType = VoucherTypesEnum.RecoveryLoans) Then _
                    If VoucherTakenFrom <> ModuleTypesEnum.LoansAndAdvances Then UpdateAccounts = AddNewDeposit(False, False)
                End If
            End If

            ' The three tests below are separate Ifs, not an ElseIf chain. And binds tighter than
            ' Or, so each reads as (process type matches and not offline) or PostOffLine. When
            ' PostOffLine is set, all three blocks run one after another.
            If UpdateMode = DataUpdateEnum.Update Then
                If TrnProcessType = TransProcessEnum.Authorisation And Not mvarOffLineInd = OffLineIndEnum.OffLine Or PostOffLine Then
                    ' Same UpdateBalance call as the insert path; only the process type passed
                    ' differs.
                    UpdateAccounts = objTrans.UpdateBalance(mvarAcNo, CShort(mvarCrDr), mvarAmount, TrnProcessType, CShort(mvarBaseType), mvarBranchCode)
                End If
                If TrnProcessType = TransProcessEnum.Rejected And Not mvarOffLineInd = OffLineIndEnum.OffLine Or PostOffLine Then
                    ' On rejection, only a recovery-loan voucher whose CrDr value is below 4 marks
                    ' the deposit given by mvarDepositNumber as closed; every other voucher keeps
                    ' the True default.
                    If mvarCrDr < 4 And (mvarVoucherType = VoucherTypesEnum.RecoveryLoans Or mvarVoucherType = VoucherTypesEnum.RecoveryLoans) Then UpdateAccounts = objTrans.MarkDepositAsClosed(mvarAcNo, mvarDepositNumber)
                End If
                If TrnProcessType = TransProcessEnum.Deletion And Not mvarOffLineInd = OffLineIndEnum.OffLine Or PostOffLine Then
                    ' Transaction types of 26 and above, and voucher types 1011 and 1012, return
                    ' True before anything is reversed, so none of the cheque bookkeeping below
                    ' runs for them.
                    If TrnType >= 26 Or VoucherType = 1011 Or VoucherType = 1012 Then Return True
                    ' The UpdateBalance result is the return value. The
                    ' UpdateAccountMastForInd7Int calls that follow discard their results, so they
                    ' cannot turn the result to False.
                    UpdateAccounts = objTrans.UpdateBalance(mvarAcNo, CShort(mvarCrDr), mvarAmount, TrnProcessType, CShort(mvarBaseType), mvarBranchCode)
                    'DD,PO,TR,TB,MT cheque deletions in savings bank F7 account 
                    If (mvarBaseType = BaseTypeEnum.Deposit Or mvarBaseType = BaseTypeEnum.LoansAndAdvances) And CrDr > 3 And (TrnType = 21 Or TrnType = 15) And GetBankNature() <> BankNatureEnum.SB2 And GetBankNature() <> BankNatureEnum.SB2LB And GetBankNature() <> BankNatureEnum.SB2CB And (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper <> "MIDETIA" Then
                        ' Reached only for a deposit or loan base type with CrDr above 3,
                        ' transaction type 21 or 15, a bank nature other than SB2, SB2LB or SB2CB,
                        ' and a BankShortName setting that is not the excluded one. Appending ""
                        ' turns a missing setting into an empty string, so ToUpper does not fail.
                        ' Demand drafts pass code 1.
                        If VoucherType = VoucherTypesEnum.DemandDraft Then objTrans.UpdateAccountMastForInd7Int(mvarAcNo, mvarAmount, 1)
                        ' Pay orders pass code 2. A voucher that is neither gets no call from
                        ' these two lines.
                        If VoucherType = VoucherTypesEnum.PayOrder Then objTrans.UpdateAccountMastForInd7Int(mvarAcNo, mvarAmount, 2)
                        ' The enclosing If already requires every condition tested here, so code 3
                        ' is passed on each deletion that gets this far, after any code 1 or 2
                        ' call. Example: deleting a 1,000 demand draft calls
                        ' UpdateAccountMastForInd7Int twice, first with 1 and then with 3, each
                        ' for 1,000.
                        If (mvarBaseType = BaseTypeEnum.Deposit Or mvarBaseType = BaseTypeEnum.LoansAndAdvances) And CrDr > 3 And (TrnType = 21 Or TrnType = 15) And GetBankNature() <> BankNatureEnum.SB2 And GetBankNature() <> BankNatureEnum.SB2LB And (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper <> "MIDETIA" Then objTrans.UpdateAccountMastForInd7Int(mvarAcNo, mvarAmount, 3) 'stationary cheque
                    End If

                    'DD,PO,TR cheque deletions in int sb2 account banks only.
                    If TrnProcessType = TransProcessEnum.Deletion And GetBankNature() = BankNatureEnum.SB2 And mvarBaseType = BaseTypeEnum.Deposit And CrDr > 3 And (TrnType = 21 Or TrnType = 15) Then
                        ' SB2 banks are excluded from the block above and handled here for deposit
                        ' accounts only. Each voucher type gets at most one call: demand draft 1,
                        ' pay order 2, transfer voucher 3.
                        If VoucherType = VoucherTypesEnum.DemandDraft Then objTrans.UpdateAccountMastForInd7Int(mvarAcNo, mvarAmount, 1)
                        If VoucherType = VoucherTypesEnum.PayOrder Then objTrans.UpdateAccountMastForInd7Int(mvarAcNo, mvarAmount, 2)
                        If VoucherType = VoucherTypesEnum.TransferVoucher Then objTrans.UpdateAccountMastForInd7Int(mvarAcNo, mvarAmount, 3)
                    End If
                End If
            End If

            Exit Function

        Catch ex As Exception
            ' Every failure is rethrown through LANVOVEXError with the method and module name;
            ' False is returned only from failed saves.
            Throw LANVOVEXError(ex, "UpdateAccounts", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Insert-mode counterpart that edits the loaded Accounts records instead of calling objTrans.
    ''' Normal-status entries go to the authorised variant when authorised or posted through
    ''' journals, and to the unauthorised variant when incomplete. Any other combination returns
    ''' True and saves nothing.
    ''' </summary>
    Private Function UpdateAccountsInsertMode() As Boolean
        Try
            UpdateAccountsInsertMode = True

            If (TrnProcessType = TransProcessEnum.Authorisation Or TrnProcessType = TransProcessEnum.TransThroughJournals) _
            And _
                (mvarStatus = StatusTypeEnum.Normal) _
            Then
                UpdateAccountsInsertMode = UpdateAccountsInsertModeAuthorised()
            ElseIf (TrnProcessType = TransProcessEnum.TransInComplete) And _
                    (mvarStatus = StatusTypeEnum.Normal) _
            Then
                UpdateAccountsInsertMode = UpdateAccountsInsertModeUnAuthorised()
            End If

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAccountsInsertMode", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Credit natures (Cash, Local, Credit) add mvarAmount and debit natures (CashB, LocalC, Debit)
    ''' subtract it. Authorisation changes ClearBalance, while a journal-posted entry changes
    ''' PendingClg. Example: an authorised Debit of 500 against a GL ClearBalance of 2,000 leaves
    ''' 1,500, and the record is then saved.
    ''' </summary>
    Private Function UpdateAccountsInsertModeAuthorised() As Boolean
        Try
            UpdateAccountsInsertModeAuthorised = True

            With Accounts
                Select Case CType(.BaseType, BaseTypeEnum)
                    Case BaseTypeEnum.GLPL
                        ' A CrDr value outside both case lists changes no amount, but the GL
                        ' record is still saved.
                        Select Case CrDr
                            Case TransactionNatureEnum.Cash, TransactionNatureEnum.Local, TransactionNatureEnum.Credit
                                If TrnProcessType = TransProcessEnum.Authorisation Then
                                    .GLPL.ClearBalance += mvarAmount
                                Else
                                    .GLPL.PendingClg += mvarAmount
                                End If
                            Case TransactionNatureEnum.CashB, TransactionNatureEnum.LocalC, TransactionNatureEnum.Debit
                                If TrnProcessType = TransProcessEnum.Authorisation Then
                                    .GLPL.ClearBalance -= mvarAmount
                                Else
                                    .GLPL.PendingClg -= mvarAmount
                                End If
                        End Select
                        ' The save result is returned directly, so a failed save reaches the
                        ' caller as False rather than as an exception.
                        UpdateAccountsInsertModeAuthorised = .GLPL.InsertUpdateRecord(DataUpdateEnum.Update)

                    ' The four account-type bases share AccountMaster and follow the same rule:
                    ' credits add, debits subtract, and the process type picks ClearBalance or
                    ' PendingClg.
                    Case BaseTypeEnum.SecuredAdvances, BaseTypeEnum.StaffLoans, BaseTypeEnum.Deposit, BaseTypeEnum.LoansAndAdvances 'status can be 4 (overdraft),2 (secured advance) or 3 (staffloans sec.)

                        Select Case CrDr
                            Case TransactionNatureEnum.Cash, TransactionNatureEnum.Local, TransactionNatureEnum.Credit
                                If TrnProcessType = TransProcessEnum.Authorisation Then
                                    .AccountMaster.ClearBalance += mvarAmount
                                Else
                                    .AccountMaster.PendingClg += mvarAmount
                                End If
                            Case TransactionNatureEnum.CashB, TransactionNatureEnum.LocalC, TransactionNatureEnum.Debit
                                If TrnProcessType = TransProcessEnum.Authorisation Then
                                    .AccountMaster.ClearBalance -= mvarAmount
                                Else
                                    .AccountMaster.PendingClg -= mvarAmount
                                End If
                        End Select
                        UpdateAccountsInsertModeAuthorised = .AccountMaster.InsertUpdateRecord(DataUpdateEnum.Update)

                    ' No balance moves for a cash base type. A recovery-loan voucher from outside
                    ' the loans module creates its deposit, and a False from AddNewDeposit ends
                    ' the method with False.
                    Case BaseTypeEnum.Cash 'Not updating any balances for the cash on hand.
                        Select Case VoucherType
                            Case VoucherTypesEnum.RecoveryLoans, VoucherTypesEnum.RecoveryLoans
                                If VoucherTakenFrom <> ModuleTypesEnum.LoansAndAdvances Then UpdateAccountsInsertModeAuthorised = AddNewDeposit(False, False) : If UpdateAccountsInsertModeAuthorised = False Then Exit Function
                        End Select

                    ' Any other base type returns True without saving a record.
                    Case Else
                        UpdateAccountsInsertModeAuthorised = True
                End Select
            End With

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAccountsInsertModeAuthorised", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Unauthorised inserts leave ClearBalance and PendingClg alone and only grow the shadow
    ''' totals. Example: a credit of 200 raises ShadowCr from 0 to 200, while a debit of 200 raises
    ''' ShadowDr by 200. GL accounts have no case here and return True without a save.
    ''' </summary>
    Private Function UpdateAccountsInsertModeUnAuthorised() As Boolean
        Try
            UpdateAccountsInsertModeUnAuthorised = True

            With Accounts
                Select Case CType(.BaseType, BaseTypeEnum)
                    Case BaseTypeEnum.SecuredAdvances, BaseTypeEnum.StaffLoans, BaseTypeEnum.Deposit, BaseTypeEnum.LoansAndAdvances
                        Select Case CrDr
                            Case TransactionNatureEnum.Cash, TransactionNatureEnum.Local, TransactionNatureEnum.Credit
                                .AccountMaster.ShadowCr += mvarAmount
                            Case TransactionNatureEnum.CashB, TransactionNatureEnum.LocalC, TransactionNatureEnum.Debit
                                .AccountMaster.ShadowDr += mvarAmount 'should be increased for unauth voucher generation.
                        End Select
                        UpdateAccountsInsertModeUnAuthorised = .AccountMaster.InsertUpdateRecord(DataUpdateEnum.Update)

                    ' The cash and recovery-loan rule is the same as in the authorised variant: a
                    ' deposit is created unless the voucher came from the loans module.
                    Case BaseTypeEnum.Cash
                        Select Case VoucherType
                            Case VoucherTypesEnum.RecoveryLoans, VoucherTypesEnum.RecoveryLoans
                                If VoucherTakenFrom <> ModuleTypesEnum.LoansAndAdvances Then UpdateAccountsInsertModeUnAuthorised = AddNewDeposit(False, False) : If UpdateAccountsInsertModeUnAuthorised = False Then Exit Function
                        End Select

                    Case Else
                        UpdateAccountsInsertModeUnAuthorised = True
                End Select
            End With

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAccountsInsertModeUnAuthorised", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Update-mode dispatcher. Because And binds before Or, PostOffLine alone selects the
    ''' authorisation path, ahead of rejection and deletion. Rejection runs only for online entries
    ''' and deletion always runs. Every other process type, such as TransUpdation, adjusts shadow
    ''' totals or deposit records in the Else block.
    ''' </summary>
    Private Function UpdateAccountsUpdateMode() As Boolean
        Try
            If TrnProcessType = TransProcessEnum.Authorisation And Not mvarOffLineInd = OffLineIndEnum.OffLine Or PostOffLine _
                Then
                UpdateAccountsUpdateMode = UpdateAccountsUpdateModeAutho()
            ElseIf TrnProcessType = TransProcessEnum.Rejected _
                Then
                If Not mvarOffLineInd = OffLineIndEnum.OffLine Then UpdateAccountsUpdateMode = UpdateAccountsUpdateModeReject()
            ElseIf TrnProcessType = TransProcessEnum.Deletion _
                Then
                UpdateAccountsUpdateMode = UpdateAccountsUpdateModeDelete()
            Else
                UpdateAccountsUpdateMode = True
                With Accounts
                    Select Case CType(.BaseType, BaseTypeEnum)
                        Case BaseTypeEnum.SecuredAdvances, BaseTypeEnum.StaffLoans, BaseTypeEnum.Deposit, BaseTypeEnum.LoansAndAdvances
                            ' Only Normal-status, online TransUpdation entries adjust the shadows;
                            ' anything else leaves the result True without saving.
                            If mvarStatus = StatusTypeEnum.Normal And TrnProcessType = TransProcessEnum.TransUpdation _
                                And mvarOffLineInd <> OffLineIndEnum.OffLine Then

                                Select Case CrDr
                                    Case TransactionNatureEnum.Cash, TransactionNatureEnum.Local, TransactionNatureEnum.Credit
                                        ' The shadow moves by the difference between the new and
                                        ' old amounts. Example: editing a credit from 300 to 500
                                        ' with ShadowCr at 1,000 gives 1,000 + 500 - 300 = 1,200;
                                        ' lowering it to 100 gives 800.
                                        .AccountMaster.ShadowCr = .AccountMaster.ShadowCr + mvarAmount - OldTrnAmount
                                    Case TransactionNatureEnum.CashB, TransactionNatureEnum.LocalC, TransactionNatureEnum.Debit
                                        .AccountMaster.ShadowDr = .AccountMaster.ShadowDr + mvarAmount - OldTrnAmount
                                End Select
                                UpdateAccountsUpdateMode = .AccountMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                            End If

                        Case BaseTypeEnum.Cash

                            ' Cash-based entries touch deposit records only when they are online
                            ' and offline entries are not being posted.
                            If mvarOffLineInd <> OffLineIndEnum.OffLine And Not PostOffLine Then
                                Select Case CrDr
                                    Case TransactionNatureEnum.Cash, TransactionNatureEnum.Local, TransactionNatureEnum.Credit
                                        Select Case VoucherType
                                            Case VoucherTypesEnum.RecoveryLoans, VoucherTypesEnum.RecoveryLoans
                                                ' The recovery-loan deposit already loaded in
                                                ' Accounts.DepositMaster is saved unchanged. A
                                                ' failed save raises the Trn0245 business message.
                                                UpdateAccountsUpdateMode = Accounts.DepositMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                                                If UpdateAccountsUpdateMode = False Then
                                                    ' Err.Raise inside the Try is caught by the handler
                                                    ' below, so callers always receive the wrapped
                                                    ' LANVOVEXError exception.
                                                    Err.Raise(vbObjectError, _
                                                                g_modName, GetBusinessMessage(BusinessResource.TransResource, "Trn0245"))
                                                    Exit Function
                                                End If
                                            Case VoucherTypesEnum.GovtFAExpenses
                                                'do nothing
                                        End Select

                                    Case TransactionNatureEnum.CashB, TransactionNatureEnum.LocalC, TransactionNatureEnum.Debit
                                        Select Case VoucherType
                                            Case VoucherTypesEnum.SBFAEmi 'emi 5+2 
                                                ' The deposit status is set to 9 and saved only when
                                                ' the process type is Authorisation; otherwise
                                                ' nothing is written.
                                                If TrnProcessType = TransProcessEnum.Authorisation Then
                                                    Accounts.DepositMaster.Status = 9
                                                    UpdateAccountsUpdateMode = Accounts.DepositMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                                                End If

                                        End Select
                                End Select
                            End If
                    End Select
                End With
            End If

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAccountsUpdateMode", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Reverses an authorised posting: credit natures subtract and debit natures add, the mirror of
    ''' UpdateAccountsUpdateModeAutho. Example: deleting a credit of 400 from a ClearBalance of
    ''' 1,400 leaves 1,000. PendingClg is never touched here, and other base types, including Cash,
    ''' return True without saving.
    ''' </summary>
    Private Function UpdateAccountsUpdateModeDelete() As Boolean
        Try

            UpdateAccountsUpdateModeDelete = True

            With Accounts
                Select Case CType(.BaseType, BaseTypeEnum)
                    Case BaseTypeEnum.GLPL
                        Select Case CrDr
                            Case TransactionNatureEnum.Cash, TransactionNatureEnum.Local, TransactionNatureEnum.Credit
                                .GLPL.ClearBalance -= Amount
                            Case TransactionNatureEnum.CashB, TransactionNatureEnum.LocalC, TransactionNatureEnum.Debit
                                .GLPL.ClearBalance += Amount
                        End Select
                        UpdateAccountsUpdateModeDelete = .GLPL.InsertUpdateRecord(DataUpdateEnum.Update)

                    Case BaseTypeEnum.SecuredAdvances, BaseTypeEnum.StaffLoans, BaseTypeEnum.Deposit, BaseTypeEnum.LoansAndAdvances
                        Select Case CrDr
                            Case TransactionNatureEnum.Cash, TransactionNatureEnum.Local, TransactionNatureEnum.Credit
                                .AccountMaster.ClearBalance -= mvarAmount
                            Case TransactionNatureEnum.CashB, TransactionNatureEnum.LocalC, TransactionNatureEnum.Debit
                                .AccountMaster.ClearBalance += mvarAmount
                        End Select
                        UpdateAccountsUpdateModeDelete = .AccountMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                End Select

            End With
            '<<Updation For Shadow debit and credit should be done in the calling method.>> 

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAccountsUpdateModeDelete", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Credits add to ClearBalance and debits subtract from it, for both GL and account-type bases.
    ''' Other base types return True without saving.
    ''' </summary>
    Private Function UpdateAccountsUpdateModeAutho() As Boolean
        Try

            UpdateAccountsUpdateModeAutho = True
            With Accounts
                Select Case CType(.BaseType, BaseTypeEnum)

                    Case BaseTypeEnum.GLPL
                        Select Case CrDr
                            Case TransactionNatureEnum.Cash, TransactionNatureEnum.Local, TransactionNatureEnum.Credit
                                .GLPL.ClearBalance += mvarAmount
                            Case TransactionNatureEnum.CashB, TransactionNatureEnum.LocalC, TransactionNatureEnum.Debit
                                .GLPL.ClearBalance -= mvarAmount
                        End Select
                        UpdateAccountsUpdateModeAutho = .GLPL.InsertUpdateRecord(DataUpdateEnum.Update)

                    Case BaseTypeEnum.SecuredAdvances, BaseTypeEnum.StaffLoans, BaseTypeEnum.Deposit, BaseTypeEnum.LoansAndAdvances
                        Select Case CrDr
                            Case TransactionNatureEnum.Cash, TransactionNatureEnum.Credit
                                .AccountMaster.ClearBalance += mvarAmount
                            ' When PostOffLine is set, a Local credit whose clearing credit date
                            ' is a database null goes to PendingClg, while one with a date goes to
                            ' ClearBalance. IsDBNull is False for Nothing, so only a true DBNull
                            ' takes the pending path.
                            Case TransactionNatureEnum.Local
                                If PostOffLine Then
                                    If IsDBNull(ClearingDetails.CreditDate) Then
                                        .AccountMaster.PendingClg += mvarAmount
                                    Else
                                        .AccountMaster.ClearBalance += mvarAmount
                                    End If
                                Else
                                    .AccountMaster.ClearBalance += mvarAmount
                                End If
                            Case TransactionNatureEnum.CashB, TransactionNatureEnum.LocalC, TransactionNatureEnum.Debit
                                .AccountMaster.ClearBalance -= mvarAmount
                        End Select
                        UpdateAccountsUpdateModeAutho = .AccountMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                End Select


            End With

            '<<Updation For Shadow debit and credit should be done in the calling method.>> 

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAccountsUpdateModeAutho", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Rejection changes no balance. For a cash-based recovery-loan credit, the deposit is marked
    ''' Rejected and saved, and a failed save raises an error that the Catch below wraps.
    ''' </summary>
    Private Function UpdateAccountsUpdateModeReject() As Boolean
        Try
            UpdateAccountsUpdateModeReject = True
            With Accounts
                Select Case CType(.BaseType, BaseTypeEnum)

                    ' This empty case keeps loan and deposit accounts out of the cash handling, so
                    ' a rejection leaves their records unsaved.
                    Case BaseTypeEnum.SecuredAdvances, BaseTypeEnum.StaffLoans, BaseTypeEnum.Deposit, BaseTypeEnum.LoansAndAdvances
                    Case BaseTypeEnum.Cash 'if voucher not authorized, updating deposit master.
                        Select Case CrDr
                            Case TransactionNatureEnum.Cash, TransactionNatureEnum.Local, TransactionNatureEnum.Credit
                                Select Case VoucherType
                                    Case VoucherTypesEnum.RecoveryLoans, VoucherTypesEnum.RecoveryLoans
                                        .DepositMaster.Status = CShort(DepositMastStatusEnum.Rejected)
                                        UpdateAccountsUpdateModeReject = .DepositMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                                        If UpdateAccountsUpdateModeReject = False Then
                                            Err.Raise(vbObjectError, _
                                                        g_modName, "Deposit Master details not saved")
                                            Exit Function
                                        End If
                                End Select
                        End Select
                End Select
            End With

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAccountsUpdateModeReject", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to dDailytransactions and returns its answer. The account number is converted with
    ''' CLng, which rounds a fractional Double to the nearest whole number, with ties going to even.
    ''' The cheque number, mvarAuto and mvarBranchCode are passed unchanged.
    ''' </summary>
    Public Function IsChequeInTransaction(ByVal AcNo As Double, ByVal ChequeNo As Integer) As Boolean
        Dim objTrnCom As New dDailytransactions
        Try
            objTrnCom = New dDailytransactions
            IsChequeInTransaction = objTrnCom.IsChequeInTransaction(CLng(AcNo), ChequeNo, mvarAuto, mvarBranchCode)
            objTrnCom = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsChequeInTransaction", g_modName)
        End Try

    End Function

#End Region

#End Region

#Region " Public Methods & Functions "

    ''' <summary>
    ''' Follow-up work for debit entries: on authorisation it calls CheckAndGenerateTODEntry, and it
    ''' keeps cheque details in step for authorised, offline-posted and pre-authorised entries.
    ''' </summary>
    Public Sub UpdateDebitTransfer(ByRef UpdateMode As DataUpdateEnum)
        Try

            ' Only TransactionNatureEnum.Debit qualifies; CashB and LocalC entries skip this
            ' method entirely.
            If CrDr = TransactionNatureEnum.Debit Then

                If TrnProcessType = TransProcessEnum.Authorisation And mvarAuthorised = 1 _
                    And (UpdateMode = DataUpdateEnum.Insert Or UpdateMode = DataUpdateEnum.Update) Then
                    ' The acting user passed is mvarSupervisor when it is nonzero, otherwise
                    ' mvarOperator; the date is converted from mvarTrnDate with CDate.
                    CheckAndGenerateTODEntry(True, mvarAuto, mvarBranchCode, _
                        CDate(mvarTrnDate), mvarAcNo, TransactionNatureEnum.Debit, mvarAmount, CInt(IIf(mvarSupervisor = 0, mvarOperator, mvarSupervisor)), _
                        mvarEntryNode, sMsg)
                End If

                'call updatechequedetails in update mode
                If TrnProcessType = TransProcessEnum.Authorisation Or PostOffLine Then UpdateChequeDetails(UpdateMode)

                'Call updatechequedetails in insert mode only for those occurences like loan disbursement or GL operation when their auth details are entered while entering transaction(unathorisation). In case of this unauth amt is flaged of amt flags.
                If TrnProcessType = TransProcessEnum.TransInComplete And Not PostOffLine _
                    AndAlso (Authorised = AuthorisedEnum.Authorised And Status = StatusTypeEnum.Normal) Then
                    UpdateChequeDetails(UpdateMode)
                End If

                'If OB bank DD details are entered while authorising, it changes to insertmode coz ob cheque detail record is not present in chequedetail table. so it is necessary to call updatechequeentry func in insert mode.
                If Not IsDBNull(IsChqOfConstituentBank) AndAlso CInt(IsChqOfConstituentBank) = 1 Then
                    ' AndAlso keeps CInt from running on a DBNull value. Only a value of 1 in
                    ' Insert mode calls UpdateTrnSplForConstBankDDChq.
                    If UpdateMode = DataUpdateEnum.Insert Then UpdateTrnSplForConstBankDDChq() 'finds whether the OB DD details filled in in insertmode and that is auth from daily voucher. If cheques found, it again calls uupdatechequedetail function.
                End If
            End If 'DEBIT

            Exit Sub

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDebitTransfer", g_modName)
        End Try
    End Sub

#End Region

End Class
