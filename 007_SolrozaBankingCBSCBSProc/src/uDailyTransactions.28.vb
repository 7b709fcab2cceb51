' Keeps a term or recurring deposit's master record in step with the day's transaction entries.
' One method copies the current deposit master, loaded through the shared Accounts object, into a
' deposit-transaction row keyed by branch, date, batch, account and deposit number. Another reads
' that row back and writes its values onto the master, so the two work as a snapshot and a
' restore. Other methods list a batch's entries and flag the related ones as deleted, set a
' deposit's status to Closed, append account remarks to WarningMessages and record due loan
' interest. They share this object's AcNo, DepositNumber, Accounts, rsMain and transaction
' properties, so those must describe the current entry before any of these methods is called.
Option Strict Off
Option Explicit On


Imports iCBSBusiness.uAccounts.bAccounts
Imports Solroza.Banking.CBS.Enums
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Strings
Imports Solroza.Banking.CBS
Partial Public Class uDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Writes the deposit master's present values into a new deposit-transaction row so that
    ''' ReverseTDRDFull_PartPaymentWhenDelete can copy them back later. For that restore to undo a
    ''' change, this must run before the master is altered. Returns the insert's result, or False if
    ''' any step throws, because the exception is swallowed and the function value keeps its
    ''' default.
    ''' </summary>
    Private Function InsertDepositTransWithOldDepValues() As Boolean

        Dim ObjDepTrans As New bDepositTransactions
        Try
            ObjDepTrans = New bDepositTransactions


            With ObjDepTrans


                ' An Accounts object that is already loaded is used as it is, whatever account it
                ' holds, so it must already match AcNo and DepositNumber. It is loaded here for
                ' them only when it is Nothing.
                If Accounts Is Nothing Then
                    Accounts = New bAccounts
                    Accounts.GetRecord(AcNo, DepositNumber, 0, 0.0F, True, True)
                End If

                ' Branch, date and batch, together with the account and deposit number below, form
                ' the key that GetRecordByDepAcNo later uses to find this row again.
                .BranchCode = BranchCode
                .TrnDate = TrnDate
                .TDBatchNumber = TDBatchNumber

                .Acno = AcNo
                .DepositNumber = DepositNumber

                ' Each master field from Scheme onward is copied one for one; a field added to the
                ' master but not copied here is not carried in the snapshot.
                .Scheme = Accounts.DepositMaster.Scheme
                .ReceiptNumber = Accounts.DepositMaster.ReceiptNumber
                .DepositAmount = Accounts.DepositMaster.DepositAmount
                .DepositDate = Accounts.DepositMaster.DepositDate
                .DepositSource = Accounts.DepositMaster.DepositSource
                .PeriodMonth = Accounts.DepositMaster.PeriodMonth
                .PeriodDays = Accounts.DepositMaster.PeriodDays
                .Dicgcfees = Accounts.DepositMaster.Dicgcfees
                .ITCode = Accounts.DepositMaster.ITCode
                .Country = Accounts.DepositMaster.Country
                .FEAmount = Accounts.DepositMaster.FEAmount
                .FERate = Accounts.DepositMaster.FERate
                .FECurrency = Accounts.DepositMaster.FECurrency
                .PartWithdrawalTotal = Accounts.DepositMaster.PartWithdrawalTotal
                .PartWithdrawal = Accounts.DepositMaster.PartWithdrawal
                .PartWithdrawalDue = Accounts.DepositMaster.PartWithdrawalDue
                .PartWithdrawalPaid = Accounts.DepositMaster.PartWithdrawalPaid
                .PartWithdrawalTax = Accounts.DepositMaster.PartWithdrawalTax
                .PartWithdrawalDate = Accounts.DepositMaster.PartWithdrawalDate
                .PartWithrawalMaturity = Accounts.DepositMaster.PartWithrawalMaturity
                .InterestIndicator = Accounts.DepositMaster.InterestIndicator 'VoucherTranstypes.Interest Not In Liability Tab
                .InterestPattern = Accounts.DepositMaster.InterestPattern 'InterestType
                .InterestRate = Accounts.DepositMaster.InterestRate 'InterestRate
                .InterestFrequency = Accounts.DepositMaster.InterestFrequency 'InterestFrequency
                .InterestAmount = Accounts.DepositMaster.InterestAmount
                .InterestProvision = Accounts.DepositMaster.InterestProvision
                .InterestPaid = Accounts.DepositMaster.InterestPaid
                .ProvisionDate = Accounts.DepositMaster.ProvisionDate
                .ProvisionDueDate = Accounts.DepositMaster.ProvisionDueDate
                .InterestPaidDate = Accounts.DepositMaster.InterestPaidDate
                .InterestReference = Accounts.DepositMaster.InterestReference
                .MaturityAmount = Accounts.DepositMaster.MaturityAmount
                .MaturityDate = Accounts.DepositMaster.MaturityDate
                .InstallmentFrequency = Accounts.DepositMaster.InstallmentFrequency
                .InstallmentAmount = Accounts.DepositMaster.InstallmentAmount
                .DueInstallament = Accounts.DepositMaster.DueInstallament
                .PaidInstallment = Accounts.DepositMaster.PaidInstallment
                .InstallmentPaidDate = Accounts.DepositMaster.InstallmentPaidDate
                .InstallmentDueDate = Accounts.DepositMaster.InstallmentDueDate
                .PenalPattern = Accounts.DepositMaster.PenalPattern
                .PenalAmount = Accounts.DepositMaster.PenalAmount
                .overduedate = Accounts.DepositMaster.overduedate
                .ClosingAmount = Accounts.DepositMaster.ClosingAmount
                .ClosingDate = Accounts.DepositMaster.ClosingDate
                .ClosingSource = Accounts.DepositMaster.ClosingSource
                .FERateClosing = Accounts.DepositMaster.FERateClosing
                .PaymentMode = Accounts.DepositMaster.PaymentMode
                .Agent = Accounts.DepositMaster.Agent
                .TDS = Accounts.DepositMaster.TDS
                .CummulativeTax = Accounts.DepositMaster.CummulativeTax
                .YearlyTax = Accounts.DepositMaster.YearlyTax
                .FiscalAmount = Accounts.DepositMaster.FiscalAmount
                .ExcessInterest = Accounts.DepositMaster.ExcessInterest
                .MaturityProvision = Accounts.DepositMaster.MaturityProvision
                .Product = Accounts.DepositMaster.Product
                .AccumulateInterest = Accounts.DepositMaster.AccumulateInterest
                .TdsMaturity = Accounts.DepositMaster.TdsMaturity
                .MaturityProvDate = Accounts.DepositMaster.MaturityProvDate
                .OriginalDepoDate = Accounts.DepositMaster.OriginalDepoDate
                .OriginalReceiptNo = Accounts.DepositMaster.OriginalReceiptNo
                .OldAcNo = Accounts.DepositMaster.OldAcNo
                .OldDepositNumber = Accounts.DepositMaster.OldDepositNumber
                .DateOfDeposit = Accounts.DepositMaster.DateOfDeposit
                .RenewalDate = Accounts.DepositMaster.RenewalDate
                .NoOfRenewal = Accounts.DepositMaster.NoOfRenewal
                .TotalRenewal = Accounts.DepositMaster.TotalRenewal
                .SBLinkBranchCode = Accounts.DepositMaster.SBLinkBranchCode
                .SBLinkAccount = Accounts.DepositMaster.SBLinkAccount
                .FirstDeposit = Accounts.DepositMaster.FirstDeposit
                .RDtoFDLinkBranchCode = Accounts.DepositMaster.RDtoFDLinkBranchCode
                .RDtoFDLinkAccount = Accounts.DepositMaster.RDtoFDLinkAccount
                .ByOldRate = Accounts.DepositMaster.ByOldRate
                .IntFrequency = Accounts.DepositMaster.IntFrequency
                .FDRprinted = Accounts.DepositMaster.FDRprinted
                .FDRinCostody = Accounts.DepositMaster.FDRinCostody
                .Lien = Accounts.DepositMaster.Lien
                .LienReference = Accounts.DepositMaster.LienReference
                .InterestPayment = Accounts.DepositMaster.InterestPayment
                .Status = Accounts.DepositMaster.Status
                .ReceiptPrintCnt = Accounts.DepositMaster.ReceiptPrintCnt
                .LastPrintDate = Accounts.DepositMaster.LastPrintDate
                .IsFwdChqIssued = Accounts.DepositMaster.IsFwdChqIssued
                .MaturityCrAcNo = Accounts.DepositMaster.MaturityCrAcNo
                .TDSFromAcNo = Accounts.DepositMaster.TDSFromAcNo
                .EnticipatedInterest = Accounts.DepositMaster.EnticipatedInterest
                .EnticipatedTDS = Accounts.DepositMaster.EnticipatedTDS
                .RenewInstruction = Accounts.DepositMaster.RenewInstruction
                .RenewalPeriodDays = Accounts.DepositMaster.RenewalPeriodDays
                .RenewalPeriodMonth = Accounts.DepositMaster.RenewalPeriodMonth
                .RenewWithInterest = Accounts.DepositMaster.RenewWithInterest
                .ReceiptInCustody = Accounts.DepositMaster.ReceiptInCustody
                .CustodyDate = Accounts.DepositMaster.CustodyDate
                .CustodyRemarks = Accounts.DepositMaster.CustodyRemarks
                .CustodyOperator = Accounts.DepositMaster.CustodyOperator
                .CustodySupervisor = Accounts.DepositMaster.CustodySupervisor
                .IsCustodyAuthorised = Accounts.DepositMaster.IsCustodyAuthorised
                .CustodyRevokeDate = Accounts.DepositMaster.CustodyRevokeDate
                .CustodyRevokeOperator = Accounts.DepositMaster.CustodyRevokeOperator
                .CustodyRevokeSupervisor = Accounts.DepositMaster.CustodyRevokeSupervisor
                .IsCustodyRevokeAuthorised = Accounts.DepositMaster.IsCustodyRevokeAuthorised
                .RevokeNode = Accounts.DepositMaster.RevokeNode
                .CustodyNode = Accounts.DepositMaster.CustodyNode
                .ExtConvRenInd = Accounts.DepositMaster.ExtConvRenInd
                .InterestCreditToAccount = Accounts.DepositMaster.InterestCreditToAccount
                .TDSReceived = Accounts.DepositMaster.TDSReceived
                .TenderDepositName = Accounts.DepositMaster.TenderDepositName

                ' The function's result is this insert's result; if anything above throws, the
                ' next line is skipped and the result stays False.
                InsertDepositTransWithOldDepValues = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
            End With
            ObjDepTrans = Nothing

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Restores a deposit master from the snapshot row saved for the same branch, date, batch,
    ''' account and deposit number, then updates the master. Returns False when either record cannot
    ''' be found, when the update fails, or when anything throws. Scheme and ReceiptNumber are not
    ''' copied back, so the master keeps its current values for those two fields.
    ''' </summary>
    Private Function ReverseTDRDFull_PartPaymentWhenDelete(ByVal pBranchId As Integer, ByVal pTDBatchNo As Integer, ByVal pMainAutoNo As Integer _
                                    , ByVal pTrnDate As Object, ByVal pDelOpr As Integer, ByVal pDelNode As Integer, ByVal pAcno As Double, ByVal pDepNo As Integer) As Boolean
        Dim objTrn As New bDepositTransactions
        Dim objDepMast As bDepositMaster
        Try
            objTrn = New bDepositTransactions
            ' Both lookups must succeed; a missing snapshot or a missing master leaves the
            ' function at its default False with nothing written.
            If objTrn.GetRecordByDepAcNo(pBranchId, pTrnDate, pTDBatchNo, pAcno, pDepNo, Nothing) Then
                objDepMast = New bDepositMaster
                If objDepMast.GetRecord(pAcno, pDepNo, , Nothing, 0, 0.0F) Then
                    ' This copy list mirrors the one in InsertDepositTransWithOldDepValues except
                    ' for Scheme and ReceiptNumber; keep the two lists aligned whenever fields
                    ' change.
                    With objDepMast
                        .DepositAmount = objTrn.DepositAmount
                        .DepositDate = objTrn.DepositDate
                        .DepositSource = objTrn.DepositSource
                        .PeriodMonth = objTrn.PeriodMonth
                        .PeriodDays = objTrn.PeriodDays
                        .Dicgcfees = objTrn.Dicgcfees
                        .ITCode = objTrn.ITCode
                        .Country = objTrn.Country
                        .FEAmount = objTrn.FEAmount
                        .FERate = objTrn.FERate
                        .FECurrency = objTrn.FECurrency
                        .PartWithdrawalTotal = objTrn.PartWithdrawalTotal
                        .PartWithdrawal = objTrn.PartWithdrawal
                        .PartWithdrawalDue = objTrn.PartWithdrawalDue
                        .PartWithdrawalPaid = objTrn.PartWithdrawalPaid
                        .PartWithdrawalTax = objTrn.PartWithdrawalTax
                        .PartWithdrawalDate = objTrn.PartWithdrawalDate
                        .PartWithrawalMaturity = objTrn.PartWithrawalMaturity
                        .InterestIndicator = objTrn.InterestIndicator 'VoucherTranstypes.Interest Not In Liability Tab
                        .InterestPattern = objTrn.InterestPattern 'InterestType
                        .InterestRate = objTrn.InterestRate 'InterestRate
                        .InterestFrequency = objTrn.InterestFrequency 'InterestFrequency
                        .InterestAmount = objTrn.InterestAmount
                        .InterestProvision = objTrn.InterestProvision
                        .InterestPaid = objTrn.InterestPaid
                        .ProvisionDate = objTrn.ProvisionDate
                        .ProvisionDueDate = objTrn.ProvisionDueDate
                        .InterestPaidDate = objTrn.InterestPaidDate
                        .InterestReference = objTrn.InterestReference
                        .MaturityAmount = objTrn.MaturityAmount
                        .MaturityDate = objTrn.MaturityDate
                        .InstallmentFrequency = objTrn.InstallmentFrequency
                        .InstallmentAmount = objTrn.InstallmentAmount
                        .DueInstallament = objTrn.DueInstallament
                        .PaidInstallment = objTrn.PaidInstallment
                        .InstallmentPaidDate = objTrn.InstallmentPaidDate
                        .InstallmentDueDate = objTrn.InstallmentDueDate
                        .PenalPattern = objTrn.PenalPattern
                        .PenalAmount = objTrn.PenalAmount
                        .overduedate = objTrn.overduedate
                        .ClosingAmount = objTrn.ClosingAmount
                        .ClosingDate = objTrn.ClosingDate
                        .ClosingSource = objTrn.ClosingSource
                        .FERateClosing = objTrn.FERateClosing
                        .PaymentMode = objTrn.PaymentMode
                        .Agent = objTrn.Agent
                        .TDS = objTrn.TDS
                        .CummulativeTax = objTrn.CummulativeTax
                        .YearlyTax = objTrn.YearlyTax
                        .FiscalAmount = objTrn.FiscalAmount
                        .ExcessInterest = objTrn.ExcessInterest
                        .MaturityProvision = objTrn.MaturityProvision
                        .Product = objTrn.Product
                        .AccumulateInterest = objTrn.AccumulateInterest
                        .TdsMaturity = objTrn.TdsMaturity
                        .MaturityProvDate = objTrn.MaturityProvDate
                        .OriginalDepoDate = objTrn.OriginalDepoDate
                        .OriginalReceiptNo = objTrn.OriginalReceiptNo
                        .OldAcNo = objTrn.OldAcNo
                        .OldDepositNumber = objTrn.OldDepositNumber
                        .DateOfDeposit = objTrn.DateOfDeposit
                        .RenewalDate = objTrn.RenewalDate
                        .NoOfRenewal = objTrn.NoOfRenewal
                        .TotalRenewal = objTrn.TotalRenewal
                        .SBLinkBranchCode = objTrn.SBLinkBranchCode
                        .SBLinkAccount = objTrn.SBLinkAccount
                        .FirstDeposit = objTrn.FirstDeposit
                        .RDtoFDLinkBranchCode = objTrn.RDtoFDLinkBranchCode
                        .RDtoFDLinkAccount = objTrn.RDtoFDLinkAccount
                        .ByOldRate = objTrn.ByOldRate
                        .IntFrequency = objTrn.IntFrequency
                        .FDRprinted = objTrn.FDRprinted
                        .FDRinCostody = objTrn.FDRinCostody
                        .Lien = objTrn.Lien
                        .LienReference = objTrn.LienReference
                        .InterestPayment = objTrn.InterestPayment
                        .Status = objTrn.Status
                        .ReceiptPrintCnt = objTrn.ReceiptPrintCnt
                        .LastPrintDate = objTrn.LastPrintDate
                        .IsFwdChqIssued = objTrn.IsFwdChqIssued
                        .MaturityCrAcNo = objTrn.MaturityCrAcNo
                        .TDSFromAcNo = objTrn.TDSFromAcNo
                        .EnticipatedInterest = objTrn.EnticipatedInterest
                        .EnticipatedTDS = objTrn.EnticipatedTDS
                        .RenewInstruction = objTrn.RenewInstruction
                        .RenewalPeriodDays = objTrn.RenewalPeriodDays
                        .RenewalPeriodMonth = objTrn.RenewalPeriodMonth
                        .RenewWithInterest = objTrn.RenewWithInterest
                        .ReceiptInCustody = objTrn.ReceiptInCustody
                        .CustodyDate = objTrn.CustodyDate
                        .CustodyRemarks = objTrn.CustodyRemarks
                        .CustodyOperator = objTrn.CustodyOperator
                        .CustodySupervisor = objTrn.CustodySupervisor
                        .IsCustodyAuthorised = objTrn.IsCustodyAuthorised
                        .CustodyRevokeDate = objTrn.CustodyRevokeDate
                        .CustodyRevokeOperator = objTrn.CustodyRevokeOperator
                        .CustodyRevokeSupervisor = objTrn.CustodyRevokeSupervisor
                        .IsCustodyRevokeAuthorised = objTrn.IsCustodyRevokeAuthorised
                        .RevokeNode = objTrn.RevokeNode
                        .CustodyNode = objTrn.CustodyNode
                        .ExtConvRenInd = objTrn.ExtConvRenInd
                        .InterestCreditToAccount = objTrn.InterestCreditToAccount
                        .TDSReceived = objTrn.TDSReceived
                        .TenderDepositName = objTrn.TenderDepositName
                        ' Update mode, so the master row found above is overwritten with the
                        ' snapshot values.
                        ReverseTDRDFull_PartPaymentWhenDelete = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    End With
                End If
            End If
            objTrn = Nothing
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Passes the query straight to the data layer method of the same name, after converting the
    ''' date. MarkRelatedEntriesForDeletionForRD_TD reads the returned table through its "Auto" and
    ''' "BranchCode" columns.
    ''' </summary>
    Public Function GetAutoNoListByTDBatchNumber(ByVal vTrnDate As Object, ByVal lgBranchId As Integer, ByVal lgTDBatchNumber As Integer, ByVal tAuthoStat As Enums.EnumClass.TransactionAuthoriseEnum, ByVal OnlyDeletedRecords As Boolean, Optional ByVal blnExcludeInterestApp As Boolean = False) As System.Data.DataTable
        Dim AutoRs As CBSData.dDailytransactions
        AutoRs = New CBSData.dDailytransactions
        Dim rsMain As New DataTable

        Try
            AutoRs = New CBSData.dDailytransactions
            ' CDate throws when vTrnDate cannot be read as a date, and that error is handled the
            ' same way as any error from the query.
            GetAutoNoListByTDBatchNumber = AutoRs.GetAutoNoListByTDBatchNumber(CDate(vTrnDate), lgBranchId, lgTDBatchNumber, tAuthoStat, OnlyDeletedRecords, blnExcludeInterestApp)
        Catch Err As Exception
            ' Unlike the deposit methods above, errors reach the caller here, wrapped by
            ' basGen.LANVOVEXError with a label and the module name.
            Throw basGen.LANVOVEXError(Err, "UpateTrnSplForOtherPay", g_modName)
        Finally
            AutoRs = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Flags each authorised entry of a deposit batch, other than the main one, as deleted, and
    ''' stamps it with the correction time, authoriser and node. Returns True when the batch has no
    ''' entries or every save succeeds, and False when any save fails; exceptions are rethrown,
    ''' wrapped by basGen.LANVOVEXError. Example: in a batch with autos 5, 6 and 7 and pMainAuto 5,
    ''' entries 6 and 7 are marked; if 6 fails to save, 7 is still marked and the result is False.
    ''' </summary>
    Private Function MarkRelatedEntriesForDeletionForRD_TD(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pTDBatchNo As Integer _
                               , ByVal pDelSpr As Integer, ByVal pDelNode As Integer, ByVal pMainAuto As Integer) As Boolean
        Dim dbTrn As New CBSData.dDailytransactions
        Dim tempRow As DataRow
        Dim rsAuto As DataTable
        Dim lngBranch As Integer

        Try
            dbTrn = New CBSData.dDailytransactions
            ' Set before the lookup so that an empty batch returns True.
            MarkRelatedEntriesForDeletionForRD_TD = True
            'The Branch, the AC and the batch numbers of the parent should match in order to be considered here
            rsAuto = GetAutoNoListByTDBatchNumber(pTrnDate, pBranchId, pTDBatchNo, EnumClass.TransactionAuthoriseEnum.Authorised, OnlyDeletedRecords:=False)
            If rsAuto.Rows.Count = 0 Then Exit Function
            For Each tempRow In rsAuto.Rows
                ' Each entry is loaded with its own row's BranchCode, not with pBranchId.
                lngBranch = tempRow.Item("BranchCode")
                ' The main entry is skipped, so only the related entries are changed here.
                If tempRow.Item("Auto") <> pMainAuto Then
                    ' rsMain is not a local variable, so loading it replaces whatever entry this
                    ' object last held in it.
                    rsMain = dbTrn.GetRecord(lngBranch, pTrnDate, CInt(tempRow.Item("Auto")))
                    ' Stops at the first entry that cannot be loaded. Entries already marked stay
                    ' marked, and the result is False if any save failed so far, otherwise True.
                    If rsMain.Rows.Count = 0 Then Exit Function
                    ' From here on, this object's own properties are reused for the related entry.
                    ' After the loop, CorrectionTime, CorrectionAuthoriser, CorrectionNode and
                    ' DeleteFlag hold the values set for the last entry, not the caller's.
                    FillProperties()
                    ' Now is read once per entry, so the entries of one batch can carry slightly
                    ' different correction times.
                    CorrectionTime = Now
                    CorrectionAuthoriser = pDelSpr
                    CorrectionNode = pDelNode
                    DeleteFlag = True
                    ' FillRs comes after the property changes and before the save, because the
                    ' save is made from rsMain rather than from the properties.
                    FillRs()
                    ' Every entry is saved, and any failed save makes the result False.
                    If Not dbTrn.InsertUpdateRecord(rsMain) Then MarkRelatedEntriesForDeletionForRD_TD = False
                End If
            Next
            dbTrn = Nothing
            Exit Function

        Catch Err As Exception
            Throw basGen.LANVOVEXError(Err, "MarkRelatedEntriesForDeleionForRD_TD", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Marks the deposit as Closed in its master record for a TD closing voucher, or for a TD
    ''' receipt whose nature is no greater than Debit. Returns the update's result when a change is
    ''' made, and False if anything throws.
    ''' </summary>
    Private Function DeleteTDTransactions() As Boolean
        Try
            ' Set first, so a voucher that needs no change returns True.
            DeleteTDTransactions = True
            ' And binds tighter than Or, so this reads as VoucherType = TDClosing Or
            ' (mvarVoucherType = TDReceipt And mvarCrDr <= Debit). A TD closing therefore
            ' qualifies whatever its nature, while a TD receipt qualifies only at or below Debit.
            If VoucherType = EnumClass.VoucherTypesEnum.TDClosing Or mvarVoucherType = EnumClass.VoucherTypesEnum.TDReceipt And mvarCrDr <= EnumClass.TransactionNatureEnum.Debit Then
                ' As in InsertDepositTransWithOldDepValues, an Accounts object that is already
                ' loaded is reused without checking that it belongs to AcNo and DepositNumber.
                If Accounts Is Nothing Then
                    Accounts = New bAccounts
                    Accounts.GetRecord(AcNo, DepositNumber, 0, 0.0F, True, True)
                End If
                With Accounts
                    .DepositMaster.Status = EnumClass.DepositStatusEnum.Closed
                    ' Only the status is changed before the save; every other master field goes
                    ' back with the value Accounts already held.
                    DeleteTDTransactions = .DepositMaster.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                End With
            End If
        Catch Err As Exception
            DeleteTDTransactions = False
        End Try
    End Function

    ''' <summary>
    ''' Appends the account's remarks to WarningMessages, each followed by "|": type 1 always, type
    ''' 2 when CrDr is below Credit, and type 3 when CrDr is above Debit. Any error is swallowed,
    ''' and because the append happens only after the loop, nothing is added in that case.
    ''' </summary>
    Private Sub setRemarksWarningMessages()
        Dim TmpRS As New CBSData.dRemarks
        Dim RS As DataRow
        Dim rsRemarks As DataTable = New DataTable
        Dim vItemType As Short
        Dim strTempr As String = ""

        Try
            TmpRS = New CBSData.dRemarks
            ' Remarks are fetched for the account and deposit number together.
            rsRemarks = TmpRS.GetList(AcNo, DepositNumber)

            If rsRemarks.Rows.Count <> 0 Then

                For Each RS In rsRemarks.Rows
                    ' A null Type becomes 0, which matches none of the three cases, so such a
                    ' remark is skipped.
                    vItemType = IIf(IsDBNull(RS.Item("Type")), 0, RS.Item("Type"))
                    'Account level message
                    If vItemType = 1 Then
                        ' A null remark still adds its "|" separator, which leaves an empty field
                        ' in the message.
                        strTempr = strTempr & IIf(IsDBNull(RS.Item("Remarks")), "", RS.Item("Remarks")) & "|"
                    End If

                    'debit level message
                    If CrDr < TransactionNatureEnum.Credit AndAlso vItemType = 2 Then
                        strTempr = strTempr & IIf(IsDBNull(RS.Item("Remarks")), "", RS.Item("Remarks")) & "|"
                    End If

                    'Credit level message
                    If CrDr > TransactionNatureEnum.Debit AndAlso vItemType = 3 Then
                        strTempr = strTempr & IIf(IsDBNull(RS.Item("Remarks")), "", RS.Item("Remarks")) & "|"
                    End If


                Next

                ' The text is appended, not assigned, so warnings already in WarningMessages are
                ' kept. Example: remark "A" of type 1 and remark "B" of type 2, with CrDr below
                ' Credit, add "A|B|" after whatever WarningMessages already held.
                If strTempr <> "" Then
                    WarningMessages &= strTempr
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Inserts a loan interest detail row for this entry, carrying its account, branch, auto
    ''' number, date, and Amount as DueInterest. The row is written only for voucher payments taken
    ''' from 201 whose TrnType is not 26. Every other entry returns True with nothing written, and a
    ''' thrown error returns False.
    ''' </summary>
    Private Function UpdateLoanIntDetails(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objLonIntDetails As bTrnLoanDetails

        Try
            objLonIntDetails = New bTrnLoanDetails

            ' And, not AndAlso, so all three tests are evaluated; the row is written only when all
            ' three hold.
            If VoucherType = Enums.EnumClass.VoucherTypesEnum.VR_VoucherPayment And VoucherTakenFrom = 201 And TrnType <> 26 Then
                objLonIntDetails = New bTrnLoanDetails
                With objLonIntDetails
                    .Acno = Me.AcNo
                    .BranchCode = Me.BranchCode
                    .DailyAuto = Me.Auto_Renamed
                    ' The whole entry Amount is recorded as the due interest, with no split.
                    .DueInterest = Me.Amount
                    .TrnDate = Me.TrnDate
                    UpdateLoanIntDetails = .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                End With
            Else
                UpdateLoanIntDetails = True
                Exit Function
            End If
            objLonIntDetails = Nothing
        Catch ex As Exception

        End Try
    End Function
End Class
