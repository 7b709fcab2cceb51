' Runs two batch jobs for the working date: paying out matured deposits into the accounts they
' credit, and auto-renewing matured fixed deposits. Both jobs fetch their rows through objNewDate,
' load each deposit into the shared objDaily.Accounts and raise Process for each row. Each posting
' fills the class-level transaction fields (account, deposit number, amount, debit/credit, voucher
' type, particulars) and then calls DailyTransaction. The debit side always goes first, followed
' by SaveDepositTransaction, and any later step is skipped for that row when either of them
' returns False. Any exception is rethrown through LANVOVEXError, and the Finally blocks drop the
' fetched tables.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Constants
Imports Solroza.Banking.CBS.CBSComponents

Partial Public Class bNewDate
    Inherits BusinessCommon

    Private Const gModuleName As String = "CBSProc.bNewDate"

    ''' <summary>
    ''' Rows being processed by whichever job is running; cleared in each job's Finally block,
    ''' including after an early Exit Sub.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Every account lookup and posting goes through this one object, so each GetRecord call
    ''' replaces the account data that earlier lines read from objDaily.Accounts.
    ''' </summary>
    Private objDaily As bDailyTransactions
    ''' <summary>
    ''' These fields, down to TDBatchNumber, are filled in before each DailyTransaction call to
    ''' describe one posting, so every posting must set all of them again.
    ''' </summary>
    Private AcNo As Double
    Private CreditDebit As Short
    Private TransferBatchNumber As Integer
    Private TrnType As Short
    Private DepositNumber As Short
    Private Amount As Decimal
    Private Particulars As String
    Private BranchCode As Integer
    Private LedgerNumber As Short
    Private VoucherType As Short
    Private ValueDate As Object
    Private BCRemarks As String
    Private Favouring As String
    Private RemiterName As String
    Private SUBTRCODE As String
    Private mInstrumentNo As Integer
    Private TDBatchNumber As Integer
    Private Days As Short     'Used for Days fraction of time in Interest Calculation for FD
    Private TMonth As Short     'Number Of Terms OF TIME Measured In Month
    Private DepNo As Integer   'Used for Deposite Number to get SanctionLimit for Loan A/c
    Private ErrNo As Short
    Private intAccessLogID As Integer
    Private GetAcno As Short
    Private MaturityDate As Date
    Private MaturityAmount As Decimal
    Private deciRate As Decimal
    ''' <summary>
    ''' Zero-based index of the current row; it is reported with TotalRecords through the Process
    ''' event.
    ''' </summary>
    Private CurrentRecord As Integer
    Private TotalRecords As Integer

    Public NodeID As Short
    Public UserId As Short
    ''' <summary>
    ''' Selects which rows each job fetches, and stamps the renewal date and deposit date of renewed
    ''' deposits and the dates on moved lien rows.
    ''' </summary>
    Public WorkingDate As Date
    Public LastDate As Date

    ''' <summary>
    ''' Message holds "Processing AcNo/DepositNumber", CurrentRecord is the zero-based row index and
    ''' TotalRecords is the row count of the job.
    ''' </summary>
    Public Delegate Sub ProcessEventHandler(ByVal Message As String, ByVal CurrentRecord As Integer, ByVal TotalRecords As Integer)
    Public Event Process As ProcessEventHandler

    ''' <summary>
    ''' Pays each matured deposit returned for WorkingDate: it debits the deposit, then credits
    ''' either one maturity-credit account or several accounts split by percentage.
    ''' </summary>
    Public Sub TransferIntoAccount()
        Dim deciInterestAmount As Decimal
        Dim AccountOpen As Boolean, RecordExists As Boolean
        Dim intMaturityDepNo As Short, Ledger As Short
        Dim deciAdjAmount As Decimal
        Dim AcType As Double
        Dim AccountNature As EnumClass.GLPLAccountNatureEnum
        Dim rsCr As DataTable
        Try
            Dim strAccountType As String
            Dim dblAcNo As Double
            Dim strName As String
            Dim deciNetAmount As Decimal, deciRemAmount As Decimal
            Dim intCrCntr As Integer

            TrnFieldINI()

            rsMain = objNewDate.GetRecordsForTrfrIntoAccount(WorkingDate)
            If rsMain IsNot Nothing AndAlso rsMain.Rows.Count <> 0 Then

                TotalRecords = rsMain.Rows.Count

                For intcntr As Integer = 0 To rsMain.Rows.Count - 1
                    CurrentRecord = intcntr
                    RaiseEvent Process("Processing " & rsMain.Rows(intcntr)("AcNo") & "/" & rsMain.Rows(intcntr)("DepositNumber"), CurrentRecord, TotalRecords)
                    ' Gives the Windows Forms message loop three passes so a handler of Process
                    ' can update the screen before this row's work blocks the thread.
                    For intRefresh As Byte = 1 To 3
                        System.Windows.Forms.Application.DoEvents()
                    Next

                    ' A null MaturityCrAcNo becomes 0, which leaves AccountOpen False and sends
                    ' the credit to the percentage-split path further down.
                    AcType = IIf(IsDBNull(rsMain.Rows(intcntr)("MaturityCrAcNo")), 0, rsMain.Rows(intcntr)("MaturityCrAcNo"))
                    If AcType <> 0 Then
                        ' The nature of the credit account is read here because the deposit
                        ' account is loaded into the same objDaily.Accounts just below, which
                        ' replaces this data.
                        AccountOpen = objDaily.Accounts.GetRecord(AcType, Nothing, 0, 0, True, True)
                        If AccountOpen And Me(AcType) = EnumClass.AcGroup.Account Then
                            AccountNature = objDaily.Accounts.GLPL.AccountNature
                        Else
                            AccountNature = EnumClass.GLPLAccountNatureEnum.None
                        End If
                    Else
                        AccountOpen = False
                        AccountNature = EnumClass.GLPLAccountNatureEnum.None
                    End If

                    dblAcNo = rsMain.Rows(intcntr)("AcNo")
                    intMaturityDepNo = rsMain.Rows(intcntr)("DepositNumber")
                    ' Rows whose deposit cannot be loaded are skipped without any posting.
                    If Not objDaily.Accounts.GetRecord(dblAcNo, intMaturityDepNo, 0, 0, True, True) Then Continue For

                    strName = objDaily.Accounts.Name
                    Ledger = objDaily.Accounts.Ledger
                    With objDaily.Accounts.DepositMaster
                        deciNetAmount = .NetPayable
                        strAccountType = objDaily.Accounts.AccountType.SchemeNature

                        If deciNetAmount > 0 Then
                            ' For a deposit whose scheme nature is "R", nothing is paid while the
                            ' paid installments are fewer than the due installments.
                            If strAccountType = "R" Then
                                If .PaidInstallment < .DueInstallament Then
                                    Continue For
                                End If
                            End If

                            ' The payment remarks, favouring name and "PO" sub-code are filled in
                            ' only when the credit account is a liability-natured account;
                            ' otherwise they are blanked, so values from an earlier row are not
                            ' carried over.
                            If AccountOpen And Me(AcType) = EnumClass.AcGroup.Account And AccountNature = EnumClass.GLPLAccountNatureEnum.Liability Then
                                BCRemarks = "F.D. Payment " & dblAcNo & "/" & intMaturityDepNo
                                Favouring = strName
                                RemiterName = ""
                                SUBTRCODE = "PO"

                                BranchCode = gBranchCode(rsMain.Rows(intcntr)("AcNo"))
                            Else
                                BCRemarks = ""
                                Favouring = ""
                                RemiterName = ""
                                SUBTRCODE = ""
                            End If

                            ' The debit is the deposit amount less part withdrawals, while the
                            ' credit side pays NetPayable. For example, a deposit of 10000 with no
                            ' part withdrawal and a NetPayable of 10800 is debited 10000 and
                            ' credited 10800.
                            deciInterestAmount = CType(.DepositAmount - .PartWithdrawal, Decimal)
                            deciAdjAmount = .NetPayable - deciInterestAmount

                            'Added To Show Multiple Transaction on OLD NEW DATE
                            TransferBatchNumber = 0
                            TDBatchNumber = 0

                            TrnType = EnumClass.TransactionTypeEnum.Transfer
                            AcNo = .Acno
                            DepositNumber = .DepositNumber
                            BranchCode = .BranchCode
                            CreditDebit = EnumClass.TransactionNatureEnum.Debit
                            Amount = deciInterestAmount
                            Particulars = "Amt trfr to " & AcType
                            LedgerNumber = Ledger

                            VoucherType = EnumClass.TransferScroll.FDPayment

                            RecordExists = DailyTransaction(True)

                            If RecordExists = False Then
                                Continue For
                            End If

                            ' Runs after the debit posting. The credit is posted only when both
                            ' the debit and this save return True; otherwise the loop moves on to
                            ' the next row.
                            RecordExists = objDaily.SaveDepositTransaction(0, False, 0)

                            If RecordExists = False Then
                                Continue For
                            End If

                            If AccountOpen And AcType <> 0 Then
                                AcNo = AcType
                                DepositNumber = 0
                                CreditDebit = EnumClass.TransactionNatureEnum.Credit
                                TrnType = EnumClass.TransactionTypeEnum.Transfer
                                Amount = deciNetAmount
                                Particulars = "Amt trfr from " & dblAcNo & "/" & intMaturityDepNo
                                ' This first takes the ledger of the deposit still held in
                                ' objDaily.Accounts, and is replaced below once the credit account
                                ' has been reloaded.
                                LedgerNumber = objDaily.Accounts.Ledger
                                VoucherType = EnumClass.TransferScroll.Transfer
                                ' The voucher type defaults to Transfer. It becomes Deposit for a
                                ' liability-natured account, or Income when gBaseType reports an
                                ' income account.
                                If Me(AcType) = EnumClass.AcGroup.Account And AccountNature = EnumClass.GLPLAccountNatureEnum.Liability Then
                                    VoucherType = EnumClass.TransferScroll.Deposit
                                ElseIf gBaseType(AcType) = EnumClass.AcBaseType.Incomes Then
                                    VoucherType = EnumClass.TransferScroll.Income
                                End If

                                ' The credit account is reloaded so its ledger is used. If the
                                ' reload fails, no credit is posted for this row.
                                RecordExists = objDaily.Accounts.GetRecord(AcNo, Nothing, 0, 0, True, True)
                                If RecordExists = True Then
                                    LedgerNumber = objDaily.Accounts.Ledger
                                    DailyTransaction(True)
                                End If
                            Else
                                ' With no open maturity-credit account, the payout is split across
                                ' the pay-to accounts and percentages returned for this deposit.
                                rsCr = objNewDate.GetRecordsForMultipleCredit(dblAcNo, intMaturityDepNo)

                                deciRemAmount = deciNetAmount

                                For intCrCntr = 0 To rsCr.Rows.Count - 1
                                    If objDaily.Accounts.GetRecord(rsCr.Rows(intCrCntr)("PayToAcno"), Nothing, 0, 0, True, True) = True Then
                                        AcNo = rsCr.Rows(intCrCntr)("PayToAcno")
                                        DepositNumber = 0
                                        CreditDebit = EnumClass.TransactionNatureEnum.Credit
                                        TrnType = EnumClass.TransactionTypeEnum.Transfer
                                        ' Each share is rounded to the nearest whole unit, and the
                                        ' last row, or a share larger than what is left, takes the
                                        ' remainder instead. For example, a NetPayable of 1001
                                        ' split 50/50 gives Int(500.5 + 0.5) = 501 first, which
                                        ' leaves 500 for the last row.
                                        Amount = Int(((deciNetAmount * rsCr.Rows(intCrCntr)("Percentage")) / 100) + 0.5)
                                        If deciRemAmount - Amount < 0 Or intCrCntr = rsCr.Rows.Count - 1 Then
                                            Amount = deciRemAmount
                                        End If

                                        Particulars = "Amt trfr from " & dblAcNo & "/" & intMaturityDepNo
                                        LedgerNumber = objDaily.Accounts.Ledger
                                        VoucherType = EnumClass.TransferScroll.Transfer
                                        ' The remainder is reduced only when the posting succeeds,
                                        ' so the amount of a failed share stays available to later
                                        ' rows.
                                        RecordExists = DailyTransaction(True)
                                        If RecordExists = True Then
                                            deciRemAmount = deciRemAmount - Amount
                                        End If

                                        ' The split stops once the whole net amount has been
                                        ' credited.
                                        If deciRemAmount <= 0 Then Exit For
                                    End If
                                Next
                                rsCr = Nothing
                            End If
                        End If
                    End With
                Next
            End If

            ' Both batch numbers are left at 0 so that later postings do not pick up this job's
            ' values.
            TDBatchNumber = 0
            TransferBatchNumber = 0

        Catch ex As Exception
            ' Any failure is rethrown wrapped by LANVOVEXError together with the method and module
            ' names.
            Throw LANVOVEXError(ex, "TransferIntoAccount", gModuleName)
        Finally
            rsMain = Nothing
            rsCr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Renews each fixed deposit returned for WorkingDate. It closes the old deposit by a debit,
    ''' creates a new deposit number under the same account with NetPayable as principal and credits
    ''' it, then moves liens, distribution details and interest-payment records to the new deposit.
    ''' </summary>
    Public Sub FDAutoRenewal()
        Dim RecordExists As Boolean
        Dim EffectiveDate As Object
        Dim intMonth As Short, TempAArray As Short
        Try
            Dim Stat As Short, intIntPattern As Short
            Dim deciDepositAmount As Decimal
            Dim udtFDPayment As dDepositmaster
            Dim udtLien As dLien
            Dim bIntPayDetail As bInterestPaymentDetail
            Dim rs As DataTable, cntr As Integer

            ' This instance is used only to obtain the next deposit number for the account.
            udtFDPayment = New dDepositmaster
            TrnFieldINI()
            rsMain = objNewDate.GetRecordsForFDAutoRenewal(WorkingDate)

            If rsMain Is Nothing Then Exit Sub

            If rsMain.Rows.Count = 0 Then Exit Sub

            TotalRecords = rsMain.Rows.Count

            For intcntr As Integer = 0 To rsMain.Rows.Count - 1
                CurrentRecord = intcntr
                RaiseEvent Process("Processing " & rsMain.Rows(intcntr)("AcNo") & "/" & rsMain.Rows(intcntr)("DepositNumber"), CurrentRecord, TotalRecords)
                For intRefresh As Byte = 1 To 3
                    System.Windows.Forms.Application.DoEvents()
                Next
                If objDaily.Accounts.GetRecord(rsMain.Rows(intcntr)("AcNo"), rsMain.Rows(intcntr)("DepositNumber"), 0, 0, True, True) = True Then
                    With objDaily.Accounts.DepositMaster
                        deciDepositAmount = .NetPayable
                        intIntPattern = .InterestPattern

                        ' Deposits with a zero NetPayable are passed over and not renewed.
                        If deciDepositAmount <> 0 Then
                            Rem Debit the Dep. Account with Principal + Int payment.

                            AcNo = .Acno
                            LedgerNumber = objDaily.Accounts.Ledger
                            ' The debit is the deposit amount less part withdrawals, while the
                            ' renewed deposit is opened and credited with NetPayable.
                            Amount = CType(.DepositAmount - .PartWithdrawal, Decimal)
                            DepositNumber = .DepositNumber
                            BranchCode = .BranchCode
                            CreditDebit = EnumClass.TransactionNatureEnum.Debit
                            TrnType = EnumClass.TransactionTypeEnum.Transfer
                            VoucherType = EnumClass.TransferScroll.FDPayment
                            Particulars = "FD Auto Renewal"
                            TransferBatchNumber = 0
                            TDBatchNumber = 0

                            RecordExists = DailyTransaction(False)
                            If RecordExists = False Then Continue For

                            ' blnFromDayBegin is True only for the duration of this save and is
                            ' reset right after it.
                            objDaily.blnFromDayBegin = True
                            RecordExists = objDaily.SaveDepositTransaction(0, False, 0)
                            objDaily.blnFromDayBegin = False
                            If RecordExists = False Then Continue For

                            ' The deposit is reloaded after the save so the fields below come from
                            ' the stored record; the result of the reload is not checked.
                            RecordExists = objDaily.Accounts.GetRecord(rsMain.Rows(intcntr)("AcNo"), rsMain.Rows(intcntr)("DepositNumber"), 0, 0, True, True)

                            Rem Calculate Maturity Date and Maturity Value.
                            MaturityDate = DateAdd(DateInterval.Day, .PeriodDays, CDate(.MaturityDate))
                            ' The new term starts at the old maturity date: PeriodDays days are
                            ' added first and then PeriodMonth months, and this order matters when
                            ' the result lands near a month end.
                            MaturityDate = DateAdd(DateInterval.Month, .PeriodMonth, MaturityDate)

                            deciRate = 0
                            ' A deposit without its own interest pattern uses the branch account
                            ' type's pattern, if that is non-zero. The rate is looked up at the
                            ' old maturity date for the debited amount and the same period.
                            If intIntPattern = 0 Then
                                If objDaily.Accounts.AccountTypeBranch.InterestRatePattern <> 0 Then
                                    deciRate = .FindRate(objDaily.Accounts.AccountTypeBranch.InterestRatePattern, CDate(.MaturityDate), Amount, .PeriodMonth, .PeriodDays, False)
                                End If
                            Else
                                deciRate = .FindRate(intIntPattern, CDate(.MaturityDate), Amount, .PeriodMonth, .PeriodDays, False)
                            End If

                            ' When no rate is found, the deposit's existing interest rate carries
                            ' over.
                            If deciRate = 0 Then
                                deciRate = .InterestRate
                            End If
                            ' The maturity value is computed on NetPayable as principal, from the
                            ' old maturity date to the new one, at the rate chosen above.
                            MaturityAmount = .GetMaturity(EnumClass.TDNatureEnum.FDWithNonReinvestment, Me(rsMain.Rows(intcntr)("AcNo")), deciDepositAmount, .PeriodMonth, .PeriodDays, CDate(.MaturityDate), MaturityDate, deciRate, objDaily.Accounts.AccountType.CummulativeNoncummulative, objDaily.Accounts.AccountType.InterestRest, False, 0, objDaily.Accounts.CurrencyCode, False, True)

                            ' The old maturity date becomes both the deposit date and the
                            ' provision date of the renewed deposit.
                            EffectiveDate = .MaturityDate
                            .InitialiseValuesForRenewal()

                            .OldAcNo = AcNo
                            .OldDepositNumber = DepositNumber
                            .Status = 3
                            ' The renewed deposit keeps the account number, gets the next deposit
                            ' number, and records the old number in OldDepositNumber.
                            .DepositNumber = udtFDPayment.GetNextDepositNumber(rsMain.Rows(intcntr)("AcNo"))
                            .DepositAmount = deciDepositAmount
                            .DepositDate = EffectiveDate
                            .InterestRate = deciRate
                            .InterestPattern = intIntPattern
                            .ProvisionDate = EffectiveDate
                            ' For an urban cooperative bank, the receipt-printed flag follows the
                            ' account type's RenewFDReceiptPrint setting; any other bank nature
                            ' always sets it to 1.
                            If GetBankNature() = EnumClass.BankNatureEnum.UrbanCooperativeBank Then
                                If objDaily.Accounts.AccountType.RenewFDReceiptPrint = 1 Then
                                    .FDRprinted = 1
                                Else
                                    .FDRprinted = 0
                                End If
                            Else
                                .FDRprinted = 1
                            End If

                            intMonth = Month(EffectiveDate)

                            ' The interest frequency becomes a step in months, with 99 standing
                            ' for at maturity; NotSet is treated as monthly.
                            Select Case .InterestFrequency
                                Case EnumClass.InterestFrequencyType.NotSet, EnumClass.InterestFrequencyType.Monthly
                                    TempAArray = 1
                                Case EnumClass.InterestFrequencyType.Quarterly
                                    TempAArray = 3
                                Case EnumClass.InterestFrequencyType.HalfYearly
                                    TempAArray = 6
                                Case EnumClass.InterestFrequencyType.Yearly
                                    TempAArray = 12
                                Case EnumClass.InterestFrequencyType.AtMaturity
                                    TempAArray = 99
                            End Select

                            ' For non-cumulative account types with IntOnPartyQtr set to Yes, the
                            ' first provision falls one step after the effective date. Otherwise
                            ' it falls on a calendar period end.
                            If objDaily.Accounts.AccountType.IntOnPartyQtr = EnumClass.IntOnPartyQtr.Yes And objDaily.Accounts.AccountType.CummulativeNoncummulative = EnumClass.CummNonCumm.NonCummulative Then
                                If TempAArray = 1 Then
                                    .ProvisionDueDate = DateAdd(DateInterval.Month, 1, CDate(EffectiveDate))
                                ElseIf TempAArray = 3 Then
                                    .ProvisionDueDate = DateAdd(DateInterval.Month, 3, CDate(EffectiveDate))
                                ElseIf TempAArray = 6 Then
                                    .ProvisionDueDate = DateAdd(DateInterval.Month, 6, CDate(EffectiveDate))
                                ElseIf TempAArray = 12 Then
                                    .ProvisionDueDate = DateAdd(DateInterval.Month, 12, CDate(EffectiveDate))
                                ElseIf TempAArray = 99 Then
                                    .ProvisionDueDate = MaturityDate
                                End If
                            Else
                                If TempAArray = 1 Or TempAArray = 3 Then
                                    ' This rounds the month up to the end of its quarter; monthly
                                    ' leaves it unchanged. For example, month 5 gives 5 Mod 3 = 2,
                                    ' so 3 - 2 = 1 is added and the result is 6, which yields the
                                    ' last day of June. Month 6 stays 6.
                                    intMonth += TempAArray - IIf(intMonth Mod TempAArray = 0, TempAArray, intMonth Mod TempAArray)

                                    ' The due date is built as day/abbreviated month/year text,
                                    ' using the last day of the adjusted month in the effective
                                    ' date's year.
                                    .ProvisionDueDate = getLastDayOfMonth(intMonth, Val(VB6.Format(EffectiveDate, "YYYY"))) & "/" & MonthName(intMonth, True) & "/" & VB6.Format(EffectiveDate, "YYYY")
                                End If

                                If TempAArray = 6 Then
                                    ' Half-yearly provisions fall on 31 Mar for January to March,
                                    ' on 30 Sep for April to September, and on 31 Mar of the next
                                    ' year for October to December.
                                    If intMonth >= 1 And intMonth < 4 Then
                                        .ProvisionDueDate = "31/Mar/" & VB6.Format(EffectiveDate, "YYYY")
                                    ElseIf intMonth > 3 And intMonth < 10 Then
                                        .ProvisionDueDate = "30/Sep/" & VB6.Format(EffectiveDate, "YYYY")
                                    Else
                                        .ProvisionDueDate = "31/Mar/" & Val(VB6.Format(EffectiveDate, "YYYY")) + 1
                                        'Next year 31 Mar
                                    End If
                                End If

                                ' Yearly provisions fall on 31 Mar of the same year for January to
                                ' March, and on 31 Mar of the next year otherwise.
                                If TempAArray = 12 Then
                                    .ProvisionDueDate = "31/Mar/" & VB6.Format(EffectiveDate, "YYYY")
                                    If intMonth > 3 Then
                                        .ProvisionDueDate = "31/Mar/" & Val(VB6.Format(EffectiveDate, "YYYY")) + 1
                                        'Next year 31 Mar
                                    End If
                                End If

                                If TempAArray = 99 Then
                                    .ProvisionDueDate = MaturityDate
                                End If
                            End If
                            ' A provision due date is never left later than the new maturity date.
                            If .ProvisionDueDate > MaturityDate Then .ProvisionDueDate = MaturityDate


                            .MaturityAmount = MaturityAmount

                            .MaturityDate = MaturityDate

                            ' The renewal date and the date of deposit are the working date, while
                            ' DepositDate keeps the old maturity date.
                            .RenewalDate = WorkingDate
                            .DateOfDeposit = WorkingDate
                            .NoOfRenewal = EnumClass.Misc.Renewed
                            .TotalRenewal = .TotalRenewal + 1

                            ' The original deposit date and receipt number come from the fetched
                            ' row; a null receipt number is stored as an empty string.
                            .OriginalDepoDate = rsMain.Rows(intcntr)("DepositDate")
                            .OriginalReceiptNo = IIf(IsDBNull(rsMain.Rows(intcntr)("ReceiptNumber")), "", rsMain.Rows(intcntr)("ReceiptNumber"))
                            .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)

                            'Credit the Deposit Account again
                            DepositNumber = .DepositNumber
                            AcNo = .Acno
                            BranchCode = .BranchCode
                            ' The credit goes to the new deposit number for the full NetPayable,
                            ' and the result of DailyTransaction is not checked.
                            CreditDebit = EnumClass.TransactionNatureEnum.Credit
                            TrnType = EnumClass.TransactionTypeEnum.Transfer
                            Particulars = "Renewal OF " & rsMain.Rows(intcntr)("DepositNumber") & " for " & .DepositNumber
                            LedgerNumber = objDaily.Accounts.Ledger
                            VoucherType = EnumClass.TransferScroll.Auto
                            Amount = deciDepositAmount

                            DailyTransaction(False)

                            ' Lien rows of the old deposit whose indicator is not Renewal are
                            ' moved to the new deposit number, marked unauthorised and dated
                            ' WorkingDate. A null indicator counts as 0.
                            If .Lien = 1 Then
                                udtLien = New dLien
                                rs = udtLien.GetList(.Acno, CType(rsMain.Rows(intcntr)("DepositNumber"), Short), Nothing)
                                If rs.Rows.Count > 0 Then
                                    For cntr = 0 To rs.Rows.Count - 1
                                        Stat = IIf(IsDBNull(rs.Rows(cntr)("Indicator")), 0, rs.Rows(cntr)("Indicator"))
                                        If Stat <> EnumClass.LienEnum.Renewal Then
                                            rs.Rows(cntr)("Authorised") = 0
                                            rs.Rows(cntr)("NotingDate") = WorkingDate
                                            rs.Rows(cntr)("EffectiveDate") = WorkingDate
                                            rs.Rows(cntr)("DepositNumber") = DepositNumber
                                        End If
                                    Next
                                    ' The whole lien table is saved, including the Renewal rows
                                    ' that were left unchanged.
                                    udtLien.InsertUpdateRecord(rs)
                                End If
                            End If

                            ' Distribution details are copied from the old deposit to the new one
                            ' unless InterestPayment is 1.
                            If .InterestPayment <> 1 Then .CopyDistributionDetails(.Acno, rsMain.Rows(intcntr)("DepositNumber"), .Acno, .DepositNumber, True, True)

                            bIntPayDetail = New bInterestPaymentDetail

                            ' The old deposit's interest-payment detail is fetched twice, once
                            ' with the last flag False and once with it True, and each record
                            ' found is set to status 9.
                            If bIntPayDetail.GetRecord(.Acno, CType(rsMain.Rows(intcntr)("DepositNumber"), Short), True, False) = True Then
                                bIntPayDetail.Status = 9
                                bIntPayDetail.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                            End If

                            If bIntPayDetail.GetRecord(.Acno, CType(rsMain.Rows(intcntr)("DepositNumber"), Short), True, True) = True Then
                                bIntPayDetail.Status = 9
                                bIntPayDetail.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                            End If
                            bIntPayDetail = Nothing

                            ' The new deposit is queued for printing under the current user and
                            ' the deposit's branch.
                            AddFDInPrintQ(.Acno, .DepositNumber, UserId, .BranchCode)

                        End If
                    End With
                End If
            Next

        Catch ex As Exception
            ' Errors are rethrown wrapped by LANVOVEXError with the method and module names.
            Throw LANVOVEXError(ex, "FDAutoRenewal", gModuleName)
        Finally
            rsMain = Nothing
        End Try
    End Sub


End Class
