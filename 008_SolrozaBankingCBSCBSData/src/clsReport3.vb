' Builds a Crystal report of accounts that have pending interest records and limit records, with
' the amounts spread into monthly and quarterly buckets by interest application date. The
' constructors set the parser's database type and the page header string, which
' GetLoanIntOdClassification later reads. That method queries the accounts, binds the rows to
' report template 200 and rewrites its bucket formulas relative to the working date. It then fills
' the page header and returns the report, or Nothing when the template cannot be loaded or no
' account matches.
Imports System.Data.OracleClient
Imports System.Data.OleDb
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports PRN

Partial Public Class clsReport3
    Inherits clsCommon

    Private strViewerDetail As String
    Private strError As String = ""
    ''' <summary>
    ''' Page header in the form "bank, branch, city, state", set by every constructor and written to
    ''' the report's Text1 object.
    ''' </summary>
    Private gStrRepHeader As String

    Public gOuterJoin As String
    ''' <summary>
    ''' Its RDBMSType is set from DBaseName in each constructor before any query is built.
    ''' </summary>
    Public SqP As New clsSqlParser

    ''' <summary>
    ''' Bank name, branch name, city and state all come from the product header read from the
    ''' application's base directory.
    ''' </summary>
    Public Sub New(pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
        SqP.RDBMSType = DBaseName()
        Dim objHead As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.iCBS, System.AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objHead.ClientName1
        gBranchState = objHead.State
        gBranchCity = objHead.City
        gBranchName = objHead.ClientName2
        gStrRepHeader = gBankName + ", " + gBranchName + ", " + gBranchCity + ", " + gBranchState
        objHead = Nothing
    End Sub

    ''' <summary>
    ''' Defaults to not using the reporting server.
    ''' </summary>
    Public Sub New()
        MyClass.New(False)
    End Sub

    ''' <summary>
    ''' Only the bank name comes from the product header; branch name, city and state are the
    ''' caller's values, so the header can name a branch other than the configured one.
    ''' </summary>
    Public Sub New(strBranchName As String, strBranchCity As String, strBranchState As String, pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
        SqP.RDBMSType = DBaseName()
        Dim objHead As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.iCBS, System.AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objHead.ClientName1
        gBranchState = strBranchState
        gBranchCity = strBranchCity
        gBranchName = strBranchName
        gStrRepHeader = gBankName + ", " + gBranchName + ", " + gBranchCity + ", " + gBranchState
        objHead = Nothing
    End Sub

    Public Sub New(strBranchName As String, strBranchCity As String, strBranchState As String)
        MyClass.New(strBranchName, strBranchCity, strBranchState, False)
    End Sub

    ''' <summary>
    ''' blndata becomes True when a report is returned and False when template 200 cannot be loaded;
    ''' on an empty result the method returns Nothing and leaves blndata as passed. stAcno and
    ''' EndAcno bound account numbers inclusively.
    ''' </summary>
    Public Function GetLoanIntOdClassification(ByRef blndata As Boolean, ByVal stAcno As Long, ByVal EndAcno As Long, ByVal chkVal As Boolean, ByVal WorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mCurrencyCode As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim rsData As New DataTable
        Dim strsql As String
        Dim objReport As New clsCallReport
        Try
            If objReport.GetReport(200, EnumClass.RptFileTypeEnum.Crystal, True) = True Then
                ' The limitaccount subquery yields one row per account: total drawing power plus
                ' the smallest limit, security value and the earliest sanction, renewal and
                ' document renewal dates.
                strsql = " select t.alphacode,t.accountname ,'I' as tblind " & _
                                 ",am.Acno,s.name, " & _
                                 " am.clearbalance,am.npacode,am.npadate,s.openingdate,Dpower,limit " & _
                                 ",secvalue, " & _
                                 " LimitDate , LimitRenDate, DocRenDate, i.intapplydate, netamount, Amount,t.currencycode " & _
                                 " from interestmaster i, accountmaster am ,accounttype t,accounts s, " & _
                                 " (select acno,sum(drawingpower) as Dpower,min(amount) as limit,min(stockvalue) as secvalue, " & _
                                 " min(sanctiondate) as LimitDate ,min(renewalDate) as LimitRenDate , " & _
                                 " min(docrenewaldate) as DocRenDate" & _
                                 " from limitaccount where "
                ' GetIsNullForSQL supplies the null-replacement function for the current database,
                ' so a null status counts as 0. Limit rows with status 9 are left out, and only
                ' interest rows with status 0 and a positive net amount are kept. The join on l
                ' drops accounts with no remaining limit row.
                strsql = strsql & GetIsNullForSQL() & "(status,0) <> 9 group by acno ) l " & _
                                 " Where i.acno = am.acno And i.acno = s.acno And s.AcType = t.Code and i.acno = l.acno And" & _
                                 " UPPER(s.CurrencyCode) = UPPER(t.CurrencyCode) " & _
                                 " and i.netamount > 0" & _
                                 " and " & GetIsNullForSQL() & "(i.status,0) =0" & _
                                 " and s.acno  between " & stAcno & " and " & EndAcno & ""
                ' The head-office branch sees every branch; any other branch sees only its own
                ' accounts.
                If mBranchCode <> HOBRANCHCODE Then
                    strsql = strsql & " and s.branchcode = " & mBranchCode
                End If
                ' An empty currency means all currencies; single quotes are doubled so the value
                ' stays one SQL literal.
                If mCurrencyCode <> "" Then
                    strsql = strsql & " and UPPER(s.CurrencyCode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "'"
                End If
                AddToLog("GetLoanIntOdClassification", strsql)
                rsData = OpenDataTable(strsql, , True)
                If rsData.Rows.Count = 0 Then
                    Return Nothing
                End If
                objReport.m_Report.Database.Tables.Item(0).SetDataSource(rsData)
                With objReport.m_Report
                    .Database.Tables(0).SetDataSource(rsData)
                    ' Formula 0 becomes the working date as a quoted string; the bucket formulas
                    ' below read it as @WorkDate.
                    .DataDefinition.FormulaFields.Item(0).Text = """" & WorkingDate & """"
                    Dim Firstmon As Int16 = 0
                    Dim Secondmon As Int16 = 1

                    ' Formulas 2 to 9 each sum net amount over one period (Firstmon, Secondmon] in
                    ' months from base. For a working date in August, formula 2 covers August, 3
                    ' July, and so on down to 7 for March. Formula 8 covers December to February,
                    ' and formula 9 covers September to November.
                    For x As Int16 = 2 To 9
                        Dim fd1 As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
                        Dim fd2 As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition

                        fd1 = .DataDefinition.FormulaFields.Item(x)
                        ' The base is the working date minus its day number, i.e. the last day of
                        ' the previous month. For x above 7, the upper bound is raised by 2
                        ' months, which turns the bucket into three months.
                        fd1.Text = "if {ado.intapplydate} > DateAdd ('M'," & Firstmon & ",DateAdd ('D',-1 * day(DateValue ({@WorkDate}))," & _
                                    "DateValue ({@WorkDate}))) and {ado.intapplydate} <= DateAdd ('M'," & (Secondmon + IIf(x > 7, 2, 0)) & ",DateAdd ('D',-1 * day(DateValue ({@WorkDate})),DateValue ({@WorkDate}))) then {ado.netamount} "
                        ' Same period test summing amount instead, in formulas 19 to 26.
                        fd2 = .DataDefinition.FormulaFields.Item(x + 17)
                        fd2.Text = "if {ado.intapplydate} > DateAdd ('M'," & Firstmon & ",DateAdd ('D',-1 * day(DateValue ({@WorkDate}))," & _
                                    "DateValue ({@WorkDate}))) and {ado.intapplydate} <= DateAdd ('M'," & (Secondmon + IIf(x > 7, 2, 0)) & ",DateAdd ('D',-1 * day(DateValue ({@WorkDate})),DateValue ({@WorkDate}))) then {ado.amount}"
                        Dim fd3 As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
                        ' Column captions go in formulas 10 to 17 as first and last month of the
                        ' bucket. With the August example, x = 2 gives "Aug Aug", and x = 8 gives
                        ' the months eight and six before the working date.
                        fd3 = .DataDefinition.FormulaFields.Item(x + 8)
                        fd3.Text = """" & DateAdd(DateInterval.Month, Firstmon, WorkingDate).ToString("MMM-yy") & " " & _
                                   DateAdd(DateInterval.Month, (Secondmon - 1) + IIf(x > 7, 2, 0), WorkingDate).ToString("MMM-yy") & """"

                        ' From x = 7 on, the window steps back three months per pass, so formulas
                        ' 8 and 9 are quarters; before that it steps back one month.
                        If x >= 7 Then

                            Firstmon = Firstmon + (-3)

                            Secondmon = Secondmon + (-3)

                        Else

                            Firstmon = Firstmon + (-1)

                            Secondmon = Secondmon + (-1)

                        End If
                    Next
                    ' Each header text object is set inside this Try, so a template lacking one of
                    ' them still yields the report.
                    Try
                        CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Now().ToString("dd/MMM/yyyy hh:mm tt")
                        CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                        CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Npa New Account Details as on date " & WorkingDate.ToString("dd/MMM/yyyy")
                    Catch Ex As Exception

                    End Try

                    Try
                        ' chkVal shows or hides sections 3, 4, 8 and 10 together.
                        If chkVal = True Then
                            'Doubtful(1 to 2) (SubStd) 
                            .ReportDefinition.Sections.Item("Section3").SectionFormat.EnableSuppress = False
                            .ReportDefinition.Sections.Item("Section4").SectionFormat.EnableSuppress = False
                            .ReportDefinition.Sections.Item("Section8").SectionFormat.EnableSuppress = False
                            .ReportDefinition.Sections.Item("Section10").SectionFormat.EnableSuppress = False

                        Else
                            'Doubtful(1 to 2) (SubStd) 
                            .ReportDefinition.Sections.Item("Section3").SectionFormat.EnableSuppress = True
                            .ReportDefinition.Sections.Item("Section4").SectionFormat.EnableSuppress = True
                            .ReportDefinition.Sections.Item("Section8").SectionFormat.EnableSuppress = True
                            .ReportDefinition.Sections.Item("Section10").SectionFormat.EnableSuppress = True

                        End If

                        ' These run after the chkVal branch, so Section3 always ends suppressed
                        ' along with Section7 and Section11.
                        .ReportDefinition.Sections.Item("Section7").SectionFormat.EnableSuppress = True
                        .ReportDefinition.Sections.Item("Section3").SectionFormat.EnableSuppress = True
                        .ReportDefinition.Sections.Item("Section11").SectionFormat.EnableSuppress = True
                    Catch ex As Exception

                    End Try
                End With

                blndata = True
                Return objReport.m_Report
            Else
                blndata = False
                Return Nothing
            End If
        Catch ex As Exception

            ' Any failure is wrapped with the method and module names and rethrown, so the caller
            ' never gets a partial report.
            Throw LANVOVEXError(ex, "GetLoanIntOdClassification", g_modName, True)
        End Try
    End Function
End Class
