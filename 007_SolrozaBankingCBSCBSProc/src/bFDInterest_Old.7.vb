' Calculates and posts fixed and recurring deposit interest for the deposit currently loaded in
' objDeposit, using its account type in objAcType. DayBeginFDInt narrows the run to one account
' and one deposit, then hands off to CalculateInt. CheckDateForCalculation picks the date window
' for a provision, and Maturity works out the interest due up to a date. Helpers look up payout
' accounts, minimum balances and capped products, and write TDS records. Report lines go out
' through the PrintData event, and PrintTotals reads running totals kept in shared fields, so each
' reading method depends on objDeposit and those fields already holding the current deposit.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bFDInterest_Old
    Inherits BusinessCommon

    ''' <summary>
    ''' The deposit being processed; Maturity, CheckDateForCalculation, AddRecToTDSMaster,
    ''' fGetMultipleIntAplAc and ChkDailyProdWithCtrl all read it.
    ''' </summary>
    Private objDeposit As New bDepositMaster
    ''' <summary>
    ''' Account type of the current deposit; SchemeNature "R" selects recurring-deposit handling in
    ''' Maturity, and its interest caps are read by ChkDailyProdWithCtrl.
    ''' </summary>
    Private objAcType As New bAccountType
    Private objAcTypeBr As New bAccountTypeBr

    ''' <summary>
    ''' Source of interest and maturity payout account details for fGetMultipleIntAplAc; the
    ''' constructor assigns it again.
    ''' </summary>
    Private mvarIntPayDtls As New bInterestPaymentDetail

    ''' <summary>
    ''' Days per month indexed 1 to 12 as filled in New; index 0 is left unset and February holds
    ''' 28.
    ''' </summary>
    Private LDay(12) As Short


    ''' <summary>
    ''' Sends the report header through PrintData as a date and time line and two column-title lines
    ''' between rules; the titles name the fields in the order the detail and total lines lay them
    ''' out.
    ''' </summary>
    Private Function PrintHeading() As Boolean
        Try
            RaiseEvent PrintData("                                                                                " & "Date :" & FetchWorkingDate(9999) & " Time : " & VB6.Format(Now, "HH:MM:SS"))

            RaiseEvent PrintData("------------------------------------------------------------------------------------------------------------------------------------------")
            RaiseEvent PrintData("          Name                Rec.No.   DNo I-Ind Dep.Date         Dep.Amt.    Due Interest  Int. Provison    Open Interest   Maturity Amt")
            RaiseEvent PrintData("                                        Frq  Days Prod Date        Prod.Amt                                   TDS Amt.           Mat. Date")
            RaiseEvent PrintData("------------------------------------------------------------------------------------------------------------------------------------------")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrintHeading", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Builds one fixed-width totals line and raises it through PrintData. Each amount is
    ''' right-aligned by padding with Space(width minus formatted length); for example 1234.5
    ''' formats to "1234.50", seven characters, so ten spaces precede it in the 17-wide product
    ''' column. Each running total field is replaced by its formatted text along the way.
    ''' </summary>
    Private Function PrintTotals()
        Dim vLine As Object

        vLine = ""

        Try
            ' A null or zero record count prints three blanks in place of a number.
            If IsDBNull(mvarRecordCntr) Or mvarRecordCntr = 0 Then
                mvarRecordCntr = 0
                vLine = Space(3)
            Else
                mvarRecordCntr = mvarRecordCntr
                mvarRecordCntr = VB6.Format(mvarRecordCntr, "######")
                vLine = vLine & Space(6 - Len(CStr(mvarRecordCntr))) & CStr(mvarRecordCntr) & " "
            End If
            ' Blank filler that stands in for the name, receipt number, deposit number, date and
            ' amount columns, which have no totals.
            vLine = vLine & Space(26) & " "
            vLine = vLine & Space(10) & " "
            vLine = vLine & "  "           '' - deposit no
            vLine = vLine & "    "          '' - deposit Date
            vLine = vLine & "          "    'depAmount

            vCurDepProduct = VB6.Format(vCurDepProduct, "##############.00")
            vLine = vLine & Space(17 - Len(VB6.Format(vCurDepProduct, "##############.00"))) & VB6.Format(vCurDepProduct, "##############.00") & " "

            vCurIntDue = VB6.Format(vCurIntDue, "##############.00")
            vLine = vLine & Space(15 - Len(VB6.Format(vCurIntDue, "##############.00"))) & VB6.Format(vCurIntDue, "##############.00") & " "

            vCurIntProv = VB6.Format(vCurIntProv, "##############.00")
            vLine = vLine & Space(15 - Len(VB6.Format(vCurIntProv, "##############.00"))) & VB6.Format(vCurIntProv, "##############.00") & " "

            vCurIntOpen = VB6.Format(vCurIntOpen, "##############.00")
            vLine = vLine & Space(15 - Len(VB6.Format(vCurIntOpen, "##############.00"))) & VB6.Format(vCurIntOpen, "##############.00") & " "

            RaiseEvent PrintData(vLine)

            PrintTotals = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrintTotals", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Returns interest for the period up to mdat and reports through IsLastIntPay whether this is
    ''' the final payment. On or after the deposit's maturity date, the result is the maturity
    ''' amount minus the net principal still held. For example, MaturityAmount 11000, DepositAmount
    ''' 10000 and InterestPaid 500, with the other amounts 0, give 11000 - 9500 = 1500.
    ''' </summary>
    Public Function Maturity(ByVal tamt As Decimal, ByVal PrMon As Short, ByVal prday As Short, ByVal ddat As Date, ByVal mdat As Date, _
    ByVal Rate_Renamed As Decimal, ByVal IIc As Short, ByVal Freq As Short, ByVal IRef As Short, ByVal iamt As Decimal, _
    Optional ByRef IsLastIntPay As Boolean = False, Optional ByVal IsForFirstTime As Boolean = False) As Double
        Try
            Dim lMatAmount As Decimal

            If mdat >= objDeposit.MaturityDate Then
                With objDeposit
                    IsLastIntPay = True
                    ' Net principal is the deposit less part withdrawals, net interest paid, net
                    ' tax and penalty; each is reduced by the share already settled on part
                    ' withdrawal.
                    lMatAmount = (.DepositAmount - .PartWithdrawal) - (.InterestPaid - .PartWithdrawalPaid) - (.CummulativeTax - .PartWithdrawalTax) - .PenalAmount
                    lMatAmount = .MaturityAmount - lMatAmount
                End With
                Maturity = CDbl(lMatAmount)
            Else
                IsLastIntPay = False

                ' Before maturity, the deposit object computes the interest itself. An "R" scheme
                ' is treated as recurring and passes the installment amount, any other scheme as
                ' fixed with 0, and a nonzero IRef becomes True. The first-time call adds a
                ' trailing True argument.
                If IsForFirstTime Then
                    Maturity = objDeposit.GetInterest(IIf(objAcType.SchemeNature = "R", TDNatureEnum.RecurringDeposit, TDNatureEnum.FixedDeposit), objDeposit.Scheme, tamt, PrMon, prday, ddat, mdat, Rate_Renamed, IIc, Freq, IIf(IRef = 0, False, True), IIf(objAcType.SchemeNature = "R", objDeposit.InstallmentAmount, 0), True)
                Else
                    Maturity = objDeposit.GetInterest(IIf(objAcType.SchemeNature = "R", TDNatureEnum.RecurringDeposit, TDNatureEnum.FixedDeposit), objDeposit.Scheme, tamt, PrMon, prday, ddat, mdat, Rate_Renamed, IIc, Freq, IIf(IRef = 0, False, True), IIf(objAcType.SchemeNature = "R", objDeposit.InstallmentAmount, 0))
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Maturity", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Looks up a floating interest rate for a rate pattern, deposit date, amount, term and
    ''' interest date through bFDInterestRate, and narrows the result to Single.
    ''' </summary>
    Private Function GetFloatRateForDatenPatNo(ByVal piPatternNo As Short, ByVal pdepDate As Date, ByVal pDepAmt As Decimal, ByVal pDays As Short, ByVal pMonths As Short, ByVal pIntDate As Date) As Single
        Try
            Dim objFdIntRate As New bFDInterestRate
            objFdIntRate = New bFDInterestRate

            Dim Result As Single = CSng(objFdIntRate.GetFloatIntRate(piPatternNo, pdepDate, pDepAmt, pDays, pMonths, pIntDate))

            GetFloatRateForDatenPatNo = Result
            objFdIntRate = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFloatRateForDatenPatNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Inserts one TDS record for the current deposit, taking the interest, tax amount and tax rate
    ''' from the caller and everything else from objDeposit. It returns whether the insert
    ''' succeeded.
    ''' </summary>
    Function AddRecToTDSMaster(ByVal pIntAmt As Decimal, ByVal pTaxAmt As Decimal, ByVal pTaxRate As Single) As Boolean
        Try
            Dim objTDSMaster As New bTDSMaster
            With objTDSMaster
                .AcNo = objDeposit.Acno
                ' Saved unauthorised, with accounting on and the reversal flag set, and with the
                ' operator also recorded as supervisor.
                .Authorised = 0 'False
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
                .Accounting = 1 'True
                .ProvisionDate = WorkingDate
                'Check 0 value also
                If IsDBNull(objDeposit.TDSFromAcNo) Or objDeposit.TDSFromAcNo = 0 Then

                    objTDSMaster.ReversalAcno = objDeposit.Acno
                Else
                    objTDSMaster.ReversalAcno = objDeposit.TDSFromAcNo
                End If
                objTDSMaster.TrnDate = WorkingDate
                objTDSMaster.ReversalInd = 1 'True
                objTDSMaster.TDSOperationsType = TDSOperationsEnum.Accounting
                objTDSMaster.IsEntryFromIntApply = True
                If objTDSMaster.InsertUpdateRecord(DataUpdateEnum.Insert) = True Then
                    AddRecToTDSMaster = True
                Else
                    AddRecToTDSMaster = False
                End If
            End With
            objTDSMaster = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecToTDSMaster", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Runs interest for exactly one deposit: the from and to values for account type, branch,
    ''' account and deposit are all set to the same values before CalculateInt(True) is called. The
    ''' result is mvarBrSchemeTotal on success and 0 otherwise.
    ''' </summary>
    Public Function DayBeginFDInt(ByVal pAcNo As Double, ByVal pDepositNo As Short, ByVal pTillDate As Date, ByVal pIntOpr As Short, Optional ByVal pGivePartyEffect As Boolean = False, Optional ByVal pblnIsForPreMatPay As Boolean = False) As Decimal
        Dim vAcType As Short
        Dim vBranchCode As Integer
        Try
            ' This flag changes how CheckDateForCalculation picks the end of the window, so it is
            ' set before calculating and cleared afterwards.
            vblnIsCalledFromDayBegin = True

            mvarBlnIsForPreMatPay = pblnIsForPreMatPay

            ' Account type and branch come from the account number itself, so the caller supplies
            ' only the account, deposit, date and operator.
            vAcType = gAccountType(pAcNo)
            vBranchCode = gBranchCode(pAcNo)


            PartyEffect = pGivePartyEffect

            mvarApplyInterest = True
            mvarFrAcType = vAcType
            mvarToAcType = vAcType
            mvarFrBranchCode = vBranchCode
            mvarToBranchCode = vBranchCode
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

            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DayBeginFDInt", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Works out the from and to dates of the next provision for the current deposit and returns
    ''' False when none is due. That happens when there is no provision due date, when the due date
    ''' is past maturity, or when provisions already reach IntDate.
    ''' </summary>
    Private Function CheckDateForCalculation(ByRef pRetFromDate As Date, ByRef pRetToDate As Date, ByVal pApplyDate As Date) As Boolean
        Try
            If IsDateNull(objDeposit.ProvisionDueDate) Then
                Return False
            End If

            If objDeposit.ProvisionDueDate > objDeposit.MaturityDate Then
                Return False
            End If

            If IsDate(objDeposit.ProvisionDate) Then
                If IsDate(IntDate) Then
                    If CDate(objDeposit.ProvisionDate) >= IntDate Then
                        Return False
                    End If
                End If
            End If

            ' The first provision, whose provision date still equals the deposit date, counts from
            ' that day. Later ones start the day after the last provision so no day is counted
            ' twice; if provisions ran to day 30, the window opens on day 31.
            If (CDate(objDeposit.ProvisionDate) = CDate(objDeposit.DepositDate)) Then
                pRetFromDate = objDeposit.ProvisionDate
            Else
                pRetFromDate = CType(objDeposit.ProvisionDate, Date).AddDays(1)
            End If

            If pApplyDate >= CDate(objDeposit.ProvisionDueDate) Then
                pRetToDate = objDeposit.ProvisionDueDate
            Else
                pRetToDate = objDeposit.ProvisionDueDate
            End If

            ' During day begin, a deposit with interest indicator 1 that has reached maturity by
            ' the working date is provisioned up to its maturity date.
            If vblnIsCalledFromDayBegin = True Then
                If objDeposit.InterestIndicator = 1 Then
                    If (objDeposit.ProvisionDueDate <= objDeposit.MaturityDate And WorkingDate >= objDeposit.MaturityDate) Then
                        pRetToDate = objDeposit.MaturityDate
                    End If
                End If
            End If

            ' Outside day begin, a premature closure is provisioned up to the interest date
            ' instead of the due date.
            If vblnIsCalledFromDayBegin = False Then
                If objDeposit.IsPreMature = True Then
                    pRetToDate = IntDate
                End If
            Else
                If objDeposit.MaturityDate < objDeposit.ProvisionDueDate Then
                    pRetToDate = objDeposit.MaturityDate
                End If
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDateForCalculation", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Opens the log, starts with interest application off, and fills the month-length table used
    ''' by this class.
    ''' </summary>
    Public Sub New()
        Try
            OpenLogFile()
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
    ''' Returns the payout account and percentage string for the current deposit. For the AlviRel
    ''' bank nature, the lien-account lookup is tried first, and the ordinary lookup is used only
    ''' when the deposit turns out not to be under lien.
    ''' </summary>
    Private Function fGetMultipleIntAplAc(ByVal pAcNo As Double) As String
        Const ConstModuleName As String = "fGetMultipleIntAplAc"
        Try
            Dim lblnIsLien As Boolean
            With mvarIntPayDtls
                If GetBankNature() = BankNatureEnum.AlviRel Then
                    fGetMultipleIntAplAc = .FetchIntMatPayAcNoPctForLienAc(pAcNo, objDeposit.DepositNumber, lblnIsLien)
                    If lblnIsLien = False Then
                        fGetMultipleIntAplAc = .FetchIntMatPayAcNoPct(pAcNo, objDeposit.DepositNumber, True, False)
                    End If
                Else
                    fGetMultipleIntAplAc = .FetchIntMatPayAcNoPct(pAcNo, objDeposit.DepositNumber, True, False)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, ConstModuleName, g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns a balance for interest. Daily mode takes the opening balance of the day after the
    ''' start date. Otherwise it takes the opening balance of the day after the end date, which is
    ''' the closing balance of the end date. For recurring deposits, that balance is then compared
    ''' with the minimum between the cut-off and end dates.
    ''' </summary>
    Private Function GetMinBalBetweenDate(ByVal pStartDate As Date, ByVal pEndDate As Date, ByVal pCutOffDate As Date, ByVal pdblAcNo As Double, Optional ByVal pIsForRD As Boolean = False, Optional pIsForDaily As Boolean = False) As Decimal
        Try
            Dim mobjBalTx As New bBalances
            Dim lMinBal As Decimal
            Dim lMinCutOffBal As Decimal
            mobjBalTx = New bBalances
            If pIsForDaily = True Then
                lMinBal = mobjBalTx.GetOpBalOnDate(pdblAcNo, DateAdd(DateInterval.Day, 1, pStartDate))
            Else
                mobjBalTx.GetOpeningBalForSpecificDates(pdblAcNo, DateAdd(DateInterval.Day, 1, pEndDate), DateAdd(DateInterval.Day, 1, pEndDate), lMinBal)
                lMinBal = mobjBalTx.GetOpBalOnDate(pdblAcNo, DateAdd(DateInterval.Day, 1, pEndDate))
            End If

            If pIsForRD = True Then
                lMinCutOffBal = mobjBalTx.GetMinBalForAcNoPeriod(pdblAcNo, pCutOffDate, pEndDate, True)
                ' For recurring deposits the result is never above the closing balance. Example:
                ' period minimum 4000, closing 5000 gives 4000; a period with no balance rows
                ' (minimum 0) gives the closing balance.
                If lMinCutOffBal > lMinBal OrElse lMinCutOffBal = 0 Then lMinCutOffBal = lMinBal
                GetMinBalBetweenDate = lMinCutOffBal
            Else
                GetMinBalBetweenDate = lMinBal
            End If
            mobjBalTx = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMinBalBetweenDate", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Limits a product used for interest to the account type's caps: the maximum installment count
    ''' times the installment amount, then the maximum amount.
    ''' </summary>
    Private Function ChkDailyProdWithCtrl(ByVal pCurCurrentProduct As Decimal) As Decimal
        Try
            Dim lDailyProdCtrl As Decimal
            lDailyProdCtrl = -1
            With objAcType
                ' A null or zero installment cap means no cap from installments.
                If IsDBNull(.MaxInstallmentForInterest) Or .MaxInstallmentForInterest = 0 Then
                    lDailyProdCtrl = -1
                Else
                    lDailyProdCtrl = CDec(.MaxInstallmentForInterest) * objDeposit.InstallmentAmount
                End If
                If IsDBNull(.MaxAmountForInterest) Or .MaxAmountForInterest = 0 Then
                Else
                    If lDailyProdCtrl > .MaxAmountForInterest Then
                        lDailyProdCtrl = .MaxAmountForInterest
                    End If
                End If
            End With
            ' -1 means no cap: the product is returned unchanged. The amount cap is applied only
            ' when an installment cap was set, since -1 is never greater than a positive
            ' MaxAmountForInterest. Example: 12 installments x 500 = 6000, lowered to a 5000
            ' amount cap, so a product of 7000 returns 5000.
            If lDailyProdCtrl <> -1 Then
                If pCurCurrentProduct < lDailyProdCtrl Then
                    ChkDailyProdWithCtrl = pCurCurrentProduct
                Else
                    ChkDailyProdWithCtrl = lDailyProdCtrl
                End If
            Else
                ChkDailyProdWithCtrl = pCurCurrentProduct
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChkDailyProdWithCtrl", g_modName)
        End Try
    End Function

End Class
