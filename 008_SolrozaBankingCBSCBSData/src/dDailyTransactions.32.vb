' Posts ATM vouchers to the daily transactions through stored-procedure wrappers. It builds each
' voucher by rewriting the dly* fields of one shared dTransactions object, then calling
' CreateATMOfflineTransThroughSP or CreateATMOnlineTransThroughSP. Because the object is reused,
' every voucher must reset the fields that an earlier voucher changed. Values such as the customer
' account, the original CrDr code, the narration, the scroll ID and the batch number are copied
' into locals before the object is overwritten. The offline path opens, commits and closes its own
' connection and transaction. The online charges path works inside a connection and transaction
' that its caller passes in.
Option Strict On
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data
Imports System.Data.Common
Imports System.Transactions
Partial Public Class dDailytransactions
    Inherits DataCommon

    ''' <summary>
    ''' Offline path: one database transaction that posts the customer voucher, then optionally a
    ''' mirrored voucher on ATMAccountNumber, then optionally a customer/GL pair for ATM_PL_Amount.
    ''' It returns True only after Commit. A False result from any posting leaves through Exit Try
    ''' before the commit, and Finally then closes the connection.
    ''' </summary>
    Private Function GenerateATMOfflineTransactions(ByRef pobjDB As dTransactions, ByVal vrWorkingDate As Date) As Boolean
        Dim BeginTrnObject As DbTransaction
        Dim blnBeginTrnsSt As Boolean
        Dim cnSP As DbConnection
        Dim blnSts As Boolean = False
        Dim intCrDr As Integer
        Dim intVoucherTakenFrom As ModuleTypesEnum
        Dim intVoucherType As VoucherTypesEnum
        ' SBT keeps only the latest progress note, because each stage overwrites it; Finally
        ' appends it to ErrorStr after the sBR separator.
        Dim SBT As String = ""
        Dim sBR As String = "|"
        Dim intTransCode As Integer
        Dim dblCustAcno As Double
        Dim lngTDBatchNo As Long
        Dim dbBr As dBranchHOAccounts
        Dim dbBrObjHo As dBranchHOAccounts
        Dim dtWorkingDtlsLoc As DataTable
        Dim dtAccMod As DataTable
        Try
            blnSts = False
            ' A TD batch number is drawn only when none is set, so every voucher posted by this
            ' call shares one batch number.
            If pobjDB.dlyTDBatchNo = 0 Then
                Dim lobjRun As New dRunningNumbers
                lngTDBatchNo = CLng(lobjRun.NextNumber(RunningNumbersEnum.TDBatchNumber))
                pobjDB.dlyTDBatchNo = CInt(lngTDBatchNo)
                lobjRun = Nothing
            End If
            ' TrnDate and dlyTrnDate are both forced to the working date, whatever the caller set.
            pobjDB.TrnDate = vrWorkingDate
            pobjDB.dlyTrnDate = vrWorkingDate
            ' A cheque or value date that IsDate rejects defaults to the working date, so the
            ' CDate conversions further on have a usable value.
            If IsDate(pobjDB.dlyChequeDate) = False Then
                pobjDB.dlyChequeDate = vrWorkingDate
            End If
            If IsDate(pobjDB.dlyValueDate) = False Then
                pobjDB.dlyValueDate = vrWorkingDate
            End If

            ' A connection that is not Open ends the method with False and an error text, before
            ' any transaction exists.
            cnSP = cnOpenSP()
            If cnSP.State <> ConnectionState.Open Then
                pobjDB.ErrorStr = "Error while opening database connection"
                blnSts = False
                Exit Try
            End If
            ' blnBeginTrnsSt records that a transaction is live, so the Catch block rolls back
            ' only a transaction that was actually started.
            BeginTrnObject = CType(cnSP.BeginTransaction, DbTransaction)
            blnBeginTrnsSt = True
            SBT = Now.ToString & " Begin Transaction (offline) Started " & sBR

            ' Customer voucher: posted on the main Acno at the transaction branch, with auto IDs
            ' cleared so that the procedure assigns new ones.
            With pobjDB
                .dlyAcno = .Acno
                .dlyBranchCode = CShort(.BranchCode)
                .dlyTrnDate = vrWorkingDate
                .CashierAuto = 0
                .dlyAuto = 0
                .dlyTransactionCode = .dlyBranchCode
                .dlyFundsTrf = 0
            End With

            ' The cnSP/BeginTrnObject pair passed here is shared by every later posting, so all
            ' the vouchers commit or roll back together.
            If CreateATMOfflineTransThroughSP(pobjDB, cnSP, BeginTrnObject, SBT) = False Then
                blnSts = False
                Exit Try
            End If
            ' These values are captured after the first posting, so later vouchers can still use
            ' the customer account and the original CrDr code once the dly fields are overwritten.
            dblCustAcno = pobjDB.Acno
            intCrDr = pobjDB.dlyCrDr
            intVoucherType = pobjDB.dlyVoucherType
            intVoucherTakenFrom = pobjDB.dlyVoucherTakenFrom
            intTransCode = pobjDB.dlyTrnType
            Dim decAmount As Decimal
            Dim decCurrAmount As Decimal
            Dim decCurRate As Decimal
            Dim sCurrencyCode As String
            Dim sNarration As String
            Dim ChequeDate As Object
            Dim lChequeNo As Long
            Dim intDepositNo As Integer
            Dim ValueDate As Object
            Dim lngscrollid As Long
            Dim lngAuto As Long
            decAmount = pobjDB.dlyTrnAmount
            decCurrAmount = pobjDB.dlyCurrencyAmt
            decCurRate = pobjDB.dlyCurrencyRate
            sCurrencyCode = pobjDB.dlyCurrencyCode
            sNarration = pobjDB.dlyParticulars
            ChequeDate = pobjDB.dlyChequeDate
            lChequeNo = pobjDB.dlyChequeNo
            intDepositNo = pobjDB.dlyDepositNumber
            ValueDate = pobjDB.dlyValueDate

            lngAuto = pobjDB.dlyAuto
            lngscrollid = pobjDB.dlyScrollID
            lngTDBatchNo = pobjDB.dlyTDBatchNo
            'If TD Customer Case
            'This part of code is Called from Site So passing the TD Account number,Alloting new Batch number
            'instead using the same dlyBatchNumber
            '*********************************************************************************************
            If pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.ATM And pobjDB.ATMAccountNumber <> 0 Then
                ' Mirror voucher on ATMAccountNumber, only for ATM-sourced entries that carry that
                ' account.
                pobjDB.dlyAcno = pobjDB.ATMAccountNumber
                pobjDB.dlyBranchCode = CShort(pobjDB.BranchCode)
                pobjDB.dlyTrnDate = vrWorkingDate
                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                pobjDB.dlyTransactionCode = pobjDB.dlyBranchCode
                pobjDB.dlyFundsTrf = 0
                ' intCrDr is re-read here, before the flip below, so it still holds the customer
                ' side and the scroll-ID test and the PL block use the unflipped code.
                intCrDr = pobjDB.dlyCrDr
                ' CrDr is mapped to the opposite side: 1→4, 3→6, 4→1, 6→3; any other code is left
                ' unchanged.
                With pobjDB
                    'dlyCrDr complimentary vouchers
                    If .dlyCrDr = 1 Then
                        .dlyCrDr = 4 'Dr 
                    ElseIf .dlyCrDr = 3 Then
                        .dlyCrDr = 6 'Cr 
                    ElseIf .dlyCrDr = 4 Then
                        .dlyCrDr = 1 'Contra Cr to Dr
                    ElseIf .dlyCrDr = 6 Then
                        .dlyCrDr = 3
                    End If
                    .dlyTrnAmount = .dlyTrnAmount
                    'ScrollID Of Cust A/c --
                    If intCrDr = 3 Or intCrDr = 6 Then
                        ' When the customer code was 3 or 6, the mirror voucher keeps the
                        ' customer's scroll ID.
                        .dlyScrollID = CInt(lngscrollid)
                    Else
                        ' For any other customer code the mirror voucher is re-typed 1, and its
                        ' scroll ID is cleared to 0.
                        .dlyTrnType = 1
                        .dlyScrollID = 0
                    End If
                    .dlyTDBatchNo = CInt(lngTDBatchNo)
                    .dlyFundsTrf = 0
                    .dlyChequeDate = .dlyTrnDate
                    ' The narration is tagged with the customer account; for example "ATM WDL" and
                    ' account 1001 give "ATM WDL-1001".
                    .dlyParticulars = .dlyParticulars & "-" & dblCustAcno
                End With
                ' A False result skips the PL block and the commit.
                If CreateATMOfflineTransThroughSP(pobjDB, cnSP, BeginTrnObject, SBT) = False Then
                    blnSts = False
                    Exit Try
                End If
            End If
            'In Case of TD A/cs Interest Voucher Generation 2nd Nov 2010
            'The Interest Account is Passed through pobjDB.ATM_PL_Account_Number
            'here a Complimentary voucher is generating For Customer & PL Account
            If pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.ATM And pobjDB.ATM_PL_Amount <> 0 And pobjDB.ATM_PL_Account_Number <> 0 Then
                ' PL pair, only when both ATM_PL_Amount and ATM_PL_Account_Number are non-zero:
                ' first the customer account with the original CrDr code and the PL amount.
                pobjDB.dlyAcno = CDbl(dblCustAcno)
                pobjDB.dlyBranchCode = CShort(pobjDB.BranchCode)
                pobjDB.dlyTrnDate = vrWorkingDate
                pobjDB.CashierAuto = 0
                pobjDB.dlyAuto = 0
                pobjDB.dlyTransactionCode = pobjDB.dlyBranchCode
                pobjDB.dlyFundsTrf = 0
                ' intCrDr is the customer code captured before the mirror flip, so this voucher
                ' takes the customer's original side.
                pobjDB.dlyCrDr = CShort(intCrDr)
                pobjDB.dlyTrnAmount = pobjDB.ATM_PL_Amount
                pobjDB.dlyCurrencyAmt = pobjDB.ATM_PL_Amount
                pobjDB.dlyScrollID = CInt(lngscrollid)
                pobjDB.dlyTDBatchNo = CInt(lngTDBatchNo)
                pobjDB.dlyFundsTrf = 0
                pobjDB.dlyChequeDate = pobjDB.dlyTrnDate
                pobjDB.dlyParticulars = pobjDB.ATM_PL_Particulars
                If CreateATMOfflineTransThroughSP(pobjDB, cnSP, BeginTrnObject, SBT) = False Then
                    blnSts = False
                    Exit Try
                End If

                'Complimentary for GL
                With pobjDB
                    ' Second half of the pair: the PL account, with the PL amount and the customer
                    ' account appended to the PL narration.
                    .dlyAcno = .ATM_PL_Account_Number
                    .dlyTrnDate = vrWorkingDate
                    .CashierAuto = 0
                    .dlyAuto = 0
                    .dlyTransactionCode = .dlyBranchCode
                    .dlyFundsTrf = 0
                    ' The GL takes the opposite side: customer codes 1 or 3 (below 4) give 6, and
                    ' 4 or 6 give 3.
                    .dlyCrDr = CShort(IIf(intCrDr < 4, 6, 3))
                    .dlyTrnAmount = .ATM_PL_Amount
                    .dlyCurrencyAmt = .ATM_PL_Amount
                    .dlyScrollID = CInt(lngscrollid)
                    .dlyTDBatchNo = CInt(lngTDBatchNo)
                    .dlyFundsTrf = 0
                    .dlyChequeDate = .dlyTrnDate
                    .dlyParticulars = .ATM_PL_Particulars & " Customer A/c: " & dblCustAcno.ToString
                End With
                If CreateATMOfflineTransThroughSP(pobjDB, cnSP, BeginTrnObject, SBT) = False Then
                    blnSts = False
                    Exit Try
                End If

            End If
            ' Commit is reached only when every posting above returned True; the flag is then
            ' cleared, so Catch does not try a rollback.
            SBT = Now.ToString & " Begin Transaction (offline) Before Commit " & sBR
            BeginTrnObject.Commit()
            blnBeginTrnsSt = False
            blnSts = True
        Catch ex As Exception

            ' Any exception rolls back the live transaction; a rollback failure is only appended
            ' to ErrorStr, and the original exception is still wrapped and rethrown.
            blnSts = False
            If blnBeginTrnsSt Then
                Try
                    BeginTrnObject.Rollback()
                Catch ex2 As Exception
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Rollback of Trans OBJ failed Step - 48" & ex2.ToString
                End Try
            End If
            Throw LANVOVEXError(ex, "GenerateATMOfflineTransactions", g_modName, True)
        Finally
            ' This runs on success, on False and on exception: it appends the last progress note
            ' to ErrorStr and releases the connection and the transaction.
            pobjDB.ErrorStr = pobjDB.ErrorStr & sBR & SBT
            SBT = ""
            If IsNothing(cnSP) = False AndAlso cnSP.State = ConnectionState.Open Then
                cnSP.Close()
                cnSP.Dispose()
            End If
            If BeginTrnObject IsNot Nothing Then
                BeginTrnObject.Dispose()
            End If
            BeginTrnObject = Nothing
            cnSP = Nothing
            dtWorkingDtlsLoc = Nothing
            dtAccMod = Nothing
            dbBrObjHo = Nothing
            dbBr = Nothing
        End Try
        ' Reached only without an exception, so the result is True after Commit and False
        ' otherwise.
        Return blnSts
    End Function

    ''' <summary>
    ''' Online charges path: it posts vouchers for ATM_PL_Amount inside the caller's connection and
    ''' transaction, and never commits itself. It first decides whether the entry is inter-branch
    ''' from branch codes and GL settings, then posts either one customer voucher or a set of
    ''' HO-account vouchers, and finally a PL-account voucher. A False return leaves the transaction
    ''' open for the caller.
    ''' </summary>
    Private Function CreateATMOnlineChargesVouchers(ByRef pobjDB As dTransactions, ByRef cnSP As DbConnection, ByRef BeginTrnObject As DbTransaction, ByRef blnBeginTrnsSt As Boolean, ByVal sLogMessage As String, ByVal intBankNature As BankNatureEnum) As Boolean
        Dim blnSts As Boolean = False
        Dim blnInterBranchTransfer, blnHOAcnoFlag, blnHOBranch As Boolean
        Dim dblTransBranchHo, dblAcnoBranchHO, dblGlAcno, dblActualGl As Double

        Dim intTrnBrCode As Integer
        Dim intInterBranchAllowed As Integer
        Dim decAmount As Decimal
        Dim decCurrAmount As Decimal
        Dim decCurRate As Decimal
        Dim sCurrencyCode As String
        Dim sNarration As String
        Dim ChequeDate As Object
        Dim lChequeNo As Long
        Dim intDepositNo As Integer
        Dim ValueDate As Object
        Dim TransDate As Object
        Dim lngscrollid, lngBatchNumber As Long
        Dim dblCustAcno As Double
        Dim intCrDr As Integer
        Dim intTransCode As Integer
        Dim intVoucherType As VoucherTypesEnum
        Dim intVoucherTakenFrom As ModuleTypesEnum
        Dim SBT As String = ""
        Dim sBR As String = "|"
        Dim strSql As String
        Dim dblAcBytrnMD, dblAcBytrnInter As Decimal
        Dim intAcByBrCode As Integer
        Dim dbBr As dBranchHOAccounts
        Dim dbBrObjHo As dBranchHOAccounts
        Dim dtAccMod As DataTable
        Try
            blnSts = False

            '*******************************************************************************************************************************************
            dblAcBytrnMD = pobjDB.CurrencyAmount
            ' The caller's CurrencyAmount and Amount are saved here, and Finally writes them back
            ' in every outcome.
            dblAcBytrnInter = pobjDB.Amount
            ' An account whose branch code differs from the transaction branch is treated as
            ' inter-branch, and its own branch becomes intAcByBrCode.
            If pobjDB.BranchCode <> gBranchCode(pobjDB.Acno) Then
                intAcByBrCode = CInt(gBranchCode(pobjDB.Acno))
                blnInterBranchTransfer = True
                ' An account with branch code 9999 is not treated as inter-branch by default; its
                ' glpl row decides.
                If gBranchCode(pobjDB.Acno) = 9999 Then
                    blnInterBranchTransfer = False
                    strSql = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & CStr(pobjDB.Acno)
                    ' The account number is concatenated into the SQL. When no glpl row exists,
                    ' blnInterBranchTransfer stays False and control falls through to the
                    ' PL-account check.
                    dtAccMod = OpenDataTable(strSql, "", True)
                    If dtAccMod.Rows.Count > 0 Then
                        ' A null OperatedByBranchCode reads as 0.
                        intAcByBrCode = CInt(IIf(IsDBNull(dtAccMod.Rows(0)("OperatedByBranchCode")) = True, 0, dtAccMod.Rows(0)("OperatedByBranchCode")))
                        ' When no operating branch is set (0), or it is the transaction branch,
                        ' the PL check and the HO lookup are skipped and the non-inter-branch
                        ' postings run.
                        If intAcByBrCode = 0 OrElse intAcByBrCode = pobjDB.BranchCode Then
                            'Go Ahead Vouchers Generation
                            GoTo GoAheadVouchers
                        Else
                            ' When another branch operates the account, the entry is inter-branch
                            ' only if InterBranchAllowed is non-zero; a null value reads as 0 and
                            ' stops the method with False.
                            intInterBranchAllowed = CInt(IIf(IsDBNull(dtAccMod.Rows(0)("InterBranchAllowed")) = True, 0, dtAccMod.Rows(0)("InterBranchAllowed")))
                            If intInterBranchAllowed = 0 Then
                                pobjDB.ErrorStr &= "Inter Branch Allowed Flag is Not Set for Account : " & pobjDB.Acno.ToString
                                blnSts = False
                                Exit Try
                            End If
                            blnInterBranchTransfer = True
                        End If
                    End If
                End If
            End If

            ' The PL account is examined only when the customer check did not already mark the
            ' entry inter-branch, and only when its branch code is 9999.
            If blnInterBranchTransfer = False And pobjDB.ATM_PL_Account_Number <> 0 Then
                If gBranchCode(pobjDB.ATM_PL_Account_Number) = 9999 Then
                    intAcByBrCode = CInt(gBranchCode(pobjDB.ATM_PL_Account_Number))
                    ' intAcByBrCode is 9999 at this point, so the inner test is always true; the
                    ' inter-branch flag is reset and the glpl row of the PL account decides, with
                    ' the same rules as for the customer account.
                    If pobjDB.BranchCode <> intAcByBrCode Then
                        intAcByBrCode = CInt(gBranchCode(pobjDB.ATM_PL_Account_Number))
                        blnInterBranchTransfer = True
                        If intAcByBrCode = 9999 Then
                            blnInterBranchTransfer = False
                            strSql = "select a.currencycode,g.* from accounts a,glpl g where a.acno=g.acno and a.acno=" & CStr(pobjDB.ATM_PL_Account_Number)
                            dtAccMod = OpenDataTable(strSql, "", True)
                            If dtAccMod.Rows.Count > 0 Then
                                intAcByBrCode = CInt(IIf(IsDBNull(dtAccMod.Rows(0)("OperatedByBranchCode")) = True, 0, dtAccMod.Rows(0)("OperatedByBranchCode")))
                                If intAcByBrCode = 0 OrElse intAcByBrCode = pobjDB.BranchCode Then
                                    'Go Ahead Vouchers Generation
                                Else
                                    intInterBranchAllowed = CInt(IIf(IsDBNull(dtAccMod.Rows(0)("InterBranchAllowed")) = True, 0, dtAccMod.Rows(0)("InterBranchAllowed")))
                                    If intInterBranchAllowed = 0 Then
                                        pobjDB.ErrorStr &= "Inter Branch Allowed Flag is Not Set for " & pobjDB.ATM_PL_Account_Number.ToString
                                        blnSts = False
                                        Exit Try
                                    End If
                                    blnInterBranchTransfer = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            'If this part of code is inter Branch case
            'get trnsbr hoacno,acnobr hoacno 
            'Either Branch AcBy or ATM_Account_Number
            If blnInterBranchTransfer Then
                ' Inter-branch setup: it records whether Acno belongs to the HO branch and whether
                ' the transaction branch is a head office, and both flags steer which accounts the
                ' vouchers use.
                dbBr = New dBranchHOAccounts
                blnHOAcnoFlag = dbBr.IsAcnoOfHObranch(pobjDB.Acno)
                If dbBr.GetBranchType(pobjDB.BranchCode) = BranchTypeEnum.HeadOffice Then
                    blnHOBranch = True
                Else
                    blnHOBranch = False
                End If
                'ATM Customer & GL Accounts are in Same Branch --- Already handled with pobjDB.Acno & pobjDB.ATM_PL_Account_Number Inter & Intra Branch Check
                'So take ATMAccountNumber AcBy code
                dbBrObjHo = New dBranchHOAccounts
                If pobjDB.dlyVoucherTakenFrom = ModuleTypesEnum.ATM Then
                    ' Mode 2 is used for ATM-sourced entries and mode 1 for all others; the
                    ' results then read are dblTransBranchHo, dblAcnoBranchHO, dblActualGl,
                    ' dblGlAcno and intTrnBrCode.
                    dbBrObjHo.GetBranchHOAccountsForInterBranch(2, pobjDB.BranchCode, intAcByBrCode, pobjDB.CurrencyCode, dblTransBranchHo, dblAcnoBranchHO, dblActualGl, dblGlAcno, intTrnBrCode)
                Else
                    dbBrObjHo.GetBranchHOAccountsForInterBranch(1, pobjDB.BranchCode, intAcByBrCode, pobjDB.CurrencyCode, dblTransBranchHo, dblAcnoBranchHO, dblActualGl, dblGlAcno, intTrnBrCode)
                End If
                dbBrObjHo = Nothing
                ' Both branch HO accounts are required. The first message replaces ErrorStr and
                ' the second is appended, so both missing give both texts.
                If dblTransBranchHo = 0 Or dblAcnoBranchHO = 0 Then

                    If dblTransBranchHo = 0 Then pobjDB.ErrorStr = "Transaction Branch HO Account is not set " & sBR
                    If dblAcnoBranchHO = 0 Then pobjDB.ErrorStr &= "Account Branch HO Account is not set " & sBR
                    blnSts = False
                    Exit Try
                End If
            End If
            '******************************************************************************************************************************************
GoAheadVouchers:
            ' The label is also the target of the GoTo, so these snapshots come after the branch
            ' checks on every path.
            dblCustAcno = pobjDB.Acno
            intCrDr = pobjDB.dlyCrDr
            intVoucherType = pobjDB.dlyVoucherType
            intVoucherTakenFrom = pobjDB.dlyVoucherTakenFrom
            intTransCode = pobjDB.dlyTrnType
            decAmount = pobjDB.dlyTrnAmount
            decCurrAmount = pobjDB.dlyCurrencyAmt
            decCurRate = pobjDB.dlyCurrencyRate
            sCurrencyCode = pobjDB.dlyCurrencyCode
            sNarration = pobjDB.dlyParticulars
            ChequeDate = pobjDB.dlyChequeDate
            lChequeNo = pobjDB.dlyChequeNo
            intDepositNo = pobjDB.dlyDepositNumber
            ValueDate = pobjDB.dlyValueDate
            dblAcBytrnMD = pobjDB.CurrencyAmount
            dblAcBytrnInter = pobjDB.Amount
            TransDate = pobjDB.dlyTrnDate

            ' Every voucher below is posted for ATM_PL_Amount, not for the original transaction
            ' amount.
            decAmount = pobjDB.ATM_PL_Amount
            pobjDB.dlyTrnAmount = pobjDB.ATM_PL_Amount
            pobjDB.dlyCurrencyAmt = pobjDB.ATM_PL_Amount
            pobjDB.dlyParticulars = pobjDB.ATM_PL_Particulars
            SBT = Now.ToString & " Begin Transaction (Online) Started " & sBR
            'If Not IsInterBranchCase
            'Process Begins With Updating CustAcnoBalances Table
            'updating scrollid,batchnumber
            If blnInterBranchTransfer = False Then
                'Process Begins With Updating CustAcnoBalances Table
                With pobjDB
                    .dlyAcno = pobjDB.Acno
                    .dlyBranchCode = CShort(pobjDB.BranchCode)
                    .dlyTrnDate = CDate(TransDate)
                    .CashierAuto = 0
                    .dlyAuto = 0
                    .dlyTransactionCode = .dlyBranchCode
                    .dlyFundsTrf = 0
                    .dlyTrnAmount = decAmount
                    .dlyCurrencyAmt = decAmount
                End With
                ' Not inter-branch: a single customer voucher on Acno, with the CrDr code left as
                ' the caller set it.
                If CreateATMOnlineTransThroughSP(pobjDB, cnSP, BeginTrnObject, SBT) = False Then
                    blnSts = False
                    Exit Try
                End If
                ' The scroll ID and the batch number are taken from this posting, for reuse on the
                ' final PL voucher.
                lngscrollid = pobjDB.dlyScrollID
                lngBatchNumber = pobjDB.dlyTDBatchNo 'TD Batch Number Generated for Fun Of ACBFun_Vouauth,
                pobjDB.dlyParticulars = sNarration
            End If
            If blnInterBranchTransfer Then
                'For Saving the fields in ScrollID and BatchNumber Into VoucherAuto ID
                With pobjDB
                    ' Voucher 1: the HO-side account for the account's branch. It is dblActualGl
                    ' at intTrnBrCode when Acno belongs to the HO branch, and dblAcnoBranchHO at
                    ' intAcByBrCode otherwise.
                    .dlyAuto = 0
                    If blnHOAcnoFlag = True Then 'if actno of hobranch
                        .dlyBranchCode = CShort(intTrnBrCode)
                        .dlyAcno = dblActualGl
                    Else
                        .dlyBranchCode = CShort(intAcByBrCode)
                        .dlyAcno = dblAcnoBranchHO
                    End If

                    .dlySystemGenerated = 1
                    .dlyValueDate = .TrnDate
                    .dlyTrnType = 11
                    ' This voucher takes the opposite side to the customer: codes below 4 give 6,
                    ' and the others give 3.
                    If intCrDr < 4 Then
                        .dlyCrDr = 6
                    Else
                        .dlyCrDr = 3
                    End If
                    .dlyVoucherType = VoucherTypesEnum.Voucher
                    .dlyVoucherTakenFrom = intVoucherTakenFrom
                    .dlyTransactionCode = CShort(.BranchCode)
                    .dlyChequeDate = CDate(.dlyTrnDate)
                    .dlyChequeNo = 0
                    .dlyDepositNumber = 0
                    .dlyStatus = 0
                    .dlyAuthorised = 1
                    .dlyFundsTrf = 1
                    .dlyTrnAmount = decAmount
                    .dlyCurrencyAmt = decAmount
                    .dlyTrnProcessType = TransProcessEnum.InterBranch
                    If gBranchCode(.ATM_PL_Account_Number) <> 9999 Then
                        .dlyParticulars = sNarration & "-" & dblCustAcno.ToString
                    End If
                End With
                ' After each posting the narration is restored from sNarration, so the "-account"
                ' suffixes do not stack.
                If CreateATMOnlineTransThroughSP(pobjDB, cnSP, BeginTrnObject, SBT) = False Then
                    blnSts = False
                    Exit Try
                End If
                pobjDB.dlyParticulars = sNarration
                With pobjDB
                    ' Voucher 2: the customer account at its operating branch, with the caller's
                    ' cheque, deposit, voucher type and value date restored after voucher 1
                    ' cleared them.
                    .CashierAuto = 0
                    .dlyAuto = 0
                    .dlyAcno = .Acno
                    .dlyBranchCode = CShort(intAcByBrCode)
                    .dlySystemGenerated = 0
                    .dlyChequeDate = CDate(ChequeDate)
                    .dlyChequeNo = CInt(lChequeNo)
                    .dlyDepositNumber = CShort(intDepositNo)
                    .dlyVoucherType = intVoucherType
                    .dlyVoucherTakenFrom = intVoucherTakenFrom
                    .dlyValueDate = CDate(ValueDate)
                    .dlyTrnAmount = decAmount
                    .dlyCurrencyAmt = decAmount
                    ' Co-operative banks post ATM entries as type 6; every other case uses type 3.
                    If intBankNature = BankNatureEnum.CoOperativeBank AndAlso intVoucherTakenFrom = ModuleTypesEnum.ATM Then
                        .dlyTrnType = 6
                    Else
                        .dlyTrnType = 3
                    End If
                    .dlyFundsTrf = 0
                    If gBranchCode(.ATM_PL_Account_Number) <> 9999 Then
                        .dlyParticulars = sNarration & "-" & .ATM_PL_Account_Number.ToString
                    End If
                    ' The customer side is normalised: codes 1 or 3 give 3, and 4 or 6 give 6.
                    If intCrDr < 4 Then
                        .dlyCrDr = 3
                    Else
                        .dlyCrDr = 6
                    End If
                End With
                If CreateATMOnlineTransThroughSP(pobjDB, cnSP, BeginTrnObject, SBT) = False Then
                    blnSts = False
                    Exit Try
                End If
                pobjDB.dlyParticulars = sNarration

                With pobjDB
                    .CashierAuto = 0
                    .dlyAuto = 0
                    ' Voucher 3, at the transaction branch with the customer's original CrDr code:
                    ' dblGlAcno for a head-office branch, dblAcnoBranchHO when Acno is an
                    ' HO-branch account, and dblTransBranchHo otherwise.
                    If blnHOBranch = True Then
                        .dlyAcno = dblGlAcno
                        .dlyBranchCode = CShort(.BranchCode)
                    Else
                        If blnHOAcnoFlag = True Then
                            .dlyBranchCode = CShort(.BranchCode)
                            .dlyAcno = dblAcnoBranchHO
                        Else
                            .dlyAcno = dblTransBranchHo
                            .dlyBranchCode = CShort(.BranchCode)
                        End If
                    End If

                    .dlyTrnDate = CDate(TransDate)
                    .dlyTransactionCode = CShort(.BranchCode)
                    .dlyVoucherType = VoucherTypesEnum.Voucher
                    .dlyVoucherTakenFrom = intVoucherTakenFrom
                    .dlyTrnType = 11
                    .dlyParticulars = sNarration
                    .dlyCrDr = CShort(intCrDr)
                    .dlyChequeDate = .TrnDate
                    .dlyValueDate = .TrnDate
                    .dlyChequeNo = CInt(lChequeNo)
                    .dlyDepositNumber = 0
                    .dlyFundsTrf = 1
                    .dlyTrnProcessType = TransProcessEnum.InterBranch
                    .dlySystemGenerated = 1
                    .dlyTrnAmount = decAmount
                    .dlyCurrencyAmt = decAmount
                    If gBranchCode(.ATM_PL_Account_Number) <> 9999 Then
                        .dlyParticulars = sNarration & "-" & .ATM_PL_Account_Number.ToString
                    End If
                End With
                If CreateATMOnlineTransThroughSP(pobjDB, cnSP, BeginTrnObject, SBT) = False Then
                    blnSts = False
                    Exit Try
                End If
                pobjDB.dlyParticulars = sNarration
                ' In the inter-branch case the scroll ID and the batch number are taken from
                ' voucher 3.
                lngscrollid = pobjDB.dlyScrollID
                lngBatchNumber = pobjDB.dlyTDBatchNo

                'If TransBrHoAcno<> Acno BrHoAcno 
                If dblActualGl > 0 And dblGlAcno > 0 And intTrnBrCode > 0 And dblGlAcno <> dblActualGl Then
                    'Complimentary Transaction For Trans BrHO A/c
                    'where intTrnBrCode want to be treated as Acnos BrCode for HO A/c
                    'To Track the Transaction,Which Branch has generated This Data
                    With pobjDB
                        ' Extra pair at intTrnBrCode, only when both GL numbers and the branch
                        ' code are positive and the two GLs differ: dblActualGl on the opposite
                        ' side here, and dblGlAcno on the customer's side next.
                        .dlyAuto = 0
                        .dlyBranchCode = CShort(intTrnBrCode)
                        .dlyAcno = dblActualGl
                        .dlySystemGenerated = 1
                        .dlyValueDate = .TrnDate
                        .dlyTrnType = 11
                        If intCrDr < 4 Then
                            .dlyCrDr = 6
                        Else
                            .dlyCrDr = 3
                        End If
                        .dlyVoucherType = VoucherTypesEnum.Voucher
                        .dlyVoucherTakenFrom = intVoucherTakenFrom
                        .dlyTransactionCode = CShort(.BranchCode)
                        .dlyChequeDate = CDate(.dlyTrnDate)
                        .dlyChequeNo = 0
                        .dlyDepositNumber = 0
                        .dlyStatus = 0
                        .dlyAuthorised = 1
                        .dlyFundsTrf = 1
                        .dlyTrnProcessType = TransProcessEnum.InterBranch
                        .dlySystemGenerated = 1
                        .dlyTrnAmount = decAmount
                        .dlyCurrencyAmt = decAmount
                        If gBranchCode(.ATM_PL_Account_Number) <> 9999 Then
                            .dlyParticulars = sNarration & "-" & dblCustAcno.ToString
                        End If
                    End With
                    If CreateATMOnlineTransThroughSP(pobjDB, cnSP, BeginTrnObject, SBT) = False Then
                        blnSts = False
                        Exit Try
                    End If
                    pobjDB.dlyParticulars = sNarration
                    'Counter Entry 
                    'Branch AcBy
                    ''Actno & TrnBranchhoAcno is in same branch,creating Counter Entry
                    With pobjDB
                        ' Counter entry for the pair, on dblGlAcno with the original CrDr code, at
                        ' the same branch and for the same amount.
                        .dlyAuto = 0
                        .dlyBranchCode = CShort(intTrnBrCode)
                        .dlyAcno = dblGlAcno
                        .dlySystemGenerated = 1
                        .dlyValueDate = .TrnDate
                        .dlyTrnType = 11
                        .dlyCrDr = CShort(intCrDr)
                        .dlyVoucherType = VoucherTypesEnum.Voucher
                        .dlyVoucherTakenFrom = intVoucherTakenFrom
                        .dlyTransactionCode = CShort(.BranchCode)
                        .dlyChequeDate = CDate(.dlyTrnDate)
                        .dlyChequeNo = 0
                        .dlyDepositNumber = 0
                        .dlyStatus = 0
                        .dlyAuthorised = 1
                        .dlyFundsTrf = 1
                        .dlyTrnProcessType = TransProcessEnum.InterBranch
                        .dlySystemGenerated = 1
                        .dlyTrnAmount = decAmount
                        .dlyCurrencyAmt = decAmount
                        If gBranchCode(.ATM_PL_Account_Number) <> 9999 Then
                            .dlyParticulars = sNarration & "-" & .ATM_PL_Account_Number.ToString
                        End If
                    End With
                    If CreateATMOnlineTransThroughSP(pobjDB, cnSP, BeginTrnObject, SBT) = False Then
                        blnSts = False
                        Exit Try
                    End If
                    pobjDB.dlyParticulars = sNarration
                End If
            End If
            ' Final PL-account voucher, posted in both the inter-branch and non-inter-branch cases
            ' whenever a PL account is set.
            If pobjDB.ATM_PL_Account_Number <> 0 Then
                With pobjDB
                    .CashierAuto = 0
                    .dlyAuto = 0
                    .dlyAcno = .ATM_PL_Account_Number
                    .dlyBranchCode = CShort(.BranchCode)
                    .dlyTransactionCode = CShort(.BranchCode)
                    .dlyTrnType = CShort(intTransCode)
                    ' The same opposite-side mapping as the offline mirror: 1→4, 3→6, 4→1, 6→3.
                    If intCrDr = 1 Then .dlyCrDr = 4 'Dr 
                    If intCrDr = 3 Then .dlyCrDr = 6 'Cr 
                    If intCrDr = 4 Then .dlyCrDr = 1 'Contra Cr to Dr
                    If intCrDr = 6 Then .dlyCrDr = 3
                    ' Only customer codes 3 or 6 carry the captured scroll ID; any other code
                    ' gives type 1 with scroll ID 0.
                    If intCrDr = 3 Or intCrDr = 6 Then
                        .dlyScrollID = CInt(lngscrollid)
                    Else
                        .dlyTrnType = 1
                        .dlyScrollID = 0
                    End If
                    ' The batch number captured from the earlier posting links this voucher to the
                    ' same set.
                    .dlyTDBatchNo = CInt(lngBatchNumber)
                    .dlyFundsTrf = 0
                    .dlyChequeDate = .dlyTrnDate
                    .dlyChequeNo = 0
                    .dlyDepositNumber = 0
                    .dlySystemGenerated = 1
                    .dlyVoucherType = VoucherTypesEnum.Voucher
                    .dlyVoucherTakenFrom = intVoucherTakenFrom
                    .dlyValueDate = CDate(ValueDate)
                    ' dlyParticulars holds sNarration here, so e.g. "ATM CHG" and customer 1001
                    ' give "ATM CHG-1001".
                    .dlyParticulars = .dlyParticulars & "-" & dblCustAcno.ToString
                    .dlySystemGenerated = 1
                    .dlyTrnAmount = decAmount
                    .dlyCurrencyAmt = decAmount
                End With
                If CreateATMOnlineTransThroughSP(pobjDB, cnSP, BeginTrnObject, SBT) = False Then
                    blnSts = False
                    Exit Try
                End If
            End If
            ' True means that all postings succeeded; committing stays with the caller.
            blnSts = True
        Catch ex As Exception
            ' On an exception the caller's transaction is rolled back here, and blnBeginTrnsSt is
            ' cleared by reference, so the caller does not roll back or commit it a second time.
            blnSts = False
            If blnBeginTrnsSt Then
                Try
                    BeginTrnObject.Rollback()
                    blnBeginTrnsSt = False
                Catch ex2 As Exception
                    pobjDB.ErrorStr = pobjDB.ErrorStr & " Rollback of Trans OBJ failed Step - 48" & ex2.ToString
                End Try
            End If
            Throw LANVOVEXError(ex, "CreateATMOnlineChargesVouchers", g_modName, True)
        Finally
            ' These are the values captured at the label, which are set again from the same fields
            ' on every path.
            pobjDB.CurrencyAmount = dblAcBytrnMD
            pobjDB.Amount = dblAcBytrnInter
        End Try
        Return blnSts
    End Function

End Class
