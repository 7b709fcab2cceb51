' Posts the balancing inter-branch vouchers for a transaction taken at one branch on an account
' hosted at another, plus an optional pointer commission. GenerateInterBranchTrans asks
' dBranchHOAccounts whether the account belongs to the head-office branch or the transaction
' branch is the head office, and picks one of two posting paths from that answer. Both paths fill
' the shared mvar* fields and TrnProcessType, then call InsertUpdateRecord once per leg. Each
' insert stores whatever the shared fields hold at that moment, so a leg reuses every value the
' previous leg left unless it reassigns it. The order of assignments before each insert therefore
' decides what gets posted. GeneratePointerCommEntry uses the same fields, so calling it between
' legs changes what later legs inherit.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bDailyTransactions
    Inherits BusinessCommon

#Region "Inter Branch Transaction"

    ''' <summary>
    ''' Generate Interbranch transaction
    ''' </summary>
    ''' <param name="pIsAuthorised">Interbranch transaction is authorised or not</param>
    ''' <param name="pAcno">Account number of interbranch transaction</param>
    ''' <param name="pTrnDate">Trn date of interbranch transaction</param>
    ''' <param name="pTrnHostBr">Trn host branch of interbranch transaction</param>
    ''' <param name="pAcHostBr">Acc host branch of interbranch transaction</param>
    ''' <param name="pAcCurrencyCode">Account currency of interbranch transaction</param>
    ''' <param name="pAmount">Voucher amount of interbranch transaction</param>
    ''' <param name="pintOrgCrDr">CrDr type of interbranch transaction</param>
    ''' <param name="plgScrollID">Scroll ID</param>
    ''' <param name="pTDBatchNo">TD Batch Number</param>
    ''' <param name="pParticulars">Narration of interbranch transaction</param>
    ''' <param name="pOpr">Mvar operator</param>
    ''' <param name="pSpr">Mvar manager</param>
    ''' <param name="pEntryNode">Mvar entry node</param>
    ''' <param name="pAuthoNode">Mvar authorisaed node</param>
    ''' <param name="plgOrgAutoNo">Auto number of original transaction</param>
    ''' <param name="poutTrnHOBrAcno">out HO branch account number</param>
    ''' <param name="pOrgVchType">Voucher type</param>
    ''' <param name="pOrgVchTakenFrom">Module Type Taken from </param>
    ''' <param name="pChequeNumber">Cheque number of interbranch transaction</param>
    ''' <param name="pTrnCCyCode">Transaction currency</param>
    ''' <param name="pdcCCyAmt">currency amount</param>
    ''' <param name="pdcConvRate">Currency rate</param>
    ''' <param name="pdcOrgVoucherAmount">Original Voucher Amount</param>
    ''' <param name="pOrgTrnType">Original transaction type</param>
    ''' <returns>True or False based on process</returns>
    Private Function GenerateInterBranchTrans(ByVal pIsAuthorised As Boolean, ByVal pAcno As Double, ByVal pTrnDate As Object,
                                              ByVal pTrnHostBr As Integer, ByVal pAcHostBr As Integer, ByVal pAcCurrencyCode As String,
                                              ByVal pAmount As Decimal, ByVal pintOrgCrDr As Short, ByVal plgScrollID As Integer,
                                              ByVal pTDBatchNo As Integer, ByVal pParticulars As String, ByVal pOpr As Integer,
                                              ByVal pSpr As Integer, ByVal pEntryNode As Integer, ByVal pAuthoNode As Integer,
                                              ByVal plgOrgAutoNo As Double, ByRef poutTrnHOBrAcno As Double, ByVal pOrgVchType As Integer,
                                              ByVal pOrgVchTakenFrom As Integer, ByVal pChequeNumber As Integer, ByVal pTrnCCyCode As String,
                                              ByVal pdcCCyAmt As Decimal, ByVal pdcConvRate As Decimal,
                                              Optional ByVal pdcOrgVoucherAmount As Decimal = 0D, Optional ByVal pOrgTrnType As Short = 0) As Boolean
        ' Replaced by a new instance inside the Try. All branch, HO-account and branch-type
        ' lookups in this method go through this object.
        Dim mcBranchHOAccounts As New dBranchHOAccounts
        Dim blnIsHOBranch As Boolean
        ' These four account numbers and intAcBranchCode are passed into
        ' GetBranchHOAccountsForInterBranch and read after it returns. They start at zero, and the
        ' > 0 checks below treat zero as "no such account".
        Dim lngTrnHOAcNo As Double
        Dim lngAcHOAcNo As Double
        Dim lngTrnBranchHOAcNo As Double
        Dim lngAcBranchHOAcNo As Double
        Dim intAcBranchCode As Integer
        Dim blnIsHOTrn As Boolean
        Dim objTrnSpl As bTrnSpl = Nothing
        Dim mvarPtrCommission As Decimal
        Dim intOrgCrDr As Short
        Dim blnAcHOInterbranchExists As Boolean

        Dim rstParts As Object
        Dim lngPtrCommAc As Double
        Dim blnIsHOBranchAcNo As Boolean

        ' Stays False in the HO path. It is only set from the lookup result in the ordinary path.
        blnAcHOInterbranchExists = False

        Try
            mcBranchHOAccounts = New dBranchHOAccounts

            ''''''''''''''''''''''''''''''''Based on transaction taken A/c' HO branch account number and for ac of HO branch
            If _BankNature = BankNatureEnum.Specialised OrElse _BankNature = BankNatureEnum.CoOperativeBank Then
                ' Only Specialised and CoOperativeBank natures check whether the account itself is
                ' a head-office account. For every other nature this flag is False, so only a
                ' head-office transaction branch can select the HO path.
                blnIsHOBranchAcNo = mcBranchHOAccounts.IsAcnoOfHObranch(pAcno)
            Else
                blnIsHOBranchAcNo = False
            End If
            ' The transaction branch counts as head office only when GetBranchType reports
            ' HeadOffice for pTrnHostBr.
            If mcBranchHOAccounts.GetBranchType(pTrnHostBr) = BranchTypeEnum.HeadOffice Then
                blnIsHOTrn = True
            Else
                blnIsHOTrn = False
            End If
            ' HO path: the account is a head-office account, or the transaction was taken at head
            ' office. Otherwise the ordinary inter-branch path in the Else block is used.
            If blnIsHOBranchAcNo OrElse blnIsHOTrn Then
                ' Mode 1 lookup. Its return value gates the whole HO path, so a False result posts
                ' nothing and the method still returns True.
                If mcBranchHOAccounts.GetBranchHOAccountsForInterBranch(1, pTrnHostBr, pAcHostBr, pTrnCCyCode, lngTrnHOAcNo, lngTrnBranchHOAcNo, lngAcHOAcNo, lngAcBranchHOAcNo, intAcBranchCode) Then
                    ' AndAlso binds tighter than OrElse, so this reads (HO account number > 0 and
                    ' the account is an HO account) or (transaction HO account > 0 and the branch
                    ' is HO). When both flags are True, only one of the two numbers needs to be
                    ' positive. Even so, the branch below always takes the HO-account case.
                    If lngAcHOAcNo > 0 AndAlso blnIsHOBranchAcNo <> False OrElse (lngTrnHOAcNo > 0 AndAlso blnIsHOTrn) Then
                        ''If a/c'No and HO branch A/C'No are avaialable
                        If blnIsHOBranchAcNo Then
                            ' HO-account case: the first leg goes to the account-side HO account
                            ' in the branch returned by the lookup. The transaction-side HO
                            ' account is handed back to the caller.
                            poutTrnHOBrAcno = lngTrnHOAcNo
                            mvarAcNo = lngAcHOAcNo
                            mvarBranchCode = intAcBranchCode
                        ElseIf blnIsHOTrn Then
                            ' Head-office transaction case: the account numbers are used the other
                            ' way round. The first leg posts to the transaction branch's HO
                            ' account in the account's host branch, and the account branch's HO
                            ' account is returned to the caller.
                            mvarAcNo = lngTrnBranchHOAcNo
                            poutTrnHOBrAcno = lngAcBranchHOAcNo
                            mvarBranchCode = pAcHostBr
                        End If

                        mvarTrnDate = pTrnDate
                        mvarAmount = pAmount

                        ''If transaction is taken from another branch, then inserting Interbranch transaction in this branch
                        mvarTrnType = TransactionTypeEnum.Transfer

                        ' The Transfer type set just above is always replaced here. Co-operative
                        ' banks post PayAgainstLoan for demand-loan cash pay or receipt modules,
                        ' and every other case posts Receivable.
                        If _BankNature = BankNatureEnum.CoOperativeBank And (pOrgVchTakenFrom = ModuleTypesEnum.CashPay_DemandLoan OrElse pOrgVchTakenFrom = ModuleTypesEnum.CashReceipt_DemandLoan) Then
                            'Payment against demand loan
                            mvarTrnType = TransactionTypeEnum.PayAgainstLoan
                        Else
                            mvarTrnType = CType(TransactionTypeEnum.Receivable, TransactionTypeEnum)
                        End If

                        ' Example: pAcno 1234, pParticulars "Rent" and pTrnHostBr 7 give "A/c No:
                        ' 1234 Rent Trn Taken Br:7". The nature suffixes and " Trn To Br:" plus
                        ' the account branch are then appended.
                        mvarParticulars = "A/c No: " & pAcno & " " & pParticulars & " Trn Taken Br:" & pTrnHostBr
                        ' This suffix test reads the local intOrgCrDr, not the pintOrgCrDr
                        ' parameter. Cash or Debit appends "+ CS" with no leading space; any other
                        ' value appends " + TR".
                        If intOrgCrDr = TransactionNatureEnum.Cash OrElse intOrgCrDr = TransactionNatureEnum.Debit Then
                            mvarParticulars = mvarParticulars & "+ CS"
                        Else
                            mvarParticulars = mvarParticulars & " + TR"
                        End If
                        ' Nature values below 4 append " + D" and values of 4 and above append " +
                        ' C". So 3 gives D and 4 gives C.
                        If intOrgCrDr < 4 Then
                            mvarParticulars = mvarParticulars & " + D"
                        Else
                            mvarParticulars = mvarParticulars & " + C"
                        End If
                        mvarParticulars = mvarParticulars & " Trn To Br:" & pAcHostBr
                        ' The first leg is always a journal credit voucher. It keeps the original
                        ' module so the entry can be traced back to its source.
                        mvarVoucherType = VoucherTypesEnum.JournalVoucherCredit
                        mvarVoucherTakenFrom = CType(pOrgVchTakenFrom, ModuleTypesEnum)

                        ' Maps the original nature to its contra for the HO-side leg: Cash and
                        ' Credit become Transfer, Debit and Transfer become Credit, CashSettlement
                        ' becomes Transfer, and TransferSettlement becomes Credit. Any other value
                        ' is posted unchanged.
                        mvarCrDr = CType(pintOrgCrDr, TransactionNatureEnum)
                        If pintOrgCrDr = TransactionNatureEnum.Cash OrElse pintOrgCrDr = TransactionNatureEnum.Credit Then
                            mvarCrDr = TransactionNatureEnum.Transfer
                        ElseIf pintOrgCrDr = TransactionNatureEnum.Debit OrElse pintOrgCrDr = TransactionNatureEnum.Transfer Then
                            mvarCrDr = TransactionNatureEnum.Credit
                        ElseIf pintOrgCrDr = TransactionNatureEnum.CashSettlement Then
                            mvarCrDr = TransactionNatureEnum.Transfer
                        ElseIf pintOrgCrDr = TransactionNatureEnum.TransferSettlement Then
                            mvarCrDr = TransactionNatureEnum.Credit
                        End If
                        ' Keeps the contra nature so the second leg can be put on the opposite
                        ' side with the < 4 test further down.
                        intOrgCrDr = mvarCrDr

                        If pAcCurrencyCode <> pTrnCCyCode Then
                        Else
                            ' The scroll id is assigned only when the account and transaction
                            ' currencies match. Otherwise mvarScrollID keeps the value it already
                            ' holds.
                            mvarScrollID = plgScrollID
                            ''inserting as separate trn just to avoid tfr pair
                            If pintOrgCrDr = TransactionNatureEnum.Cash OrElse pintOrgCrDr = TransactionNatureEnum.Debit OrElse
                               pintOrgCrDr = TransactionNatureEnum.CashSettlement OrElse pintOrgCrDr = TransactionNatureEnum.TransferSettlement Then
                                ' Cash, Debit and both settlement natures get scroll 0, so this
                                ' leg is not grouped with the original scroll.
                                mvarScrollID = 0
                            End If
                        End If

                        mvarTDBatchNumber = pTDBatchNo

                        ' Starts as an unauthorised front-desk entry. pIsAuthorised switches it to
                        ' authorised with AcceptNewTransaction processing.
                        mvarSystemGenerated = 0
                        mvarStatus = 0
                        mvarAuthorised = 0
                        TrnProcessType = TransProcessEnum.FrontDays
                        If pIsAuthorised Then
                            mvarSystemGenerated = 1
                            mvarAuthorised = 1
                            TrnProcessType = TransProcessEnum.AcceptNewTransaction
                        End If
                        ' The currency amount equals pAmount on this leg. The currency rate is not
                        ' set in this path, so it keeps its current value until the cross-currency
                        ' branch of the second leg.
                        mvarCurrencyCode = pTrnCCyCode
                        mvarCurrencyAmount = pAmount

                        mvarOperator = pOpr
                        mvarSupervisor = pSpr
                        mvarEntryNode = CShort(pEntryNode)
                        mvarAuthorisationNode = CShort(pAuthoNode)
                        mvarFundsTrf = 1
                        ' The transaction branch is carried as the transaction code on every leg
                        ' this method posts.
                        mvarTransactionCode = pTrnHostBr
                        mvarChequeNumber = 0
                        ' Set to 1 regardless of pIsAuthorised, so the value chosen above only
                        ' matters when this line is changed.
                        mvarSystemGenerated = 1
                        ' The account leg is posted only if the HO leg insert succeeds. A False
                        ' result skips it without raising an error.
                        If InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord) Then
                            '''''HO Branch Account
                            mvarBranchCode = pAcHostBr
                            ' The second leg posts to the customer's own account in its host
                            ' branch. It keeps the operator and supervisor already set for the
                            ' first leg.
                            mvarAcNo = pAcno
                            ''not to change as same as oper, spr
                            If pOrgTrnType <> 0 AndAlso (pOrgTrnType = TransactionTypeEnum.WithConv OrElse pOrgTrnType = TransactionTypeEnum.TD_Interest OrElse
                                pOrgTrnType = TransactionTypeEnum.ReverseWithConv) Then
                                ' WithConv, TD_Interest and ReverseWithConv originals keep their
                                ' transaction type on the account leg. Every other type, including
                                ' zero, posts as Transfer.
                                mvarTrnType = CType(pOrgTrnType, TransactionTypeEnum)
                            Else
                                mvarTrnType = TransactionTypeEnum.Transfer
                            End If

                            ' Checked after the type above, so a co-operative demand-loan module
                            ' always ends as PayAgainstLoan.
                            If _BankNature = BankNatureEnum.CoOperativeBank And (pOrgVchTakenFrom = ModuleTypesEnum.CashPay_DemandLoan OrElse pOrgVchTakenFrom = ModuleTypesEnum.CashReceipt_DemandLoan) Then
                                'Payment against demand loan
                                mvarTrnType = TransactionTypeEnum.PayAgainstLoan
                            End If

                            ' The account leg carries the original voucher type, unlike the first
                            ' leg's fixed journal credit.
                            mvarVoucherType = CType(pOrgVchType, VoucherTypesEnum)
                            mvarVoucherTakenFrom = CType(pOrgVchTakenFrom, ModuleTypesEnum)
                            ' Uses the mapped contra nature from the first leg. Below 4 posts
                            ' Transfer, otherwise Credit, which places this leg opposite the HO
                            ' leg.
                            If intOrgCrDr < 4 Then
                                mvarCrDr = TransactionNatureEnum.Transfer
                            Else
                                mvarCrDr = TransactionNatureEnum.Credit
                            End If
                            mvarTransactionCode = pTrnHostBr
                            ' Only cash settlements raised by the cash settlement day-end module
                            ' are processed as PrintSettlements. Otherwise the process type set
                            ' for the first leg carries over.
                            If pintOrgCrDr = TransactionNatureEnum.CashSettlement AndAlso pOrgVchTakenFrom = ModuleTypesEnum.CashSettlement_DayEnd Then
                                TrnProcessType = TransProcessEnum.PrintSettlements
                            End If
                            ' For cross-currency postings the account leg uses the original
                            ' voucher amount with the caller's converted currency amount and rate.
                            ' Same-currency postings reuse pAmount and the first leg's currency
                            ' fields.
                            If pAcCurrencyCode <> pTrnCCyCode Then
                                '''''Account and Transaction currency code is different then insert original transaction amount and convert to account currency
                                mvarAmount = pdcOrgVoucherAmount
                                mvarCurrencyAmount = pdcCCyAmt
                                mvarCurrencyRate = pdcConvRate
                            End If

                            ' Same as the cash settlement rule, but for transfer settlements from
                            ' the transfer settlement day-end module.
                            If pintOrgCrDr = TransactionNatureEnum.TransferSettlement AndAlso pOrgVchTakenFrom = ModuleTypesEnum.TransferSettlement_DayEnd Then
                                TrnProcessType = TransProcessEnum.PrintSettlements
                            End If

                            mvarSystemGenerated = 1
                            ' The result of the account-leg insert is not checked. The HO path
                            ' ends here either way.
                            Call InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                        End If

                    End If
                End If
            Else
                ''If HO branch account of transaction taken A/C' is not an HO branch A/C
                If pOrgVchTakenFrom = ModuleTypesEnum.FAToA_c Then
                    ''inter branch imprest of TrnHostBr :transaction branch & acHostbr:is a/c's host branch
                    blnAcHOInterbranchExists = mcBranchHOAccounts.GetBranchHOAccountsForInterBranch(2, pTrnHostBr, pAcHostBr, pTrnCCyCode, lngTrnHOAcNo, lngTrnBranchHOAcNo, lngAcHOAcNo, lngAcBranchHOAcNo, intAcBranchCode)
                Else
                    ' Only FAToA_c vouchers use lookup mode 2. Every other module uses mode 1, the
                    ' same mode as the HO path.
                    blnAcHOInterbranchExists = mcBranchHOAccounts.GetBranchHOAccountsForInterBranch(1, pTrnHostBr, pAcHostBr, pTrnCCyCode, lngTrnHOAcNo, lngTrnBranchHOAcNo, lngAcHOAcNo, lngAcBranchHOAcNo, intAcBranchCode)
                End If

                ' Without a successful lookup, the ordinary path posts nothing and the method
                ' still returns True.
                If blnAcHOInterbranchExists Then
                    ''If inter branch a/c's and HO branch A/c's are avaialable
                    If pTrnHostBr = intAcBranchCode Then
                        ' True when the branch code returned by the lookup is the transaction
                        ' branch itself. For the co-operative, primary urban and primary
                        ' agricultural natures, this chooses which HO account takes the first leg.
                        blnIsHOBranch = True
                    Else
                        blnIsHOBranch = False
                    End If
                    ''generating interbranch trn & ptr commission entries.
                    If lngTrnHOAcNo > 0 And lngTrnBranchHOAcNo > 0 Then
                        poutTrnHOBrAcno = lngTrnHOAcNo
                        mvarTrnDate = pTrnDate
                        mvarBranchCode = pAcHostBr
                        ' For these three natures, a transaction at the looked-up branch posts to
                        ' the account branch's HO account and any other branch posts to the
                        ' transaction branch's HO account. All other natures always use the
                        ' transaction branch's HO account.
                        If _BankNature = BankNatureEnum.CoOperativeBank OrElse _BankNature = BankNatureEnum.PrimaryUrbanInstitution OrElse _BankNature = BankNatureEnum.PrimaryAgric_Dev_Bank Then
                            If blnIsHOBranch Then
                                mvarAcNo = lngAcBranchHOAcNo
                            Else
                                mvarAcNo = lngTrnBranchHOAcNo
                            End If
                        Else
                            mvarAcNo = lngTrnBranchHOAcNo
                        End If
                        mvarAmount = pAmount
                        ''taking imprest
                        mvarTrnType = TransactionTypeEnum.Transfer
                        If _BankNature = BankNatureEnum.CoOperativeBank And (pOrgVchTakenFrom = ModuleTypesEnum.CashPay_DemandLoan OrElse pOrgVchTakenFrom = ModuleTypesEnum.CashReceipt_DemandLoan) Then
                            'Payment against demand loan
                            mvarTrnType = TransactionTypeEnum.PayAgainstLoan
                        Else
                            ' Same rule as in the HO path. The Transfer set just before is
                            ' replaced by PayAgainstLoan for co-operative demand-loan modules and
                            ' by Receivable otherwise.
                            mvarTrnType = CType(TransactionTypeEnum.Receivable, TransactionTypeEnum)
                        End If

                        mvarParticulars = "A/c No: " & pAcno & " " & pParticulars
                        mvarParticulars = mvarParticulars & " Trn Taken Br:" & pTrnHostBr & " Trn To Br:" & pAcHostBr
                        If _BankNature = BankNatureEnum.PrimaryAgric_Dev_Bank Then
                            ' For PrimaryAgric_Dev_Bank, two branches on the same side of 5000
                            ' keep the narration built above. Example: branches 4100 and 5200 get
                            ' "Rent Imprest Trn Taken Br:4100 Trn To Br:5200" without the "A/c
                            ' No:" prefix. A branch numbered exactly 5000 always takes the imprest
                            ' narration.
                            If (pTrnHostBr < 5000 AndAlso pAcHostBr < 5000) OrElse
                               (pTrnHostBr > 5000 AndAlso pAcHostBr > 5000) Then
                                'no condn
                            Else
                                mvarParticulars = pParticulars & " Imprest Trn Taken Br:" & pTrnHostBr & " Trn To Br:" & pAcHostBr
                            End If
                        End If
                        ' The same CS/TR and D/C suffix rules as in the HO path are applied here
                        ' to the local intOrgCrDr.
                        If intOrgCrDr = TransactionNatureEnum.Cash OrElse intOrgCrDr = TransactionNatureEnum.Debit Then
                            mvarParticulars = mvarParticulars & "+ CS"
                        Else
                            mvarParticulars = mvarParticulars & " + TR"
                        End If
                        If intOrgCrDr < 4 Then
                            mvarParticulars = mvarParticulars & " + D"
                        Else
                            mvarParticulars = mvarParticulars & " + C"
                        End If
                        mvarVoucherType = VoucherTypesEnum.JournalVoucherCredit
                        mvarVoucherTakenFrom = CType(pOrgVchTakenFrom, ModuleTypesEnum)

                        ' Only Cash/Credit (to Transfer) and Debit/Transfer (to Credit) are
                        ' remapped here. Settlement natures keep their original value in this
                        ' path.
                        If pintOrgCrDr = TransactionNatureEnum.Cash OrElse pintOrgCrDr = TransactionNatureEnum.Credit Then
                            mvarCrDr = TransactionNatureEnum.Transfer
                        ElseIf pintOrgCrDr = TransactionNatureEnum.Debit OrElse pintOrgCrDr = TransactionNatureEnum.Transfer Then
                            mvarCrDr = TransactionNatureEnum.Credit
                        End If
                        intOrgCrDr = mvarCrDr

                        ' Same scroll rule as the HO path. The scroll is copied only for matching
                        ' currencies, and cash, debit and settlement natures are zeroed.
                        If pAcCurrencyCode <> pTrnCCyCode Then
                        Else
                            mvarScrollID = plgScrollID
                            ''inserting as separate trn just to avoid tfr pair
                            If pintOrgCrDr = TransactionNatureEnum.Cash OrElse pintOrgCrDr = TransactionNatureEnum.Debit OrElse
                               pintOrgCrDr = TransactionNatureEnum.CashSettlement OrElse pintOrgCrDr = TransactionNatureEnum.TransferSettlement Then
                                mvarScrollID = 0
                            End If
                        End If

                        mvarTDBatchNumber = pTDBatchNo

                        mvarSystemGenerated = 0
                        mvarStatus = 0
                        mvarAuthorised = 0
                        TrnProcessType = TransProcessEnum.FrontDays
                        ' Unlike the HO path, an authorised entry does not set SystemGenerated
                        ' here. It is forced to 1 just before the insert anyway.
                        If pIsAuthorised Then
                            mvarAuthorised = 1
                            TrnProcessType = TransProcessEnum.AcceptNewTransaction
                        End If
                        mvarCurrencyCode = pTrnCCyCode
                        mvarCurrencyAmount = pAmount

                        ' The HO leg of the ordinary path always posts at rate 1 in the
                        ' transaction currency.
                        mvarCurrencyRate = 1

                        mvarOperator = pOpr
                        ' With no supervisor given (pSpr is 0), the operator is recorded as
                        ' supervisor too.
                        mvarSupervisor = IIf(pSpr = 0, pOpr, pSpr)
                        mvarEntryNode = CShort(pEntryNode)
                        mvarAuthorisationNode = CShort(pAuthoNode)
                        mvarFundsTrf = 1
                        ' An FAToA_c imprest HO leg is posted as Payable. This overrides the
                        ' Receivable or PayAgainstLoan type chosen above.
                        If pOrgVchTakenFrom = ModuleTypesEnum.FAToA_c Then
                            mvarTrnType = TransactionTypeEnum.Payable
                        End If
                        mvarTransactionCode = pTrnHostBr
                        mvarChequeNumber = 0
                        mvarSystemGenerated = 1
                        ' The account leg, commission and return legs are all posted only if this
                        ' HO leg insert succeeds.
                        If InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord) Then
                            '''''HO Branch Account
                            mvarBranchCode = pAcHostBr
                            mvarAcNo = pAcno
                            '''''not to change as same as oper, spr
                            If pOrgTrnType <> 0 AndAlso (pOrgTrnType = TransactionTypeEnum.WithConv OrElse pOrgTrnType = TransactionTypeEnum.TD_Interest OrElse
                               pOrgTrnType = TransactionTypeEnum.ReverseWithConv) Then
                                mvarTrnType = CType(pOrgTrnType, TransactionTypeEnum)
                            Else
                                mvarTrnType = TransactionTypeEnum.Transfer
                            End If

                            If _BankNature = BankNatureEnum.CoOperativeBank And (pOrgVchTakenFrom = ModuleTypesEnum.CashPay_DemandLoan OrElse pOrgVchTakenFrom = ModuleTypesEnum.CashReceipt_DemandLoan) Then
                                'Payment against demand loan
                                mvarTrnType = TransactionTypeEnum.PayAgainstLoan
                            End If

                            mvarFundsTrf = 1
                            mvarTransactionCode = pTrnHostBr
                            mvarVoucherType = CType(pOrgVchType, VoucherTypesEnum)
                            mvarVoucherTakenFrom = CType(pOrgVchTakenFrom, ModuleTypesEnum)
                            If intOrgCrDr < 4 Then
                                mvarCrDr = TransactionNatureEnum.Transfer
                            Else
                                mvarCrDr = TransactionNatureEnum.Credit
                            End If
                            ''not to change as same as oper,spr
                            If pOrgVchTakenFrom = ModuleTypesEnum.FAToA_c Then
                                ' Checked after the demand-loan override, so FAToA_c always posts
                                ' the account leg as Payable.
                                mvarTrnType = TransactionTypeEnum.Payable
                            End If
                            mvarChequeNumber = 0
                            ' The original cheque number is carried only when this class's default
                            ' member returns more than 2 for the account. Otherwise the account
                            ' leg has cheque 0.
                            If Me(mvarAcNo) > 2 Then
                                mvarChequeNumber = pChequeNumber
                            End If
                            blnCheckForCrossCCy = False
                            mvarCurrencyCode = pTrnCCyCode
                            mvarCurrencyAmount = pdcCCyAmt
                            mvarCurrencyRate = pdcConvRate
                            ' The original voucher amount replaces pAmount only when both the
                            ' branches differ and the currencies differ after trimming and
                            ' upper-casing. For example, "inr " and "INR" count as the same
                            ' currency.
                            If Not (pTrnHostBr = pAcHostBr _
                                    OrElse pAcCurrencyCode.Trim.ToUpper = pTrnCCyCode.Trim.ToUpper) Then
                                '''''Interbranch transaction with cross currency
                                '''''first inserting with original account amount.
                                '''''finally record is fully updated in  GenerateAccountCurrencyEntry
                                mvarAmount = pdcOrgVoucherAmount
                            End If
                            ' The account leg is the only leg in the ordinary path posted with
                            ' SystemGenerated 0.
                            mvarSystemGenerated = 0
                            ''''''''''''''''''con proc
                            ''fetch Ptr commission of original trn from ParticularSeperate
                            If (pOrgVchType = 1039 OrElse pOrgVchType = 1040) AndAlso plgOrgAutoNo > 0 Then
                                PointerTrans = New bPointerTransactions
                                objTrnSpl = New bTrnSpl
                                If objTrnSpl.GetRecord(plgOrgAutoNo, pTrnDate, pTrnHostBr, Nothing) Then
                                    If pintOrgCrDr = TransactionNatureEnum.Cash Then
                                        PointerTrans.Particulars = pParticulars
                                        ' The particulars are split on "|". Apart from the
                                        ' beneficiary at index 0, fields are read by offset from
                                        ' the end, and the last field itself is never read. With
                                        ' exactly 16 fields (UBound 15), the remitter name also
                                        ' comes from index 0.
                                        rstParts = Split(objTrnSpl.Particulars, "|")
                                        ' The offsets below reach UBound - 15, so they are read
                                        ' only when there are at least 16 fields.
                                        If UBound(rstParts) >= 15 Then
                                            PointerTrans.BeneficiaryName = rstParts(0)
                                            ' Val returns 0 for a non-numeric field, and a zero
                                            ' commission skips the commission entry later.
                                            PointerTrans.Commission = Val(rstParts(UBound(rstParts) - 13))
                                            PointerTrans.ReferenceNumber = rstParts(UBound(rstParts) - 14)
                                            PointerTrans.RemitterName = rstParts(UBound(rstParts) - 15)
                                            PointerTrans.RemAdd1 = Trim(rstParts(UBound(rstParts) - 12))
                                            PointerTrans.RemAdd2 = Trim(rstParts(UBound(rstParts) - 11))
                                            PointerTrans.RemAdd3 = Trim(rstParts(UBound(rstParts) - 10))
                                            PointerTrans.RemCellPhoneNo = Trim(rstParts(UBound(rstParts) - 9))
                                            PointerTrans.RemOccupation = Trim(rstParts(UBound(rstParts) - 8))
                                            PointerTrans.RemIdentityNo = Trim(rstParts(UBound(rstParts) - 7))
                                            PointerTrans.BenfAdd1 = Trim(rstParts(UBound(rstParts) - 6))
                                            PointerTrans.BenfAdd2 = Trim(rstParts(UBound(rstParts) - 5))
                                            PointerTrans.BenfAdd3 = Trim(rstParts(UBound(rstParts) - 4))
                                            PointerTrans.BenfCellPhoneNo = Trim(rstParts(UBound(rstParts) - 3))
                                            PointerTrans.BenfOccupation = Trim(rstParts(UBound(rstParts) - 2))
                                            PointerTrans.BenfIdentityNo = Trim(rstParts(UBound(rstParts) - 1))

                                            mvarPtrCommission = PointerTrans.Commission
                                        End If
                                    ElseIf pintOrgCrDr = TransactionNatureEnum.Debit Then
                                        ' For a Debit original, index 1 holds the original auto
                                        ' number and index 2 the original date, which needs at
                                        ' least three fields. A date CDate cannot convert raises
                                        ' an error, which the Catch below rethrows.
                                        rstParts = Split(objTrnSpl.Particulars, "|")
                                        If UBound(rstParts) > 1 Then
                                            PointerTrans.OrgAutoNo = Val(rstParts(1))
                                            PointerTrans.OrgTrnDate = CDate(rstParts(2))
                                        End If
                                    End If
                                End If
                            End If

                            ''fetch cashintransit of original trn from cashintransit
                            If (pOrgVchType = 1041 OrElse pOrgVchType = 1042) AndAlso plgOrgAutoNo > 0 Then
                                ' For voucher types 1041 and 1042, a new bTrnCashInTransit is
                                ' given the original auto number and date.
                                TrnCashInTransit = New bTrnCashInTransit
                                With TrnCashInTransit
                                    TrnCashInTransit.OrgTrnAuto = plgOrgAutoNo
                                    TrnCashInTransit.OrgTrnDate = pTrnDate
                                End With
                            End If
                            If pintOrgCrDr = TransactionNatureEnum.Cash OrElse pintOrgCrDr = TransactionNatureEnum.Debit Then
                                ' Example: pParticulars "Rent" with transaction code 7 gives "Rent
                                ' Cash Trn Taken From 7" for Cash or Debit natures. Trim removes
                                ' the leading space when pParticulars is empty.
                                mvarParticulars = (pParticulars & " Cash Trn Taken From " & mvarTransactionCode).Trim
                            Else
                                mvarParticulars = (pParticulars & " Trn Taken From " & mvarTransactionCode).Trim
                            End If
                            ''''''''''''''''''''''end of con proc''''''''''''''''''''''''''''
                            If InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord) Then
                                '''''insert commission
                                If mvarPtrCommission > 0 Then
                                    lngPtrCommAc = GetPtrCommissionPLAcno(mvarCurrencyCode)
                                    ' A zero account number means no commission P&L account was
                                    ' returned for the currency, so no commission is posted.
                                    If lngPtrCommAc > 0 Then
                                        ' Posted in the transaction branch with the current
                                        ' transaction date and currency. The type is WithConv for
                                        ' Cash or Debit originals and Transfer otherwise. This
                                        ' call overwrites the shared fields, including amount and
                                        ' scroll, before the return legs below.
                                        Call GeneratePointerCommEntry(lngPtrCommAc, pTrnHostBr, CDate(mvarTrnDate), CType(pintOrgCrDr, TransactionNatureEnum), IIf(pintOrgCrDr = TransactionNatureEnum.Cash OrElse pintOrgCrDr = TransactionNatureEnum.Debit, TransactionTypeEnum.WithConv, TransactionTypeEnum.Transfer), mvarPtrCommission, plgScrollID, pTDBatchNo, pEntryNode, pOpr, mvarCurrencyCode, VoucherTypesEnum.JournalVoucherCredit, CType(pOrgVchTakenFrom, ModuleTypesEnum))
                                    End If
                                End If
                                '''''return branch Ho account entry
                                If lngAcHOAcNo > 0 And lngAcBranchHOAcNo > 0 And intAcBranchCode > 0 Then
                                    ' Amount, date, currency, scroll and particulars are not
                                    ' reassigned here. These legs therefore post whatever values
                                    ' the preceding inserts left in the shared fields.
                                    mvarBranchCode = intAcBranchCode
                                    mvarAcNo = lngAcHOAcNo
                                    mvarTrnType = TransactionTypeEnum.Transfer
                                    If _BankNature = BankNatureEnum.CoOperativeBank And (pOrgVchTakenFrom = ModuleTypesEnum.CashPay_DemandLoan OrElse pOrgVchTakenFrom = ModuleTypesEnum.CashReceipt_DemandLoan) Then
                                        'Payment against demand loan
                                        mvarTrnType = TransactionTypeEnum.PayAgainstLoan
                                    Else
                                        mvarTrnType = CType(TransactionTypeEnum.Receivable, TransactionTypeEnum)
                                    End If

                                    ' Natures above 3 put this leg on the Credit side and the rest
                                    ' on Transfer. The contra leg below takes the opposite side.
                                    If pintOrgCrDr > 3 Then
                                        mvarCrDr = TransactionNatureEnum.Credit
                                    Else
                                        mvarCrDr = TransactionNatureEnum.Transfer
                                    End If
                                    mvarVoucherType = VoucherTypesEnum.JournalVoucherCredit
                                    mvarVoucherTakenFrom = CType(pOrgVchTakenFrom, ModuleTypesEnum)
                                    mvarTransactionCode = pTrnHostBr
                                    mvarTDBatchNumber = pTDBatchNo
                                    mvarChequeNumber = 0
                                    ' Return legs are always processed as new accepted
                                    ' transactions, whatever pIsAuthorised was.
                                    TrnProcessType = TransProcessEnum.AcceptNewTransaction
                                    mvarSystemGenerated = 1
                                    If InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord) Then

                                        ''Inserting branch contra entry in transaction branch
                                        mvarAcNo = lngAcBranchHOAcNo
                                        mvarBranchCode = intAcBranchCode
                                        mvarTrnType = TransactionTypeEnum.Transfer
                                        If _BankNature = BankNatureEnum.CoOperativeBank And (pOrgVchTakenFrom = ModuleTypesEnum.CashPay_DemandLoan OrElse pOrgVchTakenFrom = ModuleTypesEnum.CashReceipt_DemandLoan) Then
                                            'Payment against demand loan
                                            mvarTrnType = TransactionTypeEnum.PayAgainstLoan
                                        Else
                                            ' Same type rule as the other legs: PayAgainstLoan for
                                            ' co-operative demand-loan modules, Receivable
                                            ' otherwise.
                                            mvarTrnType = CType(TransactionTypeEnum.Receivable, TransactionTypeEnum)
                                        End If

                                        If pintOrgCrDr > 3 Then
                                            mvarCrDr = TransactionNatureEnum.Transfer
                                        Else
                                            mvarCrDr = TransactionNatureEnum.Credit
                                        End If
                                        mvarTransactionCode = pTrnHostBr
                                        mvarVoucherType = VoucherTypesEnum.JournalVoucherCredit
                                        mvarVoucherTakenFrom = CType(pOrgVchTakenFrom, ModuleTypesEnum)
                                        TrnProcessType = TransProcessEnum.AcceptNewTransaction
                                        mvarSystemGenerated = 1
                                        ' The contra return leg's insert result is not checked.
                                        Call InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If
            End If
            mcBranchHOAccounts = Nothing

            ' True means no exception was raised. It is also returned when configuration gaps or
            ' failed inserts meant some or all legs were not posted.
            Return True
        Catch ex As Exception
            ' Every error is rethrown through LANVOVEXError, tagged with this method's name.
            Throw LANVOVEXError(ex, "GenerateInterBranchTrans", g_modName)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Posts a pointer commission of pAmount to the commission P&amp;L account pAcno as a new,
    ''' already authorised, system-generated voucher in the given scroll and batch. The current
    ''' TrnProcessType and, unless pParticulars is given, the current Particulars are kept. A zero
    ''' amount posts nothing and returns True.
    ''' </summary>
    Public Function GeneratePointerCommEntry(ByVal pAcno As Double, ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByVal pCrDr As TransactionNatureEnum, ByVal pTrnType As TransactionTypeEnum, ByVal pAmount As Decimal, ByVal pScrollID As Integer, ByVal pTDBatchNo As Integer, ByVal pEntryNode As Integer, ByVal pOperator As Integer, ByVal pCurrencyCode As String, ByVal pVoucherType As VoucherTypesEnum, ByVal pVoucherTakenFrom As ModuleTypesEnum, Optional ByVal pParticulars As String = "") As Boolean
        Try
            ' Only an exact zero returns early. Negative amounts are posted like positive ones.
            If pAmount = 0 Then Return True
            mvarAcNo = pAcno
            mvarBranchCode = pBranchCode
            mvarTrnDate = pTrnDate
            mvarCrDr = pCrDr
            mvarTrnType = pTrnType
            mvarAmount = pAmount
            mvarDepositNumber = 0
            mvarChequeNumber = 0
            mvarCurrencyCode = pCurrencyCode
            mvarVoucherType = pVoucherType
            mvarVoucherTakenFrom = pVoucherTakenFrom
            mvarScrollID = pScrollID
            mvarTDBatchNumber = pTDBatchNo
            ' The entry node and operator are reused as the authorisation node and supervisor, so
            ' the entry records itself as authorised by the same operator and node.
            mvarEntryNode = pEntryNode
            mvarAuthorisationNode = pEntryNode
            mvarOperator = pOperator
            mvarSupervisor = pOperator
            mvarAuthorised = EnumClass.YesNoEnum.Yes
            mvarStatus = 0
            mvarSystemGenerated = 1
            mvarCashierAuto = 0
            ' With the default empty pParticulars, Particulars keeps whatever narration the
            ' previous posting set.
            If pParticulars <> "" Then Particulars = pParticulars
            ' Uses Insert rather than the AuthoriseRecord mode the inter-branch legs use, and
            ' returns the insert result to the caller.
            Return InsertUpdateRecord(DataUpdateEnum.Insert)
        Catch Excp As Exception
            ' Errors are rethrown through LANVOVEXError, tagged with this method's name, in the
            ' same way as GenerateInterBranchTrans.
            Throw LANVOVEXError(Excp, "GeneratePointerCommEntry", g_modName)
        End Try
    End Function

End Class
