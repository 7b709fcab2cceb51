' Builds the income side of a trial balance as rows in a scratch database table named by
' strDumyTableName, taken from the account balances in strTableName. Account numbers are grouped
' by arithmetic on their distance from the offset 9999002000000: thousand-blocks form groups and
' hundred-blocks form sub-groups. For each group with a nonzero total, the code writes a heading
' row, then for each nonzero sub-group a sub-group row and its account rows, and then fills
' SubTotal and MainTotal. When bTrialBalForAllBranches is set, each line is broken down per branch
' from BranchGLPL-style tables or from balances on vrTrialBalDate. The class-level counter
' mlgIncomeSrNo orders every row, and the table is repeatedly saved and reloaded by SrNo so that
' the last row can be found and updated.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Functions.basGeneral
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Resources
Imports Solroza.Banking.CBS.Enums.EnumClass.CrystalReports
Imports Solroza.Banking.CBS.Functions.ReadFromXML
Imports System.Transactions


Partial Public Class dTrialBalance
    Inherits DataCommon

#Region "Finding Income Information"

    ''' <summary>
    ''' Requires that strDumyTableName does not already exist, since it is created with CREATE
    ''' TABLE. If DBType is neither Oracle nor SQL Server, strTemp stays empty and is passed to
    ''' ExecuteQuery as is. SrNo values continue from whatever mlgIncomeSrNo holds on entry, and
    ''' together with Acno they form the primary key.
    ''' </summary>
    Private Sub CreateIncomeSide()

        ' Per-account sum of branch balances, written to SubTotal on that account's "- Total" row;
        ' it is reset for each account in branch mode.
        Dim dcBranchTotal As Decimal
        Dim rPla As DataRow
        Dim ToAc As Object
        ' These Object variables are late bound, so the arithmetic below runs on whatever numeric
        ' type the data rows return.
        Dim mAmt As Object
        ' Running total for the current group: the heading balance plus every amount listed under
        ' it. It ends up in MainTotal and is reset after each group.
        Dim mGL As Object
        Dim FlAc As Object
        ' Row index used to pick the row that receives MainTotal.
        Dim i As Double
        ' Counts accounts with a nonzero balance in the last processed sub-group, in branch mode
        ' only. It decides whether that sub-group's subtotal gets its own row.
        Dim mint As Integer
        Dim strBranchGlPl As String

        Dim dtIncome As DataTable = Nothing
        Dim dtIncomeFloor As DataTable = Nothing
        Dim dtIncomeTemp As DataTable = Nothing
        Dim dtIncomeFloorMain As DataTable = Nothing
        ' Branch breakdown for the current account or sub-group; it is disposed and reopened for
        ' every lookup.
        Dim dtBranchGL As DataTable = Nothing

        Dim iFlAc As Object
        Dim mFlAc As Object
        Dim strBranchTable As String = ""
        Dim strTemp As String
        ' Running total for the current sub-group; it is written to SubTotal and reset to 0 after
        ' each sub-group.
        Dim dtTotal As Object
        Dim strAccBalSql As Object
        Dim mTotCr As Object
        Dim mToAc As Object
        Dim rInEach As DataRow
        Dim rGlPla As DataRow
        Dim rBranchGL As DataRow
        Dim rAccounts As DataRow
        Dim rInBranches As DataRow
        Try
            strTemp = ""
            ' The DDL is chosen per database type because the column types differ:
            ' numeric/varchar2 on Oracle, int/money/tinyint on SQL Server.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' The key (Acno, SrNo) accepts several rows for the same account, such as a name
                ' row, branch rows and a total row, because each row gets a new SrNo.
                strTemp = "CREATE TABLE " & strDumyTableName & " (" &
                         "Acno numeric(15) Default 0, " &
                        "Particulars varchar2 (90) Default ' ', " &
                        "Amount numeric(19,4) Default 0 , " &
                        "SubTotal numeric(19,4) Default 0 ," &
                         "MainTotal numeric(19,4) Default 0 ," &
                        "SrNo Numeric(10), " &
                        "LineType Numeric(3) Default 0" &
                        ", CONSTRAINT PK_" & strDumyTableName & " PRIMARY KEY (Acno,SrNo)) "

            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' Same layout as the Oracle table. Amount, SubTotal and MainTotal are money here
                ' and numeric(19,4) on Oracle.
                strTemp = "CREATE TABLE [" & strDumyTableName & "] (" &
                       "[Acno] [int] Default 0," &
                      "[Particulars] [varchar] (90) Default ' ', " &
                      "[Amount] [money] Default 0," &
                       "[SubTotal] [money] Default 0," &
                      "[MainTotal] [money] Default 0," &
                      "[SrNo] [int], " &
                      "[LineType] [tinyint]  Default 0 " &
                      " CONSTRAINT [PK_" & strDumyTableName & "] PRIMARY KEY  CLUSTERED " &
                      "([Acno],[SrNo])  ON [PRIMARY] ) "
            End If
            ' The table must exist before the OpenDataTable call below reads its schema.
            ExecuteQuery(strTemp, False, 180)

            ' Opened empty to get the column layout; new rows are built with NewRow and saved
            ' later through UpdateDataTableOpenConn.
            dtIncome = OpenDataTable("Select * from " & strDumyTableName & " Order By srno", strDumyTableName, False)
            ' The filter tests the floored quotient, so an offset such as 50500 stays in group 50
            ' on the expense side and is not taken here. Only rows with actype 2 are taken.
            dtIncomeFloor = OpenDataTable("select distinct floor((acno-9999002000000)/1000) from " & strTableName & " where actype=2 and" & _
              " floor((acno-9999002000000)/1000 )>50", strTableName, False)
            ' Each row holds one group number g, the floored thousand-block above the offset.
            For Each rInEach In dtIncomeFloor.Rows
                mToAc = rInEach(0)
                mGL = 0
                mint = 0

                ' Worked example: for g = 51, iFlAc = 9999002051000 and ToAc = 9999002051999,
                ' which covers every account in the group including its base account.
                iFlAc = (9999002000000.0 + (mToAc * 1000))
                ToAc = (9999002000000.0 + (((mToAc + 1) * 1000) - 1))
                If Not dtIncomeFloorMain Is Nothing Then
                    dtIncomeFloorMain.Clear()
                    dtIncomeFloorMain.Dispose()
                End If

                ' GetIsNullForSQL supplies the database's null-replacement function, so missing
                ' rbal or pclg counts as 0 in the group sum.
                dtIncomeFloorMain = OpenDataTable("select sum(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0)) from " & strTableName &
                        " where acno between " & iFlAc & " and " & ToAc, strTableName, False)
                If dtIncomeFloorMain.Rows.Count = 0 Then
                    FlAc = 0
                Else
                    ' A NULL sum becomes "" after concatenation, and Val turns that into 0, so an
                    ' empty range is treated like a zero balance.
                    FlAc = Val(dtIncomeFloorMain.Rows(0).Item(0) & "")
                End If
                ' Groups that net to zero are skipped entirely, including any nonzero accounts
                ' inside them.
                If FlAc <> 0 Then
                    'Update Main Linetotal
                    If Not dtIncomeFloorMain Is Nothing Then
                        dtIncomeFloorMain.Clear()
                        dtIncomeFloorMain.Dispose()
                    End If
                    ' Reads only the group's base account. If it is missing, no heading row is
                    ' written, but the sub-groups are still processed.
                    dtIncomeFloorMain = OpenDataTable("select acno,name,(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0))," &
                            GetIsNullForSQL() & "(rbal,0) as rbal," & GetIsNullForSQL() & "(pclg,0) as pClg from " & strTableName &
                           " where acno = " & (mToAc * 1000) + 9999002000000.0, strTableName, False)
                    With dtIncomeFloorMain
                        If .Rows.Count > 0 Then

                            rPla = dtIncome.NewRow
                            mlgIncomeSrNo = mlgIncomeSrNo + 1
                            rPla("Srno") = mlgIncomeSrNo
                            ' Acno is stored without the offset, for example 51000 for g = 51.
                            rPla(0) = (mToAc * 1000)
                            ' The label is the group number, a space and the account name, for
                            ' example "51 <name>".
                            rPla(1) = Trim(Str(mToAc & "")) & Space(1) & Trim(.Rows(0)("Name") & "")
                            rPla(2) = .Rows(0)("rbal") + .Rows(0)("pclg")
                            ' The group total starts from the heading balance.
                            mGL = mGL + rPla(2)
                            dtIncome.Rows.Add(rPla)

                        End If
                    End With

                    'Find Sub Accounts of Each SubAccount
                    strAccBalSql = "select distinct floor(((acno-9999002000000)-" & (mToAc * 1000) & ")/100) as subacno from  " &
                        strTableName & " where acno - 9999002000000 between " &
                        (mToAc * 1000) + 1 & " and " & (((mToAc + 1) * 1000) - 1)
                    If Not dtIncomeTemp Is Nothing Then
                        dtIncomeTemp.Clear()
                        dtIncomeTemp.Dispose()
                    End If
                    ' The query above yields hundred-blocks s = floor((acno - offset -
                    ' g*1000)/100) over g*1000+1 to g*1000+999. For example, account 51234 gives s
                    ' = 2, and the base 51000 is excluded.
                    dtIncomeTemp = OpenDataTable(strAccBalSql, strTableName, False)
                    For Each rGlPla In dtIncomeTemp.Rows
                        mint = 0
                        dtTotal = 0
                        mFlAc = rGlPla(0)
                        ' rInEach(0) is used instead of mToAc because mToAc is overwritten inside
                        ' this loop. Example: g = 51, s = 2 gives mFlAc = 9999002051200 and mAmt =
                        ' 9999002051299.
                        mAmt = ((((mFlAc + 1) * 100) - 1) + 9999002000000.0) + (rInEach(0) * 1000)
                        mFlAc = ((mFlAc * 100) + 9999002000000.0) + (rInEach(0) * 1000)
                        'Find TotalBalance of each SubAccount
                        If Not dtIncomeFloorMain Is Nothing Then
                            dtIncomeFloorMain.Clear()
                            dtIncomeFloorMain.Dispose()
                        End If

                        ' Sum of the whole sub-group range, base account included.
                        dtIncomeFloorMain = OpenDataTable("select sum(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0)) from " & strTableName &
                        " where acno between " & mFlAc & " and " & mAmt, strTableName, False)
                        If dtIncomeFloorMain.Rows.Count = 0 Then
                            mTotCr = 0
                        Else
                            mTotCr = Val(dtIncomeFloorMain.Rows(0).Item(0) & "")
                        End If

                        ' Zero-sum sub-groups produce no rows and add nothing to the totals.
                        If mTotCr <> 0 Then
                            If Not dtIncomeFloorMain Is Nothing Then
                                dtIncomeFloorMain.Clear()
                                dtIncomeFloorMain.Dispose()
                            End If
                            ' Reads only the sub-group's base account, for example 9999002051200.
                            dtIncomeFloorMain = OpenDataTable("select acno,name,(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0))," &
                                GetIsNullForSQL() & "(rbal,0) as rbal," & GetIsNullForSQL() & "(pclg,0) as pClg from " & strTableName &
                                " where acno = " & mFlAc, strTableName, False)
                            With dtIncomeFloorMain
                                If .Rows.Count > 0 Then
                                    ' mToAc now holds the relative number, for example 51200, and
                                    ' no longer the group number.
                                    mToAc = .Rows(0)("Acno") - 9999002000000.0
                                    ' When GroupIsSubGroup reports true for this number against
                                    ' the rows already in dtIncome, no row is written for the base
                                    ' account. Its child accounts are still listed below.
                                    If Not GroupIsSubGroup(dtIncome, CInt(mToAc)) Then
                                        dcBranchTotal = 0
                                        If bTrialBalForAllBranches = True Then
                                            'Branch Detail....................................
                                            If CDate(vrTrialBalDate) = CDate(vrWorkingDate) Then
                                                strBranchTable = "BranchGLPL"

                                                ' Uses a table named BranchGLPL followed by the
                                                ' four-digit year of vrTrialBalDate, and falls back
                                                ' to BranchGLPL if that table does not exist.
                                                If blnBalanceBeforePLInit Then
                                                    strBranchTable = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                    If Not CheckTableExists(strBranchTable, False) Then strBranchTable = "BranchGLPL"
                                                End If

                                                strBranchGlPl = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" & _
                                                            " from " & strBranchTable & " bg,branchmaster br where bg.branchcode=br.code" & _
                                                            " and bg.acno=" & .Rows(0)("Acno") & " order by bg.branchcode"
                                            Else
                                                ' Historical case: joins branch rows, branch names
                                                ' and the balances stored for vrTrialBalDate. It
                                                ' matches both acno and branchcode so that each
                                                ' branch appears once.
                                                strBranchGlPl = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bl.closingbalance,0) as rbal" & _
                                                     " from branchglpl bg,branchmaster br,balances bl where bg.branchcode=br.code" & _
                                                     " and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno=" & _
                                                     .Rows(0)("Acno") & " and bl.trndate='" & GetDateStringForSQL(CDate(vrTrialBalDate), False) & _
                                                     "' order by bg.branchcode"
                                                ' If the year-suffixed table exists, its closing
                                                ' balances replace the balances-table query built
                                                ' above.
                                                If blnBalanceBeforePLInit Then
                                                    strBranchTable = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                    If CheckTableExists(strBranchTable, False) Then
                                                        strBranchGlPl = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" & _
                                                                     " from " & strBranchTable & " bg,branchmaster br where bg.branchcode=br.code" & _
                                                                     " and bg.acno=" & .Rows(0)("Acno") & " order by bg.branchcode"
                                                    End If
                                                End If
                                            End If
                                            ' In the historical path without the year flag,
                                            ' strBranchTable is not set here. It stays "" on first
                                            ' use, or keeps a name left by an earlier pass, and
                                            ' this fallback only covers the empty case.
                                            If Trim(strBranchTable & "") = "" Then
                                                strBranchTable = "branchglpl"
                                            End If

                                            If Not dtBranchGL Is Nothing Then
                                                dtBranchGL.Clear()
                                                dtBranchGL.Dispose()
                                            End If
                                            dtBranchGL = OpenDataTable(strBranchGlPl, strBranchTable, False)
                                            ' If no branch rows come back, nothing is listed for
                                            ' this base account and nothing is added to dtTotal or
                                            ' mGL.
                                            If dtBranchGL.Rows.Count > 0 Then
                                                mToAc = .Rows(0)("Acno") - 9999002000000.0
                                                'Main Account Namerow
                                                rPla = dtIncome.NewRow
                                                mlgIncomeSrNo = mlgIncomeSrNo + 1
                                                rPla("Srno") = mlgIncomeSrNo
                                                rPla(0) = mToAc
                                                rPla(1) = Space(2) & Trim(.Rows(0)("Name") & "")
                                                dtIncome.Rows.Add(rPla)
                                                For Each rBranchGL In dtBranchGL.Rows
                                                    ' Branches with a zero closing balance are left out.
                                                    If rBranchGL("rbal") <> 0 Then
                                                        rPla = dtIncome.NewRow
                                                        mlgIncomeSrNo = mlgIncomeSrNo + 1
                                                        rPla("Srno") = mlgIncomeSrNo
                                                        rPla(0) = mToAc
                                                        ' Branch lines are indented 7 spaces and labelled
                                                        ' "code-name".
                                                        rPla(1) = Space(7) & rBranchGL("BranchCode") & "-" & rBranchGL("Name")
                                                        rPla(2) = rBranchGL("rbal")
                                                        ' Each branch amount feeds three totals: the
                                                        ' sub-group (dtTotal), the group (mGL) and this
                                                        ' account (dcBranchTotal).
                                                        dtTotal = dtTotal + rPla(2)
                                                        mGL = mGL + rPla(2)
                                                        dcBranchTotal = dcBranchTotal + rPla(2)
                                                        dtIncome.Rows.Add(rPla)
                                                    End If
                                                Next
                                                'Main Account TotalRow
                                                rPla = dtIncome.NewRow
                                                mlgIncomeSrNo = mlgIncomeSrNo + 1
                                                rPla("Srno") = mlgIncomeSrNo
                                                mToAc = .Rows(0)("Acno") - 9999002000000.0
                                                rPla(0) = mToAc
                                                ' The label keeps only the last three digits, for
                                                ' example 51200 becomes "200 <name> - Total". The
                                                ' figure goes into SubTotal and Amount keeps its
                                                ' default 0.
                                                rPla(1) = Space(2) & Right(Trim(Str(mToAc & "")), 3) & Space(1) & Trim(.Rows(0)("Name") & "") & " - Total"
                                                rPla("SubTotal") = dcBranchTotal
                                                dtIncome.Rows.Add(rPla)

                                            End If

                                        Else

                                            ' Without branch detail, one row carries the base
                                            ' account's rbal+pclg, labelled with its last three
                                            ' digits and indented 3 spaces.
                                            rPla = dtIncome.NewRow
                                            mlgIncomeSrNo = mlgIncomeSrNo + 1
                                            rPla("Srno") = mlgIncomeSrNo
                                            rPla(0) = mToAc
                                            rPla(1) = Space(3) & Right(Trim(Str(mToAc & "")), 3) & Space(1) & Trim(.Rows(0)("Name") & "")
                                            rPla(2) = .Rows(0)("rbal") + .Rows(0)("pclg")
                                            dtTotal = dtTotal + rPla(2)
                                            mGL = mGL + rPla(2)
                                            dtIncome.Rows.Add(rPla)
                                        End If
                                    End If
                                End If

                                'Find account of each sub account
                                dtIncomeFloorMain = OpenDataTable("select acno,name,(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0))," & _
                                    GetIsNullForSQL() & "(rbal,0) as rbal," & GetIsNullForSQL() & "(pclg,0) as pClg from " & strTableName & " where acno between " & _
                                    mFlAc + 1 & " and " & mAmt & " order by acno", strTableName, False)

                                ' Reset for each sub-group, so after the loop mint describes only
                                ' the last processed sub-group.
                                mint = 0
                                For Each rAccounts In dtIncomeFloorMain.Rows
                                    If bTrialBalForAllBranches = True Then
                                        'Branch Detail....................................
                                        dcBranchTotal = 0
                                        ' Accounts whose rbal+pclg is zero are skipped before any
                                        ' branch lookup, and they are not counted in mint.
                                        If rAccounts("rbal") + rAccounts("pclg") <> 0 Then
                                            mint = mint + 1
                                            ' Same table choice as for the sub-group base account
                                            ' above, applied to this account number.
                                            If CDate(vrTrialBalDate) = CDate(vrWorkingDate) Then
                                                strBranchTable = "BranchGLPL"

                                                If blnBalanceBeforePLInit Then
                                                    strBranchTable = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                    If Not CheckTableExists(strBranchTable, False) Then strBranchTable = "BranchGLPL"
                                                End If

                                                strBranchGlPl = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" & _
                                                            " from " & strBranchTable & " bg,branchmaster br where bg.branchcode=br.code" & _
                                                            " and bg.acno=" & rAccounts("Acno") & " order by bg.branchcode"
                                            Else
                                                strBranchGlPl = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bl.closingbalance,0) as rbal" & _
                                                     " from branchglpl bg,branchmaster br,balances bl where bg.branchcode=br.code" & _
                                                     " and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno=" & _
                                                     rAccounts("Acno") & " and bl.trndate='" & GetDateStringForSQL(CDate(vrTrialBalDate), False) & _
                                                     "' order by bg.branchcode"
                                                ' The year-suffixed table overrides the balances
                                                ' query only when it exists.
                                                If blnBalanceBeforePLInit Then
                                                    strBranchTable = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                    If CheckTableExists(strBranchTable, False) Then
                                                        strBranchGlPl = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" & _
                                                                     " from " & strBranchTable & " bg,branchmaster br where bg.branchcode=br.code" & _
                                                                     " and bg.acno=" & rAccounts("Acno") & " order by bg.branchcode"
                                                    End If
                                                End If

                                            End If

                                            If Not dtBranchGL Is Nothing Then
                                                dtBranchGL.Clear()
                                                dtBranchGL.Dispose()
                                            End If
                                            dtBranchGL = OpenDataTable(strBranchGlPl, strBranchTable, False)
                                            ' As above, an account with no branch rows is not
                                            ' listed and adds nothing to the totals.
                                            If dtBranchGL.Rows.Count > 0 Then
                                                mToAc = rAccounts("Acno") - 9999002000000.0
                                                'Main Account Namerow
                                                rPla = dtIncome.NewRow
                                                mlgIncomeSrNo = mlgIncomeSrNo + 1
                                                rPla("Srno") = mlgIncomeSrNo
                                                rPla(0) = mToAc
                                                ' Account name rows sit at 4 spaces, deeper than the
                                                ' 2 spaces used for sub-group names.
                                                rPla(1) = Space(4) & Trim(rAccounts("Name") & "")
                                                dtIncome.Rows.Add(rPla)
                                                For Each rInBranches In dtBranchGL.Rows
                                                    If rInBranches("rbal") <> 0 Then
                                                        rPla = dtIncome.NewRow
                                                        mlgIncomeSrNo = mlgIncomeSrNo + 1
                                                        rPla("Srno") = mlgIncomeSrNo
                                                        rPla(0) = mToAc
                                                        rPla(1) = Space(7) & rInBranches("BranchCode") & "-" & rInBranches("Name")
                                                        rPla(2) = rInBranches("rbal")
                                                        dtTotal = dtTotal + rPla(2)
                                                        mGL = mGL + rPla(2)
                                                        dcBranchTotal = dcBranchTotal + rPla(2)
                                                        dtIncome.Rows.Add(rPla)
                                                    End If
                                                Next
                                                'Main Account TotalRow
                                                rPla = dtIncome.NewRow
                                                mlgIncomeSrNo = mlgIncomeSrNo + 1
                                                rPla("Srno") = mlgIncomeSrNo
                                                mToAc = rAccounts("Acno") - 9999002000000.0
                                                rPla(0) = mToAc
                                                ' Only the last two digits are kept, for example
                                                ' 51234 becomes "34 <name> - Total".
                                                rPla(1) = Space(4) & Right(Trim(Str(mToAc & "")), 2) & Space(1) & Trim(rAccounts("Name") & "") & " - Total"
                                                rPla("SubTotal") = dcBranchTotal
                                                dtIncome.Rows.Add(rPla)
                                            End If
                                        End If

                                    Else
                                        ' Non-branch account row: last two digits, indented 5
                                        ' spaces, with rbal+pclg as Amount.
                                        If rAccounts("rbal") + rAccounts("pclg") <> 0 Then
                                            mToAc = rAccounts("Acno") - 9999002000000.0
                                            rPla = dtIncome.NewRow
                                            mlgIncomeSrNo = mlgIncomeSrNo + 1
                                            rPla("Srno") = mlgIncomeSrNo
                                            rPla(0) = mToAc
                                            rPla(1) = Space(5) & Right(Trim(Str(mToAc & "")), 2) & Space(1) & Trim(rAccounts("Name") & "")
                                            rPla(2) = rAccounts("rbal") + rAccounts("pclg")
                                            dtTotal = dtTotal + rPla(2)
                                            mGL = mGL + rPla(2)
                                            dtIncome.Rows.Add(rPla)
                                        End If
                                    End If

                                Next
                                ' Saving and reloading ordered by SrNo makes the last row the one
                                ' with the highest serial, which the subtotal steps below rely on.
                                UpdateDataTableOpenConn(dtIncome)
                                If Not dtIncome Is Nothing Then
                                    dtIncome.Clear()
                                    dtIncome.Dispose()
                                End If
                                dtIncome = OpenDataTable("select * from " & dtIncome.TableName & " Order By srno", dtIncome.TableName, False)

                                ' If the last row's Amount equals the sub-group total, that Amount
                                ' is cleared so the figure is shown once, in SubTotal.
                                If Val(dtIncome.Rows(dtIncome.Rows.Count - 1).Item("Amount") & "") = dtTotal Then dtIncome.Rows(dtIncome.Rows.Count - 1).Item("Amount") = 0
                                ' In branch mode with more than one listed account, the sub-group
                                ' total goes on its own row with a blank label and Amount 0.
                                ' Otherwise it is written onto the last row.
                                If bTrialBalForAllBranches = True And mint > 1 Then
                                    rPla = dtIncome.NewRow
                                    mlgIncomeSrNo = mlgIncomeSrNo + 1
                                    rPla("Srno") = mlgIncomeSrNo
                                    mToAc = mToAc
                                    rPla(0) = mToAc
                                    rPla(1) = " "
                                    rPla(2) = 0
                                    rPla("SubTotal") = dtTotal
                                    ' The extra row takes the next serial, so it sorts after all
                                    ' of the sub-group's rows once the table is reloaded.
                                    dtIncome.Rows.Add(rPla)
                                    UpdateDataTableOpenConn(dtIncome)
                                    If Not dtIncome Is Nothing Then
                                        dtIncome.Clear()
                                        dtIncome.Dispose()
                                    End If
                                    dtIncome = OpenDataTable("select * from " & dtIncome.TableName & " Order By srno", dtIncome.TableName, False)
                                Else
                                    'Update subLinetotal
                                    dtIncome.Rows(dtIncome.Rows.Count - 1).Item("SubTotal") = dtTotal
                                    UpdateDataTableOpenConn(dtIncome)

                                    If Not dtIncome Is Nothing Then
                                        dtIncome.Clear()
                                        dtIncome.Dispose()
                                    End If
                                    dtIncome = OpenDataTable("select * from " & dtIncome.TableName & " Order By srno", dtIncome.TableName, False)
                                End If
                                ' Cleared so the next sub-group's total starts from zero.
                                dtTotal = 0
                            End With
                        End If
                    Next
                    'To update the max value in subtotal line
                    UpdateDataTableOpenConn(dtIncome)

                    If Not dtIncome Is Nothing Then
                        dtIncome.Clear()
                        dtIncome.Dispose()
                    End If
                    dtIncome = OpenDataTable("select * from " & dtIncome.TableName & " Order By srno", dtIncome.TableName, False)
                    If dtIncome.Rows.Count > 0 Then

                        ' Because mint reflects the last sub-group, a separate subtotal row exists
                        ' only in that case. It is located by matching SrNo to the latest serial.
                        ' Otherwise the last row by SrNo is used.
                        If bTrialBalForAllBranches = True And mint > 1 Then
                            For i = 0 To dtIncome.Rows.Count - 1
                                If dtIncome.Rows(i)("SrNo") = mlgIncomeSrNo Then Exit For
                            Next
                        Else
                            i = dtIncome.Rows.Count - 1
                        End If
                        ' The group total, heading plus every listed amount, goes into MainTotal
                        ' on the group's final row.
                        dtIncome.Rows(i)("MainTotal") = mGL
                        UpdateDataTableOpenConn(dtIncome)
                    End If
                    ' Reset so the next group's total starts from zero.
                    mGL = 0
                End If
            Next
        Catch ex As Exception
            ' Any failure is wrapped by LANVOVEXError with the method and module name and
            ' rethrown. Rows already saved to the scratch table stay there.
            Throw LANVOVEXError(ex, "CreateIncomeSide", gModuleName, True)
        Finally
            ' Runs whether or not an error occurred and releases every in-memory table. The
            ' scratch table in the database is not dropped here.
            If Not dtIncomeFloorMain Is Nothing Then
                dtIncomeFloorMain.Clear()
                dtIncomeFloorMain.Dispose()
                dtIncomeFloorMain = Nothing
            End If
            If Not dtBranchGL Is Nothing Then
                dtBranchGL.Clear()
                dtBranchGL.Dispose()
                dtBranchGL = Nothing
            End If
            If Not dtIncome Is Nothing Then
                dtIncome.Clear()
                dtIncome.Dispose()
                dtIncome = Nothing
            End If
            If Not dtIncomeFloor Is Nothing Then
                dtIncomeFloor.Clear()
                dtIncomeFloor.Dispose()
                dtIncomeFloor = Nothing
            End If
            If Not dtIncomeTemp Is Nothing Then
                dtIncomeTemp.Clear()
                dtIncomeTemp.Dispose()
                dtIncomeTemp = Nothing
            End If

        End Try
    End Sub
#End Region

End Class
