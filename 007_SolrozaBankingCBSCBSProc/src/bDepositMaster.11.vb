' Clears, validates and derives values from the deposit fields the class holds in its mvar
' variables. One reset clears every field for a fresh record. The renewal reset clears only the
' fields that a new term recomputes, so identity, scheme and instruction fields carry over. The
' validation and change-history methods and the interest and penalty calculations all read the
' current field values, so a record must be loaded before they are called. Validation failures
' accumulate in mvarErrorStr as messages ending in '|', so several checks can fail in one call.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports System.Configuration
Partial Public Class bDepositMaster
    Inherits BusinessCommon


    ''' <summary>
    ''' Date fields are set to DBNull.Value rather than Nothing, so code that reads them must test
    ''' with IsDBNull, as GetLastDailyInterest does for the maturity date. Receipt numbers, custody
    ''' remarks and the two distribution strings become empty strings instead.
    ''' </summary>
    Public Sub InitialiseVariables()
        Try
            mvarBranchCode = Nothing
            mvarAcno = Nothing
            mvarDepositNumber = Nothing
            mvarScheme = Nothing
            mvarReceiptNumber = ""
            mvarDepositAmount = Nothing
            mvarDepositDate = System.DBNull.Value
            mvarDepositSource = Nothing
            mvarPeriodMonth = Nothing
            mvarPeriodDays = Nothing
            mvarDicgcfees = Nothing
            mvarITCode = Nothing
            mvarCountry = Nothing
            mvarFEAmount = Nothing
            mvarFERate = Nothing
            mvarFECurrency = Nothing
            mvarPartWithdrawalTotal = Nothing
            mvarPartWithdrawal = Nothing
            mvarPartWithdrawalDue = Nothing
            mvarPartWithdrawalPaid = Nothing
            mvarPartWithdrawalTax = Nothing
            mvarPartWithdrawalDate = System.DBNull.Value
            mvarPartWithrawalMaturity = Nothing

            mvarInterestIndicator = Nothing
            mvarInterestPattern = Nothing
            mvarInterestRate = Nothing
            mvarInterestFrequency = Nothing
            mvarInterestAmount = Nothing
            mvarInterestProvision = Nothing
            mvarInterestPaid = Nothing
            mvarProvisionDate = System.DBNull.Value
            mvarProvisionDueDate = System.DBNull.Value
            mvarInterestPaidDate = System.DBNull.Value
            mvarInterestReference = Nothing

            mvarMaturityAmount = Nothing
            mvarMaturityDate = System.DBNull.Value
            mvarInstallmentFrequency = Nothing
            mvarInstallmentAmount = Nothing
            mvarDueInstallament = Nothing
            mvarPaidInstallment = Nothing
            mvarInstallmentPaidDate = System.DBNull.Value
            mvarInstallmentDueDate = System.DBNull.Value

            mvarPenalPattern = Nothing
            mvarPenalAmount = Nothing
            mvaroverduedate = System.DBNull.Value

            mvarClosingAmount = Nothing
            mvarClosingDate = System.DBNull.Value
            mvarClosingSource = Nothing
            mvarFERateClosing = Nothing
            mvarPaymentMode = Nothing
            mvarAgent = Nothing

            mvarTDS = Nothing
            mvarCummulativeTax = Nothing
            mvarYearlyTax = Nothing
            mvarFiscalAmount = Nothing
            mvarExcessInterest = Nothing
            mvarMaturityProvision = Nothing
            mvarProduct = Nothing
            mvarAccumulateInterest = Nothing
            mvarTdsMaturity = Nothing
            mvarMaturityProvDate = System.DBNull.Value
            mvarOriginalDepoDate = System.DBNull.Value
            mvarOriginalReceiptNo = ""
            mvarDateOfDeposit = System.DBNull.Value
            mvarRenewalDate = System.DBNull.Value

            mvarNoOfRenewal = Nothing
            mvarTotalRenewal = Nothing

            mvarSBLinkBranchCode = Nothing
            mvarSBLinkAccount = Nothing

            mvarFirstDeposit = Nothing
            mvarRDtoFDLinkBranchCode = Nothing
            mvarRDtoFDLinkAccount = Nothing
            mvarByOldRate = Nothing
            mvarIntFrequency = Nothing
            mvarFDRprinted = Nothing
            mvarFDRinCostody = Nothing
            mvarLien = Nothing
            mvarLienReference = Nothing
            mvarInterestPayment = Nothing
            mvarStatus = Nothing
            mvarPreMatureInterestRate = Nothing
            mvarPreMatureInterest = Nothing
            mvarLateInstallmentCharges = Nothing
            mvarTaxAmount = Nothing
            mvarIncomeTaxCode = Nothing
            mvarReceiptPrintCnt = Nothing
            mvarLastPrintDate = System.DBNull.Value
            mvarIsFwdChqIssued = Nothing


            mvarMaturityCrAcNo = Nothing

            mvarTDSFromAcNo = Nothing

            mvarRenewInstruction = Nothing
            mvarRenewalPeriodDays = Nothing
            mvarRenewalPeriodMonth = Nothing
            mvarRenewWithInterest = Nothing
            mvarEnticipatedInterest = Nothing
            mvarEnticipatedTDS = Nothing

            mvarReceiptInCustody = Nothing
            mvarCustodyDate = System.DBNull.Value
            mvarCustodyRemarks = ""
            mvarCustodyOperator = Nothing
            mvarCustodySupervisor = Nothing
            mvarCustodyNode = Nothing
            mvarIsCustodyAuthorised = Nothing
            mvarCustodyRevokeDate = System.DBNull.Value
            mvarCustodyRevokeOperator = Nothing
            mvarCustodyRevokeSupervisor = Nothing
            mvarIsCustodyRevokeAuthorised = Nothing
            mvarRevokeNode = Nothing
            mvarExtConvRenInd = Nothing
            mvarOldAcNo = Nothing
            mvarOldDepositNumber = Nothing
            mvarTDSReceived = Nothing
            mvarTDIntDistributionStr = ""
            mvarTDMatDistributionStr = ""


        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkRDInstallmentReversal", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' These fields carry over to the renewed deposit because they are not cleared here: branch,
    ''' account, scheme, receipt number, period, foreign-currency details, interest pattern and
    ''' frequency, penal pattern, payment mode, agent, product, lien, custody, print counters,
    ''' renewal instructions and the maturity-credit and TDS-source accounts. Call it after loading
    ''' the old deposit and before setting the new term's values.
    ''' </summary>
    Public Sub InitialiseValuesForRenewal()
        Try

            ' The renewed deposit does not inherit the old deposit number, amount or deposit date.
            mvarDepositNumber = Nothing
            mvarDepositAmount = Nothing
            mvarDepositDate = System.DBNull.Value

            mvarPartWithdrawalTotal = Nothing
            mvarPartWithdrawal = Nothing
            mvarPartWithdrawalDue = Nothing
            mvarPartWithdrawalPaid = Nothing
            mvarPartWithdrawalTax = Nothing
            mvarPartWithdrawalDate = System.DBNull.Value
            mvarPartWithrawalMaturity = Nothing

            mvarInterestRate = Nothing
            mvarInterestAmount = Nothing
            mvarInterestProvision = Nothing
            mvarInterestPaid = Nothing
            mvarProvisionDate = System.DBNull.Value
            mvarProvisionDueDate = System.DBNull.Value
            mvarInterestPaidDate = System.DBNull.Value

            mvarMaturityAmount = Nothing
            mvarMaturityDate = System.DBNull.Value
            mvarInstallmentFrequency = Nothing
            mvarInstallmentAmount = Nothing
            mvarDueInstallament = Nothing
            mvarPaidInstallment = Nothing
            mvarInstallmentPaidDate = System.DBNull.Value
            mvarInstallmentDueDate = System.DBNull.Value

            mvarPenalAmount = Nothing
            mvaroverduedate = System.DBNull.Value

            mvarClosingAmount = Nothing
            mvarClosingDate = System.DBNull.Value
            mvarClosingSource = Nothing
            mvarFERateClosing = Nothing

            mvarTDS = Nothing
            mvarCummulativeTax = Nothing
            mvarYearlyTax = Nothing
            mvarFiscalAmount = Nothing
            mvarExcessInterest = Nothing
            mvarMaturityProvision = Nothing
            mvarAccumulateInterest = Nothing
            mvarTdsMaturity = Nothing
            mvarMaturityProvDate = System.DBNull.Value
            ' Original deposit date and original receipt number are also cleared here, unlike the
            ' receipt number itself, which is kept.
            mvarOriginalDepoDate = System.DBNull.Value
            mvarOriginalReceiptNo = ""
            mvarDateOfDeposit = System.DBNull.Value
            mvarRenewalDate = System.DBNull.Value

            ' The savings link and the RD-to-FD link are dropped on renewal. MaturityCrAcNo and
            ' TDSFromAcNo are left as they were.
            mvarSBLinkBranchCode = Nothing
            mvarSBLinkAccount = Nothing

            mvarFirstDeposit = Nothing
            mvarRDtoFDLinkBranchCode = Nothing
            mvarRDtoFDLinkAccount = Nothing
            mvarByOldRate = Nothing
            mvarIntFrequency = Nothing
            mvarStatus = Nothing
            mvarPreMatureInterestRate = Nothing
            mvarPreMatureInterest = Nothing
            mvarLateInstallmentCharges = Nothing
            mvarTaxAmount = Nothing
            mvarIsFwdChqIssued = Nothing

            mvarEnticipatedInterest = Nothing
            mvarEnticipatedTDS = Nothing

            mvarExtConvRenInd = Nothing
            mvarOldAcNo = Nothing
            mvarOldDepositNumber = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InitialiseValuesForRenewal", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Starts as True and turns False on each failed check, appending messages to mvarErrorStr.
    ''' Only a missing account type ends the checks early. For example, if InterestAmount is DBNull
    ''' and InterestPaid is 50, two messages are added and False is returned, and the
    ''' printed-receipt check still runs afterwards.
    ''' </summary>
    Public Function IsValidForFdRateChange() As Boolean
        Dim objAccountType As New bAccountType
        Try
            IsValidForFdRateChange = True
            objAccountType = New bAccountType
            ' A failed general check only clears the result; it adds no message of its own here
            ' and does not stop the checks below.
            If isValidGeneral(-1) Then
            Else
                IsValidForFdRateChange = False
            End If
            ' The account type is looked up by scheme and the account's currency. If none is
            ' found, control jumps to cleanup and skips the interest and receipt checks.
            If objAccountType.GetRecord(Scheme, gAcCurrency(mvarAcno)) Then
                'Do Nothing
            Else
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0577") & "|"
                IsValidForFdRateChange = False
                GoTo cleanup
            End If

            ' The rate cannot change once interest exists. A positive InterestAmount is tested
            ' first, and InterestPaid is consulted only when InterestAmount is DBNull. Zero or
            ' negative amounts pass, and when both are DBNull the method goes straight to the
            ' receipt check.
            If IsDBNull(InterestAmount) Then
                If IsDBNull(InterestPaid) Then
                    GoTo CheckFDRPrinted
                Else
                    If InterestPaid > 0 Then
                        mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0578") & "|"
                        mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0579") & "|"
                        IsValidForFdRateChange = False
                    End If
                End If
            Else
                If InterestAmount > 0 Then
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0580") & "|"
                    mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0579") & "|"
                    IsValidForFdRateChange = False
                End If
            End If
CheckFDRPrinted:
            ' Only for the co-operative bank nature: a receipt that has been printed at least once
            ' blocks the rate change.
            If GetBankNature() = EnumClass.BankNatureEnum.CoOperativeBank AndAlso FDRprinted > 0 Then
                mvarErrorStr = mvarErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1412") & "|"
                IsValidForFdRateChange = False
            End If
cleanup:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InitialiseValuesForRenewal", g_modName)
        Finally
            objAccountType = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Logs a rate-pattern change as three change-history entries: maturity amount, interest rate
    ''' and interest pattern. Each entry pairs the value stored in the deposit row with the new
    ''' value passed in. All three share one batch number, and the effective date, operator, node
    ''' and working date pass through unchanged. No entry is written when no row matches Acno and
    ''' DepositNumber.
    ''' </summary>
    Public Function GiveRatePatternChangeEffect(ByVal pEffFromDate As Object, ByVal pOpr As Short, ByVal pNodeId As Short, ByVal pWorkingDate As Date, ByVal pMatAmt As Decimal, ByVal pRate As Single, ByVal pPattern As String) As Boolean
        Dim ds As New DataTable
        Dim objDeposit As dDepositmaster
        Dim objChngHist As bChangeHistory
        Dim objRunningNum As bRunningNumbers
        Try
            Dim lngReqNo As Integer
            Dim lngTblCode As Short
            Dim intAfterMatAmt, intPAftRate, intPAftPattern As Short
            objDeposit = New dDepositmaster
            objChngHist = New bChangeHistory

            objRunningNum = New bRunningNumbers
            ' The batch number is drawn before the deposit row is read, so a number is consumed
            ' even when no row is found and nothing is logged.
            lngReqNo = objRunningNum.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            ds = objDeposit.GetRecord(Acno, DepositNumber, "", Nothing)
            If Not ds Is Nothing Then
                If ds.Rows.Count <> 0 Then
                    lngTblCode = 0
                    lngTblCode = objChngHist.GetTableCode("DepositMaster")
                    intPAftRate = objChngHist.GetFieldCode("DepositMaster", "InterestRate")
                    intAfterMatAmt = objChngHist.GetFieldCode("DepositMaster", "MaturityAmount")
                    intPAftPattern = objChngHist.GetFieldCode("DepositMaster", "InterestPattern")

                    ' The "before" values come from the first row returned. Each call passes pOpr
                    ' in both operator positions, and the row's Acno and DepositNumber twice.
                    With objChngHist
                        .AddChanges(ds.Rows(0).Item("BranchCode"), lngReqNo, "DepositMaster", "MaturityAmount", _
                        ds.Rows(0).Item("MaturityAmount"), "Mat.Amt.Before Rt.Chg", pMatAmt _
                        , "New Mat.Amt.After Rt.Chg", ds.Rows(0).Item("Acno"), ds.Rows(0).Item("DepositNumber"), _
                        pWorkingDate, pOpr, pOpr, 1, pNodeId, pEffFromDate, ds.Rows(0).Item("Acno"), _
                        ds.Rows(0).Item("DepositNumber"), Nothing, Nothing)
                        'TO ADD RATE PATTERN CHANGES
                        .AddChanges(ds.Rows(0).Item("BranchCode"), lngReqNo, "DepositMaster", "InterestRate", _
                        ds.Rows(0).Item("InterestRate"), "Rate.Before Chg in pattern", pRate _
                        , "New Rate After Chg in pattern ", ds.Rows(0).Item("Acno"), ds.Rows(0).Item("DepositNumber"), _
                        pWorkingDate, pOpr, pOpr, 1, pNodeId, pEffFromDate, ds.Rows(0).Item("Acno"), _
                        ds.Rows(0).Item("DepositNumber"), Nothing, Nothing)
                        ' Concatenating with an empty string turns a DBNull stored pattern into an
                        ' empty string before it is logged.
                        .AddChanges(ds.Rows(0).Item("BranchCode"), lngReqNo, "DepositMaster", "InterestPattern", _
                        ds.Rows(0).Item("InterestPattern") & "", "Rate Pattern Before Chg. ", pPattern _
                        , "New Rate pattern ", ds.Rows(0).Item("Acno"), ds.Rows(0).Item("DepositNumber"), _
                        pWorkingDate, pOpr, pOpr, 1, pNodeId, pEffFromDate, ds.Rows(0).Item("Acno"), _
                        ds.Rows(0).Item("DepositNumber"), Nothing, Nothing)

                    End With
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GiveRatePatternChangeEffect", g_modName)
        Finally
            ds = Nothing
            objDeposit = Nothing
            objChngHist = Nothing
            objRunningNum = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns either the interest due or a negative premature-closure penalty for the loaded
    ''' deposit. The rule is chosen from the daily-deposit payment flag, the premature flag, the
    ''' configured bank short name and the bank nature, checked in that order. Penalty branches also
    ''' set PenalonPrematureClose, and most set PLACForPenalPremComm. The final branch asks
    ''' bFDInterest for day-begin interest up to the cut-off date.
    ''' </summary>
    Private Function GetLastDailyInterest(ByVal pAcNo As Double, ByVal pIntSerialNo As Short) As Decimal
        Dim objFDInterest As New bFDInterest
        Dim objAgent As New bDailyAgent
        Dim ds As DataTable
        Dim lintValue As Decimal
        Dim litValue As Decimal
        Dim objDailyDeposit As bDailyDepositControl
        Try
            Dim obtainNextDate As Object

            obtainNextDate = gWorkingDateOfHO()
            ' lMaturityDate is copied before the cap below. The deposit-age tests therefore
            ' compare against the head-office working date even after maturity, and only the
            ' bFDInterest call uses the capped date.
            Dim lMaturityDate As Date = obtainNextDate

            If Not IsDBNull(mvarMaturityDate) Then
                If IsDate(mvarMaturityDate) Then
                    ' Interest is never taken past maturity. For example, with a working date 10
                    ' days after a valid maturity date, obtainNextDate becomes the maturity date.
                    If obtainNextDate > mvarMaturityDate Then
                        obtainNextDate = mvarMaturityDate
                    End If
                End If
            End If

            ' For premature daily-deposit closures at one configured bank short name, the penalty
            ' percentage is priced by the charge engine for charge id 9047. It uses the first
            ' pattern and sub-pattern row for the branch and passes the deposit age in whole
            ' months, counted to the working date, as both period arguments. If the control
            ' record, the P&L account or the pattern rows are missing, the result stays 0.
            If DailyDepPayment AndAlso IsPreMature AndAlso UCase(ConfigurationManager.AppSettings("BankShortName") & "") = "VALVATIA" Then
                objDailyDeposit = New bDailyDepositControl
                If objDailyDeposit.GetRecordByAccountType(Scheme, EnumClass.GetRecordConditionEnum.eAllScheme, EnumClass.GetRecordReasonEnum.eViewScheme, Nothing) Then
                    If objDailyDeposit.PremPtyRecPLAc > 0 Then
                        Dim clsObjSubPat As New bChargesSubPattern
                        ds = clsObjSubPat.GetListByChargeId(9047, mvarBranchCode, 0, "", True)
                        If ds.Rows.Count > 0 Then
                            Dim objChrCalc As New bChargeCalc
                            Dim strPatternNO As String = ds.Rows(0).Item("patternno").ToString
                            Dim strSubPatternNo As String = ds.Rows(0).Item("SubPatternNo").ToString
                            litValue = objChrCalc.GetRunTimeChgForPatternSubPattern(mvarAcno, 9047, strPatternNO, strSubPatternNo, 0, DateDiff(DateInterval.Month, mvarDepositDate, lMaturityDate), DateDiff(DateInterval.Month, mvarDepositDate, lMaturityDate), mvarBranchCode, False, False, 0, 0, "", "", 0, False, 0, 0)

                            ' The percentage applies to the full deposit amount, rounded to 2
                            ' decimals and negated. For example, 20000 at 1.5 gives -300.
                            ' PLACForPenalPremComm is not set in this branch.
                            lintValue = -Math.Round((DepositAmount * litValue / 100), 2)
                            PenalonPrematureClose = lintValue
                        End If
                    End If
                End If
            Else

                ' For co-operative banks, a deposit under 12 months old by the working date is
                ' handled here. Under 6 months, it takes the control's penalty percentage when
                ' both that percentage and the P&L account are positive. From 6 to 12 months, it
                ' gives 0. Both cases jump to EIX, skipping every branch below.
                If DailyDepPayment AndAlso CDate(DepositDate).AddMonths(12) > lMaturityDate AndAlso GetBankNature() = EnumClass.BankNatureEnum.CoOperativeBank Then
                    If CDate(DepositDate).AddMonths(6) > lMaturityDate Then
                        objDailyDeposit = New bDailyDepositControl
                        If objDailyDeposit.GetRecordByAccountType(Scheme, EnumClass.GetRecordConditionEnum.eAllScheme, EnumClass.GetRecordReasonEnum.eViewScheme, Nothing) Then
                            If objDailyDeposit.PenaltyOnPremCl > 0 And objDailyDeposit.PremPtyRecPLAc > 0 Then
                                PLACForPenalPremComm = objDailyDeposit.PremPtyRecPLAc
                                litValue = objDailyDeposit.PenaltyOnPremCl
                                ' For example, 10000 at a 2 percent penalty gives -200, rounded to
                                ' 2 decimals.
                                lintValue = -Math.Round((DepositAmount * litValue / 100), 2)
                                PenalonPrematureClose = lintValue
                            End If
                        End If
                        GoTo EIX
                    ElseIf CDate(DepositDate).AddMonths(12) > lMaturityDate Then
                        lintValue = 0
                        GoTo EIX
                    End If
                End If


                ' For VallaLor deposits under 6 months old, the penalty uses the highest
                ' percentage in the agent's commission slabs. It applies to the deposit less part
                ' withdrawals and is rounded to whole units. For example, (10000 - 2000) at 3
                ' gives -240.
                If DailyDepPayment AndAlso CDate(DepositDate).AddMonths(6) > lMaturityDate AndAlso GetBankNature() = EnumClass.BankNatureEnum.VallaLor Then

                    If objAgent.GetRecord(BranchCode, Agent, EnumClass.GetRecordConditionEnum.eOPEN_AGENT, EnumClass.GetRecordReasonEnum.gRrAuthorisation, Nothing) Then
                        Dim objCh As New dChargeCalc
                        ds = objCh.GetPatSubPatSlabs(objAgent.CommPattern, objAgent.CommSubPatternNo)
                        ' When the slab table is empty, MAX returns DBNull, the concatenation
                        ' gives an empty string and Val returns 0, so the penalty is 0.
                        litValue = Val(ds.Compute("MAX(Percentage)", "") & "")
                        lintValue = -Math.Round(((DepositAmount - PartWithdrawal) * litValue / 100), 0)
                        ' The penalty is computed before the control record is read.
                        ' PenalonPrematureClose and the P&L account are set only when both control
                        ' values are positive, but lintValue is returned either way.
                        objDailyDeposit = New bDailyDepositControl
                        If objDailyDeposit.GetRecordByAccountType(Scheme, EnumClass.GetRecordConditionEnum.eAllScheme, EnumClass.GetRecordReasonEnum.eViewScheme, Nothing) Then
                            If objDailyDeposit.PenaltyOnPremCl > 0 And objDailyDeposit.PremPtyRecPLAc > 0 Then
                                PLACForPenalPremComm = objDailyDeposit.PremPtyRecPLAc
                                PenalonPrematureClose = lintValue

                            End If
                        End If
                    End If
                ElseIf DailyDepPayment AndAlso CDate(DepositDate).AddMonths(12) > lMaturityDate AndAlso UCase(ConfigurationManager.AppSettings("BankShortName") & "") = "ALNERIO" Then
                    If CDate(DepositDate).AddMonths(12) > lMaturityDate Then
                        ' The control's percentage applies to the full deposit amount, without
                        ' deducting part withdrawals, and is rounded to whole units. For example,
                        ' 15000 at 2 gives -300.
                        objDailyDeposit = New bDailyDepositControl
                        If objDailyDeposit.GetRecordByAccountType(Scheme, EnumClass.GetRecordConditionEnum.eAllScheme, EnumClass.GetRecordReasonEnum.eViewScheme, Nothing) Then
                            If objDailyDeposit.PenaltyOnPremCl > 0 And objDailyDeposit.PremPtyRecPLAc > 0 Then
                                PLACForPenalPremComm = objDailyDeposit.PremPtyRecPLAc
                                litValue = objDailyDeposit.PenaltyOnPremCl
                                lintValue = -Math.Round((DepositAmount * litValue / 100), 0)
                                PenalonPrematureClose = lintValue
                            End If
                        End If
                    Else
                        lintValue = 0
                        GoTo EIX
                    End If
                ElseIf DailyDepPayment AndAlso CDate(DepositDate).AddMonths(12) > lMaturityDate AndAlso GetBankNature() = EnumClass.BankNatureEnum.Dorvonia Then
                    ' For this bank nature, the age limit is the control's PrdInMonth rather than
                    ' a fixed 6 or 12 months. If the control record is not found, lintValue stays
                    ' 0 and control falls through to EIX.
                    objDailyDeposit = New bDailyDepositControl
                    If objDailyDeposit.GetRecordByAccountType(Scheme, EnumClass.GetRecordConditionEnum.eAllScheme, EnumClass.GetRecordReasonEnum.eViewScheme, Nothing) Then
                        If CDate(DepositDate).AddMonths(objDailyDeposit.PrdInMonth) > lMaturityDate Then
                            If objDailyDeposit.RevFromAgent = 1 Then
                                lintValue = 0
                                GoTo EIX
                            Else
                                ' The agent commission for the deposit amount is recorded,
                                ' negated, as PenalonPrematureClose. lintValue is then reset, so
                                ' the caller and PreMatureInterest see 0, while the penalty
                                ' survives only in that property.
                                lintValue = -GetAgentCommForRev(Agent, BranchCode, DepositAmount)
                                PenalonPrematureClose = lintValue
                                lintValue = 0
                                GoTo EIX
                            End If
                        Else
                            lintValue = 0
                            GoTo EIX
                        End If
                    End If
                Else
                    ' Every case not caught above ends here, including mature closures and
                    ' non-daily deposits. DailyDepPayment and a True DoNotUpdateDepositMaster must
                    ' be set on the helper before DayBeginFDInt runs. Interest is computed up to
                    ' the capped date, with the premature flag passed through.
                    objFDInterest = New bFDInterest
                    With objFDInterest
                        .DailyDepPayment = DailyDepPayment
                        .DoNotUpdateDepositMaster = True
                        lintValue = .DayBeginFDInt(Acno, DepositNumber, obtainNextDate, 1, False, IsPreMature)
                    End With
                End If
            End If

EIX:
            ' PreMatureInterest gets whatever is returned. In the penalty branches that is a
            ' negative penalty, and in the co-operative 6 to 12 month case and the whole Dorvonia
            ' case it is 0.
            If IsPreMature Then mvarPreMatureInterest = lintValue
            ' When IsPreMature is False, the value is only returned and mvarPreMatureInterest
            ' keeps whatever it held before.
            Return lintValue
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GiveRatePatternChangeEffect", g_modName)
        Finally
            objFDInterest = Nothing
            objDailyDeposit = Nothing
            objAgent = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Prices the RD late-payment penalty through the charge engine under charge id 53. The
    ''' opening-charge pattern comes from the branch-grade charges for the account's type. The
    ''' function type found for that pattern and the deposit's PenalPattern decides which
    ''' bChargeCalc routine prices the charge.
    ''' </summary>
    Public Function GetRDPenalCharges(ByVal pAcNo As Double, ByVal pintLateByDays As Short, ByVal pCurInstAmt As Decimal, ByVal pChgPattern As String, ByVal pChgSubPattern As String) As Decimal
        Dim blnData As Boolean
        Dim intFunctionRateType As EnumClass.ChgCalFunction
        Dim strOutPattern As String = ""
        Dim dblRateOut, dblRate As Double
        Dim intAcTypeRate As Double
        Dim intValueDateOut, intTrnDateOut As Short
        Dim lintChgBranch As Integer
        Dim currAmount As Decimal
        Dim lintTrnDays As Decimal
        Dim lintVValue As Decimal
        Dim objChrCalc As bChargeCalc
        Dim mvarOpeningCharge As Decimal
        Dim objBrMaster As bBranchMaster
        Dim objBrGredephr As bBrGradeAcTypeCharges
        Dim strOpeningChrPattern As String = ""
        Dim strPenalPattern As String
        Dim objWorkingDate As Object
        Try
            objChrCalc = New bChargeCalc
            objBrGredephr = New bBrGradeAcTypeCharges
            objBrMaster = New bBranchMaster
            objBrMaster.GetRecord(BranchCode)
            ' When the branch grade has no entry for this account type, the entry for account type
            ' 0 is used. If neither exists, the opening pattern stays an empty string.
            blnData = objBrGredephr.GetRecordForBrGradeAcType(objBrMaster.BranchGrade, Me.gAccountType(Acno))
            If blnData = False Then
                blnData = objBrGredephr.GetRecordForBrGradeAcType(objBrMaster.BranchGrade, 0)
            End If
            If blnData Then
                strOpeningChrPattern = objBrGredephr.DefPatternNo & ""
            End If

            strPenalPattern = CStr(PenalPattern)
            ' dblRate, intValueDateOut and intTrnDateOut are all read after this call, so the
            ' selects below depend on the values this lookup leaves in them.
            intFunctionRateType = objChrCalc.GetFunTypeForGivenPatnSubPat(pAcNo, 53, BranchCode, strOpeningChrPattern, strPenalPattern, dblRate _
                                                            , intValueDateOut, intTrnDateOut)
            intAcTypeRate = dblRate
            currAmount = pCurInstAmt
            objWorkingDate = FetchWorkingDate(BranchCode)

            ' Any code other than 4 or 6 leaves the value input at 0. That input is used only by
            ' the AverageLive case.
            Select Case intValueDateOut
                Case 4     'by DaysLate
                    lintVValue = pintLateByDays

                Case 6          'by Amount Type given in the Account Type

                    lintVValue = pCurInstAmt
            End Select

            ' Codes 14 and 15 take the instalment amount and 16 takes the days late; any other
            ' code leaves 0. For example, a 500 instalment 12 days late, with value code 4 and
            ' transaction code 15, passes 12 and 500 to AverageLive.
            Select Case intTrnDateOut
                Case 15, 14     'Given Instalment
                    lintTrnDays = pCurInstAmt
                Case 16
                    lintTrnDays = pintLateByDays
            End Select
            lintChgBranch = BranchCode

            ' A function type not listed here returns the Decimal default of 0 without setting an
            ' error. GetError instead copies the engine's message into mvarErrorStr before
            ' returning 0.
            Select Case intFunctionRateType

                Case EnumClass.ChgCalFunction.AverageLive

                    GetRDPenalCharges = objChrCalc.TrnChgForAmtnBT(Acno, lintChgBranch, strPenalPattern, 53, lintVValue, lintTrnDays _
                                                            , objWorkingDate, dblRate)
                Case EnumClass.ChgCalFunction.AverageStat

                    GetRDPenalCharges = objChrCalc.TrnChgForAmtTypeOnly(pAcNo, lintChgBranch, strPenalPattern, 53, lintTrnDays _
                                                            , objWorkingDate, dblRate)
                Case EnumClass.ChgCalFunction.AnyDrOD
                    GetRDPenalCharges = objChrCalc.TrnChgForBaseTypeOnly(Acno, lintChgBranch, strPenalPattern, 53, lintTrnDays _
                                                            , objWorkingDate, dblRate)

                Case EnumClass.ChgCalFunction.Flat
                    GetRDPenalCharges = objChrCalc.TrnChgForFlat(Acno, lintChgBranch, strPenalPattern, 53 _
                                                             , objWorkingDate, dblRate, 0, "", "")
                Case EnumClass.ChgCalFunction.GetError
                    mvarErrorStr = objChrCalc.ErrorStr
                    Return 0

            End Select
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRDPenalCharges", g_modName)
        Finally
            objChrCalc = Nothing
            objBrGredephr = Nothing
            objBrMaster = Nothing
        End Try
    End Function

    'For Flexi Rate changes
    Public Function GetAcTypeNoOfDays(ByVal pFldName As Short, ByVal pCurrencyCode As String) As Object
        ' Returns the scheme's NoofAutomaticRenewal for the given currency, or 0 when that value
        ' is DBNull. It also returns 0 when pFldName is anything other than 1 or no account type
        ' matches the scheme and currency.
        Dim objAcType As bAccountType
        Try
            objAcType = New bAccountType
            With objAcType
                If .GetRecord(Scheme, pCurrencyCode) Then
                    If pFldName = 1 Then
                        Return IIf(IsDBNull(.NoofAutomaticRenewal) = True, 0, .NoofAutomaticRenewal)
                    Else
                        Return 0
                    End If
                Else
                    Return 0
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcTypeNoOfDays", g_modName)
        Finally
            objAcType = Nothing
        End Try

    End Function

End Class
