' Builds the expense side of a trial balance by appending rows to the main report table, one pass
' for each account group whose offset from 9999002000000, divided by 1000 and floored, is 50 or
' less. CreateExpenseSide works through three levels: a group of 1000 account numbers, subgroups
' of 100 inside it, and then the single accounts. It writes a heading or amount row for a level
' only when that level's balance sum is not zero. When bTrialBalForAllBranches is set, each
' subgroup head and each account is split into branch lines, read from a BranchGLPL table or from
' the balances table, and closed by a total row. Rows are numbered from the running lngSrNo. After
' each subgroup the table is saved with UpdateDataTableOpenConn and reloaded in SrNo order, so
' that the subtotal and main-total columns can be written onto the last row.
#Region "Imports"

Imports System
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OracleClient
Imports System.Exception
Imports Solroza.Banking.CBS.CBSData.basGen

#End Region

Partial Public Class dTrialBalance
    Inherits DataCommon

#Region "Create Expense Side Records"

    ''' <summary>
    ''' Balances are written with their sign flipped, so a stored rbal+pclg of 500 appears as -500.
    ''' Amount collects a whole group for MainTotal. SubAmount collects one subgroup for SubTotal.
    ''' SubTotal collects one account's branch lines.
    ''' </summary>
    Private Sub CreateExpenseSide()
        Dim rFrom, rTo As Object
        Dim dr As DataRow
        Dim iLacno As Object
        Dim Amount, AmountForPostChk, SubAmount As Object
        Dim dblI As Double
        Dim strMainGLPL As String = ""
        Dim strGLPLSQL As String
        Dim strSubGroupSQL As Object
        Dim x As Integer

        'Local components required in createExpenseSide
        Dim dtGroup As DataTable 'To fetch the groups
        Dim dtHead1 As DataTable 'Records of the main table
        Dim dtHead2 As DataTable 'To fetch the subgroups of a group
        Dim dtHead3 As DataTable 'To generate AmountForPostChk
        Dim dtHead4 As DataTable 'To fetch branch wise balances
        Dim iLOS As Object
        Dim SubTotal As Decimal


        Try

            ' Loaded once so that new rows can be added to it. It is saved and reloaded many times
            ' below, and every reload keeps SrNo order, because the subtotal steps work on the
            ' last row.
            dtHead1 = OpenDataTable("Select * from " & strMainTable & " Order By SrNo", strMainTable, False)
            ' The group number is the account offset divided by 1000 and floored. The filter uses
            ' the floored quotient too, so every offset from 50000 to 50999 stays in group 50 here.
            dtGroup = OpenDataTable("select distinct floor((acno-9999002000000)/1000) from " & strTableName & " where actype=2 and floor((acno-9999002000000)/1000 )<=50", strTableName, False)

            ' Groups are handled in whatever order the distinct query returns them, since that
            ' query has no ORDER BY.
            For Each dtRow As DataRow In dtGroup.Rows

                iLOS = dtRow(0)
                Amount = 0
                x = 0
                ' Each group covers 1000 account numbers. For group 12 the range runs from
                ' 9999002012000 to 9999002012999.
                rFrom = (9999002000000.0 + (iLOS * 1000))
                rTo = (9999002000000.0 + (((iLOS + 1) * 1000) - 1))

                ' dtHead3 is reopened for every query in this loop, so the previous result is
                ' cleared and disposed before each reuse.
                If dtHead3 IsNot Nothing Then dtHead3.Clear() : dtHead3.Dispose()
                ' A null rbal or pclg counts as zero. When no account lies in the range, the SUM
                ' is NULL, and Val below turns it into 0.
                dtHead3 = OpenDataTable("select sum(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0)) from " & strTableName & " where acno between " & rFrom & " and " & rTo, strTableName, False)

                If dtHead3.Rows.Count = 0 Then
                    AmountForPostChk = 0
                Else
                    AmountForPostChk = Val(dtHead3.Rows(0)(0) & "")
                End If

                ' A group whose accounts net to zero produces no rows at all, not even a heading.
                If AmountForPostChk <> 0 Then
                    If dtHead3 IsNot Nothing Then dtHead3.Clear() : dtHead3.Dispose()
                    ' Reads the group head account itself, which is the first number in the range
                    ' (offset iLOS*1000).
                    dtHead3 = OpenDataTable("select acno,name,(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0))," & GetIsNullForSQL() & "(rbal,0) as rbal," & GetIsNullForSQL() & "(pclg,0) as pClg from " _
                                   & strTableName & " where acno = " & ((iLOS * 1000) + 9999002000000.0), strTableName, False)

                    If dtHead3.Rows.Count > 0 Then
                        dr = dtHead1.NewRow
                        ' lngSrNo is never reset here, so numbering carries on from rows written
                        ' before this method runs, and the reloads depend on it for their order.
                        lngSrNo = lngSrNo + 1
                        dr("Srno") = lngSrNo
                        ' Every row this method writes carries the same Flag value.
                        dr("Flag") = "AAAAB"
                        ' The first column holds the offset, for example 12000 for group 12, not
                        ' the full account number.
                        dr(0) = (iLOS * 1000)
                        ' The heading text is the bare group number, a space and the head
                        ' account's name, with no indent. This sets it apart from the indented
                        ' lower levels.
                        dr(1) = Trim(Str(iLOS & "")) & Space(1) & Trim(dtHead3.Rows(0)("Name") & "")
                        dr(2) = -(dtHead3.Rows(0)("rbal") + dtHead3.Rows(0)("pclg"))
                        ' The head's own balance goes into Amount as well, so the group's
                        ' MainTotal includes it.
                        Amount += dr(2)
                        dtHead1.Rows.Add(dr)
                    End If
                    ' Offsets strictly inside the group, head excluded, are split into hundreds.
                    ' For group 12, offset 12345 gives subgroup floor(345/100) = 3, so subgroup
                    ' numbers run from 0 to 9.
                    strSubGroupSQL = "select distinct floor(((acno-9999002000000)-" & (iLOS * 1000) & ")/100) as subacno from  " & strTableName _
                                & " where acno - 9999002000000 between " & (iLOS * 1000) + 1 & " and " & ((iLOS + 1) * 1000) - 1

                    If dtHead2 IsNot Nothing Then dtHead2.Clear() : dtHead2.Dispose()
                    dtHead2 = OpenDataTable(strSubGroupSQL, strTableName, False)
                    For Each dtr1 As DataRow In dtHead2.Rows
                        SubAmount = 0
                        x = 0
                        rFrom = dtr1(0)
                        ' rTo must be computed before rFrom is overwritten, because both start
                        ' from the subgroup index held in rFrom. dtRow(0) is used instead of iLOS
                        ' because iLOS is reassigned to account offsets inside this loop. For
                        ' group 12, subgroup 3: rTo = 399 + 9999002000000 + 12000 = 9999002012399,
                        ' and rFrom = 9999002012300.
                        rTo = ((rFrom + 1) * 100) - 1 + 9999002000000.0 + (dtRow(0) * 1000)
                        rFrom = ((rFrom * 100) + 9999002000000.0) + (dtRow(0) * 1000)

                        If dtHead3 IsNot Nothing Then dtHead3.Clear() : dtHead3.Dispose()
                        ' For subgroup 0, rFrom is the group head account itself, so that head's
                        ' balance also falls inside this sum.
                        dtHead3 = OpenDataTable("select sum(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0)) from " & strTableName _
                                                & " where acno between " & rFrom & " and " & rTo, strTableName, False)
                        If dtHead3.Rows.Count = 0 Then
                            iLacno = 0
                        Else
                            iLacno = Val(dtHead3.Rows(0)(0) & "")
                        End If

                        ' A subgroup that nets to zero is skipped entirely, together with all of
                        ' its accounts.
                        If iLacno <> 0 Then

                            If dtHead3 IsNot Nothing Then dtHead3.Clear() : dtHead3.Dispose()
                            ' Looks up the subgroup head, the account at the start of the
                            ' 100-number range. If it does not exist, no head row is written, but
                            ' the accounts below are still listed.
                            dtHead3 = OpenDataTable("select acno,name,(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0))," & GetIsNullForSQL() & "(rbal,0) as rbal," & GetIsNullForSQL() & "(pclg,0) as pClg from " _
                                             & strTableName & " where acno = " & rFrom, strTableName, False)
                            With dtHead3
                                If .Rows.Count > 0 Then
                                    ' iLOS now holds the head's offset, for example 12300. It is
                                    ' passed to GroupIsSubGroup along with the rows already in
                                    ' dtHead1, and the head row is added only when that call
                                    ' returns False.
                                    iLOS = (.Rows(0)("Acno") - 9999002000000.0)
                                    If Not GroupIsSubGroup(dtHead1, CInt(iLOS)) Then

                                        If bTrialBalForAllBranches = True Then
                                            SubTotal = 0
                                            ' On the working date, balances come straight from
                                            ' closingbalance in the branch GL/PL table. For any
                                            ' other date they come from the balances row for that
                                            ' trndate.
                                            If CDate(vrTrialBalDate) = CDate(vrWorkingDate) Then
                                                strMainGLPL = "BranchGLPL"
                                                ' With blnBalanceBeforePLInit set, a table named
                                                ' BranchGLPL plus the four-digit year of the trial
                                                ' balance date is preferred. If CheckTableExists
                                                ' reports that table missing, plain BranchGLPL is
                                                ' used.
                                                If blnBalanceBeforePLInit Then
                                                    strMainGLPL = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                    If CheckTableExists(strMainGLPL, False) = False Then strMainGLPL = "BranchGLPL"
                                                End If
                                                strGLPLSQL = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" _
                                                                & " from " & strMainGLPL & " bg,branchmaster br where bg.branchcode=br.code" _
                                                                & " and bg.acno=" & .Rows(0)("Acno") _
                                                                & " order by bg.branchcode"
                                            Else
                                                ' For other dates, branchglpl is joined to balances
                                                ' on account and branch, limited to the trial
                                                ' balance date as formatted by GetDateStringForSQL.
                                                strGLPLSQL = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bl.closingbalance,0) as rbal" _
                                                                & " from branchglpl bg,branchmaster br,balances bl where bg.branchcode=br.code" _
                                                                & " and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno=" & .Rows(0)("Acno") _
                                                                & " and bl.trndate='" & GetDateStringForSQL(CDate(vrTrialBalDate), False) _
                                                                & "' order by bg.branchcode"
                                                ' When the year table exists, it replaces the
                                                ' balances query completely, so no date filter is
                                                ' applied.
                                                If blnBalanceBeforePLInit Then
                                                    strMainGLPL = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                    If CheckTableExists(strMainGLPL, False) Then
                                                        strGLPLSQL = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" _
                                                                        & " from " & strMainGLPL & " bg,branchmaster br where bg.branchcode=br.code" _
                                                                        & " and bg.acno=" & .Rows(0)("Acno") _
                                                                        & " order by bg.branchcode"
                                                    End If
                                                End If
                                            End If
                                            ' strMainGLPL only names the loaded DataTable. On the
                                            ' past-date path without blnBalanceBeforePLInit it is
                                            ' not set in this pass, so an empty value falls back
                                            ' to branchglpl.
                                            If Trim(strMainGLPL & "") = "" Then strMainGLPL = "branchglpl"
                                            If dtHead4 IsNot Nothing Then dtHead4.Clear() : dtHead4.Dispose()
                                            dtHead4 = OpenDataTable(strGLPLSQL, strMainGLPL, False)
                                            ' When no branch has a row for the head account,
                                            ' nothing is written for it: no heading and no total.
                                            If dtHead4.Rows.Count > 0 Then
                                                iLOS = (.Rows(0)("Acno") - 9999002000000.0)
                                                dr = dtHead1.NewRow
                                                lngSrNo = lngSrNo + 1
                                                dr("Srno") = lngSrNo
                                                dr("Flag") = "AAAAB"
                                                dr(0) = iLOS
                                                ' This is a heading row with no amount, indented two
                                                ' spaces. The branch lines follow at seven spaces
                                                ' and the total row at two.
                                                dr(1) = Space(2) & Trim(.Rows(0)("Name") & "")
                                                dtHead1.Rows.Add(dr)
                                                For Each dr1 As DataRow In dtHead4.Rows
                                                    ' Branches with a zero closing balance are left out.
                                                    ' If every branch is zero, the heading and a total
                                                    ' row with SubTotal 0 are still written.
                                                    If dr1("rbal") <> 0 Then
                                                        dr = dtHead1.NewRow
                                                        lngSrNo = lngSrNo + 1
                                                        dr("Srno") = lngSrNo
                                                        dr("Flag") = "AAAAB"
                                                        dr(0) = iLOS
                                                        dr(1) = Space(7) & dr1("BranchCode") & "-" & dr1("Name")
                                                        ' Each branch amount is negated like every other row
                                                        ' and added to all three running sums.
                                                        dr(2) = -dr1("rbal")
                                                        SubAmount += dr(2)
                                                        Amount += dr(2)
                                                        SubTotal += dr(2)
                                                        dtHead1.Rows.Add(dr)
                                                    End If
                                                Next
                                                dr = dtHead1.NewRow
                                                lngSrNo = lngSrNo + 1
                                                dr("Srno") = lngSrNo
                                                dr("Flag") = "AAAAB"
                                                iLOS = (.Rows(0)("Acno") - 9999002000000.0)
                                                dr(0) = iLOS
                                                ' The total caption uses the last three digits of
                                                ' the offset, so 12300 becomes 300.
                                                dr(1) = Space(2) & _
                                                        Microsoft.VisualBasic.Right(Trim(Str(iLOS & "")), 3) & _
                                                        Space(1) & _
                                                        Trim(.Rows(0)("Name") & "") & _
                                                        " - Total"
                                                ' The branch sum is written only to SubTotal. The
                                                ' amount column of this row stays empty.
                                                dr("SubTotal") = SubTotal
                                                dtHead1.Rows.Add(dr)
                                            End If
                                        Else
                                            dr = dtHead1.NewRow
                                            lngSrNo = lngSrNo + 1
                                            dr("Srno") = lngSrNo
                                            dr("Flag") = "AAAAB"
                                            dr(0) = iLOS
                                            ' In single-branch mode the head gets one row with its
                                            ' own rbal+pclg, indented three spaces and captioned
                                            ' with the last three digits of the offset.
                                            dr(1) = Space(3) & Microsoft.VisualBasic.Right(Trim(Str(iLOS & "")), 3) & _
                                                    Space(1) & Trim(.Rows(0)("Name") & "")
                                            dr(2) = -(.Rows(0)("rbal") + .Rows(0)("pclg"))
                                            SubAmount += dr(2)
                                            Amount += dr(2)
                                            dtHead1.Rows.Add(dr)
                                        End If

                                    End If
                                End If

                                ' Lists the accounts after the subgroup head, from rFrom+1 to rTo,
                                ' in account order. This runs whenever the subgroup sum is not
                                ' zero, even when no head account exists or the head row was
                                ' skipped.
                                dtHead3 = OpenDataTable("select acno,name,(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0))," & GetIsNullForSQL() & "(rbal,0) as rbal," & GetIsNullForSQL() & "(pclg,0) as pClg from " _
                                   & strTableName & " where acno between " & rFrom + 1 & " and " & rTo & " order by acno", strTableName, False)

                                ' x counts accounts with a non-zero balance, in all-branches mode
                                ' only. Below, it decides whether a separate subtotal row is
                                ' added, and its value from the last subgroup also decides where
                                ' MainTotal goes.
                                x = 0
                                For Each dRow As DataRow In dtHead3.Rows

                                    If bTrialBalForAllBranches = True Then
                                        SubTotal = 0
                                        ' Accounts with a zero balance are skipped. The check uses
                                        ' the account's combined rbal+pclg, even though the branch
                                        ' lines show closingbalance only.
                                        If (dRow("rbal") + dRow("pclg")) <> 0 Then
                                            x = x + 1

                                            If CDate(vrTrialBalDate) = CDate(vrWorkingDate) Then

                                                strMainGLPL = "BranchGLPL"
                                                If blnBalanceBeforePLInit Then
                                                    strMainGLPL = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                    If CheckTableExists(strMainGLPL, False) = False Then strMainGLPL = "BranchGLPL"
                                                End If
                                                strGLPLSQL = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" _
                                                                & " from " & strMainGLPL & " bg,branchmaster br where bg.branchcode=br.code" _
                                                                & " and bg.acno=" & dRow("Acno") _
                                                                & " order by bg.branchcode"
                                            Else
                                                strGLPLSQL = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bl.closingbalance,0) as rbal" _
                                                                & " from branchglpl bg,branchmaster br,balances bl where bg.branchcode=br.code" _
                                                                & " and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno=" & dRow("Acno") _
                                                                & " and bl.trndate='" & GetDateStringForSQL(CDate(vrTrialBalDate), False) _
                                                                & "' order by bg.branchcode"
                                                If blnBalanceBeforePLInit Then
                                                    strMainGLPL = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                    If CheckTableExists(strMainGLPL, False) Then
                                                        strGLPLSQL = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" _
                                                                        & " from " & strMainGLPL & " bg,branchmaster br where bg.branchcode=br.code" _
                                                                        & " and bg.acno=" & dRow("Acno") _
                                                                        & " order by bg.branchcode"
                                                    End If
                                                End If
                                            End If
                                            If Trim(strMainGLPL & "") = "" Then strMainGLPL = "branchglpl"
                                            If dtHead4 IsNot Nothing Then dtHead4.Clear() : dtHead4.Dispose()
                                            dtHead4 = OpenDataTable(strGLPLSQL, strMainGLPL, False)
                                            ' Uses the same per-branch layout as the subgroup
                                            ' head, one level deeper. The heading sits at four
                                            ' spaces, and the total at four spaces with the last
                                            ' two digits of the offset, so 12345 gives 45.
                                            If dtHead4.Rows.Count > 0 Then
                                                iLOS = (dRow("Acno") - 9999002000000.0)
                                                dr = dtHead1.NewRow
                                                lngSrNo = lngSrNo + 1
                                                dr("Srno") = lngSrNo
                                                dr("Flag") = "AAAAB"
                                                dr(0) = iLOS
                                                dr(1) = Space(4) & Trim(dRow("Name") & "")
                                                dtHead1.Rows.Add(dr)
                                                For Each dr1 As DataRow In dtHead4.Rows
                                                    If dr1("rbal") <> 0 Then
                                                        dr = dtHead1.NewRow
                                                        lngSrNo = lngSrNo + 1
                                                        dr("Srno") = lngSrNo
                                                        dr("Flag") = "AAAAB"
                                                        dr(0) = iLOS
                                                        dr(1) = Space(7) & dr1("BranchCode") & "-" & dr1("Name")
                                                        dr(2) = -dr1("rbal")
                                                        SubAmount += dr(2)
                                                        Amount += dr(2)
                                                        SubTotal += dr(2)
                                                        dtHead1.Rows.Add(dr)
                                                    End If
                                                Next
                                                dr = dtHead1.NewRow
                                                lngSrNo = lngSrNo + 1
                                                dr("Srno") = lngSrNo
                                                dr("Flag") = "AAAAB"
                                                iLOS = (dRow("Acno") - 9999002000000.0)
                                                dr(0) = iLOS
                                                dr(1) = Space(4) & _
                                                        Microsoft.VisualBasic.Right(Trim(Str(iLOS & "")), 2) & _
                                                        Space(1) & _
                                                        Trim(dRow("Name") & "") & _
                                                        " - Total"
                                                dr("SubTotal") = SubTotal
                                                dtHead1.Rows.Add(dr)
                                            End If
                                        End If
                                    Else

                                        ' In single-branch mode, each account with a non-zero
                                        ' balance gets one row, indented five spaces, with the
                                        ' last two digits of the offset and the negated rbal+pclg.
                                        If (dRow("rbal") + dRow("pclg")) <> 0 Then

                                            iLOS = (dRow("Acno") - 9999002000000.0)
                                            dr = dtHead1.NewRow
                                            lngSrNo = lngSrNo + 1
                                            dr("Srno") = lngSrNo
                                            dr("Flag") = "AAAAB"
                                            dr(0) = iLOS
                                            dr(1) = Space(5) & _
                                                    Microsoft.VisualBasic.Right(Trim(Str(iLOS & "")), 2) & _
                                                    Space(1) & _
                                                    Trim(dRow("Name") & "")
                                            dr(2) = -(dRow("rbal") + dRow("pclg"))
                                            SubAmount += dr(2)
                                            Amount += dr(2)
                                            dtHead1.Rows.Add(dr)
                                        End If
                                    End If
                                Next

                                ' Saving and then reloading ordered by srno makes the newest row
                                ' the last one, which the subtotal steps below depend on. The
                                ' reload reads TableName from the cleared table, which still holds
                                ' its name.
                                UpdateDataTableOpenConn(dtHead1)
                                If dtHead1 IsNot Nothing Then dtHead1.Clear() : dtHead1.Dispose()
                                dtHead1 = OpenDataTable("Select * from " & dtHead1.TableName & " Order By srno", dtHead1.TableName, False)
                                If dtHead1.Rows.Count <> 0 Then
                                    ' When the last row carries the whole subgroup amount, for
                                    ' example a single account of -500 under a subgroup with no
                                    ' head row, its amount is set to 0. In the single-row layout
                                    ' SubAmount is then written onto that same row, so the figure
                                    ' appears only in SubTotal.
                                    If Val(dtHead1.Rows(dtHead1.Rows.Count - 1)("Amount") & "") = SubAmount Then
                                        dtHead1.Rows(dtHead1.Rows.Count - 1)("Amount") = 0
                                    End If
                                End If
                                ' With more than one non-zero account in all-branches mode, a
                                ' blank row carrying SubAmount is appended as the subgroup total.
                                ' Otherwise SubAmount is written onto the last row, replacing any
                                ' branch total already in its SubTotal.
                                If bTrialBalForAllBranches = True And x > 1 Then
                                    dr = dtHead1.NewRow
                                    lngSrNo = lngSrNo + 1
                                    dr("Srno") = lngSrNo
                                    dr("Flag") = "AAAAB"
                                    ' iLOS still holds the offset of the last account or head
                                    ' handled, so the blank row takes that number.
                                    iLOS = iLOS
                                    dr(0) = iLOS
                                    dr(1) = " "
                                    dr(2) = 0
                                    dr("SubTotal") = SubAmount
                                    dtHead1.Rows.Add(dr)
                                    UpdateDataTableOpenConn(dtHead1)
                                    If dtHead1 IsNot Nothing Then dtHead1.Clear() : dtHead1.Dispose()
                                    dtHead1 = OpenDataTable("Select * from " & dtHead1.TableName & " Order By srno", dtHead1.TableName, False)
                                Else
                                    If dtHead1.Rows.Count <> 0 Then
                                        dtHead1.Rows(dtHead1.Rows.Count - 1)("SubTotal") = SubAmount
                                        UpdateDataTableOpenConn(dtHead1)
                                    End If

                                    If dtHead1 IsNot Nothing Then dtHead1.Clear() : dtHead1.Dispose()
                                    dtHead1 = OpenDataTable("Select * from " & dtHead1.TableName & " Order By srno", dtHead1.TableName, False)
                                End If
                                ' Reset so the next subgroup starts from zero. Amount keeps
                                ' growing until the group ends.
                                SubAmount = 0
                            End With
                        End If
                    Next

                    ' After all subgroups, the group total goes to MainTotal. In the blank-row
                    ' layout the target row is found by matching SrNo against lngSrNo, the last
                    ' number issued. Otherwise it is the last row of the reloaded table.
                    UpdateDataTableOpenConn(dtHead1)
                    If dtHead1 IsNot Nothing Then dtHead1.Clear() : dtHead1.Dispose()
                    dtHead1 = OpenDataTable("select * from " & dtHead1.TableName & " Order By srno", dtHead1.TableName, False)
                    If dtHead1.Rows.Count > 0 Then
                        If bTrialBalForAllBranches = True And x > 1 Then
                            For dblI = 0 To (dtHead1.Rows.Count - 1)
                                If dtHead1.Rows(dblI)("SrNo") = lngSrNo Then Exit For
                            Next
                        Else
                            dblI = (dtHead1.Rows.Count - 1)
                        End If
                        dtHead1.Rows(dblI)("MainTotal") = Amount
                        UpdateDataTableOpenConn(dtHead1)
                    End If
                    ' Amount is reset only after a group with a non-zero sum. It is also set to 0
                    ' at the start of every group.
                    Amount = 0
                End If
            Next

        Catch ex As Exception
            ' Any error is rethrown, wrapped by LANVOVEXError with this method's name and
            ' gModuleName.
            Throw LANVOVEXError(ex, "CreateExpenseSide", gModuleName, True)

        Finally

            ' All working tables are cleared and disposed whether the build finished or failed.
            If dtHead3 IsNot Nothing Then dtHead3.Clear() : dtHead3.Dispose() : dtHead3 = Nothing
            If dtHead4 IsNot Nothing Then dtHead4.Clear() : dtHead4.Dispose() : dtHead4 = Nothing
            If dtHead1 IsNot Nothing Then dtHead1.Clear() : dtHead1.Dispose() : dtHead1 = Nothing
            If dtGroup IsNot Nothing Then dtGroup.Clear() : dtGroup.Dispose() : dtGroup = Nothing
            If dtHead2 IsNot Nothing Then dtHead2.Clear() : dtHead2.Dispose() : dtHead2 = Nothing

        End Try

    End Sub

#End Region
End Class
