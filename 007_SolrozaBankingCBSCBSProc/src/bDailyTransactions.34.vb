' Business-layer daily-transaction methods: query and update wrappers that pass their filters to
' dDailytransactions and return its results, and private validators that check remittance,
' pay-order, stop-payment and third-party product entries against the instance's current
' transaction fields. The validators start from True, append each failed rule's message to
' ErrorStr followed by "|", and usually keep checking, so one call can report several problems;
' only some rules exit early. setLoanRecValues splits the current transaction amount across the
' loan's outstanding dues and stores the split in the mvarLoanRec fields. Every method sends any
' exception through LANVOVEXError with its own name and g_modName and rethrows the result.
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.SqlClient
Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Returns the MICR rows that the data layer selects for authorisation, filtered by option,
    ''' branch, scroll, date and the account list string, which is passed through as given.
    ''' </summary>
    Public Function GetListToAuthoriseMICRData(ByVal pOptionId As Short, ByVal pBranchId As Integer, ByVal pScrollID As Integer, ByVal pTrnDate As Object, ByVal pAcnoList As String) As DataTable
        Dim l_DataTable As New DataTable
        Try
            Dim oDtrns As New dDailytransactions

            l_DataTable = oDtrns.GetListToAuthoriseMICRData(pOptionId, pBranchId, pScrollID, pTrnDate, pAcnoList)

            ' An empty result is turned into Nothing rather than an empty table, so callers must
            ' test for Nothing before reading rows.
            If l_DataTable Is Nothing OrElse l_DataTable.Rows.Count = 0 Then
                Return Nothing
            End If

            Return l_DataTable

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToAuthoriseMICRData", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns True unless a positive branch city code is known and no clearing bank is recorded
    ''' for that city and bank code; when the city cannot be resolved, the bank code is accepted
    ''' without a lookup.
    ''' </summary>
    Private Function ValidBankCode(ByVal pBranchCode As Integer, ByVal pClgBankCode As Short) As Boolean
        Dim l_bClgBanks As New bClearingBanks
        Dim l_blnRecordExists As Boolean
        Try
            ValidBankCode = True
            ' BranchCityCode is kept on the instance and looked up only while it is still zero, so
            ' later calls on the same object reuse the first city found.
            If BranchCityCode = 0 Then BranchCityCode = Me.getBranchCityId(pBranchCode)
            If BranchCityCode > 0 Then
                l_blnRecordExists = l_bClgBanks.GetRecordByCity_BankCode(BranchCityCode, pClgBankCode)
                If Not l_blnRecordExists Then
                    ValidBankCode = False
                End If
            End If
            l_bClgBanks = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidBankCode", g_modName)
        End Try

    End Function
    ''' <summary>
    ''' Convenience overload that passes zero for both transaction-number bounds and both
    ''' account-type bounds to the full overload below.
    ''' </summary>
    Public Function GetIwdClgListToUpdateChequeDate_Part(ByVal pBranchId As Integer) As DataTable
        Dim l_DataTable As DataTable = Nothing

        Try
            l_DataTable = GetIwdClgListToUpdateChequeDate_Part(pBranchId, 0, 0, 0, 0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIwdClgListToUpdateChequeDate_Part", g_modName)
        End Try
        Return l_DataTable
    End Function
    ''' <summary>
    ''' Fetches inward clearing rows for cheque-date updating, limited by branch, transaction-number
    ''' range and account-type range; the table comes back as the data layer returns it, with no
    ''' empty-to-Nothing conversion.
    ''' </summary>
    Public Function GetIwdClgListToUpdateChequeDate_Part(ByVal pBranchId As Integer, ByVal pFromTrnNo As Long, ByVal pToTrnNo As Long, ByVal pFromAcType As Integer, ByVal pToAcType As Integer) As DataTable
        Dim l_DataTable As DataTable = Nothing

        Try
            Dim l_dDailyTransactions As New dDailytransactions
            l_DataTable = l_dDailyTransactions.GetIwdClgListToUpdateChequeDate_Part(pBranchId, pFromTrnNo, pToTrnNo, pFromAcType, pToAcType)
            l_dDailyTransactions = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIwdClgListToUpdateChequeDate_Part", g_modName)
        End Try
        Return l_DataTable
    End Function
    ''' <summary>
    ''' Passes the branch and the transaction list string straight to the data layer and returns its
    ''' success flag unchanged.
    ''' </summary>
    Public Function UpdateChqDate_PartiForIwdClg(ByVal pBranchId As Integer, ByVal pTransList As String) As Boolean
        Try
            Dim l_dDailyTransactions As New dDailytransactions
            UpdateChqDate_PartiForIwdClg = l_dDailyTransactions.UpdateChqDate_PartiForIwdClg(pBranchId, pTransList)
            l_dDailyTransactions = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateChqDate_PartiForIwdClg", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Decides whether a cheque is under an active stop-payment instruction by reading the stop
    ''' records for the branch, account, cheque number and alpha; returns False when no row matches.
    ''' </summary>
    Private Function IsChequeAlreadyStopPayed(ByVal pBranchId As Integer, ByVal pAcno As Double, ByVal pChequeNumber As Integer, ByVal pChequeAlpha As String) As Boolean
        Dim dr As DataRow
        Dim j As Short
        Dim l_stop_len As Short
        Dim l_odStopPayment As dStopPayment
        Dim l_rec As New DataTable
        Dim l_str As String

        Try
            l_odStopPayment = New dStopPayment
            l_rec = l_odStopPayment.GetStopListToValidateInTrns(pBranchId, pAcno, pChequeNumber, pChequeAlpha)

            If Not l_rec Is Nothing AndAlso l_rec.Rows.Count <> 0 Then
                For Each dr In l_rec.Rows
                    ' PaidInd holds one status character per cheque in the stopped series; a
                    ' DBNull, blank or empty value is normalised to "".
                    l_str = If(IsDBNull(dr!PaidInd) = True, "", If(Trim(dr!PaidInd) = "", "", dr!PaidInd))
                    ' A stop record with no status characters counts as stopping the cheque
                    ' outright.
                    If l_str = "" Then
                        IsChequeAlreadyStopPayed = True
                        Exit Function
                    End If
                    l_stop_len = Len(l_str)
                    ' Character j describes cheque ChequeNumber + j - 1, so with ChequeNumber 100
                    ' and PaidInd "103", cheque 101 maps to "0" and is reported stopped, while
                    ' cheque 102 maps to "3" and that record is skipped.
                    For j = 1 To l_stop_len
                        If dr!ChequeNumber + j - 1 = pChequeNumber Then
                            If Mid(l_str, j, 1) = "0" Then
                                IsChequeAlreadyStopPayed = True
                                Exit Function
                            ElseIf Mid(l_str, j, 1) = "3" Then
                                Exit For
                            End If
                        End If
                    Next
                Next
            End If
            l_rec = Nothing
            l_odStopPayment = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsChequeAlreadyStopPayed", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Validates the pay order named by the current remittance details: it must exist for the
    ''' pay-order branch and account, and its crossing mark must not be 1.
    ''' </summary>
    Private Function IsValidPOCrossingType() As Boolean
        Try
            IsValidPOCrossingType = True
            Dim l_RemitDetails As New bTrnRemitDetails
            With l_RemitDetails
                ' The leading 2 is passed to the lookup as given; when no record matches, Trn0433
                ' is added and the crossing rule is not checked.
                If Not .GetRecordByInstrNo_Alpha(2, _
                   PayOrderDetails.BranchCode, AcNo, RemitDetails.InstrumentNumber, RemitDetails.InstrumentAlpha) Then
                    IsValidPOCrossingType = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0433") & "|"
                    Exit Function
                End If
                ' CrossMarking is read from the record just loaded by GetRecordByInstrNo_Alpha, so
                ' it is only meaningful after a successful lookup.
                If .CrossMarking = 1 Then
                    IsValidPOCrossingType = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0434") & "|"
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidPOCrossingType", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Validates MTTT transfer entries: the remitting branch must differ from the current branch,
    ''' the advice date must be present and recent, and the schedule type and schedule number must
    ''' pass.
    ''' </summary>
    Private Function IsValidMTTTFORTransfer() As Boolean
        Try
            IsValidMTTTFORTransfer = True
            With RemitDetails
                ' A remittance from the branch posting the transaction is rejected, but checking
                ' continues so the date rules can add their messages too.
                If .RemBranchCode = mvarBranchCode Then
                    IsValidMTTTFORTransfer = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0178") & "|"
                End If
                If IsDateNull(.AdviceDate) Then
                    IsValidMTTTFORTransfer = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0199") & "|"
                ElseIf CDate(.AdviceDate) < DateAdd(DateInterval.Year, -1, CDate(mvarTrnDate)).AddDays(1) Then
                    IsValidMTTTFORTransfer = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0296") & "|"
                End If
                ' A blank schedule type is allowed only when _BankNature is 10; otherwise it fails
                ' with Trn0174 and the schedule number check is skipped.
                If _BankNature <> 10 Then
                    If Trim(.ScheduleType) = "" Then
                        IsValidMTTTFORTransfer = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0174") & "|"
                        Exit Function
                    End If
                End If
                Dim l_blnValidSchNo As Boolean
                ' Payments and receipts check the schedule number against different remittance
                ' parameters, both on the "DR" side; any other voucher type skips this check.
                Select Case mvarVoucherType
                    Case VoucherTypesEnum.MTTT_TransferPayment
                        l_blnValidSchNo = IsValidScheduleNumber(BranchCode, .ScheduleType, AcNo, "DR", RemittanceParam.MTTT_Pmt)
                        If Not l_blnValidSchNo Then IsValidMTTTFORTransfer = False : Exit Function
                    Case VoucherTypesEnum.MTTT_TransferReceipt
                        l_blnValidSchNo = IsValidScheduleNumber(BranchCode, .ScheduleType, AcNo, "DR", RemittanceParam.MTTT_Rec)
                        If Not l_blnValidSchNo Then IsValidMTTTFORTransfer = False : Exit Function
                End Select
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidMTTTFORTransfer", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Pass-through that returns the data layer's total for the given MTTT indicator,
    ''' issue-or-payment indicator and branch.
    ''' </summary>
    Public Function GetTotalMTTTIssueOrPaymentAmt(ByVal pMTTTInd As Short, ByVal pIssPayInd As Short, ByVal pBranchId As Integer) As Decimal
        Try
            Dim l_odTransaction As New dDailytransactions
            GetTotalMTTTIssueOrPaymentAmt = l_odTransaction.GetTotalMTTTIssueOrPaymentAmt(pMTTTInd, pIssPayInd, pBranchId)
            l_odTransaction = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalMTTTIssueOrPaymentAmt", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Splits mvarAmount across the loan's unrecovered principal, interest, charges and penal in
    ''' the order given by the recovery pattern, writing the parts into the mvarLoanRec fields.
    ''' </summary>
    Private Function setLoanRecValues() As Boolean
        Try
            Dim RecAmount As Decimal
            Dim DuePrin As Decimal
            '......Due Values......
            Dim DueInt As Decimal
            Dim DueChrg As Decimal
            Dim DuePnl As Decimal
            '......Silent....
            Dim DueSilentCharges As Decimal
            Dim DueSilentInt As Decimal
            Dim DueSilentPen As Decimal
            '.........Shadow........
            Dim ShadowCharges As Decimal
            Dim ShadowInt As Decimal
            Dim ShadowPen As Decimal
            Dim shadowPrin As Decimal
            '...........................
            Dim RecPrin As Decimal
            Dim RecInt As Decimal
            Dim RecChrg As Decimal
            Dim RecPnl As Decimal
            Dim dueAmt As Decimal
            Dim recAmt As Decimal
            Dim TotalDuePrin As Decimal
            Dim TotalDueInt As Decimal
            Dim TotalDueChrg As Decimal
            Dim TotalDuePnl As Decimal
            Dim l_RecoverySettings As String
            Dim str As String
            Dim l_loanDetails As New bLoanDetails
            If IsNothing(Accounts) OrElse IsNothing(Accounts.LoanDetails) Then
                Accounts.GetRecord(AcNo)
            End If
            ' The pattern comes from the account's loan details, then from the account type and
            ' currency setting, and finally falls back to "3421", meaning charges, penal,
            ' interest, then principal.
            l_RecoverySettings = Accounts.LoanDetails.LoanRepPattern
            If String.Concat(l_RecoverySettings, "").Trim = "" Then
                Dim l_dlt As New dAccountType
                l_RecoverySettings = l_dlt.GetLoanRepPattern(mvarAcType, Accounts.CurrencyCode)
            End If
            If l_RecoverySettings = "" Then
                l_RecoverySettings = "3421"
            End If
            ' If the loan record for mvarAcNo cannot be loaded, none of the mvarLoanRec fields are
            ' changed.
            If l_loanDetails.GetRecord(mvarAcNo) Then
                RecAmount = mvarAmount
                recAmt = mvarAmount
                With l_loanDetails
                    DuePrin = .DuePrinciple
                    DueInt = .DueInterest
                    DueChrg = .DueCharges
                    DuePnl = .DuePenal
                    DueSilentCharges = .DueSilentCharges
                    DueSilentInt = .DueSilentInterest
                    DueSilentPen = .DueSilentPenal
                    RecPrin = .RecPrinciple
                    RecInt = .RecInterest
                    RecChrg = .RecCharges
                    RecPnl = .RecPenal
                    shadowPrin = .ShadowPrinciple
                    ShadowCharges = .ShadowCharges
                    ShadowInt = .ShadowInterest
                    ShadowPen = .ShadowPenal
                    TotalDuePrin = DuePrin + DueInt + DueChrg + DuePnl + DueSilentCharges + DueSilentInt + DueSilentPen
                    TotalDueInt = RecPrin + RecInt + RecChrg + RecPnl + ShadowCharges + ShadowInt + ShadowPen + shadowPrin
                    ' Each outstanding figure is the due amount minus what has already been
                    ' recovered; the due and recovered totals computed just above do not take part
                    ' in the split.
                    dueAmt = DuePrin - RecPrin
                    DueInt = DueInt - RecInt
                    DueChrg = DueChrg - RecChrg
                    DuePnl = DuePnl - RecPnl
                End With
                ' When nothing is outstanding under any head, the whole amount is treated as
                ' principal.
                If dueAmt > 0 Or DueInt > 0 Or DueChrg > 0 Or DuePnl > 0 Then

                    ' Only a four-character pattern is split; any other length leaves the
                    ' mvarLoanRec fields unchanged.
                    If Len(l_RecoverySettings) = 4 Then
                        str = Mid(l_RecoverySettings, 1, 1)
                        Dim RecoverInt As Decimal
                        ' Each digit takes the smaller of its outstanding head and the remaining
                        ' amount. Example with "3421", amount 1000 and outstanding charges 100,
                        ' penal 50, interest 300, principal 2000: charges 100, penal 50, interest
                        ' 300, principal 550, leaving 0.
                        For i As Short = 1 To 4
                            If RecAmount > 0 Then
                                str = Mid(l_RecoverySettings, i, 1)
                                If str = "1" Then
                                    mvarLoanRecPrinciple = dueAmt
                                    If dueAmt >= RecAmount Then mvarLoanRecPrinciple = RecAmount
                                    RecoverInt = RecoverInt + mvarLoanRecPrinciple
                                    RecAmount = RecAmount - mvarLoanRecPrinciple
                                End If
                                If str = "2" Then
                                    mvarLoanRecInterest = DueInt
                                    If DueInt >= RecAmount Then mvarLoanRecInterest = RecAmount
                                    RecAmount = RecAmount - mvarLoanRecInterest
                                    RecoverInt = RecoverInt - mvarLoanRecInterest
                                End If
                                If str = "3" Then
                                    mvarLoanRecCharges = DueChrg
                                    If DueChrg >= RecAmount Then mvarLoanRecCharges = RecAmount
                                    RecoverInt = RecoverInt + mvarLoanRecCharges
                                    RecAmount = RecAmount - mvarLoanRecCharges
                                End If
                                If str = "4" Then
                                    mvarLoanRecPenal = DuePnl
                                    If DuePnl >= RecAmount Then mvarLoanRecPenal = RecAmount
                                    RecAmount = RecAmount - mvarLoanRecPenal
                                    RecoverInt = RecoverInt - mvarLoanRecPenal
                                End If
                            End If

                        Next
                        ' Any amount left after all four heads are met is added to principal, so
                        ' with 1000 against outstanding charges of only 100, principal receives
                        ' 900.
                        If RecAmount > 0 Then mvarLoanRecPrinciple = mvarLoanRecPrinciple + RecAmount
                    End If
                Else
                    mvarLoanRecPrinciple = mvarAmount
                End If
            End If
            l_loanDetails = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "setLoanRecValues", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Builds multi-account statement rows and, unless only nil-transaction accounts are requested,
    ''' fills a running balance and a "By - " or "To - " particulars prefix into each row in place.
    ''' </summary>
    Public Function GetStatementListForMultipleAc(ByVal pBranchCode As Integer, ByVal pWorkingDate As Object, ByVal pFromAc As Double, ByVal pToAc As Double, ByVal pFromDate As Object, ByVal pToDate As Object, _
                                                  ByVal pCloseInd As Short, ByVal pOnlyNillTrnAc As Boolean, ByVal pTerminalID As Integer, ByVal pUserID As Integer, Optional ByVal mIsByFreq As Boolean = False) As DataTable
        Dim l_DataTable As New DataTable
        Try
            Dim odrsStat As dDailytransactions
            odrsStat = New dDailytransactions
            ' The frequency-wise query does not take pFromDate; only the other query uses the
            ' from-date.
            If mIsByFreq Then
                l_DataTable = odrsStat.GetStatementListForMultipleAcFreqWise(pBranchCode, pWorkingDate, pFromAc, pToAc, pToDate, pCloseInd, pOnlyNillTrnAc, pTerminalID, pUserID)
            Else
                l_DataTable = odrsStat.GetStatementListForMultipleAc(pBranchCode, pWorkingDate, pFromAc, pToAc, pFromDate, pToDate, pCloseInd, pOnlyNillTrnAc, pTerminalID, pUserID)
            End If
            ' An empty result is returned as Nothing, so the balance pass below always has at
            ' least one row.
            If l_DataTable Is Nothing OrElse l_DataTable.Rows.Count = 0 Then
                Return Nothing
            End If
            ' For the nil-transaction listing the rows are returned exactly as the data layer
            ' produced them.
            If pOnlyNillTrnAc Then
            Else
                Dim drow As DataRow
                Dim mBalance As Decimal
                Dim OldacNo As Double
                For Each drow In l_DataTable.Rows
                    ' The running balance restarts from opbal, or 0 when it is DBNull, whenever
                    ' AcNo differs from the previous row, so each account's rows must be
                    ' contiguous; OldacNo starts at 0, so the first row always resets.
                    If OldacNo = 0 Or OldacNo <> drow("AcNo") Then
                        mBalance = 0
                        mBalance = IIf(IsDBNull(drow("opbal")), 0, drow("opbal"))
                    End If
                    ' Type 26 rows change the balance only when basetype is 6; otherwise they show
                    ' the balance unchanged.
                    If drow("Type") = 26 Then 'Open/Close Duplicate line
                        If drow("basetype") = 6 Then 'for close account
                            mBalance = mBalance + IIf(drow("CrDr") < 4, drow("Amount"), -drow("Amount"))
                        Else
                            mBalance = mBalance + 0
                        End If
                    Else
                        ' CrDr below 4 adds the amount and 4 or above subtracts it. Example: opbal
                        ' 500, then 200 with CrDr 1, then 50 with CrDr 5 gives balances 700 and
                        ' 650.
                        mBalance = mBalance + IIf(drow("CrDr") < 4, drow("Amount"), -drow("Amount"))
                    End If
                    drow("Balance") = mBalance
                    ' The prefix follows the same CrDr split as the balance, and the combined text
                    ' is cut to 100 characters.
                    If drow("crdr") < 4 Then
                        drow("Particulars") = Left("By - " & IIf(IsDBNull(drow("TrnType")), "", drow("TrnType")) & " " & drow("Particulars"), 100)
                    ElseIf drow("crdr") > 3 Then
                        drow("Particulars") = Left("To - " & IIf(IsDBNull(drow("TrnType")), "", drow("TrnType")) & " " & drow("Particulars"), 100)
                    End If
                    OldacNo = drow("AcNo")
                Next
            End If
            Return l_DataTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatementListForMultipleAc", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's rows for the branch, date and transaction number, or Nothing when
    ''' there are none.
    ''' </summary>
    Public Function GetListForOLTASTrns(ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByVal pTransNo As Integer) As DataTable
        Dim l_DataTable As New DataTable
        Try
            Dim oDtrns As New dDailytransactions

            l_DataTable = oDtrns.GetListForOLTASTrns(pBranchCode, pTrnDate, pTransNo)

            If l_DataTable Is Nothing OrElse l_DataTable.Rows.Count = 0 Then
                Return Nothing
            End If

            Return l_DataTable

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForOLTASTrns", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Validates the third-party product transaction against its product master: name present,
    ''' minimum amounts, and the period, units, principal, received amount and rate within the
    ''' master's ranges and multiples.
    ''' </summary>
    Private Function IsValidForTPPTrn() As Boolean
        Dim l_bTPPMaster As New bThirdPartyProductMaster
        Try
            IsValidForTPPTrn = True
            l_bTPPMaster = New bThirdPartyProductMaster
            ' All limits come from the master record loaded here; when the product code is not
            ' found, only Trn0447 is reported.
            If l_bTPPMaster.GetRecord(ThirdPartyProdTrn.ProductCode) Then
                With ThirdPartyProdTrn
                    If .ApplicantName = "" Then
                        IsValidForTPPTrn = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0435") & "|"
                    End If
                    If .PrincipalAmount < l_bTPPMaster.MinPrinAmt Then
                        IsValidForTPPTrn = False
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0436"), l_bTPPMaster.MinPrinAmt) & "|"
                    End If
                    If .AmountReceive < l_bTPPMaster.MinRecAmt Then
                        IsValidForTPPTrn = False
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0437"), l_bTPPMaster.MinRecAmt) & "|"
                    End If
                    ' The period is checked only when one of its parts is entered, and PeriodID
                    ' picks which part is compared with the master range: 1 days, 2 months, 3
                    ' years; any other PeriodID skips the period check.
                    If .PeriodDays > 0 Or .PeriodMonth > 0 Or .PeriodYear > 0 Then
                        If l_bTPPMaster.PeriodID = 1 Then
                            If .PeriodDays >= l_bTPPMaster.MinPeriod And .PeriodDays <= l_bTPPMaster.MaxPeriod Then
                            Else
                                IsValidForTPPTrn = False
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0438"), l_bTPPMaster.MinPeriod, l_bTPPMaster.MaxPeriod) & "|"
                            End If
                        ElseIf l_bTPPMaster.PeriodID = 2 Then
                            If .PeriodMonth >= l_bTPPMaster.MinPeriod And .PeriodMonth <= l_bTPPMaster.MaxPeriod Then
                            Else
                                IsValidForTPPTrn = False
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0438"), l_bTPPMaster.MinPeriod, l_bTPPMaster.MaxPeriod) & "|"
                            End If
                        ElseIf l_bTPPMaster.PeriodID = 3 Then
                            If .PeriodYear >= l_bTPPMaster.MinPeriod And .PeriodYear <= l_bTPPMaster.MaxPeriod Then
                            Else
                                IsValidForTPPTrn = False
                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0438"), l_bTPPMaster.MinPeriod, l_bTPPMaster.MaxPeriod) & "|"
                            End If
                        End If
                    End If
                    ' Each range-and-multiple pair is checked only for a positive value, and the
                    ' range and multiple messages are added independently. Example: UnitInMultiple
                    ' 5 and Units 12 gives 12 Mod 5 = 2, so Trn0440 is added.
                    If .Units > 0 Then
                        If .Units >= l_bTPPMaster.MinUnit And .Units <= l_bTPPMaster.MaxUnit Then
                        Else
                            IsValidForTPPTrn = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0439"), l_bTPPMaster.MinUnit, l_bTPPMaster.MaxUnit) & "|"
                        End If
                        If .Units Mod l_bTPPMaster.UnitInMultiple <> 0 Then
                            IsValidForTPPTrn = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0440"), l_bTPPMaster.UnitInMultiple) & "|"
                        End If
                    End If
                    If .PrincipalAmount > 0 Then
                        If .PrincipalAmount >= l_bTPPMaster.MinPrinAmt And .PrincipalAmount <= l_bTPPMaster.MaxPrinAmt Then
                        Else
                            IsValidForTPPTrn = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0441"), l_bTPPMaster.MinPrinAmt, l_bTPPMaster.MaxPrinAmt) & "|"
                        End If
                        If .PrincipalAmount Mod l_bTPPMaster.PrinInMultiple <> 0 Then
                            IsValidForTPPTrn = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0442"), l_bTPPMaster.PrinInMultiple) & "|"
                        End If
                    End If
                    If .AmountReceive > 0 Then
                        If .AmountReceive >= l_bTPPMaster.MinRecAmt And .AmountReceive <= l_bTPPMaster.MaxRecAmt Then
                        Else
                            IsValidForTPPTrn = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0443"), l_bTPPMaster.MinRecAmt, l_bTPPMaster.MaxRecAmt) & "|"
                        End If
                        If .AmountReceive Mod l_bTPPMaster.RecInMultiple <> 0 Then
                            IsValidForTPPTrn = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0444"), l_bTPPMaster.RecInMultiple) & "|"
                        End If
                    End If
                    If .RateID > 0 Then
                        If .RateID >= l_bTPPMaster.MinRate And .RateID <= l_bTPPMaster.MaxRate Then
                        Else
                            IsValidForTPPTrn = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0445"), l_bTPPMaster.MinRate, l_bTPPMaster.MaxRate) & "|"
                        End If
                        If .RateID Mod l_bTPPMaster.RateInMultiple <> 0 Then
                            IsValidForTPPTrn = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0446"), l_bTPPMaster.RateInMultiple) & "|"
                        End If
                    End If
                End With
            Else
                ' A missing product master fails validation without checking any field of the
                ' transaction.
                IsValidForTPPTrn = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0447") & "|"
            End If
            l_bTPPMaster = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForTPPTrn", g_modName)
        End Try
    End Function

End Class
