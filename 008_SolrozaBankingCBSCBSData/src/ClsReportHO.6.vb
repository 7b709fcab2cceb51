' Builds Crystal Reports documents for head-office listings. One method stages the rows of a
' chosen master list in a temporary table; two others bind a DataTable supplied by the caller to a
' fixed layout. Each method loads a layout with clsCallReport.GetReport, binds data to the
' report's first table, then writes the user, terminal, title and dates into named header and
' footer text objects. The formatting steps sit inside their own empty Catch blocks, so a layout
' that lacks one of those objects still returns a report. Other failures are rethrown through
' LANVOVEXError with the method name and g_modName.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums

Imports System.Transactions
Imports System.Globalization
Partial Public Class ClsReportHO
    Inherits clsCommon

#Region "Report"
    ''' <summary>
    ''' Returns the listing report for the master list selected by StateCode. When the final query
    ''' returns no rows, it sets BlnData to False and returns Nothing. BlnData becomes True only
    ''' when GetReport succeeds; otherwise m_Report is returned and BlnData is not touched. The SQL
    ''' differs by DBType: SQL Server uses SELECT ... INTO and Oracle uses CREATE TABLE ... AS.
    ''' </summary>
    Function Get2FldMstList(ByRef BlnData As Boolean, ByVal StateCode As iEnumClass.spStatictics, ByVal RptTitle As String, ByVal userid As String, ByVal terminalid As Integer, ByVal mBranchCode As String, ByVal workingdate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim StrSql As String = ""
        Dim StrTableName As String = ""
        Dim objReport As New clsCallReport()
        Dim dt As New DataTable()
        Dim columnName As String
        Dim objDBObject As New dStatistics()
        Dim ret As Boolean
        Dim CollLangid As String = ""
        Try
            Dim mstr As String
            ' The thread's current culture, upper-cased, becomes the language filter for the
            ' queries. For example, "fr-FR" becomes "FR-FR".
            Dim cultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
            CollLangid = cultureInfo.TextInfo.CultureName.ToUpper()

            ' Both branches wrap the name in single quotes, for example 'FR-FR', so it can be
            ' spliced into the SQL text as a string literal.
            If CollLangid.Trim().ToUpper() <> "EN-GB" Then
                CollLangid = "'" + CollLangid.Trim().ToUpper() + "'"
            Else
                CollLangid = "'EN-GB'"
            End If

            ' On Oracle the staging table is an ordinary table, so any leftover table with the
            ' generated name is dropped first. The name joins the 12-hour clock time, a random
            ' number from 0 to 999 and the terminal id.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                StrTableName = "tmpFunctionNames" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                DropTableExist(StrTableName, True)
            Else
                ' Randomize seeds Rnd from the system timer. The # prefix makes this a SQL Server
                ' session temporary table. For example, time 02:15:09, Rnd 0.4567 and terminal 12
                ' give "#tmpStatisctics_02150945612".
                Randomize()
                StrTableName = "#tmpStatisctics_" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
            End If

            ' mstr is the column list of the staging select. On SQL Server it ends with "into
            ' <table>", so the SELECT itself creates the table. On Oracle it is wrapped later in
            ' CREATE TABLE ... AS. For TransactionCode, the langid column is filled with the
            ' quoted culture literal instead of the source column.
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.SqlServer
                    If StateCode = iEnumClass.spStatictics.TransactionCode Then
                        mstr = "code,descr , '1' as grpcode , '1' as grpname ," & CollLangid & " as  langid into " + StrTableName
                    Else
                        mstr = "code,descr , '1' as grpcode , '1' as grpname ,langid into " + StrTableName
                    End If
                Case EnumClass.DataBaseTypeEnum.Oracle
                    If StateCode = iEnumClass.spStatictics.TransactionCode Then
                        mstr = "code,descr , '1' as grpcode , '1' as grpname ," & CollLangid & " as  langid "
                    Else
                        mstr = "code,descr , '1' as grpcode , '1' as grpname ,langid "
                    End If
            End Select

            ' columnName names the source column that the later UPDATE copies into descr. It is
            ' descr by default and is replaced for AccountCodes, MaintainHead and Occupation.
            columnName = "descr"
            ' AccountCodes takes a four-column list with no INTO clause and no langid column,
            ' whatever the database type.
            If StateCode = iEnumClass.spStatictics.AccountCodes Then
                mstr = "code,accountname as descr , '1' as grpcode , '1' as grpname "
                columnName = "accountname"
            End If

            If StateCode = iEnumClass.spStatictics.MaintainHead Then
                Select Case DBType
                    Case EnumClass.DataBaseTypeEnum.SqlServer
                        mstr = "code,description as descr , '1' as grpcode , '1' as grpname into " + StrTableName
                    Case EnumClass.DataBaseTypeEnum.Oracle
                        mstr = "code,description as descr , '1' as grpcode , '1' as grpname "
                End Select
                columnName = "description"
            End If

            If StateCode = iEnumClass.spStatictics.Occupation Then
                Select Case DBType
                    Case EnumClass.DataBaseTypeEnum.SqlServer
                        mstr = "code,name as descr , '1' as grpcode , '1' as grpname into " + StrTableName
                    Case EnumClass.DataBaseTypeEnum.Oracle
                        mstr = "code,name as descr , '1' as grpcode , '1' as grpname "
                End Select
                columnName = "name"
            End If

            ' This gives "Select <list> into <table> From <source>" on SQL Server, or "Create
            ' table <table> as Select <list> From <source>" on Oracle. The source is the text
            ' objDBObject returns for StateCode.
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                StrSql = "Select " & mstr & " From " & objDBObject(StateCode)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                StrSql = " Create table " + StrTableName + "  as  Select " & mstr & " From " & objDBObject(StateCode)
            End If

            ' AccountCodes appends a Basetype<>1 condition and ordering by Code to the statement
            ' built above. The codes in the next ElseIf take that statement unchanged.
            If StateCode = iEnumClass.spStatictics.AccountCodes Then
                StrSql = StrSql & " and Basetype<>1 "
                StrSql = StrSql & " Order By Code "
            ElseIf StateCode = iEnumClass.spStatictics.Occupation Or StateCode = iEnumClass.spStatictics.Country Or StateCode = iEnumClass.spStatictics.StateCode Or StateCode = iEnumClass.spStatictics.PriorityBranch Or StateCode = iEnumClass.spStatictics.State Or StateCode = iEnumClass.spStatictics.Relation Or StateCode = iEnumClass.spStatictics.Constitution Or StateCode = iEnumClass.spStatictics.CLOFFCODE Then

            ElseIf StateCode = iEnumClass.spStatictics.Caste Then
                ' Caste joins caste to religion and fills grpcode and grpname from the religion.
                ' Rows are ordered by religion code, and the group header is later unsuppressed
                ' only for this case.
                StrSql = "select c.code , c.descr , r.code as GrpCode , r.descr as grpname from religion r , caste c where c.religioncode = r.code and upper(r.langid) = " + CollLangid + " order by r.code"
            ElseIf StateCode = iEnumClass.spStatictics.InsuranceCompanyMst Then
                ' Insurance types are grouped under their company. The company code and
                ' description fill the group columns.
                StrSql = "select c.code , c.Name as descr , r.code as GrpCode , r.descr as grpname from InsuranceCompanyMaster r , InsuranceType c where c.CompCode = r.code and upper(r.langid) = " + CollLangid + " order by r.code"
            ElseIf StateCode = iEnumClass.spStatictics.DirMast Then
                StrSql = "select code, Name As descr, PositionInCompany as descr from DirectorMaster Where upper(langid) = " + CollLangid + " order by code"
            ElseIf StateCode = iEnumClass.spStatictics.SecClass Then
                ' SecClass stages SecurityNature rows in the culture language with its extra
                ' columns. It then refreshes descr from the same language and reads the staged
                ' rows back for layout 1003.
                If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    StrSql = "select code , descr  , basecode ,insurancereqd as insurreq , margin ,AMOUNT , USEDAMOUNT AS usedamt ,MAXAMOUNTPERAC AS maxamtperac ,langid  into " + StrTableName + " from SecurityNature where langid = " + CollLangid + " ORDER BY BASECODE"
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    StrSql = " Create Table " + StrTableName + " as  select code , descr  , basecode ,insurancereqd as insurreq , margin ,AMOUNT , USEDAMOUNT AS usedamt ,MAXAMOUNTPERAC AS maxamtperac ,langid   from SecurityNature where upper(langid) = " + CollLangid + " ORDER BY BASECODE"
                End If
                ' Each statement is written to the log through AddToLog before it runs.
                ' ExecuteQuery gets True for Oracle and False otherwise.
                AddToLog("Get2FldMstList", StrSql)
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(StrSql, True, 180)
                Else
                    ExecuteQuery(StrSql, False, 180)
                End If

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The Oracle form uses a correlated subquery. Only codes found in
                    ' SecurityNature for the language are updated, because of the IN filter.
                    StrSql = "update " & StrTableName & " s set s.descr = (select d.descr from SecurityNature  d , " & StrTableName & " s where s.code = d.code and upper(d.langid) = " + CollLangid + ")  where s.code in (select d.code from SecurityNature  d , " & StrTableName & " s where s.code = d.code and upper(d.langid) = " + CollLangid + ")"
                Else
                    StrSql = "update " & StrTableName & " set descr = d.descr from SecurityNature  d , " & StrTableName & " s where s.code = d.code and d.langid = " + CollLangid + ""
                End If

                AddToLog("Get2FldMstList", StrSql)
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(StrSql, True, 180)
                Else
                    ExecuteQuery(StrSql, False, 180)
                End If
                StrSql = "select * from " & StrTableName
            ElseIf StateCode = iEnumClass.spStatictics.OperationMode Then

                ' OperationMode first stages the en-US rows. It then replaces descr with the
                ' culture-language text where a row for the same code exists. Codes without a
                ' translation keep the English description.
                If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    StrSql = "select code , descr , lowerage , higherage as highage , joint , minor,langid into " + StrTableName + " from OperationMode where langid = 'en-US'"
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    StrSql = "Create Table " + StrTableName + " as  select code , descr , lowerage , higherage as highage , joint , minor,langid  from OperationMode where upper(langid) = 'EN-US'"
                End If

                AddToLog("Get2FldMstList", StrSql)
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(StrSql, True, 180)
                Else
                    ExecuteQuery(StrSql, False, 180)
                End If

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' This is the same update pattern as for SecurityNature. On Oracle, the IN
                    ' subquery limits the update to codes that have a row in the culture language.
                    StrSql = "update " & StrTableName & " s set s.descr = (select d.descr from OperationMode  d , " & StrTableName & " s where s.code = d.code and upper(d.langid) = " + CollLangid + ") where s.code in (select d.code from OperationMode  d , " & StrTableName & " s where s.code = d.code and upper(d.langid) = " + CollLangid + ")"
                Else
                    StrSql = "update " & StrTableName & " set descr = d.descr from OperationMode  d , " & StrTableName & " s where s.code = d.code and d.langid = " + CollLangid + ""
                End If

                AddToLog("Get2FldMstList", StrSql)
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(StrSql, True, 180)
                Else
                    ExecuteQuery(StrSql, False, 180)
                End If
                StrSql = "select * from " & StrTableName
            ElseIf StateCode = iEnumClass.spStatictics.Location Then
                ' Location uses alphacode as its code. Both the staging select and the update
                ' match on Alphacode, not on a code column.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    StrSql = "Create table " + StrTableName + " as Select alphacode as code , descr  , '1' as grpcode , '1' as grpname ,langid  from ExternalLocation where upper(langid) = " + CollLangid + "  order by alphacode "
                Else
                    StrSql = "Select alphacode as code , descr  , '1' as grpcode , '1' as grpname ,langid into " + StrTableName + " from ExternalLocation where langid = " + CollLangid + "  order by alphacode "
                End If

                AddToLog("Get2FldMstList", StrSql)
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(StrSql, True, 180)
                Else
                    ExecuteQuery(StrSql, False, 180)
                End If

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    StrSql = "update " & StrTableName & " s set s.descr = (select d.descr from ExternalLocation  d , " & StrTableName & " s where s.code = d.Alphacode and upper(d.langid) = " + CollLangid + ") where s.code in (select d.AlphaCode from ExternalLocation  d , " & StrTableName & " s where s.code = d.Alphacode and upper(d.langid) = " + CollLangid + ")"
                Else
                    StrSql = "update " & StrTableName & " set descr = d.descr from ExternalLocation  d , " & StrTableName & " s where s.code = d.Alphacode and d.langid = " + CollLangid + ""
                End If

                AddToLog("Get2FldMstList", StrSql)
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(StrSql, True, 180)
                Else
                    ExecuteQuery(StrSql, False, 180)
                End If
                StrSql = "select * from " & StrTableName

            Else

                ' In the general branch, TransactionCode keeps every source row; "1 = 1" only
                ' gives the statement a valid WHERE. The other lists stage the en-US rows. For
                ' example, with culture FR-FR, a code with en-US "Cash" and a French row "Espèces"
                ' ends up as "Espèces", while a code with only an en-US row stays English.
                If StateCode = iEnumClass.spStatictics.TransactionCode Then
                    StrSql += " Where 1 = 1 "
                Else
                    StrSql += " where upper(langid) = 'EN-US' "
                End If
                AddToLog("Get2FldMstList", StrSql)
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(StrSql, True, 180)
                Else
                    ExecuteQuery(StrSql, False, 180)
                End If


                ' The update copies columnName from the source into descr for matching codes.
                ' TransactionCode matches on code alone, because its staged langid is a literal
                ' and not a source column.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    If StateCode = iEnumClass.spStatictics.TransactionCode Then
                        StrSql = "update " & StrTableName & " a set a.descr = (select d." & columnName & " from " & objDBObject(StateCode) & " d , " & StrTableName & " s where s.code = d.code ) where a.code in (select d.code from " & objDBObject(StateCode) & " d , " & StrTableName & " s where s.code = d.code )"
                    Else
                        StrSql = "update " & StrTableName & " a set a.descr = (select d." & columnName & " from " & objDBObject(StateCode) & " d , " & StrTableName & " s where s.code = d.code and d.langid = " + CollLangid + ") where a.code in (select d.code from " & objDBObject(StateCode) & " d , " & StrTableName & " s where s.code = d.code and d.langid = " + CollLangid + ")"
                    End If
                Else
                    If StateCode = iEnumClass.spStatictics.TransactionCode Then
                        StrSql = "update " & StrTableName & " set descr = d." & columnName & " from " & objDBObject(StateCode) & " d , " & StrTableName & " s where s.code = d.code "
                    Else
                        StrSql = "update " & StrTableName & " set descr = d." & columnName & " from " & objDBObject(StateCode) & " d , " & StrTableName & " s where s.code = d.code and d.langid = " + CollLangid + ""
                    End If
                End If
                AddToLog("Get2FldMstList", StrSql)
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(StrSql, True, 180)
                Else
                    ExecuteQuery(StrSql, False, 180)
                End If

                ' The general branch reads the staged rows back ordered by Code. The other
                ' branches set their own final select above.
                StrSql = " select * from " + StrTableName
                StrSql += " Order By Code"
            End If
            AddToLog("Get2FldMstList", StrSql)
            ' If this read returns nothing, the method returns Nothing early. Finally still drops
            ' the staging table on that path.
            dt = OpenDataTable(StrSql, "", True)
            If dt.Rows.Count <= 0 Then
                BlnData = False
                objReport = Nothing
                Return Nothing
            End If

            ' The layout id depends on the column set: 1002 for OperationMode, 1003 for SecClass
            ' and 1001 for every other list.
            If StateCode = iEnumClass.spStatictics.OperationMode Then
                ret = objReport.GetReport(1002, EnumClass.RptFileTypeEnum.RPT, True)
            ElseIf StateCode = iEnumClass.spStatictics.SecClass Then
                ret = objReport.GetReport(1003, EnumClass.RptFileTypeEnum.RPT, True)
            Else
                ret = objReport.GetReport(1001, EnumClass.RptFileTypeEnum.RPT, True)
            End If

            If ret = True Then
                ' Rows are bound to the report's first table, so the layout's field names must
                ' match the staged column names.
                objReport.m_Report.Database.Tables(0).SetDataSource(dt)
                ' If any named area or object is missing, the rest of the formatting in this block
                ' is skipped, but the report is still returned with BlnData set to True.
                Try
                    ' The group header is shown for Caste and hidden for the other lists that use
                    ' layout 1001. OperationMode and SecClass keep the group header as their own
                    ' layouts define it.
                    If StateCode = iEnumClass.spStatictics.Caste Then
                        objReport.m_Report.ReportDefinition.Sections(DirectCast(objReport.m_Report.ReportDefinition.Areas("GroupHeaderArea1"), CrystalDecisions.CrystalReports.Engine.Area).Sections(0).Name).SectionFormat.EnableSuppress = False
                    ElseIf StateCode = iEnumClass.spStatictics.OperationMode Or StateCode = iEnumClass.spStatictics.SecClass Then
                    Else
                        objReport.m_Report.ReportDefinition.Sections(DirectCast(objReport.m_Report.ReportDefinition.Areas("GroupHeaderArea1"), CrystalDecisions.CrystalReports.Engine.Area).Sections(0).Name).SectionFormat.EnableSuppress = True
                    End If
                    DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1"), CrystalDecisions.CrystalReports.Engine.Area).Sections(0).ReportObjects("txtBankName").ObjectFormat.EnableSuppress = False
                    ' The bank name is placed at the left edge and the user id at horizontal
                    ' position 7500, in the report's layout units.
                    DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1"), CrystalDecisions.CrystalReports.Engine.Area).Sections(0).ReportObjects("txtBankName").Left = 0
                    DirectCast(DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1"), CrystalDecisions.CrystalReports.Engine.Area).Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1"), CrystalDecisions.CrystalReports.Engine.Area).Sections(0).ReportObjects("txtUserId").ObjectFormat.EnableSuppress = False
                    DirectCast(DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1"), CrystalDecisions.CrystalReports.Engine.Area).Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                    DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1"), CrystalDecisions.CrystalReports.Engine.Area).Sections(0).ReportObjects("txtUserId").Left = 7500
                    DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1"), CrystalDecisions.CrystalReports.Engine.Area).Sections(0).ReportObjects("txtRepTitle").ObjectFormat.EnableSuppress = False
                    ' The title is the caller's text followed by the working date in dd/MMM/yyyy
                    ' form.
                    DirectCast(DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1"), CrystalDecisions.CrystalReports.Engine.Area).Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RptTitle & " As On Date : - " & workingdate.ToString("dd/MMM/yyyy")
                    DirectCast(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1"), CrystalDecisions.CrystalReports.Engine.Area).Sections(0).ReportObjects("txtSysDate").ObjectFormat.EnableSuppress = False
                    ' The footer joins the working date with the current clock time in 12-hour
                    ' hh:mm:ss form, not the system date.
                    DirectCast(DirectCast(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1"), CrystalDecisions.CrystalReports.Engine.Area).Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date & Time :  " & workingdate.ToString("dd/MMM/yyyy") & "  " & Now.ToString("hh:mm:ss")
                Catch ex As Exception
                End Try
                BlnData = True
            End If
            ' The report is returned even when GetReport failed. In that case it is whatever
            ' m_Report holds and BlnData is unchanged.
            Return objReport.m_Report
        Catch ex As Exception
            ' Every failure is rethrown through LANVOVEXError with the method and module name,
            ' after Finally has run.
            Throw LANVOVEXError(ex, "Get2FldMstList", g_modName, True)
        Finally

            ' The staging table is dropped on every exit, including the empty-result and error
            ' paths, whenever a name was generated. An exception raised before the name is built
            ' leaves it blank and skips the drop.
            If StrTableName.Trim <> "" Then
                DropTableExist(StrTableName, True)
            End If


            ' Clearing the local variable does not affect the report that was already returned,
            ' because the caller holds its own reference.
            If objReport Is Nothing = False Then objReport = Nothing
            If dt Is Nothing = False Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Binds the caller's DataTable to layout 10017. CatCode chooses the detail sections: 0 shows
    ''' only section 1, 1 shows only section 2, 2 shows only section 3, and any other value shows
    ''' all three. Returns Nothing when the layout cannot be loaded. The DataTable is left intact
    ''' for the caller.
    ''' </summary>
    Function GetHOBankCreditReg(ByVal dt As DataTable, ByVal CatCode As Integer, ByVal userid As String, ByVal terminalid As Integer, ByVal workingdate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objrep As New clsCallReport()
        Dim ret As Boolean
        Try
            ret = objrep.GetReport(10017, EnumClass.RptFileTypeEnum.RPT, True)
            If ret = True Then

                objrep.m_Report.Database.Tables(0).SetDataSource(dt)
                With objrep.m_Report
                    Try
                        ' The text objects are looked up by name. If one is missing, the rest of
                        ' this block is skipped, but the section toggles below still run.
                        DirectCast(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid

                        DirectCast(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Bank Credit Line Regiter As On Date : - " & workingdate.ToString("dd/MMM/yyyy")

                        DirectCast(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date & Time : " & workingdate.ToString("dd/MMM/yyyy") & " " & Now.ToString("hh:mm:ss")

                    Catch ex As Exception
                    End Try
                    ' The section toggles are guarded separately, so a layout with fewer than four
                    ' detail sections keeps its header text.
                    Try
                        If CatCode = 0 Then 'Branch CASA
                            .ReportDefinition.Areas("DetailArea1").Sections(3).SectionFormat.EnableSuppress = True
                            .ReportDefinition.Areas("DetailArea1").Sections(2).SectionFormat.EnableSuppress = True
                            .ReportDefinition.Areas("DetailArea1").Sections(1).SectionFormat.EnableSuppress = False
                        ElseIf CatCode = 1 Then 'Branch Current 
                            .ReportDefinition.Areas("DetailArea1").Sections(3).SectionFormat.EnableSuppress = True
                            .ReportDefinition.Areas("DetailArea1").Sections(2).SectionFormat.EnableSuppress = False
                            .ReportDefinition.Areas("DetailArea1").Sections(1).SectionFormat.EnableSuppress = True
                        ElseIf CatCode = 2 Then 'Branch Term
                            .ReportDefinition.Areas("DetailArea1").Sections(3).SectionFormat.EnableSuppress = False
                            .ReportDefinition.Areas("DetailArea1").Sections(2).SectionFormat.EnableSuppress = True
                            .ReportDefinition.Areas("DetailArea1").Sections(1).SectionFormat.EnableSuppress = True
                        Else
                            .ReportDefinition.Areas("DetailArea1").Sections(3).SectionFormat.EnableSuppress = False
                            .ReportDefinition.Areas("DetailArea1").Sections(2).SectionFormat.EnableSuppress = False
                            .ReportDefinition.Areas("DetailArea1").Sections(1).SectionFormat.EnableSuppress = False
                        End If
                    Catch ex As Exception
                    End Try
                End With
                Return objrep.m_Report
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' A failure outside the guarded formatting blocks is rethrown with this method's name.
            ' Finally runs before the rethrow.
            Throw LANVOVEXError(ex, "GetHOBankCreditReg", g_modName, True)
        Finally
            If objrep Is Nothing = False Then objrep = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Binds the caller's DataTable to layout 10061. The title shows the period as FrmDate to
    ''' ToDate, and gStrRepHeader fills the branch-name object. Returns Nothing when the layout
    ''' cannot be loaded.
    ''' </summary>
    Function GetHOIBSummationRpt(ByVal dt As DataTable, ByVal FrmDate As Date, ByVal ToDate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal workingdate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objrep As New clsCallReport()
        Dim ret As Boolean
        Try
            ret = objrep.GetReport(10061, EnumClass.RptFileTypeEnum.RPT, True)
            If ret = True Then
                objrep.m_Report.Database.Tables(0).SetDataSource(dt)
                With objrep.m_Report
                    Try
                        DirectCast(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Internet Banking Summation between Period " & FrmDate.ToString("dd/MMM/yyyy") & " To " & ToDate.ToString("dd/MMM/yyyy")
                        DirectCast(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Me.gStrRepHeader
                        ' Unlike the other footers, this one shows the time only to the minute, in
                        ' 12-hour hh:mm form.
                        DirectCast(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date " & workingdate.ToString("dd/MMM/yyyy") & " Time " & Now.ToString("hh:mm")
                        DirectCast(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id " & userid & "/" & terminalid
                    Catch ex As Exception
                    End Try
                End With
                Return objrep.m_Report
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetHOIBSummationRpt", g_modName, True)
        Finally
            ' dt is passed ByVal, which copies only the reference, so Clear and Dispose act on the
            ' caller's own table. The caller must not reuse it after this call. Setting dt to
            ' Nothing affects only the local variable.
            If dt Is Nothing = False Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If objrep Is Nothing = False Then objrep = Nothing
        End Try
    End Function


#End Region

End Class
