' Updates the in-memory deposit master held in objDeposit with an interest amount, and splits a
' loan credit amount into charges, penal, interest and principal. UpdateDepositMstForDrIntGB adds
' the interest and tax to the deposit's running totals and moves its next provision due date, and
' it treats pApplyOrProv 1 and 2 differently. FillLoanInfoCommon first zeroes the shared fields
' vsCharges3, vsPenal3, vsInterest3, vsPrincipal3 and vsReceivableNPAInt. It then passes the
' amount either to FillLoanInfo or to ShowExtraLoanDtl, which calls FillLoanRepaymentForBRISAREL,
' and callers read the split back from those fields. IsPELAcRegular and IsJPSAcRegular query the
' pelcontribution table for one account and judge the account regular over a period from
' contribution counts, instalment days and withdrawal counts. Caught exceptions are rethrown
' wrapped by LANVOVEXError.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports iCBSData.WrapperDB
Imports Solroza.Banking.CBS.Data.WrapperDB
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSProc.RecoveryModule
Partial Public Class bFDInterest
    Inherits BusinessCommon

    ''' <summary>
    ''' Changes only the shared objDeposit object, in memory. pApplyOrProv 1 updates the totals and
    ''' the dates unconditionally. pApplyOrProv 2 updates them only when vblnIsCalledFromDayBegin is
    ''' True. Any other value changes nothing.
    ''' </summary>
    Private Function UpdateDepositMstForDrIntGB(ByVal PDate As Date, ByVal pIntAmt As Decimal, ByVal pApplyOrProv As Byte, Optional ByVal pIsTDSApply As Boolean = False, Optional ByVal pTDSAmt As Decimal = 0, Optional ByVal pNewMatAmt As Decimal = 0, Optional ByVal pCurIntPaid As Decimal = 0, Optional ByVal pTDSRecoverable As Decimal = 0) As Boolean
        Try
            Dim objDepMst As bDepositMaster


            If pApplyOrProv = 1 Then
                objDepMst = objDeposit
                ' The provision date never passes maturity. For example, PDate 15 July against a
                ' maturity of 30 June records 30 June.
                If PDate > objDepMst.MaturityDate Then
                    objDepMst.ProvisionDate = objDepMst.MaturityDate
                Else
                    objDepMst.ProvisionDate = PDate
                End If
                objDepMst.AccumulateInterest = objDepMst.AccumulateInterest + pIntAmt
                ' Deposits whose InterestIndicator is anything other than 1 also add pCurIntPaid
                ' to InterestPaid and move InterestPaidDate to the (capped) provision date.
                If objDepMst.InterestIndicator <> 1 Then
                    'Only for cummulative deposits
                    objDepMst.InterestPaid = objDepMst.InterestPaid + pCurIntPaid
                    objDepMst.InterestPaidDate = objDepMst.ProvisionDate
                End If
                objDepMst.FiscalAmount = objDepMst.FiscalAmount + pIntAmt
                ' TaxAmount and TDSRecoverable are replaced with this run's values, while the
                ' other tax fields accumulate. CummulativeTax adds only the net figure. For
                ' example, tax 100 with 30 recoverable adds 70 to CummulativeTax, adds 100 to
                ' YearlyTax and TDSReceived, and sets TDSRecoverable to 30.
                If pIsTDSApply = True Then
                    objDepMst.TaxAmount = pTDSAmt
                    objDepMst.CummulativeTax = objDepMst.CummulativeTax + pTDSAmt - pTDSRecoverable
                    objDepMst.YearlyTax = objDepMst.YearlyTax + pTDSAmt
                    objDepMst.TDSReceived = objDepMst.TDSReceived + pTDSAmt
                    objDepMst.TDSRecoverable = pTDSRecoverable
                End If
                objDepMst.TdsMaturity = objDepMst.TdsMaturity + pNewMatAmt
                ' The next due date counts from PDate, not from the capped ProvisionDate.
                ' Frequency codes 1 to 4 add 1, 3, 6 or 12 months, and code 5 adds one day. Any
                ' other code leaves ProvisionDueDate as it was.
                If objDepMst.InterestFrequency = 1 Then
                    objDepMst.ProvisionDueDate = DateAdd(DateInterval.Month, 1, PDate)
                ElseIf objDepMst.InterestFrequency = 2 Then
                    objDepMst.ProvisionDueDate = DateAdd(DateInterval.Month, 3, PDate)
                ElseIf objDepMst.InterestFrequency = 3 Then
                    objDepMst.ProvisionDueDate = DateAdd(DateInterval.Month, 6, PDate)
                ElseIf objDepMst.InterestFrequency = 4 Then
                    objDepMst.ProvisionDueDate = DateAdd(DateInterval.Month, 12, PDate)
                ElseIf objDepMst.InterestFrequency = 5 Then
                    objDepMst.ProvisionDueDate = DateAdd(DateInterval.Day, 1, PDate)
                End If
                ' For non-daily frequencies, when IntOnPartyQtr is 0 or CummulativeNoncummulative
                ' is 1, the due date moves within its month to a month end. February in a year
                ' divisible by 4 gets day 29, and other months take the day from LDay. For
                ' example, PDate 10 Nov 2023, quarterly, gives 10 Feb 2024 and then 29 Feb 2024.
                If objDepMst.InterestFrequency <> 5 Then
                    If objAcType.IntOnPartyQtr = 0 Or objAcType.CummulativeNoncummulative = 1 Then
                        If DateAndTime.Month(objDepMst.ProvisionDueDate) = 2 And _
                        DateAndTime.Year(objDepMst.ProvisionDueDate) Mod 4 = 0 Then
                            objDepMst.ProvisionDueDate = New DateTime(CType(objDepMst.ProvisionDueDate, Date).Year, CType(objDepMst.ProvisionDueDate, Date).Month, 29)
                        Else
                            objDepMst.ProvisionDueDate = New DateTime(CType(objDepMst.ProvisionDueDate, Date).Year, CType(objDepMst.ProvisionDueDate, Date).Month, LDay(CType(objDepMst.ProvisionDueDate, Date).Month))
                        End If
                    End If
                End If
                ' This cap runs after the month-end move, so a due date pushed past maturity falls
                ' back to MaturityDate itself.
                If CDate(objDepMst.ProvisionDueDate) > CDate(objDepMst.MaturityDate) Then
                    objDepMst.ProvisionDueDate = objDepMst.MaturityDate
                End If
                ' Only the local reference is dropped; objDeposit still holds every change made
                ' above.
                objDepMst = Nothing
            ElseIf pApplyOrProv = 2 Then
                objDepMst = objDeposit

                ' Compared with path 1, this block also adds to InterestAmount and resets
                ' InterestProvision to 0. It sets ProvisionDate to PDate without the maturity cap
                ' and leaves InterestPaidDate alone. When the flag is False, only the INDUS step
                ' below runs.
                If vblnIsCalledFromDayBegin = True Then
                    objDepMst.InterestAmount = objDepMst.InterestAmount + pIntAmt
                    objDepMst.ProvisionDate = PDate
                    objDepMst.AccumulateInterest = objDepMst.AccumulateInterest + pIntAmt
                    objDepMst.FiscalAmount = objDepMst.FiscalAmount + pIntAmt
                    If objDepMst.InterestIndicator <> 1 Then
                        'Only for cummulative deposits
                        objDepMst.InterestPaid = objDepMst.InterestPaid + pCurIntPaid
                    End If
                    If pIsTDSApply = True Then
                        objDepMst.TaxAmount = pTDSAmt
                        objDepMst.CummulativeTax = objDepMst.CummulativeTax + pTDSAmt - pTDSRecoverable
                        objDepMst.YearlyTax = objDepMst.YearlyTax + pTDSAmt
                        objDepMst.TDSReceived = objDepMst.TDSReceived + pTDSAmt
                        objDepMst.TDSRecoverable = pTDSRecoverable
                    End If
                    objDepMst.TdsMaturity = objDepMst.TdsMaturity + pNewMatAmt
                    objDepMst.ProvisionDate = PDate
                    ' Clearing InterestProvision after adding pIntAmt to the totals keeps a second
                    ' run from counting the same provision again.
                    objDepMst.InterestProvision = 0
                    If objDepMst.InterestFrequency = 1 Then
                        objDepMst.ProvisionDueDate = DateAdd(DateInterval.Month, 1, PDate)
                    ElseIf objDepMst.InterestFrequency = 2 Then
                        objDepMst.ProvisionDueDate = DateAdd(DateInterval.Month, 3, PDate)
                    ElseIf objDepMst.InterestFrequency = 3 Then
                        objDepMst.ProvisionDueDate = DateAdd(DateInterval.Month, 6, PDate)
                    ElseIf objDepMst.InterestFrequency = 4 Then
                        objDepMst.ProvisionDueDate = DateAdd(DateInterval.Month, 12, PDate)
                    ElseIf objDepMst.InterestFrequency = 5 Then
                        objDepMst.ProvisionDueDate = DateAdd(DateInterval.Day, 1, PDate)
                    End If
                    If objDepMst.InterestFrequency <> 5 Then
                        If objAcType.IntOnPartyQtr = 0 Or objAcType.CummulativeNoncummulative = 1 Then
                            If DateAndTime.Month(objDepMst.ProvisionDueDate) = 2 And _
                            DateAndTime.Year(objDepMst.ProvisionDueDate) Mod 4 = 0 Then
                                objDepMst.ProvisionDueDate = New DateTime(CType(objDepMst.ProvisionDueDate, Date).Year, CType(objDepMst.ProvisionDueDate, Date).Month, 29)
                            Else
                                objDepMst.ProvisionDueDate = New DateTime(CType(objDepMst.ProvisionDueDate, Date).Year, CType(objDepMst.ProvisionDueDate, Date).Month, LDay(CType(objDepMst.ProvisionDueDate, Date).Month))
                            End If
                        End If
                    End If
                    If CDate(objDepMst.ProvisionDueDate) > CDate(objDepMst.MaturityDate) Then
                        objDepMst.ProvisionDueDate = objDepMst.MaturityDate
                    End If
                End If

                ' EnticipatedInterest is overwritten, not added to, and this happens for INDUS
                ' whether or not the day-begin block ran.
                If GetBankNature() = BankNatureEnum.INDUS Then
                    objDepMst.EnticipatedInterest = pIntAmt
                End If
                objDepMst = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDepositMst", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns nothing directly; the split of pAmount is left in the shared vs fields for the
    ''' caller to read.
    ''' </summary>
    Private Sub FillLoanInfoCommon(ByVal bytGenerateRecPayvch As Byte, ByRef pobjAccounts As bAccounts, ByVal pAmount As Decimal, ByVal pWorkingDate As Date, Optional ByVal mLoanRepayWithBreakup As Short = 0)
        Const cModuleName = "FillLoanInfoCommon"
        Try
            ' Zeroing first matters because each path fills only some fields. ShowExtraLoanDtl
            ' never sets vsCharges3, and FillLoanInfo never sets vsReceivableNPAInt or exits early
            ' when there is no loan record, so stale values from a previous account would
            ' otherwise remain.
            Call ClearViewStateForLoan()
            Dim lProcessFlag As Integer
            If mLoanRepayWithBreakup = 1 OrElse (GetBankNature() = BankNatureEnum.BRISAREL) OrElse (GetBankNature() = BankNatureEnum.PRIDAVIO) OrElse (GetBankNature() = BankNatureEnum.SELTATRO) Then
                lProcessFlag = 1
            Else
                lProcessFlag = 0
            End If
            ' The breakup path needs both the flag and bytGenerateRecPayvch equal to 1; every
            ' other combination uses the simpler FillLoanInfo split.
            If (lProcessFlag = 1 And bytGenerateRecPayvch = 1) Then
                ShowExtraLoanDtl(pobjAccounts, pAmount, pWorkingDate)
            Else
                FillLoanInfo(pobjAccounts, pAmount)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, cModuleName, g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Rereads the loan record by account number and allocates pAmount in a fixed order of charges,
    ''' penal, interest and then principal. Each outstanding figure is due minus recovered, and the
    ''' result goes to vsCharges3, vsPenal3, vsInterest3 and vsPrincipal3.
    ''' </summary>
    Private Sub FillLoanInfo(ByRef pobjAccounts As bAccounts, ByVal pAmount As Decimal)

        Dim mAcno As Double
        Dim mAmtToShow As Decimal
        Dim mRepPattern As String = String.Empty

        Dim Charges As Decimal
        Dim Penal As Decimal
        Dim Interest As Decimal
        Dim Principal As Decimal
        Dim InstallmentAmount As Decimal
        Dim DueSilentCharges As Decimal
        Dim DueSilentInterest As Decimal
        Dim DueSilentPenal As Decimal
        Dim DueInstallments As Integer
        Dim DueCharges As Decimal
        Dim DuePenal As Decimal
        Dim DueInterest As Decimal
        Dim DuePrinciple As Decimal
        Dim RecCharges As Decimal
        Dim RecPenal As Decimal
        Dim RecInterest As Decimal
        Dim RecPrinciple As Decimal
        Dim bLoanDetails As bLoanDetails

        Try
            mAcno = pobjAccounts.AcNo
            mAmtToShow = pAmount
            mRepPattern = pobjAccounts.LoanDetails.LoanRepPattern
            If mRepPattern = "" Then
                mRepPattern = pobjAccounts.AccountType.LoanRepPattern
            End If
            If mRepPattern = "" Then
                mRepPattern = "2341"
            End If
            bLoanDetails = New bLoanDetails
            ' With no loan record the method returns before touching the shared fields, so they
            ' keep whatever ClearViewStateForLoan or an earlier call left.
            If bLoanDetails.GetRecord(mAcno) = False Then
                bLoanDetails = Nothing
                Exit Sub
            End If
            With bLoanDetails
                InstallmentAmount = .InstalmentAmount
                DueSilentCharges = .DueSilentCharges
                DueSilentPenal = .DueSilentPenal
                DueSilentInterest = .DueSilentInterest
                DueInstallments = .DueInstalment - .PaidInstalment
                DueCharges = .DueCharges
                RecCharges = .RecCharges
                ' Outstanding charges, penal and interest are floored at 0, so an over-recovered
                ' component takes nothing from the amount. Outstanding principal is not floored.
                Charges = .DueCharges - .RecCharges
                If Charges < 0 Then
                    Charges = 0
                End If
                DuePenal = .DuePenal
                RecPenal = .RecPenal
                Penal = .DuePenal - .RecPenal
                If Penal < 0 Then
                    Penal = 0
                End If
                DueInterest = .DueInterest
                RecInterest = .RecInterest
                Interest = .DueInterest - .RecInterest
                If Interest < 0 Then
                    Interest = 0
                End If
                DuePrinciple = .DuePrinciple
                RecPrinciple = .RecPrinciple
                Principal = .DuePrinciple - .RecPrinciple
                ' When InterestIndDr is 1 or 2 and GetBankNature() is not 9, the whole amount
                ' counts as principal and the other components are zeroed.
                If pobjAccounts.AccountMaster.InterestIndDr = 1 Or pobjAccounts.AccountMaster.InterestIndDr = 2 Then
                    If (GetBankNature() <> 9) Then
                        Charges = 0
                        Interest = 0
                        Penal = 0
                        Principal = pAmount
                    Else
                        ' Charges come first and are capped at the amount. Penal and interest are
                        ' cut back to what the earlier parts leave when they exceed it. Principal is
                        ' the remainder; for example, 1000
                        ' against 50 charges, 20 penal and 300 interest leaves 630 principal.
                        If Charges > pAmount Then
                            Charges = pAmount
                        End If
                        DueCharges = (DueCharges - RecCharges) - Charges
                        If Penal > pAmount - Charges Then
                            Penal = pAmount - Charges
                            If Penal < 0 Then
                                Penal = 0
                            End If
                        End If
                        DuePenal = (DuePenal - RecPenal) - Penal
                        If Interest > pAmount - (Charges + Penal) Then
                            Interest = pAmount - (Charges + Penal)
                            If Interest < 0 Then
                                Interest = 0
                            End If
                        End If
                        DueInterest = (DueInterest - RecInterest) - Interest
                        Principal = pAmount - ((Charges + Penal) + Interest)
                        DuePrinciple = (DuePrinciple - RecPrinciple) - Principal
                    End If
                Else
                    ' This is the same waterfall as the bank-nature-9 branch. For example, 60
                    ' against 50 charges, 20 penal and 300 interest gives charges 50, penal cut to
                    ' 10, interest 0 and principal 0. Principal is whatever remains and is not
                    ' limited by the outstanding principal.
                    If Charges > pAmount Then
                        Charges = pAmount
                    End If
                    DueCharges = (DueCharges - RecCharges) - Charges
                    If Penal > pAmount - Charges Then
                        Penal = pAmount - Charges
                        If Penal < 0 Then
                            Penal = 0
                        End If
                    End If
                    DuePenal = (DuePenal - RecPenal) - Penal
                    If Interest > pAmount - (Charges + Penal) Then
                        Interest = pAmount - (Charges + Penal)
                        If Interest < 0 Then
                            Interest = 0
                        End If
                    End If
                    DueInterest = (DueInterest - RecInterest) - Interest
                    Principal = pAmount - ((Charges + Penal) + Interest)
                    DuePrinciple = (DuePrinciple - RecPrinciple) - Principal
                End If
            End With
            ' These class-level fields are the method's only output and are read by the caller
            ' after FillLoanInfoCommon returns.
            vsCharges3 = Charges
            vsPenal3 = Penal
            vsInterest3 = Interest
            vsPrincipal3 = Principal


            bLoanDetails = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLoanInfo", g_modName)
        End Try

    End Sub



    ''' <summary>
    ''' For loan accounts, vsPrincipal3 is first set to the outstanding principal. It is then
    ''' replaced by the remainder that FillLoanRepaymentForBRISAREL returns in mTAmt, so the
    ''' waterfall decides the final value.
    ''' </summary>
    Private Sub ShowExtraLoanDtl(ByRef pObjAccount As bAccounts, ByVal pAmount As Decimal, ByVal pWorkingDate As Date)
        Dim mTAmt As Decimal
        Dim DueExtracurrInt As Decimal


        Dim mOddPeriodInt, mDueCurrInt, mInsuChg, mOthChg, mSuspendInt, mReceivableNPAInt, mBackInt, mRevInt As Decimal

        Const cModuleName = "ShowExtraLoanDtl"
        Dim CreditAmount As Decimal = pAmount
        Try
            If pObjAccount.BaseType = BaseTypeEnum.LoanAccounts Then
                vsPrincipal3 = pObjAccount.LoanDetails.DuePrinciple - pObjAccount.LoanDetails.RecPrinciple
            ElseIf pObjAccount.BaseType = BaseTypeEnum.Advance Then
            End If

            ' Arguments bind by position, so the local names differ from the roles they receive.
            ' mOddPeriodInt receives decRecExtraCurInt, mSuspendInt receives decRecCurInt,
            ' mBackInt receives decRecExtraInt, mRevInt receives decRecInt and mReceivableNPAInt
            ' receives decRecNPAInt.
            FillLoanRepaymentForBRISAREL(pObjAccount.AcNo, CreditAmount, pObjAccount, DueExtracurrInt, mDueCurrInt, mInsuChg, mOthChg, mBackInt, mRevInt, mOddPeriodInt, mSuspendInt, mReceivableNPAInt, mTAmt, "", pWorkingDate)


            'recalculation
            vsPenal3 = mOddPeriodInt
            ' Interest and penal here are only the parts collected from interest accrued till the
            ' working date. vsCharges3 is not set on this path and stays 0 from
            ' ClearViewStateForLoan.
            vsInterest3 = mSuspendInt
            vsReceivableNPAInt = mReceivableNPAInt
            vsPrincipal3 = mTAmt

        Catch ex As Exception
            Throw LANVOVEXError(ex, cModuleName, g_modName)
        End Try

    End Sub
    ''' <summary>
    ''' Allocates decVoucherAmount in a fixed order. The order is reversed interest, unrecovered
    ''' other charges, insurance, appraisal charges, unrecovered extra interest, unrecovered
    ''' interest, interest accrued till pWorkingDate (extra, then current), NPA interest, and
    ''' finally principal. Each step takes the smaller of its outstanding amount and what is left,
    ''' and reports that amount through its ByRef output.
    ''' </summary>
    Private Function FillLoanRepaymentForBRISAREL(ByVal dblAcno As Double, ByVal decVoucherAmount As Decimal,
                                           ByVal pObjAccount As bAccounts, ByRef decDueExtraCurrInt As Decimal,
                                           ByRef decDueCurrInt As Decimal, ByRef decRecInsuChg As Decimal,
                                           ByRef decRecOthChg As Decimal, ByRef decRecExtraInt As Decimal, ByRef decRecInt As Decimal,
                                           ByRef decRecExtraCurInt As Decimal, ByRef decRecCurInt As Decimal, ByRef decRecNPAInt As Decimal,
                                           ByRef decRecPrincipal As Decimal, ByRef strError As String, ByRef pWorkingDate As Date,
                                           Optional ByRef decRecRevInt As Decimal = 0, Optional ByRef decRecAprisalchg As Decimal = 0, Optional ByRef decReceivedLoanRebat As Decimal = 0) As Boolean
        Dim decInsuChg As Decimal, decDueNPAInt As Decimal, decUnrecOthChg As Decimal
        Dim decUnRecExtraInt As Decimal, decUnRecInt As Decimal
        Dim decRevInt As Decimal
        Dim decRecAmt, decPrincipal, decAppraisalchg, decDueExtraCurrIntCR As Decimal
        Try
            decRecRevInt = 0

            decInsuChg = pObjAccount.AccountMaster.InsuranceChg 'decdual
            decDueNPAInt = pObjAccount.AccountMaster.NPAInterest 'dbeInteAmt
            decUnrecOthChg = pObjAccount.AccountMaster.UnrecoverCharg 'decunrecoth
            decUnRecExtraInt = pObjAccount.AccountMaster.PenalInterestInd7  'decunrecex
            decUnRecInt = pObjAccount.AccountMaster.InterestInd7  'decunRecinte
            decRevInt = pObjAccount.AccountMaster.RevInterestInd7  'decreceivable

            If GetBankNature() = BankNatureEnum.BRISAREL Then
                ' Only BRISAREL collects appraisal charges; for every other bank nature
                ' decAppraisalchg stays 0 and that step takes nothing.
                decAppraisalchg = CDec(Val(pObjAccount.AccountMaster.BCIssueCharges & ""))
            End If
            If pObjAccount.BaseType = BaseTypeEnum.LoanAccounts Then
                decPrincipal = pObjAccount.LoanDetails.DuePrinciple - pObjAccount.LoanDetails.RecPrinciple
            ElseIf pObjAccount.BaseType = BaseTypeEnum.Advance Then
                decPrincipal = pObjAccount.AccountMaster.ClearBalance
            End If

            ' decRecAmt is the unallocated balance, and each step takes at most what is left. For
            ' example, 1000 against reversed interest 100, other charges 50, extra interest 200,
            ' interest 400, accrued extra 30, accrued current 120 and NPA 150 leaves 100 for NPA
            ' and 0 for principal.
            decRecAmt = decVoucherAmount

            'Revintrest
            If decRevInt > decRecAmt Then
                decRevInt = decRecAmt
                decRecAmt = 0
            Else
                decRecAmt = decRecAmt - decRevInt
            End If
            decRecRevInt = decRevInt
            'Debit other charges
            If decUnrecOthChg > decRecAmt Then
                decUnrecOthChg = decRecAmt
                decRecAmt = 0
            Else
                decRecAmt = decRecAmt - decUnrecOthChg
            End If

            decRecOthChg = decUnrecOthChg

            'Debit insurance charges
            If decInsuChg > decRecAmt Then
                decInsuChg = decRecAmt
                decRecAmt = 0
            Else
                decRecAmt = decRecAmt - decInsuChg
            End If

            decRecInsuChg = decInsuChg
            'Debit appraisal charges

            If decAppraisalchg > decRecAmt Then
                decAppraisalchg = decRecAmt
                decRecAmt = 0
            Else
                decRecAmt = decRecAmt - decAppraisalchg
            End If

            decRecAprisalchg = decAppraisalchg

            'Debit extra interest
            If decUnRecExtraInt > decRecAmt Then
                decUnRecExtraInt = decRecAmt
                decRecAmt = 0
            Else
                decRecAmt = decRecAmt - decUnRecExtraInt
            End If

            decRecExtraInt = decUnRecExtraInt

            'Debit current interest
            If decUnRecInt > decRecAmt Then
                decUnRecInt = decRecAmt
                decRecAmt = 0
            Else
                decRecAmt = decRecAmt - decUnRecInt
            End If

            decRecInt = decUnRecInt

            ' Interest is accrued till the working date only when ApplyIntAtTran is 1 and money is
            ' still unallocated. Loan accounts additionally need IntOnEMIBasis 0, or IntOnEMIBasis
            ' 1 with InstallmentType 1. The values in decDueCurrInt and decDueExtraCurrInt after
            ' the call are what the accrued-interest steps collect.
            If pObjAccount.AccountType.BaseType = BaseTypeEnum.LoanAccounts Then
                If pObjAccount.AccountType.ApplyIntAtTran = 1 And decRecAmt > 0 And (pObjAccount.AccountType.IntOnEMIBasis = 0 Or (pObjAccount.AccountType.IntOnEMIBasis = 1 And pObjAccount.LoanDetails.InstallmentType = 1)) Then

                    pObjAccount.ApplyDebitInterestTillDate(pObjAccount.AcNo, CByte(pObjAccount.BaseType), _
                            pWorkingDate, decDueCurrInt, decDueExtraCurrInt, 0, 0, False, 0, 0, 0, False, False)
                    ' decDueExtraCurrIntCR keeps the accrued extra interest, which later replaces
                    ' decDueExtraCurrInt before it is collected.
                    decDueExtraCurrIntCR = decDueExtraCurrInt
                    decDueExtraCurrInt = decDueExtraCurrInt
                    decDueCurrInt = decDueCurrInt
                End If
            Else
                If pObjAccount.AccountType.ApplyIntAtTran = 1 And decRecAmt > 0 Then

                    pObjAccount.ApplyDebitInterestTillDate(pObjAccount.AcNo, CByte(pObjAccount.BaseType), _
                            pWorkingDate, decDueCurrInt, decDueExtraCurrInt, 0, 0, False, 0, 0, 0, False, False)
                    decDueExtraCurrIntCR = decDueExtraCurrInt
                    decDueExtraCurrInt = decDueExtraCurrInt
                    decDueCurrInt = decDueCurrInt
                End If
            End If
            If GetBankNature() = BankNatureEnum.SELTATRO Then
                decDueExtraCurrInt = decDueExtraCurrIntCR
                decDueCurrInt = decDueCurrInt

            End If
            ' When no accrual call ran, decDueExtraCurrIntCR is still 0. The caller's
            ' decDueExtraCurrInt is then replaced by 0, while decDueCurrInt keeps whatever the
            ' caller passed in.
            decDueExtraCurrInt = decDueExtraCurrIntCR
            decDueCurrInt = decDueCurrInt
            'Debit due extra curr interest
            If decDueExtraCurrInt > decRecAmt Then
                decDueExtraCurrInt = decRecAmt
                decRecAmt = 0
            Else
                decRecAmt = decRecAmt - decDueExtraCurrInt
            End If
            decRecExtraCurInt = decDueExtraCurrInt

            'Debit due current interest
            If decDueCurrInt > decRecAmt Then
                decDueCurrInt = decRecAmt
                decRecAmt = 0
            Else
                decRecAmt = decRecAmt - decDueCurrInt
            End If

            decRecCurInt = decDueCurrInt
            'Debit NPA interest
            If decDueNPAInt > decRecAmt Then
                decDueNPAInt = decRecAmt
                decRecAmt = 0
            Else
                decRecAmt = decRecAmt - decDueNPAInt
            End If

            ' NPA interest is collected only after every interest accrued on this transaction, so
            ' it gets only what remains.
            decRecNPAInt = decDueNPAInt

            ' Principal receives the whole remainder, with no cap at the outstanding principal.
            decRecPrincipal = decRecAmt


            Return False

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLoanRepaymentForBRISAREL", g_modName)

        Finally

        End Try
    End Function
    ''' <summary>
    ''' Resets the five shared result fields that FillLoanInfo and ShowExtraLoanDtl write, so one
    ''' call's split never leaks into the next.
    ''' </summary>
    Private Sub ClearViewStateForLoan()
        vsCharges3 = 0
        vsPenal3 = 0
        vsInterest3 = 0
        vsPrincipal3 = 0
        vsReceivableNPAInt = 0
    End Sub
    ''' <summary>
    ''' The account is regular only when all three checks pass. It needs enough contribution rows
    ''' for the period's months, no instalment dated after the 1st of its month, and no withdrawals.
    ''' The month filter runs from pFromDate.Month to ptoDate.Month within ptoDate's year.
    ''' </summary>
    Private Function IsPELAcRegular(ByVal pAcNo As Double, ByVal pDepNo As Short, ByVal pFromDate As Date, ByVal ptoDate As Date) As Boolean
        Dim olndtl As dLoanDetails
        Dim dttbl As DataTable
        Try
            Dim str As String
            Try
                olndtl = New dLoanDetails
                str = "select count(*) from pelcontribution where acno = " & pAcNo & " and periodmonth between  " & pFromDate.Month & " and " & ptoDate.Month & " and periodyear = " & ptoDate.Year
                dttbl = Nothing
                dttbl = New DataTable
                dttbl = olndtl.OpenDataTableNew(str)

                If dttbl.Rows.Count > 0 Then
                    ' The number of months needed is DateDiff in months up to the day after
                    ' ptoDate, which counts month boundaries crossed. For example, 1 Apr to 30 Jun
                    ' compares against 1 Jul and needs at least 3 rows.
                    If dttbl.Rows(0)(0) >= DateAndTime.DateDiff(DateInterval.Month, pFromDate, ptoDate.AddDays(1)) Then
                        ' Any matching row whose instdate falls after the 1st of its month makes
                        ' the account irregular.
                        str = "select * from pelcontribution where acno = " & pAcNo & " and periodmonth between  " & pFromDate.Month & " and " & ptoDate.Month & " and periodyear = " & ptoDate.Year & " and day(instdate) >1 "
                        dttbl = Nothing
                        dttbl = New DataTable
                        dttbl = olndtl.OpenDataTableNew(str)
                        If dttbl.Rows.Count > 0 Then
                            IsPELAcRegular = False
                        Else
                            ' isnull makes the sum 0 when no rows match, so an account with no
                            ' withdrawals passes; any positive total fails.
                            str = "select isnull(sum(NoofWith),0) as NoofWith from pelcontribution where acno = " & pAcNo & " and periodmonth between  " & pFromDate.Month & " and " & ptoDate.Month & " and periodyear = " & ptoDate.Year
                            dttbl = Nothing
                            dttbl = New DataTable
                            dttbl = olndtl.OpenDataTableNew(str)
                            If dttbl.Rows.Count > 0 Then
                                If dttbl.Rows(0)(0) > 0 Then
                                    IsPELAcRegular = False
                                Else
                                    IsPELAcRegular = True
                                End If
                            Else
                                IsPELAcRegular = True
                            End If
                        End If
                    Else
                        IsPELAcRegular = False
                    End If
                Else
                    IsPELAcRegular = False
                End If

            Catch ex As Exception
                Throw LANVOVEXError(ex, "IsPELAcRegular", g_modName)
            End Try
        Finally
            olndtl = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Uses the same row-count test as IsPELAcRegular but over whole years from pFromDate.Year to
    ''' ptoDate.Year. It then allows at most one withdrawal in each half-year, months 1 to 6 and 7
    ''' to 12. For example, two withdrawals in March fail, while one in March and one in September
    ''' pass.
    ''' </summary>
    Private Function IsJPSAcRegular(ByVal pAcNo As Double, ByVal pDepNo As Short, ByVal pFromDate As Date, ByVal ptoDate As Date) As Boolean
        Dim olndtl As dLoanDetails
        Dim dttbl As DataTable
        Try
            Dim str As String
            Dim drRecords As DataRow
            Try
                olndtl = New dLoanDetails

                str = "select count(*) from pelcontribution where acno = " & pAcNo & " and periodyear between  " & pFromDate.Year & " and  " & ptoDate.Year
                dttbl = Nothing
                dttbl = New DataTable
                dttbl = olndtl.OpenDataTableNew(str)

                If dttbl.Rows.Count > 0 Then
                    If dttbl.Rows(0)(0) >= DateAndTime.DateDiff(DateInterval.Month, pFromDate, ptoDate.AddDays(1)) Then
                        str = " select periodyear,isnull(sum(NoofWith),0) as NoofWith from pelcontribution where acno = " & pAcNo & " and periodyear between  " & pFromDate.Year & " and  " & ptoDate.Year & " and periodmonth<=6 group by periodyear "
                        dttbl = Nothing
                        dttbl = New DataTable
                        dttbl = olndtl.OpenDataTableNew(str)
                        ' Each row is one year's total for that half. Column 1 is the NoofWith
                        ' sum, and the first year above 1 returns False at once.
                        For Each drRecords In dttbl.Rows
                            If drRecords(1) > 1 Then
                                IsJPSAcRegular = False
                                Exit Function
                            End If
                        Next
                        str = " select periodyear,isnull(sum(NoofWith),0) as NoofWith from pelcontribution where acno = " & pAcNo & "  and periodyear between  " & pFromDate.Year & " and  " & ptoDate.Year & "  and periodmonth>6 group by periodyear "
                        dttbl = Nothing
                        dttbl = New DataTable
                        dttbl = olndtl.OpenDataTableNew(str)
                        For Each drRecords In dttbl.Rows
                            If drRecords(1) > 1 Then
                                IsJPSAcRegular = False
                                Exit Function
                            End If
                        Next
                        IsJPSAcRegular = True
                    Else
                        IsJPSAcRegular = False
                    End If
                Else
                    IsJPSAcRegular = False
                End If


            Catch ex As Exception
                Throw LANVOVEXError(ex, "IsJPSAcRegular", "frmDaySeal")
            End Try
        Finally
            olndtl = Nothing
        End Try
    End Function
End Class
