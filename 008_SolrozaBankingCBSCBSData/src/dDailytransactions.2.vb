' Builds account statement rows for a range of account numbers and a date range. It works inside
' the daily-transactions data class and stages its result in a work table named per terminal. Two
' modes exist: one placeholder row for each account with no postings in the period, or the
' authorised postings from the current-day table, the monthly table, or both combined with UNION
' ALL. SQL text is assembled separately for Oracle and SQL Server, chosen by the inherited DBType.
' The staged table is read back into a DataTable and dropped again in Finally, so nothing is left
' between calls.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports VstlCKBarcode128


Imports Solroza.Banking.CBS.DBDefinition
Imports Solroza.Banking.CBS.Enums

Partial Public Class dDailytransactions
    Inherits DataCommon


#Region "Constants"

#End Region

#Region " Function and Methods "

    ''' <summary>
    ''' Returns the statement rows for accounts pFromAc through pToAc. pOnlyNillTrnAc switches to
    ''' listing accounts without postings in the period. pWorkingDate decides whether current-day
    ''' postings, monthly postings or both are read. When pCloseInd is 0, accounts with status 9 are
    ''' excluded. pTerminalId keeps the work table of one terminal apart from others. Every column
    ''' list keeps the same shape so callers can bind either mode alike.
    ''' </summary>
    Public Function GetStatementListForMultipleAc(ByVal pBranchCode As Integer, ByVal pWorkingDate As Date, ByVal pFromAc As Long, ByVal pToAc As Long, ByVal pFromDate As Date, ByVal pToDate As Date, _
       ByVal pCloseInd As Short, ByVal pOnlyNillTrnAc As Boolean, ByVal pTerminalId As Int32, ByVal pUserId As Int32) As DataTable
        Dim szTempTableName As String
        Dim szQuery As String = ""
        Dim szQuerySup As String = ""
        Dim szQuery1 As String = ""
        Dim dtStatementList As New DataTable
        Dim ssql As String

        Try

            ' On SQL Server the # prefix makes a session-local temporary table, while Oracle gets
            ' an ordinary table. In both cases the terminal id suffix separates concurrent
            ' callers.
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                szTempTableName = "#PartyStmtTemp" & pTerminalId
            Else
                szTempTableName = "PartyStmtTemp" & pTerminalId
            End If
            ' Dropping first clears any table left by an earlier failed call for the same
            ' terminal. Without it the CREATE TABLE or SELECT INTO below would fail because the
            ' table already exists.
            DropTableExist(szTempTableName, True)
            'Create Temp Table
            If pOnlyNillTrnAc = True Then
                ' Oracle nil mode treats an account as idle when it has no balances row dated in
                ' the period. Its opening balance comes from a balances row dated after pToDate,
                ' falling back to the account's own opening balance. The zero and blank filler
                ' columns give the same layout as transaction mode.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ssql = "Create Table " + szTempTableName + " as " & _
                        "select a.acno,'" + CStr(pToDate) + "' as tdate,' ' as trntype,'No Transactions' as particulars, " & _
                        "0 as chequenumber,0 as depositnumber,0 as crdr,0 as amount,0 as recno,0 as branchcode, a.customernumber as custno,a.name, " & _
                        "nvl((select * from (select openingbalance from balances  where trndate>'" + GetDateStringForSQL(pToDate, False) + "' and acno=a.acno ) where rownum<2 ),a.openingbalance) OPBal, " & _
                        "NVL(a.openingbalance,0) clbal,0 as credit,0 as debit, " & _
                        "NVL(a.openingbalance,0) balance,a.basetype as basetype, a.currencycode,at.alphacode,at.code as atype,c.Emailid,to_date(Null) as ValueDate " & _
                        "from accounts a left outer join customer c on a.customernumber=c.code , accounttype at " & _
                        " where a.actype=at.code and a.currencycode=at.currencycode and " & _
                        " a.acno not in (select distinct acno from balances where acno between " + CStr(pFromAc) + " and " + CStr(pToAc) + " and trndate between '" + GetDateStringForSQL(pFromDate, False) + "' and '" + GetDateStringForSQL(pToDate, False) + "')" & _
                        " and a.acno between " + CStr(pFromAc) + " and " + CStr(pToAc)


                    ' Status 9 accounts are filtered out only when pCloseInd is 0. Any other value
                    ' keeps them in the list.
                    If pCloseInd = 0 Then
                        ssql = ssql & " and NVL(a.status,0)<>9"
                    End If
                    ssql = ssql + " order by acno"
                    ExecuteQuery(ssql, True, 180)

                Else
                    ' SQL Server nil mode decides idleness from monthlytransactions and
                    ' dailytransactions instead of balances. For the opening balance it takes the
                    ' earliest balances row after pToDate through TOP 1 ordered by trndate. The
                    ' extra Type column is fixed at 0.
                    ssql = "select a.acno,'" + CStr(pToDate) + "' as tdate,' ' as trntype,'No Transactions' as particulars, " & _
                       " 0 as chequenumber,0 as depositnumber,0 as crdr,0 as amount,0 as recno,a.branchcode as branchcode, " & _
                       " a.customernumber as custno,a.name, " & _
                       " opbal=isnull((select top 1 isnull(openingbalance,0) from balances  where trndate>'" + GetDateStringForSQL(pToDate, False) + "' and acno=a.acno order by trndate),a.openingbalance), " & _
                       " clbal=isnull(a.openingbalance,0),0 as credit,0 as debit, " & _
                       " balance=isnull(a.openingbalance,0),a.basetype as basetype, " & _
                       " a.currencycode,at.alphacode,at.code as atype,c.Emailid,'' as ValueDate,0 as Type into " + szTempTableName & _
                       " from accounts a left outer join customer c on a.customernumber=c.code ,accounttype at " & _
                       "  where a.actype=at.code and a.currencycode=at.currencycode " & _
                       " and   " & _
                       " a.acno not in " & _
                       " (select acno from monthlytransactions where acno between " + CStr(pFromAc) + " and " + CStr(pToAc) & _
                       " and trndate between '" + GetDateStringForSQL(pFromDate, False) + "' and '" + GetDateStringForSQL(pToDate, False) & _
                       "' group by acno " & _
                       " union all " & _
                       "select acno from dailytransactions where acno between " + CStr(pFromAc) + " and " + CStr(pToAc) & _
                       " and trndate between '" + GetDateStringForSQL(pFromDate, False) + "' and '" + GetDateStringForSQL(pToDate, False) & _
                       "' group by acno)  and a.acno between " + CStr(pFromAc) + " and " + CStr(pToAc)

                    If pCloseInd = 0 Then
                        ssql = ssql & " and IsNull(a.status,0)<>9"
                    End If
                    ssql = ssql + " order by acno"
                    ExecuteQuery(ssql, False, 180)
                End If

                ' Idle accounts have no movement, so the closing balance is set equal to the
                ' opening balance. For example, if the first balances row after pToDate holds 500,
                ' both opbal and clbal become 500.
                szQuery = "update " + szTempTableName + " set clbal=opbal"
                If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    ExecuteQuery(szQuery, False, 180)
                Else
                    ExecuteQuery(szQuery, True, 180)
                End If
                szQuery = "select * from " + szTempTableName + " order by acno,tdate,recno"
            Else
                ' Transaction mode, Oracle, current-day part. It takes only authorised rows with
                ' status 0 and type below 27 or null. clbal is the clear balance from
                ' accountmaster, else from glpl, else 0. crdr values below 4 count as credit and
                ' values above 3 as debit, so crdr 2 with amount 100 gives credit 100 and debit 0.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    szQuery = "Create Table " + szTempTableName + " as " & _
                        "select d.acno as acno,d.trndate as tdate,NVL((select name from transactiontype where code=d.type),'') trntype,d.particulars, " & _
                        "d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,a.name,a.customernumber as custno, " & _
                        "a.openingbalance as opbal,NVL(NVL((select NVL(clearbalance,0) from accountmaster where acno=a.acno),(select NVL(clearbalance,0) from glpl where acno=a.acno)),0) clbal, " & _
                        "case when crdr<4 then amount else 0 end credit,case when crdr>3 then amount else 0 end debit,NVL(a.openingbalance,0) balance,a.basetype as basetype, " & _
                        "a.currencycode,at.alphacode,at.code as atype,c.Emailid,d.ValueDate,br.alphacode as bralpha,d.type  from dailytransactions d,accounts a left outer join Customer c on a.customernumber=c.code  ,accounttype at,branchmaster br" & _
                        " where d.branchcode=br.code and a.actype=at.code and a.currencycode=at.currencycode and" & _
                        " d.acno=a.acno and d.authorised=1 and NVL(d.status,0)=0 and (d.type<27 or d.type is null) and d.acno between " + CStr(pFromAc) + " and " + CStr(pToAc)
                    'When for a whole year and the monthly transaction is used instead of transactionmaster then clbal 930
                    'that is why replaced ClBal= clearbalance for oracle
                Else
                    ' The same current-day query in SQL Server syntax, with SELECT INTO creating
                    ' the work table. Neither dialect filters dailytransactions by trndate; only
                    ' the account range and status limit it.
                    szQuery = " select d.acno as acno,d.trndate as tdate,trntype=isnull((select name from transactiontype where code=d.type),''),d.particulars, " & _
                       " d.chequenumber,d.depositnumber,d.crdr,d.amount,d.auto as recno,d.branchcode,a.name,a.customernumber as custno, " & _
                       " a.openingbalance as opbal,clbal=isnull(isnull((select isnull(clearbalance,0) from accountmaster where acno=a.acno),(select isnull(clearbalance,0) from glpl where acno=a.acno)),0), " & _
                       " credit=case when crdr<4 then amount else 0 end,debit=case when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0),a.basetype as basetype, " & _
                       " a.currencycode,at.alphacode,at.code as atype,c.Emailid,d.ValueDate,br.alphacode as bralpha,d.type into " + szTempTableName & _
                       " from dailytransactions d,accounts a left outer join Customer c on a.customernumber=c.code , accounttype at,branchmaster br " & _
                       " where d.branchcode=br.code and a.actype=at.code and a.currencycode=at.currencycode and" & _
                       " d.acno=a.acno and d.authorised=1 and IsNull(d.status,0)=0 and (d.type<27 or d.type is null)  and d.acno between " + CStr(pFromAc) + " and " + CStr(pToAc)
                End If
                ' GetIsNullForSQL supplies the dialect's null-replacement function name, so one
                ' line serves both databases.
                If pCloseInd = 0 Then
                    szQuery = szQuery & " and " + GetIsNullForSQL() + "(a.status,0)<>9"
                End If
                ' The branch filter applies when the range passes these account-number thresholds.
                ' A branch code of 9999 skips it.
                If (pFromAc > 9.999001E+12 Or pToAc > 9.999001E+11) AndAlso pBranchCode <> 9999 Then  'BRANCH ACCOUNTS
                    szQuery = szQuery & " and d.branchcode=" + CStr(pBranchCode)
                End If
                ' Monthly postings are needed whenever the period starts or ends before the
                ' working date.
                If (pFromDate < pWorkingDate Or pToDate < pWorkingDate) Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' When the period also reaches the working date, this query is appended
                        ' after the current-day query with UNION ALL. The CREATE TABLE prefix is
                        ' therefore left off, because it is only valid at the head of the combined
                        ' statement.
                        If (pFromDate = pWorkingDate Or pToDate = pWorkingDate) Then

                        Else
                            szQuerySup = "Create Table " + szTempTableName + " as"
                        End If
                        ' Monthly rows carry their own stored opening and closing balances per
                        ' posting. Current-day rows instead take account-level values.
                        szQuerySup = szQuerySup & " " & "Select m.acno as acno,m.trndate as tdate,NVL((select name from transactiontype where code=m.type),'') trntype,m.particulars, " & _
                                "m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,a.name,a.customernumber as custno, " & _
                                "m.openingbalance as opbal,m.closingbalance as clbal," & _
                                  "case when crdr<4 then amount else 0 end credit,case when crdr>3 then amount else 0 end debit,NVL(a.openingbalance,0) balance,a.basetype as basetype, " & _
                                "a.currencycode,at.alphacode,at.code as atype,c.EmailId,m.ValueDate,br.alphacode as bralpha ,m.type" & _
                                " from monthlytransactions m,accounts a left outer join Customer c on a.Customernumber=c.code ,accounttype at,branchmaster br " & _
                                " where m.branchcode=br.code and  a.actype=at.code and a.currencycode=at.currencycode and" & _
                                " m.acno=a.acno and m.authorised=1 and NVL(m.status,0)=0 and (m.type<27 or m.type is null) " & _
                                " and m.acno between " + CStr(pFromAc) + " and " + CStr(pToAc) & _
                                " and m.trndate between '" + GetDateStringForSQL(pFromDate, False) + "' and '" + GetDateStringForSQL(pToDate, False) & "'"
                        If pCloseInd = 0 Then
                            szQuerySup = szQuerySup & " and nvl(a.status,0)<>9"
                        End If
                    Else
                        szQuerySup = "select m.acno as acno,m.trndate as tdate,trntype=isnull((select name from transactiontype where code=m.type),''),m.particulars, " & _
                               " m.chequenumber,m.depositnumber,m.crdr,m.amount,m.auto as recno,m.branchcode,a.name,a.customernumber as custno, " & _
                                " m.openingbalance as opbal,m.closingbalance as clbal," & _
                        "credit=case when crdr<4 then amount else 0 end,debit=case when crdr>3 then amount else 0 end,balance=isnull(a.openingbalance,0),a.basetype as basetype, " & _
                        " a.currencycode,at.alphacode,at.code as atype,c.EmailId,m.ValueDate,br.alphacode as bralpha,m.type "
                        ' On SQL Server, INTO is added only when this SELECT runs alone. In a
                        ' union, INTO belongs to the first SELECT, which is the current-day query.
                        If (pFromDate = pWorkingDate Or pToDate = pWorkingDate) Then

                        Else
                            szQuerySup = szQuerySup + " into " + szTempTableName
                        End If

                        szQuerySup = szQuerySup & " from monthlytransactions m,accounts a left outer join Customer c on a.Customernumber=c.code ,accounttype at,branchmaster br " & _
                           " where m.branchcode=br.code " & _
                            " and  a.actype=at.code and a.currencycode=at.currencycode and" & _
                            " m.acno=a.acno and m.authorised=1 and IsNull(m.status,0)=0 and (m.type<27 or m.type is null) " & _
                            " and m.acno between " + CStr(pFromAc) + " and " + CStr(pToAc) & _
                            " and m.trndate between '" + GetDateStringForSQL(pFromDate, False) + "' and '" + GetDateStringForSQL(pToDate, False) & "'"
                        If pCloseInd = 0 Then
                            szQuerySup = szQuerySup & " and IsNull(a.status,0)<>9"
                        End If
                    End If


                    ' The same branch restriction as the current-day part, applied through
                    ' m.branchcode.
                    If (pFromAc > 9.999001E+12 Or pToAc > 9.999001E+11) AndAlso pBranchCode <> 9999 Then  'BRANCH ACCOUNTS
                        szQuerySup = szQuerySup & " and m.branchcode=" + CStr(pBranchCode)
                    End If

                End If
                ' Choosing the final statement, with a working date of the 15th: from the 15th to
                ' the 15th reads current-day rows only. From the 1st to the 15th runs the
                ' current-day query with INTO, then UNION ALL with the monthly query. From the 1st
                ' to the 10th runs the monthly query alone, carrying its own CREATE TABLE or INTO.
                If pFromDate = pWorkingDate And pToDate = pWorkingDate Then
                    szQuery1 = szQuery
                    szQuerySup = ""
                End If
                If pFromDate < pWorkingDate And pToDate = pWorkingDate Then
                    szQuery1 = szQuery
                End If
                ' When no current-day query was chosen, the monthly query becomes the whole
                ' statement. That is why it was given its own table-creating clause.
                If szQuerySup <> "" Then
                    If szQuery1 <> "" Then
                        szQuery1 = szQuery1 + " UNION ALL " + szQuerySup
                    Else
                        szQuery1 = szQuerySup

                    End If
                End If
                ' A single ORDER BY at the end sorts the whole combined result as it is written
                ' into the work table.
                szQuery1 = szQuery1 + " order by acno,tdate,recno"
                ' Oracle and SQL Server statements are run with a different second argument to
                ' ExecuteQuery, as in the nil branch above.
                If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    ExecuteQuery(szQuery1, False, 180)
                Else

                    ExecuteQuery(szQuery1, True, 180)

                End If

                ' Reading back in account, date and record-number order keeps each account's
                ' postings together and in posting sequence.
                szQuery = "select * from " + szTempTableName + " order by acno,tdate,recno"
            End If
            ' The read must happen here, before Finally drops the work table.
            dtStatementList = OpenDataTable(szQuery, TableName, True)
            GetStatementListForMultipleAc = dtStatementList

        Catch ex As Exception
            ' Failures are wrapped together with the method and module names and rethrown, so
            ' callers get an exception rather than an empty table.
            Throw basGen.LANVOVEXError(ex, "GetStatementListForMultipleAc", g_modName, True)
        Finally
            ' The work table is dropped on success and on failure alike, so the next call from
            ' this terminal starts without it.
            If szTempTableName.Trim <> "" Then
                DropTableExist(szTempTableName, True)
            End If
        End Try
    End Function

#End Region


End Class
