' Builds Crystal Reports documents for head-office listings: customer document rules by country,
' senior citizens, forward-booked cheques, offline limits, clearing banks and clearing branches.
' Each public function follows the same path. It asks clsCallReport.GetReport for the layout by
' ReportId, then builds a SQL string and loads it with OpenDataTable. It binds the result to the
' report's first database table and writes four page-header text objects. String filters that
' reach the SQL first pass through SqlLiteralList, while Integer filters are concatenated
' directly. Each report function reports through the ByRef BlnData flag plus the returned
' ReportDocument, and sends failures through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient
Imports System.Text.RegularExpressions
Imports VstlCKBarcode128


Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Accepts one or more comma-separated literals, each either an optionally negative integer or
    ''' a single-quoted string whose embedded quotes are doubled, with optional spaces around the
    ''' commas. For example "1, -2" and "'IN','US'" match, and "'O''Brien'" matches as one literal.
    ''' "'O'Brien'" does not match, because the text after 'O' is not a comma. An empty string has
    ''' no literal and fails. \z anchors at the true end, so a trailing newline is rejected, unlike
    ''' $. Being Shared ReadOnly, the pattern is built once for the class.
    ''' </summary>
    Private Shared ReadOnly SqlLiteralListPattern As New Regex("^\s*(-?[0-9]+|'(?:[^']|'')*')(\s*,\s*(-?[0-9]+|'(?:[^']|'')*'))*\s*\z")

    ''' <summary>
    ''' Acts as a gate between caller text and SQL concatenation. It returns the argument itself,
    ''' untouched and spaces included, so the caller splices exactly what was checked.
    ''' </summary>
    Private Shared Function SqlLiteralList(ByVal value As String, ByVal paramName As String) As String
        ' Nothing and any non-matching text throw ArgumentException naming the parameter. Callers
        ' catch it and rethrow it through LANVOVEXError, so a bad filter aborts the report instead of
        ' running a partial query.
        If value Is Nothing OrElse Not SqlLiteralListPattern.IsMatch(value) Then
            Throw New ArgumentException("Invalid value.", paramName)
        End If
        Return value
    End Function

    ''' <summary>
    ''' Returns the customer-document report, optionally limited to selected customer categories and
    ''' to a list of country codes. BlnData is False with Nothing returned when the query finds no
    ''' rows. mBranchCode is accepted but never used in this query.
    ''' </summary>
    Public Function getCustomerDocument(ByRef BlnData As Boolean, ByVal strCountry As String, ByVal chkAllType As Boolean, ByVal chkIndi As Boolean, ByVal chkBusiHo As Boolean, ByVal chkTrust As Boolean, ByVal chkNetWorth As Boolean, ByVal chkNonResi As Boolean, ByVal RptTitle As String, ByVal userid As String, ByVal terminalid As Integer, ByVal mBranchCode As String, ByVal workingdate As DateTime) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strQuery As String = ""
        Dim strQuery1 As String = ""
        Dim dtCustomerDocument As New DataTable
        Dim repClass As New clsCallReport
        Try
            'Get Report Object for Customer Document Report
            If repClass.GetReport(ReportId.Customer_Document, EnumClass.RptFileTypeEnum.RPT, True) = True Then
                ' Order matters here: all five category columns and their labels are hidden first,
                ' and only then are the checked categories shown again. Doing it the other way
                ' round would leave every column hidden. When chkAllType is True neither block
                ' runs, so the layout's own settings decide visibility.
                If chkAllType = False Then
                    ' A missing object name throws inside this Try and skips the remaining
                    ' suppressions. The empty Catch lets the report go on, and the second block
                    ' still runs because it has its own Try.
                    Try
                        repClass.m_Report.ReportDefinition.ReportObjects("Indiv1").ObjectFormat.EnableSuppress = True
                        repClass.m_Report.ReportDefinition.ReportObjects("BusiHou1").ObjectFormat.EnableSuppress = True
                        repClass.m_Report.ReportDefinition.ReportObjects("nonresi1").ObjectFormat.EnableSuppress = True
                        repClass.m_Report.ReportDefinition.ReportObjects("trust1").ObjectFormat.EnableSuppress = True
                        repClass.m_Report.ReportDefinition.ReportObjects("highnetworth1").ObjectFormat.EnableSuppress = True
                        repClass.m_Report.ReportDefinition.ReportObjects("lblTrust").ObjectFormat.EnableSuppress = True
                        repClass.m_Report.ReportDefinition.ReportObjects("lblNonResidentCitizen").ObjectFormat.EnableSuppress = True
                        repClass.m_Report.ReportDefinition.ReportObjects("lblIndividual").ObjectFormat.EnableSuppress = True
                        repClass.m_Report.ReportDefinition.ReportObjects("lblHighNetWorthIndividual").ObjectFormat.EnableSuppress = True
                        repClass.m_Report.ReportDefinition.ReportObjects("lblBusinessHouse").ObjectFormat.EnableSuppress = True

                    Catch ex As Exception

                    End Try
                    Try
                        If chkIndi = True Then
                            ' With Option Strict Off, the Integer 1 is converted implicitly to the
                            ' formula text "1", which the layout reads as the category flag. Flags
                            ' for unchecked categories are left as the layout defines them.
                            repClass.m_Report.DataDefinition.FormulaFields("flgInd").Text = 1
                            repClass.m_Report.ReportDefinition.ReportObjects("Indiv1").ObjectFormat.EnableSuppress = False
                            repClass.m_Report.ReportDefinition.ReportObjects("lblIndividual").ObjectFormat.EnableSuppress = False
                        End If
                        If chkNonResi = True Then
                            repClass.m_Report.DataDefinition.FormulaFields("flgNonRes").Text = 1
                            repClass.m_Report.ReportDefinition.ReportObjects("nonresi1").ObjectFormat.EnableSuppress = False
                            repClass.m_Report.ReportDefinition.ReportObjects("lblNonResidentCitizen").ObjectFormat.EnableSuppress = False
                        End If
                        If chkBusiHo = True Then
                            repClass.m_Report.DataDefinition.FormulaFields("flgBusHou").Text = 1
                            repClass.m_Report.ReportDefinition.ReportObjects("BusiHou1").ObjectFormat.EnableSuppress = False
                            repClass.m_Report.ReportDefinition.ReportObjects("lblBusinessHouse").ObjectFormat.EnableSuppress = False
                        End If
                        If chkTrust = True Then
                            repClass.m_Report.DataDefinition.FormulaFields("flgTrust").Text = 1
                            repClass.m_Report.ReportDefinition.ReportObjects("trust1").ObjectFormat.EnableSuppress = False
                            repClass.m_Report.ReportDefinition.ReportObjects("lblTrust").ObjectFormat.EnableSuppress = False
                        End If
                        If chkNetWorth = True Then
                            repClass.m_Report.DataDefinition.FormulaFields("flgNetWorth").Text = 1
                            repClass.m_Report.ReportDefinition.ReportObjects("highnetworth1").ObjectFormat.EnableSuppress = False
                            repClass.m_Report.ReportDefinition.ReportObjects("lblHighNetWorthIndividual").ObjectFormat.EnableSuppress = False
                        End If

                    Catch ex As Exception

                    End Try
                End If
                ' VB treats Nothing as equal to "", so both Nothing and an empty string skip the
                ' country filter and list every country. For example, strCountry "'IN','US'" gives
                ' " and c.code in ('IN','US')". Text that fails the pattern throws
                ' ArgumentException before any SQL runs.
                If strCountry <> "" Then
                    strQuery1 = " and c.code in (" & SqlLiteralList(strCountry, "strCountry") & ")"
                End If
                ' Uses an implicit comma join with the condition in WHERE, so a document row whose
                ' country has no match in country is dropped from the report.
                strQuery = " select cd.code  as docCode, documentname , individual , nonresidentcitizen , businesshouse,trust, cd.Society,  highnetworthindividual , country , c.descr as countryname from CustomerDocument cd, country c " & _
                 " where cd.country = c.code " & strQuery1
                dtCustomerDocument = OpenDataTable(strQuery, "", True)

                ' An empty result returns early. The Finally block still runs on this Exit
                ' Function, so the table is released on this path too.
                If dtCustomerDocument.Rows.Count <= 0 Then
                    BlnData = False
                    getCustomerDocument = Nothing
                    Exit Function
                End If
                ' Only Tables(0) is bound, so the layout is expected to draw every field from this
                ' single table.
                repClass.m_Report.Database.Tables(0).SetDataSource(dtCustomerDocument)
                ' Header objects are set inside their own Try with an empty Catch. A layout
                ' lacking one of these text objects still returns a report, but the header objects
                ' after the missing one stay unset.
                Try
                    ' TimeOfDay is a Date on the minimum date, and VB's Date-to-String conversion
                    ' then shows only the time. The header thus reads as a dd/MM/yyyy date, a
                    ' space and the current time in the culture's time format.
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Today.ToString("dd/MM/yyyy") & " " & TimeOfDay
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :- " & userid & "/" & terminalid
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' The title shows the business working date passed in, not the clock date used
                    ' above. MMM gives the abbreviated month name of the current culture.
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RptTitle & " As On Date : - " & workingdate.ToString("dd/MMM/yyyy")
                Catch ex As Exception

                End Try
            End If
            ' Reached when the data path did not exit early.
            BlnData = True
            getCustomerDocument = repClass.m_Report

        Catch ex As Exception
            ' LANVOVEXError receives the function name and g_modName so the error can be traced to
            ' this report.
            Throw LANVOVEXError(ex, "getCustomerDocument", g_modName, True)
        Finally
            ' Finally runs on the normal return, on the early empty-data exit and when
            ' LANVOVEXError is thrown. Clear and Dispose act only on the local table, and setting
            ' repClass to Nothing drops only this local reference, so the returned m_Report stays
            ' reachable by the caller.
            If Not dtCustomerDocument Is Nothing Then
                dtCustomerDocument.Clear()
                dtCustomerDocument.Dispose()
                dtCustomerDocument = Nothing
            End If
            If Not repClass Is Nothing Then
                repClass = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Lists customers flagged as senior citizens whose code lies between frmCust and toCust, both
    ''' ends included, with each of their accounts. A reversed range such as 200 to 100 matches
    ''' nothing, so BlnData is False.
    ''' </summary>
    Public Function getSeniorCitizenReg(ByRef BlnData As Boolean, ByVal RptTitle As String, ByVal frmCust As Integer, ByVal toCust As Integer, ByVal userid As String, ByVal terminalid As Integer, ByVal mBranchCode As String, ByVal workingdate As DateTime) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strQuery As String = ""
        Dim strQuery1 As String = ""
        Dim dtCustomerDocument As New DataTable
        Dim repClass As New clsCallReport
        Try
            'Get Report Object for Senior Citizen Register
            If repClass.GetReport(ReportId.SeniorCitizen_Reg, EnumClass.RptFileTypeEnum.RPT, True) = True Then
                ' The SQL is written twice because of dialect differences. SQL Server uses ISNULL
                ' and the "alias = subquery" column form. Oracle uses NVL, AS aliasing and UPPER
                ' on both currency codes, so the account-type lookup there ignores letter case.
                If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                    strQuery = " select c.code ,c.title , c.name,c.birthdate,customertype ,a.Acno ,a.actype , acname = (select alphacode from accounttype at where at.code = a.actype and at.CurrencyCode = a.CurrencyCode )," & _
                               "isnull(isnpa,0) as isnpa ,isnull(death,0) as death ,isnull(insolvent,0) as insolvent " & _
                               " from customer c " & _
                               " left outer join accounts A on  c.code  = a.customernumber " & _
                               " where ISNULL(c.IsSeniorCitizen,0) = 1 and IsNull(a.status,0) <> 9 and c.code between " & frmCust & " and " & toCust
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strQuery = " select c.code ,c.title , c.name,c.birthdate,customertype ,a.Acno ,a.actype , (select alphacode from accounttype at where at.code = a.actype and UPPER(at.CurrencyCode) = UPPER(a.CurrencyCode) ) as acname," & _
                               "nvl(isnpa,0) as isnpa ,nvl(death,0) as death ,nvl(insolvent,0) as insolvent " & _
                               " from customer c " & _
                               " left outer join accounts A on  c.code  = a.customernumber " & _
                               " where nvl(c.IsSeniorCitizen,0) = 1 and nvl(a.status,0) <> 9 and c.code between " & frmCust & " and " & toCust
                End If
                ' The SQL text is logged before it runs, so the logged query reflects the exact
                ' range that was used.
                AddToLog("getSeniorCitizenReg", strQuery)
                dtCustomerDocument = OpenDataTable(strQuery, "", True)

                If dtCustomerDocument.Rows.Count <= 0 Then
                    BlnData = False
                    getSeniorCitizenReg = Nothing
                    Exit Function
                End If
                repClass.m_Report.Database.Tables(0).SetDataSource(dtCustomerDocument)
                Try
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Today.ToString("dd/MM/yyyy") & " " & TimeOfDay
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :- " & userid & "/" & terminalid
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RptTitle & " As On Date : - " & workingdate.ToString("dd/MMM/yyyy")
                Catch ex As Exception

                End Try
            End If
            BlnData = True
            getSeniorCitizenReg = repClass.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getSeniorCitizenReg", g_modName, True)
        Finally
            If Not dtCustomerDocument Is Nothing Then
                dtCustomerDocument.Clear()
                dtCustomerDocument.Dispose()
                dtCustomerDocument = Nothing
            End If
            If Not repClass Is Nothing Then
                repClass = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Lists forward-booked cheques in one clearing city, joined to the account name, clearing bank
    ''' and clearing branch. mCityCode is required here, unlike in the clearing-bank reports.
    ''' </summary>
    Public Function GetForwardBookingReg(ByRef BlnData As Boolean, ByVal RptTitle As String, ByVal userid As String, ByVal terminalid As Integer, ByVal mBranchCode As String, ByVal workingdate As DateTime, ByVal mCityCode As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strQuery As String = ""
        Dim strQuery1 As String = ""
        Dim dtCustomerDocument As New DataTable
        Dim repClass As New clsCallReport
        Try
            'Get Report Object for Forward Booking Register
            If repClass.GetReport(ReportId.ForwardBooking_Reg, EnumClass.RptFileTypeEnum.RPT, True) = True Then
                ' A row is kept only when its bank and branch both exist. The branch must belong
                ' to that bank (Bk.code = Br.Bankcode) and to the same city as the bank, which is
                ' fixed to mCityCode. Rows with status 1 are excluded, and so are rows whose
                ' status is NULL, because NULL <> 1 is not true in SQL. Ordering by acno groups
                ' each account's bookings together.
                strQuery = " select f.acno ,a.name,f.trndate,f.chequedate ,f.amount,f.forwardbookdate ,f.chequenumber ,f.bankcode ,bk.name as bankname , " & _
                            "f.clgbranch ,  br.name as branchname , f.clgtype ,f.status ,f.particulars  " & _
                            " from forwardbooking f , accounts a ,Clearingbanks Bk , clearingbranches Br " & _
                            "Where f.acno = a.acno And F.Status <> 1 And f.bankcode = bk.code And f.clgbranch = br.code   And Bk.code = Br.Bankcode and Br.Citycode = Bk.CityCode and Bk.citycode =  " & mCityCode & " Order by f.acno "

                AddToLog("GetForwardBookingReg", strQuery)
                dtCustomerDocument = OpenDataTable(strQuery, "", True)

                If dtCustomerDocument.Rows.Count <= 0 Then
                    BlnData = False
                    GetForwardBookingReg = Nothing
                    Exit Function
                End If
                repClass.m_Report.Database.Tables(0).SetDataSource(dtCustomerDocument)
                Try
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Today.ToString("dd/MM/yyyy") & " " & TimeOfDay
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :- " & userid & "/" & terminalid
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RptTitle & " As On Date : - " & workingdate.ToString("dd/MMM/yyyy")
                Catch ex As Exception

                End Try
            End If
            BlnData = True
            GetForwardBookingReg = repClass.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetForwardBookingReg", g_modName, True)
        Finally
            If Not dtCustomerDocument Is Nothing Then
                dtCustomerDocument.Clear()
                dtCustomerDocument.Dispose()
                dtCustomerDocument = Nothing
            End If
            If Not repClass Is Nothing Then
                repClass = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Lists every account that has an offline branch limit, with its clear balance, name and type.
    ''' The query takes no filter from the parameters.
    ''' </summary>
    Public Function getOffLineLimitEntry(ByRef BlnData As Boolean, ByVal RptTitle As String, ByVal userid As String, ByVal terminalid As Integer, ByVal mBranchCode As String, ByVal workingdate As DateTime) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strQuery As String = ""
        Dim strQuery1 As String = ""
        Dim dtCustomerDocument As New DataTable
        Dim repClass As New clsCallReport
        Try
            'Get Report Object for Off Line Limit Entry Report
            If repClass.GetReport(ReportId.OffLine_Limit_Entry, EnumClass.RptFileTypeEnum.RPT, True) = True Then
                ' Inner joins mean an OffLineLimits row appears only if the account exists in both
                ' accountmaster and accounts.
                strQuery = " select o.acno , o.branchlimit  , am.clearbalance , a.name , a.actype  from OffLineLimits o , accountmaster am , accounts a  where o.acno = am.acno and o.acno = a.acno "
                AddToLog("getOffLineLimitEntry", strQuery)
                dtCustomerDocument = OpenDataTable(strQuery, "", True)

                If dtCustomerDocument.Rows.Count <= 0 Then
                    BlnData = False
                    getOffLineLimitEntry = Nothing
                    Exit Function
                End If
                repClass.m_Report.Database.Tables(0).SetDataSource(dtCustomerDocument)
                Try
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Today.ToString("dd/MM/yyyy") & " " & TimeOfDay
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :- " & userid & "/" & terminalid
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RptTitle & " As On Date : - " & workingdate.ToString("dd/MMM/yyyy")
                Catch ex As Exception

                End Try
            End If
            BlnData = True
            getOffLineLimitEntry = repClass.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getOffLineLimitEntry", g_modName, True)
        Finally
            If Not dtCustomerDocument Is Nothing Then
                dtCustomerDocument.Clear()
                dtCustomerDocument.Dispose()
                dtCustomerDocument = Nothing
            End If
            If Not repClass Is Nothing Then
                repClass = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Lists clearing banks registered for the branch given in mBranchCode, optionally for one
    ''' city. The Optional default mCityCode = 0 means all cities.
    ''' </summary>
    Public Function getClearingBanks(ByRef BlnData As Boolean, ByVal RptTitle As String, ByVal userid As String, ByVal terminalid As Integer, ByVal mBranchCode As String, ByVal workingdate As DateTime, Optional ByVal mCityCode As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strQuery As String = ""
        Dim strQuery1 As String = ""
        Dim dtCustomerDocument As New DataTable
        Dim repClass As New clsCallReport
        Try
            'Get Report Object for Clearing Banks Report
            If repClass.GetReport(ReportId.Clearing_Banks, EnumClass.RptFileTypeEnum.RPT, True) = True Then
                ' Zero is the "no city filter" value, so a real city with code 0 cannot be
                ' selected on its own.
                If mCityCode <> 0 Then
                    strQuery1 = " and clg.citycode = " & mCityCode
                End If
                ' mBranchCode must pass SqlLiteralList, for example "'001'" gives "clg.branchcode
                ' = '001'". A value that fails is turned into an ArgumentException and then a
                ' LANVOVEXError, and nothing is queried. clg.* puts every ClearingBanks column
                ' into the table the layout binds to.
                strQuery = " select c.name as city ,clg.* from ClearingBanks clg, Cities c " & _
                           " where clg.citycode = c.code and clg.branchcode = " & SqlLiteralList(mBranchCode, "mBranchCode") & strQuery1
                AddToLog("getClearingBanks", strQuery)
                dtCustomerDocument = OpenDataTable(strQuery, "", True)
                ' There is no row-count check in this function, so an empty result is still bound
                ' and returned with BlnData True.
                repClass.m_Report.Database.Tables(0).SetDataSource(dtCustomerDocument)
                Try
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Today.ToString("dd/MM/yyyy") & " " & TimeOfDay
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :- " & userid & "/" & terminalid
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RptTitle & " As On Date : - " & workingdate.ToString("dd/MMM/yyyy")
                Catch ex As Exception

                End Try
            End If
            BlnData = True
            getClearingBanks = repClass.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getClearingBanks", g_modName, True)
        Finally
            If Not dtCustomerDocument Is Nothing Then
                dtCustomerDocument.Clear()
                dtCustomerDocument.Dispose()
                dtCustomerDocument = Nothing
            End If
            If Not repClass Is Nothing Then
                repClass = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Lists clearing branches for the branch in mBranchCode, optionally for one city. Each row has
    ''' the branch-master name, bank name and city name added.
    ''' </summary>
    Public Function getClearingBranches(ByRef BlnData As Boolean, ByVal RptTitle As String, ByVal userid As String, ByVal terminalid As Integer, ByVal mBranchCode As String, ByVal workingdate As DateTime, Optional ByVal mCityCode As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strQuery As String = ""
        Dim strQuery1 As String = ""
        Dim dtCustomerDocument As New DataTable
        Dim repClass As New clsCallReport
        Try
            'Get Report Object for Clearing Branches Report
            If repClass.GetReport(ReportId.Clearing_Branches, EnumClass.RptFileTypeEnum.RPT, True) = True Then
                If mCityCode <> 0 Then
                    strQuery1 = " and clg.citycode = " & mCityCode
                End If
                ' The join on clg.citycode = bk.citycode ties a clearing branch to a bank record
                ' in the same city. A branch whose bank code exists only under a different city is
                ' therefore left out. Rows also need matching branchmaster and cities entries.
                strQuery = " select clg.*,b.name as brname , bk.name as bankname,clg.citycode , c.name as cityname " & _
                           " from clearingbranches clg, branchmaster b , ClearingBanks bk , cities c " & _
                           " where clg.branchcode = b.code And clg.bankcode = bk.code And clg.citycode = c.code and clg.citycode = bk.citycode and clg.branchcode = " & SqlLiteralList(mBranchCode, "mBranchCode") & strQuery1
                ' Logged like the other reports; the logged text includes the validated
                ' mBranchCode exactly as passed.
                AddToLog("getClearingBranches", strQuery)
                dtCustomerDocument = OpenDataTable(strQuery, "", True)
                ' As in getClearingBanks, an empty table is still bound here, so the caller gets a
                ' report with BlnData True.
                repClass.m_Report.Database.Tables(0).SetDataSource(dtCustomerDocument)
                Try
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Today.ToString("dd/MM/yyyy") & " " & TimeOfDay
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :- " & userid & "/" & terminalid
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RptTitle & " As On Date : - " & workingdate.ToString("dd/MMM/yyyy")
                Catch ex As Exception

                End Try
            End If
            BlnData = True
            getClearingBranches = repClass.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getClearingBranches", g_modName, True)
        Finally
            If Not dtCustomerDocument Is Nothing Then
                dtCustomerDocument.Clear()
                dtCustomerDocument.Dispose()
                dtCustomerDocument = Nothing
            End If
            If Not repClass Is Nothing Then
                repClass = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Builds the head office clearing bank list across inclusive branch, city and bank code ranges. An
    ''' empty list still yields a report.
    ''' </summary>
    Public Function getClearingBanksHO(ByRef BlnData As Boolean, ByVal RptTitle As String, ByVal frmBank As Integer, ByVal toBank As Integer, ByVal frmCity As Integer, ByVal toCity As Integer, ByVal frmBranch As Integer, ByVal toBranch As Integer, ByVal userid As String, ByVal terminalid As Integer, ByVal mBranchCode As String, ByVal workingdate As DateTime) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strQuery As String = ""
        Dim strQuery1 As String = ""
        Dim dtCustomerDocument As New DataTable
        Dim repClass As New clsCallReport
        Try
            'Get Report Object for HO Clearing Banks Report
            If repClass.GetReport(ReportId.HO_Clearing_Banks, EnumClass.RptFileTypeEnum.RPT, True) = True Then
                ' All ranges are inclusive, and the query filters on branch, city and bank.
                strQuery = "  select c.name as city ,clg.* from ClearingBanks clg, Cities c " & _
                           " where clg.citycode = c.code and clg.branchcode between " & frmBranch & " and " & toBranch & " and clg.citycode between " & frmCity & " and " & toCity & " and clg.code between " & frmBank & " and " & toBank
                ' The six bounds are Integers concatenated as digits, so negative bounds and
                ' reversed ranges are valid SQL. A reversed pair such as frmCity 9, toCity 1
                ' simply matches no rows.
                AddToLog("getClearingBanksHO", strQuery)
                dtCustomerDocument = OpenDataTable(strQuery, "", True)
                ' No mBranchCode filter applies here: the branch comes only from the frmBranch to
                ' toBranch range, so the list can span several branches at once.
                repClass.m_Report.Database.Tables(0).SetDataSource(dtCustomerDocument)
                Try
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Today.ToString("dd/MM/yyyy") & " " & TimeOfDay
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id :- " & userid & "/" & terminalid
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(repClass.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RptTitle & " As On Date : - " & workingdate.ToString("dd/MMM/yyyy")
                Catch ex As Exception

                End Try
            End If
            ' Also reached when GetReport returns False, in which case no query runs.
            BlnData = True
            getClearingBanksHO = repClass.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getClearingBanksHO", g_modName, True)
        Finally
            ' Same cleanup as the other reports: the local table is cleared and disposed while the
            ' returned report object stays with the caller.
            If Not dtCustomerDocument Is Nothing Then
                dtCustomerDocument.Clear()
                dtCustomerDocument.Dispose()
                dtCustomerDocument = Nothing
            End If
            If Not repClass Is Nothing Then
                repClass = Nothing
            End If
        End Try

    End Function
End Class
