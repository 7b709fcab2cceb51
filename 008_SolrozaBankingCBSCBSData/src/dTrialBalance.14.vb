' Builds the income side of the trial balance report in a scratch table named by strDumyTableName,
' which is created first, so no table of that name may already exist. Balance sheet groups of type
' 3 are walked in IndexId order, and any group whose accounts net to zero is skipped. For each
' remaining group it writes a heading row, then for each non-zero sub-group either account lines
' or, when bTrialBalForAllBranches is set, branch-wise lines read from the BranchGLPL tables or
' the balances table. Each sub-group gets a subtotal, and the group gets a main total. Every row
' is numbered from the class counter mlgIncomeSrNo, which this method never resets. The table is
' saved with UpdateDataTableOpenConn and reloaded in SrNo order whenever the code needs "the last
' row" to be the one it wrote most recently.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Partial Public Class dTrialBalance
    Inherits DataCommon

    ''' <summary>
    ''' Produces no return value; its result is the rows saved into the scratch table. Any failure
    ''' is wrapped by LANVOVEXError and rethrown, after the Finally block has released the local
    ''' tables.
    ''' </summary>
    Private Sub CreateIncomeSideNew()
        Dim bIsCompressed As Boolean
        Dim decSubTotalTransFinal As Decimal
        Dim drRow As DataRow
        Dim arrCurRows As DataRow()
        ' vSumBal accumulates the current group's total and ends up in MainTotal; vBal is the
        ' group's combined rbal plus pclg, used only to decide whether the group is shown at all.
        Dim vSumBal, vBal As Object
        ' The iRound variables hold the SrNo of the group heading (iRoundTotal), the last
        ' sub-group heading (iRoundClg) and the last account line (iRoundPal), with -1 meaning
        ' none; iTotSubCat counts account lines and iLastRow counts sub-group headings, both per
        ' group.
        Dim iRoundTotal, iRoundPal, iTotSubCat, iRoundClg, iLastRow As Integer
        ' Used as the row index when locating the row that receives the group's main total.
        Dim i As Double
        Dim iTotRows As Integer
        Dim GLStrName As String
        Dim dtTable, dtGLPL, dtGrpData, dtValue, dtBrGLPL As DataTable

        Dim descr As String = ""
        ' -1 marks the bank nature as not yet loaded, so getBankNature runs once and later calls
        ' reuse the stored value; its value later selects the branch-wise path (not 14) and the
        ' clean-up step (not 11).
        If vBankNature = -1 Then
            vBankNature = getBankNature()
        End If
        ' vSubSum accumulates the current sub-group's total and is written to a SubTotal column;
        ' dsRow only carries the sub-group query text.
        Dim vSubSum, dsRow, vSubBal, vAcname As Object
        Try
            Dim strSelect As String = ""
            ' Both dialects create the same columns: Acno, Particulars, Amount, SubTotal,
            ' MainTotal, SrNo, LineType. The key is (Acno, SrNo), so several rows may share an
            ' Acno as long as each takes a fresh SrNo from the counter. For any other DBType the
            ' statement stays empty.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSelect = "CREATE TABLE " & strDumyTableName & " (Acno numeric(15) Default 0, Particulars varchar2 (90)  Default ' ', Amount numeric(19,4)  Default 0, SubTotal numeric(19,4) Default 0,MainTotal numeric(19,4)  Default 0 ,SrNo Numeric(10), LineType Numeric(3)  Default 0, CONSTRAINT PK_" & strDumyTableName & " PRIMARY KEY (Acno,SrNo)) "
            ElseIf DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                strSelect = "CREATE TABLE [" & strDumyTableName & "] ([Acno] [int]  Default 0,[Particulars] [varchar] (90)  Default ' ', [Amount] [money]  Default 0,[SubTotal] [money]  Default 0,[MainTotal] [money]  Default 0,[SrNo] [int], [LineType] [tinyint]  Default 0 CONSTRAINT [PK_" & strDumyTableName & "] PRIMARY KEY  CLUSTERED ([Acno],[SrNo])  ON [PRIMARY] ) "
            End If

            ' The table must exist before the next select, because that empty result supplies the
            ' schema that NewRow uses for every row added below.
            ExecuteQuery(strSelect, False, 180)

            dtTable = OpenDataTable("Select * from " & strDumyTableName & " Order By srno", strDumyTableName, False)
            ' The IndexId order here fixes the order in which groups appear in the report.
            dtGLPL = OpenDataTable("select code from BalanceSheetGroupMst where BalancesheetType = " & 3 & " Order By IndexId", strTableName, False)

            For Each drFirst As DataRow In dtGLPL.Rows
                ' Per-group counters are reset here; the -1 values are the "not set" markers
                ' tested with >= 0 in the clean-up step.
                iTotSubCat = 0
                iLastRow = 0
                iRoundTotal = -1
                iRoundClg = -1
                iRoundPal = -1

                vAcname = drFirst(0)
                vSumBal = 0
                iTotRows = 0

                If dtValue IsNot Nothing Then
                    dtValue.Clear()
                    dtValue.Dispose()
                End If
                ' Totals rbal plus pclg, with nulls as zero, over every account whose sub-group
                ' belongs to this group; the outer null check turns an empty sum into 0. A group
                ' whose accounts cancel out, for example +500 and -500, also gives 0 and is
                ' skipped with no rows written.
                dtValue = OpenDataTable("select " & GetIsNullForSQL & "(sum(" & GetIsNullForSQL & "(a.rbal,0)+" & GetIsNullForSQL & "(a.pclg,0)),0) from " & strTableName & " a, BalanceSheetSubGroupMst b where a.subgroupauto = b.auto and b.groupid = " & drFirst(0), strTableName, False)
                If dtValue.Rows.Count = 0 Then
                    vBal = 0
                Else
                    ' Appending "" turns a DBNull into an empty string, which Val reads as 0.
                    vBal = Val(dtValue.Rows(0)(0) & "")
                End If

                If vBal <> 0 Then
                    If dtValue IsNot Nothing Then
                        dtValue.Clear()
                        dtValue.Dispose()
                    End If
                    ' The heading row is written only if the group master row is found; the
                    ' sub-groups are processed either way.
                    dtValue = OpenDataTable("select code,descr from BalanceSheetGroupMst where code = " & drFirst(0), "BalanceSheetGroupMst", False)
                    With dtValue
                        If .Rows.Count > 0 Then
                            drRow = dtTable.NewRow
                            mlgIncomeSrNo = mlgIncomeSrNo + 1
                            drRow("Srno") = mlgIncomeSrNo
                            drRow(0) = drFirst("Code")
                            ' Str puts a leading space before positive numbers, which Trim
                            ' removes, so group code 12 with description Income gives "_B_12
                            ' Income".
                            drRow(1) = "_B_" & Trim(Str(vAcname & "")) & Space(1) & Trim(dtValue.Rows(0)("Descr") & "")
                            drRow(2) = 0
                            ' The heading's Amount is 0, so this leaves vSumBal unchanged; the
                            ' group total is built only from account or branch amounts.
                            vSumBal = vSumBal + drRow(2)
                            dtTable.Rows.Add(drRow)
                            ' Kept so that the heading can be deleted later if the group ends up
                            ' with a single account line.
                            iRoundTotal = mlgIncomeSrNo
                        End If
                    End With
                    dsRow = "Select Auto from BalancesheetSubgroupMst where groupid = " & drFirst("Code") & " Order By IndexId"
                    If Not dtGrpData Is Nothing Then
                        dtGrpData.Clear()
                        dtGrpData.Dispose()
                    End If
                    dtGrpData = OpenDataTable(dsRow, "BalancesheetSubgroupMst", False)
                    For Each drThird As DataRow In dtGrpData.Rows
                        iTotRows = 0
                        vSubSum = 0
                        If dtValue IsNot Nothing Then
                            dtValue.Clear()
                            dtValue.Dispose()
                        End If
                        ' Same sum as the group query but for one sub-group; a zero result skips
                        ' the sub-group entirely, consuming no SrNo and writing no rows.
                        dtValue = OpenDataTable("select " & GetIsNullForSQL & "(sum(" & GetIsNullForSQL & "(rbal,0)+" & GetIsNullForSQL & "(pclg,0)),0) from " & strTableName & " where subgroupauto = " & drThird("Auto"), strTableName, False)
                        If dtValue.Rows.Count = 0 Then
                            vSubBal = 0
                        Else
                            vSubBal = Val(dtValue.Rows(0)(0) & "")
                        End If
                        If vSubBal <> 0 Then 'To avoid showing a blank line
                            If dtValue IsNot Nothing Then
                                dtValue.Clear()
                                dtValue.Dispose()
                            End If
                            dtValue = OpenDataTable("select auto,subgroupcode,descr,Compressed from BalanceSheetSubgroupMst where auto = " & drThird("Auto"), strTableName, False)
                            With dtValue
                                If .Rows.Count > 0 Then
                                    ' blnCompressed forces every sub-group to be compressed;
                                    ' otherwise only sub-groups whose Compressed column is 1 are.
                                    ' When compressed, detail rows are not added, but SrNo still
                                    ' advances and all sums still accumulate, so the totals stay
                                    ' the same.
                                    If blnCompressed Then
                                        bIsCompressed = True
                                    Else
                                        bIsCompressed = IIf(Val(dtValue.Rows(0)("Compressed").ToString()) = 1, True, False)
                                    End If
                                    vAcname = .Rows(0)("subgroupcode")
                                    decSubTotalTransFinal = 0
                                    ' Branch-wise sub-group lines are built only for all-branch
                                    ' runs when the bank nature is not 14; every other case takes
                                    ' the Else path and writes a plain sub-group heading.
                                    If bTrialBalForAllBranches AndAlso vBankNature <> 14 Then
                                        'When Balanceseet is ran for TrialBalanceDate then closing balance of branchGLPL should be compared With the trialBalance Date.
                                        'Otherwise correct data can be seen as branchglpl tables cntains ClosingBalance Amount from Last WorkingCloseDate.
                                        If CDate(vrTrialBalDate) = CDate(vrWorkingDate) Then
                                            'when Running On Working Date Last TrialBalance and should data should not continue so Using BranchGLPL. 
                                            descr = "BranchGLPL"
                                            If blnBalanceBeforePLInit Then
                                                descr = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                'So anytime next year FY can be Selected for trial balance For day to day comarison use branchgplpl otherwise use BranchGLPLyear
                                                If Not CheckTableExists(descr, False) Then
                                                    descr = "BranchGLPL"
                                                End If
                                            End If
                                            ' Sums closing balances per branch over all GLPL
                                            ' accounts in this sub-group, giving one row per
                                            ' branch in branch code order.
                                            GLStrName = "select bg.branchcode,br.name,sum(" & GetIsNullForSQL() & "(bg.closingbalance,0)) as rbal" & _
                                            " from " & descr & " bg,branchmaster br, GLPL G2 where G2.AcNo = bg.AcNo and bg.branchcode=br.code" & _
                                            " and G2.subgroupauto=" & .Rows(0)("auto")
                                            GLStrName = GLStrName & " Group by bg.branchcode,br.name order by bg.branchcode"
                                        Else
                                            ' For any other date, each branch's closing balance is
                                            ' read from the balances table for the exact trial
                                            ' balance date, matched on both account number and
                                            ' branch code.
                                            GLStrName = "select bg.branchcode,br.name,sum(" & GetIsNullForSQL() & "(bl.closingbalance,0)) as rbal" & _
                                            " from branchglpl bg,branchmaster br,balances bl, GLPL G2 where G2.AcNo = bg.AcNo and bg.branchcode=br.code" & _
                                            " and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and G2.subgroupauto=" & .Rows(0)("auto") & " and bl.trndate='" & GetDateStringForSQL(CDate(vrTrialBalDate), False) & "'"
                                            GLStrName = GLStrName & " Group by bg.branchcode,br.name order by bg.branchcode"
                                            'Now Check Previous Year BranchGLPL Also.
                                            If blnBalanceBeforePLInit Then
                                                ' If the year-suffixed BranchGLPL table exists, its
                                                ' closing balances replace the balances-table query
                                                ' entirely.
                                                descr = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                If CheckTableExists(descr, False) Then
                                                    GLStrName = "select bg.branchcode,br.name,sum(" & GetIsNullForSQL() & "(bg.closingbalance,0)) as rbal" & _
                                                    " from " & descr & " bg,branchmaster br, GLPL G2 where G2.AcNo = bg.AcNo and bg.branchcode=br.code" & _
                                                    " and G2.subgroupauto=" & .Rows(0)("auto")
                                                    GLStrName = GLStrName & " Group by bg.branchcode,br.name order by bg.branchcode"
                                                End If
                                            End If
                                        End If
                                        ' descr is passed to OpenDataTable with the query. On the
                                        ' dated path without the year table, it may still hold a
                                        ' value from an earlier iteration or be empty, and an
                                        ' empty value falls back to branchglpl.
                                        If Trim(descr & "") = "" Then
                                            descr = "branchglpl"
                                        End If
                                        If dtBrGLPL IsNot Nothing Then
                                            dtBrGLPL.Clear()
                                            dtBrGLPL.Dispose()
                                        End If
                                        dtBrGLPL = OpenDataTable(GLStrName, descr, False)
                                        'BranchGLPL Tables contains Head Office Information also if there are records and balance Amount should add And return Trial balance with Head Office Amount
                                        If dtBrGLPL.Rows.Count > 0 Then
                                            vAcname = .Rows(0)("subgroupcode")
                                            ' SrNo is consumed even when the row is not written,
                                            ' so numbering does not depend on compression.
                                            mlgIncomeSrNo = mlgIncomeSrNo + 1
                                            If bIsCompressed = False Then
                                                drRow = dtTable.NewRow
                                                drRow("Srno") = mlgIncomeSrNo
                                                drRow(0) = vAcname
                                                drRow(1) = "_B_" & Space(2) & Trim(.Rows(0)("Descr") & "")
                                                dtTable.Rows.Add(drRow)
                                            End If

                                            For Each dtBrGLPLRow As DataRow In dtBrGLPL.Rows
                                                ' Zero branch balances are skipped. The others feed
                                                ' only this sub-group heading's total; vSubSum and
                                                ' vSumBal are built later from the per-account
                                                ' branch lines.
                                                If dtBrGLPLRow("rbal") <> 0 Then
                                                    drRow = dtTable.NewRow
                                                    mlgIncomeSrNo = mlgIncomeSrNo + 1
                                                    If bIsCompressed = False Then
                                                        drRow("Srno") = mlgIncomeSrNo
                                                        drRow(0) = vAcname
                                                        drRow(1) = Space(7) & dtBrGLPLRow("BranchCode") & "-" & dtBrGLPLRow("Name")
                                                        drRow(2) = dtBrGLPLRow("rbal")
                                                        dtTable.Rows.Add(drRow)
                                                    End If
                                                    decSubTotalTransFinal += dtBrGLPLRow("rbal")
                                                End If
                                            Next
                                            mlgIncomeSrNo = mlgIncomeSrNo + 1
                                            vAcname = .Rows(0)("SubGroupCode")
                                            If bIsCompressed = False Then
                                                drRow = dtTable.NewRow
                                                drRow("Srno") = mlgIncomeSrNo
                                                drRow(0) = vAcname
                                                ' The label keeps the last three characters of the
                                                ' sub-group code, so code 40512 with description
                                                ' Sales gives "_B_  512 Sales - Total".
                                                drRow(1) = "_B_" & Space(2) & Right(Trim(Str(vAcname & "")), 3) & Space(1) & Trim(.Rows(0)("Descr") & "") & " - Total"
                                                drRow("SubTotal") = decSubTotalTransFinal
                                                dtTable.Rows.Add(drRow)
                                            End If
                                        End If
                                    Else
                                        ' Outside the branch-wise path, a sub-group heading is
                                        ' always written, even when compressed. Its SrNo and a
                                        ' count are kept so that the clean-up step can remove it.
                                        mlgIncomeSrNo = mlgIncomeSrNo + 1
                                        drRow = dtTable.NewRow
                                        drRow("Srno") = mlgIncomeSrNo
                                        drRow(0) = vAcname
                                        drRow(1) = "_B_" & Space(3) & Right(Trim(Str(vAcname & "")), 3) & Space(1) & Trim(.Rows(0)("Descr") & "")
                                        drRow(2) = 0
                                        dtTable.Rows.Add(drRow)
                                        iRoundClg = mlgIncomeSrNo
                                        iLastRow = iLastRow + 1
                                    End If
                                End If
                                ' The With block still refers to the sub-group master table,
                                ' because With evaluates its target once, so .Rows(0)("Auto") here
                                ' is the current sub-group. The unnamed third column is rbal plus
                                ' pclg; rbal and pClg are also returned separately.
                                dtValue = OpenDataTable("select acno,name,(" & GetIsNullForSQL & "(rbal,0)+" & GetIsNullForSQL & "(pclg,0))," & GetIsNullForSQL & "(rbal,0) as rbal," & GetIsNullForSQL & "(pclg,0) as pClg from " & strTableName & " where subgroupauto = " & .Rows(0)("Auto") & " order by acno", strTableName, False)
                                iTotRows = 0
                                For Each drAccount As DataRow In dtValue.Rows
                                    ' In all-branch runs each account is broken down by branch,
                                    ' and decSubTotalTransFinal is reset so that it holds one
                                    ' account's total.
                                    If bTrialBalForAllBranches Then
                                        decSubTotalTransFinal = 0
                                        ' Only non-zero accounts are counted in iTotRows, which
                                        ' later decides whether a separate subtotal row is added.
                                        If drAccount("rbal") + drAccount("pclg") <> 0 Then
                                            iTotRows = iTotRows + 1
                                            ' The table choice repeats the sub-group logic, but
                                            ' filters on one account number without grouping, so
                                            ' each branch gives exactly one row.
                                            If CDate(vrTrialBalDate) = CDate(vrWorkingDate) Then
                                                descr = "BranchGLPL"
                                                If blnBalanceBeforePLInit Then
                                                    descr = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                    'So anytime next year FY can be Selected for trial balance For day to day comarison use branchgplpl otherwise use BranchGLPLyear
                                                    If Not CheckTableExists(descr, False) Then
                                                        descr = "BranchGLPL"
                                                    End If
                                                End If

                                                GLStrName = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" & _
                                                " from " & descr & " bg,branchmaster br where bg.branchcode=br.code" & _
                                                " and bg.acno=" & drAccount("Acno") & " order by bg.branchcode"
                                            Else
                                                GLStrName = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bl.closingbalance,0) as rbal" & _
                                                " from branchglpl bg,branchmaster br,balances bl where bg.branchcode=br.code" & _
                                                " and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno=" & drAccount("Acno") & " and bl.trndate='" & GetDateStringForSQL(CDate(vrTrialBalDate), False) & "' order by bg.branchcode"
                                                If blnBalanceBeforePLInit Then
                                                    descr = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                    If CheckTableExists(descr, False) Then
                                                        GLStrName = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" & _
                                                        " from " & descr & " bg,branchmaster br where bg.branchcode=br.code" & _
                                                        " and bg.acno=" & drAccount("Acno") & " order by bg.branchcode"
                                                    End If
                                                End If
                                            End If
                                            If dtBrGLPL IsNot Nothing Then
                                                dtBrGLPL.Clear()
                                                dtBrGLPL.Dispose()
                                            End If
                                            dtBrGLPL = OpenDataTable(GLStrName, descr, False)
                                            If dtBrGLPL.Rows.Count > 0 Then
                                                ' The stored account code is Acno minus
                                                ' 9999002000000, so Acno 9999002000105 is stored as
                                                ' 105.
                                                vAcname = drAccount("Acno") - 9999002000000.0
                                                mlgIncomeSrNo = mlgIncomeSrNo + 1
                                                If bIsCompressed = False Then
                                                    drRow = dtTable.NewRow
                                                    drRow("Srno") = mlgIncomeSrNo
                                                    drRow(0) = vAcname
                                                    ' The account heading row carries no amount; the
                                                    ' figures go on the branch lines that follow.
                                                    drRow(1) = Space(4) & Trim(drAccount("Name") & "")
                                                    dtTable.Rows.Add(drRow)
                                                End If

                                                For Each dtBrGLPLRow As DataRow In dtBrGLPL.Rows
                                                    If dtBrGLPLRow("rbal") <> 0 Then
                                                        mlgIncomeSrNo = mlgIncomeSrNo + 1
                                                        If bIsCompressed = False Then
                                                            drRow = dtTable.NewRow
                                                            drRow("Srno") = mlgIncomeSrNo
                                                            drRow(0) = vAcname
                                                            drRow(1) = Space(7) & dtBrGLPLRow("BranchCode") & "-" & dtBrGLPLRow("Name")
                                                            drRow(2) = dtBrGLPLRow("rbal")
                                                            dtTable.Rows.Add(drRow)
                                                        End If
                                                        ' Each non-zero branch amount is added to three
                                                        ' running totals: the sub-group total, the group
                                                        ' total and this account's total.
                                                        vSubSum = vSubSum + dtBrGLPLRow("rbal")
                                                        vSumBal = vSumBal + dtBrGLPLRow("rbal")
                                                        decSubTotalTransFinal += dtBrGLPLRow("rbal")
                                                    End If
                                                Next
                                                mlgIncomeSrNo = mlgIncomeSrNo + 1
                                                vAcname = drAccount("Acno") - 9999002000000.0
                                                If bIsCompressed = False Then
                                                    drRow = dtTable.NewRow
                                                    drRow("Srno") = mlgIncomeSrNo
                                                    drRow(0) = vAcname
                                                    ' Str and Trim turn 105 into "105", and Right keeps
                                                    ' "05", so the label reads "    05 <name> - Total".
                                                    drRow(1) = Space(4) & Right(Trim(Str(vAcname & "")), 2) & Space(1) & Trim(drAccount("Name") & "") & " - Total"
                                                    drRow("SubTotal") = decSubTotalTransFinal
                                                    dtTable.Rows.Add(drRow)
                                                End If
                                            End If
                                        End If
                                    ElseIf drAccount("rbal") + drAccount("pclg") <> 0 Then
                                        vAcname = drAccount("Acno") - 9999002000000.0
                                        mlgIncomeSrNo = mlgIncomeSrNo + 1
                                        If bIsCompressed = False Then
                                            drRow = dtTable.NewRow
                                            drRow("Srno") = mlgIncomeSrNo
                                            drRow(0) = vAcname
                                            drRow(1) = Space(5) & Right(Trim(Str(vAcname & "")), 2) & Space(1) & Trim(drAccount("Name") & "")
                                            drRow(2) = drAccount("rbal") + drAccount("pclg")
                                            dtTable.Rows.Add(drRow)
                                        End If
                                        vSubSum = vSubSum + (drAccount("rbal") + drAccount("pclg"))
                                        vSumBal = vSumBal + (drAccount("rbal") + drAccount("pclg"))
                                        iTotSubCat = iTotSubCat + 1
                                        iRoundPal = mlgIncomeSrNo
                                    End If
                                Next

                                ' Saves the rows added so far and reloads them in SrNo order, so
                                ' the last row in dtTable is the most recently numbered one that
                                ' was actually written.
                                UpdateDataTableOpenConn(dtTable)
                                If dtTable IsNot Nothing Then
                                    dtTable.Clear()
                                    dtTable.Dispose()
                                End If
                                dtTable = OpenDataTable("select * from " & dtTable.TableName & " Order By srno", dtTable.TableName, False)
                                ' If the last line's amount equals the sub-group total, for
                                ' example a single account of 750 in a sub-group totalling 750,
                                ' its Amount is cleared so that the figure appears only once, as
                                ' the SubTotal set below.
                                If Val(dtTable.Rows(dtTable.Rows.Count - 1)("Amount") & "") = vSubSum Then
                                    dtTable.Rows(dtTable.Rows.Count - 1)("Amount") = 0
                                End If
                                ' In all-branch runs with more than one non-zero account, the
                                ' subtotal goes on a separate row with a blank label. Otherwise it
                                ' is written onto the last row.
                                If bTrialBalForAllBranches And iTotRows > 1 Then
                                    drRow = dtTable.NewRow
                                    mlgIncomeSrNo = mlgIncomeSrNo + 1
                                    drRow("Srno") = mlgIncomeSrNo
                                    vAcname = vAcname
                                    drRow(0) = vAcname
                                    drRow(1) = " "
                                    drRow(2) = 0
                                    drRow("SubTotal") = vSubSum
                                    If bIsCompressed Then
                                        ' The subtotal row's LineType is 3 for compressed
                                        ' sub-groups and 1 otherwise.
                                        drRow("LineType") = 3
                                    Else
                                        drRow("LineType") = 1
                                    End If
                                    dtTable.Rows.Add(drRow)
                                    UpdateDataTableOpenConn(dtTable)
                                    If dtTable IsNot Nothing Then
                                        dtTable.Clear()
                                        dtTable.Dispose()
                                    End If
                                    dtTable = OpenDataTable("select * from " & dtTable.TableName & " Order By srno", dtTable.TableName, False)
                                Else
                                    dtTable.Rows(dtTable.Rows.Count - 1)("SubTotal") = vSubSum
                                    If bIsCompressed Then
                                        dtTable.Rows(dtTable.Rows.Count - 1)("LineType") = 3
                                    Else
                                        dtTable.Rows(dtTable.Rows.Count - 1)("LineType") = 1
                                    End If
                                    UpdateDataTableOpenConn(dtTable)
                                    If dtTable IsNot Nothing Then
                                        dtTable.Clear()
                                        dtTable.Dispose()
                                    End If
                                    dtTable = OpenDataTable("select * from " & dtTable.TableName & " Order By srno", dtTable.TableName, False)
                                End If
                                ' Cleared so that the next sub-group starts its subtotal from
                                ' zero.
                                vSubSum = 0
                            End With
                        End If
                    Next

                    ' After all sub-groups, the table is saved and reloaded so that the row
                    ' carrying the group's main total can be found in SrNo order.
                    UpdateDataTableOpenConn(dtTable)
                    If dtTable IsNot Nothing Then
                        dtTable.Clear()
                        dtTable.Dispose()
                    End If
                    dtTable = OpenDataTable("select * from " & dtTable.TableName & " Order By srno", dtTable.TableName, False)
                    If dtTable.Rows.Count > 0 Then
                        ' iTotRows reflects only the last processed sub-group. When it exceeds 1
                        ' in an all-branch run, the row whose SrNo equals the counter is searched
                        ' for; otherwise the last row in SrNo order is used.
                        If bTrialBalForAllBranches And iTotRows > 1 Then
                            For i = 0 To dtTable.Rows.Count - 1
                                If dtTable.Rows(i)("SrNo") = mlgIncomeSrNo Then Exit For
                            Next
                        Else
                            i = dtTable.Rows.Count - 1
                        End If
                        ' The group total goes into MainTotal, and LineType 2 replaces the 1 or 3
                        ' that the row may have received as a subtotal row.
                        dtTable.Rows(i)("MainTotal") = vSumBal
                        dtTable.Rows(i)("LineType") = 2
                        UpdateDataTableOpenConn(dtTable)
                    End If
                    vSumBal = 0
                    'Check Whether All The Values Of Select Have Been Hide Then Delete The Sub Header Row
                    If Not blnCompressed Then
                        If bTrialBalForAllBranches = False Then
                            If (iTotSubCat = 1 Or iLastRow = 1) AndAlso vBankNature <> 11 Then
                                If iTotSubCat = 1 Then
                                    If iRoundClg >= 0 Then
                                        ' Each row is deleted only when exactly one row has that
                                        ' SrNo. Delete only marks the row, and the following
                                        ' UpdateDataTableOpenConn writes the removal to the
                                        ' database.
                                        arrCurRows = dtTable.Select("SrNo=" & iRoundClg)
                                        If arrCurRows.Length = 1 Then
                                            arrCurRows(0).Delete()
                                        End If
                                    End If
                                    If iRoundTotal >= 0 Then
                                        arrCurRows = dtTable.Select("SrNo=" & iRoundTotal)
                                        If arrCurRows.Length = 1 Then
                                            arrCurRows(0).Delete()
                                        End If
                                    End If

                                    If iRoundPal >= 0 Then
                                        arrCurRows = dtTable.Select("SrNo=" & iRoundPal)
                                        If arrCurRows.Length = 1 Then
                                            ' Leading spaces are stripped before the heading
                                            ' prefix is added, so "     05 Interest" becomes
                                            ' "_B_05 Interest".
                                            arrCurRows(0)(1) = LTrim(arrCurRows(0)(1).ToString() & "")
                                            arrCurRows(0)(1) = "_B_" & arrCurRows(0)(1).ToString()
                                        End If
                                    End If

                                    UpdateDataTableOpenConn(dtTable)
                                ElseIf iLastRow = 1 Then
                                    If iRoundClg >= 0 Then
                                        arrCurRows = dtTable.Select("SrNo=" & iRoundClg)
                                        If arrCurRows.Length = 1 Then
                                            arrCurRows(0).Delete()
                                        End If
                                    End If
                                    UpdateDataTableOpenConn(dtTable)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' The exception is wrapped with the method name and gModuleName and rethrown; the
            ' Finally block below still runs.
            Throw LANVOVEXError(ex, "CreateIncomeSideNew", gModuleName, True)
        Finally
            ' Finally releases all five local tables, whether the method succeeds or fails. On the
            ' normal path, dtTable's changes have already gone through UpdateDataTableOpenConn, so
            ' this only drops the in-memory copy.
            If Not dtValue Is Nothing Then
                dtValue.Clear()
                dtValue.Dispose()
                dtValue = Nothing
            End If
            If Not dtBrGLPL Is Nothing Then
                dtBrGLPL.Clear()
                dtBrGLPL.Dispose()
                dtBrGLPL = Nothing
            End If
            If Not dtTable Is Nothing Then
                dtTable.Clear()
                dtTable.Dispose()
                dtTable = Nothing
            End If
            If Not dtGLPL Is Nothing Then
                dtGLPL.Clear()
                dtGLPL.Dispose()
                dtGLPL = Nothing
            End If
            If Not dtGrpData Is Nothing Then
                dtGrpData.Clear()
                dtGrpData.Dispose()
                dtGrpData = Nothing
            End If
        End Try
    End Sub

End Class
