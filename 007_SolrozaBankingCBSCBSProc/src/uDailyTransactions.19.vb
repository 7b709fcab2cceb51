' Validates and prepares a daily banking transaction held in the fields of uDailyTransactions, and
' moves daily records through the data layer. The balance-short check works out the balance left
' after the debit from the clear, frozen, flexi and drawing-power figures, then passes, fails or
' warns according to the account's and account type's passing indicators. The validation routines
' add pipe-ended messages to the shared ErrorStr and WarningMessages strings rather than raising,
' so callers read those strings after a False result. Other routines reset the fields, fill
' remittance and signatory descriptions from lookup classes, check locker details, and call
' dDailytransactions for totals, fetches and the monthly transfer.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports System
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class uDailyTransactions
	Inherits BusinessCommon

	'local variable(s) to hold property value(s)


    Public Function IsValidForBalanceShort(Optional ByVal blnFromDeletionMarking As Boolean = False) As Boolean

        ' ***********************************************************************************
        ' Sub Name       : IsValidForBalanceShort
        ' Parameter List :
        '
        ' Description    : Check Drawing Power , Balance Short etc.
        ' Return Value   : True / False
        ' ***********************************************************************************
        Dim objBankAcPattern As New bAccountTypeBr
        ' Only the account-type lookup result below needs this flag; the decision rests on the
        ' passing indicators and balances.
        Dim blnFound As Boolean
        Dim intAcType As Short
        Dim curBalance As Decimal
        Dim curDP As Decimal
        Dim curPendingClg As Decimal
        Try
            ' For loans at Pune or Andra banks, only a deletion marking of a nature below DEBIT
            ' passes at once; every other case goes through the full check.
            If (GetBankNature() = EnumClass.BankNatureEnum.Pune Or GetBankNature() = EnumClass.BankNatureEnum.Andra) And _
            Accounts.BaseType = EnumClass.AccountNatureTypes.Loans Then
                If blnFromDeletionMarking Then
                    If mvarCrDr < EnumClass.TransactionNatureEnum.DEBIT Then
                        ' receipt's passing
                        IsValidForBalanceShort = True
                        Exit Function
                    Else
                        ' payment's deletion marking
                    End If
                End If
                
            Else
                ' In all other cases, any account whose base type falls outside the range
                ' DepositAc to Loans passes at once. A deletion marking also passes for natures
                ' above CORRECTIONCR, and a normal passing also passes for natures below DEBIT.
                If blnFromDeletionMarking Then
                    If mvarCrDr > EnumClass.TransactionNatureEnum.CORRECTIONCR Or _
                        (Accounts.BaseType < EnumClass.AccountNatureTypes.DepositAc Or Accounts.BaseType > EnumClass.AccountNatureTypes.Loans) Then
                        IsValidForBalanceShort = True
                        Exit Function
                    End If
                ElseIf mvarCrDr < EnumClass.TransactionNatureEnum.DEBIT Or _
            (Accounts.BaseType < EnumClass.AccountNatureTypes.DepositAc Or Accounts.BaseType > EnumClass.AccountNatureTypes.Loans) Then
                    IsValidForBalanceShort = True
                    Exit Function
                End If
            End If

            ' The account type comes from the class's default member, indexed by the account
            ' number.
            intAcType = Me(mvarAcNo)
            With Accounts.AccountMaster
                Dim objPI As EnumClass.PassingIndicatorEnum
                Dim objPIE As EnumClass.PassingIndicatorEnum
                objPI = Accounts.StatisticsCodes.PassingIndicator
                objBankAcPattern = New bAccountTypeBr
                ' The account type's setup for this branch and currency supplies the withdrawal
                ' passing indicator, objPIE. Later steps weigh it alongside the account's own
                ' indicator, objPI.
                blnFound = objBankAcPattern.GetRecord(intAcType, mvarBranchCode, Accounts.CurrencyCode, True)
                objPIE = objBankAcPattern.WithdrawalPassing
                objBankAcPattern = Nothing
                ' A credit to a loan passes unless the account forbids a positive balance. In that
                ' case the principal being recovered, or the full amount when no principal is set,
                ' must not lift the clear balance above zero.
                If Accounts.BaseType = EnumClass.AccountNatureTypes.Loans And (CrDr = EnumClass.TransactionNatureEnum.CREDIT Or CrDr = EnumClass.TransactionNatureEnum.TRNOUTCREDIT Or CrDr = EnumClass.TransactionNatureEnum.CORRECTIONCR) Then
                    If objPI = EnumClass.PassingIndicatorEnum.CHECK_CREDITLIMIT_CREDITABLEAMT Then
                        Dim curloanrecamt As Decimal
                        curloanrecamt = LoanRecPrinciple
                        If curloanrecamt = 0 Then
                            curloanrecamt = mvarAmount
                        End If
                        ' Example: clear balance -5000 and recovery 6000 give 1000, which is above
                        ' zero, so the credit is rejected with an error.
                        If (Accounts.AccountMaster.ClearBalance + curloanrecamt) > 0 Then
                            ErrorStr = ErrorStr & " " & "Credit Balance Not Allowed In Loan." & "|"
                            IsValidForBalanceShort = False
                            Exit Function
                        Else
                            IsValidForBalanceShort = True
                            Exit Function
                        End If
                    Else
                        IsValidForBalanceShort = True
                        Exit Function
                    End If
                End If
                'Fetch current Bal & DP
                curBalance = .ClearBalance - .FreezingAmount - mvarAmount
                ' The available figure is the clear balance, less the frozen amount and this
                ' transaction's amount, plus any flexi balance.
                curBalance = curBalance + .FlexiBalance

                ' A figure still at or above the withdrawal balance limit needs no further checks.
                If curBalance >= .WithBalLimit Then
                    IsValidForBalanceShort = True
                    Exit Function
                End If
                ' The small negative tolerance lets a zero result, or a rounding residue under a
                ' thousandth, count as not short. The warning marks a balance that is not negative
                ' but sits below the limit when the account has no drawing power.
                If CDbl(curBalance) >= -0.001 And .DrawingPower = 0 Then
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0306"), VB6.Format(.WithBalLimit, "#####0.00")) & "|"
                End If
                If CDbl(curBalance) >= -0.001 Then
                    IsValidForBalanceShort = True
                    Exit Function
                End If

                ' Debits use the total limit from the limit account for MISATRA; everything else
                ' uses the account master drawing power.
                If CrDr = EnumClass.TransactionNatureEnum.DEBIT AndAlso GetBankNature() = EnumClass.ClientTypes.MISATRA Then
                    Dim objLimitAc As New Solroza.Banking.CBS.CBSData.dLimitAccount
                    curDP = objLimitAc.getAcTotalLimit(mvarAcNo, mvarTrnDate, False)

                Else
                    ' The drawing power is only added later, after the figures without it have
                    ' already failed.
                    curDP = .DrawingPower
                End If


                ' Each expired renewal or due date adds a warning, but none of them stops the
                ' passing.
                If Not IsDBNull(.LimitRenewalDate) Then
                    If .LimitRenewalDate <= mvarTrnDate Then
                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0307") & "|"
                    End If
                End If
                If Not IsDBNull(.DocumentRenewalDate) Then
                    If .DocumentRenewalDate <= mvarTrnDate Then
                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0308") & "|"
                    End If
                End If
                If Not IsDBNull(.StockDueDate) Then
                    If .StockDueDate <= mvarTrnDate Then
                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0309") & "|"
                    End If
                End If
                If Not IsDBNull(.InsuranceDueDate) Then
                    If .InsuranceDueDate <= mvarTrnDate Then
                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0310") & "|"
                    End If
                End If
                ' Example: clear 1000, frozen 200, amount 1500 and no flexi give -700. A drawing
                ' power of 1000 brings this to 300, so the transaction passes.
                curBalance = curBalance + curDP

                If CDbl(curBalance) >= -0.001 Then
                    IsValidForBalanceShort = True
                    Exit Function
                End If

                ' This warning means only the frozen amount causes the shortage. Example: with
                ' drawing power 500 the figure is -200, and adding the 200 frozen brings it to 0.
                If (curBalance + .FreezingAmount) >= 0 Then
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0311"), Trim(VB6.Format(.FreezingAmount, "#########0.00"))) & "|"
                End If
                curBalance = (.ClearBalance - mvarAmount) - .FreezingAmount + curDP
                curBalance = curBalance + .FlexiBalance
                ' From this point the transaction is short. The shortage is stored as a positive
                ' amount in BalanceShortAmt and mvarIsBalanceShort, which callers can read after
                ' the check.
                mvarIsBalanceShort = True
                WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0312"), Trim(VB6.Format(Math.Abs(curBalance), "##########0.00"))) & "|"
                BalanceShortAmt = Math.Abs(curBalance)
                If Not (.FreezingAmount = 0) Then
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0314"), Trim(VB6.Format(.FreezingAmount, "##########0.00"))) & "|"
                End If
                ' Deletion marking skips the fund lookup. When getFundsForVchPassing returns True
                ' for the shortage amount, the shortage counts as covered and the transaction
                ' passes with a warning.
                If Not blnFromDeletionMarking Then
                    If getFundsForVchPassing(Me.AcNo, Me.BranchCode, Me.BalanceShortAmt, Me.TrnDate, "") Then
                        WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0324") & "|"
                        IsValidForBalanceShort = True
                        Exit Function
                    End If
                End If
                ' Accounts whose passing indicator forbids a positive balance are never let
                ' through short.
                If objPI = EnumClass.PassingIndicatorEnum.CHECK_CREDITLIMIT_CREDITABLEAMT Then '+Ve Balance Allowed
                    IsValidForBalanceShort = False
                    Exit Function
                End If
                ' When both indicators demand clear balance within drawing power, the shortage
                ' fails outright.
                If objPI = EnumClass.PassingIndicatorEnum.CHECK_CLEARBALANCE_DRAWINGPOWER And objPIE = EnumClass.PassingIndicatorEnum.CHECK_CLEARBALANCE_DRAWINGPOWER Then
                    IsValidForBalanceShort = False
                    Exit Function
                End If
                ' Receipt : PendingClg
                ' Payment : Cl.Bal + PendingClg
                curPendingClg = .PendingClg
                ' If either indicator allows pending clearing, the transaction passes when pending
                ' clearing covers the shortage. Otherwise it fails, unless the withdrawal
                ' indicator is continuous pending clearing, in which case it falls through to the
                ' messages below and still passes.
                If (objPIE = EnumClass.PassingIndicatorEnum.CHECK_CLEARBALANCE_PENDINGCLG Or objPI = EnumClass.PassingIndicatorEnum.CHECK_CLEARBALANCE_PENDINGCLG) And (curBalance + .PendingClg) >= 0 Then
                    WarningMessages = WarningMessages & GetBusinessMessage(BusinessResource.TransResource, "Trn0315") & "|"
                    IsValidForBalanceShort = True
                    Exit Function
                Else
                    If objPIE <> EnumClass.PassingIndicatorEnum.CHECK_CONTINUOSLY_PENDING_CLEARING Then
                        IsValidForBalanceShort = False
                        Exit Function
                    End If
                End If
            End With

            'Check Pending Clearing
            If curPendingClg > 0 Then
                ' Example: shortage -200 with pending clearing 500 reports 200 in Trn0318. With
                ' pending clearing 100, Trn0318 reports 100 and Trn0319 reports the 100 still
                ' uncovered.
                If (curPendingClg + curBalance) >= 0 Then
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0318"), Trim(VB6.Format(Math.Abs(curBalance), "##########0.00"))) & "|"
                Else
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0318"), Trim(VB6.Format(curPendingClg, "##########0.00"))) & "|"
                    WarningMessages = WarningMessages & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0319"), Trim(VB6.Format(Math.Abs(curPendingClg + curBalance), "##########0.00"))) & "|"
                End If
            End If
            ' Reaching here means the continuous pending clearing indicator lets the transaction
            ' through, with warnings only.
            IsValidForBalanceShort = True
            Exit Function

        Catch objException As Exception

            ' LANVOVEXError wraps the exception with the method and module name and it is rethrown.
            ' Callers never get a False return for a failure.
            Throw LANVOVEXError(objException, "IsValidForBalanceShort", g_modName)
        End Try
    End Function
 
    ''' <summary>
    ''' Clears both charge pattern descriptions, then fills them only for natures below DEBIT whose
    ''' remittance pattern code is not blank. A failed lookup leaves its description empty.
    ''' </summary>
    Private Sub FillDraftRelatedProperties()
        Dim objChargesSub As bChargesSubPattern
        Try
            objChargesSub = New bChargesSubPattern
            mvarCommPatternDesc = ""
            mvarExchPatternDesc = ""
            If mvarCrDr < EnumClass.TransactionNatureEnum.DEBIT Then
                objChargesSub = New bChargesSubPattern
                If Trim(RemitDetails.CommPattern) <> "" Then
                    ' The same lookup object serves both patterns, so each description is read
                    ' right after its own GetRecord call.
                    If objChargesSub.GetRecord(RemitDetails.CommPattern, RemitDetails.CommSubPattern, Nothing) Then
                        mvarCommPatternDesc = objChargesSub.Description
                    End If
                End If
                If Trim(RemitDetails.ExchPattern) <> "" Then
                    If objChargesSub.GetRecord(RemitDetails.ExchPattern, RemitDetails.ExchSubPattern, Nothing) Then
                        mvarExchPatternDesc = objChargesSub.Description
                    End If
                End If
            End If
            objChargesSub = Nothing
        Catch objException As Exception

            Throw LANVOVEXError(objException, "FillDraftRelatedProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Same as the draft version, but fills only the commission description; the exchange
    ''' description always stays empty here.
    ''' </summary>
    Private Sub FillBCPORelatedProperties()
        Dim objChargesSubPattern As bChargesSubPattern
        Try
            objChargesSubPattern = New bChargesSubPattern
            mvarCommPatternDesc = ""
            mvarExchPatternDesc = ""
            If mvarCrDr < EnumClass.TransactionNatureEnum.DEBIT Then
                objChargesSubPattern = New bChargesSubPattern
                If Trim(RemitDetails.CommPattern) <> "" Then
                    If objChargesSubPattern.GetRecord(RemitDetails.CommPattern, RemitDetails.CommSubPattern, Nothing) Then
                        mvarCommPatternDesc = objChargesSubPattern.Description
                    End If
                End If
            End If
            objChargesSubPattern = Nothing
        Catch objException As Exception
            Throw LANVOVEXError(objException, "FillBCPORelatedProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Resets both signatory names, then, for natures below DEBIT, fills each from the user
    ''' record's AlphaCode. A signatory not found leaves its name blank.
    ''' </summary>
    Public Sub FillAutho1and2Name()
        Dim objUser As bUsers
        Try
            objUser = New bUsers

            objUser = New bUsers
            mvarAutho1Name = ""
            mvarAutho2Name = ""

            If mvarCrDr < EnumClass.TransactionNatureEnum.DEBIT Then
                'Get Auth1
                If objUser.GetRecord(RemitDetails.AuthoriseSign1) Then
                    mvarAutho1Name = objUser.AlphaCode
                End If
                'Get Auth2
                If objUser.GetRecord(RemitDetails.AuthoriseSign2) Then
                    mvarAutho2Name = objUser.AlphaCode
                End If
            End If
            objUser = Nothing
        Catch objException As Exception

            Throw LANVOVEXError(objException, "FillAutho1and2Name", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the type and branch straight to the data layer and returns its total unchanged.
    ''' </summary>
    Public Function GetTotalDDIssueOrPaymentAmt(ByVal pDDIssuePayTp As Short, ByVal lgBranchId As Integer) As Decimal
        Dim objDailyTrans As New dDailytransactions
        Try
            objDailyTrans = New dDailytransactions
            GetTotalDDIssueOrPaymentAmt = objDailyTrans.GetTotalDDIssueOrPaymentAmt(pDDIssuePayTp, lgBranchId)
            objDailyTrans = Nothing
        Catch objException As Exception

            Throw LANVOVEXError(objException, "GetTotalDDIssueOrPaymentAmt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Starts as True, so voucher types other than BCPO and DemandDraft, and natures above
    ''' CORRECTIONCR, always pass. Each signatory with a code above zero must exist and belong to
    ''' the transaction's branch. Both are checked and their errors add up in ErrorStr, and the
    ''' names are filled as a side effect.
    ''' </summary>
    Public Function IsValidAutho1_2() As Boolean
        Dim objUsrBr As New bUsers
        Try
            objUsrBr = New bUsers
            IsValidAutho1_2 = True
            If (mvarVoucherType = EnumClass.VoucherTypesEnum.BCPO Or mvarVoucherType = EnumClass.VoucherTypesEnum.DemandDraft) Then
                If (mvarCrDr <= EnumClass.TransactionNatureEnum.CORRECTIONCR) Then
                    If RemitDetails.AuthoriseSign1 > 0 Then
                        If objUsrBr.GetRecord(RemitDetails.AuthoriseSign1) Then
                            mvarAutho1Name = objUsrBr.AlphaCode
                            If Not objUsrBr.BranchCode = mvarBranchCode Then
                                IsValidAutho1_2 = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0325") & "|"
                            End If

                        Else
                            IsValidAutho1_2 = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0326") & "|"
                        End If
                    End If
                    If RemitDetails.AuthoriseSign2 > 0 Then
                        If objUsrBr.GetRecord(RemitDetails.AuthoriseSign2) Then
                            mvarAutho2Name = objUsrBr.AlphaCode
                            If Not objUsrBr.BranchCode = mvarBranchCode Then
                                IsValidAutho1_2 = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0327") & "|"
                            End If
                        Else
                            IsValidAutho1_2 = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0328") & "|"
                        End If
                    End If
                End If
            End If

            objUsrBr = Nothing
        Catch objException As Exception

            Throw LANVOVEXError(objException, "IsValidAutho1_2", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Resets every transaction backing field before a new transaction is loaded. Date fields take
    ''' DBNull.Value instead of a zero date, so they read as unset. Fields filled by the validation
    ''' and description routines, such as mvarIsBalanceShort and the signatory names, are not
    ''' touched here.
    ''' </summary>
    Public Sub InitTrn()
        ' ***********************************************************************************
        ' Sub Name       : InitTrn
        ' Parameter List :
        '
        ' Description    : Init Pr
        ' Return Value   :
        ' ***********************************************************************************
        Try
            mvarAuto = 0
            mvarTrnDate = System.DBNull.Value
            mvarBranchCode = 0
            mvarAcNo = 0.0#
            mvarDepositNumber = 0
            mvarStatus = 0
            mvarTrnType = 0
            mvarCrDr = 0
            mvarAmount = 0
            mvarParticulars = ""
            mvarAcType = 0
            mvarLedgerNumber = 0
            mvarChequeNumber = 0
            mvarChequeAlpha = ""
            mvarChequeDate = System.DBNull.Value
            mvarPassingIndicator = 0
            mvarLoanAdjIndicator = 0
            mvarFriTransIndicator = 0
            mvarVoucherNumber = 0
            mvarVoucherTakenFrom = 0
            mvarVoucherType = 0
            mvarScrollID = 0
            mvarTDBatchNumber = 0
            mvarAdviceFlag = 0
            mvarSystemGenerated = 0
            mvarCorrectionInd = 0
            mvarCorrectionTime = System.DBNull.Value
            mvarCorrectionOperator = 0
            mvarCorrectionAuthoriser = 0
            mvarCorrectionNode = 0
            mvarValueDate = System.DBNull.Value
            mvarPrintedInPassBook = 0
            mvarEntryTime = System.DBNull.Value
            mvarEntryNode = 0
            mvarAuthorisationTime = System.DBNull.Value
            mvarAuthorisationNode = 0
            mvarOperator = 0
            mvarSupervisor = 0
            mvarAuthorised = 0
            mvarTokenID = ""
            mvarCashierOption = 0
            mvarDenominationFlag = 0
            mvarCashierAuto = 0
            mvarChannelID = 0
            mvarChannelSubID = 0
            mvarOffLineInd = 0
            mvarLoanRecPrinciple = 0
            mvarLoanRecInterest = 0
            mvarLoanRecCharges = 0
            mvarLoanRecPenal = 0
            mvarLoanDuePrinciple = 0
            mvarLoanDueInterest = 0
            mvarLoanDueCharges = 0
            mvarLoanDuePenal = 0
            mvarLoanDueSilentCharges = 0
            mvarLoanDueSilentInterest = 0
            mvarLoanDueSilentPenal = 0
            mvarTransactionCode = 0
        Catch objException As Exception

            Throw LANVOVEXError(objException, "InitTrn", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads records for the given query through the data layer into rsMain, using the working date
    ''' returned by FetchWorkingDate(9999). Returns True whenever no exception occurs, even if
    ''' nothing is found.
    ''' </summary>
    Public Function InsertRecordFromDaily(ByVal strQuery As String) As Boolean
        Try
            Dim objDailyTrans As New dDailytransactions
            objDailyTrans = New dDailytransactions
            rsMain = objDailyTrans.GetRecord(0, FetchWorkingDate(9999), 1, strQuery, Nothing)

            InsertRecordFromDaily = True
            objDailyTrans = Nothing
        Catch objException As Exception

            Throw LANVOVEXError(objException, "InsertRecordFromDaily", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' The processing date comes from FetchWorkingDate(0), and the data layer's result is returned
    ''' as it stands.
    ''' </summary>
    Public Function Transfer2MonthlyTable() As Boolean
        Dim dProcDate As Date
        Try
            Dim objDailyTrans As New dDailytransactions
            objDailyTrans = New dDailytransactions
            dProcDate = FetchWorkingDate(0)
            If objDailyTrans.Transfer2MonthlyTable(dProcDate) Then
                Transfer2MonthlyTable = True
            Else
                Transfer2MonthlyTable = False
            End If
        Catch objException As Exception

            Throw LANVOVEXError(objException, "Transfer2MonthlyTable", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The ElseIf chain reports only the first missing field, in this order: type, number, period
    ''' from, period to. The occupied-locker lookup runs in every case, so ErrorStr may hold two
    ''' messages.
    ''' </summary>
    Public Function IsValidLocker() As Boolean
        ' ***********************************************************************************
        ' Sub Name       : IsValidLocker
        ' Parameter List :
        '
        ' Description    : Validations for Locker
        ' Return Value   : True / False
        ' ***********************************************************************************
        Dim locker As bLocker
        Try
            locker = New bLocker
            IsValidLocker = True
            With LockerDetails
                If Trim(.LockerType) = "" Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0329") & "|"
                    IsValidLocker = False
                ElseIf .LockerNumber = 0 Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0330") & "|"
                    IsValidLocker = False
                ElseIf IsDBNull(.PeriodFrom) Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0331") & "|"
                    IsValidLocker = False
                ElseIf Trim(.PeriodFrom) = "" Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0331") & "|"
                    IsValidLocker = False
                ElseIf IsDBNull(.PeriodTo) Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0332") & "|"
                    IsValidLocker = False
                ElseIf Trim(.PeriodTo) = "" Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0332") & "|"
                    IsValidLocker = False
                End If
                locker = New bLocker
                ' The locker must be recorded as occupied at this branch under the given type and
                ' number.
                If Not locker.GetRecord(BranchCode, .LockerType, .LockerNumber, bLocker.eLockerStatus.eOccupied) Then
                    IsValidLocker = False
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0333") & "|"
                End If
            End With

            locker = Nothing

        Catch objException As Exception

            Throw LANVOVEXError(objException, "IsValidLocker", g_modName)
        End Try

    End Function


    ''' <summary>
    ''' Only locker renewal vouchers load details: LockerDetails is replaced by a fresh record for
    ''' this branch, date and Auto_Renamed, and False is returned when none is found. Other voucher
    ''' types return True without changing LockerDetails.
    ''' </summary>
    Private Function GetLockerTrnDetails(Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            If VoucherType = EnumClass.VoucherTypesEnum.LOCKER_RENEWAL Then
                LockerDetails = New bTrnLocker
                With LockerDetails
                    If Not .GetRecord(BranchCode, TrnDate, Auto_Renamed) Then
                        Return False
                    End If
                End With
            End If
            Return True
        Catch objException As Exception

            Throw LANVOVEXError(objException, "GetLockerTrnDetails", g_modName)
        End Try

    End Function

End Class
