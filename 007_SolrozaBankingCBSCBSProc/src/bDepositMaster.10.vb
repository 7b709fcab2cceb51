' Holds deposit-master operations that work on the record already loaded into this object's mvar
' fields and properties. They cover interest on a fixed deposit left unpaid after maturity,
' queuing a deposit receipt for printing, writing interest and maturity payout rows, validating a
' new daily deposit and reversing a recurring-deposit installment. The payout code writes every
' row through the single shared InterestPaymentDetail instance. The validation and payout code add
' messages to mvarErrorStr and return False instead of stopping at the first problem. Every
' exception is rethrown through LANVOVEXError tagged with the method name.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bDepositMaster
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Computes interest for the time a fixed deposit has run past maturity and returns the period,
    ''' rate and amount through the ByRef arguments. The amount comes from GetInterest, using a
    ''' principal base and a rate chosen from the scheme's renewal-rate rule. eiTDSRate is reset to
    ''' zero and not set again here.
    ''' </summary>
    Public Sub GetExcessInterestValues(ByRef eiPeriodMonths As Short, ByRef eiPeriodDays As Short, ByRef eiRate As Single, ByRef eiInterest As Decimal, ByRef eiTDSRate As Single, ByVal pCurrencyCode As String, Optional ByVal pNewRatebyUser As Single = 0, Optional ByVal pUserInputRate As Boolean = False, Optional ByVal pSlabDays As Integer = 0, Optional ByVal pFromDate As Date = #12:00:00 AM#, Optional ByVal pTillDate As Date = #12:00:00 AM#, Optional ByVal pAddAmount As Decimal = 0)
        Dim mBankingMethod As Integer
        Dim mSingleTxt As Single
        Dim mSingleMat As Single
        Dim mLoanParams() As String
        Dim mOpeningDate As Date
        Dim mFinalAmtOnIntst As Decimal
        Dim mAccountType As New bAccountType

        Try
            eiPeriodMonths = 0
            eiPeriodDays = 0
            eiRate = 0
            eiInterest = 0
            eiTDSRate = 0

            ' Only deposits whose scheme nature is "F" and whose maturity date is on or before
            ' WorkingDate go further; otherwise every output stays zero.
            If mvarSchemeNature <> "F" Or mvarMaturityDate > WorkingDate Then Exit Sub

            mBankingMethod = gBankingMethod(mvarAcno)

            ' Slab string: entries are split on "~" and fields on "^", and the fourth field is
            ' summed. This sum is what the caller gets only when the period below comes out empty;
            ' otherwise GetInterest replaces it.
            If (mvarInterestSlabs & "").Trim <> "" Then
                Dim mSlabArr() As String = mvarInterestSlabs.Split("~")
                For mLpctr As Int16 = 0 To mSlabArr.Length - 1
                    mLoanParams = mSlabArr(mLpctr).Split("^")
                    If mLoanParams.Length > 3 Then
                        eiInterest = eiInterest + CDbl(mLoanParams(3))
                    End If
                Next
            End If

            ' An unset till date means the overdue period runs to WorkingDate.
            If IsDateNull(pTillDate) = True Then pTillDate = WorkingDate
            ' With a from-date the whole span is counted in days and months stay zero; for
            ' example, from 1 Jan to 31 Jan gives 30 days.
            If Not IsDateNull(pFromDate) = True Then
                eiPeriodMonths = 0
                eiPeriodDays = DateDiff(DateInterval.Day, pFromDate, pTillDate)
            Else
                ' Without a from-date, whole months are counted from maturity and the rest is
                ' days. For example, maturity 15 Jan and till 20 Mar: 15 Feb and 15 Mar fit, 15
                ' Apr does not, so the result is 2 months from 15 Mar plus 5 days.
                Do While DateAdd(DateInterval.Month, eiPeriodMonths + 1, mvarMaturityDate) <= pTillDate
                    eiPeriodMonths = eiPeriodMonths + 1
                Loop
                mOpeningDate = DateAdd(DateInterval.Month, eiPeriodMonths, mvarMaturityDate)
                eiPeriodDays = DateDiff(DateInterval.Day, mOpeningDate, pTillDate)
                ' Days can be negative only when an explicit till date falls before maturity; they
                ' are clamped so no interest accrues.
                If eiPeriodDays < 0 Then eiPeriodDays = 0
            End If

            ' With no period there is nothing to compute, so the slab total is the result.
            If eiPeriodDays = 0 And eiPeriodMonths = 0 Then Exit Sub

            mAccountType = New bAccountType
            With mAccountType
                ' Chooses the principal base. With a banking method and interest indicator 2, tax
                ' and TDS recoverable are deducted (and pAddAmount added) only once maturity is at
                ' least six months before WorkingDate and the till date is after maturity.
                ' Otherwise only part withdrawals are deducted.
                If mBankingMethod > 0 And mvarInterestIndicator = 2 Then
                    If CDate(mvarMaturityDate).AddMonths(6) <= WorkingDate AndAlso Not IsDateNull(pTillDate) = True AndAlso pTillDate > mvarMaturityDate Then
                        mFinalAmtOnIntst = mvarDepositAmount - mvarPartWithdrawal - mvarCummulativeTax - mvarTDSRecoverable
                        If pAddAmount > 0 Then mFinalAmtOnIntst = mFinalAmtOnIntst + pAddAmount
                    Else
                        mFinalAmtOnIntst = mvarDepositAmount - mvarPartWithdrawal
                    End If
                Else
                    If mvarInterestIndicator = 2 Then
                        mFinalAmtOnIntst = mvarDepositAmount - mvarPartWithdrawal - mvarCummulativeTax - mvarTDSRecoverable
                    Else
                        ' Adds accrued interest not yet paid. Example: deposit 10000, interest
                        ' 800, paid 300, tax 50 and nothing else gives 10450.
                        mFinalAmtOnIntst = mvarDepositAmount + mvarInterestAmount - mvarPartWithdrawal - (mvarInterestPaid + mvarCummulativeTax) - mvarTDSRecoverable
                    End If
                    If mBankingMethod > 0 Then
                        If pAddAmount > 0 Then mFinalAmtOnIntst = mFinalAmtOnIntst + pAddAmount
                    End If
                End If
                ' If the scheme is not found for this currency, eiRate stays 0 and GetInterest
                ' still runs with the base chosen above.
                If .GetRecord(mvarScheme, pCurrencyCode) Then
                    If .ODIntOnDeposit = 1 Then
                        ' When the scheme sets ODIntOnDeposit to 1, this base replaces any chosen
                        ' above and also deducts part-withdrawal tax, tax, penal amount and TDS
                        ' recoverable.
                        mFinalAmtOnIntst = mvarDepositAmount - mvarPartWithdrawal - (mvarCummulativeTax - mvarPartWithdrawalTax) - mvarTaxAmount - mvarPenalAmount - mvarTDSRecoverable
                    End If

                    ' A rate supplied by the user skips the lookup. The lookup is also skipped
                    ' when pUserInputRate is True and pNewRatebyUser is 0, in which case the rate
                    ' used is 0.
                    If pNewRatebyUser = 0 And pUserInputRate = False Then
                        ' For bank nature 19 with a banking method, the rate is looked up at the
                        ' last quarter date before WorkingDate for the deposit's original term.
                        ' There is no fallback to the contracted rate on this path.
                        If mBankingMethod > 0 And getBankNature() = 19 Then
                            Dim pIntFoqDate As Date
                            pIntFoqDate = GetLastQuarterDate(WorkingDate)
                            eiRate = FindRate(mvarInterestPattern, pIntFoqDate, mFinalAmtOnIntst, mvarPeriodMonth, mvarPeriodDays)
                        Else
                            ' Rate at WorkingDate for the overdue period; a zero result falls back
                            ' to the deposit's own rate.
                            mSingleTxt = FindRate(mvarInterestPattern, WorkingDate, mFinalAmtOnIntst, eiPeriodMonths, eiPeriodDays)
                            If mSingleTxt = 0 Then
                                mSingleTxt = mvarInterestRate
                            End If

                            ' Rate that applied at maturity for the same period, with the same
                            ' fallback.
                            mSingleMat = FindRate(mvarInterestPattern, mvarMaturityDate, mFinalAmtOnIntst, eiPeriodMonths, eiPeriodDays, False)
                            If mSingleMat = 0 Then
                                mSingleMat = mvarInterestRate
                            End If
                            ' The scheme's rule picks the rate. Rule 1 uses today's rate. Rule 2
                            ' uses today's rate only beyond the allowed days, counting a month as
                            ' 30 days (2 months 5 days = 65, so with 60 allowed it takes today's
                            ' rate). Rule 3 takes the lower rate and rule 4 the higher. Any other
                            ' value leaves the rate at 0.
                            If .ExRatePtnForRenew = 1 Then
                                eiRate = mSingleTxt
                            ElseIf .ExRatePtnForRenew = 2 Then
                                If eiPeriodDays + (eiPeriodMonths * 30) > .DaysAllowedForExRatePtn Then eiRate = mSingleTxt Else eiRate = mSingleMat
                            ElseIf .ExRatePtnForRenew = 3 Then
                                eiRate = mSingleTxt
                                If mSingleMat < mSingleTxt Then eiRate = mSingleMat
                            ElseIf .ExRatePtnForRenew = 4 Then
                                eiRate = mSingleMat
                                If mSingleTxt > mSingleMat Then eiRate = mSingleTxt
                            End If
                        End If
                    Else
                        eiRate = pNewRatebyUser
                    End If
                End If

                ' A from-date sets the interest window from pFromDate to pTillDate and uses this
                ' deposit's own compounding flags.
                If Not IsDateNull(pFromDate) = True Then
                    eiInterest = GetInterest(TDNatureEnum.Daily, Me.AccountType, _
                                             mFinalAmtOnIntst, _
                                             eiPeriodMonths, eiPeriodDays, _
                                             pFromDate, pTillDate, _
                                             eiRate, mvarInterestIndicator, _
                                             mvarInterestFrequency, _
                       (IIf(mvarInterestReference = 0, False, True)), 0, Me.PrematureCompoundedreq, Me.CalcInterestOnIntRest, pCurrencyCode)
                ElseIf Not IsNothing(mAccountType) = True AndAlso .CalcIntOnValDate = 1 Then
                    eiInterest = GetInterest(TDNatureEnum.Daily, Me.AccountType, _
                                             mFinalAmtOnIntst, _
                                             eiPeriodMonths, eiPeriodDays, _
                                             mvarMaturityDate, WorkingDate, _
                                             eiRate, mvarInterestIndicator, _
                                             mvarInterestFrequency, _
                       (IIf(mvarInterestReference = 0, False, True)), 0, True, True, pCurrencyCode)
                Else
                    eiInterest = GetInterest(TDNatureEnum.Daily, Me.AccountType, _
                                             mFinalAmtOnIntst, _
                                             eiPeriodMonths, eiPeriodDays, _
                                             mvarMaturityDate, WorkingDate, _
                                             eiRate, mvarInterestIndicator, _
                                             mvarInterestFrequency, _
                         (IIf(mvarInterestReference = 0, False, True)), 0, Me.PrematureCompoundedreq, Me.CalcInterestOnIntRest, pCurrencyCode)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetExcessInterestValues", g_modName)
        Finally
            mAccountType = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Queues this deposit's receipt in the reprint table as authorised and active, with pOpr
    ''' recorded as both operator and supervisor. The reprint code is also stored as the source
    ''' module. The result is the outcome of the insert.
    ''' </summary>
    Public Function AddFDInPrintQ(ByVal pOpr As Integer, ByVal pReprintCode As TrnFDOptionEnum, Optional ByVal TransactionCode As Integer = 0) As Boolean
        Dim mFDReprint As New bFDReprint
        Try
            AddFDInPrintQ = True
            mFDReprint = New bFDReprint
            With mFDReprint
                .Acno = Acno
                .DepositNo = DepositNumber
                .IsAuthorised = 1
                .Remark = "New FD "
                .Status = 1
                .Operator_Renamed = pOpr
                .Supervisor = pOpr
                .ReprintFromModule = pReprintCode
                .ReprintCode = pReprintCode
                .TransactionCode = TransactionCode
                .CorrNode = mNodeId
                AddFDInPrintQ = .InsertUpdateRecord(DataUpdateEnum.InsertUpdate)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddFDInPrintQ", g_modName)
        Finally
            mFDReprint = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the payout split rows from TDIntDistributionStr (IntMat 0) and TDMatDistributionStr
    ''' (IntMat 1). Each string holds "|"-separated "account^percentage" entries. Failed inserts add
    ''' a message and set the result to False, but the loops keep going.
    ''' </summary>
    Public Function DistributeIntMat(Optional ByVal mIsFromLien As Boolean = False) As Boolean

        Dim mArrayValues As Object
        Dim mStrValues As String
        Dim mDistArray As Object
        Dim mArrCount As Integer
        Dim mLbound As Integer
        Dim mUBound As Integer
        Dim mTotalPercentageInt As Integer = 0
        Try
            DistributeIntMat = True
            mStrValues = TDIntDistributionStr
            ' An empty interest split stops the method before any rows, including maturity rows,
            ' are written.
            If Trim(mStrValues) = "" Then
                DistributeIntMat = False
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0567")
                DistributeIntMat = False
                GoTo ErrHand
            End If
            mDistArray = Split(mStrValues, "|")
            mArrCount = 0
            mLbound = 0
            mUBound = UBound(mDistArray)
            ' Called from a lien with more than one "|"-piece, the deposit's existing interest
            ' rows are first marked status 9, so only the rows written now stay active.
            If mUBound > 0 And mIsFromLien Then
                With New dDepositmaster
                    .ExecuteStringQuery("update interestpaymentdetail set status = 9 where acno=" & Me.Acno & " and depositnumber = " & Me.DepositNumber & " and Intmat = 0")
                End With
            End If
            ' The loop stops one piece short, dropping the text after the final "|". For
            ' "1001^40|1002^60|", the split gives three pieces and entries 0 and 1 are read.
            For mArrCount = mLbound To mUBound - 1 Step 1
                mArrayValues = Strings.Split(mDistArray(mArrCount), "^")


                ' Entries whose account or percentage reads as zero or non-numeric under Val are
                ' skipped, so they add nothing to the total.
                If Val(mArrayValues(0)) = 0 Or Val(mArrayValues(1)) = 0 Then
                    GoTo ContinueValues
                End If

                With InterestPaymentDetail
                    .BranchCode = Me.BranchCode
                    .Acno = Me.Acno
                    ' Set for every entry, since the same InterestPaymentDetail instance is reused
                    ' for each one.
                    .PayToName = Me.gAccountName(mArrayValues(0))
                    .DepositNumber = Me.DepositNumber
                    .PayToAcno = mArrayValues(0)
                    .IntMat = 0
                    .CrDrInd = 1
                    .Percentage = mArrayValues(1)
                    mTotalPercentageInt = mTotalPercentageInt + .Percentage
                    .Status = 1

                    If .InsertUpdateRecord(DataUpdateEnum.InsertUpdate) = False Then
                        mvarErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0568")
                        DistributeIntMat = False
                    End If
                End With
ContinueValues:
            Next mArrCount

            ' When no forward cheque has been issued and the interest shares total under 100, the
            ' rest goes to the deposit's own account. For example, shares 30 and 40 give the
            ' deposit account 30. Totals of 100 or more add no row.
            If IsFwdChqIssued = False Then
                If mTotalPercentageInt < 100 Then
                    With InterestPaymentDetail
                        .BranchCode = Me.BranchCode
                        .Acno = Me.Acno
                        .PayToName = gAccountName(Me.Acno)
                        .DepositNumber = Me.DepositNumber
                        .PayToAcno = Me.Acno
                        .IntMat = 0
                        .CrDrInd = 1
                        .Percentage = 100 - mTotalPercentageInt
                        .Status = 1

                        If .InsertUpdateRecord(DataUpdateEnum.InsertUpdate) = False Then
                            mvarErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0568")
                            DistributeIntMat = False
                        End If
                    End With

                End If
            End If

            mTotalPercentageInt = 0

            ' The maturity split is not checked for emptiness; an empty string yields no rows.
            mStrValues = TDMatDistributionStr
            mDistArray = Split(mStrValues, "|")
            mArrCount = 0
            mLbound = 0
            mUBound = UBound(mDistArray)
            For mArrCount = mLbound To mUBound - 1 Step 1
                mArrayValues = Strings.Split(mDistArray(mArrCount), "^")


                If Val(mArrayValues(0)) = 0 Or Val(mArrayValues(1)) = 0 Then
                    GoTo ContinueMatValues
                End If

                With InterestPaymentDetail
                    .BranchCode = Me.BranchCode
                    .Acno = Me.Acno
                    .PayToName = gAccountName(Me.Acno)
                    .DepositNumber = Me.DepositNumber
                    .PayToAcno = mArrayValues(0)
                    .IntMat = 1
                    .CrDrInd = 1
                    .Percentage = mArrayValues(1)
                    mTotalPercentageInt = mTotalPercentageInt + .Percentage
                    ' The last piece in the list absorbs any shortfall, so shares 30 and 50 make
                    ' the last row 70. If that last piece was skipped by the zero check, no top-up
                    ' happens.
                    If mArrCount = mUBound - 1 Then
                        If mTotalPercentageInt < 100 Then
                            .Percentage = .Percentage + (100 - mTotalPercentageInt)
                        End If
                    End If
                    .Status = 1

                    If .InsertUpdateRecord(DataUpdateEnum.InsertUpdate) = False Then
                        mvarErrorStr += GetBusinessMessage(BusinessResource.CommonResource, "Msg0569")
                        DistributeIntMat = False
                    End If

                End With
ContinueMatValues:
            Next mArrCount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DistributeIntMat", g_modName)
        End Try

' Reached after the early exit above and also after normal completion; either way the current
' result is returned.
ErrHand:
        Exit Function
    End Function

    ''' <summary>
    ''' Copies the distribution rows of one deposit to another. The two flags choose whether
    ''' interest rows, maturity rows or both are copied.
    ''' </summary>
    Public Function CopyDistributionDetails(ByVal pFromAcNo As Double, ByVal pFromDepositNo As Short, _
                                      ByVal pToAcNo As Double, ByVal pToDepositNo As Short, ByVal pblnForInterest As Boolean, ByVal pblnForMaturity As Boolean) As Boolean

        Try

            CopyDistributionDetails = InterestPaymentDetail.CopyDistributionDetails(pFromAcNo, pFromDepositNo, pToAcNo, pToDepositNo, pblnForInterest, pblnForMaturity)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "CopyDistributionDetails", g_modName)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Runs every check and collects all failure messages rather than stopping at the first. The
    ''' branch record supplies the working date that the deposit date must not exceed.
    ''' </summary>
    Public Function IsValidForNewDailyDeposit() As Boolean
         With New bBranchMaster
            Dim rsDailyDep As New DataTable
            Try
                Dim dlyDmast As New dDepositmaster
                Dim bAcmast As New bAccounts
                Dim mdlyAgent As New bDailyAgent
                IsValidForNewDailyDeposit = True
                .GetRecord(BranchCode)
                If DepositDate > .WorkingDate Then
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0570")
                    IsValidForNewDailyDeposit = False
                End If

                ''''''Only one daily deposit Active on one account number
                rsDailyDep = dlyDmast.GetListForDailyDepAcNoWise(Me.Acno)
                ' Any existing row for this account rejects the new deposit.
                If Not rsDailyDep Is Nothing Then
                    If rsDailyDep.Rows.Count <> 0 Then
                        IsValidForNewDailyDeposit = False
                        mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0571")
                    End If
                End If

                If InstallmentAmount = 0 Then
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0572")
                    IsValidForNewDailyDeposit = False
                End If

                ' The agent must exist in this branch.
                If mdlyAgent.GetRecord(BranchCode, Agent) = False Then
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0573")
                    IsValidForNewDailyDeposit = False
                End If
                ' Validation also overwrites Me.Scheme with the value bAcmast gives for this
                ' account, and the minimum-period lookup uses that scheme.
                Me.Scheme = bAcmast(Me.Acno)
                With bAcmast.AccountType
                    ' The minimum period is checked in the scheme's unit, months or days, and a
                    ' minimum of zero means no limit. For example, a 12-month minimum against a
                    ' 6-month deposit fails. These messages end with "|".
                    If .GetRecord(Me.Scheme, gAcCurrency(Me.Acno)) Then
                        If .DepositPeriodUnit = "M" Then
                            If .MinimumPeriod <> 0 Then
                                If Me.PeriodMonth < .MinimumPeriod Then
                                    mvarErrorStr = mvarErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0574"), .MinimumPeriod) & "|"
                                    IsValidForNewDailyDeposit = False
                                End If
                            End If
                        ElseIf .DepositPeriodUnit = "D" Then
                            If .MinimumPeriod <> 0 Then
                                If Me.PeriodDays < .MinimumPeriod Then
                                    mvarErrorStr = mvarErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0575"), .MinimumPeriod) & "|"
                                    IsValidForNewDailyDeposit = False
                                End If
                            End If
                        End If
                    Else
                        mvarErrorStr = mvarErrorStr & " Selected Scheme not found !" & "|"
                        mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0576") & "|"
                        IsValidForNewDailyDeposit = False
                    End If
                End With
            Catch ex As Exception
                Throw LANVOVEXError(ex, "IsValidForNewDailyDeposit", g_modName)
            Finally
            End Try
        End With
    End Function

    ''' <summary>
    ''' Reverses a recurring-deposit installment on the stored record: it adds the reversal charges
    ''' to the penal amount, lowers the deposit amount and steps back the paid count and last paid
    ''' date, then saves. It returns False when the deposit record is not found.
    ''' </summary>
    Public Function MarkRDInstallmentReversal(ByVal dblAcNo As Double, ByVal intDepNo As Short, ByVal pInstlTakenDate As Object, ByVal crTrnAmt As Decimal, ByVal crRevarsalChgs As Decimal) As Boolean
        Dim rsDt As dDailytransactions
        Try
            rsDt = New dDailytransactions
            If GetRecord(dblAcNo, intDepNo) Then
                Me.PenalAmount = Me.PenalAmount + crRevarsalChgs
                Me.DepositAmount = Me.DepositAmount - crTrnAmt

                ' Only whole installments are removed: 2500 reversed against a 1000 installment
                ' lowers the count by 2, and an amount below one installment leaves the count as
                ' it is.
                If crTrnAmt >= Me.InstallmentAmount Then
                    Me.PaidInstallment = Me.PaidInstallment - Int(crTrnAmt / Me.InstallmentAmount)
                End If

                ' When the reversed installment carried the latest paid date, that date reverts to
                ' the previous payment date found in daily transactions, or to DBNull when none is
                ' valid.
                If (CDate(pInstlTakenDate) = CDate(Me.InstallmentPaidDate)) Then
                    Dim pObj
                    pObj = rsDt.GetPreviousInstPaidDate(dblAcNo, intDepNo, pInstlTakenDate)
                    If (IsDBNull(pObj)) Or Not IsDate(pObj) Then
                        Me.InstallmentPaidDate = System.DBNull.Value
                    Else
                        Me.InstallmentPaidDate = pObj
                    End If
                End If
                MarkRDInstallmentReversal = Me.InsertUpdateRecord(DataUpdateEnum.Update)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkRDInstallmentReversal", g_modName)
        Finally
            rsDt = Nothing
        End Try
    End Function

End Class
