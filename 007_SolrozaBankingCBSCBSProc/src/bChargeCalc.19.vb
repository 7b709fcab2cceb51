' Works out account service charges for a run period and writes report rows for them. The
' minimum-balance routine takes each account through monthly or quarterly windows. For each window
' it rebuilds a running balance from a per-terminal transaction table, counts how often the
' balance fell below the account's limit, and prices that count against the nine-slab arrays mCol1
' to mcol6. The average-balance routine prices a unit count against one row of a slab table. All
' of them read shared class state: Startdate, EndDate, ChgFreq, IsCalForPeriodical and
' rsFinalOutPut. Errors are rethrown through LANVOVEXError with the method name and gModuleName.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data


Partial Public Class bChargeCalc
    Inherits BusinessCommon

#Region "Charges CalculationVariables"
#End Region

    ''' <summary>
    ''' Charges one account for each window in which its balance went below bAccMast.WithBalLimit.
    ''' When IsCalForPeriodical is 1, it also adds a report row to rsFinalOutPut for each window
    ''' whose charge is above zero. mPLAcNo is only copied into that row, and mMsgFordisp is only
    ''' shown in the InfoMsg event.
    ''' </summary>
    Private Sub CalculateChargesOnMinimumBalanceSPL(ByVal mAcno As Double, ByVal pTerminalId As Integer, ByVal mPLAcNo As Double, ByVal mMsgFordisp$)
        Dim mFinalChargeCalculated As Decimal
        Dim mChargeCalculated As Decimal, mLastChargeCalculated As Decimal
        Dim mOpeningDate As Date, mEndDate As Date
        Dim mMonth As Integer
        Dim mNoOfDay As Integer
        Dim mNoOfDayWithBalBelowMin As Integer, mCh2ou$
        Dim mCrBalance As Decimal
        Dim mRetValue As Boolean, bAcseg As New bAccounts
        Dim objChargeCalc As New dChargeCalc

        Dim bAccMast As bAccountMaster
        bAccMast = New bAccountMaster
        Dim rsAcNoNav As System.Data.DataTable, mStrPrevCalDate$
        Dim mEntryCount As Object, mLastChargeCalcDate As Integer
        Dim mDrAmt As Decimal, mSQLStr$, mCh2$, mCh3$, mCh4$
        Dim mLastDayChargeIsCalculated As Decimal
        Dim mJ As Integer
        Dim mLastBalChg As Double

        Try
            With bAcseg
                ' Only accounts that GetOnlyAccountsRecord finds are processed. bAccMast supplies
                ' WithBalLimit and ClearBalance for the balance tests further down.
                If bAcseg.GetOnlyAccountsRecord(mAcno) Then
                    bAccMast.GetRecord(mAcno, True)
                    RaiseEvent InfoMsg(mMsgFordisp & "....." & mAcno)
                    Dim mCrInt As Decimal
                    mCh4 = ""
                    mChargeCalculated = 0
                    Dim ChargeCalculated As Integer = 0
                    Dim BalBelowMinimumCh As Integer = 0
                    Dim NumberOfTimeWithBalBelowMin As Integer = 0
                    ' Closed accounts are skipped unless CalculateInOpAc is set.
                    If (.Status <> AccountStatusEnum.AccountClosed) Or CalculateInOpAc = True Then
                        ' The first window starts on the later of the run's Startdate and the
                        ' account's opening date.
                        mOpeningDate = Startdate
                        If .OpeningDate > mOpeningDate Then
                            mOpeningDate = CDate(.OpeningDate)
                        End If
                        mChargeCalculated = 0
                        mNoOfDayWithBalBelowMin = 0
                        mMonth = mOpeningDate.Day
                        mNoOfDayWithBalBelowMin = 0
                        If Month(mOpeningDate) = 4 Or Month(mOpeningDate) = 6 Or Month(mOpeningDate) = 9 Or Month(mOpeningDate) = 11 Then
                            mMonth = 30
                        End If
                        If Month(mOpeningDate) = 2 Then
                            mMonth = 28
                            If Year(mOpeningDate) Mod 4 = 0 Then
                                mMonth = 29
                            End If
                        End If
                        ' This reassignment replaces the month lengths set just above, so the
                        ' first end date is the start date itself.
                        mMonth = mOpeningDate.Day
                        ' Seeds the loop test with the start date itself, so nothing is
                        ' charged when the account opens on or after EndDate. DateSerial
                        ' builds the date from its parts, whatever the current culture.
                        mEndDate = DateSerial(Year(mOpeningDate), Month(mOpeningDate), mMonth)
                        ' On SQL Server the "##" prefix names a global temporary table, which
                        ' other sessions can see. The terminal id in the name keeps each
                        ' terminal's table separate.
                        If objChargeCalc.DBType = DataBaseTypeEnum.SQLSERVER Then
                            mCh2ou = "##Charges" & pTerminalId
                        Else
                            mCh2ou = "Charges" & pTerminalId
                        End If

                        ' Each pass handles one charging window, from mOpeningDate to mEndDate.
                        ' The loop stops once a window's end reaches EndDate.
                        Do Until mEndDate >= CDate(EndDate)
                            ' Sets the month's length: 31 by default, 30 for April, June,
                            ' September and November, and 28 for February, or 29 when the year
                            ' divides by 4.
                            mMonth = 31
                            mNoOfDayWithBalBelowMin = 0
                            If Month(mOpeningDate) = 4 Or Month(mOpeningDate) = 6 Or Month(mOpeningDate) = 9 Or Month(mOpeningDate) = 11 Then
                                mMonth = 30
                            End If
                            If Month(mOpeningDate) = 2 Then
                                mMonth = 28
                                If Year(mOpeningDate) Mod 4 = 0 Then
                                    mMonth = 29
                                End If
                            End If
                            ' When ChgFreq is 0 the window ends on the last day of its month.
                            ' Otherwise it runs straight to EndDate.
                            If ChgFreq = 0 Then
                                mEndDate = DateSerial(Year(mOpeningDate), Month(mOpeningDate), mMonth)
                            Else
                                mEndDate = EndDate
                            End If

                            If mEndDate > EndDate Then
                                mEndDate = EndDate
                            End If
                            '-------Month End Date 

                            mSQLStr = "Select * from " & mCh2ou & " Where acno=" & mAcno & " and TrnDate Between '" & objChargeCalc.GetDateStringForSQL(mOpeningDate, False) & "' and '" & objChargeCalc.GetDateStringForSQL(mEndDate, False) & "' order by TrnDate, AuthorisationTime,crdr, Auto  "

                            ' The rows come sorted by date, authorisation time, crdr and Auto, so
                            ' the running balance follows posting order. The first row's
                            ' OpeningBalance seeds that balance.
                            rsAcNoNav = objChargeCalc.GetRecordForMinimumBal(mSQLStr)
                            If rsAcNoNav.Rows.Count <> 0 Then
                                Dim rows As DataRow
                                rows = rsAcNoNav.Rows(0)
                                Dim closingBalance As Decimal = rows("OpeningBalance")
                                For Each rw As DataRow In rsAcNoNav.Rows
                                    ' A CrDr below 4 counts as a credit and adds to the balance;
                                    ' any other value is a debit and subtracts. Only debits are
                                    ' tested against the limit. For example, with an opening
                                    ' balance of 1000 and a limit of 500, a credit of 200 gives
                                    ' 1200. A debit of 800 then gives 400, which counts once.
                                    If rw("CrDr") < 4 Then
                                        closingBalance = closingBalance + rw("Amount")
                                    Else
                                        closingBalance -= rw("Amount")

                                        ChargeCalculated = 1
                                        If closingBalance < bAccMast.WithBalLimit Then
                                            mNoOfDayWithBalBelowMin = mNoOfDayWithBalBelowMin + 1

                                        End If
                                    End If

                                Next

                            Else
                                ' With no entries in the window, the balance is taken from the
                                ' OpeningBalance of the first later entry. If there is no later
                                ' entry, the account's ClearBalance is used. This single balance
                                ' is tested once against the limit.
                                rsAcNoNav = Nothing


                                mSQLStr = "Select * from " & mCh2ou & " Where acno=" & mAcno & " and trnDate > '" & Format(mEndDate, "dd-MMM-yyyy") & "' order by trnDate "
                                rsAcNoNav = objChargeCalc.GetRecordForMinimumBal(mSQLStr)
                                Dim row As DataRow = Nothing
                                If rsAcNoNav.Rows.Count <> 0 Then
                                    row = rsAcNoNav.Rows(0)
                                    mCrBalance = row("OpeningBalance")
                                Else
                                    mCrBalance = bAccMast.ClearBalance
                                End If
                                ChargeCalculated = 1

                                If mCrBalance < bAccMast.WithBalLimit Then
                                    mNoOfDayWithBalBelowMin = mNoOfDayWithBalBelowMin + 1
                                End If

                            End If
                            ' The count is reduced to a 0/1 flag that chooses the pricing branch.
                            ' The count itself is still the unit used in the price.
                            If mNoOfDayWithBalBelowMin > 0 Then
                                NumberOfTimeWithBalBelowMin = 1
                            Else
                                NumberOfTimeWithBalBelowMin = 0
                            End If

                            ' Resetting ChargeCalculated to 0 means the slab branch runs whenever
                            ' the flag is set, and the next branch runs when it is not.
                            ChargeCalculated = 0
                            mJ = 1
                            mCrInt = 0
                            ' The count is made a Decimal so it can be compared with the slab
                            ' bounds and multiplied by the per-unit rate.
                            mCrInt = New Decimal(mNoOfDayWithBalBelowMin)
                            mEntryCount = mEndDate
                            mFinalChargeCalculated = 0
                            mChargeCalculated = 0

                            If ChargeCalculated = 0 And NumberOfTimeWithBalBelowMin <> 0 Then

                                ' Picks the first of the nine slabs whose upper bound mCol1
                                ' reaches the count. If none does, the loop leaves mJ at 10, which
                                ' is clamped to 9. The price is the base in mcol3 plus count ×
                                ' mCol4, capped by mCol5 when that is above zero. For example,
                                ' with a count of 3 and mCol1 starting (2, 5), the slab is 2. With
                                ' mcol3=50 and mCol4=10 the price is 80, and with mCol5=75 it is
                                ' capped to 75.
                                For mJ = 1 To 9
                                    If (mCol1(mJ)) >= mCrInt Then Exit For
                                Next mJ
                                If mJ > 9 Then mJ = 9
                                mFinalChargeCalculated = Val(mcol3(mJ))
                                If Val(mCol4(mJ)) > 0 Then
                                    mFinalChargeCalculated = mFinalChargeCalculated + mCrInt * Val(mCol4(mJ))
                                End If
                                If Val(mCol5(mJ)) > 0 Then
                                    If mFinalChargeCalculated > Val(mCol5(mJ)) Then
                                        mFinalChargeCalculated = Val(mCol5(mJ))
                                    End If
                                End If
                                mLastChargeCalcDate = mJ
                                mLastDayChargeIsCalculated = mCrInt
                                mChargeCalculated = mChargeCalculated + mFinalChargeCalculated
                                ' BalBelowMinimumCh is only incremented for slabs with a non-zero
                                ' upper bound.
                                If Val(mCol1(mJ)) <> 0 Then
                                    BalBelowMinimumCh = BalBelowMinimumCh + NumberOfTimeWithBalBelowMin


                                End If

                                '--- Calculating Monthly Charge
                            ElseIf NumberOfTimeWithBalBelowMin = 0 Then
                                ' This branch always tests slab 1. The count is 0 here, so the
                                ' per-unit addition adds nothing and the cap can only lower the
                                ' charge, which therefore stays 0. The flag can still be raised to
                                ' 1, and so still counted in BalBelowMinimumCh, when slab 1's
                                ' bound is non-zero, is not 99999999999.99, and exceeds
                                ' WithBalLimit, which in turn is above zero.
                                mJ = 1
                                If mCrInt < Val(mCol1(mJ)) And mCrInt < bAccMast.WithBalLimit And bAccMast.WithBalLimit <= Val(mCol1(mJ)) And Val(mCol1(mJ)) <> 0 Then
                                    If Val(mCol1(mJ)) <> 99999999999.99 Then
                                        NumberOfTimeWithBalBelowMin = 1
                                    End If
                                End If
                                '-- This if statement belongs to min. balance charge for for
                                '-- current month
                                If mJ > 9 Then mJ = 9
                                If Val(mCol4(mJ)) > 0 Then
                                    mFinalChargeCalculated = mFinalChargeCalculated + mCrInt * Val(mCol4(mJ))
                                End If
                                If Val(mCol5(mJ)) > 0 Then
                                    If mFinalChargeCalculated > Val(mCol5(mJ)) Then
                                        mFinalChargeCalculated = Val(mCol5(mJ))
                                    End If
                                End If
                                mLastChargeCalcDate = mJ
                                mLastDayChargeIsCalculated = mCrInt
                                mChargeCalculated = mChargeCalculated + mFinalChargeCalculated
                                BalBelowMinimumCh = BalBelowMinimumCh + NumberOfTimeWithBalBelowMin


                            Else
                                mJ = mLastChargeCalcDate
                                mCrInt = mLastDayChargeIsCalculated
                                Exit Sub
                            End If
                            ' mcol6 caps the total for the window. Only when the cap applies does
                            ' bAccMast.Charges receive the capped value plus mLastBalChg.
                            If Val(mcol6(mJ)) > 0 Then
                                If mChargeCalculated > Val(mcol6(mJ)) Then
                                    mFinalChargeCalculated = Val(mcol6(mJ))
                                    bAccMast.Charges = mFinalChargeCalculated + mLastBalChg
                                End If
                            End If

                            ' The row is labelled with the month and year of the window's start.
                            ' SlabFrom and SlabTo both hold the chosen slab's upper bound, and
                            ' EffFrom and EffTo hold the whole run period, not just the window.
                            If IsCalForPeriodical = 1 And mFinalChargeCalculated > 0 Then
                                PrintList(mAcno, bAcseg.Name, bAcseg.OpeningDate, mCrInt, 0, 0, 0, mFinalChargeCalculated, 0, 0, mcol3(mJ), mCol5(mJ))

                                With rsFinalOutPut
                                    Dim rw As DataRow = .NewRow()
                                    rw("PatternNo") = 0
                                    rw("SubPatternNo") = 0
                                    rw("brGrade") = 0
                                    rw("ApplAmtType") = 0
                                    rw("Acno") = bAcseg.AcNo
                                    rw("PLAcNo") = mPLAcNo
                                    rw("ChargeDesc") = "Minimum Bal. Charges For The Period Of " & MonthName(Month(mOpeningDate)) & "-" & Year(mOpeningDate)
                                    rw("ChargesNo") = 0
                                    rw("EffFrom") = Startdate
                                    rw("EffTo") = EndDate
                                    rw("SlabFrom") = mCol1(mJ)
                                    rw("SlabTo") = mCol1(mJ)
                                    rw("FlatCharge") = 0
                                    rw("Fixed") = 0
                                    rw("CalculatedCharges") = mFinalChargeCalculated
                                    rw("MinCharges") = mcol3(mJ)
                                    rw("MaxCharges") = mCol5(mJ)
                                    rw("FinalApplChg") = mFinalChargeCalculated
                                    .Rows.Add(rw)
                                End With
                            End If

                            ChargeCalculated = 1

                            ' Advances by one month, or by three when ChgFreq is not 0.
                            ' Each later window starts on the first day of its month.
                            mOpeningDate = DateSerial(Year(mOpeningDate), Month(mOpeningDate), 1)
                            If ChgFreq = 0 Then mOpeningDate = DateAdd("m", 1, mOpeningDate) Else mOpeningDate = DateAdd("m", 3, mOpeningDate)
                        Loop
                    End If
                End If


            End With
            rsAcNoNav = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculateChargesOnMinimumBalanceSPL", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Builds the lowest (isFirst) or highest account number for a branch and account type. It pads
    ''' the type to three digits, then appends 000001 or 999999. For example, branch "12" and type
    ''' "5" give 12005000001 or 12005999999. A type longer than three characters is used as it is.
    ''' Val reads only the leading digits, so a non-numeric part shortens the number.
    ''' </summary>
    Private Function GetAccountNumberFromACType(ByVal mBranchCode$, ByVal mActype$, ByVal isFirst As Boolean) As Double
        Try
            Dim [ctype] As String
            If Len(Trim(mActype)) = 1 Then
                [ctype] = "00" & Trim(mActype)
            ElseIf Len(Trim(mActype)) = 2 Then
                [ctype] = "0" & Trim(mActype)
            Else
                [ctype] = Trim(mActype)
            End If
            If (isFirst = True) Then
                GetAccountNumberFromACType = Val(mBranchCode & Trim([ctype]) & "000001")
            Else
                GetAccountNumberFromACType = Val(mBranchCode & Trim([ctype]) & "999999")
            End If
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountNumberFromACType", gModuleName)
        End Try


    End Function

    ''' <summary>
    ''' Returns the WithdrawableFund of the account. If GetRecord finds no record, the function
    ''' keeps its default Decimal value of 0.
    ''' </summary>
    Private Function GetAccountBalance(ByVal mAcno As Double) As Decimal
        Dim bAccountMaster As bAccountMaster
        bAccountMaster = New bAccountMaster
        Try
            Dim mRetvalue As Decimal
            Dim bCrInt As Decimal
            If bAccountMaster.GetRecord(mAcno, True) Then
                bCrInt = bAccountMaster.WithdrawableFund
                GetAccountBalance = bCrInt

            End If
            bAccountMaster = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountBalance", gModuleName)
        End Try


    End Function
#Region "Charge Calculation Functions"
    ''' <summary>
    ''' Prices a unit count against the slab that fFindSlabOnAmt picks for pAmt at pEndDt. A result
    ''' of -1 means no slab, and the function then returns 0. Any other result is a 1-based row
    ''' index, hence k - 1.
    ''' </summary>
    Private Function FChGForAverageBalance(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Int16, Optional ByVal pChgBaseType As Object = Nothing, Optional ByVal pIsForChgcalc As Boolean = False) As Decimal
        Dim objChargeCalc As dChargeCalc, nrofdaysInMonth As Double, no_of_blocks As Double, k As Int16, cntr As Integer
        Dim mFixedAdded As Decimal ' Fixed amount included in the charge
        Try
            objChargeCalc = New dChargeCalc
            ' When pChgBaseType is missing, DBNull or 0, the unit count comes from the account's
            ' entries in the period. That count is read from mStrTmptable when pIsForChgcalc is
            ' set. Any other pChgBaseType is used directly as the count.
            If IsNothing(pChgBaseType) Then
                If pIsForChgcalc = True Then
                    nrofdaysInMonth = objChargeCalc.FindAcEntriesInPeriod(pAcNo, pStartDt, pEndDt, True, mStrTmptable)
                Else
                    nrofdaysInMonth = objChargeCalc.FindAcEntriesInPeriod(pAcNo, pStartDt, pEndDt, False, "")
                End If
            ElseIf IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                If pIsForChgcalc = True Then
                    nrofdaysInMonth = objChargeCalc.FindAcEntriesInPeriod(pAcNo, pStartDt, pEndDt, True, mStrTmptable)
                Else
                    nrofdaysInMonth = objChargeCalc.FindAcEntriesInPeriod(pAcNo, pStartDt, pEndDt, False, "")
                End If
            Else
                nrofdaysInMonth = pChgBaseType
            End If
            k = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)
            If k <> -1 Then
                ' A positive Flat amount is the whole charge: Fixed, Minimum and Maximum are not
                ' applied to it.
                If Not IsDBNull(pRsSlab.Rows.Item(k - 1)("Flat")) AndAlso pRsSlab.Rows.Item(k - 1)("Flat") > 0 Then
                    FChGForAverageBalance = pRsSlab.Rows.Item(k - 1)("Flat")
                Else
                    ' Units are grouped into blocks of BlockNo, rounding up, and the Free blocks
                    ' are taken off. Without a positive BlockNo, each unit is one block. For
                    ' example, 25 units with BlockNo 10 and Free 1 give Ceiling(2.5) - 1 = 2.
                    If pRsSlab.Rows.Item(k - 1)("BlockNo") > 0 Then
                        no_of_blocks = Math.Ceiling(nrofdaysInMonth / pRsSlab.Rows.Item(k - 1)("BlockNo"))
                        no_of_blocks = no_of_blocks - IIf(IsDBNull(pRsSlab.Rows.Item(k - 1)("Free")), 0, pRsSlab.Rows.Item(k - 1)("Free"))
                    Else
                        no_of_blocks = nrofdaysInMonth
                        no_of_blocks = no_of_blocks - IIf(IsDBNull(pRsSlab.Rows.Item(k - 1)("Free")), 0, pRsSlab.Rows.Item(k - 1)("Free"))
                    End If
                    ' A positive PerUnitCharge prices the blocks, or gives Minimum when no
                    ' chargeable blocks remain. That result is replaced below when Percentage is
                    ' positive, or when BlockNo is positive and no percentage is set.
                    If pRsSlab.Rows.Item(k - 1)("PerUnitCharge") > 0 Then
                        If no_of_blocks > 0 Then
                            FChGForAverageBalance = no_of_blocks * IIf(IsDBNull(pRsSlab.Rows.Item(k - 1)("PerUnitCharge")), 0, pRsSlab.Rows.Item(k - 1)("PerUnitCharge"))
                        Else
                            FChGForAverageBalance = pRsSlab.Rows.Item(k - 1)("Minimum")
                        End If
                    End If

                    ' Continuing the example, with no Percentage and a BlockCharge of 15, the
                    ' charge is 30. A Percentage instead charges blocks × Percentage / 100.
                    If no_of_blocks > 0 Then
                        If IsDBNull(pRsSlab.Rows.Item(k - 1)("Percentage")) OrElse pRsSlab.Rows.Item(k - 1)("Percentage") <= 0 Then
                            If pRsSlab.Rows.Item(k - 1)("BlockNo") > 0 Then
                                FChGForAverageBalance = no_of_blocks * IIf(IsDBNull(pRsSlab.Rows.Item(k - 1)("BlockCharge")), 0, pRsSlab.Rows.Item(k - 1)("BlockCharge"))
                            End If
                        Else
                            FChGForAverageBalance = no_of_blocks * pRsSlab.Rows(k - 1)("Percentage") / 100
                        End If
                    End If

                    ' Fixed is always added before the limits are applied. Minimum and Maximum
                    ' only take effect when they are above zero. Continuing the example, a Fixed
                    ' of 5 gives 35, which a Minimum of 50 raises to 50.
                    FChGForAverageBalance = FChGForAverageBalance + pRsSlab.Rows.Item(k - 1)("Fixed")
                    mFixedAdded = pRsSlab.Rows.Item(k - 1)("Fixed")
                    If FChGForAverageBalance < pRsSlab.Rows(k - 1)("Minimum") Then
                        If pRsSlab.Rows.Item(k - 1)("Minimum") > 0 Then
                            FChGForAverageBalance = pRsSlab.Rows.Item(k - 1)("Minimum")
                        End If
                    ElseIf FChGForAverageBalance > pRsSlab.Rows(k - 1)("Maximum") Then
                        If pRsSlab.Rows(k - 1)("Maximum") > 0 Then
                            FChGForAverageBalance = pRsSlab.Rows.Item(k - 1)("Maximum")
                        End If
                    End If

                End If
            End If
            ' After PrintList, the slab details are written onto the last row of rsFinalOutPut. In
            ' the Flat case mFixedAdded stays 0, so CalculatedCharges equals FinalApplChg.
            If IsCalForPeriodical = 1 AndAlso k <> -1 Then
                PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(nrofdaysInMonth), pAmt, pRsSlab.Rows(k - 1)("Fixed"), pRsSlab.Rows(k - 1)("Flat"), FChGForAverageBalance, pRsSlab.Rows(k - 1)("PatternNo"), pRsSlab.Rows(k - 1)("SubPatternNo"), pRsSlab.Rows(k - 1)("Minimum"), pRsSlab.Rows(k - 1)("Maximum"))
                With rsFinalOutPut
                    cntr = .Rows.Count - 1
                    .Rows(cntr)("EffFrom") = pRsSlab.Rows.Item(k - 1)("EffFrom")
                    .Rows(cntr)("EffTo") = pRsSlab.Rows.Item(k - 1)("EffTo")
                    .Rows(cntr)("SlabFrom") = pRsSlab.Rows.Item(k - 1)("SlabFrom")
                    .Rows(cntr)("SlabTo") = pRsSlab.Rows.Item(k - 1)("SlabTo")
                    .Rows(cntr)("FlatCharge") = pRsSlab.Rows.Item(k - 1)("Flat")
                    .Rows(cntr)("Fixed") = pRsSlab.Rows.Item(k - 1)("Fixed")
                    ' CalculatedCharges leaves out any Fixed added, while FinalApplChg includes it.
                    .Rows(cntr)("CalculatedCharges") = FChGForAverageBalance - mFixedAdded
                    .Rows(cntr)("MinCharges") = pRsSlab.Rows(k - 1)("Minimum")
                    .Rows(cntr)("MaxCharges") = pRsSlab.Rows(k - 1)("Maximum")
                    .Rows(cntr)("FinalApplChg") = FChGForAverageBalance
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForAverageBalance", gModuleName)
        End Try
    End Function
#End Region
End Class
