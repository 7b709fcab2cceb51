' Builds the branch-level interest application vouchers for one account type and stores
' per-account interest rows for later effective dates. sPostAggAcEntry reads the GL account
' numbers and flags from the account-type row drAcType. It turns the accumulated branch totals
' (vnBr*) into ledger legs by filling the shared daily-transaction fields (vnDT*, vsDTParticular)
' and calling sSaveDailyTrn once per leg. Those fields are class state: a leg that does not set a
' field reuses the value left by the previous leg, so every field a leg depends on must be
' assigned before its save. sPostDataForFwdInt and sPostDataForFwdIntTotal each run three
' INSERT…SELECT statements through objdIntCalc.ExecCmd, copying debit, penal and credit interest
' rows for live accounts.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Imports System.Data.SqlClient
Partial Public Class bIntApply
    Inherits BusinessCommon
#Region "Class Level variables & Local constant"
    'Variable to store accumulated values for each br_code for posting entries
    'Variable to store daily trn values for insert query

#End Region
#Region "Methods"

    'Subroutine for generaring intApply transactions during deposit day end
    Private Sub sPostAggAcEntry()
        ' Loop counter for the fixed legs below, declared as Object, so Select Case compares boxed
        ' integers.
        Dim j As Object
        ' Starts False and is first set True in leg 1. Nothing resets it, so it stays True for
        ' every later pass, which is why leg 2 can post without setting it.
        Dim blnPosted As Boolean
        Try
            Dim lNature As EnumClass.BankNatureEnum
            Dim blnIsReceivableParty As Boolean
            ' Created lazily so that repeated calls reuse the same daily-transaction object.
            If objDailyTrans Is Nothing Then objDailyTrans = New bDailyTransactions
            ' The bank nature decides the direction code in leg 1, whether the loan
            ' apply-at-transaction branch runs, and which penal Ind 7 accounts are used.
            lNature = GetBankNature()
            Dim objLoanTypePara As New dLoanAccountTypePara

            ' Read once here and used only when choosing the account for the Ind 7 payable leg.
            blnIsReceivableParty = objLoanTypePara.IsReceivablePartyDebit(drAcType("code"), drAcType("currencycode"))

            objLoanTypePara = Nothing

            With rsAcType
                ' Every GL number falls back to 0 when the column is DBNull. A 0 account never
                ' posts, because each save is guarded by an account > 0 check. For example, a null
                ' PenalInterestAccount makes leg 4 skip even when vnBrPenal is 250.
                Dim dblIntReveivedAcno As Double = IIf(IsDBNull(drAcType("InterestReceivedAccount")), 0, drAcType("InterestReceivedAccount"))
                Dim dblPaidIntAcno As Double = IIf(IsDBNull(drAcType("InterestPaidAccount")), 0, drAcType("InterestPaidAccount"))
                Dim dblAgaisntClgAcno As Double = IIf(IsDBNull(drAcType("AgainstClgInterestAccount")), 0, drAcType("AgainstClgInterestAccount"))
                Dim dblPenalAc As Double = IIf(IsDBNull(drAcType("PenalInterestAccount")), 0, drAcType("PenalInterestAccount"))
                Dim dblTaxAcno As Double = IIf(IsDBNull(drAcType("TDSPayableGLAccount")), 0, drAcType("TDSPayableGLAccount"))
                Dim dblAccuredAcno As Double = IIf(IsDBNull(drAcType("InterestPayableAccount")), 0, drAcType("InterestPayableAccount"))
                Dim dblIndRecicAcno As Double = IIf(IsDBNull(drAcType("interestreceivableglacno")), 0, drAcType("interestreceivableglacno"))
                Dim dbPenalIntAcno As Double = IIf(IsDBNull(drAcType("PenalIntReceivableGLAcno")), 0, drAcType("PenalIntReceivableGLAcno"))
                Dim dblPenalPayAcno As Double = IIf(IsDBNull(drAcType("PenalIntPayableAccount")), 0, drAcType("PenalIntPayableAccount"))
                Dim dblIndRecicNPAAcno As Double = IIf(IsDBNull(drAcType("NPAReceivable")), 0, drAcType("NPAReceivable"))
                Dim dblIndRecicNPApayAcno As Double = IIf(IsDBNull(drAcType("NPAPayable")), 0, drAcType("NPAPayable"))
                Dim dblTDSDrAcno As Double = IIf(IsDBNull(drAcType("TaxOnDrIntGLAc")), 0, drAcType("TaxOnDrIntGLAc"))
                ' Flag columns are read as Byte with a default of 0. Only the value 1 turns the
                ' related behaviour on.
                Dim bytGenerateInt7RecPayVch As Byte = IIf(IsDBNull(drAcType("GenerateInt7RecPayVch")), 0, drAcType("GenerateInt7RecPayVch"))


                ' AppIntAtTran and odintondeposit are checked together with GenerateInt7RecPayVch
                ' further down. When all three apply, the Ind 7 receivable and payable pairs are
                ' suppressed.
                Dim bytAppIntAtTran As Byte = IIf(IsDBNull(drAcType("AppIntAtTran")), 0, drAcType("AppIntAtTran"))
                Dim bytOdIntOnDeposit As Byte = IIf(IsDBNull(drAcType("odintondeposit")), 0, drAcType("odintondeposit"))

                ' Each pass sets the account, amount, direction and narration for one branch-total
                ' leg. The transaction type is reset to 21 at the top of each pass because legs 5,
                ' 6 and 8 replace it.
                For j = 1 To 9
                    vnDTTrnType = 21
                    Select Case j
                        Case 1
                            blnPosted = True

                            ' For savings-bank natures flagged as borrower types, the
                            ' interest-received leg uses direction code 6 instead of 3. Every
                            ' other nature uses 3.
                            If lNature = EnumClass.BankNatureEnum.Saving_Bank Then
                                If Val(drAcType("IsBorrowerType") & "") = 1 Then
                                    vnDTCrDr = 6
                                Else
                                    vnDTCrDr = 3
                                End If
                            Else
                                vnDTCrDr = 3
                            End If
                            vnDTAcNo = dblIntReveivedAcno
                            vnDTAmount = vnBrNormalDr
                            vsDTParticular = "Debit Interest Received from party  For A/c Type " & drAcType("Code")
                        Case 2
                            ' For base type 2 with a non-zero banking method, the sign of
                            ' vnBrNormalCr picks the direction and the narration. The amount is
                            ' then taken as an absolute value. Example: vnBrNormalCr = -150 gives
                            ' direction 3, "Loss Recover from party" and amount 150.
                            If drAcType("basetype") = 2 And ((mvarBankingMethod <> 0)) Then
                                If vnBrNormalCr > 0 Then
                                    vnDTCrDr = 6
                                    vsDTParticular = "Profit distributed to party"
                                Else
                                    vnDTCrDr = 3
                                    vsDTParticular = "Loss Recover from party"
                                End If
                            Else
                                vnDTCrDr = 6
                                vsDTParticular = "Credit Interest Paid to party"
                            End If
                            vnDTAcNo = dblPaidIntAcno
                            vnDTAmount = Math.Abs(vnBrNormalCr)
                        Case 3
                            blnPosted = True
                            vnDTCrDr = 3
                            vnDTAcNo = dblAgaisntClgAcno
                            vnDTAmount = vnBrNormalAgCl
                            vsDTParticular = "AgCl - Debit Interest Received from party"
                        Case 4
                            blnPosted = True
                            vnDTCrDr = 3
                            vnDTAcNo = dblPenalAc
                            vnDTAmount = vnBrPenal
                            vsDTParticular = "Penal - Debit Interest Received from party"
                        Case 5
                            ' TDS leg posts with transaction type 3 instead of the default 21.
                            vnDTTrnType = 3
                            blnPosted = True
                            vnDTCrDr = 3
                            vnDTAcNo = dblTaxAcno
                            vnDTAmount = vnBrTaxAmount
                            vsDTParticular = "TDS On Credit Interset Received from party"

                        Case 6
                            blnPosted = True
                            vnDTCrDr = 3
                            ' Leg 6 posts the Ind 7 credit provision (vnBrInd7Cr) to the interest
                            ' payable account.
                            vnDTTrnType = EnumClass.TransactionTypeEnum.Debit_PayableAccount
                            vnDTAcNo = dblAccuredAcno
                            vnDTAmount = vnBrInd7Cr
                            vsDTParticular = "Provision for Ind7 Int Payable A/c"
                            If lNature = EnumClass.BankNatureEnum.Overdraft Then
                                vsDTParticular = "Provision for OD Interest Payable A/c"
                            End If
                        Case 7
                            vnDTTrnType = 21
                            blnPosted = True
                            vnDTCrDr = 3
                            vnDTAcNo = dblPaidIntAcno
                            ' Moves the accumulated amount vnBrAccum through the interest paid
                            ' account.
                            vnDTAmount = vnBrAccum
                            vsDTParticular = "Trsf to Payable A/c - Dr. Acc.Int"


                        Case 8
                            blnPosted = True
                            vnDTCrDr = 3
                            vnDTTrnType = EnumClass.TransactionTypeEnum.Trsf_From_Party_Ac
                            vnDTAcNo = dblTDSDrAcno
                            ' Tax on debit interest goes to the TaxOnDrIntGLAc account as a
                            ' transfer-from-party transaction.
                            vnDTAmount = vnBrTaxOnDrInt
                            vsDTParticular = "Trsf from Party Ac - "
                        Case 9
                            ' Leg 9 sets a zero amount, so the guard below skips it.
                            vnDTAmount = 0
                        Case 10
                            blnPosted = True
                            vnDTCrDr = 3
                            vnDTTrnType = EnumClass.TransactionTypeEnum.Debit_PayableAccount
                            vnDTAcNo = dblAccuredAcno
                            vnDTAmount = vnBrInd7Cr
                            vsDTParticular = "Trsf from Pay A/c - Cr. Acc.Int"

                    End Select

                    'Check for Existence of Acno
                    vnDTVchType = 1 '(Optional)
                    ' A leg is saved only when posting is enabled, the amount is non-zero
                    ' (negative amounts pass) and an account is configured.
                    If blnPosted And vnDTAmount <> 0 And vnDTAcNo > 0 Then
                        sSaveDailyTrn()
                    End If

                Next
                ' For loan and term-loan types with apply-at-transaction set, interest for the
                ' single account txtFromAcNo is posted using decDrIntAmount rather than the branch
                ' totals. The Ind 7 pairs are not generated in this case.
                If blnApplyAtTimeTrn And (lNature = EnumClass.BankNatureEnum.Loan Or lNature = EnumClass.BankNatureEnum.TermLoan) Then
                    ' The receivable leg is written only during day end. Outside day end, only the
                    ' income leg below is posted.
                    If blnFromDayEnd Then
                        vnDTCrDr = 6
                        vnDTTrnType = EnumClass.TransactionTypeEnum.Receipt_By_Cash
                        vnDTAcNo = dblIndRecicAcno
                        vnDTAmount = decDrIntAmount
                        ' Setting vnDTBrCode here leaves it set for any later save in this call.
                        vnDTBrCode = txtFromBr
                        vsDTParticular = "Debit Interest Rec. Debit -" & txtFromAcNo
                        sSaveDailyTrn()
                    End If
                    vnDTAcNo = dblIntReveivedAcno
                    ' bytCRDR supplies both the transaction type and the direction code of the
                    ' income leg.
                    vnDTTrnType = bytCRDR
                    vnDTAmount = decDrIntAmount
                    vsDTParticular = "Debit Interest Pl Credit -" & txtFromAcNo
                    vnDTBrCode = txtFromBr
                    vnDTCrDr = bytCRDR
                    ' The flag is raised only around this one save and is cleared straight after
                    ' it.
                    blnSysGenNotMark = True
                    sSaveDailyTrn()
                    blnSysGenNotMark = False
                    If lNature = EnumClass.BankNatureEnum.Loan Or lNature = EnumClass.BankNatureEnum.TermLoan Then
                        ' Records the applied debit interest for the account against ApplyDate.
                        UpdateLoanIntApplyAmt(txtFromAcNo, decDrIntAmount, ApplyDate)
                    End If
                Else

                    '27.02.2014
                    'PPF Interest Posting Entries from Interest Received A/c
                    If Not ((lNature = EnumClass.BankNatureEnum.PPF Or bytOdIntOnDeposit = 1) And bytAppIntAtTran = 1 And bytGenerateInt7RecPayVch = 1) Then

                        'If Interest Ind 7 required is not zero then it generates entries for Interest receivable and interest Payble
                        If dblAccuredAcno > 0 And dblIndRecicAcno > 0 And vnBrInd7 > 0 And bytGenerateInt7RecPayVch = 1 Then
                            ' Posts the Ind 7 total twice with the same amount vnBrInd7: first
                            ' with code 6 to the receivable account, then with code 3 to the
                            ' account chosen below.
                            vnDTCrDr = 6
                            vnDTTrnType = EnumClass.TransactionTypeEnum.Receipt_By_Cash
                            vnDTAcNo = dblIndRecicAcno
                            vnDTAmount = vnBrInd7
                            vsDTParticular = "Interest Ind 7 Receivable Entry"
                            If lNature = EnumClass.BankNatureEnum.Overdraft Then
                                vsDTParticular = "OD Interest Receivable Entry"
                            End If
                            sSaveDailyTrn()

                            '12.03.2015 start
                            If Not mvarIsForEMIInt And lNature = EnumClass.BankNatureEnum.Loan OrElse lNature = EnumClass.BankNatureEnum.TermLoan OrElse blnIsReceivableParty Then
                                vnDTAcNo = dblIntReveivedAcno
                            Else
                                vnDTAcNo = dblAccuredAcno
                            End If
                            '12.03.2015 end

                            vnDTCrDr = 3
                            vnDTTrnType = EnumClass.TransactionTypeEnum.Receipt_By_Cash
                            vnDTAmount = vnBrInd7
                            vsDTParticular = "Interest Ind 7 Payble Entry"
                            If lNature = EnumClass.BankNatureEnum.Overdraft Then
                                vsDTParticular = "OD Interest Payble Entry"
                            End If
                            sSaveDailyTrn()

                        End If


                        ' Same paired pattern for NPA Ind 7 interest, using the NPA receivable and
                        ' NPA payable accounts with amount vnBrInd7NPA. Both accounts must be
                        ' configured.
                        If dblIndRecicNPApayAcno > 0 And dblIndRecicNPAAcno > 0 And vnBrInd7NPA > 0 And bytGenerateInt7RecPayVch = 1 Then

                            vnDTCrDr = 6
                            vnDTTrnType = EnumClass.TransactionTypeEnum.Receipt_By_Cash
                            vnDTAcNo = dblIndRecicNPAAcno

                            vnDTAmount = vnBrInd7NPA
                            vsDTParticular = "NPA Interest Ind 7 Receivable Entry"
                            If lNature = EnumClass.BankNatureEnum.Overdraft Then
                                vsDTParticular = "NPA Interest Receivable Entry"
                            End If
                            sSaveDailyTrn()

                            vnDTAcNo = dblIndRecicNPApayAcno
                            vnDTCrDr = 3
                            vnDTTrnType = EnumClass.TransactionTypeEnum.Receipt_By_Cash
                            vnDTAmount = vnBrInd7NPA
                            vsDTParticular = "NPA Interest Ind 7 Payble Entry"
                            If lNature = EnumClass.BankNatureEnum.Overdraft Then
                                vsDTParticular = "NPA Interest Payble Entry"
                            End If
                            sSaveDailyTrn()
                        End If
                    End If
                End If

                ' Penal Ind 7 interest is posted as a pair. Overdraft types use the dedicated
                ' penal receivable and payable accounts; other natures use the ordinary receivable
                ' and payable accounts.
                If lNature = EnumClass.BankNatureEnum.Overdraft Then

                    If dbPenalIntAcno > 0 And dblPenalPayAcno > 0 And vnBrInd7Penal > 0 And bytGenerateInt7RecPayVch = 1 Then

                        vnDTCrDr = 6
                        vnDTTrnType = EnumClass.TransactionTypeEnum.Receipt_By_Cash
                        vnDTAcNo = dbPenalIntAcno
                        vnDTAmount = vnBrInd7Penal
                        vsDTParticular = "Extra Interest Receivable Entry"
                        sSaveDailyTrn()

                        vnDTCrDr = 3
                        vnDTTrnType = EnumClass.TransactionTypeEnum.Receipt_By_Cash
                        vnDTAcNo = dblPenalPayAcno
                        vnDTAmount = vnBrInd7Penal
                        vsDTParticular = "Extra Interest Payble Entry"
                        sSaveDailyTrn()
                    End If
                Else
                    ' Same condition as the guard above. It ends the routine so that PPF or
                    ' deposit-OD apply-at-transaction types post no penal Ind 7 pair.
                    If (lNature = EnumClass.BankNatureEnum.PPF Or bytOdIntOnDeposit = 1) And bytAppIntAtTran = 1 And bytGenerateInt7RecPayVch = 1 Then
                        Exit Sub
                    End If
                    If dblAccuredAcno > 0 And dblIndRecicAcno > 0 And vnBrInd7Penal > 0 And bytGenerateInt7RecPayVch = 1 Then
                        vnDTCrDr = 6
                        vnDTTrnType = EnumClass.TransactionTypeEnum.Receipt_By_Cash
                        vnDTAcNo = dblIndRecicAcno
                        vnDTAmount = vnBrInd7Penal
                        vsDTParticular = "Penal Interest Ind 7 Receivable Entry"
                        sSaveDailyTrn()

                        vnDTCrDr = 3
                        vnDTTrnType = EnumClass.TransactionTypeEnum.Receipt_By_Cash
                        vnDTAcNo = dblAccuredAcno
                        vnDTAmount = vnBrInd7Penal
                        vsDTParticular = "Penal Interest Ind 7 Payble Entry"
                        sSaveDailyTrn()
                    End If
                End If
            End With
        Catch objException As Exception
            'Re-Throw Error to Main Application
            Throw LANVOVEXError(objException, "sPostAggAcentry", g_modName)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Inserts three groups of ForwardInt rows for accounts whose debit apply date is on or after
    ''' ApplyDate and which are open or closed no earlier than ApplyDate. IntNature is 2 for debit
    ''' interest and 3 for penal interest, with EffDate set to ApplyDate plus IntGracePrd. IntNature
    ''' 1 rows carry the credit apply date and take EffDate from ApplyDate alone.
    ''' </summary>
    Private Sub sPostDataForFwdInt()
        ' Used only to format ApplyDate for the SQL text.
        Dim objClsCom As DataCommon = New DataCommon
        Try
            Dim strSql As String = " Insert into ForwardInt (Acno,IntApplyDate,IntNature,Amount,EffDate ) "
            strSql = strSql & " Select a.acno, a.DrInterestApplDate, " & 2 & " , " & " b.DrInterest, " & objClsCom.GetDateStringForSQL(ApplyDate, False) & " +  a.IntGracePrd " & _
                     "  from accountmaster a, accounts b where  a.acno = b.acno and a.DrInterestApplDate >= '" & objClsCom.GetDateStringForSQL(ApplyDate, False) & "' and (b.closingdate is null or b.closingdate >='" & _
                     objClsCom.GetDateStringForSQL(ApplyDate, False) & "' ) and DrInterest <> 0 "
            ' Each statement runs on its own. An exception from any of them is wrapped by
            ' LANVOVEXError and rethrown, so later inserts do not run.
            objdIntCalc.ExecCmd(strSql)

            'For Overdraft Changes as on 06.08.2008
            strSql = " Insert into ForwardInt (Acno,IntApplyDate,IntNature,Amount,EffDate ) "
            ' Amount comes from accounts.PenalInterest, while the filter tests
            ' accountmaster.PenalInterest.
            strSql = strSql & " Select a.acno, a.DrInterestApplDate, " & 3 & " ,b.PenalInterest, " & objClsCom.GetDateStringForSQL(ApplyDate, False) & " +  a.IntGracePrd  " & _
                     "  from accountmaster a, accounts b where a.acno = b.acno and a.DrInterestApplDate >= '" & objClsCom.GetDateStringForSQL(ApplyDate, False) & "' and (b.closingdate is null or b.closingdate >='" & _
                     objClsCom.GetDateStringForSQL(ApplyDate, False) & "' ) and a.PenalInterest <> 0 "
            objdIntCalc.ExecCmd(strSql)

            strSql = " Insert into ForwardInt (Acno,IntApplyDate,IntNature,Amount,EffDate ) "
            strSql = strSql & " Select a.acno, a.CrInterestApplDate, " & 1 & " , b.DrInterest, " & objClsCom.GetDateStringForSQL(ApplyDate, False) & "  " & _
                     "  from accountmaster a, accounts b where  a.acno = b.acno and a.DrInterestApplDate >= '" & objClsCom.GetDateStringForSQL(ApplyDate, False) & "' and (b.closingdate is null or b.closingdate >='" & _
                     objClsCom.GetDateStringForSQL(ApplyDate, False) & "' ) and DrInterest <> 0 "
            objdIntCalc.ExecCmd(strSql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sPostDataForFwdInt", g_modName)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Same three selections as sPostDataForFwdInt, but only the first insert targets
    ''' ForwardIntTotal; the other two target ForwardInt. Date formatting uses objdIntCalc cast to
    ''' DataCommon rather than a new instance.
    ''' </summary>
    Private Sub sPostDataForFwdIntTotal()
        Try
            Dim strSql As String = " Insert into ForwardIntTotal (Acno,IntApplyDate,IntNature,Amount,EffDate ) "
            ' Column aliases in the SELECT list are for readability only. INSERT…SELECT maps
            ' columns by position.
            strSql = strSql & " Select a.acno, a.DrInterestApplDate, " & 2 & " as IntNature, b.DrInterest, " & CType(objdIntCalc, DataCommon).GetDateStringForSQL(ApplyDate, False) & " +  a.IntGracePrd as EffDate " & _
                     "  from accountmaster a, accounts b where  a.acno = b.acno and a.DrInterestApplDate >= '" & CType(objdIntCalc, DataCommon).GetDateStringForSQL(ApplyDate, False) & "' and (b.closingdate is null or b.closingdate >='" & _
                     CType(objdIntCalc, DataCommon).GetDateStringForSQL(ApplyDate, False) & "' ) and DrInterest <> 0 "
            objdIntCalc.ExecCmd(strSql)

            'For Overdraft Changes as on 06.08.2008
            strSql = " Insert into ForwardInt (Acno,IntApplyDate,IntNature,Amount,EffDate ) "
            strSql = strSql & " Select a.acno, a.DrInterestApplDate, " & 3 & " as IntNature, b.PenalInterest, " & CType(objdIntCalc, DataCommon).GetDateStringForSQL(ApplyDate, False) & " +  a.IntGracePrd as EffDate " & _
                     "  from accountmaster a, accounts b where a.acno = b.acno and a.DrInterestApplDate >= '" & CType(objdIntCalc, DataCommon).GetDateStringForSQL(ApplyDate, False) & "' and (b.closingdate is null or b.closingdate >='" & _
                     CType(objdIntCalc, DataCommon).GetDateStringForSQL(ApplyDate, False) & "' ) and a.PenalInterest <> 0 "
            objdIntCalc.ExecCmd(strSql)


            strSql = " Insert into ForwardInt (Acno,IntApplyDate,IntNature,Amount,EffDate ) "
            strSql = strSql & " Select a.acno, a.CrInterestApplDate, " & 1 & " as IntNature, b.DrInterest, " & CType(objdIntCalc, DataCommon).GetDateStringForSQL(ApplyDate, False) & "  as EffDate " & _
                     " from accountmaster a, accounts b where a.acno = b.acno and a.DrInterestApplDate >= '" & CType(objdIntCalc, DataCommon).GetDateStringForSQL(ApplyDate, False) & "' and (b.closingdate is null or b.closingdate >='" & _
                     CType(objdIntCalc, DataCommon).GetDateStringForSQL(ApplyDate, False) & "' ) and DrInterest <> 0 "
            ' Third insert again uses the credit apply date with DrInterest and no grace period
            ' added to EffDate.
            objdIntCalc.ExecCmd(strSql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sPostDataforFwdIntTotal", g_modName)
        Finally

        End Try
    End Sub

#End Region
End Class
