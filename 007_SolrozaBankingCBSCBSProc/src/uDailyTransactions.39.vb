' Partial uDailyTransactions routines that carry the effects of a processed daily transaction into
' deposit and loan records. Rejecting a transfer scroll reloads its closure entries and rewrites
' the matching deposits' status. Authorising an advance recovery or a loan subsidy first looks up
' its side record by the instance's branch, transaction date and daily auto number. It does
' nothing when that record is missing or already authorised; otherwise it records the recovered
' amounts, rebuilds loan details and regenerates the repayment schedule. A subsidy also opens a
' separate loan account through CreateLoanSubsidyAccount, which posts and passes its own transfer
' batch through a fresh uDailyTransactions. Failures in the private routines are wrapped by
' LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions.TransactionScope

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Rejects the closure entries of a transfer scroll by setting each matching deposit back
    ''' to Closed. An empty scroll sets ErrorStr and returns False. Any exception is caught and
    ''' the function returns False with ErrorStr set to the exception message.
    ''' </summary>
    Public Function RejectDepositTransactions(ByVal pBranchId As Integer, ByVal pScrollId As Integer, ByVal pTrnDate As Object, ByVal pRejOpr As Integer, ByVal pDelNode As Integer) As Boolean
        ' Holds the result of the most recent deposit update only, and stays False when no row in
        ' the scroll qualifies, so such a scroll returns False without touching ErrorStr.
        Dim blnResult As Boolean
        Dim objDailyTransactions As New Solroza.Banking.CBS.CBSData.dDailyTransactions
        Dim ObjDepMast As bDepositMaster
        Dim loctblDelDetail As New DataTable
        Dim DelRow As DataRow

        Try
            objDailyTransactions = New dDailyTransactions
            loctblDelDetail = objDailyTransactions.GetTrnLstForTransferByScroll(pScrollId, pBranchId)

            If loctblDelDetail.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0426")
                RejectDepositTransactions = False
                Exit Function
            End If
            ObjDepMast = New bDepositMaster
            For Each DelRow In loctblDelDetail.Rows
                ' Only rows with CrDr value 3 and one of the three closure voucher types are
                ' touched; every other entry in the scroll is left as it is.
                If DelRow("CrDr") = 3 And (DelRow("VoucherType") = EnumClass.VoucherTypesEnum.ClosureCash Or DelRow("VoucherType") = EnumClass.VoucherTypesEnum.ClosureTransfer Or DelRow("VoucherType") = EnumClass.VoucherTypesEnum.ClosureAdjAmtToAdvAcc) Then
                    ' The deposit is located by the row's account number and deposit number.
                    ObjDepMast.GetRecord(DelRow("AcNo"), DelRow("DepositNumber"))
                    If (ObjDepMast Is Nothing = False) Then
                        ObjDepMast.Status = EnumClass.DepositStatusEnum.Closed
                        blnResult = ObjDepMast.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    End If


                End If

            Next
            RejectDepositTransactions = blnResult
            objDailyTransactions = Nothing
            ObjDepMast = Nothing
        Catch ex As Exception
            ErrorStr = ex.Message

        End Try

    End Function

    ''' <summary>
    ''' Authorises the advance-recovery record tied to the current transaction and restructures the
    ''' loan around the reduced balance. It returns True without changes when no such record exists
    ''' or it is already authorised.
    ''' </summary>
    Private Function UpdateLoanAdvRecovery() As Boolean
        Dim lngNewAmount As Decimal
        Dim lngNewInstAmt As Decimal
        Dim iNI As Integer
        Dim mD As Integer
        Dim mDate As DateTime
        Dim mTmp As Object
        Dim mAdvRecovery As bLoanAdvRecovery
        Dim mLnDetDc As dLoanDetails
        Dim mLnDetails As bLoanDetails
        Dim mTmpMsg As String = String.Empty
        Dim mObjDailyTransactions As bDailyTransactions
        Dim mTrnLnDetObj As bTrnLoanDetails
        Dim mTrnWrittenOffObj As dTrnWrittenOff
        Try
            mAdvRecovery = New bLoanAdvRecovery
            ' The lookup key is this instance's branch code, transaction date and daily auto
            ' number, so the record found belongs to the transaction being processed.
            If mAdvRecovery.GetRecordByDailyAuto(mvarBranchCode, mvarTrnDate, mvarAuto) = False Then
                UpdateLoanAdvRecovery = True
                Exit Function
            End If
            If mAdvRecovery.Authorised = 1 Then UpdateLoanAdvRecovery = True : Exit Function

            Accounts = New bAccounts
            Accounts.GetRecord(mvarAcNo)

            mTrnLnDetObj = New bTrnLoanDetails
            mTrnLnDetObj.BranchCode = mvarBranchCode
            mTrnLnDetObj.DailyAuto = mvarAuto
            ' Each Rec* field on the transaction detail row is the outstanding amount, due minus
            ' already recovered; for example, DueInterest 500 with RecInterest 200 records 300 of
            ' interest.
            mTrnLnDetObj.RecCharges = Accounts.LoanDetails.DueCharges - Accounts.LoanDetails.RecCharges
            mTrnLnDetObj.RecInterest = Accounts.LoanDetails.DueInterest - Accounts.LoanDetails.RecInterest
            mTrnLnDetObj.RecPenal = Accounts.LoanDetails.DuePenal - Accounts.LoanDetails.RecPenal
            mTrnLnDetObj.RecPrinciple = Accounts.LoanDetails.DuePrinciple - Accounts.LoanDetails.RecPrinciple
            mTrnLnDetObj.TrnDate = mvarTrnDate
            mTrnLnDetObj.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

            mLnDetDc = New dLoanDetails
            ' The account's loan details are adjusted for the recovery at the data layer before
            ' the recovery record is marked authorised.
            mLnDetDc.UpdateLoanDetailsForAdvRecovery(AcNo)

            ' Authorisation is saved before charges are generated; the Authorised = 1 check at the
            ' top relies on this to skip a second run for the same transaction.
            mAdvRecovery.Supervisor = mvarSupervisor
            mAdvRecovery.Authorised = 1
            mAdvRecovery.AuthoriseDate = mvarTrnDate
            mAdvRecovery.AuthorisedNode = mvarAuthorisationNode
            mAdvRecovery.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

            GenLoanAdvanceRecoveryCharges(mvarAuthorisationNode, mvarSupervisor, mAdvRecovery)

            mTmp = mvarTrnDate

            ' The old loan details are read into a separate object because Accounts.LoanDetails is
            ' replaced below. Installment type, frequency, first-installment day, last
            ' disbursement date and repayment pattern are carried over from this copy.
            mLnDetails = New bLoanDetails
            mLnDetails.GetRecord(mAdvRecovery.AcNo)

            iNI = mAdvRecovery.NewNoOfInstalment
            lngNewInstAmt = mAdvRecovery.NewInstAmt '' Except Last One
            ' The new principal is the absolute clear balance less the recovery charges, rounded
            ' to two places; a balance of -50,000.00 with charges of 250.00 gives 49,750.00.
            lngNewAmount = Math.Abs(Accounts.AccountMaster.ClearBalance) - mAdvRecovery.Charges
            lngNewAmount = System.Math.Round(lngNewAmount, 2)
            With Accounts.LoanDetails
                .Principle = Math.Abs(lngNewAmount)

                .NumberOfInst = iNI
                .FirstInstDate = mTmp
            End With

            mTrnWrittenOffObj = New dTrnWrittenOff
            mTrnWrittenOffObj.TransferToLoanOverDueHistoryWrittenOff(mTmp, mAdvRecovery.AcNo, mTmpMsg)
            ' Everything inserted below comes from this fresh object, filled from lngNewAmount,
            ' iNI, lngNewInstAmt and the saved mLnDetails.
            Accounts.LoanDetails = New bLoanDetails

            With Accounts.LoanDetails
                .Acno = mAdvRecovery.AcNo
                .BranchCode = BranchCode
                .Principle = lngNewAmount

                .NumberOfInst = iNI


                .InstallmentType = mLnDetails.InstallmentType
                .InstFrequency = mLnDetails.InstFrequency
                .InstalmentAmount = lngNewInstAmt

                ' The day of month of the previous first installment is kept as the installment
                ' day of the new schedule.
                mD = CDate(mLnDetails.FirstInstDate).Day


                ' If that day has already been reached in the transaction month, the first
                ' installment moves to the next month; otherwise it stays in the current month.
                ' Day 15 with a transaction date of 20 March gives 15 April, while day 15 with 10
                ' March gives 15 March.
                If mD <= CDate(mTmp).Day Then
                    mDate = CDate(mTmp).AddMonths(1)
                Else
                    mDate = mTmp
                End If
                ' Clamp a day the target month lacks: 31 in a 30-day month becomes 30; 31 in a
                ' 28-day month becomes 28.
                mDate = DayOfMonthOrLast(mDate.Year, mDate.Month, mD)

                .FirstInstDate = mDate
                .NextInstDate = mDate.AddMonths(1)

                .LastDisbDate = mLnDetails.LastDisbDate
                ' Maturity adds InstFrequency times NumberOfInst as days to the first installment
                ' date; a frequency of 30 with 12 installments lands 360 days after it.
                .LoanMaturityDate = DateAdd(DateInterval.Day, (.InstFrequency * .NumberOfInst), CDate(.FirstInstDate))

                .LoanRepPattern = mLnDetails.LoanRepPattern
                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                ' The repayment schedule history is saved after the new details row is inserted
                ' and before GenerateNewSchd builds the new schedule starting from installment 1.
                mTrnWrittenOffObj.SaveLoanRepaySchHistory(mAdvRecovery.AcNo)

                .GenerateNewSchd(mAdvRecovery.AcNo, 1, Supervisor, False)

            End With


            UpdateLoanAdvRecovery = True
        Catch ex As Exception
            ' Any failure is wrapped with the method name and module and rethrown, so callers see
            ' an exception rather than a False result.
            Throw LANVOVEXError(ex, "UpdateLoanAdvRecovery", g_modName)
        Finally
            mTrnLnDetObj = Nothing
            mLnDetDc = Nothing
            mAdvRecovery = Nothing
            mLnDetails = Nothing
            mTrnWrittenOffObj = Nothing
            mObjDailyTransactions = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Authorises the loan-subsidy record for the current transaction, counts the subsidy as
    ''' recovered principal, reschedules the remaining installments and opens the subsidy account.
    ''' It returns True with no changes when the record is missing or already authorised.
    ''' </summary>
    Private Function UpdateLoanSubsidy() As Boolean
        Dim mDailyTransactionObj As bDailyTransactions
        Dim mLoanSubsidyTrnObj As bLoanSubsidyTrn
        Dim iDueInstals As Integer
        Dim lngNewPrincipal As Decimal
        Dim lngNewInstallAmount As Decimal
        Dim iNewChargeMonths As Integer
        Dim curNewChgInstAmount As Decimal
        Dim mTmpMsg As String = String.Empty
        Dim mTrnLnDetObj As bTrnLoanDetails
        Dim mTrnDateObj As Object
        Dim Tot_Due_Principal As Decimal

        Try
            mLoanSubsidyTrnObj = New bLoanSubsidyTrn
            If mLoanSubsidyTrnObj.GetRecordByDailyAuto(mvarBranchCode, CDate(mvarTrnDate), mvarAuto) = False Then UpdateLoanSubsidy = True : Exit Function
            If mLoanSubsidyTrnObj.Authorised = 1 Then UpdateLoanSubsidy = True : Exit Function

            Accounts = New bAccounts
            Accounts.GetRecord(mvarAcNo)

            mTrnLnDetObj = New bTrnLoanDetails
            mTrnLnDetObj.BranchCode = mvarBranchCode
            mTrnLnDetObj.DailyAuto = mvarAuto
            mTrnLnDetObj.RecCharges = 0
            mTrnLnDetObj.RecInterest = 0
            mTrnLnDetObj.RecPenal = 0
            ' Only principal is recorded as recovered; charges, interest and penal are written as
            ' zero.
            mTrnLnDetObj.RecPrinciple = mLoanSubsidyTrnObj.Amount
            mTrnLnDetObj.TrnDate = mvarTrnDate
            mTrnLnDetObj.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)


            ' These authorisation fields persist only at the final InsertUpdateRecord, so an early
            ' exit below returns False and leaves the subsidy record unauthorised in storage.
            mLoanSubsidyTrnObj.Supervisor = mvarSupervisor
            mLoanSubsidyTrnObj.Authorised = 1
            mLoanSubsidyTrnObj.AuthoriseDate = mvarTrnDate
            mLoanSubsidyTrnObj.AuthorisedNode = mvarAuthorisationNode


            mTrnDateObj = mvarTrnDate
            Accounts = New bAccounts
            If Accounts.GetRecord(mLoanSubsidyTrnObj.AcNo) = False Then Exit Function

            ' The amount is added to both recovered and due principal, so outstanding principal is
            ' unchanged while the due total grows; due 40,000 and recovered 30,000 with a 5,000
            ' subsidy become 45,000 and 35,000.
            Accounts.LoanDetails.RecPrinciple = Accounts.LoanDetails.RecPrinciple + mLoanSubsidyTrnObj.Amount
            Accounts.LoanDetails.DuePrinciple = Accounts.LoanDetails.DuePrinciple + mLoanSubsidyTrnObj.Amount
            Tot_Due_Principal = Accounts.LoanDetails.DuePrinciple
            Accounts.LoanDetails.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)


            iDueInstals = Accounts.LoanDetails.DueInstalment - Accounts.LoanDetails.PaidInstalment
            ' A False result ends the function with a False return. The installment amount
            ' assigned next is read from lngNewInstallAmount as it stands after this call, and
            ' Tot_Due_Principal passes in the updated due total.
            If Accounts.isValidLoanRepSchd(mLoanSubsidyTrnObj.AcNo, 0, lngNewPrincipal, 1, lngNewInstallAmount, iNewChargeMonths, curNewChgInstAmount, True, Accounts.LoanDetails.InstallmentType, True, Tot_Due_Principal) = False Then Exit Function


            Accounts.LoanDetails.InstalmentAmount = lngNewInstallAmount

            With Accounts.LoanDetails

                ' Regeneration starts at installment 1 when none is yet due; otherwise it starts
                ' at the one after the last due installment, so DueInstalment 4 starts from 5.
                .GenerateNewSchd(.Acno, IIf(.DueInstalment = 0, 1, .DueInstalment + 1), Supervisor, True, DateTime.MinValue, 0, True, Tot_Due_Principal)

            End With

            ' The new subsidy account number is stored on the subsidy record, together with the
            ' rescheduled installment count and amount, before the single update that also saves
            ' the authorisation.
            mLoanSubsidyTrnObj.SubsidyAcNo = CreateLoanSubsidyAccount(Accounts.AcNo, _
                Accounts.BranchCode, _
                Accounts.AccountType.SubsidyAcType, _
                Accounts.AccountType.CurrencyCode, _
                Accounts.CustomerNumber, _
                Accounts.Name, _
                mLoanSubsidyTrnObj.Amount, _
                Accounts.LoanDetails.InstFrequency, _
                Accounts.AccountType.SubsidyGLAccount _
                )

            mLoanSubsidyTrnObj.NewNoOfInstalment = Accounts.LoanDetails.NumberOfInst
            mLoanSubsidyTrnObj.NewInstAmt = Accounts.LoanDetails.InstalmentAmount

            mLoanSubsidyTrnObj.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

            UpdateLoanSubsidy = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoanSubsidy", g_modName)
        Finally
            mTrnLnDetObj = Nothing
            mLoanSubsidyTrnObj = Nothing
            mDailyTransactionObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Opens a loan account of the subsidy account type for the subsidy amount and returns its
    ''' number. It takes the installment count, first installment date and maturity from the
    ''' original account's repayment schedule, then posts and passes the opening entries.
    ''' </summary>
    Private Function CreateLoanSubsidyAccount(ByVal pOrgAcNo As Double, _
        ByVal pBranchCode As Integer, _
        ByVal pAcType As Short, _
        ByVal pCurrencyCode As String, _
        ByVal pCustNo As Integer, _
        ByVal pCustName As String, _
        ByVal pPriciple As Decimal, _
        ByVal pInstFreq As Short, _
        ByVal pSubsidyGLAccount As Double) As Long
        Const fn As String = "CreateLoanSubsidyAccount"
        Dim A As bAccounts
        Dim mVarDailyTransactions As bDailyTransactions
        Dim mVarLoanDetails As Solroza.Banking.CBS.CBSData.dLoanDetails
        Dim FirstInstDate As Date
        Dim LoanMaturityDate As Date
        Dim NoOfInst As Integer
        Dim clsLimit As bLimitAccount
        Dim AcnoToLoad As Long
        Try
            A = New bAccounts
            With A
                .NewAccountInitialise()
                .BranchCode = pBranchCode
                .AcType = pAcType
                ' The preferred number joins the branch code, the account type padded to three
                ' digits and the last six characters of the original number; branch 12, type 7 and
                ' an original ending in 045678 give 12007045678.
                AcnoToLoad = GetLongValue(pBranchCode.ToString & pAcType.ToString.PadLeft(3, "0"c) & Right(pOrgAcNo, 6))

                ' The composed number is used only when pAcType differs from Me(pOrgAcNo) and no
                ' account row already has it; AndAlso skips the lookup when the first test fails.
                ' The fallback is one past the last account number for this branch and type.
                If pAcType <> Me(pOrgAcNo) AndAlso New dAccounts().GetOnlyAccountsRecord(AcnoToLoad).Rows.Count = 0 Then
                    .AcNo = AcnoToLoad
                Else
                    .AcNo = New Solroza.Banking.CBS.CBSData.dAccounts().GetLastAccountNo(pBranchCode, pAcType) + 1
                End If

                .BaseType = EnumClass.AccountBaseTypeEnum.Loan
                .CustomerNumber = pCustNo
                .Name = pCustName

                ' The account is created with every setup process flag marked Done or
                ' Not_Required, ProcessOver set to completed and Authorised set to 0.
                .Status = EnumClass.AccountStatusEnum.Normal
                .OperationMode = EnumClass.AccountOperationModeEnum.SingleOperation
                .OperatorID = Me.Operator_Renamed
                .Supervisor = Me.Supervisor
                .Authorised = 0
                .NetBankingAllow = EnumClass.AllowInternetTransactionEnum.NotAllow
                .CurrencyCode = pCurrencyCode
                .EntryNode = Me.EntryNode
                .OpeningTime = Now
                .AuthoNode = Me.EntryNode
                .AuthoDateTime = Now
                .AllowAccessFromOtherBranch = EnumClass.AllowAccessFromOtherBranchEnum.IsAllowed
                .OpeningDate = Me.TrnDate

                .IsAcOpenedFromPigmy = True

                .GeneralDetProccess = EnumClass.AccountProcessFlagEnum.Done
                .JointProcess = EnumClass.AccountProcessFlagEnum.Done
                .NomineesProcess = EnumClass.AccountProcessFlagEnum.Not_Required
                .SignatoriesProcess = EnumClass.AccountProcessFlagEnum.Done
                .RemarksProcess = EnumClass.AccountProcessFlagEnum.Done
                .PowerofAttProcess = EnumClass.AccountProcessFlagEnum.Not_Required
                .StatCodesProcess = EnumClass.AccountProcessFlagEnum.Done
                .LimitSecProcess = EnumClass.AccountProcessFlagEnum.Done
                .SuretyProcess = EnumClass.AccountProcessFlagEnum.Done

                .LoanDetailsProcess = EnumClass.AccountProcessFlagEnum.Done
                .DisbProcess = EnumClass.AccountProcessFlagEnum.Done
                .RepaySchProcess = EnumClass.AccountProcessFlagEnum.Done

                .TDLinkProcess = EnumClass.AccountProcessFlagEnum.Not_Required
                .ChargesProcess = EnumClass.AccountProcessFlagEnum.Not_Required
                .DrIntProcess = EnumClass.AccountProcessFlagEnum.Done
                .CrIntProcess = EnumClass.AccountProcessFlagEnum.Not_Required
                .PenalIntProcess = EnumClass.AccountProcessFlagEnum.Done
                .PenalIntCalcProcess = EnumClass.AccountProcessFlagEnum.Done

                .AgClgIntProcess = EnumClass.AccountProcessFlagEnum.Not_Required
                .DailyDepositProcess = EnumClass.AccountProcessFlagEnum.Not_Required

                .ProcessOver = EnumClass.AccountProcessOverEnum.COMPLETED
                .LastProcess = EnumClass.AccountProcessFlagEnum.Done

                .AccountMaster.InterestIndCr = EnumClass.InterestCalcIndicatorEnum.No_Interest
                .AccountMaster.InterestIndDr = EnumClass.InterestCalcIndicatorEnum.Interest_Calc_As_Per_Rule
                .AccountMaster.InterestIndPenal = EnumClass.InterestCalcIndicatorEnum.No_Interest
                .OpeningBalance = 0
                ' Interest rates, loan details, the limit and the schedules are all set up only
                ' when the account row insert returns True.
                If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then

                    If .InterestRates Is Nothing Then .InterestRates = New bIntRateMaster
                    .InterestRates.BranchCode = A.BranchCode
                    .InterestRates.Acno = A.AcNo
                    .InterestRates.RateType = EnumClass.RateTypeEnum.Normal
                    ' A single normal-rate slab at rate 0 covers amounts up to 999999999, running
                    ' from the transaction date to the maximum date.
                    .InterestRates.Rate1 = 0
                    .InterestRates.Amount1 = 999999999
                    .InterestRates.CreationDate = Me.TrnDate
                    .InterestRates.StartingDate = .InterestRates.CreationDate
                    .InterestRates.EndingDate = Date.MaxValue.Date
                    .InterestRates.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                    mVarLoanDetails = New Solroza.Banking.CBS.CBSData.dLoanDetails
                    ' NoOfInst, FirstInstDate and LoanMaturityDate are read back from the original
                    ' account's repayment schedule as of the transaction date.
                    mVarLoanDetails.GetLoanDetailsFromRepaySch(pOrgAcNo, Me.TrnDate, NoOfInst, FirstInstDate, LoanMaturityDate)
                    If .LoanDetails Is Nothing Then .LoanDetails = New bLoanDetails
                    .LoanDetails.InstallmentType = EnumClass.InstallmentTypeEnum.EQUATED_PRINCIPAL_AMOUNT
                    .LoanDetails.Principle = pPriciple
                    .LoanDetails.NumberOfInst = NoOfInst
                    .LoanDetails.FirstInstDate = FirstInstDate
                    .LoanDetails.InstFrequency = pInstFreq

                    Dim Tot_Due_Principal As Decimal = 0
                    ' The details row is updated only when validation passes; principal, first
                    ' installment date and maturity are set again just before that update.
                    If .IsValidLoanDetails(Tot_Due_Principal) Then
                        .LoanDetails.FirstInstDate = FirstInstDate
                        .LoanDetails.Principle = pPriciple
                        .LoanDetails.LoanMaturityDate = LoanMaturityDate
                        .LoanDetails.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    End If


                    ' The limit equals the subsidy principal, with drawing power and stock value
                    ' set to the same amount and both renewal dates set to the loan's maturity.
                    clsLimit = New bLimitAccount
                    clsLimit.BranchCode = A.BranchCode
                    clsLimit.Acno = A.AcNo
                    clsLimit.Amount = pPriciple
                    clsLimit.SanctionDate = Me.TrnDate
                    clsLimit.EffectiveDate = Me.TrnDate
                    clsLimit.RenewalDate = LoanMaturityDate
                    clsLimit.DPEffectiveDate = Me.TrnDate
                    clsLimit.DocEffectiveDate = Me.TrnDate
                    clsLimit.DocRenewalDate = LoanMaturityDate

                    clsLimit.StockValue = clsLimit.Amount
                    clsLimit.Operator_Renamed = Me.Operator_Renamed
                    clsLimit.Supervisor = Me.Supervisor
                    clsLimit.DrawingPower = clsLimit.Amount
                    clsLimit.LimitNature = EnumClass.LimitTypeEnum.Fund_Based
                    clsLimit.SecurityCode = EnumClass.SecurityTypeEnum.Secured

                    clsLimit.blnFromBulkAcOpen = True
                    If A.AccountTypeBranch Is Nothing Then A.AccountTypeBranch = New bAccountTypeBr()
                    ' The maximum limit per account is copied from the account-type branch
                    ' settings only when that record is found.
                    If A.AccountTypeBranch.GetRecord(A.AcType, A.BranchCode, A.CurrencyCode) Then
                        clsLimit.AcTypeMaxLimitAllowedPerAc = A.AccountTypeBranch.MaxLimitAllowedPerAc
                    End If
                    clsLimit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                    Dim Tmsg As String = ""
                    mVarLoanDetails = New Solroza.Banking.CBS.CBSData.dLoanDetails
                    ' The schedule is generated for the new account from its opening date, with
                    ' the new number passed as both the from and the to account.
                    mVarLoanDetails.GenerateNewRepSchd_Utility(A.OpeningDate, Me.Operator_Renamed, Me.EntryNode, A.OpeningDate, Tmsg, A.AcNo, A.AcNo)

                    ' Principal is saved as 0 first and then restored in memory, so the
                    ' disbursement schedule entry below carries the full principal dated the
                    ' opening date.
                    .LoanDetails.Principle = 0
                    .LoanDetails.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

                    .LoanDetails.Principle = pPriciple
                    If .LoanDetails.myDisbSchdColl.Add(A.AcNo, 1, A.OpeningDate, pPriciple, A.OpeningDate, 0, Me.Operator_Renamed, Me.Operator_Renamed, 1, 0, A.BranchCode) Then
                        .LoanDetails.UpdateDisbSchd(EnumClass.DataUpdateEnum.Insert)
                    End If

                End If
            End With

            ' Two entries are posted with the same object: first a system entry on the new
            ' account, then a debit on the subsidy GL account after only the account number, CrDr
            ' and voucher type are changed. Amount, currency, date and particulars carry over to
            ' the second entry.
            If mVarDailyTransactions Is Nothing Then mVarDailyTransactions = New bDailyTransactions
            With mVarDailyTransactions
                .AcNo = A.AcNo
                .AcType = A.AcType
                .BranchCode = A.BranchCode
                .Amount = pPriciple
                .CurrencyCode = pCurrencyCode
                .CrDr = EnumClass.TransactionNatureEnum.System
                .VoucherType = EnumClass.VoucherTypesEnum.LoanCreationByTransfer
                .VoucherTakenFrom = EnumClass.VoucherTakingModule.LoanAccount
                .EntryNode = Me.EntryNode
                .EntryTime = Now
                .OperatorID = Me.Operator_Renamed
                .Particulars = "New Loan Subsidy Account Againts A/c No " & pOrgAcNo
                .TrnDate = Me.TrnDate
                .TrnType = EnumClass.TransactionTypeEnum.LoanCreationByTransferTrn
                .TrnProcessType = EnumClass.TransProcessEnum.ThroughVouchar
                .InsertUpdateRecord()


                .AcNo = pSubsidyGLAccount

                .CrDr = EnumClass.TransactionNatureEnum.DebitByCheque
                .VoucherType = EnumClass.VoucherTypesEnum.CashVoucher
                .InsertUpdateRecord()

                ' A separate uDailyTransactions, given this instance's supervisor and
                ' authorisation node, passes the batch by the ScrollID left on the transaction
                ' object after both inserts.
                Dim clsParent As New Solroza.Banking.CBS.CBSProc.uDailyTransactions
                clsParent.Supervisor = Me.Supervisor
                clsParent.AuthorisationNode = Me.AuthorisationNode
                clsParent.blnFromCashier = True
                clsParent.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Pass, .ScrollID, .BranchCode)
            End With
            CreateLoanSubsidyAccount = A.AcNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, fn, g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Posts the late interest recorded for an advance transaction and, for loan-advance accounts,
    ''' logs the remaining amount as interest received. It returns True only when the vouchers post.
    ''' </summary>
    Public Function GenerateLateIntVouchers_For_Advance(ByVal mTrnDate As Object, _
            ByVal mDailyAuto As Integer, _
            ByVal pAcno As Double, _
            ByVal pAmount As Decimal, _
            ByVal mBranchCode As Integer, _
            ByVal mWorkingDate As Object, _
            ByVal mOperator As Integer, _
            ByVal mTerminalId As Integer, _
            ByRef mLateIntRec As Decimal, _
            ByVal mTrnAmount As Decimal) As Boolean
        Const fn As String = "GenerateLateIntVouchers_For_Advance"
        Dim mLateInt As Decimal
        Dim obj As bIntCalc
        Dim mTrnAdvanceDetailsObj As bTrnAdvanceDetails
        Try
            mTrnAdvanceDetailsObj = New bTrnAdvanceDetails
            obj = New bIntCalc
            ' Applicability is checked for Me(mvarAcNo) with this instance's branch and currency,
            ' while the posting and the log update use pAcno.
            If New dAccountTypeBR().IsLateIntApplicable(Me(mvarAcNo), Me.mvarBranchCode, Me.mvarCurrencyCode) = True Then
                If mTrnAdvanceDetailsObj.GetRecord(mTrnDate, mDailyAuto) = True Then
                    ' The late interest is the LateIntRec stored on the advance detail row for
                    ' mTrnDate and mDailyAuto.
                    mLateInt = mTrnAdvanceDetailsObj.LateIntRec
                    If obj.PostLateInterestVouchers_Adv_Ac(pAcno, mLateInt, mBranchCode, mWorkingDate, mOperator, mTerminalId, Me.mvarCurrencyCode, Me.mvarCrDr, Me.mvarTrnType) = True Then
                        If gBaseType(pAcno) = EnumClass.AccountBaseTypeEnum.LoanAdvance Then
                            ' The log receives the transaction amount less late interest only when
                            ' that is positive: 1,000 with late interest of 150 logs 850, while
                            ' 150 with 150 logs nothing. mTrnAmount is ByVal, so the caller's
                            ' value is unchanged.
                            If (mTrnAmount - mLateInt) > 0 Then
                                mTrnAmount = mTrnAmount - mLateInt
                                obj.UpdateIntRecAmountInIntAplLog(pAcno, mTrnAmount, mBranchCode, mWorkingDate)
                            End If
                        End If
                        ' mLateIntRec is set only on a successful post; on every other path it
                        ' keeps the caller's value and the function returns False.
                        mLateIntRec = mLateInt
                        GenerateLateIntVouchers_For_Advance = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, fn, g_modName)
        Finally
            mTrnAdvanceDetailsObj = Nothing
            obj = Nothing
        End Try
    End Function

End Class
