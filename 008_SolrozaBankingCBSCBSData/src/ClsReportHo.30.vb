' Builds three head-office Crystal Reports documents: a user rights register, a branch status
' summary and a list of sent mobile alerts. Each function assembles a SQL string from its
' parameters, logs it through AddToLog and loads it with OpenDataTable. If rows come back, it asks
' clsCallReport.GetReport for the template, binds the table and fills named header text objects.
' The ByRef blndata flag tells the caller whether data was found, and an empty result returns
' Nothing. SQL dialect choices follow the shared DBType setting, and errors are rethrown through
' LANVOVEXError.
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System
Imports System.Data
Imports System.Math
Imports System.Convert
Imports System.Threading
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports VstlCKBarcode128
Imports System.Web
Imports System.Transactions
Imports System.Data.OracleClient
Imports System.Globalization

Partial Public Class ClsReportHO
    Inherits clsCommon
#Region "Reports HO"
    ''' <summary>
    ''' Lists the top-level menus allowed to each passing level, with up to two levels of sub-menus
    ''' joined beneath them. A second query lists users for a subreport. With pHo = 1, levels come
    ''' from the users in the sUserid..eUserid range; otherwise every level in
    ''' sUserLevel..eUserLevel is listed.
    ''' </summary>
    Public Function GetUserLevelRegister(ByRef blndata As Boolean, ByVal sUserLevel As Integer, _
                                            ByVal eUserLevel As Integer, ByVal sUserid As Integer, _
                                            ByVal eUserId As Integer, ByVal pblBankName As String, ByVal pblbranchname As String, _
                                            ByVal userid As String, ByVal terminalid As Integer, ByVal workingdate As Date, _
                                            Optional ByVal reportFor As Int16 = 0, Optional ByVal pHo As Integer = 0) As ReportDocument
        Const PROC_NAME As String = "GetUserCreationRpt"
        Dim strQuery As String = ""
        Dim strQueryForUsers As String = ""
        Dim objRpt As New clsCallReport
        Dim dtRecords As New DataTable
        Dim dtUsersInfo As DataTable = Nothing
        Try
            Dim curCultureinfo As CultureInfo
            Dim lcUi As String
            lcUi = ""
            ' The UI culture name lets GetSubQueryForLang pick level descriptions in the user's
            ' language.
            curCultureinfo = Thread.CurrentThread.CurrentUICulture
            lcUi = curCultureinfo.TextInfo.CultureName
            curCultureinfo = Nothing
            If pHo = 1 Then
                ' Access is read by position: the character of M.UserRights at the index equal to
                ' the passing level must be 1. For example, level 3 with rights '1101' reads '0'
                ' and is excluded. DISTINCT removes the duplicate rows that arise when several
                ' users share a level. SubMenuTbl and SubMenuTbl2 repeat the same rights and
                ' LocationRights tests for the child and grandchild menus.
                strQuery = " Select distinct leveldesc.Code As PassingLevel, leveldesc.Descr As PassingLevelDescr, M.Code As MainMenuCode, M.ParentCode, M.FunctionName, " & _
                        "SubMenuTbl.Code as SubMenu1, " & _
                        " SubMenuTbl.ParentCode as SubParentCode1, SubMenuTbl.FunctionName as SubFunctionName1, " & _
                        " SubMenuTbl2.Code as SubMenu2, SubMenuTbl2.ParentCode as SubParentCode2, " & _
                        "SubMenuTbl2.FunctionName as SubFunctionName2 " & _
                        " From Users U inner join " & GetSubQueryForLang("leveldesc", lcUi) & " on leveldesc.Code = U.PassingLevel " & _
                        " inner join  " & _
                        " MenuList_Net M " & _
                        " on " & IIf(DBType = EnumClass.DataBaseTypeEnum.SQLServer, "SubString", "SubStr") & _
                        "(M.UserRights, u.passinglevel,1) = 1 " & _
                        " left outer join (Select M1.Code, M1.FunctionName, M1.ParentCode, leveldesc.code as LevelCode " & _
                        "From Users u1, MenuList_Net M1, " & GetSubQueryForLang("leveldesc", lcUi) & _
                        " Where u1.passinglevel =  leveldesc.code and u1.code between " & sUserid & " and " & eUserId & " and case when u1.branchcode = " & HOBRANCHCODE & " then cast(" & GetSubStringForSQL() & "(m1.LocationRights,1,1) as int) else 1 end = 1 and " & IIf(DBType = EnumClass.DataBaseTypeEnum.SQLServer, "SubString", "SubStr") & "(M1.UserRights, leveldesc.Code,1) = 1 )" & _
                        " SubMenuTbl  on SubMenuTbl.ParentCode = M.Code And u.passinglevel = SubMenuTbl.LevelCode " & _
                        " left outer join " & _
                        "(Select M2.Code, M2.FunctionName, M2.ParentCode, leveldesc.code as LevelCode " & _
                        "From Users u2, MenuList_Net M2, " & _
                        GetSubQueryForLang("leveldesc", lcUi) & _
                        " Where u2.passinglevel =  leveldesc.code and u2.code between " & sUserid & " and " & eUserId & " and case when u2.branchcode = " & HOBRANCHCODE & " then cast(" & GetSubStringForSQL() & "(m2.LocationRights,1,1) as int) else 1 end = 1 and " & IIf(DBType = EnumClass.DataBaseTypeEnum.SQLServer, "SubString", "SubStr") & "(M2.UserRights, leveldesc.Code,1) = 1 )" & _
                        " SubMenuTbl2  on SubMenuTbl2.ParentCode = SubMenuTbl.Code And u.passinglevel = SubMenuTbl2.Levelcode " & _
                        " Where M.PARENTCODE = 0 " & _
                        " And u.passinglevel Between " & sUserLevel & _
                        " And " & eUserLevel & _
                        " and U.Code Between " & sUserid & " " & _
                        " And " & eUserId & _
                        " And " & GetIsNullForSQL() & "(U.Indicator,0) <> 9  "
                ' Users of the head-office branch only see menus whose first LocationRights
                ' character is 1; users of other branches pass this test unconditionally.
                strQuery &= " and case when u.branchcode = " & HOBRANCHCODE & " then cast(" & GetSubStringForSQL() & "(m.LocationRights,1,1) as int) else 1 end = 1"
            Else
                ' Starts from the level descriptions instead of Users, so levels with no users
                ' still appear, and neither the user range nor LocationRights applies here.
                strQuery = " Select leveldesc.Code As PassingLevel, leveldesc.Descr As PassingLevelDescr, M.Code As MainMenuCode, M.ParentCode, M.FunctionName, " & _
                        "SubMenuTbl.Code as SubMenu1, " & _
                        " SubMenuTbl.ParentCode as SubParentCode1, SubMenuTbl.FunctionName as SubFunctionName1, " & _
                        " SubMenuTbl2.Code as SubMenu2, SubMenuTbl2.ParentCode as SubParentCode2, " & _
                        "SubMenuTbl2.FunctionName as SubFunctionName2 " & _
                        " From " & GetSubQueryForLang("leveldesc", lcUi) & "  " & _
                        " inner join MenuList_Net M on " & IIf(DBType = EnumClass.DataBaseTypeEnum.SQLServer, "SubString", "SubStr") & "(M.UserRights, leveldesc.code,1) = 1 " & _
                        " left outer join (Select M1.Code, M1.FunctionName, M1.ParentCode, leveldesc.code as LevelCode " & _
                        "From MenuList_Net M1, " & GetSubQueryForLang("leveldesc", lcUi) & _
                        " Where " & IIf(DBType = EnumClass.DataBaseTypeEnum.SQLServer, "SubString", "SubStr") & "(M1.UserRights, leveldesc.Code,1) = 1 )" & _
                        " SubMenuTbl on SubMenuTbl.ParentCode = M.Code And leveldesc.code = SubMenuTbl.LevelCode  " & _
                        " left outer join " & _
                        "(Select M2.Code, M2.FunctionName, M2.ParentCode, leveldesc.code as LevelCode From " & _
                        "MenuList_Net M2, " & _
                        GetSubQueryForLang("leveldesc", lcUi) & _
                        " Where " & IIf(DBType = EnumClass.DataBaseTypeEnum.SQLServer, "SubString", "SubStr") & "(M2.UserRights, leveldesc.Code,1) = 1 )" & _
                        " SubMenuTbl2 on SubMenuTbl2.ParentCode = SubMenuTbl.Code And leveldesc.code = SubMenuTbl2.Levelcode  " & _
                        " Where M.PARENTCODE = 0 " & _
                        " And leveldesc.Code Between " & sUserLevel & _
                        " And " & eUserLevel
            End If

            ' Shared ordering for both query variants, grouping rows under each main menu and then
            ' its first-level sub-menu.
            strQuery &= " Order By M.Code, SubMenuTbl.Code "
            ' The inner join to branchmaster supplies the branch name, so users whose branch code
            ' has no branchmaster row are dropped from the subreport.
            strQueryForUsers = " Select  u.AlphaCode, u.Name, u.PassingLevel,u.branchcode,bm.name branchname " & _
            " From Users u inner join branchmaster bm" & _
            " on u.branchcode = bm.code" & _
             " Where u.Code Between " & sUserid & _
             " And " & eUserId
            ' Any reportFor other than 1, 2 or 3 (including the default 0) adds no filter and
            ' lists every user in the code range. The value 1 keeps active users: not deleted
            ' (indicator 9) and disabled null or 0.
            Select Case reportFor
                Case 1
                    strQueryForUsers &= " and u.indicator<>9" & " and (u.disabled is null or u.disabled = 0) "
                Case 2 ' deleted users
                    strQueryForUsers &= " and u.indicator=9 "
                Case 3 ' disabled users
                    strQueryForUsers &= " and u.disabled = 1 "
            End Select
            ' The user list is loaded first, but only the main query's row count decides whether a
            ' report is produced; an empty user list still yields a report.
            dtUsersInfo = OpenDataTable(strQueryForUsers, dtUsersInfo)
            AddToLog("GetUserCreationRpt", strQuery)
            dtRecords = OpenDataTable(strQuery, dtRecords)
            ' No rights rows means no report; the Finally block still runs on this early return.
            If dtRecords.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            ' If the template cannot be loaded, blndata is False but m_Report is still returned,
            ' so callers must check blndata rather than only testing for Nothing.
            If objRpt.GetReport(ReportId.UserLevelRegister, EnumClass.RptFileTypeEnum.crReportFileRPT, True) Then
                objRpt.m_Report.Database.Tables(0).SetDataSource(dtRecords)
                ' The subreport name must match the one in the template, otherwise this throws and
                ' the outer handler wraps the error.
                objRpt.m_Report.Subreports.Item("UserLevelRegisterSubA4").Database.Tables(0).SetDataSource(dtUsersInfo)
                ' Header texts are optional: a template missing any of these objects is still
                ' returned, because failures here are swallowed.
                Try
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("Title"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Rights Register Report :"
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("BankBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & "," & pblbranchname
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID/ Terminal Id :" & userid & "/" & terminalid
                Catch ex As Exception
                End Try
                blndata = True
            Else
                blndata = False
            End If
            Return objRpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName)
        Finally
            If dtRecords IsNot Nothing Then
                dtRecords.Clear()
                dtRecords.Dispose()
                dtRecords = Nothing
            End If
            If objRpt IsNot Nothing Then
                objRpt = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Produces one row per branch with counts of authorised status-0 transactions from
    ''' DailyTransactions, split into system-generated (1) and customer (0). Each row also shows an
    ''' open or closed status from SystemLock. With chkAll the branch range is ignored.
    ''' </summary>
    Public Function GetBranchStatusReport(ByRef blndata As Boolean, _
                                        ByVal chkAll As Boolean, _
                                        ByVal sBranchCode As Integer, _
                                        ByVal eBranchCode As Integer, _
                                        ByVal pblBankName As String, ByVal pblbranchname As String, _
                                        ByVal userid As String, ByVal terminalid As Integer, ByVal workingdate As Date) As ReportDocument
        Const PROC_NAME As String = "GetBranchStatusReport"
        Dim mMenuName As String
        Dim strQuery As String = ""
        Dim objRpt As New clsCallReport
        Dim dtRecords As New DataTable
        Dim strCondition As String
        strCondition = ""
        mMenuName = ""
        Try
            ' The range filter is inclusive on both ends and is appended later after all joins,
            ' before Group By.
            If Not chkAll Then
                strCondition = " where BM.Code Between " & sBranchCode & " And " & eBranchCode
            End If
            ' SQL Server only: a CTE over a per-month access log table whose name joins ACCESSLOG,
            ' the abbreviated month name of workingdate and its four-digit year. For example,
            ' March gives ACCESSLOGMar followed by the year. The rows are limited to today's
            ' system date in style 101 and to entries with a positive function id.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                strQuery = " with  al as (select cast(al.starttime as datetime) starttime,m.functionname,al.branchcode from ACCESSLOG" & MonthName(workingdate.Month, True) & "" & workingdate.Year & " al " & _
                " inner join menulist_net m on al.functionid = m.progid " & _
                " where convert(nvarchar,starttime,101) = '" & GetDateStringForSQL(Now.Date) & "' and isnull(functionid,0) > 0 ) "
            End If
            ' ST and CT are already grouped per branch, so each branch joins at most one row and
            ' avg simply returns that count. The null substitute turns branches with no
            ' transactions into 0.
            strQuery = strQuery & " Select " & GetIsNullForSQL() & "(avg(ST.SysTransCount),0) As SystemTransactions, " & _
           GetIsNullForSQL() & "(avg(CT.CustTransCount),0) As CustomerTransactions, " & _
           " BM.Code, BM.Name, BM.City, BM.Workingdate, " & _
           " Case When BM.SystemLock = 1 Then 'Branch Is Closed' Else 'Branch Is Still Open' End BranchStatus," & _
           "ClosingTime "
            ' First-activity time and function name come from the CTE, so these two columns exist
            ' only on SQL Server and the template must tolerate their absence elsewhere.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                strQuery &= ", (select top 1 starttime from al where al.branchcode = bm.code) branchStartTime, " & _
               " (select top 1 functionname from al where al.branchcode = bm.code) branchFirstActivityName "
            End If
            ' SystemLock and ClosingTime are in Group By because the select uses them outside
            ' aggregates.
            strQuery &= " From  BranchMaster BM " & _
            " left outer join (select branchcode,count(*) SysTransCount from DailyTransactions T where T.Status = 0  And T.Authorised = 1 and t.systemgenerated =1" & _
            " group by branchcode) ST on ST.BranchCode = BM.Code " & _
            " left outer join (select branchcode,count(*) CustTransCount from DailyTransactions CT where cT.Status = 0  " & _
            " And cT.Authorised = 1 and ct.systemgenerated =0 group by branchcode) CT on CT.BranchCode = BM.Code " & strCondition & " Group By BM.Code, BM.Name, BM.City, BM.Workingdate, BM.SystemLock,BM.ClosingTime "

            AddToLog("GetBranchStatusReport", strQuery)
            dtRecords = OpenDataTable(strQuery, dtRecords)
            If dtRecords.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            If objRpt.GetReport(ReportId.BranchStatus, EnumClass.RptFileTypeEnum.crReportFileRPT, True) Then
                objRpt.m_Report.Database.Tables(0).SetDataSource(dtRecords)

                Try
                    ' The title states either all branches or the inclusive numeric range that was
                    ' filtered.
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("Title"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Branch Status Report " & IIf(chkAll, " Of All Branches", " Of " & sBranchCode & " to " & eBranchCode)
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("BankBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & "," & pblbranchname
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID/ Terminal Id :" & userid & "/" & terminalid
                    ' The printed timestamp uses the machine clock, not the branch working date.
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Printed On : " & DateTime.Now.ToString("dd/MM/yyyy") & " Time : " & DateTime.Now.ToString("HH:mm")
                Catch ex As Exception
                End Try

                blndata = True
            Else
                blndata = False
            End If
            Return objRpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName)
        Finally
            ' Runs on every exit, including the early return when no rows are found.
            If dtRecords IsNot Nothing Then dtRecords.Clear() : dtRecords.Dispose() : dtRecords = Nothing
            If objRpt IsNot Nothing Then objRpt = Nothing
        End Try
    End Function
#End Region
#Region "Mobile Banking Alerts"
    ''' <summary>
    ''' Lists alerts that have been sent (SMSSentDate set) together with the customer name,
    ''' optionally filtered by customer branch, customer and account ranges and an entry-date
    ''' window. A bound of zero or below disables its range.
    ''' </summary>
    Public Function GetReportRSForMobileAlerts(ByRef blndata As Boolean, _
                ByVal strheader As String, ByVal sel As Int32, _
                ByVal StCustno As Double, _
                ByVal endCustNo As Double, _
                ByVal StAcNo As Double, _
                ByVal endAcNo As Double, ByVal workingdate As Date, _
                ByVal userid As String, _
                ByVal terminalid As Integer, _
                Optional ByVal StDate As DateTime = #12:00:00 AM#, _
                Optional ByVal EndDate As DateTime = #12:00:00 AM#, _
                Optional ByVal mlngStBranch As Integer = 0, Optional ByVal mlngEnBranch As Integer = 0) As ReportDocument

        'Alerts
        Const PROC_NAME As String = "GetReportRS"
        Dim objRpt As New clsCallReport
        Dim strQuery As String
        Dim dtRecords As DataTable
        Try
            strQuery = "select " & dbHelper.GetFieldNames("Alerts", "al") & ", " & _
            "Al.AcNo as AcNo1, c.Name as AcName " & _
            "from Alerts al , Customer C  where  al.CustomerNumber = c.code and al.SMSSentDate is not null "
            ' Both branch bounds must be positive; supplying only one leaves every branch
            ' included.
            If mlngStBranch > 0 AndAlso mlngEnBranch > 0 Then
                strQuery &= " And C.branchcode between " & mlngStBranch & " And " & mlngEnBranch
            End If
            ' When both ranges are given they are ORed, so an alert matches either range. For
            ' example, customers 100–200 with accounts 5000–6000 includes customer 150 on account
            ' 9000. Otherwise each complete range is applied on its own with AND.
            If StCustno > 0 AndAlso endCustNo > 0 AndAlso StAcNo > 0 AndAlso endAcNo > 0 Then
                strQuery = strQuery & " And ((Al.CustomerNumber between " & StCustno & " And " & endCustNo & ")"
                strQuery = strQuery & " or (Al.AcNo between " & StAcNo & " And " & endAcNo & "))"
            Else
                If StCustno > 0 AndAlso endCustNo > 0 Then
                    strQuery = strQuery & " And Al.CustomerNumber between " & StCustno & " And " & endCustNo
                End If
                If StAcNo > 0 AndAlso endAcNo > 0 Then
                    strQuery = strQuery & " And Al.AcNo between " & StAcNo & " And " & endAcNo
                End If
            End If

            ' The optional date defaults equal Date.MinValue, so an omitted date adds no bound.
            ' Supplied bounds are inclusive and formatted with SQLDATEFORMAT(False).
            If Not IsDBNull(StDate) AndAlso StDate <> Date.MinValue Then
                strQuery = strQuery & " And al.entrydate >= '" & StDate.ToString(SQLDATEFORMAT(False)) & "' "
            End If
            If Not IsDBNull(EndDate) AndAlso EndDate <> Date.MinValue Then
                strQuery = strQuery & " And al.entrydate <= '" & EndDate.ToString(SQLDATEFORMAT(False)) & "' "
            End If
            ' Ordering keeps each customer's alerts together by account, then in sending order.
            strQuery = strQuery & " Order By Al.CustomerNumber, Al.AcNo, al.SMSSentDate "
            AddToLog("GetReportRS", strQuery)
            ' Uses the single-argument OpenDataTable overload, which assigns the table directly.
            dtRecords = OpenDataTable(strQuery)
            If dtRecords.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            If objRpt.GetReport(ReportId.MobileBakingAlert, EnumClass.RptFileTypeEnum.crReportFileRPT, True) Then
                ' These text objects are looked up through named areas and their first section, so
                ' the template's area and section layout must match.
                With objRpt.m_Report.ReportDefinition
                    objRpt.m_Report.Database.Tables(0).SetDataSource(dtRecords)
                    Try
                        CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strheader
                        ' The footer shows the passed workingdate, not the machine date.
                        CType(.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & workingdate
                        CType(.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & "/" & terminalid
                    Catch ex As Exception

                    End Try
                End With
                blndata = True
            Else
                blndata = False
            End If
            ' As in the other reports, m_Report is returned even when the template failed to load,
            ' with blndata False; no Finally releases the table here.
            Return objRpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName)
        End Try
    End Function

#End Region
End Class
