' Produces the GEB utility-service transaction report and two account lookup tables for a branch
' banking system. GetGEBReport loads Crystal template 9163 and compares the start, end and working
' dates to decide which transaction table to read. It then builds a UNION query joining utility
' transactions to accounts, account types, transaction types and clearing records, fills the
' template's first table with the result and sets header text objects. For ranges that mix monthly
' history with the working date, it first copies matching monthly rows into a temporary table,
' which is dropped after the data is read and again in Finally. GetOwnBranchAC and GetBankAC each
' run one query and return the resulting DataTable, with DBType choosing Oracle or other syntax
' where the SQL differs.
Option Strict Off
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Security.Cryptography
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Math
Imports System.Web.HttpUtility


Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns the filled report, or Nothing with blnData False when the query finds no rows;
    ''' blnData is set True only when a report is returned. When GetReport returns False no branch
    ''' runs, so the function returns Nothing and leaves blnData as the caller passed it.
    ''' FserviceType and TServiceType bound tu.servicetype inclusively through BETWEEN, so passing
    ''' the same value twice selects one service type.
    ''' </summary>
    Public Function GetGEBReport(ByRef blnData As Boolean, ByVal FserviceType As Short, ByVal TServiceType As Short, ByVal Stdate As Date, ByVal EnDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        ' **********************************************************************************
        ' Procedure Name    : GetGEBReport
        ' Purpose           : Get the Details of  GEB Report By Service Type Wise
        ' Relation Form     : Reports
        ' Created On        : 14/07/2010
        Dim RptoDs As New DataTable
        Dim strSql As String
        Dim intCaseNo As Integer
        Dim strCreateTable As String
        Dim strCreateSql As String
        Dim strTempTableName As String
        ' Holds the loaded template; its m_Report is the object that is filled and returned, and
        ' the reference is cleared in Finally.
        Dim m_ClsOraCallReport As New clsCallReport


        Try
            If m_ClsOraCallReport.GetReport(9163, Enums.EnumClass.RptFileTypeEnum.Crp, True) = True Then
                ' Example with working date 15/03: 15/03 to 15/03 reads DailyTransactions (case
                ' 1); 02/02 to 20/02 reads the February month table (case 1); 01/03 to 15/03 or
                ' 15/03 to 20/03 uses case 2, combining monthly rows with DailyTransactions; 01/01
                ' to 10/03 reads MonthlyTransactions alone (case 1).
                If Stdate = mworkingdate And EnDate = mworkingdate Then
                    strTempTableName = "DailyTransactions"
                    intCaseNo = 1
                Else
                    ' A range inside one month and year that avoids the working date reads the
                    ' per-month table returned by GetTrnMonthTableName.
                    If Month(Stdate) = Month(EnDate) And Year(Stdate) = Year(EnDate) And Stdate <> mworkingdate And EnDate <> mworkingdate Then
                        ' The month table is chosen from Stdate alone, which is enough because
                        ' this branch requires both dates to share month and year.
                        strTempTableName = GetTrnMonthTableName(Stdate, True)
                        intCaseNo = 1
                    Else
                        ' Because both dates equal to the working date were handled first, exactly
                        ' one of these three tests applies, so intCaseNo is always set before the
                        ' queries below.
                        If Stdate <> mworkingdate And EnDate = mworkingdate Then
                            strTempTableName = "MonthlyTransactions"
                            intCaseNo = 2
                        End If
                        If Stdate = mworkingdate And EnDate <> mworkingdate Then
                            strTempTableName = "MonthlyTransactions"
                            intCaseNo = 2
                        End If
                        If Stdate <> mworkingdate And EnDate <> mworkingdate Then
                            strTempTableName = "MonthlyTransactions"
                            intCaseNo = 1
                        End If
                    End If
                End If

                '23-07-2011 added to join accounteType
                If intCaseNo = 1 Then
                    ' Case 1 unions two selects over the one chosen table, with crdr limited to 2,
                    ' 3, 5 and 6. This first select inner-joins ClearingTransactions and keeps
                    ' only clearing rows whose status, null read as 0, equals 2 and whose
                    ' UtilServiceType matches the utility service type.
                    strSql = "select a.trnDate,am.branchcode,am.acno as acn,p.basetype, " _
                   & " am.actype as atype,p.alphacode as alpha, am.name, t.name as tname," _
                   & "a.tokenid,a.scrollid, a.auto as autono,a.vouchernumber,a.particulars," _
                   & "a.chequenumber,a.chequedate,tu.refno, (select alphacode from users" _
                   & " where code = a.operator) as optr,  (select alphacode from users" _
                   & " where code = a.supervisor) as super,a.Amount as amount," _
                   & "a.entrynode  as node,p.basetype as base,a.depositnumber as Depno,a.crdr,a.CurrencyCode ,UST.Descr as Servicetype " _
                   & "  ,clgtrn.clgtype,clgtrn.type as clgtrntype,a.Type as DailyType " _
                   & " from " & strTempTableName & " a, accounts am,accounttype p,transactiontype t " _
                   & " ,trnutility TU,UtilServiceType UST,ClearingTransactions clgtrn " _
                   & " where (am.actype = p.code And UPPER(p.currencyCode) = " _
                   & "UPPER(am.currencycode)And Tu.BranchCode = a.BranchCode )  and " _
                   & " am.acno = tu.acno and t.code = a.type  AND " _
                   & GetIsNullForSQL() & "(A.Status,0)=0  and am.branchcode = " & mbranchcode _
                   & "   and tu.Auto=a.auto " _
                   & " and tu.TrnDate=a.TrnDate  and tu.servicetype between " & FserviceType _
                   & " and " & TServiceType & "  and Tu.ServiceType=ust.Code  and " _
                   & GetIsNullForSQL() & "(clgtrn.status,0)=2  and A.ChequeNumber=clgtrn.chequeNumber " _
                   & " and a.crdr=clgtrn.crdr and tu.acno=clgtrn.acno and a.crdr in(2,3,5,6) " _
                   & " and clgtrn.UtilServiceType=tu.ServiceType  and a.Trndate between  '" & GetDateStringForSQL(Stdate, False) _
                   & "' and '" & GetDateStringForSQL(EnDate, False) & "'  "

                    ' This select left-joins ClearingTransactions on cheque number, crdr and
                    ' account only, without the status or service-type tests, so utility
                    ' transactions with no clearing record still appear with null clearing
                    ' columns. UNION without ALL drops rows that come out identical from both
                    ' selects.
                    strSql = strSql & " Union select a.trnDate,am.branchcode,am.acno as acn,p.basetype, " _
                   & " am.actype as atype,p.alphacode  as alpha, am.name, t.name as tname," _
                   & "a.tokenid,a.scrollid, a.auto as autono,a.vouchernumber,  " _
                   & " a.particulars,a.chequenumber,a.chequedate,tu.refno, (select alphacode from users " _
                   & " where code = a.operator) as optr,  (select alphacode from users where code = a.supervisor) " _
                   & " as super,a.Amount as amount,a.entrynode  as node,p.basetype as base,a.depositnumber  " _
                   & " as Depno,a.crdr,a.CurrencyCode ,UST.Descr as Servicetype " _
                   & " ,clgtrn.clgtype,clgtrn.type as   clgtrntype,a.Type as DailyType  " _
                   & " from " & strTempTableName & " a left outer join ClearingTransactions clgtrn on " _
                   & " A.ChequeNumber=clgtrn.chequeNumber  " _
                   & " and a.crdr=clgtrn.crdr and A.acno=clgtrn.acno  , trnutility TU " _
                   & " ,accounts am,accounttype p, " _
                   & " transactiontype t  ,UtilServiceType UST                     " _
                   & "  where  (am.actype = p.code And UPPER(p.currencyCode) = " _
                   & "UPPER(am.currencycode) )  and                      " _
                   & "  am.acno = tu.acno And t.code = a.type  AND " & GetIsNullForSQL() & "(A.Status,0)= 0 " _
                   & "  and am.branchcode = " & mbranchcode & "  and tu.Auto=a.auto And Tu.BranchCode = a.BranchCode  " _
                   & " and tu.TrnDate=a.TrnDate and tu.servicetype between " _
                   & FserviceType & " and " & TServiceType & "  " _
                   & " and a.crdr in(2,3,5,6) and Tu.ServiceType=ust.Code  " _
                   & " and a.trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) _
                   & "' "

                End If


                If intCaseNo = 2 Then
                    ' Case 2 first copies the period's monthly rows into a temporary table: status
                    ' 0 (null read as 0), account present in utilitymaster, crdr 3 or 6 only. The
                    ' selects that read this table therefore omit the status test.
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        ' Example: at 2:35:07 PM, with Rnd giving 0.4567 and terminal 12, "hh"
                        ' yields the 12-hour "023507" and Int(456.7) gives 456, so the name is
                        ' MonthTemp02350745612. The random part ranges from 0 to 999.
                        strCreateTable = "MonthTemp" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                        strCreateSql = "Create Table " & strCreateTable & " AS " _
                        & "select a.trnDate,a.branchcode,a.acno,a.actype,a.tokenid,a.scrollid," _
                        & "a.operator,a.supervisor, " _
                        & " a.auto,a.vouchernumber,a.particulars,a.chequenumber,a.chequedate,a.Amount,a.entrynode " _
                        & ",a.depositnumber , " _
                        & " a.crdr,a.CurrencyCode ,a.Type  from monthlytransactions a where " _
                        & GetIsNullForSQL() & "(A.Status,0)=0" _
                        & " and a.Acno in (Select Acno from utilitymaster) and a.crdr in(3,6) and a.Trndate between  '" _
                        & GetDateStringForSQL(Stdate, False) _
                        & "' and '" & GetDateStringForSQL(EnDate, False) & "'  "
                    Else
                        ' The leading # makes SELECT INTO create a SQL Server local temporary
                        ' table, which is visible only to the session that created it.
                        strCreateTable = "#MonthTemp" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                        strCreateSql = "select a.trnDate,a.branchcode,a.acno,a.actype,a.tokenid,a.scrollid," _
                        & "a.operator,a.supervisor, " _
                        & " a.auto,a.vouchernumber,a.particulars,a.chequenumber,a.chequedate,a.Amount,a.entrynode " _
                        & ",a.depositnumber , " _
                        & " a.crdr,a.CurrencyCode ,a.Type  into " _
                        & strCreateTable & " from monthlytransactions a where " _
                        & GetIsNullForSQL() & "(A.Status,0)=0" _
                        & " and a.Acno  in (Select Acno from utilitymaster) and a.crdr in(3,6) and a.Trndate between  '" _
                        & GetDateStringForSQL(Stdate, False) _
                        & "' and '" & GetDateStringForSQL(EnDate, False) & "'  "
                    End If


                    ' The table must exist before strSql below refers to it, so this statement
                    ' runs before the report query is opened.
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        ExecuteQuery(strCreateSql, True, 180)
                    Else
                        ExecuteQuery(strCreateSql, False, 180)
                    End If
                    '23-07-2011 added to join accounteType
                    strSql = "select a.trnDate,am.branchcode,am.acno as acn,p.basetype, " _
                   & " am.actype as atype,p.alphacode as alpha, am.name, t.name as tname," _
                   & "a.tokenid,a.scrollid, a.auto as autono,a.vouchernumber,a.particulars," _
                   & "a.chequenumber,a.chequedate,tu.refno, (select alphacode from users" _
                   & " where code = a.operator) as optr,  (select alphacode from users" _
                   & " where code = a.supervisor) as super,a.Amount as amount," _
                   & "a.entrynode  as node,p.basetype as base,a.depositnumber as Depno,a.crdr,a.CurrencyCode ,UST.Descr as Servicetype " _
                   & " ,clgtrn.clgtype,clgtrn.type as clgtrntype,a.Type as DailyType " _
                   & " from " & strCreateTable & " a, accounts am,accounttype p,transactiontype t " _
                   & " ,trnutility TU,UtilServiceType UST ,ClearingTransactions clgtrn " _
                   & " where (am.actype = p.code And UPPER(p.currencyCode) = " _
                   & "UPPER(am.currencycode))  and " _
                   & " am.acno = tu.acno and t.code = a.type And Tu.BranchCode = a.BranchCode " _
                   & " and am.branchcode = " & mbranchcode _
                   & "   and tu.Auto=a.auto " _
                   & " and tu.TrnDate=a.TrnDate " _
                   & " and tu.servicetype between " & FserviceType & " and " & TServiceType _
                   & "  and Tu.ServiceType=ust.Code  and " & GetIsNullForSQL() & "(clgtrn.status,0)=2  and A.ChequeNumber=clgtrn.chequeNumber" _
                   & "  and a.crdr=clgtrn.crdr and tu.acno=clgtrn.acno and a.crdr in(3,6) " _
                   & "  and clgtrn.UtilServiceType=tu.ServiceType " _
                   & " and a.Trndate between " _
                   & " '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  "

                    ' Second of four unioned selects: DailyTransactions rows with crdr 3 or 6,
                    ' matched to status-2 clearing records as the first select does for the copied
                    ' monthly rows; this one also requires a.actype to equal the account type
                    ' code.
                    strSql = strSql & " Union  select a.trnDate,am.branchcode,am.acno as acn,p.basetype, " _
                   & " am.actype as atype,p.alphacode as alpha, am.name, t.name as tname," _
                   & "a.tokenid,a.scrollid, a.auto as autono,a.vouchernumber,a.particulars," _
                   & "a.chequenumber,a.chequedate,tu.refno, (select alphacode from users" _
                   & " where code = a.operator) as optr,  (select alphacode from users" _
                   & " where code = a.supervisor) as super,a.Amount as amount," _
                   & "a.entrynode  as node,p.basetype as base,a.depositnumber as Depno,a.crdr,a.CurrencyCode ,UST.Descr as Servicetype " _
                   & " ,clgtrn.clgtype,clgtrn.type as clgtrntype,a.Type as DailyType " _
                   & " from DailyTransactions a, accounts am,accounttype p,transactiontype t " _
                   & " ,trnutility TU ,UtilServiceType UST,ClearingTransactions clgtrn  " _
                   & " where" _
                   & "(am.actype = p.code And UPPER(p.currencyCode) = " _
                   & "UPPER(am.currencycode)" _
                   & " And a.actype = p.code)  and " _
                   & " am.acno = tu.acno and t.code = a.type And Tu.BranchCode = a.BranchCode" _
                   & "  AND " & GetIsNullForSQL() & "(A.Status,0)=0 " _
                   & " and am.branchcode = " & mbranchcode & "  " _
                   & " and tu.Auto=a.auto " _
                   & " and tu.TrnDate=a.TrnDate " _
                   & " and tu.servicetype between " & FserviceType & " and " & TServiceType _
                   & " and Tu.ServiceType=ust.Code  and " & GetIsNullForSQL() & "(clgtrn.status,0)=2  and A.ChequeNumber=clgtrn.chequeNumber" _
                   & " and a.crdr in(3,6)  " _
                   & " and a.crdr=clgtrn.crdr " _
                   & " and clgtrn.UtilServiceType=tu.ServiceType and Tu.acno=clgtrn.acno " _
                   & " and a.Trndate between " _
                   & " '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  "


                    ' Third select: copied monthly rows left-joined to clearing records, so
                    ' unmatched transactions still appear; here the account master is joined on
                    ' a.acno rather than tu.acno.
                    strSql = strSql & " Union select a.trnDate,am.branchcode,am.acno as acn,p.basetype, " _
                   & " am.actype as atype,p.alphacode  as alpha, am.name, t.name as tname," _
                   & "a.tokenid,a.scrollid, a.auto as autono,a.vouchernumber,  " _
                   & " a.particulars,a.chequenumber,a.chequedate,tu.refno, (select alphacode from users " _
                   & " where code = a.operator) as optr,  (select alphacode from users where code = a.supervisor) " _
                   & " as super,a.Amount as amount,a.entrynode  as node,p.basetype as base,a.depositnumber  " _
                   & " as Depno,a.crdr,a.CurrencyCode ,UST.Descr as Servicetype " _
                   & " ,clgtrn.clgtype,clgtrn.type as   clgtrntype,a.Type as DailyType  " _
                   & " from " & strCreateTable & " a left outer join ClearingTransactions clgtrn on " _
                   & " A.ChequeNumber=clgtrn.chequeNumber  " _
                   & " and a.crdr=clgtrn.crdr and A.acno=clgtrn.acno  , trnutility TU  " _
                   & " ,accounts am,accounttype p, " _
                   & " transactiontype t  ,UtilServiceType UST                      " _
                   & " where  " _
                   & "(am.actype = p.code And UPPER(p.currencyCode) = " _
                   & "UPPER(am.currencycode)" _
                   & " And a.actype = p.code)  and                      " _
                   & "  am.acno = a.acno And t.code = a.type And Tu.BranchCode = a.BranchCode " _
                   & " and am.branchcode = " & mbranchcode & " " _
                   & " and tu.Auto=a.auto  And Tu.BranchCode = a.BranchCode " _
                   & " and tu.TrnDate=a.TrnDate" _
                    & " and tu.servicetype between " & FserviceType & " and " & TServiceType _
                   & "  " _
                   & " and a.crdr in(3,6) and Tu.ServiceType=ust.Code  " _
                   & " and a.trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) _
                   & "' "

                    ' Fourth select: the same left-joined form over DailyTransactions, with the
                    ' status test applied because these rows were not pre-filtered.
                    strSql = strSql & " Union select a.trnDate,am.branchcode,am.acno as acn,p.basetype, " _
                   & " am.actype as atype,p.alphacode  as alpha, am.name, t.name as tname," _
                   & "a.tokenid,a.scrollid, a.auto as autono,a.vouchernumber,  " _
                   & " a.particulars,a.chequenumber,a.chequedate,tu.refno, (select alphacode from users " _
                   & " where code = a.operator) as optr,  (select alphacode from users where code = a.supervisor) " _
                   & " as super,a.Amount as amount,a.entrynode  as node,p.basetype as base,a.depositnumber  " _
                   & " as Depno,a.crdr,a.CurrencyCode ,UST.Descr as Servicetype " _
                   & " ,clgtrn.clgtype,clgtrn.type as   clgtrntype,a.Type as DailyType  " _
                   & " from DailyTransactions a left outer join ClearingTransactions clgtrn on " _
                   & " A.ChequeNumber=clgtrn.chequeNumber  " _
                   & " and a.crdr=clgtrn.crdr and A.acno=clgtrn.acno  , trnutility TU " _
                   & " ,accounts am,accounttype p, " _
                   & " transactiontype t  ,UtilServiceType UST                     " _
                   & "  where  (am.actype = p.code And UPPER(p.currencyCode) = " _
                   & "UPPER(am.currencycode)" _
                   & " And a.actype = p.code)  and                      " _
                   & "  am.acno = tu.acno And t.code = a.type  AND " & GetIsNullForSQL() & "(A.Status,0)= 0  " _
                   & " and am.branchcode = " & mbranchcode & " " _
                   & " and tu.Auto=a.auto And Tu.BranchCode = a.BranchCode  " _
                   & " and tu.TrnDate=a.TrnDate" _
                    & " and tu.servicetype between " & FserviceType & " and " & TServiceType _
                   & "  " _
                   & " and a.crdr in(3,6) and Tu.ServiceType=ust.Code  " _
                   & " and a.trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) _
                   & "' "


                End If

                AddToLog("GetGEBReport", strSql)
                RptoDs = OpenDataTable(strSql, "", True)
                ' The temporary table is dropped as soon as its rows are held in RptoDs, since
                ' nothing after this point reads it.
                If intCaseNo = 2 Then
                    If strCreateTable <> "" Then DropTableExist(strCreateTable, True)
                End If


                ' An empty result leaves the template unfilled and returns Nothing; Finally still
                ' runs and clears the report reference.
                If RptoDs.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If
                ' Binds the result to the template's first database table, so the column aliases
                ' in the select (acn, alpha, tname, optr, super and the rest) must match the
                ' fields that table expects.
                m_ClsOraCallReport.m_Report.Database.Tables.Item(0).SetDataSource(RptoDs)

                Dim objTextObj As TextObject
                ' Text objects are looked up by name in the first section of area 1. Renaming one
                ' in the template raises an error here, which is rethrown through LANVOVEXError.
                objTextObj = m_ClsOraCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbk")
                objTextObj.Text = gStrRepHeader
                objTextObj = m_ClsOraCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuser")
                ' Example: user ABC at terminal 12 prints "User ID : ABC/12".
                objTextObj.Text = "User ID : " & userid & "/" & terminalid
                objTextObj = m_ClsOraCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text24")
                ' Date and time here come from the machine clock, while the title below uses the
                ' working date, so the two can differ.
                objTextObj.Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                objTextObj = m_ClsOraCallReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle")
                ' The title shows only the working date, not the requested Stdate to EnDate range.
                objTextObj.Text = " GEB Report Taken As on " & mworkingdate.ToString("dd/MM/yyyy")
                blnData = True
                Return m_ClsOraCallReport.m_Report
            End If


        Catch ex As Exception
            ' Errors from building the SQL, the database or the report are all rethrown through
            ' LANVOVEXError tagged with this method's name, and Finally still runs as the
            ' exception leaves.
            Throw LANVOVEXError(ex, "GetGEBReport", g_modName, True)
        Finally
            ' Covers failures after the temporary table was created. In case 1 strCreateTable is
            ' never assigned, and VB compares Nothing as equal to "", so no drop is attempted.
            If strCreateTable <> "" Then DropTableExist(strCreateTable, True)
            m_ClsOraCallReport = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Lists accounts tied to GLPL heads of account nature 5 that have Authorised 0, a status other
    ''' than 9 (null read as 0) and ProcessOver 1, each with its PAN cash limit.
    ''' </summary>
    Public Function GetOwnBranchAC() As DataTable
        '*************************************************************************************************
        'Procedure Name	    : Getownbranchac
        'Purpose	        : Get the ac no,name of accounts in own bank
        'Return		        : Datatable
        'Created	        : 17/10/08
        'Modified           :14/10/09 pan for cash limit
        '*************************************************************************************************

        Try
            ' The join to RemitParameters r only requires at least one parameter row for the GL
            ' head; it can multiply rows, which DISTINCT collapses. PANLimit comes from the Type 1
            ' row's PANForCashAmount, null read as 0; if that scalar subquery finds no row the
            ' limit is null, and more than one Type 1 row makes the query fail.
            Dim strSql As String = "Select Distinct A.Acno,A.Name, Case When G.AccountNature=5 Then" _
            & "(Select " & GetIsNullForSQL() & "(PANForCashAmount,0)" _
            & " From RemitParameters Where AccountCode=G.Acno And Type=1) Else 0 End as PANLimit" _
            & ",A.CurrencyCode" _
            & " From Accounts A,GLPL G,RemitParameters r Where G.AccountNature=5" _
            & " And A.Acno=G.Acno And A.Authorised=0 And " _
            & GetIsNullForSQL() & "(A.Status,0)<>9 And A.ProcessOver=1 and r.AccountCode =g.Acno " _
            & " Order By A.Acno"
            Return OpenDataTable(strSql, "Accounts", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOwnBranchAC", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns one row per ConstituentBank record, ordered by Acno, holding a combined display Name
    ''' and the Acno.
    ''' </summary>
    Public Function GetBankAC() As DataTable
        '*************************************************************************************************
        'Procedure Name	    : GetBankAC
        'Purpose	        : Get the ac no of Constituent Bank
        'Return		        : Datatable
        'Created	        : 14/10/2009
        '*************************************************************************************************
        Try
            Dim strSql As String
            ' Oracle joins strings with || and the other database with +; both casts turn BankCode
            ' and acno into text first. Example: bank name X, code 7 and account 1001 give "X-7  -
            ' 1001".
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strSql = "Select Name || '-' || cast(BankCode as varchar(10)) || '  -  ' || Cast(acno as varchar(15)) as Name,Acno  From ConstituentBank order by Acno "
            Else
                strSql = "Select Name + '-' + cast(BankCode as varchar(10)) + '  -  ' + Cast(acno as varchar(15)) as Name,Acno  From ConstituentBank order by Acno "
            End If
            Return OpenDataTable(strSql, "ConstituentBank", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBankAC", g_modName, True)
        End Try

    End Function
End Class
