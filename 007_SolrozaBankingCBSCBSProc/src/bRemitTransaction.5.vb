' Validates and posts cancellations for demand drafts (DD) and bankers' cheques or pay orders
' (BC/PO) within the remittance transaction business object. IsValidDD and IsValidBCPO check the
' instance properties and reset and then fill ErrorStr. The duplicate-instrument validators call
' them first and add checks against the parameter record for NewDraftCode. IsValidDD also checks
' the original entry's transaction nature through fChkTrsfCancelIsSame and stores the computed
' charges and service tax in properties. fPostAcEntriesForCancel writes the cancellation legs
' through the shared mTrnDailyMtlyTrans object, and fDiscardOrgEntry changes the status of the
' original daily entry.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.iCBSData
Imports Solroza.Banking.CBS.CBSBusiness

Partial Public Class bRemitTransaction
    Inherits BusinessCommon

    ''' <summary>
    ''' Module identifier passed to LANVOVEXError so that wrapped exceptions record which class
    ''' raised them.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bRemitTransaction"

    ''' <summary>
    ''' Runs the full DD validation first, then requires a remittance parameter record for
    ''' NewDraftCode and a credit scheme that matches it. Bank nature 20 skips both scheme checks.
    ''' Messages are appended to the ErrorStr that IsValidDD has just reset.
    ''' </summary>
    Private Function IsValidDupDD() As Boolean
        Dim DrSchFnd As Boolean
        Dim BankNature As Short
        Dim Cnt As Integer

        Try

            ' This result is returned only when every later check passes; each later failure
            ' returns False at once.
            IsValidDupDD = IsValidDD()
            BankNature = GetBankNature()
            ' This loads mRemitPara for the new draft code, and the CreditSchNo list read below
            ' comes from that record.
            If mRemitPara.GetRecord(BranchCode, RemittanceParam.RemitDDPara, NewDraftCode) Then
                ' An empty CrSchNo is rejected before the list is searched, unless the bank nature
                ' is 20.
                If CrSchNo = "" AndAlso BankNature <> 20 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1304") & vbCrLf
                    Return False
                End If
                ' CreditSchNo is read as a run of 2-character codes. For "0512" and CrSchNo "12",
                ' Cnt=1 gives "05" (no match) and Cnt=3 gives "12" (match). An empty list runs no
                ' pass, so nothing is found.
                For Cnt = 1 To Len(mRemitPara.CreditSchNo) Step 2
                    ' A list shorter than two characters is taken as the scheme itself, and it
                    ' overwrites CrSchNo.
                    If Len(mRemitPara.CreditSchNo) < 2 Then
                        CrSchNo = mRemitPara.CreditSchNo
                        DrSchFnd = True
                    ElseIf CrSchNo = Mid(mRemitPara.CreditSchNo, Cnt, 2) Then
                        DrSchFnd = True
                        ' Moving Cnt to the end makes the next Step 2 pass the limit, which ends
                        ' the search at the first match.
                        Cnt = Len(mRemitPara.CreditSchNo)
                    End If
                Next
                If Not DrSchFnd AndAlso BankNature <> 20 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1304") & vbCrLf
                    Return False
                End If
            Else
                ' A missing parameter record for NewDraftCode fails the duplicate at once.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1305") & vbCrLf
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDupDD", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Runs the full BC/PO validation, then fails if no BC/PO parameter record exists for
    ''' NewDraftCode. Unlike the DD version, it makes no scheme check.
    ''' </summary>
    Private Function IsValidDupBCPO() As Boolean
        Try

            IsValidDupBCPO = IsValidBCPO()

            ' A successful GetRecord leaves mRemitPara loaded with the NewDraftCode record.
            If Not mRemitPara.GetRecord(BranchCode, RemittanceParam.RemitBCPOPara, NewDraftCode) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1305") & vbCrLf
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDupBCPO", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Checks a DD issue or cancellation and collects every problem in ErrorStr instead of stopping
    ''' at the first, so one call reports all failures. Charges are computed at the end even when
    ''' validation has failed.
    ''' </summary>
    Private Function IsValidDD() As Boolean
        Dim mCustAcMas As bAccounts
        Dim DrSchFnd As Boolean
        Dim Cnt As Short
        Dim BankNature As Short
        Dim mBranchRecord As bBranchMaster
        Dim mTokenMas As bTokenMaster
        Dim mDailyTransactions As bDailyTransactions
        Dim DDNo As Double
        Dim PostDatedCommAmt As Decimal

        Try
            Dim rsTemp As New DataTable
            Dim AcNature As String = ""
            Dim Field As String = ""

            ' Clearing ErrorStr here is why callers append their own messages only after calling
            ' this method.
            ErrorStr = ""
            IsValidDD = True


            mTokenMas = New bTokenMaster
            mDailyTransactions = New bDailyTransactions
            mCustAcMas = New bAccounts
            ' Only a branch code of zero or DBNull is rejected; any other value passes here.
            If IsDBNull(BranchCode) Or BranchCode = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0602") & vbCrLf '## Branch Code Can`t be NULL
                IsValidDD = False
            End If
            ' Only an exact zero amount is caught; negative amounts pass this check.
            If Amount = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0605") & vbCrLf '## Amount Less than Equal to 0
                IsValidDD = False
            End If
            If IsDateNull(TrnDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0421") & vbCrLf  '## Invalid Value date
                IsValidDD = False
            End If
            If IsDateNull(InstrumentDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0606") & vbCrLf '## Invalid Instrument Date
                IsValidDD = False
            End If

            ' A debit account is required, and must exist in account master, whenever
            ' ChargeDebitBy is anything other than No.
            If ChargeDebitBy <> EnumClass.YesNoEnum.No Then
                If DebitAcno = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1306") & vbCrLf
                    IsValidDD = False
                ElseIf Not mCustAcMas.GetRecord(DebitAcno) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1307") & vbCrLf
                    IsValidDD = False
                End If
            End If
            ' A missing parameter record for DraftCode always adds Msg1308, but only makes the
            ' result invalid for IssueDD.
            If Not mRemitPara.GetRecord(BranchCode, RemittanceParam.RemitDDPara, DraftCode) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1308") & vbCrLf
                If OperationType = RemitTransOperationType.IssueDD Then IsValidDD = False
            End If
            BankNature = GetBankNature()
            ' The debit-scheme check uses the draft code that matches the operation: NewDraftCode
            ' for a duplicate, DraftCode otherwise.
            If OperationType = RemitTransOperationType.IssueDD Or OperationType = RemitTransOperationType.IssueDupDD Then
                If DrSchNo = "" AndAlso BankNature <> 20 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1309") & vbCrLf
                    IsValidDD = False
                Else
                    If OperationType = RemitTransOperationType.IssueDupDD Then
                        DDNo = NewDraftCode
                    Else
                        DDNo = DraftCode
                    End If

                    If mRemitPara.GetRecord(BranchCode, RemittanceParam.RemitDDPara, DDNo) Then
                        ' This is the same 2-character search as the credit scheme, over
                        ' DebitSchNo. A list shorter than two characters replaces DrSchNo.
                        For Cnt = 1 To Len(mRemitPara.DebitSchNo) Step 2
                            If Len(mRemitPara.DebitSchNo) < 2 Then
                                DrSchNo = mRemitPara.DebitSchNo
                                DrSchFnd = True
                            ElseIf DrSchNo = Mid(mRemitPara.DebitSchNo, Cnt, 2) Then
                                DrSchFnd = True
                                Cnt = Len(mRemitPara.DebitSchNo)
                            End If
                        Next
                        ' As with the credit scheme, bank nature 20 tolerates an unmatched debit
                        ' scheme.
                        If Not DrSchFnd AndAlso BankNature <> 20 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1310") & vbCrLf
                            IsValidDD = False
                        End If
                    Else
                        ' A missing record here adds its message with no line break and leaves the
                        ' result unchanged.
                        ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg1308")
                    End If
                End If
            End If
            ' Token validation applies only to BC or DD issues where ChargeDebitBy is 0, and only
            ' when the branch requires token input. The token must exist for the branch with
            ' Status 0.
            If (OperationType = RemitTransOperationType.IssueBC Or OperationType = RemitTransOperationType.IssueDD) AndAlso ChargeDebitBy = 0 Then
                mBranchRecord = New bBranchMaster
                If mBranchRecord.GetRecord(BranchCode) Then
                    If mBranchRecord.TokenInputReqd = BooleanDataNullEnum.Yes Then
                        If mTokenMas.GetRecord(BranchCode, TokenNo) Then
                            If mTokenMas.Status <> 0 Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1311") & vbCrLf
                                IsValidDD = False
                            End If
                        Else
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1311") & vbCrLf
                            IsValidDD = False
                        End If
                    End If
                End If
            End If
            'Check Duplicate Draft has not been issued
            If DDBCType = RemittanceParam.RemitDDPara Then
                ' If fIsDDCancalable returns False, the result becomes invalid and no message is
                ' added here. Otherwise an existing record for the same branch, number, date and
                ' alpha counts as a duplicate issue.
                If fIsDDCancalable(BranchCode, InstrumentAlpha, InstrumentNumber, InstrumentDate) Then
                    If GetRecord(BranchCode, InstrumentNumber, InstrumentDate, RemittanceParam.RemitDDPara, InstrumentAlpha, "") Then
                        IsValidDD = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0609") & vbCrLf
                    End If
                Else
                    IsValidDD = False
                End If
            End If
            If OperationType = RemitTransOperationType.IssueDD Then
                ' For IssueDD, the original entry's transaction nature must be compatible with
                ' ChargeDebitBy. This also fails when no original remit detail is found.
                If fChkTrsfCancelIsSame(BranchCode, InstrumentAlpha, InstrumentNumber, InstrumentDate, ChargeDebitBy, DDBCType) = True Then
                Else
                    IsValidDD = False
                End If
            End If

            ' The charge type is 34, with the draft code as the account. The ByRef outputs return
            ' the service-tax amount and its two info strings, and they are copied into the
            ' calculated-service-tax properties.
            SysCalculatedCharges = CalculateCommission_Exchange(mvarBranchCode, 34, mvarDraftCode, mvarSysPattern, mvarSysSubPattern, mvarAmount, mvarChargeAmount, PostDatedCommAmt, AcNature, Field)
            CalculatedServiceTaxComm = PostDatedCommAmt
            CalcServiceTaxCommInfo = AcNature
            CalcServiceTaxVchInfo = Field
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Thin wrapper over bChargeCalc that passes pAmt as both amount arguments and returns the
    ''' run-time charge for the pattern and sub-pattern. Service-tax results flow back through the
    ''' three ByRef parameters.
    ''' </summary>
    Private Function CalculateCommission_Exchange(ByVal pBranchId As Integer,
                                             ByVal pChargesType As Short,
                                             ByVal pAcNo As Double,
                                             ByVal pPatNo As String,
                                             ByVal pSubPatNo As String,
                                             ByVal pAmt As Decimal,
                                             Optional ByVal pDefChg_CommAmt As Decimal = 0,
                                             Optional ByRef pOutServiceTax As Decimal = 0,
                                             Optional ByRef pOutServiceTaxInfo As String = "",
                                             Optional ByRef pOutServiceTaxVouchInfo As String = "") As Decimal
        Dim mAcNo As Double
        Dim mChgCalc As bChargeCalc
        Try
            mChgCalc = New bChargeCalc
            'Pickup Charges For Bank Nature & not Based  on No. of Cheques
            CalculateCommission_Exchange = mChgCalc.GetRunTimeChgForPatternSubPattern(pAcNo, pChargesType, pPatNo, pSubPatNo, mAcNo, pAmt, pAmt, pBranchId, False, False, pDefChg_CommAmt, pOutServiceTax, pOutServiceTaxInfo, pOutServiceTaxVouchInfo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculateCommission_Exchange", gModuleName)
        Finally
            ' Runs on success and on failure alike, so the calculator reference is dropped either
            ' way.
            mChgCalc = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Finds the original DD/PO by number and date, reads its monthly transaction by AutoID, and
    ''' decides whether that entry's nature fits pCancelBy. No remit detail returns False with no
    ''' message; no monthly transaction returns True.
    ''' </summary>
    Public Function fChkTrsfCancelIsSame(ByVal pBrCode As Integer,
                                        ByVal pInstAlpha As String,
                                        ByVal pInstNum As String,
                                        ByVal pInstDt As Object,
                                        ByVal pCancelBy As Byte,
                                        ByVal pDDBCType As Enums.EnumClass.RemittanceParam) As Boolean
        Dim mDTrnREmit As bDailyTransactions
        Dim mTrnRemitDetails As bTrnRemitDetails
        Dim lOrgAutoID As Integer
        Try
            ' False is the default, which also covers the case where fGetRecordOnDDPONo finds
            ' nothing.
            fChkTrsfCancelIsSame = False
            mDTrnREmit = New bDailyTransactions
            mTrnRemitDetails = New bTrnRemitDetails
            ' The alpha prefix is trimmed before lookup, so stored alphas are matched without
            ' surrounding spaces.
            If mTrnRemitDetails.fGetRecordOnDDPONo(pBrCode, Trim(pInstAlpha), pInstNum, pInstDt, pDDBCType) Then
                lOrgAutoID = mTrnRemitDetails.AutoID
                If mDTrnREmit.GetRecordFromMonthly(pBrCode, pInstDt, lOrgAutoID) Then
                    ' And binds tighter than Or, so this is three pairs. A Debit original passes
                    ' whether pCancelBy is Yes or No, a Transfer original passes only with Yes,
                    ' and Credit never passes.
                    If mDTrnREmit.CrDr = TransactionNatureEnum.Debit And pCancelBy = EnumClass.YesNoEnum.Yes _
                    Or mDTrnREmit.CrDr = TransactionNatureEnum.Debit And pCancelBy = EnumClass.YesNoEnum.No _
                    Or mDTrnREmit.CrDr = TransactionNatureEnum.Transfer And pCancelBy = EnumClass.YesNoEnum.Yes Then
                        fChkTrsfCancelIsSame = True
                    Else
                        ' Uses "|" rather than a line break to join the generic message to the
                        ' text naming the original nature.
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1312") & "|"
                        If mDTrnREmit.CrDr = TransactionNatureEnum.Debit Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1313")
                        ElseIf mDTrnREmit.CrDr = TransactionNatureEnum.Credit Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1314")
                        ElseIf mDTrnREmit.CrDr = TransactionNatureEnum.Transfer Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1315")
                        End If
                        fChkTrsfCancelIsSame = False
                    End If
                Else
                    ' With no monthly transaction to compare against, the cancellation is allowed.
                    fChkTrsfCancelIsSame = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fChkTrsfCancelIsSame", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' BC/PO counterpart of IsValidDD. It checks amount, dates, the parameter record, the debit
    ''' account and duplicate issue, but makes no branch, scheme or token checks and calculates no
    ''' charges.
    ''' </summary>
    Private Function IsValidBCPO() As Boolean
        Dim mCustAcMas As bAccounts
        Dim mTokenMas As bTokenMaster
        Try
            ' Resetting ErrorStr here is what lets IsValidDupBCPO append after the call.
            ErrorStr = ""
            IsValidBCPO = True
            mTokenMas = New bTokenMaster
            mCustAcMas = New bAccounts
            If Amount = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0605") & vbCrLf '## Amount Less than Equal to 0
                IsValidBCPO = False
            End If
            If IsDateNull(TrnDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0421") & vbCrLf  '## Invalid Value date 
                IsValidBCPO = False
            End If
            If Not mRemitPara.GetRecord(BranchCode, RemittanceParam.RemitBCPOPara, DraftCode) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1316") & vbCrLf
                IsValidBCPO = False
            End If
            If IsDateNull(InstrumentDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0606") & vbCrLf '## Invalid Instrument Date 
                IsValidBCPO = False
            End If

            ' Any nonzero ChargeDebitBy converts to True and triggers the debit-account checks.
            If ChargeDebitBy Then
                If DebitAcno = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1306") & vbCrLf
                    IsValidBCPO = False
                ElseIf Not mCustAcMas.GetRecord(DebitAcno) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1307") & vbCrLf
                    IsValidBCPO = False
                End If
            End If

            'Check Duplicate BC/PO has not been issued

            If DDBCType = RemittanceParam.RemitBCPOPara Then
                ' The BC/PO duplicate lookup identifies the instrument by DraftCode and passes an
                ' empty alpha, the reverse of the DD lookup.
                If fIsBCPOCancalable(BranchCode, DraftCode, InstrumentNumber, InstrumentDate) Then
                    If GetRecord(BranchCode, InstrumentNumber, InstrumentDate, RemittanceParam.RemitBCPOPara, "", DraftCode) Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0609") & vbCrLf
                        IsValidBCPO = False
                    End If
                Else
                    IsValidBCPO = False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidBCPO", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Posts the cancellation. It updates the original remit detail, then writes up to two legs
    ''' through the shared mTrnDailyMtlyTrans object and posts any charge. Any failed insert makes
    ''' the result False, but the remaining legs are still attempted.
    ''' </summary>
    Private Function fPostAcEntriesForCancel() As Boolean
        Dim AcNo As Double
        Dim Amt As Decimal
        Dim PostSucc As Boolean
        Dim cnt As Short
        Dim mRemitMas As bRemitParameters
        Dim mTrnRemitDetails As bTrnRemitDetails
        Dim EntryVchNo As Integer
        Dim FollowRemitPostForReverse As Boolean
        Try
            fPostAcEntriesForCancel = True
            mRemitMas = New bRemitParameters
            mTrnRemitDetails = New bTrnRemitDetails
            'To Check if Reversal Entry is neded to be given in Case of Cancellation
            If mRemitMas.GetRecord(BranchCode, RemittanceParam.RemitDDPara, DraftCode) Then
                If IsDBNull(mRemitMas.GenerateCancelEntry) Or mRemitMas.GenerateCancelEntry = EnumClass.YesNoEnum.No Then
                    FollowRemitPostForReverse = False
                Else
                    FollowRemitPostForReverse = True
                End If
            Else
                FollowRemitPostForReverse = True
            End If
            ' The original remit detail is searched under the branch already on mTrnDailyMtlyTrans
            ' when that branch is nonzero and differs from BranchCode.
            If mTrnDailyMtlyTrans.BranchCode <> BranchCode AndAlso mTrnDailyMtlyTrans.BranchCode <> 0 Then
                EntryVchNo = mTrnDailyMtlyTrans.BranchCode
            Else
                EntryVchNo = BranchCode
            End If

            If mTrnRemitDetails.GetRecordByInstrNo_Alpha_Date(DraftCode, 1, InstrumentNumber, InstrumentAlpha, EntryVchNo, InstrumentDate, Nothing) Then
                If DDBC = "DD" Then
                    ' For a DD, the original remit detail gets the working date as its payment
                    ' date.
                    mTrnRemitDetails.PaymentDate = vWorkingDate & " "
                    mTrnRemitDetails.InsertUpdateRecord(DataUpdateEnum.Update)
                End If
                ' The payable reversal voucher is generated only when the original was not issued
                ' for a constituent bank.
                If mTrnRemitDetails.IsForConstituentBank = BooleanDataNullEnum.No Then
                    GenerateRemitPaybleReversVoucher(mTrnRemitDetails.Acno, 2, Amount, 0, mTrnRemitDetails.RemBranchCode, mTrnRemitDetails)
                End If
            End If
            ' Pass 1 always credits the draft account. Pass 2 debits DebitAcno only when
            ' ChargeDebitBy is Yes.
            For cnt = 1 To 2
                PostSucc = False
                With mTrnDailyMtlyTrans
                    ' The same object carries both legs, so TrnAuto is cleared each pass. Fields
                    ' set only in pass 1, such as TokenID, carry over to pass 2.
                    .TrnAuto = 0
                    Select Case cnt
                        ' Example: a DD of 5000 with ChargeDebitBy Yes credits DraftCode 5000 with
                        ' CrDr 6, TrnType 3 and source 1010. With No, only this leg posts, with
                        ' CrDr 4 and TrnType 1.
                        Case 1 'Suspence/Revenue --  Credit
                            PostSucc = True
                            AcNo = DraftCode
                            Amt = Amount
                            If ChargeDebitBy <> EnumClass.YesNoEnum.Yes Then
                                Amt = Amount
                            End If
                            .TokenID = TokenNo
                            .CrDr = IIf(ChargeDebitBy = EnumClass.YesNoEnum.No, 4, 6)
                            If DDBCType = RemittanceParam.RemitBCPOPara Then
                                If ChargeDebitBy = EnumClass.YesNoEnum.Yes Then
                                    .Particulars = DebitAcno & " : " & InstrumentAlpha & InstrumentNumber & " : BC Cancel - BC Amt Cr : Transfer"
                                Else
                                    .Particulars = InstrumentAlpha & InstrumentNumber & " : BC Cancel - BC Amt Cr : Cash"
                                End If
                            Else
                                If ChargeDebitBy = EnumClass.YesNoEnum.Yes Then
                                    .Particulars = DebitAcno & " : " & InstrumentAlpha & InstrumentNumber & " : DD Cancel - DD Amt Cr : Transfer"
                                Else
                                    .Particulars = InstrumentAlpha & InstrumentNumber & " : DD Cancel - DD Amt Cr : Cash"
                                End If
                            End If
                            ' The voucher source is 1010 for DD and 1014 for BC. Any other DDBC
                            ' value leaves the previous source on the object.
                            If DDBC = "DD" Then
                                .VoucherTakenFrom = 1010
                                .VoucherType = VoucherTypesEnum.TransferVoucher
                            ElseIf DDBC = "BC" Then
                                .VoucherTakenFrom = 1014
                                .VoucherType = VoucherTypesEnum.TransferVoucher
                            End If
                        Case 2 'Charge Account -- Debit
                            PostSucc = True
                            ' With ChargeDebitBy Yes here, the IIf below always gives CrDr 3.
                            If ChargeDebitBy = EnumClass.YesNoEnum.Yes Then
                                AcNo = DebitAcno
                                Amt = Amount
                                If DDBCType = RemittanceParam.RemitBCPOPara Then
                                    .Particulars = DraftCode & " : " & InstrumentAlpha & InstrumentNumber & " : BC Cancel - BC Charges Dr"
                                Else
                                    .Particulars = DraftCode & " : " & InstrumentAlpha & InstrumentNumber & " : DD Cancel - DD Charges Dr"
                                End If
                                .CrDr = IIf(ChargeDebitBy = EnumClass.YesNoEnum.No, 1, 3)
                                .VoucherType = VoucherTypesEnum.TransferVoucher
                                If DDBC = "DD" Then
                                    .VoucherTakenFrom = 1010
                                ElseIf DDBC = "BC" Then
                                    .VoucherTakenFrom = 1014
                                End If
                            Else
                                PostSucc = False
                            End If
                    End Select
                    If PostSucc Then
                        ' TrnType is 1 for No and 3 otherwise, and it drives the denomination and
                        ' cashier handling below.
                        .TrnType = IIf(ChargeDebitBy = EnumClass.YesNoEnum.No, 1, 3)
                        .AcNo = AcNo
                        .TrnDate = vWorkingDate & " "
                        .Amount = Amt
                        .OperatorID = OperatorID
                        .Supervisor = Supervisor
                        .EntryTime = TimeOfDay
                        With mTrnDailyMtlyTrans.RemitDetails
                            .InstrumentAlpha = InstrumentAlpha
                            .InstrumentNumber = InstrumentNumber
                            .SUBTRCODE = DDBC
                            .Favouring = Favouring
                        End With
                        .Authorised = BooleanDataNullEnum.Yes
                        .BranchCode = BranchCode
                        .SystemGenerated = BooleanDataNullEnum.No
                        .DenominationFlag = BooleanDataNullEnum.No
                        ' Both flags are set to No for TrnType 1 or when the class CashierAuto is
                        ' positive. In any other case, CashierAuto keeps whatever value the shared
                        ' object already held.
                        If .TrnType = 1 Then
                            .DenominationFlag = BooleanDataNullEnum.No
                            .CashierAuto = BooleanDataNullEnum.No
                        ElseIf CashierAuto > 0 Then
                            .DenominationFlag = BooleanDataNullEnum.No
                            .CashierAuto = BooleanDataNullEnum.No
                        End If
                        .TrnProcessType = 5
                        .ValueDate = .TrnDate

                        ' A failed insert marks the whole posting as failed but does not stop the
                        ' next leg.
                        If Not .InsertUpdateRecord(DataUpdateEnum.ModeNormal) Then
                            fPostAcEntriesForCancel = False
                        End If
                    End If
                End With
            Next
            ' Charges post only after the legs have succeeded, with charge type 38 for BC/PO and
            ' 34 for DD. The charge result then becomes the method's result.
            If ChargeAmount <> 0 Then
                If fPostAcEntriesForCancel Then
                    If DDBCType = RemittanceParam.RemitBCPOPara Then
                        fPostAcEntriesForCancel = PostAcEntryForChg(38)
                    Else
                        fPostAcEntriesForCancel = PostAcEntryForChg(34)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fPostAcEntriesForCancel", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Sets Status 1 on the original daily entry, found through its remit detail AutoID. If either
    ''' lookup finds nothing, it returns True without changing anything.
    ''' </summary>
    Private Function fDiscardOrgEntry() As Boolean
        Dim mDTrnREmit As bDailyTransactions
        Dim mTrnRemitDetails As bTrnRemitDetails
        Dim lOrgAutoID As Integer
        Try
            mDTrnREmit = New bDailyTransactions
            mTrnRemitDetails = New bTrnRemitDetails
            fDiscardOrgEntry = True
            ' The lookup uses the same trimmed-alpha search as fChkTrsfCancelIsSame, but with the
            ' instance properties.
            If mTrnRemitDetails.fGetRecordOnDDPONo(BranchCode, Trim(InstrumentAlpha), InstrumentNumber, InstrumentDate, DDBCType) Then
                lOrgAutoID = mTrnRemitDetails.AutoID
                ' Unlike fChkTrsfCancelIsSame, this reads the daily record through GetRecord, not
                ' GetRecordFromMonthly.
                If mDTrnREmit.GetRecord(BranchCode, InstrumentDate, lOrgAutoID) Then
                    mDTrnREmit.Status = 1
                    If mDTrnREmit.InsertUpdateRecord(DataUpdateEnum.Update) Then
                        fDiscardOrgEntry = True
                    Else
                        ' The daily object's own error text is appended with a marker, so the
                        ' caller can see which step failed.
                        ErrorStr = ErrorStr & mDTrnREmit.ErrorStr & " - fDisacordOrgEntry "
                        fDiscardOrgEntry = False
                    End If
                End If
            End If
            mDTrnREmit = Nothing
            mTrnRemitDetails = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fDiscardOrgEntry", gModuleName)
        End Try
    End Function
End Class
