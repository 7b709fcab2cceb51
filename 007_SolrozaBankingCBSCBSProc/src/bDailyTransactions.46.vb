' Posts the locker-rent vouchers that follow from one locker transaction. It copies the
' transaction into a scratch bDailyTransactions and loads the bank, locker and locker-branch
' parameters. From these it works out the rent period, the rent owed, a day-prorated amount up to
' the financial year's 31 March and the service tax. It then writes system-generated, already
' authorised vouchers by resetting and reinserting that one scratch object. Which vouchers are
' written depends first on the locker parameter AllowAppropriation, then on whether the due date
' lies past the voucher date, then on how the rent owed compares with the amount paid. When the
' last insert succeeds, the Finally block stamps the appropriated amount and date on both the
' locker account and the locker record.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Configuration
Imports System.Web


Partial Public Class bDailyTransactions : Inherits BusinessCommon : Implements IDisposable

    ''' <summary>
    ''' Every posting is built on objTempDailyTrn rather than on the current instance. Any exception
    ''' ends the work in the empty Catch, so the Boolean result is whatever was last assigned to it,
    ''' which is False by default. The Finally block still runs, and it relies on VoucherGenerated
    ''' to decide whether the locker records are updated.
    ''' </summary>
    Private Function GeneratePLLockerRentVoucherTem() As Boolean
        Dim Status As Boolean, PLAccountNumber As Double, GLAccountNumber As Double
        Dim NoOfYears As Integer, NoOfDays As Double
        Dim PLProposedAmt As Decimal
        Dim Period As Integer, PropositionNo As Integer
        Dim FDCloser As Integer, DiffInYears As Integer, PropositionAmt As Integer
        Dim FixAmt As Decimal, totrent As Decimal, DueDate As Date, AfterDueDate As Date
        Dim PeriodTo As Date
        ' Holds the result of the most recent InsertUpdateRecord. The Finally block reads only
        ' this last value, so an earlier failed insert followed by a successful one still counts
        ' as success.
        Dim VoucherGenerated As Boolean, AllowAppropriation As Boolean
        Dim PLServiceTaxAmt As Decimal, Difference As Integer
        Dim AccLinked As Boolean
        Dim VoucherDate As Date, RefAcNo As Double, LastYeardate As Object, LocalLocker As Object
        ' Filled by the service-tax calculation. It is later stored on a voucher or written to the
        ' service-tax log, depending on AccLinked and the bank checks further down.
        Dim StrServtaxVoucherInfo As String, IsServiceTaxSuccessfullyApplied As Boolean
        Dim ObjLockerParam As New bLockerParameter
        Dim objBankPara As New bBankParameters, ToBeCalcServTaxAmt As Decimal
        ' Rent owed: the yearly rent times the whole years overdue plus the current year. It is
        ' compared with the paid amount to choose which vouchers to post.
        Dim LockerActualAmt As Decimal = 0
        Dim obj As New bFriTrans
        Dim objChargeCalc As bChargeCalc, objSTaxPatterns As STaxPatterns
        Dim StringSeparatedByDot As String
        Dim objLockerBranchPara As New bLockerBranchParameter
        Dim objTempDailyTrn As New bDailyTransactions
        Dim AccountCurrentInRunTime As bAccounts, AccountIsValid As Boolean
        Dim Locker As bLocker, objDailyTrn As bDailyTransactions
        Dim objLockerAccount As bLockerAccount
        Dim ServiceTaxToBeAppliedSeparately As Boolean, ServiceTaxAccount As bAccounts
        Try
            ' Must stay first, because every field read from objTempDailyTrn below comes from it:
            ' AcNo, TrnAuto, CrDr, Amount, BranchCode, TrnDate and LockerDetails.
            SetCurrentvaluestoDailyForLocker(objTempDailyTrn)

            ' If the bank parameter row cannot be read, VoucherDate and LastYeardate keep their
            ' defaults. The due-date comparisons below then work against those defaults.
            If objBankPara.GetRecord Then
                LastYeardate = objBankPara.YearEndDate
                ' VoucherDate is the 31 March that closes the financial year holding the working
                ' date. A working date in January to March uses the same calendar year; any later
                ' month uses the next year. For example, a working date in August gives 31 March
                ' of the following year. The text is turned into a Date by VB's implicit
                ' conversion.
                Select Case DateAndTime.Month(objBankPara.WorkingDate)
                    Case 1, 2, 3
                        VoucherDate = "31-Mar-" & DateAndTime.Year(objBankPara.WorkingDate) & ""
                    Case Else
                        VoucherDate = "31-Mar-" & DateAndTime.Year(DateAdd(DateInterval.Year, 1, objBankPara.WorkingDate)) & ""
                End Select
            End If
            ' Appending "" turns a missing setting into an empty string, so ToUpper always has a
            ' string to work on. AccLinked decides whether each PL voucher's ServiceTaxVoucherInfo
            ' receives the numeric tax amount or the info text from the tax calculation.
            If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "SSBL" Then
                AccLinked = True
            Else
                AccLinked = False
            End If
            ObjLockerParam = New bLockerParameter
            ' PLAccountNumber and GLAccountNumber are the two ledgers that every rent voucher
            ' posts to, apart from the tax voucher. If the parameter row is missing, both stay 0
            ' and the vouchers are built with account number 0.
            If (ObjLockerParam.GetRecord) Then
                PLAccountNumber = ObjLockerParam.PLAccountNumber
                GLAccountNumber = ObjLockerParam.GLAccountNumber
                FDCloser = ObjLockerParam.AllowedProposAmtCloAc
            End If

            AccountCurrentInRunTime = New bAccounts
            ' These values are taken before TrnAuto, Amount and the other fields are reset for new
            ' postings. PropositionNo is quoted in the particulars of every voucher. PLProposedAmt
            ' is the paid amount: it is compared with the rent owed and used in Finally to work
            ' out the appropriation amount.
            PropositionNo = objTempDailyTrn.TrnAuto
            PropositionAmt = objTempDailyTrn.CrDr
            PLProposedAmt = objTempDailyTrn.Amount

            ' The due date, rent period, prorated amount and the reference-account check are all
            ' derived only when the transaction's account is found. Otherwise they keep their
            ' default values.
            If AccountCurrentInRunTime.GetRecord(objTempDailyTrn.AcNo) Then
                objLockerAccount = AccountCurrentInRunTime.LockerAccount

                AccountIsValid = False
                ' For bank nature 11, the paid amount is taken from the locker detail. Tax is
                ' computed once, on the detail amount plus the penal amount, and every later
                ' nature-11 branch reuses that value as it stands. AccountIsValid stays False on
                ' this path, so no tax is added to a PL amount and no separate tax voucher is
                ' posted.
                If (objBankPara.BankNature = 11) Then
                    PLProposedAmt = objTempDailyTrn.LockerDetails.Amount
                    If (objLockerBranchPara.GetRecord(objTempDailyTrn.BranchCode, AccountCurrentInRunTime.LockerAccount.LockerType)) Then
                        Dim ServiceTaxCalByNodelName As Boolean, ServiceTaxaccount1 As bAccounts
                        objChargeCalc = New bChargeCalc
                        objSTaxPatterns = New STaxPatterns
                        If (objSTaxPatterns.GetRecord(CShort(objLockerBranchPara.ServicePatternNo))) Then
                            If (objTempDailyTrn.LockerDetails.GetRecord(objTempDailyTrn.BranchCode, objTempDailyTrn.TrnDate, objTempDailyTrn.TrnAuto)) Then
                                ToBeCalcServTaxAmt = objChargeCalc.GetServicetaxNew(CShort(Val(objLockerBranchPara.ServiceCode)), _
                                    CShort(Val(objLockerBranchPara.ServicePatternNo)), PLAccountNumber, objTempDailyTrn.TrnDate, objTempDailyTrn.LockerDetails.Amount + objTempDailyTrn.LockerDetails.PenalAmount, StrServtaxVoucherInfo, False, 1, , objTempDailyTrn.LockerDetails.ServiceTaxAmount)
                            End If
                        End If
                    End If
                Else
                    ' For any other nature, the locker's reference account must load and pass
                    ' IsValidAccount. Only then is AccountIsValid set. That flag both adds the tax
                    ' into the PL voucher amounts and allows a separate tax debit to RefAcNo.
                    RefAcNo = objLockerAccount.RefAcNo
                    ServiceTaxAccount = New bAccounts
                    If (ServiceTaxAccount.GetRecord(RefAcNo)) Then
                        If ServiceTaxAccount.IsValidAccount() Then
                            AccountIsValid = True
                        End If
                    End If
                End If

                DueDate = objLockerAccount.DueDate
                NoOfYears = objLockerAccount.Period
                ' Counts whole years overdue: the days from DueDate to the working date, divided
                ' by 365 and truncated. Anything under 365 days, including a working date before
                ' the due date, gives 0. Example: 800 days gives Fix(2.19) = 2.
                DiffInYears = DateDiff(DateInterval.Day, FormatDateForDB(DueDate), FormatDateForDB(objBankPara.WorkingDate))
                If DiffInYears >= 365 Then
                    DiffInYears = Fix(DiffInYears / 365)
                Else
                    DiffInYears = 0
                End If
                ' DiffInYears is never below 0 at this point, so the rent owed always counts the
                ' current year. Example: 2 whole years overdue with a yearly rent of 1000 gives 3
                ' × 1000 = 3000.
                If DiffInYears + 1 > 0 Then
                    LockerActualAmt = (DiffInYears + 1) * objLockerAccount.LockerRent
                End If
                PeriodTo = DueDate
                'rent calculation should be done as below..
                totrent = Math.Round(PLProposedAmt / Math.Round(objLockerAccount.LockerRent, 2), 2)
                StringSeparatedByDot = totrent.ToString
                ' Only the text before the decimal point is used, and it adds that many years (×
                ' 12 months) to DueDate to give AfterDueDate. Example: paid 2500 with rent 1000
                ' gives totrent 2.5, then "2", then 24 months after DueDate. When the paid amount
                ' covers less than one rent, the integer part is 0 and the locker's Period is
                ' added as months instead. The split looks for "." in the culture-formatted
                ' number.
                Dim spl() As String = StringSeparatedByDot.Split(".")
                If spl.Length > 0 Then
                    AfterDueDate = DateAdd(DateInterval.Month, CDbl(spl(0)) * 12, PeriodTo)
                    If CDbl(spl(0)) = 0 Then
                        AfterDueDate = DateAdd(DateInterval.Month, NoOfYears, PeriodTo)
                    End If
                Else
                    AfterDueDate = DateAdd(DateInterval.Month, NoOfYears, PeriodTo)
                End If
                ' Difference is the number of days from the due date to the year-end VoucherDate.
                ' It is set only when the due date falls before the bank's year-end date;
                ' otherwise it stays 0 and FixAmt becomes 0.
                If CDate(objLockerAccount.DueDate) < CDate(LastYeardate) Then
                    Difference = DateDiff(DateInterval.Day, objLockerAccount.DueDate, VoucherDate)
                End If
                If Difference > 0 Then
                    ' Prorates the yearly rent by day: rent × Difference / 365, rounded to whole
                    ' units. Example: rent 1200 over 73 days gives 240. Math.Round on a Decimal
                    ' rounds halves to even, so 240.5 would become 240.
                    FixAmt = Val(Val(objLockerAccount.LockerRent) * Difference / 365)
                    FixAmt = Math.Round(FixAmt, 0)
                Else
                    FixAmt = 0
                End If
                ' From here on, all locker data is read through
                ' AccountCurrentInRunTime.LockerAccount.
                objLockerAccount = Nothing
            End If
            ' When AllowAppropriation is 0, one PL voucher is posted for the full paid amount, and
            ' the service-tax log is written through bFriTrans. Any other value falls through to
            ' the due-date and rent-owed comparisons, which post to the GL account instead.
            If ObjLockerParam.AllowAppropriation = 0 Then
                If (objLockerBranchPara.GetRecord(objTempDailyTrn.BranchCode, AccountCurrentInRunTime.LockerAccount.LockerType)) Then
                    objChargeCalc = New bChargeCalc
                    objSTaxPatterns = New STaxPatterns
                    If (objSTaxPatterns.GetRecord(objLockerBranchPara.ServicePatternNo)) Then
                        ' Where the tax comes from: nature 11 keeps the amount worked out above.
                        ' Nature 10, or an AllowServiceTaxInput of 1, uses the locker detail
                        ' amount plus the penal amount when the detail row exists, and the
                        ' transaction amount otherwise. Every other case uses the transaction
                        ' amount with the shorter argument list.
                        If (objBankPara.BankNature = 11) Then
                            ToBeCalcServTaxAmt = ToBeCalcServTaxAmt
                        ElseIf objBankPara.BankNature = 10 OrElse ObjLockerParam.AllowServiceTaxInput = 1 Then
                            If objTempDailyTrn.LockerDetails.GetRecord(objTempDailyTrn.BranchCode, objTempDailyTrn.TrnDate, objTempDailyTrn.TrnAuto) Then
                                ToBeCalcServTaxAmt = objChargeCalc.GetServicetaxNew(CShort(Val(objLockerBranchPara.ServiceCode)), _
                                    CShort(Val(objLockerBranchPara.ServicePatternNo)), PLAccountNumber, objTempDailyTrn.TrnDate, objTempDailyTrn.LockerDetails.Amount + objTempDailyTrn.LockerDetails.PenalAmount, StrServtaxVoucherInfo, False, 1, , objTempDailyTrn.LockerDetails.ServiceTaxAmount)
                                ' When a period end is present, the PeriodTo of LockerDetails
                                ' replaces the derived AfterDueDate in the voucher particulars.
                                If Not (IsDateNull(objTempDailyTrn.LockerDetails.PeriodTo)) Then
                                    AfterDueDate = LockerDetails.PeriodTo
                                End If
                            Else
                                ToBeCalcServTaxAmt = objChargeCalc.GetServicetaxNew(CShort(Val(objLockerBranchPara.ServiceCode)), _
                                    CShort(Val(objLockerBranchPara.ServicePatternNo)), PLAccountNumber, objTempDailyTrn.TrnDate, objTempDailyTrn.Amount, StrServtaxVoucherInfo, False, 1)
                            End If
                        Else
                            ToBeCalcServTaxAmt = objChargeCalc.GetServicetaxNew(CShort(Val(objLockerBranchPara.ServiceCode)), _
                                CShort(Val(objLockerBranchPara.ServicePatternNo)), PLAccountNumber, objTempDailyTrn.TrnDate, objTempDailyTrn.Amount, StrServtaxVoucherInfo, False)
                        End If
                    End If
                End If

                ' Zeroing TrnAuto and the cashier, cheque, correction, ledger and token fields
                ' makes the scratch object describe a new posting instead of the loaded
                ' transaction. The same block is repeated before each GL and PL voucher below. A
                ' daily-transaction field that must not carry over into generated vouchers has to
                ' be cleared in every copy.
                objTempDailyTrn.TrnAuto = 0
                objTempDailyTrn.AdviceFlag = 0
                objTempDailyTrn.CashierAuto = 0
                objTempDailyTrn.CashierOption = 0
                objTempDailyTrn.DepositNumber = 0
                objTempDailyTrn.ChequeAlpha = ""
                objTempDailyTrn.ChequeDate = System.DBNull.Value
                objTempDailyTrn.ChequeNumber = 0
                objTempDailyTrn.CorrectionAuthoriser = 0
                objTempDailyTrn.CorrectionInd = 0
                objTempDailyTrn.CorrectionNode = 0
                objTempDailyTrn.CorrectionOperator = 0
                objTempDailyTrn.LedgerNumber = 0
                objTempDailyTrn.LoanAdjIndicator = 0
                objTempDailyTrn.PrintedInPassBook = 0
                objTempDailyTrn.TokenID = 0
                objTempDailyTrn.ValueDate = System.DBNull.Value
                ' The PL voucher keeps the loaded amount and direction and changes only the
                ' account.
                objTempDailyTrn.AcNo = PLAccountNumber
                ' TrnType copies CrDr only when CrDr is Credit or Debit; any other CrDr leaves
                ' TrnType as it was loaded.
                If objTempDailyTrn.CrDr = TransactionNatureEnum.Credit Then
                    objTempDailyTrn.TrnType = TransactionNatureEnum.Credit
                ElseIf objTempDailyTrn.CrDr = TransactionNatureEnum.Debit Then
                    objTempDailyTrn.TrnType = TransactionNatureEnum.Debit
                End If
                ' The particulars quote the original transaction number, the period from DueDate
                ' to AfterDueDate, and the locker type and number, so the rent period can be read
                ' from each voucher.
                objTempDailyTrn.Particulars = "Locker Rent PL Voucher Against Trans# " & PropositionNo & _
                    "  " & DueDate & " TO " & AfterDueDate & "  " & AccountCurrentInRunTime.LockerAccount.LockerType & " - " & AccountCurrentInRunTime.LockerAccount.LockerNumber
                objTempDailyTrn.VoucherType = VoucherTypesEnum.TransferVoucher
                objTempDailyTrn.TrnProcessType = TransProcessEnum.Loading
                objTempDailyTrn.Authorised = 1
                objTempDailyTrn.SystemGenerated = 1
                ' The voucher is saved as authorised and system-generated, with the supervisor
                ' recorded as operator and the authorisation node as entry node.
                objTempDailyTrn.OperatorID = objTempDailyTrn.Supervisor
                objTempDailyTrn.EntryNode = objTempDailyTrn.AuthorisationNode
                If AccLinked Then
                    objTempDailyTrn.ServiceTaxVoucherInfo = ToBeCalcServTaxAmt
                Else
                    objTempDailyTrn.ServiceTaxVoucherInfo = StrServtaxVoucherInfo
                End If
                ' ScrollID is cleared only when TrnType is 1; every other type keeps the ScrollID
                ' it was loaded with.
                If objTempDailyTrn.TrnType = 1 Then
                    objTempDailyTrn.ScrollID = 0
                End If
                VoucherGenerated = objTempDailyTrn.InsertUpdateRecord
                obj = New bFriTrans
                ' The log is skipped only when all three hold: the bank is a commercial bank, the
                ' current instance's own Authorised is 1, and its VoucherTakenFrom is ATM. These
                ' tests read the current instance, not objTempDailyTrn. The log is written whether
                ' or not the insert succeeded.
                If GetBankNature() = BankNatureEnum.CommercialBank And Authorised = 1 And VoucherTakenFrom = ModuleTypesEnum.ATM Then
                Else
                    obj.ApplyServiceTaxLog(objTempDailyTrn.BranchCode, FormatDateForDB(objTempDailyTrn.TrnDate), objTempDailyTrn.TrnAuto, objTempDailyTrn.Amount, objTempDailyTrn.AcNo, objTempDailyTrn.EntryNode, Now, _
                                       objTempDailyTrn.OperatorID, StrServtaxVoucherInfo)
                End If
            ElseIf DueDate > VoucherDate Then
                'means we have the account that needs to be closed off..
                'generate a GL voucher pointing to the losses account
                objTempDailyTrn.TrnAuto = 0
                objTempDailyTrn.AdviceFlag = 0
                objTempDailyTrn.CashierAuto = 0
                objTempDailyTrn.CashierOption = 0
                objTempDailyTrn.DepositNumber = 0
                objTempDailyTrn.ChequeAlpha = ""
                objTempDailyTrn.ChequeDate = System.DBNull.Value
                objTempDailyTrn.ChequeNumber = 0
                objTempDailyTrn.CorrectionAuthoriser = 0
                objTempDailyTrn.CorrectionInd = 0
                objTempDailyTrn.CorrectionNode = 0
                objTempDailyTrn.CorrectionOperator = 0
                objTempDailyTrn.LedgerNumber = 0
                objTempDailyTrn.LoanAdjIndicator = 0
                objTempDailyTrn.PrintedInPassBook = 0
                objTempDailyTrn.TokenID = 0
                objTempDailyTrn.ValueDate = System.DBNull.Value
                ' When the due date lies past the year-end voucher date, one GL voucher is posted
                ' with the loaded amount and direction and no tax information.
                objTempDailyTrn.AcNo = GLAccountNumber
                If objTempDailyTrn.CrDr = TransactionNatureEnum.Credit Then
                    objTempDailyTrn.TrnType = TransactionNatureEnum.Credit
                ElseIf objTempDailyTrn.CrDr = TransactionNatureEnum.Debit Then
                    objTempDailyTrn.TrnType = TransactionNatureEnum.Debit
                End If
                objTempDailyTrn.Particulars = "Locker Rent GL Voucher Against Trans# " & PropositionNo & _
                    "  " & DueDate & " TO " & AfterDueDate & "  " & AccountCurrentInRunTime.LockerAccount.LockerType & " - " & AccountCurrentInRunTime.LockerAccount.LockerNumber

                objTempDailyTrn.TrnProcessType = TransProcessEnum.Loading
                objTempDailyTrn.Authorised = 1
                objTempDailyTrn.SystemGenerated = 1
                objTempDailyTrn.OperatorID = objTempDailyTrn.Supervisor
                objTempDailyTrn.EntryNode = objTempDailyTrn.AuthorisationNode
                objTempDailyTrn.ServiceTaxVoucherInfo = ""
                If objTempDailyTrn.TrnType = 1 Then
                    objTempDailyTrn.ScrollID = 0
                End If
                ' The insert happens only when the account passes IsValidAccount, and on this path
                ' the function's result is the insert result.
                If (objTempDailyTrn.IsValidAccount) Then
                    VoucherGenerated = objTempDailyTrn.InsertUpdateRecord()
                    GeneratePLLockerRentVoucherTem = VoucherGenerated
                End If
            Else
                ' The years overdue are recomputed exactly as above. Under one year the rent owed
                ' is a single rent. Otherwise it is that many years plus one, so 400 days with
                ' rent 1000 gives 1 year and 2000 owed.
                DiffInYears = DateDiff(DateInterval.Day, FormatDateForDB(DueDate), FormatDateForDB(objBankPara.WorkingDate))
                If DiffInYears >= 365 Then
                    DiffInYears = Fix(DiffInYears / 365)
                Else
                    DiffInYears = 0
                End If
                If DiffInYears > 0 Then
                    LockerActualAmt = (DiffInYears + 1) * AccountCurrentInRunTime.LockerAccount.LockerRent
                Else
                    LockerActualAmt = AccountCurrentInRunTime.LockerAccount.LockerRent
                End If
                ' Three outcomes follow. When owed equals paid and AfterDueDate lies past
                ' VoucherDate, a GL voucher is posted followed by the FixAmt split. When owed is
                ' at least paid in any other case, a PL voucher with tax is posted. When owed is
                ' less than paid, a GL voucher is posted followed by the FixAmt split. Example:
                ' with 2000 owed, a payment of 1500 takes the second path and 3000 takes the
                ' third.
                If LockerActualAmt = PLProposedAmt AndAlso AfterDueDate > VoucherDate Then
                    objTempDailyTrn.TrnAuto = 0
                    objTempDailyTrn.AdviceFlag = 0
                    objTempDailyTrn.CashierAuto = 0
                    objTempDailyTrn.CashierOption = 0
                    objTempDailyTrn.DepositNumber = 0
                    objTempDailyTrn.ChequeAlpha = ""
                    objTempDailyTrn.ChequeDate = System.DBNull.Value
                    objTempDailyTrn.ChequeNumber = 0
                    objTempDailyTrn.CorrectionAuthoriser = 0
                    objTempDailyTrn.CorrectionInd = 0
                    objTempDailyTrn.CorrectionNode = 0
                    objTempDailyTrn.CorrectionOperator = 0
                    objTempDailyTrn.LedgerNumber = 0
                    objTempDailyTrn.LoanAdjIndicator = 0
                    objTempDailyTrn.PrintedInPassBook = 0
                    objTempDailyTrn.TokenID = 0
                    objTempDailyTrn.ValueDate = System.DBNull.Value
                    ' The whole paid amount first goes to the GL account with the loaded
                    ' direction.
                    objTempDailyTrn.AcNo = GLAccountNumber
                    If objTempDailyTrn.CrDr = TransactionNatureEnum.Credit Then
                        objTempDailyTrn.TrnType = TransactionNatureEnum.Credit
                    ElseIf objTempDailyTrn.CrDr = TransactionNatureEnum.Debit Then
                        objTempDailyTrn.TrnType = TransactionNatureEnum.Debit
                    End If

                    objTempDailyTrn.Particulars = "Locker Rent GL Voucher Against Trans# " & PropositionNo & _
                           "  " & DueDate & " TO " & AfterDueDate & "  " & AccountCurrentInRunTime.LockerAccount.LockerType & " - " & AccountCurrentInRunTime.LockerAccount.LockerNumber

                    objTempDailyTrn.VoucherType = VoucherTypesEnum.TransferVoucher
                    objTempDailyTrn.TrnProcessType = TransProcessEnum.Loading
                    objTempDailyTrn.Authorised = 1
                    objTempDailyTrn.SystemGenerated = 1
                    objTempDailyTrn.OperatorID = objTempDailyTrn.Supervisor
                    objTempDailyTrn.EntryNode = objTempDailyTrn.AuthorisationNode
                    objTempDailyTrn.ServiceTaxVoucherInfo = ""
                    If objTempDailyTrn.TrnType = 1 Then
                        objTempDailyTrn.ScrollID = 0
                    End If
                    VoucherGenerated = objTempDailyTrn.InsertUpdateRecord
                    ' A positive FixAmt means the due date fell before the year end. Two more
                    ' postings follow: a GL debit of FixAmt, then a PL posting of FixAmt that
                    ' includes tax when AccountIsValid.
                    If FixAmt > 0 Then
                        objTempDailyTrn.TrnAuto = 0
                        objTempDailyTrn.AdviceFlag = 0
                        objTempDailyTrn.CashierAuto = 0
                        objTempDailyTrn.CashierOption = 0
                        objTempDailyTrn.DepositNumber = 0
                        objTempDailyTrn.ChequeAlpha = ""
                        objTempDailyTrn.ChequeDate = System.DBNull.Value
                        objTempDailyTrn.ChequeNumber = 0
                        objTempDailyTrn.CorrectionAuthoriser = 0
                        objTempDailyTrn.CorrectionInd = 0
                        objTempDailyTrn.CorrectionNode = 0
                        objTempDailyTrn.CorrectionOperator = 0
                        objTempDailyTrn.LedgerNumber = 0
                        objTempDailyTrn.LoanAdjIndicator = 0
                        objTempDailyTrn.PrintedInPassBook = 0
                        objTempDailyTrn.TokenID = 0
                        objTempDailyTrn.ValueDate = System.DBNull.Value
                        objTempDailyTrn.AcNo = GLAccountNumber
                        ' The amount is rounded to 2 decimals, although FixAmt is already whole
                        ' after the earlier rounding.
                        objTempDailyTrn.Amount = Math.Round(FixAmt, 2)
                        objTempDailyTrn.CrDr = 6
                        objTempDailyTrn.TrnType = TransactionNatureEnum.Debit

                        objTempDailyTrn.Particulars = "Locker Rent GL Voucher Against Trans# " & PropositionNo & _
                               "  " & DueDate & " TO " & AfterDueDate & "  " & AccountCurrentInRunTime.LockerAccount.LockerType & " - " & AccountCurrentInRunTime.LockerAccount.LockerNumber

                        objTempDailyTrn.VoucherType = VoucherTypesEnum.TransferVoucher
                        objTempDailyTrn.TrnProcessType = TransProcessEnum.Loading
                        objTempDailyTrn.Authorised = 1
                        objTempDailyTrn.SystemGenerated = 1
                        objTempDailyTrn.OperatorID = objTempDailyTrn.Supervisor
                        objTempDailyTrn.EntryNode = objTempDailyTrn.AuthorisationNode
                        objTempDailyTrn.ServiceTaxVoucherInfo = ""
                        If objTempDailyTrn.TrnType = 1 Then
                            objTempDailyTrn.ScrollID = 0
                        End If
                        VoucherGenerated = objTempDailyTrn.InsertUpdateRecord
                        objTempDailyTrn.TrnAuto = 0
                        objTempDailyTrn.AdviceFlag = 0
                        objTempDailyTrn.CashierAuto = 0
                        objTempDailyTrn.CashierOption = 0
                        objTempDailyTrn.DepositNumber = 0
                        objTempDailyTrn.ChequeAlpha = ""
                        objTempDailyTrn.ChequeDate = System.DBNull.Value
                        objTempDailyTrn.ChequeNumber = 0
                        objTempDailyTrn.CorrectionAuthoriser = 0
                        objTempDailyTrn.CorrectionInd = 0
                        objTempDailyTrn.CorrectionNode = 0
                        objTempDailyTrn.CorrectionOperator = 0
                        objTempDailyTrn.LedgerNumber = 0
                        objTempDailyTrn.LoanAdjIndicator = 0
                        objTempDailyTrn.PrintedInPassBook = 0
                        objTempDailyTrn.TokenID = 0
                        objTempDailyTrn.ValueDate = System.DBNull.Value
                        ' This Amount is also the base that GetServicetaxNew receives below, so on
                        ' this path tax is charged on FixAmt and not on the paid amount.
                        objTempDailyTrn.Amount = Math.Round(FixAmt, 2)
                        objTempDailyTrn.AcNo = PLAccountNumber
                        objTempDailyTrn.CrDr = 3
                        objTempDailyTrn.TrnType = 3

                        objTempDailyTrn.Particulars = "Locker Rent PL Voucher Against Trans# " & PropositionNo & _
                    "  " & DueDate & " TO " & AfterDueDate & "  " & AccountCurrentInRunTime.LockerAccount.LockerType & " - " & AccountCurrentInRunTime.LockerAccount.LockerNumber

                        objTempDailyTrn.VoucherType = VoucherTypesEnum.TransferVoucher
                        objTempDailyTrn.TrnProcessType = TransProcessEnum.Loading
                        objTempDailyTrn.Authorised = 1
                        objTempDailyTrn.SystemGenerated = 1
                        objTempDailyTrn.OperatorID = objTempDailyTrn.Supervisor
                        objTempDailyTrn.EntryNode = objTempDailyTrn.AuthorisationNode
                        If objTempDailyTrn.TrnType = 1 Then
                            objTempDailyTrn.ScrollID = 0
                        End If
                        ' Nature 11 reuses the tax worked out earlier. Otherwise the tax is
                        ' calculated only when the locker-branch row and its tax pattern both
                        ' load; if either is missing, the earlier value stays.
                        If (objLockerBranchPara.GetRecord(objTempDailyTrn.BranchCode, AccountCurrentInRunTime.LockerAccount.LockerType)) Then
                            objChargeCalc = New bChargeCalc
                            objSTaxPatterns = New STaxPatterns
                            If (objBankPara.BankNature = 11) Then
                                ToBeCalcServTaxAmt = ToBeCalcServTaxAmt
                            ElseIf (objSTaxPatterns.GetRecord(objLockerBranchPara.ServicePatternNo)) Then
                                ToBeCalcServTaxAmt = objChargeCalc.GetServicetaxNew(CShort(Val(objLockerBranchPara.ServiceCode)), _
                                    CShort(Val(objLockerBranchPara.ServicePatternNo)), PLAccountNumber, objTempDailyTrn.TrnDate, objTempDailyTrn.Amount, StrServtaxVoucherInfo, False)
                            End If
                        End If
                        ' Example: FixAmt 240 with tax 43.20 gives a PL amount of 283.20 when the
                        ' reference account is valid, and 240 otherwise.
                        If AccountIsValid Then
                            objTempDailyTrn.Amount = Math.Round(FixAmt, 2) + Math.Round(ToBeCalcServTaxAmt, 2)
                        Else
                            objTempDailyTrn.Amount = Math.Round(FixAmt, 2)
                        End If
                        If AccLinked Then
                            objTempDailyTrn.ServiceTaxVoucherInfo = ToBeCalcServTaxAmt
                        Else
                            objTempDailyTrn.ServiceTaxVoucherInfo = StrServtaxVoucherInfo
                        End If
                        VoucherGenerated = objTempDailyTrn.InsertUpdateRecord
                        ' The tax voucher changes only the amount, account, direction and
                        ' particulars. Every other field carries over from the PL voucher just
                        ' inserted. It is posted only for a nonzero tax and a valid reference
                        ' account.
                        If (ToBeCalcServTaxAmt <> 0) And (AccountIsValid = True) Then
                            objTempDailyTrn.Amount = Math.Round(ToBeCalcServTaxAmt, 2)
                            objTempDailyTrn.AcNo = RefAcNo
                            objTempDailyTrn.CrDr = 6
                            objTempDailyTrn.TrnType = TransactionNatureEnum.Debit

                            objTempDailyTrn.Particulars = "Locker Rent S.tax Voucher Against Trans# " & PropositionNo & _
                    "  " & DueDate & " TO " & AfterDueDate & "  " & AccountCurrentInRunTime.LockerAccount.LockerType & " - " & AccountCurrentInRunTime.LockerAccount.LockerNumber

                            objTempDailyTrn.VoucherType = VoucherTypesEnum.TransferVoucher
                            objTempDailyTrn.TrnProcessType = TransProcessEnum.Loading
                            objTempDailyTrn.Authorised = 1
                            objTempDailyTrn.SystemGenerated = 1
                            objTempDailyTrn.OperatorID = objTempDailyTrn.Supervisor
                            objTempDailyTrn.EntryNode = objTempDailyTrn.AuthorisationNode
                            objTempDailyTrn.ServiceTaxVoucherInfo = ""
                            If objTempDailyTrn.TrnType = 1 Then
                                objTempDailyTrn.ScrollID = 0
                            End If
                            VoucherGenerated = objTempDailyTrn.InsertUpdateRecord
                        End If
                        objTempDailyTrn.ServiceTaxVoucherInfo = ""
                        ToBeCalcServTaxAmt = 0
                    End If

                ElseIf LockerActualAmt > PLProposedAmt OrElse LockerActualAmt = PLProposedAmt Then

                    ' On this path the loaded paid amount goes to the PL account with the loaded
                    ' direction, and the FixAmt split is not posted.
                    objTempDailyTrn.TrnAuto = 0
                    objTempDailyTrn.AdviceFlag = 0
                    objTempDailyTrn.CashierAuto = 0
                    objTempDailyTrn.CashierOption = 0
                    objTempDailyTrn.DepositNumber = 0
                    objTempDailyTrn.ChequeAlpha = ""
                    objTempDailyTrn.ChequeDate = System.DBNull.Value
                    objTempDailyTrn.ChequeNumber = 0
                    objTempDailyTrn.CorrectionAuthoriser = 0
                    objTempDailyTrn.CorrectionInd = 0
                    objTempDailyTrn.CorrectionNode = 0
                    objTempDailyTrn.CorrectionOperator = 0
                    objTempDailyTrn.LedgerNumber = 0
                    objTempDailyTrn.LoanAdjIndicator = 0
                    objTempDailyTrn.PrintedInPassBook = 0
                    objTempDailyTrn.TokenID = 0
                    objTempDailyTrn.ValueDate = System.DBNull.Value
                    objTempDailyTrn.AcNo = PLAccountNumber

                    If objTempDailyTrn.CrDr = TransactionNatureEnum.Credit Then
                        objTempDailyTrn.TrnType = TransactionNatureEnum.Credit
                    ElseIf objTempDailyTrn.CrDr = TransactionNatureEnum.Debit Then
                        objTempDailyTrn.TrnType = TransactionNatureEnum.Debit
                    End If
                    objTempDailyTrn.Particulars = "Locker Rent PL Voucher Against Trans# " & PropositionNo & _
                    "  " & DueDate & " TO " & AfterDueDate & "  " & AccountCurrentInRunTime.LockerAccount.LockerType & " - " & AccountCurrentInRunTime.LockerAccount.LockerNumber

                    objTempDailyTrn.VoucherType = VoucherTypesEnum.TransferVoucher
                    objTempDailyTrn.TrnProcessType = TransProcessEnum.Loading
                    objTempDailyTrn.Authorised = 1
                    objTempDailyTrn.SystemGenerated = 1
                    objTempDailyTrn.OperatorID = objTempDailyTrn.Supervisor
                    objTempDailyTrn.EntryNode = objTempDailyTrn.AuthorisationNode
                    If objTempDailyTrn.TrnType = 1 Then
                        objTempDailyTrn.ScrollID = 0
                    End If
                    ' Here the tax is calculated on the loaded paid amount, because Amount has not
                    ' been changed yet.
                    If (objLockerBranchPara.GetRecord(objTempDailyTrn.BranchCode, AccountCurrentInRunTime.LockerAccount.LockerType)) Then
                        objChargeCalc = New bChargeCalc
                        objSTaxPatterns = New STaxPatterns
                        If objBankPara.BankNature = 11 Then
                            ToBeCalcServTaxAmt = ToBeCalcServTaxAmt
                        ElseIf (objSTaxPatterns.GetRecord(objLockerBranchPara.ServicePatternNo)) Then
                            ToBeCalcServTaxAmt = objChargeCalc.GetServicetaxNew(CShort(Val(objLockerBranchPara.ServiceCode)), _
                                CShort(Val(objLockerBranchPara.ServicePatternNo)), PLAccountNumber, objTempDailyTrn.TrnDate, objTempDailyTrn.Amount, StrServtaxVoucherInfo, False)
                        End If
                    End If
                    If AccountIsValid Then
                        ' Example: paid 1500 with tax 270 gives a PL amount of 1770 when the
                        ' reference account is valid.
                        objTempDailyTrn.Amount = objTempDailyTrn.Amount + Math.Round(ToBeCalcServTaxAmt, 2)
                    End If
                    If AccLinked Then
                        objTempDailyTrn.ServiceTaxVoucherInfo = ToBeCalcServTaxAmt
                    Else
                        objTempDailyTrn.ServiceTaxVoucherInfo = StrServtaxVoucherInfo
                    End If
                    ' The PL voucher is inserted only for a valid account. The tax voucher follows
                    ' only after that insert succeeds, and the function returns the result of the
                    ' last insert made.
                    If (objTempDailyTrn.IsValidAccount) Then
                        VoucherGenerated = objTempDailyTrn.InsertUpdateRecord()
                        If VoucherGenerated Then
                            If (ToBeCalcServTaxAmt <> 0) And (AccountIsValid = True) Then
                                objTempDailyTrn.Amount = Math.Round(ToBeCalcServTaxAmt, 2)
                                objTempDailyTrn.AcNo = RefAcNo
                                objTempDailyTrn.CrDr = 6
                                objTempDailyTrn.TrnType = TransactionNatureEnum.Debit

                                objTempDailyTrn.Particulars = "Locker Rent S.tax Voucher Against Trans# " & PropositionNo & _
                                    "  " & DueDate & " TO " & AfterDueDate & "  " & AccountCurrentInRunTime.LockerAccount.LockerType & " - " & AccountCurrentInRunTime.LockerAccount.LockerNumber

                                objTempDailyTrn.VoucherType = VoucherTypesEnum.TransferVoucher
                                objTempDailyTrn.TrnProcessType = TransProcessEnum.Loading
                                objTempDailyTrn.Authorised = 1
                                objTempDailyTrn.SystemGenerated = 1
                                objTempDailyTrn.OperatorID = objTempDailyTrn.Supervisor
                                objTempDailyTrn.EntryNode = objTempDailyTrn.AuthorisationNode
                                objTempDailyTrn.ServiceTaxVoucherInfo = ""
                                If objTempDailyTrn.TrnType = 1 Then
                                    objTempDailyTrn.ScrollID = 0
                                End If
                                VoucherGenerated = objTempDailyTrn.InsertUpdateRecord
                            End If
                            obj = New bFriTrans
                            objTempDailyTrn.ServiceTaxVoucherInfo = ""
                            ToBeCalcServTaxAmt = 0
                        End If
                        GeneratePLLockerRentVoucherTem = VoucherGenerated
                    End If

                ElseIf LockerActualAmt < PLProposedAmt Then

                    'generate the charge in the GL account
                    'generate the fees/rent in the PL account
                    objTempDailyTrn.TrnAuto = 0
                    objTempDailyTrn.AdviceFlag = 0
                    objTempDailyTrn.CashierAuto = 0
                    objTempDailyTrn.CashierOption = 0
                    objTempDailyTrn.DepositNumber = 0
                    objTempDailyTrn.ChequeAlpha = ""
                    objTempDailyTrn.ChequeDate = System.DBNull.Value
                    objTempDailyTrn.ChequeNumber = 0
                    objTempDailyTrn.CorrectionAuthoriser = 0
                    objTempDailyTrn.CorrectionInd = 0
                    objTempDailyTrn.CorrectionNode = 0
                    objTempDailyTrn.CorrectionOperator = 0
                    objTempDailyTrn.LedgerNumber = 0
                    objTempDailyTrn.LoanAdjIndicator = 0
                    objTempDailyTrn.PrintedInPassBook = 0
                    objTempDailyTrn.TokenID = 0
                    objTempDailyTrn.ValueDate = System.DBNull.Value
                    ' As on the equal-amount path, the whole paid amount goes to the GL account
                    ' first. This insert is not checked with IsValidAccount.
                    objTempDailyTrn.AcNo = GLAccountNumber

                    If objTempDailyTrn.CrDr = TransactionNatureEnum.Credit Then
                        objTempDailyTrn.TrnType = TransactionNatureEnum.Credit
                    ElseIf objTempDailyTrn.CrDr = TransactionNatureEnum.Debit Then
                        objTempDailyTrn.TrnType = TransactionNatureEnum.Debit
                    End If
                    objTempDailyTrn.Particulars = "Locker Rent GL Voucher Against Trans# " & PropositionNo & _
                    "  " & DueDate & " TO " & AfterDueDate & "  " & AccountCurrentInRunTime.LockerAccount.LockerType & " - " & AccountCurrentInRunTime.LockerAccount.LockerNumber

                    objTempDailyTrn.VoucherType = VoucherTypesEnum.TransferVoucher
                    objTempDailyTrn.TrnProcessType = TransProcessEnum.Loading
                    objTempDailyTrn.Authorised = 1
                    objTempDailyTrn.SystemGenerated = 1
                    objTempDailyTrn.OperatorID = objTempDailyTrn.Supervisor
                    objTempDailyTrn.EntryNode = objTempDailyTrn.AuthorisationNode
                    objTempDailyTrn.ServiceTaxVoucherInfo = ""
                    If objTempDailyTrn.TrnType = 1 Then
                        objTempDailyTrn.ScrollID = 0
                    End If
                    VoucherGenerated = objTempDailyTrn.InsertUpdateRecord

                    ' Same FixAmt split as the equal-amount path: a GL debit of FixAmt, then a PL
                    ' posting of FixAmt plus tax when AccountIsValid, then an optional tax debit
                    ' to RefAcNo.
                    If FixAmt > 0 Then
                        objTempDailyTrn.TrnAuto = 0
                        objTempDailyTrn.AdviceFlag = 0
                        objTempDailyTrn.CashierAuto = 0
                        objTempDailyTrn.CashierOption = 0
                        objTempDailyTrn.DepositNumber = 0
                        objTempDailyTrn.ChequeAlpha = ""
                        objTempDailyTrn.ChequeDate = System.DBNull.Value
                        objTempDailyTrn.ChequeNumber = 0
                        objTempDailyTrn.CorrectionAuthoriser = 0
                        objTempDailyTrn.CorrectionInd = 0
                        objTempDailyTrn.CorrectionNode = 0
                        objTempDailyTrn.CorrectionOperator = 0
                        objTempDailyTrn.LedgerNumber = 0
                        objTempDailyTrn.LoanAdjIndicator = 0
                        objTempDailyTrn.PrintedInPassBook = 0
                        objTempDailyTrn.TokenID = 0
                        objTempDailyTrn.ValueDate = System.DBNull.Value
                        objTempDailyTrn.AcNo = GLAccountNumber
                        objTempDailyTrn.Amount = Math.Round(FixAmt, 2)
                        objTempDailyTrn.CrDr = 6
                        objTempDailyTrn.TrnType = TransactionNatureEnum.Debit

                        objTempDailyTrn.Particulars = "Locker Rent GL Voucher Against Trans# " & PropositionNo & _
                    "  " & DueDate & " TO " & AfterDueDate & "  " & AccountCurrentInRunTime.LockerAccount.LockerType & " - " & AccountCurrentInRunTime.LockerAccount.LockerNumber

                        objTempDailyTrn.VoucherType = VoucherTypesEnum.TransferVoucher
                        objTempDailyTrn.TrnProcessType = TransProcessEnum.Loading
                        objTempDailyTrn.Authorised = 1
                        objTempDailyTrn.SystemGenerated = 1
                        objTempDailyTrn.OperatorID = objTempDailyTrn.Supervisor
                        objTempDailyTrn.EntryNode = objTempDailyTrn.AuthorisationNode
                        objTempDailyTrn.ServiceTaxVoucherInfo = ""
                        If objTempDailyTrn.TrnType = 1 Then
                            objTempDailyTrn.ScrollID = 0
                        End If
                        VoucherGenerated = objTempDailyTrn.InsertUpdateRecord

                        'now proceed to debit the PLAccount with the losters value
                        objTempDailyTrn.TrnAuto = 0
                        objTempDailyTrn.AdviceFlag = 0
                        objTempDailyTrn.CashierAuto = 0
                        objTempDailyTrn.CashierOption = 0
                        objTempDailyTrn.DepositNumber = 0
                        objTempDailyTrn.ChequeAlpha = ""
                        objTempDailyTrn.ChequeDate = System.DBNull.Value
                        objTempDailyTrn.ChequeNumber = 0
                        objTempDailyTrn.CorrectionAuthoriser = 0
                        objTempDailyTrn.CorrectionInd = 0
                        objTempDailyTrn.CorrectionNode = 0
                        objTempDailyTrn.CorrectionOperator = 0
                        objTempDailyTrn.LedgerNumber = 0
                        objTempDailyTrn.LoanAdjIndicator = 0
                        objTempDailyTrn.PrintedInPassBook = 0
                        objTempDailyTrn.TokenID = 0
                        objTempDailyTrn.ValueDate = System.DBNull.Value
                        ' Amount is set to FixAmt before the tax calculation, so the tax below is
                        ' charged on FixAmt.
                        objTempDailyTrn.Amount = Math.Round(FixAmt, 2)
                        objTempDailyTrn.AcNo = PLAccountNumber
                        objTempDailyTrn.CrDr = 3
                        objTempDailyTrn.TrnType = 3

                        objTempDailyTrn.Particulars = "Locker Rent PL Voucher Against Trans# " & PropositionNo & _
                    "  " & DueDate & " TO " & AfterDueDate & "  " & AccountCurrentInRunTime.LockerAccount.LockerType & " - " & AccountCurrentInRunTime.LockerAccount.LockerNumber

                        objTempDailyTrn.VoucherType = VoucherTypesEnum.TransferVoucher
                        objTempDailyTrn.TrnProcessType = TransProcessEnum.Loading
                        objTempDailyTrn.Authorised = 1
                        objTempDailyTrn.SystemGenerated = 1
                        objTempDailyTrn.OperatorID = objTempDailyTrn.Supervisor
                        objTempDailyTrn.EntryNode = objTempDailyTrn.AuthorisationNode
                        If objTempDailyTrn.TrnType = 1 Then
                            objTempDailyTrn.ScrollID = 0
                        End If
                        If (objLockerBranchPara.GetRecord(objTempDailyTrn.BranchCode, AccountCurrentInRunTime.LockerAccount.LockerType)) Then
                            objChargeCalc = New bChargeCalc
                            objSTaxPatterns = New STaxPatterns
                            If objBankPara.BankNature = 11 Then
                                ToBeCalcServTaxAmt = ToBeCalcServTaxAmt
                            ElseIf (objSTaxPatterns.GetRecord(objLockerBranchPara.ServicePatternNo)) Then
                                ToBeCalcServTaxAmt = objChargeCalc.GetServicetaxNew(CShort(Val(objLockerBranchPara.ServiceCode)), _
                                   CShort(Val(objLockerBranchPara.ServicePatternNo)), PLAccountNumber, objTempDailyTrn.TrnDate, objTempDailyTrn.Amount, StrServtaxVoucherInfo, False)
                            End If
                        End If
                        ' The tax is added to the PL amount only for a valid reference account.
                        If AccountIsValid Then
                            objTempDailyTrn.Amount = Math.Round(FixAmt, 2) + Math.Round(ToBeCalcServTaxAmt, 2)
                        Else
                            objTempDailyTrn.Amount = Math.Round(FixAmt, 2)
                        End If
                        If AccLinked Then
                            objTempDailyTrn.ServiceTaxVoucherInfo = ToBeCalcServTaxAmt
                        Else
                            objTempDailyTrn.ServiceTaxVoucherInfo = StrServtaxVoucherInfo
                        End If
                        VoucherGenerated = objTempDailyTrn.InsertUpdateRecord
                        ' The tax voucher inherits every field it does not set from the PL voucher
                        ' just inserted.
                        If (ToBeCalcServTaxAmt <> 0) And (AccountIsValid = True) Then
                            objTempDailyTrn.Amount = Math.Round(ToBeCalcServTaxAmt, 2)
                            objTempDailyTrn.AcNo = RefAcNo
                            objTempDailyTrn.CrDr = 6
                            objTempDailyTrn.TrnType = TransactionNatureEnum.Debit

                            objTempDailyTrn.Particulars = "Locker Rent S.tax Voucher Against Trans# " & PropositionNo & _
                    "  " & DueDate & " TO " & AfterDueDate & "  " & AccountCurrentInRunTime.LockerAccount.LockerType & " - " & AccountCurrentInRunTime.LockerAccount.LockerNumber

                            objTempDailyTrn.VoucherType = VoucherTypesEnum.TransferVoucher
                            objTempDailyTrn.TrnProcessType = TransProcessEnum.Loading
                            objTempDailyTrn.Authorised = 1
                            objTempDailyTrn.SystemGenerated = 1
                            objTempDailyTrn.OperatorID = objTempDailyTrn.Supervisor
                            objTempDailyTrn.EntryNode = objTempDailyTrn.AuthorisationNode
                            objTempDailyTrn.ServiceTaxVoucherInfo = ""
                            If objTempDailyTrn.TrnType = 1 Then
                                objTempDailyTrn.ScrollID = 0
                            End If
                            VoucherGenerated = objTempDailyTrn.InsertUpdateRecord
                        End If
                        objTempDailyTrn.ServiceTaxVoucherInfo = ""
                        ToBeCalcServTaxAmt = 0
                    End If
                End If

            End If
        Catch ex As Exception
        Finally

            ' Runs on every path, including after an exception, but updates the locker only when
            ' the last insert succeeded. The appropriation amount is the paid amount less FixAmt:
            ' paid 3000 with FixAmt 240 stores 2760 together with the working date. When the paid
            ' amount is 0, or FixAmt exceeds it, both fields are left unchanged, yet the account
            ' and the locker are still rewritten.
            If VoucherGenerated Then
                ' Errors here are swallowed. If the account update succeeds and the locker update
                ' fails, the account keeps its new values while the locker does not.
                Try
                    If (PLProposedAmt <> 0) And (PLProposedAmt - FixAmt >= 0) Then
                        AccountCurrentInRunTime.LockerAccount.AppropriationAmount = Math.Round(PLProposedAmt - FixAmt, 2)
                        AccountCurrentInRunTime.LockerAccount.AppropriationDate = objBankPara.WorkingDate
                    End If
                    AccountCurrentInRunTime.LockerAccount.InsertUpdateRecord(DataUpdateEnum.Update)
                    Locker = New bLocker
                    ' VoucherGenerated is reused to hold the result of the locker lookup; the
                    ' function's result was assigned earlier, so this does not change it. The
                    ' locker row is found by the account's branch, type, number and status.
                    VoucherGenerated = Locker.GetRecord(AccountCurrentInRunTime.LockerAccount.BranchCode, AccountCurrentInRunTime.LockerAccount.LockerType, AccountCurrentInRunTime.LockerAccount.LockerNumber, AccountCurrentInRunTime.LockerAccount.Status)
                    If VoucherGenerated Then
                        If (PLProposedAmt <> 0) And (PLProposedAmt - FixAmt >= 0) Then
                            Locker.AppropriationAmount = Math.Round(PLProposedAmt - FixAmt, 2)
                            Locker.AppropriationDate = objBankPara.WorkingDate
                        End If
                        Locker.InsertUpdateRecord(DataUpdateEnum.Update)
                    End If
                Catch ex As Exception

                End Try


            End If
            ' Released on every path, whether or not an exception was thrown.
            ObjLockerParam = Nothing
            obj = Nothing
            objChargeCalc = Nothing
            objSTaxPatterns = Nothing
            objLockerBranchPara = Nothing
            objTempDailyTrn = Nothing
        End Try
    End Function

End Class
