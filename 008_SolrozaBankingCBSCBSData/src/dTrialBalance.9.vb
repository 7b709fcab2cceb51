' Builds the asset side of the trial balance in a scratch table. It creates the table named by
' strDumyTableName, then walks every asset balance-sheet group and each of its subgroups in
' IndexId order. For each it writes heading rows, account rows (or, in all-branches mode, one row
' per branch plus an account total), subgroup totals and a group main total. Rows are keyed by
' Acno and a running SrNo, and rowCount keeps rising across the whole run so SrNo stays unique and
' sets the display order. The DataTable wDt is saved with UpdateDataTableOpenConn and reopened
' sorted by SrNo after each stage, so later steps can use its last row or find rows by SrNo.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions

Partial Public Class dTrialBalance
    Inherits DataCommon

    ''' <summary>
    ''' pBranchCode is the parent branch used in the extension-counter filters. pAllBrCondition is
    ''' SQL column text spliced into the per-branch select and must produce a column named rbal.
    ''' showZeroBalAc = 1 keeps zero-balance accounts. shBrColsolidated 0 keeps branch codes up to
    ''' 5000, 1 keeps codes above 5000, and any other value, including the default 2, adds no
    ''' branch-code filter.
    ''' </summary>
    Private Sub CreateAssetSideNew(Optional ByVal pBranchCode As Long = 0, Optional ByVal pAllBrCondition As String = "", Optional ByVal showZeroBalAc As Short = 0, Optional ByVal shBrColsolidated As Short = 2)
        Dim StrSql As String
        Dim rCash, rBalCode As DataRow
        Dim rowCount, totCount As Integer
        ' subCount is declared Object, so the subgroup totals added to it use late-bound
        ' arithmetic on whatever the balance columns return.
        Dim subCount As Object
        Dim GroupCounter, TotGroupCount As Integer
        Dim bGroupFound, bSubGroupFound As Boolean
        Dim bDrBranchAdded, bDrBranchAddedfirst As Boolean
        ' CashCode is reused: it holds the group code first, then the subgroup code, then the key
        ' derived from the account number. Amount is the running total for the current group.
        Dim CashCode, Amount As Object
        ' iTotalLine counts the account lines actually written for the current group. The collapse
        ' step at the end of each group reads it.
        Dim iTotalLine As Integer
        ' dblRowPos is used as a row index into wDt when the group main total is stamped on a row.
        Dim dblRowPos As Double
        Dim wDt, CashTable, BalcodeTable, tempGroup, rTempGlpl As DataTable
        Dim rBranchCode As DataRow
        ' GrpTotStartPos and SubGrpStartPos hold the SrNo of the group heading and of the latest
        ' subgroup heading, or -1 when none was written. The collapse step finds those rows by
        ' these values.
        Dim GrpTotStartPos, SubGrpStartPos As Integer
        ' When vcompressed is True, account and branch detail rows are not written; only the
        ' totals are recorded.
        Dim vcompressed As Boolean
        Dim blnIsOnlineBranch As Boolean

        ' Holds the branch GL table name for the current query. It starts empty so the fallback
        ' before the per-branch query can detect that no path has set it.
        Dim tglplTblName As String = ""

        Try

            ' An OnlineTB setting of "1" makes every branch-table choice below use VBranchGLPL
            ' instead of BranchGLPL.
            If System.Configuration.ConfigurationManager.AppSettings.Get("OnlineTB") = "1" Then
                blnIsOnlineBranch = True
            End If

            '----------------------
            '2 colum display for various group start
            '---------------------

            Dim strSqlCreate As String = ""

            ' Both layouts have the same column order: Acno, Particulars, Amount, SubTotal,
            ' MainTotal, SrNo, LineType. Later code writes columns 0, 1 and 2 by position, so this
            ' order must not change. The key (Acno, SrNo) requires each SrNo to be unique within
            ' an Acno.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then


                strSqlCreate = "CREATE TABLE " & strDumyTableName & _
                   " (Acno numeric(15),Particulars varchar2 (90) Default ' ', " & _
                   "Amount numeric(19,4) ," & _
                   "SubTotal numeric(19,4) ," & _
                   "MainTotal numeric(19,4),SrNo Numeric(10), LineType Numeric(3), " & _
                       "CONSTRAINT PK_" & strDumyTableName & " PRIMARY KEY(Acno,SrNo))"

            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLServer Then


                strSqlCreate = "CREATE TABLE [" & strDumyTableName & _
                       "] ([Acno] [int] not NULL ," & _
                       "[Particulars] [varchar] (90) Default ' ', " & _
                       "[Amount] [money] ," & _
                       "[SubTotal] [money] ," & _
                       "[MainTotal] [money],[SrNo] [int], [LineType] [tinyint] " & _
                       " CONSTRAINT [PK_" & strDumyTableName & "] PRIMARY KEY  CLUSTERED " & _
                       "([Acno],[SrNo])  ON [PRIMARY] )"

            End If
            ' Creates the scratch table. All rows built below are written into it through wDt.
            ExecuteQuery(strSqlCreate, False, 180)

            ' This first read returns no rows, but it gives wDt the table schema so NewRow has
            ' every column.
            wDt = OpenDataTable("Select * From " & strDumyTableName & " Order By srno", strDumyTableName, False)

            ' Only asset-type groups are read, and IndexId decides the order in which groups
            ' appear in the report.
            tempGroup = OpenDataTable("select code from BalanceSheetGroupMst where BalancesheetType = " & BalanceSheetEnum.Asset & " Order By IndexId", strTableName, False)
            For Each drBalGroupCode As DataRow In tempGroup.Rows

                ' Per-group counters are reset here. rowCount is not reset, so SrNo continues from
                ' the previous group.
                iTotalLine = 0
                GroupCounter = 0

                GrpTotStartPos = -1
                SubGrpStartPos = -1
                ' totCount stays -1 unless a single-branch account line is actually written, and
                ' the collapse step only uses it when it is 0 or more.
                totCount = -1

                CashCode = drBalGroupCode(0)
                Amount = 0

                TotGroupCount = 0

                bGroupFound = False

                ' The previous query result is released before the variable is refilled.
                If BalcodeTable IsNot Nothing Then
                    BalcodeTable.Clear()
                    BalcodeTable.Dispose()
                End If

                Dim zerobalstr As String = ""
                ' Unless zero balances are requested, the existence queries count only accounts
                ' whose rbal plus pclg is non-zero. With showZeroBalAc = 1, any account in the
                ' group counts.
                If showZeroBalAc <> 1 Then
                    zerobalstr = "  and (" & GetIsNullForSQL() & "(a.rbal,0)+ " & _
                  GetIsNullForSQL() & "(a.pclg,0)) <> 0 "
                End If

                ' This query only tests existence: a group is processed when any qualifying
                ' account row comes back. The values returned are not read.
                StrSql = "select " & GetIsNullForSQL() & "(a.rbal,0)+" & GetIsNullForSQL() & "(a.pclg,0) from " & strTableName & " a, BalanceSheetSubGroupMst b where a.subgroupauto = b.auto and b.groupid = " & drBalGroupCode(0) & zerobalstr

                BalcodeTable = OpenDataTable(StrSql, strTableName, False)
                If BalcodeTable.Rows.Count > 0 Then
                    bGroupFound = True
                ElseIf bInclExtensionCounter Then
                    If blnIsOnlineBranch Then
                        tglplTblName = "VBranchGLPL"
                    Else
                        tglplTblName = "BranchGLPL"
                    End If

                    ' When balances before P&L initialisation are wanted, the four-digit year of
                    ' vrTrialBalDate is appended to BranchGLPL. If that year table does not exist,
                    ' the name falls back to the normal branch table.
                    If blnBalanceBeforePLInit Then
                        tglplTblName = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                        If CheckTableExists(tglplTblName, False) = False Then
                            If blnIsOnlineBranch Then
                                tglplTblName = "VBranchGLPL"
                            Else
                                tglplTblName = "BranchGLPL"
                            End If
                        End If
                    End If

                    If BalcodeTable IsNot Nothing Then
                        BalcodeTable.Clear()
                        BalcodeTable.Dispose()
                    End If
                    ' SUM always returns one row, so the row count alone proves nothing. The
                    ' DBNull check decides, because SUM gives NULL when no branch rows match. The
                    ' *-1 flips the sign of closingbalance.
                    StrSql = "select sum(" & GetIsNullForSQL() & "(b.closingbalance,0) * -1) from " & tglplTblName & " b,branchmaster br, BalanceSheetSubGroupMst bsg, GLPL G2 where G2.AcNo = b.acno and G2.subgroupauto = bsg.auto and b.branchcode=br.code and br.parentbranch=" & pBranchCode & " and bsg.groupid = " & drBalGroupCode(0)
                    BalcodeTable = OpenDataTable(StrSql, tglplTblName, False)
                    If BalcodeTable.Rows.Count > 0 Then
                        If IsDBNull(BalcodeTable.Rows(0).Item(0)) = False Then
                            bGroupFound = True
                        End If
                    End If


                End If

                ' A found group gets its heading row first, with Amount 0, so the group total adds
                ' nothing for it.
                If bGroupFound Then

                    'group add
                    If BalcodeTable IsNot Nothing Then
                        BalcodeTable.Clear()
                        BalcodeTable.Dispose()
                    End If
                    BalcodeTable = OpenDataTable("select code,descr from BalanceSheetGroupMst where code = " & drBalGroupCode(0), "BalanceSheetGroupMst", False)
                    If BalcodeTable.Rows.Count > 0 Then

                        rBalCode = wDt.NewRow
                        ' rowCount starts at 0 and is incremented before use, so the first SrNo
                        ' written is 1.
                        rowCount = rowCount + 1
                        rBalCode("Srno") = rowCount
                        rBalCode(0) = drBalGroupCode("Code")
                        ' Particulars becomes "_B_", the group code, a space and the description.
                        ' The _B_ prefix is also added later to a lone account line that takes the
                        ' place of removed headings.
                        rBalCode(1) = "_B_" & Trim(Str((CashCode & ""))) & Space(1) & Trim(BalcodeTable.Rows(0).Item("Descr") & "")
                        rBalCode(2) = 0
                        Amount = Amount + rBalCode(2)
                        wDt.Rows.Add(rBalCode)
                        ' Records the heading's SrNo so it can be deleted if the group turns out
                        ' to hold a single account line.
                        GrpTotStartPos = rowCount

                    End If
                    ' Saving and reopening ordered by SrNo keeps wDt in display order. The reload
                    ' reuses the table name of the instance just released.
                    UpdateDataTableOpenConn(wDt)
                    If wDt IsNot Nothing Then
                        wDt.Clear()
                        wDt.Dispose()
                    End If
                    wDt = OpenDataTable("Select * from " & wDt.TableName & " Order By srno", wDt.TableName, False)
                    ' Subgroups of the current group are read in IndexId order, which sets their
                    ' order under the group heading.
                    StrSql = "Select Auto from BalancesheetSubgroupMst where groupid = " & drBalGroupCode("Code") & " Order By IndexId"

                    If CashTable IsNot Nothing Then
                        CashTable.Clear()
                        CashTable.Dispose()
                    End If
                    CashTable = OpenDataTable(StrSql, "BalancesheetSubgroupMst", False)

                    For Each drCashCode As DataRow In CashTable.Rows

                        ' TotGroupCount is reset for every subgroup. After the loop it therefore
                        ' reflects only the last subgroup processed.
                        subCount = 0
                        TotGroupCount = 0
                        bSubGroupFound = False

                        If BalcodeTable IsNot Nothing Then
                            BalcodeTable.Clear()
                            BalcodeTable.Dispose()
                        End If

                        ' Same existence test as for the group, limited to one subgroup and using
                        ' the same zero-balance filter.
                        StrSql = "select " & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0) from " & strTableName & " a where subgroupauto = " & drCashCode("Auto") & zerobalstr

                        BalcodeTable = OpenDataTable(StrSql, strTableName, False)
                        If BalcodeTable.Rows.Count > 0 Then
                            bSubGroupFound = True
                        ElseIf bInclExtensionCounter Then
                            If blnIsOnlineBranch Then
                                tglplTblName = "VBranchGLPL"
                            Else
                                tglplTblName = "BranchGLPL"
                            End If

                            If blnBalanceBeforePLInit Then
                                tglplTblName = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                If CheckTableExists(tglplTblName, False) = False Then
                                    If blnIsOnlineBranch Then
                                        tglplTblName = "VBranchGLPL"
                                    Else
                                        tglplTblName = "BranchGLPL"
                                    End If
                                End If
                            End If

                            If BalcodeTable IsNot Nothing Then
                                BalcodeTable.Clear()
                                BalcodeTable.Dispose()
                            End If
                            ' There is no SUM here, so one row comes back per matching branch
                            ' account. Only the first row's value decides whether the subgroup is
                            ' found.
                            StrSql = "select " & GetIsNullForSQL() & "(b.closingbalance,0) * -1 from " & tglplTblName & " b,branchmaster br, GLPL G2 where G2.AcNo = b.acno and b.branchcode=br.code and br.parentbranch=" & pBranchCode & " and G2.subgroupauto = " & drCashCode("Auto")
                            BalcodeTable = OpenDataTable(StrSql, tglplTblName, False)
                            If BalcodeTable.Rows.Count > 0 Then
                                If IsDBNull(BalcodeTable.Rows(0).Item(0)) = False Then
                                    bSubGroupFound = True
                                End If
                            End If

                        End If

                        If bSubGroupFound Then

                            If BalcodeTable IsNot Nothing Then
                                BalcodeTable.Clear()
                                BalcodeTable.Dispose()
                            End If

                            ' Loads the subgroup's code, description and Compressed flag. The
                            ' per-account rows below depend on them.
                            StrSql = "select auto,subgroupcode,descr,Compressed from BalanceSheetSubgroupMst where auto = " & drCashCode("Auto")
                            BalcodeTable = OpenDataTable(StrSql, strTableName, False)
                            With BalcodeTable
                                If BalcodeTable.Rows.Count > 0 Then
                                    ' The class-level blnCompressed compresses every subgroup.
                                    ' Otherwise a subgroup is compressed only when its Compressed
                                    ' column holds 1.
                                    If blnCompressed Then : vcompressed = True : Else : vcompressed = IIf(Val(BalcodeTable.Rows(0).Item("Compressed").ToString) = 1, True, False) : End If

                                    CashCode = .Rows(0).Item("subgroupcode")

                                    bDrBranchAdded = False

                                    ' Subgroup heading rows are written only in single-branch
                                    ' mode. In all-branches mode, account and branch rows follow
                                    ' the group heading directly.
                                    If bTrialBalForAllBranches = False Then
                                        rCash = wDt.NewRow
                                        rowCount = rowCount + 1
                                        rCash("Srno") = rowCount
                                        rCash(0) = CashCode
                                        ' Right(..., 3) keeps the last three characters of the
                                        ' subgroup code, so a code of 10203 is shown as 203 after
                                        ' a three-space indent.
                                        rCash(1) = "_B_" & Space(3) & Right(Trim(Str(CashCode & "")), 3) & Space(1) & Trim(.Rows(0).Item("Descr") & "")
                                        rCash(2) = 0
                                        subCount = subCount + rCash(2)
                                        Amount = Amount + rCash(2)
                                        wDt.Rows.Add(rCash)
                                        SubGrpStartPos = rowCount
                                        ' GroupCounter counts the subgroup headings written in
                                        ' this group. A value of 1 later triggers removal of the
                                        ' lone subgroup heading.
                                        GroupCounter = GroupCounter + 1
                                    End If

                                End If

                                ' Every account in the subgroup is read, ordered by acno. There is
                                ' no zero-balance filter here, because each row is filtered below.
                                ' Column 2 is rbal plus pclg, and rbal and pClg are also returned
                                ' separately.
                                BalcodeTable = OpenDataTable("select acno,name,(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0))," & _
                               GetIsNullForSQL() & "(rbal,0) as rbal," & GetIsNullForSQL() & "(pclg,0) as pClg " & _
                               "from " & strTableName & " where subgroupauto = " & .Rows(0)("Auto") & " order by acno", strTableName, False)
                                TotGroupCount = 0
                                For Each BalRowCode As DataRow In BalcodeTable.Rows

                                    bDrBranchAdded = False
                                    bDrBranchAddedfirst = False

                                    If bTrialBalForAllBranches = True Then

                                        'added for All branches in trial balance
                                        Dim SubTotalAllBranch As Decimal
                                        ' SubTotalAllBranch collects one account's balances across
                                        ' branches for its "- Total" row.
                                        SubTotalAllBranch = 0

                                        ' In all-branches mode, an account is processed when its
                                        ' combined balance is non-zero, when zero balances are
                                        ' requested, or whenever extension counters are included.
                                        ' TotGroupCount counts such accounts.
                                        If BalRowCode("rbal") + BalRowCode("pclg") <> 0 Or showZeroBalAc = 1 Or bInclExtensionCounter Then
                                            TotGroupCount = TotGroupCount + 1 'Branch added in branch glpl or not
                                            ' When the trial-balance date is the working date,
                                            ' current branch GL balances are used. Otherwise,
                                            ' balances are taken for that date.
                                            If CDate(vrTrialBalDate) = CDate(vrWorkingDate) Then
                                                If blnIsOnlineBranch Then
                                                    tglplTblName = "VBranchGLPL"
                                                Else
                                                    tglplTblName = "BranchGLPL"
                                                End If

                                                If blnBalanceBeforePLInit Then
                                                    tglplTblName = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                    If CheckTableExists(tglplTblName, False) = False Then
                                                        If blnIsOnlineBranch Then
                                                            tglplTblName = "VBranchGLPL"
                                                        Else
                                                            tglplTblName = "BranchGLPL"
                                                        End If
                                                    End If
                                                End If
                                                ' Returns one row per branch holding this account,
                                                ' with the columns named in pAllBrCondition.
                                                StrSql = "select bg.branchcode,br.name," & pAllBrCondition & " from " & tglplTblName & " bg,branchmaster br, Accounts a where A.acno=bg.acno and bg.branchcode=br.code" & " and bg.acno=" & BalRowCode("Acno")
                                                ' For bank nature 20 without extension counters,
                                                ' only branches with no parent branch (NULL counted
                                                ' as 0) are kept. For other natures with extension
                                                ' counters, only pBranchCode and its child branches
                                                ' are kept.
                                                If vBankNature = 20 Then
                                                    If bInclExtensionCounter = False Then
                                                        StrSql = StrSql & " and " & GetIsNullForSQL() & "(br.parentbranch,0) = 0 "
                                                    End If
                                                Else
                                                    If bInclExtensionCounter Then
                                                        StrSql = StrSql & " and ((br.code=" & pBranchCode & ") or ( br.parentbranch=" & pBranchCode & "))"
                                                    End If
                                                End If
                                                ' Applies the consolidation filter from
                                                ' shBrColsolidated. Branch 9999 is excluded in both
                                                ' filtered cases.
                                                If shBrColsolidated = 0 Then
                                                    StrSql = StrSql & " and br.code <> 9999 and br.code <= 5000 "
                                                ElseIf shBrColsolidated = 1 Then
                                                    StrSql = StrSql & " and br.code <> 9999 and br.code > 5000 "
                                                End If
                                                StrSql = StrSql & " order by bg.branchcode"
                                            Else
                                                ' For a past date, balances is joined on account,
                                                ' branch and trndate. pAllBrCondition is rewritten
                                                ' from bg. to bl. so its columns read the dated
                                                ' balances instead of the branch GL.
                                                StrSql = "select bg.branchcode,br.name," & pAllBrCondition.Replace("bg.", "bl.") & " from branchglpl bg,branchmaster br,balances bl, Accounts a where A.acno=bg.acno and bg.branchcode=br.code" & _
                                        " and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno=" & BalRowCode("Acno") & _
                                        " and bl.trndate='" & GetDateStringForSQL(CDate(vrTrialBalDate), False) & "'"

                                                ' If a year table for the trial-balance year exists,
                                                ' it replaces the dated query. Here pAllBrCondition
                                                ' is used unchanged, with bg. columns.
                                                If blnBalanceBeforePLInit Then
                                                    tglplTblName = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                    If CheckTableExists(tglplTblName, False) = True Then
                                                        StrSql = "select bg.branchcode,br.name," & pAllBrCondition & " from " & tglplTblName & " bg,branchmaster br, Accounts a where A.acno=bg.acno and bg.branchcode=br.code" & " and bg.acno=" & BalRowCode("Acno")
                                                    End If
                                                End If

                                                If vBankNature = 20 Then
                                                    If bInclExtensionCounter = False Then
                                                        StrSql = StrSql & " and " & GetIsNullForSQL() & "(br.parentbranch,0) = 0 "
                                                    End If
                                                Else
                                                    If bInclExtensionCounter Then
                                                        StrSql = StrSql & " and ((br.code=" & pBranchCode & ") or ( br.parentbranch=" & pBranchCode & "))"
                                                    End If
                                                End If
                                                If shBrColsolidated = 0 Then
                                                    StrSql = StrSql & " and br.code <> 9999 and br.code <= 5000 "
                                                ElseIf shBrColsolidated = 1 Then
                                                    StrSql = StrSql & " and br.code <> 9999 and br.code > 5000 "
                                                End If
                                                StrSql = StrSql & " order by bg.branchcode"

                                            End If

                                            ' tglplTblName is only the table name given to
                                            ' OpenDataTable here. When no earlier path has set it,
                                            ' the default branch GL name is used.
                                            If Trim(tglplTblName & "") = "" Then
                                                If blnIsOnlineBranch Then
                                                    tglplTblName = "Vbranchglpl"
                                                Else
                                                    tglplTblName = "branchglpl"
                                                End If
                                            End If
                                            If rTempGlpl IsNot Nothing Then
                                                rTempGlpl.Clear()
                                                rTempGlpl.Dispose()
                                            End If
                                            ' rTempGlpl holds this account's per-branch rows. The
                                            ' previous account's result is released first.
                                            rTempGlpl = OpenDataTable(StrSql, tglplTblName, False)


                                            ' Without extension counters every qualifying account
                                            ' gets rows. With them, only accounts whose rbal is
                                            ' non-zero do, and pclg is not considered.
                                            If Not bInclExtensionCounter Or (bInclExtensionCounter And BalRowCode("rbal") <> 0) Then
                                                bDrBranchAdded = True  'Named AddedFirst
                                                bDrBranchAddedfirst = True  'Need Only for amount total addition only
                                                ' The account number minus this constant becomes the
                                                ' Acno of the account's rows. Its heading, branch
                                                ' and total rows are then told apart only by their
                                                ' SrNo.
                                                CashCode = BalRowCode("Acno") - 9999001000000.0

                                                ' The account heading row carries only the name and
                                                ' no amount. rowCount still rises when the row is
                                                ' suppressed by compression.
                                                rowCount = rowCount + 1
                                                If vcompressed = False Then
                                                    rBranchCode = wDt.NewRow
                                                    rBranchCode("Srno") = rowCount
                                                    rBranchCode(0) = CashCode
                                                    rBranchCode(1) = Space(4) & Trim(BalRowCode("Name") & "")
                                                    wDt.Rows.Add(rBranchCode)
                                                End If

                                                For Each BrBalRowCode As DataRow In rTempGlpl.Rows
                                                    ' Branch rows with a zero rbal are skipped unless
                                                    ' zero balances are requested.
                                                    If BrBalRowCode("rbal") <> 0 Or showZeroBalAc = 1 Then

                                                        ' branch row addition
                                                        If bInclExtensionCounter = True Then
                                                            If bDrBranchAdded = False Then
                                                                CashCode = BalRowCode("Acno") - 9999001000000.0
                                                                rowCount = rowCount + 1
                                                                If vcompressed = False Then
                                                                    rBranchCode = wDt.NewRow
                                                                    rBranchCode("Srno") = rowCount
                                                                    rBranchCode(0) = CashCode
                                                                    rBranchCode(1) = Space(4) & Trim(rBranchCode("Name") & "")
                                                                    wDt.Rows.Add(rBranchCode)
                                                                End If
                                                                bDrBranchAdded = True
                                                                bDrBranchAddedfirst = True
                                                            End If
                                                        End If
                                                        ' Each branch line is indented seven spaces and
                                                        ' shows branch code, a dash and branch name. Its
                                                        ' amount is rbal with the sign flipped, so an rbal
                                                        ' of -500 shows as 500.
                                                        rowCount = rowCount + 1
                                                        If vcompressed = False Then
                                                            rBranchCode = wDt.NewRow
                                                            rBranchCode("Srno") = rowCount
                                                            rBranchCode(0) = CashCode
                                                            rBranchCode(1) = Space(7) & BrBalRowCode("BranchCode") & "-" & BrBalRowCode("Name")
                                                            rBranchCode(2) = BrBalRowCode("rbal") * (-1)
                                                            wDt.Rows.Add(rBranchCode)
                                                        End If
                                                        ' The flipped branch amount is added to the subgroup
                                                        ' total, the group total and this account's total
                                                        ' alike.
                                                        subCount = subCount + BrBalRowCode("rbal") * (-1)
                                                        Amount = Amount + BrBalRowCode("rbal") * (-1)
                                                        SubTotalAllBranch = SubTotalAllBranch + (BrBalRowCode("rbal") * (-1))
                                                    End If
                                                Next BrBalRowCode

                                                ' Writes the account's "- Total" line with LineType
                                                ' 1 and the per-branch sum in SubTotal. Its Amount
                                                ' column is left unset.
                                                If bInclExtensionCounter = False Or (bInclExtensionCounter = True And bDrBranchAddedfirst = True) Then

                                                    rowCount = rowCount + 1 'Total row to add
                                                    CashCode = BalRowCode("Acno") - 9999001000000.0
                                                    If vcompressed = False Then
                                                        rBranchCode = wDt.NewRow
                                                        rBranchCode("Srno") = rowCount
                                                        rBranchCode(0) = CashCode
                                                        ' Right(..., 2) keeps the last two characters of the
                                                        ' derived account key ahead of the account name.
                                                        rBranchCode(1) = Space(4) & Right(Trim(Str(CashCode & "")), 2) & Space(1) & Trim(BalRowCode("Name") & "") & " - Total"
                                                        rBranchCode("LineType") = 1
                                                        rBranchCode("SubTotal") = SubTotalAllBranch
                                                        wDt.Rows.Add(rBranchCode)

                                                    End If
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' In single-branch mode, each account gets one line with
                                        ' rbal plus pclg, skipping zero balances unless they are
                                        ' requested.
                                        If BalRowCode("rbal") + BalRowCode("pclg") <> 0 Or showZeroBalAc = 1 Then
                                            CashCode = BalRowCode("Acno") - 9999001000000.0

                                            rowCount = rowCount + 1
                                            If vcompressed = False Then
                                                rBranchCode = wDt.NewRow
                                                rBranchCode("Srno") = rowCount
                                                rBranchCode(0) = CashCode
                                                ' The single-branch account line is indented five
                                                ' spaces and shows the last two characters of the
                                                ' key and the account name.
                                                rBranchCode(1) = Space(5) & Right(Trim(Str(CashCode & "")), 2) & Space(1) & Trim(BalRowCode("Name") & "")
                                                rBranchCode(2) = BalRowCode("rbal") + BalRowCode("pclg")
                                                wDt.Rows.Add(rBranchCode)
                                                ' iTotalLine and totCount move only when the line is
                                                ' actually written, so compressed subgroups never
                                                ' trigger the single-line collapse.
                                                iTotalLine = iTotalLine + 1
                                                totCount = rowCount
                                            End If

                                            ' Compressed subgroups still add to the subgroup and
                                            ' group totals even though their lines are not
                                            ' written.
                                            subCount = subCount + (BalRowCode("rbal") + BalRowCode("pclg"))
                                            Amount = Amount + (BalRowCode("rbal") + BalRowCode("pclg"))
                                        End If
                                    End If
                                Next BalRowCode

                                ' Saved and reopened so the last row in SrNo order is the
                                ' subgroup's final line.
                                UpdateDataTableOpenConn(wDt)
                                If wDt IsNot Nothing Then
                                    wDt.Clear()
                                    wDt.Dispose()
                                End If
                                wDt = OpenDataTable("Select * from " & wDt.TableName & " Order By srno", wDt.TableName, False)
                                ' If the last line's Amount equals the subgroup total, it is
                                ' blanked so the figure appears once, in SubTotal. For example, a
                                ' subgroup with one account of 1200 ends with Amount 0 and
                                ' SubTotal 1200.
                                If Val(wDt.Rows(wDt.Rows.Count - 1)("Amount") & "") = subCount Then
                                    wDt.Rows(wDt.Rows.Count - 1)("Amount") = 0
                                End If

                                'Total Line for each cashcode

                                If bTrialBalForAllBranches And TotGroupCount > 1 Then
                                    rBalCode = wDt.NewRow
                                    rowCount = rowCount + 1
                                    rBalCode("Srno") = rowCount
                                    CashCode = CashCode
                                    rBalCode(0) = CashCode ' Group Code
                                    rBalCode(1) = " " ' textcode group name (blank)
                                    rBalCode(2) = 0 'subtotal for
                                    rBalCode("SubTotal") = subCount ' textcode total
                                    If vcompressed = True Then
                                        rBalCode("LineType") = 3
                                    Else
                                        rBalCode("LineType") = 1
                                    End If
                                    wDt.Rows.Add(rBalCode)

                                    UpdateDataTableOpenConn(wDt)
                                    If wDt IsNot Nothing Then
                                        wDt.Clear()
                                        wDt.Dispose()
                                    End If
                                    wDt = OpenDataTable("Select * from " & wDt.TableName & " Order By srno", wDt.TableName, False)
                                Else
                                    ' The subgroup total goes onto the last row in SrNo order.
                                    ' That row may already have its Amount blanked by the equality
                                    ' check above.
                                    wDt.Rows(wDt.Rows.Count - 1)("SubTotal") = subCount ' textcode total
                                    If vcompressed = True Then
                                        wDt.Rows(wDt.Rows.Count - 1)("LineType") = 3
                                    Else
                                        wDt.Rows(wDt.Rows.Count - 1)("LineType") = 1
                                    End If
                                    UpdateDataTableOpenConn(wDt)
                                    If wDt IsNot Nothing Then
                                        wDt.Clear()
                                        wDt.Dispose()
                                    End If
                                    wDt = OpenDataTable("Select * from " & wDt.TableName & " Order By srno", wDt.TableName, False)
                                End If

                                ' subCount is cleared so the next subgroup's total starts from
                                ' zero.
                                subCount = 0
                            End With

                        End If

                    Next

                    ' After all subgroups are done, wDt is saved and reopened so the whole group
                    ' can be inspected in SrNo order.
                    UpdateDataTableOpenConn(wDt)
                    If wDt IsNot Nothing Then
                        wDt.Clear()
                        wDt.Dispose()
                    End If
                    wDt = OpenDataTable("Select * from " & wDt.TableName & " Order By srno", wDt.TableName, False)

                    If wDt.Rows.Count > 0 Then

                        ' When a separate subtotal row was added, the row whose SrNo equals
                        ' rowCount, which is the latest row written, is searched for. Otherwise
                        ' the last row in SrNo order is used.
                        If bTrialBalForAllBranches And TotGroupCount > 1 Then
                            For dblRowPos = 0 To wDt.Rows.Count - 1
                                If wDt.Rows(dblRowPos)("SrNo") = rowCount Then
                                    Exit For
                                End If
                            Next
                        Else
                            dblRowPos = wDt.Rows.Count - 1
                        End If

                        ' The group total goes into MainTotal. LineType 2 marks the row as the
                        ' group total and replaces the 1 or 3 set for the subgroup.
                        wDt.Rows(dblRowPos)("MainTotal") = Amount
                        wDt.Rows(dblRowPos)("LineType") = 2
                        UpdateDataTableOpenConn(wDt)

                    End If

                    ' Amount is reset so the next group's total starts from zero.
                    Amount = 0

                    ' The collapse rules below apply only in single-branch, uncompressed mode, and
                    ' not for bank nature 11.
                    If blnCompressed = False AndAlso bTrialBalForAllBranches = False Then

                        If (iTotalLine = 1 Or GroupCounter = 1) AndAlso vBankNature <> 11 Then

                            ' A group with exactly one account line loses its subgroup and group
                            ' headings, and that line is promoted to a heading. For example, one
                            ' group, one subgroup and one account go from three rows to one.
                            If iTotalLine = 1 Then

                                If SubGrpStartPos >= 0 Then 'totcode
                                    ' Rows are looked up by SrNo rather than by position because
                                    ' earlier deletions shift positions. DataRow.Delete marks the
                                    ' row Deleted within wDt.
                                    Dim csrowsToDelete As DataRow() = wDt.Select("SrNo=" & SubGrpStartPos)
                                    If csrowsToDelete.Length = 1 Then
                                        csrowsToDelete(0).Delete()
                                    End If
                                End If

                                If GrpTotStartPos >= 0 Then 'balcode
                                    Dim csrowsToDelete As DataRow() = wDt.Select("SrNo=" & GrpTotStartPos)
                                    If csrowsToDelete.Length = 1 Then
                                        csrowsToDelete(0).Delete()
                                    End If
                                End If

                                ' The surviving account line has its leading spaces trimmed and
                                ' gets the _B_ prefix, so it is shown like the group heading it
                                ' replaces.
                                If totCount >= 0 Then ' textcode
                                    Dim csrowsToDelete As DataRow() = wDt.Select("SrNo=" & totCount)
                                    If csrowsToDelete.Length = 1 Then
                                        csrowsToDelete(0)(1) = LTrim(csrowsToDelete(0)(1).ToString & "") ' removing blank space
                                        csrowsToDelete(0)(1) = "_B_" & csrowsToDelete(0)(1).ToString ' changes to balcode 
                                    End If
                                End If

                                UpdateDataTableOpenConn(wDt)


                            ElseIf GroupCounter = 1 Then

                                If SubGrpStartPos >= 0 Then
                                    Dim csrowsToDelete As DataRow() = wDt.Select("SrNo=" & SubGrpStartPos)
                                    If csrowsToDelete.Length = 1 Then
                                        csrowsToDelete(0).Delete()
                                    End If
                                End If

                                UpdateDataTableOpenConn(wDt)

                            End If

                        End If

                    End If

                End If
            Next drBalGroupCode

        Catch excp As Exception
            ' Any failure is rethrown through LANVOVEXError with this method's name and the module
            ' name.
            Throw LANVOVEXError(excp, "CreateAssetSideNew", gModuleName, True)
        Finally
            ' Each DataTable still held is cleared, disposed and set to Nothing whether the build
            ' succeeded or failed.
            If BalcodeTable IsNot Nothing Then
                BalcodeTable.Clear()
                BalcodeTable.Dispose()
                BalcodeTable = Nothing
            End If

            If rTempGlpl IsNot Nothing Then
                rTempGlpl.Clear()
                rTempGlpl.Dispose()
                rTempGlpl = Nothing
            End If
            If wDt IsNot Nothing Then
                wDt.Clear()
                wDt.Dispose()
                wDt = Nothing
            End If

            If tempGroup IsNot Nothing Then
                tempGroup.Clear()
                tempGroup.Dispose()
                tempGroup = Nothing
            End If

            If CashTable IsNot Nothing Then
                CashTable.Clear()
                CashTable.Dispose()
                CashTable = Nothing
            End If
        End Try
    End Sub

End Class
