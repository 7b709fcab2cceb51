' Part of the account business object, which loads, saves and steps an account through its opening
' screens. GetRecord reads an Accounts row through dAccounts into the shared table rsMain and
' calls FillProperties on it. It then loads the subordinate objects that the account's base type
' needs. InsertUpdateRecord does the reverse: FillRs copies the properties back into rsMain before
' dAccounts saves it. CurrentProcess and NextScreenToProcess move through twenty per-screen flags
' with GetNextScreenToProcess and MarkNotAvailableScreens, and the save methods advance them.
' Dispose releases the subordinate objects and rsMain.
#Region "Namespace"
Option Strict On

Imports System.Math
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSProc.BusinessCommon
Imports Solroza.Banking.CBS.CBSBusiness.BusinessEnum

#End Region

Partial Public Class bAccounts
    Inherits BusinessCommon
    Implements IDisposable

#Region "Declaration &  Initialisation"
    ''' <summary>
    ''' Guards Dispose(Boolean) so that a second call does nothing; it is set before the references
    ''' are cleared.
    ''' </summary>
    Dim disposed As Boolean = False

#Region "Properties"
    Public mvarGLPL As bGLPL
    Public objLoan As New bLoanDetails
    Public Records As bLoanRepaymentSchColl
    Public blnPass As Boolean = False
    Public blnReject As Boolean = False
    Public mvarDepositNumber As Short
    ''' <summary>
    ''' GetRecord only ever sets this to True, for an other-deposit account whose scheme nature is
    ''' "D"; Dispose resets it.
    ''' </summary>
    Public IsDailyDepositSchemeAc As Boolean = False
    Public FirstCustomerNumber As Integer


#End Region
    ''' <summary>
    ''' Copies every property into the first row of rsMain, so rsMain must already hold at least one
    ''' row; InsertUpdateRecord makes sure of that by reloading or adding a row. Optional columns
    ''' whose value is 0 or an empty string are written as DBNull so the database stores NULL. For
    ''' example, CustomerNumber 0 is written as NULL and 1234 as 1234. Status, OpeningBalance and
    ''' the screen flags are written as they are, so a pending flag is stored as 0.
    ''' </summary>
    Private Sub FillRs()

        Try
            With rsMain
                .Rows(0)("BranchCode") = BranchCode
                .Rows(0)("Acno") = AcNo
                .Rows(0)("Actype") = AcType
                .Rows(0)("BaseType") = BaseType
                .Rows(0)("CustomerNumber") = IIf(CustomerNumber = 0, DBNull.Value, CustomerNumber)
                .Rows(0)("Name") = IIf(Name = "", DBNull.Value, Name)
                ' OpeningDate is the only date checked for Nothing here; the other dates go
                ' straight to FormatDateForDB.
                If Not OpeningDate Is Nothing Then
                    .Rows(0)("OpeningDate") = FormatDateForDB(OpeningDate)
                Else
                    .Rows(0)("OpeningDate") = DBNull.Value
                End If
                .Rows(0)("Ledger") = IIf(Ledger = 0, DBNull.Value, Ledger)
                .Rows(0)("Status") = Status
                .Rows(0)("OperationMode") = IIf(OperationMode = 0, DBNull.Value, OperationMode)
                .Rows(0)("OpeningBalance") = OpeningBalance
                .Rows(0)("StatementFrequency") = StatementFrequency
                .Rows(0)("StatementDate") = FormatDateForDB(StatementDate)
                .Rows(0)("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
                .Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0)("Authorised") = Authorised
                .Rows(0)("ClosingDate") = FormatDateForDB(ClosingDate)
                .Rows(0)("StatementInd") = StatementInd
                .Rows(0)("IsInActive") = IIf(IsInActive = 0, DBNull.Value, IsInActive)
                .Rows(0)("InActiveDate") = FormatDateForDB(InActiveDate)
                .Rows(0)("InActiveUptoDate") = FormatDateForDB(InActiveUptoDate)
                ' A missing AutoReActive is stored as 0 rather than NULL, unlike the neighbouring
                ' optional columns.
                .Rows(0)("AutoReActive") = IIf(IsNothing(AutoReActive), 0, AutoReActive)
                .Rows(0)("ReActiveDate") = FormatDateForDB(ReActiveDate)
                .Rows(0)("GeneralDetProccess") = GeneralDetProccess
                .Rows(0)("JointProcess") = JointProcess
                .Rows(0)("NomineesProcess") = NomineesProcess
                .Rows(0)("SignatoriesProcess") = SignatoriesProcess
                .Rows(0)("RemarksProcess") = RemarksProcess
                .Rows(0)("PowerofAttProcess") = PowerofAttProcess
                .Rows(0)("StatCodesProcess") = StatCodesProcess
                .Rows(0)("LimitSecProcess") = LimitSecProcess
                .Rows(0)("SuretyProcess") = SuretyProcess
                .Rows(0)("LoanDetailsProcess") = LoanDetailsProcess
                .Rows(0)("DisbProcess") = DisbProcess
                .Rows(0)("RepaySchProcess") = RepaySchProcess
                .Rows(0)("TDLinkProcess") = TDLinkProcess
                .Rows(0)("ChargesProcess") = ChargesProcess
                .Rows(0)("DrIntProcess") = DrIntProcess
                .Rows(0)("CrIntProcess") = CrIntProcess
                .Rows(0)("PenalIntProcess") = PenalIntProcess
                .Rows(0)("PenalIntCalcProcess") = PenalIntCalcProcess
                .Rows(0)("AgClgIntProcess") = AgClgIntProcess
                .Rows(0)("DailyDepositProcess") = DailyDepositProcess
                .Rows(0)("ProcessOver") = ProcessOver
                .Rows(0)("LastProcess") = LastProcess
                .Rows(0)("NextStmtDate") = FormatDateForDB(NextStmtDate)
                .Rows(0)("LastCorrectionOpr") = IIf(LastCorrectionOpr = 0, DBNull.Value, LastCorrectionOpr)
                .Rows(0)("ClosingAmount") = IIf(ClosingAmount = 0, DBNull.Value, ClosingAmount)
                .Rows(0)("ClosingCrDr") = IIf(ClosingCrDr = 0, DBNull.Value, ClosingCrDr)
                .Rows(0)("ClosingChequeNo") = IIf(ClosingChequeNo = 0, DBNull.Value, ClosingChequeNo)
                .Rows(0)("ClosingChequeDate") = FormatDateForDB(ClosingChequeDate)
                .Rows(0)("ClosingTrsfAcNo") = IIf(ClosingTrsfAcNo = 0, DBNull.Value, ClosingTrsfAcNo)
                .Rows(0)("ClosingOperator") = IIf(ClosingOperator = 0, DBNull.Value, ClosingOperator)
                .Rows(0)("ClosingSupervisor") = IIf(ClosingSupervisor = 0, DBNull.Value, ClosingSupervisor)
                .Rows(0)("IsClosingAuthorised") = IIf(IsClosingAuthorised = 0, DBNull.Value, IsClosingAuthorised)
                .Rows(0)("OldStatus") = IIf(OldStatus = 0, DBNull.Value, OldStatus)
                .Rows(0)("ClosingBranch") = IIf(ClosingBranch = 0, DBNull.Value, ClosingBranch)
                .Rows(0)("DailyTrnNo") = IIf(DailyTrnNo = 0, DBNull.Value, DailyTrnNo)
                .Rows(0)("AllowAccessFromOtherBranch") = mvarAllowAccessFromOtherBranch
                .Rows(0)("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
                .Rows(0)("IsForexAppl") = mvarIsForexAppl
                .Rows(0)("EefcaCurr") = IIf(mvarEefcaCurr = "", DBNull.Value, mvarEefcaCurr)
                .Rows(0)("EefcaPer") = mvarEefcaPer
                .Rows(0)("CombinedLimitFlag") = mvarCombinedLimitFlag
                .Rows(0)("NetBankingAllow") = mvarNetBankingAllow
                .Rows(0)("NetBankingTransAllow") = mvarNetBankingTransAllow
                .Rows(0)("AcnoCardNo") = IIf(mvarAcnoCardNo = "", DBNull.Value, mvarAcnoCardNo)
                .Rows(0)("EntryNode") = mEntryNode
                .Rows(0)("AuthoNode") = mAuthoNode
                .Rows(0)("OpeningTime") = IIf(IsNothing(mOpeningTime), DBNull.Value, mOpeningTime)
                ' AuthoDateTime is treated as missing when IsDateNull says so, not by comparing
                ' with 0.
                .Rows(0)("AuthoDateTime") = IIf(IsDateNull(mAuthoDateTime), DBNull.Value, mAuthoDateTime)
                .Rows(0)("IMFCode") = IIf(mvarIMFCode = 0, DBNull.Value, mvarIMFCode)
                ' These five columns use <= 0, so negative values are also stored as NULL.
                .Rows(0)("SocietyAcNo") = IIf(SocietyAcNo <= 0, DBNull.Value, SocietyAcNo)
                .Rows(0)("SocietyMember") = IIf(SocietyMember <= 0, DBNull.Value, SocietyMember)
                .Rows(0)("NRBCode") = IIf(NRBCode <= 0, DBNull.Value, NRBCode)
                .Rows(0)("IsMOF") = IIf(IsMOF <= 0, DBNull.Value, IsMOF)
                .Rows(0)("IsMultiCurrency") = IIf(IsMultiCurrency <= 0, DBNull.Value, IsMultiCurrency)
                .Rows(0)("BalanceVisibleLevel") = BalanceVisibleLevel
                .Rows(0)("SignAtAccount") = IIf(SignAtAccount = 0, DBNull.Value, SignAtAccount)
                .Rows(0)("isacssmof") = mvarIsAcssMof
                .Rows(0)("BalanceHideForOtherBranch") = mvarBalanceHideForOtherBranch
                .Rows(0)("CapitalAmount") = mvarCapitalAmount
                .Rows(0)("BankShare") = mvarBankShare
                .Rows(0)("closingReason") = mvarclosingReason
                .Rows(0)("StmtMode") = mvarStmtMode
                .Rows(0)("DefContact") = mvarDefContact
                .Rows(0)("IsKYC") = mvarIsKYC
            End With
        Catch ex As Exception
            ' Every method here rethrows through LANVOVEXError with its own name and gModuleName,
            ' so failures carry the method where they arose.
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Gives every child collection and detail object a fresh empty instance so a new account
    ''' starts with none of the data left by an earlier GetRecord. GLPL, PPFMaster, BGLimitObj and
    ''' objHist are not replaced. The function never assigns its result, so it returns Nothing.
    ''' </summary>
    Public Function NewAccountInitialise() As Object

        Try
            JointNames = New bJointNamesColl
            Nominees = New bNomineesColl
            PowerOfAttorney = New bPowerOfAttorneyColl
            Remarks = New bRemarksColl
            LoanReference = New bLoanReferenceColl
            Signatories = New bSignatoriesColl

            AccountMaster = New bAccountMaster
            InterestRates = New bIntRateMaster
            TDLink = New bTDLink
            StatisticsCodes = New bAccountCodes
            AccountType = New bAccountType
            AccountTypeBranch = New bAccountTypeBr
            LoanDetails = New bLoanDetails
            LoanRefNoDtl = New bLoanReference
            SuretyAccounts = New bSuretyAccountColl
            LockerAccount = New bLockerAccount
            DepositMaster = New bDepositMaster
            LoanRepC = New bLoanRepaymentSchColl
            Introducer = New bIntroducer
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "NewAccountInitialise", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' GetRecord calls GetRecord on AccountType, AccountTypeBranch and StatisticsCodes without
    ''' creating them, so they must exist from construction. InsertUpdateRecord likewise relies on
    ''' AccountMaster.
    ''' </summary>
    Public Sub New()
        StatisticsCodes = New bAccountCodes
        AccountType = New bAccountType
        AccountTypeBranch = New bAccountTypeBr
        AccountMaster = New bAccountMaster
    End Sub
    ''' <summary>
    ''' Follows the usual disposable pattern; SuppressFinalize tells the runtime not to run a
    ''' finalizer after an explicit dispose.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)

        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' With disposing True the child objects are disposed first. The references and rsMain are then
    ''' released in either case, and the disposed flag makes any later call a no-op.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then

            If disposing Then
                If Not AccountMaster Is Nothing Then AccountMaster.Dispose()
                If Not objHist Is Nothing Then objHist.Dispose()
                If Not AccountType Is Nothing Then AccountType.Dispose()
                If Not JointNames Is Nothing Then JointNames.Dispose()
                If Not Nominees Is Nothing Then Nominees.Dispose()
                If Not PowerOfAttorney Is Nothing Then PowerOfAttorney.Dispose()
                If Not Remarks Is Nothing Then Remarks.Dispose()
                If Not LoanReference Is Nothing Then LoanReference.Dispose()
                If Not Signatories Is Nothing Then Signatories.Dispose()
                If Not SuretyAccounts Is Nothing Then SuretyAccounts.Dispose()
                If Not LoanRepC Is Nothing Then LoanRepC.Dispose()
                If Not StatisticsCodes Is Nothing Then StatisticsCodes.Dispose()
                If Not InterestRates Is Nothing Then InterestRates.Dispose()
                If Not TDLink Is Nothing Then TDLink.Dispose()
                If Not AccountTypeBranch Is Nothing Then AccountTypeBranch.Dispose()
                If Not GLPL Is Nothing Then GLPL.Dispose()
                If Not LoanDetails Is Nothing Then LoanDetails.Dispose()
                If Not LoanRefNoDtl Is Nothing Then LoanDetails.Dispose()
                If Not DepositMaster Is Nothing Then DepositMaster.Dispose()
                If Not LockerAccount Is Nothing Then LockerAccount.Dispose()
                If Not Introducer Is Nothing Then Introducer.Dispose()
                If Not PPFMaster Is Nothing Then PPFMaster.Dispose()
                If Not BGLimitObj Is Nothing Then BGLimitObj.Dispose()
            End If
            disposed = True

            AccountMaster = Nothing
            objHist = Nothing
            AccountType = Nothing
            JointNames = Nothing
            Nominees = Nothing
            PowerOfAttorney = Nothing
            Remarks = Nothing
            LoanReference = Nothing
            Signatories = Nothing
            SuretyAccounts = Nothing
            LoanRepC = Nothing
            StatisticsCodes = Nothing
            InterestRates = Nothing
            TDLink = Nothing
            AccountTypeBranch = Nothing
            GLPL = Nothing
            LoanDetails = Nothing
            LoanRefNoDtl = Nothing
            DepositMaster = Nothing
            LockerAccount = Nothing
            Introducer = Nothing
            PPFMaster = Nothing
            BGLimitObj = Nothing

            ' The rows are cleared before the table is disposed, so the data is gone even if
            ' something else still holds rsMain.
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
            ' Assigning Nothing to a Boolean sets it to False.
            blnPass = Nothing
            blnReject = Nothing
            IsDailyDepositSchemeAc = Nothing
        End If
         
    End Sub
    ''' <summary>
    ''' Returns True when the Accounts row exists and the loads required for its base type succeed.
    ''' Otherwise it returns False, and most failures put a resource message in ErrorStr.
    ''' SerialNumber picks the deposit record; Nothing means 0, and then no deposit is loaded.
    ''' pIntRateForPremature and pPreMatRate go only to DepositMaster.GetRecord, and
    ''' blnGetShadowBalance only to AccountMaster.GetRecord.
    ''' </summary>
    Public Function GetRecord(ByVal AcnoID As Double, Optional ByRef SerialNumber As Object = Nothing, Optional ByVal pIntRateForPremature As Short = 0, Optional ByVal pPreMatRate As Single = 0.0F, Optional ByVal blnGetShadowBalance As Boolean = True, Optional ByVal blnGetCustomerdetails As Boolean = True) As Boolean

        Try
            Dim blnPremature As Boolean, intTaxCode As Short
            Dim blnFound As Boolean = False, blnSet As Boolean = False
            Dim objAccountsDB As dAccounts
            Dim IsFDsAvail As Boolean

            ' Passed to SetCustomerRelatedProperties and later copied into
            ' DepositMaster.IncomeTaxCode when a deposit is loaded.
            intTaxCode = 0
            If IsNothing(SerialNumber) Then
                DepositNumber = 0
            Else
                DepositNumber = CShort(SerialNumber)
            End If
            objAccountsDB = New dAccounts()
            ' CLng rounds a fractional AcnoID to the nearest whole number before the lookup.
            rsMain = objAccountsDB.GetRecord(CLng(AcnoID))
            If rsMain.Rows.Count = 0 Then
                GetRecord = False
                ' ErrorStr is replaced here, not appended to; the trailing "|" matches the
                ' separator that IsValidAccount uses.
                ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0001") & "|"
            Else
                FillProperties()
                GetRecord = True
                If blnGetCustomerdetails Then SetCustomerRelatedProperties(intTaxCode, blnPremature)

                ' Resumes an interrupted opening. CurrentProcess first becomes the screen after
                ' LastProcess, and NextScreenToProcess becomes the one after that. For example,
                ' with LastProcess 3, screen 4 pending, 5 flagged 2 and 6 pending, CurrentProcess
                ' ends at 4 and NextScreenToProcess at 6. Screens are skipped by the flags as
                ' loaded, because MarkNotAvailableScreens runs only afterwards.
                If ResumeAcOpening = True AndAlso gblnAlterInMiddle = False AndAlso gblnMultiCreation = False AndAlso ProcessOver = EnumProcessOver.ProcessOver_No Then
                    If IsValidCustomer(mvarCustomerNumber, mvarAcType, mvarBranchCode, mvarCurrencyCode) Then
                        If mvarBaseType = EnumBaseType.bOtherdeposit Then
                            SetDailyDepositSchemeProperty(mvarAcType)
                        End If
                        CurrentProcess = LastProcess
                        GetNextScreenToProcess()
                        CurrentProcess = NextScreenToProcess
                        GetNextScreenToProcess()
                        MarkNotAvailableScreens(mvarAcType)
                    Else
                        ' A customer who fails IsValidCustomer stops the load here, and this path
                        ' leaves ErrorStr unchanged.
                        GetRecord = False
                        blnFound = True
                        GoTo TerminateScript
                    End If
                End If
                If IsNothing(SerialNumber) Then
                    DepositNumber = 0
                Else
                    DepositNumber = CShort(SerialNumber)
                End If
                ' AccountType and AccountTypeBranch are loaded for every base type because the
                ' branches below read SchemeNature, ReceiptIssue and IntroducerReqd from them.
                AccountType.GetRecord((mvarAcType), mvarCurrencyCode)
                AccountTypeBranch.GetRecord(mvarAcType, mvarBranchCode, mvarCurrencyCode, False)
                Select Case BaseType
                    ' A failed GL/PL load sets False and a message but does not jump; nothing else
                    ' runs for this case anyway.
                    Case EnumBaseType.dorroVan, EnumBaseType.bPL
                        GLPL = New bGLPL
                        If Not GLPL.GetRecord(AcnoID) Then
                            GetRecord = False
                            ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0002")
                        End If

                    Case EnumBaseType.bSBcd, _
                       EnumBaseType.bCurrent, _
                       EnumBaseType.BaseTermDeposit, _
                       EnumBaseType.bTermloan, EnumBaseType.bSuraksha
                        ' A new AccountMaster replaces the one from construction, and
                        ' CheckRenewals must be copied before its GetRecord runs.
                        AccountMaster = New bAccountMaster
                        AccountMaster.CheckRenewals = CheckRenewals
                        If AccountMaster.GetRecord(AcnoID, blnGetShadowBalance) = False Then
                            GetRecord = False
                            ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0003")
                            GoTo TerminateScript
                        End If

                        If StatisticsCodes.GetRecord(AcnoID) = False Then
                            GetRecord = False
                            ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0004")
                            GoTo TerminateScript
                        End If
                        TDLink = New bTDLink
                        ' The result of the TD link load is not checked, so an account without a
                        ' link still loads.
                        TDLink.GetRecord(mvarAcNo)
                        If mvarBaseType = EnumBaseType.bTermloan Then
                            LoanDetails = New bLoanDetails
                            ' A missing loan-details record is an error only once the opening is
                            ' completed; during opening that screen may not have been saved yet.
                            If LoanDetails.GetRecord(AcnoID) = False Then
                                If mvarProcessOver = EnumProcessOver.Completed Then
                                    GetRecord = False
                                    ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0005")
                                    GoTo TerminateScript
                                End If
                            End If
                        End If
                        ' The "P" test is case-insensitive, and the PPF load result is not
                        ' checked.
                        If UCase$(AccountType.SchemeNature) = "P" Then
                            PPFMaster = New bPPFMaster
                            PPFMaster.GetRecord(AcnoID)
                        End If

                        'Calling Getnext section if the opening is not completed even if the System is closed down
                        If ResumeAcOpening = True AndAlso gblnAlterInMiddle = False AndAlso mvarProcessOver = EnumProcessOver.ProcessOver_No Then
                            ' When the account turned out not to be joint, the joint screen is no
                            ' longer pending and the resume landed on it, the workflow moves one
                            ' screen further. And evaluates all three conditions.
                            If AccountMaster.Joint = YesNoEnum.No And mvarJointProcess <> AccountOpeningProcessEnum.Not_Done_Yet And mvarCurrentProcess = AccountOpeningProcessEnum.JointNames Then
                                CurrentProcess = NextScreenToProcess
                                GetNextScreenToProcess()
                            End If
                        End If

                    ' The deposit record is read only for a positive serial number, and InstAmt is
                    ' handed over before the read.
                    Case EnumBaseType.bOtherdeposit
                        DepositMaster = New bDepositMaster
                        DepositMaster.IsForPartWith = mvarIsForPartWith
                        If DepositNumber > 0 Then
                            DepositMaster.InstAmt = InstAmt
                            blnFound = DepositMaster.GetRecord(AcnoID, DepositNumber, Enums.EnumClass.TrnFDOptionEnum.Maturity_Option_Transfer_Premature, , _
                                                               pIntRateForPremature, pPreMatRate)
                            If Not blnFound And DepositNumber <> 0 Then
                                GetRecord = False
                                ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0006")
                                GoTo TerminateScript
                            End If
                        End If
                        ' Unlike the "P" test above, this comparison is case-sensitive after
                        ' trimming.
                        mvarSchemeNature = Trim(AccountType.SchemeNature)
                        If mvarSchemeNature = "D" Then
                            IsDailyDepositSchemeAc = True
                        End If
                        ' Only sets the flag to True here; a value of other than 1 leaves it as it
                        ' was.
                        If AccountType.ReceiptIssue = 1 Then mvarAvailForFDReceiptIssue = True
                        If DepositNumber > 0 Then
                            DepositMaster.IncomeTaxCode = (intTaxCode)
                        End If
                        If AccountTypeBranch.IntroducerReqd = TrnContraEnum.ConCashReceipt Then
                            Introducer = New bIntroducer
                            Introducer.GetRecord(AcnoID)
                        End If


                    Case EnumBaseType.bCashcertificate
                        LockerAccount = New bLockerAccount
                        If LockerAccount.GetRecord(AcnoID) = False Then
                            GetRecord = False
                            ErrorStr = GetBusinessMessage(BusinessResource.AccountResource, "Msg0007")
                        End If

                End Select
' All early exits jump here, past the rest of the Select, so objects after the failing step are
' not loaded.
TerminateScript:
            End If
            objAccountsDB = Nothing

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function
    
    ''' <summary>
    ''' Always returns True and does no other work.
    ''' </summary>
    Public Function MarkSetComplete() As Boolean

        Try
            MarkSetComplete = True

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkSetComplete", gModuleName)
        End Try

    End Function
    
    ''' <summary>
    ''' Saves the daily-deposit screen. In Add mode the deposit is checked with
    ''' IsValidForNewDailyDeposit and inserted as deposit number 1. In edit mode the existing
    ''' deposit is updated. In both modes the Accounts row is then saved, so the stored
    ''' DailyDepositProcess flag matches the deposit.
    ''' </summary>
    Public Function SaveDailyDepositEntry(ByVal iMode As EnumClass.AcAddEditEnum) As Boolean

        Try
            ' Records which opening screen is being saved, for use by the rest of the class.
            intProcessToSave = AccountOpeningProcessEnum.DailyDeposit

            If iMode = EnumClass.AcAddEditEnum.Add Then 'add

                ' Switches to Modify so that later saves of this account are treated as edits.
                AddEdit = EnumClass.AcAddEditEnum.Modify

                ' The flag is changed only while the opening is unfinished, so a completed account
                ' keeps its stored flags.
                If ProcessOver = EnumProcessOver.ProcessOver_No Then DailyDepositProcess = CShort(AccountProcessFlagEnum.Done)

                If Not DepositMaster.IsValidForNewDailyDeposit Then
                    SaveDailyDepositEntry = False
                    ErrorStr = DepositMaster.ErrorStr
                    GoTo TerminateScript
                End If

                ' Forced to 1, so the daily deposit of a new account is always stored as deposit
                ' number 1.
                DepositMaster.DepositNumber = 1
                SaveDailyDepositEntry = DepositMaster.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

            Else ' if mode is edit

                AddEdit = (iMode)
                If mvarProcessOver = EnumProcessOver.ProcessOver_No Then DailyDepositProcess = CShort(AccountProcessFlagEnum.Done)
                SaveDailyDepositEntry = DepositMaster.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

            End If
            ' The function's result is taken from this Accounts save, and it overwrites the result
            ' of the deposit save above.
            SaveDailyDepositEntry = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) 'Insert in Accounts table also

            ' After a successful save during opening, the saved screen becomes LastProcess and the
            ' workflow moves on to the next screen.
            If SaveDailyDepositEntry = True And ProcessOver = EnumProcessOver.ProcessOver_No Then
                LastProcess = CurrentProcess
                CurrentProcess = NextScreenToProcess
                GetNextScreenToProcess()
            End If

TerminateScript:
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveDailyDepositEntry", gModuleName)
        End Try

    End Function
#End Region
#Region "Opening workflow and validity"
    ' Screens of the opening workflow, numbered as the GetXxxRecord methods set CurrentProcess:
    ' 1 general, 2 joint, 3 nominees, 4 signatories, 5 remarks, 6 power of attorney, 7 statistical
    ' codes, 8 limits/security, 9 surety, 10 loan details, 11 disbursement, 12 repayment schedule,
    ' 13 TD link, 14 charges, 15 debit interest, 16 credit interest, 17 penal interest, 18 penal
    ' interest calculation, 19 against-clearing interest, 20 daily deposit.
    ' A screen flag is 0 (pending), 1 (done) or 2 (not required).
    Private Function GetScreenProcess(ByVal pScreen As Short) As Short
        ' Maps a screen number to its flag. Any number outside 1 to 20 returns 2, so callers treat
        ' it as not required.
        Select Case pScreen
            Case 1 : Return mvarGeneralDetProccess
            Case 2 : Return mvarJointProcess
            Case 3 : Return mvarNomineesProcess
            Case 4 : Return mvarSignatoriesProcess
            Case 5 : Return mvarRemarksProcess
            Case 6 : Return mvarPowerofAttProcess
            Case 7 : Return mvarStatCodesProcess
            Case 8 : Return mvarLimitSecProcess
            Case 9 : Return mvarSuretyProcess
            Case 10 : Return mvarLoanDetailsProcess
            Case 11 : Return mvarDisbProcess
            Case 12 : Return mvarRepaySchProcess
            Case 13 : Return mvarTDLinkProcess
            Case 14 : Return mvarChargesProcess
            Case 15 : Return mvarDrIntProcess
            Case 16 : Return mvarCrIntProcess
            Case 17 : Return mvarPenalIntProcess
            Case 18 : Return mvarPenalIntCalcProcess
            Case 19 : Return mvarAgClgIntProcess
            Case 20 : Return mvarDailyDepositProcess
        End Select
        Return 2
    End Function

    ''' <summary>
    ''' There is no case for screen 1, so the general-details flag cannot be changed through this
    ''' method. Numbers outside 2 to 20 are ignored.
    ''' </summary>
    Private Sub SetScreenProcess(ByVal pScreen As Short, ByVal pValue As Short)
        Select Case pScreen
            Case 2 : mvarJointProcess = pValue
            Case 3 : mvarNomineesProcess = pValue
            Case 4 : mvarSignatoriesProcess = pValue
            Case 5 : mvarRemarksProcess = pValue
            Case 6 : mvarPowerofAttProcess = pValue
            Case 7 : mvarStatCodesProcess = pValue
            Case 8 : mvarLimitSecProcess = pValue
            Case 9 : mvarSuretyProcess = pValue
            Case 10 : mvarLoanDetailsProcess = pValue
            Case 11 : mvarDisbProcess = pValue
            Case 12 : mvarRepaySchProcess = pValue
            Case 13 : mvarTDLinkProcess = pValue
            Case 14 : mvarChargesProcess = pValue
            Case 15 : mvarDrIntProcess = pValue
            Case 16 : mvarCrIntProcess = pValue
            Case 17 : mvarPenalIntProcess = pValue
            Case 18 : mvarPenalIntCalcProcess = pValue
            Case 19 : mvarAgClgIntProcess = pValue
            Case 20 : mvarDailyDepositProcess = pValue
        End Select
    End Sub

    ' Sets NextScreenToProcess to the first screen after CurrentProcess that is not marked
    ' "not required" (2); 0 when no screen is left.
    Public Sub GetNextScreenToProcess()
        Dim intScreen As Short
        NextScreenToProcess = 0
        ' The search starts after CurrentProcess. A CurrentProcess of 20 or more runs no iteration
        ' and leaves 0, and 0 starts the search at screen 1. For example, with CurrentProcess 7,
        ' screens 8 and 9 flagged 2 and screen 10 flagged 0, the result is 10.
        For intScreen = CShort(CurrentProcess + 1) To 20
            If GetScreenProcess(intScreen) <> 2 Then
                NextScreenToProcess = intScreen
                Exit For
            End If
        Next
    End Sub

    ' Marks as not required (2) the pending screens that the base type of the account type does
    ' not use, and lists them in NotApplicableScreens. The screens per base type are the ones
    ' dAccounts.UpdateAcForCorrectionBeforeAutho reopens, with general details and statistical
    ' codes; other base types keep every screen.
    Public Sub MarkNotAvailableScreens(ByVal pAcType As Integer)
        ' The used-screen list is wrapped in commas so that InStr matches whole numbers only:
        ' ",1," does not match inside ",11,".
        Dim strUsed As String
        Dim intScreen As Short
        Try
            Select Case gBaseTypeByAcType(CShort(pAcType), mvarCurrencyCode)
                Case 2 : strUsed = ",1,2,3,4,5,6,7,14,15,16,19,"
                Case 3 : strUsed = ",1,2,3,4,5,6,7,8,14,15,16,17,18,19,"
                Case 4 : strUsed = ",1,2,4,5,6,7,8,9,14,15,17,18,19,"
                Case 5 : strUsed = ",1,2,4,5,7,8,9,10,11,12,15,17,18,"
                ' For base type 6 the unused screens are 4, 6 and 8 to 20. Those still flagged 0
                ' become 2, and NotApplicableScreens becomes "4,6,8,9,...,20," with a trailing
                ' comma.
                Case 6 : strUsed = ",1,2,3,5,7,"
                ' For other base types the method leaves mvarNotApplScreens unchanged, so any
                ' earlier list is kept.
                Case Else : Exit Sub
            End Select
            ' The list holds every unused screen whatever its flag, but only pending (0) flags are
            ' changed. A screen already marked done (1) keeps its flag.
            mvarNotApplScreens = ""
            For intScreen = 2 To 20
                If InStr(strUsed, "," & intScreen & ",") = 0 Then
                    If GetScreenProcess(intScreen) = 0 Then SetScreenProcess(intScreen, 2)
                    mvarNotApplScreens = mvarNotApplScreens & intScreen & ","
                End If
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkNotAvailableScreens", gModuleName)
        End Try
    End Sub

    ' Writes the loaded account (rsMain) through FillRs. Insert adds the Accounts row when the
    ' account number has none yet (and its AccountMaster row for base types other than 6 and 11),
    ' otherwise the row is updated.
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objAccountsDB As New dAccounts
        Dim blnNewRow As Boolean = False
        Try
            ' rsMain is reloaded for Insert or when nothing has been loaded yet. An Update
            ' otherwise writes over the row GetRecord already holds.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert OrElse rsMain Is Nothing Then
                rsMain = objAccountsDB.GetRecord(CLng(mvarAcNo))
                If rsMain.Rows.Count = 0 Then
                    rsMain.Rows.Add(rsMain.NewRow)
                    blnNewRow = True
                End If
            End If
            FillRs()
            InsertUpdateRecord = objAccountsDB.InsertUpdateRecord(rsMain)
            ' AndAlso stops at the first False, so the AccountMaster row is written only after the
            ' Accounts row saved, and its result becomes the function's result.
            If InsertUpdateRecord AndAlso blnNewRow AndAlso mvarBaseType <> 11 AndAlso mvarBaseType <> 6 AndAlso Not AccountMaster Is Nothing Then
                AccountMaster.Acno = mvarAcNo
                AccountMaster.BranchCode = mvarBranchCode
                InsertUpdateRecord = AccountMaster.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ' Checks the loaded account (GetRecord first) for transactions; the reasons go to ErrorStr.
    Public Function IsValidAccount() As Boolean
        ' Messages are appended to ErrorStr, each followed by "|", and ErrorStr is not cleared
        ' first, so all reasons are reported together. For example, a closed account with
        ' IsInActive 1 and Authorised 1 gets two messages and returns False. Loan accounts skip
        ' the unfinished-opening check.
        Try
            IsValidAccount = True
            If mvarStatus = EnumClass.ACTypeStatus.Deleted Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0046") & "|"
                IsValidAccount = False
            ElseIf mvarStatus = EnumClass.ACTypeStatus.Closed Then
                If mvarIsInActive = 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0047") & "|"
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0048") & "|"
                End If
                IsValidAccount = False
            End If
            If mvarAuthorised <> 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0049") & "|"
                IsValidAccount = False
            End If
            If mvarProcessOver = 0 And mvarBaseType <> EnumClass.BaseTypeEnum.LoanAccounts Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0050") & "|"
                IsValidAccount = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", gModuleName)
        End Try
    End Function

    ' A customer may resume an account opening only while it exists and is alive.
    Private Function IsValidCustomer(ByVal pCustNo As Integer, ByVal pAcType As Short, ByVal pBranchCode As Integer, ByVal pCurrencyCode As String) As Boolean
        Dim tblCustomer As DataTable
        Try
            ' The customer counts as valid when a row is found and its death column is not 1. For
            ' example, death 0 gives True and death 1 gives False.
            tblCustomer = New dAccountsTrn().IsvalidCustomerForTrn(pCustNo)
            If tblCustomer.Rows.Count = 0 Then Return False
            Return Val(tblCustomer.Rows(0).Item("death").ToString) <> 1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidCustomer", gModuleName)
        End Try
    End Function
#End Region
End Class
