' Posts interest-application vouchers for one account type during an interest run, working over
' the account rows in rsAcMst with settings read from drAcType and dr. Each posting fills the
' shared vnDT fields (amount, debit or credit, particular, account, transaction type, branch,
' voucher type) and then calls sSaveDailyTrn, so a field not set for a voucher keeps the value
' from the previous one. fApplyAccumCr posts credit interest for accounts marked 1. fApplyInd7
' posts debit and penal interest, optionally settling part of it from credit turnover first.
' fApplyInd7Cr only adds up credit interest for accounts marked 2. Branch totals build up in
' vnBrNormalCr, vnBrInd7, vnBrInd7NPA, vnBrInd7Penal and vnBrInd7Cr.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.DBCommon
Imports Solroza.Banking.CBS.DBProcess

Partial Public Class bIntApply
    Inherits BusinessCommon

    ''' <summary>
    ''' Posts one credit voucher per account whose credit interest indicator is 1 and whose accrued
    ''' CrInterest is positive, and adds the rounded amounts to vnBrNormalCr.
    ''' </summary>
    Private Function fApplyAccumCr()
        Try

            Dim rsAc As DataView
            ' DefaultView is the table's own shared view, so this RowFilter stays on it after the
            ' method returns until another filter replaces it. isnull() treats a missing indicator
            ' or interest as 0, which leaves those rows out.
            rsAc = rsAcMst.DefaultView
            rsAc.RowFilter = " isnull(InterestIndCr,0) = 1 and isnull(CrInterest,0) > 0 "

            Dim mCompoundInd As Short
            Dim mCompoundVal As Decimal
            Dim mRoundOff As Integer
            Dim i As Integer
            For i = 0 To rsAc.Count - 1
                mCompoundInd = IIf(IsDBNull(rsAc.Item(i).Item("InterestIndCr")), 0, rsAc.Item(i).Item("InterestIndCr"))
                mCompoundVal = IIf(IsDBNull(rsAc.Item(i).Item("CrInterest")), 0, rsAc.Item(i).Item("CrInterest"))
                ' Repeats the row filter's test in code, on the null-safe values read just above.
                If mCompoundInd = 1 And mCompoundVal > 0 Then
                    vnDTAmount = rsAc.Item(i).Item("CrInterest")
                    ' The round-off setting comes from dr and is read again for each row. A null
                    ' setting is passed to RoundOff as 0.
                    mRoundOff = IIf(IsDBNull(dr.Item("CreditInterestRoundOff")), 0, dr.Item("CreditInterestRoundOff"))
                    vnDTAmount = RoundOff(vnDTAmount, mRoundOff)
                    ' The rounded amount, not the raw CrInterest, goes into the branch total, so
                    ' the total matches the vouchers saved.
                    vnBrNormalCr += vnDTAmount
                    vnDTCrDr = EnumClass.TransactionNatureEnum.Credit
                    vsDTParticular = "Accumulated Cr. Int. "
                    vnDTAcNo = rsAc.Item(i).Item("AcNo")
                    vnDTTrnType = EnumClass.AccountTrnTypeEnum.Accumulated
                    vnDTBrCode = rsAc.Item(i).Item("BranchCode")
                    vnDTVchType = EnumClass.VoucherTypeEnum.InterestAccrued
                    sSaveDailyTrn()
                End If
            Next
        Catch ex As Exception
            ' Any failure is rethrown through LANVOVEXError with the method name and g_modName.
            ' Vouchers already saved for earlier rows are not reversed here.
            Throw LANVOVEXError(ex, "fApplyAccumCr", g_modName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Applies debit and penal interest to every row of rsAcMst. It edits DrInterest, PenalInterest
    ''' and the applied-amount columns in place and posts the vouchers through sSaveDailyTrn.
    ''' </summary>
    Private Function fApplyInd7()
        Dim npTurnOver As Decimal
        Dim mRoundOff As Integer
        Dim darac As Boolean
        Dim darac2 As Boolean
        Dim applyintattrn As Byte
        Dim mIntGenForPayRecVchr As Byte
        Dim oldodint As Byte
        Try

            Dim mBankNature As EnumClass.BankNatureEnum
            mBankNature = GetBankNature()
            ' darac turns on settling interest from credit turnover. darac2 keeps the account-type
            ' setting so it can be restored on each row after an NPA override.
            darac = IIf(Val(drAcType("CheckTurnOverForDrIntCalc").ToString) = 1, True, False)
            darac2 = darac

            ' These three flags make up the suppression test repeated before each save. When the
            ' bank is PACs or odintondeposit is 1, and both AppIntAtTran and GenerateInt7RecPayVch
            ' are 1, no voucher is saved. Totals and row edits still happen.
            applyintattrn = IIf(IsDBNull(drAcType("AppIntAtTran")), 0, drAcType("AppIntAtTran"))
            mIntGenForPayRecVchr = IIf(IsDBNull(drAcType("GenerateInt7RecPayVch")), 0, drAcType("GenerateInt7RecPayVch"))
            oldodint = IIf(IsDBNull(drAcType("odintondeposit")), 0, drAcType("odintondeposit"))
            Dim mPenalStatus As Short
            For Each drAcMst In rsAcMst.Rows
                Dim tStr As String = " Apply For : " & drAcMst("AcNo") & " - " & drAcMst("Name").ToString.Trim _
                                    & " Currency : " & IIf(IsDBNull(drAcMst("CurrencyCode")), "", drAcMst("CurrencyCode"))
                RaiseEvent InfoMsg(tStr)
                ' An NPA code above 4 turns off the turnover settlement for this row only. Any
                ' other code restores the account-type setting.
                If Val(drAcMst("npacode").ToString) > 4 Then
                    darac = False
                Else
                    darac = darac2
                End If
                'Get Penal Status
                mPenalStatus = IIf(IsDBNull(drAcMst("InterestIndDr")), 0, drAcMst("InterestIndDr"))

                Dim ileftprematureint As Decimal
                ' For cooperative-bank rows of Basetype 4 with the turnover check on, or for
                ' premature-compounded account types with an NPA code below 2, Old7Int replaces
                ' DrInterest for the rest of this iteration. The original value is kept in
                ' ileftprematureint and written back at the end of the loop body.
                If (mBankNature = EnumClass.BankNatureEnum.CoOperativeBank And drAcMst("Basetype") = 4 And darac) Or
                  (Val(drAcType("prematurecompounded") & "") = 1 And Val(drAcMst("npacode").ToString) < 2) Then
                    ileftprematureint = Val(drAcMst("DrInterest") & "")
                    mPendingIntforInd7 = Val(drAcMst("Old7Int") & "")
                    drAcMst("DrInterest") = mPendingIntforInd7
                End If

                Dim mDrInt As Decimal
                Dim mPnlInt As Decimal
                Dim mGstAccount As Short
                mDrInt = IIf(IsDBNull(drAcMst("DrInterest")), 0, drAcMst("DrInterest"))
                mPnlInt = IIf(IsDBNull(drAcMst("PenalInterest")), 0, drAcMst("PenalInterest"))
                ' PenalOnNPA chooses between one combined debit-plus-penal voucher (0) and
                ' separate debit and penal vouchers (any other value).
                mGstAccount = IIf(IsDBNull(drAcMst("PenalonNPA")), 0, drAcMst("PenalOnNPA"))
                ' Interest is applied when the penal status is 2, or when the pending Old7Int is
                ' nonzero on a cooperative Basetype 4 row with the turnover check on, or when the
                ' account type is premature-compounded. In every case the row must also carry some
                ' debit or penal interest. VB And/Or do not short-circuit, so every operand is
                ' evaluated.
                If (mPenalStatus = 2 Or ((mPendingIntforInd7 <> 0 And (mBankNature = EnumClass.BankNatureEnum.CoOperativeBank And drAcMst("Basetype") = 4 And darac)) Or
                    (Val(drAcType("prematurecompounded") & "") = 1))) And (mDrInt > 0 Or mPnlInt > 0) Then
                    If mBankNature = EnumClass.BankNatureEnum.CoOperativeBank Then
                        ' Net credit turnover is computed only for cooperative banks. For other
                        ' banks npTurnOver keeps whatever value it already held.
                        npTurnOver = Val(drAcMst("CrTurnOver").ToString) - Val(drAcMst("DrTurnOver").ToString)
                    End If
                    Dim vnDrapprecamt As Decimal
                    ' Debit interest is settled from turnover first. Example: CrTurnOver 1500 and
                    ' DrTurnOver 500 give 1000. DrInterest 1200 applies 1000 and leaves 200 in the
                    ' row, while DrInterest 800 applies all 800 and leaves 0.
                    If darac And npTurnOver > 0 And drAcMst("Basetype") = 5 Then ''''added 21/08/2008 for od account interest apply
                        If Val(drAcMst("DrInterest").ToString) > npTurnOver Then
                            vnDrapprecamt = npTurnOver
                            drAcMst("DrInterest") = drAcMst("DrInterest") - npTurnOver
                        Else
                            vnDrapprecamt = Val(drAcMst("DrInterest").ToString)
                            drAcMst("DrInterest") = 0
                        End If
                        ' mDrInt is refreshed so the later separate debit voucher covers only the
                        ' remainder, and is skipped if turnover covered it all.
                        mDrInt = IIf(IsDBNull(drAcMst("DrInterest")), 0, drAcMst("DrInterest"))

                        vnDTAmount = vnDrapprecamt
                        mRoundOff = IIf(IsDBNull(dr.Item("DebitInterestRoundOff")), 0, dr.Item("DebitInterestRoundOff"))
                        vnDTAmount = RoundOff(vnDTAmount, mRoundOff)
                        If mBankNature = EnumClass.BankNatureEnum.CoOperativeBank Then
                            drAcMst("DrAppliedAmt") = vnDTAmount
                        End If
                        vnDTCrDr = EnumClass.TransactionNatureEnum.Debit
                        vsDTParticular = "Normal Dr. Interest Apply Voucher"
                        vnDTAcNo = drAcMst("AcNo")
                        vnDTTrnType = EnumClass.AccountTrnTypeEnum.Accumulated
                        vnDTBrCode = drAcMst("BranchCode")
                        vnDTVchType = EnumClass.VoucherTypeEnum.RecordedInt

                        ' Debit leg of the turnover settlement on the account itself.
                        If (mBankNature = EnumClass.BankNatureEnum.PACs Or oldodint = 1) And (applyintattrn = 1) And (mIntGenForPayRecVchr = 1) Then
                        Else
                            sSaveDailyTrn()
                        End If


                        ' Credit leg to the account type's interest-received account. Amount and
                        ' particular carry over from the debit leg because they are not set again.
                        ' Cooperative banks get only the debit leg and record the amount in
                        ' DrAppliedAmt instead.
                        vnDTCrDr = EnumClass.TransactionNatureEnum.Credit
                        vnDTAcNo = drAcType("InterestReceivedAccount")
                        vnDTTrnType = EnumClass.AccountTrnTypeEnum.Accumulated
                        vnDTBrCode = drAcMst("BranchCode")
                        vnDTVchType = EnumClass.VoucherTypesEnum.PaymentVoucher 'Payment
                        If (mBankNature = EnumClass.BankNatureEnum.PACs Or oldodint = 1) And (applyintattrn = 1) And (mIntGenForPayRecVchr = 1) Then
                            ' Under the suppression test, control jumps straight to the
                            ' application step, so neither leg is saved.
                            GoTo skippingmsg
                        End If


                        If mBankNature <> EnumClass.BankNatureEnum.CoOperativeBank Then

                            sSaveDailyTrn()

                        End If
                    End If
' Reached after the turnover block or through the GoTo. The row values read below are what remain
' after any turnover settlement.
skippingmsg:
                    If mGstAccount = 0 Then
                        ' Combined amount, e.g. 200 left from the example above plus 50 penal
                        ' gives 250 before rounding.
                        vnDTAmount = IIf(IsDBNull(drAcMst("DrInterest")), 0, drAcMst("DrInterest")) + _
                                           IIf(IsDBNull(drAcMst("PenalInterest")), 0, drAcMst("PenalInterest"))
                        mRoundOff = IIf(IsDBNull(dr.Item("DebitInterestRoundOff")), 0, dr.Item("DebitInterestRoundOff"))

                        vnDTAmount = RoundOff(vnDTAmount, mRoundOff)
                        ' At cooperative banks an NPA code above 1 sends the amount to the NPA
                        ' total. Everything else goes to vnBrInd7, with the particular text
                        ' depending on bank nature.
                        If Val(drAcMst("NPACode") & "") > 1 And mBankNature = EnumClass.BankNatureEnum.CoOperativeBank Then
                            vnBrInd7NPA += vnDTAmount
                            vsDTParticular = "NPA Interest"
                        Else
                            vnBrInd7 += vnDTAmount
                            vsDTParticular = "Ind7 Interest"
                            If mBankNature = EnumClass.BankNatureEnum.CoOperativeBank Then vsDTParticular = "OD Interest"
                        End If
                        vnDTCrDr = EnumClass.TransactionNatureEnum.Debit
                        vnDTAcNo = drAcMst("AcNo")
                        vnDTTrnType = EnumClass.AccountTrnTypeEnum.Interest
                        vnDTBrCode = drAcMst("BranchCode")
                        vnDTVchType = 1012

                        If drAcMst("BaseType") = EnumClass.BaseTypeEnum.InterBankLoan Then
                        End If

                        If (mBankNature = EnumClass.BankNatureEnum.PACs Or oldodint = 1) And (applyintattrn = 1) And (mIntGenForPayRecVchr = 1) Then
                        Else
                            sSaveDailyTrn()
                        End If

                        ' For NonCoopBank or bank nature value 14, the loan's applied-interest
                        ' amount is updated with the account and rounded amount just set, dated
                        ' ApplyDate. This runs even when the voucher save was suppressed.
                        If mBankNature = EnumClass.BankNatureEnum.NonCoopBank Or mBankNature = CType(14, EnumClass.BankNatureEnum) Then
                            UpdateLoanIntApplyAmt(vnDTAcNo, vnDTAmount, ApplyDate)
                        End If
                    Else
                        ' Separate debit voucher for whatever DrInterest remains after the
                        ' turnover settlement.
                        If (mDrInt > 0) Then
                            vnDTAmount = IIf(IsDBNull(drAcMst("DrInterest")), 0, drAcMst("DrInterest"))
                            mRoundOff = IIf(IsDBNull(dr.Item("DebitInterestRoundOff")), 0, dr.Item("DebitInterestRoundOff"))
                            vnDTAmount = RoundOff(vnDTAmount, mRoundOff)
                            If Val(drAcMst("NPACode") & "") > 1 And mBankNature = EnumClass.BankNatureEnum.CoOperativeBank Then
                                vnBrInd7NPA += vnDTAmount
                                vsDTParticular = "NPA Interest"
                            Else
                                vnBrInd7 += vnDTAmount
                                vsDTParticular = "Ind7 Interest"
                                If mBankNature = EnumClass.BankNatureEnum.CoOperativeBank Then vsDTParticular = "OD Interest"
                            End If
                            vnDTCrDr = EnumClass.TransactionNatureEnum.Debit
                            vnDTAcNo = drAcMst("AcNo")
                            vnDTTrnType = EnumClass.AccountTrnTypeEnum.Interest
                            vnDTBrCode = drAcMst("BranchCode")
                            vnDTVchType = 1012

                            If drAcMst("BaseType") = EnumClass.BaseTypeEnum.InterBankLoan Then
                            End If

                            If (mBankNature = EnumClass.BankNatureEnum.PACs Or oldodint = 1) And (applyintattrn = 1) And (mIntGenForPayRecVchr = 1) Then
                            Else
                                sSaveDailyTrn()
                            End If
                        End If

                        If (mPnlInt > 0) Then
                            ' Penal interest is settled from the turnover left after the debit
                            ' settlement. Example: turnover 1000 with 800 applied to DrInterest
                            ' leaves 200. PenalInterest 300 then applies 200 and leaves 100 in the
                            ' row. vnDrapprecamt is reused to hold the penal amount applied.
                            If darac And (npTurnOver - vnDrapprecamt) > 0 And drAcMst("Basetype") = 5 Then
                                vnDTTrnType = EnumClass.AccountTrnTypeEnum.Accumulated
                                If Val(drAcMst("PenalInterest").ToString) > npTurnOver - vnDrapprecamt Then
                                    vnDrapprecamt = npTurnOver - vnDrapprecamt
                                    drAcMst("PenalInterest") = drAcMst("PenalInterest") - vnDrapprecamt
                                Else
                                    vnDrapprecamt = Val(drAcMst("PenalInterest").ToString)
                                    drAcMst("PenalInterest") = 0
                                End If
                                ' Uses whichever round-off value mRoundOff last received.
                                vnDTAmount = RoundOff(vnDrapprecamt, mRoundOff)
                                If mBankNature = EnumClass.BankNatureEnum.CoOperativeBank Then
                                    drAcMst("PnlAppliedAmt") = vnDTAmount
                                End If
                                vsDTParticular = "Penal Interest Voucher"
                                vnDTCrDr = EnumClass.TransactionNatureEnum.Debit
                                vnDTAcNo = drAcMst("AcNo")
                                ' vnDTBrCode is not set here, so it keeps the branch code from the
                                ' last voucher.
                                vnDTVchType = EnumClass.VoucherTypesEnum.PaymentVoucher

                                If (mBankNature = EnumClass.BankNatureEnum.PACs Or oldodint = 1) And (applyintattrn = 1) And (mIntGenForPayRecVchr = 1) Then
                                Else
                                    sSaveDailyTrn()
                                End If

                                vnDTCrDr = EnumClass.TransactionNatureEnum.Credit
                                ' Credit leg to the penal-interest account, saved only for
                                ' non-cooperative banks. The transaction type stays Accumulated
                                ' from the start of this block.
                                vnDTAcNo = drAcType("PenalInterestAccount")
                                vnDTVchType = EnumClass.VoucherTypesEnum.PaymentVoucher 'Payment


                                If (mBankNature = EnumClass.BankNatureEnum.PACs Or oldodint = 1) And (applyintattrn = 1) And (mIntGenForPayRecVchr = 1) Then
                                    GoTo skippingmsgagain
                                End If

                                If mBankNature <> EnumClass.BankNatureEnum.CoOperativeBank Then

                                    sSaveDailyTrn()
                                End If
                            End If
' Reached after the penal turnover block or through the GoTo. Posts what remains of PenalInterest
' as an interest-type debit and adds it to vnBrInd7Penal.
skippingmsgagain:           vnDTAmount = IIf(IsDBNull(drAcMst("PenalInterest")), 0, drAcMst("PenalInterest"))
                            mRoundOff = IIf(IsDBNull(dr.Item("DebitInterestRoundOff")), 0, dr.Item("DebitInterestRoundOff"))
                            vnDTAmount = RoundOff(vnDTAmount, mRoundOff)
                            vnBrInd7Penal += vnDTAmount
                            vnDTCrDr = EnumClass.TransactionNatureEnum.Debit
                            vsDTParticular = "Penal Ind7 Interest"
                            If mBankNature = EnumClass.BankNatureEnum.CoOperativeBank Then vsDTParticular = "Extra Interest"
                            vnDTAcNo = drAcMst("AcNo")
                            vnDTTrnType = EnumClass.AccountTrnTypeEnum.Interest
                            vnDTBrCode = drAcMst("BranchCode")
                            vnDTVchType = 1012

                            If drAcMst("BaseType") = EnumClass.BaseTypeEnum.InterBankLoan Then
                            End If

                            If (mBankNature = EnumClass.BankNatureEnum.PACs Or oldodint = 1) And (applyintattrn = 1) And (mIntGenForPayRecVchr = 1) Then
                            Else
                                sSaveDailyTrn()
                            End If
                        End If

                    End If

                End If


                ' Same test as at the top of the loop, so the row gets back the DrInterest saved
                ' there. Any turnover deduction made to DrInterest in between is overwritten.
                If (mBankNature = EnumClass.BankNatureEnum.CoOperativeBank And drAcMst("Basetype") = 4 And darac) Or
                  (Val(drAcType("prematurecompounded") & "") = 1 And Val(drAcMst("npacode").ToString) < 2) Then


                    drAcMst("DrInterest") = ileftprematureint

                End If


            Next
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fApplyInd7", g_modName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Only adds up the rounded credit interest of accounts whose indicator is 2 into vnBrInd7Cr.
    ''' No voucher is saved here.
    ''' </summary>
    Private Function fApplyInd7Cr()
        Dim rsAc As DataView
        Dim mCompoundInd As Short
        Dim mCompoundVal As Decimal
        Dim mRoundOff As Integer
        Dim i As Integer
        Try

            rsAc = rsAcMst.DefaultView
            ' Replaces any earlier filter on the shared DefaultView, including the one
            ' fApplyAccumCr sets, and remains after return.
            rsAc.RowFilter = " isnull(InterestIndCr,0) = 2 and isnull(CrInterest,0) > 0 "

            mCompoundInd = 0
            mCompoundVal = 0
            For i = 0 To rsAc.Count - 1
                mCompoundInd = IIf(IsDBNull(rsAc.Item(i).Item("InterestIndCr")), 0, rsAc.Item(i).Item("InterestIndCr"))
                mCompoundVal = IIf(IsDBNull(rsAc.Item(i).Item("CrInterest")), 0, rsAc.Item(i).Item("CrInterest"))
                If mCompoundInd = 2 And mCompoundVal > 0 Then
                    mRoundOff = IIf(IsDBNull(dr.Item("CreditInterestRoundOff")), 0, dr.Item("CreditInterestRoundOff"))
                    ' Each qualifying row adds its CrInterest, rounded with the branch credit
                    ' setting, to the branch total.
                    vnBrInd7Cr += RoundOff(mCompoundVal, mRoundOff)

                End If
            Next
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fApplyInd7cr", g_modName)
        Finally
        End Try
    End Function

End Class
