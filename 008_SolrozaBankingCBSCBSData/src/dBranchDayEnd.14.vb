' Builds the data for a branch snapshot report and returns it as a DataTable. RepType chooses one
' of three reports: a day's transactions split into six report groups, a count and balance summary
' of accounts by type, or GL opening and closing balances. The date, branch and transaction-code
' filters are spliced into SQL text. Oracle and SQL Server each get their own text, which differ
' in null functions, row limiting, case handling of currency codes and how work tables are
' created. For the transaction report, two work tables are filled first and then unioned with four
' direct queries, so creating them, reading them through OpenDataTable and dropping them must
' happen in that order on one connection. Any exception is wrapped and rethrown, and Finally
' either drops the work tables (Oracle) or calls cnClose (SQL Server).
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dBranchDayEnd
    Inherits DataCommon

    ''' <summary>
    ''' RepType 0 builds the transaction snapshot, 1 the account count and balance summary, and 2
    ''' the GL opening and closing balances; any other value leaves SQLStr empty and passes it to
    ''' OpenDataTable as is. FDate and mWorkingDate go through CDate, so a value it cannot convert
    ''' raises an error that the Catch wraps. mBranchCode 9999 means no filter on the code column,
    ''' and the mFromBranch to mToBranch range is used instead of mBranchCode only when both bounds
    ''' are nonzero.
    ''' </summary>
    Public Function GetSnapReport(ByVal RepType As Integer, ByVal FDate As Object, ByVal mWorkingDate As Object, ByVal mBranchCode As Long, Optional ByVal mFromBranch As Integer = 0, Optional ByVal mToBranch As Integer = 0) As DataTable
        ' In case 0 this holds a transaction table name, but in cases 1 and 2 it holds a WHERE
        ' fragment starting with "and", so its meaning depends on RepType.
        Dim sBranch As String
        Dim sTransaction As String
        Dim SQLStr As String = ""
        Dim sTrnTable As String
        Dim Temp1Table As String, Temp2Table As String
        Dim SQLStr1 As String

        Dim MyTable As System.Data.DataTable

        MyTable = New System.Data.DataTable
        ' Both names stay empty unless RepType is 0, and are still handed to DropTableExist after
        ' the read and in Finally.
        Temp1Table = ""
        Temp2Table = ""
        Try
            Select Case RepType
                Case 0
                    ' The fragment ends with "and" so it can sit right after Where in every case 0
                    ' query. The date is formatted with SQLDATEFORMAT(False) under usCulture, so
                    ' the literal does not follow the machine's regional settings.
                    sTrnTable = " d.TrnDate = '" & CDate(FDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and "
                    ' The comparison is on full DateTime values, so dailytransactions is read only
                    ' when FDate equals the working date exactly, time of day included; any other
                    ' value goes to the table named by GetTrnMonthTableName.
                    If CDate(FDate) = CDate(mWorkingDate) Then
                        sBranch = " dailytransactions "
                    Else
                        sBranch = GetTrnMonthTableName(CDate(FDate), True)
                        ' A blank or all-space name from GetTrnMonthTableName falls back to
                        ' MonthlyTransactions.
                        If Trim(sBranch) = "" Then
                            sBranch = " MonthlyTransactions "
                        End If
                    End If
                    ' Both bounds must be nonzero for the range to apply: with mFromBranch 100 and
                    ' mToBranch 0 the range is ignored and mBranchCode decides. The bounds and
                    ' mBranchCode are compared with d.TransactionCode here, not with a branch
                    ' column.
                    If mFromBranch <> 0 And mToBranch <> 0 Then
                        sTransaction = " and  d.TransactionCode Between  " & mFromBranch & " and " & mToBranch & ""
                    Else
                        ' 9999 gives the always-true d.TransactionCode = d.TransactionCode, which
                        ' keeps the query shape with no real filter; it still leaves out rows
                        ' whose TransactionCode is NULL, because NULL = NULL is not true in SQL.
                        If mBranchCode <> 9999 Then
                            sTransaction = " and  d.TransactionCode = " & mBranchCode & ""
                        Else
                            sTransaction = " and  d.TransactionCode = d.TransactionCode "
                        End If
                    End If

                    ' On SQL Server the # prefix makes these local temporary tables, visible only
                    ' to the session that created them. The ExecuteQuery calls below and
                    ' OpenDataTable at the end must therefore run on the same connection. On
                    ' Oracle they are ordinary tables whose names carry a suffix unique to this
                    ' call, and must be dropped explicitly.
                    If DBType = DataBaseTypeEnum.SqlServer Then
                        Temp1Table = "#tmp1SNAP" & RepType
                        Temp2Table = "#tmp2SNAP" & RepType
                    Else
                        ' The N format gives 32 hex digits without hyphens. Keeping 20 makes a
                        ' name such as tmp1SNAP0 plus suffix 29 characters long, under Oracle's
                        ' traditional 30-character identifier limit, while still differing between
                        ' calls.
                        Dim sSuffix As String = System.Guid.NewGuid().ToString("N").Substring(0, 20)
                        Temp1Table = "tmp1SNAP" & RepType & sSuffix
                        Temp2Table = "tmp2SNAP" & RepType & sSuffix
                    End If

                    ' Dropping first clears a table of the same name left over in the session or
                    ' schema, which would otherwise make the CREATE TABLE or SELECT INTO below
                    ' fail.
                    DropTableExist(Temp1Table, True)
                    DropTableExist(Temp2Table, True)

                    ' Both work-table queries keep only rows with status 0, authorised 1, a
                    ' non-null type under 26 other than 8, 10 and 21, and a batch number other
                    ' than 1. They also leave out rows posted to a teller GL account (a nonzero
                    ' tellerglacno in users) or to the GL account of account type code 1. The rows
                    ' go into a work table so that the final query can join the substituted acno
                    ' back to accounts.
                    If DBType = DataBaseTypeEnum.Oracle Then

                        ' Report type 1 puts rows with crdr 1 into the first work table. For a
                        ' fund transfer (fundstrf = 1) the account shown is the counter leg's: the
                        ' row in the same batch and date, posted under the same transaction code, whose crdr is
                        ' 3 when this row's crdr is 1 and 6 otherwise. When several rows match,
                        ' rownum < 2 keeps one of them. When none matches, acno is NULL and the
                        ' rejoin on Acno in the final query drops the row.
                        SQLStr1 = "Create Table " & Temp1Table & " AS Select 1 as Reportype,d.branchcode,d.transactioncode, d.actype," _
                        & "case when d.fundstrf=1 then (select dr.acno from " & sBranch & " dr  where dr.TDBatchNumber = d.TDBatchNumber And dr.transactioncode = d.transactioncode and dr.authorised=1 and nvl(dr.status,0)=0 and " _
                        & "dr.crdr = case when d.crdr=1 then 3 else 6 end and dr.TrnDate = d.TrnDate and rownum < 2)" _
                        & " else " _
                        & "d.acno end as acno , a.name, d.particulars, d.amount,d.tdbatchnumber,d.crdr,at.Accountname,d.type,at.CurrencyCode " _
                        & " from " & sBranch & " d, accounts a ,accounttype at " _
                        & " Where " & sTrnTable & " d.Acno = a.Acno And at.Code = a.AcType And d.AcType = at.Code And UPPER(d.CurrencyCode) = UPPER(a.CurrencyCode) And d.AcType = a.AcType" _
                        & " And UPPER(at.CurrencyCode) = UPPER(d.CurrencyCode) And UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) " & sTransaction & "  " _
                        & " and d.status = 0 and d.authorised = 1 and d.type is not null and d.type < 26 and d.TYPE <> 10 AND D.TYPE <>21 AND D.TYPE <> 8" _
                        & " and d.crdr IN (1) and d.tdbatchnumber <>1 and D.acno not in(select hoaccountnumber from branchhoaccounts where d.fundstrf=0 or d.fundstrf is null)" _
                        & "  And D.acno not in (select Tellerglacno from users where tellerglacno <> 0)" _
                        & " AND d.ACNO NOT IN(Select glaccountnumber from accounttype where code = 1) "

                        ' The CREATE TABLE AS runs at once; the union built below names
                        ' Temp1Table, so this must complete before OpenDataTable runs it.
                        ExecuteQuery(SQLStr1, True, 180)
                    Else

                        ' SQL Server form of the same query. SELECT INTO creates and fills the #
                        ' table in one statement, TOP 1 replaces rownum < 2, IsNull replaces nvl,
                        ' and currency codes are compared without UPPER, so matching follows the
                        ' column collation.
                        SQLStr1 = "Select 1 as Reportype,d.branchcode,d.transactioncode, d.actype," _
                        & "case when d.fundstrf=1 then (select top 1 dr.acno from " & sBranch & " dr  where dr.TDBatchNumber = d.TDBatchNumber And dr.transactioncode = d.transactioncode and dr.authorised=1 and IsNull(dr.status,0)=0 and " _
                        & "dr.crdr = case when d.crdr=1 then 3 else 6 end and dr.TrnDate = d.TrnDate)" _
                        & " else " _
                        & "d.acno end as acno , a.name, d.particulars, d.amount,d.tdbatchnumber,d.crdr,at.Accountname,d.type,at.CurrencyCode " _
                        & " into " & Temp1Table & " from " & sBranch & " d, accounts a ,accounttype at " _
                        & " Where " & sTrnTable & " d.Acno = a.Acno And at.Code = a.AcType And d.AcType = at.Code And d.CurrencyCode = a.CurrencyCode And d.AcType = a.AcType" _
                        & " And at.CurrencyCode = d.CurrencyCode And at.CurrencyCode = a.CurrencyCode " & sTransaction & "  " _
                        & " and d.status = 0 and d.authorised = 1 and d.type is not null and d.type < 26 and d.TYPE <> 10 AND D.TYPE <>21 AND D.TYPE <> 8" _
                        & " and d.crdr IN (1) and d.tdbatchnumber <>1 and D.acno not in(select hoaccountnumber from branchhoaccounts where d.fundstrf=0 or d.fundstrf is null) " _
                        & " And D.acno not in (select Tellerglacno from users where tellerglacno <> 0)" _
                        & " AND d.ACNO NOT IN(Select glaccountnumber from accounttype where code = 1) "

                        ExecuteQuery(SQLStr1, False, 180)
                    End If

                    ' The second work table repeats the first query for crdr 4 rows, tagged report
                    ' type 2. Because d.crdr is 4, not 1, the CASE looks for a counter leg with
                    ' crdr 6: a crdr 4 fund-transfer row in batch 500 takes the acno of a crdr 6
                    ' row in batch 500 with the same date and transaction code.
                    If DBType = DataBaseTypeEnum.Oracle Then

                        ' The head-office exclusion is correlated on d.fundstrf. For a row with
                        ' fundstrf 0 or NULL the subquery lists every hoaccountnumber, and the row
                        ' is dropped if its acno is one of them. For any other fundstrf, including
                        ' 1, the subquery is empty and head-office accounts stay in.
                        SQLStr1 = "Create Table " & Temp2Table & " AS Select 2 as Reportype,d.branchcode,d.transactioncode, d.actype," _
                        & "case when d.fundstrf=1 then (select dr.acno from " & sBranch & " dr  where dr.TDBatchNumber = d.TDBatchNumber And dr.transactioncode = d.transactioncode and dr.authorised=1 and nvl(dr.status,0)=0 and " _
                        & "dr.crdr = case when d.crdr=1 then 3 else 6 end and dr.TrnDate = d.TrnDate and rownum < 2)" _
                        & " else " _
                        & "d.acno end as acno , a.name, d.particulars, d.amount,d.tdbatchnumber,d.crdr,at.Accountname,d.type,at.CurrencyCode " _
                        & " from " & sBranch & " d, accounts a ,accounttype at " _
                        & " Where " & sTrnTable & " d.Acno = a.Acno And at.Code = a.AcType And d.AcType = at.Code And UPPER(d.CurrencyCode) = UPPER(a.CurrencyCode) And d.AcType = a.AcType" _
                        & " And UPPER(at.CurrencyCode) = UPPER(d.CurrencyCode) And UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) " & sTransaction & "  " _
                        & " and d.status = 0 and d.authorised = 1 and d.type is not null and d.type < 26 and d.TYPE <> 10 AND D.TYPE <>21 AND D.TYPE <> 8" _
                        & " and d.crdr IN (4) and d.tdbatchnumber <>1 and D.acno not in(select hoaccountnumber from branchhoaccounts where d.fundstrf=0 or d.fundstrf is null)" _
                        & "  And D.acno not in (select Tellerglacno from users where tellerglacno <> 0)" _
                        & " AND d.ACNO NOT IN(Select glaccountnumber from accounttype where code = 1) "

                        ' Like the first work table, this one must be filled before the union
                        ' below reads it.
                        ExecuteQuery(SQLStr1, True, 180)
                    Else

                        ' SQL Server counterpart of the crdr 4 query, with the same substitutions
                        ' as the first work table.
                        SQLStr1 = "Select 2 as Reportype,d.branchcode,d.transactioncode, d.actype," _
                        & "case when d.fundstrf=1 then (select top 1 dr.acno from " & sBranch & " dr  where dr.TDBatchNumber = d.TDBatchNumber And dr.transactioncode = d.transactioncode and dr.authorised=1 and IsNull(dr.status,0)=0 and " _
                        & "dr.crdr = case when d.crdr=1 then 3 else 6 end and dr.TrnDate = d.TrnDate)" _
                        & " else " _
                        & "d.acno end as acno , a.name, d.particulars, d.amount,d.tdbatchnumber,d.crdr,at.Accountname,d.type,at.CurrencyCode " _
                        & " into " & Temp2Table & " from " & sBranch & " d, accounts a ,accounttype at " _
                        & " Where " & sTrnTable & " d.Acno = a.Acno And at.Code = a.AcType And d.AcType = at.Code And d.CurrencyCode = a.CurrencyCode And d.AcType = a.AcType" _
                        & " And at.CurrencyCode = d.CurrencyCode And at.CurrencyCode = a.CurrencyCode " & sTransaction & "  " _
                        & " and d.status = 0 and d.authorised = 1 and d.type is not null and d.type < 26 and d.TYPE <> 10 AND D.TYPE <>21 AND D.TYPE <> 8" _
                        & " and d.crdr IN (4) and d.tdbatchnumber <>1 and D.acno not in(select hoaccountnumber from branchhoaccounts where d.fundstrf=0 or d.fundstrf is null) " _
                        & " And D.acno not in (select Tellerglacno from users where tellerglacno <> 0)" _
                        & " AND d.ACNO NOT IN(Select glaccountnumber from accounttype where code = 1) "

                        ExecuteQuery(SQLStr1, False, 180)
                    End If

                    ' The final query first reads both work tables back and joins each row's acno,
                    ' which may be the counter leg's, to accounts and accounttype again. Rows
                    ' whose acno has no account, or whose account currency differs from the stored
                    ' CurrencyCode, fall out here.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' actype, name and AccountName come from this rejoin, so for a fund
                        ' transfer they describe the counter-leg account. Particulars, amount,
                        ' batch, crdr, type and CurrencyCode stay those of the original row. The
                        ' name and Accountname saved in the work table are not used.
                        SQLStr = "select d.Reportype,d.branchcode,d.transactioncode,a.actype,d.acno,a.name,d.particulars,d.amount," _
                               & " d.TDBatchNumber , d.CrDr, at.AccountName, d.Type, d.CurrencyCode from " & Temp1Table & " d,Accounts a,accounttype at" _
                               & " where d.Acno = a.Acno And a.AcType = at.Code And UPPER(d.CurrencyCode) = UPPER(at.CurrencyCode)" _
                               & " And UPPER(a.CurrencyCode) = UPPER(at.CurrencyCode)"

                        ' UNION ALL keeps duplicate rows, so two identical postings both appear in
                        ' the report.
                        SQLStr = SQLStr & " UNION ALL select d.Reportype,d.branchcode,d.transactioncode,a.actype,d.acno,a.name,d.particulars,d.amount," _
                               & " d.TDBatchNumber , d.CrDr, at.AccountName, d.Type, d.CurrencyCode from " & Temp2Table _
                               & " d,Accounts a,accounttype at where d.Acno = a.Acno And a.AcType = at.Code And UPPER(d.CurrencyCode) = UPPER(at.CurrencyCode) And UPPER(a.CurrencyCode) = UPPER(at.CurrencyCode) "


                        ' Groups 3 and 4 read crdr 3 and crdr 6 rows straight from the transaction
                        ' table, each with its own acno. Besides the work-table filters they
                        ' require fritransindicator 0 or NULL, and their head-office exclusion
                        ' applies whatever fundstrf is.
                        SQLStr = SQLStr & " Union All select 3 as Reportype, " _
                                        & "d.branchcode,d.transactioncode, " _
                                        & "a.actype, a.acno, a.name, d.particulars, d.amount,d.tdbatchnumber,d.crdr,at.Accountname,d.type,at.CurrencyCode " _
                                        & " from " & sBranch & " d, accounts a ,accounttype at " _
                                        & " Where " & sTrnTable & " d.Acno = a.Acno And at.Code = a.AcType And d.AcType = at.Code And UPPER(d.CurrencyCode) = UPPER(a.CurrencyCode) And d.AcType = a.AcType" _
                                        & " And UPPER(at.CurrencyCode) = UPPER(d.CurrencyCode) And UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode)  " & sTransaction & " " _
                                        & " and d.status = 0 and d.authorised = 1 and d.type is not null and d.type < 26 and nvl(d.fritransindicator,0)=0 and d.TYPE <> 10 AND D.TYPE <>21 AND D.TYPE <> 8 " _
                                        & " and d.crdr IN (3) and d.tdbatchnumber <>1 and D.acno not in(select hoaccountnumber from branchhoaccounts)" _
                                        & "  And D.acno not in (select Tellerglacno from users where tellerglacno <> 0)" _
                                        & " AND d.ACNO NOT IN(Select glaccountnumber from accounttype where code = 1) " _
                                        & " Union All select 4 as Reportype, " _
                                        & "d.branchcode,d.transactioncode, " _
                                        & "a.actype, a.acno, a.name, d.particulars, d.amount,d.tdbatchnumber,d.crdr,at.Accountname,d.type,at.CurrencyCode "

                        ' Completes group 4, which differs from group 3 only in taking crdr 6.
                        SQLStr = SQLStr & " from " & sBranch & " d, accounts a ,accounttype at " _
                                        & " Where " & sTrnTable & " d.Acno = a.Acno And at.Code = a.AcType And d.AcType = at.Code And UPPER(d.CurrencyCode) = UPPER(a.CurrencyCode) And d.AcType = a.AcType" _
                                        & " And UPPER(at.CurrencyCode) = UPPER(d.CurrencyCode) And UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) " & sTransaction & " " _
                                        & " and d.status = 0 and d.authorised = 1 and d.type is not null and d.type < 26 and nvl(d.fritransindicator,0)=0 and d.TYPE <> 10 AND D.TYPE <>21 AND D.TYPE <> 8 " _
                                        & " and d.crdr IN (6) and d.tdbatchnumber <>1 and D.acno not in(select hoaccountnumber from branchhoaccounts)" _
                                        & "And D.acno not in (select Tellerglacno from users where tellerglacno <> 0) " _
                                        & " AND d.ACNO NOT IN(Select glaccountnumber from accounttype where code = 1) " _
                                        & " Union All select 5 as Reportype, " _
                                        & "d.branchcode,D.TRANSACTIONCODE, " _
                                        & "a.actype, a.acno, a.name, d.particulars, d.amount,d.tdbatchnumber,d.crdr,at.Accountname,d.type,at.CurrencyCode "

                        ' Groups 5 and 6 take the rows kept out of groups 3 and 4: type 8, 10 or
                        ' 21, or fritransindicator 1. They have no type < 26 limit and no
                        ' head-office, teller or GL exclusions. For crdr 3, a type 10 row goes to
                        ' group 5, a type 5 row with fritransindicator 0 goes to group 3, and a
                        ' type 30 row with fritransindicator 0 fits neither group and is not
                        ' reported.
                        SQLStr = SQLStr & " from " & sBranch & " d, accounts a ,accounttype at " _
                                        & " Where " & sTrnTable & " d.Acno = a.Acno And at.Code = a.AcType And d.AcType = at.Code And UPPER(d.CurrencyCode) = UPPER(a.CurrencyCode) And d.AcType = a.AcType" _
                                        & " And UPPER(at.CurrencyCode) = UPPER(d.CurrencyCode) And UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) " & sTransaction & " " _
                                        & " and d.status = 0 and d.authorised = 1 and d.type is not null and (d.TYPE in (8,10,21) or nvl(d.fritransindicator,0)=1) " _
                                        & " and d.crdr IN (3) and d.tdbatchnumber <>1 " _
                                        & " Union All select 6 as Reportype, " _
                                        & "d.branchcode,D.TRANSACTIONCODE, " _
                                        & "a.actype, a.acno, a.name, d.particulars, d.amount,d.tdbatchnumber,d.crdr,at.Accountname,d.type,at.CurrencyCode "

                        ' The ORDER BY closes the whole union. It sorts the combined rows by
                        ' report group, then crdr, branch, account type and transaction type.
                        SQLStr = SQLStr & " from " & sBranch & " d, accounts a ,accounttype at " _
                                        & " Where " & sTrnTable & " d.Acno = a.Acno And at.Code = a.AcType And d.AcType = at.Code And UPPER(d.CurrencyCode) = UPPER(a.CurrencyCode) And d.AcType = a.AcType" _
                                        & " And UPPER(at.CurrencyCode) = UPPER(d.CurrencyCode) And UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) " & sTransaction & " " _
                                        & " and d.status = 0 and d.authorised = 1 and d.type is not null and (d.TYPE in (8,10,21) or nvl(d.fritransindicator,0)=1) " _
                                        & " and d.crdr IN (6) and d.tdbatchnumber <>1 order by  Reportype ,Crdr,BranchCode,Actype,type "

                    Else

                        ' SQL Server version of the final query. It follows the Oracle one clause
                        ' for clause, with plain currency equality and isnull in place of nvl.
                        SQLStr = "select d.Reportype,d.branchcode,d.transactioncode,a.actype,d.acno,a.name,d.particulars,d.amount," _
                               & " d.TDBatchNumber , d.CrDr, at.AccountName, d.Type, d.CurrencyCode from " & Temp1Table & " d,Accounts a,accounttype at" _
                               & " where d.Acno = a.Acno And a.AcType = at.Code And d.CurrencyCode = at.CurrencyCode" _
                               & " And a.CurrencyCode = at.CurrencyCode"

                        SQLStr = SQLStr & " UNION ALL select d.Reportype,d.branchcode,d.transactioncode,a.actype,d.acno,a.name,d.particulars,d.amount," _
                               & " d.TDBatchNumber , d.CrDr, at.AccountName, d.Type, d.CurrencyCode from " & Temp2Table _
                               & " d,Accounts a,accounttype at where d.Acno = a.Acno And a.AcType = at.Code And d.CurrencyCode = at.CurrencyCode" _
                               & " And a.CurrencyCode = at.CurrencyCode"

                        ' Groups 3 and 4 for SQL Server, with the same fritransindicator and
                        ' exclusion rules as the Oracle text.
                        SQLStr = SQLStr & " Union All select 3 as Reportype, " _
                                        & "d.branchcode,d.transactioncode, " _
                                        & "a.actype, a.acno, a.name, d.particulars, d.amount,d.tdbatchnumber,d.crdr,at.Accountname,d.type,at.CurrencyCode " _
                                        & " from " & sBranch & " d, accounts a ,accounttype at " _
                                        & " Where " & sTrnTable & " d.Acno = a.Acno And at.Code = a.AcType And d.AcType = at.Code And d.CurrencyCode = a.CurrencyCode And d.AcType = a.AcType" _
                                        & " And at.CurrencyCode = d.CurrencyCode And at.CurrencyCode = a.CurrencyCode  " & sTransaction & " " _
                                        & " and d.status = 0 and d.authorised = 1 and d.type is not null and d.type < 26 and isnull(d.fritransindicator,0)=0 and d.TYPE <> 10 AND D.TYPE <>21 AND D.TYPE <> 8 " _
                                        & " and d.crdr IN (3) and d.tdbatchnumber <>1 and D.acno not in(select hoaccountnumber from branchhoaccounts)" _
                                        & "  And D.acno not in (select Tellerglacno from users where tellerglacno <> 0)" _
                                        & " AND d.ACNO NOT IN(Select glaccountnumber from accounttype where code = 1) " _
                                        & " Union All select 4 as Reportype, " _
                                        & "d.branchcode,d.transactioncode, " _
                                        & "a.actype, a.acno, a.name, d.particulars, d.amount,d.tdbatchnumber,d.crdr,at.Accountname,d.type,at.CurrencyCode "

                        SQLStr = SQLStr & " from " & sBranch & " d, accounts a ,accounttype at " _
                                        & " Where " & sTrnTable & " d.Acno = a.Acno And at.Code = a.AcType And d.AcType = at.Code And d.CurrencyCode = a.CurrencyCode And d.AcType = a.AcType" _
                                        & " And at.CurrencyCode = d.CurrencyCode And at.CurrencyCode = a.CurrencyCode " & sTransaction & " " _
                                        & " and d.status = 0 and d.authorised = 1 and d.type is not null and d.type < 26 and isnull(d.fritransindicator,0)=0 and d.TYPE <> 10 AND D.TYPE <>21 AND D.TYPE <> 8 " _
                                        & " and d.crdr IN (6) and d.tdbatchnumber <>1 and D.acno not in(select hoaccountnumber from branchhoaccounts)" _
                                        & "And D.acno not in (select Tellerglacno from users where tellerglacno <> 0) " _
                                        & " AND d.ACNO NOT IN(Select glaccountnumber from accounttype where code = 1) " _
                                        & " Union All select 5 as Reportype, " _
                                        & "d.branchcode,D.TRANSACTIONCODE, " _
                                        & "a.actype, a.acno, a.name, d.particulars, d.amount,d.tdbatchnumber,d.crdr,at.Accountname,d.type,at.CurrencyCode "

                        ' Groups 5 and 6 for SQL Server; as on Oracle, they carry no head-office,
                        ' teller or GL exclusions.
                        SQLStr = SQLStr & " from " & sBranch & " d, accounts a ,accounttype at " _
                                        & " Where " & sTrnTable & " d.Acno = a.Acno And at.Code = a.AcType And d.AcType = at.Code And d.CurrencyCode = a.CurrencyCode And d.AcType = a.AcType" _
                                        & " And at.CurrencyCode = d.CurrencyCode And at.CurrencyCode = a.CurrencyCode " & sTransaction & " " _
                                        & " and d.status = 0 and d.authorised = 1 and d.type is not null and (d.TYPE in (8,10,21) or isnull(d.fritransindicator,0)=1) " _
                                        & " and d.crdr IN (3) and d.tdbatchnumber <>1 " _
                                        & " Union All select 6 as Reportype, " _
                                        & "d.branchcode,D.TRANSACTIONCODE, " _
                                        & "a.actype, a.acno, a.name, d.particulars, d.amount,d.tdbatchnumber,d.crdr,at.Accountname,d.type,at.CurrencyCode "

                        ' Same sort order as the Oracle union.
                        SQLStr = SQLStr & " from " & sBranch & " d, accounts a ,accounttype at " _
                                        & " Where " & sTrnTable & " d.Acno = a.Acno And at.Code = a.AcType And d.AcType = at.Code And d.CurrencyCode = a.CurrencyCode And d.AcType = a.AcType" _
                                        & " And at.CurrencyCode = d.CurrencyCode And at.CurrencyCode = a.CurrencyCode " & sTransaction & " " _
                                        & " and d.status = 0 and d.authorised = 1 and d.type is not null and (d.TYPE in (8,10,21) or isnull(d.fritransindicator,0)=1) " _
                                        & " and d.crdr IN (6) and d.tdbatchnumber <>1 order by  Reportype ,d.Crdr,d.BranchCode,a.Actype, d.type "
                    End If
                ' Case 1 summarises accounts rather than transactions and uses no work tables.
                Case 1
                    ' Same bound logic as case 0, but the fragment filters a.BranchCode, and 9999
                    ' gives the always-true a.BranchCode = a.BranchCode.
                    If mFromBranch <> 0 And mToBranch <> 0 Then
                        sBranch = " and  a.BranchCode between  " & mFromBranch & " and " & mToBranch & ""
                    Else
                        If mBranchCode <> 9999 Then
                            sBranch = " and  a.BranchCode = " & mBranchCode & ""
                        Else
                            sBranch = " and  a.BranchCode = a.BranchCode "
                        End If
                    End If

                    ' Oracle wraps balusd in round(...,4) and to_number, while the SQL Server text
                    ' leaves it unrounded, so the two can differ from the fifth decimal onward.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        ' Group 1 counts accounts opened exactly on FDate. One half reads
                        ' accountmaster and sums clearbalance; the other reads depositmaster, sums
                        ' depositamount and reports d.scheme as the account type. Accounts with
                        ' status 9 are left out, and a NULL status counts as 0. balusd divides by
                        ' the USD notrate: a sum of 1000 at notrate 2.5 with USD at 1.25 gives
                        ' 1000 × 2.5 / 1.25 = 2000. With no USD row the scalar subquery yields
                        ' NULL, and so does balusd.
                        SQLStr = " select 1 as Reportype, " _
                             & "a.branchcode, " _
                             & "a.actype as actype, count(*) NoofAc, " _
                             & "sum(am.clearbalance) as Balance,at.accountname, " _
                             & "to_number(round(((sum(am.clearbalance) * c.notrate) " _
                             & "/ (select notrate from currency where code = 'USD')),4)) as balusd   " _
                             & "from accountmaster am, accounts a,accounttype at, currency c  " _
                             & "Where a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode) and a.Acno = am.Acno And nvl(a.Status,0) <> 9 and UPPER(a.currencycode) = UPPER(c.code) " & sBranch & " " _
                             & " and a.openingdate = '" & CDate(FDate).ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                             & " group by a.branchcode, a.actype,at.accountname, c.notrate " _
                             & " Union All " _
                             & " select 1 as Reportype, " _
                             & "d.branchcode, " _
                             & "d.scheme as actype, count(*) NoofAc, " _
                             & "sum(d.depositamount) as Balance,at.accountname, " _
                             & "to_number(round(((sum(d.depositamount) * c.notrate) " _
                             & "/ (select notrate from currency where UPPER(code) = 'USD')),4)) as balusd " _
                             & " from depositmaster d, accounts a,accounttype at, currency c  " _
                             & "Where a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode) and a.Acno = d.Acno And nvl(a.Status,0) <> 9  and UPPER(a.currencycode) = UPPER(c.code) " & sBranch & " " _
                             & " and a.openingdate = '" & CDate(FDate).ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                             & " group by d.branchcode, d.scheme,at.accountname, c.notrate "

                        ' Group 2 repeats both halves for accounts opened on or before FDate, so
                        ' an account opened on FDate counts in both group 1 and group 2. Grouping
                        ' includes c.notrate, so each distinct currency rate gets its own row per
                        ' branch and type.
                        SQLStr = SQLStr _
                             & "  union all select 2 as Reportype, " _
                             & "a.branchcode, " _
                             & "a.actype as actype, count(*) NoofAc, " _
                             & "sum(am.clearbalance) as Balance,at.accountname, " _
                             & "to_number(round(((sum(am.clearbalance) * c.notrate) " _
                             & "/ (select notrate from currency where UPPER(code) = 'USD')),4)) as balusd   " _
                             & "from accountmaster am, accounts a,accounttype at, currency c " _
                             & " Where a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode) and a.Acno = am.Acno And nvl(a.Status,0) <> 9  and UPPER(a.currencycode) = UPPER(c.code) " & sBranch & " " _
                             & " and a.openingdate <= '" & CDate(FDate).ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                             & " group by a.branchcode, a.actype,at.accountname, c.notrate " _
                             & " Union All " _
                             & " select 2 as Reportype," _
                             & "d.branchcode, " _
                             & "d.scheme as actype, count(*) NoofAc, " _
                             & "sum(d.depositamount) as Balance,at.accountname, " _
                             & "to_number(round(((sum(d.depositamount) * c.notrate) " _
                             & "/ (select notrate from currency where UPPER(code) = 'USD')),4)) as balusd " _
                             & " from depositmaster d, accounts a,accounttype at, currency c " _
                             & " Where a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode) and a.Acno = d.Acno And nvl(a.Status,0) <> 9  and UPPER(a.currencycode) = UPPER(c.code) " & sBranch & " " _
                             & " and a.openingdate <= '" & CDate(FDate).ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                             & " group by d.branchcode, d.scheme,at.accountname, c.notrate  order by Reportype, branchcode, actype "

                    Else

                        ' SQL Server counterpart of groups 1 and 2, with IsNull for nvl, plain
                        ' currency equality and no rounding.
                        SQLStr = " select 1 as Reportype, " _
                             & "a.branchcode, " _
                             & "a.actype as actype, count(*) NoofAc, " _
                             & "sum(am.clearbalance) as Balance,at.accountname, " _
                             & "((sum(am.clearbalance) * c.notrate) " _
                             & "/ (select notrate from currency where code = 'USD')) as balusd   " _
                             & "from accountmaster am, accounts a,accounttype at, currency c  " _
                             & "Where a.actype=at.code and a.currencycode=at.currencycode and a.Acno = am.Acno And IsNull(a.Status,0) <> 9 and a.currencycode = c.code " & sBranch & " " _
                             & " and a.openingdate = '" & CDate(FDate).ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                             & " group by a.branchcode, a.actype,at.accountname, c.notrate " _
                             & " Union All " _
                             & " select 1 as Reportype, " _
                             & "d.branchcode, " _
                             & "d.scheme as actype, count(*) NoofAc, " _
                             & "sum(d.depositamount) as Balance,at.accountname, " _
                             & "((sum(d.depositamount) * c.notrate) " _
                             & "/ (select notrate from currency where code = 'USD')) as balusd " _
                             & " from depositmaster d, accounts a,accounttype at, currency c  " _
                             & "Where a.actype=at.code and a.currencycode=at.currencycode and a.Acno = d.Acno And isNull(a.Status,0) <> 9  and a.currencycode = c.code " & sBranch & " " _
                             & " and a.openingdate = '" & CDate(FDate).ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                             & " group by d.branchcode, d.scheme,at.accountname, c.notrate "

                        ' In both halves the branch filter tests a.BranchCode, while the deposit
                        ' half still reports and groups by d.branchcode.
                        SQLStr = SQLStr _
                             & "  union all select 2 as Reportype, " _
                             & "a.branchcode, " _
                             & "a.actype as actype, count(*) NoofAc, " _
                             & "sum(am.clearbalance) as Balance,at.accountname, " _
                             & "((sum(am.clearbalance) * c.notrate) " _
                             & "/ (select notrate from currency where code = 'USD')) as balusd   " _
                             & "from accountmaster am, accounts a,accounttype at, currency c " _
                             & " Where a.actype=at.code and a.currencycode=at.currencycode and a.Acno = am.Acno And IsNull(a.Status,0) <> 9  and a.currencycode = c.code " & sBranch & " " _
                             & " and a.openingdate <= '" & CDate(FDate).ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                             & " group by a.branchcode, a.actype,at.accountname, c.notrate " _
                             & " Union All " _
                             & " select 2 as Reportype," _
                             & "d.branchcode, " _
                             & "d.scheme as actype, count(*) NoofAc, " _
                             & "sum(d.depositamount) as Balance,at.accountname, " _
                             & "((sum(d.depositamount) * c.notrate) " _
                             & "/ (select notrate from currency where code = 'USD')) as balusd " _
                             & " from depositmaster d, accounts a,accounttype at, currency c " _
                             & " Where a.actype=at.code and a.currencycode=at.currencycode and a.Acno = d.Acno And IsNull(a.Status,0) <> 9  and a.currencycode = c.code " & sBranch & " " _
                             & " and a.openingdate <= '" & CDate(FDate).ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                             & " group by d.branchcode, d.scheme,at.accountname, c.notrate  order by Reportype, a.branchcode, a.actype "

                    End If

                ' Case 2 lists opening and closing balances of GL accounts for each branch.
                Case 2
                    ' The fragment filters b.BranchCode, where b is branchglpl or balances
                    ' depending on the date below.
                    If mFromBranch <> 0 And mToBranch <> 0 Then
                        sBranch = " and  b.BranchCode between  " & mFromBranch & " and " & mToBranch & ""
                    Else
                        If mBranchCode <> 9999 Then
                            sBranch = " and  b.BranchCode = " & mBranchCode & ""
                        Else
                            sBranch = " and  b.BranchCode = b.BranchCode "
                        End If
                    End If

                    ' On the working date the current figures come from branchglpl with no date
                    ' condition; any other date reads the balances rows for that trndate. The same
                    ' exact DateTime comparison as in case 0 applies.
                    If CDate(FDate) = CDate(mWorkingDate) Then
                        If DBType = DataBaseTypeEnum.Oracle Then

                            ' Only accounts that are the glaccountnumber of some account type with
                            ' basetype other than 1 are listed. A GL account shared by several
                            ' such types appears once per type. differance is closing minus
                            ' opening: opening 500 and closing 800 give 300, and a fall gives a
                            ' negative value.
                            SQLStr = " select b.branchcode, a.acno, at.code, a.name, b.openingbalance, b.closingbalance, b.closingbalance - b.openingbalance as differance " _
                                   & " from  branchglpl b, accounts a, accounttype at " _
                                   & " where b.acno = a.acno and a.acno = at.glaccountnumber " _
                                   & " and at.basetype <> 1 " & sBranch & " " _
                                   & " order by b.branchcode, at.code "

                        Else

                            ' The SQL Server text is identical to the Oracle one.
                            SQLStr = " select b.branchcode, a.acno, at.code, a.name, b.openingbalance, b.closingbalance, b.closingbalance - b.openingbalance as differance " _
                                   & " from  branchglpl b, accounts a, accounttype at " _
                                   & " where b.acno = a.acno and a.acno = at.glaccountnumber " _
                                   & " and at.basetype <> 1 " & sBranch & " " _
                                   & " order by b.branchcode, at.code "
                        End If
                    Else
                        If DBType = DataBaseTypeEnum.Oracle Then

                            ' The literal 9999 is joined straight onto sBranch, giving for example
                            ' "b.BranchCode <> 9999 and b.BranchCode = 12". The history query
                            ' therefore always leaves out branch 9999, while the branchglpl query
                            ' does not.
                            SQLStr = " select b.branchcode, a.acno, at.code, a.name, b.openingbalance, b.closingbalance, b.closingbalance - b.openingbalance as differance " _
                                   & " from  balances b, accounts a, accounttype at " _
                                   & " where b.acno = a.acno and a.acno = at.glaccountnumber " _
                                   & " and at.basetype <> 1 and b.trndate ='" & CDate(FDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and b.BranchCode <> " & 9999 & sBranch & " order by b.branchcode, at.code "

                        Else

                            SQLStr = " select b.branchcode, a.acno, at.code, a.name, b.openingbalance, b.closingbalance, b.closingbalance - b.openingbalance as differance " _
                                   & " from  balances b, accounts a, accounttype at " _
                                   & " where b.acno = a.acno and a.acno = at.glaccountnumber " _
                                   & " and at.basetype <> 1 and b.trndate ='" & CDate(FDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and b.BranchCode <> " & 9999 & sBranch & " order by b.branchcode, at.code "
                        End If
                    End If

            End Select

            ' Runs the chosen text. In case 0 this reads the work tables, so it must come after
            ' both are filled and before they are dropped.
            MyTable = OpenDataTable(SQLStr, "", True)

            ' The result is assigned before the drops, so setting MyTable to Nothing below does
            ' not affect what the caller receives; the function result still holds the table.
            GetSnapReport = MyTable

            ' Drops the work tables once the data is read; in cases 1 and 2 the names passed here
            ' are empty.
            DropTableExist(Temp1Table, True)
            DropTableExist(Temp2Table, True)

            MyTable = Nothing

        Catch ex As Exception
            ' The exception is wrapped by LANVOVEXError and rethrown, and the Finally block runs
            ' either way.
            Throw LANVOVEXError(ex, "GetSnapReport", gModuleName, True)
        Finally
            ' Finally runs both after success and after the Catch rethrows. On Oracle it drops the
            ' work tables again, so a failure partway through still removes them; after a
            ' successful run they were already dropped in the Try.
            If DBType <> DataBaseTypeEnum.SqlServer Then
                DropTableExist(Temp1Table, True)
                DropTableExist(Temp2Table, True)
            Else
                ' On SQL Server only cnClose runs here; SQL Server discards # tables itself when
                ' the session that created them ends.
                cnClose()
            End If
            MyTable = Nothing
        End Try
    End Function
End Class
