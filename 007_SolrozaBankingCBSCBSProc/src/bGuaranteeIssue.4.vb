' Implements saving and supervisor authorisation for guarantees drawn against a guarantee limit.
' InsertUpdateRecord is the common save path: it runs IsValid unless told to skip it, writes the
' properties into rsMain through FillRs, saves through dGuaranteeIssue and then reloads the
' properties with FillProperties. Each Pass method loads the record with GetRecord and refuses
' when the supervisor is the same person who entered that step. It then checks the record again,
' sets the supervisor and authorised fields, saves, adjusts the limit's used amount and issued
' count where needed, and posts account entries. The Reject methods reload the record, reset its
' status or restore it from history, and save without validation.
Imports System.Configuration
Imports System.Xml.Serialization
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bGuaranteeIssue
    Inherits BusinessCommon

    ''' <summary>
    ''' Saves the current properties as the guarantee row. It returns True only when the data-layer
    ''' save succeeds and, for a new deferred-payment guarantee, the repayment schedule save also
    ''' succeeds. Callers pass blnByPassIsValid True when they have just run IsValid or must save
    ''' whatever its checks say, as the Pass and Reject methods do after they stamp the
    ''' authorisation fields.
    ''' </summary>
    Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum, Optional ByVal blnByPassIsValid As Boolean = False) As Boolean
        Try
            Dim Dgs As dGuaranteeIssue
            Dim ArrGntRePaySchd As Object
            Dim ArrSingleRepayment As Object
            Dim i As Short
            Dim blnResult As Boolean
            Dim dRePaySchd As dDPGRePaymentSchd
            Dim rsRePaySch As DataTable

            ' The default is False, so the early exit after a failed IsValid returns False with
            ' ErrorStr already set by IsValid.
            InsertUpdateRecord = False

            If blnByPassIsValid = False Then
                If Not IsValid() Then Exit Function
            End If

            Dgs = New dGuaranteeIssue

            ' With no row loaded, rsMain is replaced and GetRecord(0, 0, 0) is called, so there is
            ' a table for FillRs and the Insert branch to write into.
            If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then
                rsMain = New DataTable
                GetRecord(0, 0, 0)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                rsMain.Rows.Add(rsMain.NewRow)
            Else
                ' An authorised expired guarantee has its state saved to the extension history
                ' before it is edited. This does not happen when the save comes from a pass or
                ' reject action, which blnIsPassClick and blnIsRejectClick flag.
                If Status = eGuaranteeStatus.eExpired And Authorised = 1 AndAlso blnIsPassClick = False And blnIsRejectClick = False Then
                    StoreGuaranteeExtendHistory()
                End If

                ' An authorised change or expiry edit goes back to Authorised 0 unless
                ' ExtendAuthorised is set, and RecordChanges runs. A supervisor must then pass the
                ' record again.
                If (Status = eGuaranteeStatus.eChange Or Status = eGuaranteeStatus.eExpired) And Authorised = 1 Then
                    If ExtendAuthorised = 0 Then
                        Authorised = 0
                        RecordChanges()
                    End If
                End If

            End If

            ' FillRs must run after the flag changes above, so the row that is saved carries them.
            FillRs()

            blnResult = Dgs.InsertUpdateRecord(rsMain)
            If blnResult Then
                ' The properties are refreshed from rsMain only after a successful save. On
                ' failure they keep the values the caller set.
                FillProperties()

                ' Only a newly inserted deferred-payment guarantee gets a repayment schedule here.
                ' Updates leave any existing schedule rows alone.
                If GuaranteeType = eGuaranteeType.DeferredPaymentGuarantee AndAlso UpdateMode = DataUpdateEnum.Insert Then

                    dRePaySchd = New dDPGRePaymentSchd
                    rsRePaySch = dRePaySchd.GetRecord(0, "", Nothing)
                    ' DPGRepaySchd holds installments separated by "|", each in the form
                    ' "amount^due date". For example, "500^d1|700^d2" gives two rows:
                    ' InstallmentNo 1 with amount 500 due d1, and InstallmentNo 2 with amount 700
                    ' due d2.
                    ArrGntRePaySchd = Split(DPGRepaySchd, "|")

                    For i = 0 To UBound(ArrGntRePaySchd)
                        ArrSingleRepayment = Split(ArrGntRePaySchd(i), "^")
                        With rsRePaySch
                            .Rows.Add(.NewRow)
                            ' Every installment row takes AcNo and GuaranteeNo from rsMain row 0,
                            ' as saved just above.
                            .Rows(.Rows.Count - 1)("AcNo") = rsMain.Rows(0)("AcNo")
                            .Rows(.Rows.Count - 1)("GuaranteeNo") = rsMain.Rows(0)("GuaranteeNo")
                            ' Val reads only the leading number, so amount text that does not
                            ' start with a digit is stored as 0.
                            .Rows(.Rows.Count - 1)("InstallmentAmount") = Val(ArrSingleRepayment(0))
                            ' A due date that IsDateNull flags is stored as DBNull, not as a date
                            ' value.
                            .Rows(.Rows.Count - 1)("InstallmentDueDate") = IIf(IsDateNull(ArrSingleRepayment(1)), DBNull.Value, ArrSingleRepayment(1))
                            .Rows(.Rows.Count - 1)("InstallmentNo") = i + 1
                            .Rows(.Rows.Count - 1)("Auto") = 0

                        End With
                    Next i

                    ' If the schedule save fails, blnResult becomes False and the method returns
                    ' False, even though the guarantee row has already been saved.
                    blnResult = dRePaySchd.InsertUpdateRecord(rsRePaySch)
                    If Not blnResult Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0720")
                    End If

                    rsRePaySch = Nothing
                    dRePaySchd = Nothing
                End If

            End If
            dRePaySchd = Nothing
            rsRePaySch = Nothing

            Dgs = Nothing
            Return blnResult

        Catch ex As Exception
            ' Any exception is wrapped with the method name and g_modName and thrown again.
            ' Callers therefore get an exception, not False, for unexpected errors.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Checks the guarantee against its limit record, loaded by AcNo and LimitNo, and then against
    ''' the rules for its status. The first failed check sets ErrorStr and returns False. IsValid
    ''' becomes True only after every check passes.
    ''' </summary>
    Private Function IsValid() As Boolean

        Try
            Dim Rst As Boolean
            Dim objGntLimit As bGuaranteeLimit

            objGntLimit = New bGuaranteeLimit
            Rst = objGntLimit.GetRecord(AcNo, LimitNo, Nothing)

            If Rst Then

                If BranchCode = 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0721")
                    Return False
                End If

                ' The check that the limit itself is authorised is skipped for three bank-nature
                ' values. For every other bank nature, an unauthorised limit blocks the guarantee.
                If getBankNature() <> BankNatureEnum.eSourceIndosuez And getBankNature() <> BankNatureEnum.eSourceStandardChartered And getBankNature() <> BankNatureEnum.eSourceHSBC Then
                    If objGntLimit.Authorised = 0 Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0722")
                        Return False
                    End If
                End If

                If AcNo <> objGntLimit.AcNo Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0723")
                    Return False
                End If

                ' When the limit does not allow a change of beneficiary, Favouring must match the
                ' limit's value, ignoring case and outer spaces. For example, " abc " matches
                ' "ABC".
                If objGntLimit.AllowFavourChange = 0 Then
                    If objGntLimit.Favouring.Trim.ToUpper <> Favouring.Trim.ToUpper Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0724")
                        Return False
                    End If
                End If

                ' An Issued guarantee is checked against the limit that is still free, while other
                ' statuses are checked only against the full limit. For example, with Limit 100000
                ' and usedlimit 70000, an issue of 30000 passes and 30001 fails. Because usedlimit
                ' grows only in PassIssue, pending issues are not yet counted.
                If Status = eGuaranteeStatus.Issued Then
                    If Amount > (objGntLimit.Limit - objGntLimit.usedlimit) Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0725")
                        Return False
                    End If
                Else
                    If Amount > objGntLimit.Limit Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0725")
                        Return False
                    End If
                End If

                ' The issue date may not fall after the limit's expiry date. If either date is
                ' null, this check is skipped.
                If Not IsDateNull(objGntLimit.LimitExpiryDate) Then
                    If Not IsDateNull(IssueDate) Then
                        If CDate(IssueDate) > CDate(objGntLimit.LimitExpiryDate) Then
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0726")
                            Return False
                        End If
                    End If
                End If

                ' The guarantee period needs a nonzero day count or a nonzero month count.
                If GrntPeriodDD = 0 And GrntPeriodMM = 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0727")
                    Return False
                End If

                ' The expiry date may not be earlier than the branch's working date. Invoked,
                ' expired and suspense guarantees skip this check. An Issued guarantee also skips
                ' it when SkipBGIssueVouchers is 1.
                If Not IsDateNull(ExpiryDate) Then
                    If Not (Status = eGuaranteeStatus.Invoked Or Status = eGuaranteeStatus.eExpired Or Status = eGuaranteeStatus.eSuspense) Then
                        If Status = eGuaranteeStatus.Issued Then
                            ' Appending "" turns a missing setting into empty text, which Val
                            ' reads as 0. So the jump happens only when the setting reads
                            ' numerically as 1.
                            If Val(ConfigurationManager.AppSettings("SkipBGIssueVouchers") & "") = 1 Then
                                GoTo Skipvouchers
                            End If
                        End If
                        If CDate(ExpiryDate) < CDate(FetchWorkingDate(BranchCode)) Then
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0728")
                            Return False
                        End If
                    End If
Skipvouchers:
                End If

                ' For statuses other than these three, Rst keeps the True it got from loading the
                ' limit.
                If Status = eGuaranteeStatus.Issued Then
                    Rst = isValidForIssue()
                ElseIf Status = eGuaranteeStatus.Invoked Then
                    Rst = IsValidForInvoke()
                ElseIf Status = eGuaranteeStatus.Revoked Then
                    Rst = IsValidForRevoke()
                End If

                If Not Rst Then Return False

                IsValid = True
            Else
                ' Reached when no limit record exists for AcNo and LimitNo.
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0597")
                Return False
            End If

            objGntLimit = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Both list methods pass their arguments straight to dGuaranteeIssue and return its table
    ''' unchanged. pSpr defaults to 0.
    ''' </summary>
    Function GetUnAuthorisedList(ByVal pBranchId As Integer, ByVal pGrnType As eGuaranteeStatus, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dRst As DataTable
        Dim dGtnIssue As New dGuaranteeIssue
        Try
            dRst = dGtnIssue.GetUnAuthorisedList(pBranchId, pGrnType, pSpr)
            Return dRst
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", g_modName)
        End Try
    End Function

    Function GetGntIssuedList(ByVal pBranchId As Integer) As DataTable
        Try
            Dim dRst As DataTable
            Dim dGtnIssue As New dGuaranteeIssue
            dRst = dGtnIssue.GetGntIssuedList(pBranchId)
            dGtnIssue = Nothing
            Return dRst
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGntIssuedList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Supervisor pass for a guarantee. For an Issued guarantee it checks the record again, adds
    ''' the amount to the limit, authorises the guarantee, records its first margin entry and posts
    ''' the issue vouchers unless SkipBGIssueVouchers is nonzero. For any other status it only
    ''' authorises the guarantee and updates its correction batch in the change history.
    ''' </summary>
    Function PassIssue(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer, Optional ByVal pTerminalId As Integer = 0) As Boolean
        Try
            Dim objGntLimit As bGuaranteeLimit
            Dim dPostOp As dChangeHistory
            Dim objMarginChange As bGuaranteeMarginChange


            objGntLimit = New bGuaranteeLimit
            objMarginChange = New bGuaranteeMarginChange
            dPostOp = New dChangeHistory
            Dim blnStatus As Boolean = False


            If GetRecord(pAcno, pGuaranteeNo, 0) Then

                ' Maker-checker rule: the operator who entered the guarantee cannot pass it.
                ' Exit_Function then returns False.
                If Operator_Renamed = pSupervisor Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0397")
                    GoTo Exit_Function
                Else
                    If Status = eGuaranteeStatus.Issued Then
                        ' IsValid runs before usedlimit is raised, so the free-limit check counts
                        ' this guarantee once. For example, with usedlimit 70000, Limit 100000 and
                        ' Amount 30000, the check passes and usedlimit then becomes 100000.
                        If Not IsValid() Then GoTo Exit_Function

                        objGntLimit = New bGuaranteeLimit
                        If objGntLimit.GetRecord(AcNo, LimitNo, Nothing) Then
                            objGntLimit.usedlimit = objGntLimit.usedlimit + Amount
                            objGntLimit.TotalGntIssued = objGntLimit.TotalGntIssued + 1

                            If objGntLimit.InsertUpdateRecord(DataUpdateEnum.Update) Then

                                Supervisor = pSupervisor
                                Authorised = 1

                                ' IsValid is bypassed because it passed just above.
                                If InsertUpdateRecord(DataUpdateEnum.Update, True) Then

                                    blnStatus = True
                                    ' The margin record goes from 0 to MarginPct. Its amount is
                                    ' the stored mvarMarginAmt when that is positive; otherwise it
                                    ' is computed. For example, Amount 250000 at MarginPct 12.5
                                    ' gives 31250.00. Math.Round uses its default midpoint rule,
                                    ' which rounds to the even digit.
                                    With objMarginChange
                                        .BranchCode = BranchCode
                                        .AcNo = AcNo
                                        .GuaranteeNo = GuaranteeNo
                                        .Amount = Amount
                                        .OldMargin = 0
                                        .NewMargin = MarginPct
                                        .OldMarAmount = 0
                                        If mvarMarginAmt > 0 Then
                                            .NewMarAmount = mvarMarginAmt
                                        Else
                                            .NewMarAmount = Math.Round((Amount * MarginPct) / 100, 2)
                                        End If
                                        .RefAcNo = ReferenceAcNo
                                        .Authorised = 1
                                        .Status = 0
                                        .OprEntryDate = Now
                                        .SupervisorDate = Now
                                        .Supervisor = pSupervisor
                                        ' The passing supervisor and terminal are recorded as both
                                        ' entry and authorisation. TrnDate is the guarantee's
                                        ' IssueDate, while both stamp dates are the current time.
                                        .EntryOpr = pSupervisor
                                        .TrnDate = IssueDate

                                        .EntryNode = pTerminalId
                                        .AuthoNode = pTerminalId
                                        ' The result of this insert does not change blnStatus,
                                        ' which is already True.
                                        .InsertUpdateRecord(DataUpdateEnum.Insert)

                                    End With

                                End If
                            Else
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0729")
                                blnStatus = False
                            End If
                        Else
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0730")
                            blnStatus = False
                        End If

                        ' Vouchers are posted only when the guarantee was authorised above and
                        ' SkipBGIssueVouchers is 0. Their outcome sets the final blnStatus.
                        If blnStatus AndAlso Val(ConfigurationManager.AppSettings("SkipBGIssueVouchers") & "") = 0 Then
                            If PostAcEntriesOnBGIssue() Then
                                blnStatus = True
                            Else
                                ' The message is appended, so any text already in ErrorStr is
                                ' kept.
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0731")
                                blnStatus = False
                            End If
                        End If
                    Else
                        ' Statuses other than Issued leave the limit untouched. The result of the
                        ' correction-batch update alone decides whether the pass succeeds.
                        Supervisor = pSupervisor
                        Authorised = 1

                        If InsertUpdateRecord(DataUpdateEnum.Update, True) Then
                            dPostOp = New dChangeHistory
                            If dPostOp.UpdateCorrectionBatchOfGuarantee(Supervisor, BranchCode, AcNo, GuaranteeNo) Then
                                blnStatus = True
                            Else
                                blnStatus = False
                            End If
                        Else
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0732")
                            blnStatus = False
                        End If

                    End If
                End If
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0733")
                blnStatus = False
            End If
' Reached both by the maker-checker and IsValid exits and by normal completion. blnStatus holds
' the outcome.
Exit_Function:
            objGntLimit = Nothing
            Return (blnStatus)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassIssue", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Rejects a pending action. A pending issue becomes a suspense guarantee with Authorised 1,
    ''' and all its repayment schedule rows are deleted. A pending change or expiry is restored from
    ''' history instead. The function returns True only from the schedule save or the history
    ''' restore; every other path leaves the default False.
    ''' </summary>
    Function RejectIssue(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer) As Boolean
        Try
            Dim dGThead As dDPGRePaymentSchd
            Dim Rst As DataTable
            Dim Row As DataRow


            dGThead = New dDPGRePaymentSchd
            Rst = New DataTable

            If GetRecord(pAcno, pGuaranteeNo, 0) Then

                Supervisor = pSupervisor

                If Status = eGuaranteeStatus.Issued Then

                    Status = eGuaranteeStatus.eSuspense
                    Authorised = 1

                    If InsertUpdateRecord(DataUpdateEnum.Update, True) Then

                        dGThead = New dDPGRePaymentSchd
                        Rst = dGThead.GetRecords(pAcno, pGuaranteeNo)
                        ' Rows read from the store are only marked Deleted, so deleting inside the
                        ' For Each does not shrink the collection. Passing the table back to the
                        ' data layer then applies the deletions.
                        For Each Row In Rst.Rows
                            Row.Delete()
                        Next
                        RejectIssue = dGThead.InsertUpdateRecord(Rst)
                        If Not RejectIssue Then
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0734")

                            Return False
                        End If
                        dGThead = Nothing
                        Rst = Nothing
                    End If

                ElseIf Status = eGuaranteeStatus.eChange Or Status = eGuaranteeStatus.eExpired Then

                    'Get History Data
                    If FetchDataFromHistory() Then
                        Return True
                    Else
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0735")
                    End If

                End If
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectIssue", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Supervisor pass for cancelling a guarantee. It checks the record and posts entries in the
    ''' first PostAcEntriesONBGCancel mode before changing anything, so a failure there leaves the
    ''' record as it was. It then saves the cancel authorisation, releases the limit, authorises,
    ''' posts entries in the second mode and marks the guarantee's account Cancelled.
    ''' </summary>
    Function PassCancel(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer) As Boolean
        Try
            Dim objGntLimit As New bGuaranteeLimit
            Dim objacct As bAccounts
            If GetRecord(pAcno, pGuaranteeNo, 0) Then

                If CancelOperator = pSupervisor Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0736")
                    Return False
                Else
                    If Not IsValid() Then Return False ' Checks amount,GntNo Etc
                    If Not PostAcEntriesONBGCancel(False, False, True) Then Return False
                    CancelSupervisor = pSupervisor
                    CancelAuthorised = 1

                    ' This save runs IsValid again, because the bypass flag is not passed.
                    If InsertUpdateRecord(DataUpdateEnum.Update) Then
                        objGntLimit = New bGuaranteeLimit
                        If objGntLimit.GetRecord(AcNo, LimitNo, Nothing) Then

                            ' Reverses what PassIssue added. For example, usedlimit 100000 with
                            ' Amount 30000 becomes 70000, and the issued count drops by one.
                            objGntLimit.usedlimit = objGntLimit.usedlimit - Amount
                            objGntLimit.TotalGntIssued = objGntLimit.TotalGntIssued - 1

                            If objGntLimit.InsertUpdateRecord(DataUpdateEnum.Update) Then
                                Supervisor = pSupervisor
                                Authorised = 1

                                If InsertUpdateRecord(DataUpdateEnum.Update, True) Then
                                    PassCancel = True
                                End If

                            Else
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0729")
                                PassCancel = False
                            End If
                        Else
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0730")
                            PassCancel = False
                        End If
                        ' This posting runs whatever happened to the limit above. Its result
                        ' overwrites PassCancel, so it decides the return value.
                        If PostAcEntriesONBGCancel(False, False, False) Then
                            PassCancel = True
                        Else
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0737")
                            PassCancel = False
                        End If
                        objacct = New bAccounts
                        ' The guarantee's account is loaded by AcNo and set to Cancelled, with the
                        ' guarantee's Operator_Renamed recorded as its supervisor. The result of
                        ' that save is not checked.
                        If objacct.GetRecord(AcNo, Nothing, 0, 0, True, True) Then

                            objacct.Supervisor = Operator_Renamed
                            objacct.Status = AccountStatusEnum.Cancelled
                            objacct.InsertUpdateRecord(DataUpdateEnum.Update)
                        End If
                    End If
                End If
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0733")
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassCancel", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Rejects a pending cancel by setting the status back to Issued and recording the cancel
    ''' supervisor. It then saves without validation.
    ''' </summary>
    Function RejectCancel(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer) As Boolean
        Try
            If GetRecord(pAcno, pGuaranteeNo, 0) Then
                CancelSupervisor = pSupervisor
                Status = eGuaranteeStatus.Issued
                CancelAuthorised = 1
                Return InsertUpdateRecord(DataUpdateEnum.Update, True)
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028")
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectCancel", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Supervisor pass for a revoke. It applies the maker-checker rule, checks the record again,
    ''' saves the revoke authorisation with validation and posts the revoke entries. Unlike cancel
    ''' and retire, it does not change the limit. When IsValid fails or the save fails, control
    ''' falls through and the function returns its default False.
    ''' </summary>
    Function PassRevoke(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer) As Boolean
        Try
            If GetRecord(pAcno, pGuaranteeNo, 0) Then

                If RevokeOperator = pSupervisor Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0738")
                    Return False
                Else
                    If Not IsValid() Then GoTo Exit_Function
                    RevokeSupervisor = pSupervisor
                    RevokeAuthorised = 1


                    If InsertUpdateRecord(DataUpdateEnum.Update) Then
                        'Post Account Entries
                        If PostAcEntriesOnBGRevoke() Then

                            ' Only for one bank-nature value, and only when AppropAmt is nonzero,
                            ' is the guarantee's appropriation reverted after posting.
                            If getBankNature() = BankNatureEnum.eSourceIDBI Then
                                If AppropAmt <> 0 Then RevertGuaranteeAppropriation(1)
                            End If

                            Return True
                        Else
                            ' The message is appended to any existing ErrorStr and ends with "|".
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0739") & "|"
                            Return False
                        End If


                    End If
                End If
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0733")
                Return False
            End If
Exit_Function:

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRevoke", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Rejects a pending revoke by setting the status back to Issued and recording the revoke
    ''' supervisor. It then saves without validation.
    ''' </summary>
    Function RejectRevoke(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer) As Boolean
        Try
            If GetRecord(pAcno, pGuaranteeNo, 0) Then
                RevokeSupervisor = pSupervisor
                Status = eGuaranteeStatus.Issued
                RevokeAuthorised = 1
                Return InsertUpdateRecord(DataUpdateEnum.Update, True)
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRevoke", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Supervisor pass for retiring a guarantee; the steps mirror PassCancel. With pAutoExpire
    ''' True, it jumps past GetRecord and the maker-checker check, skips IsValid and saves without
    ''' validation. The caller must therefore have loaded the guarantee into this object beforehand.
    ''' </summary>
    Function PassRetire(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer, ByVal pSupervisor As Integer, Optional ByVal pAutoExpire As Boolean = False) As Boolean
        Dim objacct As bAccounts
        Try

            Dim objGntLimit As bGuaranteeLimit
            If pAutoExpire = True Then
                GoTo InsertSuspenseAcEntries
            End If

            If GetRecord(pAcno, pGuaranteeNo, 0) Then

                If RetireOperator = pSupervisor Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0740")
                    Return False
                Else
InsertSuspenseAcEntries:
                    ' Manual retires are checked here and again in the save at the next step,
                    ' because pAutoExpire is passed as the bypass flag.
                    If pAutoExpire = False Then
                        If Not IsValid() Then GoTo Exit_Function
                    End If
                    RetireSupervisor = pSupervisor
                    RetireAuthorised = 1

                    If InsertUpdateRecord(DataUpdateEnum.Update, pAutoExpire) Then
                        objGntLimit = New bGuaranteeLimit
                        If objGntLimit.GetRecord(AcNo, LimitNo, Nothing) Then

                            ' Releases the guarantee's amount and count from the limit, in the
                            ' same way as PassCancel.
                            objGntLimit.usedlimit = objGntLimit.usedlimit - Amount
                            objGntLimit.TotalGntIssued = objGntLimit.TotalGntIssued - 1
                            If objGntLimit.InsertUpdateRecord(DataUpdateEnum.Update) Then

                                Supervisor = pSupervisor
                                Authorised = 1

                                If InsertUpdateRecord(DataUpdateEnum.Update, True) Then

                                    PassRetire = True
                                End If

                            Else
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0729")
                                PassRetire = False
                            End If
                        Else
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0730")
                            PassRetire = False
                        End If
                        ' pAutoExpire is passed through to the posting. As in PassCancel, this
                        ' result decides the return value.
                        If PostAcEntriesONBGCancel(pAutoExpire, True, False) Then
                            PassRetire = True
                        Else
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0737")
                            PassRetire = False
                        End If

                        ' As in PassCancel, the guarantee's account is marked Cancelled without
                        ' checking the result of that save.
                        objacct = New bAccounts
                        If objacct.GetRecord(AcNo, Nothing, 0, 0, True, True) Then

                            objacct.Supervisor = Operator_Renamed
                            objacct.Status = AccountStatusEnum.Cancelled
                            objacct.InsertUpdateRecord(DataUpdateEnum.Update)
                        End If
                    End If
                End If
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0733")
                Return False
            End If
Exit_Function:

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRetire", g_modName)
        Finally
            If objacct IsNot Nothing Then
                objacct.Dispose()
                objacct = Nothing
            End If
        End Try
    End Function
End Class
