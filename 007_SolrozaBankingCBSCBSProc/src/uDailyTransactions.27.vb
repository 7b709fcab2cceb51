' Marks daily-transaction vouchers for deletion, or deletes them outright, either one at a time or
' as a whole transfer batch that shares a scroll id. Every path first calls GetRecord, which loads
' the voucher into this object's own fields. The voucher is then checked against business rules,
' stamped with correction data, and written back with DeleteFlag set to 1. The batch routines look
' up the scroll's unauthorised autos through dDailytransactions and run the single-voucher routine
' on each one. While a batch runs, they set the shared blnDelFromTrfBatch flag so the per-voucher
' routine skips its own handling of related RD/TD entries. Most failures are reported by appending
' "|"-separated messages to ErrorStr rather than by throwing.
Imports System.Configuration
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc.basGen
Imports Solroza.Banking.CBS.CBSBusiness.basDayEnd
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class uDailyTransactions
    Inherits BusinessCommon

#Region "Mark For Deletion,Updation In IBIT ,Remit,SplTr Tableif required"
    ''' <summary>
    ''' Result is False when the voucher can't be loaded or fails a rule, and ErrorStr usually says
    ''' why. On success the result comes either from the data-layer write or from the related RD/TD
    ''' marking, depending on the voucher type and on batch mode.
    ''' </summary>
    Public Function MarkForDeletion(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pRecordNo As Integer, ByVal pDelSpr As Integer, ByVal pDelNode As Integer, Optional ByVal pForTrfdel As Boolean = False) As Boolean
        Dim blnRetVal As Boolean
        Dim ivc As New dDailytransactions
        Dim mRejectCode As Integer
        Try
            ' RejectCode is saved before GetRecord replaces the loaded fields, and is put back
            ' right after the load so the caller's reject code survives.
            mRejectCode = RejectCode
            ivc = New dDailytransactions
            ' Exit Function here leaves the default result of False without adding anything to
            ' ErrorStr.
            If Not GetRecord(pBranchId, pTrnDate, pRecordNo, Nothing) Then
                Exit Function
            Else
                ' The correction stamps must be set before isValidForDeleteMarking runs, because
                ' it compares CorrectionAuthoriser with the user who authorised the voucher.
                CorrectionTime = Now
                CorrectionAuthoriser = pDelSpr
                CorrectionNode = pDelNode
                RejectCode = mRejectCode
                If Not isValidForDeleteMarking() Then
                    Return False
                End If
                Select Case CrDr
                    Case TransactionNatureEnum.CashCredit, TransactionNatureEnum.TransferCredit, TransactionNatureEnum.ClearingCredit
                        Select Case VoucherType
                            Case VoucherTypesEnum.SundryPayment
                                If Not isValidForIBITDeletion() Then
                                    Return False
                                End If
                        End Select
                        ' BUSS Rule No 108
                        If Not IsValidForBalanceShort(True) Then
                            ErrorStr = ErrorStr & WarningMessages
                            Return False
                        End If
                    Case TransactionNatureEnum.CashDebit, TransactionNatureEnum.TransferDebit, TransactionNatureEnum.ClearingDebit
                        Select Case VoucherType
                            Case VoucherTypesEnum.FDRDInstallment, VoucherTypesEnum.TDSDeposit
                                ' FD/RD instalment and TDS deposit debits can only be marked while
                                ' isDisbAmountAvail confirms the account and amount; otherwise
                                ' message Trn0220 is returned.
                                If isDisbAmountAvail(AcNo, Amount) = False Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0220") & "|"
                                    Return False
                                End If
                            Case VoucherTypesEnum.SundryPayment
                                If isValidForIBITDeletion() = False Then
                                    Return False
                                End If
                            ' These debit types are written and their related RD/TD entries are
                            ' marked at once, even inside a batch. The returned value is the
                            ' result of the related-entry marking.
                            Case VoucherTypesEnum.DividendWarrant, VoucherTypesEnum.InstrmntMatureCredit, VoucherTypesEnum.InterestWarrant, VoucherTypesEnum.MIS_Adj, VoucherTypesEnum.RD_Adj, VoucherTypesEnum.InstrMaturity, VoucherTypesEnum.auto_IntPayCr
                                DeleteFlag = 1
                                FillRs()
                                blnRetVal = ivc.InsertUpdateRecord(rsMain)
                                blnRetVal = MarkRelatedEntriesForDeletionForRD_TD(BranchCode, TrnDate, TDBatchNumber, pDelSpr, pDelNode, Auto_Renamed)
                                Return blnRetVal
                        End Select
                End Select
                DeleteFlag = 1
                ' FillRs copies the stamped fields into rsMain, which the data layer then saves.
                FillRs()
                MarkForDeletion = ivc.InsertUpdateRecord(rsMain)
                ' Related RD/TD entries are marked only outside a transfer-batch delete. When that
                ' marking runs, its result replaces the result of the write.
                If Not pForTrfdel AndAlso Not blnDelFromTrfBatch Then
                    blnRetVal = MarkRelatedEntriesForDeletionForRD_TD(BranchCode, TrnDate, TDBatchNumber, pDelSpr, pDelNode, Auto_Renamed)
                    MarkForDeletion = blnRetVal
                End If
            End If

        Catch ex As Exception
            ' Exceptions are reported through ErrorStr and are not rethrown, so callers only see
            ' False.
            ErrorStr = ErrorStr & ex.Message & "|"
            MarkForDeletion = False
        End Try
    End Function
#End Region

#Region "Delete Transaction "
    ''' <summary>
    ''' Starts as True and turns False on the first rule that fails. An exception also yields False,
    ''' but leaves no message.
    ''' </summary>
    Private Function isValidForDeleteMarking() As Boolean
        Dim mUser As New bUsers
        Dim mPassingLevel As bPassingLevel
        Dim mOprPassingLevel, mSprPassingLevel As Short
        Dim mVoucherPassingAmount As Decimal
        Dim iNature As Byte
        Try
            isValidForDeleteMarking = True

            iNature = GetBankNature()
            Dim pwd As String
            ' Appending "" turns a missing setting into an empty string, and ToUpper makes the
            ' comparison case-insensitive.
            pwd = ConfigurationManager.AppSettings("BankShortName") & ""
            pwd = pwd.ToUpper()
            Dim BankName As String = pwd
            ' For two configured short names the same-user rule is skipped. For every other name,
            ' the deleting user must differ from the authoriser: the Supervisor when it is above
            ' 0, otherwise the operator. For example, Supervisor 0, operator 15 and
            ' CorrectionAuthoriser 15 is rejected.
            If BankName <> "JAIHIND" Then
                If BankName = "PMCB" Then
                Else
                    If (Supervisor > 0 And Supervisor = CorrectionAuthoriser) Or (Supervisor = 0 And Operator_Renamed = CorrectionAuthoriser) Then
                        ErrorStr = "Authorisation Operator and Deletion Operator Can Not Be Same.|"
                        Return False
                    End If
                End If

            End If

            mUser = New bUsers
            ' When a user record is not found, that passing level stays 0.
            If mUser.GetRecord(Supervisor) Then
                mSprPassingLevel = mUser.PassingLevel
            End If
            If mUser.GetRecord(CorrectionAuthoriser) Then
                mOprPassingLevel = mUser.PassingLevel
            End If

            ' When GetBankNature returns 7, the deleting user's limit is looked up by passing
            ' level, branch grade and currency, then picked by CrDr. For example, a DebitCash
            ' limit of 50000 against an Amount of 60000 is rejected. Clearing natures pick no
            ' limit, so the limit stays 0 and any positive amount fails. If no passing-level
            ' record exists, no limit check is made.
            If iNature = 7 Then
                mPassingLevel = New bPassingLevel
                BranchMaster.GetRecord(BranchCode)
                If mPassingLevel.GetRecord(mOprPassingLevel, BranchMaster.BranchGrade, CurrencyCode) Then
                    If CrDr = TransactionNatureEnum.CashCredit Then
                        mVoucherPassingAmount = mPassingLevel.CreditCash
                    ElseIf CrDr = TransactionNatureEnum.TransferCredit Then
                        mVoucherPassingAmount = mPassingLevel.CreditTransfer
                    ElseIf CrDr = TransactionNatureEnum.CashDebit Then
                        mVoucherPassingAmount = mPassingLevel.DebitCash
                    ElseIf CrDr = TransactionNatureEnum.TransferDebit Then
                        mVoucherPassingAmount = mPassingLevel.DebitTransfer
                    End If
                    If mVoucherPassingAmount < Amount Then
                        ErrorStr = "Transactoin can not mark for deletion,Voucher Amount Exceeds Your Passing Limit"
                        Return False
                    End If
                End If
            Else
                ' Otherwise the deleting user's passing level may not exceed the authoriser's. For
                ' example, a deleter at level 3 against a supervisor at level 2 is rejected with
                ' Trn0421's sibling message Trn0420.
                If mOprPassingLevel > mSprPassingLevel Then
                    ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0420")
                    Return False
                End If

                If VoucherType = VoucherTypesEnum.ServTaxVch Or VoucherType = VoucherTypesEnum.SBCCessVch Then
                    ' Service-tax and SBC-cess vouchers can no longer be marked once their
                    ' remittance print status is 1.
                    If RemitDetails.PrintStatus = 1 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0421") & "|"
                        Return False
                    End If
                End If
            End If



            mUser = Nothing


        Catch ex As Exception
            isValidForDeleteMarking = False
        End Try
    End Function
    Private Function UpateTrnSplForOtherPay(ByVal pAuto As Integer) As Boolean
        Try
            ' Looks up the special-transaction record for pAuto on the current voucher's date and
            ' branch through MySplTrnObj.
            With MySplTrnObj
                If .GetRecord(pAuto, TrnDate, BranchCode, Nothing) Then

                End If
            End With
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Finds the transfer-credit cash voucher in the current scroll. If IsValidForOthPay(True)
    ''' passes, it cross-links the debit and credit autos and saves the credit as unauthorised with
    ''' OtherPayment.TDSAmount as its amount.
    ''' </summary>
    Private Function GetTaxVchNoAgainstOthPay() As Integer
        Dim tDT As New System.Data.DataTable
        Dim ivc As New dDailytransactions
        Dim intProcessAuto As Integer
        Dim mScrollId As Integer
        Dim mCrAuto As Integer
        Try
            ivc = New dDailytransactions
            tDT = ivc.GetRecord(BranchCode, TrnDate, Auto_Renamed, "", Nothing)

            If Not (tDT Is Nothing Or tDT.Rows.Count = 0) Then
                mScrollId = tDT.Rows(0).Item("ScrollID")
            End If

            tDT = ivc.GetRecByScrollIdAndCrDr(ScrollID, BranchCode, TransactionNatureEnum.TransferCredit, VoucherTypesEnum.CashVoucher, ModuleTypesEnum.RetailProducts)
            If Not (tDT Is Nothing Or tDT.Rows.Count = 0) Then
                mCrAuto = tDT.Rows(0).Item("Auto")
                If IsValidForOthPay(True) Then
                    ' The current Auto is captured before GetRecord overwrites the loaded fields
                    ' with the credit row.
                    intProcessAuto = Auto_Renamed
                    OthPayDrAuto = intProcessAuto
                    If GetRecord(BranchCode, TrnDate, mCrAuto, Nothing) Then
                        OthPayCrAuto = Auto_Renamed
                        ' The amount is taken from OtherPayment while the credit row is loaded,
                        ' and the credit row is the one saved.
                        Amount = OtherPayment.TDSAmount
                        Authorised = 0
                        InsertUpdateRecord(DataUpdateEnum.Update)
                        ' Reloads the original debit so this object ends up holding the voucher
                        ' the caller started with.
                        GetRecord(BranchCode, TrnDate, intProcessAuto, Nothing)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Function
    '**** Service Tax Vch
    Private Function DelTaxVchNoAgainstOthPay() As Boolean
        Dim tDT As New System.Data.DataTable
        Dim ivc As New dDailytransactions
        Dim intProcessAuto As Integer
        Dim mScrollId As Integer
        Dim mCrAuto As Integer
        Try
            ivc = New dDailytransactions
            ' The result starts True. It becomes False when the scroll already has a
            ' transfer-credit cash voucher, or when the current voucher can't be reloaded.
            DelTaxVchNoAgainstOthPay = True
            tDT = ivc.GetRecord(BranchCode, TrnDate, Auto_Renamed, "", Nothing)
            If Not (tDT Is Nothing Or tDT.Rows.Count = 0) Then
                mScrollId = tDT.Rows(0).Item("ScrollID")
            End If

            tDT = ivc.GetRecByScrollIdAndCrDr(ScrollID, BranchCode, TransactionNatureEnum.TransferCredit, VoucherTypesEnum.CashVoucher, ModuleTypesEnum.RetailProducts)
            If Not (tDT Is Nothing Or tDT.Rows.Count = 0) Then
                DelTaxVchNoAgainstOthPay = False
                Exit Function
            End If
            intProcessAuto = Auto_Renamed
            OthPayDrAuto = intProcessAuto
            ' Reloads the same voucher, so OthPayCrAuto ends up equal to OthPayDrAuto before the
            ' record is saved with Status 1.
            If GetRecord(BranchCode, TrnDate, intProcessAuto, Nothing) Then
                OthPayCrAuto = Auto_Renamed
                Status = 1
                InsertUpdateRecord(DataUpdateEnum.Update)
            Else
                DelTaxVchNoAgainstOthPay = False
                Exit Function
            End If

        Catch ex As Exception

        End Try
    End Function
#End Region

#Region "Cheque Number Deletion"
    Private Function DeleteChequeNumberDetails() As Boolean
        Dim mCB As New bChequeBook
        Dim mCP As New bChequePaid
        Dim mLcb As New bLooseChequeBook
        Try
            mCB = New bChequeBook
            mCP = New bChequePaid
            ' Loose-cheque vouchers cancel the cheque in the loose cheque book, and all others use
            ' the regular cheque book. The paid-cheque record is removed afterwards.
            If VoucherType <> VoucherTypesEnum.LooseChequeKhata Then
                DeleteChequeNumberDetails = mCB.ChequeStatusMarking(ChequeStatusEnum.Canceled, AcNo, ChequeNumber, ChequeAlpha)
            Else
                DeleteChequeNumberDetails = mLcb.ChequeStatusMarking(ChequeStatusEnum.Canceled, AcNo, ChequeNumber, ChequeAlpha)
            End If

            ' The function's final result is that of DeleteChequePaidRecord.
            DeleteChequeNumberDetails = mCP.DeleteChequePaidRecord(AcNo, ChequeNumber, TrnDate, ChequeAlpha)

            mCB = Nothing
            mCP = Nothing
            mLcb = Nothing
        Catch ex As Exception

        End Try
    End Function

#End Region

#Region "For Ibit Response  "
    Private Function isValidForIBITDeletion() As Boolean
        Try
            isValidForIBITDeletion = True
            If VoucherType = VoucherTypesEnum.SundryPayment Then
                ' A sundry payment that has already been answered (RespondAuto above 0) can't be
                ' deleted. Ind 2 and Ind 1 give different messages; any other Ind still returns
                ' False but leaves ErrorStr unchanged.
                If IBIT.RespondAuto > 0 Then
                    isValidForIBITDeletion = False
                    If IBIT.Ind = 2 Then
                        ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0422") & "|"
                    ElseIf IBIT.Ind = 1 Then
                        ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0423") & "|"
                    End If
                End If
            End If

        Catch ex As Exception
            isValidForIBITDeletion = False
        End Try
    End Function

#End Region

#Region "Delete TRANSFERs BATCH "
    ''' <summary>
    ''' Works in two passes over the scroll's unauthorised vouchers. First it checks every credit
    ''' against the balance-short rule, so no voucher is marked if any credit fails. Then it marks
    ''' each one, stopping at the first failure; vouchers marked before that failure stay marked.
    ''' </summary>
    Public Function MarkDeletionTransferBatch(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pScrollId As Integer, ByVal pDelOpr As Integer, ByVal pDelNode As Integer) As Boolean
        Dim dbDelObj As New dDailytransactions
        Dim mDt As DataTable
        Dim aMyDt As New System.Data.DataTable
        Dim iAutoNo, iBranchCode As Integer

        Try
            dbDelObj = New dDailytransactions

            ' In each row, column 0 holds the voucher auto and column 4 its branch code. Val turns
            ' an empty cell into 0.
            aMyDt = dbDelObj.GetAutoNoListByScrollID(pTrnDate, pBranchId, pScrollId, TransactionAuthoriseEnum.UnAuthorised, False)

            If aMyDt.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0424")
                MarkDeletionTransferBatch = False
                Exit Function
            Else
                mDt = aMyDt.Copy
                For Each obj As DataRow In mDt.Rows
                    iAutoNo = Val(obj.Item(0) & "")
                    iBranchCode = Val(obj.Item(4) & "")

                    If GetRecord(iBranchCode, pTrnDate, iAutoNo, Nothing) Then
                        ' Natures whose enum value is below CashDebit are treated as credits here,
                        ' so only they face the balance-short check.
                        If CrDr < TransactionNatureEnum.CashDebit Then
                            'BUSS RULE NO 108

                            If Not IsValidForBalanceShort(True) Then
                                ErrorStr = ErrorStr & WarningMessages
                                MarkDeletionTransferBatch = False
                                Exit Function
                            End If
                        End If

                    End If
                Next
                mDt = Nothing
                For Each obj As DataRow In aMyDt.Rows
                    iAutoNo = Val(obj.Item(0) & "")
                    iBranchCode = Val(obj.Item(4) & "")
                    ' With the flag set, MarkForDeletion leaves related RD/TD entries alone for
                    ' each voucher in the batch. The Finally block clears the flag even on an
                    ' early exit.
                    blnDelFromTrfBatch = True
                    MarkDeletionTransferBatch = MarkForDeletion(iBranchCode, pTrnDate, iAutoNo, pDelOpr, pDelNode, False)
                    If MarkDeletionTransferBatch = False Then
                        ' The message is formatted with the voucher auto, a "|" separator and the
                        ' scroll id.
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0425"), iAutoNo, "|", pScrollId) & "|"
                        Exit Function
                    End If
                Next
                Exit Function
            End If


        Catch ex As Exception
            ErrorStr = ErrorStr & ex.Message & "|"
            MarkDeletionTransferBatch = False
        Finally
            blnDelFromTrfBatch = False
        End Try
    End Function


    ''' <summary>
    ''' Passes the node and batch-number ranges through with two trailing zeros. It returns Nothing
    ''' rather than an empty table when nothing matches, so callers must check for Nothing.
    ''' </summary>
    Public Function GetListForTransferBatchDeletion(ByVal iInd As Short, ByVal pTrnDate As Object, ByVal pBranchId As Integer, ByVal pFromNode As Integer, _
                                                ByVal pToNode As Integer, ByVal pFromBatchNo As Integer, ByVal pToBatchNo As Integer) As System.Data.DataTable
        Dim dbDelObj As New dDailytransactions
        Dim aMyDt As New System.Data.DataTable

        Try
            dbDelObj = New dDailytransactions

            aMyDt = dbDelObj.GetListForTransferBatchDeletion(iInd, pTrnDate, pBranchId, pFromNode, pToNode, pFromBatchNo, pToBatchNo, 0, 0)

            If aMyDt.Rows.Count <> 0 Then
                Return aMyDt
            Else
                Return Nothing
            End If

        Catch EX As Exception
            ' Unlike most routines here, errors are wrapped by LANVOVEXError and rethrown to the
            ' caller.
            Throw LANVOVEXError(EX, "UpateTrnSplForOtherPay", g_modName)
        Finally
            dbDelObj = Nothing
        End Try
    End Function

    Public Function DeleteTransferBatch(ByVal pBranchId As Integer, ByVal pScrollId As Integer, ByVal pTrnDate As Object, ByVal pRecordNo As Integer, ByVal pDelOpr As Integer, ByVal pDelNode As Integer) As Boolean
        Dim iAutoNo, iBranchCode As Integer
        Dim dbDelObj As New dDailytransactions
        Dim aMyDt As New System.Data.DataTable
        Dim dbLD As dLoanDetails
        Dim dr As System.Data.DataRow
        Dim iBankNature, iSpecialProdId As Integer

        Try
            dbDelObj = New dDailytransactions

            ' When GetBankNature returns 11, the last argument of the autos lookup is True;
            ' otherwise it is False.
            If GetBankNature() = 11 Then
                aMyDt = dbDelObj.GetAutoNoListByScrollID(pTrnDate, pBranchId, pScrollId, TransactionAuthoriseEnum.UnAuthorised, True)
            Else
                aMyDt = dbDelObj.GetAutoNoListByScrollID(pTrnDate, pBranchId, pScrollId, TransactionAuthoriseEnum.UnAuthorised, False)
            End If

            If aMyDt.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0426")
                DeleteTransferBatch = False
                Exit Function

            End If


            ' For one configured short name, two updates run on rows tied to this scroll, date and
            ' branch. Salary-due loan rows get ReceivedInd 9, and insurance premium requests get
            ' IsProcess 0. Both run before any voucher is deleted, so they stand even if a later
            ' DeleteTrn fails.
            If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "MHC" Then
                dbLD = New dLoanDetails
                dbLD.executeQueryNew("Update LoanPaymentFromSalaryDue " & _
                                " Set ReceivedInd=9 where RefDate='" & dbLD.GetDateStringForSQL(pTrnDate, False) & "' " & _
                                " and ReceivedCrDr=3 and RefScrollid=" & pScrollId & " and RefBranchCode=" & pBranchId, True, LoginEnum.SystemLogin)
                dbLD.executeQueryNew("Update InsurancePremiumRequest " & _
                               " Set IsProcess=0 where ProcessDate='" & dbLD.GetDateStringForSQL(pTrnDate, False) & "' " & _
                                " and ModeofPayment=12 and DailyAuto in (select auto from dailytransactions where scrollid=" & pScrollId & ") and BranchCode=" & pBranchId, True, LoginEnum.SystemLogin)
            End If
            '-----UPDATE Alert Management if Operation Mode=1
            If ConfigurationManager.AppSettings("ALERTMANAGEMENT") & "" = "1" Then
                ' The alert uses the Tdbatchnumber of the first row only.
                SendIalertForTransactionDeletion(aMyDt.Rows(0)("Tdbatchnumber"), pBranchId, pDelOpr, False)
            End If
            '----- Return Deleted Transaction's ID to I_Alert_Mgmt 

            For Each dr In aMyDt.Rows
                iAutoNo = Val(dr.Item(0) & "")
                iBranchCode = Val(dr.Item(4) & "")
                ' Column 3 holds the special product id and column 5 the bank nature; column 0 is
                ' the auto and column 4 the branch, as in the marking batch.
                iSpecialProdId = Val(dr.Item(3) & "")
                iBankNature = Val(dr.Item(5) & "")
                blnDelFromTrfBatch = True
                ' Deletion stops at the first voucher that fails, and vouchers already deleted
                ' remain deleted. Exceptions thrown by DeleteTrn reach the Catch block below.
                DeleteTransferBatch = DeleteTrn(iBranchCode, pTrnDate, iAutoNo, pDelOpr, pDelNode, False)
                If DeleteTransferBatch = False Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0519"), iAutoNo) & "|" & _
                                          String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0520"), pScrollId) & "|"
                    Exit Function
                End If
            Next

            ' After the loop, iSpecialProdId, iBranchCode and iBankNature hold the last row's
            ' values. The CFA update therefore depends on the last voucher processed.
            If GetBankNature() = 10 And iSpecialProdId = 1060 Then
                dbDelObj.updateCFATransactionForDelete(pTrnDate, iBranchCode, iBankNature)
            End If
            dbDelObj = Nothing

        Catch ex As Exception
            ErrorStr = ErrorStr & ex.Message & "|"
            DeleteTransferBatch = False
        Finally
            blnDelFromTrfBatch = False
        End Try
    End Function

    ' Called by DeleteTransferBatch; as bDailyTransactions.DeleteTrn, the voucher is saved as
    ' deleted and its balance effect reversed through the TransDeletion path of InsertUpdateRecord.
    ' pForTrfdel is taken as in MarkForDeletion; the batch flag already tells it.
    Private Function DeleteTrn(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pRecordNo As Integer, ByVal pDelSpr As Integer, ByVal pDelNode As Integer, Optional ByVal pForTrfdel As Boolean = False) As Boolean
        Try
            If Not GetRecord(pBranchId, pTrnDate, pRecordNo, Nothing) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0179") & "|"
                Return False
            End If
            ' A voucher whose Status is already 1 counts as deleted, and an authorised voucher
            ' can't be deleted here. Each case adds its own message.
            If (mvarStatus = 1) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0237") & "|"
                Return False
            End If
            If (mvarAuthorised = 1) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0238") & "|"
                Return False
            End If
            CorrectionTime = Now
            CorrectionAuthoriser = pDelSpr
            CorrectionNode = pDelNode
            DeleteFlag = 1
            ' Status 1 and the Deletion process type must both be set before InsertUpdateRecord,
            ' so the save takes the deletion path.
            mvarStatus = 1
            TrnProcessType = TransProcessEnum.Deletion
            Return InsertUpdateRecord(DataUpdateEnum.Update)
        Catch ex As Exception
            ' Exceptions are rethrown rather than written to ErrorStr.
            Throw LANVOVEXError(ex, "DeleteTrn", g_modName)
        End Try
    End Function

#End Region
End Class
