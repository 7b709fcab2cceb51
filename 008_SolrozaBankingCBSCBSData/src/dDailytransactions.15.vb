' Builds SQL text for teller balances, transaction lists and inter-branch postings, runs it
' through the inherited OpenDataTable or ExecuteQuery, and returns a DataTable or a success flag.
' Each method takes its parameters, turns the ones that are set into AND-joined filter fragments,
' and adds them to a base SELECT or UPDATE. Where syntax differs between databases, DBType picks
' an Oracle form (nvl, substr, rownum) or another form (isnull, left, top). Any error is passed to
' LANVOVEXError with the method name and g_modName and thrown again, so callers get an exception,
' never a partial result.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports System.Windows.Forms
Imports Functions
Partial Public Class dDailytransactions
    Inherits DataCommon

#Region "Get Teller Position"
    ''' <summary>
    ''' Returns one row for each CashierAccounts pairing of a user and a teller GL account, with
    ''' that account's opening balance, authorised receipts and payments, the operator's
    ''' unauthorised receipts and payments, and a computed closing balance. Each row is joined to
    ''' its currency's type-1 GL account and that account's clear balance in glpl.
    ''' </summary>
    Public Function GetTellerPosition(ByVal pBranchCode As Integer, ByVal pDate As Date) As DataTable
        Dim brCode As String
        Dim strSQL As String

        Try
            ' A positive code other than 9999 limits the results to that branch. For example, 12
            ' gives " And BranchCode = 12". Zero, a negative code or 9999 leaves brCode empty, so
            ' every branch is counted.
            If pBranchCode > 0 And pBranchCode <> 9999 Then
                ' The same fragment goes into all four dailytransactions subqueries, so every sum
                ' is limited to rows posted at that branch.
                brCode = " And BranchCode = " & pBranchCode
            Else
                brCode = ""
            End If

            ' Both forms return the same columns and differ only in syntax: nvl with trailing
            ' aliases, or isnull with alias = expression. Each leaves the derived table ab open,
            ' so the optional user-branch filter can go inside it before it is closed below.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Authorised totals match on the teller account number, but unauthorised totals
                ' match on operator = the user code, so unauthorised entries are credited to the
                ' cashier, not the account. Worked example: opbal 1000, totrec 500, totpay 200,
                ' totrecUnAutho 50 and totpayUnAutho 30 give clbal 1320.
                strSQL = " select ab.glacno,a.name as glacnoname,g.clearbalance as glacnobalance, " & _
                         " ab.currencycode,ab.telleracno,ab.telleracname,ab.usercode,ab.useralpha, " & _
                         " ab.opbal , ab.totrec, ab.totpay," & _
                         " ( ab.opbal + ab.totrec - ab.totpay + ab.totrecUnAutho - ab.totpayUnAutho) clbal ," & _
                         " ab.ubrcode, ab.indexkey, ab.totrecUnAutho, ab.totpayUnAutho " & _
                         " from (select (select glaccountnumber GLAcNo from accounttype where code=1 and currencycode=c.code) GLAcNo, " & _
                         " c.code as currencycode,ca.tellerglacno as telleracno,a.name as telleracname,u.code as usercode,u.alphacode as useralpha," & _
                         " u.branchcode as ubrcode,c.indexkey,  " & _
                         " (select nvl(openingbalance,0) from accounts where acno=ca.tellerglacno) opbal, " & _
                         " (select nvl(sum(amount),0) from dailytransactions where nvl(status,0)=0 and authorised=1 " & brCode & _
                         "     and acno=ca.tellerglacno and crdr=1 and type<26 ) totrec, " & _
                         " (select nvl(sum(amount),0) from dailytransactions where nvl(status,0)=0 and authorised=1 " & brCode & _
                         "     and acno=ca.tellerglacno and crdr=4 and type<26 ) totpay, " & _
                         " (select nvl(sum(amount),0) from dailytransactions where nvl(status,0)=0 and authorised=0 " & brCode & _
                         "     and operator=u.code and crdr=1 and type<26 ) totrecUnAutho, " & _
                         " (select nvl(sum(amount),0) from dailytransactions where nvl(status,0)=0 and authorised=0 " & brCode & _
                         "     and operator=u.code and crdr=4 and type<26 ) totpayUnAutho  " & _
                         " from currency c,users u,accounts a,CashierAccounts ca  " & _
                         " Where ca.tellerglacno = a.Acno And ca.CashierId=u.Code and a.CurrencyCode = c.Code "
            Else
                ' In this form the aliases come first, as in clbal = expression, but the columns
                ' and arithmetic match the Oracle branch.
                strSQL = " select ab.glacno,a.name as glacnoname,g.clearbalance as glacnobalance, " & _
                         " ab.currencycode,ab.telleracno,ab.telleracname,ab.usercode,ab.useralpha, " & _
                         " ab.opbal , ab.totrec, ab.totpay," & _
                         " clbal = ab.opbal + ab.totrec - ab.totpay + ab.totrecUnAutho - ab.totpayUnAutho," & _
                         " ab.ubrcode, ab.indexkey, ab.totrecUnAutho, ab.totpayUnAutho " & _
                         " from (select glacno=(select glaccountnumber from accounttype where code=1 and currencycode=c.code), " & _
                         " c.code as currencycode,ca.tellerglacno as telleracno,a.name as telleracname,u.code as usercode,u.alphacode as useralpha," & _
                         " u.branchcode as ubrcode,c.indexkey,  " & _
                         " opbal=(select isnull(openingbalance,0) from accounts where acno=ca.tellerglacno), " & _
                         " totrec=(select isnull(sum(amount),0) from dailytransactions where IsNull(status,0)=0 and authorised=1 " & brCode & _
                         "     and acno=ca.tellerglacno and crdr=1 and type<26 ), " & _
                         " totpay=(select isnull(sum(amount),0) from dailytransactions where IsNull(status,0)=0 and authorised=1 " & brCode & _
                         "     and acno=ca.tellerglacno and crdr=4 and type<26 ), " & _
                         " totrecUnAutho =(select isnull(sum(amount),0) from dailytransactions where isNull(status,0)=0 and authorised=0 " & brCode & _
                         "     and operator=u.code and crdr=1 and type<26 ), " & _
                         " totpayUnAutho =(select isnull(sum(amount),0) from dailytransactions where IsNull(status,0)=0 and authorised=0 " & brCode & _
                         "     and operator=u.code and crdr=4 and type<26 ) " & _
                         " from currency c,users u,accounts a,CashierAccounts ca  " & _
                         " Where ca.tellerglacno = a.Acno And ca.CashierId=u.Code and a.CurrencyCode = c.Code "
            End If

            ' The test matches the one above, so the user-branch filter is present exactly when
            ' the transaction sums are branch-filtered. It keeps out cashiers of other branches,
            ' whose sums would otherwise be zero.
            If brCode <> "" Then
                strSQL = strSQL + " and u.branchcode = " & pBranchCode
            End If

            ' Closes ab and joins it back to accounts and glpl through the GL account number to
            ' get its name and clear balance. Because these are inner joins, a cashier whose
            ' currency GL account has no glpl row is dropped. Rows are ordered by the currency
            ' indexkey.
            strSQL = strSQL + " )ab,accounts a,glpl g  " & _
                     " Where a.Acno = g.Acno And ab.glacno = a.Acno And ab.glacno = g.Acno  " & _
                     " order by ab.indexkey "

            GetTellerPosition = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTellerPosition", g_modName, True)
        End Try
    End Function
#End Region

#Region "Get List Functions"
    ''' <summary>
    ''' Lists authorised transactions with a null or zero status and a type below 26 or null, joined
    ''' to account details and to the operator and supervisor alpha codes. Every optional argument
    ''' left at 0 or "" adds no filter.
    ''' </summary>
    Function GetListBySpecificCriteria(ByVal pAutoNo As Integer, ByVal pTrnDate As Date, _
                                                                           ByVal pBranchCode As Integer, _
                                                                           ByVal pWorkingDate As Date, _
                                                                           Optional ByRef pCurrencyCode As String = "", _
                                                                           Optional ByVal pAcNo As Long = 0, _
                                                                           Optional ByVal pCrDr As Short = 0, _
                                                                           Optional ByVal pAmount As Decimal = 0, _
                                                                           Optional ByVal pBatchNumber As Long = 0, _
                                                                           Optional ByVal pScrollId As Long = 0, _
                                                                           Optional ByVal pCheckTrnCode As Short = 0, _
                                                                           Optional ByVal ptoTrnDate As Date = Nothing, _
                                                                           Optional ByVal ptoBranchCode As Integer = 0) As DataTable
        Dim strSQL As String, strAutoNo As String = ""
        Dim strBrCode As String = ""
        Dim strDateCondn As String = ""
        Dim strAcNo As String = ""
        Dim strAmount As String = ""
        Dim strCrDr As String = ""

        Try

            ' A Date argument left as Nothing holds the minimum date, so this turns the range into
            ' the single day pTrnDate.
            If ptoTrnDate = Nothing Then ptoTrnDate = pTrnDate
            If IsDate(pTrnDate) = True And IsDate(ptoTrnDate) = True Then
                ' Both ends of the range are inclusive. The dates are formatted with
                ' SQLDATEFORMAT(False) and usCulture, so the literal does not depend on the
                ' machine's regional settings.
                strDateCondn = " and d.trndate >='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & _
                               "' and   d.trndate <='" & ptoTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"
            End If
            ' A range is applied only when both codes are positive. For example, 5 and 8 give
            ' "between 5 and 8". When pCheckTrnCode is positive, the same pair filters
            ' TransactionCode instead of branchcode.
            If pBranchCode > 0 And ptoBranchCode > 0 Then
                If pCheckTrnCode > 0 Then
                    strBrCode = " and d.TransactionCode between " & pBranchCode & " and " & ptoBranchCode
                Else
                    strBrCode = " and d.branchcode between " & pBranchCode & " and " & ptoBranchCode
                End If

            End If

            ' An account number or amount of 0 means no filter on that column.
            If pAcNo > 0 Then strAcNo = " and d.AcNo=" & pAcNo
            If pAmount > 0 Then strAmount = " and d.Amount=" & pAmount

            ' Batch and scroll filters both collect in strAutoNo, which the auto-number logic
            ' below adds to.
            If pBatchNumber > 0 Then strAutoNo = strAutoNo & " and d.tdbatchnumber= " & pBatchNumber
            If pScrollId > 0 Then strAutoNo = strAutoNo & " and d.ScrollId= " & pScrollId
            ' 1 selects crdr 1, 2 or 3; 2 selects 4, 5 or 6. Case 3 and any other value add no
            ' filter.
            Select Case pCrDr
                Case 1
                    strCrDr = " and d.crdr in (1,2,3)"
                Case 2
                    strCrDr = " and d.crdr in (4,5,6)"
                Case 3
            End Select

            ' Rows for the working date come from dailytransactions. Any other pTrnDate reads the
            ' table named by GetTrnMonthTableName, with alias d added. Only pTrnDate picks the
            ' table, even when ptoTrnDate falls in another month.
            Dim strTable As String
            strTable = " dailytransactions d"
            If IsDate(pTrnDate) = True Then
                If pTrnDate <> pWorkingDate Then
                    strTable = GetTrnMonthTableName(pTrnDate, True)
                    strTable = strTable & " d "
                End If
            End If
            ' An auto number with no batch number returns every row in the batch or batches that
            ' hold that auto number, found by a subquery on the same table. When a batch number is
            ' also given, the filter matches the exact auto number instead.
            If pAutoNo > 0 And pBatchNumber = 0 Then
                strAutoNo = strAutoNo & " and d.tdbatchnumber in (select tdbatchnumber from " & strTable & " where auto=" & pAutoNo & ")"
            ElseIf pAutoNo > 0 Then
                strAutoNo = strAutoNo & " and d.auto=" & pAutoNo
            End If

            ' The users tables are joined with left outer joins, so a missing operator or
            ' supervisor gives a null alpha code instead of dropping the transaction. Accounts
            ' must match on both acno and actype.
            strSQL = "select a.acno,a.name,d.branchcode as bcode,d.auto as recno,d.trndate as tdate,d.particulars," & _
                "d.chequenumber,d.depositnumber,d.crdr,d.amount,d.currencycode as trncurrency,d.currencyamount," & _
                "d.currencyrate,d.actype,a.basetype,a.currencycode as accurrency,d.tdbatchnumber,d.scrollid,d.transactioncode,ua.alphacode opr,ub.alphacode spr " & _
                " from accounts a," & strTable & _
                "  left outer join users ua on d.operator = ua.code" & _
                " left outer join users ub on d.supervisor = ub.code" & _
                " where a.acno=d.acno and a.actype=d.actype  and d.authorised=1 and " & GetIsNullForSQL() & "(d.status,0)=0" & _
                " and (d.type<26 or d.type is null)"

            ' All fragments start with " and ", so their order does not matter, and each empty one
            ' adds nothing.
            strSQL = strSQL & strAutoNo & strDateCondn & strBrCode & strAcNo & strCrDr & strAmount
            ' An empty code or "ALL" in any case means every currency. Single quotes in the code
            ' are doubled before it goes into the literal.
            If pCurrencyCode <> "" And UCase(pCurrencyCode) <> "ALL" Then
                strSQL = strSQL & " and d.currencycode='" & Replace(pCurrencyCode, "'", "''") & "'"
            End If

            ' When pTrnDate does not pass IsDate, the query is rebuilt against dailytransactions
            ' with the same filters, so no dated table name is needed.
            If IsDate(pTrnDate) = False Then
                strSQL = "select a.acno,a.name,d.branchcode as bcode,d.auto as recno,d.trndate as tdate,d.particulars," & _
                    "d.chequenumber,d.depositnumber,d.crdr,d.amount,d.currencycode as trncurrency,d.currencyamount," & _
                    "d.currencyrate,d.actype,a.basetype,a.currencycode as accurrency,d.tdbatchnumber,d.scrollid,d.transactioncode,ua.alphacode opr,ub.alphacode spr from accounts a,dailytransactions d" & _
                    " left outer join users ua on d.operator = ua.code" & _
                    " left outer join users ub on d.supervisor = ub.code" & _
                    " where a.acno=d.acno and a.actype=d.actype  and d.authorised=1 and " & GetIsNullForSQL() & "(d.status,0)=0" & _
                    " and (d.type<26 or d.type is null)"

                strSQL = strSQL & strAutoNo & strDateCondn & strBrCode & strAcNo & strCrDr & strAmount
                If pCurrencyCode <> "" And UCase(pCurrencyCode) <> "ALL" Then
                    strSQL = strSQL & " and d.currencycode='" & Replace(pCurrencyCode, "'", "''") & "'"
                End If
            End If
            ' Sorting uses the select-list aliases for branch, transaction date and record number.
            strSQL = strSQL & " order by bcode,tdate,recno"


            GetListBySpecificCriteria = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListBySpecificCriteria", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Searches authorised transactions with a null or zero status on one date, by amount, by
    ''' account, or by amount and branch. It returns fewer columns than GetListBySpecificCriteria
    ''' and does not join users.
    ''' </summary>
    Function GetListBasedOnSearchCriteria(ByVal pAutoNo As Integer, ByVal pTrnDate As Date, _
                                        ByVal pBranchCode As Integer, _
                                        ByVal pWorkingDate As Date, _
                                        ByVal pSearchInd As Short, _
                                        ByVal pSearchValue As String, _
                                        Optional ByRef pCurrencyCode As String = "") As DataTable
        Dim strSQL As String, strTable As String
        Dim strAutoNo As String = ""
        Dim strBrCode As String = ""
        Dim strDateCondn As String
        Dim strSearchWhere As String = ""

        Try

            If IsDate(pTrnDate) = True Then
                strDateCondn = " and d.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"
            End If

            ' Val reads only the leading number, so "1250.50" gives 1250.5 and non-numeric text
            ' gives 0, which then matches zero amounts or account 0. Any pSearchInd other than 1
            ' to 3 leaves only the date condition.
            Select Case pSearchInd
                Case 1  'Transaction Amount
                    strSearchWhere = " and d.amount=" & Val(pSearchValue)
                Case 2  'A/C Number
                    strSearchWhere = " and d.acno=" & Val(pSearchValue)
                Case 3  'Transaction Amount & Branch
                    strSearchWhere = " and d.amount=" & Val(pSearchValue) & _
                                     " and d.branchcode=" & pBranchCode
            End Select
            ' The exact-date condition is always added here, whatever the search type.
            strSearchWhere = strSearchWhere & " and d.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "'"
            ' A date other than the working date reads the fixed table monthlytransactions, not a
            ' month-specific name from GetTrnMonthTableName.
            strTable = " dailytransactions d"
            If IsDate(pTrnDate) = True Then
                If pTrnDate <> pWorkingDate Then
                    strTable = " monthlytransactions d"
                End If
            End If
            strSQL = "select a.acno,a.name,d.branchcode as bcode,d.auto as recno,d.trndate as tdate,d.particulars," & _
                "d.chequenumber,d.depositnumber,d.crdr,d.amount,d.currencycode as trncurrency,d.currencyamount," & _
                "d.currencyrate,d.actype,a.basetype,a.currencycode as accurrency " & _
                " from accounts a," & strTable & _
                " where a.acno=d.acno and a.actype=d.actype  and d.authorised=1 and " & GetIsNullForSQL() & "(d.status,0)=0" & _
                " and (d.type<26 or d.type is null)"
            strSQL = strSQL & strSearchWhere
            ' The currency rule is the same as in GetListBySpecificCriteria: empty or "ALL" adds
            ' no filter, and quotes are doubled.
            If pCurrencyCode <> "" And UCase(pCurrencyCode) <> "ALL" Then
                strSQL = strSQL & " and d.currencycode='" & Replace(pCurrencyCode, "'", "''") & "'"
            End If
            strSQL = strSQL & " order by bcode,tdate,recno"
            GetListBasedOnSearchCriteria = OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListBasedOnSearchCriteria", g_modName, True)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Moves matching rows of one branch and auto number from pOrgAcno to pNewAcno. actype is taken
    ''' from characters 5 to 7 of the new number as text: 1234056000123 gives "056", which gives 56.
    ''' It returns True after the update runs; on failure it throws instead of returning False.
    ''' </summary>
    Public Function UpdateAcnoForInterBrTrans(ByVal pOrgAcno As Double, ByVal pNewAcno As Double, _
                             ByVal pBranchCode As Integer, ByVal pAutoNo As Integer, _
                             ByVal pTrnDate As Date) As Boolean
        Dim strSQL As String = ""

        Try
            strSQL = "update dailytransactions set acno=" & pNewAcno & _
                     ",actype=" & Val(Mid(CStr(pNewAcno), 5, 3)) & _
                     " where branchcode=" & pBranchCode & _
                     " and auto=" & pAutoNo & " and acno=" & pOrgAcno

            ExecuteQuery(strSQL, True, 180)
            UpdateAcnoForInterBrTrans = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAcnoForInterBrTrans", g_modName, True)
        End Try
    End Function

#Region "Get Inter branch transaction records for passing Inter branch entries"
    ''' <summary>
    ''' Returns the unauthorised rows of a branch and scroll id that need inter-branch head-office
    ''' entries. Each row carries the head-office GL account of the posting branch and of the other
    ''' branch in the account's currency, plus the GL account of the row's account type.
    ''' </summary>
    Public Function GetInterBranchTransactionRecords(ByVal pBranchCode As Integer, _
                                                     ByVal pBatchId As Integer) As DataTable

        Dim strSQL As String

        Try
            ' The first SELECT takes rows whose account number starts with four digits other than
            ' 9999 that differ from the posting branch. For example, account 12340560001 posted at
            ' branch 5 has HostBranch 1234 and is included. The second SELECT takes accounts
            ' starting with 9999 whose glpl row has a positive operating branch that differs from
            ' the posting branch and has interbranchallowed = 1.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Each scalar subquery must find at most one head-office or accounttype row for
                ' the branch and currency, or the database rejects the query. When none is found,
                ' the column is null.
                strSQL = "select d.branchcode,(select b.hoaccountnumber from branchhoaccounts b,accounts a1 Where " & _
                         "b.BranchCode = d.BranchCode And b.hoaccountnumber = a1.AcNo and a1.currencycode=a.currencycode) as BranchHoGLAC," & _
                         "substr(d.acno,1,4) as HostBranch," & _
                         "(select b.hoaccountnumber from branchhoaccounts b,accounts a2 Where " & _
                         "b.BranchCode = substr(d.acno,1,4) And b.hoaccountnumber = a2.AcNo and a2.currencycode=a.currencycode ) as HostAccountBranchHoGLAC," & _
                         "d.AcNo,d.Amount,d.Type,d.CrDr,d.auto,d.TrnDate,(select glaccountnumber from accounttype where code=d.actype and currencycode=a.currencycode) actypeglacno," & _
                         "a.currencycode,a.branchcode as acoperatingbr from dailytransactions d,accounts a " & _
                         "Where d.BranchCode <> substr(d.acno,1,4) And substr(d.acno,1,4) <> 9999 and " & _
                         "d.branchcode=" & pBranchCode & " and d.scrollid=" & pBatchId & " and d.acno=a.acno and d.crdr in (3,6) and d.status = 0 and d.authorised = 0 and " & _
                         "d.type < 26 and nvl(d.fritransindicator,0) < 2"

                ' UNION ALL keeps duplicates, and the two parts cannot overlap because one
                ' requires the prefix 9999 and the other excludes it.
                strSQL = strSQL & " UNION ALL "

                strSQL = strSQL & "select d.branchcode,(select b.hoaccountnumber from branchhoaccounts b,accounts a1 " & _
                                  " Where b.BranchCode = d.BranchCode And b.hoaccountnumber = a1.AcNo " & _
                                  " and a1.currencycode=a.currencycode) as BranchHoGLAC, " & _
                                  " substr(d.acno,1,4) as HostBranch, " & _
                                  " (select b.hoaccountnumber from branchhoaccounts b,accounts a2 " & _
                                  " Where b.BranchCode = g.operatedbybranchcode And b.hoaccountnumber = a2.AcNo " & _
                                  " and a2.currencycode=a.currencycode ) as HostAccountBranchHoGLAC, " & _
                                  " d.AcNo , d.Amount, d.Type, d.CrDr, d.auto, d.TrnDate,(select glaccountnumber from accounttype where code=d.actype and currencycode=a.currencycode) actypeglacno," & _
                                  "a.currencycode,g.operatedbybranchcode as acoperatingbr " & _
                                  " from dailytransactions d,accounts a,glpl g " & _
                                  " Where d.acno=g.acno and a.acno=g.acno and substr(d.acno,1,4) = 9999 " & _
                                  " and (g.operatedbybranchcode is not null and g.operatedbybranchcode > 0) " & _
                                  " and d.branchcode<>g.operatedbybranchcode and g.interbranchallowed=1 " & _
                                  " and d.branchcode=" & pBranchCode & " and d.scrollid=" & pBatchId & " and d.acno=a.acno " & _
                                  " and d.crdr in (3,6) and d.status = 0 and d.authorised = 0 and d.type < 26 and nvl(d.fritransindicator,0) < 2 order by crdr"

            Else
                ' left(d.acno,4) plays the same role as substr above, turning the number into text
                ' and taking its first four characters.
                strSQL = "select d.branchcode,(select b.hoaccountnumber from branchhoaccounts b,accounts a1 " & _
                         "Where b.BranchCode = d.BranchCode And b.hoaccountnumber = a1.AcNo and a1.currencycode=a.currencycode) as BranchHoGLAC," & _
                         "left(d.acno,4) as HostBranch," & _
                         "(select b.hoaccountnumber from branchhoaccounts b,accounts a2 Where " & _
                         "b.BranchCode = left(d.AcNo, 4) And b.hoaccountnumber = a2.AcNo and a2.currencycode=a.currencycode ) as HostAccountBranchHoGLAC," & _
                         "d.AcNo,d.Amount,d.Type,d.CrDr,d.auto,d.TrnDate,actypeglacno=(select glaccountnumber from accounttype where code=d.actype and currencycode=a.currencycode)," & _
                         "a.currencycode,a.branchcode as acoperatingbr from dailytransactions d,accounts a " & _
                         "Where d.BranchCode <> left(d.AcNo, 4) And left(d.AcNo, 4) <> 9999 and " & _
                         "d.branchcode=" & pBranchCode & " and d.scrollid=" & pBatchId & " and d.acno=a.acno and d.crdr in (3,6) and d.status = 0 and d.authorised = 0 and " & _
                         "d.type < 26 and " & GetIsNullForSQL() & "(d.fritransindicator,0) < 2"

                strSQL = strSQL & " UNION ALL "

                strSQL = strSQL & "select d.branchcode,(select b.hoaccountnumber from branchhoaccounts b,accounts a1 " & _
                                  " Where b.BranchCode = d.BranchCode And b.hoaccountnumber = a1.AcNo " & _
                                  " and a1.currencycode=a.currencycode) as BranchHoGLAC, " & _
                                  " left(d.acno,4) as HostBranch, " & _
                                  " (select b.hoaccountnumber from branchhoaccounts b,accounts a2 " & _
                                  " Where b.BranchCode = g.operatedbybranchcode And b.hoaccountnumber = a2.AcNo " & _
                                  " and a2.currencycode=a.currencycode ) as HostAccountBranchHoGLAC, " & _
                                  " d.AcNo , d.Amount, d.Type, d.CrDr, d.auto, d.TrnDate,actypeglacno=(select glaccountnumber from accounttype where code=d.actype and currencycode=a.currencycode),a.currencycode," & _
                                  "g.operatedbybranchcode as acoperatingbr " & _
                                  " from dailytransactions d,accounts a,glpl g " & _
                                  " Where d.acno=g.acno and a.acno=g.acno and left(d.AcNo, 4) = 9999 " & _
                                  " and (g.operatedbybranchcode is not null and g.operatedbybranchcode > 0) " & _
                                  " and d.branchcode<>g.operatedbybranchcode and g.interbranchallowed=1 " & _
                                  " and d.branchcode=" & pBranchCode & " and d.scrollid=" & pBatchId & " and d.acno=a.acno " & _
                                  " and d.crdr in (3,6) and d.status = 0 and d.authorised = 0 and d.type < 26 and " & GetIsNullForSQL() & "(d.fritransindicator,0) < 2 order by d.crdr"
            End If
            GetInterBranchTransactionRecords = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterBranchTransactionRecords", g_modName, True)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Lists the authorised rows of a voucher batch on one date with a null or zero status,
    ''' filtered to a single transaction code. That code is taken from the batch's latest entry, or
    ''' is the branch code.
    ''' </summary>
    Public Function GetTransListByTDBatchNoForView(ByVal pBranchCode As Integer, _
                                                   ByVal pTDBatchNo As Integer, _
                                                   ByVal pTrnDate As Date, _
                                                    ByVal pWorkingDate As Date, _
                                                   Optional ByVal pScrollid As Integer = 0, _
                                                   Optional ByVal pUnTallyView As Short = 0) As DataTable
        Dim strBrCode As String = ""
        Dim strSQL As String, strPreSQL As String
        Dim pAcNo As Long = 0
        Dim strAcCondn As String = ""
        Dim pNotReqTransactions As Short = 0
        Dim strTableName As String

        Try
            ' Rows for the working date come from DailyTransactions; any other date uses the table
            ' named by GetTrnMonthTableName.
            strTableName = "DailyTransactions"
            If pTrnDate <> pWorkingDate Then
                strTableName = "MonthlyTransactions"
                strTableName = GetTrnMonthTableName(pTrnDate, True)
            End If
            ' The variable named pAcNo holds a transaction code, not an account number. It starts
            ' as the branch code and later filters d.transactioncode.
            pAcNo = pBranchCode

            ' The first query fetches transactioncode and vouchertakenfrom from the batch row with
            ' the latest entrytime, within the scroll when one is given. Oracle takes the first
            ' row of an ordered subquery with rownum < 2; other databases use top 1.
            If pScrollid <> 0 Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    strPreSQL = "select * from (select transactioncode,vouchertakenfrom from " & strTableName & " where trndate='" & GetDateStringForSQL(pTrnDate, False) & _
                                "' and tdbatchnumber=" & pTDBatchNo & " and scrollid =" & pScrollid & _
                                " order by entrytime desc) where rownum < 2"
                Else
                    strPreSQL = "select top 1 transactioncode,vouchertakenfrom  from " & strTableName & " where trndate='" & GetDateStringForSQL(pTrnDate, False) & _
                                "' and tdbatchnumber=" & pTDBatchNo & " and scrollid =" & pScrollid & _
                                " order by entrytime desc "
                End If
            Else
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    strPreSQL = "select * from (select transactioncode,vouchertakenfrom from " & strTableName & " where trndate='" & GetDateStringForSQL(pTrnDate, False) & _
                                "' and tdbatchnumber=" & pTDBatchNo & _
                                " order by entrytime desc) where rownum < 2"
                Else
                    strPreSQL = "select top 1 transactioncode,vouchertakenfrom from " & strTableName & " where trndate='" & GetDateStringForSQL(pTrnDate, False) & _
                                            "' and tdbatchnumber=" & pTDBatchNo & _
                                            " order by entrytime desc "
                End If
            End If

            Dim dt As DataTable
            dt = OpenDataTable(strPreSQL, "TrnMonth", True)
            ' Adding "" turns a DBNull vouchertakenfrom into text, which Val reads as 0. For 191,
            ' the branch code is kept. For 195, the row's transactioncode is used unless
            ' getBankNature() returns 11. For any other value, including 0, the row's
            ' transactioncode replaces the branch code. If the batch has no rows, the branch code
            ' stays.
            If dt.Rows.Count > 0 Then
                If Val(dt.Rows(0).Item(1) & "") = 191 Then
                    'do nothing which is not required to handle
                Else
                    If Val(dt.Rows(0).Item(1) & "") = 195 Then
                        If Not ((getBankNature() = 11)) Then
                            pAcNo = dt.Rows(0).Item(0)
                        End If
                    Else
                        pAcNo = dt.Rows(0).Item(0)
                    End If
                End If
            End If

            ' When the bank parameter is 1, types 26 and 28 are hidden. A null type counts as 0,
            ' so it is still shown.
            Dim obj As dBankParameters
            obj = New dBankParameters()
            pNotReqTransactions = obj.GetNotDispIntProVch
            obj = Nothing
            If pNotReqTransactions = 1 Then
                strAcCondn = " and " & GetIsNullForSQL() & "(d.Type,0) <> 26 " & _
                             " and " & GetIsNullForSQL() & "(d.Type,0) <> 28 "
            End If

            ' DistrictBankNm follows the account's societyacno to that account's name.
            ' Resolutionno takes the first limitaccount row for the account, using the
            ' dialect-specific row limit chosen below.
            strSQL = "select d.auto,d.acno,d.chequenumber,d.chequedate,d.particulars,d.amount,d.vouchertype,d.crdr,d.depositnumber," & _
                     "d.vouchertakenfrom, d.trndate,0 as cmexch,d.currencycode,d.currencyamount,d.currencyrate,a.currencycode as accurrency,d.operator,d.entrynode " & _
                     ",d.EntryTime  ,(select name from accounts where acno = (select societyacno from accounts where acno = d.acno)) DistrictBankNm , "
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strSQL = strSQL & " (select Resolutionno from limitaccount where acno = d.acno and rownum < 2) Resolutionno "
            Else
                strSQL = strSQL & " (select top 1 Resolutionno from limitaccount where acno = d.acno) Resolutionno "
            End If
            strSQL = strSQL & ",a.customernumber "

            strSQL = strSQL & " from " & strTableName & " d,accounts a" & _
                  " where d.trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and d.acno=a.acno" & _
                  " and d.tdbatchnumber=" & pTDBatchNo & " and d.authorised=1 and " & _
                  GetIsNullForSQL() & "(d.status,0)=0  "

            ' In the untally view, the condition becomes type < 26, which also removes 26 and 28.
            ' Otherwise, rows on any branch head-office account are dropped unless BranchCode
            ' equals TransactionCode and fundstrf is null or 0.
            If pUnTallyView = 1 Then
                strAcCondn = " and " & GetIsNullForSQL() & "(d.Type,0) < 26 "
            Else
                strSQL = strSQL & " and (d.acno not in" & _
                         " (select hoaccountnumber from branchhoaccounts) or" & _
                         " (d.BranchCode=d.TransactionCode and " & GetIsNullForSQL() & "(d.fundstrf,0)=0) ) "
            End If

            ' The transaction-code filter and any type condition are added last, and rows are
            ' sorted by crdr.
            strSQL = strSQL & " and d.transactioncode=" & pAcNo & strAcCondn & " order by d.crdr"

            GetTransListByTDBatchNoForView = OpenDataTable(strSQL, "TransList", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransListByTDBatchNoForView", g_modName, True)
        End Try
    End Function

End Class
