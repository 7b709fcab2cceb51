' Works out, before a deposit voucher is posted, how the amount splits into principal, interest,
' excess interest, provision, TDS, overdue and renewal legs, and stores each one in an mvar field
' that the posting code reads afterwards. CalculateValuesForTransaction first refreshes
' ExInterest, and for some schemes NewInterest, from the branch and scheme settings. It then
' zeroes the posting legs and fills them according to the voucher type. All results live in
' instance state, so the deposit record's figures must be loaded before the call and the legs read
' before the next call resets them. Some branches also change inputs such as interest paid and
' cumulative tax.
Imports Solroza.Banking.CBS.CBSData
Imports System.Configuration
Imports System.Data.SqlTypes
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.eActType
Imports Solroza.Banking.CBS.Enums.eGLType
Imports Solroza.Banking.CBS.Enums.eMATransaction
Imports Solroza.Banking.CBS.Enums.ePayMode
Imports Solroza.Banking.CBS.Enums.eScheme_RecPay
Imports Solroza.Banking.CBS.Enums.eVoucherType
Imports Solroza.Banking.CBS.Enums.eBankNature
Imports Solroza.Banking.CBS.Enums.eDepositTransaction
Imports Solroza.Banking.CBS.Enums.eSMS
Imports Solroza.Banking.CBS.Enums.eAccountSource
Imports System.Data.SqlClient
Imports BaseFunc

Imports Solroza.Banking.CBS.CBSData.clsViewIntHistory
Imports Solroza.Banking.CBS.DTO.TenantConfiguration
Imports Solroza.Banking.CBS.Utility

Partial Public Class bDepositMaster
    Inherits BusinessCommon
    Implements IDisposable

    ''CALCULATE VARIOUS AMOUNTS FOR AN INSTRUMENT BEFORE POSTING
    Public Sub CalculateValuesForTransaction(ByVal VoucherType As VoucherTypesEnum,
                                             ByVal TrnAmount As Decimal,
                                             Optional ByVal pCurRenewAmt As Decimal = 0,
                                             Optional ByVal pCurrencyCode As String = "",
                                             Optional ByVal pExInt As Decimal = 0,
                                             Optional ByVal pPartWitIntAmt As Decimal = 0,
                                             Optional ByRef pHolidayIntdays As Int16 = 0)

        ' Filled from the scheme's InterestAfterPeriodMonth and compared with the completed months
        ' since deposit, only for schemes of nature "D".
        Dim lngPeriodDiffMonth As Integer 'For Prefex
        Dim rsClsAT As New bAccountType
        ' Becomes True when the completed months do not exceed that period. The premature
        ' profit-and-loss formula below then adds interest already paid back into the amount.
        Dim ActAfterMatured As Boolean = False
        ' Holds the matured interest credit. When the flexi jump skips its calculation it is still
        ' 0, so the interest credit to the account ends up 0.
        Dim decIntAmtCreditToAc As Decimal
        'For Intrest for holiday added in case Of FD/Monthly
        Dim isHoliday As Int16 = 0
        ' daysHoliday and isHoliday are filled through GetHolidayInterest's by-reference
        ' arguments.
        Dim daysHoliday As Int16 = 0
        Dim rsATBr As New bAccountTypeBr

        ' Any exception is wrapped by LANVOVEXError with this method's name and rethrown, so
        ' callers never receive a partly explained failure.
        Try
            '09-Mar-2007
            'For INterest for holiday added in case Of FD/Monthly
            If VoucherType <> VoucherTypesEnum.DepositLoanCreation_A Then
                ' The interest refresh is skipped for deposit-loan creation, so ExInterest and
                ' NewInterest keep whatever values the caller set.
                rsATBr = New bAccountTypeBr
                ' Reads branch-level scheme settings. If no row matches the account type, branch
                ' and currency, neither holiday nor after-maturity interest is recalculated.
                If rsATBr.GetRecord(Me.AccountType, Me.BranchCode, pCurrencyCode, False) Then
                    ' Holiday interest is used only when interest after maturity is null or 0. The
                    ' after-maturity branch below needs that flag to be non-zero, so the two never
                    ' both apply.
                    If IsDBNull(rsATBr.InterestAfterMaturity) Or rsATBr.InterestAfterMaturity = 0 Then
                        If Not IsDBNull(rsATBr.HolidayInterest) And rsATBr.HolidayInterest <> 0 Then
                            If mvarSchemeNature = "F" Or mvarSchemeNature = "M" Then
                                ' Send holiday number of days when distributing interest to monthly deposits
                                Me.ExInterest = Me.GetHolidayInterest(daysHoliday, isHoliday, pExInt, 0)
                                ' If both outputs are non-zero, isHoliday wins because it is
                                ' assigned last. The count goes back to the caller through the
                                ' ByRef argument.
                                If daysHoliday <> 0 Then pHolidayIntdays = daysHoliday
                                If isHoliday <> 0 Then pHolidayIntdays = isHoliday
                            End If
                        End If
                    End If
                    'End of code 09-Mar-2007
                    If Not IsDBNull(rsATBr.InterestAfterMaturity) Then
                        ' This replaces ExInterest with excess interest after maturity: the RD
                        ' calculation for nature "R", the FD calculation for "F" and "M".
                        If rsATBr.InterestAfterMaturity Then
                            If mvarSchemeNature = "R" Then
                                'Calculate excess interest for RD which is used for the transactions
                                Me.ExInterest = Me.ExcessInterestRD
                            ElseIf mvarSchemeNature = "F" Or mvarSchemeNature = "M" Then
                                'Calculate days difference and then excess interest for FD.
                                'condition is added as at EOD in mumbai there is no need of this condition
                                If Not (GetBankNature() = BankNatureEnum.Mumbai AndAlso blnFromDayBegin = True) Then
                                    ' When the scheme's value-date setting equals NewInterest,
                                    ' True is passed as the last flag to ExcessInterestFD.
                                    Dim IntBasedExDayEnum As eIntBasedExDay
                                    IntBasedExDayEnum = New dAccountType().GetCalcIntOnValDate(CInt(mvarScheme), pCurrencyCode)
                                    ' The two calls differ only in the second argument, which is 1
                                    ' when the scheme repays loans with breakup and 0 otherwise.
                                    If (New dAccountType).GetLoanRepayWithBreakup(CInt(mvarScheme), pCurrencyCode) = 1 Then
                                        Me.ExInterest = Me.ExcessInterestFD(pExInt, 1, 0, False, 0, Nothing, Nothing, 0, CBool(IIf(IntBasedExDayEnum = eIntBasedExDay.NewInterest, True, False)), "")
                                    Else
                                        Me.ExInterest = Me.ExcessInterestFD(pExInt, 0, 0, False, 0, Nothing, Nothing, 0, CBool(IIf(IntBasedExDayEnum = eIntBasedExDay.NewInterest, True, False)), "")
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                'Added for prefex deposits
                If mvarSchemeNature = "D" Then
                    ' This check is for prefex deposits. When the deposit is still inside the
                    ' scheme's interest period, it drops the new interest.
                    rsClsAT = New bAccountType
                    If rsClsAT.GetRecord(Me.mvarScheme, pCurrencyCode) Then
                        ' A period of zero or less skips the check, leaving ActAfterMatured False
                        ' and NewInterest untouched.
                        lngPeriodDiffMonth = rsClsAT.InterestAfterPeriodMonth

                        If lngPeriodDiffMonth > 0 Then
                            ' DateDiff counts month boundaries crossed. When the deposit's day of
                            ' month is later than the working day, the last month is incomplete,
                            ' so one is subtracted. Deposited 20 Jan with working date 10 Apr
                            ' gives 3 - 1 = 2 completed months.
                            If CDate(mvarDepositDate).Day > CDate(WorkingDate).Day Then
                                ' With a period of 2 months, 2 completed months is not greater
                                ' than 2, so ActAfterMatured becomes True and NewInterest is set
                                ' to 0.
                                If DateDiff(DateInterval.Month, CDate(mvarDepositDate), CDate(WorkingDate)) - 1 > lngPeriodDiffMonth Then
                                    ActAfterMatured = False
                                Else
                                    ActAfterMatured = True
                                    Me.NewInterest = 0
                                End If
                            Else
                                ' Here the day of month has been reached, so the raw count is
                                ' used. Deposited 10 Jan with working date 20 Apr gives 3, which
                                ' is greater than 2, so ActAfterMatured is False.
                                If DateDiff(DateInterval.Month, CDate(mvarDepositDate), CDate(WorkingDate)) > lngPeriodDiffMonth Then
                                    ActAfterMatured = False
                                Else
                                    ActAfterMatured = True
                                    Me.NewInterest = 0
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Resets every posting leg so nothing carries over from an earlier call. Voucher types
            ' with no Case below leave these legs at zero.
            mvarIntAmtCreditToAc = 0
            mvarInterestDebitToAccount = 0
            mvarInterestCreditToPL = 0
            mvarInterestDebitToPL = 0
            mvarInterestCreditToPayable = 0
            mvarInterestDebitToPayable = 0
            mvarInterestProvisionCreditToPayable = 0
            mvarInterestProvisionCreditToPL = 0
            mvarInterestProvisionDebitToPayable = 0
            mvarInterestProvisionDebitToPL = 0
            mvarExcessInterestCreditToAccount = 0
            mvarExcessInterestDebitToPL = 0
            mvarExcessInterestCreditToPayable = 0
            mvarInterestCreditToOverdueAccount = 0
            mvarInterestDebitToOverdueAccount = 0
            mvarAmountCreditToOverdueAccount = 0
            mvarAmountDebitToOverDueAccount = 0
            mvarAmountCreditToAccount = 0
            mvarAmountDebitToAccount = 0
            mvarTDSDebitToAccount = 0
            mvarTDSDebitToPayable = 0
            mvarTDSCreditToTDSGL = 0
            mvarTDSCalcRecoverable = 0

            Select Case VoucherType
                Case VoucherTypesEnum.Prefex_A
                    ' Prefex: the interest still to reverse is interest credited less the
                    ' part-withdrawal due, interest paid, cumulative tax and recoverable TDS, with
                    ' the part-withdrawal shares taken out. With interest 1000, due 100, paid 300,
                    ' PW paid 50, tax 40, PW tax 10 and TDS 20, that is 1000-100-250-30-20 = 600,
                    ' debited to both the account and payable.
                    mvarAmountDebitCredit = mvarInterestAmount - mvarPartWithdrawalDue - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTDSRecoverable
                    mvarInterestDebitToAccount = mvarAmountDebitCredit
                    mvarInterestDebitToPayable = mvarAmountDebitCredit

                Case VoucherTypesEnum.TransferDebit
                    ' A transfer debit moves the whole deposit amount and puts nothing on the
                    ' principal-debit leg.
                    mvarAmountDebitCredit = mvarDepositAmount
                    mvarAmountDebitToAccount = 0

                Case VoucherTypesEnum.BatchIntTran_A, VoucherTypesEnum.PartWithdrawal_A,
                    VoucherTypesEnum.DepositCreation_A, VoucherTypesEnum.DepositLoanCreation_A,
                    VoucherTypesEnum.Maturity_A, VoucherTypesEnum.IntUpdationBatchSelCusVchr_A,
                    VoucherTypesEnum.SafiBatchTrnVchr_A

                    ' Stays 0 unless the BankShortName setting is SSBL (in any case) and a
                    ' deposit-loan creation has interest paid greater than the interest amount.
                    Dim intReversInt As Integer
                    If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "SSBL" Then
                        If VoucherType = VoucherTypesEnum.DepositLoanCreation_A Then
                            If mvarInterestAmount < mvarInterestPaid Then
                                intReversInt = 1
                            End If
                        End If
                    End If
                    ' With that flag set and no cumulative tax, the overpaid interest comes off
                    ' the principal. Deposit 10000, paid 500 and interest 400 give 9900.
                    If intReversInt = 1 And CummulativeTax = 0 Then
                        mvarAmountDebitCredit = mvarDepositAmount - mvarPartWithdrawal - (mvarInterestPaid - mvarInterestAmount)
                    Else
                        mvarAmountDebitCredit = mvarDepositAmount - mvarPartWithdrawal
                    End If
                    ' For these three voucher types, the voucher amount is used as the principal,
                    ' whatever the formula above gave.
                    If VoucherType = VoucherTypesEnum.PartWithdrawal_A Or VoucherType = VoucherTypesEnum.DepositCreation_A Or VoucherType = VoucherTypesEnum.IntUpdationBatchSelCusVchr_A Then mvarAmountDebitCredit = TrnAmount

                    mvarInterestCreditToPL = 0
                    mvarInterestDebitToPayable = 0
                    mvarTDSCalcRecoverable = 0
                    ' Deposit-loan creation skips the whole payable comparison, so nothing goes to
                    ' profit and loss or to the principal debit here.
                    If VoucherType = VoucherTypesEnum.DepositLoanCreation_A Then
                        mvarInterestCreditToPL = 0
                    Else
                        ' Compares net payable with outstanding principal, then with principal
                        ' plus unpaid interest. The result decides whether principal is debited,
                        ' only interest goes to profit and loss, or nothing is recovered.
                        mvarNetDepositPayableAmt = NetPayable
                        ' The payable is below the principal, so the shortfall is debited from the
                        ' principal. Only the final Else also takes cumulative tax off: deposit
                        ' 10000, payable 9500 and tax 100 give 400; the other branches give 500.
                        If mvarNetDepositPayableAmt < (mvarDepositAmount - mvarPartWithdrawal) Then
                            If GetBankNature() = BankNatureEnum.Mumbai Then
                                mvarAmountDebitToAccount = mvarDepositAmount - mvarPartWithdrawal - mvarNetDepositPayableAmt
                            ElseIf IsOverdue = True Then
                                mvarAmountDebitToAccount = mvarDepositAmount - mvarPartWithdrawal - mvarNetDepositPayableAmt
                            ElseIf IsForSafixReversal = True And IsVoucherTypePartWith = False And IsPreMature = True Then
                                mvarAmountDebitToAccount = mvarDepositAmount - mvarPartWithdrawal - mvarNetDepositPayableAmt
                            ElseIf (New dAccountType).IsActypeFlexi(CInt(mvarScheme)) And mvarDepositAmount - mvarPartWithdrawal - mvarNetDepositPayableAmt - CummulativeTax < 0 = True Then
                                mvarAmountDebitToAccount = mvarDepositAmount - mvarPartWithdrawal - mvarNetDepositPayableAmt
                            ElseIf mvarTdsMaturity > 0 And IsMatured = True Then
                                mvarAmountDebitToAccount = mvarDepositAmount - mvarPartWithdrawal - mvarNetDepositPayableAmt
                            ElseIf mvarInterestAmount - mvarInterestPaid - CummulativeTax <= 0 Then
                                mvarAmountDebitToAccount = mvarDepositAmount - mvarPartWithdrawal - mvarNetDepositPayableAmt
                            Else
                                mvarAmountDebitToAccount = mvarDepositAmount - mvarPartWithdrawal - mvarNetDepositPayableAmt - CummulativeTax
                            End If
                            ' For SelsavoCBS overdue deposits, cumulative tax is folded into
                            ' interest paid and CummulativeTax is cleared. Every later formula
                            ' in this call that uses either value sees the changed figures, so
                            ' this must stay after the principal-debit branches above.
                            If IsOverdue = True And GetBankNature() = BankNatureEnum.SelsavoCBS And CummulativeTax <> 0 Then
                                mvarInterestPaid += CummulativeTax
                                CummulativeTax = 0
                            End If

                            ' Interest already paid is above the recalculated new interest, so the
                            ' excess is recovered to profit and loss.
                            If mvarInterestPaid > 0 And mvarInterestPaid > NewInterest Then
                                If PartWithdrawalPaid <> 0 Then
                                    ' With a part withdrawal paid, profit and loss gets principal
                                    ' plus unpaid interest less payable and tax, floored at zero.
                                    mvarInterestCreditToPL = mvarInterestCreditToPL + (mvarDepositAmount - mvarPartWithdrawal + (mvarInterestAmount - mvarInterestPaid) - (mvarNetDepositPayableAmt + mvarTaxAmount))
                                    If mvarInterestCreditToPL < 0 Then
                                        mvarInterestCreditToPL = 0
                                    End If
                                ElseIf GetBankNature() = BankNatureEnum.PunjabIndia Then
                                    'if condition is added for debit some interest amount to account in case of mvarAmountDebitToAccount<>0 and mvarInterestPaid=Interestamount for interset take business wise changes
                                    If mvarAmountDebitToAccount <> 0 And mvarInterestPaid = mvarInterestAmount And NewInterest < 0 Then
                                        ' Interest is fully paid and the new interest is negative,
                                        ' so the size of that negative figure goes to profit and
                                        ' loss.
                                        mvarInterestCreditToPL = Math.Abs(NewInterest)
                                    ElseIf mvarAmountDebitToAccount <> 0 And mvarInterestPaid > mvarInterestAmount Then
                                        mvarInterestCreditToPL = mvarInterestPaid - NewInterest
                                    Else
                                        mvarInterestCreditToPL = mvarInterestAmount - NewInterest
                                    End If
                                ElseIf IsForSafixReversal = True And IsVoucherTypePartWith = True And mvarAmountDebitToAccount <> 0 And NewInterest < 0 Then
                                    mvarInterestCreditToPL = Math.Abs(NewInterest)
                                ElseIf mvarAmountDebitToAccount <> 0 And mvarInterestPaid > mvarInterestAmount Then
                                    ' Overpaid interest goes to profit and loss as paid less new
                                    ' interest. Otherwise the booked interest less the new
                                    ' interest is used.
                                    mvarInterestCreditToPL = mvarInterestPaid - NewInterest
                                Else
                                    mvarInterestCreditToPL = mvarInterestAmount - NewInterest
                                End If
                            Else
                                ' When interest paid does not exceed new interest and a part
                                ' withdrawal was paid, the principal debit is worked out again
                                ' without taking off cumulative tax.
                                If PartWithdrawalPaid <> 0 Then
                                    mvarAmountDebitToAccount = mvarDepositAmount - mvarPartWithdrawal - mvarNetDepositPayableAmt
                                    If mvarInterestCreditToPL < 0 Then
                                        mvarInterestCreditToPL = 0
                                    End If
                                ElseIf IsPreMature = True And NewInterest > mvarInterestAmount Then
                                    mvarInterestCreditToPL = 0
                                ElseIf IsPreMature = True And NewInterest < mvarInterestAmount Then
                                    If GetBankNature() = BankNatureEnum.Mumbai And VoucherType = VoucherTypesEnum.DepositCreation_A Then
                                        mvarInterestCreditToPL = 0
                                    Else
                                        mvarInterestCreditToPL = mvarInterestAmount - NewInterest
                                    End If
                                ElseIf mvarSchemeNature = "R" Then 'RD Deposit
                                    ' For RD, the whole principal shortfall goes to profit and
                                    ' loss once period months reach paid instalments, unless the
                                    ' closure is premature with a penalty.
                                    If PeriodMonth >= PaidInstallment And Not (IsPreMature And mvarPenalAmount <> 0) Then
                                        mvarInterestCreditToPL = mvarAmountDebitToAccount
                                    End If
                                Else
                                    ' Otherwise the shortfall goes to profit and loss net of
                                    ' recoverable TDS, which is kept in mvarTDSCalcRecoverable. A
                                    ' shortfall not above the TDS leaves profit and loss at 0.
                                    If TDSRecoverable <> 0 Then
                                        mvarTDSCalcRecoverable = TDSRecoverable
                                        If (mvarAmountDebitToAccount - TDSRecoverable) > 0 Then
                                            mvarInterestCreditToPL = mvarAmountDebitToAccount - TDSRecoverable
                                        End If
                                    Else
                                        mvarInterestCreditToPL = mvarAmountDebitToAccount
                                    End If
                                End If
                            End If
                            ' For SelsavoCBS overdue deposits with no part withdrawal,
                            ' principal is not debited and the principal leg is left whole.
                            If IsOverdue = True And GetBankNature() = BankNatureEnum.SelsavoCBS And mvarPartWithdrawal = 0 Then
                                mvarAmountDebitToAccount = 0
                                mvarAmountDebitCredit = mvarAmountDebitCredit - mvarAmountDebitToAccount
                            Else
                                ' When unpaid interest net of tax is zero or negative, the
                                ' principal leg is first reduced by the original debit and then
                                ' the negative interest is folded into it. A debit of 400 with
                                ' interest 1000, paid 1050 and tax 0 becomes 350.
                                If mvarInterestAmount - mvarInterestPaid - CummulativeTax <= 0 Then
                                    mvarAmountDebitCredit = mvarAmountDebitCredit - mvarAmountDebitToAccount
                                    mvarAmountDebitToAccount = mvarAmountDebitToAccount + (mvarInterestAmount - mvarInterestPaid - CummulativeTax)
                                Else
                                    mvarAmountDebitCredit = mvarAmountDebitCredit - mvarAmountDebitToAccount
                                End If
                            End If
                        ElseIf mvarNetDepositPayableAmt < mvarDepositAmount - mvarPartWithdrawal + (mvarInterestAmount - mvarInterestPaid) Then
                            'special change for cooperative
                            If VoucherType = VoucherTypesEnum.DepositCreation_A Or VoucherType = VoucherTypesEnum.PartWithdrawal_A Or VoucherType = VoucherTypesEnum.IntUpdationBatchSelCusVchr_A Then
                                ' Creation, part-withdrawal and interest-updation vouchers post no
                                ' profit and loss in this case.
                                mvarInterestCreditToPL = 0
                            ElseIf IsPreMature = True Then
                                If ActAfterMatured = True Then
                                    ' Profit and loss is principal plus unpaid interest less
                                    ' payable and tax. Deposit 10000, interest 800, paid 200,
                                    ' payable 10300 and tax 50 give 250. When ActAfterMatured is
                                    ' True, the 200 paid is added, giving 450.
                                    mvarInterestCreditToPL = mvarInterestCreditToPL + (mvarDepositAmount - mvarPartWithdrawal + (mvarInterestAmount - mvarInterestPaid)) - (mvarNetDepositPayableAmt + mvarTaxAmount) + mvarInterestPaid
                                Else
                                    mvarInterestCreditToPL = mvarInterestCreditToPL + (mvarDepositAmount - mvarPartWithdrawal + (mvarInterestAmount - mvarInterestPaid)) - (mvarNetDepositPayableAmt + mvarTaxAmount)
                                End If
                                ' With a part withdrawal paid, the sum above stands. Otherwise,
                                ' outside the period, a non-zero amount is replaced by booked
                                ' interest less new interest, or by 0 when new interest covers the
                                ' booked interest.
                                If mvarPartWithdrawalPaid <> 0 Then
                                ElseIf ActAfterMatured = False Then
                                    'if block is added for debit some interest amount to account in case of newinterest>mvarInterestAmount and mvarInterestCreditToPL<>0
                                    'if block is added for debit some interest amount to account in case of newinterest<mvarInterestAmount and mvarInterestCreditToPL<>0
                                    If NewInterest >= mvarInterestAmount And mvarInterestCreditToPL <> 0 Then
                                        mvarInterestCreditToPL = 0
                                    ElseIf NewInterest < mvarInterestAmount And mvarInterestCreditToPL <> 0 Then
                                        mvarInterestCreditToPL = mvarInterestAmount - NewInterest
                                    End If
                                End If
                                ' Profit and loss is never left negative here.
                                If mvarInterestCreditToPL < 0 Then
                                    mvarInterestCreditToPL = 0
                                End If
                            Else
                                ' Only a maturity voucher on a matured deposit also deducts
                                ' cumulative tax and recoverable TDS from the recovered interest.
                                If IsMatured = True And VoucherType = VoucherTypesEnum.Maturity_A Then
                                    mvarInterestCreditToPL = mvarInterestCreditToPL + (mvarDepositAmount - mvarPartWithdrawal + (mvarInterestAmount - mvarInterestPaid)) - (mvarNetDepositPayableAmt) - mvarCummulativeTax - mvarTDSRecoverable
                                Else
                                    mvarInterestCreditToPL = mvarInterestCreditToPL + (mvarDepositAmount - mvarPartWithdrawal + (mvarInterestAmount - mvarInterestPaid)) - (mvarNetDepositPayableAmt)
                                End If
                                If mvarInterestCreditToPL < 0 Then
                                    mvarInterestCreditToPL = 0
                                End If
                            End If
                        Else
                            ' The payable covers principal and unpaid interest, so no principal is
                            ' debited.
                            mvarAmountDebitToAccount = 0
                        End If
                    End If

                    ' A prefex interest-updation voucher credits no interest to the account.
                    If VoucherType = VoucherTypesEnum.IntUpdationBatchSelCusVchr_A And mvarSchemeNature = "D" Then
                        mvarIntAmtCreditToAc = 0
                    Else
                        ' For these types, the credit is the part-withdrawal interest when
                        ' withdrawing with interest. It is 0 for Mumbai creation and for reversal
                        ' part withdrawals, and NewInterest otherwise.
                        If VoucherType = VoucherTypesEnum.DepositCreation_A Or VoucherType = VoucherTypesEnum.PartWithdrawal_A Or VoucherType = VoucherTypesEnum.IntUpdationBatchSelCusVchr_A Then
                            If mvarWithdrawalWithInterest = True Then
                                mvarIntAmtCreditToAc = pPartWitIntAmt
                            ElseIf VoucherType = VoucherTypesEnum.DepositCreation_A AndAlso GetBankNature() = BankNatureEnum.Mumbai Then
                                mvarIntAmtCreditToAc = 0
                            ElseIf IsForSafixReversal = True And IsVoucherTypePartWith = True Then
                                mvarIntAmtCreditToAc = 0
                            Else
                                mvarIntAmtCreditToAc = NewInterest
                            End If
                        Else
                            ' The credit is the increase in interest: new plus excess, less excess
                            ' and interest already booked, plus part-withdrawal paid. New 1200, ex
                            ' 50, booked excess 30 and interest 1000 give 220.
                            mvarIntAmtCreditToAc = NewInterest + ExInterest - mvarExcessInterest - mvarInterestAmount + mvarPartWithdrawalPaid
                        End If
                    End If

                    ' For a matured deposit that is not prefex, the credit is replaced by a figure
                    ' based on the maturity amount.
                    If IsMatured = True Then
                        If mvarSchemeNature <> "D" Then
                            If VoucherType = VoucherTypesEnum.Maturity_A Then
                                If mvarPartWithdrawal > 0 Then
                                    If (New dAccountType).IsActypeFlexi(CInt(mvarScheme)) Then
                                        ' A flexi scheme with a part withdrawal on a maturity
                                        ' voucher jumps ahead, so the credit becomes 0.
                                        GoTo SKIP_MATURED_CALC
                                    End If
                                End If
                                If GetBankNature() = BankNatureEnum.Mumbai AndAlso gBankingMethod(Acno) > 0 Then
                                    ' The interest amount is added and then subtracted, so this
                                    ' equals maturity less deposit less maturity TDS.
                                    decIntAmtCreditToAc = mvarMaturityAmount + mvarInterestAmount - mvarDepositAmount - mvarInterestAmount - mvarTdsMaturity
                                Else
                                    decIntAmtCreditToAc = mvarMaturityAmount - mvarDepositAmount - mvarInterestAmount - mvarTdsMaturity
                                End If
                            Else
                                ' For matured deposits on other voucher types, tax, penalty and
                                ' recoverable TDS are also deducted.
                                decIntAmtCreditToAc = mvarMaturityAmount - mvarDepositAmount - mvarInterestAmount - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount - mvarTDSRecoverable
                            End If
SKIP_MATURED_CALC:
                            mvarIntAmtCreditToAc = decIntAmtCreditToAc
                        End If
                    End If

                    ' A negative credit turns into a debit to the account. A credit of -75 becomes
                    ' a debit of 75 and a credit of 0, and later steps add to that debit.
                    If mvarIntAmtCreditToAc < 0 Then
                        mvarInterestDebitToAccount = Math.Abs(mvarIntAmtCreditToAc)
                        mvarIntAmtCreditToAc = 0
                    End If
                    ' The payable credit is the account credit less tax, except for premature
                    ' closure, which keeps the full credit. It is floored at 0, and the
                    ' profit-and-loss debit mirrors it.
                    mvarInterestCreditToPayable = mvarIntAmtCreditToAc - mvarTaxAmount
                    If IsPreMature Then
                        mvarInterestCreditToPayable = mvarIntAmtCreditToAc
                    End If
                    If mvarInterestCreditToPayable < 0 Then
                        mvarInterestCreditToPayable = 0
                    End If
                    mvarInterestDebitToPL = mvarInterestCreditToPayable

                    If VoucherType = VoucherTypesEnum.DepositCreation_A Or VoucherType = VoucherTypesEnum.PartWithdrawal_A Or VoucherType = VoucherTypesEnum.IntUpdationBatchSelCusVchr_A Then
                        If mvarWithdrawalWithInterest Then
                            mvarInterestDebitToAccount = mvarInterestDebitToAccount + pPartWitIntAmt
                        End If
                    Else
                        ' The net interest movement is added to the debit. It is new and excess
                        ' interest above what was booked, less paid interest, taxes and
                        ' recoverable TDS, with part-withdrawal shares taken out.
                        mvarInterestDebitToAccount = mvarInterestDebitToAccount + ((NewInterest - mvarPartWithdrawalDue) + (ExInterest - mvarExcessInterest) - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount) - mvarTDSRecoverable
                    End If
                    ' Prefex interest updation debits no interest from the account.
                    If VoucherType = VoucherTypesEnum.IntUpdationBatchSelCusVchr_A And mvarSchemeNature = "D" Then
                        mvarInterestDebitToAccount = 0
                    End If

                    ' For matured deposits that are not prefex, the debit is replaced, not added
                    ' to, which drops the value from the negative-credit step. Profit and loss is
                    ' then added at the jump label.
                    If IsMatured = True Then
                        If mvarSchemeNature <> "D" Then
                            If mvarSchemeNature = "R" Then ' MSR Deposit 
                                ' RD deposits use this formula whatever the voucher type.
                                mvarInterestDebitToAccount = mvarMaturityAmount - mvarDepositAmount - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount - mvarTDSRecoverable
                            ElseIf VoucherType = VoucherTypesEnum.Maturity_A Then
                                If mvarPartWithdrawal > 0 Then
                                    If (New dAccountType).IsActypeFlexi(CInt(mvarScheme)) Then
                                        ' Flexi schemes with a part withdrawal keep the debit
                                        ' worked out above, and profit and loss is still added to
                                        ' it.
                                        GoTo SKIP_MATURED_DEBIT
                                    End If
                                End If
                                If GetBankNature() = BankNatureEnum.Mumbai AndAlso gBankingMethod(Acno) > 0 Then
                                    mvarInterestDebitToAccount = mvarMaturityAmount + mvarInterestAmount - mvarDepositAmount - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount - mvarTDSRecoverable - mvarTdsMaturity
                                Else
                                    mvarInterestDebitToAccount = mvarMaturityAmount - mvarDepositAmount - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount - mvarTDSRecoverable - mvarTdsMaturity
                                End If
                            ElseIf VoucherType = VoucherTypesEnum.DepositLoanCreation_A And GetBankNature() = BankNatureEnum.Mumbai AndAlso gBankingMethod(Acno) > 0 Then
                                mvarInterestDebitToAccount = mvarMaturityAmount + mvarInterestAmount - mvarDepositAmount - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount - mvarTDSRecoverable - mvarTdsMaturity
                            ElseIf VoucherType = VoucherTypesEnum.DepositLoanCreation_A And GetBankNature() = BankNatureEnum.Nepal Then
                                ' The Nepal and default formulas are the same except that the
                                ' default does not deduct maturity TDS.
                                mvarInterestDebitToAccount = mvarMaturityAmount - (mvarDepositAmount - mvarPartWithdrawal) - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount - mvarTDSRecoverable - mvarTdsMaturity
                            Else
                                mvarInterestDebitToAccount = mvarMaturityAmount - (mvarDepositAmount - mvarPartWithdrawal) - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount - mvarTDSRecoverable
                            End If
SKIP_MATURED_DEBIT:
                            ' Interest recovered to profit and loss is also debited from the
                            ' account, so both legs of the recovery balance.
                            mvarInterestDebitToAccount = mvarInterestDebitToAccount + mvarInterestCreditToPL
                        End If
                    End If

                    ' The debit is floored at 0, and the interest-payable debit is set equal to
                    ' it.
                    If mvarInterestDebitToAccount < 0 Then
                        mvarInterestDebitToAccount = 0
                    End If
                    mvarInterestDebitToPayable = mvarInterestDebitToAccount
                    ' A matured deposit whose provision date is on or after maturity, and whose
                    ' profit-and-loss figure equals paid less new interest, moves that amount to
                    ' the provision credit to payable instead.
                    If IsMatured And ProvisionDate >= MaturityDate And (mvarInterestCreditToPL = (mvarInterestPaid - NewInterest)) And (mvarInterestProvisionCreditToPayable = 0) Then
                        mvarInterestProvisionCreditToPayable = mvarInterestCreditToPL
                        mvarInterestCreditToPL = 0
                    End If
                    ' Existing provision is reversed: debited from payable and credited to profit
                    ' and loss.
                    If mvarInterestProvision <> 0 Then
                        mvarInterestProvisionDebitToPayable = mvarInterestProvision
                        mvarInterestProvisionCreditToPL = mvarInterestProvision
                    End If

                    ' An overdue deposit debits the whole net payable from the overdue account at
                    ' first.
                    If IsOverdue = True Then
                        mvarAmountDebitToOverDueAccount = NetPayable
                        rsClsAT = New bAccountType
                        If rsClsAT.GetRecord(mvarScheme, pCurrencyCode) Then
                            ' When the scheme has an overdue GL that differs from the overdue
                            ' interest GL, the interest share is split out and taken off the
                            ' principal overdue debit.
                            If rsClsAT.OverdueGLAccount <> 0 And rsClsAT.OverdueGLAccount <> rsClsAT.OverdueIntGLAccount Then
                                mvarInterestDebitToOverdueAccount = mvarMaturityAmount - (mvarDepositAmount - mvarPartWithdrawal) - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount - mvarTDSRecoverable
                                mvarAmountDebitToOverDueAccount = mvarAmountDebitToOverDueAccount - mvarInterestDebitToOverdueAccount
                            Else
                                mvarInterestDebitToOverdueAccount = 0
                            End If
                        End If
                        ' The object is released here because it is reused for the scheme lookup
                        ' above and at the end of the method.
                        rsClsAT = Nothing
                    End If

                    ' Excess interest is posted as a debit to profit and loss and a credit to
                    ' payable.
                    If ExInterest <> 0 Then
                        mvarExcessInterestDebitToPL = ExInterest
                        mvarExcessInterestCreditToPayable = ExInterest
                    End If

                    ' The renewal amount is split into deposit principal, interest payable and any
                    ' excess over maturity. Principal 10000, payable 500 and amount 10300 give
                    ' 10000 from principal and 300 from payable, leaving 200. An amount of 10700
                    ' gives 500 from payable and 200 over maturity.
                    If VoucherType = VoucherTypesEnum.DepositLoanCreation_A Then
                        If TrnAmount > mvarAmountDebitCredit Then
                            mvarRenewAmtFromDepositAmt = mvarAmountDebitCredit
                            If TrnAmount <= mvarAmountDebitCredit + mvarInterestDebitToPayable + ExInterest Then
                                ' voucher amount provided covers some/full interest
                                mvarInterestDebitToPayable = mvarInterestDebitToPayable - (TrnAmount - mvarAmountDebitCredit)
                                mvarInterestDebitToAccount = mvarInterestDebitToPayable
                                mvarRenewAmtFromIntPayable = TrnAmount - mvarAmountDebitCredit
                                ' With maturity TDS, the account debit falls by the TDS and the
                                ' renewal taken from interest payable rises by the same amount.
                                If TdsMaturity <> 0 Then
                                    mvarInterestDebitToAccount = mvarInterestDebitToAccount - mvarTdsMaturity
                                    mvarRenewAmtFromIntPayable = mvarRenewAmtFromIntPayable + mvarTdsMaturity
                                End If
                            Else
                                ' voucher amount provided does not cover full interest
                                mvarRenewAmtFromIntPayable = mvarInterestDebitToPayable
                                mvarInterestDebitToPayable = 0
                                mvarInterestDebitToAccount = mvarInterestDebitToPayable
                                mvarRenewAmtOverMaturity = TrnAmount - mvarRenewAmtFromIntPayable - mvarAmountDebitCredit
                            End If
                        ElseIf TrnAmount <= mvarAmountDebitCredit Then
                            ' voucher amount provided covers part/full deposit amount
                            mvarRenewAmtFromDepositAmt = TrnAmount
                            ' The part of the principal not renewed stays on the principal leg. An
                            ' amount of 6000 against 10000 leaves 4000.
                            mvarAmountDebitCredit = mvarAmountDebitCredit - mvarRenewAmtFromDepositAmt
                        End If 'If TrnAmount > mvarAmountDebitCredit Then
                        ' For loan creation, maturity TDS is added to the profit-and-loss credit.
                        If mvarTdsMaturity <> 0 Then
                            mvarInterestCreditToPL = mvarInterestCreditToPL + mvarTdsMaturity
                        End If
                    End If

            End Select
            ' Both records are released on the normal path.
            rsClsAT = Nothing
            rsATBr = Nothing
        Catch ex As Exception
            ' The error is wrapped with the method and module names before it is rethrown.
            Throw LANVOVEXError(ex, "CalculateValuesForTransaction", g_modName)
        End Try
    End Sub
End Class
