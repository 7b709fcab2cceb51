' Works out the inward bill return charge for a debit account. When both a positive charge and a
' charge account come back, it posts the charge as an authorised, system-generated clearing
' voucher pair: a debit on the given account and a matching credit on the charge account. Both
' rows come from one transaction object, so the credit row reuses every field set for the debit
' except account and nature.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Data
Imports Solroza.Banking.CBS.CBSCache
Partial Public Class bibc
    Inherits BusinessCommon
    Private Sub GenerateIBCReturnCharges(ByVal pDebitAcNo As Long, ByVal pWorkingDate As Date)
        ' to generate inward bill returns charges & vouchers
        Dim aChargeCalc As bChargeCalc
        Dim aDailyTransaction As bDailyTransactions
        Dim lCharge As Decimal
        Dim OutAcno As Double
        Dim lBillAmount As Decimal
        ' Define dummy variable for Service tax cal
        Dim OutUserAcName As String = "", OutSUserAcName As String = ""
        Dim OutScrollID As Integer, OutTDTBatchNumber As Integer
        Try
            aChargeCalc = New bChargeCalc
            ' Charge type 81, together with the class-level PatternNo and subpatternno, picks the
            ' charge rule. OutAcno is later used as the account to credit.
            lCharge = aChargeCalc.GetRunTimeChgForPatternSubPattern(pDebitAcNo, 81, PatternNo, subpatternno, _
                        OutAcno, ChargesAmt, billamount, 0, False, False, 0.0, lBillAmount, OutUserAcName, _
                        OutSUserAcName, 0D, False, 0, 0D)
            ' The test uses the class-level ChargesAmt, not the returned lCharge.
            If ChargesAmt > 0 And OutAcno > 0 Then
                aDailyTransaction = New bDailyTransactions
                With aDailyTransaction
                    .AcNo = pDebitAcNo
                    .CrDr = EnumClass.TransactionNatureEnum.Debit
                    .TrnDate = pWorkingDate
                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.enmCA
                    .VoucherType = EnumClass.VoucherTypesEnum.PaymentVoucher
                    .TrnType = 3 'For non installment transaction
                    .Amount = ChargesAmt
                    .Particulars = "Inward Bills Return Charges " & ibcnumber
                    .OperatorID = Operator_Renamed
                    .Supervisor = Operator_Renamed
                    .ChequeNumber = 0
                    .ChequeDate = pWorkingDate
                    .Authorised = 1
                    .TrnProcessType = EnumClass.TransProcessEnum.ClearingTransaction
                    .DenominationFlag = 1
                    .SystemGenerated = 1
                    .BranchCode = BranchCode
                    ' Nothing here assigns these two variables, so both rows carry zero.
                    .ScrollID = OutScrollID
                    .TDBatchNumber = OutTDTBatchNumber
                    ' A non-positive debit account skips the debit row, but the credit row below
                    ' is still inserted.
                    If pDebitAcNo > 0 Then .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    .AcNo = OutAcno
                    .CrDr = EnumClass.TransactionNatureEnum.Credit
                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                End With
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GenerateChargesVouchers", g_modName)
        End Try

    End Sub
End Class
