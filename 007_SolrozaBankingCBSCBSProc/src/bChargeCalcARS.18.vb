' Works out account charges for the charge calculation: a per-period minimum-balance charge, a
' slab charge driven by the number of entries, and two small helpers that build an account-number
' bound and read a withdrawable balance. The minimum-balance routine replays each period's entries
' from a per-terminal work table and counts how often the running balance falls below the
' account's withdrawal limit. It maps that count onto the slab columns mCol1 to mcol6 to get a
' charge. The routines read the class's Startdate, EndDate, ChgFreq and IsCalForPeriodical
' settings. When IsCalForPeriodical is 1, both charge routines call PrintList and write their
' result into rsFinalOutPut.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Transactions
Imports Solroza.Banking.Common
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bChargeCalcARS
    Inherits BusinessCommon

    ''' <summary>
    ''' Walks the account from the later of Startdate and its opening date up to EndDate, one period
    ''' at a time, and charges by the number of withdrawal-limit breaches per period rather than by
    ''' an amount of money. Output goes to PrintList and rsFinalOutPut, and the capped case goes to
    ''' dbaccountData.Charges; the Sub returns nothing.
    ''' </summary>
    Private Sub CalculateChargesOnMinimumBalanceSPL(ByVal mAcno As Double, ByVal pTerminalId As Integer, ByVal mPLAcNo As Double, ByVal mMsgFordisp As String)
        Try

            Dim mCal As Decimal
            Dim mGetRec As Boolean
            Dim mVal As Double
            Dim mFinalCal As Decimal
            Dim PatternNo As Integer
            Dim mOldCal As Decimal
            Dim j As Integer
            Dim mWithDrawAccountNo As Double
            Dim mClearBalance As Decimal

            Dim acmaster As New bAccounts
            Dim dbCharges As New dChargeCalc
            Dim LastDate As Date
            Dim mainTable As String
            Dim mStartDate, mEndDate As Date
            Dim i As Integer
            Dim mModifiedClosingbalance As Decimal

            Dim mReducedAccountBalance As Decimal

            'Get Account Name
            Dim dbaccountData As New bAccountMaster
            Dim mQuery As String

            Dim mSqlQuery As String
            Dim tblAccountEntry As DataTable
            Dim AccountRows As DataRow
            Dim acRowMaster As DataRow

            Dim mEffectedDatetoapply As Integer
            Dim rowAccountInterest As DataRow

            Dim mClosingbalance As Decimal

            Dim mCount As Integer
            Dim tmpDate As Date
            Dim mReturnPrint As Integer
            Dim mCheckBit As Byte
            Dim mFPT As Integer
            Dim mDateToCheck As Date
            Dim mCharges As Decimal
            Dim MaxC As Integer
            Dim mBaseAm As Double
            Dim mCreditCount As Integer
            Dim mFlag As Integer

            Dim mMinimumBalLimt As Decimal
            Dim rowAc As DataRow

            ' When no account record is found, nothing is calculated and the method only releases
            ' its objects.
            If acmaster.GetOnlyAccountsRecord(mAcno) = True Then
                dbaccountData.GetRecord(mAcno, True)
                RaiseEvent InfoMsg(mMsgFordisp & "....." & CStr(mAcno))

                mFPT = 0
                mReducedAccountBalance = 0
                mGetRec = False
                mQuery = ""
                Dim ClosingCount As Integer
                Dim RepeateCount As Integer

                Dim IndexNo As Integer
                Dim ChargeAmt As Decimal
                Dim MinChargeAmt As Decimal

                mEndDate = Startdate
                MinChargeAmt = 0

                mCount = 0
                mCreditCount = 0
                mFlag = 0
                ' A closed account is processed only when CalculateInOpAc is True.
                If acmaster.Status <> Solroza.Banking.CBS.Enums.EnumClass.AccountStatusEnum.AccountClosed Or CalculateInOpAc = True Then

                    mainTable = ""
                    mMinimumBalLimt = 0

                    ' A period never starts before the account's opening date.
                    mStartDate = CDate(Startdate)
                    If acmaster.OpeningDate > mStartDate Then
                        mStartDate = CDate(acmaster.OpeningDate)
                    End If

                    mModifiedClosingbalance = 0
                    mCreditCount = 0
                    Dim mTmpDate As Integer
                    mTmpDate = mStartDate.Day
                    mCreditCount = 0
                    If (Month(mStartDate) = 4 Or Month(mStartDate) = 6 Or Month(mStartDate) = 9 Or Month(mStartDate) = 11) Then
                        mTmpDate = 30
                    End If
                    If Month(mStartDate) = 2 Then
                        mTmpDate = 28
                        If Year(mStartDate) Mod 4 = 0 Then
                            mTmpDate = 29
                        End If
                    End If

                    mTmpDate = mStartDate.Day
                    ' mTmpDate is reset to the start day, so mEndDate begins equal to mStartDate.
                    ' DateSerial builds the date from its parts, whatever the current culture.
                    mEndDate = DateSerial(Year(mStartDate), Month(mStartDate), mTmpDate)

                    ' Picks the work-table name from the terminal id, for example terminal 7 gives
                    ' "##Charges7" on Oracle and "Charges7" otherwise; the name and the account
                    ' number are built into the SQL text.
                    If dbCharges.DBType = Solroza.Banking.CBS.Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        mainTable = "##Charges" & pTerminalId
                    Else
                        mainTable = "Charges" & pTerminalId
                    End If

                    ' Each pass handles one period; the loop stops once a period's end reaches
                    ' EndDate.
                    Do Until mEndDate >= CDate(Me.EndDate)

                        mTmpDate = 31
                        mCreditCount = 0
                        mReducedAccountBalance = 0
                        ' Finds the last day of the start month: 30 for April, June, September and
                        ' November, 28 or 29 for February, and 31 otherwise. Any year divisible by
                        ' 4 counts as leap, so a start of 10 February 2024 gives an end of 29
                        ' February 2024.
                        If (Month(mStartDate) = 4 Or Month(mStartDate) = 6 Or Month(mStartDate) = 9 Or Month(mStartDate) = 11) Then
                            mTmpDate = 30
                        End If

                        If Month(mStartDate) = 2 Then
                            mTmpDate = 28
                            If Year(mStartDate) Mod 4 = 0 Then
                                mTmpDate = 29
                            End If
                        End If
                        ' A ChgFreq of 0 gives calendar-month periods; any other value makes one
                        ' period running to EndDate, so the loop runs only once.
                        If Me.ChgFreq = 0 Then 'i.e Monthly
                            mEndDate = DateSerial(Year(mStartDate), Month(mStartDate), mTmpDate)
                        Else    'i.e Quarterly
                            mEndDate = CDate(Me.EndDate)
                        End If

                        ' Keeps the last month from running past EndDate.
                        If mEndDate > Me.EndDate Then
                            mEndDate = CDate(Me.EndDate)
                        End If

                        ' The order by TrnDate, AuthorisationTime, crdr and Auto replays the
                        ' entries in posting order, which the running-balance test below depends
                        ' on.
                        mSqlQuery = "Select * from " & mainTable & " Where acno=" & mAcno & " and TrnDate Between '" & dbCharges.GetDateStringForSQL(mStartDate, False) & "' and '" & dbCharges.GetDateStringForSQL(mEndDate, False) & "' order by TrnDate, AuthorisationTime,crdr, Auto  "
                        tblAccountEntry = dbCharges.GetRecordForMinimumBal(mSqlQuery)

                        If tblAccountEntry.Rows.Count <> 0 Then
                            rowAccountInterest = tblAccountEntry.Rows(0)
                            ' The running balance starts from the OpeningBalance stored on the
                            ' period's first entry.
                            mModifiedClosingbalance = CDec(rowAccountInterest.Item("OpeningBalance"))

                            For Each AccountRows In tblAccountEntry.Rows

                                ' CrDr codes below 4 add the amount and all others subtract it.
                                ' The limit is checked only after a subtraction, so the count is
                                ' the number of subtracting entries that leave the balance under
                                ' WithBalLimit. With an opening of 1000, a limit of 500 and debits
                                ' of 600 and 100, the count is 2.
                                If AccountRows.Item("CrDr") < 4 Then
                                    mModifiedClosingbalance = mModifiedClosingbalance + AccountRows.Item("Amount")
                                Else
                                    mModifiedClosingbalance = mModifiedClosingbalance - AccountRows.Item("Amount")
                                    ClosingCount = 1
                                    If mModifiedClosingbalance < dbaccountData.WithBalLimit Then
                                        mReducedAccountBalance = mReducedAccountBalance + 1
                                    End If
                                End If
                            Next
                        Else
                            ' When the period has no entries, the balance through it is taken from
                            ' the OpeningBalance of the first later entry, or from the account's
                            ' ClearBalance when there is none. Such a period can count at most one
                            ' breach.
                            tblAccountEntry = Nothing
                            ' If first time search for opening balance

                            mSqlQuery = "Select * from " & mainTable & " Where acno=" & mAcno & " and trnDate > '" & Format(mEndDate, "dd-MMM-yyyy") & "' order by trnDate "


                            tblAccountEntry = dbCharges.GetRecordForMinimumBal(mSqlQuery)

                            acRowMaster = Nothing
                            If tblAccountEntry.Rows.Count <> 0 Then
                                acRowMaster = tblAccountEntry.Rows(0)
                                mModifiedClosingbalance = CDec(acRowMaster.Item("OpeningBalance"))
                            Else
                                mModifiedClosingbalance = dbaccountData.ClearBalance
                            End If

                            ClosingCount = 1
                            If mModifiedClosingbalance < dbaccountData.WithBalLimit Then
                                mReducedAccountBalance = mReducedAccountBalance + 1
                            End If
                        End If
                        ' mReducedAccountBalance is reset at the start of each period, so only
                        ' drops in this period count here.
                        If mReducedAccountBalance > 0 Then
                            mFlag = 1
                        Else
                            mFlag = 0
                        End If

                        mClosingbalance = 0
                        ClosingCount = 1
                        mMinimumBalLimt = 0
                        ' From here mClosingbalance holds the breach count, not money, and the
                        ' slab columns are compared against that count.
                        mClosingbalance = mReducedAccountBalance
                        tmpDate = mEndDate
                        ChargeAmt = 0

                        ' j starts at 0 and is set to 1 at the end of every pass, so this branch
                        ' can run only for the first period.
                        If (j = 0) And (mFlag <> 0) Then
                            ClosingCount = 1
                            ' Takes the first slab whose mCol1 is at least the count, stopping at
                            ' slab 9. With mCol1 values 1 and 3 and a count of 2, slab 1 fails and
                            ' slab 2 is chosen.
                            Do Until mCol1(ClosingCount) >= mClosingbalance
                                ClosingCount = ClosingCount + 1
                                If ClosingCount > 9 Then Exit Do
                            Loop
                            If ClosingCount > 9 Then
                                ClosingCount = 9
                            End If
                            ' The charge is the slab's mcol3, plus count × mCol4 when mCol4 is
                            ' positive, held to mCol5 when mCol5 is positive. With mcol3 of 50,
                            ' mCol4 of 10 and a count of 2, the charge is 70, or 60 if mCol5 is
                            ' 60.
                            ChargeAmt = Val(mcol3(ClosingCount))

                            If Val(mCol4(ClosingCount)) > 0.0# Then
                                ChargeAmt = ChargeAmt + (mClosingbalance * Val(mCol4(ClosingCount)))
                            End If
                            If Val(mCol5(ClosingCount)) > 0.0# Then
                                If ChargeAmt > Val(mCol5(ClosingCount)) Then
                                    ChargeAmt = Val(mCol5(ClosingCount))
                                End If
                            End If
                            PatternNo = ClosingCount
                            mOldCal = mClosingbalance


                            ' MinChargeAmt keeps a running total across periods and is later
                            ' checked against mcol6.
                            MinChargeAmt = MinChargeAmt + ChargeAmt
                            If Val(mCol1(ClosingCount)) <> 0 Then
                                mCreditCount = mCreditCount + mFlag
                            End If

                        ElseIf mFlag = 0 Then
                            'This routine has been added to ensure that when value mClosingbalance value is less than the minimum creditbal but more than 0 then
                            'it will calculate charges on it

                            ClosingCount = 1
                            ' Reached only with a count of 0, so mClosingbalance is 0 and
                            ' ChargeAmt stays 0 through the steps below. The test only decides
                            ' whether mFlag, and with it mCreditCount, rises by one. It uses slab
                            ' 1 alone, and that slab's mCol1 must be non-zero and not
                            ' 99999999999.99.
                            If mClosingbalance < Val(mCol1(ClosingCount)) And (mClosingbalance < dbaccountData.WithBalLimit) _
                                And (dbaccountData.WithBalLimit <= Val(mCol1(ClosingCount))) _
                                And Not (Val(mCol1(ClosingCount)) = 0) _
                                AndAlso Not Val(mCol1(ClosingCount)) = 99999999999.99 Then
                                mFlag = 1
                            End If

                            If ClosingCount > 9 Then
                                ClosingCount = 9
                            End If


                            If Val(mCol4(ClosingCount)) > 0.0# Then
                                ChargeAmt = ChargeAmt + (mClosingbalance * Val(mCol4(ClosingCount)))
                            End If
                            If Val(mCol5(ClosingCount)) > 0.0# Then
                                If ChargeAmt > Val(mCol5(ClosingCount)) Then
                                    ChargeAmt = Val(mCol5(ClosingCount))
                                End If
                            End If
                            PatternNo = ClosingCount
                            mOldCal = mClosingbalance

                            MinChargeAmt = MinChargeAmt + ChargeAmt
                            mCreditCount = mCreditCount + mFlag
                        Else
                            ' In a period after the first that has any breach, this branch puts
                            ' back the first period's slab and count and leaves the method. No row
                            ' is written for that period, and the clean-up at the end of the
                            ' method does not run.
                            ClosingCount = PatternNo
                            mClosingbalance = mOldCal
                            Exit Sub
                        End If

                        ' When mcol6 is positive and the total so far exceeds it, that period's
                        ' charge becomes mcol6, and dbaccountData.Charges is set to it plus mVal.
                        If Val(mcol6(ClosingCount)) > 0 Then
                            If MinChargeAmt > Val(mcol6(ClosingCount)) Then
                                ChargeAmt = Val(mcol6(ClosingCount))
                                dbaccountData.Charges = ChargeAmt + mVal
                            End If
                        End If

                        ' A period produces output only in periodical mode and only with a
                        ' positive charge, so a period with no charge adds no row.
                        If Me.IsCalForPeriodical = 1 And ChargeAmt > 0 Then
                            PrintList(CDbl(mAcno), acmaster.Name, acmaster.OpeningDate, CInt(mClosingbalance), _
                        0, 0, 0, ChargeAmt, "0", "0", CDec(mcol3(ClosingCount)), CDec(mCol5(ClosingCount)))

                            'create record in work table
                            With rsFinalOutPut
                                Dim row As DataRow = rsFinalOutPut.NewRow()
                                row("PatternNo") = 0
                                row("SubPatternNo") = 0
                                row("brGrade") = 0
                                row("ApplAmtType") = 0
                                row("Acno") = acmaster.AcNo
                                row("PLAcNo") = mPLAcNo
                                ' The description uses the month and year of the period's start;
                                ' for a quarterly run it names only the first month.
                                row("ChargeDesc") = "Minimum Bal. Charges For The Period Of " & MonthName(Month(mStartDate)) & "-" & Year(mStartDate)
                                row("ChargesNo") = 0
                                row("EffFrom") = Startdate
                                row("EffTo") = Me.EndDate
                                ' SlabFrom and SlabTo both take the chosen slab's mCol1 value.
                                row("SlabFrom") = mCol1(ClosingCount)

                                row("SlabTo") = mCol1(ClosingCount)
                                row("FlatCharge") = 0
                                row("Fixed") = 0
                                row("CalculatedCharges") = ChargeAmt
                                row("MinCharges") = mcol3(ClosingCount)
                                row("MaxCharges") = mCol5(ClosingCount)
                                row("FinalApplChg") = ChargeAmt

                                .Rows.Add(row)

                            End With

                        End If

                        ' Marks every later pass as not being the first period, which the slab
                        ' branches above test.
                        j = 1
                        If Me.ChgFreq = 0 Then
                            ' Each later period starts on the first day of the following month.
                            mStartDate = DateSerial(Year(mStartDate), Month(mStartDate) + 1, 1)
                        Else
                            ' In practice this only runs once, since a non-monthly period already
                            ' ends at EndDate.
                            mStartDate = DateAdd("m", 3, mStartDate)
                        End If




                    Loop '(Until while loop)


                End If


            End If

            dbaccountData = Nothing
            acmaster = Nothing
            tblAccountEntry = Nothing
        Catch ex As Exception
            ' Any failure is rethrown wrapped by LANVOVEXError with the method name and
            ' gModuleName.
            Throw LANVOVEXError(ex, "CalculateChargesOnMinimumBalanceSPL", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a numeric account-number bound for a branch and account type: the lowest serial when
    ''' isFirst is True, the highest otherwise. For branch "12" and type "5" the result is
    ''' 12005000001, or 12005999999.
    ''' </summary>
    Private Function GetAccountNumberFromACType(ByVal mBranchCode As String, ByVal mActype As String, ByVal isFirst As Boolean) As Double
        Try

            Dim mTempActype As String

            ' Left-pads one- and two-character types to three digits; longer or empty types pass
            ' through trimmed and unchanged.
            If Len(Trim(mActype)) = 1 Then
                mTempActype = "00" & Trim(mActype)
            ElseIf Len(Trim(mActype)) = 2 Then
                mTempActype = "0" & Trim(mActype)
            Else
                mTempActype = Trim(mActype)
            End If

            If isFirst = True Then
                ' Val reads digits up to the first character that is not part of a number, so a
                ' branch code that is not numeric shortens or zeroes the result.
                GetAccountNumberFromACType = Val(mBranchCode & Trim(mTempActype) & "000001")
            Else
                GetAccountNumberFromACType = Val(mBranchCode & Trim(mTempActype) & "999999")
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountNumberFromACType", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the account's WithdrawableFund, or 0 when GetRecord does not return True.
    ''' </summary>
    Private Function GetAccountBalance(ByVal mAcno As Double) As Decimal
        Dim mRetValue As Decimal
        Dim mWithDrawAccountBalance As Decimal
        Dim dbaccountData As New bAccountMaster
        Try

            If dbaccountData.GetRecord(mAcno, True) = True Then
                mRetValue = dbaccountData.WithdrawableFund
                mWithDrawAccountBalance = mRetValue
            End If

            dbaccountData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountBalance", gModuleName)
        End Try
        Return mWithDrawAccountBalance
    End Function

#Region " New Implementations"

    ''' <summary>
    ''' Works out a slab charge driven by the number of entries: it finds the slab for pAmt, counts
    ''' units from the entry count, prices them and then applies the slab's Fixed, Minimum and
    ''' Maximum. It returns 0 when no slab matches.
    ''' </summary>
    Private Function FChGForAverageBalance(ByVal pAcNo As Double, ByVal pAmt As Decimal, ByVal pRsSlab As DataTable, ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pBaseType As Short, Optional ByVal pChgBaseType As Object = Nothing, Optional ByVal pIsForChgcalc As Boolean = False) As Decimal
        Dim mChg As Decimal
        Dim mFixedAdded As Decimal ' Fixed amount included in the charge
        Dim dbCharges As dChargeCalc
        Dim mUnits, mEntryCount As Double
        Dim mSlabNo As Short
        Dim mLastRow As Integer
        Try
            dbCharges = New dChargeCalc
            ' A missing, null or zero pChgBaseType means the entries are counted for the period.
            ' The count uses the mStrTmptable work table when pIsForChgcalc is True and the
            ' default source otherwise.
            If IsNothing(pChgBaseType) Then
                If pIsForChgcalc = True Then
                    mEntryCount = dbCharges.FindAcEntriesInPeriod(pAcNo, CDate(pStartDt), CDate(pEndDt), True, mStrTmptable)
                Else
                    mEntryCount = dbCharges.FindAcEntriesInPeriod(pAcNo, CDate(pStartDt), CDate(pEndDt), False, "")
                End If
            ElseIf IsDBNull(pChgBaseType) OrElse pChgBaseType = 0 Then
                If pIsForChgcalc = True Then
                    mEntryCount = dbCharges.FindAcEntriesInPeriod(pAcNo, CDate(pStartDt), CDate(pEndDt), True, mStrTmptable)
                Else
                    mEntryCount = dbCharges.FindAcEntriesInPeriod(pAcNo, CDate(pStartDt), CDate(pEndDt), False, "")
                End If
            Else
                ' Any other pChgBaseType is taken directly as the entry count.
                mEntryCount = CDbl(pChgBaseType)
            End If

            ' fFindSlabOnAmt gives a slab number starting at 1, so the matching row is mSlabNo -
            ' 1; a result of -1 leaves mChg at 0.
            mSlabNo = fFindSlabOnAmt(pAmt, pEndDt, pRsSlab, True)
            If mSlabNo <> -1 Then
                ' A positive Flat is the whole charge; it skips Fixed and the Minimum and Maximum
                ' checks.
                If Not IsDBNull(pRsSlab.Rows(mSlabNo - 1).Item("Flat")) AndAlso pRsSlab.Rows(mSlabNo - 1).Item("Flat") > 0 Then
                    mChg = CDec(pRsSlab.Rows(mSlabNo - 1).Item("Flat"))
                Else
                    If pRsSlab.Rows(mSlabNo - 1).Item("BlockNo") > 0 Then
                        ' Units are whole blocks of BlockNo entries, less the Free allowance. For
                        ' example, 25 entries with a BlockNo of 10 and 1 free give Ceiling(2.5) -
                        ' 1 = 2 units.
                        mUnits = Math.Ceiling(mEntryCount / pRsSlab.Rows(mSlabNo - 1).Item("BlockNo"))
                        mUnits = mUnits - IIf(IsDBNull(pRsSlab.Rows(mSlabNo - 1).Item("Free")), 0, pRsSlab.Rows(mSlabNo - 1).Item("Free"))
                    Else
                        mUnits = mEntryCount
                        mUnits = mUnits - IIf(IsDBNull(pRsSlab.Rows(mSlabNo - 1).Item("Free")), 0, pRsSlab.Rows(mSlabNo - 1).Item("Free"))
                    End If

                    ' Prices units at PerUnitCharge; when no units remain after the free
                    ' allowance, the slab's Minimum is used instead.
                    If pRsSlab.Rows(mSlabNo - 1).Item("PerUnitCharge") > 0 Then
                        If mUnits > 0 Then
                            mChg = mUnits * IIf(IsDBNull(pRsSlab.Rows(mSlabNo - 1).Item("PerUnitCharge")), 0, pRsSlab.Rows(mSlabNo - 1).Item("PerUnitCharge"))
                        Else
                            mChg = CDec(pRsSlab.Rows(mSlabNo - 1).Item("Minimum"))
                        End If
                    End If

                    ' With units left, a positive Percentage (units × Percentage / 100) or,
                    ' failing that, BlockCharge × units replaces the per-unit price. In the
                    ' example, a BlockCharge of 5 gives 10.
                    If mUnits > 0 Then
                        If IsDBNull(pRsSlab.Rows(mSlabNo - 1).Item("Percentage")) OrElse pRsSlab.Rows(mSlabNo - 1).Item("Percentage") <= 0 Then
                            If pRsSlab.Rows(mSlabNo - 1).Item("BlockNo") > 0 Then
                                mChg = mUnits * IIf(IsDBNull(pRsSlab.Rows(mSlabNo - 1).Item("BlockCharge")), 0, pRsSlab.Rows(mSlabNo - 1).Item("BlockCharge"))
                            End If
                        Else
                            mChg = mUnits * pRsSlab.Rows(mSlabNo - 1).Item("Percentage") / 100
                        End If
                    End If

                    ' Fixed is always added. The result is then raised to Minimum or lowered to
                    ' Maximum, and a limit of 0 or less is not applied. For example, 10 plus a
                    ' Fixed of 2 is 12, which a Minimum of 15 raises to 15.
                    mChg = mChg + pRsSlab.Rows(mSlabNo - 1).Item("Fixed")
                    mFixedAdded = pRsSlab.Rows(mSlabNo - 1).Item("Fixed")
                    If mChg < pRsSlab.Rows(mSlabNo - 1).Item("Minimum") Then
                        If pRsSlab.Rows(mSlabNo - 1).Item("Minimum") > 0 Then
                            mChg = CDec(pRsSlab.Rows(mSlabNo - 1).Item("Minimum"))
                        End If
                    ElseIf mChg > pRsSlab.Rows(mSlabNo - 1).Item("Maximum") Then
                        If pRsSlab.Rows(mSlabNo - 1).Item("Maximum") > 0 Then
                            mChg = CDec(pRsSlab.Rows(mSlabNo - 1).Item("Maximum"))
                        End If
                    End If
                End If
            End If

            ' In periodical mode PrintList is called and the slab's settings are then written over
            ' the row that is last in rsFinalOutPut.
            If Me.IsCalForPeriodical = 1 AndAlso mSlabNo <> -1 Then
                PrintList(pAcNo, mvarAcName, mvarOpDt, CInt(mEntryCount), pAmt, CDec(pRsSlab.Rows(mSlabNo - 1).Item("Fixed")), _
                    CDec(pRsSlab.Rows(mSlabNo - 1).Item("Flat")), mChg, CStr(pRsSlab.Rows(mSlabNo - 1).Item("PatternNo")), _
                    CStr(pRsSlab.Rows(mSlabNo - 1).Item("SubPatternNo")), CDec(pRsSlab.Rows(mSlabNo - 1).Item("Minimum")), _
                    CDec(pRsSlab.Rows(mSlabNo - 1).Item("Maximum")))

                'update the last record in work table
                With rsFinalOutPut
                    ' The row changed is simply the last one in the table at this point.
                    mLastRow = .Rows.Count - 1
                    .Rows(mLastRow).Item("EffFrom") = pRsSlab.Rows(mSlabNo - 1).Item("EffFrom")
                    .Rows(mLastRow).Item("EffTo") = pRsSlab.Rows(mSlabNo - 1).Item("EffTo")
                    .Rows(mLastRow).Item("SlabFrom") = pRsSlab.Rows(mSlabNo - 1).Item("SlabFrom")
                    .Rows(mLastRow).Item("SlabTo") = pRsSlab.Rows(mSlabNo - 1).Item("SlabTo")
                    .Rows(mLastRow).Item("FlatCharge") = pRsSlab.Rows(mSlabNo - 1).Item("Flat")
                    .Rows(mLastRow).Item("Fixed") = pRsSlab.Rows(mSlabNo - 1).Item("Fixed")
                    ' Any Fixed added is taken out so CalculatedCharges holds the slab part and
                    ' FinalApplChg the total.
                    .Rows(mLastRow).Item("CalculatedCharges") = mChg - mFixedAdded
                    .Rows(mLastRow).Item("MinCharges") = pRsSlab.Rows(mSlabNo - 1).Item("Minimum")
                    .Rows(mLastRow).Item("MaxCharges") = pRsSlab.Rows(mSlabNo - 1).Item("Maximum")
                    .Rows(mLastRow).Item("FinalApplChg") = mChg
                End With
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FChGForAverageBalance", gModuleName)
        End Try
        Return mChg
    End Function

#End Region

End Class
