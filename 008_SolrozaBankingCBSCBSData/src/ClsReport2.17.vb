' Builds an inspection due-date report for a range of account numbers. Up to fourteen cut-off
' dates split the limits' next inspection due dates into consecutive bands, and one query runs per
' band. Each band's rows are copied into a single table whose columns come from an empty query of
' the same shape. That table is then bound to a template loaded through clsCallReport: report 74
' when mchkSum is set, otherwise report 72. The header text objects and the last-date formulas are
' filled in, and blndata is set from whether GetReport succeeded.
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.basGen
Imports Solroza.Banking.CBS.CBSData.modDBConnection

Partial Public Class ClsReport2
    Inherits clsCommon


#Region "Variable Declarations"


#End Region

    ''' <summary>
    ''' Returns the filled ReportDocument, or Nothing when the account range is reversed or the
    ''' template cannot be loaded. The cut-off dates are read back through ToString and CDate, so
    ''' they only form sensible bands in ascending order. Example: with D2 earlier than D1, pass 2
    ''' asks for a lower bound above its upper bound and matches nothing. blndata is left untouched
    ''' on the reversed-range exit.
    ''' </summary>
    Public Function GetInspectionSlab(ByRef blndata As Boolean, ByVal mStartAcNo As Long, ByVal mEndAcNo As Long, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mchkSum As Boolean = False, Optional ByVal mInspectionDt1 As Object = Nothing, Optional ByVal mInspectionDt2 As Object = Nothing, Optional ByVal mInspectionDt3 As Object = Nothing, Optional ByVal mInspectionDt4 As Object = Nothing, Optional ByVal mInspectionDt5 As Object = Nothing, Optional ByVal mInspectionDt6 As Object = Nothing, Optional ByVal mInspectionDt7 As Object = Nothing, Optional ByVal mInspectionDt8 As Object = Nothing, Optional ByVal mInspectionDt9 As Object = Nothing, Optional ByVal mInspectionDt10 As Object = Nothing, Optional ByVal mInspectionDt11 As Object = Nothing, Optional ByVal mInspectionDt12 As Object = Nothing, Optional ByVal mInspectionDt13 As Object = Nothing, Optional ByVal mInspectionDt14 As Object = Nothing) As ReportDocument
        Dim lrsCall As New clsCallReport
        Dim lRdoTemp As DataTable = New DataTable
        Dim lRdoCustomer As DataTable = New DataTable
        Dim lStrSql As String
        Dim lRowData As DataRow
        Dim ldata As DataRow
        ' Slots 1 to 14 hold the cut-off dates. Slot 0 is never filled, so when the first pass
        ' checks the previous slot it sees Nothing, and the loop ends if no first date was given.
        Dim mLimitDueDates(14) As Object
        Dim a, sdates As String
        Dim I1 As Int16
        Dim EndDate As Date
        Try

            ' Preset so that every Exit Function below returns Nothing rather than a half-built
            ' report.
            GetInspectionSlab = Nothing

            ' The 1=2 condition matches no row, so this query yields only an empty table with the
            ' result columns. The band rows are added to it later, and it is the table the report
            ' is bound to. Its column aliases must keep matching the loop's query, because rows
            ' are copied by column name.
            lStrSql = " select b.acno as sacno, a.alphacode, a.accountname as acname, " _
                        & " b.acno as acno, b.name, " _
                        & " d.resphone1 as telephone , " _
                        & " d.resphone2 as telephone1, min(l.inspdate)as inspectiondate," _
                        & " l.inspby as inspectedby, " _
                        & " min(l.insprenewaldate)as  inspectionrenewaldate,l.inspfreq as inspectionfrequency," _
                        & "a.CurrencyCode ,i.NextDueDate,i.LimitNo,ln.descr, " _
                        & " d.ResAddress1 as add1,d.ResAddress2 as add2,d.ResAddress3 as add3,d.ResCity as city,d.ResPin " _
                        & " ,b.ClosingDate as edate,b.closingdate as sdate " _
                        & " from accounttype a, accounts b, customer d, limitaccount l,inspectiontransaction i,limitnature lN " _
                        & " Where a.Code = b.AcType And b.CustomerNumber = d.Code and UPPER(a.CurrencyCode) = UPPER(b.CurrencyCode) " _
                        & " and b.acno = l.acno and a.basetype in (3,4,5)  " _
                        & " and b.acno = l.acno and " & GetIsNullForSQL() & "(l.status,0) <>9   " _
                        & " and i.acno=l.acno and i.branchcode= l.branchcode and l.limitnature=ln.code and 1=2 " _
                        & " group by a.alphacode,a.accountname,b.acno,b.name,d.resphone1, " _
                        & " d.resphone2, l.inspby,l.inspfreq,a.CurrencyCode,i.NextDueDate,i.LimitNo,ln.descr, " _
                        & " d.ResAddress1 ,d.ResAddress2,d.ResAddress3 ,d.ResCity ,d.ResPin " _
                        & " ,b.ClosingDate ,b.closingdate "

            lRdoCustomer = OpenDataTable(lStrSql, "", True)

            ' Each optional date goes into the slot of the same number. The condition holds for
            ' both Nothing and DBNull, so an omitted argument leaves Nothing in the slot, while a
            ' DBNull is stored and later counts as present.
            If Not IsNothing(mInspectionDt1) Or Not IsDBNull(mInspectionDt1) Then mLimitDueDates(1) = mInspectionDt1
            If Not IsNothing(mInspectionDt2) Or Not IsDBNull(mInspectionDt2) Then mLimitDueDates(2) = mInspectionDt2
            If Not IsNothing(mInspectionDt3) Or Not IsDBNull(mInspectionDt3) Then mLimitDueDates(3) = mInspectionDt3
            If Not IsNothing(mInspectionDt4) Or Not IsDBNull(mInspectionDt4) Then mLimitDueDates(4) = mInspectionDt4
            If Not IsNothing(mInspectionDt5) Or Not IsDBNull(mInspectionDt5) Then mLimitDueDates(5) = mInspectionDt5
            If Not IsNothing(mInspectionDt6) Or Not IsDBNull(mInspectionDt6) Then mLimitDueDates(6) = mInspectionDt6
            If Not IsNothing(mInspectionDt7) Or Not IsDBNull(mInspectionDt7) Then mLimitDueDates(7) = mInspectionDt7
            If Not IsNothing(mInspectionDt8) Or Not IsDBNull(mInspectionDt8) Then mLimitDueDates(8) = mInspectionDt8
            If Not IsNothing(mInspectionDt9) Or Not IsDBNull(mInspectionDt9) Then mLimitDueDates(9) = mInspectionDt9
            If Not IsNothing(mInspectionDt10) Or Not IsDBNull(mInspectionDt10) Then mLimitDueDates(10) = mInspectionDt10
            If Not IsNothing(mInspectionDt11) Or Not IsDBNull(mInspectionDt11) Then mLimitDueDates(11) = mInspectionDt11
            If Not IsNothing(mInspectionDt12) Or Not IsDBNull(mInspectionDt12) Then mLimitDueDates(12) = mInspectionDt12
            If Not IsNothing(mInspectionDt13) Or Not IsDBNull(mInspectionDt13) Then mLimitDueDates(13) = mInspectionDt13
            If Not IsNothing(mInspectionDt14) Or Not IsDBNull(mInspectionDt14) Then mLimitDueDates(14) = mInspectionDt14

            ' A reversed range returns Nothing before any band query runs. An equal start and end
            ' still reports that single account.
            If mStartAcNo > mEndAcNo Then Exit Function
            ' There are fourteen cut-off dates plus one more pass for the open band after the last
            ' date. In each pass, a is the lower bound and sdates the upper bound. An empty string
            ' means that bound is unset. Example with three dates D1 < D2 < D3: pass 1 gives due
            ' <= D1, pass 2 gives D1+1..D2, pass 3 gives D2+1..D3, pass 4 gives due >= D3+1, and
            ' pass 5 exits. With no dates, pass 1 exits and the report has no rows.
            For I1 = 1 To 15 Step 1
                a = ""
                sdates = ""
                ' AndAlso keeps index 15 from being read on the last pass; the array ends at 14,
                ' so reading it would throw.
                If I1 < 15 AndAlso Not mLimitDueDates(I1) Is Nothing Then
                    If I1 = 1 Then
                        ' For the first band only the upper limit is known. It is held in a and
                        ' becomes a <= condition below.
                        a = mLimitDueDates(I1).ToString
                    Else
                        ' The lower bound is the previous cut-off plus one day, so a due date
                        ' equal to a cut-off falls only in the band that ends there. Example:
                        ' cut-offs on the 10th and 20th make pass 2 cover the 11th to the 20th.
                        Dim ddd As Date = DateAdd(DateInterval.Day, 1, CDate(mLimitDueDates(I1 - 1)))
                        a = ddd.ToString
                        sdates = mLimitDueDates(I1).ToString
                    End If
                ElseIf mLimitDueDates(I1 - 1) Is Nothing Then
                    Exit For
                Else
                    ' Open band after the last given cut-off: due dates from the day after it
                    ' onward, with no upper bound.
                    Dim dd As Date = DateAdd(DateInterval.Day, 1, CDate(mLimitDueDates(I1 - 1)))
                    a = dd.ToString
                End If
                ' Same columns and grouping as the empty schema query, but without 1=2 and limited
                ' to the inclusive account range. The band condition, the branch filter and the
                ' grouping are appended next.
                lStrSql = " select b.acno as sacno, a.alphacode, a.accountname as acname, " _
                            & " b.acno as acno, b.name, " _
                            & " d.resphone1 as telephone , " _
                            & " d.resphone2 as telephone1, min(l.inspdate)as inspectiondate," _
                            & " l.inspby as inspectedby, " _
                            & " min(l.insprenewaldate)as  inspectionrenewaldate,l.inspfreq as inspectionfrequency," _
                            & "a.CurrencyCode ,i.NextDueDate,i.LimitNo,ln.descr, " _
                            & " d.ResAddress1 as add1,d.ResAddress2 as add2,d.ResAddress3 as add3,d.ResCity as city,d.ResPin " _
                            & " ,b.ClosingDate as edate,b.closingdate as sdate " _
                            & " from accounttype a, accounts b, customer d, limitaccount l,inspectiontransaction i,limitnature lN " _
                            & " Where a.Code = b.AcType And b.CustomerNumber = d.Code and UPPER(a.CurrencyCode) = UPPER(b.CurrencyCode) " _
                            & " and b.acno = l.acno and a.basetype in (3,4,5)  " _
                            & " and b.acno = l.acno and " & GetIsNullForSQL() & "(l.status,0) <>9   " _
                            & " and i.acno = l.acno and i.branchcode= l.branchcode and l.limitnature=ln.code  " _
                            & " and b.acno between " & mStartAcNo & " and " & mEndAcNo & " "
                ' A lower bound with no upper bound means one of two bands. It is either the first
                ' band, where a actually holds the upper limit, or the open band after the last
                ' cut-off, and I1 tells them apart.
                If a <> "" And sdates = "" Then
                    If I1 = 1 Then
                        lStrSql = lStrSql & " and i.nextduedate<= '" & GetDateStringForSQL(CDate(a), False) & "'"
                    ElseIf I1 > 1 Then
                        lStrSql = lStrSql & " and i.nextduedate >= '" & GetDateStringForSQL(CDate(a), False) & "'"
                    End If
                ElseIf a = "" Or sdates = "" Then
                    GoTo NxtLooP
                Else
                    ' Both ends are inclusive. Because each lower bound is one day after the
                    ' previous cut-off, consecutive bands share no day.
                    lStrSql = lStrSql & " and i.nextduedate between '" & GetDateStringForSQL(CDate(a), False) & "' and " _
                        & "'" & GetDateStringForSQL(CDate(sdates), False) & "'"
                End If
                ' Unless mBranchCode equals HOBRANCHCODE, only accounts of that branch are
                ' included; with HOBRANCHCODE every branch is queried.
                If mBranchCode <> HOBRANCHCODE Then lStrSql = lStrSql & " and b.branchcode = " & mBranchCode
                lStrSql = lStrSql & " group by a.alphacode,a.accountname,b.acno,b.name,d.resphone1, " _
                            & "d.resphone2, l.inspby,l.inspfreq,a.CurrencyCode,i.NextDueDate,i.LimitNo,ln.descr, " _
                            & " d.ResAddress1, d.ResAddress2, d.ResAddress3, d.ResCity, d.ResPin " _
                            & " ,b.ClosingDate ,b.closingdate " _
                            & " order by a.alphacode,b.acno"
                ' Each band's SQL is logged before it runs, so one call can write up to fifteen
                ' log entries. Passes skipped through NxtLooP write none.
                Call AddToLog("GetInspectionSlab", lStrSql)

                ' lRdoTemp is replaced on each pass; only its rows are read, and they are copied
                ' out before the next pass.
                lRdoTemp = OpenDataTable(lStrSql, "", True)
                If lRdoTemp.Rows.Count > 0 Then
                    For Each ldata In lRdoTemp.Rows
                        ' Rows are appended field by field to the schema table. Each band's rows
                        ' therefore follow those of earlier bands, in the loop's band order and
                        ' the query's alphacode and account order.
                        lRowData = lRdoCustomer.NewRow
                        lRowData("alphacode") = ldata("alphacode")
                        lRowData("acno") = ldata("acno")
                        lRowData("acname") = ldata("acname")
                        lRowData("name") = ldata("name")
                        lRowData("telephone") = ldata("telephone")
                        lRowData("telephone1") = ldata("telephone1")
                        lRowData("inspectedby") = ldata("inspectedby")
                        ' Null dates are skipped because CDate of DBNull throws; the column then
                        ' stays null in the new row.
                        If Not IsDBNull(ldata("inspectiondate")) Then lRowData("inspectiondate") = CDate(ldata("inspectiondate"))
                        If Not IsDBNull(ldata("inspectionrenewaldate")) Then lRowData("inspectionrenewaldate") = CDate(ldata("inspectionrenewaldate"))
                        lRowData("inspectionfrequency") = ldata("inspectionfrequency")
                        ' The sdate and edate columns, filled from ClosingDate in the query, are
                        ' overwritten with this band's bounds. In the first band, sdate holds the
                        ' cut-off itself and edate stays empty. In the open band, sdate holds the
                        ' lower bound and edate stays empty.
                        If a <> "" Then lRowData("sdate") = CDate(a)
                        If sdates <> "" Then lRowData("edate") = CDate(sdates)
                        If Not IsDBNull(ldata("NextDueDate")) Then lRowData("NextDueDate") = CDate(ldata("NextDueDate"))
                        lRowData("CurrencyCode") = ldata("CurrencyCode")
                        lRowData("LimitNo") = ldata("LimitNo")
                        lRowData("descr") = ldata("descr")
                        lRowData("add1") = ldata("add1")
                        lRowData("add2") = ldata("add2")
                        lRowData("add3") = ldata("add3")
                        lRowData("city") = ldata("city")
                        lRowData("ResPin") = ldata("ResPin")
                        ' EndDate ends up as a from the last band that returned rows. Example:
                        ' with three cut-offs and rows in the open band, it is the third cut-off
                        ' plus one day. If no band returned rows, it keeps the default Date value.
                        If a <> "" Then EndDate = CDate(a)
                        lRdoCustomer.Rows.Add(lRowData)
                    Next
                End If
NxtLooP:
            Next

            ' mchkSum picks the template. With it set, report 74 is filled together with its
            ' rptInspectionClubSummery subreport. Otherwise report 72 is filled with two
            ' subreports. Every part is bound to the same lRdoCustomer table.
            If mchkSum Then
                If lrsCall.GetReport(74, RptFileTypeEnum.CR9, True) Then
                    ' The subreport's data and the main report's report-header texts are set
                    ' first.
                    lrsCall.m_Report.Subreports.Item("rptInspectionClubSummery").Database.Tables(0).SetDataSource(lRdoCustomer)
                    CType(lrsCall.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' The header date shows mWorkingDate, while txtSysDateTime shows the machine's
                    ' current date and time; both dates use dd/MM/yyyy.
                    CType(lrsCall.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Inspection Due Wise Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy") & "  "
                    CType(lrsCall.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID          : " & userid & " / " & terminalid
                    CType(lrsCall.m_Report.ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date-Time : " & Today.ToString("dd/MM/yyyy") & "  " & TimeOfDay.ToString("HH:mm")

                    ' The main report gets the same table and the same texts in its page header,
                    ' plus the account range.
                    lrsCall.m_Report.Database.Tables(0).SetDataSource(lRdoCustomer)
                    CType(lrsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(lrsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Inspection Due Wise Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy") & "  "
                    CType(lrsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID          : " & userid & " / " & terminalid
                    CType(lrsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date-Time : " & Today.ToString("dd/MM/yyyy") & "  " & TimeOfDay.ToString("HH:mm")
                    CType(lrsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtacno"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "A/c No Between " & mStartAcNo & " To " & mEndAcNo

                    ' blndata is True whenever the template loaded, even if lRdoCustomer has no
                    ' rows.
                    blndata = True
                Else
                    ' When the template cannot be loaded, the caller gets Nothing and blndata
                    ' False.
                    blndata = False
                    Exit Function
                End If

            Else
                ' Report 72 layout: a main report plus rptInspectionSummery and
                ' rptInspectionClubSummery, all fed from lRdoCustomer.
                If lrsCall.GetReport(72, RptFileTypeEnum.CR9, True) Then
                    lrsCall.m_Report.Database.Tables(0).SetDataSource(lRdoCustomer)
                    CType(lrsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(lrsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Inspection Due Wise Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy") & "  "
                    CType(lrsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID          : " & userid & " / " & terminalid
                    ' In this layout the system date-time goes into the page footer, not the page
                    ' header.
                    CType(lrsCall.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date-Time : " & Today.ToString("dd/MM/yyyy") & "  " & TimeOfDay.ToString("HH:mm")
                    CType(lrsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtacno"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "A/c No Between " & mStartAcNo & " To " & mEndAcNo

                    ' Chr(34) wraps the date in double quotes so the formula text is a Crystal
                    ' string literal. EndDate is turned to text by the default date conversion of
                    ' the current culture.
                    lrsCall.m_Report.DataDefinition.FormulaFields("lastdt").Text = Chr(34) & EndDate & Chr(34)
                    ' The first subreport receives the same table, the same header texts and the
                    ' same quoted EndDate in its Lastdt formula.
                    lrsCall.m_Report.Subreports.Item("rptInspectionSummery").Database.Tables(0).SetDataSource(lRdoCustomer)
                    CType(lrsCall.m_Report.Subreports.Item("rptInspectionSummery").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(lrsCall.m_Report.Subreports.Item("rptInspectionSummery").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Inspection Due Wise Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy") & "  "
                    CType(lrsCall.m_Report.Subreports.Item("rptInspectionSummery").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID          : " & userid & " / " & terminalid
                    CType(lrsCall.m_Report.Subreports.Item("rptInspectionSummery").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date-Time : " & Today.ToString("dd/MM/yyyy") & "  " & TimeOfDay.ToString("HH:mm")
                    CType(lrsCall.m_Report.Subreports.Item("rptInspectionSummery").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtacno"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "A/c No Between " & mStartAcNo & " To " & mEndAcNo
                    lrsCall.m_Report.Subreports.Item("rptInspectionSummery").DataDefinition.FormulaFields("Lastdt").Text = Chr(34) & EndDate & Chr(34)


                    ' OpenSubreport looks the subreport up by name on every call. This second
                    ' subreport gets the same table, headers and Lastdt formula as the first one,
                    ' but no account-range text.
                    lrsCall.m_Report.OpenSubreport("rptInspectionClubSummery").Database.Tables(0).SetDataSource(lRdoCustomer)
                    CType(lrsCall.m_Report.OpenSubreport("rptInspectionClubSummery").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(lrsCall.m_Report.OpenSubreport("rptInspectionClubSummery").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Inspection Due Wise Report As On Date : " & mWorkingDate.ToString("dd/MM/yyyy") & "  "
                    CType(lrsCall.m_Report.OpenSubreport("rptInspectionClubSummery").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID          : " & userid & " / " & terminalid
                    CType(lrsCall.m_Report.OpenSubreport("rptInspectionClubSummery").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("txtSysDateTime"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date-Time : " & Today.ToString("dd/MM/yyyy") & "  " & TimeOfDay.ToString("HH:mm")
                    lrsCall.m_Report.OpenSubreport("rptInspectionClubSummery").DataDefinition.FormulaFields("Lastdt").Text = Chr(34) & EndDate & Chr(34)
                    ' section2 is made visible only when exactly one row was collected. Otherwise
                    ' its suppression is left as the template has it.
                    If lRdoCustomer.Rows.Count = 1 Then
                        lrsCall.m_Report.ReportDefinition.Sections("section2").SectionFormat.EnableSuppress = False
                    End If

                    blndata = True
                Else
                    blndata = False
                    Exit Function
                End If
            End If
            ' Returns the ReportDocument loaded into lrsCall, with its data sources, texts and
            ' formulas already set.
            Return lrsCall.m_Report

        Catch ex As Exception
            ' Any failure, including one while filling the report, is wrapped with the method and module
            ' name and rethrown.
            Throw LANVOVEXError(ex, "GetInspectionSlab", g_modName, True)
        End Try
    End Function

End Class
