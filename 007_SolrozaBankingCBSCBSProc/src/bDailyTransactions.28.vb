' Posts a two-leg reversal of a loan installment receipt. The first leg credits the original
' account, the second debits a second account, and each leg adds a special-transaction row holding
' the original receipt's breakdown; the original loan receipt is then marked with status 1. Both
' legs are built on the same instance fields (AcNo, Amount, CrDr, TrnAuto, ScrollID, MySplTrnObj),
' so the second leg inherits whatever the first leg set and did not overwrite. For a loan-reversal
' second leg, FillLoanInfoCommon first clears the vs fields. It then splits the amount across loan
' heads, either by a fixed capped split (FillLoanInfo) or by a head-by-head waterfall
' (ShowExtraLoanDtl calling FillLoanRepaymentForBRISAREL). The results land in instance fields
' that are read to build MOFParticulars.
Imports System.Math
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bDailyTransactions
    Inherits BusinessCommon
    Implements System.IDisposable

#Region "Classic VSI Code"
#End Region

#Region "Loan Reversal"
    ''' <summary>
    ''' Returns True only when both legs insert successfully; the original loan detail row is then
    ''' updated. If the original receipt (date, record number, branch) is not found, nothing is
    ''' posted and False is returned. Any exception is rethrown wrapped rather than returned as
    ''' False. When objRemit is supplied, objPODetails must be supplied too, because its fields are
    ''' read in that branch.
    ''' </summary>
    Public Function MarkLoanInstallmentReversal(ByVal lgBranchId As Integer, ByVal dblOrgAcno As Double, ByVal dblNewAcno As Double, ByVal lgOrgRecNo As Integer, ByVal vrOrgTrnDate As Object, ByVal crTrnAmt As Decimal, ByVal lgOpr As Integer, ByVal lgEntryNode As Integer, Optional ByVal objRemit As bTrnRemitDetails = Nothing, Optional ByVal objPODetails As bPayOrderTransactions = Nothing) As Boolean
        Dim mFlag As Boolean = False
        Dim blnReturn As Boolean
        Try
            Dim objTrnloandtl As New bTrnLoanDetails
            MySplTrnObj = New bTrnSpl
            blnReturn = False
            If objTrnloandtl.GetRecord(vrOrgTrnDate, lgOrgRecNo, lgBranchId) Then
                Dim pobjBranchMaster As New bBranchMaster
                Dim obj As bBankParameters
                Dim vrWorkingDate As Object
                ' The branch's own working date is preferred; the bank-wide working date from
                ' bBankParameters is used only when the branch record cannot be read.
                If pobjBranchMaster.GetRecord(lgBranchId) Then
                    vrWorkingDate = pobjBranchMaster.WorkingDate
                Else
                    obj = New bBankParameters
                    mFlag = obj.GetRecord()
                    vrWorkingDate = obj.WorkingDate
                End If
                obj = Nothing
                pobjBranchMaster = Nothing
                AcNo = dblOrgAcno
                BranchCode = lgBranchId
                ' The posting date is the current working date, while ValueDate keeps the original
                ' receipt date so the reversal takes effect as of the original transaction.
                TrnDate = vrWorkingDate
                CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
                TrnType = 23
                Amount = crTrnAmt
                OperatorID = lgOpr
                EntryNode = CType(lgEntryNode, Short)
                VoucherType = Enums.EnumClass.VoucherTypesEnum.LoanReversalDebitVoucher
                VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.REV_REV_AGST_TEMP

                Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0383"), lgOrgRecNo)
                ChequeDate = vrWorkingDate
                ValueDate = vrOrgTrnDate
                TrnProcessType = Enums.EnumClass.TransProcessEnum.TrnAuthentication

                Dim actype As New dAccounts
                ' The currency is taken from the original account and is not reassigned before the
                ' second leg, so both legs carry this currency code.
                CurrencyCode = actype.GetAcCurrency(dblOrgAcno)
                CurrencyAmount = crTrnAmt

                ' If the first leg fails to insert, Exit Try skips the special row, the second leg
                ' and the status update, and the method returns False.
                blnReturn = InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                If blnReturn Then
                    ' The message shows TrnAuto as it stands after the first insert; it is cleared
                    ' before the second leg.
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0384"), TrnAuto))
                Else
                    blnReturn = False
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0385"))
                    Exit Try
                End If

                ' MySplTrnObj is recreated once at the start of the method and reused for both
                ' special rows, so values set here remain unless overwritten later.
                With MySplTrnObj
                    ' The fields are joined by vcTrnSplDelimiter in this order: original date,
                    ' record number, amount, received principal, charges, penal, interest. The
                    ' same layout is written again for the debit leg.
                    .Particulars = vrOrgTrnDate & vcTrnSplDelimiter & lgOrgRecNo & vcTrnSplDelimiter & crTrnAmt & vcTrnSplDelimiter & objTrnloandtl.RecPrinciple & vcTrnSplDelimiter & objTrnloandtl.RecCharges & vcTrnSplDelimiter & objTrnloandtl.RecPenal & vcTrnSplDelimiter & objTrnloandtl.RecInterest
                    .ScrollID = ScrollID
                    .Status = 1
                End With
                ' The special row is written only after the first leg succeeded; its own result is
                ' not checked.
                UpdateSpecialTransaction(EnumClass.DataUpdateEnum.Insert)

                ' Clearing TrnAuto keeps the second insert from carrying the first leg's value.
                ' BranchCode, TrnDate, OperatorID, EntryNode, ChequeDate, CurrencyCode and
                ' ScrollID are not reassigned, so the debit leg reuses the first leg's values.
                TrnAuto = 0
                AcNo = dblNewAcno
                Amount = crTrnAmt
                CrDr = EnumClass.TransactionNatureEnum.Debit
                ValueDate = vrOrgTrnDate
                ' Three cases pick the voucher type of the debit leg. With remittance details it
                ' becomes a misc-charges voucher that carries pay-order and remittance data. When
                ' the new account's base type is loan accounts it becomes a loan-reversal voucher.
                ' Otherwise it is a transfer credit.
                If objRemit IsNot Nothing Then
                    VoucherType = EnumClass.VoucherTypesEnum.MiscChrgsVoucher
                    VoucherTakenFrom = EnumClass.ModuleTypesEnum.ADMIN_EXP
                    Particulars = "Loan Installment Reversal for Account " & dblOrgAcno & " Rec No " & lgOrgRecNo & " on date " & vrOrgTrnDate
                    With PayOrderDetails
                        .Acno = objPODetails.Acno
                        .TrnDate = objPODetails.TrnDate
                        .BranchCode = objPODetails.BranchCode
                        .Favouring = objPODetails.Favouring
                        .AccountParticular = objPODetails.AccountParticular
                        .Amount = objPODetails.Amount
                        .RemmitterName = objPODetails.RemmitterName
                        .AccountParticular = objPODetails.AccountParticular
                        .Commission = objPODetails.Commission
                        .PaidByBranch = objPODetails.PaidByBranch
                        ' The pay order's InstrumentFrom is forced to 0 here regardless of
                        ' objPODetails, while the remittance copy takes its value from objRemit.
                        .InstrumentFrom = 0
                    End With
                    With RemitDetails
                        .SUBTRCODE = objRemit.SUBTRCODE
                        .InstrumentFrom = objRemit.InstrumentFrom
                        .Commission = objRemit.Commission
                        .AuthoriseSign1 = objRemit.AuthoriseSign1
                        .AuthoriseSign2 = objRemit.AuthoriseSign2
                        .PaidByBranch = objRemit.PaidByBranch
                        .Favouring = objRemit.Favouring
                        .BCRemarks = objRemit.BCRemarks
                        .InstrumentFrom = objRemit.InstrumentFrom
                        .RemmiterName = objRemit.RemmiterName
                        .CrossMarking = objRemit.CrossMarking
                        .InstrumentNumber = objRemit.InstrumentNumber
                        .InstrumentAlpha = objRemit.InstrumentAlpha
                        .PrintStatus = objRemit.PrintStatus
                        .CommPattern = objRemit.CommPattern
                        .CommSubPattern = objRemit.CommSubPattern
                    End With
                ElseIf gBaseType(dblNewAcno) = Enums.EnumClass.BaseTypeEnum.LoanAccounts Then
                    ' Chosen only when no remittance object was given and dblNewAcno is a loan
                    ' account; only this voucher type triggers the loan-head split below.
                    VoucherType = Enums.EnumClass.VoucherTypesEnum.LoanReversalVoucher
                    TrnProcessType = Enums.EnumClass.TransProcessEnum.TrnAuthentication
                    Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0386"), lgOrgRecNo, dblOrgAcno)
                Else
                    VoucherType = Enums.EnumClass.VoucherTypesEnum.TransferCredit
                    Particulars = "Credit Voucher Thru Rev,Agst Rec:" & lgOrgRecNo & " And Agst Dr A/c:" & dblOrgAcno
                End If
                TrnProcessType = Enums.EnumClass.TransProcessEnum.TrnAuthentication
                If VoucherType = EnumClass.VoucherTypesEnum.LoanReversalVoucher Then
                    ' AcNo now holds dblNewAcno, so the account loaded here and split into heads
                    ' is the account receiving the debit, not the original one.
                    Accounts.GetRecordAll(AcNo, Nothing, 0, 0)
                    ' GenerateInt7RecPayVch is passed as the flag that can enable the waterfall
                    ' split, and ODIntOnDeposit as the repay-with-breakup mode; vrWorkingDate is
                    ' converted from Object to DateTime here.
                    FillLoanInfoCommon(CType(Accounts.AccountType.GenerateInt7RecPayVch, Byte), Accounts, Amount, vrWorkingDate, Accounts.AccountType.ODIntOnDeposit)
                    ' Both layouts start with the same ten fields joined by ROWDELIMINATOR, with a
                    ' fixed 0 in the sixth position. Karnataka adds appraisal charge, loan rebate
                    ' and a trailing "0", giving thirteen fields. The decRec values are the fields
                    ' last written by ShowExtraLoanDtl.
                    If _BankNature = EnumClass.BankNatureEnum.Karnataka Then
                        MySplTrnObj.MOFParticulars = decRecOthChg & ROWDELIMINATOR & decRecInsuChg & ROWDELIMINATOR & decRecExtraInt & ROWDELIMINATOR & decRecInt & ROWDELIMINATOR & decRecNPAInt & ROWDELIMINATOR & 0 & ROWDELIMINATOR & decRecExtraCurInt & ROWDELIMINATOR & decRecCurInt & ROWDELIMINATOR & decRecPrincipal & ROWDELIMINATOR & decrecRevRec & ROWDELIMINATOR & decRecAprisalChg & ROWDELIMINATOR & decReceivedLoanRebat & ROWDELIMINATOR & "0"
                    Else
                        MySplTrnObj.MOFParticulars = decRecOthChg & ROWDELIMINATOR & decRecInsuChg & ROWDELIMINATOR & decRecExtraInt & ROWDELIMINATOR & decRecInt & ROWDELIMINATOR & decRecNPAInt & ROWDELIMINATOR & 0 & ROWDELIMINATOR & decRecExtraCurInt & ROWDELIMINATOR & decRecCurInt & ROWDELIMINATOR & decRecPrincipal & ROWDELIMINATOR & decrecRevRec
                    End If
                    ' Only the loan-reversal debit is explicitly posted with Authorised set to 0
                    ' before insert.
                    Authorised = 0
                    TrnProcessType = Enums.EnumClass.TransProcessEnum.TrnAuthentication
                    blnReturn = InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                Else
                    blnReturn = InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                End If

                ' On success a second special row is written for the debit leg, naming the new
                ' account as the corresponding account and repeating the original receipt's
                ' breakdown. For a loan-reversal leg, MySplTrnObj also still carries the
                ' MOFParticulars set above.
                If blnReturn Then
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0387"), TrnAuto))
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0359"), ScrollID))
                    With MySplTrnObj
                        .CorrAcNo = CType(dblNewAcno, Long)
                        .CorrAcName = gAccountName(dblNewAcno)
                        .Particulars = vrOrgTrnDate & vcTrnSplDelimiter & lgOrgRecNo & vcTrnSplDelimiter & crTrnAmt & vcTrnSplDelimiter & objTrnloandtl.RecPrinciple & vcTrnSplDelimiter & objTrnloandtl.RecCharges & vcTrnSplDelimiter & objTrnloandtl.RecPenal & vcTrnSplDelimiter & objTrnloandtl.RecInterest
                        .ScrollID = ScrollID
                        .Status = 1
                    End With
                    UpdateSpecialTransaction(EnumClass.DataUpdateEnum.Insert)
                Else
                    blnReturn = False
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0357"))
                End If
                ' The original loan receipt gets status 1 only after both legs succeeded; the
                ' result of that update is not checked, so blnReturn stays True.
                If blnReturn Then
                    objTrnloandtl.Status = 1
                    objTrnloandtl.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                End If

            End If
        Catch ex As Exception
            ' Errors are rethrown wrapped by LANVOVEXError, so callers see an exception rather than a
            ' False return.
            blnReturn = False
            Throw LANVOVEXError(ex, "MarkLoanInstallmentReversal", g_modName)
        Finally

        End Try
        Return blnReturn
    End Function


#End Region

#Region "Fill Data For Loan"
    ''' <summary>
    ''' Resets the vs fields, then picks the split method. The waterfall is used when the mode is
    ''' On_All_dues, or the bank nature is Karnataka, Utkal or Maharashtra, and in addition the flag
    ''' byte equals 1. Every other combination uses the capped split in FillLoanInfo.
    ''' </summary>
    Private Sub FillLoanInfoCommon(ByVal bytGenerateRecPayvch As Byte, ByRef pobjAccounts As bAccounts, ByVal pAmount As Decimal, ByVal pWorkingDate As DateTime, Optional ByVal mLoanRepayWithBreakup As Short = EnumClass.LoanRepayWithBreakup.On_clear_balance)
        Try
            Call ClearViewStateForLoan()
            Dim mLoanRepayWithBreakup1 As Integer
            If mLoanRepayWithBreakup = EnumClass.LoanRepayWithBreakup.On_All_dues OrElse _BankNature = EnumClass.BankNatureEnum.Karnataka OrElse _BankNature = EnumClass.BankNatureEnum.UtkalModule OrElse _BankNature = EnumClass.BankNatureEnum.Maharashtra Then
                mLoanRepayWithBreakup1 = 1
            Else
                mLoanRepayWithBreakup1 = 0
            End If
            ' In VB "=" binds tighter than "And", so this is an Integer And Boolean. For example 1
            ' And (True = -1) gives 1, which is treated as True, while 0 And anything gives 0,
            ' which is False. Both conditions must therefore hold.
            If mLoanRepayWithBreakup1 And bytGenerateRecPayvch = 1 Then
                Call ShowExtraLoanDtl(pobjAccounts, pAmount, pWorkingDate)
            Else
                Call FillLoanInfo(pobjAccounts, pAmount)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLoanInfoCommon", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Splits pAmount across charges, penal, interest and principal using the loan record's due and
    ''' received amounts. The results go to vsCharges3, vsPenal3, vsInterest3 and vsPrincipal3.
    ''' </summary>
    Private Sub FillLoanInfo(ByRef pobjAccounts As bAccounts, ByVal pAmount As Decimal)
        Try
            Dim mPattern As String = String.Empty
            Dim Ac As Double = pobjAccounts.AcNo
            Dim vsCharges2 As Decimal
            Dim vsPenal2 As Decimal
            Dim vsInterest2 As Decimal
            Dim vsPrincipal2 As Decimal
            Dim decCharges3, decPenal3, decInterest3, decPrincipal3 As Decimal
            Dim PayAmt As Decimal
            PayAmt = pAmount
            mPattern = pobjAccounts.LoanDetails.LoanRepPattern
            If mPattern = "" Then
                mPattern = pobjAccounts.AccountType.LoanRepPattern
            End If
            If mPattern = "" Then mPattern = "2341"

            Dim TotalIns, TotDueCharges, TotDuePenal, TotDueInterest As Decimal
            Dim TotDueInstForSilent, TotDueSilentPenal, TotDueSilentInterest As Decimal
            Dim Ds_InstalmentDueDate_Daily As Integer
            Dim TotDuePrinciple As Decimal
            Dim TotRecCharges3, TotRecPenal3, TotRecInterest3, TotRecPrinciple3 As Decimal
            Dim objCBSInst As bLoanDetails

            objCBSInst = New bLoanDetails
            ' When the loan record is missing, the account number is appended to ErrorStr and the
            ' sub returns. Called through FillLoanInfoCommon, the vs fields then keep the zeros
            ' set by ClearViewStateForLoan.
            If Not objCBSInst.GetRecord(Ac) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0001") & "|  " & Ac
                objCBSInst = Nothing
                Exit Sub
            End If
            With objCBSInst
                TotalIns = .InstalmentAmount
                TotDueInstForSilent = .DueSilentCharges
                TotDueSilentPenal = .DueSilentPenal
                TotDueSilentInterest = .DueSilentInterest
                Ds_InstalmentDueDate_Daily = .DueInstalment - .PaidInstalment
                TotDueCharges = .DueCharges
                TotRecCharges3 = .RecCharges
                ' Outstanding charges, penal and interest are due minus received, floored at zero
                ' when over-received; principal is computed the same way but is not floored here.
                decCharges3 = .DueCharges - .RecCharges
                If decCharges3 < 0 Then decCharges3 = 0
                TotDuePenal = .DuePenal
                TotRecPenal3 = .RecPenal
                decPenal3 = .DuePenal - .RecPenal
                If decPenal3 < 0 Then decPenal3 = 0
                TotDueInterest = .DueInterest
                TotRecInterest3 = .RecInterest
                decInterest3 = .DueInterest - .RecInterest
                If decInterest3 < 0 Then decInterest3 = 0
                TotDuePrinciple = .DuePrinciple
                TotRecPrinciple3 = .RecPrinciple
                decPrincipal3 = .DuePrinciple - .RecPrinciple
                ' For accounts with monthly or quarterly debit interest, except when the bank
                ' nature is Gujarat, the whole amount goes to principal and the other heads get
                ' zero.
                If (pobjAccounts.AccountMaster.InterestIndDr = EnumClass.DebitInterestCategory.Monthly Or pobjAccounts.AccountMaster.InterestIndDr = EnumClass.DebitInterestCategory.Quaterly) AndAlso _BankNature <> EnumClass.BankNatureEnum.Gujarat Then
                    decCharges3 = 0
                    decInterest3 = 0
                    decPenal3 = 0
                    decPrincipal3 = PayAmt
                Else
                    ' Each head is capped at what the heads before it leave of PayAmt. Principal
                    ' is what remains after charges, penal and interest. Example:
                    ' PayAmt 100 with outstanding charges 10, penal 20, interest 30 gives
                    ' principal 40.
                    If decCharges3 > PayAmt Then decCharges3 = PayAmt
                    vsCharges2 = TotDueCharges - TotRecCharges3 - decCharges3
                    If decPenal3 > PayAmt - decCharges3 Then
                        decPenal3 = PayAmt - decCharges3
                        If decPenal3 < 0 Then decPenal3 = 0
                    End If
                    vsPenal2 = TotDuePenal - TotRecPenal3 - decPenal3
                    If decInterest3 > PayAmt - (decCharges3 + decPenal3) Then
                        decInterest3 = PayAmt - (decCharges3 + decPenal3)
                        If decInterest3 < 0 Then decInterest3 = 0
                    End If
                    vsInterest2 = TotDueInterest - TotRecInterest3 - decInterest3
                    decPrincipal3 = PayAmt - (decCharges3 + decPenal3 + decInterest3)
                    vsPrincipal2 = TotDuePrinciple - TotRecPrinciple3 - decPrincipal3
                End If
            End With
            ' The split is published to instance fields; the vs*2 remainders computed above stay
            ' local to this sub.
            vsCharges3 = decCharges3
            vsPenal3 = decPenal3
            vsInterest3 = decInterest3
            vsPrincipal3 = decPrincipal3
            objCBSInst = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLoanInfo", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the waterfall on the full amount and maps its results into the vs fields. Extra current
    ''' interest goes to vsPenal3, current interest to vsInterest3, NPA interest to
    ''' vsReceivableNPAInt and principal to vsPrincipal3. The principal set for base type 5 before
    ''' the call is replaced by the waterfall's principal afterwards.
    ''' </summary>
    Private Sub ShowExtraLoanDtl(ByRef pObjAccount As bAccounts, ByVal pAmount As Decimal, ByVal pWorkingDate As DateTime)
        Try
            Dim decRecInsuChg, decRecOthChg As Decimal
            Dim decDueExtraCurrInt, decDueCurrInt As Decimal
            Dim decRecExtraInt, decRecInt, decRecNPAInt As Decimal
            Dim decRecExtraCurInt, decRecCurInt, decRecPrincipal As Decimal
            Dim decAmoutToBePaid As Decimal
            decAmoutToBePaid = pAmount
            If (pObjAccount.BaseType = 5) Then
                vsPrincipal3 = pObjAccount.LoanDetails.DuePrinciple - pObjAccount.LoanDetails.RecPrinciple
            ElseIf (pObjAccount.BaseType = 4) Then
            End If
            Call FillLoanRepaymentForBRISAREL(pObjAccount.AcNo, decAmoutToBePaid, pObjAccount, decDueExtraCurrInt, decDueCurrInt, decRecInsuChg, decRecOthChg, decRecExtraInt, decRecInt, decRecExtraCurInt, decRecCurInt, decRecNPAInt, decRecPrincipal, "", pWorkingDate)
            vsPenal3 = decRecExtraCurInt
            vsInterest3 = decRecCurInt
            vsReceivableNPAInt = decRecNPAInt
            vsPrincipal3 = decRecPrincipal
            ' The locals share names with instance fields, so Me is needed to store them;
            ' MarkLoanInstallmentReversal reads these fields to build MOFParticulars.
            Me.decRecInsuChg = decRecInsuChg
            Me.decRecOthChg = decRecOthChg
            Me.decRecExtraInt = decRecExtraInt
            Me.decRecInt = decRecInt
            Me.decRecExtraCurInt = decRecExtraCurInt
            Me.decRecCurInt = decRecCurInt
            Me.decRecNPAInt = decRecNPAInt
            Me.decRecPrincipal = decRecPrincipal
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowExtraLoanDtl", g_modName)
        End Try
    End Sub


    ''' <summary>
    ''' Allocates decVoucherAmount to heads in a fixed order, each head taking at most what is left.
    ''' The order is other charges, insurance, penal interest, interest, extra current interest,
    ''' current interest, NPA interest, and the remainder goes to principal. Example: 1000 with
    ''' other 50, insurance 20, penal 30, interest 400, extra current 0, current 300 and NPA 100
    ''' leaves 100 for principal.
    ''' </summary>
    Private Function FillLoanRepaymentForBRISAREL(ByVal dblAcno As Double, ByVal decVoucherAmount As Decimal, ByVal pObjAccount As bAccounts, ByRef decDueExtraCurrInt As Decimal, ByRef decDueCurrInt As Decimal, ByRef decRecInsuChg As Decimal, ByRef decRecOthChg As Decimal, ByRef decRecExtraInt As Decimal, ByRef decRecInt As Decimal, ByRef decRecExtraCurInt As Decimal, ByRef decRecCurInt As Decimal, ByRef decRecNPAInt As Decimal, ByRef decRecPrincipal As Decimal, ByRef strError As String, ByRef pWorkingDate As DateTime) As Boolean
        Try
            Dim decPrincipleInDue As Decimal
            Dim decNPAInt As Decimal
            Dim decInsuChg As Decimal
            Dim decPrincipalInBal As Decimal
            Dim decOthChg As Decimal
            Dim decExtraInt As Decimal
            Dim decInt As Decimal
            Dim decExtraCInt As Decimal
            Dim decCurInt As Decimal
            Dim decVouAmt As Decimal = decVoucherAmount
            decInsuChg = pObjAccount.AccountMaster.InsuranceChg
            decNPAInt = pObjAccount.AccountMaster.NPAInterest
            decOthChg = pObjAccount.AccountMaster.UnrecoverCharg
            decExtraInt = pObjAccount.AccountMaster.PenalInterestInd7
            decInt = pObjAccount.AccountMaster.InterestInd7

            If (pObjAccount.BaseType = 5) Then
                decPrincipleInDue = pObjAccount.LoanDetails.DuePrinciple - pObjAccount.LoanDetails.RecPrinciple
            ElseIf (pObjAccount.BaseType = 4) Then
                decPrincipalInBal = pObjAccount.AccountMaster.ClearBalance
            End If
            '5. recoverable others chg
            decVouAmt = decVoucherAmount
            ' Each step has the same shape: if the head exceeds the remaining amount it takes all
            ' of it and the remainder becomes 0; otherwise the head is paid in full and
            ' subtracted. The remaining amount therefore never goes negative.
            If decOthChg > decVouAmt Then
                decOthChg = decVouAmt
                decVouAmt = 0
            Else
                decVouAmt = decVouAmt - decOthChg
            End If
            decRecOthChg = decOthChg

            '6. recoverable insu chg 
            If decInsuChg > decVouAmt Then
                decInsuChg = decVouAmt
                decVouAmt = 0
            Else
                decVouAmt = decVouAmt - decInsuChg
            End If
            decRecInsuChg = decInsuChg

            '15. recoverable penal
            If decExtraInt > decVouAmt Then
                decExtraInt = decVouAmt
                decVouAmt = 0
            Else
                decVouAmt = decVouAmt - decExtraInt
            End If
            decRecExtraInt = decExtraInt


            '19. recoverable interest
            If decInt > decVouAmt Then
                decInt = decVouAmt
                decVouAmt = 0
            Else
                decVouAmt = decVouAmt - decInt
            End If
            decRecInt = decInt

            ' Interest up to the working date is computed only when ApplyIntAtTran is 1 and some
            ' amount is still left after the earlier heads. For base type 5 there is an extra
            ' condition: IntOnEMIBasis must be 0, or 1 with InstallmentType 1.
            If pObjAccount.AccountType.BaseType = 5 Then
                If pObjAccount.AccountType.ApplyIntAtTran = 1 And decVouAmt > 0 And (pObjAccount.AccountType.IntOnEMIBasis = 0 Or (pObjAccount.AccountType.IntOnEMIBasis = 1 And pObjAccount.LoanDetails.InstallmentType = 1)) Then
                    ' decCurInt and decExtraCInt are passed to the interest calculation and then
                    ' copied to the due outputs for the caller.
                    pObjAccount.ApplyDebitInterestTillDate(pObjAccount.AcNo, pObjAccount.BaseType, pWorkingDate, decCurInt, decExtraCInt, 0, 0, False, 0, 0, 0, False, False)
                    decDueExtraCurrInt = decExtraCInt
                    decDueCurrInt = decCurInt
                End If
            Else
                If pObjAccount.AccountType.ApplyIntAtTran = 1 And decVouAmt > 0 Then
                    pObjAccount.ApplyDebitInterestTillDate(pObjAccount.AcNo, pObjAccount.BaseType, pWorkingDate, decCurInt, decExtraCInt, 0, 0, False, 0, 0, 0, False, False)
                    decDueExtraCurrInt = decExtraCInt
                    decDueCurrInt = decCurInt
                End If
            End If

            ' For Maharashtra, the current-interest amounts come from the due outputs. Those may
            ' be the caller's incoming values when no interest was computed above;
            ' ShowExtraLoanDtl passes zeros.
            If (_BankNature = EnumClass.BankNatureEnum.Maharashtra) Then
                decExtraCInt = decDueExtraCurrInt
                decCurInt = decDueCurrInt
            End If
            ' Writing back ensures the due outputs always equal the current-interest amounts that
            ' the next two steps allocate from. For other banks, when no interest was computed,
            ' they become 0.
            decDueExtraCurrInt = decExtraCInt
            decDueCurrInt = decCurInt

            '22. recoverable extra current interest in due

            If decExtraCInt > decVouAmt Then
                decExtraCInt = decVouAmt
                decVouAmt = 0
            Else
                decVouAmt = decVouAmt - decExtraCInt
            End If
            ' Extra current interest is taken before ordinary current interest, so a short amount
            ' is consumed by the extra part first.
            decRecExtraCurInt = decExtraCInt

            '23. recoverable current interest in due
            If decCurInt > decVouAmt Then
                decCurInt = decVouAmt
                decVouAmt = 0
            Else
                decVouAmt = decVouAmt - decCurInt
            End If
            decRecCurInt = decCurInt

            '7. recoverable npaint
            If decNPAInt > decVouAmt Then
                decNPAInt = decVouAmt
                decVouAmt = 0
            Else
                decVouAmt = decVouAmt - decNPAInt
            End If
            ' NPA interest comes after the current-interest heads, and whatever is still left,
            ' possibly 0, becomes the recoverable principal.
            decRecNPAInt = decNPAInt

            '20. recoverable principle
            decRecPrincipal = decVouAmt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLoanRepaymentForBRISAREL", g_modName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Resets only the vs fields. The decRec fields used for MOFParticulars change only in
    ''' ShowExtraLoanDtl, so they are not cleared here.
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
