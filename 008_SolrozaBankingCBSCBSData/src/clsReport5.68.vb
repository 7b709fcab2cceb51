' Builds one Crystal summary report that counts SMS alerts, email alerts and e-statement emails
' per entry date, branch, account type, send status and alert type. One SQL string is put together
' from up to three UNION ALL branches, each filling only its own count column with zeros in the
' other two, inside an outer query that sums them back into one row per group. On SQL Server, each
' branch first copies its candidate rows into a local temporary table with SELECT INTO and then
' reads from it. On Oracle, each branch reads the base table directly and its main query does all
' the filtering. The resulting DataTable becomes the report's data source, and the page header and
' footer text objects are filled in last.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Interface.Server
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System.Text
Imports System.Web
Imports Solroza.Banking.CBS.Utils
Imports Solroza.Banking.CBS.Core.Functions

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns the loaded report document, or Nothing when the report template cannot be loaded or
    ''' the query returns no rows. blndata is set to False only on the empty-result path and is left
    ''' unchanged when GetReport fails. Zero or negative alertType and account-number bounds mean
    ''' those filters are left off.
    ''' </summary>
    Public Function getSMSEmailSummaryReport(ByRef blndata As Boolean, ByVal sBranch As Integer, ByVal eBranch As Integer, ByVal SDate As Date, ByVal EDate As Date, ByVal mlngStCustNo As Integer, ByVal mlngEnCustNo As Integer, _
                                             ByVal mWorkingDate As Date, ByVal sAcType As Integer, ByVal eAcType As Integer, ByVal sAcNo As Long, ByVal eAcNo As Long, ByVal iStatus As Short, ByVal UserId As String, ByVal TerminalId As Integer, _
                                             ByVal bankNature As Short, ByVal alertType As Short) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim rsTemp As DataTable = New DataTable
        Dim rs As DataTable = New DataTable
        Dim bCall As New clsCallReport
        Dim bankNatureId As Byte
        Dim strSMSTable As String
        Dim strEmailTable As String
        Dim strSTMTEmailHistoryTable As String
        Dim sSheetTitle As String
        Dim strSQL As New StringBuilder
        Dim strWhere As New StringBuilder
        Dim IsNullFunctionForSQL As String
        strSMSTable = ""
        sSheetTitle = ""
        strWhere = New System.Text.StringBuilder
        ' Holds the dialect's null-substitution function name, spliced as text into the SQL below
        ' so the same string works on both databases.
        IsNullFunctionForSQL = GetIsNullForSQL()
        strSMSTable = ""
        strEmailTable = ""
        strSTMTEmailHistoryTable = ""

        Try
            bankNatureId = getBankNature()
            ' Loads report template 13514. If that fails, the function returns early, before any
            ' temporary table is created.
            If bCall.GetReport(13514, Enums.EnumClass.RptFileTypeEnum.CrystalReport, True) = False Then
                getSMSEmailSummaryReport = Nothing
                Exit Function
            End If

            ' An iStatus outside 1 to 4 leaves the title word blank, and no status filter is added
            ' in the branches below.
            Select Case iStatus
                Case 1
                    sSheetTitle = " Successfull "
                Case 2
                    sSheetTitle = " Failed "
                Case 3
                    sSheetTitle = " Not Yet Send "
                Case 4
                    sSheetTitle = " ALL "
            End Select

            sSheetTitle = sSheetTitle & " SMS/Email/E-Statement Alert Summary Report" & "  (" & sSheetTitle & ")"

            Select Case DBType
                Case Enums.EnumClass.DataBaseTypeEnum.SQLServer
                    ' The name joins the prefix, the clock as hhmmssff, Int(Rnd()*1000) and
                    ' TerminalId. For example, 02:15:30.45 with Rnd 0.123 and terminal 7 gives
                    ' #SMS021530451237. The # prefix makes a local temporary table, visible only
                    ' to the session that creates it, so the later SELECT finds it only if it runs
                    ' in that same session.
                    strSMSTable = "#SMS" & VB.Now.ToString("hhmmssff") & Int(Rnd() * 1000) & TerminalId
                    strWhere.Append("select a.* into " & strSMSTable & " from Alerts a where ")
                    strWhere.Append("isnull(a.MobileAlert,0) = 1 ")
                    ' The inner convert with style 101 (mm/dd/yyyy) strips the time of day, so the
                    ' entry date is compared against the range as a date only.
                    strWhere.Append(" And convert(datetime,convert(varchar(12),A.Entrydate,101),101) Between '" & GetDateStringForSQL(SDate, False) & "' And '" & GetDateStringForSQL(EDate, False) & "'")
                    strWhere.Append(" and A.CustomerNumber between " & mlngStCustNo & " and " & mlngEnCustNo)
                    If alertType > 0 Then
                        strWhere.Append(" And A.AlertType =" & alertType)
                    End If
                    ExecuteQuery(strWhere.ToString, False, 180)
                Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                    ' Oracle has no prefilter copy, so the MobileAlert, customer and date
                    ' conditions in the main SMS query below are what narrow the rows.
                    strSMSTable = "Alerts"
            End Select

            ' Clears the SMS SELECT INTO text so the builder can be reused for the email
            ' prefilter. Without this, both statements would run as one string.
            strWhere.Length = 0
            '*******************SMS
            strSQL.Append(" Select N.TrnDate, N.BranchName, N.AccountType, Sum(N.SMSAlert) As SMSAlert, Sum(N.EmailAlert) As EmailAlert, Sum(N.STMTAlert) As STMTAlert, N.Status ,N.alertType,N.AlertTypeDescr From (")
            strSQL.Append(" Select A.EntryDate As TrnDate, BM.Name As BranchName, AT.AlphaCode As AccountType, Count(*) As SMSAlert, 0 as EmailAlert, 0 as STMTAlert, ")
            ' A null SentStatus maps to 2, so the three labels cover 1, 0 and null.
            strSQL.Append(" Case " & IsNullFunctionForSQL & "(A.SentStatus,2) When 1 Then 'Successfull' when 0 then 'Failed' when 2 then 'Not Yet Send' End Status,A.alertType ")
            Select Case DBType
                Case Enums.EnumClass.DataBaseTypeEnum.SQLServer
                    ' A subquery looks up one description per alert type. TOP 1 on SQL Server and
                    ' rownum < 2 on Oracle keep the subquery to a single row when several
                    ' parameter rows share a type.
                    strSQL.Append(" ,(select top 1 descr from AlertParametersNew AP where A.AlertType= AP.AlertType) AlertTypeDescr ")
                Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                    strSQL.Append(" ,(select descr from AlertParametersNew AP where A.AlertType= AP.AlertType and rownum < 2) AlertTypeDescr ")
            End Select

            strSQL.Append(" From " & strSMSTable & " A, BranchMaster BM, AccountType AT, Accounts AM ")
            strSQL.Append(" Where AM.CustomerNumber = A.CustomerNumber and AM.acno = A.acno And AM.AcType = AT.Code " & _
                        " and AM.Basetype = AT.BaseType and AM.currencyCode = AT.CurrencyCode" & _
                        " and AT.Code between " & sAcType & " and " & eAcType)

            strSQL.Append(" and A.CustomerNumber between " & mlngStCustNo & " and " & mlngEnCustNo)
            strSQL.Append(" And AM.BranchCode = BM.Code And BM.Code Between " & sBranch & " And " & eBranch)
            ' This repeats the SMS flag test on the base table, which Oracle needs because it
            ' reads Alerts directly.
            strSQL.Append(" And " & IsNullFunctionForSQL & "(MobileAlert,0) = 1 ")

            Select Case DBType
                Case Enums.EnumClass.DataBaseTypeEnum.SQLServer
                    ' Unsent rows have no SMSSentDate, so their entry date stands in for it. For
                    ' status 3 this date filter is left off.
                    If iStatus <> 3 Then
                        strSQL.Append(" And convert(datetime,convert(varchar(12),isnull(A.SMSSentDate,A.Entrydate),101),101) Between '" & GetDateStringForSQL(SDate, False) & "' And '" & GetDateStringForSQL(EDate, False) & "'")
                    End If
                Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                    ' Oracle applies the entry-date range here because no prefilter did so. The
                    ' sent-date test below is applied as well, unless iStatus is 3.
                    strSQL.Append(" And trunc(A.EntryDate) Between '" & GetDateStringForSQL(SDate, False) & "' And '" & GetDateStringForSQL(EDate, False) & "'")
                    If iStatus <> 3 Then
                        strSQL.Append(" And trunc(nvl(A.SMSSentDate,A.Entrydate)) Between '" & GetDateStringForSQL(SDate, False) & "' And '" & GetDateStringForSQL(EDate, False) & "'")
                    End If
            End Select
            If alertType > 0 Then
                strSQL.Append(" And A.AlertType =" & alertType)
            End If
            ' The account-number range applies only when both bounds are positive. For example,
            ' sAcNo 0 with any eAcNo includes every account.
            If sAcNo > 0 AndAlso eAcNo > 0 Then
                strSQL.Append(" And AM.ACNo between " & sAcNo & " and " & eAcNo)
            End If
            Select Case iStatus
                Case 1
                    ' Nulls count as 0 here, so only rows stored as 1 pass. Status 4 adds no
                    ' condition and keeps every row.
                    strSQL.Append(" And " & IsNullFunctionForSQL & "(A.SentStatus,0) = 1")
                Case 2
                    strSQL.Append(" And A.SentStatus = 0")
                Case 3
                    strSQL.Append(" And A.SentStatus is null")
                Case 4
            End Select

            ' Groups by the raw EntryDate and SentStatus, so rows that differ only by entry time
            ' stay separate here and are merged by the outer query.
            strSQL.Append(" Group By A.EntryDate, BM.Name, AT.AlphaCode, A.SentStatus,A.alertType ")

            ' With UNION ALL, the column names of the whole union come from this first SMS branch.
            strSQL.Append(" Union All ")
            '*******************EMAIL
            Select Case DBType
                Case Enums.EnumClass.DataBaseTypeEnum.SQLServer
                    strEmailTable = "#EMAIL" & VB.Now.ToString("hhmmssff") & Int(Rnd() * 1000) & TerminalId
                    ' When the bank nature is 19, the WHERE 1=2 creates the temporary table with
                    ' the Alerts columns but no rows, so the email branch still compiles and adds
                    ' nothing.
                    If bankNatureId = 19 Then
                        strWhere.Append("select a.* into " & strEmailTable & " from Alerts a where 1=2")
                    Else
                        strWhere.Append("select a.* into " & strEmailTable & " from Alerts a where ")
                        strWhere.Append("" & IsNullFunctionForSQL & "(A.EmailAlert,0) = 1  ")
                        ' Unlike the SMS prefilter, EntryDate is compared as stored, with its time
                        ' part.
                        strWhere.Append(" And A.EntryDate Between '" & GetDateStringForSQL(SDate, False) & "' And '" & GetDateStringForSQL(EDate, False) & "'")
                        strWhere.Append(" and A.CustomerNumber between " & mlngStCustNo & " and " & mlngEnCustNo)
                        If alertType > 0 Then
                            strWhere.Append(" And A.AlertType =" & alertType)
                        End If
                    End If
                    ExecuteQuery(strWhere.ToString, False, 180)
                Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                    strEmailTable = "Alerts"
            End Select
            strWhere.Length = 0
            strSQL.Append(" Select A.EntryDate As TrnDate, BM.Name As BranchName, AT.AlphaCode As AccountType, 0 as SMSAlert , Count(*) As EmailAlert, 0 as STMTAlert, ")
            Select Case DBType
                Case Enums.EnumClass.DataBaseTypeEnum.SQLServer
                    ' Email status depends only on whether EmailSentDate is set: a missing date
                    ' reads as Not Yet Send and any date reads as Successfull.
                    strSQL.Append(" Case " & IsNullFunctionForSQL & "(A.EmailSentDate,0) When 0 Then 'Not Yet Send' Else 'Successfull' End Status ")
                    strSQL.Append(",A.alertType ,(select top 1 descr from AlertParametersNew AP where A.AlertType= AP.AlertType) AlertTypeDescr ")
                Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                    strSQL.Append(" Case when A.EmailSentDate is null Then 'Not Yet Send' Else 'Successfull' End Status ")
                    strSQL.Append(",A.alertType ,(select descr from AlertParametersNew AP where A.AlertType= AP.AlertType and rownum < 2) AlertTypeDescr ")
            End Select
            strSQL.Append("  ")
            strSQL.Append(" From " & strEmailTable & " A, BranchMaster BM, AccountType AT, Accounts AM ")
            strSQL.Append(" Where AM.CustomerNumber = A.CustomerNumber and AM.acno = A.acno And AM.AcType = AT.Code " & _
                               " and AM.Basetype = AT.BaseType and AM.currencyCode = AT.CurrencyCode" & _
                               " and AT.Code between " & sAcType & " and " & eAcType)

            strSQL.Append(" And AM.BranchCode = BM.Code And BM.Code Between " & sBranch & " And " & eBranch)
            strSQL.Append(" and A.CustomerNumber between " & mlngStCustNo & " and " & mlngEnCustNo)
            strSQL.Append(" And " & IsNullFunctionForSQL & "(A.EmailAlert,0) = 1 ")
            strSQL.Append(" And A.EntryDate Between '" & GetDateStringForSQL(SDate, False) & "' And '" & GetDateStringForSQL(EDate, False) & "'")
            If sAcNo > 0 AndAlso eAcNo > 0 Then
                strSQL.Append(" And AM.ACNo between " & sAcNo & " and " & eAcNo)
            End If
            If alertType > 0 Then
                strSQL.Append(" And A.AlertType =" & alertType)
            End If
            ' Status 2 and status 4 add no condition on this branch, so email rows of both labels
            ' are kept for them.
            Select Case iStatus
                Case 1
                    strSQL.Append(" And A.EmailSentDate Is Not Null ")
                Case 2

                Case 3
                    strSQL.Append(" And A.EmailSentDate Is Null ")
                Case 4
            End Select

            ' Grouping by EmailSentDate splits rows by send timestamp. The outer query regroups
            ' them by the derived Status text.
            strSQL.Append(" Group By A.EntryDate, BM.Name, AT.AlphaCode, A.EmailSentDate,A.alertType ")
            ' This test uses the bankNature parameter, not the bankNatureId read at the start.
            ' When it is 19, the statement branch and its temporary table are skipped entirely.
            If bankNature <> 19 Then
                strSQL.Append(" Union All ")
                '*******************STATEMENT
                Select Case DBType
                    Case Enums.EnumClass.DataBaseTypeEnum.SQLServer
                        strSTMTEmailHistoryTable = "#STATEMENT" & VB.Now.ToString("hhmmssff") & Int(Rnd() * 1000) & TerminalId
                        ' The statement prefilter narrows only by StatementDate. Branch, account
                        ' type and customer ranges are applied in the join below.
                        strWhere.Append("select * into " & strSTMTEmailHistoryTable & " from StatementByEmailHistory where ")
                        strWhere.Append(" StatementDate Between '" & GetDateStringForSQL(SDate, False) & "' And '" & GetDateStringForSQL(EDate, False) & "'")
                        ExecuteQuery(strWhere.ToString, False, 180)
                    Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                        strSTMTEmailHistoryTable = "StatementByEmailHistory"
                End Select
                strWhere.Length = 0
                ' The aliases in this branch (including BanchName) are ignored, because the first
                ' SELECT of the union names the columns.
                strSQL.Append(" Select SH.StatementDate, BM.Name As BanchName, AT.AlphaCode As AccountType, 0 as SMSAlert , 0 As EmailAlert, Count(*) as STMTAlert, ")
                ' Statement status 0 means success, and a null status is read as 1, so it counts
                ' as Failed. The alert type is fixed at 0 for these rows.
                strSQL.Append(" Case " & IsNullFunctionForSQL & "(SH.Status,1) When 0 Then 'Successfull' Else 'Failed' End Status,0 alertType, ")
                Select Case DBType
                    Case Enums.EnumClass.DataBaseTypeEnum.SQLServer
                        strSQL.Append(" '' AlertTypeDescr  ")
                    Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                        ' On Oracle, the empty description is typed with to_nchar so that this
                        ' union position holds a national-character value, as the description
                        ' subqueries of the other branches do.
                        strSQL.Append(" to_nchar('') AlertTypeDescr  ")
                End Select
                strSQL.Append(" From " & strSTMTEmailHistoryTable & " SH, BranchMaster BM, AccountType AT, Accounts AM ")
                strSQL.Append(" Where SH.AcNo = AM.Acno And AM.AcType = AT.Code And AM.BranchCode = BM.Code " & _
                            " and AM.Basetype = AT.BaseType and AM.currencyCode = AT.CurrencyCode" & _
                            " and AT.Code between " & sAcType & " and " & eAcType)
                strSQL.Append(" And AM.BranchCode = BM.Code And BM.Code Between " & sBranch & " And " & eBranch)
                strSQL.Append(" and AM.CustomerNumber between " & mlngStCustNo & " and " & mlngEnCustNo)
                strSQL.Append(" And SH.StatementDate Between '" & GetDateStringForSQL(SDate, False) & "' And '" & GetDateStringForSQL(EDate, False) & "'")
                If sAcNo > 0 AndAlso eAcNo > 0 Then
                    strSQL.Append(" And AM.ACNo between " & sAcNo & " and " & eAcNo)
                End If
                ' Status 3 adds no condition here, because statement rows are never labelled Not
                ' Yet Send.
                Select Case iStatus
                    Case 1
                        strSQL.Append("  And " & IsNullFunctionForSQL & "(SH.Status,1) = 0 ")
                    Case 2
                        strSQL.Append(" And " & IsNullFunctionForSQL & "(SH.Status,1) <> 0 ")
                    Case 3

                    Case 4
                End Select


                strSQL.Append(" Group By SH.StatementDate, BM.Name, AT.AlphaCode, SH.Status ")
            End If
            ' The outer GROUP BY sums each branch's count column. For example, an SMS row with 5
            ' and an email row with 2 for the same keys become one row with SMSAlert 5, EmailAlert
            ' 2 and STMTAlert 0.
            strSQL.Append(" ) N Group BY N.TrnDate, N.BranchName, N.AccountType, N.Status,N.alertType,N.AlertTypeDescr ")

            ' Logs the full SQL text under the method name.
            AddToLog("getSMSEmailSummaryReport", strSQL.ToString)

            ' An empty result sets blndata to False and returns Nothing without binding the
            ' report.
            rs = OpenDataTable(strSQL.ToString, "", True)
            If rs.Rows.Count <= 0 Then
                blndata = False
                getSMSEmailSummaryReport = Nothing
                Exit Function
            End If

            '***** Take The Data To The Rpt ****'
            bCall.m_Report.Database.Tables(0).SetDataSource(CType(rs, DataTable))
            ' Errors while setting the header and footer text objects are caught and ignored, so a
            ' template without one of these objects still returns the bound report.
            Try
                CType(bCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(bCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = sSheetTitle
                ' The footer shows the caller's working date together with the current clock time.
                CType(bCall.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(bCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserId & " / " & TerminalId
            Catch ex As Exception
            End Try

            blndata = True
            getSMSEmailSummaryReport = bCall.m_Report

        Catch ex As Exception
            ' Any other failure is wrapped with the method and module names and rethrown. The
            ' caller then gets an exception rather than Nothing.
            Throw LANVOVEXError(ex, "getSMSEmailSummaryReport", g_modName, True)
        Finally
            ' This cleanup runs on every path, including the early returns, and clears the rows of
            ' the result table before releasing the reference.
            strSQL = Nothing
            If Not IsNothing(rs) Then
                rs.Rows.Clear()
                rs = Nothing
            End If
        End Try
    End Function

End Class
