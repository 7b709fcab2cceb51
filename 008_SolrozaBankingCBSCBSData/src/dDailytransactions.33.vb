' Posts one ATM card entry for an account as a set of ledger legs inside a single database
' transaction, adding inter-branch legs through HO accounts when the branch of the customer
' account or of the ATM account differs from the transacting branch. The method first reads
' bankparameters and may hand the whole job to an offline routine. Otherwise it fills the dly*
' fields of the shared pobjDB record once per leg and calls CreateATMOnlineTransThroughSP or
' CreateATMOfflineTransThroughSP to insert that leg. Values captured before the first leg are used
' to rebuild later legs and to restore the record's particulars, auto number, scroll id and batch
' number before commit. After commit an alert entry may be written, and a progress note is
' appended to pobjDB.ErrorStr on every exit.
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Configuration
Imports System.Web.HttpContext
Imports System.Data.Common
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports System.Reflection.Assembly
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Transactions

Partial Public Class dDailytransactions
    Inherits DataCommon

    ''' <summary>
    ''' Returns True once the legs are committed or the offline routine succeeds. It returns False
    ''' on a validation or posting failure, with the reason in pobjDB.ErrorStr, and rethrows
    ''' unexpected errors. pobjDB is both input and output: its dly* fields are overwritten leg by
    ''' leg, then left holding the saved values of the main leg.
    ''' </summary>
    Public Function CreateATMTransThroughSP(ByRef pobjDB As dTransactions, Optional ByVal pCardTrnAuto As Long = 0, Optional ByVal objdTrnFinInc As dTrnFinInc = Nothing) As Boolean
        Dim objConn As DbConnection
        Dim dbTransaction As DbTransaction
        Dim ldblAmount As Double
        Dim blnSucessfull As Boolean = False
        Dim bolTransObjOpen As Boolean
        Dim blnIsPreferredHOAccount, bolIsInterBranch As Boolean
        Dim bolIsOtherBranchHOAcc As Boolean, blnIsHOBranch As Boolean
        Dim ldblAcCurrentBalance As Double, ldblHOacno As Double
        Dim dblHOAcTranBranchCode, dblHOAcAcctBranchCode As Integer
        Dim ldblCurrentBalance As Double, ldtrnauto As Double
        Dim ldblAcnoHO As Double
        Dim ldblDailyId As Double, ldblCashierDailyid As Double
        Dim lngDailyId As Long, lngCardTrnAuto As Long
        Dim lint64TDBatchNo As Long, lintDailyAuto As Long
        Dim lstrParticulars, strsql, strIPAddress As String
        Dim ldblAccountBalance As Double, lstrMode As String
        Dim lint16CurrencyCode, lstrAlertParticulars As String
        Dim ldblOrigAmount As Decimal, ldblBranchAmount As Decimal
        Dim lint16crdr, lint16TrnMode As Integer, lint16TrnType As Integer
        Dim lint16AcType As Integer, lint16BranchCode As Integer
        Dim lint16TranBranchCode As Integer, lint16AcCrDr As Integer
        Dim ldblAcno As Double, lchrTtrnBatchCode As Long, lstrRptParticulars As String
        Dim lstrInstruNo, lstrInstruDate As String
        Dim lint16NoOfInstrument As Integer, lint16instrunature As Integer
        Dim lblnLocalMode As Boolean
        Dim lintAccountHOBranch As Integer
        Dim lngBatchNo As Long, lintBranchType As Integer
        Dim blnInterBranchAllowed As Integer
        Dim lobjBranchHOAcc As dBranchHOAccounts
        Dim lobjAccountBranchHOAcc As dBranchHOAccounts
        Dim ldtbContraAccDetails As DataTable, ldtbAcctDetails As DataTable
        Dim ldblPickatParBranch As Double, lint16VoucherTakenFrom As EnumClass.ModuleTypesEnum
        Dim lint16VoucherType As EnumClass.VoucherTypesEnum
        Dim lint16ModuleType As EnumClass.ModuleTypesEnum
        Dim lintTransOrderno, lintDepAcno, intBankNature As Integer
        Dim lintCRDRCode, lintChqNo As Long
        Dim lintDepositeNo As Integer
        Dim lintTrnAuto As Integer, lintDailyEntrynode As Integer
        Dim lintScrollId As Long, lintTDBatchNo As Long
        Dim bolSystemGenerated As Boolean
        Dim ldtbResult, AL As DataTable
        Dim strsql1 As String, blnCashTender As Boolean = False
        Dim ldtDefaultValueDate, ldtDefaultCharegVal As Object
        Dim strCurrency As String, ldblCurrencyAmount, ldblCurrencyRate As Double
        Dim strCurrencyCode, AlertBankShortName As String
        Dim lstrRepGenerate As String, ldblTrnAmount As Decimal
        Dim lint16trnProcessType, lintAuthorizeFlag As Integer, ldtDefaultTrnDate As Object
        Dim obj As dDayBegin, PLobj As dTransactions
        Dim blnATMDebitCreditVchrsfromOtherBranch As Boolean = False
        Dim ldtDefaultChequeDate As Object, lintBranchCode As Integer
        Dim ldTrnDate, ldDefaultValueDate, ldDefaultChequeDate As Date
        Dim dblOrigAmount As Double
        Dim strCurrDesc As String, lintInterBranchType As Integer
        Dim strMsg As String = "", strCrLf As String
        Dim lintNextnumber As Long, objdRunningNumbers As dRunningNumbers
        Dim blnOfflihOnlineDebitExcempted As Boolean = True
        Dim lintCardTransactionType As Integer
        Dim strImpCardNo, strImpCardArn As String
        Dim lstrAcctDesc As String, strImpManual As String, strCardSlipNo As String
        Dim strBinCardPrefixID As String
        Dim strBankShortNn As String
        Dim strConnString As String
        Dim strTrnNo As String, lchrCrDr As Char
        Dim lintTrnProcessType, lintInterNature As Integer, lintNature As Integer
        Dim intTransactionType As Integer
        Dim lstralert As String = ""
        Dim lstrLegNo As String
        Dim lintTranOrno As Integer, lstrMsell_Executive As String
        ' The pipe character separates the messages appended to ErrorStr, so they stay on one
        ' line.
        strCrLf = "|"
        Try
            ' Only the first row of bankparameters is read. It supplies the working date used for
            ' every leg, the bank nature that picks Contra or Transfer for customer legs, and the
            ' offline mode flag that is tested again later. An empty table makes Rows(0) throw,
            ' which ends in the Catch below.
            strsql = "select BankNature,workingdate,offlinemode from bankparameters"
            ldtbResult = OpenDataTable(strsql, "", True)
            ldtDefaultTrnDate = ldtbResult.Rows(0).Item("WorkingDate")
            Dim IsdifferentBranch As Boolean = False
            intBankNature = Val(ldtbResult.Rows(0).Item("BankNature").ToString)
            ' The offline-mode checks here apply only to Oracle databases, and the later choices
            ' of posting routine by offline mode also require Oracle.
            If (Me.DBType = EnumClass.DataBaseTypeEnum.Oracle) Then
                ' With offline mode 2 the call is rejected when pobjDB.IsOfflineToOnline is 0. Any
                ' other value continues, and mode 2 then steers some legs to
                ' CreateATMOfflineTransThroughSP.
                If Val(ldtbResult.Rows(0).Item("offlinemode").ToString) = 2 And pobjDB.IsOfflineToOnline = 0 Then
                    pobjDB.ErrorStr = "Branch is in Maintainance mode"
                    Return False
                End If

                ' Mode 1 hands the whole entry to GenerateATMOfflineTransactions with the working
                ' date, and no connection or transaction is opened here. The locals copied first
                ' are what the alert step reads, because the jump to AlertEntry bypasses the later
                ' snapshot; lintTDBatchNo is still 0 on this path.
                If Val(ldtbResult.Rows(0).Item("offlinemode").ToString) = 1 Then
                    ' Branch is in offline mode,so inserting the record in offline tables
                    ldblAcno = pobjDB.Acno : lint16crdr = pobjDB.dlyCrDr
                    lint16VoucherType = pobjDB.dlyVoucherType : lint16VoucherTakenFrom = pobjDB.dlyVoucherTakenFrom
                    lint16TrnType = pobjDB.dlyTrnType
                    ldblTrnAmount = pobjDB.dlyTrnAmount
                    lchrTtrnBatchCode = pobjDB.dlyChequeNo
                    lstrParticulars = pobjDB.dlyParticulars
                    blnSucessfull = GenerateATMOfflineTransactions(pobjDB, ldtDefaultTrnDate)
                    If Not blnSucessfull Then
                        Return False
                    Else
                        ' On success every posting and commit step is skipped and only the alert
                        ' step runs.
                        GoTo AlertEntry
                    End If
                End If

            End If

            ' ATM modules need an ATM account when the entry is VirCR or Debit_Cr, because the
            ' legs below post against pobjDB.ATMAccountNumber. The message is appended to any
            ' existing ErrorStr text.
            If (pobjDB.dlyVoucherTakenFrom = EnumClass.ModuleTypesEnum.InterBranchATMCardsTrn Or pobjDB.dlyVoucherTakenFrom = EnumClass.ModuleTypesEnum.InterBankATMCardsTrn) And pobjDB.ATMAccountNumber = 0 And (pobjDB.CrDr = EnumClass.CrDrTypesEnum.VirCR Or pobjDB.CrDr = EnumClass.CrDrTypesEnum.Debit_Cr) Then
                pobjDB.ErrorStr += "ATM Account not set"
                Return False
            End If

            ' Compares the transacting branch with the branch gBranchCode gives for the customer
            ' account. For branch 9999 the account's glpl row decides instead.
            ' OperatedByBranchCode 0 (or null) or equal to the transacting branch means no
            ' inter-branch legs. Any other value needs InterBranchAllowed set and becomes the
            ' contra branch. If the join returns no row, IsdifferentBranch stays False and
            ' lint16BranchCode keeps 9999.
            If pobjDB.BranchCode <> gBranchCode(pobjDB.Acno) Then
                lint16BranchCode = gBranchCode(pobjDB.Acno)
                IsdifferentBranch = True
                If (gBranchCode(pobjDB.Acno) = 9999) Then
                    IsdifferentBranch = False
                    strsql = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & pobjDB.Acno
                    ldtbAcctDetails = OpenDataTable(strsql, "", True)
                    If ldtbAcctDetails.Rows.Count > 0 Then
                        ' A null OperatedByBranchCode counts as 0, which sends control to
                        ' skipHOAccounts.
                        lint16BranchCode = IIf(IsDBNull(ldtbAcctDetails.Rows(0).Item("OperatedByBranchCode")) = True, 0, ldtbAcctDetails.Rows(0).Item("OperatedByBranchCode"))
                        If lint16BranchCode = 0 OrElse lint16BranchCode = pobjDB.BranchCode Then
                            GoTo skipHOAccounts
                        Else
                            ' A null InterBranchAllowed counts as 0, and that fails the call.
                            blnInterBranchAllowed = IIf(IsDBNull(ldtbAcctDetails.Rows(0).Item("InterBranchAllowed")) = True, 0, ldtbAcctDetails.Rows(0).Item("InterBranchAllowed"))
                            If blnInterBranchAllowed = 0 Then
                                pobjDB.ErrorStr += "Inter Branch Allowed Flag is Not Set for Account : " & pobjDB.Acno.ToString
                                Return False
                            Else
                                IsdifferentBranch = True
                            End If
                        End If
                    End If
                End If
            End If
            ' When the customer account is local, the ATM account of an inter-branch or inter-bank
            ' ATM entry gets the same glpl check. This happens only when that account's branch is
            ' 9999; any other ATM account branch skips to skipHOAccounts and is handled by the
            ' second ATM check further down.
            If Not IsdifferentBranch And pobjDB.ATMAccountNumber <> 0 And (pobjDB.dlyVoucherTakenFrom = EnumClass.ModuleTypesEnum.InterBankATMCardsTrn Or pobjDB.dlyVoucherTakenFrom = EnumClass.ModuleTypesEnum.InterBranchATMCardsTrn) Then
                If gBranchCode(pobjDB.ATMAccountNumber) <> 9999 Then GoTo skipHOAccounts

                ' The glpl lookup uses the full ATM account number, while dblContraAcno holds the
                ' branch code derived from it.
                Dim dblContraAcno1 As Double = pobjDB.ATMAccountNumber
                Dim dblContraAcno As Integer
                dblContraAcno = gBranchCode(dblContraAcno1)
                ' The branch here is always 9999 because of the skip above, so this test fails
                ' only when the transacting branch is itself 9999.
                If pobjDB.BranchCode <> dblContraAcno Then
                    lint16BranchCode = dblContraAcno
                    IsdifferentBranch = True
                    If (dblContraAcno = 9999) Then
                        IsdifferentBranch = False
                        strsql = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & dblContraAcno1
                        ldtbAcctDetails = OpenDataTable(strsql, "", True)
                        If ldtbAcctDetails.Rows.Count > 0 Then
                            lint16BranchCode = IIf(IsDBNull(ldtbAcctDetails.Rows(0).Item("OperatedByBranchCode")) = True, 0, ldtbAcctDetails.Rows(0).Item("OperatedByBranchCode"))
                            If lint16BranchCode = 0 OrElse lint16BranchCode = pobjDB.BranchCode Then
                                GoTo skipHOAccounts
                            Else
                                blnInterBranchAllowed = IIf(IsDBNull(ldtbAcctDetails.Rows(0).Item("InterBranchAllowed")) = True, 0, ldtbAcctDetails.Rows(0).Item("InterBranchAllowed"))
                                If blnInterBranchAllowed = 0 Then
                                    pobjDB.ErrorStr += "Inter Branch Allowed Flag is Not Set for " & dblContraAcno1.ToString
                                    Return False
                                Else
                                    IsdifferentBranch = True
                                End If
                            End If
                        End If
                    End If

                End If
            End If
            ' HO account lookup for the customer-account case. IsAcnoOfHObranch on the customer
            ' account, together with the transacting branch's type, later decides which of the
            ' returned accounts each leg posts to.
            If IsdifferentBranch Then
                lobjBranchHOAcc = New dBranchHOAccounts
                bolIsOtherBranchHOAcc = lobjBranchHOAcc.IsAcnoOfHObranch(pobjDB.Acno)
                blnIsHOBranch = IIf(lobjBranchHOAcc.GetBranchType(pobjDB.BranchCode) = EnumClass.BranchTypeEnum.HeadOffice, True, False)
                'Retrieving HO Account
                lobjAccountBranchHOAcc = New dBranchHOAccounts
                ' The lookup runs from the transacting branch to lint16BranchCode in the record's
                ' currency, with mode 2 for InterBranchATMCardsTrn and 1 otherwise. The code then
                ' reads its last five arguments as results. ldblAcCurrentBalance, ldblHOacno,
                ' ldblCurrentBalance and ldblAcnoHO are used as account numbers, and
                ' dblHOAcAcctBranchCode as a branch code.
                If pobjDB.dlyVoucherTakenFrom = EnumClass.ModuleTypesEnum.InterBranchATMCardsTrn Then
                    ' This is done when customer of other branch has done ATM tran at home branch ATM
                    lobjAccountBranchHOAcc.GetBranchHOAccountsForInterBranch(2, pobjDB.BranchCode, lint16BranchCode, pobjDB.CurrencyCode, ldblAcCurrentBalance, ldblHOacno, ldblCurrentBalance, ldblAcnoHO, dblHOAcAcctBranchCode)
                Else
                    ' This is done when home branch customer has done ATM tran at other branch ATM
                    lobjAccountBranchHOAcc.GetBranchHOAccountsForInterBranch(1, pobjDB.BranchCode, lint16BranchCode, pobjDB.CurrencyCode, ldblAcCurrentBalance, ldblHOacno, ldblCurrentBalance, ldblAcnoHO, dblHOAcAcctBranchCode)
                End If
                lobjAccountBranchHOAcc = Nothing
                ' Both HO accounts must be found. The first message replaces ErrorStr and the
                ' second is appended, so with both missing ErrorStr carries both lines joined by
                ' the pipe.
                If ldblAcCurrentBalance = 0 Or ldblHOacno = 0 Then
                    If ldblAcCurrentBalance = 0 Then
                        pobjDB.ErrorStr = "Transaction Branch HO Account is not set " & strCrLf
                    End If
                    If ldblHOacno = 0 Then
                        pobjDB.ErrorStr += "Account Branch HO Account is not set " & strCrLf
                    End If
                    Return False
                End If
            End If
' Jumped to when the customer account needs no inter-branch legs; IsdifferentBranch is False on
' every such jump.
skipHOAccounts:
            ' A batch number is drawn from the TDBatchNumber running sequence only when the caller
            ' passed none. It is stored on pobjDB so that the legs below share it.
            If pobjDB.dlyTDBatchNo = 0 Then
                Dim objRunnumbers As New dRunningNumbers
                lngBatchNo = objRunnumbers.NextNumber(EnumClass.RunningNumbersEnum.TDBatchNumber)
                pobjDB.dlyTDBatchNo = lngBatchNo
                objRunnumbers = Nothing
            End If
            ' All legs are dated on the working date from bankparameters rather than the clock.
            ' Cheque and value dates fall back to it when the caller's values are not dates.
            pobjDB.TrnDate = ldtDefaultTrnDate
            pobjDB.dlyTrnDate = ldtDefaultTrnDate
            If Not IsDate(pobjDB.dlyChequeDate) Then
                pobjDB.dlyChequeDate = ldtDefaultTrnDate
            End If
            If Not IsDate(pobjDB.dlyValueDate) Then
                pobjDB.dlyValueDate = ldtDefaultTrnDate
            End If
            ' Any connection state other than Open returns False before a transaction is begun.
            objConn = cnOpenSP()
            If Not objConn.State = ConnectionState.Open Then
                pobjDB.ErrorStr = "Error while opening connection"
                Return False
            End If
            ' Snapshot of the caller's leg values. Each leg below overwrites pobjDB's dly* fields,
            ' and later legs and the restore steps read these copies, so they must be taken before
            ' the first posting.
            ldblAcno = pobjDB.Acno : lint16crdr = pobjDB.dlyCrDr
            lint16VoucherType = pobjDB.dlyVoucherType : lint16VoucherTakenFrom = pobjDB.dlyVoucherTakenFrom
            lint16TrnType = pobjDB.dlyTrnType
            ldblTrnAmount = pobjDB.dlyTrnAmount : ldblCurrencyAmount = pobjDB.dlyCurrencyAmt
            ldblCurrencyRate = pobjDB.dlyCurrencyRate
            strCurrencyCode = pobjDB.dlyCurrencyCode
            lstrParticulars = pobjDB.dlyParticulars
            ldtDefaultChequeDate = pobjDB.dlyChequeDate : lchrTtrnBatchCode = pobjDB.dlyChequeNo
            lint16NoOfInstrument = pobjDB.dlyDepositNumber
            ldtDefaultValueDate = pobjDB.dlyValueDate
            ' Every leg from here to the commit runs in this one transaction, and bolTransObjOpen
            ' tells the Catch whether a rollback is still due.
            dbTransaction = objConn.BeginTransaction
            bolTransObjOpen = True
            ' strMsg is overwritten at each milestone here, so Finally appends only the latest
            ' note to ErrorStr.
            strMsg = Now.ToString & " Begin Transaction (Online) Started " & strCrLf
            ' Same-branch case: one leg on the customer account at the transacting branch, with
            ' the caller's own entry code, type and amount. The ATM account number is appended to
            ' the particulars unless that account's branch is 9999, and the plain particulars are
            ' put back after posting.
            If Not IsdifferentBranch Then
                pobjDB.dlyAcno = pobjDB.Acno
                pobjDB.dlyBranchCode = pobjDB.BranchCode
                pobjDB.dlyTrnDate = ldtDefaultTrnDate
                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                pobjDB.dlyTransactionCode = pobjDB.dlyBranchCode
                pobjDB.dlyFundsTrf = 0
                If gBranchCode(pobjDB.ATMAccountNumber) <> 9999 Then
                    pobjDB.dlyParticulars = lstrParticulars & "-" & pobjDB.ATMAccountNumber.ToString
                End If
                ' With Oracle and offline mode 2 the leg goes through
                ' CreateATMOfflineTransThroughSP, otherwise through CreateATMOnlineTransThroughSP.
                ' A False result returns at once without commit, and Finally disposes the
                ' uncommitted transaction.
                If (Me.DBType = EnumClass.DataBaseTypeEnum.Oracle) And Val(ldtbResult.Rows(0).Item("offlinemode").ToString) = 2 Then
                    blnSucessfull = CreateATMOfflineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                    If Not blnSucessfull Then
                        Return False
                    End If
                Else
                    blnSucessfull = CreateATMOnlineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                    If Not blnSucessfull Then
                        Return False
                    End If
                End If
                ' Keeps the auto number, scroll id and batch number of the customer leg.
                ' CommitTransaction writes them back onto pobjDB, so the caller sees this leg's
                ' values rather than those of later legs.
                lintDailyAuto = pobjDB.dlyAuto : lintScrollId = pobjDB.dlyScrollID
                lintTDBatchNo = pobjDB.dlyTDBatchNo
                pobjDB.dlyParticulars = lstrParticulars
            End If
            ' Different-branch case: up to five legs. These are an HO leg on the account-branch
            ' side, the customer leg at the account's branch, an HO leg at the transacting branch
            ' and, when a distinct HO branch is involved, a pair of plug legs there.
            If IsdifferentBranch Then
                ''''''''''''''''''''''''''''''''''''''''''''''
                ' Insert the transaction into accounting trn
                ''''''''''''''''''''''''''''''''''''''''''''''
                pobjDB.dlyAuto = 0
                ' When the customer account belongs to an HO branch, this first leg posts to
                ' ldblCurrentBalance at dblHOAcAcctBranchCode; otherwise it posts to ldblHOacno at
                ' lint16BranchCode.
                If bolIsOtherBranchHOAcc Then
                    pobjDB.dlyBranchCode = dblHOAcAcctBranchCode
                    pobjDB.dlyAcno = ldblCurrentBalance
                Else
                    pobjDB.dlyBranchCode = lint16BranchCode
                    pobjDB.dlyAcno = ldblHOacno
                End If
                ' The account-side HO leg is system generated, authorised, marked as a funds
                ' transfer and posted as a BranchTrans contra voucher on the working date, with no
                ' cheque or deposit number.
                pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.Yes
                pobjDB.dlyValueDate = pobjDB.TrnDate
                pobjDB.dlyTrnType = EnumClass.TransactionTypeEnum.BranchTrans
                ' Entry codes below 4 and from 4 upward form the two sides, and this leg takes the
                ' side opposite to the customer leg posted next. For lint16crdr 2 this leg is
                ' Credit and the customer leg Debit; for 5 it is Debit and the customer leg
                ' Credit.
                If lint16crdr < 4 Then
                    pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Credit
                Else
                    pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Debit
                End If
                pobjDB.dlyVoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
                pobjDB.dlyVoucherTakenFrom = lint16VoucherTakenFrom
                pobjDB.dlyTransactionCode = pobjDB.BranchCode
                pobjDB.dlyChequeDate = pobjDB.dlyTrnDate
                pobjDB.dlyChequeNo = 0
                pobjDB.dlyDepositNumber = 0
                pobjDB.dlyStatus = EnumClass.StatusTypeEnum.Normal
                pobjDB.dlyAuthorised = EnumClass.YesNoEnum.Yes
                pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.Yes
                pobjDB.dlyTrnProcessType = EnumClass.TransProcessEnum.TransactionsCreatedByBatchProcess
                ' Account-side HO legs name the customer account in their particulars and the
                ' other legs name the ATM account. Either suffix is added only when the ATM
                ' account's branch is not 9999.
                If gBranchCode(pobjDB.ATMAccountNumber) <> 9999 Then
                    pobjDB.dlyParticulars = lstrParticulars & "-" & ldblAcno.ToString
                End If
                ' Only this first HO leg can go through the offline routine, followed by
                ' MarkUpdateOfflineTrn on the same connection and transaction. The remaining legs
                ' of this case always use the online routine.
                If (Me.DBType = EnumClass.DataBaseTypeEnum.Oracle) And Val(ldtbResult.Rows(0).Item("offlinemode").ToString) = 2 Then
                    blnSucessfull = CreateATMOfflineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                    If Not blnSucessfull Then
                        Return False
                    Else
                        Dim objDBegin As New dDayBegin
                        objDBegin.MarkUpdateOfflineTrn(pobjDB, objConn, dbTransaction)
                        objDBegin = Nothing
                    End If
                Else
                    blnSucessfull = CreateATMOnlineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                    If Not blnSucessfull Then
                        Return False
                    End If
                End If
                ' The customer leg is rebuilt from the snapshot at the account's branch: the
                ' caller's cheque number, deposit number, voucher type, value date and
                ' particulars, not system generated and not a funds transfer.
                pobjDB.dlyParticulars = lstrParticulars
                'Credit the transaction to the Tran Acc
                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                pobjDB.dlyAcno = pobjDB.Acno
                ' For a 9999 account, lint16BranchCode here is the OperatedByBranchCode read from
                ' glpl.
                pobjDB.dlyBranchCode = lint16BranchCode
                pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.No
                pobjDB.dlyChequeDate = ldtDefaultChequeDate
                pobjDB.dlyChequeNo = lchrTtrnBatchCode
                pobjDB.dlyDepositNumber = lint16NoOfInstrument
                pobjDB.dlyVoucherType = lint16VoucherType
                pobjDB.dlyVoucherTakenFrom = lint16VoucherTakenFrom
                pobjDB.dlyValueDate = ldtDefaultValueDate
                ' With MelvoNor bank nature, inter-branch ATM vouchers are posted as Contra; all
                ' other cases are posted as Transfer.
                If intBankNature = EnumClass.BankNatureEnum.MelvoNor AndAlso pobjDB.dlyVoucherTakenFrom = EnumClass.ModuleTypesEnum.InterBranchATMCardsTrn Then
                    ' CAD(CUG)
                    pobjDB.dlyTrnType = EnumClass.TransactionTypeEnum.Contra
                Else
                    pobjDB.dlyTrnType = EnumClass.TransactionTypeEnum.Transfer
                End If
                pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.No
                If gBranchCode(pobjDB.ATMAccountNumber) <> 9999 Then
                    pobjDB.dlyParticulars = lstrParticulars & "-" & pobjDB.ATMAccountNumber.ToString
                End If
                ' The customer leg is always a plain Debit or Credit, so a VirCR or Debit_Cr code
                ' from the caller is reduced to one of these by the below-4 test.
                If lint16crdr < 4 Then
                    pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Debit
                Else
                    pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Credit
                End If
                blnSucessfull = CreateATMOnlineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                If Not blnSucessfull Then
                    Return False
                End If
                ' Third leg, at the transacting branch with the caller's original entry code. It
                ' posts to ldblAcnoHO when the transacting branch is of HeadOffice type, to
                ' ldblHOacno when the customer account belongs to an HO branch, and to
                ' ldblAcCurrentBalance otherwise.
                pobjDB.dlyParticulars = lstrParticulars
                ' Now credit the account Accounting Trn
                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                If blnIsHOBranch Then
                    pobjDB.dlyAcno = ldblAcnoHO
                    pobjDB.dlyBranchCode = pobjDB.BranchCode
                ElseIf bolIsOtherBranchHOAcc Then 'Case of Acno of other Bank
                    pobjDB.dlyBranchCode = pobjDB.BranchCode
                    pobjDB.dlyAcno = ldblHOacno
                Else
                    pobjDB.dlyAcno = ldblAcCurrentBalance
                    pobjDB.dlyBranchCode = pobjDB.BranchCode
                End If
                pobjDB.dlyTrnDate = ldtDefaultTrnDate
                pobjDB.dlyTransactionCode = pobjDB.BranchCode
                pobjDB.dlyVoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
                pobjDB.dlyVoucherTakenFrom = lint16VoucherTakenFrom
                pobjDB.dlyTrnType = EnumClass.TransactionTypeEnum.BranchTrans
                pobjDB.dlyParticulars = lstrParticulars
                pobjDB.dlyCrDr = lint16crdr
                pobjDB.dlyChequeDate = pobjDB.TrnDate
                pobjDB.dlyValueDate = pobjDB.TrnDate
                pobjDB.dlyChequeNo = lchrTtrnBatchCode
                pobjDB.dlyDepositNumber = 0
                pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.Yes
                pobjDB.dlyTrnProcessType = EnumClass.TransProcessEnum.TransactionsCreatedByBatchProcess
                pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.Yes
                If gBranchCode(pobjDB.ATMAccountNumber) <> 9999 Then
                    pobjDB.dlyParticulars = lstrParticulars & "-" & pobjDB.ATMAccountNumber.ToString
                End If
                blnSucessfull = CreateATMOnlineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                If Not blnSucessfull Then
                    Return False
                End If
                pobjDB.dlyParticulars = lstrParticulars
                ' Saves this leg's auto number, scroll id and batch number as the values restored
                ' before commit; the plug legs below do not replace them.
                lintDailyAuto = pobjDB.dlyAuto : lintScrollId = pobjDB.dlyScrollID
                lintTDBatchNo = pobjDB.dlyTDBatchNo
                ' The plug pair at dblHOAcAcctBranchCode is posted only when both HO accounts and
                ' that branch are positive and the two accounts differ. With ldblCurrentBalance
                ' 101, ldblAcnoHO 202 and branch 5 both legs are posted, while equal accounts or
                ' any zero skip them. The first leg is Credit for codes below 4 and Debit
                ' otherwise; the second repeats the caller's code.
                If ldblCurrentBalance > 0 And ldblAcnoHO > 0 And dblHOAcAcctBranchCode > 0 And ldblAcnoHO <> ldblCurrentBalance Then
                    pobjDB.dlyAuto = 0
                    pobjDB.dlyBranchCode = dblHOAcAcctBranchCode
                    pobjDB.dlyAcno = ldblCurrentBalance
                    pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.Yes
                    pobjDB.dlyValueDate = pobjDB.TrnDate
                    pobjDB.dlyTrnType = EnumClass.TransactionTypeEnum.BranchTrans
                    If lint16crdr < 4 Then
                        pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Credit
                    Else
                        pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Debit
                    End If
                    pobjDB.dlyVoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
                    pobjDB.dlyVoucherTakenFrom = lint16VoucherTakenFrom
                    pobjDB.dlyTransactionCode = pobjDB.BranchCode
                    pobjDB.dlyChequeDate = pobjDB.dlyTrnDate
                    pobjDB.dlyChequeNo = 0
                    pobjDB.dlyDepositNumber = 0
                    pobjDB.dlyStatus = EnumClass.StatusTypeEnum.Normal
                    pobjDB.dlyAuthorised = EnumClass.YesNoEnum.Yes
                    pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.Yes
                    pobjDB.dlyTrnProcessType = EnumClass.TransProcessEnum.TransactionsCreatedByBatchProcess
                    pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.Yes
                    If gBranchCode(pobjDB.ATMAccountNumber) <> 9999 Then
                        pobjDB.dlyParticulars = lstrParticulars & "-" & ldblAcno.ToString
                    End If
                    blnSucessfull = CreateATMOnlineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                    If Not blnSucessfull Then
                        Return False
                    End If
                    pobjDB.dlyParticulars = lstrParticulars
                    pobjDB.dlyAuto = 0
                    pobjDB.dlyBranchCode = dblHOAcAcctBranchCode
                    pobjDB.dlyAcno = ldblAcnoHO
                    pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.Yes
                    pobjDB.dlyValueDate = pobjDB.TrnDate
                    pobjDB.dlyTrnType = EnumClass.TransactionTypeEnum.BranchTrans
                    pobjDB.dlyCrDr = lint16crdr
                    pobjDB.dlyVoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
                    pobjDB.dlyVoucherTakenFrom = lint16VoucherTakenFrom
                    pobjDB.dlyTransactionCode = pobjDB.BranchCode
                    pobjDB.dlyChequeDate = pobjDB.dlyTrnDate
                    pobjDB.dlyChequeNo = 0
                    pobjDB.dlyDepositNumber = 0
                    pobjDB.dlyStatus = EnumClass.StatusTypeEnum.Normal
                    pobjDB.dlyAuthorised = EnumClass.YesNoEnum.Yes
                    pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.Yes
                    pobjDB.dlyTrnProcessType = EnumClass.TransProcessEnum.TransactionsCreatedByBatchProcess
                    pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.Yes
                    If gBranchCode(pobjDB.ATMAccountNumber) <> 9999 Then
                        pobjDB.dlyParticulars = lstrParticulars & "-" & pobjDB.ATMAccountNumber.ToString
                    End If
                    blnSucessfull = CreateATMOnlineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                    If Not blnSucessfull Then
                        Return False
                    End If
                    pobjDB.dlyParticulars = lstrParticulars
                End If
            End If

            ' Second ATM check, for an inter-branch or inter-bank ATM entry whose ATM account
            ' branch is not 9999. When that branch differs from the transacting branch, the ATM
            ' account is settled through HO accounts; a matching branch jumps to skipcontra for a
            ' single local leg. Unless it returns False or takes that jump, this block always ends
            ' at CommitTransaction, so the skipcontra leg is not posted as well.
            If (lint16VoucherTakenFrom = EnumClass.ModuleTypesEnum.InterBranchATMCardsTrn Or lint16VoucherTakenFrom = EnumClass.ModuleTypesEnum.InterBankATMCardsTrn) _
                And pobjDB.ATMAccountNumber <> 0 And gBranchCode(pobjDB.ATMAccountNumber) <> 9999 Then
                If pobjDB.BranchCode <> gBranchCode(pobjDB.ATMAccountNumber) Then
                    lint16BranchCode = gBranchCode(pobjDB.ATMAccountNumber)
                    IsdifferentBranch = True
                    If (gBranchCode(pobjDB.ATMAccountNumber) = 9999) Then
                        IsdifferentBranch = False
                        strsql = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & pobjDB.Acno
                        ldtbAcctDetails = OpenDataTable(strsql, "", True)
                        If ldtbAcctDetails.Rows.Count > 0 Then
                            lint16BranchCode = IIf(IsDBNull(ldtbAcctDetails.Rows(0).Item("OperatedByBranchCode")) = True, 0, ldtbAcctDetails.Rows(0).Item("OperatedByBranchCode"))
                            If lint16BranchCode = 0 OrElse lint16BranchCode = pobjDB.BranchCode Then
                                GoTo skipcontra1
                            Else
                                blnInterBranchAllowed = IIf(IsDBNull(ldtbAcctDetails.Rows(0).Item("InterBranchAllowed")) = True, 0, ldtbAcctDetails.Rows(0).Item("InterBranchAllowed"))
                                If blnInterBranchAllowed = 0 Then
                                    pobjDB.ErrorStr = "Inter Branch Allowed Flag is Not Set For:" & pobjDB.ATMAccountNumber.ToString
                                    Return False
                                Else
                                    IsdifferentBranch = True
                                End If
                            End If
                        End If
                    End If
                Else
                    IsdifferentBranch = False
                    GoTo skipcontra
                End If
                ' HO accounts are looked up again toward the ATM account's branch and overwrite
                ' the results of the customer-account lookup. IsAcnoOfHObranch is now asked about
                ' the ATM account.
                If IsdifferentBranch Then

                    lobjBranchHOAcc = New dBranchHOAccounts
                    bolIsOtherBranchHOAcc = lobjBranchHOAcc.IsAcnoOfHObranch(pobjDB.ATMAccountNumber)
                    blnIsHOBranch = IIf(lobjBranchHOAcc.GetBranchType(pobjDB.BranchCode) = EnumClass.BranchTypeEnum.HeadOffice, True, False)
                    'Retrieving HO Account
                    lobjAccountBranchHOAcc = New dBranchHOAccounts
                    If pobjDB.dlyVoucherTakenFrom = EnumClass.ModuleTypesEnum.InterBranchATMCardsTrn Then
                        ' This is done when customer of other branch has done ATM tran at home branch ATM
                        lobjAccountBranchHOAcc.GetBranchHOAccountsForInterBranch(2, pobjDB.BranchCode, lint16BranchCode, pobjDB.CurrencyCode, ldblAcCurrentBalance, ldblHOacno, ldblCurrentBalance, ldblAcnoHO, dblHOAcAcctBranchCode)
                    Else
                        ' This is done when home branch customer has done ATM tran at other branch ATM
                        lobjAccountBranchHOAcc.GetBranchHOAccountsForInterBranch(1, pobjDB.BranchCode, lint16BranchCode, pobjDB.CurrencyCode, ldblAcCurrentBalance, ldblHOacno, ldblCurrentBalance, ldblAcnoHO, dblHOAcAcctBranchCode)
                    End If
                    lobjAccountBranchHOAcc = Nothing
                    If ldblAcCurrentBalance = 0 Or ldblHOacno = 0 Then
                        If ldblAcCurrentBalance = 0 Then
                            pobjDB.ErrorStr = "Transaction Branch HO Account is not set " & strCrLf
                        End If
                        If ldblHOacno = 0 Then
                            pobjDB.ErrorStr += "Account Branch HO Account is not set " & strCrLf
                        End If
                        Return False
                    End If
                End If
' When IsdifferentBranch is False here, nothing is posted and control goes on to
' CommitTransaction.
skipcontra1:
                ' Up to seven legs are posted here. They are an HO leg on the ATM-branch side, the
                ' ATM account leg at its own branch, an optional charge pair, an HO leg at the
                ' transacting branch, and the plug pair.
                If IsdifferentBranch Then
                    pobjDB.dlyAuto = 0
                    If bolIsOtherBranchHOAcc Then
                        pobjDB.dlyBranchCode = dblHOAcAcctBranchCode
                        pobjDB.dlyAcno = ldblCurrentBalance
                    Else
                        pobjDB.dlyBranchCode = lint16BranchCode
                        pobjDB.dlyAcno = ldblHOacno
                    End If
                    pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.Yes
                    pobjDB.dlyValueDate = pobjDB.TrnDate
                    pobjDB.dlyTrnType = EnumClass.TransactionTypeEnum.BranchTrans
                    ' Codes below 4 make this HO leg Debit with the customer account in the
                    ' particulars; other codes make it Credit with the ATM account number. For
                    ' lint16crdr 1 the particulars end in a hyphen and the customer account.
                    If lint16crdr < 4 Then
                        pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Debit
                        pobjDB.dlyParticulars = lstrParticulars & "-" & CStr(ldblAcno)
                    Else
                        pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Credit
                        pobjDB.dlyParticulars = lstrParticulars & "-" & CStr(pobjDB.ATMAccountNumber)
                    End If
                    pobjDB.dlyVoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
                    pobjDB.dlyVoucherTakenFrom = lint16VoucherTakenFrom
                    pobjDB.dlyTransactionCode = pobjDB.BranchCode
                    pobjDB.dlyChequeDate = pobjDB.dlyTrnDate
                    pobjDB.dlyChequeNo = 0
                    pobjDB.dlyDepositNumber = 0
                    pobjDB.dlyStatus = EnumClass.StatusTypeEnum.Normal
                    pobjDB.dlyAuthorised = EnumClass.YesNoEnum.Yes
                    pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.Yes
                    pobjDB.dlyTrnProcessType = EnumClass.TransProcessEnum.TransactionsCreatedByBatchProcess
                    If (Me.DBType = EnumClass.DataBaseTypeEnum.Oracle) And Val(ldtbResult.Rows(0).Item("offlinemode").ToString) = 2 Then
                        blnSucessfull = CreateATMOfflineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                        If Not blnSucessfull Then
                            Return False
                        Else
                            Dim objDBegin As New dDayBegin
                            objDBegin.MarkUpdateOfflineTrn(pobjDB, objConn, dbTransaction)
                            objDBegin = Nothing
                        End If
                    Else
                        blnSucessfull = CreateATMOnlineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                        If Not blnSucessfull Then
                            Return False
                        End If
                    End If
                    ' Credit the ATM Branch's account
                    pobjDB.CashierAuto = 0
                    ' The ATM account leg posts at the ATM account's own branch, on the side
                    ' opposite this block's first HO leg, and its particulars always name the
                    ' customer account.
                    pobjDB.dlyAuto = 0
                    pobjDB.dlyAcno = pobjDB.ATMAccountNumber
                    pobjDB.dlyBranchCode = gBranchCode(pobjDB.ATMAccountNumber)
                    pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.No
                    pobjDB.dlyChequeDate = ldtDefaultChequeDate
                    pobjDB.dlyChequeNo = lchrTtrnBatchCode
                    pobjDB.dlyDepositNumber = lint16NoOfInstrument
                    pobjDB.dlyVoucherType = lint16VoucherType
                    pobjDB.dlyVoucherTakenFrom = lint16VoucherTakenFrom
                    pobjDB.dlyValueDate = ldtDefaultValueDate
                    If intBankNature = EnumClass.BankNatureEnum.MelvoNor AndAlso pobjDB.dlyVoucherTakenFrom = EnumClass.ModuleTypesEnum.InterBranchATMCardsTrn Then
                        ' CAD(CUG)
                        pobjDB.dlyTrnType = EnumClass.TransactionTypeEnum.Contra
                    Else
                        pobjDB.dlyTrnType = EnumClass.TransactionTypeEnum.Transfer
                    End If
                    pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.No
                    If lint16crdr < 4 Then
                        pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Credit
                        pobjDB.dlyParticulars = lstrParticulars & "-" & CStr(ldblAcno)
                    Else
                        pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Debit
                        pobjDB.dlyParticulars = lstrParticulars & "-" & CStr(ldblAcno)
                    End If
                    pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.Yes
                    blnSucessfull = CreateATMOnlineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                    If Not blnSucessfull Then
                        Return False
                    End If

                    ' Transaction Creation for Charges generated in ATM
                    If (pobjDB.dlyVoucherTakenFrom = EnumClass.ModuleTypesEnum.InterBranchATMCardsTrn _
                        And pobjDB.ATM_PL_Amount <> 0 And pobjDB.ATM_PL_Account_Number <> 0) Then
                        ''' Inserting Charge bala of the customer account.
                        pobjDB.dlyAcno = ldblAcno
                        ' Charge pair for inter-branch ATM entries with a nonzero ATM_PL_Amount
                        ' and ATM_PL_Account_Number. It posts the customer account at its own
                        ' branch with the caller's code, then the ATM_PL account. Both go through
                        ' CreateATMOfflineTransThroughSP whatever the offline mode, and both reuse
                        ' the scroll id and batch number saved from the earlier customer-side
                        ' posting.
                        pobjDB.dlyBranchCode = gBranchCode(ldblAcno)
                        pobjDB.dlyTrnDate = ldtDefaultTrnDate
                        pobjDB.CashierAuto = 0
                        pobjDB.dlyAuto = 0
                        pobjDB.dlyTransactionCode = pobjDB.dlyBranchCode
                        pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.No
                        pobjDB.dlyCrDr = lint16crdr
                        pobjDB.dlyTrnAmount = pobjDB.ATM_PL_Amount
                        pobjDB.dlyScrollID = lintScrollId
                        pobjDB.dlyTDBatchNo = lintTDBatchNo
                        pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.No
                        pobjDB.dlyChequeDate = pobjDB.dlyTrnDate
                        pobjDB.dlyParticulars = pobjDB.ATM_PL_Particulars
                        blnSucessfull = CreateATMOfflineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                        If Not blnSucessfull Then
                            Return False
                        End If
                        ''' Debit or Credit Pick at Par branch account
                        pobjDB.dlyAcno = pobjDB.ATM_PL_Account_Number
                        pobjDB.dlyTrnDate = ldtDefaultTrnDate
                        pobjDB.CashierAuto = 0
                        pobjDB.dlyAuto = 0
                        ' dlyBranchCode is not reset, so the ATM_PL leg keeps the customer
                        ' account's branch from the previous leg and also uses it as the
                        ' transaction code.
                        pobjDB.dlyTransactionCode = pobjDB.dlyBranchCode
                        pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.No
                        ' lint16crdr 2 gives 6, and lint16crdr 5 gives 3.
                        pobjDB.dlyCrDr = IIf(lint16crdr < 4, 6, 3)
                        pobjDB.dlyTrnAmount = pobjDB.ATM_PL_Amount
                        pobjDB.dlyScrollID = lintScrollId
                        pobjDB.dlyTDBatchNo = lintTDBatchNo
                        pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.No
                        pobjDB.dlyChequeDate = pobjDB.dlyTrnDate
                        pobjDB.dlyParticulars = pobjDB.ATM_PL_Particulars & " Customer A/c: " & ldblAcno.ToString
                        blnSucessfull = CreateATMOfflineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                        If Not blnSucessfull Then
                            Return False
                        End If
                        ' The main amount is put back so that the HO legs that follow post the
                        ' original amount rather than the charge.
                        pobjDB.dlyTrnAmount = ldblTrnAmount
                    End If
                    ' Now credit The bank's account
                    pobjDB.CashierAuto = 0
                    ' HO leg at the transacting branch, chosen as in the customer-account case,
                    ' except that IsAcnoOfHObranch now refers to the ATM account. Codes below 4
                    ' make it Credit with the ATM account in the particulars.
                    pobjDB.dlyAuto = 0
                    If blnIsHOBranch Then
                        pobjDB.dlyAcno = ldblAcnoHO
                        pobjDB.dlyBranchCode = pobjDB.BranchCode
                    ElseIf bolIsOtherBranchHOAcc Then
                        pobjDB.dlyBranchCode = pobjDB.BranchCode
                        pobjDB.dlyAcno = ldblHOacno
                    Else
                        pobjDB.dlyAcno = ldblAcCurrentBalance
                        pobjDB.dlyBranchCode = pobjDB.BranchCode
                    End If
                    pobjDB.dlyTrnDate = ldtDefaultTrnDate
                    pobjDB.dlyTransactionCode = pobjDB.BranchCode
                    pobjDB.dlyVoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
                    pobjDB.dlyVoucherTakenFrom = lint16VoucherTakenFrom
                    pobjDB.dlyTrnType = EnumClass.TransactionTypeEnum.BranchTrans
                    pobjDB.dlyParticulars = lstrParticulars
                    If lint16crdr < 4 Then
                        pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Credit
                        pobjDB.dlyParticulars = lstrParticulars & "-" & CStr(pobjDB.ATMAccountNumber)
                    Else
                        pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Debit
                        pobjDB.dlyParticulars = lstrParticulars & "-" & CStr(ldblAcno)
                    End If
                    pobjDB.dlyChequeDate = pobjDB.TrnDate
                    pobjDB.dlyValueDate = pobjDB.TrnDate
                    pobjDB.dlyChequeNo = lchrTtrnBatchCode
                    pobjDB.dlyDepositNumber = 0
                    pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.Yes
                    pobjDB.dlyTrnProcessType = EnumClass.TransProcessEnum.TransactionsCreatedByBatchProcess
                    pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.Yes
                    blnSucessfull = CreateATMOnlineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                    If Not blnSucessfull Then
                        Return False
                    End If
                    pobjDB.dlyParticulars = lstrParticulars
                    ' These saved values replace those kept from the customer-side posting and are
                    ' what CommitTransaction restores.
                    lintDailyAuto = pobjDB.dlyAuto : lintScrollId = pobjDB.dlyScrollID
                    lintTDBatchNo = pobjDB.dlyTDBatchNo
                    ' Now Plug the account of the transacting branch and the ATM branch if
                    ' the ATM branch is not the same as the bank account branch.
                    If ldblCurrentBalance > 0 And ldblAcnoHO > 0 And dblHOAcAcctBranchCode > 0 And ldblAcnoHO <> ldblCurrentBalance Then
                        pobjDB.dlyAuto = 0
                        pobjDB.dlyBranchCode = dblHOAcAcctBranchCode
                        pobjDB.dlyAcno = ldblCurrentBalance
                        pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.Yes
                        pobjDB.dlyValueDate = pobjDB.TrnDate
                        pobjDB.dlyTrnType = EnumClass.TransactionTypeEnum.BranchTrans
                        ' Same plug pair as for the customer account, with both sides set
                        ' explicitly: codes below 4 give Debit then Credit, and other codes give
                        ' Credit then Debit.
                        If lint16crdr < 4 Then
                            pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Debit
                            pobjDB.dlyParticulars = lstrParticulars & "-" & CStr(ldblAcno)
                        Else
                            pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Credit
                            pobjDB.dlyParticulars = lstrParticulars & "-" & CStr(pobjDB.ATMAccountNumber)
                        End If
                        pobjDB.dlyVoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
                        pobjDB.dlyVoucherTakenFrom = lint16VoucherTakenFrom
                        pobjDB.dlyTransactionCode = pobjDB.BranchCode
                        pobjDB.dlyChequeDate = pobjDB.dlyTrnDate
                        pobjDB.dlyChequeNo = 0
                        pobjDB.dlyDepositNumber = 0
                        pobjDB.dlyStatus = EnumClass.StatusTypeEnum.Normal
                        pobjDB.dlyAuthorised = EnumClass.YesNoEnum.Yes
                        pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.Yes
                        pobjDB.dlyTrnProcessType = EnumClass.TransProcessEnum.TransactionsCreatedByBatchProcess
                        pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.Yes
                        blnSucessfull = CreateATMOnlineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                        If Not blnSucessfull Then
                            Return False
                        End If
                        pobjDB.dlyParticulars = lstrParticulars
                        pobjDB.dlyAuto = 0
                        pobjDB.dlyBranchCode = dblHOAcAcctBranchCode
                        pobjDB.dlyAcno = ldblAcnoHO
                        pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.Yes
                        pobjDB.dlyValueDate = pobjDB.TrnDate
                        pobjDB.dlyTrnType = EnumClass.TransactionTypeEnum.BranchTrans
                        If lint16crdr < 4 Then
                            pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Credit
                            pobjDB.dlyParticulars = lstrParticulars & "-" & CStr(pobjDB.ATMAccountNumber)
                        Else
                            pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Debit
                            pobjDB.dlyParticulars = lstrParticulars & "-" & CStr(ldblAcno)
                        End If
                        pobjDB.dlyVoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
                        pobjDB.dlyVoucherTakenFrom = lint16VoucherTakenFrom
                        pobjDB.dlyTransactionCode = pobjDB.BranchCode
                        pobjDB.dlyChequeDate = pobjDB.dlyTrnDate
                        pobjDB.dlyChequeNo = 0
                        pobjDB.dlyDepositNumber = 0
                        pobjDB.dlyStatus = EnumClass.StatusTypeEnum.Normal
                        pobjDB.dlyAuthorised = EnumClass.YesNoEnum.Yes
                        pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.Yes
                        pobjDB.dlyTrnProcessType = EnumClass.TransProcessEnum.TransactionsCreatedByBatchProcess
                        pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.Yes
                        blnSucessfull = CreateATMOnlineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                        If Not blnSucessfull Then
                            Return False
                        End If
                        pobjDB.dlyParticulars = lstrParticulars
                    End If
                End If
                ' Leaving here keeps the single-leg ATM posting below from running for this entry.
                GoTo CommitTransaction
            End If
            ' For Skipping Contra Voucher passing if ATM Branch == ATM account Branch
skipcontra:
            ' Reached when the ATM account shares the transacting branch, or when the second ATM
            ' check was not entered, for example for an ATM account whose branch is 9999. One leg
            ' is posted on the ATM account at the transacting branch with the reverse of the
            ' caller's code.
            If (lint16VoucherTakenFrom = EnumClass.ModuleTypesEnum.InterBranchATMCardsTrn Or lint16VoucherTakenFrom = EnumClass.ModuleTypesEnum.InterBankATMCardsTrn) _
            And pobjDB.ATMAccountNumber <> 0 Then
                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                pobjDB.dlyAcno = pobjDB.ATMAccountNumber
                pobjDB.dlyTrnDate = pobjDB.dlyTrnDate
                pobjDB.dlyBranchCode = pobjDB.BranchCode
                pobjDB.dlyTransactionCode = pobjDB.BranchCode
                pobjDB.dlyTrnType = lint16TrnType
                ' VirCR and Debit_Cr swap, and Debit and Credit swap. Any other code leaves
                ' dlyCrDr as the previous leg set it.
                If lint16crdr = EnumClass.CrDrTypesEnum.VirCR Then
                    pobjDB.dlyCrDr = EnumClass.CrDrTypesEnum.Debit_Cr
                ElseIf lint16crdr = EnumClass.TransactionNatureEnum.Debit Then
                    pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Credit
                ElseIf lint16crdr = EnumClass.CrDrTypesEnum.Debit_Cr Then
                    pobjDB.dlyCrDr = EnumClass.CrDrTypesEnum.VirCR
                ElseIf lint16crdr = EnumClass.TransactionNatureEnum.Credit Then
                    pobjDB.dlyCrDr = EnumClass.TransactionNatureEnum.Debit
                End If
                pobjDB.dlyTrnAmount = pobjDB.dlyTrnAmount
                ' The caller's code is tested against 3 and 6. Those codes keep the saved scroll
                ' id and the caller's transaction type; any other code posts with transaction type
                ' 1 and scroll id 0.
                If (lint16crdr = 3 Or lint16crdr = 6) Then
                    pobjDB.dlyScrollID = lintScrollId
                Else
                    pobjDB.dlyTrnType = 1
                    pobjDB.dlyScrollID = 0
                End If
                pobjDB.dlyTDBatchNo = lintTDBatchNo
                pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.No
                pobjDB.dlyChequeDate = pobjDB.dlyTrnDate
                pobjDB.dlyChequeNo = 0
                pobjDB.dlyDepositNumber = 0
                pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.Yes
                ' Currency amount, code and rate come from the record's header fields, not from
                ' the snapshot of the dly* fields.
                pobjDB.dlyCurrencyAmt = pobjDB.CurrencyAmount
                pobjDB.dlyCurrencyCode = pobjDB.CurrencyCode
                pobjDB.dlyCurrencyRate = pobjDB.CurrencyRate
                pobjDB.dlyVoucherType = EnumClass.VoucherTypesEnum.ContraVoucher
                pobjDB.dlyVoucherTakenFrom = lint16VoucherTakenFrom
                pobjDB.dlyValueDate = ldtDefaultValueDate
                ' For account 1001, particulars "ATM CASH Withdrawal at X" become "ATM CASH With.
                ' For A/C:1001 at X", while text without that phrase gets "-1001" appended.
                If pobjDB.dlyParticulars.Contains("ATM CASH Withdrawal") Then
                    pobjDB.dlyParticulars = Replace(pobjDB.dlyParticulars, "ATM CASH Withdrawal", "ATM CASH With. For A/C:" & CStr(ldblAcno))
                Else
                    pobjDB.dlyParticulars += "-" & ldblAcno.ToString
                End If

                pobjDB.dlySystemGenerated = EnumClass.YesNoEnum.Yes
                blnSucessfull = CreateATMOnlineTransThroughSP(pobjDB, objConn, dbTransaction, strMsg)
                If Not blnSucessfull Then
                    Return False
                End If
                ' Records the dlyAuto left by this ATM-account posting on the record for the
                ' caller.
                pobjDB.intCreditTrnno = pobjDB.dlyAuto
                If (pobjDB.dlyVoucherTakenFrom = EnumClass.ModuleTypesEnum.InterBranchATMCardsTrn _
                    And pobjDB.ATM_PL_Amount <> 0 And pobjDB.ATM_PL_Account_Number <> 0) Then
                    ''' Inserting Charge bala of the customer account.
                    pobjDB.dlyAcno = ldblAcno
                    ' Here the customer charge fields are set at the transacting branch, and
                    ' CreateATMOnlineChargesVouchers then posts the charge vouchers, receiving the
                    ' bank nature and the open-transaction flag.
                    pobjDB.dlyBranchCode = pobjDB.BranchCode
                    pobjDB.dlyTrnDate = ldtDefaultTrnDate
                    pobjDB.CashierAuto = 0
                    pobjDB.dlyAuto = 0
                    pobjDB.dlyTransactionCode = pobjDB.dlyBranchCode
                    pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.No
                    pobjDB.dlyCrDr = lint16crdr
                    pobjDB.dlyTrnAmount = pobjDB.ATM_PL_Amount
                    pobjDB.dlyScrollID = lintScrollId
                    pobjDB.dlyTDBatchNo = lintTDBatchNo
                    pobjDB.dlyFundsTrf = EnumClass.YesNoEnum.No
                    pobjDB.dlyChequeDate = pobjDB.dlyTrnDate
                    pobjDB.dlyParticulars = pobjDB.ATM_PL_Particulars

                    'Pick at Par Zero Entry for contra parter for inter bank transaction.
                    blnSucessfull = CreateATMOnlineChargesVouchers(pobjDB, objConn, dbTransaction, bolTransObjOpen, strMsg, intBankNature)
                    ' A failed charge posting rolls back here if the transaction is still marked
                    ' open, then leaves the Try through Exit Try. The commit is therefore skipped,
                    ' Finally runs, and the method returns False.
                    If Not blnSucessfull Then
                        If bolTransObjOpen Then
                            Try
                                dbTransaction.Rollback()
                            Catch ex As Exception
                            Finally
                                bolTransObjOpen = False
                            End Try
                        End If
                        Exit Try
                    End If
                End If
            End If
' All successful online paths meet here. The saved auto number, scroll id and batch number of the
' main leg are written back before commit, so pobjDB reports them to the caller.
CommitTransaction:
            pobjDB.dlyAuto = lintDailyAuto
            pobjDB.dlyScrollID = lintScrollId
            pobjDB.dlyTDBatchNo = lintTDBatchNo
            strMsg = Now.ToString & " Begin Transaction (Online) Before Commit " & strCrLf
            ' Once Commit succeeds bolTransObjOpen is cleared, so a later exception is rethrown
            ' without any rollback attempt.
            dbTransaction.Commit()
            bolTransObjOpen = False
            blnSucessfull = True
            strMsg = Now.ToString & " Begin Transaction (Online) After Commit " & strCrLf
            ' A failure to close the connection after commit is only recorded in strMsg and does
            ' not change the True result.
            Try
                objConn.Close()
            Catch ex As Exception
                strMsg = Now.ToString & " Connection Close Error:" & ex.ToString & strCrLf
            End Try
' Also the target of the offline mode 1 path, which arrives here with no connection or
' transaction.
AlertEntry:
            ' No alert is written for offline mode 2 with IsOfflineToOnline 1. Otherwise an alert
            ' needs several conditions: process type TransactionsCreatedByBatchProcess (which the
            ' HO legs set on pobjDB), a module other than Transfer or Transfer with a code above
            ' 3, gAccountType above 2 for the customer account, and a transaction type below 26.
            If Val(ldtbResult.Rows(0).Item("offlinemode").ToString) = 2 And pobjDB.IsOfflineToOnline = 1 Then
            ElseIf pobjDB.dlyTrnProcessType = EnumClass.TransProcessEnum.TransactionsCreatedByBatchProcess AndAlso (pobjDB.dlyVoucherTakenFrom <> EnumClass.ModuleTypesEnum.Transfer Or (pobjDB.dlyVoucherTakenFrom = EnumClass.ModuleTypesEnum.Transfer And lint16crdr > 3)) AndAlso gAccountType(ldblAcno) > 2 AndAlso lint16TrnType < 26 Then
                ldTrnDate = Now
                ' Prefers the AlertBankShortName setting when it is present and non-empty,
                ' otherwise BankShortName. A non-blank result gets a leading hyphen, so "ABC"
                ' becomes "-ABC", and a missing or blank one becomes empty.
                If Not IsNothing(ConfigurationManager.AppSettings("AlertBankShortName")) AndAlso ConfigurationManager.AppSettings("AlertBankShortName").ToString.Length > 0 Then
                    AlertBankShortName = ConfigurationManager.AppSettings("AlertBankShortName")
                Else
                    AlertBankShortName = ConfigurationManager.AppSettings("BankShortName")
                End If
                If AlertBankShortName IsNot Nothing AndAlso AlertBankShortName.Trim.Length > 0 Then
                    AlertBankShortName = "-" & AlertBankShortName
                Else
                    AlertBankShortName = ""
                End If
                Try
                    ' The alert receives the snapshot values together with pobjDB's restored auto
                    ' and batch numbers and the offline mode as a Short. Its failures are appended
                    ' to ErrorStr and do not change the result.
                    MarkEntryInAlertPoolNewPara(ldblAcno, pobjDB.DepositNumber, ldblTrnAmount, lint16crdr, pobjDB.TrnDate, pobjDB.dlyEntryNode, pobjDB.dlyOperator, lint16VoucherType, lintTDBatchNo, lint16TrnType, lint16VoucherTakenFrom, lchrTtrnBatchCode, lstrParticulars, pobjDB.ATM_CardNo, pobjDB.ATM_ID, pobjDB.ATM_Location, "", pobjDB.dlyAuto, pobjDB.dlyTDBatchNo, CShort(Val(ldtbResult.Rows(0).Item("offlinemode").ToString)))
                Catch ex As Exception
                    pobjDB.ErrorStr += " Error Generated in Alert Pool: Captured: Step - 47 " & ex.ToString
                End Try
            End If
        Catch ex As Exception
            ' A rollback runs only when a transaction is open and uncommitted, and a rollback
            ' failure is added to ErrorStr. The original error is rethrown through LANVOVEXError, so
            ' callers get an exception rather than False.
            blnSucessfull = False
            If bolTransObjOpen Then
                Try
                    dbTransaction.Rollback()
                Catch ex1 As Exception
                    pobjDB.ErrorStr += " Rollback of Trans OBJ failed Step - 48" & ex1.ToString
                End Try
            End If
            Throw LANVOVEXError(ex, "CreateATMTransThroughSP", g_modName, True)
        Finally
            ' Runs on every exit, including each early Return False. The latest strMsg is appended
            ' to ErrorStr after a pipe, so even a successful call leaves a note there. Then an
            ' open connection is closed and disposed, and the transaction object is disposed.
            pobjDB.ErrorStr += strCrLf & strMsg
            strMsg = ""
            If Not IsNothing(objConn) AndAlso objConn.State = ConnectionState.Open Then
                objConn.Close() : objConn.Dispose()
            End If
            If Not dbTransaction Is Nothing Then dbTransaction.Dispose()
            dbTransaction = Nothing
            objConn = Nothing
            ldtbAcctDetails = Nothing
            ldtbResult = Nothing
            lobjAccountBranchHOAcc = Nothing
            lobjBranchHOAcc = Nothing

        End Try
        Return blnSucessfull
    End Function


End Class
