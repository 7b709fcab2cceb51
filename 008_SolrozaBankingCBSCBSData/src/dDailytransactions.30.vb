' Two routines serve the daily-transactions module. The first checks a customer's other
' credit-type accounts and builds a warning text. The second posts a bill payment as one database
' transaction. GetCustomerHavingLoanAdvAccounts adds a "|"-terminated message to the caller's
' string for each of these: overdue loans, advance debit balances, overdue locker rent, and limits
' whose renewal falls in the next two days. Proc_InsertTrans_SP_ForBillPay first checks the
' request and decides whether the account belongs to another branch. It then writes one party
' voucher, or three inter-branch vouchers, plus a debit entry and an optional payment detail row.
' All of these are written on one connection and transaction. The single dTransactions object
' carries every voucher in turn, so its dly* fields are overwritten between inserts and restored
' from saved locals.
Imports Solroza.Banking.CBS.CBSData.dLoan
Imports Solroza.Banking.CBS.CBSData.dBranchParam
Imports Solroza.Banking.CBS.CBSData.dBankParam
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.CBSData.dAccounts
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.dAccountcodes
Imports Solroza.Banking.CBS.CBSData.dCurrencies
Imports System.Math
Imports Solroza.Banking.CBS.CBSData.dLockerAccount
Imports Solroza.Banking.CBS.CBSData.dLimitAccount
Imports Solroza.Banking.CBS.CBSData.dVehicleLoan
Imports Solroza.Banking.CBS.CBSData.dInvestments

Partial Class dDailytransactions
    Inherits DataCommon

    ''' <summary>
    ''' Returns True as soon as any warning is appended. warningMsg is appended to, never cleared,
    ''' so the caller must pass it empty if it wants only this customer's warnings. Accounts with
    ''' status 9 are left out of every due query.
    ''' </summary>
    Public Function GetCustomerHavingLoanAdvAccounts(ByVal custID As Long, ByVal acno As Long, ByRef warningMsg As String) As Boolean
        GetCustomerHavingLoanAdvAccounts = False
        Dim query As String = ""
        Dim dtCust As DataTable
        Try
            Dim bWorkingDate As Date = getBankWorkingDate()
            ' Counts the customer's other advance, loan and locker accounts, leaving out acno
            ' itself. If acno is the customer's only such account, none of the due queries run and
            ' the function returns False.
            query = "select count(acno) from accounts where basetype in (" & BaseTypeEnum.Advance & "," & BaseTypeEnum.LoanAccounts & "," & BaseTypeEnum.Locker & ") and customernumber=" & custID & " and acno <> " & acno
            If ExecuteScalar(query, True) > 0 Then
                ' The union yields at most two aggregate rows, each tagged with a constant
                ' basetype so the loop can tell them apart. The loan half joins loandetails with
                ' no basetype filter and sums overdue5. The advance half sums the absolute
                ' currentbd. For example, overdue5 values of 1200.5 and 300 produce " Customer is
                ' having Loan Account Due of 1500.50|".
                query = "select sum(ld.overdue5) dueamount," & BaseTypeEnum.LoanAccounts & " basetype from accounts a inner join loandetails ld on a.customernumber=" & custID & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.acno = ld.acno and ld.overdue5 > 0 " _
                          & " union " _
                          & " select sum(abs(currentbd)) dueamount," & BaseTypeEnum.Advance & " basetype from accounts a inner join accountmaster am on a.basetype=" & BaseTypeEnum.Advance & " and a.acno =am.acno and a.customernumber=" & custID & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 and abs(am.currentbd) > 0 "

                dtCust = OpenDataTable(query, , True)
                If Not IsNothing(dtCust) AndAlso dtCust.Rows.Count > 0 Then
                    For Each dr As DataRow In dtCust.Rows
                        ' An aggregate over no rows still returns a row with a null sum. Null & ""
                        ' gives "", which Val turns into 0, so such rows add no message.
                        If Val(dr("dueamount") & "") > 0 Then
                            Select Case dr("Basetype")
                                Case BaseTypeEnum.LoanAccounts
                                    warningMsg &= " Customer is having Loan Account Due of " & Val(dr("dueamount") & "").ToString("0.00") & "|"
                                Case BaseTypeEnum.Advance
                                    warningMsg &= " Customer is having Advance Account Due of " & Val(dr("dueamount") & "").ToString("0.00") & "|"
                            End Select
                            GetCustomerHavingLoanAdvAccounts = True
                        End If
                    Next
                End If

                ' Takes the earliest locker due date strictly before the bank working date. A due
                ' date equal to the working date is therefore not reported. Min returns a single
                ' row, which is null when nothing qualifies.
                query = " select Min(l.duedate) duedate from accounts a inner join LockerAccount l on a.basetype=" & BaseTypeEnum.Locker & " and a.acno =l.acno and a.customernumber=" & custID & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 and l.DueDate is not null and l.DueDate < '" & GetDateStringForSQL(bWorkingDate, False) & "' "

                dtCust = OpenDataTable(query, , True)
                If Not IsNothing(dtCust) AndAlso dtCust.Rows.Count > 0 Then
                    For Each dr As DataRow In dtCust.Rows
                        If Not IsDBNull(dr("duedate")) Then
                            warningMsg &= " Customer is having Locker Rent Due since " & CDate(dr("duedate")).ToString("dd/MM/yyyy") & "|"
                            GetCustomerHavingLoanAdvAccounts = True
                        End If
                    Next
                End If

                ' Takes the earliest renewal date from the working date through two days after it,
                ' both ends included by BETWEEN. With a working date of the 10th, renewals on the
                ' 10th, 11th or 12th raise the message. Both the account status and the limit
                ' status must differ from 9.
                query = " select Min(l.RenewalDate) RenewalDate from accounts a inner join LimitAccount l on a.basetype in (4,5) and a.acno =l.acno and l.TodAtInt=2 and a.customernumber=" & custID & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 and " & GetIsNullForSQL() & "(l.status,0) <> 9 and l.RenewalDate is not null and l.RenewalDate between '" & GetDateStringForSQL(bWorkingDate, False) & "' and '" & GetDateStringForSQL(bWorkingDate.AddDays(2), False) & "' "

                dtCust = OpenDataTable(query, , True)
                If Not IsNothing(dtCust) AndAlso dtCust.Rows.Count > 0 Then
                    For Each dr As DataRow In dtCust.Rows
                        If Not IsDBNull(dr("RenewalDate")) Then
                            warningMsg &= " Customer Adhoc Limit expires on " & CDate(dr("RenewalDate")).ToString("dd/MM/yyyy") & "|"
                            GetCustomerHavingLoanAdvAccounts = True
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Any failure is wrapped and rethrown, so callers get an exception rather than a False
            ' result.
            Throw LANVOVEXError(ex, "GetCustomerHavingLoanAdvAccounts", g_modName, True)
        Finally
            dtCust = Nothing
        End Try
    End Function


#Region "For Inter Branch"

#Region "ForBillPayments"
    ''' <summary>
    ''' Returns False and sets ErrorStr for validation and posting failures, rolling back any open
    ''' transaction first. Unexpected exceptions are rolled back and rethrown. When the method
    ''' returns True, dlyAuto, dlyScrollID and dlyTDBatchNo identify the main party-side voucher,
    ''' and intCreditTrnno holds the debit entry's number.
    ''' </summary>
    Public Function Proc_InsertTrans_SP_ForBillPay(ByRef pobjDB As dTransactions, Optional ByVal objdTrnIBPayments As dTrnIBPayments = Nothing) As Boolean
        Dim ctx As System.Data.Common.DbTransaction = Nothing
        Dim flagIBT As Boolean
        Dim TransBranchHOAC As Double
        Dim AcBranchHOAC As Double
        Dim TransBranchIBAC As Double
        Dim AcBranchIBAC As Double
        Dim isCommit As Boolean
        Dim cn As System.Data.Common.DbConnection = Nothing
        Dim bCode As Integer
        Dim TrnAuto As Long
        Dim ScrollID As Long
        Dim BatchNo As Long
        Dim objBranchHOAC As dBranchHOAccounts
        Dim dt As DataTable
        Try
            Dim query As String

            ' The working date is read from the first bankparameters row. An empty table raises an
            ' exception, which lands in the Catch block.
            query = "select workingdate from bankparameters"
            dt = OpenDataTable(query, , True)
            Dim gWorkingDate As Object = dt.Rows(0)("WorkingDate")

            ' The debit account is mandatory. Because of this check, the debit-entry block further
            ' down runs on every path that reaches it.
            If pobjDB.dblFundsTrfDebitAcno = 0 Then
                pobjDB.ErrorStr = "To Account No not set"
                Return False
            End If

            flagIBT = False

            ' The posting becomes inter-branch when the account's branch differs from the
            ' transaction branch.
            If pobjDB.BranchCode <> gBranchCode(pobjDB.Acno) Then

                bCode = gBranchCode(pobjDB.Acno)
                flagIBT = True

                ' For branch code 9999 the inter-branch flag is first cleared. The GLPL row's
                ' OperatedByBranchCode then decides. The posting is inter-branch only when that
                ' code is nonzero and differs from the transaction branch, and it is refused
                ' unless InterBranchAllowed is set.
                If gBranchCode(pobjDB.Acno) = 9999 Then
                    flagIBT = False
                    query = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & pobjDB.Acno
                    dt = OpenDataTable(query, , True)

                    If (dt.Rows.Count > 0) Then
                        'Closed accounts, Other Branch GL
                        bCode = IIf(IsDBNull(dt.Rows(0)("OperatedByBranchCode")), 0, dt.Rows(0)("OperatedByBranchCode"))
                        If bCode <> 0 AndAlso bCode <> pobjDB.BranchCode Then
                            Dim inter As Integer = IIf(IsDBNull(dt.Rows(0)("InterBranchAllowed")), 0, dt.Rows(0)("InterBranchAllowed"))
                            If inter = 0 Then
                                pobjDB.ErrorStr = "Inter Branch Allowed Flag is Not Set"
                                Return False
                            End If
                            flagIBT = True
                        End If
                    End If

                End If

            End If

            If flagIBT Then
                objBranchHOAC = New dBranchHOAccounts
                ' Only the two HO accounts are checked and used afterwards. The IB account outputs
                ' are not read again in this method.
                objBranchHOAC.GetBranchHOAccountsForInterBranch(1, pobjDB.BranchCode, bCode, pobjDB.CurrencyCode, TransBranchHOAC, AcBranchHOAC, TransBranchIBAC, AcBranchIBAC, 0)
                objBranchHOAC = Nothing

                ' The first message assigns ErrorStr and the second appends, so both can appear
                ' together when neither HO account is set.
                If TransBranchHOAC = 0 Or AcBranchHOAC = 0 Then
                    If TransBranchHOAC = 0 Then
                        pobjDB.ErrorStr = "Transaction Branch HO Account is not set |"
                    End If
                    If AcBranchHOAC = 0 Then
                        pobjDB.ErrorStr &= "Account Branch HO Account is not set |"
                    End If
                    Return False
                End If
            End If

            ' A batch number is drawn only when the caller did not supply one. Every voucher
            ' written below carries this batch.
            If pobjDB.dlyTDBatchNo = 0 Then
                Dim objRunNumb As dRunningNumbers
                objRunNumb = New dRunningNumbers

                BatchNo = objRunNumb.NextNumber(RunningNumbersEnum.BatchNumber)
                pobjDB.dlyTDBatchNo = BatchNo
                objRunNumb = Nothing
            End If

            pobjDB.TrnDate = gWorkingDate
            pobjDB.dlyTrnDate = gWorkingDate

            ' Cheque and value dates default to the working date only when the caller's values are
            ' not valid dates.
            If Not IsDate(pobjDB.dlyChequeDate) Then
                pobjDB.dlyChequeDate = gWorkingDate
            End If
            If Not IsDate(pobjDB.dlyValueDate) Then
                pobjDB.dlyValueDate = gWorkingDate
            End If

            ' Every insert below shares this connection and the transaction begun on it. The
            ' vouchers and the payment detail row therefore commit or roll back as one unit.
            cn = cnOpenSP()
            If cn.State <> ConnectionState.Open Then
                pobjDB.ErrorStr = "Error while opening connection"
                Return False
            End If

            ' These locals snapshot the caller's voucher values before the inter-branch legs
            ' overwrite the dly* fields. Later legs restore cheque details, voucher type, value
            ' date, transaction type, particulars and nature from them.
            Dim Acno As Double = pobjDB.Acno
            Dim Crdr As Integer = pobjDB.dlyCrDr
            Dim Vouchertype As VoucherTypesEnum = pobjDB.dlyVoucherType
            Dim VoucherTakenFrom As ModuleTypesEnum = pobjDB.dlyVoucherTakenFrom
            Dim TrnType As Integer = pobjDB.dlyTrnType
            Dim Trnamt As Decimal = pobjDB.dlyTrnAmount
            Dim CurAmt As Decimal = pobjDB.dlyCurrencyAmt
            Dim CurRate As Decimal = pobjDB.dlyCurrencyRate
            Dim CurCode As String = pobjDB.dlyCurrencyCode
            Dim Particulars As String = pobjDB.dlyParticulars
            Dim ChqDate As Object = pobjDB.dlyChequeDate
            Dim Cheqno As Long = pobjDB.dlyChequeNo
            Dim DepoNum As Integer = pobjDB.dlyDepositNumber
            Dim ValueDate As Object = pobjDB.dlyValueDate

            'Begin Trans
            ctx = cn.BeginTransaction
            ' isCommit marks the transaction as open, so the Catch block rolls back only before
            ' Commit has run.
            isCommit = True

            'This Is the Entry for the Acno Branch
            If Not flagIBT Then

                ' In the same-branch case a single party voucher is posted in the transaction
                ' branch.
                pobjDB.dlyAcno = pobjDB.Acno
                pobjDB.dlyBranchCode = pobjDB.BranchCode
                pobjDB.dlyTrnDate = gWorkingDate
                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                pobjDB.dlyTransactionCode = pobjDB.dlyBranchCode
                pobjDB.dlyFundsTrf = BooleanEnum.NO
                pobjDB.dlySystemGenerated = BooleanEnum.NO

                If Not Proc_InsertDailyTrans_SP(pobjDB, cn, ctx) Then
                    ctx.Rollback()
                    pobjDB.ErrorStr &= " Error While Generating Party A/c Voucher"
                    Return False
                End If

                ' dlyAuto was zeroed before the call, so a zero after a reported success means no
                ' voucher number was produced, and this is treated as failure.
                If pobjDB.dlyAuto = 0 Then
                    ctx.Rollback()
                    pobjDB.ErrorStr &= " Error While Generating Party A/c Voucher"
                    Return False
                End If

                TrnAuto = pobjDB.dlyAuto
                ScrollID = pobjDB.dlyScrollID
                BatchNo = pobjDB.dlyTDBatchNo

            End If

            ' The inter-branch path writes three vouchers. The first hits the account branch's HO
            ' account, the second the party account in the account branch, and the third the
            ' transaction branch's HO account. The first two legs get opposite natures: an
            ' original nature below Credit gives Contra then Transfer, otherwise Transfer then
            ' Contra. The third leg keeps the original nature.
            If flagIBT Then
                pobjDB.dlyAuto = 0
                pobjDB.dlyBranchCode = bCode

                pobjDB.dlyAcno = AcBranchHOAC
                pobjDB.dlySystemGenerated = BooleanEnum.YES
                ' The HO leg is dated at the working date, and its cheque number and deposit
                ' number are cleared.
                pobjDB.dlyValueDate = pobjDB.TrnDate

                pobjDB.dlyTrnType = TransactionTypeEnum.Transfer
                If Crdr < TransactionNatureEnum.Credit Then
                    pobjDB.dlyCrDr = TransactionNatureEnum.Contra
                Else
                    pobjDB.dlyCrDr = TransactionNatureEnum.Transfer
                End If

                pobjDB.dlyVoucherType = VoucherTypesEnum.InterBranch
                pobjDB.dlyVoucherTakenFrom = VoucherTakenFrom
                pobjDB.dlyTransactionCode = pobjDB.BranchCode
                pobjDB.dlyChequeDate = pobjDB.dlyTrnDate

                pobjDB.dlyChequeNo = 0
                pobjDB.dlyDepositNumber = 0
                pobjDB.dlyStatus = StatusTypeEnum.Normal
                pobjDB.dlyAuthorised = BooleanEnum.YES
                pobjDB.dlyFundsTrf = BooleanEnum.YES
                pobjDB.dlyTrnProcessType = TransProcessEnum.MSS

                If Not Proc_InsertDailyTrans_SP(pobjDB, cn, ctx) Then
                    ctx.Rollback()
                    pobjDB.ErrorStr &= " Error While Inter Branch HO A/c Voucher"
                    Return False
                End If

                If pobjDB.dlyAuto = 0 Then
                    ctx.Rollback()
                    pobjDB.ErrorStr &= " Error While Inter Branch HO A/c Voucher"
                    Return False
                End If

                'Inter Branch Party A/C

                pobjDB.CashierAuto = 0
                ' dlyAuto is reset before each insert so that the zero check after it detects
                ' whether this particular insert produced a number.
                pobjDB.dlyAuto = 0
                pobjDB.dlyAcno = pobjDB.Acno
                pobjDB.dlyBranchCode = bCode
                pobjDB.dlySystemGenerated = BooleanEnum.NO

                ' These fields restore the caller's cheque, deposit and voucher details, which the
                ' HO leg had replaced.
                pobjDB.dlyChequeDate = ChqDate
                pobjDB.dlyChequeNo = Cheqno
                pobjDB.dlyDepositNumber = DepoNum
                pobjDB.dlyVoucherType = Vouchertype
                pobjDB.dlyVoucherTakenFrom = VoucherTakenFrom
                pobjDB.dlyValueDate = ValueDate
                pobjDB.dlyTrnType = TransactionTypeEnum.Transfer

                pobjDB.dlyFundsTrf = BooleanEnum.NO
                If Crdr < TransactionNatureEnum.Credit Then
                    pobjDB.dlyCrDr = TransactionNatureEnum.Transfer
                Else
                    pobjDB.dlyCrDr = TransactionNatureEnum.Contra
                End If

                If Not Proc_InsertDailyTrans_SP(pobjDB, cn, ctx) Then
                    ctx.Rollback()
                    pobjDB.ErrorStr &= " Error While Inter Branch Party A/c Voucher"
                    Return False
                End If

                If pobjDB.dlyAuto = 0 Then
                    ctx.Rollback()
                    pobjDB.ErrorStr &= " Error While Inter Branch Party A/c Voucher"
                    Return False
                End If

                'Inter Branch Host Branch A/C

                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                ' The host-branch leg restores the original transaction type, particulars and
                ' nature, and posts in the transaction branch against TransBranchHOAC.
                pobjDB.dlyAcno = TransBranchHOAC
                pobjDB.dlyBranchCode = pobjDB.BranchCode
                pobjDB.dlyTrnDate = gWorkingDate
                pobjDB.dlyTransactionCode = pobjDB.BranchCode

                pobjDB.dlyVoucherType = VoucherTypesEnum.InterBranch
                pobjDB.dlyVoucherTakenFrom = VoucherTakenFrom

                pobjDB.dlyTrnType = TrnType
                pobjDB.dlyParticulars = Particulars
                pobjDB.dlyCrDr = Crdr
                pobjDB.dlyChequeDate = pobjDB.TrnDate
                pobjDB.dlyValueDate = pobjDB.TrnDate
                pobjDB.dlyChequeNo = Cheqno
                pobjDB.dlyDepositNumber = 0

                pobjDB.dlyFundsTrf = BooleanEnum.YES
                pobjDB.dlyTrnProcessType = TransProcessEnum.MSS

                If Not Proc_InsertDailyTrans_SP(pobjDB, cn, ctx) Then
                    ctx.Rollback()
                    pobjDB.ErrorStr &= " Error While Inter Branch Host Branch A/c Voucher"
                    Return False
                End If

                If pobjDB.dlyAuto = 0 Then
                    ctx.Rollback()
                    pobjDB.ErrorStr &= " Error While Inter Branch Host Branch A/c Voucher"
                    Return False
                End If

                ' On the inter-branch path, the identifiers kept for the caller are those of this
                ' host-branch voucher, not the party voucher posted in the other branch.
                TrnAuto = pobjDB.dlyAuto
                ScrollID = pobjDB.dlyScrollID
                BatchNo = pobjDB.dlyTDBatchNo

            End If

            ' The debit entry posts in the transaction branch with Transfer nature against
            ' dblFundsTrfDebitAcno. It reuses the current dlyTrnAmount and takes currency fields
            ' from the header-level CurrencyAmount, CurrencyCode and CurrencyRate.
            If pobjDB.dblFundsTrfDebitAcno <> 0 Then

                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                pobjDB.dlyAcno = pobjDB.dblFundsTrfDebitAcno
                pobjDB.dlyTrnDate = pobjDB.dlyTrnDate

                pobjDB.dlyBranchCode = pobjDB.BranchCode
                pobjDB.dlyTransactionCode = pobjDB.BranchCode

                pobjDB.dlyCrDr = TransactionNatureEnum.Transfer
                pobjDB.dlyTrnAmount = pobjDB.dlyTrnAmount
                pobjDB.dlyTrnType = TransactionTypeEnum.Transfer

                pobjDB.dlyTDBatchNo = BatchNo
                pobjDB.dlyFundsTrf = BooleanEnum.NO
                pobjDB.dlyChequeDate = pobjDB.dlyTrnDate
                pobjDB.dlyChequeNo = 0
                pobjDB.dlyDepositNumber = 0
                pobjDB.dlySystemGenerated = BooleanEnum.YES
                pobjDB.dlyCurrencyAmt = pobjDB.CurrencyAmount
                pobjDB.dlyCurrencyCode = pobjDB.CurrencyCode
                pobjDB.dlyCurrencyRate = pobjDB.CurrencyRate
                pobjDB.dlyVoucherType = VoucherTypesEnum.InterBranch
                pobjDB.dlyVoucherTakenFrom = VoucherTakenFrom

                If Not Proc_InsertDailyTrans_SP(pobjDB, cn, ctx) Then
                    ctx.Rollback()
                    pobjDB.ErrorStr &= " Error While Generating Debit  Account A/c Entry"
                    Return False
                End If

                If pobjDB.dlyAuto = 0 Then
                    ctx.Rollback()
                    pobjDB.ErrorStr &= " Error While Generating Debit Entry"
                    Return False
                End If

                ' The debit entry's number is kept separately, because dlyAuto is restored to the
                ' main voucher just below.
                pobjDB.intCreditTrnno = pobjDB.dlyAuto

            End If

            ' This restores the identifiers of the party voucher (or of the host-branch voucher)
            ' so the caller and the payment row reference it rather than the debit entry.
            pobjDB.dlyAuto = TrnAuto
            pobjDB.dlyScrollID = ScrollID
            pobjDB.dlyTDBatchNo = BatchNo

            ''****************** Insert Entries into tranasaction types such as IBPayment types

            If Not IsNothing(objdTrnIBPayments) Then
            ' The payment detail row is linked to the main voucher by date, voucher number, branch
            ' and batch, and is written inside the same transaction.
            objdTrnIBPayments.TrnDate = pobjDB.TrnDate
            objdTrnIBPayments.DailiyAuto = TrnAuto
            objdTrnIBPayments.BranchCode = pobjDB.BranchCode
            objdTrnIBPayments.TDBatchNumber = BatchNo

            ' A PaymentType matching none of these cases writes no detail row, and the postings
            ' still commit.
            Select Case objdTrnIBPayments.PaymentType

                Case dTrnIBPayments.IBPaymentType.BillPresentment
                    objdTrnIBPayments.AddBillPresentmentPayment(cn, ctx)

                Case dTrnIBPayments.IBPaymentType.StudentFees
                    objdTrnIBPayments.AddStudentFeesPayment(cn, ctx)

                Case dTrnIBPayments.IBPaymentType.TemplePayment
                    objdTrnIBPayments.AddTempleDonation(cn, ctx)

                Case dTrnIBPayments.IBPaymentType.PremiumPayment
                    objdTrnIBPayments.AddInsurancePremiumPayment(cn, ctx)

                Case dTrnIBPayments.IBPaymentType.DTHRecharge
                    objdTrnIBPayments.AddDTHRechargePayment(cn, ctx)

                Case dTrnIBPayments.IBPaymentType.CreditCardPayment
                    objdTrnIBPayments.AddCreditCardPayment(cn, ctx)

            End Select
            End If
            ' Commit runs only after every voucher and the detail row have succeeded. Clearing
            ' isCommit stops the Catch block from rolling back a committed transaction.
            ctx.Commit()
            isCommit = False

            Proc_InsertTrans_SP_ForBillPay = True
            cn.Close()
            Return True

        Catch ex As Exception

            Proc_InsertTrans_SP_ForBillPay = False
            ' The transaction is rolled back only if it is still open. The wrapped exception is
            ' then rethrown, so the False assignment is not what the caller observes.
            If isCommit Then
                ctx.Rollback()
            End If
            Throw LANVOVEXError(ex, "Proc_InsertTrans_SP_ForBillPay", g_modName, True)

        Finally
            ' Finally closes the connection on every exit, including the early Return False paths
            ' that rolled back.
            If Not IsNothing(cn) AndAlso cn.State = ConnectionState.Open Then
                cn.Close()
            End If
            cn = Nothing
            dt = Nothing
            objBranchHOAC = Nothing
        End Try

    End Function

#End Region

#End Region

End Class
