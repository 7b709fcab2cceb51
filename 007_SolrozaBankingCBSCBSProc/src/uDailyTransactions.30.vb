' Applies the effect of an authorised special loan transaction to the loan's master record. The
' loan row is read through dLoanDetails, and the special transaction's Particulars are fetched
' through bTrnSpl and split into fields. The voucher type then decides which due, received or
' principal columns change and which repayment or disbursement schedule is updated. A
' TrnLoanDetails entry is written, or an earlier one is marked, through dDailytransactions, and
' the edited row is saved once at the end. The class fields mvarAcNo, mvarTrnType,
' mvarVoucherType, mvarCrDr, mvarAmount, mvarTrnDate, mvarAuto, mvarBranchCode and the mvarLoanRec
' amounts must be set before the call.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports System.Data.SqlClient
Imports iCBSBusiness.bCommon
Imports iCBSBusiness.BasGeneral
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSData.dDailytransactions
Imports Solroza.Banking.CBS.Common
Imports System.Math

Partial Public Class uDailyTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns False when no loan row exists or when the final save reports failure. Returns True
    ''' without saving anything when mvarTrnType is not 23 or when the special transaction record is
    ''' not found.
    ''' </summary>
    Private Function UpdateLoanRevTransactionsFromAutho() As Boolean
        Dim curTotChargesDue As Decimal
        Dim curTotInterestDue As Decimal
        Dim curTotPenalDue As Decimal
        Dim curTotCharges As Decimal
        Dim curTotInterestPayable As Decimal
        Dim curTotPenalPayable As Decimal
        Dim bResult As Boolean
        Dim curPrincipleInst As Decimal
        Dim curTotPrincPayable As Decimal
        Dim curTotPrincDue As Decimal
        ' DimNotDeletedCtr and NotUsedAmt hold the due total and the received total compared when
        ' PaidInstalment is recounted.
        Dim DimNotDeletedCtr As Decimal
        Dim NotUsedAmt As Decimal
        Dim intTypeOfInstal As Short
        Dim intInstalmentCount As Integer
        Dim objDisbSchd As New bDisbursementSchedule
        Dim objLoanDB As New dLoanDetails
        Dim rsTmp As DataTable
        Dim strParticulars As String
        Dim bSucceeded As Boolean
        Dim objRepaySchd As New bLoanRepaymentsSchedule
        ' Holds the split Particulars. Index 0 is a date and index 1 a number; together they
        ' identify the earlier entry to mark. Index 2 is the voucher amount, and indexes 3 to 6
        ' are the principal, charges, penal and interest amounts.
        Dim arrVoucherLines As Object
        rsTmp = New DataTable
        strParticulars = ""
        Try
            bSucceeded = True
            MySplTrnObj = New bTrnSpl
            objLoanDB = New dLoanDetails

            ' Every edit below goes to row 0 of this table and is persisted only by the single
            ' InsertUpdateRecord call.
            rsTmp = objLoanDB.GetRecord(mvarAcNo)

            If IsNothing(rsTmp) OrElse rsTmp.Rows.Count = 0 Then
                bSucceeded = False
                GoTo ExitPoint
            End If

            ' DBNull columns read as 0. A zero instalment amount skips schedule marking and the
            ' paid-instalment recount.
            curPrincipleInst = IIf(IsDBNull(rsTmp.Rows(0)("InstalmentAmount")), 0, rsTmp.Rows(0)("InstalmentAmount"))
            intTypeOfInstal = IIf(IsDBNull(rsTmp.Rows(0)("InstallmentType")), 0, rsTmp.Rows(0)("InstallmentType"))
            intInstalmentCount = IIf(IsDBNull(rsTmp.Rows(0)("DueInstalment")), 0, rsTmp.Rows(0)("DueInstalment"))

            ' Only transaction type 23 is processed. Any other type falls through with bSucceeded
            ' still True and nothing saved.
            If mvarTrnType = 23 Then
                If MySplTrnObj.GetRecord(mvarAuto, mvarTrnDate, mvarBranchCode) Then
                    objDisbSchd = New bDisbursementSchedule
                    objRepaySchd = New bLoanRepaymentsSchedule

                    ' Reuses the class-level objTrans if it already exists, so entries share that
                    ' instance.
                    If objTrans Is Nothing Then _
                        objTrans = New dDailytransactions

                    strParticulars = MySplTrnObj.Particulars

                    ' Chr(28) separates the fields. Val turns a field with no leading number into
                    ' 0.
                    arrVoucherLines = Split(strParticulars, Chr(28))

                    If mvarVoucherType = VoucherTypesEnum.LoanRepayConcession Or _
                        mvarVoucherType = VoucherTypesEnum.LoanRepayConcessionPenal Or _
                        mvarVoucherType = VoucherTypesEnum.LoanRepayConcessionCharges Then

                        If mvarVoucherType = VoucherTypesEnum.LoanRepayConcession Then        'Concession In Interest
                            ' An mvarCrDr below 4 reduces the due column by field 2, and any other
                            ' value increases it. Example: DueInterest 500, field 2 "120" and
                            ' mvarCrDr 1 give 380.
                            If mvarCrDr < 4 Then
                                rsTmp.Rows(0)("DueInterest") = IIf(IsDBNull(rsTmp.Rows(0)("DueInterest")), 0, rsTmp.Rows(0)("DueInterest")) - Val(arrVoucherLines(2))
                            Else
                                rsTmp.Rows(0)("DueInterest") = IIf(IsDBNull(rsTmp.Rows(0)("DueInterest")), 0, rsTmp.Rows(0)("DueInterest")) + Val(arrVoucherLines(2))
                            End If

                        ElseIf mvarVoucherType = VoucherTypesEnum.LoanRepayConcessionPenal Then        'Concession In Penal
                            If mvarCrDr < 4 Then
                                rsTmp.Rows(0)("DuePenal") = IIf(IsDBNull(rsTmp.Rows(0)("DuePenal")), 0, rsTmp.Rows(0)("DuePenal")) - Val(arrVoucherLines(2))
                            Else
                                rsTmp.Rows(0)("DuePenal") = IIf(IsDBNull(rsTmp.Rows(0)("DuePenal")), 0, rsTmp.Rows(0)("DuePenal")) + Val(arrVoucherLines(2))
                            End If

                        ElseIf mvarVoucherType = VoucherTypesEnum.LoanRepayConcessionCharges Then        'Concession In Charges
                            If mvarCrDr < 4 Then
                                rsTmp.Rows(0)("DueCharges") = IIf(IsDBNull(rsTmp.Rows(0)("DueCharges")), 0, rsTmp.Rows(0)("DueCharges")) - Val(arrVoucherLines(2))
                            Else
                                rsTmp.Rows(0)("DueCharges") = IIf(IsDBNull(rsTmp.Rows(0)("DueCharges")), 0, rsTmp.Rows(0)("DueCharges")) + Val(arrVoucherLines(2))
                            End If
                        End If
                        ' The same field-2 amount goes into one local total for the entry call.
                        ' Below 4 it fills the charges or payable argument, otherwise the matching
                        ' due argument; all other totals stay 0.
                        If mvarVoucherType = VoucherTypesEnum.LoanRepayConcessionCharges Then
                            If mvarCrDr < 4 Then
                                curTotCharges = Val(arrVoucherLines(2))
                            Else
                                curTotChargesDue = Val(arrVoucherLines(2))
                            End If

                        ElseIf mvarVoucherType = VoucherTypesEnum.LoanRepayConcessionPenal Then
                            If mvarCrDr < 4 Then
                                curTotPenalPayable = Val(arrVoucherLines(2))
                            Else
                                curTotPenalDue = Val(arrVoucherLines(2))
                            End If

                        Else
                            If mvarCrDr < 4 Then
                                curTotInterestPayable = Val(arrVoucherLines(2))
                            Else
                                curTotInterestDue = Val(arrVoucherLines(2))
                            End If
                        End If

                        ' The entry is written only when the BankShortName app setting,
                        ' upper-cased, equals this literal. A missing setting becomes an empty
                        ' string through & "", so ToUpper does not fail.
                        If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MIDETIA" Then
                            bResult = objTrans.MakeEntryInTrnLoanDetails(mvarBranchCode, mvarAcNo, mvarAmount, 0, 0, _
                                                                                   curTotCharges, curTotInterestPayable, curTotPenalPayable, 0, _
                                                                                   curTotInterestDue, curTotChargesDue, curTotPenalDue, _
                                                                                   0, mvarTrnDate, mvarAuto, TransProcessEnum.Authorisation)

                        End If
                        ' The earlier entry is marked whatever the setting is. CDate throws if
                        ' field 0 is not a date, and the Catch rethrows that exception wrapped.
                        bResult = objTrans.MarkTrnLoanDetailsStatus(CDate(arrVoucherLines(0)), Val(arrVoucherLines(1)), mvarBranchCode)

                    Else
                        If mvarVoucherType = VoucherTypesEnum.LoanRepayRev Then

                            With rsTmp

                                If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MIDETIA" Then

                                    ' Under this setting the sum of fields 3 to 6 is taken
                                    ' entirely off RecPrinciple, and the other received columns
                                    ' only have DBNull replaced with 0. Otherwise each field is
                                    ' subtracted from its own column.
                                    rsTmp.Rows(0)("RecPrinciple") = IIf(IsDBNull(rsTmp.Rows(0)("RecPrinciple")), 0, rsTmp.Rows(0)("RecPrinciple")) - (Val(arrVoucherLines(3)) + Val(arrVoucherLines(4)) + Val(arrVoucherLines(5)) + Val(arrVoucherLines(6)))
                                    rsTmp.Rows(0)("RecCharges") = IIf(IsDBNull(rsTmp.Rows(0)("RecCharges")), 0, rsTmp.Rows(0)("RecCharges"))
                                    rsTmp.Rows(0)("RecPenal") = IIf(IsDBNull(rsTmp.Rows(0)("RecPenal")), 0, rsTmp.Rows(0)("RecPenal"))
                                    rsTmp.Rows(0)("RecInterest") = IIf(IsDBNull(rsTmp.Rows(0)("RecInterest")), 0, rsTmp.Rows(0)("RecInterest"))
                                Else
                                    rsTmp.Rows(0)("RecPrinciple") = IIf(IsDBNull(rsTmp.Rows(0)("RecPrinciple")), 0, rsTmp.Rows(0)("RecPrinciple")) - Val(arrVoucherLines(3))
                                    rsTmp.Rows(0)("RecCharges") = IIf(IsDBNull(rsTmp.Rows(0)("RecCharges")), 0, rsTmp.Rows(0)("RecCharges")) - Val(arrVoucherLines(4))
                                    rsTmp.Rows(0)("RecPenal") = IIf(IsDBNull(rsTmp.Rows(0)("RecPenal")), 0, rsTmp.Rows(0)("RecPenal")) - Val(arrVoucherLines(5))
                                    rsTmp.Rows(0)("RecInterest") = IIf(IsDBNull(rsTmp.Rows(0)("RecInterest")), 0, rsTmp.Rows(0)("RecInterest")) - Val(arrVoucherLines(6))

                                End If
                                ' Schedule dates are unmarked only for a positive instalment
                                ' amount, using the full mvarAmount.
                                If curPrincipleInst > 0 Then
                                    objRepaySchd.UnMarkPaidDateByTrn(mvarAcNo, mvarAmount, curPrincipleInst)
                                End If

                                ' Reverses the disbursement schedule's used amount by the whole
                                ' mvarAmount for this account and date.
                                objDisbSchd.ReverseUsedAmtInSchd(mvarAcNo, mvarTrnDate, mvarAmount)
                            End With
                        Else        'Regular LoanRepayment
                            If mvarVoucherType = VoucherTypesEnum.LoanRepayment Then

                                With rsTmp
                                    ' The received columns grow by the amounts already split into
                                    ' the mvarLoanRec fields, not by values from Particulars.
                                    rsTmp.Rows(0)("RecPrinciple") = IIf(IsDBNull(rsTmp.Rows(0)("RecPrinciple")), 0, rsTmp.Rows(0)("RecPrinciple")) + mvarLoanRecPrinciple
                                    rsTmp.Rows(0)("RecCharges") = IIf(IsDBNull(rsTmp.Rows(0)("RecCharges")), 0, rsTmp.Rows(0)("RecCharges")) + mvarLoanRecCharges
                                    rsTmp.Rows(0)("RecPenal") = IIf(IsDBNull(rsTmp.Rows(0)("RecPenal")), 0, rsTmp.Rows(0)("RecPenal")) + mvarLoanRecPenal
                                    rsTmp.Rows(0)("RecInterest") = IIf(IsDBNull(rsTmp.Rows(0)("RecInterest")), 0, rsTmp.Rows(0)("RecInterest")) + mvarLoanRecInterest

                                    ' The penal portion is excluded from the amount that marks
                                    ' instalments paid. Marking is skipped when the penal portion
                                    ' exceeds the amount.
                                    If curPrincipleInst > 0 AndAlso mvarAmount - mvarLoanRecPenal >= 0 Then
                                        objRepaySchd.MarkPaidDateByTrn(mvarAcNo, mvarAmount - mvarLoanRecPenal, curPrincipleInst, mvarTrnDate, 0)
                                    End If

                                    objDisbSchd.UpdateUsedAmountInSchd(mvarAcNo, mvarTrnDate, mvarAmount)
                                End With

                            End If
                        End If

                        If mvarVoucherType = VoucherTypesEnum.LoanRepayment Or mvarVoucherType = VoucherTypesEnum.LoanRepayRev Then
                            ' Recounts PaidInstalment from the columns just changed; runs only for
                            ' repayments and their reversals with a non-zero instalment amount.
                            If curPrincipleInst <> 0 Then     'Update PaidInstalment
                                ' Instalment type 0 compares the total of all four due columns
                                ' with all four received columns. Any other type compares
                                ' principal only.
                                If intTypeOfInstal = 0 Then
                                    DimNotDeletedCtr = IIf(IsDBNull(rsTmp.Rows(0)("DuePrinciple")), 0, rsTmp.Rows(0)("DuePrinciple")) + IIf(IsDBNull(rsTmp.Rows(0)("DueInterest")), 0, rsTmp.Rows(0)("DueInterest")) + _
                                                                           IIf(IsDBNull(rsTmp.Rows(0)("DuePenal")), 0, rsTmp.Rows(0)("DuePenal")) + IIf(IsDBNull(rsTmp.Rows(0)("DueCharges")), 0, rsTmp.Rows(0)("DueCharges"))
                                    NotUsedAmt = IIf(IsDBNull(rsTmp.Rows(0)("RecPrinciple")), 0, rsTmp.Rows(0)("RecPrinciple")) + IIf(IsDBNull(rsTmp.Rows(0)("RecCharges")), 0, rsTmp.Rows(0)("RecCharges")) + _
                                                                           IIf(IsDBNull(rsTmp.Rows(0)("RecPenal")), 0, rsTmp.Rows(0)("RecPenal")) + IIf(IsDBNull(rsTmp.Rows(0)("RecInterest")), 0, rsTmp.Rows(0)("RecInterest"))
                                Else

                                    DimNotDeletedCtr = CDec(IIf(IsDBNull(rsTmp.Rows(0)("DuePrinciple")), 0, rsTmp.Rows(0)("DuePrinciple")))
                                    NotUsedAmt = CDec(IIf(IsDBNull(rsTmp.Rows(0)("RecPrinciple")), 0, rsTmp.Rows(0)("RecPrinciple")))

                                End If

                                ' Example: DueInstalment 10, due 5000, received 3000, instalment
                                ' 1000 gives 10 - Int(2) = 8. Received 3500 gives Int(1.5) = 1, so
                                ' 9. When received exceeds due, whole instalments are added
                                ' instead.
                                If DimNotDeletedCtr >= NotUsedAmt Then
                                    rsTmp.Rows(0)("PaidInstalment") = intInstalmentCount - Int((DimNotDeletedCtr - NotUsedAmt) / curPrincipleInst)
                                Else
                                    rsTmp.Rows(0)("PaidInstalment") = intInstalmentCount + Int((NotUsedAmt - DimNotDeletedCtr) / curPrincipleInst)
                                End If
                            End If
                        End If

                        ' A disbursement reversal lowers Principle by field 2 and undoes the
                        ' schedule effects for mvarAmount.
                        If mvarVoucherType = VoucherTypesEnum.LoanDisbursementReversal Then
                            With rsTmp
                                rsTmp.Rows(0)("Principle") = IIf(IsDBNull(rsTmp.Rows(0)("Principle")), 0, rsTmp.Rows(0)("Principle")) - Val(arrVoucherLines(2))
                            End With

                            'Reverse in Schedule
                            ReverseDisbEffectsInSchd(mvarAcNo, mvarAmount)

                        ElseIf mvarVoucherType = VoucherTypesEnum.LoanDisbursementVoucher Then
                            With rsTmp
                                rsTmp.Rows(0)("Principle") = IIf(IsDBNull(rsTmp.Rows(0)("Principle")), 0, rsTmp.Rows(0)("Principle")) + Val(arrVoucherLines(2))

                                ' A disbursement voucher raises Principle, records this date as
                                ' LastDisbDate and then updates the disbursement schedule.
                                rsTmp.Rows(0)("LastDisbDate") = mvarTrnDate
                            End With
                            UpdateDisbursementSchedule()

                        End If

                        ' Reset because only disbursement vouchers carry a principal payable.
                        ' Fields 3 to 6 are read for every non-concession voucher, so Particulars
                        ' needs at least seven fields; otherwise an index error is raised and
                        ' rethrown wrapped.
                        curTotPrincPayable = 0

                        If mvarVoucherType = VoucherTypesEnum.LoanDisbursementVoucher Then
                            curTotPrincPayable = Val(arrVoucherLines(2))
                        End If
                        curTotPrincDue = Val(arrVoucherLines(3))
                        curTotCharges = Val(arrVoucherLines(4))
                        curTotPenalPayable = Val(arrVoucherLines(5))
                        curTotInterestPayable = Val(arrVoucherLines(6))

                        ' Reversals mark the earlier entry. Under the bank setting they also write
                        ' an entry with the sum of fields 3 to 6 negated in the fifth argument,
                        ' where the repayment case passes mvarLoanRecPrinciple.
                        If mvarVoucherType = VoucherTypesEnum.LoanDisbursementReversal Or mvarVoucherType = VoucherTypesEnum.LoanRepayRev Then

                            bResult = objTrans.MarkTrnLoanDetailsStatus(CDate(arrVoucherLines(0)), Val(arrVoucherLines(1)), mvarBranchCode)
                            If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MIDETIA" Then
                                bResult = objTrans.MakeEntryInTrnLoanDetails(mvarBranchCode, mvarAcNo, mvarAmount, curTotPrincPayable, -(curTotPrincDue + curTotCharges + curTotInterestPayable + curTotPenalPayable), _
                                               0, 0, 0, 0, 0, 0, 0, 0, _
                                               mvarTrnDate, mvarAuto, TransProcessEnum.Authorisation)
                            End If

                        Else        'Repayment Case
                            ' Every other non-concession voucher type, including disbursement
                            ' vouchers, writes an entry with the mvarLoanRec amounts and the
                            ' principal payable.
                            bResult = objTrans.MakeEntryInTrnLoanDetails(mvarBranchCode, mvarAcNo, mvarAmount, curTotPrincPayable, mvarLoanRecPrinciple, mvarLoanRecCharges, _
                                                                              mvarLoanRecInterest, mvarLoanRecPenal, 0, 0, 0, 0, 0, mvarTrnDate, mvarAuto, _
                                                                              TransProcessEnum.Authorisation)

                        End If
                    End If

                    ' This single save persists all row edits, and its result becomes the
                    ' function's result.
                    bResult = objLoanDB.InsertUpdateRecord(rsTmp)
                    bSucceeded = bResult

                End If

            End If

            objDisbSchd = Nothing
            rsTmp = Nothing
            objRepaySchd = Nothing
            objLoanDB = Nothing

        Catch ex As Exception

            ' Exceptions are wrapped with the method name and g_modName and rethrown, so callers
            ' see failures as exceptions rather than False.
            Throw basGen.LANVOVEXError(ex, "UpdateLoanRevTransactionsFromAutho", g_modName)
        End Try

' Reached directly only when no loan row exists, skipping the cleanup and returning False.
ExitPoint:

        Return bSucceeded
    End Function

End Class
