' Works out deposit interest, decides whether tax deduction at source applies to an account's
' projected fiscal-year interest, and turns pending interest entries into payout transactions.
' GetInterestNonCumm yields one rounded interest figure for recurring, simple or compound
' deposits, scaled by the account type's per-branch round-off and minimum payable amount.
' IsTDSProjectionApplicable tests a projected fiscal total first against a direct limit and then
' against per-deposit checks. GenerateSinglePayorder groups pending daily-transaction rows by
' branch, account and particulars, posts one credit per group to the payout account, then flags
' those rows as processed.
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bFDInteresEVBEFEN
    Inherits BusinessCommon


    Public Delegate Sub InfoMsgEventHandler(ByVal pMsg As String)

    Public Delegate Sub PrintDataEventHandler(ByVal pPrintData As String)

    Public Delegate Sub ApplProvAcAmountEventHandler(ByVal Acno As Double, ByVal pProvAppl As Int16, ByVal pDepositNo As Int16, ByVal Amount As Decimal)

    ''' <summary>
    ''' Returns True and sets pRetRate to the direct TDS rate only when TDS data exists for the
    ''' account and either the total exceeds the direct limit or a per-deposit check passes;
    ''' otherwise returns False and leaves pRetRate unchanged.
    ''' </summary>
    Public Function IsTDSProjectionApplicable(ByVal pAcNo As Double, ByVal pTotalFiscalAmt As Decimal, ByRef pRetRate As Single, Optional ByVal pDepositNumber As Int16 = 0, _
    Optional ByVal mIsForNewAc As Boolean = False, Optional ByRef mApplicableAmt As Decimal = 0) As Boolean
        Try
            Dim vBlnReturn As Boolean

            Dim ObjTDSExem As New bTDSExemption
            Dim objDeposit As New dDepositmaster
            Dim mintCustomerid As Integer
            Dim vdtTdsData As DataTable
            mintCustomerid = Mid(pAcNo, 5, 3)
            vdtTdsData = objDeposit.GetValidDataForTDS(pAcNo, 0, False, 0)
            ' An empty result returns False, and mApplicableAmt keeps the caller's value.
            If vdtTdsData.Rows.Count > 0 Then
                mApplicableAmt = mVarDirectTDSLimit
                ' With a limit of 40000, a total of 45000 returns True here without any
                ' per-deposit check.
                If pTotalFiscalAmt > mApplicableAmt Then
                    vBlnReturn = True
                    pRetRate = mVarDirectTDSRate
                Else
                    ' A zero deposit number skips the per-deposit checks, so only the limit test
                    ' above can return True.
                    If pDepositNumber <> 0 Then
                        ' Existing and new accounts use separate checks, and both get the customer
                        ' number and TDS group from the first returned row.
                        If mIsForNewAc = False Then

                            If IsValidForTDSCalculation(pAcNo, pDepositNumber, vdtTdsData.Rows(0)("CustomerNumber"), pTotalFiscalAmt, mApplicableAmt, vdtTdsData.Rows(0)("TDSGroup")) Then
                                vBlnReturn = True
                                pRetRate = Convert.ToSingle(mVarDirectTDSRate)
                            End If
                        Else
                            If IsValidTDScalcForNewAc(pAcNo, pDepositNumber, vdtTdsData.Rows(0)("CustomerNumber"), pTotalFiscalAmt, mApplicableAmt, vdtTdsData.Rows(0)("TDSGroup")) Then
                                vBlnReturn = True
                                pRetRate = Convert.ToSingle(mVarDirectTDSRate)
                            End If
                        End If
                    End If
                End If
            End If
            ObjTDSExem = Nothing
            objDeposit = Nothing
            vdtTdsData = Nothing
            Return vBlnReturn
        Catch ex As Exception
            ' Errors are rethrown wrapped under the name "IsTDSApplicable", not this method's
            ' name.
            Throw LANVOVEXError(ex, "IsTDSApplicable", g_modName)
        End Try
    End Function
    Public Function GenerateSinglePayorder() As Boolean
        Try
            Dim SqlStr As String
            Dim VTN As DataTable
            Dim objDailTrn As bDailyTransactions
            Dim Accno As Double
            Dim objdepositMaster As dDepositmaster
            Dim objAccounts As bAccounts
            Dim ObjIntPaybl As bInterestPaymentDetail
            ' Each group keeps the lowest deposit number, used below to find the interest payment
            ' detail, and sums the amounts, so one credit covers all pending rows of that account
            ' and particulars.
            SqlStr = "select Branchcode,acno,min(depositnumber) as Depositnumber,Particulars,Sum(Amount) as Amount from dailytransactions where type = 77 and crdr = 3 and status =0 group by Branchcode,Acno,Particulars"
            objdepositMaster = New dDepositmaster
            VTN = objdepositMaster.OpenDataTable(SqlStr, VTN, "", True)

            objDailTrn = New bDailyTransactions
            ObjIntPaybl = New bInterestPaymentDetail
            For Each dRow As DataRow In VTN.Rows
                ' The same transaction object is reused for every group, so RemitDetails and any
                ' TDBatchNumber set for one group carry over to later groups.
                With objDailTrn

                    ' A group without an interest payment detail, or whose payout account cannot
                    ' be loaded, gets no credit posted.
                    If (ObjIntPaybl.GetRecord(dRow("AcNo"), dRow("Depositnumber"), False, False)) = True Then
                        Accno = ObjIntPaybl.PayToAcno
                        objAccounts = .Accounts

                        If objAccounts.GetRecord(Accno, Nothing, 0, 0, True, True) = True Then
                            .CrDr = TransactionNatureEnum.Credit
                            .AcNo = Accno
                            .TrnType = 21
                            .TrnDate = WorkingDate
                            .Amount = CDec(dRow("Amount"))
                            .VoucherType = VoucherTypesEnum.Self
                            .VoucherTakenFrom = ModuleTypesEnum.FDInterest
                            .OperatorID = Operator_Renamed
                            .Supervisor = Operator_Renamed
                            .Authorised = 1
                            .BranchCode = dRow("Branchcode")
                            .Particulars = "Interest from " & dRow("AcNo") & "  Global "
                            .SystemGenerated = 1
                            .DenominationFlag = 1
                            .Authorised = 1
                            .TrnProcessType = TransProcessEnum.FinancialTransaction
                            .ScrollID = vlngDailyScrollId
                            .EntryNode = mvarNodeid
                            .AuthorisationNode = mvarNodeid
                            If vlngTDBatchNumber <> 0 Then
                                .TDBatchNumber = vlngTDBatchNumber
                            End If
                            ' A base type 1 account whose GL nature is 8 is posted as a head
                            ' office voucher with "BC" remittance details, using the row's
                            ' particulars as remitter and favouring names.
                            If .Accounts.BaseType = 1 Then
                                If .Accounts.GLPL.AccountNature = 8 Then
                                    .VoucherType = VoucherTypesEnum.HO
                                    If .RemitDetails Is Nothing Then .RemitDetails = New bTrnRemitDetails
                                    .RemitDetails.SUBTRCODE = "BC"
                                    .RemitDetails.RemmiterName = dRow("Particulars")
                                    .RemitDetails.Favouring = dRow("Particulars")
                                    .RemitDetails.BCRemarks = dRow("AcNo")
                                    .RemitDetails.AuthoriseSign1 = Operator_Renamed
                                    .RemitDetails.AuthoriseSign2 = Operator_Renamed
                                    .RemitDetails.Commission = 0
                                End If
                            End If
                            ' This check runs after the head office one, so a pay order account
                            ' always ends with a PayOrder voucher type.
                            If .Accounts.BaseType = BaseTypeEnum.PayOrderAc Then .VoucherType = VoucherTypesEnum.PayOrder
                            If .InsertUpdateRecord(DataUpdateEnum.Insert) = True Then

                            End If
                        End If
                    End If

                End With

            Next
            ' Runs once after the loop with the same filter, so every pending row is marked
            ' processed and will not be grouped again by a later run.
            SqlStr = "update dailytransactions set status = 1  where type = 77 and crdr = 3 and status =0 "
            objdepositMaster.ExecuteStringQuery(SqlStr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateSinglePayorder", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Returns the interest for one deposit as a Decimal, after the account type's round-off and
    ''' minimum-interest rules; the branch taken depends on deposit nature, interest indicator,
    ''' discounting and CalcOnRest.
    ''' </summary>
    Function GetInterestNonCumm(ByVal vNature As TDNatureEnum, ByVal iActype As Int16, ByVal Amount As Decimal, _
    ByVal iMonths As Int16, ByVal iDays As Int16, ByVal DepositDate As Date, ByVal MaturityDate As Date, _
    ByVal Rate As Decimal, ByVal InterestIndicator As Int16, ByVal Frequency As Int16, ByVal isdiscounted As Boolean, _
    ByVal InstalmentAmount As Decimal, Optional ByVal CalculateNonCumm As Boolean = False, _
    Optional ByVal CalcOnRest As Boolean = True, Optional ByVal pCurrencyCode As String = "", Optional ByVal branchcode As Int32 = Nothing, _
    Optional ByVal DispAcCurrency As String = "", Optional ByVal mDaysForMonth As Integer = 0) As Decimal

        Dim intFreq As Int16
        Dim dtrtable As New DataTable

        Dim dteMaturmonth As Date
        Dim dtePeriod As Long
        Dim intFreqDays As Int16
        Dim objAcBr As bAccountTypeBr
        Dim mChkMath As Boolean
        Dim mRoundOff As Single
        Dim MiniIntToPay As Decimal
        Dim Nooftimes As Double
        Dim Irate As Double
        Dim principal As Decimal
        Dim TotalDepSlabArea As Decimal
        Try
            dtrtable = New DataTable

            dteMaturmonth = DepositDate

            Dim prowcount As Int16
            Dim TotalDays As Integer
            Dim TotalMonths As Decimal


            principal = Amount
            prowcount = 0
            TotalMonths = 0
            intFreq = Frequency
            intFreqDays = 1

            ' Maps the frequency code to months per period: 2 is quarterly (3), 3 is half-yearly
            ' (6), 4 is yearly (12), and any other code is monthly (1).
            If Frequency = 2 Then
                intFreq = 3
                intFreqDays = 3
            ElseIf Frequency = 3 Then
                intFreq = 6
                intFreqDays = 6
            ElseIf Frequency = 4 Then
                intFreq = 12
                intFreqDays = 12
            Else
                intFreq = 1
                intFreqDays = 1
            End If

            If vNature = TDNatureEnum.RecurringDeposit Then

                Dim tempdeposit As Decimal
                Dim Mmonths As Int16
                Dim PrinPeriod As Decimal

                ' Recurring deposits count each month as 30 days, so the tenure is converted to
                ' whole 30-day months.
                TotalDays = iMonths * 30 + iDays
                Amount = 0
                Mmonths = TotalDays \ 30
                ' Sum of the month-balances that one period's instalments build up (1+2+...+n
                ' instalments); for 1000 a month over a quarter, 3*4*1000/2 = 6000.
                PrinPeriod = ((intFreq * (intFreq + 1)) * InstalmentAmount) / 2
                ' Each period adds interest on the carried balance plus interest on that period's
                ' new instalments. For 1000 a month at 12% quarterly, period one gives
                ' 6000*12/1200 = 60 and a balance of 3060; period two adds 91.80 + 60, for a total
                ' of 211.80.
                For inc As Int16 = intFreq To Mmonths Step intFreq
                    TotalDepSlabArea = TotalDepSlabArea + ((Amount * Rate * intFreq) / 1200) + ((PrinPeriod * Rate) / 1200)
                    Amount = TotalDepSlabArea + (InstalmentAmount * inc)
                Next

                ' Months left after whole periods; with 240 days quarterly, 240\30\3 = 2 periods
                ' use 180 days, leaving 60/30 = 2 months.
                Mmonths = (TotalDays - ((TotalDays \ 30 \ intFreq) * 30 * intFreq)) / 30
                tempdeposit = (Amount * Mmonths) + (((Mmonths * (Mmonths + 1)) * InstalmentAmount) / 2)

                If Mmonths <> 0 Then
                    TotalDepSlabArea = TotalDepSlabArea + ((tempdeposit * Rate) / 1200)
                End If

            Else
                If InterestIndicator = 1 Or ((iMonths <> 0) And CalcOnRest = True And InterestIndicator = 2) Then
                    ' Counts whole periods that end on or before maturity. For a deposit on 15 Jan
                    ' maturing 20 Aug, quarterly, 15 Apr and 15 Jul qualify but 15 Oct does not,
                    ' giving 2 periods, with the last period ending 15 Jul.
                    While DateAdd(DateInterval.Month, (prowcount * intFreq) + intFreq, DepositDate) <= MaturityDate
                        prowcount = prowcount + 1
                        dteMaturmonth = DateAdd(DateInterval.Month, prowcount * intFreq, DepositDate)
                    End While

                End If

                ' Days after the last whole period; if no period was counted, this is the whole
                ' tenure from the deposit date.
                dtePeriod = DateDiff(DateInterval.Day, dteMaturmonth, MaturityDate)
                If dtePeriod < 0 Then dtePeriod = 0

                ' Simple interest paid out per period, as opposed to the compounded branch below.
                If (InterestIndicator = 2) Or (InterestIndicator = 1 And CalculateNonCumm = True) Then

                    If Frequency = 1 And isdiscounted Then

                        Dim PPMT As Double
                        Nooftimes = Rate / 1200
                        Irate = Rate
                        PPMT = (Irate * 1.036) - (Irate / 10)
                        PPMT = Amount + Irate * PPMT / 3000 * Amount / 100
                        PPMT = PPMT * ((1 + Irate / 400) ^ 4) - PPMT

                        ' Monthly principal share over 12 months at Rate/1200 per month, truncated
                        ' (not rounded) to six decimals.
                        TotalDepSlabArea = (Int(Microsoft.VisualBasic.Financial.PPmt(Nooftimes, 1, 12, 0, -PPMT) * 1000000)) / 1000000

                        If CalcOnRest = True Then
                            ' Scales the monthly figure to iDays; mDaysForMonth must be nonzero
                            ' here, since Decimal division by zero throws.
                            TotalDepSlabArea = TotalDepSlabArea / mDaysForMonth
                            TotalDepSlabArea = TotalDepSlabArea * iDays
                        Else
                            TotalDepSlabArea = (TotalDepSlabArea * prowcount * intFreq) + (((TotalDepSlabArea * dtePeriod) * 12) / 365)
                        End If
                    Else
                        If CalcOnRest = True Then
                            ' Uses the stated tenure; 100000 at 8% for 6 months and 15 days gives
                            ' 4000 + 328.77 = 4328.77 before rounding.
                            TotalDepSlabArea = (Amount * Rate * (iMonths / 1200)) + (Amount * Rate * (iDays / 36500))
                        Else


                            ' Uses the counted whole periods in months plus the leftover days
                            ' found above, instead of the stated tenure.
                            TotalDepSlabArea = (Amount * Rate * ((prowcount * intFreq) / 1200)) + (Amount * Rate * (dtePeriod / 36500))
                        End If
                    End If

                Else

                    ' Balance after compound growth over whole periods. For 100000 at 8% quarterly
                    ' over 4 periods: 100000*1.02^4 = 108243.22. The principal is taken off below.
                    TotalDepSlabArea = (Amount * ((1 + ((intFreq / 1200) * Rate)) ^ prowcount))

                    If iDays = 0 Then

                        ' With no extra days, the tail is the leftover months, which may not be
                        ' negative; the simple interest on the compounded balance is then added
                        ' and the principal removed.
                        dtePeriod = iMonths - (prowcount * intFreq)

                        If dtePeriod < 0 Then
                            dtePeriod = 0
                        End If
                        TotalDepSlabArea = ((TotalDepSlabArea * Rate * dtePeriod) / 1200) + TotalDepSlabArea - Amount
                    Else
                        ' When there are extra days, dtePeriod still holds the day count after the
                        ' last whole period, so the tail is charged per day on a 365-day year.
                        TotalDepSlabArea = ((TotalDepSlabArea * Rate * dtePeriod) / 36500) + TotalDepSlabArea - Amount
                    End If
                End If
            End If

            objAcBr = New bAccountTypeBr

            ' A supplied pCurrencyCode replaces DispAcCurrency for the account type lookup.
            If pCurrencyCode = "" Then

                mChkMath = objAcBr.GetRecord(iActype, branchcode, DispAcCurrency, True)
            Else
                DispAcCurrency = pCurrencyCode
                mChkMath = objAcBr.GetRecord(iActype, branchcode, DispAcCurrency, True)
            End If

            If mChkMath = True Then
                mRoundOff = CDec(objAcBr.CreditInterestRoundOff)
                MiniIntToPay = CDec(objAcBr.MinInterestTopay)
            Else
                mRoundOff = 0
                MiniIntToPay = 0

            End If
            objAcBr = Nothing
            ' A missing or zero round-off falls back to rounding to 0.01.
            If mRoundOff = 0 Then mRoundOff = 0.01
            TotalDepSlabArea = AmountRoundOff(TotalDepSlabArea, mRoundOff, False)

            ' Interest below the account type's minimum payable amount is returned as zero.
            If TotalDepSlabArea < MiniIntToPay Then
                TotalDepSlabArea = 0
            End If

            Return TotalDepSlabArea
        Catch ex As Exception
            ' Errors are rethrown wrapped under the names "GetInterest" and
            ' "frmFDIntCalcRateSlabWise", not under this method and module.
            Throw LANVOVEXError(ex, "GetInterest", "frmFDIntCalcRateSlabWise")
        End Try
    End Function

End Class
