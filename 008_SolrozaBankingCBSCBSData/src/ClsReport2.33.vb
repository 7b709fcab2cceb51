' Builds three Crystal Reports listings of authorised transactions for one scroll date, each
' filtered on a different transaction type (21, 8 and 10). Each function follows the same path. It
' adds an optional currency filter to a SQL string. It picks the month table or DailyTransactions
' by comparing the scroll date with the working date. Outside the head-office branch it limits
' rows to one branch, then orders, logs and loads them through OpenDataTable. An empty result
' returns Nothing with blndata False. Otherwise the rows are bound to report 9007 from
' clsCallReport.GetReport, and the page-header text is filled from gStrRepHeader, the user ID and
' the terminal.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CBSBusinessLogic

Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Returns the report for type-21 entries whose crdr is 3 or 6. If GetReport returns False,
    ''' control falls through to Exit Function, so the result is Nothing and blndata keeps the value
    ''' the caller passed in.
    ''' </summary>
    Public Function GetInterestRep(ByRef blndata As Boolean, ByVal pFromCurrency As String, _
        ByVal mScrollDate As Date, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, _
        ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim mtrnSql As String
        Dim mStr2 As String
        Dim currID As String
        Dim mybal As New clsCallReport
        Dim mdt As New DataTable
        Try
            If UCase(pFromCurrency) <> "ALL" Then
                ' For example, "usd" becomes " and UPPER(mt.CurrencyCode) = 'USD'", and an
                ' embedded quote is doubled so that "o'x" is sent as 'O''X'.
                currID = " and UPPER(mt.CurrencyCode) = '" & pFromCurrency.ToUpper.Replace("'", "''") & "'"
            Else
                ' This always-true comparison admits every currency, except that rows with a null
                ' currency code still drop out, because a comparison with null is not true in SQL.
                currID = " and UPPER(mt.CurrencyCode) = UPPER(mt.CurrencyCode) "
            End If

            ' A scroll date other than the working date reads the month table named by
            ' GetTrnMonthTableName. The working date reads dailytransactions.
            If mScrollDate <> mWorkingDate Then
                mtrnSql = "MonthlyTransactions"
                ' The helper's result replaces the literal assigned just above, so only the
                ' helper's table name reaches the query.
                mtrnSql = GetTrnMonthTableName(mScrollDate, True)
                ' The two subqueries total the crdr-3 and crdr-6 amounts on the same scroll and
                ' branch. The IsNull helper turns an empty total into 0, and every row of a scroll
                ' repeats that scroll's totals. Operator and supervisor names come from scalar
                ' lookups into users.
                mStr2 = "select m.name,scrollid,mt.amount as cramt,mt.acno,mt.actype,mt.crdr,(select " & GetIsNullForSQL() & "(sum(b.amount), 0) from " & _
                        mtrnSql & " b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode and b.scrollid>0 and  b.crdr=3 and " & _
                        GetIsNullForSQL() & "(b.status,0)=0 and b.type<26 and mt.authorised= 1 and trndate='" & GetDateStringForSQL(mScrollDate, False) & " ') as crdr3amt," & _
                        "(select " & GetIsNullForSQL() & "(sum(b.amount), 0) from " & mtrnSql & " b where b.scrollid=mt.scrollid  and b.branchcode = mt.branchcode and b.scrollid>0 and b.crdr=6 and " & _
                        GetIsNullForSQL() & "(b.status,0)=0 and b.type < 26 and  mt.authorised=1 and trndate='" & GetDateStringForSQL(mScrollDate, False) & "') as crdr6amt, " & _
                        "mt.acno as macno, a.alphacode as mactype,(select alphacode from users where code = mt.operator) as operator, " & _
                        "(select alphacode from users where  code = mt.supervisor) as supervisor, mt.entrynode , mt.auto,mt.currencyCode,mt.Particulars from " & _
                        mtrnSql & " mt, accounttype a, accounts m where UPPER(a.CurrencyCOde) = UPPER(m.CurrencyCode) and mt.Type  = 21 and mt.actype = a.code and  m.acno = mt.acno and mt.scrollid > 0  " & _
                         currID & " and (mt.crdr = 3 or mt.crdr = 6) and " & _
                         GetIsNullForSQL() & "(mt.status,0)=0 and mt.type<26 and  mt.authorised= 1  and mt.trndate='" & GetDateStringForSQL(mScrollDate, False) & "'"

            Else
                ' Unlike the month-table query, this one has no trndate condition and also
                ' requires mt.actype = m.actype.
                mStr2 = "select m.name,scrollid,mt.Amount as cramt,mt.acno,mt.actype,mt.crdr, " & _
                        "(select " & GetIsNullForSQL() & "(sum(b.Amount), 0) from dailytransactions b " & _
                        " where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode and b.scrollid>0 and  b.crdr=3 and " & GetIsNullForSQL() & "(b.status,0)=0 and  b.type<26 and mt.authorised= 1 ) as crdr3amt, " & _
                        "(select " & GetIsNullForSQL() & "(sum(b.Amount), 0) from dailytransactions b where b.scrollid=mt.scrollid  and b.branchcode = mt.branchcode and b.scrollid>0 and b.crdr=6 and " & _
                        GetIsNullForSQL() & "(b.status,0)=0 and b.type<26 and mt.authorised= 1) as crdr6amt, " & _
                         "mt.acno as macno, a.alphacode as mactype, (select alphacode from users where code = mt.operator) as operator, " & _
                         "(select alphacode from users where code =  mt.supervisor) as supervisor, mt.entrynode , mt.auto,mt.currencyCode,mt.Particulars from dailytransactions mt, accounttype a, accounts m where mt.Type  = 21  and UPPER(a.currencycode)=UPPER(m.currencycode) and mt.actype=m.actype and mt.actype = a.code and m.acno = mt.acno and mt.scrollid > 0 " & _
                        currID & " and  (mt.crdr = 3 or mt.crdr = 6) and " & _
                        GetIsNullForSQL() & "(mt.status,0)=0 and mt.type<26 and mt.authorised= 1"

            End If
            ' Any branch other than HOBRANCHCODE appends a filter; for example, branch 5 adds "
            ' and mt.branchcode =5". The head-office code leaves all branches in.
            If mBranchCode <> HOBRANCHCODE Then
                mStr2 = mStr2 & " and mt.branchcode =" & mBranchCode
            End If
            ' Sorting by scrollid and then auto keeps the rows of one scroll together for the
            ' report.
            mStr2 = mStr2 & " order by mt.scrollid,mt.auto "
            Call AddToLog("GetInterestRep", mStr2)
            mdt = OpenDataTable(mStr2, "", True)
            If mdt.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            If mdt.Rows.Count > 0 Then
                ' GetReport loads report 9007 into m_Report. The data source and header text are
                ' set only when it returns True.
                If mybal.GetReport(9007, RptFileTypeEnum.PDF, True) = True Then
                    mybal.m_Report.Database.Tables(0).SetDataSource(mdt)
                    ' The title reuses GetDateStringForSQL, so the date prints in the same format
                    ' as the SQL date literal.
                    CType(mybal.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0) _
                        .ReportObjects("txtRepTitle"), TextObject).Text = "Interest Report As on Date " & _
                        GetDateStringForSQL(mScrollDate, False) & ""
                    CType(mybal.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0) _
                       .ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(mybal.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0) _
                       .ReportObjects("txtuser"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                    blndata = True
                    Return mybal.m_Report
                End If
            End If
            ' This line is reached only when GetReport returned False.
            Exit Function
        Catch ex As Exception
            ' Every failure, including a missing report object name, is wrapped by LANVOVEXError
            ' and rethrown.
            Throw LANVOVEXError(ex, "GetInterestRep", g_modName, True)
        Finally
            ' This only drops the local references; a report already returned stays with the
            ' caller.
            mdt = Nothing
            mybal = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same query shape and report as GetInterestRep, but it selects transaction type 8 instead of
    ''' 21.
    ''' </summary>
    Public Function GetShaheenRep(ByRef blndata As Boolean, ByVal pFromCurrency As String, _
       ByVal mScrollDate As Date, ByVal mWorkingDate As Date, _
       ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim mtrnSql As String
        Dim mStr2 As String
        Dim mybal As New clsCallReport
        Dim currID As String
        Dim mdt As New DataTable
        Try
            If UCase(pFromCurrency) <> "ALL" Then
                currID = " and UPPER(mt.CurrencyCode) = '" & pFromCurrency.ToUpper.Replace("'", "''") & "'"
            Else
                currID = " and UPPER(mt.CurrencyCode) = UPPER(mt.CurrencyCode) "
            End If

            ' The table choice and date handling match GetInterestRep: a past scroll date reads
            ' the helper-named month table and filters on trndate.
            If mScrollDate <> mWorkingDate Then
                mtrnSql = "MonthlyTransactions"
                mtrnSql = GetTrnMonthTableName(mScrollDate, True)
                mStr2 = "select m.name,scrollid,mt.amount as cramt,mt.acno,mt.actype,mt.crdr, " & _
                            " (select " & GetIsNullForSQL() & "(sum(b.amount), 0) from " & mtrnSql & _
                            " b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode and b.scrollid>0 and  b.crdr=3 and " & _
                            GetIsNullForSQL() & "(b.status,0)=0 and b.type<26 and mt.authorised= 1 and trndate='" & GetDateStringForSQL(mScrollDate, False) & "') as crdr3amt, " & _
                            "(select " & GetIsNullForSQL() & "(sum(b.amount), 0) from " & mtrnSql & " b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode and b.scrollid>0 and b.crdr=6 and " & _
                            GetIsNullForSQL() & "(b.status,0)=0 and b.type<26 and mt.authorised=1 and trndate='" & GetDateStringForSQL(mScrollDate, False) & "') as crdr6amt,  " & _
                            "mt.acno as macno,a.alphacode as mactype, (select alphacode from users where code = mt.operator) as operator, " & _
                            "(select alphacode from users where code = mt.supervisor) as supervisor,  mt.entrynode , mt.auto,mt.currencyCode,mt.Particulars  from " & mtrnSql & " mt, accounttype a, accounts m  where UPPER(a.CurrencyCode) = UPPER(m.CurrencyCode) and mt.Type  = 8 and mt.actype = a.code and m.acno = mt.acno and mt.scrollid > 0  " & _
                             currID & " and (mt.crdr = 3 or mt.crdr = 6) and " & _
                             GetIsNullForSQL() & "(mt.status,0)=0 and mt.type<26 and mt.authorised= 1  and mt.trndate='" & GetDateStringForSQL(mScrollDate, False) & "'"


            Else
                ' The daily-table branch again omits the trndate condition and adds the mt.actype
                ' = m.actype join.
                mStr2 = "select m.name,scrollid,mt.Amount as cramt,mt.acno,mt.actype,mt.crdr,  " & _
                        "(select " & GetIsNullForSQL() & "(sum(b.Amount),0) from dailytransactions b where b.scrollid=mt.scrollid and  b.branchcode = mt.branchcode and b.scrollid>0 and b.crdr=3 and " & _
                        GetIsNullForSQL() & "(b.status,0)=0 and b.type < 26 and mt.authorised= 1 ) as crdr3amt,  " & _
                        "(select  " & GetIsNullForSQL() & "(sum(b.Amount), 0) from dailytransactions b where b.scrollid=mt.scrollid and b.branchcode = mt.branchcode and  b.scrollid>0 and  b.crdr=6 and " & _
                        GetIsNullForSQL() & "(b.status,0)=0 and b.type<26 and mt.authorised= 1) as crdr6amt,mt.acno as macno,a.alphacode as mactype, (select alphacode from users where code = mt.operator) as operator, " & _
                         "(select alphacode from users where code = mt.supervisor) as supervisor,  mt.entrynode , mt.auto,mt.currencyCode,mt.Particulars  from dailytransactions mt, accounttype a, accounts m  where mt.Type  = 8 and UPPER(a.currencycode)=UPPER(m.currencycode) and mt.actype=m.actype and mt.actype = a.code and m.acno = mt.acno and mt.scrollid > 0 " & _
                        currID & " and  (mt.crdr = 3 or mt.crdr = 6) and " & _
                        GetIsNullForSQL() & "(mt.status,0)=0 and mt.type<26 and mt.authorised= 1"

            End If

            If mBranchCode <> HOBRANCHCODE Then
                mStr2 = mStr2 & " and mt.branchcode =" & mBranchCode
            End If
            mStr2 = mStr2 & " order by mt.scrollid,mt.auto "
            ' The log entry is written under the label "GetInterestRep", so this query appears
            ' under that name in the log.
            Call AddToLog("GetInterestRep", mStr2)
            mdt = OpenDataTable(mStr2, "", True)
            If mdt.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' No second row-count check is needed here, because the empty case has already
            ' returned.
            If mybal.GetReport(9007, RptFileTypeEnum.PDF, True) = True Then
                mybal.m_Report.Database.Tables(0).SetDataSource(mdt)
                CType(mybal.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0) _
                   .ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(mybal.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0) _
                   .ReportObjects("txtuser"), TextObject).Text = "User ID : " & userid & "/" & terminalid
                CType(mybal.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0) _
                  .ReportObjects("txtRepTitle"), TextObject).Text = "Shaheen Report As on Date " & _
                GetDateStringForSQL(mScrollDate, False) & ""
                blndata = True
                Return mybal.m_Report
            End If

            ' Reached only when GetReport returned False; the result is Nothing and blndata is
            ' unchanged.
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetShaheenRep", g_modName, True)
        Finally
            mdt = Nothing
            mybal = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists type-10 entries with no crdr filter and no per-scroll totals, yet binds them to the
    ''' same report 9007. The value returned comes from the Finally block, not from a Return
    ''' statement.
    ''' </summary>
    Public Function GetSalaryRep(ByRef blndata As Boolean, ByVal pFromCurrency As String, _
            ByVal mScrollDate As Date, ByVal mWorkingDate As Date, _
            ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim mtrnSql As String
        Dim mStr2 As String
        Dim currID As String
        Dim mybal As New clsCallReport
        Dim mdt As New DataTable
        Try
            If UCase(pFromCurrency) <> "ALL" Then
                currID = " and UPPER(mt.CurrencyCode) = '" & pFromCurrency.ToUpper.Replace("'", "''") & "'"
            Else
                ' With no condition at all, "ALL" here also keeps rows whose currency code is
                ' null, unlike the other two reports.
                currID = ""
            End If

            ' Choosing the table first lets a single query string serve both the month and daily
            ' cases.
            If mScrollDate <> mWorkingDate Then
                mtrnSql = GetTrnMonthTableName(mScrollDate, True)
            Else
                mtrnSql = "DailyTransactions"
            End If
            ' Both tables are filtered on trndate here. The left outer joins keep a transaction
            ' whose operator or supervisor code has no users row, showing a null name. In this
            ' query the alias a is accounts, not accounttype.
            mStr2 = "select a.name,mt.scrollid,mt.amount as cramt,mt.acno,mt.actype,mt.crdr, " & _
                 " u1.alphacode as operator,u2.alphacode as supervisor, " & _
                 " mt.entrynode , mt.auto,mt.currencyCode,mt.Particulars  from accounts a, " & _
                 mtrnSql & " mt LEFT OUTER JOIN users u1 ON mt.operator = u1.code" & _
                 " LEFT OUTER JOIN users u2 ON mt.supervisor=u2.code where mt.Type  = 10  and a.acno = mt.acno " & _
                 currID & " and " & GetIsNullForSQL() & "(mt.status,0)=0  and mt.authorised=1 and mt.trndate='" & GetDateStringForSQL(mScrollDate, False) & "'"
            If mBranchCode <> HOBRANCHCODE Then
                mStr2 = mStr2 & " and mt.branchcode =" & mBranchCode
            End If
            mStr2 = mStr2 & " order by mt.scrollid,mt.auto "
            Call AddToLog("GetSalaryRep", mStr2)

            mdt = OpenDataTable(mStr2, "", True)


            If mdt.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            If mdt.Rows.Count > 0 Then
                If mybal.GetReport(9007, RptFileTypeEnum.PDF, True) = True Then

                    mybal.m_Report.Database.Tables(0).SetDataSource(mdt)
                    CType(mybal.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0) _
                    .ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(mybal.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0) _
                     .ReportObjects("txtuser"), TextObject).Text = "User ID : " & userid & "/" & terminalid

                    ' Stamps the page footer with the current date and the time as 24-hour HH:mm,
                    ' for example 14:05.
                    CType(mybal.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0) _
           .ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & GetDateStringForSQL(Today, False) & " Time : " & Now.ToString("HH:mm")

                    CType(mybal.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0) _
                              .ReportObjects("txtRepTitle"), TextObject).Text = "Salary Report As on Date " & _
                          GetDateStringForSQL(mScrollDate, False) & ""
                    blndata = True
                Else
                    ' A failed GetReport reports no data even though rows were found.
                    blndata = False
                End If
            End If
            ' blndata is True only when GetReport succeeded.
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSalaryRep", g_modName, True)
        Finally
            If Not mybal Is Nothing Then
                ' On the Exit Function path the function-name variable is what gets returned. That
                ' means the caller receives whatever m_Report holds after GetReport, whether or
                ' not the data was bound.
                GetSalaryRep = mybal.m_Report
            End If
            If Not mdt Is Nothing Then
                ' The table's rows are cleared and the table is disposed here, after it has been
                ' handed to the report as its data source.
                mdt.Rows.Clear()
                mdt.Dispose()
            End If
            mdt = Nothing
            mybal = Nothing
        End Try
    End Function

End Class
