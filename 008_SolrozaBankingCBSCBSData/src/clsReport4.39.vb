' Builds a Crystal report of limit accounts that have no insurance record, and supplies the list
' of security natures used for the range filters. GetPendingInsuranceReg loads report design 9178
' through clsCallReport, queries limit accounts joined to account and balance data, binds the rows
' and fills the header text objects. Both functions read the current UI culture name so that
' security nature descriptions come back in the user's language where a translation exists.
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport4
    Inherits clsCommon


    ''' <summary>
    ''' The result comes back two ways: the report document, or Nothing with blnData set to False
    ''' when the query finds no rows.
    ''' </summary>
    Public Function GetPendingInsuranceReg(ByRef blnData As Boolean, ByVal FSecNature As Integer, ByVal TsecNature As Integer, ByVal FsecName As String, ByVal TsecName As String, ByVal FromACNo As Double, ByVal ToACNo As Double, ByVal FromDate As Date, ByVal ToDate As Date, ByVal FACtype As Integer, ByVal TACtype As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim strSQL As String = Nothing
        Dim objRepDS As New DataTable
        Dim clsCallReportObj As New clsCallReport
        Dim mCultureName As String = ""
        ' The culture name picks the language subquery for SecurityNature.
        Dim localculture As System.Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        mCultureName = localculture.TextInfo.CultureName

        Try
            ' If the design fails to load, objRepDS stays an empty table, so the row-count check
            ' below returns Nothing instead of touching m_Report.
            If clsCallReportObj.GetReport(9178, Enums.EnumClass.RptFileTypeEnum.rptDesignedFile, True) = True Then

                ' The right outer join keeps every LimitAccount row, but the filters on AC.status
                ' and SecurityNature.code drop rows that have no matching account or nature. An
                ' account with any InsuranceDetails row in the range is left out. For example,
                ' with range 100 to 200, account 150 with an insurance row is skipped. All BETWEEN
                ' bounds are inclusive, and a null TodAtInt counts as 0.
                strSQL = " SELECT     LA.Branchcode, LA.AcNo, LA.LimitNumber, LA.SecurityBaseCode, LA.LimitNature, LA.SecurityCode, " & _
                                        "LA.CustCrLineNo, LA.Amount, LA.SanctionDate, " & _
                                        " LA.EffectiveDate, LA.RenewalDate, LA.Margin, LA.DrawingPower, LA.DPEffectiveDate, LA.InspBy, LA.InspDate, " & _
                                        "LA.InspRenewalDate, LA.IsChargesReg, " & _
                                        " LA.RegistrationDate, LA.ReceiptRef, LA.Status, AC.Name,AC.CustomerNumber, ACTYP.AlphaCode AS AccountType, " & _
                                        "AM.ClearBalance " & _
                                        " FROM         Accounts AC INNER JOIN " & _
                                        " accounttype ACTYP ON AC.Actype = ACTYP.Code AND AC.BaseType = ACTYP.BaseType AND " & _
                                        "UPPER(AC.CurrencyCode) = UPPER(ACTYP.CurrencyCode) INNER JOIN " & _
                                        " AccountMaster AM ON AC.BranchCode = AM.BranchCode AND AC.Acno = AM.Acno RIGHT OUTER JOIN " & _
                                        " LimitAccount LA ON AC.BranchCode = LA.Branchcode AND AC.Acno = LA.AcNo " & _
                                        " left outer join " & GetSubQueryForLang("SecurityNature", mCultureName) & " on LA.securitycode = SecurityNature.code  " & _
                                        " WHERE     LA.AcNo NOT IN " & _
                                        "(SELECT     Acno FROM InsuranceDetails where acno between " & FromACNo & " and " & ToACNo & ") and la.acno between " & FromACNo & " and " & ToACNo & " and  LA.SanctionDate between '" _
                                        & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "'" & _
                                        " and AC.status<>9 " & _
                                        "  and SecurityNature.code between " & FSecNature & " and " & TsecNature & " and " & GetIsNullForSQL() & "(LA.TodAtInt,0) = 0 " & _
                                        "and LA.status <> 9 "
                objRepDS = OpenDataTable(strSQL, "", True)


                ' The heading is set only when the design loaded, using the requested ranges and
                ' the working date.
                CType(clsCallReportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text21"), TextObject).Text = "Pending Insurance Register " & FromACNo & " To " & ToACNo & " From Date " & FromDate.ToString("dd/MM/yyyy") & " To " & ToDate.ToString("dd/MM/yyyy") & " As on " & mworkingdate
            End If
            ' The query is logged before the empty check, so it is logged even when no rows come
            ' back.
            AddToLog("GetPendingInsuranceReg", strSQL)
            If objRepDS.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            clsCallReportObj.m_Report.Database.Tables(0).SetDataSource(objRepDS)
            CType(clsCallReportObj.m_Report.ReportDefinition.Sections(1).ReportObjects("text20"), TextObject).Text = gStrRepHeader

            ' This stamp uses the machine clock, not the working date passed in.
            CType(clsCallReportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text22"), TextObject).Text = "system date : " & Now.ToString("dd/MM/yyyy") & "  " & TimeOfDay.ToString("HH:mm")
            CType(clsCallReportObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text23"), TextObject).Text = "user id     : " & userid & " / " & terminalid
            blnData = True
            Return clsCallReportObj.m_Report
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetCreditCashReg", g_modName, True)
        End Try
    End Function

    Public Function GetSecNature() As DataTable
        Dim strSQL As String
        Dim dtTemp As DataTable
        Dim mCultureName As String = ""
        Dim localculture As System.Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        mCultureName = localculture.TextInfo.CultureName


        Try

            ' The self-join takes each EN-US row as the base and looks up a row with the same code
            ' in the current culture. ISNULL then falls back to the English description. For
            ' example, a code with no fr-FR row still returns its EN-US text.
            strSQL = " SELECT a.Code as Code," & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr FROM SecurityNature a LEFT OUTER JOIN SecurityNature b " & _
            " ON a.Code=b.Code AND UPPER(b.LangID)='" & mCultureName.ToUpper & "' " & _
            " WHERE UPPER(a.LangID)='EN-US' Order BY a.Code"

            ' Rows come back ordered by code, one per EN-US entry.
            dtTemp = OpenDataTable(strSQL, "SecurityNature", True)


            Return dtTemp
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetSecNature", g_modName, True)
        End Try
    End Function
End Class
