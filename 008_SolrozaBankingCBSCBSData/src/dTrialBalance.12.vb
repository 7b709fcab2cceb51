' Builds the rows of a trial-balance style report table for every balance sheet group of the
' Trading type, nesting group headings, subgroup rows, account rows and, when all branches are
' requested, per-branch rows. CreateExpenseSideNew walks groups, then their subgroups, then their
' accounts, and skips any level whose summed rbal plus pclg is zero. Every row it writes takes its
' serial from the shared class counter lngSrNo. After each subgroup and after each group, dtMain
' is saved with UpdateDataTableOpenConn and reread ordered by srno, so later steps that address
' "the last row" see rows in serial order. Subgroup totals go into SubTotal and group totals into
' MainTotal, with LineType marking those rows. Class-level settings (blnCompressed,
' bTrialBalForAllBranches, vBankNature, blnBalanceBeforePLInit and the trial balance and working
' dates) choose among the layouts.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Crystaldecisions.Crystalreports.Engine
Imports Crystaldecisions.Shared
Imports System.Transactions
Imports System.Data.OracleClient
Imports System.Web
Imports System.Web.HttpContext
Imports VSTLCommonFunctions.VSTLCommonFunctions
Imports VstlCKBarcode128.CKBarCode
Imports VstlTwoDBarCode
Imports Solroza.Banking.CBS.Enums
Imports CAPTCHA
Imports System.Drawing.Drawing2D

Partial Public Class dTrialBalance
    Inherits DataCommon

    ''' <summary>
    ''' Appends rows to the table named by strMainTable and continues the class-level lngSrNo
    ''' sequence without resetting it, so serials follow on from whatever the counter held before
    ''' the call.
    ''' </summary>
    Private Sub CreateExpenseSideNew()

        Dim rowMain As DataRow
        ' Per-subgroup flag. When True, the subgroup's heading, branch and account rows are not
        ' written, but serial numbers are still consumed and every total still accumulates.
        Dim blnSubGrpCompressed As Boolean
        ' Running sum of negated branch balances. It is reset once per subgroup in the
        ' branch-split subgroup pass and again per account in the all-branches account pass, and
        ' it feeds the SubTotal of the "- Total" rows.
        Dim dSubTotal As Decimal
        Dim dRowsM() As DataRow
        ' Sum of negated balances for the current subgroup. It is compared with the last row's
        ' Amount, written as SubTotal, then set back to 0.
        Dim mTotalBal As Object
        ' Index into dtMain.Rows of the row that receives MainTotal. It is declared Double and
        ' used as a row index, which Option Strict Off permits.
        Dim numrows As Double
        ' Name of the branch balance table picked for the current query. It is also passed to
        ' OpenDataTable as the DataTable's name.
        Dim strBranchTables As String = ""

        Dim dtMain As DataTable
        Dim dtSubGrp As DataTable
        Dim dtGLGrp As DataTable
        Dim dtTemp As DataTable
        Dim dtTempBranches As DataTable

        ' A value of -1 means the bank nature has not been loaded yet, so it is fetched once here
        ' and reused on later calls.
        If vBankNature = -1 Then vBankNature = getBankNature()

        Try

            ' dtMain is the report table itself. Rows added to it are persisted by
            ' UpdateDataTableOpenConn, and the table is reread after each save.
            dtMain = OpenDataTable("Select * from " & strMainTable & " Order By SrNo", strMainTable, False)

            ' Groups are visited in IndexId order, which fixes the order in which their rows
            ' receive serial numbers.
            dtGLGrp = OpenDataTable("select code from BalanceSheetGroupMst where BalancesheetType = " & BalanceSheetEnum.Trading & " Order By IndexId", "BalanceSheetGroupMst", False)

            Dim rowSubGrp As DataRow
            Dim rowGLGrp As DataRow
            Dim rowAcnos As DataRow
            Dim rowTempBranches As DataRow
            ' Counts accounts with a nonzero balance in the all-branches pass of the current
            ' subgroup. It is reset for every subgroup, so the value left after the last subgroup
            ' decides where the group total is written.
            Dim mLoopCount As Integer
            ' Sum of negated account balances over all subgroups of the current group; it becomes
            ' MainTotal.
            Dim dMainTotal As Object
            Dim intMainTotalRow As Integer
            Dim strQueryBranchTables As String

            For Each rowGLGrp In dtGLGrp.Rows
                Dim strSubGrpCode As Object

                Dim intSubRowCount As Integer
                Dim intSubTotalRow As Integer
                Dim intMainTotalRowCount As Integer
                Dim intMainRow As Integer

                ' Per-group state. intSubRowCount counts account rows from the single-branch pass
                ' and intMainTotalRowCount counts plain subgroup rows. The three serials set to -1
                ' mean no such row exists, and the final cleanup tests for that before deleting
                ' anything.
                intSubRowCount = 0
                intMainTotalRowCount = 0
                intMainTotalRow = -1
                intSubTotalRow = -1
                intMainRow = -1
                strSubGrpCode = rowGLGrp.Item(0)
                dMainTotal = 0
                mLoopCount = 0

                ' dtTemp is reused for every lookup, so its previous contents are cleared and
                ' disposed before each reload.
                If Not dtTemp Is Nothing Then
                    dtTemp.Clear()
                    dtTemp.Dispose()
                End If

                ' Sums rbal plus pclg over all accounts whose subgroup belongs to this group. Each
                ' term and the total are wrapped in the null-replacement function named by
                ' GetIsNullForSQL with a default of 0, so a group with no accounts yields 0.
                dtTemp = OpenDataTable("select " & GetIsNullForSQL() & "(sum(" & GetIsNullForSQL() & "(a.rbal,0)+" & GetIsNullForSQL() & "(a.pclg,0)),0) from " & strTableName & " a, BalanceSheetSubGroupMst b where a.subgroupauto = b.auto and b.groupid = " & rowGLGrp.Item(0), strTableName, False)

                Dim dSubGroupBal As Object

                If dtTemp.Rows.Count = 0 Then
                    dSubGroupBal = 0
                Else
                    ' Val on the text form turns a DBNull or blank result into 0.
                    dSubGroupBal = Val(dtTemp.Rows(0).Item(0) & "")
                End If

                ' A group whose combined balance is zero produces no rows at all, not even a
                ' heading.
                If dSubGroupBal <> 0 Then

                    If Not dtTemp Is Nothing Then
                        dtTemp.Clear()
                        dtTemp.Dispose()
                    End If

                    dtTemp = OpenDataTable("select code,descr from BalanceSheetGroupMst where code = " & rowGLGrp.Item(0), "BalanceSheetGroupMst", False)

                    If dtTemp.Rows.Count > 0 Then
                        rowMain = dtMain.NewRow()

                        ' Every written row takes the next serial from lngSrNo. The srno column is
                        ' what rows are ordered by after each reload.
                        lngSrNo = lngSrNo + 1
                        rowMain.Item("Srno") = lngSrNo
                        rowMain.Item("Flag") = "AAAAB"

                        rowMain.Item(0) = rowGLGrp.Item("Code")
                        ' Heading text, e.g. group code 12 with description Purchases gives "_B_12
                        ' Purchases". Str puts a leading space before positive numbers, which Trim
                        ' removes.
                        rowMain.Item(1) = "_B_" & Trim(Str(strSubGrpCode & "")) & Space(1) & Trim(dtTemp.Rows(0).Item("Descr") & "")
                        rowMain.Item(2) = 0
                        ' The heading's Amount is 0, so this adds nothing; the group total comes
                        ' from the account balances added later.
                        dMainTotal = dMainTotal + rowMain.Item(2)
                        dtMain.Rows.Add(rowMain)

                        ' The serial is kept so the heading can be deleted if the group ends up
                        ' with a single account row.
                        intMainTotalRow = lngSrNo
                    End If

                    Dim strSubGrp As Object

                    ' Subgroups within the group are read in IndexId order.
                    strSubGrp = "Select Auto from BalancesheetSubgroupMst where groupid = " & rowGLGrp.Item("Code") & " Order By IndexId"

                    If Not dtSubGrp Is Nothing Then
                        dtSubGrp.Clear()
                        dtSubGrp.Dispose()
                    End If

                    dtSubGrp = OpenDataTable(strSubGrp, "BalancesheetSubgroupMst", False)

                    ' Each subgroup gets the same nonzero-balance test as the groups before any of
                    ' its rows are written.
                    For Each rowSubGrp In dtSubGrp.Rows
                        Dim strGLType As Object

                        mTotalBal = 0
                        ' This reset happens for every subgroup, including one that is then
                        ' skipped for a zero balance.
                        mLoopCount = 0
                        strGLType = rowSubGrp.Item(0)

                        If Not dtTemp Is Nothing Then
                            dtTemp.Clear()
                            dtTemp.Dispose()
                        End If

                        dtTemp = OpenDataTable("select " & GetIsNullForSQL() & "(sum(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0)),0) from " & strTableName & " where subgroupauto = " & rowSubGrp.Item("Auto"), strTableName, False)

                        Dim dSubGRPBal As Object

                        If dtTemp.Rows.Count = 0 Then
                            dSubGRPBal = 0
                        Else
                            dSubGRPBal = Val(dtTemp.Rows(0).Item(0) & "")
                        End If

                        If dSubGRPBal <> 0 Then

                            If Not dtTemp Is Nothing Then
                                dtTemp.Clear()
                                dtTemp.Dispose()
                            End If

                            ' Fetches the subgroup's code, description and Compressed flag. Its
                            ' auto key filters both the branch queries and the account query
                            ' below.
                            dtTemp = OpenDataTable("select auto,subgroupcode,descr,Compressed from balancesheetsubgroupmst where auto = " & rowSubGrp.Item("Auto"), strTableName, False)

                            With dtTemp

                                If .Rows.Count > 0 Then
                                    ' The class-wide blnCompressed overrides the per-subgroup
                                    ' flag. Otherwise only a Compressed value of 1 compresses; 0
                                    ' or blank gives False.
                                    If blnCompressed = True Then
                                        blnSubGrpCompressed = True
                                    Else
                                        blnSubGrpCompressed = IIf(Val(dtTemp.Rows(0).Item("Compressed").ToString) = 1, True, False)
                                    End If

                                    strSubGrpCode = .Rows(0).Item("subgroupcode")

                                    ' The branch-split subgroup layout applies only when all
                                    ' branches are requested and the bank is not Overseas. A
                                    ' single-branch report, or an Overseas bank, takes the Else
                                    ' branch and gets one plain subgroup row.
                                    If bTrialBalForAllBranches = True AndAlso (vBankNature <> BankNatureEnum.Overseas) Then
                                        dSubTotal = 0
                                        ' Both values are converted to dates before comparing. On
                                        ' the working date, closing balances are read from the
                                        ' per-branch table directly, with no date filter.
                                        If CDate(vrTrialBalDate) = CDate(vrWorkingDate) Then
                                            strBranchTables = "BranchGLPL"

                                            ' With blnBalanceBeforePLInit set, a year-suffixed
                                            ' copy is used when it exists: a date in year YYYY
                                            ' looks for BranchGLPLYYYY, and the code falls back to
                                            ' BranchGLPL if that table is absent.
                                            If blnBalanceBeforePLInit = True Then
                                                strBranchTables = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")

                                                If CheckTableExists(strBranchTables, False) = False Then
                                                    strBranchTables = "BranchGLPL"
                                                End If
                                            End If

                                            ' Sums, per branch, the closing balances of all
                                            ' accounts in this subgroup. GLPL is joined on AcNo to
                                            ' filter by subgroup, and branchmaster supplies the
                                            ' branch name.
                                            strQueryBranchTables = "select bg.branchcode,br.name,sum(" & GetIsNullForSQL() & "(bg.closingbalance,0)) as rbal" & _
                                                                    " from " & strBranchTables & " bg,branchmaster br, GLPL G2 where G2.AcNo = bg.AcNo and bg.branchcode=br.code" & _
                                                                    " and G2.subgroupauto=" & .Rows(0).Item("auto")

                                            strQueryBranchTables = strQueryBranchTables & " Group by bg.branchcode,br.name order by bg.branchcode"
                                        Else
                                            ' For any other date, closing balances come from the
                                            ' balances table for exactly the trial balance date,
                                            ' matched on account number and branch.
                                            strQueryBranchTables = "select bg.branchcode,br.name,sum(" & GetIsNullForSQL() & "(bl.closingbalance,0)) as rbal" & _
                                                                    " from branchglpl bg,branchmaster br,balances bl, GLPL G2 where G2.AcNo = bg.AcNo and bg.branchcode=br.code" & _
                                                                    " and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and G2.subgroupauto=" & .Rows(0).Item("auto") & " and bl.trndate='" & GetDateStringForSQL(vrTrialBalDate, False) & "'"

                                            ' If the year table exists, a query on it replaces the
                                            ' dated query. strBranchTables keeps the year-suffixed
                                            ' name even when the table is absent; it is then used
                                            ' only to name the DataTable.
                                            If blnBalanceBeforePLInit = True Then
                                                strBranchTables = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")

                                                If CheckTableExists(strBranchTables, False) = True Then
                                                    strQueryBranchTables = "select bg.branchcode,br.name,sum(" & GetIsNullForSQL() & "(bg.closingbalance,0)) as rbal" & _
                                                                            " from " & strBranchTables & " bg,branchmaster br, GLPL G2 where G2.AcNo = bg.AcNo and bg.branchcode=br.code" & _
                                                                            " and G2.subgroupauto=" & .Rows(0).Item("auto")
                                                End If
                                            End If

                                            strQueryBranchTables = strQueryBranchTables & " Group by bg.branchcode,br.name  order by bg.branchcode"
                                        End If

                                        ' In the dated path strBranchTables can still be empty or
                                        ' hold a value from an earlier iteration; an empty name is
                                        ' replaced so the DataTable gets a name.
                                        If Trim(strBranchTables & "") = "" Then strBranchTables = "branchglpl"

                                        If Not dtTempBranches Is Nothing Then
                                            dtTempBranches.Clear()
                                            dtTempBranches.Dispose()
                                        End If

                                        ' The result has one row per branch, with the subgroup's
                                        ' summed balance in rbal.
                                        dtTempBranches = OpenDataTable(strQueryBranchTables, strBranchTables, False)

                                        If dtTempBranches.Rows.Count > 0 Then
                                            strSubGrpCode = .Rows(0).Item("subgroupcode")

                                            ' When the subgroup is not compressed, its heading is
                                            ' written without an Amount.
                                            If blnSubGrpCompressed = False Then

                                                rowMain = dtMain.NewRow()
                                                lngSrNo = lngSrNo + 1
                                                rowMain.Item("Srno") = lngSrNo
                                                rowMain.Item("Flag") = "AAAAB"
                                                rowMain.Item(0) = strSubGrpCode
                                                rowMain.Item(1) = "_B_" & Space(2) & Trim(.Rows(0).Item("Descr") & "")
                                                dtMain.Rows.Add(rowMain)

                                            End If

                                            For Each rowTempBranches In dtTempBranches.Rows
                                                ' Branches that sum to zero are omitted. Every other
                                                ' branch row shows its balance negated, e.g. an rbal
                                                ' of -2500 shows as 2500. The serial advances even
                                                ' when compression suppresses the row.
                                                If rowTempBranches.Item("rbal") <> 0 Then
                                                    lngSrNo = lngSrNo + 1

                                                    If blnSubGrpCompressed = False Then
                                                        rowMain = dtMain.NewRow

                                                        rowMain.Item("Srno") = lngSrNo
                                                        rowMain.Item("Flag") = "AAAAB"
                                                        rowMain.Item(0) = strSubGrpCode
                                                        rowMain.Item(1) = Space(7) & rowTempBranches.Item("BranchCode") & "-" & rowTempBranches.Item("Name")
                                                        rowMain.Item(2) = -rowTempBranches.Item("rbal")
                                                        dtMain.Rows.Add(rowMain)
                                                    End If
                                                    ' Only dSubTotal grows here. mTotalBal and
                                                    ' dMainTotal receive this subgroup's figures from
                                                    ' the account loop below, so the branch split does
                                                    ' not count them twice.
                                                    dSubTotal = dSubTotal + -rowTempBranches.Item("rbal")
                                                End If
                                            Next
                                            'Inside Branch Total

                                            lngSrNo = lngSrNo + 1

                                            ' The total row for the branch split ends with "-
                                            ' Total" and carries dSubTotal as SubTotal.
                                            ' Right(...,3) keeps the last three characters of the
                                            ' subgroup code, e.g. 1405 becomes "405".
                                            If blnSubGrpCompressed = False Then
                                                rowMain = dtMain.NewRow

                                                rowMain.Item("Srno") = lngSrNo
                                                rowMain.Item("Flag") = "AAAAB"
                                                strSubGrpCode = .Rows(0).Item("SubGroupCode")

                                                rowMain.Item(0) = strSubGrpCode
                                                rowMain.Item(1) = "_B_" & Space(2) & Right(Trim(Str(strSubGrpCode & "")), 3) & Space(1) & Trim(.Rows(0).Item("Descr") & "") & " - Total"
                                                rowMain.Item("SubTotal") = dSubTotal
                                                dtMain.Rows.Add(rowMain)
                                            End If
                                        End If

                                    Else
                                        ' Plain subgroup row for single-branch or Overseas
                                        ' reports: Amount 0, indented three spaces. It is written
                                        ' even when the subgroup is compressed.
                                        lngSrNo = lngSrNo + 1

                                        rowMain = dtMain.NewRow()
                                        rowMain.Item("Srno") = lngSrNo
                                        rowMain.Item("Flag") = "AAAAB"
                                        rowMain.Item(0) = strSubGrpCode
                                        rowMain.Item(1) = "_B_" & Space(3) & Right(Trim(Str(strSubGrpCode & "")), 3) & Space(1) & Trim(.Rows(0).Item("Descr") & "")
                                        rowMain.Item(2) = 0
                                        dtMain.Rows.Add(rowMain)

                                        ' This serial is kept so the row can be deleted if the
                                        ' group has only one account row or only one subgroup row.
                                        intSubTotalRow = lngSrNo

                                        intMainTotalRowCount = intMainTotalRowCount + 1
                                    End If
                                End If

                                ' Loads the subgroup's accounts ordered by acno, with rbal, pclg
                                ' and their null-safe sum. Inside the With block the dot still
                                ' refers to the table captured at the With statement, so
                                ' .Rows(0).Item("Auto") is still the subgroup's key even though
                                ' dtTemp is being reassigned.
                                dtTemp = OpenDataTable("select acno,name,(" & GetIsNullForSQL() & "(rbal,0)+" & _
                                                        GetIsNullForSQL() & "(pclg,0))," & GetIsNullForSQL() & "(rbal,0) as rbal," & _
                                                        GetIsNullForSQL() & "(pclg,0) as pClg,BranchCode from " & strTableName & _
                                                        " where subgroupauto = " & .Rows(0).Item("Auto") & _
                                                        " order by acno", strTableName, False)
                                mLoopCount = 0

                                For Each rowAcnos In dtTemp.Rows

                                    ' All-branches account pass, applied whatever the bank nature.
                                    ' Each nonzero account gets its own heading, its per-branch
                                    ' rows and a "- Total" row.
                                    If bTrialBalForAllBranches = True Then
                                        ' Reset for each account, so every "- Total" row carries
                                        ' only that account's branch sum.
                                        dSubTotal = 0
                                        If rowAcnos.Item("rbal") + rowAcnos.Item("pclg") <> 0 Then
                                            ' Counts nonzero accounts. A count above 1 later adds
                                            ' a separate subtotal row for the subgroup.
                                            mLoopCount = mLoopCount + 1
                                            If CDate(vrTrialBalDate) = CDate(vrWorkingDate) Then
                                                strBranchTables = "BranchGLPL"

                                                If blnBalanceBeforePLInit = True Then
                                                    strBranchTables = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")

                                                    If CheckTableExists(strBranchTables, False) = False Then
                                                        strBranchTables = "BranchGLPL"
                                                    End If
                                                End If

                                                ' Per-account branch query. No grouping is needed
                                                ' because each branch contributes one row for a
                                                ' single acno.
                                                strQueryBranchTables = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" & _
                                                                        " from " & strBranchTables & " bg,branchmaster br where bg.branchcode=br.code" & _
                                                                        " and bg.acno=" & rowAcnos.Item("Acno") & _
                                                                        " order by bg.branchcode"

                                            Else
                                                ' The dated path reads balances for the trial
                                                ' balance date from the balances table. A query on
                                                ' the year table replaces it when that table exists.
                                                strQueryBranchTables = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bl.closingbalance,0) as rbal" & _
                                                                        " from branchglpl bg,branchmaster br,balances bl where bg.branchcode=br.code" & _
                                                                        " and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno=" & rowAcnos.Item("Acno") & " and bl.trndate='" & GetDateStringForSQL(vrTrialBalDate, False) & "' order by bg.branchcode"

                                                If blnBalanceBeforePLInit = True Then
                                                    strBranchTables = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")

                                                    If CheckTableExists(strBranchTables, False) = True Then
                                                        strQueryBranchTables = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" & _
                                                                                " from " & strBranchTables & " bg,branchmaster br where bg.branchcode=br.code" & _
                                                                                " and bg.acno=" & rowAcnos.Item("Acno") & _
                                                                                " order by bg.branchcode"
                                                    End If
                                                End If

                                            End If

                                            If Trim(strBranchTables & "") = "" Then strBranchTables = "branchglpl"

                                            If Not dtTempBranches Is Nothing Then
                                                dtTempBranches.Clear()
                                                dtTempBranches.Dispose()
                                            End If

                                            dtTempBranches = OpenDataTable(strQueryBranchTables, strBranchTables, False)

                                            If dtTempBranches.Rows.Count > 0 Then
                                                ' Account rows use as their code the account number
                                                ' minus the fixed offset 9999002000000. The result
                                                ' goes into column 0, and its last digits appear in
                                                ' the descriptions.
                                                strSubGrpCode = rowAcnos.Item("Acno") - 9999002000000.0

                                                lngSrNo = lngSrNo + 1
                                                If blnSubGrpCompressed = False Then
                                                    rowMain = dtMain.NewRow
                                                    rowMain.Item("Srno") = lngSrNo
                                                    rowMain.Item("Flag") = "AAAAB"
                                                    rowMain.Item(0) = strSubGrpCode
                                                    rowMain.Item(1) = Space(4) & Trim(rowAcnos.Item("Name") & "")
                                                    dtMain.Rows.Add(rowMain)

                                                End If

                                                For Each rowTempBranches In dtTempBranches.Rows
                                                    If rowTempBranches.Item("rbal") <> 0 Then
                                                        lngSrNo = lngSrNo + 1

                                                        If blnSubGrpCompressed = False Then
                                                            rowMain = dtMain.NewRow

                                                            rowMain.Item("Srno") = lngSrNo
                                                            rowMain.Item("Flag") = "AAAAB"
                                                            rowMain.Item(0) = strSubGrpCode
                                                            rowMain.Item(1) = Space(7) & rowTempBranches.Item("BranchCode") & "-" & rowTempBranches.Item("Name")
                                                            rowMain.Item(2) = -rowTempBranches.Item("rbal")
                                                            dtMain.Rows.Add(rowMain)
                                                        End If
                                                        ' Each nonzero branch balance is added, negated, to
                                                        ' the subgroup, group and account totals.
                                                        mTotalBal = mTotalBal + -rowTempBranches.Item("rbal")
                                                        dMainTotal = dMainTotal + -rowTempBranches.Item("rbal")
                                                        dSubTotal = dSubTotal + -rowTempBranches.Item("rbal")
                                                    End If
                                                Next

                                                'Inside Branch Total

                                                lngSrNo = lngSrNo + 1

                                                If blnSubGrpCompressed = False Then

                                                    rowMain = dtMain.NewRow

                                                    rowMain.Item("Srno") = lngSrNo
                                                    rowMain.Item("Flag") = "AAAAB"
                                                    strSubGrpCode = rowAcnos.Item("Acno") - 9999002000000.0

                                                    rowMain.Item(0) = strSubGrpCode
                                                    ' Right(...,2) keeps the last two characters of the
                                                    ' code, e.g. 1203 becomes "03".
                                                    rowMain.Item(1) = Space(4) & Right(Trim(Str(strSubGrpCode & "")), 2) & Space(1) & Trim(rowAcnos.Item("Name") & "") & " - Total"
                                                    rowMain.Item("SubTotal") = dSubTotal
                                                    dtMain.Rows.Add(rowMain)
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' Single-branch path: one row per nonzero account showing
                                        ' -(rbal + pclg). For example, rbal -800 and pclg 50 give
                                        ' 750.
                                        If rowAcnos.Item("rbal") + rowAcnos.Item("pclg") <> 0 Then

                                            strSubGrpCode = rowAcnos.Item("Acno") - 9999002000000.0

                                            lngSrNo = lngSrNo + 1
                                            If blnSubGrpCompressed = False Then
                                                rowMain = dtMain.NewRow()
                                                rowMain.Item("Srno") = lngSrNo
                                                rowMain.Item("Flag") = "AAAAB"
                                                rowMain.Item(0) = strSubGrpCode

                                                rowMain.Item(1) = Space(5) & Right(Trim(Str(strSubGrpCode & "")), 2) & Space(1) & Trim(rowAcnos.Item("Name") & "")
                                                rowMain.Item(2) = -(rowAcnos.Item("rbal") + rowAcnos.Item("pclg"))
                                                dtMain.Rows.Add(rowMain)
                                            End If

                                            ' Totals accumulate even for a compressed subgroup,
                                            ' where no account row is written.
                                            mTotalBal = mTotalBal + -(rowAcnos.Item("rbal") + rowAcnos.Item("pclg"))
                                            dMainTotal = dMainTotal + -(rowAcnos.Item("rbal") + rowAcnos.Item("pclg"))

                                            ' intSubRowCount counts accounts across every subgroup
                                            ' of the group. intMainRow keeps the serial of the
                                            ' last account, whether or not its row was written.
                                            intSubRowCount = intSubRowCount + 1

                                            intMainRow = lngSrNo

                                        End If
                                    End If
                                Next

                                ' Saves the rows added for this subgroup, then rereads the table
                                ' sorted by srno so that Rows.Count - 1 is the highest saved
                                ' serial.
                                UpdateDataTableOpenConn(dtMain)
                                If Not dtMain Is Nothing Then
                                    dtMain.Clear()
                                    dtMain.Dispose()
                                End If

                                ' The reread takes its name from the table object just disposed,
                                ' which still holds it.
                                dtMain = OpenDataTable("Select * from " & dtMain.TableName & " Order By srno", dtMain.TableName, False)

                                ' If the last row's Amount equals the subgroup total, that Amount
                                ' is cleared so the figure appears once, as SubTotal. For example,
                                ' a single account at 750 with mTotalBal 750 ends with Amount 0
                                ' and SubTotal 750.
                                If Val(dtMain.Rows(dtMain.Rows.Count - 1).Item("Amount") & "") = mTotalBal Then
                                    dtMain.Rows(dtMain.Rows.Count - 1).Item("Amount") = 0
                                End If

                                ' With more than one nonzero account in the all-branches pass, the
                                ' subtotal goes on a new row with a blank description; otherwise
                                ' it is stamped on the last existing row. LineType 3 marks a
                                ' compressed subgroup and 1 an uncompressed one.
                                If bTrialBalForAllBranches = True And mLoopCount > 1 Then
                                    rowMain = dtMain.NewRow
                                    lngSrNo = lngSrNo + 1

                                    rowMain.Item("Srno") = lngSrNo
                                    rowMain.Item("Flag") = "AAAAB"

                                    ' The code left from the last account processed is reused for
                                    ' the subtotal row.
                                    strSubGrpCode = strSubGrpCode
                                    rowMain.Item(0) = strSubGrpCode

                                    rowMain.Item(1) = " "
                                    rowMain.Item(2) = 0
                                    rowMain.Item("SubTotal") = mTotalBal
                                    If blnSubGrpCompressed = True Then
                                        rowMain.Item("LineType") = 3
                                    Else
                                        rowMain.Item("LineType") = 1
                                    End If
                                    dtMain.Rows.Add(rowMain)
                                    ' Saved and reread so that the next subgroup, and the group
                                    ' total, see this row in srno order.
                                    UpdateDataTableOpenConn(dtMain)
                                    If Not dtMain Is Nothing Then
                                        dtMain.Clear()
                                        dtMain.Dispose()
                                    End If
                                    dtMain = OpenDataTable("Select * from " & dtMain.TableName & " Order By srno", dtMain.TableName, False)
                                Else
                                    ' Here the last row is the last one written for this subgroup,
                                    ' or an earlier group's row when a compressed subgroup wrote
                                    ' nothing.
                                    dtMain.Rows(dtMain.Rows.Count - 1).Item("SubTotal") = mTotalBal
                                    If blnSubGrpCompressed = True Then
                                        dtMain.Rows(dtMain.Rows.Count - 1).Item("LineType") = 3
                                    Else
                                        dtMain.Rows(dtMain.Rows.Count - 1).Item("LineType") = 1
                                    End If
                                    UpdateDataTableOpenConn(dtMain)
                                    If Not dtMain Is Nothing Then
                                        dtMain.Clear()
                                        dtMain.Dispose()
                                    End If
                                    dtMain = OpenDataTable("Select * from " & dtMain.TableName & " Order By srno", dtMain.TableName, False)
                                End If

                                ' Cleared so the next subgroup starts its total from zero.
                                mTotalBal = 0
                            End With
                        End If
                    Next

                    ' After all subgroups, the table is saved and reread before the row for the
                    ' group total is chosen.
                    UpdateDataTableOpenConn(dtMain)

                    If Not dtMain Is Nothing Then
                        dtMain.Clear()
                        dtMain.Dispose()
                    End If
                    dtMain = OpenDataTable("select * from " & dtMain.TableName & " Order By srno", dtMain.TableName, False)

                    If dtMain.Rows.Count > 0 Then

                        ' Uses the mLoopCount left by the last subgroup visited. When it is above
                        ' 1, the row whose SrNo equals the latest serial, the subtotal row just
                        ' added, is sought; otherwise the last row in srno order is used.
                        If bTrialBalForAllBranches = True And mLoopCount > 1 Then
                            For numrows = 0 To dtMain.Rows.Count - 1
                                If dtMain.Rows(numrows).Item("SrNo") = lngSrNo Then Exit For
                            Next
                        Else
                            numrows = dtMain.Rows.Count - 1
                        End If

                        ' MainTotal holds the group's sum. LineType 2 replaces the 1 or 3
                        ' previously set on that same row.
                        dtMain.Rows(numrows).Item("MainTotal") = dMainTotal
                        dtMain.Rows(numrows).Item("LineType") = 2
                        UpdateDataTableOpenConn(dtMain)

                    End If

                    dMainTotal = 0

                    ' Collapse rule. It applies only to uncompressed, single-branch reports for
                    ' banks other than Non_Scheduled_UCB, and only when the group has exactly one
                    ' account row or exactly one plain subgroup row. The account test is checked
                    ' first.
                    If blnCompressed = False AndAlso bTrialBalForAllBranches = False AndAlso (intSubRowCount = 1 Or intMainTotalRowCount = 1) AndAlso vBankNature <> BankNatureEnum.Non_Scheduled_UCB Then

                        ' With one account, the subgroup and group headings are deleted and the
                        ' account row is promoted: leading spaces are trimmed and "_B_" is
                        ' prefixed, so "     15 Wages" becomes "_B_15 Wages".
                        If intSubRowCount = 1 Then
                            If intSubTotalRow >= 0 Then
                                ' Select by SrNo must find exactly one row. If no row matches, or
                                ' more than one does, nothing is deleted.
                                dRowsM = dtMain.Select("SrNo=" & intSubTotalRow)
                                If dRowsM.Length = 1 Then
                                    dRowsM(0).Delete()
                                End If
                            End If

                            If intMainTotalRow >= 0 Then
                                dRowsM = dtMain.Select("SrNo=" & intMainTotalRow)
                                If dRowsM.Length = 1 Then
                                    dRowsM(0).Delete()
                                End If
                            End If

                            If intMainRow >= 0 Then
                                dRowsM = dtMain.Select("SrNo=" & intMainRow)
                                If dRowsM.Length = 1 Then
                                    ' String.Concat with an empty string turns a null into text
                                    ' before LTrim.
                                    dRowsM(0).Item(1) = LTrim(String.Concat(dRowsM(0).Item(1).ToString(), ""))
                                    dRowsM(0).Item(1) = "_B_" & dRowsM(0).Item(1).ToString
                                End If
                            End If

                            ' Persists the deletions and the renamed row. The table is not reread
                            ' after this save.
                            UpdateDataTableOpenConn(dtMain)
                        ElseIf intMainTotalRowCount = 1 Then
                            If intSubTotalRow >= 0 Then
                                dRowsM = dtMain.Select("SrNo=" & intSubTotalRow)
                                If dRowsM.Length = 1 Then
                                    dRowsM(0).Delete()
                                End If
                            End If

                            UpdateDataTableOpenConn(dtMain)
                        End If
                    End If

                End If
            Next

            ' Leaves normally; the Finally block still runs and disposes the tables.
            Exit Sub
        Catch ex As Exception
            ' Any failure is rethrown through LANVOVEXError tagged with this method's name. Rows
            ' already saved by UpdateDataTableOpenConn remain in the table.
            Throw LANVOVEXError(ex, "CreateExpenseSideNew", gModuleName, True)
        Finally
            ' Runs on success and on error, releasing every working table. dtMain here is the last
            ' reread copy, whose rows are already saved.
            If Not dtTemp Is Nothing Then
                dtTemp.Clear()
                dtTemp.Dispose()
                dtTemp = Nothing
            End If

            If Not dtTempBranches Is Nothing Then
                dtTempBranches.Clear()
                dtTempBranches.Dispose()
                dtTempBranches = Nothing
            End If

            If Not dtMain Is Nothing Then
                dtMain.Clear()
                dtMain.Dispose()
                dtMain = Nothing
            End If

            If Not dtGLGrp Is Nothing Then
                dtGLGrp.Clear()
                dtGLGrp.Dispose()
                dtGLGrp = Nothing
            End If

            If Not dtSubGrp Is Nothing Then
                dtSubGrp.Clear()
                dtSubGrp.Dispose()
                dtSubGrp = Nothing
            End If
        End Try
    End Sub

End Class
