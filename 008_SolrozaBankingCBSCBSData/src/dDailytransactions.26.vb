' Reads and updates rows of the daily transaction ledger. Each method builds an SQL string with
' its arguments concatenated into it, then runs it through the inherited OpenDataTable or
' ExecuteQuery helpers. Any exception is wrapped by LANVOVEXError and rethrown. The main method
' posts a funds-transfer set of vouchers inside one database transaction, reusing the same
' dTransactions object for every voucher. It resets and refills that object's dly fields before
' each Proc_InsertDailyTrans_SP call, and at the end it restores the numbers the caller should
' see. The other methods are report queries, plus in-place updates to unauthorised service-charge
' vouchers.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.[Shared]
Imports Solroza.Banking.CBS.Functions.General
Imports System.Transactions
Partial Public Class dDailytransactions
    Inherits DataCommon

    ''' <summary>
    ''' Returns authorised rows with Status 0 and CrDr above 3 for an account or account range,
    ''' which is the CrDr range the posting method below maps to VoucherTypeEnum.Debit. A single
    ''' account uses "=" and a range uses BETWEEN. The live DailyTransactions table only ever
    ''' supplies rows dated on pWorkingDate. Older rows come from a monthly history table.
    ''' </summary>
    Public Function GetDividendAscii(ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pFromAcNo As Long, ByVal pToAcNo As Long, ByVal pWorkingDate As Date) As Data.DataTable
        Try
            Dim strSQL As String
            Dim strSQLHistory As String
            Dim strTableName As String
            strSQL = "SELECT TrnDate,AcNo,Amount,ChequeNumber,Particulars FROM DailyTransactions WHERE Status=0 AND Authorised=1 AND CrDr > 3 "
            If pFromAcNo = pToAcNo Then
                strSQL = strSQL & " AND AcNo = " & pFromAcNo
            Else
                strSQL = strSQL & " AND AcNo BETWEEN " & pFromAcNo & " AND " & pToAcNo
            End If
            strSQL = strSQL & " AND TrnDate='" & Me.GetDateStringForSQL(pWorkingDate, False) & "'"
            ' When the range starts on the working date, only today's live rows are returned and
            ' pToDate is ignored.
            If pFromDate = pWorkingDate Then
                strSQL = strSQL & " ORDER BY TrnDate,AcNo"
                Return OpenDataTable(strSQL, "Daily", True)
            End If
            ' When both dates fall in the same month and year (for example the 3rd to the 20th),
            ' the query reads the per-month table named "Trn" plus GetMonthName's result plus the
            ' year. A range crossing a month boundary reads MonthlyTransactions instead.
            If pFromDate.Year = pToDate.Year And pFromDate.Month = pToDate.Month Then
                strTableName = "Trn" & GetMonthName(pFromDate.Month, True) & pFromDate.Year
            Else
                strTableName = "MonthlyTransactions"
            End If
            strSQLHistory = "SELECT TrnDate,AcNo,Amount,ChequeNumber,Particulars FROM " & strTableName & " WHERE Status=0 AND Authorised=1 AND CrDr > 3 "
            If pFromAcNo = pToAcNo Then
                strSQLHistory = strSQLHistory & " AND AcNo = " & pFromAcNo
            Else
                strSQLHistory = strSQLHistory & " AND AcNo BETWEEN " & pFromAcNo & " AND " & pToAcNo
            End If
            If pFromDate = pToDate Then
                strSQLHistory = strSQLHistory & " AND TrnDate = '" & Me.GetDateStringForSQL(pFromDate, False) & "'"
            Else
                strSQLHistory = strSQLHistory & " AND TrnDate BETWEEN '" & GetDateStringForSQL(pFromDate, False) & "' AND '" & GetDateStringForSQL(pToDate, False) & "' "

            End If
            ' Today's live rows are appended only when the range ends on the working date. The
            ' strSQL text has no ORDER BY at this point, because that clause is added only on the
            ' early-return path. The single ORDER BY added next therefore sorts the combined
            ' history and live rows together.
            If pToDate = pWorkingDate Then strSQLHistory = strSQLHistory & " UNION ALL " & strSQL
            strSQLHistory = strSQLHistory & " ORDER BY TrnDate,AcNo"
            Return OpenDataTable(strSQLHistory, "Daily", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDividendAscii", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Posts a mobile or funds-transfer voucher set. A local posting is one party voucher. An
    ''' inter-branch posting is three vouchers: a branch HO voucher, a party voucher at the
    ''' account's branch, and a voucher at the transaction branch. A further debit-account voucher
    ''' is added for the FundsTransfer, IssueOfTickets and MobileRecharge modules. All inserts, and
    ''' any ticket or mobile-charge record, share one DbTransaction, so a failure at any step rolls
    ''' back every row. It returns False with pobjDB.ErrorStr set for validation or insert failures,
    ''' and throws for exceptions.
    ''' </summary>
    Public Function Proc_InsertTrans_SP_ForMobileFundsTrf(ByRef pobjDB As dTransactions _
                                          , Optional ByVal objdTrnTicketBooking As dTrnTicketBook = Nothing _
                                          , Optional ByVal objTrnMobileCharge As dTrnMobileCharge = Nothing) As Boolean

        Dim dbTrans As Data.Common.DbTransaction
        Dim blnTransBegun As Boolean
        Dim blnIsInterBranchTrans As Boolean
        Dim CN As Data.Common.DbConnection
        Dim lngAcno As Double
        Dim lngTransactionCode As Double
        Dim lngAccountBranchHO As Double
        Dim dblOtherTransactionCode As Double
        Dim dblOtherAccountBranchHO As Double
        Dim intAccountBranchCode As Integer
        Dim lngWorkingDate As Object
        Dim lngCrDr As Integer
        Dim lngVoucherType As VoucherTypesEnum
        Dim lngVoucherFrom As ModuleTypesEnum
        Dim intDepositNumber As Integer
        Dim lngTrnType As Integer
        Dim lngTrnAmount As Decimal
        Dim lngCurrencyAmt As Decimal
        Dim lngCurrencyRate As Decimal
        Dim strCurrencyCode As String
        Dim strParticulars As String
        Dim dteChequeDate As Object
        Dim intChequeNo As Long
        Dim dteValueDate As Object
        Dim lngAutoNumber As Long
        Dim strSQL As String
        Dim intInterBranchAllowed As Integer
        Dim iCashierAuto As Long
        Dim iTDBatchNo As Long
        Dim objbranchHO As dBranchHOAccounts
        Dim dtParameters As Data.DataTable = Nothing
        Try
            ' The posting date is always the bank's working date from bankparameters, so any
            ' TrnDate the caller set is overwritten below.
            strSQL = "select workingdate from bankparameters"
            dtParameters = OpenDataTable(strSQL, "", True)
            lngWorkingDate = dtParameters.Rows(0).Item("WorkingDate")
            If (pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.FundsTransfer Or pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.IssueOfTickets) And pobjDB.dblFundsTrfDebitAcno = 0 Then
                pobjDB.ErrorStr = "To Account No not set"
                Return False

            End If
            ' The account is treated as inter-branch when its branch, as given by gBranchCode,
            ' differs from the transaction branch. Branch code 9999 is a special case: the glpl
            ' row's OperatedByBranchCode decides instead. If that code is zero or missing, or it
            ' matches the transaction branch, the posting stays local. A different operating
            ' branch also needs InterBranchAllowed set, otherwise the method fails before anything
            ' is written.
            If pobjDB.BranchCode <> gBranchCode(pobjDB.Acno) Then
                intAccountBranchCode = gBranchCode(pobjDB.Acno)
                blnIsInterBranchTrans = True
                If gBranchCode(pobjDB.Acno) = 9999 Then
                    blnIsInterBranchTrans = False
                    strSQL = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & pobjDB.Acno
                    dtParameters = OpenDataTable(strSQL, "", True)
                    If dtParameters.Rows.Count > 0 Then
                        intAccountBranchCode = IIf(IsDBNull(dtParameters.Rows(0).Item("OperatedByBranchCode")), 0, dtParameters.Rows(0).Item("OperatedByBranchCode"))
                        If intAccountBranchCode <> 0 Then
                            If intAccountBranchCode <> pobjDB.BranchCode Then
                                intInterBranchAllowed = IIf(IsDBNull(dtParameters.Rows(0).Item("InterBranchAllowed")), 0, dtParameters.Rows(0).Item("InterBranchAllowed"))
                                If intInterBranchAllowed = 0 Then
                                    pobjDB.ErrorStr = "Inter Branch Allowed Flag is Not Set"
                                    Return False
                                End If
                                blnIsInterBranchTrans = True
                            End If
                        End If
                    End If
                End If
            End If
            If blnIsInterBranchTrans Then
                objbranchHO = New dBranchHOAccounts
                ' ChitLedger postings ask for HO accounts with mode 2, and every other module uses
                ' mode 1. The four Double variables are expected to come back filled, and the
                ' check below fails the call if either required account is still zero.
                If pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.ChitLedger Then
                    objbranchHO.GetBranchHOAccountsForInterBranch(2, pobjDB.BranchCode, intAccountBranchCode, pobjDB.CurrencyCode, lngTransactionCode, lngAccountBranchHO, dblOtherTransactionCode, dblOtherAccountBranchHO, 0)
                Else

                    objbranchHO.GetBranchHOAccountsForInterBranch(1, pobjDB.BranchCode, intAccountBranchCode, pobjDB.CurrencyCode, lngTransactionCode, lngAccountBranchHO, dblOtherTransactionCode, dblOtherAccountBranchHO, 0)
                End If
                objbranchHO = Nothing

                If lngTransactionCode = 0 Or lngAccountBranchHO = 0 Then

                    ' Both messages can be set together. The second is appended, so ErrorStr can
                    ' report both missing accounts.
                    If lngTransactionCode = 0 Then
                        pobjDB.ErrorStr = "Transaction Branch HO Account is not set |"
                    End If
                    If lngAccountBranchHO = 0 Then
                        pobjDB.ErrorStr = pobjDB.ErrorStr & "Account Branch HO Account is not set |"
                    End If
                    Return False

                End If
            End If

            ' A TD batch number is taken only when the caller did not supply one, so every voucher
            ' in this set carries the same batch number.
            If pobjDB.dlyTDBatchNo = 0 Then
                Dim objrunningNumbers As New dRunningNumbers
                iTDBatchNo = objrunningNumbers.NextNumber(RunningNumbersEnum.TDBatchNumber)
                pobjDB.dlyTDBatchNo = iTDBatchNo
                objrunningNumbers = Nothing
            End If
            pobjDB.TrnDate = lngWorkingDate
            pobjDB.dlyTrnDate = lngWorkingDate
            ' Cheque and value dates that are not valid dates default to the working date.
            If IsDate(pobjDB.dlyChequeDate) = False Then
                pobjDB.dlyChequeDate = lngWorkingDate
            End If
            If IsDate(pobjDB.dlyValueDate) = False Then
                pobjDB.dlyValueDate = lngWorkingDate
            End If
            CN = cnOpenSP()
            If CN.State <> Data.ConnectionState.Open Then
                pobjDB.ErrorStr = "Error while opening connection"
                Return False

            End If
            ' The caller's original voucher fields are copied before any insert. Each voucher
            ' below overwrites the same dly fields on pobjDB, and later vouchers need the original
            ' side, cheque, deposit and value-date details.
            lngAcno = pobjDB.Acno
            lngCrDr = pobjDB.dlyCrDr
            lngVoucherType = pobjDB.dlyVoucherType
            lngVoucherFrom = pobjDB.dlyVoucherTakenFrom
            lngTrnType = pobjDB.dlyTrnType
            lngTrnAmount = pobjDB.dlyTrnAmount
            lngCurrencyAmt = pobjDB.dlyCurrencyAmt
            lngCurrencyRate = pobjDB.dlyCurrencyRate
            strCurrencyCode = pobjDB.dlyCurrencyCode
            strParticulars = pobjDB.dlyParticulars
            dteChequeDate = pobjDB.dlyChequeDate
            intChequeNo = pobjDB.dlyChequeNo
            intDepositNumber = pobjDB.dlyDepositNumber
            dteValueDate = pobjDB.dlyValueDate


            ' The transaction starts only after all validation and lookups, so the earlier Return
            ' False paths have nothing to roll back. blnTransBegun tells the Catch block whether a
            ' rollback is needed.
            dbTrans = CN.BeginTransaction
            blnTransBegun = True

            If blnIsInterBranchTrans = False Then
                With pobjDB
                    .dlyAcno = pobjDB.Acno
                    .dlyBranchCode = pobjDB.BranchCode
                    .dlyTrnDate = lngWorkingDate
                    .CashierAuto = 0
                    .dlyAuto = 0
                    ' In the local case the transaction code is simply the branch code.
                    .dlyTransactionCode = .dlyBranchCode
                    .dlyFundsTrf = 0

                    .dlySystemGenerated = 0

                    'For Funds Transfer - Party A Credit Account

                    If Proc_InsertDailyTrans_SP(pobjDB, CN, dbTrans) = False Then

                        dbTrans.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Party A/c Voucher"
                        Return False
                    End If
                    ' Proc_InsertDailyTrans_SP is expected to set dlyAuto to the new row's number.
                    ' Zero is treated as a failed insert even when the call returned True, which
                    ' is why dlyAuto is cleared to 0 before every insert.
                    If pobjDB.dlyAuto = 0 Then
                        dbTrans.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Party A/c Voucher"

                        Return False
                    Else
                        ' The number, scroll ID and batch of this voucher are what the caller gets
                        ' back in the local case.
                        lngAutoNumber = pobjDB.dlyAuto
                        iCashierAuto = pobjDB.dlyScrollID
                        iTDBatchNo = pobjDB.dlyTDBatchNo
                    End If

                End With
            End If

            ' First of the three inter-branch vouchers: a system-generated clearing cash voucher
            ' on the account branch's HO account. Its side comes from the original CrDr, where
            ' below 4 gives VoucherTypeEnum.Credit and anything else gives Debit.
            If blnIsInterBranchTrans Then
                With pobjDB
                    .dlyAuto = 0
                    .dlyBranchCode = intAccountBranchCode ' Party - B Branch Code
                    .dlyAcno = lngAccountBranchHO ' Account - Branch HO Account
                    .dlySystemGenerated = 1
                    .dlyValueDate = .TrnDate
                    .dlyTrnType = TransactionTypeEnum.CLEARING
                    If lngCrDr < 4 Then
                        .dlyCrDr = VoucherTypeEnum.Credit
                    Else
                        .dlyCrDr = VoucherTypeEnum.Debit
                    End If
                    .dlyVoucherType = VoucherTypesEnum.CashVoucher
                    .dlyVoucherTakenFrom = lngVoucherFrom
                    .dlyTransactionCode = .BranchCode
                    .dlyChequeDate = .dlyTrnDate
                    .dlyChequeNo = 0
                    .dlyDepositNumber = 0
                    .dlyStatus = 0
                    .dlyAuthorised = 1
                    .dlyFundsTrf = 1
                    .dlyTrnProcessType = TransProcessEnum.Inter_Branch_Transfer

                    ' 'For Funds Transfer - Account - Branch Branch Ho Account Voucher

                    If Proc_InsertDailyTrans_SP(pobjDB, CN, dbTrans) = False Then

                        dbTrans.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch HO A/c Voucher"

                        Return False

                    End If
                    If pobjDB.dlyAuto = 0 Then

                        dbTrans.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch HO A/c Voucher"

                        Return False
                    End If
                End With

                ' Second voucher: the customer's own account, booked under the account's branch
                ' with the original cheque number, deposit number, voucher type and value date.
                ' Its CrDr is set to 3 when the original was below 4, and to 6 otherwise.
                With pobjDB
                    .CashierAuto = 0
                    .dlyAuto = 0
                    .dlyAcno = .Acno
                    .dlyBranchCode = intAccountBranchCode ' Party - B Branch Code
                    .dlySystemGenerated = 0
                    .dlyChequeDate = dteChequeDate
                    .dlyChequeNo = intChequeNo
                    .dlyDepositNumber = intDepositNumber
                    .dlyVoucherType = lngVoucherType
                    .dlyVoucherTakenFrom = lngVoucherFrom
                    .dlyValueDate = dteValueDate
                    .dlyTrnType = TransactionTypeEnum.CLEARING
                    .dlyFundsTrf = 0
                    If lngCrDr < 4 Then
                        .dlyCrDr = 3
                    Else
                        .dlyCrDr = 6
                    End If

                    ' 'For Funds Transfer - Party - A Branch (Party B) Account Voucher

                    If Proc_InsertDailyTrans_SP(pobjDB, CN, dbTrans) = False Then

                        dbTrans.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Party A/c Voucher"

                        Return False
                    End If
                    If pobjDB.dlyAuto = 0 Then
                        dbTrans.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Party A/c Voucher"

                        Return False
                    End If
                End With

                'Party - B-  Transaction Branch Host Branch Account Voucher

                With pobjDB
                    ' Third voucher: the transaction branch's HO account, with the original CrDr,
                    ' transaction type and particulars. Its auto number and scroll ID become the
                    ' values returned to the caller. So for inter-branch postings the caller sees
                    ' this voucher's numbers, not those of the customer's voucher.
                    .CashierAuto = 0
                    .dlyAuto = 0
                    .dlyAcno = lngTransactionCode
                    .dlyBranchCode = .BranchCode
                    .dlyTrnDate = lngWorkingDate
                    .dlyTransactionCode = .BranchCode
                    .dlyVoucherType = VoucherTypesEnum.CashVoucher
                    .dlyVoucherTakenFrom = lngVoucherFrom
                    .dlyTrnType = lngTrnType
                    .dlyParticulars = strParticulars
                    .dlyCrDr = lngCrDr
                    .dlyChequeDate = .TrnDate
                    .dlyValueDate = .TrnDate
                    .dlyChequeNo = intChequeNo
                    .dlyDepositNumber = 0
                    .dlyFundsTrf = 1
                    .dlyTrnProcessType = 5
                    ' 'For Funds Transfer - Transaction Branch Host (Party B) Account Voucher

                    If Proc_InsertDailyTrans_SP(pobjDB, CN, dbTrans) = False Then

                        dbTrans.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Host Branch A/c Voucher"

                        Return False
                    End If
                    If pobjDB.dlyAuto = 0 Then

                        dbTrans.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Host Branch A/c Voucher"

                        Return False
                    Else
                        lngAutoNumber = pobjDB.dlyAuto
                        iCashierAuto = pobjDB.dlyScrollID
                        iTDBatchNo = pobjDB.dlyTDBatchNo
                    End If
                End With
            End If

            ' The counter-entry on dblFundsTrfDebitAcno always uses CrDr 3 and the snapshot's
            ' currency amount, code and rate. It is booked as clearing when MobileTrnType is 3,
            ' and as cash otherwise. The IssueOfTickets test reads dlyVoucherTakenFrom while the
            ' other tests read lngVoucherFrom. Every earlier branch resets the field to
            ' lngVoucherFrom, so both refer to the same module.
            If (lngVoucherFrom = ModuleTypesEnum.FundsTransfer Or pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.IssueOfTickets Or lngVoucherFrom = ModuleTypesEnum.MobileRecharge) And pobjDB.dblFundsTrfDebitAcno <> 0 Then
                With pobjDB
                    .CashierAuto = 0
                    .dlyAuto = 0
                    .dlyAcno = .dblFundsTrfDebitAcno
                    .dlyTrnDate = .dlyTrnDate
                    .dlyBranchCode = .BranchCode
                    .dlyTransactionCode = .BranchCode
                    .dlyCrDr = 3
                    .dlyTrnAmount = .dlyTrnAmount
                    If MobileTrnType = 3 Then
                        .dlyTrnType = TransactionTypeEnum.CLEARING
                    Else
                        .dlyTrnType = TransactionTypeEnum.CASH
                    End If
                    .dlyTDBatchNo = iTDBatchNo
                    .dlyFundsTrf = 0
                    .dlyChequeDate = .dlyTrnDate
                    .dlyChequeNo = 0
                    .dlyDepositNumber = 0
                    .dlySystemGenerated = 1
                    .dlyCurrencyAmt = .CurrencyAmount
                    .dlyCurrencyCode = .CurrencyCode
                    .dlyCurrencyRate = .CurrencyRate
                    .dlyVoucherType = VoucherTypesEnum.CashVoucher
                    .dlyVoucherTakenFrom = lngVoucherFrom

                    If Proc_InsertDailyTrans_SP(pobjDB, CN, dbTrans) = False Then

                        dbTrans.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Debit  Account A/c Entry"
                        Return False
                    End If
                    If pobjDB.dlyAuto = 0 Then
                        dbTrans.Rollback()
                        pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Debit Entry"

                        Return False
                    End If
                    ' intCreditTrnno is the only place this voucher's number is kept, because
                    ' dlyAuto is restored on the next line.
                    pobjDB.intCreditTrnno = pobjDB.dlyAuto
                End With
            End If
            ' Undoes the debit voucher's overwrite, so pobjDB again reports the party voucher
            ' (local case) or the transaction-branch voucher (inter-branch case).
            pobjDB.dlyAuto = lngAutoNumber
            pobjDB.dlyScrollID = iCashierAuto
            pobjDB.dlyTDBatchNo = iTDBatchNo
            ' The booking or charge record gets the shared batch and scroll ID and is written on
            ' the same connection and transaction, so it commits or rolls back with the vouchers.
            ' For these two modules the matching optional argument must be supplied. If it is
            ' Nothing, the member access throws, the transaction is rolled back, and the error is
            ' rethrown.
            If pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.IssueOfTickets Then
                objdTrnTicketBooking.TDBatchNumber = iTDBatchNo
                objdTrnTicketBooking.ScrollID = iCashierAuto
                objdTrnTicketBooking.InsertUpdate(CN, dbTrans)
            ElseIf pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.MobileRecharge Then
                objTrnMobileCharge.TDBatchNumber = iTDBatchNo
                objTrnMobileCharge.ScrollID = iCashierAuto
                objTrnMobileCharge.InsertUpdate(CN, dbTrans)
            End If
            dbTrans.Commit()
            blnTransBegun = False
            Proc_InsertTrans_SP_ForMobileFundsTrf = True
            CN.Close()

        Catch ex As Exception
            ' Any exception after BeginTransaction rolls back every voucher inserted so far before
            ' the wrapped error is rethrown.
            Proc_InsertTrans_SP_ForMobileFundsTrf = False
            If blnTransBegun Then
                dbTrans.Rollback()
            End If
            Throw LANVOVEXError(ex, "Proc_InsertTrans_SP_ForMobileFundsTrf", g_modName, True)

        Finally
            ' Closes the connection on every exit path, including the early Return False ones.
            ' After the normal Close above, the State check skips a second close.
            If Not IsNothing(CN) Then
                If CN.State = Data.ConnectionState.Open Then
                    CN.Close()
                End If
            End If
            CN = Nothing
            dtParameters = Nothing
            objbranchHO = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Returns the disbursement voucher identified by account, auto number, branch and date. Each
    ''' row is joined with the customer, account type, loan details, the first active guarantor, the
    ''' first limit record, the authority description and any security data. An account with several
    ''' securitydata rows yields one row per security row. LoanAmt and AmountPaid are both the
    ''' voucher's Amount.
    ''' </summary>
    Public Function GetLoanDisbursementList(ByVal acNo As Long, ByVal trnAuto As Long, ByVal branchCode As Integer, ByVal trnDate As Date) As DataTable
        Dim dtList As Data.DataTable = Nothing
        Dim strSQL As New Text.StringBuilder
        Try
            Dim strCurrLanguage As String = ""
            ' The authority description is joined on the current UI culture name, such as "en-US".
            ' If no row exists for that language, ReferenceFrom comes back as an empty string.
            Dim cinfo1 As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            strCurrLanguage = cinfo1.TextInfo.CultureName
            strSQL.Append(" select a.OpeningDate,l.LoanMaturityDate,a.acno  LoanNo,A.Acno  BorrowereCode, isnull(C.[Name],'') as Name,isnull(C.ResAddress1,'') ResAddress1, isnull(C.ResAddress2,'') ResAddress2, isnull(C.ResAddress3,'') ResAddress3, isnull(C.ResCity,'') ResCity,")
            strSQL.Append(" isnull(C.ResPhone1,'') ResPhone1,isnull(C.ResPhone2,'') ResPhone2,a.customernumber,a.Name AcName,isnull(LM.lnDescr,'') LoanType,")
            ' Months is the month difference between the first instalment and maturity. IntEvery
            ' divides InstFrequency by 30, so 90 gives 3. The interest rate and penal rate are
            ' rate1 from intratemaster with RateType 2 and 3 respectively.
            strSQL.Append(" l.FirstInstDate,datediff(m,l.FirstInstDate,l.LoanMaturityDate) as Months,GracePeriod,isnull(l.InstFrequency,0)/30 IntEvery, (select rate1 from intratemaster where acno=" & acNo & " and RateType=2) as InterestRate,(select rate1 from intratemaster where acno=" & acNo & " and RateType=3) as PenalIntRate,")
            strSQL.Append(" l.InstallmentType,  case isnull(l.InstallmentType,0) when 1 then 'Normal-Uniform' when 2 then 'Normal-UnEven' else 'Equated' end InstTypeDescr,")
            strSQL.Append(" isnull(G.GuarrantorNM,'') GuarrantorNM, isnull(G.GResAddress1,'') GResAddress1, isnull(G.GResAddress2,'') GResAddress2,isnull(G.GResAddress3,'') GResAddress3, isnull(G.GResCity,'') GResCity,isnull(G.GRespin,'') GRespin, LM.sBaseDescr,LM.LimitNature,LM.lnDescr,isnull(LM.snDescr,'') as CollateralType,isnull(at.AccountName,'') as LoanDescr ")
            strSQL.Append(" ,LM.SanctionDate,isnull(LM.LoanSactioned,0) LoanSactioned,ISNULL(DT.Amount,0) LoanAmt,isnull(DT.Amount,0) AmountPaid, ")
            ' The service charge is the sanctioned amount times the percentage over 100. For
            ' example, 50000 sanctioned at 2 per cent gives 1000.
            strSQL.Append(" (ISNULL(LM.LoanSactioned,0) * isnull(l.ServiceChgPer,0))/100 as SerViceChg,isnull(l.ServiceChgPer,0) as ServiceChgPer")
            strSQL.Append(" ,isnull(au.descr,'') ReferenceFrom,isnull(SD.Caption,'') Caption ,ValueV,ValueN,ValueD ")
            strSQL.Append(" from DailyTransactions DT ,customer c,AccountType at, loandetails l, Accounts a ")
            strSQL.Append(" left outer join accountcodes ac on a.acno = ac.acno ")
            strSQL.Append(" left outer join authority au on ac.authority = au.Code and au.langid='" & strCurrLanguage & "'")
            ' Guarantors with status 9 on either the surety or master row are excluded, and top 1
            ' keeps a single guarantor. Both subqueries are already filtered to acNo, so top 1
            ' picks one row for this account.
            strSQL.Append(" left outer join (select top 1 sa.acno, c1.name GuarrantorNM,isnull(c1.ResAddress1,'') GResAddress1, isnull(c1.ResAddress2,'') GResAddress2, isnull(c1.ResAddress3,'') GResAddress3, isnull(ResCity,'') GResCity, isnull(ResPin,'') GRespin from customer c1,suretyaccount  sa, suretymaster sn " & vbTab & "where sa.suretycode=sn.auto and sn.custno=c1.code and isnull(sn.status,0)<>9 and isnull(sa.status,0)<>9 and sa.acno=" & acNo & ") G on a.acno = g.acno ")
            strSQL.Append(" left outer join (select top 1 l.acno,L.SanctionDate,L.Amount LoanSactioned,l.limitnumber, l.limitnature,l.securitycode,l.securitybasecode,sb.descr sBaseDescr,ln.descr lnDescr,sn.descr snDescr from limitaccount l left outer join securitybasetype sb on l.securitybasecode =sb.code  left outer join securitynature sn on l.securitycode = sn.code left outer join limitnature ln on l.limitnature=ln.code where l.acno=" & acNo & ") LM on a.acno=LM.AcNo ")
            strSQL.Append(" left outer join securitydata SD on a.acno = SD.acno ")
            strSQL.Append(" where DT.Acno = A.AcNo and a.acno = l.acno ")
            strSQL.Append(" and a.customernumber=c.code and a.actype=at.code and a.currencycode=at.currencycode ")
            strSQL.Append(" and DT.acno=" & acNo)
            strSQL.Append(" and DT.auto =" & trnAuto)
            strSQL.Append(" and DT.BranchCode=" & branchCode)
            ' The date is formatted with SQLDATEFORMAT and usCulture, so the string does not
            ' depend on the thread's culture.
            strSQL.Append(" and DT.TrnDate='" & trnDate.ToString(SQLDATEFORMAT(False), usCulture) & "'")
            dtList = OpenDataTable(strSQL.ToString, "", True)
            Return dtList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanDisbursementList", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Overwrites both Amount and CurrencyAmount of one voucher, identified by branch, scroll ID
    ''' and auto number. The update applies only while that voucher is an unauthorised, active CrDr
    ''' 6 row of type below 26. It returns True whether or not any row matched; errors are thrown,
    ''' never returned as False.
    ''' </summary>
    Public Function UpdateTransactionAmountForLoanServiceCharge(ByVal iBranchCode As Double _
                                               , ByVal iBatchID As Integer _
                                               , ByVal iAuto As Integer _
                                               , ByVal mAmount As Decimal) As Boolean
        Dim strSql As String = ""
        Try
            strSql = "update dailytransactions set Amount = " & mAmount & ",CurrencyAmount = " & mAmount & "  where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & " and crdr =6  and status = 0 and authorised = 0 and type < 26 and auto= " & iAuto & ""
            ExecuteQuery(strSql, True, 180)

            UpdateTransactionAmountForLoanServiceCharge = True

        Catch ex As Exception

            Throw LANVOVEXError(ex, "UpdateTransactionAmountForLoanServiceCharge", g_modName, True)

        End Try
    End Function

    ''' <summary>
    ''' Deletion is done by setting Status to 1 rather than removing the row. The Status = 0 filters
    ''' in the other queries in this class then skip it. It matches only unauthorised, active
    ''' Social_Security_Pension vouchers with actype 2 and CrDr 3 in the given scroll and TD batch.
    ''' It returns True even when no row matched.
    ''' </summary>
    Public Function DeleteServiceChgVoucherForTransfer(ByVal iBranchCode As Double _
                                               , ByVal iBatchID As Integer _
                                               , ByVal iTDBatch As Integer) As Boolean
        Dim strSql As String = ""
        Try

            strSql = "update dailytransactions set status  = 1 where branchcode = " & iBranchCode & " and scrollid = " & iBatchID & " and actype = 2 and crdr = 3  and tdbatchnumber = " & iTDBatch & " and status = 0 and authorised = 0 and type < 26 and vouchertakenfrom = " & ModuleTypesEnum.Social_Security_Pension & ""
            ExecuteQuery(strSql, True, 180)
            DeleteServiceChgVoucherForTransfer = True
        Catch ex As Exception

            Throw LANVOVEXError(ex, "DeleteServiceChgVoucherForTransfer", g_modName, True)

        End Try
    End Function

    ''' <summary>
    ''' Sums the authorised, active CrDr 6 type 15 Social_Security_Pension vouchers for one account
    ''' and TD batch. Status NULL counts as active. For example, matching amounts of 25.00 and 15.00
    ''' return 40.00.
    ''' </summary>
    Public Function GetDisbursementChargesAmount(ByVal pBatchNumber As Integer, ByVal pdblAcNo As Double) As Decimal

        Dim iDataTable As Data.DataTable
        Dim ireturnValue As Decimal
        Dim strSQL As String
        Try
            strSQL = "select " & GetIsNullForSQL() & "(Sum(Amount),0) as SerChgAmt From dailytransactions " & _
                 " where AcNo = " & pdblAcNo & " and Tdbatchnumber = " & pBatchNumber & _
                 " and " & GetIsNullForSQL() & "(Status,0) = 0  and authorised = 1  and crdr = 6 and type = 15 and vouchertakenfrom =" & ModuleTypesEnum.Social_Security_Pension


            iDataTable = OpenDataTable(strSQL, TableName, True)
            ' An aggregate without GROUP BY returns one row even when nothing matches, and the
            ' null-replacement function turns that into 0. The else branch is therefore only a
            ' guard.
            If iDataTable.Rows.Count > 0 Then
                ireturnValue = iDataTable.Rows(0).Item(0)
            Else
                ireturnValue = 0
            End If
            Return ireturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDisbursementChargesAmount", g_modName, True)
        End Try


    End Function

End Class
