' Authorises or rejects pending fixed deposit change requests (term extension, maturity/TDS
' account change, due-date change) and applies approved values to the deposit master record. Each
' PassReject method loads the pending row by its auto number, stamps the supervisor, saves the row
' and writes change history. On approval it also calls a private helper that copies the requested
' values from this object onto DepositMaster and saves it. DepositMaster is a shared field, so
' each helper reloads it with GetRecord before changing it. GetExtMaturityAmtnFDRt separately
' works out a maturity date, rate and amount for a new term without saving anything.
#Region "Imports"
Imports System.Math
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
#End Region

Partial Public Class bTrnFixedDeposit
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError so every wrapped exception from this class carries the
    ''' same source name.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTrnFixedDeposit"

    ''' <summary>
    ''' Shared deposit record used by every helper below; after an approval it still holds the
    ''' just-saved deposit, which is where the extension and due-date approvals read ReceiptNumber
    ''' for printing.
    ''' </summary>
    Public DepositMaster As New bDepositMaster

#Region "Method: PassRejectExtension"
    ''' <summary>
    ''' Returns True only when the pending row loads and the authorise save succeeds; it stays False
    ''' if GetRecordByAuto fails or pntPassReject is neither Pass nor Reject. The result reflects
    ''' the transaction-row save, not the outcome of the deposit update or print queue that follow.
    ''' </summary>
    Public Function PassRejectExtension(ByVal pnSpr As Integer, ByVal pnAuto As Integer, _
                                        ByVal pntPassReject As TransactionPassRejectEnum) As Boolean
        Try
            Dim tdtOD As Object = gWorkingDateOfHO()

            PassRejectExtension = False

            Dim dnOption As TrnFDOptionEnum

            ' Every later step works on this object's properties as they stand after this load, so
            ' a failed load changes nothing and returns False.
            If GetRecordByAuto(pnAuto, dnOption) Then
                ' The supervisor and authorised stamp are set before branching, so both approval
                ' and rejection record pnSpr; the reject branch then overrides the flag.
                ExtensionAuthorised = AuthorisedEnum.Authorised
                ExtensionSupervisor = pnSpr
                If pntPassReject = TransactionPassRejectEnum.Pass Then
                    If InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord, TransactionPassRejectEnum.Pass) Then
                        ' On approval pnAuto goes in the first of the two trailing numeric
                        ' arguments; the reject branch passes it in the second, with 0 in the
                        ' first.
                        UpdateChangeHistory(BranchCode, "TRNFIXEDDEPOSIT", Acno, _
                                            pnSpr, AuthorisedEnum.Authorised, AuthorisationNode, pnAuto, 0, Nothing)

                        '=== Update Details In Deposit
                        UpdateDetailsInDeposit()

                        PassRejectExtension = True

                        ' Reloaded so ReceiptNumber reflects the deposit row as just saved by
                        ' UpdateDetailsInDeposit before it is handed to the print queue with type
                        ' 3.
                        DepositMaster.GetRecord(Acno, DepositNumber, 0, Nothing, 0, 0)

                        '=== Print Receipt for FD Extension
                        If AddInPrintQueue(Acno, DepositNumber, 3, _
                        DepositMaster.ReceiptNumber, NewReceiptNumber, ExtensionOperator) Then

                        End If
                        '=== End Receipt

                    End If
                ElseIf pntPassReject = TransactionPassRejectEnum.Reject Then

                    ' Rejection is stored through the same AuthoriseRecord save with the Pass
                    ' argument, so the only difference in the saved row between approval and
                    ' rejection is this flag value and the missing deposit update.
                    ExtensionAuthorised = 9
                    If InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord, TransactionPassRejectEnum.Pass) Then
                        UpdateChangeHistory(BranchCode, "TRNFIXEDDEPOSIT", Acno, pnSpr, AuthorisedEnum.UnAuthorised, AuthorisationNode, 0, pnAuto, Nothing)
                        PassRejectExtension = True
                    End If
                End If
            End If

            ' The returned value is whatever was last assigned to the function name above.
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectExtension", g_modName)
        End Try
    End Function
#End Region

    ''This Function is Called From 520110 from Authorisation Node
#Region "Method: PassRejectAcNoChange"
    ''' <summary>
    ''' Same approve/reject flow as PassRejectExtension, but it stamps Authorised and Supervisor
    ''' instead of the extension fields, applies UpdateDetailsInDepositForAcNoChange, and queues no
    ''' receipt.
    ''' </summary>
    Public Function PassRejectAcNoChange(ByVal pnSpr As Integer, ByVal pnAuto As Integer, _
                                       ByVal pntPassReject As TransactionPassRejectEnum) As Boolean
        Try
            Dim tdtOD As Object = gWorkingDateOfHO()

            PassRejectAcNoChange = False

            Dim dnOption As TrnFDOptionEnum

            If GetRecordByAuto(pnAuto, dnOption) Then
                ' Stamped before branching so a rejection also carries the supervisor; the reject
                ' branch replaces the flag with 9.
                Authorised = AuthorisedEnum.Authorised
                Supervisor = pnSpr
                If pntPassReject = TransactionPassRejectEnum.Pass Then
                    If InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord, TransactionPassRejectEnum.Pass) Then
                        UpdateChangeHistory(BranchCode, "TRNFIXEDDEPOSIT", Acno, _
                                            pnSpr, AuthorisedEnum.Authorised, AuthorisationNode, pnAuto, 0, Nothing)

                        '=== Update Details In Deposit
                        UpdateDetailsInDepositForAcNoChange()

                        PassRejectAcNoChange = True
                    End If
                ElseIf pntPassReject = TransactionPassRejectEnum.Reject Then
                    ' As with extensions, rejection reuses the AuthoriseRecord save with the Pass
                    ' argument, and the flag alone marks the row as rejected.
                    Authorised = 9
                    If InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord, TransactionPassRejectEnum.Pass) Then
                        UpdateChangeHistory(BranchCode, "TRNFIXEDDEPOSIT", Acno, pnSpr, _
                        AuthorisedEnum.UnAuthorised, AuthorisationNode, 0, pnAuto, Nothing)
                        PassRejectAcNoChange = True
                    End If
                End If
            End If

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectAcNoChange", g_modName)
        End Try
    End Function

#End Region

    ''This Function is Called From 082190 from Authorisation Node
#Region "Method: PassRejectDueDateChange"
    ''' <summary>
    ''' Mirrors PassRejectExtension using the extension stamps, but applies
    ''' UpdateDetailsForDueDateChange and queues the receipt with print type 5 instead of 3.
    ''' </summary>
    Public Function PassRejectDueDateChange(ByVal pnSpr As Integer, ByVal pnAuto As Integer,
                                       ByVal pntPassReject As TransactionPassRejectEnum) As Boolean
        Try
            Dim tdtOD As Object = gWorkingDateOfHO()

            PassRejectDueDateChange = False

            Dim dnOption As TrnFDOptionEnum

            If GetRecordByAuto(pnAuto, dnOption) Then
                ExtensionAuthorised = AuthorisedEnum.Authorised
                ExtensionSupervisor = pnSpr
                If pntPassReject = TransactionPassRejectEnum.Pass Then
                    If InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord, TransactionPassRejectEnum.Pass) Then
                        UpdateChangeHistory(BranchCode, "TRNFIXEDDEPOSIT", Acno,
                                            pnSpr, AuthorisedEnum.Authorised, AuthorisationNode, pnAuto, 0, Nothing)

                        '=== Update Details In Deposit
                        UpdateDetailsForDueDateChange()

                        PassRejectDueDateChange = True

                        ' Reload so the receipt number queued below matches the deposit row saved
                        ' by UpdateDetailsForDueDateChange.
                        DepositMaster.GetRecord(Acno, DepositNumber, 0, Nothing, 0, 0)

                        '=== Print Receipt for FD Extension
                        If AddInPrintQueue(Acno, DepositNumber, 5, DepositMaster.ReceiptNumber, NewReceiptNumber, ExtensionOperator) Then

                        End If
                        '=== End Receipt
                    End If
                ElseIf pntPassReject = TransactionPassRejectEnum.Reject Then
                    ExtensionAuthorised = 9
                    If InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord, TransactionPassRejectEnum.Pass) Then
                        UpdateChangeHistory(BranchCode, "TRNFIXEDDEPOSIT", Acno, pnSpr, AuthorisedEnum.UnAuthorised, AuthorisationNode, 0, pnAuto, Nothing)
                        PassRejectDueDateChange = True
                    End If
                End If
            End If

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectDueDateChange", g_modName)
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Moves the deposit's start to EffDate and applies the new maturity values; returns the save
    ''' result, or False when the deposit record is not found.
    ''' </summary>
    Private Function UpdateDetailsForDueDateChange() As Boolean
        Try
            With DepositMaster
                Dim dsDepIntReceivable As Short
                If .GetRecord(Me.Acno, Me.DepositNumber, 0, Nothing, 0, 0) Then
                    ' A missing provision date, or one still equal to the deposit date, simply
                    ' follows the new deposit date. Otherwise it shifts by the same number of days
                    ' the deposit date moves: with the old deposit date on day 100, EffDate on day
                    ' 110 and provision on day 190, DateDiff gives -10, negated to 10, so
                    ' provision becomes day 200.
                    If IsDBNull(.ProvisionDate) OrElse (CDate(.ProvisionDate) = CDate(.DepositDate)) Then
                        .ProvisionDate = Me.EffDate

                    Else
                        ' When the old due date is changed to an earlier date, the old provision date is assumed
                        ' to lie before account opening.
                        ' If the opening date is the provision date and the due date is moved ahead of it, the provision date stays the opening date.
                        ' If the due date moves back by some days, the provision date moves by the same number of days.
                        dsDepIntReceivable = DateDiff(DateInterval.Day, Me.EffDate, CDate(.DepositDate)) * -1
                        ' The shift is held in a Short, so a move larger than the Short range
                        ' (about 32767 days) would overflow on the conversion.
                        .ProvisionDate = DateAdd(DateInterval.Day, dsDepIntReceivable, CDate(.ProvisionDate))
                    End If
                    ' DepositDate is overwritten only after the shift above, because that
                    ' calculation reads the old deposit date.
                    .DepositDate = Me.EffDate
                    .MaturityAmount = Me.ExtMaturityAmount
                    .MaturityDate = Me.ExtMaturityDate
                    .InterestRate = Me.ExtFDRate
                    .ExtConvRenInd = FDExtensionEnum.DueDateChangeExtension ' ("P")

                    UpdateDetailsForDueDateChange = .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                End If
            End With

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDetailsForDueDateChange", g_modName)
        End Try
    End Function

#Region "Method: UpdateDetailsInDeposit"
    ''' <summary>
    ''' This Function Updates The Details In The Deposit Table and Change History.
    ''' </summary>
    Private Function UpdateDetailsInDeposit() As Boolean
        ' Records old and new term values in change history and then writes the extension values
        ' onto the deposit; returns the save result, or False when the deposit is not found.
        Dim cChangeHistory As bChangeHistory
        Dim cRunNumbers As bRunningNumbers

        Try
            cChangeHistory = New bChangeHistory
            cRunNumbers = New bRunningNumbers
            ' The batch id is taken before the deposit lookup, so a number is used even when
            ' GetRecord fails.
            Dim nSlNo As Integer = cRunNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            With DepositMaster
                If .GetRecord(Me.Acno, Me.DepositNumber, 0, Nothing, 0, 0) Then
                    Dim pstrExistingData As String
                    ' Old and new values are joined with "^" in the same order (days, months,
                    ' maturity date, rate, maturity amount), so the two strings line up field by
                    ' field in history.
                    pstrExistingData = CStr(.PeriodDays) & "^" & CStr(.PeriodMonth) & "^" & _
                                       .MaturityDate & "^" & .InterestRate & "^" & .MaturityAmount

                    Dim pstrNewData As String
                    pstrNewData = CStr(Me.NewPeriodDays) & "^" & CStr(Me.NewPeriodMonths) & "^" & _
                                  CStr(Me.ExtMaturityDate) & "^" & CStr(Me.ExtFDRate) & "^" & _
                                  CStr(Me.ExtMaturityAmount)

                    ' History is written before the deposit fields are overwritten so it captures
                    ' the old maturity date, and it is added whether or not the save below
                    ' succeeds.
                    cChangeHistory.AddChanges(Me.mvarBranchCode, nSlNo, "DepositMaster", _
                                              "MaturityDate", CStr(Me.DepositMaster.MaturityDate), _
                                              pstrExistingData, CStr(Me.ExtMaturityDate), pstrNewData, _
                                              Me.Acno, Me.DepositNumber, Me.TrnDate, Me.ExtensionOperator, _
                                              Me.ExtensionSupervisor, 0, 0, DBNull.Value, TransactionTypeEnum.FdExtension, DepositNumber, _
                                              Nothing, Nothing)

                    .MaturityAmount = Me.ExtMaturityAmount
                    .MaturityDate = Me.ExtMaturityDate
                    .PeriodDays = Me.NewPeriodDays
                    .PeriodMonth = Me.NewPeriodMonths
                    .ExtConvRenInd = FDExtensionEnum.ExtensionAutoTransferAcNo '("X")
                    .InterestRate = Me.ExtFDRate
                    UpdateDetailsInDeposit = .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                End If
            End With
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDetailsInDeposit", g_modName)
        Finally
            ' Releases the helper objects on both success and exception.
            cRunNumbers = Nothing
            cChangeHistory = Nothing
        End Try

    End Function
#End Region

#Region "Method: UpdateDetailsInDepositForAcNoChange"
    ''' <summary>
    ''' This Function Updates The Details In The Deposit Table and Change History.
    ''' </summary>
    Private Function UpdateDetailsInDepositForAcNoChange() As Boolean
        ' Runs in two stages. First it updates maturity/TDS accounts, ECS and renewal settings on
        ' the deposit. Only if that save succeeds does it update the interest/maturity payment
        ' batch, whose result then replaces the return value.
        Dim rsData As DataTable = Nothing
        Try
            Dim strBatchNo As String
            With DepositMaster
                Dim strECSDetails() As String
                If .GetRecord(Me.Acno, Me.DepositNumber, 0, Nothing, 0, 0) Then
                    ' IIf evaluates both arguments; a null requested account keeps the account
                    ' already on the deposit.
                    .MaturityCrAcNo = IIf(IsDBNull(Me.MaturityAcNo), .MaturityCrAcNo, Me.MaturityAcNo)
                    .TDSFromAcNo = IIf(IsDBNull(Me.TDSAcNo), .TDSFromAcNo, Me.TDSAcNo)
                    .NoOfRenewal = Me.NoOfRenewal

                    ' ECS settings change only when no forward cheque is issued. The string is
                    ' padded so Left works on short or empty values. A value starting "2^" turns
                    ' ECS on and takes the second "^" field of the first "|" segment as the
                    ' reference ("2^15|..." gives 15). An empty string leaves ECS untouched, and
                    ' any other value clears it.
                    If Me.IsFwdChqIssued = 0 Then
                        If Left(Me.TDIntDistributionStr & Space(20), 2) = "2^" Then
                            .IntThroughECS = True
                            .InterestPayment = 2
                            strECSDetails = Split(Me.TDIntDistributionStr, "|")
                            .ECSRefAuto = GetIntegerValue(Split(strECSDetails(0), "^")(1))
                        ElseIf Me.TDIntDistributionStr = "" Then
                        Else
                            .IntThroughECS = False
                            .InterestPayment = 0
                            .ECSRefAuto = 0
                        End If
                    End If
                    Dim myAccount As New dAccounts
                    Dim myAccountType As New dAccountType
                    ' Renewal settings are copied only when the scheme and account currency allow
                    ' renewal requests. A NoOfRenewal above 2 leaves RenewWithInterest as loaded,
                    ' and a zero period in both months and days clears RenewInstruction.
                    If myAccountType.IsFDRenewalRequestAllowed(DepositMaster.Scheme, myAccount.GetAcCurrency(Me.Acno)) Then
                        .RenewalPeriodMonth = Me.NewPeriodMonths
                        .RenewalPeriodDays = Me.NewPeriodDays
                        If Me.NoOfRenewal <= 2 Then .RenewWithInterest = Me.NoOfRenewal
                        If Me.NewPeriodMonths = 0 And Me.NewPeriodDays = 0 Then .RenewInstruction = 0
                    End If
                    myAccount = Nothing : myAccountType = Nothing

                    ' The approving supervisor is recorded as the correcting operator on the
                    ' deposit.
                    .CorrOperator = Me.Supervisor
                    UpdateDetailsInDepositForAcNoChange = .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                End If
            End With

            If UpdateDetailsInDepositForAcNoChange Then
                With DepositMaster.InterestPaymentDetail
                    If Me.IsFwdChqIssued = 1 Then
                        .TDIntDistributionStr = ""
                    Else
                        ' Text after the first "~" is taken as the batch number and stored in
                        ' PayToName, while the distribution string is cut to end at and include
                        ' that "~": "1^A~B7" gives PayToName "B7" and string "1^A~". This also
                        ' changes Me.TDIntDistributionStr itself.
                        If InStr(Me.TDIntDistributionStr, "~") > 0 Then
                            strBatchNo = Mid$(Me.TDIntDistributionStr, InStr(Me.TDIntDistributionStr, "~") + 1)
                            Me.TDIntDistributionStr = Mid$(Me.TDIntDistributionStr, 1, InStr(Me.TDIntDistributionStr, "~"))
                        Else
                            strBatchNo = ""
                        End If
                        .PayToName = strBatchNo
                        .TDIntDistributionStr = Me.TDIntDistributionStr
                    End If
                    .TDMatDistributionStr = Me.TDMatDistributionStr
                    ' The third argument is True when no forward cheque was issued.
                    UpdateDetailsInDepositForAcNoChange = .UpdateIntMatAcNosInBatch(Me.Acno, Me.DepositNumber, Not CBool(Me.IsFwdChqIssued), True)
                    ' Copying to the account's other deposits happens only for an HUF bank. The
                    ' current deposit is skipped, and the results of those extra calls are
                    ' ignored, so the return value reflects only this deposit.
                    If Me.ApplyToAllDeposits = 1 Then
                        Dim myBank As New bBankParameters
                        myBank.GetRecord()
                        If myBank.BankNature = BankNatureEnum.HUF Then
                            Dim mydTrnFixedDeposit As New Solroza.Banking.CBS.CBSData.dTrnFixedDeposit
                            rsData = mydTrnFixedDeposit.GetAllDepositNosForIntPayDetailsUpdate(Me.Acno)
                            mydTrnFixedDeposit = Nothing
                            If Not (rsData Is Nothing) AndAlso rsData.Rows.Count > 0 Then
                                For Each dr As DataRow In rsData.Rows
                                    If dr("DepositNumber") <> Me.DepositNumber Then
                                        .UpdateIntMatAcNosInBatch(Me.Acno, CShort(dr("DepositNumber")), Not CBool(Me.IsFwdChqIssued), True)
                                    End If
                                Next
                            End If
                        End If
                        myBank = Nothing
                    End If
                End With
            End If

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDetailsInDepositForAcNoChange ", g_modName)
        Finally
            ' The DataTable is cleared and disposed whether the method succeeds or throws.
            If (Not rsData Is Nothing) Then
                rsData.Clear()
                rsData.Dispose()
                rsData = Nothing
            End If
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Derives the maturity date by adding pIntDepDays and then pIntDepMth to pdtDepositDate (for
    ''' example, plus 10 days, then plus 6 months), looks up the rate and computes the maturity
    ''' amount. The date is always set; the rate and amount outputs are set only when the deposit
    ''' record loads, and the amount is returned only when it is nonzero, otherwise 0 is returned
    ''' and pCurMaturityAmt is left unchanged.
    ''' </summary>
    Public Function GetExtMaturityAmtnFDRt(ByVal pAcNo As Double, ByVal pDepositNumber As Short, ByVal pdtDepositDate As Object, _
                                           ByVal pIntDepDays As Short, ByVal pIntDepMth As Short, ByVal pCurDepAmt As Decimal, _
                                           ByRef pdtMatDate As Object, ByRef pCurMaturityAmt As Decimal, ByRef pSglFDRate As Single) As Decimal

        ' Calculate renewed FD maturity amount with new interest rate which is applicable as on deposit date
        ' for individual deposit (due to flexi first deposit prior to renewal)
        ' for new deposit in case of auto renewal

        Dim cDeposits As bDepositMaster
        Dim cFDInterestRate As bFDInterestRate
        Dim mycAcType As bAccountType

        Try
            Dim curMaturityAmount As Decimal
            Dim nFDRate As Single
            Dim pCurrency As String

            ' A non-positive day count means the term begins from the deposit date itself before
            ' months are added.
            If IsDBNull(pIntDepDays) Or pIntDepDays <= 0 Then
                pdtMatDate = CDate(pdtDepositDate)
            Else
                pdtMatDate = DateAdd(DateInterval.Day, pIntDepDays, pdtDepositDate)
            End If

            If IsDBNull(pIntDepMth) Or pIntDepMth <= 0 Then
            Else
                pdtMatDate = DateAdd(DateInterval.Month, pIntDepMth, pdtMatDate)
            End If

            pCurrency = gAcCurrency(pAcNo)
            cDeposits = New bDepositMaster
            cFDInterestRate = New bFDInterestRate
            mycAcType = New bAccountType

            With cDeposits
                If .GetRecord(pAcNo, pDepositNumber, 0, Nothing, 0, 0) Then
                    ' The rate is looked up by the deposit's interest pattern for the given
                    ' deposit date, pCurDepAmt and the new term in days and months.
                    nFDRate = cFDInterestRate.GetInterestRate(.InterestPattern, pdtDepositDate, pCurDepAmt, pIntDepDays, pIntDepMth, False)
                    ' Scheme nature "F" is computed as cumulative with no installment, and
                    ' anything else as a recurring deposit using InstallmentAmount. In both cases
                    ' the principal is the stored DepositAmount rather than pCurDepAmt.
                    If .SchemeNature = "F" Then
                        curMaturityAmount = .GetMaturity(TDNatureEnum.Cumulative, .AccountType, cDeposits.DepositAmount, pIntDepMth, _
                                            pIntDepDays, pdtDepositDate, pdtMatDate, nFDRate, .InterestIndicator, _
                                            .InterestFrequency, IIf(.InterestReference = 0, False, True), _
                                            0, pCurrency, False, True)
                    Else
                        curMaturityAmount = .GetMaturity(TDNatureEnum.RecurringDeposit, .AccountType, cDeposits.DepositAmount, pIntDepMth, _
                                        pIntDepDays, pdtDepositDate, pdtMatDate, nFDRate, .InterestIndicator, _
                                        .InterestFrequency, IIf(.InterestReference = 0, False, True), _
                                        .InstallmentAmount, pCurrency, False, True)
                    End If

                    ' Rounding is applied only when the scheme and currency record exists and has
                    ' a nonzero round-off setting.
                    If mycAcType.GetRecord(cDeposits.Scheme, pCurrency) Then
                        If mycAcType.MaturityAmountRoundOff <> 0 Then
                            curMaturityAmount = RoundOff(curMaturityAmount, mycAcType.MaturityAmountRoundOff)
                        End If
                    End If
                    mycAcType = Nothing
                    ' A zero amount leaves the function result and pCurMaturityAmt untouched.
                    If IsDBNull(curMaturityAmount) Or curMaturityAmount = 0 Then
                        curMaturityAmount = 0
                    Else
                        GetExtMaturityAmtnFDRt = curMaturityAmount
                        pCurMaturityAmt = curMaturityAmount
                    End If
                    If IsDBNull(nFDRate) Then
                        pSglFDRate = 0
                    Else
                        pSglFDRate = nFDRate
                    End If
                End If
            End With
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetExtMaturityAmtnFDRt", g_modName)
        Finally
            ' Releases the helper objects on both success and exception.
            cDeposits = Nothing
            cFDInterestRate = Nothing
            mycAcType = Nothing
        End Try
    End Function

End Class
