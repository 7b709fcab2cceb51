' Data access for customer groups and the customer, account and statement data read by group. Each
' method builds SQL text, runs it through the inherited OpenDataTable, ExecuteQuery or
' ExecuteScalar helpers, and rethrows any failure through LANVOVEXError, tagged with the method
' name and gModuleName. Comma-separated customer code lists always pass through ValidateCodeList
' before they are put inside an IN clause. InsertUpdateRecord depends on GetNextCode to number new
' rows. GetStatementListForMultipleAc stages its rows in a per-terminal work table that is
' created, read and then released within one call.
Option Strict Off
Option Explicit On
Imports System.Data
Imports System.Data.OleDb
Public Class dCustomerGroupMaster : Inherits DataCommon
    ''' <summary>
    ''' Table name passed to the select-query builder and used as the name of every returned
    ''' DataTable. GetSubQueryForLang has a parameter with the same name, which hides this constant
    ''' inside that method.
    ''' </summary>
    Const TableName As String = "CustomerGroupMaster"
    ''' <summary>
    ''' Module identifier passed to LANVOVEXError on every failure, so a rethrown error can be
    ''' traced to this class.
    ''' </summary>
    Private Const gModuleName = "Solroza.Banking.CBS.CBSData.dCustomerGroupMaster"

    ''' <summary>
    ''' A blank sQuery selects the row whose code equals pCode. A non-blank sQuery is run as given
    ''' and pCode is ignored. Because sQuery is ByRef, the caller gets back the query that was
    ''' actually run.
    ''' </summary>
    Public Function GetRecord(ByRef pCode As Short, _
                     Optional ByRef sQuery As String = "") As System.Data.DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where code = " & pCode
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gives new rows consecutive codes and then saves the whole table. Example: if the highest
    ''' stored code is 7, GetNextCode returns 8, and two Added rows get 8 and 9. Modified and
    ''' deleted rows keep their codes.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim nextSIC As Long
        Try
            ' The next code is read once before the loop and then incremented in memory. Rows
            ' added to the table by another caller between this read and the save are not seen by
            ' this count.
            nextSIC = GetNextCode()
            For Each rowNew As DataRow In dt.Rows
                ' Only rows in the Added state are numbered, so existing rows never get a new
                ' code.
                If rowNew.RowState = DataRowState.Added Then
                    rowNew.Item("Code") = nextSIC
                    nextSIC = nextSIC + 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Moves every listed customer into group pGroupNo in one UPDATE. ValidateCodeList runs first
    ''' and throws before any SQL is sent if an item is not a whole number.
    ''' </summary>
    Public Function UpdateCmdByExc(ByVal pCustIds As String, ByVal pGroupNo As Short) As Boolean
        Dim strSQL As String
        Try
            pCustIds = ValidateCodeList(pCustIds)
            strSQL = "UPDATE Customer SET GroupNo = " & pGroupNo & " WHERE Code IN (" & pCustIds & ")"
            ExecuteQuery(strSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCmdByExc", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim strSQL As String
        Try
            strSQL = dbHelper.GetSelectQuery(TableName)
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Lists active, authorised customers with their group, ordered by customer code. pInner uses
    ''' an inner join, so customers without a group drop out. Otherwise a left outer join keeps them
    ''' with empty group columns. A zero for pGroupId, pFromCustId or pToCustId leaves that filter
    ''' off.
    ''' </summary>
    Public Function GetCustListByGroupID(ByVal pFromCustId As Integer, ByVal pToCustId As Integer, Optional ByVal pGroupId As Short = 0, Optional ByVal pInner As Boolean = False) As DataTable
        Dim sQuery As String
        Try
            If pInner Then
                sQuery = "select C.Code as CustomerCode, C.Name as CustomerName, CM.Code as GroupCode, " _
                       & "CM.Description as GroupDescr from Customer C, CustomerGroupMaster CM where " & GetIsNullForSQL() & "(C.Status,0)<>9 And C.Authorised=0 "
                sQuery = sQuery + " And C.GroupNo = CM.Code "
            Else

                sQuery = "select C.Code as CustomerCode, C.Name as CustomerName, CM.Code as GroupCode, " _
                           & "CM.Description as GroupDescr from Customer C left outer join CustomerGroupMaster CM  on  C.GroupNo = CM.Code where " & GetIsNullForSQL() & "(C.Status,0)<>9 And C.Authorised=0 "
            End If
            ' Once a group is given, CM.Code must equal it, so ungrouped rows from the outer join
            ' fail this test and only that group's customers remain.
            If pGroupId <> 0 Then
                sQuery = sQuery & " And CM.Code = " & pGroupId
            End If

            ' The bounds are inclusive: a from value of 100 and a to value of 200 keep codes 100
            ' through 200. Zero on either side leaves that side open.
            If pFromCustId <> 0 Then
                sQuery = sQuery & " AND C.Code >= '" & pFromCustId & "' "
            End If
            If pToCustId <> 0 Then
                sQuery = sQuery & " AND C.Code <= '" & pToCustId & "' "
            End If
            sQuery = sQuery & " ORDER BY C.Code "
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustListByGroupID", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Same customer and group filters as GetCustListByGroupID, but with one row per account of
    ''' each customer. Each row also carries the group limit and the account status description in
    ''' the current UI language. Customers with no account, or whose account status has no English
    ''' row, are not returned.
    ''' </summary>
    Public Function GetCustListByGroupIDForView(ByVal pFromCustId As Integer, ByVal pToCustId As Integer, Optional ByVal pGroupId As Short = 0, Optional ByVal pInner As Boolean = False) As DataTable
        Dim sQuery As String
        Dim langCode As String = ""
        ' The language comes from the calling thread's UI culture. For example, a culture of fr-FR
        ' asks GetSubQueryForLang for French descriptions.
        Dim ci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        langCode = ci.TextInfo.CultureName
        Try
            If pInner Then
                ' The status table is replaced by a derived table that keeps the same alias, so
                ' accountstatus.code and accountstatus.descr resolve against the language-resolved
                ' rows.
                sQuery = "select ac.AcNo as AccountCode,accountstatus.descr as Status, C.Code as CustomerCode, C.Name as CustomerName, CM.Code as GroupCode, " _
                       & "CM.Description as GroupDescr,CM.GroupLimit from Customer C, CustomerGroupMaster CM,Accounts ac," & GetSubQueryForLang("accountstatus ", langCode) & " where " & GetIsNullForSQL() & "(C.Status,0)<>9 And C.Authorised=0 And ac.CustomerNumber= C.code and accountstatus.code=  ac.Status"
                sQuery = sQuery + " And C.GroupNo = CM.Code "
            Else

                sQuery = "select ac.AcNo as AccountCode,accountstatus.descr as Status,C.Code as CustomerCode, C.Name as CustomerName, CM.Code as GroupCode, " _
                           & "CM.Description as GroupDescr,CM.GroupLimit from Customer C left outer join CustomerGroupMaster CM  on  C.GroupNo = CM.Code,Accounts ac," & GetSubQueryForLang("accountstatus ", langCode) & " where " & GetIsNullForSQL() & "(C.Status,0)<>9 And C.Authorised=0  And ac.CustomerNumber= C.code and accountstatus.code=  ac.Status"
            End If
            If pGroupId <> 0 Then
                sQuery = sQuery & " And CM.Code = " & pGroupId
            End If

            If pFromCustId <> 0 Then
                sQuery = sQuery & " AND C.Code >= '" & pFromCustId & "' "
            End If
            If pToCustId <> 0 Then
                sQuery = sQuery & " AND C.Code <= '" & pToCustId & "' "
            End If
            sQuery = sQuery & " ORDER BY C.Code "
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustListByGroupID", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Checks that every comma-separated item is a whole number, optionally wrapped in single
    ''' quotes, and returns the input unchanged. Example: "12, '34'" splits into "12" and "'34'";
    ''' the quotes are stripped, both parse, and "12, '34'" is returned as it came in.
    ''' </summary>
    Private Function ValidateCodeList(ByVal pCodes As String) As String
        ' A Nothing list becomes an empty string. That splits into one empty item, which fails to
        ' parse, so an empty or missing list always throws.
        For Each sItem As String In If(pCodes, "").Split(","c)
            Dim sCode As String = sItem.Trim()
            ' Quotes are removed only when they are at both ends, and the inner text is trimmed
            ' again. An item like '12 is therefore parsed with its quote and rejected.
            If sCode.Length >= 2 AndAlso sCode.StartsWith("'") AndAlso sCode.EndsWith("'") Then
                sCode = sCode.Substring(1, sCode.Length - 2).Trim()
            End If
            Dim nCode As Long
            ' Only a leading sign is allowed, under the invariant culture: "-5" passes, while
            ' "1.5", "1,000" (already split at the comma) and "1e3" fail.
            If Not Long.TryParse(sCode, System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, nCode) Then
                Throw New ArgumentException("Invalid code list.", "pCodes")
            End If
        Next
        Return pCodes
    End Function
    ''' <summary>
    ''' Builds a derived table with one row per code taken from the EN-US rows of the given table.
    ''' Descr is the requested language's text where a row for that language exists, and the English
    ''' text otherwise. The alias is the trimmed table name, so callers can keep using it. An empty
    ''' table name returns an empty string.
    ''' </summary>
    Private Function GetSubQueryForLang(ByVal TableName As String, ByVal LangCode As String) As String
        If String.IsNullOrEmpty(TableName) Then
            Return ""
        Else
            TableName = TableName.Trim()
        End If
        ' Null, empty and all-blank language codes all fall back to EN-US. The second check
        ' catches whitespace-only values, which IsNullOrEmpty lets through.
        If String.IsNullOrEmpty(LangCode) Then
            LangCode = "EN-US"
        End If
        If LangCode.Trim() = "" Then
            LangCode = "EN-US"
        End If
        LangCode = LangCode.Trim()
        ' Both LangID comparisons use UPPER, so en-us, EN-US and En-Us match alike.
        Return "(SELECT a.Code as Code," & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr " & _
                "FROM " & TableName & " a LEFT OUTER JOIN " & TableName & " b " & _
                "ON a.Code=b.Code AND UPPER(b.LangID)='" & LangCode.ToUpper() & "' " & _
                "WHERE UPPER(a.LangID)='EN-US') " & TableName & ""
    End Function
    ''' <summary>
    ''' Returns every active account of each active, authorised grouped customer with a balance.
    ''' Current-type accounts in AccountMaster report ClearBalance, and deposits in Depositmaster
    ''' report DepositAmount, both under the Balance column. UNION ALL keeps every row from both
    ''' halves.
    ''' </summary>
    Public Function GetCustDetailsByGroupID(Optional ByVal pGroupId As Short = 0) As DataTable
        Dim sQuery As String

        Try
            sQuery = " select C.Code, C.Name, C.GroupNo, CM.Description as GDescription,CM.GroupLimit,C.Basetype as CBaseType, A.BaseType as ABaseType, " & _
                  " AT.Alphacode, A.AcNo, A.CurrencyCode, AM.ClearBalance as Balance " & _
                  " from Customer C, CustomerGroupMaster CM, Accounts A, AccountType AT, AccountMaster AM" & _
                  " where C.GroupNo = CM.Code and C.Code = A.CustomerNumber and A.AcType = AT.Code And A.CurrencyCode=AT.CurrencyCode and AM.AcNo = A.AcNo " & _
                 " And " & GetIsNullForSQL() & "(A.Status,0)<>9 And A.Authorised=0 And " & GetIsNullForSQL() & "(C.Status,0)<>9 And C.Authorised=0 "

            ' Each SELECT in the union has its own WHERE clause, so the group filter has to be
            ' appended to both halves separately.
            If pGroupId <> 0 Then
                sQuery = sQuery & " And CM.Code = " & pGroupId
            End If
            sQuery = sQuery & " UNION ALL "

            ' Column order and aliases must match the first SELECT, since a union lines its
            ' columns up by position.
            sQuery = sQuery & " select C.Code, C.Name, C.GroupNo, CM.Description as GDescription,CM.GroupLimit, C.Basetype as CBaseType, A.BaseType as ABaseType, " & _
                " AT.Alphacode, A.AcNo, A.CurrencyCode, AM.DepositAmount as Balance " & _
                    "  from Customer C, CustomerGroupMaster CM, Accounts A, AccountType AT, Depositmaster AM " & _
                    "  Where C.GroupNo = CM.Code And C.Code = a.CustomerNumber And a.AcType = AT.Code And A.CurrencyCode=AT.CurrencyCode and AM.AcNo = A.AcNo And " & GetIsNullForSQL() & "(A.Status,0)<>9 And A.Authorised=0  And " & GetIsNullForSQL() & "(AM.Status,0)<>9 "

            If pGroupId <> 0 Then
                sQuery = sQuery & " And CM.Code = " & pGroupId
            End If

            ' On Oracle the union is sorted by its output column names. Other databases use the
            ' table-qualified names of the first SELECT. The order is customer, then currency,
            ' then account.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sQuery = sQuery & " ORDER BY CODE,CurrencyCode,ACNO "
            Else
                sQuery = sQuery & " ORDER BY C.CODE, A.CurrencyCode, A.ACNO "
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustDetailsByGroupID", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Report form of GetCustDetailsByGroupID. It has the same joins, filters and union, but the
    ''' account base type is shown as text instead of a number, and rows are sorted by customer and
    ''' account only.
    ''' </summary>
    Public Function GetCustReportByGroupID(Optional ByVal pGroupId As Short = 0) As DataTable
        Dim sQuery As String

        Try
            ' The CASE maps base types 1 to 6 to labels. Any other value gives NULL in ABaseType.
            sQuery = " select C.Code, C.Name, C.GroupNo, CM.Description as GDescription,CM.GroupLimit, C.Basetype as CBaseType, " & _
                     " case A.BaseType when 1 then 'GLPL' when 2 then 'Savings'  when 3 then 'Current' when 4 then 'Advances' when 5 then 'Loans' when 6 then 'Term Deposits' end ABaseType, " & _
                  "  AT.Alphacode, A.AcNo, A.CurrencyCode, AM.ClearBalance as Balance  " & _
                  " from Customer C, CustomerGroupMaster CM, Accounts A, AccountType AT, AccountMaster AM" & _
                  " where C.GroupNo = CM.Code and C.Code = A.CustomerNumber and A.AcType = AT.Code And A.CurrencyCode=AT.CurrencyCode and AM.AcNo = A.AcNo " & _
                 " And " & GetIsNullForSQL() & "(A.Status,0)<>9 And A.Authorised=0 And " & GetIsNullForSQL() & "(C.Status,0)<>9 And C.Authorised=0 "

            If pGroupId <> 0 Then
                sQuery = sQuery & " And CM.Code = " & pGroupId
            End If
            ' The second half reads deposits, so its Balance is DepositAmount instead of
            ' ClearBalance.
            sQuery = sQuery & " UNION ALL "

            sQuery = sQuery & " select C.Code, C.Name, C.GroupNo, CM.Description as GDescription,CM.GroupLimit, C.Basetype as CBaseType, " & _
                  "  case A.BaseType when 1 then 'GLPL' when 2 then 'Savings'  when 3 then 'Current' when 4 then 'Advances' when 5 then 'Loans' when 6 then 'Term Deposits' end ABaseType, " & _
                "  AT.Alphacode, A.AcNo, A.CurrencyCode, AM.DepositAmount as Balance  " & _
                    " from Customer C, CustomerGroupMaster CM, Accounts A, AccountType AT, Depositmaster AM " & _
                    " Where C.GroupNo = CM.Code And C.Code = a.CustomerNumber And a.AcType = AT.Code And A.CurrencyCode=AT.CurrencyCode and AM.AcNo = A.AcNo And " & GetIsNullForSQL() & "(A.Status,0)<>9 And A.Authorised=0   And " & GetIsNullForSQL() & "(AM.Status,0)<>9 "

            If pGroupId <> 0 Then
                sQuery = sQuery & " And CM.Code = " & pGroupId
            End If

            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sQuery = sQuery & " ORDER BY CODE, ACNO "
            Else
                sQuery = sQuery & " ORDER BY c.CODE, A.ACNO "
            End If

            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustReportByGroupID", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Address and group contact data for each account of the listed customers, for a party
    ''' statement. Customers not in any group are dropped by the join on CG. A pCloseInd of 0 skips
    ''' accounts with status 9, and any other value includes them.
    ''' </summary>
    Public Function GetCustomerAddressListForPartyStmt(ByVal pCustIds As String, ByVal pCloseInd As Short) As DataTable
        Dim strsql As String
        Try
            pCustIds = ValidateCodeList(pCustIds)
            strsql = "select a.acno,a.customernumber as custno,c.title,c.name,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin,c.resphone1,c.resphone2,c.emailid,c.web, " & _
                     " c.GroupNo, CG.Description as GroupDescr, CG.EmailId as GroupEmailId,CG.GroupLimit " & _
                     " from accounts a,customer c, CustomerGroupMaster CG" & _
                     " where C.GroupNo = CG.Code and a.customernumber=c.code and c.Code in (" & pCustIds & ")"
            If pCloseInd = 0 Then
                strsql = strsql & " and " & GetIsNullForSQL() & "(a.status,0)<>9"
            End If
            strsql = strsql & " order by a.acno"
            Return OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerAddressListForPartyStmt", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' One row per account of the listed customers with a live limit account, ordered by account
    ''' number. Amounts and drawing power are summed across that account's limit rows, and renewal
    ''' dates take the earliest value. Insurance totals and the earliest insurance renewal come from
    ''' correlated subqueries.
    ''' </summary>
    Public Function GetListForPartyStatement(ByVal pBranchId As Int32, ByRef pCustIds As String, ByVal pWorkingDate As Date, ByVal pFromDate As Date, ByVal pToDate As Date) As DataTable
        Dim strsql As String
        Try
            pCustIds = ValidateCodeList(pCustIds)
            ' Drawing power is net of frozen amounts. Only authorised, non-status-9 freezes whose
            ' period contains the working date are subtracted. Example: a drawing power of 500
            ' with a freeze of 120 covering the working date gives 380.
            strsql = "select a.acno," & GetIsNullForSQL() & "(sum(amount),0) as limit, min(l.renewaldate) as lmtrenewaldate," & GetIsNullForSQL() & "(sum(drawingpower),0)- " & _
                      GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(sum(frozenamount),0) from frozenlimit f where f.acno=a.acno and '" & GetDateStringForSQL(pWorkingDate, False) & "' " & _
                      " between f.frozenfrom and f.frozenupto and f.authorised=1 and " & GetIsNullForSQL() & "(f.status,0)<>9),0) as drawingpower, min(docrenewaldate) as docrenewaldate, " & _
                      "(select " & GetIsNullForSQL() & "(sum(i.insuranceamount),0) from insurancedetails i where i.acno=a.acno) as insurance," & _
                      "(select min(i.renewaldate) from insurancedetails i where i.acno=a.acno) as insrenewaldate " & _
                      " from limitaccount l,accounts a " & _
                      " where a.acno=l.acno and a.customernumber in (" & pCustIds & ")" _
                      & " and " & GetIsNullForSQL() & "(l.status,0)<>9 group by a.acno order by a.acno "
            Return OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPartyStatement", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Interest rate slabs (up to five amount and rate pairs) in force on the working date for the
    ''' listed customers' accounts. The filter uses the given rate type, which is put into the SQL
    ''' as the enum's numeric value.
    ''' </summary>
    Public Function GetIntRateDetailsForPartyStmt(ByVal pBranchId As Int32, ByVal pCustIds As String, ByVal pWorkingDate As Date, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pRateType As Enums.EnumClass.InterestRateTypeEnum) As DataTable
        Dim strsql As String
        Try
            pCustIds = ValidateCodeList(pCustIds)
            strsql = "select a.acno,amount1,rate1,amount2,rate2,amount3,rate3,amount4,rate4,amount5,rate5 from intratemaster i,accounts a where i.acno=a.acno and a.customernumber in (" & _
                       pCustIds & ") and '" & GetDateStringForSQL(pWorkingDate, False) & "' between i.startingdate and i.endingdate  and i.ratetype=" & pRateType
            Return OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntRateDetailsForPartyStmt", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds statement rows for the listed customers in a work table named after the terminal,
    ''' then reads them back sorted by account, date and record number. With pOnlyNillTrnAc, it
    ''' lists only accounts with no balance rows in the period, each as a single No Transactions
    ''' line. Otherwise it takes transactions from the daily table, the monthly table, or both,
    ''' depending on how the period compares with the working date.
    ''' </summary>
    Public Function GetStatementListForMultipleAc(ByVal pBranchCode As Int32, ByVal pWorkingDate As DateTime, ByVal pCustIds As String, ByVal pFromDate As DateTime, ByVal pToDate As DateTime, ByVal pCloseInd As Short, ByVal pOnlyNillTrnAc As Boolean, ByVal pTerminalId As Integer, ByVal pUserId As String) As DataTable
        Dim ssql As String, strsql As String = ""
        Dim ssql1 As String = ""
        Dim ssql2 As String = ""
        Dim strCommTable As New DataTable
        Dim TempTable As String
        TempTable = ""
        Try
            pCustIds = ValidateCodeList(pCustIds)
            ' On SQL Server the # prefix makes this a session-local temporary table. On other
            ' databases it is an ordinary table. The terminal id in the name keeps terminals from
            ' sharing one table.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                TempTable = "#PartyStmtTemp" & pTerminalId
            Else
                TempTable = "PartyStmtTemp" & pTerminalId
            End If

            ' Any table left over from an earlier run is removed first, because both CREATE TABLE
            ' AS and SELECT INTO fail if the target already exists.
            DropTableExist(TempTable, True)
            If pOnlyNillTrnAc Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ssql2 = "Create Table " & TempTable & " AS "
                    ' An account qualifies when none of its balance rows fall inside the period.
                    ' Its opening balance is the opening balance of the first balance row after
                    ' the end date, or the account's own opening balance if no such row exists.
                    ssql = ssql2 & "select a.acno,'" & GetDateStringForSQL(pToDate, False) & "' as tdate,' ' as trntype,'No Transactions' as particulars, 0 as chequenumber,0 as depositnumber,0 as crdr,0 as amount,0 as recno,0 as branchcode, a.customernumber as custno,a.name, " & _
                       "NVL((select * from (select NVL(openingbalance,0) as openingbalance from balances where trndate>'" & GetDateStringForSQL(pToDate, False) & "' and acno=a.acno order by trndate) where rownum<2),a.openingbalance) opbal, NVL(a.openingbalance,0) clbal,0 as credit,0 as debit, NVL(a.openingbalance,0) balance,a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype,c.Emailid,to_date(null) as ValueDate " & _
                        " from accounts a,accounttype at,customer c where a.actype=at.code and a.currencycode=at.currencycode and a.customernumber=c.code and  " & _
                       " a.acno not in (select distinct acno from balances where trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "') and a.customernumber in (" & pCustIds & ") "
                Else
                    ssql = "select a.acno,'" & pToDate.ToString(SQLDATEFORMAT(False)) & "' as tdate,' ' as trntype,'No Transactions' as particulars, 0 as chequenumber,0 as depositnumber,0 as crdr,0 as amount,0 as recno,0 as branchcode, a.customernumber as custno,a.name, " & _
                       "opbal=isnull((select top 1 isnull(openingbalance,0) from balances where trndate>'" & pToDate.ToString(SQLDATEFORMAT(False)) & "' and acno=a.acno order by trndate),a.openingbalance), clbal=isnull(a.openingbalance,0),0 as credit,0 as debit, balance=isnull(a.openingbalance,0),a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype,c.Emailid,'' as ValueDate" & _
                       " into " & TempTable & " from accounts a,accounttype at,customer c where a.actype=at.code and a.currencycode=at.currencycode and a.customernumber=c.code and  " & _
                       " a.acno not in (select distinct acno from balances where trndate between '" & pFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & pToDate.ToString(SQLDATEFORMAT(False)) & "') and a.customernumber in (" & pCustIds & ") "
                End If
                If pCloseInd = 0 Then
                    ssql = ssql & " and " & GetIsNullForSQL() & "(a.status,0)<>9"
                End If
                ssql = ssql & " order by acno"


                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ExecuteQuery(ssql, False, 180)
                Else
                    ExecuteQuery(ssql, True, 180)

                End If


                ' The closing balance is set equal to the opening balance, because the account had
                ' no movement in the period.
                ssql = "update " & TempTable & " set clbal=opbal"
                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ExecuteQuery(ssql, False, 180)
                Else
                    ExecuteQuery(ssql, True, 180)

                End If
                ssql = "select * from " & TempTable & " order by acno,tdate,recno"
            Else
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    strsql = "Create Table " & TempTable & " AS "
                    ' Daily transactions are not limited by date here. Only authorised, status-0
                    ' rows are taken, with a type below 27 or no type, and voucher type 1012 is
                    ' excluded. A crdr below 4 goes to credit and above 3 goes to debit. clbal is
                    ' the AccountMaster clear balance, then the glpl balance, then 0.
                    ssql1 = strsql & "select d.acno as acno,d.trndate as tdate,NVL((select name from transactiontype where code=d.type),'') trntype,d.particulars, d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,a.name,a.customernumber as custno, a.openingbalance as opbal," & _
                 "NVL(NVL((select NVL(clearbalance,0) from accountmaster where acno=a.acno),(select NVL(clearbalance,0) from glpl where acno=a.acno)),0) clbal, " & _
                 "case when crdr<4 then amount else 0 end credit,case when crdr>3 then amount else 0 end debit,NVL(a.openingbalance,0) balance,a.basetype as basetype,a.currencycode,at.alphacode,at.code as atype,c.Emailid,d.ValueDate,br.alphacode as bralpha " & _
                 " from dailytransactions d,accounts a,accounttype at,Customer c,branchmaster br where d.branchcode=br.code and a.customernumber=c.code and a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno and d.authorised=1" & _
                 " and NVL(d.status,0)=0 and (d.type<27 or d.type is null) and a.customernumber in (" & pCustIds & ") " & _
                 " and d.vouchertype<>" & 1012
                Else
                    ssql1 = "select d.acno as acno,d.trndate as tdate,trntype=isnull((select name from transactiontype where code=d.type),''),d.particulars, d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,a.name,a.customernumber as custno, a.openingbalance as opbal," & _
                 "clbal=isnull(isnull((select isnull(clearbalance,0) from accountmaster where acno=a.acno),(select isnull(clearbalance,0) from glpl where acno=a.acno)),0), " & _
                 "credit=case when crdr<4 then amount else 0 end,debit=case when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0),a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype,c.Emailid,d.ValueDate,br.alphacode as bralpha" & _
                 " into " & TempTable & " from dailytransactions d,accounts a,accounttype at,Customer c,branchmaster br where d.branchcode=br.code and a.customernumber=c.code and a.actype=at.code and a.currencycode=at.currencycode and d.acno=a.acno and d.authorised=1 and IsNull(d.status,0)=0 and (d.type<27 or d.type is null) and a.customernumber in (" & pCustIds & ") " & _
                 " and d.vouchertype<>" & 1012
                End If
                If pCloseInd = 0 Then
                    ssql1 = ssql1 & " and " & GetIsNullForSQL() & "(a.status,0)<>9"
                End If
                ' Passing 9999 as the branch code leaves out the branch filter, and any other
                ' value keeps only that branch.
                If pBranchCode <> 9999 Then
                    ssql1 = ssql1 & " and d.branchcode=" & pBranchCode
                End If
                ' Monthly transactions are read only when part of the period lies before the
                ' working date, and those rows are bounded by the from and to dates.
                If pFromDate < pWorkingDate Or pToDate < pWorkingDate Then
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        ssql2 = ""
                        ' If the period reaches the working date, this monthly query is joined to
                        ' the daily one by UNION ALL, so it must not create the table itself. The
                        ' daily query already starts with CREATE TABLE AS.
                        If pFromDate = pWorkingDate Or pToDate = pWorkingDate Then

                        Else
                            ssql2 = "Create Table " & TempTable & " AS "
                        End If
                        ssql2 = ssql2 & "select m.acno as acno,m.trndate as tdate,NVL((select name from transactiontype where code=m.type),'') trntype,m.particulars, m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,a.name,a.customernumber as custno, " & _
                    "m.openingbalance as opbal,m.closingbalance as clbal," & _
                    "case when crdr<4 then amount else 0 end credit,case when crdr>3 then amount else 0 end debit,NVL(a.openingbalance,0) balance,a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype,c.EmailId,m.ValueDate,br.alphacode as bralpha " & _
                    " from monthlytransactions m,accounts a,accounttype at,Customer c,branchmaster br where m.branchcode=br.code and a.Customernumber=c.code and a.actype=at.code and a.currencycode=at.currencycode and m.acno=a.acno and m.authorised=1" & _
                    " and NVL(m.status,0)=0 and (m.type<27 or m.type is null) and a.customernumber in (" & pCustIds & ") " & _
                    " and m.vouchertype<>" & 1012 & _
                    " and m.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'"
                        If pCloseInd = 0 Then
                            ssql2 = ssql2 & " and NVL(a.status,0)<>9"
                        End If
                        If pBranchCode <> 9999 Then
                            ssql2 = ssql2 & " and m.branchcode=" & pBranchCode
                        End If
                    Else
                        ssql2 = "select m.acno as acno,m.trndate as tdate,trntype=isnull((select name from transactiontype where code=m.type),''),m.particulars, m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,a.name,a.customernumber as custno, " & _
                    "m.openingbalance as opbal,m.closingbalance as clbal," & _
                    "credit=case when crdr<4 then amount else 0 end,debit=case when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0),a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype,c.EmailId,m.ValueDate,br.alphacode as bralpha "

                        ' The INTO clause is left out when the query will be the second half of a
                        ' union. On SQL Server only the first SELECT of a union may name the
                        ' target table.
                        If pFromDate = pWorkingDate Or pToDate = pWorkingDate Then

                        Else
                            ssql2 = ssql2 & " into " & TempTable
                        End If

                        ssql2 = ssql2 & " from monthlytransactions m,accounts a,accounttype at,Customer c,branchmaster br where m.branchcode=br.code and a.Customernumber=c.code and a.actype=at.code and a.currencycode=at.currencycode and m.acno=a.acno and m.authorised=1" & _
                   " and IsNull(m.status,0)=0 and (m.type<27 or m.type is null) and a.customernumber in (" & pCustIds & ") " & _
                   " and m.vouchertype<>" & 1012 & _
                   " and m.trndate between '" & pFromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & pToDate.ToString(SQLDATEFORMAT(False)) & "'"

                        If pCloseInd = 0 Then
                            ssql2 = ssql2 & " and IsNull(a.status,0)<>9"
                        End If
                        If pBranchCode <> 9999 Then
                            ssql2 = ssql2 & " and m.branchcode=" & pBranchCode
                        End If
                    End If
                End If
                ' Choosing the statement: if both dates equal the working date, only daily rows
                ' are used. Example: a working date of the 10th with a period of the 1st to the
                ' 10th runs daily UNION ALL monthly. A period of the 1st to the 5th leaves ssql
                ' unset, so the monthly query alone creates the table.
                If pFromDate = pWorkingDate And pToDate = pWorkingDate Then
                    ssql = ssql1
                    ssql2 = ""
                End If
                If pFromDate < pWorkingDate And pToDate = pWorkingDate Then
                    ssql = ssql1
                End If

                If ssql2 <> "" Then
                    ' An unset ssql compares equal to an empty string in Visual Basic, so the
                    ' monthly-only case takes the Else branch.
                    If ssql <> "" Then
                        ssql = ssql & " UNION ALL " & ssql2
                    Else
                        ssql = ssql2
                    End If
                End If
                ssql = ssql & " order by acno,tdate,recno"

                If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    ExecuteQuery(ssql, False, 180)
                Else
                    ExecuteQuery(ssql, True, 180)
                End If
                ' The table is read back in the same order as the rows were written.
                ssql = "select * from " & TempTable & " order by acno,tdate,recno"
            End If

            strCommTable = OpenDataTable(ssql, TableName, True)
            Return strCommTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatementListForMultipleAc", gModuleName, True)
        Finally
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                cnClose()
            Else
                If Not TempTable.Trim() = "" Then
                    DropTableExist(TempTable, True)
                End If
            End If
        End Try
    End Function


    ''' <summary>
    ''' Returns one more than the highest stored code. An empty table gives a NULL maximum, which
    ''' becomes 1. Example: stored codes 3 and 5 give 6.
    ''' </summary>
    Public Function GetNextCode() As Long
        Dim dT As DataTable
        Try
            dT = OpenDataTable("select max(Code)+ 1 as NewValue from CUSTOMERGROUPMASTER", TableName, True)
            If Not (dT Is Nothing) AndAlso dT.Rows.Count <> 0 Then
                GetNextCode = CLng(IIf(IsDBNull(dT.Rows(0)(0)), 1, dT.Rows(0)(0)))
                Exit Function
            End If
            GetNextCode = 1
            Exit Function
        Catch ex As Exception
            GetNextCode = 0
            Throw LANVOVEXError(ex, "GetNextCode", gModuleName, True)
        Finally
            dT = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes a single group master row by code and returns True once the statement has run.
    ''' </summary>
    Public Function DeleteGroup(ByVal GroupCode As Long) As Boolean
        Dim sSql As String
        Try
            sSql = "delete from CustomerGroupMaster where Code = " & GroupCode
            ExecuteQuery(sSql, True, 180)
            DeleteGroup = True
        Catch ex As Exception
            DeleteGroup = False
            Throw LANVOVEXError(ex, "DeleteGroup", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Follows account to customer to group and returns the group code, or 0 when the account has
    ''' no grouped customer. pGroupLimit is set only when a row is found, and a NULL limit becomes
    ''' 0. Otherwise it keeps whatever value the caller passed in.
    ''' </summary>
    Public Function GetCustGroupIDByAcNo(ByVal AcNo As Long, Optional ByRef pGroupLimit As Decimal = 0) As Integer
        Dim strsql As String

        Dim dt As DataTable
        Dim nGrpIDByAcNo As Integer = 0

        Try
            strsql = "SELECT c.Code,c.GroupLimit FROM Accounts a,Customer b,CustomerGroupMaster c " & _
                     "WHERE a.AcNo=" & AcNo & " AND a.CustomerNumber=b.Code AND b.GroupNo=c.Code"

            dt = OpenDataTable(strsql, "", True)
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    ' Only the first row is read, because an account number resolves to a single
                    ' customer.
                    nGrpIDByAcNo = dt.Rows(0)("code")
                    pGroupLimit = CDec(IIf(IsDBNull(dt.Rows(0)("GroupLimit")), 0, dt.Rows(0)("GroupLimit")))
                End If
            End If

            GetCustGroupIDByAcNo = nGrpIDByAcNo

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustGroupIDByAcNo", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Sum of limit amounts for every authorised, non-status-9 limit on active accounts of active
    ''' customers in the group. SUM over no rows gives NULL, which is returned as 0.
    ''' </summary>
    Public Function GetTotalUsedLimit(ByVal pGroupCode As Long) As Decimal
        Dim strsql As String
        Dim lvTotalAmount As Object
        Try

            strsql = "select sum(l.amount) from LimitAccount l, CustomerGroupMaster cg, Customer c, Accounts ac " _
                  & " where l.acno=ac.acno and ac.customernumber=c.code and c.groupno=cg.code and " _
                  & GetIsNullForSQL() & "(l.status,0)<>9 and " & GetIsNullForSQL() & "(l.authorised,0)=1 and " _
                  & GetIsNullForSQL() & "(ac.status,0)<>9 and " & GetIsNullForSQL() & "(c.status,0)<>9  and cg.code=" & pGroupCode
            lvTotalAmount = ExecuteScalar(strsql, True)

            If Not IsDBNull(lvTotalAmount) Then
                GetTotalUsedLimit = CDec(lvTotalAmount)
                Exit Function
            Else
                GetTotalUsedLimit = 0
                Exit Function
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalUsedLimit", gModuleName, True)

        End Try
    End Function


    ''' <summary>
    ''' Returns each listed customer's code and group number, ordered by code. A customer with no
    ''' group comes back with whatever GroupNo holds.
    ''' </summary>
    Public Function GetCustomerGroupCode(ByVal pCustIds As String) As DataTable
        Dim strsql As String
        Try
            pCustIds = ValidateCodeList(pCustIds)
            strsql = "select Code,GroupNo from customer where code in (" & pCustIds & ")"
            strsql = strsql & " order by Code"

            Return OpenDataTable(strsql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerGroupCode", gModuleName, True)
        End Try
    End Function

End Class
