' Thin business-layer wrappers and validation rules for bank accounts: most public methods create
' a fresh dAccounts or dAccountMaster per call, pass their arguments straight to the same-named
' data method, and rethrow any exception through LANVOVEXError tagged with the method name and
' gModuleName. The methods with real logic check interest-rate slabs, advance the account-opening
' screen flow, rebuild a loan repayment schedule, enforce KYC balance and monthly-credit limits,
' record risk-category history, and send an AML alert. Several of them read or change shared
' instance state, such as InterestRates, ErrorStr, objLoan, LoanDetails and the
' CurrentProcess/LastProcess fields.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Partial Public Class bAccounts
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' The indicator, login branch and currency are passed through unchanged, and the DataTable
    ''' built by the data layer is returned as is.
    ''' </summary>
    Public Function GetPointerAcListWithBranchCode(ByVal pInd As Short, ByVal pLoginBrCode As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim objBData As New dAccounts
        Try
            Return objBData.GetPointerAcListWithBranchCode(pInd, pLoginBrCode, pCurrencyCode)
        Catch ex As Exception
            ' The exception is not thrown as is: LANVOVEXError is given the exception, an
            ' operation label and gModuleName, and whatever it returns is what the caller
            ' receives.
            Throw LANVOVEXError(ex, "GetPointerAcList", gModuleName)
        Finally
            objBData = Nothing
        End Try
    End Function

    Public Function GetSuspenseAcPaybleList(ByVal pLoginBrCode As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim objBData As New dAccounts
        Try
            Return objBData.GetSuspenseAcPaybleList(pLoginBrCode, pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSuspenseAcPaybleList", gModuleName)
        Finally
            objBData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's Boolean unchanged, so the caller must check it to know whether the
    ''' remark was updated.
    ''' </summary>
    Public Function UpdatePreviousRemark(ByVal pAcNo As Double, ByVal bBranchCode As Integer) As Boolean
        Dim objBData As New dAccounts
        Try
            Return objBData.UpdatePreviousRemark(pAcNo, bBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePreviousRemark", gModuleName)
        Finally
            objBData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike its neighbours this wrapper has no Finally block; the data object simply goes out of
    ''' scope.
    ''' </summary>
    Public Function GetIBITAcList(ByVal pIBITNature As EnumClass.GLPLAccountNatureEnum, ByVal pBranchCode As Long, ByVal pCurrencyCode As String) As DataTable
        Dim objBData As New dAccounts
        Try
            Return objBData.GetIBITAcList(pIBITNature, pBranchCode, pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIBITAcList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Picks the IBIT account for a branch and hands it back through ByRef parameters. The Boolean
    ''' result says whether one was found, and poutErrMsg is written only when it was not.
    ''' </summary>
    Public Function GetIBITAcForBranch(ByVal pIBITNature As EnumClass.GLPLAccountNatureEnum, ByVal pBranchCode As Long, ByVal pCurrencyCode As String, ByRef poutAcno As Double, ByRef poutAcName As String, ByRef poutErrMsg As String) As Boolean
        Dim objBData As New dAccounts
        Dim dtAc As DataTable
        Try
            dtAc = objBData.GetIBITAcList(pIBITNature, pBranchCode, pCurrencyCode)
            ' When the list holds several rows only the first is used, so the data layer's row
            ' order decides which account is returned.
            If dtAc.Rows.Count > 0 Then
                poutAcno = dtAc.Rows(0).Item("Acno")
                ' A database null name becomes an empty string, so callers never receive DBNull in
                ' poutAcName.
                poutAcName = IIf(IsDBNull(CObj(dtAc.Rows(0).Item("Name"))), "", CObj(dtAc.Rows(0).Item("Name")))
                Return True
            Else
                ' On an empty list, poutAcno and poutAcName keep whatever values the caller passed
                ' in.
                poutErrMsg = GetBusinessMessage(BusinessResource.AccountResource, "Msg0112")
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIBITAcForBranch", gModuleName)
        Finally
            dtAc = Nothing
            objBData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The data object is released only on the success path; after an exception it is simply left
    ''' to go out of scope.
    ''' </summary>
    Public Function GetLastAccountNo(ByVal BranchCode As Integer, ByVal AcType As Integer) As Long
        Try
            Dim objBData As New Solroza.Banking.CBS.CBSData.dAccounts
            GetLastAccountNo = objBData.GetLastAccountNo(BranchCode, AcType)
            objBData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastAccountNo", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' This overload and the two below are chosen by argument types: two Double-compatible
    ''' arguments pick this account-number range, a String picks the account-type list, and a single
    ''' Double, or a Double with a Short, picks the customer overload.
    ''' </summary>
    Public Function GetListOfAc(ByVal StAcNo As Double, ByVal EndAcNo As Double, Optional ByVal pCloseInd As Short = 0) As DataTable
        Try
            Dim objBData As New Solroza.Banking.CBS.CBSData.dAccounts
            Return objBData.GetListOfAc(StAcNo, EndAcNo, pCloseInd)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAc", gModuleName)
        End Try
    End Function
    Public Function GetListOfAc(ByVal acTypes As String, Optional ByVal pCloseInd As Short = 0) As DataTable
        Try
            Dim objBData As New Solroza.Banking.CBS.CBSData.dAccounts
            Return objBData.GetListOfAc(acTypes, pCloseInd)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAc", gModuleName)
        End Try
    End Function
    Public Function GetListOfAc(ByVal custNo As Double, Optional ByVal pCloseInd As Short = 0) As DataTable
        Try
            Dim objBData As New Solroza.Banking.CBS.CBSData.dAccounts
            Return objBData.GetListOfAc(custNo, pCloseInd)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAc", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to the data layer's check for the given customer number and returns its Boolean
    ''' unchanged.
    ''' </summary>
    Public Function IsCustomerhavaodac(ByVal dblcustno As Double) As Boolean
        Dim objBData As dAccounts
        Try
            objBData = New dAccounts
            'Added on 06/11/2003
            Return objBData.IsCustomerhavaodac(dblcustno)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "Iscustomerhavaodac", gModuleName)
        Finally
            objBData = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Validates the ten amount/rate slabs held in the shared InterestRates instance. It stops at
    ''' the first failed rule, so ErrorStr gains at most one "|"-terminated message per call, and
    ''' any earlier text in ErrorStr is kept.
    ''' </summary>
    Public Function IsValidInterestRateSlabs() As Boolean
        Try
            With InterestRates
                ' VB Or does not short-circuit, so all ten values are compared before the single
                ' negative-amount message is added.
                If CBool((.Amount1 < 0) Or (.Amount2 < 0) Or (.Amount3 < 0) Or (.Amount4 < 0) Or (.Amount5 < 0) Or (.Amount6 < 0) Or (.Amount7 < 0) Or (.Amount8 < 0) Or (.Amount9 < 0) Or (.Amount10 < 0)) Then
                    ErrorStr = ErrorStr & "Slab Amount Can not be negative|"
                    Return False
                End If
                If CBool((.Rate1 < 0) Or (.Rate2 < 0) Or (.Rate3 < 0) Or (.Rate4 < 0) Or (.Rate5 < 0) Or (.Rate6 < 0) Or (.Rate7 < 0) Or (.Rate8 < 0) Or (.Rate9 < 0) Or (.Rate10 < 0)) Then
                    ErrorStr = ErrorStr & "Slab Rate Can not be negative|"
                    Return False
                End If

                ' A zero amount marks an unused slab and is skipped. A nonzero amount must be
                ' strictly greater than the one directly before it, so 1000, 5000, 0 passes, while
                ' 1000, 1000 fails on Amount 2.
                If .Amount2 <> 0 And .Amount2 <= .Amount1 Then
                    ErrorStr = ErrorStr & "Amount 2 must be greater than Amount 1 |"
                    Return False
                End If
                If .Amount3 <> 0 And .Amount3 <= .Amount2 Then
                    ErrorStr = ErrorStr & "Amount 3 must be greater than Amount 2 |"
                    Return False
                End If
                If .Amount4 <> 0 And .Amount4 <= .Amount3 Then
                    ErrorStr = ErrorStr & "Amount 4 must be greater than Amount 3 |"
                    Return False
                End If
                If .Amount5 <> 0 And .Amount5 <= .Amount4 Then
                    ErrorStr = ErrorStr & "Amount 5 must be greater than Amount 4 |"
                    Return False
                End If
                If .Amount6 <> 0 And .Amount6 <= .Amount5 Then
                    ErrorStr = ErrorStr & "Amount 6 must be greater than Amount 5 |"
                    Return False
                End If
                If .Amount7 <> 0 And .Amount7 <= .Amount6 Then
                    ErrorStr = ErrorStr & "Amount 7 must be greater than Amount 6 |"
                    Return False
                End If
                If .Amount8 <> 0 And .Amount8 <= .Amount7 Then
                    ErrorStr = ErrorStr & "Amount 8 must be greater than Amount 7 |"
                    Return False
                End If
                If .Amount9 <> 0 And .Amount9 <= .Amount8 Then
                    ErrorStr = ErrorStr & "Amount 9 must be greater than Amount 8 |"
                    Return False
                End If
                If .Amount10 <> 0 And .Amount10 <= .Amount9 Then
                    ErrorStr = ErrorStr & "Amount 10 must be greater than Amount 9 |"
                    Return False
                End If
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidInterestRateSlabs", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns the data layer's Boolean for the account and base type without further checks.
    ''' </summary>
    Public Function UpdateAcForCorrectionBeforeAutho(ByVal PAcNo As Double, ByVal mBaseType As Short) As Boolean
        Try
            Dim objAcData As New dAccounts
            Return objAcData.UpdateAcForCorrectionBeforeAutho(PAcNo, mBaseType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidInterestRateSlabs", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' One step of the account-opening flow. It saves the current record first, then the currency
    ''' list, and moves to the next screen only when both saves succeed.
    ''' </summary>
    Public Function SaveAccountInMultipleCurrency(ByVal pAcTypeString As String, ByVal pAcNo As Long) As Boolean
        Dim objAcData As dAccounts
        Dim blnError As Boolean

        Try
            ' intProcessToSave must be set before InsertUpdateRecord, because that call reads it
            ' to decide which part of the account to write.
            intProcessToSave = EnumClass.AccountOpeningProcessEnum.ACCOUNT_IN_MULTIPLECURRENCY
            ' Despite its name, blnError holds a success flag here: False means the save failed
            ' and the method returns False at once.
            blnError = InsertUpdateRecord(EnumClass.DataUpdateEnum.UPDATE)
            If blnError = False Then
                Return False
            End If
            objAcData = New dAccounts

            ' The multi-currency rows are written only after the main record has been saved.
            blnError = objAcData.SaveAccountInMultipleCurrency(pAcTypeString, pAcNo)

            If blnError = False Then
                Return False
            End If

            ' The screen flow advances only while ProcessOver is 0. The previous screen is stored
            ' first, then the queued next screen becomes current, and only after that is the
            ' following screen worked out.
            If blnError And Me.ProcessOver = 0 Then
                Me.LastProcess = Me.CurrentProcess
                Me.CurrentProcess = Me.NextScreenToProcess
                Call GetNextScreenToProcess()
            End If
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveAccountInMultipleCurrency", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds a loan's repayment schedule for a new rate. In the default mode the installment
    ''' amount stays fixed and the number of installments is recomputed; in change mode the count
    ''' stays fixed and a new installment amount is spread over the remaining installments. Returns
    ''' False if inserting any new row fails.
    ''' </summary>
    Public Function GenerateNewSchd(ByVal pAcno As Double, ByVal pOpr As Long, ByVal pRate As Decimal, Optional ByVal blnChangeInstallmentAmount As Boolean = False) As Boolean
        Dim mLongSerial As Long
        Dim mIntNoOfInst As Integer
        Dim mDateNextInstDate As Object
        Dim mDblPrincipal As Decimal
        Dim mDblDueAmount As Decimal
        Dim mDblPrevDuePrinciple As Decimal
        Dim objSchedule As bLoanRepaymentsSchedule
        Dim objLoanData As Solroza.Banking.CBS.CBSData.dLoanDetails
        Dim dblPMT As Double
        Dim drNewLoan As DataRow
        Dim ex As Exception
        Dim mDtSchedule As DataTable
        Dim objNewSchdInstSrNo As Integer
        Try
            Dim objAcData As bAccounts
            objSchedule = New bLoanRepaymentsSchedule()
            objAcData = Me
            ' Loads the account and its loan onto this same instance, so the later reads of
            ' objLoan, LoanDetails and AccountMaster see the data for pAcno.
            objAcData.GetRecordAll(pAcno, Nothing, 0, 0.0F)
            GenerateNewSchd = True
            mDblDueAmount = Me.objLoan.DuePrinciple
            ' Only the principal not yet due is rescheduled. For example, a principal of 100000
            ' with 20000 already due leaves 80000.
            mDblPrincipal = Me.objLoan.Principle - mDblDueAmount
            If blnChangeInstallmentAmount = False Then
                ' The annual rate pRate is turned into a monthly rate by dividing by 1200 (12
                ' gives 0.01). NPer then counts the payments of the current installment needed to
                ' clear the principal, and the Double result is rounded when it is assigned to the
                ' Integer.
                mIntNoOfInst = NPer(Val(pRate) / 1200, -Val(Me.objLoan.InstalmentAmount), Val(mDblPrincipal))
            Else
                If Me.objLoan.InstallmentType = InstallmentTypeEnum.DIMINISHING Then
                    ' For diminishing loans the amount to spread is the absolute clear balance of
                    ' the account, not the principal minus the due amount.
                    mDblPrincipal = System.Math.Abs(Me.AccountMaster.ClearBalance)
                End If
                ' Example: 60000 spread over 24 remaining installments gives an installment of
                ' 2500.
                Me.LoanDetails.InstalmentAmount = System.Math.Round(mDblPrincipal / (Me.objLoan.NumberOfInst - Me.objLoan.DueInstalment))

                Call Me.GetInstallmentAmount(pRate, mDblPrincipal)
                ' In change mode the count is fixed at the remaining installments, so the total
                ' equals NumberOfInst, the loop below runs zero times, and nothing is deleted.
                mIntNoOfInst = (Me.objLoan.NumberOfInst - Me.objLoan.DueInstalment)
            End If
            With objSchedule
                ' A term that grows gets extra rows after NumberOfInst. A term that shrinks has
                ' every row beyond the new last serial removed.
                If (mIntNoOfInst + Me.objLoan.DueInstalment) >= Me.objLoan.NumberOfInst Then
                    ' Example: with NumberOfInst 24, DueInstalment 10 and a new count of 16,
                    ' serials 25 and 26 are inserted.
                    For mLongSerial = (Me.objLoan.NumberOfInst + 1) To (mIntNoOfInst + Me.objLoan.DueInstalment)
                        .Acno = Me.objLoan.Acno
                        .BranchCode = Me.objLoan.BranchCode
                        .SerialNo = mLongSerial
                        .InstalmentType = Me.objLoan.InstallmentType
                        ' When the frequency in days is a multiple of 30, dates step by whole
                        ' months: frequency 30 and serial 5 lands 4 months after FirstInstDate.
                        ' Otherwise they step by days: frequency 15 and serial 5 lands 60 days
                        ' later.
                        If Me.objLoan.InstFrequency Mod 30 = 0 Then
                            .InstalmentDate = DateAdd("m", (Me.objLoan.InstFrequency * (mLongSerial - 1)) \ 30, Me.objLoan.FirstInstDate)
                        Else
                            .InstalmentDate = DateAdd("d", CDbl((Me.objLoan.InstFrequency * (mLongSerial - 1))), Me.objLoan.FirstInstDate)
                        End If
                        mDateNextInstDate = .InstalmentDate
                        .Amount = Me.objLoan.InstalmentAmount
                        .Operator_Renamed = pOpr
                        .Status = EnumClass.LoanInstallmentStatusEnum.NoPaymentYet 'STATUS_NO_PAYMENT_YET
                        .RepaySchdNo = 1
                        .PaymentDate = Nothing
                        .CreditAmount = 0
                        .BalancePrincipal = 0
                        .ActiveIndicator = 0
                        If .InsertUpdateRecord(EnumClass.DataUpdateEnum.INSERT) = False Then
                            GenerateNewSchd = False
                        End If
                    Next
                Else
                    If blnChangeInstallmentAmount = False Then
                        ' Deletion starts at the first serial past the new total; for example,
                        ' DueInstalment 10 and a new count of 12 deletes from serial 23 onward.
                        .DeleteExistingSchd(Me.objLoan.Acno, Me.objLoan.DueInstalment + mIntNoOfInst + 1)
                    End If
                End If

                ' A failed insert leaves this False, which skips the whole balance and breakup
                ' update and the final loan update.
                If GenerateNewSchd = True Then
                    If blnChangeInstallmentAmount = False Then
                        Me.objLoan.NumberOfInst = mIntNoOfInst + Me.objLoan.DueInstalment
                    Else
                        ' In change mode the PPmt period counter restarts at 1 for the first row
                        ' that is not yet due.
                        objNewSchdInstSrNo = 1
                    End If
                    mDtSchedule = New DataTable
                    mDtSchedule = objSchedule.GetList(Me.objLoan.Acno)
                    For Each drNewLoan In mDtSchedule.Rows
                        ' Rows already due keep their figures but still feed mDblPrevDuePrinciple
                        ' through the assignment at the end of the loop.
                        If drNewLoan.Item("SerialNo") > Me.objLoan.DueInstalment Then
                            If objSchedule.GetRecord(drNewLoan.Item("Acno"), drNewLoan.Item("SerialNo"), Nothing) Then
                                ' A row with no stored balance takes the previous row's balance
                                ' plus the installment, so balances build up row by row.
                                If objSchedule.BalancePrincipal = 0 Then
                                    objSchedule.BalancePrincipal = mDblPrevDuePrinciple + Me.LoanDetails.InstalmentAmount
                                End If
                                If blnChangeInstallmentAmount = True Then
                                    objSchedule.Amount = Me.LoanDetails.InstalmentAmount
                                End If
                                drNewLoan.Item("BalancePrincipal") = objSchedule.BalancePrincipal
                                If blnChangeInstallmentAmount = False Then
                                    ' Default mode: the principal part comes from PPmt for the
                                    ' period counted from the first non-due row, truncated to a
                                    ' whole number by Int.
                                    objSchedule.PrincipleBreakUp = Int(PPmt(pRate / 1200, objSchedule.SerialNo - Me.objLoan.DueInstalment, mIntNoOfInst, (-mDblPrincipal)))
                                Else
                                    dblPMT = PPmt(pRate / 1200, objNewSchdInstSrNo, mIntNoOfInst, (-mDblPrincipal))
                                    ' Adds 0.005, then truncates to two decimals; for a positive
                                    ' value such as 123.456 this gives 12346.1, then 12346, then
                                    ' 123.46.
                                    dblPMT = Fix((dblPMT + 0.005) * 100) / 100
                                    objSchedule.PrincipleBreakUp = CDec(dblPMT)
                                End If

                                ' Interest is what remains of the installment after the principal
                                ' part, so the two always add up to Amount.
                                objSchedule.interest = objSchedule.Amount - objSchedule.PrincipleBreakUp
                                objSchedule.InsertUpdateRecord(EnumClass.DataUpdateEnum.UPDATE)
                                objNewSchdInstSrNo = objNewSchdInstSrNo + 1
                            End If
                        End If
                        ' Taken from the row, not from objSchedule, so it holds the balance just
                        ' written for updated rows or the stored one for due rows.
                        mDblPrevDuePrinciple = drNewLoan.Item("BalancePrincipal")
                    Next
                    objLoanData = New dLoanDetails
                    ' The method's final result is replaced by the return value of this loan-info
                    ' update.
                    GenerateNewSchd = objLoanData.UpdateLoanInfo(pAcno, Me.LoanDetails.InstalmentAmount, Me.objLoan.NumberOfInst, Me.objLoan.PaidInstalment, Me.objLoan.DueInstalment, Me.objLoan.NextInstDate, 0, 0, 0, #12:00:00 AM#)
                End If
            End With
            objLoanData = Nothing
            objSchedule = Nothing
        Catch ex
            Throw LANVOVEXError(ex, "GenerateNewSchd", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Checks a transaction against KYC limits for the customer's combined balance and monthly
    ''' credits. Both limits are tested, so strMessage can end with up to two "|"-terminated
    ''' messages, and False is returned if either one is exceeded.
    ''' </summary>
    Public Function AllowTrnInCaseOfKYCNormsAcOpen(ByVal pCustNo As Long, ByVal pTrnAmt As Decimal, ByVal pMaxBalanceAllowed As Decimal, ByVal pMaxCrAllowedPerMonth As Decimal, ByRef strMessage As String, _
    ByVal trnProcessType As EnumClass.TransProcessEnum, ByVal decOldTrnAmount As Decimal, ByVal dtTrnDate As Date, ByVal blnIsClearingCredit As Boolean, Optional ByVal monthYearTurnOver As Short = 0) As Boolean
        Dim objAcData As dAccountMaster
        Dim dblBalance As Decimal
        Dim dblCrAmount As Decimal
        Dim blnRet As Boolean
        Try
            strMessage = ""
            objAcData = New dAccountMaster()
            blnRet = True
            ' The current balance and this month's credit total are returned through the ByRef
            ' arguments dblBalance and dblCrAmount.
            objAcData.GetTotalBalanceAndCreditAmountForMonth(pCustNo, dtTrnDate, dblBalance, dblCrAmount, blnIsClearingCredit, monthYearTurnOver)

            ' A credit adds its amount to both totals. Any process type other than a credit or a
            ' modification leaves the fetched totals unchanged.
            If trnProcessType = EnumClass.TransProcessEnum.CR_TRN Then
                dblBalance = dblBalance + pTrnAmt
                dblCrAmount = dblCrAmount + pTrnAmt
            ElseIf trnProcessType = EnumClass.TransProcessEnum.Modification Then
                dblBalance = dblBalance + pTrnAmt - decOldTrnAmount
                dblCrAmount = dblCrAmount + pTrnAmt - decOldTrnAmount
            End If

            ' Example: a balance of 45000 plus a 6000 credit gives 51000, which exceeds a 50000
            ' limit; an exact match with the limit passes.
            If dblBalance > pMaxBalanceAllowed Then
                strMessage = strMessage & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0647"), pMaxBalanceAllowed) & "|"
                blnRet = False
            End If

            If dblCrAmount > pMaxCrAllowedPerMonth Then
                strMessage = strMessage & String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0648"), pMaxCrAllowedPerMonth) & "|"
                blnRet = False
            End If

            Return blnRet
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AllowTrnInCaseOfKYCNormsAcOpen", gModuleName)
        Finally
            objAcData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes a risk-category history row from the account's current categories. If the insert
    ''' succeeds, it copies those categories back onto the account and sets the last and next review
    ''' dates from the working date.
    ''' </summary>
    Private Sub InsertIntoRiskCategoryHistory(Optional ByVal blnForCorrection As Boolean = False)
        Dim dtOldNewValue As DataTable
        Dim objChangeHist As New Solroza.Banking.CBS.CBSData.dChangeHistory
        Dim mDtAC As DataTable
        Dim objAcData As dAccountMaster
        Dim objRiskCatHist As bRiskCategoryHistory
        Dim mobjRiskCategoryParam As bRiskCategoryParameters
        Dim mWorkingDate As Date
        Try

            mobjRiskCategoryParam = New bRiskCategoryParameters
            mWorkingDate = FetchWorkingDate(mvarBranchCode)
            If blnForCorrection = True Then
                ' In correction mode, the old credit category comes from the change history of the
                ' current iBatchID; if there is no history row the method stops without writing
                ' anything.
                dtOldNewValue = objChangeHist.GetOldValueNewValue(iBatchID, 3, 141)
                If dtOldNewValue.Rows.Count = 0 Then
                    Exit Sub
                End If
            End If

            ' Without risk parameters for the account's currency, no history is written and no
            ' review date can be computed.
            If mobjRiskCategoryParam.GetRecord(gAcCurrency(Me.AcNo), 0) = False Then
                'No riskcategory Parameters define for Bank
                Exit Sub
            End If

            objAcData = New dAccountMaster
            mDtAC = objAcData.GetRecord(Me.AcNo, "")
            If mDtAC.Rows.Count > 0 Then
                objRiskCatHist = New bRiskCategoryHistory
                objRiskCatHist.AcNo = Me.AcNo
                If blnForCorrection = True Then
                    ' Only the first history row is used, and Val turns a missing or non-numeric
                    ' value into 0.
                    objRiskCatHist.OldCrRiskCategory = Val(dtOldNewValue.Rows(0).Item("oldvalue").ToString)
                Else
                    ' A new account records zero for the old categories and the turnovers.
                    objRiskCatHist.OldDrRiskCategory = 0
                    objRiskCatHist.OldCrRiskCategory = 0

                    objRiskCatHist.CrTurnOver = 0
                    objRiskCatHist.DrTurnOver = 0
                End If
                objRiskCatHist.NewDrRiskCategory = Val(mDtAC.Rows(0).Item("Riskcategory").ToString)
                objRiskCatHist.NewCrRiskCategory = Val(mDtAC.Rows(0).Item("RiskCategoryCr").ToString)
                objRiskCatHist.ChangeBy = 1
                objRiskCatHist.EntryOpr = Me.OperatorID
                objRiskCatHist.EntryNode = Me.EntryNode
                objRiskCatHist.EntryDate = mWorkingDate
                objRiskCatHist.EntryTime = Now
                objRiskCatHist.OldRiskCategoryTran = 0
                objRiskCatHist.NewRiskCategoryTran = Val(mDtAC.Rows(0).Item("RiskCategoryTran").ToString)
                ' The account row is changed only when the history insert succeeds, so the history
                ' and the account stay consistent.
                If objRiskCatHist.InsertUpdateRecord(EnumClass.DataUpdateEnum.INSERT) Then
                    mDtAC.Rows(0).Item("RiskCategory") = objRiskCatHist.NewDrRiskCategory
                    mDtAC.Rows(0).Item("RiskCategoryCr") = objRiskCatHist.NewCrRiskCategory
                    mDtAC.Rows(0).Item("RiskLastReviewDate") = mWorkingDate
                    ' The transaction category picks the review interval: 0 or 1 uses the low
                    ' months, 2 the medium months, 3 the high months. Any other value keeps the
                    ' stored next review date.
                    If objRiskCatHist.NewRiskCategoryTran = 0 Or objRiskCatHist.NewRiskCategoryTran = 1 Then
                        mDtAC.Rows(0).Item("RiskNextReviewDate") = mWorkingDate.AddMonths(mobjRiskCategoryParam.LowReviewMonths)
                    ElseIf objRiskCatHist.NewRiskCategoryTran = 2 Then
                        mDtAC.Rows(0).Item("RiskNextReviewDate") = mWorkingDate.AddMonths(mobjRiskCategoryParam.MediumReviewMonths)
                    ElseIf objRiskCatHist.NewRiskCategoryTran = 3 Then
                        mDtAC.Rows(0).Item("RiskNextReviewDate") = mWorkingDate.AddMonths(mobjRiskCategoryParam.HighReviewMonths)
                    End If

                    ' Saves the changed DataTable row back to the account master.
                    objAcData.InsertUpdateRecord(mDtAC)
                End If
            End If
            mobjRiskCategoryParam = Nothing
            objRiskCatHist = Nothing
            objAcData = Nothing

            ' The early Exit Sub paths return before this cleanup runs.
            If Not mDtAC Is Nothing Then
                mDtAC.Rows.Clear()
                mDtAC.Clear()
                mDtAC.Dispose()
                mDtAC = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntoRiskCategoryHistory", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the data layer's answer for the given account number unchanged.
    ''' </summary>
    Public Function IsHoInterBranchAccount(ByVal pAcNo As Long) As Boolean
        Dim objAcData As New dAccounts
        Try
            IsHoInterBranchAccount = objAcData.IsHoInterBranchAccount(pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsHoInterBranchAccount", gModuleName)
        Finally
            objAcData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the account and branch through and returns the account number the data layer gives
    ''' back.
    ''' </summary>
    Public Function GetInterBrHOGLAcNo(ByVal pAcNo As Long, ByVal pBranchCode As Integer) As Long
        Dim objAcData As New dAccounts
        Try
            GetInterBrHOGLAcNo = objAcData.GetInterBrHOGLAcNo(pAcNo, pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterBrHOGLAcNo", gModuleName)
        Finally
            objAcData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's existence check for the account number unchanged.
    ''' </summary>
    Public Function IsAccountExists(ByVal pAcNo As Double) As Boolean
        Dim objData As New dAccounts
        Try
            Return objData.IsAccountExists(pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAccountExists", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Errors while building or sending the alert are logged through LANVOVEXError but not
    ''' rethrown. The function then returns False, so callers must check the result. The response
    ''' text is not inspected.
    ''' </summary>
    Public Function SendAMLAlert1(ByVal lngCustomerid As Long, ByVal dblAcno As Double, _
    ByVal strMessage As String, ByVal intSupcode As Integer, ByVal intOprId As Integer) As Boolean
        ' A separate Alerts proxy is created on each call, and the inner assignment replaces the
        ' one made here.
        Dim AlertService As New Solroza.Banking.CBS.CBSProc.alertws.Alerts
        Try
            Dim strAlertRequestXML As String
            Dim strResponse As String
            AlertService = New Solroza.Banking.CBS.CBSProc.alertws.Alerts
            Try
                ' The account number appears in both the message body and the subject, and
                ' ControlChars.Cr puts the greeting on its own line ahead of the account text.
                strAlertRequestXML = "<VSTLREQUEST><REQUESTTYPE>ALERTGENERATION</REQUESTTYPE><ALERTCODE>51</ALERTCODE><AID>2</AID>" & _
                    "<MESSAGE>Respected Sir," & ControlChars.Cr & _
                    "For Account Number : " & CStr(dblAcno) & " " & strMessage & _
                    "</MESSAGE><SUBJECT>AML transactions For Acno :" & CStr(dblAcno) & " AML code :" & CStr(intSupcode) & " </SUBJECT>" & _
                    "<ANYATTACHMENT>0</ANYATTACHMENT><AttachmentPath></AttachmentPath><ENTRYBY>" & CStr(intOprId) & "</ENTRYBY></VSTLREQUEST>"
                strResponse = AlertService.AlertGeneration(strAlertRequestXML)
                ' True means only that AlertGeneration returned without raising an exception.
                Return True
            Catch ex As Exception
                LANVOVEXError(ex, "SendAMLAlert", "BasePage")
            End Try
        Finally
            AlertService = Nothing
        End Try
    End Function
End Class
