' Rejects or passes one cashier transaction, working on the cashier record this instance holds.
' Reject loads that record by cashier auto and runs the authorisation, dual-authorisation and
' passing-limit checks. It then resets any linked in-transit, pointer, loan, bid and
' currency-conversion records and reverses the daily transaction or transactions for the record's
' option. Only after all of that does it write Authorised 1 and Status 9. Pass loads the record by
' daily auto when needed, writes Authorised 1 and then passes the daily transaction. Both methods
' clear the shared flags blnPass and blnReject at entry, set one of them just before writing the
' record, and clear it again on failure.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bCashierTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Rejects one cashier transaction. It returns True when the reject completes or the record
    ''' already has Status 9, and False when a check or a required step fails, with the reason left
    ''' in ErrorStr. Any exception is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function Reject(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal lngDlyAuto As Integer, ByVal lngCashierAuto As Integer, ByVal iSpr As Integer, ByVal iAuthoNode As Short) As Boolean
        Dim dtTrnWithLevel As DataTable
        Dim CalledStatus As Boolean
        Dim UserCalled As Boolean
        Dim UserPostDailyCalled As Boolean
        Dim dtTrn As DataTable
        Dim strParticulars As String
        Dim vTokens As Object
        Dim lngAutoDly As Integer
        Dim lngAuto As Integer
        Dim lngScrollID As Integer
        Dim bTrn As bTrnSpl
        Dim dAcMas As dAccountMaster
        Dim dCashAc As dCashierAccounts
        Dim dCashTrnTransit As dTrnCashInTransit
        Dim dBankParameters As dBankParameters
        Dim dPassingLevel As dPassingLevel
        Dim dPointerTrn As dPointerTransactions
        Dim AcNature As Boolean
        ' Created up front so that option 14 can use it after the daily reversal; the Finally
        ' block releases it on every path.
        Dim bTrnCurConv As New bTrnCurrencyConversion
        Dim MobjTrn As uDailyTransactions
        Dim objPass As bPassingLevel
        Dim CrLimit As Decimal
        ' Cleared at entry so that flags left by an earlier call on this same instance cannot
        ' carry into this one.
        blnPass = False
        blnReject = False
        UserPostDailyCalled = False
        Try

            ' False is the default; only the success label or the already-rejected path turns it
            ' True.
            Reject = False

            Dim vTrnDateCash As Object
            Dim bLA As bLoanAdvRecovery
            Dim bLP As bLoanPrecloser
            Dim bLS As bLoanSubsidyTrn
            Dim bTCC As bTrnCurrencyConversion

            ' When no cashier record matches, every block below is skipped and the method
            ' returns False.
            If GetRecord(lngCashierAuto, vTrnDate, iBranchId) Then

                ' An authorised record is refused only for options 5 and 8. Records with other
                ' options and Authorised 1 go on to the checks below. The reason is appended to
                ' ErrorStr, not written over it.
                If Me.Authorised = 1 Then
                    If Me.OptionId = 5 Or Me.OptionId = 8 Then
                        ErrorStr &= "Transaction Already Authorised|"
                        GoTo RejectNoConfirm
                    End If
                End If

                ' This gate applies only to co-operative banks. It is keyed on the held record's
                ' TrnDate, BranchCode and Auto rather than on the method's parameters.
                If GetBankNature = EnumClass.BankNatureEnum.CoOperativeBank Then
                    If IsValidForRejection(Me.TrnDate, Me.BranchCode, Me.Auto) = False Then
                        Reject = False
                        GoTo RejectNoConfirm
                    End If
                End If


                dBankParameters = New dBankParameters

                ' When dual authorisation is on, the first returned row decides. With
                ' compareamount 25000 and ApprovedStatus 0, an amount of 50000 is blocked and
                ' 10000 goes through. This exit jumps to RejectOver, so the flags stay as cleared
                ' at entry.
                If dBankParameters.IsDualAuthoReq() = EnumClass.YesNoEnum.Yes Then

                    ''---------Checking the Transaction is Approved by first Supervisor---------
                    dPassingLevel = New dPassingLevel
                    dtTrnWithLevel = dPassingLevel.IsTrnApproved(DailyAuto, Me.BranchCode, Me.TrnDate, iSpr)
                    If dtTrnWithLevel.Rows.Count > 0 Then
                        If Me.Amount >= dtTrnWithLevel.Rows(0).Item("compareamount") AndAlso dtTrnWithLevel.Rows(0).Item("ApprovedStatus") = 0 Then
                            ErrorStr &= "Transaction Approved is pending ,Can not pass transactions|"
                            Reject = False
                            GoTo RejectOver
                        End If
                    End If
                ElseIf dBankParameters.IsDualAuthoReqForSuspCust = EnumClass.YesNoEnum.Yes Then
                    ' This suspicious-customer check runs only when general dual authorisation is
                    ' off, and only for co-operative banks.
                    If GetBankNature = EnumClass.BankNatureEnum.CoOperativeBank Then
                        Dim dSuspDetails As New dTrnSuspiciousDetails

                        Dim dtSuspDetails As DataTable = dSuspDetails.IsUnAuthoSuspiciousTrn(Me.TrnDate, Me.BranchCode, Me.DailyAuto)


                        If dtSuspDetails.Rows.Count > 0 Then
                            ' Appending "" turns a DBNull Authorised value into an empty string,
                            ' and Val of that is 0, so a null is treated as pending.
                            If Val(dtSuspDetails.Rows(0).Item("Authorised") & "") = 0 Then
                                ErrorStr &= "Suspicious Transaction Authorisation Pending. Cannot Reject transactions|"
                                Reject = False
                                GoTo RejectOver
                            End If
                        End If

                        dSuspDetails = Nothing
                    End If
                End If

                'Checking for Limit

                If OptionId = 1 OrElse OptionId = 2 OrElse OptionId = 5 OrElse OptionId = 8 OrElse OptionId = 18 OrElse OptionId = 19 OrElse OptionId = 14 OrElse OptionId = 15 Then

                    ' Passing-limit checks run only for a normal bank and only for the option ids
                    ' listed above.
                    If GetBankNature() = EnumClass.BankNatureEnum.eNormalBank Then
                        ' lngAutoDly and lngScrollID both start at 0, so the comparison below
                        ' relies on FetchLevels having set them.
                        FetchLevels(Me.CashierID, iSpr, lngAutoDly, lngScrollID)
                        If lngScrollID > lngAutoDly Then
                            Reject = False
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0159")
                            GoTo RejectNoConfirm
                        End If

                        Dim lngBranchGrade As Integer
                        ' The branch grade, scroll level and currency together pick the
                        ' passing-level row that objPass reads the limits from.
                        lngBranchGrade = New dBranchMaster().GetBranchGrade(mvarBranchCode)
                        objPass = New bPassingLevel
                        UserCalled = objPass.GetRecord(lngScrollID, lngBranchGrade, mvarCurrencyCode)
                        ' AcNature is worked out only for options 1, 2, 18 and 19 and stays False
                        ' for 5, 8, 14 and 15. Example: AcNo starting "0012" gives Val 12, so at
                        ' branch 12 it stays False and at branch 7 it becomes True. A prefix of
                        ' 9999 is left to isGLPLInterBranchAc.
                        If OptionId <> 14 AndAlso OptionId <> 15 AndAlso OptionId <> 5 AndAlso OptionId <> 8 Then
                            If Val(Microsoft.VisualBasic.Left(Me.AcNo, 4)) = 9999 Then
                                AcNature = isGLPLInterBranchAc(Me.BranchCode, Me.AcNo)
                            Else
                                If Val(Microsoft.VisualBasic.Left(Me.AcNo, 4)) <> Me.BranchCode Then
                                    AcNature = True
                                End If
                            End If
                        End If
                        ' Options 1, 5, 18 and 14 are checked against the debit limit, and 2, 8,
                        ' 19 and 15 against the credit limit. An amount equal to the limit passes:
                        ' with a limit of 100000, 100000 is allowed and 100001 fails.
                        If OptionId = 1 OrElse OptionId = 5 OrElse OptionId = 18 OrElse OptionId = 14 Then
                            CrLimit = objPass.Item(EnumClass.TransactionNatureEnum.Debit, AcNature)
                            If CrLimit < Me.Amount Then
                                Reject = False
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0160")
                                GoTo RejectNoConfirm
                            End If
                        End If
                        If OptionId = 2 OrElse OptionId = 8 OrElse OptionId = 19 OrElse OptionId = 15 Then
                            CrLimit = objPass.Item(EnumClass.TransactionNatureEnum.Credit, AcNature)
                            If CrLimit < Me.Amount Then
                                Reject = False
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0161")
                                GoTo RejectNoConfirm
                            End If
                        End If
                    End If
                End If


                ' The checks above run even for a record with Status 9, so a failing check still
                ' returns False. Once they pass, it returns True without repeating any reversal.
                If Me.Status = 9 Then
                    Reject = True
                    GoTo RejectAlreadyDone
                End If


                '--------------- Status Change in transit tables -----------

                If Me.MyDailyTrn.GetRecord(iBranchId, vTrnDate, Me.DailyAuto) Then
                    ' For these vouchers, Particulars holds "|"-separated fields. Token 1 is
                    ' passed through Val, and token 2 is passed as a date when IsDate accepts it,
                    ' otherwise as the raw text. Fewer than three tokens raises an exception,
                    ' which is rethrown through LANVOVEXError.
                    If (Me.MyDailyTrn.VoucherType = 1041 AndAlso Me.MyDailyTrn.CrDr = EnumClass.TransactionNatureEnum.Debit) OrElse _
                          Me.MyDailyTrn.VoucherType = 1042 Then

                        bTrn = New bTrnSpl
                        If bTrn.GetRecord(Me.MyDailyTrn.TrnAuto, Me.MyDailyTrn.TrnDate, Me.MyDailyTrn.BranchCode) Then
                            vTrnDateCash = bTrn.Particulars
                            vTokens = Split(vTrnDateCash, "|")
                            dCashTrnTransit = New dTrnCashInTransit
                            If Me.MyDailyTrn.VoucherType = 1041 Then
                                ' Voucher 1041 resets the transit entry on the Receive side and
                                ' 1042 on the Pay side, both with status 0.
                                dCashTrnTransit.MarkStatus(Val(vTokens(1)), Me.MyDailyTrn.BranchCode, IIf(IsDate(vTokens(2)), CDate(vTokens(2)), vTokens(2)), 0, EnumClass.ReceivePayInTransitEnum.Receive)
                            Else
                                dCashTrnTransit.MarkStatus(Val(vTokens(1)), Me.MyDailyTrn.BranchCode, IIf(IsDate(vTokens(2)), CDate(vTokens(2)), vTokens(2)), 0, EnumClass.ReceivePayInTransitEnum.Pay)
                            End If
                            dCashTrnTransit = Nothing
                        End If

                        bTrn = Nothing
                    End If

                    ' Same token layout as the in-transit case, but dPointerTrn.MarkStatus takes
                    ' the date before the branch code.
                    If (Me.MyDailyTrn.VoucherType = 1039 AndAlso Me.MyDailyTrn.CrDr = EnumClass.TransactionNatureEnum.Credit) OrElse _
                       Me.MyDailyTrn.VoucherType = 1040 Then

                        bTrn = New bTrnSpl
                        If bTrn.GetRecord(Me.MyDailyTrn.TrnAuto, Me.MyDailyTrn.TrnDate, Me.MyDailyTrn.BranchCode) Then
                            vTrnDateCash = bTrn.Particulars
                            vTokens = Split(vTrnDateCash, "|")

                            dPointerTrn = New dPointerTransactions
                            If Me.MyDailyTrn.VoucherType = 1039 Then
                                dPointerTrn.MarkStatus(Val(vTokens(1)), IIf(IsDate(vTokens(2)), CDate(vTokens(2)), vTokens(2)), Me.MyDailyTrn.BranchCode, 0, EnumClass.ReceivePayEnum.Receive)
                            Else
                                dPointerTrn.MarkStatus(Val(vTokens(1)), IIf(IsDate(vTokens(2)), CDate(vTokens(2)), vTokens(2)), Me.MyDailyTrn.BranchCode, 0, EnumClass.ReceivePayEnum.Pay)
                            End If
                            dPointerTrn = Nothing
                        End If
                        bTrn = Nothing
                    End If
                End If

                ' For options 20, 22 and 23, the loan record linked by cashier auto is marked
                ' Authorised 1 and Status 9 with this supervisor and node. Its AuthoriseDate is
                ' the transaction date, not the current date.
                If OptionId = 20 Then
                    bLA = New bLoanAdvRecovery
                    bLA.GetRecordByCashierAuto(mvarBranchCode, CDate(mvarTrnDate), mvarAuto)
                    bLA.Supervisor = iSpr
                    bLA.Authorised = 1
                    bLA.Status = 9
                    bLA.AuthoriseDate = CDate(TrnDate)
                    bLA.AuthorisedNode = iAuthoNode
                    bLA.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    bLA = Nothing
                End If

                If OptionId = 22 Then
                    bLP = New bLoanPrecloser
                    bLP.GetRecordByCashierAuto(mvarBranchCode, CDate(mvarTrnDate), mvarAuto)
                    bLP.Supervisor = iSpr
                    bLP.Authorised = 1
                    bLP.Status = 9
                    bLP.AuthoriseDate = CDate(TrnDate)
                    bLP.AuthorisedNode = iAuthoNode
                    bLP.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    bLP = Nothing
                End If


                If OptionId = 23 Then
                    bLS = New bLoanSubsidyTrn
                    bLS.GetRecordByCashierAuto(mvarBranchCode, CDate(mvarTrnDate), mvarAuto)
                    bLS.Supervisor = iSpr
                    bLS.Authorised = 1
                    bLS.Status = 9
                    bLS.AuthoriseDate = CDate(TrnDate)
                    bLS.AuthorisedNode = iAuthoNode
                    bLS.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    bLS = Nothing
                End If

                ' Options 18 and 19 clear IsReceive or IsPayment on the bid record found by this
                ' daily auto. CashierID and EntryNode are stamped there, not iSpr and iAuthoNode.
                If OptionId = 18 OrElse OptionId = 19 Then
                    MYTrnSelectedBidObj = New bTrnSelectedBid
                    If OptionId = 18 Then
                        If MYTrnSelectedBidObj.GetRecordByReceiveDailyAuto(DailyAuto, iBranchId, vTrnDate) = True Then
                            With MYTrnSelectedBidObj
                                .ReceiveSpr = CashierID
                                .AuthoReceiveNode = EntryNode
                                .AuthoReceiveDate = TrnDate
                                .IsReceive = 0
                                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                            End With
                        End If
                    End If

                    If OptionId = 19 Then
                        If MYTrnSelectedBidObj.GetRecordByPaymentDailyAuto(DailyAuto, iBranchId, vTrnDate) = True Then
                            With MYTrnSelectedBidObj
                                .PaymentSpr = CashierID
                                .AuthoPaymentNode = EntryNode
                                .AuthoPaymentDate = TrnDate
                                .IsPayment = 0
                                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                            End With
                        End If
                    End If
                End If


                Dim i As Integer
                PostDailyTrn = New bDailyTransactions

                ' The list is split on "|" into rows, and the first "^" field of each row is the
                ' daily auto to reject. For example "101^…|102^…" rejects 101 and then 102. The
                ' first failure stops the loop, so later rows are not attempted.
                If Me.OptionId = 9 Then  'Multiple Dep. taken from Cashier

                    dtTrn = PostDailyTrn.GetListForMultipleDepTakenFromCashier(iBranchId, vTrnDate, lngCashierAuto, EnumClass.TransactionAuthoriseEnum.NA)
                    PostDailyTrn = Nothing

                    strParticulars = GetStrings(dtTrn, "^", "|")
                    vTokens = Split(strParticulars, "|")


                    For i = 0 To UBound(vTokens)

                        ' Each row gets a fresh bDailyTransactions carrying this supervisor and
                        ' node.
                        PostDailyTrn = New bDailyTransactions

                        lngAuto = Split(vTokens(i), "^")(0)

                        With PostDailyTrn
                            .Supervisor = iSpr
                            .AuthorisationNode = iAuthoNode

                            CalledStatus = .RejectTrn(iBranchId, lngAuto, EnumClass.DeleteSourceEnum.DailyTrnReject, EnumClass.AuthoIDEnum._NA)
                            If CalledStatus = False Then
                                Reject = False
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0164")
                                GoTo RejectNoConfirm
                            End If

                        End With

                    Next i

                Else


                    With PostDailyTrn
                        .Supervisor = iSpr
                        .AuthorisationNode = iAuthoNode

                        ' These options reverse the single daily transaction given by lngDlyAuto.
                        ' SaveAll runs only after that, and after the auction reversal for option
                        ' 14.
                        If Me.OptionId = 1 Or Me.OptionId = 20 Or Me.OptionId = 21 Or Me.OptionId = 14 Or Me.OptionId = 22 Or Me.OptionId = 23 Then
                            CalledStatus = .RejectTrn(iBranchId, lngDlyAuto, EnumClass.DeleteSourceEnum.DailyTrnReject, EnumClass.AuthoIDEnum._NA)
                            If CalledStatus = False Then
                                Reject = False
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0164")
                                GoTo RejectNoConfirm
                            End If

                            If Me.OptionId = 14 Then
                                If bTrnCurConv.GetRecordByReceiptCashierAuto(Me.Auto, Me.TrnDate, Me.BranchCode) Then
                                    ' The auction settlement is reversed only when the conversion
                                    ' record linked to this cashier receipt carries a positive
                                    ' auctionauto.
                                    If bTrnCurConv.auctionauto > 0 Then
                                        bTrnCurConv.UpdateauctionSettlementforReject(bTrnCurConv.auctionauto, bTrnCurConv.Auctiondate, bTrnCurConv.AuctionNumber, bTrnCurConv.Amount, bTrnCurConv.SettleType)
                                    End If
                                End If
                            End If

                            .SaveAll()

                        ElseIf Me.OptionId = 2 Or Me.OptionId = 15 Then

                            ' Options 2 and 15 report Msg0165 instead of Msg0164. They then
                            ' reverse the conversion payment status and save. ReleaseToken runs
                            ' last, and its result does not change the outcome of the reject.
                            CalledStatus = .RejectTrn(iBranchId, lngDlyAuto, EnumClass.DeleteSourceEnum.DailyTrnReject, EnumClass.AuthoIDEnum._NA)
                            If CalledStatus = False Then
                                Reject = False
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0165")
                                GoTo RejectNoConfirm
                            End If

                            bTCC = New bTrnCurrencyConversion
                            bTCC.UpdatePaymentStatus_Revers(BranchCode, TrnDate, Auto)
                            bTCC = Nothing

                            .SaveAll()

                            CalledStatus = ReleaseToken(iBranchId, Me.TokenID)
                        Else

                            ' Options 5 and 8 reject the whole transfer batch by ScrollID, with
                            ' blnFromCashier set. On failure the batch's own ErrorStr replaces
                            ' this one.
                            If Me.OptionId = 5 Or Me.OptionId = 8 Then

                                '---------------- Updating the Transaction Daily Record for Fund Transfer -------------

                                MobjTrn = New uDailyTransactions
                                MobjTrn.Supervisor = iSpr
                                MobjTrn.AuthorisationNode = iAuthoNode
                                MobjTrn.blnFromCashier = True
                                CalledStatus = MobjTrn.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Reject, Me.ScrollID, Me.BranchCode)
                                If CalledStatus = False Then
                                    ErrorStr = MobjTrn.ErrorStr
                                    GoTo RejectNoConfirm
                                End If

                            Else
                                ' Option 12 reverses its batch only when blnFromTellerToHC is set.
                                ' Otherwise, like any option not handled above, it reaches the
                                ' record update with no daily reversal.
                                If Me.OptionId = 12 And blnFromTellerToHC = True Then
                                    MobjTrn = New uDailyTransactions
                                    MobjTrn.Supervisor = iSpr
                                    MobjTrn.AuthorisationNode = iAuthoNode
                                    CalledStatus = MobjTrn.PassTransferBatch(EnumClass.TransactionPassRejectEnum.Reject, Me.ScrollID, Me.BranchCode)
                                    If CalledStatus = False Then
                                        ErrorStr = MobjTrn.ErrorStr
                                        GoTo RejectNoConfirm
                                    End If
                                End If
                            End If

                        End If

                    End With

                End If

                ' The cashier record is written only after the linked reversals above succeed, so a
                ' failure there leaves it unrejected and a retry runs them again.
                Me.Authorised = 1
                ' Pass and the Status 9 early return above both treat Status 9 as already
                ' rejected.
                Me.Status = 9
                blnReject = True

                ' If this write fails, RejectNoConfirm clears blnReject again, so the flag never
                ' stays set for an unsaved reject.
                If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) = False Then
                    Reject = False
                    ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0163") & "|"
                    GoTo RejectNoConfirm
                End If

            Else
                ' No cashier record matched the given auto, date and branch.
                GoTo RejectNoConfirm
            End If



' Success reaches this label by falling through.
RejectTrn:

            ' Only the completed-reject path reaches this point, so this is the only place the
            ' full reject returns True.
            Reject = True
            GoTo RejectOver

' Every failure that needs the flags undone passes through here before leaving.
RejectNoConfirm:
            blnPass = False
            blnReject = False

            GoTo RejectOver

' The already-rejected path keeps the True set before the jump, and both flags stay as cleared at
' entry.
RejectAlreadyDone:
            GoTo RejectOver


RejectOver:

        Catch ex As Exception
            ' Every exception, including one from a data call or a bad token split, leaves wrapped
            ' by LANVOVEXError with the method name and module.
            Throw LANVOVEXError(ex, "Reject", gModuleName)

        Finally
            ' Runs on every exit, including a rethrow, and drops the references held for the
            ' checks.
            bTrnCurConv = Nothing
            dAcMas = Nothing
            dCashAc = Nothing
            objPass = Nothing
            dPassingLevel = Nothing
            dtTrnWithLevel = Nothing
            dBankParameters = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes one cashier transaction, the counterpart of Reject: the cashier record is marked
    ''' authorised (InsertUpdateRecord then updates the drawer) and its daily transaction is passed.
    ''' </summary>
    ' Called by bReceiptPayment.PassRejectRecord. pVerifyLiquidisation is not used.
    Public Function Pass(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal lngDlyAuto As Integer, ByVal iOperator As Integer, ByVal iSpr As Integer, ByVal iAuthoNode As Short, Optional ByVal pVerifyLiquidisation As Boolean = False, Optional ByVal pIsWithToken As Boolean = False) As Boolean
        ' Flags are cleared first, so each early Exit Function leaves both False and Pass False.
        Pass = False
        blnPass = False
        blnReject = False
        Try
            ' The record is reloaded only when the held one is for a different daily auto;
            ' otherwise the record already in memory is used.
            If Me.DailyAuto <> lngDlyAuto Then
                If Not GetRecordByDailyAuto(lngDlyAuto, vTrnDate, iBranchId) Then
                    ErrorStr &= "Specified Record Not Found|"
                    Exit Function
                End If
            End If
            ' The entry operator and the authoriser must be different users.
            If iOperator = iSpr Then
                ErrorStr &= "Entry operator and authoriser can not be same.|"
                Exit Function
            End If
            ' This test must come before the Authorised test, because Reject writes Authorised 1
            ' as well. Without this order, a rejected record would return True here.
            If Me.Status = 9 Then
                ErrorStr &= "Transaction Already Rejected|"
                Exit Function
            End If
            ' An already authorised record returns True without writing again or passing the daily
            ' transaction.
            If Me.Authorised = 1 Then
                Return True
            End If

            Me.Authorised = 1
            blnPass = True
            ' The cashier record is written before the daily transaction is passed, and
            ' pIsWithToken is forwarded to that write. A failed write stops the method before
            ' MyDailyTrn is touched.
            If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update, pIsWithToken) = False Then
                ErrorStr &= GetBusinessMessage(BusinessResource.CommonResource, "Msg0163") & "|"
                blnPass = False
                Exit Function
            End If

            With MyDailyTrn
                .Supervisor = iSpr
                .AuthorisationNode = iAuthoNode
                ' The daily transaction is passed at Authorisation1 with this supervisor and node.
                ' Its ErrorStr is appended to this one on failure.
                If Not .PassTrn(iBranchId, lngDlyAuto, EnumClass.AuthoIDEnum.Authorisation1, 0, False) Then
                    ErrorStr &= .ErrorStr
                    blnPass = False
                    Exit Function
                End If
            End With
            Pass = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function

End Class
