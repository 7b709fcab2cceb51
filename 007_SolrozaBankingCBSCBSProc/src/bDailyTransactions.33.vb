' Reverses and validates the deposit-related side effects of a daily transaction held in this
' object's properties. The deposit reversal path works in two stages. First it restores the
' deposit master from the deposit-transaction record for a batch. Then it walks the batch's
' entries through GetAutoNoListByTDBatchNumber, marking each entry and inserting a type 51 row for
' it. Several methods share the lazily loaded myAccount, the rsMain row and the current property
' values (AcNo, DepositNumber, VoucherType, CrDr, Amount), so those must be filled before they are
' called; loading another record overwrites them. Validation and remark methods report by
' appending "|"-terminated text to ErrorStr or WarningMessages instead of replacing it.
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums

Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Returns the result of the last InsertUpdateRecord it ran. If the deposit-transaction record
    ''' for the batch cannot be loaded, no assignment happens and the Boolean default False is
    ''' returned.
    ''' </summary>
    Private Function ReverseTDRDFull_PartPaymentWhenDelete(pBranchId As Integer, pTDBatchNo As Integer, pMainAutoNo As Integer, pTrnDate As Object, pDelOpr As Integer, pDelNode As Integer) As Boolean
        Dim rsDetTD As New DataTable
        Dim clsDepTrn As bDepositTransactions 'Temp Class
        Dim FTDCtr As Short

        Try
            clsDepTrn = New bDepositTransactions
            Dim clsDepTrnDB As New dDailytransactions

            ' Loads the deposit-transaction record for this branch, date and TD batch number; its
            ' fields are the values the deposit master is rolled back to.
            If clsDepTrn.GetRecord(pBranchId, pTrnDate, pTDBatchNo, Nothing) = True Then
                ' myAccount is loaded from the current AcNo and DepositNumber only when it is
                ' still Nothing; an already loaded account is reused as is, so it must be the same
                ' deposit.
                If myAccount Is Nothing Then
                    myAccount = New bAccounts
                    myAccount.GetRecord(AcNo, DepositNumber, 0, 0.0F, True, True)
                End If

                ' Every listed deposit-master field is overwritten from the deposit-transaction
                ' record, so any change made to these fields by the part or full payment is
                ' discarded.
                With myAccount.DepositMaster
                    .DepositAmount = clsDepTrn.DepositAmount
                    .DepositDate = clsDepTrn.DepositDate
                    .DepositSource = clsDepTrn.DepositSource
                    .PeriodMonth = clsDepTrn.PeriodMonth
                    .PeriodDays = clsDepTrn.PeriodDays
                    .Dicgcfees = clsDepTrn.Dicgcfees
                    .ITCode = clsDepTrn.ITCode
                    .Country = clsDepTrn.Country
                    .FEAmount = clsDepTrn.FEAmount
                    .FERate = clsDepTrn.FERate
                    .FECurrency = clsDepTrn.FECurrency
                    .PartWithdrawalTotal = clsDepTrn.PartWithdrawalTotal
                    .PartWithdrawal = clsDepTrn.PartWithdrawal
                    .PartWithdrawalDue = clsDepTrn.PartWithdrawalDue
                    .PartWithdrawalPaid = clsDepTrn.PartWithdrawalPaid
                    .PartWithdrawalTax = clsDepTrn.PartWithdrawalTax
                    .PartWithdrawalDate = clsDepTrn.PartWithdrawalDate
                    .PartWithrawalMaturity = clsDepTrn.PartWithrawalMaturity
                    .InterestIndicator = clsDepTrn.InterestIndicator
                    .InterestPattern = clsDepTrn.InterestPattern
                    .InterestRate = clsDepTrn.InterestRate
                    .InterestFrequency = clsDepTrn.InterestFrequency
                    .InterestAmount = clsDepTrn.InterestAmount
                    .InterestProvision = clsDepTrn.InterestProvision
                    .InterestPaid = clsDepTrn.InterestPaid
                    .ProvisionDate = clsDepTrn.ProvisionDate
                    .ProvisionDueDate = clsDepTrn.ProvisionDueDate
                    .InterestPaidDate = clsDepTrn.InterestPaidDate
                    .InterestReference = clsDepTrn.InterestReference
                    .MaturityAmount = clsDepTrn.MaturityAmount
                    .MaturityDate = clsDepTrn.MaturityDate
                    .InstallmentFrequency = clsDepTrn.InstallmentFrequency
                    .InstallmentAmount = clsDepTrn.InstallmentAmount
                    .DueInstallament = clsDepTrn.DueInstallament
                    .PaidInstallment = clsDepTrn.PaidInstallment
                    .InstallmentPaidDate = clsDepTrn.InstallmentPaidDate
                    .InstallmentDueDate = clsDepTrn.InstallmentDueDate
                    .PenalPattern = clsDepTrn.PenalPattern
                    .PenalAmount = clsDepTrn.PenalAmount
                    .overduedate = clsDepTrn.overduedate
                    .ClosingAmount = clsDepTrn.ClosingAmount
                    .ClosingDate = clsDepTrn.ClosingDate
                    .ClosingSource = clsDepTrn.ClosingSource
                    .FERateClosing = clsDepTrn.FERateClosing
                    .PaymentMode = clsDepTrn.PaymentMode
                    .Agent = clsDepTrn.Agent
                    .TDS = clsDepTrn.TDS
                    .CummulativeTax = clsDepTrn.CummulativeTax
                    .YearlyTax = clsDepTrn.YearlyTax
                    .FiscalAmount = clsDepTrn.FiscalAmount
                    .ExcessInterest = clsDepTrn.ExcessInterest
                    .MaturityProvision = clsDepTrn.MaturityProvision
                    .Product = clsDepTrn.Product
                    .AccumulateInterest = clsDepTrn.AccumulateInterest
                    .TdsMaturity = clsDepTrn.TdsMaturity
                    .MaturityProvDate = clsDepTrn.MaturityProvDate
                    .OriginalDepoDate = clsDepTrn.OriginalDepoDate
                    .OriginalReceiptNo = clsDepTrn.OriginalReceiptNo
                    .OldAcNo = clsDepTrn.OldAcNo
                    .OldDepositNumber = clsDepTrn.OldDepositNumber
                    .DateOfDeposit = clsDepTrn.DateOfDeposit
                    .RenewalDate = clsDepTrn.RenewalDate
                    .NoOfRenewal = clsDepTrn.NoOfRenewal
                    .TotalRenewal = clsDepTrn.TotalRenewal
                    .SBLinkBranchCode = clsDepTrn.SBLinkBranchCode
                    .SBLinkAccount = clsDepTrn.SBLinkAccount
                    .FirstDeposit = clsDepTrn.FirstDeposit
                    .RDtoFDLinkBranchCode = clsDepTrn.RDtoFDLinkBranchCode
                    .RDtoFDLinkAccount = clsDepTrn.RDtoFDLinkAccount
                    .ByOldRate = clsDepTrn.ByOldRate
                    .IntFrequency = clsDepTrn.IntFrequency
                    .FDRprinted = clsDepTrn.FDRprinted
                    .FDRinCostody = clsDepTrn.FDRinCostody
                    .Lien = clsDepTrn.Lien
                    .LienReference = clsDepTrn.LienReference
                    .InterestPayment = clsDepTrn.InterestPayment
                    .Status = clsDepTrn.Status
                    .ReceiptPrintCnt = clsDepTrn.ReceiptPrintCnt
                    .LastPrintDate = clsDepTrn.LastPrintDate
                    .IsFwdChqIssued = clsDepTrn.IsFwdChqIssued
                    .MaturityCrAcNo = clsDepTrn.MaturityCrAcNo
                    .TDSFromAcNo = clsDepTrn.TDSFromAcNo
                    .EnticipatedInterest = clsDepTrn.EnticipatedInterest
                    .EnticipatedTDS = clsDepTrn.EnticipatedTDS
                    .RenewInstruction = clsDepTrn.RenewInstruction
                    .RenewalPeriodDays = clsDepTrn.RenewalPeriodDays
                    .RenewalPeriodMonth = clsDepTrn.RenewalPeriodMonth
                    .RenewWithInterest = clsDepTrn.RenewWithInterest
                    .ReceiptInCustody = clsDepTrn.ReceiptInCustody
                    .CustodyDate = clsDepTrn.CustodyDate
                    .CustodyRemarks = clsDepTrn.CustodyRemarks
                    .CustodyOperator = clsDepTrn.CustodyOperator
                    .CustodySupervisor = clsDepTrn.CustodySupervisor
                    .IsCustodyAuthorised = clsDepTrn.IsCustodyAuthorised
                    .CustodyRevokeDate = clsDepTrn.CustodyRevokeDate
                    .CustodyRevokeOperator = clsDepTrn.CustodyRevokeOperator
                    .CustodyRevokeSupervisor = clsDepTrn.CustodyRevokeSupervisor
                    .IsCustodyRevokeAuthorised = clsDepTrn.IsCustodyRevokeAuthorised
                    .RevokeNode = clsDepTrn.RevokeNode
                    .CustodyNode = clsDepTrn.CustodyNode
                    .ExtConvRenInd = clsDepTrn.ExtConvRenInd
                    .InterestCreditToAccount = clsDepTrn.InterestCreditToAccount
                    .TDSReceived = clsDepTrn.TDSReceived
                    .TenderDepositName = clsDepTrn.TenderDepositName
                    ' This update result becomes the return value only when the batch list below
                    ' is empty; otherwise the loop overwrites it.
                    ReverseTDRDFull_PartPaymentWhenDelete = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                End With

                '*****Since we need to remove modifications done during Part/Full payment in DepositMaster, We need to reload the data from DepositTransaction

                'We Are calling the Daily Transaction of  : Type=51 - Delete CA of Same Batch

                rsDetTD = GetAutoNoListByTDBatchNumber(pTrnDate, pBranchId, pTDBatchNo, EnumClass.TransactionAuthoriseEnum.Authorised, False) 'False => To Get only Non-Deleted entries only
                ' Only authorised, non-deleted entries of the batch are listed, so entries already
                ' deleted are neither marked again nor given another type 51 row.
                If rsDetTD.Rows.Count <> 0 Then
                    Dim vCAAuto
                    For FTDCtr = 0 To rsDetTD.Rows.Count - 1
                        ' The auto number is kept as a string so it can be passed both to Val for
                        ' the comparison and lookup and to the Particulars format below.
                        vCAAuto = rsDetTD.Rows(FTDCtr)("Auto").ToString
                        ' The entry being deleted (pMainAutoNo) is skipped here, but the type 51
                        ' insert after this block still runs for every row, including that one.
                        If Val(vCAAuto) <> pMainAutoNo Then
                            ' GetRecord loads the other entry into this object's properties, so
                            ' the update that follows writes the delete-request status and
                            ' correction operator onto that entry.
                            If GetRecord(pBranchId, pTrnDate, Val(vCAAuto), Nothing, Nothing) = True Then 'Get CA to delete that too (Previous CA of same batch)
                                TrnProcessType = EnumClass.TransProcessEnum.AcceptDeleteRequest
                                CorrectionOperator = pDelOpr
                                Status = 1
                                ReverseTDRDFull_PartPaymentWhenDelete = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                            End If
                        End If
                        ' The insert reuses whatever properties are currently loaded: the fields
                        ' set here are overwritten, while fields such as account and amount come
                        ' from the last entry loaded, or from the original record if no GetRecord
                        ' succeeded.
                        TrnAuto = 0
                        TrnType = 51
                        ' TransactionCode is filled with the branch id, not with a transaction
                        ' code taken from the loaded entry.
                        TransactionCode = pBranchId
                        EntryNode = pDelNode
                        EntryTime = Now
                        Status = 1
                        Authorised = 1
                        DeleteFlag = 1
                        ' The Trn0221 message text is formatted with the auto number of the batch
                        ' entry this row stands for.
                        Particulars = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0221"), vCAAuto)
                        TrnProcessType = EnumClass.TransProcessEnum.AcceptDeleteRequest
                        ' Each pass overwrites the return value, so an earlier failed insert is
                        ' not reported if a later one succeeds.
                        ReverseTDRDFull_PartPaymentWhenDelete = InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    Next
                End If

                Return ReverseTDRDFull_PartPaymentWhenDelete
            End If
            ' Only reached when the deposit-transaction record was not found, because the success
            ' path returns earlier.
            clsDepTrn = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseTDRDFull_PartPaymentWhenDelete", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the query straight to the data layer with an extra False as its last argument and
    ''' returns the DataTable it gives back. Any error is rethrown through LANVOVEXError, tagged
    ''' with this method name and g_modName.
    ''' </summary>
    Public Function GetAutoNoListByTDBatchNumber(vTrnDate As Object, lgBranchId As Integer, lgTDBatchNumber As Integer, tAuthoStat As EnumClass.TransactionAuthoriseEnum, OnlyDeletedRecords As Boolean) As DataTable
        Dim myDailyTrnDB As dDailytransactions
        Dim rsDailyTrn As New DataTable
        Try
            myDailyTrnDB = New dDailytransactions
            rsDailyTrn = myDailyTrnDB.GetAutoNoListByTDBatchNumber(vTrnDate, lgBranchId, lgTDBatchNumber, tAuthoStat, OnlyDeletedRecords, False)
            myDailyTrnDB = Nothing
            Return rsDailyTrn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNoListByTDBatchNumber", g_modName)
        End Try
    End Function

    '*****To Mark Related Entries For Deletion For RD_TD
    Private Function MarkRelatedEntriesForDeletionForRD_TD(pBranchId As Integer, pTrnDate As Object, pTDBatchNo As Integer, pDelSpr As Integer, pDelNode As Integer, pMainAuto As Integer) As Boolean
        ' Starts as True and becomes False only if some update fails. Processing still continues
        ' through the remaining rows, so one failure does not stop the others from being marked.
        Dim rsDaily As DataTable
        Dim vBranchCode As Integer
        Dim clsDailyDB As dDailytransactions
        Dim rsTmp As DataRow

        Try
            clsDailyDB = New dDailytransactions
            MarkRelatedEntriesForDeletionForRD_TD = True
            rsDaily = GetAutoNoListByTDBatchNumber(pTrnDate, pBranchId, pTDBatchNo, EnumClass.TransactionAuthoriseEnum.Authorised, False)
            If rsDaily.Rows.Count <> 0 Then
                For Each rsTmp In rsDaily.Rows
                    ' Each row is looked up by its own BranchCode column rather than pBranchId.
                    vBranchCode = rsTmp("BranchCode")
                    ' The main entry is excluded, so only its related entries in the same TD batch
                    ' are marked.
                    If rsTmp("Auto") <> pMainAuto Then
                        ' rsMain is this object's shared row set, so after the loop the properties
                        ' hold the last related entry processed, not the record the caller loaded.
                        rsMain = clsDailyDB.GetRecord(vBranchCode, pTrnDate, rsTmp("Auto"), "", Nothing)
                        If rsMain.Rows.Count <> 0 Then
                            ' The order matters: FillProperties runs after rsMain is loaded, the
                            ' correction fields are changed, and FillRs runs before rsMain is
                            ' handed to the data layer, so the changes reach the saved row.
                            FillProperties()
                            CorrectionTime = Now
                            CorrectionAuthoriser = pDelSpr
                            CorrectionNode = pDelNode
                            ' DeleteFlag 1 is the mark; the rows are updated in place rather than
                            ' removed.
                            DeleteFlag = 1
                            FillRs()
                            If Not clsDailyDB.InsertUpdateRecord(rsMain) Then MarkRelatedEntriesForDeletionForRD_TD = False
                        End If
                    End If
                Next
            End If
            clsDailyDB = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkRelatedEntriesForDeletionForRD_TD", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Acts only for TD/RD closing vouchers. Any other voucher type returns True without touching
    ''' the deposit master.
    ''' </summary>
    Private Function DeleteTDTransactions() As Boolean
        Try
            DeleteTDTransactions = True
            If VoucherType = EnumClass.VoucherTypesEnum.TDRDClosing Then
                ' Loaded from the current AcNo and DepositNumber only when myAccount is still
                ' Nothing; an existing instance is used unchanged.
                If myAccount Is Nothing Then
                    myAccount = New bAccounts
                    myAccount.GetRecord(AcNo, DepositNumber, 0, 0.0F, True, True)
                End If
                With myAccount
                    .DepositMaster.Status = 9 'UnMarkDeletion
                    DeleteTDTransactions = .DepositMaster.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteTDTransactions", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Has no declared return type, so it returns Object; the value is the remarks DataTable, while
    ''' the real effect is appending matching remarks to WarningMessages.
    ''' </summary>
    Private Function SetRemarksWarningMessages()
        Dim myRemarksDB As dRemarks
        Dim rsRemarks As New DataTable
        Dim rsTmp As DataRow
        Dim vReminderType As Short
        Dim vTemp As String = ""

        Try
            myRemarksDB = New dRemarks
            rsRemarks = myRemarksDB.GetList(AcNo, DepositNumber)
            If Not rsRemarks Is Nothing Then
                If rsRemarks.Rows.Count <> 0 Then
                    For Each rsTmp In rsRemarks.Rows
                        ' A null Type is treated as 0 and then goes through the same comparisons
                        ' as the enum values below.
                        vReminderType = IIf(IsDBNull(rsTmp("Type")), 0, rsTmp("Type"))
                        ' The three conditions are checked independently, so one remark can be
                        ' appended more than once. For example, an AllTransaction remark with CrDr
                        ' below Cash matches this test and the withdrawal test, so it is added
                        ' twice.
                        If (vReminderType = EnumClass.RemarksTypeEnum.GeneralTransfer) Or (vReminderType = EnumClass.RemarksTypeEnum.AllTransaction) Then
                            vTemp = vTemp & IIf(IsDBNull(rsTmp("Remarks")), "", rsTmp("Remarks").ToString.Trim) & "|"
                        End If
                        ' CrDr below Cash selects withdrawal-type remarks; CrDr at or above Cash
                        ' selects deposit-type remarks in the next test.
                        If (CrDr < EnumClass.TransactionNatureEnum.Cash) And ((vReminderType = EnumClass.RemarksTypeEnum.Withdrawal) Or (vReminderType = EnumClass.RemarksTypeEnum.AllTransaction)) Then
                            vTemp = vTemp & IIf(IsDBNull(rsTmp("Remarks")), "", rsTmp("Remarks").ToString.Trim) & "|"
                        End If
                        If (CrDr >= EnumClass.TransactionNatureEnum.Cash) And ((vReminderType = EnumClass.RemarksTypeEnum.Deposit) Or (vReminderType = EnumClass.RemarksTypeEnum.AllTransaction)) Then
                            vTemp = vTemp & IIf(IsDBNull(rsTmp("Remarks")), "", rsTmp("Remarks").ToString.Trim) & "|"
                        End If
                    Next

                    ' Trim removes only surrounding spaces, so the trailing "|" separator stays.
                    ' WarningMessages is extended, not reset, so text from earlier calls is kept.
                    If vTemp <> "" Then
                        WarningMessages = WarningMessages & vTemp.Trim
                    End If

                End If
            End If

            SetRemarksWarningMessages = rsRemarks
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetRemarksWarningMessages", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns True whenever no exception escapes, whatever the individual inserts returned. A
    ''' failed insert is therefore visible only through an exception.
    ''' </summary>
    Private Function UpdateLoanIntDetails(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim bLoanIntDtls As bTrnLoanDetails

        Try
            ' HO banks with base type 5 accounts take the first path; every other case uses the
            ' rules in the final Else block.
            If (_BankNature = EnumClass.BankNatureEnum.HO) And (gBaseType(AcNo) = 5) Then
                Accounts.AccountMaster.GetRecord(AcNo, True)
                ' When InterestIndDr is 2, detail rows are written only for type 26 transactions
                ' with CrDr at or above Cash. Otherwise, as in the non-HO path, only non-26
                ' transactions qualify.
                If Accounts.AccountMaster.InterestIndDr = 2 Then
                    ' An interest collection records Amount as DueInterest. The overdue collection
                    ' branch that follows records the same Amount as DuePenal instead.
                    If (CrDr >= EnumClass.TransactionNatureEnum.Cash) And (VoucherType = EnumClass.VoucherTypesEnum.LoanInterestCollection) And (VoucherTakenFrom = EnumClass.ModuleTypesEnum.LoanModule) And (TrnType = 26) Then
                        bLoanIntDtls = New bTrnLoanDetails
                        With bLoanIntDtls
                            .Acno = AcNo
                            .BranchCode = BranchCode
                            .DailyAuto = TrnAuto
                            .DueInterest = Amount
                            .TrnDate = TrnDate
                            UpdateLoanIntDetails = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End With
                    ElseIf (CrDr >= EnumClass.TransactionNatureEnum.Cash) And (VoucherType = EnumClass.VoucherTypesEnum.CollectionOverDue) And (VoucherTakenFrom = EnumClass.ModuleTypesEnum.LoanModule) And (TrnType = 26) Then
                        bLoanIntDtls = New bTrnLoanDetails
                        With bLoanIntDtls
                            .Acno = AcNo
                            .BranchCode = BranchCode
                            .DailyAuto = TrnAuto
                            .DuePenal = Amount
                            .TrnDate = TrnDate
                            UpdateLoanIntDetails = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End With
                    End If
                Else
                    ' OtherCreditForLoan vouchers from the loan module record Amount as
                    ' DueInterest; CollectionOverDue records it as DuePenal.
                    If (VoucherType = EnumClass.VoucherTypesEnum.OtherCreditForLoan) And (VoucherTakenFrom = EnumClass.ModuleTypesEnum.LoanModule) And (Not TrnType = 26) Then
                        bLoanIntDtls = New bTrnLoanDetails
                        With bLoanIntDtls
                            .Acno = AcNo
                            .BranchCode = BranchCode
                            .DailyAuto = TrnAuto
                            .DueInterest = Amount
                            .TrnDate = TrnDate
                            UpdateLoanIntDetails = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End With
                    ElseIf (VoucherType = EnumClass.VoucherTypesEnum.CollectionOverDue) And (VoucherTakenFrom = EnumClass.ModuleTypesEnum.LoanModule) And (Not TrnType = 26) Then
                        bLoanIntDtls = New bTrnLoanDetails
                        With bLoanIntDtls
                            .Acno = AcNo
                            .BranchCode = BranchCode
                            .DailyAuto = TrnAuto
                            .DuePenal = Amount
                            .TrnDate = TrnDate
                            UpdateLoanIntDetails = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End With
                    End If
                End If
            Else
                ' Same rules as the HO path when InterestIndDr is not 2: a transaction of type 26
                ' never produces a detail row here.
                If (VoucherType = EnumClass.VoucherTypesEnum.OtherCreditForLoan) And (VoucherTakenFrom = EnumClass.ModuleTypesEnum.LoanModule) And (Not TrnType = 26) Then
                    bLoanIntDtls = New bTrnLoanDetails
                    With bLoanIntDtls
                        .Acno = AcNo
                        .BranchCode = BranchCode
                        .DailyAuto = TrnAuto
                        .DueInterest = Amount
                        .TrnDate = TrnDate
                        UpdateLoanIntDetails = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End With
                ElseIf (VoucherType = EnumClass.VoucherTypesEnum.CollectionOverDue) And (VoucherTakenFrom = EnumClass.ModuleTypesEnum.LoanModule) And (Not TrnType = 26) Then
                    bLoanIntDtls = New bTrnLoanDetails
                    With bLoanIntDtls
                        .Acno = AcNo
                        .BranchCode = BranchCode
                        .DailyAuto = TrnAuto
                        .DuePenal = Amount
                        .TrnDate = TrnDate
                        UpdateLoanIntDetails = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End With
                End If
            End If
            UpdateLoanIntDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoanIntDetails", g_modName)
        Finally
            ' Runs on both the normal and the exception path; setting the variable to Nothing
            ' drops the local reference.
            bLoanIntDtls = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the entry into this object's properties, then loads its account into Accounts. The
    ''' return value is the account load result, and it stays False when the entry is not found.
    ''' </summary>
    Public Function getRecordForAutho(ByVal BranchID As Integer, ByVal TDate As Object, ByVal AutoID As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim myDailyTrnDB As dDailytransactions

        Try
            myDailyTrnDB = New dDailytransactions
            rsMain = myDailyTrnDB.GetRecord(BranchID, TDate, AutoID, "", Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                ' Accounts is a separate member from myAccount, which the other methods use; this
                ' method fills and reloads only Accounts.
                If Accounts Is Nothing Then
                    Accounts = New bAccounts
                End If
                ' Uses mvarAcNo and mvarDepositNumber as set by FillProperties from the row just
                ' loaded.
                getRecordForAutho = Accounts.GetRecord(mvarAcNo, mvarDepositNumber, 0, 0.0F, True, True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getRecordForAutho", g_modName)
        Finally
            myDailyTrnDB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Starts as True. The first failing check appends its message with a "|" separator and jumps
    ''' to EventExit, so at most one PPF error is added per call.
    ''' </summary>
    Private Function IsValidPPF() As Boolean
        Dim vPPFCntrlBO As bPPFControl

        Try
            IsValidPPF = True

            ' Only these PPF-related voucher types are checked; every other voucher type returns
            ' True.
            If (mvarVoucherType = EnumClass.VoucherTypesEnum.LoanSubInterestCollection) Or (mvarVoucherType = EnumClass.VoucherTypesEnum.PPFInterestPayment) Or (mvarVoucherType = EnumClass.VoucherTypesEnum.PPFLoanRepayment) Or (mvarVoucherType = EnumClass.VoucherTypesEnum.PPFDeposit) Or (mvarVoucherType = EnumClass.VoucherTypesEnum.PPFDepositWithdrawal) Or ((mvarVoucherType = EnumClass.VoucherTypesEnum.PPFLoanDisbursment)) Then
                If myAccount Is Nothing Then
                    myAccount = New bAccounts
                    ' Loaded with Nothing as the deposit number, and only when myAccount is still
                    ' Nothing; an existing instance is reused.
                    myAccount.GetRecord(mvarAcNo, Nothing, 0, 0.0F, True, True)
                End If

                With myAccount
                    ' CrDr below Cash covers PPF deposits, loan disbursements and sub-interest
                    ' collection; CrDr at or above Cash covers withdrawals and loan repayments
                    ' further down.
                    If CrDr < EnumClass.TransactionNatureEnum.Cash Then
                        If VoucherType = EnumClass.VoucherTypesEnum.PPFDeposit Then
                            vPPFCntrlBO = New bPPFControl
                            ' The currency code is set before GetRecord, so the control record
                            ' read is the one matching the account's currency.
                            vPPFCntrlBO.CurrencyCode = (myAccount.AccountType.CurrencyCode)
                            vPPFCntrlBO.GetRecord("")
                            ' Amounts below the minimum fail. For example, a minimum of 500.00 and
                            ' an amount of 300 gives Trn0427 formatted with "500.00"; an amount
                            ' equal to the minimum passes.
                            If mvarAmount < vPPFCntrlBO.MinDepositAmt Then
                                IsValidPPF = False
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0427"), vPPFCntrlBO.MinDepositAmt.ToString("0.00")) & "|"
                                vPPFCntrlBO = Nothing
                                GoTo EventExit
                            Else
                                vPPFCntrlBO = Nothing
                            End If

                            ' Even when the amount is within the available deposit, the deposit
                            ' still fails if no deposit installments remain (zero or fewer).
                            If mvarAmount > .PPFMaster.AvailableDeposit Then
                                IsValidPPF = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0428") & "|"
                                GoTo EventExit
                            ElseIf .PPFMaster.AvailableDepositInstallment <= 0 Then
                                IsValidPPF = False
                                ErrorStr = ErrorStr & "Available Installments must be greater than zero|"
                                GoTo EventExit
                            End If
                        End If


                        If VoucherType = EnumClass.VoucherTypesEnum.PPFLoanDisbursment Then
                            ' The amount already received plus this amount must not exceed the
                            ' sanctioned loan. For example, a loan of 10000 with 8000 received
                            ' allows up to 2000, so 2500 gives 10500 and fails.
                            If (.PPFMaster.LoanReceivedAmount + Amount) > .PPFMaster.LoanAmount Then
                                IsValidPPF = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0429") & "|"
                                GoTo EventExit
                            End If
                        End If

                        If VoucherType = EnumClass.VoucherTypesEnum.LoanSubInterestCollection Then
                            ' Same rule for interest: the interest already received plus this
                            ' amount may equal the loan interest but must not exceed it.
                            If (.PPFMaster.LoanReceivedInterest + Amount) > .PPFMaster.LoanInterest Then
                                IsValidPPF = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0430") & "|"
                                GoTo EventExit
                            End If
                        End If
                    End If

                    If CrDr >= EnumClass.TransactionNatureEnum.Cash Then
                        If VoucherType = EnumClass.VoucherTypesEnum.PPFDepositWithdrawal Then
                            ' Withdrawals above AvailableWithdrawal fail; an amount exactly equal
                            ' to it passes.
                            If mvarAmount > .PPFMaster.AvailableWithdrawal Then
                                IsValidPPF = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0431") & "|"
                                GoTo EventExit
                            End If
                        End If

                        If VoucherType = EnumClass.VoucherTypesEnum.PPFLoanRepayment Then
                            ' Repayments above AvailableLoanAmount fail; an amount equal to it
                            ' passes.
                            If Amount > .PPFMaster.AvailableLoanAmount Then
                                IsValidPPF = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0432") & "|"
                                GoTo EventExit
                            End If
                        End If

                        If VoucherType = EnumClass.VoucherTypesEnum.PPFInterestPayment Then
                        End If
                    End If
                End With
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidPPF", g_modName)
        End Try
' The GoTo targets land here, skipping the later checks; the return value is the False set just
' before the jump.
EventExit:
    End Function
End Class
