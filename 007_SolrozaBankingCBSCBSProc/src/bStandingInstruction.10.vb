' Executes the standing instructions (SIs) that are due for a branch on its working date. Each
' pending SI row is checked against the debit balance, the minimum balance, the multiple-of
' rounding, any SI charges and the state of the credit target. The row is then posted as a source
' leg and a target leg through one shared bDailyTransactions object, followed by optional SI
' charge legs. A failed row collects alert text, may post an unexecution charge, and moves its
' next date only once its grace days have run out. All edited rows are written back to the SI
' table in one call, and then SaveAll is called once; an exception skips both.
Imports System.Text
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.EnumCharges


Partial Public Class bStandingInstruction
    Inherits BusinessCommon

#Region " Pretected Functions & Subs "

    ''' <summary>
    ''' Runs every due SI for the branch, or only SiCode when given. It returns True only after all
    ''' rows, the SI table write-back and SaveAll have completed.
    ''' </summary>
    Public Function siExecuteARS(ByVal lgBranchId As Integer, ByVal SiCode As Integer, ByVal NodeID As Integer, ByVal UserId As Integer) As Boolean
        '<EhHeader>
        Try
            '</EhHeader>
            Dim bChg As bChargeCalc = New bChargeCalc
            ' Holds the debit deposit's scheme nature. It stays "" for non-deposit debits, and the
            ' SI charge leg later tests it for "D" to choose the deposit substitution voucher and
            ' the deposit ledger update.
            Dim strDebitDepositNature As String
            ' Set only when CreditTO 1 credits a deposit. A value of "R" selects the renewal
            ' voucher, skips SaveDepositTransaction and triggers the cross-branch installment
            ' update.
            Dim strCreditDepositNature As String
            ' True marks an SI that failed a balance or charge check. It decides whether the date
            ' moves after the grace days and whether an unexecution charge is posted. Plain skips
            ' and target failures leave it False.
            Dim blnFound As Boolean
            Dim BaseType As BaseTypeEnum
            Dim BaseTypeCredit As BaseTypeEnum
            ' Running total that the debit balance must cover. It starts at netAmt, SI charges are
            ' added when a charge PL account exists, and for a locker target the service tax on
            ' the fine is added as well.
            Dim itemChg As Decimal
            Dim itemSiCharges As Decimal
            Dim netAmt As Decimal
            Dim WorkingDate As Object
            ' Found per row for SI charges. On the failure path it is overwritten with the PL
            ' account for unexecution charges, and the next row looks it up again.
            Dim plAcNoForSICharges As Double
            ' Collects every message for the current row. Any non-blank text at the end of the row
            ' raises one not-executed alert, whether the row failed or was skipped.
            Dim strUnExecuteAlerts As New StringBuilder
            ' Deposit number for the debit leg: 1 for deposit debits and 0 for every other base
            ' type. It is reset for each row.
            Dim tempDepositNumber As Short

            ' The same object both supplies the pending rows and, after the loop, writes the
            ' edited rows back.
            Dim rsSI As New CBSData.dStandingInstruction
            Dim bAcType As New bAccountType
            ' One object carries every leg of every row. Each leg overwrites only the fields it
            ' sets, so a field not set again keeps the previous leg's value; InitSIDailyTrn is
            ' called before each SI's postings and before an unexecution charge.
            Dim bDailyTrans As New bDailyTransactions
            ' Loaded while a locker target is being checked. Its DueDate is reused later as the
            ' base for the new locker PeriodTo.
            Dim bLocker As New bLockerAccount
            Dim bRemPara As New bRemitParameters
            Dim bPara As New bBankParameters
            Dim bBran As New bLockerBranchParameter
            ' A second bChargeCalc. This one computes run-time SI charges and service tax, while
            ' bChg only looks up charge PL accounts.
            Dim bMisc As New bChargeCalc
            ' Created only for lien-marked deposit debits and released at the end of every row.
            Dim AL As dLien
            Dim bMaster As bAccountMaster
            ' End of the financial year used for the locker fine day count. It is always a 31
            ' March.
            Dim rDateTill As Date
            Dim sDurationTo As Integer
            ' Locker rent pro-rated over PerDays. It is the base on which service tax is computed.
            Dim rFineAmount As Decimal
            Dim lSTPattern As New STaxPatterns
            ' Raises one not-executed alert per row whose alert text is non-blank.
            Dim SINotExecuteAlerts As New dCustomerAlerts
            Dim rsLien As DataTable
            Dim rLienRowsCollection() As DataRow
            ' Period copied before any jump so the failure path can still move the date after
            ' control reaches GoForNextBlock.
            Dim dRemPeriod As Short
            Dim dGracePeriod As Short
            Dim PerDays As Integer
            ' Created on the first loan or RRB cash credit repayment and then reused for later
            ' rows.
            Dim uDailyTrans As uDailyTransactions = Nothing
            Dim remType As RemittanceParam
            ' Refers to the same DataTable as rsMain. Its row count decides whether the write-back
            ' runs.
            Dim dtpSI As DataTable
            Dim rowSI As DataRow
            Dim bGLPL As bBranchGLPL
            ' Created fresh for each cross-branch recurring deposit update and released right
            ' after it.
            Dim bDeposit As bDepositMaster

            ' A branch id of 0 is replaced by 9999 before the working date and the pending SI list
            ' are fetched.
            If lgBranchId = 0 Then lgBranchId = 9999

            ' Progress messages are raised through StandingInstructionsEvent. Per-SI messages end
            ' in "|".
            RaiseEvent StandingInstructionsEvent(GetBusinessMessage(BusinessResource.CommonResource, "Msg1378"))

            ' Loads bank parameters. BankNature selects the RRB cash credit repayment path, and
            ' WorkingDate and YearEndDate drive the locker fine.
            bPara.GetRecord()
            Dim lgBankType As Byte
            lgBankType = bPara.BankNature

            RaiseEvent StandingInstructionsEvent("Getting Pending list of SI Execution")

            ' Uses the branch id after the 0 to 9999 substitution. The same working date is used
            ' as the transaction date, in the maturity checks and in the next-date arithmetic.
            WorkingDate = FetchWorkingDate(lgBranchId)
            ' A SiCode of 0 is passed through unchanged; the filter it applies is decided by
            ' GetSiExecuteRecordsARS. The returned table is kept in rsMain, which is not a local
            ' of this method.
            rsMain = rsSI.GetSiExecuteRecordsARS(lgBranchId, SiCode, WorkingDate)
            dtpSI = rsMain
            ' Each row is handled in full (validation, postings and date update) before the next
            ' row starts. Control always leaves the row through GoForNextBlock.
            For Each rowSI In rsMain.Rows
                ' The charge PL account is looked up again for each row because it depends on the
                ' row's branch. A result of 0 means SI charges are neither added to the required
                ' balance nor posted.
                plAcNoForSICharges = bChg.GetPlAcNoForChg(ChargesEnum.chgSICharges, 0, rowSI("BranchCode"))
                ' The alert text is cleared for each row so one SI's messages do not reach another
                ' SI's alert.
                strUnExecuteAlerts.Remove(0, strUnExecuteAlerts.Length)
                strUnExecuteAlerts.Length = 0

                blnFound = False
                ' Period and GracePeriod are read before any branch can jump to GoForNextBlock,
                ' because the failure path needs them there. A null value counts as 0.
                dRemPeriod = IIf(IsDBNull(rowSI("Period")) = True, 0, rowSI("Period"))

                ' A grace of 0 lets a failed SI move its date on the first failing run.
                dGracePeriod = IIf(IsDBNull(rowSI("GracePeriod")) = True, 0, rowSI("GracePeriod"))
                strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1379"), rowSI("Code")) & "|"
                RaiseEvent StandingInstructionsEvent(strEventMsg)


                ' The debit base type decides how the available balance is computed and whether
                ' the negative-balance check applies.
                BaseType = rowSI("DrBaseType")

                ' Reset for every row so that a deposit debit's nature and number do not carry
                ' over to a later non-deposit row.
                strDebitDepositNature = ""
                tempDepositNumber = 0
                ' Deposit debits always use deposit number 1. Only scheme nature "D" goes on. Any
                ' other nature, or a closed deposit, is skipped with no alert, no date change and
                ' no charge.
                If BaseType = BaseTypeEnum.Deposit Then
                    tempDepositNumber = 1
                    ' The scheme nature comes from the debit account type.
                    strDebitDepositNature = GetSchemeNature(rowSI("DrAcType"))
                    If strDebitDepositNature = "D" Then
                        If rowSI("drDepStatus") = AccountStatusEnum.AccountClosed Then
                            GoTo GoForNextBlock
                        End If

                        'Deposit Substitution
                        If rowSI("DrLien") = 1 Then
                            'Lien Account 
                            If AL Is Nothing = True Then AL = New dLien
                            ' Lien rows are read for deposit number 1 of the debit account.
                            rsLien = AL.GetList(rowSI("DebitAcno"), tempDepositNumber, Nothing)
                            ' At least one lien row on the debit deposit must pass this filter.
                            ' Otherwise the alert text is recorded and the SI is skipped with
                            ' blnFound still False, so the alert is raised but no unexecution
                            ' charge is posted and the next date is not moved.
                            rLienRowsCollection = rsLien.Select("LienForAccount=" & rowSI("CreditAcno") & " and (indicator is null or indicator=0)")
                            If rLienRowsCollection.Length = 0 Then
                                strUnExecuteAlerts.Append("SI Credit Account Not Match with Lien Credit Account.")
                                GoTo GoForNextBlock
                            End If
                        End If
                    Else
                        GoTo GoForNextBlock
                    End If
                End If
                ' A closed debit account gets no posting, no alert and no date change.
                If rowSI("DrAcStatus") = AccountStatusEnum.AccountClosed Then
                    'Account Closed
                Else
                    ' Every branch below assigns av, so no value from an earlier row is used.
                    Dim av As Decimal
                    If BaseType = BaseTypeEnum.Deposit Then
                        ' Available amount for a deposit is the deposit amount less part
                        ' withdrawals and penal amount.
                        av = rowSI("DrDepositAmount") - rowSI("DrPartWithdrawal") - rowSI("drPenalAmount")
                    ElseIf BaseType = BaseTypeEnum.bstBadLoans Then
                        ' Bad loans take the branch GL/PL closing balance and are exempt from the
                        ' negative-balance check just below.
                        bGLPL = New bBranchGLPL
                        If bGLPL.GetRecord(rowSI("Branchcode"), rowSI("DebitAcno")) = True Then
                            av = bGLPL.ClosingBalance
                        Else
                            av = 0
                        End If
                    Else
                        'Other base type
                        If bMaster Is Nothing = True Then bMaster = New bAccountMaster
                        ' A debit account that is not found gives av 0, so a non-zero SI amount
                        ' then fails the amount checks.
                        If bMaster.GetRecord(rowSI("DebitAcno"), True) = True Then
                            ' For other base types, for example, a clear balance of 1000, no
                            ' interest and a drawing power of 500 give 1500 available.
                            av = bMaster.ClearBalance + bMaster.AccumulatedInt + bMaster.PenalInterest + bMaster.DrawingPower
                        Else
                            av = 0
                        End If

                    End If
                    'added 29/08/2005
                    If av < 0 And BaseType <> BaseTypeEnum.bstBadLoans Then
                        ' A negative balance fails the SI before any amount check. The message
                        ' quotes the SI Amount rather than a shortfall, and Val turns a null
                        ' Amount into 0.00.
                        strUnExecuteAlerts.Append("Balance short " & Val(rowSI("Amount") & "").ToString("0.00") & " in A/c " & rowSI("DebitAcno") & ".")
                        blnFound = True
                    Else
                        BaseTypeCredit = rowSI("crBaseType")
                        strCreditDepositNature = ""
                        ' Val on the text form gives 0 for a null or non-numeric Amount.
                        netAmt = Val(rowSI("Amount").ToString)
                        ' A null DepositNumber is stored back as 0, so the later assignment to
                        ' bDailyTrans.DepositNumber gets a number.
                        rowSI("DepositNumber") = IIf(IsDBNull(rowSI("DepositNumber")), 0, rowSI("DepositNumber"))
                        ' Fixed SIs may sweep the balance and round it, and they get run-time
                        ' charges. Other SIs use the stored amount and are checked against a
                        ' non-zero minimum balance.
                        If rowSI("FixedVariable") = SITypeEnum.sitFixed Then
                            'Fixed                                                                              
                            If netAmt = 0 Then
                                ' A fixed amount of 0 sweeps everything above MinBalance. For
                                ' example, av 5000 and MinBalance 1000 give netAmt 4000, while av
                                ' 1000 and MinBalance 1000 give 0, which is below 1 and fails.
                                netAmt = av - (IIf(IsDBNull(rowSI("Minbalance")), 0, rowSI("MinBalance")))
                                If netAmt < 1 Then
                                    strUnExecuteAlerts.Append("Balance short " & Math.Abs(netAmt).ToString("0.00") & " in A/c " & rowSI("DebitAcno") & ".")

                                    ' The second message is added only for a positive minimum
                                    ' balance.
                                    If (Val(rowSI("MinBalance") & "")) > 0 Then
                                        strUnExecuteAlerts.Append("Balance less than SI Minimum Balance.")
                                    End If

                                    blnFound = True
                                    GoTo GoForNextBlock
                                End If
                            End If
                            ' Rounds the amount down to a whole multiple, but only when it exceeds
                            ' MultipleOf. For example, 4250 with MultipleOf 1000 gives 4 * 1000 =
                            ' 4000. The \ operator rounds both operands to whole numbers before
                            ' dividing.
                            If Val(rowSI("MultipleOf").ToString) <> 0 And netAmt > Val(rowSI("MultipleOf").ToString) Then
                                netAmt = (netAmt \ Val(rowSI("MultipleOf").ToString)) * Val(rowSI("MultipleOf").ToString)
                            End If
                            'Added on(06/09/2005) when there is no single charges and calculated AS per STD Tran.
                            If plAcNoForSICharges = 0 Then
                                ' SIcharges is recomputed from the charge pattern and sub-pattern
                                ' for the final netAmt, with the branch and service tax voucher
                                ' info. The value is written back with the row and is the amount
                                ' the charge legs post.
                                rowSI("SIcharges") = bMisc.GetRunTimeChgForPatternSubPattern(0, ChargesEnum.chgSICharges, rowSI("SIChargesCode").ToString, rowSI("SICHGSubPatt").ToString, plAcNoForSICharges, netAmt, 0, rowSI("BranchCode"), False, False, 0, 0, "", rowSI("STSIChargesVoucherInfo") & "", 0, False, 0, 0)
                            Else
                                rowSI("SIcharges") = bMisc.GetRunTimeChgForPatternSubPattern(0, ChargesEnum.chgSICharges, rowSI("SIChargesCode").ToString, rowSI("SICHGSubPatt").ToString, 0, netAmt, 0, rowSI("BranchCode"), False, False, 0, 0, "", rowSI("STSIChargesVoucherInfo") & "", 0, False, 0, 0)

                            End If

                        ElseIf Val(rowSI("MinBalance") & "") <> 0 Then
                            ' For a non-fixed SI, av less MinBalance must cover the amount. For
                            ' example, av 3000, MinBalance 1000 and netAmt 2500 leave 2000, a
                            ' shortfall of 500.
                            If ((av - Val(rowSI("Minbalance") & "")) < netAmt) Then
                                strUnExecuteAlerts.Append("Balance short " & Math.Abs((av - Val(rowSI("Minbalance") & "")) - netAmt).ToString("0.00") & " in A/c " & rowSI("DebitAcno") & ".")

                                ' A negative MinBalance makes the test easier to pass and takes
                                ' the plain message.
                                If (Val(rowSI("MinBalance") & "")) > 0 Then
                                    strUnExecuteAlerts.Append("Balance minus SI Mininum balance less than SI Amount.")
                                Else
                                    strUnExecuteAlerts.Append("Balance less than SI Amount.")
                                End If

                                blnFound = True
                                GoTo GoForNextBlock
                            End If
                        End If

                        ' This also rejects any amount below 0.001, so a variable SI with no
                        ' amount fails here.
                        If av < netAmt Or netAmt < 0.001 Then
                            ' For example, av 800 and netAmt 1000 give the text "Balance short
                            ' 200.00".
                            strUnExecuteAlerts.Append("Balance short " & Math.Abs(av - netAmt).ToString("0.00") & " in A/c " & rowSI("DebitAcno") & ".")
                            strUnExecuteAlerts.Append("Balance less than SI Amount.")
                            blnFound = True
                        Else
                            itemChg = netAmt
                            If plAcNoForSICharges <> 0 Then
                                ' Charges count toward the required balance only when a PL account
                                ' exists to receive them, which matches the posting condition for
                                ' SI charges further down.
                                itemChg += IIf(IsDBNull(rowSI("SIcharges")), 0, rowSI("SICharges"))
                                If av < netAmt + IIf(IsDBNull(rowSI("SIcharges")), 0, rowSI("SICharges")) Then

                                    ' For example, av 1000, netAmt 950 and charges 100 need 1050,
                                    ' so the SI fails.
                                    strUnExecuteAlerts.Append("Balance short " & Math.Abs((av - netAmt) + Val(rowSI("SICharges") & "")).ToString("0.00") & " in A/c " & rowSI("DebitAcno") & ".")
                                    strUnExecuteAlerts.Append("Balance plus SI Charges less than SI Amount.")
                                    blnFound = True
                                    GoTo GoForNextBlock
                                End If
                            End If
                            ' CreditTO 1 credits an account; 2 to 6 are remittances. This first
                            ' Select only validates the target.
                            Select Case rowSI("CreditTO")

                                Case 1
                                    ' This relies on the numeric order of BaseTypeEnum: only base
                                    ' types below bstProfitAndLoss get these status checks and the
                                    ' account posting in the second Select.
                                    If BaseTypeCredit < BaseTypeEnum.bstProfitAndLoss Then
                                        ' Closed targets and matured or fully paid deposits are
                                        ' skipped with alert text but without blnFound, so the
                                        ' date does not move and no unexecution charge is posted.
                                        If rowSI("CRAcStatus") = AccountStatusEnum.AccountClosed Then
                                            'Closed Account
                                            strUnExecuteAlerts.Append("Credit Account " & rowSI("CreditAcNo") & "  is Closed.")
                                            GoTo GoForNextBlock
                                        ElseIf BaseTypeCredit = BaseTypeEnum.Deposit Then
                                            If rowSI("crDepStatus") = AccountStatusEnum.AccountClosed Then
                                                strUnExecuteAlerts.Append("Credit Deposit " & rowSI("CreditAcNo") & "/" & rowSI("DepositNumber") & " is Closed.")
                                                GoTo GoForNextBlock
                                            ElseIf CDate(WorkingDate) >= CDate(rowSI("crMaturityDate")) Then
                                                strUnExecuteAlerts.Append("Credit Deposit " & rowSI("CreditAcNo") & "/" & rowSI("DepositNumber") & " is Matured.")
                                                GoTo GoForNextBlock
                                            End If
                                            If GetSchemeNature(rowSI("crAcType")) = "R" Then
                                                ' A recurring deposit whose paid installments have
                                                ' reached its period in months takes no more
                                                ' credits.
                                                If (rowSI("crPaidInstallment") >= rowSI("crPeriodMonth")) Then
                                                    strUnExecuteAlerts.Append("Credit Deposit " & rowSI("CreditAcNo") & "/" & rowSI("DepositNumber") & " Paid Intallments over.")
                                                    GoTo GoForNextBlock
                                                End If

                                            End If


                                        End If

                                    ElseIf BaseTypeCredit = BaseTypeEnum.bstLockerSecurityAccount Then
                                        ' A locker record that is not found skips the SI without
                                        ' an alert.
                                        If bLocker.GetRecord(rowSI("CreditAcno")) = False Then GoTo GoForNextBlock
                                        ' The fine and the extra balance check apply only when
                                        ' both the branch locker parameter and its service tax
                                        ' pattern are found; otherwise the SI goes on with the
                                        ' plain checks.
                                        If bBran.GetRecord(bLocker.BranchCode, bLocker.LockerType) = True AndAlso lSTPattern.GetRecord(bBran.ServicePatternNo) = True Then

                                            Dim rdate As Date, rPeriod As Integer, tillDate As Date, totalCharges As Decimal


                                            ' DueDate, the rent Period and the year-end date are
                                            ' taken from the locker and the bank parameters.
                                            rdate = bLocker.DueDate
                                            rPeriod = bLocker.Period
                                            tillDate = bPara.YearEndDate
                                            ' Year end for the fine is 31 March. A working date
                                            ' from January to March uses the same year, and any
                                            ' later month uses the next year.
                                            Select Case Month(bPara.WorkingDate)
                                                Case 1, 2, 3
                                                    ' A working date from January to March gives 31
                                                    ' March of the same year, so a locker due in
                                                    ' February gets the days up to that 31 March.
                                                    rDateTill = "31-Mar-" & Year(bPara.WorkingDate) & ""
                                                Case Else
                                                    rDateTill = "31-Mar-" & Year(DateAdd(DateInterval.Year, 1, bPara.WorkingDate)) & ""
                                            End Select

                                            sDurationTo = DateDiff(DateInterval.Day, FormatDateForDB(rdate), FormatDateForDB(bPara.WorkingDate))

                                            If sDurationTo >= 365 Then
                                                sDurationTo = Fix(sDurationTo / 365)
                                            Else
                                                sDurationTo = 0
                                            End If
                                            If sDurationTo > 0 Then
                                                totalCharges = (sDurationTo + 1) * bLocker.LockerRent
                                            Else
                                                totalCharges = bLocker.LockerRent
                                            End If

                                            ' PerDays is set only when the locker DueDate is
                                            ' before the bank's YearEndDate.
                                            If CDate(bLocker.DueDate) < tillDate Then
                                                PerDays = DateDiff(DateInterval.Day, bLocker.DueDate, rDateTill)
                                            End If

                                            If PerDays > 0 Then
                                                ' The fine is the rent pro-rated by days. For
                                                ' example, a rent of 1200 for 73 days gives 1200 *
                                                ' 73 / 365 = 240.
                                                rFineAmount = Val(Val(bLocker.LockerRent) * PerDays / 365)
                                            Else
                                                rFineAmount = 0
                                            End If

                                            ''add servicetax "" and commision "0" is hard coded 
                                            itemSiCharges = bMisc.GetServicetaxNew(Val(bBran.ServiceCode), Val(bBran.ServicePatternNo), 0, WorkingDate, rFineAmount, "", False, 0, False, 0, False)
                                            itemChg += itemSiCharges
                                            ' For example, av 1000 against netAmt 1000 plus tax 50
                                            ' needs 1050, so the SI fails and the charge path
                                            ' runs.
                                            If av < itemChg Then
                                                strUnExecuteAlerts.Append("Balance short " & (av - itemChg).ToString("0.00") & " in A/c " & rowSI("CreditAcNo") & ".")
                                                strUnExecuteAlerts.Append("Balance plus SI Charges/S.Tax less than SI Amount.")
                                                blnFound = True
                                                GoTo GoForNextBlock
                                            End If

                                        End If
                                    End If

                                Case 2, 3, 4, 5, 6 'MT, CPO, CP and HO
                                    ' CreditTO 2 and 5 share the mail transfer parameter; only the
                                    ' later voucher type tells them apart.
                                    If rowSI("CreditTO") = 2 Or rowSI("CreditTO") = 5 Then
                                        strUnExecuteAlerts.Append("MT/TT ")
                                        remType = RemittanceParam.Mail_Transfer
                                    ElseIf rowSI("CreditTO") = 3 Then
                                        remType = RemittanceParam.DemandDraft
                                        strUnExecuteAlerts.Append("Demand draft ")
                                    ElseIf rowSI("CreditTO") = 4 Then
                                        remType = RemittanceParam.PayOrder
                                        strUnExecuteAlerts.Append("Pay Order ")
                                    ElseIf rowSI("CreditTO") = 6 Then
                                        remType = RemittanceParam.GL
                                        strUnExecuteAlerts.Append("Head Office ")
                                    End If
                                    ' The branch-specific label already appended becomes the start
                                    ' of the not-found message.
                                    If bRemPara.GetRecord(9999, remType, rowSI("CreditAcno")) = False Then
                                        strUnExecuteAlerts.Append("Remittance Account Not Found.")
                                        GoTo GoForNextBlock
                                    End If

                                ' An unknown CreditTO is skipped with no alert, no date change and
                                ' no charge.
                                Case Else
                                    GoTo GoForNextBlock
                            End Select

                            ' This point is reached only after every check has passed. The
                            ' postings that follow are not undone if a later step throws.
                            strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1380"), rowSI("Code")) & "|"
                            RaiseEvent StandingInstructionsEvent(strEventMsg)

                            ' Called with the working date, node and user before any leg of this
                            ' SI is filled in.
                            InitSIDailyTrn(bDailyTrans, WorkingDate, NodeID, UserId)
                            bDailyTrans.TrnType = TransactionTypeEnum.Transfer
                            bDailyTrans.BranchCode = rowSI("BranchCode")
                            ' Deposit debits of scheme nature D post as deposit substitution;
                            ' every other debit posts as a contra voucher.
                            If BaseType = BaseTypeEnum.Deposit And bDailyTrans.Accounts.AccountType.SchemeNature = "D" Then
                                bDailyTrans.VoucherType = VoucherTypesEnum.vtfDPositSubstitution
                            Else
                                bDailyTrans.VoucherType = VoucherTypesEnum.ContraVoucher
                            End If
                            bDailyTrans.Amount = netAmt
                            bDailyTrans.AcNo = rowSI("DebitAcno")
                            bDailyTrans.BranchCode = rowSI("BranchCode")
                            ' The debit leg uses the per-row deposit number, which is 1 for
                            ' deposits and 0 otherwise.
                            bDailyTrans.DepositNumber = tempDepositNumber
                            bDailyTrans.AcType = rowSI("drAcType")
                            bDailyTrans.LedgerNumber = rowSI("drLedger")
                            ' Throughout this method the source leg is posted with tnfCredit and
                            ' the target, PL and remittance legs with tnfDebit.
                            bDailyTrans.CrDr = TransactionNatureEnum.tnfCredit
                            bDailyTrans.Particulars = "SI No : " & rowSI("Code") & " " & rowSI("DebitParticulars")
                            bDailyTrans.InsertUpdateRecord(DataUpdateEnum.Insert)

                            ' A substitution deposit also needs its deposit ledger updated.
                            ' Overdue deposits go through their own save routine.
                            If BaseType = BaseTypeEnum.Deposit And bDailyTrans.Accounts.AccountType.SchemeNature = "D" Then
                                ' The deposit master is read for the same account and deposit
                                ' number so the ledger routine works on that deposit.
                                bDailyTrans.Accounts.DepositMaster.GetRecord(rowSI("DebitAcno"), tempDepositNumber, 0, Nothing, 0, 0)
                                If bDailyTrans.Accounts.DepositMaster.IsOverdue Then
                                    bDailyTrans.SaveDepositTransactionForOverdue(0)
                                Else
                                    bDailyTrans.SaveDepositTransaction(0, False, 0)
                                End If
                            End If
                            strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1381"), rowSI("Code")) & "|"
                            RaiseEvent StandingInstructionsEvent(strEventMsg)


                            ' The first Select on CreditTO only validates; this one posts the
                            ' target leg. A CreditTO value must be handled the same way in both,
                            ' or a debit already posted above is left without its matching credit.
                            Select Case rowSI("CreditTO")

                                ' The second Select reuses the validation results: BaseTypeCredit,
                                ' bLocker and, for remittances, a fresh remittance parameter
                                ' lookup.
                                Case 1

                                    If BaseTypeCredit < BaseTypeEnum.bstProfitAndLoss Then
                                        bDailyTrans.Amount = netAmt
                                        bDailyTrans.AcNo = rowSI("CreditAcno")
                                        bDailyTrans.BranchCode = rowSI("BranchCode")
                                        bDailyTrans.AcType = rowSI("CrAcType")
                                        ' DepositNumber was normalised to 0 for null values before
                                        ' this point, so the assignment gets a number.
                                        bDailyTrans.DepositNumber = rowSI("DepositNumber")
                                        bDailyTrans.LedgerNumber = rowSI("crLedger")
                                        bDailyTrans.CrDr = TransactionNatureEnum.tnfDebit
                                        bDailyTrans.Particulars = "SI No : " & rowSI("Code") & " " & rowSI("CreditParticulars")
                                        ' Deposit credits keep the voucher type from the debit leg
                                        ' until the renewal rule below, loan credits become paid
                                        ' vouchers, and other accounts use contra vouchers.
                                        If BaseTypeCredit = BaseTypeEnum.Deposit Then
                                            strCreditDepositNature = GetSchemeNature(rowSI("CrAcType"))
                                        ElseIf BaseTypeCredit = BaseTypeEnum.LoanAccounts Then
                                            bDailyTrans.VoucherType = VoucherTypesEnum.vtfPAIDVoucher
                                        Else
                                            bDailyTrans.VoucherType = VoucherTypesEnum.ContraVoucher
                                        End If

                                        Dim GLPalType As GLPLAccountNatureEnum

                                        ' A credit to an account-payable GL is turned into a DD
                                        ' voucher carrying pay order details, crossed, with the
                                        ' operator as both signatories.
                                        If bDailyTrans.AcType = 1 Then
                                            ' The nature of the GL account decides whether the
                                            ' credit becomes a pay order instrument.
                                            GLPalType = gAccountNature(bDailyTrans.AcNo)
                                            If GLPalType = GLPLAccountNatureEnum.pnAccountPayableGL Then
                                                bDailyTrans.VoucherType = VoucherTypesEnum.DemandDraft
                                                bDailyTrans.RemitDetails.Acno = bDailyTrans.AcNo
                                                bDailyTrans.RemitDetails.AuthoriseSign1 = UserId
                                                bDailyTrans.RemitDetails.AuthoriseSign2 = UserId

                                                bDailyTrans.RemitDetails.BCRemarks = "S.I. " & rowSI("Code") & " " & rowSI("Remarks")
                                                bDailyTrans.RemitDetails.BranchCode = bDailyTrans.BranchCode
                                                bDailyTrans.RemitDetails.CrossMarking = 1
                                                ' A null remitting branch falls back to the SI's own
                                                ' branch.
                                                bDailyTrans.RemitDetails.RemBranchCode = IIf(IsDBNull(rowSI("RemBranchCode")), rowSI("BranchCode"), rowSI("RemBranchCode"))
                                                bDailyTrans.RemitDetails.Favouring = rowSI("Favouring")
                                                bDailyTrans.RemitDetails.RemmiterName = rowSI("crName")
                                                bDailyTrans.RemitDetails.SUBTRCODE = "PO"
                                                bDailyTrans.RemitDetails.TrnDate = bDailyTrans.TrnDate

                                                bDailyTrans.PayOrderDetails.Acno = bDailyTrans.AcNo
                                                bDailyTrans.PayOrderDetails.AccountParticular = "S.I. " & rowSI("Code") & " " & rowSI("Remarks")

                                                bDailyTrans.PayOrderDetails.Amount = bDailyTrans.Amount
                                                bDailyTrans.PayOrderDetails.AuthoSign1 = UserId
                                                bDailyTrans.PayOrderDetails.AuthoSign2 = UserId

                                                bDailyTrans.PayOrderDetails.BranchCode = bDailyTrans.BranchCode
                                                bDailyTrans.PayOrderDetails.CrDr = bDailyTrans.CrDr
                                                bDailyTrans.PayOrderDetails.CrossingMarking = 1
                                                bDailyTrans.PayOrderDetails.Favouring = rowSI("Favouring")

                                                bDailyTrans.PayOrderDetails.Operator_Renamed = UserId

                                                bDailyTrans.PayOrderDetails.PrintedStatus = 0
                                                bDailyTrans.PayOrderDetails.RemmitterName = rowSI("crName")
                                                bDailyTrans.PayOrderDetails.Status = 0
                                                bDailyTrans.PayOrderDetails.Supervisor = UserId

                                                bDailyTrans.PayOrderDetails.TrnDate = bDailyTrans.TrnDate

                                            End If
                                        End If

                                        ' Recurring deposit credits use the renewal voucher, and
                                        ' this in turn keeps them out of SaveDepositTransaction
                                        ' below.
                                        If BaseTypeCredit = BaseTypeEnum.Deposit And strCreditDepositNature = "R" Then
                                            bDailyTrans.VoucherType = VoucherTypesEnum.vtfRenewalVoucher
                                        End If
                                        ' Loan credits, and cash credit accounts at an RRB bank,
                                        ' are inserted as pending repayments. They are then passed
                                        ' through uDailyTrans, with the charges, interest, penal
                                        ' and principal breakup held in the vs*3 fields.
                                        If bDailyTrans.VoucherType = VoucherTypesEnum.vtfPAIDVoucher OrElse (lgBankType = BankNatureEnum.RegionalRuralBank AndAlso BaseTypeCredit = BaseTypeEnum.bstCashCredit) Then

                                            ' The credit account is loaded into Accounts first so
                                            ' its scheme flags GenerateInt7RecPayVch and
                                            ' ODIntOnDeposit can be read.
                                            bDailyTrans.Accounts.GetRecord(bDailyTrans.AcNo, Nothing, 0, 0, True, True)


                                            ' The repayment breakup for bDailyTrans.Amount is
                                            ' prepared before the insert so uDailyTrans can pick
                                            ' it up.
                                            FillLoanInfoCommon(bDailyTrans.Accounts.AccountType.GenerateInt7RecPayVch, bDailyTrans.Accounts _
                                                , bDailyTrans.Amount, WorkingDate, bDailyTrans.Accounts.AccountType.ODIntOnDeposit)
                                            ' Inserted as unauthorised with the repayment process
                                            ' type; PassTrn below authorises it.
                                            bDailyTrans.Authorised = AuthorisedEnum.UnAuthorised
                                            bDailyTrans.TrnProcessType = TransProcessEnum.tpfForRepayment
                                            bDailyTrans.InsertUpdateRecord(DataUpdateEnum.Insert)

                                            If uDailyTrans Is Nothing = True Then uDailyTrans = New uDailyTransactions
                                            With uDailyTrans
                                                .Supervisor = bDailyTrans.Supervisor
                                                .AuthorisationNode = bDailyTrans.AuthorisationNode
                                                .AuthorisationTime = System.DateTime.Now
                                                .ModuleCode = bDailyTrans.ModuleCode


                                                .PassTrnMessages = ""
                                                .LoanRecCharges = vsCharges3
                                                .LoanRecInterest = vsInterest3
                                                .LoanRecPenal = vsPenal3
                                                .LoanRecPrinciple = vsPrincipal3
                                            End With

                                            ' The breakup is applied only when the scheme's
                                            ' ODIntOnDeposit flag is 1.
                                            If bDailyTrans.Accounts.AccountType.ODIntOnDeposit = 1 Then
                                                uDailyTrans.LoanRepayWithBreakup = True
                                            Else
                                                uDailyTrans.LoanRepayWithBreakup = False
                                            End If
                                            ' The TrnAuto of the pending entry just inserted
                                            ' identifies which transaction PassTrn authorises.
                                            uDailyTrans.PassTrn(bDailyTrans.BranchCode, bDailyTrans.TrnAuto, AuthorisedEnum.Authorised, False) 'pass all of charges in this connection
                                        Else
                                            ' All other account credits are inserted directly.
                                            bDailyTrans.InsertUpdateRecord(DataUpdateEnum.Insert)
                                        End If



                                        ' Term and other non-renewal deposit credits also update
                                        ' the deposit ledger.
                                        If BaseTypeCredit = BaseTypeEnum.Deposit And bDailyTrans.VoucherType <> VoucherTypesEnum.vtfRenewalVoucher Then
                                            bDailyTrans.SaveDepositTransaction(0, False, 0)
                                        End If


                                        ' When a recurring deposit is credited from another
                                        ' branch, its deposit master is updated directly. For
                                        ' example, netAmt 1500 with an installment of 500 adds 3
                                        ' paid installments. A zero installment amount leaves the
                                        ' count unchanged.
                                        If BaseTypeCredit = BaseTypeEnum.Deposit And strCreditDepositNature = "R" And gBranchCode(rowSI("CreditAcno")) <> rowSI("BranchCode") Then
                                            bDeposit = New bDepositMaster
                                            If bDeposit.GetRecord(rowSI("CreditAcno"), rowSI("DepositNumber"), 0, Nothing, 0, 0) = True Then
                                                bDeposit.DepositAmount = bDeposit.DepositAmount + netAmt

                                                If bDeposit.InstallmentAmount <> 0 Then
                                                    ' Int drops part installments. For example, 1300
                                                    ' against 500 adds 2.
                                                    bDeposit.PaidInstallment = CType(bDeposit.PaidInstallment + Int(netAmt / bDeposit.InstallmentAmount), Short)
                                                End If
                                                bDeposit.InstallmentPaidDate = bDailyTrans.TrnDate
                                                bDeposit.InsertUpdateRecord(DataUpdateEnum.Update)
                                            End If
                                            bDeposit = Nothing
                                        End If

                                    ElseIf BaseTypeCredit = BaseTypeEnum.bstLockerSecurityAccount Then
                                        ' The locker leg posts only when the locker account is
                                        ' found; otherwise no target leg is posted for this SI.
                                        If bDailyTrans.Accounts.GetRecord(rowSI("CreditAcno"), 0, 0, 0, True, True) Then
                                            bDailyTrans.VoucherType = VoucherTypesEnum.CashVoucher
                                            ' This leg switches TrnType to locker receipt. The SI
                                            ' charge legs below set TrnType back to Transfer.
                                            bDailyTrans.TrnType = TransactionTypeEnum.ttfLockerReceipt
                                            bDailyTrans.Amount = netAmt
                                            bDailyTrans.AcNo = rowSI("CreditAcno")
                                            bDailyTrans.BranchCode = rowSI("BranchCode")
                                            bDailyTrans.AcType = rowSI("CrAcType")
                                            ' Locker receipts carry no deposit number.
                                            bDailyTrans.DepositNumber = 0
                                            bDailyTrans.LedgerNumber = rowSI("CrLedger")
                                            bDailyTrans.CrDr = TransactionNatureEnum.tnfDebit
                                            bDailyTrans.Particulars = "SI No.: " & rowSI("Code") & " Locker No.: " & rowSI("CreditAcno") & " " & rowSI("CreditParticulars")
                                            With bDailyTrans.LockerDetails
                                                .Acno = rowSI("CreditAcno")
                                                .Amount = netAmt
                                                .BranchCode = bDailyTrans.BranchCode
                                                .TrnDate = bDailyTrans.TrnDate
                                                .LockerType = bDailyTrans.Accounts.LockerAccount.LockerType
                                                .LockerNumber = bDailyTrans.Accounts.LockerAccount.LockerNumber
                                                ' The new paid period starts at the locker's current
                                                ' due date.
                                                .PeriodFrom = bDailyTrans.Accounts.LockerAccount.DueDate
                                                ' The locker is paid up for 12 months per whole rent
                                                ' covered by netAmt. For example, 2400 against a
                                                ' rent of 1200 gives 24 months. CLng rounds both
                                                ' values first, and a rent of zero throws, which
                                                ' ends the whole run through the catch.
                                                .PeriodTo = DateAdd(DateInterval.Month, (CLng(netAmt) \ CLng(bDailyTrans.Accounts.LockerAccount.LockerRent)) * 12, bLocker.DueDate)
                                                .CurrencyCode = bDailyTrans.Accounts.CurrencyCode
                                                .Particulars = bDailyTrans.Particulars
                                            End With
                                            bDailyTrans.InsertUpdateRecord(DataUpdateEnum.Insert)
                                        End If
                                    End If

                                Case 2, 3, 4, 5, 6


                                    If rowSI("CreditTO") = 2 Or rowSI("CreditTO") = 5 Then
                                        remType = RemittanceParam.Mail_Transfer
                                    ElseIf rowSI("CreditTO") = 3 Then
                                        remType = RemittanceParam.DemandDraft
                                    ElseIf rowSI("CreditTO") = 4 Then
                                        remType = RemittanceParam.PayOrder
                                    ElseIf rowSI("CreditTO") = 6 Then
                                        remType = RemittanceParam.GL
                                    End If
                                    ' On success the remittance leg is built with the CrDr and
                                    ' Particulars given here.
                                    If bRemPara.GetRecord(0, remType, rowSI("CreditAcno")) = True Then
                                        bDailyTrans.CrDr = TransactionNatureEnum.tnfDebit
                                        bDailyTrans.Particulars = "SI No.: " & rowSI("Code") & " " & rowSI("CreditParticulars")
                                        ' A null remitting branch becomes 0 through Val.
                                        bDailyTrans.RemitDetails.RemBranchCode = Val(rowSI("RemBranchCode") & "")
                                        bDailyTrans.RemitDetails.InstrumentFrom = rowSI("DebitAcno")
                                        bDailyTrans.RemitDetails.DraftDetailCode = rowSI("CreditTO")
                                        bDailyTrans.RemitDetails.Favouring = rowSI("Favouring")
                                        ' Every CreditTO except 6 carries the DD commission and
                                        ' exchange patterns. CreditTO 6 carries the schedule type
                                        ' and sub-transaction code instead.
                                        If rowSI("CreditTO") <> 6 Then
                                            bDailyTrans.RemitDetails.CommPattern = rowSI("DDCommPattern")
                                            bDailyTrans.RemitDetails.ExchPattern = rowSI("DDExchPattern")
                                        Else
                                            bDailyTrans.RemitDetails.ScheduleType = Left(bRemPara.CreditSchNo, 2)
                                            bDailyTrans.RemitDetails.SUBTRCODE = bRemPara.SUBTRCODE
                                        End If

                                        ' Only demand drafts also record CalculatedComm.
                                        If rowSI("CreditTO") = 3 Then
                                            bDailyTrans.RemitDetails.Commission = IIf(IsDBNull(rowSI("Commission")), 0, rowSI("Commission"))
                                            bDailyTrans.RemitDetails.CalculatedComm = IIf(IsDBNull(rowSI("Commission")), 0, rowSI("Commission"))
                                            bDailyTrans.RemitDetails.Exchange = IIf(IsDBNull(rowSI("Exchange")), 0, rowSI("Exchange"))
                                            bDailyTrans.RemitDetails.ScheduleType = Left(bRemPara.CreditSchNo, 2)
                                            bDailyTrans.RemitDetails.SUBTRCODE = bRemPara.SUBTRCODE
                                            bDailyTrans.RemitDetails.CalcServiceTaxVoucherInfo = rowSI("STCommissionVoucherInfo") & rowSI("STExchangeVoucherInfo") & ""

                                        ElseIf rowSI("CreditTO") = 2 Or rowSI("CreditTO") = 5 Then
                                            bDailyTrans.RemitDetails.Commission = IIf(IsDBNull(rowSI("Commission")), 0, rowSI("Commission"))
                                            bDailyTrans.RemitDetails.Exchange = IIf(IsDBNull(rowSI("Exchange")), 0, rowSI("Exchange"))
                                            bDailyTrans.RemitDetails.ScheduleType = Left(bRemPara.CreditSchNo, 2)
                                            bDailyTrans.RemitDetails.SUBTRCODE = bRemPara.SUBTRCODE
                                            bDailyTrans.RemitDetails.CalcServiceTaxVoucherInfo = rowSI("STCommissionVoucherInfo") & rowSI("STExchangeVoucherInfo") & ""
                                        End If

                                        ' Commission is posted only when it is non-zero and its PL
                                        ' account is found.
                                        If bDailyTrans.RemitDetails.Commission <> 0 Then
                                            ' When the commission PL account is not found, the
                                            ' commission is set to 0 so it is not deducted from
                                            ' the instrument amount below.
                                            If bDailyTrans.Accounts.GetRecord(bRemPara.CommissionPLAC, Nothing, 0, 0, True, True) Then

                                                bDailyTrans.Amount = bDailyTrans.RemitDetails.Commission
                                                bDailyTrans.AcNo = bRemPara.CommissionPLAC
                                                bDailyTrans.BranchCode = rowSI("BranchCode")
                                                bDailyTrans.LedgerNumber = bDailyTrans.Accounts.Ledger
                                                bDailyTrans.AcType = CType(Me(bRemPara.CommissionPLAC), Short)
                                                bDailyTrans.ServiceTaxVoucherInfo = bDailyTrans.RemitDetails.CalcServiceTaxVoucherInfo
                                                bDailyTrans.InsertUpdateRecord(DataUpdateEnum.Insert)
                                                ' The income leakage record compares the
                                                ' system-calculated commission with the amount
                                                ' posted, keyed by the transaction just inserted.
                                                AddRecToIncomeLekage(1, bDailyTrans.BranchCode, bDailyTrans.TrnDate, bDailyTrans.TrnAuto, rowSI("DebitAcno"), bDailyTrans.AcNo, bDailyTrans.CrDr, bDailyTrans.Particulars, ChargesEnum.chgDraftIssueCharges, rowSI("DDCommPattern").ToString, rowSI("DDCommSubPattern").ToString, IIf(IsDBNull(rowSI("SysCalcCommission")) = True, 0, rowSI("SysCalcCommission")), bDailyTrans.Amount, Amount, 0)
                                                ' Cleared so the later legs do not carry the
                                                ' commission's service tax info.
                                                bDailyTrans.ServiceTaxVoucherInfo = ""

                                            Else
                                                bDailyTrans.RemitDetails.Commission = 0
                                            End If
                                        End If

                                        ' Exchange follows the same rule as commission: it is
                                        ' posted only when its PL account is found, and otherwise
                                        ' it is set to 0.
                                        If bDailyTrans.RemitDetails.Exchange <> 0 Then
                                            If bDailyTrans.Accounts.GetRecord(bRemPara.ExchangePLAC, Nothing, 0, 0, True, True) Then
                                                bDailyTrans.Amount = bDailyTrans.RemitDetails.Exchange
                                                bDailyTrans.AcNo = bRemPara.ExchangePLAC
                                                bDailyTrans.BranchCode = rowSI("BranchCode")
                                                bDailyTrans.LedgerNumber = bDailyTrans.Accounts.Ledger
                                                bDailyTrans.AcType = CType(Me(bRemPara.ExchangePLAC), Short)
                                                bDailyTrans.InsertUpdateRecord(DataUpdateEnum.Insert)
                                                AddRecToIncomeLekage(2, bDailyTrans.BranchCode, bDailyTrans.TrnDate, bDailyTrans.TrnAuto, rowSI("DebitAcno"), bDailyTrans.AcNo, bDailyTrans.CrDr, bDailyTrans.Particulars, ChargesEnum.chgDraftIssueExchange, rowSI("DDExchPattern").ToString, rowSI("DDExchSubPattern").ToString, IIf(IsDBNull(rowSI("SysCalcExchange")) = True, 0, rowSI("SysCalcExchange")), bDailyTrans.Amount, Amount, 0)
                                            Else
                                                bDailyTrans.RemitDetails.Exchange = 0
                                            End If
                                        End If

                                        ' The remittance instrument carries the SI amount less any
                                        ' commission and exchange actually posted. For example,
                                        ' 10000 - 50 - 20 = 9930.
                                        bDailyTrans.Amount = netAmt - bDailyTrans.RemitDetails.Commission - bDailyTrans.RemitDetails.Exchange
                                        bDailyTrans.AcNo = rowSI("CreditAcno")
                                        bDailyTrans.BranchCode = rowSI("BranchCode")
                                        bDailyTrans.AcType = rowSI("CrAcType")
                                        bDailyTrans.LedgerNumber = rowSI("CrLedger")
                                        ' Each CreditTO maps to its own voucher type number.
                                        ' CreditTO 2 and 5 share a remittance parameter but get
                                        ' different voucher types.
                                        If rowSI("CreditTO") = 3 Then
                                            bDailyTrans.VoucherType = 2
                                        ElseIf rowSI("CreditTO") = 2 Then
                                            bDailyTrans.VoucherType = 4
                                        ElseIf rowSI("CreditTO") = 5 Then
                                            bDailyTrans.VoucherType = 20
                                        ElseIf rowSI("CreditTO") = 4 Then
                                            bDailyTrans.VoucherType = 3
                                        ElseIf rowSI("CreditTO") = 6 Then
                                            bDailyTrans.VoucherType = 10
                                        End If
                                        bDailyTrans.InsertUpdateRecord(DataUpdateEnum.Insert)
                                    End If

                                ' Unknown CreditTO values were already skipped by the first Select
                                ' before any posting, so they do not reach this point.
                                Case Else
                                    GoTo GoForNextBlock
                            End Select

                            strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1382"), rowSI("Code")) & "|"
                            RaiseEvent StandingInstructionsEvent(strEventMsg)


                            ' SI charges are posted only when they are non-null and non-zero and a
                            ' charge PL account exists. The debit-side leg needs the debit account
                            ' to be found, and the PL leg needs the PL account; each is checked
                            ' separately.
                            If (Not IsDBNull(rowSI("SIcharges")) AndAlso rowSI("SICharges") <> 0) And plAcNoForSICharges <> 0 Then
                                'changed  on (16/09/2005) account found condition added 
                                If bDailyTrans.Accounts.GetOnlyAccountsRecord(rowSI("DebitAcno")) = True Then
                                    ' For fixed SIs this is the run-time charge computed above;
                                    ' for other SIs it is the value already stored on the row.
                                    bDailyTrans.Amount = rowSI("SIcharges")
                                    bDailyTrans.AcNo = rowSI("DebitAcno")
                                    bDailyTrans.BranchCode = rowSI("BranchCode")
                                    bDailyTrans.TrnType = TransactionTypeEnum.Transfer
                                    bDailyTrans.AcType = bDailyTrans.Accounts.AcType
                                    bDailyTrans.LedgerNumber = bDailyTrans.Accounts.Ledger
                                    bDailyTrans.CrDr = TransactionNatureEnum.tnfCredit
                                    bDailyTrans.Particulars = "SI No.: " & rowSI("Code") & " SI Charges"
                                    ' Authorisation, node, operator and process fields are set
                                    ' again here because the loan path may have left Authorised as
                                    ' UnAuthorised on the shared object.
                                    bDailyTrans.Authorised = AuthorisedEnum.Authorised
                                    bDailyTrans.AuthorisationTime = Now()
                                    bDailyTrans.AuthorisationNode = NodeID
                                    bDailyTrans.EntryNode = NodeID
                                    bDailyTrans.OperatorID = UserId
                                    bDailyTrans.Supervisor = UserId
                                    bDailyTrans.SystemGenerated = 1
                                    bDailyTrans.TrnProcessType = TransProcessEnum.SI
                                    ' Uses the nature captured during validation, not the account
                                    ' currently loaded in Accounts.
                                    If BaseType = BaseTypeEnum.Deposit AndAlso strDebitDepositNature = "D" Then
                                        bDailyTrans.VoucherType = VoucherTypesEnum.vtfDPositSubstitution
                                    Else
                                        bDailyTrans.VoucherType = VoucherTypesEnum.ContraVoucher
                                    End If
                                    bDailyTrans.InsertUpdateRecord(DataUpdateEnum.Insert)
                                    If BaseType = BaseTypeEnum.Deposit AndAlso strDebitDepositNature = "D" Then
                                        ' The deposit master is reloaded because Accounts was
                                        ' replaced by the debit account lookup just above.
                                        bDailyTrans.Accounts.DepositMaster.GetRecord(rowSI("DebitAcno"), tempDepositNumber, 0, Nothing, 0, 0)
                                        bDailyTrans.SaveDepositTransaction(0, False, 0)
                                    End If


                                End If

                                'code end (16/09/2005)
                                If bDailyTrans.Accounts.GetRecord(plAcNoForSICharges, Nothing, 0, 0, True, True) Then
                                    bDailyTrans.Amount = rowSI("SIcharges")
                                    bDailyTrans.AcNo = plAcNoForSICharges
                                    bDailyTrans.BranchCode = rowSI("BranchCode")
                                    bDailyTrans.AcType = Me(plAcNoForSICharges)
                                    bDailyTrans.TrnType = TransactionTypeEnum.Transfer
                                    bDailyTrans.LedgerNumber = bDailyTrans.Accounts.Ledger
                                    bDailyTrans.CrDr = TransactionNatureEnum.tnfDebit
                                    bDailyTrans.Particulars = "SI No.: " & rowSI("Code") & " SI Charges"
                                    bDailyTrans.Authorised = AuthorisedEnum.Authorised
                                    bDailyTrans.AuthorisationTime = Now()
                                    bDailyTrans.AuthorisationNode = NodeID
                                    bDailyTrans.EntryNode = NodeID
                                    bDailyTrans.OperatorID = UserId
                                    bDailyTrans.Supervisor = UserId
                                    bDailyTrans.SystemGenerated = 1
                                    bDailyTrans.TrnProcessType = TransProcessEnum.SI
                                    bDailyTrans.VoucherType = VoucherTypesEnum.ContraVoucher
                                    ' The SI charge's service tax info goes only on the PL leg and
                                    ' is cleared after the insert.
                                    bDailyTrans.ServiceTaxVoucherInfo = rowSI("STSIChargesVoucherInfo") & ""
                                    bDailyTrans.InsertUpdateRecord(DataUpdateEnum.Insert)
                                    ' Records the system-calculated SI charge against the amount
                                    ' actually posted.
                                    AddRecToIncomeLekage(1, bDailyTrans.BranchCode, bDailyTrans.TrnDate, bDailyTrans.TrnAuto, rowSI("DebitAcno"), bDailyTrans.AcNo, bDailyTrans.CrDr, bDailyTrans.Particulars, ChargesEnum.chgSICharges, rowSI("SIChargesCode").ToString, rowSI("SICHGSubPatt").ToString, IIf(IsDBNull(rowSI("SysCalcSICharges")) = True, 0, rowSI("SysCalcSICharges")), bDailyTrans.Amount, Amount, 0)
                                    bDailyTrans.ServiceTaxVoucherInfo = ""
                                    'Changed service Tax is added for SI Charges(31/05/2005)
                                End If
                            End If
                            strEventMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1383"), rowSI("Code")) & "|"
                            RaiseEvent StandingInstructionsEvent(strEventMsg)

                            ' A period under 30 days, or one that is not a whole multiple of 30,
                            ' is added as days. Multiples of 30 are added as calendar months, so
                            ' 90 gives 3 months and 45 gives 45 days.
                            If rowSI("Period") < 30 Or rowSI("Period") Mod 30 <> 0 Then
                                ' For example, Period 7 moves 10 Jan to 17 Jan, and Period 45
                                ' moves it to 24 Feb.
                                rowSI("NextMaturityDate") = DateAdd(DateInterval.Day, rowSI("Period"), rowSI("NextMaturityDate"))
                                ' For periods under 3 days, a date still behind the working date
                                ' jumps to the day after it, so the SI does not run again for
                                ' every missed day.
                                If rowSI("Period") < 3 And rowSI("NextMaturityDate") < WorkingDate Then
                                    rowSI("NextMaturityDate") = DateAdd(DateInterval.Day, 1, WorkingDate)
                                End If
                            Else
                                ' For example, Period 90 moves 31 Jan to 30 Apr, because DateAdd
                                ' clamps the result to the last day of the month.
                                rowSI("NextMaturityDate") = DateAdd(DateInterval.Month, Int(rowSI("Period") / 30), rowSI("NextMaturityDate"))
                            End If
                            ' LastExecutedOn changes only on this successful path.
                            rowSI("LastExecutedOn") = WorkingDate
                        End If
                    End If
                End If

' Reached after a success, a failure or a skip. The lien objects are reset here so the next row
' starts fresh.
GoForNextBlock:
                'Reset Variables
                rLienRowsCollection = Nothing 'Lien
                ' The lien objects are released on every path, including rows that never created
                ' them.
                If AL Is Nothing = False Then AL = Nothing
                If rsLien Is Nothing = False Then rsLien.Rows.Clear() : rsLien.Clear() : rsLien.Dispose() : rsLien = Nothing


                'Unexecute Alerts
                If blnFound = True Then
                    ' A failed SI keeps its date while NextMaturityDate plus GracePeriod is still
                    ' after the working date, so later runs retry it. Once the grace days have run
                    ' out, the date moves one period on. For example, with a grace of 3 days, the
                    ' date moves on the fourth run day.
                    If DateAdd(DateInterval.Day, dGracePeriod, rowSI("NextMaturityDate")) <= WorkingDate Then
                        ' Uses the same period rules as the success path, taken from the saved
                        ' Period copy.
                        If dRemPeriod < 30 Or (dRemPeriod Mod 30) <> 0 Then
                            rowSI("NextMaturityDate") = DateAdd(DateInterval.Day, dRemPeriod, rowSI("NextMaturityDate"))
                            If dRemPeriod < 3 And rowSI("NextMaturityDate") < WorkingDate Then
                                rowSI("NextMaturityDate") = DateAdd(DateInterval.Day, 1, WorkingDate)
                            End If
                        Else
                            rowSI("NextMaturityDate") = DateAdd(DateInterval.Month, Int(dRemPeriod / 30), rowSI("NextMaturityDate"))
                        End If
                    End If
                    ' The unexecution charge PL account is looked up with the debit account as
                    ' well as the branch.
                    plAcNoForSICharges = bChg.GetPlAcNoForChg(ChargesEnum.chgSIUnExecutionCharges, rowSI("DebitAcno"), rowSI("BranchCode"))

                    ' An unexecution charge is posted only when it is non-null and non-zero and
                    ' the charge PL account is found. It posts both the debit-account leg and the
                    ' PL leg.
                    If (Not IsDBNull(rowSI("UnExecutionChg")) AndAlso rowSI("UnExecutionChg") <> 0) And plAcNoForSICharges <> 0 Then
                        ' The shared object is reset because the failure may come after some
                        ' fields were already set for this SI.
                        InitSIDailyTrn(bDailyTrans, WorkingDate, NodeID, UserId)
                        ' Both legs depend only on finding the PL account.
                        If bDailyTrans.Accounts.GetRecord(plAcNoForSICharges, Nothing, 0, 0, True, True) Then
                            bDailyTrans.Amount = rowSI("UnExecutionChg")
                            bDailyTrans.AcNo = rowSI("DebitAcno")
                            bDailyTrans.BranchCode = rowSI("BranchCode")
                            ' This is the debit-account leg of the unexecution charge, posted with
                            ' tnfCredit like the other source legs.
                            bDailyTrans.AcType = Me(rowSI("DebitAcno"))
                            bDailyTrans.TrnType = TransactionTypeEnum.Transfer
                            bDailyTrans.LedgerNumber = bDailyTrans.Accounts.Ledger
                            bDailyTrans.CrDr = TransactionNatureEnum.tnfCredit
                            bDailyTrans.Particulars = "SI No.: " & rowSI("Code") & " SI Unexecution Charges"

                            bDailyTrans.VoucherType = VoucherTypesEnum.ContraVoucher
                            ' Inserted as a contra voucher with no service tax info.
                            bDailyTrans.InsertUpdateRecord(DataUpdateEnum.Insert)

                            bDailyTrans.Amount = rowSI("UnExecutionChg")
                            bDailyTrans.AcNo = plAcNoForSICharges
                            bDailyTrans.BranchCode = rowSI("BranchCode")
                            bDailyTrans.TrnType = TransactionTypeEnum.Transfer
                            bDailyTrans.AcType = Me(plAcNoForSICharges)
                            bDailyTrans.LedgerNumber = bDailyTrans.Accounts.Ledger
                            bDailyTrans.CrDr = TransactionNatureEnum.tnfDebit
                            bDailyTrans.Particulars = "SI No.: " & rowSI("Code") & " SI Unexecution Charges"
                            bDailyTrans.VoucherType = VoucherTypesEnum.ContraVoucher
                            ' The service tax info goes only on the PL leg and is cleared after
                            ' the insert so later rows do not carry it.
                            bDailyTrans.ServiceTaxVoucherInfo = rowSI("STUnExecChgVoucherInfo") & ""

                            bDailyTrans.InsertUpdateRecord(DataUpdateEnum.Insert)
                            bDailyTrans.ServiceTaxVoucherInfo = ""

                        End If
                    End If


                End If

                'Set SI not execute alerts code
                If strUnExecuteAlerts.ToString.Trim.Length > 0 Then
                    ' The alert is tied to the debit account and SI code and carries all the text
                    ' collected for this row.
                    SINotExecuteAlerts.GenerateSINotExecuteAlerts(rowSI("DebitAcno"), rowSI("Code"), strUnExecuteAlerts.ToString, NodeID, UserId)
                End If
            Next
            'condition added on(15/06/2006) (if rsMain not empty i.e. RECORDS are available.)
            If dtpSI.Rows.Count <> 0 Then
                ' Every row edited in the loop is written back in one call: NextMaturityDate,
                ' LastExecutedOn, SIcharges and DepositNumber. rsMain and dtpSI are the same
                ' table.
                rsSI.InsertUpdateRecord(rsMain)
            End If

            ' Only this reference is dropped; rsMain still holds the same table.
            dtpSI = Nothing
            strEventMsg = GetBusinessMessage(BusinessResource.CommonResource, "Msg1384")
            RaiseEvent StandingInstructionsEvent(strEventMsg)
            ' SaveAll runs once, after every row has been processed and after the SI table has
            ' been written back.
            bDailyTrans.SaveAll()

            ' Set only after the write-back and SaveAll have both returned.
            siExecuteARS = True

            'Reset variables
            SINotExecuteAlerts = Nothing
            ' Local references are released after success; on an exception these lines do not run.
            rsSI = Nothing
            bAcType = Nothing
            bDailyTrans = Nothing
            bLocker = Nothing
            bRemPara = Nothing
            bPara = Nothing
            rLienRowsCollection = Nothing
            If AL Is Nothing = False Then AL = Nothing
            ' Clears and disposes any lien table still held, as at the end of each row.
            If rsLien Is Nothing = False Then rsLien.Rows.Clear() : rsLien.Clear() : rsLien.Dispose() : rsLien = Nothing
            '<EhFooter>
        Catch ex As Exception
            ' Any exception is wrapped with the method and module name and rethrown, so nothing
            ' after the failing step runs.
            Throw LANVOVEXError(ex, "siExecuteARS", gModuleName)
        End Try
        '</EhFooter>
    End Function

#End Region   'Member Function 


End Class
