' Passes and rejects vouchers for a branch's current working date, and loads the detail records
' tied to a voucher. PassTrn and RejectTrn both read the caller's AuthorisationNode and
' Supervisor, fetch the working date and reload the voucher with GetRecord. They refuse a voucher
' that is already rejected and, in most cases, one already authorised, then set its status fields
' and save through InsertUpdateRecord(DataUpdateEnum.Update). Failure reasons pile up in the
' shared ErrorStr, each followed by "|", and exceptions are rethrown through LANVOVEXError. The
' private loaders each fill one related object keyed by the voucher's branch, date and auto
' number, and several return True without a lookup when the voucher's nature or type does not call
' for one.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Configuration
Imports System.Transactions
Partial Public Class bDailyTransactions
	Inherits BusinessCommon
	Implements System.IDisposable

    ''' <summary>
    ''' Passes (authorises) the voucher identified by BranchID, the current working date and
    ''' RecordNo, as the Supervisor from the AuthorisationNode set before the call. Unless
    ''' blnForcePass is set, IsPassing must allow the supervisor to pass it; its reason comes back
    ''' in pReason. Returns True once the authorised record and its balances are saved; otherwise
    ''' False with the reasons in ErrorStr, separated by "|".
    ''' </summary>
    ' Steps as in RejectTrn: load, check, IsPassing, save as authorised.
    Public Function PassTrn(ByVal BranchID As Integer, ByVal RecordNo As Integer, Optional ByVal AuthoId As AuthoIDEnum = 0, Optional ByRef pReason As Short = 0, Optional ByVal blnForcePass As Boolean = False) As Boolean
        ' Kept as Object because FetchWorkingDate can hand back DBNull when the branch has no
        ' process date; the same value is then passed to GetRecord as the voucher's date.
        Dim lngWorkingDate As Object
        Dim lAuthorisationNode As Short
        Dim lSupervisor As Integer
        Try
            ErrorStr = ""
            lngWorkingDate = FetchWorkingDate(BranchID)
            If IsDBNull(lngWorkingDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0235") & "|" 'No Process Date
                Return False
            End If
            ' The authoriser is captured before GetRecord loads the voucher's own values.
            lAuthorisationNode = AuthorisationNode
            lSupervisor = Supervisor
            If Not GetRecord(BranchID, lngWorkingDate, RecordNo, Nothing, Nothing) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0179") & "|"
                Return False
            End If
            ' These flags are read after GetRecord, so they describe the stored voucher; status 1
            ' is the rejected state that RejectTrn writes, and an authorised voucher cannot be
            ' passed a second time.
            If (mvarStatus = 1) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0237") & "|" 'Already Rejected
                Return False
            End If
            If (mvarAuthorised = 1) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0238") & "|" 'Already Authorised
                Return False
            End If
            ' With blnForcePass the IsPassing check is skipped entirely, so pReason keeps whatever
            ' the caller passed in and no passing messages are added.
            If Not blnForcePass Then
                If Not IsPassing(pReason, lSupervisor) Then
                    ErrorStr = ErrorStr & PassingMessages
                    Return False
                End If
            End If
            ' The captured supervisor and node are written back only after every check has
            ' succeeded, replacing what GetRecord loaded; Now stamps the authorisation time from
            ' the local clock.
            mvarSupervisor = lSupervisor
            mvarAuthorisationNode = lAuthorisationNode
            mvarAuthorisationTime = Now
            mvarAuthorised = 1
            ' The process type is set just before the Update call, as RejectTrn sets Rejected
            ' before its own save; if the save fails, the in-memory fields stay marked authorised
            ' while False is returned.
            TrnProcessType = TransProcessEnum.Authorisation
            If Not InsertUpdateRecord(DataUpdateEnum.Update) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0218") & "|"
                Return False
            End If
            Return True
        Catch ex As Exception
            ' Exceptions are not turned into a False result; they are rethrown through
            ' LANVOVEXError with the method and module names.
            Throw LANVOVEXError(ex, "PassTrn", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Rejects the voucher identified by BranchID, the working date and RecordNo, saves it as
    ''' rejected, then rejects linked entries: cross-currency, customer PIS, token release, or
    ''' inward-return entries for a returned cheque. DeleteSource decides whose identity is captured
    ''' and which checks run. Returns True only when the save succeeded and the token release or
    ''' inward-return inserts did not fail; otherwise False, with reasons for failed checks appended
    ''' to ErrorStr, separated by "|".
    ''' </summary>
    Public Function RejectTrn(ByVal BranchID As Integer, ByVal RecordNo As Integer, ByRef DeleteSource As DeleteSourceEnum, Optional ByRef AuthoId As AuthoIDEnum = 0, Optional ByRef vrRejectCode As Object = Nothing) As Boolean
        Dim ds As DataTable
        Dim lResult As Boolean
        Dim lngReject As Short
        Dim lngWorkingDate As Object
        Dim lAuthorisationNode As Short
        Dim lSupervisor As Integer
        Dim lngEntryNode As Short
        Dim lngOperatorID As Integer
        Dim lngOpLevel As Short
        Dim lngSuLevel As Short
        Dim objTrnClg As bClearingTransactions
        Dim objUser As bUsers
        Dim lngmaxlimit As Decimal
        Dim lngBranchGrade As Integer
        Dim objPassingLevel As dPassingLevel
        Dim objPassLevel As bPassingLevel
        Dim isglacInterBr As Boolean
        Dim objParameter As dBankParameters
        Dim objCustPISTrn As bCustPISTransaction
        Dim IRCharges As Decimal
        Dim AccountNo As Double
        Dim objTrnCrossCurrency As bTrnCrossCurrency
        Dim actualcurr As String
        Dim chktransapprovalforrejection As Boolean
        Dim ObjSuspTrn As dTrnSuspiciousDetails
        Dim dsSuspTrn As DataTable
        Try
            ' chktransapprovalforrejection is only set True after the final save, so any jump to
            ' ExitFunction before that returns False.
            lResult = True
            ErrorStr = ""
            lngReject = 0
            lngWorkingDate = FetchWorkingDate(BranchID)
            If IsDBNull(lngWorkingDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0235") & "|" 'No Process Date
                GoTo ExitFunction
            End If
            ' Only the authorisation screen fills lSupervisor and lAuthorisationNode; for every
            ' other DeleteSource they stay 0, and that 0 is what IsTrnApproved, the customer PIS
            ' rejection and the inward-return records later receive.
            If DeleteSource = DeleteSourceEnum.AuthorisationScreen Then
                lAuthorisationNode = AuthorisationNode
                lSupervisor = Supervisor
            Else
                lngEntryNode = AuthorisationNode
                lngOperatorID = Supervisor
            End If
            lResult = GetRecord(BranchID, lngWorkingDate, RecordNo, Nothing, Nothing)
            If lResult = False Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0236") & "|"
                GoTo ExitFunction
            End If
            ' The account's own currency is read now, from Accounts when it is loaded or from
            ' gAcCurrency otherwise, so it can be compared after the save with the voucher's
            ' CurrencyCode to decide whether a cross-currency entry must be rejected too.
            If Not Accounts Is Nothing Then
                actualcurr = Accounts.CurrencyCode
            Else
                actualcurr = gAcCurrency(AcNo)
            End If
            ' Reject code example: vrRejectCode "3" gives 3, while "0", a negative number, text
            ' that Val reads as 0, or Nothing all fall back to 1, so the stored code is at least
            ' 1.
            If Not IsNothing(vrRejectCode) Then
                If (Val(vrRejectCode) > 0) Then
                    lngReject = Val(vrRejectCode)
                Else
                    lngReject = 1
                End If
            Else
                lngReject = 1
            End If
            If (mvarStatus = 1) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0237") & "|" 'ALready Rejected
                GoTo ExitFunction
            End If
            ' A voucher rejected from the entry screen after its token was released may already be
            ' authorised; every other source stops on an authorised voucher.
            If DeleteSource <> DeleteSourceEnum.VoucherEntryScreenAfterTokenRelease Then
                If (mvarAuthorised = 1) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0238") & "|"
                    GoTo ExitFunction
                End If
            End If
            ' A force delete with ForceDeleteEntry set jumps straight to valid_233, bypassing the
            ' dual-authorisation, suspicious-transaction and passing-level checks.
            If (DeleteSource = DeleteSourceEnum.ForceDelete) And (ForceDeleteEntry = True) Then
                GoTo valid_233
            End If
            objParameter = New dBankParameters
            ' Dual authorisation example: with compareamount 50000 and ApprovedStatus 0, a voucher
            ' of 50000 or more cannot be rejected yet, while 49999 goes on; no rows from
            ' IsTrnApproved means no block. Because of ElseIf, the suspicious-transaction check
            ' runs only when dual authorisation is not set to 1.
            If objParameter.IsDualAuthoReq() = 1 Then
                objPassingLevel = New dPassingLevel
                ds = objPassingLevel.IsTrnApproved(TrnAuto, BranchCode, TrnDate, lSupervisor)
                If ds.Rows.Count > 0 Then
                    If (Amount >= ds.Rows(0)("compareamount")) Then
                        If ds.Rows(0)("ApprovedStatus") = 0 Then
                            ErrorStr = ErrorStr + String.Concat("Transaction Approved is pending ,Can not reject transactions" & "|")
                            chktransapprovalforrejection = False
                            GoTo ExitFunction
                        End If
                    End If
                End If
            ElseIf objParameter.IsDualAuthoReqForSuspCust() = 1 AndAlso GetBankNature() = 20 Then
                ObjSuspTrn = New dTrnSuspiciousDetails
                dsSuspTrn = ObjSuspTrn.IsUnAuthoSuspiciousTrn(TrnDate, BranchCode, TrnAuto)
                If dsSuspTrn.Rows.Count > 0 Then
                    ' Appending "" before Val makes a DBNull Authorised value count as 0, so it
                    ' blocks the rejection just like an explicit 0.
                    If (Val(dsSuspTrn.Rows(0)("Authorised") & "") = 0) Then
                        ErrorStr = ErrorStr + String.Concat("Suspicious Transaction Authorisation Pending. Cannot Reject transactions" & "|")
                        chktransapprovalforrejection = False
                        GoTo ExitFunction
                    End If
                End If
                ObjSuspTrn = Nothing
            End If


            ' Supervisor-level checks run only for rejections from the authorisation screen when
            ' GetBankNature returns 19. The supervisor must have a users record; the operator's
            ' record is optional, and when it is missing the level comparison is skipped. A
            ' supervisor whose PassingLevel number is higher than the operator's cannot reject.
            If DeleteSource = DeleteSourceEnum.AuthorisationScreen AndAlso GetBankNature() = 19 Then
                objUser = New bUsers
                lResult = objUser.GetRecord(lSupervisor)
                If lResult = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0301") & "|" 'No Supervisor Record
                    chktransapprovalforrejection = False
                    GoTo ExitFunction
                End If
                lngSuLevel = objUser.PassingLevel
                ' objUser is reused, so this second GetRecord replaces the supervisor's data,
                ' which is why the supervisor's level was copied into lngSuLevel first.
                lResult = objUser.GetRecord(OperatorID)
                If lResult = True Then
                    lngOpLevel = objUser.PassingLevel
                    If lngSuLevel > lngOpLevel Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0302") & "|" 'Operator Passing level is greater than supervisor passing level,cant reject
                        chktransapprovalforrejection = False
                        GoTo ExitFunction
                    End If
                End If
                objUser = Nothing

                'compare transaction amount from passing matrix by branch grade,credit/debit and gl account
                objPassLevel = New bPassingLevel
                Dim objBranchMaster As New dBranchMaster
                lngBranchGrade = objBranchMaster.GetBranchGrade(mvarBranchCode)
                ' Passing level 1 for this branch grade and currency is checked first: the amount
                ' must fit within that level's limit for the voucher's CrDr and inter-branch flag,
                ' or the rejection stops with the Trn0303 message showing the limit.
                lResult = objPassLevel.GetRecord(1, lngBranchGrade, mvarCurrencyCode)
                If lResult = True Then
                    ' Inter-branch example: with BranchCode 12, an AcNo starting "0012" reads as
                    ' 12 and stays local, one starting "0015" is inter-branch, and one starting
                    ' "9999" is decided by isGLPLInterBranchAc. With no level-1 record,
                    ' isglacInterBr keeps its False default for the supervisor limit below.
                    If Val(Left(AcNo, 4)) = 9999 Then
                        isglacInterBr = isGLPLInterBranchAc(BranchCode, AcNo, 0)
                    ElseIf Val(Left(AcNo, 4)) <> BranchCode Then
                        isglacInterBr = True
                    End If
                    If (Amount > objPassLevel.Item(mvarCrDr, isglacInterBr)) Then '- Values for Cashier & Casher Level set to 0
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0303"), objPassLevel.Item(mvarCrDr, IIf(mvarBranchCode = gBranchCode(mvarAcNo), False, True))) & "|"
                        'Amount Cannot be Authorised in the Account GL
                        chktransapprovalforrejection = False
                        GoTo ExitFunction
                    End If
                End If

                ' The supervisor's own level row is loaded into the same objPassLevel, replacing
                ' the level-1 data, and its limit for the same CrDr and inter-branch column
                ' becomes lngmaxlimit.
                lResult = objPassLevel.GetRecord(lngSuLevel, lngBranchGrade, mvarCurrencyCode)
                lngmaxlimit = objPassLevel.Item(mvarCrDr, isglacInterBr)
                ' When lngProgid is 79762 and the BankShortName setting equals "PB", the
                ' supervisor limit is skipped; appending "" lets a missing setting compare as an
                ' empty string.
                If (lngProgid = 79762) And (ConfigurationManager.AppSettings("BankShortName") & "") = "PB" Then
                    GoTo valid_233
                End If
                If (Amount > lngmaxlimit) Then
                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0304"), "|") & "|"
                    chktransapprovalforrejection = False
                    GoTo ExitFunction
                End If
            End If
valid_233:


            ' The rejection alert goes out before the voucher is saved, and it is given the
            ' current Supervisor property rather than lSupervisor.
            If ConfigurationManager.AppSettings("ALERTMANAGEMENT") & "".ToString = "1" Then
                SendIalertForRejection(TDBatchNumber, BranchID, Supervisor)
            End If

            ' Every source marks the voucher rejected, but only the authorisation screen also
            ' stores the reject code, authoriser, node and time and sets mvarAuthorised, so such a
            ' rejection is saved as both rejected and authorised.
            mvarStatus = 1               'Since it is deleted making status as Rejected
            If DeleteSource = DeleteSourceEnum.AuthorisationScreen Then
                mvarRejectCode = lngReject
                mvarSupervisor = lSupervisor
                mvarAuthorisationNode = lAuthorisationNode
                mvarAuthorisationTime = Now
                mvarAuthorised = 1
            End If
            TrnProcessType = TransProcessEnum.Rejected
            ' PassingIndicator 9 is set only for vouchers flagged for an inward-return entry, and
            ' it is set before InsertUpdateRecord runs so the save sees it.
            If MakeEntryInIR = True Then
                PassingIndicator = 9
            End If
            objTrnClg = New bClearingTransactions
            lResult = InsertUpdateRecord(DataUpdateEnum.Update)
            ' All follow-up work waits for the rejected voucher to be saved; a failed save skips
            ' it and the result stays False.
            If lResult = True Then
                ' Trim and ToUpper make the comparison ignore spaces and case, so "usd " and "USD"
                ' count as the same currency and no cross-currency entry is rejected.
                If CurrencyCode.Trim.ToUpper <> actualcurr.Trim.ToUpper Then
                    objTrnCrossCurrency = New bTrnCrossCurrency
                    objTrnCrossCurrency.RejectEntry(mvarBranchCode, mvarTrnDate, mvarAuto)
                    objTrnCrossCurrency = Nothing
                End If
                If Me.VoucherType = VoucherTypesEnum.vCustPIS Then
                    objCustPISTrn = New bCustPISTransaction
                    objCustPISTrn.Reject(Me.BranchCode, Me.TrnDate, Me.TrnAuto, lSupervisor, lAuthorisationNode, System.DateTime.Now)
                    objCustPISTrn = Nothing
                End If
                chktransapprovalforrejection = True
                ' Only withdrawals and cheque withdrawals have follow-up steps; other natures
                ' finish with True. An empty TokenID needs no release, and a failed release
                ' returns False although the voucher is already saved as rejected.
                Select Case CrDr
                    Case TransactionNatureEnum.Withdrawal 'Release Token
                        If TokenID = "" Then
                        Else
                            If ReleaseToken(BranchCode, TokenID) = False Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0232") & "|" 'Could not release Token
                                chktransapprovalforrejection = False
                                GoTo ExitFunction
                            End If
                        End If
                    Case TransactionNatureEnum.ChequeWithdrawal
                        ' For a returned cheque, GetInwdRetChg works out the return charge from
                        ' the return pattern and sub-pattern, then the inward-return record is
                        ' filled from the voucher, with lSupervisor as both operator and
                        ' supervisor, and inserted as authorised.
                        If MakeEntryInIR = True Then
                            IRCharges = GetInwdRetChg(Me.AcNo, Me.InwardReturnTrn.ReturnPattern, Me.InwardReturnTrn.ReturnSubPattern, AccountNo, Me.Amount)
                            With Me.InwardReturnTrn
                                .Acno = Me.AcNo
                                .Amount = Me.Amount
                                .BranchCode = Me.BranchCode
                                .TrnDate = Me.TrnDate
                                .DailyAuto = Me.TrnAuto
                                .ChequeDate = Me.ChequeDate
                                .ChequeNo = Me.ChequeNumber
                                .Operator_Renamed = lSupervisor
                                .Supervisor = lSupervisor
                                .Authorised = 1
                                .ReturnCharges = IRCharges
                                .CurrencyCode = Me.CurrencyCode
                                .CurrencyAmount = Me.CurrencyAmount
                                .CurrencyRate = Me.CurrencyRate
                                lResult = .InsertUpdateRecord(DataUpdateEnum.Insert)
                                If lResult = False Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0239") & "|"
                                    chktransapprovalforrejection = False
                                    GoTo ExitFunction
                                End If
                            End With
                            ' A matching clearing entry is inserted as a cheque deposit of the
                            ' same amount on the same account, with voucher type trnoutwardreturn,
                            ' ClgType 6 and ReturnIndicator 1, and ValueAuto set to RecordNo so it
                            ' refers to the rejected voucher.
                            objTrnClg = New bClearingTransactions
                            With objTrnClg
                                .Acno = Me.AcNo
                                .BranchCode = Me.BranchCode
                                .TrnDate = Me.TrnDate
                                .ClgType = 6
                                .ClgBranch = Me.InwardReturnTrn.ClgBranchCode
                                .BankCode = Me.InwardReturnTrn.BankCode
                                .ChequeDate = Me.ChequeDate
                                .ChequeNumber = Me.ChequeNumber
                                .TrnType = Me.TrnType
                                .OperatorID = lSupervisor
                                .Supervisor = lSupervisor
                                .Authorised = 1
                                .Amount = Me.Amount
                                .CrDr = TransactionNatureEnum.ChequeDeposit
                                .EntryNode = lAuthorisationNode
                                .AuthorisationNode = lAuthorisationNode
                                .VoucherType = VoucherTypesEnum.trnoutwardreturn
                                .VoucherTakenFrom = ModuleTypesEnum.TRN
                                .ValueAuto = RecordNo
                                .Particulars = Me.Particulars
                                .ReturnCharges = Me.InwardReturnTrn.ReturnCharges
                                .ReturnPattern = Me.InwardReturnTrn.ReturnPattern
                                .ReturnSubPattern = Me.InwardReturnTrn.ReturnSubPattern
                                .ReturnIndicator = 1
                                .CurrencyCode = Me.CurrencyCode
                                .CurrencyAmount = Me.CurrencyAmount
                                .CurrencyRate = Me.CurrencyRate
                                lResult = .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End With
                            If lResult = False Then
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0239") & "|"
                                chktransapprovalforrejection = False
                                GoTo ExitFunction
                            End If
                            ' Charge vouchers are made only when both IRCharges and AccountNo are
                            ' above zero; AccountNo starts at 0 and is handed to GetInwdRetChg.
                            ' The GenerateIRChargesVouchers result goes into lResult and does not
                            ' change the returned value.
                            If IRCharges > 0 And AccountNo > 0 Then
                                lResult = GenerateIRChargesVouchers(Me.AcNo, AccountNo, Me.BranchCode, Me.Amount, IRCharges, lSupervisor, lAuthorisationNode, Me.TrnDate, Me.ChequeDate, Me.ChequeNumber)
                            End If
                            ' Clearing the flag means a later RejectTrn on this same object will
                            ' not repeat the inward-return entries or set PassingIndicator again.
                            Me.MakeEntryInIR = False
                        End If
                End Select
            End If
ExitFunction:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectTrn", g_modName)
        Finally
            ' The Finally block drops the helper object references whether the method returns
            ' normally, jumps to ExitFunction or throws.
            objUser = Nothing
            objPassLevel = Nothing
            objPassingLevel = Nothing
            ds = Nothing
            objParameter = Nothing
        End Try
        Return chktransapprovalforrejection
    End Function
    ''' <summary>
    ''' Loads the cashier transaction only for cash withdrawals and deposits taken from the TRNC
    ''' module, creating a fresh bCashierTransactions each time, keyed by CashierAuto, TrnDate and
    ''' BranchCode. Any other voucher returns True without a lookup; label 10 only skips to the
    ''' result assignment.
    ''' </summary>
    Private Function GetCashierTrnDetails(Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            Dim lResult As Boolean
            lResult = True
            If CrDr = TransactionNatureEnum.Withdrawal Or CrDr = TransactionNatureEnum.Deposit Then
                If VoucherTakenFrom = ModuleTypesEnum.TRNC Then
                    CashierTrn = New bCashierTransactions
                    With CashierTrn
                        lResult = .GetRecord(CashierAuto, TrnDate, BranchCode)
                        If lResult = False Then
                            GoTo 10
                        End If
                    End With
                End If
            End If
10:
            GetCashierTrnDetails = lResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashierTrnDetails", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Cheque withdrawals and deposits load clearing details into the existing ClearingDetails
    ''' object by branch, date and auto number, and other natures return True; since no new object
    ''' is created here, ClearingDetails must already exist or the With block throws.
    ''' </summary>
    Private Function GetClgDetails(Optional ByVal dt As DataTable = Nothing) As Boolean
        Try

            Dim lResult As Boolean
            lResult = True
            If CrDr = TransactionNatureEnum.ChequeWithdrawal Or CrDr = TransactionNatureEnum.ChequeDeposit Then
                With ClearingDetails
                    lResult = .GetRecord(BranchCode, TrnDate, TrnAuto)
                    If lResult = False Then GoTo 10
                End With
            End If
10:
            GetClgDetails = lResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClgDetails", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Government details are loaded for every voucher with no nature or type test, keyed by auto
    ''' number, date and branch in that order; on success FillGovtPropertiesDescr fills descriptions
    ''' from the Head and SubHead just loaded, and on failure they are left as they were.
    ''' </summary>
    Private Function GetGovtDetails(Optional ByVal dt As DataTable = Nothing) As Boolean
        Try

            Dim lResult As Boolean
            lResult = True
            With GovtDetailsObj
                lResult = .GetRecord(TrnAuto, TrnDate, BranchCode)
                If lResult = False Then
                    GoTo 10
                End If
                FillGovtPropertiesDescr(.Head, .SubHead)
            End With
10:
            GetGovtDetails = lResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGovtDetails", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Utility details are loaded for every voucher by auto number, date and branch; when found,
    ''' the service type code is turned into a description through gStatisticsDescr with the
    ''' UtilityServiceTypes list.
    ''' </summary>
    Private Function GetUtilityDetails(Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim lResult As Boolean
        Try
            lResult = True
            With UtilityDetailsObj
                lResult = .GetRecord(TrnAuto, TrnDate, BranchCode)
                If lResult = False Then
                    GoTo 10
                End If
                mvarUtilServiceTypeDesc = gStatisticsDescr(iEnumClass.spStatictics.UtilityServiceTypes, .ServiceType)
            End With
10:
            GetUtilityDetails = lResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUtilityDetails", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Loads third-party product data by branch, date and auto number, reading the mvar fields
    ''' directly rather than the properties the other loaders use; label 10 sits right after the
    ''' With, so the jump changes nothing.
    ''' </summary>
    Private Function GetThirdPartyProdTrn(Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim lResult As Boolean
        Try
            lResult = True
            With ThirdPartyProdTrn
                lResult = .GetRecord(mvarBranchCode, mvarTrnDate, mvarAuto)
                If lResult = False Then
                    GoTo 10
                End If
            End With
10:
            GetThirdPartyProdTrn = lResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetThirdPartyProdTrn", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The remittance lookup runs only for FCCB, long-term, pay order, lragdr and demand draft
    ''' vouchers. The return value is lngResult, which follows only the RemitDetails lookup; the
    ''' pay-order lookup below writes lResult and cannot change the result.
    ''' </summary>
    Private Function GetRemitDetails(Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim lResult As Boolean
        Dim lngResult As Boolean
        Try
            lngResult = True
            ' The reference branch name is cleared first so a name from an earlier voucher does
            ' not carry over when this one has no remittance record or sets no name.
            mvarRefBranchName = ""
            lResult = True
            'IF LONG TERM OR PAY ORDER OR DD OR FCCB
            If (Me.VoucherType = VoucherTypesEnum.trnfccb Or Me.VoucherType = VoucherTypesEnum.trnlongterm Or Me.VoucherType = VoucherTypesEnum.PayOrder Or Me.VoucherType = VoucherTypesEnum.trnlragdr Or VoucherType = VoucherTypesEnum.DemandDraft) Then
                With RemitDetails
                    lResult = .GetRecord(TransactionCode, TrnDate, TrnAuto)
                    lngResult = lResult
                    If lResult = False Then GoTo 10
                    ' Long-term, demand-draft and lragdr vouchers also get the authoriser names,
                    ' draft properties and the remitting branch's name; pay orders get the
                    ' authoriser names and BCPO properties; FCCB vouchers stop at the load.
                    If (mvarVoucherType = VoucherTypesEnum.trnlongterm Or mvarVoucherType = VoucherTypesEnum.DemandDraft Or mvarVoucherType = VoucherTypesEnum.trnlragdr) Then
                        FillAutho1and2Name()
                        FillDraftRelatedProperties()
                        mvarRefBranchName = gBranchName(.RemBranchCode)
                    ElseIf (mvarVoucherType = VoucherTypesEnum.PayOrder) Then
                        FillAutho1and2Name()
                        FillBCPORelatedProperties()
                    End If
                End With
            End If
            ' Pay order example: when RemitDetails is not found, the jump to 10 skips this block
            ' and False is returned; otherwise natures ordered below Withdrawal are looked up by
            ' auto number, date and branch, and the rest by branch, account, cheque date and the
            ' InstrumentNumber RemitDetails just loaded.
            If Me.VoucherType = VoucherTypesEnum.PayOrder Then
                With PayOrderDetails
                    If mvarCrDr < TransactionNatureEnum.Withdrawal Then
                        lResult = .GetRecord(TrnAuto, TrnDate, BranchCode)
                    Else
                        lResult = .GetRecordForTrans(mvarBranchCode, mvarAcNo, mvarChequeDate, RemitDetails.InstrumentNumber)
                    End If
                End With
            End If
10:
            GetRemitDetails = lngResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRemitDetails", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Inter-branch details are loaded for funds transferred, funds received and internal vouchers,
    ''' choosing the creditor or debtor role of the matching pair by whether CrDr is below
    ''' Withdrawal; any other voucher type returns True without a lookup.
    ''' </summary>
    Private Function GetIBITDetails(Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim lResult As Boolean
        Try
            lResult = True
            If mvarVoucherType = VoucherTypesEnum.trnfundtransferred Then
                With IBIT
                    lResult = .GetRecordByAutoNo(IIf(CrDr < TransactionNatureEnum.Withdrawal, IBITOrgRespEnum.IBITOrgCreditor, IBITOrgRespEnum.IBITOrgDebtor), BranchCode, TrnDate, TrnAuto)
                    ' For funds transferred the name comes from RefBranch and only when the record
                    ' is found; for the other two types it comes from IBIT.BranchCode even after a
                    ' failed load, and mvarRefBranchName is not cleared first here as it is in
                    ' GetRemitDetails.
                    If lResult = True Then mvarRefBranchName = gBranchName(.RefBranch)
                End With
            ElseIf mvarVoucherType = VoucherTypesEnum.trnfundreceived Then
                With IBIT
                    lResult = .GetRecordByAutoNo(IIf(CrDr < TransactionNatureEnum.Withdrawal, IBITOrgRespEnum.IBITRespCreditor, IBITOrgRespEnum.IBITRespDebtor), BranchCode, TrnDate, TrnAuto)
                    mvarRefBranchName = gBranchName(IBIT.BranchCode)
                End With
            ElseIf mvarVoucherType = VoucherTypesEnum.trninternalvch Then
                With IBIT
                    lResult = .GetRecordByAutoNo(IIf(CrDr < TransactionNatureEnum.Withdrawal, IBITOrgRespEnum.IBTransCr, IBITOrgRespEnum.IBTransDr), BranchCode, TrnDate, TrnAuto)
                    mvarRefBranchName = gBranchName(IBIT.BranchCode)
                End With
            End If
10:
            GetIBITDetails = lResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIBITDetails", g_modName)
        End Try
    End Function


End Class
