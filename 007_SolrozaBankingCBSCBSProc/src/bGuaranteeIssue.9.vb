' Checks a bank guarantee's dates, amount and funding before issue, revoke or invoke, and runs the
' approve and reject steps of a guarantee extension. All methods share the guarantee's properties,
' the loaded row in rsMain and the ErrorStr and FlashMsg texts, which gather "|"-terminated
' messages. PassExtend loads the record and validates it, then calls PostAcEntriesOnBGExtend once
' in validate-only mode. Only after that does it push the expiry, claim and deposit maturity
' dates, save, and post the commission entries for real. RejectExtend either restores extension
' fields from a stored history snapshot or resets them, then saves.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bGuaranteeIssue
    Inherits BusinessCommon
    Private Function AddRecToIncomeLekage(ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByVal pTrnAuto As Integer, ByVal pPLAcno As Double, ByVal pCrDr As Enums.EnumClass.TransactionNatureEnum, ByVal pParticulars As String, ByVal pChargesNo As Integer) As Boolean
        Try
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecToIncomeLekage", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Starts at True and lets each date and amount check set False while moving on, so several
    ''' messages can collect in ErrorStr. The funding checks return at once on a missing reference
    ''' account or a short balance.
    ''' </summary>
    Public Function isValidForIssue() As Boolean
        Try
            Dim lngMarginAmount As Decimal
            Dim lngAvlBal As Decimal
            Dim lngRefAcAvlBal As Double

            Dim objAc As New bAccounts
            Dim objLimit As New bGuaranteeLimit

            isValidForIssue = True

            ' The sanction-date rule applies only when the guarantee limit record is found; a
            ' missing limit adds no message.
            If objLimit.GetRecord(AcNo, LimitNo, Nothing) Then
                If Not Me.IsDateNull(objLimit.LimitSanctionDate) AndAlso Not Me.IsDateNull(IssueDate) Then
                    ' Only a strictly earlier issue date fails, so issuing on the sanction date
                    ' itself passes.
                    If CDate(IssueDate) < CDate(objLimit.LimitSanctionDate) Then
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0755"), objLimit.LimitSanctionDate) & "|"
                        isValidForIssue = False
                    End If
                End If
            End If

            ' Together these checks require IssueDate ≤ ExpiryDate ≤ ClaimExpiryDate and IssueDate
            ' ≤ EffectiveDate; each pair is checked only when both dates are present.
            If Not Me.IsDateNull(ExpiryDate) AndAlso Not Me.IsDateNull(IssueDate) Then
                If CDate(ExpiryDate) < CDate(IssueDate) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0756") & "|"
                    isValidForIssue = False
                End If
            End If
            If Not Me.IsDateNull(ClaimExpiryDate) AndAlso Not Me.IsDateNull(ExpiryDate) Then
                If CDate(ClaimExpiryDate) < CDate(ExpiryDate) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0757") & "|"
                    isValidForIssue = False
                End If
            End If
            If Not Me.IsDateNull(EffectiveDate) AndAlso Not Me.IsDateNull(IssueDate) Then
                If CDate(EffectiveDate) < CDate(IssueDate) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0758") & "|"
                    isValidForIssue = False
                End If
            End If
            ' A zero amount fails, but validation continues so the date messages are still
            ' reported.
            If Amount = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0759") & "|"
                isValidForIssue = False
            End If
            'If no margin is found no check has to be done
            If MarginPct > 0 Or mvarMarginAmt > 0 Or (Commission + OtherCharges) > 0 Then
                ' The funding check runs only when there is a margin percentage, a fixed margin
                ' amount, or commission plus charges above zero. If the guarantee's own account is
                ' not found on the next line, the whole check is skipped with no message.
                objAc = New bAccounts
                If objAc.GetRecord(mvarAcNo, Nothing, 0, 0, True, True) Then
                    'Fetch & check available balance of Ref Ac No for margin, panelty, collateral
                    If ReferenceAcNo = 0 Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0760") & "|"
                        Return False
                    End If

                    ' A fixed margin amount takes priority over the percentage. For example,
                    ' Amount 100000 with MarginPct 10 gives 10000.00, and commission 500 plus
                    ' other charges 200 then make 10700.
                    If mvarMarginAmt > 0 Then
                        lngMarginAmount = mvarMarginAmt
                    Else
                        lngMarginAmount = Math.Round((mvarAmount * mvarMarginPct) / 100, 2)
                    End If
                    lngMarginAmount = lngMarginAmount + Commission + OtherCharges
                    ' Despite its name, this variable holds the reference account number; it is
                    ' used for the lookup and as the first value in Msg0761.
                    lngRefAcAvlBal = ReferenceAcNo
                    If objAc.GetRecord(lngRefAcAvlBal, Nothing, 0, 0, True, True) Then
                        lngAvlBal = objAc.AccountMaster.ClearBalance
                        If objAc.AccountMaster.DrawingPower > 0 Then
                            ' Drawing power is added to the clear balance only when positive, so
                            ' an account with clear balance 8000 and drawing power 5000 has 13000
                            ' available.
                            lngAvlBal = objAc.AccountMaster.DrawingPower + objAc.AccountMaster.ClearBalance
                        End If
                        ' For banks whose nature is Insurance the balance shortfall is not checked
                        ' at all.
                        If GetBankNature() <> Enums.EnumClass.ModuleTypesEnum.Insurance Then
                            If lngAvlBal < lngMarginAmount Then
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0761"), lngRefAcAvlBal, lngAvlBal, lngMarginAmount) & "|"
                                Return False
                            End If
                        End If
                    Else
                        ' An unknown reference account sets False but does not return, unlike the
                        ' shortfall case.
                        isValidForIssue = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0762") & "|"
                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidForIssue", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Requires IssueDate ≤ RevokeDate ≤ ExpiryDate, with each bound checked only when both dates
    ''' exist. Both checks run, so both messages can be added.
    ''' </summary>
    Public Function IsValidForRevoke() As Boolean
        Try
            IsValidForRevoke = True
            If Not Me.IsDateNull(RevokeDate) AndAlso Not Me.IsDateNull(IssueDate) Then
                If CDate(RevokeDate) < CDate(IssueDate) Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0763"), CDate(IssueDate)) & "|"
                    IsValidForRevoke = False
                End If
            End If

            If Not Me.IsDateNull(RevokeDate) AndAlso Not Me.IsDateNull(ExpiryDate) Then
                If CDate(RevokeDate) > CDate(ExpiryDate) Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0764"), CDate(ExpiryDate)) & "|"
                    IsValidForRevoke = False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForRevoke", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The pass date may not precede the issue date; this uses the same message as the revoke
    ''' check, formatted with the issue date.
    ''' </summary>
    Public Function IsValidForInvoke() As Boolean
        Try
            IsValidForInvoke = True
            If Not Me.IsDateNull(PassDate) AndAlso Not Me.IsDateNull(IssueDate) Then
                If CDate(PassDate) < CDate(IssueDate) Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0763"), CDate(IssueDate)) & "|"
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForInvoke", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch id to the data layer and returns its table unchanged.
    ''' </summary>
    Public Function GetListForGuaranteesToBeExtended(ByVal lngBranchId As Integer) As DataTable
        Try
            Dim objData As New Solroza.Banking.CBS.CBSData.dGuaranteeIssue
            GetListForGuaranteesToBeExtended = objData.GetListForGuaranteesToBeExtended(lngBranchId)
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForGuaranteesToBeExtended", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Rolls back a pending correction by copying each logged old value into the current row,
    ''' saving it, and closing the correction batch. It returns True only when both the save and the
    ''' batch update succeed.
    ''' </summary>
    Private Function FetchDataFromHistory() As Boolean
        Try
            Dim objHistory As New Solroza.Banking.CBS.CBSData.dChangeHistory
            Dim objData As New Solroza.Banking.CBS.CBSData.dGuaranteeIssue
            Dim rsTemp As DataTable
            rsTemp = objHistory.GetListForGuaranteeIssueCorrection(BranchCode, AcNo, GuaranteeNo)
            If rsMain IsNot Nothing Then
                If rsMain.Rows.Count > 0 Then
                    ' The current Supervisor is written into the row before old values are
                    ' restored, so it is saved with the rolled-back data.
                    rsMain.Rows(0)("Supervisor") = Supervisor
                    If rsTemp IsNot Nothing Then
                        If rsTemp.Rows.Count > 0 Then
                            For Each r As DataRow In rsTemp.Rows
                                For i As Int16 = 0 To rsMain.Columns.Count - 1
                                    ' FieldCode is matched against the column position, not the
                                    ' column name. A history row with FieldCode 5 overwrites
                                    ' column index 5 with its OldValue.
                                    If i = r.Item("FieldCode") Then
                                        rsMain.Rows(0)(i) = r.Item("OldValue")
                                        Exit For
                                    End If
                                Next
                            Next
                        End If
                    End If
                End If
            End If
            If objData.InsertUpdateRecord(rsMain) Then
                If objHistory.UpdateCorrectionBatchOfGuarantee(Supervisor, BranchCode, AcNo, GuaranteeNo) Then
                    FetchDataFromHistory = True
                End If
            End If
            objHistory = Nothing
            objData = Nothing
            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FetchDataFromHistory", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Approves a pending extension for the given guarantee. The approving supervisor must differ
    ''' from the extension operator, and the commission legs must validate before any date or record
    ''' is changed.
    ''' </summary>
    Public Function PassExtend(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer) As Boolean
        Try
            Dim objFD As New bDepositMaster
            Dim objHist As New Solroza.Banking.CBS.CBSData.dGuaranteeExtendHistory

            If GetRecord(pAcno, pGuaranteeNo, 0) Then
                If ExtendOpr = pSupervisor Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0765")
                    Return False
                End If
                ' A failing IsValid leaves the function with its default False.
                If Not IsValid() Then Exit Function


                ' This is a validate-only pass, so a posting that would fail stops the approval
                ' before the expiry dates or the deposit record are touched.
                If PostAcEntriesOnBGExtend(True) = False Then
                    Return False
                End If
                Authorised = 1
                ExtendSpr = pSupervisor
                ExtendAuthorised = 1
                ' Months are added before days. An expiry of 31 January with ExtPrdMM 1 and
                ' ExtPrdDD 5 moves to the end of February, then five days on into early March.
                ExpiryDate = DateAdd("m", ExtPrdMM, ExpiryDate)
                ExpiryDate = DateAdd("d", ExtPrdDD, ExpiryDate)
                ExtendedOnDate = gWorkingDateOfHO()
                ' The claim date is pushed by its own claim periods, and only when one is set.
                If Not IsDateNull(ClaimDate) Then
                    ClaimDate = DateAdd("m", ExtClPrdMM, ClaimDate)
                    ClaimDate = DateAdd("d", ExtClPrdDD, ClaimDate)
                End If
                ' The linked deposit's maturity is extended by the same months and days as the
                ' guarantee expiry.
                If objFD.GetRecord(FDAcno, 1, 0, Nothing, 0, 0) Then
                    objFD.MaturityDate = DateAdd("m", ExtPrdMM, objFD.MaturityDate)
                    objFD.MaturityDate = DateAdd("d", ExtPrdDD, objFD.MaturityDate)
                    objFD.InsertUpdateRecord(DataUpdateEnum.Update)
                End If

                ' The flag is set just before the update so that InsertUpdateRecord can tell the
                ' save comes from an approval.
                blnIsPassClick = True
                If InsertUpdateRecord(DataUpdateEnum.Update, False) Then
                    ' Real postings are made only after the guarantee update succeeds.
                    PostAcEntriesOnBGExtend(False)
                    Call objHist.UpdateValidIndicator(pAcno, pGuaranteeNo, pSupervisor, 1, ExtendedOnDate)
                    Return True
                End If
            Else
                ' GetRecord failed, so the guarantee was not found and the approval returns False.
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0733")
            End If

            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassExtend", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Builds a two-leg commission transfer for an extension. With pValidateOnly True, each leg is
    ''' only checked with IsValid and nothing is inserted; otherwise each valid leg is inserted and
    ''' reported in FlashMsg.
    ''' </summary>
    Private Function PostAcEntriesOnBGExtend(ByVal pValidateOnly As Boolean) As Boolean
        Dim objDT As New bDailyTransactions
        Dim objGC As New bGuaranteeCtrl
        Dim objCalc As New bChargeCalc
        Try
            Dim lngGLAcNo As Double
            Dim lngRefAcNo As Double

            Dim pCommAmt As Decimal

            Dim pCommPat As String
            Dim pCommSubPat As String

            Dim pComm As Decimal
            PostAcEntriesOnBGExtend = True

            ' The guarantee control record for the voucher type supplies the commission pattern
            ' and sub-pattern; without it the posting fails with Msg0743.
            If objGC.GetRecord(VoucherType, GetRecordConditionEnum.NoBoDateCheck, GetRecordReasonEnum.OtherPurpose, Nothing) Then
                lngGLAcNo = objGC.AppropGLAcNo
            Else
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0743") & "|"
                Return False
            End If
            pCommPat = objGC.CommPatternNo
            pCommSubPat = objGC.CommSubPatternNo


            pCommAmt = objCalc.GetRunTimeChgForPatternSubPattern(AcNo, 121, pCommPat, pCommSubPat, lngRefAcNo, Amount, Amount, BranchCode, False, False, 0, 0, "", "", 0, False, 0, 0)
            pComm = pCommAmt
            ' The amount posted is the guarantee's Commission property, which replaces the value
            ' computed by the charge calculation above.
            pComm = Commission
            'Commission
            If pComm > 0 And lngRefAcNo > 0 Then
                'If the branches system date has to be used, the Repective Branch function to be used
                With objDT
                    ' The reference account is debited first; the same object is then reused for
                    ' the credit leg, so amount, dates, operators and nodes carry over and only
                    ' AcNo, CrDr and Particulars change.
                    .TrnProcessType = Enums.EnumClass.TransProcessEnum.NoValidationRequired
                    ' The debit leg draws on ReferenceAcNo, while the credit leg later goes to
                    ' lngRefAcNo.
                    .AcNo = ReferenceAcNo
                    .BranchCode = BranchCode
                    ' Transactions are dated with the branch's working date, whereas the extension
                    ' history uses the head office working date.
                    .TrnDate = FetchWorkingDate(BranchCode)
                    .TrnType = TransactionTypeEnum.Commission
                    .CrDr = TransactionNatureEnum.Debit
                    .Particulars = " Commission for Guarantee Extend"
                    .SystemGenerated = 1
                    .OperatorID = Operator_Renamed
                    .Supervisor = Supervisor
                    .Amount = pComm
                    .VoucherTakenFrom = ModuleTypesEnum.BankGuaranteeModule
                    .VoucherType = VoucherTypesEnum.PaymentVoucher
                    .EntryNode = EntryNode
                    .EntryTime = DateTime.Now
                    .AuthorisationNode = AuthorisedNode
                    ' Entry and authorisation share one timestamp because the entry is
                    ' system-generated and authorised in the same step.
                    .AuthorisationTime = .EntryTime
                    .CurrencyCode = pCurrencyCode
                    If .IsValid() Then
                        If pValidateOnly = False Then
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                ' vScrollId is overwritten by each insert, so after both legs it
                                ' holds the credit leg's scroll id.
                                vScrollId = .ScrollID
                                FlashMsg = FlashMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0744"), .AcNo, .Amount, .TrnAuto) & "|"
                            Else
                                ErrorStr = ErrorStr & objDT.ErrorStr
                                Return False
                            End If
                        End If
                    Else
                        ErrorStr = ErrorStr & objDT.ErrorStr
                        Return False
                    End If
                    .AcNo = lngRefAcNo
                    .CrDr = TransactionNatureEnum.Credit
                    .Particulars = " Commission for Guarantee Extend to " & AcNo
                    .CurrencyCode = pCurrencyCode
                    If .IsValid() Then
                        If pValidateOnly = False Then
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                vScrollId = .ScrollID
                                FlashMsg = FlashMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0744"), .AcNo, .Amount, .TrnAuto) & "|"
                            Else
                                ErrorStr = ErrorStr & objDT.ErrorStr
                                Return False
                            End If
                        End If
                    Else
                        ErrorStr = ErrorStr & objDT.ErrorStr
                        Return False
                    End If
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostAcEntriesOnBGExtend", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Undoes a pending extension. When a stored snapshot exists, its status, periods, operators,
    ''' deposit account and commission pattern are restored and the history is marked with indicator
    ''' 9. Otherwise the extension fields are cleared.
    ''' </summary>
    Public Function RejectExtend(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer) As Boolean
        Try
            Dim objHist As Solroza.Banking.CBS.CBSData.dGuaranteeExtendHistory
            Dim objLocHist As bGuaranteeExtendHistory
            ' Captured once before any work so the history update carries the head office working
            ' date.
            Dim pCrProcDt As Object = gWorkingDateOfHO()
            objLocHist = New bGuaranteeExtendHistory
            If GetRecord(pAcno, pGuaranteeNo, 0) Then
                If objLocHist.GetRecordToRestoreOrgData(pAcno, pGuaranteeNo) Then
                    With objLocHist
                        Status = .Status
                        ' A restored Extended status keeps the earlier extension marked
                        ' authorised; any other restored status leaves it unauthorised.
                        If .Status = eGuaranteeStatus.Extended Then
                            ExtendAuthorised = 1
                        Else
                            ExtendAuthorised = 0
                        End If
                        ExtClPrdDD = .ExtClPrdDD
                        ExtClPrdMM = .ExtClPrdMM
                        ExtPrdDD = .ExtPrdDD
                        ExtPrdMM = .ExtPrdMM
                        Authorised = 1
                        Operator_Renamed = .Operator_Renamed
                        ExtendOpr = .ExtendOpr
                        FDAcno = .FDAcno
                        Authorised = 1
                        CommPattern = .CommPattern
                    End With
                    objHist = New Solroza.Banking.CBS.CBSData.dGuaranteeExtendHistory
                    Call objHist.UpdateValidIndicator(pAcno, pGuaranteeNo, pSupervisor, 9, pCrProcDt)
                Else
                    ' With no snapshot, the guarantee falls back to status 1 with zero extension
                    ' periods and no extension date, and the rejecting supervisor is recorded.
                    ExtendSpr = pSupervisor
                    Status = 1
                    ExtendAuthorised = 0
                    ExtClPrdDD = 0
                    ExtClPrdMM = 0
                    ExtPrdDD = 0
                    ExtPrdMM = 0
                    Authorised = 1
                    ExtendedOnDate = Nothing
                End If

                blnIsRejectClick = True
                ' The reject flag is set first so the update can tell the save comes from a
                ' rejection, and the result of that save is the function's result.
                RejectExtend = InsertUpdateRecord(DataUpdateEnum.Update, True)
            Else
                ' The guarantee was not found, so nothing is saved.
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028")
                Return False
            End If
            objHist = Nothing
            objLocHist = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectExtend", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Snapshots the extension-related fields of the loaded row into extension history. These are
    ''' the fields RejectExtend later restores.
    ''' </summary>
    Private Function StoreGuaranteeExtendHistory() As Boolean
        Try
            Dim objHist As bGuaranteeExtendHistory
            Dim blnSuccess As Boolean = False
            If Not IsNothing(rsMain) Then
                ' With no loaded row the function exits with False and writes nothing.
                If rsMain.Rows.Count = 0 Then Exit Function

                Dim R As DataRow
                R = rsMain.Rows(0)
                objHist = New bGuaranteeExtendHistory
                With objHist
                    .AcNo = mvarAcNo
                    .GuaranteeNo = mvarGuaranteeNo
                    .BranchCode = mvarBranchCode
                    ' Null database values are stored as 0, so an unset extension period is kept
                    ' as zero months or days.
                    .ExtPrdMM = IIf(IsDBNull(R("ExtPrdMM")), 0, R("ExtPrdMM"))
                    .ExtPrdDD = IIf(IsDBNull(R("ExtPrdDD")), 0, R("ExtPrdDD"))
                    .ExtClPrdMM = IIf(IsDBNull(R("ExtClPrdMM")), 0, R("ExtClPrdMM"))
                    .ExtClPrdDD = IIf(IsDBNull(R("ExtClPrdDD")), 0, R("ExtClPrdDD"))
                    .Operator_Renamed = IIf(IsDBNull(R("Operator")), 0, R("Operator"))
                    .Status = IIf(IsDBNull(R("Status")), 0, R("Status"))
                    .ExtendOpr = IIf(IsDBNull(R("ExtendOpr")), 0, R("ExtendOpr"))
                    .FDAcno = IIf(IsDBNull(R("FDAcno")), 0, R("FDAcno"))
                    .CommPattern = IIf(IsDBNull(R("CommPattern")), 0, R("CommPattern"))
                    ' New snapshots start with ValidInd 0, while PassExtend and RejectExtend later
                    ' pass 1 and 9 to UpdateValidIndicator.
                    .ValidInd = 0
                    .ExtendDate = gWorkingDateOfHO()
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                    ' Success is set once the insert has been called; the insert's own result is
                    ' not checked here.
                    blnSuccess = True
                End With

            End If
            Return blnSuccess
        Catch ex As Exception
            Throw LANVOVEXError(ex, "StoreGuaranteeExtendHistory", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Passes branch, account and guarantee number to the data layer and returns its result.
    ''' </summary>
    Public Function MarkDocPrinted(ByVal pBranchCode As Integer, ByVal pAcNo As Double, ByVal pGuaranteeNo As Integer) As Boolean
        Try
            Dim objIssue As New Solroza.Banking.CBS.CBSData.dGuaranteeIssue
            MarkDocPrinted = objIssue.MarkDocPrinted(pBranchCode, pAcNo, pGuaranteeNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkDocPrinted", g_modName)
        End Try
    End Function

End Class
