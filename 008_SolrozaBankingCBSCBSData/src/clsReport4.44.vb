' Builds two kinds of report data: a distinct list of years from regiondatemst, and a Crystal
' Reports document listing loan borrowers. GetBorrowerData loads report 9198 through clsCallReport
' and picks a live-table or history-table query. It scales amounts by the chosen currency unit and
' binds the rows to the report's first table after filling its page-header text. Both methods
' rethrow any failure through LANVOVEXError.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' english = True returns years taken from englishdate, with the SQL chosen per database type;
    ''' otherwise it returns the stored regionyear values.
    ''' </summary>
    Public Function getRegionYearList(ByVal english As Boolean) As DataTable
        Try
            If english = True Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' The Oracle branch converts with to_date and a 'yyyy' format instead of
                    ' calling year().
                    Return OpenDataTable("select distinct to_date(englishdate,'yyyy') as regionyear from  regiondatemst order by year(englishdate)", "", True)
                Else
                    Return OpenDataTable("select distinct year(englishdate) as regionyear from  regiondatemst order by year(englishdate)", "", True)
                End If
            Else
                Return OpenDataTable("select distinct regionyear from  regiondatemst order by regionyear", "", True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getRegionYearList()", g_modName, True)
        End Try
    End Function



    ''' <summary>
    ''' blnData tells the caller whether rows were found. On an empty result the function exits
    ''' without a return value, so it returns Nothing.
    ''' </summary>
    Public Function GetBorrowerData(ByRef blnData As Boolean, ByVal getDate As Date, ByVal WorkingDate As Date, ByVal CurrencyType As Double, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim strSQL As String
        Dim dblCurr As Double
        Dim dtData As New DataTable
        Dim report As New clsCallReport

        ' Amounts are divided in SQL by this unit: 1 for rupees, 1000 for thousands, 100000 for
        ' lakhs. Only these three codes set a divisor.
        If CurrencyType = 1 Then
            dblCurr = 1
        ElseIf CurrencyType = 2 Then
            dblCurr = 1000
        ElseIf CurrencyType = 3 Then
            dblCurr = 100000
        End If

        Dim lastdate As Date
        Dim curMonth As Integer = getDate.Month, curYear As Integer = getDate.Year
        Dim lastMon As Integer, lastYr As Integer
        Dim daysinmon As Integer, lastdateofQuarter As Date, FirstdateofQuarter As Date

        ' Example: a getDate of 15 March gives lastdate 15 February. lastdateofQuarter is then the
        ' last day of February and FirstdateofQuarter is 1 March.
        lastdate = DateAdd(DateInterval.Month, -1, getDate)
        lastMon = lastdate.Month
        lastYr = lastdate.Year

        daysinmon = Date.DaysInMonth(lastYr, lastMon)

        lastdateofQuarter = DateSerial(lastYr, lastMon, daysinmon)
        FirstdateofQuarter = DateSerial(curYear, curMonth, 1)

        Try
            If report.GetReport(9198, RptFileTypeEnum.CrystalReport, True) Then
                ' Dates are compared as dd/MM/yyyy text, so the time of day is ignored. A report
                ' for the working day reads current balances, and any other day reads
                ' OverDuehistory snapshots.
                If getDate.ToString("dd/MM/yyyy") = WorkingDate.ToString("dd/MM/yyyy") Then
                    ' Takes overdue figures from LoanDetails (due minus received) and principal
                    ' from the AccountMaster clear balance. Only accounts with Basetype 5 are
                    ' read. Closed accounts (status 9) stay in only if they closed after the
                    ' previous month's end.
                    strSQL = "Select distinct A.Acno, A.Name, s.Descr as Sector, " & _
                            "(" & GetIsNullForSQL() & "(LD.Principle,0)/" & dblCurr & ") as TotalPrinciple, " & _
                            "((" & GetIsNullForSQL() & "(LD.DuePrinciple,0) - " & GetIsNullForSQL() & "(LD.RecPrinciple,0))/" & dblCurr & ") as ODPrinciple, " & _
                            "((" & GetIsNullForSQL() & "(LD.DueInterest,0) - " & GetIsNullForSQL() & "(LD.RecInterest,0))/" & dblCurr & ") as ODInterest," & _
                            "(" & GetIsNullForSQL() & "(AM.ClearBalance,0)/" & dblCurr & ") as Principle, " & _
                            "0.00 as Interest " & _
                            "From Accounts A" & _
                                vbTab & "Left Outer Join AccountMaster AM On AM.Acno = A.Acno" & _
                                vbTab & "Left Outer Join AccountCodes Ac On Ac.Acno = A.Acno" & _
                                vbTab & "Left Outer Join Sector s On S.Code = Ac.PrioritySector" & _
                                vbTab & "Left Outer Join LoanDetails LD on A.Acno = LD.Acno " & _
                                "  Where A.Basetype = 5 and (A.status <> 9 or (a.closingdate > '" & GetDateStringForSQL(lastdateofQuarter, False) & "' and A.status = 9)) Order by A.Name"
                Else
                    ' OH supplies the overdue figures recorded on getDate. OHO supplies the clear
                    ' balance recorded on the previous month's last day. Closed accounts are kept
                    ' if they closed on or after the first of getDate's month.
                    strSQL = "Select distinct A.Acno, A.Name, s.Descr as Sector, " & _
                            "(" & GetIsNullForSQL() & "(OH.Principle,0)/" & dblCurr & ") as TotalPrinciple, " & _
                            "((" & GetIsNullForSQL() & "(OH.DuePrinciple,0) - " & GetIsNullForSQL() & "(OH.RecPrinciple,0))/" & dblCurr & ") as ODPrinciple, " & _
                            "((" & GetIsNullForSQL() & "(OH.DueInterest,0) - " & GetIsNullForSQL() & "(OH.RecInterest,0))/" & dblCurr & ") as ODInterest, " & _
                            "(" & GetIsNullForSQL() & "(OHO.ClearBalance,0)/" & dblCurr & ") as Principle, " & _
                            "$0.00 as Interest " & _
                            "From Accounts A " & _
                            "Left Outer Join AccountCodes Ac On Ac.Acno = A.Acno " & _
                            "Left Outer Join Sector s On S.Code = Ac.PrioritySector " & _
                            "Left Outer Join OverDuehistory OHO on OHO.Acno = A.Acno and OHO.TrnDate = '" & GetDateStringForSQL(lastdateofQuarter, False) & "' " & _
                            "Left Outer Join OverDuehistory OH on OH.Acno = A.Acno and OH.TrnDate = '" & GetDateStringForSQL(getDate, False) & "' " & _
                            "Where A.Basetype = 5 and (A.status <> 9 or (a.closingdate >='" & GetDateStringForSQL(FirstdateofQuarter, False) & "' and A.status = 9)) Order by A.Name "
                End If
            End If

            ' The query text is also written to the log under "Borrower".
            dtData = OpenDataTable(strSQL, "", True)
            AddToLog("Borrower", strSQL)

            If dtData.Rows.Count = 0 Then
                blnData = False
                Exit Function
            End If

            ' Every header object is looked up by name in the first section of PageHeaderArea1, so
            ' those names must exist in report 9198.
            CType(report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "STATEMENT OF LARGER BORROWERS(QUARTERLY) As On Date : " & getDate.ToString("dd/MM/yyyy") & ""
            CType(report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
            CType(report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuid_terminal"), TextObject).Text = userid & " / " & terminalid
            ' This label mirrors the divisor chosen above; codes other than 1 to 3 leave the label
            ' unchanged.
            If CurrencyType = 1 Then
                CType(report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtcurr"), TextObject).Text = "Rs. in Rupees"
            ElseIf CurrencyType = 2 Then
                CType(report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtcurr"), TextObject).Text = "Rs. in Thousand"
            ElseIf CurrencyType = 3 Then
                CType(report.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtcurr"), TextObject).Text = "Rs. in Lakhs"
            End If
            ' The DataTable becomes the source of the report's first database table. blnData is
            ' set True only after binding succeeds.
            report.m_Report.Database.Tables(0).SetDataSource(dtData)
            blnData = True
            Return report.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Borrower", g_modName, True)
        End Try

    End Function

End Class
