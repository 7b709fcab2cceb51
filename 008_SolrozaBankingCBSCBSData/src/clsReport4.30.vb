' Builds Crystal Reports documents for an interest provision report on CPCS bills and a yearwise
' budget report, and supplies two lookups: all zones, and the branches of one zone. Both report
' methods follow the same path. They load a fixed report definition through clsCallReport, then
' compose one SQL string (the interest query has an Oracle and a non-Oracle form). They log it
' with AddToLog, fill a DataTable through OpenDataTable, and bind that table to the report's first
' database table. Finally they write three page-header text objects. The ByRef blnData flag tells
' the caller whether rows were found, and every failure is rethrown through LANVOVEXError.
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class clsReport4
    Inherits clsCommon


    ''' <summary>
    ''' Computes, per authorised open bill, the interest accrued from its payment date up to
    ''' mworkingdate. The formula is PurchaseAmount × slab rate × days / 36500, rounded to whole
    ''' units. For example, 100000 at rate 12 for 30 days gives 36000000 / 36500 = 986.30, which
    ''' rounds to 986. Only bills with Status 1 and Authorised 1 are included. Their payment date
    ''' must fall between FromDate and ToDate, and their CPCS account number between FromACNo and
    ''' ToACNo, both ends inclusive.
    ''' </summary>
    Public Function GetCPCSIntProvision(ByRef blnData As Boolean, ByVal FromDate As Date, ByVal ToDate As Date, ByVal FromACNo As Double, ByVal ToACNo As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Int32) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strsql As String = Nothing
        Dim dtData As New DataTable
        Dim m_Report As clsCallReport
        m_Report = New clsCallReport
        Try

            ' Report 9154 must load before any query is built, because the data source and header
            ' objects are set on m_Report.m_Report afterwards. If it fails to load, nothing is
            ' queried.
            If m_Report.GetReport(9154, EnumClass.RptFileTypeEnum.STAND, True) = True Then
                ' The two branches compute identical columns and filters and differ only in date
                ' arithmetic. Oracle subtracts one to_date value from another. The other form uses
                ' datediff(d, paymentdate, workingdate) with dates formatted by SQLDATEFORMAT.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' Derived table R turns the five day/rate column pairs of cpcsparameters into
                    ' five rows per account type and currency. The slabs are 0..days1 at Rate1,
                    ' days1+1..days2 at Rate2, and so on up to days5 at Rate5. For example, with
                    ' days1 = 30 and days2 = 60, a bill paid 45 days ago matches only the second
                    ' slab and takes Rate2. A bill whose day count is above days5, or negative,
                    ' matches no slab and is left out.
                    strsql = " SELECT CPCSB.AutoNo, CPCSB.BranchCode,CPCSB.CPCSAcNo,CPCSB.BillNo, CPCSB.BillAmount, CPCSB.BillDate, CPCSB.ChequeNo, CPCSB.ChequeDate, CPCSB.NoOfDays,  " & _
                        " CPCSB.MarginPer, CPCSB.MarginAmount, CPCSB.PurchaseAmount, CPCSB.DueDate, CPCSB.PaymentDate, CPCSB.PaymentScrollID,  " & _
                        " AC.CustomerNumber, Cust.Name, Cust.ResAddress1, Cust.ResAddress2, Cust.ResAddress3, Cust.ResCity, Cust.ResPin, Cust.ResPhone1, " & _
                        " Cust.OfficeAddress1, Cust.OfficeAddress2, Cust.OfficeAddress3, Cust.OffCity, Cust.OffPin, Cust.OffPhone1, " & _
                        " (to_date('" & GetDateStringForSQL(mworkingdate, False) & "') - to_Date(CPCSB.paymentdate)) as IntDays, " & _
                        " R.Rate as IntRate, " & _
                        " ROUND((CPCSB.PurchaseAmount * R.Rate * (to_Date('" & GetDateStringForSQL(mworkingdate, False) & "')-CPCSB.paymentdate)) / 36500,0) as IntAmount, CPCSB.PurchaseAmount AS PA, CPCSB.ReceiveDate, CPCSB.ReceiveDailyAuto, CPCSB.ReceiveScrollID, CPCSB.ReceiveScrollID,CPCSB.SupplierCode as Supplier  " & _
                         " FROM Accounts AC ,Customer Cust ,CPCSBills CPCSB , (select actype,currencycode,0 as Stdays , days1 as Days,Rate1 as Rate from cpcsparameters union all " & _
                         "select actype,currencycode,days1 + 1 as Stdays ,days2 as Days,Rate2 as Rate from cpcsparameters union all select actype,currencycode,days2 + 1 as Stdays ,days3 as Days,Rate3 as Rate from cpcsparameters union all " & _
                         "select actype,currencycode,days3 + 1 as Stdays ,days4 as Days,Rate4 as Rate from cpcsparameters union all " & _
                         "select actype,currencycode,days4 + 1 as Stdays ,days5 as Days,Rate5 as Rate from cpcsparameters ) R " & _
                         " WHERE(AC.CustomerNumber = Cust.Code And AC.Acno = CPCSB.CPCSAcNo And CPCSB.Status = 1 And CPCSB.Authorised = 1) and ac.actype = r.actype and UPPER(ac.currencycode) = UPPER(r.currencycode) and (to_Date('" & GetDateStringForSQL(mworkingdate, False) & "') - paymentdate) between r.stdays and r.days and CPCSB.PaymentDate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' " & _
                         " and CPCSB.CPCSAcNo between " & FromACNo & " and " & ToACNo & ""
                Else
                    ' The account currency is matched to the parameter currency case-insensitively
                    ' through UPPER on both sides. The account type must match exactly. IntDays
                    ' and IntAmount use the same day count that selects the slab, so the rate
                    ' shown always belongs to the range containing IntDays.
                    strsql = " SELECT CPCSB.AutoNo, CPCSB.BranchCode,CPCSB.CPCSAcNo,CPCSB.BillNo, CPCSB.BillAmount, CPCSB.BillDate, CPCSB.ChequeNo, CPCSB.ChequeDate, CPCSB.NoOfDays,  " & _
                        " CPCSB.MarginPer, CPCSB.MarginAmount, CPCSB.PurchaseAmount, CPCSB.DueDate, CPCSB.PaymentDate, CPCSB.PaymentScrollID,  " & _
                        " AC.CustomerNumber, Cust.Name, Cust.ResAddress1, Cust.ResAddress2, Cust.ResAddress3, Cust.ResCity, Cust.ResPin, Cust.ResPhone1, " & _
                        " Cust.OfficeAddress1, Cust.OfficeAddress2, Cust.OfficeAddress3, Cust.OffCity, Cust.OffPin, Cust.OffPhone1, " & _
                        " datediff(d,CPCSB.paymentdate,'" & mworkingdate.ToString(SQLDATEFORMAT(False)) & "') as IntDays, " & _
                        " R.Rate as IntRate, " & _
                        " ROUND((CPCSB.PurchaseAmount * R.Rate * datediff(d,CPCSB.paymentdate,'" & mworkingdate.ToString(SQLDATEFORMAT(False)) & "')) / 36500,0) as IntAmount, CPCSB.PurchaseAmount AS PA, CPCSB.ReceiveDate, CPCSB.ReceiveDailyAuto, CPCSB.ReceiveScrollID, CPCSB.ReceiveScrollID,CPCSB.SupplierCode as Supplier  " & _
                         " FROM Accounts AS AC ,Customer AS Cust ,CPCSBills AS CPCSB , (select actype,currencycode,0 as Stdays , days1 as Days,Rate1 as Rate from cpcsparameters union all " & _
                         "select actype,currencycode,days1 + 1 as Stdays ,days2 as Days,Rate2 as Rate from cpcsparameters union all select actype,currencycode,days2 + 1 as Stdays ,days3 as Days,Rate3 as Rate from cpcsparameters union all " & _
                         "select actype,currencycode,days3 + 1 as Stdays ,days4 as Days,Rate4 as Rate from cpcsparameters union all " & _
                         "select actype,currencycode,days4 + 1 as Stdays ,days5 as Days,Rate5 as Rate from cpcsparameters ) as R " & _
                         " WHERE(AC.CustomerNumber = Cust.Code And AC.Acno = CPCSB.CPCSAcNo And CPCSB.Status = 1 And CPCSB.Authorised = 1) and ac.actype = r.actype and UPPER(ac.currencycode) = UPPER(r.currencycode) and " & _
                         " datediff(d,paymentdate,'" & mworkingdate.ToString(SQLDATEFORMAT(False)) & "') between r.stdays and r.days and CPCSB.PaymentDate between '" & FromDate.ToString(SQLDATEFORMAT(False)) & "' and '" & ToDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                         " and CPCSB.CPCSAcNo between " & FromACNo & " and " & ToACNo & ""

                End If
            Else
                Throw New ApplicationException("Report 9154 could not be loaded.")
            End If

            ' The SQL is logged before it runs, so the exact statement is on record even when
            ' OpenDataTable throws.
            AddToLog("GetCPCSIntProvision", strsql)
            dtData = OpenDataTable(strsql, "", True)
            ' On an empty result the method returns Nothing with blnData False and never touches
            ' the report. Callers must check blnData before using the return value.
            If dtData.Rows.Count = 0 Then blnData = False : Return Nothing

            ' The whole result is bound to table index 0, so the report's field definitions must
            ' match the column names selected above.
            m_Report.m_Report.Database.Tables(0).SetDataSource(dtData)

            ' Header text objects are found by name in the first section of PageHeaderArea1. A
            ' renamed or missing object makes this step fail, and the catch below rethrows it.
            ' Dates use dd/MM/yyyy with usCulture, so the separators do not follow the machine's
            ' culture.
            DirectCast(m_Report.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("Text14"), TextObject).Text = "Inerest Provision (Receivable) on CPCS Bills From date " & FromDate.ToString("dd/MM/yyyy", usCulture) & "  To " & ToDate.ToString("dd/MM/yyyy", usCulture) & " From CPCS A/C No." & (FromACNo) & " To " & (ToACNo) & " As on " & mworkingdate.ToString("dd/MM/yyyy", usCulture)
            DirectCast(m_Report.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text13"), TextObject).Text = gStrRepHeader
            DirectCast(m_Report.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text16"), TextObject).Text = userid & " / " & terminalid

            ' blnData becomes True only after the data source and all headers have been set, so a
            ' True flag always comes with a fully prepared report.
            blnData = True
            Return m_Report.m_Report
        Catch ex As Exception
            ' Any failure, including a bad query or a missing report object, is rethrown through
            ' LANVOVEXError with the method and module names.
            Throw LANVOVEXError(ex, "GetCPCSIntProvision", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists each account's budget for CurrentYear, with branch, region, zone, GL group and monthly
    ''' breakdown details, next to that account's allocated amount for the previous financial year.
    ''' Branches run from FromBranch to ToBranch inclusive, and the zone must equal Zone.
    ''' </summary>
    Public Function GetBudgetYearwise(ByRef blnData As Boolean, ByVal Zone As Int32, ByVal Zonename As String, ByVal FromBranch As Int32, ByVal ToBranch As Int32, ByVal FromBRName As String, ByVal ToBRName As String, ByVal CurrentYear As Int32, ByVal mworkingdate As Date, ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Int32) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strsql As String = Nothing
        Dim dtData As New DataTable
        Dim m_Report As clsCallReport
        m_Report = New clsCallReport
        Dim oldfinanicalyear As Int32

        Try

            If m_Report.GetReport(9156, EnumClass.RptFileTypeEnum.STAND, True) = True Then
                ' The previous year is taken as CurrentYear minus one. For CurrentYear N, subquery
                ' b reads FinancialYear N−1.
                oldfinanicalyear = CurrentYear - 1
                ' Subquery a starts from BudgetYearWise with outer joins. However, the Zones.Code
                ' condition in its WHERE removes rows whose branch does not resolve through
                ' Regions to that zone. BudgetData is joined on branch, year and account only, so
                ' an account yields one row per BudgetData row. The final join to b on branch and
                ' account is inner, so accounts with no previous-year budget row are dropped.
                strsql = "select a.*,b.allocatedamt as OldAllocatedamt from " & _
                         " (SELECT     BD.MonthNo, BD.Percentage, BD.ABSAmount, BD.Formula, BD.BudgetAmount, Budget.Particulars, Budget.Balance, Budget.Freq, " & _
                         " BYearwiese.AllocatedAmt, BYearwiese.ActualAmount, BYearwiese.AmtForNextMonth, BYearwiese.TotalAmount, BYearwiese.EntryOpr, " & _
                         " BYearwiese.EntryNode, BYearwiese.EntryTime, BYearwiese.Status, BYearwiese.CorrOpr, BYearwiese.CorrNode, AC.Name AS ACName, " & _
                         " BSGM.Descr AS GroupDesc, BYearwiese.BranchCode, BYearwiese.FinancialYear, BYearwiese.AcNo, BM.Name AS BranchName, BM.Address1, " & _
                         " BM.Address2, BM.Address3, BM.City, BM.State, BM.Pin, Regions.Code AS RegionAuto, Regions.Name AS RegionName, Zones.Code AS ZoneCode, " & _
                         " Zones.Name AS ZoneName, GLPL.SubGroupAuto, BSGM.Code AS GroupCode, BSSGM.Descr AS SubGroupDesc " & _
                         " FROM         BudgetYearWise BYearwiese LEFT OUTER JOIN " & _
                         " BranchMaster BM INNER JOIN " & _
                         " Regions ON BM.RegionCode = Regions.Code INNER JOIN " & _
                         " Zones ON Regions.Zone = Zones.Code ON BYearwiese.BranchCode = BM.Code LEFT OUTER JOIN " & _
                         " GLPL INNER JOIN " & _
                         " Accounts AC ON GLPL.BranchCode = AC.BranchCode AND GLPL.Acno = AC.Acno INNER JOIN " & _
                         " BalanceSheetSubGroupMst BSSGM INNER JOIN " & _
                         " BalanceSheetGroupMst BSGM ON BSSGM.GroupID = BSGM.Code ON GLPL.SubGroupAuto = BSSGM.Auto ON " & _
                         " BYearwiese.AcNo = GLPL.Acno LEFT OUTER JOIN " & _
                         " Budget ON BYearwiese.AcNo = Budget.AcNo AND BYearwiese.BranchCode = Budget.BranchCode AND " & _
                         " BYearwiese.FinancialYear = Budget.FinancialYear LEFT OUTER JOIN " & _
                         " BudgetData BD ON BYearwiese.BranchCode = BD.BranchCode AND BYearwiese.FinancialYear = BD.FinancialYear AND " & _
                         " BYearwiese.AcNo = BD.AcNo " & _
                         " WHERE     (BYearwiese.FinancialYear = " & CurrentYear & ") and BYearwiese.BranchCode between " & FromBranch & " and " & ToBranch & " and Zones.Code=" & Zone & ")a, " & _
                         " (select branchcode,financialyear,acno,allocatedamt from budgetyearwise where financialyear=" & oldfinanicalyear & " and BranchCode between " & FromBranch & " and " & ToBranch & ")b " & _
                         " where  a.branchcode = b.branchcode And a.acno = b.acno"
            Else
                ' As in the interest report, a report definition that fails to load stops the
                ' method before the query.
                Throw New ApplicationException("Report 9156 could not be loaded.")
            End If

            AddToLog("GetBudgetYearwise", strsql)
            dtData = OpenDataTable(strsql, "", True)
            ' An empty result, which includes accounts lacking a previous-year row, sets blnData
            ' False and returns Nothing.
            If dtData.Rows.Count = 0 Then blnData = False : Return Nothing

            m_Report.m_Report.Database.Tables(0).SetDataSource(dtData)

            ' The title includes the zone name, the branch range names as passed in, the budget
            ' year and the working date in dd/MM/yyyy.
            DirectCast(m_Report.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("Text14"), TextObject).Text = "Yearwise Budget Report For Zone" & Zonename & " From Branch " & FromBRName & " To " & ToBRName & " For The Year " & CurrentYear & " As on " & mworkingdate.ToString("dd/MM/yyyy", usCulture)
            DirectCast(m_Report.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text13"), TextObject).Text = gStrRepHeader
            ' The header shows the user and terminal in the form "userid / terminalid".
            DirectCast(m_Report.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text16"), TextObject).Text = userid & " / " & terminalid

            blnData = True
            Return m_Report.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBudgetYearwise", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns every zone's code and name in a table named "Zones", ordered by code, for use in
    ''' zone selection.
    ''' </summary>
    Public Function GetZones() As DataTable
        Dim strsql As String
        Try

            ' Ordering by Code keeps the list stable between calls.
            strsql = "select code,Name from Zones order by Code"
            Return OpenDataTable(strsql, "Zones", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOrg", g_modName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns the code and name of every branch whose region belongs to the given zone, following
    ''' BranchMaster to Regions to Zones. The result is in no particular order and is also named
    ''' "Zones". A zone with no regions or branches yields an empty table rather than an error.
    ''' </summary>
    Public Function GetZonewiseBranch(ByVal zone As Integer) As DataTable
        Dim strsql As String
        Try
            ' Only branches with a matching region row appear, because both joins are inner.
            strsql = " select B.code,B.Name from BranchMaster B " & _
                     " inner join Regions R on B.RegionCode=R.Code " & _
                     " inner join Zones Z on Z.code=R.Zone " & _
                     " where Z.code = " & zone & ""
            Return OpenDataTable(strsql, "Zones", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOrg", g_modName, True)
        End Try
    End Function

End Class
