' Posts salary-due loan payment instructions as automatic transactions, and splits a loan
' repayment into charges, penalty, interest and principal. GenerateTrfForLoanPaymentFromSalaryDue
' groups the input rows by clearing reference. For each group it posts one entry per loan or
' term-deposit row and one per positive reference amount. It then posts a suspense entry for any
' shortfall against the group amount and a debit to the group's account, and it records failed
' rows in LoanPaymentFromSalaryInvalid. For loan accounts it calls FillLoanInfoCommon, which
' chooses between ShowExtraLoanDtl and FillLoanInfo; FillLoanInfo leaves its split in the class
' fields vsCharges3, vsPenal3, vsInterest3 and vsPrincipal3. Within a group, the first saved
' transaction supplies the scroll id and batch number that the later entries of that group reuse.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Accounting
Imports System.Enum
Imports Solroza.Banking.CBS.Utils
Imports System.Data.SqlClient

Partial Public Class bDepositBooking
    Inherits BusinessCommon

#Region " Member Variable Declaration "
#End Region


    '-------------------------------------------------------------------------------
    '   Name        :  GenerateTrfForLoanPaymentFromSalaryDue
    '   Scope       : Public
    '-------------------------------------------------------------------------------
    Public Function GenerateTrfForLoanPaymentFromSalaryDue(ByVal pRs As DataTable, ByVal pWorkingDate As Date) As Boolean
        Const msubName As String = "GenerateTrfForLoanPaymentFromSalaryDue"
        Dim mRow As DataRow
        Dim mRows() As DataRow
        Dim mTmpTab As DataTable
        Dim mGroupedLoanPayTable As DataTable
        Dim mGroupDV As DataView
        Dim mScrollId As Integer
        Dim mBatchNumber As Integer
        Dim mTrn As bDailyTransactions
        ' Used only at the end of each group, to run the inserts into
        ' LoanPaymentFromSalaryInvalid.
        Dim mLoanDetails As New dLoanDetails()
        Dim mRefPayableSal As Decimal
        Dim mRRow As DataRow
        Dim mIndex As Integer, mIndex2 As Integer
        Dim mBranch As bBranchMaster
        Dim mCity As bCities
        Dim mDRow As DataRow

        Try
            ' Loan Entry
            ' First Divide Table to Groups
            mGroupDV = pRs.DefaultView
            ' ToTable with distinct set to True returns one row for each distinct combination of
            ' these nine columns, and each such row is processed as one group below.
            mGroupedLoanPayTable = mGroupDV.ToTable(True, "RefAuto", "RefDate", "RefBranchCode", "Amount", "EntryNode", "Operator", "currencycode", "ChequeNumber", "AcNo")
            For Each mRRow In mGroupedLoanPayTable.Rows
                ' A fresh table for each group collects the rows whose loan or reference posting
                ' failed validation; it is written to the database after that group's debit entry.
                mTmpTab = New DataTable()
                mTmpTab.Columns.Add(New DataColumn("AutoNo", GetType(Integer)))
                mTmpTab.Columns.Add(New DataColumn("LoanAcNo", GetType(Long)))
                mTmpTab.Columns.Add(New DataColumn("InstrAmount", GetType(Decimal)))
                mTmpTab.Columns.Add(New DataColumn("LoanAcStatus", GetType(String)))
                mTmpTab.Columns.Add(New DataColumn("LoanAcRemarks", GetType(String)))
                mTmpTab.Columns.Add(New DataColumn("RefAcNo", GetType(Long)))
                mTmpTab.Columns.Add(New DataColumn("RefInstrAmount", GetType(Decimal)))
                mTmpTab.Columns.Add(New DataColumn("RefAcStatus", GetType(String)))
                mTmpTab.Columns.Add(New DataColumn("RefAcRemarks", GetType(String)))
                ' Zero means nothing has been saved yet in this group, so each group starts a new
                ' scroll and batch.
                mScrollId = 0 : mBatchNumber = 0

                ' The date is written with English month abbreviations regardless of the current
                ' culture, so the filter text has the same shape on every machine.
                mRows = pRs.Select("RefAuto=" & mRRow("RefAuto") & " and RefDate='" & CDate(mRRow("RefDate")).ToString("dd/MMM/yyyy", New Globalization.CultureInfo("en-US")) & "' and RefBranchCode=" & mRRow("RefBranchCode"))

                ' Running total of only the amounts actually inserted for this group; it later
                ' becomes the amount of the group's debit entry.
                Dim mTotRefAmount As Decimal = 0

                For mIndex = 0 To mRows.Length - 1
                    mTrn = New bDailyTransactions()
                    With mTrn
                        .AcNo = CDbl(mRows(mIndex)("LoanAcNo"))
                        ' The account type is the value of characters 5 to 7 of the account
                        ' number's text; for example, digits "012" at those places give 12.
                        .AcType = Val(Mid(.AcNo, 5, 3))
                        .Amount = CDec(mRows(mIndex)("InstructionAmount"))
                        .BranchCode = mRRow("RefBranchCode")
                        .CrDr = TransactionNatureEnum.Both
                        ' A term-deposit account is credited as deposit number 1 under a RecPayId
                        ' voucher, and the in-memory DepositAmount is raised by the amount when
                        ' that deposit record loads.
                        If .gBaseType(.AcNo) = BaseAccountTypeEnum.TermDepositAc Then
                            .DepositNumber = 1
                            .VoucherType = VoucherTypesEnum.RecPayId
                            .VoucherTakenFrom = ModuleTypesEnum.DepositModule
                            With .Accounts
                                If .GetRecord(.AcNo, .DepositNumber) Then
                                    .DepositMaster.DepositAmount = .DepositMaster.DepositAmount + mTrn.Amount
                                End If
                            End With
                        Else
                            .VoucherType = VoucherTypesEnum.CashWithdrawal
                            With mTrn.Accounts
                                .GetRecord(mTrn.AcNo)

                                ' Loan accounts are loaded first so that FillLoanInfoCommon can
                                ' split the amount, using the account type's voucher flag and its
                                ' ODIntOnDeposit value as the breakup type.
                                FillLoanInfoCommon(.AccountType.GenerateInt7RecPayVch, mTrn.Accounts, mTrn.Amount, pWorkingDate, .AccountType.ODIntOnDeposit)
                            End With
                            .VoucherTakenFrom = ModuleTypesEnum.LoanModule
                        End If
                        .EntryNode = mRRow("EntryNode")
                        .EntryTime = Now.TimeOfDay
                        .OperatorID = mRRow("Operator")
                        .Particulars = "Payment Instruction Chq No:" & mRRow("ChequeNumber")
                        .TrnDate = pWorkingDate
                        .ValueDate = .TrnDate
                        .TrnProcessType = TransProcessEnum.AutomaticTransaction
                        .TrnType = TransactionTypeEnum.Loan
                        .TrfDrCurrencyCode = mRRow("currencycode")
                        ' Until the first entry of the group is saved these are zero; after that,
                        ' every new entry shares that first entry's scroll and batch.
                        .ScrollID = mScrollId
                        .TDBatchNumber = mBatchNumber
                        ' A loan entry that fails validation is logged with status 1 and its error
                        ' cut to 1000 characters. The reference side is copied as status 0 because
                        ' it has not been tried yet; the second loop may overwrite it.
                        If Not .IsValid Then
                            mRow = mTmpTab.NewRow
                            mTmpTab.Rows.Add(mRow)
                            mRow("AutoNo") = mRows(mIndex)("AutoNo")
                            mRow("LoanAcNo") = .AcNo
                            mRow("InstrAmount") = .Amount
                            mRow("LoanAcStatus") = "1"
                            mRow("LoanAcRemarks") = Left(.ErrorStr, 1000)

                            mRow("RefAcNo") = GetDoubleValue(mRows(mIndex)("RefAcNo"))
                            mRow("RefInstrAmount") = GetDecimalValue(mRows(mIndex)("RefInstructionAmount"))
                            mRow("RefAcStatus") = "0" ''would not have generated any error for internal A/c

                            mRow("RefAcRemarks") = "" ''Would not have generated any error for internal A/c

                        Else

                            ' Only a successful insert counts toward the total; an insert that
                            ' returns false is neither counted nor logged.
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                mTotRefAmount += mRows(mIndex)("InstructionAmount")

                                ' The first saved entry fixes the scroll id and batch number for
                                ' the remainder of the group.
                                If mScrollId = 0 Then
                                    mScrollId = mTrn.ScrollID
                                    mBatchNumber = mTrn.TDBatchNumber
                                End If

                            End If

                        End If
                    End With
                Next
                ' Divided Reference Payment
                For mIndex2 = 0 To mRows.Length - 1

                    ' Rows with a zero or negative reference amount get no reference entry.
                    If GetDecimalValue(mRows(mIndex2)("RefInstructionAmount")) > 0 Then

                        mTrn = New bDailyTransactions()
                        With mTrn
                            .AcNo = GetDoubleValue(mRows(mIndex2)("RefAcNo"))
                            .AcType = Val(Mid(.AcNo, 5, 3))

                            .Amount = CDec(mRows(mIndex2)("RefInstructionAmount"))
                            .BranchCode = mRRow("RefBranchCode")
                            .CrDr = TransactionNatureEnum.Both
                            If .gBaseType(.AcNo) = BaseAccountTypeEnum.TermDepositAc Then
                                .DepositNumber = 1
                                .VoucherType = VoucherTypesEnum.RecPayId
                                .VoucherTakenFrom = ModuleTypesEnum.DepositModule
                                With .Accounts
                                    If .GetRecord(.AcNo, .DepositNumber) Then
                                        .DepositMaster.DepositAmount = .DepositMaster.DepositAmount + mTrn.Amount
                                    End If
                                End With
                            Else
                                ' Reference accounts that are not term deposits are posted as
                                ' plain CashDeposit vouchers, with no loan split.
                                .VoucherType = VoucherTypesEnum.CashDeposit
                                .VoucherTakenFrom = ModuleTypesEnum.LoanModule
                            End If
                            .EntryNode = mRRow("EntryNode")
                            .EntryTime = Now.TimeOfDay
                            .OperatorID = mRRow("Operator")
                            .Particulars = "Payment Instruction Chq No:" & mRRow("ChequeNumber")
                            .TrnDate = pWorkingDate
                            .ValueDate = .TrnDate
                            .TrnProcessType = TransProcessEnum.AutomaticTransaction
                            .TrnType = TransactionTypeEnum.Loan
                            .TrfDrCurrencyCode = mRRow("currencycode")
                            .ScrollID = mScrollId
                            .TDBatchNumber = mBatchNumber
                            If Not .IsValid Then
                                ' The failure is added to this object's ErrorStr. The reference
                                ' columns go on the row already logged for the same AutoNo when
                                ' the loan side also failed; otherwise they go on a new row whose
                                ' loan columns stay empty.
                                Me.ErrorStr &= " Payment Instuction For AcNo " & .AcNo & " Clearing Auto " & mRRow("RefAuto") & ":" & .ErrorStr
                                If (mTmpTab.Select("AutoNo=" & mRows(mIndex2)("AutoNo"))).Length > 0 Then
                                    mRow = mTmpTab.Select("AutoNo=" & mRows(mIndex2)("AutoNo"))(0)
                                Else
                                    mRow = mTmpTab.NewRow
                                    mTmpTab.Rows.Add(mRow)
                                End If
                                mRow("RefAcNo") = .AcNo
                                mRow("RefInstrAmount") = .Amount
                                mRow("RefAcStatus") = "1"
                                mRow("RefAcRemarks") = Left(.ErrorStr, 1000)
                            Else
                                If (.InsertUpdateRecord(DataUpdateEnum.Insert)) Then
                                    ' The reference amount joins the same total as the loan
                                    ' amounts, so the group debit covers both sides.
                                    mTotRefAmount += mRows(mIndex2)("RefInstructionAmount")

                                    If mScrollId = 0 Then
                                        mScrollId = mTrn.ScrollID
                                        mBatchNumber = mTrn.TDBatchNumber
                                    End If

                                End If
                            End If
                        End With
                    End If

                Next

                'Suspense entry will come here
                If mTotRefAmount < mRRow("Amount") Then
                    ' The shortfall goes to suspense; for example, a group Amount of 10000 with
                    ' 7000 of loan and 2500 of reference entries posted gives 500.
                    mRefPayableSal = mRRow("Amount") - mTotRefAmount

                    mCity = New bCities
                    mBranch = New bBranchMaster
                    ' The suspense account comes from the city of the reference branch.
                    mBranch.GetRecord(CInt(mRRow("RefBranchCode")))
                    mCity.GetRecord(mBranch.CityCode)
                    ' When the city has no inward-clearing-return GL account, the group's own AcNo
                    ' is used instead. Only the loaded object changes here.
                    If mCity.InwardClgReturnGLAc = 0 Then
                        mCity.InwardClgReturnGLAc = mRRow("AcNo")
                    End If

                    mTrn = New bDailyTransactions()
                    With mTrn

                        .AcNo = mCity.InwardClgReturnGLAc
                        .AcType = Val(Mid(.AcNo, 5, 3))
                        .Amount = mRefPayableSal
                        .BranchCode = CInt(mRRow("RefBranchCode"))
                        .CrDr = TransactionNatureEnum.Both
                        .ChequeNumber = 0
                        .ChequeAlpha = ""
                        .ChequeDate = pWorkingDate
                        ' Like the reference entries, the suspense entry is a CashDeposit voucher,
                        ' while the group account takes the Debit side below.
                        .VoucherType = VoucherTypesEnum.CashDeposit
                        .VoucherTakenFrom = ModuleTypesEnum.LoanModule
                        .EntryNode = mRRow("EntryNode")
                        .EntryTime = Now.TimeOfDay
                        .OperatorID = mRRow("Operator")
                        .Particulars = "Suspense Entry Payment Instruction Chq No:" & mRRow("ChequeNumber")
                        .TrnDate = pWorkingDate
                        .ValueDate = .TrnDate
                        .TrnProcessType = TransProcessEnum.AutomaticTransaction
                        .TrfDrCurrencyCode = mRRow("currencycode")
                        .TrnType = TransactionTypeEnum.Loan
                        .ScrollID = mScrollId
                        .TDBatchNumber = mBatchNumber

                        If Not .IsValid Then
                            Me.ErrorStr &= " Payment Instuction Clearing Auto " & mRRow("RefAuto") & ":" & .ErrorStr
                        Else
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                ' Adding the suspense amount makes the debit equal the group
                                ' Amount when everything saves; continuing the example, 9500 plus
                                ' 500 gives 10000.
                                mTotRefAmount += mRefPayableSal
                                If mScrollId = 0 Then
                                    mScrollId = mTrn.ScrollID
                                    mBatchNumber = mTrn.TDBatchNumber
                                End If
                            End If
                        End If
                    End With
                End If
                'Suspense entry completes here

                mTrn = New bDailyTransactions()
                With mTrn
                    ' One debit to the group's account for everything posted in this group,
                    ' whether loan, reference or suspense.
                    .AcNo = mRRow("AcNo")
                    .AcType = Val(Mid(.AcNo, 5, 3))
                    .Amount = mTotRefAmount
                    .BranchCode = CInt(mRRow("RefBranchCode"))
                    ' Unlike the other entries, which use TransactionNatureEnum.Both, this one is
                    ' marked as a Debit.
                    .CrDr = TransactionNatureEnum.Debit
                    .ChequeNumber = 0
                    .ChequeAlpha = ""
                    .ChequeDate = pWorkingDate
                    .VoucherType = VoucherTypesEnum.CashDeposit
                    .VoucherTakenFrom = ModuleTypesEnum.LoanModule
                    .EntryNode = mRRow("EntryNode")
                    .EntryTime = Now.TimeOfDay
                    .OperatorID = mRRow("Operator")
                    .Particulars = "Payment Instruction Chq No:" & mRRow("ChequeNumber")
                    .TrnDate = pWorkingDate
                    .ValueDate = .TrnDate
                    .TrnProcessType = TransProcessEnum.AutomaticTransaction
                    .TrfDrCurrencyCode = mRRow("currencycode")
                    .TrnType = TransactionTypeEnum.Loan
                    .ScrollID = mScrollId
                    .TDBatchNumber = mBatchNumber

                    ' A failed debit is only recorded in ErrorStr; the entries already inserted
                    ' for the group are not reversed by this method.
                    If Not .IsValid Then
                        Me.ErrorStr &= " Payment Instuction Clearing Auto " & mRRow("RefAuto") & ":" & .ErrorStr
                    Else
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            If mScrollId = 0 Then
                                mScrollId = mTrn.ScrollID
                                mBatchNumber = mTrn.TDBatchNumber
                            End If
                        End If
                    End If
                End With
                ' Each failed row becomes one insert. Quotes and double hyphens are removed from
                ' the remarks because they are placed directly inside the SQL text.
                If Not mTmpTab Is Nothing Then
                    If mTmpTab.Rows.Count > 0 Then
                        For Each mDRow In mTmpTab.Rows
                            mLoanDetails.executeQueryNew("Insert Into LoanPaymentFromSalaryInvalid (DueAutoNo,LoanAcNo,InstructionAmount,LoanEntryStatus,LoanEntryRemarks,RefAcNo,RefInstructionAmount,RefEntryStatus,RefEntryRemarks) " & _
                                            " values (" & mDRow("AutoNo") & "," & GetLongValue(mDRow("LoanAcNo")) & "," & GetDecimalValue(mDRow("InstrAmount")) & "," & GetShortValue(mDRow("LoanAcStatus")) & ",'" & mDRow("LoanAcRemarks").ToString.Replace("'", "").Replace("--", "") & "'," & "" & GetLongValue(mDRow("RefAcNo")) & "," & GetDecimalValue(mDRow("RefInstrAmount")) & "," & GetShortValue(mDRow("RefAcStatus")) & ",'" & mDRow("RefAcRemarks").ToString.Replace("'", "").Replace("--", "") & "')", True, 180)
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any exception is wrapped with this method's name and the module name, then rethrown;
            ' groups already processed keep their inserted entries.
            Throw LANVOVEXError(ex, msubName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Chooses how a loan repayment is split. ShowExtraLoanDtl is used only when the voucher flag
    ''' is Yes and either the breakup type is IntOnDemandType or the bank is a co-operative or
    ''' federation; every other case goes to FillLoanInfo.
    ''' </summary>
    Private Sub FillLoanInfoCommon(ByVal bytGenerateRecPayvch As Byte, ByRef pobjAccounts As bAccounts, ByVal pAmount As Decimal, ByVal pWorkingDate As Date, Optional ByVal mLoanRepayWithBreakup As Short = 0)
        Try
            ' Runs before either path, so the split for this account is computed after the view
            ' state is cleared.
            ClearViewStateForLoan()

            ' For example, a Federation bank with bytGenerateRecPayvch set to No fails the flag
            ' test and takes FillLoanInfo.
            If (((mLoanRepayWithBreakup = LoanRepayBreakUpType.IntOnDemandType) OrElse (GetBankNature() = BankNatureEnum.CoOperativeBank) OrElse _
            (GetBankNature() = BankNatureEnum.Federation) OrElse (GetBankNature() = BankNatureEnum.CoOperativeBank)) _
            And (bytGenerateRecPayvch = YesNoEnum.Yes)) Then
                ShowExtraLoanDtl(pobjAccounts, pAmount, pWorkingDate)
            Else
                FillLoanInfo(pobjAccounts, pAmount)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLoanInfoCommon", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Splits pAmount in the order charges, penalty, interest, and gives what is left to principal.
    ''' Each part is capped at the outstanding amount and at what remains of the payment.
    ''' </summary>
    Private Sub FillLoanInfo(ByRef pobjAccounts As bAccounts, ByVal pAmount As Decimal)
        Const msubName As String = "FillLoanInfo"
        Dim mAcNo As Double, mAmount As Decimal
        Dim mRepPattern As String = String.Empty
        Dim mNoOfInstalmentDue As Integer
        Dim mInstalmentAmount As Decimal
        Dim mCharges As Decimal, mPrincipal As Decimal, mInterest As Decimal, mPenal As Decimal
        Dim mVsCharges As Decimal, mVsPenal As Decimal, mVsInterest As Decimal, mVsPrincipal As Decimal


        Dim mLoanDetails As bLoanDetails
        Dim mDueSilentCharges As Decimal
        Dim mDueSilentInterest As Decimal
        Dim mDueSilentPenal As Decimal
        Dim mPrincipalOverdue As Decimal
        Dim mRecCharges As Decimal = 0
        Dim mRecPrinciple As Decimal = 0
        Dim mRecInterest As Decimal = 0
        Dim mRecPenal As Decimal = 0


        Try
            mAcNo = pobjAccounts.AcNo()
            mAmount = pAmount
            ' The repayment pattern comes from the loan record, then from the account type, and
            ' then falls back to "2341".
            mRepPattern = pobjAccounts.LoanDetails.LoanRepPattern
            If mRepPattern = "" Then
                mRepPattern = pobjAccounts.AccountType.LoanRepPattern
            End If
            If mRepPattern = "" Then mRepPattern = "2341" 'Default Loan repayment pattern
            mLoanDetails = New bLoanDetails
            ' When the loan record does not load, a message naming the account number is added to
            ' ErrorStr and the sub exits, so the vs fields keep whatever values they had before.
            If mLoanDetails.GetRecord(mAcNo) = False Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0001") & "|  " & mAcNo
                mLoanDetails = Nothing
                Exit Sub
            End If
            With mLoanDetails
                mInstalmentAmount = .InstalmentAmount
                mDueSilentCharges = .DueSilentCharges
                mDueSilentPenal = .DueSilentPenal
                mDueSilentInterest = .DueSilentInterest

                mNoOfInstalmentDue = .DueInstalment - .PaidInstalment

                mCharges = .DueCharges
                mRecCharges = .RecCharges
                ' What is still outstanding is the due amount minus the amount already recovered,
                ' floored at zero; the same is done for penalty and interest.
                mVsCharges = .DueCharges - .RecCharges
                If mVsCharges < 0 Then mVsCharges = 0
                mPenal = .DuePenal
                mRecPenal = .RecPenal
                mVsPenal = .DuePenal - .RecPenal
                If mVsPenal < 0 Then mVsPenal = 0
                mInterest = .DueInterest
                mRecInterest = .RecInterest
                mVsInterest = .DueInterest - .RecInterest
                If mVsInterest < 0 Then mVsInterest = 0
                mPrincipal = .DuePrinciple
                mRecPrinciple = .RecPrinciple
                ' Principal is not floored here because it is recomputed below as the remainder of
                ' the payment.
                mVsPrincipal = .DuePrinciple - .RecPrinciple

                ' For accounts whose debit interest indicator is CreditBalance or AlternateDrCr,
                ' outside credit societies, the whole amount goes to principal and the split below
                ' is skipped.
                If pobjAccounts.AccountMaster.InterestIndDr = InterestIndEnum.CreditBalance Or pobjAccounts.AccountMaster.InterestIndDr = InterestIndEnum.AlternateDrCr Then
                    If GetBankNature() <> BankNatureEnum.CreditSociety Then
                        vsCharges3 = 0
                        vsInterest3 = 0
                        vsPenal3 = 0
                        vsPrincipal3 = mAmount
                        Exit Sub
                    End If
                End If

                ' Charges come first and can take the whole payment.
                If mVsCharges > mAmount Then
                    mVsCharges = mAmount
                End If

                ' The silent amounts are what will still be unpaid after this payment, for example
                ' charges due 300 with 100 recovered and 150 taken now leave 50.
                mDueSilentCharges = mCharges - mRecCharges - mVsCharges
                ' The penalty is reduced to what is left after charges when it exceeds that.
                If mVsPenal > mAmount - mVsCharges Then
                    mVsPenal = mAmount - mVsCharges
                    If mVsPenal < 0 Then mVsPenal = 0
                End If
                mDueSilentPenal = mPenal - mRecPenal - mVsPenal

                ' Interest is likewise cut back to what remains after charges and penalty.
                If mVsInterest > mAmount - (mVsCharges + mVsPenal) Then
                    mVsInterest = mAmount - (mVsCharges + mVsPenal)
                    If mVsInterest < 0 Then mVsInterest = 0
                End If
                mDueSilentInterest = mInterest - mRecInterest - mVsInterest

                ' Principal takes the remainder. For example, with 1000 paid and outstanding
                ' charges 100, penalty 200 and interest 500, the split is 100, 200, 500 and
                ' principal 200. With 250 paid, the split is 100, 150, 0 and principal 0.
                mVsPrincipal = mAmount - (mVsCharges + mVsPenal + mVsInterest)
                mPrincipalOverdue = mPrincipal - mRecPrinciple - mVsPrincipal

            End With
            ' These class fields are the only result of this sub; callers read them after
            ' FillLoanInfoCommon returns.
            vsCharges3 = mVsCharges
            vsPenal3 = mVsPenal
            vsInterest3 = mVsInterest
            vsPrincipal3 = mVsPrincipal
            mLoanDetails = Nothing

        Catch ex As Exception
            ' Errors are wrapped with this sub's name and rethrown, and they propagate through
            ' FillLoanInfoCommon to the posting loop.
            Throw LANVOVEXError(ex, msubName, g_modName)
        End Try
    End Sub


End Class ' End of Class bDepositBooking
