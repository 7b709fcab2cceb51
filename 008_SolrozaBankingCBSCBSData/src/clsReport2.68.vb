' Builds Crystal Reports for bank audit and register views: failed logins, password reset
' requests, blacklisted customers opened on a day, loan transactions and NEFT/RTGS file uploads.
' Each public method follows the same path: build SQL text, often branching on DBType between
' Oracle and SQL Server date syntax, fill a DataTable through OpenDataTable, load a report layout
' by numeric id through clsCallReport.GetReport, bind the table to the report's first database
' table, then write header texts such as gStrRepHeader into named text objects. The ByRef flag
' tells the caller whether a report with rows was produced. Failures are rethrown wrapped by
' LANVOVEXError with the method name and g_modName.
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Returns a parenthesised subquery, aliased with the table's own name, that gives one
    ''' Code/Name row per English (EN-US) row with the name taken from the requested language when
    ''' present. A blank table name yields an empty string.
    ''' </summary>
    Private Function GetSubQueryForLangForName(TableName As String, LangCode As String) As String
        If String.IsNullOrEmpty(TableName) Then Return ""

        TableName = TableName.Trim

        ' An empty or blank language code falls back to en-US, so the self-join then matches the
        ' English row itself and the name is unchanged.
        If String.IsNullOrEmpty(LangCode) Then LangCode = "en-US"
        If LangCode.Trim = "" Then LangCode = "en-US"

        ' The code is upper-cased to match UPPER(b.LangID), and single quotes are doubled so the
        ' value stays inside the SQL string literal; for example " hi-in " becomes "HI-IN".
        LangCode = LangCode.Trim.ToUpper.Replace("'", "''")

        ' The left join keeps every English row even when no translation exists; the
        ' null-coalescing function from GetIsNullForSQL then picks b.Name if found, otherwise
        ' a.Name.
        Return "(SELECT a.Code as Code," & GetIsNullForSQL() & "(b.Name,a.Name) AS Name FROM " & TableName & " a " &
               "LEFT OUTER JOIN " & TableName & " b ON a.Code=b.Code AND UPPER(b.LangID)='" & LangCode & "' " &
               "WHERE UPPER(a.LangID)='EN-US') " & TableName

    End Function


    ''' <summary>
    ''' Lists login log rows whose status is null, inside an inclusive login-date range and an
    ''' inclusive user branch range, and returns report 13511 or Nothing.
    ''' </summary>
    Public Function GetUnsuccessfulAttempt(ByRef blnData As Boolean, ByVal mFromBranch As Integer, ByVal mToBranch As Integer, ByVal mFromDate As Object, ByVal mToDate As Object, ByVal varWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Try
            Dim strSQL As String
            ' Both dialects strip the time from starttime so a login at any hour of the end date
            ' still falls inside the between range; Oracle formats the value as text and parses it
            ' back, SQL Server converts it to date.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' The terminal join is a left outer join so attempts from a terminal number with
                ' no terminals row still appear, with a null node address.
                strSQL = "select u.branchcode,l.userid,u.alphacode,u.name,u.designation,starttime,endtime,to_date(TO_char(starttime ,'dd-MON-yyyy')) as LoginDate,Appservername,l.terminalno,t.nodeaddress from loginlog l " &
               " left outer join terminals t on l.terminalno = t.code,users u where u.Code=l.UserID and " & _
               " l.status  is null  " & _
                " and to_date(TO_char(starttime ,'dd-MON-yyyy')) between '" & GetDateStringForSQL(CDate(mFromDate)) & "' and '" & GetDateStringForSQL(CDate(mToDate)) & "' and u.BranchCode between " & mFromBranch & " and " & mToBranch & " "
            Else
                ' mFromDate and mToDate are Objects converted with CDate; a value that cannot
                ' convert throws and is wrapped by the outer handler.
                strSQL = "select u.branchcode,l.userid,u.alphacode,u.name,u.designation,starttime,endtime,CONVERT(date,starttime,103) as LoginDate,Appservername,l.terminalno,t.nodeaddress from loginlog l " &
            " left outer join terminals t on l.terminalno = t.code ,users u where u.Code=l.UserID and " & _
             " l.status  is null  " & _
              " and CONVERT(date,starttime,103) between '" & GetDateStringForSQL(CDate(mFromDate)) & "' and '" & GetDateStringForSQL(CDate(mToDate)) & "' and u.BranchCode between " & mFromBranch & " and " & mToBranch & " "

            End If
            Dim dtOW As DataTable = OpenDataTable(strSQL)
            ' No matching rows means no report: the flag is cleared and Nothing is returned before
            ' any layout is loaded.
            If dtOW.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            Dim cls As New clsCallReport
            If cls.GetReport(13511, , True) = True Then
                cls.m_Report.Database.Tables(0).SetDataSource(dtOW)

                ' Header text objects are looked up by name; any lookup or cast failure is
                ' swallowed so a layout lacking one of these objects still returns a bound report.
                Try

                    CType(cls.m_Report.ReportDefinition.ReportObjects("BankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(cls.m_Report.ReportDefinition.ReportObjects("ReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Unsuccessfull Login Attempt Register for Branch " & mFromBranch & " and " & mToBranch & " : From " & CDate(mFromDate).ToString("dd/MM/yyyy") & " To " & CDate(mToDate).ToString("dd/MM/yyyy") & " As On " & varWorkingDate.ToString("dd/MM/yyyy")
                    CType(cls.m_Report.ReportDefinition.ReportObjects("SysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Date.Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

                    ' The user line joins the user id and terminal id with a backslash, for
                    ' example "User Id : ADMIN\7".
                    CType(cls.m_Report.ReportDefinition.ReportObjects("UserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Userid & "\" & TerminalId

                Catch ex As Exception

                End Try

                blnData = True
                Return (cls.m_Report)
            Else
                blnData = False
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnsuccessfulAttempt", g_modName)

        End Try

    End Function

    ''' <summary>
    ''' Lists password reset requests joined to the requesting user and branch, filtered by branch
    ''' range and by which of the entry, approval or reset dates falls in the period, and returns
    ''' report 13516.
    ''' </summary>
    Public Function GetForgotPassword(ByRef blnData As Boolean, ByVal FromDate As DateTime, ByVal ToDate As DateTime, ByVal fromBranchCode As Integer, ByVal toBranchCode As Integer, ByVal reportFor As Short, ByVal mworkingdate As DateTime, mbranchcode As Short, userid As String, terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mType As String
        Dim strsql As String
        Dim dtAccessRegister As New DataTable
        Dim dtMain As New DataTable
        Dim cls As New clsCallReport
        Try
            ' The layout is loaded before the query is built; if loading fails the method returns
            ' Nothing without touching blnData.
            If cls.GetReport(13516, , True) = True Then

                Select Case reportFor
                    Case 1
                    Case 2
                    Case 3
                End Select
                ' Each of the three scalar subqueries maps an operator code to that user's
                ' alphacode, giving null when the operator column is empty.
                strsql = " select usp.uauto,usp.code,usp.alphacode,u.name,(select alphacode from users where code=USP.EntryOperatorId) RequestBy, " & _
                 " (select alphacode from users where code=USP.AuthoOperatorId) ApprovalBy, " & _
                 " (select alphacode from users where code=USP.ResetOperatorId) ResetBy, " & _
                 " USP.AuthoDate,USP.EntryDate,USP.ResetDate,b.name as brname,b.code as brcode  " & _
                 " ,USP.EntryNode,USP.EntryIpAddress,USP.AuthoNode,USP.AuthoIpAddress,USP.ResetNode,USP.ResetIpAddress,USP.WorkingDate " & _
                 " from PasswordResetDetail USP ,users U,branchmaster b  " & _
                 " where USP.Code = U.Code and  u.branchcode=b.code "
                strsql += " and b.code between " & fromBranchCode & " and " & toBranchCode & ""

                ' reportFor picks the date column: 1 entry, 2 approval, 3 reset, 4 entered but not
                ' yet approved, 5 approved but not yet reset, and any other value matches rows
                ' where any of the three dates is in range. mType carries the matching label into
                ' the title.
                Select Case DBType
                    Case EnumClass.DataBaseTypeEnum.SQLSERVER
                        Select Case reportFor
                            Case 1
                                ' SQL Server bounds run from 00:00:00 on the start day to 23:59:59
                                ' on the end day so rows with a time part on either boundary day
                                ' are included.
                                strsql += " and USP.EntryDate between '" & GetDateStringForSQL(FromDate) & " 00:00:00' and '" & GetDateStringForSQL(ToDate) & " 23:59:59' "
                                mType = "Request"
                            Case 2
                                strsql += " and USP.AuthoDate between '" & GetDateStringForSQL(FromDate) & " 00:00:00' and '" & GetDateStringForSQL(ToDate) & " 23:59:59' "
                                mType = "Approval"
                            Case 3
                                strsql += " and USP.ResetDate between '" & GetDateStringForSQL(FromDate) & " 00:00:00' and '" & GetDateStringForSQL(ToDate) & " 23:59:59' "
                                mType = "Reset"
                            Case 4
                                strsql += " and USP.EntryDate between '" & GetDateStringForSQL(FromDate) & " 00:00:00' and '" & GetDateStringForSQL(ToDate) & " 23:59:59' "
                                strsql += " and USP.AuthoDate is null  "
                                mType = "Request Not Approved "
                            Case 5
                                strsql += " and USP.AuthoDate between '" & GetDateStringForSQL(FromDate) & " 00:00:00' and '" & GetDateStringForSQL(ToDate) & " 23:59:59' "
                                strsql += " and USP.ResetDate is null  "
                                mType = "Request Approved Not Reseted"
                            Case Else
                                strsql += " and ((USP.EntryDate between '" & GetDateStringForSQL(FromDate) & " 00:00:00' and '" & GetDateStringForSQL(ToDate) & " 23:59:59') "
                                strsql += " or (USP.AuthoDate between '" & GetDateStringForSQL(FromDate) & " 00:00:00' and '" & GetDateStringForSQL(ToDate) & " 23:59:59') "
                                strsql += " or (USP.ResetDate between '" & GetDateStringForSQL(FromDate) & " 00:00:00' and '" & GetDateStringForSQL(ToDate) & " 23:59:59')) "
                                mType = "ALL"
                        End Select
                    ' Oracle compares each date column rendered as dd-Mon-yyyy text against the
                    ' two strings from GetDateStringForSQL instead of adding time bounds.
                    Case EnumClass.DataBaseTypeEnum.Oracle
                        Select Case reportFor
                            Case 1
                                strsql += " and to_char(USP.EntryDate,'dd-Mon-yyyy') between '" & GetDateStringForSQL(FromDate) & "' and '" & GetDateStringForSQL(ToDate) & "' "
                                mType = "Request"
                            Case 2
                                strsql += " and to_char( USP.AuthoDate,'dd-Mon-yyyy') between '" & GetDateStringForSQL(FromDate) & "' and '" & GetDateStringForSQL(ToDate) & "' "
                                mType = "Approval"
                            Case 3
                                strsql += " and to_char(USP.ResetDate,'dd-Mon-yyyy') between '" & GetDateStringForSQL(FromDate) & "' and '" & GetDateStringForSQL(ToDate) & "' "
                                mType = "Reset"
                            Case 4
                                strsql += " and to_char(USP.EntryDate,'dd-Mon-yyyy') between '" & GetDateStringForSQL(FromDate) & "' and '" & GetDateStringForSQL(ToDate) & "' "
                                strsql += " and USP.AuthoDate is null  "
                                mType = "Request Not Approved "
                            Case 5
                                strsql += " and to_char(USP.AuthoDate,'dd-Mon-yyyy') between '" & GetDateStringForSQL(FromDate) & "' and '" & GetDateStringForSQL(ToDate) & "' "
                                strsql += " and USP.ResetDate is null  "
                                mType = "Request Approved Not Reseted"
                            Case Else
                                strsql += " and ((to_char(USP.EntryDate,'dd-Mon-yyyy') between '" & GetDateStringForSQL(FromDate) & "' and '" & GetDateStringForSQL(ToDate) & "') "
                                strsql += " or (to_char(USP.AuthoDate,'dd-Mon-yyyy') between '" & GetDateStringForSQL(FromDate) & "' and '" & GetDateStringForSQL(ToDate) & "') "
                                strsql += " or (to_char(USP.ResetDate,'dd-Mon-yyyy') between '" & GetDateStringForSQL(FromDate) & "' and '" & GetDateStringForSQL(ToDate) & "')) "
                                mType = "ALL"
                        End Select
                End Select
                ' Rows come out grouped by user code, so several resets for one user print
                ' together.
                strsql += " order by USP.Code"
                ' Dates are formatted with the en-US culture so the month abbreviation stays in
                ' English whatever the thread culture is. The title is set before the query runs,
                ' so an empty result still leaves this loaded report unused.
                CType(cls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Forgot Password Report (" & mType & ")" & " Period Of " & FromDate.ToString("dd-MMM-yyyy", New Globalization.CultureInfo("en-US")) & _
                    " To " & ToDate.ToString("dd-MMM-yyyy", New Globalization.CultureInfo("en-US")) & _
                    " As on " & mworkingdate.ToString("dd-MMM-yyyy", New Globalization.CultureInfo("en-US"))
            Else
                Return Nothing
            End If
            ' The final SQL text is written to the log before execution, which lets a failed or
            ' empty run be checked against the exact query.
            AddToLog("GetForgotPassword", strsql)

            dtMain = OpenDataTable(strsql)
            ' Unlike the title, the header and user texts here are set outside any inner Try, so a
            ' missing text object fails the whole call through the outer handler.
            If dtMain.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                cls.m_Report.Database.Tables(0).SetDataSource(dtMain)
                CType(cls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(cls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True
                Return (cls.m_Report)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetForgotPassword", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Lists blacklisted-name records for customers on one transaction date, adding the opening
    ''' operator's and the customer's supervisor's alphacodes, and returns report 13518.
    ''' </summary>
    Public Function GetBlackListedCustomerOpened(ByRef BlnData As Boolean, ByVal mvrFromdate As Date, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, terminalid As Integer, userid As String, Optional ByVal mShowSecondDate As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mvrSqlstr As New StringBuilder
        Dim mvrRepTitle As String
        Dim cls As New clsCallReport
        Dim dttable As New DataTable
        Try
            If cls.GetReport(13518, , True) = True Then

                ' trndate is matched by equality to a single date string, so only records dated
                ' exactly mvrFromdate are returned.
                mvrSqlstr.Append("select b.*,b.BlackListedRemarks as Remarks,(select  alphacode from users u1 where  u1.code =b.opr ) as Operator, (select  alphacode from users u1 where  u1.code =c.supervisor ) as supervisor from  BlackListByName b  inner join customer c on b.custno =c.code and trndate = '" & GetDateStringForSQL(mvrFromdate) & "'")

                ' The head office branch code sees every branch; any other branch code restricts
                ' rows to that branch.
                If mBranchCode <> HOBRANCHCODE Then
                    mvrSqlstr.Append(" and b.branchcode =" & mBranchCode)
                End If

                mvrSqlstr.Append(" ORDER BY b.CustNo")

                mvrRepTitle = "BlackListed customer Open By Users On " & mvrFromdate.ToString("dd/MM/yyyy") & " as On " & mWorkingDate.ToString("dd/MM/yyyy")

                AddToLog("GetBlackListedCustomerOpened", mvrSqlstr.ToString)
                dttable = OpenDataTable(mvrSqlstr.ToString)
                ' Returning Nothing here still runs the Finally block, which releases the table
                ' and the clsCallReport reference.
                If dttable.Rows.Count <= 0 Then
                    BlnData = False
                    Return Nothing
                Else
                    cls.m_Report.Database.Tables(0).SetDataSource(dttable)
                    ' Header writes are wrapped so a missing text object leaves the bound report
                    ' intact.
                    Try
                        CType(cls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBkName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(cls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mvrRepTitle
                        CType(cls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                        CType(cls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Date.Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                    Catch

                    End Try

                End If

            Else
                BlnData = False
                Return Nothing
            End If

            BlnData = True
            Return (cls.m_Report)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBlackListedCustomerOpened", g_modName)
        Finally
            ' The Finally block runs on every exit, including the error path, clearing and
            ' disposing the local table; cls is only set to Nothing, and the already returned
            ' report object is unaffected by that.
            If dttable IsNot Nothing Then
                dttable.Clear()
                dttable.Dispose()
                dttable = Nothing
            End If
            cls = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists authorised loan transactions with their principal, interest, penal and charge splits
    ''' for an inclusive account number range and returns report 13519.
    ''' </summary>
    Public Function GetLoanTransRegister(ByRef blnData As Boolean, ByVal StAcNo As Double, ByVal EndAcNo As Double, ByVal BranchID As Double, ByVal userid As String, ByVal terminalid As Integer, ByVal WorkingDate As Object) As CrystalDecisions.CrystalReports.Engine.ReportDocument


        Dim mSqlstr As New StringBuilder
        Dim mDt As New DataTable
        Dim cls As New clsCallReport
        Try
            If cls.GetReport(13519, , True) = True Then
                mSqlstr.Append(" select a.acno,a.name,d.crdr,d.amount,d.trndate,l.recprinciple,l.recinterest,l.recpenal,l.reccharges ")
                mSqlstr.Append(" from dailytransactions d ")
                ' Each daily transaction is paired with its loan detail row through account, date
                ' and the dailyauto link, and only crdr values below 4 are kept.
                mSqlstr.Append(" inner join trnloandetails l on d.acno = l.acno and d.trndate = l.trndate and d.auto = l.dailyauto and d.crdr < 4 ")
                ' A null status is treated as 0, so rows with no status and rows with status 0
                ' both pass, provided they are authorised.
                mSqlstr.Append(" and " & GetIsNullForSQL() & "(d.status,0)=0 and d.authorised=1 ")
                mSqlstr.Append(" inner join accounts a on d.acno = a.acno ")
                ' The account range is inclusive; StAcNo and EndAcNo are Doubles concatenated
                ' straight into the SQL text.
                mSqlstr.Append(" and a.acno between " & StAcNo & " and " & EndAcNo)
                mSqlstr.Append(" order by d.acno")


                mDt = OpenDataTable(mSqlstr.ToString)
                If mDt.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                Else
                    cls.m_Report.Database.Tables(0).SetDataSource(mDt)
                    Try
                        CType(cls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(cls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Transaction Register From A/c No " & StAcNo & " To " & EndAcNo & " As On " & CDate(WorkingDate).ToString("dd/MM/yyyy")
                        CType(cls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                    Catch
                    End Try

                End If
            End If
            blnData = True
            Return (cls.m_Report)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanTransRegister", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Lists imported NEFT/RTGS file transactions for an import-date range; pforUpdAcno selects
    ''' between all transactions (report 13521) and only those whose account was updated to a
    ''' different one (report 13520).
    ''' </summary>
    Public Function GetNEFTRTGSFileDet(ByRef blndata As Boolean, ByVal Fromdate As DateTime, ByVal ToDate As DateTime, ByVal pforUpdAcno As Boolean, mBranchCode As Integer, mWorkingDate As Object, userid As String, terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim cls As New clsCallReport
        Dim dt As New DataTable
        Dim reporid As EnumClass.ReportId
        Dim mSql As String
        Try

            If pforUpdAcno Then
                ' The extra condition keeps rows where the uploaded account text differs from the
                ' updated account number cast to varchar(13), i.e. transactions posted to a
                ' corrected account.
                mSql = "select r.ImpDate,r.Filename,r.totalRec,t.Acno,t.updacno,t.name,a.name as OrgName,settlementdate,senderDate,trndate,u.alphacode,u.name as Username,isnull(voucherposted,0) as voucherposted,Amount,senderifsc,sendername,tdbatchnumber,fileid " & _
                        "from RTGSNEFTInFileDetails r,RTGSNEFTInTrn  t,users u,accounts a where r.auto = t.fileid and u.code =r.processedby and a.acno =t.updacno  and t.acno <> cast(updacno as varchar(13))  and cast(convert(varchar(10),r.impdate,101) as date) " & _
                         " between '" & GetDateStringForSQL(Fromdate) & "' and '" & GetDateStringForSQL(ToDate) & "' "

                ' The report id is chosen here and used only after the query returns rows, so the
                ' layout is never loaded for an empty result.
                reporid = CType(13520, EnumClass.ReportId)
            Else

                mSql = "select r.ImpDate,r.Filename,r.totalRec,t.Acno,t.updacno,t.name,a.name as OrgName,settlementdate,senderDate,trndate,u.alphacode,u.name as Username,isnull(voucherposted,0) as voucherposted,Amount,senderifsc,sendername,tdbatchnumber,fileid " & _
                       " from RTGSNEFTInFileDetails r,RTGSNEFTInTrn  t,users u,accounts a where r.auto = t.fileid and u.code =r.processedby and a.acno =t.updacno  and cast(convert(varchar(10),r.impdate,101) as date) " & _
                       " between '" & GetDateStringForSQL(Fromdate) & "' and '" & GetDateStringForSQL(ToDate) & "' "
                reporid = CType(13521, EnumClass.ReportId)
            End If
            ' The log entry uses the label getAccessLog, so searches for this report's SQL must
            ' use that name.
            AddToLog("getAccessLog", mSql)

            dt = OpenDataTable(mSql)

            ' On no rows the function exits returning Nothing and leaves blndata as the caller
            ' passed it, since it is never assigned on this path.
            If dt.Rows.Count <= 0 Then
                Exit Function
            End If

            If cls.GetReport(reporid, , True) = True Then
                cls.m_Report.Database.Tables(0).SetDataSource(dt)
                Try
                    ' The title wording follows the same flag that chose the query and report id.
                    If pforUpdAcno Then
                        CType(cls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " NEFT/RTGS File Upload with Invalid A/c Updation for date between " & Fromdate.ToString("dd/MM/yyyy") & " and " & ToDate.ToString("dd/MM/yyyy") & " as on " & CDate(mWorkingDate).ToString("dd/MM/yyyy")
                    Else
                        CType(cls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " NEFT/RTGS File Upload Transaction for date between " & Fromdate.ToString("dd/MM/yyyy") & " and " & ToDate.ToString("dd/MM/yyyy") & " as on " & CDate(mWorkingDate).ToString("dd/MM/yyyy")
                    End If

                    CType(cls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(cls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & "/" & terminalid
                    ' The system date text lives in the page footer area, unlike the other texts,
                    ' which sit in the page header.
                    CType(cls.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Date.Today.ToString("dd/MM/yyyy") & " Time : " & Date.Now.ToString("HH:mm")
                Catch
                End Try

            Else
                ' If the chosen layout cannot be loaded, Nothing is returned and blndata is again
                ' left as passed in.
                Return Nothing
            End If

            blndata = True
            Return (cls.m_Report)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNEFTRTGSFileDet", g_modName)
        End Try

    End Function

End Class
