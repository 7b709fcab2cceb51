' Splits a repayment amount on a loan or cash-credit account across its dues in a fixed priority
' order, then shows the resulting shares in the class's vs fields. ShowExtraLoanDtl passes the
' account and amount to FillLoanRepaymentForBRISAREL. That function walks the dues as a waterfall
' and returns each head's share through ByRef arguments. ShowExtraLoanDtl then sums those shares
' into charges, penal, interest, NPA interest and principal. ClearViewStateForLoan zeroes the same
' five fields. Both allocation methods rethrow any error wrapped by LANVOVEXError with their own
' name.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports iCBSData.Clsdb2
Imports Namespace_MoneySoft_Enc_Dec
Imports Solroza.Banking.CBS.CBSConst
Imports System.Runtime.InteropServices

Partial Public Class bDepositBooking
    Inherits BusinessCommon


    ''' <summary>
    ''' Fills the five loan display fields from the allocation of pAmount. The account object is
    ''' passed on to the allocation, which may call ApplyDebitInterestTillDate on it.
    ''' </summary>
    Private Sub ShowExtraLoanDtl(ByRef pObjAccount As bAccounts, ByVal pAmount As Decimal, ByVal pWorkingDate As Date)
        Dim decDueXInt As Decimal
        Dim decDueInt As Decimal
        Dim decCurXint As Decimal
        Dim decCurInt As Decimal
        Dim decPenal As Decimal
        Dim decInterest As Decimal
        Dim decInsChg As Decimal
        Dim decOtherChg As Decimal
        Dim decAppChg As Decimal
        Dim decRecPrinciple As Decimal
        Dim decVoucherAmt As Decimal
        Try
            decVoucherAmt = pAmount
            If pObjAccount.BaseType = BaseTypeEnum.LoanAccounts Then
                ' For loan accounts this starts as outstanding principal, due minus received. It
                ' keeps that value only if the allocation call throws, because a successful
                ' allocation overwrites it. Cash-credit accounts leave it untouched here.
                vsPrincipal3 = pObjAccount.LoanDetails.DuePrinciple - pObjAccount.LoanDetails.RecPrinciple
            ElseIf pObjAccount.BaseType = BaseTypeEnum.CashCredit Then
            End If
            ' Arguments bind by position, so vsPenal3 receives the overdue and current extra
            ' interest allocations, vsInterest3 the overdue and current interest allocations,
            ' vsCharges3 the insurance and other charge allocations and vsReceivableNPAInt the
            ' NPA interest allocation. The trailing literals fill the optional ByRef slots, so the
            ' reversible interest and appraisal allocations are not read back here.
            Me.FillLoanRepaymentForBRISAREL(pObjAccount.AcNo, decVoucherAmt, pObjAccount, decDueXInt, decDueInt, decInsChg, decOtherChg, decCurXint, decCurInt, decPenal, decInterest, decAppChg, decRecPrinciple, "", pWorkingDate, 0, 0, 0)
            vsCharges3 = decInsChg + decOtherChg
            vsPenal3 = decCurXint + decPenal
            vsInterest3 = decCurInt + decInterest
            vsReceivableNPAInt = decAppChg
            ' The principal shown is whatever is left of pAmount after every other head has taken
            ' its share.
            vsPrincipal3 = decRecPrinciple
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowExtraLoanDtl", g_modName)
        End Try
    End Sub


    '***************************************************************************************************************
    '* Function :- FillLoanRepaymentForBRISAREL
    '***************************************************************************************************************
    '* Purpose : Allocate  the payment in various sequence.
    '* Accepts:
    '*                 Expects account object & payin voucher amount.
    '*                 Will return dues calculated till the date.
    '*                 Will return allocation based on sequence & payment amount.
    '***************************************************************************************************************
    Private Function FillLoanRepaymentForBRISAREL(ByVal dblAcno As Double, ByVal decVoucherAmount As Decimal, ByVal pObjAccount As bAccounts, ByRef decDueExtraCurrInt As Decimal, ByRef decDueCurrInt As Decimal, ByRef decRecInsuChg As Decimal, ByRef decRecOthChg As Decimal, ByRef decRecExtraInt As Decimal, ByRef decRecInt As Decimal, ByRef decRecExtraCurInt As Decimal, ByRef decRecCurInt As Decimal, ByRef decRecNPAInt As Decimal, ByRef decRecPrincipal As Decimal, ByRef strError As String, ByRef pWorkingDate As Date, Optional ByRef decRecRevInt As Decimal = 0, Optional ByRef decRecAprisalchg As Decimal = 0, Optional ByRef decReceivedLoanRebat As Decimal = 0) As Boolean
        'Adjustment on due
        Dim decInsuChg As Decimal, decNPAInt As Decimal, decOthChg As Decimal, decExtraInt As Decimal
        Dim decInt As Decimal, decExtraCurInt As Decimal, decCurInt As Decimal, decPrincipal As Decimal
        Dim decRevInt As Decimal
        Dim decVoucherAmt As Decimal
        Dim decAppChgs As Decimal
        Try
            decVoucherAmt = 0

            ' Overdue heads are read from the account master here. The voucher is applied to them
            ' in the order of the blocks below, not in the order they are read.
            decInsuChg = pObjAccount.AccountMaster.InsuranceChg   'Current insurance
            decNPAInt = pObjAccount.AccountMaster.NPAInterest
            decOthChg = pObjAccount.AccountMaster.UnrecoverCharg
            decExtraInt = pObjAccount.AccountMaster.PenalInterestInd7
            decInt = pObjAccount.AccountMaster.InterestInd7
            decRevInt = pObjAccount.AccountMaster.RevInterestInd7
            '-------------------------------------
            'Get the dues
            'Calculate the additional dues to date.
            '-------------------------------------
            If GetBankNature() = BankNatureEnum.ID_BANK_PACKS Then
                ' Application charges are only due when GetBankNature reports ID_BANK_PACKS.
                ' Concatenation lets a null field reach Val, which yields 0 for a null or
                ' non-numeric value. For other banks this head stays 0 and takes nothing.
                decAppChgs = Val(pObjAccount.AccountMaster.BCIssueCharges & "")
            End If

            If pObjAccount.BaseType = BaseTypeEnum.LoanAccounts Then
                decPrincipal = pObjAccount.LoanDetails.DuePrinciple - pObjAccount.LoanDetails.RecPrinciple
            ElseIf pObjAccount.BaseType = BaseTypeEnum.CashCredit Then
                decPrincipal = pObjAccount.AccountMaster.ClearBalance
            End If

            '-------------------------------------
            'Amount to be repayment
            '-------------------------------------
            decVoucherAmt = decVoucherAmount

            '-------------------------------------
            'Update revable interest
            '-------------------------------------

            If decRevInt > decVoucherAmt Then
                decRevInt = decVoucherAmt
                decVoucherAmt = 0
            Else
                decVoucherAmt = decVoucherAmt - decRevInt
            End If

            decRecRevInt = decRevInt

            '-------------------------------------
            'Update othercharges
            '-------------------------------------

            If decOthChg > decVoucherAmt Then
                decOthChg = decVoucherAmt
                decVoucherAmt = 0
            Else
                decVoucherAmt = decVoucherAmt - decOthChg
            End If

            decRecOthChg = decOthChg

            '-------------------------------------
            'Update insurance charges
            '-------------------------------------

            If decInsuChg > decVoucherAmt Then
                decInsuChg = decVoucherAmt
                decVoucherAmt = 0
            Else
                decVoucherAmt = decVoucherAmt - decInsuChg
            End If

            decRecInsuChg = decInsuChg

            '-------------------------------------
            'Update applicational charges
            '-------------------------------------

            If decAppChgs > decVoucherAmt Then
                decAppChgs = decVoucherAmt
                decVoucherAmt = 0
            Else
                decVoucherAmt = decVoucherAmt - decAppChgs
            End If

            decRecAprisalchg = decAppChgs

            '-------------------------------------
            'Update Extra interest
            '-------------------------------------

            If decExtraInt > decVoucherAmt Then
                decExtraInt = decVoucherAmt
                decVoucherAmt = 0
            Else
                decVoucherAmt = decVoucherAmt - decExtraInt
            End If

            decRecExtraInt = decExtraInt
            '-------------------------------------
            'Update DB cr interest
            '-------------------------------------

            If decInt > decVoucherAmt Then
                decInt = decVoucherAmt
                decVoucherAmt = 0
            Else
                decVoucherAmt = decVoucherAmt - decInt
            End If

            decRecInt = decInt

            '-------------------------------------
            'Get calculated dues for extra current interest, current interest
            '-------------------------------------
            If pObjAccount.AccountType.BaseType = BaseTypeEnum.LoanAccounts Then
                ' Interest up to pWorkingDate is computed only when interest applies at
                ' transaction and money is still left. For loan accounts, EMI-based interest
                ' qualifies only with equal installments. Otherwise the current heads keep their
                ' zero starting values.
                If pObjAccount.AccountType.ApplyIntAtTran = 1 And decVoucherAmt > 0 And (pObjAccount.AccountType.IntOnEMIBasis = 0 Or (pObjAccount.AccountType.IntOnEMIBasis = 1 And pObjAccount.LoanDetails.InstallmentType = InstallmentTypeEnum.EqualInstallment)) Then
                    ' The values left in decCurInt and decExtraCurInt after this call become the
                    ' current dues reported and allocated below.
                    pObjAccount.ApplyDebitInterestTillDate(pObjAccount.AcNo, pObjAccount.BaseType, pWorkingDate, decCurInt, decExtraCurInt, 0, 0, False)
                    decDueExtraCurrInt = decExtraCurInt
                    decDueCurrInt = decCurInt
                End If
            Else
                ' Non-loan types, such as cash credit, are gated only by ApplyIntAtTran and a
                ' remaining amount.
                If pObjAccount.AccountType.ApplyIntAtTran = 1 And decVoucherAmt > 0 Then
                    pObjAccount.ApplyDebitInterestTillDate(pObjAccount.AcNo, pObjAccount.BaseType, pWorkingDate, decCurInt, decExtraCurInt, 0, 0, False)
                    decDueExtraCurrInt = decExtraCurInt
                    decDueCurrInt = decCurInt
                End If
            End If
            ' For ID_BANK_NORTH_EAST_SMALL_FINANCE, the current heads are taken from the dues
            ' arguments. When accrual was skipped, those hold whatever the caller passed in, so
            ' the caller's figures get allocated. When accrual ran, both already match.
            If GetBankNature() = BankNatureEnum.ID_BANK_NORTH_EAST_SMALL_FINANCE = True Then
                decExtraCurInt = decDueExtraCurrInt
                decCurInt = decDueCurrInt
            End If
            ' The current dues used for allocation are always written back. For other banks with
            ' accrual skipped, the caller therefore receives 0.
            decDueExtraCurrInt = decExtraCurInt
            decDueCurrInt = decCurInt
            '-------------------------------------
            'Update Extra current interest
            '-------------------------------------

            If decExtraCurInt > decVoucherAmt Then
                decExtraCurInt = decVoucherAmt
                decVoucherAmt = 0
            Else
                decVoucherAmt = decVoucherAmt - decExtraCurInt
            End If

            decRecExtraCurInt = decExtraCurInt

            '-------------------------------------
            'Update current interest
            '-------------------------------------

            If decCurInt > decVoucherAmt Then
                decCurInt = decVoucherAmt
                decVoucherAmt = 0
            Else
                decVoucherAmt = decVoucherAmt - decCurInt
            End If

            decRecCurInt = decCurInt

            '-------------------------------------
            'Update NPAInt
            '-------------------------------------

            If decNPAInt > decVoucherAmt Then
                decNPAInt = decVoucherAmt
                decVoucherAmt = 0
            Else
                decVoucherAmt = decVoucherAmt - decNPAInt
            End If

            ' After this head, the remainder goes unchanged into the principal share, even when it
            ' is 0. A voucher larger than all dues puts the whole excess into decRecPrincipal.
            decRecNPAInt = decNPAInt

            '-------------------------------------
            'Update principal
            '-------------------------------------
            decRecPrincipal = decVoucherAmt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLoanRepaymentForBRISAREL", g_modName)
        Finally

        End Try

    End Function


    ''' <summary>
    ''' Resets every field ShowExtraLoanDtl sets, including vsPrincipal3, which it may leave at
    ''' outstanding principal if allocation throws.
    ''' </summary>
    Private Sub ClearViewStateForLoan()
        vsCharges3 = 0
        vsPenal3 = 0
        vsInterest3 = 0
        vsPrincipal3 = 0
        vsReceivableNPAInt = 0
    End Sub

End Class
