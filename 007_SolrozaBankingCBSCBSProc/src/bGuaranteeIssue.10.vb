' Retires guarantees in bulk at a working date, works out the part of a guarantee's commission
' that falls past the financial year end, and reverses commission appropriation by posting journal
' entries. All three work on the guarantee held in this instance. The retire loop loads each
' listed guarantee with GetRecord, overwrites its retirement fields and passes it to PassRetire.
' The reversal reads Amount, AcNo, AppropAmt and other fields that are already loaded. Failures
' are either added to ErrorStr with a "|" separator or, for exceptions, wrapped by LANVOVEXError
' with the method name and rethrown.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Common
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions
Partial Public Class bGuaranteeIssue
    Inherits BusinessCommon
    ''' <summary>
    ''' Returns True once every listed row is processed, and also when the list is Nothing. A False
    ''' from GetRecord silently skips that row, and PassRetire's result is ignored, so one guarantee
    ''' that fails to retire does not stop the rest.
    ''' </summary>
    Public Function MarkGuaranteeRetireAtDayEnd(ByVal pWorkingDate As Date, ByVal pOperator As Integer) As Boolean
        Try
            Dim lGuaranteeDC As New dGuaranteeIssue
            ' Each row must carry AcNo and GuaranteeNo columns, and the list is selected by the
            ' working date alone.
            Dim lGuaranteeDT As DataTable = lGuaranteeDC.GetListToMarkGuaranteeRetireAtDayBegin(pWorkingDate)
            If (lGuaranteeDT Is Nothing) Then
                MarkGuaranteeRetireAtDayEnd = True
                Exit Function
            End If
            Dim loopCtr As Integer
            For loopCtr = 0 To lGuaranteeDT.Rows.Count - 1
                ' Each GetRecord call reloads this same instance, so the fields set below replace
                ' whatever the previous row left.
                If GetRecord(lGuaranteeDT.Rows(loopCtr).Item("AcNo"), lGuaranteeDT.Rows(loopCtr).Item("GuaranteeNo"), 0) Then
                    Status = eGuaranteeStatus.Retired
                    RetireDate = pWorkingDate
                    RetireReason = "Guarantee Auto-Retired"
                    RetireOperator = pOperator
                    ' The operator is both maker and supervisor and the authorised flag is 1, so
                    ' the retirement is marked authorised without a second user.
                    RetireSupervisor = pOperator
                    RetireAuthorised = 1
                    Call PassRetire(lGuaranteeDT.Rows(loopCtr).Item("AcNo"), lGuaranteeDT.Rows(loopCtr).Item("GuaranteeNo"), pOperator, True)
                End If
            Next
            MarkGuaranteeRetireAtDayEnd = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkGuaranteeRetireAtDayEnd", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Prorates Commission over the days between the guarantee's due date and the 31 March that
    ''' closes the current financial year, rounded by RoundOff to 1. Example: a Commission of 3650
    ''' and a due date 100 days before that 31 March give 3650 × 100 / 365 = 1000.
    ''' </summary>
    Private Function GetAppropriationAmountForGuarantee() As Decimal
        Try
            Dim lBankParameters As New bBankParameters
            Dim lYearEndDate As Object
            Dim lFinYearToDate As Date
            If (lBankParameters.GetRecord) Then
                lYearEndDate = lBankParameters.YearEndDate
                ' January to March belong to the financial year ending this 31 March, and later
                ' months roll to the next year. For example, a working date in June 2023 gives
                ' 31-Mar-2024.
                Select Case (Month(lBankParameters.WorkingDate))
                    Case 1, 2, 3
                        lFinYearToDate = "31-Mar-" & (Year(lBankParameters.WorkingDate)) & ""
                    Case Else
                        lFinYearToDate = "31-Mar-" & Year(DateAdd(DateInterval.Year, 1, lBankParameters.WorkingDate)) & ""
                End Select
            End If
            Dim lDueDate As DateTime
            Dim lNoOfDays As Integer
            ' A month period, when set, overrides a day period because it is assigned second. With
            ' both periods zero, the due date keeps its default value.
            If (GrntPeriodDD <> 0) Then
                lDueDate = DateAdd(DateInterval.Day, GrntPeriodDD, IssueDate)
            End If
            If (GrntPeriodMM <> 0) Then
                lDueDate = DateAdd(DateInterval.Month, GrntPeriodMM, IssueDate)
            End If
            ' Only a due date before the bank's year-end date yields a day count. A due date after
            ' the financial year's 31 March gives zero or negative days, and the amount becomes 0.
            If (lDueDate < CDate(lYearEndDate)) Then
                lNoOfDays = DateDiff(DateInterval.Day, lDueDate, lFinYearToDate)
            End If
            Dim lAppropAmount As Decimal
            If (lNoOfDays > 0) Then
                lAppropAmount = Val(Val(Commission) * lNoOfDays / 365)
            Else
                lAppropAmount = 0
            End If
            GetAppropriationAmountForGuarantee = RoundOff(lAppropAmount, 1)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAppropriationAmountForGuarantee", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Reverses a guarantee's commission appropriation. In the entry text, pGuaranteeType 1 reads
    ''' as Invoke, 2 as Revoke and any other value as Cancel. Returns True when no runtime charge
    ''' applies or when the debit entry posts, and returns False with ErrorStr extended if the
    ''' control record or a posting fails.
    ''' </summary>
    Public Function RevertGuaranteeAppropriation(ByVal pGuaranteeType As Short) As Boolean
        Dim lDailyTransaction As New bDailyTransactions
        Dim lChargeQuote As New bChargeCalc
        Dim lGuaranteeCtrl As New bGuaranteeCtrl
        Dim lChargeGLACNo As Double
        Try
            Dim lAppropAmount As Decimal
            Dim lPrevAppropAmt As Decimal
            Dim lAppropriationGLACNo As Double
            ' The control record is found by this guarantee's VoucherType and supplies the
            ' appropriation GL account and the charge pattern and sub-pattern.
            If (lGuaranteeCtrl.GetRecord(VoucherType, GetRecordConditionEnum.ByName, GetRecordReasonEnum.ForUpdate, Nothing)) Then
                lAppropriationGLACNo = lGuaranteeCtrl.AppropGLAcNo
            Else
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0743") & "|"
                RevertGuaranteeAppropriation = False
                Exit Function
            End If
            Dim lChargesPatternNo As String
            Dim lChargesSubPatternNo As String
            lChargesPatternNo = lGuaranteeCtrl.ChargesPatternNo
            lChargesSubPatternNo = lGuaranteeCtrl.ChargesSubPatternNo
            ' lChargeGLACNo is assigned nowhere else in this method and is later used as the
            ' account debited.
            lAppropAmount = lChargeQuote.GetRunTimeChgForPatternSubPattern(AcNo, _
                                                                                121, _
                                                                                lChargesPatternNo, _
                                                                                lChargesSubPatternNo, _
                                                                                lChargeGLACNo, _
                                                                                Amount, _
                                                                                Amount, _
                                                                                BranchCode, _
                                                                                False, _
                                                                                False, _
                                                                                0D, _
                                                                                0D, _
                                                                                "", _
                                                                                "", _
                                                                                0D, _
                                                                                False, _
                                                                                0, _
                                                                                0D)
            ' A zero or negative charge leaves nothing to revert, so the method succeeds without
            ' posting.
            If (lAppropAmount > 0) Then
                With lDailyTransaction
                    ' The old appropriation is captured before AppropAmt is overwritten below, so
                    ' both entries carry the amount previously appropriated, not the new charge.
                    lPrevAppropAmt = Me.AppropAmt
                    ' The credit to the appropriation GL is posted only when something was
                    ' appropriated. If IsValid fails here, the method still goes on to the debit.
                    If (lPrevAppropAmt <> 0) Then
                        .TrnProcessType = TransProcessEnum.GuaranteeIssueApprop
                        .AcNo = lAppropriationGLACNo
                        .BranchCode = BranchCode
                        .TrnDate = IssueDate
                        .TrnType = 15
                        .CrDr = TransactionNatureEnum.CREDIT
                        .Particulars = " Commission Appropriation Revert To PL Due to " & IIf(pGuaranteeType = 1, "Invoke", IIf(pGuaranteeType = 2, "Revoke", "Cancel"))
                        .SystemGenerated = 1
                        .OperatorID = Operator_Renamed
                        .Supervisor = Supervisor
                        .Amount = lPrevAppropAmt
                        .VoucherTakenFrom = ModuleTypesEnum.Guarantee_Advances
                        .VoucherType = VoucherTypesEnum.JournalVoucher
                        .EntryNode = CType(EntryNode, Short)
                        .EntryTime = Date.Now
                        .AuthorisationNode = CType(AuthorisedNode, Short)
                        .AuthorisationTime = .EntryTime
                        .CurrencyCode = Me.pCurrencyCode
                        If (.IsValid) Then
                            If (.InsertUpdateRecord(DataUpdateEnum.Insert)) Then
                                vScrollId = .ScrollID
                                FlashMsg = FlashMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0744"), .AcNo, .Amount, .TrnAuto) & "|"
                                ' After the credit posts, LastAppropDate and AppropAmt become the
                                ' issue date and the new charge and are saved, but the save result
                                ' is not checked.
                                LastAppropDate = IssueDate
                                AppropAmt = lAppropAmount
                                If (Me.InsertUpdateRecord(DataUpdateEnum.Update, True)) Then
                                End If
                            Else
                                ErrorStr = ErrorStr & lDailyTransaction.ErrorStr
                                RevertGuaranteeAppropriation = False
                                Exit Function
                            End If
                        End If
                    End If
                    ' The same transaction object is reused, so every field is set again. This
                    ' block runs whether or not the credit was posted, and when AppropAmt was zero
                    ' the debit amount is zero.
                    .TrnProcessType = TransProcessEnum.GuaranteeIssueApprop
                    .AcNo = lChargeGLACNo
                    .BranchCode = BranchCode
                    .TrnDate = IssueDate
                    .TrnType = 15
                    .CrDr = TransactionNatureEnum.DEBIT
                    .Particulars = " Commission Appropriation Reversal From Appropriation GL Due to " & IIf(pGuaranteeType = 1, "Invoke", IIf(pGuaranteeType = 2, "Revoke", "Cancel"))
                    .SystemGenerated = 1
                    .OperatorID = Operator_Renamed
                    .Supervisor = Supervisor
                    .Amount = lPrevAppropAmt
                    .VoucherTakenFrom = ModuleTypesEnum.Guarantee_Advances
                    .VoucherType = VoucherTypesEnum.JournalVoucher
                    .EntryNode = CType(EntryNode, Short)
                    .EntryTime = Date.Now
                    .AuthorisationNode = CType(AuthorisedNode, Short)
                    .AuthorisationTime = .EntryTime
                    .CurrencyCode = Me.pCurrencyCode
                    ' If IsValid fails, the function value stays at its default False and no
                    ' message is added.
                    If (.IsValid) Then
                        If (.InsertUpdateRecord(DataUpdateEnum.Insert)) Then
                            vScrollId = .ScrollID
                            FlashMsg = FlashMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0744"), .AcNo, .Amount, .TrnAuto) & "|"
                            RevertGuaranteeAppropriation = True
                        Else
                            ErrorStr = ErrorStr & lDailyTransaction.ErrorStr
                            RevertGuaranteeAppropriation = False
                            Exit Function
                        End If
                    End If
                End With
            Else
                RevertGuaranteeAppropriation = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RevertGuaranteeAppropriation", g_modName)
        End Try
    End Function
End Class
