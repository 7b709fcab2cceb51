' Builds the asset side of a trial balance into a work table that the method creates at the start.
' It walks account numbers in ranges of 1000 (groups) and 100 (sub-groups) above a fixed base.
' Each group and sub-group with a non-zero summed balance gets a heading row, its account rows
' (split by branch when all branches are requested), sub-group totals and a group main total.
' Every row carries a running serial, and the table is saved and reloaded sorted by that serial so
' that edits to "the last row" land on the latest row written. Class-level flags and the trial
' balance and working dates steer which tables are read.
Imports Solroza.Banking.CBS.Enums
Imports System.Security.Cryptography
Imports System.Web
Imports System.Data.SqlClient
Imports System.Transactions
Imports System.Data.Common
Imports System.Data.OracleClient
Partial Public Class dTrialBalance
    Inherits DataCommon
    ''' <summary>
    ''' pBranchCode is used only as a branch filter (the branch itself or its child branches), and
    ''' only where bInclExtensionCounter is set. With the default 0, those filters match branch code
    ''' 0 or parent branch 0.
    ''' </summary>
    Private Sub CreateAssetSide(Optional ByVal pBranchCode As Long = 0)
        ' Used in branch mode to record whether the heading row and the total row of the current
        ' account have been written, so that deferred headings appear once and totals only follow
        ' a heading.
        Dim blnAcProcessed As Boolean
        Dim blnSlProcessed As Boolean
        ' Bounds of the current group's account range (lower and upper, inclusive).
        Dim lGroupOpen2
        Dim pGroupOpen2
        ' Bounds of the current sub-group's account range; GroupOpen2 first holds the sub-group
        ' number and then becomes the lower bound.
        Dim sGroupOpen2
        Dim GroupOpen2
        Dim retnewrow As DataRow
        Dim retGrouprow As DataRow
        Dim retsubGrouprow As DataRow
        Dim retBranchrow As DataRow
        Dim retAcrow As DataRow
        ' Used as a row index into tblTemp when the group total row is located.
        Dim index As Double
        ' Running sum of every amount written for the current group, including the group head and
        ' all branch rows; it becomes MainTotal.
        Dim GroupBalance
        ' Name of the branch GL table read for branch balances, either BranchGLPL or BranchGLPL
        ' followed by the trial balance year.
        Dim TrialBalHoFrom As String = ""
        ' Running sum of the branch rows of one account, written as that account's SubTotal.
        Dim DbBranchOut As Decimal
        Dim tblTemp As DataTable
        Dim tblNext As DataTable
        Dim tblSubGL As DataTable
        Dim tblBranch As DataTable
        Dim tblBranchOut As DataTable
        Dim SubGLQuery
        Dim BranchQuery As String
        Dim GroupSum
        Dim SubGroupSum
        ' Serial for the SrNo column, shared across all groups so SrNo keeps increasing. Together
        ' with Acno it forms the key of the work table, and "order by srno" relies on it for row
        ' order.
        Dim rowCount As Integer = 0
        ' Holds the group number inside the group loop and is then reused for the account offset
        ' (account number minus the base) of each row written.
        Dim cr
        ' Counts accounts handled in branch mode within the current sub-group; more than one moves
        ' the sub-group total onto a separate row.
        Dim LS As Integer
        Dim TmpTbl As DataTable
        ' Running total of the current sub-group, reset after each sub-group.
        Dim mainclos
        Dim SQLstring As String
        Try
            SQLstring = ""
            ' Creates the work table with the column layout for the active database. Columns are
            ' read later by position: 0 Acno, 1 Particulars, 2 Amount.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                SQLstring = "CREATE TABLE " & strDumyTableName & " (Acno numeric(15),Particulars varchar2 (90) Default ' ', Amount numeric(19,4) ,SubTotal numeric(19,4) ,MainTotal numeric(19,4),SrNo Numeric(10), LineType Numeric(3), CONSTRAINT PK_" & strDumyTableName & " " & "PRIMARY KEY(Acno,SrNo))"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                SQLstring = "CREATE TABLE [" & strDumyTableName & "] ([Acno] [int] not NULL ,[Particulars] [varchar] (90) Default ' ', [Amount] [money] ,[SubTotal] [money] ,[MainTotal] [money],[SrNo] [int] , [LineType] [tinyint] CONSTRAINT [PK_" & strDumyTableName & "] PRIMARY KEY  CLUSTERED ([Acno],[SrNo])  ON [PRIMARY] )"
            End If
            ExecuteQuery(SQLstring, False, 180)
            ' Opens the empty work table so new rows can be added to it and written back through
            ' UpdateDataTableOpenConn.
            tblTemp = OpenDataTable("Select * From " & strDumyTableName & " Order By srno", strDumyTableName, False)
            ' The group number is the thousands part of the account's offset from 9999001000000.
            ' For example, acno 9999001052317 gives group 52. Only actype 1 accounts whose group
            ' exceeds 50 are taken.
            tblNext = OpenDataTable("select distinct floor((acno-9999001000000)/1000) from " & strTableName & " where actype=1 and floor((acno-9999001000000)/1000 )>50 ", strTableName, False)
            ' Each distinct group number found; a group heading and its rows are written only if
            ' its summed balance turns out non-zero.
            For Each retGrouprow In tblNext.Rows
                cr = retGrouprow(0)
                GroupBalance = 0
                LS = 0
                ' For group 52 the range is 9999001052000 to 9999001052999.
                lGroupOpen2 = 9999001000000.0 + (cr * 1000)
                pGroupOpen2 = 9999001000000.0 + (((cr + 1) * 1000) - 1)
                If Not tblBranch Is Nothing Then
                    tblBranch.Clear()
                    tblBranch.Dispose()
                End If
                ' Sums rbal plus pclg over the whole group range, with nulls treated as 0 through
                ' the database-specific null function.
                tblBranch = OpenDataTable("select sum(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0)) from " & strTableName & " where acno between " & lGroupOpen2 & " and " & pGroupOpen2, strTableName, False)
                If tblBranch.Rows.Count = 0 Then
                    GroupSum = 0
                Else
                    ' Appending "" before Val turns a null sum (no matching rows) into 0.
                    GroupSum = Val(tblBranch.Rows(0).Item(0) & "")
                End If
                ' When the group's own balances net to zero and bInclExtensionCounter is set, the
                ' group sum is taken instead from branch GL closing balances of the child branches
                ' of pBranchCode, with the sign flipped. The year-suffixed table is used only if
                ' balance-before-PL is set and that table exists.
                If GroupSum = 0 And bInclExtensionCounter = True Then
                    TrialBalHoFrom = "BranchGLPL"
                    If blnBalanceBeforePLInit = True Then
                        TrialBalHoFrom = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                        If CheckTableExists(TrialBalHoFrom, False) = False Then
                            TrialBalHoFrom = "BranchGLPL"
                        End If
                    End If
                    If Not tblBranch Is Nothing Then
                        tblBranch.Clear()
                        tblBranch.Dispose()
                    End If
                    tblBranch = OpenDataTable("select sum(" & GetIsNullForSQL() & "(b.closingbalance,0) * -1) from " & TrialBalHoFrom & " b,branchmaster br where b.branchcode=br.code and b.acno between " & lGroupOpen2 & " and " & pGroupOpen2 & " and br.parentbranch=" & pBranchCode, TrialBalHoFrom, False)
                    ' A null sum leaves GroupSum at 0, so the group is then skipped.
                    If tblBranch.Rows.Count > 0 AndAlso Not IsDBNull(tblBranch.Rows(0).Item(0)) Then GroupSum = tblBranch.Rows(0).Item(0)
                End If
                ' Groups whose sum is exactly zero produce no rows at all.
                If GroupSum <> 0 Then
                    If Not (tblBranch Is Nothing) Then
                        tblBranch.Clear()
                        tblBranch.Dispose()
                    End If
                    ' Reads the group head account itself, for example 9999001052000 for group 52.
                    tblBranch = OpenDataTable("select acno,name,(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0))," & GetIsNullForSQL() & "(rbal,0) as rbal," & GetIsNullForSQL() & "(pclg,0) as pClg from " & strTableName & " where acno = " & ((cr * 1000) + 9999001000000.0), strTableName, False)
                    TmpTbl = tblBranch
                    If tblBranch.Rows.Count > 0 Then
                        retnewrow = tblTemp.NewRow
                        rowCount = rowCount + 1
                        retnewrow("Srno") = rowCount
                        ' The Acno column stores the offset, not the full number; group 52 is
                        ' stored as 52000.
                        retnewrow(0) = cr * 1000
                        ' Particulars is the group number followed by the head account's name, for
                        ' example "52 " and the name.
                        retnewrow(1) = Trim(Str(cr & "")) & Space(1) & Trim(tblBranch.Rows(0).Item("Name") & "")
                        retnewrow(2) = tblBranch.Rows(0).Item("rbal") + tblBranch.Rows(0).Item("pclg")
                        ' The group head's own balance counts toward the group total.
                        GroupBalance = GroupBalance + retnewrow(2)
                        tblTemp.Rows.Add(retnewrow)
                    End If
                    TmpTbl = Nothing
                    ' Sub-group numbers are the hundreds digit of the offset inside the group,
                    ' excluding the head account. For account 9999001052317, the offset 52317
                    ' minus 52000 is 317, and floor(317/100) gives sub-group 3. Sub-group 0 covers
                    ' 52001 to 52099.
                    SubGLQuery = "select distinct floor(((acno-9999001000000)-" & (cr * 1000) & ")/100) as subacno from  " & strTableName & " where acno - 9999001000000 between " & ((cr * 1000) + 1) & " and " & (((cr + 1) * 1000) - 1)
                    'Open SubGl DataTable
                    If Not tblSubGL Is Nothing Then
                        tblSubGL.Clear()
                        tblSubGL.Dispose()
                    End If
                    tblSubGL = OpenDataTable(SubGLQuery, strTableName, False)
                    For Each retsubGrouprow In tblSubGL.Rows
                        mainclos = 0
                        LS = 0
                        GroupOpen2 = retsubGrouprow(0)
                        ' The upper bound must be computed before GroupOpen2 is overwritten with
                        ' the lower bound. For sub-group 3 of group 52 this gives 9999001052300 to
                        ' 9999001052399.
                        sGroupOpen2 = ((GroupOpen2 + 1) * 100) - 1 + 9999001000000.0 + (retGrouprow(0) * 1000)
                        GroupOpen2 = (GroupOpen2 * 100) + 9999001000000.0 + (retGrouprow(0) * 1000)
                        If Not tblBranch Is Nothing Then
                            tblBranch.Clear()
                            tblBranch.Dispose()
                        End If
                        ' Sums rbal plus pclg over the sub-group range, in the same way as the
                        ' group sum.
                        tblBranch = OpenDataTable("select sum(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0)) from " & strTableName & " where acno between " & GroupOpen2 & " and " & sGroupOpen2, strTableName, False)
                        If tblBranch.Rows.Count = 0 Then
                            SubGroupSum = 0
                        Else
                            SubGroupSum = Val(tblBranch.Rows(0).Item(0) & "")
                        End If

                        ' Same branch fallback as for the group, limited to the sub-group range.
                        ' Here the outer null function wraps the sum, so an empty result already
                        ' comes back as 0.
                        If SubGroupSum = 0 And bInclExtensionCounter = True Then
                            TrialBalHoFrom = "BranchGLPL"
                            If blnBalanceBeforePLInit = True Then
                                TrialBalHoFrom = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                If CheckTableExists(TrialBalHoFrom, False) = False Then
                                    TrialBalHoFrom = "BranchGLPL"
                                End If
                            End If

                            If Not (tblBranch Is Nothing) Then
                                tblBranch.Clear()
                                tblBranch.Dispose()
                            End If
                            tblBranch = OpenDataTable("select " & GetIsNullForSQL() & "(sum(" & GetIsNullForSQL() & "(closingbalance * -1,0)),0) from " & TrialBalHoFrom & " b,branchmaster br where b.branchcode=br.code and br.parentbranch=" & pBranchCode & " and b.acno between " & GroupOpen2 & " and " & sGroupOpen2, TrialBalHoFrom, False)
                            If tblBranch.Rows.Count = 0 Then
                                SubGroupSum = 0
                            Else
                                SubGroupSum = Val(tblBranch.Rows(0).Item(0) & "")
                            End If
                        End If

                        ' Sub-groups whose sum is zero are skipped, together with all their
                        ' accounts.
                        If SubGroupSum <> 0 Then
                            If Not tblBranch Is Nothing Then
                                tblBranch.Clear()
                                tblBranch.Dispose()
                            End If
                            ' Reads the sub-group head account at the exact lower bound; for
                            ' sub-group 0 this is the group head account again.
                            tblBranch = OpenDataTable("select acno,name,(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0))," & GetIsNullForSQL() & "(rbal,0) as rbal," & GetIsNullForSQL() & "(pclg,0) as pClg from " & strTableName & " where acno = " & GroupOpen2, strTableName, False)
                            TmpTbl = tblBranch
                            If tblBranch.Rows.Count > 0 Then
                                ' cr becomes the sub-group head's offset, for example 52300.
                                cr = tblBranch.Rows(0).Item("Acno") - 9999001000000.0
                                ' The sub-group head row is written only when GroupIsSubGroup
                                ' returns False for this offset against the rows already in
                                ' tblTemp.
                                If GroupIsSubGroup(tblTemp, CInt(cr)) = False Then
                                    ' In all-branches mode the sub-group head is written as a
                                    ' heading row, then one row per branch, then a total row.
                                    ' Otherwise it is written as a single row with its own
                                    ' balance.
                                    If bTrialBalForAllBranches = True Then
                                        DbBranchOut = 0
                                        ' On the working date the closing balances come directly
                                        ' from the branch GL table. On an earlier date they come
                                        ' from the balances table for that date, unless
                                        ' balance-before-PL is set and the year-suffixed table
                                        ' exists, in which case that table is read instead.
                                        If CDate(vrTrialBalDate) = CDate(vrWorkingDate) Then
                                            TrialBalHoFrom = "BranchGLPL"
                                            If blnBalanceBeforePLInit = True Then
                                                TrialBalHoFrom = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                If CheckTableExists(TrialBalHoFrom, False) = False Then
                                                    TrialBalHoFrom = "BranchGLPL"
                                                End If
                                            End If
                                            BranchQuery = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal from " & TrialBalHoFrom & " bg,branchmaster br where bg.branchcode=br.code and bg.acno=" & tblBranch.Rows(0).Item("Acno")
                                            If bInclExtensionCounter = True Then
                                                ' Limits the branches to pBranchCode itself and its
                                                ' child branches.
                                                BranchQuery = BranchQuery & " and ((br.code=" & pBranchCode & ") or ( br.parentbranch=" & pBranchCode & "))"
                                            End If
                                            BranchQuery = BranchQuery & " order by bg.branchcode"
                                        Else
                                            BranchQuery = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bl.closingbalance,0) as rbal from branchglpl bg,branchmaster br,balances bl where bg.branchcode=br.code and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno=" & tblBranch.Rows(0).Item("Acno") & " and bl.trndate='" & GetDateStringForSQL(CDate(vrTrialBalDate), False) & "'"
                                            If blnBalanceBeforePLInit = True Then
                                                TrialBalHoFrom = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                If CheckTableExists(TrialBalHoFrom, False) = True Then
                                                    BranchQuery = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal from " & TrialBalHoFrom & " bg,branchmaster br where bg.branchcode=br.code and bg.acno=" & tblBranch.Rows(0).Item("Acno")
                                                End If
                                            End If
                                            If bInclExtensionCounter = True Then
                                                BranchQuery = BranchQuery & " and ((br.code=" & pBranchCode & ") or ( br.parentbranch=" & pBranchCode & "))"
                                            End If
                                            BranchQuery = BranchQuery & " order by bg.branchcode"
                                        End If
                                        ' OpenDataTable also receives a table name; branchglpl is
                                        ' used when no name has been chosen yet.
                                        If Trim(TrialBalHoFrom & "") = "" Then TrialBalHoFrom = "branchglpl"
                                        If Not (tblBranchOut Is Nothing) Then
                                            tblBranchOut.Clear()
                                            tblBranchOut.Dispose()
                                        End If
                                        tblBranchOut = OpenDataTable(BranchQuery, TrialBalHoFrom, False)
                                        If tblBranchOut.Rows.Count > 0 Then
                                            ' The heading row carries only the name, indented two
                                            ' spaces, with no amount.
                                            cr = tblBranch.Rows(0).Item("Acno") - 9999001000000.0
                                            retnewrow = tblTemp.NewRow
                                            rowCount = rowCount + 1
                                            retnewrow("Srno") = rowCount
                                            retnewrow(0) = cr
                                            retnewrow(1) = Space(2) & Trim(tblBranch.Rows(0).Item("Name") & "")
                                            tblTemp.Rows.Add(retnewrow)
                                            For Each retBranchrow In tblBranchOut.Rows
                                                ' Branches with a zero closing balance get no row.
                                                If retBranchrow("rbal") <> 0 Then
                                                    retnewrow = tblTemp.NewRow
                                                    rowCount = rowCount + 1
                                                    retnewrow("Srno") = rowCount
                                                    retnewrow(0) = cr
                                                    retnewrow(1) = Space(7) & retBranchrow("BranchCode") & "-" & retBranchrow("Name")
                                                    ' The sign is flipped, so a branch closing balance
                                                    ' of -500 is shown as 500. The amount is added to
                                                    ' the sub-group, group and account running totals.
                                                    retnewrow(2) = (retBranchrow("rbal") * -1)
                                                    mainclos = mainclos + retnewrow(2)
                                                    GroupBalance = GroupBalance + retnewrow(2)
                                                    DbBranchOut = DbBranchOut + retnewrow(2)
                                                    tblTemp.Rows.Add(retnewrow)
                                                End If
                                            Next
                                            retnewrow = tblTemp.NewRow
                                            rowCount = rowCount + 1
                                            retnewrow("Srno") = rowCount
                                            cr = tblBranch.Rows(0).Item("Acno") - 9999001000000.0
                                            retnewrow(0) = cr
                                            ' The total row is labelled with the last three digits
                                            ' of the offset; 52300 gives "300", then the name and
                                            ' " - Total", and DbBranchOut goes into SubTotal.
                                            retnewrow(1) = Space(2) & Right(Trim(Str(cr & "")), 3) & Space(1) & Trim(tblBranch.Rows(0).Item("Name") & "") & " - Total"
                                            retnewrow("SubTotal") = DbBranchOut
                                            tblTemp.Rows.Add(retnewrow)
                                        End If
                                    Else
                                        ' Without the branch breakdown, the sub-group head gets
                                        ' one row with rbal plus pclg, labelled with the last
                                        ' three digits of the offset.
                                        retnewrow = tblTemp.NewRow
                                        rowCount = rowCount + 1
                                        retnewrow("Srno") = rowCount
                                        retnewrow(0) = cr
                                        retnewrow(1) = Space(3) & Right(Trim(Str(cr & "")), 3) & Space(1) & Trim(tblBranch.Rows(0).Item("Name") & "")
                                        retnewrow(2) = tblBranch.Rows(0).Item("rbal") + tblBranch.Rows(0).Item("pclg")
                                        mainclos = mainclos + retnewrow(2)
                                        GroupBalance = GroupBalance + retnewrow(2)
                                        tblTemp.Rows.Add(retnewrow)
                                    End If
                                End If
                            End If
                            ' Detail accounts of the sub-group, excluding its head: for sub-group
                            ' 3 of group 52, this is 9999001052301 to 9999001052399 in account
                            ' order.
                            tblBranch = OpenDataTable("select acno,name,(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0))," & GetIsNullForSQL() & "(rbal,0) as rbal," & GetIsNullForSQL() & "(pclg,0) as pClg from " & strTableName & " where acno between " & GroupOpen2 + 1 & " and " & sGroupOpen2 & " order by acno", strTableName, False)
                            LS = 0
                            For Each retAcrow In tblBranch.Rows
                                If bTrialBalForAllBranches = True Then
                                    blnAcProcessed = False
                                    blnSlProcessed = False
                                    DbBranchOut = 0
                                    ' When bInclExtensionCounter is set, accounts whose own
                                    ' balance is zero are still examined, because their branch
                                    ' balances may be non-zero. Every account that enters this
                                    ' block adds to LS.
                                    If retAcrow("rbal") + retAcrow("pclg") <> 0 Or bInclExtensionCounter = True Then
                                        LS = LS + 1
                                        If CDate(vrTrialBalDate) = CDate(vrWorkingDate) Then
                                            TrialBalHoFrom = "BranchGLPL"
                                            If blnBalanceBeforePLInit = True Then
                                                TrialBalHoFrom = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                If CheckTableExists(TrialBalHoFrom, False) = False Then
                                                    TrialBalHoFrom = "BranchGLPL"
                                                End If
                                            End If
                                            BranchQuery = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal from " & TrialBalHoFrom & " bg,branchmaster br where bg.branchcode=br.code and bg.acno=" & retAcrow("Acno")
                                            If bInclExtensionCounter = True Then
                                                BranchQuery = BranchQuery & " and ((br.code=" & pBranchCode & ") or ( br.parentbranch=" & pBranchCode & "))"
                                            End If
                                            BranchQuery = BranchQuery & " order by bg.branchcode"
                                        Else
                                            BranchQuery = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bl.closingbalance,0) as rbal from branchglpl bg,branchmaster br,balances bl where bg.branchcode=br.code and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno=" & retAcrow("Acno") & " and bl.trndate='" & GetDateStringForSQL(CDate(vrTrialBalDate), False) & "'"
                                            If blnBalanceBeforePLInit = True Then
                                                TrialBalHoFrom = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                If CheckTableExists(TrialBalHoFrom, False) = True Then
                                                    BranchQuery = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal from " & TrialBalHoFrom & " bg,branchmaster br where bg.branchcode=br.code and bg.acno=" & retAcrow("Acno")
                                                End If
                                            End If
                                            If bInclExtensionCounter = True Then
                                                BranchQuery = BranchQuery & " and ((br.code=" & pBranchCode & ") or ( br.parentbranch=" & pBranchCode & "))"
                                            End If
                                            BranchQuery = BranchQuery & " order by bg.branchcode"
                                        End If
                                        If Trim(TrialBalHoFrom & "") = "" Then TrialBalHoFrom = "branchglpl"
                                        If Not (tblBranchOut Is Nothing) Then
                                            tblBranchOut.Clear()
                                            tblBranchOut.Dispose()
                                        End If
                                        tblBranchOut = OpenDataTable(BranchQuery, TrialBalHoFrom, False)
                                        If tblBranchOut.Rows.Count > 0 Then
                                            ' The heading row is written at once, unless
                                            ' bInclExtensionCounter is set and rbal is zero. In
                                            ' that case it is deferred to the first non-zero
                                            ' branch row below, so an account with no non-zero
                                            ' branch rows produces no rows at all.
                                            If (bInclExtensionCounter = False) Or (bInclExtensionCounter = True And retAcrow("rbal") <> 0) Then
                                                blnAcProcessed = True
                                                blnSlProcessed = True
                                                cr = retAcrow("Acno") - 9999001000000.0
                                                retnewrow = tblTemp.NewRow
                                                rowCount = rowCount + 1
                                                retnewrow("Srno") = rowCount
                                                retnewrow(0) = cr
                                                retnewrow(1) = Space(4) & Trim(retAcrow("Name") & "")
                                                tblTemp.Rows.Add(retnewrow)
                                            End If
                                            For Each retBranchrow In tblBranchOut.Rows
                                                If retBranchrow("rbal") <> 0 Then
                                                    ' Deferred heading, written once before the first
                                                    ' non-zero branch row of the account.
                                                    If bInclExtensionCounter = True And blnAcProcessed = False Then
                                                        cr = retAcrow("Acno") - 9999001000000.0
                                                        retnewrow = tblTemp.NewRow
                                                        rowCount = rowCount + 1
                                                        retnewrow("Srno") = rowCount
                                                        retnewrow(0) = cr
                                                        retnewrow(1) = Space(4) & Trim(retAcrow("Name") & "")
                                                        blnAcProcessed = True
                                                        blnSlProcessed = True
                                                        tblTemp.Rows.Add(retnewrow)
                                                    End If
                                                    retnewrow = tblTemp.NewRow
                                                    rowCount = rowCount + 1
                                                    retnewrow("Srno") = rowCount
                                                    retnewrow(0) = cr
                                                    retnewrow(1) = Space(7) & retBranchrow("BranchCode") & "-" & retBranchrow("Name")
                                                    retnewrow(2) = (retBranchrow("rbal") * -1)
                                                    mainclos = mainclos + retnewrow(2)
                                                    GroupBalance = GroupBalance + retnewrow(2)
                                                    DbBranchOut = DbBranchOut + retnewrow(2)
                                                    tblTemp.Rows.Add(retnewrow)
                                                End If
                                            Next
                                            ' A total row is written whenever a heading was
                                            ' written, or always when bInclExtensionCounter is
                                            ' off. Its label uses the last two digits of the
                                            ' offset, so 52317 gives "17", then the name and " -
                                            ' Total".
                                            If bInclExtensionCounter = False Or (bInclExtensionCounter = True And blnSlProcessed = True) Then
                                                retnewrow = tblTemp.NewRow
                                                rowCount = rowCount + 1
                                                retnewrow("Srno") = rowCount
                                                cr = retAcrow("Acno") - 9999001000000.0
                                                retnewrow(0) = cr
                                                retnewrow(1) = Space(4) & Right(Trim(Str(cr & "")), 2) & Space(1) & Trim(retAcrow("Name") & "") & " - Total"
                                                retnewrow("SubTotal") = DbBranchOut
                                                tblTemp.Rows.Add(retnewrow)
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Without the branch breakdown, only accounts with a non-zero
                                    ' rbal plus pclg get a row, labelled with the last two digits
                                    ' of the offset.
                                    If retAcrow("rbal") + retAcrow("pclg") <> 0 Then
                                        cr = retAcrow("Acno") - 9999001000000.0
                                        retnewrow = tblTemp.NewRow
                                        rowCount = rowCount + 1
                                        retnewrow("Srno") = rowCount
                                        retnewrow(0) = cr
                                        retnewrow(1) = Space(5) & Right(Trim(Str(cr & "")), 2) & Space(1) & Trim(retAcrow("Name") & "")
                                        retnewrow(2) = retAcrow("rbal") + retAcrow("pclg")
                                        mainclos = mainclos + retnewrow(2)
                                        GroupBalance = GroupBalance + retnewrow(2)
                                        tblTemp.Rows.Add(retnewrow)
                                    End If
                                End If
                            Next
                            ' Saves the new rows and reloads them in SrNo order, so the last row
                            ' of tblTemp is the latest row written for this sub-group.
                            UpdateDataTableOpenConn(tblTemp)
                            If Not tblTemp Is Nothing Then
                                tblTemp.Clear()
                                tblTemp.Dispose()
                            End If
                            tblTemp = OpenDataTable("Select * from " & tblTemp.TableName & " Order By srno", tblTemp.TableName, False)
                            ' If the last row's Amount equals the sub-group total, that Amount is
                            ' set to 0. For example, a single account row of 800 with mainclos 800
                            ' ends up showing 800 only through the SubTotal set below.
                            If Val(tblTemp.Rows(tblTemp.Rows.Count - 1).Item("Amount") & "") = mainclos Then
                                tblTemp.Rows(tblTemp.Rows.Count - 1).Item("Amount") = 0
                            End If

                            ' With more than one account in branch mode, the sub-group total goes
                            ' on a separate blank row. Otherwise it is written onto the last row.
                            ' LineType is 3 when blnCompressed is set, and 1 otherwise.
                            If bTrialBalForAllBranches And LS > 1 Then
                                retnewrow = tblTemp.NewRow
                                rowCount = rowCount + 1
                                retnewrow("Srno") = rowCount
                                cr = cr
                                retnewrow(0) = cr
                                retnewrow(1) = " "
                                retnewrow(2) = 0
                                retnewrow("SubTotal") = mainclos
                                If blnCompressed = True Then
                                    retnewrow("LineType") = 3
                                Else
                                    retnewrow("LineType") = 1
                                End If
                                tblTemp.Rows.Add(retnewrow)
                                ' Each sub-group's total is saved and the table reloaded, so later
                                ' last-row edits see it.
                                UpdateDataTableOpenConn(tblTemp)
                                If Not tblTemp Is Nothing Then
                                    tblTemp.Clear()
                                    tblTemp.Dispose()
                                End If
                                tblTemp = OpenDataTable("Select * from " & tblTemp.TableName & " Order By srno", tblTemp.TableName, False)
                            Else
                                tblTemp.Rows(tblTemp.Rows.Count - 1).Item("SubTotal") = mainclos
                                If blnCompressed = True Then
                                    tblTemp.Rows(tblTemp.Rows.Count - 1).Item("LineType") = 3
                                Else
                                    tblTemp.Rows(tblTemp.Rows.Count - 1).Item("LineType") = 1
                                End If

                                UpdateDataTableOpenConn(tblTemp)
                                If Not tblTemp Is Nothing Then
                                    tblTemp.Clear()
                                    tblTemp.Dispose()
                                End If
                                tblTemp = OpenDataTable("Select * from " & tblTemp.TableName & " Order By srno", tblTemp.TableName, False)
                            End If
                            ' Resets the sub-group total before the next sub-group.
                            mainclos = 0
                            TmpTbl = Nothing
                        End If
                    Next
                    ' After all sub-groups, saves and reloads the table so that the group total
                    ' can be placed on a row that is in the database.
                    UpdateDataTableOpenConn(tblTemp)
                    If Not tblTemp Is Nothing Then
                        tblTemp.Clear()
                        tblTemp.Dispose()
                    End If
                    tblTemp = OpenDataTable("Select * from " & tblTemp.TableName & " Order By srno", tblTemp.TableName, False)
                    If tblTemp.Rows.Count > 0 Then
                        ' LS still reflects only the last sub-group processed. In that case the
                        ' row whose SrNo equals rowCount, the latest one written, is searched for;
                        ' otherwise the last row by SrNo is used.
                        If bTrialBalForAllBranches And LS > 1 Then
                            For index = 0 To (tblTemp.Rows.Count - 1)
                                If tblTemp.Rows(index).Item("SrNo") = rowCount Then
                                    Exit For
                                End If
                            Next
                        Else
                            index = tblTemp.Rows.Count - 1
                        End If
                        ' The group total goes into MainTotal, and LineType 2 replaces the 1 or 3
                        ' that may already be on that row.
                        tblTemp.Rows(index).Item("MainTotal") = GroupBalance
                        tblTemp.Rows(index).Item("LineType") = 2
                        UpdateDataTableOpenConn(tblTemp)
                    End If
                    ' Resets the group total before the next group.
                    GroupBalance = 0
                End If
            Next
        Catch ex As Exception
            ' Any failure is rethrown through LANVOVEXError with this method's name, and the
            ' tables are disposed in the Finally block below.
            Throw LANVOVEXError(ex, "CreateAssetSide", gModuleName, True)
        Finally
            ' Runs on success and on failure and releases every in-memory table. The work table
            ' created at the start stays in the database with the rows saved so far.
            If Not tblBranch Is Nothing Then
                tblBranch.Clear()
                tblBranch.Dispose()
                tblBranch = Nothing
            End If
            If Not tblBranchOut Is Nothing Then
                tblBranchOut.Clear()
                tblBranchOut.Dispose()
                tblBranchOut = Nothing
            End If
            If Not tblTemp Is Nothing Then
                tblTemp.Clear()
                tblTemp.Dispose()
                tblTemp = Nothing
            End If
            If Not tblNext Is Nothing Then
                tblNext.Clear()
                tblNext.Dispose()
                tblNext = Nothing
            End If
            If Not tblSubGL Is Nothing Then
                tblSubGL.Clear()
                tblSubGL.Dispose()
                tblSubGL = Nothing
            End If
        End Try
    End Sub
End Class
