' Builds and runs the SQL for the DailyDepositTransaction table, which holds agent-collected
' deposit installments per account and import date. It also covers the depositmaster credits and
' agent commission figures derived from those rows. The status values the methods test and set
' form a sequence: GetRangeOfRecordForEntryGen reads status 1, updateDailyDepositTransaction and
' UpdateDepositmasterAfterVoucherGen set status 2 with a transaction date, the commission queries
' read status 2 rows not yet CommCalculated, and the Mark methods move them to status 3 with
' CommCalculated 1, which the report forms read. Commission figures for a range must therefore be
' read before that range is marked. Most queries leave status 9 out, and the monthly commission
' methods build a work table that Finally drops.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Text
Imports CRF = CrystalDecisions.CrystalReports.Engine
Imports CRS = CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Most public methods concatenate their SQL text, with numbers inserted directly and dates passed
''' through GetDateStringForSQL or a fixed MM/dd/yyyy format, and hand it to OpenDataTable,
''' ExecuteQuery, ExecuteScalar or UpdateDataTable. Every public method rethrows its exceptions
''' through LANVOVEXError with a method name and gModuleName. Where SQL Server and Oracle need
''' different syntax a method branches on DBType; otherwise the null function name comes from
''' GetIsNullForSQL.
''' </summary>
Public Class dDailyDepositTransaction
    Inherits DataCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so a wrapped error names this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDailyDepositTransaction"
    ''' <summary>
    ''' Base table for dbHelper.GetSelectQuery and the table name handed to OpenDataTable. Several
    ''' statements spell the table name out in their SQL instead, so changing this constant alone
    ''' does not redirect every query.
    ''' </summary>
    Protected Const TableName As String = "DailyDepositTransaction"
    ''' <summary>
    ''' A non-blank sQuery replaces the whole statement and PrimKey is then ignored. Passing Nothing
    ''' for sQuery fails in Trim and comes back through LANVOVEXError.
    ''' </summary>
    Public Function GetRecord(ByRef PrimKey As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim sSelect As String
            If sQuery.Trim = "" Then
                ' The default statement is the table's generated select filtered on the auto
                ' column, with PrimKey concatenated as a number, so a PrimKey of 7 yields where
                ' auto = 7.
                sSelect = dbHelper.GetSelectQuery(TableName) & " where auto = " & PrimKey
            Else
                sSelect = sQuery
            End If
            GetRecord = OpenDataTable(sSelect, dt, TableName, True)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Selects rows by an explicit list of auto numbers, an inclusive auto range, or both,
    ''' optionally narrowed to one branch. The range applies only when both pStartAuto and pEndAuto
    ''' are non-zero; with either left at 0 and no list, no where clause is written. A non-blank
    ''' sQuery becomes the head of the statement, so it must not carry its own where clause when a
    ''' list or range is also supplied.
    ''' </summary>
    Public Function GetRangeOfRecord(Optional ByVal pRecordInStr As String = "", Optional ByVal pStartAuto As Integer = 0, Optional ByVal pEndAuto As Integer = 0, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing, Optional ByVal pBranchCode As Integer = 0) As DataTable
        Dim strsql As New System.Text.StringBuilder
        Try
            If sQuery.Trim = "" Then
                strsql.Append(dbHelper.GetSelectQuery(TableName) & "  ")
            Else
                strsql.Append(sQuery)
            End If
            If pRecordInStr = "" Then
                If Not (pStartAuto = 0) And Not (pEndAuto = 0) Then
                    strsql.Append(" where auto between " & pStartAuto & " and " & pEndAuto)
                End If
            Else
                ' The list is normalised by ToNumericInList before it goes into the IN clause. For
                ' pRecordInStr "5, 9" with bounds 1 and 10 the tail becomes where Auto in (5,9)
                ' and auto between 1 and 10, so a row must satisfy both conditions.
                strsql.Append(" where Auto in (" & ToNumericInList(pRecordInStr) & ") ")
                If Not (pStartAuto = 0) And Not (pEndAuto = 0) Then
                    strsql.Append(" and auto between " & pStartAuto & " and " & pEndAuto)
                End If
            End If
            ' The branch filter begins with and, so it depends on a where clause already written
            ' by the list or range step above, or present in sQuery.
            If pBranchCode > 0 Then
                strsql.Append(" and BranchCode = " & pBranchCode)
            End If
            GetRangeOfRecord = OpenDataTable(strsql.ToString, dt, TableName, True)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetRangeOfRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the full rows with status 1 for one branch and an inclusive range of agent codes,
    ''' ordered by branch and then agent. A NULL status is counted as 0 by the null wrapper, so such
    ''' rows are not selected.
    ''' </summary>
    Public Function GetRangeOfRecordForEntryGen(ByVal pStartAgentCode As Integer, ByVal pEndAgentCode As Integer, ByVal pForDate As Object, ByVal pBranchCode As Integer, Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strsql As New System.Text.StringBuilder
        Try
            strsql.Append(dbHelper.GetSelectQuery(TableName) & " where BranchCode = " & pBranchCode & " and AgentCode between " & pStartAgentCode & " and " & pEndAgentCode & " and " & GetIsNullForSQL() & "(status,0) = 1  ")
            ' pForDate is an Object so that Nothing can mean no date filter. Any other value goes
            ' through CDate, and a value CDate cannot convert raises an error that comes back
            ' through LANVOVEXError.
            If Not pForDate Is Nothing Then
                strsql.Append(" and ImportDate = '" & GetDateStringForSQL(CDate(pForDate), False) & "' ")
            End If
            strsql.Append(" order by BranchCode, AgentCode ")
            GetRangeOfRecordForEntryGen = OpenDataTable(strsql.ToString, dt, TableName, True)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetRangeOfRecordForEntryGen", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same selection as GetRangeOfRecordForEntryGen, limited to rows with status 1. A pAcNo above
    ''' 0 adds AcNo = pAcNo; 0 or a negative value keeps every account in the agent range.
    ''' </summary>
    Public Function GetRangeOfRecordForEntryGenFI(ByVal pStartAgentCode As Integer, ByVal pEndAgentCode As Integer, ByVal pForDate As Object, ByVal pBranchCode As Integer, Optional ByVal dt As DataTable = Nothing, Optional ByVal pAcNo As Long = 0, Optional pAmount As Double = 0) As DataTable
        Dim strsql As New System.Text.StringBuilder
        Try
            strsql.Append(dbHelper.GetSelectQuery(TableName) & " where status  = 1 and BranchCode = " & pBranchCode & " and AgentCode between " & pStartAgentCode & " and " & pEndAgentCode & "")
            strsql.Append(" and " & GetIsNullForSQL() & "(status,0) <> 9  ")
            If pAcNo > 0 Then
                strsql.Append(" and AcNo = " & pAcNo & " ")
            End If
            If Not pForDate Is Nothing Then
                strsql.Append(" and ImportDate = '" & GetDateStringForSQL(CDate(pForDate), False) & "' ")
            End If
            strsql.Append(" order by BranchCode, AgentCode ")
            GetRangeOfRecordForEntryGenFI = OpenDataTable(strsql.ToString, dt, TableName, True)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetRangeOfRecordForEntryGen", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sets status 2 and stamps TransactionDate with pForDate on the rows of one branch and an
    ''' inclusive agent range, optionally for one account. Status 9 rows are skipped, and a NULL
    ''' status counts as 0, so those rows are updated. The result of ExecuteQuery is returned
    ''' unchanged.
    ''' </summary>
    Public Function updateDailyDepositTransaction(ByVal pStartAgentCode As Integer, ByVal pEndAgentCode As Integer, ByVal pForDate As Object, ByVal pBranchCode As Integer, Optional ByVal dt As DataTable = Nothing, Optional ByVal pAcNo As Long = 0, Optional pAmount As Double = 0) As Integer
        Dim sQuery As String = ""
        Try

            ' pForDate is converted with CDate and written in MM/dd/yyyy form directly rather than
            ' through GetDateStringForSQL. The null check is spelled isnull in the text instead of
            ' coming from GetIsNullForSQL.
            sQuery = "Update DailyDepositTransaction set Status = 2,  TransactionDate = '" & CDate(pForDate).ToString("MM/dd/yyyy") & "'  where BranchCode = " & pBranchCode & " and AgentCode between " & pStartAgentCode & " and " & pEndAgentCode & "  and isnull(status,0) <> 9  "
            If pAcNo > 0 Then
                sQuery = sQuery & " and AcNo = " & pAcNo & ""
            End If

            ' The ImportDate filter is added only when IsDate accepts pForDate. The same value
            ' then serves as both the new TransactionDate and the ImportDate match, so the update
            ' reaches rows imported on the posting date.
            If IsDate(pForDate) Then
                sQuery = sQuery & " and ImportDate = '" & CDate(pForDate).ToString("MM/dd/yyyy") & "'"
            End If
            updateDailyDepositTransaction = ExecuteQuery(sQuery, True, 180)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "updateDailyDepositTransaction", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Credits one account in depositmaster, always on DepositNumber 1 of pAcNo. It adds pAmount to
    ''' DepositAmount, counts one more paid installment and records pForDate as the installment paid
    ''' date, with NULL amounts and counts taken as 0. Example: DepositAmount 2,000 and
    ''' PaidInstallment 19 with pAmount 100 become 2,100 and 20. Returns True when ExecuteQuery
    ''' reports more than 0; otherwise the function ends without an assignment and returns False.
    ''' </summary>
    Public Function UpdateDepositMasterFI(ByVal pRsTmp As DataTable, ByVal pForDate As Date, Optional pAmount As Double = 0, Optional pAcNo As Long = 0) As Boolean
        Dim sQuery As String = ""
        Try
            sQuery = "Update depositmaster set DepositAmount = isnull(DepositAmount,0) + " & pAmount & ",  InstallmentPaidDate = '" & pForDate.ToString("MM/dd/yyyy") & "',  PaidInstallment = isnull(PaidInstallment,0) + 1  where AcNo = " & pAcNo & " and DepositNumber = 1"
            If ExecuteQuery(sQuery, True, 180) > 0 Then
                Return True
            End If
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "UpdateDepositMasterFI", gModuleName, True)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns a one-row, one-column table holding the total TransactionAmount of status 1 rows for
    ''' the branch, agent range and optional import date. The null wrapper around sum turns an empty
    ''' match into 0: amounts 150 and 250 give 400, and no matching rows give 0 rather than a null
    ''' cell.
    ''' </summary>
    Public Function GetSumRangeOfRecordForEntryGen(ByVal pStartAgentCode As Integer, ByVal pEndAgentCode As Integer, ByVal pForDate As Object, ByVal pBranchCode As Integer, Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strsql As New System.Text.StringBuilder
        Try
            strsql.Append("Select " & GetIsNullForSQL() & "(sum(TransactionAmount),0) from DailyDepositTransaction ")
            strsql.Append(" where BranchCode = " & pBranchCode & " and AgentCode between " & pStartAgentCode & " and " & pEndAgentCode & " and status = 1  ")
            If Not pForDate Is Nothing Then
                strsql.Append(" and ImportDate = '" & GetDateStringForSQL(CDate(pForDate), False) & "' ")
            End If
            GetSumRangeOfRecordForEntryGen = OpenDataTable(strsql.ToString, dt, TableName, True)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetSumRangeOfRecordForEntryGen", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Same total as GetSumRangeOfRecordForEntryGen, restricted to the single row whose Auto equals
    ''' pAuto. The sum is that row's amount when it has status 1 in the given branch, agent range
    ''' and date, and 0 otherwise. Left at its default, pAuto puts Auto = 0 into the filter.
    ''' </summary>
    Public Function GetFISumRangeOfRecordForEntryGen(ByVal pStartAgentCode As Integer, ByVal pEndAgentCode As Integer, ByVal pForDate As Object, ByVal pBranchCode As Integer, Optional ByVal dt As DataTable = Nothing, Optional pAuto As Integer = 0) As DataTable
        Dim strsql As New System.Text.StringBuilder
        Try
            strsql.Append("Select " & GetIsNullForSQL() & "(sum(TransactionAmount),0) from DailyDepositTransaction ")
            strsql.Append(" where BranchCode = " & pBranchCode & " and AgentCode between " & pStartAgentCode & " and " & pEndAgentCode & " and status = 1 and Auto = " & pAuto & " ")
            If Not pForDate Is Nothing Then
                strsql.Append(" and ImportDate = '" & GetDateStringForSQL(CDate(pForDate), False) & "' ")
            End If
            GetFISumRangeOfRecordForEntryGen = OpenDataTable(strsql.ToString, dt, TableName, True)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetSumRangeOfRecordForEntryGen", gModuleName, True)
        End Try
    End Function



    ''' <summary>
    ''' Hands the caller's DataTable straight to UpdateDataTable and returns its result. Unlike
    ''' InsertUpdateRecordFromPDA, it assigns no auto numbers before saving.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Numbers every added row consecutively from the value GetNextAutoNo returns, then saves the
    ''' whole table. Example: if GetNextAutoNo returns 501 and the table has three added rows among
    ''' modified ones, those rows get 501, 502 and 503 in row order. The RowState test keeps auto
    ''' unchanged on modified and unchanged rows.
    ''' </summary>
    Public Function InsertUpdateRecordFromPDA(ByRef dt As DataTable) As Boolean
        Try
            Dim nAuto As Integer = GetNextAutoNo(TableName)
            Dim row As DataRow
            For Each row In dt.Rows
                If row.RowState = DataRowState.Added Then
                    row("auto") = nAuto
                    nAuto = nAuto + 1
                End If
            Next

            InsertUpdateRecordFromPDA = UpdateDataTable(dt, True)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists the deposit accounts whose depositmaster.Agent is the given agent, with the account
    ''' name, installment amount and any transaction imported for pDate. Because of the outer join,
    ''' accounts with no transaction yet appear with a null TransactionAmount. Only schemes of
    ''' nature D, Accounts rows with authorised 0, and accounts where neither the master nor the
    ''' Accounts row has status 9 are listed, ordered by account number. DepNo is the constant 1 in
    ''' every row.
    ''' </summary>
    Public Function GetDistributionListForAgent(ByVal plngAgentCode As Integer, ByVal pDate As Object, Optional ByVal pDepAcNo As Double = 0, Optional ByVal pBranchCode As Integer = 0) As DataTable
        Dim sCondition As String = ""
        Dim sSQL As String
        Dim dt As DataTable
        Try

            dt = New DataTable
            ' A pDepAcNo or pBranchCode of 0 means no filter; a non-zero value narrows the list to
            ' one account or one branch. pDepAcNo is a Double and is concatenated as written, so
            ' 1234 adds and a.acno = 1234.
            If pDepAcNo <> 0 Then
                sCondition = " and a.acno = " & pDepAcNo
            End If
            If pBranchCode <> 0 Then
                sCondition = sCondition & " and a.branchcode = " & pBranchCode
            End If
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                ' On SQL Server, transactions with status 2 or 9 are kept out of the outer join
                ' itself, so such an account still appears but with a null amount. The Oracle text
                ' joins transactions of any status and instead drops the whole account through the
                ' NOT IN subquery when it has a status 2 or 9 row for this agent and date. The two
                ' databases can therefore return different row sets.
                sSQL = " select a.branchCode,a.Acno,b.name  , a.InstallmentAmount, 1 as DepNo , m.TRansactionAmount    from Accounts b ,  AccountType d, depositmaster a  left outer join  DailyDepositTransaction  m on a.acno = m.acno and IsNull(m.status,0) <> 2 and IsNull(m.status,0) <> 9  and m.ImportDate = '" & GetDateStringForSQL(CDate(pDate), False) & "'  where a.acno = b.acno   and IsNull(a.status,0) <> 9  and IsNull(b.status,0) <> 9  and a.scheme = d.code and b.currencycode=d.currencycode   and d.schemenature = 'D'  and a.Agent = " & plngAgentCode & " " & sCondition & " and b.authorised = 0  order by a.acno "
            Else
                sSQL = " select a.branchCode,a.Acno,b.name  , a.InstallmentAmount, 1 as DepNo , m.TRansactionAmount    from Accounts b , AccountType d, depositmaster a  left outer join  DailyDepositTransaction  m on a.acno = m.acno and m.ImportDate = '" & GetDateStringForSQL(CDate(pDate), False) & "' " _
                & " where a.acno = b.acno   and nvl(a.status,0) <> 9  and nvl(b.status,0) <> 9  and a.scheme = d.code and b.currencycode=d.currencycode   and UPPER(d.schemenature) = 'D'  and a.Agent = " & plngAgentCode & " " & sCondition & " and b.authorised = 0  and a.acno not in (Select acno From DailyDepositTransaction  where (nvl(status,0) = 9 or nvl(status,0) = 2) and AgentCode = " & plngAgentCode & " and ImportDate = '" & GetDateStringForSQL(CDate(pDate), False) & "'" & IIf(pBranchCode <> 0, " and Branchcode = " & pBranchCode, "") & ")  and nvl(b.Authorised,0) = 0   order by a.acno "
            End If


            ' The outer join is not aggregated, so an account with more than one transaction row
            ' for the date appears once per row.
            GetDistributionListForAgent = OpenDataTable(sSQL, dt, TableName, True)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetDistributionListForAgent", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same columns as GetDistributionListForAgent, but the agent-to-account link comes from
    ''' agentaccountmapping rows matched on Agentid whose status is 0 or NULL, instead of
    ''' depositmaster.Agent. The joined transactions are not filtered by status, so rows with status
    ''' 2 or 9 for pDate still fill TransactionAmount. An account with several rows for the date is
    ''' listed once per row.
    ''' </summary>
    Public Function GetDistributionListForAgentNew(ByVal plngAgentCode As Integer, ByVal pDate As Object, Optional ByVal pDepAcNo As Double = 0, Optional ByVal pBranchCode As Integer = 0) As DataTable
        Dim sCondition As String = ""
        Dim sSQL As String
        Dim dt As DataTable
        Try

            dt = New DataTable
            If pDepAcNo <> 0 Then
                sCondition = " and a.acno = " & pDepAcNo
            End If
            If pBranchCode <> 0 Then
                sCondition = sCondition & " and a.branchcode = " & pBranchCode
            End If
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                sSQL = " select a.branchCode,a.Acno,b.name  , a.InstallmentAmount, 1 as DepNo , m.TRansactionAmount    from Accounts b , agentaccountmapping aam , AccountType d, depositmaster a  left outer join  DailyDepositTransaction  m on a.acno = m.acno and m.ImportDate = '" & GetDateStringForSQL(CDate(pDate), False) & "'  where aam.acno = a.acno and isnull(aam.status,0) =0 and a.acno = b.acno   and IsNull(a.status,0) <> 9  and IsNull(b.status,0) <> 9  and a.scheme = d.code and b.currencycode=d.currencycode   and d.schemenature = 'D'  and aam.Agentid = " & plngAgentCode & " " & sCondition
                sSQL = sSQL & " and Isnull(b.Authorised,0) = 0  order by a.acno "
            Else
                sSQL = " select a.branchCode,a.Acno,b.name  , a.InstallmentAmount, 1 as DepNo , m.TRansactionAmount    from Accounts b ,agentaccountmapping aam , AccountType d, depositmaster a  left outer join  DailyDepositTransaction  m on a.acno = m.acno and m.ImportDate = '" & GetDateStringForSQL(CDate(pDate), False) & "' " _
                & " where aam.acno = a.acno and nvl(aam.status,0) = 0 and a.acno = b.acno   and nvl(a.status,0) <> 9  and nvl(b.status,0) <> 9  and a.scheme = d.code and b.currencycode=d.currencycode   and UPPER(d.schemenature) = 'D'  and aam.Agentid = " & plngAgentCode & " " & sCondition
                sSQL = sSQL & "and nvl(b.Authorised,0) = 0   order by a.acno "
            End If


            GetDistributionListForAgentNew = OpenDataTable(sSQL, dt, TableName, True)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetDistributionListForAgent", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reports whether any row other than status 9 already exists for the agent and import date,
    ''' optionally for one account and one branch, with a NULL status counted as 0. The count goes
    ''' through CBool, so any count above zero gives True: a count of 2 gives True, and 0 gives
    ''' False.
    ''' </summary>
    Public Function CheckDuplicateDDInsallment(ByVal plngAgentCode As Integer, ByVal pDate As Object, Optional ByVal pDepAcNo As Double = 0, Optional ByVal pBranchCode As Integer = 0) As Boolean
        Dim sCondition As String = ""
        Dim sSQL As String
        Try
            If pDepAcNo <> 0 Then
                sCondition = " and acno = " & pDepAcNo
            End If
            If pBranchCode <> 0 Then
                sCondition = sCondition & " and branchcode = " & pBranchCode
            End If
            sSQL = "Select count(*) From DailyDepositTransaction   where isnull(status,0) <> 9 " & sCondition & "  and AgentCode = " & plngAgentCode & " and ImportDate = '" & GetDateStringForSQL(CDate(pDate), False) & "'"
            CheckDuplicateDDInsallment = CBool(ExecuteScalar(sSQL, True))
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "CheckDuplicateDDInsallment", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Deletes one agent's rows for one import date (pTrnDate is compared with ImportDate, not
    ''' TransactionDate), optionally for one account when dblAcNo is above 0 and one branch when
    ''' mBranchCode is non-zero. The plain status &lt;&gt; 2 test is unknown for a NULL status in
    ''' SQL, so NULL-status rows are kept; only rows with a non-null status other than 2 and 9 are
    ''' deleted. Returns True whenever the statement runs without an exception, however many rows it
    ''' removed.
    ''' </summary>
    Public Function DeleteExistingRecords(ByVal pAgentCode As Integer, ByRef pTrnDate As Date, ByVal dblAcNo As Double, Optional ByVal mBranchCode As Integer = 0) As Boolean
        Dim sSQL As String
        Try
            sSQL = "delete from DailyDepositTransaction where AgentCode = " & pAgentCode & " and ImportDate = '" & GetDateStringForSQL(pTrnDate, False) & "' and status <> " & 2 & " " _
                                    & " and " & GetIsNullForSQL() & "(Status,0) <> 9 "
            sSQL = sSQL & "  and " & GetIsNullForSQL() & "(Status,0) <> 2 "
            If dblAcNo > 0 Then
                sSQL = sSQL & " and AcNo = " & dblAcNo
            End If
            If mBranchCode <> 0 Then
                sSQL = sSQL & " and Branchcode = " & mBranchCode
            End If
            ExecuteQuery(sSQL, True, 180)
            DeleteExistingRecords = True
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "DeleteExistingRecords", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one agent's transactions in one branch, with the agent name from dailyagent, the
    ''' account name from accounts and the operator's AlphaCode from Users, filtered by
    ''' pGetListCondition. The left join to Users keeps rows whose operator has no match, leaving a
    ''' null operator column. An empty result comes back as Nothing rather than as an empty table.
    ''' </summary>
    Public Function GetList(ByVal pAgentCode As Integer, ByVal pEntryDate As Date, ByVal pBranchCode As Integer, ByVal pGetListCondition As GetRecordConditionEnum, Optional ByVal mFromTrnAutho As Boolean = False) As DataTable
        Dim dt As New DataTable
        Dim strsql As New System.Text.StringBuilder
        Dim RetFieldList As String = " a.Auto,a.BranchCode,c.AgentName, a.AcNo,a.ImportDate,a.TransactionAmount," _
                                     & " b.AlphaCode as operator,d.name as AcName "
        Dim sqlCondition As String
        Dim dr As DataRow
        Dim dTotal As Decimal
        Try
            ' Both branches of this DBType test append identical text, so the query is the same on
            ' either database.
            If DBType = DataBaseTypeEnum.ORACLE Then
                strsql.Append("select " & RetFieldList & " from   DailyDepositTransaction a left outer join Users b on a.operator = b.code ,dailyagent c, accounts d  where a.BranchCode = " & pBranchCode & " and AgentCode = " & pAgentCode & " and a.acno = d.acno  and  a.agentcode = c.code  and a.branchcode = c.branchcode ")
            Else
                strsql.Append("select " & RetFieldList & " from   DailyDepositTransaction a left outer join Users b on a.operator = b.code ,dailyagent c, accounts d  where a.BranchCode = " & pBranchCode & " and AgentCode = " & pAgentCode & " and a.acno = d.acno  and  a.agentcode = c.code  and a.branchcode = c.branchcode ")
            End If

            ' Only_UnAuthorised matches NULL or 0, and rtAuthoisedAndUNAuthorised counts a NULL
            ' status as 0 before excluding 9. Any enum value not tested here adds no status filter
            ' at all.
            If pGetListCondition = GetRecordConditionEnum.Only_Authorised Then
                sqlCondition = "Authorised Only"
                strsql.Append(" and (a.status = 1 ) ")
            ElseIf pGetListCondition = GetRecordConditionEnum.Only_UnAuthorised Then
                sqlCondition = "UnAuthorised Only"
                strsql.Append(" and ( a.status is null or a.status = 0 ) ")
            ElseIf pGetListCondition = GetRecordConditionEnum.rtAlteredAndUNAuthorised Then
                sqlCondition = "AlteredAndUnAuthorised Only"
                strsql.Append(" and ( a.status = 2 ) ")
            ElseIf pGetListCondition = GetRecordConditionEnum.rtAuthoisedAndUNAuthorised Then
                sqlCondition = "AuthoisedAndUnauthorised  Only"
                strsql.Append(" and  ( " & GetIsNullForSQL() & "(a.status,0) <> 9 ) ")
            End If
            ' pEntryDate affects the result only when mFromTrnAutho is True, and then it is
            ' matched against TransactionDate; otherwise the agent's rows for every date are
            ' returned.
            If mFromTrnAutho = True Then
                strsql.Append(" and a.transactiondate ='" & GetDateStringForSQL(pEntryDate, False) & "'")
            End If
            dt = OpenDataTable(strsql.ToString, TableName, True)
            ' For the unauthorised list a summary row is appended after the data rows. Its
            ' TransactionAmount is the sum of the non-null amounts, its AgentName is the text
            ' Agent Total, and its auto, account, date and operator are null. Example: amounts
            ' 100, null and 250 give a total row of 350. The row is added only when at least one
            ' data row exists, so an empty result still comes back as Nothing.
            If pGetListCondition = GetRecordConditionEnum.Only_UnAuthorised Then
                If dt.Rows.Count > 0 Then
                    dTotal = 0
                    For Each dr In dt.Rows
                        If dr.IsNull("TransactionAmount") Then
                        Else
                            dTotal = dTotal + dr("TransactionAmount")
                        End If
                    Next
                    With dt
                        dr = dt.NewRow
                        dr("auto") = DBNull.Value
                        dr("BranchCode") = pBranchCode
                        dr("AgentName") = "Agent Total "
                        dr("Acno") = DBNull.Value
                        dr("ImportDate") = DBNull.Value
                        dr("TransactionAmount") = dTotal
                        dr("Operator") = DBNull.Value
                        dr("AcName") = ""
                        .Rows.Add(dr)
                    End With
                End If
            End If

            If dt Is Nothing Or Not dt.Rows.Count = 0 Then
                Return dt
            End If
            Return Nothing
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sums transaction amounts per branch, agent, import date and account for one import date and
    ''' an inclusive agent range, using the same status choices as GetList. pRetFieldList is ByRef
    ''' and receives the select-list text, including the alias Amount for the sum. Accounts with
    ''' status 9 are left out, with NULL counted as 0.
    ''' </summary>
    Public Function GetListGroupedByAgentDate(ByVal pFromAgentCode As Integer, ByVal pToAgentCode As Integer, ByVal pEntryDate As Date, ByVal pBranchCode As Integer, ByVal pGetListCondition As GetRecordConditionEnum, ByRef pRetFieldList As String) As DataTable
        Dim strsql As New System.Text.StringBuilder
        Try
            pRetFieldList = " a.BranchCode,a.Agentcode,b.AgentName,a.ImportDate,sum(a.TransactionAmount) as Amount ,a.acno,ac.Name  "
            strsql.Append("select " & pRetFieldList & " from DailyDepositTransaction a , DailyAgent b ,Accounts ac  where ")
            ' Accounts is tied to DailyAgent through branch code only, and DailyAgent to the
            ' transaction through agent code only. The transaction's own branch is fixed by the
            ' BranchCode filter that follows.
            strsql.Append("a.acno = ac.acno and ac.branchcode = b.branchcode and  ")
            strsql.Append(GetIsNullForSQL() & "(ac.Status,0) <> 9 and a.BranchCode = " & pBranchCode & " and a.AgentCode between " & pFromAgentCode & " and " _
                            & pToAgentCode)
            strsql.Append(" and a.AgentCode = b.code and a.ImportDate = '" & GetDateStringForSQL(pEntryDate, False) & "' ")
            If pGetListCondition = GetRecordConditionEnum.Only_Authorised Then
                strsql.Append(" and (a.status = 1 ) ")
            ElseIf pGetListCondition = GetRecordConditionEnum.Only_UnAuthorised Then
                strsql.Append(" and ( a.status is null or a.status = 0 ) ")
            ElseIf pGetListCondition = GetRecordConditionEnum.rtAlteredAndUNAuthorised Then
                strsql.Append(" and ( a.status = 2 ) ")
            ElseIf pGetListCondition = GetRecordConditionEnum.rtAuthoisedAndUNAuthorised Then
                strsql.Append(" and ( " & GetIsNullForSQL() & "(a.status,0) <> 9 ) ")
            End If
            ' Every non-aggregated column of pRetFieldList appears in this group by, so one output
            ' row stands for one account of one agent on the date. A column added to the select
            ' list must be added here as well.
            strsql.Append("Group by a.BranchCode,a.AgentCode,b.AgentName,a.ImportDate,a.acno,ac.Name ")
            GetListGroupedByAgentDate = OpenDataTable(strsql.ToString, TableName, True)

        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetListGroupedByAgentDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the individual unauthorised rows (status NULL or 0) of one agent in one branch for
    ''' one import date, with the agent name; the rows are not summed. The agent is matched on both
    ''' code and branch, and pRetFieldList receives the select-list text.
    ''' </summary>
    Public Function GetListForUnCreditedAcNo(ByVal pAgentCode As Integer, ByVal pEntryDate As Date, ByVal pBranchCode As Integer, ByRef pRetFieldList As String) As DataTable
        Dim dt As DataTable
        Try
            pRetFieldList = " a.BranchCode,a.Agentcode,b.AgentName,a.TransactionAmount "
            Dim sSQL As String = "select " & pRetFieldList & _
                                 " from DailyDepositTransaction a , DailyAgent b  where a.BranchCode = " & pBranchCode & " and b.Code = " & pAgentCode & " and ImportDate = '" & GetDateStringForSQL(pEntryDate, False) & "' " _
                                        & " and (a.status is null or a.status = 0 ) " _
                                        & " and a.AgentCode = b.Code  and a.BranchCode = b.BranchCode "

            dt = OpenDataTable(sSQL, TableName, True)

            Return dt
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetListGroupedByAgentDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Totals one agent's transactions for an import date, but only when that agent's DailyAgent
    ''' row in the same branch has collectionAccount equal to pdblCollectionAc. Rows with status 2
    ''' or 9 are excluded, and because the plain status &lt;&gt; 2 test is unknown for NULL,
    ''' NULL-status rows are excluded too. No table, no rows or a null cell all give 0.
    ''' </summary>
    Public Function GetDistributedAmountByOtherAgents(ByVal pAgentCode As Integer, ByVal pForDate As Date, ByVal pdblCollectionAc As Double) As Decimal
        Dim sqlStr As String
        Dim dt As New DataTable
        Try
            ' Only SQL Server and Oracle get a statement, and the two texts differ only in isnull
            ' versus nvl.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                sqlStr = " Select  isnull(sum(TransactionAmount),0)  from dailydepositTransaction a , DailyAgent b  where a.ImportDate = '" & GetDateStringForSQL(pForDate, False) & "' and a.agentCode = b.code   and b.collectionAccount = " & pdblCollectionAc & " and (a.status <> 2 and IsNull(a.status,0) <> 9 ) and a.branchcode = b.branchcode and a.agentcode= " & pAgentCode
            ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                sqlStr = " Select  nvl(sum(TransactionAmount),0)  from dailydepositTransaction a , DailyAgent b   where a.ImportDate = '" & GetDateStringForSQL(pForDate, False) & "'  and a.agentCode = b.code    and b.collectionAccount = " & pdblCollectionAc & " and (a.status <> 2 and nvl(a.status,0) <> 9 ) and a.branchcode = b.branchcode and a.agentcode= " & pAgentCode
            End If

            dt = OpenDataTable(sqlStr, dt, TableName, True)
            If dt Is Nothing Then
                Return 0
            End If
            If dt.Rows.Count <> 0 Then
                ' The cell is returned through IIf and converted to Decimal on return, which
                ' Option Strict Off allows; a stored 1250.5 comes back as 1250.5.
                Return IIf(IsDBNull(dt.Rows(0).Item(0)), 0, dt.Rows(0).Item(0))
            Else
                Return 0
            End If
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetDistributedAmountByOtherAgents", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns per-agent totals over an inclusive TransactionDate range, also grouped by the
    ''' agent's security deposit account and the account lien flag, so one agent can have a row per
    ''' lien value. The report form reads rows already marked (status 3, CommCalculated 1). The
    ''' normal form reads status 2 rows not yet marked, which is the set MarkDailyDepTrnAsCommGen
    ''' later moves to status 3.
    ''' </summary>
    Public Function GetListForAgentCommission(ByVal pFromAgent As Integer, ByVal pToAgent As Integer, ByVal pFromDate As Object, ByVal pToDate As Date, ByVal pBranchCode As Integer, Optional ByVal pIsForReport As Boolean = False, Optional fromAcType As Integer = 0, Optional toAcType As Integer = 0) As DataTable
        Dim pBankNature As Byte
        Dim dt As DataTable
        Dim pTrnAmtStr As String
        Dim sAcTypeCondition As String = ""
        Dim sQuery As String
        Dim temp As Integer
        Try
            ' For bank nature 11 and 20, each transaction of installment frequency 3 or 4 is
            ' capped at installmentamount times ExcessForDailyFreq from dailydepositcontrol; both
            ' values build the same expression. Example: with installment 100 and
            ' ExcessForDailyFreq 3, a frequency 3 transaction of 500 counts as 300, and one of 250
            ' counts as 250. With no matching control row the multiplier becomes 0, so any
            ' positive frequency 3 or 4 amount counts as 0.
            pBankNature = getBankNature()
            If pBankNature = 11 Then     ' Monthly calculation
                pTrnAmtStr = "case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                       & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                       & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)  " _
                                       & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)  " _
                                       & " else a.TRansactionAmount end"
            ElseIf pBankNature = 20 Then     ' Monthly calculation
                pTrnAmtStr = "case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                       & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                       & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                       & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                       & " else a.TRansactionAmount end"
            Else
                ' Any other bank nature sums TRansactionAmount unchanged.
                pTrnAmtStr = "TRansactionAmount"
            End If
            ' The scheme filter applies only when both bounds are positive. Reversed bounds are
            ' swapped first, so 30 and 10 become between 10 and 30.
            If fromAcType > 0 AndAlso toAcType > 0 Then
                If fromAcType > toAcType Then
                    temp = fromAcType
                    fromAcType = toAcType
                    toAcType = temp
                End If
                sAcTypeCondition = " and d.scheme between " & fromAcType & " and " & toAcType
            End If
            If pIsForReport = True Then
                ' The 0.00 columns (commission, and in the report form also Percentage, SlabFrom
                ' and SlabTo) are constants in the result; no method in this class fills them.
                sQuery = " Select a.agentcode,a.branchCode,b.AgentName, sum(" & pTrnAmtStr & ") as TrnAmount, 0.00 as commission,b.securitydepacno," & GetIsNullForSQL() & "(d.lien,0) as lien,0.00 as Percentage,0.00 as SlabFrom,0.00 as SlabTo from dailydeposittransaction a , DailyAgent b, depositmaster d left outer join dailydepositcontrol c on c.actype = d.scheme " _
                         & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " and a.TransactionDate  between '" & GetDateStringForSQL(CDate(pFromDate), False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' " & sAcTypeCondition & " and d.acno=a.acno and d.depositnumber=a.serialnumber and a.BranchCode = " & pBranchCode & " and a.AgentCode = b.Code " _
                         & " and a.BranchCode= b.BranchCode  and a.Status = 3  and (commCalculated = 1 ) group by a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno," & GetIsNullForSQL() & "(d.lien,0) Order by a.AgentCode"
            Else
                sQuery = " Select a.agentcode,a.branchCode,b.AgentName, sum(" & pTrnAmtStr & ") as TrnAmount, 0.00 as commission,b.securitydepacno," & GetIsNullForSQL() & "(d.lien,0) as lien from dailydeposittransaction a , DailyAgent b, depositmaster d left outer join dailydepositcontrol c on c.actype = d.scheme " _
                & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " and a.TransactionDate  between '" & GetDateStringForSQL(CDate(pFromDate), False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' " & sAcTypeCondition & " and d.acno=a.acno and d.depositnumber=a.serialnumber and a.BranchCode = " & pBranchCode & " and a.AgentCode = b.Code " _
                & " and a.BranchCode= b.BranchCode  and a.Status = 2  and (CommCalculated is null or commCalculated = 0 ) group by a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno," & GetIsNullForSQL() & "(d.lien,0) Order by a.AgentCode"
            End If

            dt = OpenDataTable(sQuery, TableName, True)
            Return dt
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetListForAgentCommission", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns one row with the single column MonthTrnAmount. It holds the sum for one agent, one
    ''' branch and one lien value over an inclusive TransactionDate range, with the same report and
    ''' normal status split as GetListForAgentCommission. There is no group by, so the aggregate
    ''' yields one row, holding a null when nothing matches. pLien is compared with the lien flag
    ''' after NULL is turned into 0.
    ''' </summary>
    Public Function GetListForAgentCommissionMonthWise(ByVal pAgentCode As Integer, ByVal pFromDate As Object, ByVal pToDate As Date, ByVal pBranchCode As Integer, ByVal pLien As Short, Optional ByVal pIsForReport As Boolean = False) As DataTable
        Dim sQuery As String
        Dim pTrnAmtStr As String
        Dim TrnAmt As DataTable
        Try
            ' For bank nature 11 the caps use fixed multipliers instead of dailydepositcontrol:
            ' frequency 3 amounts are capped at four installments and frequency 4 at two. Example:
            ' with installment 50, a frequency 4 transaction of 150 counts as 100. Bank nature 20
            ' is not singled out here, so it sums amounts unchanged.
            If getBankNature() = 11 Then     ' Monthly calculation
                pTrnAmtStr = "case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount*4  " & _
                                       "then d.installmentamount*4  when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount*2 " & _
                                       " then d.installmentamount*2  else a.TRansactionAmount end"
            Else
                pTrnAmtStr = "TRansactionAmount"
            End If

            If pIsForReport Then
                sQuery = " Select sum(" & pTrnAmtStr & ") as MonthTrnAmount  from dailydeposittransaction a , DailyAgent b, depositmaster d  where a.Agentcode=" & pAgentCode & " and a.TransactionDate  between '" & GetDateStringForSQL(CDate(pFromDate), False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' " _
                    & " and " & GetIsNullForSQL() & "(d.lien,0)=" & pLien & " and  d.acno=a.acno and d.depositnumber=a.serialnumber and a.BranchCode = " & pBranchCode & " and a.AgentCode = b.Code " _
                    & " and a.BranchCode= b.BranchCode  and a.Status = 3  and (commCalculated = 1 )"
            Else
                sQuery = " Select sum(" & pTrnAmtStr & ") as MonthTrnAmount  from dailydeposittransaction a , DailyAgent b, depositmaster d  where a.Agentcode=" & pAgentCode & " and a.TransactionDate  between '" & GetDateStringForSQL(CDate(pFromDate), False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' " _
                    & " and " & GetIsNullForSQL() & "(d.lien,0)=" & pLien & " and  d.acno=a.acno and d.depositnumber=a.serialnumber and a.BranchCode = " & pBranchCode & " and a.AgentCode = b.Code " _
                    & " and a.BranchCode= b.BranchCode  and a.Status = 2  and (CommCalculated is null or commCalculated = 0 )"
            End If

            TrnAmt = OpenDataTable(sQuery, TableName, True)
            Return TrnAmt
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetListForAgentCommissionMonthWise", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' The condition where 1= 2 matches no row, so the result is an empty DataTable that carries
    ''' the column layout of the table's generated select.
    ''' </summary>
    Public Function GetBlackRecordForDistribution() As DataTable
        Dim sSQL As String
        Dim dt As DataTable
        Try
            sSQL = dbHelper.GetSelectQuery("dailyDepositTransaction") & " where 1= 2"
            dt = OpenDataTable(sSQL, TableName, True)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetBlackRecordForDistribution", gModuleName, True)
        End Try
        ' The Return comes after the Try block and is reached only when no exception was thrown,
        ' since the Catch always rethrows.
        Return dt
    End Function


    ''' <summary>
    ''' Returns the raw rows for a list of agent codes over an inclusive TransactionDate range,
    ''' regardless of status or branch. pAgentCodeStr is a comma list such as 3,7,12, normalised by
    ''' ToNumericInList, which raises an error for any non-integer item.
    ''' </summary>
    Public Function GetRangeOfRecordsForAgentComm(ByVal pAgentCodeStr As String, ByVal pFromDate As Date, ByVal pToDate As Date) As DataTable
        Dim sqlStr As String
        Dim dt As DataTable
        Try
            sqlStr = dbHelper.GetSelectQuery("DailyDepositTransaction ") & " where AgentCode in (" & ToNumericInList(pAgentCodeStr) & ") and TransactionDate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' "
            dt = OpenDataTable(sqlStr, TableName, True)
            Return dt
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetRangeOfRecordsForAgentComm", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets CommCalculated 1 and status 3 on every row of the listed agents in the TransactionDate
    ''' range, whatever their current status or branch. This removes the rows from the status 2
    ''' commission queries and brings them into the report forms. Returns True whenever the update
    ''' runs without an exception.
    ''' </summary>
    Public Function MarkDailyDepTrnAsCommGen(ByVal pAgentCodeStr As String, ByVal pFromDate As Date, ByVal pToDate As Date) As Boolean
        Dim sqlStr As String
        Try
            sqlStr = "Update DailyDepositTransaction set CommCalculated=1, Status=3 where AgentCode in (" & ToNumericInList(pAgentCodeStr) & ") and TransactionDate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' "
            ExecuteQuery(sqlStr, True, 180)
            Return True
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "MarkDailyDepTrnAsCommGen", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns one agent's rows in one branch whose status is below 3. A NULL status fails the
    ''' comparison in SQL, so those rows are not returned.
    ''' </summary>
    Public Function GetPendingEntriesOfComm(ByVal pAgentCode As Integer, ByVal pBranchCode As Integer) As DataTable
        Dim sSQL As String
        Dim dt As DataTable
        Try
            sSQL = dbHelper.GetSelectQuery(TableName) & " where  status < 3 and AgentCode = " & pAgentCode & " and BranchCode = " & pBranchCode
            dt = OpenDataTable(sSQL, TableName, True)
            Return dt
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetPendingEntriesOfComm", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Selects rows by inclusive TransactionDate and account-number ranges, then by entry state.
    ''' The first four states each test one exact status (0, 1, 2, 3). The three Confirm states take
    ''' every status below 1, 2 or 3, including NULL, so ddsAlterConfirm returns status 0, 1 and
    ''' NULL rows. ddsAll, the default, adds no status filter.
    ''' </summary>
    Public Function GetPendingEntriesForAcNo(ByVal pStartDate As Date, ByVal pEndDate As Date, ByVal pStAcNo As Long, ByVal pEndAcNo As Long, Optional ByVal pDailyDepState As DailyDepEntryStateEnum = DailyDepEntryStateEnum.ddsAll) As DataTable
        Dim strsql As New System.Text.StringBuilder
        Try
            strsql.Append(dbHelper.GetSelectQuery(TableName) & " where TransactionDate between '" & GetDateStringForSQL(pStartDate, False) & "' and '" & GetDateStringForSQL(pEndDate, False) & "' and AcNo between " & pStAcNo & " and " & pEndAcNo)
            If pDailyDepState = DailyDepEntryStateEnum.ddsGeneratedData Then
                strsql.Append(" and status = 0")
            ElseIf pDailyDepState = DailyDepEntryStateEnum.ddsVoucherGenerated Then
                strsql.Append(" and status = 1")
            ElseIf pDailyDepState = DailyDepEntryStateEnum.ddsAltered Then
                strsql.Append(" and status = 2")
            ElseIf pDailyDepState = DailyDepEntryStateEnum.ddsCommNotCalculated Then
                strsql.Append(" and status = 3")
            ElseIf pDailyDepState = DailyDepEntryStateEnum.ddsVouGenConfirm Then
                strsql.Append(" and (status < 1 or status is null) ")
            ElseIf pDailyDepState = DailyDepEntryStateEnum.ddsAlterConfirm Then
                strsql.Append(" and (status < 2 or status is null) ")
            ElseIf pDailyDepState = DailyDepEntryStateEnum.ddsCommCalConfirm Then
                strsql.Append(" and (status < 3 or status is null) ")
            End If
            GetPendingEntriesForAcNo = OpenDataTable(strsql.ToString, TableName, True)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetPendingEntriesForAcNo", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Deletes one agent's rows in one branch that match the given status and both the import date
    ''' and the transaction date. A NULL status counts as 0 here, so a pStatus of 0 also removes
    ''' NULL-status rows. Returns True whenever the delete runs without an exception.
    ''' </summary>
    Public Function DeleteEntriesBeforeUpdateData(ByVal pBranchCode As Integer, ByVal pAgentCode As Integer, ByVal pEntryDate As Date, ByVal pTrnDate As Date, ByVal pStatus As Short) As Boolean
        Dim sSQL As String
        Try

            sSQL = "delete dailydeposittransaction where branchcode=" & pBranchCode & " and agentcode=" & pAgentCode & " and " & GetIsNullForSQL() & "(status,0)=" & pStatus & " and importdate='" & GetDateStringForSQL(pEntryDate, False) & "' and transactiondate='" & GetDateStringForSQL(pTrnDate, False) & "'"

            ExecuteQuery(sSQL, True, 180)
            DeleteEntriesBeforeUpdateData = True
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "DeleteEntriesBeforeUpdateData", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the distinct agent codes that have status 1 rows in the branch, agent range and
    ''' optional import date, ordered by code. A NULL status counts as 0 and so does not qualify.
    ''' </summary>
    Public Function GetRangeOfRecordForEntryGenGolbal(ByVal pStartAgentCode As Integer, ByVal pEndAgentCode As Integer, ByVal pForDate As Object, ByVal pBranchCode As Integer, Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim sSQL As String
        Try
            sSQL = " Select Distinct  AgentCode From DailyDepositTransaction where BranchCode = " & pBranchCode & " and AgentCode between " & pStartAgentCode & " and " & pEndAgentCode & " and " & GetIsNullForSQL() & "(status,0) = 1  "
            If Not pForDate Is Nothing Then
                sSQL = sSQL & " and ImportDate = '" & GetDateStringForSQL(CDate(pForDate), False) & "' "
            End If
            sSQL = sSQL & " order by AgentCode "
            GetRangeOfRecordForEntryGenGolbal = OpenDataTable(sSQL, dt, TableName, True)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetRangeOfRecordForEntryGenGolbal", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Distinct agent codes as in GetRangeOfRecordForEntryGenGolbal, except that any status but 9
    ''' qualifies, with NULL counted as 0. A pAcNo above 0 keeps only agents that have rows for that
    ''' account.
    ''' </summary>
    Public Function GetRangeOfRecordForEntryGenGolbalFI(ByVal pStartAgentCode As Integer, ByVal pEndAgentCode As Integer, ByVal pForDate As Object, ByVal pBranchCode As Integer, Optional ByVal dt As DataTable = Nothing, Optional pAcNo As Long = 0) As DataTable
        Dim sSQL As String
        Try
            sSQL = " Select Distinct  AgentCode From DailyDepositTransaction  where BranchCode = " & pBranchCode & " and  AgentCode between " & pStartAgentCode & " and " & pEndAgentCode & "  and " & GetIsNullForSQL() & "(status,0) <> 9 "
            If Not pForDate Is Nothing Then
                sSQL = sSQL & " and ImportDate = '" & GetDateStringForSQL(CDate(pForDate), False) & "' "
            End If
            If (pAcNo > 0) Then
                sSQL = sSQL & " and AcNo = " & pAcNo & " "
            End If
            sSQL = sSQL & " order by AgentCode "

            GetRangeOfRecordForEntryGenGolbalFI = OpenDataTable(sSQL, dt, TableName, True)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetRangeOfRecordForEntryGenGolbalFI", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' True when the account has at least one row with status NULL, 0 or 1, optionally only for one
    ''' import date; rows at status 2 or higher do not count. A missing or null scalar is treated as
    ''' a count of 0 before the comparison.
    ''' </summary>
    Public Function IsEntryGenerationPending(ByVal pAcNo As Long, ByVal pForDate As Object) As Boolean
        Dim strsql As New System.Text.StringBuilder
        Dim Counter As Object
        Try
            strsql.Append(" Select Count(*) From DailyDepositTransaction where AcNo = " & pAcNo & " and (status is null or status=0 or status=1)  ")
            If Not pForDate Is Nothing Then
                strsql.Append(" and ImportDate = '" & GetDateStringForSQL(CDate(pForDate), False) & "' ")
            End If
            Counter = ExecuteScalar(strsql.ToString, True)
            If IsNothing(Counter) OrElse IsDBNull(Counter) Then
                Counter = 0
            End If
            ' Counter is an Object, so with Option Strict Off the comparison with 0 is resolved at
            ' run time on the returned count.
            If Counter > 0 Then
                Return True
            End If
            Return False
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "IsEntryGenerationPending", gModuleName, True)
        Finally
            Counter = Nothing
            If Not strsql Is Nothing Then
                strsql.Length = 0
                strsql = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Branch-wide form of IsEntryGenerationPending: it ignores accounts and matches the optional
    ''' date against TransactionDate instead of ImportDate.
    ''' </summary>
    Public Function IsEntryGenerationPendingNew(ByVal pForDate As Object, ByVal pBranchCode As Integer) As Boolean
        Dim strsql As New System.Text.StringBuilder
        Dim Counter As Object
        Try
            strsql.Append(" Select Count(*) From DailyDepositTransaction where (status is null or status=0 or status=1) and branchcode = " & pBranchCode)
            If Not pForDate Is Nothing Then
                strsql.Append(" and Transactiondate = '" & GetDateStringForSQL(CDate(pForDate), False) & "' ")
            End If
            Counter = ExecuteScalar(strsql.ToString, True)
            If IsNothing(Counter) OrElse IsDBNull(Counter) Then
                Counter = 0
            End If
            If Counter > 0 Then
                Return True
            End If
            Return False
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "IsEntryGenerationPendingNew", gModuleName, True)
        Finally
            Counter = Nothing
            strsql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts one deposit installment with two statements in this order. First, the transaction row
    ''' matching branch, account, serial number and import date is set to status 2 with the
    ''' transaction date. Then the depositmaster row for the same account and deposit number gets
    ''' the amount added, one more paid installment and the paid date. serialnumber on the
    ''' transaction is the value matched against depositnumber on the master. Only the second
    ''' ExecuteQuery result is returned.
    ''' </summary>
    Public Function UpdateDepositmasterAfterVoucherGen(ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pDepositNo As Integer, ByVal pTrnAmount As Decimal, ByVal pTrndate As Date, ByVal pImportDate As Date) As Integer
        Dim sSQL As String = ""
        Try
            sSQL = "update dailydeposittransaction set status = 2,transactiondate = '" & GetDateStringForSQL(pTrndate, False) & "' where branchcode = " & pBranchCode & "  and acno = " & pAcno & "  and serialnumber = " & pDepositNo & "  and importdate = '" & GetDateStringForSQL(pImportDate, False) & "'"
            ExecuteQuery(sSQL, True, 180)
            ' NULL DepositAmount and PaidInstallment count as 0. Example: 1,000 and 9 with a
            ' pTrnAmount of 100 become 1,100 and 10. The plain status <> 9 test is unknown for
            ' NULL, so a master with a NULL status is not updated.
            sSQL = "update depositmaster set DepositAmount = " & GetIsNullForSQL() & "(DepositAmount,0) + " & pTrnAmount & ", InstallmentPaidDate = '" & GetDateStringForSQL(pTrndate, False) & "' ,PaidInstallment = " & GetIsNullForSQL() & "(PaidInstallment,0) + 1 where acno = " & pAcno & " and depositnumber = " & pDepositNo & " and status <> 9"
            UpdateDepositmasterAfterVoucherGen = ExecuteQuery(sSQL, True, 180)
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "UpdateDepositmasterAfterVoucherGen", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same per-agent grouping as GetListForAgentCommission, but without dailydepositcontrol and
    ''' with the caps written as fixed multipliers. installmentamount is added to both the select
    ''' and the group by, so each agent gets one row per lien value and installment amount.
    ''' </summary>
    Public Function GetListForAgentCommissionBRISAREL(ByVal pFromAgent As Integer, ByVal pToAgent As Integer, ByVal pFromDate As Object, ByVal pToDate As Date, ByVal pBranchCode As Integer, Optional ByVal pIsForReport As Boolean = False, Optional fromAcType As Integer = 0, Optional toAcType As Integer = 0) As DataTable
        Dim pBankNature As Byte
        Dim dt As DataTable
        Dim pTrnAmtStr As String
        Dim sAcTypeCondition As String = ""
        Dim sQuery As String
        Dim temp As Integer
        Try
            pBankNature = getBankNature()
            ' For bank nature 11, frequency 3 is capped at four installments and frequency 4 at
            ' two; for 20, both frequencies are capped at two. Example for 20: installment 200 and
            ' a frequency 3 transaction of 700 count as 400.
            If pBankNature = 11 Then     ' Monthly calculation
                pTrnAmtStr = "case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount*4 " _
                           & " then d.installmentamount*4  when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount*2 " _
                           & " then d.installmentamount*2  else a.TRansactionAmount end"
            ElseIf pBankNature = 20 Then     ' Monthly calculation
                pTrnAmtStr = "case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount*2 " _
                           & " then d.installmentamount*2  when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount*2 " _
                           & " then d.installmentamount*2  else a.TRansactionAmount end"
            Else
                pTrnAmtStr = "TRansactionAmount"
            End If
            If fromAcType > 0 AndAlso toAcType > 0 Then
                If fromAcType > toAcType Then
                    temp = fromAcType
                    fromAcType = toAcType
                    toAcType = temp
                End If
                sAcTypeCondition = " and d.scheme between " & fromAcType & " and " & toAcType
            End If

            If pIsForReport = True Then
                sQuery = " Select a.agentcode,a.branchCode,b.AgentName, sum(" & pTrnAmtStr & ") as TrnAmount, 0.00 as commission,b.securitydepacno," & GetIsNullForSQL() & "(d.lien,0) as lien,0.00 as Percentage,0.00 as SlabFrom,0.00 as SlabTo,d.installmentamount  from dailydeposittransaction a , DailyAgent b, depositmaster d  where a.Agentcode between " & pFromAgent & " and " & pToAgent & " and a.TransactionDate  between '" & GetDateStringForSQL(CDate(pFromDate), False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' " & sAcTypeCondition & " and d.acno=a.acno and d.depositnumber=a.serialnumber and a.BranchCode = " & pBranchCode & " and a.AgentCode = b.Code " _
                         & " and a.BranchCode= b.BranchCode  and a.Status = 3  and (commCalculated = 1 ) group by a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno," & GetIsNullForSQL() & "(d.lien,0),d.installmentamount Order by a.AgentCode"
            Else
                sQuery = " Select a.agentcode,a.branchCode,b.AgentName, sum(" & pTrnAmtStr & ") as TrnAmount, 0.00 as commission,b.securitydepacno," & GetIsNullForSQL() & "(d.lien,0) as lien,d.installmentamount  from dailydeposittransaction a , DailyAgent b, depositmaster d  where a.Agentcode between " & pFromAgent & " and " & pToAgent & " and a.TransactionDate  between '" & GetDateStringForSQL(CDate(pFromDate), False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' " & sAcTypeCondition & " and d.acno=a.acno and d.depositnumber=a.serialnumber and a.BranchCode = " & pBranchCode & " and a.AgentCode = b.Code " _
                & " and a.BranchCode= b.BranchCode  and a.Status = 2  and (CommCalculated is null or commCalculated = 0 ) group by a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno," & GetIsNullForSQL() & "(d.lien,0),d.installmentamount Order by a.AgentCode"
            End If

            dt = OpenDataTable(sQuery, TableName, True)
            Return dt
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetListForAgentCommissionBRISAREL", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Computes commission per agent over a date range by splitting it into calendar-month windows.
    ''' In each window, eligible status 2 transactions are divided into three buckets: lien accounts
    ''' at RateForLien, non-lien accounts whose installment is at most Slab1 at Rate1, and larger
    ''' installments at Rate2. The work is done in a table created for the call, which is read back
    ''' ordered by agent and dropped in Finally even when a step fails.
    ''' </summary>
    Public Function GetListForAgentCommissionMonthWiseBRISAREL(ByVal pFromAgent As Integer, ByVal pToAgent As Integer, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pBranchCode As Integer, Optional ByVal pIsForReport As Boolean = False, Optional fromAcType As Integer = 0, Optional toAcType As Integer = 0, Optional ByVal CheckexcessBal As Boolean = False) As DataTable
        Dim TrnAmt As DataTable
        Dim tmpTable As String

        Try

            If DBType = DataBaseTypeEnum.SQLSERVER Then
                ' The work table name joins a fixed prefix, the branch code and the current time
                ' formatted with hhMMss. On SQL Server the # prefix makes it a session-local
                ' temporary table; on Oracle it is an ordinary table that DropTableExist removes
                ' at the end.
                tmpTable = "#tmpDdepComm" & pBranchCode & Now.ToString("hhMMss")
            Else
                tmpTable = "tmpDdepComm" & pBranchCode & Now.ToString("hhMMss")
            End If
            Dim vFromDate As Date = pFromDate
            ' vFromDateLMD is the last day of pFromDate's month and closes the first window. It is
            ' capped to pToDate only from the second pass on, so the first window always reaches
            ' the end of the starting month.
            Dim vFromDateLMD As Date = New Date(vFromDate.Year, vFromDate.Month, Date.DaysInMonth(vFromDate.Year, vFromDate.Month))
            Dim sSQL As String
            ' fromAcType and toAcType go into every statement as given, without the swap used
            ' elsewhere; left at 0, only scheme 0 matches. CheckexcessBal chooses between capped
            ' and raw sums in the seed and in each bucket update.
            If CheckexcessBal Then
                ' The seed statement creates the work table with one row per agent and per
                ' control-row rate combination, so an agent whose schemes carry different rates
                ' gets several rows. The inner join to DailyDepositControl drops accounts whose
                ' scheme has no control row. ActTrnAmt is the raw sum and TrnAmount the capped
                ' sum, with frequency 3 capped by ExcessForDailyFreq and frequency 4 by
                ' ExcessForWeeklyFreq. Example: weekly installment 100, ExcessForWeeklyFreq 2,
                ' transaction 350 counts as 200.
                sSQL = " Select a.agentcode,a.branchCode,b.AgentName,Sum(a.TRansactionAmount) as ActTrnAmt, sum(case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                  & " then d.installmentamount* " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)" _
                  & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount* " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0) " _
                  & " then d.installmentamount* " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0) " _
                  & " else a.TRansactionAmount end) as TrnAmount,b.securitydepacno,c.rateforlien,c.rate1,c.rate2 ,c.Slab1 " _
                                  & " into " & tmpTable & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                  & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " and a.TransactionDate  between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' " _
                                  & " and d.scheme between " & fromAcType & " and " & toAcType _
                                  & " and d.acno=a.acno and d.depositnumber=a.serialnumber and a.BranchCode = " & pBranchCode & "" _
                                  & " and a.AgentCode = b.Code " _
                                  & " and a.BranchCode= b.BranchCode  and a.Status = 2   and d.scheme = c.AcType and (CommCalculated is null or commCalculated = 0 )" _
                                  & " group by a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,c.rateforlien,c.rate1,c.rate2,c.Slab1  " _
                                  & " Order by a.AgentCode"
            Else
                sSQL = " Select a.agentcode,a.branchCode,b.AgentName,Sum(a.TRansactionAmount) as ActTrnAmt, Sum(a.TRansactionAmount) as TrnAmount,b.securitydepacno,c.rateforlien,c.rate1,c.rate2 ,c.Slab1 " _
                                & " into " & tmpTable & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " and a.TransactionDate  between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' " _
                                & " and d.scheme between " & fromAcType & " and " & toAcType _
                                & " and d.acno=a.acno and d.depositnumber=a.serialnumber and a.BranchCode = " & pBranchCode & "" _
                                & " and a.AgentCode = b.Code " _
                                & " and a.BranchCode= b.BranchCode  and a.Status = 2   and d.scheme = c.AcType and (CommCalculated is null or commCalculated = 0 )" _
                                & " group by a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,c.rateforlien,c.rate1,c.rate2,c.Slab1  " _
                                & " Order by a.AgentCode"
            End If
            ' The seed must run first because the ALTER and every update below need the table to
            ' exist. The ALTER then adds the seven bucket and total columns, which stay NULL until
            ' filled.
            ExecuteQuery(sSQL, False, 180)
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                sSQL = "ALTER TABLE  " & tmpTable & " ADD LienColl MONEY, Liencommission MONEY," _
                                       & "Collection1 MONEY , Commission1 MONEY,Collection2 MONEY, Commission2 MONEY,TotalCommission MONEY "
            Else
                sSQL = "ALTER TABLE " & tmpTable & " ADD (LienColl Number(17,2), Liencommission Number(17,2)," _
                                                & "Collection1 Number(17,2), Commission1 Number(17,2),Collection2 Number(17,2), Commission2 Number(17,2),TotalCommission Number(17,2) )"
            End If

            ExecuteQuery(sSQL, False, 180)

            ' Walks the range one month at a time. A range starting mid-month and ending on day 10
            ' two months later gives three windows: the start to the end of its month, the whole
            ' middle month, and day 1 to day 10 of the last month. If pFromDate is not before
            ' pToDate the body never runs, and the final update leaves TrnAmount and
            ' TotalCommission at 0.
            While vFromDate < pToDate
                If CheckexcessBal Then
                    ' Each pass sets the lien bucket to the window's figures for agents with
                    ' lien-account rows (Lien 1) in it. Commission is the capped sum times
                    ' RateForLien over 100, rounded to whole units. Example: 1,230 collected at
                    ' rate 1.5 gives 18.45, stored as 18.
                    sSQL = "UPDATE T SET LIENCOLL = " & GetIsNullForSQL() & "(A.LienColl,0),Liencommission=" & GetIsNullForSQL() & "(A.Liencommission,0)" _
                          & " FROM (  Select a.agentcode,a.branchCode, sum(case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)  " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                            & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount* " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " then d.installmentamount* " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " else a.TRansactionAmount end) as LienColl,  " _
                                            & " round(((sum(case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)  " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                            & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " then d.installmentamount* " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " else a.TRansactionAmount end) * c.RateForLien)/100),0)  as Liencommission " _
                                & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " and a.TransactionDate  between '" & GetDateStringForSQL(vFromDate, False) & "' and '" _
                                & GetDateStringForSQL(vFromDateLMD, False) & "'  and d.scheme  between " & fromAcType & " and " & toAcType _
                                & " and d.acno=a.acno and d.depositnumber=a.serialnumber and a.BranchCode = " & pBranchCode & "" _
                                & " and a.AgentCode = b.Code " _
                                & " and a.BranchCode= b.BranchCode  and a.Status = 2  and d.scheme = c.AcType AND " & GetIsNullForSQL() & "(D.Lien,0) = 1 and (CommCalculated is null or commCalculated = 0 )" _
                                & " group by a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,C.RateForLien) A, " & tmpTable & " T  WHERE A.AgentCode =T.agentcode AND A.BranchCode=T.branchCode "
                    ExecuteQuery(sSQL, False, 180)

                    ' Non-lien accounts (Lien NULL or 0) whose InstallmentAmount is at most Slab1
                    ' fill Collection1 and Commission1 at Rate1, so the Slab1 value itself belongs
                    ' here. Example: with Slab1 500, an installment of 500 goes to this bucket and
                    ' 501 to the next.
                    sSQL = " UPDATE T SET Collection1 = " & GetIsNullForSQL() & "(A.Collection1,0),Commission1=" & GetIsNullForSQL() & "(A.Commission1,0)" _
                                & " FROM (  Select a.agentcode,a.branchCode, sum(case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)  " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                            & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " else a.TRansactionAmount end) as Collection1,  " _
                                            & " round(((sum(case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)  " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                            & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " else a.TRansactionAmount end) * c.Rate1)/100),0)  as Commission1 " _
                                & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " and a.TransactionDate   between '" & GetDateStringForSQL(vFromDate, False) & "' and '" & GetDateStringForSQL(vFromDateLMD, False) & "'  and d.scheme between " & fromAcType & " and " & toAcType _
                                & " and d.acno=a.acno and d.depositnumber=a.serialnumber " _
                                & " and a.BranchCode = " & pBranchCode & "" _
                                & " and a.AgentCode = b.Code " _
                                & " and a.BranchCode= b.BranchCode  and a.Status = 2   and d.scheme = c.AcType AND " & GetIsNullForSQL() & "(D.Lien,0) = 0 AND D.InstallmentAmount <= C.Slab1 and (CommCalculated is null or commCalculated = 0 )" _
                                & " group by a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,C.RATE1) A, " & tmpTable & " T WHERE A.AgentCode =T.agentcode AND A.BranchCode=T.branchCode "
                    ExecuteQuery(sSQL, False, 180)

                    ' Non-lien accounts with InstallmentAmount above Slab1 fill Collection2 and
                    ' Commission2 at Rate2. Together with the previous update, this places a
                    ' transaction with a non-null installment in one of the two slab buckets.
                    sSQL = " UPDATE T SET Collection2 = " & GetIsNullForSQL() & "(A.Collection2,0),Commission2=" & GetIsNullForSQL() & "(A.Commission2,0)" _
                           & " FROM (  Select a.agentcode,a.branchCode, sum(case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)  " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                            & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount* " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " else a.TRansactionAmount end) as Collection2,  " _
                                            & " round(((sum(case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)  " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                            & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " else a.TRansactionAmount end) * c.Rate2)/100),0)  as Commission2 " _
                                & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " " _
                                                            & " and a.TransactionDate  between '" & GetDateStringForSQL(vFromDate, False) & "' and '" & GetDateStringForSQL(vFromDateLMD, False) & "'  " _
                                                            & " and d.scheme between " & fromAcType & " and " & toAcType _
                                & " and d.acno=a.acno and d.depositnumber=a.serialnumber" _
                                & " and a.BranchCode =  " & pBranchCode & " " _
                                & " and a.AgentCode = b.Code " _
                                & " and a.BranchCode= b.BranchCode  and a.Status = 2  and d.scheme = c.AcType AND " & GetIsNullForSQL() & "(D.Lien,0) = 0 AND D.InstallmentAmount > C.Slab1   and (CommCalculated is null or commCalculated = 0 )" _
                                & " group by a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,C.Rate2) A, " & tmpTable & " T " _
                                & " WHERE A.AgentCode =T.agentcode AND A.BranchCode=T.branchCode "
                    ExecuteQuery(sSQL, False, 180)
                Else
                    ' Without CheckexcessBal the same three buckets are filled from raw
                    ' TransactionAmount sums, with no frequency cap and the same whole-unit
                    ' rounding.
                    sSQL = "UPDATE T SET LIENCOLL = " & GetIsNullForSQL() & "(A.LienColl,0),Liencommission=" & GetIsNullForSQL() & "(A.Liencommission,0)" _
                          & " FROM (  Select a.agentcode,a.branchCode, sum(a.TRansactionAmount) as LienColl,  " _
                                            & " round(((sum(a.TRansactionAmount) * c.RateForLien)/100),0)  as Liencommission " _
                                & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " and a.TransactionDate  between '" & GetDateStringForSQL(vFromDate, False) & "' and '" _
                                & GetDateStringForSQL(vFromDateLMD, False) & "'  and d.scheme  between " & fromAcType & " and " & toAcType _
                                & " and d.acno=a.acno and d.depositnumber=a.serialnumber and a.BranchCode = " & pBranchCode & "" _
                                & " and a.AgentCode = b.Code " _
                                & " and a.BranchCode= b.BranchCode  and a.Status = 2  and d.scheme = c.AcType AND " & GetIsNullForSQL() & "(D.Lien,0) = 1 and (CommCalculated is null or commCalculated = 0 )" _
                                & " group by a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,C.RateForLien) A, " & tmpTable & " T  WHERE A.AgentCode =T.agentcode AND A.BranchCode=T.branchCode "
                    ExecuteQuery(sSQL, False, 180)

                    sSQL = " UPDATE T SET Collection1 = " & GetIsNullForSQL() & "(A.Collection1,0),Commission1=" & GetIsNullForSQL() & "(A.Commission1,0)" _
                                & " FROM (  Select a.agentcode,a.branchCode, sum(a.TRansactionAmount) as Collection1,  " _
                                            & " round(((sum(a.TRansactionAmount) * c.Rate1)/100),0)  as Commission1 " _
                                & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " and a.TransactionDate   between '" & GetDateStringForSQL(vFromDate, False) & "' and '" & GetDateStringForSQL(vFromDateLMD, False) & "'  and d.scheme between " & fromAcType & " and " & toAcType _
                                & " and d.acno=a.acno and d.depositnumber=a.serialnumber " _
                                & " and a.BranchCode = " & pBranchCode & "" _
                                & " and a.AgentCode = b.Code " _
                                & " and a.BranchCode= b.BranchCode  and a.Status = 2   and d.scheme = c.AcType AND " & GetIsNullForSQL() & "(D.Lien,0) = 0 AND D.InstallmentAmount <= C.Slab1 and (CommCalculated is null or commCalculated = 0 )" _
                                & " group by a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,C.RATE1) A, " & tmpTable & " T WHERE A.AgentCode =T.agentcode AND A.BranchCode=T.branchCode "
                    ExecuteQuery(sSQL, False, 180)

                    sSQL = " UPDATE T SET Collection2 = " & GetIsNullForSQL() & "(A.Collection2,0),Commission2=" & GetIsNullForSQL() & "(A.Commission2,0)" _
                           & " FROM (  Select a.agentcode,a.branchCode, sum(a.TRansactionAmount) as Collection2,  " _
                                            & " round(((sum(a.TRansactionAmount) * c.Rate2)/100),0)  as Commission2 " _
                                & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " " _
                                                            & " and a.TransactionDate  between '" & GetDateStringForSQL(vFromDate, False) & "' and '" & GetDateStringForSQL(vFromDateLMD, False) & "'  " _
                                                            & " and d.scheme between " & fromAcType & " and " & toAcType _
                                & " and d.acno=a.acno and d.depositnumber=a.serialnumber" _
                                & " and a.BranchCode =  " & pBranchCode & " " _
                                & " and a.AgentCode = b.Code " _
                                & " and a.BranchCode= b.BranchCode  and a.Status = 2  and d.scheme = c.AcType AND " & GetIsNullForSQL() & "(D.Lien,0) = 0 AND D.InstallmentAmount > C.Slab1   and (CommCalculated is null or commCalculated = 0 )" _
                                & " group by a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,C.Rate2) A, " & tmpTable & " T " _
                                & " WHERE A.AgentCode =T.agentcode AND A.BranchCode=T.branchCode "
                    ExecuteQuery(sSQL, False, 180)

                End If
                ' The next window starts on day 1 of the following month and ends on that month's
                ' last day, or on pToDate when that comes first.
                vFromDate = vFromDate.AddMonths(1)
                vFromDate = New Date(vFromDate.Year, vFromDate.Month, 1)
                vFromDateLMD = New Date(vFromDate.Year, vFromDate.Month, Date.DaysInMonth(vFromDate.Year, vFromDate.Month))
                If vFromDateLMD > pToDate Then
                    vFromDateLMD = pToDate
                End If
            End While
            ' After the loop, TrnAmount is overwritten with the sum of the three collection
            ' buckets and TotalCommission with the sum of the three commissions, nulls counted as
            ' 0; ActTrnAmt keeps the uncapped total. Example: LienColl 300, Collection1 1,000 and
            ' Collection2 NULL with commissions 6, 20 and NULL give TrnAmount 1,300 and
            ' TotalCommission 26.
            sSQL = " update " & tmpTable & " set TrnAmount = ISNULL(LienColl,0) + ISNULL(COLLECTION1,0) +ISNULL(Collection2,0),TotalCommission =ISNULL(Liencommission,0) + ISNULL(Commission1,0) +ISNULL(Commission2,0) "
            ExecuteQuery(sSQL, False, 180)
            ' The rows are read into a DataTable before Finally drops the work table, so the
            ' returned table is unaffected by the drop.
            TrnAmt = OpenDataTable("select * from " & tmpTable & " order by agentcode ", "", True)
            Return TrnAmt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAgentCommissionMonthWiseBRISAREL", gModuleName, True)
        Finally
            ' The drop runs after both success and failure: DropTempTableExist for the SQL Server
            ' # table and DropTableExist for the Oracle table.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                DropTempTableExist(tmpTable, True)
            Else
                DropTableExist(tmpTable, True)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same bucket calculation as GetListForAgentCommissionMonthWiseBRISAREL, but with one temp row
    ''' per agent, account, transaction date and installment figures, so a report can show each
    ''' day's collection per account. Commission here is rounded to 2 decimals instead of whole
    ''' units, so 12,345 at rate 2 gives 246.90.
    ''' </summary>
    Public Function GetListForAgentCommissionMonthWiseBRISARELForDetailRep(ByVal pFromAgent As Integer, ByVal pToAgent As Integer, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pBranchCode As Integer, Optional ByVal pIsForReport As Boolean = False, Optional fromAcType As Integer = 0, Optional toAcType As Integer = 0, Optional ByVal CheckexcessBal As Boolean = False) As DataTable
        Dim TrnAmt As DataTable
        Dim tmpTable As String

        Try

            If DBType = DataBaseTypeEnum.SQLSERVER Then
                tmpTable = "#tmpDdepComm" & pBranchCode & Now.ToString("hhMMss")
            Else
                tmpTable = "tmpDdepComm" & pBranchCode & Now.ToString("hhMMss")
            End If
            Dim vFromDate As Date = pFromDate
            Dim vFromDateLMD As Date = New Date(vFromDate.Year, vFromDate.Month, Date.DaysInMonth(vFromDate.Year, vFromDate.Month))


            Dim sSQL As String
            If CheckexcessBal Then
                ' Besides the agent and rates, the seed groups by account, transaction date,
                ' frequency and installment amount, so the work table holds one row per account
                ' per day. Each update below therefore matches on agent, branch, account and
                ' transaction date. When CheckexcessBal is set, the same frequency caps apply as
                ' in the summary version.
                sSQL = " Select a.agentcode,a.branchCode,b.AgentName, Sum(a.TRansactionAmount) as ActTrnAmt,sum(case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                 & " then d.installmentamount* " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)" _
                 & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount* " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0) " _
                 & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0) " _
                 & " else a.TRansactionAmount end)  as TrnAmount,b.securitydepacno,c.rateforlien,c.rate1,c.rate2 ,c.Slab1,a.Acno,d.installmentamount,a.transactiondate  " _
                                  & " into " & tmpTable _
                                  & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                  & " where a.Agentcode between " & pFromAgent & " and " & pToAgent _
                                  & " and a.TransactionDate  between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' " _
                                  & " and d.scheme between " & fromAcType & " and " & toAcType _
                                  & " and d.acno=a.acno and d.depositnumber=a.serialnumber" _
                                  & " and a.BranchCode = " & pBranchCode & "" _
                                  & " and a.AgentCode = b.Code " _
                                  & " and a.BranchCode= b.BranchCode  and a.Status = 2   and d.scheme = c.AcType and (CommCalculated is null or commCalculated = 0 )  " _
                                  & " group by a.acno,a.transactiondate,d.InstallmentFrequency,a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,c.rateforlien,c.rate1,c.rate2,c.Slab1,d.installmentamount  " _
                                  & " Order by a.AgentCode"
            Else
                sSQL = " Select a.agentcode,a.branchCode,b.AgentName, Sum(a.TRansactionAmount) as ActTrnAmt,sum(a.TRansactionAmount)  as TrnAmount,b.securitydepacno,c.rateforlien,c.rate1,c.rate2 ,c.Slab1,a.Acno,d.installmentamount,a.transactiondate  " _
                                & " into " & tmpTable _
                                & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " and a.TransactionDate  between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'  and d.scheme between " & fromAcType & " and " & toAcType _
                                & " and d.acno=a.acno and d.depositnumber=a.serialnumber and a.BranchCode = " & pBranchCode & "" _
                                & " and a.AgentCode = b.Code " _
                                & " and a.BranchCode= b.BranchCode  and a.Status = 2   and d.scheme = c.AcType and (CommCalculated is null or commCalculated = 0 )  " _
                                & " group by a.acno,a.transactiondate,d.InstallmentFrequency,a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,c.rateforlien,c.rate1,c.rate2,c.Slab1,d.installmentamount  " _
                                & " Order by a.AgentCode"
            End If
            ExecuteQuery(sSQL, False, 180)
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                sSQL = "ALTER TABLE  " & tmpTable & " ADD LienColl MONEY, Liencommission MONEY," _
                                       & "Collection1 MONEY , Commission1 MONEY,Collection2 MONEY, Commission2 MONEY,TotalCommission MONEY "
            Else
                sSQL = "ALTER TABLE " & tmpTable & " ADD (LienColl Number(17,2), Liencommission Number(17,2)," _
                                                & "Collection1 Number(17,2), Commission1 Number(17,2),Collection2 Number(17,2), Commission2 Number(17,2),TotalCommission Number(17,2) )"
            End If

            ExecuteQuery(sSQL, False, 180)

            ' The month windows advance as in GetListForAgentCommissionMonthWiseBRISAREL. Each
            ' work row belongs to a single transaction date, so only the window containing that
            ' date writes its bucket columns.
            While vFromDate < pToDate
                If CheckexcessBal Then
                    ' Lien accounts fill LienColl and Liencommission for their own account and
                    ' day. All other rows keep NULL in these columns, which the final totals count
                    ' as 0.
                    sSQL = "UPDATE T SET LIENCOLL = " & GetIsNullForSQL() & "(A.LienColl,0),Liencommission=" & GetIsNullForSQL() & "(A.Liencommission,0)" _
                          & " FROM (  Select a.acno,a.transactiondate,a.agentcode,a.branchCode, sum(case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount*  " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                            & " then d.installmentamount *  " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)" _
                                            & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " then d.installmentamount* " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " else a.TRansactionAmount end) as LienColl,  " _
                                            & " round(((sum(case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount *  " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                            & " then d.installmentamount* " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)" _
                                            & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount* " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " then d.installmentamount* " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " else a.TRansactionAmount end) * c.RateForLien)/100),2)  as Liencommission " _
                                & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " and a.TransactionDate  between '" & GetDateStringForSQL(vFromDate, False) & "' and '" _
                                & GetDateStringForSQL(vFromDateLMD, False) & "'  and d.scheme  between " & fromAcType & " and " & toAcType _
                                & " and d.acno=a.acno and d.depositnumber=a.serialnumber and a.BranchCode = " & pBranchCode & "" _
                                & " and a.AgentCode = b.Code " _
                                & " and a.BranchCode= b.BranchCode  and a.Status = 2  and d.scheme = c.AcType AND " & GetIsNullForSQL() & "(D.Lien,0) = 1 and (CommCalculated is null or commCalculated = 0 )" _
                                & " group by a.acno,a.transactiondate,a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,C.RateForLien) A, " & tmpTable & " T  WHERE A.AgentCode =T.agentcode AND A.BranchCode=T.branchCode and  A.acno =T.Acno and a.transactiondate = t.transactiondate "
                    ExecuteQuery(sSQL, False, 180)

                    sSQL = " UPDATE T SET Collection1 = " & GetIsNullForSQL() & "(A.Collection1,0),Commission1=" & GetIsNullForSQL() & "(A.Commission1,0)" _
                                & " FROM (  Select a.acno,a.transactiondate,a.agentcode,a.branchCode, sum(case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)" _
                                            & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " else a.TRansactionAmount end) as Collection1,  " _
                                            & " round(((sum(case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)" _
                                            & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount *  " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0) " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " else a.TRansactionAmount end) * c.Rate1)/100),2)  as Commission1 " _
                                & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " and a.TransactionDate   between '" & GetDateStringForSQL(vFromDate, False) & "' and '" & GetDateStringForSQL(vFromDateLMD, False) & "'  and d.scheme between " & fromAcType & " and " & toAcType _
                                & " and d.acno=a.acno and d.depositnumber=a.serialnumber " _
                                & " and a.BranchCode = " & pBranchCode & "" _
                                & " and a.AgentCode = b.Code " _
                                & " and a.BranchCode= b.BranchCode  and a.Status = 2   and d.scheme = c.AcType AND " & GetIsNullForSQL() & "(D.Lien,0) = 0 AND D.InstallmentAmount <= C.Slab1 and (CommCalculated is null or commCalculated = 0 )" _
                                & " group by a.acno,a.transactiondate,a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,C.RATE1) A, " & tmpTable & " T WHERE A.AgentCode =T.agentcode AND A.BranchCode=T.branchCode  and  A.acno =T.Acno and a.transactiondate = t.transactiondate  "

                    ExecuteQuery(sSQL, False, 180)

                    sSQL = " UPDATE T SET Collection2 = " & GetIsNullForSQL() & "(A.Collection2,0),Commission2=" & GetIsNullForSQL() & "(A.Commission2,0)" _
                           & " FROM (  Select a.acno,a.transactiondate,a.agentcode,a.branchCode, sum(case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount* " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)" _
                                            & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " else a.TRansactionAmount end) as Collection2,  " _
                                            & " round(((sum(case when d.InstallmentFrequency=3 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0) " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForDailyFreq,0)" _
                                            & " when d.InstallmentFrequency=4 and a.TRansactionAmount > d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " then d.installmentamount * " & GetIsNullForSQL() & "(c.ExcessForWeeklyFreq,0)  " _
                                            & " else a.TRansactionAmount end) * c.Rate2)/100),2)  as Commission2 " _
                                & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " " _
                                                            & " and a.TransactionDate  between '" & GetDateStringForSQL(vFromDate, False) & "' and '" & GetDateStringForSQL(vFromDateLMD, False) & "'  " _
                                                            & " and d.scheme between " & fromAcType & " and " & toAcType _
                                & " and d.acno=a.acno and d.depositnumber=a.serialnumber" _
                                & " and a.BranchCode =  " & pBranchCode & " " _
                                & " and a.AgentCode = b.Code " _
                                & " and a.BranchCode= b.BranchCode  and a.Status = 2  and d.scheme = c.AcType AND " & GetIsNullForSQL() & "(D.Lien,0) = 0 AND D.InstallmentAmount > C.Slab1   and (CommCalculated is null or commCalculated = 0 )" _
                                & " group by a.acno,a.transactiondate,a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,C.Rate2) A, " & tmpTable & " T " _
                                & " WHERE A.AgentCode =T.agentcode AND A.BranchCode=T.branchCode  and  A.acno =T.Acno and a.transactiondate = t.transactiondate  "

                    ExecuteQuery(sSQL, False, 180)
                Else
                    ' The uncapped branch fills the same per-account, per-day buckets from raw
                    ' amounts, still rounded to 2 decimals.
                    sSQL = "UPDATE T SET LIENCOLL = " & GetIsNullForSQL() & "(A.LienColl,0),Liencommission=" & GetIsNullForSQL() & "(A.Liencommission,0)" _
                          & " FROM (  Select a.acno,a.transactiondate,a.agentcode,a.branchCode, sum(a.TRansactionAmount) as LienColl,  " _
                                            & " round(((sum(a.TRansactionAmount) * c.RateForLien)/100),2)  as Liencommission " _
                                & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " and a.TransactionDate  between '" & GetDateStringForSQL(vFromDate, False) & "' and '" _
                                & GetDateStringForSQL(vFromDateLMD, False) & "'  and d.scheme  between " & fromAcType & " and " & toAcType _
                                & " and d.acno=a.acno and d.depositnumber=a.serialnumber and a.BranchCode = " & pBranchCode & "" _
                                & " and a.AgentCode = b.Code " _
                                & " and a.BranchCode= b.BranchCode  and a.Status = 2  and d.scheme = c.AcType AND " & GetIsNullForSQL() & "(D.Lien,0) = 1 and (CommCalculated is null or commCalculated = 0 )" _
                                & " group by a.acno,a.transactiondate,a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,C.RateForLien) A, " & tmpTable & " T  WHERE A.AgentCode =T.agentcode AND A.BranchCode=T.branchCode and  A.acno =T.Acno and a.transactiondate = t.transactiondate "
                    ExecuteQuery(sSQL, False, 180)

                    sSQL = " UPDATE T SET Collection1 = " & GetIsNullForSQL() & "(A.Collection1,0),Commission1=" & GetIsNullForSQL() & "(A.Commission1,0)" _
                                & " FROM (  Select a.acno,a.transactiondate,a.agentcode,a.branchCode, sum(a.TRansactionAmount) as Collection1,  " _
                                            & " round(((sum(a.TRansactionAmount) * c.Rate1)/100),2)  as Commission1 " _
                                & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " and a.TransactionDate   between '" & GetDateStringForSQL(vFromDate, False) & "' and '" & GetDateStringForSQL(vFromDateLMD, False) & "'  and d.scheme between " & fromAcType & " and " & toAcType _
                                & " and d.acno=a.acno and d.depositnumber=a.serialnumber " _
                                & " and a.BranchCode = " & pBranchCode & "" _
                                & " and a.AgentCode = b.Code " _
                                & " and a.BranchCode= b.BranchCode  and a.Status = 2   and d.scheme = c.AcType AND " & GetIsNullForSQL() & "(D.Lien,0) = 0 AND D.InstallmentAmount <= C.Slab1 and (CommCalculated is null or commCalculated = 0 )" _
                                & " group by a.acno,a.transactiondate,a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,C.RATE1) A, " & tmpTable & " T WHERE A.AgentCode =T.agentcode AND A.BranchCode=T.branchCode  and  A.acno =T.Acno and a.transactiondate = t.transactiondate  "

                    ExecuteQuery(sSQL, False, 180)

                    sSQL = " UPDATE T SET Collection2 = " & GetIsNullForSQL() & "(A.Collection2,0),Commission2=" & GetIsNullForSQL() & "(A.Commission2,0)" _
                           & " FROM (  Select a.acno,a.transactiondate,a.agentcode,a.branchCode, sum(a.TRansactionAmount) as Collection2,  " _
                                            & " round(((sum(a.TRansactionAmount) * c.Rate2)/100),2)  as Commission2 " _
                                & " from dailydeposittransaction a , DailyAgent b, depositmaster d ,DailyDepositControl c " _
                                & " where a.Agentcode between " & pFromAgent & " and " & pToAgent & " " _
                                                            & " and a.TransactionDate  between '" & GetDateStringForSQL(vFromDate, False) & "' and '" & GetDateStringForSQL(vFromDateLMD, False) & "'  " _
                                                            & " and d.scheme between " & fromAcType & " and " & toAcType _
                                & " and d.acno=a.acno and d.depositnumber=a.serialnumber" _
                                & " and a.BranchCode =  " & pBranchCode & " " _
                                & " and a.AgentCode = b.Code " _
                                & " and a.BranchCode= b.BranchCode  and a.Status = 2  and d.scheme = c.AcType AND " & GetIsNullForSQL() & "(D.Lien,0) = 0 AND D.InstallmentAmount > C.Slab1   and (CommCalculated is null or commCalculated = 0 )" _
                                & " group by a.acno,a.transactiondate,a.AgentCode,a.BranchCode,b.AgentName,b.securitydepacno,C.Rate2) A, " & tmpTable & " T " _
                                & " WHERE A.AgentCode =T.agentcode AND A.BranchCode=T.branchCode  and  A.acno =T.Acno and a.transactiondate = t.transactiondate  "

                    ExecuteQuery(sSQL, False, 180)
                End If
                vFromDate = vFromDate.AddMonths(1)
                vFromDate = New Date(vFromDate.Year, vFromDate.Month, 1)
                vFromDateLMD = New Date(vFromDate.Year, vFromDate.Month, Date.DaysInMonth(vFromDate.Year, vFromDate.Month))
                If vFromDateLMD > pToDate Then
                    vFromDateLMD = pToDate
                End If
            End While
            ' Totals are rebuilt per account and day as in the summary version. The read orders by
            ' agent, account and transaction date, so each account's days follow one another.
            sSQL = " update " & tmpTable & " set TrnAmount = ISNULL(LienColl,0) + ISNULL(COLLECTION1,0) +ISNULL(Collection2,0),TotalCommission =ISNULL(Liencommission,0) + ISNULL(Commission1,0) +ISNULL(Commission2,0) "
            ExecuteQuery(sSQL, False, 180)
            TrnAmt = OpenDataTable("select * from " & tmpTable & " order by agentcode,Acno,Transactiondate ", "", True)
            Return TrnAmt
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetListForAgentCommissionMonthWiseBRISARELForDetailRep", gModuleName, True)
        Finally
            ' The work table is dropped on both success and failure, by the same rule as in the
            ' summary version.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                DropTempTableExist(tmpTable, True)
            Else
                DropTableExist(tmpTable, True)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same marking as MarkDailyDepTrnAsCommGen, limited to one branch, so rows of the listed
    ''' agents in other branches keep their status and CommCalculated value.
    ''' </summary>
    Public Function MarkDailyDepTrnAsCommGenBRISAREL(ByVal pAgentCodeStr As String, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pBranchCode As Integer) As Boolean
        Dim sqlStr As String
        Try
            sqlStr = "Update DailyDepositTransaction set CommCalculated=1, Status=3 where AgentCode in (" & ToNumericInList(pAgentCodeStr) & ") and TransactionDate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' and Branchcode = " & pBranchCode
            ExecuteQuery(sqlStr, True, 180)
            Return True
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "MarkDailyDepTrnAsCommGenBRISAREL", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Counts one agent's unauthorised rows (status NULL or 0) in one branch per TransactionDate,
    ''' so each result row holds a date and its NoOfrec. An empty result comes back as Nothing.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pAgentCode As Integer, ByVal pEntryDate As Date, ByVal pBranchCode As Integer) As DataTable
        Dim dt As New DataTable
        Dim strsql As New System.Text.StringBuilder

        Try
            strsql.Append("select transactiondate,count(*) NoOfrec from dailydeposittransaction where BranchCode = " & pBranchCode & " and AgentCode = " & pAgentCode & "   and ( status is null or status = 0 )  group by transactiondate ")

            dt = OpenDataTable(strsql.ToString, TableName, True)

            If dt Is Nothing Or Not dt.Rows.Count = 0 Then
                Return dt
            End If
            Return Nothing
        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Maps an old account number to an account of basetype 6 in two tries and returns 0 when both
    ''' fail. The first try looks in accountmapping for an oldacno containing a hyphen followed by
    ''' oldAcNo. The second compares six characters from the eighth position of the account number's
    ''' text with oldAcNo left-padded with zeros to six. Example: oldAcNo 345 is looked up as %-345%
    ''' first, then as 000345. Single quotes are doubled in both lookups.
    ''' </summary>
    Public Function GetCBSAcNo(ByVal oldAcNo As String) As Long
        Dim pAcNo As Object
        Try
            pAcNo = ExecuteScalar("select am.acno from accountmapping am inner join accounts a on am.acno = a.acno and a.basetype=6 and am.oldacno like '%-" & Replace(oldAcNo, "'", "''") & "%'", True)
            ' A result is accepted only when Val gives a positive number. The pattern is a
            ' containment test, so an oldacno holding -3456 also matches 345.
            If Not IsNothing(pAcNo) AndAlso Val(pAcNo) > 0 Then
                Return pAcNo
            End If
            ' substring(...,8,6) reads characters 8 to 13 of the account number cast to text,
            ' which for a 13-digit number are its last six digits.
            pAcNo = ExecuteScalar("select a.acno from accounts a where a.basetype=6 and ltrim(rtrim(substring(cast(a.acno as varchar),8,6)))='" & oldAcNo.ToString.PadLeft(6, "0"c).Replace("'", "''") & "'", True)
            If Not IsNothing(pAcNo) AndAlso Val(pAcNo) > 0 Then
                Return pAcNo
            End If
            Return 0

        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetCBSAcNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a comma list of integers in invariant form, removing spaces and single quotes
    ''' around each item: "12, '7' ,3" becomes "12,7,3". An empty string, an empty item as in
    ''' "1,,2", or a non-integer raises ArgumentException, which the calling methods wrap through
    ''' LANVOVEXError.
    ''' </summary>
    Private Shared Function ToNumericInList(ByVal pList As String) As String
        ' Each item is validated and rewritten before the list is joined again, so nothing but
        ' integers and commas reaches the IN clauses that use the result.
        Dim values As New System.Collections.Generic.List(Of String)
        For Each part As String In pList.Split(","c)
            Dim n As Long
            ' NumberStyles.Integer with the invariant culture accepts surrounding white space and
            ' a leading sign, but no thousands separator or decimal point. So -4 passes, 1.5
            ' raises the exception, and 1,000 is split at the comma into two items before parsing.
            If Not Long.TryParse(part.Trim().Trim("'"c), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, n) Then
                Throw New ArgumentException("Invalid number in list: " & part)
            End If
            ' Writing each value back with the invariant culture drops leading zeros and any
            ' quotes, so 007 becomes 7 in the list sent to SQL.
            values.Add(n.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", values.ToArray())
    End Function

    ''' <summary>
    ''' Returns one more than the highest auto in the table, and 1 when the table is empty because
    ''' the null max is turned into 0 first. Example: a highest auto of 41 gives 42. A result that
    ''' is not a positive number returns 0.
    ''' </summary>
    Public Function GetNextDDTAutoNo() As Long
        Dim pAcNo As Object
        Try
            pAcNo = ExecuteScalar("select " & GetIsNullForSQL() & "(max(auto),0)+1 from dailydeposittransaction", True)
            If Not IsNothing(pAcNo) AndAlso Val(pAcNo) > 0 Then
                Return pAcNo
            End If

            Return 0

        Catch excdp As Exception
            Throw LANVOVEXError(excdp, "GetNextDDTAutoNo", gModuleName, True)
        End Try
    End Function


End Class
