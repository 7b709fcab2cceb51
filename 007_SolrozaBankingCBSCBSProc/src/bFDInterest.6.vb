' Posts term-deposit interest to general-ledger accounts as system-generated, authorised transfer
' vouchers during day-end processing. One private function picks the ledger account from the
' account-type settings in objAcType: interest paid, interest payable or tax payable. It fills a
' single transaction record and inserts it through the daily-transactions data layer. When called
' from the apply program, it reuses that same record to insert a second, aggregate entry. It
' depends on class state set elsewhere, such as PartyEffect, WorkingDate, the scroll and batch
' numbers, the node id, the operator, the current deposit and the from/to range fields.
Imports System.Data.SqlClient
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports Enums = Solroza.Banking.CBS.Enums
Imports DataFactory = Solroza.Banking.CBS.CBSData
Imports Common = Solroza.Banking.CBS.CBSProc.BusinessCommon
Imports System.Transactions
Partial Public Class bFDInterest
    Inherits Common
#Region "constants"
#End Region
#Region "Public Variables"
#End Region
#Region "private variables"
#End Region
#Region "Private Functions"
    ''' <summary>
    ''' pGLPLAcNoFor selects the ledger: 1 is interest paid, 2 is interest payable and 3 is tax
    ''' payable. The result is True only when the first insert succeeds and, on the apply-program
    ''' path, the second insert also succeeds.
    ''' </summary>
    Private Function PostForCummPaidApplyNew(ByVal pAcNo As Double, ByVal pCurAmt As Decimal, ByVal pBrCode As Integer, ByVal pCrDr As Short, ByVal pGLPLAcNoFor As Short, Optional ByVal pTDSPct As Single = 0.0, Optional ByVal pIsFromApplyPrg As Boolean = False, Optional ByVal strCurrencyCode As String = "") As Boolean
        Try
            Dim objDailyTrans As bDailyTransactions
            Dim oTrans As DataFactory.dTransactions
            Dim lIntPaid As Double
            Dim lIntPayable, lTDSAcNo, lIntPLAcNo As Double
            objDailyTrans = New bDailyTransactions()
            ' Leaving here posts nothing, and the function returns its default value, False.
            If PartyEffect = False Then
                Exit Function
            End If
            objDailyTrans = New bDailyTransactions()

            lTDSAcNo = objAcType.TDSPayableGLAccount
            lIntPaid = objAcType.InterestPaidAccount
            lIntPayable = objAcType.InterestPayableAccount
            lIntPLAcNo = objAcType.GLAccountNumber
            ' A zero amount posts nothing and returns False; negative amounts go on and are
            ' treated as reversals below.
            If pCurAmt = 0 Then
                Exit Function
            End If
            oTrans = New DataFactory.dTransactions

            With oTrans
                .dlyTrnType = Enums.EnumClass.TransTypeEnum.effect
                ' Any other value of pGLPLAcNoFor leaves the account and narration unset on the
                ' new record.
                If pGLPLAcNoFor = 1 Then
                    .dlyAcno = lIntPaid
                    .Acno = lIntPaid
                    ' The day-begin narration names only the start account and deposit; otherwise
                    ' both ends of the range are appended.
                    If vblnIsCalledFromDayBegin = True Then
                        .dlyParticulars = " Interest Paid for AcNo :" & mvarFromAc & "/" & mvarFromDeposit & " Day-Begin"
                    Else
                        .dlyParticulars = " Interest Paid from AcNo :" & mvarFromAc & "/" & mvarFromDeposit & mvarToAc & "/" & mvarToDeposit
                    End If
                ElseIf pGLPLAcNoFor = 2 Then
                    .dlyAcno = lIntPayable
                    .Acno = lIntPayable
                    .dlyParticulars = " Interest Payable for AcNo :" & pAcNo & "/" & objDeposit.DepositNumber & " from Paid Ac "
                ElseIf pGLPLAcNoFor = 3 Then
                    .dlyAcno = lTDSAcNo
                    .Acno = lTDSAcNo
                    .dlyParticulars = " Tax Receivable for AcNo :" & objDeposit.Acno & "/" & objDeposit.DepositNumber & "Cr.To Ac" & pAcNo & " Tax Rt." & pTDSPct
                End If
                .dlyCrDr = pCrDr
                .dlyDepositNumber = 0
                .dlyTrnDate = WorkingDate
                .dlyChequeDate = .dlyTrnDate
                .dlyValueDate = .dlyTrnDate
                ' The amount is stored unsigned, so direction is carried only by the credit/debit
                ' flag.
                .Amount = Abs(pCurAmt)
                .dlyTrnAmount = Abs(pCurAmt)
                ' A negative amount flips the flag. For example, pCurAmt -250 with pCrDr Cleared
                ' posts 250 flagged effect with a reversal narration. Any other pCrDr keeps its
                ' flag and its original narration.
                If pCurAmt < 0 Then
                    If pCrDr = Enums.EnumClass.TransTypeEnum.Cleared Then
                        .dlyParticulars = " Interest Paid Reversed for AcNo :" & mvarFromAc & "/" & mvarFromDeposit
                        .dlyCrDr = Enums.EnumClass.TransTypeEnum.effect
                    ElseIf pCrDr = Enums.EnumClass.TransTypeEnum.effect Then
                        .dlyParticulars = " Interest Paid Reversed for AcNo :" & mvarFromAc & "/" & mvarFromDeposit
                        .dlyCrDr = Enums.EnumClass.TransTypeEnum.Cleared
                    End If
                End If
                .dlyVoucherType = Enums.EnumClass.VoucherTypesEnum.TransferVoucher
                .dlyVoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.TermDepositModule
                .dlyOperator = Operator_Renamed
                .dlySupervisor = .dlyOperator
                .dlyAuthorised = Enums.EnumClass.AuthorisationTypeEnum.Authorised
                .dlyBranchCode = pBrCode
                .BranchCode = pBrCode
                .dlySystemGenerated = Enums.EnumClass.BooleanEnum.TrueValue
                .dlyDenominationFlag = Enums.EnumClass.BooleanEnum.TrueValue
                .dlyChequeDate = .dlyTrnDate
                .dlyTrnProcessType = Enums.EnumClass.TransProcessEnum.DayEndProcess
                .dlyTrnType = Enums.EnumClass.ModuleTypesEnum.Advances
                ' Only a nonzero scroll id is copied onto the record.
                If vlngDailyScrollId Then
                    .dlyScrollID = vlngDailyScrollId
                End If
                ' The class-level batch number is seeded from the record only while it is still
                ' zero, so later postings in the run keep that first value.
                If vlngTDBatchNumber = 0 Then
                    vlngTDBatchNumber = .dlyTDBatchNo
                End If
                .dlyEntryNode = mvarNodeid
                .dlyAuthoNode = mvarNodeid
                .EntryNode = mvarNodeid
                .dlyCurrencyCode = strCurrencyCode
                .CurrencyCode = strCurrencyCode
                ' The currency fields mirror the local amount at rate 1, so no conversion is
                ' applied.
                .CurrencyAmount = .dlyTrnAmount
                .CurrencyRate = 1
                .dlyCurrencyAmt = .dlyTrnAmount
                .dlyCurrencyRate = 1
                Dim objDailyTransDB As DataFactory.dDailytransactions
                objDailyTransDB = New DataFactory.dDailytransactions
                ' The result is set to True before the second posting, so the early exit below
                ' still reports success.
                If objDailyTransDB.Proc_InsertTrans_SP(oTrans, 0, Nothing) Then
                    PostForCummPaidApplyNew = True
                    ' The second entry reuses the same oTrans. Fields not reassigned here, such as
                    ' branch, voucher type and authorisation, carry over from the first posting.
                    If pIsFromApplyPrg = True Then
                        .dlyTrnType = Enums.EnumClass.ModuleTypesEnum.Advances
                        ' The tax account is the default target. For pGLPLAcNoFor 1 it is replaced
                        ' by the payable account. If the payable account equals the account type's
                        ' GL account, no second entry is made and the function returns True.
                        .Acno = lTDSAcNo : .dlyAcno = lTDSAcNo
                        If pGLPLAcNoFor = 1 Then
                            .Acno = lIntPayable : .dlyAcno = lIntPayable
                            If lIntPayable = lIntPLAcNo Then
                                Exit Function
                            End If
                        End If
                        ' The aggregate entry is always flagged effect, whatever pCrDr or the
                        ' amount's sign.
                        .dlyCrDr = Enums.EnumClass.TransTypeEnum.effect
                        .dlyParticulars = " Agg. Trsf. of Interest from AcNo. -  :" & lIntPaid & " for Branch " & pBrCode & " A/c Type : " & Me(objDeposit.Acno)
                        .dlyTrnProcessType = Enums.EnumClass.TransProcessEnum.DayEndProcess
                        If vlngDailyScrollId Then
                            .dlyScrollID = vlngDailyScrollId
                        End If
                        .EntryNode = mvarNodeid
                        .dlyEntryNode = mvarNodeid
                        .dlyAuthoNode = mvarNodeid
                        .dlyCurrencyCode = strCurrencyCode
                        .CurrencyCode = strCurrencyCode
                        .dlyChequeDate = .dlyTrnDate
                        .dlyValueDate = .dlyTrnDate
                        .Amount = Abs(pCurAmt)
                        .dlyTrnAmount = Abs(pCurAmt)
                        .CurrencyAmount = .dlyTrnAmount
                        .CurrencyRate = 1
                        .dlyCurrencyAmt = .dlyTrnAmount
                        .dlyCurrencyRate = 1
                        ' If the second insert fails, the result becomes False, but the first
                        ' entry has already been inserted.
                        If Not objDailyTransDB.Proc_InsertTrans_SP(oTrans, 0, Nothing) Then
                            PostForCummPaidApplyNew = False
                        End If
                    End If
                End If
            End With
            objDailyTrans = Nothing

        Catch ex As Exception
            ' Exceptions are wrapped with the module name and rethrown, so callers get an
            ' exception rather than False on error.
            Throw LANVOVEXError(ex, "PostForCummPaidApply", g_modName)
        End Try
    End Function
#End Region

End Class
