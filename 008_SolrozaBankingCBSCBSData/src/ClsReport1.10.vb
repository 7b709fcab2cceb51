' Builds Crystal Reports documents from SQL assembled at run time. One report lists authorised
' transactions passed by given supervisors over a date range. The other is an IBC register
' filtered by type, number, year, account, amount, date and bank or branch. Each public function
' loads a template through clsCallReport.GetReport, runs its query with OpenDataTable, logs the
' SQL and binds the DataTable to the report's first table. It then fills header and footer text
' objects. GetSupervisorList normalises the supervisor list that GetPassedBy places inside its SQL
' IN clauses; errors are rethrown wrapped by LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData.basCentral
Imports Solroza.Banking.CBS.Functions.basGeneral
Imports Solroza.Banking.CBS.Enums


Partial Public Class ClsReport1
    Inherits clsCommon
#Region "Variables"

#End Region

#Region "Datamembers"

#End Region


#Region "Functions"
    ''' <summary>
    ''' Returns the transactions report for the branch and date range, with one row per authorised,
    ''' non-cancelled transaction whose supervisor is in mUserId. Returns Nothing when template 88
    ''' cannot be loaded.
    ''' </summary>
    Public Function GetPassedBy(ByVal mUserId As String, ByVal mUser As String, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, ByVal fromDate As Date, ByVal toDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSql As String = ""
        Dim adoTemp As New DataTable
        Dim cllReport As New clsCallReport
        Dim mSql1 As String = ""
        ' Computed before the Try, so it is not wrapped by LANVOVEXError. For example, " 5, 'ab' "
        ' becomes 5,'ab', ready to drop between the parentheses of an IN clause.
        Dim mSupervisors As String = GetSupervisorList(mUserId)
        Try

            ' The template is loaded before any query runs, so a failed load costs no database
            ' work.
            If Not cllReport.GetReport(88, EnumClass.RptFileTypeEnum.frptFileTypeNormalReportOnPaper, True) Then Return Nothing

            ' Picks the row source. If neither date is the working date, only the month table is
            ' used. If toDate is the working date but fromDate is not, the month table is unioned
            ' with dailytransactions. In every other case, including fromDate equal to the working
            ' date, only dailytransactions is used.
            If fromDate <> mWorkingDate And toDate <> mWorkingDate Then
                ' The table name is derived from fromDate alone.
                mSql1 = GetTrnMonthTableName(fromDate, True)

            ElseIf fromDate <> mWorkingDate And toDate = mWorkingDate Then
                mSql1 = GetTrnMonthTableName(fromDate, True)

                ' Wraps the month table in a derived table aliased d by the outer query. Both
                ' halves of the UNION must list the same columns in the same order.
                mSql1 = "(Select auto,acno,trndate,branchcode,crdr,amount,supervisor,type,operator,status,authorised,entrytime,AuthorisationTime from " & mSql1 & " where branchcode=" & CStr(mBranchCode) & " and trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' and " & GetIsNullForSQL() & "(status,0) = 0 and authorised = 1 and supervisor in (" & mSupervisors & ")"
                ' This half has no trndate filter; the outer query's date range restricts it. The
                ' trailing parenthesis closes the derived table opened above.
                mSql1 = mSql1 & " union select auto,acno,trndate,branchcode,crdr,amount,supervisor,type,operator,status,authorised,entrytime,AuthorisationTime from dailytransactions where  branchcode=" & CStr(mBranchCode) & " and " & GetIsNullForSQL() & "(status,0) = 0 and authorised = 1 and supervisor in (" & mSupervisors & ") ) "

            Else
                mSql1 = "dailytransactions"
            End If

            ' Type 1 uses SQL Server forms: alias = expression, + concatenation and IsNull. Type 2
            ' uses Oracle forms: || and nvl. Any other value leaves mSql empty. The init column is
            ' the supervisor's alphacode followed by the operator's.
            If SqP.RDBMSType = 1 Then
                mSql = "select d.auto as voucher,a.alphacode as alphacode,d.acno as acn, dw= d.crdr ,s.name as name, b.name as trntype,d.amount,init = u2.alphacode + ' ' + u1.alphacode,   d.trndate,d.entrytime,d.AuthorisationTime  from " & mSql1 & " d,accounttype a,accounts s,users u1,users u2, transactiontype b  where d.acno = s.acno and s.actype = a.code And a.CurrencyCode=s.CurrencyCode and d.supervisor in (" & mSupervisors & ") and d.type = b.code and d.operator = u1.code and d.supervisor = u2.code  and d.branchcode=" & CStr(mBranchCode) & " and IsNull(d.status,0) = 0 and d.authorised = 1 "
                mSql = mSql & " and d.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'"
                mSql = mSql & " order by trndate,voucher "
            ElseIf SqP.RDBMSType = 2 Then
                mSql = "select d.auto as voucher,a.alphacode as alphacode,d.acno as acn, d.crdr as dw ,s.name as name, b.name as trntype,d.amount,u2.alphacode || ' ' || u1.alphacode as init,  d.trndate,d.entrytime,d.AuthorisationTime  from " & mSql1 & " d,accounttype a,accounts s,users u1,users u2, transactiontype b  where d.acno = s.acno and s.actype = a.code And s.CurrencyCode=a.CurrencyCode and d.supervisor in (" & mSupervisors & ") and d.type = b.code and d.operator = u1.code and d.supervisor = u2.code  and d.branchcode=" & CStr(mBranchCode) & " and nvl(d.status,0) = 0 and d.authorised = 1 "
                mSql = mSql & " and d.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' "
                mSql = mSql & " order by trndate,voucher "
            End If
            ' The log entry is written only after the query succeeds, so a failing statement is
            ' not logged here.
            adoTemp = OpenDataTable(mSql, "", True)
            AddToLog("GetPassedBy", mSql)
            ' The main report section and the UserSummary subreport both read the same DataTable.
            cllReport.m_Report.Database.Tables(0).SetDataSource(adoTemp)
            ' Missing or renamed report objects are ignored so the bound report is still returned.
            ' Because the subreport binding sits inside this block, a failure on any text object
            ' leaves UserSummary unbound.
            Try
                CType(cllReport.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' The title shows dates as dd/MM/yyyy, while the footer below shows the working
                ' date as dd/MMM/yyyy.
                CType(cllReport.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "List of Transactions Taken/Passed By The Users (" & mUser & " ) From Date " & fromDate.ToString("dd/MM/yyyy") & " To " & toDate.ToString("dd/MM/yyyy")
                CType(cllReport.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserID & " / " & TerminalId

                CType(cllReport.m_Report.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                cllReport.m_Report.Subreports("UserSummary").Database.Tables(0).SetDataSource(adoTemp)
            Catch ex As Exception

            End Try
            Return cllReport.m_Report


        Catch ex As Exception
            ' Any other failure, including query errors, is wrapped with the method name and
            ' module and rethrown.
            Throw LANVOVEXError(ex, ",GetPassedBy", g_modName, True)

        End Try
    End Function
    ''' <summary>
    ''' mIBCRegister (1 to 8) selects the register kind, date column and status filter. mOptions (1
    ''' to 4) selects the receiving-bank scope. mGroup = 1 shows the group header. blndata is set to
    ''' True when a report with rows is returned and to False when the query finds nothing. Other
    ''' early returns leave it unchanged.
    ''' </summary>
    Public Function GetIBCRegister(ByRef blndata As Boolean, ByVal mIBCRegister As Short, ByVal mStartIBCType As Short, ByVal mEndIBCType As Short, ByVal mStartIBCYear As Short, ByVal mEndIBCYear As Short, ByVal mStartIBCNumber As Double, ByVal mEndIBCNumber As Double, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mStartDate As Object, ByVal mEndDate As Object, ByVal mOptions As Short, ByVal mStartAmount As Double, ByVal mEndAmount As Double, ByVal mGroup As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mStartBank As String = "", Optional ByVal mEndBank As String = "", Optional ByVal mStartBranch As String = "", Optional ByVal mEndBranch As String = "", Optional ByVal PartyWise As Boolean = False, Optional ByVal iFromAcceptor As String = "", Optional ByVal iToAcceptor As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim cllReport As New clsCallReport
        Dim adoTemp As New DataTable

        Dim mSql As String = ""
        Dim str As String = ""
        ' Holds the null-replacement function name, used below as strName(column, default).
        Dim strName As String = GetIsNullForSQL()
        Dim mStr As String

        Try
            ' Only 0 and values above 8 are rejected here.
            If mIBCRegister = 0 Or mIBCRegister > 8 Then Return Nothing
            If mOptions = 0 Or mOptions > 4 Then Return Nothing

            mSql = "select a.PartyReturnDate, a.DueDate, a.DraweeName as SenderName,(" & strName & "(a.Draweeaddress1,'') "
            ' The sender address is the three address lines joined with spaces, each null turned
            ' into an empty string. Oracle needs || where other databases use +.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                mSql = mSql & "  || ' ' || " & strName & "(a.Draweeaddress2,'') || ' ' || " & strName & "(a.Draweeaddress3,'')) "

            Else
                mSql = mSql & "  + ' ' + " & strName & "(a.Draweeaddress2,'') + ' ' + " & strName & "(a.Draweeaddress3,'')) "
            End If
            mSql = mSql & " as SenderAddress, a.ibctype, a.ibcnumber, a.ibcdate, a.billnumber, a.billdate, a.billamount, "
            mSql = mSql & " a.lrnumber,  a.lrdate, a.acceptorname, a.acceptoraddress1, a.acceptoraddress2, "
            mSql = mSql & "a.acceptoraddress3,  a.partyname,a.realisedate, "
            ' The left joins keep IBC rows that have no account, no IccReceive row with bill type
            ' 45 matching number, year and branch, or no English return reason. billscontrol is
            ' joined in the WHERE clause on ibctype, so rows without a matching code are dropped.
            mSql = mSql & " a.remmittancedate, " & _
                " a.sbassbank,a.sbassbranch,a.fromaddress1,a.fromaddress2,a.fromaddress3,a.fromcity, " & _
                " a.frompincode,a.transportname, a.goodsdetail, a.goodsvalue, a.hundy, a.hundydate, " & _
                "a.chqddnumber,a.chqddamount, " & _
                " a.recdate as recchqdddate,remtchqdddate,remtamount,a.exchange, a.reccommission, " & _
                " a.recpostage,  a.despetchdate,a.overduedate,a.cformcharges,a.custodycharges,a.othercharges, " & _
                " a.overdueintererst,a.rebateamount,a.negotiablecharges,a.fromname,a.remmittancebank,  remmittancebranch," & _
                "a.frombank,a.duedatecalfrom,a.partyremark," & _
                "b.callingcode, " & _
                " a.condition1 , a.condition2, a.condition3, a.condition4, a.condition5, a.recbank, a.status,ac.CurrencyCode," & strName & "(ic.BankName,'') as BankName , " _
                & strName & "(ic.SendBranchName,'') as BranchName , " & strName & "(ic.ChequeNumber,'') as DDNo ,ic.ChequeDate as DdDate,a.recchqdate,rr.reasonhead  " _
                & " from ibc a left outer join Accounts ac  on a.acno=ac.acno Left Outer Join IccReceive ic on a.IbcNumber = ic.IccNo  and ic.BillType = 45 and a.ibcYear = ic.billYear and a.BranchCode = ic.BranchCode left outer join returnreason rr on a.returnreason=rr.code and rr.langid='en-US' , billscontrol b" & _
                " where  a.branchCode = " & CStr(mBranchCode) & " and " & _
                " a.ibctype = b.Code  and ibctype between " & CStr(mStartIBCType) & " and " & CStr(mEndIBCType) & _
                " and ibcnumber between " & CStr(mStartIBCNumber) & " and " & CStr(mEndIBCNumber) & _
                " and ibcyear between " & CStr(mStartIBCYear) & " and " & CStr(mEndIBCYear) & " " & _
                " and billamount between " & CStr(mStartAmount) & " and " & CStr(mEndAmount)

            ' Date filter by register: 3 matches ibcdate or remittance date, 6 matches ibcdate or
            ' recchqdate, 8 uses overduedate, and every other register uses ibcdate.
            If mIBCRegister = 3 Then
                mSql = mSql & " and ( (a.ibcdate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "') " & " OR " & " (a.RemmittanceDate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "') ) "
            ElseIf mIBCRegister = 6 Then
                mSql = mSql & " and ( (a.ibcdate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "') " & " OR " & " (a.recchqdate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "') ) "
            ElseIf mIBCRegister = 8 Then
                mSql = mSql & " and a.overduedate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "' "
            Else
                mSql = mSql & " and a.ibcdate between '" & GetDateStringForSQL(mStartDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "' "
            End If

            ' Registers 1, 5, 6 and 8 also keep IBCs whose account number is null; the others
            ' require the account to fall in the range.
            Select Case mIBCRegister
                Case 1, 5, 6, 8
                    mSql = mSql & " and ((a.acno between " & CStr(mStartAcNo) & " and " & CStr(mEndAcNo) & ") or a.acno is null) "
                Case Else
                    mSql = mSql & " and a.acno between " & CStr(mStartAcNo) & " and " & CStr(mEndAcNo)
            End Select

            ' Branch or bank ranges apply only when both bounds are non-blank, with embedded
            ' quotes doubled. Options 3 and 4 add nothing at this point.
            Select Case mOptions
                Case 1  ' ****** OWn Branch
                    If Not (Trim(mStartBranch) = "") And Not (Trim(mEndBranch) = "") Then
                        mSql = mSql & " and a.sbassbranch between '" & Replace(mStartBranch, "'", "''") & "' and '" & Replace(mEndBranch, "'", "''") & "' "
                    End If

                Case 2  '***** For Bank
                    If Not (Trim(mStartBank) = "") And Not (Trim(mEndBank) = "") Then
                        mSql = mSql & " and a.sbassbank between '" & Replace(mStartBank, "'", "''") & "' and '" & Replace(mEndBank, "'", "''") & "' "
                    End If
                Case 3

                Case 4  '***** All
            End Select

            ' Adds the register's status filter and sets the title text. Registers 3 and 4 use
            ' identical filters and differ only in title.
            Select Case mIBCRegister
                Case 1
                    mSql = mSql & " and " & strName & "(a.status,0) <> 9 "
                    str = "IBC Entry Register "
                Case 2
                    mSql = mSql & " and " & strName & "(a.ischqrealised,0) = 1 and " & strName & "(a.status,0) =13 "
                    str = "IBC Realised Register "
                Case 3  'IBC Remittance Register
                    mSql = mSql & " and " & strName & "(a.ischqremitted,0) = 1 and " & strName & "(a.status,0) =13 "
                    str = "IBC Remittance Register "
                Case 4  'IBC Despatch Register
                    mSql = mSql & " and " & strName & "(a.ischqremitted,0) = 1 and " & strName & "(a.status,0) =13 "
                    str = "IBC Despatched Register "
                Case 5
                    mSql = mSql & " and a.isbookingauthorised = 1 and " & strName & "(a.ischqrealised,0) = 0 and " & strName & "(a.ischqreceived,0) = 0"
                    mSql = mSql & " and " & strName & "(a.status,0) not in (7,9) "
                    ' The acceptor range applies only to register 5 and only when both bounds are
                    ' non-empty.
                    If Not (iFromAcceptor = "") And Not (iToAcceptor = "") Then
                        mSql = mSql & " And a.acceptorname Between '" & Replace(iFromAcceptor, "'", "''") & "' And '" & Replace(iToAcceptor, "'", "''") & "'"
                    End If
                    str = "Booked But Cheque Not Received Register"
                Case 6
                    mSql = mSql & " and a.isbookingauthorised = 1 and " & strName & "(a.ischqrealised,0) = 0 and a.ischqreceived = 1"
                    str = "Cheque Received But Not Realised Register "
                Case 7
                    mSql = mSql & " and a.ischqrealised = 1 and " & strName & "(a.ischqremitted,0) = 0 "
                    str = "IBC Realised But Not Remitted Register "
                Case 8
                    mSql = mSql & " and a.status=7 "
                    str = "IBC Return Register "
            End Select

            ' Summary of the filter ranges, appended to the title. CDate throws if the date
            ' objects are not convertible, and the outer Catch wraps that error.
            mStr = " ICC Type : " & CStr(mStartIBCType) & " And " & CStr(mEndIBCType) & _
                ", Year : " & CStr(mStartIBCYear) & " And " & CStr(mEndIBCYear) & _
                ", ICC No : " & CStr(mStartIBCNumber) & " And " & CStr(mEndIBCNumber) & _
                ", A/c No : " & CStr(mStartAcNo) & " And " & CStr(mEndAcNo) & _
                ", ICC Date : " & CDate(mStartDate).ToString("dd/MM/yyyy") & _
                " And " & CDate(mEndDate).ToString("dd/MM/yyyy") & _
                ", Amount : " & mStartAmount.ToString("0.00") & _
                " And " & mEndAmount.ToString("0.00")

            ' Must run last because each case ends the statement with ORDER BY. Option 1 requires
            ' recbank 999998, option 2 requires recbank 99 and recbranch 1, option 3 requires
            ' recbank 99, and option 4 adds no bank condition.
            Select Case mOptions
                Case 1
                    mSql = mSql & " And a.recbank = 999998 order by a.ibcnumber"
                    str = str & " (Own Branch) Branch : " & Trim(mStartBranch) & " And " & Trim(mEndBranch)
                Case 2
                    str = str & " (Bank) Bank : " & Trim(mStartBank) & " And " & Trim(mEndBank)
                    mSql = mSql & " and a.recbank=99  and a.recbranch =1 order by a.ibcnumber"
                Case 3
                    mSql = mSql & " And a.recbank=99 order by a.ibcnumber"
                    str = str & " (Other Bank) Bank : " & Trim(mStartBank) & " And " & Trim(mEndBank)
                Case 4
                    mSql = mSql & " order by a.ibcnumber"
                    str = str & " (All) Bank : " & Trim(mStartBank) & " And " & Trim(mEndBank)
            End Select

            ' The query runs before the template loads, so a failed GetReport below returns
            ' Nothing after the query and leaves blndata unchanged.
            adoTemp = OpenDataTable(mSql, "", True)
            AddToLog("GetIBCRegister", mSql)
            ' Template 95 serves every register except 5. Register 5 uses 96, or 10294 with the
            ' Excel file type when PartyWise is set, and that case also replaces the title prefix.
            Select Case mIBCRegister
                Case 1, 2, 3, 4, 6, 7, 8
                    If Not cllReport.GetReport(95, EnumClass.RptFileTypeEnum.frptFileTypeNormalReportOnPaper, True) Then Return Nothing
                Case 5
                    If PartyWise = False Then
                        If Not cllReport.GetReport(96, EnumClass.RptFileTypeEnum.frptFileTypeNormalReportOnPaper, True) Then Return Nothing
                    Else
                        str = "Partywise List of Pending IBC Number For Realization "
                        If Not cllReport.GetReport(10294, EnumClass.RptFileTypeEnum.frptFileTypeExcel, True) Then Return Nothing
                    End If
            End Select

            ' An empty result returns Nothing with blndata False even though the template was
            ' loaded.
            If adoTemp.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            With cllReport.m_Report
                .Database.Tables(0).SetDataSource(adoTemp)
                Try
                    ' Only non-5 templates get the group-header toggle and the RepOption formula,
                    ' which receives the register number (e.g. "6").
                    If mIBCRegister <> 5 Then
                        If mGroup = 1 Then
                            .ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                        Else
                            .ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                        End If
                        .DataDefinition.FormulaFields("RepOption").Text = CStr(mIBCRegister)
                    End If
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' CStr formats the working date by the current culture, unlike the fixed
                    ' formats used in GetPassedBy.
                    CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & CStr(mWorkingDate) & "   " & TimeOfDay.ToString("HH:mm")
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = str & mStr
                Catch ex As Exception
                End Try
            End With
            ' Reached only when rows were bound, whether or not the text objects above were set.
            blndata = True
            Return cllReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIBCRegister", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Splits on commas, trims each part and skips blanks. Integer parts are re-rendered through
    ''' Long, so "007" becomes 7. Anything else becomes a quoted SQL literal with embedded quotes
    ''' doubled. For example, " 12, 'ab',x'y " yields 12,'ab','x''y'. Nothing yields an empty
    ''' string.
    ''' </summary>
    Private Function GetSupervisorList(ByVal mUserId As String) As String
        Dim mItems As New System.Collections.Generic.List(Of String)
        If mUserId Is Nothing Then Return ""
        For Each mPart As String In mUserId.Split(","c)
            Dim mItem As String = mPart.Trim()
            Dim mNum As Long
            If mItem = "" Then Continue For
            If Long.TryParse(mItem, mNum) Then
                mItems.Add(CStr(mNum))
            Else
                If mItem.Length >= 2 AndAlso mItem.StartsWith("'") AndAlso mItem.EndsWith("'") Then
                    ' An already quoted part is unwrapped and its doubled quotes undone first, so
                    ' it is not quoted twice. For example, 'o''k' becomes o'k and is re-emitted as
                    ' 'o''k'.
                    mItem = mItem.Substring(1, mItem.Length - 2).Replace("''", "'")
                End If
                mItems.Add("'" & mItem.Replace("'", "''") & "'")
            End If
        Next
        Return String.Join(",", mItems.ToArray())
    End Function
#End Region
End Class
