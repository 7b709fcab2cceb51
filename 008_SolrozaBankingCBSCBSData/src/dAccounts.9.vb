' Reads and updates account rows for lookups, cash-on-hand ledgers, customer account lists,
' inter-branch ledger lists, statement dates, remarks and mobile-opened accounts, and works out
' account numbers for new openings. Each method builds one SQL string from its arguments and
' passes it to OpenDataTable, ExecuteScalar or ExecuteQuery. Text arguments have single quotes
' doubled and currency codes are compared in upper case on both sides. Every method wraps a
' failure with LANVOVEXError under its own name and rethrows it, so callers never get a partial
' False result from an exception. Option Strict Off allows the Object-to-Long and
' IIf-to-typed-parameter assignments used throughout.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

Partial Public Class dAccounts
    Inherits DataCommon

    ''' <summary>
    ''' Returns True and fills the ByRef outputs from the first non-status-9 account whose
    ''' acnocardno matches; returns False and leaves every output unchanged when none matches. Both
    ''' database branches build the same statement.
    ''' </summary>
    Public Function GetAcnoDetailsByAcnoCardNo(ByVal pAcnoCardNo As String, ByRef pAcno As Long, _
                                               Optional ByRef pBaseType As Int16 = 0, Optional ByRef pAcnoName As String = "", Optional ByRef pAcnoCurrency As String = "", Optional ByRef pCustNo As Integer = 0) As Boolean
        Dim tempTable As DataTable = Nothing
        Dim rowAccount As DataRow
        Dim sql As String
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sql = "select a.acno,a.name,a.currencycode,a.basetype,a.customernumber from accounts a where acnocardno = '" & Replace(pAcnoCardNo, "'", "''") & "' and a.status <> 9"
            Else
                sql = "select a.acno,a.name,a.currencycode,a.basetype,a.customernumber from accounts a where acnocardno = '" & Replace(pAcnoCardNo, "'", "''") & "' and a.status <> 9"
            End If
            ' Only row 0 is read, so if several live accounts share a card number the one returned
            ' depends on the database's row order.
            tempTable = OpenDataTable(sql, TableName, True)
            GetAcnoDetailsByAcnoCardNo = False
            If tempTable.Rows.Count > 0 Then
                rowAccount = tempTable.Rows(0)
                ' acno has no DBNull check, unlike the other columns, so a row with a null acno
                ' raises here and is rethrown through the Catch.
                pAcno = rowAccount.Item("acno")
                ' Null name and currency become empty strings and null base type and customer
                ' number become 0, so a match always leaves defined values.
                pAcnoName = IIf(IsDBNull(rowAccount.Item("name")), "", rowAccount.Item("name"))
                pAcnoCurrency = IIf(IsDBNull(rowAccount.Item("currencycode")), "", rowAccount.Item("currencycode"))
                pBaseType = IIf(IsDBNull(rowAccount.Item("basetype")), 0, rowAccount.Item("basetype"))
                pCustNo = IIf(IsDBNull(rowAccount.Item("customernumber")), 0, rowAccount.Item("customernumber"))
                GetAcnoDetailsByAcnoCardNo = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcnoDetailsByAcnoCardNo", gModuleName, True)
        Finally
            ' The table is cleared and disposed here whether the lookup matched, missed or threw,
            ' so nothing but the ByRef values outlives the call.
            rowAccount = Nothing
            If tempTable IsNot Nothing Then
                tempTable.Rows.Clear()
                tempTable.Clear()
                tempTable.Dispose()
                tempTable = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Looks up the ledger account number stored on the accounttype row with code 1 for the given
    ''' currency; returns 0 when there is no such row or the column is null.
    ''' </summary>
    Public Function GetCashOnHandAccount(ByVal pCurrencyCode As String) As Long
        Dim lngAcno As Object

        Try
            lngAcno =
                ExecuteScalar(
                    "select glaccountnumber from accounttype where code=1 and UPPER(currencycode)='" &
                    pCurrencyCode.ToUpper().Replace("'", "''") & "'", True)

            ' ExecuteScalar can yield Nothing for no row or DBNull for a null column; both become
            ' 0 so the conversion to Long on the next line cannot fail.
            If lngAcno Is Nothing OrElse IsDBNull(lngAcno) Then lngAcno = 0
            GetCashOnHandAccount = lngAcno
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashOnHandAccount", gModuleName, True)
        Finally
            lngAcno = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the code-1 account for a currency with its name, alpha code and balance, taken
    ''' either from one branch or from the combined ledger.
    ''' </summary>
    Public Function GetCashOnHandDetails(ByVal pBranchCode As Int64, ByVal pCurrencyCode As String) As DataTable
        Dim strSQL As String
        Try
            ' Branch 9999 reads the combined ledger table glpl; any other branch code reads that
            ' branch's row in branchglpl.
            If pBranchCode <> 9999 Then
                strSQL =
                    "select a.acno,a.name,at.alphacode,b.closingbalance from accounts a,accounttype at,branchglpl b" & _
                    " Where a.Acno = b.Acno And a.AcType = at.Code And UPPER(a.CurrencyCode) = UPPER(at.CurrencyCode)" & _
                    " and at.code=1 and a.acno=at.glaccountnumber and b.branchcode=" & pBranchCode & " and UPPER(at.currencycode)='" & pCurrencyCode.ToUpper().Replace("'", "''") & "'"
            Else
                ' clearbalance is aliased to closingbalance so callers read the same column name
                ' from either query.
                strSQL =
                    "select a.acno,a.name,at.alphacode,b.clearbalance as closingbalance from accounts a,accounttype at,glpl b" & _
                    " Where a.Acno = b.Acno And a.AcType = at.Code And UPPER(a.CurrencyCode) = UPPER(at.CurrencyCode)" & _
                    " and at.code=1 and a.acno=at.glaccountnumber and UPPER(at.currencycode)='" & pCurrencyCode.ToUpper().Replace("'", "''") & "'"
            End If

            GetCashOnHandDetails = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashOnHandDetails", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists every live account of an authorised, non-closed customer with a balance, combining
    ''' three sources in one UNION ALL. Accounts other than base type 6 take clearbalance from
    ''' accountmaster, base type 6 sums depositamount over live depositmaster rows, and the locker
    ''' base type sums lockerrent over live lockeraccount rows in the account's branch.
    ''' </summary>
    Public Function GetAcListByCustIDForModify(ByVal pCustNo As Long) As DataTable
        Dim strQuery As New System.Text.StringBuilder

        Try
            With strQuery
                ' The customer filter treats a null authorised as 0 and a null status as 0, so
                ' customers whose flags were never set are still included.
                .Append("select c.branchcode as custbranch,c.code as custno,c.name as custname,c.basetype as custbasetype, a.branchcode as acbranch,a.acno,at.alphacode,at.currencycode,am.clearbalance as balance from customer c,accounts a,accounttype at,accountmaster am Where c.Code = a.CustomerNumber And a.AcType = at.Code And a.Acno = am.Acno and UPPER(a.currencycode)=UPPER(at.currencycode) and c.code=" & pCustNo & " and " & GetIsNullForSQL() & "(c.authorised,0)=0 and " & GetIsNullForSQL() & "(c.status,0)<>9 and a.status <> 9 and a.basetype<>6 ")
                strQuery.Append(" Union All ")
                ' The grouping lets an account with several deposit rows appear once, with the
                ' deposit amounts summed; all three selects return the same nine columns in the
                ' same order, which UNION ALL needs.
                .Append("select c.branchcode as custbranch,c.code as custno,c.name as custname,c.basetype as custbasetype, a.branchcode as acbranch,a.acno,at.alphacode,at.currencycode,sum(d.depositamount) as balance from customer c,accounts a,accounttype at,depositmaster d Where c.Code = a.CustomerNumber And a.AcType = at.Code And a.Acno = d.Acno and UPPER(a.currencycode)=UPPER(at.currencycode) and a.basetype=6 and c.code=" & pCustNo & " and " & GetIsNullForSQL() & "(c.authorised,0)=0 and " & GetIsNullForSQL() & "(c.status,0)<>9  and a.status<>9 and d.status<>9  group by c.branchcode,c.code,c.name,c.basetype,a.branchcode,a.acno, at.AlphaCode , at.CurrencyCode")
                strQuery.Append(" Union All ")
                .Append(" select c.branchcode as custbranch,c.code as custno,c.name as custname,  c.basetype as custbasetype, a.branchcode as acbranch,a.acno,at.alphacode,  at.currencycode,sum(d.lockerrent) as balance  from customer c,accounts a,accounttype at,lockeraccount d  Where c.Code = a.CustomerNumber And a.AcType = at.Code And a.Acno = d.Acno and d.branchcode=a.branchcode  and UPPER(a.currencycode)=UPPER(at.currencycode) and a.basetype= " & EnumClass.BaseTypeEnum.Locker & "   and c.code= " & pCustNo & " and " & GetIsNullForSQL() & "(c.authorised,0)=0 and " & GetIsNullForSQL() & "(c.status,0)<>9 and a.status<>9 and d.status<>9  and d.status<>9  group by c.branchcode,c.code,c.name,c.basetype,a.branchcode,a.acno, " & " at.AlphaCode , at.CurrencyCode ")
                ' The sort column is written without a table alias for Oracle and as a.acno
                ' otherwise; both sort the combined result by account number.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strQuery.Append(" order by acno")
                Else
                    strQuery.Append(" order by a.acno")
                End If

            End With

            GetAcListByCustIDForModify = OpenDataTable(strQuery.ToString, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcListByCustIDForModify", gModuleName, True)
        Finally
            If strQuery IsNot Nothing Then
                strQuery.Length = 0
                strQuery = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Marks the limit with this account and limit number as status 9. It returns True whenever the
    ''' statement runs, even if no row matched.
    ''' </summary>
    Public Function UpdateLimitStatusWhenNewAcReject(ByVal pAcno As Double, ByVal pLimitNo As Integer) As Boolean
        Dim strSQL As String

        Try
            strSQL = "update limitaccount set status=9 where acno=" & pAcno & " and limitnumber=" & pLimitNo

            ExecuteQuery(strSQL, True, 180)
            UpdateLimitStatusWhenNewAcReject = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLimitStatusWhenNewAcReject", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists a customer's accounts with scheme details, adding a filter for each optional argument
    ''' that is given. Base type 0, an empty scheme nature and an empty currency each mean no filter
    ''' on that field, and closed accounts are excluded only when pCheckStatus is True.
    ''' </summary>
    Public Function GetSpecificAcListByCustID(ByVal pCustNo As Long, ByVal pBaseType As Int32, _
                                              Optional ByVal pCurrencyCode As String = "", Optional ByVal pSchNature As String = "", Optional ByVal pCheckStatus As Boolean = False) As DataTable
        Dim strSQL As String
        Dim strWhereClause As String
        Try

            ' strWhereClause starts as Nothing; VB concatenation treats Nothing as an empty
            ' string, so with no filters the query ends right after the customer number.
            If pBaseType <> 0 Then
                strWhereClause = " and at.basetype=" & pBaseType
            End If
            If pSchNature <> "" Then
                strWhereClause = strWhereClause & " and UPPER(at.schemenature)='" & Trim(pSchNature).ToUpper.Replace("'", "''") & "'"
            End If
            If pCurrencyCode <> "" Then
                strWhereClause = strWhereClause & " and UPPER(at.currencycode)='" & Trim(pCurrencyCode).ToUpper.Replace("'", "''") & "'"
            End If
            If pCheckStatus = True Then
                strWhereClause = strWhereClause & " and a.status <> 9 "
            End If

            strSQL = " select at.alphacode,a.branchcode,a.acno,a.name,a.basetype,a.currencycode,at.schemenature" & _
                    " from accounts a,accounttype at where a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode)" & _
                    " and a.customernumber=" & pCustNo & strWhereClause & " order by acno"

            GetSpecificAcListByCustID = OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSpecificAcListByCustID", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists ledger accounts and their operating branch by the ledger's account nature. pInd 1
    ''' selects natures 12 to 21 that allow inter-branch posting and are run by another branch, pInd
    ''' 3 selects the same natures run by the login branch, and pInd 2 selects natures 22 to 31 that
    ''' allow inter-branch posting. Natures 18 and 19 are always included for 1 and 3, and any other
    ''' pInd adds no nature filter.
    ''' </summary>
    Public Function GetPointerAcList(ByVal pInd As Int16, ByVal pLoginBrCode As Int32, ByVal pCurrencyCode As String) As DataTable
        Dim strSQL As New System.Text.StringBuilder

        Try
            ' "where 1=1" lets each optional filter below begin with "and" whatever filters come
            ' before it; the left join keeps accounts whose operating branch has no branchmaster
            ' row, with a null branch name.
            strSQL.Append("select a.acno,a.name,g.operatedbybranchcode,b.name as operatedbrname  from accounts a inner join glpl g on a.acno=g.acno left outer join branchmaster b on g.operatedbybranchcode=b.code where 1=1 ")
            If Trim(pCurrencyCode) <> "" Then
                strSQL.Append(" and UPPER(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'")
            End If
            If pInd = 1 Or pInd = 3 Then
                strSQL.Append(" and g.accountnature between 12 and 21")
                If pInd = 1 Then
                    strSQL.Append(" and ((g.interbranchallowed=1 and g.operatedbybranchcode<>" & pLoginBrCode & " and g.accountnature not in (18,19)) or (g.accountnature in (18,19)))")
                Else
                    strSQL.Append(" and ((g.interbranchallowed=1 and g.operatedbybranchcode=" & pLoginBrCode & " and g.accountnature not in (18,19)) or (g.accountnature in (18,19)))")
                End If

            ElseIf pInd = 2 Then
                strSQL.Append(" and g.accountnature between 22 and 31")
                strSQL.Append(" and g.interbranchallowed=1 ")
            End If

            strSQL.Append(" order by a.acno")
            GetPointerAcList = OpenDataTable(strSQL.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPointerAcList", gModuleName, True)
        Finally
            If strSQL IsNot Nothing Then
                strSQL.Length = 0
                strSQL = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same selection as GetPointerAcList, but it adds an acno1 display column that joins the
    ''' account number and the operating branch, with the currency filter applied after the nature
    ''' filters.
    ''' </summary>
    Public Function GetPointerAcListWithBranchCode(ByVal pInd As Int16, ByVal pLoginBrCode As Int32, ByVal pCurrencyCode As String) As DataTable
        Dim strSQL As New System.Text.StringBuilder

        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' A null operating branch shows as 9999, so account 1001 with no branch gives
                ' "1001 ---   9999".
                strSQL.Append(
                    "select a.acno,cast(a.acno  as varchar(200))  ||  ' ---   ' ||  cast(nvl(g.operatedbybranchcode,9999) as varchar(200)) as acno1,a.name,g.operatedbybranchcode,b.name as operatedbrname  from accounts a inner join glpl g on a.acno=g.acno left outer join branchmaster b on g.operatedbybranchcode=b.code where 1=1 ")
            Else
                ' Here a null, 0 or empty operating branch all show as 9999, and any other value
                ' is cast as it stands.
                strSQL.Append(
                    "select a.acno,cast(a.acno  as nvarchar(100))  +  ' ---   ' +  cast(case isnull(g.operatedbybranchcode,0) when '0' then '9999' when '' then '9999' else   g.operatedbybranchcode end as nvarchar(100))  as acno1,a.name,g.operatedbybranchcode,b.name as operatedbrname  from accounts a inner join glpl g on a.acno=g.acno left outer join branchmaster b on g.operatedbybranchcode=b.code where 1=1 ")

            End If
            If pInd = 1 Or pInd = 3 Then
                strSQL.Append(" and g.accountnature between 12 and 21")
                If pInd = 1 Then
                    strSQL.Append(" and ((g.interbranchallowed=1 and g.operatedbybranchcode<>" & pLoginBrCode & " and g.accountnature not in (18,19)) or (g.accountnature in (18,19)))")
                Else
                    strSQL.Append(" and ((g.interbranchallowed=1 and g.operatedbybranchcode=" & pLoginBrCode & " and g.accountnature not in (18,19)) or (g.accountnature in (18,19)))")
                End If

            ElseIf pInd = 2 Then
                strSQL.Append(" and g.accountnature between 22 and 31")
                strSQL.Append(" and g.interbranchallowed=1 ")
            End If
            If Trim(pCurrencyCode) <> "" Then
                strSQL.Append(" and UPPER(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'")
            End If
            strSQL.Append(" order by a.acno")
            GetPointerAcListWithBranchCode = OpenDataTable(strSQL.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPointerAcListWithBranchCode", gModuleName, True)
        Finally
            If strSQL IsNot Nothing Then
                strSQL.Length = 0
                strSQL = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists ledger accounts of natures 18 and 19, optionally for one currency, in account order.
    ''' </summary>
    Public Function GetSuspenseAcPaybleList(ByVal intLoginBrCode As Int32, pCurrencyCode As String) As DataTable
        Dim strSQL As New System.Text.StringBuilder

        Try
            ' operatedbrname is returned as an empty string, so the columns match those of
            ' GetPointerAcList without joining branchmaster.
            strSQL.Append(
                "select a.acno,a.name,g.operatedbybranchcode,'' as operatedbrname from accounts a,glpl g where a.acno=g.acno ")
            If Trim(pCurrencyCode) <> "" Then
                strSQL.Append(" and UPPER(a.currencycode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'")
            End If

            strSQL.Append(" and g.accountnature in (18,19) ")

            strSQL.Append(" order by a.acno")
            GetSuspenseAcPaybleList = OpenDataTable(strSQL.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSuspenseAcPaybleList", gModuleName, True)
        Finally
            If strSQL IsNot Nothing Then
                strSQL.Length = 0
                strSQL = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Marks every remark for the account and branch as status 9 and returns True when the
    ''' statement runs, including when no remark matched.
    ''' </summary>
    Public Function UpdatePreviousRemark(ByVal pAcNo As Double, ByVal pBranchCode As Integer) As Boolean

        Dim S As String

        Try
            ' The status test includes null statuses, which a plain status<>9 comparison would
            ' skip because comparisons with null are not true.
            S = "UPDATE  Remarks " & _
                " SET  Status = 9  WHERE   Acno = " & pAcNo & " AND BranchCode = " & pBranchCode & " and (status is null or status<>9)"

            ExecuteQuery(S, True, 180)
            UpdatePreviousRemark = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePreviousRemark", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists accounts whose ledger nature equals the given enum value and that are run by the given
    ''' branch, optionally narrowed to one currency.
    ''' </summary>
    Public Function GetIBITAcList(ByVal pIBITNature As EnumClass.GLPLAccountNatureEnum, ByVal pBranchCode As Int64, ByVal pCurrencyCode As String) As DataTable
        Dim strSQL As New System.Text.StringBuilder

        Try
            ' Concatenating the enum writes its numeric value into the SQL, so the accountnature
            ' column is compared against that number.
            strSQL.Append("select a.acno,a.name,a.currencycode from accounts a,glpl g where a.acno=g.acno and g.accountnature=" & pIBITNature & " and g.operatedbybranchcode=" & pBranchCode)
            If pCurrencyCode <> "" Then
                strSQL.Append(" and UPPER(a.currencycode)='" & pCurrencyCode.ToUpper().Replace("'", "''") & "'")
            End If
            strSQL.Append(" order by a.acno")
            GetIBITAcList = (OpenDataTable(strSQL.ToString, "IBITAcList", True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIBITAcList", gModuleName, True)
        Finally
            If strSQL IsNot Nothing Then
                strSQL.Length = 0
                strSQL = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns all of the account's columns plus the alpha codes of its operator and supervisor
    ''' users.
    ''' </summary>
    Public Function GetTDQuery(ByVal pACNO As Double) As DataTable
        ' Retrieve details of an account
        ' Steps
        ' 1) Builds the Select query
        ' 2) Open the query and returns the pointer
        Dim sql As String
        Try
            ' Both users joins are inner joins, so an account whose operator or supervisor code
            ' has no users row comes back as an empty table.
            sql = "select  " & dbHelper.GetFieldNames(TableName, "a") & ",u1.Alphacode As oper,u2.Alphacode as super " & _
                    "from Accounts  a , users u1 ,users u2 " & _
                    "where Acno = " & pACNO & " and a.operator = u1.code " & _
                    "and a.supervisor = u2.code"
            GetTDQuery = OpenDataTable(sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTDQuery", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the highest account number for a branch and account type, or 0 when none exist,
    ''' because the null-substitution function named by GetIsNullForSQL replaces the null MAX.
    ''' </summary>
    Public Function GetLastAccountNo(ByVal BranchCode As Integer, ByVal AcType As Integer) As Long
        Dim strSQL As String
        Try
            strSQL = "SELECT " & _
                    GetIsNullForSQL() & "(max(acno),0) FROM Accounts Where BranchCode=" & BranchCode & _
                    " AND AcType=" & AcType

            GetLastAccountNo = ExecuteScalar(strSQL, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastAccountNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the account's full row only if it has base type 6 and is not status 9; otherwise the
    ''' table is empty.
    ''' </summary>
    Public Function GetAcnoInFD(ByVal pAcno As Double) As DataTable
        Try
            Dim sqlstring = dbHelper.GetSelectQuery(TableName) & " where Acno = " & pAcno & " and BaseType = 6 and Status <> 9 "
            GetAcnoInFD = OpenDataTable(sqlstring, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcnoInFD", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets the statement date on every account in the inclusive number range whose date is null or
    ''' earlier, so dates only move forward. pCloseInd 0 skips status-9 accounts and any other value
    ''' includes them.
    ''' </summary>
    Public Function UpdateStatementDate(ByVal pStartAcNo As Double, ByVal pEndAcNo As Double, _
                                        ByVal pStatementDate As Date, ByVal pCloseInd As Int16, pOnlyNillTrnAc As Boolean) As Boolean
        Dim strSQL As String

        Try
            ' The same formatted date string serves as both the new value and the comparison
            ' limit; accounts already on that date or later are left as they are.
            strSQL = "Update Accounts set statementdate = '" & GetDateStringForSQL(pStatementDate, False) & "' " & _
                            " where Acno between " & pStartAcNo & " and " & pEndAcNo & " and " & _
                            "(statementdate is null or statementdate < '" & GetDateStringForSQL(pStatementDate, False) & "') "
            If pCloseInd = 0 Then
                strSQL = strSQL + " and status<>9"
            End If
            ExecuteQuery(strSQL, True, 180)
            UpdateStatementDate = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateStatementDate", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the account's customer number, or 0 when the column is null.
    ''' </summary>
    Public Function GetCustomerNumber(ByVal Acno As Double) As Integer
        Dim objValue As Object
        Dim strSQL As String
        Dim lngCode As Integer = 0
        Try
            strSQL = "Select CustomerNumber From Accounts WHERE AcNo = " & Acno
            objValue = ExecuteScalar(strSQL, True)
            ' The DBNull check keeps lngCode at 0, and assigning the Object to the Integer relies
            ' on Option Strict Off.
            If Not IsDBNull(objValue) Then lngCode = objValue
            GetCustomerNumber = lngCode
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerNumber", gModuleName, True)
        Finally
            objValue = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the customer's highest account number for this type and branch when one exists.
    ''' Otherwise it builds a new number from the branch, the type and the employee id, or the
    ''' next number after the branch's highest of this type, or a 001 serial.
    ''' </summary>
    Public Function GetLastAcNoForCustNoAndAcType(ByVal pAcType As Integer, ByVal pCustNo As Integer, ByVal pBranchCode As Integer, Optional ByVal pEmpId As Short = 0) As Long
        ' The empty-result case is detected through DBNull because MAX returns one row holding
        ' null when nothing matches.
        Dim objValue As Object
        Dim strSQL As String
        Dim lngNewAcNo As Long
        Try

            If pEmpId > 0 And pEmpId.ToString.Length <= 3 Then
                strSQL = "SELECT MAX(AcNo) FROM Accounts A, Customer C WHERE a.CustomerNumber=c.code AND a.AcType=" & pAcType & " AND a.CustomerNumber=" & pCustNo & " AND a.BranchCode = " & pBranchCode & " AND c.EmpID=" & pEmpId
            Else
                strSQL = "SELECT MAX(AcNo) FROM Accounts WHERE AcType=" & pAcType & " AND CustomerNumber=" & pCustNo & " AND BranchCode = " & pBranchCode
            End If
            objValue = ExecuteScalar(strSQL, True)
            If Not IsDBNull(objValue) Then
                ' An existing account for this customer, type and branch is returned as it is,
                ' without the 000 suffix step.
                GetLastAcNoForCustNoAndAcType = objValue
                Exit Function
            Else
                If pEmpId > 0 And pEmpId.ToString.Length <= 3 Then
                    ' The string is converted to Long on assignment; branch 12, type 5 and
                    ' employee 7 give "12"+"005"+"007" = 12005007.
                    lngNewAcNo = pBranchCode & pAcType.ToString("000") & pEmpId.ToString("000")
                Else
                    strSQL = "SELECT MAX(AcNo) FROM Accounts WHERE BranchCode=" & pBranchCode & " AND AcType=" & pAcType
                    objValue = ExecuteScalar(strSQL, True)
                    If Not IsDBNull(objValue) Then
                        ' The first ten digits of the branch's highest number of this type are
                        ' taken and increased by one; a highest number of 1005001000 gives
                        ' 1005001001.
                        lngNewAcNo = CLng(Left(objValue.ToString, 10)) + 1
                    Else
                        ' With no account of this type in the branch, the serial starts at 001, so
                        ' branch 1 and type 5 give 1005001.
                        lngNewAcNo = pBranchCode & pAcType.ToString("000") & "001"
                    End If
                End If
                ' Every newly built number gets three zero digits appended, so 12005007 becomes
                ' 12005007000.
                lngNewAcNo = lngNewAcNo & "000"
            End If
            GetLastAcNoForCustNoAndAcType = lngNewAcNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastAcNoForCustNoAndAcType", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Records the account in AccountOpenFromMobile with status 0; IsOpenedFromMobileApplication
    ''' later reports True for any account recorded here.
    ''' </summary>
    Public Function AddToAcOpenFromMobileApp(ByVal pAcNo As Long) As Boolean
        Try
            ExecuteQuery("insert into AccountOpenFromMobile (AcNo,Status) values(" & pAcNo & ",0)", True, 180)
            AddToAcOpenFromMobileApp = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddToAcOpenFromMobileApp", gModuleName, True)
        End Try
    End Function
    Public Function IsOpenedFromMobileApplication(ByVal pAcNo As Long) As Boolean
        Dim objTemp As Object

        Try
            ' A count query always returns one row, so the result is a number of 0 or more and the
            ' account counts as recorded when it is above 0.
            objTemp = ExecuteScalar("SELECT Count(AcNo) FROM AccountOpenFromMobile WHERE AcNo=" & pAcNo, True)
            If (Not IsDBNull(objTemp)) And objTemp > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsOpenedFromMobileApplication", gModuleName, True)
        Finally
            objTemp = Nothing
        End Try
    End Function

End Class
