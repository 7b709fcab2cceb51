' Posts one customer transaction as a series of daily-transaction voucher legs on one database
' transaction. The legs are chosen from the bank's offline mode, from whether the account or the
' ATM account sits at another branch, and from the voucher source. A single dTransactions object
' carries every leg: each block overwrites its dly fields, then calls Proc_InsertDailyTrans_SP or
' Proc_InsertOfflineTrans_SP, and treats a False result or a dlyAuto still 0 as failure. The
' request's own values are therefore copied into locals first, and labels reached by GoTo skip
' whole groups of legs. Source-specific records are written before the commit, and an alert may be
' queued after it.
Option Strict Off
Option Explicit On

Imports System.Configuration
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dDailytransactions
    Inherits DataCommon

#Region "Data Access Layer Methods Sharing Banking Regulations"
    ''' <summary>
    ''' Returns True when all chosen legs were written and committed, and False with a reason added
    ''' to pobjDB.ErrorStr when a check or leg fails; unexpected errors are thrown wrapped by
    ''' LANVOVEXError. pobjDB is ByRef and is rewritten leg by leg; on the main path its dlyAuto,
    ''' dlyScrollID and dlyTDBatchNo end holding the reference leg's keys. pCardTrnAuto selects the
    ''' CardTrnDetailFile row stamped for CardTrn vouchers, and objdTrnFinInc is checked for a
    ''' duplicate UTN and saved for TTS vouchers.
    ''' </summary>
    Public Function Proc_InsertTrans_SP_ARS(ByRef pobjDB As dTransactions, Optional ByVal pCardTrnAuto As Long = 0, Optional ByVal objdTrnFinInc As dTrnFinInc = Nothing) As Boolean
        Dim tnMain As Common.DbTransaction
        ' blnTrnBegan is True only between BeginTransaction and Commit, so the outer Catch rolls
        ' back only an open transaction. blnIsTransInterBranch selects the multi-leg inter-branch
        ' posting, while blnAcnoTransBranchSame and blnIsTransInterNRE decide which HO account or
        ' branch node steps 1 and 3 post to.
        Dim blnTrnBegan As Boolean, blnAcnoTransBranchSame As Boolean, blnIsTransInterBranch As Boolean, blnIsTransInterNRE As Boolean
        Dim cnMain As Common.DbConnection
        ' HO branch nodes and HO accounts for the transacting branch and the account's branch,
        ' passed to GetBranchHOAccountsForInterBranch. A branch node still 0 after that lookup
        ' stops the posting, and comparing the two HO accounts decides whether steps 4 and 5 run.
        Dim curAcnoHoBranchNode, curAcnoHOAcno, curTrnAcnoHOAcno, curTrnHOBranchNode As Double
        Dim intAcnoBranchCode, intAcnoHOBranchCode As Integer
        ' Keys of the reference leg, held here because each later leg resets pobjDB.dlyAuto and
        ' may change the scroll id. They are written back to pobjDB at SkipATMEntries and used by
        ' the ACSS and alert steps.
        Dim ArraIntCurrentAuto, ArraIntCurrentScrollId, ArraIntCurrentTDBatchNumber As Long
        Dim curCurrencyAmt, curCurrencyRate, curTrnAmount As Decimal
        Dim curAcno As Double
        Dim intBankNature, TrnTypeUI, intDepositNumber, intTrnTypeID As Integer
        Dim voucherTakenFrom As ModuleTypesEnum
        Dim voucherType As VoucherTypesEnum
        Dim intInterBranchAllowed As Integer
        Dim LngChequeNumber As Long
        Dim objBranchHOAccounts, objHOAccounts As dBranchHOAccounts
        Dim dtHoAcnoHoBranch, dtBranchParam As DataTable

        Try
            Dim strCurrencyCode, strParticulars, strSQL As String
            Dim ChequeDate, ValueDate, TrnDateObj As Object
            Dim objRNum As dRunningNumbers
            Dim curATMAcno As Double
            Dim intATMBranchCode As Integer
            Dim objRNumber As dRunningNumbers
            Dim objDayBegin, objDayBeginHO, objDayBeginATM As dDayBegin

            ' For TTS vouchers that come with a financial-info object, a UTN already on file ends
            ' the call before anything is read or written: IsUTNDuplicate is set on this instance
            ' alongside the error text and False is returned. Without objdTrnFinInc the check is
            ' skipped.
            If pobjDB.dlyVoucherTakenFrom = VoucherTakenFromEnum.TTS Then
                If Not IsNothing(objdTrnFinInc) Then
                    If objdTrnFinInc.IsUTNDuplicate() Then
                        Me.IsUTNDuplicate = True
                        pobjDB.ErrorStr = "Trnasaction with UTN exist"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    End If
                End If
            End If

            ' The working date, bank nature and offline mode come from the first row of
            ' bankparameters. With no row, Rows(0) throws and the outer Catch wraps the error. The
            ' working date, not the clock, becomes the date of every leg.
            strSQL = "select BankNature,workingdate,offlinemode from bankparameters"
            dtBranchParam = OpenDataTable(strSQL, "", True)

            TrnDateObj = dtBranchParam.Rows(0).Item("WorkingDate")
            ' Val on the field's text turns a DBNull, whose text is empty, into 0, so a missing
            ' bank nature or offline mode reads as 0 instead of failing.
            intBankNature = Val(dtBranchParam.Rows(0).Item("BankNature").ToString())

            ' Offline modes take effect here only on Oracle; on other databases every offline mode
            ' falls through to the normal posting below.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Offline mode 2 refuses postings unless the request has IsOfflineToOnline
                ' non-zero. A flagged request continues to the normal path, where the party leg
                ' and the first HO leg go through Proc_InsertOfflineTrans_SP and
                ' MarkUpdateOfflineTrn. Offline mode 1 takes the short path below: party voucher,
                ' optional ATM and charge legs, commit, then straight to the alert step.
                If Val(dtBranchParam.Rows(0).Item("offlinemode").ToString) = 2 And pobjDB.IsOfflineToOnline = 0 Then
                    pobjDB.ErrorStr = "Branch is in Maintainance mode"
                    Proc_InsertTrans_SP_ARS = False
                    Exit Function
                ElseIf Val(dtBranchParam.Rows(0).Item("offlinemode").ToString) = 1 Then

                    'if batch id is zero generate it 
                    If pobjDB.dlyTDBatchNo = 0 Then
                        objRNum = New dRunningNumbers

                        ' A zero batch number means the caller supplied none, so the next
                        ' TDBatchNumber running number is drawn and every leg of this posting
                        ' shares it.
                        ArraIntCurrentTDBatchNumber = objRNum.NextNumber(RunningNumbersEnum.TDBatchNumber)
                        pobjDB.dlyTDBatchNo = ArraIntCurrentTDBatchNumber

                        objRNum = Nothing
                    End If

                    ' TrnDate and dlyTrnDate are forced to the working date. Cheque and value
                    ' dates take it only when they do not already hold a date, so dates supplied
                    ' by the caller are kept.
                    pobjDB.TrnDate = CDate(TrnDateObj)
                    pobjDB.dlyTrnDate = CDate(TrnDateObj)
                    If Not IsDate(pobjDB.dlyChequeDate) Then
                        pobjDB.dlyChequeDate = CDate(TrnDateObj)
                    End If
                    If Not IsDate(pobjDB.dlyValueDate) Then
                        pobjDB.dlyValueDate = CDate(TrnDateObj)
                    End If

                    'get a new direct connection with a transaction running
                    cnMain = cnOpenSP()

                    ' cnOpenSP returns a connection of its own; if it is not open, nothing has
                    ' been written yet and the call just returns False. The Finally block still
                    ' closes and drops cnMain.
                    If cnMain.State <> ConnectionState.Open Then
                        pobjDB.ErrorStr = "Error while opening connection"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    End If
                    ' All legs of this short path share tnMain and are committed together, so a
                    ' failure in any leg rolls back the legs already written.
                    tnMain = cnMain.BeginTransaction()
                    blnTrnBegan = True

                    ' Prepares the party leg against the request's own account and branch, with
                    ' the transaction code set to the branch code. dlyAuto is cleared so that the
                    ' check after the insert can tell whether the insert assigned a transaction
                    ' number.
                    With pobjDB
                        .dlyAcno = pobjDB.Acno
                        .dlyBranchCode = CShort(pobjDB.BranchCode)
                        .dlyTrnDate = CDate(TrnDateObj)
                        .CashierAuto = 0
                        .dlyAuto = 0
                        .dlyTransactionCode = .dlyBranchCode
                        .dlyFundsTrf = 0
                    End With

                    ' A False result or a dlyAuto still 0 both count as failure. The transaction
                    ' is rolled back, any error from the rollback itself is ignored, and the
                    ' step's text is appended to whatever ErrorStr the insert left. The same
                    ' pattern guards every leg below.
                    If Proc_InsertOfflineTrans_SP(pobjDB, cnMain, tnMain) = False Then
                        Try
                            tnMain.Rollback()
                        Catch errGen As Exception
                        End Try
                        pobjDB.ErrorStr += " Error While Generating Party A/c Voucher"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    ElseIf pobjDB.dlyAuto = 0 Then
                        Try
                            tnMain.Rollback()
                        Catch errGen As Exception
                        End Try
                        pobjDB.ErrorStr += " Error While Generating Party A/c Voucher"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    End If
                    'store into local variables as the same variables can be modified next
                    curAcno = pobjDB.Acno
                    ' The side, voucher type and source, amounts, currency, particulars, and
                    ' cheque and deposit details are copied here because the ATM and charge legs
                    ' below overwrite the same fields on pobjDB.
                    TrnTypeUI = pobjDB.dlyCrDr
                    voucherType = pobjDB.dlyVoucherType
                    voucherTakenFrom = pobjDB.dlyVoucherTakenFrom
                    intTrnTypeID = pobjDB.dlyTrnType
                    curTrnAmount = pobjDB.dlyTrnAmount
                    curCurrencyAmt = pobjDB.dlyCurrencyAmt
                    curCurrencyRate = pobjDB.dlyCurrencyRate
                    strCurrencyCode = pobjDB.dlyCurrencyCode
                    strParticulars = pobjDB.dlyParticulars
                    ChequeDate = pobjDB.dlyChequeDate
                    LngChequeNumber = pobjDB.dlyChequeNo
                    intDepositNumber = pobjDB.dlyDepositNumber
                    ValueDate = pobjDB.dlyValueDate

                    'get trn auto, scroll id & batch no in local variables to insert atm fee trn afterwards
                    ArraIntCurrentAuto = pobjDB.dlyAuto
                    ' These are the party voucher's transaction number, scroll id and batch. The
                    ' ATM leg and the charge legs reuse the scroll id and batch.
                    ArraIntCurrentScrollId = pobjDB.dlyScrollID
                    ArraIntCurrentTDBatchNumber = pobjDB.dlyTDBatchNo

                    ' For ATM vouchers with an ATM account set, a second leg is posted to that
                    ' account at the transacting branch, with the party leg's side code swapped as
                    ' below and the same amount.
                    If pobjDB.dlyVoucherTakenFrom = VoucherTakenFromEnum.ATM And pobjDB.ATMAccountNumber <> 0.0 Then
                        With pobjDB
                            .dlyAcno = pobjDB.ATMAccountNumber
                            .dlyBranchCode = CShort(pobjDB.BranchCode)
                            .dlyTrnDate = CDate(TrnDateObj)
                            .CashierAuto = 0
                            .dlyAuto = 0
                            .dlyTransactionCode = .dlyBranchCode
                            .dlyFundsTrf = 0
                            TrnTypeUI = pobjDB.dlyCrDr

                            ' Side codes swap in pairs: 1 becomes 4, 4 becomes 1, 3 becomes 6 and
                            ' 6 becomes 3. For example, a party leg posted with 3 gives the ATM
                            ' leg 6. Any other code is left unchanged.
                            If .dlyCrDr = 1 Then
                                .dlyCrDr = 4
                            ElseIf .dlyCrDr = 3 Then
                                .dlyCrDr = 6
                            ElseIf .dlyCrDr = 4 Then
                                .dlyCrDr = 1
                            ElseIf .dlyCrDr = 6 Then
                                .dlyCrDr = 3
                            End If
                            .dlyTrnAmount = .dlyTrnAmount

                            ' For side codes 3 and 6 the ATM leg keeps the party voucher's scroll
                            ' id; for any other code it is posted with transaction type 1 and
                            ' scroll id 0.
                            If TrnTypeUI = 3 Or TrnTypeUI = 6 Then
                                .dlyScrollID = ArraIntCurrentScrollId
                            Else
                                .dlyTrnType = 1
                                .dlyScrollID = 0
                            End If
                            .dlyTDBatchNo = ArraIntCurrentTDBatchNumber
                            .dlyFundsTrf = 0
                            .dlyChequeDate = .dlyTrnDate
                            ' The particulars name the customer account: particulars 'ATM WDL' on
                            ' account 1001 make the ATM leg read 'ATM WDL-1001'.
                            .dlyParticulars = .dlyParticulars & "-" & curAcno
                        End With
                        If Proc_InsertOfflineTrans_SP(pobjDB, cnMain, tnMain) = False Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Generating Party A/c Voucher"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        ElseIf pobjDB.dlyAuto = 0 Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Generating Party A/c Voucher"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If

                    End If

                    ' When an ATM voucher carries a non-zero charge amount and a charge account,
                    ' two more legs are written on the same transaction. First the customer
                    ' account gets side 6 for ATM_PL_Amount, then the charge account gets side 3
                    ' for the same amount.
                    If pobjDB.dlyVoucherTakenFrom = VoucherTakenFromEnum.ATM And pobjDB.ATM_PL_Amount <> 0 And pobjDB.ATM_PL_Account_Number <> 0.0 Then
                        With pobjDB
                            .dlyAcno = curAcno
                            ' The charge is booked at the branch that gBranchCode gives for the
                            ' customer account, which may differ from the transacting branch used
                            ' by the earlier legs.
                            .dlyBranchCode = CShort(gBranchCode(curAcno))
                            .dlyTrnDate = CDate(TrnDateObj)
                            .CashierAuto = 0
                            .dlyAuto = 0
                            .dlyTransactionCode = .dlyBranchCode
                            .dlyFundsTrf = 0
                            .dlyCrDr = 6
                            .dlyTrnAmount = .ATM_PL_Amount
                            .dlyScrollID = ArraIntCurrentScrollId
                            .dlyTDBatchNo = ArraIntCurrentTDBatchNumber
                            .dlyFundsTrf = 0
                            .dlyChequeDate = .dlyTrnDate
                            .dlyParticulars = .ATM_PL_Particulars
                        End With
                        If Proc_InsertOfflineTrans_SP(pobjDB, cnMain, tnMain) = False Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Generating Charges in Customer Account"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        ElseIf pobjDB.dlyAuto = 0 Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Generating Charges in Customer Account"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If
                        With pobjDB
                            ' The charge-account leg keeps dlyBranchCode from the customer charge
                            ' leg just written, since only the account changes. Its particulars
                            ' add the customer account, so 'Fee' on account 1001 becomes 'Fee
                            ' Customer A/c: 1001'.
                            .dlyAcno = .ATM_PL_Account_Number
                            .dlyTrnDate = CDate(TrnDateObj)
                            .CashierAuto = 0
                            .dlyAuto = 0
                            .dlyTransactionCode = .dlyBranchCode
                            .dlyFundsTrf = 0
                            .dlyCrDr = 3
                            .dlyTrnAmount = .ATM_PL_Amount
                            .dlyScrollID = ArraIntCurrentScrollId
                            .dlyTDBatchNo = ArraIntCurrentTDBatchNumber
                            .dlyFundsTrf = 0
                            .dlyChequeDate = .dlyTrnDate
                            .dlyParticulars = .ATM_PL_Particulars & " Customer A/c: " & curAcno.ToString
                        End With
                        If Proc_InsertOfflineTrans_SP(pobjDB, cnMain, tnMain) = False Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Generating Charges in Customer Account"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        ElseIf pobjDB.dlyAuto = 0 Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Generating Charges in Customer Account"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If

                    End If

                    ' Commits the short path and jumps past the TTS, card, MOF and ACSS updates to
                    ' the alert step. blnTrnBegan is cleared so that an error after this point
                    ' does not trigger a rollback.
                    tnMain.Commit()
                    blnTrnBegan = False
                    Proc_InsertTrans_SP_ARS = True
                    GoTo SkipHoBranchTransactions
                End If
            End If

            ' Card and ATM vouchers whose pobjDB.CrDr is 1 or 4 need an ATM account to post
            ' against. Without one, the call fails before any connection is opened.
            If (pobjDB.dlyVoucherTakenFrom = VoucherTakenFromEnum.ATM Or pobjDB.dlyVoucherTakenFrom = VoucherTakenFromEnum.CardTrn) And pobjDB.ATMAccountNumber = 0.0 And (pobjDB.CrDr = 1 Or pobjDB.CrDr = 4) Then
                pobjDB.ErrorStr = "ATM Account not set"
                Proc_InsertTrans_SP_ARS = False
                Exit Function
            End If

            ' Inter-branch posting starts when the branch gBranchCode gives for the account
            ' differs from the transacting branch. Branch code 9999 is handled separately: such an
            ' account counts as inter-branch only when its glpl row names a different operating
            ' branch and allows inter-branch use.
            If pobjDB.BranchCode <> gBranchCode(pobjDB.Acno) Then
                intAcnoBranchCode = gBranchCode(pobjDB.Acno)
                blnIsTransInterBranch = True
                If gBranchCode(pobjDB.Acno) = 9999 Then
                    blnIsTransInterBranch = False
                    ' Reads the account's currency and glpl settings. With no row,
                    ' blnIsTransInterBranch stays False and the voucher posts as a single-branch
                    ' one.
                    strSQL = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & pobjDB.Acno
                    dtHoAcnoHoBranch = OpenDataTable(strSQL, "", True)
                    If dtHoAcnoHoBranch.Rows.Count > 0 Then

                        ' A null OperatedByBranchCode reads as 0. Either 0 or the transacting
                        ' branch itself jumps straight to SkipHoBranch, which skips the
                        ' ATM-account check and the HO lookup, so the voucher posts as
                        ' single-branch.
                        intAcnoBranchCode = IIf(IsDBNull(dtHoAcnoHoBranch.Rows(0).Item("OperatedByBranchCode")), 0, dtHoAcnoHoBranch.Rows(0).Item("OperatedByBranchCode"))
                        If intAcnoBranchCode = 0 OrElse intAcnoBranchCode = pobjDB.BranchCode Then GoTo SkipHoBranch

                        ' With a different operating branch, InterBranchAllowed must be non-zero;
                        ' a null or 0 value rejects the voucher before any row is written.
                        intInterBranchAllowed = IIf(IsDBNull(dtHoAcnoHoBranch.Rows(0).Item("InterBranchAllowed")), 0, dtHoAcnoHoBranch.Rows(0).Item("InterBranchAllowed"))

                        If intInterBranchAllowed = 0 Then
                            pobjDB.ErrorStr = "Inter Branch Allowed Flag is Not Set"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If
                        blnIsTransInterBranch = True
                    End If
                End If
            End If


            ' For card and ATM vouchers that are not already inter-branch, the ATM account is
            ' checked next. An ATM account whose branch is not 9999 jumps to SkipHoBranch here;
            ' its own inter-branch handling comes in the ATM block after the party legs.
            If blnIsTransInterBranch = False And pobjDB.ATMAccountNumber <> 0.0 And (pobjDB.dlyVoucherTakenFrom = VoucherTakenFromEnum.CardTrn Or pobjDB.dlyVoucherTakenFrom = VoucherTakenFromEnum.ATM) Then
                If gBranchCode(pobjDB.ATMAccountNumber) <> 9999 Then GoTo SkipHoBranch

                curATMAcno = pobjDB.ATMAccountNumber
                intATMBranchCode = gBranchCode(curATMAcno)

                ' Only branch 9999 reaches this point, so the ATM account's glpl row decides the
                ' operating branch and the inter-branch permission, by the same rules used for the
                ' customer account above.
                If pobjDB.BranchCode <> intATMBranchCode Then
                    intAcnoBranchCode = intATMBranchCode
                    blnIsTransInterBranch = True
                    'if a/c Taken From HO, get HoBranchNode
                    If intATMBranchCode = 9999 Then
                        blnIsTransInterBranch = False
                        strSQL = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & curATMAcno
                        dtHoAcnoHoBranch = OpenDataTable(strSQL, "", True)
                        If dtHoAcnoHoBranch.Rows.Count > 0 Then
                            intAcnoBranchCode = IIf(IsDBNull(dtHoAcnoHoBranch.Rows(0).Item("OperatedByBranchCode")), 0, dtHoAcnoHoBranch.Rows(0).Item("OperatedByBranchCode"))
                            If intAcnoBranchCode = 0 OrElse intAcnoBranchCode = pobjDB.BranchCode Then GoTo SkipHoBranch
                            intInterBranchAllowed = IIf(IsDBNull(dtHoAcnoHoBranch.Rows(0).Item("InterBranchAllowed")), 0, dtHoAcnoHoBranch.Rows(0).Item("InterBranchAllowed"))

                            If intInterBranchAllowed = 0 Then
                                pobjDB.ErrorStr = "Inter Branch Allowed Flag is Not Set"
                                Proc_InsertTrans_SP_ARS = False
                                Exit Function
                            End If

                            blnIsTransInterBranch = True
                        End If
                    End If
                End If
            End If

            If blnIsTransInterBranch = True Then
                objBranchHOAccounts = New dBranchHOAccounts
                ' IsAcnoOfHObranch decides whether step 1 posts to the transacting-side HO account
                ' under the HO branch or to the account branch's node. An Agency transacting
                ' branch makes step 3 post to the account-side HO account instead of a branch
                ' node.
                blnAcnoTransBranchSame = objBranchHOAccounts.IsAcnoOfHObranch(pobjDB.Acno)
                If (objBranchHOAccounts.GetBranchType(pobjDB.BranchCode) = BranchTypeEnum.Agency) Then
                    blnIsTransInterNRE = True
                Else
                    blnIsTransInterNRE = False
                End If

                objHOAccounts = New dBranchHOAccounts
                If pobjDB.dlyVoucherTakenFrom = VoucherTakenFromEnum.ATM Then
                    ' The first argument is 2 for ATM vouchers and 1 for all others. The call also
                    ' receives the transacting branch, the account's branch, the currency and the
                    ' five variables read afterwards.
                    objHOAccounts.GetBranchHOAccountsForInterBranch(2, pobjDB.BranchCode, intAcnoBranchCode, pobjDB.CurrencyCode, curTrnHOBranchNode, curAcnoHoBranchNode, curTrnAcnoHOAcno, curAcnoHOAcno, intAcnoHOBranchCode)
                Else
                    objHOAccounts.GetBranchHOAccountsForInterBranch(1, pobjDB.BranchCode, intAcnoBranchCode, pobjDB.CurrencyCode, curTrnHOBranchNode, curAcnoHoBranchNode, curTrnAcnoHOAcno, curAcnoHOAcno, intAcnoHOBranchCode)
                End If
                objHOAccounts = Nothing

                ' Both nodes must be non-zero before anything is written. With both missing,
                ' ErrorStr becomes 'Transaction Branch HO Account is not set |Account Branch HO
                ' Account is not set |'. With only the account-side node missing, its text is
                ' appended to the ErrorStr the caller passed in.
                If curTrnHOBranchNode = 0 Or curAcnoHoBranchNode = 0 Then
                    If curTrnHOBranchNode = 0 Then pobjDB.ErrorStr = "Transaction Branch HO Account is not set |"
                    If curAcnoHoBranchNode = 0 Then pobjDB.ErrorStr += "Account Branch HO Account is not set |"
                    Proc_InsertTrans_SP_ARS = False
                    Exit Function
                End If
            End If
' Common point for single-branch and inter-branch posting, reached directly by the jumps above
' when no HO lookup is needed. As on the short path, a zero batch number draws a new one, here
' before the connection is opened.
SkipHoBranch:
            If (pobjDB.dlyTDBatchNo = 0) Then
                objRNumber = New dRunningNumbers

                ArraIntCurrentTDBatchNumber = objRNumber.NextNumber(RunningNumbersEnum.TDBatchNumber)
                pobjDB.dlyTDBatchNo = ArraIntCurrentTDBatchNumber

                objRNumber = Nothing
            End If

            pobjDB.TrnDate = CDate(TrnDateObj)
            pobjDB.dlyTrnDate = CDate(TrnDateObj)
            If Not IsDate(pobjDB.dlyChequeDate) Then
                pobjDB.dlyChequeDate = CDate(TrnDateObj)
            End If
            If Not IsDate(pobjDB.dlyValueDate) Then
                pobjDB.dlyValueDate = CDate(TrnDateObj)
            End If

            'get a new direct connection with a transaction running
            cnMain = cnOpenSP()

            If cnMain.State <> ConnectionState.Open Then
                pobjDB.ErrorStr = "Error while opening connection"
                Proc_InsertTrans_SP_ARS = False
                Exit Function
            End If

            'store into local variables as the same variables can be modified next
            curAcno = pobjDB.Acno
            ' Same snapshot as on the short path. Step 2 and the ATM legs restore the cheque,
            ' voucher and value details from these locals, and the alert uses the original
            ' account, amount and side.
            TrnTypeUI = pobjDB.dlyCrDr
            voucherType = pobjDB.dlyVoucherType
            voucherTakenFrom = pobjDB.dlyVoucherTakenFrom
            intTrnTypeID = pobjDB.dlyTrnType
            curTrnAmount = pobjDB.dlyTrnAmount
            curCurrencyAmt = pobjDB.dlyCurrencyAmt
            curCurrencyRate = pobjDB.dlyCurrencyRate
            strCurrencyCode = pobjDB.dlyCurrencyCode
            strParticulars = pobjDB.dlyParticulars
            ChequeDate = pobjDB.dlyChequeDate
            LngChequeNumber = pobjDB.dlyChequeNo
            intDepositNumber = pobjDB.dlyDepositNumber
            ValueDate = pobjDB.dlyValueDate

            ' The transaction starts only after the running number was drawn and every lookup
            ' passed, so the rejections above leave nothing to roll back.
            tnMain = cnMain.BeginTransaction
            blnTrnBegan = True

            ' Single-branch posting writes one party leg to the request's account at the
            ' transacting branch. Inter-branch posting skips this and writes the party leg as step
            ' 2 below.
            If blnIsTransInterBranch = False Then
                With pobjDB
                    .dlyAcno = pobjDB.Acno
                    .dlyBranchCode = CShort(pobjDB.BranchCode)
                    .dlyTrnDate = CDate(TrnDateObj)
                    .CashierAuto = 0
                    .dlyAuto = 0
                    .dlyTransactionCode = .dlyBranchCode
                    .dlyFundsTrf = 0
                    ' Unless the ATM account's branch is 9999, the ATM account is appended to the
                    ' party leg's particulars: 'CASH' with ATM account 500 gives 'CASH-500'. The
                    ' original text is put back after the insert.
                    If gBranchCode(.ATMAccountNumber) <> 9999 Then
                        .dlyParticulars = strParticulars & "-" & .ATMAccountNumber.ToString
                    End If

                End With
                ' With offline mode 2 on Oracle, which is reached only with IsOfflineToOnline
                ' non-zero, the leg goes through Proc_InsertOfflineTrans_SP and is then marked by
                ' MarkUpdateOfflineTrn on the same transaction. Otherwise Proc_InsertDailyTrans_SP
                ' writes it.
                If DBType = DataBaseTypeEnum.Oracle And Val(dtBranchParam.Rows(0).Item("offlinemode").ToString) = 2 Then
                    If Proc_InsertOfflineTrans_SP(pobjDB, cnMain, tnMain) = False Then
                        Try
                            tnMain.Rollback()
                        Catch errGen As Exception
                        End Try
                        pobjDB.ErrorStr += " Error While Generating Party A/c Voucher"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    ElseIf pobjDB.dlyAuto = 0 Then
                        Try
                            tnMain.Rollback()
                        Catch errGen As Exception
                        End Try
                        pobjDB.ErrorStr += " Error While Generating Party A/c Voucher"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    End If

                    objDayBegin = New dDayBegin
                    objDayBegin.MarkUpdateOfflineTrn(pobjDB, cnMain, tnMain)
                    objDayBegin = Nothing
                Else
                    If Proc_InsertDailyTrans_SP(pobjDB, cnMain, tnMain) = False Then
                        Try
                            tnMain.Rollback()
                        Catch errGen As Exception
                        End Try
                        pobjDB.ErrorStr += " Error While Generating Party A/c Voucher"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    ElseIf pobjDB.dlyAuto = 0 Then
                        Try
                            tnMain.Rollback()
                        Catch errGen As Exception
                        End Try
                        pobjDB.ErrorStr += " Error While Generating Party A/c Voucher"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    End If
                End If


                ' The party leg's keys become the reference keys that pobjDB ends with, unless the
                ' ATM inter-branch block later replaces them.
                ArraIntCurrentAuto = pobjDB.dlyAuto
                ArraIntCurrentScrollId = pobjDB.dlyScrollID
                ArraIntCurrentTDBatchNumber = pobjDB.dlyTDBatchNo

                pobjDB.dlyParticulars = strParticulars
            End If
            ' Inter-branch posting writes three legs, plus two more when the HO accounts differ.
            ' Step 1 is a system-generated, authorised, non-cash clearing leg of type 11 on the
            ' account-side HO node, on the side opposite to the request.
            If blnIsTransInterBranch = True Then
                With pobjDB
                    .dlyAuto = 0
                    ' When the account belongs to the HO branch, step 1 posts the transacting-side
                    ' HO account under the HO branch code. Otherwise it posts the account branch's
                    ' HO node under the account's branch.
                    If blnAcnoTransBranchSame = True Then
                        .dlyBranchCode = CShort(intAcnoHOBranchCode)
                        .dlyAcno = curTrnAcnoHOAcno
                    Else
                        .dlyBranchCode = CShort(intAcnoBranchCode)
                        .dlyAcno = curAcnoHoBranchNode
                    End If
                    .dlySystemGenerated = 1
                    .dlyValueDate = .TrnDate
                    .dlyTrnType = 11
                    ' Side codes below 4 give step 1 side 6, and codes of 4 or more give side 3.
                    ' So a request with side 1 posts step 1 as 6, and a request with side 4 posts
                    ' it as 3.
                    If TrnTypeUI < 4 Then
                        .dlyCrDr = 6
                    Else
                        .dlyCrDr = 3
                    End If
                    .dlyVoucherType = VoucherTypesEnum.NonCash
                    .dlyVoucherTakenFrom = voucherTakenFrom
                    .dlyTransactionCode = CShort(.BranchCode)
                    .dlyChequeDate = .dlyTrnDate
                    .dlyChequeNo = 0
                    .dlyDepositNumber = 0
                    .dlyStatus = 0
                    .dlyAuthorised = 1
                    .dlyFundsTrf = 1
                    .dlyTrnProcessType = TransProcessEnum.ClearingTransaction
                    ' Here the customer account, not the ATM account, is appended to the
                    ' particulars, under the same 9999 rule.
                    If gBranchCode(.ATMAccountNumber) <> 9999 Then
                        .dlyParticulars = strParticulars & "-" & curAcno.ToString
                    End If
                    ' Only step 1 takes the offline-mode-2 route; steps 2 to 5 always use
                    ' Proc_InsertDailyTrans_SP.
                    If DBType = DataBaseTypeEnum.Oracle And Val(dtBranchParam.Rows(0).Item("offlinemode").ToString) = 2 Then
                        If Proc_InsertOfflineTrans_SP(pobjDB, cnMain, tnMain) = False Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 1"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If

                        If pobjDB.dlyAuto = 0 Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 1"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If

                        objDayBeginHO = New dDayBegin
                        objDayBeginHO.MarkUpdateOfflineTrn(pobjDB, cnMain, tnMain)
                        objDayBeginHO = Nothing
                    Else
                        If Proc_InsertDailyTrans_SP(pobjDB, cnMain, tnMain) = False Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 1"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        ElseIf pobjDB.dlyAuto = 0 Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 1"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If
                    End If


                    ' Particulars are reset after each leg so that the next leg's suffix is added
                    ' to the request's own text and not to text that already carries a suffix.
                    .dlyParticulars = strParticulars
                    'populate party account for acno branch ho account details
                End With
                ' Step 2 is the party leg itself, posted at the account's own branch with
                ' dlySystemGenerated 0. The request's cheque, deposit, voucher type and value date
                ' are restored from the snapshot.
                With pobjDB
                    .CashierAuto = 0
                    .dlyAuto = 0
                    .dlyAcno = .Acno
                    .dlyBranchCode = CShort(intAcnoBranchCode)
                    .dlySystemGenerated = 0
                    .dlyChequeDate = ChequeDate
                    .dlyChequeNo = LngChequeNumber
                    .dlyDepositNumber = intDepositNumber
                    .dlyVoucherType = voucherType
                    .dlyVoucherTakenFrom = voucherTakenFrom
                    .dlyValueDate = ValueDate

                    ' Bank nature 11 gives ATM vouchers transaction type 6 on the party leg; every
                    ' other case uses type 3.
                    If intBankNature = 11 AndAlso voucherTakenFrom = VoucherTakenFromEnum.ATM Then
                        .dlyTrnType = 6
                    Else
                        .dlyTrnType = 3
                    End If

                    .dlyFundsTrf = 0
                    If gBranchCode(.ATMAccountNumber) <> 9999 Then
                        .dlyParticulars = strParticulars & "-" & .ATMAccountNumber.ToString
                    End If
                    ' Side codes below 4 give the party leg side 3, and others give side 6: a
                    ' request with side 1 is posted as 3, and one with side 4 as 6.
                    If (TrnTypeUI < 4) Then
                        .dlyCrDr = 3
                    Else
                        .dlyCrDr = 6
                    End If
                    If Proc_InsertDailyTrans_SP(pobjDB, cnMain, tnMain) = False Then
                        Try
                            tnMain.Rollback()
                        Catch errGen As Exception
                        End Try
                        pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch Party A/c Voucher Step 2"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    End If
                    If pobjDB.dlyAuto = 0 Then
                        Try
                            tnMain.Rollback()
                        Catch errGen As Exception
                        End Try
                        pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch Party A/c Voucher Step 2"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    End If
                    .dlyParticulars = strParticulars
                    'populate party account for trnno branch ho account details

                End With
                ' Step 3 posts at the transacting branch with the request's own side code and
                ' amount.
                With pobjDB
                    .CashierAuto = 0
                    .dlyAuto = 0
                    ' An Agency transacting branch posts to the account-side HO account.
                    ' Otherwise, an account of the HO branch posts to the account branch's HO
                    ' node, and any other account posts to the transacting branch's HO node.
                    If blnIsTransInterNRE = True Then
                        .dlyAcno = curAcnoHOAcno
                        .dlyBranchCode = CShort(.BranchCode)
                    Else
                        If blnAcnoTransBranchSame = True Then
                            .dlyBranchCode = CShort(.BranchCode)
                            .dlyAcno = curAcnoHoBranchNode
                        Else
                            .dlyAcno = curTrnHOBranchNode
                            .dlyBranchCode = CShort(.BranchCode)
                        End If
                    End If

                    .dlyTrnDate = CDate(TrnDateObj)
                    .dlyTransactionCode = CShort(.BranchCode)
                    .dlyVoucherType = VoucherTypesEnum.NonCash
                    .dlyVoucherTakenFrom = voucherTakenFrom
                    .dlyTrnType = 11
                    .dlyParticulars = strParticulars
                    .dlyCrDr = TrnTypeUI
                    ' Cheque and value dates both become TrnDate, while the request's cheque
                    ' number is kept.
                    .dlyChequeDate = .TrnDate
                    .dlyValueDate = .TrnDate
                    .dlyChequeNo = LngChequeNumber
                    .dlyDepositNumber = 0
                    .dlyFundsTrf = 1
                    .dlyTrnProcessType = TransProcessEnum.ClearingTransaction
                    .dlySystemGenerated = 1

                    If gBranchCode(.ATMAccountNumber) <> 9999 Then
                        .dlyParticulars = strParticulars & "-" & .ATMAccountNumber.ToString
                    End If
                    If Proc_InsertDailyTrans_SP(pobjDB, cnMain, tnMain) = False Then
                        Try
                            tnMain.Rollback()
                        Catch errGen As Exception
                        End Try
                        pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch Host Branch A/c Voucher Step 3"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    End If
                    If pobjDB.dlyAuto = 0 Then
                        Try
                            tnMain.Rollback()
                        Catch errGen As Exception
                        End Try
                        pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch Host Branch A/c Voucher Step 3"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    End If
                    .dlyParticulars = strParticulars
                    'get trn auto, scroll id & batch no in local variables to insert atm fee trn afterwards
                    ArraIntCurrentAuto = pobjDB.dlyAuto
                    ' For inter-branch posting the reference keys come from step 3, not from the
                    ' party leg.
                    ArraIntCurrentScrollId = pobjDB.dlyScrollID
                    ArraIntCurrentTDBatchNumber = pobjDB.dlyTDBatchNo
                End With
                'insert operative bank hoa/c vch if diff from trn bank hoa/c
                If curTrnAcnoHOAcno > 0 And curAcnoHOAcno > 0 And intAcnoHOBranchCode > 0 And _
                   curAcnoHOAcno <> curTrnAcnoHOAcno Then

                    ' Steps 4 and 5 run only when both HO accounts and the HO branch code are
                    ' positive and the two HO accounts differ. For example, with accounts 7001 and
                    ' 7002 under HO branch 1, step 4 posts 7001 on the opposite side and step 5
                    ' posts 7002 on the request's side, both under branch 1.
                    With pobjDB
                        .dlyAuto = 0
                        .dlyBranchCode = CShort(intAcnoHOBranchCode)
                        .dlyAcno = curTrnAcnoHOAcno
                        .dlySystemGenerated = 1
                        .dlyValueDate = .TrnDate
                        .dlyTrnType = 11
                        If (TrnTypeUI < 4) Then
                            .dlyCrDr = 6
                        Else
                            .dlyCrDr = 3
                        End If
                        .dlyVoucherType = VoucherTypesEnum.NonCash
                        .dlyVoucherTakenFrom = voucherTakenFrom
                        .dlyTransactionCode = CShort(.BranchCode)
                        .dlyChequeDate = .dlyTrnDate
                        .dlyChequeNo = 0
                        .dlyDepositNumber = 0
                        .dlyStatus = 0
                        .dlyAuthorised = 1
                        .dlyFundsTrf = 1
                        .dlyTrnProcessType = TransProcessEnum.ClearingTransaction
                        .dlySystemGenerated = 1
                        If gBranchCode(.ATMAccountNumber) <> 9999 Then
                            .dlyParticulars = strParticulars & "-" & curAcno.ToString
                        End If
                        If Proc_InsertDailyTrans_SP(pobjDB, cnMain, tnMain) = False Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 4"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If
                        If pobjDB.dlyAuto = 0 Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 4"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If
                        .dlyParticulars = strParticulars
                    End With


                    'populate hoa/c of trnno branch
                    With pobjDB
                        .dlyAuto = 0
                        .dlyBranchCode = CShort(intAcnoHOBranchCode)
                        .dlyAcno = curAcnoHOAcno
                        .dlySystemGenerated = 1
                        .dlyValueDate = .TrnDate
                        .dlyTrnType = 11
                        .dlyCrDr = TrnTypeUI
                        .dlyVoucherType = VoucherTypesEnum.NonCash
                        .dlyVoucherTakenFrom = voucherTakenFrom
                        .dlyTransactionCode = CShort(.BranchCode)
                        .dlyChequeDate = .dlyTrnDate
                        .dlyChequeNo = 0
                        .dlyDepositNumber = 0
                        .dlyStatus = 0
                        .dlyAuthorised = 1
                        .dlyFundsTrf = 1
                        .dlyTrnProcessType = TransProcessEnum.ClearingTransaction
                        .dlySystemGenerated = 1
                        If gBranchCode(.ATMAccountNumber) <> 9999 Then
                            .dlyParticulars = strParticulars & "-" & .ATMAccountNumber.ToString
                        End If
                        If Proc_InsertDailyTrans_SP(pobjDB, cnMain, tnMain) = False Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 5"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If
                        If pobjDB.dlyAuto = 0 Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 5"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If
                        .dlyParticulars = strParticulars
                    End With
                End If
            End If
            ' ATM and card vouchers whose ATM account sits at a branch other than 9999 get their
            ' ATM-side posting in this block. An ATM account at branch 9999 falls through to the
            ' single ATM leg after SkipHOBranch2, and a voucher with no ATM account skips all ATM
            ' legs.
            If (voucherTakenFrom = VoucherTakenFromEnum.ATM Or voucherTakenFrom = VoucherTakenFromEnum.CardTrn) And _
               pobjDB.ATMAccountNumber <> 0.0 And gBranchCode(pobjDB.ATMAccountNumber) <> 9999 Then

                ' An ATM account at the transacting branch needs no HO legs and jumps to the
                ' single ATM leg. Otherwise the HO accounts are looked up again for the ATM
                ' account's branch, replacing the values used for the customer account.
                If (pobjDB.BranchCode <> gBranchCode(pobjDB.ATMAccountNumber)) Then
                    'get host branch node of selected acno
                    intAcnoBranchCode = gBranchCode(pobjDB.ATMAccountNumber)
                    blnIsTransInterBranch = True

                    'if a/c Taken From HO, get HoBranchNode
                    If gBranchCode(pobjDB.ATMAccountNumber) = 9999 Then
                        blnIsTransInterBranch = False
                        strSQL = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & pobjDB.Acno
                        dtHoAcnoHoBranch = OpenDataTable(strSQL, "", True)
                        If dtHoAcnoHoBranch.Rows.Count > 0 Then
                            intAcnoBranchCode = IIf(IsDBNull(dtHoAcnoHoBranch.Rows(0).Item("OperatedByBranchCode")), 0, dtHoAcnoHoBranch.Rows(0).Item("OperatedByBranchCode"))
                            If intAcnoBranchCode = 0 OrElse intAcnoBranchCode = pobjDB.BranchCode Then GoTo SkipHOBranch1

                            intInterBranchAllowed = IIf(IsDBNull(dtHoAcnoHoBranch.Rows(0).Item("InterBranchAllowed")), 0, dtHoAcnoHoBranch.Rows(0).Item("InterBranchAllowed"))

                            If intInterBranchAllowed = 0 Then
                                pobjDB.ErrorStr = "Inter Branch Allowed Flag is Not Set"
                                Proc_InsertTrans_SP_ARS = False
                                Exit Function
                            End If
                            blnIsTransInterBranch = True
                        End If
                    End If

                Else
                    blnIsTransInterBranch = False
                    GoTo SkipHOBranch2
                End If

                If blnIsTransInterBranch = True Then
                    objBranchHOAccounts = New dBranchHOAccounts
                    ' IsAcnoOfHObranch is asked about the ATM account here, so the choice of HO
                    ' accounts in the ATM legs follows the ATM account's branch.
                    blnAcnoTransBranchSame = objBranchHOAccounts.IsAcnoOfHObranch(pobjDB.ATMAccountNumber)
                    If (objBranchHOAccounts.GetBranchType(pobjDB.BranchCode) = BranchTypeEnum.Agency) Then
                        blnIsTransInterNRE = True
                    Else
                        blnIsTransInterNRE = False
                    End If

                    objHOAccounts = New dBranchHOAccounts
                    If pobjDB.dlyVoucherTakenFrom = VoucherTakenFromEnum.ATM Then
                        objHOAccounts.GetBranchHOAccountsForInterBranch(2, pobjDB.BranchCode, intAcnoBranchCode, pobjDB.CurrencyCode, curTrnHOBranchNode, curAcnoHoBranchNode, curTrnAcnoHOAcno, curAcnoHOAcno, intAcnoHOBranchCode)
                    Else
                        objHOAccounts.GetBranchHOAccountsForInterBranch(1, pobjDB.BranchCode, intAcnoBranchCode, pobjDB.CurrencyCode, curTrnHOBranchNode, curAcnoHoBranchNode, curTrnAcnoHOAcno, curAcnoHOAcno, intAcnoHOBranchCode)
                    End If
                    objHOAccounts = Nothing

                    If curTrnHOBranchNode = 0 Or curAcnoHoBranchNode = 0 Then
                        If curTrnHOBranchNode = 0 Then pobjDB.ErrorStr = "Transaction Branch HO Account is not set |"
                        If curAcnoHoBranchNode = 0 Then pobjDB.ErrorStr += "Account Branch HO Account is not set |"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    End If
                End If
SkipHOBranch1:
                ' The legs below repeat steps 1 to 5 for the ATM account. For a request with side
                ' 1, the ATM steps post sides 3, 6, 6, 3 and 6 in turn; for side 4, they post 6,
                ' 3, 3, 6 and 3.
                If blnIsTransInterBranch = True Then
                    'Inserting Entries for Interbranch TTS Franking ATM Account with Different Hobranch 

                    'populate hoa/c of acno branch
                    With pobjDB
                        .dlyAuto = 0
                        If blnAcnoTransBranchSame = True Then
                            .dlyBranchCode = CShort(intAcnoHOBranchCode)
                            .dlyAcno = curTrnAcnoHOAcno
                        Else
                            .dlyBranchCode = CShort(intAcnoBranchCode)
                            .dlyAcno = curAcnoHoBranchNode
                        End If
                        .dlySystemGenerated = 1
                        .dlyValueDate = .TrnDate
                        .dlyTrnType = 11
                        ' The particulars name the other account: for side codes below 4 the
                        ' customer account is appended, otherwise the ATM account. So 'ATM WDL'
                        ' gives 'ATM WDL-1001' or 'ATM WDL-500'.
                        If (TrnTypeUI < 4) Then
                            .dlyCrDr = 3
                            .dlyParticulars = strParticulars & "-" & curAcno
                        Else
                            .dlyCrDr = 6
                            .dlyParticulars = strParticulars & "-" & .ATMAccountNumber
                        End If
                        .dlyVoucherType = VoucherTypesEnum.NonCash
                        .dlyVoucherTakenFrom = voucherTakenFrom
                        .dlyTransactionCode = CShort(.BranchCode)
                        .dlyChequeDate = .dlyTrnDate
                        .dlyChequeNo = 0
                        .dlyDepositNumber = 0
                        .dlyStatus = 0
                        .dlyAuthorised = 1
                        .dlyFundsTrf = 1
                        .dlyTrnProcessType = TransProcessEnum.ClearingTransaction

                        If DBType = DataBaseTypeEnum.Oracle And Val(dtBranchParam.Rows(0).Item("offlinemode").ToString) = 2 Then
                            If Proc_InsertOfflineTrans_SP(pobjDB, cnMain, tnMain) = False Then
                                Try
                                    tnMain.Rollback()
                                Catch errGen As Exception
                                End Try
                                pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 1"
                                Proc_InsertTrans_SP_ARS = False
                                Exit Function
                            End If

                            If pobjDB.dlyAuto = 0 Then
                                Try
                                    tnMain.Rollback()
                                Catch errGen As Exception
                                End Try
                                pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 1"
                                Proc_InsertTrans_SP_ARS = False
                                Exit Function
                            End If

                            objDayBeginATM = New dDayBegin
                            objDayBeginATM.MarkUpdateOfflineTrn(pobjDB, cnMain, tnMain)
                            objDayBeginATM = Nothing
                        Else
                            If Proc_InsertDailyTrans_SP(pobjDB, cnMain, tnMain) = False Then
                                Try
                                    tnMain.Rollback()
                                Catch errGen As Exception
                                End Try
                                pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 1"
                                Proc_InsertTrans_SP_ARS = False
                                Exit Function
                            ElseIf pobjDB.dlyAuto = 0 Then
                                Try
                                    tnMain.Rollback()
                                Catch errGen As Exception
                                End Try
                                pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 1"
                                Proc_InsertTrans_SP_ARS = False
                                Exit Function
                            End If
                        End If
                        'populate party account for acno branch ho account details
                    End With

                    ' Step 2 posts the ATM account at its own branch with the request's cheque,
                    ' deposit, voucher and value-date details, and appends the customer account to
                    ' the particulars.
                    With pobjDB
                        .CashierAuto = 0
                        .dlyAuto = 0
                        .dlyAcno = .ATMAccountNumber
                        .dlyBranchCode = CShort(gBranchCode(.ATMAccountNumber))
                        .dlySystemGenerated = 0
                        .dlyChequeDate = ChequeDate
                        .dlyChequeNo = LngChequeNumber
                        .dlyDepositNumber = intDepositNumber
                        .dlyVoucherType = voucherType
                        .dlyVoucherTakenFrom = voucherTakenFrom
                        .dlyValueDate = ValueDate
                        If intBankNature = 11 AndAlso voucherTakenFrom = VoucherTakenFromEnum.ATM Then
                            .dlyTrnType = 6
                        Else
                            .dlyTrnType = 3
                        End If
                        .dlyFundsTrf = 0
                        If (TrnTypeUI < 4) Then
                            .dlyCrDr = 6
                            .dlyParticulars = strParticulars & "-" & curAcno
                        Else
                            .dlyCrDr = 3
                            .dlyParticulars = strParticulars & "-" & curAcno
                        End If
                        .dlySystemGenerated = 1
                        If Proc_InsertDailyTrans_SP(pobjDB, cnMain, tnMain) = False Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Inter Branch Party A/c Voucher Step 2"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If
                        If pobjDB.dlyAuto = 0 Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Inter Branch Party A/c Voucher Step 2"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If


                    End With

                    ' The charge legs come after the ATM account leg and go through
                    ' Proc_InsertOfflineTrans_SP on the same transaction. They change dlyTrnAmount
                    ' to the charge amount.
                    If pobjDB.dlyVoucherTakenFrom = VoucherTakenFromEnum.ATM And pobjDB.ATM_PL_Amount <> 0 And pobjDB.ATM_PL_Account_Number <> 0.0 Then
                        With pobjDB
                            .dlyAcno = curAcno
                            .dlyBranchCode = CShort(gBranchCode(curAcno))
                            .dlyTrnDate = CDate(TrnDateObj)
                            .CashierAuto = 0
                            .dlyAuto = 0
                            .dlyTransactionCode = .dlyBranchCode
                            .dlyFundsTrf = 0
                            .dlyCrDr = 6
                            .dlyTrnAmount = .ATM_PL_Amount
                            .dlyScrollID = ArraIntCurrentScrollId
                            .dlyTDBatchNo = ArraIntCurrentTDBatchNumber
                            .dlyFundsTrf = 0
                            .dlyChequeDate = .dlyTrnDate
                            .dlyParticulars = .ATM_PL_Particulars
                        End With
                        If Proc_InsertOfflineTrans_SP(pobjDB, cnMain, tnMain) = False Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Generating Charges in Customer Account"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        ElseIf pobjDB.dlyAuto = 0 Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Generating Charges in Customer Account"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If

                        With pobjDB
                            .dlyAcno = .ATM_PL_Account_Number
                            .dlyTrnDate = CDate(TrnDateObj)
                            .CashierAuto = 0
                            .dlyAuto = 0
                            .dlyTransactionCode = .dlyBranchCode
                            .dlyFundsTrf = 0
                            .dlyCrDr = 3
                            .dlyTrnAmount = .ATM_PL_Amount
                            .dlyScrollID = ArraIntCurrentScrollId
                            .dlyTDBatchNo = ArraIntCurrentTDBatchNumber
                            .dlyFundsTrf = 0
                            .dlyChequeDate = .dlyTrnDate
                            .dlyParticulars = .ATM_PL_Particulars & " Customer A/c: " & curAcno.ToString
                        End With
                        If Proc_InsertOfflineTrans_SP(pobjDB, cnMain, tnMain) = False Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Generating Charges in Customer Account"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        ElseIf pobjDB.dlyAuto = 0 Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Generating Charges in Customer Account"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If
                    End If

                    'populate party account for trnno branch ho account details
                    With pobjDB
                        .CashierAuto = 0
                        .dlyAuto = 0
                        If blnIsTransInterNRE = True Then
                            .dlyAcno = curAcnoHOAcno
                            .dlyBranchCode = CShort(.BranchCode)
                        Else
                            If blnAcnoTransBranchSame = True Then
                                .dlyBranchCode = CShort(.BranchCode)
                                .dlyAcno = curAcnoHoBranchNode
                            Else
                                .dlyAcno = curTrnHOBranchNode
                                .dlyBranchCode = CShort(.BranchCode)
                            End If
                        End If
                        .dlyTrnDate = CDate(TrnDateObj)
                        .dlyTransactionCode = CShort(.BranchCode)
                        .dlyVoucherType = VoucherTypesEnum.NonCash
                        .dlyVoucherTakenFrom = voucherTakenFrom
                        .dlyTrnType = 11
                        ' The charge legs replaced dlyTrnAmount, so the request's amount is put
                        ' back from the snapshot before step 3.
                        .dlyTrnAmount = curTrnAmount
                        .dlyParticulars = strParticulars
                        If (TrnTypeUI < 4) Then
                            .dlyCrDr = 6
                            .dlyParticulars = strParticulars & "-" & .ATMAccountNumber
                        Else
                            .dlyCrDr = 3
                            .dlyParticulars = strParticulars & "-" & curAcno
                        End If
                        .dlyChequeDate = .TrnDate
                        .dlyValueDate = .TrnDate
                        .dlyChequeNo = LngChequeNumber
                        .dlyDepositNumber = 0
                        .dlyFundsTrf = 1
                        .dlyTrnProcessType = TransProcessEnum.ClearingTransaction
                        .dlySystemGenerated = 1

                        If Proc_InsertDailyTrans_SP(pobjDB, cnMain, tnMain) = False Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Inter Branch Host Branch A/c Voucher Step 3"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If
                        If pobjDB.dlyAuto = 0 Then
                            Try
                                tnMain.Rollback()
                            Catch errGen As Exception
                            End Try
                            pobjDB.ErrorStr += " Error While Inter Branch Host Branch A/c Voucher Step 3"
                            Proc_InsertTrans_SP_ARS = False
                            Exit Function
                        End If

                        .dlyParticulars = strParticulars
                        'get trn auto, scroll id & batch no in local variables to insert atm fee trn afterwards
                        ArraIntCurrentAuto = pobjDB.dlyAuto
                        ' As in the customer-account case, the reference keys come from step 3;
                        ' here they overwrite the keys taken from the customer-side legs.
                        ArraIntCurrentScrollId = pobjDB.dlyScrollID
                        ArraIntCurrentTDBatchNumber = pobjDB.dlyTDBatchNo
                    End With
                    'insert operative bank hoa/c vch if diff from trn bank hoa/c
                    If curTrnAcnoHOAcno > 0 And curAcnoHOAcno > 0 And intAcnoHOBranchCode > 0 And _
                       curAcnoHOAcno <> curTrnAcnoHOAcno Then

                        ' Steps 4 and 5 for the ATM account run under the same condition as for
                        ' the customer account, using the HO accounts looked up for the ATM
                        ' account's branch.
                        With pobjDB
                            .dlyAuto = 0
                            .dlyBranchCode = CShort(intAcnoHOBranchCode)
                            .dlyAcno = curTrnAcnoHOAcno
                            .dlySystemGenerated = 1
                            .dlyValueDate = .TrnDate
                            .dlyTrnType = 11
                            If (TrnTypeUI < 4) Then
                                .dlyCrDr = 3
                                .dlyParticulars = strParticulars & "-" & curAcno
                            Else
                                .dlyCrDr = 6
                                .dlyParticulars = strParticulars & "-" & .ATMAccountNumber
                            End If
                            .dlyVoucherType = VoucherTypesEnum.NonCash
                            .dlyVoucherTakenFrom = voucherTakenFrom
                            .dlyTransactionCode = CShort(.BranchCode)
                            .dlyChequeDate = .dlyTrnDate
                            .dlyChequeNo = 0
                            .dlyDepositNumber = 0
                            .dlyStatus = 0
                            .dlyAuthorised = 1
                            .dlyFundsTrf = 1
                            .dlyTrnProcessType = TransProcessEnum.ClearingTransaction
                            .dlySystemGenerated = 1
                            If Proc_InsertDailyTrans_SP(pobjDB, cnMain, tnMain) = False Then
                                Try
                                    tnMain.Rollback()
                                Catch errGen As Exception
                                End Try
                                pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 4"
                                Proc_InsertTrans_SP_ARS = False
                                Exit Function
                            End If
                            If pobjDB.dlyAuto = 0 Then
                                Try
                                    tnMain.Rollback()
                                Catch errGen As Exception
                                End Try
                                pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 4"
                                Proc_InsertTrans_SP_ARS = False
                                Exit Function
                            End If
                            .dlyParticulars = strParticulars
                        End With


                        'populate hoa/c of trnno branch
                        With pobjDB
                            .dlyAuto = 0
                            .dlyBranchCode = CShort(intAcnoHOBranchCode)
                            .dlyAcno = curAcnoHOAcno
                            .dlySystemGenerated = 1
                            .dlyValueDate = .TrnDate
                            .dlyTrnType = 11
                            If (TrnTypeUI < 4) Then
                                .dlyCrDr = 6
                                .dlyParticulars = strParticulars & "-" & .ATMAccountNumber
                            Else
                                .dlyCrDr = 3
                                .dlyParticulars = strParticulars & "-" & curAcno
                            End If
                            .dlyVoucherType = VoucherTypesEnum.NonCash
                            .dlyVoucherTakenFrom = voucherTakenFrom
                            .dlyTransactionCode = CShort(.BranchCode)
                            .dlyChequeDate = .dlyTrnDate
                            .dlyChequeNo = 0
                            .dlyDepositNumber = 0
                            .dlyStatus = 0
                            .dlyAuthorised = 1
                            .dlyFundsTrf = 1
                            .dlyTrnProcessType = TransProcessEnum.ClearingTransaction
                            .dlySystemGenerated = 1

                            If Proc_InsertDailyTrans_SP(pobjDB, cnMain, tnMain) = False Then
                                Try
                                    tnMain.Rollback()
                                Catch errGen As Exception
                                End Try
                                pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 5"
                                Proc_InsertTrans_SP_ARS = False
                                Exit Function
                            End If
                            If pobjDB.dlyAuto = 0 Then
                                Try
                                    tnMain.Rollback()
                                Catch errGen As Exception
                                End Try
                                pobjDB.ErrorStr += " Error While Inter Branch HO A/c Voucher Step 5"
                                Proc_InsertTrans_SP_ARS = False
                                Exit Function
                            End If
                            .dlyParticulars = strParticulars
                        End With
                    End If
                End If
                'End of interbranch Atm   
                GoTo SkipATMEntries
            End If
' Reached by the jump for an ATM account at the transacting branch, or by falling through when the
' ATM inter-branch block did not apply.
SkipHOBranch2:
            ' Writes the single ATM account leg at the transacting branch, using the request's
            ' transaction type and the request-level currency fields. A non-zero ATMAccountNumber
            ' is required, so vouchers from other sources skip all ATM work.
            If (voucherTakenFrom = VoucherTakenFromEnum.ATM Or voucherTakenFrom = VoucherTakenFromEnum.CardTrn) And _
              pobjDB.ATMAccountNumber <> 0.0 Then

                With pobjDB
                    .CashierAuto = 0
                    .dlyAuto = 0
                    .dlyAcno = .ATMAccountNumber
                    .dlyTrnDate = .dlyTrnDate
                    .dlyBranchCode = CShort(.BranchCode)
                    .dlyTransactionCode = CShort(.BranchCode)
                    .dlyTrnType = intTrnTypeID
                    ' TrnTypeUI 1 becomes 4, 3 becomes 6, 4 becomes 1 and 6 becomes 3. Any other
                    ' value keeps the side code the previous leg left on pobjDB.
                    If TrnTypeUI = 1 Then
                        .dlyCrDr = 4
                    ElseIf TrnTypeUI = 3 Then
                        .dlyCrDr = 6
                    ElseIf TrnTypeUI = 4 Then
                        .dlyCrDr = 1
                    ElseIf TrnTypeUI = 6 Then
                        .dlyCrDr = 3
                    End If

                    .dlyTrnAmount = .dlyTrnAmount
                    If TrnTypeUI = 3 Or TrnTypeUI = 6 Then
                        .dlyScrollID = ArraIntCurrentScrollId
                    Else
                        .dlyTrnType = 1
                        .dlyScrollID = 0
                    End If
                    .dlyTDBatchNo = ArraIntCurrentTDBatchNumber
                    .dlyFundsTrf = 0
                    .dlyChequeDate = .dlyTrnDate
                    .dlyChequeNo = 0
                    .dlyDepositNumber = 0
                    .dlySystemGenerated = 1
                    .dlyCurrencyAmt = .CurrencyAmount
                    .dlyCurrencyCode = .CurrencyCode
                    .dlyCurrencyRate = .CurrencyRate
                    .dlyVoucherType = VoucherTypesEnum.NonCash
                    .dlyVoucherTakenFrom = voucherTakenFrom
                    .dlyValueDate = ValueDate
                    ' Particulars containing 'ATM CASH Withdrawal' have that phrase rewritten to
                    ' name the customer account, so 'ATM CASH Withdrawal 500' for account 1001
                    ' becomes 'ATM CASH With. For A/C:1001 500'. Any other text gets '-1001'
                    ' appended.
                    If .dlyParticulars.Contains("ATM CASH Withdrawal") Then
                        .dlyParticulars = Replace(.dlyParticulars, "ATM CASH Withdrawal", "ATM CASH With. For A/C:" & curAcno)
                    Else
                        .dlyParticulars &= "-" & curAcno.ToString
                    End If

                    .dlySystemGenerated = 1
                End With

                If Proc_InsertDailyTrans_SP(pobjDB, cnMain, tnMain) = False Then
                    Try
                        tnMain.Rollback()
                    Catch errGen As Exception
                    End Try
                    pobjDB.ErrorStr += " Error While Generating ATM Account A/c Entry"
                    Proc_InsertTrans_SP_ARS = False
                    Exit Function
                ElseIf pobjDB.dlyAuto = 0 Then
                    Try
                        tnMain.Rollback()
                    Catch errGen As Exception
                    End Try
                    pobjDB.ErrorStr += " Error While Generating ATM A/c Entry"
                    Proc_InsertTrans_SP_ARS = False
                    Exit Function
                End If
                ' The ATM leg's transaction number is kept as intCreditTrnno for the ACSS log
                ' update. On the other paths, intCreditTrnno keeps whatever value pobjDB already
                ' held.
                pobjDB.intCreditTrnno = pobjDB.dlyAuto
                ' Same two charge legs as on the other paths, written after the ATM account leg
                ' with the reference scroll id and batch.
                If pobjDB.dlyVoucherTakenFrom = VoucherTakenFromEnum.ATM And pobjDB.ATM_PL_Amount <> 0 And pobjDB.ATM_PL_Account_Number <> 0.0 Then
                    With pobjDB
                        .dlyAcno = curAcno
                        .dlyBranchCode = CShort(gBranchCode(curAcno))
                        .dlyTrnDate = CDate(TrnDateObj)
                        .CashierAuto = 0
                        .dlyAuto = 0
                        .dlyTransactionCode = .dlyBranchCode
                        .dlyFundsTrf = 0
                        .dlyCrDr = 6
                        .dlyTrnAmount = .ATM_PL_Amount
                        .dlyScrollID = ArraIntCurrentScrollId
                        .dlyTDBatchNo = ArraIntCurrentTDBatchNumber
                        .dlyFundsTrf = 0
                        .dlyChequeDate = .dlyTrnDate
                        .dlyParticulars = .ATM_PL_Particulars
                    End With
                    If Proc_InsertOfflineTrans_SP(pobjDB, cnMain, tnMain) = False Then
                        Try
                            tnMain.Rollback()
                        Catch errGen As Exception
                        End Try
                        pobjDB.ErrorStr += " Error While Generating Charges in Customer Account"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    ElseIf pobjDB.dlyAuto = 0 Then
                        Try
                            tnMain.Rollback()
                        Catch errGen As Exception
                        End Try
                        pobjDB.ErrorStr += " Error While Generating Charges in Customer Account"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    End If

                    With pobjDB
                        .dlyAcno = .ATM_PL_Account_Number
                        .dlyTrnDate = CDate(TrnDateObj)
                        .CashierAuto = 0
                        .dlyAuto = 0
                        .dlyTransactionCode = .dlyBranchCode
                        .dlyFundsTrf = 0
                        .dlyCrDr = 3
                        .dlyTrnAmount = .ATM_PL_Amount
                        .dlyScrollID = ArraIntCurrentScrollId
                        .dlyTDBatchNo = ArraIntCurrentTDBatchNumber
                        .dlyFundsTrf = 0
                        .dlyChequeDate = .dlyTrnDate
                        .dlyParticulars = .ATM_PL_Particulars & " Customer A/c: " & curAcno.ToString
                    End With
                    If Proc_InsertOfflineTrans_SP(pobjDB, cnMain, tnMain) = False Then
                        Try
                            tnMain.Rollback()
                        Catch errGen As Exception
                        End Try
                        pobjDB.ErrorStr += " Error While Generating Charges in Customer Account"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    ElseIf pobjDB.dlyAuto = 0 Then
                        Try
                            tnMain.Rollback()
                        Catch errGen As Exception
                        End Try
                        pobjDB.ErrorStr += " Error While Generating Charges in Customer Account"
                        Proc_InsertTrans_SP_ARS = False
                        Exit Function
                    End If
                End If
            End If
SkipATMEntries:
            ' pobjDB leaves with the reference leg's keys, whichever leg was written last, and the
            ' side records below use these keys.
            pobjDB.dlyAuto = ArraIntCurrentAuto
            pobjDB.dlyScrollID = ArraIntCurrentScrollId
            pobjDB.dlyTDBatchNo = ArraIntCurrentTDBatchNumber

            ' TTS vouchers save the financial-info record on the same transaction with the
            ' reference batch, scroll id and working date, so it is committed or rolled back
            ' together with the vouchers.
            If voucherTakenFrom = VoucherTakenFromEnum.TTS Then
                objdTrnFinInc.TDBatchNumber = ArraIntCurrentTDBatchNumber
                objdTrnFinInc.ScrollId = ArraIntCurrentScrollId
                objdTrnFinInc.TrnDate = CDate(TrnDateObj)
                objdTrnFinInc.EntryTime = Now
                objdTrnFinInc.InsertUpdate(cnMain, tnMain)
            End If


            If voucherTakenFrom = VoucherTakenFromEnum.CardTrn Then
                ' For card vouchers, the CardTrnDetailFile row whose AutoNo is pCardTrnAuto is
                ' read inside the transaction. It is stamped with the batch, scroll id, date,
                ' status 1, supervisor and authorisation node. If no row matches, nothing is
                ' updated.
                dtHoAcnoHoBranch = OpenDataTable(dbHelper.GetSelectQuery("CardTrnDetailFile") & " Where AutoNo=" & pCardTrnAuto, cnMain, tnMain, "CardTrnDetailFile")

                If (Not IsNothing(dtHoAcnoHoBranch)) Then
                    If (dtHoAcnoHoBranch.Rows.Count > 0) Then
                        dtHoAcnoHoBranch.Rows(0).Item("ScrollID") = pobjDB.dlyScrollID
                        dtHoAcnoHoBranch.Rows(0).Item("TDBatchNumber") = pobjDB.dlyTDBatchNo
                        dtHoAcnoHoBranch.Rows(0).Item("TrnDate") = GetDateForDB(pobjDB.TrnDate)
                        dtHoAcnoHoBranch.Rows(0).Item("Status") = 1
                        dtHoAcnoHoBranch.Rows(0).Item("Supervisor") = pobjDB.dlySupervisor
                        dtHoAcnoHoBranch.Rows(0).Item("AuthoNode") = pobjDB.dlyAuthoNode
                        dtHoAcnoHoBranch.Rows(0).Item("AuthorisedTime") = Now
                        UpdateDataTable(dtHoAcnoHoBranch, True, cnMain, tnMain)
                    End If
                End If
            End If

            ' MOF vouchers also get a TrnSpl row keyed by the reference transaction number, date,
            ' branch and scroll id. Single quotes in the text fields are doubled, and amounts are
            ' written with two decimals, so 12.5 becomes 12.50.
            If pobjDB.MOF.IsVoucherOfMOF Then
                'We must also insert into SPL tables
                strSQL = "insert into TrnSpl (TrnNo, TrnDate, BranchCode, ScrollId, Particulars, Status, MOFParticulars, chequeno, MOFCurrencyCode, MOFAmount, MOFDiffAmt) " & _
                    "values (" & pobjDB.dlyAuto & ", " & _
                    "'" & pobjDB.TrnDate.ToString(SQLDATEFORMAT(False)) & "', " & pobjDB.BranchCode.ToString & ", " & pobjDB.dlyScrollID.ToString & ", '" & Replace(pobjDB.dlyParticulars.ToString.Trim, "'", "''") & "', " & _
                    "0, " & _
                    "'" & Replace(pobjDB.MOF.Particulars, "'", "''") & "', " & pobjDB.MOF.ChequeNo & ", " & _
                    "'" & Replace(pobjDB.dlyCurrencyCode.ToString.Trim, "'", "''") & "', " & pobjDB.MOF.Amount.ToString("#0.00") & ", " & pobjDB.MOF.DiffAmount.ToString("#0.00") & ")"

                ExecuteQuery(strSQL, cnMain, tnMain)
            End If

            'if inserting from ACSS then move entry from log to mainFile
            If pobjDB.ACSSUniqueID <> "" And pobjDB.ACSSUniqueID <> String.Empty Then
                ' A voucher that carries an ACSS unique id sets its dabacsslog row to status 1.
                ' The row also gets the branch, the working date, the batch, the reference
                ' transaction number as drauto and intCreditTrnno as crauto.
                strSQL = "update dabacsslog set status = 1, " & "branchcode = " & pobjDB.BranchCode & ", trndate = '" & _
                    pobjDB.TrnDate.ToString(SQLDATEFORMAT(False)) & "', " & "batchid = " & ArraIntCurrentTDBatchNumber & ", " & _
                    "drauto = " & ArraIntCurrentAuto & ", " & "crauto = " & pobjDB.intCreditTrnno & _
                    " where uniqueid = '" & Replace(pobjDB.ACSSUniqueID.Trim, "'", "''") & "'"
                ExecuteQuery(strSQL, cnMain, tnMain)
            End If

            ' Commits every leg and side record together; blnTrnBegan is cleared so that later
            ' errors skip the rollback.
            tnMain.Commit()
            blnTrnBegan = False
            Proc_InsertTrans_SP_ARS = True

' The offline-mode-1 path and the main path meet here for the optional alert, and both have
' already committed.
SkipHoBranchTransactions:
            ' No alert is raised when offline mode is 2 and IsOfflineToOnline is 1. Otherwise an
            ' alert needs a clearing process type, a source other than CI unless the side is above
            ' 3, an account type above 2 and a transaction type below 26. dlyTrnProcessType holds
            ' the value left by the last leg that set it, so a posting that wrote any inter-branch
            ' HO leg passes the first test.
            If (Val(dtBranchParam.Rows(0).Item("offlinemode").ToString) = 2 And pobjDB.IsOfflineToOnline = 1) Then
            ElseIf pobjDB.dlyTrnProcessType = TransProcessEnum.ClearingTransaction AndAlso _
                   (pobjDB.dlyVoucherTakenFrom <> VoucherTakenFromEnum.CI Or pobjDB.dlyVoucherTakenFrom = VoucherTakenFromEnum.CI And TrnTypeUI > 3) AndAlso _
                   gAccountType(curAcno) > 2 AndAlso intTrnTypeID < 26 Then
                Dim alertDate As Date = Now
                Dim bankShortName As String
                ' A non-empty AlertBankShortName setting is preferred over BankShortName. A
                ' non-blank result gets a '-' prefix, and a missing or blank one becomes an empty
                ' string.
                If Not (IsNothing(ConfigurationManager.AppSettings("AlertBankShortName"))) AndAlso _
                    ConfigurationManager.AppSettings("AlertBankShortName").ToString.Length > 0 Then
                    bankShortName = ConfigurationManager.AppSettings("AlertBankShortName")
                Else
                    bankShortName = ConfigurationManager.AppSettings("BankShortName")
                End If
                If (Not (bankShortName Is Nothing)) AndAlso (bankShortName.Trim.Length > 0) Then
                    bankShortName = "-" & bankShortName
                Else
                    bankShortName = ""
                End If

                ' The alert uses the original account, amount, side, voucher details and
                ' particulars from the snapshot. Any error from queuing it is ignored, and the
                ' vouchers stay committed.
                Try
                    MarkEntryInAlertPoolNewPara(curAcno, pobjDB.DepositNumber, curTrnAmount, TrnTypeUI, pobjDB.TrnDate, pobjDB.dlyEntryNode, pobjDB.dlyOperator, voucherType, ArraIntCurrentTDBatchNumber, intTrnTypeID, voucherTakenFrom, _
                                LngChequeNumber, strParticulars, pobjDB.ATM_CardNo, pobjDB.ATM_ID, pobjDB.ATM_Location, "", pobjDB.dlyAuto, pobjDB.dlyTDBatchNo, 0)
                Catch errGen As Exception
                End Try
            End If

            ' Closes the connection on success; the Finally block repeats the check on every exit.
            cnMain.Close()
        Catch errGen As Exception
            ' An unexpected error sets the result to False and rolls back only while a transaction
            ' is still open. An error from that rollback is discarded, so the original exception
            ' is the one reported.
            Proc_InsertTrans_SP_ARS = False
            If blnTrnBegan Then
                Try
                    tnMain.Rollback()
                Catch errRollback As Exception
                End Try
            End If
            ' The error is rethrown wrapped by LANVOVEXError with this method's name and
            ' g_modName, so on this path the caller gets an exception instead of the False result.
            Throw LANVOVEXError(errGen, "Proc_InsertTrans_SP_ARS", g_modName, True)
        Finally
            ' Runs on every exit, including the early Exit Function returns, and closes the
            ' connection only if it is still open. cnMain is Nothing when the call ended before
            ' cnOpenSP.
            If Not IsNothing(cnMain) AndAlso cnMain.State = ConnectionState.Open Then cnMain.Close()
            cnMain = Nothing
            dtHoAcnoHoBranch = Nothing
            dtBranchParam = Nothing
            objHOAccounts = Nothing
            objBranchHOAccounts = Nothing
        End Try
    End Function
#End Region

End Class
