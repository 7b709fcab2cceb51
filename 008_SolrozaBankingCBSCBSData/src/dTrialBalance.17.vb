' Builds the figures for a trial balance. GetTblPL picks a ledger source from the date, branch and
' configuration flags and copies account-type-2 balances into a temporary table. When
' consolidating, it converts those balances into one currency, then returns total income and total
' expenditure and drops the table. AdjustCurrDiffInAcNo adds one balancing row to strMainTable
' when its two total columns differ. Proc_TrialBalance_SP runs the trial-balance stored procedure
' and reads the result through an adapter from GetDataAdapter. The class fields strMainTable,
' lngSrNo, blnBalanceBeforePLInit, bTrialBalForAllBranches and bInclExtensionCounter must be set
' before these methods run.
Option Strict Off
Option Explicit On

Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Data.OracleClient

Partial Public Class dTrialBalance
	Inherits DataCommon

#Region "Private Variables"

#End Region


    ''' <summary>
    ''' Sums MainTotal into dblCurrCredit and MainTotal1 into dblCurrDebit across strMainTable. If
    ''' the two differ, it inserts one row for the difference against pdblCurrAdjAcNo on the side
    ''' with the smaller total, so both column sums end up equal. Example: sums of 1000 and 950
    ''' insert 50 into MainTotal1, which leaves both sums at 1000.
    ''' </summary>
    Private Sub AdjustCurrDiffInAcNo(ByVal pdblCurrAdjAcNo As Double)
        Dim rsCurrAdjAcNo As DataTable
        Dim strQuery As String
        Dim dblCurrDebit As Decimal
        Dim dblCurrCredit As Decimal
        Try
            strQuery = " Select sum(MainTotal),sum(MainTotal1) from " & strMainTable
            rsCurrAdjAcNo = OpenDataTable(strQuery, strMainTable, False)
            ' When no row comes back, both totals keep their default of zero, so neither insert
            ' below runs.
            If (rsCurrAdjAcNo Is Nothing) Or (rsCurrAdjAcNo.Rows.Count <= 0) Then
            Else
                ' SUM over an empty table returns NULL, and IIf turns that into 0. Column 0
                ' (MainTotal) is taken as the credit total and column 1 (MainTotal1) as the debit
                ' total.
                dblCurrCredit = IIf(IsDBNull(rsCurrAdjAcNo.Rows(0)(0)), 0, rsCurrAdjAcNo.Rows(0)(0))
                dblCurrDebit = IIf(IsDBNull(rsCurrAdjAcNo.Rows(0)(1)), 0, rsCurrAdjAcNo.Rows(0)(1))
            End If
            ' The serial number advances even when the totals match and nothing is inserted, so
            ' lngSrNo can skip a value.
            lngSrNo = lngSrNo + 1

            ' Equal totals fall through both branches, and no adjustment row is written.
            If dblCurrCredit > dblCurrDebit Then
                ' The amount is always the positive difference. Credit is larger here, so the
                ' amount goes into the debit-side columns AcNo1, Particulars1 and MainTotal1.
                strQuery = " Insert into  " & strMainTable & " (AcNo1,Particulars1,MainTotal1,SrNo) values( " & pdblCurrAdjAcNo & " , 'Adjustment for Difference in Currency'  , " & (dblCurrCredit - dblCurrDebit) & "," & lngSrNo & ") "
                ExecuteQuery(strQuery, False, 180)
            ElseIf dblCurrCredit < dblCurrDebit Then
                strQuery = " Insert into " & strMainTable & " (AcNo,Particulars,MainTotal,SrNo) values( " & pdblCurrAdjAcNo & " , 'Adjustment for Difference in Currency'  , " & (dblCurrDebit - dblCurrCredit) & "," & lngSrNo & ") "
                ExecuteQuery(strQuery, False, 180)
            End If
        Catch ex As Exception
            ' Wraps the error with the method name and gModuleName and rethrows it, so the caller
            ' sees the failure.
            Throw LANVOVEXError(ex, "AdjustCurrDiffInAcNo", gModuleName, True)
        Finally
            ' Runs on success or failure and releases the DataTable read above.
            If Not rsCurrAdjAcNo Is Nothing Then
                rsCurrAdjAcNo.Clear()
                rsCurrAdjAcNo.Dispose()
                rsCurrAdjAcNo = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Executes the trial-balance stored procedure and returns its result as a DataTable.
    ''' blnLandscape selects which of the two procedures runs. Every argument is added as an input
    ''' parameter, so nothing is ever written back into the ByRef arguments.
    ''' </summary>
    Private Function Proc_TrialBalance_SP(ByVal pDate As Date, Optional ByVal pBranchCode As Object = Nothing, Optional ByRef pdblCurrRate As Double = 0, Optional ByRef pdblCurAdjAcNo As Double = 0, Optional ByRef pCurrencyCode As String = "", Optional ByRef pConsolidated As Boolean = False, Optional ByRef pConsoleCurrency As String = "", Optional ByRef pFiguresIn As Integer = 0, Optional ByRef pOffsiteBalance As Boolean = False, Optional ByVal blnLandscape As Boolean = False) As DataTable
        Dim cmdSP_TB As Common.DbCommand
        Dim cnSP_TB As Common.DbConnection
        Dim daSP_TB As Common.DbDataAdapter
        Dim dtSP_TBDetails As DataTable 'Final Data table to return
        Dim dtSP_TB As DataTable 'to fill the ds,if multiple stmts
        Dim blnFirstLoad As Boolean
        Dim sSQL As String = ""
        ' The table is created before Try, so the Fill below always has a target.
        dtSP_TB = New DataTable()
        Try
            cnSP_TB = cnOpenSP()
            cmdSP_TB = cnSP_TB.CreateCommand
            blnFirstLoad = True
            ' Allows the procedure 180 seconds, the same limit the ad hoc queries in this class
            ' pass to ExecuteQuery.
            cmdSP_TB.CommandTimeout = 180
            cmdSP_TB.CommandType = CommandType.StoredProcedure
            If Not blnLandscape Then
                ' The portrait procedure name; the landscape variant differs only by its suffix.
                cmdSP_TB.CommandText = "vstl_GetTrialBalnce"
            Else
                cmdSP_TB.CommandText = "vstl_GetTrialBalnceLandscape"
            End If
            cmdSP_TB.Parameters.Add(GetDBParameter(cmdSP_TB, "@Date", System.Data.DbType.DateTime, pDate, ParameterDirection.Input))
            cmdSP_TB.Parameters.Add(GetDBParameter(cmdSP_TB, "@BranchCode", System.Data.DbType.Int16, pBranchCode, ParameterDirection.Input))
            cmdSP_TB.Parameters.Add(GetDBParameter(cmdSP_TB, "@dblCurrRate", System.Data.DbType.Decimal, pdblCurrRate, ParameterDirection.Input))
            cmdSP_TB.Parameters.Add(GetDBParameter(cmdSP_TB, "@dblCurAdjAcNo", System.Data.DbType.Int64, pdblCurAdjAcNo, ParameterDirection.Input))
            cmdSP_TB.Parameters.Add(GetDBParameter(cmdSP_TB, "@CurrencyCode", System.Data.DbType.String, pCurrencyCode, ParameterDirection.Input))
            ' Boolean arguments are sent with Byte or Int16 types, except @blnLandscape, which
            ' uses DbType.Boolean.
            cmdSP_TB.Parameters.Add(GetDBParameter(cmdSP_TB, "@Consolidated", System.Data.DbType.Byte, pConsolidated, ParameterDirection.Input))
            cmdSP_TB.Parameters.Add(GetDBParameter(cmdSP_TB, "@ConsoleCurrency", System.Data.DbType.String, pConsoleCurrency, ParameterDirection.Input))
            cmdSP_TB.Parameters.Add(GetDBParameter(cmdSP_TB, "@FiguresIn", System.Data.DbType.Int16, pFiguresIn, ParameterDirection.Input))
            cmdSP_TB.Parameters.Add(GetDBParameter(cmdSP_TB, "@OffsiteBalance", System.Data.DbType.Int16, pOffsiteBalance, ParameterDirection.Input))
            cmdSP_TB.Parameters.Add(GetDBParameter(cmdSP_TB, "@blnLandscape", System.Data.DbType.Boolean, blnLandscape, ParameterDirection.Input))
            ' These last three values are class fields, not arguments of this method, so the
            ' caller must set them before the call.
            cmdSP_TB.Parameters.Add(GetDBParameter(cmdSP_TB, "@blnBalanceBeforePLInit", System.Data.DbType.Byte, blnBalanceBeforePLInit, ParameterDirection.Input))
            cmdSP_TB.Parameters.Add(GetDBParameter(cmdSP_TB, "@bTrialBalForAllBranches", System.Data.DbType.Byte, bTrialBalForAllBranches, ParameterDirection.Input))
            cmdSP_TB.Parameters.Add(GetDBParameter(cmdSP_TB, "@bInclExtensionCounter", System.Data.DbType.Byte, bInclExtensionCounter, ParameterDirection.Input))
            ' The adapter type follows DBType and wraps this command as its select command.
            daSP_TB = GetDataAdapter(cmdSP_TB)

            ' Fill reads the first result set the procedure returns into dtSP_TB.
            daSP_TB.Fill(dtSP_TB)
            If blnFirstLoad Then
                blnFirstLoad = False
            End If
            ' The same table instance is returned; nothing is copied.
            dtSP_TBDetails = dtSP_TB
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Proc_TrialBalance_SP", gModuleName, True)
        Finally
            ' Closes and disposes the connection, command and adapter on every path. The returned
            ' DataTable is left for the caller to release.
            If Not cnSP_TB Is Nothing Then
                If cnSP_TB.State = ConnectionState.Open Then
                    cnSP_TB.Close()
                End If
                cnSP_TB.Dispose()
                cnSP_TB = Nothing
            End If
            If Not cmdSP_TB Is Nothing Then
                cmdSP_TB.Dispose()
                cmdSP_TB = Nothing
            End If
            If Not daSP_TB Is Nothing Then
                daSP_TB.Dispose()
                daSP_TB = Nothing
            End If
        End Try
        ' This is reached only on success, because the Catch rethrows.
        Return dtSP_TBDetails
    End Function

    ''' <summary>
    ''' Creates the provider-specific data adapter matching DBType and hands it the command. For any
    ''' DBType outside the four listed, the SqlDataAdapter created first is returned with no command
    ''' attached.
    ''' </summary>
    Private Function GetDataAdapter(ByVal cmd As Common.DbCommand) As Common.DbDataAdapter
        Dim daAdapter As Common.DbDataAdapter
        Try
            daAdapter = New SqlClient.SqlDataAdapter
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                ' Each branch replaces the placeholder adapter with one built around cmd.
                daAdapter = New SqlClient.SqlDataAdapter(cmd)
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                daAdapter = New OracleClient.OracleDataAdapter(cmd)
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.ODBC Then
                daAdapter = New Odbc.OdbcDataAdapter(cmd)
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.OleDb Then
                daAdapter = New OleDb.OleDbDataAdapter(cmd)
            End If
            Return daAdapter
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataAdapter", gModuleName, True)
        Finally
            ' Clearing the local here does not affect the caller, because the Return value has
            ' already been evaluated.
            daAdapter = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Copies balances of account type 2, excluding status 9, into a temporary table. It optionally
    ''' converts them to one currency and returns a single row holding Expence (the negated sum of
    ''' rbal+pclg over expenditure accounts) and Income (the same sum over income accounts).
    ''' </summary>
    Private Function GetTblPL(ByVal pDate As Date, ByVal vHoWorkingDate As Date, ByVal pBranchCode As Object, ByVal pConsolidated As Boolean, ByVal pCurrencyCode As String, ByVal pConsoleCurrency As String) As DataTable
        Dim rsTemp As DataTable
        Dim strQuery As String, strTblName As String, blnIsCurrWorkDate As Boolean, strTempTable As String
        Try
            ' Only the exact setting "1" switches the source to the V-prefixed tables. A missing
            ' or different value keeps the flag False.
            If ConfigurationManager.AppSettings.Get("OnlineTB") = "1" Then
                blnIsCurrWorkDate = True
            End If
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' The name carries a random suffix, so separate runs do not share it. On Oracle it
                ' is an ordinary table, not a # temp table, and the drop in Finally removes it
                ' after the run.
                strTempTable = "PL" & Guid.NewGuid().ToString("N").Substring(0, 26)
            Else
                ' SQL Server uses a # temp table named from the current time to the second. The
                ' "hh" format is the 12-hour clock.
                strTempTable = "#PL" & Now.ToString("ddMMyyhhmmss")
            End If
            If Not IsDate(pDate) Or (IsDate(pDate) And pDate = vHoWorkingDate And Not IsDBNull(vHoWorkingDate)) Then
                ' With no branch code the balances come from the all-branch ledger table.
                ' Otherwise they come from the branch table, filtered to that branch.
                If IsNothing(pBranchCode) Then
                    If (blnIsCurrWorkDate) Then
                        strTblName = "VGLPL"
                    Else
                        strTblName = "GLPL"
                    End If
                    ' Switches to a year-suffixed table, for example GLPL2023 for a pDate in 2023.
                    ' If that table does not exist, the source falls back to the online or regular
                    ' table chosen above.
                    If blnBalanceBeforePLInit Then
                        strTblName = "GLPL" & pDate.ToString("yyyy")
                        'To check if the table exists
                        If Not CheckTableExists(strTblName, False) Then
                            If (blnIsCurrWorkDate) Then
                                strTblName = "VGLPL"
                            Else
                                strTblName = "GLPL"
                            End If
                        End If
                    End If
                    ' Oracle builds the table with CREATE TABLE AS and NVL; SQL Server uses SELECT
                    ' INTO and isnull. Both produce the same columns. Here rbal is ClearBalance
                    ' and pclg is PendingClg.
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        strQuery = "Create Table " & strTempTable & " AS Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, NVL(G.ContraAcno,0) as ContraAcno, NVL(g.PendingClg,0) as pclg, NVL(g.ClearBalance,0) as rbal, a.OpeningBalance as opBal,G.BalanceSheetType, G.SubGroupAuto from " & strTblName & " G, accounts a where a.acno = g.acno and a.actype = 2 and NVL(a.status,0) <> 9 "
                    Else
                        strQuery = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, isnull(G.ContraAcno,0) as ContraAcno, isnull(g.PendingClg,0) as pclg, isnull(g.ClearBalance,0) as rbal, a.OpeningBalance as opBal,G.BalanceSheetType, G.SubGroupAuto into " & strTempTable & " from " & strTblName & " G, accounts a where a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9 "
                    End If
                Else
                    ' The branch path takes rbal from ClosingBalance and sets pclg to 0.
                    ' BalanceSheetType and SubGroupAuto come from a join to GLPL (G2) on the
                    ' account number.
                    If (blnIsCurrWorkDate) Then
                        strTblName = "VBranchGLPL"
                    Else
                        strTblName = "BranchGLPL"
                    End If

                    If blnBalanceBeforePLInit Then
                        strTblName = "BranchGLPL" & pDate.ToString("yyyy")
                        'To check if the table exists
                        If Not CheckTableExists(strTblName, False) Then
                            If (blnIsCurrWorkDate) Then
                                strTblName = "VBranchGLPL"
                            Else
                                strTblName = "BranchGLPL"
                            End If
                        End If
                    End If
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        strQuery = "Create Table " & strTempTable & " AS Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, NVL(G.ContraAcno,0) as ContraAcno, 0 as pclg, g.ClosingBalance as rbal,g.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto  " _
                                        & " From " & strTblName & " G, accounts a, GLPL G2 where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 2 and NVL(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode)
                    Else
                        strQuery = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, isnull(G.ContraAcno,0) as ContraAcno, 0 as pclg, g.ClosingBalance as rbal,g.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto   into " & strTempTable _
                                                & " From " & strTblName & " G, accounts a, GLPL G2 where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode)
                    End If
                End If
                ' The currency filter applies only when not consolidating and a code is given. It
                ' compares upper-cased, trimmed codes, doubles any quote, and is appended to the
                ' existing WHERE clause.
                If Not (pConsolidated) And Not (pCurrencyCode = "") Then
                    strQuery &= " And (UPPER(a.currencycode)='" & Replace(Trim(pCurrencyCode.ToUpper), "'", "''") & "') "
                End If
                ExecuteQuery(strQuery, False, 180)
            End If

            ' For any date other than the working date, the balances come from the Balances rows
            ' whose trndate equals pDate, matched on account and branch.
            If IsDate(pDate) And (IsDBNull(vHoWorkingDate) Or Not (pDate = vHoWorkingDate)) Then
                If IsNothing(pBranchCode) Then
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        strQuery = "Create Table " & strTempTable & " AS Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " _
                                    & " NVL(G.ContraAcno,0) as ContraAcno, " _
                                     & " 0 as pclg, " _
                                        & " b.closingbalance as rbal, b.openingbalance as opBal, G.BalanceSheetType, G.SubGroupAuto " _
                                        & " from GLPL G, accounts a, Balances b " _
                                         & " where a.acno = g.acno and a.actype = 2 and NVL(a.status,0) <> 9 " _
                                            & " and a.acno = b.acno and g.branchcode = b.branchcode " _
                                                    & " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                    Else
                        strQuery = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " _
                                        & " isnull(G.ContraAcno,0) as ContraAcno, " _
                                         & " 0 as pclg, " _
                                            & " b.closingbalance as rbal, b.openingbalance as opBal, G.BalanceSheetType, G.SubGroupAuto into " & strTempTable _
                                            & " from GLPL G, accounts a, Balances b " _
                                             & " where a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9 " _
                                                & " and a.acno = b.acno and g.branchcode = b.branchcode " _
                                                    & " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                    End If

                    'To find it in the longterm table
                    If blnBalanceBeforePLInit Then
                        ' If the year-suffixed table exists, this query fully replaces the one
                        ' built above. It takes rbal from that table's Clearbalance but still
                        ' takes opBal from Balances for pDate.
                        strTblName = "GLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(strTblName, False) Then
                            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                                strQuery = "Create Table " & strTempTable & " AS Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " _
                                            & " NVL(G.ContraAcno,0) as ContraAcno, " _
                                             & " 0 as pclg, " _
                                                & " G.Clearbalance as rbal, b.openingbalance as opBal, G.BalanceSheetType, G.SubGroupAuto " _
                                                & " from " & strTblName & " G, Accounts a, Balances b " _
                                                 & " where a.acno = g.acno and a.actype = 2 and NVL(a.status,0) <> 9 " _
                                                    & " and a.acno = b.acno and g.branchcode = b.branchcode " _
                                                    & " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                            Else
                                strQuery = "Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " _
                                            & " isnull(G.ContraAcno,0) as ContraAcno, " _
                                             & " 0 as pclg, " _
                                                & " G.Clearbalance as rbal, b.openingbalance as opBal, G.BalanceSheetType, G.SubGroupAuto into " & strTempTable _
                                                & " from " & strTblName & " G, Accounts a, Balances b " _
                                                 & " where a.acno = g.acno and a.actype = 2 and IsNull(a.status,0) <> 9 " _
                                                    & " and a.acno = b.acno and g.branchcode = b.branchcode " _
                                                    & " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' "
                            End If
                        End If
                    End If
                    If Not (pConsolidated) And Not (pCurrencyCode = "") Then
                        strQuery &= " And (UPPER(a.currencycode)='" & Replace(Trim(pCurrencyCode.ToUpper), "'", "''") & "') "
                    End If

                    ' ORDER BY must follow the currency filter, because both are appended to the
                    ' same query text.
                    strQuery &= " order by G.Acno, G.BranchCode "
                Else
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        ' For a single branch, BranchGLPL is joined to Balances, and both branch
                        ' codes and the date are restricted.
                        strQuery = "Create Table " & strTempTable & " AS Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " _
                                    & " NVL(G.ContraAcno,0) as ContraAcno, " _
                                     & " 0 as pclg, b.ClosingBalance as rbal,b.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto   " _
                                        & " From BranchGLPL G, accounts a , Balances b, GLPL G2 " _
                                         & " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 2 " _
                                            & " and g.acno = b.acno " _
                                            & " and NVL(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode) _
                                                & " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' " _
                                                & " and b.branchcode = " & CLng(pBranchCode)
                    Else
                        strQuery = " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " _
                                        & " isnull(G.ContraAcno,0) as ContraAcno, " _
                                         & " 0 as pclg, b.ClosingBalance as rbal,b.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto    into " & strTempTable _
                                            & " From BranchGLPL G, accounts a , Balances b, GLPL G2 " _
                                             & " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 2 " _
                                                & " and g.acno = b.acno " _
                                                & " and IsNull(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode) _
                                                    & " and b.trndate = '" & GetDateStringForSQL(pDate, False) & "' " _
                                                    & " and b.branchcode = " & CLng(pBranchCode)
                    End If
                    ' The year-table query for a branch has no Balances join and no trndate
                    ' condition. Its rows carry the table's own opening and closing balances
                    ' whatever day pDate falls on.
                    If blnBalanceBeforePLInit Then
                        strTblName = "BranchGLPL" & pDate.ToString("yyyy")
                        If CheckTableExists(strTblName, False) Then
                            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                                strQuery = "Create Table " & strTempTable & " AS Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " _
                                    & " NVL(G.ContraAcno,0) as ContraAcno, " _
                                     & " 0 as pclg, G.ClosingBalance as rbal,G.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto   " _
                                        & " From " & strTblName & " G, accounts a, GLPL G2 " _
                                        & " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 2 " _
                                        & " and NVL(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode)

                            Else
                                strQuery = " Select a.Actype, a.Name, a.currencycode, G.BranchCode, G.Acno, " _
                                        & " isnull(G.ContraAcno,0) as ContraAcno, " _
                                         & " 0 as pclg, G.ClosingBalance as rbal,G.OpeningBalance as opBal, G2.BalanceSheetType, G2.SubGroupAuto    into " & strTempTable _
                                            & " From " & strTblName & " G, accounts a, GLPL G2 " _
                                             & " where G.AcNo = G2.AcNo and a.acno = g.acno and a.actype = 2 " _
                                             & " and IsNull(a.status,0) <> 9 and g.BranchCode = " & CLng(pBranchCode)
                            End If
                        End If
                    End If
                    If Not (pConsolidated) And Not (pCurrencyCode = "") Then
                        strQuery &= " And (UPPER(a.currencycode)='" & Replace(Trim(pCurrencyCode.ToUpper), "'", "''") & "') "
                    End If

                    strQuery &= " order by G.Acno, G.BranchCode "
                End If
                ExecuteQuery(strQuery, False, 180)
            End If

            ' Consolidation multiplies each balance by the rate of its account's currency, then
            ' divides by the rate of pConsoleCurrency. Example: rbal 10 in a currency with rate
            ' 80, and a console-currency rate of 2, gives 10*80/2 = 400.
            If pConsolidated And Not Trim(pConsoleCurrency) = "" Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    Dim strCurrTbl As String
                    Dim strCondition As String
                    strCurrTbl = "currency"
                    strCondition = ""
                    ' For a past date, rates come from currencyhistory rows applicable on pDate
                    ' instead of the current currency table.
                    If pDate <> vHoWorkingDate Then
                        strCurrTbl = "currencyhistory"
                        strCondition = " where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If

                    ' The outer WHERE limits the correlated update to accounts whose currency has
                    ' a rate. Rows without a match are left unchanged instead of being set to NULL
                    ' by an empty subquery. Results are rounded to 4 decimal places.
                    strQuery = "update " & strTempTable & " t set (rbal,pclg,opbal)=" _
                            & "(select round(t.rbal * c.notrate,4), round(t.pclg * c.notrate,4), round(t.opbal * c.notrate,4)" _
                            & " from  accounts a, " _
                            & "(select code,nvl(notrate,0) as notrate from " & strCurrTbl & strCondition & ") c " _
                            & " where t.acno = a.acno and a.currencycode = c.code)" _
                                & " where t.acno in (select t.acno from  accounts a, " _
                                    & "(select code,nvl(notrate,0) as notrate from " & strCurrTbl & strCondition & ") c , " _
                                    & strTempTable & " t" _
                                        & " where t.acno = a.acno and a.currencycode = c.code) "
                    ExecuteQuery(strQuery, False, 180)

                    ' The date condition is rebuilt with "and" because it now follows an existing
                    ' WHERE on the code.
                    strCondition = ""
                    If pDate <> vHoWorkingDate Then
                        strCondition = " and applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                    End If
                    ' Divides all three columns by the console currency's rate, matched
                    ' case-insensitively. NVL turns a NULL rate on a matching row into 1.
                    strQuery = "update " & strTempTable _
                            & " set rbal = round(rbal / (select NVL(notrate,1) from " & strCurrTbl _
                                    & " where UPPER(code) = '" & pConsoleCurrency.ToUpper.Replace("'", "''") & "'" & strCondition & "),4)," _
                            & " pclg = round(pclg / (select NVL(notrate,1) from " & strCurrTbl _
                                    & " where UPPER(code) = '" & pConsoleCurrency.ToUpper.Replace("'", "''") & "'" & strCondition & "),4)," _
                            & " opbal = round(opbal / (select NVL(notrate,1) from " & strCurrTbl _
                                    & " where UPPER(code) = '" & pConsoleCurrency.ToUpper.Replace("'", "''") & "'" & strCondition & "),4)"
                    ExecuteQuery(strQuery, False, 180)
                Else
                    Dim strCurrTbl As String
                    strCurrTbl = "currency"
                    If pDate <> vHoWorkingDate Then
                        ' Any leftover #TPLCCY123 is dropped first, so the SELECT INTO below can
                        ' create it again.
                        DropTableExist("#TPLCCY123", False)
                        strQuery = "select code,isnull(notrate,0) as notrate into #TPLCCY123 from currencyhistory where applcableratedate='" & GetDateStringForSQL(pDate, False) & "'"
                        ' The staged history rates are used only if ExecuteQuery reports more than
                        ' zero. Otherwise the current currency table stays in use.
                        If ExecuteQuery(strQuery, False, 180) > 0 Then
                            strCurrTbl = "#TPLCCY123"
                        End If
                    End If

                    ' The UPDATE...FROM join only touches rows whose account currency appears in
                    ' the rate table; other rows keep their original amounts. Unlike the Oracle
                    ' path, this one does not round.
                    strQuery = "update " & strTempTable _
                            & " set rbal = t.rbal * c.notrate," _
                                & " pclg = t.pclg * c.notrate," _
                                    & " opbal = t.opbal * c.notrate" _
                                    & " from " & strTempTable & " t, accounts a, " & strCurrTbl & " c" _
                                        & " where t.acno = a.acno and a.currencycode = c.code"
                    ExecuteQuery(strQuery, False, 180)

                    ' No date condition is needed here, because strCurrTbl already holds the pDate
                    ' rates when they were staged. The code comparison is not upper-cased on this
                    ' path.
                    strQuery = "update " & strTempTable _
                            & " set rbal = rbal / (select isnull(notrate,1) from " & strCurrTbl _
                                & " where code = '" & Replace(pConsoleCurrency, "'", "''") & "'),"
                    strQuery = strQuery _
                                & " pclg = pclg / (select isnull(notrate,1) from " & strCurrTbl _
                                    & " where code = '" & Replace(pConsoleCurrency, "'", "''") & "'),"
                    strQuery = strQuery _
                                    & " opbal = opbal / (select isnull(notrate,1) from " & strCurrTbl _
                                        & " where code = '" & Replace(pConsoleCurrency, "'", "''") & "')"
                    ExecuteQuery(strQuery, False, 180)
                End If
            End If

            ' Expenditure is negated so that it comes out positive. Example: expenditure rows with
            ' rbal+pclg totalling -500 give Expence 500. Each sum is NULL when no row of that type
            ' exists.
            strQuery = "Select" _
                                    & " (Select -1 * Sum(rbal + pclg) from " & strTempTable & " where BalancesheetType = '" & BalanceSheetEnum.Expenditure & "') Expence, " _
                                    & " (Select Sum(rbal + pclg) from " & strTempTable & " where BalancesheetType = '" & BalanceSheetEnum.Income & "') Income "

            ' Oracle requires FROM DUAL for a SELECT that reads from no table.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = strQuery & " From Dual"
            End If

            ' The one-row result of the two subqueries becomes the function's return value.
            GetTblPL = OpenDataTable(strQuery, strTempTable, False)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTblPL", gModuleName, True)
        Finally
            ' Drops the temporary table on success or failure, so the next run does not find it.
            DropTableExist(strTempTable, False)
        End Try
    End Function
     
End Class
