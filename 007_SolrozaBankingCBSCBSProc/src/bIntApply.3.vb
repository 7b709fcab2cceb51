' Posts debit interest for loan-type accounts during interest application, working row by row over
' the account master table held in the class field rsAcMst. DebitLoanIntCalFromDayBegin first
' loads the loan account-type and account-type-by-branch parameter tables into shared fields.
' fApplyNormalDr then caps, rounds and floors each account's debit interest and stages it in the
' vnDT fields before each sSaveDailyTrn call. When the account's interest start date lies after
' ApplyDate, it records the interest for amortisation instead. fApplyNormalAgCl posts
' against-clearing interest for accounts whose debit-interest indicator is null or 0. Both posting
' methods add into branch totals and decTodAmount, and neither sets drAcType or dr, so those
' fields must already point at the right rows.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports iCBSData
Imports Solroza.Banking.CBS.HelperClasses
Imports Solroza.Banking.CBS.HelperClasses.Transactions.Transaction
Imports Functions
Imports System.Data
Imports System.Windows.Forms
Partial Public Class bIntApply
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns True whenever no exception occurs, even when the data call yields Nothing; in that
    ''' case rsAcTypeBr and rsAcType keep whatever they held before. Any failure is wrapped by
    ''' LANVOVEXError under the name in cFunName and rethrown.
    ''' </summary>
    Public Function DebitLoanIntCalFromDayBegin() As Boolean
        Const cFunName As String = "fBrAcTypeWise"
        Dim setToPass As DataSet
        Dim mstrErrMsg As String = ""
        Try
            objDInt = New CBSData.dIntCalc
            ' objDInt is replaced with a fresh instance on every call. A table name below that is
            ' absent from the returned DataSet leaves its field set to Nothing.
            setToPass = objDInt.gDataSetForActypeAndAcTypeBrParameter(EnumClass.BaseTypeEnum.LoanAccounts)
            If Not setToPass Is Nothing Then
                rsAcTypeBr = setToPass.Tables("AccountTypeBrParam")
                rsAcType = setToPass.Tables("AccountType")
            End If
            Return True

        Catch excp As Exception
            Throw LANVOVEXError(excp, cFunName, g_modName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Walks every row of rsAcMst, first capping the debit interest for some accounts against the
    ''' limit figure from GetTotalDP. Each row is then either posted through sSaveDailyTrn, or
    ''' recorded for amortisation when IntCalcStDate is later than ApplyDate. Against-borrow account
    ''' types also get mirrored transfer postings. It writes DrInterest, PenalInterest, Old7Int and
    ''' DrAppliedAmt back into rsAcMst, so later readers of those columns see the adjusted values.
    ''' With mIncludePenal set to 1, penal interest can be folded into the charge.
    ''' </summary>
    Private Function fApplyNormalDr(Optional ByVal mIncludePenal As Short = 0)
        Const cFunName As String = "fApplyNormalDr"
        Dim mIsTurnOverCheck As Boolean
        Dim curActInt As Decimal
        Dim curActPenalInt As Decimal
        Dim curMaxIndInt As Decimal
        Dim curOverLimitInt As Decimal
        Dim objAmortiseIntChg As New bAmortiseIntChg
        Dim pIntIndPA As Decimal
        Dim bPndSchInt As Decimal
        Dim roundOffVal As Integer
        Dim strChargeAcName As String
        Dim mintInterestIndPenal As Short
        Dim mintInterestIndDr As Short
        Dim blnIntCalcFromDateIsGreater As Boolean
        Dim curApplyInt As Decimal
        Dim curApplyPenalInt As Decimal
        Dim enmBankNature As EnumClass.BankNatureEnum
        Try

            enmBankNature = GetBankNature
            With rsAcMst
                For Each drAcMst In rsAcMst.Rows
                    ' Yields to the Windows message loop for each row so a calling form stays
                    ' responsive during long runs.
                    System.Windows.Forms.Application.DoEvents() : System.Windows.Forms.Application.DoEvents() : System.Windows.Forms.Application.DoEvents()

                    ' drAcType is not moved inside this loop, so the flag comes from whatever
                    ' account-type row the field already holds.
                    mIsTurnOverCheck = IIf(Val(drAcType("CheckTurnOverForDrIntCalc").ToString) = 1, True, False)
                    ' These accounts are co-operative bank, base type 4, with the turnover check
                    ' on and npacode at most 4. Penal interest is merged into DrInterest and
                    ' cleared. The total is then capped so that the over-limit amount plus
                    ' interest does not pass the GetTotalDP figure, and any excess goes to
                    ' Old7Int.
                    If (enmBankNature = EnumClass.BankNatureEnum.CoOperativeBank) And (drAcMst("BaseType") = 4) And (mIsTurnOverCheck = True) And Val(drAcMst("npacode").ToString) <= 4 Then
                        curMaxIndInt = 0 : curActInt = 0 : mPendingIntforInd7 = 0 : curOverLimitInt = 0
                        curMaxIndInt = GetTotalDP(drAcMst("AcNo"), curOverLimitInt)
                        curActInt = IIf(IsDBNull(drAcMst("DrInterest")), 0, drAcMst("DrInterest"))
                        curActPenalInt = IIf(IsDBNull(drAcMst("PenalInterest")), 0, drAcMst("PenalInterest"))
                        curActInt = curActInt + curActPenalInt
                        drAcMst("PenalInterest") = 0
                        If curActInt <> 0 Then
                            drAcMst("DrInterest") = curActInt
                            If Math.Abs(curOverLimitInt) + Math.Abs(curActInt) > curMaxIndInt Then
                                mPendingIntforInd7 = curActInt
                                ' Example: curMaxIndInt 1000, curOverLimitInt 700 and interest 500
                                ' give 1000-700-500 = -200. The ElseIf then charges the headroom
                                ' of 300 and carries 500-300 = 200 into Old7Int.
                                curActInt = curMaxIndInt - Math.Abs(curOverLimitInt) - Math.Abs(curActInt)
                                If curActInt > 0 Then
                                    drAcMst("DrInterest") = curActInt
                                    mPendingIntforInd7 = mPendingIntforInd7 - curActInt
                                    drAcMst("Old7Int") = mPendingIntforInd7
                                ElseIf ((curActInt) < 0 And (curMaxIndInt - Math.Abs(curOverLimitInt)) > 0) Then
                                    curActInt = curMaxIndInt - Math.Abs(curOverLimitInt)
                                    drAcMst("DrInterest") = curMaxIndInt - Math.Abs(curOverLimitInt)
                                    mPendingIntforInd7 = mPendingIntforInd7 - curActInt
                                    drAcMst("Old7Int") = mPendingIntforInd7
                                Else
                                    drAcMst("DrInterest") = 0
                                    drAcMst("Old7Int") = mPendingIntforInd7
                                End If
                            End If
                        End If

                    ElseIf (Val(drAcType("prematurecompounded") & "") = 1) And (Val(drAcMst("npacode").ToString) < 2) And (GetBankNature = EnumClass.BankNatureEnum.bsJodhpurBank = False) Then
                        curMaxIndInt = 0 : curActInt = 0 : mPendingIntforInd7 = 0 : curOverLimitInt = 0
                        curMaxIndInt = GetTotalDP(drAcMst("AcNo"), curOverLimitInt)
                        curActInt = IIf(IsDBNull(drAcMst("DrInterest")), 0, drAcMst("DrInterest"))
                        curActPenalInt = IIf(IsDBNull(drAcMst("PenalInterest")), 0, drAcMst("PenalInterest"))
                        If curActInt <> 0 Then
                            If Math.Abs(curOverLimitInt) + Math.Abs(curActInt) > curMaxIndInt Then
                                mPendingIntforInd7 = curActInt
                                curActInt = curMaxIndInt - Math.Abs(curOverLimitInt) - Math.Abs(curActInt)
                                If curActInt > 0 Then
                                    drAcMst("DrInterest") = curActInt
                                    mPendingIntforInd7 = mPendingIntforInd7 - curActInt
                                    drAcMst("Old7Int") = mPendingIntforInd7
                                ElseIf ((curActInt) < 0 And (curMaxIndInt - Math.Abs(curOverLimitInt)) > 0) Then
                                    curActInt = curMaxIndInt - Math.Abs(curOverLimitInt)
                                    drAcMst("DrInterest") = curMaxIndInt - Math.Abs(curOverLimitInt)
                                    mPendingIntforInd7 = mPendingIntforInd7 - curActInt
                                    drAcMst("Old7Int") = mPendingIntforInd7
                                Else
                                    drAcMst("DrInterest") = 0
                                    drAcMst("Old7Int") = mPendingIntforInd7
                                End If
                            End If
                        End If
                    End If

                    ' These values are read after any capping above, so curApplyInt is the
                    ' possibly reduced DrInterest.
                    curApplyInt = IIf(IsDBNull(drAcMst("DrInterest")), 0, drAcMst("DrInterest"))
                    curApplyPenalInt = IIf(IsDBNull(drAcMst("PenalInterest")), 0, drAcMst("PenalInterest"))
                    bPndSchInt = IIf(IsDBNull(drAcMst("AccumulatedInt")), 0, drAcMst("AccumulatedInt"))
                    mintInterestIndDr = IIf(IsDBNull(drAcMst("InterestIndDr")), 0, drAcMst("InterestIndDr"))
                    mintInterestIndPenal = IIf(IsDBNull(drAcMst("InterestIndPenal")), 0, drAcMst("InterestIndPenal"))

                    strChargeAcName = drAcMst("AcNo") & " - " & drAcMst("Name").ToString.Trim & " Currency : " & IIf(IsDBNull(drAcMst("CurrencyCode")), "", drAcMst("CurrencyCode")) & " Dr Interest# " & curApplyInt
                    RaiseEvent InfoMsg(strChargeAcName)

                    ' dr is another shared row that this method does not set. Its
                    ' MinDebitInterestTocharge acts as a floor on each posted amount.
                    pIntIndPA = IIf(IsDBNull(dr("MinDebitInterestTocharge")), 0, dr("MinDebitInterestTocharge"))
                    blnIntCalcFromDateIsGreater = False
                    ' Only a valid date later than ApplyDate diverts the row to amortisation; a
                    ' null or non-date value lets it post normally.
                    If IsDate(drAcMst("IntCalcStDate")) = True Then
                        blnIntCalcFromDateIsGreater = False
                        If CDate(drAcMst("IntCalcStDate")) > CDate(ApplyDate) Then
                            blnIntCalcFromDateIsGreater = True
                        Else
                            blnIntCalcFromDateIsGreater = False
                        End If
                    End If

                    If blnIntCalcFromDateIsGreater = False Then
                        ' A row posts when its debit indicator is 0, or is 2 for an account
                        ' meeting one of the cap conditions with nonzero interest. It also needs
                        ' either positive debit interest, or positive penal interest with no debit
                        ' interest when mIncludePenal is 1 and mvarIsForEMIPenal is set.
                        If ((((mintInterestIndDr = 0) Or (Val(drAcType("prematurecompounded") & "") = 1 And mintInterestIndDr = 2 And Not curActInt = 0 And Val(drAcMst("npacode").ToString) < 2)) Or ((mintInterestIndDr = 2 And Not curActInt = 0) And (GetBankNature = EnumClass.BankNatureEnum.CoOperativeBank) And (drAcMst("BaseType") = 4) And (mIsTurnOverCheck = True) And Val(drAcMst("npacode").ToString) <= 4)) And ((curApplyInt > 0) Or ((mIncludePenal = 1) And (curApplyPenalInt > 0) And (curApplyInt <= 0) And (mvarIsForEMIPenal = True)))) Then

                            ' Penal is added only when the penal indicator is 0. Example:
                            ' DrInterest 120.40 plus penal 30 gives 150.40, which is then rounded
                            ' and raised to the minimum if below it.
                            If (mIncludePenal = 1) And (mintInterestIndPenal = 0) And (curApplyPenalInt > 0) Then
                                vnDTAmount = IIf(IsDBNull(drAcMst("DrInterest")), 0, drAcMst("DrInterest")) + curApplyPenalInt
                            Else
                                vnDTAmount = IIf(IsDBNull(drAcMst("DrInterest")), 0, drAcMst("DrInterest"))
                            End If

                            roundOffVal = CDec(IIf(IsDBNull(dr("DebitInterestRoundOff")), 0, dr("DebitInterestRoundOff")))
                            vnDTAmount = RoundOff(vnDTAmount, roundOffVal)
                            If vnDTAmount < pIntIndPA Then
                                vnDTAmount = pIntIndPA
                            End If
                            ' Only this first posting counts toward vnBrNormalDr; the mirrored
                            ' entries further down add to decTodAmount only.
                            vnBrNormalDr = vnBrNormalDr + vnDTAmount

                            ' Under the ruralbankmp nature, borrower-type account types post
                            ' against Member_Deposits instead of Interest_Received. The
                            ' particulars text is the same either way.
                            If enmBankNature = EnumClass.BankNatureEnum.ruralbankmp Then
                                If (Val(drAcType("IsBorrowerType") & "") = EnumClass.YesNoEnum.Yes) Then
                                    vnDTCrDr = EnumClass.CRDR.Member_Deposits
                                    vsDTParticular = "Normal Dr. Int. "
                                Else
                                    vnDTCrDr = EnumClass.CRDR.Interest_Received
                                    vsDTParticular = "Normal Dr. Int. "
                                End If
                            Else
                                vnDTCrDr = EnumClass.CRDR.Interest_Received
                                vsDTParticular = "Normal Dr. Int. "
                            End If
                            vnDTAcNo = drAcMst("AcNo")
                            vnDTTrnType = TransactionTypeEnum.IntAppl
                            vnDTBrCode = drAcMst("BranchCode")

                            vnDTVchType = EnumClass.VoucherTypeEnum.DebitInterestApplied
                            ' Loan base-type accounts override the voucher type chosen just above.
                            If drAcMst("BaseType") = EnumClass.BaseTypeEnum.LoanAccounts Then
                                vnDTVchType = EnumClass.VoucherTypeEnum.VOSHGDepositInt
                            End If
                            If enmBankNature = EnumClass.BankNatureEnum.CoOperativeBank Then
                                ' DrAppliedAmt keeps the final rounded and floored amount, not the
                                ' raw DrInterest.
                                drAcMst("DrAppliedAmt") = vnDTAmount
                            End If
                            decTodAmount = decTodAmount + vnDTAmount
                            ' sSaveDailyTrn takes no arguments, and every vnDT field is assigned
                            ' before each call to it in this method.
                            sSaveDailyTrn()

                            ' An extra transaction is generated toward the account type's
                            ' interest-paid account only for ruralbankmp, against-borrow types and
                            ' a nonzero account number.
                            If ((enmBankNature = EnumClass.BankNatureEnum.ruralbankmp) And (blnIsActypeAgainstBorrow = True) And ((Val(drAcType("interestpaidaccount") & "")) <> 0)) Then
                                GenerateCFATransactionForInt(drAcMst("AcNo"), Val(drAcType("interestpaidaccount") & ""), vnDTAmount, vsDTParticular, vnDTCrDr)
                            End If
                            ' Against-borrow types with a service-charge account get a pair of
                            ' transfer entries. Each entry recomputes the amount exactly as above,
                            ' debiting the loan account and crediting drservicechgacno.
                            ' decTodAmount therefore grows by the amount three times for such a
                            ' row.
                            If (blnIsActypeAgainstBorrow = True) AndAlso ((drAcMst("drservicechgacno")) > 0) Then
                                If (mIncludePenal = 1) And (mintInterestIndPenal = 0) And (curApplyPenalInt > 0) Then
                                    vnDTAmount = IIf(IsDBNull(drAcMst("DrInterest")), 0, drAcMst("DrInterest")) + curApplyPenalInt
                                Else
                                    vnDTAmount = IIf(IsDBNull(drAcMst("DrInterest")), 0, drAcMst("DrInterest"))
                                End If
                                roundOffVal = CDec(IIf(IsDBNull(dr("DebitInterestRoundOff")), 0, dr("DebitInterestRoundOff")))
                                vnDTAmount = RoundOff(vnDTAmount, roundOffVal)
                                If vnDTAmount < pIntIndPA Then
                                    vnDTAmount = pIntIndPA
                                End If
                                vnDTCrDr = EnumClass.CRDR.Member_Deposits
                                vsDTParticular = "Normal Dr. Int. Debited From Ref Account"
                                vnDTAcNo = drAcMst("AcNo")
                                vnDTTrnType = GetTransType.Transfer_to_Applied_Accounts
                                vnDTBrCode = drAcMst("BranchCode")
                                vnDTVchType = 1
                                decTodAmount = decTodAmount + vnDTAmount
                                sSaveDailyTrn()
                                If (mIncludePenal = 1) And (mintInterestIndPenal = 0) And (curApplyPenalInt > 0) Then
                                    vnDTAmount = IIf(IsDBNull(drAcMst("DrInterest")), 0, drAcMst("DrInterest")) + curApplyPenalInt
                                Else
                                    vnDTAmount = IIf(IsDBNull(drAcMst("DrInterest")), 0, drAcMst("DrInterest"))
                                End If
                                roundOffVal = CDec(IIf(IsDBNull(dr("DebitInterestRoundOff")), 0, dr("DebitInterestRoundOff")))
                                vnDTAmount = RoundOff(vnDTAmount, roundOffVal)
                                If vnDTAmount < pIntIndPA Then
                                    vnDTAmount = pIntIndPA
                                End If
                                vnDTCrDr = EnumClass.CRDR.Interest_Received
                                vsDTParticular = "Normal Dr. Int. Credited From Ref Account"
                                vnDTAcNo = drAcMst("drservicechgacno")
                                vnDTTrnType = GetTransType.Transfer_to_Applied_Accounts
                                vnDTBrCode = drAcMst("BranchCode")
                                vnDTVchType = 1
                                decTodAmount = decTodAmount + vnDTAmount
                                sSaveDailyTrn()
                            End If

                        End If
                    Else
                        ' In this deferred case no daily transaction is posted. The full
                        ' DrInterest is recorded for amortisation up to IntCalcStDate, crediting
                        ' the account type's interest-received account, or 0 when that is null.
                        With objAmortiseIntChg

                            .TrnType = TransactionTypeEnum.IntAppl
                            .CrDr = EnumClass.CRDR.Member_Deposits
                            .TrnDate = ApplyDate
                            .RefAcNo = drAcMst("AcNo")
                            .TotalAmount = drAcMst("DrInterest")
                            .CurrentAmount = drAcMst("DrInterest")
                            .BaseGlPlAc = drAcMst("AcNo")
                            .ToGlPlAc = IIf(IsDBNull(drAcType("InterestReceivedAccount")), 0, drAcType("InterestReceivedAccount"))
                            .TillDate = drAcMst("IntCalcStDate")
                            .Particulars = " Dr. Interest - Applied on " & CStr(CDate(ApplyDate))

                            .InsertUpdateRecord((DataUpdateEnum.Insert))
                        End With
                    End If
                Next
            End With
        Catch excp As Exception
            Throw LANVOVEXError(excp, cFunName, g_modName)
        Finally
            ' The amortisation object is released on every exit path, including when an error is
            ' rethrown.
            objAmortiseIntChg = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts against-clearing interest for account rows whose debit-interest indicator is null or 0
    ''' and whose AgClgInterest is positive. Unlike fApplyNormalDr, there is no capping and no
    ''' minimum-charge floor. Each amount is rounded, added to vnBrNormalAgCl and posted with its
    ''' own sSaveDailyTrn call.
    ''' </summary>
    Private Function fApplyNormalAgCl()
        Const cFunName As String = "fApplyNormalAgCl"
        Dim rsTemp As DataView
        Dim strChargeAcName As String = ""
        Dim roundOffVal As Integer
        Dim i As Integer
        Try

            rsTemp = rsAcMst.DefaultView
            ' The filter is set on the table's shared DefaultView and stays in place after the
            ' method ends, so later code using rsAcMst.DefaultView sees only these rows until the
            ' filter is reset. ISNULL makes a null indicator count as 0, while a null
            ' AgClgInterest falls outside the filter.
            rsTemp.RowFilter = " isnull(InterestIndDr,0) = 0 and isnull(AgClgInterest,0) > 0 "

            For i = 0 To rsTemp.Count - 1
                vnDTAmount = rsTemp(i)("AgClgInterest")
                roundOffVal = CDec(IIf(IsDBNull(dr("DebitInterestRoundOff")), 0, dr("DebitInterestRoundOff")))
                ' DebitInterestRoundOff gives the number of decimal places, and a null setting
                ' rounds to whole units. Math.Round rounds halves to even by default, so 12.125 to
                ' 2 places gives 12.12.
                vnDTAmount = Math.Round(vnDTAmount, roundOffVal)
                vnBrNormalAgCl = vnBrNormalAgCl + vnDTAmount

                vnDTCrDr = EnumClass.CRDR.Interest_Received
                vsDTParticular = "Normal AgCl. Int. "
                vnDTAcNo = rsTemp(i)("AcNo")
                vnDTTrnType = TransactionTypeEnum.IntAppl
                vnDTBrCode = rsTemp(i)("BranchCode")
                ' This fixed voucher code is used for every row, unlike the enum-based choice in
                ' fApplyNormalDr.
                vnDTVchType = 1010
                strChargeAcName = rsTemp(i)("AcNo") & " - " & rsTemp(i)("Name").ToString.Trim & " Currency : " & IIf(IsDBNull(rsTemp(i)("CurrencyCode")), "", rsTemp(i)("CurrencyCode"))
                ' Reports the account before posting; unlike the debit-interest message, it
                ' carries no amount.
                RaiseEvent InfoMsg(strChargeAcName)
                sSaveDailyTrn()
            Next
        Catch excp As Exception
            Throw LANVOVEXError(excp, cFunName, g_modName)
        Finally
        End Try
    End Function

End Class
