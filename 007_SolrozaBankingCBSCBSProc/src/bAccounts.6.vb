' Adds two members to bAccounts: Pass, which authorises an account, and GetNodeValue, a small XML
' helper that stands apart from it. Pass reloads the account and then branches on the stored
' authorised flag. A value of 2 is treated as a correction authorisation, and 1 as the first pass
' of a newly opened account, which runs checks and then the opening side effects. After that it
' may reset the moratorium debit rate for home loans, saves the row, and runs follow-up steps: a
' disbursement voucher, a locker lien, passing sibling multi-currency accounts, and account status
' history. Errors are rethrown through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bAccounts
    Inherits BusinessCommon
    Implements IDisposable


    ''' <summary>
    ''' Authorises account AcNo using the Supervisor, AuthoNode and AuthoDateTime already set on
    ''' this instance. A failed check sets ErrorStr (or leaves it to the called check) and returns
    ''' False; otherwise the result mostly follows the save of the account row. For IsLastBatch,
    ''' Nothing or a value whose Val is zero means "not the last batch", and any non-zero value such
    ''' as 1 or "1" means the last batch of a correction.
    ''' </summary>
    Public Function Pass(ByVal AcNo As Double, Optional ByRef IsLastBatch As Object = Nothing) As Boolean
        Const mlngErrorHandlerLine As Integer = 0
        Dim iSupervisor As Integer
        Dim iAuthoNode As Integer

        Dim iAuthoDateTime As Object
        Dim oAuthentication As bAuthentication
        'Check whether the account is passed by a different operator

        Dim blnUpdated As Boolean
        Dim blnMultiCurrencyAcPassed As Boolean
        Dim blnIsBatchUpdated As Boolean
        Dim decAccountOpeningCharges As Decimal
        Dim oRs As DataTable
        Dim blnIsLastBatch As Boolean
        Dim oAccounts As bAccounts
        Dim blnIsHDFCLoan As Boolean
        Dim blnIsMof As Boolean
        Dim strTempAuth As Short
        Dim oDepMas As dDepositmaster

        Dim oChangeHistoryDAL As dChangeHistory
        Dim oFreezDAL As dAccountFreez

        Dim decGSTAmount As Decimal
        Dim decTotalGstAmount As Decimal

        Dim lngACNoWOC As Long
        Dim strCGSTAcNo As String
        Dim strSGSTAcNo As String
        Dim strIGSTAcNo As String
        Dim strUTGSTAcNo As String
        Dim strCessAcNo As String
        Dim decCessAmount As Decimal
        Dim strVchrNumbers As String
        Dim strDisbSource As String
        Dim intMODE As Short
        Dim blnSmsPassed As Boolean

        Dim blnFreezChange As Boolean
        Dim oDisbSchDAL As dDisbursementSchedule
        Dim oDisbSchedule As bDisbursementSchedule
        Dim dtFreezHist As DataTable
        Dim dtFreez As DataTable


        Dim blnGenerateProcessingChgVch As Boolean


        Dim strHistoryDetail As String
        Dim blnAuthoHistory As Boolean
        blnGenerateProcessingChgVch = False

        ' Copies the authorisation fields before GetRecord reloads the record, because the reload
        ' can replace them with stored values; they are put back right after the reload.
        iSupervisor = Supervisor
        iAuthoNode = AuthoNode
        iAuthoDateTime = AuthoDateTime
        ' blnPass and blnReject are instance fields, reset on every call; blnPass is raised only
        ' once the account record has loaded.
        blnPass = False
        blnReject = False
        blnAuthoHistory = False
        Dim IsGSTDeferred As Boolean = False
        Try
            Dim CurrDate As Object
            ' This branch working date is the effective date for the customer pass, charges,
            ' interest rate lookups, the lien and the history rows.
            CurrDate = FetchWorkingDate(mvarBranchCode)
            Dim odAccounts As New dAccounts
            Dim bLimitObj As bLimitAccount
            ' A missing account stops here with message Msg0072 and the default False result.
            If GetRecord(AcNo, Nothing, 0, 0.0F, True, True) = False Then
                ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0072") & "|"
                Exit Function
            End If
            blnPass = True
            If blnFromCorrectinAutho = False Then 'there was problem in changing any value in authorise account (when finding the acct. through correction entry)
                Supervisor = iSupervisor
                AuthoNode = iAuthoNode
                AuthoDateTime = iAuthoDateTime
            End If

            ' An IsMOF value of 2 is cleared on the record. Under bank nature 17 it also raises
            ' blnIsMof, which later lets an unauthorised customer be passed automatically and
            ' triggers the disbursement voucher after the save.
            If IsMOF = 2 Then
                IsMOF = 0
                If GetBankNature() = 17 Then
                    blnIsMof = True
                End If
            End If
            blnIsLastBatch = False
            If Not IsNothing(IsLastBatch) Then
                If Val(IsLastBatch) = 0 Then
                    blnIsLastBatch = False
                Else
                    blnIsLastBatch = True
                End If
            End If
            ' Correction authorisation enables change history. Only the last batch clears the flag
            ' to 0, so earlier batches keep the value 2. Here only the AML check and the risk
            ' category history run; the new-account steps below are skipped.
            If mvarAuthorised = 2 Then
                blnAuthoHistory = True
                If blnIsLastBatch Then mvarAuthorised = 0
                If Not IsValidForAML Then
                    Pass = False
                    Exit Function
                End If
                InsertIntoRiskCategoryHistory(True)
            ElseIf mvarAuthorised = 1 Then
                If mvarBaseType = BaseTypeEnum.LoanAccounts Or mvarBaseType = 4 Or mvarBaseType = 3 Then
                    ' Base types loan, 4 and 3 must pass CheckDrProcessingVoucher when the bank
                    ' nature is 19 or the CheckDRBalAtAcOpen rule is on.
                    If GetBankNature() = 19 OrElse IsRuleEnable(RuleNo.CheckDRBalAtAcOpen) Then
                        If CheckDrProcessingVoucher(iAuthoNode, iSupervisor) = False Then
                            Pass = False
                            Exit Function
                        End If
                    End If
                End If
                ' An unauthorised customer blocks the pass, except when blnIsMof is set. In that
                ' case the customer is passed first with the same supervisor, node and working
                ' date.
                With New dCustomer
                    If .IsCustomerAuthorised(CustomerNumber) = False Then
                        If blnIsMof = True Then
                            With New bCustomer
                                .Pass(CustomerNumber, AuthoIDEnum.CustomerAccountPass, iSupervisor, iAuthoNode, CurrDate)
                                .Dispose()
                            End With
                        Else
                            ErrorStr = ErrorStr & " Customer Not Authorised. You can not pass the Account|"
                            Pass = False
                            Exit Function
                        End If
                    End If
                End With
                If CustomerValidToAuthoriseAc(CustomerNumber, BranchCode) = False Then
                    Pass = False
                    Exit Function
                End If
                ' The pass is refused when the operator's gPassingLevel is lower than the
                ' supervisor's.
                If gPassingLevel(OperatorID) < gPassingLevel(Supervisor) Then
                    Pass = False
                    ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0154") & "|"
                    Exit Function
                End If
                ' The supervisor must be a different user from the account's operator.
                If Supervisor = OperatorID Then
                    Pass = False
                    ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0073") & "|"
                    Exit Function
                End If
                If Not IsValidForAML Then
                    Pass = False
                    Exit Function
                End If
                ' strTempAuth keeps the original value 1 so the processing charge, locker lien and
                ' multi-currency steps can recognise a first pass. In the correction branch it
                ' stays 0, so those steps do not run.
                strTempAuth = mvarAuthorised
                ' 0 is the value written when the row is saved further down.
                mvarAuthorised = 0
                If mvarBaseType = BaseTypeEnum.LoanAccounts Then
                    ' The home-loan flag needs three things: a first instalment date, the Home
                    ' loan purpose, and a BankShortName app setting that matches a fixed name once
                    ' uppercased. Appending "" turns a missing setting into an empty string, so it
                    ' does not fail.
                    If Not LoanDetails.FirstInstDate Is Nothing Then
                        If AccountType.LoanPurpose = LoanPurpose.Home Then
                            If UCase(System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "") = "VALVATIA" Then
                                blnIsHDFCLoan = True
                            End If
                        End If
                    End If
                    ' Before any charges, the loan details are saved with Principle zeroed and
                    ' NextInstDate set to FirstInstDate.
                    With LoanDetails
                        .Principle = 0
                        .NextInstDate = .FirstInstDate
                        .InsertUpdateRecord(DataUpdateEnum.Update)

                        'Change 17/07/11
                        If (GetBankNature() = 11 OrElse IsRuleEnable(RuleNo.EnableGenProcChgVchAtAcOpen)) AndAlso strTempAuth = 1 Then
                            If .ProcessingCharges <> 0 Then
                                .GenerateChargesVoucher(CurrDate, .Acno, .ModeofProcessChg, .ProcessingCharges, Supervisor, iAuthoNode, .BranchCode, .processingChgAcNo)
                            End If
                        End If
                        'End Change 17/07/11


                        Try
                            oDisbSchDAL = New dDisbursementSchedule
                            oDisbSchDAL.MarkDisbAuthorised(AcNo, Supervisor)
                            oDisbSchDAL = Nothing
                        Catch ex As Exception
                        End Try
                    End With
                End If
                blnGenerateProcessingChgVch = True
                ' Account opening charges are queued as pending for every base type except 6 and
                ' 1. When the call succeeds and reports a positive amount, that amount is added to
                ' WarningMsg through Msg0074.
                If mvarBaseType <> 6 And mvarBaseType <> 1 Then
                    If GenAccountOpenChgIntoPending(mvarBranchCode, mvarAcNo, decAccountOpeningCharges) Then
                        If decAccountOpeningCharges > 0 Then
                            WarningMsg = String.Format(GetBusinessMessage(BusinessResource.AccountResource, "Msg0074"), decAccountOpeningCharges) & "|"
                        End If
                    End If
                End If

                ' For guarantee accounts, the customer guarantee line is checked or generated
                ' first. The guarantee limit is then passed, flagged as coming from new account
                ' opening.
                If mvarBaseType = BaseTypeEnum.Guarantee Then
                    CheckAndGenCustGuaranteeLine(mvarBranchCode, mvarCustomerNumber, mvarAcNo, mvarOpeningDate, mvarCurrencyCode, iSupervisor)
                    BGLimitObj = New bGuaranteeLimit
                    With BGLimitObj
                        .IsEntryFromNewAcOpen = True
                        .Pass(mvarAcNo, 1, iSupervisor)
                    End With
                End If
                ' A customer number of 0 or below skips marking the customer operative.
                If CustomerNumber > 0 Then
                    With New dCustomer
                        .MarkCustomerOperative(CustomerNumber)
                    End With
                End If

                ' The scheme nature is compared case-insensitively, so both "p" and "P" create the
                ' PPF master entry.
                If UCase(AccountType.SchemeNature) = "P" Then
                    Call MakePPFMasterEntry()
                End If

                If mvarNetBankingAllow = 1 Then
                    ' The record is built as AcNo^BaseType^1^TransAllow|. For example, account
                    ' 1001 with base type 2 and TransAllow 1 gives "1001^2^1^1|". Pass receives
                    ' this result and is replaced if the account save below succeeds.
                    Pass = UpdateInternetBankingDetails(mvarCustomerNumber, mvarOperator, mvarSupervisor, mvarAcNo & "^" & mvarBaseType & "^1^" & mvarNetBankingTransAllow & "|", False, "", "", -1, "", 0, 0, 0, -1, -1, -1, 0)
                End If

                ' A limit account is passed only when GetRecord finds one for this account with
                ' the value 1.
                If (mvarBaseType = BaseTypeEnum.LoanAccounts Or mvarBaseType = 4 Or mvarBaseType = 3) Then
                    bLimitObj = New bLimitAccount
                    If bLimitObj.GetRecord(AcNo, 1) Then
                        bLimitObj.AuthorisationNode = AuthoNode
                        bLimitObj.Pass(AuthoIDEnum.LimitAccount_Pass, BranchCode, AcNo, 1, iSupervisor, Nothing, False, Nothing)
                    End If
                End If

                ' For each rate type, a default-rate row is inserted when the branch default is
                ' non-zero and differs from the account's Rate1. For example, a default of 12 and
                ' an account rate of 11.5 give DefRate 12 and NewRate 11.5. A default of 0, or an
                ' account rate of 12, adds nothing. One objDefIntRate instance is reused for every
                ' insert.
                If (mvarBaseType = BaseTypeEnum.LoanAccounts Or mvarBaseType = 4 Or mvarBaseType = 3) Then
                    Dim objDefIntRate As New bIntRateMasterDefault
                    If InterestRates.GetRecord(Me.AcNo, InterestRateTypeEnum.DebitInterestRate, CurrDate) = True Then
                        If AccountTypeBranch.DebitInterestRate <> 0 And Not AccountTypeBranch.DebitInterestRate = InterestRates.Rate1 Then
                            With objDefIntRate
                                .Acno = Me.AcNo
                                .RateType = InterestRateTypeEnum.DebitInterestRate
                                .DefRate = AccountTypeBranch.DebitInterestRate
                                .NewRate = InterestRates.Rate1
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End With
                        End If
                    End If

                    If InterestRates.GetRecord(Me.AcNo, InterestRateTypeEnum.CreditInterestRate, CurrDate) = True Then
                        If AccountTypeBranch.PenalInterestRate <> 0 And Not AccountTypeBranch.PenalInterestRate = InterestRates.Rate1 Then
                            With objDefIntRate
                                .Acno = Me.AcNo
                                .RateType = InterestRateTypeEnum.CreditInterestRate
                                .DefRate = AccountTypeBranch.PenalInterestRate
                                .NewRate = InterestRates.Rate1
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End With
                        End If
                    End If
                    If InterestRates.GetRecord(Me.AcNo, InterestRateTypeEnum.PenalInterest, CurrDate) = True Then
                        If AccountTypeBranch.PenalInterestRate <> 0 And Not AccountTypeBranch.PenalInterestRate = InterestRates.Rate1 Then
                            With objDefIntRate
                                .Acno = Me.AcNo
                                .RateType = InterestRateTypeEnum.PenalInterest
                                .DefRate = AccountTypeBranch.PenalInterestRate
                                .NewRate = InterestRates.Rate1
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End With
                        End If
                    End If
                    If InterestRates.GetRecord(Me.AcNo, InterestRateTypeEnum.LoanAgainstClg, CurrDate) = True Then
                        If AccountTypeBranch.AgainstClgInterestRate <> 0 And Not AccountTypeBranch.AgainstClgInterestRate = InterestRates.Rate1 Then
                            With objDefIntRate
                                .Acno = Me.AcNo
                                .RateType = InterestRateTypeEnum.LoanAgainstClg
                                .DefRate = AccountTypeBranch.AgainstClgInterestRate
                                .NewRate = InterestRates.Rate1
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End With
                        End If
                    End If

                    objDefIntRate = Nothing
                End If
                ' False marks this as a first-pass history entry, in contrast to True in the
                ' correction branch.
                InsertIntoRiskCategoryHistory(False)

                'Open Account Welcome Message
                With New dCustomerAlerts
                    ' Queues the new-account welcome message under the entry node and the
                    ' operator.
                    .GenerateNewAcWecomeMsg(mvarAcNo, mEntryNode, mvarOperator)
                End With

            End If

            ' When the first instalment falls after the working date, the debit rate runs from the
            ' opening date to the day before the first instalment at MoratoriumDrIntRate. The
            ' working date is used if the opening date is null. For example, a first instalment on
            ' the 10th ends the moratorium slab on the 9th.
            If blnIsHDFCLoan = True Then
                Dim dtOpeningDate As Date
                If Not IsDateNull(OpeningDate) Then
                    dtOpeningDate = OpeningDate
                Else
                    dtOpeningDate = CurrDate
                End If
                If CDate(LoanDetails.FirstInstDate) > CurrDate Then
                    If InterestRates.GetRecord(Me.AcNo, InterestRateTypeEnum.DebitInterestRate, dtOpeningDate) Then
                        ' The existing debit rate row is moved to start on the first instalment
                        ' date, so the regular rate applies from then. For corrections, history
                        ' rows record the change under iBatchID, or under a new
                        ' ChangeHistoryBatchID running number when iBatchID is 0 or below.
                        If CDate(InterestRates.StartingDate) <> CDate(LoanDetails.FirstInstDate) Then
                            If blnAuthoHistory = True Then
                                If iBatchID > 0 Then
                                    InterestRates.pBatchID = iBatchID
                                Else
                                    InterestRates.pBatchID = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
                                End If
                                objHist.AddChanges(BranchCode, InterestRates.pBatchID, "IntRateMaster", "StartingDate", InterestRates.StartingDate, "Old Starting Date : " & InterestRates.StartingDate, LoanDetails.FirstInstDate, "New Starting Date: " & LoanDetails.FirstInstDate, Me.AcNo, 0, CurrDate, LastCorrectionOpr, iSupervisor, 1, iAuthoNode, Convert.DBNull, InterestRates.Auto_Renamed, InterestRates.RateType, AccountOpeningProcessEnum.BulkAccountOpening, Nothing)
                            End If
                            InterestRates.StartingDate = LoanDetails.FirstInstDate
                            InterestRates.InsertUpdateRecord(DataUpdateEnum.Update)
                        End If

                        ' The row covering the opening date is read again. If it already has the
                        ' exact moratorium start, end and rate, it is left alone; otherwise it is
                        ' rewritten as the moratorium slab.
                        If InterestRates.GetRecord(Me.AcNo, InterestRateTypeEnum.DebitInterestRate, dtOpeningDate) Then
                            If InterestRates.StartingDate = dtOpeningDate AndAlso CDate(InterestRates.EndingDate) = CDate(LoanDetails.FirstInstDate).AddDays(-1) AndAlso InterestRates.Rate1 = AccountMaster.MoratoriumDrIntRate Then
                            Else
                                If blnAuthoHistory = True Then
                                    objHist.AddChanges(BranchCode, InterestRates.pBatchID, "IntRateMaster", "StartingDate", InterestRates.StartingDate, "Old Starting Date : " & InterestRates.StartingDate, dtOpeningDate, "New Starting Date: " & dtOpeningDate, Me.AcNo, 0, CurrDate, LastCorrectionOpr, iSupervisor, 1, iAuthoNode, Convert.DBNull, InterestRates.Auto_Renamed, InterestRates.RateType, AccountOpeningProcessEnum.BulkAccountOpening, Nothing)
                                    objHist.AddChanges(BranchCode, InterestRates.pBatchID, "IntRateMaster", "EndingDate", InterestRates.EndingDate, "Old Ending Date : " & InterestRates.EndingDate, CDate(LoanDetails.FirstInstDate).AddDays(-1), "New Ending Date: " & CDate(LoanDetails.FirstInstDate).AddDays(-1), Me.AcNo, 0, CurrDate, LastCorrectionOpr, iSupervisor, 1, iAuthoNode, Convert.DBNull, InterestRates.Auto_Renamed, InterestRates.RateType, AccountOpeningProcessEnum.BulkAccountOpening, Nothing)
                                End If
                                InterestRates.Rate1 = AccountMaster.MoratoriumDrIntRate
                                InterestRates.Amount1 = 99999999999D
                                InterestRates.StartingDate = dtOpeningDate
                                InterestRates.EndingDate = CDate(LoanDetails.FirstInstDate).AddDays(-1)
                                InterestRates.InsertUpdateRecord(DataUpdateEnum.Update)
                            End If
                        Else
                            If blnAuthoHistory = True Then
                                objHist.AddChanges(BranchCode, InterestRates.pBatchID, "IntRateMaster", "StartingDate", "", "Old Starting Date : ", dtOpeningDate, "New Starting Date: " & dtOpeningDate, Me.AcNo, 0, CurrDate, LastCorrectionOpr, iSupervisor, 1, iAuthoNode, Convert.DBNull, InterestRates.Auto_Renamed, InterestRates.RateType, AccountOpeningProcessEnum.BulkAccountOpening, Nothing)
                                objHist.AddChanges(BranchCode, InterestRates.pBatchID, "IntRateMaster", "EndingDate", "", "Old Ending Date : ", CDate(LoanDetails.FirstInstDate).AddDays(-1), "New Ending Date: " & CDate(LoanDetails.FirstInstDate).AddDays(-1), Me.AcNo, 0, CurrDate, LastCorrectionOpr, iSupervisor, 1, iAuthoNode, Convert.DBNull, InterestRates.Auto_Renamed, InterestRates.RateType, AccountOpeningProcessEnum.BulkAccountOpening, Nothing)
                            End If
                            InterestRates.StartingDate = dtOpeningDate
                            InterestRates.EndingDate = CDate(LoanDetails.FirstInstDate).AddDays(-1)
                            InterestRates.Rate1 = AccountMaster.MoratoriumDrIntRate
                            InterestRates.Amount1 = 99999999999D
                            InterestRates.InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If
                    End If
                End If
            End If
            FillRs()

            ' rsMain, prepared by FillRs, is written here. blnUpdated stays False when the write
            ' fails, which skips the lien and the multi-currency steps.
            If odAccounts.InsertUpdateRecord(rsMain) Then
                blnUpdated = True
                ' For a correction with a batch ID, the result becomes that of
                ' UpdateCorrectionBatch. Creating oChangeHistoryDAL here is also what enables the
                ' status history step at the end.
                If blnAuthoHistory = True Then
                    If iBatchID > 0 Then
                        oChangeHistoryDAL = New dChangeHistory
                        blnAuthoHistory = True
                        blnUpdated = oChangeHistoryDAL.UpdateCorrectionBatch(iBatchID, BranchCode, iSupervisor, "", False)
                    Else
                        blnUpdated = True
                    End If
                End If

                Pass = blnUpdated
            End If


            ' Reads the disbursement mode, the transfer account, the GST and cess accounts and the
            ' amounts, then generates the disbursement voucher. This runs whether or not the save
            ' succeeded.
            If blnIsMof Then
                oDisbSchDAL = New dDisbursementSchedule
                oDisbSchDAL.GetDisbOptionAndTrfAcNo(Me.AcNo, intMODE, lngACNoWOC, strCGSTAcNo, strSGSTAcNo, decGSTAmount, strIGSTAcNo, strUTGSTAcNo, decCessAmount, strCessAcNo)
                oDisbSchedule = New bDisbursementSchedule
                oDisbSchedule.GenerateDisbVoucher(CurrDate, Me.AcNo, lngACNoWOC, intMODE, OperatorID, iSupervisor, iAuthoNode,
                                                  BranchCode, strCGSTAcNo, strSGSTAcNo, decGSTAmount, strIGSTAcNo, strUTGSTAcNo, decCessAmount, strCessAcNo)
            End If


            If blnUpdated Then
                ' Under bank nature 20, the customer risk category is refreshed. On a first locker
                ' pass, an unauthorised lien for the locker deposit amount is placed on the
                ' referenced deposit, and that deposit is marked as liened.
                If GetBankNature() = 20 Then
                    odAccounts.UpdateCustomerRiskCategory(mvarCustomerNumber, mvarAcNo, mvarBranchCode, CurrDate, mvarOperator, iSupervisor, iAuthoNode)
                    If strTempAuth = 1 AndAlso mvarBaseType = BaseTypeEnum.Locker Then
                        Dim oLien As New bLien
                        With oLien
                            .AcNo = LockerAccount.RefAcNo
                            .Amount = LockerAccount.DepositAmount
                            .BranchCode = mvarBranchCode
                            .DepositNumber = LockerAccount.RefDepNo
                            .EffectiveDate = CurrDate
                            .LienForAccount = mvarAcNo
                            .NotingDate = CurrDate
                            .Remark = " Lien Marked for Locker Account " & mvarAcNo
                            .NotingOpr = mvarOperator
                            .NotingSpr = iSupervisor
                            .Authorised = 0
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With

                        oDepMas = New dDepositmaster
                        oDepMas.MarkLienDeposit(LockerAccount.RefAcNo, LockerAccount.RefDepNo)

                        oLien = Nothing
                    End If
                End If
            End If

            ' Passes each sibling multi-currency account on a new bAccounts with the same
            ' supervisor, time and node. Setting blnAcMultiPassProcStarted on each child stops it
            ' from starting the cascade again. Any failing child makes Pass False, while
            ' blnUpdated reflects only the last child.
            If blnUpdated And strTempAuth = 1 And IsMultiCurrency = 1 Then
                If blnAcMultiPassProcStarted = False Then
                    oRs = odAccounts.GetMultiCurrencyAccountList(CustomerNumber, Me.AcNo, BaseType, 1)
                    For Each row As DataRow In oRs.Rows
                        ' Each earlier child is disposed before the next is created; the last one
                        ' is disposed in Finally.
                        If Not oAccounts Is Nothing Then oAccounts.Dispose()
                        oAccounts = New bAccounts
                        oAccounts.NewAccountInitialise()
                        oAccounts.Supervisor = Supervisor
                        oAccounts.AuthoDateTime = AuthoDateTime
                        oAccounts.AuthoNode = AuthoNode
                        oAccounts.blnAcMultiPassProcStarted = True
                        If oAccounts.Pass(row("AcNo")) = True Then
                            blnUpdated = True
                        Else
                            blnUpdated = False
                            Pass = False
                        End If
                    Next row
                End If
            End If
            'Update Account Status Change History for both Pass and Correction Authorise
            If blnAuthoHistory And iBatchID > 0 And Not oChangeHistoryDAL Is Nothing Then

                ' Looks up the ACCOUNTS.STATUS change in this correction batch. When the old and
                ' new values differ, one CorrectionAuth row is appended to the status change
                ' history. For example, an old value of 1 and a new value of 3 give OldStatus 1
                ' and NewStatus 3.
                dtFreezHist = oChangeHistoryDAL.GetRecord(BranchCode, iBatchID,
                oChangeHistoryDAL.GetTableCode("ACCOUNTS"), oChangeHistoryDAL.GetFieldCode("ACCOUNTS", "STATUS"), Me.AcNo, 0,
                 "")
                If dtFreezHist.Rows.Count > 0 Then


                    If GetShortValue(dtFreezHist.Rows(0)("OldValue")) <> GetShortValue(dtFreezHist.Rows(0)("NewValue")) Then


                        oFreezDAL = New dAccountFreez

                        dtFreez = oFreezDAL.GetAcStatusChangeHistoryRecord
                        With dtFreez
                            Dim rowFreez As DataRow
                            rowFreez = dtFreez.NewRow
                            rowFreez("AcNo") = Me.AcNo
                            rowFreez("OldStatus") = GetShortValue(dtFreezHist.Rows(0)("OldValue"))
                            rowFreez("NewStatus") = GetShortValue(dtFreezHist.Rows(0)("NewValue"))
                            rowFreez("EntryDate") = CurrDate
                            rowFreez("EntryTime") = Now()
                            rowFreez("EntryOpr") = LastCorrectionOpr
                            rowFreez("EntryNode") = iAuthoNode
                            rowFreez("ChangeType") = dAccountFreez.AcStatusChangeType.CorrectionAuth
                            rowFreez("Supervisor") = iSupervisor
                            dtFreez.Rows.Add(rowFreez)

                            oFreezDAL.AddInAcStatusChangeHistory(dtFreez)
                            oFreezDAL = Nothing

                            dtFreez.Rows.Clear()
                            dtFreez.Clear()
                            dtFreez.Dispose()
                            dtFreez = Nothing
                        End With
                        dtFreezHist.Rows.Clear()
                        dtFreezHist.Clear()
                        dtFreezHist.Dispose()
                        dtFreezHist = Nothing
                    End If
                End If
            End If

        Catch ex As Exception
            ' Errors are not turned into False: they are rethrown, wrapped with the method and
            ' module names.
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        Finally
            ' Releases the sibling list and the last child account on both success and error
            ' paths.
            If Not oRs Is Nothing Then
                oRs.Rows.Clear()
                oRs = Nothing
            End If
            If Not oAccounts Is Nothing Then
                oAccounts.Dispose()
                oAccounts = Nothing
            End If
            oDepMas = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the value of the node read just after the first element whose name matches NodeName,
    ''' ignoring case and surrounding spaces. For example,
    ''' "&lt;a&gt;&lt;Amt&gt;50&lt;/Amt&gt;&lt;/a&gt;" with "amt" gives "50". The result is "" when
    ''' nothing matches or the XML cannot be parsed.
    ''' </summary>
    Public Function GetNodeValue(ByVal XMLString As String, ByVal NodeName As String) As String
        Dim objXmlReader As XmlReader
        Dim strValue As String = ""

        ' The reader is created before the Try block, so a Nothing XMLString raises the exception
        ' from StringReader to the caller instead of returning "".
        objXmlReader = XmlReader.Create(New System.IO.StringReader(XMLString))
        Try
            While objXmlReader.Read
                If objXmlReader.NodeType = XmlNodeType.Element Then

                    If objXmlReader.Name.ToUpper.Trim = NodeName.ToUpper.Trim Then
                        ' Moves from the start tag to the following node, usually the element's
                        ' text, whose Value becomes the result.
                        objXmlReader.Read()
                        strValue = objXmlReader.Value
                        Exit While
                    End If
                End If
            End While
        Catch ex As Exception
            ' A parse error part way through still returns "", even if earlier elements were read
            ' without problems.
            strValue = ""
        Finally
            ' The reader is closed on every path, including after an early Exit While.
            If Not objXmlReader Is Nothing Then
                objXmlReader.Close()
                objXmlReader = Nothing
            End If

        End Try


        Return strValue
    End Function


End Class
