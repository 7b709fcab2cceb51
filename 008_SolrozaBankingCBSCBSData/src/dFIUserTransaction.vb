' Posts one banking entry as one or more rows through the daily-transaction stored procedure. Each
' public method first reads the working date from bankparameters. It then compares the entry's
' branch with the branch that owns the account, and for another branch it looks up the HO accounts
' before drawing a batch number and opening one connection and transaction. For each leg it
' rewrites the dly* fields of the shared dTransactions object and calls Proc_InsertDailyTrans_SP,
' which reads back the new row id, scroll id and batch number. The caller's original values are
' copied into locals before the first leg, because each leg overwrites pobjDB. After the last leg
' the main voucher's ids are put back on pobjDB, any companion net-club or FI record is written in
' the same transaction, and the transaction commits.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSInfoMgmt.InfoCommon
Imports Solroza.Banking.CBS.Utils
Imports System.Data.Common
Imports System.Configuration
Imports System.Transactions
''' <summary>
''' Posts FI-user, net-club and funds-transfer entries as daily-transaction vouchers. When the
''' account belongs to another branch, it adds inter-branch HO vouchers. All vouchers for one entry
''' are written inside a single database transaction.
''' </summary>
Public Class dFIUserTransaction
    Inherits DataCommon

    ''' <summary>
    ''' Module tag passed to LANVOVEXError, so exceptions wrapped by both public methods and by the
    ''' insert helper carry this class's name.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFIUserTransaction"
    Private Const cstKeyGenID As String = "CHECKSUM_KEY_PLACEHOLDER"
    ''' <summary>
    ''' Set only to True, at the UTN check in Proc_InsertTrans_SPForFIUserMst. Nothing in this class
    ''' sets it back to False, so a caller that reuses one instance still sees the value left by an
    ''' earlier duplicate.
    ''' </summary>
    Public IsUTNDuplicate As Boolean

    ''' <summary>
    ''' Posts one FI-user entry. It returns False with pobjDB.ErrorStr set for validation or posting
    ''' failures, and True after commit. On return, pobjDB carries the main voucher's Auto, ScrollID
    ''' and batch number.
    ''' </summary>
    Public Function Proc_InsertTrans_SPForFIUserMst(ByRef pobjDB As dTransactions, Optional ByVal objdTrnNetClub As dTrnNetClub = Nothing, Optional ByVal objdTrnFinInc As dTrnFinInc = Nothing) As Boolean


        ' Owned by this method. Every leg and the companion InsertUpdate call reuse this
        ' connection instead of opening their own.
        Dim MyConn As DbConnection
        Dim objBeginTrnObj As DbTransaction
        Dim BeginTrans As Boolean
        Dim Particulars As String
        Dim TrnDate As Date
        Dim ChequeDate As Date
        Dim CurrencyAmount As Decimal
        Dim CurrencyCode As String
        Dim CurrencyRate As Decimal
        Dim TrnAmount As Decimal
        Dim PtrCommissionAmt As Decimal
        Dim VoucherTakenFrom As ModuleTypesEnum
        Dim VoucherType As VoucherTypesEnum
        ' Copy of the party account number, used after commit for the gAccountType test.
        Dim Acno As Double
        ' The caller's original debit/credit code. Every leg derives its code from this copy, not
        ' from pobjDB.dlyCrDr, which each leg overwrites.
        Dim CrDr As Integer
        Dim lstrBranchWiseAcno As String
        Dim TrnType As Integer
        ' Ids of the main voucher. They are captured right after that voucher posts and written
        ' back to pobjDB before the companion records.
        Dim lintAuto As Long
        Dim lintScrollId As Long
        ' Starts as the freshly drawn batch number. It is then replaced by whatever the stored
        ' procedure returns in @TDBatchNumber for the main voucher.
        Dim lintTDBatchNumber As Long
        Dim BankNature As Short
        Dim VoucherNumber As Integer
        Dim CashierAuto As Long
        ' Reused for each lookup in turn: bankparameters, then the teller account, then the glpl
        ' row. Each OpenDataTable call replaces the previous table.
        Dim rsBankParameters As DataTable
        Dim ChequeNo As Long
        ' Stays 0 unless teller entries are required and the lookup finds an account. A value
        ' above 0 later triggers the teller leg.
        Dim tellerglacno As Double
        ' True selects the three-leg inter-branch path, and False selects the single party
        ' voucher.
        Dim lblnGLBranchTrans As Boolean
        Dim lobjdBranchHOAccounts As dBranchHOAccounts
        Dim objRunningNumbers As dRunningNumbers
        Dim tellerglacentryreqd As Byte
        ' glHOAcno is this branch's HO account and glAcno is the owning branch's HO account. Both
        ' must be non-zero before an inter-branch entry can post.
        Dim glHOAcno As Double
        Dim glAcno As Double
        Dim glPtrAcno As Double
        Dim glHoCrAcno As Double
        Dim glPtrCrAcno As Double
        ' The branch that owns the account. This is its coded branch or, for code 9999, the glpl
        ' OperatedByBranchCode.
        Dim lintToBranch As Integer
        Dim lintIBTGLAllowed As Integer
        Dim lstrBankShortname As String

        Try
            ' A duplicate UTN is reported through IsUTNDuplicate, so the caller can tell it apart
            ' from other failures that also return False.
            If pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.FIUser AndAlso Not IsNothing(objdTrnFinInc) AndAlso objdTrnFinInc.IsUTNDuplicate() Then
                Me.IsUTNDuplicate = True
                pobjDB.ErrorStr = "Trnasaction with UTN exist"
                Return False
            End If

            ' bankparameters must have at least one row. An empty table makes Rows(0) throw, and
            ' the exception surfaces wrapped by LANVOVEXError.
            lstrBranchWiseAcno = "select BankNature,workingdate," & GetIsNullForSQL() & "(tellerglacentryreqd,0) as tellerglacentryreqd from bankparameters"
            rsBankParameters = OpenDataTable(lstrBranchWiseAcno, "", True)
            ' The working date, not the system clock, becomes the transaction date of every leg
            ' and of the companion record.
            TrnDate = rsBankParameters.Rows(0).Item("WorkingDate")
            BankNature = rsBankParameters.Rows(0).Item("BankNature")
            ' A NULL flag arrives as 0 through the null-replacement wrapper in the query, so only
            ' an explicit 1 turns teller entries on.
            tellerglacentryreqd = rsBankParameters.Rows(0).Item("tellerglacentryreqd")
            If tellerglacentryreqd = 1 Then
                ' The teller account must exist in accounts and match the entry's currency,
                ' compared in upper case, for the cashier's user code.
                lstrBranchWiseAcno = "select ca.tellerglacno from users u,accounts a,CashierAccounts ca where u.code=" & CInt(pobjDB.CashierID) & " and UPPER(ca.Currencycode)='" & pobjDB.CurrencyCode.ToUpper.Trim.Replace("'", "''") & "' and ca.CashierId=u.Code and ca.tellerglacno=a.acno"
                rsBankParameters = OpenDataTable(lstrBranchWiseAcno, "", True)
                ' No row means the cashier has no teller account in this currency. The method
                ' stops before any batch number is drawn or any connection is opened.
                If rsBankParameters.Rows.Count = 0 Then
                    pobjDB.ErrorStr = "Specified User's Cash Collection Account Not Found"
                    Return False
                End If
                ' A NULL teller account number becomes 0, and the next check rejects it the same
                ' way as a missing row.
                tellerglacno = IIf(IsDBNull(rsBankParameters.Rows(0).Item("TellerGlacno")) = True, 0, rsBankParameters.Rows(0).Item("TellerGlacno"))
                If tellerglacno = 0 Then
                    pobjDB.ErrorStr = "Specified Teller Account Not Found"
                    Return False
                End If

            End If
            ' The branch that gBranchCode returns for the account decides whether this is an
            ' inter-branch posting. Example: an entry at branch 12 for an account of branch 15
            ' sets lintToBranch to 15 and the flag to True.
            If pobjDB.BranchCode <> gBranchCode(pobjDB.Acno) Then
                lintToBranch = gBranchCode(pobjDB.Acno) : lblnGLBranchTrans = True
                ' An account with branch code 9999 is resolved through glpl. OperatedByBranchCode
                ' decides which branch owns it. If no glpl row exists, lblnGLBranchTrans stays
                ' False and the entry posts locally.
                If gBranchCode(pobjDB.Acno) = 9999 Then 'MEANS ACNO BRANCH CD 9999 IN PRIMARY CONDITION
                    lblnGLBranchTrans = False
                    lstrBranchWiseAcno = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & pobjDB.Acno
                    rsBankParameters = OpenDataTable(lstrBranchWiseAcno, "", True)
                    If rsBankParameters.Rows.Count > 0 Then
                        ' A NULL OperatedByBranchCode is treated as 0, which sends the entry down
                        ' the local path.
                        lintToBranch = IIf(IsDBNull(rsBankParameters.Rows(0).Item("OperatedByBranchCode")) = True, 0, rsBankParameters.Rows(0).Item("OperatedByBranchCode"))
                        ' When the operating branch is 0 or this branch, control jumps past the
                        ' HO-account lookup, and the entry posts as a local party voucher.
                        If lintToBranch = 0 Or lintToBranch = pobjDB.BranchCode Then GoTo LBL_InsertTrans
                        ' A NULL InterBranchAllowed is treated as 0, so the entry is rejected on
                        ' the next line.
                        lintIBTGLAllowed = IIf(IsDBNull(rsBankParameters.Rows(0).Item("InterBranchAllowed")) = True, 0, rsBankParameters.Rows(0).Item("InterBranchAllowed"))
                        ' A GL account operated by another branch may be posted across branches
                        ' only when its InterBranchAllowed flag is non-zero.
                        If lintIBTGLAllowed = 0 Then pobjDB.ErrorStr = "Inter Branch Allowed Flag is Not Set" : Return False

                        ' Reached only for a glpl account that is operated by a different branch
                        ' and allows inter-branch posting.
                        lblnGLBranchTrans = True
                    End If
                End If
            End If

            If lblnGLBranchTrans = True Then
                lobjdBranchHOAccounts = New dBranchHOAccounts
                ' The HO accounts are looked up by this branch, the owning branch and the entry's
                ' currency.
                lobjdBranchHOAccounts.GetBranchHOAccountsForInterBranch(1, pobjDB.BranchCode, lintToBranch, pobjDB.CurrencyCode, glHOAcno, glAcno, glHoCrAcno, glPtrCrAcno, 0)
                lobjdBranchHOAccounts = Nothing
                ' The first message is assigned and the second is appended. If both accounts are
                ' missing, ErrorStr reads "Transaction Branch HO Account is not set |Account
                ' Branch HO Account is not set |".
                If glHOAcno = 0 Or glAcno = 0 Then
                    If glHOAcno = 0 Then pobjDB.ErrorStr = "Transaction Branch HO Account is not set |"
                    If glAcno = 0 Then pobjDB.ErrorStr = pobjDB.ErrorStr & "Account Branch HO Account is not set |"
                    Return False
                End If
            End If
' Every posting path draws a fresh day-transaction batch number here, before the connection is
' opened. All legs of this entry share that number.
LBL_InsertTrans:
            objRunningNumbers = New dRunningNumbers
            lintTDBatchNumber = objRunningNumbers.NextNumber(RunningNumbersEnum.TDBatchNumber)
            ' Set on pobjDB before the first leg, so the stored procedure receives it through the
            ' @TDBatchNumber InputOutput parameter.
            pobjDB.dlyTDBatchNo = lintTDBatchNumber
            objRunningNumbers = Nothing

            ' Both date fields take the working date. Later legs reset dlyTrnDate from
            ' pobjDB.TrnDate, so any TrnDate the caller set is discarded.
            pobjDB.TrnDate = TrnDate
            pobjDB.dlyTrnDate = TrnDate
            ' A cheque or value date that is not a valid date is replaced with the working date
            ' from bankparameters.
            If Not IsDate(pobjDB.dlyChequeDate) Then pobjDB.dlyChequeDate = TrnDate
            If Not IsDate(pobjDB.dlyValueDate) Then pobjDB.dlyValueDate = TrnDate

            ' The connection is opened only after validation and numbering, so a rejected entry
            ' never holds a connection.
            MyConn = cnOpenSP()
            If MyConn.State <> ConnectionState.Open Then
                pobjDB.ErrorStr = "Error while opening connection"
                Return False
            End If
            ' The transaction starts only after the connection is confirmed open. An early return
            ' before this point has nothing to roll back.
            objBeginTrnObj = MyConn.BeginTransaction
            BeginTrans = True

            ' These values are copied before any leg is posted because every leg overwrites the
            ' dly* fields on pobjDB. Later legs and the final restore read these copies.
            Acno = pobjDB.Acno
            CashierAuto = pobjDB.CashierAuto
            CrDr = pobjDB.dlyCrDr
            VoucherType = pobjDB.dlyVoucherType
            TrnType = pobjDB.dlyTrnType
            TrnAmount = pobjDB.dlyTrnAmount
            CurrencyAmount = pobjDB.dlyCurrencyAmt
            CurrencyRate = pobjDB.dlyCurrencyRate
            CurrencyCode = pobjDB.dlyCurrencyCode
            Particulars = pobjDB.dlyParticulars
            ChequeDate = pobjDB.dlyChequeDate
            ChequeNo = pobjDB.dlyChequeNo
            VoucherNumber = pobjDB.dlyDepositNumber
            ' The copied module decides later which companion record is written, even though the
            ' HO and teller legs change dlyVoucherTakenFrom.
            VoucherTakenFrom = pobjDB.dlyVoucherTakenFrom


            ' Exactly one of the two posting paths runs. A same-branch account gets a single party
            ' voucher. An account owned by another branch gets three legs: the other branch's HO
            ' account, the party account booked in the other branch, and this branch's HO account.
            If lblnGLBranchTrans = False Then
                ' dlyAcno is not assigned on this path, so the party voucher posts to whatever
                ' account the caller placed in dlyAcno.
                pobjDB.TrnDate = TrnDate
                pobjDB.CashierAuto = CashierAuto
                pobjDB.dlyAuto = 0
                pobjDB.dlyBranchCode = pobjDB.BranchCode
                ' dlyTransactionCode carries the originating branch on every leg, including legs
                ' booked in the other branch.
                pobjDB.dlyTransactionCode = pobjDB.BranchCode
                ' ScrollID goes in as 0 and is replaced by the value the stored procedure returns
                ' through @ScrollID.
                pobjDB.dlyScrollID = 0
                ' On this path FundsTrf and SystemGenerated are both 0. The HO and teller legs
                ' send SystemGenerated 1.
                pobjDB.dlyFundsTrf = 0
                pobjDB.dlySystemGenerated = 0
                pobjDB.dlyVoucherTakenFrom = VoucherTakenFrom
                ' Each failed leg rolls back the whole transaction, so a partly posted
                ' inter-branch set is never committed.
                If Not Proc_InsertDailyTrans_SP(pobjDB, MyConn, objBeginTrnObj) Then
                    objBeginTrnObj.Rollback()
                    ' The suffix is appended to whatever ErrorStr already holds.
                    ' Proc_InsertDailyTrans_SP reads @poutErrMsg but does not copy it into
                    ' ErrorStr.
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Party A/c Voucher"
                    Return False
                End If
                If pobjDB.dlyAuto = 0 Then
                    objBeginTrnObj.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Party A/c Voucher"
                    Return False
                End If
                lintAuto = pobjDB.dlyAuto
                lintScrollId = pobjDB.dlyScrollID
                ' The batch number is read back from pobjDB because the stored procedure's
                ' @TDBatchNumber output replaces the number that was drawn.
                lintTDBatchNumber = pobjDB.dlyTDBatchNo
            End If
            If lblnGLBranchTrans = True Then

                ' CashierAuto is 0 on the HO and party legs. Only the host-branch leg carries the
                ' cashier's value.
                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                pobjDB.dlyTrnDate = pobjDB.TrnDate
                ' Branch lintToBranch books this leg in the books of the branch that owns the
                ' account.
                pobjDB.dlyBranchCode = lintToBranch
                pobjDB.dlyAcno = glAcno 'Account HO AcNo
                pobjDB.dlyScrollID = 0
                pobjDB.dlySystemGenerated = 1
                ' The value date is forced to the working date. The caller's value date is not
                ' used on this leg.
                pobjDB.dlyValueDate = pobjDB.TrnDate
                pobjDB.dlyTrnType = TransactionTypeEnum.Transfer
                ' Debit/credit codes below 4 and codes from 4 up are treated as opposite sides.
                ' Worked example with caller CrDr 1: the HO leg posts 6, the party leg posts 3,
                ' the host-branch leg keeps 1, and the teller leg posts 4.
                If CrDr < 4 Then
                    pobjDB.dlyCrDr = 6
                Else
                    pobjDB.dlyCrDr = 3
                End If

                pobjDB.dlyVoucherType = VoucherTypesEnum.Voucher
                pobjDB.dlyVoucherTakenFrom = VoucherTakenFrom
                pobjDB.dlyTransactionCode = pobjDB.BranchCode
                pobjDB.dlyChequeDate = pobjDB.TrnDate
                ' Cheque and deposit numbers are cleared on the HO leg. With 0, the helper sends
                ' @ChequeNumber as NULL.
                pobjDB.dlyChequeNo = 0
                pobjDB.dlyDepositNumber = 0
                ' Status 0 and Authorised 1 are set here and never reset, so the party, host and
                ' teller legs posted after this one send the same values.
                pobjDB.dlyStatus = 0
                pobjDB.dlyAuthorised = 1
                ' FundsTrf is 1 on the HO and host-branch legs. The party leg resets it to 0.
                pobjDB.dlyFundsTrf = 1
                ' TrnProcessType 5 stays in place for the legs that follow and for the post-commit
                ' comparison with TransProcessEnum.Authorisation.
                pobjDB.dlyTrnProcessType = 5

                ' Example: particulars "Deposit" from branch 12 with CrDr 1 become "Deposit
                ' Transaction Taken From 12 Cash Transaction", with two spaces before
                ' "Transaction".
                pobjDB.dlyParticulars = Particulars & "  Transaction Taken From " & pobjDB.dlyTransactionCode
                If CrDr = 1 Or CrDr = 4 Then
                    pobjDB.dlyParticulars = Particulars & "  Transaction Taken From " & pobjDB.dlyTransactionCode & " Cash Transaction"
                End If
                ' This overrides the module assigned a few lines above, so only the HO leg is
                ' tagged InterBranchHoTrf. The other legs keep the caller's module.
                pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.InterBranchHoTrf
                If Not Proc_InsertDailyTrans_SP(pobjDB, MyConn, objBeginTrnObj) Then
                    objBeginTrnObj.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch HO A/c Voucher"
                    Return False
                End If
                If pobjDB.dlyAuto = 0 Then
                    objBeginTrnObj.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch HO A/c Voucher"
                    Return False
                End If

                ' The party leg puts back the caller's cheque date, cheque number, deposit number
                ' and voucher type from the copies, and books them under the owning branch.
                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                ' No leg assigns pobjDB.Acno, so it still holds the party account here.
                pobjDB.dlyAcno = pobjDB.Acno
                pobjDB.dlyBranchCode = lintToBranch
                pobjDB.dlySystemGenerated = 0
                pobjDB.dlyChequeDate = ChequeDate
                pobjDB.dlyChequeNo = ChequeNo
                pobjDB.dlyDepositNumber = VoucherNumber
                pobjDB.dlyVoucherType = VoucherType
                pobjDB.dlyVoucherTakenFrom = VoucherTakenFrom
                pobjDB.dlyTrnType = 3
                pobjDB.dlyFundsTrf = 0

                ' This is the opposite of the HO leg's code. A caller code below 4 gives 3 here
                ' and 6 on the HO leg, so the two legs in the other branch take opposite sides.
                If CrDr < 4 Then
                    pobjDB.dlyCrDr = 3
                Else
                    pobjDB.dlyCrDr = 6
                End If
                ' dlyTransactionCode still holds this branch's code from the HO leg, so the suffix
                ' names the originating branch.
                pobjDB.dlyParticulars = Particulars & "  Transaction Taken From " & pobjDB.dlyTransactionCode
                If CrDr = 1 Or CrDr = 4 Then
                    pobjDB.dlyParticulars = Particulars & "  Transaction Taken From " & pobjDB.dlyTransactionCode & " Cash Transaction"
                End If
                If Not Proc_InsertDailyTrans_SP(pobjDB, MyConn, objBeginTrnObj) Then
                    objBeginTrnObj.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Party A/c Voucher"
                    Return False
                End If
                If pobjDB.dlyAuto = 0 Then
                    objBeginTrnObj.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Party A/c Voucher"
                    Return False
                End If

                ' The host-branch HO leg repeats the caller's own CrDr, TrnType and particulars on
                ' this branch.
                pobjDB.CashierAuto = CashierAuto
                pobjDB.dlyAuto = 0
                ' glHOAcno is this branch's HO account, so this leg records the inter-branch entry
                ' in the originating branch's books.
                pobjDB.dlyAcno = glHOAcno
                pobjDB.dlyBranchCode = pobjDB.BranchCode
                pobjDB.dlyTransactionCode = pobjDB.BranchCode
                pobjDB.dlyVoucherType = VoucherTypesEnum.Voucher
                pobjDB.dlyVoucherTakenFrom = VoucherTakenFrom
                pobjDB.dlyTrnType = TrnType
                pobjDB.dlyParticulars = Particulars
                pobjDB.dlyCrDr = CrDr
                pobjDB.dlyScrollID = 0
                ' The host leg keeps the caller's cheque number, but its cheque date becomes the
                ' working date.
                pobjDB.dlyChequeDate = pobjDB.TrnDate
                pobjDB.dlyChequeNo = ChequeNo
                pobjDB.dlyDepositNumber = 0
                pobjDB.dlyFundsTrf = 1
                pobjDB.dlyTrnProcessType = 5
                If Not Proc_InsertDailyTrans_SP(pobjDB, MyConn, objBeginTrnObj) Then
                    objBeginTrnObj.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Host Branch A/c Voucher"
                    Return False
                End If
                If pobjDB.dlyAuto = 0 Then
                    objBeginTrnObj.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Host Branch A/c Voucher"
                    Return False
                End If
                lintAuto = pobjDB.dlyAuto
                lintScrollId = pobjDB.dlyScrollID
                lintTDBatchNumber = pobjDB.dlyTDBatchNo
            End If

            If VoucherType = VoucherTypesEnum.PtrCommCash And CrDr = 1 And PtrCommissionAmt > 0 Then 'Added For Pointer Commision

                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                pobjDB.dlyAcno = glPtrAcno
                pobjDB.dlyTrnDate = pobjDB.TrnDate
                pobjDB.dlyBranchCode = pobjDB.BranchCode
                pobjDB.dlyTransactionCode = pobjDB.BranchCode
                pobjDB.dlyTrnType = TransactionTypeEnum.CASH
                pobjDB.dlyCrDr = CrDr
                pobjDB.dlyTrnAmount = PtrCommissionAmt
                pobjDB.dlyScrollID = 0
                pobjDB.dlyTDBatchNo = lintTDBatchNumber
                pobjDB.dlyChequeDate = pobjDB.TrnDate
                pobjDB.dlyChequeNo = 0
                pobjDB.dlyDepositNumber = 0

                pobjDB.dlyVoucherType = VoucherTypesEnum.Voucher
                pobjDB.dlyVoucherTakenFrom = VoucherTakenFrom
                pobjDB.dlyFundsTrf = 0
                pobjDB.dlySystemGenerated = 1
                pobjDB.dlyCurrencyAmt = PtrCommissionAmt
                pobjDB.dlyCurrencyCode = CurrencyCode
                pobjDB.dlyCurrencyRate = 1
                If Not Proc_InsertDailyTrans_SP(pobjDB, MyConn, objBeginTrnObj) Then
                    objBeginTrnObj.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Pointer Commission A/c Entry"
                    Return False
                End If
                If pobjDB.dlyAuto = 0 Then
                    objBeginTrnObj.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Pointer Commission A/c Entry"
                    Return False
                End If

            End If 'Pointer Commission

            ' A teller entry is posted only when bankparameters requires it and a teller account
            ' was found. It takes the side opposite the main voucher and the same batch number,
            ' and takes its amount and currency from the non-dly fields Amount, CurrencyAmount,
            ' CurrencyCode and CurrencyRate.
            If tellerglacno > 0 Then
                'teller entry
                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                pobjDB.dlyAcno = tellerglacno
                pobjDB.dlyTrnDate = pobjDB.TrnDate
                pobjDB.dlyBranchCode = pobjDB.BranchCode

                pobjDB.dlyTransactionCode = pobjDB.BranchCode
                If CrDr < 4 Then
                    ' Example: a caller CrDr of 1 posts 4 on the teller account, and a caller code
                    ' of 4 or more posts 1.
                    pobjDB.dlyCrDr = 4
                Else
                    pobjDB.dlyCrDr = 1
                End If
                ' The teller amount comes from pobjDB.Amount, not dlyTrnAmount, so the two legs
                ' differ whenever the caller sets the two fields differently.
                pobjDB.dlyTrnAmount = pobjDB.Amount
                pobjDB.dlyTrnType = 1
                pobjDB.dlyScrollID = 0
                ' dlyTDBatchNo is reset from the main voucher's copy instead of being left as the
                ' previous leg returned it.
                pobjDB.dlyTDBatchNo = lintTDBatchNumber
                pobjDB.dlyFundsTrf = 0
                pobjDB.dlyChequeDate = pobjDB.TrnDate
                pobjDB.dlyChequeNo = 0
                pobjDB.dlyDepositNumber = 0

                pobjDB.dlySystemGenerated = 1
                pobjDB.dlyCurrencyAmt = pobjDB.CurrencyAmount
                pobjDB.dlyCurrencyCode = pobjDB.CurrencyCode
                pobjDB.dlyCurrencyRate = pobjDB.CurrencyRate
                ' The teller leg is always tagged TellerClosingCashTfr and FIUser, whatever module
                ' the caller used.
                pobjDB.dlyVoucherType = VoucherTypesEnum.TellerClosingCashTfr
                pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.FIUser

                If Not Proc_InsertDailyTrans_SP(pobjDB, MyConn, objBeginTrnObj) Then
                    objBeginTrnObj.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Teller A/c Entry"
                    Return False
                End If
                If pobjDB.dlyAuto = 0 Then
                    objBeginTrnObj.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Teller A/c Entry"
                    Return False
                End If

            End If

            ' The caller gets back the ids of the main voucher: the party voucher on the local
            ' path, or the host-branch HO voucher on the inter-branch path. It does not get the
            ' ids of the teller entry posted last.
            pobjDB.dlyAuto = lintAuto
            pobjDB.dlyScrollID = lintScrollId
            pobjDB.dlyTDBatchNo = lintTDBatchNumber
            ' CashierAuto is put back because the HO, party and teller legs set it to 0.
            pobjDB.CashierAuto = CashierAuto

            ' The companion record is written on the same connection and transaction, so it
            ' commits or rolls back together with the vouchers. objdTrnNetClub must be supplied
            ' when the module is CorporateNetClub.
            If VoucherTakenFrom = ModuleTypesEnum.CorporateNetClub Then
                objdTrnNetClub.TDBatchNumber = lintTDBatchNumber
                objdTrnNetClub.ScrollId = lintScrollId
                objdTrnNetClub.TrnDate = TrnDate
                ' EntryTime uses the clock while TrnDate uses the working date, so the two can
                ' fall on different days.
                objdTrnNetClub.EntryTime = Now
                ' dlyParticulars holds the caller's text again at this point. The local path never
                ' changes it, and the host-branch leg restores it.
                objdTrnNetClub.Particulars = pobjDB.dlyParticulars
                objdTrnNetClub.InsertUpdate(MyConn, objBeginTrnObj)
            End If

            ' objdTrnFinInc must be supplied when the module is FIUser.
            If VoucherTakenFrom = ModuleTypesEnum.FIUser Then
                ' No particulars are passed to the FI record, unlike the net-club record.
                objdTrnFinInc.TDBatchNumber = lintTDBatchNumber
                objdTrnFinInc.ScrollId = lintScrollId
                objdTrnFinInc.TrnDate = TrnDate
                objdTrnFinInc.EntryTime = Now
                objdTrnFinInc.InsertUpdate(MyConn, objBeginTrnObj)

            End If
            ' All vouchers and the companion record become permanent only here.
            objBeginTrnObj.Commit()
            BeginTrans = False
            ' The result is set right after commit, so nothing that follows can undo the committed
            ' vouchers.
            Proc_InsertTrans_SPForFIUserMst = True

            If pobjDB.dlyTrnProcessType = TransProcessEnum.Authorisation And gAccountType(Acno) > 2 Then
                Dim StartD As Date
                StartD = Now
                If Not IsNothing(ConfigurationManager.AppSettings("AlertBankShortName")) AndAlso ConfigurationManager.AppSettings("AlertBankShortName").ToString.Length > 0 Then
                    lstrBankShortname = ConfigurationManager.AppSettings("AlertBankShortName")
                Else
                    lstrBankShortname = ConfigurationManager.AppSettings("BankShortName")
                End If
                If lstrBankShortname IsNot Nothing AndAlso lstrBankShortname.Trim.Length > 0 Then
                    lstrBankShortname = "-" & lstrBankShortname
                Else
                    lstrBankShortname = ""
                End If
            End If
            MyConn.Close()


        Catch Excep As Exception
            ' Any exception, including a failed stored-procedure call inside a leg, reaches the
            ' caller wrapped by LANVOVEXError instead of as a False return.
            Throw LANVOVEXError(Excep, "Proc_InsertTrans_SPForFIUserMst", gModuleName, True)
        Finally
            ' The connection is closed and disposed on every exit, including the early returns.
            If Not IsNothing(MyConn) Then
                If MyConn.State = ConnectionState.Open Then MyConn.Close()
                MyConn.Dispose()
                MyConn = Nothing
            End If
            If Not IsNothing(objBeginTrnObj) Then
                objBeginTrnObj.Dispose()
                objBeginTrnObj = Nothing
            End If

            If Not IsNothing(MyConn) Then
                rsBankParameters.Clear()
                rsBankParameters.Dispose()
                rsBankParameters = Nothing
            End If
            lobjdBranchHOAccounts = Nothing


        End Try
    End Function
    ''' <summary>
    ''' Writes one daily-transaction row through the stored procedure, on the caller's connection
    ''' and inside the caller's transaction. It returns True whenever ExecuteNonQuery completes; any
    ''' exception is wrapped and rethrown. The new row id comes back only through pobjDB.dlyAuto, so
    ''' callers must clear dlyAuto to 0 before each call and treat 0 afterwards as a failed insert.
    ''' </summary>
    Private Function Proc_InsertDailyTrans_SP(ByRef pobjDB As dTransactions, ByRef cnSP As DbConnection, ByRef objBeginTrnObj As DbTransaction) As Boolean

        ' Receives the @Auto output. It starts at 0, which is also the value sent for that output
        ' parameter.
        Dim lngUser As Long
        ' The stored procedure's return indicator and error message are read back, but they do not
        ' affect this method's result.
        Dim lintReturnInd As Integer

        Dim lobjCmd As DbCommand

        Const cstStoredProcedure As String = "vstlProc_DailyTransInsert"
        Dim lstrErrMsg As String = ""

        Try
            With pobjDB

                lobjCmd = cnSP.CreateCommand
                lobjCmd.Transaction = objBeginTrnObj
                lobjCmd.CommandType = CommandType.StoredProcedure
                lobjCmd.CommandText = cstStoredProcedure

                'Input - Output Parameter Section
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@pCheckSum", System.Data.DbType.String, cstKeyGenID, ParameterDirection.Input))
                ' The new row id is returned in @Auto.
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@Auto", System.Data.DbType.Int32, lngUser, ParameterDirection.Output))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@TrnDate", System.Data.DbType.DateTime, .dlyTrnDate, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@BranchCode", System.Data.DbType.Int16, .dlyBranchCode, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@Acno", System.Data.DbType.Int64, .dlyAcno, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@DepositNumber", System.Data.DbType.Int16, .dlyDepositNumber, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@Status", System.Data.DbType.Int16, .dlyStatus, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@Type", System.Data.DbType.Int16, .dlyTrnType, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@CrDr", System.Data.DbType.Int16, .dlyCrDr, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@Amount", System.Data.DbType.Decimal, .dlyTrnAmount, ParameterDirection.Input))
                ' WorkingBalance, LedgerNumber, AdviceFlag, PrintedInPassBook, PrintReceipt,
                ' PrintImmediate and OffLineInd are sent as 0 on every call, whatever pobjDB
                ' holds.
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@WorkingBalance", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@Particulars", System.Data.DbType.String, .dlyParticulars, ParameterDirection.Input))
                ' The account type is looked up from each leg's own account number, so HO, party
                ' and teller legs can each carry a different type.
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@AcType", System.Data.DbType.Int16, gAccountType(.dlyAcno), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@LedgerNumber", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                ' A cheque number of 0 is stored as NULL. Any other value is sent as Int32, so 125
                ' goes in as 125.
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@ChequeNumber", System.Data.DbType.Int32, IIf(.dlyChequeNo = 0, DBNull.Value, .dlyChequeNo), ParameterDirection.Input))

                ' ChequeAlpha is always an empty string, not NULL.
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@ChequeAlpha", System.Data.DbType.String, "", ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@ChequeDate", System.Data.DbType.DateTime, .dlyChequeDate, ParameterDirection.Input))
                ' PassingIndicator, FriTransIndicator, VoucherNumber, Supervisor, both channel ids
                ' and all five correction fields are sent as NULL on every call.
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@PassingIndicator", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@LoanAdjIndicator", System.Data.DbType.Int16, .dlyLoanAdjIndicator, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@FriTransIndicator", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@VoucherNumber", System.Data.DbType.Int32, DBNull.Value, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@VoucherTakenFrom", System.Data.DbType.Int16, .dlyVoucherTakenFrom, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@VoucherType", System.Data.DbType.Int16, .dlyVoucherType, ParameterDirection.Input))
                ' After execution the returned value replaces dlyScrollID. A leg that does not
                ' reset it therefore sends the previous leg's ScrollID.
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@ScrollID", System.Data.DbType.Int32, .dlyScrollID, ParameterDirection.InputOutput))
                ' Concatenating with "" turns a Nothing TokenID into an empty string before Trim.
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@TokenID", System.Data.DbType.String, Trim(.TokenID & ""), ParameterDirection.Input))
                ' The batch number travels both ways. The value read back is copied to
                ' dlyTDBatchNo and becomes the batch number the caller sees.
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@TDBatchNumber", System.Data.DbType.Int32, .dlyTDBatchNo, ParameterDirection.InputOutput))
                ' CashierAuto and OptionID come from non-dly fields of pobjDB, so each leg
                ' controls CashierAuto by setting it before the call.
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@CashierAuto", System.Data.DbType.Int32, .CashierAuto, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@CashierOption", System.Data.DbType.Int16, .OptionID, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@AdviceFlag", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@DenominationFlag", System.Data.DbType.Int16, .dlyDenominationFlag, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@SystemGenerated", System.Data.DbType.Int16, .dlySystemGenerated, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@CorrectionInd", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@CorrectionTime", System.Data.DbType.DateTime, DBNull.Value, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@CorrectionOperator", System.Data.DbType.Int32, DBNull.Value, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@CorrectionAuthoriser", System.Data.DbType.Int32, DBNull.Value, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@CorrectionNode", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@ValueDate", System.Data.DbType.DateTime, .dlyValueDate, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@PrintedInPassBook", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                ' EntryTime and AuthorisationTime both take the clock at call time, so the legs of
                ' one entry can carry slightly different times.
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@EntryTime", System.Data.DbType.DateTime, Now, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@EntryNode", System.Data.DbType.Int16, .EntryNode, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@AuthorisationTime", System.Data.DbType.DateTime, Now, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@AuthorisationNode", System.Data.DbType.Int16, .dlyAuthoNode, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@Operator", System.Data.DbType.Int32, .dlyOperator, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@Supervisor", System.Data.DbType.Int32, DBNull.Value, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@Authorised", System.Data.DbType.Int16, .dlyAuthorised, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@ChannelID", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@ChannelSubID", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))

                ' When the appSetting stopalert is 1, PrintAdvice is sent as 2. Otherwise it is
                ' sent as NULL.
                If Val(ConfigurationManager.AppSettings("stopalert") & "") = 1 Then
                    lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@PrintAdvice", System.Data.DbType.Int16, 2, ParameterDirection.Input))
                Else
                    lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@PrintAdvice", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))

                End If

                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@PrintVoucher", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@PrintReceipt", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@PrintImmediate", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@TransactionCode", System.Data.DbType.Int32, .dlyTransactionCode, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@RejectCode", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@ActualCharge", System.Data.DbType.Decimal, .dlyActualChg, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@OffLineInd", System.Data.DbType.Int16, 0, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@FundsTrf", System.Data.DbType.Int16, .dlyFundsTrf, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@DeleteFlag", System.Data.DbType.Int16, DBNull.Value, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@CurrencyCode", System.Data.DbType.String, .dlyCurrencyCode, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@CurrencyRate", System.Data.DbType.Decimal, .dlyCurrencyRate, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@CurrencyAmount", System.Data.DbType.Decimal, .dlyCurrencyAmt, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@TrnProcessType", System.Data.DbType.Int16, .dlyTrnProcessType, ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@Commission", System.Data.DbType.Decimal, .dlyCommission, ParameterDirection.Input))
                ' Each optional text field is sent as NULL when empty, and PtrRefNo is sent as
                ' NULL when 0. In VB a Nothing string compares equal to "", so an unset field also
                ' becomes NULL.
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@SubTrfCode", System.Data.DbType.String, IIf(.dlySubTrfCode = "", DBNull.Value, .dlySubTrfCode), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@RemmiterName", System.Data.DbType.String, IIf(.dlyRemmiterName = "", DBNull.Value, .dlyRemmiterName), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@Beneficiary", System.Data.DbType.String, IIf(.dlyBeneficiary = "", DBNull.Value, .dlyBeneficiary), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@PtrParticulars", System.Data.DbType.String, IIf(.dlyPtrParticulars = "", DBNull.Value, .dlyPtrParticulars), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@PtrRefNo", System.Data.DbType.Int32, IIf(.dlyPtrRefNo = 0, DBNull.Value, .dlyPtrRefNo), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@PtrRemAdd1", System.Data.DbType.String, IIf(.dlyPtrRemAdd1 = "", DBNull.Value, .dlyPtrRemAdd1), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@PtrRemAdd2", System.Data.DbType.String, IIf(.dlyPtrRemAdd2 = "", DBNull.Value, .dlyPtrRemAdd2), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@PtrRemAdd3", System.Data.DbType.String, IIf(.dlyPtrRemAdd3 = "", DBNull.Value, .dlyPtrRemAdd3), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@RemCellPhoneNo", System.Data.DbType.String, IIf(.dlyRemCellPhoneNo = "", DBNull.Value, .dlyRemCellPhoneNo), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@RemOccupation", System.Data.DbType.String, IIf(.dlyRemOccupation = "", DBNull.Value, .dlyRemOccupation), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@RemIdentityNo", System.Data.DbType.String, IIf(.dlyRemIdentityNo = "", DBNull.Value, .dlyRemIdentityNo), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@BenfAdd1", System.Data.DbType.String, IIf(.dlyBenfAdd1 = "", DBNull.Value, .dlyBenfAdd1), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@BenfAdd2", System.Data.DbType.String, IIf(.dlyBenfAdd2 = "", DBNull.Value, .dlyBenfAdd2), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@BenfAdd3", System.Data.DbType.String, IIf(.dlyBenfAdd3 = "", DBNull.Value, .dlyBenfAdd3), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@BenfCellPhoneNo", System.Data.DbType.String, IIf(.dlyBenfCellPhoneNo = "", DBNull.Value, .dlyBenfCellPhoneNo), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@BenfOccupation", System.Data.DbType.String, IIf(.dlyBenfOccupation = "", DBNull.Value, .dlyBenfOccupation), ParameterDirection.Input))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@BenfIdentityNo", System.Data.DbType.String, IIf(.dlyBenfIdentityNo = "", DBNull.Value, .dlyBenfIdentityNo), ParameterDirection.Input))

                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@poutErrMsg", System.Data.DbType.String, lstrErrMsg, ParameterDirection.Output))
                lobjCmd.Parameters.Add(GetDBParameter(lobjCmd, "@poutReturnInd", System.Data.DbType.Int16, lintReturnInd, ParameterDirection.InputOutput))

                ' Output parameters hold their values only after execution, so every read of an
                ' output follows this call.
                lobjCmd.ExecuteNonQuery()

                lngUser = lobjCmd.Parameters("@Auto").Value
                ' ScrollID and TDBatchNumber are written into pobjDB as soon as they are read,
                ' before dlyAuto is set.
                .dlyScrollID = lobjCmd.Parameters("@ScrollID").Value
                .dlyTDBatchNo = lobjCmd.Parameters("@TDBatchNumber").Value
                lstrErrMsg = lobjCmd.Parameters("@poutErrMsg").Value
                lintReturnInd = lobjCmd.Parameters("@poutReturnInd").Value

            End With
            ' dlyAuto is set only after every output has been read. If the call throws, dlyAuto
            ' keeps the 0 the caller set, and the caller's zero check then rejects the leg.
            pobjDB.dlyAuto = lngUser
            Proc_InsertDailyTrans_SP = True


        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "Proc_InsertDailyTrans_SP", gModuleName, True)
        Finally
            lobjCmd = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Posts a funds transfer. It writes the credit entry or the three inter-branch legs, then a
    ''' debit-account leg on this branch when a debit account is set. On any exception it rolls back
    ''' the open transaction and rethrows.
    ''' </summary>
    Public Function Proc_InsertTrans_SP_ForFIFundsTrf(ByRef pobjDB As dTransactions, Optional ByVal objdTrnNetClub As dTrnNetClub = Nothing) As Boolean

        Dim MyConn As DbConnection
        Dim objTrans As DbTransaction
        Dim BeginTrans As Boolean
        Dim Particulars As String
        Dim TrnAmount As Decimal
        Dim CurrencyAmount As Decimal
        Dim CurrencyCode As String
        Dim CurrencyRate As Decimal
        Dim VoucherTakenFrom As ModuleTypesEnum
        Dim CashTrnAuto As Long
        Dim VoucherType As VoucherTypesEnum
        Dim ChequeNo As Long
        Dim VoucherNumber As Integer
        Dim TrnType As Integer
        Dim CrDr As Integer
        Dim lintAuto As Long
        Dim lintScrollId As Long
        Dim lintTDBatchNumber As Long
        Dim lblnGLBranchTrans As Boolean
        Dim lintToBranch As Integer
        Dim lobjdBranchHOAccounts As dBranchHOAccounts
        Dim tellerglacentryreqd As Byte
        Dim glHOAcno As Double
        Dim glAcno As Double
        Dim glHoCrAcno As Double
        Dim glPtrCrAcno As Double
        Dim lintIBTGLAllowed As Integer
        Dim lstrBranchWiseAcno As String
        Dim rsBankParameters As DataTable
        Dim Acno As Double
        ' The cheque and value dates are held as Object, so the values the caller stored are
        ' copied back unchanged on the inter-branch party leg.
        Dim lobjChequeDate As Object
        Dim lobjValueDate As Object


        Try
            ' bankparameters must return a row. Rows(0) on an empty table throws, and the Catch
            ' wraps the exception.
            lstrBranchWiseAcno = "select workingdate ,isnull(tellerglacentryreqd,0) as tellerglacentryreqd from bankparameters"
            rsBankParameters = OpenDataTable(lstrBranchWiseAcno, "", True)
            ' The working date is kept as Object and assigned to the date fields and to the
            ' net-club record without conversion.
            Dim lobjWorkingDate As Object = rsBankParameters.Rows(0).Item("WorkingDate")
            tellerglacentryreqd = rsBankParameters.Rows(0).Item("tellerglacentryreqd")
            ' An FI-user transfer must name a debit account.
            If pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.FIUser And pobjDB.dblFundsTrfDebitAcno = 0 Then
                pobjDB.ErrorStr = "To Account No not set"
                Return False
            End If

            ' The credit account, pobjDB.Acno, is checked first, with the same branch and 9999
            ' rules as in Proc_InsertTrans_SPForFIUserMst.
            If pobjDB.BranchCode <> gBranchCode(pobjDB.Acno) Then
                lintToBranch = gBranchCode(pobjDB.Acno) : lblnGLBranchTrans = True
                If gBranchCode(pobjDB.Acno) = 9999 Then 'MEANS ACNO BRANCH CD 9999 IN PRIMARY CONDITION
                    lblnGLBranchTrans = False
                    lstrBranchWiseAcno = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & pobjDB.Acno
                    rsBankParameters = OpenDataTable(lstrBranchWiseAcno, "", True)
                    If rsBankParameters.Rows.Count > 0 Then
                        lintToBranch = IIf(IsDBNull(rsBankParameters.Rows(0).Item("OperatedByBranchCode")) = True, 0, rsBankParameters.Rows(0).Item("OperatedByBranchCode"))
                        ' This jump skips both the debit-account branch check and the HO lookup,
                        ' so the transfer posts locally.
                        If lintToBranch = 0 Or lintToBranch = pobjDB.BranchCode Then GoTo LBL_InsertTran
                        lintIBTGLAllowed = IIf(IsDBNull(rsBankParameters.Rows(0).Item("InterBranchAllowed")) = True, 0, rsBankParameters.Rows(0).Item("InterBranchAllowed"))
                        If lintIBTGLAllowed = 0 Then pobjDB.ErrorStr = "Inter Branch Allowed Flag is Not Set" : Return False

                        lblnGLBranchTrans = True
                    End If
                End If
            End If

            ' The module is read early because it decides whether the debit account is examined.
            VoucherTakenFrom = pobjDB.dlyVoucherTakenFrom
            ' The debit account is checked for another branch only when the credit account did not
            ' already make this an inter-branch transfer. If it does belong elsewhere, its branch
            ' becomes lintToBranch, and the same 9999 rule applies.
            If lblnGLBranchTrans = False And (VoucherTakenFrom = ModuleTypesEnum.FIUser Or VoucherTakenFrom = ModuleTypesEnum.CorporateNetClub Or VoucherTakenFrom = ModuleTypesEnum.NetBanking) And pobjDB.dblFundsTrfDebitAcno <> 0 Then
                Dim lngAcno As Double
                Dim lintBranchCode As Integer
                lngAcno = pobjDB.dblFundsTrfDebitAcno
                lintBranchCode = gBranchCode(lngAcno)
                If pobjDB.BranchCode <> lintBranchCode Then
                    lintToBranch = lintBranchCode : lblnGLBranchTrans = True
                    If lintBranchCode = 9999 Then 'MEANS ACNO BRANCH CD 9999 IN PRIMARY CONDITION
                        lblnGLBranchTrans = False
                        lstrBranchWiseAcno = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & lngAcno
                        rsBankParameters = OpenDataTable(lstrBranchWiseAcno, "", True)
                        If rsBankParameters.Rows.Count > 0 Then
                            lintToBranch = IIf(IsDBNull(rsBankParameters.Rows(0).Item("OperatedByBranchCode")) = True, 0, rsBankParameters.Rows(0).Item("OperatedByBranchCode"))
                            ' Here the jump skips only the HO lookup, because the debit check is
                            ' already under way.
                            If lintToBranch = 0 Or lintToBranch = pobjDB.BranchCode Then GoTo LBL_InsertTran
                            lintIBTGLAllowed = IIf(IsDBNull(rsBankParameters.Rows(0).Item("InterBranchAllowed")) = True, 0, rsBankParameters.Rows(0).Item("InterBranchAllowed"))
                            If lintIBTGLAllowed = 0 Then pobjDB.ErrorStr = "Inter Branch Allowed Flag is Not Set" : Return False

                            lblnGLBranchTrans = True
                        End If
                    End If

                End If
            End If

            ' Whichever account made this an inter-branch transfer, the HO lookup uses the
            ' lintToBranch that account set.
            If lblnGLBranchTrans = True Then
                lobjdBranchHOAccounts = New dBranchHOAccounts
                lobjdBranchHOAccounts.GetBranchHOAccountsForInterBranch(1, pobjDB.BranchCode, lintToBranch, pobjDB.CurrencyCode, glHOAcno, glAcno, glHoCrAcno, glPtrCrAcno, 0)
                lobjdBranchHOAccounts = Nothing
                ' Both HO accounts must be found. The error text is built the same way as in the
                ' FI-user method.
                If glHOAcno = 0 Or glAcno = 0 Then
                    If glHOAcno = 0 Then pobjDB.ErrorStr = "Transaction Branch HO Account is not set |"
                    If glAcno = 0 Then pobjDB.ErrorStr = pobjDB.ErrorStr & "Account Branch HO Account is not set |"
                    Return False
                End If
            End If


LBL_InsertTran:
            ' A batch number supplied by the caller is reused, so several transfers can share one
            ' batch. A new number is drawn only when none is set.
            If pobjDB.dlyTDBatchNo = 0 Then
                ' When the caller supplies a batch number, lintTDBatchNumber stays 0 until the
                ' main voucher's output replaces it.
                Dim objRunningNumbers As dRunningNumbers
                objRunningNumbers = New dRunningNumbers
                lintTDBatchNumber = objRunningNumbers.NextNumber(RunningNumbersEnum.TDBatchNumber)
                pobjDB.dlyTDBatchNo = lintTDBatchNumber
                objRunningNumbers = Nothing
            End If


            ' The working date overrides any TrnDate the caller set.
            pobjDB.TrnDate = lobjWorkingDate
            pobjDB.dlyTrnDate = lobjWorkingDate
            ' A cheque or value date that is not a valid date falls back to the working date, as
            ' in the FI-user method.
            If Not IsDate(pobjDB.dlyChequeDate) Then pobjDB.dlyChequeDate = lobjWorkingDate
            If Not IsDate(pobjDB.dlyValueDate) Then pobjDB.dlyValueDate = lobjWorkingDate

            MyConn = cnOpenSP()
            If MyConn.State <> ConnectionState.Open Then
                pobjDB.ErrorStr = "Error while opening connection"
                Return False
            End If
            ' The originals are copied after the connection opens but before any leg changes
            ' pobjDB. CrDr is the caller's code for the credit account, and it decides every leg's
            ' side.
            Acno = pobjDB.Acno
            CrDr = pobjDB.dlyCrDr
            VoucherType = pobjDB.dlyVoucherType
            VoucherTakenFrom = pobjDB.dlyVoucherTakenFrom
            TrnType = pobjDB.dlyTrnType
            TrnAmount = pobjDB.dlyTrnAmount
            CurrencyAmount = pobjDB.dlyCurrencyAmt
            CurrencyRate = pobjDB.dlyCurrencyRate
            CurrencyCode = pobjDB.dlyCurrencyCode
            Particulars = pobjDB.dlyParticulars
            lobjChequeDate = pobjDB.dlyChequeDate
            ChequeNo = pobjDB.dlyChequeNo
            VoucherNumber = pobjDB.dlyDepositNumber
            lobjValueDate = pobjDB.dlyValueDate
            ' The transaction is begun after the originals have been copied and the connection has
            ' been confirmed open.
            objTrans = MyConn.BeginTransaction
            BeginTrans = True

            ' The local path writes a single voucher on pobjDB.Acno, with dlyAcno set from it
            ' explicitly.
            If Not lblnGLBranchTrans Then

                pobjDB.dlyAcno = pobjDB.Acno
                pobjDB.dlyBranchCode = pobjDB.BranchCode
                pobjDB.dlyTrnDate = lobjWorkingDate
                ' CashierAuto is cleared on this leg and on the party, host and debit legs, and it
                ' is not restored afterwards.
                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                pobjDB.dlyTransactionCode = pobjDB.dlyBranchCode
                pobjDB.dlyFundsTrf = 0
                pobjDB.dlySystemGenerated = 0


                If Not Proc_InsertDailyTrans_SP(pobjDB, MyConn, objTrans) Then
                    objTrans.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Party A/c Voucher"
                    Return False
                End If
                If pobjDB.dlyAuto = 0 Then
                    objTrans.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Party A/c Voucher"
                    Return False
                End If
                CashTrnAuto = pobjDB.dlyAuto
                lintAuto = pobjDB.dlyAuto
                lintScrollId = pobjDB.dlyScrollID
                lintTDBatchNumber = pobjDB.dlyTDBatchNo
            End If
            If lblnGLBranchTrans = True Then

                'assign values for FI entering transactions 
                'from other branches for a/c 9999 belonging
                'intered branch account
                'common condition for all scroll

                pobjDB.dlyAuto = 0
                pobjDB.dlyBranchCode = lintToBranch
                pobjDB.dlyAcno = glAcno 'Account HO AcNo

                pobjDB.dlySystemGenerated = 1
                ' The value date here is the working date. The party leg restores the caller's
                ' value date from lobjValueDate.
                pobjDB.dlyValueDate = pobjDB.TrnDate
                pobjDB.dlyTrnType = TransactionTypeEnum.Transfer
                If CrDr < 4 Then
                    pobjDB.dlyCrDr = 6
                Else
                    pobjDB.dlyCrDr = 3
                End If
                pobjDB.dlyVoucherType = VoucherTypesEnum.Voucher
                pobjDB.dlyVoucherTakenFrom = VoucherTakenFrom
                pobjDB.dlyTransactionCode = pobjDB.BranchCode
                pobjDB.dlyChequeDate = pobjDB.dlyTrnDate
                pobjDB.dlyChequeNo = 0
                pobjDB.dlyDepositNumber = 0
                pobjDB.dlyStatus = 0
                pobjDB.dlyAuthorised = 1
                pobjDB.dlyFundsTrf = 1
                ' TrnProcessType 5 stays on pobjDB for the party and debit legs, which do not
                ' reset it.
                pobjDB.dlyTrnProcessType = 5
                If Not Proc_InsertDailyTrans_SP(pobjDB, MyConn, objTrans) Then
                    objTrans.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch HO A/c Voucher"
                    Return False
                End If
                If pobjDB.dlyAuto = 0 Then
                    objTrans.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch HO A/c Voucher"
                    Return False
                End If


                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                ' The party leg restores the caller's cheque date, cheque number, deposit number,
                ' voucher type and value date from the copies.
                pobjDB.dlyAcno = pobjDB.Acno
                pobjDB.dlyBranchCode = lintToBranch
                pobjDB.dlySystemGenerated = 0
                pobjDB.dlyChequeDate = lobjChequeDate
                pobjDB.dlyChequeNo = ChequeNo
                pobjDB.dlyDepositNumber = VoucherNumber
                pobjDB.dlyVoucherType = VoucherType
                pobjDB.dlyVoucherTakenFrom = VoucherTakenFrom
                pobjDB.dlyValueDate = lobjValueDate

                ' For an FI-user transfer, a positive caller TrnType is kept on the party and
                ' debit legs and the host leg uses Transfer. Otherwise the party and debit legs
                ' use Transfer and the host leg uses the caller's type. Example: FIUser with
                ' TrnType 1 gives party 1, host Transfer and debit 1.
                If pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.FIUser AndAlso TrnType > 0 Then
                    pobjDB.dlyTrnType = TrnType
                Else
                    pobjDB.dlyTrnType = TransactionTypeEnum.Transfer
                End If

                ' FundsTrf is 0 on the party and debit legs and 1 on the HO and host legs.
                pobjDB.dlyFundsTrf = 0
                ' Example with caller CrDr 1: the HO leg posts 6, this party leg posts 3, the host
                ' leg posts 1, and the debit-account leg posts 6.
                If CrDr < 4 Then
                    pobjDB.dlyCrDr = 3
                Else
                    pobjDB.dlyCrDr = 6
                End If


                If Not Proc_InsertDailyTrans_SP(pobjDB, MyConn, objTrans) Then
                    objTrans.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Party A/c Voucher"
                    Return False
                End If
                If pobjDB.dlyAuto = 0 Then
                    objTrans.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Party A/c Voucher"
                    Return False
                End If


                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                ' The host-branch leg books this branch's HO account under this branch, with the
                ' caller's CrDr and particulars.
                pobjDB.dlyAcno = glHOAcno
                pobjDB.dlyBranchCode = pobjDB.BranchCode
                pobjDB.dlyTrnDate = lobjWorkingDate

                pobjDB.dlyTransactionCode = pobjDB.BranchCode
                pobjDB.dlyVoucherType = VoucherTypesEnum.Voucher
                pobjDB.dlyVoucherTakenFrom = VoucherTakenFrom
                If pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.FIUser AndAlso TrnType > 0 Then
                    pobjDB.dlyTrnType = TransactionTypeEnum.Transfer
                Else
                    pobjDB.dlyTrnType = TrnType
                End If
                pobjDB.dlyParticulars = Particulars
                pobjDB.dlyCrDr = CrDr
                ' The cheque and value dates on the host leg use pobjDB.TrnDate, which was set to
                ' the working date before the connection opened.
                pobjDB.dlyChequeDate = pobjDB.TrnDate
                pobjDB.dlyValueDate = pobjDB.TrnDate
                pobjDB.dlyChequeNo = ChequeNo
                pobjDB.dlyDepositNumber = 0
                pobjDB.dlyFundsTrf = 1
                pobjDB.dlyTrnProcessType = 5
                If Not Proc_InsertDailyTrans_SP(pobjDB, MyConn, objTrans) Then
                    objTrans.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Host Branch A/c Voucher"
                    Return False
                End If
                If pobjDB.dlyAuto = 0 Then
                    objTrans.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Inter Branch Host Branch A/c Voucher"
                    Return False
                End If
                lintAuto = pobjDB.dlyAuto
                lintScrollId = pobjDB.dlyScrollID
                lintTDBatchNumber = pobjDB.dlyTDBatchNo

            End If


            ' The debit-account leg always posts on this branch, on the side opposite the main
            ' voucher, with the same batch number. Its Auto is returned in intCreditTrnno.
            If (VoucherTakenFrom = ModuleTypesEnum.FIUser Or VoucherTakenFrom = ModuleTypesEnum.CorporateNetClub Or VoucherTakenFrom = ModuleTypesEnum.NetBanking) And pobjDB.dblFundsTrfDebitAcno <> 0 Then

                ' The debit account comes from dblFundsTrfDebitAcno, and pobjDB.Acno is left
                ' unchanged.
                pobjDB.dlyAcno = pobjDB.dblFundsTrfDebitAcno
                pobjDB.dlyTrnDate = pobjDB.dlyTrnDate
                pobjDB.dlyBranchCode = pobjDB.BranchCode
                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                pobjDB.dlyTransactionCode = pobjDB.BranchCode

                ' Example: a caller CrDr of 1 posts 6 here, on the side opposite a local party
                ' voucher posted with 1.
                If CrDr < 4 Then
                    pobjDB.dlyCrDr = 6
                Else
                    pobjDB.dlyCrDr = 3
                End If

                pobjDB.dlyTrnAmount = pobjDB.dlyTrnAmount

                If pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.FIUser AndAlso TrnType > 0 Then
                    pobjDB.dlyTrnType = TrnType
                Else
                    pobjDB.dlyTrnType = TransactionTypeEnum.Transfer
                End If

                ' On both paths lintTDBatchNumber already holds the main voucher's returned batch,
                ' so this leg joins the same batch.
                pobjDB.dlyTDBatchNo = lintTDBatchNumber

                pobjDB.dlyFundsTrf = 0
                pobjDB.dlyChequeDate = pobjDB.dlyTrnDate
                pobjDB.dlyChequeNo = 0
                pobjDB.dlyDepositNumber = 0
                pobjDB.dlySystemGenerated = 1
                ' The amount is dlyTrnAmount, which no earlier leg of this method changes. The
                ' currency values come from the non-dly fields CurrencyAmount, CurrencyCode and
                ' CurrencyRate.
                pobjDB.dlyCurrencyAmt = pobjDB.CurrencyAmount
                pobjDB.dlyCurrencyCode = pobjDB.CurrencyCode
                pobjDB.dlyCurrencyRate = pobjDB.CurrencyRate


                pobjDB.dlyVoucherType = VoucherTypesEnum.Voucher 'Voucher type changes from 4 to 1 Dt 24 Dec 2006
                pobjDB.dlyVoucherTakenFrom = VoucherTakenFrom
                If Not Proc_InsertDailyTrans_SP(pobjDB, MyConn, objTrans) Then
                    objTrans.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Debit  Account A/c Entry"
                    Return False
                End If
                If pobjDB.dlyAuto = 0 Then
                    objTrans.Rollback()
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Error While Generating Debit Entry"
                    Return False
                End If
                pobjDB.intCreditTrnno = pobjDB.dlyAuto

            End If

            ' The main voucher's ids are restored, so the caller does not receive the ids of the
            ' debit-account leg.
            pobjDB.dlyAuto = lintAuto
            pobjDB.dlyScrollID = lintScrollId
            pobjDB.dlyTDBatchNo = lintTDBatchNumber


            ' As in the FI-user method, the net-club record joins the open transaction. No FI
            ' record is written for funds transfers.
            If VoucherTakenFrom = ModuleTypesEnum.CorporateNetClub Then
                objdTrnNetClub.TDBatchNumber = lintTDBatchNumber
                objdTrnNetClub.ScrollId = lintScrollId
                objdTrnNetClub.TrnDate = lobjWorkingDate
                objdTrnNetClub.EntryTime = Now
                ' dlyParticulars is still the caller's text, because only the host leg changes it
                ' and that leg restores it.
                objdTrnNetClub.Particulars = pobjDB.dlyParticulars
                objdTrnNetClub.InsertUpdate(MyConn, objTrans)
            End If
            objTrans.Commit()
            BeginTrans = False
            Return True

        Catch Excep As Exception
            ' Setting False does not reach the caller, because the exception is rethrown below.
            Proc_InsertTrans_SP_ForFIFundsTrf = False
            ' Rollback runs only while the transaction is still open. BeginTrans is cleared right
            ' after commit, so a failure after commit does not try to roll back.
            If BeginTrans AndAlso Not IsNothing(objTrans) Then objTrans.Rollback()
            Throw LANVOVEXError(Excep, "Proc_InsertTrans_SP_ForFIFundsTrf", gModuleName, True)
        Finally
            ' Dispose runs after a commit, after a rollback, or after an early return taken before
            ' BeginTransaction, when objTrans is still Nothing.
            If objTrans IsNot Nothing Then objTrans.Dispose()
            objTrans = Nothing
            If MyConn IsNot Nothing Then
                MyConn.Close()
                MyConn.Dispose()
            End If
            MyConn = Nothing
            rsBankParameters = Nothing
            lobjdBranchHOAccounts = Nothing

        End Try

    End Function

End Class
