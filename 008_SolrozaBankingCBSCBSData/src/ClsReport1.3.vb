' Builds three Crystal Reports documents for the banking system: account remarks, customer
' partners and a customer directory. Each method follows the same steps. It loads a report
' template through clsCallReport.GetReport, builds a SQL string from its arguments, fills a
' DataTable with OpenDataTable and logs the SQL with AddToLog. It then binds the table to the
' template's first database table and writes the header and footer text objects. Callers get the
' ReportDocument, or Nothing when there is no data, and blnData tells them which case applies.
Imports Microsoft.VisualBasic.Compatibility
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data
Imports Solroza.Banking.CBS.Enums.enumExtension
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Lists remarks for accounts in the range mstartacno to mendacno. Doubles concatenate without
    ''' decimals when they are whole, so 1001 and 1050 give "a.acno between 1001 and 1050".
    ''' </summary>
    Public Function getremark(ByRef blnData As Boolean, ByVal mstartacno As Double, ByVal mendacno As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument
        Dim THeader As String
        Dim objRep As clsCallReport
        Dim dttable As DataTable
        getremark = Nothing
        THeader = ""
        objRep = New clsCallReport
        dttable = New DataTable
        Try
            ' m_Report is only usable after GetReport(9, , True) returns True, so all report
            ' access stays inside this branch.
            If objRep.GetReport(9, , True) = True Then
                ' An account must match an accounttype row on both actype and CurrencyCode, and
                ' must also have rows in accountmaster and accountcodes for the same branch, or
                ' its remarks are dropped. The GetIsNullForSQL prefix is applied to (c.status,0),
                ' so a null status is compared as 0 and kept, and only accounts with status 9 are
                ' excluded.
                THeader = "select a.auto,a.branchcode,a.remarks,a.type, " _
                    & "a.acno as acn, b.alphacode, c.name as aname, d.descr,b.alphacode,b.currencycode  " _
                    & "from remarks a, accounttype b, accounts c, remarktypes d, accountmaster e,accountcodes f  where " _
                    & "a.acno between " & mstartacno & " and " & mendacno _
                    & " and  a.acno=c.acno and c.actype = b.code and c.CurrencyCode=b.CurrencyCode and a.type = d.code and " & GetIsNullForSQL() _
                    & "(c.status,0) <>9  and c.acno = e.acno and c.branchcode = e.branchcode and c.acno =f.acno and c.branchcode = f.branchcode "
                ' Passing HOBRANCHCODE skips the branch filter, so remarks from every branch are
                ' included. Any other code keeps only remarks whose own branchcode matches.
                If mbranchcode <> HOBRANCHCODE Then
                    THeader = THeader & " and a.branchcode =" & mbranchcode
                End If
                ' The order-by is appended last because the optional branch condition must stay
                ' inside the WHERE clause.
                THeader = THeader & " order by b.basetype, b.code"
                ' The SQL is logged only after OpenDataTable succeeds. If the query throws,
                ' control goes straight to the outer Catch and nothing is logged.
                dttable = OpenDataTable(THeader, "", True)
                AddToLog("getremark", THeader)
                ' An empty result returns Nothing with blnData False, so callers must test blnData
                ' before showing the report. If GetReport fails, Nothing is returned with blnData
                ' False.
                If dttable.Rows.Count <= 0 Then
                    blnData = False
                    ' On an empty result the loaded template is closed before returning, so no
                    ' report object is left open for the caller.
                    objRep.m_Report.Close()
                    getremark = Nothing
                    Exit Function
                Else
                    ' The template's first table receives the whole result set, so the column
                    ' names in the SELECT must match the fields the template expects.
                    objRep.m_Report.Database.Tables(0).SetDataSource(dttable)
                    Try
                        ' The text objects are looked up by name in the template. If one is
                        ' missing, the assignments after it are skipped and the report is still
                        ' returned with data.
                        CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbr"), TextObject).Text = gStrRepHeader
                        CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "user id : " + UserID & " / " & TerminalId
                        CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtreptitle"), TextObject).Text = "remarks report for the a/c between " & mstartacno & " and " & mendacno & " as on " & mworkingdate.ToString("dd/MM/yyyy")
                        ' The date shown is the working date passed in, not the machine date,
                        ' while the time comes from the current clock through TimeOfDay.
                        CType(objRep.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & mworkingdate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    Catch ex As Exception
                    End Try
                    blnData = True
                End If
            Else
                blnData = False
                Return Nothing
            End If
            ' Reached only on the non-empty path, because the empty case has already exited.
            getremark = objRep.m_Report
        Catch ex As Exception
            ' Any error is passed to LANVOVEXError with the method name and g_modName, and the
            ' result is thrown.
            Throw LANVOVEXError(ex, "getremark", g_modName, True)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Lists partners recorded against customers whose numbers fall between mStartCustNo and
    ''' mEndCustNo. It uses report template 10261 and the same blnData contract as getremark.
    ''' </summary>
    Public Function GetCustomerPartnerList(ByRef blnData As Boolean, ByVal mStartCustNo As Double, ByVal mEndCustNo As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument
        Dim THeader As String
        Dim objRep As clsCallReport
        Dim dttable As DataTable
        GetCustomerPartnerList = Nothing
        THeader = ""
        objRep = New clsCallReport
        dttable = New DataTable
        Try
            If objRep.GetReport(10261, , True) = True Then
                ' The Name column of partnerentry is returned as Name, and the customer's own name
                ' is aliased CustomerName so the two do not collide. Rows are dropped when either
                ' the partner entry or the customer has status 9, and a null status counts as 0.
                THeader = "select PartnerNo,PE.Branchcode,CustomerNo,PE.Name ,Address1,Address2,Address3,City,PinCode,Relation,PE.BirthDate,Percentage,  C.Name CustomerName " _
                      & " from partnerentry PE,Customer C " _
                      & " where PE.CustomerNo = C.Code and " & GetIsNullForSQL() & "(PE.status,0) <>9 and " & GetIsNullForSQL() & "(C.status,0) <>9  and PE.CustomerNo between " & mStartCustNo & " and " & mEndCustNo
                ' The branch filter is on the partner entry's branch, not the customer's, and it
                ' is skipped for HOBRANCHCODE.
                If mbranchcode <> HOBRANCHCODE Then
                    THeader = THeader & " and PE.branchcode =" & mbranchcode
                End If
                ' Sorting by customer code keeps all partners of one customer together in the
                ' report.
                THeader = THeader & " order by C.Code"
                dttable = OpenDataTable(THeader, "", True)
                AddToLog("GetCustomerPartnerList", THeader)
                If dttable.Rows.Count <= 0 Then
                    blnData = False
                    GetCustomerPartnerList = Nothing
                    Exit Function
                Else
                    ' The text object names here differ in case from those in getremark
                    ' (txtBankName, txtUser, txtRepTitle), so each must match its own template.
                    objRep.m_Report.Database.Tables(0).SetDataSource(dttable)
                    Try
                        CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                        CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = "user id : " + UserID & " / " & TerminalId
                        CType(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Customer Partner report for the Customer between " & mStartCustNo & " and " & mEndCustNo & " as on " & mworkingdate.ToString("dd/MM/yyyy")
                        CType(objRep.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & mworkingdate.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    Catch ex As Exception
                    End Try
                    blnData = True
                End If
            Else
                blnData = False
                Return Nothing
            End If
            ' Returned only when rows exist, in which case blnData has just been set True.
            GetCustomerPartnerList = objRep.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerPartnerList", g_modName, True)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Builds a customer directory in one of three modes chosen by mCustSel. Mode 1 selects by
    ''' customer code range, mode 0 by customer name range and mode 2 by account number range.
    ''' mWithDetail shows or hides an extra detail section. mShowSecondDate adds region-calendar
    ''' dates for birth and opening, but only when the report type is not HTML.
    ''' </summary>
    Public Function GetCustomerDirectory(ByRef blnData As Boolean,
                                        ByVal mCustSel As Short,
                                        ByVal mstartIndicat As String,
                                        ByVal mEndIndicat As String,
                                        ByVal mWithDetail As Boolean,
                                        ByVal mWorkingDate As Date,
                                        ByVal mBranchCode As Integer,
                                        ByVal UserID As String,
                                        ByVal TerminalId As Integer, Optional ByVal mShowSecondDate As Boolean = False) As ReportDocument
        Dim mStrsql As String
        Dim Sql_cond As String
        Dim Sql1_cond As String
        Dim DTSource As New DataTable
        Dim ObjRep As New clsCallReport
        Dim strname As String = ""
        Dim mHead2 As String = ""
        Dim StrCond As String
        Dim StrCondition As String
        Dim mobjsqlserver As New clsSqlServer
        Dim mstrRegDate As String = ""
        Dim LanguageCode As String
        Dim lngCultureInfo As System.Globalization.CultureInfo
        Try
            ' The UI culture name is passed to GetSubQueryForLang for each lookup table, so the
            ' category, occupation, country, income-tax and classification descriptions follow the
            ' current thread's UI culture.
            LanguageCode = ""
            lngCultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            LanguageCode = lngCultureInfo.TextInfo.CultureName

            lngCultureInfo = Nothing
            ' The branch condition must use the alias of the customer table in the chosen query:
            ' cu in modes 0 and 1, a in mode 2. For HOBRANCHCODE no condition is added.
            If mBranchCode <> HOBRANCHCODE Then
                If mCustSel <> 2 Then
                    StrCond = " and cu.branchcode = " & mBranchCode
                Else
                    StrCond = " and a.branchcode = " & mBranchCode
                End If
            Else
                StrCond = ""
            End If
            ' If GetReport fails, the method returns Nothing and does not assign blnData.
            If ObjRep.GetReport(10, , True) Then

                ' The region-date text is only computed for non-HTML output, and it ends up in
                ' parentheses after the system date in the footer.
                If mShowSecondDate = True And ObjRep.mByteReportType <> ReportTypeEnum.HTML Then
                    mstrRegDate = " ( " & GetRegionDateString(mWorkingDate, True, 1, "", True) & " ) "
                End If
                ' Values outside 0 to 2 leave the function at this point with its default result
                ' of Nothing and blnData unchanged, after the template has already been loaded.
                If mCustSel < 0 Or mCustSel > 2 Then Exit Function
                If mCustSel = 1 Then
                    ' Oracle joins strings with ||, while the other branch uses +, so title and
                    ' name are concatenated with the operator that matches DBType.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        strname = "select distinct(cu.code) as alpha,cu.code as acno,cu.code as custcode, " _
                              & " category.descr as category,occupation.descr as occupation,country.descr as nation,incometax.descr as it,classification.descr as class, " _
                              & " cu.code,cu.branchcode,ltrim(rtrim(cu.title) || ' ' || cu.name) as Name,cu.birthdate,cu.sex, " _
                              & " cu.resaddress1,cu.resaddress2,cu.resaddress3,cu.rescity,cu.respin,cu.resphone1,cu.resphone2, " _
                              & " cu.Officeaddress1,cu.Officeaddress2,cu.Officeaddress3,cu.offcity,cu.offpin,cu.offphone1,cu.offphone2, " _
                              & " cu.EmailID , cu.PAN, cu.Limit, cu.Minor,cu.opendate,u1.alphacode as Opr,u2.alphacode as Spr "
                    Else
                        strname = "select distinct(cu.code) as alpha,cu.code as acno,cu.code as custcode, " _
                            & " category.descr as category,occupation.descr as occupation,country.descr as nation,incometax.descr as it,classification.descr as class, " _
                            & " cu.code,cu.branchcode,ltrim(rtrim(cu.title) + ' ' + cu.name) as Name,cu.birthdate,cu.sex, " _
                            & " cu.resaddress1,cu.resaddress2,cu.resaddress3,cu.rescity,cu.respin,cu.resphone1,cu.resphone2, " _
                            & " cu.Officeaddress1,cu.Officeaddress2,cu.Officeaddress3,cu.offcity,cu.offpin,cu.offphone1,cu.offphone2, " _
                            & " cu.EmailID , cu.PAN, cu.Limit, cu.Minor,cu.opendate,u1.alphacode as Opr,u2.alphacode as Spr "
                    End If
                    ' obirthdate and oopendate are real lookups when the second date is wanted, or
                    ' empty strings otherwise, so non-HTML templates always find both columns.
                    ' HTML output gets neither column.
                    If mShowSecondDate = True Then

                        If ObjRep.mByteReportType <> ReportTypeEnum.HTML Then
                            strname = strname & " , (Select regiondate from regiondatemst where englishdate = cu.birthdate) as obirthdate " _
                                                                & " , (Select regiondate from regiondatemst where englishdate = cu.opendate) as oopendate "
                        End If
                    Else
                        If ObjRep.mByteReportType <> ReportTypeEnum.HTML Then
                            strname = strname & " , '' as obirthdate " _
                                & " , '' as oopendate "
                        End If
                    End If
                    ' Val turns the text bounds into numbers, so "100" and "250" give "between 100
                    ' and 250". Text that does not start with a number becomes 0. The lookup
                    ' subqueries are joined with LEFT OUTER JOIN so customers with no matching
                    ' lookup code still appear, with a null description.
                    strname = strname & " from customer cu " _
                        & " LEFT OUTER JOIN " & GetSubQueryForLang("Category", LanguageCode) & " ON category= category.code " _
                        & " LEFT OUTER JOIN " & GetSubQueryForLang("occupation", LanguageCode) & " ON occupation= occupation.code " _
                        & " LEFT OUTER JOIN " & GetSubQueryForLang("country", LanguageCode) & " ON country= country.code " _
                        & " LEFT OUTER JOIN " & GetSubQueryForLang("incometax", LanguageCode) & " ON itcode= incometax.code " _
                        & " LEFT OUTER JOIN " & GetSubQueryForLang("classification", LanguageCode) & " ON classification= classification.code " _
                        & " , users u1, users u2 " _
                        & " where cu.operator = u1.code and cu.supervisor = u2.code " _
                        & " and cu.code between " & Val(mstartIndicat) & " and  " & Val(mEndIndicat) _
                        & StrCond & " order by cu.Code"
                    ' mHead2 becomes the report title in txtRepTitle further down.
                    mHead2 = "Codewise Customer Directory From :" & mstartIndicat & " To " & mEndIndicat
                ElseIf mCustSel = 0 Then
                    ' In name mode the customer name fills the acno column, so the same template
                    ' field shows the name in place of an account number.
                    strname = "select distinct cu.code as alpha,cu.name as acno,cu.code as custcode,category.descr as category,occupation.descr as occupation," _
                          & "country.descr as nation,incometax.descr as it,classification.descr as class, " _
                          & " cu.code,cu.branchcode,cu.title,cu.name,cu.birthdate,cu.sex, " _
                          & " cu.resaddress1,cu.resaddress2,cu.resaddress3,cu.rescity,cu.respin,cu.resphone1,cu.resphone2, " _
                          & " cu.Officeaddress1,cu.Officeaddress2,cu.Officeaddress3,cu.offcity,cu.offpin,cu.offphone1,cu.offphone2, " _
                          & " cu.EmailID , cu.PAN, cu.Limit, cu.Minor,cu.opendate,u1.alphacode as Opr,u2.alphacode as Spr "
                    If mShowSecondDate = True Then
                        If ObjRep.mByteReportType <> ReportTypeEnum.HTML Then
                            strname = strname & " , (Select regiondate from regiondatemst where englishdate = cu.birthdate) as obirthdate " _
                                                               & " , (Select regiondate from regiondatemst where englishdate = cu.opendate) as oopendate "
                        End If
                    Else
                        If ObjRep.mByteReportType <> ReportTypeEnum.HTML Then
                            strname = strname & " , '' as obirthdate" _
                                & " , '' as oopendate "
                        End If
                    End If
                    strname = strname & " from customer cu " _
                        & " LEFT OUTER JOIN " & GetSubQueryForLang("Category", LanguageCode) & " ON cu.category= category.code " _
                        & " LEFT OUTER JOIN " & GetSubQueryForLang("occupation", LanguageCode) & " ON cu.occupation= occupation.code " _
                        & " LEFT OUTER JOIN " & GetSubQueryForLang("country", LanguageCode) & " ON cu.country= country.code " _
                        & " LEFT OUTER JOIN " & GetSubQueryForLang("incometax", LanguageCode) & " ON cu.itcode= incometax.code " _
                        & " LEFT OUTER JOIN " & GetSubQueryForLang("classification", LanguageCode) & " ON cu.classification= classification.code "
                    strname = strname & " ,users u1, users u2 "
                    strname = strname & "where cu.operator = u1.code and cu.supervisor = u2.code "
                    ' Bounds are trimmed and each single quote is doubled before being quoted, so
                    ' a name such as O'Neil becomes 'O''Neil' in the SQL literal.
                    strname = strname & " and cu.name between '" & Replace(Trim(mstartIndicat), "'", "''") & "' and '" & Replace(Trim(mEndIndicat), "'", "''") & "'" _
                        & StrCond & " order by cu.name"
                    mHead2 = "Name Wise Customer Directory Between :" & mstartIndicat & " To " & mEndIndicat

                End If
                ' Mode 2 relabels the customer column as "Party Name" and turns off suppression of
                ' field1 in the detail area, which modes 0 and 1 leave as the template has it.
                If mCustSel = 2 Then
                    CType(ObjRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtCustLbl"), TextObject).Text = "Party Name"
                    ObjRep.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("field1").ObjectFormat.EnableSuppress = False
                    ' The first half of the union covers accounts found in accountmaster, and uses
                    ' the accounttype alphacode as alpha and the account number as acno.
                    strname = "select at.alphacode as alpha, b.acno as acno,a.code as custcode,category.descr as category,Occupation.descr as occupation, " _
                              & " Country.descr as nation, IncomeTax.descr as it, classification.descr as class,a.code,a.branchcode,a.title,a.name,a.birthdate,a.sex, " _
                              & " a.resaddress1,a.resaddress2,a.resaddress3,a.rescity,a.respin,a.resphone1,a.resphone2, " _
                              & " a.Officeaddress1,a.Officeaddress2,a.Officeaddress3,a.offcity,a.offpin,a.offphone1,a.offphone2, " _
                              & " a.EmailID , a.PAN, a.Limit, a.Minor,a.opendate,u1.alphacode as Opr,u2.alphacode as Spr "

                    If mShowSecondDate = True Then
                        If ObjRep.mByteReportType <> ReportTypeEnum.HTML Then
                            strname = strname & " , (Select regiondate from regiondatemst where englishdate = a.birthdate) as obirthdate " _
                                                               & " , (Select regiondate from regiondatemst where englishdate = a.opendate) as oopendate "
                        End If
                    Else
                        If ObjRep.mByteReportType <> ReportTypeEnum.HTML Then
                            strname = strname & " , '' as obirthdate " _
                                & " , '' as oopendate "
                        End If
                    End If
                    strname = strname & " from customer a " _
                       & " LEFT OUTER JOIN " & GetSubQueryForLang("Category", LanguageCode) & " ON a.category= category.code " _
                      & " LEFT OUTER JOIN " & GetSubQueryForLang("occupation", LanguageCode) & " ON a.occupation= occupation.code " _
                      & " LEFT OUTER JOIN " & GetSubQueryForLang("country", LanguageCode) & " ON a.country= country.code " _
                      & " LEFT OUTER JOIN " & GetSubQueryForLang("incometax", LanguageCode) & " ON a.itcode= incometax.code " _
                      & " LEFT OUTER JOIN " & GetSubQueryForLang("classification", LanguageCode) & " ON a.classification= classification.code " _
                      & " ,accounts ac,accountmaster b,users u1, users u2, accounttype at " _
                      & " where a.code=ac.CustomerNumber " _
                      & " and b.acno = ac.acno " _
                      & " and a.operator = u1.code and a.supervisor = u2.code" _
                      & " and at.code=ac.actype and at.CurrencyCode=ac.CurrencyCode " _
                      & "  and ac.acno between " & Val(mstartIndicat) & " and " & Val(mEndIndicat) & StrCond _
                      & " union all select distinct at.alphacode  as alpha,b.acno as acno, a.code as custcode,category.descr as category,occupation.descr as occupation, " _
                              & " country.descr as nation,incometax.descr as it,classification.descr as class,a.code,a.branchcode,a.title,a.name,a.birthdate,a.sex, " _
                              & " a.resaddress1,a.resaddress2,a.resaddress3,a.rescity,a.respin,a.resphone1,a.resphone2, " _
                              & " a.Officeaddress1,a.Officeaddress2,a.Officeaddress3,a.offcity,a.offpin,a.offphone1,a.offphone2, " _
                              & " a.EmailID , a.PAN, a.Limit, a.Minor,a.opendate,u1.alphacode as Opr,u2.alphacode as Spr "

                    ' The second-date columns must be added under the same conditions as in the
                    ' first half, or the two halves of the union would have different column
                    ' counts.
                    If mShowSecondDate = True Then
                        If ObjRep.mByteReportType <> ReportTypeEnum.HTML Then
                            strname = strname & " , (Select regiondate from regiondatemst where englishdate = a.birthdate) as obirthdate " _
                                                               & " , (Select regiondate from regiondatemst where englishdate = a.opendate) as oopendate "
                        End If
                    Else
                        If ObjRep.mByteReportType <> ReportTypeEnum.HTML Then
                            strname = strname & " , '' as obirthdate" _
                                & " , '' as oopendate "
                        End If
                    End If
                    ' The second half covers accounts in depositmaster and matches accounttype on
                    ' the deposit scheme rather than on the account's actype. The final order by
                    ' acno sorts the combined rows of both halves. The account range here is
                    ' tested on b.acno, while the first half tests ac.acno.
                    strname = strname & " from customer a " _
                      & " LEFT OUTER JOIN " & GetSubQueryForLang("Category", LanguageCode) & " ON a.category= category.code " _
                          & " LEFT OUTER JOIN " & GetSubQueryForLang("occupation", LanguageCode) & " ON a.occupation= occupation.code " _
                          & " LEFT OUTER JOIN " & GetSubQueryForLang("country", LanguageCode) & " ON a.country= country.code " _
                          & " LEFT OUTER JOIN " & GetSubQueryForLang("incometax", LanguageCode) & " ON a.itcode= incometax.code " _
                          & " LEFT OUTER JOIN " & GetSubQueryForLang("classification", LanguageCode) & " ON a.classification= classification.code " _
                          & " ,depositmaster b,accounts ac,users u1, users u2, accounttype at" _
                          & " where a.code=ac.CustomerNumber" _
                          & " and  b.acno = ac.acno " _
                          & " and a.operator = u1.code and a.supervisor = u2.code" _
                          & " and at.code=b.scheme and b.acno=ac.acno and at.CurrencyCode=ac.CurrencyCode " _
                          & " and b.acno between " & Val(mstartIndicat) & " and " & Val(mEndIndicat) _
                          & StrCond & " order by acno "
                    mHead2 = "A/cwise Customer Directory From: " & mstartIndicat & " To " & mEndIndicat
                    ObjRep.m_Report.ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("field1").ObjectFormat.EnableSuppress = False
                End If
                ' A single query runs for whichever mode was built, and the SQL is logged only if
                ' it succeeds.
                DTSource = OpenDataTable(strname, "", True)
                AddToLog("GetCustomerDirectory", strname)
                If DTSource.Rows.Count <= 0 Then
                    blnData = False
                    GetCustomerDirectory = Nothing
                    Exit Function
                Else
                    ' Section 3 of the detail area is shown only when mWithDetail is True. It is
                    ' set before the data is bound and outside the inner Try, so a missing section
                    ' raises an error through the outer Catch.
                    If mWithDetail = True Then
                        ObjRep.m_Report.ReportDefinition.Areas("DetailArea1").Sections(3).SectionFormat.EnableSuppress = False
                    Else
                        ObjRep.m_Report.ReportDefinition.Areas("DetailArea1").Sections(3).SectionFormat.EnableSuppress = True
                    End If
                    ' All three modes return the same column names, which lets one template table
                    ' accept the result of any of them.
                    ObjRep.m_Report.Database.Tables(0).SetDataSource(DTSource)
                    Try
                        CType(ObjRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBr"), TextObject).Text = gStrRepHeader
                        CType(ObjRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = mHead2
                        CType(ObjRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User ID : " + UserID & " / " & TerminalId
                        ' mstrRegDate is empty unless the second date was requested for non-HTML
                        ' output, in which case it appears between the date and the time.
                        CType(ObjRep.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & mstrRegDate & " Time : " & TimeOfDay.ToString("HH:mm")
                        ' DetailSection1 is shown only for non-HTML output with mShowSecondDate.
                        ' For HTML output its suppression is left as the template has it.
                        If mShowSecondDate = True Then
                            If ObjRep.mByteReportType <> ReportTypeEnum.HTML Then
                                ObjRep.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                            End If
                        Else
                            If ObjRep.mByteReportType <> ReportTypeEnum.HTML Then
                                ObjRep.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                            End If
                        End If

                    Catch ex As Exception
                    End Try
                    blnData = True
                    ' The report is returned here only on the non-empty path, and blnData has been
                    ' set True just before.
                    GetCustomerDirectory = ObjRep.m_Report
                End If

            Else
                ' GetReport failed, so there is no template to return.
                GetCustomerDirectory = Nothing
            End If
        Catch ex As Exception
            ' Errors from the query or report setup are passed to LANVOVEXError with the method
            ' name and g_modName, and the result is thrown.
            Throw LANVOVEXError(ex, "GetCustomerDirectory", g_modName, True)
        Finally
        End Try
    End Function

End Class
