' Posts one teller transaction as a group of daily-transaction vouchers, all inside a single
' database transaction. The method first checks the bank parameters and the request. It then
' decides whether the account is run by another branch. After that it calls
' Proc_InsertOfflineTrans_SP or Proc_InsertDailyTrans_SP several times on the same pobjDB object,
' rewriting its dly* fields before each call and reading dlyAuto after it to confirm the insert.
' Related tables are updated on the same connection before the commit, and an alert entry is
' queued after it. Callers read the party voucher's dlyAuto, dlyScrollID and dlyTDBatchNo back
' from pobjDB.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.Common
Imports System.Transactions

Partial Public Class dDailytransactions
    Inherits DataCommon

#Region "Proc_InsertTrans_SP"

''' <summary>
''' Returns True once the vouchers are committed. Returns False with pobjDB.ErrorStr set when a
''' check fails before or during posting. Errors thrown inside are rethrown after a rollback.
''' pCardTrnAuto is used only for ATMEJBAnk postings, to find the CardTrnDetailFile row.
''' objdTrnFinInc is read only for DepositMobilization postings.
''' </summary>
Public Function Proc_InsertTrans_SP(ByRef pobjDB As dTransactions, Optional ByVal pCardTrnAuto As Int64 = 0, Optional ByVal objdTrnFinInc As dTrnFinInc = Nothing) As Boolean
    Dim SQL As String

    Dim rsDep As DataTable
    Dim objWorkingDate As Object
    Dim OprBranch As Integer
    Dim InterBranchAllowed As Integer
    Dim rsA As DataTable
    Dim TransactionAuto As Int64
    Dim dblAcno As Double
    Dim dblTrnBrHOAcno As Double
    Dim dblAcBrHOAcno As Double
    Dim dblHoAcno As Double
    Dim dblHOOprAcno As Double
    Dim dblHOBranchCode As Integer
    Dim dblTrnAmount As Decimal
    Dim dblCurrencyAmt As Decimal
    Dim dblCurrencyRate As Decimal
    Dim strCurrencyCode As String
    Dim strParticulars As String
    Dim datChequeDate As Date
    Dim lngChequeNo As Int64
    Dim BatchId As Int64
    Dim CrDr As Integer
    Dim TrnNature As Integer
    Dim ScrollId As Int64
    Dim intDepositNumber As Integer

    Dim VoucherType As VoucherTypesEnum
    Dim VoucherTakenFrom As ModuleTypesEnum
    Dim datValueDate As Date
    Dim TrnType As Integer
    Dim DoTrnForInterBranch As Boolean
    Dim cnCB As DbConnection
    Dim trnCB As DbTransaction
    ' True only while trnCB is open and not yet committed. The Catch block reads it to decide
    ' whether a rollback is needed. It is cleared on the same line as each Commit.
    Dim blnTrnBeginCB As Boolean

    Dim bDTrn As dBranchHOAccounts
    Dim objdBrhoaccounts As dBranchHOAccounts
    ' Set from the account and the transacting branch. Steps 1 and 3 of the inter-branch legs use
    ' it to choose which HO account and branch receive each voucher.
    Dim IsAcnoOfHOBranch As Boolean
    Dim IsTransBranchTypeIsBranchYN As Boolean

Try

    ' The duplicate-UTN check runs before any database read. The class-level IsUTNDuplicate flag
    ' is set so a caller can tell this failure apart from others.
    If pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.DepositMobilization AndAlso (Not (IsNothing(objdTrnFinInc))) Then
        If objdTrnFinInc.IsUTNDuplicate = True Then
            IsUTNDuplicate = True
            pobjDB.ErrorStr = "Trnasaction with UTN exist"
            Proc_InsertTrans_SP = False
            Exit Function
        End If
    End If

    ' Reads the first row of bankparameters. Its workingdate replaces every voucher date,
    ' BankNature picks the audit TrnType, and offlinemode picks the posting route. If the table
    ' has no rows, Rows(0) throws and control goes to the Catch block.
    SQL = "select BankNature,workingdate,offlinemode from bankparameters"
    rsDep = OpenDataTable(SQL)
    objWorkingDate = rsDep.Rows(0).Item("WorkingDate")

    ' Val turns a null or non-numeric BankNature into 0 rather than throwing.
    TrnNature = CInt(Val(rsDep.Rows(0).Item("BankNature").ToString()))

    ' offlinemode is consulted only on Oracle. A value of 2 with IsOfflineToOnline 0 rejects the
    ' posting. A value of 1 takes the short offline route below.
    If DBType = DataBaseTypeEnum.Oracle Then

        If Val(rsDep.Rows(0).Item("offlinemode").ToString()) = 2 And pobjDB.IsOfflineToOnline = 0 Then
            pobjDB.ErrorStr = "Branch is in Maintainance mode"
            Proc_InsertTrans_SP = False
            Exit Function
        End If

        ' Offline route: only the party voucher and, if set, the ATM GL voucher are written, both
        ' through Proc_InsertOfflineTrans_SP. No inter-branch legs are created. The route commits
        ' and then jumps to MarkAlertEntry.
        If Val(rsDep.Rows(0).Item("offlinemode").ToString()) = 1 Then

            ' This check reads pobjDB.CrDr, not dlyCrDr. Only ATM_Withdrawal is tested here, while
            ' the online route below also covers ATMEJBAnk.
            If pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.ATM_Withdrawal And pobjDB.ATMAccountNumber = 0 And (pobjDB.CrDr = 1 Or pobjDB.CrDr = 4) Then
                pobjDB.ErrorStr = "ATM Account not set"
                Proc_InsertTrans_SP = False
                Exit Function
            End If

            ' A batch number is taken only when the caller supplied none. Every later leg reuses
            ' it, so all vouchers of one posting share a batch.
            If pobjDB.dlyTDBatchNo = 0 Then
                Dim objRunningNumbers As dRunningNumbers
                objRunningNumbers = New dRunningNumbers
                BatchId = objRunningNumbers.NextNumber(RunningNumbersEnum.BatchID)
                pobjDB.dlyTDBatchNo = BatchId
                objRunningNumbers = Nothing
            End If

            pobjDB.TrnDate = CDate(objWorkingDate)
            pobjDB.dlyTrnDate = CDate(objWorkingDate)
            ' Cheque and value dates fall back to the working date when they do not hold a valid
            ' date.
            If Not IsDate(pobjDB.dlyChequeDate) Then
                pobjDB.dlyChequeDate = CDate(objWorkingDate)
            End If

            If Not IsDate(pobjDB.dlyValueDate) Then
                pobjDB.dlyValueDate = CDate(objWorkingDate)
            End If

            ' The connection is checked for Open before BeginTransaction, so an unopened
            ' connection ends with an error message rather than an exception.
            cnCB = cnOpenSP()
            If cnCB.State <> ConnectionState.Open Then
                pobjDB.ErrorStr = "Error while opening connection"
                Proc_InsertTrans_SP = False
                Exit Function
            End If

            trnCB = cnCB.BeginTransaction
            blnTrnBeginCB = True

            ' dlyAuto is zeroed before each insert so that a nonzero value afterwards shows a row
            ' was written. The transaction code is set to the branch code.
            With pobjDB
                .dlyAcno = pobjDB.Acno
                .dlyBranchCode = pobjDB.BranchCode
                .dlyTrnDate = CDate(objWorkingDate)
                .CashierAuto = 0
                .dlyAuto = 0
                .dlyTransactionCode = .dlyBranchCode
                .dlyFundsTrf = 0
            End With

            If Me.Proc_InsertOfflineTrans_SP(pobjDB, cnCB, trnCB) = False Then
                Try

                    trnCB.Rollback()
                Catch exCM As Exception
                End Try
                pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Generating Party A/c Voucher"
                Return False
            End If
            ' The insert routine can return True without assigning dlyAuto. A zero here is
            ' therefore treated as a failure and rolls back.
            If pobjDB.dlyAuto = 0 Then
                Try
                    trnCB.Rollback()
                Catch exCM As Exception
                End Try
                pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Generating Party A/c Voucher"
                Return False
            End If

            ' Snapshots the party voucher's values before the ATM leg overwrites pobjDB. They are
            ' used to restore pobjDB and to build the alert.
            dblAcno = pobjDB.Acno
            CrDr = pobjDB.dlyCrDr
            VoucherType = pobjDB.dlyVoucherType
            VoucherTakenFrom = pobjDB.dlyVoucherTakenFrom
            TrnType = pobjDB.dlyTrnType
            dblTrnAmount = pobjDB.dlyTrnAmount
            dblCurrencyAmt = pobjDB.dlyCurrencyAmt
            dblCurrencyRate = pobjDB.dlyCurrencyRate
            strCurrencyCode = pobjDB.dlyCurrencyCode
            strParticulars = pobjDB.dlyParticulars
            datChequeDate = pobjDB.dlyChequeDate
            lngChequeNo = pobjDB.dlyChequeNo
            intDepositNumber = pobjDB.dlyDepositNumber
            datValueDate = pobjDB.dlyValueDate
            TransactionAuto = pobjDB.dlyAuto
            ScrollId = pobjDB.dlyScrollID
            BatchId = pobjDB.dlyTDBatchNo

            ' ATM GL leg: mirrors the party voucher onto ATMAccountNumber with the CrDr code
            ' swapped, 1↔4 and 3↔6. For example, a party voucher with dlyCrDr 1 becomes 4 here.
            ' Values other than 1, 3, 4 and 6 pass through unchanged.
            If (pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.ATM_Withdrawal) And (pobjDB.ATMAccountNumber <> 0) Then

                With pobjDB 'Making Voucher with GL costBranch
                    .dlyAcno = pobjDB.ATMAccountNumber
                    .dlyBranchCode = pobjDB.BranchCode
                    .dlyTrnDate = CDate(objWorkingDate)
                    .CashierAuto = 0
                    .dlyAuto = 0
                    .dlyTransactionCode = .dlyBranchCode
                    .dlyFundsTrf = 0
                    CrDr = pobjDB.dlyCrDr

                    If .dlyCrDr = 1 Then
                        .dlyCrDr = 4
                    ElseIf .dlyCrDr = 3 Then
                        .dlyCrDr = 6
                    ElseIf .dlyCrDr = 4 Then
                        .dlyCrDr = 1
                    ElseIf .dlyCrDr = 6 Then
                        .dlyCrDr = 3
                    End If
                    .dlyTrnAmount = .dlyTrnAmount
                    ' Only CrDr 3 or 6 keep the party voucher's scroll id. Any other code posts
                    ' with TrnType 1 and scroll id 0.
                    If CrDr = 3 Or CrDr = 6 Then
                        .dlyScrollID = ScrollId
                    Else
                        .dlyTrnType = 1
                        .dlyScrollID = 0
                    End If
                    .dlyTDBatchNo = BatchId
                    .dlyFundsTrf = 0
                    .dlyChequeDate = .dlyTrnDate
                    ' Appends "-" and the party account number, so the ATM voucher points back to
                    ' the customer account.
                    .dlyParticulars = .dlyParticulars + "-" + CStr(dblAcno)
                End With

                If Me.Proc_InsertOfflineTrans_SP(pobjDB, cnCB, trnCB) = False Then
                    Try
                        trnCB.Rollback()
                    Catch exCM As Exception
                    End Try
                    pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Generating Party A/c Voucher"
                    Return False
                End If
                If pobjDB.dlyAuto = 0 Then
                    Try
                        trnCB.Rollback()
                    Catch exCM As Exception
                    End Try
                    pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Generating Party A/c Voucher"
                    Return False
                End If
                'insert for ATM accownt
            End If

            ' Puts back the party voucher's ids, so the caller sees them and not the ATM leg's.
            pobjDB.dlyAuto = TransactionAuto
            pobjDB.dlyScrollID = ScrollId
            pobjDB.dlyTDBatchNo = BatchId

                ' Commits the offline route. The GoTo skips the whole online route, including its
                ' own transaction and commit.
                trnCB.Commit() : blnTrnBeginCB = False
                Proc_InsertTrans_SP = True
                GoTo MarkAlertEntry
        End If

    End If

    ' Online route. Both ATM modules need an ATM GL account when CrDr is 1 or 4.
    If ((pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.ATM_Withdrawal Or pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.ATMEJBAnk) _
        And pobjDB.ATMAccountNumber = 0 And (pobjDB.CrDr = 1 Or pobjDB.CrDr = 4)) Then
        pobjDB.ErrorStr = "ATM Account not set"
        Proc_InsertTrans_SP = False
        Exit Function
    End If
TrnInterBranch:
    ' The account's own branch (gBranchCode) differs from the transacting branch, so this is an
    ' inter-branch posting. Branch code 9999 is handled differently: the real operating branch
    ' comes from the glpl row, and if no row is found the posting stays single-branch.
    If pobjDB.BranchCode <> gBranchCode(pobjDB.Acno) Then
        OprBranch = gBranchCode(pobjDB.Acno)
        DoTrnForInterBranch = True
        If gBranchCode(pobjDB.Acno) = 9999 Then
            DoTrnForInterBranch = False
            SQL = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & pobjDB.Acno
            rsA = OpenDataTable(SQL)
            If rsA.Rows.Count > 0 Then
                ' A null OperatedByBranchCode counts as 0. A value of 0, or the transacting branch
                ' itself, jumps straight to InterBranchSkip with DoTrnForInterBranch False. That
                ' jump also bypasses the ATM account branch check below.
                OprBranch = IIf(IsDBNull(rsA.Rows(0).Item("OperatedByBranchCode")), 0, rsA.Rows(0).Item("OperatedByBranchCode"))
                If OprBranch = 0 OrElse OprBranch = pobjDB.BranchCode Then GoTo InterBranchSkip
                ' An account run by another branch must have a nonzero InterBranchAllowed;
                ' otherwise the posting is refused before any connection is opened.
                InterBranchAllowed = IIf(IsDBNull(rsA.Rows(0).Item("InterBranchAllowed")), 0, rsA.Rows(0).Item("InterBranchAllowed"))
                If InterBranchAllowed = 0 Then
                    pobjDB.ErrorStr = "Inter Branch Allowed Flag is Not Set"
                    Proc_InsertTrans_SP = False
                    Exit Function
                End If
                DoTrnForInterBranch = True
            End If
        End If
    End If
InterBranchATMAcno:
    ' When the party account is local, the ATM GL account's branch is checked the same way.
    ' OprBranch then holds that account's branch, and the later legs are built around it.
    If Not DoTrnForInterBranch And pobjDB.ATMAccountNumber <> 0 And (pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.ATMEJBAnk Or pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.ATM_Withdrawal) Then
        Dim dblATMAcno As Double
        Dim GLbrcode As Integer
        dblATMAcno = pobjDB.ATMAccountNumber
        GLbrcode = gBranchCode(dblATMAcno)
        If pobjDB.BranchCode <> GLbrcode Then
            OprBranch = GLbrcode
            DoTrnForInterBranch = True
            If GLbrcode = 9999 Then
                DoTrnForInterBranch = False
                SQL = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & dblATMAcno
                rsA = OpenDataTable(SQL)
                If rsA.Rows.Count > 0 Then
                    OprBranch = IIf(IsDBNull(rsA.Rows(0).Item("OperatedByBranchCode")), 0, rsA.Rows(0).Item("OperatedByBranchCode"))
                    If OprBranch = 0 OrElse OprBranch = pobjDB.BranchCode Then GoTo InterBranchSkip
                    InterBranchAllowed = IIf(IsDBNull(rsA.Rows(0).Item("InterBranchAllowed")), 0, rsA.Rows(0).Item("InterBranchAllowed"))
                    If InterBranchAllowed = 0 Then
                        pobjDB.ErrorStr = "Inter Branch Allowed Flag is Not Set"
                        Proc_InsertTrans_SP = False
                        Exit Function
                    End If
                    DoTrnForInterBranch = True
                End If
            End If
        End If
    End If
InterBranchSkip:
    'Inter Branch Transactions support with branch operated accounts
    If DoTrnForInterBranch Then
        ' Steps 1 and 3 depend on two facts gathered here: whether the account belongs to the HO
        ' branch, and whether the transacting branch has type BranchYN.
        bDTrn = New dBranchHOAccounts
        IsAcnoOfHOBranch = bDTrn.IsAcnoOfHObranch(pobjDB.Acno)
        If bDTrn.GetBranchType(pobjDB.BranchCode) = BranchTypeEnum.BranchYN Then
            IsTransBranchTypeIsBranchYN = True
        Else
            IsTransBranchTypeIsBranchYN = False
        End If
        objdBrhoaccounts = New dBranchHOAccounts
        ' ATM withdrawals look up HO accounts of type HOATMACct, and every other module uses
        ' HOAcct. The five variables passed in are read after the call as the transacting-branch
        ' HO account, the account-branch HO account, the HO account, the HO operating account and
        ' the HO branch code.
        If pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.ATM_Withdrawal Then
            objdBrhoaccounts.GetBranchHOAccountsForInterBranch(BranchAcType.HOATMACct, pobjDB.BranchCode, OprBranch, pobjDB.CurrencyCode, dblTrnBrHOAcno, dblAcBrHOAcno, dblHoAcno, dblHOOprAcno, dblHOBranchCode)
        Else
            objdBrhoaccounts.GetBranchHOAccountsForInterBranch(BranchAcType.HOAcct, pobjDB.BranchCode, OprBranch, pobjDB.CurrencyCode, dblTrnBrHOAcno, dblAcBrHOAcno, dblHoAcno, dblHOOprAcno, dblHOBranchCode)
        End If
        objdBrhoaccounts = Nothing
        ' Both branch HO accounts are required. The first message replaces ErrorStr and the second
        ' is appended, so when both are missing the caller gets both texts joined by "|".
        If dblTrnBrHOAcno = 0 Or dblAcBrHOAcno = 0 Then
            If dblTrnBrHOAcno = 0 Then pobjDB.ErrorStr = "Transaction Branch HO Account is not set |"
            If dblAcBrHOAcno = 0 Then pobjDB.ErrorStr += "Account Branch HO Account is not set |"
            Proc_InsertTrans_SP = False
            Exit Function
        End If
    End If
IntOfflineSkip:

    ' The batch number is taken before the transaction begins, so a later rollback does not return
    ' it.
    If pobjDB.dlyTDBatchNo = 0 Then
        Dim objRunningNumbers As dRunningNumbers
        objRunningNumbers = New dRunningNumbers
        BatchId = objRunningNumbers.NextNumber(RunningNumbersEnum.BatchID)
        pobjDB.dlyTDBatchNo = BatchId
        objRunningNumbers = Nothing
    End If
    pobjDB.TrnDate = CDate(objWorkingDate)
    pobjDB.dlyTrnDate = CDate(objWorkingDate)
    If Not IsDate(pobjDB.dlyChequeDate) Then
        pobjDB.dlyChequeDate = CDate(objWorkingDate)
    End If

    If Not IsDate(pobjDB.dlyValueDate) Then
        pobjDB.dlyValueDate = CDate(objWorkingDate)
    End If
    ' The connection is opened only after every check has passed, so the early returns above leave
    ' cnCB as Nothing.
    cnCB = cnOpenSP()
    If cnCB.State <> ConnectionState.Open Then
        pobjDB.ErrorStr = "Error while opening connection"
        Proc_InsertTrans_SP = False
        Exit Function
    End If
    ' Snapshot of the caller's voucher fields. The inter-branch and ATM legs overwrite pobjDB, and
    ' step 2 and the alert need these originals.
    dblAcno = pobjDB.Acno
    CrDr = pobjDB.dlyCrDr
    VoucherType = pobjDB.dlyVoucherType
    VoucherTakenFrom = pobjDB.dlyVoucherTakenFrom
    TrnType = pobjDB.dlyTrnType
    dblTrnAmount = pobjDB.dlyTrnAmount
    dblCurrencyAmt = pobjDB.dlyCurrencyAmt
    dblCurrencyRate = pobjDB.dlyCurrencyRate
    strCurrencyCode = pobjDB.dlyCurrencyCode
    strParticulars = pobjDB.dlyParticulars
    datChequeDate = pobjDB.dlyChequeDate
    lngChequeNo = pobjDB.dlyChequeNo
    intDepositNumber = pobjDB.dlyDepositNumber
    datValueDate = pobjDB.dlyValueDate

    ' From here on, every failure path rolls back before returning False.
    trnCB = cnCB.BeginTransaction
    blnTrnBeginCB = True

    ' Single-branch posting: exactly one party voucher, whose ids become the ones returned.
    If Not DoTrnForInterBranch Then

        With pobjDB
            .dlyAcno = pobjDB.Acno
            .dlyBranchCode = pobjDB.BranchCode
            .dlyTrnDate = CDate(objWorkingDate)
            .CashierAuto = 0
            .dlyAuto = 0
            .dlyTransactionCode = .dlyBranchCode
            .dlyFundsTrf = 0
        End With
        ' This is reached with offlinemode 2 only when IsOfflineToOnline is nonzero. The voucher
        ' goes through the offline insert, and MarkUpdateOfflineTrn then marks it within the same
        ' transaction.
        If DBType = DataBaseTypeEnum.Oracle And (Val(rsDep.Rows(0).Item("offlinemode").ToString()) = 2) Then
            If Me.Proc_InsertOfflineTrans_SP(pobjDB, cnCB, trnCB) = False Then
                Try
                    trnCB.Rollback()
                Catch exCM As Exception
                End Try
                pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Generating Party A/c Voucher"
                Return False
            End If
            If pobjDB.dlyAuto = 0 Then
                Try
                    trnCB.Rollback()
                Catch exCM As Exception
                End Try
                pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Generating Party A/c Voucher"
                Return False
            End If
            Dim objdDayBeginCB As dDayBegin
            objdDayBeginCB = New dDayBegin
            objdDayBeginCB.MarkUpdateOfflineTrn(pobjDB, cnCB, trnCB)
            objdDayBeginCB = Nothing

        Else

            If Me.Proc_InsertDailyTrans_SP(pobjDB, cnCB, trnCB) = False Then
                Try
                    trnCB.Rollback()
                Catch exCM As Exception
                End Try
                pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Generating Party A/c Voucher"
                Return False
            End If
            If pobjDB.dlyAuto = 0 Then
                Try
                    trnCB.Rollback()
                Catch exCM As Exception
                End Try
                pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Generating Party A/c Voucher"
                Return False
            End If
        End If

        TransactionAuto = pobjDB.dlyAuto
        ScrollId = pobjDB.dlyScrollID
        BatchId = pobjDB.dlyTDBatchNo

    End If

    'Inter Branch Transactions support with branch operated accounts
    If DoTrnForInterBranch Then

        ' Inter-branch posting. Step 1 books the HO contra entry at the operating branch, step 2
        ' books the party account there, and step 3 books the transacting branch's HO account.
        ' Steps 4 and 5 add HO-branch legs when distinct HO accounts exist. Each step reuses
        ' pobjDB after resetting dlyAuto.
        With pobjDB
            '******************* From Host Branch
            'first transaction for Inter Branch
            .dlyAuto = 0
            ' For an account of the HO branch, step 1 posts to the HO account at the HO branch.
            ' Otherwise it posts to the account-branch HO account at OprBranch.
            If IsAcnoOfHOBranch Then
                .dlyBranchCode = dblHOBranchCode
                .dlyAcno = dblHoAcno
            Else
                .dlyBranchCode = OprBranch
                .dlyAcno = dblAcBrHOAcno
            End If
            .dlySystemGenerated = SystemGeneratedEnum.SystemGenerated
            .dlyValueDate = .TrnDate
            ' Under the audit bank nature, module 1008 posts with TrnType 6. Every other case uses
            ' 11 here and 3 in step 2.
            If TrnNature = BankAudit.Audit AndAlso VoucherTakenFrom = 1008 Then
                .dlyTrnType = 6
            Else
                .dlyTrnType = 11
            End If

            ' Step 1 always takes the opposite code of step 2. CrDr 1 gives step 1 code 6 and step
            ' 2 code 3. CrDr 4 gives step 1 code 3 and step 2 code 6.
            If CrDr < 4 Then
                .dlyCrDr = 6
            Else
                .dlyCrDr = 3
            End If
            .dlyVoucherType = VoucherTypesEnum.TransferVoucher
            .dlyVoucherTakenFrom = VoucherTakenFrom
            .dlyTransactionCode = .BranchCode
            .dlyChequeDate = .dlyTrnDate
            .dlyChequeNo = 0
            .dlyDepositNumber = 0
            .dlyStatus = 0
            .dlyAuthorised = AuthorisedEnum.Authorised
            .dlyFundsTrf = FundsTransferType.FunsTrf
            .dlyTrnProcessType = TransProcessEnum.Teller

            ' Step 1 uses the same offline-mode-2 routing as the single-branch party voucher.
            ' Steps 2 to 5 always go through Proc_InsertDailyTrans_SP.
            If DBType = DataBaseTypeEnum.Oracle And (Val(rsDep.Rows(0).Item("offlinemode").ToString()) = 2) Then
                If Me.Proc_InsertOfflineTrans_SP(pobjDB, cnCB, trnCB) = False Then
                    Try
                        trnCB.Rollback()
                    Catch exCM As Exception
                    End Try
                    pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch HO A/c Voucher Step 1"
                    Return False
                End If
                If pobjDB.dlyAuto = 0 Then
                    Try
                        trnCB.Rollback()
                    Catch exCM As Exception
                    End Try
                    pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch HO A/c Voucher Step 1"
                    Return False
                End If
                Dim objdDayBeginCB As dDayBegin
                objdDayBeginCB = New dDayBegin
                objdDayBeginCB.MarkUpdateOfflineTrn(pobjDB, cnCB, trnCB)
                objdDayBeginCB = Nothing
            Else
                If Me.Proc_InsertDailyTrans_SP(pobjDB, cnCB, trnCB) = False Then
                    Try
                        trnCB.Rollback()
                    Catch exCM As Exception
                    End Try
                    pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch HO A/c Voucher Step 1"
                    Return False
                End If
                If pobjDB.dlyAuto = 0 Then
                    Try
                        trnCB.Rollback()
                    Catch exCM As Exception
                    End Try
                    pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch HO A/c Voucher Step 1"
                    Return False
                End If
            End If


            'For Inter Branch Vercher with same user acno
            .CashierAuto = 0
            ' Step 2 returns to the party account at OprBranch. Cheque, deposit number, voucher
            ' type and value date are restored from the snapshot, because step 1 overwrote them.
            .dlyAuto = 0
            .dlyAcno = .Acno
            .dlyBranchCode = OprBranch
            .dlySystemGenerated = SystemGeneratedEnum.NotGenerated
            .dlyChequeDate = datChequeDate
            .dlyChequeNo = lngChequeNo
            .dlyDepositNumber = intDepositNumber
            .dlyVoucherType = VoucherType
            .dlyVoucherTakenFrom = VoucherTakenFrom
            .dlyValueDate = datValueDate
            If TrnNature = BankAudit.Audit AndAlso VoucherTakenFrom = 1008 Then
                .dlyTrnType = 6
            Else
                .dlyTrnType = 3
            End If
            .dlyFundsTrf = FundsTransferType.None
            If CrDr < 4 Then
                .dlyCrDr = 3
            Else
                .dlyCrDr = 6
            End If

            If Me.Proc_InsertDailyTrans_SP(pobjDB, cnCB, trnCB) = False Then
                Try
                    trnCB.Rollback()
                Catch exCM As Exception
                End Try
                pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch Party A/c Voucher Step 2"
                Return False
            End If
            If pobjDB.dlyAuto = 0 Then
                Try
                    trnCB.Rollback()
                Catch exCM As Exception
                End Try
                pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch Party A/c Voucher Step 2"
                Return False
            End If

            '************************ Host Branch A/c
            'Host Branch Account Voucher
            .CashierAuto = 0
            .dlyAuto = 0
            ' Step 3 is always booked at the transacting branch. A BranchYN branch uses the HO
            ' operating account. Otherwise the account-branch HO account is used when the account
            ' is of the HO branch, and the transacting-branch HO account when it is not.
            If IsTransBranchTypeIsBranchYN Then
                .dlyAcno = dblHOOprAcno
                .dlyBranchCode = .BranchCode
            Else
                If IsAcnoOfHOBranch Then
                    .dlyBranchCode = .BranchCode
                    .dlyAcno = dblAcBrHOAcno
                Else
                    .dlyAcno = dblTrnBrHOAcno
                    .dlyBranchCode = .BranchCode
                End If
            End If
            .dlyTrnDate = CDate(objWorkingDate)
            .dlyTransactionCode = .BranchCode
            .dlyVoucherType = VoucherTypesEnum.TransferVoucher
            .dlyVoucherTakenFrom = VoucherTakenFrom
            .dlyTrnType = 11
            .dlyParticulars = strParticulars
            ' Step 3 keeps the caller's CrDr, the opposite of step 1. This balances the transfer
            ' between the two branches.
            .dlyCrDr = CrDr
            .dlyChequeDate = .TrnDate
            .dlyValueDate = .TrnDate
            .dlyChequeNo = lngChequeNo
            .dlyDepositNumber = 0
            .dlyFundsTrf = 1
            .dlyTrnProcessType = TransProcessEnum.Teller
            .dlySystemGenerated = 1
            If Me.Proc_InsertDailyTrans_SP(pobjDB, cnCB, trnCB) = False Then
                Try
                    trnCB.Rollback()
                Catch exCM As Exception
                End Try
                pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch Host Branch A/c Voucher Step 3"
                Return False
            End If
            If pobjDB.dlyAuto = 0 Then
                Try
                    trnCB.Rollback()
                Catch exCM As Exception
                End Try
                pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch Host Branch A/c Voucher Step 3"
                Return False
            End If
            ' In an inter-branch posting, the ids returned to the caller come from step 3, not
            ' from the party voucher in step 2.
            TransactionAuto = pobjDB.dlyAuto
            ScrollId = pobjDB.dlyScrollID
            BatchId = pobjDB.dlyTDBatchNo

        End With

        ' Steps 4 and 5 run only when the HO account, the HO operating account and the HO branch
        ' are all set and the two accounts differ. Both legs are booked at the HO branch with
        ' opposite codes, for example 6 then 1 when CrDr is 1.
        If dblHoAcno > 0 And dblHOOprAcno > 0 And dblHOBranchCode > 0 And dblHoAcno <> dblHOOprAcno Then ' (Dr. Branch HO Account)
            With pobjDB 'Saving Voucher for the Branch Only
                .dlyAuto = 0
                .dlyBranchCode = dblHOBranchCode
                .dlyAcno = dblHoAcno
                .dlySystemGenerated = SystemGeneratedEnum.SystemGenerated
                .dlyValueDate = .TrnDate
                If TrnNature = BankAudit.Audit AndAlso VoucherTakenFrom = 1008 Then
                    .dlyTrnType = 6
                Else
                    .dlyTrnType = 11
                End If
                If CrDr < 4 Then
                    .dlyCrDr = 6
                Else
                    .dlyCrDr = 3
                End If
                .dlyVoucherType = VoucherTypesEnum.TransferVoucher
                .dlyVoucherTakenFrom = VoucherTakenFrom
                .dlyTransactionCode = .BranchCode
                .dlyChequeDate = .dlyTrnDate
                .dlyChequeNo = 0
                .dlyDepositNumber = 0
                .dlyStatus = 0
                .dlyAuthorised = AuthorisedEnum.Authorised
                .dlyFundsTrf = FundsTransferType.FunsTrf
                .dlyTrnProcessType = TransProcessEnum.Teller
                .dlySystemGenerated = 1
                If Me.Proc_InsertDailyTrans_SP(pobjDB, cnCB, trnCB) = False Then
                    Try
                        trnCB.Rollback()
                    Catch exCM As Exception
                    End Try
                    pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch HO A/c Voucher Step 4"
                    Return False
                End If
                If pobjDB.dlyAuto = 0 Then
                    Try
                        trnCB.Rollback()
                    Catch exCM As Exception
                    End Try
                    pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch HO A/c Voucher Step 4"
                    Return False
                End If

                With pobjDB 'Saving Voucher for the Account Branch Only
                    .dlyAuto = 0
                    ' VB names are case-insensitive, so dblHoBranchCode is the same variable as
                    ' dblHOBranchCode.
                    .dlyBranchCode = dblHoBranchCode
                    .dlyAcno = dblHOOprAcno
                    .dlySystemGenerated = SystemGeneratedEnum.SystemGenerated
                    .dlyValueDate = .TrnDate
                    If TrnNature = BankAudit.Audit AndAlso VoucherTakenFrom = 1008 Then
                        .dlyTrnType = 6
                    Else
                        .dlyTrnType = 11
                    End If
                    .dlyCrDr = CrDr
                    .dlyVoucherType = VoucherTypesEnum.TransferVoucher
                    .dlyVoucherTakenFrom = VoucherTakenFrom
                    .dlyTransactionCode = .BranchCode
                    .dlyChequeDate = .dlyTrnDate
                    .dlyChequeNo = 0
                    .dlyDepositNumber = 0
                    .dlyStatus = 0
                    .dlyAuthorised = AuthorisedEnum.Authorised
                    .dlyFundsTrf = FundsTransferType.FunsTrf
                    .dlyTrnProcessType = TransProcessEnum.Teller
                    .dlySystemGenerated = 1
                    If Me.Proc_InsertDailyTrans_SP(pobjDB, cnCB, trnCB) = False Then
                        Try
                            trnCB.Rollback()
                        Catch exCM As Exception
                        End Try
                        pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch HO A/c Voucher Step 5"
                        Return False
                    End If
                    If pobjDB.dlyAuto = 0 Then
                        Try
                            trnCB.Rollback()
                        Catch exCM As Exception
                        End Try
                        pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Inter Branch HO A/c Voucher Step 5"
                        Return False
                    End If
                End With
            End With
        End If 'Saving Voucher for the Branch HO Account and some branch is tharid ballence account
    End If


    ' The online ATM GL leg follows the party or inter-branch legs. It reads the snapshot
    ' VoucherTakenFrom and CrDr because pobjDB's dly fields now describe the last leg written. It
    ' uses the same 1↔4, 3↔6 swap as the offline route.
    If (VoucherTakenFrom = ModuleTypesEnum.ATM_Withdrawal Or VoucherTakenFrom = ModuleTypesEnum.ATMEJBAnk) And (pobjDB.ATMAccountNumber <> 0) Then

        With pobjDB 'Making Voucher with GL costBranch
            .CashierAuto = 0
            .dlyAuto = 0
            .dlyAcno = pobjDB.ATMAccountNumber
            .dlyTrnDate = .dlyTrnDate
            .dlyBranchCode = .BranchCode
            .dlyTransactionCode = .BranchCode
            .dlyTrnType = TrnType
            If CrDr = 1 Then
                .dlyCrDr = 4
            ElseIf CrDr = 3 Then
                .dlyCrDr = 6
            ElseIf CrDr = 4 Then
                .dlyCrDr = 1
            ElseIf CrDr = 6 Then
                .dlyCrDr = 3
            End If
            .dlyTrnAmount = .dlyTrnAmount
            If CrDr = 3 Or CrDr = 6 Then
                .dlyScrollID = ScrollId
            Else
                .dlyTrnType = 1
                .dlyScrollID = 0
            End If
            .dlyTDBatchNo = BatchId
            .dlyFundsTrf = 0
            .dlyChequeDate = .dlyTrnDate
            .dlyChequeNo = 0
            .dlyDepositNumber = 0
            .dlySystemGenerated = 1
            ' The currency fields come from the non-dly properties on pobjDB, not from the values
            ' left behind by the last leg.
            .dlyCurrencyAmt = .CurrencyAmount
            .dlyCurrencyCode = .CurrencyCode
            .dlyCurrencyRate = .CurrencyRate
            .dlyVoucherType = VoucherTypesEnum.TransferVoucher
            .dlyVoucherTakenFrom = VoucherTakenFrom
            .dlyValueDate = datValueDate
            ' A standard ATM text has its phrase rewritten to name the customer account; any other
            ' text just gets "-" and the account number appended.
            If .dlyParticulars.Contains("ATM CASH Withdrawal") Then
                .dlyParticulars = Replace(.dlyParticulars, "ATM CASH Withdrawal", "ATM CASH With. For A/C:" & dblAcno)
            Else
                .dlyParticulars = .dlyParticulars + "-" + dblAcno.ToString
            End If
            .dlySystemGenerated = 1
        End With

        If Me.Proc_InsertDailyTrans_SP(pobjDB, cnCB, trnCB) = False Then
            Try
                trnCB.Rollback()
            Catch exCM As Exception
            End Try
            pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Generating ATM Account A/c Entry"
            Return False
        End If
        If pobjDB.dlyAuto = 0 Then
            Try
                trnCB.Rollback()
            Catch exCM As Exception
            End Try
            pobjDB.ErrorStr = pobjDB.ErrorStr + " Error While Generating ATM A/c Entry"
            Return False
        End If
        ' The ATM leg's number is kept apart from dlyAuto, which is restored below. It is written
        ' to the ACSS log as crauto.
        pobjDB.intCreditTrnno = pobjDB.dlyAuto
    End If

    ' Restores the ids chosen earlier, so every follow-up update and the caller see the same
    ' voucher numbers.
    pobjDB.dlyAuto = TransactionAuto
    pobjDB.dlyScrollID = ScrollId
    pobjDB.dlyTDBatchNo = BatchId

    ' The deposit-mobilization record is stamped with the posting's batch, scroll and working
    ' date. It is saved in the same transaction, so it rolls back together with the vouchers.
    If VoucherTakenFrom = ModuleTypesEnum.DepositMobilization Then
        objdTrnFinInc.TDBatchNumber = BatchId
        objdTrnFinInc.ScrollId = ScrollId
        objdTrnFinInc.TrnDate = CDate(objWorkingDate)
        objdTrnFinInc.EntryTime = Now
        objdTrnFinInc.InsertUpdate(cnCB, trnCB)
    End If

    ' Marks the staff salary row authorised and gives it the batch number. Rows whose status is 9
    ' are left untouched. Quotes in the supervisor name are doubled so the SQL text stays valid.
    If pobjDB.isForStaffSalAutho = 1 Then
        SQL = "Update StaffSalary Set Authorised=1, Status = 1, Supervisor = '" & Replace(pobjDB.dlySupervisor, "'", "''") & "', TDBatchNumber = " & pobjDB.dlyTDBatchNo & _
                  " Where  Auto= " & pobjDB.dlyStaffSalAuto & " and " & GetIsNullForSQL & "(Status,0) <> 9 "
        Call ExecuteQuery(SQL, cnCB, trnCB)
    End If

    ' Finds the card detail row by pCardTrnAuto and stamps it with the scroll, batch, supervisor
    ' and authorisation time. If no row matches, nothing is changed.
    If VoucherTakenFrom = ModuleTypesEnum.ATMEJBAnk Then
        'MARKED This Record as Authorised
        rsA = OpenDataTable(dbHelper.GetSelectQuery("CardTrnDetailFile") & " Where AutoNo=" & pCardTrnAuto, cnCB, trnCB, "CardTrnDetailFile")
        If rsA IsNot Nothing AndAlso rsA.Rows.Count > 0 Then
            rsA.Rows(0)("ScrollID") = pobjDB.dlyScrollID
            rsA.Rows(0)("TDBatchNumber") = pobjDB.dlyTDBatchNo
            rsA.Rows(0)("TrnDate") = GetDateForDB(pobjDB.TrnDate)
            rsA.Rows(0)("Status") = 1
            rsA.Rows(0)("Supervisor") = pobjDB.dlySupervisor
            rsA.Rows(0)("AuthoNode") = pobjDB.dlyAuthoNode
            rsA.Rows(0)("AuthorisedTime") = Now
            Call UpdateDataTable(rsA, True, cnCB, trnCB)
        End If
    End If

    ' Writes the special-voucher row keyed by the restored dlyAuto. Its amounts are formatted with
    ' two decimals, for example 1500.5 becomes 1500.50.
    If pobjDB.MOF.IsVoucherOfMOF Then

        SQL = "insert into TrnSpl (TrnNo, TrnDate, BranchCode, ScrollId, Particulars, Status, MOFParticulars, chequeno, MOFCurrencyCode, MOFAmount, MOFDiffAmt) " & _
                                  "values (" & pobjDB.dlyAuto & ", '" & pobjDB.TrnDate.ToString(SQLDATEFORMAT) & "', " & pobjDB.BranchCode.ToString() & ", " & _
                                pobjDB.dlyScrollID.ToString() & ", '" & Replace(pobjDB.dlyParticulars.ToString().Trim(), "'", "''") & "', " & _
                                "0, '" & Replace(pobjDB.MOF.Particulars, "'", "''") & "', " & pobjDB.MOF.ChequeNo & ", '" & Replace(pobjDB.dlyCurrencyCode.ToString.Trim, "'", "''") & "', " & _
                                pobjDB.MOF.Amount.ToString("#0.00") & ", " & pobjDB.MOF.DiffAmount.ToString("#0.00") & ")"
        Call ExecuteQuery(SQL, cnCB, trnCB)

    End If

    ' Closes the ACSS log entry. drauto gets the party or step-3 voucher number and crauto gets
    ' intCreditTrnno.
    If (pobjDB.ACSSUniqueID <> "") And (pobjDB.ACSSUniqueID <> String.Empty) Then
        SQL = "update dabacsslog set status = 1, branchcode = " & pobjDB.BranchCode & ", trndate = '" & pobjDB.TrnDate.ToString(SQLDATEFORMAT) & _
              "', batchid = " & BatchId & ", drauto = " & TransactionAuto & ", crauto = " & pobjDB.intCreditTrnno & _
              " where uniqueid = '" & Replace(pobjDB.ACSSUniqueID.Trim, "'", "''") & "'"
        Call Me.ExecuteQuery(SQL, cnCB, trnCB)
    End If

    ' The commit comes before the alert, so an alert failure cannot undo a posting.
    trnCB.Commit() : blnTrnBeginCB = False
    Proc_InsertTrans_SP = True
MarkAlertEntry:
    ' An offline-to-online replay while the branch is in offlinemode 2 skips the alert entirely.
    If Val(rsDep.Rows(0).Item("offlinemode").ToString()) = 2 And pobjDB.IsOfflineToOnline = 1 Then
        GoTo BranchIsInMaintainedSkipMarking
    End If
    ' An alert is raised only for teller postings with gAccountType above 2 and TrnType below 26.
    ' Branch balancing qualifies only when CrDr is above 3. CrDr and TrnType come from the
    ' snapshot, while dlyTrnProcessType is whatever the last leg set.
    If (pobjDB.dlyTrnProcessType = TransProcessEnum.Teller) AndAlso ((pobjDB.dlyVoucherTakenFrom <> ModuleTypesEnum.BRANCH_BALANCING) Or ((pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.BRANCH_BALANCING) And (CrDr > 3))) AndAlso gAccountType(dblAcno) > 2 AndAlso TrnType < 26 Then
        Dim dblc As Date
        Dim strBankShortName As String

        dblc = Now
        If (Not IsNothing(System.Configuration.ConfigurationManager.AppSettings("AlertBankShortName"))) AndAlso System.Configuration.ConfigurationManager.AppSettings("AlertBankShortName").ToString.Length > 0 Then
            strBankShortName = System.Configuration.ConfigurationManager.AppSettings("AlertBankShortName")
        Else
            strBankShortName = System.Configuration.ConfigurationManager.AppSettings("BankShortName")
        End If
        If strBankShortName IsNot Nothing AndAlso strBankShortName.Trim.Length > 0 Then
            strBankShortName = "-" + strBankShortName
        Else
            strBankShortName = ""
        End If

        ' Alert errors are swallowed, so a committed posting still returns True.
        Try
            MarkEntryInAlertPoolNewPara(dblAcno, pobjDB.DepositNumber, dblTrnAmount, CrDr, pobjDB.TrnDate, pobjDB.dlyEntryNode, pobjDB.dlyOperator, VoucherType, BatchId, TrnType, VoucherTakenFrom, lngChequeNo, strParticulars, pobjDB.ATM_CardNo, pobjDB.ATM_ID, pobjDB.ATM_Location, "", pobjDB.dlyAuto, pobjDB.dlyTDBatchNo, CShort(Val(rsDep.Rows(0).Item("offlinemode").ToString())))
        Catch ex As Exception
        End Try
    End If
BranchIsInMaintainedSkipMarking:
    ' This is the normal exit. The Finally block also closes the connection on every return path,
    ' including the early Return False exits.
    cnCB.Close()
    Exit Function
Catch ex As Exception
    ' The return value is set to False, but the rethrow means the caller receives the exception
    ' instead. The rollback is attempted only while a transaction is open, and any error from the
    ' rollback itself is ignored.
    Proc_InsertTrans_SP = False
    If blnTrnBeginCB Then
        Try
            trnCB.Rollback()
        Catch exCB As Exception
        End Try
    End If
    Throw LANVOVEXError(ex, "Proc_InsertTrans_SP", g_modName, True)

Finally
    ' cnCB is Nothing when a check failed before the connection was opened, so the close is
    ' guarded.
    If IsNothing(cnCB) = False Then
        If cnCB.State = ConnectionState.Open Then
            Call cnCB.Close()
        End If
        cnCB = Nothing
    End If
    rsA = Nothing
    rsDep = Nothing
    objdBrhoaccounts = Nothing
    bDTrn = Nothing
End Try
End Function

#End Region

End Class
