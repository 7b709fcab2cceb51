' Computes fixed and recurring deposit interest figures for the deposit held in the class-level
' objDeposit. These cover maturity interest, provision date ranges, the balance used for interest
' and capped daily products, and it also writes the tax deducted at source record for an interest
' posting. Most methods read deposit and account type objects that must already be loaded, so they
' depend on state set elsewhere in the class. DayBeginFDInt is the single-account entry point: it
' narrows the calculation range to one account and deposit, raises the day-begin flag, runs
' CalculateInt and returns the accumulated total. CheckDateForCalculation reads that flag to
' decide how the period end is capped.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bFDInteresEVBEFEN
    Inherits BusinessCommon


    ''' <summary>
    ''' Current deposit, read by Maturity, AddRecToTDSMaster, CheckDateForCalculation,
    ''' fGetMultipleIntAplAc and ChkDailyProdWithCtrl, so it must hold the deposit being processed
    ''' before any of them is called.
    ''' </summary>
    Private objDeposit As New bDepositMaster
    ''' <summary>
    ''' Account type settings: a SchemeNature of "R" selects recurring-deposit handling, and the
    ''' interest caps in ChkDailyProdWithCtrl come from here.
    ''' </summary>
    Private objAcType As New bAccountType
    Private objAcTypeBr As New bAccountTypeBr
    Private mvarIntPayDtls As New bInterestPaymentDetail
    ''' <summary>
    ''' Days per month for a non-leap year, filled by the constructor at indexes 1 to 12; index 0 is
    ''' not set.
    ''' </summary>
    Private LDay(12) As Short

    ''' <summary>
    ''' Returns the interest for the period from ddat to mdat, and reports through IsLastIntPay
    ''' whether this is the final payment at maturity.
    ''' </summary>
    Public Function Maturity(ByVal tamt As Decimal, ByVal PrMon As Short, ByVal prday As Short, ByVal ddat As Date, ByVal mdat As Date, ByVal Rate_Renamed As Decimal, ByVal IIc As Short, ByVal Freq As Short, ByVal IRef As Short, ByVal iamt As Decimal, Optional ByRef IsLastIntPay As Boolean = False) As Double
        Dim nlpAmount As Decimal
        Try
            ' Final payment case: provision is due at maturity and mdat has reached it, so the
            ' result is whatever the maturity amount exceeds the net principal by.
            If (objDeposit.MaturityDate = objDeposit.ProvisionDueDate) And (mdat >= objDeposit.MaturityDate) Then
                With objDeposit
                    IsLastIntPay = True
                    ' Net principal after partial withdrawals, paid interest, tax and penalty,
                    ' each taken net of its partial-withdrawal share. Example: deposit 10000,
                    ' interest paid 500, tax 50, nothing withdrawn or penalised gives 9450, and a
                    ' maturity amount of 11000 then returns 1550.
                    nlpAmount = (.DepositAmount - .PartWithdrawal) - (.InterestPaid - .PartWithdrawalPaid) - (.CummulativeTax - .PartWithdrawalTax) - .PenalAmount
                    nlpAmount = .MaturityAmount - nlpAmount
                End With
                Maturity = CDbl(nlpAmount)
                Exit Function
            End If

            IsLastIntPay = False
            If objDeposit.InterestIndicator = FDIntIndEnum.Cummulative Then
                With objDeposit
                    ' Cumulative deposits with a per-deposit interest-date reference use the
                    ' non-cumulative routine on the full deposit amount, starting the day before
                    ' ddat so that ddat itself is counted.
                    If .InterestReference = EnumTDInterestReference.ePerTDPerIntDate Then
                        ' The month length passed in comes from ddat's month when ddat is the
                        ' deposit date, and from mdat's month otherwise.
                        If ddat = .DepositDate Then 'Interest Calculated in Cummulative
                            Maturity = GetInterestNonCumm(TDNatureEnum.FixedDeposit, .Scheme, .DepositAmount, PrMon, prday, ddat.AddDays(-1), mdat, Rate_Renamed, .InterestIndicator, .InterestFrequency, True, 0, False, True, objDeposit.CurrencyCode, .BranchCode, "", Date.DaysInMonth(ddat.Year, ddat.Month))
                        Else
                            Maturity = GetInterestNonCumm(TDNatureEnum.FixedDeposit, .Scheme, .DepositAmount, PrMon, prday, ddat.AddDays(-1), mdat, Rate_Renamed, .InterestIndicator, .InterestFrequency, True, 0, False, True, objDeposit.CurrencyCode, .BranchCode, "", Date.DaysInMonth(mdat.Year, mdat.Month))
                        End If
                    Else
                        ' For other references a recurring scheme passes the RD nature and the
                        ' installment amount, a fixed scheme passes 0, and any nonzero IRef is
                        ' sent as True.
                        Maturity = objDeposit.GetInterest(IIf(objAcType.SchemeNature = "R", TDNatureEnum.RecurringDeposit, TDNatureEnum.FixedDeposit), objDeposit.Scheme, tamt, PrMon, prday, ddat, mdat, Rate_Renamed, IIc, Freq, IIf(IRef = 0, False, True), IIf(objAcType.SchemeNature = "R", objDeposit.InstallmentAmount, 0), False, True, "", False, 0, 0)
                    End If

                End With
            Else
                ' Non-cumulative deposits use the same general routine with the same arguments.
                Maturity = objDeposit.GetInterest(IIf(objAcType.SchemeNature = "R", TDNatureEnum.RecurringDeposit, TDNatureEnum.FixedDeposit), objDeposit.Scheme, tamt, PrMon, prday, ddat, mdat, Rate_Renamed, IIc, Freq, IIf(IRef = 0, False, True), IIf(objAcType.SchemeNature = "R", objDeposit.InstallmentAmount, 0), False, True, "", False, 0, 0)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Maturity", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to a new interest rate object to look up the floating rate for the pattern,
    ''' deposit date, amount, term and interest date.
    ''' </summary>
    Private Function GetFloatRateForDatenPatNo(ByVal piPatternNo As Short, ByVal pdepDate As Date, ByVal pDepAmt As Decimal, ByVal pDays As Short, ByVal pMonths As Short, ByVal pIntDate As Date) As Single
        Dim ltmpFloatRate As Single
        Try

            Dim objFDInterestRate As New bFDInterestRate
            objFDInterestRate = New bFDInterestRate
            ltmpFloatRate = objFDInterestRate.GetFloatIntRate(piPatternNo, pdepDate, pDepAmt, pDays, pMonths, pIntDate)
            GetFloatRateForDatenPatNo = ltmpFloatRate
            objFDInterestRate = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFloatRateForDatenPatNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Builds one unauthorised TDS record from the current deposit with the given interest, tax and
    ''' tax rate, dated on the working date, and returns whether the insert succeeded.
    ''' </summary>
    Public Function AddRecToTDSMaster(ByVal pIntAmt As Decimal, ByVal pTaxAmt As Decimal, ByVal pTaxRate As Single) As Boolean
        Try
            Dim objTDSMaster As New bTDSMaster
            With objTDSMaster
                .AcNo = objDeposit.Acno
                .Authorised = 0
                .BranchCode = objDeposit.BranchCode
                .CustNo = gCustomerID(objDeposit.Acno)
                .DepositAmount = objDeposit.DepositAmount
                .DepositDate = objDeposit.DepositDate
                .DepositNumber = objDeposit.DepositNumber
                .InterestAmount = pIntAmt
                .InterestRate = objDeposit.InterestRate
                .ITCode = objDeposit.ITCode
                ' The same operator is recorded as supervisor.
                .Operator_Renamed = Operator_Renamed
                .Supervisor = Operator_Renamed
                .TaxRate = pTaxRate
                .TDSAmount = pTaxAmt
                .TDSMaturityAmount = objDeposit.TdsMaturity
                .Accounting = 1
                .ProvisionDate = WorkingDate
                ' Tax is reversed from the deposit's own account unless a separate source account
                ' is set to a nonzero number.
                If IsDBNull(objDeposit.TDSFromAcNo) Or objDeposit.TDSFromAcNo = 0 Then
                    .ReversalAcno = objDeposit.Acno
                Else
                    .ReversalAcno = objDeposit.TDSFromAcNo
                End If
                .TrnDate = WorkingDate
                .ReversalInd = 1
                .TDSOperationsType = TDSOperationsEnum.Fresh
                .IsEntryFromIntApply = True
                If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                    AddRecToTDSMaster = True
                Else
                    AddRecToTDSMaster = False
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecToTDSMaster", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Runs the interest calculation for one account and deposit number up to pTillDate and returns
    ''' the calculated total.
    ''' </summary>
    Public Function DayBeginFDInt(ByVal pAcNo As Double, ByVal pDepositNo As Short, ByVal pTillDate As Date, ByVal pIntOpr As Short, Optional ByVal pGivePartyEffect As Boolean = False, Optional ByVal pblnIsForPreMatPay As Boolean = False) As Decimal
        Try
            ' CheckDateForCalculation reads this flag, and it is cleared once the calculation
            ' returns.
            vblnIsCalledFromDayBegin = True
            mvarBlnIsForPreMatPay = pblnIsForPreMatPay
            Dim lTmpActype As Short = gAccountType(pAcNo)
            Dim lTmpBranchCode As Integer = gBranchCode(pAcNo)

            PartyEffect = pGivePartyEffect
            mvarApplyInterest = True 'Interest Apply Individual Info 
            ' The from and to values are set equal, so the range covers exactly one account type,
            ' branch, account and deposit number.
            mvarFrAcType = lTmpActype
            mvarToAcType = lTmpActype
            mvarFrBranchCode = lTmpBranchCode
            mvarToBranchCode = lTmpBranchCode
            mvarIntDate = pTillDate
            mvarOperator = pIntOpr
            mvarFromAc = pAcNo
            mvarToAc = pAcNo
            mvarFromDeposit = pDepositNo
            mvarToDeposit = pDepositNo
            mvarIsAcRangeActive = True
            ' On success the result is the total CalculateInt accumulated in mvarBrSchemeTotal; a
            ' failed calculation returns 0.
            If CalculateInt(True) = True Then
                DayBeginFDInt = mvarBrSchemeTotal
            Else
                DayBeginFDInt = 0
            End If
            vblnIsCalledFromDayBegin = False
            ' Lets the Windows Forms message loop process pending events after the run.
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DayBeginFDInt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Works out the provision period in pRetFromDate and pRetToDate, returning False when no
    ''' calculation is due.
    ''' </summary>
    Private Function CheckDateForCalculation(ByRef pRetFromDate As Date, ByRef pRetToDate As Date, ByVal pApplyDate As Date) As Boolean
        Try
            ' No calculation when there is no provision due date, when it falls after maturity, or
            ' when provision already reaches the interest date.
            If IsDateNull(objDeposit.ProvisionDueDate) Then
                CheckDateForCalculation = False
                Exit Function
            End If
            If objDeposit.ProvisionDueDate > objDeposit.MaturityDate Then
                CheckDateForCalculation = False
                Exit Function
            End If
            If IsDate(objDeposit.ProvisionDate) And IsDate(IntDate) Then
                If CDate(objDeposit.ProvisionDate) >= IntDate Then
                    CheckDateForCalculation = False
                    Exit Function
                End If
            End If
            ' The first provision period starts on the deposit date itself; later periods start
            ' the day after the last provision, so no day is counted twice.
            If CDate(objDeposit.ProvisionDate) = CDate(objDeposit.DepositDate) Then
                pRetFromDate = objDeposit.ProvisionDate
            Else
                pRetFromDate = CDate(objDeposit.ProvisionDate).AddDays(1)
            End If
            ' The period ends at the provision due date whichever way the apply date compares.
            If pApplyDate >= objDeposit.ProvisionDueDate Then
                pRetToDate = objDeposit.ProvisionDueDate
            Else
                pRetToDate = objDeposit.ProvisionDueDate
            End If
            ' Outside day begin, a premature deposit ends the period at the interest date; during
            ' day begin the end is held to the maturity date when that comes first.
            If vblnIsCalledFromDayBegin = False Then
                If objDeposit.IsPreMature = True Then
                    pRetToDate = IntDate
                End If
            ElseIf objDeposit.MaturityDate < objDeposit.ProvisionDueDate Then
                pRetToDate = objDeposit.MaturityDate
            End If
            CheckDateForCalculation = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDateForCalculation", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Opens the log file, starts with interest application off and fills the month-length table.
    ''' </summary>
    Sub New()

        Try

            Call OpenLogFile()
            mvarApplyInterest = False
            mvarIntPayDtls = New bInterestPaymentDetail

            LDay(1) = 31
            LDay(2) = 28
            LDay(3) = 31
            LDay(4) = 30
            LDay(5) = 31
            LDay(6) = 30
            LDay(7) = 31
            LDay(8) = 31
            LDay(9) = 30
            LDay(10) = 31
            LDay(11) = 30
            LDay(12) = 31

        Catch ex As Exception
            Throw LANVOVEXError(ex, "New()", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the payout account string from the interest payment details for the given account
    ''' and the current deposit's number.
    ''' </summary>
    Private Function fGetMultipleIntAplAc(ByVal pAcNo As Double) As String
        Try
            Dim ltmpAcString As String
            ltmpAcString = mvarIntPayDtls.FetchIntMatPayAcNoPct(pAcNo, objDeposit.DepositNumber, True, False)
            fGetMultipleIntAplAc = ltmpAcString
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetMultipleIntAplAc", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the balance used for interest on the account, taken from opening balances and, for
    ''' recurring deposits, the period minimum.
    ''' </summary>
    Private Function GetMinBalBetweenDate(ByVal pStartDate As Date, ByVal pEndDate As Date, ByVal pCutOffDate As Date, ByVal pdblAcNo As Double, Optional ByVal pIsForRD As Boolean = False, Optional ByVal pIsForDaily As Boolean = False) As Decimal
        Try
            Dim lTmpMinBal As Decimal
            Dim lTmpOpBal As Decimal

            Dim objBalances As New bBalances
            objBalances = New bBalances
            ' A daily calculation takes the opening balance on the day after the start date; any
            ' other calculation takes the opening balance on the day after the end date.
            If pIsForDaily Then
                lTmpOpBal = objBalances.GetOpBalOnDate(pdblAcNo, DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, pStartDate))
            Else
                'In case of Daily Reinvestment 602 ie pEndDate should be considered
                objBalances.GetOpeningBalForSpecificDates(pdblAcNo, DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, pEndDate), DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, pEndDate), lTmpOpBal)
                lTmpOpBal = objBalances.GetOpBalOnDate(pdblAcNo, DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, pEndDate))
            End If

            ' For recurring deposits the result is the lesser of the period minimum and the
            ' opening balance, e.g. a minimum of 4000 and an opening balance of 5000 give 4000;
            ' a period with no balance rows (minimum 0) gives the opening balance.
            ' Other deposits use the opening balance alone.
            If pIsForRD Then
                lTmpMinBal = objBalances.GetMinBalForAcNoPeriod(pdblAcNo, pCutOffDate, pEndDate, False)
                If lTmpMinBal > lTmpOpBal OrElse lTmpMinBal = 0 Then lTmpMinBal = lTmpOpBal
            Else
                lTmpMinBal = lTmpOpBal
            End If
            objBalances = Nothing
            GetMinBalBetweenDate = lTmpMinBal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMinBalBetweenDate", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Caps a daily product at the lower of MaxInstallmentForInterest times the installment amount
    ''' and MaxAmountForInterest. Example: 12 installments of 1000 give 12000, a maximum amount of
    ''' 10000 lowers the cap to 10000, so a product of 15000 returns 10000 and a product of 8000
    ''' returns 8000.
    ''' </summary>
    Private Function ChkDailyProdWithCtrl(ByVal pCurCurrentProduct As Decimal) As Decimal
        Try
            ' A value of -1 means no cap, and the product is returned unchanged.
            ' MaxAmountForInterest is only compared when the installment cap gives a value.
            Dim lTmpMaxAmount As Decimal = -1
            With objAcType
                ' A null or zero installment limit leaves the product uncapped.
                If IsDBNull(.MaxInstallmentForInterest) Or .MaxInstallmentForInterest = 0 Then
                    lTmpMaxAmount = -1
                Else
                    lTmpMaxAmount = .MaxInstallmentForInterest * objDeposit.InstallmentAmount
                End If
                If IsDBNull(.MaxAmountForInterest) Or .MaxAmountForInterest = 0 Then
                ElseIf lTmpMaxAmount > .MaxAmountForInterest Then
                    lTmpMaxAmount = .MaxAmountForInterest
                End If
            End With
            If lTmpMaxAmount <> -1 Then
                If pCurCurrentProduct < lTmpMaxAmount Then
                    ChkDailyProdWithCtrl = pCurCurrentProduct
                Else
                    ChkDailyProdWithCtrl = lTmpMaxAmount
                End If
            Else
                ChkDailyProdWithCtrl = pCurCurrentProduct
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChkDailyProdWithCtrl", g_modName)
        End Try
    End Function

End Class
