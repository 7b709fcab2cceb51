' Posts the inter-branch vouchers that carry one transaction between the branch where it was taken
' and the branch that holds the account. It fills this object's mvar fields and calls
' InsertUpdateRecord once per leg. GenerateInterBranchTrans uses dBranchHOAccounts to choose
' between a head-office-account or temporary-branch path and a regular path, and to read the
' linked HO and inter-branch accounts for the two branches. It then inserts the legs in a fixed
' order, and each leg is tried only after the previous insert returned True. Each leg reuses the
' fields left by the previous insert and changes only the fields it sets, so the order of
' assignments matters. In the regular path, matured result sheet vouchers can also yield a pointer
' commission, which GeneratePointerCommEntry posts through the same shared fields before the final
' pair of head-office legs.
Imports System.Windows.Forms
Imports System.Web.HttpContext
Imports System.Transactions
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class uDailyTransactions
    Inherits BusinessCommon


    ''' <summary>
    ''' Inserts the inter-branch legs for one original transaction and returns the linking HO
    ''' account number through poutTrnHOBrAcno. pintOrgCrDr is the nature of the original entry, and
    ''' the nature of each leg is derived from it by reversal or by a threshold test. pIsAuthorised
    ''' decides whether the first legs are inserted as authorised entries. intDepNo, decWorkingBal
    ''' and pOrgTrnType affect only the leg posted to pAcno.
    ''' </summary>
    Private Function GenerateInterBranchTrans(ByVal pIsAuthorised As Boolean, ByVal pAcno As Double, ByVal pTrnDate As Object, _
                                              ByVal pTrnHostBr As Integer, ByVal pAcHostBr As Integer, _
                                              ByVal pCurrencyCode As String, ByVal pAmount As Decimal, _
                                              ByVal pintOrgCrDr As Int16, ByVal plgScrollID As Integer, ByVal pTDBatchNo As Integer, _
                                              ByVal pParticulars As String, _
                                              ByVal pOpr As Integer, ByVal pSpr As Integer, _
                                              ByVal pEntryNode As Integer, ByVal pAuthoNode As Integer, _
                                              ByVal plgOrgAutoNo As Double, _
                                              ByRef poutTrnHOBrAcno As Double, _
                                              ByVal pOrgVchType As Integer, ByVal pOrgVchTakenFrom As Integer, _
                                              ByVal pChequeNumber As Integer, _
                                              ByVal pTrnCCyCode As String, ByVal pdcCCyAmt As Decimal, ByVal pdcConvRate As Decimal, _
                                              Optional ByVal intDepNo As Integer = 0, _
                                              Optional ByVal decWorkingBal As Decimal = 0, _
                                              Optional ByVal pOrgTrnType As Int16 = 0 _
                                              ) As Boolean
        Const ProcName As String = "GenerateInterBranchTrans"
        ' Holds the nature given to the first (link) leg. It stays 0 until that leg's mvarCrDr has
        ' been worked out, and the later leg on pAcno picks its nature by comparing this value
        ' with 4.
        Dim lActualSignForTrnBr As Int16
        lActualSignForTrnBr = 0

        ' Gives the branch type and the HO and inter-branch accounts for a pair of branches.
        Dim oBrHOAC As New CBSData.dBranchHOAccounts
        ' Filled by GetBranchHOAccountsForInterBranch with four accounts: an HO account and an
        ' inter-branch account for the transaction branch, and the same pair for the account
        ' branch. outAcTypeCode is also filled, and the code below uses it as a branch code.
        Dim outTrnHOBrAcno1 As Double
        Dim outTrnACno1 As Double
        Dim outAcHOBrAcno1 As Double
        Dim outAcACno1 As Double
        Dim outAcTypeCode As Int32
        ' Set only when a credit-side matured result sheet record yields a commission. A value
        ' above 0 later triggers the commission entry.
        Dim PointerCommissionAmount As Decimal

        Dim IsHOAcTrn As Boolean
        Dim IsHOBrTrn As Boolean
        Dim IsTempBranchTrn As Boolean
        Dim GblBankType As Byte
        Dim otrnspl As bTrnSpl

        ' Used only for accepted demand drafts. It is cleared after use and again in Finally.
        Dim olnkTrfHo As CBSData.dTrnRemitDetails

        GenerateInterBranchTrans = True
        Try
            Dim enTrnProcessType As TransProcessEnum
            ' The caller's process type is saved here because the legs overwrite TrnProcessType.
            ' It is restored only in the regular path, after the leg on pAcno.
            enTrnProcessType = TrnProcessType

            GblBankType = GetBankNature()
            OrgAutoNo = plgOrgAutoNo
            '1. Verify Acno, Ac Branch is Head Bank and Org Ac Branch
            If GblBankType = 11 OrElse GblBankType = 7 Then
                ' Only bank nature codes 11 and 7 check whether pAcno belongs to the head-office
                ' branch. For all other banks the account is treated as ordinary.
                IsHOAcTrn = oBrHOAC.IsAcnoOfHObranch(pAcno)
            Else
                IsHOAcTrn = False
            End If

            ' A temporary transaction branch sends the posting down the same two-leg path as a
            ' head-office account, even when IsHOAcTrn is False.
            If oBrHOAC.GetBranchType(pTrnHostBr) = BranchTypeEnum.TempBranch Then
                IsTempBranchTrn = True
            Else
                IsTempBranchTrn = False
            End If

            ' Two-leg path: one leg on a link account and one on pAcno. If both flags are True,
            ' the head-office assignments below take priority.
            If IsHOAcTrn OrElse IsTempBranchTrn = True Then
                '2. Retrieves Branch HO Accounts for Host Branch and Ac Host Branch.
                If oBrHOAC.GetBranchHOAccountsForInterBranch(TypeCodeEnum.HOBR_AC, pTrnHostBr, pAcHostBr, pCurrencyCode, outTrnHOBrAcno1, outTrnACno1, outAcHOBrAcno1, outAcACno1, outAcTypeCode) = True Then

                    ' Head-office account: the transaction branch's HO account is returned, and
                    ' the first leg posts to the account branch's HO account under the
                    ' outAcTypeCode branch. Temporary branch: the first leg posts to the
                    ' transaction branch's inter-branch account under pAcHostBr, and the account
                    ' branch's inter-branch account is returned.
                    If IsHOAcTrn Then
                        poutTrnHOBrAcno = outTrnHOBrAcno1
                        Me.mvarAcNo = outAcHOBrAcno1
                        Me.mvarBranchCode = outAcTypeCode
                    ElseIf IsTempBranchTrn Then
                        Me.mvarAcNo = outTrnACno1
                        poutTrnHOBrAcno = outAcACno1
                        Me.mvarBranchCode = pAcHostBr
                    End If

                    Me.mvarTrnDate = pTrnDate

                    mvarAmount = pAmount

                    ' Sundries is always replaced by the test below. The leg becomes
                    ' InterBankCredit for credit banks whose voucher came from NEFT files or other
                    ' banks, and InterBranch in every other case.
                    mvarTrnType = TransactionTypeEnum.Sundries
                    If Me._BankNature = BankNatureEnum.CreditBank And (pOrgVchTakenFrom = ModuleTypesEnum.NEFT_Files Or pOrgVchTakenFrom = ModuleTypesEnum.Other_Banks) Then
                        mvarTrnType = TransactionTypeEnum.InterBankCredit
                    Else
                        mvarTrnType = TransactionTypeEnum.InterBranch
                    End If

                    '3.1 Generates Debit to Branch Ho Ac No = LNK Account.
                    '3.2 amount, + Debit or Credit Account Code is Assigned.
                    '    This Amount is Credited to Branch HO Ac No in LCY.
                    If poutTrnHOBrAcno > 0 And Me.mvarAcNo > 0 Then
                        '3.3 Enter Particular using A/c No, Trn Code and Ac Code.
                        Me.mvarParticulars = "A/c No: " & pAcno & " " & pParticulars & " Trn Taken Br:" & pTrnHostBr & " Trn To Br:" & pAcHostBr
                        ' lActualSignForTrnBr is still 0 at this point, because it is set from
                        ' mvarCrDr only further down. So this suffix and the following " + D"/" +
                        ' C" suffix never depend on pintOrgCrDr.
                        If lActualSignForTrnBr = TransactionNatureEnum.Debit Or lActualSignForTrnBr = TransactionNatureEnum.Deposit Then
                            Me.mvarParticulars = Me.mvarParticulars & "+ CS"
                        Else
                            Me.mvarParticulars = Me.mvarParticulars & " + TR"
                        End If

                        '3.4 Suffix particular with "+ D" for Branch Debit Transaction, and "+ C" for Branch Credit Transaction.
                        If lActualSignForTrnBr < 4 Then
                            Me.mvarParticulars = Me.mvarParticulars & " + D"
                        Else
                            Me.mvarParticulars = Me.mvarParticulars & " + C"
                        End If

                        '3.5 Assign Voucher Type and Voucher Taken from.
                        Me.mvarVoucherType = VoucherTypesEnum.CashVoucher
                        Me.mvarVoucherTakenFrom = pOrgVchTakenFrom

                        '3.6 Reverse the Transaction for Ho Account.
                        Me.mvarCrDr = pintOrgCrDr
                        ' The link leg takes the opposite side of the original. Credit, deposit
                        ' and cash deposit become Withdrawal; natures 4 and 6 and cash withdrawal
                        ' become Credit; any other value keeps pintOrgCrDr as assigned just above.
                        If pintOrgCrDr = TransactionNatureEnum.Credit Or pintOrgCrDr = TransactionNatureEnum.Deposit Then
                            Me.mvarCrDr = TransactionNatureEnum.Withdrawal
                        ElseIf pintOrgCrDr = 4 Or pintOrgCrDr = 6 Then
                            Me.mvarCrDr = TransactionNatureEnum.Credit
                        ElseIf pintOrgCrDr = TransactionNatureEnum.CashDeposit Then
                            Me.mvarCrDr = TransactionNatureEnum.Withdrawal
                        ElseIf pintOrgCrDr = TransactionNatureEnum.CashWithdrawal Then
                            Me.mvarCrDr = TransactionNatureEnum.Credit
                        End If

                        ' The reversed nature is kept so that the leg on pAcno can pick its own
                        ' nature from it with the threshold test at 4.
                        lActualSignForTrnBr = Me.mvarCrDr
                        ' The scroll ID is cleared for original natures 1 and 4 and for cash
                        ' deposits and cash withdrawals. Every other nature keeps plgScrollID.
                        Me.mvarScrollID = plgScrollID
                        If pintOrgCrDr = 1 Or pintOrgCrDr = 4 Or pintOrgCrDr = TransactionNatureEnum.CashDeposit Or pintOrgCrDr = TransactionNatureEnum.CashWithdrawal Then '4.5.2010
                            Me.mvarScrollID = 0
                        End If

                        Me.mvarTDBatchNumber = pTDBatchNo

                        '3.7 Assign rest of Transaction Parameter.
                        Me.mvarSystemGenerated = 0
                        Me.mvarStatus = 0
                        Me.mvarAuthorised = 0

                        ' By default the leg is inserted as a plain, unauthorised entry.
                        ' pIsAuthorised=True makes it authorised and system generated, and
                        ' processes it as an authorisation.
                        Me.TrnProcessType = TransProcessEnum.Entry
                        If pIsAuthorised = True Then
                            Me.mvarSystemGenerated = 1
                            Me.mvarAuthorised = 1
                            Me.TrnProcessType = TransProcessEnum.Authorisation
                        End If

                        ' The currency amount is set equal to pAmount, so both amount fields of
                        ' this leg carry the same value.
                        Me.mvarCurrencyCode = pCurrencyCode
                        Me.mvarCurrencyAmount = pAmount
                        Me.mvarOperator = pOpr
                        Me.mvarSupervisor = pSpr
                        Me.mvarEntryNode = pEntryNode
                        Me.mvarAuthorisationNode = pAuthoNode
                        ' Marked as a funds transfer. The transaction code carries the branch
                        ' where the transaction was taken.
                        Me.mvarFundsTrf = 1
                        Me.mvarTransactionCode = pTrnHostBr

                        Me.mvarChequeNumber = 0
                        ' Inserts the link leg from the fields set above. The leg on pAcno is
                        ' built only if this insert succeeds, but the caller already has
                        ' poutTrnHOBrAcno either way.
                        If InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                            '4.1 Retrieve Branch Ho Ac No. = RFI Account. 
                            '4.2 Enter LCY amount, + Credit or Debit Account Code.
                            Me.mvarBranchCode = pAcHostBr
                            ' The leg on pAcno keeps the amount, currency, operator, scroll,
                            ' batch, status and authorised flag from the link leg. It resets the
                            ' account, branch, deposit number and working balance here, and the
                            ' type, voucher and nature below.
                            Me.mvarAcNo = pAcno
                            Me.mvarDepositNumber = intDepNo
                            Me.mvarWorkingBalance = decWorkingBal

                            ' The original transaction type is kept only for CASH, CLEARING and
                            ' CardCTS. A zero or any other type becomes Sundries, and the
                            ' credit-bank NEFT/other-bank case then overrides both with
                            ' InterBankCredit.
                            If pOrgTrnType <> 0 And (pOrgTrnType = TransactionTypeEnum.CASH Or pOrgTrnType = TransactionTypeEnum.CLEARING Or pOrgTrnType = TransactionTypeEnum.CardCTS) Then
                                mvarTrnType = pOrgTrnType
                            Else
                                mvarTrnType = TransactionTypeEnum.Sundries
                            End If

                            If Me._BankNature = BankNatureEnum.CreditBank And (pOrgVchTakenFrom = ModuleTypesEnum.NEFT_Files Or pOrgVchTakenFrom = ModuleTypesEnum.Other_Banks) Then
                                mvarTrnType = TransactionTypeEnum.InterBankCredit
                            End If
                            ' This leg carries the original voucher type, whereas the link leg is
                            ' always a cash voucher.
                            Me.mvarVoucherType = pOrgVchType
                            Me.mvarVoucherTakenFrom = pOrgVchTakenFrom

                            '4.3 Reverse Transaction Type.
                            If lActualSignForTrnBr < 4 Then
                                ' The nature comes from the link leg's reversed nature: a value
                                ' below 4 gives Withdrawal, and any other value gives Credit.
                                Me.mvarCrDr = TransactionNatureEnum.Withdrawal
                            Else
                                Me.mvarCrDr = TransactionNatureEnum.Credit
                            End If

                            ' This leg is never system generated, even when pIsAuthorised is True,
                            ' although it keeps the authorised flag and process type of the link
                            ' leg.
                            Me.mvarSystemGenerated = 0
                            '4.4 Host Branch Code = Transaction Branch.
                            Me.mvarTransactionCode = pTrnHostBr
                            ' Cash deposits from O_Cash_Receipt and cash withdrawals from
                            ' O_Cash_Payment insert this leg with the Transaction_Cancel process
                            ' type. All other cases keep Entry or Authorisation from the link leg.
                            If pintOrgCrDr = TransactionNatureEnum.CashDeposit And (pOrgVchTakenFrom = ModuleTypesEnum.O_Cash_Receipt) Then
                                Me.TrnProcessType = TransProcessEnum.Transaction_Cancel
                            End If

                            '4.7.2010
                            If pintOrgCrDr = TransactionNatureEnum.CashWithdrawal And pOrgVchTakenFrom = ModuleTypesEnum.O_Cash_Payment Then
                                Me.TrnProcessType = TransProcessEnum.Transaction_Cancel
                            End If

                            ' For credit banks, a transfer voucher whose account branch differs
                            ' from the transaction branch is flagged through the FundsTrf
                            ' property.
                            If Me._BankNature = BankNatureEnum.CreditBank And Me.mvarVoucherType = VoucherTypesEnum.TransferVoucher And Me.mvarBranchCode <> Me.mvarTransactionCode Then
                                FundsTrf = 1
                            End If

                            '24.06.2013
                            '18.02.2017 For Multiple Transfers in NEFT-I Uploading. We are also updating Branch and AutoNo. 
                            'But only first Trf AutoNo got Updated in the Trf Tbls against UTR No.
                            'Hence for subsequent local office credit entries trf tbl AutNo was not updated.. 
                            'NEFT/RTGS-Debit way no issue as we normally maintain Trf tbl as First come first serve basis.
                            '18.02.2017 Updates Trf tables. This is checked for Non-Inc, REceipt, Sundry, Accept DD.
                            If InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                                ' For accepted demand drafts, the remittance details of the
                                ' original auto number are tied to the account branch and to
                                ' Auto_Renamed as it stands after this insert.
                                If pOrgVchType = VoucherTypesEnum.Accept_Demand_Draft Then
                                    olnkTrfHo = New CBSData.dTrnRemitDetails
                                    olnkTrfHo.UpdateBranchAndAutoNoForInterBranchTrn(plgOrgAutoNo, pTrnHostBr, pTrnDate, Me.Auto_Renamed, pAcHostBr)
                                    olnkTrfHo = Nothing
                                End If
                            End If
                        End If '4.5
                    End If
                End If
            Else
                '1.1 Read record from Branch HO Accounts Tbl for Branch, Ac Branch and Ccy code.
                If oBrHOAC.GetBranchHOAccountsForInterBranch(TypeCodeEnum.HOBR_AC, pTrnHostBr, pAcHostBr, pCurrencyCode, outTrnHOBrAcno1, outTrnACno1, outAcHOBrAcno1, outAcACno1, outAcTypeCode) = True Then
                    '1.2 Read / Locate HO Record for Entered Currency.
                    If pTrnHostBr = outAcTypeCode Then
                        ' Regular path: the transaction branch counts as the HO branch when it
                        ' equals outAcTypeCode from the lookup.
                        IsHOBrTrn = True
                    Else
                        IsHOBrTrn = False
                    End If
                    ' Both the transaction branch's HO account and its inter-branch account must
                    ' be above 0. Otherwise no leg is posted, and the function still returns True.
                    If outTrnHOBrAcno1 > 0 And outTrnACno1 > 0 Then
                        '2.1 Assign Account No, Transaction Date, Code & No of Depsotor to which Transaction is posted.
                        poutTrnHOBrAcno = outTrnHOBrAcno1
                        Me.mvarTrnDate = pTrnDate

                        '2.2 Assign Inter Branch Trn Ac. 
                        Me.mvarBranchCode = pAcHostBr
                        ' Credit, imprest and regional banks post the first leg to the account
                        ' branch's inter-branch account when the transaction branch is the HO
                        ' branch. Every other case, and every other bank nature, uses the
                        ' transaction branch's inter-branch account. The leg is booked under
                        ' pAcHostBr in all cases.
                        If GetBankNature() = BankNatureEnum.CreditBank OrElse GetBankNature() = BankNatureEnum.Imprest OrElse GetBankNature() = BankNatureEnum.RegionalBank Then
                            If IsHOBrTrn = True Then
                                Me.mvarAcNo = outAcACno1
                            Else
                                Me.mvarAcNo = outTrnACno1
                            End If
                        Else
                            Me.mvarAcNo = outTrnACno1
                        End If


                        '2.3 Assign Transaction Amount, Type, Particulars and Ref No for Transaction.
                        Me.mvarAmount = pAmount
                        ' Same type rule as the two-leg path: InterBankCredit for credit banks on
                        ' NEFT-file or other-bank vouchers, and InterBranch otherwise.
                        mvarTrnType = TransactionTypeEnum.Sundries
                        If Me._BankNature = BankNatureEnum.CreditBank And (pOrgVchTakenFrom = ModuleTypesEnum.NEFT_Files Or pOrgVchTakenFrom = ModuleTypesEnum.Other_Banks) Then
                            mvarTrnType = TransactionTypeEnum.InterBankCredit
                        Else
                            mvarTrnType = TransactionTypeEnum.InterBranch
                        End If
                        Me.mvarParticulars = "A/c No: " & pAcno & " " & pParticulars & " Trn Taken Br:" & pTrnHostBr & " Trn To Br:" & pAcHostBr
                        ' For imprest banks, the particulars are rebuilt without the account
                        ' number when the two branches lie on different sides of 5000, and a code
                        ' of exactly 5000 falls in neither group. For example, 4000 and 4500 are
                        ' kept, while 4999 and 5001 are rewritten, and so are 5000 and 5000.
                        If GetBankNature() = BankNatureEnum.Imprest Then
                            If (pTrnHostBr < 5000 And pAcHostBr < 5000) Or (pTrnHostBr > 5000 And pAcHostBr > 5000) Then
                            Else
                                Me.mvarParticulars = pParticulars & " Imprest Trn Taken Br:" & pTrnHostBr & " Trn To Br:" & pAcHostBr
                            End If
                        End If
                        ' As in the two-leg path, lActualSignForTrnBr is still 0 here, so the
                        ' suffixes are fixed regardless of pintOrgCrDr.
                        If lActualSignForTrnBr = TransactionNatureEnum.Debit Or lActualSignForTrnBr = TransactionNatureEnum.Deposit Then
                            Me.mvarParticulars = Me.mvarParticulars & "+ CS"
                        Else
                            Me.mvarParticulars = Me.mvarParticulars & " + TR"
                        End If

                        '2.3.2 Suffix particular with "+ D" for Branch Debit Transaction, and "+ C" for Branch Credit Transaction.
                        If lActualSignForTrnBr < 4 Then
                            Me.mvarParticulars = Me.mvarParticulars & " + D"
                        Else
                            Me.mvarParticulars = Me.mvarParticulars & " + C"
                        End If

                        '2.3.3 Assign Voucher Type ASSIGNED
                        Me.mvarVoucherType = VoucherTypesEnum.CashVoucher
                        Me.mvarVoucherTakenFrom = pOrgVchTakenFrom
                        ' Same reversal as the link leg of the two-leg path: credit, deposit and
                        ' cash deposit become Withdrawal; natures 4 and 6 and cash withdrawal
                        ' become Credit.
                        If pintOrgCrDr = TransactionNatureEnum.Credit Or pintOrgCrDr = TransactionNatureEnum.Deposit Then
                            Me.mvarCrDr = TransactionNatureEnum.Withdrawal
                        ElseIf pintOrgCrDr = 4 Or pintOrgCrDr = 6 Then
                            Me.mvarCrDr = TransactionNatureEnum.Credit
                        ElseIf pintOrgCrDr = TransactionNatureEnum.CashDeposit Then
                            Me.mvarCrDr = TransactionNatureEnum.Withdrawal
                        ElseIf pintOrgCrDr = TransactionNatureEnum.CashWithdrawal Then
                            Me.mvarCrDr = TransactionNatureEnum.Credit
                        End If

                        '3.7.2010 
                        lActualSignForTrnBr = Me.mvarCrDr
                        ' Scroll ID rule as before: cleared for natures 1 and 4 and for cash
                        ' deposits and cash withdrawals.
                        Me.mvarScrollID = plgScrollID
                        If pintOrgCrDr = 1 Or pintOrgCrDr = 4 Or pintOrgCrDr = TransactionNatureEnum.CashDeposit Or pintOrgCrDr = TransactionNatureEnum.CashWithdrawal Then
                            Me.mvarScrollID = 0
                        End If
                        Me.mvarTDBatchNumber = pTDBatchNo

                        '5.1 Assign Rest of Transaction Parameter.
                        Me.mvarSystemGenerated = 0
                        Me.mvarStatus = 0
                        Me.mvarAuthorised = 0

                        Me.TrnProcessType = TransProcessEnum.Entry
                        If pIsAuthorised = True Then
                            Me.mvarSystemGenerated = 1
                            Me.mvarAuthorised = 1
                            Me.TrnProcessType = TransProcessEnum.Authorisation
                        End If

                        Me.mvarCurrencyCode = pCurrencyCode
                        Me.mvarCurrencyAmount = pAmount

                        Me.mvarOperator = pOpr
                        Me.mvarSupervisor = pSpr
                        Me.mvarEntryNode = pEntryNode
                        Me.mvarAuthorisationNode = pAuthoNode
                        Me.mvarFundsTrf = 1
                        Me.mvarTransactionCode = pTrnHostBr
                        Me.mvarChequeNumber = 0

                        ' Inserts the first leg. The leg on pAcno and everything after it,
                        ' including the commission entry and the HO pair, runs only if this insert
                        ' succeeds.
                        If InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                            '3.2 Retrieve Branch Ho Ac No. = RFI Account. 
                            '3.3 Enter SCY amount, + Credit or Debit Account Code.
                            Me.mvarBranchCode = pAcHostBr
                            ' The leg on pAcno keeps the amount, currency, operator, scroll and
                            ' authorisation values of the first leg, and resets the account,
                            ' branch, deposit number and working balance.
                            Me.mvarAcNo = pAcno
                            Me.mvarFundsTrf = 1
                            Me.mvarDepositNumber = intDepNo
                            Me.mvarWorkingBalance = decWorkingBal

                            ' Same type rule as the leg on pAcno in the two-leg path: only CASH,
                            ' CLEARING and CardCTS keep their original type.
                            If pOrgTrnType <> 0 And (pOrgTrnType = TransactionTypeEnum.CASH Or pOrgTrnType = TransactionTypeEnum.CLEARING Or pOrgTrnType = TransactionTypeEnum.CardCTS) Then
                                mvarTrnType = pOrgTrnType
                            Else
                                mvarTrnType = TransactionTypeEnum.Sundries
                            End If
                            If Me._BankNature = BankNatureEnum.CreditBank And (pOrgVchTakenFrom = ModuleTypesEnum.NEFT_Files Or pOrgVchTakenFrom = ModuleTypesEnum.Other_Banks) Then
                                mvarTrnType = TransactionTypeEnum.InterBankCredit
                            End If
                            Me.mvarVoucherType = pOrgVchType
                            Me.mvarVoucherTakenFrom = pOrgVchTakenFrom

                            '3.4 Reverse Transaction Type.
                            If lActualSignForTrnBr < 4 Then
                                ' Values below 4 from the first leg's reversed nature give
                                ' Withdrawal here, and any other value gives Credit.
                                Me.mvarCrDr = TransactionNatureEnum.Withdrawal
                            Else
                                Me.mvarCrDr = TransactionNatureEnum.Credit
                            End If

                            '3.5 Host Branch Code = Transaction Branch.
                            Me.mvarTransactionCode = pTrnHostBr
                            If pintOrgCrDr = TransactionNatureEnum.CashDeposit And (pOrgVchTakenFrom = ModuleTypesEnum.O_Cash_Receipt) Then
                                Me.TrnProcessType = TransProcessEnum.Transaction_Cancel
                            End If

                            '4.7.2010
                            If pintOrgCrDr = TransactionNatureEnum.CashWithdrawal And pOrgVchTakenFrom = ModuleTypesEnum.O_Cash_Payment Then
                                Me.TrnProcessType = TransProcessEnum.Transaction_Cancel
                            End If


                            ' This leg is never system generated, whatever pIsAuthorised says.
                            Me.mvarSystemGenerated = 0
                            '03.12.2005 Commission related Entries
                            '    Goes from Acc Branch to Host Branch.
                            If (pOrgVchType = VoucherTypesEnum.Matured_Result_Sheet Or pOrgVchType = VoucherTypesEnum.Matured_Result_Sheet_RfndCommPost) AndAlso plgOrgAutoNo > 0 Then
                                ' Matured result sheet vouchers with an original auto number above
                                ' 0 read the original record's particulars, which are fields
                                ' separated by "|", to collect pointer details. A new
                                ' bPointerTransactions replaces PointerTrans on each such call.
                                PointerTrans = New bPointerTransactions
                                otrnspl = New bTrnSpl
                                Dim vPart1 As Object
                                ' If no record matches the original auto number, date and
                                ' transaction branch, no pointer details are read and no
                                ' commission is set.
                                If otrnspl.GetRecord(plgOrgAutoNo, pTrnDate, pTrnHostBr, Nothing) Then
                                    ' This branch follows the nature just given to the leg on
                                    ' pAcno, not pintOrgCrDr.
                                    If mvarCrDr = TransactionNatureEnum.Credit Then
                                        PointerTrans.Particulars = pParticulars
                                        vPart1 = Split(otrnspl.Particulars, "|")
                                        ' At least 16 fields are required. Apart from the
                                        ' beneficiary name, every field is counted back from the
                                        ' end, and the last field itself is never read. With
                                        ' exactly 16 fields (UBound 15), the remitter is field 0,
                                        ' the reference field 1, the commission field 2 and the
                                        ' beneficiary identity field 14, so both names come from
                                        ' field 0.
                                        If UBound(vPart1) >= 15 Then
                                            PointerTrans.BeneficiaryName = vPart1(0)
                                            ' Val reads the leading number in the field. Text
                                            ' without a number gives 0, and then no commission
                                            ' entry is posted.
                                            PointerTrans.Commission = Val(vPart1(UBound(vPart1) - 13))
                                            PointerTrans.ReferenceNumber = vPart1(UBound(vPart1) - 14)
                                            PointerTrans.RemitterName = vPart1(UBound(vPart1) - 15)

                                            PointerTrans.RemAdd1 = Trim(vPart1(UBound(vPart1) - 12))
                                            PointerTrans.RemAdd2 = Trim(vPart1(UBound(vPart1) - 11))
                                            PointerTrans.RemAdd3 = Trim(vPart1(UBound(vPart1) - 10))
                                            PointerTrans.RemCellPhoneNo = Trim(vPart1(UBound(vPart1) - 9))
                                            PointerTrans.RemOccupation = Trim(vPart1(UBound(vPart1) - 8))
                                            PointerTrans.RemIdentityNo = Trim(vPart1(UBound(vPart1) - 7))
                                            PointerTrans.BenfAdd1 = Trim(vPart1(UBound(vPart1) - 6))
                                            PointerTrans.BenfAdd2 = Trim(vPart1(UBound(vPart1) - 5))
                                            PointerTrans.BenfAdd3 = Trim(vPart1(UBound(vPart1) - 4))
                                            PointerTrans.BenfCellPhoneNo = Trim(vPart1(UBound(vPart1) - 3))
                                            PointerTrans.BenfOccupation = Trim(vPart1(UBound(vPart1) - 2))
                                            PointerTrans.BenfIdentityNo = Trim(vPart1(UBound(vPart1) - 1))
                                            PointerCommissionAmount = PointerTrans.Commission
                                        End If
                                    ElseIf mvarCrDr = TransactionNatureEnum.Withdrawal Then
                                        ' At least three fields are required. The original auto
                                        ' number and date are taken from fields 1 and 2.
                                        vPart1 = Split(otrnspl.Particulars, "|")
                                        If UBound(vPart1) > 1 Then
                                            PointerTrans.OrgAutoNo = Val(vPart1(1))
                                            PointerTrans.OrgTrnDate = vPart1(2)
                                        End If
                                    End If
                                End If
                            End If
                            Me.mvarChequeNumber = 0
                            ' The cheque number is carried only when this object's default
                            ' property, indexed by the account number, returns a value above 2.
                            ' Otherwise it stays 0.
                            If Me(Me.mvarAcNo) > 2 Then
                                Me.mvarChequeNumber = pChequeNumber
                            End If
                            ' The particulars for this leg are rebuilt from pParticulars and the
                            ' transaction branch. For deposit and debit originals, the branch code
                            ' is appended straight after pParticulars with no separator, followed
                            ' by " Cash Transaction".
                            Me.mvarParticulars = pParticulars & "  Transaction Taken From " & mvarTransactionCode
                            If pintOrgCrDr = TransactionNatureEnum.Deposit Or pintOrgCrDr = TransactionNatureEnum.Debit Then
                                Me.mvarParticulars = pParticulars & Me.mvarTransactionCode & " Cash Transaction"
                            End If
                            '
                            If InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                                '18.02.2017 Updates Trf tables. This is checked for Non-Inc, RCPT, Sundry, Accp DD.
                                If pOrgVchType = VoucherTypesEnum.Accept_Demand_Draft Then
                                    ' Same demand-draft remittance update as in the two-leg path,
                                    ' using the auto number of the leg just inserted on pAcno.
                                    olnkTrfHo = New CBSData.dTrnRemitDetails
                                    olnkTrfHo.UpdateBranchAndAutoNoForInterBranchTrn(plgOrgAutoNo, pTrnHostBr, pTrnDate, Me.Auto_Renamed, pAcHostBr)
                                    olnkTrfHo = Nothing
                                End If

                                ' The caller's process type saved at the start is restored here,
                                ' before the commission entry and the HO pair. The HO pair then
                                ' sets Authorisation itself.
                                Me.TrnProcessType = enTrnProcessType
                                ' GeneratePointerCommEntry overwrites the shared fields (account,
                                ' branch, nature, type, amount, particulars and others) with the
                                ' commission entry's values. The HO pair below resets only some
                                ' fields, so the rest carry over from whichever insert ran last.
                                If PointerCommissionAmount > 0 Then
                                    '08.05.2014
                                    Dim plgPtrCommAcno As Double
                                    ' The commission account is chosen by currency. If it is 0 or
                                    ' less, the commission is not posted; otherwise the entry is a
                                    ' credit in the transaction branch.
                                    plgPtrCommAcno = GetPtrCommissionPLAcno(Me.mvarCurrencyCode)
                                    If plgPtrCommAcno > 0 Then
                                        GeneratePointerCommEntry(plgPtrCommAcno, pTrnHostBr, Me.mvarTrnDate, TransactionNatureEnum.Credit, TransactionTypeEnum.Credit, PointerCommissionAmount, plgScrollID, pTDBatchNo, pEntryNode, pOpr, Me.mvarCurrencyCode, VoucherTypesEnum.CashVoucher, ModuleTypesEnum.O_Cash, "Pointer Commission Entry")
                                    End If


                                End If

                                '4.1 Retrieve Branch Ho Ac No, Branch Char and Branch, Ac Branch Char for Ccy code and for Branch Ac No.
                                '4.5 Inter Branch LCY Entry is done.
                                If outAcHOBrAcno1 > 0 And outAcACno1 > 0 And outAcTypeCode > 0 Then
                                    '4.2.2 Retrieve Branch Ac No for Branch Ho Ac No and Branch. = RFI Account.
                                    '4.2.2.i Enter LCY amount, + Credit or Debit Account Code.
                                    Me.mvarBranchCode = outAcTypeCode
                                    ' The last pair of legs, both authorised and system generated,
                                    ' runs only when the account branch's HO account, its
                                    ' inter-branch account and outAcTypeCode are all above 0. The
                                    ' first of the pair posts to the HO account under the
                                    ' outAcTypeCode branch.
                                    Me.mvarAcNo = outAcHOBrAcno1

                                    Me.mvarTrnType = TransactionTypeEnum.Sundries
                                    If Me._BankNature = BankNatureEnum.CreditBank And (pOrgVchTakenFrom = ModuleTypesEnum.NEFT_Files Or pOrgVchTakenFrom = ModuleTypesEnum.Other_Banks) Then
                                        mvarTrnType = TransactionTypeEnum.InterBankCredit
                                    Else
                                        Me.mvarTrnType = TransactionTypeEnum.InterBranch
                                    End If

                                    ' Original natures above 3 give Credit here and Withdrawal on
                                    ' the next leg; natures of 3 or below give the reverse. So the
                                    ' two legs of the pair always take opposite sides.
                                    If pintOrgCrDr > 3 Then
                                        Me.mvarCrDr = TransactionNatureEnum.Credit
                                    Else
                                        Me.mvarCrDr = TransactionNatureEnum.Withdrawal
                                    End If
                                    Me.mvarVoucherType = VoucherTypesEnum.CashVoucher
                                    Me.mvarVoucherTakenFrom = pOrgVchTakenFrom

                                    Me.mvarTransactionCode = pTrnHostBr
                                    Me.mvarTDBatchNumber = pTDBatchNo
                                    Me.mvarChequeNumber = 0
                                    Me.TrnProcessType = TransProcessEnum.Authorisation
                                    Me.mvarSystemGenerated = 1
                                    ' The second leg of the pair posts to the account branch's
                                    ' inter-branch account under the same branch. Its insert
                                    ' result does not change the function's return value.
                                    If InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                                        '4.2.2.ii Retrieve Branch Ac No for Branch Ho Ac No and Ac Branch. = RFI Account.
                                        '4.2.2.i Enter SCY amount, + Credit or Debit Account Code.
                                        Me.mvarAcNo = outAcACno1
                                        Me.mvarBranchCode = outAcTypeCode
                                        Me.mvarTrnType = TransactionTypeEnum.Sundries
                                        If Me._BankNature = BankNatureEnum.CreditBank And (pOrgVchTakenFrom = ModuleTypesEnum.NEFT_Files Or pOrgVchTakenFrom = ModuleTypesEnum.Other_Banks) Then
                                            mvarTrnType = TransactionTypeEnum.InterBankCredit
                                        Else
                                            Me.mvarTrnType = TransactionTypeEnum.InterBranch
                                        End If
                                        If pintOrgCrDr > 3 Then
                                            Me.mvarCrDr = TransactionNatureEnum.Withdrawal
                                        Else
                                            Me.mvarCrDr = TransactionNatureEnum.Credit
                                        End If
                                        Me.mvarTransactionCode = pTrnHostBr
                                        Me.mvarVoucherType = VoucherTypesEnum.CashVoucher
                                        Me.mvarVoucherTakenFrom = pOrgVchTakenFrom

                                        Me.TrnProcessType = TransProcessEnum.Authorisation
                                        Me.mvarSystemGenerated = 1
                                        InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End If '4.5.2.ii
                                End If '4.5
                            End If '3.6
                        End If '3.2
                    End If


                End If
            End If


            oBrHOAC = Nothing

            ' True is returned on every path that does not throw, including a failed account
            ' lookup or an insert that returned False; those only stop the later legs.
            GenerateInterBranchTrans = True
            Exit Function

        Catch exp As Exception
            ' Any error is rethrown wrapped by LANVOVEXError with this procedure name and
            ' g_modName. Legs inserted before the error are not removed here.
            Throw LANVOVEXError(exp, ProcName, g_modName)
        Finally
            ' Clears the remittance-details reference on both normal exit and error.
            olnkTrfHo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts a pointer commission of pAmount to the commission P&amp;L account pAcno as a new,
    ''' already authorised, system-generated voucher in the given scroll and batch. The current
    ''' TrnProcessType and, unless pParticulars is given, the current Particulars are kept. A zero
    ''' amount posts nothing and returns True.
    ''' </summary>
    Public Function GeneratePointerCommEntry(ByVal pAcno As Double, ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByVal pCrDr As TransactionNatureEnum, ByVal pTrnType As TransactionTypeEnum, ByVal pAmount As Decimal, ByVal pScrollID As Integer, ByVal pTDBatchNo As Integer, ByVal pEntryNode As Integer, ByVal pOperator As Integer, ByVal pCurrencyCode As String, ByVal pVoucherType As VoucherTypesEnum, ByVal pVoucherTakenFrom As ModuleTypesEnum, Optional ByVal pParticulars As String = "") As Boolean
        Try
            ' Only an amount of exactly 0 is skipped. Negative amounts are posted as given.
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
            mvarEntryNode = pEntryNode
            ' The entry node also serves as the authorisation node, and the operator as the
            ' supervisor, so the entry is authorised by the same node and operator that enter it.
            mvarAuthorisationNode = pEntryNode
            mvarOperator = pOperator
            mvarSupervisor = pOperator
            mvarAuthorised = EnumClass.YesNoEnum.Yes
            mvarStatus = 0
            mvarSystemGenerated = 1
            ' Fields not assigned here, such as working balance, funds transfer flag and
            ' transaction code, keep the values left by the previous insert on this object.
            mvarCashierAuto = 0
            If pParticulars <> "" Then Particulars = pParticulars
            ' Returns InsertUpdateRecord's result directly. Errors are wrapped and rethrown as in
            ' GenerateInterBranchTrans.
            Return InsertUpdateRecord(DataUpdateEnum.Insert)
        Catch Excp As Exception
            Throw LANVOVEXError(Excp, "GeneratePointerCommEntry", g_modName)
        End Try
    End Function

End Class
