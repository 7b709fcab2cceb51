' Posts accounting vouchers for four batch jobs: GL revaluation gain or loss, moving unclaimed
' accounts to a new account type, bad debt provision with reversal of the previous provision, and
' moving foreign-currency P&L balances into local currency. Each job gets its rows from a new
' dFriTrans, then posts paired legs. Some jobs set the instance's BranchCode, Acno, TrnType,
' CreditDebit, Amount and Particulars before each DailyTransaction call; others go through
' bAcTypeTransfer or bDailyTransactions objects. Fields left unchanged between two legs carry
' over, so the legs of a pair share branch, type and amount. Every Catch rethrows through
' LANVOVEXError, and some first write to SaveFriTransErrorLog.
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bFriTrans
    Inherits BusinessCommon

    ''' <summary>
    ''' Delegates the check of the three revaluation dates to the data layer, which returns the
    ''' verdict and fills pErrorMessage through ByRef. Any exception is logged, then wrapped and
    ''' rethrown, so callers never get False for a crash.
    ''' </summary>
    Public Function ValidateGLRevaluationDate(ByVal pPreviousStartDate As Date, ByVal pStartDate As Date, ByVal pEndDate As Date, ByRef pErrorMessage As String) As Boolean
        Dim mdFriTrans As dFriTrans
        Try
            mdFriTrans = New dFriTrans
            Return mdFriTrans.ValidateGLRevaluationDate(pPreviousStartDate, pStartDate, pEndDate, pErrorMessage)
        Catch ex As Exception
            SaveFriTransErrorLog("ValidateGLRevaluationDate Error : " & ex.Message.ToString)
            Throw LANVOVEXError(ex, "ValidateGLRevaluationDate", g_modName)
        Finally
            mdFriTrans = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The three ByRef Object arguments are filled by dFriTrans.GetRevaluationDate. They are Object
    ''' rather than Date, so they may come back as values other than dates, such as DBNull; callers
    ''' must check them before converting.
    ''' </summary>
    Public Function GetRevaluationDate(ByRef pPreviousStartDate As Object, ByRef pStartDate As Object, ByRef pEndDate As Object) As Boolean
        Dim mdFriTrans As dFriTrans
        Try
            mdFriTrans = New dFriTrans
            Return mdFriTrans.GetRevaluationDate(pPreviousStartDate, pStartDate, pEndDate)
        Catch ex As Exception
            SaveFriTransErrorLog("GetRevaluationDate Error : " & ex.Message.ToString)
            Throw LANVOVEXError(ex, "GetRevaluationDate", g_modName)
        Finally
            mdFriTrans = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the data layer's revaluation table unchanged, so callers can show it. As a side
    ''' effect, it posts a two-leg voucher for each row that passes every lookup.
    ''' </summary>
    Public Function GLRevaluation(ByVal pPreviousdate As Object, ByVal pStartDate As Object, ByVal pEndDate As Object, ByRef pErrorMessage As String) As DataTable
        Dim mdFriTrans As dFriTrans
        Dim mdt As DataTable
        Dim mAccountGL As bAccounts
        Dim mBranchMaster As bBranchMaster
        Dim mCurrency As bCurrency
        Dim mdr As DataRow

        Dim mIsFound As Boolean = False
        Dim mBranchCode As Integer
        Dim mCurrencyCode As String

        Dim mGLACNO, mPLGLACNO As Long
        Dim mAmount As Decimal

        Try
            mdFriTrans = New dFriTrans

            mdt = mdFriTrans.GLRevaluation(pPreviousdate, pStartDate, pEndDate, pErrorMessage)

            If Not mdt Is Nothing AndAlso mdt.Rows.Count > 0 Then

                ' Reset once before the loop, not per row.
                FriTrnID = 0
                mBranchMaster = New bBranchMaster
                mCurrency = New bCurrency
                mAccountGL = New bAccounts

                SaveFriTransErrorLog("Start GL Revaluation Voucher Generation")

                For Each mdr In mdt.Rows
                    ' A DBNull branch code becomes 0, and GetRecord(0) then decides whether the
                    ' row is skipped.
                    mBranchCode = IIf(IsDBNull(mdr("branchcode")), 0, mdr("branchcode"))

                    mAmount = CDec(mdr("ProfitLoss"))
                    ' Rows with no gain or loss post nothing.
                    If mAmount = 0 Then Continue For

                    mIsFound = mBranchMaster.GetRecord(mBranchCode)
                    If mIsFound = False Then Continue For

                    ' The currency checked here is the branch's own currency from the branch
                    ' master, not the row's CurrencyCode column. That column is used only in the
                    ' Particulars text.
                    mCurrencyCode = mBranchMaster.CurrencyCode.ToString.Trim
                    If mCurrencyCode = "" Then Continue For

                    mIsFound = mCurrency.GetRecord(mCurrencyCode)
                    If mIsFound = False Then Continue For


                    ' Only branches whose currency is the base currency post vouchers. For any
                    ' other currency the row passes through this If without posting.
                    If mCurrency.IsBaseCurrency = 1 Then
                        ' On a gain, the Contra leg goes to the revaluation GL and the Credit leg
                        ' to the revaluation P&L; a loss swaps them. Example: ProfitLoss -250 puts
                        ' a Contra of 250 on AssetLiabilityRevPLAcNo and a Credit of 250 on
                        ' AssetLiabilityRevGLAcNo, both marked " Loss ".
                        If mAmount > 0 Then
                            mGLACNO = mCurrency.AssetLiabilityRevGLAcNo
                            mPLGLACNO = mCurrency.AssetLiabilityRevPLAcNo
                        Else
                            mGLACNO = mCurrency.AssetLiabilityRevPLAcNo
                            mPLGLACNO = mCurrency.AssetLiabilityRevGLAcNo
                        End If


                        ' Both accounts must be configured (nonzero) and must exist as account
                        ' records, or the row is skipped with no log entry.
                        If mGLACNO = 0 Or mPLGLACNO = 0 Then Continue For

                        mIsFound = mAccountGL.GetOnlyAccountsRecord(mGLACNO)
                        If mIsFound = False Then Continue For

                        mIsFound = mAccountGL.GetOnlyAccountsRecord(mPLGLACNO)
                        If mIsFound = False Then
                            Continue For
                        End If


                        ' The second leg changes only Acno, CreditDebit and Particulars.
                        ' BranchCode, TrnType and the absolute Amount carry over from this first
                        ' leg.
                        BranchCode = mBranchCode
                        Acno = mGLACNO
                        TrnType = CInt(TransactionTypeEnum.Funds_Realized)
                        CreditDebit = TransactionNatureEnum.Contra
                        Amount = Math.Abs(mAmount)
                        Particulars = "GL/PL Revaluation " & IIf(mAmount > 0, " Gain ", " Loss ") & " For Branch " & BranchCode & " And Currency : " & mdr("CurrencyCode").ToString
                        DailyTransaction()

                        Acno = mPLGLACNO
                        CreditDebit = TransactionNatureEnum.Credit
                        Particulars = "GL/PL Revaluation " & IIf(mAmount > 0, " Gain ", " Loss ") & " For Branch " & BranchCode & " And Currency : " & mdr("CurrencyCode").ToString
                        DailyTransaction()

                    End If


                Next
                SaveFriTransErrorLog("Complete GL Revaluation Voucher Generation")

            End If

            Return mdt
        Catch ex As Exception
            SaveFriTransErrorLog("GL Revaluation Voucher Generation Error : " & ex.Message.ToString)
            Throw LANVOVEXError(ex, "GLRevaluation", g_modName)
        Finally
            mdFriTrans = Nothing
            ' The helper objects are created only when rows exist, so they may still be Nothing
            ' here. That is why each Dispose call is guarded.
            If Not mBranchMaster Is Nothing Then mBranchMaster.Dispose()
            mBranchMaster = Nothing
            If Not mCurrency Is Nothing Then mCurrency.Dispose()
            mCurrency = Nothing
            If Not mAccountGL Is Nothing Then mAccountGL.Dispose()
            mAccountGL = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Starts as True and becomes False once any account's balance move fails. The loop still goes
    ''' on with the remaining accounts, so a False result can sit alongside accounts that did
    ''' transfer.
    ''' </summary>
    Public Function TransferUnclaimedAc(ByVal mWorkingDate As Object, ByVal mTerminalId As Integer, ByVal mOpr As Integer) As Boolean
        Dim dFriTrans As dFriTrans
        Dim dt As DataTable
        Dim dr As DataRow
        Dim ErrorInfo As String
        Dim isAccTransfered As Boolean
        Dim mOldStatus As AccountStatusEnum
        Dim mOldClosingDate As Object
        Try
            TransferUnclaimedAc = True
            dFriTrans = New dFriTrans
            dt = dFriTrans.GetRecordsForUnclaimedAccounts(mWorkingDate)
            For Each dr In dt.Rows
                ' A new transfer object per row keeps field values from one account out of the
                ' next.
                Dim bAcTypeTransfer As New bAcTypeTransfer
                ' Accounts the transfer object rejects are skipped silently. ErrorInfo is
                ' overwritten on every call and never returned.
                If Not bAcTypeTransfer.IsvalidAcForTransfer(CDbl(dr("AcNo")), ErrorInfo) Then Continue For
                Dim acc As New bAccounts
                ' Loads the account so its status and closing date can be captured and later
                ' restored.
                acc.GetRecord(CDbl(dr("AcNo")), Nothing, 0, 0.0F, True, True)
                With bAcTypeTransfer
                    .BranchCode = CInt(gBranchCode(CDbl(dr("AcNo"))))
                    .FromAcNo = Val(dr("AcNo") & "")
                    ' The target account number is built from the source account's branch and
                    ' serial number plus the row's npaactype.
                    .ToAcNo = GetNewAc(Val(dr("AcNo") & ""), Val(dr("npaactype") & ""))
                    .Amount = Val(dr("ClearBalance") & "")
                    .Authorised = BooleanEnum.BooleanFalse
                    .EntryNode = mTerminalId
                    .Opr = mOpr
                    .Spr = mOpr
                    .Authorised = BooleanEnum.BooleanTrue
                    .AuthoNode = mTerminalId
                    .Status = 3
                    .AuthoNode = mTerminalId
                    ' The account is closed and its balance moved only after the transfer record
                    ' inserts. A failed insert leaves the account untouched; a failed move opens
                    ' the account again as it was and makes the result False.
                    If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        mOldStatus = acc.Status
                        mOldClosingDate = acc.ClosingDate
                        acc.Status = AccountStatusEnum.AccountClosed
                        acc.ClosingDate = mWorkingDate
                        acc.InsertUpdateRecord(DataUpdateEnum.Update)
                        isAccTransfered = .TransferAccount(.FromAcNo, .ToAcNo, .Amount)
                        If Not isAccTransfered Then
                            ErrorInfo = .ErrorStr
                            acc.Status = mOldStatus
                            acc.ClosingDate = mOldClosingDate
                            acc.InsertUpdateRecord(DataUpdateEnum.Update)
                            TransferUnclaimedAc = False
                            Continue For
                        End If
                    End If
                End With
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "TransferUnclaimedAc", g_modName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Concatenates the branch code, the new type padded to three digits and the account number
    ''' padded to six, then parses the result as a Double. Example: branch 12, type 45, account 789
    ''' gives "12" &amp; "045" &amp; "000789" = 12045000789. Any exception is swallowed, and the
    ''' function then returns 0, the Double default.
    ''' </summary>
    Private Function GetNewAc(ByVal pOldAcno As Double, ByVal pNewActype As Integer) As Double
        Dim NewAc As Double
        Try
            NewAc = CDbl(gBranchCode(pOldAcno) & pNewActype.ToString("000") & gAccountNumber(pOldAcno).ToString("000000"))
            Return NewAc
        Catch ex As Exception
        End Try
    End Function
    Public Function BaddebtProvision(ByVal mWorkingDate As Object) As Boolean
        Dim mdFriTrans As dFriTrans
        Dim mdt As DataTable
        Dim mdr As DataRow
        Dim mLastProvAmt As Decimal
        Try
            mdFriTrans = New dFriTrans
            mdt = mdFriTrans.GetRecordsForProvisonOfBadDebts(mWorkingDate)
            Dim bLoanAccountTypePara As New bLoanAccountTypePara
            For Each mdr In mdt.Rows
                ' Rows whose loan type parameters can't be loaded for that AcType and currency are
                ' skipped entirely, and their provision dates are not moved.
                If Not bLoanAccountTypePara.GetRecord(CInt(mdr("AcType")), CStr(mdr("CurrencyCode"))) Then
                    Continue For
                End If
                If (Val(mdr("CreditGLAc") & "") <> 0 And Val(mdr("DebitPlAc") & "")) = 0 Then Continue For
                '' For Reversal Of Last Provision
                If Val(mdr("LastProvAmt") & "") <> 0 Then
                    BranchCode = CInt(mdr("BranchCode"))
                    Acno = CDbl(mdr("CreditGLAc"))
                    TrnType = TransactionTypeEnum.Funds_Realized
                    CreditDebit = TransactionNatureEnum.Contra
                    Amount = CDec(Format(Math.Abs(Val(mdr("LastProvAmt") & "")), "0.00"))
                    Particulars = "Bad Debt Provision Reversal For A/c type:" & mdr("AcType") & "/" & mdr("CurrencyCode")
                    DailyTransaction()
                    Acno = CDbl(mdr("DebitPlAc"))
                    CreditDebit = TransactionNatureEnum.Credit
                    DailyTransaction()
                End If
                '' For New Provision
                mLastProvAmt = (Math.Abs(Val(mdr("Balance") & "")) * (Val(mdr("RatePer") & "")) / 100)
                If mLastProvAmt = 0 Then
                    ' A zero provision skips posting but still falls through to the date update
                    ' below.
                    GoTo NextRecord
                End If
                BranchCode = CInt(mdr("BranchCode"))
                Acno = CDbl(mdr("DebitPlAc"))
                TrnType = TransactionTypeEnum.Funds_Realized
                CreditDebit = TransactionNatureEnum.Contra
                Amount = CDec(Format(Math.Abs(mLastProvAmt), "0.00"))
                Particulars = "Bad Debt Provision For A/c type:" & mdr("AcType") & "/" & mdr("CurrencyCode") _
                & " On Amount " & Math.Abs(Val(mdr("Balance") & "")).ToString("0.00") _
                & " @ " & Math.Abs(Val(mdr("RatePer") & "")).ToString("0.00")
                DailyTransaction()
                Acno = CDbl(mdr("CreditGLAc"))
                CreditDebit = TransactionNatureEnum.Credit
                DailyTransaction()
NextRecord:
                '' Set New Provision Date.
                With bLoanAccountTypePara
                    .ProvisionDate = WorkingDate
                    ' Converts the working date to the region calendar, adds one region month,
                    ' then converts back, so the next date follows region month lengths.
                    .NextProvisionDate = GetEnglishDate(AddRegionMonths(GetRegionDate(WorkingDate), 1))
                    .InsertUpdateRecord(DataUpdateEnum.Update)
                End With
            Next
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "BaddebtProvision", g_modName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' A plain pass-through to the data layer. Unlike the revaluation methods, it writes nothing to
    ''' SaveFriTransErrorLog before rethrowing.
    ''' </summary>
    Public Function GenerateFXRWAFaltFile(ByVal FromDate As Object, ByVal ToDate As Object, ByVal FromCurrency As String, ByVal ToCurrency As String, ByVal FromBranch As Integer, ByVal ToBranch As Integer) As DataTable
        Dim mdFriTrans As dFriTrans
        Try
            mdFriTrans = New dFriTrans
            Return mdFriTrans.GenerateFXRWAFaltFile(FromDate, ToDate, FromCurrency, ToCurrency, FromBranch, ToBranch)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateFXRWAFaltFile", g_modName)
        Finally
            mdFriTrans = Nothing
        End Try
    End Function
    ''' <summary>
    ''' For each qualifying row, posts four legs in one scroll: the foreign account and the foreign
    ''' nostro for the absolute closing balance, then the base nostro and the base P&amp;L for the
    ''' converted amount. Legs 1 and 3 take one nature and legs 2 and 4 the other, so each currency
    ''' side balances.
    ''' </summary>
    Public Sub TransferFxPLBalanceInLocalCurrency()
        Dim mdCurrency As New Solroza.Banking.CBS.CBSData.dCurrency
        Dim mNostroAccount As Double
        Dim mdFriTrans As dFriTrans
        Dim mdt As DataTable
        Dim mdr As DataRow
        Dim mTrnRoundamount As Decimal
        Dim mScrollID, mTDBatchNumn As Long
        Dim mDailyTransaction As bDailyTransactions
        Try
            mNostroAccount = mdCurrency.GetBaseCurrencyNostroGlAcno()
            '' Check for Base currency Nostro Account Number defined or not
            If mNostroAccount = 0 Then
                Exit Sub
            End If
            mdFriTrans = New dFriTrans
            mDailyTransaction = New bDailyTransactions
            mdt = mdFriTrans.GetListToTransferFXPLBalanceToLocalCurrency()
            For Each mdr In mdt.Rows
                '' First Check for Account Number of Foreign Currency P&L
                '' and Nostro Account Number should be non zero.
                If (Val(mdr("BasePLAccount") & "") <> 0 And Val(mdr("NostroGLAcno") & "") <> 0) Then
                    mDailyTransaction = New bDailyTransactions
                    With mDailyTransaction
                        ' Reset once per row. The later legs reuse this object, so entry,
                        ' authorisation, operator and voucher fields set on the first leg carry
                        ' over to all four.
                        .InitTrn()
                        .AcNo = CDbl(mdr("Acno"))
                        ' The account type comes from this class's default indexed member, keyed
                        ' by the account number.
                        .AcType = CShort(Me(.AcNo))
                        .BranchCode = CInt(mdr("branchcode"))
                        .TrnDate = WorkingDate
                        ' A DBNull or unset ValueDate falls back to the transaction date. The same rule
                        ' repeats for every leg.
                        If IsDBNull(ValueDate) Then
                            .ValueDate = .TrnDate
                        Else
                            .ValueDate = ValueDate
                        End If
                        '' Debit or credit 
                        If mdr("closingbalance") < 0 Then
                            .CrDr = CByte(TransactionNatureEnum.Credit)
                        Else
                            .CrDr = CByte(TransactionNatureEnum.Contra)
                        End If
                        .TrnType = TransactionTypeEnum.Funds_Realized
                        .Amount = Math.Abs(mdr("closingbalance"))
                        .Particulars = "Transfer Foreign Currency Balance To local Currency :" & CDbl(Val(mdr("NostroGLAcno") & ""))
                        .EntryNode = NodeID
                        .EntryTime = Now
                        .OperatorID = UserId
                        .Authorised = 1
                        .AuthorisationNode = NodeID
                        .AuthorisationTime = Now
                        .Supervisor = UserId
                        .SystemGenerated = 1
                        .VoucherTakenFrom = 1089
                        .VoucherType = 1
                        .TrnProcessType = TransProcessEnum.SystemGeneratedTransaction
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        ' The scroll and batch numbers assigned by the first insert are read back
                        ' and stamped on the other three legs, so they join the same voucher.
                        mScrollID = .ScrollID
                        mTDBatchNumn = .TDBatchNumber
                        .AcNo = CDbl(mdr("NostroGLAcno"))
                        .AcType = CShort(Me(.AcNo))
                        .Particulars = "Transfer Foreign Currency Balance To local Currency :" & mNostroAccount
                        .TrnDate = WorkingDate
                        If IsDBNull(ValueDate) Then
                            .ValueDate = .TrnDate
                        Else
                            .ValueDate = ValueDate
                        End If
                        If mdr("closingbalance") < 0 Then
                            .CrDr = CByte(TransactionNatureEnum.Contra)
                        Else
                            .CrDr = CByte(TransactionNatureEnum.Credit)
                        End If
                        .ScrollID = mScrollID
                        .TDBatchNumber = mTDBatchNumn
                        .Amount = Math.Abs(mdr("closingbalance"))
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        ' Converts the signed foreign balance with NotRate, rounds it by the row's
                        ' ROUNDOFF value, then takes the absolute value. Example: closingbalance
                        ' -1000 at rate 1.5 gives -1500, posted as 1500 on both local legs. It is
                        ' computed once and shared by both local legs.
                        mTrnRoundamount = RoundOff((mdr("closingbalance") * mdr("NotRate")), CDec(mdr("ROUNDOFF")))
                        mTrnRoundamount = Math.Abs(mTrnRoundamount)
                        ' local currency nostro account
                        .AcNo = mNostroAccount
                        .AcType = CShort(Me(.AcNo))
                        .Particulars = "Transfer Foreign Currency Balance To local Currency :" & mdr("NostroGLAcno")
                        .TrnDate = WorkingDate
                        If IsDBNull(ValueDate) Then
                            .ValueDate = .TrnDate
                        Else
                            .ValueDate = ValueDate
                        End If
                        ' Same nature as the first leg, so the local side mirrors the foreign
                        ' side.
                        If mdr("closingbalance") < 0 Then
                            .CrDr = CByte(TransactionNatureEnum.Credit)
                        Else
                            .CrDr = CByte(TransactionNatureEnum.Contra)
                        End If
                        .ScrollID = mScrollID
                        .TDBatchNumber = mTDBatchNumn
                        .Amount = mTrnRoundamount
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        ' Base Currency P&L Account
                        .AcNo = CDbl(Val(mdr("BasePLAccount") & ""))
                        .AcType = CShort(Me(.AcNo))
                        .Particulars = "Transfer Foreign Currency Balance To local Currency :" & mdr("Acno")
                        .TrnDate = WorkingDate
                        If IsDBNull(ValueDate) Then
                            .ValueDate = .TrnDate
                        Else
                            .ValueDate = ValueDate
                        End If
                        ' Opposite to the base nostro leg, which balances the two local-currency
                        ' legs.
                        If mdr("closingbalance") < 0 Then
                            .CrDr = CByte(TransactionNatureEnum.Contra)
                        Else
                            .CrDr = CByte(TransactionNatureEnum.Credit)
                        End If
                        .ScrollID = mScrollID
                        .TDBatchNumber = mTDBatchNumn
                        .Amount = mTrnRoundamount
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End With
                End If
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "TransferFxPLBalanceInLocalCurrency", g_modName)
        Finally
            mdCurrency = Nothing
        End Try
    End Sub


End Class
