' Counts unauthorised items that block a branch day end and builds the year-end profit-and-loss
' and draft balance tables. The count helpers call other data classes and turn the DataTable they
' return into a row count, with Nothing giving zero. The year-end methods drop and recreate
' year-suffixed backup tables and a work table, set each closing balance from the opening balance
' plus or minus qualifying DailyTransactions, add a YearEndDates row, and can return the non-zero
' rows. The SQL is built per DBType: Oracle uses CREATE TABLE AS SELECT and nvl, SQL Server uses
' SELECT INTO and isnull. Every method wraps any exception with LANVOVEXError, passing its own
' name and gModuleName, and rethrows it.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.Common
Imports System.Transactions
Imports System.Globalization

Partial Public Class dBranchDayEnd : Inherits DataCommon

    ''' <summary>
    ''' Returns the number of unauthorised customer credit-line rows for the branch, or zero when
    ''' the list call returns Nothing.
    ''' </summary>
    Private Function GetUnAuthoCustCreditLine(ByVal pBranchId As Integer) As Integer
        Dim dtCust As DataTable
        Dim lngCustCnt As Integer
        Dim o_CustCredit As dCustomerCreditLine

        o_CustCredit = New dCustomerCreditLine

        Try

            ' The fixed arguments 1 and 0 are passed through unchanged, and only the row count of
            ' the returned table is used.
            dtCust = o_CustCredit.GetUnAuthorisedList(pBranchId, 1, 0)

            If dtCust IsNot Nothing Then
                lngCustCnt = dtCust.Rows.Count
                Return lngCustCnt
            Else
                Return 0
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoCustCreditLine", gModuleName, True)
        Finally
            ' Runs on success and on failure, so the helper object is released either way.
            o_CustCredit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' To get Total Number of DD and BC instruments not yet printed.
    ''' </summary>
    Public Function GetTotalNosDDBCInstrNotPrinted(ByVal pBranchId As Integer, ByVal pTrnDate As Date, ByVal pBranchSel As dTrnRemitDetails.BankSelectionEnum, ByRef rtnlgDDNos As Integer, ByRef rtnlgBCNos As Integer) As Boolean
        ' Both counts use the OwnBranch selection and differ only in the instrument code, "DD" or
        ' "BC". They reach the caller through the ByRef arguments, and True is returned only when
        ' both calls succeed, because any failure is rethrown.
        Try
            Dim odTrnRemitDetails As New dTrnRemitDetails
            rtnlgDDNos = odTrnRemitDetails.GetTotalNonPrintedInstrument(pBranchId, pTrnDate, "DD", dTrnRemitDetails.BankSelectionEnum.OwnBranch)
            rtnlgBCNos = odTrnRemitDetails.GetTotalNonPrintedInstrument(pBranchId, pTrnDate, "BC", dTrnRemitDetails.BankSelectionEnum.OwnBranch)
            odTrnRemitDetails = Nothing
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalNosDDBCInstrNotPrinted", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' pInd picks which unauthorised fixed-deposit list to count (1 renewal, 2 deposit date, 3 rate
    ''' change, 4 account-number change). Any other value leaves dtFDUnAuth as Nothing, so the
    ''' result is 0.
    ''' </summary>
    Private Function GetUnAuthorisedFDList(ByVal pBranchId As Integer, ByVal pInd As Int16) As Int32
        Dim dtFDUnAuth As DataTable
        Dim lngCntFD As Integer
        Dim sSQL As String
        Dim odTrnFixedDeposit As dTrnFixedDeposit
        odTrnFixedDeposit = New dTrnFixedDeposit
        Try
            sSQL = ""
            Select Case pInd
                Case 1
                    ' For indicator 1 the table is passed to the renewal-list call and its string
                    ' result goes into sSQL. The count then comes from whatever dtFDUnAuth holds
                    ' after that call.
                    sSQL = odTrnFixedDeposit.GetUnAuthorisedRenewalList(pBranchId, dtFDUnAuth)
                Case 2
                    dtFDUnAuth = odTrnFixedDeposit.GetUnAuthorisedDepDtList(pBranchId, 0)
                Case 3
                    dtFDUnAuth = odTrnFixedDeposit.GetUnAuthorisedFDRateChange(pBranchId, 0)
                Case 4
                    dtFDUnAuth = odTrnFixedDeposit.GetUnAuthorisedAcNoChangeList(pBranchId, 0)
            End Select

            If dtFDUnAuth IsNot Nothing Then
                lngCntFD = dtFDUnAuth.Rows.Count
                Return lngCntFD
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedFDList", gModuleName, True)
        Finally
            dtFDUnAuth = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts unauthorised account-closing entries for the branch.
    ''' </summary>
    Private Function GetUnAuthorisedAcClosingEntries(ByVal pBranchId As Integer) As Integer
        Dim o_AccClose As dAcClosing
        Dim dt As DataTable
        o_AccClose = New dAcClosing
        dt = New DataTable

        Try
            dt = o_AccClose.GetUnAuthoListForAcClose(pBranchId, 0)

            ' When there are no rows, no Return runs, so the function ends with the Integer
            ' default of 0.
            If dt.Rows.Count <> 0 Then
                Return dt.Rows.Count
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedAcClosingEntries", gModuleName, True)
        End Try
    End Function


#Region "Year End"

    ''' <summary>
    ''' Year-end close for profit-and-loss heads. It backs up GLPL and BranchGLPL under
    ''' year-suffixed names, then copies P&amp;L branch GL rows into pDummyTbl and recomputes their
    ''' closing balances from today's authorised transactions. It then records the year end in
    ''' YearEndDates and returns the rows whose closing balance is not zero through dt.
    ''' </summary>
    Public Function BranchPLBalUpdateForYearEnd(ByVal pWorkingDate As Date, ByVal pDummyTbl As String, ByRef dt As DataTable) As Boolean
        Dim DBt As Common.DbTransaction
        Dim DBC As Common.DbConnection
        Dim lngCnt As Long
        Dim TableName As String
        Dim sSQLString As String
        Dim intMaxAuto As Integer
        Try
            TableName = pDummyTbl
            ' The tables are dropped first because both CREATE TABLE AS and SELECT INTO fail if
            ' the target exists. For example, a working date in 2024 targets GLPL2024 and
            ' BranchGLPL2024, so rerunning in the same year replaces the earlier backup.
            DropTableExist(TableName, True)
            DropTableExist("GLPL" & Year(pWorkingDate), True)
            DropTableExist("BranchGLPL" & Year(pWorkingDate), True)
            'Taking backup of current year tables
            If DBType = DataBaseTypeEnum.ORACLE Then
                sSQLString = "Create Table GLPL" & Year(pWorkingDate) & _
                " AS Select " & dbHelper.GetFieldNames("GLPL") & _
                " From GLPL"

            Else
                sSQLString = "Select " & dbHelper.GetFieldNames("GLPL") & _
                " Into GLPL" & Year(pWorkingDate) & _
                " from GLPL"
            End If
            ' The two backups run before the SQL Server transaction below is opened, so a later
            ' rollback does not undo them.
            lngCnt = ExecuteQuery(sSQLString, True, 180)

            If DBType = DataBaseTypeEnum.ORACLE Then
                sSQLString = "Create Table BranchGLPL" & Year(pWorkingDate) & _
                " AS Select " & dbHelper.GetFieldNames("BranchGLPL") & _
                " From BranchGLPL"

            Else
                sSQLString = "Select " & dbHelper.GetFieldNames("BranchGLPL") & _
                 " Into BranchGLPL" & Year(pWorkingDate) & _
                 " from BranchGLPL"
            End If
            lngCnt = ExecuteQuery(sSQLString, True, 180)

            ' On SQL Server the work-table statements, the update and the YearEndDates insert
            ' share one connection and transaction taken from GetTransactionObject. On Oracle each
            ' statement goes through the other ExecuteQuery overload on its own.
            If DBType = DataBaseTypeEnum.SQLServer Then
                DBt = GetTransactionObject(DBC)
            End If

            ' Create PL balances table (current year PL balance)

            If DBType = DataBaseTypeEnum.ORACLE Then
                ' Copies every BranchGLPL column for accounts with basetype 1 and actype 2, and
                ' adds the currency's initplglacno and a constant YearEndDate. The date is written
                ' with en-US culture, for example 31/Mar/2024, so the month abbreviation is
                ' English whatever the machine culture. Oracle compares currency codes through
                ' UPPER.
                sSQLString = "create table " & TableName & " as select " & _
                             " cast('" & CType(pWorkingDate.ToString("dd/MMM/yyyy", New CultureInfo("en-US")), String) & _
                             "' as date) as YearEndDate," & _
                             "c.initplglacno,bg.* from branchglpl bg,accounts a,currency c " & _
                             " where bg.acno=a.acno and UPPER(a.currencycode)=UPPER(c.code) and a.basetype=1 and a.actype=2"
            Else
                sSQLString = "select " & _
                           " cast('" & CType(pWorkingDate.ToString("dd/MMM/yyyy", New CultureInfo("en-US")), String) & _
                           "' as datetime) as YearEndDate," & _
                           "c.initplglacno,bg.* into " & _
                           TableName & " from branchglpl" & _
                           " bg,accounts a,currency c " & _
                            "where bg.acno=a.acno and a.currencycode=c.code and a.basetype=1 and a.actype=2"
            End If


            If DBType = DataBaseTypeEnum.SQLServer Then
                lngCnt = ExecuteQuery(sSQLString, DBC, DBt)
            Else
                lngCnt = ExecuteQuery(sSQLString, True, 180)
            End If

            ' Set ClosingBalance Equal to OpeningBalance Firstly
            sSQLString = "update " & TableName & " set closingbalance = openingbalance"
            ' Closing starts equal to opening, so rows skipped by the next update keep their
            ' opening balance as closing.
            If DBType = DataBaseTypeEnum.SQLServer Then
                lngCnt = ExecuteQuery(sSQLString, DBC, DBt)
            Else
                lngCnt = ExecuteQuery(sSQLString, True, 180)
            End If

            ' Now Update the closing with GL level..balances of PL accounts completely..
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' Closing becomes opening plus the sum of crdr 1 to 3 amounts minus the sum of
                ' crdr 4 to 6 amounts. Only rows with status 0, type 1 to 25, a non-zero amount,
                ' fritransindicator null or below 2, and authorised 1 count. For example, opening
                ' 1000, crdr 1 to 3 totalling 300 and crdr 4 to 6 totalling 120 give a closing of
                ' 1180. Only rows whose branch and account appear among such transactions with
                ' account type code below 3 are touched.
                sSQLString = " update " & TableName & " bg set " & _
                             "closingbalance = closingbalance " & _
                             " + nvl((select nvl(sum(d.Amount), 0) from dailytransactions d " & _
                             "where bg.branchcode = d.branchcode and bg.acno = d.acno and d.Status = 0 " & _
                             "And d.Type > 0 And d.Type < 26 And d.Amount <> 0 " & _
                             "and nvl(d.fritransindicator, 0) < 2 and d.authorised = 1 " & _
                             "and d.crdr > 0 and d.crdr < 4), 0) " & _
                             " - nvl((select nvl(sum(d.Amount), 0) from dailytransactions d " & _
                             "where bg.branchcode = d.branchcode and bg.acno = d.acno and d.Status = 0 " & _
                             "And d.Type > 0 And d.Type < 26 And d.Amount <> 0 " & _
                             "and nvl(d.fritransindicator, 0) < 2 and d.authorised = 1 " & _
                             "and d.crdr > 3 and d.crdr < 7), 0) " & _
                             " where bg.branchcode in (select " & _
                             "distinct dt.branchcode From DailyTransactions dt Where dt.Status = 0 " & _
                             "And dt.Type > 0 And dt.Type < 26 And dt.CrDr > 0 and dt.CrDr < 7 " & _
                             "And dt.Amount <> 0 And nvl(dt.fritransindicator, 0) < 2 " & _
                             "And dt.Authorised = 1) " & _
                             " and bg.acno " & _
                             "in (select distinct acno From DailyTransactions dt,accounttype t where  dt.AcType = t.code(+) " & _
                             "and t.Code < 3 And dt.Status = 0 And dt.Type > 0 " & _
                             "And dt.Type < 26 And dt.CrDr > 0 And dt.CrDr < 7 And dt.Amount <> 0 " & _
                             "And nvl(dt.fritransindicator, 0) < 2 " & _
                             "And dt.Authorised = 1 " & _
                             "and dt.branchcode = bg.branchcode) "
            Else
                ' This is the SQL Server form of the same update, using UPDATE ... FROM with alias
                ' bg. Although accounttype is left-joined, the t.Code < 3 condition in WHERE keeps
                ' only transactions with a matching type row.
                sSQLString = " update " & TableName & " set closingbalance = closingbalance " & _
                             " + isnull((select isnull(sum(d.Amount), 0) from dailytransactions d " & _
                             "where bg.branchcode = d.branchcode and bg.acno = d.acno and d.Status = 0 " & _
                             "And d.Type > 0 And d.Type < 26 And d.Amount <> 0 " & _
                             "and isnull(d.fritransindicator, 0) < 2 and d.authorised = 1 " & _
                             "and d.crdr > 0 and d.crdr < 4), 0) " & _
                             " - isnull((select isnull(sum(d.Amount), 0) from dailytransactions d " & _
                             "where bg.branchcode = d.branchcode and bg.acno = d.acno and d.Status = 0 " & _
                             "And d.Type > 0 And d.Type < 26 And d.Amount <> 0 " & _
                             "and isnull(d.fritransindicator, 0) < 2 and d.authorised = 1 " & _
                             "and d.crdr > 3 and d.crdr < 7), 0) " & _
                             " From " & TableName & " bg " & _
                             " where bg.branchcode in (select " & _
                             "distinct dt.branchcode From DailyTransactions dt Where dt.Status = 0 " & _
                             "And dt.Type > 0 And dt.Type < 26 And dt.CrDr > 0 and dt.CrDr < 7 " & _
                             "And dt.Amount <> 0 And IsNull(dt.fritransindicator, 0) < 2 " & _
                             "And dt.Authorised = 1) " & _
                             " and bg.acno " & _
                             "in (select distinct acno From DailyTransactions dt " & _
                             "left outer join accounttype t on dt.AcType = t.code " & _
                             "Where t.Code < 3 And dt.Status = 0 And dt.Type > 0 " & _
                             "And dt.Type < 26 And dt.CrDr > 0 And dt.CrDr < 7 And dt.Amount <> 0 " & _
                             "And IsNull(dt.fritransindicator, 0) < 2 " & _
                             "And dt.Authorised = 1 " & _
                             "and dt.branchcode = bg.branchcode) "
            End If

            If DBType = DataBaseTypeEnum.SQLServer Then
                lngCnt = ExecuteQuery(sSQLString, DBC, DBt)
            Else
                lngCnt = ExecuteQuery(sSQLString, True, 180)
            End If

            If DBType = DataBaseTypeEnum.ORACLE Then
                ' Oracle takes the auto key from the SEQ_YEARENDDATES sequence. The SQL Server
                ' insert below leaves auto to the database. Both record the working date as
                ' WorkingDate and as YearEndDate.
                intMaxAuto = GetNextSequenceValue("SEQ_YEARENDDATES")

                sSQLString = " Insert Into YearEndDates (auto,WorkingDate,YearEndDate) values (" & intMaxAuto & ",'" & GetDateStringForSQL(pWorkingDate, False) & "','" & GetDateStringForSQL(pWorkingDate, False) & "')"

            Else
                sSQLString = " Insert Into YearEndDates (WorkingDate,YearEndDate) values ('" & GetDateStringForSQL(pWorkingDate, False) & "','" & GetDateStringForSQL(pWorkingDate, False) & "')"

            End If

            If DBType = DataBaseTypeEnum.SQLServer Then
                lngCnt = ExecuteQuery(sSQLString, DBC, DBt)
            Else
                lngCnt = ExecuteQuery(sSQLString, True, 180)
            End If
            ' After the commit, DBt and DBC are cleared, so a failure in the final read does not
            ' make the Catch block roll back work that is already committed.
            If DBType = DataBaseTypeEnum.SQLServer Then
                DBt.Commit()
            End If
            If DBType = DataBaseTypeEnum.SQLServer Then
                DBC.Close()
            End If
            DBt = Nothing
            DBC = Nothing

            ' Only non-zero closing balances are returned, ordered by branch and then account, to
            ' match how the caller walks them.
            sSQLString = "select * from " & TableName & " where closingbalance<>0 order by branchcode,acno"
            dt = OpenDataTable(sSQLString, "", True)
            Return True
        Catch ex As Exception
            ' Rolls back the SQL Server transaction if one is still held and closes an open
            ' connection before rethrowing. On Oracle DBt was never assigned, so there is nothing
            ' to roll back.
            If Not DBt Is Nothing Then
                DBt.Rollback()
            End If
            DBt = Nothing
            If Not DBC Is Nothing Then
                If DBC.State = ConnectionState.Open Then
                    DBC.Close()
                End If
            End If
            DBC = Nothing
            Throw LANVOVEXError(ex, "BranchPLBalUpdateForYearEnd", gModuleName, True)

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Back-dated variant. It rebuilds the year's GLPL, BranchGLPL and PLBalances tables from the
    ''' Balances snapshot at pTrnDate rather than from live balances and today's transactions. The
    ''' table year comes from pWorkingDate and the balances and YearEndDate come from pTrnDate. For
    ''' example, working date 2 Apr 2024 with trndate 31 Mar 2024 fills GLPL2024 and the other 2024
    ''' tables and inserts the pair (2 Apr 2024, 31 Mar 2024). No transaction is used, so tables
    ''' built before a failure remain.
    ''' </summary>
    Public Function BalanceHisotryForBackDatedYearEnd(ByVal pWorkingDate As Date, ByVal pTrnDate As Date) As Boolean
        Dim lngCnt As Long
        Dim TableName As String
        Dim sSQLString As String
        Dim intMaxAuto As Integer
        Try
            DropTableExist("GLPL" & Year(pWorkingDate), True)
            DropTableExist("BranchGLPL" & Year(pWorkingDate), True)

            'Taking backup of current year tables
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' The GLPL backup takes ClearBalance from the snapshot's closing balance and sets
                ' PendingClg and DraftClg to zero. On SQL Server they are cast to money so SELECT
                ' INTO gives those columns a money type.
                sSQLString = "Create Table GLPL" & Year(pWorkingDate) & _
                " AS Select B.BranchCode,B.AcNo,G.ContraAcNo,0 as PendingClg,0 as DraftClg, " & _
                " B.ClosingBalance as ClearBalance,G.AccountNature,G.NilBalInd,G.MinBalance,G.MaxBalance," & _
                "G.HasSubsidiary, " & _
                " G.DayEndMinBal, G.DayEndMaxBal, G.OperatedByBranchCode, G.InterBranchAllowed, G.BalancesheetType, G.SubGroupAuto, " & _
                " G.OffsiteBalance, G.AllowBudgeting, G.STaxApplicable, G.STaxPattern, G.AllowCharges, G.ChargesPLAc " & _
                " from Balances B, GLPL G where B.AcNo=G.AcNo and b.BranchCode=g.Branchcode and B.trndate = '" & GetDateStringForSQL(pTrnDate, False) & "'"
            Else
                sSQLString = "Select B.BranchCode,B.AcNo,G.ContraAcNo,cast(0 as money) PendingClg,cast(0 as money) DraftClg, " & _
                " B.ClosingBalance as ClearBalance,G.AccountNature,G.NilBalInd,G.MinBalance,G.MaxBalance," & _
                "G.HasSubsidiary, " & _
                " G.DayEndMinBal, G.DayEndMaxBal, G.OperatedByBranchCode, G.InterBranchAllowed, G.BalancesheetType, G.SubGroupAuto, " & _
                " G.OffsiteBalance, G.AllowBudgeting, G.STaxApplicable, G.STaxPattern, G.AllowCharges, G.ChargesPLAc " & _
                " into GLPL" & Year(pWorkingDate) & _
                " from Balances B, GLPL G where B.AcNo=G.AcNo and b.BranchCode=g.Branchcode and B.trndate = '" & GetDateStringForSQL(pTrnDate, False) & "'"
            End If

            lngCnt = ExecuteQuery(sSQLString, True, 180)

            If DBType = DataBaseTypeEnum.ORACLE Then
                ' The BranchGLPL backup takes opening and closing balances from Balances at
                ' pTrnDate, joined to BranchGLPL by branch and account.
                sSQLString = "Create Table BranchGLPL" & Year(pWorkingDate) & _
                " AS Select B.BranchCode,B.AcNo,B.OpeningBalance,B.ClosingBalance, " & _
                "BG.ContraAcNo,BG.AccountNature,BG.OffsiteBalance " & _
                " from Balances B, BranchGLPL BG where B.AcNo=BG.AcNo and b.branchcode=bg.branchcode  " & _
                " and B.trndate = '" & GetDateStringForSQL(pTrnDate, False) & "'"
            Else
                sSQLString = "select B.BranchCode,B.AcNo,B.OpeningBalance,B.ClosingBalance, " & _
                "BG.ContraAcNo,BG.AccountNature,BG.OffsiteBalance " & _
                " into BranchGLPL" & Year(pWorkingDate) & _
                " from Balances B, BranchGLPL BG where B.AcNo=BG.AcNo and b.branchcode=bg.branchcode  " & _
                " and B.trndate = '" & GetDateStringForSQL(pTrnDate, False) & "'"
            End If

            lngCnt = ExecuteQuery(sSQLString, True, 180)

            ' Create PL balances table (current year PL balance)
            TableName = "PLBalances" & Year(pWorkingDate)
            ' Unlike the live year end, this table name is fixed as PLBalances plus the year and
            ' is not supplied by the caller.
            DropTableExist(TableName, True)

            If DBType = DataBaseTypeEnum.ORACLE Then
                ' The PL rows come from the year's BranchGLPL snapshot built just above, so that
                ' statement must run first. Closing balances are not recomputed from
                ' DailyTransactions here.
                sSQLString = "create table " & TableName & " as select " & _
                             " cast('" & CType(pTrnDate.ToString("dd/MMM/yyyy", New CultureInfo("en-US")), String) & _
                             "' as date) as YearEndDate," & _
                             "c.initplglacno,bg.* from BranchGLPL" & Year(pWorkingDate) & " bg,accounts a,currency c " & _
                             " where bg.acno=a.acno and UPPER(a.currencycode)=UPPER(c.code) and a.basetype=1 and a.actype=2"
            Else
                sSQLString = "select " & _
                           " cast('" & CType(pTrnDate.ToString("dd/MMM/yyyy", New CultureInfo("en-US")), String) & _
                           "' as datetime) as YearEndDate," & _
                           "c.initplglacno,bg.* into " & _
                           TableName & " from BranchGLPL" & Year(pWorkingDate) & _
                           " bg,accounts a,currency c " & _
                            "where bg.acno=a.acno and a.currencycode=c.code and a.basetype=1 and a.actype=2"
            End If


            lngCnt = ExecuteQuery(sSQLString, True, 180)


            If DBType = DataBaseTypeEnum.ORACLE Then
                ' YearEndDates records the working date together with the back-dated transaction
                ' date.
                intMaxAuto = GetNextSequenceValue("SEQ_YEARENDDATES")

                sSQLString = " Insert Into YearEndDates (auto,WorkingDate,YearEndDate) values (" & intMaxAuto & ",'" & GetDateStringForSQL(pWorkingDate, False) & "','" & GetDateStringForSQL(pTrnDate, False) & "')"
            Else
                sSQLString = " Insert Into YearEndDates (WorkingDate,YearEndDate) values ('" & GetDateStringForSQL(pWorkingDate, False) & "','" & GetDateStringForSQL(pTrnDate, False) & "')"
            End If

            lngCnt = ExecuteQuery(sSQLString, True, 180)

            Return True
        Catch ex As Exception
            ' Errors are reported under the name BranchPLBalUpdateForBackDatedYearEnd.
            Throw LANVOVEXError(ex, "BranchPLBalUpdateForBackDatedYearEnd", gModuleName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds pDummyTbl from BranchGLPL rows with account nature 5 that belong to accounts with
    ''' basetype 1 and actype 1 and have a RemitBrParameters entry for the same branch and account.
    ''' It recomputes their closing balances as the P&amp;L close does and returns the non-zero rows
    ''' through dt. Each statement runs separately, with no shared transaction.
    ''' </summary>
    Public Function DraftGLBalUpdateForYearEnd(ByVal pWorkingDate As Boolean, ByVal pDummyTbl As String, ByRef dt As DataTable) As Boolean
        Dim TableName As String
        Dim sSQLString As String
        Try

            TableName = pDummyTbl
            DropTableExist(TableName, True)

            If DBType = DataBaseTypeEnum.ORACLE Then
                sSQLString = "create table " & TableName & _
                " AS select bg.* from branchglpl bg,accounts a,remitbrparameters r " & _
                             "where bg.acno=a.acno and a.basetype=1 and a.actype=1" & _
                             " and r.branchcode=bg.branchcode and r.acno=bg.acno" & _
                             " and bg.accountnature=" & 5
            Else
                sSQLString = "select bg.* into " & TableName & _
                " from branchglpl bg,accounts a,remitbrparameters r " & _
                             "where bg.acno=a.acno and a.basetype=1 and a.actype=1" & _
                             " and r.branchcode=bg.branchcode and r.acno=bg.acno" & _
                             " and bg.accountnature=" & 5
            End If
            ExecuteQuery(sSQLString, True, 180)

            ' Set ClosingBalance Equal to OpeningBalance Firstly
            sSQLString = "update " & TableName & " set closingbalance = openingbalance"
            ' Closing starts equal to opening, so accounts without qualifying transactions keep
            ' their opening balance.
            ExecuteQuery(sSQLString, True, 180)

            ' Now Update the closing with GL level balances
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' The formula matches the P&L close: add crdr 1 to 3 amounts and subtract crdr 4
                ' to 6 amounts, using only authorised, non-zero, status 0 transactions of type 1
                ' to 25. The account-type lookup here also requires the transaction's currency
                ' code to match the type's currency code.
                sSQLString = " update " & TableName & " set " & _
                             "closingbalance = closingbalance" & _
                             " + nvl((select nvl(sum(d.Amount), 0) from dailytransactions d " & _
                             "where bg.branchcode = d.branchcode and bg.acno = d.acno and d.Status = 0 " & _
                             "And d.Type > 0 And d.Type < 26 And d.Amount <> 0 " & _
                             "and nvl(d.fritransindicator, 0) < 2 and d.authorised = 1 " & _
                             "and d.crdr > 0 and d.crdr < 4), 0)" & _
                             " - nvl((select nvl(sum(d.Amount), 0) from dailytransactions d " & _
                             "where bg.branchcode = d.branchcode and bg.acno = d.acno and d.Status = 0 " & _
                             "And d.Type > 0 And d.Type < 26 And d.Amount <> 0 " & _
                             "and nvl(d.fritransindicator, 0) < 2 and d.authorised = 1 " & _
                             "and d.crdr > 3 and d.crdr < 7), 0)" & _
                             " where bg.branchcode in (select " & _
                             "distinct dt.branchcode From DailyTransactions dt Where dt.Status = 0 " & _
                             "And dt.Type > 0 And dt.Type < 26 And dt.CrDr > 0 and dt.CrDr < 7 " & _
                             "And dt.Amount <> 0 And nvl(dt.fritransindicator, 0) < 2 " & _
                             "And dt.Authorised = 1)" & _
                             " and bg.acno " & _
                             "in (select distinct acno From DailyTransactions dt,accounttype t where dt.AcType = t.code(+) " & _
                             "Where t.Code < 3 and UPPER(t.currencycode)=UPPER(dt.currencycode) " & _
                             "And dt.Status = 0 And dt.Type > 0 " & _
                             "And dt.Type < 26 And dt.CrDr > 0 And dt.CrDr < 7 And dt.Amount <> 0 " & _
                             "And nvl(dt.fritransindicator, 0) < 2 " & _
                             "And dt.Authorised = 1 " & _
                             "and dt.branchcode = bg.branchcode) "
            Else
                ' This is the SQL Server form, where currency is matched inside the left-join
                ' condition and t.Code < 3 in WHERE removes transactions without a matching type.
                sSQLString = " update " & TableName & " set closingbalance = closingbalance " & _
                             " + isnull((select isnull(sum(d.Amount), 0) from dailytransactions d " & _
                             "where bg.branchcode = d.branchcode and bg.acno = d.acno and d.Status = 0 " & _
                             "And d.Type > 0 And d.Type < 26 And d.Amount <> 0 " & _
                             "and isnull(d.fritransindicator, 0) < 2 and d.authorised = 1 " & _
                             "and d.crdr > 0 and d.crdr < 4), 0) " & _
                             " - isnull((select isnull(sum(d.Amount), 0) from dailytransactions d " & _
                             "where bg.branchcode = d.branchcode and bg.acno = d.acno and d.Status = 0 " & _
                             "And d.Type > 0 And d.Type < 26 And d.Amount <> 0 " & _
                             "and isnull(d.fritransindicator, 0) < 2 and d.authorised = 1 " & _
                             "and d.crdr > 3 and d.crdr < 7), 0) " & _
                             " From " & TableName & " bg " & _
                             " where bg.branchcode in (select " & _
                             "distinct dt.branchcode From DailyTransactions dt Where dt.Status = 0 " & _
                             "And dt.Type > 0 And dt.Type < 26 And dt.CrDr > 0 and dt.CrDr < 7 " & _
                             "And dt.Amount <> 0 And IsNull(dt.fritransindicator, 0) < 2 " & _
                             "And dt.Authorised = 1) " & _
                             " and bg.acno " & _
                             "in (select distinct acno From DailyTransactions dt " & _
                             "left outer join accounttype t on dt.AcType = t.code " & _
                             "and dt.currencycode=t.currencycode " & _
                             "Where t.Code < 3 And dt.Status = 0 And dt.Type > 0 " & _
                             "And dt.Type < 26 And dt.CrDr > 0 And dt.CrDr < 7 And dt.Amount <> 0 " & _
                             "And IsNull(dt.fritransindicator, 0) < 2 " & _
                             "And dt.Authorised = 1 " & _
                             "and dt.branchcode = bg.branchcode) "
            End If

            ExecuteQuery(sSQLString, True, 180)

            ' Returns the non-zero draft balances ordered by branch and account, with the
            ' DataTable named from the class-level TableName member.
            sSQLString = "select * from " & TableName & " where closingbalance<>0 order by branchcode,acno"
            dt = OpenDataTable(sSQLString, dBranchDayEnd.TableName, True)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DraftGLBalUpdateForYearEnd", gModuleName, True)
        End Try
    End Function


#End Region

End Class
