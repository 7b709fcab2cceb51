' Runs every standing instruction due on the branch working date. For each pending row it checks
' the debit account's available balance, works out the amount and any charges, and validates the
' credit side. It then posts a debit leg, the credit legs and any charge legs through one shared
' bDailyTransactions object. Every GoTo EndLoop jumps to the per-row wrap-up, which reschedules a
' short instruction, may post an unexecution charge, writes the dates back and may raise a
' not-executed alert. InitSIDailyTrn resets that shared object before the debit leg and the
' unexecution legs, and SaveAll runs once after the loop.
#Region "Imports"

Imports System.Text
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

#End Region

Partial Public Class bStandingInstruction
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns True once every row has been processed and SaveAll has run. Any exception on any row
    ''' goes to the outer Catch and is rethrown, so the run stops there and SaveAll is never
    ''' reached. A passed SiCode and lgBranchId narrow the rows that GetSiExecuteRecords returns.
    ''' </summary>
    Function siExecute(ByVal lgBranchId As Integer, ByVal SiCode As Integer, ByVal NodeID As Integer, ByVal UserId As Integer) As Boolean
        Try
            Dim objCharges As New bChargeCalc
            Dim msgSB As New StringBuilder
            ' bGood is set True only when the SI fails for lack of balance. It decides whether the
            ' wrap-up at EndLoop reschedules the row and applies the unexecution charge. cnt is
            ' the debit deposit number: 1 for deposit debits, otherwise 0.
            Dim dsTmp As DataTable, tmpRows() As DataRow, ThisDate As Object, cnt As Short, bGood As Boolean
            Dim objStNew As New CBSData.dStandingInstruction
            Dim objActype As New bAccountType
            Dim rlata As EnumClass.RemittanceParam
            Dim objLien As dLien, objTrn As uDailyTransactions, strSchNature As String
            Dim objDailyTransactions As New bDailyTransactions
            Dim objLockerAccount As New bLockerAccount
            Dim objRemParam As New bRemitParameters
            Dim objParam As New bBankParameters
            Dim objMaster As bDepositMaster
            Dim objLST As New bChargeCalc
            Dim objECSTransactions As bECSTransactions
            Dim objBranchGLPL As bBranchGLPL

            ' Crbase and drbase hold the base type of the credit and debit account numbers. They
            ' pick the validation and posting branches below.
            Dim Crbase As EnumClass.BaseTypeEnum
            Dim drbase As EnumClass.BaseTypeEnum
            Dim lngBankReverseMonth As Short
            ' intBMAcntNo is the per-branch profit-and-loss account for SI charges. Zero means no
            ' such account exists, so charges are neither added to the required balance nor
            ' posted. intBMAcntNoExec is the matching account for unexecution charges.
            Dim intBMAcntNo As Double
            Dim intBMAcntNoExec As Double
            Dim objLockerBranchParameter As New bLockerBranchParameter
            Dim objServiceTax As New STaxPatterns
            Dim BankNature As Byte
            Dim intLockerDueDate As Date
            Dim intYearEndDate As Date
            Dim lngPeriod As Integer
            Dim alert As New dCustomerAlerts

            Dim numDy As Integer
            Dim lngDays As Integer
            Dim lngYear As Integer
            Dim dblYearRentAmt As Decimal
            Dim dblExcessDays As Decimal
            Dim MinBalance As Short
            Dim m As DataTable
            Dim sngSubResult As Decimal

            ' An Integer parameter equal to Nothing means zero. An unspecified branch therefore
            ' becomes the all-branches constant before the working date and the pending list are
            ' fetched.
            If lgBranchId = Nothing Then
                lgBranchId = EnumClass.BranchConst.ALLBRANCHES
            End If

            RaiseEvent StandingInstructionsEvent(GetBusinessMessage(BusinessResource.CommonResource, "Msg1378"))
            ' BankNature is read once from the bank parameters. It later gates the overdue-only
            ' skip and the loan-breakup posting path.
            objParam.GetRecord()
            BankNature = objParam.BankNature
            '   Get the SI to Execute
            RaiseEvent StandingInstructionsEvent("Getting Pending list of SI Execution")
            ' Every SI in this run is checked and posted against this working date. The SI's next
            ' date is compared with it, and it is stored as LastExecutedOn.
            ThisDate = FetchWorkingDate(lgBranchId)
            ' rsMain is a class-level table shared with the rest of the class. Rows are edited in
            ' place (SIcharges, DepositNumber, NextMaturityDate, LastExecutedOn) and then written
            ' back row by row through UpdateSIExecutionDate.
            rsMain = objStNew.GetSiExecuteRecords(lgBranchId, SiCode, ThisDate)
            dsTmp = rsMain

            For Each oRow As DataRow In rsMain.Rows
                ' The charge account is looked up again for each row because it depends on the
                ' row's BranchCode.
                intBMAcntNo = objCharges.GetPlAcNoForChg(12, 0, oRow("BranchCode"))
                ' The message builder is shared across rows. It is emptied here so that one row's
                ' failure text cannot reach the next row's alert.
                msgSB.Remove(0, msgSB.Length)
                msgSB.Length = 0
                bGood = False
                ' Period is counted in days, and whole multiples of 30 are treated as months when
                ' rescheduling. lngBankReverseMonth keeps a copy for the shortage path at EndLoop.
                ' The local MinBalance holds the row's GracePeriod in days, not a balance.
                lngBankReverseMonth = IIf(IsDBNull(oRow("Period")), 0, oRow("Period"))
                MinBalance = IIf(IsDBNull(oRow("GracePeriod")), 0, oRow("GracePeriod"))
                strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1379"), oRow("Code")) & "|"
                RaiseEvent StandingInstructionsEvent(strEventMsg)
                drbase = gBaseType(oRow("DebitAcno"))
                strSchNature = ""
                cnt = 0
                ' Under this bank nature, an SI flagged OverdueOnly runs only when the credit loan
                ' has pending installments as of today. Otherwise the row is skipped without a
                ' message, so no alert is raised.
                If BankNature = 19 AndAlso Val(oRow("OverdueOnly") & "") = 1 Then
                    If New dLoanRepaymentsSchedule().GetTotalPendingInst(oRow("CreditAcno"), ThisDate) = 0 Then GoTo EndLoop
                End If

                ' A debit from a deposit must be scheme nature "D", deposit number 1 and not
                ' closed. If the deposit is lien-marked, the lien list must also hold a row for
                ' this SI's credit account.
                If drbase = EnumClass.BaseTypeEnum.Deposit Then
                    cnt = 1
                    objDailyTransactions.Accounts.IsForPartWith = True

                    ' A failed load of the debit account skips the row with an empty message. No
                    ' alert is raised and the due date stays unchanged, so the row is picked up
                    ' again on the next run.
                    If objDailyTransactions.Accounts.GetRecord(oRow("DebitAcno"), cnt, 0, 0, True, True) = False Then GoTo EndLoop
                    ' The scheme nature is kept in strSchNature because the Accounts object is
                    ' reloaded several times before the charge legs need it.
                    strSchNature = objDailyTransactions.Accounts.AccountType.SchemeNature

                    If objDailyTransactions.Accounts.AccountType.SchemeNature <> "D" Then GoTo EndLoop
                    If objDailyTransactions.Accounts.DepositMaster.Status = EnumClass.AccountStatusEnum.AccountClosed Then GoTo EndLoop
                    If objDailyTransactions.Accounts.DepositMaster.Lien = EnumLienStatus.LIEN_MARK Then
                        If objLien Is Nothing Then objLien = New dLien
                        m = objLien.GetList(oRow("DebitAcno"), cnt, Nothing)
                        ' The lien table is filtered in memory for active liens (indicator null or
                        ' 0) on this SI's credit account. A deposit lien-marked for some other
                        ' account cannot fund this SI.
                        tmpRows = m.Select("LienForAccount=" & oRow("CreditAcno") & " and (indicator is null or indicator=0)")
                        If tmpRows.Length = 0 Then
                            msgSB.Append("SI Credit Account Not Match with Lien Credit Account.")
                            GoTo EndLoop
                        End If
                    End If
                Else
                    ' Non-deposit debits are loaded with part-withdrawal mode off and renewal
                    ' checks on. cnt stays 0 here.
                    objDailyTransactions.Accounts.IsForPartWith = False
                    objDailyTransactions.Accounts.CheckRenewals = True
                    If objDailyTransactions.Accounts.GetRecord(oRow("DebitAcno"), cnt, 0, 0, True, True) = False Then GoTo EndLoop
                End If
                If objDailyTransactions.Accounts.Status <> EnumClass.AccountStatusEnum.AccountClosed Then
                    If drbase = EnumClass.BaseTypeEnum.Deposit Then
                        ' Funds available from a deposit are the deposit amount minus part
                        ' withdrawals and penal amount. For example, 10000 minus 2000 minus 100
                        ' gives 7900.
                        sngSubResult = objDailyTransactions.Accounts.DepositMaster.DepositAmount - objDailyTransactions.Accounts.DepositMaster.PartWithdrawal - objDailyTransactions.Accounts.DepositMaster.PenalAmount
                    ElseIf drbase = EnumClass.BaseTypeEnum.BranchCash Then
                        objBranchGLPL = New bBranchGLPL
                        If objBranchGLPL.GetRecord(oRow("Branchcode"), oRow("DebitAcno")) Then
                            sngSubResult = objBranchGLPL.ClosingBalance
                        Else
                            sngSubResult = 0
                        End If
                    Else
                        ' Available balance for an ordinary account is ClearBalance +
                        ' AccumulatedInt + PenalInterest + DrawingPower - FreezingAmount. For
                        ' example, 5000 + 0 + 0 + 2000 - 500 gives 6500.
                        sngSubResult = objDailyTransactions.Accounts.AccountMaster.ClearBalance + objDailyTransactions.Accounts.AccountMaster.AccumulatedInt + objDailyTransactions.Accounts.AccountMaster.PenalInterest + objDailyTransactions.Accounts.AccountMaster.DrawingPower - objDailyTransactions.Accounts.AccountMaster.FreezingAmount
                    End If
                    ' Branch cash is exempt from this early negative-balance stop. It still meets
                    ' the amount check further down, so a negative cash balance fails there
                    ' instead.
                    If sngSubResult < 0 And drbase <> EnumClass.BaseTypeEnum.BranchCash Then
                        msgSB.Append("Balance short " & Val(oRow("Amount") & "").ToString("0.00") & " in A/c " & objDailyTransactions.Accounts.AcNo & ".")
                        bGood = True
                        GoTo EndLoop
                    Else
                        Crbase = gBaseType(oRow("CreditAcno"))
                        Dim sngSiAmount As Decimal
                        Dim ddDepositSchemeNature As String
                        ddDepositSchemeNature = ""
                        sngSiAmount = Val(oRow("Amount").ToString)
                        ' A null DepositNumber is written back as 0, so the later GetRecord calls
                        ' and DepositNumber assignments always receive a number.
                        oRow("DepositNumber") = IIf(IsDBNull(oRow("DepositNumber")), 0, oRow("DepositNumber"))
                        ' Only Fixed-type rows compute SIcharges at run time. Other rows keep
                        ' whatever SIcharges value the row already carries, and that value is used
                        ' later in the balance check and the charge legs.
                        If oRow("FixedVariable") = EnumClass.SITypeEnum.Fixed Then
                            ' A Fixed SI with zero amount sweeps the balance above its minimum.
                            ' For example, balance 5250 with MinBalance 1000 gives 4250. Any
                            ' result below 1 is treated as a shortfall.
                            If sngSiAmount = 0 Then
                                ' Variable
                                sngSiAmount = sngSubResult - IIf(IsDBNull(oRow("Minbalance")), 0, oRow("MinBalance"))
                                If sngSiAmount < 1 Then
                                    msgSB.Append("Balance short " & System.Math.Abs(sngSiAmount).ToString("0.00") & " in A/c " & objDailyTransactions.Accounts.AcNo & ".")
                                    If Val(oRow("MinBalance") & "") > 0 Then
                                        msgSB.Append("Balance less than SI Minimum Balance.")
                                    End If
                                    bGood = True
                                    GoTo EndLoop
                                End If
                            End If
                            ' The amount is rounded down to a whole multiple, but only when it
                            ' exceeds that multiple. With MultipleOf 500, 4250 becomes 8 × 500 =
                            ' 4000, while 400 stays 400.
                            If Val(oRow("MultipleOf").ToString) <> 0 And sngSiAmount > Val(oRow("MultipleOf").ToString) Then
                                sngSiAmount = sngSiAmount \ Val(oRow("MultipleOf").ToString) * Val(oRow("MultipleOf").ToString)
                            End If
                            ' The runtime charge for the final amount is stored in the row's
                            ' SIcharges column. Both branches call the same pattern and
                            ' sub-pattern with the row's branch and voucher info. The result is
                            ' saved back by UpdateSIExecutionDate.
                            If intBMAcntNo = 0 Then
                                oRow("SIcharges") = objLST.GetRunTimeChgForPatternSubPattern(0, 12, oRow("SIChargesCode").ToString, oRow("SICHGSubPatt").ToString, _
                                                                                             intBMAcntNo, sngSiAmount, 0, CInt(oRow("BranchCode")), False, False, 0, 0, _
                                                                                             "", oRow("STSIChargesVoucherInfo") & "", 0, False, 0, 0)
                            Else
                                oRow("SIcharges") = objLST.GetRunTimeChgForPatternSubPattern(0, 12, oRow("SIChargesCode").ToString, oRow("SICHGSubPatt").ToString, _
                                                                                             0, sngSiAmount, 0, CInt(oRow("BranchCode")), False, False, 0, 0, _
                                                                                             "", oRow("STSIChargesVoucherInfo") & "", 0, False, 0, 0)


                            End If
                        ElseIf Val(oRow("MinBalance") & "") <> 0 Then
                            ' A non-Fixed SI with a minimum balance needs the balance minus that
                            ' minimum to cover the amount. For example, balance 3000, minimum 1000
                            ' and amount 2500 leave 2000, which is short by 500.
                            If sngSubResult - Val(oRow("Minbalance") & "") < sngSiAmount Then
                                msgSB.Append("Balance short " & System.Math.Abs(sngSubResult - Val(oRow("Minbalance") & "") - sngSiAmount).ToString("0.00") & " in A/c " & objDailyTransactions.Accounts.AcNo & ".")
                                If Val(oRow("MinBalance") & "") > 0 Then
                                    msgSB.Append("Balance minus SI Mininum balance less than SI Amount.")
                                Else
                                    msgSB.Append("Balance less than SI Amount.")
                                End If
                                bGood = True
                                GoTo EndLoop
                            End If
                        End If
                        '   Check for Balance
                        If sngSubResult < sngSiAmount Or sngSiAmount < 0.001 Then
                            msgSB.Append("Balance short " & System.Math.Abs(sngSubResult - sngSiAmount).ToString("0.00") & " in A/c " & objDailyTransactions.Accounts.AcNo & ".")
                            msgSB.Append("Balance less than SI Amount.")
                            bGood = True
                            GoTo EndLoop
                        Else
                            Dim sngTotDr As Decimal
                            sngTotDr = sngSiAmount
                            ' Charges count toward the required balance only when a charge account
                            ' exists. For example, amount 1000 plus charges 25 needs at least
                            ' 1025. sngTotDr carries this total into the locker service-tax check.
                            If intBMAcntNo <> 0 Then
                                sngTotDr += IIf(IsDBNull(oRow("SIcharges")), 0, oRow("SICharges"))
                                If sngSubResult < sngSiAmount + IIf(IsDBNull(oRow("SIcharges")), 0, oRow("SICharges")) Then
                                    msgSB.Append("Balance short " & System.Math.Abs(sngSubResult - sngSiAmount - Val(oRow("SICharges") & "")).ToString("0.00") & " in A/c " & objDailyTransactions.Accounts.AcNo & ".")
                                    msgSB.Append("Balance plus SI Charges less than SI Amount.")
                                    bGood = True
                                    GoTo EndLoop
                                End If
                            End If
                            '   Passing SI

                            Select Case oRow("CreditTO")
                                Case EnumDebitTo.Account, EnumDebitTo.IIFTSB
                                    ' This comparison depends on the numeric order of
                                    ' BaseTypeEnum. Every base type numbered at or below
                                    ' Deposit (6) is loaded through Accounts here, so reordering
                                    ' the enum changes this routing.
                                    If Crbase <= EnumClass.BaseTypeEnum.Deposit Then
                                        '   Get the Deposit Number

                                        If objDailyTransactions.Accounts.GetRecord(oRow("CreditAcno"), oRow("DepositNumber"), 0, 0, True, True) Then
                                            ' A loan credit account whose principal is zero has
                                            ' not been disbursed. The SI is stopped without
                                            ' marking a shortage.
                                            If Crbase = EnumClass.BaseTypeEnum.LoanAccounts AndAlso objDailyTransactions.Accounts.LoanDetails.Principle = 0 Then
                                                msgSB.Append("Credit Account " & objDailyTransactions.Accounts.AcNo & " - Loan is not yet disbursed for this A/c")
                                                GoTo EndLoop
                                            End If
                                            '   Check for Closed Account
                                            If objDailyTransactions.Accounts.Status = EnumClass.AccountStatusEnum.AccountClosed Then
                                                msgSB.Append("Credit Account " & objDailyTransactions.Accounts.AcNo & "  is Closed.")
                                                GoTo EndLoop
                                            End If
                                            '   Check for already matured from Deposit
                                            If Crbase = EnumClass.BaseTypeEnum.Deposit Then
                                                If objDailyTransactions.Accounts.DepositMaster.Status = EnumClass.DepositStatusEnum.Paid Then
                                                    msgSB.Append("Credit Deposit " & objDailyTransactions.Accounts.AcNo & "/" & objDailyTransactions.Accounts.DepositMaster.DepositNumber & " is Closed.")
                                                    GoTo EndLoop
                                                End If
                                                ' A credit deposit is treated as matured from its
                                                ' maturity date onward, so the SI stops on that date
                                                ' as well.
                                                If CDate(ThisDate) >= CDate(objDailyTransactions.Accounts.DepositMaster.MaturityDate) Then
                                                    msgSB.Append("Credit Deposit " & objDailyTransactions.Accounts.AcNo & "/" & objDailyTransactions.Accounts.DepositMaster.DepositNumber & " is Matured.")
                                                    GoTo EndLoop
                                                End If
                                                '   Check if whether Paid installments over
                                                If objDailyTransactions.Accounts.AccountType.SchemeNature.Trim.ToUpper = "R" Then
                                                    ' For recurring-nature deposits, the SI stops once
                                                    ' paid installments reach the period in months. For
                                                    ' example, 12 of 12 paid means no further credit.
                                                    If objDailyTransactions.Accounts.DepositMaster.PaidInstallment >= objDailyTransactions.Accounts.DepositMaster.PeriodMonth Then
                                                        msgSB.Append("Credit Deposit " & objDailyTransactions.Accounts.AcNo & "/" & objDailyTransactions.Accounts.DepositMaster.DepositNumber & " Paid Intallments over.")
                                                        GoTo EndLoop
                                                    End If
                                                End If
                                            End If
                                        Else
                                            GoTo EndLoop
                                        End If
                                    ElseIf Crbase = EnumClass.BaseTypeEnum.Locker Then
                                        If objLockerAccount.GetRecord(oRow("CreditAcno")) = False Then GoTo EndLoop
                                        If objLockerBranchParameter.GetRecord(objLockerAccount.BranchCode, objLockerAccount.LockerType) Then
                                            If objServiceTax.GetRecord(objLockerBranchParameter.ServicePatternNo) Then
                                                Dim PeriodFrom As Date = objLockerAccount.DueDate
                                                Dim dblLockerRentServiceTax As Decimal
                                                lngPeriod = objLockerAccount.Period
                                                intYearEndDate = objParam.YearEndDate
                                                ' The locker year ends on March 31. A working date
                                                ' in January to March uses March 31 of the same
                                                ' year, and any later month uses March 31 of the
                                                ' next year.
                                                Select Case Month(objParam.WorkingDate)
                                                    Case 1, 2, 3
                                                        intLockerDueDate = "31-Mar-" & Year(objParam.WorkingDate) & ""
                                                    Case Else
                                                        intLockerDueDate = "31-Mar-" & Year(DateAdd(DateInterval.Year, 1, objParam.WorkingDate)) & ""
                                                End Select
                                                ' Whole years elapsed since the locker due date are
                                                ' counted only from 365 days up. For example, 800
                                                ' days gives 2 years and 300 days gives 0.
                                                lngDays = DateDiff(DateInterval.Day, CDate(FormatDateForDB(PeriodFrom)), CDate(FormatDateForDB(objParam.WorkingDate)))
                                                If lngDays >= 365 Then lngYear = Fix(lngDays / 365) Else lngYear = 0
                                                If lngYear > 0 Then
                                                    dblYearRentAmt = (lngYear + 1) * objLockerAccount.LockerRent
                                                Else
                                                    dblYearRentAmt = objLockerAccount.LockerRent
                                                End If
                                                ' Excess days run from the locker due date to the
                                                ' March 31 computed above, but only when the due
                                                ' date is before the bank's year end. The prorated
                                                ' rent is rent × days / 365. For example, rent 3650
                                                ' over 100 days gives 1000.
                                                If objLockerAccount.DueDate < intYearEndDate Then numDy = DateDiff(DateInterval.Day, objLockerAccount.DueDate, intLockerDueDate) Else numDy = 0
                                                If numDy > 0 Then dblExcessDays = Val(Val(objLockerAccount.LockerRent) * numDy / 365) Else dblExcessDays = 0
                                                ' Service tax on the prorated rent is added to the
                                                ' amount (plus charges) that the debit balance must
                                                ' cover. A shortfall is reported as a negative
                                                ' difference, because no Abs is applied here.
                                                dblLockerRentServiceTax = objLST.GetServicetaxNew(Val(objLockerBranchParameter.ServiceCode), Val(objLockerBranchParameter.ServicePatternNo), 0, ThisDate, dblExcessDays, "", False, 0, False, 0, False)
                                                sngTotDr += dblLockerRentServiceTax
                                                If sngSubResult < sngTotDr Then
                                                    msgSB.Append("Balance short " & (sngSubResult - sngTotDr).ToString("0.00") & " in A/c " & objDailyTransactions.Accounts.AcNo & ".")
                                                    msgSB.Append("Balance plus SI Charges/S.Tax less than SI Amount.")
                                                    bGood = True
                                                    GoTo EndLoop
                                                End If
                                            End If
                                        End If
                                    End If
                                ' This pass only checks that a remittance account exists for the
                                ' chosen channel. The posting pass looks it up again with the same
                                ' parameter.
                                Case EnumDebitTo.MTTT, EnumDebitTo.RTGS, EnumDebitTo.DemandDraft, EnumDebitTo.PayOrder, EnumDebitTo.HeadOffice
                                    ' The channel name is written into the message first, so that
                                    ' a following failure message reads as that channel's failure.
                                    If oRow("CreditTO") = EnumDebitTo.MTTT Or oRow("CreditTO") = EnumDebitTo.RTGS Then
                                        msgSB.Append("MT/TT ")
                                        rlata = EnumClass.RemittanceParam.SelfMTTTMiscCharges
                                    ElseIf oRow("CreditTO") = EnumDebitTo.DemandDraft Then
                                        rlata = EnumClass.RemittanceParam.DemandDraftMiscCharges
                                        msgSB.Append("Demand draft ")
                                    ElseIf oRow("CreditTO") = EnumDebitTo.PayOrder Then
                                        rlata = EnumClass.RemittanceParam.PayOrderMiscCharges
                                        msgSB.Append("Pay Order ")
                                    ElseIf oRow("CreditTO") = EnumDebitTo.HeadOffice Then
                                        rlata = EnumClass.RemittanceParam.HeadOfficeAccount
                                        msgSB.Append("Head Office ")
                                    End If
                                    If objRemParam.GetRecord(EnumClass.BranchConst.ALLBRANCHES, rlata, oRow("CreditAcno")) = False Then
                                        msgSB.Append("Remittance Account Not Found.")
                                        GoTo EndLoop
                                    End If
                                Case Else
                                    GoTo EndLoop
                            End Select

                            strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1380"), oRow("Code")) & "|"
                            RaiseEvent StandingInstructionsEvent(strEventMsg)

                            ' The shared transaction object is reset and given the SI defaults
                            ' before the first leg. Later legs reuse it and change only the fields
                            ' they need.
                            InitSIDailyTrn(objDailyTransactions, ThisDate, NodeID, UserId)
                            objDailyTransactions.FundsTrf = 0
                            objDailyTransactions.TrnType = TransactionTypeEnum.Withdrawal
                            objDailyTransactions.BranchCode = oRow("BranchCode")

                            ' The debit account is loaded again because credit validation replaced
                            ' it in the shared Accounts object. If this reload fails, no debit leg
                            ' is posted, but the credit legs below still run.
                            If objDailyTransactions.Accounts.GetRecord(oRow("DebitAcno"), cnt, 0, 0, True, True) Then
                                ' Debits from a deposit of nature D use the deposit payment
                                ' voucher. After insert, they also go through the deposit
                                ' transaction save, choosing the overdue variant when the deposit
                                ' master reports overdue.
                                If drbase = EnumClass.BaseTypeEnum.Deposit And objDailyTransactions.Accounts.AccountType.SchemeNature = "D" Then
                                    objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.DEPOSITPAYMENT
                                Else
                                    objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.PaymentVoucher
                                End If
                                objDailyTransactions.Amount = sngSiAmount
                                objDailyTransactions.AcNo = CDbl(oRow("DebitAcno"))
                                objDailyTransactions.BranchCode = oRow("BranchCode")
                                ' cnt is 1 for deposit debits and 0 otherwise, matching the
                                ' deposit number used when the debit was validated.
                                objDailyTransactions.DepositNumber = cnt
                                objDailyTransactions.AcType = gAccountType(oRow("DebitAcno"))
                                objDailyTransactions.LedgerNumber = objDailyTransactions.Accounts.Ledger
                                objDailyTransactions.CrDr = EnumClass.TransactionNatureEnum.Debit
                                objDailyTransactions.Particulars = "SI No : " & oRow("Code") & " " & oRow("DebitParticulars")
                                objDailyTransactions.CurrencyCode = objDailyTransactions.Accounts.CurrencyCode
                                objDailyTransactions.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                If drbase = EnumClass.BaseTypeEnum.Deposit And objDailyTransactions.Accounts.AccountType.SchemeNature = "D" Then
                                    objDailyTransactions.Accounts.DepositMaster.GetRecord(CDbl(oRow("DebitAcno")), cnt, 0, Nothing, 0, 0)
                                    If objDailyTransactions.Accounts.DepositMaster.IsOverdue Then
                                        objDailyTransactions.SaveDepositTransactionForOverdue(0)
                                    Else
                                        objDailyTransactions.SaveDepositTransaction(0, False, 0)
                                    End If
                                End If
                            End If
                            strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1381"), oRow("Code")) & "|"
                            RaiseEvent StandingInstructionsEvent(strEventMsg)
                            ' This second switch mirrors the validation switch above and posts the
                            ' credit side. Any row that reaches here has already passed the same
                            ' CreditTO checks.
                            Select Case oRow("CreditTO")
                                Case EnumDebitTo.Account, EnumDebitTo.IIFTSB
                                    If Crbase <= EnumClass.BaseTypeEnum.Deposit Then

                                        If objDailyTransactions.Accounts.GetRecord(oRow("CreditAcno"), oRow("DepositNumber"), 0, 0, True, True) Then
                                            objDailyTransactions.Amount = sngSiAmount
                                            objDailyTransactions.AcNo = CDbl(oRow("CreditAcno"))
                                            objDailyTransactions.BranchCode = oRow("BranchCode")
                                            objDailyTransactions.AcType = gAccountType(oRow("CreditAcno"))
                                            objDailyTransactions.DepositNumber = oRow("DepositNumber")
                                            objDailyTransactions.LedgerNumber = objDailyTransactions.Accounts.Ledger
                                            objDailyTransactions.CrDr = EnumClass.TransactionNatureEnum.Credit
                                            objDailyTransactions.Particulars = "SI No : " & oRow("Code") & " " & oRow("CreditParticulars")
                                            objDailyTransactions.CurrencyCode = objDailyTransactions.Accounts.CurrencyCode
                                            ' The credit leg keeps the withdrawal transaction
                                            ' type. The Crdr field marks it as a credit.
                                            objDailyTransactions.TrnType = TransactionTypeEnum.Withdrawal

                                            ' For a deposit credit, only the scheme nature is
                                            ' captured here. The voucher type for a recurring
                                            ' deposit is set further down.
                                            If Crbase = EnumClass.BaseTypeEnum.Deposit Then
                                                ddDepositSchemeNature = objDailyTransactions.Accounts.AccountType.SchemeNature
                                            ElseIf Crbase = EnumClass.BaseTypeEnum.LoanAccounts Then
                                                objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.PAYMENTTOACCOUNT
                                            Else
                                                objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.PaymentVoucher
                                            End If


                                            '-- GL Pay order at the time of SI

                                            If objDailyTransactions.AcType = AccountTypeEnum.GLPL Then
                                                If objDailyTransactions.Accounts.GLPL.AccountNature = GLAccountNatureEnum.PayOrder Then
                                                    '-- Remitter - Account to be credited has two accounts entries in Daily transaction table.
                                                    '-- Two entries in Daily transaction Table known as - Self entry and Pay Order account entry
                                                    '-- PayOrder account entry value will be 3 in VoucherType
                                                    objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.PAYORDERISSUE

                                                    objDailyTransactions.RemitDetails.Acno = objDailyTransactions.AcNo
                                                    objDailyTransactions.RemitDetails.AuthoriseSign1 = UserId
                                                    objDailyTransactions.RemitDetails.AuthoriseSign2 = UserId
                                                    objDailyTransactions.RemitDetails.BCRemarks = "S.I. " & oRow("Code") & " " & oRow("Remarks")
                                                    objDailyTransactions.RemitDetails.BranchCode = objDailyTransactions.BranchCode
                                                    objDailyTransactions.RemitDetails.CrossMarking = EnumClass.YesNoEnum.Yes
                                                    ' The remitting branch falls back to the SI's own
                                                    ' branch when the row has none.
                                                    objDailyTransactions.RemitDetails.RemBranchCode = IIf(IsDBNull(oRow("RemBranchCode")), oRow("BranchCode"), oRow("RemBranchCode"))
                                                    objDailyTransactions.RemitDetails.Favouring = oRow("Favouring")
                                                    objDailyTransactions.RemitDetails.RemmiterName = objDailyTransactions.Accounts.Name
                                                    objDailyTransactions.RemitDetails.SUBTRCODE = "PO"
                                                    objDailyTransactions.RemitDetails.TrnDate = objDailyTransactions.TrnDate

                                                    objDailyTransactions.PayOrderDetails.Acno = objDailyTransactions.AcNo
                                                    objDailyTransactions.PayOrderDetails.AccountParticular = "S.I. " & oRow("Code") & " " & oRow("Remarks")
                                                    objDailyTransactions.PayOrderDetails.Amount = objDailyTransactions.Amount
                                                    objDailyTransactions.PayOrderDetails.AuthoSign1 = UserId
                                                    objDailyTransactions.PayOrderDetails.AuthoSign2 = UserId
                                                    objDailyTransactions.PayOrderDetails.BranchCode = objDailyTransactions.BranchCode
                                                    objDailyTransactions.PayOrderDetails.CrDr = objDailyTransactions.CrDr
                                                    objDailyTransactions.PayOrderDetails.CrossingMarking = EnumClass.YesNoEnum.Yes
                                                    objDailyTransactions.PayOrderDetails.Favouring = oRow("Favouring")
                                                    objDailyTransactions.PayOrderDetails.Operator_Renamed = UserId
                                                    objDailyTransactions.PayOrderDetails.PrintedStatus = 0
                                                    objDailyTransactions.PayOrderDetails.RemmitterName = objDailyTransactions.Accounts.Name
                                                    objDailyTransactions.PayOrderDetails.Status = 0
                                                    objDailyTransactions.PayOrderDetails.Supervisor = UserId
                                                    objDailyTransactions.PayOrderDetails.TrnDate = objDailyTransactions.TrnDate
                                                End If
                                            End If


                                            ' Recurring deposits take the recovery voucher, which
                                            ' also excludes them from SaveDepositTransaction at
                                            ' the next step.
                                            If Crbase = EnumClass.BaseTypeEnum.Deposit And ddDepositSchemeNature = "R" Then
                                                objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.DEPOSITRECOVERY
                                            End If

                                            'Finacle code to pass voucher 32 in case of loan A/c receipt
                                            If objDailyTransactions.VoucherType = 32 OrElse (BankNature = 11 AndAlso Crbase = EnumClass.BaseTypeEnum.OtherAccount) Then
                                                ' On this path the credit leg is inserted
                                                ' unauthorised and then passed straight away with
                                                ' AllPass through uDailyTransactions. The loan
                                                ' breakup values vsCharges3, vsPenal3, vsInterest3
                                                ' and vsPrincipal3 read below are the ones current
                                                ' after FillLoanInfoCommon has run for this account
                                                ' and amount.
                                                objDailyTransactions.Accounts.GetRecordAll(objDailyTransactions.AcNo, Nothing, 0, 0)
                                                FillLoanInfoCommon(objDailyTransactions.Accounts.AccountType.GenerateInt7RecPayVch, objDailyTransactions.Accounts, _
                                                        objDailyTransactions.Amount, ThisDate, objDailyTransactions.Accounts.AccountType.ODIntOnDeposit)

                                                objDailyTransactions.Authorised = AuthorisedEnum.UnAuthorised
                                                objDailyTransactions.TrnProcessType = EnumClass.TransProcessEnum.OtherTransactions
                                                objDailyTransactions.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                                If objTrn Is Nothing Then objTrn = New uDailyTransactions
                                                With objTrn
                                                    .Supervisor = objDailyTransactions.Supervisor
                                                    .AuthorisationNode = objDailyTransactions.AuthorisationNode
                                                    .AuthorisationTime = DateTime.Now
                                                    .ModuleCode = objDailyTransactions.ModuleCode
                                                    .PassTrnMessages = ""
                                                    .LoanRecCharges = vsCharges3
                                                    .LoanRecInterest = vsInterest3
                                                    .LoanRecPenal = vsPenal3
                                                    .LoanRecPrinciple = vsPrincipal3
                                                End With
                                                ' A breakup repayment is requested only when the
                                                ' account type's ODIntOnDeposit flag is Yes.
                                                If objDailyTransactions.Accounts.AccountType.ODIntOnDeposit = EnumClass.YesNoEnum.Yes Then
                                                    objTrn.LoanRepayWithBreakup = True
                                                Else
                                                    objTrn.LoanRepayWithBreakup = False
                                                End If
                                                ' The breakup string is caret-separated in the order
                                                ' TrnAuto, AcNo, charges, penal, interest,
                                                ' principal, and it ends with a pipe. For example:
                                                ' 501^7788^0^10^90^900|.
                                                objTrn.LoanBreakUpDetails = objDailyTransactions.TrnAuto & "^" & objDailyTransactions.AcNo & "^" & vsCharges3 & "^" & vsPenal3 & "^" & vsInterest3 & "^" & vsPrincipal3 & "|"
                                                objTrn.PassTrn(objDailyTransactions.BranchCode, objDailyTransactions.TrnAuto, EnumClass.AuthoIDEnum.AllPass, False)
                                            Else
                                                objDailyTransactions.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                            End If
                                            If Crbase = EnumClass.BaseTypeEnum.Deposit And objDailyTransactions.VoucherType <> EnumClass.VoucherTypesEnum.DEPOSITRECOVERY Then
                                                objDailyTransactions.SaveDepositTransaction(0, False, 0)
                                            End If

                                            ' Deposit Amount Updation

                                            If Crbase = EnumClass.BaseTypeEnum.Deposit And ddDepositSchemeNature = "R" And gBranchCode(CDbl(oRow("CreditAcno"))) <> oRow("BranchCode") Then
                                                objMaster = New bDepositMaster
                                                If objMaster.GetRecord(CDbl(oRow("CreditAcno")), oRow("DepositNumber"), 0, Nothing, 0, 0) Then
                                                    objMaster.DepositAmount = objMaster.DepositAmount + sngSiAmount
                                                    If objMaster.InstallmentAmount <> 0 Then
                                                        objMaster.PaidInstallment = objMaster.PaidInstallment + Int(sngSiAmount / objMaster.InstallmentAmount)
                                                    End If
                                                    objMaster.InstallmentPaidDate = objDailyTransactions.TrnDate
                                                    objMaster.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)

                                                End If
                                                objMaster = Nothing
                                            End If
                                        End If
                                    ElseIf Crbase = EnumClass.BaseTypeEnum.Locker Then
                                        ' Locker credits are posted with the locker voucher and
                                        ' transaction type. The locker details record the rent
                                        ' period that the payment covers.
                                        If objDailyTransactions.Accounts.GetRecord(CDbl(oRow("CreditAcno")), 0, 0, 0, True, True) Then
                                            objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.PAYMENTTOLOCKER
                                            objDailyTransactions.TrnType = TransactionTypeEnum.LockerTrn
                                            objDailyTransactions.Amount = sngSiAmount
                                            objDailyTransactions.AcNo = CDbl(oRow("CreditAcno"))
                                            objDailyTransactions.BranchCode = oRow("BranchCode")
                                            objDailyTransactions.AcType = gAccountType(oRow("CreditAcno"))
                                            objDailyTransactions.DepositNumber = 0
                                            objDailyTransactions.LedgerNumber = objDailyTransactions.Accounts.Ledger
                                            objDailyTransactions.CrDr = EnumClass.TransactionNatureEnum.Credit
                                            objDailyTransactions.Particulars = "SI No.: " & oRow("Code") & " Locker No.: " & oRow("CreditAcno") & " " & oRow("CreditParticulars")
                                            With objDailyTransactions.LockerDetails
                                                .Acno = CDbl(oRow("CreditAcno"))
                                                .Amount = sngSiAmount
                                                .BranchCode = objDailyTransactions.BranchCode
                                                .TrnDate = objDailyTransactions.TrnDate
                                                .LockerType = objDailyTransactions.Accounts.LockerAccount.LockerType
                                                .LockerNumber = objDailyTransactions.Accounts.LockerAccount.LockerNumber
                                                .PeriodFrom = objDailyTransactions.Accounts.LockerAccount.DueDate
                                                ' The period covered is the payment divided by the
                                                ' annual rent, in whole years, converted to months
                                                ' and added to the due date. For example, 6000 paid
                                                ' with rent 3000 gives 2 × 12 = 24 months. The due
                                                ' date is taken from the locker record loaded during
                                                ' validation.
                                                .PeriodTo = DateAdd(DateInterval.Month, CLng(sngSiAmount) \ CLng(objDailyTransactions.Accounts.LockerAccount.LockerRent) * 12, CDate(objLockerAccount.DueDate))
                                                .CurrencyCode = objDailyTransactions.Accounts.CurrencyCode
                                                .Particulars = objDailyTransactions.Particulars
                                            End With
                                            objDailyTransactions.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                                        End If
                                    End If

                                    ' IIFTSB credits also write one ECS transaction for the debit
                                    ' account, amount and date, tied to the row's ECSRefAuto.
                                    If oRow("CreditTO") = EnumDebitTo.IIFTSB Then
                                        ' Any error writing the ECS record is added to the
                                        ' run's message for this SI, so the alert reports it.
                                        Try
                                            objECSTransactions = New bECSTransactions
                                            With objECSTransactions
                                                .BranchCode = oRow("BranchCode")
                                                .AcNo = oRow("DebitAcno")
                                                .ECSClientAuto = oRow("ECSRefAuto")
                                                .SrNo = 1
                                                .ECSTrnDate = ThisDate
                                                .ECSTransAmount = sngSiAmount
                                                .Status = 1
                                                .IsCreditGiven = 0
                                                .FileCreated = 0
                                                .Opr = mvarOperator
                                                .Spr = mvarOperator
                                                .Authorised = 1
                                                .CRDr = 1
                                                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                            End With
                                        Catch ex As Exception
                                            msgSB.Append("ECS entry not created: " & ex.Message & ".")
                                        Finally
                                            objECSTransactions = Nothing
                                        End Try
                                    End If
                                ' For remittances, separate credits go to the commission and
                                ' exchange profit-and-loss accounts, and the remainder goes to the
                                ' remittance account.
                                Case EnumDebitTo.MTTT, EnumDebitTo.RTGS, EnumDebitTo.DemandDraft, EnumDebitTo.PayOrder, EnumDebitTo.HeadOffice
                                    If oRow("CreditTO") = EnumDebitTo.MTTT Or oRow("CreditTO") = EnumDebitTo.RTGS Then
                                        rlata = EnumClass.RemittanceParam.SelfMTTTMiscCharges
                                    ElseIf oRow("CreditTO") = EnumDebitTo.DemandDraft Then
                                        rlata = EnumClass.RemittanceParam.DemandDraftMiscCharges
                                    ElseIf oRow("CreditTO") = EnumDebitTo.PayOrder Then
                                        rlata = EnumClass.RemittanceParam.PayOrderMiscCharges
                                    ElseIf oRow("CreditTO") = EnumDebitTo.HeadOffice Then
                                        rlata = EnumClass.RemittanceParam.HeadOfficeAccount
                                    End If
                                    If objRemParam.GetRecord(0, rlata, oRow("CreditAcno")) Then
                                        objDailyTransactions.CrDr = EnumClass.TransactionNatureEnum.Credit
                                        objDailyTransactions.Particulars = "SI No.: " & oRow("Code") & " " & oRow("CreditParticulars")

                                        objDailyTransactions.RemitDetails.RemBranchCode = Val(oRow("RemBranchCode") & "")
                                        objDailyTransactions.RemitDetails.InstrumentFrom = CDbl(oRow("DebitAcno"))
                                        objDailyTransactions.RemitDetails.DraftDetailCode = oRow("CreditTO")
                                        objDailyTransactions.RemitDetails.Favouring = oRow("Favouring")
                                        ' Every channel except head office carries the row's
                                        ' commission and exchange patterns. Head office takes its
                                        ' schedule type (the first two characters of the credit
                                        ' schedule number) and sub-transaction code from the
                                        ' remittance parameters.
                                        If oRow("CreditTO") <> EnumDebitTo.HeadOffice Then
                                            objDailyTransactions.RemitDetails.CommPattern = oRow("DDCommPattern")
                                            objDailyTransactions.RemitDetails.ExchPattern = oRow("DDExchPattern")
                                        Else
                                            objDailyTransactions.RemitDetails.ScheduleType = Left(objRemParam.CreditSchNo, 2)
                                            objDailyTransactions.RemitDetails.SUBTRCODE = objRemParam.SUBTRCODE
                                        End If

                                        ' Only demand drafts set CalculatedComm. Both demand
                                        ' drafts and MT/TT/RTGS take commission and exchange from
                                        ' the row, with null read as 0.
                                        If oRow("CreditTO") = EnumDebitTo.DemandDraft Then
                                            objDailyTransactions.RemitDetails.Commission = IIf(IsDBNull(oRow("Commission")), 0, oRow("Commission"))
                                            objDailyTransactions.RemitDetails.CalculatedComm = IIf(IsDBNull(oRow("Commission")), 0, oRow("Commission"))
                                            objDailyTransactions.RemitDetails.Exchange = IIf(IsDBNull(oRow("Exchange")), 0, oRow("Exchange"))
                                            objDailyTransactions.RemitDetails.ScheduleType = Left(objRemParam.CreditSchNo, 2)
                                            objDailyTransactions.RemitDetails.SUBTRCODE = objRemParam.SUBTRCODE
                                            objDailyTransactions.RemitDetails.CalcServiceTaxVoucherInfo = oRow("STCommissionVoucherInfo") & oRow("STExchangeVoucherInfo") & ""

                                        ElseIf oRow("CreditTO") = EnumDebitTo.MTTT Or oRow("CreditTO") = EnumDebitTo.RTGS Then
                                            objDailyTransactions.RemitDetails.Commission = IIf(IsDBNull(oRow("Commission")), 0, oRow("Commission"))
                                            objDailyTransactions.RemitDetails.Exchange = IIf(IsDBNull(oRow("Exchange")), 0, oRow("Exchange"))
                                            objDailyTransactions.RemitDetails.ScheduleType = Left(objRemParam.CreditSchNo, 2)
                                            objDailyTransactions.RemitDetails.SUBTRCODE = objRemParam.SUBTRCODE
                                            objDailyTransactions.RemitDetails.CalcServiceTaxVoucherInfo = oRow("STCommissionVoucherInfo") & oRow("STExchangeVoucherInfo") & ""

                                        End If
                                        ' If the commission profit-and-loss account cannot be
                                        ' loaded, commission is reset to 0. It is then neither
                                        ' posted separately nor subtracted from the remittance
                                        ' credit below.
                                        If objDailyTransactions.RemitDetails.Commission <> 0 Then
                                            If objDailyTransactions.Accounts.GetRecord(objRemParam.CommissionPLAC, Nothing, 0, 0, True, True) Then
                                                objDailyTransactions.Amount = objDailyTransactions.RemitDetails.Commission
                                                objDailyTransactions.AcNo = objRemParam.CommissionPLAC
                                                objDailyTransactions.BranchCode = oRow("BranchCode")
                                                objDailyTransactions.LedgerNumber = objDailyTransactions.Accounts.Ledger
                                                objDailyTransactions.AcType = gAccountType(objRemParam.CommissionPLAC)
                                                objDailyTransactions.ServiceTaxVoucherInfo = objDailyTransactions.RemitDetails.CalcServiceTaxVoucherInfo
                                                objDailyTransactions.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                                                ' Records the commission posting together with the
                                                ' row's system-calculated commission and its pattern
                                                ' and sub-pattern, for income tracking.
                                                AddRecToIncomeLekage(EnumServicePremType.CalculatedComm, objDailyTransactions.BranchCode, objDailyTransactions.TrnDate, objDailyTransactions.TrnAuto, oRow("DebitAcno"), objDailyTransactions.AcNo, objDailyTransactions.CrDr, objDailyTransactions.Particulars, EnumCharges.ChargesEnum.chgDraftIssueCharges, oRow("DDCommPattern").ToString, oRow("DDCommSubPattern").ToString, IIf(IsDBNull(oRow("SysCalcCommission")), 0, oRow("SysCalcCommission")), objDailyTransactions.Amount, Amount, 0)


                                                ' Service-tax voucher info is cleared after the
                                                ' commission leg so it does not carry into the
                                                ' exchange or remittance legs.
                                                objDailyTransactions.ServiceTaxVoucherInfo = ""

                                            Else
                                                objDailyTransactions.RemitDetails.Commission = 0
                                            End If
                                        End If

                                        If objDailyTransactions.RemitDetails.Exchange <> 0 Then
                                            If objDailyTransactions.Accounts.GetRecord(objRemParam.ExchangePLAC, Nothing, 0, 0, True, True) Then
                                                objDailyTransactions.Amount = objDailyTransactions.RemitDetails.Exchange
                                                objDailyTransactions.AcNo = objRemParam.ExchangePLAC
                                                objDailyTransactions.BranchCode = oRow("BranchCode")
                                                objDailyTransactions.LedgerNumber = objDailyTransactions.Accounts.Ledger
                                                objDailyTransactions.AcType = gAccountType(objRemParam.ExchangePLAC)
                                                objDailyTransactions.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                                                AddRecToIncomeLekage(EnumServicePremType.Exchange, objDailyTransactions.BranchCode, objDailyTransactions.TrnDate, objDailyTransactions.TrnAuto, oRow("DebitAcno"), objDailyTransactions.AcNo, objDailyTransactions.CrDr, objDailyTransactions.Particulars, EnumCharges.ChargesEnum.chgDraftIssueExchange, oRow("DDExchPattern").ToString, oRow("DDExchSubPattern").ToString, IIf(IsDBNull(oRow("SysCalcExchange")), 0, oRow("SysCalcExchange")), objDailyTransactions.Amount, Amount, 0)
                                            Else
                                                objDailyTransactions.RemitDetails.Exchange = 0
                                            End If
                                        End If
                                        If objDailyTransactions.Accounts.GetRecord(oRow("CreditAcno"), Nothing, 0, 0, True, True) Then
                                            ' The remittance account receives the SI amount minus
                                            ' any commission and exchange actually posted. For
                                            ' example, 10000 with commission 50 and exchange 20
                                            ' gives 9930.
                                            objDailyTransactions.Amount = sngSiAmount - objDailyTransactions.RemitDetails.Commission - objDailyTransactions.RemitDetails.Exchange
                                            objDailyTransactions.AcNo = CDbl(oRow("CreditAcno"))
                                            objDailyTransactions.BranchCode = oRow("BranchCode")
                                            objDailyTransactions.AcType = gAccountType(oRow("CreditAcno"))
                                            objDailyTransactions.LedgerNumber = objDailyTransactions.Accounts.Ledger
                                            ' Each remittance channel maps to its own voucher
                                            ' type. MT/TT and RTGS share validation but differ
                                            ' here.
                                            Select Case oRow("CreditTO")
                                                Case EnumDebitTo.MTTT
                                                    objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.DraftTelegraphicTransfer
                                                Case EnumDebitTo.DemandDraft
                                                    objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.DemandDraft
                                                Case EnumDebitTo.PayOrder
                                                    objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.PAYORDER
                                                Case EnumDebitTo.HeadOffice
                                                    objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.INTERBRANCCRED
                                                Case EnumDebitTo.RTGS
                                                    objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.INTERBANKRTGSDRAFTISSUE
                                            End Select
                                            objDailyTransactions.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                        End If
                                    End If
                                Case Else
                                    GoTo EndLoop
                            End Select

                            strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1382"), oRow("Code")) & "|"
                            RaiseEvent StandingInstructionsEvent(strEventMsg)
                            '   Passing Charges if fine
                            If Not IsDBNull(oRow("SIcharges")) AndAlso oRow("SICharges") <> 0 Then
                                If intBMAcntNo <> 0 Then
                                    If objDailyTransactions.Accounts.GetRecord(oRow("DebitAcno"), Nothing, 0, 0, True, True) Then
                                        objDailyTransactions.Amount = oRow("SIcharges")
                                        objDailyTransactions.AcNo = oRow("DebitAcno")
                                        objDailyTransactions.BranchCode = oRow("BranchCode")
                                        objDailyTransactions.TrnType = TransactionTypeEnum.Withdrawal
                                        objDailyTransactions.AcType = gAccountType(oRow("DebitAcno"))
                                        objDailyTransactions.LedgerNumber = objDailyTransactions.Accounts.Ledger
                                        objDailyTransactions.CrDr = EnumClass.TransactionNatureEnum.Debit
                                        objDailyTransactions.Particulars = "SI No.: " & oRow("Code") & " SI Charges"
                                        ' These fields are set explicitly because InitSIDailyTrn
                                        ' is not called again between the credit legs and the
                                        ' charge legs.
                                        objDailyTransactions.Authorised = AuthorisedEnum.Authorised
                                        objDailyTransactions.AuthorisationTime = Now
                                        objDailyTransactions.AuthorisationNode = NodeID
                                        objDailyTransactions.EntryNode = NodeID
                                        objDailyTransactions.OperatorID = UserId
                                        objDailyTransactions.Supervisor = UserId
                                        objDailyTransactions.SystemGenerated = SystemGeneratedEnum.SystemGenerated
                                        objDailyTransactions.TrnProcessType = EnumClass.TransProcessEnum.SI

                                        ' strSchNature is used here because Accounts has been
                                        ' reloaded several times since the debit account was first
                                        ' read.
                                        If drbase = EnumClass.BaseTypeEnum.Deposit AndAlso strSchNature = "D" Then
                                            objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.DEPOSITPAYMENT
                                        Else
                                            objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.PaymentVoucher
                                        End If
                                        objDailyTransactions.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                                        If drbase = EnumClass.BaseTypeEnum.Deposit AndAlso strSchNature = "D" Then
                                            objDailyTransactions.Accounts.DepositMaster.GetRecord(CDbl(oRow("DebitAcno")), cnt, 0, Nothing, 0, 0)
                                            objDailyTransactions.SaveDepositTransaction(0, False, 0)
                                        End If
                                    End If
                                    If objDailyTransactions.Accounts.GetRecord(intBMAcntNo, Nothing, 0, 0, True, True) Then
                                        objDailyTransactions.Amount = oRow("SIcharges")
                                        objDailyTransactions.AcNo = intBMAcntNo
                                        objDailyTransactions.BranchCode = oRow("BranchCode")
                                        objDailyTransactions.AcType = gAccountType(intBMAcntNo)
                                        objDailyTransactions.TrnType = TransactionTypeEnum.Withdrawal
                                        objDailyTransactions.LedgerNumber = objDailyTransactions.Accounts.Ledger
                                        objDailyTransactions.CrDr = EnumClass.TransactionNatureEnum.Credit
                                        objDailyTransactions.Particulars = "SI No.: " & oRow("Code") & " SI Charges"
                                        objDailyTransactions.Authorised = AuthorisedEnum.Authorised
                                        objDailyTransactions.AuthorisationTime = Now
                                        objDailyTransactions.AuthorisationNode = NodeID
                                        objDailyTransactions.EntryNode = NodeID
                                        objDailyTransactions.OperatorID = UserId
                                        objDailyTransactions.Supervisor = UserId
                                        objDailyTransactions.SystemGenerated = SystemGeneratedEnum.SystemGenerated
                                        objDailyTransactions.TrnProcessType = EnumClass.TransProcessEnum.SI
                                        objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.PaymentVoucher
                                        objDailyTransactions.ServiceTaxVoucherInfo = oRow("STSIChargesVoucherInfo") & ""
                                        objDailyTransactions.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                                        ' Logs the SI charge posting together with the row's
                                        ' system-calculated charge, so the computed figure can be
                                        ' compared with the posted one.
                                        AddRecToIncomeLekage(1, objDailyTransactions.BranchCode, objDailyTransactions.TrnDate, objDailyTransactions.TrnAuto, oRow("DebitAcno"), objDailyTransactions.AcNo, objDailyTransactions.CrDr, objDailyTransactions.Particulars, EnumCharges.ChargesEnum.chgSICharges, oRow("SIChargesCode").ToString, oRow("SICHGSubPatt").ToString, IIf(IsDBNull(oRow("SysCalcSICharges")), 0, oRow("SysCalcSICharges")), objDailyTransactions.Amount, Amount, 0)


                                        objDailyTransactions.ServiceTaxVoucherInfo = ""
                                    End If
                                End If
                            End If

                            strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1383"), oRow("Code")) & "|"
                            RaiseEvent StandingInstructionsEvent(strEventMsg)

                            '   Updating The Tables for Non ZERO SI incase not changed.
                            If oRow("Period") < 30 Or oRow("Period") Mod 30 <> 0 Then
                                oRow("NextMaturityDate") = DateAdd(DateInterval.Day, oRow("Period"), oRow("NextMaturityDate"))
                                ' For periods under 3 days, a date still in the past after one
                                ' step jumps to tomorrow. This avoids firing repeatedly to catch
                                ' up on missed days.
                                If oRow("Period") < 3 And oRow("NextMaturityDate") < ThisDate Then
                                    oRow("NextMaturityDate") = DateAdd(DateInterval.Day, 1, ThisDate)
                                End If
                            Else
                                oRow("NextMaturityDate") = DateAdd(DateInterval.Month, Int(oRow("Period") / 30), oRow("NextMaturityDate"))
                            End If
                            oRow("LastExecutedOn") = ThisDate
                        End If
                    End If
                End If
' Every row arrives here, whether it was executed, skipped or short. Row-level temporaries are
' cleared so the next row starts fresh.
EndLoop:
                tmpRows = Nothing
                objLien = Nothing
                If Not m Is Nothing Then
                    m.Rows.Clear()
                    m.Clear()
                    m.Dispose()
                    m = Nothing
                End If
                If bGood = True Then
                    ' A short SI moves to its next date only once its grace days have passed. For
                    ' example, due on the 10th with grace 3 stays due on the 12th and is retried,
                    ' and is advanced on the 13th. The step rules match the rescheduling of an
                    ' executed SI.
                    If DateAdd(DateInterval.Day, MinBalance, oRow("NextMaturityDate")) <= ThisDate Then
                        If lngBankReverseMonth < 30 Or lngBankReverseMonth Mod 30 <> 0 Then
                            oRow("NextMaturityDate") = DateAdd(DateInterval.Day, lngBankReverseMonth, oRow("NextMaturityDate"))
                            If lngBankReverseMonth < 3 And oRow("NextMaturityDate") < ThisDate Then
                                oRow("NextMaturityDate") = DateAdd(DateInterval.Day, 1, ThisDate)
                            End If
                        Else
                            oRow("NextMaturityDate") = DateAdd(DateInterval.Month, Int(lngBankReverseMonth / 30), oRow("NextMaturityDate"))
                        End If
                    End If
                    ' The unexecution charge is posted on every short run, including runs inside
                    ' the grace window. It needs a non-zero charge on the row and a charge account
                    ' for this debit account and branch.
                    intBMAcntNoExec = objCharges.GetPlAcNoForChg(EnumCharges.ChargesEnum.chgSIUnExecutionCharges, oRow("DebitAcno"), oRow("BranchCode"))
                    If Not (IsDBNull(oRow("UnExecutionChg"))) AndAlso oRow("UnExecutionChg") <> 0 And intBMAcntNoExec <> 0 Then
                        InitSIDailyTrn(objDailyTransactions, ThisDate, NodeID, UserId)
                        objDailyTransactions.FundsTrf = 0
                        If objDailyTransactions.Accounts.GetRecord(oRow("DebitAcno"), Nothing, 0, 0, True, True) Then
                            objDailyTransactions.Amount = oRow("UnExecutionChg")
                            objDailyTransactions.AcNo = oRow("DebitAcno")
                            objDailyTransactions.BranchCode = oRow("BranchCode")
                            objDailyTransactions.AcType = gAccountType(oRow("DebitAcno"))
                            objDailyTransactions.TrnType = TransactionTypeEnum.Withdrawal
                            objDailyTransactions.LedgerNumber = objDailyTransactions.Accounts.Ledger
                            objDailyTransactions.CrDr = EnumClass.TransactionNatureEnum.Debit
                            objDailyTransactions.Particulars = "SI No.: " & oRow("Code") & " SI Unexecution Charges"
                            objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.PaymentVoucher
                            objDailyTransactions.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End If
                        If objDailyTransactions.Accounts.GetRecord(intBMAcntNoExec, Nothing, 0, 0, True, True) Then
                            objDailyTransactions.Amount = oRow("UnExecutionChg")
                            objDailyTransactions.AcNo = intBMAcntNoExec
                            objDailyTransactions.BranchCode = oRow("BranchCode")
                            objDailyTransactions.TrnType = TransactionTypeEnum.Withdrawal
                            objDailyTransactions.AcType = gAccountType(intBMAcntNoExec)
                            objDailyTransactions.LedgerNumber = objDailyTransactions.Accounts.Ledger
                            objDailyTransactions.CrDr = EnumClass.TransactionNatureEnum.Credit
                            objDailyTransactions.Particulars = "SI No.: " & oRow("Code") & " SI Unexecution Charges"
                            objDailyTransactions.VoucherType = EnumClass.VoucherTypesEnum.PaymentVoucher
                            objDailyTransactions.ServiceTaxVoucherInfo = oRow("STUnExecChgVoucherInfo") & ""
                            objDailyTransactions.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                            objDailyTransactions.ServiceTaxVoucherInfo = ""
                        End If

                    End If
                End If
                ' Writes back the next date, last executed date, charges and charge voucher info
                ' for every row. Rows skipped for reasons other than a shortage keep their old
                ' next date, so they come up again next run.
                objStNew.UpdateSIExecutionDate(oRow("Code"), oRow("NextMaturityDate"), oRow("LastExecutedOn"), Val(oRow("SIcharges") & ""), Trim(oRow("STSIChargesVoucherInfo") & ""))

                ' An alert is raised whenever the message is non-empty, unless it mentions a
                ' closed account. The check is case-insensitive through ToUpper, so both closed
                ' credit accounts and closed credit deposits are left without an alert.
                If msgSB.ToString.Trim.Length > 0 AndAlso msgSB.ToString.Trim.ToUpper.Contains("IS CLOSED") = False Then
                    alert.GenerateSINotExecuteAlerts(oRow("DebitAcno"), oRow("Code"), msgSB.ToString, NodeID, UserId)
                End If

            Next
            dsTmp = Nothing
            strEventMsg = GetBusinessMessage(BusinessResource.CommonResource, "Msg1384")
            RaiseEvent StandingInstructionsEvent(strEventMsg)
            ' All transactions built on the shared object during the loop are saved in this single
            ' call, after every row is done.
            objDailyTransactions.SaveAll()


            siExecute = True
            alert = Nothing
            objStNew = Nothing
            objActype = Nothing
            objDailyTransactions = Nothing
            objLockerAccount = Nothing
            objRemParam = Nothing
            objParam = Nothing

            tmpRows = Nothing
            objLien = Nothing
            If Not m Is Nothing Then
                m.Rows.Clear()
                m.Clear()
                m.Dispose()
                m = Nothing
            End If


        Catch ex As Exception
            ' The exception is wrapped with the method and module names and rethrown to the
            ' caller.
            Throw LANVOVEXError(ex, "siExecute", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Resets the shared transaction object and applies the defaults every SI posting needs. The
    ''' entry is new, dated to the working date, already authorised by the given node and user,
    ''' system generated and marked as SI-origin. Callers set the account-specific fields
    ''' afterwards.
    ''' </summary>
    Private Sub InitSIDailyTrn(ByVal pDailyTrn As bDailyTransactions, ByVal pTrnDate As Object, ByVal pNodeID As Integer, ByVal pUserId As Integer)
        pDailyTrn.InitTrn()
        pDailyTrn.TransactionCode = 0                 '0 for New Trn
        pDailyTrn.TrnDate = pTrnDate
        pDailyTrn.Authorised = AuthorisedEnum.Authorised
        pDailyTrn.AuthorisationTime = Now
        pDailyTrn.AuthorisationNode = pNodeID
        pDailyTrn.EntryNode = pNodeID
        pDailyTrn.OperatorID = pUserId
        pDailyTrn.Supervisor = pUserId
        pDailyTrn.SystemGenerated = SystemGeneratedEnum.SystemGenerated
        pDailyTrn.VoucherTakenFrom = EnumClass.ModuleTypesEnum.SI
        pDailyTrn.TrnProcessType = EnumClass.TransProcessEnum.SI
    End Sub

End Class
