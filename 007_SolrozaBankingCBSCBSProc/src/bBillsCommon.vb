' Posts system-generated daily transactions for bills processing and checks the control-account
' and branch settings those postings depend on. PostDailyTrans fills one shared bDailyTransactions
' object. For a loan repayment, or a Kucbl cash credit account, it first splits the amount into
' heads through FillLoanInfoCommon, which clears the split fields and then calls either
' FillLoanInfo or ShowExtraLoanDtl. ShowExtraLoanDtl depends on FillLoanRepaymentForBRISAREL for
' an ordered allocation. The split fields are read right after into a uDailyTransactions object
' that passes the saved transaction, and the scroll id, TD batch number and voucher number of each
' successful posting are kept and reused by the next one. Business failures are collected in
' ErrorStr, while exceptions are wrapped with LANVOVEXError and rethrown.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.DAL

Imports System.Data
Imports System.Math
Partial Public Class bBillsCommon
    Inherits BusinessCommon
    ''' <summary>
    ''' Given to LANVOVEXError together with the method name whenever a method here wraps and
    ''' rethrows an exception.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBillsCommon"
    ''' <summary>
    ''' Voucher number of the last successful PostDailyTrans call; it is set to 0 when a save or
    ''' pass fails.
    ''' </summary>
    Private mvarVoucherNo As Integer
    Public Property VoucherNo() As Integer
        Get
            VoucherNo = mvarVoucherNo
        End Get
        Set(ByVal vNewValue As Integer)
            mvarVoucherNo = vNewValue
        End Set
    End Property
    ''' <summary>
    ''' Scroll id from the last successful posting. PostDailyTrans copies it into the next
    ''' transaction whenever it is non-zero.
    ''' </summary>
    Private mvarScrollID As Integer
    Public Property LastSrollId() As Integer
        Get
            LastSrollId = mvarScrollID
        End Get
        Set(ByVal vNewValue As Integer)
            mvarScrollID = vNewValue
        End Set
    End Property
    ''' <summary>
    ''' TD batch number from the last successful posting. When non-zero, it is reused for the next
    ''' transaction in the same way as the scroll id.
    ''' </summary>
    Private mvarTDBatchNo As Integer
    Public Property TDBatchNo() As Integer
        Get
            TDBatchNo = mvarTDBatchNo
        End Get
        Set(ByVal vNewValue As Integer)
            mvarTDBatchNo = vNewValue
        End Set
    End Property
    ''' <summary>
    ''' A single instance is shared by every PostDailyTrans call on this object. Any property that a
    ''' call does not set keeps the value an earlier call left, for example SystemGenerated,
    ''' DenominationFlag, RemitDetails, or EntryNode when pNodeId is 0.
    ''' </summary>
    Dim objCleartrans As New bDailyTransactions
    ''' <summary>
    ''' Messages are added with a "|" separator by most methods here, and nothing here clears the
    ''' text before appending. fIsDueDateChangeAllowed is the exception: it replaces the text.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Per-head split of the current loan repayment. FillLoanInfo or ShowExtraLoanDtl fills these
    ''' fields, ClearViewStateForLoan zeroes them, and PostDailyTrans copies them into
    ''' uDailyTransactions straight after they are filled.
    ''' </summary>
    Private vsCharges3 As Decimal
    Private vsInterest3 As Decimal
    Private vsPenal3 As Decimal
    Private vsPrincipal3 As Decimal
    ''' <summary>
    ''' Set only by ShowExtraLoanDtl and reset by ClearViewStateForLoan.
    ''' </summary>
    Private vsReceivableNPAInt As Decimal
    ''' <summary>
    ''' Delegates to bBillsControl.fCheckFieldValues for one control field of bill type pCode.
    ''' fChkHOAcValues treats a result of 0 as an account that is not configured.
    ''' </summary>
    Public Function fCheckCtrlFieldValues(ByRef pFieldName As EnumClass.BillsControlFields, ByVal pCode As Integer) As Double
        Try
            Dim objBillControl As New bBillsControl
            fCheckCtrlFieldValues = objBillControl.fCheckFieldValues(pFieldName, pCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fCheckCtrlFieldValues", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns False when any required head-office bills account is 0 for pBillType, and appends
    ''' one message per missing account.
    ''' </summary>
    Public Function fChkHOAcValues(ByVal pBaseType As Integer, ByVal pBillType As Integer) As Boolean
        Try
            fChkHOAcValues = True
            ' Only the two clearing-bills base types and outstation bills are checked. Any other
            ' base type returns True without reading a field.
            Select Case pBaseType
                Case EnumClass.BaseTypeEnum.ClearingBillsBase, EnumClass.BaseTypeEnum.ClearingBillsForward, EnumClass.BaseTypeEnum.OutStationBillsBase
                    ' Each check runs even after an earlier one fails, so ErrorStr collects every
                    ' missing account in one pass.
                    If fCheckCtrlFieldValues(EnumClass.BillsControlFields.BillsVostroAc, pBillType) = 0 Then fChkHOAcValues = False : ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0040") + "|"
                    If fCheckCtrlFieldValues(EnumClass.BillsControlFields.BillsNostroAc, pBillType) = 0 Then fChkHOAcValues = False : ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0041") + "|"
                    If fCheckCtrlFieldValues(EnumClass.BillsControlFields.BillsAgentChargeAc, pBillType) = 0 Then fChkHOAcValues = False : ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0042") + "|"
                    If fCheckCtrlFieldValues(EnumClass.BillsControlFields.BillsPostageAc, pBillType) = 0 Then fChkHOAcValues = False : ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0043") + "|"
                    If fCheckCtrlFieldValues(EnumClass.BillsControlFields.BillsTelegramChargeAc, pBillType) = 0 Then fChkHOAcValues = False : ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0044") + "|"
                    If fCheckCtrlFieldValues(EnumClass.BillsControlFields.BillsLateChargesAc, pBillType) = 0 Then fChkHOAcValues = False : ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0045") + "|"
                    If fCheckCtrlFieldValues(EnumClass.BillsControlFields.BillsIncidentalChgAc, pBillType) = 0 Then fChkHOAcValues = False : ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0046") + "|"
                    If fCheckCtrlFieldValues(EnumClass.BillsControlFields.ServiceTaxAc, pBillType) = 0 Then fChkHOAcValues = False : ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0047") + "|"
                    If fCheckCtrlFieldValues(EnumClass.BillsControlFields.BillsInsuranceChgAc, pBillType) = 0 Then fChkHOAcValues = False : ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0048") + "|"
                    If fCheckCtrlFieldValues(EnumClass.BillsControlFields.BillsLoanInterestAc, pBillType) = 0 Then fChkHOAcValues = False : ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0049") + "|"
                    If fCheckCtrlFieldValues(EnumClass.BillsControlFields.BillsLoanODAc, pBillType) = 0 Then fChkHOAcValues = False : ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0050") + "|"
                    If fCheckCtrlFieldValues(EnumClass.BillsControlFields.BillsForexGainAc, pBillType) = 0 Then fChkHOAcValues = False : ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0051") + "|"
                    If fCheckCtrlFieldValues(EnumClass.BillsControlFields.ServiceTaxCreditAc, pBillType) = 0 Then fChkHOAcValues = False : ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0052") + "|"
            End Select
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fChkHOAcValues", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns True when the posting succeeds or when the amount is 0. It returns False when
    ''' validation, saving or passing fails, and the reason is added to ErrorStr. ReturnTrnAuto
    ''' receives the TrnAuto of the saved record, and the scroll, batch and voucher properties are
    ''' updated only on success.
    ''' </summary>
    Public Function PostDailyTrans(ByVal pNodeId As Int16, ByVal pAmount As Double, ByVal pCrDr As Short, ByVal pParticular As String, _
                                   ByVal pAcNo As Double, ByVal pBillNo As Integer, _
                                   ByVal pWorkingDate As Object, ByVal pByAdvOrCHQ As Byte, ByVal pTrnType As Byte, _
                                   ByVal pVoucherType As Int16, ByVal pVoucherTakenFrom As Int16, Optional ByRef pTDBatchNo As Integer = 0, _
                                   Optional ByRef pBranchCode As Integer = 0, Optional ByRef pSupervisor As Integer = 0, Optional ByRef pOperator As Integer = 0, _
                                   Optional ByRef pAuthorised As Byte = 0, Optional ByRef pChequeAlpha As String = "", Optional ByRef pChequeNo As Integer = 0, _
                                   Optional ByRef pChequeDate As Object = Nothing, Optional ByVal pIsByAdvise As Boolean = True, _
                                   Optional ByVal pIsByRecModule As Boolean = False, Optional ByVal pIsByICCModule As Boolean = False, _
                                   Optional ByVal pIsByOCCModule As Boolean = False, Optional ByVal pIsSysGenrated As Boolean = False, _
                                   Optional ByVal ServiceTaxVoucherInfo As String = "", Optional ByRef ReturnTrnAuto As Long = 0, _
                                   Optional ByRef pObjRem As bTrnRemitDetails = Nothing, Optional ByVal pOrgBranchCode As Integer = 0, _
                                    Optional ByVal blnIsGenerateDDPayble As Boolean = False) As Boolean

        Try
            Dim objUdailyTran As uDailyTransactions
            ReturnTrnAuto = 0
            ' A zero amount posts nothing and leaves the scroll, batch and voucher properties
            ' unchanged.
            If pAmount = 0 Then
                Return True
            End If
            Dim objRunNo As New dRunningNumbers
            Dim objAmt As New bAccounts

            With objCleartrans
                .AcNo = 0
                ' A zero account number stays 0, which skips the loan voucher-type override below.
                If pAcNo = 0 Then
                Else
                    .AcNo = pAcNo
                End If
                .CrDr = pCrDr
                .Particulars = pParticular
                .Amount = pAmount
                .TrnDate = pWorkingDate
                ' The date actually posted is the working date looked up for pBranchCode. This
                ' overwrites the pWorkingDate value assigned just above.
                .TrnDate = FetchWorkingDate(pBranchCode)
                .TrnType = pTrnType

                .VoucherTakenFrom = pVoucherTakenFrom
                .VoucherType = pVoucherType
                ' For loan accounts, the caller's voucher type becomes LoanRepayment, or
                ' LoanChargesVoucher when the transaction type is LoanCharges. That LoanRepayment
                ' type then sends the posting down the split-and-pass path.
                If .AcNo > 0 Then
                    If .gBaseType(.AcNo) = EnumClass.BaseTypeEnum.LoanAccounts Then
                        .VoucherType = EnumClass.VoucherTypesEnum.LoanRepayment
                        If .TrnType = EnumClass.TransactionTypeEnum.LoanCharges Then .VoucherType = EnumClass.VoucherTypesEnum.LoanChargesVoucher
                    End If
                End If
                If TDBatchNo <> 0 Then .TDBatchNumber = TDBatchNo 'for interest calculation on all accounts in one shot
                ' The originating branch wins only when it is set and differs. Example: with
                ' pBranchCode 5 and pOrgBranchCode 9, BranchCode is 9; with pOrgBranchCode 0 or 5,
                ' it is 5.
                If pOrgBranchCode <> 0 And pOrgBranchCode <> pBranchCode Then
                    .BranchCode = pOrgBranchCode
                Else
                    .BranchCode = pBranchCode
                End If
                .OperatorID = pOperator
                .Supervisor = pSupervisor
                .EntryTime = TimeOfDay
                If pNodeId <> 0 Then .EntryNode = pNodeId
                .AuthorisationTime = Now
                .Authorised = pAuthorised
                .ChequeAlpha = pChequeAlpha
                .ChequeNumber = pChequeNo
                ' The cheque date defaults to the transaction date. pChequeDate is used only for
                ' Rec-module postings that are not by advise, or for ICC and OCC module postings.
                .ChequeDate = .TrnDate
                If LastSrollId <> 0 Then .ScrollID = LastSrollId ' so that it comes in the same scroll
                If pIsByRecModule = True And pIsByAdvise = False Then
                    .ChequeNumber = pChequeNo
                    .ChequeDate = pChequeDate
                End If
                If pIsByICCModule = True Or pIsByOCCModule = True Then
                    .ChequeNumber = pChequeNo
                    .ChequeDate = pChequeDate
                End If
                ' These flags are only ever set here, never cleared, so a system-generated call
                ' marks the shared object for later calls too.
                If pIsSysGenrated = True Then
                    .SystemGenerated = EnumClass.SystemGeneratedEnum.SystemGenerated
                    .DenominationFlag = EnumClass.SystemGeneratedEnum.SystemGenerated
                End If
                ' The cheque date is kept only if it is not Nothing, not DBNull, a valid date and
                ' not blank. Any other value falls through to the reset to TrnDate.
                If IsNothing(.ChequeDate) = False Then
                    If IsDBNull(.ChequeDate) = False Then
                        If IsDate(.ChequeDate) = True Then
                            If .ChequeDate.ToString.Trim <> "" Then GoTo ChqDateNotBlank
                        End If
                    End If
                End If
                .ChequeDate = .TrnDate
ChqDateNotBlank:

                .TrnProcessType = EnumClass.TransProcessEnum.SystemProcess

                .ServiceTaxVoucherInfo = ServiceTaxVoucherInfo

                ' Remittance details are replaced only when an object is passed in.
                If Not pObjRem Is Nothing Then
                    .RemitDetails = pObjRem
                End If
                ' The currency comes from the account's currency even when AcNo is 0.
                .CurrencyCode = gAcCurrency(.AcNo)
                If .IsValid Then
                    ' AndAlso binds tighter than OrElse, so this reads as: LoanRepayment voucher,
                    ' or (Kucbl bank and CashCredit account).
                    If .VoucherType = EnumClass.VoucherTypesEnum.LoanRepayment OrElse GetBankNature() = EnumClass.BankNatureEnum.Kucbl AndAlso gBaseType(.AcNo) = EnumClass.BaseTypeEnum.CashCredit Then
                        ' The full account record is loaded first, because FillLoanInfoCommon
                        ' reads the account type flags and loan details from it.
                        .Accounts.GetRecordAll(.AcNo, Nothing, 0, 0)
                        FillLoanInfoCommon(.Accounts.AccountType.GenerateInt7RecPayVch, .Accounts, .Amount, pWorkingDate, .Accounts.AccountType.ODIntOnDeposit)
                        ' The record is saved unauthorised as a user process, and PassTrn is then
                        ' asked to pass it by its TrnAuto under the Supervisor authorisation id.
                        .Authorised = EnumClass.AuthorisedEnum.UnAuthorised
                        .TrnProcessType = EnumClass.TransProcessEnum.UserProcess
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.OverWrite)

                        If objUdailyTran Is Nothing Then objUdailyTran = New uDailyTransactions

                        With objUdailyTran

                            .Supervisor = objCleartrans.Supervisor
                            .AuthorisationNode = objCleartrans.EntryNode
                            .AuthorisationTime = DateTime.Now
                            .ModuleCode = objCleartrans.ModuleCode
                            .PassTrnMessages = ""
                            ' These values were filled by FillLoanInfoCommon a few steps above.
                            ' Moving this block before that call would pass zeros, or the previous
                            ' repayment's split.
                            .LoanRecCharges = vsCharges3
                            .LoanRecInterest = vsInterest3
                            .LoanRecPenal = vsPenal3
                            .LoanRecPrinciple = vsPrincipal3
                        End With
                        ' The account type's ODIntOnDeposit value of 1 both selects the breakup
                        ' split in FillLoanInfoCommon and tells PassTrn to repay with breakup.
                        If .Accounts.AccountType.ODIntOnDeposit = 1 Then
                            objUdailyTran.LoanRepayWithBreakup = True
                        Else
                            objUdailyTran.LoanRepayWithBreakup = False
                        End If

                        ' If the pass fails, the voucher number is reset and PassTrn's messages
                        ' are appended. The scroll and batch properties keep their previous
                        ' values.
                        If Not objUdailyTran.PassTrn(.BranchCode, .TrnAuto, EnumClass.AuthoIDEnum.Supervisor, False) Then
                            VoucherNo = 0
                            PostDailyTrans = False
                            ErrorStr += objUdailyTran.ErrorStr
                        Else
                            LastSrollId = .ScrollID
                            TDBatchNo = .TDBatchNumber
                            VoucherNo = .VoucherNumber
                            PostDailyTrans = True
                            ReturnTrnAuto = .TrnAuto
                        End If
                    Else
                        ' A non-loan posting is simply saved, with the authorisation and process
                        ' type set earlier.
                        If .InsertUpdateRecord(EnumClass.DataUpdateEnum.OverWrite) Then
                            LastSrollId = .ScrollID
                            TDBatchNo = .TDBatchNumber
                            VoucherNo = .VoucherNumber
                            PostDailyTrans = True
                            ReturnTrnAuto = .TrnAuto
                            ' A payable voucher for a demand draft is generated only on request,
                            ' when CrDr is below the Credit value, the voucher type is DemandDraft
                            ' and the voucher comes from bDDIssueO. PostDailyTrans is already True
                            ' at this point and is not changed by this call.
                            If blnIsGenerateDDPayble = True AndAlso objCleartrans.CrDr < EnumClass.TransactionNatureEnum.Credit AndAlso
                                objCleartrans.VoucherType = EnumClass.VoucherTypesEnum.DemandDraft And
                                objCleartrans.VoucherTakenFrom = EnumClass.ModuleTypesEnum.bDDIssueO Then
                                Call GenerateRemitPaybleVoucher(objCleartrans, objCleartrans.OperatorID, objCleartrans.TrnAuto, ErrorStr, "")
                            End If
                        Else
                            VoucherNo = 0
                            PostDailyTrans = False
                            ErrorStr += .ErrorStr
                        End If
                    End If
                Else
                    ' A failed validation returns False with the object's messages appended, and
                    ' nothing is saved.
                    ErrorStr += .ErrorStr
                End If
            End With
            objRunNo = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostDailyTrans", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Maps an interest period code to its label: 0 Up Front, 1 Monthly, 2 Quaterly, 3 Maturity.
    ''' Any other code gives an empty string.
    ''' </summary>
    Public Function CStrIntPrd(ByVal pIntCode As Byte) As String
        Try
            If pIntCode = 0 Then
                CStrIntPrd = "Up Front"
            ElseIf pIntCode = 1 Then
                CStrIntPrd = "Monthly"
            ElseIf pIntCode = 2 Then
                CStrIntPrd = "Quaterly"
            ElseIf pIntCode = 3 Then
                CStrIntPrd = "Maturity"
            Else
                CStrIntPrd = ""
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CStrIntPrd", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Reads the branch master row for pBrCode and reports whether due dates may be changed there.
    ''' </summary>
    Public Function fIsDueDateChangeAllowed(ByVal pBrCode As Integer) As Boolean
        Try
            Dim objBrM As New dBranchMaster
            Dim objDS As New DataTable
            objDS = objBrM.GetRecord(pBrCode, Nothing)
            ' When the branch is not found, either as Nothing or as an empty table, the change is
            ' allowed.
            If objDS Is Nothing Then
                fIsDueDateChangeAllowed = True
            Else
                If objDS.Rows.Count = 0 Then
                    fIsDueDateChangeAllowed = True
                ElseIf Not IsDBNull(objDS.Rows(0).Item("AllowDueDateChange")) AndAlso objDS.Rows(0).Item("AllowDueDateChange") = TernaryEnum.Yes Then
                    fIsDueDateChangeAllowed = True
                Else
                    ' A DBNull value or any value other than Yes refuses the change. The message
                    ' overwrites ErrorStr instead of being appended.
                    fIsDueDateChangeAllowed = False : ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0053")
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsDueDateChangeAllowed", gModuleName)
        End Try
    End Function

#Region "Loan Tool Tip Control Information"
    ''' <summary>
    ''' Fills the vs split fields for one repayment. PostDailyTrans passes bytGenerateRecPayvch from
    ''' the account type's GenerateInt7RecPayVch, and mLoanRepayWithBreakup from its ODIntOnDeposit.
    ''' </summary>
    Private Sub FillLoanInfoCommon(ByVal bytGenerateRecPayvch As Byte, ByRef pobjAccounts As bAccounts, ByVal pAmount As Decimal, ByVal pWorkingDate As Date, Optional ByVal mLoanRepayWithBreakup As Int16 = 0)
        Try
            ClearViewStateForLoan() ' For clearing view state of earlier account (multiple repayment)
            ' The breakup split runs only when the account type's flag is Yes and either breakup
            ' is requested or the bank is Fennorix, Kucbl or Plusgiro. Otherwise the
            ' due-versus-received split is used.
            If (mLoanRepayWithBreakup = 1 OrElse GetBankNature() = EnumClass.BankNatureEnum.Fennorix OrElse GetBankNature() = EnumClass.BankNatureEnum.Kucbl OrElse GetBankNature() = EnumClass.BankNatureEnum.Plusgiro) And bytGenerateRecPayvch = EnumClass.YesNoEnum.Yes Then
                ShowExtraLoanDtl(pobjAccounts, pAmount, pWorkingDate)
            Else
                FillLoanInfo(pobjAccounts, pAmount)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLoanInfoCommon", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Splits pAmount over receivable charges, penal, interest and principal, using what the loan
    ''' record shows as due minus already received. The result is written to the vs fields.
    ''' </summary>
    Private Sub FillLoanInfo(ByRef pobjAccounts As bAccounts, ByVal pAmount As Decimal)
        Try
            Dim lngAcno As Double
            Dim decRecAmount As Decimal
            Dim strLoanRepayPattern As String = String.Empty
            Dim sngInstalmentAmt, sngDueSilentCharges, sngDuePenal, sngRecPenal, sngDueSilentPenal, sngDueSilentInterest As Decimal
            Dim sngRecInterest, sngDueInterest, sngDuePrinciple, sngRecPrinciple, sngDueCharges, SngRecCharges7 As Decimal
            Dim sngDueInstalment As Integer
            Dim sngReceivableCharges, sngReceivablePenal, sngReceivableInterest, sngReceivablePrinciple As Decimal
            With pobjAccounts
                lngAcno = .AcNo
                decRecAmount = pAmount
                strLoanRepayPattern = .LoanDetails.LoanRepPattern

                ' The repayment pattern falls back from the loan's own pattern to the account
                ' type's pattern, then to a fixed default.
                If Len(strLoanRepayPattern) = 0 Then strLoanRepayPattern = .AccountType.LoanRepPattern
                If Len(strLoanRepayPattern) = 0 Then strLoanRepayPattern = "2341"

            End With
            Dim objLoan As New bLoanDetails
            ' When there is no loan record, the message and account number are appended and the
            ' split fields keep the zeros set by ClearViewStateForLoan.
            If Not objLoan.GetRecord(lngAcno) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.AccountResource, "Msg0001") & "|  " & lngAcno
                objLoan = Nothing
                Exit Sub
            Else
                With objLoan
                    sngInstalmentAmt = .InstalmentAmount
                    sngDueSilentCharges = .DueSilentCharges
                    sngDueSilentPenal = .DueSilentPenal
                    sngDueSilentInterest = .DueSilentInterest
                    sngDueInstalment = .DueInstalment - .PaidInstalment

                    sngDueCharges = .DueCharges
                    SngRecCharges7 = .RecCharges
                    ' Receivables are clamped at 0 when more has been received than is due.
                    ' Example: due charges 100 with 130 received gives 0, not -30.
                    sngReceivableCharges = (.DueCharges - .RecCharges)
                    If sngReceivableCharges < 0 Then sngReceivableCharges = 0

                    sngDuePenal = .DuePenal
                    sngRecPenal = .RecPenal
                    sngReceivablePenal = (.DuePenal - .RecPenal)
                    If sngReceivablePenal < 0 Then sngReceivablePenal = 0

                    sngDueInterest = .DueInterest
                    sngRecInterest = .RecInterest
                    sngReceivableInterest = (.DueInterest - .RecInterest)
                    If sngReceivableInterest < 0 Then sngReceivableInterest = 0

                    sngDuePrinciple = .DuePrinciple
                    sngRecPrinciple = .RecPrinciple
                    ' The principal receivable is not clamped here because both branches below
                    ' recompute it.
                    sngReceivablePrinciple = (.DuePrinciple - .RecPrinciple)


                    ' When debit interest applies to the account (Yes or AsComputeObjAccIntSub)
                    ' and the bank is not LansaDex, the whole amount goes to principal and the
                    ' other heads are 0.
                    If (pobjAccounts.AccountMaster.InterestIndDr = EnumClass.InterestApplicableEnum.Yes Or pobjAccounts.AccountMaster.InterestIndDr = EnumClass.InterestApplicableEnum.AsComputeObjAccIntSub) AndAlso GetBankNature() <> EnumClass.BankNatureEnum.LansaDex Then
                        sngReceivableCharges = 0
                        sngReceivableInterest = 0
                        sngReceivablePenal = 0
                        sngReceivablePrinciple = decRecAmount
                    Else
                        ' Priority is charges, penal, interest, then principal. Penal and interest
                        ' are cut when one exceeds what is left after the heads before them, and
                        ' then get that remainder. Example: 1000 against charges 100,
                        ' penal 150 and interest 400 gives principal 350. 120 against the same
                        ' gives charges 100, penal 20, interest 0 and principal 0.
                        If sngReceivableCharges > decRecAmount Then sngReceivableCharges = decRecAmount
                        sngDueCharges = (sngDueCharges - SngRecCharges7) - sngReceivableCharges
                        If sngReceivablePenal > decRecAmount - sngReceivableCharges Then
                            sngReceivablePenal = decRecAmount - sngReceivableCharges

                            If sngReceivablePenal < 0 Then sngReceivablePenal = 0
                        End If
                        sngDuePenal = (sngDuePenal - sngRecPenal) - sngReceivablePenal
                        If sngReceivableInterest > decRecAmount - (sngReceivableCharges + sngReceivablePenal) Then
                            sngReceivableInterest = decRecAmount - (sngReceivableCharges + sngReceivablePenal)
                            If sngReceivableInterest < 0 Then sngReceivableInterest = 0
                        End If
                        sngDueInterest = (sngDueInterest - sngRecInterest) - sngReceivableInterest
                        sngReceivablePrinciple = decRecAmount - (sngReceivableCharges + sngReceivablePenal + sngReceivableInterest)
                        sngDuePrinciple = (sngDuePrinciple - sngRecPrinciple) - sngReceivablePrinciple
                    End If
                End With

                ' Only these receivable shares are kept. The recomputed due balances stay local.
                vsCharges3 = sngReceivableCharges
                vsPenal3 = sngReceivablePenal
                vsInterest3 = sngReceivableInterest
                vsPrincipal3 = sngReceivablePrinciple
                objLoan = Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLoanInfo", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Breakup split used for the special banks or for breakup accounts. It fills principal, penal,
    ''' interest and NPA interest, while vsCharges3 keeps the 0 set by ClearViewStateForLoan.
    ''' </summary>
    Private Sub ShowExtraLoanDtl(ByRef pObjAccount As bAccounts, ByVal pAmount As Decimal, ByVal pWorkingDate As Date)
        Try

            Dim decCharges, decPenal, decOverDueInt, decOverDueCurrInt As Decimal
            Dim decReceivableNPAInt, decDueExtraCurrInt, decDueCurrInt As Decimal
            Dim decRecInt, decRecCurrInt, decRecPrinciple As Decimal
            Dim decRecAmount As Decimal = pAmount

            If pObjAccount.BaseType = EnumClass.BaseTypeEnum.LoanAccounts Then
                vsPrincipal3 = pObjAccount.LoanDetails.DuePrinciple - pObjAccount.LoanDetails.RecPrinciple
            ElseIf pObjAccount.BaseType = EnumClass.BaseTypeEnum.CashCredit Then
            End If
            ' Arguments are matched by position, so the local names differ from the parameters
            ' they fill. decCharges receives the insurance charges and decPenal the other charges.
            ' decRecInt receives the extra interest and decOverDueInt the interest. decRecCurrInt
            ' receives the extra current interest and decOverDueCurrInt the current interest.
            FillLoanRepaymentForBRISAREL(pObjAccount.AcNo, decRecAmount, pObjAccount, decDueExtraCurrInt, decDueCurrInt, decCharges, decPenal, decRecInt, decOverDueInt, decRecCurrInt, decOverDueCurrInt,
                                     decReceivableNPAInt, decRecPrinciple, "", pWorkingDate)
            ' vsPenal3 takes the received extra current interest and vsInterest3 the received
            ' current interest. The earlier extra interest, interest and charge shares are not
            ' copied into the fields.
            vsPenal3 = decRecCurrInt
            vsInterest3 = decOverDueCurrInt

            vsReceivableNPAInt = decReceivableNPAInt
            vsPrincipal3 = decRecPrinciple


        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowExtraLoanDtl", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Allocates decVoucherAmount across the loan heads in a fixed order. The order is reversed
    ''' interest, unrecoverable charges, insurance charges, loan rebate, extra interest, interest,
    ''' extra current interest, current interest, NPA interest, and finally principal. Each head
    ''' takes the smaller of its due amount and what is left, and that share goes to the matching
    ''' ByRef output.
    ''' </summary>
    Private Function FillLoanRepaymentForBRISAREL(ByVal dblAcno As Double, ByVal decVoucherAmount As Decimal, ByVal pObjAccount As bAccounts _
                                              , ByRef decDueExtraCurrInt As Decimal _
                                            , ByRef decDueCurrInt As Decimal _
                                            , ByRef decRecInsuChg As Decimal _
                                            , ByRef decRecOthChg As Decimal _
                                            , ByRef decRecExtraInt As Decimal _
                                            , ByRef decRecInt As Decimal _
                                            , ByRef decRecExtraCurInt As Decimal _
                                            , ByRef decRecCurInt As Decimal _
                                            , ByRef decRecNPAInt As Decimal _
                                            , ByRef decRecPrincipal As Decimal _
                                            , ByRef strError As String, ByRef pWorkingDate As Date, Optional ByRef decRecRevInt As Decimal = 0, Optional ByRef decRecAprisalchg As Decimal = 0, Optional ByRef decReceivedLoanRebat As Decimal = 0) As Boolean
        Try
            Dim decDueInsuChg, decDueChg, decDueNPAInt, decDuePrincipal, decDueInt, decDueExtraInt, decDueRevInt As Decimal
            Dim decCurrInt, decDueCurrExtraInt As Decimal
            Dim decDueLoanRebat As Decimal = 0.0
            Dim decRecAmount As Decimal

            decRecAmount = 0
            With pObjAccount
                ' The due amounts for the heads are read from the account master at the time of
                ' the call.
                decDueInsuChg = .AccountMaster.InsuranceChg 'Insu Chg
                decDueNPAInt = .AccountMaster.NPAInterest 'NPA
                decDueChg = .AccountMaster.UnrecoverCharg 'unrecoverecable
                decDueExtraInt = .AccountMaster.PenalInterestInd7 'extra Interest
                decDueInt = .AccountMaster.InterestInd7 'interest
                decDueRevInt = .AccountMaster.RevInterestInd7 'Reveresed Int
                If GetBankNature() = EnumClass.BankNatureEnum.Fennorix Then
                    ' The loan rebate is a head only for Fennorix; for other banks it stays 0 and
                    ' takes nothing.
                    decDueLoanRebat = Val((.AccountMaster.BCIssueCharges) & "")
                End If

                If .BaseType = EnumClass.BaseTypeEnum.LoanAccounts Then
                    decDuePrincipal = .LoanDetails.DuePrinciple - .LoanDetails.RecPrinciple  'principal balance
                ElseIf .BaseType = EnumClass.BaseTypeEnum.CashCredit Then
                    decDuePrincipal = .AccountMaster.ClearBalance 'principal balance
                End If

                ' Example: 1000 against reversed interest 50, unrecoverable charges 100, no
                ' insurance or rebate, extra interest 200 and interest 300 leaves 350 after these
                ' heads. With only 120, reversed interest takes 50, charges take 70, and every
                ' later head gets 0.
                If decVoucherAmount < decDueRevInt Then 'reversed interest
                    decDueRevInt = decVoucherAmount
                    decVoucherAmount = 0
                Else
                    decVoucherAmount = decVoucherAmount - decDueRevInt
                End If
                decRecRevInt = decDueRevInt
                If decVoucherAmount < decDueChg Then 'Unrecoverebable charges
                    decDueChg = decVoucherAmount
                    decVoucherAmount = 0
                Else
                    decVoucherAmount = decVoucherAmount - decDueChg
                End If
                decRecOthChg = decDueChg
                If decVoucherAmount < decDueInsuChg Then 'Insu. charges
                    decDueInsuChg = decVoucherAmount
                    decVoucherAmount = 0
                Else
                    decVoucherAmount = decVoucherAmount - decDueInsuChg
                End If

                decRecInsuChg = decDueInsuChg

                ' For banks other than Fennorix, the rebate due is 0, so this step takes nothing
                ' and decRecAprisalchg ends as 0.
                If decVoucherAmount < decDueLoanRebat Then
                    decDueLoanRebat = decVoucherAmount
                    decVoucherAmount = 0
                Else
                    decVoucherAmount = decVoucherAmount - decDueLoanRebat
                End If

                decRecAprisalchg = decDueLoanRebat
                If decVoucherAmount < decDueExtraInt Then 'penal interest
                    decDueExtraInt = decVoucherAmount
                    decVoucherAmount = 0
                Else
                    decVoucherAmount = decVoucherAmount - decDueExtraInt
                End If
                decRecExtraInt = decDueExtraInt

                If decVoucherAmount < decDueInt Then 'current interest
                    decDueInt = decVoucherAmount
                    decVoucherAmount = 0
                Else
                    decVoucherAmount = decVoucherAmount - decDueInt
                End If
                decRecInt = decDueInt
                ' Interest up to pWorkingDate is computed only when money is left after the
                ' earlier heads and the account type applies interest at transaction time. For
                ' loan accounts, it also requires interest that is not on EMI basis, or EMI basis
                ' with instalment type 1.
                If pObjAccount.AccountType.BaseType = EnumClass.BaseTypeEnum.LoanAccounts Then
                    If pObjAccount.AccountType.ApplyIntAtTran = EnumClass.YesNoEnum.Yes And decVoucherAmount > 0 And
                        (pObjAccount.AccountType.IntOnEMIBasis = 0 Or (pObjAccount.AccountType.IntOnEMIBasis = 1 And pObjAccount.LoanDetails.InstallmentType = 1)) Then
                        pObjAccount.ApplyDebitInterestTillDate(pObjAccount.AcNo, pObjAccount.BaseType, pWorkingDate, decCurrInt, decDueCurrExtraInt, 0, 0, False, 0, 0, 0, False, False)
                        decDueExtraCurrInt = decDueCurrExtraInt
                        decDueCurrInt = decCurrInt
                    End If
                Else
                    If pObjAccount.AccountType.ApplyIntAtTran = EnumClass.YesNoEnum.Yes And decVoucherAmount > 0 Then
                        pObjAccount.ApplyDebitInterestTillDate(pObjAccount.AcNo, pObjAccount.BaseType, pWorkingDate, decCurrInt, decDueCurrExtraInt, 0, 0, False, 0, 0, 0, False, False)
                        decDueExtraCurrInt = decDueCurrExtraInt
                        decDueCurrInt = decCurrInt
                    End If
                End If

                ' For Plusgiro, the current interest heads take the values held in the ByRef
                ' outputs. If interest was not applied above, these are the amounts the caller
                ' passed in.
                If GetBankNature() = EnumClass.BankNatureEnum.Plusgiro Then
                    decDueCurrExtraInt = decDueExtraCurrInt
                    decCurrInt = decDueCurrInt
                End If

                ' The computed, or carried, current interest amounts are written back to the
                ' caller. When nothing was computed and the bank is not Plusgiro, these outputs
                ' become 0.
                decDueExtraCurrInt = decDueCurrExtraInt
                decDueCurrInt = decCurrInt

                If decVoucherAmount < decDueCurrExtraInt Then 'extra current interest
                    decDueCurrExtraInt = decVoucherAmount
                    decVoucherAmount = 0
                Else
                    decVoucherAmount = decVoucherAmount - decDueCurrExtraInt
                End If
                decRecExtraCurInt = decDueCurrExtraInt
                If decVoucherAmount < decCurrInt Then 'current interest
                    decCurrInt = decVoucherAmount
                    decVoucherAmount = 0
                Else
                    decVoucherAmount = decVoucherAmount - decCurrInt
                End If
                decRecCurInt = decCurrInt
                ' NPA interest is allocated last among the interest heads, just before principal.
                If decVoucherAmount < decDueNPAInt Then 'npa
                    decDueNPAInt = decVoucherAmount
                    decVoucherAmount = 0
                Else
                    decVoucherAmount = decVoucherAmount - decDueNPAInt
                End If
                decRecNPAInt = decDueNPAInt
                ' Whatever remains after all the heads above becomes the principal received.
                decRecPrincipal = decVoucherAmount
            End With
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLoanRepaymentForBRISAREL", gModuleName)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Zeroes the repayment split fields so that a new repayment starts from zero and does not
    ''' reuse an earlier account's split.
    ''' </summary>
    Private Sub ClearViewStateForLoan()
        vsCharges3 = 0
        vsPenal3 = 0
        vsInterest3 = 0
        vsPrincipal3 = 0
        vsReceivableNPAInt = 0
    End Sub

#End Region

End Class
