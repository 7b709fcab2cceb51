' Handles the deletion side of the daily-transaction business object. It marks or deletes single
' vouchers and whole transfer scrolls, re-authorises the tax and withholding vouchers tied to an
' other-payment entry, reverses cheque usage, checks inter-branch entries before deletion, and
' writes a deposit transaction rebuilt from the deposit master. The batch methods read the
' unauthorised entries of a scroll through dDailytransactions and pass each entry's auto and
' branch code to MarkForDeletion or DeleteTrn, with the class field blnDelFromTrfBatch raised
' around those calls. DelTaxVchNoAgainstOthPay and DeleteTrn load a record into this same instance
' with GetRecord and then save it through InsertUpdateRecord. Refusals come back as False with
' messages in ErrorStr ended by "|". Exceptions are rethrown wrapped by LANVOVEXError with the
' method name and g_modName.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bDailyTransactions
    Inherits BusinessCommon
#Region "Private Functions"

    ''' <summary>
    ''' Re-authorises the vouchers linked to an other-payment entry in the current scroll. The first
    ''' debit cash voucher of the OtherPayment module is loaded, its other-payment links are set and
    ''' it is saved as authorised. For eBUDDHIST banks a withholding-tax voucher is also matched by
    ''' amount and authorised. The result is False when no other-payment voucher exists or it cannot
    ''' be loaded; the withholding step never changes the result.
    ''' </summary>
    Private Function DelTaxVchNoAgainstOthPay() As Boolean
        Dim dtBalances As New DataTable
        Dim IsSuccess As Boolean
        Dim dclsTrn As dDailytransactions
        Dim dblCurAmount As Decimal
        Dim dblPrevAmount As Decimal
        Dim iCurrentTrnAuto As Integer
        Dim iPrevTrnAuto As Integer
        Dim iScrollID As Integer
        Dim ioth As Integer
        Try
            IsSuccess = True
            dclsTrn = New dDailytransactions

            ' Reads the current entry by BranchCode, TrnDate and TrnAuto only to pick up its
            ' ScrollID; an empty result leaves iScrollID at 0.
            dtBalances = dclsTrn.GetRecord(BranchCode, CDate(TrnDate), TrnAuto, "", Nothing)

            If Not dtBalances Is Nothing AndAlso dtBalances.Rows.Count <> 0 Then
                iScrollID = CInt(dtBalances.Rows(0)("ScrollID"))
            End If
            'Deleting Tax VchNo 
            dtBalances = dclsTrn.GetRecByScrollIdAndCrDr(ScrollID, BranchCode, TransactionNatureEnum.Debit, EnumClass.VoucherTypesEnum.CashVoucher, EnumClass.ModuleTypesEnum.OtherPayment)

            ' The search above uses the ScrollID property, the debit side, cash vouchers and the
            ' OtherPayment module. No match sets False here, but the withholding step below still
            ' runs.
            If dtBalances Is Nothing OrElse dtBalances.Rows.Count = 0 Then
                IsSuccess = False
            Else

                ' Only the first matching row is used; any further other-payment debits in the
                ' scroll are not touched.
                iPrevTrnAuto = CInt(dtBalances.Rows(0)("Auto"))
                ' TrnAuto and Amount are copied to locals before GetRecord runs on this same
                ' instance, because the withholding match below needs the current entry's amount.
                iCurrentTrnAuto = TrnAuto
                dblCurAmount = Amount
                OthPayDrAuto = iCurrentTrnAuto
                If GetRecord(BranchCode, TrnDate, iPrevTrnAuto, Nothing, Nothing) Then
                    ' With a current Amount of 1000 and a loaded TDSAmount of 100, the withholding
                    ' search below looks for a voucher of 900.
                    dblPrevAmount = OtherPayment.TDSAmount
                    OthPayCrAuto = TrnAuto
                    Status = AuthorisedEnum.Authorised
                    ' Saves the loaded voucher as an update, now carrying the authorised status
                    ' and the debit and credit autos set above.
                    InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                Else
                    IsSuccess = False
                End If
            End If

            ' The withholding voucher is searched in the same scroll on the debit side of cash
            ' vouchers, but under the eWITHHOLDING_TAX module.
            If _BankNature = EnumClass.BankNatureEnum.eBUDDHIST Then
                dtBalances = dclsTrn.GetRecByScrollIdAndCrDr(ScrollID, BranchCode, TransactionNatureEnum.Debit, EnumClass.VoucherTypesEnum.CashVoucher, EnumClass.ModuleTypesEnum.eWITHHOLDING_TAX)
                If Not dtBalances Is Nothing AndAlso dtBalances.Rows.Count <> 0 Then
                    Dim oRows() As DataRow
                    ' The DataTable.Select filter is built by joining the Decimal difference into
                    ' the text, e.g. "Amount=900". If the main step failed, dblPrevAmount is still
                    ' 0 and the filter looks for the full current amount.
                    oRows = dtBalances.Select("Amount=" & (dblCurAmount - dblPrevAmount))
                    If oRows.Length > 0 Then
                        ' The first row with that amount wins; its Auto is the voucher that is
                        ' loaded and authorised next.
                        ioth = oRows(0)("Auto")
                        iCurrentTrnAuto = TrnAuto
                        ' A failed load here is silent: nothing is updated and IsSuccess keeps the
                        ' value set by the main step.
                        If GetRecord(BranchCode, TrnDate, ioth, Nothing, Nothing) Then
                            Status = AuthorisedEnum.Authorised
                            InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any failure, including a bad cast of ScrollID or Auto, surfaces as a wrapped
            ' exception rather than a False result.
            Throw LANVOVEXError(ex, "DelTaxVchNoAgainstOthPay", g_modName)
        Finally
            dclsTrn = Nothing
            dtBalances = Nothing
        End Try
        Return IsSuccess
    End Function

    ''' <summary>
    ''' Reverses cheque usage of the current entry. The cheque given by AcNo, ChequeNumber and
    ''' ChequeAlpha is marked Deleted in the regular cheque book, or in the loose cheque book for
    ''' clearing vouchers, and its cheque-paid record for TrnDate is removed.
    ''' </summary>
    Private Function DeleteChequeNumberDetails() As Boolean
        Dim ochqBook As New bChequeBook
        Dim ochqpaid As New bChequePaid
        Dim oLcb As New bLooseChequeBook
        Dim IsSuccess As Boolean
        Try
            ochqBook = New bChequeBook
            ochqpaid = New bChequePaid
            If Not VoucherType = EnumClass.VoucherTypesEnum.ClearingVoucher Then
                IsSuccess = ochqBook.ChequeStatusMarking(ChequeStatusEnum.Deleted, AcNo, ChequeNumber, ChequeAlpha)
            Else
                IsSuccess = oLcb.ChequeStatusMarking(ChequeStatusEnum.Deleted, AcNo, ChequeNumber, ChequeAlpha)
            End If
            ' IsSuccess is reassigned here, so the returned value is the result of the cheque-paid
            ' deletion only, not of the status marking above.
            IsSuccess = ochqpaid.DeleteChequePaidRecord(AcNo, ChequeNumber, TrnDate, ChequeAlpha)
            ochqBook = Nothing
            ochqpaid = Nothing
            oLcb = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteChequeNumberDetails", g_modName)
        End Try
        Return IsSuccess
    End Function

    ''' <summary>
    ''' Refuses deletion of inter-branch entries that already carry a response (RespondAuto &gt; 0);
    ''' all other voucher types, and inter-branch entries without a response, give True.
    ''' </summary>
    Private Function IsValidForIBITDeletion() As Boolean
        Try
            Dim blnResult As Boolean
            blnResult = True
            If VoucherType = EnumClass.VoucherTypesEnum.InterBranch Then
                'If trn is outward which has responded
                If IBIT.RespondAuto > 0 Then
                    blnResult = False
                    If IBIT.Ind = EInwardOutwardInd.eOutward Then
                        ' ErrorStr is replaced, not appended to, with the outward or inward
                        ' message. An indicator that is neither still gives False but sets no
                        ' message.
                        ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0422") & "|"
                    ElseIf IBIT.Ind = EInwardOutwardInd.eInward Then
                        ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0423") & "|"
                    End If
                End If
            End If
            Return blnResult
        Catch ex As Exception
            ' Exceptions, such as IBIT not being loaded, are rethrown wrapped.
            Throw LANVOVEXError(ex, "IsValidForIBITDeletion", g_modName)
        End Try
    End Function

    'Function Added To Mark A Transfer Transaction For Deletion (Will Be Authorised/Rejected Later)
    Public Function MarkDeletionTransferBatch(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pScrollID As Integer, ByVal pDelOpr As Integer, ByVal pDelNode As Integer) As Boolean
        Dim vArr2 As Object
        Dim intTrnAuto As Integer
        Dim intDepositNumber As Integer
        Dim blnResult As Boolean
        Dim dclsDailyTrans As dDailytransactions
        Dim dtBalances As New DataTable
        Try
            dclsDailyTrans = New dDailytransactions

            ' Only unauthorised entries of the scroll are listed, so already authorised entries
            ' never enter the batch. CDate requires pTrnDate to convert to a date.
            dtBalances = dclsDailyTrans.GetAutoNoListByScrollID(CDate(pTrnDate), pBranchId, pScrollID, EnumClass.TransactionAuthoriseEnum.UnAuthorised, False)

            ' An empty scroll gives False with Trn0424, which replaces any earlier ErrorStr rather
            ' than appending to it.
            If dtBalances.Rows.Count = 0 Then
                MarkDeletionTransferBatch = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0424") & "|"
                Exit Function
            End If

            ' Each row of the scroll gives the entry's auto (field 0) and its branch code (field 4).
            For Each vArr2 In dtBalances.Rows
                intDepositNumber = Val(vArr2(0)) 'auto
                intTrnAuto = Val(vArr2(4)) 'branchcode

                ' blnDelFromTrfBatch is raised before each MarkForDeletion call and lowered only
                ' after the whole loop completes.
                blnDelFromTrfBatch = True '(V2.0.0)

                'Mark For Deletion
                blnResult = MarkForDeletion(intTrnAuto, pTrnDate, intDepositNumber, pDelOpr, pDelNode)
                ' Processing stops at the first entry that cannot be marked; entries marked
                ' earlier in the loop are not unmarked here. Trn0425 gets the failing auto, a "|"
                ' and pScrollID as its three format arguments, after whatever MarkForDeletion left
                ' in ErrorStr.
                If blnResult = False Then
                    MarkDeletionTransferBatch = False
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0425"), intDepositNumber, "|", pScrollID) & "|"
                    Exit Function
                End If
            Next

            blnDelFromTrfBatch = False '(V2.0.0)

            ' Reached only when every entry was marked, so the result is True.
            Return blnResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkDeletionTransferBatch", g_modName)
        End Try
    End Function

    'Function Added To Get Records As Per Criteria Selected For Batch Transfer Deletion
    Public Function GetListForTransferBatchDeletion(ByVal iInd As Int16, ByVal pTrnDate As Object, ByVal pBranchId As Int32, ByVal pFromNode As Integer, ByVal pToNode As Integer, ByVal pFromBatchNo As Int32, ByVal pToBatchNo As Int32) As DataTable
        Dim dclsDailyTrans As dDailytransactions
        Try
            dclsDailyTrans = New dDailytransactions
            ' Forwards the selection unchanged (indicator, date, branch, node range, batch number
            ' range) to the data layer, with two trailing zero arguments; the DataTable comes back
            ' as the data layer builds it.
            Return dclsDailyTrans.GetListForTransferBatchDeletion(iInd, CDate(pTrnDate), pBranchId, pFromNode, pToNode, pFromBatchNo, pToBatchNo, 0, 0) 'Added column for Ho-Dll
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForTransferBatchDeletion", g_modName)
        Finally
            dclsDailyTrans = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes the voucher pRecordNo of pBranchId and pTrnDate for the deleting supervisor and node:
    ''' the voucher is saved as deleted and rejected, and its balance effect is reversed through the
    ''' UpdateDelete path of InsertUpdateRecord. False with ErrorStr when it is not found or is
    ''' already authorised or rejected.
    ''' </summary>
    ' Called by DeleteTransferBatch; its steps follow MarkForDeletion and RejectTrn.
    Private Function DeleteTrn(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pRecordNo As Integer, ByVal pDelSpr As Integer, ByVal pDelNode As Integer) As Boolean
        Try
            ' The record must be loaded into this instance first, because the status checks and
            ' the field writes below act on what GetRecord fills in.
            If Not GetRecord(pBranchId, pTrnDate, pRecordNo, Nothing, Nothing) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0179") & "|"
                Return False
            End If
            ' Both checks run before any field is changed, so a refused voucher is left untouched.
            ' Messages are appended so that DeleteTransferBatch can add its own after them.
            If (mvarStatus = 1) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0237") & "|"
                Return False
            End If
            If (mvarAuthorised = 1) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0238") & "|"
                Return False
            End If
            ' The correction time, supervisor and node record who deleted the voucher. CShort
            ' throws an overflow, which is wrapped below, when pDelNode is above 32767.
            CorrectionTime = Now
            CorrectionAuthoriser = pDelSpr
            CorrectionNode = CShort(pDelNode)
            DeleteFlag = 1
            mvarStatus = 1
            ' The process type is set last, just before the save, and the Boolean from
            ' InsertUpdateRecord becomes this method's result.
            TrnProcessType = TransProcessEnum.Deletion
            Return InsertUpdateRecord(DataUpdateEnum.Update)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteTrn", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Deletes every unauthorised entry of scroll pScrollID on pTrnDate through DeleteTrn and stops
    ''' at the first failure. When the scroll has no unauthorised entries the result is False with
    ''' Trn0426.
    ''' </summary>
    Public Function DeleteTransferBatch(ByVal pBranchId As Int32, ByVal pScrollID As Int32, ByVal pTrnDate As Object, ByVal pRecordNo As Integer, ByVal pDelOpr As Integer, ByVal pDelNode As Integer) As Boolean
        Dim vArr2 As Object
        Dim intTrnAuto As Integer
        Dim intDepositNumber As Integer
        Dim blnResult As Boolean
        Dim dclsDailyTrans As dDailytransactions
        Dim dtBalances As New DataTable
        Try

            dclsDailyTrans = New dDailytransactions

            ' Uses the same unauthorised-only scroll listing as MarkDeletionTransferBatch, so both
            ' batch paths act on the same set of entries.
            dtBalances = dclsDailyTrans.GetAutoNoListByScrollID(CDate(pTrnDate), pBranchId, pScrollID, EnumClass.TransactionAuthoriseEnum.UnAuthorised, False)

            ' Trn0426 replaces ErrorStr and, unlike the other messages, gets no trailing "|". The
            ' function then ends returning its assigned False.
            If dtBalances.Rows.Count = 0 Then
                DeleteTransferBatch = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0426")
            Else

                For Each vArr2 In dtBalances.Rows
                    ' The auto goes through CInt here, so a non-numeric value throws, whereas Val
                    ' in MarkDeletionTransferBatch would turn it into 0.
                    intDepositNumber = CInt(vArr2(0)) 'auto
                    intTrnAuto = Val(vArr2(4)) 'branchcode

                    blnDelFromTrfBatch = True '(V2.0.0)

                    'Delete Transactions
                    blnResult = DeleteTrn(intTrnAuto, pTrnDate, intDepositNumber, pDelOpr, pDelNode)
                    ' Entries deleted before the failing one stay deleted. Trn0425 is formatted
                    ' with the failing auto, "|" and the scroll ID, after DeleteTrn's own
                    ' messages.
                    If blnResult = False Then
                        DeleteTransferBatch = False
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0425"), intDepositNumber, "|", pScrollID) & "|"
                        dclsDailyTrans = Nothing
                        Exit Function
                    End If
                Next

                ' Only reached after every entry was deleted, so the result is True.
                Return blnResult
            End If
            dclsDailyTrans = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteTransferBatch", g_modName)
        Finally
            ' The Finally clears blnDelFromTrfBatch on every exit path, including the early Exit
            ' Function and wrapped exceptions.
            blnDelFromTrfBatch = False
        End Try
    End Function

    'function added for deleting all deposit transaction and add one single trn 
    Private Function InsertDepositTransWithOldDepValues() As Boolean
        Try
            Dim oDep As bDepositTransactions
            ' Builds a new deposit transaction whose branch, date, batch number, account and
            ' deposit number come from this transaction and whose other fields are copied from the
            ' account's deposit master, then inserts it. The insert's Boolean becomes the result.
            oDep = New bDepositTransactions


            With oDep
                ' myAccount is loaded for AcNo and DepositNumber only when it is not yet set. An
                ' instance already present is reused as is, so its DepositMaster must already
                ' describe this deposit.
                If myAccount Is Nothing Then
                    myAccount = New bAccounts
                    myAccount.GetRecord(AcNo, DepositNumber, 0, 0, True, True)
                End If
                ' Only these first five values come from the transaction itself; everything after
                ' them mirrors the deposit master at the time of the call.
                .BranchCode = BranchCode
                .TrnDate = TrnDate
                .TDBatchNumber = TDBatchNumber
                .Acno = AcNo
                .DepositNumber = DepositNumber
                .Scheme = myAccount.DepositMaster.Scheme
                .ReceiptNumber = myAccount.DepositMaster.ReceiptNumber
                .DepositAmount = myAccount.DepositMaster.DepositAmount
                .DepositDate = myAccount.DepositMaster.DepositDate
                .DepositSource = myAccount.DepositMaster.DepositSource
                .PeriodMonth = myAccount.DepositMaster.PeriodMonth
                .PeriodDays = myAccount.DepositMaster.PeriodDays
                .Dicgcfees = myAccount.DepositMaster.Dicgcfees
                .ITCode = myAccount.DepositMaster.ITCode
                .Country = myAccount.DepositMaster.Country
                .FEAmount = myAccount.DepositMaster.FEAmount
                .FERate = myAccount.DepositMaster.FERate
                .FECurrency = myAccount.DepositMaster.FECurrency
                .PartWithdrawalTotal = myAccount.DepositMaster.PartWithdrawalTotal
                .PartWithdrawal = myAccount.DepositMaster.PartWithdrawal
                .PartWithdrawalDue = myAccount.DepositMaster.PartWithdrawalDue
                .PartWithdrawalPaid = myAccount.DepositMaster.PartWithdrawalPaid
                .PartWithdrawalTax = myAccount.DepositMaster.PartWithdrawalTax
                .PartWithdrawalDate = myAccount.DepositMaster.PartWithdrawalDate
                .PartWithrawalMaturity = myAccount.DepositMaster.PartWithrawalMaturity
                .InterestIndicator = myAccount.DepositMaster.InterestIndicator
                .InterestPattern = myAccount.DepositMaster.InterestPattern
                .InterestRate = myAccount.DepositMaster.InterestRate
                .InterestFrequency = myAccount.DepositMaster.InterestFrequency
                .InterestAmount = myAccount.DepositMaster.InterestAmount
                .InterestProvision = myAccount.DepositMaster.InterestProvision
                .InterestPaid = myAccount.DepositMaster.InterestPaid
                .ProvisionDate = myAccount.DepositMaster.ProvisionDate
                .ProvisionDueDate = myAccount.DepositMaster.ProvisionDueDate
                .InterestPaidDate = myAccount.DepositMaster.InterestPaidDate
                .InterestReference = myAccount.DepositMaster.InterestReference
                .MaturityAmount = myAccount.DepositMaster.MaturityAmount
                .MaturityDate = myAccount.DepositMaster.MaturityDate
                .InstallmentFrequency = myAccount.DepositMaster.InstallmentFrequency
                .InstallmentAmount = myAccount.DepositMaster.InstallmentAmount
                .DueInstallament = myAccount.DepositMaster.DueInstallament
                .PaidInstallment = myAccount.DepositMaster.PaidInstallment
                .InstallmentPaidDate = myAccount.DepositMaster.InstallmentPaidDate
                .InstallmentDueDate = myAccount.DepositMaster.InstallmentDueDate
                .PenalPattern = myAccount.DepositMaster.PenalPattern
                .PenalAmount = myAccount.DepositMaster.PenalAmount
                .overduedate = myAccount.DepositMaster.overduedate
                .ClosingAmount = myAccount.DepositMaster.ClosingAmount
                .ClosingDate = myAccount.DepositMaster.ClosingDate
                .ClosingSource = myAccount.DepositMaster.ClosingSource
                .FERateClosing = myAccount.DepositMaster.FERateClosing
                .PaymentMode = myAccount.DepositMaster.PaymentMode
                .Agent = myAccount.DepositMaster.Agent
                .TDS = myAccount.DepositMaster.TDS
                .CummulativeTax = myAccount.DepositMaster.CummulativeTax
                .YearlyTax = myAccount.DepositMaster.YearlyTax
                .FiscalAmount = myAccount.DepositMaster.FiscalAmount
                .ExcessInterest = myAccount.DepositMaster.ExcessInterest
                .MaturityProvision = myAccount.DepositMaster.MaturityProvision
                .Product = myAccount.DepositMaster.Product
                .AccumulateInterest = myAccount.DepositMaster.AccumulateInterest
                .TdsMaturity = myAccount.DepositMaster.TdsMaturity
                .MaturityProvDate = myAccount.DepositMaster.MaturityProvDate
                .OriginalDepoDate = myAccount.DepositMaster.OriginalDepoDate
                .OriginalReceiptNo = myAccount.DepositMaster.OriginalReceiptNo
                .OldAcNo = myAccount.DepositMaster.OldAcNo
                .OldDepositNumber = myAccount.DepositMaster.OldDepositNumber
                .DateOfDeposit = myAccount.DepositMaster.DateOfDeposit
                .RenewalDate = myAccount.DepositMaster.RenewalDate
                .NoOfRenewal = myAccount.DepositMaster.NoOfRenewal
                .TotalRenewal = myAccount.DepositMaster.TotalRenewal
                .SBLinkBranchCode = myAccount.DepositMaster.SBLinkBranchCode
                .SBLinkAccount = myAccount.DepositMaster.SBLinkAccount
                .FirstDeposit = myAccount.DepositMaster.FirstDeposit
                .RDtoFDLinkBranchCode = myAccount.DepositMaster.RDtoFDLinkBranchCode
                .RDtoFDLinkAccount = myAccount.DepositMaster.RDtoFDLinkAccount
                .ByOldRate = myAccount.DepositMaster.ByOldRate
                .IntFrequency = myAccount.DepositMaster.IntFrequency
                .FDRprinted = myAccount.DepositMaster.FDRprinted
                .FDRinCostody = myAccount.DepositMaster.FDRinCostody
                .Lien = myAccount.DepositMaster.Lien
                .LienReference = myAccount.DepositMaster.LienReference
                .InterestPayment = myAccount.DepositMaster.InterestPayment
                ' Status, print counts, custody and revoke details are also taken from the master,
                ' so the new row carries the deposit's current custody and lien state.
                .Status = myAccount.DepositMaster.Status
                .ReceiptPrintCnt = myAccount.DepositMaster.ReceiptPrintCnt
                .LastPrintDate = myAccount.DepositMaster.LastPrintDate
                .IsFwdChqIssued = myAccount.DepositMaster.IsFwdChqIssued
                .MaturityCrAcNo = myAccount.DepositMaster.MaturityCrAcNo
                .TDSFromAcNo = myAccount.DepositMaster.TDSFromAcNo
                .EnticipatedInterest = myAccount.DepositMaster.EnticipatedInterest
                .EnticipatedTDS = myAccount.DepositMaster.EnticipatedTDS
                .RenewInstruction = myAccount.DepositMaster.RenewInstruction
                .RenewalPeriodDays = myAccount.DepositMaster.RenewalPeriodDays
                .RenewalPeriodMonth = myAccount.DepositMaster.RenewalPeriodMonth
                .RenewWithInterest = myAccount.DepositMaster.RenewWithInterest
                .ReceiptInCustody = myAccount.DepositMaster.ReceiptInCustody
                .CustodyDate = myAccount.DepositMaster.CustodyDate
                .CustodyRemarks = myAccount.DepositMaster.CustodyRemarks
                .CustodyOperator = myAccount.DepositMaster.CustodyOperator
                .CustodySupervisor = myAccount.DepositMaster.CustodySupervisor
                .IsCustodyAuthorised = myAccount.DepositMaster.IsCustodyAuthorised
                .CustodyRevokeDate = myAccount.DepositMaster.CustodyRevokeDate
                .CustodyRevokeOperator = myAccount.DepositMaster.CustodyRevokeOperator
                .CustodyRevokeSupervisor = myAccount.DepositMaster.CustodyRevokeSupervisor
                .IsCustodyRevokeAuthorised = myAccount.DepositMaster.IsCustodyRevokeAuthorised
                .RevokeNode = myAccount.DepositMaster.RevokeNode
                .CustodyNode = myAccount.DepositMaster.CustodyNode
                .ExtConvRenInd = myAccount.DepositMaster.ExtConvRenInd
                .InterestCreditToAccount = myAccount.DepositMaster.InterestCreditToAccount
                .TDSReceived = myAccount.DepositMaster.TDSReceived
                .TenderDepositName = myAccount.DepositMaster.TenderDepositName
                ' Inserts a new row rather than updating one, so each call adds another deposit
                ' transaction carrying the master's values at that moment.
                InsertDepositTransWithOldDepValues = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

            End With
            oDep = Nothing
        Catch ex As Exception
            ' Exceptions, including one from loading myAccount, are rethrown wrapped with this
            ' method's name.
            Throw LANVOVEXError(ex, "InsertDepositTransWithOldDepValues", g_modName)
        End Try
    End Function
#End Region
#Region "Dispose"

#End Region

End Class
