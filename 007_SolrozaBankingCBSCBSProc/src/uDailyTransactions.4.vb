' Saves one daily-transaction entry through dDailytransactions and then runs every dependent
' ledger update from the same object state. InsertUpdateRecord first settles the defaults: dates,
' the funds-transfer flag, online or offline status and authorisation. It then copies the entry
' into locals. For authorised inserts or coin-transaction updates it may replace the entry with an
' inter-branch contra leg, or emit BCTT charge vouchers and then restore the original fields. Each
' rewrite of the mvar fields is followed by FillRs, and the rsMain row is written once. Only after
' a successful write do the clearing, account, alert-pool, risk-category, passbook, token, PPF and
' loan updates run, in a fixed order.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class uDailyTransactions
    Inherits BusinessCommon

#Region "Data Entry Operations"
    ''' <summary>
    ''' Writes the current transaction in UpdateMode, which defaults to Insert. It returns the value
    ''' left by the last follow-up step that assigned blnReturn. A failed main write raises an error
    ''' instead of returning False. TrnProcessType decides authorisation on insert, and on update it
    ''' decides whether the coin-transaction-only steps run.
    ''' </summary>
    Public Function InsertUpdateRecord(Optional ByRef UpdateMode As DataUpdateEnum = DataUpdateEnum.Insert) As Boolean

        ' blnReturn is overwritten by several follow-up steps, so the value returned is whichever
        ' of them assigned last, not a combined result.
        Dim blnReturn As Boolean
        Dim blnInterBranchInd As Boolean
        Dim blnInterBranchIndBC As Boolean
        Dim intbranchStatus As BranchStatusEnum
        Dim lngBBranch As Integer
        Dim intBaseType As Short
        Dim strCurr As String
        Dim intCrDr As Short
        Dim intDepNo As Short
        Dim intTrnType As Short
        Dim lngVchTaken As Short
        Dim lngVchType As Short
        Dim lngInterODAcType As Integer
        Dim lngInterODAuthorizedNode As Integer
        Dim lngInterODBranchCode As Integer
        Dim intInterODChequeNo As Integer
        Dim lngInterODEnteredNode As Integer
        Dim lngOperator As Integer
        Dim lngInterODSupervisor As Integer
        Dim curCurAmount As Decimal
        Dim curCurRate As Decimal
        Dim curAmount As Decimal
        Dim lngInterODposingAutNo As Integer
        Dim strInterODParticulars As String
        Dim lngInterODAutoNo As Integer
        Dim lngInterODTDBatch As Integer
        Dim lngVchNo As Integer
        Dim InterODChequeDate As Object
        Dim dblInterODAcNo As Double
        Dim dblInterODClAcno As Double
        Dim dblContraAcNo As Double
        Dim curVATAmount As Decimal
        Dim dblBCTTPeriod As Double
        Dim curCumAmount As Decimal
        Dim sngBCTTRatePerThousand As Single
        Dim blnUpdateRiskCategory As Boolean
        Dim blnUpdateRiskCategoryForNonRiskCategories As Boolean
        Dim curHighRiskDebitAmt As Decimal
        Dim curMediumRiskDebitAmt As Decimal
        Dim curLowRiskDebitAmt As Decimal
        Dim curHighRiskCreditAmt As Decimal
        Dim curMediumRiskCreditAmt As Decimal
        Dim curLowRiskCreditAmt As Decimal
        Dim rsAccountM As DataTable
        ' lngRecSplit is a Short loop index over the loan break-up entries, so it can count at
        ' most 32,768 of them.
        Dim lngRecSplit As Short

        Try

            ' A fresh data-access object is created on every call. The inter-branch and BCTT paths
            ' recreate it only if it has been cleared.
            objTrans = New dDailytransactions
            ' An insert always starts a new table, and so does any mode with no row loaded yet.
            ' GetRecord with auto number zero is followed by appending one blank row, which FillRs
            ' later fills. An update with rsMain already loaded keeps its existing row.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then

                rsMain = New DataTable

                GetRecord(BranchCode, CDate(TrnDate), 0, Nothing)


                Dim oDataRow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(oDataRow)

            End If
            ' The account type comes from the class default member indexed by the account number,
            ' and it feeds the funds-transfer check below.
            mvarAcType = Me(mvarAcNo)

            If UpdateMode = DataUpdateEnum.Insert Then

                ' The transaction date falls back to the branch working date when it is null or
                ' not a valid date. The value date then falls back to the transaction date, so
                ' these two steps must stay in this order.
                If Not IsDateNull(mvarTrnDate) Then

                    If Not IsDate(mvarTrnDate) Then mvarTrnDate = FetchWorkingDate(BranchCode)
                Else
                    mvarTrnDate = FetchWorkingDate(BranchCode)
                End If
                If IsDateNull(mvarValueDate) Then mvarValueDate = mvarTrnDate

                mvarEntryTime = Now
                ' OldTrnAmount is zero for a new entry; an update reads it from the stored row
                ' instead.
                OldTrnAmount = 0

                ' Entries from the coin-transaction module skip the funds-transfer check.
                ' Otherwise an account held at another branch sets the flag. Account types 1 and 2
                ' are reset to 0 and set again only when isGLPLInterBranchAc confirms it. Any
                ' other type at this branch keeps whatever flag value it already had.
                If mvarVoucherTakenFrom <> ModuleTypesEnum.CoinTran Then

                    If gBranchCode(mvarAcNo) <> mvarBranchCode Then
                        mvarFundsTrf = 1
                    End If

                    If mvarAcType = 1 Or mvarAcType = 2 Then
                        mvarFundsTrf = 0
                        If isGLPLInterBranchAc(mvarBranchCode, mvarAcNo, 0) Then
                            mvarFundsTrf = 1
                        End If
                    End If
                End If

                ' The entry is offline only when the account's branch is offline and is not this
                ' branch. An offline account at this branch still counts as online.
                If IsAccountBranchOffLine(mvarAcNo) And Not gBranchCode(mvarAcNo) = BranchCode Then
                    intbranchStatus = BranchStatusEnum.BrClose
                Else
                    intbranchStatus = BranchStatusEnum.BrOpen
                End If

                ' The scroll ID assigned here is copied into the snapshot below and passed to the
                ' inter-branch and BCTT generators.
                AssignScrollID()

                If intbranchStatus = BranchStatusEnum.BrClose Then
                    mvarOffLineInd = OffLineIndEnum.OffLine
                Else
                    mvarOffLineInd = OffLineIndEnum.OnLine
                End If

                ' Entry passing leaves the entry unauthorised (0). Self, authorisation and
                ' coin-transaction passing authorise it at once and stamp the time. Any other
                ' process type leaves mvarAuthorised as the caller set it.
                Select Case TrnProcessType
                    Case TransProcessEnum.EntryTransPassing
                        mvarAuthorised = 0

                    Case TransProcessEnum.SelfTransPassing, TransProcessEnum.AuthorisationTransPassing, TransProcessEnum.CoinTran
                        mvarAuthorised = 1
                        mvarAuthorisationTime = Now

                End Select
                ' An authorised insert is recorded in the account's own currency at rate 1, so the
                ' currency amount equals the amount: 2,500 stays 2,500. strCurr is set only on
                ' this path, and the alert-pool check later compares it with the snapshot
                ' currency.
                If mvarAuthorised = 1 Then

                    lngVchType = mvarVoucherType
                    lngVchTaken = mvarVoucherTakenFrom

                    intCrDr = mvarCrDr

                    lngOperator = mvarOperator

                    strCurr = gAcCurrency(mvarAcNo)

                    mvarCurrencyCode = strCurr
                    mvarCurrencyAmount = mvarAmount
                    mvarCurrencyRate = 1

                End If
            Else

                ' A DBNull stored amount counts as zero.
                OldTrnAmount = IIf(IsDBNull(rsMain.Rows(0)("Amount")), 0, rsMain.Rows(0)("Amount"))

            End If

            ' The deposit number is kept only for the Earnings base type; every other base type
            ' posts with deposit number 0.
            intBaseType = Me.gBaseType(mvarAcNo)
            If intBaseType <> BaseTypeEnum.Earnings Then mvarDepositNumber = 0

            FillRs()

            ' From here the entry's fields are copied into locals. The inter-branch and BCTT paths
            ' below overwrite the mvar fields. The BCTT path restores from these copies, and the
            ' alert-pool and risk-category steps read them, so those steps refer to the account as
            ' entered.
            Dim InterODValueDate As Object

            InterODValueDate = mvarTrnDate
            Dim strInterODCurrencyCode As String
            strInterODCurrencyCode = mvarCurrencyCode

            ' The first four digits of the account number are read as its branch code. Account
            ' 10230010000123 gives 1023. The same variable later carries the target branch of an
            ' inter-branch entry.
            lngInterODAcType = Val(Left(mvarAcNo, 4))
            dblInterODAcNo = mvarAcNo
            dblInterODClAcno = mvarAcNo
            lngInterODBranchCode = mvarBranchCode
            lngInterODAutoNo = mvarScrollID
            lngInterODposingAutNo = mvarAuto
            lngVchNo = mvarVoucherNumber
            lngInterODTDBatch = mvarTDBatchNumber
            intTrnType = mvarTrnType
            intDepNo = mvarDepositNumber
            intInterODChequeNo = mvarChequeNumber
            InterODChequeDate = mvarChequeDate
            strInterODParticulars = Trim(mvarParticulars)
            lngInterODSupervisor = mvarSupervisor
            lngInterODEnteredNode = mvarEntryNode
            lngInterODAuthorizedNode = mvarAuthorisationNode

            lngOperator = mvarOperator
            lngVchType = mvarVoucherType
            lngVchTaken = mvarVoucherTakenFrom

            intCrDr = mvarCrDr

            curAmount = mvarAmount

            curCurAmount = mvarCurrencyAmount
            curCurRate = mvarCurrencyRate


            ' Contra and BCTT generation apply only to authorised inserts or to updates under
            ' coin-transaction passing. Every other entry is written as it stands.
            If (UpdateMode = DataUpdateEnum.Insert And mvarAuthorised = 1) Or (UpdateMode = DataUpdateEnum.Update And TrnProcessType = TransProcessEnum.CoinTran) Then


                blnInterBranchInd = False

                ' An account whose first four digits are 9999 is inter-branch only when
                ' isGLPLInterBranchAc reports it, and the target-branch variable is cleared to
                ' zero before that call. Any other account is inter-branch when its first four
                ' digits differ from this branch, such as prefix 2045 at branch 1023.
                If Val(Left(dblInterODAcNo, 4)) = 9999 Then
                    lngInterODAcType = 0
                    blnInterBranchInd = isGLPLInterBranchAc(lngInterODBranchCode, dblInterODAcNo, lngInterODAcType)

                ElseIf Val(Left(dblInterODAcNo, 4)) <> lngInterODBranchCode Then
                    blnInterBranchInd = True

                End If
                ' A banker's cheque issue line with CrDr above 3, reached from BC issue
                ' authorisation, is inter-branch when GetIssueBranch returns a positive branch
                ' other than this one. That issue branch then becomes the target branch.
                If (VoucherType = VoucherTypesEnum.BankersChequeIssue AndAlso CrDr > 3) And blnFromBCIssueAutho Then
                    Dim objPOTrans As New dPayOrderTransactions

                    lngBBranch = objPOTrans.GetIssueBranch(BranchCode, AcNo, TrnDate, ChequeNumber)

                    If lngBBranch > 0 AndAlso BranchCode <> lngBBranch Then
                        blnInterBranchIndBC = True
                    End If

                End If


                If blnInterBranchInd OrElse blnInterBranchIndBC Then
                    If blnInterBranchIndBC Then
                        lngInterODAcType = lngBBranch
                    End If
                    ' The banker's-cheque flag is cleared once used, so only blnInterBranchInd
                    ' reaches the credit-clearing, alert-pool and contra checks later on.
                    blnInterBranchIndBC = False

                    ' GenerateInterBranchTrans receives the original entry and supplies the contra
                    ' account through dblContraAcNo. Only when it returns True is the current
                    ' entry replaced by the contra leg below.
                    If Me.GenerateInterBranchTrans(True, dblInterODAcNo, mvarTrnDate, lngInterODBranchCode, lngInterODAcType, strInterODCurrencyCode, mvarAmount, intCrDr, lngInterODAutoNo, lngInterODTDBatch, strInterODParticulars, lngOperator, lngInterODSupervisor, lngInterODEnteredNode, lngInterODEnteredNode, lngInterODposingAutNo, dblContraAcNo, lngVchType, lngVchTaken, intInterODChequeNo, strInterODCurrencyCode, curCurAmount, curCurRate, intDepNo, 0, intTrnType) Then
                        ' On update, the stored row for the posting auto number is reloaded and
                        ' the entry is forced to authorised. The process type becomes CoinTran,
                        ' which later enables the coin-transaction-only follow-up steps.
                        If UpdateMode = DataUpdateEnum.Update Then
                            'to indiate function to update the existing record
                            GetRecord(lngInterODBranchCode, CDate(mvarTrnDate), lngInterODposingAutNo, Nothing)

                            mvarAuthorised = 1
                            'SET PROCESS TYPE
                            TrnProcessType = TransProcessEnum.CoinTran

                        End If
                        ' From here the mvar fields describe the contra leg: this branch, the
                        ' contra account, no cheque number, the inter-branch transaction type and
                        ' the contra voucher type.
                        mvarBranchCode = lngInterODBranchCode
                        mvarAcNo = dblContraAcNo

                        ' The account type is taken from digits five to seven of the account
                        ' number. For 10230010000123 that is "001", which gives 1.
                        mvarAcType = CShort(mvarAcNo.ToString.Substring(4, 3))

                        mvarDepositNumber = intDepNo

                        mvarChequeDate = InterODChequeDate

                        mvarChequeNumber = 0
                        mvarCrDr = intCrDr
                        mvarTrnType = TransactionTypeEnum.InterBranch

                        mvarVoucherType = VoucherTypesEnum.ContraVoucher
                        mvarVoucherTakenFrom = lngVchTaken
                        mvarOperator = lngOperator
                        mvarSupervisor = lngInterODSupervisor

                        mvarEntryNode = lngInterODEnteredNode
                        mvarAuthorisationNode = lngInterODAuthorizedNode
                        mvarSystemGenerated = 0
                        mvarParticulars = "A/c No: " & dblInterODAcNo & " " & mvarParticulars & " Trn Taken Br:" & lngInterODBranchCode & " Trn To Br:" & lngInterODAcType
                        ' For bank nature 12, the particulars are replaced with the original
                        ' particulars plus an Imprest marker when the two branch codes fall on
                        ' different sides of 5000. A code of exactly 5000 also takes the
                        ' replacement. Branches 1023 and 6010 get the Imprest text, while 1023 and
                        ' 2045 keep the standard text.
                        If getBankNature() = 12 Then
                            If (lngInterODBranchCode < 5000 And lngInterODAcType < 5000) Or (lngInterODBranchCode > 5000 And lngInterODAcType > 5000) Then
                            Else
                                mvarParticulars = strInterODParticulars & " Imprest Trn Taken Br:" & lngInterODBranchCode & " Trn To Br:" & lngInterODAcType
                            End If
                        End If
                        ' Two suffixes are appended: "+ CS" for CrDr 1 or 4, otherwise " + TR",
                        ' and then " + D" for CrDr below 4, otherwise " + C". CrDr 4 therefore
                        ' ends in "+ CS + C", and CrDr 2 ends in " + TR + D".
                        If intCrDr = 1 Or intCrDr = 4 Then
                            mvarParticulars = mvarParticulars & "+ CS"
                        Else
                            mvarParticulars = mvarParticulars & " + TR"
                        End If
                        If intCrDr < 4 Then
                            mvarParticulars = mvarParticulars & " + D"
                        Else
                            mvarParticulars = mvarParticulars & " + C"
                        End If


                        ' For an insert, the contra leg goes into a freshly loaded table with one
                        ' blank row. For an update, it reuses the row reloaded above. FillRs then
                        ' copies the rewritten fields into that row.
                        If objTrans Is Nothing Then objTrans = New dDailytransactions
                        If UpdateMode = DataUpdateEnum.Insert Then
                            rsMain = objTrans.GetRecord(mvarBranchCode, CDate(mvarTrnDate), 0, "", Nothing)

                            Dim oDataRow As DataRow = rsMain.NewRow
                            rsMain.Rows.Add(oDataRow)
                        End If
                        FillRs()

                    End If
                End If

                'code for BCTT EST  entries
                If Not IsCalledFromBCTTTransactions And intCrDr = TransactionNatureEnum.Debit Then

                    Dim objBCTTPara As New dBCTTParameters

                    ' The period, cumulative amount and rate-per-thousand locals given to
                    ' GetBCCTCharges are the same ones handed to GenerateBCTTVouchers. A zero
                    ' charge skips the vouchers entirely.
                    curVATAmount = objBCTTPara.GetBCCTCharges(mvarAcNo, mvarDepositNumber, mvarAmount, dblBCTTPeriod, curCumAmount, sngBCTTRatePerThousand)

                    objBCTTPara = Nothing

                    If curVATAmount <> 0 Then

                        If GenerateBCTTVouchers(True, mvarAcNo, mvarTrnDate, _
                        mvarCurrencyCode, curVATAmount, _
                        mvarCrDr, mvarScrollID, _
                        mvarTDBatchNumber, mvarParticulars, _
                        mvarOperator, mvarSupervisor, mvarEntryNode, _
                        mvarAuthorisationNode, mvarAuto, _
                        mvarVoucherType, mvarVoucherTakenFrom, _
                        dblBCTTPeriod, curCumAmount, sngBCTTRatePerThousand) Then

                            ' On update, the stored row is reloaded by the snapshot branch and
                            ' posting auto number, and the entry is forced to authorised under
                            ' CoinTran, as on the inter-branch path.
                            If UpdateMode = DataUpdateEnum.Update Then
                                'to indiate function to update the existing record
                                GetRecord(lngInterODBranchCode, CDate(mvarTrnDate), lngInterODposingAutNo, Nothing)
                                mvarAuthorised = 1
                                'SET PROCESS TYPE
                                TrnProcessType = TransProcessEnum.CoinTran
                            End If
                            ' Every field the inter-branch path may have rewritten is restored
                            ' from the snapshot, including the account, cheque number, transaction
                            ' and voucher types, currency, particulars, scroll ID and batch. The
                            ' row written next is therefore the entry as keyed, not the contra
                            ' leg.
                            mvarTrnDate = InterODValueDate

                            mvarBranchCode = lngInterODBranchCode
                            mvarAcNo = dblInterODAcNo
                            mvarAcType = CShort(mvarAcNo.ToString.Substring(4, 3))

                            mvarDepositNumber = intDepNo

                            mvarChequeDate = InterODChequeDate
                            mvarChequeNumber = intInterODChequeNo

                            mvarCrDr = intCrDr
                            mvarAmount = curAmount
                            mvarCurrencyAmount = curCurAmount
                            mvarTrnType = intTrnType
                            mvarVoucherType = lngVchType
                            mvarVoucherTakenFrom = lngVchTaken
                            mvarOperator = lngOperator

                            mvarSupervisor = lngInterODSupervisor
                            mvarEntryNode = lngInterODEnteredNode
                            mvarAuthorisationNode = lngInterODAuthorizedNode
                            mvarCurrencyCode = strInterODCurrencyCode
                            mvarParticulars = strInterODParticulars

                            mvarScrollID = lngInterODAutoNo
                            mvarTDBatchNumber = lngInterODTDBatch

                            If objTrans Is Nothing Then objTrans = New dDailytransactions
                            If UpdateMode = DataUpdateEnum.Insert Then
                                rsMain = objTrans.GetRecord(mvarBranchCode, CDate(mvarTrnDate), 0, "", Nothing)

                                Dim oDataRow As DataRow = rsMain.NewRow
                                rsMain.Rows.Add(oDataRow)
                            End If
                            FillRs()

                        End If
                    End If
                End If
            End If

            ' This is the single write of rsMain. Everything before it only prepares its row, and
            ' none of the follow-up updates below runs unless it succeeds.
            blnReturn = objTrans.InsertUpdateRecord(rsMain)

            If blnReturn = False Then
                Err.Raise(vbObjectError + 1001, g_modName, "Data Update Failed")
            Else
                ' All follow-up steps run after FillProperties.
                FillProperties()

                ' FreeFurnSupervision entries stop after the main write and return True. Every
                ' other type runs the follow-up updates in the order below.
                If TrnType <> TransactionTypeEnum.FreeFurnSupervision Then
                    blnReturn = True

                    ' Credit clearing receives the entered account only when blnInterBranchInd is
                    ' set and that account is nonzero; otherwise it receives 0.
                    If blnInterBranchInd AndAlso dblInterODAcNo <> 0 Then
                        UpdateCreditClearing(UpdateMode, dblInterODAcNo)
                    Else
                        UpdateCreditClearing(UpdateMode, 0)
                    End If
                    UpdateDebitCash(UpdateMode)
                    UpdateDebitClearing(UpdateMode)
                    UpdateDebitTransfer(UpdateMode)
                    UpdateRemitDetails(UpdateMode)
                    UpdateGovtDetails(UpdateMode)
                    UpdateUtilityDetails(UpdateMode)
                    UpdateHOTransactions(UpdateMode)
                    UpdateMTTT_Transactions(UpdateMode)
                    UpdateIBITDetails(UpdateMode, 0)
                    UpdateLockerDetails(UpdateMode)
                    UpdateOthPayDetails(UpdateMode)
                    UpdatePassingTrnIndicators(UpdateMode)
                    UpdateLoanIntDetails(UpdateMode)

                    ' The base type is read again because mvarAcNo may now hold a different
                    ' account from the one read earlier, and later steps branch on it.
                    mvarBaseType = gBaseType(mvarAcNo)

                    UpdatePointerTransactions(UpdateMode)

                    ' For loan recovery, the account's clear balance is stored before
                    ' UpdateAccounts runs, with negative balances floored at zero: -2,500 becomes
                    ' 0, while 4,000 is kept.
                    If VoucherType = VoucherTypesEnum.LoanRecovery Then
                        Dim objAcc As New bAccounts()
                        If objAcc.GetRecordAll(Me.mvarAcNo, Nothing, 0, 0) Then
                            mvarClearBalanceForLoanDisb = objAcc.AccountMaster.ClearBalance
                            If mvarClearBalanceForLoanDisb < 0 Then
                                mvarClearBalanceForLoanDisb = 0
                            End If
                        End If
                        objAcc = Nothing
                    End If

                    ' UpdateAccounts replaces the running result, and later steps may replace it
                    ' again.
                    blnReturn = UpdateAccounts(UpdateMode)
                    ' Alert-pool marking needs either an authorised insert that is not
                    ' inter-branch and whose account currency matches the snapshot currency, or an
                    ' update under CoinTran.
                    If (UpdateMode = DataUpdateEnum.Insert AndAlso mvarAuthorised = 1 AndAlso Not blnInterBranchInd AndAlso strCurr = strInterODCurrencyCode) Or (UpdateMode = DataUpdateEnum.Update And TrnProcessType = TransProcessEnum.CoinTran) Then
                        ' Self passing and account types 1 and 2 are excluded, and CrDr 2 never
                        ' qualifies. An entry qualifies with CrDr 1, 4 or 5, or with one of the
                        ' listed module or transaction-type codes. Because And binds tighter than
                        ' Or, type 15 counts only with CrDr below 4: type 15 with CrDr 3
                        ' qualifies, but with CrDr 6 it needs another match.
                        If TrnProcessType <> TransProcessEnum.SelfTransPassing AndAlso (Not Me(dblInterODAcNo) = 1 And Not Me(dblInterODAcNo) = 2 And Not intCrDr = 2 And (intCrDr = 1 Or intCrDr = 4 Or intCrDr = 5 Or (lngVchTaken = 26 Or lngVchTaken = 31 Or lngVchTaken = 19 Or intTrnType = 8 Or intTrnType = 10 Or intTrnType = 15 And intCrDr < 4 Or intTrnType = 21 Or lngVchTaken = 1043 Or lngVchTaken = 1008 Or lngVchTaken = 1039 Or lngVchTaken = 1041 Or lngVchTaken = 201 Or lngVchTaken = 1042 Or lngVchTaken = 1093))) Then
                            ' The node passed is the authorising node, or the entering node when
                            ' that is 0. The user passed is the supervisor, or the operator when
                            ' the supervisor is 0.
                            objTrans.MarkEntryInAlertPoolNewPara(dblInterODAcNo, intDepNo, mvarAmount, intCrDr, mvarTrnDate, IIf(lngInterODAuthorizedNode = 0, lngInterODEnteredNode, lngInterODAuthorizedNode), IIf(lngInterODSupervisor = 0, lngOperator, lngInterODSupervisor), lngVchType, mvarTDBatchNumber, intTrnType, lngVchTaken, intInterODChequeNo, strInterODParticulars, 0, "", "", mVarRTGSMsg, lngInterODposingAutNo, lngInterODTDBatch, 0)
                        End If
                    End If
                    ' The first risk-category pass runs only for bank natures 19 and 15, for
                    ' voucher types other than 1038, and under the same authorised-insert or
                    ' CoinTran-update condition. It can only raise a category, never lower it.
                    If lngVchType <> 1038 AndAlso (getBankNature() = 19 Or getBankNature() = 15) AndAlso ((UpdateMode = DataUpdateEnum.Insert And mvarAuthorised = 1) Or (UpdateMode = DataUpdateEnum.Update And TrnProcessType = TransProcessEnum.CoinTran)) Then

                        Dim objRiskPara As New bRiskCategoryParameters
                        Dim objAccount As dAccountMaster
                        Dim lobjRiskHistory As bRiskCategoryHistory
                        Dim dtRisk As DataTable
                        Dim curTodaysDebitAmt As Decimal

                        ' Parameters are looked up by the account's currency with base type 0.
                        ' When none are found, no category is changed.
                        If objRiskPara.GetRecord(gAcCurrency(dblInterODAcNo), 0) Then

                            objAccount = New dAccountMaster
                            dtRisk = objAccount.GetRecord(dblInterODAcNo, "")

                            If dtRisk.Rows.Count > 0 Then

                                lobjRiskHistory = New bRiskCategoryHistory

                                lobjRiskHistory.AcNo = dblInterODAcNo
                                lobjRiskHistory.OldDrRiskCategory = Val(dtRisk.Rows(0).Item("Riskcategory").ToString)
                                lobjRiskHistory.NewDrRiskCategory = Val(dtRisk.Rows(0).Item("Riskcategory").ToString)
                                lobjRiskHistory.DrTurnOver = Val(dtRisk.Rows(0).Item("DrMonthlyTurnOver").ToString)
                                lobjRiskHistory.OldCrRiskCategory = Val(dtRisk.Rows(0).Item("RiskCategoryCr").ToString)
                                lobjRiskHistory.NewCrRiskCategory = Val(dtRisk.Rows(0).Item("RiskCategoryCr").ToString)
                                lobjRiskHistory.CrTurnOver = Val(dtRisk.Rows(0).Item("CrMonthlyTurnOver").ToString)
                                lobjRiskHistory.ChangeBy = 1
                                lobjRiskHistory.DailyAuto = Auto_Renamed
                                lobjRiskHistory.EntryOpr = lngOperator
                                lobjRiskHistory.EntryNode = lngInterODEnteredNode
                                lobjRiskHistory.EntryDate = TrnDate
                                lobjRiskHistory.EntryTime = Now

                                ' On the debit side, stored monthly debit turnover plus today's
                                ' debit total is tested against the high, medium and low amounts
                                ' in that order. A level is assigned only if the current category
                                ' is below it. With category 1, turnover 80,000, today 30,000,
                                ' high 200,000 and medium 100,000, the total of 110,000 misses
                                ' high but exceeds medium, so the category becomes 2.
                                If CrDr >= TransactionNatureEnum.Debit Then

                                    curTodaysDebitAmt = objAccount.GetTodaysDebitTotal(dblInterODAcNo)

                                    If Val(dtRisk.Rows(0).Item("Riskcategory").ToString) < 3 And Val(dtRisk.Rows(0).Item("DrMonthlyTurnOver").ToString) + curTodaysDebitAmt > objRiskPara.DrHighRiskAmount Then
                                        lobjRiskHistory.NewDrRiskCategory = 3
                                        lobjRiskHistory.DrTurnOver = Val(dtRisk.Rows(0).Item("DrMonthlyTurnOver").ToString) + curTodaysDebitAmt
                                        blnUpdateRiskCategory = True

                                    ElseIf Val(dtRisk.Rows(0).Item("Riskcategory").ToString) < 2 And Val(dtRisk.Rows(0).Item("DrMonthlyTurnOver").ToString) + curTodaysDebitAmt > objRiskPara.DrMediumRiskAmount Then
                                        lobjRiskHistory.NewDrRiskCategory = 2
                                        lobjRiskHistory.DrTurnOver = Val(dtRisk.Rows(0).Item("DrMonthlyTurnOver").ToString) + curTodaysDebitAmt
                                        blnUpdateRiskCategory = True

                                    ElseIf Val(dtRisk.Rows(0).Item("Riskcategory").ToString) < 1 And Val(dtRisk.Rows(0).Item("DrMonthlyTurnOver").ToString) + curTodaysDebitAmt > objRiskPara.DrLowRiskAmount Then
                                        lobjRiskHistory.NewDrRiskCategory = 1
                                        lobjRiskHistory.DrTurnOver = Val(dtRisk.Rows(0).Item("DrMonthlyTurnOver").ToString) + curTodaysDebitAmt
                                        blnUpdateRiskCategory = True
                                    End If
                                End If

                                ' The credit side works the same way with the credit category,
                                ' monthly credit turnover and today's credit total. Here the local
                                ' named for debits holds the credit total. Each side runs only
                                ' when CrDr passes its own comparison.
                                If CrDr <= TransactionNatureEnum.Transfer Then
                                    curTodaysDebitAmt = New dAccountMaster().GetTodaysCreditTotal(dblInterODAcNo)

                                    If Val(dtRisk.Rows(0).Item("RiskCategoryCr").ToString) < 3 And Val(dtRisk.Rows(0).Item("CrMonthlyTurnOver").ToString) + curTodaysDebitAmt > objRiskPara.CrHighRiskAmount Then
                                        lobjRiskHistory.NewCrRiskCategory = 3
                                        lobjRiskHistory.CrTurnOver = Val(dtRisk.Rows(0).Item("CrMonthlyTurnOver").ToString) + curTodaysDebitAmt
                                        blnUpdateRiskCategory = True

                                    ElseIf Val(dtRisk.Rows(0).Item("RiskCategoryCr").ToString) < 2 And Val(dtRisk.Rows(0).Item("CrMonthlyTurnOver").ToString) + curTodaysDebitAmt > objRiskPara.CrMediumRiskAmount Then
                                        lobjRiskHistory.NewCrRiskCategory = 2
                                        lobjRiskHistory.CrTurnOver = Val(dtRisk.Rows(0).Item("CrMonthlyTurnOver").ToString) + curTodaysDebitAmt
                                        blnUpdateRiskCategory = True

                                    ElseIf Val(dtRisk.Rows(0).Item("RiskCategoryCr").ToString) < 1 And Val(dtRisk.Rows(0).Item("CrMonthlyTurnOver").ToString) + curTodaysDebitAmt > objRiskPara.CrLowRiskAmount Then
                                        lobjRiskHistory.NewCrRiskCategory = 1
                                        lobjRiskHistory.CrTurnOver = Val(dtRisk.Rows(0).Item("CrMonthlyTurnOver").ToString) + curTodaysDebitAmt
                                        blnUpdateRiskCategory = True
                                    End If
                                End If

                                ' The history row is written first. The account master's two
                                ' categories are saved only if that insert succeeds, and when
                                ' neither category changed, nothing is written.
                                If blnUpdateRiskCategory Then
                                    If lobjRiskHistory.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                        dtRisk.Rows(0)("RiskCategory") = lobjRiskHistory.NewDrRiskCategory
                                        dtRisk.Rows(0)("RiskCategoryCr") = lobjRiskHistory.NewCrRiskCategory
                                        objAccount.InsertUpdateRecord(dtRisk)
                                    End If
                                End If
                            End If
                        End If

                        objRiskPara = Nothing
                        lobjRiskHistory = Nothing
                        objAccount = Nothing
                        ' dtRisk is still Nothing when no parameters were found, hence the check
                        ' before emptying and disposing it.
                        If Not dtRisk Is Nothing Then
                            dtRisk.Rows.Clear()
                            dtRisk.Clear()
                            dtRisk.Dispose()
                            dtRisk = Nothing
                        End If
                    End If

                    ' The second risk-category pass is switched on by a bank parameter. It applies
                    ' to account types above 2 and voucher types other than 1038, for authorised
                    ' inserts or for updates under CoinTran or authorisation passing. Any
                    ' exception inside it is caught and ignored, so it never fails the posting.
                    Dim objBnk As New bBankParameters
                    Try


                        If objBnk.CheckChangeRiskCategory Then
                            If Me(dblInterODAcNo) > 2 AndAlso lngVchType <> 1038 Then

                                If (UpdateMode = DataUpdateEnum.Insert And mvarAuthorised = 1) Or (UpdateMode = DataUpdateEnum.Update And (TrnProcessType = TransProcessEnum.CoinTran OrElse TrnProcessType = TransProcessEnum.AuthorisationTransPassing)) Then

                                    Dim objAccount As New dAccounts
                                    Dim rsAccount As New DataTable
                                    Dim objRiskPara As New bRiskCategoryParameters
                                    Dim objAccountM As dAccountMaster
                                    Dim lobjRiskHistory As bRiskCategoryHistory
                                    Dim curTodaysDebitAmt As Decimal

                                    rsAccount = objAccount.GetRecord(dblInterODAcNo, "")
                                    ' With no account row, the pass ends here and no category
                                    ' changes.
                                    If rsAccount.Rows.Count = 0 Then Exit Try


                                    ' Unlike the first pass, parameters here are keyed by the
                                    ' account's currency and its own base type.
                                    If objRiskPara.GetRecord(rsAccount.Rows(0).Item("Currencycode"), rsAccount.Rows(0).Item("basetype")) Then

                                        objAccountM = New dAccountMaster
                                        rsAccountM = objAccountM.GetRecord(dblInterODAcNo, "")

                                        If rsAccountM.Rows.Count > 0 Then

                                            lobjRiskHistory = New bRiskCategoryHistory


                                            lobjRiskHistory.AcNo = dblInterODAcNo
                                            lobjRiskHistory.OldDrRiskCategory = Val(rsAccountM.Rows(0).Item("Riskcategory").ToString)
                                            lobjRiskHistory.NewDrRiskCategory = Val(rsAccountM.Rows(0).Item("Riskcategory").ToString)
                                            lobjRiskHistory.DrTurnOver = Val(rsAccountM.Rows(0).Item("DrTurnOver").ToString)
                                            lobjRiskHistory.OldCrRiskCategory = Val(rsAccountM.Rows(0).Item("RiskCategoryCr").ToString)
                                            lobjRiskHistory.NewCrRiskCategory = Val(rsAccountM.Rows(0).Item("RiskCategoryCr").ToString)
                                            lobjRiskHistory.CrTurnOver = Val(rsAccountM.Rows(0).Item("CrTurnOver").ToString)
                                            lobjRiskHistory.ChangeBy = 1
                                            lobjRiskHistory.DailyAuto = Auto_Renamed
                                            lobjRiskHistory.EntryOpr = lngOperator
                                            lobjRiskHistory.EntryNode = lngInterODEnteredNode
                                            lobjRiskHistory.EntryDate = TrnDate
                                            lobjRiskHistory.EntryTime = Now

                                            ' Raldeza uses the parameter amounts as they stand
                                            ' for every base type. Otherwise, NRI accounts scale
                                            ' them by the total limit on the transaction date: a
                                            ' limit of 500,000 with a factor of 0.8 gives
                                            ' 400,000. Any other base type uses them as flat
                                            ' amounts.
                                            If _BankNature <> BankNatureEnum.Raldeza_Bank AndAlso rsAccount.Rows(0).Item("basetype") = BaseTypeEnum.NRIs Then
                                                Dim LimitAmount As Decimal = 0
                                                Dim ObjLimitAccount As New dLimitAccount()
                                                LimitAmount = ObjLimitAccount.getAcTotalLimit(dblInterODAcNo, CDate(mvarTrnDate), False)

                                                curHighRiskDebitAmt = LimitAmount * objRiskPara.DrHighRiskAmount
                                                curMediumRiskDebitAmt = LimitAmount * objRiskPara.DrMediumRiskAmount
                                                curLowRiskDebitAmt = LimitAmount * objRiskPara.DrLowRiskAmount


                                                curHighRiskCreditAmt = LimitAmount * objRiskPara.CrHighRiskAmount
                                                curMediumRiskCreditAmt = LimitAmount * objRiskPara.CrMediumRiskAmount
                                                curLowRiskCreditAmt = LimitAmount * objRiskPara.CrLowRiskAmount
                                            Else
                                                curHighRiskDebitAmt = objRiskPara.DrHighRiskAmount
                                                curMediumRiskDebitAmt = objRiskPara.DrMediumRiskAmount
                                                curLowRiskDebitAmt = objRiskPara.DrLowRiskAmount
                                                curHighRiskCreditAmt = objRiskPara.CrHighRiskAmount
                                                curMediumRiskCreditAmt = objRiskPara.CrMediumRiskAmount
                                                curLowRiskCreditAmt = objRiskPara.CrLowRiskAmount
                                            End If

                                            ' Under authorisation passing, the debit category is
                                            ' recomputed from scratch against all three thresholds
                                            ' and can drop as far as 0. It is saved only when it
                                            ' differs from the stored category: stored 2, with
                                            ' turnover plus today at 50,000 and a low threshold of
                                            ' 60,000, gives 0, which is saved. Under other process
                                            ' types the category can only rise, as in the first
                                            ' pass.
                                            If CrDr >= TransactionNatureEnum.Debit Then
                                                curTodaysDebitAmt = objAccountM.GetTodaysDebitTotal(dblInterODAcNo)

                                                If TrnProcessType = TransProcessEnum.AuthorisationTransPassing Then

                                                    If Val(rsAccountM.Rows(0).Item("DrTurnOver").ToString) + curTodaysDebitAmt > curHighRiskDebitAmt Then
                                                        lobjRiskHistory.NewDrRiskCategory = 3
                                                        lobjRiskHistory.DrTurnOver = Val(rsAccountM.Rows(0).Item("DrTurnOver").ToString) + curTodaysDebitAmt

                                                    ElseIf Val(rsAccountM.Rows(0).Item("DrTurnOver").ToString) + curTodaysDebitAmt > curMediumRiskDebitAmt Then
                                                        lobjRiskHistory.NewDrRiskCategory = 2
                                                        lobjRiskHistory.DrTurnOver = Val(rsAccountM.Rows(0).Item("DrTurnOver").ToString) + curTodaysDebitAmt

                                                    ElseIf Val(rsAccountM.Rows(0).Item("DrTurnOver").ToString) + curTodaysDebitAmt > curLowRiskDebitAmt Then
                                                        lobjRiskHistory.NewDrRiskCategory = 1
                                                        lobjRiskHistory.DrTurnOver = Val(rsAccountM.Rows(0).Item("DrTurnOver").ToString) + curTodaysDebitAmt

                                                    Else

                                                        lobjRiskHistory.NewDrRiskCategory = 0
                                                        lobjRiskHistory.DrTurnOver = Val(rsAccountM.Rows(0).Item("DrTurnOver").ToString) + curTodaysDebitAmt

                                                    End If

                                                    If lobjRiskHistory.NewDrRiskCategory <> basGen.GetIntegerValue(rsAccountM.Rows(0).Item("RiskCategory")) Then

                                                        blnUpdateRiskCategoryForNonRiskCategories = True

                                                    End If

                                                Else

                                                    If Val(rsAccountM.Rows(0).Item("Riskcategory").ToString) < 3 And Val(rsAccountM.Rows(0).Item("DrTurnOver").ToString) + curTodaysDebitAmt > curHighRiskDebitAmt Then
                                                        lobjRiskHistory.NewDrRiskCategory = 3
                                                        lobjRiskHistory.DrTurnOver = Val(rsAccountM.Rows(0).Item("DrTurnOver").ToString) + curTodaysDebitAmt
                                                        blnUpdateRiskCategoryForNonRiskCategories = True
                                                    ElseIf Val(rsAccountM.Rows(0).Item("Riskcategory").ToString) < 2 And Val(rsAccountM.Rows(0).Item("DrTurnOver").ToString) + curTodaysDebitAmt > curMediumRiskDebitAmt Then
                                                        lobjRiskHistory.NewDrRiskCategory = 2
                                                        lobjRiskHistory.DrTurnOver = Val(rsAccountM.Rows(0).Item("DrTurnOver").ToString) + curTodaysDebitAmt
                                                        blnUpdateRiskCategoryForNonRiskCategories = True
                                                    ElseIf Val(rsAccountM.Rows(0).Item("Riskcategory").ToString) < 1 And Val(rsAccountM.Rows(0).Item("DrTurnOver").ToString) + curTodaysDebitAmt > curLowRiskDebitAmt Then
                                                        lobjRiskHistory.NewDrRiskCategory = 1
                                                        lobjRiskHistory.DrTurnOver = Val(rsAccountM.Rows(0).Item("DrTurnOver").ToString) + curTodaysDebitAmt
                                                        blnUpdateRiskCategoryForNonRiskCategories = True
                                                    End If
                                                End If
                                            End If

                                            ' The credit side mirrors the debit logic, using the
                                            ' credit thresholds and today's credit total.
                                            If CrDr <= TransactionNatureEnum.Transfer Then
                                                curTodaysDebitAmt = New dAccountMaster().GetTodaysCreditTotal(dblInterODAcNo)

                                                If TrnProcessType = TransProcessEnum.AuthorisationTransPassing Then

                                                    If Val(rsAccountM.Rows(0).Item("CrTurnOver").ToString) + curTodaysDebitAmt > curHighRiskCreditAmt Then
                                                        lobjRiskHistory.NewCrRiskCategory = 3
                                                        lobjRiskHistory.CrTurnOver = Val(rsAccountM.Rows(0).Item("CrTurnOver").ToString) + curTodaysDebitAmt
                                                    ElseIf Val(rsAccountM.Rows(0).Item("CrTurnOver").ToString) + curTodaysDebitAmt > curMediumRiskCreditAmt Then
                                                        lobjRiskHistory.NewCrRiskCategory = 2
                                                        lobjRiskHistory.CrTurnOver = Val(rsAccountM.Rows(0).Item("CrTurnOver").ToString) + curTodaysDebitAmt
                                                    ElseIf Val(rsAccountM.Rows(0).Item("CrTurnOver").ToString) + curTodaysDebitAmt > curLowRiskCreditAmt Then
                                                        lobjRiskHistory.NewCrRiskCategory = 1
                                                        lobjRiskHistory.CrTurnOver = Val(rsAccountM.Rows(0).Item("CrTurnOver").ToString) + curTodaysDebitAmt
                                                    Else

                                                        lobjRiskHistory.NewCrRiskCategory = 0
                                                        lobjRiskHistory.CrTurnOver = Val(rsAccountM.Rows(0).Item("CrTurnOver").ToString) + curTodaysDebitAmt

                                                    End If

                                                    If lobjRiskHistory.NewCrRiskCategory <> basGen.GetIntegerValue(rsAccountM.Rows(0).Item("RiskCategoryCr")) Then

                                                        blnUpdateRiskCategoryForNonRiskCategories = True

                                                    End If

                                                Else
                                                    If Val(rsAccountM.Rows(0).Item("RiskCategoryCr").ToString) < 3 And Val(rsAccountM.Rows(0).Item("CrTurnOver").ToString) + curTodaysDebitAmt > curHighRiskCreditAmt Then
                                                        lobjRiskHistory.NewCrRiskCategory = 3
                                                        lobjRiskHistory.CrTurnOver = Val(rsAccountM.Rows(0).Item("CrTurnOver").ToString) + curTodaysDebitAmt
                                                        blnUpdateRiskCategoryForNonRiskCategories = True
                                                    ElseIf Val(rsAccountM.Rows(0).Item("RiskCategoryCr").ToString) < 2 And Val(rsAccountM.Rows(0).Item("CrTurnOver").ToString) + curTodaysDebitAmt > curMediumRiskCreditAmt Then
                                                        lobjRiskHistory.NewCrRiskCategory = 2
                                                        lobjRiskHistory.CrTurnOver = Val(rsAccountM.Rows(0).Item("CrTurnOver").ToString) + curTodaysDebitAmt
                                                        blnUpdateRiskCategoryForNonRiskCategories = True
                                                    ElseIf Val(rsAccountM.Rows(0).Item("RiskCategoryCr").ToString) < 1 And Val(rsAccountM.Rows(0).Item("CrTurnOver").ToString) + curTodaysDebitAmt > curLowRiskCreditAmt Then
                                                        lobjRiskHistory.NewCrRiskCategory = 1
                                                        lobjRiskHistory.CrTurnOver = Val(rsAccountM.Rows(0).Item("CrTurnOver").ToString) + curTodaysDebitAmt
                                                        blnUpdateRiskCategoryForNonRiskCategories = True
                                                    End If
                                                End If
                                            End If

                                            ' As before, the account master categories change only
                                            ' after the history insert succeeds.
                                            If blnUpdateRiskCategoryForNonRiskCategories Then
                                                If lobjRiskHistory.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                                    rsAccountM.Rows(0)("RiskCategory") = lobjRiskHistory.NewDrRiskCategory
                                                    rsAccountM.Rows(0)("RiskCategoryCr") = lobjRiskHistory.NewCrRiskCategory
                                                    objAccountM.InsertUpdateRecord(rsAccountM)
                                                End If
                                            End If

                                            ' For one bank nature, the customer's risk category is
                                            ' also refreshed from this account and its customer
                                            ' number.
                                            If _BankNature = BankNatureEnum.Lanremex Then
                                                objAccount.UpdateCustomerRiskCategory(dblInterODAcNo, Val(rsAccount.Rows(0).Item("CustomerNumber").ToString))
                                            End If

                                        End If
                                    End If

                                    objRiskPara = Nothing
                                    lobjRiskHistory = Nothing
                                    objAccountM = Nothing
                                    objAccount = Nothing
                                    If Not rsAccountM Is Nothing Then
                                        rsAccountM.Rows.Clear()
                                        rsAccountM.Clear()
                                        rsAccountM.Dispose()
                                        rsAccountM = Nothing
                                    End If
                                    If Not rsAccount Is Nothing Then
                                        rsAccount.Rows.Clear()
                                        rsAccount.Clear()
                                        rsAccount.Dispose()
                                        rsAccount = Nothing
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    ' Passbook lines are added for non-asset accounts with transaction types below
                    ' FDIXO, under coin-transaction or self passing, when the branch, account type
                    ' and currency allow passbook printing.
                    If Not mvarBaseType = BaseTypeEnum.Assets And mvarTrnType < TransactionTypeEnum.FDIXO And (TrnProcessType = TransProcessEnum.CoinTran Or TrnProcessType = TransProcessEnum.SelfTransPassing) Then

                        If IsPassbookPrintingAllow(mvarBranchCode, mvarAcType, mvarCurrencyCode) Then

                            blnReturn = objTrans.InsertEntryInTrnPassBook(mvarAcNo, mvarDepositNumber, mvarBranchCode, CDate(mvarTrnDate), mvarAuto)

                        End If
                    End If

                    ' Demand-draft debits mark the draft paid only under coin-transaction passing.
                    If CrDr >= TransactionNatureEnum.Debit And mvarVoucherType = VoucherTypesEnum.DemandDraft And TrnProcessType = TransProcessEnum.CoinTran Then
                        blnReturn = objTrans.InsertEntryInDDPaid(mvarBranchCode, CDate(mvarTrnDate), mvarAuto, mvarAmount)
                    End If

                    ' A debit carrying a token releases it under coin-transaction passing only
                    ' when the branch has no live cashier window. With a live window, the release
                    ' happens under authorisation passing when DenominationFlag is 0.
                    If Me.mvarCrDr = TransactionNatureEnum.Debit And Not Me.mvarTokenID = "" And (TrnProcessType = TransProcessEnum.CoinTran) Then

                        If LiveCashierWindow(mvarBranchCode) = False Then
                            blnReturn = objTrans.ReleaseToken(Me.mvarBranchCode, Me.mvarTokenID)
                        End If

                    End If

                    'code to release the token in case of cash withdrawal in live window of branch
                    If Me.mvarCrDr = TransactionNatureEnum.Debit And Not Me.mvarTokenID = "" And (TrnProcessType = TransProcessEnum.AuthorisationTransPassing) And Me.DenominationFlag = 0 Then

                        blnReturn = objTrans.ReleaseToken(Me.mvarBranchCode, Me.mvarTokenID)

                    End If

                    ' Other-services entries set their other-payment status to 1 only under
                    ' coin-transaction passing.
                    If mvarVoucherTakenFrom = ModuleTypesEnum.OtherServices And TrnProcessType = TransProcessEnum.CoinTran Then
                        blnReturn = objTrans.UpdateOtherPaymentStatus(mvarBranchCode, CDate(mvarTrnDate), mvarAuto, 1)
                    End If

                    ' PPF details are updated only for credit-side PPF entries, with CrDr below
                    ' Debit, under coin-transaction passing.
                    If (mvarVoucherType = VoucherTypesEnum.PPFDepositIssue Or mvarVoucherType = VoucherTypesEnum.PPFDeposit Or mvarVoucherType = VoucherTypesEnum.PPFDDDepositIssue) And mvarCrDr < TransactionNatureEnum.Debit And TrnProcessType = TransProcessEnum.CoinTran Then
                        blnReturn = objTrans.UpdatePPFDetails(mvarBranchCode, mvarAcNo, mvarAmount, 0, 0, mvarCrDr, mvarVoucherType, CDate(mvarTrnDate))
                    End If


                    ' For asset accounts, forward interest cheques are updated in both the
                    ' transaction and deposit master tables only under these conditions: a
                    ' monthly-income GL, CrDr above Transfer, a nonzero cheque number, an update
                    ' under CoinTran and account type 1.
                    If mvarBaseType = BaseTypeEnum.Assets Then

                        Dim objAc As New bAccounts

                        If objAc.GetRecordAll(mvarAcNo, Nothing, 0, 0) Then

                            If objAc.GLPL.IsMonthlyIncomeGL = YesNoEnum.Yes And mvarCrDr > TransactionNatureEnum.Transfer And Not mvarChequeNumber = 0 And UpdateMode = DataUpdateEnum.Update And TrnProcessType = TransProcessEnum.CoinTran And Me(mvarAcNo) = 1 Then

                                objTrans.updateForwardintChqDetails(CDate(mvarTrnDate), mvarAcNo, mvarChequeNumber, mvarSupervisor)

                                objTrans.updateDepositMasterForFwdIntChq(CDate(mvarTrnDate), mvarAcNo, mvarChequeNumber, mvarSupervisor)

                            End If

                        End If
                        objAc = Nothing

                    End If

                    If mvarBaseType = BaseTypeEnum.LoanAccounts And TrnProcessType = TransProcessEnum.CoinTran Then

                        ' Loan transaction updates cover disbursement, recovery and mortgage
                        ' disbursement vouchers. Withdrawal reversals are excluded here and
                        ' handled by the step below.
                        If (mvarVoucherType = VoucherTypesEnum.LoanDisbursementVoucher Or _
                                mvarVoucherType = VoucherTypesEnum.LoanRecovery Or _
                                mvarVoucherType = VoucherTypesEnum.LoanDisbursementMortgage) And Not mvarTrnType = TransactionTypeEnum.Loan_Amout_withdrawal_Reversal Then
                            'TRANSACTIONS NOT NEEDED TO BE UPDATED IF LOAN ACTRANSFER CREDIT SIDE TRNS BASE TYPE IS L THROUGH D/T SCREEN

                            If Not mvarLoanBreakUpDetails = "" And mvarVoucherType = VoucherTypesEnum.LoanDisbursementVoucher Then
                                Dim ArrVar 'Split Assetdata with |
                                Dim arrAccSplit 'Split Data for Primary key

                                ' The trailing "|" is trimmed so that Split does not produce an
                                ' empty last entry.
                                mvarLoanBreakUpDetails = mvarLoanBreakUpDetails.ToString.TrimEnd("|"c)

                                ArrVar = Split(mvarLoanBreakUpDetails, "|")
                                'ArrVar(0) contains total Interest and other charges amount with their gl,account no,auto no,and more details
                                For lngRecSplit = 0 To UBound(ArrVar)
                                    ' Each entry holds six "^"-separated fields: auto number,
                                    ' account, charges, penal, interest and principal. The first
                                    ' entry matching this auto number and account, or the original
                                    ' auto number with funds transfer set, supplies the amounts.
                                    ' "1050^10230010000123^10^5^200^1000" at auto 1050 gives
                                    ' charges 10, penal 5, interest 200 and principal 1000. With
                                    ' no match, the previous values stay.
                                    arrAccSplit = Split(ArrVar(lngRecSplit), "^") 'AccountUpdation()and MovePurchaseToFile() splitted by ^
                                    'primary key checking:
                                    '1.Scroll Auto,2.Account No.,3.Gl Auto
                                    If ((Auto_Renamed = Val(arrAccSplit(0)) And AcNo = Val(arrAccSplit(1))) Or (Val(arrAccSplit(0)) = OrgAutoNo And FundsTrf = 1 And AcNo = Val(arrAccSplit(1)))) Then
                                        mvarLoanRecCharges = Val(arrAccSplit(2))
                                        mvarLoanRecPenal = Val(arrAccSplit(3))
                                        mvarLoanRecInterest = Val(arrAccSplit(4))
                                        mvarLoanRecPrinciple = Val(arrAccSplit(5))
                                        Exit For
                                    End If
                                Next
                            End If
                            ' UpdateLoanTrnFromAutho runs whether or not any break-up entry
                            ' matched.
                            blnReturn = UpdateLoanTrnFromAutho()

                        End If
                    End If

                    ' Withdrawal reversals on loan accounts are updated only when the entry is
                    ' online and under coin-transaction passing.
                    If mvarBaseType = BaseTypeEnum.LoanAccounts And mvarTrnType = TransactionTypeEnum.Loan_Amout_withdrawal_Reversal And Not mvarOffLineInd = OffLineIndEnum.OffLine And TrnProcessType = TransProcessEnum.CoinTran Then
                        blnReturn = UpdateLoanRevTransactionsFromAutho()
                    End If

                End If
            End If
            ' objTrans is released on the success path only. A raised error leaves it set, and the
            ' next call replaces it anyway.
            objTrans = Nothing
            InsertUpdateRecord = blnReturn
            Exit Function

        Catch exp As Exception
            ' Every exception, including error 1001, is rethrown wrapped by LANVOVEXError with
            ' this method's name.
            Throw basGen.LANVOVEXError(exp, "InsertUpdateRecord", g_modName)

        End Try

    End Function
#End Region
End Class
