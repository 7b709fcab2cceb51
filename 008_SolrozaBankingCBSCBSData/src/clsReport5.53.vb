' Builds two loan-account reports as Crystal Reports documents: interest-rate lock or unlock
' records, and account recovery assignments. Each method loads a report template through
' clsCallReport, builds a SQL query from an account-number range plus a branch filter, and logs
' the query before running it. The resulting table becomes the report's first data source, and the
' header and footer text objects are filled in. The caller gets the ready ReportDocument with
' blnData set to True, or Nothing when the template fails to load or no rows match.
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Text
Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport5
    Inherits clsCommon


    ''' <summary>
    ''' lockUnlock = 1 selects lock records; any other value selects unlock records.
    ''' </summary>
    Public Function GetIntRateLockList(ByRef blnData As Boolean, ByVal lockUnlock As Short, ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, ByVal fromDate As Date, ByVal toDate As Date, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim m_Report As New clsCallReport
        Dim rptDataSet As DataTable
        Dim sql As StringBuilder
        Dim strTitle As String
        Dim branchCondn As String

        sql = New StringBuilder

        branchCondn = ""

        Try
            ' Only branches other than HOBRANCHCODE are filtered by branch. For that code, every
            ' branch within the account range is reported.
            If mBranchCode <> HOBRANCHCODE Then
                branchCondn = " and a.branchcode =" & mBranchCode
            End If

            ' If the template fails to load, the method returns Nothing before blnData is set, so
            ' blnData keeps whatever value the caller passed in.
            If m_Report.GetReport(10196, RptFileTypeEnum.CrystalReport, True) = False Then GetIntRateLockList = Nothing : Exit Function

            If lockUnlock = 1 Then

                strTitle = "Interest Rate Lock Report For A/c No From : " & dblStAcNo & " To " & dblEnAcNo
                ' Lock records need Status 0 and a LockDate in range. For example, with branch 12
                ' the filter becomes " and a.branchcode =12 and IR.Status = 0 and IR.Authorised =
                ' 1 and IR.LockDate between ...".
                branchCondn = branchCondn + " and IR.Status = 0 and IR.Authorised = 1 and IR.LockDate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'"

            Else

                strTitle = "Interest Rate UnLock Report For A/c No From : " & dblStAcNo & " To " & dblEnAcNo
                ' Unlock records need Status 9 and are filtered on UnLockDate. Both branches also
                ' require Authorised = 1.
                branchCondn = branchCondn + " and IR.Status = 9 and IR.Authorised = 1 and IR.UnLockDate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "'"

            End If

            ' The EN-US culture keeps the month abbreviation in English whatever the machine's
            ' culture is.
            strTitle = strTitle + ", As on Date : " & mWorkingDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))

            ' Resetting Length empties the builder, so the query starts from a blank string.
            sql.Length = 0
            ' Both date columns are aliased LockDate, so the report template reads one field name
            ' in lock and unlock mode.
            sql.Append(" select A.CustomerNumber,A.AcNo,A.AcType,AC.AccountName,A.Name,LD.Principle," & IIf(lockUnlock = 1, "IR.LockDate", "IR.UnLockDate") & " LockDate,IR.Remarks, ")
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' Each subquery takes Rate1 from the account's IntRateMaster row with the highest
                ' Auto for that rate type. Rate type 2 is returned as DebitRate and rate type 3 as
                ' PenalRate.
                sql.Append(" (select Rate1 from IntRateMaster i1 where AcNo=A.AcNo and RateType=2 and auto = (Select Max(Auto) From IntRateMaster i2 where i1.acno = i2.acno and i1.ratetype= i2.RateType)) DebitRate,  (select Rate1 from IntRateMaster i1 where AcNo=A.AcNo and RateType=3 and auto = (Select Max(Auto) From IntRateMaster i2 where i1.acno = i2.acno and i1.ratetype= i2.RateType)) PenalRate,LockOperator,UnLockOperator,U.AlphaCode ")
            Else
                ' These subqueries get the same latest-Auto row as the Oracle form, using TOP 1
                ' with a descending order.
                sql.Append(" (select top 1 Rate1 from IntRateMaster where AcNo=A.AcNo and RateType=2 order by auto desc) DebitRate,  (select top 1 Rate1 from IntRateMaster where AcNo=A.AcNo and RateType=3 order by auto desc) PenalRate,LockOperator,UnLockOperator,U.AlphaCode ")
            End If
            ' The user joined is the lock operator or the unlock operator, matching the mode. The
            ' outer join keeps rows that have no matching user, and for those AlphaCode is null.
            sql.Append(" from accounts A,loandetails LD,LockUnLockInterestRate IR left outer join users U on U.Code = " & IIf(lockUnlock = 1, "IR.LockOperator", "IR.UnLockOperator") & ",accounttype AC ")
            ' GetIsNullForSQL supplies the database's null-replacement function, so accounts with
            ' a null Status count as 0 and are kept.
            sql.Append(" Where A.AcNo = LD.AcNo and A.AcNo = IR.AcNo and A.Actype = AC.Code and A.Basetype in (4,5) and " & GetIsNullForSQL() & "(A.Status,0) <> 9 And a.acno between ")
            sql.Append(dblStAcNo & " and " & dblEnAcNo & branchCondn)
            sql.Append(" order by A.AcType,a.acno ")

            rptDataSet = New DataTable

            AddToLog("getIntRateLockList", sql.ToString)
            rptDataSet = OpenDataTable(sql.ToString, "", True)

            ' When no rows match, the loaded report is closed and disposed before Nothing is
            ' returned, so callers must check blnData or the null result.
            If rptDataSet.Rows.Count <= 0 Then blnData = False : m_Report.m_Report.Close() : m_Report.m_Report.Dispose() : GetIntRateLockList = Nothing : Exit Function

            m_Report.m_Report.Database.Tables(0).SetDataSource(rptDataSet)
            ' Errors while setting the text objects are swallowed here, so a template that lacks
            ' one of these objects still yields a report.
            Try

                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = strTitle
                CType(m_Report.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId

            Catch ex As Exception

            End Try

            blnData = True
            GetIntRateLockList = m_Report.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntRateLockList", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' reportType 1 shows the group footer and hides the detail rows. reportType 0 shows the detail
    ''' rows. Any other value leaves the sections as the template defines them.
    ''' </summary>
    Public Function GetAccRecoveryAssignList(ByRef blnData As Boolean, ByVal reportType As Short, ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, ByVal fromDate As Date, ByVal toDate As Date, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim m_Report As New clsCallReport
        Dim rptDataSet As DataTable
        Dim sql As String
        Dim branchCondn As String


        sql = ""
        branchCondn = ""

        Try
            If mBranchCode <> HOBRANCHCODE Then
                ' The branch is matched against the first four characters of the account number.
                ' For example, with branch 1023, account 10230001 matches.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    branchCondn = " and substr(a.acno,0,4) =" & mBranchCode
                Else
                    branchCondn = " and left(a.acno,4) =" & mBranchCode
                End If

            End If

            If m_Report.GetReport(10201, RptFileTypeEnum.CrystalReport, True) = False Then GetAccRecoveryAssignList = Nothing : Exit Function

            ' The Users outer join keeps every assignment row even when its Operator has no
            ' matching user code.
            sql = " select Auto,AcNo,EmployeeCode,ClearingBalance,AssignDate,Operator,Remarks,U.Alphacode " & _
                    " from accountrecoverymst a left outer join Users U on a.Operator = U.Code " & _
                    " Where acno between "

            sql = sql & dblStAcNo & " and " & dblEnAcNo & branchCondn & " order by acno "

            rptDataSet = New DataTable

            AddToLog("GetAccRecoveryAssignList", sql)
            rptDataSet = OpenDataTable(sql, "", True)

            ' An empty result takes the same close, dispose and Nothing path as the lock report.
            If rptDataSet.Rows.Count <= 0 Then blnData = False : m_Report.m_Report.Close() : m_Report.m_Report.Dispose() : GetAccRecoveryAssignList = Nothing : Exit Function

            m_Report.m_Report.Database.Tables(0).SetDataSource(rptDataSet)
            Try
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Account Recovery Assign Report For A/c No From : " & dblStAcNo & " To " & dblEnAcNo & " AS ON Date : " & mWorkingDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                CType(m_Report.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(m_Report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId

                ' This switch runs inside the inner Try, so if a section name is missing the
                ' layout is left partly changed and no error reaches the caller.
                Select Case reportType
                    Case 1
                        ' Summary layout: the detail and group header are hidden, and the group
                        ' footer and PageHeaderSection3 are shown.
                        m_Report.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                        m_Report.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                        m_Report.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = False
                        m_Report.m_Report.ReportDefinition.Sections("PageHeaderSection2").SectionFormat.EnableSuppress = True
                        m_Report.m_Report.ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = False
                    Case 0
                        ' Detail layout: the detail rows and PageHeaderSection2 are shown, and the
                        ' group header and footer are hidden.
                        m_Report.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                        m_Report.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                        m_Report.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = True
                        m_Report.m_Report.ReportDefinition.Sections("PageHeaderSection2").SectionFormat.EnableSuppress = False
                        m_Report.m_Report.ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = True
                End Select

            Catch ex As Exception

            End Try
            blnData = True
            GetAccRecoveryAssignList = m_Report.m_Report

        Catch ex As Exception
            ' Errors outside the inner Try are wrapped by LANVOVEXError with the method name and
            ' rethrown. They are not turned into a Nothing result.
            Throw LANVOVEXError(ex, "GetAccRecoveryAssignList", g_modName, True)
        End Try
    End Function

End Class
