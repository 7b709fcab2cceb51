' Generates system-generated, authorised voucher pairs that move balances between related
' accounts: demand-draft balances against a head-office account, general ledger accounts against
' their contra accounts, pay-order totals against a lapsed-order account, and listed accounts'
' totals to head office. Each public procedure fetches a row set from the dFriTrans data object
' and loops over it. For each row it loads accounts through a fresh bDailyTransactions object,
' fills the class-level posting fields and calls DailyTransaction once per leg. DailyTransaction
' turns those fields into one record and feeds the returned batch and scroll numbers back, so both
' legs of a row share them. Callers set WorkingDate, NodeID and UserId first; every procedure
' overwrites BranchCode row by row.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Public Class bFriTrans
    Inherits BusinessCommon



#Region " Class Variables"
    ''' <summary>
    ''' rsMain holds the current procedure's rows. Each procedure replaces objFriTrans and objDaily
    ''' at its start and releases them at its end. DailyTransaction works through objDaily, so it
    ''' relies on the calling procedure having created it.
    ''' </summary>
    Dim rsMain As New DataTable
    Dim objFriTrans As New Solroza.Banking.CBS.CBSData.dFriTrans
    Dim objDaily As New bDailyTransactions
#End Region


#Region " Class Properties"

    '~~> Events
    Public Event ProcessName(ByVal strName As String)
    Public Event AcNoUnderProcess(ByVal strAcCode As String)

    '~~>Properties for buisness object
    Private mvarNodeID As Short
    ''' <summary>
    ''' Stamped as both the entry node and the authorisation node of every posting.
    ''' </summary>
    Public Property NodeID() As Short
        Get
            NodeID = mvarNodeID
        End Get
        Set(ByVal Value As Short)
            mvarNodeID = Value
        End Set
    End Property

    Private mvarUserId As Integer
    ''' <summary>
    ''' Recorded as both operator and supervisor of every posting.
    ''' </summary>
    Public Property UserId() As Integer
        Get
            UserId = mvarUserId
        End Get
        Set(ByVal Value As Integer)
            mvarUserId = Value
        End Set
    End Property

    Private mvarWorkingDate As Date
    ''' <summary>
    ''' Becomes the transaction date, and the default value date, of every posting; it is also the
    ''' date passed to the voucher deletion and the lapsed pay-order query.
    ''' </summary>
    Public Property WorkingDate() As Date
        Get
            WorkingDate = mvarWorkingDate
        End Get
        Set(ByVal Value As Date)
            mvarWorkingDate = Value
        End Set
    End Property

    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Each posting procedure overwrites this with the branch of the row being processed, so after
    ''' a run it holds the last row's branch. DailyTransaction stamps it on each posting.
    ''' </summary>
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property


    ''' <summary>
    ''' Class-level posting parameters: procedures fill these and then call DailyTransaction, which
    ''' reads them instead of taking arguments. Values such as Rvrs, Particulars, Schdl and the
    ''' remittance fields carry over from one posting to the next unless reassigned.
    ''' </summary>
    Dim Acno As Double, Rvrs As String

    Dim CreditDebit As Short, TrnType As Short
    Dim Amount As Decimal, FriTransTable As Boolean
    Dim Particulars As String, optFriTrans As String, Schdl As Integer, RemBranchCode As Integer
    Dim LedgerNumber As Short, FritransBatch As Integer, AdviceNo As Integer
    ''' <summary>
    ''' DBNull means the posting uses its transaction date as value date; DailyTransaction resets
    ''' this to DBNull after each successful posting.
    ''' </summary>
    Dim ScrollId As Integer, ValueDate As Object = DBNull.Value
    Dim BCRemarks As String, Favouring As String, FriTrnID As Short
    ''' <summary>
    ''' Holds the auto number of the most recently inserted posting.
    ''' </summary>
    Dim mVarDailyAuto As Integer
    Dim RemiterName As String
    Dim SUBTRCODE As String

#End Region

    ''' <summary>
    ''' Uses a local data object that shadows the field, returns the data layer's result for
    ''' WorkingDate, and rethrows any failure wrapped with the method name.
    ''' </summary>
    Public Function DeleteFriTransVouchers() As Boolean

        Dim objFriTrans As Solroza.Banking.CBS.CBSData.dFriTrans

        Try
            objFriTrans = New Solroza.Banking.CBS.CBSData.dFriTrans
            DeleteFriTransVouchers = objFriTrans.DeleteFriTransVouchers(WorkingDate)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteFriTransVouchers", g_modName)
        Finally
            objFriTrans = Nothing
        End Try
    End Function

    Sub DaysMiniBalanceCharges()
    End Sub

    ''' <summary>
    ''' Posts, for each branch row returned for the demand-draft account, a pair between that
    ''' account and the head-office account. The net is the DD account's opening balance plus column
    ''' 1 minus column 2. For example, 1000 + 200 - 500 = 700 gives the DD leg code 6 with DrSchdl
    ''' and the HO leg code 3 with CrSchdl, both for 700. A net of -300 posts 300 with codes and
    ''' schedules swapped.
    ''' </summary>
    Function DdIBTA(ByVal CodeHO As Double, ByVal CodeDD As Double, ByVal CrSchdl As Object, ByVal DrSchdl As Object, ByVal RemBranch As Object, ByVal AdNo As Integer, ByVal Hcg As String, ByVal FriTransTrn As Boolean) As Boolean

        Dim Amount1 As Decimal
        Dim Amount2 As Decimal
        Dim NetAmount As Decimal
        Dim Rs As DataRow

        Try

            objFriTrans = New Solroza.Banking.CBS.CBSData.dFriTrans
            objDaily = New bDailyTransactions

            rsMain = objFriTrans.DdIBTA(CodeDD)
            ' The remitting branch and advice number go into the remittance details of every
            ' posting in this run.
            RemBranchCode = RemBranch
            AdviceNo = AdNo
            optFriTrans = Hcg
            FriTransTable = FriTransTrn

            With rsMain
                For Each Rs In rsMain.Rows
                    ' Batch and scroll go to 0 for each row; DailyTransaction then stores the
                    ' numbers returned by the first leg's insert, so the second leg of the same
                    ' row is posted with them.
                    FritransBatch = 0
                    ScrollId = 0

                    ' Columns are read by position: 0 is the branch, 1 is added to the opening
                    ' balance and 2 is subtracted; DBNull counts as 0.
                    BranchCode = IIf(IsDBNull(Rs.Item(0)), 0, Rs.Item(0))
                    Amount1 = IIf(IsDBNull(Rs.Item(1)), 0, Rs.Item(1))
                    Amount2 = IIf(IsDBNull(Rs.Item(2)), 0, Rs.Item(2))
                    ' The DD account must be reloaded on every row because the HO leg below leaves
                    ' the HO record loaded.
                    objDaily.Accounts.GetRecord(CodeDD)
                    NetAmount = objDaily.Accounts.OpeningBalance + Amount1 - Amount2
                    ' A zero net amount posts nothing for this branch row; later rows still get
                    ' their entries.
                    If NetAmount = 0 Then Continue For
                    Particulars = "H.Y.End DD2IBTA(HO)"
                    TrnType = 3
                    Acno = CodeDD
                    LedgerNumber = objDaily.Accounts.Ledger
                    CreditDebit = 6
                    Amount = NetAmount
                    Schdl = DrSchdl
                    If NetAmount < 0 Then
                        CreditDebit = 3
                        Amount = Math.Abs(NetAmount)
                        Schdl = CrSchdl
                    End If
                    DailyTransaction()
                    ' Loading the HO account supplies its ledger number; this leg mirrors the
                    ' first with the codes and schedules swapped.
                    objDaily.Accounts.GetRecord(CodeHO)
                    Acno = CodeHO
                    LedgerNumber = objDaily.Accounts.Ledger
                    CreditDebit = 3
                    Amount = NetAmount
                    Schdl = CrSchdl
                    If NetAmount < 0 Then
                        CreditDebit = 6
                        Amount = Math.Abs(NetAmount)
                        Schdl = DrSchdl
                    End If
                    DailyTransaction()
                Next
            End With

            rsMain = Nothing
            objDaily = Nothing
            objFriTrans = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DdIBTA", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Builds one transaction from the class-level posting fields and inserts it through objDaily.
    ''' When Amount is 0 it posts nothing, returns False and leaves ValueDate as it was; otherwise
    ''' it returns True after the insert. Every record is marked system generated, authorised by the
    ''' same user and node that entered it, and tagged as a transaction voucher from
    ''' FriTransactions.
    ''' </summary>
    Private Function DailyTransaction() As Boolean

        Dim rstrg As String

        Try

            If Amount = 0 Then Exit Function
            With objDaily
                .InitTrn()
                If FriTrnID = 0 Then
                    .FriTransIndicator = 1
                Else
                    .FriTransIndicator = 0
                End If
                ' TokenID carries the Rvrs flag, but it is blanked below unless optFriTrans is
                ' "C".
                .TokenID = Rvrs
                .AcNo = Acno
                .AcType = Me(Acno)
                .BranchCode = BranchCode
                .TrnDate = WorkingDate
                ' A value date set by a caller applies to this one posting only, since it is
                ' cleared at the end.
                If IsDBNull(ValueDate) Then    'Maturity Date
                    .ValueDate = .TrnDate
                Else
                    .ValueDate = ValueDate
                End If
                .CrDr = CreditDebit
                .TrnType = TrnType
                .Amount = Amount
                .Particulars = Particulars
                .LedgerNumber = LedgerNumber
                .ScrollID = ScrollId
                .TDBatchNumber = FritransBatch
                .EntryNode = NodeID
                .EntryTime = Now
                .OperatorID = UserId
                .Authorised = 1
                .AuthorisationNode = NodeID
                .AuthorisationTime = Now
                .Supervisor = UserId
                .SystemGenerated = 1
                .VoucherTakenFrom = ModuleTypesEnum.FriTransactions
                .VoucherType = VoucherTypesEnum.TransactionVoucher

                .RemitDetails.SUBTRCODE = ""
                .RemitDetails.RemBranchCode = RemBranchCode
                .RemitDetails.AdviceNumber = AdviceNo
                .RemitDetails.schedulenumber = Schdl

                ' Any option other than "C", including an empty one, clears the token and replaces
                ' the empty sub-code set above with "**".
                If optFriTrans <> "C" Then
                    .TokenID = ""
                    .RemitDetails.SUBTRCODE = "**"
                End If

                .TrnProcessType = TransProcessEnum.ReverseCreditAfterMaturity
                .InsertUpdateRecord()
                ' Reading back batch and scroll lets the next leg of the same row reuse them;
                ' callers reset both to 0 at the start of each row.
                FritransBatch = .TDBatchNumber
                ScrollId = .ScrollID

                mVarDailyAuto = .TrnAuto

                ' With the FriTransTrn option on, the record just inserted is copied from
                ' Dailytransactions into FriTransTrn. It is matched on its auto number, its branch
                ' and its transaction date, formatted as a quoted 'dd-MMM-yyyy' literal.
                If FriTransTable = True Then
                    rstrg = "Insert Into FriTransTrn SELECT Auto, TrnDate, BranchCode, Acno, DepositNumber," & _
                            "Status, Type, CrDr, Amount, WorkingBalance, Particulars," & _
                            "AcType, LedgerNumber, ChequeNumber, ChequeAlpha, ChequeDate," & _
                            "PassingIndicator, LoanAdjIndicator, FriTransIndicator, VoucherNumber," & _
                            "VoucherTakenFrom, VoucherType, ScrollID, TokenID, TDBatchNumber," & _
                            "CashierAuto, CashierOption, AdviceFlag, DenominationFlag," & _
                            "SystemGenerated, CorrectionInd, CorrectionTime, CorrectionOperator," & _
                            "CorrectionAuthoriser, CorrectionNode, ValueDate, PrintedInPassBook," & _
                            "EntryTime, EntryNode, AuthorisationTime, AuthorisationNode," & _
                            "Operator, Supervisor, Authorised, ChannelID, ChannelSubID," & _
                            "PrintAdvice, PrintVoucher, PrintReceipt, PrintImmediate," & _
                            "TransactionCode, RejectCode, ActualCharge, OffLineInd," & _
                            "FundsTrf, DeleteFlag, CurrencyCode, CurrencyRate, CurrencyAmount" & _
                            " FROM Dailytransactions Where Auto = " & .TrnAuto & " And BranchCode = " & .BranchCode & " And TrnDate = " & VB6.Format(.TrnDate, "'dd-MMM-yyyy'")
                    SaveFriTransErrorLog(rstrg)
                    .InsertRecordFromDaily(rstrg)
                End If

            End With
            ValueDate = DBNull.Value
            DailyTransaction = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DailyTransaction", g_modName)
        End Try
    End Function

    Private Sub SaveFriTransErrorLog(ByVal strLog As String)

    End Sub

    ''' <summary>
    ''' For each ledger row, looks up the row's GL account in acnos (indices 1 to Rec19) and posts a
    ''' pair between it and the contra account at the same index in acnoe. The fyn entry at that
    ''' index becomes Rvrs. Rows post nothing when the account is missing, is not in the list, or
    ''' has a missing contra account. The arrays are read from index 1, so each needs at least Rec19
    ''' + 1 elements.
    ''' </summary>
    Function SbCaCcContra(ByVal Rec19 As Short, ByRef acnos() As Double, ByRef acnoe() As Double, ByRef fyn() As String, ByVal Hcg As String, ByVal FriTransTrn As Boolean) As Boolean

        Dim d1 As Double, nn1 As Short, d2 As Decimal
        Dim Rs As DataRow
        Dim Ledger As Short, OldRvrs As String

        Try

            objFriTrans = New Solroza.Banking.CBS.CBSData.dFriTrans
            objDaily = New bDailyTransactions

            rsMain = objFriTrans.SbCaCcContra
            optFriTrans = Hcg
            FriTransTable = FriTransTrn
            TrnType = 3

            With rsMain
                For Each Rs In rsMain.Rows
                    FritransBatch = 0
                    ScrollId = 0
                    BranchCode = Rs.Item("BranchCode")
                    Acno = Rs.Item("GLAccountNumber")
                    If objDaily.Accounts.GetRecord(Acno) = True Then
                        ' The first matching index wins; finishing the loop without a match skips
                        ' the row.
                        For nn1 = 1 To Rec19
                            If acnos(nn1) = Acno Then
                                Rvrs = fyn(nn1)
                                GoTo 1110
                            End If
                        Next
                        GoTo Next_n1
1110:
                        ' d1, Ledger and OldRvrs keep the GL account's values so the second leg
                        ' can be booked on it after the contra account has been loaded.
                        d1 = Acno
                        Ledger = objDaily.Accounts.Ledger
                        OldRvrs = Rvrs
                        Acno = acnoe(nn1)
                        If objDaily.Accounts.GetRecord(Acno) = True Then
                            ' With flag "Y" the whole balance moves: Amount is the absolute row
                            ' balance. Base types below 4 post code 6 on the contra account and
                            ' code 3 on the GL account; above 3 the codes swap.
                            If Rvrs = "Y" Then
                                Amount = Math.Abs(Rs("Bal"))
                                LedgerNumber = objDaily.Accounts.Ledger

                                'Temp checking base type wrong
                                If Rs("BaseType") < 4 Then
                                    CreditDebit = 6
                                    ' The wording uses the contra account's alpha code, since that
                                    ' record is loaded, and the GL leg reuses the same text.
                                    Particulars = "Dr total of " & objDaily.Accounts.AccountType.AlphaCode
                                    Call DailyTransaction()
                                ElseIf Rs("BaseType") > 3 Then
                                    CreditDebit = 3
                                    Particulars = "Cr total of " & objDaily.Accounts.AccountType.AlphaCode
                                    Call DailyTransaction()
                                End If
                                Acno = d1
                                LedgerNumber = Ledger
                                Rvrs = OldRvrs
                                'Temp checking base type wrong
                                If Rs("BaseType") < 4 Then
                                    CreditDebit = 3
                                    Call DailyTransaction()
                                ElseIf Rs("BaseType") > 3 Then
                                    CreditDebit = 6
                                    Call DailyTransaction()
                                End If
                            Else
                                ' Otherwise only the difference from the contra account's opening
                                ' balance moves. For example, balance 5000 and opening 4200 give
                                ' d2 = 800: the contra account gets code 3 and the GL account code
                                ' 6, both for 800. A d2 of -800 swaps the codes. Base type changes
                                ' only the "Dr diff" or "Cr diff" wording.
                                d2 = Rs("Bal") - objDaily.Accounts.OpeningBalance
                                Amount = Math.Abs(d2)
                                If Amount = 0 Then GoTo Next_n1
                                LedgerNumber = objDaily.Accounts.Ledger
                                If Rs("BaseType") < 4 Then
                                    If d2 > 0 Then
                                        Particulars = "Dr diff of " & objDaily.Accounts.AccountType.AlphaCode
                                        CreditDebit = 3
                                        Call DailyTransaction()
                                        Acno = d1
                                        LedgerNumber = Ledger
                                        Rvrs = OldRvrs
                                        CreditDebit = 6
                                        Call DailyTransaction()
                                    ElseIf d2 < 0 Then
                                        Particulars = "Dr diff of " & objDaily.Accounts.AccountType.AlphaCode
                                        CreditDebit = 6
                                        Call DailyTransaction()
                                        Acno = d1
                                        LedgerNumber = Ledger
                                        Rvrs = OldRvrs
                                        CreditDebit = 3
                                        Call DailyTransaction()
                                    End If
                                ElseIf Rs("BaseType") > 3 Then
                                    If d2 > 0 Then
                                        Particulars = "Cr diff of " & objDaily.Accounts.AccountType.AlphaCode
                                        CreditDebit = 3
                                        Call DailyTransaction()
                                        Acno = d1
                                        LedgerNumber = Ledger
                                        Rvrs = OldRvrs
                                        CreditDebit = 6
                                        Call DailyTransaction()
                                    ElseIf d2 < 0 Then
                                        Particulars = "Cr diff of " & objDaily.Accounts.AccountType.AlphaCode
                                        CreditDebit = 6
                                        Call DailyTransaction()
                                        Acno = d1
                                        LedgerNumber = Ledger
                                        Rvrs = OldRvrs
                                        CreditDebit = 3
                                        Call DailyTransaction()
                                    End If
                                End If
                            End If
                        End If
                    End If
Next_n1:
1200:
                Next
            End With

            rsMain = Nothing
            objDaily = Nothing
            objFriTrans = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SbCaCcContra", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Posts, for each branch row returned for WorkingDate and PoLapsPeriod, a pair moving the
    ''' row's total between the pay-order account CodePO and the lapsed account CodePOLaps. The
    ''' single flag fyn applies to all rows: "Y" moves the whole absolute total; anything else moves
    ''' only the difference from the lapsed account's opening balance.
    ''' </summary>
    Function LapsPayOrder(ByVal CodePO As Double, ByVal CodePOLaps As Double, ByVal PoLapsPeriod As Short, ByVal fyn As String, ByVal Hcg As String, ByVal FriTransTrn As Boolean) As Boolean

        Dim d1 As Double, d2 As Decimal
        Dim Rs As DataRow
        Dim Ledger As Short
        Try
            Rvrs = fyn
            optFriTrans = Hcg
            FriTransTable = FriTransTrn

            objFriTrans = New Solroza.Banking.CBS.CBSData.dFriTrans
            objDaily = New bDailyTransactions

            rsMain = objFriTrans.LapsPayOrder(WorkingDate, PoLapsPeriod)
            TrnType = 3

            With rsMain

                For Each Rs In rsMain.Rows
                    FritransBatch = 0
                    ScrollId = 0
                    BranchCode = Rs.Item("BranchCode")

                    Acno = CodePO
                    ' Both accounts are reloaded on every row; if either one is missing, the row
                    ' posts nothing.
                    If objDaily.Accounts.GetRecord(Acno) = True Then
1210:
                        d1 = Acno
                        Ledger = objDaily.Accounts.Ledger
                        Acno = CodePOLaps
                        If objDaily.Accounts.GetRecord(Acno) = True Then
                            LedgerNumber = objDaily.Accounts.Ledger
                            ' Whole-total case: the lapsed account gets code 3 and the pay-order
                            ' account code 6.
                            If Rvrs = "Y" Then
                                Amount = Math.Abs(Rs("total"))
                                Particulars = "Total Lapse PO "
                                CreditDebit = 3
                                Call DailyTransaction()
                                ' Restoring the saved ledger together with the account makes the
                                ' second leg book on the pay-order account's own ledger.
                                Acno = d1
                                LedgerNumber = Ledger
                                CreditDebit = 6
                                Call DailyTransaction()
                            Else
                                ' For example, total 1500 and opening 1000 give d2 = 500: the
                                ' lapsed account gets code 3 and the pay-order account code 6,
                                ' both for 500. A total of 700 gives -300 with the codes swapped,
                                ' and equal values skip the row.
                                d2 = Rs("total") - objDaily.Accounts.OpeningBalance
                                If d2 = 0 Then GoTo Next_n1
                                Amount = Math.Abs(d2)
                                Particulars = "Diff Lapse BC"
                                If d2 > 0 Then
                                    CreditDebit = 3
                                    Call DailyTransaction()
                                    Acno = d1
                                    LedgerNumber = Ledger
                                    CreditDebit = 6
                                    Call DailyTransaction()
                                ElseIf d2 < 0 Then
                                    CreditDebit = 6
                                    Call DailyTransaction()
                                    Acno = d1
                                    LedgerNumber = Ledger
                                    CreditDebit = 3
                                    Call DailyTransaction()
                                End If
                            End If
                        End If
                    End If
Next_n1:
1400:               'must begin in a new account 300505
                Next
            End With

            rsMain = Nothing
            objDaily = Nothing
            objFriTrans = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LapsPayOrder", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Transfers each listed account's branch total to the head-office account. A row posts only
    ''' when its Acno appears in acnos(1 to Rec19); the first match posts both legs and ends the
    ''' search. Schedule numbers are parsed from text with Val, so non-numeric text yields 0.
    ''' RemBranch is converted implicitly to the integer remittance branch under Option Strict Off.
    ''' </summary>
    Function DDMTTT2HO(ByVal CodeHO As Double, ByVal Rec19 As Short, ByRef acnos() As Double, ByVal txtDrSchdl As String, ByVal txtCrSchdl As String, ByVal RemBranch As String, ByVal AdNo As Integer, ByVal Hcg As String, ByVal FriTransTrn As Boolean) As Boolean

        Dim Rs As DataRow, Nn1 As Short

        Try

            optFriTrans = Hcg
            FriTransTable = FriTransTrn

            objFriTrans = New Solroza.Banking.CBS.CBSData.dFriTrans
            objDaily = New bDailyTransactions

            rsMain = objFriTrans.DDMTTT2HO
            TrnType = 3
            RemBranchCode = RemBranch
            AdviceNo = AdNo

            With rsMain

                ' The head office account is looked up once; a row is posted only when it exists.
                Dim blnHOFound As Boolean = objDaily.Accounts.GetRecord(CodeHO)
                For Each Rs In rsMain.Rows
                    FritransBatch = 0
                    ScrollId = 0
                    BranchCode = Rs.Item("BranchCode")
                    Acno = Rs.Item("Acno")
                    ' Amount is always the absolute total; the sign of total picks the codes and
                    ' schedules below.
                    Amount = Math.Abs(Rs.Item("total"))
                    ' A row is skipped when the head-office account is missing, so neither leg posts.
                    If blnHOFound AndAlso objDaily.Accounts.GetRecord(Acno) = True Then
                        For Nn1 = 1 To Rec19
                            If Rs.Item("Acno") = acnos(Nn1) Then
                                Particulars = "Transfer to HO"
                                LedgerNumber = objDaily.Accounts.Ledger
                                CreditDebit = 6

                                Schdl = Val(txtDrSchdl)

                                ' For example, total -250 gives the account leg code 3 with the
                                ' credit schedule for 250, and the head-office leg code 6 with the
                                ' credit schedule. A positive total gives the account code 6 and
                                ' head office code 3, both with the debit schedule.
                                If Rs.Item("total") < 0 Then
                                    CreditDebit = 3

                                    Schdl = Val(txtCrSchdl)
                                End If
                                DailyTransaction()
                                ' The head-office leg names the source account; Acno is
                                ' overwritten here, but the next row reloads it from its own data.
                                Particulars = "Transfer from " & Rs.Item("Acno")
                                Acno = CodeHO
                                ' The head-office account was found before the account leg
                                ' posted; this reloads it for the head-office leg.
                                If objDaily.Accounts.GetRecord(Acno) = False Then Exit For

                                CreditDebit = 3

                                Schdl = Val(txtDrSchdl)
                                LedgerNumber = objDaily.Accounts.Ledger
                                If Rs.Item("total") < 0 Then
                                    CreditDebit = 6

                                    Schdl = Val(txtCrSchdl)
                                End If
                                DailyTransaction()
                                Exit For
                            End If
                        Next
                    End If
                Next
            End With

            rsMain = Nothing
            objDaily = Nothing
            objFriTrans = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DDMTTT2HO", g_modName)
        End Try

    End Function

End Class
