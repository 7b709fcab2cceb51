' Produces interest figures and report lines for fixed and recurring deposits, one deposit at a
' time. PrintHeading and PrintTotals send report text out through the PrintData event; Maturity
' chooses between objDeposit.GetInterest and a figure derived from the stored maturity amount;
' CheckDateForCalculation picks the from and to dates of the provision period. DayBeginFDInt
' narrows the run's account and deposit range to a single deposit and hands over to CalculateInt,
' with vblnIsCalledFromDayBegin set for the call, which switches branches in Maturity and
' CheckDateForCalculation. Most methods read the current deposit from objDeposit and its account
' type from objAcType, so both must hold the right records first.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Public Class bFDInterest
	Inherits BusinessCommon
	
	''' <summary>
	''' Shared current-deposit record read by Maturity, CheckDateForCalculation, AddRecToTDSMaster,
	''' fGetMultipleIntAplAc and ChkDailyProdWithCtrl.
	''' </summary>
	Private objDeposit As New bDepositMaster
	Private objAcType As New bAccountType
	Private objAcTypeBr As New bAccountTypeBr
	
	Private mvarIntPayDtls As New bInterestPaymentDetail
	
	''' <summary>
	''' Days per month indexed 1 to 12 and filled in New; element 0 is not set and February is fixed
	''' at 28.
	''' </summary>
	Private LDay(12) As Short

    Private Function PrintHeading() As Boolean
        Try
            ' Spaces push the working date and time to the right edge of the report line.
            RaiseEvent PrintData("                                                                                Date :" & _
                                 FetchWorkingDate(9999) & " Time : " & VB6.Format(Now, "HH:MM:SS"))
            RaiseEvent PrintData("------------------------------------------------------------------------------------------------------------------------------------------")
            ' The two caption lines stack, so each column on the second line is a sub-caption of
            ' the column above it.
            RaiseEvent PrintData("          Name                Rec.No.   DNo I-Ind Dep.Date         Dep.Amt.    Due Interest  Int. Provison    Open Interest   Maturity Amt")
            RaiseEvent PrintData("                                        Frq  Days Prod Date        Prod.Amt                                   TDS Amt.           Mat. Date")
            RaiseEvent PrintData("------------------------------------------------------------------------------------------------------------------------------------------")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrintHeading", g_modName)
        End Try
    End Function

    Private Function PrintTotals()
        Dim vStr As Object
        vStr = ""
        Try
            ' A null or zero count prints three spaces in the count field, where a real count
            ' prints seven characters.
            If IsDBNull(mvarRecordCntr) Or mvarRecordCntr = 0 Then
                mvarRecordCntr = 0
                vStr = Space(3)
            Else
                mvarRecordCntr = mvarRecordCntr
                mvarRecordCntr = VB6.Format(mvarRecordCntr, "######")
                ' The count is right-aligned in six characters plus a separator, e.g. 42 gives
                ' four spaces, "42", then a space.
                vStr = vStr & Space(6 - Len(CStr(mvarRecordCntr))) & CStr(mvarRecordCntr) & " "
            End If
            ' Blank fields stand in for the name, number, indicator, frequency and days columns,
            ' so the totals land under the amount columns.
            vStr = vStr & Space(26) & " " '& nature
            vStr = vStr & Space(10) & " "
            vStr = vStr & "  " 'I - Ind
            vStr = vStr & "    " 'Frq
            vStr = vStr & "          " 'Days
            ' Each total is formatted with two decimals and left-padded to its column width, e.g.
            ' 12345.5 becomes "12345.50" behind 9 spaces in the 17-wide product column. Because
            ' "#" forces no leading digit, a value below 1 prints as ".50". A formatted value
            ' wider than its column gives Space a negative count, which raises an error.
            vCurDepProduct = VB6.Format(vCurDepProduct, "##############.00")
            vStr = vStr & Space(17 - Len(VB6.Format(vCurDepProduct, "##############.00"))) & _
                   VB6.Format(vCurDepProduct, "##############.00") & " "
            vCurIntDue = VB6.Format(vCurIntDue, "##############.00")
            vStr = vStr & Space(15 - Len(VB6.Format(vCurIntDue, "##############.00"))) & _
                   VB6.Format(vCurIntDue, "##############.00") & " "
            vCurIntProv = VB6.Format(vCurIntProv, "##############.00")
            vStr = vStr & Space(15 - Len(VB6.Format(vCurIntProv, "##############.00"))) & _
                   VB6.Format(vCurIntProv, "##############.00") & " "
            vCurIntOpen = VB6.Format(vCurIntOpen, "##############.00")
            vStr = vStr & Space(15 - Len(VB6.Format(vCurIntOpen, "##############.00"))) & _
                   VB6.Format(vCurIntOpen, "##############.00") & " "
            RaiseEvent PrintData(vStr)
            PrintTotals = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrintTotals", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the interest for the period ddat to mdat and sets the ByRef IsLastIntPay. On or
    ''' after the deposit's maturity date, the interest engine is used only for day-begin runs under
    ''' bank nature 19 with banking method 1, or for flexi schemes with a part withdrawal. Otherwise
    ''' the remaining interest is derived from stored amounts and the payment is flagged as the
    ''' last. Before maturity the engine is always used. Scheme nature "R" selects the
    ''' recurring-deposit calculation and passes the instalment amount; any other nature selects
    ''' fixed deposit and passes 0.
    ''' </summary>
    Public Function Maturity(ByVal tamt As Decimal, ByVal PrMon As Short, ByVal prday As Short, ByVal ddat As Date, ByVal mdat As Date, ByVal Rate_Renamed As Decimal, ByVal IIc As Short, ByVal Freq As Short, ByVal IRef As Short, Optional ByVal iamt As Decimal = 0, Optional ByRef IsLastIntPay As Boolean = False, Optional ByVal IsForFirstTime As Boolean = False, Optional ByVal blnIsPassBrActypevalue As Boolean = False, Optional ByVal sngCreditInterestRoundOff As Single = 0, Optional ByVal decMinimumInterestToPay As Decimal = 0D) As Double
        Try
            If CDate(mdat) >= objDeposit.MaturityDate Then
                If ((vblnIsCalledFromDayBegin AndAlso getBankNature() = 19 AndAlso mBankingmethod = 1) OrElse _
                    (objAcType.AllowFlexi = 1 AndAlso CDec(objDeposit.PartWithdrawal) > 0)) Then
                    If vblnIsCalledFromDayBegin AndAlso getBankNature() = 19 AndAlso mBankingmethod = 1 Then
                        ' This call and the next differ only in the second of the two Boolean
                        ' arguments after the instalment amount; a nonzero IRef becomes True.
                        Maturity = objDeposit.GetInterest(CType(IIf(CStr(objAcType.SchemeNature) = "R", EnumClass.TDNatureEnum.RecurringDeposit, EnumClass.TDNatureEnum.FixedDeposit), EnumClass.TDNatureEnum), objDeposit.Scheme, tamt, PrMon, prday, _
                        ddat, mdat, Rate_Renamed, IIc, Freq, IIf(IRef = 0, False, True), _
                        IIf(CStr(objAcType.SchemeNature) = "R", objDeposit.InstallmentAmount, 0), False, False, "", blnIsPassBrActypevalue, sngCreditInterestRoundOff, decMinimumInterestToPay)
                    Else
                        Maturity = objDeposit.GetInterest(CType(IIf(CStr(objAcType.SchemeNature) = "R", EnumClass.TDNatureEnum.RecurringDeposit, EnumClass.TDNatureEnum.FixedDeposit), EnumClass.TDNatureEnum), objDeposit.Scheme, tamt, PrMon, prday, _
                        ddat, mdat, Rate_Renamed, IIc, Freq, IIf(IRef = 0, False, True), _
                        IIf(CStr(objAcType.SchemeNature) = "R", objDeposit.InstallmentAmount, 0), False, True, "", blnIsPassBrActypevalue, sngCreditInterestRoundOff, decMinimumInterestToPay)
                    End If
                Else
                    With objDeposit
                        IsLastIntPay = True
                        ' Remaining interest is the maturity amount less net principal, net
                        ' interest paid, net tax and penalty. Example: MaturityAmount 11000,
                        ' DepositAmount 10000, InterestPaid 500, CummulativeTax 50, with no part
                        ' withdrawals and no penalty, gives 11000 - ((10000 - 500) - 50 - 0) =
                        ' 1550.
                        Maturity = .MaturityAmount - (((.DepositAmount - _
                                                  .PartWithdrawal) - _
                                                  (.InterestPaid - _
                                                   .PartWithdrawalPaid)) - _
                                                   (.CummulativeTax - _
                                                    .PartWithdrawalTax) - _
                                                    .PenalAmount)
                    End With
                End If
            Else
                ' Before maturity the flag starts False and is raised below only by the day-begin
                ' check.
                IsLastIntPay = False
                ' IsForFirstTime sets only the first of the two Boolean arguments after the
                ' instalment amount; the second is True in both calls.
                If IsForFirstTime Then
                    Maturity = objDeposit.GetInterest(CType(IIf(CStr(objAcType.SchemeNature) = "R", EnumClass.TDNatureEnum.RecurringDeposit, EnumClass.TDNatureEnum.FixedDeposit), EnumClass.TDNatureEnum), objDeposit.Scheme, tamt, PrMon, prday, _
                    ddat, mdat, Rate_Renamed, IIc, Freq, IIf(IRef = 0, False, True), _
                    IIf(CStr(objAcType.SchemeNature) = "R", objDeposit.InstallmentAmount, 0), True, True, "", blnIsPassBrActypevalue, sngCreditInterestRoundOff, decMinimumInterestToPay)
                Else
                    Maturity = objDeposit.GetInterest(CType(IIf(CStr(objAcType.SchemeNature) = "R", EnumClass.TDNatureEnum.RecurringDeposit, EnumClass.TDNatureEnum.FixedDeposit), EnumClass.TDNatureEnum), objDeposit.Scheme, tamt, PrMon, prday, _
                                    ddat, mdat, Rate_Renamed, IIc, Freq, IIf(IRef = 0, False, True), _
                                    IIf(CStr(objAcType.SchemeNature) = "R", objDeposit.InstallmentAmount, 0), False, True, "", blnIsPassBrActypevalue, sngCreditInterestRoundOff, decMinimumInterestToPay)
                End If

                ' DateDiff counts calendar-month boundaries, so this applies when mdat falls in
                ' the maturity month or later. Example: MaturityAmount 11000, DepositAmount 10000
                ' and InterestAmount 800 leave 200, so computed interest of 250 marks this as the
                ' last payment.
                If vblnIsCalledFromDayBegin AndAlso Not DateDiff(DateInterval.Month, CDate(mdat), CDate(objDeposit.MaturityDate)) > 0 Then
                    With objDeposit
                        If Maturity > .MaturityAmount - _
                                     .DepositAmount - _
                                     .InterestAmount Then
                            IsLastIntPay = True
                        End If
                    End With
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Maturity", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Creates a fresh bFDInterestRate for each lookup and passes every argument through to
    ''' GetFloatIntRate unchanged.
    ''' </summary>
    Private Function GetFloatRateForDatenPatNo(ByVal piPatternNo As Short, ByVal pdepDate As Date, ByVal pDepAmt As Decimal, ByVal pDays As Short, ByVal pMonths As Short, ByVal pIntDate As Date) As Single
        Dim objIntRate As New bFDInterestRate

        Try
            objIntRate = New bFDInterestRate
            GetFloatRateForDatenPatNo = objIntRate.GetFloatIntRate(piPatternNo, pdepDate, _
                                                                   pDepAmt, pDays, pMonths, pIntDate)
            objIntRate = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFloatRateForDatenPatNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Writes one TDS entry for the current deposit, using the given interest, tax and tax rate.
    ''' The operator is recorded as both operator and supervisor, and WorkingDate is used as both
    ''' the provision date and the transaction date. Returns whatever InsertUpdateRecord reports.
    ''' </summary>
    Public Function AddRecToTDSMaster(ByVal pIntAmt As Decimal, ByVal pTaxAmt As Decimal, ByVal pTaxRate As Single) As Boolean
        Dim objTDSMaster As bTDSMaster
        Try
            objTDSMaster = New bTDSMaster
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
                .Operator_Renamed = Operator_Renamed
                .Supervisor = Operator_Renamed
                .TaxRate = pTaxRate
                .TDSAmount = pTaxAmt
                .TDSMaturityAmount = objDeposit.TdsMaturity
                .Accounting = 1
                .ProvisionDate = WorkingDate
                ' The reversal account is the deposit's TDSFromAcNo, falling back to the deposit's
                ' own account when that field is null or zero.
                If IsDBNull(objDeposit.TDSFromAcNo) Or CDbl(objDeposit.TDSFromAcNo) = 0 Then
                    .ReversalAcno = objDeposit.Acno
                Else
                    .ReversalAcno = objDeposit.TDSFromAcNo
                End If
                .TrnDate = WorkingDate
                .ReversalInd = 1
                .TDSOperationsType = EnumClass.TDSOperationsEnum.Entry
                .IsEntryFromIntApply = True
                If .InsertUpdateRecord(EnumClass.DataUpdateEnum.Main) Then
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
    ''' Runs the interest calculation for exactly one account and deposit by setting every from/to
    ''' pair of the range to the same values. Account type and branch come from the account number.
    ''' Returns mvarBrSchemeTotal when CalculateInt succeeds and 0 when it does not.
    ''' </summary>
    Public Function DayBeginFDInt(ByVal pAcNo As Double, ByVal pDepositNo As Short, _
                                  ByVal pTillDate As Date, ByVal pIntOpr As Short, Optional ByVal pGivePartyEffect As Boolean = False, Optional ByVal pblnIsForPreMatPay As Boolean = False) As Decimal
        Dim X As Short
        Dim vii As Integer
        Try
            ' This flag must be set before CalculateInt runs, because Maturity and
            ' CheckDateForCalculation change their branches when it is set. It is cleared again
            ' after the run.
            vblnIsCalledFromDayBegin = True
            mvarBlnIsForPreMatPay = pblnIsForPreMatPay
            X = gAccountType(pAcNo)
            vii = gBranchCode(pAcNo)
            PartyEffect = pGivePartyEffect

            mvarApplyInterest = True
            mvarFrAcType = X
            mvarToAcType = X
            mvarFrBranchCode = vii
            mvarToBranchCode = vii
            mvarIntDate = pTillDate
            mvarOperator = pIntOpr
            mvarFromAc = pAcNo
            mvarToAc = pAcNo
            mvarFromDeposit = pDepositNo
            mvarToDeposit = pDepositNo
            mvarIsAcRangeActive = True

            If CalculateInt(True) Then
                DayBeginFDInt = mvarBrSchemeTotal
            Else
                DayBeginFDInt = 0
            End If

            vblnIsCalledFromDayBegin = False
            ' Lets pending window messages be processed before control returns to the caller.
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DayBeginFDInt", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns False and leaves both ByRef dates untouched when there is no provision due date,
    ''' when the due date is past maturity, or when the last provision already reaches IntDate.
    ''' Otherwise it fills the period and returns True.
    ''' </summary>
    Private Function CheckDateForCalculation(ByRef pRetFromDate As Date, ByRef pRetToDate As Date, ByVal pApplyDate As Date) As Boolean
        Try
            If IsDateNull(objDeposit.ProvisionDueDate) Then
                CheckDateForCalculation = False
                Exit Function
            ElseIf objDeposit.ProvisionDueDate > objDeposit.MaturityDate Then
                CheckDateForCalculation = False
                Exit Function
            ElseIf IsDate(objDeposit.ProvisionDate) AndAlso IsDate(IntDate) Then
                If CDate(objDeposit.ProvisionDate) >= IntDate Then
                    CheckDateForCalculation = False
                    Exit Function
                End If
            End If
            ' On the first provision, when the provision date still equals the deposit date, the
            ' deposit day itself is counted. After that, the period starts the day after the last
            ' provision so that no day is counted twice.
            If CDate(objDeposit.ProvisionDate) = CDate(objDeposit.DepositDate) Then
                pRetFromDate = CDate(objDeposit.ProvisionDate)
            Else
                ' In day-begin runs under bank nature 19 with a positive banking method,
                ' pRetFromDate keeps whatever value the caller passed in.
                If Not (vblnIsCalledFromDayBegin AndAlso Val(CStr(CType(objAcType.BankingMethod, Integer)) & "") > 0 AndAlso getBankNature() = 19) Then
                    pRetFromDate = CDate(objDeposit.ProvisionDate).AddDays(1)
                End If
            End If
            If pApplyDate >= CDate(objDeposit.ProvisionDueDate) Then
                pRetToDate = CDate(objDeposit.ProvisionDueDate)
            Else
                pRetToDate = CDate(objDeposit.ProvisionDueDate)
            End If
            ' In a day-begin run for interest indicator 1, once the working date has reached
            ' maturity, the period ends at the maturity date.
            If vblnIsCalledFromDayBegin And objDeposit.InterestIndicator = 1 AndAlso (objDeposit.ProvisionDueDate <= objDeposit.MaturityDate And WorkingDate >= objDeposit.MaturityDate) Then
                pRetToDate = CDate(objDeposit.MaturityDate)
            End If
            ' Outside day-begin, a premature closure ends the period at IntDate. In day-begin, the
            ' end is clipped to maturity when the due date runs past it.
            If Not vblnIsCalledFromDayBegin Then
                If objDeposit.IsPreMature Then
                    pRetToDate = IntDate
                End If
            Else
                If objDeposit.MaturityDate < objDeposit.ProvisionDueDate Then
                    pRetToDate = CDate(objDeposit.MaturityDate)
                End If
            End If

            CheckDateForCalculation = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDateForCalculation", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Opens the log file, starts with interest application off and fills the month-length table.
    ''' </summary>
    Public Sub New()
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
    ''' Returns the payout account string from the interest payment details for the current deposit
    ''' number. Under bank nature 11 the lien-account lookup is tried first. Its ByRef flag reports
    ''' whether interest collection is allowed, and when it is not, the result is replaced by the
    ''' ordinary lookup.
    ''' </summary>
    Private Function fGetMultipleIntAplAc(ByVal pAcNo As Double) As String
        Dim lblnIsIntCollcAllowed As Boolean
        Try
            With mvarIntPayDtls
                If getBankNature() = 11 Then
                    fGetMultipleIntAplAc = .FetchIntMatPayAcNoPctForLienAc(pAcNo, objDeposit.DepositNumber, lblnIsIntCollcAllowed)
                    If Not lblnIsIntCollcAllowed Then
                        fGetMultipleIntAplAc = .FetchIntMatPayAcNoPct(pAcNo, objDeposit.DepositNumber, True, False)
                    End If
                Else
                    fGetMultipleIntAplAc = .FetchIntMatPayAcNoPct(pAcNo, objDeposit.DepositNumber, True, False)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetMultipleIntAplAc", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' The start balance is the opening balance of the day after pStartDate for daily runs, and of
    ''' the day after pEndDate otherwise. For non-recurring deposits that balance is returned as it
    ''' is, and pCutOffDate is not used.
    ''' </summary>
    Private Function GetMinBalBetweenDate(ByVal pStartDate As Date, ByVal pEndDate As Date, ByVal pCutOffDate As Date, ByVal pdblAcNo As Double, Optional ByVal pIsForRD As Boolean = False, Optional ByVal pIsForDaily As Boolean = False) As Decimal
        Dim objBalances As New bBalances
        Dim vCurMinBal As Decimal, vCurStartBal As Decimal
        Try
            objBalances = New bBalances
            If pIsForDaily Then
                vCurStartBal = objBalances.GetOpBalOnDate(pdblAcNo, DateAdd(DateInterval.Day, 1, pStartDate))
            Else
                objBalances.GetOpeningBalForSpecificDates(pdblAcNo, DateAdd(DateInterval.Day, 1, pEndDate), DateAdd(DateInterval.Day, 1, pEndDate), vCurStartBal)
                vCurStartBal = objBalances.GetOpBalOnDate(pdblAcNo, DateAdd(DateInterval.Day, 1, pEndDate))
            End If
            ' For recurring deposits the period minimum is used, but the result is never above the
            ' start balance, which also replaces the 0 given for a period with no balance rows.
            If pIsForRD Then
                vCurMinBal = objBalances.GetMinBalForAcNoPeriod(pdblAcNo, pCutOffDate, pEndDate, True)
                ' Example: a start balance of 5000 with a period minimum of 3000 returns 3000; a
                ' period minimum of 7000 returns 5000.
                If vCurMinBal > vCurStartBal OrElse vCurMinBal = 0 Then vCurMinBal = vCurStartBal
            Else
                vCurMinBal = vCurStartBal
            End If
            GetMinBalBetweenDate = vCurMinBal
            objBalances = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMinBalBetweenDate", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Caps a daily product at MaxInstallmentForInterest times the instalment amount, lowered to
    ''' MaxAmountForInterest when that is set and smaller. Example: 12 instalments of 1000 give
    ''' 12000, a 10000 limit lowers this to 10000, and a product of 15000 returns 10000 while 8000
    ''' returns 8000. When no instalment limit is set, the cap stays at -1, so MaxAmountForInterest
    ''' on its own leaves the product unchanged.
    ''' </summary>
    Private Function ChkDailyProdWithCtrl(ByVal pCurCurrentProduct As Decimal) As Decimal
        Dim vMaxAllowableProductAmount As Decimal
        Try
            ' -1 means no instalment-based cap has been set, and the product is returned unchanged.
            vMaxAllowableProductAmount = -1
            With objAcType
                If IsDBNull(.MaxInstallmentForInterest) Or .MaxInstallmentForInterest = 0 Then
                    vMaxAllowableProductAmount = -1
                Else
                    vMaxAllowableProductAmount = .MaxInstallmentForInterest * objDeposit.InstallmentAmount
                End If
                If IsDBNull(.MaxAmountForInterest) Or .MaxAmountForInterest = 0 Then
                ElseIf vMaxAllowableProductAmount > .MaxAmountForInterest Then
                    vMaxAllowableProductAmount = .MaxAmountForInterest
                End If
            End With
            If vMaxAllowableProductAmount <> -1 Then
                If pCurCurrentProduct < vMaxAllowableProductAmount Then
                    ChkDailyProdWithCtrl = pCurCurrentProduct
                Else
                    ChkDailyProdWithCtrl = vMaxAllowableProductAmount
                End If
            Else
                ChkDailyProdWithCtrl = pCurCurrentProduct
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChkDailyProdWithCtrl", g_modName)
        End Try
    End Function

End Class
