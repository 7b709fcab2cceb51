' Validates a batch of bill receipts and posts their accounting entries. IsValid checks the header
' fields against the branch working date and the receive mode (collection or clearing). It then
' walks the batch detail collection, checks each bill through fIsBillValidForReciept and
' fIsSchInCtrl, and sums net bill amounts that must equal ReceiveAmount. Errors accumulate in
' ErrorStr instead of stopping at the first failure. fExecAdvClr and fExecCHQClr reload the batch
' by BranchCode and BatchNo, post one credit for ReceiveAmount, then check head-office account
' settings and post each bill's entries through fPostAcEntries.
Imports Solroza.Banking.CBS.Enums

Partial Public Class bOCCOBCReceive
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns True only if every check passes. Each failing check sets lValid to False and appends
    ''' a resource message to ErrorStr, so the caller gets all problems at once. ErrorStr is reset
    ''' first, so messages from an earlier call do not carry over.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim lValid As Boolean, lRetVal As Boolean
        Dim vTotRec As Short, lCnt As Short, lAmount As Decimal
        ' Holds the branch working date as an Object. It is filled only when the branch lookup
        ' succeeds, which is why the later date comparisons are guarded by lRetVal.
        Dim lWorkingDate As Object = ""

        Try
            ErrorStr = ""
            lValid = True

            'Batch Bills
            If OperationType = EnumClass.OCCOBCReceiveOperations.DeleteAllBill Or _
                OperationType = EnumClass.OCCOBCReceiveOperations.DeleteOneBill Then
                ' For deleting one bill or all bills, the batch bill numbers are checked first;
                ' only lValid is cleared here, and no message is appended at this point.
                If Not fValidateBatchBillNos() Then lValid = False
            End If

            'Branch
            With mBranchMaster
                ' The branch record supplies the working date for the advice-date and cheque-date
                ' checks below. lRetVal also gates those comparisons, so a missing branch never
                ' leads to comparing against the empty initial value.
                lRetVal = .GetRecord(BranchCode)
                If Not lRetVal Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0274")
                    lValid = False
                Else
                    lWorkingDate = .WorkingDate
                End If
            End With
            'Validate Advice Date only in the case of Collection
            If ReceiveBy = EnumClass.OCCOBCReceiveBy.Collection Then
                If IsDateNull(AdviceDate) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1205") & vbCrLf
                    lValid = False
                ElseIf lRetVal AndAlso CDate(AdviceDate) > CDate(lWorkingDate) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1206") & vbCrLf
                    lValid = False
                End If
            End If
            'Receive By
            If ReceiveBy < EnumClass.OCCOBCReceiveBy.Collection Then
                ' Any ReceiveBy value below the Collection member of the enum is rejected as an
                ' invalid receive mode.
                lValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1207") & vbCrLf
            End If
            'Entry Node
            If EntryNode <= 0 Then
                lValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1208") & vbCrLf
            End If
            'Receive Branch Code Invalid Condition
            If BranchCode <= 0 Then
                lValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0602") & vbCrLf
            End If
            'Clearing Code
            If ReceiveBy = EnumClass.OCCOBCReceiveBy.Clearing Then
                'Clearing Bank
                If Not fIsValidClearingBank(ClgBankCode) Then
                    ' Clearing receipts need a clearing bank, a valid bank and branch pair, a
                    ' clearing type, a cheque number and a cheque date. Both lookups resolve
                    ' against the city of the branch in mvarBranchCode.
                    lValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1211") & vbCrLf
                End If
                'Clearing Bank and branch combo
                If Not fIsValidClearingBranch(ClgBranchCode) Then
                    lValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1212") & vbCrLf
                End If
                'Clearing Type
                If String.IsNullOrEmpty(ClearingType) OrElse ClearingType.Trim = "" Then
                    ' A clearing type made only of spaces counts as missing.
                    lValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1213") & vbCrLf
                End If
                'Cheque Number
                If ChequeNumber <= 0 Then
                    lValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1214") & vbCrLf
                End If
                'Cheque Date
                If IsDateNull(ChequeDate) Then
                    lValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1215") & vbCrLf
                ElseIf lRetVal AndAlso DateAdd(DateInterval.Day, 180, ChequeDate) < lWorkingDate Then
                    lValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1216") & vbCrLf
                End If
            ElseIf ReceiveBy = EnumClass.OCCOBCReceiveBy.Collection Then
                ' For collections, the sending branch must be present, non-zero, and found in the
                ' branch master.
                If String.IsNullOrEmpty(SendingBranchCode) OrElse SendingBranchCode = 0 Then
                    lValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1209") & vbCrLf
                ElseIf Not fIsValidBranch(SendingBranchCode) Then
                    lValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1210") & vbCrLf
                End If
            End If
            If IsDateNull(ReceiveDate) Then
                lValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1217") & vbCrLf
            End If

            'CHECK THAT ALL BILLS IN BATCH ARE FROM THE SAME SOBC (SAME SOBC AS THAT OF COLLECTION)
            vTotRec = vColRecBatch.Count
            ' The batch collection is 1-based, so lCnt runs from 1 to the count. With an empty
            ' batch the body never runs and lAmount stays 0.
            lCnt = 1
            Do While lCnt < vTotRec + 1
                With vColRecBatch.Item(lCnt)
                    ' When the whole batch is being deleted, the per-bill checks and the amount
                    ' sum are skipped. lAmount then stays 0, so ReceiveAmount must also be 0 for
                    ' the final total check to pass.
                    If OperationType <> EnumClass.OCCOBCReceiveOperations.DeleteBatch Then
                        ' Allow Receiving of Delete Flagged Bills(in delete all case)
                        If fIsBillValidForReciept(SendingBranchCode, BranchCode, .billtype, .number, .receiveyear) = False Then
                            ' Bill-level messages are formatted with the bill's position in the
                            ' batch (lCnt), not its bill number.
                            lValid = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1218"), CStr(lCnt)) & vbCrLf
                        End If

                        'CALCULATION OF BILL TOTAL AMOUNT FOR THE BATCH
                        If .Returned <> 1 Then
                            ' Returned bills add nothing to the total. For every other bill, the
                            ' net is the bill amount less commission, exchange and postage, with
                            ' database nulls counted as zero. For example, 1000 - 20 - 5 - 10 =
                            ' 965 is added to lAmount.
                            lAmount = lAmount + IIf(IsDBNull(.OCCAmount) = True, 0, .OCCAmount)
                            lAmount = lAmount - IIf(IsDBNull(.Commission) = True, 0, .Commission)
                            lAmount = lAmount - IIf(IsDBNull(.Exchange) = True, 0, .Exchange)
                            lAmount = lAmount - IIf(IsDBNull(.Postage) = True, 0, .Postage)
                        End If

                        ' BILL COMMISSION SHOULD NOT BE MORE THAN BILL AMOUNT
                        If .Commission > .OCCAmount Then
                            ' Commission and exchange are each compared with the bill amount on
                            ' their own, not as a sum. These checks also run for returned bills.
                            lValid = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1219"), CStr(lCnt)) & vbCrLf
                        End If

                        'CHARGES "COLLECTION CHARGE" &/OR "EXCHANGE CHARGE(Forex Bills)" SHOULD NOT BE MORE THAN THE BILL AMOUNT
                        If .Exchange > .OCCAmount Then
                            lValid = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1220"), CStr(lCnt)) & vbCrLf
                        End If
                        'RETURN CODE
                        If .Returned = 1 Then
                            ' A returned bill must carry a positive return code.
                            If .ReturnCode <= 0 Then
                                lValid = False
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1221"), CStr(lCnt)) & vbCrLf
                            End If
                        End If

                        'GET THE CONTROLLING BRANCH AND SCHEDULE NO FROM BILLS CONTROL BRANCH TABLE  
                        If GetBankNature() <> EnumClass.BankNatureEnum.Zonal AndAlso ReceiveBy <> EnumClass.OCCOBCReceiveBy.Clearing Then
                            ' The schedule check is skipped for zonal banks and for clearing
                            ' receipts. On a mismatch, fIsSchInCtrl appends its own message.
                            If Not fIsSchInCtrl(.branchcode, .billtype, .number) Then lValid = False
                        End If
                    End If
                End With
                lCnt = lCnt + 1
            Loop

            'Check that sum of amount debited and credited are equal
            If lAmount <> ReceiveAmount Then
                ' The net sum of all bills must match the received amount exactly; any difference
                ' rejects the batch with both a literal message and a resource message.
                lValid = False
                ErrorStr = ErrorStr & "Total Received Amount And Total Credited Amount is not same !!" & vbCrLf
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1222") & vbCrLf
            End If

        Catch ex As Exception
            ' Unexpected exceptions are wrapped with the method and module names and rethrown.
            ' IsValid therefore either returns a result or throws; it does not return False for an
            ' exception.
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try

        Return lValid
    End Function


    ''' <summary>
    ''' Looks up the clearing branch by the city of mvarBranchCode, the current ClgBankCode and the
    ''' given branch code. It depends on ClgBankCode being set before the call and returns the
    ''' lookup result directly.
    ''' </summary>
    Private Function fIsValidClearingBranch(ByVal pBranchCode As Integer) As Boolean
        Dim lretval As Boolean, vclr As bClearingBranches

        Try

            vclr = New bClearingBranches
            'Check if valid clearing branch
            lretval = vclr.GetRecord(getBranchCityId(mvarBranchCode), ClgBankCode, pBranchCode)
            Return lretval

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsValidClearingBranch ", g_modName)
        Finally
            vclr = Nothing
        End Try

    End Function

    ''' <summary>
    ''' True only when a clearing-bank record exists for the given bank code in the city of the
    ''' branch in mvarBranchCode.
    ''' </summary>
    Private Function fIsValidClearingBank(ByVal pBankCode As Integer) As Boolean
        Dim lretval As Boolean, obj As bClearingBanks

        Try

            obj = New bClearingBanks
            'Check if valid clearing bank
            lretval = obj.GetRecord(getBranchCityId(mvarBranchCode), pBankCode)
            Return lretval

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsValidClearingBank", g_modName)
        Finally
            obj = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Checks that the sending branch exists in the branch master. The lookup reads the
    ''' SendingBranchCode property, and the pBranchCode argument is not read.
    ''' </summary>
    Private Function fIsValidBranch(ByVal pBranchCode As Boolean) As Boolean
        Dim lretval As Boolean, obj As bBranchMaster

        Try

            obj = New bBranchMaster

            'CHECK WHETHER SENDING BRANCH IS VALID
            lretval = obj.GetRecord(SendingBranchCode)

            Return lretval

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsValidBranch ", g_modName)
        Finally
            obj = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Decides whether one bill may be received. The bill-control record for pBillCtrlCode picks
    ''' the bill object. Local, outstation and clearing base types load an OCC bill in receive mode,
    ''' and the foreign base types load an OBC bill in receipt mode. Because vBills is an Object,
    ''' GetRecord, AllowReceipt and the amount fields are resolved at run time on whichever object
    ''' was chosen. pBillAmount returns the bill amount when the bill is found and 0 when it is not.
    ''' </summary>
    Public Function fIsBillValidForReciept(ByVal pSendingBranchCode As Integer, _
                            ByVal pBranchCode As Integer, _
                            ByVal pBillCtrlCode As Short, _
                            ByVal pOCCNumber As Integer, _
                            ByVal pyear As Integer, _
                            Optional ByRef pBillAmount As Decimal = Nothing) As Boolean

        Dim mretval As Boolean, vBills As Object = ""
        Dim objBillsControl As bBillsControl
        Dim objOBCBill As bobc
        Dim objOccBill As bocc
        Dim fflag As Byte

        Try
            mretval = True
            objBillsControl = New bBillsControl

            With objBillsControl
                ' An unknown bill-control code exits at once and returns False without adding any
                ' message.
                If .GetRecord(pBillCtrlCode) Then
                    Select Case .BaseType
                        Case EnumClass.BaseBillType.LocalZonal, EnumClass.BaseBillType.Outstation, EnumClass.BaseBillType.Clearing
                            objOccBill = New bocc
                            vBills = objOccBill
                            vBills.OperationType = EnumClass.EnOCCOperationType.ReceiveOCC
                            fflag = 1 'Occ Bills
                        Case EnumClass.BaseBillType.FOutstation, EnumClass.BaseBillType.FLocal, EnumClass.BaseBillType.FClearing
                            objOBCBill = New bobc
                            vBills = objOBCBill
                            vBills.OperationType = EnumClass.EnOBCOperationType.Receipt
                            fflag = 2 'Obc bills
                        Case Else
                    End Select
                Else
                    mretval = False
                    Exit Function
                End If
            End With


            With vBills
                If .GetRecord(pBranchCode, pBillCtrlCode, pOCCNumber, pyear) = True Then
                    If fflag = 1 Then 'Occ Bills
                        ' OCC bills expose their amount as occamount and OBC bills as billamount.
                        ' The amount is set before the receipt check, so the caller receives it
                        ' even when receipt is refused.
                        pBillAmount = vBills.occamount
                    Else
                        pBillAmount = vBills.billamount
                    End If
                    ' The bill object's own AllowReceipt rule decides first. When it refuses, the
                    ' bill object's ErrorStr is copied into this one.
                    mretval = vBills.AllowReceipt
                    If vBills.AllowReceipt = False Then
                        ErrorStr = ErrorStr & vBills.ErrorStr
                        mretval = False
                    Else
                        If ReceiveBy = EnumClass.OCCOBCReceiveBy.Collection Then
                            'Check whether sending branch code is valid
                            'ONLY NEED TO CHECK THAT SENDING BRANCH CODE IS EQUAL TO THAT OF BILL'S SENDING BRANCH CODE.
                            If Not (vBills.sendbranchcode = pSendingBranchCode) Then
                                ' For collections, the bill must have been sent by the same branch
                                ' as the batch; the message names the bill number.
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1223"), pOCCNumber) & vbCrLf
                                mretval = False
                            End If
                        End If
                    End If
                Else
                    ' A bill that is not found returns False with amount 0 and the bill object's
                    ' error text.
                    pBillAmount = 0
                    mretval = False
                    ErrorStr = ErrorStr & vBills.ErrorStr
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsBillValidForReceipt", g_modName)
        Finally
            objBillsControl = Nothing
            vBills = Nothing
            objOccBill = Nothing
            objOBCBill = Nothing
        End Try

        Return mretval

    End Function

    ''' <summary>
    ''' Checks that a bill's schedule matches this receive's ScheduleType. The schedule number is
    ''' the Code of the bill-control record, and the control-branch record for that branch and
    ''' schedule supplies obcadvSchNo. The result is False only when both records are found and
    ''' obcadvSchNo differs; a missing control or branch record leaves it True.
    ''' </summary>
    Private Function fIsSchInCtrl(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Short, ByVal pOCCNumber As Integer) As Boolean

        Dim mretval As Boolean
        Dim objBillsControl As bBillsControl, vScheduleNo As Short
        Dim objBillsControlBranch As bBillsControlBranch

        Try
            objBillsControl = New bBillsControl
            objBillsControlBranch = New bBillsControlBranch
            mretval = True

            With objBillsControl
                If .GetRecord(pBillCtrlCode) Then
                    vScheduleNo = .Code
                    With objBillsControlBranch
                        If .GetRecord(pBranchCode, vScheduleNo) Then
                            ' Equal schedule numbers need no action; only a mismatch is reported.
                            If ScheduleType = .obcadvSchNo Then
                            Else
                                mretval = False
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1224"), pOCCNumber)
                            End If
                        End If
                    End With
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsSchInCtrl", g_modName)
        Finally
            objBillsControl = Nothing
            objBillsControlBranch = Nothing
        End Try

        Return mretval

    End Function

    ''' <summary>
    ''' Posts a received batch for advice and clearing receipts: first one credit for ReceiveAmount
    ''' to the chosen GL account, then per-bill entries. It returns False at once if the credit
    ''' posting or a head-office account check fails. A failed per-bill posting only marks the
    ''' result False, so the remaining bills are still posted.
    ''' </summary>
    Private Function fExecAdvClr(ByRef pWorkingDate As Object) As Boolean

        Dim vValid As Boolean, lRecCount As Integer, lCount As Integer
        Dim lGLAccount As Double
        Dim objBillsCommon As bBillsCommon, vTrnNo As Long
        ' This local collection hides the class's vColRecBatch. Posting therefore uses the batch
        ' freshly read by BranchCode and BatchNo, not the collection IsValid walked.
        Dim vColRecBatch As bOCCOBCRecDtlCol, objBankParameters As bBankParameters
        Dim ModuleType As EnumClass.ModuleTypesEnum
        Dim objBillsControl As bBillsControl        'Bills Control Object

        Try
            vColRecBatch = New bOCCOBCRecDtlCol
            objBillsCommon = New bBillsCommon
            objBankParameters = New bBankParameters
            objBillsControl = New bBillsControl
            lCount = 1

            vValid = True

            'GET THE DEPOSITORY ME FOR GL AC
            objBankParameters.GetRecord()
            ' The GL account comes from GLAccount when OCCGLAccount is set. Otherwise it is the
            ' bill-control record's obcadvglac for BillType, or 0 if that record is missing.
            If OCCGLAccount Then
                lGLAccount = GLAccount
            Else
                If objBillsControl.GetRecord(BillType) Then
                    lGLAccount = objBillsControl.obcadvglac
                Else
                    lGLAccount = 0
                End If
            End If


            'Get the record collection object
            With vColRecBatch
                .GetRecords(BranchCode, BatchNo)
                lRecCount = .Count
            End With

            'GET THE MODULE TYPE FROM THE RECEIVE BY VARIABLE
            If ReceiveAmount > 0 Then
                ' The batch credit is posted only for a positive ReceiveAmount; with zero or less,
                ' only the per-bill loop runs. Clearing receipts post under the OBC module type
                ' and every other mode under OCC.
                Select Case ReceiveBy
                    Case EnumClass.OCCOBCReceiveBy.Clearing
                        ModuleType = EnumClass.ModuleTypesEnum.OBC
                    Case Else
                        ModuleType = EnumClass.ModuleTypesEnum.OCC
                        ' For this bank nature with normal clearing, the GL account of the first
                        ' batch record (lCount is still 1) replaces the account chosen above, so
                        ' this path relies on the batch holding at least one record.
                        If GetBankNature() = EnumClass.BankNatureEnum.IndxDep And ReceiveBy = EnumClass.OCCOBCReceiveBy.ClearingNormal Then
                            'Post only GL of "Primary Sector" by Clearing ONLY when BNT is 10/Indag(So r.i. dag bank passes GL of only p.s. by clearing Normal)
                            'BUT for OSBC/SOBC no need to post any other sector's GL because all bills of all Fin.Sectors is to be POSTED "only by primary sector"
                            'i.e. to imped. dag bank
                            With vColRecBatch
                                lGLAccount = .Item(lCount).GLAccountNo
                            End With
                        End If
                End Select
                ' The three postings differ in narration and last argument. The first two use
                ' Particulars and the third a fixed text naming the batch, and only the first
                ' passes 0 instead of mOrgBranchCode. All three post on AdviceDate.
                If GetBankNature() = EnumClass.BankNatureEnum.IndxDep And ReceiveBy = EnumClass.OCCOBCReceiveBy.ClearingNormal Then
                    vValid = Me.fPostDailyTransaction(ReceiveAmount, EnumClass.passentrytype.CreditEntry, Particulars, lGLAccount, BatchNo, AdviceDate, EnumClass.VoucherSequence.First, ModuleType, True, False, "", vTrnNo, 0, 0)
                    If Not vValid Then
                        fExecAdvClr = False
                        Exit Function
                    End If
                ElseIf GetBankNature() = EnumClass.BankNatureEnum.FinIncusion And ReceiveBy = EnumClass.OCCOBCReceiveBy.ClearingNormal Then
                    vValid = Me.fPostDailyTransaction(ReceiveAmount, EnumClass.passentrytype.CreditEntry, Particulars, lGLAccount, BatchNo, AdviceDate, EnumClass.VoucherSequence.First, ModuleType, True, False, "", vTrnNo, 0, mOrgBranchCode)
                    If Not vValid Then
                        fExecAdvClr = False
                        Exit Function
                    End If
                Else
                    vValid = Me.fPostDailyTransaction(ReceiveAmount, EnumClass.passentrytype.CreditEntry, " HO GL AC Debit against all bills in batch # " & BatchNo, lGLAccount, BatchNo, AdviceDate, EnumClass.VoucherSequence.First, ModuleType, True, False, "", vTrnNo, 0, mOrgBranchCode)
                    If Not vValid Then
                        fExecAdvClr = False
                        Exit Function
                    End If
                End If
            End If

            ' Before a bill's entries are posted, head-office account values must exist for its
            ' base type and bill type. If they are missing, the loop stops and returns False with
            ' the common object's errors appended.
            Do While lCount < lRecCount + 1

                'Check if HO Ac values have been set
                With objBillsCommon
                    If Not .fChkHOAcValues(vColRecBatch.Item(lCount).BaseType, vColRecBatch.Item(lCount).billtype) Then
                        ErrorStr = ErrorStr & objBillsCommon.ErrorStr
                        fExecAdvClr = False
                        Exit Function
                    End If
                End With

                'POST THE RECORD
                If Not fPostAcEntries(pWorkingDate, vColRecBatch.Item(lCount)) Then
                    vValid = False
                End If
                lCount = lCount + 1

            Loop

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fPstAcEntries", g_modName)
        Finally
            vColRecBatch = Nothing
            objBillsCommon = Nothing
            objBillsControl = Nothing
            objBankParameters = Nothing
        End Try

        fExecAdvClr = vValid

    End Function

    ''' <summary>
    ''' Posts a received batch for cheque clearing. The GL account is the bill-control GlNo for
    ''' BillType, or 0 if not found. An empty batch returns True with nothing posted. Otherwise one
    ''' credit for ReceiveAmount is posted on pWorkingDate, followed by the per-bill entries under
    ''' the same stop-or-continue rules as fExecAdvClr.
    ''' </summary>
    Private Function fExecCHQClr(ByRef pWorkingDate As Object) As Boolean

        Dim vValid As Boolean
        Dim lGLAccount As Double
        Dim objBillsCommon As bBillsCommon, vTrnNo As Long
        Dim lRecCount As Integer, lCount As Integer
        Dim vColRecBatch As bOCCOBCRecDtlCol
        Dim VoucherType As EnumClass.VoucherTypesEnum
        Dim objBillsControl As bBillsControl

        Try
            vColRecBatch = New bOCCOBCRecDtlCol
            objBillsCommon = New bBillsCommon
            objBillsControl = New bBillsControl
            vValid = True


            If objBillsControl.GetRecord(BillType) Then
                lGLAccount = objBillsControl.GlNo
            End If

            lCount = 1

            'Get the record collection object
            With vColRecBatch
                .GetRecords(BranchCode, BatchNo)
                lRecCount = .Count
            End With

            If lRecCount <= 0 Then Return vValid

            ' Collections use the OBC credit voucher type and every other mode the OCC credit
            ' type. This call passes a voucher type where fExecAdvClr passes a module type, and it
            ' sets the two Boolean flags the other way round.
            If ReceiveAmount > 0 Then
                If ReceiveBy = EnumClass.OCCOBCReceiveBy.Collection Then
                    VoucherType = EnumClass.VoucherTypesEnum.OBCCredit
                Else
                    VoucherType = EnumClass.VoucherTypesEnum.OCCCredit
                End If
                vValid = Me.fPostDailyTransaction(ReceiveAmount, EnumClass.passentrytype.CreditEntry, " HO GL AC Debit against all bills in batch # " & BatchNo, lGLAccount, BatchNo, pWorkingDate, EnumClass.VoucherSequence.First, VoucherType, False, True, "", vTrnNo, 0, 0)
                If Not vValid Then
                    fExecCHQClr = False
                    Exit Function
                End If
            End If

            ' Bills are posted in batch order from position 1. A missing head-office setting stops
            ' the loop at that bill, and a failed posting only marks the result False.
            Do While lCount < lRecCount + 1

                'Check if HO Ac values have been set
                With objBillsCommon
                    If Not .fChkHOAcValues(vColRecBatch.Item(lCount).BaseType, vColRecBatch.Item(lCount).billtype) Then
                        ErrorStr = ErrorStr & objBillsCommon.ErrorStr
                        fExecCHQClr = False
                        Exit Function
                    End If
                End With

                'POST THE RECORD
                If Not fPostAcEntries(pWorkingDate, vColRecBatch.Item(lCount)) Then
                    vValid = False
                End If
                lCount = lCount + 1
            Loop

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fPstAcEntries", g_modName)
        Finally
            vColRecBatch = Nothing
            objBillsCommon = Nothing
        End Try

        fExecCHQClr = vValid
    End Function

End Class
