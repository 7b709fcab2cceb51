' Builds Crystal Reports documents for a bank branch: accounts opened in a period with a
' transaction amount, customers grouped by risk category, and the change history of customer risk
' categories and of risk category parameters. Each public method loads a layout through
' clsCallReport.GetReport, builds SQL by string concatenation (often staging rows in temporary
' tables first), reads the result with OpenDataTable and binds it to the report's first table
' before filling header texts. Callers read the ByRef Boolean to learn whether rows were found;
' every early exit leaves the function's return value as Nothing. Risk category lists from callers
' pass through SanitizeNumberList before they are placed inside IN clauses.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Text

Partial Public Class clsReport4
    Inherits clsCommon


#Region "Declaration"
#End Region

    ''' <summary>
    ''' Lists accounts opened between FromDate and ToDate with one transaction amount each. It
    ''' stages the accounts in one temporary table, copies their transactions into a second, then
    ''' reads each account with an amount looked up from the second table. blnData is True only when
    ''' a report with rows is returned.
    ''' </summary>
    Public Function GetAcOpenedWithFirstTransactionAmount(ByRef blnData As Boolean, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchCode As Int16, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim SQL, trnTable As String
        Dim dtr As DataTable
        Dim AccountOpenTable As String = ""
        Dim trnamounttabele As String = ""

        dtr = New DataTable
        trnTable = ""


        Dim objCallReports As New clsCallReport
        Try
            ' The layout must load first; if report 13668 cannot be loaded, no SQL runs and the
            ' method returns Nothing with blnData False.
            If objCallReports.GetReport(13668, RptFileTypeEnum.Crystal, True) Then

                Select Case Me.DBType

                    Case DataBaseTypeEnum.Oracle
                        ' The name joins the prefix, the terminal id and the millisecond times
                        ' 1000. For example, terminal 5 at millisecond 237 gives
                        ' "tmpAcOpened5237000". Any existing table with that name is dropped
                        ' before the create.
                        AccountOpenTable = "tmpAcOpened" & terminalid & DateTime.Now.Millisecond * 1000
                        DropTableExist(AccountOpenTable, True)
                        ' Stages accounts opened in the date range with authorised = 0 at the
                        ' given branch. The inner join to users drops any account whose operator
                        ' has no users row.
                        SQL = " create table " & AccountOpenTable & " as select a.acno,a.basetype,a.name,a.openingdate ,a.operator,op.alphacode useralpha " _
                              & " from accounts  a inner join users op on a.operator = op.code where a.openingdate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' and a.authorised=0 and a.branchcode=" & mbranchCode

                        ExecuteQuery(SQL, True, 180)

                        trnamounttabele = "tmpTransaction" & terminalid & DateTime.Now.Millisecond * 1000
                        DropTableExist(trnamounttabele, True)


                        SQL = " create table " & trnamounttabele & " as  "
                        ' Chooses where transactions are read from. If the range is exactly the
                        ' working date, only Dailytransactions is used. If both dates fall in one
                        ' month and ToDate is not the working date, that month's table from
                        ' GetTrnMonthTableName is used. Any other range not ending on the working
                        ' date uses monthlytrnview. A range ending on the working date but
                        ' starting earlier unions the daily table with the view.
                        If FromDate = mworkingdate And ToDate = FromDate Then
                            trnTable = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from Dailytransactions)"
                        ElseIf FromDate.Month = ToDate.Month And FromDate.Year = ToDate.Year And ToDate <> mworkingdate Then
                            trnTable = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from " & GetTrnMonthTableName(FromDate, True) & " where trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "')"
                        ElseIf FromDate <> ToDate And ToDate <> mworkingdate Then
                            trnTable = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from monthlytrnview where trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "')"
                        Else
                            ' UNION rather than UNION ALL, so identical rows found in both sources
                            ' appear once.
                            trnTable = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from Dailytransactions union "
                            trnTable = trnTable & "select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from monthlytrnview where trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "')"
                        End If

                        ' The join to the staged accounts keeps only transactions of accounts
                        ' opened in the range.
                        SQL = SQL & " select d.* from " & trnTable & " d inner join " & AccountOpenTable & " a on d.acno = a.acno "

                        ExecuteQuery(SQL, True, 180)
                        ' rownum < 2 takes a single matching row, and the subquery has no ORDER
                        ' BY. nvl turns an account with no staged transaction into an amount of 0.
                        SQL = " select a.*,nvl((select amount from " & trnamounttabele & " where acno= a.acno and rownum < 2),0) FirstTrnamount from " & AccountOpenTable & " a order by acno "
                    Case DataBaseTypeEnum.SQLSERVER

                        ' A leading # makes this a SQL Server local temporary table, which the
                        ' server removes when the session ends. Only the Oracle branch drops its
                        ' tables after reading.
                        AccountOpenTable = "#tmpAcOpened" & terminalid & DateTime.Now.Millisecond * 1000
                        DropTableExist(AccountOpenTable, False)

                        ' SELECT ... INTO creates the staging table from the query. It picks the
                        ' same rows and columns as the Oracle branch.
                        SQL = " select a.acno,a.basetype,a.name,a.openingdate ,a.operator,op.alphacode useralpha into " & AccountOpenTable & " from accounts  a inner join users op on a.operator = op.code where a.openingdate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' and a.authorised=0 and a.branchcode=" & mbranchCode

                        ExecuteQuery(SQL, False, 180)

                        trnamounttabele = "#tmpTransaction" & terminalid & DateTime.Now.Millisecond * 1000
                        DropTableExist(trnamounttabele, False)
                        If FromDate = mworkingdate And ToDate = FromDate Then
                            trnTable = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from Dailytransactions)"
                        ElseIf FromDate.Month = ToDate.Month And FromDate.Year = ToDate.Year And ToDate <> mworkingdate Then
                            trnTable = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from " & GetTrnMonthTableName(FromDate, True) & " where trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "')"
                        ElseIf FromDate <> ToDate And ToDate <> mworkingdate Then
                            trnTable = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from monthlytrnview where trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "')"
                        Else
                            trnTable = "(select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from Dailytransactions union "
                            trnTable = trnTable & "select auto,TrnDate,BranchCode,Status,Authorised,Acno,CrDr,Amount from monthlytrnview where trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "')"
                        End If
                        SQL = " select d.* into " & trnamounttabele & " from " & trnTable & " d inner join " & AccountOpenTable & " a on d.acno = a.acno "

                        ExecuteQuery(SQL, False, 180)
                        ' top 1 plays the role of rownum < 2 here, and isnull the role of nvl, so
                        ' an account without a transaction shows 0.
                        SQL = " select a.*,isnull((select top 1 amount from " & trnamounttabele & " where acno= a.acno),0) FirstTrnamount from " & AccountOpenTable & " a  order by acno "
                    ' Any other database type gets no report: blnData is False and Nothing is
                    ' returned.
                    Case Else
                        blnData = False
                        Exit Function
                End Select

            Else
                blnData = False
                Exit Function
            End If

            AddToLog("GetAcOpenedWithFirstTransactionAmount", SQL)

            ' Runs whichever final select the database branch left in SQL.
            dtr = OpenDataTable(SQL, "", True)

            ' The Oracle staging tables are dropped right after the read. This happens before the
            ' empty-result check, so they are dropped whether or not rows were found.
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                DropTableExist(AccountOpenTable, True)
                DropTableExist(trnamounttabele, True)
            End If

            If dtr.Rows.Count = 0 Then
                blnData = False
                Exit Function
            End If

            ' Binds the DataTable to the layout's first table. The selected columns must match the
            ' fields that layout expects.
            objCallReports.m_Report.Database.Tables(0).SetDataSource(dtr)
            Try
                ' Failures while setting header texts, such as a missing named object in the
                ' layout, are caught and ignored. The report is still returned with its default
                ' texts.
                CType(objCallReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                CType(objCallReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitile"), TextObject).Text = "Account opened with First Transanction Amount For Branch : " & mbranchCode & " , Date : " & FromDate.ToString("dd/MM/yyyy") & " To " & ToDate.ToString("dd/MM/yyyy")
                CType(objCallReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            Catch ex As Exception

            End Try

            blnData = True
            GetAcOpenedWithFirstTransactionAmount = objCallReports.m_Report

        Catch ex As Exception
            ' Any other failure is passed to LANVOVEXError with the method name and g_modName, and
            ' whatever it returns is thrown.
            Throw LANVOVEXError(ex, "GetAcOpenedWithFirstTransactionAmount", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' reportOption 1 gives a detail list of customers (report 13669), and option 2 a count and
    ''' percentage per risk category (report 13674). Both filter by the selected categories, the
    ''' customer number range, the branch range and status not equal to 9.
    ''' </summary>
    Public Function GetCustomerRiskCategoryWiseReport(ByRef blndata As Boolean, ByVal reportOption As Int16, ByVal sRiskSelection As String, ByVal fromBranchCode As Integer, ByVal toBranchCode As Integer, ByVal mlngStCustNo As Integer, ByVal mlngEnCustNo As Integer, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal Userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim objcallreport As New clsCallReport
        Dim reportNo As Integer = 0
        Dim reportHead As String = ""
        Dim sqlCmd As New System.Text.StringBuilder
        Dim dtReport As DataTable
        Try
            Select Case reportOption
                Case 1
                    reportNo = 13669
                    reportHead = "Customer Risk Category Report (Detail)"
                    ' Labels categories 1, 2 and 3 as low, medium and high risk. Any other value
                    ' gets a null label. For constitution and occupation, the EN-GB description is
                    ' used where one exists, otherwise the EN-US one. The left outer joins keep
                    ' customers whose code has no description.
                    sqlCmd.Append(" select c.code,c.name,c.pan,c.occupation,occupation.descr occupationdesc,c.constitution,constitution.descr constitutiondescr,c.resaddress1,c.resaddress2,c.resaddress3,c.rescity,c.respin, " & _
                                    " c.riskcategory,case c.riskcategory when 1 then 'Low Level Risk' when 2 then 'Medium Level Risk' when 3 then 'High Level Risk' end riskcategoryDescr " & _
                                    " from customer c " & _
                                    " left outer join (SELECT a.Code as Code," & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr FROM constitution a " & _
                                    " LEFT OUTER JOIN constitution b ON a.Code=b.Code AND UPPER(b.LangID)='EN-GB' WHERE UPPER(a.LangID)='EN-US') constitution on c.constitution = constitution.code " & _
                                    " left outer join (SELECT a.Code as Code," & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr FROM occupation a  " & _
                                    " LEFT OUTER JOIN occupation b ON a.Code=b.Code AND UPPER(b.LangID)='EN-GB' WHERE UPPER(a.LangID)='EN-US') occupation on c.occupation = occupation.code " & _
                                    " where isnull(c.status,0) <> 9 and c.riskcategory in ( " & SanitizeNumberList(sRiskSelection) & ") and c.code between " & mlngStCustNo & " and " & mlngEnCustNo)
                    ' Both range filters are inclusive BETWEEN bounds, so equal start and end
                    ' values select a single customer or branch.
                    sqlCmd.Append(" and c.branchcode between " & fromBranchCode & " and " & toBranchCode)

                    sqlCmd.Append(" order by c.riskcategory,c.code ")


                Case 2
                    reportHead = "Customer Risk Category Report (Summary)"
                    reportNo = 13674
                    Dim tmpRiskCategory, tmpRiskCategoryComp As String
                    ' Both names take the current millisecond times a different constant. At
                    ' millisecond 10, for example, the suffixes are 190930 and 197850.
                    tmpRiskCategory = "#tmpCustRiskCategorySumm" & Date.Now.Millisecond * 19093
                    tmpRiskCategoryComp = "#tmpcustriskcategory" & Date.Now.Millisecond * 19785


                    ' The summary table is seeded with one row per category at zero. Categories
                    ' with no customers therefore still appear, and the final select returns these
                    ' three rows.
                    sqlCmd.Append(" create table " & tmpRiskCategory & " (srNo smallint,descr nvarchar(40),totalIDs numeric(10),percentage numeric(10,2)); ")
                    sqlCmd.Append(" insert into " & tmpRiskCategory & " values(1,'Low Level Risk',0,0); ")
                    sqlCmd.Append(" insert into " & tmpRiskCategory & " values(2,'Medium Level Risk',0,0); ")
                    sqlCmd.Append(" insert into " & tmpRiskCategory & " values(3,'High Level Risk',0,0); ")
                    ' Counts matching customers per risk category into a second temporary table.
                    ' isnull(c.status,0) lets customers with a null status count as status 0.
                    sqlCmd.Append(" select count(c.code) total, c.riskcategory into " & tmpRiskCategoryComp)
                    sqlCmd.Append(" from customer c  ")
                    sqlCmd.Append(" where isnull(c.status,0) <> 9 and c.riskcategory in (" & SanitizeNumberList(sRiskSelection) & ") and c.code between " & mlngStCustNo & " and " & mlngEnCustNo)
                    sqlCmd.Append(" and c.branchcode between " & fromBranchCode & " and " & toBranchCode)

                    sqlCmd.Append(" group by c.riskcategory; ")

                    ' Copies each count onto the seeded row whose srNo equals the risk category.
                    ' Rows without a matching count keep 0.
                    sqlCmd.Append(" update a set totalIDs = b.total from " & tmpRiskCategory & " a inner join " & tmpRiskCategoryComp & " b on a.srno = b.riskcategory; ")

                    sqlCmd.Append(" declare @total as int ")
                    sqlCmd.Append(" begin ")
                    sqlCmd.Append(" select @total=sum(totalids)  from " & tmpRiskCategory & " ")
                    ' Each category's share of the grand total. For counts 6, 3 and 1, @total is
                    ' 10 and the percentages become 60, 30 and 10. When @total is 0, the update is
                    ' skipped and all percentages stay 0.
                    sqlCmd.Append(" update " & tmpRiskCategory & "  set percentage = totalids *100 /@total where @total <> 0 ")
                    sqlCmd.Append(" select * from " & tmpRiskCategory)
                    sqlCmd.Append(" end ")

                Case Else

            End Select
            ' The SQL is built before the layout is requested. It runs only if GetReport succeeds,
            ' and the whole batch for option 2 runs in one OpenDataTable call.
            If objcallreport.GetReport(reportNo, RptFileTypeEnum.Crystal, True) Then

                'get the data for Report
                dtReport = OpenDataTable(sqlCmd.ToString, "", True)
                AddToLog("GetCustomerRiskCategoryReport", sqlCmd.ToString)
                If dtReport.Rows.Count <= 0 Then
                    blndata = False
                    Exit Function

                Else
                    ' The detail and summary layouts each expect the columns of their own query.
                    objcallreport.m_Report.Database.Tables(0).SetDataSource(dtReport)
                    Try
                        CType(objcallreport.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                        CType(objcallreport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = reportHead & " For Cust No " & mlngStCustNo & " to " & mlngEnCustNo & " ,BranchCode : " & fromBranchCode & " to " & toBranchCode

                        ' This stamp uses the machine's current date, formatted with usCulture,
                        ' and the current time of day.
                        CType(objcallreport.m_Report.ReportDefinition.ReportObjects("txtSysdate"), TextObject).Text = "Date : " & DateTime.Now.ToString("dd/MMM/yyyy", usCulture) & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(objcallreport.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "UserID : " & Userid & " / " & terminalid
                    Catch ex As Exception

                    End Try
                    blndata = True
                    GetCustomerRiskCategoryWiseReport = objcallreport.m_Report

                End If

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerRiskCategoryWiseReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists authorised risk category changes recorded between fromDate and toDate for customers in
    ''' the number and branch ranges. When sRiskSelection is not blank, only changes to the listed
    ''' new values are kept.
    ''' </summary>
    Function GetCustomerRiskCategoryHistoryReport(ByRef blndata As Boolean, ByVal fromDate As Date, ByVal toDate As Date, ByVal fromBranchCode As Integer, ByVal toBranchCode As Integer, ByVal mlngStCustNo As Integer, ByVal mlngEnCustNo As Integer, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal Userid As String, ByVal terminalid As Integer, ByVal sRiskSelection As String) As ReportDocument
        Dim objcallreport As New clsCallReport
        Dim dtReport As DataTable
        Dim sqlcmd As New System.Text.StringBuilder
        ' The suffix is built from day, month, two-digit year, 12-hour hour and seconds. Minutes
        ' are not part of it.
        Dim tmpCustRiskCategory As String = "#CustomerRiskHist" & DateTime.Now.ToString("ddMMyyhhss")
        Try

            ' Copies authorised changehistory rows for the CUSTOMER table's RISKCATEGORY field
            ' into the temporary table. It uses TABLEANDFIELDNAMES to map table and field names to
            ' codes, restricted to the correction date range and to acno within the customer
            ' number range.
            sqlcmd.Append(" select h.* into " & tmpCustRiskCategory & " from changehistory h inner join TABLEANDFIELDNAMES t " & _
                     " on h.TABLECODE=t.TABLENUMBER " & _
                     " AND h.FIELDCODE=t.FIELDNUMBER and upper(t.tablename)='CUSTOMER' " & _
                     " and  upper(t.fieldname)='RISKCATEGORY' and h.Authorised=1 and h.corrdate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' " & _
                     " and h.acno between " & mlngStCustNo & " and " & mlngEnCustNo)

            ExecuteQuery(sqlcmd.ToString(), False, 180)
            ' Clearing Length reuses the same builder for the reporting query.
            sqlcmd.Length = 0
            ' Re-applies the table and field filters, joins each change to its customer through
            ' acno = code, and adds operator and supervisor codes. The left outer joins keep a
            ' change even when operator or supervisor has no users row.
            sqlcmd.Append(" select c.branchcode,c.code,c.name,h.olddesc,h.newdesc,h.corrdate,u1.alphacode operator,u2.alphacode supervisor ")
            sqlcmd.Append(" from " & tmpCustRiskCategory & " h ")
            sqlcmd.Append(" left outer join users u1 on h.operator = u1.code left outer join users u2 on  h.supervisor = u2.code  ")
            sqlcmd.Append(" ,TABLEANDFIELDNAMES t, Customer c   ")
            sqlcmd.Append(" WHERE h.TABLECODE=t.TABLENUMBER  AND h.FIELDCODE=t.FIELDNUMBER   and h.Authorised=1 and h.acno=c.code  ")
            sqlcmd.Append(" and upper(t.tablename)='CUSTOMER' ")
            sqlcmd.Append(" and  upper(t.fieldname)='RISKCATEGORY' ")
            sqlcmd.Append(" and isnull(c.status,0) <> 9 and c.code between " & mlngStCustNo & " and " & mlngEnCustNo)
            sqlcmd.Append(" and c.branchcode between " & fromBranchCode & " and " & toBranchCode)
            ' A blank selection adds no condition, so all categories are reported.
            If sRiskSelection.Trim.Length > 0 Then
                sqlcmd.Append(" and h.newvalue in (" & SanitizeNumberList(sRiskSelection) & ")")
            End If

            ' The staging query has already run before the layout is requested. If report 13677
            ' does not load, the method returns Nothing.
            If objcallreport.GetReport(13677, RptFileTypeEnum.Crystal, True) Then

                'get the data for Report
                dtReport = OpenDataTable(sqlcmd.ToString, "", True)
                AddToLog("GetCustomerRiskCategoryHistoryReport", sqlcmd.ToString)
                If dtReport.Rows.Count <= 0 Then
                    blndata = False
                    Exit Function

                Else
                    objcallreport.m_Report.Database.Tables(0).SetDataSource(dtReport)
                    Try
                        CType(objcallreport.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                        CType(objcallreport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Customer RiskCategory History Report For Cust No " & mlngStCustNo & " to " & mlngEnCustNo & " ,BranchCode : " & fromBranchCode & " to " & toBranchCode & ",From Date: " & fromDate.ToString("dd/MM/yyyy") & " to " & toDate.ToString("dd/MM/yyyy") & " As on " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(objcallreport.m_Report.ReportDefinition.ReportObjects("txtSysdate"), TextObject).Text = "Date : " & DateTime.Now.ToString("dd/MMM/yyyy", usCulture) & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(objcallreport.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "UserID : " & Userid & " / " & terminalid
                    Catch ex As Exception

                    End Try
                    blndata = True
                    GetCustomerRiskCategoryHistoryReport = objcallreport.m_Report

                End If

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerRiskCategoryHistoryReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists every changehistory row for the RISKCATEGORYPARAMETERS table in the date range, oldest
    ''' first. Each row carries the operator code and the node address of the terminal it came from.
    ''' </summary>
    Public Function GetRiskCategoryParameterHistoryReport(ByRef blnDataChk As Boolean, ByVal fromDate As Date, ByVal toDate As Date, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument
        Dim dtReport As New DataTable
        Dim objCallReports As New clsCallReport
        Dim SQL As New StringBuilder
        Dim mOption As String = ""
        Dim tmpRiskCategoryHist As String = "#RiskCategoryHist" & DateTime.Now.ToString("ddMMyyhhss")
        Try
            ' No SQL runs unless layout 13678 loads.
            If (objCallReports.GetReport(13678, RptFileTypeEnum.Crystal, True) = False) Then Exit Function

            ' Unlike the customer history, this staging query does not filter on Authorised, so
            ' both authorised and unauthorised changes are included.
            SQL.Append(" select h.* into " & tmpRiskCategoryHist & " from changehistory h inner join TABLEANDFIELDNAMES t " & _
                         " on h.TABLECODE=t.TABLENUMBER " & _
                         " AND h.FIELDCODE=t.FIELDNUMBER and upper(t.tablename)='RISKCATEGORYPARAMETERS' " & _
                         " and h.corrdate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'")

            ExecuteQuery(SQL.ToString(), False, 180)
            SQL.Length = 0
            ' The left outer joins keep changes whose operator or node has no matching users or
            ' terminals row; those columns are then null.
            SQL.Append(" select h.olddesc,h.newdesc,h.corrdate,u1.alphacode operator,t.nodeaddress ")
            SQL.Append(" from " & tmpRiskCategoryHist & " h ")
            SQL.Append(" left outer join users u1 on h.operator = u1.code ")
            SQL.Append(" left outer join terminals t on h.node = t.code order by h.corrdate ")

            AddToLog("GetSameCustomerAcOpenCloseRep", SQL.ToString)

            dtReport = OpenDataTable(SQL.ToString, "", True)
            If dtReport.Rows.Count <= 0 Then
                blnDataChk = False
                Exit Function
            End If

            objCallReports.m_Report.Database.Tables(0).SetDataSource(dtReport)
            Try

                CType(objCallReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(objCallReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = " Risk Category Parameter History Report For Date : " & fromDate.ToString("dd/MM/yyyy") & " to " & toDate.ToString("dd/MM/yyyy") & " As on  " & mWorkingDate.ToString("dd/MM/yyyy")
                ' The footer shows the working date from the caller next to the machine's current
                ' time of day.
                CType(objCallReports.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")


                CType(objCallReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId

            Catch ex As Exception

            End Try
            blnDataChk = True
            GetRiskCategoryParameterHistoryReport = objCallReports.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRiskCategoryParameterHistoryReport", g_modName, True)
        End Try
    End Function

    'Rebuilds a comma-separated list so that it holds only whole numbers
    Private Shared Function SanitizeNumberList(ByVal list As String) As String
        ' A Nothing list is returned as Nothing instead of an empty string.
        If list Is Nothing Then Return list
        Dim parts As New List(Of String)
        For Each item As String In list.Split(","c)
            Dim value As Long
            ' Spaces and single quotes around each item are removed before parsing. Items that do
            ' not parse as a Long are dropped. For example, "1, '03',x" keeps 1 and 3.
            If Long.TryParse(item.Trim().Trim("'"c), value) Then
                parts.Add(value.ToString(Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        ' Rejoins the kept numbers with plain commas, in invariant format, so "1, '03',x" becomes
        ' "1,3".
        Return String.Join(",", parts)
    End Function
End Class
