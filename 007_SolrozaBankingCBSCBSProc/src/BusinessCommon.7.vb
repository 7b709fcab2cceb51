' Works out a loan repayment rebate and posts the system-generated daily transactions that move
' loan interest and charges between the loan account, an income or profit-and-loss GL, and payable
' and receivable GLs. CalculateCurrentRebat applies a chain of eligibility checks; the first one
' that fails returns 0. Only when all pass does it apply the rebate percentage to the interest
' received. subGenVoucher picks the narration from the bank nature and the interest indicator
' type. It then reuses one bDailyTransactions object for every leg, changing only the account,
' side, type and voucher type before each save. Each leg is written through sSaveDailyTrn, which
' stamps the authorisation fields and inserts only non-zero amounts.
Imports System.Data.SqlClient
Imports System.Configuration
Imports Configuration
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.SCBF
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Drawing.Printing

Partial Public Class BusinessCommon

#Region "Loan GL and IP voucher Generation"

    ''' <summary>
    ''' Returns the rebate on interest received in this payment, or 0 if any check fails. For
    ''' example, with pRecInt 400, pRecCurInt 100 and RebatePer 10, the result is Math.Round(500 *
    ''' 10 / 100, 2) = 50.00. The sum goes through CDbl and back to Decimal.
    ''' </summary>
    Private Function CalculateCurrentRebat(ByVal pObjLoanDet As bLoanDetails, ByVal pVoucherAmount As Decimal, ByVal pRecInt As Decimal, ByVal pRecCurInt As Decimal, ByVal pDueCurrInt As Decimal, ByVal pDueInt As Decimal, ByVal pRecPrinc As Decimal, ByVal pWorkingDate As Date) As Decimal
        Dim objLoanRepay As dLoanRepaymentsSchedule
        Dim dtLoanRepay As DataTable
        Dim dv As DataView
        Dim decRebatAmount As Decimal
        Dim objLoanRebatpara As bLoanRebatParameter

        Try
            ' A loan with a non-zero Overdue5, or with one or fewer paid instalments, gets no
            ' rebate. These early returns happen before dtLoanRepay and dv are assigned, which is
            ' why the Finally block checks both for Nothing.
            If pObjLoanDet.Overdue5 <> 0 Then
                Return 0
            Else
                If pObjLoanDet.PaidInstalment <= 1 Then
                    Return 0
                End If
            End If
            objLoanRepay = New dLoanRepaymentsSchedule
            dtLoanRepay = objLoanRepay.GetList(pObjLoanDet.Acno)

            If dtLoanRepay.Rows.Count = 0 Then
                Return 0
            End If
            dv = dtLoanRepay.DefaultView
            ' The date is formatted with the en-US culture, so the month abbreviation in the
            ' filter string is English whatever the thread culture is. Only instalments dated
            ' before the working date stay in the view.
            dv.RowFilter = "InstalmentDate<'" & pWorkingDate.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US")) & "'"
            If dv.Count > 0 Then
                ' The last row of the filtered view is treated as the latest past instalment. This
                ' holds only if GetList returns rows in instalment-date order. OrElse stops the
                ' date comparison from running when paymentdate is DBNull. An unpaid or late-paid
                ' instalment means no rebate.
                If IsDBNull(dv(dv.Count - 1)("paymentdate")) OrElse dv(dv.Count - 1)("paymentdate") > dv(dv.Count - 1)("InstalmentDate") Then
                    Return 0
                End If
            End If
            ' A positive voucher smaller than one instalment gets no rebate. A zero voucher skips
            ' this check.
            If pVoucherAmount > 0 And pVoucherAmount < pObjLoanDet.InstalmentAmount Then
                Return 0
            End If
            ' If either the older interest or the current interest received falls short of what is
            ' due, there is no rebate.
            If pRecInt < pDueInt Or pRecCurInt < pDueCurrInt Then
                Return 0
            End If
            objLoanRebatpara = New bLoanRebatParameter
            ' When GetRecord finds no parameter row, decRebatAmount stays 0, so the function
            ' returns 0.
            If objLoanRebatpara.GetRecord(Me(pObjLoanDet.Acno)) Then
                decRebatAmount = Math.Round(CDbl(pRecInt + pRecCurInt) * objLoanRebatpara.RebatePer / 100, 2)
            End If
            ' Principal already received, plus this receipt, plus the rebate must reach the due
            ' principal. For example, 9000 + 800 + 50 = 9850, which is below a due principal of
            ' 10000, so the result is 0.
            If pVoucherAmount > 0 And decRebatAmount > 0 Then
                If (pObjLoanDet.RecPrinciple + pRecPrinc + decRebatAmount) < pObjLoanDet.DuePrinciple Then
                    Return 0
                End If
            End If
            Return decRebatAmount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculateCurrentRebat", "BusinesCommon")
        Finally
            objLoanRebatpara = Nothing
            If dtLoanRepay IsNot Nothing Then
                dtLoanRepay.Rows.Clear()
                dtLoanRepay.Clear()
                dtLoanRepay.Dispose()
                dtLoanRepay = Nothing
            End If
            If dv IsNot Nothing Then
                dv.Dispose()
                dv = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Inserts one daily transaction row, marked as authorised at entry time. An AcNo of 0 returns
    ''' True without writing anything. Any other path ends with no explicit Return, so the Boolean
    ''' result is False; the callers in this class ignore it.
    ''' </summary>
    Private Function sSaveDailyTrn(ByVal objDailyTrans As bDailyTransactions) As Boolean
        Try
            If objDailyTrans Is Nothing Then objDailyTrans = New bDailyTransactions
            If objDailyTrans.AcNo = 0 Then Return True
            With objDailyTrans
                ' TrnAuto is reset to 0 before each insert because subGenVoucher passes the same
                ' object in again and again for successive legs.
                .TrnAuto = 0
                .EntryTime = Now()

                .AuthorisationTime = Now()
                .Authorised = 1
                .DenominationFlag = YesNoEnum.No
                .TrnProcessType = TransProcessEnum.SavingTraslation

                ' Zero-amount legs are skipped without an error. This means a zero decVchAmt in
                ' subGenVoucher writes no rows at all.
                If Not .Amount = 0 Then
                    If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        Throw New Exception("Daily transaction insert failed.")
                    End If
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sSaveDailyTrn", "BussinessCommon")
        Finally
            ' Only the local ByVal reference is cleared. The caller's object survives, and
            ' subGenVoucher depends on that because it keeps changing objDaily after each save.
            objDailyTrans = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts up to five legs for one interest or charge amount: a credit to the loan account, a
    ''' party-effect debit to the same account, a credit to the P&amp;L account, a debit to the
    ''' payable GL, and a credit to the receivable GL. pObjDaily is typed Object, so AcNo, TrnDate
    ''' and the other members used here are late-bound.
    ''' </summary>
    Private Sub subGenVoucher(ByVal pObjDaily As Object, ByVal dblGlPayableacno As Double, ByVal dblReceivableGlacno As Double, ByVal dblIntPlAcno As Double, ByVal decVchAmt As Decimal, ByVal bytIntIndtype As Byte, ByVal intOprId As Integer, ByVal bytBaseType As Byte, Optional ByVal bytLoanRepaybyuser As Byte = YesNoEnum.No)
        Dim bytBankNature As BankNatureEnum
        Dim objDaily As bDailyTransactions
        Dim dblAcno As Double
        Dim pstrParticulars As String
        Dim objAcMaster As dAccountMaster
        Try

            bytBankNature = GetBankNature()

            ' Types 9 and 10 get their own narration but are then collapsed to 8, so every later
            ' branch treats them as current charges.
            If bytBankNature = BankNatureEnum.ABC Then
                If bytIntIndtype = 1 Then
                    pstrParticulars = "OD Interest"
                ElseIf bytIntIndtype = 2 Then
                    pstrParticulars = "Extra Interest"
                ElseIf bytIntIndtype = 3 Then
                    pstrParticulars = "Other Charges"
                ElseIf bytIntIndtype = 4 Then
                    pstrParticulars = "NPA Interest"
                ElseIf bytIntIndtype = 5 Then
                    If GetBankNature() = BankNatureEnum.IFT Then
                        pstrParticulars = "Notice Charges"
                    Else
                        pstrParticulars = "Insurance Charges"
                    End If
                ElseIf bytIntIndtype = 6 Then
                    pstrParticulars = "Current OD Interest"
                ElseIf bytIntIndtype = 7 Then
                    pstrParticulars = "Current Extra Interest"
                ElseIf bytIntIndtype = 8 Then
                    pstrParticulars = "Current Charges"
                ElseIf bytIntIndtype = 9 Then
                    pstrParticulars = "Current Appraisal Charges"
                    bytIntIndtype = 8
                ElseIf bytIntIndtype = 10 Then
                    pstrParticulars = "Current Notice Charges"
                    bytIntIndtype = 8
                End If
            Else
                If bytIntIndtype = 1 Then
                    ' Concatenating "" turns a missing BankShortName setting into an empty string,
                    ' which then simply fails to match "RCBL".
                    If UCase(System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "") = "RCBL" Then
                        pstrParticulars = "OD Interest"
                    Else
                        pstrParticulars = "Interest"
                    End If
                ElseIf bytIntIndtype = 2 Then
                    If UCase(System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "") = "RCBL" Then
                        pstrParticulars = "Penal OD Interest"
                    Else
                        pstrParticulars = "Penal Interest"
                    End If
                ElseIf bytIntIndtype = 3 Then
                    If UCase(System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "") = "RCBL" Then
                        pstrParticulars = "Other Charges"
                    Else
                        pstrParticulars = "Charges"
                    End If

                ElseIf bytIntIndtype = 4 Then
                    pstrParticulars = "NPA Interest"

                ElseIf bytIntIndtype = 5 Then
                    If GetBankNature() = BankNatureEnum.IFT Then
                        pstrParticulars = "Notice Charges"
                    Else
                        If UCase(System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "") = "RCBL" Then
                            pstrParticulars = "Recovery Charges"
                        Else
                            pstrParticulars = "Insurance Charges"
                        End If

                    End If
                ElseIf bytIntIndtype = 6 Then
                    If UCase(System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "") = "RCBL" Then
                        pstrParticulars = "Current Interest"
                    Else
                        pstrParticulars = "Interest"
                    End If

                ElseIf bytIntIndtype = 7 Then
                    pstrParticulars = "Penal Interest"

                ElseIf bytIntIndtype = 8 Then
                    If UCase(System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "") = "RCBL" Then
                        pstrParticulars = "Current Charges"
                    Else
                        pstrParticulars = "Charges"
                    End If

                ElseIf bytIntIndtype = 9 Then
                    pstrParticulars = "Current Appraisal Charges"
                    bytIntIndtype = 8
                ElseIf bytIntIndtype = 10 Then
                    pstrParticulars = "Current Notice Charges"
                    bytIntIndtype = 8
                End If
            End If

            ' Only the non-current types 1 to 5 update the account's last receivable date, using
            ' the source transaction date.
            If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 3 Or bytIntIndtype = 4 Or bytIntIndtype = 5 Then
                objAcMaster = New dAccountMaster
                objAcMaster.UpdateAcLastReceivableRecDate(pObjDaily.AcNo, pObjDaily.TrnDate)
            End If

            dblAcno = pObjDaily.AcNo
            objDaily = New bDailyTransactions
            With objDaily

                .CurrencyCode = pObjDaily.CurrencyCode
                .AcNo = pObjDaily.AcNo
                .CrDr = TransactionNatureEnum.Credit
                ' TrnType is 26 for the interest types 1, 2, 4, 6 and 7, 31 for type 3, and 32 for
                ' type 5. Type 8 sets no TrnType on this first leg.
                If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then
                    .TrnType = 26
                ElseIf bytIntIndtype = 3 Then
                    .TrnType = 31
                ElseIf bytIntIndtype = 5 Then
                    .TrnType = 32
                End If

                .Amount = decVchAmt
                .Particulars = pstrParticulars
                If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then
                    .VoucherType = VoucherTypesEnum.Loan_Interest_INC

                ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Then
                    ' For charge types 3 and 5, the voucher type depends on bytBaseType: GL
                    ' transaction or loan payment. Any other base type leaves VoucherType unset.
                    If bytBaseType = ModuleTypesEnum.BaseGLTrn Then
                        .VoucherType = VoucherTypesEnum.GeneralCredit
                    ElseIf bytBaseType = ModuleTypesEnum.BaseLoanPay Then
                        .VoucherType = VoucherTypesEnum.LoanRepayment
                    End If
                End If
                .BranchCode = gBranchCode(pObjDaily.acno)
                .VoucherTakenFrom = pObjDaily.VoucherTakenFrom
                .ScrollID = pObjDaily.ScrollID
                .TDBatchNumber = pObjDaily.TDBatchNumber
                .OperatorID = intOprId
                .AuthorisationNode = pObjDaily.EntryNode
                .EntryNode = pObjDaily.EntryNode
                .Supervisor = intOprId
                .SystemGenerated = YesNoEnum.Yes
                ' For IFT banks this credit leg is not saved. Its fields, such as Amount,
                ' CurrencyCode and BranchCode, still stay on objDaily and carry into the later
                ' legs.
                If bytBankNature <> BankNatureEnum.IFT Then
                    sSaveDailyTrn(objDaily)
                End If
                '///////////Account Party Effect
                .AcNo = pObjDaily.AcNo
                .CrDr = TransactionNatureEnum.Debit

                If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then
                    .TrnType = 21

                ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Or bytIntIndtype = 8 Then
                    .TrnType = 15
                End If

                .Particulars = pstrParticulars & " Party Effect"
                If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then
                    ' Type 1 maps to Loan_Interest_Party and type 2 to Penal_Interest. Types 4, 6
                    ' and 7 fall through to LoanPayment.
                    If bytIntIndtype = 1 Then
                        .VoucherType = VoucherTypesEnum.Loan_Interest_Party
                    ElseIf bytIntIndtype = 2 Then
                        .VoucherType = VoucherTypesEnum.Penal_Interest
                    ElseIf bytIntIndtype = 3 Then
                        .VoucherType = VoucherTypesEnum.GeneralCredit
                    Else
                        .VoucherType = VoucherTypesEnum.LoanPayment
                    End If
                ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Then
                    If bytBaseType = ModuleTypesEnum.BaseGLTrn Then
                        .VoucherType = VoucherTypesEnum.GeneralCredit
                    ElseIf bytBaseType = ModuleTypesEnum.BaseLoanPay Then
                        .VoucherType = VoucherTypesEnum.LoanRepayment
                    End If
                    .SystemGenerated = YesNoEnum.Yes
                ElseIf bytIntIndtype = 8 Then
                    .VoucherType = VoucherTypesEnum.LoanPayment
                    .SystemGenerated = YesNoEnum.Yes
                End If
            End With
            sSaveDailyTrn(objDaily)
            ' The P&L credit is posted for the interest types and type 8. Type 3 is included only
            ' for IFT or BHARAT banks. Type 5 never reaches this leg.
            If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or (bytIntIndtype = 3 And bytBankNature = BankNatureEnum.IFT) Or bytIntIndtype = 6 Or bytIntIndtype = 7 Or bytIntIndtype = 8 _
  Or (bytIntIndtype = 3 And bytBankNature = BankNatureEnum.BHARAT) Then

                With objDaily
                    '//////////profitLoss
                    .AcNo = dblIntPlAcno
                    .CrDr = TransactionNatureEnum.Credit
                    If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then
                        .TrnType = 21

                    ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Or bytIntIndtype = 8 Then
                        .TrnType = 15
                    End If
                    ' dblAcno is appended as a Double, so it appears in the narration in the
                    ' default numeric format.
                    .Particulars = pstrParticulars & " Pl Credit For A/c :" & dblAcno
                    If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then
                        If bytBaseType = ModuleTypesEnum.BaseGLTrn Then
                            .VoucherType = VoucherTypesEnum.Loan_Interest_Party
                        ElseIf bytBaseType = ModuleTypesEnum.BaseLoanPay Then
                            .VoucherType = VoucherTypesEnum.Loan_Interest_Party
                        End If
                    ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Then
                        If bytBaseType = ModuleTypesEnum.BaseGLTrn Then
                            .VoucherType = VoucherTypesEnum.GeneralCredit
                        ElseIf bytBaseType = ModuleTypesEnum.BaseLoanPay Then
                            .VoucherType = VoucherTypesEnum.LoanRepayment
                        End If
                    ElseIf bytIntIndtype = 8 Then
                        .VoucherType = VoucherTypesEnum.LoanPayment
                    End If

                    .SystemGenerated = YesNoEnum.Yes

                End With
                sSaveDailyTrn(objDaily)
            End If

            ' The reversal legs run for non-IFT banks unless the repayment was entered by the
            ' user. For IFT banks they run only for type 5. For example, a non-IFT bank with type
            ' 6 gets both the payable debit and the receivable credit, while type 8 gets only the
            ' receivable credit.
            If (bytBankNature <> BankNatureEnum.IFT And bytLoanRepaybyuser = YesNoEnum.No) Or (bytBankNature = BankNatureEnum.IFT And bytIntIndtype = 5) Then
                ' The payable debit leg is excluded for type 5 at ABC, IFT or RCBL banks. It is
                ' also excluded for type 3 unless the bank is BHARAT. Type 8 never gets it.
                If (bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or (bytIntIndtype = 5 And (Not ((bytBankNature = BankNatureEnum.ABC) Or (bytBankNature = BankNatureEnum.IFT) Or (UCase(System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "") = "RCBL")))) Or bytIntIndtype = 6 Or bytIntIndtype = 7 Or (bytIntIndtype = 3 And bytBankNature = BankNatureEnum.BHARAT)) Then
                    With objDaily
                        '////////////GL payable
                        .AcNo = dblGlPayableacno
                        .CrDr = TransactionNatureEnum.Debit
                        .TrnType = 3

                        .Particulars = pstrParticulars & " Payable Revers For A/c " & dblAcno
                        .VoucherType = VoucherTypesEnum.LoanPayment
                        .SystemGenerated = YesNoEnum.Yes
                    End With
                    sSaveDailyTrn(objDaily)
                End If
                '/////////////////GL receivable
                With objDaily
                    .AcNo = dblReceivableGlacno
                    .CrDr = TransactionNatureEnum.Credit
                    .TrnType = 3
                    .Particulars = pstrParticulars & " Receivable Revers For A/c " & dblAcno
                    .VoucherType = VoucherTypesEnum.LoanPayment
                    .SystemGenerated = YesNoEnum.Yes

                End With
                ' The receivable credit is saved whenever the outer condition holds, whether or
                ' not the payable leg ran.
                sSaveDailyTrn(objDaily)
            End If

        Catch ex As Exception
            ' Any failure, including an insert failure raised inside sSaveDailyTrn, is rethrown as
            ' whatever LANVOVEXError returns. Legs already inserted before the failure are not
            ' undone here.
            Throw LANVOVEXError(ex, "subGenVoucher", "BusinessCommon")
        Finally
            objDaily = Nothing
        End Try
    End Sub

#End Region

End Class
