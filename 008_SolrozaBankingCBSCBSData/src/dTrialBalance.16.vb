' Builds a profit-and-loss statement as a DataTable by staging ledger balances in scratch database
' tables and then merging the expense and income lines. GenerateProfitLossNew first reads the
' bank's working date and picks table names for this call. It then copies the balances of actype 2
' accounts into strTableName, taking them from the live ledger tables on the working date and from
' the Balances history on any other date. Optionally it restates every amount in one consolidation
' currency, then calls the contra-account and side-building methods. The class-level names
' strMainTable, strTableName and strDumyTableName, the counters lngSrNo and mlgIncomeSrNo, and the
' date fields are all set here before those methods are called, so the steps must run in the order
' shown.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Parameters.Common


Partial Public Class dTrialBalance
    Inherits DataCommon


    ''' <summary>
    ''' Returns the P&amp;L rows ordered by Flag, then SrNo. pBranchCode selects one branch
    ''' (converted with CLng) or, when Nothing, all branches. pCurrencyCode filters by account
    ''' currency only when pConsolidated is False. pConsolidated with a non-blank pConsoleCurrency
    ''' restates every amount in that currency. blnLandscape chooses between income rows stacked
    ''' after the expense rows and income placed beside them.
    ''' </summary>
    Public Function GenerateProfitLossNew(ByVal pDate As Date, Optional ByVal pBranchCode As Object = Nothing, Optional ByVal pCurrencyCode As String = "", Optional ByRef pConsolidated As Boolean = False, Optional ByRef pConsoleCurrency As String = "", Optional ByVal blnLandscape As Boolean = False) As DataTable
        Dim dtProfitLoss As DataTable
        ' Declared as Object rather than Date so it can hold DBNull when the working date is
        ' unknown; every later comparison checks IsDBNull first, and OrElse keeps CDate from ever
        ' seeing DBNull.
        Dim vTmpDate As Object
        Dim strQuery As String
        Dim dBankParams As dBankParameters
        ' Row cursor for the landscape merge; as a Long it starts at 0, which is the first row of
        ' resultDataTable.
        Dim lTmpRecords As Long
        Dim dtBranches As DataTable
        Dim resultDataTable As System.Data.DataTable = Nothing
        Dim workingDataTable As System.Data.DataTable = Nothing
        Dim resultDataRow As System.Data.DataRow = Nothing
        Dim workingDataRow As System.Data.DataRow = Nothing

        Dim vrStr As String
        Dim vCCY As String
        vTmpDate = System.DBNull.Value
        vrStr = ""
        vCCY = ""
        dBankParams = New dBankParameters
        Try

            dtBranches = dBankParams.GetRecord
            dBankParams = Nothing
            If Not dtBranches Is Nothing Then
                ' The working date is used only when the parameters table returns exactly one row.
                ' With zero or several rows, or a Nothing result, vTmpDate stays DBNull and every
                ' requested date takes the historical path.
                If dtBranches.Rows.Count = 1 Then
                    vBankNature = Val(dtBranches.Rows(0).Item("BankNature").ToString())
                    vTmpDate = dtBranches.Rows(0).Item("WorkingDate")
                    vrWorkingDate = vTmpDate
                Else
                    vTmpDate = System.DBNull.Value
                End If
            End If

            Dim vGuid As New Guid
            vGuid = Guid.NewGuid()

            ' Keeps the first 8 hex digits of a new GUID with the dashes removed, so concurrent
            ' runs get distinct table names.
            Dim strGuid As String = vGuid.ToString.Replace("-", "").Substring(0, 8)

            ' Oracle uses ordinary tables, which the Finally block drops. SQL Server names start
            ' with #, which makes them local temporary tables that end with the session, so the
            ' Finally block skips them. The ddMMyyhhmmss stamp uses a 12-hour clock, so it is the
            ' GUID part that keeps the names apart.
            If DBType = DataBaseTypeEnum.Oracle Then
                strMainTable = "ProfitLoss" & strGuid.ToString
                strTableName = "PL" & strGuid.ToString
                strDumyTableName = "PLIncome" & strGuid.ToString
            Else

                strMainTable = "#ProfitLoss" & Now.ToString("ddMMyyhhmmss") & strGuid.ToString
                strTableName = "#PL" & Now.ToString("ddMMyyhhmmss") & strGuid.ToString
                strDumyTableName = "#PLIncome" & Now.ToString("ddMMyyhhmmss") & strGuid.ToString
            End If

            ' Portrait layout calls CreateTableNew and landscape calls CreateTable; the landscape
            ' merge below writes to columns 5 to 9 of the rows read from strMainTable.
            If blnLandscape = False Then
                CreateTableNew()
            Else
                CreateTable()
            End If
            '
            vrTrialBalDate = vrWorkingDate
            ' pDate is a Date, so IsDate is true for it and vrTrialBalDate always ends up as
            ' pDate.
            If IsDate(pDate) Then
                vrTrialBalDate = pDate
            End If

            ' Because IsDate(pDate) is true, this block runs only when a working date was read and
            ' pDate equals it. The historical block below runs in every other case, so exactly one
            ' of the two creates strTableName. Example: with the working date known, a call on
            ' that date reads live ledger balances, while a call on any earlier date reads the
            ' Balances snapshot.
            If Not IsDate(pDate) OrElse (IsDate(pDate) AndAlso Not IsDBNull(vTmpDate) AndAlso pDate = vTmpDate) Then
                '-> Generating Trial Balance Data
                If IsNothing(pBranchCode) Then
                    ' The all-branch path reads GLPL, including pending clearing and clear
                    ' balance. With blnBalanceBeforePLInit set it prefers the year copy named GLPL
                    ' plus pDate's four-digit year, falling back to GLPL when that table is
                    ' missing.
                    vrStr = "GLPL"
                    If blnBalanceBeforePLInit = True Then
                        vrStr = "GLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(vrStr, False) = False Then
                            vrStr = "GLPL"
                        End If
                    End If
                    ' Oracle builds the table with CREATE TABLE AS and NVL; SQL Server uses SELECT
                    ' INTO and isnull. Only actype 2 accounts are taken and status 9 is excluded,
                    ' with a null status treated as 0 so that account is kept.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strQuery = "Create Table " & strTableName & " AS " & _
                        "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, NVL(G.ContraAcno,0) as ContraAcno, " & _
                        "NVL(g.PendingClg,0) as pclg, NVL(g.ClearBalance,0) as rbal, a.OpeningBalance as opBal,G.BalanceSheetType, G.SubGroupAuto " & _
                        "from " & vrStr & " G, accounts a where a.acno = g.acno and a.actype = 2 and NVL(a.status,0) <> 9 "
                    Else
                        strQuery = "Select a.Actype, a.Name, a.currencycode, " & _
                        "G.BranchCode, G.Acno, isnull(G.ContraAcno,0) as ContraAcno, " & _
                        "isnull(g.PendingClg,0) as pclg, isnull(g.ClearBalance,0) as rbal, " & _
                        "a.OpeningBalance as opBal,G.BalanceSheetType, G.SubGroupAuto into " & strTableName & " from " & vrStr & " G, accounts a " & _
                        "where a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9 "
                    End If
                Else 'i.e branchcode is there
                    ' The branch path reads BranchGLPL filtered to one branch and joins GLPL only
                    ' to take BalanceSheetType and SubGroupAuto; pending clearing is fixed at 0.
                    vrStr = "BranchGLPL"
                    If blnBalanceBeforePLInit = True Then
                        vrStr = "BranchGLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(vrStr, False) = False Then
                            vrStr = "BranchGLPL"
                        End If
                    End If
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strQuery = "Create Table " & strTableName & " AS " & _
                            "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, NVL(G.ContraAcno,0) as ContraAcno, " & _
                            "0 as pclg, g.ClosingBalance as rbal,g.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto  " & _
                            " From " & vrStr & " G, accounts a, GLPL G2 " & _
                            "where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 2 " & _
                            "and NVL(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode)
                    Else
                        strQuery = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                          "isnull(G.ContraAcno,0) as ContraAcno, " & _
                          "0 as pclg, g.ClosingBalance as rbal,g.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto   into " & strTableName & " From " & vrStr & " G, accounts a, GLPL G2 " & _
                          "where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 2 " & _
                          "and IsNull(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode)
                    End If
                End If

                ' The currency filter is appended after the WHERE clause, so it applies to
                ' whichever query was built above. It is skipped when consolidating, because all
                ' currencies are then converted. Single quotes in the code are doubled inside the
                ' literal.
                If pConsolidated = False And pCurrencyCode <> "" Then
                    strQuery = strQuery & " And (UPPER(a.currencycode)='" & Trim(pCurrencyCode.ToUpper().Replace("'", "''")) & "') "
                End If
                ExecuteQuery(strQuery, False, 180)
            End If


            'Generates data from Branches only if it is passed a Date and it is not Working Date
            'Generating Trial Balance Data
            If IsDate(pDate) AndAlso (IsDBNull(vTmpDate) OrElse pDate <> vTmpDate) Then
                ' The historical all-branch path takes closing and opening balances from Balances
                ' rows whose trndate equals pDate, matched on account and branch, so a date with
                ' no Balances rows gives an empty staging table.
                If IsNothing(pBranchCode) Then
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strQuery = "Create Table " & strTableName & " AS " & _
                          "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno,  NVL(G.ContraAcno,0) as ContraAcno, " & _
                          " 0 as pclg,  b.closingbalance as rbal, b.openingbalance as opBal, G.BalanceSheetType, G.SubGroupAuto  " & _
                          "from GLPL G, accounts a, Balances b " & _
                          " where a.acno = g.acno and a.actype = 2 and NVL(a.status,0) <> 9 " & _
                          " and a.acno = b.acno and g.branchcode = b.branchcode " & _
                          " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                    Else
                        strQuery = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno,  isnull(G.ContraAcno,0) as ContraAcno, " & _
                          " 0 as pclg,  b.closingbalance as rbal, b.openingbalance as opBal, G.BalanceSheetType, G.SubGroupAuto into " & strTableName & " from GLPL G, accounts a, Balances b " & _
                          " where a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9 " & _
                          " and a.acno = b.acno and g.branchcode = b.branchcode " & _
                          " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                    End If

                    ' When the year copy GLPL plus year exists, the query above is replaced
                    ' entirely: rbal comes from that table's Clearbalance, while opBal still comes
                    ' from Balances for pDate.
                    If blnBalanceBeforePLInit = True Then
                        vrStr = "GLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(vrStr, False) = True Then
                            If DBType = DataBaseTypeEnum.Oracle Then
                                strQuery = "Create Table " & strTableName & " AS " & _
                                "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno,  NVL(G.ContraAcno,0) as ContraAcno, " & _
                                " 0 as pclg,  G.Clearbalance as rbal, b.openingbalance as opBal, G.BalanceSheetType, G.SubGroupAuto  " & _
                                "from " & vrStr & " G, Accounts a, Balances b " & _
                                " where a.acno = g.acno and a.actype = 2 and NVL(a.status,0) <> 9 " & _
                                " and a.acno = b.acno and g.branchcode = b.branchcode " & _
                                " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                            Else
                                strQuery = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno,  isnull(G.ContraAcno,0) as ContraAcno, " & _
                                " 0 as pclg,  G.Clearbalance as rbal, b.openingbalance as opBal, G.BalanceSheetType, G.SubGroupAuto into " & strTableName & " from " & vrStr & " G, Accounts a, Balances b " & _
                                " where a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9 " & _
                                " and a.acno = b.acno and g.branchcode = b.branchcode " & _
                                " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                            End If
                        End If
                    End If

                    ' The filter is added before ORDER BY so that it stays inside the WHERE
                    ' clause.
                    If pConsolidated = False And pCurrencyCode <> "" Then
                        strQuery = strQuery & " And (UPPER(a.currencycode)='" & Trim(pCurrencyCode.ToUpper().Replace("'", "''")) & "') "
                    End If
                    strQuery = strQuery & " order by G.Acno, G.BranchCode "

                Else
                    ' The branch historical path matches Balances on both the branch code and
                    ' pDate, and joins GLPL for the classification columns.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strQuery = "Create Table " & strTableName & " AS " & _
                          "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                          " NVL(G.ContraAcno,0) as ContraAcno, " & _
                          " 0 as pclg, b.ClosingBalance as rbal,b.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto   " & _
                          " From BranchGLPL G, accounts a , Balances b, GLPL G2 " & _
                          " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 2 " & _
                          " and g.acno = b.acno " & _
                          " and NVL(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode) & _
                          " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' " & _
                          " and b.branchcode = " & CLng(pBranchCode)

                    Else
                        strQuery = " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                          " isnull(G.ContraAcno,0) as ContraAcno, " & _
                          " 0 as pclg, b.ClosingBalance as rbal,b.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto    into " & strTableName & " From BranchGLPL G, accounts a , Balances b, GLPL G2 " & _
                          " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 2 " & _
                          " and g.acno = b.acno " & _
                          " and IsNull(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode) & _
                          " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' " & _
                          " and b.branchcode = " & CLng(pBranchCode)
                    End If


                    ' When the branch year copy exists, this replacement drops the Balances join,
                    ' so both rbal and opBal come from that year table whatever day pDate falls
                    ' on.
                    If blnBalanceBeforePLInit = True Then
                        vrStr = "BranchGLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(vrStr, False) = True Then
                            If DBType = DataBaseTypeEnum.Oracle Then
                                strQuery = "Create Table " & strTableName & " AS " & _
                                  "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                  " NVL(G.ContraAcno,0) as ContraAcno, " & _
                                  " 0 as pclg, G.ClosingBalance as rbal,G.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto   " & _
                                  " From " & vrStr & " G, accounts a, GLPL G2 " & _
                                  " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 2 " & _
                                  " and NVL(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode)


                            Else
                                strQuery = " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                  " isnull(G.ContraAcno,0) as ContraAcno, " & _
                                  " 0 as pclg, G.ClosingBalance as rbal,G.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto    into " & strTableName & " From " & vrStr & " G, accounts a, GLPL G2 " & _
                                  " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 2 " & _
                                  " and IsNull(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode)

                            End If
                        End If
                    End If


                    If pConsolidated = False And pCurrencyCode <> "" Then
                        strQuery = strQuery & " And (UPPER(a.currencycode)='" & Trim(pCurrencyCode.ToUpper().Replace("'", "''")) & "') "
                    End If
                    strQuery = strQuery & " order by G.Acno, G.BranchCode "

                End If

                ExecuteQuery(strQuery, False, 180)
            End If
            '
            If pConsolidated = True And Trim(pConsoleCurrency) <> "" Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    Dim strTableToUse As String = ""
                    vCCY = "currency"
                    ' Away from the working date, rates come from the currencyhistory rows for
                    ' pDate; on the working date they come from the current currency table.
                    If IsDBNull(vTmpDate) OrElse pDate <> CDate(vTmpDate) Then
                        vCCY = "currencyhistory"
                        strTableToUse = " where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If

                    ' This is a correlated update. The IN filter limits it to rows whose account
                    ' currency has a rate row, so other rows keep their amounts instead of being
                    ' set to null. Each result is rounded to 4 decimals.
                    strQuery = "update " & strTableName & " t set (rbal,pclg,opbal)=" & _
                               "(select round(t.rbal * c.notrate,4), round(t.pclg * c.notrate,4), round(t.opbal * c.notrate,4) from  accounts a," & _
                               " (select code,nvl(notrate,0) as notrate from " & vCCY & strTableToUse & ") c  where t.acno = a.acno and a.currencycode = c.code)" & _
                               " where t.acno in (select t.acno from " & _
                               " accounts a, (select code,nvl(notrate,0) as notrate from " & vCCY & strTableToUse & _
                               ") c , " & strTableName & " t where t.acno = a.acno and a.currencycode = c.code) "

                    ExecuteQuery(strQuery, False, 180)

                    Dim vrwhere As String = ""
                    If IsDBNull(vTmpDate) OrElse pDate <> CDate(vTmpDate) Then vrwhere = " and applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"

                    ' NVL covers only a null rate: if no rate row matches pConsoleCurrency, the
                    ' subquery yields null and so do the amounts. The code is compared in upper
                    ' case.
                    strQuery = "update " & strTableName & " set rbal = round(rbal / " & _
                    "(select NVL(notrate,1) from " & vCCY & " where UPPER(code) = '" & pConsoleCurrency.ToUpper().Replace("'", "''") & "'" & vrwhere & "),4), pclg = round(pclg / " & _
                    "(select NVL(notrate,1) from " & vCCY & " where UPPER(code) = '" & pConsoleCurrency.ToUpper().Replace("'", "''") & "'" & vrwhere & "),4), opbal = round(opbal / " & _
                    "(select NVL(notrate,1) from " & vCCY & " where UPPER(code) = '" & pConsoleCurrency.ToUpper().Replace("'", "''") & "'" & vrwhere & "),4)"

                    ExecuteQuery(strQuery, False, 180)

                Else 'ie. For SQL Server
                    vCCY = "currency"
                    If IsDBNull(vTmpDate) OrElse pDate <> CDate(vTmpDate) Then
                        ' SQL Server copies the dated history rates into #TPLCCY123 and uses that
                        ' table only when ExecuteQuery reports more than zero rows; otherwise it
                        ' keeps the current currency rates. Dropping the table first avoids a name
                        ' clash on a repeat call in the same session.
                        DropTableExist("#TPLCCY123", False)
                        strQuery = "select code,isnull(notrate,0) as notrate into #TPLCCY123 from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                        If ExecuteQuery(strQuery, False, 180) > 0 Then vCCY = "#TPLCCY123"
                    End If

                    ' Unlike the Oracle branch there is no rounding here, and rows whose currency
                    ' has no rate are left untouched by the join.
                    strQuery = "update " & strTableName & " set rbal = t.rbal * c.notrate, pclg = t.pclg * c.notrate," & _
                                    " opbal = t.opbal * c.notrate from " & strTableName & " t, accounts a, " & _
                                    vCCY & " c where t.acno = a.acno and a.currencycode = c.code"

                    ExecuteQuery(strQuery, False, 180)

                    ' Here the target code is matched exactly, not in upper case.
                    strQuery = "update " & strTableName & " set rbal = rbal / " & _
                   "(select isnull(notrate,1) from " & vCCY & " where code = '" & pConsoleCurrency.Replace("'", "''") & "'), pclg = pclg / " & _
                   "(select isnull(notrate,1) from " & vCCY & " where code = '" & pConsoleCurrency.Replace("'", "''") & "'), opbal = opbal / " & _
                   "(select isnull(notrate,1) from " & vCCY & " where code = '" & pConsoleCurrency.Replace("'", "''") & "')"

                    ExecuteQuery(strQuery, False, 180)

                End If
            End If

            ' These class-level counters are reset before the side-building calls so numbering
            ' restarts on each call; lngSrNo goes on counting in the merge below.
            lngSrNo = 0
            mlgIncomeSrNo = 0

            ' Order matters: contra accounts are handled against the staged balances before the
            ' expense and income sides are built. The reads below take the main rows from
            ' strMainTable and the income rows from strDumyTableName.
            CheckContraAccountNew(True)
            CreateExpenseSideNew()
            CreateIncomeSideNew()
            resultDataTable = OpenDataTable("Select * from " & strMainTable & " Order By SrNo", strMainTable, False)
            workingDataTable = OpenDataTable("Select * from " & strDumyTableName & " Order By SrNo", strDumyTableName, False)

            If blnLandscape = False Then
                ' Portrait layout appends each income row after the existing rows with a fresh
                ' SrNo and Flag set to Income; null amounts in columns 2 to 4 and a null LineType
                ' become 0.
                For Each workingDataRow In workingDataTable.Rows
                    resultDataRow = resultDataTable.NewRow
                    lngSrNo = lngSrNo + 1
                    resultDataRow("Srno") = lngSrNo
                    resultDataRow(0) = workingDataRow(0)
                    resultDataRow(1) = workingDataRow(1)
                    resultDataRow(2) = IIf(IsDBNull(workingDataRow(2)), 0, workingDataRow(2))
                    resultDataRow(3) = IIf(IsDBNull(workingDataRow(3)), 0, workingDataRow(3))
                    resultDataRow(4) = IIf(IsDBNull(workingDataRow(4)), 0, workingDataRow(4))
                    resultDataRow("Flag") = "Income"
                    resultDataRow("LineType") = IIf(IsDBNull(workingDataRow("LineType")), 0, workingDataRow("LineType"))

                    resultDataTable.Rows.Add(resultDataRow)
                Next
            Else
                ' Landscape places the n-th income row in columns 5 to 9 of the n-th result row.
                ' Example: with 3 expense rows and 5 income rows, income rows 1 to 3 fill rows 0
                ' to 2. Income rows 4 and 5 each add a filler row keyed 9999999, with a blank name
                ' and zero amounts.
                For Each workingDataRow In workingDataTable.Rows
                    If resultDataTable.Rows.Count = lTmpRecords Then
                        resultDataRow = resultDataTable.NewRow
                        resultDataTable.Rows.Add(resultDataRow)
                        lngSrNo = lngSrNo + 1
                        resultDataRow("Srno") = lngSrNo
                        resultDataRow(0) = 9999999
                        resultDataRow(1) = " "
                        resultDataRow(2) = 0
                        resultDataRow(3) = 0
                        resultDataRow(4) = 0
                    Else
                        resultDataRow = resultDataTable.Rows(lTmpRecords)
                    End If
                    resultDataRow(5) = workingDataRow(0)
                    resultDataRow(6) = workingDataRow(1)
                    resultDataRow(7) = IIf(IsDBNull(workingDataRow(2)), 0, workingDataRow(2))
                    resultDataRow(8) = IIf(IsDBNull(workingDataRow(3)), 0, workingDataRow(3))
                    resultDataRow(9) = IIf(IsDBNull(workingDataRow(4)), 0, workingDataRow(4))
                    lTmpRecords = lTmpRecords + 1
                    If lTmpRecords < resultDataTable.Rows.Count Then
                        resultDataRow = resultDataTable.Rows(lTmpRecords)
                    Else
                        resultDataRow = resultDataTable.NewRow
                    End If
                Next
            End If

            ' The merged rows must be written back here, because the result is read again from
            ' strMainTable rather than returned from resultDataTable.
            UpdateDataTableOpenConn(resultDataTable)
            ' Ordering by Flag first keeps the rows of each Flag value together, each group in
            ' SrNo order.
            dtProfitLoss = OpenDataTable("Select * from " & strMainTable & " Order By Flag,SrNo", strMainTable, False)
            Return dtProfitLoss
        Catch ex As Exception
            ' Errors are wrapped with the method and module name and rethrown; the Finally block
            ' still runs.
            Throw basGen.LANVOVEXError(ex, "GenerateProfitLossNew", gModuleName, True)
        Finally
            ' Only tables whose names lack # (the Oracle ones) are dropped. dtProfitLoss is
            ' already loaded into memory, so dropping strMainTable does not affect the returned
            ' data.
            If strTableName IsNot Nothing AndAlso Not strTableName.StartsWith("#") Then DropTableExist(strTableName, True)
            If strDumyTableName IsNot Nothing AndAlso Not strDumyTableName.StartsWith("#") Then DropTableExist(strDumyTableName, True)
            If strMainTable IsNot Nothing AndAlso Not strMainTable.StartsWith("#") Then DropTableExist(strMainTable, True)
            cnClose()
            ' The returned dtProfitLoss is not among the tables cleared and disposed here.
            If Not dtBranches Is Nothing Then
                dtBranches.Clear()
                dtBranches.Dispose()
                dtBranches = Nothing
            End If
            If Not resultDataTable Is Nothing Then
                resultDataTable.Clear()
                resultDataTable.Dispose()
                resultDataTable = Nothing
            End If
            If Not workingDataTable Is Nothing Then
                workingDataTable.Clear()
                workingDataTable.Dispose()
                workingDataTable = Nothing
            End If
        End Try
    End Function

End Class
