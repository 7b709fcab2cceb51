' Handles NPA (non-performing asset) bookkeeping for advance and loan accounts: reversing
' receivable interest, spreading a customer-level NPA code to that customer's other accounts with
' fresh provisions, and applying amounts received on an NPA account. MarkAmountReceivedForNPAAc
' first calls UpdateRecMarkInIntMst to mark the receipt against pending interest and tax rows. It
' then uses the receipt to reverse interest provision first and principal provision second.
' CustomerOthAcNPAMarking reverses each account's old code before inserting the new master,
' provision and account-marking records, so that order must be kept.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.CBSData
Imports SolrozaEnumeration.EnumCustomerModule
Imports SolrozaEnumeration.EnumModuleCodes
Imports SolrozaEnumeration.EnumTransactionNature
Imports SolrozaEnumeration.EnumTransType
Imports SolrozaEnumeration.EnumvoucherType
Imports SolrozaEnumeration.EnumModuleTypes
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports SolrozaEnumeration
Imports VB = Microsoft.VisualBasic
Imports System.Transactions

Partial Public Class bNpaCal
    Inherits BusinessCommon
    ''' <summary>
    ''' Posts a balanced contra pair for pIntInd3Amt: a debit on the NPA interest account from
    ''' GetNPAInterestCrAc and a credit on the account type's InterestReceivedAccount. It returns
    ''' False with the Msg1080 text plus "|" only when the account type has no parameter row for the
    ''' currency. It still returns True without posting anything when either ledger account resolves
    ''' to zero.
    ''' </summary>
    Private Function GenerateIndInd3Vouchers(ByVal pAcno As Double, ByVal pBaseType As Integer, ByVal pIntInd3Amt As Double, ByVal pBranchCode As Long, ByVal pWorkingDate As Date, ByVal pOpr As Long, ByVal pEntryNode As Long, ByRef pOutErrStr As String, ByVal pCurrencyCode As String) As Boolean

        Dim objVoucher As Solroza.Banking.CBS.CBSData.dAccountType
        Dim objDailyTransactions As bDailyTransactions
        Dim dtParameter As DataTable
        Dim mIntIndAcno As Double
        Dim mIntNPAReceivableAcNo As Double
        Dim mNarration As String
        Try
            objVoucher = New dAccountType
            dtParameter = objVoucher.GetRecord(gAccountType(pAcno), pCurrencyCode)
            If dtParameter.Rows.Count = 0 Then
                pOutErrStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1080") & "|"
                Return False
            End If
            ' A null receivable account becomes 0, which later suppresses both vouchers.
            mIntNPAReceivableAcNo = IIf(IsDBNull(dtParameter.Rows(0)("InterestReceivedAccount")) = True, 0.0, dtParameter.Rows(0)("InterestReceivedAccount"))

            mIntIndAcno = GetNPAInterestCrAc(gBranchCode(pAcno), 0, pAcno, 0, "", pOpr, pEntryNode, pWorkingDate, True, mNarration, pCurrencyCode)
            objDailyTransactions = New bDailyTransactions
            With objDailyTransactions
                ' The vouchers are posted only when both ledger accounts exist, so a single
                ' unbalanced leg is never written.
                If mIntNPAReceivableAcNo > 0.0# And mIntIndAcno > 0 Then
                    If mIntIndAcno > 0 Then
                        .AcNo = mIntIndAcno : .BranchCode = gBranchCode(pAcno) : .AcType = gAccountType(.AcNo)
                        .CrDr = TransactionNatureEnum.Debit : .TrnType = TransactionTypeEnum.Contra
                        .VoucherType = VoucherTypesEnum.DebitVoucher : .VoucherTakenFrom = ModuleTypesEnum.Advances
                        .Particulars = "Receivable Interest Reversed Against Party A/c# " & pAcno : .Amount = pIntInd3Amt : .OperatorID = pOpr
                        .Supervisor = pOpr : .EntryNode = CShort(pEntryNode) : .AuthorisationNode = CShort(pEntryNode) : .Authorised = 1
                        .CurrencyAmount = .Amount : .CurrencyRate = 1 : .TrnProcessType = TransProcessEnum.TransferTransactionOpr
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End If
                    If mIntNPAReceivableAcNo > 0.0# Then
                        ' The credit leg reuses the same object, so voucher type, operator,
                        ' supervisor, nodes, authorisation, currency rate and the party's branch
                        ' code carry over from the debit leg; only the fields set here change.
                        .AcNo = mIntNPAReceivableAcNo : .AcType = gAccountType(.AcNo) : .CrDr = TransactionNatureEnum.Credit : .TrnType = TransactionTypeEnum.Contra : .Amount = pIntInd3Amt
                        .TrnProcessType = TransProcessEnum.TransferTransactionOpr : .Particulars = "Receivable Interest Reversed Against Party A/c# " & pAcno
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End If
                End If
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateIntInd3Vouchers", g_modName)
        Finally
            objVoucher = Nothing : dtParameter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Public entry point that only delegates to CustomerOthAcNPAMarking and wraps any exception.
    ''' </summary>
    Public Function CallCustOthAcMarking(ByVal pWorkingDate As Date, ByVal pOpr As Long, ByVal pIndicator As Integer) As Boolean
        Try
            Return CustomerOthAcNPAMarking(pWorkingDate, pOpr, pIndicator)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CallCustOthAcMarking", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Applies NPA reason 6, a customer-level code, to that customer's other advance or loan
    ''' accounts. For each account whose stored code differs from the customer code, it reverses the
    ''' old marking and inserts a new NPA master row. It then adds interest and principal provision
    ''' rows from the new code's rates and marks the account itself. It returns False only when
    ''' reason 6 applies to neither advances nor loans, and True otherwise, including when reason 6
    ''' is not set up.
    ''' </summary>
    Private Function CustomerOthAcNPAMarking(ByVal pWorkingDate As Date, ByVal pOpr As Long, ByVal pIndicator As Integer) As Boolean
        Dim mTransType As Integer
        Dim mAcno As Double = 0
        Dim mOldCustNPACode As Integer
        Dim mNewCustNPACode As Integer
        Dim mClearBalance As Double
        Dim mIntProRate As Double
        Dim mAmtProRate As Double
        Dim mDrIntInd As Integer
        Dim mMarkAccNPA As Integer
        Dim mAdvApp, mLoanApp As Boolean
        Dim objCustAcNPACal As biNPAAcMaster
        Dim objNPACalAmount As dAccountMaster
        Dim objNpaCal As dNpaCal
        Dim objInterestMaster As dInterestMaster
        Dim objNPAParameter As biNPAParameter
        Dim objNPAAcMaster As biNPAAcMaster
        Dim objNPAProvisionMaster As biNPAProvisionMaster
        Dim mIntProRate1, mIntProRate2, mIntProRate3, mIntProRate4 As Double

        Dim objNPAReasonParameter As biNPAReason
        Dim dtNPA As DataTable
        Dim mAmount As Double
        Dim mStartdateforInterest As Date
        Try
            objNPAReasonParameter = New biNPAReason
            objNpaCal = New dNpaCal
            If objNPAReasonParameter.GetRecord(6) Then '' Customer On Balance Code applied on other account (advance or loan) of that customer
                '' and code applied on other accounts (advance or loan) of same customer
                If objNPAReasonParameter.AdvApply = 1 Then mAdvApp = True
                If objNPAReasonParameter.LoanApply = 1 Then mLoanApp = True
                If mAdvApp = False And mLoanApp = False Then Return False
                '' Update Max Cust Code in cbs_cust_npa_mst for that customer
                objNpaCal.UpdateMaxCustNPACode(pWorkingDate, mAdvApp, mLoanApp, False)
                objNpaCal.UpdateNPACodeWithNew(pWorkingDate, 1, mAdvApp, mLoanApp, False)

                dtNPA = objNpaCal.GetCustAcForNPAProvsion(pWorkingDate, 1, False)
                If dtNPA.Rows.Count = 0 Then Return True

                objNPAParameter = New biNPAParameter
                objNPAAcMaster = New biNPAAcMaster
                objNPAProvisionMaster = New biNPAProvisionMaster

                '' First Fetch All Records (Base And Normal Where Old And New Matches Are First)
                For I As Integer = 0 To dtNPA.Rows.Count - 1
                    mNewCustNPACode = IIf(IsDBNull(dtNPA.Rows(I)("CustNPACode")) = True, 0, dtNPA.Rows(I)("CustNPACode"))
                    mOldCustNPACode = IIf(IsDBNull(dtNPA.Rows(I)("NPACode")) = True, 0, dtNPA.Rows(I)("NPACode"))

                    mClearBalance = IIf(IsDBNull(dtNPA.Rows(I)("ClearBalance")) = True, 0, dtNPA.Rows(I)("ClearBalance"))

                    ' Accounts whose code already equals the customer code are skipped, so a rerun
                    ' on the same date does not duplicate provisions.
                    If mOldCustNPACode <> mNewCustNPACode Then

                        '' First Reverse Old Code against which it is marked
                        objNpaCal.ReverseStatusInNPA_Mst_Prov(dtNPA.Rows(I)("AcNo"), mOldCustNPACode, pWorkingDate, 1, True)

                        ' Only a negative old code skips the re-marking; an account with no
                        ' previous code reads as 0 and is still processed.
                        If mOldCustNPACode >= 0 Then
                            ' The loaded current row is flagged as reversed. The same object then
                            ' holds those loaded values when it is reused for the insert below, so
                            ' fields not set there keep them.
                            If objNPAAcMaster.GetCurrentNPAAcDetails(dtNPA.Rows(I)("AcNo")) Then
                                objNPAAcMaster.IsReversed = 1
                                objNPAAcMaster.InsertUpdateRecord(DataUpdateEnum.Update)
                            End If
                            objInterestMaster = New dInterestMaster
                            objInterestMaster.GetStartDateSinceIntPending(dtNPA.Rows(I)("AcNo"), mStartdateforInterest)
                            ' mAmount receives the total interest still pending for the account
                            ' and becomes the base of the interest provision.
                            objInterestMaster.GetTotInterestPendingSince(dtNPA.Rows(I)("AcNo"), mStartdateforInterest, mAmount)
                            If mStartdateforInterest <> Date.MinValue Then mStartdateforInterest = pWorkingDate

                            ' If no parameter row exists for the new code, the rates and
                            ' indicators are zero for this account.
                            mIntProRate = 0 : mAmtProRate = 0 : mDrIntInd = 0 : mMarkAccNPA = 0
                            If (objNPAParameter.GetRecordByCode(mNewCustNPACode)) Then
                                mIntProRate = objNPAParameter.IntProRate
                                mAmtProRate = objNPAParameter.AmtProRate
                                mDrIntInd = objNPAParameter.DrIntIndicator
                                mMarkAccNPA = objNPAParameter.MarkAcAsNPA

                            End If
                            ' The new master row has status 2 and records reason 6 as the cause,
                            ' effective on the working date.
                            With objNPAAcMaster
                                .Acno = dtNPA.Rows(I)("AcNo")
                                .BranchCode = gBranchCode(.Acno)
                                .NPACode = mNewCustNPACode
                                .DateofCal = pWorkingDate
                                .EffDate = pWorkingDate
                                .NpaReasion6 = 1
                                .OperatorID = pOpr
                                .IsReversed = 0
                                .Status = 2
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End With
                            objNPAProvisionMaster = New biNPAProvisionMaster

                            ' Interest provision is pending interest times IntProRate percent. For
                            ' example, 20000 pending at 50% gives 10000, stored as nature 1. A
                            ' zero rate or zero pending interest writes no row.
                            If mAmount * mIntProRate / 100 > 0.0# Then
                                With objNPAProvisionMaster
                                    .Acno = dtNPA.Rows(I)("AcNo")
                                    .DateofCalculation = pWorkingDate
                                    .NPACode = mNewCustNPACode
                                    .BaseAmount = mAmount
                                    .ProvisionRate = mIntProRate
                                    .Provision = (mAmount * mIntProRate / 100)
                                    .NpaNature = 1
                                    .NetAmount = .Provision
                                    .OperatorID = pOpr
                                    .Status = 2
                                    .IsReversed = 0
                                    .ToGenerateVoucher = 1
                                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                                End With
                            End If


                            ' Principal provision applies AmtProRate to the clear balance without
                            ' its pending interest, taking the balance's absolute value because
                            ' debit balances can be negative. For example, a balance of -100000
                            ' with 20000 pending at 10% gives (100000-20000)*10/100 = 8000.
                            ' BaseAmount still stores the signed balance.
                            If (Math.Abs(mClearBalance) - mAmount) * mAmtProRate / 100 > 0.0# Then
                                With objNPAProvisionMaster
                                    .Acno = dtNPA.Rows(I)("AcNo")
                                    .DateofCalculation = pWorkingDate
                                    .NPACode = mNewCustNPACode
                                    .BaseAmount = mClearBalance
                                    .ProvisionRate = mAmtProRate
                                    .Provision = (Math.Abs(mClearBalance) - mAmount) * mAmtProRate / 100
                                    .NpaNature = 2
                                    .NetAmount = .Provision
                                    .OperatorID = pOpr
                                    .Status = 2
                                    .IsReversed = 0
                                    .ToGenerateVoucher = 1
                                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                                End With
                            End If


                            ''POPTO 9.X.2 TO Mark Account Also
                            If mMarkAccNPA = 1 Then mDrIntInd = 3

                            objNPACalAmount = New dAccountMaster
                            objNPACalAmount.MarkAccountNPA(dtNPA.Rows(I)("AcNo"), mNewCustNPACode, _
                                                           pWorkingDate, 0.0, mDrIntInd, 0)
                            objNPACalAmount = Nothing
                        End If
                    End If
                Next

            Else
                Return True '' No Customer Code to apply
            End If


            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CustomerOthAcNPAMarking", g_modName)
        Finally
            dtNPA = Nothing : objNPACalAmount = Nothing : objNPAParameter = Nothing : objNPAReasonParameter = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Applies a receipt on an NPA account. It first marks the receipt in the interest master and
    ''' then reverses provision up to the amount received, interest provision first and principal
    ''' next. It posts reversal vouchers through GenerateProvVouchers and records the reversed
    ''' amounts against the account's current NPA code. It returns True early when there is no
    ''' provision to reverse.
    ''' </summary>
    Public Function MarkAmountReceivedForNPAAc(ByVal pAcno As Double, ByVal pAmount As Double, ByVal pBranchCode As Long, ByVal pWorkingDate As Date, ByVal pOpr As Long, ByVal pEntryNode As Long, ByVal pCurrencyCode As String) As Boolean
        Dim mNpaCodeOnDate As Integer
        Dim mIntAmount As Double
        Dim mPriAmount As Double
        Dim mRemAmount As Double
        Dim mIntProvAmount As Double
        Dim mPriProvAmount As Double
        Dim objNpaProvMst As diNPAProvisionMaster
        Dim objNpaCal As biNPAAcMaster
        Dim objNPAProv As biNPAProvisionMaster
        Try
            ' This call runs before anything else, so interest and tax receipts are marked even
            ' when no provision exists to reverse.
            UpdateRecMarkInIntMst(pAcno, pAmount, pWorkingDate)
            mRemAmount = pAmount

            objNpaCal = New biNPAAcMaster
            With objNpaCal
                If .GetCurrentNPAAcDetails(pAcno) Then
                    ' With no current NPA row, the code stays 0 and provision amounts are looked
                    ' up for code 0.
                    mNpaCodeOnDate = .NPACode
                End If
            End With
            objNpaCal = Nothing

            mIntAmount = 0 : mPriAmount = 0
            objNpaProvMst = New diNPAProvisionMaster
            objNpaProvMst.GetReverseInt_PrinProvAmt(pAcno, mNpaCodeOnDate, pWorkingDate, mIntAmount, mPriAmount, "", 0D)

            If mIntAmount = 0.0# And mPriAmount = 0.0# Then Return True
            ' The receipt covers interest provision first. For example, receiving 5000 against
            ' interest 3000 and principal 4000 reverses 3000 of interest and leaves 2000 for
            ' principal.
            If mIntAmount > 0.0# Then
                If mRemAmount < mIntAmount Then
                    mIntAmount = mRemAmount ''Full Int Amount Can't be Reversed so receive party rec amount in Int
                End If
                mRemAmount = mRemAmount - mIntAmount
            End If

            ' The leftover is capped to the principal provision; in the example above, 2000 of the
            ' 4000 principal is reversed.
            If mRemAmount > 0.0# And mPriAmount > 0.0# Then
                If mRemAmount < mPriAmount Then
                    mPriAmount = mRemAmount ''Full Prin Amount Can't be Reversed so receive party rec amount in Prin
                End If
            End If

            ' When the receipt was fully used on interest, no principal provision is reversed.
            If mRemAmount <= 0.0# Then mPriAmount = 0.0#
            GenerateProvVouchers(True, mIntAmount, mPriAmount, pAcno, pBranchCode, pWorkingDate, mNpaCodeOnDate, pOpr, pEntryNode, "", "", pCurrencyCode)
            ' The provision master is updated with exactly the amounts passed to the voucher
            ' generation, so ledger and provision records stay in step.
            objNpaProvMst.UpdateReverseAmtWhenCredit(pAcno, mNpaCodeOnDate, mIntAmount, mPriAmount, pWorkingDate)

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAmountReceivedForNPAAc", g_modName)
        Finally
            objNpaCal = Nothing : objNPAProv = Nothing : objNpaProvMst = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Spreads a received amount over the account's interest rows in the order they are returned.
    ''' For each row, it first takes the outstanding tax as TaxRate percent of what remains, capped
    ''' at the unpaid tax. It then takes interest up to Amount less AmountRec and TaxRecAmount. It
    ''' writes both into the row, and it stops as soon as the money runs out or a row with a zero
    ''' amount is reached.
    ''' </summary>
    Public Function UpdateRecMarkInIntMst(ByVal pAcno As Double, ByVal pAmount As Decimal, ByVal pTrnDate As Date) As Boolean
        Dim mInterestMatDate As Date
        Dim mProvNpaCode As Integer
        Dim mOldAmount, mAmountRec, mRemAmount, mIntAmount, mTaxAmount, mTaxAmountRec As Decimal
        Dim mTotTaxAmount As Decimal
        Dim mAmount As Decimal
        Dim mTaxRate As Single
        Dim dtMaturity As DataTable
        Dim objInterestMaster As dInterestMaster

        Dim dsMaturity As System.Data.DataSet
        Try
            objInterestMaster = New dInterestMaster

            dtMaturity = objInterestMaster.GetRecordsForIntRecMarking(pAcno)

            ' Having no rows, or a null table, is not an error: nothing is marked.
            If dtMaturity Is Nothing Then Return True
            If dtMaturity.Rows.Count = 0 Then Return True

            mRemAmount = pAmount

            For Each dRow As DataRow In dtMaturity.Rows
                mTaxAmount = 0.0# : mIntAmount = 0.0#
                mOldAmount = IIf(IsDBNull(dRow("Amount")) = True, 0, dRow("Amount"))
                mAmountRec = IIf(IsDBNull(dRow("AmountRec")) = True, 0, dRow("AmountRec"))
                mTaxRate = IIf(IsDBNull(dRow("TaxRate")) = True, 0, dRow("TaxRate"))
                mTotTaxAmount = IIf(IsDBNull(dRow("TaxAmount")) = True, 0, dRow("TaxAmount"))
                mTaxAmountRec = IIf(IsDBNull(dRow("TaxRecAmount")) = True, 0, dRow("TaxRecAmount"))

                ' The apply date falls back to the transaction date when the column is not a date
                ' or holds Date.MinValue.
                If IsDate(dRow("IntApplyDate")) = True Then
                    If dRow("IntApplyDate") = Date.MinValue Then
                        mInterestMatDate = pTrnDate
                    Else
                        mInterestMatDate = CDate(dRow("IntApplyDate"))
                    End If
                Else
                    mInterestMatDate = pTrnDate
                End If

                ' A zero-amount row ends the whole method, not just this row, so later rows stay
                ' unmarked.
                If mOldAmount = 0.0# Then Return True
                If mRemAmount <= 0.0# Then Return True '' we will receive tax amount first

                ' Tax share example: 1000 remaining at a 10% tax rate gives 100. If only 50 of tax
                ' is unpaid, 50 is taken and 950 remains.
                mTaxAmount = mTotTaxAmount - mTaxAmountRec
                If mTaxAmount > 0.0# Then
                    '' To Received Amt = Recevived Amount * tax Rate/100
                    mIntAmount = CSng(mRemAmount) * mTaxRate / 100
                    If mIntAmount >= mTaxAmount Then
                        mRemAmount = mRemAmount - mTaxAmount
                        mIntAmount = mTaxAmount
                    Else
                        mRemAmount = mRemAmount - mIntAmount
                    End If
                End If


                ' Continuing the example, a row of 800 with nothing received takes 800, leaving
                ' 150 for the next row. When less remains than is due, all of it goes to this row
                ' and the remainder becomes zero.
                If mRemAmount >= (mOldAmount - mAmountRec - mTaxAmountRec) Then '' balance amount to be received is less then remaining amount to be received

                    mAmountRec = mOldAmount - mAmountRec - mTaxAmountRec
                    mRemAmount = mRemAmount - mAmountRec
                Else
                    mAmountRec = mRemAmount
                    mRemAmount = 0.0#
                End If

                ' mIntAmount holds the tax portion at this point and is passed as the tax received
                ' alongside mAmountRec.
                If mAmountRec > 0.0# Or mIntAmount > 0.0# Then
                    '' In Int Tax And Prin Amount Received
                    objInterestMaster.UpdateInt_TaxAmountRecMarking(dRow("Auto"), mInterestMatDate, pAcno, mAmountRec, mIntAmount, pTrnDate)
                End If
            Next
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateRecMarkInIntMst", g_modName)
        Finally
            objInterestMaster = Nothing : dtMaturity = Nothing
        End Try
    End Function

End Class
