' Marks each item of an OCC/OBC receive batch as received, un-received, realised or
' receive-authorised, depending on the flags passed in. Each item in vColRecBatch is routed by its
' BaseType to a late-bound bocc or bobc object. That object is loaded with GetRecord, has its
' receive, realise or return fields filled from the class's shared properties (operator,
' supervisor, node, clearing bank, cheque data, amounts), and is saved with InsertUpdateRecord.
' Failures are collected into ErrorStr and turn the Boolean result False without stopping the
' remaining items. Option Strict Off is what lets one Object variable call the differently named
' members of both types.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bOCCOBCReceive
    Inherits BusinessCommon

#Region "Helper Functions"
    ''' <summary>
    ''' Returns True only if both numbers are positive, the batch is non-empty and every item loads,
    ''' passes the receipt check and saves. The flags are tested in a fixed order: pMarkRecOnly or
    ''' pRevertRecMark first, then pIsRealizeEntry, then plain authorisation. Because pMarkRecOnly
    ''' defaults to True, a caller wanting revert, realisation or authorisation must pass it False,
    ''' or the receive-only branches win. pWorkingDate is written as the receive, realise or return
    ''' date.
    ''' </summary>
    Private Function fMarkOCCOBCRecAuthorised(ByVal pBranchCode As Int32, ByVal pBatchNo As Int32, ByVal pWorkingDate As Object, Optional ByVal pIsRealizeEntry As Boolean = False, Optional ByVal pMarkRecOnly As Boolean = True, Optional ByVal pRevertRecMark As Boolean = False) As Boolean
        ' lCol is Object so the same statements can drive either a bocc or a bobc through late
        ' binding.
        Dim i As Int32, lCol As Object
        Dim lobc As bobc, locc As bocc
        ' 1 selects the OCC object and 2 the OBC object. The later If blocks branch on this flag
        ' because the two types name their received, realised and returned fields differently, for
        ' example Received versus isreceived.
        Dim iOCCOBC As Byte
        Try
            locc = New bocc
            lobc = New bobc
            ' Starts True and is only ever lowered, so one failing check or item is enough to
            ' report failure while the rest of the batch is still processed.
            fMarkOCCOBCRecAuthorised = True

            ' An invalid branch or batch number records a message but does not exit, so the loop
            ' below still runs with the given values.
            If pBranchCode <= 0 Then
                fMarkOCCOBCRecAuthorised = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0913") & vbCrLf
            End If

            If pBatchNo <= 0 Then
                fMarkOCCOBCRecAuthorised = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0913") & vbCrLf
            End If

            ''Avoid empty rec batches
            If Not OperationType = EnumClass.OCCOBCReceiveOperations.EN_BATCH_VIEW Then
                ' An empty batch is reported here, and the For loop then runs zero times.
                If Not vColRecBatch.Count > 0 Then
                    fMarkOCCOBCRecAuthorised = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0918") & vbCrLf
                End If
                For i = 1 To vColRecBatch.Count
                    ' Base types 1 to 3 are OCC items and 4 to 6 are OBC items. For example,
                    ' BaseType 5 uses lobc with iOCCOBC = 2.
                    Select Case vColRecBatch.Item(i).BaseType
                        Case 1, 2, 3
                            lCol = locc
                            iOCCOBC = 1
                        Case 4, 5, 6
                            lCol = lobc
                            iOCCOBC = 2
                    End Select

                    'Purpose: Revert back OCC / OBC batch receive
                    If pMarkRecOnly OrElse pRevertRecMark Then
                        ' This operation type is the one in force while GetRecord and AllowReceipt
                        ' run. It is replaced further down before the save.
                        If iOCCOBC = 1 Then
                            locc.OperationType = EnOCCOperationType.EnRecOcc
                        Else
                            lobc.OperationType = EnOBCOperationType.EnRecOBC
                        End If
                        'Purpose:In this case we are reverting back the Receive Authorisation 
                        If pRevertRecMark Then
                            If iOCCOBC = 1 Then
                                locc.OperationType = EnOCCOperationType.EN_UN_RECEIVE
                            Else
                                lobc.OperationType = EnOBCOperationType.EN_UN_RECEIVE
                            End If
                        End If

                    ElseIf pIsRealizeEntry Then
                        ' Realisation runs only when neither receive flag is set, because
                        ' pMarkRecOnly and pRevertRecMark are tested first.
                        If iOCCOBC = 1 Then
                            locc.OperationType = EnOCCOperationType.EN_RE_AUTHORISE
                        Else
                            lobc.OperationType = EnOBCOperationType.EN_RE_AUTHORISE
                        End If
                    Else
                        If iOCCOBC = 1 Then
                            locc.OperationType = EnOCCOperationType.EnAuthOcc
                        Else
                            lobc.OperationType = EnOBCOperationType.EnAuthOBC
                        End If
                    End If

                    ' Reassigns lCol from iOCCOBC so the object used below always matches the flag
                    ' set in the Select.
                    If iOCCOBC = 1 Then
                        lCol = locc
                    Else
                        lCol = lobc
                    End If

                    ' Loads the item by branch, bill type, number and receive year. The same bocc
                    ' or bobc instance is reused for every item of its kind, so each load replaces
                    ' the previous item's values.
                    If lCol.GetRecord(pBranchCode, vColRecBatch.Item(i).billtype, vColRecBatch.Item(i).number, _
                                vColRecBatch.Item(i).receiveyear) = True Then

                        'Purpose: If exception raised from receive authorize check than back of the error string into global error string
                        If pMarkRecOnly Then
                            ' When only receiving, a record that refuses receipt passes its own
                            ' error text up and is skipped.
                            If lCol.AllowReceipt = False Then
                                fMarkOCCOBCRecAuthorised = False
                                ErrorStr = ErrorStr & lCol.ErrorStr
                                Continue For
                            End If
                        ElseIf pRevertRecMark Then
                        End If

                    Else
                        ' A record that cannot be loaded adds its error and is skipped.
                        ErrorStr = ErrorStr & lCol.ErrorStr
                        fMarkOCCOBCRecAuthorised = False
                        Continue For
                    End If

                    ' Receive-only and revert only set the received flag to 1 or 0. No amounts,
                    ' parties or dates change in these modes.
                    If pMarkRecOnly Then
                        If iOCCOBC = 1 Then
                            lCol.Received = CByte(1)
                        Else
                            lCol.isreceived = CByte(1)
                        End If

                        'Purpose: Redo OCC/ OBC Batch Receive 
                    ElseIf pRevertRecMark Then
                        If iOCCOBC = 1 Then
                            lCol.Received = 0
                        Else
                            lCol.isreceived = 0
                        End If

                    ElseIf pIsRealizeEntry Then
                        ' Realisation copies the class's ReceiveAmount, the working date and the
                        ' operator, supervisor and node into the realise fields. The same amount
                        ' is used for every item in the batch.
                        With lCol
                            If iOCCOBC = 1 Then
                                .realiseauthorise = CByte(1) '1 realized, 2 cancelled leave 0 empty
                                .realised = CByte(1)
                            Else
                                .realiseauthorised = CByte(1) '1 realized, 2 cancelled leave 0 empty
                                .Isrealised = CByte(1)
                            End If
                            .realiseamount = ReceiveAmount
                            .realisedate = pWorkingDate
                            .RealiseOperator = Operator_Renamed
                            .realisesupervisor = Supervisor
                            .RealiseNode = EntryNode
                            ' Status 7 is written only in this realisation branch.
                            .Status = 7
                        End With
                    Else
                        ' Plain authorisation makes every item receive-authorised. It then fills
                        ' in either receipt or return data, depending on the item's own Returned
                        ' value.
                        lCol.receiveauthorised = CByte(1) ''make it authorised
                        If vColRecBatch.Item(i).Returned <> 1 Then ''Not a returned batch create accounting entry
                            If iOCCOBC = 1 Then
                                lCol.Received = CByte(1)
                                lCol.receiveauthorised = CByte(1) ''New col.Item(i) receiveauthorised
                                ' ReceiveBy = 1 records receipt from the clearing bank and
                                ' clearing branch with indicator 2, plus the cheque number and
                                ' date. Otherwise it uses the clearing bank with this branch and
                                ' indicator 1, and also marks the OCC realised at ReceiveAmount in
                                ' the same step.
                                If ReceiveBy = 1 Then
                                    lCol.recfrombank = ClgBankCode
                                    lCol.recfrombranch = ClgBranchCode
                                    lCol.recchqddind = 2
                                    lCol.recchqddno = ChequeNumber
                                    ' A null ChequeDate explicitly clears the stored date rather
                                    ' than keeping the loaded value.
                                    If Not IsDateNull(ChequeDate) Then lCol.recchqdddate = ChequeDate Else lCol.recchqdddate = Nothing
                                Else
                                    lCol.recfrombank = ClgBankCode
                                    lCol.recfrombranch = BranchCode
                                    lCol.recchqddind = 1
                                    lCol.recsupervisor = Supervisor
                                    lCol.recoperator = Operator_Renamed

                                    lCol.recnode = EntryNode
                                    With lCol
                                        '' Begin Entry changes to achieve an M A JOIN OCC where the OCC amount is the total of the Batch, and is split into diff principals amts
                                        If iOCCOBC = 1 Then
                                            .realiseauthorise = CByte(1) '1 realized, 2 cancelled leave 0 empty
                                            .realised = CByte(1)
                                        Else
                                            .realiseauthorised = CByte(1) '1 realized, 2 cancelled leave 0 empty
                                            .Isrealised = CByte(1)
                                        End If
                                        '' End Entry changes to achieve an M A JOIN OCC where the OCC amount is the total of the Batch, and is split into diff principals amts
                                        .realiseamount = ReceiveAmount
                                        .realisedate = pWorkingDate
                                        .RealiseOperator = Operator_Renamed
                                        .realisesupervisor = Supervisor
                                        .RealiseNode = EntryNode
                                    End With

                                End If
                                ' The batch item's commission, postage, exchange and credit amount
                                ' go into the OCC's send fields. The OBC branch below stores the
                                ' same values in its rec fields instead.
                                lCol.sendcommission = vColRecBatch.Item(i).Commission
                                lCol.sendpostage = vColRecBatch.Item(i).Postage
                                lCol.sendadjustment = vColRecBatch.Item(i).Exchange
                                lCol.sendamount = vColRecBatch.Item(i).CreditAmount
                                lCol.RecDate = pWorkingDate
                                lCol.recsupervisor = Supervisor
                                lCol.recoperator = Operator_Renamed
                                lCol.recnode = EntryNode
                            Else
                                lCol.receiveauthorised = CByte(1) ''New col.Item(i) receiveauthorised
                                ' For OBC items, ReceiveBy = 1 copies the clearing branch and the
                                ' cheque number. A null ChequeDate leaves the loaded date
                                ' unchanged.
                                If ReceiveBy = 1 Then
                                    lCol.recbank = ClgBankCode
                                    lCol.recbranch = ClgBranchCode
                                    If iOCCOBC = 1 Then
                                        lCol.chqddind = 2
                                        If Not IsDateNull(ChequeDate) Then lCol.recchqdddate = ChequeDate
                                    Else
                                        lCol.chqddindicator = 2
                                        If Not IsDateNull(ChequeDate) Then lCol.chqdddate = ChequeDate
                                    End If
                                    lCol.chqddno = ChequeNumber
                                Else
                                    lCol.recbank = ClgBankCode
                                    lCol.recbranch = BranchCode
                                End If

                                lCol.reccommission = vColRecBatch.Item(i).Commission
                                lCol.recpostage = vColRecBatch.Item(i).Postage
                                lCol.recadjustment = vColRecBatch.Item(i).Exchange
                                lCol.recamount = vColRecBatch.Item(i).CreditAmount
                                lCol.RecDate = pWorkingDate
                                lCol.recsupervisor = Supervisor
                                lCol.recoperator = Operator_Renamed
                                lCol.recnode = EntryNode
                            End If
                        Else    ''is a mark returned so update return information
                            ' A returned item stores the return reason and the cancel operator,
                            ' supervisor and node, with the working date as its receive date. Only
                            ' the OCC side also sets returndate.
                            If iOCCOBC = 1 Then
                                lCol.RecDate = pWorkingDate
                                lCol.returned = CByte(1)  'maintained as 1 Returned
                                lCol.ReturnReason = vColRecBatch.Item(i).ReturnCode
                                lCol.CancelOperator = Operator_Renamed
                                lCol.CancelSupervisor = Supervisor
                                lCol.cancelnode = EntryNode
                                lCol.returndate = pWorkingDate
                            Else
                                lCol.RecDate = pWorkingDate
                                lCol.isreturned = CByte(1)  'maintained as 1 Returned
                                lCol.ReturnReason = vColRecBatch.Item(i).ReturnCode
                                lCol.CancelOperator = Operator_Renamed
                                lCol.CancelSupervisor = Supervisor
                                lCol.cancelnode = EntryNode
                            End If
                        End If
                    End If
                    ' This choice uses the class-level returned flag, not the item's Returned. For
                    ' receive-only and plain authorisation, it is the operation type in force when
                    ' the record is saved.
                    If returned = 1 Then ''if returned batch
                        If iOCCOBC = 1 Then
                            lCol.OperationType = EnOCCOperationType.EnReturnOcc
                        Else
                            lCol.OperationType = EnOBCOperationType.EnReturnOBC
                        End If
                    Else
                        If iOCCOBC = 1 Then
                            lCol.OperationType = EnOCCOperationType.EnAuthOcc
                        Else
                            lCol.OperationType = EnOBCOperationType.EnAuthOBC
                        End If
                    End If


                    'Purpose: Redo/ Revert Ocu Batch Receive 
                    If pIsRealizeEntry Then
                        ' Realisation and revert override the type again, so those modes save
                        ' under re-authorise, un-receive or revert-receive.
                        If iOCCOBC = 1 Then
                            lCol.OperationType = EnOCCOperationType.EN_RE_AUTHORISE
                        Else
                            lCol.OperationType = EnOBCOperationType.EN_RE_AUTHORISE
                        End If

                    ElseIf pRevertRecMark Then
                        If iOCCOBC = 1 Then
                            lCol.OperationType = EnOCCOperationType.EN_UN_RECEIVE
                            ' Reverting an OCC in a returned batch re-applies the return fields
                            ' and saves under the return operation type instead of un-receive.
                            If returned = 1 Then ''if returned batch
                                lCol.RecDate = pWorkingDate
                                lCol.returned = CByte(1)  'maintained as 1 Returned
                                lCol.ReturnReason = vColRecBatch.Item(i).ReturnCode
                                lCol.CancelOperator = Operator_Renamed
                                lCol.CancelSupervisor = Supervisor
                                lCol.cancelnode = EntryNode
                                lCol.returndate = pWorkingDate
                                lCol.OperationType = EnOCCOperationType.EnReturnOcc
                            End If
                        Else
                            lCol.OperationType = EnOBCOperationType.EN_REVERT_RECEIVE
                        End If
                    End If
                    ' A failed save lowers the result, but the loop continues with the next item.
                    If lCol.InsertUpdateRecord(DataUpdateEnum.Update) = False Then fMarkOCCOBCRecAuthorised = False ''this is performed in the DataAccess layer

                Next i
            End If
        Catch ex As Exception
            ' Any exception is wrapped with the function name and g_modName and rethrown, so the
            ' caller receives the error instead of a False result.
            Throw LANVOVEXError(ex, "fMarkOCCOBCRecAuthorised", g_modName)
        Finally
            ' Releases the object references whether the loop finished or threw.
            locc = Nothing
            lobc = Nothing
            lCol = Nothing
        End Try
    End Function
#End Region
End Class
