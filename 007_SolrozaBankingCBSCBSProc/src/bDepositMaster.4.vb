' Derives the deposit properties that depend on the account type and the bank parameters: the
' scheme-nature flags, cash withdrawal limits, the premature interest rate and the NewInterest
' figure. FillOtherProperties reads the account type record for this account's currency and the
' bank parameter record. It then branches on scheme nature, fixed-deposit base type, part
' withdrawal, premature state and maturity state. It relies on the deposit date, amounts,
' installments and maturity date already being set on the instance. FindRate and the premature
' calculators supply the rates and amounts.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Strings
Imports System.Data.SqlClient
Imports System.Configuration
Imports Solroza.Banking.CBS.FunctionHelper
Imports Solroza.Banking.CBS.DAL.DALModule

Partial Public Class bDepositMaster
    Inherits BusinessCommon
    Implements IDisposable
#Region "   Constants                   "

#End Region

#Region "   Private Procedures          "
    'Fills up the Other Properties such as WithdrawalWithInterest, OtherDepositInTDCashLimit, PreMatureInterestRate
    Private Sub FillOtherProperties()
        ' Receives the account type's LoanCategory, which is later compared with the day gap
        ' between deposit and renewal dates; it stays zero when no account type record is found.
        Dim lngMonths As Short

        Dim objAccountType As New bAccountType
        Dim objBankParameters As New bBankParameters

        Try
            objAccountType = New bAccountType
            ' Scheme nature is fetched by account type alone, apart from the currency-specific
            ' record lookup, and it picks the D, R and other branches below.
            mvarSchemeNature = objAccountType.GetSchemeNature(Me.AccountType)

            ' When no record exists for this type and currency, premature compounding defaults on,
            ' interest on interest defaults off, and the premature-month setting keeps its earlier
            ' value.
            If (objAccountType.GetRecord(Me.AccountType, gAcCurrency(mvarAcno))) Then
                mvarPrematureCompoundedReq = IIf(objAccountType.PrematureCompounded = 0, False, True)
                mvarCalcInterestOnIntRest = IIf(objAccountType.CalIntOnIntRest = 0, False, True)
                mvarPremMonthForSimpleInt = objAccountType.LoanClassification
                lngMonths = objAccountType.LoanCategory
            Else
                mvarPrematureCompoundedReq = True
                mvarCalcInterestOnIntRest = False
            End If
            
            mvarWithdrawalWithInterest = IIf(objAccountType.WithdrawalWithInterest = 0, False, True)

            objBankParameters = New bBankParameters
            ' Without a bank parameter record the TD cash limit becomes zero, while the
            ' other-deposit limit keeps its earlier value.
            If (objBankParameters.GetRecord()) Then
                mvarCashWithdrawalLimit = objBankParameters.TDCashLimit
                mvarOtherDepInTDCashLimit = objBankParameters.OtherDepInTDCashLimit
            Else
                mvarCashWithdrawalLimit = 0
            End If


            'calculation of Premature rate will contain RD as well as FD

            objBankParameters = Nothing
            ' Scheme nature D only sets a premature rate; no interest amount or late charges are
            ' worked out on this path.
            If mvarSchemeNature = "D" Then    'Flexi Deposits
                If Me.IsPreMature Then
                    mvarPreMatureInterestRate = FindRate(Me.InterestPattern, Me.DepositDate, Me.DepositAmount, Me.PreMatureMonths, Me.PreMatureDays, True)
                End If
            Else
                ' Only fixed-deposit base types reach the interest logic; other non-D schemes only
                ' get late installment charges, and only when their nature is R.
                If objAccountType.BaseType = BaseTypeEnum.FixedDeposit Then    'TD
                    ' For a part withdrawal, only the premature rate as on the deposit date is
                    ' set, and NewInterest is left unchanged.
                    If Not mvarIsForPartWith Then
                        If Me.IsPreMature Then                          'CASE I 'Account is PreMature
                            If mvarSchemeNature = "R" Then
                                ' For an RD whose type sets PrematureRateForRD to 1, a passed
                                ' maturity date with fewer installments paid than due keeps the
                                ' contracted rate.
                                If (objAccountType.PrematureRateForRD = 1 And CDate(mvarMaturityDate) <= CDate(Me.WorkingDate) And mvarDueInstallament > mvarPaidInstallment) Then
                                    mvarPreMatureInterestRate = CSng(mvarInterestRate)
                                Else
                                    ' A premature rate that is already nonzero is kept, and only
                                    ' zero triggers a lookup by IntRateForPremature.
                                    If mvarPreMatureInterestRate = 0 Then
                                        Select Case mvarIntRateForPremature
                                            Case 0, 2
                                                ' The RD lookup period adds
                                                ' PreMatureFDMonthsAfterRD; for example, 10
                                                ' premature months plus 2 looks up a 12-month rate.
                                                mvarPreMatureInterestRate = FindRate(Me.InterestPattern, Me.DepositDate, Me.DepositAmount, Me.PreMatureMonths + Me.PreMatureFDMonthsAfterRD, Me.PreMatureDays, True)
                                            Case 1
                                                mvarPreMatureInterestRate = CSng(mvarInterestRate)
                                        End Select
                                    End If
                                End If
                            Else
                                If mvarPreMatureInterestRate = 0 Then   'FD
                                    Select Case mvarIntRateForPremature
                                        Case 0, 2
                                            'If Premature Then Deposit Rate As On Deposit Date
                                            If Me.Status = AccountStatusEnum.RenewedAccount And IsDate(Me.RenewalDate) Then
                                                'case when Renewed and Withdrawn after min Prdperiod
                                                If DateDiff(DateInterval.Day, Me.DepositDate, Me.RenewalDate) > lngMonths Then
                                                    ' Renewed more than LoanCategory days after deposit,
                                                    ' the rate is looked up as on the renewal date.
                                                    mvarPreMatureInterestRate = FindRate(Me.InterestPattern, Me.RenewalDate, Me.DepositAmount, Me.PreMatureMonths, Me.PreMatureDays, True)
                                                Else
                                                    mvarPreMatureInterestRate = FindRate(Me.InterestPattern, Me.DepositDate, Me.DepositAmount, Me.PreMatureMonths, Me.PreMatureDays, True)    'Case when Renewed with diff rate and withdrawn before min prdperiod 
                                                End If
                                            Else
                                                mvarPreMatureInterestRate = FindRate(Me.InterestPattern, Me.DepositDate, Me.DepositAmount, Me.PreMatureMonths, Me.PreMatureDays, True)
                                            End If

                                        Case 1
                                            mvarPreMatureInterestRate = CSng(mvarInterestRate)  'If Premature the TD declared rate at the time of opening
                                        Case 3
                                            ' Unlike every other FindRate call here, this one
                                            ' passes False as its last argument.
                                            mvarPreMatureInterestRate = FindRate(Me.InterestPattern, Me.DepositDate, Me.DepositAmount, Me.PreMatureMonths, Me.PreMatureDays, False) 'If Premature then Savings Rate As on Deposit Date
                                        Case 4
                                            'If Premature the Lower of (deposit rate as on deposit date & deposit rate as on working date)
                                            mvarPreMatureInterestRate = FindRate(Me.InterestPattern, Me.DepositDate, Me.DepositAmount, Me.PreMatureMonths, Me.PreMatureDays, True)
                                            ' Case 4 keeps the lower of two lookups; for example,
                                            ' 7.0 as on the deposit date and 6.5 as on the working
                                            ' date gives 6.5.
                                            Dim dblTemp1 As Single = FindRate(Me.InterestPattern, Me.WorkingDate, Me.DepositAmount, Me.PreMatureMonths, Me.PreMatureDays, True)
                                            If mvarPreMatureInterestRate > dblTemp1 Then mvarPreMatureInterestRate = dblTemp1
                                    End Select
                                End If
                            End If
                            'Get the Premature Interest Amount
                            If getBankNature() = 10 And objAccountType.IsOpenEndedFD = 1 And Me.InterestIndicator = 2 Then
                                ' For bank nature 10 with an open-ended FD and interest indicator
                                ' 2, or bank nature 19 with a positive banking method, the stored
                                ' interest amount is used and no premature calculation runs.
                                NewInterest = Me.InterestAmount
                            ElseIf getBankNature() = 19 AndAlso objAccountType.BankingMethod > 0 Then
                                NewInterest = Me.InterestAmount
                            Else
                                If mvarSchemeNature = "R" And objAccountType.CheckTurnOverForDrIntCalc = 1 Then
                                    ' RD types with CheckTurnOverForDrIntCalc compute interest
                                    ' from deposit date to working date at the resolved premature
                                    ' rate. Others use CalculatePrematureInterest in the account's
                                    ' currency. Both pass RDIntOnEntirePeriod.
                                    CalcRDDepIntForPreMature(True, Me.DepositDate, Me.WorkingDate, Me, mvarPreMatureInterestRate, objAccountType.RDIntOnEntirePeriod)
                                Else
                                    CalculatePrematureInterest(gAcCurrency(mvarAcno), objAccountType.RDIntOnEntirePeriod)
                                End If
                                'No premature interest on an RD account up to the maximum installment for interest
                                If mvarSchemeNature = "R" Then
                                    If objAccountType.MaxInstallmentForInterest <> 0 Then
                                        ' The installment cap applies only when the configured
                                        ' bank short name matches one value, ignoring case; a
                                        ' missing setting becomes an empty string through the
                                        ' concatenation.
                                        If (ConfigurationManager.AppSettings("BankShortName") & "").ToUpper() = "TELNOVEL" Then
                                            If mvarPaidInstallment <= objAccountType.MaxInstallmentForInterest Then
                                                mvarPreMatureInterest = 0
                                            End If
                                        End If
                                    End If
                                End If
                                ' NewInterest takes the premature interest after any RD cap has
                                ' zeroed it.
                                NewInterest = mvarPreMatureInterest
                            End If
                        Else                                            'CASE II 'Account is not PreMature
                            ' NewInterest defaults to the stored interest amount and is replaced
                            ' only for a matured, non-overdue account whose provision date is
                            ' before maturity.
                            NewInterest = mvarInterestAmount
                            If Me.IsMatured Then                        'Case IIa 'Account Is At Maturity
                                If Not Me.IsOverdue Then                'Case IIaA 'Overdue Account Does not get Provisions
                                    If Not IsDBNull(mvarProvisionDate) Then         'Case IIaA(i) 'Account is Fully Provisioned
                                        If mvarProvisionDate < mvarMaturityDate Then
                                            If getBankNature() = 19 AndAlso gBankingMethod(Me.Acno) > 0 Then
                                                ' Remaining interest is the maturity amount less net
                                                ' principal, net interest paid, net cumulative tax,
                                                ' tax, penalty and recoverable TDS, each net of its
                                                ' part-withdrawal share. For example, maturity
                                                ' 11,000 and deposit 10,000 with nothing else gives
                                                ' 1,000; this bank-nature-19 branch also adds the
                                                ' stored interest amount.
                                                NewInterest = (mvarMaturityAmount + mvarInterestAmount - (mvarDepositAmount - mvarPartWithdrawal) - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount - Me.mvarTDSRecoverable)
                                            Else
                                                NewInterest = (mvarMaturityAmount - (mvarDepositAmount - mvarPartWithdrawal) - (mvarInterestPaid - mvarPartWithdrawalPaid) - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount - Me.mvarTDSRecoverable)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        mvarPreMatureInterestRate = FindRate(Me.InterestPattern, Me.DepositDate, Me.DepositAmount, Me.PreMatureMonths, Me.PreMatureDays, True)
                    End If
                End If
                If mvarSchemeNature = "R" Then
                    ' Runs for every R scheme, whether or not its base type is a fixed deposit.
                    CalculateLateInstallmentCharges()
                End If
            End If
            objAccountType = Nothing

        Catch ex As Exception
            ' Any failure is rethrown wrapped with the method name and the module name.
            Throw LANVOVEXError(ex, "FillOtherProperties", g_modName)
        Finally

        End Try
    End Sub

#End Region

End Class
