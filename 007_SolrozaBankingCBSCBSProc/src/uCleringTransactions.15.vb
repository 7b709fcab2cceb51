' Supports clearing transactions by posting system-generated voucher legs for a few situations:
' reversing interest and charge receivables on an account, writing recovered loan amounts back to
' a loan detail record, applying debit interest to one account up to the day before the working
' date, and realising or returning an OCC/OBC purchased bill. Each voucher routine fills one
' transaction object and saves it several times, changing only some fields between saves, so
' unchanged fields carry into the next leg. Operator, entry node, scroll, batch and branch values
' come from members of the shared class. Every method wraps any exception through LANVOVEXError,
' passing its own name and g_modName.
Imports System.Configuration
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Partial Public Class uCleringTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Posts a receivable reversal for one account row in up to five legs: credit the party, debit
    ''' the party, optionally credit the interest P&amp;L account, optionally debit the payable GL,
    ''' and always credit the receivable GL. Every leg uses decVchAmt. bytIntIndtype selects the
    ''' label and transaction types, and bytBaseType selects contra or transfer vouchers for
    ''' charges.
    ''' </summary>
    Private Sub subGenVoucher(ByVal objDailyTrn As bDailyTransactions, ByVal dblGlPayableacno As Double, ByVal dblReceivableGlacno As Double, ByVal dblIntPlAcno As Double, ByVal decVchAmt As Decimal, ByVal bytIntIndtype As Byte, ByVal drTrnRow As DataRow, ByVal bytBaseType As Byte)

        Try
            Dim lngBankNature As BankNatureEnum
            ' The bank nature is read once here; the later leg conditions test this value.
            lngBankNature = GetBankNature()

            ' vchPart becomes the particulars text of every leg. Types outside 1 to 10 leave it
            ' unassigned.
            Dim vchPart As String
            If lngBankNature = BankNatureEnum.Bank Then
                If bytIntIndtype = 1 Then
                    vchPart = "OD Interest"
                ElseIf bytIntIndtype = 2 Then
                    vchPart = "Extra Interest"
                ElseIf bytIntIndtype = 3 Then
                    vchPart = "Other Charges"
                ElseIf bytIntIndtype = 4 Then
                    vchPart = "NPA Interest"
                ElseIf bytIntIndtype = 5 Then
                    If GetBankNature() = BankNatureEnum.CooperativeMillsSamiti Then
                        vchPart = "Notice Charges"
                    Else
                        vchPart = "Insurance Charges"
                    End If
                ElseIf bytIntIndtype = 6 Then
                    vchPart = "Current OD Interest"
                ElseIf bytIntIndtype = 7 Then
                    vchPart = "Current Extra Interest"
                ElseIf bytIntIndtype = 8 Then
                    vchPart = "Current Charges"
                ElseIf bytIntIndtype = 9 Then
                    vchPart = "Current Appraisal Charges"
                    ' Type 9 keeps its own label but is treated as type 8 from here on. For
                    ' example, an appraisal charge posts exactly like current charges and skips
                    ' the receivable-date update.
                    bytIntIndtype = 8
                ElseIf bytIntIndtype = 10 Then
                    vchPart = "Current Notice Charges"
                    bytIntIndtype = 8
                End If
            Else
                If bytIntIndtype = 1 Then
                    ' Appending "" turns a missing BankShortName setting into an empty string, so
                    ' ToUpper does not fail on Nothing.
                    If (ConfigurationManager.AppSettings.Get("BankShortName") & "").ToUpper = "MIDETIA" Then
                        vchPart = "OD Interest"
                    Else
                        vchPart = "Interest"
                    End If
                ElseIf bytIntIndtype = 2 Then
                    If (ConfigurationManager.AppSettings.Get("BankShortName") & "").ToUpper = "MIDETIA" Then
                        vchPart = "Penal OD Interest"
                    Else
                        vchPart = "Penal Interest"
                    End If
                ElseIf bytIntIndtype = 3 Then
                    If (ConfigurationManager.AppSettings.Get("BankShortName") & "").ToUpper = "MIDETIA" Then
                        vchPart = "Other Charges"
                    Else
                        vchPart = "Charges"
                    End If
                ElseIf bytIntIndtype = 4 Then
                    vchPart = "NPA Interest"
                ElseIf bytIntIndtype = 5 Then
                    If GetBankNature() = BankNatureEnum.CooperativeMillsSamiti Then
                        vchPart = "Notice Charges"
                    Else
                        If (ConfigurationManager.AppSettings.Get("BankShortName") & "").ToUpper = "MIDETIA" Then
                            vchPart = "Recovery Charges"
                        Else
                            vchPart = "Insurance Charges"
                        End If
                    End If
                ElseIf bytIntIndtype = 6 Then
                    If (ConfigurationManager.AppSettings.Get("BankShortName") & "").ToUpper = "MIDETIA" Then
                        vchPart = "Current Interest"
                    Else
                        vchPart = "Interest"
                    End If
                ElseIf bytIntIndtype = 7 Then
                    vchPart = "Penal Interest"
                ElseIf bytIntIndtype = 8 Then
                    If (ConfigurationManager.AppSettings.Get("BankShortName") & "").ToUpper = "MIDETIA" Then
                        vchPart = "Current Charges"
                    Else
                        vchPart = "Charges"
                    End If
                ElseIf bytIntIndtype = 9 Then
                    vchPart = "Current Appraisal Charges"
                    bytIntIndtype = 8
                ElseIf bytIntIndtype = 10 Then
                    vchPart = "Current Notice Charges"
                    bytIntIndtype = 8
                End If
            End If
            ' Only types 1 to 5 stamp the account's last receivable recovery date with
            ' WorkingDate. The current types 6 to 10 leave it unchanged.
            If bytIntIndtype = 1 OrElse bytIntIndtype = 2 OrElse bytIntIndtype = 3 OrElse bytIntIndtype = 4 OrElse bytIntIndtype = 5 Then
                Dim dAc As New dAccountMaster
                dAc.UpdateAcLastReceivableRecDate(drTrnRow("Acno"), WorkingDate)
                dAc = Nothing
            End If
            Dim lngBaseType As Integer
            lngBaseType = gBaseType(drTrnRow("Acno"))

            ' The ByVal parameter is replaced with a fresh object, so the caller's instance is
            ' untouched. This one object is reused for every leg below, so Amount, ScrollID,
            ' batch, operator and node values set here apply to all legs.
            objDailyTrn = New bDailyTransactions
            With objDailyTrn
                .AcNo = drTrnRow("Acno")
                .CrDr = TransactionNatureEnum.Credit
                ' Types 8, 9 and 10 match no branch, so this leg keeps whatever TrnType the fresh
                ' object holds.
                If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then
                    .TrnType = TransactionEnum.InterestReceivable
                ElseIf bytIntIndtype = 3 Then
                    .TrnType = TransactionEnum.ChargesPayable
                ElseIf bytIntIndtype = 5 Then
                    .TrnType = TransactionEnum.PLTransfer
                End If
                .Amount = decVchAmt
                .Particulars = vchPart

                If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then
                    .VoucherType = VoucherTypesEnum.JV_InterestReceivableCompounding
                ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Then
                    ' Only base types 5 and 4 get a voucher type for charges. Any other base type
                    ' leaves it as it is.
                    If bytBaseType = 5 Then
                        .VoucherType = VoucherTypesEnum.ContraVoucher
                    ElseIf bytBaseType = 4 Then
                        .VoucherType = VoucherTypesEnum.TransferVoucher
                    End If
                End If

                ' Both branches end up with the account's own branch code, whatever branch the row
                ' carries.
                If gBranchCode(drTrnRow("Acno")) <> drTrnRow("Branchcode") Then
                    .BranchCode = gBranchCode(drTrnRow("Acno"))
                Else
                    .BranchCode = drTrnRow("Branchcode")
                End If

                .VoucherTakenFrom = ModuleTypesEnum.Receivable
                .ScrollID = ScrollID
                .TDBatchNumber = TDBatchNumber
                .OperatorID = Operator_Renamed

                .AuthorisationNode = EntryNode
                .EntryNode = EntryNode
                .Supervisor = Operator_Renamed
                .SystemGenerated = 1
            End With
            sSaveDailyTrn(objDailyTrn)

            ' The debit on the same party account offsets the credit just saved. Fields not
            ' assigned here, such as TrnType and VoucherType for type 8, keep the credit leg's
            ' values.
            With objDailyTrn
                .AcNo = drTrnRow("Acno")
                .CrDr = TransactionNatureEnum.Debit
                If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then
                    .TrnType = TransactionEnum.InterestPayable
                ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Then
                    .TrnType = TransactionEnum.OtherChargesPayable
                End If
                .Particulars = vchPart & " Party Effect"
                If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then
                    ' Within this branch only 1 and 2 get special payable voucher types. Types 4,
                    ' 6 and 7 fall to JournalVoucher.
                    If bytIntIndtype = 1 Then
                        .VoucherType = VoucherTypesEnum.TP_OD_InterestPayable
                    ElseIf bytIntIndtype = 2 Then
                        .VoucherType = VoucherTypesEnum.TP_InterestPayable_PM
                    ElseIf bytIntIndtype = 3 Then
                        .VoucherType = VoucherTypesEnum.ContraVoucher
                    Else
                        .VoucherType = VoucherTypesEnum.JournalVoucher
                    End If
                ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Then
                    If bytBaseType = 5 Then
                        .VoucherType = VoucherTypesEnum.ContraVoucher
                    ElseIf bytBaseType = 4 Then
                        .VoucherType = VoucherTypesEnum.TransferVoucher
                    End If
                    .SystemGenerated = 1
                End If

            End With
            sSaveDailyTrn(objDailyTrn)
            ' And binds tighter than Or in VB, so this reads: types 1, 2, 4, 6, 7 or 8; type 5
            ' only for CooperativeMillsSamiti; type 3 only for SahakariBank. For example, type 5
            ' at a Bank posts no P&L credit.
            If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 5 And lngBankNature = BankNatureEnum.CooperativeMillsSamiti Or bytIntIndtype = 6 Or bytIntIndtype = 7 Or bytIntIndtype = 8 Or bytIntIndtype = 3 And lngBankNature = BankNatureEnum.SahakariBank Then
                With objDailyTrn
                    .AcNo = dblIntPlAcno
                    .CrDr = TransactionNatureEnum.Credit
                    If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then
                        .TrnType = TransactionEnum.InterestPayable
                    ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Or bytIntIndtype = 8 Then
                        .TrnType = TransactionEnum.OtherChargesPayable
                    End If
                    ' The party account number is appended so the P&L entry can be traced back to
                    ' its source account.
                    .Particulars = vchPart & " Pl Credit For A/c :" & drTrnRow("Acno")
                    If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 6 Or bytIntIndtype = 7 Then
                        ' Both base types get the same voucher type here. Other base types keep
                        ' the previous leg's voucher type.
                        If bytBaseType = 5 Then
                            .VoucherType = VoucherTypesEnum.TP_OD_InterestPayable
                        ElseIf bytBaseType = 4 Then
                            .VoucherType = VoucherTypesEnum.TP_OD_InterestPayable
                        End If
                    ElseIf bytIntIndtype = 3 Or bytIntIndtype = 5 Then
                        If bytBaseType = 5 Then
                            .VoucherType = VoucherTypesEnum.ContraVoucher
                        ElseIf bytBaseType = 4 Then
                            .VoucherType = VoucherTypesEnum.TransferVoucher
                        End If
                    ElseIf bytIntIndtype = 8 Then
                        .VoucherType = VoucherTypesEnum.JournalVoucher
                    End If
                    .SystemGenerated = 1
                End With
                sSaveDailyTrn(objDailyTrn)
            End If

            ' By the same precedence: types 1, 2, 4, 6 or 7; type 5 unless the nature is Bank;
            ' type 3 only for SahakariBank. Type 8 is absent, so current charges never debit the
            ' payable GL.
            If bytIntIndtype = 1 Or bytIntIndtype = 2 Or bytIntIndtype = 4 Or bytIntIndtype = 5 And Not lngBankNature = BankNatureEnum.Bank Or bytIntIndtype = 6 Or bytIntIndtype = 7 Or bytIntIndtype = 3 And lngBankNature = BankNatureEnum.SahakariBank Then
                With objDailyTrn
                    .AcNo = dblGlPayableacno
                    .CrDr = TransactionNatureEnum.Debit
                    ' The GL legs use GLOpening as their transaction type, in place of the
                    ' account-specific types used on the party legs.
                    .TrnType = TransactionEnum.GLOpening
                    .Particulars = vchPart & " Payable Revers For A/c " & drTrnRow("Acno")
                    .VoucherType = VoucherTypesEnum.JournalVoucher
                    .SystemGenerated = 1
                End With
                sSaveDailyTrn(objDailyTrn)
            End If
            ' This receivable GL credit is saved for every type and bank nature, and it inherits
            ' SystemGenerated and the other fields from the earlier legs.
            With objDailyTrn
                .AcNo = dblReceivableGlacno
                .CrDr = TransactionNatureEnum.Credit
                .TrnType = TransactionEnum.GLOpening
                .Particulars = vchPart & " Receivable Revers"
                .VoucherType = VoucherTypesEnum.JournalVoucher
            End With
            sSaveDailyTrn(objDailyTrn)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "subGenVoucher", g_modName)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Writes the four recovered amounts (principal, charges, interest, penal) from the row into
    ''' the matching loan detail record. Returns the update result, or False when no record matches.
    ''' </summary>
    Private Function UpdateTrnLoanDetailsForRecPay(ByVal rsLoan As DataRow) As Boolean
        Dim objTrnLoanDetails As New bTrnLoanDetails
        Try
            objTrnLoanDetails = New bTrnLoanDetails
            ' The record is keyed by value date, ValueAuto and branch. When there is no match, the
            ' function's default False is returned.
            If objTrnLoanDetails.GetRecord(rsLoan("ValueDate"), rsLoan("ValueAuto"), rsLoan("BranchCode")) Then
                With objTrnLoanDetails
                    .RecPrinciple = rsLoan("LoanRecPrinciple")
                    .RecCharges = rsLoan("LoanRecCharges")
                    .RecInterest = rsLoan("LoanRecInterest")
                    .RecPenal = rsLoan("LoanRecPenal")
                    UpdateTrnLoanDetailsForRecPay = .InsertUpdateRecord(DataUpdateEnum.Update)
                End With
            End If
            objTrnLoanDetails = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateTrnLoanDetailsForRecPay", g_modName)
        Finally
            objTrnLoanDetails = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Calculates debit and penal interest for a single account up to the day before dtWorkingDate,
    ''' returns them through the ByRef arguments, and then applies the debit interest for that
    ''' account.
    ''' </summary>
    Private Sub ApplyDebitInterestTillDate(ByVal dtWorkingDate As Date, ByVal dblAcno As Double, ByVal bytBaseType As Byte, ByRef decDebitInterest As Decimal, ByRef decPenalInterest As Decimal)
        Dim objIntApp As New bIntApply
        Dim objCCod As New bCCODIntCal
        Dim objLoanCal As bLoanIntCal
        Try
            ' Base type 5 uses the loan calculator and base type 4 the CC/OD calculator. For any
            ' other base type both outputs are left unchanged.
            If bytBaseType = 5 Then
                objLoanCal = New bLoanIntCal
                With objLoanCal
                    ' The end date is one day before the working date. For example, a working date
                    ' on the 1st gives the last day of the previous month.
                    .EndDate = DateAdd(DateInterval.Day, -1, dtWorkingDate)
                    .EndNo = dblAcno
                    .AllowPrinting = 0
                    .UserEndDate = DateAdd(DateInterval.Day, -1, dtWorkingDate)
                    .UserEndNo = dblAcno
                    ' For loans the user start date is the working date itself, whereas the CC/OD
                    ' branch below uses the day before.
                    .UserStartDate = dtWorkingDate
                    .UserStartNo = dblAcno
                    .PartyEffect = 1
                    .PrintCombinedInt = 0
                    .CreateProdTable = 0
                    .ChkValueDate = False
                    .AllowPrinting = 0
                    .ChkDebit = 1
                    Dim drLoan As DataRow
                    ' The same branch, account number and account type are passed as both range
                    ' bounds, so the calculation covers just this account.
                    drLoan = .sSetdataRowForLoanInt(dtWorkingDate, gBranchCode(dblAcno), gBranchCode(dblAcno), GetDoubleValue(dblAcno), GetDoubleValue(dblAcno), gAccountType(dblAcno), gAccountType(dblAcno), False, False, 1, False)
                    .drLoan = drLoan
                    .fFindLoanInt(dblAcno, False)
                    ' These results are the net amounts the calculator found for the account.
                    decDebitInterest = .NetDrIntCalculated
                    decPenalInterest = .NetPnlIntCalculated
                End With
            ElseIf bytBaseType = 4 Then
                objCCod = New bCCODIntCal
                With objCCod
                    .EndDate = DateAdd(DateInterval.Day, -1, dtWorkingDate)
                    .EndNo = dblAcno
                    .AllowPrinting = 0
                    .UserEndDate = DateAdd(DateInterval.Day, -1, dtWorkingDate)
                    .UserEndNo = dblAcno
                    ' Start and end dates are both the day before the working date for CC/OD
                    ' accounts.
                    .UserStartDate = DateAdd(DateInterval.Day, -1, dtWorkingDate)
                    .UserStartNo = dblAcno
                    .PartyEffect = 1
                    .PrintCombinedInt = 0
                    .CreateProdTable = 0
                    .ChkValueDate = False
                    .AllowPrinting = 0
                    .ChkDebit = 1
                    Dim drLoan As DataRow
                    drLoan = .sSetdataRowForAdvInt(dtWorkingDate, gBranchCode(dblAcno), gBranchCode(dblAcno), GetDoubleValue(dblAcno), GetDoubleValue(dblAcno), gAccountType(dblAcno), gAccountType(dblAcno), False, False, 2)
                    .drLoan = drLoan
                    .fFindLoanInt(dblAcno, False)
                    decDebitInterest = .NetDrIntCalculated
                    decPenalInterest = .NetPnlIntCalculated
                End With
            End If


            ' Interest application runs whatever the base type, limited to this one account
            ' through ConsiderRange and the matching from/to bounds.
            With objIntApp
                .txtFromBr = gBranchCode(dblAcno)
                .txtToBr = gBranchCode(dblAcno)
                .txtFromAcNo = dblAcno
                .txtToAcNo = dblAcno
                ' Applying on the day before keeps the applied entry in line with the calculation
                ' end date above.
                .ApplyDate = DateAdd(DateInterval.Day, -1, dtWorkingDate)
                .OperatorID = mvarOperator
                .EntryNode = mvarEntryNode
                .ConsiderRange = True
                .ChkApplyDrInt = 1
                .mVarWorkingDate = dtWorkingDate
                .mvarBasetype = bytBaseType
                .dblTDBatchNumber = TDBatchNumber
                ' The account type is passed as both type bounds; the empty string and
                ' Date.MinValue arguments leave the other filters unset.
                .fBrAcTypeWise(gAccountType(dblAcno), gAccountType(dblAcno), "", False, Date.MinValue, Date.MinValue)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyDebitInterestTillDate", g_modName)
        Finally
            objCCod = Nothing
            objLoanCal = Nothing
            objIntApp = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Realises a purchased OCC/OBC bill: it debits the clearing row's account for the full amount,
    ''' credits any excess over the purchase amount to the bill's party account, credits the
    ''' purchase GL with the purchase amount, and then marks the bill realised. Returns False if the
    ''' bill is not found or any insert fails.
    ''' </summary>
    Private Function GenerateLCPVoucher(ByVal mBranchCode As Integer, ByVal mLCPCode As Integer, ByVal mLCPYear As Integer, ByVal mLCPNo As Integer, ByVal Dr As DataRow) As Boolean
        Try
            GenerateLCPVoucher = True
            Dim cocc As New bOCC
            ' The lookup takes the number before the year, unlike the order of this method's
            ' parameters.
            If cocc.GetRecord(mBranchCode, mLCPCode, mLCPNo, mLCPYear) Then
                Dim lcpCtrl As New bBillsControl
                Dim chColl As New bDailyTransactions
                ' The bills control record for the code supplies the purchase GL account used in
                ' the last leg.
                lcpCtrl.GetRecord(mLCPCode)
                With chColl
                    .BranchCode = Dr("branchCode")
                    .AcNo = Dr("Acno")
                    .Amount = Dr("Amount")
                    .VoucherType = Dr("VoucherType")
                    .VoucherTakenFrom = ModuleTypesEnum.DealWithBankAE
                    .TrnType = TransactionEnum.GLOpening
                    .CrDr = TransactionNatureEnum.Debit
                    .Particulars = "By OCC/OBC Recv. Clearing Account"
                    .OperatorID = Operator_Renamed
                    .Supervisor = Operator_Renamed
                    .EntryNode = EntryNode
                    .EntryTime = Now
                    ' Every leg shares dblTrfBatchNo as its scroll, which groups them as one
                    ' transfer.
                    .ScrollID = dblTrfBatchNo
                    .AuthorisationNode = EntryNode
                    .AuthorisationTime = Now
                    .SystemGenerated = 1
                    .TrnProcessType = TransProcessEnum.ClearingTransaction
                    ' On any failed insert the function exits with False. Rows already inserted
                    ' stay, and the bill is not marked realised.
                    If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        GenerateLCPVoucher = False
                        Exit Function
                    Else
                        ' For example, a 10,000 clearing amount against a 9,500 purchase credits
                        ' 500 to the party here and 9,500 to the purchase GL, matching the 10,000
                        ' debit. If the amounts are equal, this leg is skipped.
                        If Dr("Amount") <> cocc.purchaseamount Then
                            .AcNo = cocc.Acno
                            .CrDr = TransactionNatureEnum.Credit
                            .VoucherType = VoucherTypesEnum.JournalVoucher
                            .Amount = Dr("Amount") - cocc.purchaseamount
                            .EntryTime = Now
                            .AuthorisationTime = Now
                            .Particulars = "By OCC/OBC Recv. " & cocc.BillCtrlType & " " & cocc.Number & " " & cocc.occdate
                            .ValueDate = DBNull.Value
                            .SystemGenerated = 1
                            .TrnProcessType = TransProcessEnum.ClearingTransaction
                            ' The bill's cheque details are recorded on the party leg only; the
                            ' purchase leg below resets them.
                            .ChequeNumber = cocc.chqddno
                            .ChequeDate = cocc.chqdddate
                            If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                                GenerateLCPVoucher = False
                                Exit Function
                            End If
                        End If

                        ' The purchase GL gets exactly the purchase amount, whether or not a
                        ' difference leg was posted.
                        .AcNo = lcpCtrl.purchaseglac
                        .Amount = cocc.purchaseamount
                        .CrDr = TransactionNatureEnum.Credit
                        .VoucherType = VoucherTypesEnum.JournalVoucher
                        .EntryTime = Now
                        .AuthorisationTime = Now
                        .Particulars = "By OCC/OBC Recv. Purchase"
                        .ValueDate = DBNull.Value
                        .SystemGenerated = 1
                        .TrnProcessType = TransProcessEnum.ClearingTransaction
                        .ChequeNumber = 0
                        .ChequeDate = Nothing
                        If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            GenerateLCPVoucher = False
                            Exit Function
                        End If

                    End If

                End With
                ' The bill is marked realised with status 7 only after every leg has been
                ' inserted. The realise date is taken from the transaction object's TrnDate.
                cocc.realised = 1
                cocc.realisedate = chColl.TrnDate
                cocc.Status = 7
                cocc.OperationType = EnOCCOperationType.DirectRealise
                cocc.InsertUpdateRecord(DataUpdateEnum.Update)


            Else
                ' No matching bill means no vouchers are posted.
                GenerateLCPVoucher = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateLCPVoucher", g_modName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Reverses a purchased OCC/OBC bill by debiting its party account and crediting the purchase
    ''' GL with the purchase amount. The party account is returned through mPartyAcno. The bill's
    ''' status is not changed here.
    ''' </summary>
    Private Function GenerateLCPVoucherReturn(ByVal mBranchCode As Integer, ByVal mLCPCode As Integer, ByVal mLCPYear As Integer, ByVal mLCPNo As Integer, ByRef mPartyAcno As Double) As Boolean
        Dim cocc As bOCC
        Dim lcpCtrl As bBillsControl
        Dim chColl As uDailyTransactions
        Try
            GenerateLCPVoucherReturn = True
            cocc = New bOCC
            If cocc.GetRecord(mBranchCode, mLCPCode, mLCPNo, mLCPYear) Then
                lcpCtrl = New bBillsControl
                chColl = New uDailyTransactions
                lcpCtrl.GetRecord(mLCPCode)
                With chColl
                    .TrnType = TransactionEnum.GLOpening
                    .Operator_Renamed = Operator_Renamed
                    .Supervisor = Operator_Renamed
                    .EntryNode = EntryNode
                    .EntryTime = Now
                    .ScrollID = dblTrfBatchNo
                    .AuthorisationNode = EntryNode
                    ' The class's own BranchCode is used here, not the branch of the bill.
                    .BranchCode = BranchCode
                    .AuthorisationTime = Now
                    .SystemGenerated = 1
                    .TrnProcessType = TransProcessEnum.ClearingTransaction
                    .AcNo = cocc.Acno
                    ' The party account is handed back before any insert runs, so the caller
                    ' receives it even when the function returns False.
                    mPartyAcno = cocc.Acno
                    .Amount = cocc.purchaseamount
                    .CrDr = TransactionNatureEnum.Debit
                    .VoucherType = VoucherTypesEnum.JournalVoucher
                    .Particulars = "By OCC/OBC Recv. Return"
                    .ValueDate = DBNull.Value
                    .SystemGenerated = 1
                    .TrnProcessType = TransProcessEnum.ClearingTransaction
                    If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        GenerateLCPVoucherReturn = False
                        Exit Function
                    End If

                    ' Amount is not reset, so the GL credit uses the same purchase amount as the
                    ' party debit.
                    .AcNo = lcpCtrl.purchaseglac
                    .CrDr = TransactionNatureEnum.Credit
                    .VoucherType = VoucherTypesEnum.JournalVoucher
                    .EntryTime = Now
                    .AuthorisationTime = Now
                    .Particulars = "By OCC/OBC Recv. Return to GL"
                    .ValueDate = DBNull.Value
                    .SystemGenerated = 1
                    .TrnProcessType = TransProcessEnum.ClearingTransaction
                    ' A failure here leaves the party debit already inserted.
                    If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        GenerateLCPVoucherReturn = False
                        Exit Function
                    End If


                End With
            Else
                ' When the bill lookup fails, mPartyAcno is left untouched and False is returned.
                GenerateLCPVoucherReturn = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateLCPVoucherReturn", g_modName)
        Finally
            cocc = Nothing
            lcpCtrl = Nothing
            chColl = Nothing
        End Try
    End Function
End Class
