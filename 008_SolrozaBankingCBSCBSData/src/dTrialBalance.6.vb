' Builds the liability rows of a trial balance or balance sheet in the report table named by
' strMainTable. It reads liability groups, their subgroups and the accounts under each, in IndexId
' and account-number order. For each group with something to show it adds a group heading, then
' for each subgroup a heading, account lines (or, in all-branches mode, one line per branch plus
' an account total) and a subgroup total, and puts the group total on the group's last row. Row
' order comes from the shared lngSrNo counter, which keeps rising across groups, so rows stay in
' order each time the table is reloaded by srno. After each stage the rows are saved with
' UpdateDataTableOpenConn and the table is reopened, so later steps that address the last row or a
' saved Srno see the stored data.
Imports System.Data.OracleClient
Imports ICBSEnums.GlobalEnumerations
Imports Functions.BaseFunctions
Imports System.Transactions
Imports System.Configuration

Partial Public Class dTrialBalance
    Inherits DataCommon

    ''' <summary>
    ''' pBranchCode is the parent branch used for extension-counter lookups. pAllBrCondition is the
    ''' column list selected for each branch line; it must yield a column named rbal, because branch
    ''' rows are read by that name. showZeroBalAc = 1 keeps zero-balance accounts. shBrColsolidated
    ''' = 0 limits branch lines to codes up to 5000, 1 limits them to codes above 5000 (both drop
    ''' 9999), and any other value, including the default 2, applies no code filter.
    ''' </summary>
    Private Sub CreateLiabilitySideNew(Optional ByVal pBranchCode As Long = 0, Optional ByVal pAllBrCondition As String = "", Optional ByVal showZeroBalAc As Int16 = 0, Optional ByVal shBrColsolidated As Int16 = 2)
        ' rsTemp1 is reused for the existence checks, the description lookups and the account
        ' list. rsTemp2 holds the branch lines of one account, and rsBalSheet is the report table,
        ' reopened after each save.
        Dim rsSubGroup As DataTable, rsTemp As DataTable, rsBalSheet As DataTable, rsTemp1 As DataTable, rsTemp2 As DataTable
        Dim ds As DataRow, drSel() As DataRow, strExclBrcodes As String
        Dim drGroup As DataRow, ds1 As DataRow, ds2 As DataRow, ds3 As DataRow

        ' blnIsCompressed is decided once per subgroup. blnAcExistsForBranches and blnAddAcLine
        ' are reset for each account in all-branches mode.
        Dim blnSubgroupExists As Boolean, blnAcExists As Boolean, blnAcExistsForBranches As Boolean, blnIsCompressed As Boolean, blnAddAcLine As Boolean
        Dim strQuery As String, strBranchGLPLName As String = "", strTempAcno As Object, strSubGroupQuery As Object
        Dim decAcTotal As Decimal
        ' lngcntr sums the current subgroup and lngSubTotal sums the current group. Both are
        ' Object, so each addition is resolved at run time.
        Dim lngcntr As Object, lngSubTotal As Object
        Dim intCntr As Integer, intAcCntr As Integer, dcntr As Double
        ' These hold the Srno of the group heading, the subgroup heading and the last account
        ' line, so the rows can be found again after reloads; -1 means the row was not added.
        ' iBranchSrNo counts the accounts that passed the filter in the current subgroup in
        ' all-branches mode.
        Dim iSubHeadingSrno As Integer, iGroupHeadingSrno As Integer, iBranchAcsSrno As Integer, iBranchSrNo As Integer
        Dim blnBankCons As Boolean
        Try

            ' When OnlineTB is "1", VBranchGLPL replaces BranchGLPL wherever a default branch GL
            ' table is picked below.
            If ConfigurationManager.AppSettings.Get("OnlineTB") = "1" Then
                blnBankCons = True
            End If

            'Open Balance Sheet here

            rsBalSheet = OpenDataTable("Select * from " & Me.strMainTable & " order by srno", Me.strMainTable, False)

            'Now Open Balance Sheet Groups here
            rsTemp = OpenDataTable("select code from BalanceSheetGroupMst where BalancesheetType = " & BalanceSheetEnum.Liability & " Order By IndexId", "BalanceSheetGroupMst", False)
            ' Each pass handles one liability group. The counters are reset here so totals and
            ' heading pruning cover this group only.
            For Each drGroup In rsTemp.Rows
                intAcCntr = 0
                intCntr = 0
                iGroupHeadingSrno = -1
                iSubHeadingSrno = -1
                iBranchAcsSrno = -1
                ' strTempAcno starts as the group code for the heading text. It is later
                ' overwritten with subgroup codes and derived account codes.
                strTempAcno = drGroup(0)

                lngSubTotal = 0
                iBranchSrNo = 0
                blnSubgroupExists = False
                ' The previous group's lookup table is released before the check is repeated for
                ' this group.
                If rsTemp1 IsNot Nothing Then
                    rsTemp1.Clear()
                    rsTemp1.Dispose()
                End If

                'Check if there are any accounts to be displayed
                strQuery = ""
                ' Unless zero balances are requested, the checks count only accounts whose rbal
                ' plus pclg, with nulls taken as 0, is nonzero. strQuery is reused by the subgroup
                ' checks.
                If showZeroBalAc <> 1 Then
                    strQuery = " and (" & GetIsNullForSQL() & "(a.rbal,0)+ " & GetIsNullForSQL() & "(a.pclg,0)) <> 0 "
                End If

                ' The group counts as present if any account in its subgroups passes the balance
                ' filter. For example, an account with rbal 0 and pclg 0 is ignored when
                ' showZeroBalAc is 0 and counted when it is 1.
                rsTemp1 = OpenDataTable("select " & GetIsNullForSQL() & "(a.rbal,0)+" & GetIsNullForSQL() & "(a.pclg,0) from " & strTableName & " a, BalanceSheetSubGroupMst b where a.subgroupauto = b.auto and b.groupid = " & drGroup(0) & strQuery, strTableName, False)
                If rsTemp1.Rows.Count > 0 Then
                    blnSubgroupExists = True
                Else
                    ' With no direct accounts, extension-counter setups still show the group when
                    ' branches whose parent is pBranchCode hold balances in the branch GL table.
                    If bInclExtensionCounter = True Then
                        If blnBankCons Then
                            strBranchGLPLName = "VBranchGLPL"
                        Else
                            strBranchGLPLName = "BranchGLPL"
                        End If
                        ' When blnBalanceBeforePLInit is set, the name becomes BranchGLPL followed
                        ' by the four-digit year of vrTrialBalDate. If no such table exists, the
                        ' default name is kept.
                        If blnBalanceBeforePLInit Then
                            strBranchGLPLName = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                            If CheckTableExists(strBranchGLPLName, False) = False Then
                                If blnBankCons Then
                                    strBranchGLPLName = "VBranchGLPL"
                                Else
                                    strBranchGLPLName = "BranchGLPL"
                                End If
                            End If
                        End If
                        If rsTemp1 IsNot Nothing Then
                            rsTemp1.Clear()
                            rsTemp1.Dispose()
                        End If
                        ' Closing balances are negated and then summed. A SUM over no rows still
                        ' returns one row holding NULL, so the IsDBNull test below, not the row
                        ' count, decides whether anything was found.
                        rsTemp1 = OpenDataTable("select sum(" & GetIsNullForSQL() & "(b.closingbalance,0) * -1) from " & strBranchGLPLName & " b,branchmaster br, BalanceSheetSubGroupMst bsg, GLPL G2 where G2.AcNo = b.acno and G2.subgroupauto = bsg.auto and b.branchcode=br.code and br.parentbranch=" & pBranchCode & " and bsg.groupid = " & drGroup(0), strBranchGLPLName, False)
                        If rsTemp1.Rows.Count > 0 Then
                            If Not IsDBNull(rsTemp1.Rows(0)(0)) Then
                                blnSubgroupExists = True
                            End If
                        End If
                    End If
                End If
                ' The heading is added only after the checks pass, so groups with nothing to show
                ' leave no rows behind.
                If blnSubgroupExists = True Then
                    If rsTemp1 IsNot Nothing Then
                        rsTemp1.Clear()
                        rsTemp1.Dispose()
                    End If
                    ' If the code no longer matches a group row, no heading is added and
                    ' iGroupHeadingSrno stays -1, which the pruning step treats as "no heading to
                    ' delete".
                    rsTemp1 = OpenDataTable("select code,descr from BalanceSheetGroupMst where code = " & drGroup(0), "BalanceSheetGroupMst", False)
                    If rsTemp1.Rows.Count > 0 Then
                        'add data for group heading
                        ds = rsBalSheet.NewRow
                        lngSrNo += 1
                        ds("Srno") = lngSrNo
                        ds("Flag") = "AAAA"
                        ds(0) = drGroup("Code")
                        ' Heading text is "_B_", the group code, a space and the description. Str
                        ' adds a leading space for positive numbers, which Trim removes. The
                        ' amount is 0, so adding it to lngSubTotal leaves the total unchanged.
                        ds(1) = "_B_" & Trim(Str(strTempAcno & "")) & Space(1) & Trim(rsTemp1.Rows(0)("Descr") & "")
                        ds(2) = 0
                        lngSubTotal += ds(2)
                        rsBalSheet.Rows.Add(ds)
                        iGroupHeadingSrno = lngSrNo
                    End If
                    ' Save the heading, then reload the table by srno under the same table name.
                    ' Later steps read the stored rows.
                    UpdateDataTableOpenConn(rsBalSheet)

                    If rsBalSheet IsNot Nothing Then
                        rsBalSheet.Clear()
                        rsBalSheet.Dispose()
                    End If
                    'Open Balance Sheet here
                    rsBalSheet = OpenDataTable("Select * from " & rsBalSheet.TableName & " Order By srno", rsBalSheet.TableName, False)

                    'Open SubgroupTable
                    strSubGroupQuery = "Select Auto from BalancesheetSubgroupMst where groupid = " & drGroup("Code") & " Order By IndexId"
                    ' The previous group's subgroup list is released before this group's subgroups
                    ' are read in IndexId order.
                    If rsSubGroup IsNot Nothing Then
                        rsSubGroup.Clear()
                        rsSubGroup.Dispose()
                    End If
                    rsSubGroup = OpenDataTable(strSubGroupQuery, "BalancesheetSubgroupMst", False)

                    ' Each subgroup is checked for accounts on its own. Subgroups with nothing to
                    ' show add no heading and no total.
                    For Each ds1 In rsSubGroup.Rows
                        'Check if there are any accounts under this Subgroup
                        lngcntr = 0
                        iBranchSrNo = 0
                        blnAcExists = False
                        If rsTemp1 IsNot Nothing Then
                            rsTemp1.Clear()
                            rsTemp1.Dispose()
                        End If
                        ' This is the same balance test as for the group, limited to one subgroup
                        ' through subgroupauto.
                        rsTemp1 = OpenDataTable("select " & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0) from " & strTableName & " a where subgroupauto = " & ds1("Auto") & strQuery, strTableName, False)
                        If rsTemp1.Rows.Count > 0 Then
                            blnAcExists = True
                        Else
                            If bInclExtensionCounter = True Then
                                If blnBankCons Then
                                    strBranchGLPLName = "VBranchGLPL"
                                Else
                                    strBranchGLPLName = "BranchGLPL"
                                End If
                                If blnBalanceBeforePLInit Then
                                    strBranchGLPLName = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                    If CheckTableExists(strBranchGLPLName, False) = False Then
                                        If blnBankCons Then
                                            strBranchGLPLName = "VBranchGLPL"
                                        Else
                                            strBranchGLPLName = "BranchGLPL"
                                        End If
                                    End If
                                End If
                                If rsTemp1 IsNot Nothing Then
                                    rsTemp1.Clear()
                                    rsTemp1.Dispose()
                                End If
                                ' This branch fallback for one subgroup does not sum the rows, so
                                ' only the first row is tested for a non-null value.
                                rsTemp1 = OpenDataTable("select " & GetIsNullForSQL() & "(b.closingbalance,0) * -1 from " & strBranchGLPLName & " b,branchmaster br, GLPL G2 where G2.AcNo = b.acno and b.branchcode=br.code and br.parentbranch=" & pBranchCode & " and G2.subgroupauto = " & ds1("Auto"), strBranchGLPLName, False)
                                If rsTemp1.Rows.Count > 0 Then
                                    If Not IsDBNull(rsTemp1.Rows(0)(0)) Then
                                        blnAcExists = True
                                    End If
                                End If
                            End If
                        End If


                        ' Only subgroups that passed a check get a heading, lines and a total.
                        If blnAcExists = True Then
                            'create query to make blnIsCompressed true / false
                            If rsTemp1 IsNot Nothing Then
                                rsTemp1.Clear()
                                rsTemp1.Dispose()
                            End If
                            ' Reads the subgroup's code, description and Compressed flag.
                            rsTemp1 = OpenDataTable("select auto,subgroupcode,descr,Compressed from balancesheetsubgroupmst where auto = " & ds1("Auto"), Me.strTableName, False)
                            With rsTemp1
                                If rsTemp1.Rows.Count > 0 Then
                                    ' A compressed subgroup shows only its total. blnCompressed
                                    ' forces this for every subgroup; otherwise the subgroup's
                                    ' Compressed column must be 1. Account and branch rows are
                                    ' then skipped, but their amounts still enter the totals.
                                    If blnCompressed = True Then
                                        blnIsCompressed = True
                                    Else
                                        blnIsCompressed = IIf(Val(rsTemp1.Rows(0)("Compressed").ToString) = 1, True, False)
                                    End If
                                    ' From here strTempAcno holds the subgroup code, which the
                                    ' heading row uses as its code.
                                    strTempAcno = .Rows(0)("subgroupcode")

                                    blnAcExistsForBranches = False
                                    ' In all-branches mode no subgroup heading is written.
                                    ' Otherwise the heading is three spaces, the last three
                                    ' characters of the subgroup code and the description; for
                                    ' example, code 20104 shows "104".
                                    If bTrialBalForAllBranches Then
                                        'Do not add blank lines in query for ALL BRANCHES
                                    Else
                                        'add data for subgroup heading
                                        ds = rsBalSheet.NewRow
                                        lngSrNo += 1
                                        ds("Srno") = lngSrNo
                                        ds("Flag") = "AAAA"
                                        ds(0) = strTempAcno
                                        ds(1) = "_B_" & Space(3) & Right(Trim(Str(strTempAcno & "")), 3) & Space(1) & Trim(.Rows(0)("Descr") & "")
                                        ds(2) = 0
                                        lngcntr += ds(2)
                                        lngSubTotal += ds(2)
                                        rsBalSheet.Rows.Add(ds)
                                        iSubHeadingSrno = lngSrNo
                                        ' intCntr counts the subgroup headings in this group, for
                                        ' the pruning step.
                                        intCntr += 1
                                    End If
                                End If

                                'Now open Accounts in a recordset
                                rsTemp1 = OpenDataTable("select acno,name,(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0))," & GetIsNullForSQL() & "(rbal,0) as rbal," & GetIsNullForSQL() & "(pclg,0) as pClg,BranchCode from " & Me.strTableName & " where subgroupauto = " & .Rows(0)("Auto") & " order by acno", Me.strTableName, False)
                                ' The account list just read has no balance filter, so each
                                ' account is tested below. The per-subgroup account count restarts
                                ' here.
                                iBranchSrNo = 0
                                For Each ds2 In rsTemp1.Rows

                                    blnAcExistsForBranches = False
                                    blnAddAcLine = False
                                    ' In all-branches mode each account is split into one line per
                                    ' branch, followed by an account total line. Accounts with
                                    ' zero balance are still examined when extension counters are
                                    ' included, because a branch may hold a balance.
                                    If bTrialBalForAllBranches Then
                                        'Not checking whether ac lne has to be added for Group lne

                                        decAcTotal = 0
                                        If (ds2("rbal") + ds2("pclg") <> 0 Or showZeroBalAc = 1 Or bInclExtensionCounter = True) Then
                                            iBranchSrNo += 1

                                            ' On the working date, balances come from the current
                                            ' branch GL table. For other dates they come from the
                                            ' balances row for vrTrialBalDate, unless a
                                            ' year-suffixed table exists.
                                            If (CDate(vrTrialBalDate) = CDate(vrWorkingDate)) Then
                                                If blnBankCons Then
                                                    strBranchGLPLName = "VBranchGLPL"
                                                Else
                                                    strBranchGLPLName = "BranchGLPL"
                                                End If
                                                If blnBalanceBeforePLInit Then
                                                    strBranchGLPLName = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                    If CheckTableExists(strBranchGLPLName, False) = False Then
                                                        If blnBankCons Then
                                                            strBranchGLPLName = "VBranchGLPL"
                                                        Else
                                                            strBranchGLPLName = "BranchGLPL"
                                                        End If
                                                    End If
                                                End If
                                                ' Lists this account's branches: branch code, branch
                                                ' name and the pAllBrCondition columns, joined to
                                                ' branchmaster and Accounts.
                                                strExclBrcodes = "select bg.branchcode,br.name," & pAllBrCondition & " from " & strBranchGLPLName & " bg,branchmaster br, Accounts a where A.acno=bg.acno and bg.branchcode=br.code" & " and bg.acno=" & ds2("Acno")
                                                ' Branch banking without extension counters lists
                                                ' only top-level branches (parentbranch null or 0).
                                                ' Other bank natures with extension counters list
                                                ' pBranchCode and the branches whose parent it is.
                                                If vBankNature = BankNatureEnum.enmBankNature_BranchBanking Then
                                                    If bInclExtensionCounter = True Then
                                                    Else
                                                        strExclBrcodes = strExclBrcodes & " and " & GetIsNullForSQL() & "(br.parentbranch,0) = 0 "
                                                    End If
                                                Else
                                                    If bInclExtensionCounter = True Then
                                                        'MultiLocation/other extn counter account details will be shown for their login location 
                                                        'in partner branch which can be seen thro their login only
                                                        strExclBrcodes = strExclBrcodes & " and ((br.code=" & pBranchCode & ") or ( br.parentbranch=" & pBranchCode & "))"
                                                    End If
                                                End If
                                                ' Narrows the list by branch code. For example, with
                                                ' 0 branch 4200 is kept and 6100 dropped; with 1 it
                                                ' is the reverse; 9999 is dropped in both cases.
                                                If shBrColsolidated = 0 Then
                                                    strExclBrcodes = strExclBrcodes & " and br.code <> 9999 and br.code <= 5000 "
                                                ElseIf shBrColsolidated = 1 Then
                                                    strExclBrcodes = strExclBrcodes & " and br.code <> 9999 and br.code > 5000 "
                                                End If
                                                strExclBrcodes = strExclBrcodes & " order by bg.branchcode"
                                            Else

                                                ' For a past date, the pAllBrCondition columns are
                                                ' redirected from bg. to bl., so the amounts come
                                                ' from the balances row dated vrTrialBalDate instead
                                                ' of the GL row.
                                                strExclBrcodes = "select bg.branchcode,br.name," & pAllBrCondition.Replace("bg.", "bl.") & " from branchglpl bg,branchmaster br,balances bl, Accounts a where A.acno=bg.acno and bg.branchcode=br.code" & " and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno=" & ds2("Acno") & " and bl.trndate='" & GetDateStringForSQL(CDate(vrTrialBalDate), False) & "'"

                                                ' If the year-suffixed table exists, the query is
                                                ' rebuilt against it, which drops the balances join
                                                ' and the date filter.
                                                If blnBalanceBeforePLInit Then
                                                    strBranchGLPLName = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                    If CheckTableExists(strBranchGLPLName, False) Then
                                                        strExclBrcodes = "select bg.branchcode,br.name," & pAllBrCondition & " from " & strBranchGLPLName & " bg,branchmaster br, Accounts a where A.acno=bg.acno and bg.branchcode=br.code" & " and bg.acno=" & ds2("Acno")
                                                    End If
                                                End If

                                                ' The same branch scope and code filters apply as in
                                                ' the working-date path.
                                                If vBankNature = BankNatureEnum.enmBankNature_BranchBanking Then
                                                    If bInclExtensionCounter = True Then
                                                    Else
                                                        strExclBrcodes = strExclBrcodes & " and " & GetIsNullForSQL() & "(br.parentbranch,0) = 0 "
                                                    End If
                                                Else
                                                    If bInclExtensionCounter = True Then
                                                        'MultiLocation/other extn counter account details will be shown for their login location 
                                                        'in partner branch which can be seen thro their login only
                                                        strExclBrcodes = strExclBrcodes & " and ((br.code=" & pBranchCode & ") or ( br.parentbranch=" & pBranchCode & "))"
                                                    End If
                                                End If
                                                If shBrColsolidated = 0 Then
                                                    strExclBrcodes = strExclBrcodes & " and br.code <> 9999 and br.code <= 5000 "
                                                ElseIf shBrColsolidated = 1 Then
                                                    strExclBrcodes = strExclBrcodes & " and br.code <> 9999 and br.code > 5000 "
                                                End If
                                                strExclBrcodes = strExclBrcodes & " order by bg.branchcode"
                                            End If


                                            ' strBranchGLPLName only names the DataTable. In the
                                            ' past-date path without a year table it can still be
                                            ' empty from initialisation, so a default name is
                                            ' supplied.
                                            If Trim(strBranchGLPLName & "") = "" Then
                                                If blnBankCons Then
                                                    strBranchGLPLName = "Vbranchglpl"
                                                Else
                                                    strBranchGLPLName = "branchglpl"
                                                End If
                                            End If

                                            If rsTemp2 IsNot Nothing Then
                                                rsTemp2.Clear()
                                                rsTemp2.Dispose()
                                            End If
                                            ' One row per qualifying branch, in branch-code order.
                                            rsTemp2 = OpenDataTable(strExclBrcodes, strBranchGLPLName, False)

                                            ' Without extension counters, every account that
                                            ' reaches here gets lines. With them, only accounts
                                            ' whose own rbal is nonzero do.
                                            If bInclExtensionCounter = False Or (bInclExtensionCounter = True And ds2("rbal") <> 0) Then
                                                blnAcExistsForBranches = True
                                                blnAddAcLine = True
                                                ' The derived code is the account number minus
                                                ' 9999001000000; for example, acno 9999001000215
                                                ' gives 215.
                                                strTempAcno = ds2("Acno") - 9999001000000.0#

                                                ' lngSrNo advances even when a compressed subgroup
                                                ' writes no row, so Srno values can have gaps.
                                                lngSrNo += 1
                                                If blnIsCompressed = False Then
                                                    ds = rsBalSheet.NewRow
                                                    ds("Srno") = lngSrNo
                                                    ds("Flag") = "AAAA"
                                                    ds(0) = strTempAcno

                                                    ds(1) = Space(4) & Trim(ds2("Name") & "")

                                                    rsBalSheet.Rows.Add(ds)
                                                End If

                                                'add account balances for branches
                                                For Each ds3 In rsTemp2.Rows
                                                    ' Only branches with a nonzero rbal, or every branch
                                                    ' when zero balances are requested, produce a line
                                                    ' and add to the subgroup, group and account totals.
                                                    If ds3("rbal") <> 0 Or showZeroBalAc = 1 Then
                                                        If Not bInclExtensionCounter = False AndAlso blnAcExistsForBranches = False Then
                                                            strTempAcno = ds2("Acno") - 9999001000000.0#
                                                            lngSrNo += 1
                                                            If blnIsCompressed = False Then
                                                                ds = rsBalSheet.NewRow
                                                                ds("Srno") = lngSrNo
                                                                ds("Flag") = "AAAA"
                                                                ds(0) = strTempAcno
                                                                ds(1) = Space(4) & Trim(ds2("Name") & "")
                                                                rsBalSheet.Rows.Add(ds)
                                                            End If
                                                            blnAcExistsForBranches = True
                                                            blnAddAcLine = True
                                                        End If

                                                        ' Branch line: seven spaces, the branch code, a dash
                                                        ' and the branch name, with rbal as its amount.
                                                        lngSrNo += 1
                                                        If blnIsCompressed = False Then
                                                            ds = rsBalSheet.NewRow
                                                            ds("Srno") = lngSrNo
                                                            ds("Flag") = "AAAA"
                                                            ds(0) = strTempAcno
                                                            ds(1) = Space(7) & ds3("BranchCode") & "-" & ds3("Name")
                                                            ds(2) = ds3("rbal")
                                                            rsBalSheet.Rows.Add(ds)
                                                        End If
                                                        lngcntr += ds3("rbal")
                                                        lngSubTotal += ds3("rbal")
                                                        ' decAcTotal collects only this account's branch
                                                        ' amounts for its total line; it was reset before
                                                        ' the account was examined.
                                                        decAcTotal += ds3("rbal")
                                                    End If
                                                Next
                                                'Add Account Total line
                                                If bInclExtensionCounter = False Or (bInclExtensionCounter = True And blnAddAcLine = True) Then
                                                    ' The account total line has LineType 1 and the
                                                    ' summed branch balances in SubTotal, with Amount
                                                    ' left empty. Its label uses the last two characters
                                                    ' of the derived code; for example, 215 shows "15".
                                                    lngSrNo += 1
                                                    strTempAcno = ds2("Acno") - 9999001000000.0#
                                                    If blnIsCompressed = False Then
                                                        ds = rsBalSheet.NewRow
                                                        ds("Srno") = lngSrNo
                                                        ds("Flag") = "AAAA"
                                                        ds(0) = strTempAcno
                                                        ds(1) = Space(4) & Right(Trim(Str(strTempAcno & "")), 2) & Space(1) & Trim(ds2("Name") & "") & " - Total"
                                                        ds("LineType") = 1
                                                        ds("SubTotal") = decAcTotal
                                                        rsBalSheet.Rows.Add(ds)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Else
                                        'entry for not summing up branch balance for for accounts in zero balance branches
                                        'For zero balance branches dont pick up account balances in other branch.
                                        If (ds2("rbal") + ds2("pclg") <> 0 Or showZeroBalAc = 1) Then
                                            ' One line per account, with rbal plus pclg as its
                                            ' amount; for example, rbal 1000 and pclg -200 give
                                            ' 800. intAcCntr and iBranchAcsSrno are updated only
                                            ' when a row is actually written.
                                            strTempAcno = ds2("Acno") - 9999001000000.0#
                                            lngSrNo += 1
                                            If blnIsCompressed = False Then
                                                ds = rsBalSheet.NewRow
                                                ds("Srno") = lngSrNo
                                                ds("Flag") = "AAAA"
                                                ds(0) = strTempAcno
                                                ds(1) = Space(5) & Right(Trim(Str(strTempAcno & "")), 2) & Space(1) & Trim(ds2("Name") & "")
                                                ds(2) = ds2("rbal") + ds2("pclg")

                                                rsBalSheet.Rows.Add(ds)
                                                intAcCntr += 1

                                                iBranchAcsSrno = lngSrNo
                                            End If
                                            lngcntr = lngcntr + (ds2("rbal") + ds2("pclg"))
                                            lngSubTotal = lngSubTotal + (ds2("rbal") + ds2("pclg"))
                                        End If
                                    End If
                                Next

                                ' Save the subgroup's rows and reload, so the last row is the
                                ' subgroup's final line.
                                UpdateDataTableOpenConn(rsBalSheet)

                                If rsBalSheet IsNot Nothing Then
                                    rsBalSheet.Clear()
                                    rsBalSheet.Dispose()
                                End If
                                'Open Balance Sheet here
                                rsBalSheet = OpenDataTable("Select * from " & rsBalSheet.TableName & " Order By srno", rsBalSheet.TableName, False)

                                'Update subgrouptotal here
                                If Val(rsBalSheet.Rows(rsBalSheet.Rows.Count - 1)("Amount") & "") = lngcntr Then
                                    ' If the last row's Amount equals the subgroup total, that
                                    ' total moves to SubTotal below and Amount is cleared so the
                                    ' figure is not shown twice. For example, a subgroup with one
                                    ' account of 500 ends with Amount 0 and SubTotal 500.
                                    rsBalSheet.Rows(rsBalSheet.Rows.Count - 1)("Amount") = 0
                                End If
                                ' In all-branches mode with more than one account, a separate
                                ' blank-labelled total row is added. Otherwise the subgroup's last
                                ' row takes the total. Compressed subgroups get SingleLine, others
                                ' Total2.
                                If bTrialBalForAllBranches And iBranchSrNo > 1 Then
                                    'add data for subgroup total line
                                    ds = rsBalSheet.NewRow
                                    lngSrNo += 1
                                    ds("Srno") = lngSrNo
                                    ds("Flag") = "AAAA"
                                    ds(0) = strTempAcno
                                    ds(1) = " "
                                    ds(2) = 0
                                    ' The row's code is the last derived account code, since
                                    ' strTempAcno was overwritten by the account loop.
                                    ds("SubTotal") = lngcntr
                                    If blnIsCompressed = True Then
                                        ds("LineType") = enumLineType.enmLineType_SingleLine
                                    Else
                                        ds("LineType") = enumLineType.enmLineType_Total2
                                    End If
                                    rsBalSheet.Rows.Add(ds)

                                    'Update subgrouptotal here
                                    UpdateDataTableOpenConn(rsBalSheet)

                                    If rsBalSheet IsNot Nothing Then
                                        rsBalSheet.Clear()
                                        rsBalSheet.Dispose()
                                    End If
                                    'Open Balance Sheet here
                                    rsBalSheet = OpenDataTable("Select * from " & rsBalSheet.TableName & " Order By srno", rsBalSheet.TableName, False)
                                Else
                                    ' With one account in all-branches mode this overwrites that
                                    ' account's total line. Outside all-branches mode, a
                                    ' compressed subgroup's last row is its heading, which then
                                    ' carries the total.
                                    rsBalSheet.Rows(rsBalSheet.Rows.Count - 1)("SubTotal") = lngcntr
                                    If blnIsCompressed = True Then
                                        rsBalSheet.Rows(rsBalSheet.Rows.Count - 1)("LineType") = enumLineType.enmLineType_SingleLine
                                    Else
                                        rsBalSheet.Rows(rsBalSheet.Rows.Count - 1)("LineType") = enumLineType.enmLineType_Total2
                                    End If
                                    'Update subgrouptotal here
                                    UpdateDataTableOpenConn(rsBalSheet)
                                    If rsBalSheet IsNot Nothing Then
                                        rsBalSheet.Clear()
                                        rsBalSheet.Dispose()
                                    End If
                                    'Open Balance Sheet here
                                    rsBalSheet = OpenDataTable("Select * from " & rsBalSheet.TableName & " Order By srno", rsBalSheet.TableName, False)
                                End If


                                ' Reset so the next subgroup's total starts at zero.
                                lngcntr = 0
                            End With
                        End If
                    Next

                    ' After all subgroups, save and reload before the group total is placed.
                    UpdateDataTableOpenConn(rsBalSheet)

                    If rsBalSheet IsNot Nothing Then
                        rsBalSheet.Clear()
                        rsBalSheet.Dispose()
                    End If
                    'Open Balance Sheet here
                    rsBalSheet = OpenDataTable("Select * from " & rsBalSheet.TableName & " Order By srno", rsBalSheet.TableName, False)

                    If rsBalSheet.Rows.Count > 0 Then
                        ' iBranchSrNo refers to the last subgroup processed. When that subgroup
                        ' added a separate total row, the row whose SrNo equals lngSrNo is
                        ' searched for; otherwise the last row is used.
                        If bTrialBalForAllBranches And iBranchSrNo > 1 Then
                            For dcntr = 0 To rsBalSheet.Rows.Count - 1
                                If rsBalSheet.Rows(dcntr)("SrNo") = lngSrNo Then
                                    Exit For
                                End If
                            Next
                        Else
                            dcntr = rsBalSheet.Rows.Count - 1
                        End If

                        ' The group total goes in MainTotal, with LineType Total3, on the chosen
                        ' row.
                        rsBalSheet.Rows(dcntr)("MainTotal") = lngSubTotal
                        rsBalSheet.Rows(dcntr)("LineType") = enumLineType.enmLineType_Total3
                        UpdateDataTableOpenConn(rsBalSheet)
                    End If

                    ' Reset so the next group's total starts at zero.
                    lngSubTotal = 0

                    'Where a single account or subgroup line exists, remove the redundant heading lines
                    If blnCompressed = False AndAlso bTrialBalForAllBranches = False AndAlso (intAcCntr = 1 Or intCntr = 1) Then
                        ' Pruning applies only when output is not compressed, not in all-branches
                        ' mode, the group has exactly one account line or exactly one subgroup
                        ' heading, and vBankNature is not 11.
                        If vBankNature <> 11 Then
                            ' With one subgroup and one account, both headings are deleted. The
                            ' lone account line has its leading spaces trimmed and gets the "_B_"
                            ' prefix, so it stands in for the headings.
                            If intAcCntr = 1 AndAlso intCntr = 1 Then
                                'Delete the subgroup heading line
                                If iSubHeadingSrno >= 0 Then
                                    ' Rows are found by the Srno saved when they were added. A
                                    ' value of -1 means the row was never written, so that step is
                                    ' skipped.
                                    drSel = rsBalSheet.Select("SrNo=" & iSubHeadingSrno)
                                    If drSel.Length = 1 Then
                                        drSel(0).Delete()
                                    End If
                                End If
                                'Delete the group heading line
                                If iGroupHeadingSrno >= 0 Then
                                    drSel = rsBalSheet.Select("SrNo=" & iGroupHeadingSrno)
                                    If drSel.Length = 1 Then
                                        drSel(0).Delete()
                                    End If
                                End If
                                ' The account line keeps the amount and any totals already written
                                ' to it; only its label changes.
                                If iBranchAcsSrno >= 0 Then
                                    drSel = rsBalSheet.Select("SrNo=" & iBranchAcsSrno)
                                    If drSel.Length = 1 Then
                                        drSel(0)(1) = LTrim(drSel(0)(1).ToString() & "")
                                        drSel(0)(1) = "_B_" & drSel(0)(1).ToString()
                                    End If
                                End If
                                ' Save the deletions and the relabelled line.
                                UpdateDataTableOpenConn(rsBalSheet)

                            ElseIf intCntr = 1 Then
                                'Delete the subgroup heading line
                                If iSubHeadingSrno >= 0 Then
                                    ' With one subgroup but several accounts, only the subgroup
                                    ' heading is removed; the group heading stays.
                                    drSel = rsBalSheet.Select("SrNo=" & iSubHeadingSrno)
                                    If drSel.Length = 1 Then
                                        drSel(0).Delete()
                                    End If
                                End If
                                UpdateDataTableOpenConn(rsBalSheet)

                            End If

                        End If
                    End If

                End If
            Next

        Catch ex As Exception
            ' Any failure is wrapped with the method name and module name and rethrown to the
            ' caller.
            Throw LANVOVEXError(ex, "CreateLiabilitySideNew", gModuleName, True)
        Finally
            ' The Finally block releases every working table whether or not an error occurred.
            If rsTemp1 IsNot Nothing Then
                rsTemp1.Clear()
                rsTemp1.Dispose()
                rsTemp1 = Nothing
            End If
            If rsTemp2 IsNot Nothing Then
                rsTemp2.Clear()
                rsTemp2.Dispose()
                rsTemp2 = Nothing
            End If
            If rsBalSheet IsNot Nothing Then
                rsBalSheet.Clear()
                rsBalSheet.Dispose()
                rsBalSheet = Nothing
            End If
            If rsTemp IsNot Nothing Then
                rsTemp.Clear()
                rsTemp.Dispose()
                rsTemp = Nothing
            End If
            If rsSubGroup IsNot Nothing Then
                rsSubGroup.Clear()
                rsSubGroup.Dispose()
                rsSubGroup = Nothing
            End If
        End Try
    End Sub

End Class
