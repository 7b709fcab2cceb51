' Generates system vouchers for day-end work: inter-branch transfer legs, service tax, bond issue,
' bond payment and bond interest, rent received, and fund sweeps. Most generators fetch rows from
' a data-layer object (dFriTrans or dSTaxApplyLog). For each voucher leg they set the shared
' fields BranchCode, Acno, CreditDebit, Amount, Particulars and TrnType, then call
' DailyTransaction with no arguments, so every posting depends on the field values set just before
' that call. The sweep generator instead fills bDailyTransactions objects directly and inserts
' them itself. The generators share rsMain, objFriTrans and objDaily, so one generator running on
' an instance overwrites what another left there. Errors are wrapped through LANVOVEXError and
' rethrown.
Imports System
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.EnumPayOrderBankers


Partial Public Class bFriTrans
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon


    ''' <summary>
    ''' Posts the inter-branch legs for each pending row. It returns True both when work is done and
    ''' when there is nothing to do: no rows, or no HOBranchCode.
    ''' </summary>
    Public Function InterBranchTransfer() As Boolean
        Dim HOBranchCode As Integer
        Try

            ' Cleared first so values left on this instance by an earlier generator do not carry
            ' into these vouchers.
            FriTransTable = False
            FriTrnID = 0

            objFriTrans = New dFriTrans
            objDaily = New bDailyTransactions

            rsMain = objFriTrans.GetInterBranchTransactionRecords()

            If rsMain Is Nothing Then Return True
            If rsMain.Rows.Count = 0 Then Return True

            HOBranchCode = objFriTrans.GetHOBranchCode()
            ' With a zero HOBranchCode the method posts nothing and still reports success.
            If HOBranchCode = 0 Then Return True

            TrnType = EnumTranType.Contra

            With rsMain
                Dim dr As DataRow
                Dim HoGlMap As Double

                For Each dr In rsMain.Rows
                    ' The HoGlMap account is looked up for each row by currency; a null
                    ' CurrencyCode is passed as an empty string.
                    HoGlMap = objFriTrans.GetHOGLAccountForBranches(CStr(IIf(IsDBNull(dr("CurrencyCode")), "", dr("CurrencyCode"))))

                    ' Rows with no mapped account jump to Cont, which skips every leg, including
                    ' the actypeglacno pair further down.
                    If HoGlMap = 0 Then
                        GoTo Cont
                    End If

                    ' Zeroed for each row so a row's legs do not reuse the batch and scroll values
                    ' left by the previous row.
                    FritransBatch = 0
                    ScrollId = 0

                    BranchCode = dr("BranchCode")
                    ' Amount is set once per row and is used unchanged by every leg of that row.
                    Amount = dr("Amount")

                    ' Two cases. A row whose BranchCode equals HOBranchCode posts two legs. A row
                    ' from any other branch posts up to four legs, routing through both the
                    ' HoGlMap account and the branch GL accounts carried on the row.
                    If BranchCode = HOBranchCode Then
                        Particulars = "Voucher taken in " & dr("Acno") & " of " & dr("hostbranch") & " by branch " & dr("BranchCode")
                        BranchCode = HOBranchCode
                        Acno = dr("hostaccountbranchhoglac")

                        ' GetRecord loads the account into objDaily.Accounts. If it fails, this
                        ' leg is skipped without error, and the opposite leg below is still
                        ' attempted.
                        If objDaily.Accounts.GetRecord(Acno,, 0, 0, True, True) Then
                            ' CrDr below 4 credits this leg and debits the matching HoGlMap leg.
                            ' For example, CrDr 2 credits hostaccountbranchhoglac at HOBranchCode
                            ' and debits HoGlMap at hostbranch; CrDr 5 swaps both directions.
                            If dr("CrDr") < 4 Then
                                CreditDebit = TransactionNatureEnum.Credit
                            Else
                                CreditDebit = TransactionNatureEnum.Debit
                            End If
                            DailyTransaction()
                        End If
                        '*************FriTransTable from action******************
                        Particulars = "Voucher taken in " & dr("Acno") & " of " & dr("hostbranch") & " by branch " & dr("BranchCode")
                        ' The opposite leg moves to the host branch and to the currency's HoGlMap
                        ' account.
                        BranchCode = dr("hostbranch")
                        Acno = HoGlMap
                        '*************************************************

                        If objDaily.Accounts.GetRecord(Acno,, 0, 0, True, True) Then
                            If dr("CrDr") < 4 Then
                                CreditDebit = TransactionNatureEnum.Debit
                            Else
                                CreditDebit = TransactionNatureEnum.Credit
                            End If
                            DailyTransaction()
                        End If

                    Else
                        ' For rows from other branches, the HoGlMap account must load first; if it
                        ' does not, none of the four legs below is posted.
                        Acno = HoGlMap

                        If objDaily.Accounts.GetRecord(Acno,, 0, 0, True, True) Then

                            Particulars = "Voucher taken in " & dr("Acno") & " of branch " & dr("hostbranch")
                            ' LedgerNumber comes from the HoGlMap account record and is not
                            ' reloaded for the later legs of this row.
                            LedgerNumber = objDaily.Accounts.Ledger

                            ' The first leg books HoGlMap at the row's own BranchCode in the same
                            ' direction that the HO-branch case uses for its first leg.
                            If dr("CrDr") < 4 Then
                                CreditDebit = TransactionNatureEnum.Credit
                            Else
                                CreditDebit = TransactionNatureEnum.Debit
                            End If
                            DailyTransaction()

                            Particulars = "Voucher taken in " & dr("Acno") & " by branch " & dr("BranchCode")
                            ' Acno is still HoGlMap, so this opposite leg books the same account
                            ' at hostbranch with no second GetRecord check.
                            BranchCode = dr("hostbranch")

                            If dr("CrDr") < 4 Then
                                CreditDebit = TransactionNatureEnum.Debit
                            Else
                                CreditDebit = TransactionNatureEnum.Credit
                            End If
                            DailyTransaction()

                            '*************FriTransTable from action******************
                            Particulars = "Voucher taken in " & dr("Acno") & " of " & dr("hostbranch") & " by branch " & dr("BranchCode")
                            ' The next two legs book at HOBranchCode against the two branch GL
                            ' accounts from the row, each guarded by its own GetRecord. This one
                            ' follows the hostbranch leg's direction, and the following one
                            ' follows the originating leg's direction.
                            BranchCode = HOBranchCode
                            Acno = dr("branchhoglac")

                            If objDaily.Accounts.GetRecord(Acno,, 0, 0, True, True) Then
                                If dr("CrDr") < 4 Then
                                    CreditDebit = TransactionNatureEnum.Debit
                                Else
                                    CreditDebit = TransactionNatureEnum.Credit
                                End If
                                DailyTransaction()
                            End If
                            '*************************************************

                            '*************FriTransTable from action******************
                            Particulars = "Voucher taken in " & dr("Acno") & " of " & dr("hostbranch") & " by branch " & dr("BranchCode")
                            BranchCode = HOBranchCode
                            ' For CrDr 2 this credits hostaccountbranchhoglac, the same direction
                            ' as the row's first HoGlMap leg.
                            Acno = dr("hostaccountbranchhoglac")

                            If objDaily.Accounts.GetRecord(Acno,, 0, 0, True, True) Then
                                If dr("CrDr") < 4 Then
                                    CreditDebit = TransactionNatureEnum.Credit
                                Else
                                    CreditDebit = TransactionNatureEnum.Debit
                                End If
                                DailyTransaction()
                            End If
                        End If
                    End If

                    ' When the row carries a positive actypeglacno, a further pair moves the
                    ' amount on that account between BranchCode and hostbranch. This pair runs
                    ' without a GetRecord check and whether or not the earlier legs posted.
                    ' Example: CrDr 1 debits actypeglacno at BranchCode and credits it at
                    ' hostbranch.
                    If IsDBNull(dr("actypeglacno")) = False Then
                        If dr("actypeglacno") > 0 Then
                            BranchCode = dr("BranchCode")
                            Acno = dr("actypeglacno")
                            If dr("CrDr") < 4 Then
                                CreditDebit = TransactionNatureEnum.Debit
                            Else
                                CreditDebit = TransactionNatureEnum.Credit
                            End If
                            DailyTransaction()

                            BranchCode = dr("hostbranch")
                            Acno = dr("actypeglacno")

                            If dr("CrDr") < 4 Then
                                CreditDebit = TransactionNatureEnum.Credit
                            Else
                                CreditDebit = TransactionNatureEnum.Debit
                            End If
                            DailyTransaction()
                        End If
                    End If
' Jump target for rows whose currency has no HoGlMap account.
Cont:

                Next
            End With
            Return True
        Catch ex As Exception
            ' Any failure stops the loop at the current row and is rethrown after being wrapped by
            ' LANVOVEXError.
            Throw LANVOVEXError(ex, "InterBranchTransfer", "BusinessCommon")
        End Try

    End Function

    ''' <summary>
    ''' Builds a pending-charges narration. When the charge master holds pChargesNo, its Description
    ''' is embedded, giving "Pending &lt;Description&gt; Charges " with a trailing space; otherwise
    ''' the fixed text "Pending Charges" is used.
    ''' </summary>
    Private Function SetChargesParticulars(ByVal pChargesNo As Integer) As String
        Dim bCharges As bChargesMaster
        Try
            bCharges = New bChargesMaster
            If bCharges.GetRecord(pChargesNo) = True Then
                SetChargesParticulars = "Pending " & bCharges.Description & " Charges "
            Else
                SetChargesParticulars = "Pending Charges"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetChargesParticulars", "BusinessCommon")
        Finally
            bCharges = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Delegates entirely to the dFriTrans method of the same name and returns its result
    ''' unchanged.
    ''' </summary>
    Public Function DayEndDateCheckProcess() As Boolean
        'Purpose        : To transfer all the transactions to respective Acnos on Day End

        Dim DSPro As dFriTrans = New dFriTrans
        Try

            DSPro = New dFriTrans
            DayEndDateCheckProcess = DSPro.DayEndDateCheckProcess

            DSPro = Nothing

        Catch ex As Exception

            Throw LANVOVEXError(ex, "DayEndDateCheckProcess", "BusinessCommon")
        End Try
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object, and it returns Nothing on success;
    ''' callers learn of a failure only through the thrown exception.
    ''' </summary>
    Public Function GenerateServiceTaxVouchers()
        Dim Ledgercode As Double
        Dim PLAcNo As Double
        Dim TmpBranchCode As Integer
        Dim TotServiceTaxAmt As Decimal

        Dim objSTaxApplyLog As dSTaxApplyLog = New dSTaxApplyLog
        Dim rs As DataTable = New DataTable
        Dim dr As DataRow

        Try
            ' Order matters here. Deletion marks for WorkingDate are applied before the rows are
            ' queried, and the generated mark is set only after the loop finishes.
            objSTaxApplyLog = New dSTaxApplyLog()

            'Reset Voucherdone storage variables on Day Begin
            objSTaxApplyLog.MarkDelStatusForDeletedVchInDaily(0, WorkingDate)

            'Return RS for Day End Voucher Generation
            rs = objSTaxApplyLog.GetRsForDayEndVoucherGeneration(0, WorkingDate, False)

            'Generate Service Tax Vouchers

            If Not IsNothing(rs) Then
                If rs.Rows.Count > 0 Then

                    objDaily = New bDailyTransactions
                    ' TrnFieldINI runs once before the loop, not once per row, so fields that a
                    ' row does not set keep the values from the previous row.
                    TrnFieldINI()
                    ' FriTrnID is set to 99 and FriTransTable to False before any DailyTransaction
                    ' call in this method.
                    FriTrnID = 99
                    FriTransTable = False

                    For Each dr In rs.Rows
                        TmpBranchCode = dr("BranchCode")
                        ' A null LedgerCode or PLAcNo becomes 0, and the test below then excludes
                        ' that row from posting.
                        Ledgercode = IIf(IsDBNull(dr("LedgerCode")), 0, dr("LedgerCode"))
                        PLAcNo = IIf(IsDBNull(dr("PLAcNo")), 0, dr("PLAcNo"))

                        TotServiceTaxAmt = dr("totchg")

                        'Start Generate  for PL Account  
                        If Ledgercode > 0 And PLAcNo > 0 And TotServiceTaxAmt > 0 Then
                            BranchCode = TmpBranchCode
                            Acno = PLAcNo

                            TrnType = EnumTranType.Contra

                            ' The PL leg uses CreditDebit code 6 and the LedgerCode leg uses code
                            ' 3. Both legs share the same BranchCode, Amount and Particulars.
                            CreditDebit = 6
                            ' The amount goes through Format with two decimals before assignment;
                            ' for example, 12.3 becomes "12.30".
                            Amount = Format(TotServiceTaxAmt, "0.00")
                            Particulars = "Service Tax Charges"

                            DailyTransaction()

                            Acno = Ledgercode
                            CreditDebit = 3

                            DailyTransaction()
                        End If

                    Next

                    ' Reached only when the query returned at least one row, even if the test
                    ' above skipped every row.
                    objSTaxApplyLog.MarkStatusVoucherGenerated(0, WorkingDate, False)

                End If
            End If

            objSTaxApplyLog = Nothing
            rs = Nothing

            Return Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateServiceTaxVouchers", "BusinessCommon")
        End Try
    End Function
    ''' <summary>
    ''' For each row, this resolves the account type by code and currency, then the bond control
    ''' through BondCode. Only when both RBIRecvGLAcNo and HoGLAcNo are set does it debit
    ''' RBIRecvGLAcNo and credit HoGLAcNo for the row Amount at the row's branch.
    ''' </summary>
    Public Function GenerateBondPayment() As Boolean
        Dim TmpAcType As bAccountType
        Dim TmpBondRec As bBondControl
        Try
            objFriTrans = New dFriTrans
            objDaily = New bDailyTransactions
            rsMain = objFriTrans.GetBondPayment
            TrnType = EnumTranType.Contra

            With rsMain
                Dim dr As DataRow
                For Each dr In rsMain.Rows
                    ' New objects are created for each row so the previous row's lookup results
                    ' are not reused.
                    TmpAcType = New bAccountType
                    TmpBondRec = New bBondControl

                    TmpAcType.GetRecord(CShort(dr("code")), CStr(dr("Currencycode")))
                    TmpBondRec.GetRecord(TmpAcType.BondCode)
                    ' Rows whose bond has either GL account unset are skipped without any posting.
                    If TmpBondRec.RBIRecvGLAcNo > 0 And TmpBondRec.HoGLAcNo > 0 Then

                        'RBIRecv Gl A/c No.
                        FritransBatch = 0
                        ScrollId = 0
                        ' Both legs share this BranchCode and the same Amount, so each row
                        ' produces one balanced debit and credit pair.
                        BranchCode = dr("BranchCode")
                        Acno = TmpBondRec.RBIRecvGLAcNo
                        CreditDebit = TransactionNatureEnum.Debit
                        Particulars = "Dr total of " & TmpAcType.AlphaCode() & " For Bond Payment "
                        Amount = CDec(dr("Amount"))
                        DailyTransaction()

                        'Bond Gl A/c No.
                        Acno = TmpBondRec.HoGLAcNo
                        CreditDebit = TransactionNatureEnum.Credit
                        Particulars = "Cr total of " & TmpAcType.AlphaCode() & " For Bond Payment "
                        Amount = CDec(dr("Amount"))
                        DailyTransaction()
                    End If
                Next
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateBondPayment", g_modName)
        Finally
            TmpAcType = Nothing
            TmpBondRec = Nothing
            ' rsMain is shared and cleared here, so callers cannot read it after this method
            ' returns.
            rsMain = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same flow as GenerateBondPayment with the directions swapped: HoGLAcNo is debited and
    ''' RBIRecvGLAcNo is credited. For example, an issue row of 1000 debits HoGLAcNo 1000 and
    ''' credits RBIRecvGLAcNo 1000.
    ''' </summary>
    Public Function GenerateBondIssueVoucher() As Boolean
        Dim TmpAcType As bAccountType
        Dim TmpBondRec As bBondControl
        Try
            objFriTrans = New dFriTrans
            objDaily = New bDailyTransactions
            rsMain = objFriTrans.GetBondIssueAmount
            TrnType = EnumTranType.Contra

            With rsMain
                Dim dr As DataRow
                For Each dr In rsMain.Rows
                    TmpAcType = New bAccountType
                    TmpBondRec = New bBondControl

                    TmpAcType.GetRecord(CShort(dr("code")), CStr(dr("Currencycode")))
                    TmpBondRec.GetRecord(TmpAcType.BondCode)
                    ' The posting gate requires both GL accounts to be set, exactly as in the
                    ' payment generator.
                    If TmpBondRec.RBIRecvGLAcNo > 0 And TmpBondRec.HoGLAcNo > 0 Then

                        'Acno = bank HO currency cr total
                        FritransBatch = 0
                        ScrollId = 0
                        BranchCode = dr("BranchCode")
                        Acno = TmpBondRec.HoGLAcNo
                        CreditDebit = TransactionNatureEnum.Debit
                        Particulars = "Dr total of " & TmpAcType.AlphaCode() & " For Bond Issue Amount"
                        Amount = CDec(dr("Amount"))
                        DailyTransaction()

                        'Acno = RBIRecv Gl A/c No.
                        Acno = TmpBondRec.RBIRecvGLAcNo
                        CreditDebit = TransactionNatureEnum.Credit
                        Particulars = "Cr total of " & TmpAcType.AlphaCode() & " For Bond Issue Amount"
                        Amount = CDec(dr("Amount"))
                        DailyTransaction()
                    End If
                Next
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateBondReceivVoucher", g_modName)
        Finally
            TmpAcType = Nothing
            TmpBondRec = Nothing
            rsMain = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Posts bond interest in the same direction as GenerateBondPayment, debiting RBIRecvGLAcNo and
    ''' crediting HoGLAcNo, using the amounts from GetBondIntPaidAmount.
    ''' </summary>
    Public Function GenerateBondIntPayment() As Boolean
        Dim TmpAcType As bAccountType
        Dim TmpBondRec As bBondControl
        Try
            objFriTrans = New dFriTrans
            objDaily = New bDailyTransactions
            rsMain = objFriTrans.GetBondIntPaidAmount
            TrnType = EnumTranType.Contra

            With rsMain
                Dim dr As DataRow
                For Each dr In rsMain.Rows
                    TmpAcType = New bAccountType
                    TmpBondRec = New bBondControl

                    TmpAcType.GetRecord(CShort(dr("code")), CStr(dr("Currencycode")))
                    TmpBondRec.GetRecord(TmpAcType.BondCode)
                    If TmpBondRec.RBIRecvGLAcNo > 0 And TmpBondRec.HoGLAcNo > 0 Then

                        'Acno = RBIRecv Gl A/c No.
                        FritransBatch = 0
                        ScrollId = 0
                        BranchCode = dr("BranchCode")
                        Acno = TmpBondRec.RBIRecvGLAcNo
                        CreditDebit = TransactionNatureEnum.Debit
                        Particulars = "Dr total of " & TmpAcType.AlphaCode() & " For Bond Int. Payment "
                        Amount = CDec(dr("Amount"))
                        DailyTransaction()


                        'Acno = bank HO currency cr total
                        Acno = TmpBondRec.HoGLAcNo
                        CreditDebit = TransactionNatureEnum.Credit
                        Particulars = "Cr total of " & TmpAcType.AlphaCode() & " For Bond Int. Payment "
                        Amount = CDec(dr("Amount"))
                        DailyTransaction()
                    End If
                Next
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateBondPayment", g_modName)
        Finally
            TmpAcType = Nothing
            TmpBondRec = Nothing
            rsMain = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Takes the from and to accounts from the first transfer master entry whose TransferIndicator
    ''' is "R", then debits FromAcno and credits ToAcno for each rent row's Amount at that row's
    ''' branch.
    ''' </summary>
    Public Function GenerateRentReceived() As Boolean
        Dim FromAcno As Double
        Dim ToAcno As Double
        Dim Tmp As New bFriTransMaster
        Try
            Dim Index As Integer
            Dim RecTable As DataTable

            objFriTrans = New dFriTrans
            RecTable = Tmp.GetList
            For Index = 0 To RecTable.Rows.Count - 1
                ' ToUpper makes the match ignore case, and Exit For keeps only the first matching
                ' entry.
                If RecTable.Rows(Index)("TransferIndicator").ToString.ToUpper = "R" Then
                    FromAcno = CDbl(RecTable.Rows(Index)("FromAcno"))
                    ToAcno = CDbl(RecTable.Rows(Index)("ToAcno"))
                    Exit For
                End If

            Next Index

            rsMain = objFriTrans.GetRentReceived
            TrnType = EnumTranType.Contra

            With rsMain
                Dim dr As DataRow
                For Each dr In rsMain.Rows
                    ' If no "R" entry exists, both accounts stay 0 and every row is skipped, yet
                    ' the method still returns True.
                    If FromAcno > 0 And ToAcno > 0 Then
                        'From Acno
                        FritransBatch = 0
                        ScrollId = 0
                        BranchCode = dr("BranchCode")
                        Acno = FromAcno
                        CreditDebit = TransactionNatureEnum.Debit
                        ' The alpha code comes from the account currently held by the shared
                        ' objDaily; this method does not create or reload objDaily.
                        Particulars = "Dr total of " & objDaily.Accounts.AccountType.AlphaCode() & " For Rent Rece."
                        Amount = CDec(dr("Amount"))
                        DailyTransaction()

                        'To Acno
                        Acno = ToAcno
                        CreditDebit = TransactionNatureEnum.Credit
                        Particulars = "Cr total of " & objDaily.Accounts.AccountType.AlphaCode() & " For Rent Rec."
                        Amount = CDec(dr("Amount"))
                        DailyTransaction()
                    End If
                Next
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateRentReceived", g_modName)
        Finally
            rsMain = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Posts each sweep row as a debit on fromacno and a credit on toacno by filling
    ''' bDailyTransactions objects directly. It returns a table with one ScrollId and BranchCode row
    ''' per sweep, naming the scroll that the pair shares. lngAuto is passed to the data layer when
    ''' fetching the accounts.
    ''' </summary>
    Public Function GenerateSweepManagementvoucher(Optional ByVal lngAuto As Long = 0) As DataTable
        'Purpose        : function to generate the SweepManagement voucher on day end.
        'Date Written   : 20/03/2009
        Dim udtSweepInRec As DataTable
        Dim dr As DataRow
        Dim dtInsert As DataRow
        ' lngSpanNo starts at 0 and is not reset per row. After the first insert, every later
        ' voucher carries the TDBatchNumber returned by the most recent debit insert.
        Dim lngSpanNo As Long
        Dim objbanking As bDailyTransactions
        Try
            objFriTrans = New dFriTrans
            rsMain = objFriTrans.GetDayEndSweepmanagementAccounts(lngAuto)
            TrnType = EnumTranType.Contra

            udtSweepInRec = New DataTable
            With rsMain
                udtSweepInRec.Columns.Add("ScrollId", GetType(System.Int64))
                udtSweepInRec.Columns.Add("BranchCode", GetType(System.Int32))
                For Each dr In rsMain.Rows
                    objbanking = New bDailyTransactions()
                    With objbanking
                        .InitTrn()
                        'Debit From account
                        FritransBatch = 0
                        ' FritransBatch is zeroed for each row, so the debit insert starts with
                        ' ScrollID 0. The value read back after that insert is reused for the
                        ' credit leg, which pairs the two vouchers.
                        ScrollId = 0
                        BranchCode = dr("BranchCode")
                        Acno = CLng(dr("fromacno"))
                        CreditDebit = TransactionNatureEnum.Debit
                        Particulars = "Dr. Account " & dr("fromacno") & " Fund Sweep In day End"
                        Amount = CDec(dr("Amount"))
                        .AcNo = Acno
                        ' The account type is resolved from the account number for each leg rather
                        ' than taken from the row.
                        .AcType = gAccountType(Acno)
                        .BranchCode = BranchCode
                        .TrnDate = WorkingDate
                        If IsDBNull(ValueDate) Then
                            .ValueDate = .TrnDate
                        Else
                            .ValueDate = ValueDate
                        End If
                        .CrDr = CreditDebit
                        .TrnType = TrnType
                        .Amount = Amount
                        .Particulars = Particulars
                        .LedgerNumber = LedgerNumber
                        .ScrollID = FritransBatch
                        .TDBatchNumber = lngSpanNo
                        .EntryNode = NodeID
                        .EntryTime = Now
                        .OperatorID = UserId
                        ' Both legs are written as already authorised and system generated, with
                        ' the current user as both operator and supervisor.
                        .Authorised = AuthorisedEnum.Authorised
                        .AuthorisationNode = NodeID
                        .AuthorisationTime = Now
                        .Supervisor = UserId
                        .SystemGenerated = YesNoEnum.Yes
                        .VoucherTakenFrom = EnumModuleIDS.m_DayEndSweepmgmnt
                        .VoucherType = VoucherTypesEnum.CashVoucher
                        .TrnProcessType = TransProcessEnum.Cheque
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        ' Reading ScrollID and TDBatchNumber back after the insert is what lets
                        ' the credit leg join the same scroll and batch; reading them before the
                        ' insert would split the pair.
                        FritransBatch = .ScrollID
                        lngSpanNo = .TDBatchNumber
                    End With
                    objbanking.Dispose()

                    objbanking = New bDailyTransactions()
                    With objbanking
                        .InitTrn()
                        'trnsfer to account
                        Acno = CLng(dr("toacno"))
                        CreditDebit = TransactionNatureEnum.Credit
                        Particulars = "Dr. Account " & dr("fromacno") & " Fund Sweep In day End"
                        Amount = CDec(dr("Amount"))
                        .AcNo = Acno
                        .AcType = gAccountType(Acno)
                        ' BranchCode is not reassigned, so the credit leg books at the debit leg's
                        ' branch.
                        .BranchCode = BranchCode
                        .TrnDate = WorkingDate
                        If IsDBNull(ValueDate) Then
                            .ValueDate = .TrnDate
                        Else
                            .ValueDate = ValueDate
                        End If
                        .CrDr = CreditDebit
                        .TrnType = TrnType
                        .Amount = Amount
                        .Particulars = Particulars
                        .LedgerNumber = LedgerNumber
                        .ScrollID = FritransBatch
                        .TDBatchNumber = lngSpanNo
                        .EntryNode = NodeID
                        .EntryTime = Now
                        .OperatorID = UserId
                        .Authorised = AuthorisedEnum.Authorised
                        .AuthorisationNode = NodeID
                        .AuthorisationTime = Now
                        .Supervisor = UserId
                        .SystemGenerated = YesNoEnum.Yes
                        .VoucherTakenFrom = EnumModuleIDS.m_DayEndSweepmgmnt
                        .VoucherType = VoucherTypesEnum.CashVoucher
                        .TrnProcessType = TransProcessEnum.Cheque
                        .InsertUpdateRecord(DataUpdateEnum.Insert)

                    End With
                    objbanking.Dispose()
                    objbanking = Nothing
                    ' One result row per sweep, recording the scroll shared by its debit and
                    ' credit.
                    dtInsert = udtSweepInRec.NewRow
                    dtInsert.Item("ScrollId") = FritransBatch
                    dtInsert.Item("BranchCode") = BranchCode
                    udtSweepInRec.Rows.Add(dtInsert)
                Next
            End With
            Return udtSweepInRec
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateSweepManagementvoucher", g_modName)
        Finally
            ' Disposes an object left over when an insert throws; on success it is already
            ' Nothing.
            If Not objbanking Is Nothing Then objbanking.Dispose()
            objbanking = Nothing
            ' Clearing the local here does not affect the table already handed to Return, because
            ' the return value is fixed before Finally runs.
            udtSweepInRec = Nothing
            dtInsert = Nothing
        End Try
    End Function
End Class
