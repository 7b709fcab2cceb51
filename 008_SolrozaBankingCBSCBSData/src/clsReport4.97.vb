' Builds a Crystal Reports document listing accounts with limit details: facility amount, limit
' and renewal dates, interest rate and processing charge percentage. clsCallReport first loads the
' report template; then one SQL query is assembled from the account, date, account-type, base-type
' and branch filters. The query runs through OpenDataTable, and its table is bound to the report's
' first table before the header text objects are filled. The ByRef blnData flag tells the caller
' whether a report was produced; Nothing is returned when the template isn't loaded or no rows
' match.
#Region "Imports"
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.basGen
Imports Solroza.Banking.CBS.Functions.clsGlobalization
Imports CrystalDecisions.CrystalReports.Engine

#End Region

Partial Public Class clsReport4
    Inherits clsCommon

    Public Function GetLimitProcessingChgReport(ByRef blnData As Boolean, ByVal pBasetype As Short, ByVal FromACNo As Double, ByVal ToACNo As Double, ByVal FromDate As Date, ByVal ToDate As Date, ByVal FACtype As Integer, ByVal TACtype As Integer, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal RepTitle As String) As ReportDocument
        Dim dtAcBal As New DataTable
        Dim strSQL As String
        Dim objcallrep As New clsCallReport

        Try
            If objcallrep.GetReport(13681, RptFileTypeEnum.Pdf, True) = True Then
                ' FacilityAmount and Limitdate use the summed amount and earliest date from
                ' DisbursementSchedule, falling back to the LimitAccount amount and effective date
                ' when an account has no disbursements. Rate1 is the type-2 rate whose period
                ' covers ToDate. An account qualifies if it was opened or closed within
                ' FromDate..ToDate, and a status-9 account only if it closed on or after FromDate.
                strSQL = "select a.name,a.acno,at.AccountName,acd.industry,i.descr,a.basetype,isnull(d.DisbAmount,la.amount) FacilityAmount, " _
                 & " a.currencycode,isnull(d.DisbDate,la.EffectiveDate) Limitdate,la.Renewaldate,la.limitnumber,ir.Rate1,la.processingChgPer " _
                 & " from accounttype at, accountmaster am,Accountcodes acd left outer join Industry i on acd.industry=i.code and i.langid='en-us' , accounts a " _
                 & " left outer join IntRateMaster ir on ir.Acno=a.acno and ir.RateType=2 and '" & GetDateStringForSQL(ToDate, False) & "' between startingdate and endingdate " _
                 & " left outer join (select acno,min(DisbDate) as DisbDate, sum(DisbAmount) as DisbAmount from DisbursementSchedule group by acno) d on a.Acno=d.acno " _
                 & " Left outer join LimitAccount LA on a.Acno=LA.AcNo and la.Status<>9 " _
                 & " where a.actype=at.code and a.currencycode=at.currencycode and a.acno=am.acno and a.acno=acd.acno " _
                 & " and (a.status is null or a.status<>9 or (a.status=9 and a.ClosingDate>='" & GetDateStringForSQL(FromDate, False) & "')) " _
                 & " and (a.openingdate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' or a.ClosingDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "') " _
                 & " and a.acno between " & FromACNo & " and " & ToACNo & " and a.actype between " & FACtype & " and " & TACtype

                ' pBasetype is mapped, not passed through: 5 selects basetype 4, 6 selects
                ' basetype 5, and any other value includes both.
                If pBasetype = 5 Then
                    strSQL = strSQL & " and a.basetype = 4 "
                ElseIf pBasetype = 6 Then
                    strSQL = strSQL & " and a.basetype = 5 "
                Else
                    strSQL = strSQL & " and a.basetype in (4,5) "
                End If

                ' The head-office branch sees every branch; any other branch sees only its own
                ' accounts.
                If mbranchcode <> HOBRANCHCODE Then
                    strSQL = strSQL & " and a.branchcode = " & CInt(mbranchcode)
                End If

                strSQL = strSQL & " order by a.acno"
            Else
                ' blnData is ByRef, so it is set explicitly here; otherwise the caller's earlier
                ' value would remain.
                blnData = False
                Return Nothing
            End If

            AddToLog("GetLimitProcessingChgReport", strSQL)
            dtAcBal = OpenDataTable(strSQL, "", True)

            If dtAcBal.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The query's column aliases become the fields of the template's first table.
            objcallrep.m_Report.Database.Tables(0).SetDataSource(dtAcBal)
            CType(objcallrep.m_Report.ReportDefinition.ReportObjects.Item("txtbrname"), TextObject).Text = gStrRepHeader
            CType(objcallrep.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = RepTitle
            ' usCulture keeps the printed month abbreviation independent of the machine's culture.
            CType(objcallrep.m_Report.ReportDefinition.ReportObjects.Item("txtSysdate"), TextObject).Text = "Date : " & Now.ToString("dd/MMM/yyyy", usCulture) & " Time : " & TimeOfDay.ToString("HH:mm")
            CType(objcallrep.m_Report.ReportDefinition.ReportObjects.Item("txtuserid"), TextObject).Text = "UserID : " & userid & " / " & terminalid
            blnData = True

            Return objcallrep.m_Report
        Catch ex As Exception
            ' Any failure, including a missing text object, is wrapped with the method and module
            ' name and rethrown.
            Throw LANVOVEXError(ex, "GetLimitProcessingChgReport", g_modName, True)
        End Try
    End Function

End Class
