' Computes interest and related figures for the deposit held in objDeposit, using branch
' account-type settings from objAcTypeBr. GetTillDate walks the provision schedule up to IntDate.
' CalcDailyDepInt and CalcRDDepInt step month by month between two dates and charge a twelfth of
' the annual rate on each month's minimum balance; CalcRDDepInt can also fold earlier interest
' back into the base at quarter ends. Both take the GetPreMatureIntRate rate when
' mvarBlnIsForPreMatPay is set, so that flag and objDeposit must be in place before either is
' called. GetDueInstnAmtAsOn counts installments due, and the two TDS checks query the customer's
' deposits and bank parameters to test whether pTDSOnAmount pushes the customer's fiscal amount
' past pTaxLimitAmount. Every method rethrows failures through LANVOVEXError with a tag and
' g_modName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Partial Public Class bFDInteresEVBEFEN
    Inherits BusinessCommon


    ''' <summary>
    ''' Returns the last date on the provision schedule that does not pass IntDate. The schedule
    ''' starts at objDeposit.ProvisionDueDate and steps by InterestFrequency (1, 3, 6 or 12 months).
    ''' Each step adds months to the previous result, so a clamped day carries forward: quarterly
    ''' from 31 Jan the dates run 31 Jan, 30 Apr, 30 Jul. With IntDate 15 Jul the loop stops at 30
    ''' Jul and the result is 30 Apr.
    ''' </summary>
    Private Function GetTillDate() As Object

        Dim mFreq As Object
        Dim mUpToDate As Object

        Try

            ' mFreq keeps the last schedule date reached that is not after IntDate. When
            ' ProvisionDueDate is already past IntDate, the loop never runs and this empty string
            ' is what the method returns.
            mFreq = ""
            mUpToDate = CDate(objDeposit.ProvisionDueDate)
            Do While CDate(mUpToDate) <= IntDate
                mFreq = CDate(mUpToDate)
                With objDeposit
                    Select Case .InterestFrequency
                        Case 1      'Every Month
                            mUpToDate = DateAdd(DateInterval.Month, 1, CDate(mUpToDate))
                        Case 2      'Every QUARTER
                            mUpToDate = DateAdd(DateInterval.Month, 3, CDate(mUpToDate))
                        Case 3      'Every HALF YEAR
                            mUpToDate = DateAdd(DateInterval.Month, 6, CDate(mUpToDate))
                        Case 4      'Every YEAR
                            mUpToDate = DateAdd(DateInterval.Month, 12, CDate(mUpToDate))
                    End Select
                End With
            Loop

            If CDate(mUpToDate) = IntDate Then
                '.................done with it
            ElseIf CDate(mUpToDate) > IntDate Then
                ' The loop exits only once mUpToDate has passed IntDate, so the result steps back
                ' to the previous schedule date held in mFreq.
                mUpToDate = mFreq
            End If

            GetTillDate = mUpToDate

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTillDate", g_modName)
        End Try


    End Function

    ''' <summary>
    ''' Looks up the early-payout rate through FindRate with the deposit's pattern, deposit date,
    ''' amount, PreMatureMonths and PreMatureDays, and with the premature flag set to True.
    ''' </summary>
    Private Function GetPreMatureIntRate() As Single

        Try
            GetPreMatureIntRate = FindRate(objDeposit.InterestPattern, objDeposit.DepositDate, objDeposit.DepositAmount, objDeposit.PreMatureMonths, objDeposit.PreMatureDays, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPreMatureIntRate", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the lookup to a new bFDInterestRate instance and returns its GetInterestRate
    ''' result as a Single.
    ''' </summary>
    Function FindRate(ByVal iPattern As Short, ByVal dDate As Date, ByVal dAmount As Decimal, ByVal iMonths As Short, ByVal iDays As Short, ByVal iGetPreMatureRate As Boolean) As Single
        Dim GetFDRate As New bFDInterestRate

        Try
            GetFDRate = New bFDInterestRate
            FindRate = GetFDRate.GetInterestRate(iPattern, dDate, dAmount, iDays, iMonths, iGetPreMatureRate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FDInterestRate", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Sums monthly interest from pStDt to pEndDt. Each period runs from the loop date to its
    ''' calendar month end and earns a twelfth of the annual percentage rate on the minimum balance
    ''' GetMinBalBetweenDate returns for it. For example, a minimum balance of 10,000 at 6 percent
    ''' earns 10000 * 6 / 1200 = 50 for the month. The rate is GetPreMatureIntRate when
    ''' mvarBlnIsForPreMatPay is set, otherwise objDeposit.InterestRate.
    ''' </summary>
    Private Function CalcDailyDepInt(ByVal pblnIsPreMat As Boolean, ByVal pStDt As Date, ByVal pEndDt As Date) As Decimal

        Dim mMonthStDate As Date
        Dim mMonthEndDate As Date
        Dim mIntRate As Single
        Dim mMinBalAmt As Decimal
        Dim mIntAmt As Decimal
        Dim mTotalIntAmt As Decimal
        Dim mLoopFromDate As Date
        Dim mMinProdDay As Short
        Dim mIsPartMonth As Boolean

        Try

            If mvarBlnIsForPreMatPay Then
                mIntRate = GetPreMatureIntRate()
            Else
                mIntRate = CSng(objDeposit.InterestRate)
            End If

            ' mMinProdDay stays 0 unless the branch setting is positive, and part-month interest
            ' is on only when AllowIntOnPartMth equals exactly 1.
            If Not IsDBNull(objAcTypeBr.MinimumProductDay) And objAcTypeBr.MinimumProductDay > 0 Then mMinProdDay = objAcTypeBr.MinimumProductDay
            If Not IsDBNull(objAcTypeBr.AllowIntOnPartMth) And objAcTypeBr.AllowIntOnPartMth = 1 Then mIsPartMonth = True Else mIsPartMonth = False

            mLoopFromDate = pStDt

            ' MinimumProductDay moves the start to that day of the start month, or to the month's
            ' last day when that month is shorter, e.g. 30 for 31 in April.
            If mMinProdDay > 0 Then mLoopFromDate = CDate(CDate(mLoopFromDate).Year & "/" & CDate(mLoopFromDate).Month & "/" & Math.Min(CInt(mMinProdDay), Date.DaysInMonth(CDate(mLoopFromDate).Year, CDate(mLoopFromDate).Month)))

            ' Runs once per month. Only the month holding pEndDt can end after it, so at most the
            ' final period is cut short or skipped.
            Do While mLoopFromDate <= pEndDt

                mMonthStDate = mLoopFromDate
                ' The month end comes from the calendar, so February ends on the 29th in a leap year.
                mMonthEndDate = CDate(CDate(mLoopFromDate).Year & "/" & CDate(mLoopFromDate).Month & "/" & Date.DaysInMonth(CDate(mLoopFromDate).Year, CDate(mLoopFromDate).Month))

                ' Here, as in CalcRDDepInt, only a period ending after pEndDt counts as a part
                ' month, so a period ending exactly on pEndDt is a full month.
                If mMonthEndDate > pEndDt Then
                    If mIsPartMonth Then
                        mMonthEndDate = pEndDt
                    Else
                        ' Without part-month interest the final period earns nothing, but the jump
                        ' still reaches the month advance, so the loop ends.
                        GoTo BMonth
                    End If
                End If

                If mMinProdDay > 0 Then
                    ' A set MinimumProductDay is signalled through the last argument of
                    ' GetMinBalBetweenDate. The start and month-start arguments are the same date
                    ' here.
                    mMinBalAmt = GetMinBalBetweenDate(mLoopFromDate, mMonthEndDate, mMonthStDate, objDeposit.Acno, False, True)
                Else
                    mMinBalAmt = GetMinBalBetweenDate(mLoopFromDate, mMonthEndDate, mMonthStDate, objDeposit.Acno, False, False)
                End If

                ' Dividing by 1200 turns an annual percentage into one month's fraction, and the
                ' total stays unrounded until after the loop.
                mTotalIntAmt = mTotalIntAmt + (mMinBalAmt * CDec(mIntRate) / 1200)

BMonth:

                ' DateAdd keeps the day of month where it can and clamps it otherwise, and the
                ' next step starts from the clamped date. From 31 Jan the loop visits the 28th or
                ' 29th of February and then that same day in later months.
                mLoopFromDate = DateAdd(DateInterval.Month, 1, CDate(mLoopFromDate))

            Loop

            ' A missing or zero rounding step is replaced by 0.01 and written back to objAcTypeBr
            ' itself, not to a local, before AmountRoundOff uses it.
            If IsDBNull(objAcTypeBr.CreditInterestRoundOff) Or objAcTypeBr.CreditInterestRoundOff = 0 Then
                objAcTypeBr.CreditInterestRoundOff = 0.01
            End If

            mTotalIntAmt = AmountRoundOff(mTotalIntAmt, CSng(objAcTypeBr.CreditInterestRoundOff), False)

            CalcDailyDepInt = mTotalIntAmt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalcDailyDepInt", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Works like CalcDailyDepInt, but each month's base also includes mLastMonthTotalIntAmt, the
    ''' running interest total captured at quarter ends when objDeposit.InterestIndicator is 1.
    ''' Example at 12 percent with 1,000 every month from January: January to March earn 10 each, 30
    ''' is captured after March, and April earns (1000 + 30) * 12 / 1200 = 10.30.
    ''' </summary>
    Private Function CalcRDDepInt(ByVal pblnIsPreMat As Boolean, ByVal pStDt As Date, ByVal pEndDt As Date) As Decimal

        Dim mMonthStDate As Date
        Dim mMonthEndDate As Date
        Dim mIntRate As Single
        Dim mIntAmt As Decimal
        Dim mTotalIntAmt As Decimal
        Dim mLoopFromDate As Date
        Dim mLastMonthTotalIntAmt As Decimal
        Dim mMinProdDay As Short
        Dim mIsPartMonth As Boolean

        Try
            If mvarBlnIsForPreMatPay Then
                mIntRate = GetPreMatureIntRate()
            Else
                mIntRate = CSng(objDeposit.InterestRate)
            End If


            If Not IsDBNull(objAcTypeBr.MinimumProductDay) And objAcTypeBr.MinimumProductDay > 0 Then mMinProdDay = objAcTypeBr.MinimumProductDay
            If Not IsDBNull(objAcTypeBr.AllowIntOnPartMth) And objAcTypeBr.AllowIntOnPartMth = 1 Then
                mIsPartMonth = True
            Else
                mIsPartMonth = False
            End If

            mLoopFromDate = pStDt

            ' A MinimumProductDay beyond the start month's length takes that month's last day.
            If mMinProdDay > 0 Then mLoopFromDate = DayOfMonthOrLast(mLoopFromDate.Year, mLoopFromDate.Month, CInt(mMinProdDay))


            Do While mLoopFromDate <= pEndDt

                mMonthStDate = mLoopFromDate

                ' Any year divisible by 4 gives February the 29th here; every other month takes
                ' its last day from LDay of the month number.
                If Month(mLoopFromDate) = 2 And (Year(mLoopFromDate) Mod 4) = 0 Then
                    mMonthEndDate = New Date(CDate(mLoopFromDate).Year, CDate(mLoopFromDate).Month, 29)
                Else
                    mMonthEndDate = New Date(CDate(mLoopFromDate).Year, CDate(mLoopFromDate).Month, LDay(CDate(mLoopFromDate).Month))
                End If

                If mMonthEndDate > pEndDt Then
                    If mIsPartMonth Then
                        mMonthEndDate = pEndDt
                    Else
                        GoTo BMonth
                    End If
                End If

                ' Unlike CalcDailyDepInt, the MinimumProductDay flag goes in the fifth argument of
                ' GetMinBalBetweenDate and the sixth is always False.
                Dim TempMinBalAmt As Decimal

                'Part month interest RD calc change
                TempMinBalAmt = GetMinBalBetweenDate(mLoopFromDate, mMonthEndDate, mMonthStDate, objDeposit.Acno, CBool(IIf(mMinProdDay = 0, False, True)), False)
                ' The captured total joins the base for every month after its capture. When
                ' InterestIndicator is not 1 the added amount stays 0, so the base is the bare
                ' minimum balance.
                TempMinBalAmt = TempMinBalAmt + mLastMonthTotalIntAmt

                mIntAmt = (TempMinBalAmt * CDec(mIntRate)) / 1200

                mTotalIntAmt = mTotalIntAmt + mIntAmt

BMonth:

                ' Months 3, 6, 9 and 12 capture the whole running total, not only that quarter's
                ' interest. The check also runs after a skipped final month.
                If Month(mLoopFromDate) Mod 3 = 0 And objDeposit.InterestIndicator = 1 Then
                    mLastMonthTotalIntAmt = mTotalIntAmt
                End If

                mLoopFromDate = DateAdd(DateInterval.Month, 1, CDate(mLoopFromDate))

            Loop

            ' Same 0.01 default and write-back of the rounding step as in CalcDailyDepInt.
            If IsDBNull(objAcTypeBr.CreditInterestRoundOff) Or objAcTypeBr.CreditInterestRoundOff = 0 Then
                objAcTypeBr.CreditInterestRoundOff = 0.01
            End If

            mTotalIntAmt = AmountRoundOff(mTotalIntAmt, CSng(objAcTypeBr.CreditInterestRoundOff), False)


            CalcRDDepInt = mTotalIntAmt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalcRDDepInt", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Counts installments due before pAsOnDt, taking objDeposit.DepositDate as the first due date
    ''' and stepping by InstallmentFrequency (1, 3, 6 or 12 months), and hands their total back
    ''' through pCurRetDuePrincipal. Monthly from 1 Jan with pAsOnDt 15 Mar counts 1 Jan, 1 Feb and
    ''' 1 Mar, giving three times InstallmentAmount. With pAsOnDt 1 Mar the strict comparison leaves
    ''' two.
    ''' </summary>
    Private Function GetDueInstnAmtAsOn(ByVal pAsOnDt As Object, ByRef pCurRetDuePrincipal As Decimal) As Short

        Dim mInstnDueDate As Object
        Dim mOverDueInstn As Short
        Dim mCountInterval As Short

        Try
            With objDeposit
                Select Case .InstallmentFrequency
                    Case 1
                        mCountInterval = 1
                    Case 2
                        mCountInterval = 3
                    Case 3
                        mCountInterval = 6
                    Case 4
                        mCountInterval = 12
                End Select

                mInstnDueDate = objDeposit.DepositDate
                Do While CDate(mInstnDueDate) < CDate(pAsOnDt)
                    mOverDueInstn = mOverDueInstn + 1
                    mInstnDueDate = DateAdd(DateInterval.Month, mCountInterval, CDate(mInstnDueDate))
                Loop

                ' When pAsOnDt is not after DepositDate, both the count and the due principal are
                ' 0.
                pCurRetDuePrincipal = mOverDueInstn * objDeposit.InstallmentAmount
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalcRDDepInt", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Returns True at once when this deposit or any deposit of the customer has a nonzero yearly
    ''' tax. Otherwise it returns True only when the customer's fiscal figures with pTDSOnAmount
    ''' exceed pTaxLimitAmount. A missing deposit or bank parameter record gives False.
    ''' </summary>
    Private Function IsValidForTDSCalculation(ByVal pAcno As Double, ByVal pDepositNumber As Short, ByVal pCustomerNo As Integer, ByVal pTDSOnAmount As Decimal, ByVal pTaxLimitAmount As Decimal, ByVal pTDSGroup As Short) As Boolean

        Dim mDtTmpTDS As DataTable
        Dim mFiscalAmount As Decimal
        Dim mYearEndDate As Date

        Dim mDepositMaster As New bDepositMaster
        Dim mDataCommon As New CBSData.DataCommon
        Dim mBankParameters As New bBankParameters
        Dim mSQLStr As String

        Try
            ' Loads the deposit into mDepositMaster, whose YearlyTax, FiscalAmount, MaturityDate
            ' and BranchCode are read below.
            If Not mDepositMaster.GetRecordForIntCalc(pAcno, pDepositNumber, , , , ) Then
                IsValidForTDSCalculation = False : Exit Function
            ElseIf mDepositMaster.YearlyTax <> 0 Then
                IsValidForTDSCalculation = True : Exit Function
            Else

                ' Counts the customer's deposits, joined through the accounts table, that have a
                ' nonzero yearlytax. Any such deposit makes this one qualify.
                mDataCommon.OpenDataTable("select " & _
                                "Count(*) as total " & _
                                "from depositmaster d,accounts a " & _
                                "where a.acno=d.acno and a.customernumber = " & pCustomerNo & " and " & _
                                "yearlytax<>0", mDtTmpTDS, , True)
                If mDtTmpTDS.Rows.Count <> 0 Then
                    If Val(mDtTmpTDS.Rows(0)("total").ToString) <> 0 Then
                        IsValidForTDSCalculation = True : Exit Function
                    End If
                End If

                mDataCommon = Nothing : mDataCommon = New CBSData.DataCommon

                If Not mBankParameters.GetRecord Then
                    IsValidForTDSCalculation = False : Exit Function
                Else
                    ' mYearEndDate, one year before the bank's YearEndDate, goes only to
                    ' FindFiscal. The query itself tests closings against the current YearEndDate.
                    mYearEndDate = DateAdd(DateInterval.Year, -1, mBankParameters.YearEndDate)
                    ' Sums fiscalamount over the customer's deposits dated on or after the query's
                    ' fixed cutoff, using dateofdeposit when present and depositdate otherwise.
                    ' Deposits with status 9 count only if their closingdate is on or before
                    ' YearEndDate. The sum is wrapped by the function name from GetIsNullForSQL
                    ' with a default of 0.
                    mSQLStr = "select " & _
                                    mDataCommon.GetIsNullForSQL & _
                                    "(sum(fiscalamount),0) FiscalAmount " & _
                                    "from depositmaster d,accounts a " & _
                                    " where D.ACNO=A.ACNO AND " & _
                                    " A.customernumber= " & pCustomerNo & " and " & _
                                    "((dateofdeposit is not null and  dateofdeposit>='01-jul-1995') or " & _
                                    "(dateofdeposit is null and depositdate>='01-jul-1995')) " & _
                                    " and " & _
                                    "((d.status=9 and d.closingdate <= '" & mDataCommon.GetDateStringForSQL(mBankParameters.YearEndDate) & "') or " & _
                                    "d.status<>9)"

                    mDataCommon.OpenDataTable(mSQLStr, mDtTmpTDS, , True)

                    If mDtTmpTDS.Rows.Count <> 0 Then
                        If Val(mDtTmpTDS.Rows(0)("FiscalAmount").ToString) <> 0 Then

                            mDataCommon = Nothing : mDataCommon = New CBSData.DataCommon

                            ' With YearlyTax 0, the deposit's own stored FiscalAmount is taken off
                            ' the customer total before pTDSOnAmount is added. Example: a total of
                            ' 9,000 with 2,000 from this deposit, pTDSOnAmount 4,000 and a limit
                            ' of 10,000 give 7,000 + 4,000 = 11,000, which is over the limit.
                            If mDepositMaster.YearlyTax = 0 Or mDepositMaster.MaturityDate > FetchWorkingDate(mDepositMaster.BranchCode) Then
                                mFiscalAmount = Val(mDtTmpTDS.Rows(0)("FiscalAmount").ToString) - mDepositMaster.FiscalAmount
                            Else
                                mFiscalAmount = Val(mDtTmpTDS.Rows(0)("FiscalAmount").ToString)
                            End If

                            If mFiscalAmount + pTDSOnAmount > pTaxLimitAmount Then
                                IsValidForTDSCalculation = True : Exit Function
                            Else
                                ' Below the limit, FindFiscal gets only this amount less the
                                ' deposit's stored FiscalAmount, together with the limit, group,
                                ' customer, deposit keys and mYearEndDate. Its result alone is
                                ' then compared with the limit.
                                mFiscalAmount = pTDSOnAmount
                                If mDepositMaster.YearlyTax = 0 Or mDepositMaster.MaturityDate > FetchWorkingDate(mDepositMaster.BranchCode) Then
                                    mFiscalAmount = mFiscalAmount - mDepositMaster.FiscalAmount
                                End If

                                mFiscalAmount = FindFiscal(mFiscalAmount, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, mYearEndDate)

                                If mFiscalAmount > pTaxLimitAmount Then
                                    IsValidForTDSCalculation = True : Exit Function
                                End If
                            End If
                        Else
                            ' With a zero customer total, the same FindFiscal check decides.
                            mFiscalAmount = pTDSOnAmount
                            If mDepositMaster.YearlyTax = 0 Or mDepositMaster.MaturityDate > FetchWorkingDate(mDepositMaster.BranchCode) Then
                                mFiscalAmount = mFiscalAmount - mDepositMaster.FiscalAmount
                            End If

                            mFiscalAmount = FindFiscal(mFiscalAmount, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, mYearEndDate)

                            If mFiscalAmount > pTaxLimitAmount Then
                                IsValidForTDSCalculation = True : Exit Function
                            End If
                        End If
                    End If
                End If
            End If

            mBankParameters = Nothing
            mDepositMaster = Nothing
            mDataCommon = Nothing
            mDtTmpTDS = Nothing

            ' Reaching here leaves the function value unset, so the result is False.
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForTDSCalculation", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Runs the same checks as IsValidForTDSCalculation without loading a deposit record: first the
    ''' customer's yearly-tax count, then the fiscal total against pTaxLimitAmount. No stored
    ''' FiscalAmount is subtracted at any step.
    ''' </summary>
    Private Function IsValidTDScalcForNewAc(ByVal pAcno As Double, ByVal pDepositNumber As Short, ByVal pCustomerNo As Integer, ByVal pTDSOnAmount As Decimal, ByVal pTaxLimitAmount As Decimal, ByVal pTDSGroup As Short) As Boolean

        Dim mDtTmpTDS As DataTable
        Dim mFiscalAmount As Decimal
        Dim mYearEndDate As Date

        Dim mDataCommon As New CBSData.DataCommon
        Dim mBankParameters As New bBankParameters
        Dim mSQLStr As String

        Try

            mDataCommon.OpenDataTable("select " & _
                           "Count(*) as total " & _
                           "from depositmaster d,accounts a " & _
                           "where a.acno=d.acno and a.customernumber = " & pCustomerNo & " and " & _
                           "yearlytax<>0", mDtTmpTDS, , True)
            If mDtTmpTDS.Rows.Count <> 0 Then
                If Val(mDtTmpTDS.Rows(0)("total").ToString) <> 0 Then
                    IsValidTDScalcForNewAc = True : Exit Function
                End If
            End If

            mDataCommon = Nothing : mDataCommon = New CBSData.DataCommon

            If Not mBankParameters.GetRecord Then
                IsValidTDScalcForNewAc = False : Exit Function
            Else
                mYearEndDate = DateAdd(DateInterval.Year, -1, mBankParameters.YearEndDate)
                ' The closing-date test uses !> (not greater than), which matches the <= in
                ' IsValidForTDSCalculation.
                mSQLStr = "select " & _
                                mDataCommon.GetIsNullForSQL & _
                                "(sum(fiscalamount),0) FiscalAmount " & _
                                "from depositmaster d,accounts a " & _
                                " where D.ACNO=A.ACNO AND " & _
                                " A.customernumber= " & pCustomerNo & " and " & _
                                "((dateofdeposit is not null and  dateofdeposit>='01-jul-1995') or " & _
                                "(dateofdeposit is null and depositdate>='01-jul-1995')) " & _
                                " and " & _
                                "((d.status=9 and d.closingdate!>'" & mDataCommon.GetDateStringForSQL(mBankParameters.YearEndDate) & "') or " & _
                                "d.status<>9)"

                mDataCommon.OpenDataTable(mSQLStr, mDtTmpTDS, , True)

                If mDtTmpTDS.Rows.Count <> 0 Then
                    If Val(mDtTmpTDS.Rows(0)("FiscalAmount").ToString) <> 0 Then

                        mDataCommon = Nothing : mDataCommon = New CBSData.DataCommon

                        mFiscalAmount = Val(mDtTmpTDS.Rows(0)("FiscalAmount").ToString)
                        ' Example: a total of 8,000, pTDSOnAmount 3,000 and a limit of 10,000 give
                        ' 11,000, so the result is True without calling FindFiscal.
                        If mFiscalAmount + pTDSOnAmount > pTaxLimitAmount Then
                            IsValidTDScalcForNewAc = True : Exit Function
                        Else
                            mFiscalAmount = pTDSOnAmount
                            mFiscalAmount = FindFiscal(mFiscalAmount, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, mYearEndDate)
                            If mFiscalAmount > pTaxLimitAmount Then
                                IsValidTDScalcForNewAc = True : Exit Function
                            End If
                        End If
                    Else
                        mFiscalAmount = pTDSOnAmount

                        mFiscalAmount = FindFiscal(mFiscalAmount, pTaxLimitAmount, pTDSGroup, pCustomerNo, pAcno, pDepositNumber, mYearEndDate)
                        If mFiscalAmount > pTaxLimitAmount Then
                            IsValidTDScalcForNewAc = True : Exit Function
                        End If
                    End If
                End If
            End If

            mBankParameters = Nothing
            mDataCommon = Nothing
            mDtTmpTDS = Nothing

            ' Falling through here leaves the value unset, so the result is False.
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidTDScalcForNewAc", g_modName)
        End Try

    End Function


End Class
