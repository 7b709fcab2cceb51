' Posts system-generated vouchers for interest receivable, penal, NPA, insurance and charge
' amounts on an account. It also computes an account's debit interest up to the day before a
' working date and supplies quarter-date and account-number helpers. The voucher routine fills one
' bDailyTransactions object from the caller's daily transaction, then changes its account,
' direction, transaction type and narration between successive sSaveDailyTrn calls. Because of
' this, every leg shares the amount, branch, scroll, batch, operator and node values set at the
' start. Every method rethrows failures wrapped by LANVOVEXError with its own name and the class
' name.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class BusinessCommon

    ''' <summary>
    ''' Posts up to three legs for one amount: the customer-account leg (only for code 1), an
    ''' optional party-effect leg on the same account, and a balancing leg on either the receivable
    ''' GL (code 1) or the interest P&amp;L account (all other codes). bytIntIndtype picks the
    ''' narration, transaction type and voucher type: 1, 2, 4, 6 and 7 are interest kinds, 3 and 5
    ''' are charge kinds.
    ''' </summary>
    Private Sub subGenVoucherFORAB(ByVal pObjDaily As Object, ByVal dblGlPayableacno As Double, _
                                   ByVal dblReceivableGlacno As Double, ByVal dblIntPlAcno As Double, ByVal decVchAmt As Decimal, _
                                   ByVal bytIntIndtype As Byte, ByVal intOprId As Integer, ByVal bytBaseType As Byte, _
                                   Optional ByVal blnintAfterRev As Boolean = False, Optional ByVal strAcCurrency As String = "", Optional ByVal blnCashCrossCurrency As Boolean = False, Optional ByVal blnIsReceivablePartyDebit As Boolean = False)
        Dim objdailytrn As bDailyTransactions
        Dim strNarration As String

        Try
            ' Read once and reused below: Banking nature both enables the party-effect leg and
            ' shifts the direction code of the balancing leg.
            Dim bankNature As BankNatureEnum = CType(GetBankNature(), Solroza.Banking.CBS.Enums.EnumClass.BankNatureEnum)

            If bytIntIndtype = 1 Then 'Int Receiavle
                strNarration = "Interest Receivable"
            ElseIf bytIntIndtype = 2 Then 'Silent Penal
                strNarration = "Silent Penal"
            ElseIf bytIntIndtype = 3 Then 'Silent Charges
                strNarration = "Silent Charges"
            ElseIf bytIntIndtype = 4 Then 'NPA Interest
                strNarration = "NPA Interest"
            ElseIf bytIntIndtype = 5 Then 'Insurance Charges
                strNarration = "Insurance Charges"
            ElseIf bytIntIndtype = 6 Then 'Current Interest
                strNarration = "Current Interest"
            ElseIf bytIntIndtype = 7 Then 'Penal Interest
                strNarration = "Penal Interest"
            End If

            objdailytrn = New bDailyTransactions

            With objdailytrn
                If strAcCurrency <> "" Then
                    .CurrencyCode = strAcCurrency
                Else
                    .CurrencyCode = strAcCurrency
                End If
                .AcNo = pObjDaily.AcNo
                .CrDr = pObjDaily.crdr
                ' Interest kinds always post as ReceivableCredited, overriding the direction
                ' copied from the caller just above; charge kinds keep the caller's direction.
                If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 _
                    Or bytIntIndtype = 7 Then
                    .TrnType = 26

                    .CrDr = TransactionNatureEnum.ReceivableCredited
                ElseIf bytIntIndtype = 3 Then 'Charges
                    .TrnType = 31
                ElseIf bytIntIndtype = 5 Then 'Insurance Charges
                    .TrnType = 32
                End If
                .Amount = decVchAmt
                .Particulars = strNarration
                'IntRec 26===Cr
                If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 _
                  Or bytIntIndtype = 7 Then
                    .VoucherType = 1012 'intrecevoucher

                ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Then  'Oth Charges
                    ' For charges the voucher type comes from bytBaseType; a base type other than
                    ' 4 or 5 leaves VoucherType as bDailyTransactions created it.
                    If bytBaseType = 5 Then
                        .VoucherType = VoucherTypesEnum.AutoTransferVoucher 'was 38
                    ElseIf bytBaseType = 4 Then
                        .VoucherType = VoucherTypesEnum.CleaingTransferVoucherType 'was 25
                    End If
                End If


                .CashierAuto = pObjDaily.CashierAuto
                ' The branch is derived from the account number, while TransactionCode takes the
                ' caller's own BranchCode.
                .BranchCode = gBranchCode(pObjDaily.acno)
                .TransactionCode = pObjDaily.BranchCode
                .VoucherTakenFrom = pObjDaily.VoucherTakenFrom
                .ScrollID = pObjDaily.ScrollID
                .TDBatchNumber = pObjDaily.TDBatchNumber

                .OperatorID = intOprId
                .AuthorisationNode = CShort(pObjDaily.EntryNode)
                .EntryNode = CShort(pObjDaily.EntryNode)

                .Supervisor = intOprId

                .SystemGenerated = 1
            End With
            ' Only code 1 saves this first leg; for every other code the object is still reused as
            ' the template for the later legs.
            If bytIntIndtype = 1 Or (bytIntIndtype = 1 AndAlso blnintAfterRev = False) Then
                Call sSaveDailyTrn(objdailytrn) '@ Trn Acct Dr/Cr
            End If
            'for gl payable for party effect
            If bankNature = BankNatureEnum.Banking Or blnIsReceivablePartyDebit Then
                With objdailytrn
                    .AcNo = pObjDaily.AcNo
                    .CrDr = TransactionNatureEnum.ReceivableDebited
                    If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 _
                    Or bytIntIndtype = 7 Then
                        .TrnType = 21
                    ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Then  'Oth Charges
                        .TrnType = 15
                    End If

                    .Particulars = strNarration & " " & "Party Effect"
                    'IntRec 26===Cr
                    If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 _
                                              Or bytIntIndtype = 7 Then
                        ' Among interest kinds, code 1 gets voucher type 34, code 2 gets 36, and
                        ' codes 4, 6 and 7 fall to 1.
                        If bytIntIndtype = 1 Then
                            .VoucherType = 34 'intrecevoucher
                        ElseIf bytIntIndtype = 2 Then
                            .VoucherType = 36
                        ElseIf bytIntIndtype = 3 Then
                            .VoucherType = 38
                        Else
                            .VoucherType = 1
                        End If
                    ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Then  'Oth Charges
                        If bytBaseType = 5 Then
                            .VoucherType = VoucherTypesEnum.AutoTransferVoucher 'was 38
                        ElseIf bytBaseType = 4 Then
                            .VoucherType = VoucherTypesEnum.CleaingTransferVoucherType 'was 25
                        End If
                        .SystemGenerated = 1
                    End If

                    ' With the party-debit flag the direction follows the caller instead:
                    ' CreditEffect becomes ReceivableDebited and TransferDebit becomes
                    ' ReceivableCredited; other caller directions keep ReceivableDebited.
                    If blnIsReceivablePartyDebit Then
                        If pObjDaily.crdr = TransactionNatureEnum.CreditEffect Then
                            .CrDr = TransactionNatureEnum.ReceivableDebited
                        ElseIf pObjDaily.crdr = TransactionNatureEnum.TransferDebit Then
                            .CrDr = TransactionNatureEnum.ReceivableCredited
                        End If
                    End If

                End With
                Call sSaveDailyTrn(objdailytrn) '@ Trn Acct Cr/Dr
            End If

            ' Restores the caller's direction, because both balancing branches below add 2 to the
            ' current CrDr and would otherwise shift a receivable direction left by the earlier
            ' legs.
            objdailytrn.CrDr = pObjDaily.crdr
            'for accrual interest
            If bytIntIndtype = 1 Or (bytIntIndtype = 1 AndAlso blnintAfterRev = False) Then
                'appropriate account with GLPayable only applicable to receivable account
                With objdailytrn 'gl recievable
                    .AcNo = dblReceivableGlacno
                    ' A cross-currency cash posting, or a Banking-nature bank, moves a
                    ' CreditEffect or TransferDebit direction two places along the enum; any other
                    ' direction is posted unchanged.
                    If blnCashCrossCurrency = True AndAlso (pObjDaily.crdr = TransactionNatureEnum.CreditEffect _
                            OrElse pObjDaily.crdr = TransactionNatureEnum.TransferDebit) Then
                        .CrDr = CInt(.CrDr) + 2
                    ElseIf bankNature = BankNatureEnum.Banking AndAlso (pObjDaily.crdr = TransactionNatureEnum.CreditEffect _
                           OrElse pObjDaily.crdr = TransactionNatureEnum.TransferDebit) Then
                        .CrDr = pObjDaily.crdr + 2
                    Else
                        .CrDr = pObjDaily.crdr
                    End If

                    ' TrnType 1 is used only when the resulting direction is exactly CreditEffect,
                    ' so any shifted direction gets TrnType 3.
                    If .CrDr = TransactionNatureEnum.CreditEffect Then
                        .TrnType = 1
                    Else
                        .TrnType = 3
                    End If
                    If blnIsReceivablePartyDebit Then
                        .TrnType = 21
                        If pObjDaily.crdr = TransactionNatureEnum.CreditEffect _
                            OrElse pObjDaily.crdr = TransactionNatureEnum.TransferDebit Then
                            .CrDr = pObjDaily.crdr + 2
                        End If
                    End If
                    .Particulars = strNarration & " " & "Revers"
                    .VoucherType = 1
                    .SystemGenerated = 0
                End With

                Call sSaveDailyTrn(objdailytrn) '@ Trn Acct Dr/Cr
            Else
                ' P&L balancing leg, using the same +2 shift rule with the cross-currency and
                ' Banking conditions combined.
                With objdailytrn 'profitloss
                    .AcNo = dblIntPlAcno
                    If (blnCashCrossCurrency = True Or bankNature = BankNatureEnum.Banking) _
                        AndAlso (pObjDaily.crdr = TransactionNatureEnum.CreditEffect _
                            OrElse pObjDaily.crdr = TransactionNatureEnum.TransferDebit) Then
                        .CrDr = CInt(.CrDr) + 2
                    Else
                        .CrDr = pObjDaily.crdr
                    End If
                    If .CrDr = TransactionNatureEnum.CreditEffect Then
                        .TrnType = 1
                    Else
                        .TrnType = 3
                    End If
                    ' The narration is concatenated with no separator, e.g. "Penal Interest"
                    ' becomes "Penal InterestPL Credit".
                    .Particulars = strNarration & "PL Credit"
                    .VoucherType = 1 'BOTH INTREC &PROFIT LOSS ACCOUNT JVP
                    .SystemGenerated = 0

                End With

                Call sSaveDailyTrn(objdailytrn) '@ Trn Acct Dr/Cr
            End If

        Catch ex As Exception

            Throw LANVOVEXError(ex, "subGenVoucherFORAB", "BusinessCommon")
        Finally
            objdailytrn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the net debit interest that bLoanIntCal computes for a single account, treating that
    ''' account as both the start and end of the account range. blnInstallmentDate is passed through
    ''' as the interest-at-installment-due switch.
    ''' </summary>
    Public Function CalculateDebitInterestTillDate(ByVal dblAcno As Double, ByVal dtWorkingDate As Date, Optional ByVal blnInstallmentDate As Boolean = False) As Decimal
        Dim objLoanInt As bLoanIntCal
        Dim drloan As DataRow
        Dim decNetInt As Decimal
        Try

            objLoanInt = New bLoanIntCal

            With objLoanInt

                .blnIntAtInstallmentdue = blnInstallmentDate
                ' Interest is calculated up to the day before the working date; for example, a
                ' working date on the 10th gives an end date of the 9th.
                .EndDate = DateAdd(DateInterval.Day, -1, dtWorkingDate)
                .EndNo = dblAcno
                .AllowPrinting = 0
                .UserEndDate = DateAdd(DateInterval.Day, -1, dtWorkingDate)
                .UserEndNo = dblAcno
                .UserStartDate = dtWorkingDate
                .UserStartNo = dblAcno
                .PartyEffect = 1
                .PrintCombinedInt = 0
                .CreateProdTable = 0
                .ChkValueDate = False
                .AllowPrinting = 0
                .ChkDebit = 1

                ' Builds the loan data row for the one account, looking up its branch and account
                ' type from the number for both ends of the range; the row must be assigned to
                ' drLoan before fFindLoanInt runs.
                drloan = .sSetdataRowForLoanInt(dtWorkingDate, gBranchCode(dblAcno), gBranchCode(dblAcno), GetDoubleValue(dblAcno), GetDoubleValue(dblAcno), gAccountType(dblAcno), gAccountType(dblAcno), False, False, 1, False)

                .drLoan = drloan
                Call .fFindLoanInt(dblAcno, False)

                ' Read only after fFindLoanInt, which is the call that produces
                ' NetDrIntCalculated.
                decNetInt = .NetDrIntCalculated

            End With

            Return decNetInt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculateDebitInterestTillDate", "BusinessCommon")
        Finally
            objLoanInt = Nothing
        End Try

    End Function

    ''' <summary>
    ''' True only for 31 March, 30 June, 30 September and 31 December in any year; for example, 29
    ''' June or 1 July returns False.
    ''' </summary>
    Protected Function IsQuarterEndDate(ByVal dtTrndate As Date) As Boolean
        Dim bytDay As Byte
        Dim bytMonth As Byte

        Try

            bytDay = dtTrndate.Day
            bytMonth = dtTrndate.Month

            'make sure these are the correct quarter end date
            If (bytDay = 31 And bytMonth = 3) Or (bytDay = 30 And bytMonth = 6) _
            Or (bytDay = 30 And bytMonth = 9) Or (bytDay = 31 And bytMonth = 12) Then
                Return True
            End If

            Return False

        Catch ex As Exception

            Throw LANVOVEXError(ex, "IsQuarterEndDate", "BusinessCommon")

        End Try
    End Function

    ''' <summary>
    ''' Returns the end of the previous calendar quarter: a date in February gives 31/12 of the
    ''' prior year, and a date in August gives 30/06 of the same year. CDate parses these day-first
    ''' strings using the current culture's date order.
    ''' </summary>
    Protected Function GetLastQuarterDate(ByVal dtTrndate As Date) As Date
        Dim bytQuarterMonth As Byte
        Dim intYear As Integer

        Try

            bytQuarterMonth = dtTrndate.Month
            intYear = dtTrndate.Year

            If bytQuarterMonth = 1 Or bytQuarterMonth = 2 Or bytQuarterMonth = 3 Then
                Return CDate("31/12/" & intYear - 1)

            ElseIf bytQuarterMonth = 4 Or bytQuarterMonth = 5 Or bytQuarterMonth = 6 Then
                Return CDate("31/03/" & intYear)

            ElseIf bytQuarterMonth = 7 Or bytQuarterMonth = 8 Or bytQuarterMonth = 9 Then
                Return CDate("30/06/" & intYear)

            ElseIf bytQuarterMonth = 10 Or bytQuarterMonth = 11 Or bytQuarterMonth = 12 Then
                Return CDate("30/09/" & intYear)

            End If

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetLastQuarterDate", "BusinessCommon")

        End Try

    End Function

    ''' <summary>
    ''' Numbers quarters from an April-start financial year: April–June is 1, July–September 2,
    ''' October–December 3, and January–March 4. For example, August returns 2.
    ''' </summary>
    Protected Function GetFinYearQuarterNumber(ByVal dtTrndate As Date) As Byte
        Dim bytQuarterMonth As Byte

        Try

            bytQuarterMonth = dtTrndate.Month

            If bytQuarterMonth = 1 Or bytQuarterMonth = 2 Or bytQuarterMonth = 3 Then
                Return 4

            ElseIf bytQuarterMonth = 4 Or bytQuarterMonth = 5 Or bytQuarterMonth = 6 Then
                Return 1

            ElseIf bytQuarterMonth = 7 Or bytQuarterMonth = 8 Or bytQuarterMonth = 9 Then
                Return 2

            ElseIf bytQuarterMonth = 10 Or bytQuarterMonth = 11 Or bytQuarterMonth = 12 Then
                Return 3

            End If
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetFinYearQuarterNumber", "BusinessCommon")

        End Try

    End Function

    ''' <summary>
    ''' Sets the two ByRef arguments to the first and last day of the calendar quarter containing
    ''' dtTrndate; for example, a May date gives 01/04 and 30/06 of that year. The dates are built
    ''' from day-first strings through CDate, like GetLastQuarterDate.
    ''' </summary>
    Protected Sub GetQuarterStEnDate(ByVal dtTrndate As Date, ByRef dtStDate As Date, ByRef dtEndDate As Date)
        Dim bytQuarterMonth As Byte
        Dim intYear As Integer

        Try
            bytQuarterMonth = dtTrndate.Month
            intYear = dtTrndate.Year

            If bytQuarterMonth = 1 Or bytQuarterMonth = 2 Or bytQuarterMonth = 3 Then
                dtStDate = CDate("01/01/" & intYear)
                dtEndDate = CDate("31/03/" & intYear)

            ElseIf bytQuarterMonth = 4 Or bytQuarterMonth = 5 Or bytQuarterMonth = 6 Then
                dtStDate = CDate("01/04/" & intYear)
                dtEndDate = CDate("30/06/" & intYear)
            ElseIf bytQuarterMonth = 7 Or bytQuarterMonth = 8 Or bytQuarterMonth = 9 Then
                dtStDate = CDate("01/07/" & intYear)
                dtEndDate = CDate("30/09/" & intYear)
            ElseIf bytQuarterMonth = 10 Or bytQuarterMonth = 11 Or bytQuarterMonth = 12 Then
                dtStDate = CDate("01/10/" & intYear)
                dtEndDate = CDate("31/12/" & intYear)

            End If

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetQuarterStEnDate", "BusinessCommon")

        End Try

    End Sub

    ''' <summary>
    ''' Identifies a P&amp;L account purely by its leading seven digits being 9999001 or 9999002;
    ''' for example, 99990010005 returns True. Numbers with fewer than seven digits, or negative
    ''' numbers, whose text starts with a minus sign, return False.
    ''' </summary>
    Protected Function IsGLPLAccount(ByVal pAcNo As Long) As Boolean
        Try
            'check for 'pl account type
            If Left(CStr(pAcNo) & "", 7) = "9999001" Or Left(CStr(pAcNo) & "", 7) = "9999002" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsGLPLAccount", "BusinessCommon")
        End Try
    End Function
    ''' <summary>
    ''' Leaves the decision to dGLPL.IsNonMoneytaryGLPLAccount, using a fresh dGLPL instance on each
    ''' call.
    ''' </summary>
    Protected Function IsNonMoneytaryGLPLAccount(ByVal pAcNo As Long) As Boolean
        Dim objGLPL As dGLPL
        Try
            objGLPL = New dGLPL
            'check for 'pl account type
            Return objGLPL.IsNonMoneytaryGLPLAccount(pAcNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsNonMoneytaryGLPLAccount", "BusinessCommon")
        End Try
    End Function


End Class
