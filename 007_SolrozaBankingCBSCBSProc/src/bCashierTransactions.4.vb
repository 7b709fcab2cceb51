' Posts the daily-ledger entries behind one cashier entry and links them back to the cashier row.
' UpdateDailyTransactions branches on OptionId and builds, reloads or rejects records through
' MyDailyTrn. It then writes the resulting ScrollID and TrnAuto onto the cashier row in rsMain and
' saves it through objDCashier. Depending on the option it also posts commission, teller GL,
' vault, nostro, exchange, income and auction entries, releases tokens, or updates the linked
' currency-conversion and bid objects. The branches share the class's mvar fields, DivertForAutho,
' ErrorStr and NotifyEventMsg, and each reads ScrollID, TDBatchNumber and TrnAuto only after an
' insert so that follow-up entries join the same scroll and batch. A failed step sets blnDone to
' False, and an exception is rethrown after being wrapped by LANVOVEXError.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bCashierTransactions
    Inherits BusinessCommon
#Region "Private Methods"
	''' <summary>
	''' Posts the daily-ledger side of a cashier entry according to OptionId and updates the cashier
	''' row. It returns blnDone, and any exception is rethrown through LANVOVEXError.
	''' </summary>
	Private Function UpdateDailyTransactions(ByVal UpdateMode As DataUpdateEnum, Optional ByVal pIsWithToken As Boolean = False, Optional ByVal pScrollid As Integer = 0) As Boolean
		' Starts as True, so an OptionId that matches no Case, or a branch that ends without
		' writing anything (for example Case 5 when no teller GL account is returned), reports
		' success.
		Dim blnDone As Boolean = True
		' Holds the result of helper entries such as commission and teller vouchers; Cases 14, 15,
		' 18 and 19 test it, while Cases 1 and 2 leave it unchecked so it never changes blnDone
		' there.
		Dim blnRetFlag As Boolean
		Dim currAmount As Decimal
		' Passed to GetTellerGLAcno and tested afterwards; a teller voucher is generated only when
		' it comes back True alongside a non-zero teller account.
		Dim blnVchReqd As Boolean = False
		' Keeps the main entry's Particulars so they can be put back on MyDailyTrn before
		' follow-up entries, because intermediate steps such as the franking credit overwrite that
		' property.
		Dim str As String
		' Account numbers held as Double; in every branch below a value of zero is treated as "not
		' configured" and stops or skips the entry that would use it.
		Dim TellerGlAcno, AuctionAcNo, CogAcno, PLAcno, NostroGLAcno As Double
		Dim objDTrns As dDailytransactions
		Dim objDAccounts As dAccounts
		Dim dtTrans As DataTable
		Dim count As Integer
		Dim intScrollID As Integer
		Dim i As Short
		Dim objMultipleCash As bMultipleCashColl
		Dim intDailyAuto As Integer
		Dim intBatchNo As Integer
		Dim strAccounts As String
		' Declared as Object because they receive the String arrays returned by Split in the
		' consolidated-reject loop of Case 7.
		Dim dblAccounts, dblAmounts As Object

        Try
            ' Reset so that branches which never capture particulars pass an empty text to later
            ' entries.
            str = ""
            ' Each Case is one kind of cashier operation; there is no Case Else, so an unknown
            ' OptionId posts nothing and returns True.
            Select Case OptionId

                ' Plain cash entry: inserts the prepared MyDailyTrn, links it to the cashier row,
                ' optionally adds a franking credit, and when not diverted also adds commission,
                ' remittance commission and teller debit entries.
                Case 1, 20, 22, 23
                    With MyDailyTrn
                        ' The record defaults to DEFERENCE; only when the entry is not diverted
                        ' for authorisation is it marked authorised at the entry node and switched
                        ' to BATCHSETTLEMENT.
                        .DenominationFlag = 1
                        .CashierAuto = Auto
                        .TrnProcessType = TransProcessEnum.DEFERENCE
                        If Not DivertForAutho Then
                            .Authorised = 1
                            .AuthorisationNode = EntryNode
                            .TrnProcessType = TransProcessEnum.BATCHSETTLEMENT
                        End If
                        ' The insert is what assigns ScrollID, TrnAuto and TDBatchNumber on
                        ' MyDailyTrn, which the cashier-row update below reads.
                        blnDone = .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End With

                    With rsMain
                        ' The cashier row is reloaded by auto number, date and branch before the
                        ' write-back; Rows(0) is assumed to exist.
                        rsMain = objDCashier.GetRecord(mvarAuto, mvarTrnDate, mvarBranchCode)
                        rsMain.Rows(0).Item("ScrollID") = MyDailyTrn.ScrollID
                        rsMain.Rows(0).Item("DailyAuto") = MyDailyTrn.TrnAuto
                        ' ScrollID, batch number and DailyAuto are copied into locals now because
                        ' MyDailyTrn is reused for the franking entry below and its properties
                        ' change.
                        intScrollID = rsMain.Rows(0).Item("ScrollID")
                        intBatchNo = MyDailyTrn.TDBatchNumber
                        intDailyAuto = rsMain.Rows(0).Item("DailyAuto")
                        ' Particulars captured before the franking block replaces them, so the
                        ' commission and teller entries can reuse the original text.
                        str = MyDailyTrn.Particulars

                        blnDone = objDCashier.InsertUpdateRecord(rsMain)

                        ' DailyAuto and ScrollID are the class properties the caller reads after
                        ' this method returns.
                        DailyAuto = intDailyAuto
                        ScrollID = intScrollID
                    End With

                    ' The franking credit is posted only when a special-transaction object exists,
                    ' the voucher is FRANKING_CHARGES, MOFAmount is positive, and the entry is not
                    ' diverted.
                    If Not IsNothing(MyDailyTrn.MySplTrnObj) Then
                        If MyDailyTrn.VoucherType = VoucherTypesEnum.FRANKING_CHARGES And MyDailyTrn.MySplTrnObj.MOFAmount > 0 And Not DivertForAutho Then

                            With MyDailyTrn
                                .AuthorisationNode = EntryNode
                                ' The credit goes to the correspondent account from MySplTrnObj
                                ' for the MOFAmount, using the same MyDailyTrn object as the main
                                ' entry.
                                .AcNo = MyDailyTrn.MySplTrnObj.CorrAcNo
                                .CrDr = TransactionNatureEnum.Credit
                                ' AcNo without a leading dot is this class's own property, not the
                                ' daily record's, so the text names the cashier entry's account
                                ' rather than the correspondent account just assigned.
                                .Particulars = "Franking Charges for:" & AcNo
                                .Amount = MyDailyTrn.MySplTrnObj.MOFAmount
                                .TrnDate = mvarTrnDate
                                ' Posted as a system-generated, already authorised cash voucher,
                                ' with the cashier acting as both operator and supervisor.
                                .ServiceTaxVoucherInfo = ""
                                .TrnType = TransactionTypeEnum.CASH
                                .VoucherTakenFrom = ModuleTypesEnum.TRANSACTIONMODULE
                                .VoucherType = VoucherTypesEnum.CashVoucher
                                .BranchCode = mvarBranchCode
                                .OperatorID = mvarCashierID
                                .Supervisor = mvarCashierID
                                .EntryTime = TimeOfDay
                                .EntryNode = EntryNode
                                .AuthorisationTime = Now
                                .Authorised = 1
                                .SystemGenerated = 1
                                .DenominationFlag = 1
                                ' The result of this insert is not assigned, so blnDone keeps the
                                ' value from the cashier-row update.
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End With
                        End If
                    End If

                    ' Entries diverted for authorisation get no commission or teller entries here;
                    ' only authorised-on-entry cash produces them.
                    If Not DivertForAutho Then


                        ' Reset so that a missing PointerTrans leaves no commission from an
                        ' earlier value.
                        currAmount = 0

                        If MyDailyTrn.PointerTrans IsNot Nothing Then
                            ' Commission from PointerTrans is posted only when positive and a
                            ' commission P&L account exists for the currency.
                            currAmount = MyDailyTrn.PointerTrans.Commission
                            If currAmount > 0 Then
                                'commission pl a/c entry

                                PLAcno = GetCommissionPLAcno(mvarCurrencyCode)
                                If PLAcno > 0 Then
                                    ' Restores the main entry's particulars, which the franking
                                    ' block may have replaced.
                                    MyDailyTrn.Particulars = str
                                    ' The commission credit is given intScrollID and intBatchNo
                                    ' from the main entry so it lands in the same scroll and
                                    ' batch.
                                    blnRetFlag = MyDailyTrn.GeneratePointerCommEntry(PLAcno, mvarBranchCode, mvarTrnDate, _
                                                                                        TransactionNatureEnum.Credit, TransactionTypeEnum.CASH, _
                                                                                        currAmount, intScrollID, intBatchNo, mvarEntryNode, _
                                                                                        mvarCashierID, mvarCurrencyCode, _
                                                                                        VoucherTypesEnum.CashVoucher, ModuleTypesEnum.CASHIERMODULE)
                                End If
                            End If
                        End If

                        ' Money-transfer and traveller's-cheque vouchers add a commission/exchange
                        ' voucher from RemitDetails, tied to the main entry through intDailyAuto
                        ' and using its commission pattern and sub-pattern.
                        If MyDailyTrn.VoucherType = VoucherTypesEnum.MONEY_TRANSFER Or MyDailyTrn.VoucherType = VoucherTypesEnum.TravellersCheque Then
                            If MyDailyTrn.RemitDetails.Commission > 0 Then
                                MyDailyTrn.GenerateComm_ExchgVch(mvarAcNo, CType(MyDailyTrn.VoucherType, Short), MyDailyTrn.RemitDetails.Commission, TransactionTypeEnum.CASH, intDailyAuto, MyDailyTrn.RemitDetails.CommPattern, MyDailyTrn.RemitDetails.CommSubPattern, mvarAmount, mvarAcNo)
                            End If
                        End If

                        ' Cleared before the lookup so that a failed lookup cannot reuse an
                        ' account number left from an earlier step.
                        TellerGlAcno = 0
                        blnVchReqd = False

                        ' Receipts-and-payments vouchers never produce a teller GL entry.
                        If MyDailyTrn.VoucherType <> VoucherTypesEnum.RECEIPTS_AND_PAYMENTS_VOUCHER Then
                            If GetTellerGLAcno(CashierID, TellerGlAcno, , blnVchReqd) Then
                                ' A teller entry needs both a configured teller account and the
                                ' voucher-required flag; either one missing skips it silently.
                                If TellerGlAcno > 0 And blnVchReqd Then
                                    MyDailyTrn.Particulars = str
                                    ' This option debits the teller GL for mvarAmount; Case 2
                                    ' credits it for the same kind of entry.
                                    blnRetFlag = MyDailyTrn.GenerateTellerAcEntry(mvarBranchCode, mvarTrnDate, _
                                    TellerGlAcno, TransactionNatureEnum.Debit, mvarAmount, intScrollID, intBatchNo, mvarEntryNode, mvarCashierID, intDailyAuto, mvarCashierNumber, 0)
                                End If
                            End If
                        End If

                    End If

                ' Token handling has three paths: no token inserts a new record; a token with
                ' pIsWithToken updates every record of the token's batch; a token without it
                ' updates the single record found by token.
                Case 2  'adding token
                    ' A blank or zero TokenID means no token has been issued yet.
                    If Trim(TokenID) = "" OrElse TokenID = 0 Then
                        With MyDailyTrn
                            .CashierAuto = Auto
                            .TrnProcessType = TransProcessEnum.DEFERENCE
                            ' TOKEN vouchers are never auto-authorised here and stay DEFERENCE
                            ' with the denomination flag untouched; other vouchers follow the same
                            ' authorisation rule as Case 1.
                            If Not MyDailyTrn.VoucherType = VoucherTypesEnum.TOKEN Then
                                If Not DivertForAutho Then
                                    .DenominationFlag = 1
                                    .Authorised = 1
                                    .AuthorisationNode = EntryNode
                                    .TrnProcessType = TransProcessEnum.BATCHSETTLEMENT
                                End If
                            End If
                            blnDone = .InsertUpdateRecord(DataUpdateEnum.Insert)
                            ' Particulars captured for the teller entry further down.
                            str = MyDailyTrn.Particulars
                        End With
                    Else
                        If pIsWithToken Then
                            objDTrns = New dDailytransactions
                            ' Fetches the token's records restricted to pScrollid; the last
                            ' argument is passed as Nothing.
                            dtTrans = objDTrns.GetRecordByTokenIdWithBatch(BranchCode, TrnDate, TokenID, pScrollid, Nothing)
                            objDTrns = Nothing
                            ' With no matching rows nothing is updated, the token is not released,
                            ' and blnDone stays True.
                            If dtTrans.Rows.Count > 0 Then
                                For Each drTokenTrns As DataRow In dtTrans.Rows
                                    ' A fresh object for each row keeps state from the previous
                                    ' row from being saved with the next one.
                                    MyDailyTrn = New bDailyTransactions

                                    If MyDailyTrn.GetRecord(BranchCode, TrnDate, drTokenTrns("Auto")) Then
                                        ' Overwritten on each pass, so the cashier row ends up
                                        ' with the ScrollID of the last row processed.
                                        intScrollID = drTokenTrns("ScrollID")
                                        MyDailyTrn.CashierAuto = Auto
                                        MyDailyTrn.DenominationFlag = 1
                                        ' CASHIER_DENO marks the existing record as having its
                                        ' denominations entered by the cashier instead of
                                        ' inserting a new posting.
                                        MyDailyTrn.TrnProcessType = TransProcessEnum.CASHIER_DENO
                                        ' The flag is raised only around this update and cleared
                                        ' right after, so later saves through the same object do
                                        ' not carry it.
                                        MyDailyTrn.IsDenoEntryFromCashier = True
                                        MyDailyTrn.InsertUpdateRecord(DataUpdateEnum.Update)
                                        MyDailyTrn.IsDenoEntryFromCashier = False
                                    End If
                                Next
                                ' The token is released once, after all rows are processed; its
                                ' return value is not used on this path.
                                ReleaseToken(BranchCode, TokenID)
                                ' Uses rsMain as it is already held, with no reload, so the caller
                                ' must have loaded the cashier row.
                                rsMain.Rows(0).Item("ScrollID") = intScrollID
                                blnDone = objDCashier.InsertUpdateRecord(rsMain)
                            End If
                        Else
                            ' Single-record path: when no record matches the token, nothing is
                            ' updated and blnDone stays True.
                            If MyDailyTrn.GetRecordByTokenId(BranchCode, TrnDate, TokenID) Then
                                MyDailyTrn.DenominationFlag = 1
                                MyDailyTrn.CashierAuto = Auto
                                MyDailyTrn.TrnProcessType = TransProcessEnum.CASHIER_DENO
                                MyDailyTrn.IsDenoEntryFromCashier = True
                                blnDone = MyDailyTrn.InsertUpdateRecord(DataUpdateEnum.Update)
                                MyDailyTrn.IsDenoEntryFromCashier = False
                                ' blnDone ends up as the release result, which replaces the update
                                ' result.
                                blnDone = ReleaseToken(BranchCode, TokenID)
                            End If
                        End If
                    End If

                    If blnDone Then
                        ' Reloaded so the write-back starts from the current stored row, including
                        ' the ScrollID saved on the batch path.
                        rsMain = objDCashier.GetRecord(mvarAuto, mvarTrnDate, mvarBranchCode)

                        ' Without a token the new record's ScrollID is linked; with a token the
                        ' row is marked authorised instead and its ScrollID is left as already
                        ' stored.
                        If Trim(TokenID) = "" OrElse Trim(TokenID) = 0 Then
                            rsMain.Rows(0).Item("ScrollID") = MyDailyTrn.ScrollID
                        Else
                            rsMain.Rows(0).Item("Authorised") = 1
                        End If

                        ' On the batch path MyDailyTrn is the last record handled in the loop, so
                        ' its TrnAuto is the one linked.
                        rsMain.Rows(0).Item("DailyAuto") = MyDailyTrn.TrnAuto
                        intScrollID = MyDailyTrn.ScrollID
                        intBatchNo = MyDailyTrn.TDBatchNumber
                        intDailyAuto = MyDailyTrn.TrnAuto
                        blnDone = objDCashier.InsertUpdateRecord(rsMain)

                        DailyAuto = intDailyAuto
                        ScrollID = intScrollID
                    End If 'blnDone

                    ' The teller credit is generated only for new, non-token entries that are not
                    ' diverted; token-based entries were already posted elsewhere and get none
                    ' here.
                    If Not DivertForAutho And (Trim(TokenID) = "" OrElse Trim(TokenID) = 0) Then
                        TellerGlAcno = 0
                        blnVchReqd = False

                        ' Besides receipts-and-payments vouchers, TOKEN vouchers are also excluded
                        ' from the teller entry.
                        If MyDailyTrn.VoucherType <> VoucherTypesEnum.RECEIPTS_AND_PAYMENTS_VOUCHER AndAlso MyDailyTrn.VoucherType <> VoucherTypesEnum.TOKEN Then
                            If GetTellerGLAcno(CashierID, TellerGlAcno, , blnVchReqd) Then
                                If TellerGlAcno > 0 And blnVchReqd Then
                                    MyDailyTrn.Particulars = str
                                    ' Credit to the teller GL, the reverse of Case 1's debit, on
                                    ' the same scroll and batch as the entry.
                                    blnRetFlag = MyDailyTrn.GenerateTellerAcEntry(mvarBranchCode, mvarTrnDate, _
                                    TellerGlAcno, TransactionNatureEnum.Credit, mvarAmount, intScrollID, intBatchNo, mvarEntryNode, mvarCashierID, intDailyAuto, mvarCashierNumber, 0)
                                End If
                            End If
                        End If
                    End If


                ' Reloads an existing daily record by mvarDailyAuto and marks its denominations as
                ' entered by the cashier, then flags the whole batch.
                Case 4
                    'Dr Under Loss Suspence
                    MyDailyTrn = New bDailyTransactions
                    With MyDailyTrn
                        Dim intBranchCode As Integer
                        ' The record is looked up in the account's own branch, which may differ
                        ' from the cashier's branch.
                        intBranchCode = gBranchCode(mvarAcNo)
                        ' For general-ledger and profit-and-loss accounts, isGLPLInterBranchAc is
                        ' called with the branch, the account and intBranchCode, and the resulting
                        ' branch is then checked.
                        If (Me(mvarAcNo) = BaseTypeEnum.GeneralLedgerAccount) Or (Me(mvarAcNo) = BaseTypeEnum.bstProfitAndLoss) Then
                            isGLPLInterBranchAc(mvarBranchCode, mvarAcNo, intBranchCode)
                            ' A branch of 0 or 9999 falls back to the cashier's branch.
                            If intBranchCode = 0 Or intBranchCode = 9999 Then intBranchCode = mvarBranchCode
                        End If
                        ' If the record is not found, nothing is written and blnDone stays True.
                        If .GetRecord(intBranchCode, mvarTrnDate, mvarDailyAuto) Then
                            .DenominationFlag = 1
                            .CashierAuto = mvarAuto
                            .TrnProcessType = TransProcessEnum.CASHIER_DENO
                            .IsDenoEntryFromCashier = True

                            .InsertUpdateRecord(DataUpdateEnum.Update)

                            objDTrns = New dDailytransactions
                            ' Updates the denomination flag for every record sharing the batch
                            ' number, not only the reloaded record; objDTrns is released in
                            ' Finally.
                            objDTrns.UpdateDenominationFlag(MyDailyTrn.TDBatchNumber)
                        End If
                    End With

                ' Options 5 and 8 move cash between teller and head cashier or vault through the
                ' teller GL; options 12 and 13 post teller-to-teller transfers only when the bank
                ' parameters ask for it.
                Case 5, 8, 12, 13
                    'cash to vault, vault to cash, tellerto teller transfer
                    If OptionId = 12 Or OptionId = 13 Then
                        'Op=12 Cash Paid, Op=13 Cash Received
                        Dim objBankPar As bBankParameters
                        objBankPar = New bBankParameters
                        ' Bank parameters are read fresh on every call, so a change takes effect
                        ' on the next transaction.
                        objBankPar.GetRecord()

                        ' When TellerGLAcEntryReqd is not 1, nothing is posted for 12 or 13 and
                        ' blnDone stays True.
                        If objBankPar.TellerGLAcEntryReqd = 1 Then

                            ' An existing MyDailyTrn is reused, so any field not assigned below
                            ' keeps the value the caller set.
                            If MyDailyTrn Is Nothing Then MyDailyTrn = New bDailyTransactions

                            With MyDailyTrn
                                .BranchCode = mvarBranchCode
                                .TrnDate = mvarTrnDate
                                .AcNo = mvarAcNo

                                .Amount = mvarAmount

                                ' Option 12 with a Debit becomes a transfer credit naming the
                                ' receiving cashier, and option 13 with a Credit becomes a
                                ' transfer debit; other combinations keep the CrDr and Particulars
                                ' already on the record.
                                If OptionId = 12 And CrDr = TransactionNatureEnum.Debit Then
                                    Dim toCashierName As String
                                    ' When mvarToCashierNo is 0, TempToCashierNo is used for both
                                    ' the name lookup and the text; for example 0 and 7 give
                                    ' "Payment To Cashier No : 7 : " followed by the name for 7.
                                    toCashierName = gUserName(IIf(mvarToCashierNo = 0, TempToCashierNo, mvarToCashierNo), True)
                                    .Particulars = "Payment To Cashier No : " & IIf(mvarToCashierNo = 0, TempToCashierNo, mvarToCashierNo) & " : " & toCashierName
                                    .CrDr = TransactionNatureEnum.TrCr
                                End If
                                If OptionId = 13 And CrDr = TransactionNatureEnum.Credit Then
                                    Dim toCashierName As String
                                    toCashierName = gUserName(IIf(mvarToCashierNo = 0, TempToCashierNo, mvarToCashierNo), True)
                                    .Particulars = "Receipt From Cashier No : " & IIf(mvarToCashierNo = 0, TempToCashierNo, mvarToCashierNo) & " : " & toCashierName
                                    .CrDr = TransactionNatureEnum.TrDr
                                End If

                                .VoucherType = VoucherTypesEnum.CashVoucher
                                .VoucherTakenFrom = ModuleTypesEnum.CASHIERMODULE
                                .TrnType = 3
                                ' For the listed bank natures, or when teller-to-teller
                                ' acknowledgement is required, a transfer flagged
                                ' blnFromTellerToHC is left unauthorised in DEFERENCE; the
                                ' OptionId test is always true inside this branch.
                                If (getBankNature = bankNatureEnum.std_Bank_XO_ OrElse getBankNature = bankNatureEnum.az_Small_Finance_Bank OrElse getBankNature = bankNatureEnum.std_Bank_XOX_ OrElse TellerToTellerAckReq()) And (OptionId = 12 Or OptionId = 13) And blnFromTellerToHC Then
                                    .TrnProcessType = TransProcessEnum.DEFERENCE
                                    .Authorised = 0
                                ElseIf (getBankNature = bankNatureEnum.az_Payment_Bank AndAlso (OptionId = 12 Or OptionId = 13) And blnFromTellerToHC) Then
                                    .TrnProcessType = TransProcessEnum.DEFERENCE
                                    .Authorised = 0
                                    '' to be thought over but this handling item blnFromTellerToHC comes from only two places when we are paying cash to cashier , in that case this value is made TRUE 
                                    ''  immediately after it comes from there no clue what was sitting here in gbBanknature condition
                                Else
                                    ' Every other transfer is posted already authorised for batch
                                    ' settlement.
                                    .TrnProcessType = TransProcessEnum.BATCHSETTLEMENT
                                    .Authorised = 1
                                End If
                                .CurrencyCode = mvarCurrencyCode
                                .CurrencyAmount = mvarCurrencyAmount
                                .CurrencyRate = mvarCurrencyRate

                                .OperatorID = mvarCashierID
                                ' The supervisor stays 0 for deferred entries and becomes the
                                ' cashier only when the entry is authorised directly.
                                .Supervisor = 0
                                If .Authorised = 1 And .TrnProcessType = TransProcessEnum.BATCHSETTLEMENT Then .Supervisor = mvarCashierID
                                .EntryNode = mvarEntryNode
                                ' CashierAuto and CashierOption tie the daily record back to this
                                ' cashier row and option.
                                .CashierAuto = mvarAuto
                                .CashierOption = mvarOptionID

                                blnDone = .InsertUpdateRecord(DataUpdateEnum.Insert)
                                ' The cashier row is reloaded and linked only when the insert
                                ' succeeded; otherwise blnDone is False and the row is left as
                                ' stored.
                                If blnDone Then
                                    rsMain = objDCashier.GetRecord(mvarAuto, mvarTrnDate, mvarBranchCode)

                                    With rsMain
                                        .Rows(0).Item("ScrollID") = MyDailyTrn.ScrollID
                                        .Rows(0).Item("DailyAuto") = MyDailyTrn.TrnAuto

                                        blnDone = objDCashier.InsertUpdateRecord(rsMain)
                                    End With
                                End If
                            End With
                        End If
                        ' The local parameter object is released in both the posting and the skip
                        ' paths.
                        objBankPar = Nothing
                    Else
                        ' If the lookup returns False, options 5 and 8 post nothing and blnDone
                        ' stays True.
                        If GetTellerGLAcno(CashierID, TellerGlAcno, , blnVchReqd) Then
                            ' Exit Select leaves the whole Case, and blnDone keeps its True value.
                            If TellerGlAcno = 0 Then Exit Select

                            Dim objBankPar As bBankParameters
                            objBankPar = New bBankParameters
                            objBankPar.GetRecord()

                            ' With vault maintenance on, the transfer is handed to
                            ' GenerateVaultTransactions, which receives intScrollID and
                            ' intBatchNo; intScrollID is then read for the message.
                            If objBankPar.VaultMaintenanceReqd() = 1 Then
                                'Transfer this batch to Vault
                                If GenerateVaultTransactions(TellerGlAcno, intScrollID, intBatchNo) Then
                                    ' The receive message is the default for option 5, and option
                                    ' 8 replaces it with the payment message.
                                    Me.NotifyEventMsg = "Transfer Batch Generated Against Head Cashier Receive, Batch ID# " & intScrollID
                                    If OptionId = 8 Then
                                        Me.NotifyEventMsg = "Transfer Batch Generated Against Head Cashier Payment, Batch ID# " & intScrollID
                                    End If
                                End If
                            Else
                                ' Without vault maintenance a two-leg transfer between the
                                ' cash-on-hand GL and the teller GL is posted, but only when the
                                ' teller voucher flag is set.
                                If blnVchReqd Then
                                    objDAccounts = New dAccounts
                                    CogAcno = objDAccounts.GetCashOnHandAccount(CurrencyCode)
                                    ' No cash-on-hand account for the currency means nothing is
                                    ' posted and blnDone stays True.
                                    If CogAcno = 0 Then Exit Select

                                    ' A new record is used, so nothing prepared by the caller
                                    ' leaks into these system legs.
                                    MyDailyTrn = New bDailyTransactions

                                    With MyDailyTrn
                                        ' This leg uses the class properties (BranchCode, TrnDate,
                                        ' Amount and the currency fields) rather than the mvar
                                        ' fields read elsewhere in this method.
                                        .BranchCode = BranchCode
                                        .TrnDate = TrnDate
                                        .AcNo = CogAcno
                                        .Amount = Amount
                                        .Particulars = "Head Cashier Receive Entry Against Teller A/c# " & TellerGlAcno
                                        .VoucherType = VoucherTypesEnum.CashVoucher
                                        .VoucherTakenFrom = ModuleTypesEnum.CASHIERMODULE
                                        .TrnType = 3
                                        ' Option 5 credits cash on hand and option 8 debits it;
                                        ' for example option 5 with 1000 posts a 1000 TrCr to cash
                                        ' on hand and then a 1000 TrDr to the teller GL, and
                                        ' option 8 reverses both sides.
                                        .CrDr = TransactionNatureEnum.TrCr
                                        If OptionId = 8 Then
                                            .CrDr = TransactionNatureEnum.TrDr
                                            .Particulars = "Head Cashier Payment Entry Against Teller A/c# " & TellerGlAcno
                                        End If
                                        .Authorised = 1
                                        .CurrencyCode = CurrencyCode
                                        .CurrencyAmount = CurrencyAmount
                                        .CurrencyRate = CurrencyRate

                                        .TrnProcessType = TransProcessEnum.BATCHSETTLEMENT
                                        .Authorised = 1
                                        .OperatorID = CashierID
                                        .Supervisor = 0
                                        .EntryNode = EntryNode
                                        ' The cash-on-hand leg is not tied to the cashier row;
                                        ' only the teller leg below gets CashierAuto.
                                        .CashierAuto = 0
                                        .CashierOption = mvarOptionID

                                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                            ' The first leg's scroll and batch are kept for the
                                            ' notification message.
                                            intScrollID = .ScrollID
                                            intBatchNo = .TDBatchNumber

                                            ' The same object is reused for the teller leg, and
                                            ' each leg's particulars name the other leg's account.
                                            .AcNo = TellerGlAcno
                                            .CrDr = TransactionNatureEnum.TrDr
                                            .Particulars = "Head Cashier Receive Entry Against Teller A/c# " & CogAcno
                                            If OptionId = 8 Then
                                                .CrDr = TransactionNatureEnum.TrCr
                                                .Particulars = "Head Cashier Payment Entry Against Teller A/c# " & CogAcno
                                            End If
                                            .Amount = Amount
                                            .CurrencyCode = CurrencyCode
                                            .CurrencyAmount = CurrencyAmount
                                            .CurrencyRate = CurrencyRate

                                            ' Only this second leg carries the cashier's auto
                                            ' number.
                                            .CashierAuto = Auto
                                            .TrnProcessType = TransProcessEnum.BATCHSETTLEMENT
                                            .CashierOption = mvarOptionID

                                            If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                                ' The cashier row is linked to the teller leg's
                                                ' ScrollID and TrnAuto, not to the cash-on-hand
                                                ' leg's.
                                                rsMain = objDCashier.GetRecord(mvarAuto, mvarTrnDate, mvarBranchCode)

                                                With rsMain
                                                    .Rows(0).Item("ScrollID") = MyDailyTrn.ScrollID
                                                    .Rows(0).Item("DailyAuto") = MyDailyTrn.TrnAuto
                                                    ' blnDone is changed only by this cashier update; if
                                                    ' either insert fails, the branch ends without
                                                    ' changing it.
                                                    blnDone = objDCashier.InsertUpdateRecord(rsMain)
                                                End With

                                                ' The batch ID shown comes from the first leg's
                                                ' ScrollID.
                                                Me.NotifyEventMsg = "Transfer Batch Generated Against Head Cashier Receive, Batch ID# " & intScrollID
                                                If OptionId = 8 Then
                                                    Me.NotifyEventMsg = "Transfer Batch Generated Against Head Cashier Payment, Batch ID# " & intScrollID
                                                End If
                                            End If 'blnDone
                                        End If '.InsertUpdateRecord
                                    End With 'MyDailyTrn
                                End If 'blnVchReqd
                            End If 'objBankPar.VaultMaintenanceReqd()
                        End If 'GetTellerGLAcno()
                    End If 'OptionId=12,13

                ' Rejects the daily entries behind this cashier row, then reverts the option and
                ' marks the row rejected.
                Case 7 'reject
                    ' An object is created when none exists, only to call the list and reject
                    ' methods.
                    If MyDailyTrn Is Nothing Then
                        MyDailyTrn = New bDailyTransactions
                    End If
                    ' When the old option was 9, the row stands for several entries, and each is
                    ' rejected separately.
                    If mvarOldOptionId = 9 Then
                        'consolidated cashier entry, do multiple rejects
                        dtTrans = MyDailyTrn.GetListForMultipleDepTakenFromCashier(mvarBranchCode, mvarTrnDate, mvarAuto, TransactionAuthoriseEnum.NA)
                        ' The rows are joined into one string, with "|" between records and "^"
                        ' between fields; the first field of each record is used as the daily auto
                        ' number.
                        strAccounts = GetStrings(dtTrans, "^", "|")
                        dblAccounts = Split(strAccounts, "|")
                        ' The loop stops one short of the last array element; for example
                        ' "101^500|102^700|" splits into three elements whose last is empty, so
                        ' only 101 and 102 are rejected.
                        For count = 0 To UBound(dblAccounts) - 1
                            dblAmounts = Split(dblAccounts(count), "^")
                            intDailyAuto = dblAmounts(0)
                            With MyDailyTrn
                                ' blnDone holds only the result of the last reject in the loop.
                                blnDone = .RejectTrn(mvarBranchCode, intDailyAuto, DeleteSourceEnum.CASHIER_CONS_REJECTION)
                            End With
                        Next count
                    Else
                        With MyDailyTrn
                            ' Single-entry path: rejects the daily record linked through
                            ' mvarDailyAuto.
                            blnDone = .RejectTrn(mvarBranchCode, mvarDailyAuto, DeleteSourceEnum.CASHIER_CONS_REJECTION)
                        End With
                    End If
                    'update option to old option, so that record get deleted, when finally made
                    mvarOptionID = mvarOldOptionId
                    ' rsMain is not reloaded here, so the caller must already hold the cashier row
                    ' in it.
                    With rsMain
                        .Rows(0).Item("Status") = CashierTransactionsStatusEnum.Detail_Entry_Rejected
                        .Rows(0).Item("OptionId") = mvarOptionID
                        blnDone = objDCashier.InsertUpdateRecord(rsMain)
                    End With

                ' Posts one credit per item of the consolidated cash collection, all joined to the
                ' first item's scroll and batch.
                Case 9 'cash consolidated entry
                    objMultipleCash = MyMultipleCash
                    ' The collection is indexed from 1 to Count; an empty collection posts nothing
                    ' and leaves blnDone True.
                    For i = 1 To objMultipleCash.Count
                        ' A new record for each item stops one item's fields from carrying over to
                        ' the next.
                        MyDailyTrn = New bDailyTransactions

                        With MyDailyTrn
                            .BranchCode = objMultipleCash.Item(i).MBranchCode
                            .AcNo = objMultipleCash.Item(i).MAcno
                            .Amount = objMultipleCash.Item(i).MAmount
                            ' The transaction type, credit side and currency are the same for all
                            ' items; account, amount, particulars, operator and node come from
                            ' each item.
                            .TrnType = TransactionTypeEnum.RECEIPT_THROUGH_CASH_INSTRUMENT
                            .Particulars = objMultipleCash.Item(i).MParticulars
                            .CrDr = TransactionNatureEnum.Credit
                            .CurrencyCode = CurrencyCode
                            ' Voucher type depends on the account's base type and scheme nature;
                            ' for the recurring-deposit case the item's deposit number is also
                            ' set.
                            If gBaseType(MyDailyTrn.AcNo) = 5 Then 'CDAccount
                                .VoucherType = VoucherTypesEnum.MATURED_DEPOSIT_COLLECTION
                            ElseIf gBaseType(MyDailyTrn.AcNo) = 6 And GetSchemeNature(Me(MyDailyTrn.AcNo)) = "R" Then 'RDAccount
                                .VoucherType = VoucherTypesEnum.COLLECTION_AGENT_COMMISSION
                                .DepositNumber = objMultipleCash.Item(i).MDepNo
                            Else
                                .VoucherType = VoucherTypesEnum.CashVoucher
                            End If

                            .VoucherTakenFrom = ModuleTypesEnum.CASHIERMODULE
                            .OperatorID = objMultipleCash.Item(i).MOpr
                            .EntryNode = objMultipleCash.Item(i).MEntryNode
                            ' Every item is tied to this cashier row and marked as having its
                            ' denominations entered.
                            .CashierAuto = Auto
                            .DenominationFlag = 1
                            .TrnDate = TrnDate
                            .TrnProcessType = TransProcessEnum.DEFERENCE
                            ' Items after the first are flagged MultiCashTrn and given the scroll
                            ' and batch returned by the earlier inserts; for example with three
                            ' items, item 1 gets scroll S and batch B, and items 2 and 3 are
                            ' inserted with S and B.
                            If i > 1 Then
                                .MultiCashTrn = True
                                .ScrollID = intScrollID
                                .TDBatchNumber = intBatchNo
                            End If

                            ' The first failed insert stops the loop and the Case, so items
                            ' already inserted remain and the cashier row is not updated.
                            If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                blnDone = False
                                Exit Select
                            Else
                                ' Captured after each successful insert so the next item joins the
                                ' same scroll and batch.
                                intScrollID = MyDailyTrn.ScrollID
                                intBatchNo = MyDailyTrn.TDBatchNumber
                            End If
                        End With
                    Next i

                    ' rsMain is used as already held, so the caller must have loaded the cashier
                    ' row.
                    If objMultipleCash.Count > 0 Then
                        rsMain.Rows(0).Item("ScrollID") = intScrollID
                        ' With a single item the cashier row also takes that item's account, daily
                        ' auto and deposit number; with several, only the ScrollID is linked.
                        If objMultipleCash.Count = 1 Then
                            rsMain.Rows(0).Item("AcNo") = MyDailyTrn.AcNo
                            rsMain.Rows(0).Item("DailyAuto") = MyDailyTrn.TrnAuto
                            rsMain.Rows(0).Item("DepositNumber") = MyDailyTrn.DepositNumber
                        End If

                        blnDone = objDCashier.InsertUpdateRecord(rsMain)
                    End If
                    ' The collection reference is released only when the loop ends normally,
                    ' because Exit Select skips this line.
                    objMultipleCash = Nothing

                ' Marks the token's authorised debit records whose denominations are not yet done,
                ' releases the token, and marks the cashier row authorised.
                Case 10 'adding token for cash-veruvali
                    objDTrns = New dDailytransactions
                    ' Only records that are NONDONE_DENO and AUTHORISED are returned, so records
                    ' already handled are not processed again.
                    dtTrans = objDTrns.GetMultipleDrRecordsByTokenID(BranchCode, TrnDate, TokenID, DenominationStatusEnum.NONDONE_DENO, TransactionAuthoriseEnum.AUTHORISED)
                    objDTrns = Nothing
                    ' No rows means the token is not released, the cashier row is not touched, and
                    ' blnDone stays True.
                    If dtTrans.Rows.Count > 0 Then
                        For Each drTokenTrns As DataRow In dtTrans.Rows
                            MyDailyTrn = New bDailyTransactions
                            If MyDailyTrn.GetRecord(BranchCode, TrnDate, drTokenTrns("Auto")) Then
                                ' Overwritten for each row, so the cashier row is linked to the
                                ' last row's ScrollID.
                                intScrollID = drTokenTrns("ScrollID")
                                MyDailyTrn.CashierAuto = Auto
                                MyDailyTrn.DenominationFlag = 1
                                MyDailyTrn.TrnProcessType = TransProcessEnum.CASHIER_DENO
                                MyDailyTrn.IsDenoEntryFromCashier = True
                                ' The update result is not checked, so one failed row does not
                                ' stop the loop or the token release.
                                MyDailyTrn.InsertUpdateRecord(DataUpdateEnum.Update)
                                MyDailyTrn.IsDenoEntryFromCashier = False
                            End If
                        Next
                        ReleaseToken(BranchCode, TokenID)

                        ' rsMain must already hold the cashier row, because it is changed here
                        ' without a reload.
                        rsMain.Rows(0).Item("Authorised") = 1
                        rsMain.Rows(0).Item("ScrollID") = intScrollID
                        blnDone = objDCashier.InsertUpdateRecord(rsMain)

                    End If

                ' Inserts the prepared MyDailyTrn already authorised, with the cashier as
                ' supervisor, and links it to the cashier row.
                Case 11 ' auto authorising token
                    With MyDailyTrn
                        .Authorised = 1
                        .Supervisor = CashierID
                        .AuthorisationNode = EntryNode
                        .TrnProcessType = TransProcessEnum.BATCHSETTLEMENT
                        ' The insert result is replaced by the cashier-row update just below, so
                        ' only that update decides blnDone.
                        blnDone = .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End With

                    With rsMain
                        ' rsMain is used without a reload and must already hold the cashier row.
                        .Rows(0).Item("ScrollID") = MyDailyTrn.ScrollID
                        .Rows(0).Item("DailyAuto") = MyDailyTrn.TrnAuto
                        blnDone = objDCashier.InsertUpdateRecord(rsMain)
                    End With

                ' Imprest (14) and imprest refill (15) post a nostro GL voucher and a teller GL
                ' voucher; refill may add exchange and income entries, and both update the
                ' currency-conversion object.
                Case 14, 15 ' Imprest, Imprest Re-Fill
                    'generate cashier and nostro gl account voucher
                    If MyDailyTrn Is Nothing Then MyDailyTrn = New bDailyTransactions
                    ' PLAcno and AuctionAcNo are read later in this Case and are given no other
                    ' value in it, so the refill income and exchange entries depend on what this
                    ' call leaves in them.
                    NostroGLAcno = GetNOSTROGLAcno(mvarCurrencyCode, PLAcno, AuctionAcNo)
                    blnVchReqd = False
                    ' A missing teller account or an unset teller-voucher flag appends an error to
                    ' ErrorStr and stops before anything is posted.
                    If GetTellerGLAcno(mvarCashierID, TellerGlAcno, , blnVchReqd) Then
                        If TellerGlAcno = 0 Then
                            ErrorStr = ErrorStr & " " & mvarCurrencyCode & " Teller GL A/c Not Set In User Master|"
                            blnDone = False
                            Exit Select
                        ElseIf Not blnVchReqd Then
                            ErrorStr = ErrorStr & " Teller Entry Not Set In Bank General Parameters"
                            blnDone = False
                            Exit Select
                        End If
                    End If
                    ' Without a nostro account for the currency nothing is posted and the error is
                    ' added to ErrorStr.
                    If NostroGLAcno = 0 Then
                        ErrorStr = ErrorStr & " " & mvarCurrencyCode & " NOSTRO GL A/c Not Set In Currency|"
                        blnDone = False
                    Else
                        With MyDailyTrn
                            .AcNo = NostroGLAcno
                            .BranchCode = mvarBranchCode
                            .TrnDate = mvarTrnDate
                            ' Imprest credits the nostro GL and refill debits it; the teller
                            ' voucher at the end takes the opposite side.
                            .CrDr = TransactionNatureEnum.Credit
                            If OptionId = 15 Then .CrDr = TransactionNatureEnum.Debit
                            .TrnType = TransactionTypeEnum.CASH
                            .Amount = mvarAmount
                            .VoucherType = VoucherTypesEnum.CashVoucher
                            .VoucherTakenFrom = ModuleTypesEnum.CASHIERMODULE
                            .CurrencyCode = mvarCurrencyCode
                            .CurrencyAmount = mvarCurrencyAmount
                            .CurrencyRate = mvarCurrencyRate
                            .OperatorID = mvarCashierID
                            ' Supervisor and authorisation node are set in both paths, but the
                            ' entry counts as authorised only when it is not diverted.
                            .Supervisor = mvarCashierID
                            .EntryNode = mvarEntryNode
                            .AuthorisationNode = mvarEntryNode
                            If Not DivertForAutho Then
                                .TrnProcessType = TransProcessEnum.BATCHSETTLEMENT
                                .Authorised = 1
                                .AuthorisationNode = EntryNode
                            Else
                                ' A diverted entry stays in DEFERENCE, and Authorised keeps
                                ' whatever value the object already had.
                                .TrnProcessType = TransProcessEnum.DEFERENCE
                            End If
                            .CashierAuto = mvarAuto
                            ' Particulars are saved before the insert so the teller voucher can
                            ' reuse them after the exchange and income legs replace them.
                            str = .Particulars
                            If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                ErrorStr = ErrorStr & "Error Generating Nostro GL A/c Entry|"
                                blnDone = False
                                Exit Select
                            Else
                                ' The nostro entry's amount, daily auto, scroll and batch are kept
                                ' for the teller voucher and the conversion record.
                                currAmount = .Amount
                                intDailyAuto = .TrnAuto
                                intScrollID = .ScrollID
                                intBatchNo = .TDBatchNumber

                                ' NotifyEventMsg is replaced here, and later legs append to it,
                                ' each part ending with "|".
                                NotifyEventMsg = "Nostro " & mvarCurrencyCode & " GL Voucher Generated, TransID# " & intDailyAuto & "|"

                                With rsMain

                                    ' This is the only Case that creates objDCashier when it is
                                    ' missing before reloading the cashier row.
                                    If IsNothing(objDCashier) Then objDCashier = New dCashierTransactions

                                    rsMain = objDCashier.GetRecord(mvarAuto, mvarTrnDate, mvarBranchCode)

                                    rsMain.Rows(0).Item("ScrollID") = MyDailyTrn.ScrollID
                                    rsMain.Rows(0).Item("DailyAuto") = MyDailyTrn.TrnAuto

                                    blnDone = objDCashier.InsertUpdateRecord(rsMain)

                                    ' Exposes the nostro entry's TrnAuto to the caller as
                                    ' DailyAuto.
                                    DailyAuto = MyDailyTrn.TrnAuto

                                End With

                                ' Exchange and income legs are posted only on a refill that is not
                                ' diverted and has a currency-conversion object.
                                If OptionId = 15 And (Not DivertForAutho) Then
                                    If Not MyTrnCurrConvObj Is Nothing Then
                                        ' The exchange-difference pair is posted only when
                                        ' DiffExchangeAmount is positive and an auction account
                                        ' exists; otherwise this pair is skipped without an error.
                                        If MyTrnCurrConvObj.DiffExchangeAmount > 0 Then
                                            If AuctionAcNo > 0 Then
                                                ' Each leg sets its own account, side, amount and
                                                ' type on the same object, so it follows the nostro
                                                ' insert above.
                                                .AcNo = NostroGLAcno
                                                .BranchCode = mvarBranchCode
                                                .TrnDate = mvarTrnDate
                                                ' The extra legs use CASH_CLOSING and
                                                ' BATCHSETTLEMENT and keep the currency fields from
                                                ' the nostro entry.
                                                .TrnType = TransactionTypeEnum.CASH_CLOSING
                                                .CrDr = TransactionNatureEnum.TrDr
                                                .Amount = MyTrnCurrConvObj.DiffExchangeAmount
                                                .CurrencyCode = mvarCurrencyCode
                                                ' CurrencyAmount is set equal to Amount for these
                                                ' legs.
                                                .CurrencyAmount = .Amount
                                                ' For example a difference of 12.50 on batch 4711
                                                ' posts a 12.50 TrDr to nostro and a 12.50 TrCr to
                                                ' the auction account, both with "Exchange on
                                                ' Currency Conversion Against Batch# 4711".
                                                .Particulars = "Exchange on Currency Conversion Against Batch# " & intBatchNo
                                                .TrnProcessType = TransProcessEnum.BATCHSETTLEMENT
                                                ' When either leg fails, the Case ends with the
                                                ' error in ErrorStr, and legs already inserted stay
                                                ' in place.
                                                If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                                    ErrorStr = ErrorStr & "Error Generating Income On Currency Dr Nostro GL A/c Entry|"
                                                    blnDone = False
                                                    Exit Select
                                                Else
                                                    NotifyEventMsg = NotifyEventMsg & "Dr Nostro GL Voucher Against Exchange On " & mvarCurrencyCode & " Generated, TransID# " & .TrnAuto & "|"
                                                    .AcNo = AuctionAcNo
                                                    .TrnType = TransactionTypeEnum.CASH_CLOSING
                                                    .CrDr = TransactionNatureEnum.TrCr
                                                    .Amount = MyTrnCurrConvObj.DiffExchangeAmount
                                                    .CurrencyCode = mvarCurrencyCode
                                                    .CurrencyAmount = .Amount
                                                    .Particulars = "Exchange on Currency Conversion Against Batch# " & intBatchNo
                                                    .TrnProcessType = TransProcessEnum.BATCHSETTLEMENT
                                                    If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                                        ErrorStr = ErrorStr & "Error Generating Income On Currency Cr GL A/c Entry|"
                                                        blnDone = False
                                                        Exit Select
                                                    Else
                                                        NotifyEventMsg = NotifyEventMsg & "Cr Voucher Against Exchange On " & mvarCurrencyCode & " Generated, TransID# " & .TrnAuto & "|"
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' The income pair needs a non-zero DecimalAmount, which
                                        ' may be negative, and a P&L account; the amount is posted
                                        ' as it stands.
                                        If MyTrnCurrConvObj.DecimalAmount <> 0 Then
                                            If PLAcno <> 0 Then
                                                .AcNo = NostroGLAcno
                                                .BranchCode = mvarBranchCode
                                                .TrnDate = mvarTrnDate
                                                .TrnType = TransactionTypeEnum.CASH_CLOSING
                                                ' The nostro side is debited and the P&L account
                                                ' credited for the same DecimalAmount.
                                                .CrDr = TransactionNatureEnum.TrDr
                                                .Amount = MyTrnCurrConvObj.DecimalAmount
                                                .CurrencyCode = mvarCurrencyCode
                                                .CurrencyAmount = .Amount
                                                .Particulars = "Income on Currency Conversion Against Batch# " & intBatchNo
                                                .TrnProcessType = TransProcessEnum.BATCHSETTLEMENT
                                                If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                                    ErrorStr = ErrorStr & "Error Generating Income On Currency Dr Nostro GL A/c Entry|"
                                                    blnDone = False
                                                    Exit Select
                                                Else
                                                    NotifyEventMsg = NotifyEventMsg & "Dr Nostro GL Voucher Against Income On " & mvarCurrencyCode & " Generated, TransID# " & .TrnAuto & "|"
                                                    ' The second leg moves to the P&L account; the text
                                                    ' in particulars is the same as the first leg's.
                                                    .AcNo = PLAcno
                                                    .TrnType = TransactionTypeEnum.CASH_CLOSING
                                                    .CrDr = TransactionNatureEnum.TrCr
                                                    .Amount = MyTrnCurrConvObj.DecimalAmount
                                                    .CurrencyCode = mvarCurrencyCode
                                                    .CurrencyAmount = .Amount
                                                    .Particulars = "Income on Currency Conversion Against Batch# " & intBatchNo
                                                    .TrnProcessType = TransProcessEnum.BATCHSETTLEMENT
                                                    ' A failure here leaves the nostro debit and any
                                                    ' exchange legs already posted.
                                                    If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                                        ErrorStr = ErrorStr & "Error Generating Income On Currency Cr GL A/c Entry|"
                                                        blnDone = False
                                                        Exit Select
                                                    Else
                                                        NotifyEventMsg = NotifyEventMsg & "Cr PL Voucher Against Income On " & mvarCurrencyCode & " Generated, TransID# " & .TrnAuto & "|"
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If 'OptionId=15 and not Diverted
                                'generate teller gl a/c entry
                                .Particulars = str
                                ' Particulars are restored first; the teller voucher is generated
                                ' only when the entry is not diverted, and diverted imprest
                                ' entries get no teller leg here.
                                If Not DivertForAutho Then
                                    ' Imprest debits the teller GL and refill credits it; the
                                    ' scroll passed is 0, the batch is the nostro entry's batch,
                                    ' and its daily auto is passed as well.
                                    blnRetFlag = .GenerateTellerAcEntry(mvarBranchCode, mvarTrnDate, _
                                                                        TellerGlAcno, IIf(OptionId = 14, TransactionNatureEnum.Debit, _
                                                                                          TransactionNatureEnum.Credit), _
                                                                        mvarAmount, 0, intBatchNo, mvarEntryNode, mvarCashierID, intDailyAuto, 0, 0)
                                    ' A failed teller voucher ends the Case before the conversion
                                    ' object is updated.
                                    If Not blnRetFlag Then
                                        ErrorStr = ErrorStr & "Error Generating Teller Voucher|"
                                        blnDone = False
                                        Exit Select
                                    End If
                                End If
                            End If
                        End With

                        ' For imprest, the currency-conversion record is saved even when diverted,
                        ' linked to this cashier row and to the nostro scroll and batch.
                        If OptionId = 14 Then 'Imprest
                            If Not MyTrnCurrConvObj Is Nothing Then
                                With MyTrnCurrConvObj
                                    .ReceiptCashierAuto = mvarAuto
                                    .ScrollID = intScrollID
                                    .TDBatchNumber = intBatchNo
                                    ' Status and PaymentDone start at 0; the refill path later
                                    ' marks the payment as done.
                                    .Status = 0
                                    .PaymentDone = 0
                                    ' blnDone takes the conversion save result, replacing the
                                    ' cashier-row update result.
                                    blnDone = .InsertUpdateRecord(DataUpdateEnum.Insert)
                                End With
                                ' When an auction is linked, the direct-pass settlement update is
                                ' used for undiverted entries and the plain settlement update for
                                ' diverted ones.
                                If MyTrnCurrConvObj.auctionauto > 0 Then
                                    If Not DivertForAutho Then
                                        MyTrnCurrConvObj.UpdateauctionSettlementforDirectPass(MyTrnCurrConvObj.auctionauto, MyTrnCurrConvObj.Auctiondate, _
                                                                 MyTrnCurrConvObj.AuctionNumber, MyTrnCurrConvObj.Amount, MyTrnCurrConvObj.SettleType)

                                    Else
                                        MyTrnCurrConvObj.UpdateauctionSettlement(MyTrnCurrConvObj.auctionauto, MyTrnCurrConvObj.Auctiondate, _
                                                                 MyTrnCurrConvObj.AuctionNumber, MyTrnCurrConvObj.Amount, MyTrnCurrConvObj.SettleType)
                                    End If
                                End If
                            End If
                        End If
                        ' A refill marks the conversion record identified by AutoID as paid
                        ' against this cashier row.
                        If OptionId = 15 Then
                            'payment for imprest refill
                            If Not MyTrnCurrConvObj Is Nothing Then
                                With MyTrnCurrConvObj
                                    blnDone = .UpdatePaymentStatus_Done(mvarBranchCode, .AutoID, _
                                                                        .TrnDate, mvarAuto)
                                End With
                            End If
                        End If
                    End If

                ' Auction receive (18) or payment (19): posts an auction GL voucher, a teller GL
                ' voucher and the receive or payment details on the selected bid.
                Case 18, 19  'auction
                    'generate cashier and G&L A/c account voucher

                    If MyDailyTrn Is Nothing Then MyDailyTrn = New bDailyTransactions
                    ' The auction GL account is looked up by currency; zero stops the Case with an
                    ' error below.
                    AuctionAcNo = GetAuctionGLAcno(mvarCurrencyCode)

                    blnVchReqd = False
                    ' Only a missing teller account is treated as an error here; unlike Cases 14
                    ' and 15, the teller-voucher flag is not checked.
                    If GetTellerGLAcno(mvarCashierID, TellerGlAcno, , blnVchReqd) Then
                        If TellerGlAcno = 0 Then
                            ErrorStr = ErrorStr & " " & mvarCurrencyCode & " Teller GL A/c Not Set In User Master|"
                            blnDone = False
                            Exit Select
                        End If
                    End If

                    If AuctionAcNo = 0 Then
                        ErrorStr = ErrorStr & " " & mvarCurrencyCode & " Auctoin GL A/c Not Set In Currency|"
                        blnDone = False
                        Exit Select
                    End If

                    ' The auction GL voucher is tied to this cashier row through CashierAuto.
                    With MyDailyTrn
                        .CashierAuto = Auto
                        .AcNo = AuctionAcNo
                        .BranchCode = mvarBranchCode
                        .TrnDate = mvarTrnDate
                        ' Option 18 credits the auction GL and debits the teller GL; option 19
                        ' does the reverse.
                        If OptionId = 18 Then 'money out of vault
                            .CrDr = TransactionNatureEnum.Credit
                        ElseIf OptionId = 19 Then 'money put in vault
                            .CrDr = TransactionNatureEnum.Debit
                        End If
                        .TrnType = TransactionTypeEnum.CASH
                        .Amount = mvarAmount
                        .VoucherType = VoucherTypesEnum.CashVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.CASHIERMODULE
                        .CurrencyCode = mvarCurrencyCode
                        .CurrencyAmount = mvarCurrencyAmount
                        .CurrencyRate = mvarCurrencyRate
                        .OperatorID = mvarCashierID

                        .EntryNode = mvarEntryNode
                        ' Undiverted entries are authorised at once with the cashier as
                        ' supervisor; diverted ones stay in DEFERENCE.
                        If Not DivertForAutho Then
                            .Supervisor = CashierID
                            .TrnProcessType = TransProcessEnum.BATCHSETTLEMENT
                            .Authorised = 1
                            .AuthorisationNode = mvarEntryNode
                        Else
                            .TrnProcessType = TransProcessEnum.DEFERENCE
                        End If
                        ' MYTrnSelectedBidObj is read here, so it must be set before an auction
                        ' option reaches this point; the auction and licence numbers are appended
                        ' to any existing particulars.
                        .Particulars = .Particulars & "  Auction No. " & MYTrnSelectedBidObj.AuctionNumber & " And License Number : " & MYTrnSelectedBidObj.LicenseNumber
                        ' The combined text is saved, although the teller voucher below is
                        ' generated without restoring it.
                        str = .Particulars

                        ' A failed insert stops before the cashier row, teller voucher or bid are
                        ' touched.
                        If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            ErrorStr = ErrorStr & "Error Generating Nostro GL A/c Entry|"
                            blnDone = False
                            Exit Select
                        Else
                            currAmount = .Amount
                            intDailyAuto = .TrnAuto
                            intScrollID = .ScrollID
                            intBatchNo = .TDBatchNumber

                            ' NotifyEventMsg is replaced with the auction voucher message.
                            NotifyEventMsg = "Auction " & mvarCurrencyCode & " GL Voucher Generated, TransID# " & intDailyAuto & "|"

                            With rsMain
                                ' The cashier row is reloaded and linked to the auction voucher.
                                rsMain = objDCashier.GetRecord(mvarAuto, mvarTrnDate, mvarBranchCode)

                                rsMain.Rows(0).Item("ScrollID") = MyDailyTrn.ScrollID
                                rsMain.Rows(0).Item("DailyAuto") = MyDailyTrn.TrnAuto

                                blnDone = objDCashier.InsertUpdateRecord(rsMain)

                                ' DailyAuto is set before the bid update, which copies it into the
                                ' bid's receive or payment fields.
                                DailyAuto = MyDailyTrn.TrnAuto

                            End With

                            'generate teller gl a/c entry
                            blnRetFlag = .GenerateTellerAcEntry(mvarBranchCode, mvarTrnDate, _
                                                                TellerGlAcno, IIf(OptionId = 18, TransactionNatureEnum.Debit, TransactionNatureEnum.Credit), mvarAmount, _
                                                                0, intBatchNo, mvarEntryNode, mvarCashierID, intDailyAuto, 0, 0)
                            ' The teller voucher is generated whether or not the entry is
                            ' diverted; if it fails, the bid is not updated and the error goes
                            ' into ErrorStr.
                            If Not blnRetFlag Then
                                ErrorStr = ErrorStr & "Error Generating Teller Voucher|"
                                blnDone = False
                                Exit Select
                            Else

                                ' The bid receives the receive details for option 18 or the
                                ' payment details for option 19.
                                If Not MYTrnSelectedBidObj Is Nothing Then

                                    ' Receive side: links the auction voucher, cashier row, date,
                                    ' node and operator to the bid.
                                    If OptionId = 18 Then
                                        ' receive
                                        If Not MYTrnSelectedBidObj Is Nothing Then
                                            With MYTrnSelectedBidObj
                                                .ReceiveDailyAuto = DailyAuto
                                                .ReceiveCashierAuto = Auto
                                                .ReceiveDate = TrnDate
                                                .ReceiveNode = EntryNode
                                                .ReceiveOpr = CashierID
                                                ' Undiverted entries also record the supervisor and
                                                ' authorisation node and set IsReceive to 2;
                                                ' diverted entries set it to 1.
                                                If Not DivertForAutho Then
                                                    .ReceiveSpr = CashierID
                                                    .AuthoReceiveNode = EntryNode
                                                    .AuthoReceiveDate = TrnDate
                                                    .IsReceive = 2
                                                Else
                                                    .IsReceive = 1
                                                End If
                                                blnDone = .InsertUpdateRecord(DataUpdateEnum.Update)
                                            End With
                                        End If
                                    End If
                                    ' Payment side, with the same pattern as receive but writing
                                    ' the payment fields and IsPayment.
                                    If OptionId = 19 Then
                                        ' payment
                                        If Not MYTrnSelectedBidObj Is Nothing Then
                                            With MYTrnSelectedBidObj
                                                .PaymentDailyAuto = DailyAuto
                                                .PaymentCashierAuto = Auto
                                                .PaymentDate = TrnDate
                                                .PaymentNode = EntryNode
                                                .PaymentOpr = CashierID
                                                If Not DivertForAutho Then
                                                    .PaymentSpr = CashierID
                                                    .AuthoPaymentNode = EntryNode
                                                    .AuthoPaymentDate = TrnDate
                                                    ' IsPayment is 2 for entries authorised directly and
                                                    ' 1 for diverted ones.
                                                    .IsPayment = 2
                                                Else
                                                    .IsPayment = 1
                                                End If
                                                ' blnDone becomes the bid update result, replacing
                                                ' the cashier-row update result.
                                                blnDone = .InsertUpdateRecord(DataUpdateEnum.Update)
                                            End With
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End With

            End Select

            ' Returns the last value given to blnDone by whichever Case ran.
            Return blnDone

        Catch ex As Exception
            ' Every exception is wrapped by LANVOVEXError with this method's name and gModuleName,
            ' and the wrapped error is what gets thrown.
            Throw LANVOVEXError(ex, "UpdateDailyTransactions", gModuleName)
        Finally
            ' Data objects are released whether the method returns or throws.
            objDTrns = Nothing
            objDAccounts = Nothing
        End Try

    End Function
#End Region

End Class
