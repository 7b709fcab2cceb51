' Posts month-end transfer and contra entries. Each public method gets a table of branch rows from
' dFriTrans, walks its rows, and writes ledger entries through a bDailyTransactions helper. No
' posting data is passed as arguments: each method sets instance fields (optFriTrans,
' FriTransTable, TrnType, BranchCode, Acno, Amount, CreditDebit, LedgerNumber, Particulars) and
' then calls the parameterless DailyTransaction, so those fields must be set before every call.
' objDaily.Accounts.GetRecord loads an account whose Ledger and GLPL values are read next, so the
' most recent GetRecord decides which ledger a leg uses. Paired legs use CreditDebit values 3 and
' 6 on opposite sides.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSCommon
Imports Solroza.Banking.ENums
Partial Public Class bFriTrans : Inherits BusinessCommon
    'Module Code: MMM

    Public Function AnyAccountTransfer(ByVal Rec19 As Short, ByRef acnos() As Double, ByRef acnoe() As Double, ByVal Hcg As String, ByVal FriTransTrn As Boolean) As Boolean
        '*****************************************************************
        '*                                                               *
        '*    THIS FUNCTION  IS FOR ANY ACCOUNT TO ANY ACCOUNT TRANSFER  *
        '*    MODULE CODE : MMM   MONTH END                              *
        '*                                                               *
        '*****************************************************************
        Dim rsRow As DataRow

        ' rCnt walks the 1-based pair arrays, where acnos(rCnt) is a source account and
        ' acnoe(rCnt) its target, for rCnt from 1 to Rec19. Both arrays need at least Rec19 + 1
        ' elements, element 0 is never read, and a Rec19 of 0 or less posts nothing.
        Dim rCnt As Short
        Try
            ' Hcg and FriTransTrn are stored on the instance rather than passed on, so the later
            ' DailyTransaction calls see them; the same two assignments open every method here.
            optFriTrans = Hcg
            FriTransTable = FriTransTrn
            objFriTrans = New dFriTrans
            Me.objDaily = New bDailyTransactions
            ' The data layer returns the rows to post; each row supplies BranchCode, Acno and a
            ' signed total.
            Me.rsMain = objFriTrans.AnyAccountTransfer


            ' TrnType 3 is set once per run and holds for every posting the loop makes.
            TrnType = 3
            For Each rsRow In Me.rsMain.Rows
                ' Batch and scroll numbers are reset per source row so no value left by the
                ' previous row's postings carries into this one.
                Me.FritransBatch = 0
                Me.ScrollId = 0

                Me.BranchCode = rsRow("BranchCode")
                Me.Acno = rsRow("Acno")
                ' The amount is posted unsigned, and the sign of total picks each leg's
                ' CreditDebit value. For total = -500 the source leg posts 500 with 3 and the
                ' target 500 with 6; for 500 the codes are reversed. A zero total still posts with
                ' Amount 0.
                Me.Amount = Math.Abs(rsRow("total"))
                ' GetRecord loads the source account into objDaily.Accounts, whose Ledger is read
                ' below; rows whose account is not found are skipped.
                If objDaily.Accounts.GetRecord(Me.Acno) Then
                    For rCnt = 1 To Rec19
                        ' Only the first pair whose source equals the row's account is used,
                        ' because both branches below end in Exit For.
                        If rsRow("Acno") = acnos(rCnt) Then
                            Me.Particulars = "Transfer to " & acnoe(rCnt)
                            Me.LedgerNumber = Me.objDaily.Accounts.Ledger
                            Me.CreditDebit = 6
                            If rsRow("total") < 0 Then
                                Me.CreditDebit = 3
                            End If
                            Me.DailyTransaction()
                            ' Particulars is built from the row before Acno is overwritten by the
                            ' target, so it still names the source account.
                            Me.Particulars = "Transfer from " & rsRow("Acno")
                            ' Acno now points at the target; the next row reassigns it from its
                            ' own data.
                            Me.Acno = acnoe(rCnt)
                            ' Loading the target replaces the source record in objDaily.Accounts,
                            ' so Ledger below is the target's ledger.
                            If objDaily.Accounts.GetRecord(Me.Acno) Then
                                Me.CreditDebit = 3
                                Me.LedgerNumber = Me.objDaily.Accounts.Ledger
                                ' The target leg takes the opposite code to the source leg, so
                                ' each matched row yields one entry of each code for the same
                                ' amount.
                                If rsRow("total") < 0 Then
                                    Me.CreditDebit = 6
                                End If

                                Me.DailyTransaction()
                            Else

                                Exit For
                            End If
                            Exit For
                        End If
                    Next
                End If

            Next

            ' References are released only on success. An exception is wrapped by LANVOVEXError and
            ' rethrown, so the caller receives either True or an exception.
            rsMain = Nothing
            objDaily = Nothing
            objFriTrans = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AnyAccountTransfer", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Moves positive overdue balances out of a GL account. For a row whose GLAccountNumber matches
    ''' acnos(rCnt), it posts code 6 on acnoe(rCnt) and code 3 on that account's contra account,
    ''' both for the row's total.
    ''' </summary>
    Public Function LoanOverDueBalanceTransfer(ByVal Rec19 As Short, ByRef acnos() As Double, ByRef acnoe() As Double, ByVal Hcg As String, ByVal FriTransTrn As Boolean) As Boolean
        '*****************************************************************
        '*                                                               *
        '*    THIS FUNCTION  IS FOR LOAN OVERDUE BALACE TRANSFER MODULE FROM   *
        '*    GL TO NEXT GL INTEREST IDD ELIGIBLE GL                              *
        '*    MODULE CODE : MMM   MONTH END                              *
        '*****************************************************************
        Dim rsRow As DataRow
        Dim rCnt As Short
        Dim TableName As String
        Try
            optFriTrans = Hcg
            FriTransTable = FriTransTrn
            ' The source table name carries NodeID, so each node reads its own overdue table,
            ' named "loanodtable" followed by that node's identifier.
            TableName = "loanodtable" & NodeID
            objFriTrans = New dFriTrans
            rsMain = objFriTrans.LoanOverDueBalanceTransfer(TableName)
            Me.objDaily = New bDailyTransactions
            TrnType = 3
            For Each rsRow In rsMain.Rows
                Me.FritransBatch = 0
                Me.ScrollId = 0
                Me.BranchCode = rsRow("BranchCode")
                ' Unlike the other transfers, the total is not made absolute. Rows with a total of
                ' zero or less are skipped by the test below, so every posted amount is positive
                ' and the legs always use 6 then 3.
                Me.Amount = rsRow("total")
                If Me.Amount > 0 Then
                    For rCnt = 1 To Rec19
                        ' Rows are matched on GLAccountNumber, not Acno.
                        If rsRow("GLAccountNumber") = acnos(rCnt) Then
                            If Me.objDaily.Accounts.GetRecord(acnoe(rCnt)) Then
                                ' The pair is posted only when contraacno on the record loaded for
                                ' acnoe(rCnt) tests true. Exit For sits inside this branch, so if
                                ' the account is not found or the test fails, the loop keeps
                                ' checking later pairs for the same GL.
                                If Me.objDaily.Accounts.GLPL.contraacno Then
                                    Me.Acno = acnoe(rCnt)
                                    Me.Particulars = "OD Bal Transfer to " & Me.objDaily.Accounts.GLPL.contraacno
                                    Me.LedgerNumber = Me.objDaily.Accounts.Ledger
                                    Me.CreditDebit = 6

                                    Me.DailyTransaction()
                                    ' The contra number is read from the record loaded for
                                    ' acnoe(rCnt), and the contra record is then loaded for the
                                    ' second entry's ledger.
                                    Me.Acno = Me.objDaily.Accounts.GLPL.contraacno

                                    ' Particulars is built before the contra record is loaded, so
                                    ' GLPL.AcNo here still reads the record of the first leg's
                                    ' account.
                                    Me.Particulars = "OD Bal Transfer from " & Me.objDaily.Accounts.GLPL.AcNo
                                    If Me.objDaily.Accounts.GetRecord(Me.Acno) Then
                                        Me.LedgerNumber = Me.objDaily.Accounts.Ledger
                                    End If
                                    Me.CreditDebit = 3

                                    Me.DailyTransaction()
                                    ' Leaving the scan after a posted pair means each row moves
                                    ' its balance once.
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If
            Next

            rsMain = Nothing
            objDaily = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LoanOverDueBalanceTransfer", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' For each row whose account appears in acnos, posts two entries of the same size on that same
    ''' account, first with CreditDebit 3 and then with 6, under "Contra of F.D."; no target array
    ''' is taken.
    ''' </summary>
    Public Function FDAccountDr(ByVal Rec19 As Short, ByRef acnos() As Double, ByVal Hcg As String, ByVal FriTransTrn As Boolean) As Boolean
        '*****************************************************************
        '*                                                               *
        '*   THIS FUNCTION IS FOR FD ACCOUNT DR IN LOANEQUI TABLE        *
        '*   MODULE CODE : MMM   MONTH END                               *
        '*                                                               *
        '*****************************************************************
        Dim rsRow As DataRow

        Dim rCnt As Short
        Try
            optFriTrans = Hcg
            FriTransTable = FriTransTrn
            objFriTrans = New dFriTrans
            objDaily = New bDailyTransactions
            rsMain = objFriTrans.FDAccountDr


            TrnType = 3
            For Each rsRow In Me.rsMain.Rows
                Me.FritransBatch = 0
                Me.ScrollId = 0
                Me.BranchCode = rsRow("BranchCode")
                Me.Acno = rsRow("Acno")
                ' The sign of total has no effect here, so totals of 200 and -200 both post 200 on
                ' each side.
                Me.Amount = Math.Abs(rsRow("total"))

                ' Rows whose account cannot be loaded are skipped before any pair is checked.
                If objDaily.Accounts.GetRecord(Me.Acno) Then
                    For rCnt = 1 To Rec19
                        If rsRow("Acno") = acnos(rCnt) Then

                            Me.Particulars = "Contra of F.D."
                            Me.CreditDebit = 3

                            ' Both calls use the same Acno and Amount; only CreditDebit changes
                            ' between them.
                            Me.DailyTransaction()
                            Me.CreditDebit = 6

                            Me.DailyTransaction()
                            Exit For
                        End If
                    Next
                End If
            Next
            rsMain = Nothing
            objDaily = Nothing
            objFriTrans = Nothing

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FDAccountDr", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' For each row whose account matches acnos(rCnt), posts the row's absolute total twice on
    ''' acnoe(rCnt): once with code 3 under the credit schedule and once with code 6 under the debit
    ''' schedule, both with particulars naming the source account.
    ''' </summary>
    Public Function MtTtPayable(ByVal Rec19 As Short, ByRef acnos() As Double,
                                        ByRef acnoe() As Double, ByVal Hcg As String, ByVal FriTransTrn As Boolean, ByVal txtCrSchdl As String, ByVal txtDrSchdl As String) As Boolean
        '*****************************************************************
        '*                                                               *
        '*   THIS FUNCTION IS FOR MT TT PAYABLE TO INT MT PAYABLE        *
        '*   MODULE CODE : MMM   MONTH END                               *
        '*                                                               *
        '*****************************************************************
        Dim rsRow As DataRow

        Dim rCnt As Short
        Try
            optFriTrans = Hcg
            FriTransTable = FriTransTrn
            objFriTrans = New dFriTrans
            objDaily = New bDailyTransactions
            rsMain = objFriTrans.MtTtPayable


            TrnType = 3
            For Each rsRow In Me.rsMain.Rows
                Me.FritransBatch = 0
                Me.ScrollId = 0
                Me.BranchCode = rsRow("BranchCode")

                For rCnt = 1 To Rec19
                    If rsRow("Acno") = acnos(rCnt) Then
                        ' Amount is assigned only on a match, so rows matching no pair leave the
                        ' posting fields untouched.
                        Me.Amount = Math.Abs(rsRow("total"))
                        Me.Acno = acnoe(rCnt)
                        ' If acnoe(rCnt) cannot be loaded there is no Exit For, so the loop goes
                        ' on to later pairs that may list the same source.
                        If objDaily.Accounts.GetRecord(Me.Acno) Then
                            Me.CreditDebit = 3
                            ' Val reads the leading number of the schedule text, so "12" gives 12
                            ' and empty or non-numeric text gives 0. Schdl is set before each leg
                            ' because the two legs use different schedules.
                            Me.Schdl = Val(txtCrSchdl)
                            Me.Particulars = "Transfer from " & acnos(rCnt)
                            Me.DailyTransaction()
                            Me.CreditDebit = 6
                            Me.Schdl = Val(txtDrSchdl)
                            Me.Particulars = "Transfer from " & acnos(rCnt)

                            Me.DailyTransaction()
                            Exit For
                        End If

                    End If

                Next
            Next


            rsMain = Nothing
            objDaily = Nothing
            objFriTrans = Nothing

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MtTtPayable", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Books OCC movements as contra entries between two fixed accounts. For each row, five
    ''' components (issue, release, issue purchase, release purchase, return) are adjusted by the
    ''' mode in fyn and posted on acnos, then posted again on acnoe with the opposite codes.
    ''' </summary>
    Public Function OccContra(ByVal fyn As String, ByVal acnos As Double, ByVal acnoe As Double,
                                  ByVal Hcg As String, ByVal FriTransTrn As Boolean) As Boolean
        '*****************************************************************
        '*                                                               *
        '*   THIS FUNCTION IS FOR OCC CONTRA  in GL Aprch,comproch,Down  *
        '*   MODULE CODE : MMM   MONTH END                               *
        '*                                                               *
        '*****************************************************************
        Dim rsRow As DataRow
        Dim AmtIss As Decimal, AmtRel As Decimal, AmtIpprch As Decimal, AmtRpprch As Decimal, AmtRtn As Decimal = 0

        Try
            ' The mode is kept in Rvrs and also passed to the query with WorkingDate, so it
            ' affects both which rows come back and how their amounts are netted below.
            Me.Rvrs = fyn
            optFriTrans = Hcg
            FriTransTable = FriTransTrn
            objFriTrans = New dFriTrans
            Me.objDaily = New bDailyTransactions
            Me.rsMain = objFriTrans.OccContra(Me.WorkingDate, Me.Rvrs)


            TrnType = 3
            For Each rsRow In Me.rsMain.Rows
                Me.FritransBatch = 0
                Me.ScrollId = 0
                Me.BranchCode = rsRow("BranchCode")
                AmtIss = rsRow("AmtIss")
                AmtRel = rsRow("AmtRel")
                AmtRtn = rsRow("AmtRtn")
                AmtIpprch = rsRow("AmtIprch")
                AmtRpprch = rsRow("AmtRprch")

                ' "Y" posts all components as read. "WPY" nets purchases out of issue and release:
                ' Iss 1000, Rel 400, Iprch 100, Rprch 50 gives Iss 900, Rel 350, purchases 0.
                ' "WPN" and any other value fold everything into AmtIss: 1000 - 100 - 400 + 50 =
                ' 550, with the rest zeroed. AmtRtn is never adjusted.
                Select Case Me.Rvrs
                    Case "Y"
                    Case "WPY"
                        AmtIss = AmtIss - AmtIpprch
                        AmtRel = AmtRel - AmtRpprch
                        AmtIpprch = 0
                        AmtRpprch = 0
                    Case "WPN"
                        AmtIss = AmtIss - AmtIpprch - AmtRel + AmtRpprch
                        AmtRel = 0
                        AmtIpprch = 0
                        AmtRpprch = 0
                    Case Else
                        AmtIss = AmtIss - AmtRel - AmtIpprch + AmtRpprch
                        AmtRel = 0
                        AmtIpprch = 0
                        AmtRpprch = 0
                End Select
                Me.Acno = acnos
                ' Each side is gated by its own GetRecord, so if only one of acnos and acnoe
                ' loads, only that side's entries are posted for the row.
                If Me.objDaily.Accounts.GetRecord(Me.Acno) Then
                    Me.LedgerNumber = Me.objDaily.Accounts.Ledger
                    ' Every component gets its own DailyTransaction call even when it is zero, so
                    ' the netting modes post Amount 0 for the components they cleared. A negative
                    ' AmtIss of -550 posts 550 with code 6 here and 3 on acnoe.
                    Me.Amount = Math.Abs(AmtIss)
                    Me.CreditDebit = 3
                    If AmtIss < 0 Then Me.CreditDebit = 6
                    Me.Particulars = "OCC contra booking"
                    Me.DailyTransaction()

                    Me.Amount = Math.Abs(AmtRel)
                    Me.CreditDebit = 6
                    If AmtRel < 0 Then Me.CreditDebit = 3
                    Me.Particulars = "OCC contra recv"
                    Me.DailyTransaction()

                    Me.Amount = Math.Abs(AmtIpprch)
                    Me.CreditDebit = 6
                    If AmtIpprch < 0 Then Me.CreditDebit = 3
                    Me.Particulars = "OCC contra prch"
                    Me.DailyTransaction()

                    Me.Amount = Math.Abs(AmtRpprch)
                    Me.CreditDebit = 3
                    If AmtRpprch < 0 Then Me.CreditDebit = 6
                    Me.Particulars = "OCC contra prch recv"
                    Me.DailyTransaction()

                    Me.Amount = Math.Abs(AmtRtn)
                    Me.CreditDebit = 6
                    If AmtRtn < 0 Then Me.CreditDebit = 3
                    Me.Particulars = "OCC contra return"
                    Me.DailyTransaction()
                End If
                Me.Acno = acnoe
                ' The acnoe side repeats the same five components in the same order with every
                ' code swapped, so each component gives opposite entries across the two accounts.
                If Me.objDaily.Accounts.GetRecord(Me.Acno) Then
                    Me.LedgerNumber = Me.objDaily.Accounts.Ledger
                    Me.Amount = Math.Abs(AmtIss)
                    Me.CreditDebit = 6
                    If AmtIss < 0 Then Me.CreditDebit = 3
                    Me.Particulars = "OCC contra booking"
                    Me.DailyTransaction()

                    Me.Amount = Math.Abs(AmtRel)
                    Me.CreditDebit = 3
                    If AmtRel < 0 Then Me.CreditDebit = 6
                    Me.Particulars = "OCC contra recv"
                    Me.DailyTransaction()

                    Me.Amount = Math.Abs(AmtIpprch)
                    Me.CreditDebit = 3
                    If AmtIpprch < 0 Then Me.CreditDebit = 6
                    Me.Particulars = "OCC contra prch"
                    Me.DailyTransaction()

                    Me.Amount = Math.Abs(AmtRpprch)
                    Me.CreditDebit = 6
                    If AmtRpprch < 0 Then Me.CreditDebit = 3
                    Me.Particulars = "OCC contra prch recv"
                    Me.DailyTransaction()

                    Me.Amount = Math.Abs(AmtRtn)
                    Me.CreditDebit = 3
                    If AmtRtn < 0 Then Me.CreditDebit = 6
                    Me.Particulars = "OCC contra Return"

                    Me.DailyTransaction()

                End If

            Next

            rsMain = Nothing
            objDaily = Nothing
            objFriTrans = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "OccContra", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Contra posting as in OccContra, but for OBC rows with four components and no return leg; the
    ''' mode in fyn drives both the query and the netting.
    ''' </summary>
    Public Function ObcContra(ByVal fyn As String, ByVal acnos As Double, ByVal acnoe As Double,
                                  ByVal Hcg As String, ByVal FriTransTrn As Boolean) As Boolean
        '*****************************************************************
        '*                                                               *
        '*   THIS FUNCTION IS FOR OBC CONTRA  in GL Aprch,comproch       *
        '*   MODULE CODE : MMM   MONTH END                               *
        '*                                                               *
        '*****************************************************************
        Dim rsRow As DataRow

        Dim AmtIss As Decimal, AmtRel As Decimal, AmtIpprch As Decimal, AmtRpprch As Decimal
        Try
            Me.Rvrs = fyn
            optFriTrans = Hcg
            FriTransTable = FriTransTrn
            objFriTrans = New dFriTrans
            Me.objDaily = New bDailyTransactions
            Me.rsMain = objFriTrans.ObcContra(Me.WorkingDate, Me.Rvrs)


            TrnType = 3
            For Each rsRow In Me.rsMain.Rows
                Me.FritransBatch = 0
                Me.ScrollId = 0
                Me.BranchCode = rsRow("BranchCode")
                AmtIss = rsRow("AmtIss")
                AmtRel = rsRow("AmtRel")
                AmtIpprch = rsRow("AmtIprch")
                AmtRpprch = rsRow("AmtRprch")

                ' "WPN" and the default case use the same formula, so any mode other than "Y" and
                ' "WPY" folds all four components into AmtIss. Iss 800, Rel 300, Iprch 60, Rprch
                ' 20 gives 800 - 300 - 60 + 20 = 460.
                Select Case Me.Rvrs
                    Case "Y"
                    Case "WPY"
                        AmtIss = AmtIss - AmtIpprch
                        AmtRel = AmtRel - AmtRpprch
                        AmtIpprch = 0
                        AmtRpprch = 0
                    Case "WPN"
                        AmtIss = AmtIss - AmtRel - AmtIpprch + AmtRpprch
                        AmtRel = 0
                        AmtIpprch = 0
                        AmtRpprch = 0
                    Case Else
                        AmtIss = AmtIss - AmtRel - AmtIpprch + AmtRpprch
                        AmtRel = 0
                        AmtIpprch = 0
                        AmtRpprch = 0
                End Select
                Me.Acno = acnos

                If Me.objDaily.Accounts.GetRecord(Me.Acno) Then
                    Me.LedgerNumber = Me.objDaily.Accounts.Ledger
                    Me.Amount = Math.Abs(AmtIss)
                    Me.CreditDebit = 3
                    If AmtIss < 0 Then Me.CreditDebit = 6
                    Me.Particulars = "OBC contra booking"
                    Me.DailyTransaction()
                    Me.Amount = Math.Abs(AmtRel)
                    Me.CreditDebit = 6
                    If AmtRel < 0 Then Me.CreditDebit = 3
                    Me.Particulars = "OBC contra recv"
                    Me.DailyTransaction()
                    Me.Amount = Math.Abs(AmtIpprch)
                    Me.CreditDebit = 6
                    If AmtIpprch < 0 Then Me.CreditDebit = 3
                    Me.Particulars = "OBC contra prch"
                    Me.DailyTransaction()
                    Me.Amount = Math.Abs(AmtRpprch)
                    Me.CreditDebit = 3
                    If AmtRpprch < 0 Then Me.CreditDebit = 6
                    Me.Particulars = "OBC contra prch recv"
                    Me.DailyTransaction()
                End If
                Me.Acno = acnoe
                ' Zero components are still posted on this side too, and each code is the opposite
                ' of its acnos counterpart.
                If Me.objDaily.Accounts.GetRecord(Me.Acno) Then
                    Me.LedgerNumber = Me.objDaily.Accounts.Ledger
                    Me.Amount = Math.Abs(AmtIss)
                    Me.CreditDebit = 6
                    If AmtIss < 0 Then Me.CreditDebit = 3
                    Me.Particulars = "OBC contra booking"
                    Me.DailyTransaction()
                    Me.Amount = Math.Abs(AmtRel)
                    Me.CreditDebit = 3
                    If AmtRel < 0 Then Me.CreditDebit = 6
                    Me.Particulars = "OBC contra recv"
                    Me.DailyTransaction()
                    Me.Amount = Math.Abs(AmtIpprch)
                    Me.CreditDebit = 3
                    If AmtIpprch < 0 Then Me.CreditDebit = 6
                    Me.Particulars = "OBC contra prch"
                    Me.DailyTransaction()
                    Me.Amount = Math.Abs(AmtRpprch)
                    Me.CreditDebit = 6
                    If AmtRpprch < 0 Then Me.CreditDebit = 3
                    Me.Particulars = "OBC contra prch recv"
                    Me.DailyTransaction()
                End If
            Next
            rsMain = Nothing
            objDaily = Nothing
            objFriTrans = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ObcContra", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Posts ICC contra entries between acnos and acnoe for three components: issue, release and
    ''' return. In this method the two accounts come before fyn in the parameter list, unlike
    ''' OccContra and ObcContra.
    ''' </summary>
    Public Function IccContra(ByVal acnos As Double, ByVal acnoe As Double, ByVal fyn As String,
                                  ByVal Hcg As String, ByVal FriTransTrn As Boolean) As Boolean
        '*****************************************************************
        '*                                                               *
        '*   THIS FUNCTION IS FOR ICC CONTRA  in GL inchq,incrchq,incol  *
        '*   MODULE CODE : MMM   MONTH END                               *
        '*                                                               *
        '*****************************************************************
        Dim rsRow As DataRow

        Dim AmtIss As Decimal, AmtRel As Decimal, AmtRtn As Decimal
        Try
            Me.Rvrs = fyn
            optFriTrans = Hcg
            FriTransTable = FriTransTrn
            objFriTrans = New dFriTrans
            Me.objDaily = New bDailyTransactions
            ' Rows are fetched by WorkingDate alone, and the amounts below are posted as read with
            ' no mode-based netting.
            Me.rsMain = objFriTrans.IccContra(Me.WorkingDate)


            TrnType = 3
            For Each rsRow In Me.rsMain.Rows
                Me.FritransBatch = 0
                Me.ScrollId = 0
                Me.BranchCode = rsRow("BranchCode")
                AmtIss = rsRow("AmtIss")
                AmtRel = rsRow("AmtRel")
                ' The return component comes from column AmtRet.
                AmtRtn = rsRow("AmtRet")
                Me.Acno = acnos
                If Me.objDaily.Accounts.GetRecord(Me.Acno) Then
                    Me.LedgerNumber = Me.objDaily.Accounts.Ledger
                    Me.Amount = Math.Abs(AmtIss)
                    ' Issue takes 3 on acnos and 6 on acnoe, and release and return take the
                    ' reverse, each flipped when its amount is negative. For AmtRel = -75 the
                    ' acnos leg posts 75 with 3.
                    Me.CreditDebit = 3
                    If AmtIss < 0 Then Me.CreditDebit = 6
                    Me.Particulars = "ICC contra booking"
                    Me.DailyTransaction()
                    Me.Amount = Math.Abs(AmtRel)
                    Me.CreditDebit = 6
                    If AmtRel < 0 Then Me.CreditDebit = 3
                    Me.Particulars = "ICC contra recv"
                    Me.DailyTransaction()
                    Me.Amount = Math.Abs(AmtRtn)
                    Me.CreditDebit = 6
                    If AmtRtn < 0 Then Me.CreditDebit = 3
                    Me.Particulars = "ICC contra return"
                    Me.DailyTransaction()
                End If
                Me.Acno = acnoe
                If Me.objDaily.Accounts.GetRecord(Me.Acno) Then
                    Me.LedgerNumber = Me.objDaily.Accounts.Ledger
                    Me.Amount = Math.Abs(AmtIss)
                    Me.CreditDebit = 6
                    If AmtIss < 0 Then Me.CreditDebit = 3
                    Me.Particulars = "ICC contra booking"
                    Me.DailyTransaction()
                    Me.Amount = Math.Abs(AmtRel)
                    Me.CreditDebit = 3
                    If AmtRel < 0 Then Me.CreditDebit = 6
                    Me.Particulars = "ICC contra recv"
                    Me.DailyTransaction()
                    Me.Amount = Math.Abs(AmtRtn)
                    Me.CreditDebit = 3
                    If AmtRtn < 0 Then Me.CreditDebit = 6
                    Me.Particulars = "ICC contra return"
                    Me.DailyTransaction()
                End If
            Next
            ' rsMain, objDaily and objFriTrans are reassigned at the start of every method, so an
            ' earlier run cannot leak rows or records into the next one.
            rsMain = Nothing
            objDaily = Nothing
            objFriTrans = Nothing
            Return True
        Catch ex As Exception
            ' The method name passed to LANVOVEXError marks which month-end step failed in the
            ' rethrown error.
            Throw LANVOVEXError(ex, "IccContra", g_modName)
        End Try
    End Function
End Class
