' Builds Crystal Reports documents for five reports: budget by period, signature log, clearing
' ratio, blacklisted customers and referred customers. Each function loads a template through
' clsCallReport.GetReport and fills a DataTable, either from a data-layer object or from SQL built
' here with the database-neutral helpers GetIsNullForSQL and GetDateStringForSQL. It then binds
' the table to the report's first database table and writes header text objects. The ByRef flag
' tells the caller whether rows were found, and an empty result returns Nothing. The signature log
' stages rows in a temporary table whose syntax depends on DBType and drops it in Finally.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports system.data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports Solroza.General
Imports Solroza.Banking.CBS.Enums
Imports LanvovexCKBarcode128
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text

Partial Public Class clsReport3
    Inherits clsCommon


    ''' <summary>
    ''' Loads template 10331, writes four header texts, then asks
    ''' dBudgetPraposal.GetBudgetYearlyDate for rows. The report is bound and returned only when
    ''' that table has at least one row.
    ''' </summary>
    Public Function GetBudgetPeriodicReport(ByRef blndata As Boolean, _
            ByVal mWorkingDate As Object, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, _
            ByVal ReportTitle As String, ByVal BudgetYear As Long, ByVal StartDate As Date, ByVal EndDate As Date, Optional ByVal Branchcode As Long = 0, _
            Optional ByVal BudgetGroupId As Long = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim CrReport As clsCallReport
        Dim dtRepData As System.Data.DataTable
        Dim objRepLib As dBudgetPraposal

        CrReport = New clsCallReport
        objRepLib = New dBudgetPraposal

        If CrReport.GetReport(10331, RptFileTypeEnum.Rpt, True) = True Then
            ' The header objects are looked up by name in the first section of the first area, so
            ' the template must contain text objects with these exact names.
            CType(CrReport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ReportTitle
            CType(CrReport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(CrReport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtUserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserId & " / " & CStr(TerminalId)
            ' mWorkingDate is an Object joined as it is, so its text depends on the type of the
            ' value passed in. The time comes from the local clock in 24-hour form, for example
            ' 14:05.
            CType(CrReport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate & " Time : " & TimeOfDay.ToString("HH:mm")

            ' The branch passed to the query is the optional Branchcode argument. It and
            ' BudgetGroupId go through unchanged with their default of 0, and the data layer
            ' decides what 0 selects.
            dtRepData = objRepLib.GetBudgetYearlyDate(BudgetYear, StartDate, EndDate, Branchcode, BudgetGroupId)
            ' The flag and the return value move together: True with the report, or False with
            ' Nothing.
            If dtRepData.Rows.Count > 0 Then
                CrReport.m_Report.Database.Tables(0).SetDataSource(dtRepData)
                blndata = True
                GetBudgetPeriodicReport = CrReport.m_Report
            Else
                blndata = False
                GetBudgetPeriodicReport = Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Merges three sources of signature events into one temporary table: signature photo history,
    ''' authorised account signatures and authorised customer signatures. It then reads the table
    ''' back in branch, customer, account and time order.
    ''' </summary>
    Public Function GetSignatureLogReport(ByRef blnData As Boolean, ByVal fromDate As Date,
                                        ByVal toDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short,
                                        ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim sbSQL As New StringBuilder
        Dim dtRepData As DataTable
        Dim CrReport As New clsCallReport
        ' Stays empty until a table name is chosen. Finally drops the table only when this is set,
        ' so a failure before naming skips the drop.
        Dim tempTable As String = String.Empty

        Try
            If CrReport.GetReport(13423, RptFileTypeEnum.Rpt, True) = True Then

                ' On Oracle a real table is created with CREATE TABLE AS SELECT. Otherwise the '#'
                ' prefix gives a session temporary table created by SELECT INTO. The time-based
                ' suffix of 14 digits, down to hundredths of a second, keeps concurrent runs from
                ' sharing a name.
                If DBType = DataBaseTypeEnum.Oracle Then
                    tempTable = "tmpOldSign" & Now.ToString("ddMMyyHHmmssff")
                    sbSQL.Append(" create table  " & tempTable & " as ")
                Else
                    tempTable = "#tmpOldSign" & Now.ToString("ddMMyyHHmmssff")
                End If

                ' When AcNo is null or 0, the name comes from the customer table and the customer
                ' number from the history row. Otherwise the name comes from the history row and
                ' the number from Accounts. Column order matters because the later inserts supply
                ' values by position with no column list.
                sbSQL.Append(" select O.BranchCode,o.Acno,case " & GetIsNullForSQL() & "(O.AcNo,0) when 0 then C.Name else O.Name end CustName, ")
                sbSQL.Append(" case " & GetIsNullForSQL() & "(O.AcNo,0) when 0 then O.CustNo else A.CustomerNumber end CustNo, ")
                sbSQL.Append(" EU.AlphaCode OperatorNm,AU.AlphaCode SupervisorNm,o.NodeID,o.AuthoNode, ")
                ' AutoNo is cast to Numeric(15,0) here so the created column has the type that the
                ' later inserts, which store 999999999, also cast to. A null indicator is stored
                ' as 0.
                sbSQL.Append(" O.EntryTime," & GetIsNullForSQL() & "(o.indicator,0) indicator,cast(o.AutoNo as Numeric(15,0)) as AutoNo")
                ' For SELECT INTO the INTO clause has to sit between the select list and FROM,
                ' which is why it is appended here and not at the start.
                If DBType <> DataBaseTypeEnum.Oracle Then
                    sbSQL.Append(" into " & tempTable)
                End If
                sbSQL.Append(" from oldsignphoto O left outer join customer C on O.CustNo = C.code ")
                sbSQL.Append(" left outer join Accounts A on O.Acno = A.acno ")
                sbSQL.Append(" left outer join Users EU on O.Operator = EU.Code ")
                sbSQL.Append(" left outer join Users AU on O.Supervisor = AU.Code where ")
                ' The range runs from fromDate up to, but not including, the day after toDate, so
                ' entries at any time on toDate are kept. With fromDate equal to toDate, one whole
                ' day is covered.
                sbSQL.Append(" O.Entrytime >= '" & GetDateStringForSQL(fromDate, False) & "' and O.Entrytime < '" & GetDateStringForSQL(toDate.AddDays(1), False) & "' ")

                ' For the HOBRANCHCODE branch no branch filter is added, so every branch is
                ' reported. Any other branch sees only its own rows.
                If mbranchcode <> HOBRANCHCODE Then
                    sbSQL.Append(" and O.branchcode= " & mbranchcode)
                End If
                ' This first statement creates the table. Both inserts below depend on it existing
                ' with these column types.
                ExecuteQuery(sbSQL.ToString, False, 180)
                sbSQL.Length = 0

                ' Account signatures: the inner join to Accounts drops signatures with no matching
                ' account. Only authorised rows whose status is not 9 (null counts as 0) are kept,
                ' with indicator 0 and a fixed AutoNo.
                sbSQL.Append(" insert into " & tempTable & " select s.BranchCode,s.Acno,s.Name as CustName, ")
                sbSQL.Append(" A.CustomerNumber as CustNo, ")
                sbSQL.Append(" EU.AlphaCode OperatorNm,AU.AlphaCode SupervisorNm,s.NodeID,s.AuthoNode, ")
                sbSQL.Append(" s.EntryTime as EntryTime,0 as indicator,cast(999999999 as Numeric(15,0)) as AutoNo")
                sbSQL.Append(" from Signatures s ")
                sbSQL.Append(" inner join Accounts A on s.Acno = A.acno ")
                sbSQL.Append(" left outer join Users EU on s.Operator = EU.Code ")
                sbSQL.Append(" left outer join Users AU on s.Supervisor = AU.Code where ")
                sbSQL.Append(" s.EntryTime >= '" & GetDateStringForSQL(fromDate, False) & "' and s.EntryTime < '" & GetDateStringForSQL(toDate.AddDays(1), False) & "' ")
                sbSQL.Append(" and s.Authorised=1 and " & GetIsNullForSQL() & "(s.status,0) <> 9 ")

                If mbranchcode <> HOBRANCHCODE Then
                    sbSQL.Append(" and s.branchcode= " & mbranchcode)
                End If
                ExecuteQuery(sbSQL.ToString, False, 180)
                sbSQL.Length = 0

                ' Customer-level signatures have no account, so Acno is 0 and CustNo is the
                ' customer code. Node and authoriser columns are mapped into the same positions as
                ' the other two sources.
                sbSQL.Append(" insert into " & tempTable & " select c.BranchCode,0 as Acno, C.Name as CustName, ")
                sbSQL.Append(" c.code as CustNo, ")
                sbSQL.Append(" EU.AlphaCode OperatorNm,AU.AlphaCode SupervisorNm,cs.EntryNode as NodeID,cs.AuthoNode, ")
                sbSQL.Append(" cs.EntryTime,0 as indicator,cast(999999999 as Numeric(15,0)) as AutoNo")
                sbSQL.Append(" from CustomerSignatures cs inner join customer C on cs.CustNo = C.code ")
                sbSQL.Append(" left outer join Users EU on cs.Operator = EU.Code ")
                sbSQL.Append(" left outer join Users AU on cs.Supervisor = AU.Code where ")
                sbSQL.Append(" cs.EntryTime >= '" & GetDateStringForSQL(fromDate, False) & "' and cs.EntryTime < '" & GetDateStringForSQL(toDate.AddDays(1), False) & "' ")
                sbSQL.Append(" and cs.Authorised=1 and " & GetIsNullForSQL() & "(cs.status,0) <> 9 ")

                ' The branch filter here uses the customer's branch, not a branch stored on the
                ' signature row.
                If mbranchcode <> HOBRANCHCODE Then
                    sbSQL.Append(" and c.branchcode= " & mbranchcode)
                End If
                ExecuteQuery(sbSQL.ToString, False, 180)
                sbSQL.Length = 0

                ' The sort puts each customer's rows together, ordered by account and then entry
                ' time. Account 0 rows from customer signatures sort ahead of account rows when
                ' Acno values are positive.
                sbSQL.Append("select * from " & tempTable & " Order by BranchCode,CustNo,Acno,EntryTime ")
                dtRepData = OpenDataTable(sbSQL.ToString, tempTable, False)
                AddToLog("GetSignatureLogReport", sbSQL.ToString)
                ' The table bound to the report is the one returned by this second read.
                dtRepData = OpenDataTable(sbSQL.ToString, "", True)

                ' On an empty result the function leaves early, but Finally still drops the
                ' temporary table and closes the connection.
                If dtRepData.Rows.Count = 0 Then
                    blnData = False
                    GetSignatureLogReport = Nothing
                    Exit Function
                Else
                    CrReport.m_Report.Database.Tables(0).SetDataSource(dtRepData)

                    ' The period in the title uses dd/MM/yyyy, so a range of one day shows the
                    ' same date twice.
                    CType(CrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "  Signature Log Report For Period Of " & fromDate.ToString("dd/MM/yyyy") & " to " & toDate.ToString("dd/MM/yyyy")
                    CType(CrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(CrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                End If
            Else
                blnData = False
                GetSignatureLogReport = Nothing
                Exit Function
            End If

            blnData = True
            GetSignatureLogReport = CrReport.m_Report
        Catch ex As Exception
            ' The error is wrapped with the method name and module name before it is rethrown.
            ' Finally runs first and cleans up.
            Throw LANVOVEXError(ex, "GetSignatureLogReport", g_modName, True)
        Finally
            ' Runs on success, on an empty result and on an exception. The table is dropped before
            ' the connection is closed.
            If tempTable <> String.Empty Then
                DropTableExist(tempTable, True)
            End If
            cnClose()
        End Try
    End Function

    ''' <summary>
    ''' For each branch and day, totals the inward and outward clearing amounts and cheque counts
    ''' and the matching return amounts and counts. It then derives the return percentage for each
    ''' direction.
    ''' </summary>
    Public Function GetClearingRatio(ByRef blnData As Boolean, ByVal mOpeningdate As Date, ByVal mClosingDate As Date, _
        ByVal RepTitle As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
        ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim sbSql As New Text.StringBuilder
        Dim _dts As New DataTable
        Dim CrReport As New clsCallReport
        Dim str_Dtr As String = String.Empty
        Dim branCon As String = String.Empty
        Try

            If CrReport.GetReport(13456, RptFileTypeEnum.Rpt, True) Then


                ' Picks the transaction source from where the period falls relative to the working
                ' date. A period equal to the working date uses the daily table alone. A period
                ' within one month uses that month's table, joined by union with the daily table
                ' when it ends on the working date. A period starting outside the working date's
                ' month uses MonthlyTransactions, again joined with the daily table when it ends
                ' on the working date.
                If mOpeningdate = mworkingdate And mClosingDate = mworkingdate Then
                    str_Dtr = " (select trndate,branchcode,auto,status,authorised,type,CrDr,amount from Dailytransactions)"
                ElseIf Month(mOpeningdate) = Month(mClosingDate) _
                            AndAlso Year(mOpeningdate) = Year(mClosingDate) AndAlso mClosingDate <> mworkingdate Then

                    ' str_Dtr is a bracketed derived table. It is reused below under the aliases d
                    ' and d1, so its closing bracket must stay at the end of the string.
                    str_Dtr = " (select trndate,branchcode,auto,status,authorised,type,CrDr,amount from " & _
                                GetTrnMonthTableName(mOpeningdate, True) & _
                                " where trndate between '" & GetDateStringForSQL(mOpeningdate, False) & _
                                "' and '" & GetDateStringForSQL(mClosingDate, False) & "') "

                ElseIf Month(mOpeningdate) = Month(mClosingDate) _
                          AndAlso Year(mOpeningdate) = Year(mClosingDate) AndAlso mClosingDate = mworkingdate Then

                    str_Dtr = " (select trndate,branchcode,auto,status,authorised,type,CrDr,amount from " & _
                                GetTrnMonthTableName(mOpeningdate, True) & _
                                " where trndate between '" & GetDateStringForSQL(mOpeningdate, False) & _
                                "' and '" & GetDateStringForSQL(mClosingDate, False) & "' "

                    ' UNION, not UNION ALL, so rows identical in all eight columns in both tables
                    ' appear once.
                    str_Dtr = str_Dtr & " union select trndate,branchcode,auto,status,authorised,type,CrDr,amount from Dailytransactions) "

                ElseIf (Month(mOpeningdate) <> Month(mworkingdate) OrElse Year(mOpeningdate) <> Year(mworkingdate)) AndAlso mClosingDate <> mworkingdate Then
                    str_Dtr = " (select trndate,branchcode,auto,status,authorised,type,CrDr,amount from MonthlyTransactions where trndate between '" & _
                            GetDateStringForSQL(mOpeningdate, False) & _
                            "' and '" & GetDateStringForSQL(mClosingDate, False) & "')"
                ElseIf (Month(mOpeningdate) <> Month(mworkingdate) OrElse Year(mOpeningdate) <> Year(mworkingdate)) AndAlso mClosingDate = mworkingdate Then
                    str_Dtr = " (select trndate,branchcode,auto,status,authorised,type,CrDr,amount from MonthlyTransactions where trndate between '" & _
                            GetDateStringForSQL(mOpeningdate, False) & _
                            "' and '" & GetDateStringForSQL(mClosingDate, False) & "' "
                    str_Dtr = str_Dtr & " union select trndate,branchcode,auto,status,authorised,type,CrDr,amount from Dailytransactions) "
                End If

                ' As in the other reports, the HOBRANCHCODE branch gets no branch condition and
                ' every branch is grouped.
                If mbranchcode = HOBRANCHCODE Then
                    branCon = " "
                Else
                    branCon = " and d.BranchCode = " & mbranchcode & "  "
                End If

                ' A zero clearing amount yields 100 rather than a division by zero. The 100.0
                ' forces decimal division: inward 50000 with returns 2500 gives 5.
                sbSql.Append(" select ab.*,  ")
                sbSql.Append(" case ab.InwClgAmt when 0 then 100 else (ab.InwRetClgAmt * 100.0) / ab.InwClgAmt end as InwPer,  ")
                sbSql.Append(" case ab.OutClgAmt when 0 then 100 else (ab.OutRetClgAmt * 100.0) / ab.OutClgAmt end as OutPer ")
                sbSql.Append(" from (select d.BranchCode,d.TrnDate, ")
                ' Each figure is a correlated subquery on the same branch and day as the outer
                ' row. The outer null check turns an empty subquery into 0, so the case above sees 0
                ' and not null.
                sbSql.Append(" " & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(sum(d1.amount),0) as InwClgAmt from " & str_Dtr & " d1 where d1.TrnDate=d.TrnDate  ")
                ' Inward clearing rows have type 2 and CrDr 5, with Auto above 0, Status 0 and
                ' Authorised 1. The outward figures below use the same filter with CrDr 2.
                sbSql.Append(" and d1.BranchCode=d.BranchCode and d1.Auto>0 And d1.Status=0 and d1.Authorised=1 and d1.type=2 and d1.CrDr=5),0) as InwClgAmt, ")
                sbSql.Append(" " & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(count(d1.auto),0) as InwClgChq from " & str_Dtr & " d1 where d1.TrnDate=d.TrnDate  ")
                sbSql.Append(" and d1.BranchCode=d.BranchCode and d1.Auto>0 And d1.Status=0 and d1.Authorised=1  ")
                sbSql.Append(" and d1.type=2 and d1.CrDr=5),0) as InwClgChqs, ")
                ' Return figures come from InwardReturn and OutwardReturn, not from str_Dtr. Only
                ' rows whose status is not 9 are counted, matched on branch and date.
                sbSql.Append(" " & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(sum(i.amount),0) as InwRetClgAmt from InwardReturn i where i.TrnDate = d.TrnDate  ")
                sbSql.Append(" And " & GetIsNullForSQL() & "(i.status,0)<>9 and i.BranchCode=d.BranchCode),0) as InwRetClgAmt, ")
                sbSql.Append(" " & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(count(i.Auto),0) as InwRetClgChqs from InwardReturn i where i.TrnDate = d.TrnDate  ")
                sbSql.Append(" And " & GetIsNullForSQL() & "(i.status,0)<>9 and i.BranchCode=d.BranchCode),0) as InwRetClgChq, ")
                sbSql.Append(" " & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(sum(d1.amount),0) as OutClgAmt from " & str_Dtr & " d1 where d1.TrnDate=d.TrnDate  ")
                sbSql.Append(" and d1.BranchCode=d.BranchCode and d1.Auto>0 And d1.Status=0 and d1.Authorised=1  ")
                sbSql.Append(" and d1.type=2 and d1.CrDr=2),0) as OutClgAmt, ")
                sbSql.Append(" " & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(count(d1.auto),0) as OutClgChqs from " & str_Dtr & " d1 where d1.TrnDate=d.TrnDate  ")
                sbSql.Append(" and d1.BranchCode=d.BranchCode and d1.Auto>0 And d1.Status=0 and d1.Authorised=1  ")
                sbSql.Append(" and d1.type=2 and d1.CrDr=2),0) as OutClgChqs, ")
                sbSql.Append(" " & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(sum(O.Amount),0) as OutRetClgAmt from OutwardReturn O where O.TrnDate = d.TrnDate  ")
                sbSql.Append(" And " & GetIsNullForSQL() & "(O.Status,0)<>9 and O.BranchCode=d.BranchCode),0) as OutRetClgAmt, ")
                sbSql.Append(" " & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(count(O.Auto),0) as OutRetClgChqs from OutwardReturn O where O.TrnDate = d.TrnDate  ")
                sbSql.Append(" And " & GetIsNullForSQL() & "(O.Status,0)<>9 and O.BranchCode=d.BranchCode),0) as OutRetClgChqs ")
                ' Outer rows come from the chosen source within the period. A branch and day
                ' appear only if that source has some transaction for them, so returns on a day
                ' with no transaction rows are not shown.
                sbSql.Append(" from " & str_Dtr & " d where d.TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) & "' and '" & GetDateStringForSQL(mClosingDate, False) & "' ")
                sbSql.Append(branCon)
                sbSql.Append(" Group by d.BranchCode, d.TrnDate) ab ")
                sbSql.Append(" order by ab.BranchCode,ab.TrnDate ")
                ' The query runs only when the template loaded. Otherwise _dts stays the empty
                ' table created above, and the check below returns Nothing.
                _dts = OpenDataTable(sbSql.ToString, "", True)
            End If
            If _dts.Rows.Count = 0 Then
                blnData = False
                GetClearingRatio = Nothing
                Exit Function
            End If

            With CrReport.m_Report
                CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mworkingdate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                ' The title always shows mbranchcode, including when it is HOBRANCHCODE and all
                ' branches are included.
                CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "CLEARING RATIO FOR BRANCH CODE " & mbranchcode & " AND DATE " & mOpeningdate.ToString("dd/MM/yyyy") & " - " & mClosingDate.ToString("dd/MM/yyyy")
                CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "USERID - TERMINALID ( " & userid & " " & terminalid & " )"
                ' The data source is bound after the header texts, but both are set before the
                ' report is returned.
                .Database.Tables(0).SetDataSource(_dts)
            End With
            blnData = True
            GetClearingRatio = CrReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClearingRatio", g_modName, True)
        Finally
            sbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists blacklisted customers whose BlackListedDate falls between fromDate and toDate. No
    ''' branch filter is applied, so every branch is included.
    ''' </summary>
    Public Function GetBlackListedCustReport(ByRef blnData As Boolean, ByVal fromDate As Date, ByVal toDate As Date, _
       ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) _
        As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim sbSQL As New System.Text.StringBuilder
        Dim dtRepData As DataTable
        Dim CrReport As New clsCallReport

        Try
            If CrReport.GetReport(13466, RptFileTypeEnum.Rpt, True) = True Then

                sbSQL.Append(" select FirstName,MiddleName,LastName,ResAddress1,ResAddress2,ResAddress3,ResCity,LicenceNo,PassportNumber,Pan,CustomerNumber, ")
                sbSQL.Append(" Remarks,BlackListedDate,Phone1,TazkiraNo,PassportIssueDate,PassportIssuePlace  ")
                sbSQL.Append(" from BlackListedCustomers ")
                ' Unlike the signature log, the upper bound here is toDate itself through BETWEEN,
                ' with no extra day added.
                sbSQL.Append(" where BlackListedDate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' ")

                ' The SQL text is logged before it runs, so it is recorded even if the read fails.
                AddToLog("GetBlackListedCustReport", sbSQL.ToString)
                dtRepData = OpenDataTable(sbSQL.ToString, "", True)
                If dtRepData.Rows.Count = 0 Then
                    blnData = False
                    GetBlackListedCustReport = Nothing
                    Exit Function
                Else
                    CrReport.m_Report.Database.Tables(0).SetDataSource(dtRepData)

                    ' The header objects sit in PageHeaderArea1 under the names Text14, text13 and
                    ' text16, the same layout as the signature log template.
                    CType(CrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Black Listed Customer Report For Period Of " & fromDate.ToString("dd/MM/yyyy") & " to " & toDate.ToString("dd/MM/yyyy")
                    CType(CrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(CrReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                End If

            Else
                blnData = False
                GetBlackListedCustReport = Nothing
                Exit Function
            End If

            blnData = True
            GetBlackListedCustReport = CrReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBlackListedCustReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists customers opened within the date range who have a referrer. A positive referenceBy
    ''' restricts the list to that referrer, and 0 or less accepts any non-zero ReferenceBy.
    ''' </summary>
    Public Function GetReferencePersonData(ByRef blndata As Boolean, ByVal referenceBy As Short, _
           ByVal mlngStCustOpDate As Object, ByVal mlngEnCustOpDate As Object, _
           ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer) _
           As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim objHeader As NewHeader
        Dim ds As New DataTable
        Dim CrReport As New clsCallReport
        Dim sbSQL As New Text.StringBuilder
        Dim objDyn As New dCustomer

        Dim mlngCode As Long = 0
        Dim mdtResultset As DataTable = Nothing
        Dim mdrow As DataRow = Nothing
        Dim mdtIntersetResultset As DataTable = Nothing
        Dim mdrowIntrest As DataRow = Nothing


        Try

            If CrReport.GetReport(13469, RptFileTypeEnum.Rpt, True) Then

                sbSQL.Append(" SELECT c.CODE, c.CUSTOMERTYPE,c.ShortName, c.Name, c.GuardianName, c.ResPhone1, c.BirthDate, c.OpenDate, ")
                sbSQL.Append(" c.ResAddress1, c.ResAddress2, c.ResAddress3, c.ResCity,")
                sbSQL.Append(" c.ResPin, c.CellPhone, c.AnniversaryDate, c.EmailID, c.Web, c.Designation, c.Membertype,  ")
                sbSQL.Append(" c.MemberNo, c.TotalValueOfShares, c.CustomerRemarks, c.NoofShares,c.ReferenceBy ")
                sbSQL.Append(" FROM CUSTOMER C ")
                ' The range arguments are Objects converted with CDate. A value that cannot be
                ' read as a date throws, and the outer handler wraps the error.
                sbSQL.Append(" WHERE c.opendate BETWEEN '" & GetDateStringForSQL(CDate(mlngStCustOpDate), False) & "' AND '" & GetDateStringForSQL(CDate(mlngEnCustOpDate), False) & "'")
                If mBranchCode <> HOBRANCHCODE Then
                    sbSQL.Append(" AND c.BRANCHCODE = " & mBranchCode)
                End If

                ' Customers whose status or authorised value is 9 are excluded, with nulls treated
                ' as 0.
                sbSQL.Append(" and " & GetIsNullForSQL() & "(c.Status,0) <> 9 and " & GetIsNullForSQL() & "(C.authorised,0) <>9 ")
                If referenceBy > 0 Then
                    sbSQL.Append(" and c.ReferenceBy=" & referenceBy)
                Else
                    sbSQL.Append(" and c.ReferenceBy <> 0")
                End If

                mdtResultset = OpenDataTable(sbSQL.ToString, mdtResultset, "", True)

                ' An empty result returns Nothing at once, without binding the report or writing
                ' header texts.
                If mdtResultset.Rows.Count = 0 Then
                    objDyn = Nothing
                    Exit Function
                End If

                AddToLog("GetReferencePersonData", sbSQL.ToString)
                If mdtResultset.Rows.Count > 0 Then
                    CrReport.m_Report.Database.Tables(0).SetDataSource(mdtResultset)

                    ' The bank name here comes from NewHeader, built from the application's base
                    ' folder, not from gStrRepHeader as in the other reports.
                    objHeader = New NewHeader(NewHeader.Products.Banking, System.AppDomain.CurrentDomain.BaseDirectory)
                    ' Header errors are swallowed, so a template that lacks one of these objects
                    ' still returns the report with its data. Later texts are skipped after the
                    ' first failure.
                    Try
                        ' These lookups search ReportDefinition.ReportObjects across the whole
                        ' report, not one named area and section.
                        CType(CrReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = objHeader.ClientName1
                        CType(CrReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Referred Person Report"
                        CType(CrReport.m_Report.ReportDefinition.ReportObjects("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(CrReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    Catch exHeader As Exception
                    End Try
                Else
                    blndata = False
                    GetReferencePersonData = Nothing
                    Exit Function
                End If

            Else
                blndata = False
                GetReferencePersonData = Nothing
                Exit Function
            End If
            blndata = True
            GetReferencePersonData = CrReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReferencePersonData", g_modName, True)
        Finally
            ' Released in Finally so the header object and builder are let go on both the success
            ' and error paths.
            objHeader = Nothing
            sbSQL = Nothing
        End Try
    End Function

End Class
