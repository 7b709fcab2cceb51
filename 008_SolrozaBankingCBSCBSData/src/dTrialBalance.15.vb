' Builds a profit and loss report as a DataTable for a given date, for all branches or one branch,
' optionally filtered to one currency or converted into a single consolidation currency. On SQL
' Server with the stored-procedure option on, the whole job goes to a stored procedure. Otherwise
' inline SQL fills a work table of balances, converts it when consolidating, and then
' CreateExpenseSide and CreateIncomeSide build the expense and income tables. The income rows are
' merged into the main table, written back and reread. Table names and serial counters are class
' fields shared with the helper methods, so the order of steps matters.
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSLogic
Partial Public Class dTrialBalance
    Inherits DataCommon

#Region " Methods "

    ''' <summary>
    ''' Returns the report rows ordered by Flag and then SrNo. A Nothing pBranchCode reads the
    ''' bank-wide GL tables, and a branch code of 0 reads the branch tables without a branch filter.
    ''' pCurrencyCode filters by currency only when pConsolidated is False. blnLandscape chooses
    ''' between appending income rows below the expense rows and placing them beside them. Any
    ''' exception is wrapped by LANVOVEXError and rethrown. The Finally block drops the
    ''' non-temporary work tables and disposes the local DataTables.
    ''' </summary>
    Public Function GenerateProfitLoss(ByVal pDate As Date, Optional ByVal pBranchCode As Object = Nothing, Optional ByVal pCurrencyCode As String = "", Optional ByRef pConsolidated As Boolean = False, Optional ByRef pConsoleCurrency As String = "", Optional ByVal blnLandscape As Boolean = False) As DataTable
        Dim strTable As String = ""
        Dim strCCY As String = ""
        Dim dsWork As DataTable
        Dim dsProfitLoss As DataTable
        Dim dsGLProfitLoss As DataTable
        Dim drNew As DataRow
        Dim drGL As DataRow
        Dim StoredProcedure As Boolean = False
        Dim paramList() As SqlParameter

        Try
            ' The stored-procedure shortcut is taken only on SQL Server. On Oracle, or when the
            ' option is off, execution falls through to the inline SQL path below.
            StoredProcedure = ExecuteByStoredProcedure(StoredProcedureType.VSTL_REPProfitLoss)
            If StoredProcedure = True Then
                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    ' ReDim with an upper bound of 7 gives eight slots, indices 0 to 7, one for
                    ' each procedure parameter. The last two pass the class-level flags
                    ' blnBalanceBeforePLInit and bTrialBalForAllBranches.
                    ReDim paramList(7)
                    paramList(0) = GetDBParameterWithoutCMD("@Date", System.Data.DbType.Date, pDate, ParameterDirection.Input)
                    paramList(1) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int16, pBranchCode, ParameterDirection.Input)
                    paramList(2) = GetDBParameterWithoutCMD("@CurrencyCode", System.Data.DbType.String, pCurrencyCode, ParameterDirection.Input)
                    paramList(3) = GetDBParameterWithoutCMD("@Consolidated", System.Data.DbType.Byte, pConsolidated, ParameterDirection.Input)
                    paramList(4) = GetDBParameterWithoutCMD("@ConsoleCurrency", System.Data.DbType.String, pConsoleCurrency, ParameterDirection.Input)
                    paramList(5) = GetDBParameterWithoutCMD("@blnLandscape", System.Data.DbType.Byte, blnLandscape, ParameterDirection.Input)
                    paramList(6) = GetDBParameterWithoutCMD("@blnBalanceBeforePLInit", System.Data.DbType.Byte, blnBalanceBeforePLInit, ParameterDirection.Input)
                    paramList(7) = GetDBParameterWithoutCMD("@bTrialBalForAllBranches", System.Data.DbType.Byte, bTrialBalForAllBranches, ParameterDirection.Input)
                    If blnLandscape = False Then
                        ' Returning here still runs the Finally block, which closes the connection
                        ' and drops any table names still held in the class fields.
                        Return OpenDataTableWithStoredProc("VSTL_REPProfitLoss", paramList, False, 0, True)
                    Else
                        Return OpenDataTableWithStoredProc("VSTL_REPProfitLossLandScape", paramList, False, 0, True)
                    End If
                End If
            End If

            ' vrDate stays DBNull unless the bank parameters return exactly one row. A DBNull
            ' vrDate sends the report down the historical-balance path below.
            Dim vrDate As Object = DBNull.Value
            Dim objBankPara As New dBankParameters
            dsGLProfitLoss = objBankPara.GetRecord(Nothing)
            objBankPara = Nothing

            If Not dsGLProfitLoss Is Nothing Then
                If dsGLProfitLoss.Rows.Count = 1 Then
                    vrDate = dsGLProfitLoss.Rows(0).Item("WorkingDate")
                    ' The class-level vrWorkingDate is updated only when a single parameter row is
                    ' found. Otherwise it keeps whatever value it had before.
                    vrWorkingDate = vrDate
                Else
                    vrDate = DBNull.Value
                End If
            End If

            ' The work table names must be unique per run, so eight hex characters of a new GUID
            ' are added to them. On SQL Server a timestamp is also added, for example "#PL" plus
            ' 12 digits plus 8 hex characters. The "#" prefix makes SQL Server temporary tables,
            ' which the Finally block leaves alone. The Oracle names are ordinary tables, and the
            ' Finally block drops them.
            Dim handle As Guid = GUID.NewGuid()
            Dim strGuid As String = handle.ToString().Replace("-", "").Substring(0, 8)
            If DBType = DataBaseTypeEnum.Oracle Then
                strMainTable = "ProfitLoss" & strGuid.ToString
                strTableName = "PL" & strGuid.ToString
                strDumyTableName = "PLIncome" & strGuid.ToString
            Else
                strMainTable = "#ProfitLoss" & Now.ToString("ddMMyyhhmmss") & strGuid.ToString
                strTableName = "#PL" & Now.ToString("ddMMyyhhmmss") & strGuid.ToString
                strDumyTableName = "#PLIncome" & Now.ToString("ddMMyyhhmmss") & strGuid.ToString
            End If
            'Create Main Table

            If blnLandscape = False Then
                ' The main and work table names must already be set in the class fields, because
                ' CreateTableNew and CreateTable take no arguments. Which one runs follows the
                ' layout choice.
                CreateTableNew()
            Else
                CreateTable()
            End If

            ' The trial-balance date defaults to the working date, and a valid pDate then
            ' overrides it.
            vrTrialBalDate = vrWorkingDate

            If IsDate(pDate) Then
                vrTrialBalDate = pDate
            End If

            ' The current-balance path runs when pDate equals the stored working date. Its
            ' condition is the opposite of the one at the historical block below, so for a valid
            ' pDate exactly one of the two blocks builds strTableName.
            If Not IsDate(pDate) OrElse (Not IsDBNull(vrDate) AndAlso IsDate(pDate) AndAlso pDate = vrDate) Then
                'for today's date
                Dim strSql As String
                ' Without a branch code, balances come from GLPL. There rbal is the clear balance
                ' and pclg is the pending clearing amount, with nulls turned into 0 by NVL or
                ' isnull.
                If IsNothing(pBranchCode) Then
                    'Insert Data in G/L TB Table
                    strCCY = "GLPL"
                    ' When blnBalanceBeforePLInit is set, the query reads a per-year copy named
                    ' GLPL followed by the four-digit year of pDate. It falls back to plain GLPL
                    ' if that table does not exist.
                    If blnBalanceBeforePLInit = True Then
                        strCCY = "GLPL" & pDate.ToString("yyyy")
                        If Not CheckTableExists(strCCY, False) Then
                            strCCY = "GLPL"
                        End If
                    End If
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strSql = "Create Table " & strTableName & " AS Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, NVL(G.ContraAcno,0) as ContraAcno, NVL(g.PendingClg,0) as pclg, NVL(g.ClearBalance,0) as rbal," & _
                            "a.OpeningBalance as opBal from " & strCCY & " G, accounts a where a.acno = g.acno and a.actype = 2 and NVL(a.status,0) <> 9"
                    Else
                        strSql = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, isnull(G.ContraAcno,0) as ContraAcno, isnull(g.PendingClg,0) as pclg, isnull(g.ClearBalance,0) as rbal," & _
                         "a.OpeningBalance as opBal into " & strTableName & " from " & strCCY & " G, accounts a where a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9"
                    End If
                Else

                    ' For a branch request the source is BranchGLPL, or its per-year copy under
                    ' the same fallback rule. pclg is fixed at 0 and rbal is the closing balance.
                    strCCY = "BranchGLPL"
                    If blnBalanceBeforePLInit = True Then
                        strCCY = "BranchGLPL" & pDate.ToString("yyyy")
                        If Not CheckTableExists(strCCY, False) Then
                            strCCY = "BranchGLPL"
                        End If
                    End If
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' A branch code of 0 keeps every branch's rows. Any other value restricts
                        ' the rows to that BranchCode.
                        If pBranchCode <> 0 Then
                            strSql = "Create Table " & strTableName & " AS " & _
                                "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, NVL(G.ContraAcno,0) as ContraAcno, 0 as pclg, g.ClosingBalance as rbal,g.OpeningBalance as opBal " & _
                                " From " & strCCY & " G, accounts a where a.acno = g.acno and a.actype = 2 and NVL(a.status,0) <> 9 and g.BranchCode = " & pBranchCode
                        Else
                            strSql = "Create Table " & strTableName & " AS " & _
                                "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, NVL(G.ContraAcno,0) as ContraAcno, 0 as pclg, g.ClosingBalance as rbal,g.OpeningBalance as opBal " & _
                                " From " & strCCY & " G, accounts a where a.acno = g.acno and a.actype = 2 and NVL(a.status,0) <> 9 "
                        End If
                    Else
                        If pBranchCode <> 0 Then
                            strSql = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, isnull(G.ContraAcno,0) as ContraAcno, 0 as pclg, g.ClosingBalance as rbal,g.OpeningBalance as opBal  into " & strTableName & " From " & _
                                strCCY & " G, accounts a where a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9 and g.BranchCode = " & pBranchCode
                        Else
                            strSql = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, isnull(G.ContraAcno,0) as ContraAcno, 0 as pclg, g.ClosingBalance as rbal,g.OpeningBalance as opBal  into " & strTableName & " From " & _
                                strCCY & " G, accounts a where a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9 "
                        End If
                    End If
                End If

                'For All Currency
                If pConsolidated <> True And pCurrencyCode <> "" Then
                    ' The currency filter is appended as another AND on the statement's WHERE
                    ' clause. It keeps rows in the chosen currency plus rows whose account number
                    ' has last six digits divisible by 100. For example, account 12345600 gives
                    ' 345600, then 600 modulo 1000, then 0 modulo 100, so that row is kept
                    ' whatever its currency. Quotes in the code are doubled before it is placed in
                    ' the SQL text.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strSql = strSql & " And (UPPER(a.currencycode)='" & Replace(Trim(pCurrencyCode.ToUpper()), "'", "''") & "' or Mod(Cast(g.acno-(floor(g.acno/1000000)*1000000) as Number),1000)=0 or Mod(Mod(Cast(g.acno-(floor(g.acno/1000000)*1000000) as Number),1000),100)=0)"
                    Else
                        strSql = strSql & " And (a.currencycode='" & Replace(Trim(pCurrencyCode), "'", "''") & "' or convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000=0 or (convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000)%100=0)"
                    End If
                End If
                ' One statement both creates and fills strTableName: CREATE TABLE AS SELECT on
                ' Oracle, and SELECT INTO on SQL Server. The timeout is 180.
                ExecuteQuery(strSql, False, 180)
            End If

            ' The historical path runs when the working date is unknown or differs from pDate. It
            ' reads closing and opening balances from Balances rows whose trndate equals pDate.
            If (IsDate(pDate)) And (IsDBNull(vrDate) OrElse pDate <> vrDate) Then
                'for other than today's date
                Dim strSql As String
                If IsNothing(pBranchCode) Then
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strSql = "Create Table " & strTableName & " AS " & _
                                "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                " NVL(G.ContraAcno,0) as ContraAcno, 0 as pclg, " & _
                                " NVL(b.closingbalance,0) as rbal, b.OpeningBalance as opBal " & _
                                " from GLPL G, accounts a , Balances b " & _
                                " where a.acno = g.acno and a.actype = 2 and NVL(a.status,0) <> 9 " & _
                                " and a.acno = b.acno and g.branchcode = b.branchcode " & _
                                " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                    Else
                        strSql = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                               " isnull(G.ContraAcno,0) as ContraAcno, 0 as pclg, " & _
                               " isnull(b.closingbalance,0) as rbal, b.OpeningBalance as opBal into " & strTableName & " from GLPL G, accounts a , Balances b " & _
                               " where a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9 " & _
                               " and a.acno = b.acno and g.branchcode = b.branchcode " & _
                               " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                    End If

                    ' If the per-year GLPL copy exists, it replaces the query just built. rbal
                    ' then comes from that table's ClearBalance, while the opening balance is
                    ' still taken from Balances for pDate. If the copy is absent, the
                    ' Balances-based query stays.
                    If blnBalanceBeforePLInit = True Then
                        strCCY = "GLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(strCCY, False) Then
                            If DBType = DataBaseTypeEnum.Oracle Then
                                strSql = "Create Table " & strTableName & " AS " & _
                                      "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                             " NVL(G.ContraAcno,0) as ContraAcno, 0 as pclg, " & _
                             " NVL(G.ClearBalance,0) as rbal, B.OpeningBalance as opBal " & _
                             " from " & strCCY & " G, accounts a , Balances b " & _
                             " where a.acno = g.acno and a.actype = 2 and NVL(a.status,0) <> 9 " & _
                                " and a.acno = b.acno and g.branchcode = b.branchcode " & _
                            " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                            Else
                                strSql = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                              " isnull(G.ContraAcno,0) as ContraAcno, 0 as pclg, " & _
                              " isnull(G.ClearBalance,0) as rbal, B.OpeningBalance as opBal into " & strTableName & " from " & strCCY & " G, accounts a , Balances b " & _
                              " where a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9 " & _
                              " and a.acno = b.acno and g.branchcode = b.branchcode " & _
                              " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                            End If
                        End If
                    End If

                Else
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strSql = "Create Table " & strTableName & " AS " & _
                                "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                " NVL(G.ContraAcno,0) as ContraAcno, 0 as pclg, " & _
                                " b.ClosingBalance as rbal,b.OpeningBalance as opBal " & _
                                " From BranchGLPL G, accounts a, balances b " & _
                                " where a.acno = g.acno and a.actype = 2 " & _
                                " and NVL(a.status,0) <> 9 and g.BranchCode = " & pBranchCode & _
                            " and a.acno = b.acno and g.branchcode = b.branchcode " & _
                            " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' " & _
                            " and b.branchcode = " & pBranchCode
                    Else
                        strSql = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                                " isnull(G.ContraAcno,0) as ContraAcno, 0 as pclg, " & _
                                " b.ClosingBalance as rbal,b.OpeningBalance as opBal  into " & strTableName & " From BranchGLPL G, accounts a, balances b " & _
                                " where a.acno = g.acno and a.actype = 2 " & _
                                " and IsNull(a.status,0) <> 9 and g.BranchCode = " & pBranchCode & _
                            " and a.acno = b.acno and g.branchcode = b.branchcode " & _
                            " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' " & _
                            " and b.branchcode = " & pBranchCode
                    End If

                    ' With the per-year BranchGLPL copy present, both balances come straight from
                    ' that table and Balances is not joined. In that case pDate only selects which
                    ' year's table is read.
                    If blnBalanceBeforePLInit = True Then
                        strCCY = "BranchGLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(strCCY, False) Then
                            If DBType = DataBaseTypeEnum.Oracle Then
                                strSql = "Create Table " & strTableName & " AS " & _
                    "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                             " NVL(G.ContraAcno,0) as ContraAcno, 0 as pclg, " & _
                             " G.ClosingBalance as rbal,G.OpeningBalance as opBal " & _
                             " From " & strCCY & " G, accounts a " & _
                             " where a.acno = g.acno and a.actype = 2 " & _
                            " and NVL(a.status,0) <> 9 and g.BranchCode = " & pBranchCode & _
                                " and g.branchcode = " & pBranchCode

                            Else
                                strSql = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " & _
                 " isnull(G.ContraAcno,0) as ContraAcno, 0 as pclg, " & _
                 " G.ClosingBalance as rbal,G.OpeningBalance as opBal  into " & strTableName & " From " & strCCY & " G, accounts a " & _
                 " where a.acno = g.acno and a.actype = 2 " & _
                " and IsNull(a.status,0) <> 9 and g.BranchCode = " & pBranchCode & _
                    " and g.branchcode = " & pBranchCode
                            End If
                        End If
                    End If
                End If
                'For All Currency
                If pConsolidated <> True And pCurrencyCode <> "" Then
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strSql = strSql & " And (UPPER(a.currencycode)='" & Replace(Trim(pCurrencyCode.ToUpper()), "'", "''") & "' or Mod(Cast(g.acno-(floor(g.acno/1000000)*1000000) as Number),1000)=0 or Mod(Mod(Cast(g.acno-(floor(g.acno/1000000)*1000000) as Number),1000),100)=0)"
                    Else
                        strSql = strSql & " And (a.currencycode='" & Replace(Trim(pCurrencyCode), "'", "''") & "' or convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000=0 or (convert(int,g.acno-(floor(g.acno/1000000)*1000000))%1000)%100=0)"
                    End If
                End If
                ' The ORDER BY is appended after any currency filter, because it must come last in
                ' the statement.
                strSql = strSql & " order by G.Acno, G.BranchCode "
                ExecuteQuery(strSql, False, 180)
            End If

            ' Consolidation converts every balance column in two passes. First each value is
            ' multiplied by its account currency's notrate, then it is divided by the
            ' consolidation currency's notrate. For example, an rbal of 100 at notrate 3 becomes
            ' 300, and with a consolidation rate of 1.5 it ends at 200.
            If pConsolidated = True And Trim(pConsoleCurrency) <> "" Then
                Dim strSql As String
                Dim strConsoleCurrency As String = Replace(pConsoleCurrency, "'", "''")
                If DBType = DataBaseTypeEnum.Oracle Then
                    Dim strCCYTableCondition As String = ""
                    strTable = "currency"
                    ' Current rates come from currency when pDate is the working date. Otherwise
                    ' they come from currencyhistory rows whose applcableratedate is pDate. OrElse
                    ' keeps CDate from being called on a DBNull working date.
                    If IsDBNull(vrDate) OrElse pDate <> CDate(vrDate) Then
                        strTable = "currencyhistory"
                        strCCYTableCondition = " where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If
                    ' Oracle's correlated UPDATE rounds to 4 decimals. The outer IN clause limits
                    ' the update to rows whose account currency has a rate, so unmatched rows keep
                    ' their values.
                    strSql = "update " & strTableName & " t set (rbal,pclg,opbal)=(select round(t.rbal * c.notrate,4), round(t.pclg * c.notrate,4), round(t.opbal * c.notrate,4)" & _
                       " from  accounts a, (select code,nvl(notrate,0) as notrate from " & strTable & strCCYTableCondition & ") c  where t.acno = a.acno and a.currencycode = c.code)" & _
                       " where t.acno in (select t.acno from  accounts a, (select code,nvl(notrate,0) as notrate from " & strTable & strCCYTableCondition & ") c , " & strTableName & " t where t.acno = a.acno and a.currencycode = c.code) "
                    ExecuteQuery(strSql, False, 180)

                    strCCYTableCondition = ""
                    If IsDBNull(vrDate) OrElse pDate <> CDate(vrDate) Then
                        strCCYTableCondition = " and applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If
                    ' Three copies of the rate subquery are needed because each balance column is
                    ' divided separately. The date condition is rebuilt with "and" here, since
                    ' these subqueries already have a WHERE on code.
                    strSql = "update " & strTableName & " set rbal = round(rbal / (select NVL(notrate,1) from " & strTable & " where UPPER(code) = '" & strConsoleCurrency.ToUpper() & "'" _
                             & strCCYTableCondition & "),4), pclg = round(pclg / (select NVL(notrate,1) from " & strTable & " where UPPER(code) = '" & strConsoleCurrency.ToUpper() & "'" _
                             & strCCYTableCondition & "),4), opbal = round(opbal / (select NVL(notrate,1) from " & strTable & " where UPPER(code) = '" & strConsoleCurrency.ToUpper() & "'" _
                             & strCCYTableCondition & "),4)"
                    ExecuteQuery(strSql, False, 180)
                Else
                    strTable = "currency"
                    If IsDBNull(vrDate) OrElse pDate <> CDate(vrDate) Then
                        ' The day's historical rates are copied into #TPLCCY123, and any earlier
                        ' copy is dropped first. That table is used only if the copy affected at
                        ' least one row. Otherwise the current currency table stays as the rate
                        ' source.
                        DropTableExist("#TPLCCY123", False)
                        strSql = "select code,isnull(notrate,0) as notrate into #TPLCCY123 from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                        If ExecuteQuery(strSql, False, 180) > 0 Then
                            strTable = "#TPLCCY123"
                        End If
                    End If
                    ' SQL Server's UPDATE ... FROM join changes only the rows whose account
                    ' currency appears in the rate table. Unlike the Oracle branch, no rounding is
                    ' applied.
                    strSql = "update " & strTableName & " set rbal = t.rbal * c.notrate, pclg = t.pclg * c.notrate, opbal = t.opbal * c.notrate" & _
                       " from " & strTableName & " t, accounts a, " & strTable & " c where" & _
                       " t.acno = a.acno and a.currencycode = c.code"
                    ExecuteQuery(strSql, False, 180)

                    strSql = "update " & strTableName & " set rbal = rbal / (select isnull(notrate,1) from " & strTable & " where code = '" & strConsoleCurrency & "'), pclg = pclg / (select isnull(notrate,1) from " & strTable & " where code = '" & strConsoleCurrency & "'), opbal = opbal / (select isnull(notrate,1) from " & strTable & " where code = '" & strConsoleCurrency & "')"
                    ExecuteQuery(strSql, False, 180)
                End If
            End If
            ' Both serial counters are class fields and must be zero before the expense and income
            ' sides are built. The rows added below keep counting from whatever lngSrNo holds
            ' after those calls.
            lngSrNo = 0
            mlgIncomeSrNo = 0

            CreateExpenseSide()
            CreateIncomeSide()

            ' The main and income tables are read after CreateExpenseSide and CreateIncomeSide, so
            ' by then those calls must have filled strMainTable and strDumyTableName.
            dsProfitLoss = OpenDataTable("Select * from " & strMainTable & " Order By SrNo", strMainTable, False)
            dsWork = OpenDataTable("Select * from " & strDumyTableName & " Order By SrNo", strDumyTableName, False)

            If blnLandscape = False Then
                ' In portrait layout each income row is appended as a new row flagged "Income",
                ' with SrNo continuing from lngSrNo. Null amounts in columns 2 to 4 become 0, and
                ' a null LineType becomes 0.
                For Each drGL In dsWork.Rows
                    drNew = dsProfitLoss.NewRow
                    lngSrNo = lngSrNo + 1

                    drNew.Item("Srno") = lngSrNo
                    drNew.Item(0) = drGL.Item(0)
                    drNew.Item(1) = drGL.Item(1)
                    drNew.Item(2) = IIf(IsDBNull(drGL.Item(2)) = True, 0, drGL.Item(2))
                    drNew.Item(3) = IIf(IsDBNull(drGL.Item(3)) = True, 0, drGL.Item(3))
                    drNew.Item(4) = IIf(IsDBNull(drGL.Item(4)) = True, 0, drGL.Item(4))
                    drNew.Item("Flag") = "Income"
                    drNew.Item("LineType") = IIf(IsDBNull(drGL.Item("LineType")) = True, 0, drGL.Item("LineType"))

                    dsProfitLoss.Rows.Add(drNew)
                Next
            Else
                ' In landscape layout, income row n goes into columns 5 to 9 of main-table row n,
                ' so the two sides sit side by side.
                Dim lgIndex As Long = 0
                For Each drGL In dsWork.Rows
                    ' When there are more income rows than expense rows, a filler row is added
                    ' with 9999999 in column 0, a blank name and zero amounts, to hold the extra
                    ' income entry.
                    If dsProfitLoss.Rows.Count = lgIndex Then
                        drNew = dsProfitLoss.NewRow
                        dsProfitLoss.Rows.Add(drNew)

                        lngSrNo = lngSrNo + 1
                        drNew.Item("Srno") = lngSrNo
                        drNew.Item(0) = 9999999
                        drNew.Item(1) = " "
                        drNew.Item(2) = 0
                        drNew.Item(3) = 0
                        drNew.Item(4) = 0
                    Else
                        drNew = dsProfitLoss.Rows(lgIndex)
                    End If
                    drNew.Item(5) = drGL.Item(0)
                    drNew.Item(6) = drGL.Item(1)
                    drNew.Item(7) = IIf(IsDBNull(drGL.Item(2)) = True, 0, drGL.Item(2))
                    drNew.Item(8) = IIf(IsDBNull(drGL.Item(3)) = True, 0, drGL.Item(3))
                    drNew.Item(9) = IIf(IsDBNull(drGL.Item(4)) = True, 0, drGL.Item(4))

                    ' lgIndex moves forward once per income row. The row is chosen again at the
                    ' top of the next pass, so the pick made here gets replaced.
                    lgIndex = lgIndex + 1
                    If lgIndex < dsProfitLoss.Rows.Count Then
                        drNew = dsProfitLoss.Rows(lgIndex)
                    Else
                        drNew = dsProfitLoss.NewRow
                    End If
                Next
            End If

            ' The new and changed rows are saved back to strMainTable. The table is then reread,
            ' so the returned data is ordered by Flag and SrNo. The reread completes before the
            ' Finally block drops the Oracle table.
            UpdateDataTableOpenConn(dsProfitLoss)
            Return OpenDataTable("Select * from " & strMainTable & " Order By Flag,SrNo", strMainTable, False)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateProfitLoss", gModuleName, True)
        Finally
            ' Only names without a "#" prefix, the Oracle ones, are dropped here. The SQL Server
            ' temporary tables are left in place, and the connection is closed right after.
            If Not strTableName Is Nothing Then If Not strTableName.StartsWith("#") Then DropTableExist(strTableName, True)
            If Not strDumyTableName Is Nothing Then If Not strDumyTableName.StartsWith("#") Then DropTableExist(strDumyTableName, True)
            If Not strMainTable Is Nothing Then If Not strMainTable.StartsWith("#") Then DropTableExist(strMainTable, True)
            cnClose()
            ' Each local DataTable is cleared and disposed when present. The returned table is a
            ' separate object from OpenDataTable, so this does not touch it.
            If Not dsGLProfitLoss Is Nothing Then
                dsGLProfitLoss.Clear()
                dsGLProfitLoss.Dispose()
                dsGLProfitLoss = Nothing
            End If
            If Not dsProfitLoss Is Nothing Then
                dsProfitLoss.Clear()
                dsProfitLoss.Dispose()
                dsProfitLoss = Nothing
            End If
            If Not dsWork Is Nothing Then
                dsWork.Clear()
                dsWork.Dispose()
                dsWork = Nothing
            End If
        End Try
    End Function

#End Region

End Class
