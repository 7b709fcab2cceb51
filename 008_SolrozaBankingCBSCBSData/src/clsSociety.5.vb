' Builds three loan demand, collection and recovery reports as Crystal Reports documents. Each
' public function builds a SQL string from its date range and comma-separated code lists and runs
' it through OpenDataTable. When rows come back, it loads a report definition through
' clsCallReport, binds the table to it and fills the header text objects with the branch header,
' title, selection and user/terminal. The ByRef blnData flag tells the caller whether a report was
' produced, and the function value is the loaded ReportDocument. The two overdue-history reports
' compare two snapshots of overduehistory: the latest one dated inside the period and the latest
' one dated before it.
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Functions
Imports System.Transactions

Partial Public Class clsSociety
    Inherits clsCommon

#Region " DCB Reports"

#Region " DCB PurposeWise Register"

    ''' <summary>
    ''' Lists limit accounts sanctioned within the period for the chosen purposes. mPurposeType,
    ''' mAcType and the optional strSubPurposeCode are pasted into SQL IN lists, so each must
    ''' already be a comma-separated list of literals. mAcType is matched against the customer code
    ''' e.code, not the account type. mSummary picks between the detailed report with its summary
    ''' subreport and the summary report on its own.
    ''' </summary>
    Public Function GetDCBPurposeWiseRegister(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, _
                                              ByVal mSummary As Boolean, _
                                              ByVal mUserId As String, ByVal mTerminalId As Integer, _
                                              ByVal mBranchId As Integer, ByVal mWorkingDate As Date, _
                                              ByVal mAcType As String, _
                                              ByVal mPurposeType As String, ByVal strSubPurposeCode As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim clsReport As New clsCallReport
        Dim blnIsReport As Boolean
        Dim dtData As DataTable
        Dim strsql As String


        Try

            dtData = New DataTable

            ' Joins each account to its limit row, account type, customer, purpose, sub-purpose
            ' and account codes. Limit and Amount both carry the negated b.amount, so a stored
            ' -50000 shows as 50000 in both. Accounts with status 9 are left out; a null status
            ' counts as 0 and is kept. BETWEEN is inclusive, so sanctions dated on mFromDate and
            ' on mToDate both appear.
            strsql = "select c.alphacode,b.acno as Acno,e.Name as Society, " & _
                     " b.sanctiondate as limitdate,-b.amount as Limit," & _
                     "ac.Purpose as PurpCode, " & _
                     "  p.descr as Purposedesc," & _
                     "b.noofunit, -b.amount as Amount," & _
                     "b.noofmember, b.sanctiondate as sancdate, " & _
                     " c.AccountName , " & _
                     " ac.subpurpose,m.descr as SubPurposeDesc from accounts a,limitaccount b,accounttype c,customer e" & _
                     ",purpose p,subpurpose m " & _
                     "  , accountcodes ac Where ac.acno = a.acno and a.customernumber = e.code" & _
                     " And a.acno = b.acno And a.AcType = c.code And " & _
                     " ac.Purpose = p.code " & _
                     " And " & GetIsNullForSQL() & "(a.Status,0) <> 9 and ac.purpose in (" & mPurposeType & ") " & _
                     " and e.code in (" & mAcType & ") " & _
                     " and  b.sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' and  m.code=ac.subpurpose "
            ' Sub-purpose filtering is optional. An empty code list adds no clause, so every
            ' sub-purpose under the chosen purposes is returned.
            If strSubPurposeCode <> "" Then strsql = strsql & " and ac.subpurpose in (" & strSubPurposeCode & ")"

            dtData = OpenDataTable(strsql, "", True)

            ' With no rows, no report is loaded. blnData becomes False and the function returns
            ' Nothing, because its return value is never assigned on this path.
            If dtData.Rows.Count > 0 Then

                If mSummary = False Then

                    ' Detailed mode feeds the same table to the main report and to its
                    ' rptSecurityWiseReportSumm subreport. Both bindings are needed, since the
                    ' subreport reads its own table and would otherwise print without data.
                    blnIsReport = clsReport.GetReport(ReportId.SecurityWiseReport, RptFileTypeEnum.Active, True)

                    If blnIsReport Then

                        clsReport.m_Report.Database.Tables(0).SetDataSource(dtData)
                        clsReport.m_Report.Subreports("rptSecurityWiseReportSumm").Database.Tables(0).SetDataSource(dtData)

                        CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Advance Register As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date During :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy") & " MS-10"
                        CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & "/" & mTerminalId

                        ' The subreport has its own header text objects, so the same four header
                        ' texts are written to it as well.
                        CType(clsReport.m_Report.Subreports("rptSecurityWiseReportSumm").ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(clsReport.m_Report.Subreports("rptSecurityWiseReportSumm").ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Advance Register As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(clsReport.m_Report.Subreports("rptSecurityWiseReportSumm").ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date During :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy") & " MS-10"
                        CType(clsReport.m_Report.Subreports("rptSecurityWiseReportSumm").ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & "/" & mTerminalId

                    End If
                Else

                    ' Summary mode loads the stand-alone summary report and binds only its single
                    ' table.
                    blnIsReport = clsReport.GetReport(ReportId.SecurityWiseReportSumm, RptFileTypeEnum.Active, True)

                    If blnIsReport Then

                        clsReport.m_Report.Database.Tables(0).SetDataSource(dtData)

                        CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Advance Register As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date During :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy") & " MS-10"
                        CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & "/" & mTerminalId


                    End If

                End If
                ' If GetReport fails, blnData ends False and Nothing is returned even though the
                ' query found rows.
                If blnIsReport Then GetDCBPurposeWiseRegister = clsReport.m_Report
                blnData = blnIsReport
            Else
                blnData = False
            End If
        Catch ex As Exception
            ' Any failure is passed to LANVOVEXError along with the method name and g_modName, and
            ' whatever it returns is thrown to the caller.
            Throw LANVOVEXError(ex, "GetDCBPurposeWiseRegister", g_modName, True)
        End Try
    End Function

#End Region

#Region " DCB Demand and Collection Statment"

    ''' <summary>
    ''' Builds the demand, collection and recovery statement from overdue history. mPart chooses
    ''' between the part 1 and part 2 layouts, and mDetailSummary shows or hides the detail
    ''' sections. mAcType is an IN list of account type codes.
    ''' </summary>
    Public Function GetDCBDemandCollection(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, _
                                           ByVal mDetailSummary As Boolean, ByVal mPart As Integer, _
                                           ByVal mUserId As String, ByVal mTerminalId As Integer, _
                                           ByVal mBranchId As Integer, ByVal mWorkingDate As Date, _
                                           ByVal mAcType As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsReport As New clsCallReport
        Dim blnIsReport As Boolean
        Dim dtAcc As DataTable
        Dim dtData As DataTable
        Dim strSql As String
        Dim strTrn As String
        Dim strTrn1 As String
        Dim strDetls As String


        dtData = New DataTable
        dtAcc = New DataTable

        ' Both dialects of the query produce the same column names, so either one binds to the
        ' same report fields. The SQL Server form uses alias = expression with the null function
        ' supplied by GetIsNullForSQL; the Oracle form uses AS and nvl.
        If DBType = DataBaseTypeEnum.SqlServer Then

            ' Snapshot a takes the overduehistory rows whose trndate equals the latest trndate
            ' inside the period. Snapshot b takes those at the latest trndate before mFromDate and
            ' is left-joined, so an account with no earlier row gets nulls that count as 0. demand
            ' is the growth in due principal, interest and charges from b to a, and recover is the
            ' growth in amounts received. overdue is a's dues minus a's receipts, floored at 0.
            ' Example: a dues 5000 and receipts 4200 with b dues 3000 and receipts 2500 gives
            ' demand 2000, recover 1700 and overdue 800.
            strSql = "select ac.acno as acno,ac.name,ac.actype,a.clearbalance," & _
                     "a.numberofinst,a.instfrequency, " & _
                     " overdue=case when (" & GetIsNullForSQL() & "(a.dueprinciple,0) + " & GetIsNullForSQL() & "(a.dueinterest,0) + " & _
                     GetIsNullForSQL() & "(a.duecharges,0)) - " & _
                     " (" & GetIsNullForSQL() & "(a.recprinciple,0) + " & GetIsNullForSQL() & "(a.recinterest,0) + " & GetIsNullForSQL() & _
                     "(a.reccharges,0)) >0 then (" & GetIsNullForSQL() & "( a.dueprinciple,0) + " & GetIsNullForSQL() & "(a.dueinterest,0) + " & _
                     GetIsNullForSQL() & "(a.duecharges,0)) -" & _
                     " (" & GetIsNullForSQL() & "(a.recprinciple,0)  + " & GetIsNullForSQL() & "(a.recinterest,0) + " & GetIsNullForSQL() & _
                     "(a.reccharges,0)) else 0 end , accountname,alphacode, " & _
                     " (" & GetIsNullForSQL() & "( a.recprinciple,0) + " & GetIsNullForSQL() & "(a.recinterest,0) + " & _
                     GetIsNullForSQL() & "(a.reccharges,0)) -" & _
                     " (" & GetIsNullForSQL() & "(b.recprinciple,0)  + " & GetIsNullForSQL() & "(b.recinterest,0) + " & GetIsNullForSQL() & _
                     "(b.reccharges,0)) as recover," & _
                     " demand = (" & GetIsNullForSQL() & "(a.dueprinciple,0)  + " & GetIsNullForSQL() & "(a.dueinterest,0) + " & GetIsNullForSQL() & _
                     "(a.duecharges,0)) - (" & GetIsNullForSQL() & "(b.dueprinciple,0) + " & GetIsNullForSQL() & "(b.dueinterest,0)  + " & _
                     GetIsNullForSQL() & "(b.duecharges,0)),ac.acno as AccountNo," & _
                     " accountname as lntyp," & _
                     " b.clearbalance as opbal " & _
                     " from (" & dbHelper.GetSelectQuery("overduehistory") & _
                     " where trndate =" & _
                     " (Select max(trndate) from overduehistory" & _
                     " where  trndate between '" & GetDateStringForSQL(mFromDate, False) & "'" & _
                     " and '" & GetDateStringForSQL(mToDate, False) & _
                     "')) a left outer join" & _
                     " (" & dbHelper.GetSelectQuery("overduehistory") & _
                     " where trndate = (Select max(trndate) from " & _
                     " overduehistory" & _
                     " where trndate < '" & GetDateStringForSQL(mFromDate, False) & _
                     "')) b on a.acno = b.acno, " & _
                     " Accounts ac, Accounttype at where a.acno = ac.acno And at.code = ac.actype And " & GetIsNullForSQL() & "(ac.status,0) <> 9" & _
                     " and at.code in (" & mAcType & ") order by ac.acno"

        ElseIf DBType = DataBaseTypeEnum.Oracle Then

            ' Same calculation as the SQL Server form. The inner join on Accounts means only
            ' accounts present in snapshot a are listed, and opbal stays null for accounts without
            ' an earlier snapshot.
            strSql = " select ac.acno as acno,ac.name,ac.actype,a.clearbalance," & _
                    "a.numberofinst,a.instfrequency,  " & _
                    " case when (nvl(a.dueprinciple,0) + nvl(a.dueinterest,0) + nvl(a.duecharges,0)) -  " & _
                    " (nvl(a.recprinciple,0) + nvl(a.recinterest,0) + nvl(a.reccharges,0)) >0 then (nvl( " & _
                    " a.dueprinciple,0) + nvl(a.dueinterest,0) + nvl(a.duecharges,0)) - (nvl(a.recprinciple,0)  " & _
                    " + nvl(a.recinterest,0) + nvl(a.reccharges,0)) else 0 end as overdue " & _
                    " , accountname ,alphacode " & _
                    " , (nvl( " & _
                    " a.recprinciple,0) + nvl(a.recinterest,0) + nvl(a.reccharges,0)) - (nvl(b.recprinciple,0)  " & _
                    " + nvl(b.recinterest,0) + nvl(b.reccharges,0)) as recover, " & _
                    " (nvl(a.dueprinciple,0)  " & _
                    " + nvl(a.dueinterest,0) + nvl(a.duecharges,0)) - (nvl(b.dueprinciple,0) + nvl(b.dueinterest,0)  " & _
                    " + nvl(b.duecharges,0)) as demand,ac.acno as AccountNo,  " & _
                    " accountname as lntyp,  " & _
                    " b.clearbalance as opbal  " & _
                    " from (   " & _
                    " " & dbHelper.GetSelectQuery("overduehistory") & "  " & _
                    " where trndate =  " & _
                    " (Select max(trndate) from overduehistory  " & _
                    " where trndate between '" & GetDateStringForSQL(mFromDate, False) & "' " & _
                    " and '" & GetDateStringForSQL(mToDate, False) & "' " & _
                    " )) a left outer join  " & _
                    " (" & dbHelper.GetSelectQuery("overduehistory") & "   " & _
                    " where trndate = (Select max(trndate) from  " & _
                    " overduehistory  " & _
                    " where trndate < '" & GetDateStringForSQL(mFromDate, False) & "' " & _
                    " )) b on a.acno = b.acno " & _
                    " inner join Accounts ac on a.acno = ac.acno " & _
                    " inner join Accounttype at on at.code = ac.actype   " & _
                    " where nvl(ac.status,0) <> 9  " & _
                    " and at.code in (" & mAcType & ")  " & _
                    " order by ac.acno "

        End If

        dtData = OpenDataTable(strSql, "", True)

        If dtData.Rows.Count > 0 Then

            ' Part 1 and part 2 load different report files. The file loaded decides which section
            ' and object names used below must exist in the definition.
            If mPart = 1 Then

                blnIsReport = clsReport.GetReport(ReportId.DemandCollection, RptFileTypeEnum.Active, True)

            Else

                blnIsReport = clsReport.GetReport(ReportId.DemandCollection2, RptFileTypeEnum.Active, True)

            End If

            clsReport.m_Report.Database.Tables(0).SetDataSource(dtData)

            ' In part 1, detail mode shows Section3 and Section7, while summary mode hides both
            ' and unhides Line6 instead.
            If mPart = 1 Then
                If mDetailSummary Then
                    clsReport.m_Report.ReportDefinition.Sections("Section3").SectionFormat.EnableSuppress = False
                    clsReport.m_Report.ReportDefinition.Sections("Section7").SectionFormat.EnableSuppress = False
                Else
                    clsReport.m_Report.ReportDefinition.Sections("Section3").SectionFormat.EnableSuppress = True
                    clsReport.m_Report.ReportDefinition.Sections("Section7").SectionFormat.EnableSuppress = True
                    clsReport.m_Report.ReportDefinition.ReportObjects("Line6").ObjectFormat.EnableSuppress = False
                End If
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId

                ' Inside this branch mPart is already 1, so the part 1 title and the accountname
                ' grouping are the ones that take effect.
                If mPart = 1 Then
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Demand Collection And Recovery statment with Non-Overdue From Date " & _
                                                                                                 mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy") & " M S-12 Part 1"
                End If

                If mPart = 1 Then
                    ' GrdField holds a Crystal formula naming the field the report groups on; here
                    ' it groups by the account type name.
                    clsReport.m_Report.DataDefinition.FormulaFields("GrdField").Text = "{ado.accountname}"
                Else
                    clsReport.m_Report.DataDefinition.FormulaFields("GrdField").Text = "{ado.lntyp}"
                End If

                If mPart = 1 And mDetailSummary = False Then
                    ' The subreport's txtSummary label is shown only for a part 1 summary and
                    ' hidden otherwise.
                    clsReport.m_Report.Subreports("rptDemandCollection").ReportDefinition.ReportObjects("txtSummary").ObjectFormat.EnableSuppress = False
                Else
                    clsReport.m_Report.Subreports("rptDemandCollection").ReportDefinition.ReportObjects("txtSummary").ObjectFormat.EnableSuppress = True
                End If
            Else

                ' In part 2, detail mode shows Section3, Section7, Text20, Line9 and Line6, and
                ' summary mode hides all five. Section10 and Section11 are hidden in both modes.
                If mDetailSummary Then
                    clsReport.m_Report.ReportDefinition.Sections("Section3").SectionFormat.EnableSuppress = False
                    clsReport.m_Report.ReportDefinition.Sections("Section7").SectionFormat.EnableSuppress = False
                    clsReport.m_Report.ReportDefinition.ReportObjects("Text20").ObjectFormat.EnableSuppress = False
                    clsReport.m_Report.ReportDefinition.Sections("Section10").SectionFormat.EnableSuppress = True
                    clsReport.m_Report.ReportDefinition.Sections("Section11").SectionFormat.EnableSuppress = True
                    clsReport.m_Report.ReportDefinition.ReportObjects("Line9").ObjectFormat.EnableSuppress = False
                    clsReport.m_Report.ReportDefinition.ReportObjects("Line6").ObjectFormat.EnableSuppress = False
                Else
                    clsReport.m_Report.ReportDefinition.Sections("Section3").SectionFormat.EnableSuppress = True
                    clsReport.m_Report.ReportDefinition.Sections("Section7").SectionFormat.EnableSuppress = True
                    clsReport.m_Report.ReportDefinition.ReportObjects("Text20").ObjectFormat.EnableSuppress = True
                    clsReport.m_Report.ReportDefinition.Sections("Section10").SectionFormat.EnableSuppress = True
                    clsReport.m_Report.ReportDefinition.Sections("Section11").SectionFormat.EnableSuppress = True
                    clsReport.m_Report.ReportDefinition.ReportObjects("Line9").ObjectFormat.EnableSuppress = True
                    clsReport.m_Report.ReportDefinition.ReportObjects("Line6").ObjectFormat.EnableSuppress = True
                End If
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                ' IIf inserts the word Detail or Summary into the title according to
                ' mDetailSummary.
                CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Demand Collection And Recovery " & IIf(mDetailSummary, "Detail", "Summary") & " statment with Non-Overdue From Date " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy") & " M S-12 Part 2"

                ' mPart is not 1 in this branch, so grouping always uses lntyp, the alias the
                ' query gives to accountname.
                If mPart = 1 Then
                    clsReport.m_Report.DataDefinition.FormulaFields("GrdField").Text = "{ado.accountname}"
                Else
                    clsReport.m_Report.DataDefinition.FormulaFields("GrdField").Text = "{ado.lntyp}"
                End If
            End If

            ' The loaded report is returned with blnData set to True. When the query returns no
            ' rows, blnData is False and Nothing is returned.
            GetDCBDemandCollection = clsReport.m_Report
            blnData = True
        Else
            blnData = False
        End If

    End Function
#End Region

#Region " DCB DCR Register"

    ''' <summary>
    ''' Builds the DCR register, which splits each account's principal recovered in the period into
    ''' arrears, current and advance portions. When mAcSociety is 1, accounts are chosen by number
    ''' range in detail mode and by the account type list in summary mode. Any other mAcSociety
    ''' value treats mAcType as a list of customer numbers. mAccess adds a filter on total demand.
    ''' </summary>
    Public Function GetDCBDCRRegister(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, _
                                           ByVal mFromAcNo As Double, ByVal mToAcNo As Double, ByVal mAcSociety As Integer, _
                                           ByVal mDetailSummary As Boolean, _
                                           ByVal mUserId As String, ByVal mTerminalId As Integer, _
                                           ByVal mBranchId As Integer, ByVal mWorkingDate As Date, _
                                           ByVal mAcType As String, ByVal mAccess As Boolean) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsReport As New clsCallReport
        Dim blnIsReport As Boolean
        Dim dtData As DataTable
        Dim strActypes As String
        Dim strSQL As String

        dtData = New DataTable

        Try


            ' Example: mAcSociety 1 in detail mode with the range 1001 to 1050 gives " and ac.acno
            ' between 1001 and 1050". mAcSociety 2 with mAcType "12,15" gives " and
            ' ac.customerNumber in (12,15) ".
            If mAcSociety = 1 Then
                If mDetailSummary Then
                    strActypes = " and ac.acno between " & mFromAcNo & " and " & mToAcNo
                Else
                    strActypes = " and ac.Actype in (" & mAcType & ") "
                End If
            Else
                strActypes = " and ac.customerNumber in (" & mAcType & ") "
            End If

            If DBType = DataBaseTypeEnum.SqlServer Then
                ' In the inner query z, ademand is principal overdue at snapshot b floored at 0,
                ' and cdemand is the rise in due principal from b to a floored at 0. trecovery is
                ' the principal received between the two snapshots. The outer select applies
                ' trecovery first to ademand (arecovery), then to cdemand (crecovery), and the
                ' rest becomes advrecovery. With no demand at all, the whole trecovery counts as
                ' advance. Example: ademand 1000, cdemand 500 and trecovery 1800 give 1000, 500
                ' and 300; with trecovery 1200 they give 1000, 200 and 0.
                strSQL = "Select *, ademand + cdemand as tdemand, " & _
                        "arecovery = (case when trecovery <> 0 and ademand <> 0 and ademand > trecovery " & _
                        " then trecovery when trecovery <> 0 and ademand <> 0 then ademand else 0 end), " & _
                        "crecovery = (case when trecovery <> 0 and " & _
                        " ademand + cdemand <> 0 and ademand + cdemand > trecovery and trecovery - ademand > 0 then trecovery - ademand when " & _
                        " trecovery <> 0 and ademand + cdemand <> 0 and trecovery - ademand > 0 then cdemand else 0 end), advrecovery = (case " & _
                        "when  trecovery <> 0 and ademand + cdemand <> 0 and trecovery - ademand -cdemand > 0 " & _
                        "then trecovery - ademand - cdemand " & _
                        "when  ademand + cdemand =0 then trecovery else 0 end ) from ( " & _
                        "Select ac.customernumber,Purpose, " & _
                        "(Select top 1 Descr from Purpose where Code = acs.purpose) as PurposeDescr , " & _
                        "ac.status, ac.acno, ac.name,  " & _
                        "at.accountname, at.alphacode,b.clearbalance as pbal, a.dueinstalment, a.instfrequency, a.numberofinst, " & _
                        " poverdue = (" & GetIsNullForSQL() & "(b.dueprinciple,0) - " & GetIsNullForSQL() & "(b.recprinciple,0)) , " & _
                        "ademand = (case when (" & GetIsNullForSQL() & "(b.dueprinciple,0)  - " & GetIsNullForSQL() & "(b.recprinciple,0)) > " & _
                        "0 then (" & GetIsNullForSQL() & "(b.dueprinciple,0) - " & GetIsNullForSQL() & "(b.recprinciple,0)) else  0 end ) , " & _
                        " cdemand = (case when (" & GetIsNullForSQL() & "(a.dueprinciple,0) - " & GetIsNullForSQL() & "(b.dueprinciple,0)) > 0 " & _
                        "then (" & GetIsNullForSQL() & "(a.dueprinciple,0) -  " & GetIsNullForSQL() & "(b.dueprinciple,0)) else 0 end ), trecovery =  (" & _
                        GetIsNullForSQL() & "(a.recprinciple,0) - " & GetIsNullForSQL() & "(b.recprinciple,0)), " & _
                        " OverDue = (" & GetIsNullForSQL() & "(a.dueprinciple,0) + " & GetIsNullForSQL() & "(a.dueinterest,0) + " & GetIsNullForSQL() & "(a.duecharges,0)) - (" & GetIsNullForSQL() & "(a.recprinciple,0)  + " & _
                        GetIsNullForSQL() & "(a.recinterest,0) + " & GetIsNullForSQL() & "(a.reccharges,0)), a.Clearbalance, actype from (" & dbHelper.GetSelectQuery("overduehistory") & _
                        "  " & _
                        " where trndate = (Select max(trndate) from overduehistory where trndate between " & _
                        "'" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "')) a " & _
                        "left outer join (" & dbHelper.GetSelectQuery("overduehistory") & " where trndate = (Select  max(trndate) from overduehistory where trndate < '" & _
                        GetDateStringForSQL(mFromDate, False) & "')) b on a.acno = b.acno, " & _
                        " Accounts ac, Accounttype at, AccountCodes acs where acs.acno = ac.acno and a.acno = ac.acno and at.code = ac.actype " & strActypes & " and " & GetIsNullForSQL() & "(ac.status,0) <> 9) z"

            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                ' Oracle form of the same split. rownum = 1 takes a single purpose description, as
                ' top 1 does on SQL Server. The status is compared with the text '9' instead of a
                ' number.
                strSQL = "  Select  " & _
                        " z.*,  " & _
                        " ademand + cdemand as tdemand,   " & _
                        " (case when trecovery <> 0 and ademand <> 0 and ademand > trecovery  " & _
                        " then trecovery when trecovery <> 0 and ademand <> 0 then ademand else 0 end) as arecovery, " & _
                        " (case when trecovery <> 0 and  " & _
                        " ademand + cdemand <> 0 and ademand + cdemand > trecovery and trecovery - ademand > 0 then trecovery - ademand when  " & _
                        " trecovery <> 0 and ademand + cdemand <> 0 and trecovery - ademand > 0 then cdemand else 0 end) as crecovery  , " & _
                        "  " & _
                        " (case  " & _
                        " when  trecovery <> 0 and ademand + cdemand <> 0 and trecovery - ademand -cdemand > 0  " & _
                        " then trecovery - ademand - cdemand  " & _
                        " when ademand + cdemand =0 then trecovery else 0 end ) as advrecovery  " & _
                        " from ( Select ac.customernumber,Purpose,  " & _
                        " (Select Descr from Purpose where Code = acs.purpose and rownum = 1) as PurposeDescr ,  " & _
                        " ac.status, ac.acno, ac.name,  " & _
                        " at.accountname, at.alphacode,b.clearbalance as pbal, a.dueinstalment, a.instfrequency, a.numberofinst,  " & _
                        "  (nvl(b.dueprinciple,0) - nvl(b.recprinciple,0)) as poverdue,  " & _
                        "   (case  " & _
                        "   when (nvl(b.dueprinciple,0) - nvl(b.recprinciple,0)) > 0  " & _
                        "   then (nvl(b.dueprinciple,0) - nvl(b.recprinciple,0)) else  0 end ) as ademand,  " & _
                        "  (case  " & _
                        "  when (nvl(a.dueprinciple,0) - nvl(b.dueprinciple,0)) > 0  " & _
                        "  then (nvl(a.dueprinciple,0) - nvl(b.dueprinciple,0)) else 0 end ) as cdemand,  " & _
                        " (nvl(a.recprinciple,0) - nvl(b.recprinciple,0)) as trecovery,  " & _
                        "  (nvl(a.dueprinciple,0) + nvl(a.dueinterest,0) + nvl(a.duecharges,0)) - (nvl(a.recprinciple,0)  " & _
                        " + nvl(a.recinterest,0) + nvl(a.reccharges,0)) as OverDue, a.Clearbalance, actype   " & _
                        "from (  " & _
                        " " & dbHelper.GetSelectQuery("overduehistory") & " " & _
                        " where trndate = (Select max(trndate) from overduehistory  " & _
                        " where trndate between '" & GetDateStringForSQL(mFromDate, False) & "'" & _
                        " and '" & GetDateStringForSQL(mToDate, False) & "'" & _
                        " )) a  " & _
                        " left outer join ( " & _
                        " " & dbHelper.GetSelectQuery("overduehistory") & "   " & _
                        "where trndate = (Select  " & _
                        " max(trndate) from overduehistory  " & _
                        " where trndate < '" & GetDateStringForSQL(mFromDate, False) & "'" & _
                        " )) b on a.acno = b.acno,  " & _
                        " Accounts ac, Accounttype at, AccountCodes acs " & _
                        " where acs.acno = ac.acno and a.acno = ac.acno and at.code = ac.actype " & strActypes & _
                        "  and nvl(ac.status,0) <> '9' ) z "
            End If

            ' The clause is appended after the closing z alias, so it filters the outer query and
            ' keeps only rows whose ademand plus cdemand is below zero. It has to be added before
            ' ORDER BY, which is appended next.
            If mAccess Then strSQL = strSQL & " where ademand + cdemand < 0 "

            ' AcNo resolves to ac.acno from the inner query, so rows are listed in account number
            ' order.
            strSQL = strSQL & " Order By AcNo"

            dtData = OpenDataTable(strSQL, "", True)

            If dtData.Rows.Count > 0 Then

                ' Four report files cover the combinations of detail or summary with
                ' account-type-wise or society-wise selection.
                If mDetailSummary Then
                    If mAcSociety = 1 Then
                        blnIsReport = clsReport.GetReport(ReportId.DCRRegister, RptFileTypeEnum.Active, True)
                    Else
                        blnIsReport = clsReport.GetReport(ReportId.DCRRegister2, RptFileTypeEnum.Active, True)
                    End If
                Else
                    If mAcSociety = 1 Then
                        blnIsReport = clsReport.GetReport(ReportId.DCRRegister3, RptFileTypeEnum.Active, True)
                    Else
                        blnIsReport = clsReport.GetReport(ReportId.DCRRegister4, RptFileTypeEnum.Active, True)
                    End If

                End If

                ' blnData is assigned only inside this block. When no rows come back or GetReport
                ' fails, it keeps the value the caller passed in and the function returns Nothing.
                If blnIsReport Then

                    clsReport.m_Report.Database.Tables(0).SetDataSource(dtData)
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "No : 2 Demand Collection And Recovery statment with Non-Overdue From Date " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy") 'Title
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader 'Bank and Branch Name
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId 'User Detail
                    ' The selection line names the register kind and, when mAccess is set, adds a
                    ' note about the demand filter.
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(mAcSociety = 1, "Account Type Wise Register", "Society Wise Register") & IIf(mAccess, " (Without Access Paid)", "") 'Selection

                    GetDCBDCRRegister = clsReport.m_Report
                    blnData = True

                End If

            End If

        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError, tagged with this method's name and
            ' g_modName.
            Throw LANVOVEXError(ex, "GetDCBDCRRegister", g_modName, True)
        End Try
    End Function

#End Region

#End Region

End Class
