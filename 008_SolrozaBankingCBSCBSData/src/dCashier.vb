' Reads and maintains the Cashier table, whose rows carry a branch, a cashier code, a currency,
' balance columns (opening, receipt, credit, payment, debit, closing) and columns per note and
' coin denomination. Methods either build SQL text and read it through OpenDataTable, or write
' through UpdateDataTable and ExecuteQuery. Codes above 9000 form a separate head cashier range,
' used by GetInitHeadCashierCode and IsHeadCashierExists. Where null handling differs, DBType 1
' uses isnull and DBType 2 uses nvl.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text

Public Class dCashier
    Inherits DataCommon

    Private Const TableName As String = "Cashier"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCashier"
    ''' <summary>
    ''' Boundary of the head cashier code range; new head cashier codes start above this value.
    ''' </summary>
    Private Const CSHDCASHIERCODE As Short = 9000

    Public Function GetRecordByCurrCode(ByVal pBranchId As Integer, ByVal pCurrencyCode As String, ByVal pCashierCode As Integer) As DataTable
        Dim qurstring As String
        Try

            ' Matches one cashier of a branch for a currency. The currency is trimmed, upper-cased
            ' and quote-doubled, so ' inr ' matches INR.
            qurstring = dbHelper.GetSelectQuery(TableName) & " Where BranchCode=" & pBranchId & " and UPPER(CurrencyCode)='" & pCurrencyCode.Trim().ToUpper().Replace("'", "''") & "' and Code=" & pCashierCode

            Return OpenDataTable(qurstring, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordByCurrCode", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try

            ' Hands dt to UpdateDataTable as it is; no key is assigned before the save.
            Return UpdateDataTable(dt)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    Public Function GetCashierTotalForBr(ByVal lgBranchId As Integer, ByVal pCurrencyCode As String) As Decimal
        Dim strSQL As New StringBuilder
        Dim sqlDT As New DataTable
        Try
            ' Branch cash for one currency is the sum over its cashiers of opening balance plus
            ' credit minus debit, with nulls as 0. A cashier with 1000, 500 and 200 adds 1300.
            If DBType = 1 Then
                strSQL.Append("select sum(isnull(openingbalance,0)+isnull(credit,0)-isnull(debit,0)) from cashier where branchcode=" & lgBranchId)
            ElseIf DBType = 2 Then
                strSQL.Append("select sum(nvl(openingbalance,0)+nvl(credit,0)-nvl(debit,0)) from cashier where branchcode=" & lgBranchId)
            End If
            strSQL.Append(" and UPPER(CurrencyCode)='" & pCurrencyCode.Trim().ToUpper().Replace("'", "''") & "' ")
            sqlDT = OpenDataTable(strSQL.ToString, TableName)
            ' SUM over no matching rows yields a single null row, which returns 0 just as an empty
            ' table does.
            If sqlDT.Rows.Count <> 0 Then
                If sqlDT.Rows(0).IsNull(0) = False Then
                    Return CDec(sqlDT.Rows(0).Item(0))
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetCashierTotalForBr", gModuleName)
        Finally
            strSQL = Nothing
        End Try
    End Function

    Public Function GetBalanceForAll(ByVal lgBranchId As Integer) As DataTable
        Dim strSQL As String
        Try
            If DBType = 1 Then
                ' One row per currency for the branch. Denomination columns count null as 0, while
                ' the balance totals rely on SUM skipping nulls.
                strSQL = "Select Sum(IsNull(C1000,0)) As C1000,Sum(IsNull(C500,0)) As C500,Sum(IsNull(C100,0)) As C100,Sum(IsNull(C50,0)) As C50,Sum(IsNull(C20,0)) As C20," _
                                              & "Sum(IsNull(C10,0)) As C10,Sum(IsNull(C5,0)) As C5,Sum(IsNull(C2,0)) As C2,Sum(IsNull(C1,0)) As C1,Sum(IsNull(Coins,0)) As Coins," _
                                              & "Sum(OpeningBalance) As TotOpBal,Sum(Receipt) As TotRcpt,Sum(Credit) As TotCr," _
                                              & "Sum(Payment) As TotPay,Sum(Debit) As TotDr,Sum(ClosingBalance) As TotClBal, CurrencyCode From Cashier" _
                                              & " Where BranchCode=" & lgBranchId & " Group By CurrencyCode"
            ElseIf DBType = 2 Then
                strSQL = "Select Sum(nvl(C1000,0)) As C1000,Sum(nvl(C500,0)) As C500,Sum(nvl(C100,0)) As C100,Sum(nvl(C50,0)) As C50,Sum(nvl(C20,0)) As C20," _
                                              & "Sum(nvl(C10,0)) As C10,Sum(nvl(C5,0)) As C5,Sum(nvl(C2,0)) As C2,Sum(nvl(C1,0)) As C1,Sum(nvl(Coins,0)) As Coins," _
                                              & "Sum(OpeningBalance) As TotOpBal,Sum(Receipt) As TotRcpt,Sum(Credit) As TotCr," _
                                              & "Sum(Payment) As TotPay,Sum(Debit) As TotDr,Sum(ClosingBalance) As TotClBal, CurrencyCode From Cashier" _
                                              & " Where BranchCode=" & lgBranchId & " Group By CurrencyCode"
            End If
            Return OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetBalanceForAll", gModuleName)
        End Try
    End Function


    Public Function GetCashierNoList(ByVal lgBranchId As Integer, Optional ByVal pCode As Integer = 0) As DataTable
        Dim qurstring As String
        Try
            ' With a cashier code the full record is read; with 0, only Code and CurrencyCode of
            ' every cashier in the branch are listed.
            If pCode <> 0 Then
                qurstring = "Select " & dbHelper.GetFieldNames(TableName) & " From Cashier Where BranchCode=" & lgBranchId & " And Code = " & pCode & " Order By Code"
            Else
                qurstring = "Select Code,CurrencyCode From Cashier Where BranchCode=" & lgBranchId & " Order By Code"
            End If
            Return OpenDataTable(qurstring, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetCashierNoList", gModuleName)
        End Try
    End Function


    Public Function GetInitHeadCashierCode(ByVal pBranchCode As Integer) As Integer
        Dim sqlDT As New DataTable()
        Try
            ' The next head cashier code is one above the highest code over 9000 in the branch, so
            ' 9001 and 9003 give 9004. A null maximum (no head cashier yet) gives 9001.
            Dim query As String = "select max(code)+1 from cashier where branchcode=" & pBranchCode _
                                 & " and code>" & CSHDCASHIERCODE
            sqlDT = OpenDataTable(query, TableName)
            If sqlDT.Rows.Count <> 0 Then
                If sqlDT.Rows(0).IsNull(0) = True Then
                    Return CSHDCASHIERCODE + 1
                Else
                    Return sqlDT.Rows(0).Item(0)
                End If
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetInitHeadCashierCode", gModuleName)
        Finally
            sqlDT = Nothing
        End Try
    End Function

    Public Function IsHeadCashierExists(ByVal pBranchCode As Integer) As Boolean
        Dim sqlDT As New DataTable()
        Try
            ' Counts codes from 9000 upward, so a code of exactly 9000 counts here even though
            ' GetInitHeadCashierCode starts at 9001. Any count above 0 returns True; otherwise the
            ' function ends with its default False.
            Dim query As String = "select count(*) from cashier where branchcode=" & pBranchCode _
                                  & " and code>=" & CSHDCASHIERCODE
            sqlDT = OpenDataTable(query, TableName)
            If sqlDT.Rows.Count <> 0 Then
                If sqlDT.Rows(0).IsNull(0) = False Then
                    If Val(sqlDT.Rows(0).Item(0) & "") > 0 Then
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsHeadCashierExists", gModuleName)
        End Try
    End Function

    Public Function GetListByCurruency(ByVal pBranchId As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim qurstring As String
        Try
            ' Lists the branch's users with a cashier type above 0, paired with their same-branch
            ' cashier row. A user with no cashier row appears with CashierCode 0 and a null
            ' currency, which the is null test keeps. A user whose only row is in another currency
            ' drops out.
            qurstring = "Select u.code,u.alphacode," & GetIsNullForSQL() & "(c.code,0) as CashierCode,c.currencycode" _
                        & " from Users u left outer join  Cashier c on u.code = c.code and c.BranchCode = u.BranchCode " _
                        & "where u.BranchCode=" & pBranchId _
                        & "  and u.cashiertype > 0" _
                        & " and (UPPER(c.currencycode)='" & pCurrencyCode.Trim().ToUpper().Replace("'", "''") & "' or c.currencycode is null) "

            Return OpenDataTable(qurstring, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListByCurruency", gModuleName)
        End Try
    End Function

    Public Function GetDenominationListForCurrencyBranch(ByVal sBranchId As Integer, ByVal eBranchId As Integer) As DataTable
        Dim qurstring As New StringBuilder()
        Dim sqlDT As DataTable
        Try
            qurstring.Append(" SElect CurrencyCode, Sum(OpeningBalance) As OpeningBalance, Sum(Receipt) As Receipt, Sum(Credit) As Credit , " _
                & " Sum(Payment) As Payment, Sum(Debit) As Debit, Sum(ClosingBalance) As ClosingBalance, Sum(C10000) As C10000, " _
                & " Sum(C5000) As C5000, Sum(C2000) As C2000, Sum(C1000) As C1000, Sum(C500) As C500, Sum(C200) As C200, " _
                & " Sum(C100) As C100, Sum(C50) As C50, Sum(C25) As C25, Sum(C20) As C20, Sum(C10) As C10, Sum(C5) As C5, " _
                & " Sum(C2) As C2, Sum(C1) As C1, Sum(Coins) As Coins, " _
                & " Sum(C250) As C250, Sum(Coin1) As Coin1, Sum(Coin2) As Coin2, " _
                & " Sum(Coin5) As Coin5, Sum(Coin10) As Coin10 " _
                & " From Cashier ")

            ' The inclusive branch range applies only when both bounds are non-zero; if either is
            ' 0, every branch is totalled per currency.
            If sBranchId <> 0 And eBranchId <> 0 Then
                qurstring.Append(" Where BranchCode Between " & sBranchId & " And " & eBranchId)
            End If
            qurstring.Append(" Group By CurrencyCode ")
            sqlDT = OpenDataTable(qurstring.ToString, TableName)
            Return sqlDT
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetDenominationListForCurrencyBranch", gModuleName)
        Finally
            qurstring = Nothing
        End Try
    End Function

    Public Function ChangeBrCodeForUser(ByVal pCode As Integer, ByVal pBranchId As Integer, ByVal pTBranchId As Integer) As Boolean
        Try
            ' Moves a cashier's row from pBranchId to pTBranchId. Any exception is swallowed, and
            ' the function then returns its default False instead of True.
            ExecuteQuery("Update Cashier set BranchCode = " & pTBranchId & " where Code =" & pCode & " and BranchCode = " & pBranchId)
            Return True
        Catch
        End Try

    End Function


End Class
