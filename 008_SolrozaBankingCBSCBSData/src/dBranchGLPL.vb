' Maintains per-branch balances in the BranchGLPL table. BranchGLPL recomputes closing balances
' from opening balances plus qualifying daily transactions for two account number ranges. Unless
' told not to, it then copies every branch's balances into Balances through BranchGLPL2Balances.
' UpdateBalanceThruTrn instead adjusts a single row for one reversed or undone transaction. The
' other methods read BranchGLPL joined with accounts, glpl, branchmaster and currency tables, save
' edited tables through UpdateDataTable, or add zero-balance rows for glpl accounts that a branch
' lacks. BranchGLPL chooses between Oracle and non-Oracle SQL on DbType, and the other methods
' take the null function from GetIsNullForSQL.
Imports System.Data
Imports System.Data.Common
Public Class dBranchGLPL
    Inherits DataCommon
    Private Const TableName As String = "BranchGLPL"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBranchGLPL"
    ''' <summary>
    ''' Passing True only recomputes BranchGLPL and skips the copy into Balances. Any failure is
    ''' rethrown, so the method returns True or throws and never returns False.
    ''' </summary>
    Public Function BranchGLPL(Optional ByVal blnOnlyBranchGlplUpdate As Boolean = False) As Boolean
        Try
            'refresh
            Dim sSQL As String = "update branchglpl set closingbalance = openingbalance"
            ' Resetting every row first makes the later additions start from the opening balance,
            ' so a second run on unchanged data gives the same closing balances instead of adding
            ' the transactions twice.
            ExecuteQuery(sSQL, True, 300)
            If DbType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' For acno 9999001000000 to 9999001999999, this adds the sum of qualifying rows
                ' with crdr below 4 and subtracts the sum of those with crdr above 3, for the same
                ' branch and acno. A row qualifies if fritransindicator is 2. It also qualifies if
                ' fritransindicator is below 2 (null counts as 0), type is 1 to 25, status is 0
                ' and authorised is 1. Example: opening 1000, with a qualifying crdr 1 row of 300
                ' and a crdr 5 row of 100, gives a closing balance of 1200.
                sSQL = "update branchglpl b set closingbalance = closingbalance + " & _
                "(SELECT NVL((select NVL(sum(amount),0) from dailytransactions d " & _
                "where d.crdr < 4 and d.branchcode = b.branchcode and d.acno = b.acno " & _
                "and (d.fritransindicator = 2 or (NVL(d.fritransindicator,0) < 2 and (NVL(d.type,0) between 1 and 25) " & _
                "and  NVL(d.status,0) = 0 and d.authorised = 1)) " & _
                "group by d.branchcode, d.acno),0) " & _
                "- NVL((select NVL(sum(amount),0) from dailytransactions d " & _
                "where d.crdr > 3 and d.branchcode = b.branchcode and d.acno = b.acno " & _
                "and (d.fritransindicator = 2 or (NVL(d.fritransindicator,0) < 2 and (NVL(d.type,0) between 1 and 25) " & _
                "and d.status = 0 and d.authorised = 1)) " & _
                "group by d.branchcode, d.acno),0) " & _
                "FROM Dual) where b.acno between 9999001000000 and 9999001999999 and b.acno in (select acno from dailytransactions where acno between 9999001000000 and 9999001999999) "
            Else
                ' The same rule for non-Oracle databases, written as an update joined to alias b.
                ' The outer isnull turns a subquery with no matching group into 0, and the acno
                ' range is also checked inside each subquery.
                sSQL = "update branchglpl set closingbalance = closingbalance " & _
                " + isnull((select isnull(sum(amount),0) from dailytransactions d " & _
                "where d.crdr < 4 and d.branchcode = b.branchcode and d.acno = b.acno " & _
                "and (d.fritransindicator = 2 or (isnull(d.fritransindicator,0) < 2 and (isnull(d.type,0) between 1 and 25) " & _
                "and  isnull(d.status,0) = 0 and d.authorised = 1 and d.acno between 9999001000000 and 9999001999999)) " & _
                "group by d.branchcode, d.acno),0) " & _
                " - isnull((select isnull(sum(amount),0) from dailytransactions d " & _
                "where d.crdr > 3 and d.branchcode = b.branchcode and d.acno = b.acno " & _
                "and (d.fritransindicator = 2 or (isnull(d.fritransindicator,0) < 2 and (isnull(d.type,0) between 1 and 25) " & _
                "and d.status = 0 and d.authorised = 1 and d.acno between 9999001000000 and 9999001999999)) " & _
                "group by d.branchcode, d.acno),0) " & _
                " from branchglpl b where b.acno between 9999001000000 and 9999001999999 " & _
                " and b.acno in (select acno from dailytransactions where acno between 9999001000000 and 9999001999999) "
            End If
            ExecuteQuery(sSQL, True, 300)
            ' The second pass covers acno 9999002000000 to 9999002999999 with a narrower rule.
            ' Rows with fritransindicator 2 no longer count. Only rows below 2 with type 1 to 25,
            ' status 0 and authorised 1 are counted.
            If DbType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sSQL = "update branchglpl b set closingbalance = closingbalance + " & _
                "(SELECT NVL((select NVL(sum(amount),0) from dailytransactions d " & _
                "where d.crdr < 4 and d.branchcode = b.branchcode and d.acno = b.acno " & _
                "and ((NVL(d.fritransindicator,0) < 2 and (NVL(d.type,0) between 1 and 25) " & _
                "and d.status = 0 and d.authorised = 1)) " & _
                "group by d.branchcode, d.acno),0) " & _
                "- NVL((select NVL(sum(amount),0) from dailytransactions d " & _
                "where d.crdr > 3 and d.branchcode = b.branchcode and d.acno = b.acno " & _
                "and ((NVL(d.fritransindicator,0) < 2 and (NVL(d.type,0) between 1 and 25) " & _
                "and d.status = 0 and d.authorised = 1)) " & _
                "group by d.branchcode, d.acno),0)" & _
                "FROM Dual) where b.acno between 9999002000000 and 9999002999999 and b.acno in (select acno from dailytransactions where acno between 9999002000000 and 9999002999999) "
            Else
                sSQL = "update branchglpl set closingbalance = closingbalance " & _
                " + isnull((select isnull(sum(amount),0) from dailytransactions d " & _
                "where d.crdr < 4 and d.branchcode = b.branchcode and d.acno = b.acno " & _
                "and ((isnull(d.fritransindicator,0) < 2 and (isnull(d.type,0) between 1 and 25) " & _
                "and d.status = 0 and d.authorised = 1 and d.acno between 9999002000000 and 9999002999999)) " & _
                "group by d.branchcode, d.acno),0) " & _
                " - isnull((select isnull(sum(amount),0) from dailytransactions d " & _
                "where d.crdr > 3 and d.branchcode = b.branchcode and d.acno = b.acno " & _
                "and ((isnull(d.fritransindicator,0) < 2 and (isnull(d.type,0) between 1 and 25) " & _
                "and d.status = 0 and d.authorised = 1 and d.acno between 9999002000000 and 9999002999999)) " & _
                "group by d.branchcode, d.acno),0) " & _
                " from branchglpl b where b.acno between 9999002000000 and 9999002999999 " & _
                " and b.acno in (select acno from dailytransactions where acno between 9999002000000 and 9999002999999) "
            End If
            ' Rows outside both ranges, and range rows with no daily transaction, keep the closing
            ' balance equal to the opening balance set by the reset.
            ExecuteQuery(sSQL, True, 300)
            ' The copy runs only after both range updates, so Balances receives the recomputed
            ' closing balances.
            If Not blnOnlyBranchGlplUpdate Then BranchGLPL2Balances()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, TableName, gModuleName)
        End Try


    End Function
    Private Function BranchGLPL2Balances() As Boolean
        Try
            ' Inserts one Balances row for each BranchGLPL row of each branch except 9999, dated
            ' with that branch's workingdate, and stores null balances as 0. The statement only
            ' inserts and does not check for rows already present in Balances for that date.
            Dim sSQL As String = "Insert into Balances (Acno, trndate, openingbalance, closingbalance, branchcode)" & _
           " select distinct a.acno, b.workingdate as TrnDate, " & _
           GetIsNullForSQL() & "(a.openingbalance, 0) as OpeningBalance, " & _
           GetIsNullForSQL() & "(a.ClosingBalance, 0) as ClosingBalance, a.branchcode as BranchCode " & _
           " from BranchGLPL a, BranchMaster B Where a.BranchCode = b.Code  and b.code <> 9999 "

            ExecuteQuery(sSQL, True, 300)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "BranchGLPL2Balances", gModuleName)
        End Try

    End Function
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pAcno As Double, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' A blank sQuery is filled with the built select, and because it is ByRef the text
            ' goes back to the caller; non-blank text is run unchanged.
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery("branchglpl") & " where branchcode=" & pBranchCode & " and acno=" & pAcno
            End If
            Return OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function UpdateBalanceThruTrn(ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pAmount As Decimal, _
                                    ByVal pCrDr As Short, ByVal pTrnProcessType As Enums.EnumClass.TransProcessEnum) As Boolean
        Dim sSQL As String = ""
        Try
            ' A Reversal adds the amount when crdr is below 4 and subtracts it when crdr is above
            ' 3; an Undo does the opposite. Example: an Undo of 500 with crdr 2 on a closing
            ' balance of 1000 leaves 500. A null closing balance counts as 0.
            If pTrnProcessType = Enums.EnumClass.TransProcessEnum.Reversal Then
                If pCrDr < 4 Then
                    sSQL = "update branchglpl set closingbalance=" & GetIsNullForSQL() & "(closingbalance,0) + " & pAmount & _
                            " where branchcode=" & pBranchCode & " and acno=" & pAcno
                Else
                    If pCrDr > 3 Then
                        sSQL = "update branchglpl set closingbalance=" & GetIsNullForSQL() & "(closingbalance,0) - " & pAmount & _
                            " where branchcode=" & pBranchCode & " and acno=" & pAcno
                    End If
                End If
            End If
            If pTrnProcessType = Enums.EnumClass.TransProcessEnum.Undo Then
                If pCrDr < 4 Then
                    sSQL = "update branchglpl set closingbalance=" & GetIsNullForSQL() & "(closingbalance,0) - " & pAmount & _
                            " where branchcode=" & pBranchCode & " and acno=" & pAcno
                Else
                    If pCrDr > 3 Then
                        sSQL = "update branchglpl set closingbalance=" & GetIsNullForSQL() & "(closingbalance,0) + " & pAmount & _
                            " where branchcode=" & pBranchCode & " and acno=" & pAcno
                    End If
                End If
            End If
            ExecuteQuery(sSQL)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBalanceThruTrn", gModuleName)
        End Try
    End Function
    Public Function GetPointerRemitGatewayAc(ByVal pBranchCode As Integer, ByVal pCurrencyCode As String, ByVal pInd As Short) As DataTable
        Try
            ' The currency is compared upper-cased on both sides, and single quotes in the
            ' argument are doubled so they stay inside the literal. The account must be held in
            ' branchglpl and operated by the same branch in glpl.
            Dim sSQL As String = "select a.acno,a.name,br.closingbalance from accounts a,branchglpl br,glpl g " & _
                                 " where a.acno=br.acno and a.acno=g.acno and UPPER(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & _
                                  "' and br.branchcode=" & pBranchCode & " and g.operatedbybranchcode=" & pBranchCode

            ' pInd 1 keeps accounts of nature RemitAcpointer and 2 keeps PtRemitGatewayAc. Any
            ' other value adds no nature filter and returns every matching account of that
            ' currency.
            If pInd = 1 Then
                sSQL = sSQL & " and g.accountnature=" & Enums.EnumClass.AchenatureEn.RemitAcpointer
            ElseIf pInd = 2 Then
                sSQL = sSQL & " and g.accountnature=" & Enums.EnumClass.AchenatureEn.PtRemitGatewayAc
            End If
            Return OpenDataTable(sSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPointerRemitGatewayAc", gModuleName)
        End Try
    End Function
    Public Function GetBranchCashLimitsForUpdate(ByVal pBranchCode As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim ssql As New Text.StringBuilder()
        Try
            ' The inner select pairs every branch except 9999 with every live currency, so the
            ' left join returns a row for each pair, with null limits where BranchCashLimit has no
            ' entry.
            ssql.Append("select ab.BranchCode,ab.BranchName,ab.CurrencyCode,bl.MinCashLimit,bl.MaxCashLimit " & _
                        "from (Select br.Code as BranchCode,br.Name as BranchName,C1.Code as CurrencyCode From Currency c1,BranchMaster br where br.code<>9999 and c1.islive=1) ab " & _
                        "Left Outer Join BranchCashLimit bl on ab.BranchCode=bl.branchcode and ab.CurrencyCOde=bl.CurrencyCode ")
            ssql.Append(" Where ab.BranchCode > 0 ")
            ' A branch code of zero or less, or an empty currency code, leaves out that filter.
            If pBranchCode > 0 Then
                ssql.Append(" and ab.BranchCode=" & pBranchCode)
            End If
            If pCurrencyCode <> "" Then
                ssql.Append(" and UPPER(ab.CurrencyCode)='" & pCurrencyCode.ToString.ToUpper.Replace("'", "''") & "'")
            End If
            ssql.Append(" Order By ab.branchcode,ab.CurrencyCode")
            Return OpenDataTable(ssql.ToString(), TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchCashLimitsForUpdate", gModuleName)
        End Try
    End Function
    Public Function GetOCCCashAccountListHavingBalance(ByVal pBranchCode As Integer) As DataTable
        Dim sSQL As New Text.StringBuilder()
        Try

            sSQL.Append("select br.BranchCode,b.name as branchname,a.acno,a.name,br.closingbalance from accounts a,branchglpl br,glpl g, branchmaster b " & _
                                 " where a.acno=br.acno and a.acno=g.acno and br.branchcode=b.code " & _
                                   " and g.accountnature=" & Enums.EnumClass.AchenatureEn.Cash & _
                                   " and br.closingbalance is not null and br.closingbalance<>0")
            ' Both 0 and 9999 mean all branches. Only cash-nature rows with a non-null, non-zero
            ' closing balance are listed.
            If pBranchCode <> 0 And pBranchCode <> 9999 Then
                sSQL.Append(" and br.branchcode=" & pBranchCode)
            End If
            sSQL.Append(" Order by br.branchcode")
            Return OpenDataTable(sSQL.ToString)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOCCCashAccountListHavingBalance", gModuleName)
        Finally
            If sSQL IsNot Nothing Then
                sSQL.Length = 0
                sSQL = Nothing
            End If
        End Try
    End Function
    Public Function GetBranchListForAcNo(ByVal acno As Long) As DataTable

        Dim sSQL As String = ""
        Try
            ' Returns one row for each branch that holds this acno in branchglpl.
            sSQL = "select openingbalance,closingbalance,branchcode from branchglpl where acno=" & acno

            Return OpenDataTable(sSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchListForAcNo", gModuleName)
        End Try
    End Function
    Public Sub CreateMissingBranchGLPLAccounts(ByVal intBranchCode As Integer)
        Try
            Dim sSQL As String
            ' For the given branch, this adds a zero-balance row for every glpl acno not yet in
            ' branchglpl for that branch, so a repeat run inserts nothing. contraacno and
            ' accountnature are set to 0 here, not copied from glpl.
            sSQL = "insert into branchglpl (branchcode,acno,openingbalance,closingbalance,contraacno,accountnature,OffsiteBalance) " & _
                   "select " & intBranchCode & "  as branchcode, acno,0 as openingbalance,0 as closingbalance,"

            sSQL &= " 0 as contraacno,0 as accountnature,0 as offsitebalance from glpl "

            sSQL &= " where Acno not in(select Acno from  branchglpl where branchcode= " & intBranchCode & " )"

            ExecuteQuery(sSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateMissingBranchGLPLAccounts", gModuleName)
        End Try
    End Sub

End Class
