' Handles the daily-transaction side of reversing or deleting vouchers. MarkForDeletion loads an
' entry, stamps who corrected it, and runs isValidForDeleteMarking. It then applies checks by
' voucher type before setting DeleteFlag and saving rsMain. Loan and recurring-deposit vouchers
' are undone by DeleteLoanTransaction and DeleteRDTransactions, which adjust the account's loan or
' deposit totals through the shared myAccount object. Other helpers look up remittance and
' inward-return charges through bChargeCalc, track disbursed and used amounts in the disbursement
' schedule, and reprice the tax and bank legs of an other-payment scroll. Many methods reload the
' current record with GetRecord, so the call order decides which entry the object's properties
' describe.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Utility
Imports System.Web.Services.Protocols


Partial Public Class bDailyTransactions
   Inherits BusinessCommon

   'If Any Error in table validation then will pass the error messages
   'String will be filled for Passing Effects
   'Ata Object used for Remittance Entries
   'Special Trn Obj
   'Account pbject that can bused by this class
   'Other payments 

   'For Deleting from transferbatches
   'General application rs

   Private Sub UpdatePassingTrnIndicators(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum)
      ' Passing indicators are written only when all three hold: the mode is Update, the process
      ' is Passing, and PassTrnMessages is not blank. Otherwise the method does nothing.
      ' UpdateMode is passed ByRef but is only read.
      Dim blnRet As Boolean
      Dim objPassInd As New bTrnPassingInd
      Try
         If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update And TrnProcessType = Enums.EnumClass.TransProcessEnum.Passing And Not Trim(PassTrnMessages) = "" Then
            objPassInd = New bTrnPassingInd
            blnRet = objPassInd.GeneratePassIndEntries(PassTrnMessages, mvarAuto, mvarBranchCode, mvarTrnDate, "")
            objPassInd = Nothing
         End If
      Catch ex As Exception
         Throw basGen.LANVOVEXError(ex, "UpdatePassingTrnIndicators", g_modName)
      End Try
   End Sub

   ''' <summary>
   ''' Looks up the runtime charge for charge type 10 under the given pattern and sub-pattern. The
   ''' transaction amount is passed in both amount slots. The P&amp;L account the charge posts to
   ''' comes back through poutPLAcno.
   ''' </summary>
   Private Function GetInwdRetChg(ByVal pAcno As Double, ByVal pPattern As String, ByVal pSubPattern As String, ByRef poutPLAcno As Double, ByVal pTrnAmt As Decimal) As Decimal
      Dim objChgCalc As New bChargeCalc
      Try
         objChgCalc = New bChargeCalc
         GetInwdRetChg = objChgCalc.GetRunTimeChgForPatternSubPattern(pAcno, 10, pPattern, pSubPattern, poutPLAcno, pTrnAmt, pTrnAmt, 0, False, False, 0, 0, "", "", 0, False, 0, 0)
         objChgCalc = Nothing
      Catch ex As Exception
         Throw basGen.LANVOVEXError(ex, "GetInwdRetChg", g_modName)
      End Try
   End Function

   ''' <summary>
   ''' Returns True only when the account has disbursement rows and the sum of their ActualAmount
   ''' covers the reversal. A null ActualAmount counts as zero. For example, rows of 5000 and 3000
   ''' total 8000, so a reversal of 7000 passes and one of 9000 fails. No rows leaves the default
   ''' False.
   ''' </summary>
   Private Function IsDisbAmountAvail(ByVal dblAcNo As Long, ByVal crDisbRevAmt As Decimal) As Boolean
      Dim decTotalAmt As Decimal
      Dim drRow As DataRow
      Dim objDisbSchd As New dDisbursementSchedule
      Dim dtDisb As New DataTable
      Try
         objDisbSchd = New dDisbursementSchedule
         dtDisb = objDisbSchd.GetRecForDisbReversalEffects(dblAcNo, Nothing)
         If dtDisb.Rows.Count <> 0 Then
            For Each drRow In dtDisb.Rows
               decTotalAmt = decTotalAmt + IIf(IsDBNull(drRow("ActualAmount")), 0, drRow("ActualAmount"))
            Next
            If decTotalAmt >= crDisbRevAmt Then
               IsDisbAmountAvail = True
            End If
         End If
         objDisbSchd = Nothing
         dtDisb = Nothing
      Catch ex As Exception
         Throw basGen.LANVOVEXError(ex, "IsDisbAmountAvail", g_modName)
      End Try
   End Function

   ''' <summary>
   ''' Maps the remittance kind to a charge type code, then asks bChargeCalc for the runtime charge.
   ''' Service-tax figures come back through the optional ByRef parameters.
   ''' </summary>
   Private Function CalculateCommission_Exchange(ByVal pCommExchType As Short, ByVal pRType As Enums.EnumClass.RemittanceParam, ByVal pAcno As Double, ByVal pPatNo As String, ByVal pSubPatNo As String, ByVal pAmt As Decimal, Optional ByVal pDefChg_CommAmt As Decimal = 0, Optional ByRef pOutServiceTax As Decimal = 0, Optional ByRef pOutServiceTaxInfo As String = "", Optional ByRef pOutServiceTaxVouchInfo As String = "") As Decimal
      Dim objChgCalc As New bChargeCalc
      Dim intChgType As Integer
      Dim dblPLAcno As Double
      Try
         objChgCalc = New bChargeCalc
         ' For commission (type 1), DemandDraft maps to 31, PayOrder to 35, and Mail or
         ' Telegraphic Transfer to 39. Any other remittance kind leaves the code at 0.
         If pCommExchType = 1 Then
            If pRType = Enums.EnumClass.RemittanceParam.DemandDraft Then
               intChgType = 31
            End If
            If pRType = Enums.EnumClass.RemittanceParam.PayOrder Then
               intChgType = 35
            End If
            If pRType = Enums.EnumClass.RemittanceParam.Mail_Transfer Or pRType = Enums.EnumClass.RemittanceParam.Telegraphic_Transfer Then
               intChgType = 39
            End If
            CalculateCommission_Exchange = objChgCalc.GetRunTimeChgForPatternSubPattern(pAcno, intChgType, pPatNo, pSubPatNo, dblPLAcno, pAmt, pAmt, 0, False, False, pDefChg_CommAmt, pOutServiceTax, pOutServiceTaxInfo, pOutServiceTaxVouchInfo, 0, False, 0, 0)
         ElseIf pCommExchType = 2 Then
            If pRType = Enums.EnumClass.RemittanceParam.DemandDraft Then
               intChgType = 175
            End If
            If pRType = Enums.EnumClass.RemittanceParam.PayOrder Then
               intChgType = 175
            End If
            CalculateCommission_Exchange = objChgCalc.GetRunTimeChgForPatternSubPattern(pAcno, intChgType, pPatNo, pSubPatNo, dblPLAcno, pAmt, pAmt, 0, False, False, pDefChg_CommAmt, pOutServiceTax, pOutServiceTaxInfo, pOutServiceTaxVouchInfo, 0, False, 0, 0)
         End If
         objChgCalc = Nothing
      Catch ex As Exception
         Throw basGen.LANVOVEXError(ex, "CalculateCommission_Exchange", g_modName)
      End Try
   End Function

   ''' <summary>
   ''' Overload taking the account number as Long. Its charge lookup is the same as the Double
   ''' version: charge type 10, with the P&amp;L account returned through poutPLAcno.
   ''' </summary>
   Private Function GetInwdRetChg(ByVal pAcno As Long, ByVal pPattern As String, ByVal pSubPattern As String, ByRef poutPLAcno As Double, ByVal pTrnAmt As Decimal) As Decimal
      Dim objChgCalc As New bChargeCalc
      Try
         objChgCalc = New bChargeCalc
         GetInwdRetChg = objChgCalc.GetRunTimeChgForPatternSubPattern(pAcno, 10, pPattern, pSubPattern, poutPLAcno, pTrnAmt, pTrnAmt, 0, False, False, 0, 0, "", "", 0, False, 0, 0)
         objChgCalc = Nothing
      Catch ex As Exception
         Throw basGen.LANVOVEXError(ex, "GetInwdRetChg", g_modName)
      End Try
   End Function

   Private Function MarkUsedAmountInDisbSchd() As Boolean
      Dim objDisbSchd As New bDisbursementSchedule
      Try
         objDisbSchd = New bDisbursementSchedule
         ' Records the current transaction's Amount as used in the disbursement schedule, keyed by
         ' the loaded AcNo and TrnDate. The current record must be loaded first.
         MarkUsedAmountInDisbSchd = objDisbSchd.UpdateUsedAmountInSchd(CLng(AcNo), CDate(TrnDate), Amount)
         objDisbSchd = Nothing
      Catch ex As Exception
         Throw basGen.LANVOVEXError(ex, "MarkUsedAmountInDisbSchd", g_modName)
      End Try
   End Function

   ''' <summary>
   ''' Hands the reversal to bDisbursementSchedule and always returns Nothing. The result carries no
   ''' status for the caller to test.
   ''' </summary>
   Private Function ReverseDisbEffectsInSchd(ByVal dblAcNo As Long, ByVal crRevAmt As Decimal) As Object
      Dim objDisbSchd As New bDisbursementSchedule
      Try
         objDisbSchd = New bDisbursementSchedule
         objDisbSchd.ReverseDisbAmountInSchd(dblAcNo, crRevAmt)
         objDisbSchd = Nothing
      Catch ex As Exception
         Throw basGen.LANVOVEXError(ex, "ReverseDisbEffectsInSchd", g_modName)
      End Try
      Return Nothing
   End Function

   ''' <summary>
   ''' Returns Nothing, not an empty table, when the data layer finds no candidate rows. Callers
   ''' must test for Nothing before reading rows.
   ''' </summary>
   Public Function GetListForTrnCorrection_Deletion(ByVal iInd As Short, ByVal pBranchId As Integer, ByVal pSelOption As Short, ByVal pFromNode As Integer, ByVal pToNode As Integer, ByVal pFromRecNo As Integer, ByVal pToRecNo As Integer, ByVal pFromAmt As Decimal, ByVal pToAmt As Decimal, Optional ByVal pOnlyNonTD As Boolean = False) As DataTable
      Dim objDaily As New dDailytransactions
      Dim dtList As New DataTable
      Try
         objDaily = New dDailytransactions
         dtList = objDaily.GetListForTrnCorrection_Deletion(iInd, pBranchId, pSelOption, pFromNode, pToNode, pFromRecNo, pToRecNo, pFromAmt, pToAmt, pOnlyNonTD)
         If dtList.Rows.Count <> 0 Then
            Return dtList
         End If
         Return Nothing
      Catch ex As Exception
         Throw basGen.LANVOVEXError(ex, "GetListForTrnCorrection_Deletion", g_modName)
      End Try
   End Function

   ''' <summary>
   ''' Undoes a loan voucher against the account's loan details. It returns True only after both the
   ''' loan record and the loan-transaction record are saved. A missing account (Trn0401), a missing
   ''' loan-transaction row (Trn0418) or a failed save (Trn0417) sets ErrorStr and returns False.
   ''' </summary>
   Private Function DeleteLoanTransaction() As Boolean
      Dim blnRet As Boolean
      Dim objDisbSchd As bDisbursementSchedule
      Dim objTrnLoan As New bTrnLoanDetails
      Try
         objTrnLoan = New bTrnLoanDetails
         objDisbSchd = New bDisbursementSchedule
         If myAccount Is Nothing Then
            myAccount = New bAccounts
         End If
         If myAccount.GetRecord(AcNo, Nothing, 0, 0, True, True) Then
            With objTrnLoan
               If .GetRecord(TrnDate, TrnAuto, BranchCode) Then
                  ' Status 1 is set on the loan-transaction row here but is written only at the
                  ' end. An early GoTo CleanUp therefore leaves that row unchanged.
                  .Status = 1
                  With myAccount.LoanDetails
                     If VoucherType = Enums.EnumClass.VoucherTypesEnum.LoanRecovery Then
                        ' A recovery is reversed by subtracting the recovered principal, charges,
                        ' interest and penal interest that were stored with this transaction.
                        .RecPrinciple = .RecPrinciple - objTrnLoan.RecPrinciple
                        .RecCharges = .RecCharges - objTrnLoan.RecCharges
                        .RecInterest = .RecInterest - objTrnLoan.RecInterest
                        .RecPenal = .RecPenal - objTrnLoan.RecPenal
                        ' Int truncates, so only whole instalments are taken back. For example,
                        ' 2500 against an instalment of 1000 removes 2 paid instalments.
                        .PaidInstalment = .PaidInstalment - Int(Amount / .InstalmentAmount)
                        If Not SaveLoanDetails() Then GoTo CleanUp
                        ' The loan details are saved before the repayment and disbursement
                        ' schedules are unwound, so a failed save stops before either schedule
                        ' changes.
                        .UnMarkPaidDateInRepaySchd(AcNo, Amount, .InstalmentAmount)
                        objDisbSchd.ReverseUsedAmtInSchd(CLng(AcNo), CDate(TrnDate), Amount)
                     End If
                     If VoucherType = Enums.EnumClass.VoucherTypesEnum.LoanDisbursementVoucher Then
                        ' A disbursement reversal lowers the principal by the voucher amount. If
                        ' that brings it to zero, no disbursement remains and the last
                        ' disbursement date is cleared.
                        .Principle = .Principle - Amount
                        If .Principle = 0 Then
                           .LastDisbDate = DBNull.Value
                        End If
                        If Not SaveLoanDetails() Then GoTo CleanUp
                        blnRet = CBool(ReverseDisbEffectsInSchd(CLng(AcNo), Amount))
                     End If
                  End With
                  .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                  DeleteLoanTransaction = True
               Else
                  DeleteLoanTransaction = False
                  ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0418")
                  GoTo CleanUp
               End If
            End With
         Else
            DeleteLoanTransaction = False
            ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0401")
         End If
' Every exit path, including the GoTo jumps, passes through here to release the helper objects.
CleanUp:
         objTrnLoan = Nothing
         objDisbSchd = Nothing
      Catch ex As Exception
         Throw basGen.LANVOVEXError(ex, "DeleteLoanTransaction", g_modName)
      End Try
   End Function

   ' Saves the loan details; on failure sets ErrorStr to Trn0417 and returns False.
   Private Function SaveLoanDetails() As Boolean
      ' Saves the loan details held on myAccount, so myAccount must already hold the loaded
      ' account.
      If myAccount.LoanDetails.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then Return True
      ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0417")
      Return False
   End Function

   ''' <summary>
   ''' Undoes a recurring-deposit voucher on the deposit master of the account loaded into
   ''' myAccount.
   ''' </summary>
   Private Function DeleteRDTransactions() As Boolean
      Dim intPendingCount, intAuthCount As Integer
      Dim objDaily As New dDailytransactions
      Dim objPrevPaidDate As Object
      Try
         objDaily = New dDailytransactions
         If myAccount Is Nothing Then
            myAccount = New bAccounts
         End If
         If myAccount.GetRecord(AcNo, DepositNumber, 0, 0, True, True) Then
            With myAccount.DepositMaster
               If VoucherType = Enums.EnumClass.VoucherTypesEnum.RDOpening Then
                  ' An RD opening can be removed only when no other RD records hang off it.
                  ' Unauthorised and authorised records are counted separately, and each nonzero
                  ' count appends Trn0419.
                  intPendingCount = objDaily.GetCountofRDRecords(BranchCode, AcNo, TrnAuto, Enums.EnumClass.AuthoriseStatusEnum.Unauthorised)
                  If intPendingCount > 0 Then
                     DeleteRDTransactions = False
                     ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0419")
                  End If
                  intAuthCount = objDaily.GetCountofRDRecords(BranchCode, AcNo, TrnAuto, Enums.EnumClass.AuthoriseStatusEnum.Authorised)
                  If intAuthCount > 0 Then
                     DeleteRDTransactions = False
                     ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0419")
                  End If
                  ' The function exits with False before anything is saved if either count is
                  ' nonzero. Status 9 is set only when both counts are zero.
                  If intPendingCount > 0 Or intAuthCount > 0 Then Exit Function
                  .Status = 9
               ElseIf VoucherType = Enums.EnumClass.VoucherTypesEnum.RDInstallment Then
                  ' An instalment reversal lowers the deposit balance and the paid-instalment
                  ' count. The count uses the same truncation as loans, so 1500 against an
                  ' instalment of 500 removes 3.
                  .DepositAmount = .DepositAmount - Amount
                  .PaidInstallment = .PaidInstallment - Int(Amount / .InstallmentAmount)
                  ' The paid date is rolled back only when no authorised RD records remain. It is
                  ' replaced only if an earlier paid date exists, judged by a non-empty result.
                  If objDaily.GetCountofRDRecords(BranchCode, AcNo, TrnAuto, Enums.EnumClass.AuthoriseStatusEnum.Authorised) = 0 Then
                     objPrevPaidDate = objDaily.GetPreviousInstPaidDate(AcNo, DepositNumber, CDate(TrnDate))
                     If objPrevPaidDate <> "" Then
                        .InstallmentPaidDate = objPrevPaidDate
                     End If
                  End If
               End If
               ' The deposit master is saved and its result becomes the return value.
               DeleteRDTransactions = .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
            End With
         Else
            ' This message is a literal string, unlike the resource lookups used elsewhere.
            DeleteRDTransactions = False
            ErrorStr = "RD A/c not found"
         End If
         objDaily = Nothing
      Catch ex As Exception
         Throw basGen.LANVOVEXError(ex, "DeleteRDTransactions", g_modName)
      End Try
   End Function

   ''' <summary>
   ''' Returns False when the record is not found or any check fails. Otherwise it returns the
   ''' result of saving the flagged entry or of marking related entries.
   ''' </summary>
   Public Function MarkForDeletion(ByVal pBranchId As Integer, ByVal pTrnDate As Object, ByVal pRecordNo As Integer, ByVal pDelSpr As Integer, ByVal pDelNode As Integer) As Boolean
      Dim blnRet As Boolean
      Dim objDaily As New dDailytransactions
      Try
         objDaily = New dDailytransactions
         If GetRecord(pBranchId, pTrnDate, pRecordNo, Nothing, Nothing) Then
            ' The correction authoriser is set before validation because isValidForDeleteMarking
            ' compares this user's passing level with the supervisor's.
            CorrectionTime = Now
            CorrectionAuthoriser = pDelSpr
            CorrectionNode = CShort(pDelNode)
            If Not isValidForDeleteMarking() Then
               MarkForDeletion = False
               Exit Function
            End If
            Select Case CrDr
               ' For credit entries, only inter-branch vouchers get an extra check. Other credit
               ' vouchers go straight to the common marking below.
               Case Enums.EnumClass.TransactionNatureEnum.CashCredit, Enums.EnumClass.TransactionNatureEnum.ClearingCredit, Enums.EnumClass.TransactionNatureEnum.TransferCredit
                  Select Case VoucherType
                     Case Enums.EnumClass.VoucherTypesEnum.InterBranch
                        If Not IsValidForIBITDeletion() Then
                           MarkForDeletion = False
                           Exit Function
                        End If
                  End Select
               Case Enums.EnumClass.TransactionNatureEnum.CashDebit, Enums.EnumClass.TransactionNatureEnum.ClearingDebit, Enums.EnumClass.TransactionNatureEnum.TransferDebit
                  Select Case VoucherType
                     Case Enums.EnumClass.VoucherTypesEnum.LoanDisbursementVoucher
                        ' A disbursement cannot be deleted unless the amounts still recorded in
                        ' the schedule cover it (see IsDisbAmountAvail).
                        If Not IsDisbAmountAvail(CLng(AcNo), Amount) Then
                           ErrorStr += GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0220")
                           MarkForDeletion = False
                           Exit Function
                        End If
                     Case Enums.EnumClass.VoucherTypesEnum.InterBranch
                        If Not IsValidForIBITDeletion() Then
                           MarkForDeletion = False
                           Exit Function
                        End If
                     ' For term and recurring deposit vouchers, the main entry is flagged and
                     ' saved first. The related entries in the same TD batch are then marked, and
                     ' that second result alone becomes the return value.
                     Case Enums.EnumClass.VoucherTypesEnum.TDOpening, Enums.EnumClass.VoucherTypesEnum.Term_Deposit_Renewal, Enums.EnumClass.VoucherTypesEnum.TDInterestTransfer, Enums.EnumClass.VoucherTypesEnum.TDClosing, Enums.EnumClass.VoucherTypesEnum.RDClosure, Enums.EnumClass.VoucherTypesEnum.TDPrematureClosure
                        DeleteFlag = 1
                        FillRs()
                        blnRet = objDaily.InsertUpdateRecord(rsMain)
                        blnRet = MarkRelatedEntriesForDeletionForRD_TD(BranchCode, TrnDate, TDBatchNumber, pDelSpr, pDelNode, TrnAuto)
                        MarkForDeletion = blnRet
                        Exit Function
                  End Select
            End Select
            ' DeleteFlag is set before FillRs and the save of rsMain, so the flag change comes
            ' before the write.
            DeleteFlag = 1
            FillRs()
            MarkForDeletion = objDaily.InsertUpdateRecord(rsMain)
            ' When blnDelFromTrfBatch is False, related batch entries are also marked and their
            ' result replaces the save result. When it is True, only the save result is returned.
            If Not blnDelFromTrfBatch Then
               blnRet = MarkRelatedEntriesForDeletionForRD_TD(BranchCode, TrnDate, TDBatchNumber, pDelSpr, pDelNode, TrnAuto)
               MarkForDeletion = blnRet
               Exit Function
            End If
         End If
      Catch ex As Exception
         Throw basGen.LANVOVEXError(ex, "MarkForDeletion", g_modName)
      End Try
   End Function

   ''' <summary>
   ''' Starts as True and returns False on the first failed rule. The matching message and a "|"
   ''' separator are appended to ErrorStr.
   ''' </summary>
   Private Function isValidForDeleteMarking() As Boolean
      Dim intSprLevel As Short
      Dim intCorrLevel As Short = 0
      Dim objUser As New bUsers
      Try
         isValidForDeleteMarking = True
         objUser = New bUsers
         ' If either user is not found, that level stays 0. A missing corrector therefore never
         ' blocks, while a missing supervisor blocks any corrector whose level is above 0.
         If objUser.GetRecord(Supervisor) Then
            intSprLevel = objUser.PassingLevel
         End If
         If objUser.GetRecord(CorrectionAuthoriser) Then
            intCorrLevel = objUser.PassingLevel
         End If
         ' The corrector may not outrank the supervisor who passed the entry. For example,
         ' supervisor level 2 with corrector level 3 is rejected with Trn0421's sibling, Trn0420.
         If intCorrLevel > intSprLevel Then
            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0420") & "|"
            isValidForDeleteMarking = False
            Exit Function
         End If
         ' A demand draft or pay order whose instrument has a PrintStatus of 1 cannot be marked
         ' for deletion. AndAlso ensures RemitDetails is read only for these voucher types.
         If (VoucherType = Enums.EnumClass.VoucherTypesEnum.DemandDraft Or VoucherType = Enums.EnumClass.VoucherTypesEnum.PayOrder) AndAlso RemitDetails.PrintStatus = 1 Then
            ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0421") & "|"
            isValidForDeleteMarking = False
            Exit Function
         End If
         objUser = Nothing
      Catch ex As Exception
         Throw basGen.LANVOVEXError(ex, "isValidForDeleteMarking", g_modName)
      End Try
   End Function

   Private Function UpateTrnSplForOtherPay(ByVal pAuto As Integer) As Boolean
      Try
         With MySplTrnObj
            If .GetRecord(pAuto, TrnDate, BranchCode, Nothing) Then
            End If
         End With
      Catch ex As Exception
         Throw basGen.LANVOVEXError(ex, "UpateTrnSplForOtherPay", g_modName)
      End Try
   End Function

   ''' <summary>
   ''' Works on the scroll that holds the current debit. It sets the TDS credit entry's amount to
   ''' the other payment's TDS amount and, for a credit society, sets the bank-account entry to the
   ''' remaining net amount. Each edited entry is marked unauthorised and saved.
   ''' </summary>
   Private Function GetTaxVchNoAgainstOthPay() As Integer
      Dim decDrAmount As Decimal, decTaxAmount As Decimal
      Dim objDaily As dDailytransactions
      Dim dtTrn As New DataTable
      Try
         Dim intDrAuto, intScrollID, intTaxAuto, intBankAuto As Integer
         objDaily = New dDailytransactions
         ' The current record is read back from the data layer to get its ScrollID column.
         dtTrn = objDaily.GetRecord(BranchCode, CDate(TrnDate), TrnAuto, "", Nothing)
         If dtTrn IsNot Nothing AndAlso dtTrn.Rows.Count <> 0 Then
            intScrollID = CInt(dtTrn.Rows(0)("ScrollID"))
         End If
         ' The TDS leg is found by ScrollID, CrDr code 3 and the TransferVoucher type. Only the
         ' first matching row is used.
         dtTrn = objDaily.GetRecByScrollIdAndCrDr(ScrollID, BranchCode, 3, Enums.EnumClass.VoucherTypesEnum.TransferVoucher, Enums.EnumClass.ModuleTypesEnum.TDS)
         If dtTrn IsNot Nothing AndAlso dtTrn.Rows.Count <> 0 Then
            intTaxAuto = CInt(dtTrn.Rows(0)("Auto"))
            If IsValidForOthPay(True) Then
               ' The debit's auto number is kept so the object can be reloaded onto the debit
               ' after the tax entry is edited. OthPayDrAuto and OthPayCrAuto link the pair.
               intDrAuto = TrnAuto
               OthPayDrAuto = intDrAuto
               If GetRecord(BranchCode, TrnDate, intTaxAuto, Nothing, Nothing) Then
                  OthPayCrAuto = TrnAuto
                  Amount = OtherPayment.TDSAmount
                  decTaxAmount = Amount
                  Authorised = 0
                  Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                  ' Reloading the debit restores it as the current record. Its Amount is taken as
                  ' the gross for the bank-leg calculation below.
                  GetRecord(BranchCode, TrnDate, intDrAuto, Nothing, Nothing)
                  decDrAmount = Amount
               End If
            End If
         End If
         ' Only credit societies also reprice the bank-account leg of the same scroll.
         If _BankNature = Enums.EnumClass.BankNatureEnum.CreditSociety Then
            dtTrn = objDaily.GetRecByScrollIdAndCrDr(ScrollID, BranchCode, 3, Enums.EnumClass.VoucherTypesEnum.TransferVoucher, Enums.EnumClass.ModuleTypesEnum.BankAccount)
            If dtTrn IsNot Nothing AndAlso dtTrn.Rows.Count <> 0 Then
               intBankAuto = CInt(dtTrn.Rows(0)("Auto"))
               intDrAuto = TrnAuto
               If GetRecord(BranchCode, TrnDate, intBankAuto, Nothing, Nothing) Then
                  ' The bank leg gets the gross debit less the tax. For example, a debit of 10000
                  ' with TDS of 1000 posts 9000. If the TDS step did not run, both figures are
                  ' still 0.
                  Amount = decDrAmount - decTaxAmount
                  Authorised = 0
                  Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                  ' Ends by reloading the debit, so the caller finds the object on the same entry
                  ' it started with.
                  GetRecord(BranchCode, TrnDate, intDrAuto, Nothing, Nothing)
               End If
            End If
         End If
      Catch ex As Exception
         Throw basGen.LANVOVEXError(ex, "GetTaxVchNoAgainstOthPay", g_modName)
      Finally
         objDaily = Nothing
         dtTrn = Nothing
      End Try
   End Function
End Class
