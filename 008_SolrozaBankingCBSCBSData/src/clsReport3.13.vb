' Builds Crystal Reports documents for two reports: a customer liability report that lists
' customer master rows beside account tables supplied by the caller, and a service tax breakdown
' with an optional per-account summary. Each report method loads a layout by number through
' clsCallReport and fills a DataTable by SQL. It then binds that table, and any subreport tables,
' to the loaded report and writes the header text objects. A ByRef Boolean tells the caller
' whether data was found. AddToLog can append query text to a log file, and a set of properties
' reads and writes branch, bank, user and terminal values.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Configuration
Imports System.Web
Imports System.Web.HttpContext
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport3
    Inherits clsCommon

    ''' <summary>
    ''' Returns layout 10205 filled, with blndata set to True, or returns Nothing. The customer
    ''' range arrives as strings and is checked only by parsing. dtAcDetails and dtAcList are bound
    ''' unchanged to the two subreports, so the caller must build them with the columns the layout
    ''' expects.
    ''' </summary>
    Public Function GetCustLiabilityDetails(ByRef blndata As Boolean, ByVal mlngStCustNo As String, ByVal mlngEnCustNo As String, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal dtAcDetails As DataTable, dtAcList As DataTable) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objRepLayout As clsCallReport
        Dim rsCustomer As DataTable
        Dim rowCust As DataRow
        Dim rsrd12 As DataTable
        Dim rd12 As DataRow
        Dim strQuery As String
        Dim lngCustNo As Long
        Dim intEnCustNo As Integer
        Dim dtCustDetails As New DataTable
        rsCustomer = Nothing
        rowCust = Nothing
        rsrd12 = Nothing
        rd12 = Nothing
        objRepLayout = New clsCallReport
        Dim objCust As dCustomer
        objCust = New dCustomer
        Dim repHeader As Solroza.General.NewHeader
        lngCustNo = 0
        Try
            ' If the layout cannot be loaded, the Else branch sets blndata to False and returns
            ' Nothing.
            If objRepLayout.GetReport(10205, RptFileTypeEnum.RTF, True) = True Then
                ' A non-numeric start or end number jumps to Ex, outside the Try. The Finally
                ' still runs, and the function returns Nothing with blndata left as the caller
                ' passed it.
                If Integer.TryParse(mlngStCustNo, lngCustNo) = False Then GoTo Ex
                If Integer.TryParse(mlngEnCustNo, intEnCustNo) = False Then GoTo Ex
                ' Both range strings go into the SQL text as given, and the two parses above are
                ' what keep them numeric. BETWEEN is inclusive, so a range of 100 to 100 returns
                ' the single customer 100.
                strQuery = " SELECT CODE, CUSTOMERTYPE,ShortName, Name, GuardianName, ResPhone1, BirthDate, " & _
                           " ResAddress1, ResAddress2, ResAddress3, ResCity, ResPin, CellPhone, AnniversaryDate, " & _
                           "EmailID, Web, Designation, Membertype, " & _
                           " MemberNo, TotalValueOfShares, CustomerRemarks, NoofShares " & _
                           " FROM CUSTOMER " & _
                           " WHERE CODE BETWEEN " & mlngStCustNo & " AND " & mlngEnCustNo & " AND BRANCHCODE = " & mBranchCode
                rsCustomer = OpenDataTable(strQuery, rsCustomer, "", True)
                ' An empty range also jumps to Ex, so blndata is not changed on this path either.
                If rsCustomer.Rows.Count = 0 Then objCust = Nothing : GoTo Ex
                ' getcustTable supplies the schema whose columns are filled below, and the main
                ' report section reads this table.
                rsrd12 = getcustTable()
                For rowi As Int32 = 0 To rsCustomer.Rows.Count - 1
                    rowCust = rsCustomer.Rows(rowi)
                    rd12 = rsrd12.NewRow
                    rd12.Item("CustomerID") = Val(rowCust("Code").ToString)
                    With objCust
                        ' Codes 1 to 4 map to labels. Any other value gives an empty type,
                        ' including a blank field, which Val turns into 0.
                        Select Case Val(rowCust("CustomerType").ToString)
                            Case 1
                                rd12.Item("CustomerType") = "Individual"
                            Case 2
                                rd12.Item("CustomerType") = "NRI"
                            Case 3
                                rd12.Item("CustomerType") = "Corporate"
                            Case 4
                                rd12.Item("CustomerType") = "Trust"
                            Case Else
                                rd12.Item("CustomerType") = ""
                        End Select
                    End With
                    rd12.Item("ShortName") = rowCust("ShortName").ToString
                    rd12.Item("CustomerName") = rowCust("Name").ToString
                    rd12.Item("GuardianName") = rowCust("GuardianName").ToString
                    rd12.Item("Phone") = rowCust("ResPhone1").ToString
                    ' A null birth date leaves the column at its default. Otherwise the value is
                    ' stored in its string form, while the anniversary date below is copied
                    ' without conversion.
                    If IsDBNull(rowCust.Item("BirthDate")) = False Then
                        rd12.Item("BirthDate") = rowCust!BirthDate.ToString
                    End If
                    rd12.Item("CustAdd1") = rowCust("ResAddress1").ToString
                    rd12.Item("CustAdd2") = rowCust("ResAddress2").ToString
                    rd12.Item("CustAdd3") = rowCust("ResAddress3").ToString
                    rd12.Item("CustCity") = rowCust("ResCity").ToString
                    rd12.Item("CustPin") = rowCust("ResPin").ToString
                    rd12.Item("CustMobile") = rowCust("CellPhone").ToString
                    If IsDBNull(rowCust.Item("AnniversaryDate")) = False Then
                        rd12.Item("CustAnniversary") = rowCust("AnniversaryDate")
                    End If
                    rd12.Item("CustEmail") = rowCust("EmailID").ToString
                    rd12.Item("CustWeb") = rowCust("Web").ToString
                    rd12.Item("CustDesignation") = rowCust("Designation").ToString
                    ' Only 1 and 3 have their own labels, so every other value prints Nominal: a
                    ' "2" does, and so does an empty field, which Val reads as 0.
                    If Val(rowCust("Membertype").ToString) = 1 Then
                        rd12.Item("CustMemberType") = "Normal"
                    ElseIf Val(rowCust("Membertype").ToString) = 3 Then
                        rd12.Item("CustMemberType") = "Associate"
                    Else
                        rd12.Item("CustMemberType") = "Nominal"
                    End If
                    rd12.Item("CustMemberNo") = rowCust("MemberNo").ToString
                    ' Val reads the leading number, so "1500.50" gives 1500.5 and a blank gives 0.
                    rd12.Item("CustCapital") = Val(rowCust("TotalValueOfShares").ToString)
                    rd12.Item("CustRemarks") = rowCust("CustomerRemarks").ToString
                    rd12.Item("CustShares") = Val(rowCust("NoofShares").ToString)
                    rsrd12.Rows.Add(rd12)
                Next
                ' The query is logged once, after the loop, and only when logging is switched on
                ' inside AddToLog.
                AddToLog("GetCustLiabilityDetails", strQuery)
                If rsrd12.Rows.Count <= 0 Then blndata = False : Return Nothing
                ' The names "AcDetails" and "ACLIST" must match the subreports in layout 10205. A
                ' missing name throws here and the error is rethrown through LANVOVEXError.
                objRepLayout.m_Report.Subreports("AcDetails").Database.Tables(0).SetDataSource(dtAcDetails)
                ' Each subreport gets its own caller-supplied table, and the main section then
                ' reads rsrd12.
                objRepLayout.m_Report.Subreports("ACLIST").Database.Tables(0).SetDataSource(dtAcList)
                objRepLayout.m_Report.Database.Tables(0).SetDataSource(rsrd12)
                ' NewHeader is built from the application base directory and supplies the bank
                ' name printed in the header.
                repHeader = New Solroza.General.NewHeader(General.NewHeader.Products.CBS, AppDomain.CurrentDomain.BaseDirectory)
                Try
                    ' All four text objects must exist in section 0 of Area1. A missing name
                    ' throws, and the error is rethrown wrapped, so no report is returned.
                    CType(objRepLayout.m_Report.ReportDefinition.Areas.Item("Area1").Sections(0).ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = repHeader.ClientName1
                    CType(objRepLayout.m_Report.ReportDefinition.Areas.Item("Area1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Customer Liability Detail Report"
                    ' The date comes from the working date passed in, but the time is the server's
                    ' current clock, giving text of the form "Date : dd/MM/yyyy Time : HH:mm".
                    CType(objRepLayout.m_Report.ReportDefinition.Areas.Item("Area1").Sections(0).ReportObjects.Item("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(objRepLayout.m_Report.ReportDefinition.Areas.Item("Area1").Sections(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "GetNPACustList", g_modName, True)
                End Try
            Else
                blndata = False : Return Nothing
            End If
            blndata = True
            Return objRepLayout.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPACustList", g_modName, True)
        Finally
            ' Runs on every exit path, including the GoTo and Return paths.
            repHeader = Nothing
        End Try
' Reaching the end through this label returns Nothing, the function's default value.
Ex:

    End Function

    ''' <summary>
    ''' These six properties only pass values to and from the matching gbl fields, with no checks or
    ''' conversion.
    ''' </summary>
    Public Property gBranchName() As String
        Get
            Return gblBranchName
        End Get
        Set(ByVal value As String)
            gblBranchName = value
        End Set
    End Property

    Public Property gBranchCity() As String
        Get
            Return gblBranchCity
        End Get
        Set(ByVal value As String)
            gblBranchCity = value
        End Set
    End Property

    Public Property gBankName() As String
        Get
            Return gblBankName
        End Get
        Set(ByVal value As String)
            gblBankName = value
        End Set
    End Property

    Public Property gBranchState() As String
        Get
            Return gblBranchState
        End Get
        Set(ByVal value As String)
            gblBranchState = value
        End Set
    End Property

    Public Property gTerminalID() As String
        Get
            Return gblTerminalID
        End Get
        Set(ByVal value As String)
            gblTerminalID = value
        End Set
    End Property

    Public Property gUserID() As String
        Get
            Return gblUserId
        End Get
        Set(ByVal value As String)
            gblUserId = value
        End Set
    End Property

    ''' <summary>
    ''' Writes only when MQuery equals "Query". The folder comes from the QueryType app setting
    ''' mapped through the current HTTP request, so HttpContext.Current must be available; the
    ''' folder is created on first use.
    ''' </summary>
    Private Sub AddToLog(ByVal pFunctionName As String, ByVal pQuery As String)
        If MQuery = "Query" Then
            Dim bFile As Int16
            Dim sPath As String
            bFile = CShort(FreeFile())
            sPath = HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("QueryType"))
            If Directory.Exists(sPath) = True Then
            Else
                Directory.CreateDirectory(sPath)
            End If
            ' Each call appends a block to ClsReport3.log in that folder: a dashed separator, the
            ' current time, the function name and the query. FreeFile supplies an unused file
            ' number, which is closed straight after writing.
            FileOpen(bFile, sPath & "\ClsReport3.log", OpenMode.Append)
            PrintLine(bFile, "--------" & vbNewLine & Now() & vbNewLine & pFunctionName & vbNewLine & pQuery)
            FileClose(bFile)
        End If
    End Sub

    ''' <summary>
    ''' Deletes every npahistory row whose workingdate equals the given date, then returns True.
    ''' Failures are rethrown wrapped, so False is never returned. WorkingDate is untyped and is
    ''' formatted by GetDateStringForSQL.
    ''' </summary>
    Public Function RemoveHistroy(ByVal WorkingDate) As Boolean
        Dim strQuery As String

        strQuery = "delete from npahistory where workingdate = '" & GetDateStringForSQL(WorkingDate, False) & "'"
        Try
            ' Both branches run the same statement with 180 as the third argument. Only the second
            ' argument differs: False for Oracle and True for any other database type.
            If DBType = DataBaseTypeEnum.Oracle Then ExecuteQuery(strQuery, False, 180) Else ExecuteQuery(strQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveHistroy", "", True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns a report of charges per account from staxApplyLog for the given date and branch
    ''' range. A pDetailSum of 1 gives only the dated detail, and any other value adds a per-account
    ''' summary subreport.
    ''' </summary>
    Public Function GetServiceTaxBifurcation(ByRef blnData As Boolean, ByVal pstBr As Double, ByVal pEnBr As Double, ByVal pStDate As Date, ByVal pEndDate As Date, ByVal pDetailSum As Integer, mworkingdate As Date, ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objRepLayout As clsCallReport
        Dim pReportNo As Integer
        Dim DrsSum As DataTable
        Dim strFullQuery As String
        Dim strSumQuery As String
        Dim drs As New DataTable
        DrsSum = New DataTable
        objRepLayout = New clsCallReport
        Try
            ' Layout 9131 must contain the ServiceTaxBifurCationSubSum subreport bound below,
            ' while 9130 is used without it.
            If pDetailSum = 1 Then
                pReportNo = 9130
            Else
                pReportNo = 9131
            End If
            If objRepLayout.GetReport(pReportNo, RptFileTypeEnum.Crystal, True) = True Then
                ' Charges are split by ChargesType: type 1 goes to ServiceTax, type 2 to
                ' Education, and null or any other type to Amount. Each sum sits inside the null
                ' check, so a kind with no rows shows 0. For example, one account on one date with
                ' charges 100 (type 5), 12 (type 1) and 3 (type 2) gives Amount 100, ServiceTax 12
                ' and Education 3. Accounts with status 9 and log rows with status 9 are excluded,
                ' and only accounts whose Authorised is 0 or null are counted.
                strFullQuery = " select  s.refdate,a.Acno,a.Name,   " & GetIsNullForSQL() & "(sum(case When ( s.ChargesType Is Null or s.ChargesType not in (1,2)) " & _
                                          "then charges end),0) Amount,    " & GetIsNullForSQL() & "(sum(case When s.ChargesType = 1 " & _
                                          "then charges end),0) ServiceTax,    " & GetIsNullForSQL() & "(Sum(case When s.ChargesType = 2 " & _
                                          "then charges end),0) Education ,0 as chargesType, '' as Description  " & _
                                          " from  Accounts a,staxApplyLog s  left Outer Join chargesmaster c " & _
                                          "on  c.ChargesNo = s.chargesType  " & _
                                          "where a.acno = s.partyAcno   and " & GetIsNullForSQL() & "(a.status,0) <> 9 and " & GetIsNullForSQL() & "(a.Authorised,0) = 0 " & _
                                          "  and s.refdate Between '" & GetDateStringForSQL(pStDate, False) & " ' and '" & GetDateStringForSQL(pEndDate, False) & " ' " & _
                                          "  and " & GetIsNullForSQL() & "(s.Status,0) <> 9    and s.BranchCode Between " & pstBr & " and " & pEnBr & "    " & _
                                          "Group By s.refdate,a.Acno,a.Name   order by a.acno "
                ' The summary query uses the same filters and splits but groups by account and
                ' name only, so it totals each account over the whole period.
                If pDetailSum <> 1 Then
                    strSumQuery = " select  a.Acno,a.Name,   " & GetIsNullForSQL() & "(sum(case When ( s.ChargesType Is Null or s.ChargesType not in (1,2)) " & _
                                          "then charges end),0) Amount,    " & GetIsNullForSQL() & "(sum(case When s.ChargesType = 1 " & _
                                          "then charges end),0) ServiceTax,    " & GetIsNullForSQL() & "(Sum(case When s.ChargesType = 2 " & _
                                          "then charges end),0) Education ,0 as chargesType, '' as Description  " & _
                                          " from  Accounts a,staxApplyLog s  left Outer Join chargesmaster c " & _
                                          "on  c.ChargesNo = s.chargesType   " & _
                                          "where a.acno = s.partyAcno   and " & GetIsNullForSQL() & "(a.status,0) <> 9 and " & GetIsNullForSQL() & "(a.Authorised,0) = 0 " & _
                                          "  and s.refdate Between '" & GetDateStringForSQL(pStDate, False) & " ' and '" & GetDateStringForSQL(pEndDate, False) & " ' " & _
                                          "  and " & GetIsNullForSQL() & "(s.Status,0) <> 9    and s.BranchCode Between " & pstBr & " and " & pEnBr & "  " & _
                                          " Group By a.Acno,a.Name   order by a.acno "

                End If
                ' Only the detail query is logged; the summary query is not.
                AddToLog("GetServiceTaxBifurcation", strFullQuery)
                drs = OpenDataTable(strFullQuery, "", True)
                ' When there are no detail rows, the summary query is never run, and the caller
                ' gets Nothing with blnData set to False.
                If drs.Rows.Count = 0 Then blnData = False : Return Nothing
                If pDetailSum <> 1 Then
                    DrsSum = OpenDataTable(strSumQuery, "", True)
                    objRepLayout.m_Report.Subreports("ServiceTaxBifurCationSubSum").Database.Tables(0).SetDataSource(DrsSum)
                End If
                objRepLayout.m_Report.Database.Tables(0).SetDataSource(drs)
                Dim txtText14 As CrystalDecisions.CrystalReports.Engine.TextObject
                ' Text14 in the page header shows the period, text13 gets gStrRepHeader, and
                ' text16 shows the user and terminal.
                txtText14 = objRepLayout.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("Text14")
                txtText14.Text = " Service Tax BifurCation For Period  " + pStDate.ToString("dd/MM/yyyy") + "  And " + pEndDate.ToString("dd/MM/yyyy") + ""

                CType(objRepLayout.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(objRepLayout.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            End If
            blnData = True
            Return objRepLayout.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetServiceTaxBifurcation", g_modName, True)
        Finally

        End Try
    End Function

End Class
