' Builds two head-office reports by composing SQL Server queries and reading them through
' OpenDataTable. The customer-number change-history report loads its rows, then fills a Crystal
' Reports document obtained from clsCallReport and sets its page-header text. The NPA summary
' first materialises three branch totals into a session temp table with ExecuteQuery, then reads
' them back as a six-row description/amount table. Both methods rethrow any failure through
' LANVOVEXError, tagged with the method name and g_modName.
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Returns Nothing with blndata False when no history rows match; otherwise returns the loaded
    ''' report with blndata True.
    ''' </summary>
    Public Function GetCustNoChangeHistoryReport(ByRef blndata As Boolean, ByVal sTitle As String, _
                                             ByVal FDate As Date, ByVal TDate As Date, _
                                             ByVal FCustNo As Double, ByVal TCustNo As Double, ByVal mWorkingDate As Object, _
                                             ByVal mBranchCode As Integer, ByVal pblBankName As String, _
                                             ByVal pblBranchName As String, ByVal pblCityName As String, _
                                             ByVal userid As String, ByVal terminalid As Integer, _
                                             Optional ByVal toBranchCode As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim sSQL As String
        Dim Data As DataTable
        Dim rptReport As clsCallReport = New clsCallReport

        Try

            ' ExistingAcNo lists the customer's accounts as "acno-name" joined by commas, leaving
            ' out any account whose number heads an "acno-name" entry of an AcNoList of that
            ' customer's change history. STUFF removes the leading comma, so two accounts give e.g.
            ' "101-Ravi,102-Ravi".
            sSQL = "select cu.branchcode,c.CustNo ExistingCustno,c.MappedCustNo,cu.name,u.AlphaCode as OprAlpha," & _
         "c.AcNoList MappedAcNo,c.CorrDate,c.CorrTime, " & _
         " (select stuff((select ',' + cast(a.acno as varchar) + '-' + a.Name from Accounts a " & _
         " where a.customernumber=cu.code and a.acno not in " & _
         " (Select a1.acno from Accounts a1, custnochangehistory c1  " & _
         " where a1.CustomerNumber=c1.custno and a1.customernumber=a.customernumber " & _
         " and charindex(',' + cast(a1.acno as varchar) + '-', ',' + c1.acnolist)>0 ) for xml " & _
         " path('')),1,1,'') ) ExistingAcNo " & _
         " from CustNoChangeHistory c left outer join users u on c.opr=u.code, customer cu " & _
         " where c.CustNo=cu.Code " & _
         " and cu.code between " & FCustNo & " and " & TCustNo & _
         " and c.CorrDate between '" & GetDateStringForSQL(FDate, False) & "' and '" & GetDateStringForSQL(TDate, False) & "' "

            ' Branch filtering follows these cases: mBranchCode 3 and toBranchCode 3 filter to
            ' branch 3; 2 and 5 give branches 2 to 5; 3 with the default toBranchCode 0 adds no
            ' filter, so all branches are listed, as does HOBRANCHCODE with an equal toBranchCode.
            If mBranchCode <> HOBRANCHCODE Then

                If mBranchCode = toBranchCode Then
                    sSQL = sSQL & " and cu.branchcode=" & mBranchCode
                End If

            End If

            ' This range test also runs when mBranchCode is HOBRANCHCODE, so a head-office caller
            ' with a different positive toBranchCode gets a range starting at the head-office
            ' code.
            If mBranchCode <> toBranchCode Then

                If mBranchCode > 0 AndAlso toBranchCode > 0 Then
                    sSQL = sSQL & " and cu.branchcode between " & mBranchCode & " and " & toBranchCode
                End If

            End If

            sSQL = sSQL & " order by c.CustNo"

            Data = OpenDataTable(sSQL, "GetCustNoChangeHistoryReport", True)

            ' Exit Function returns the default Nothing, and the Finally block still runs.
            If Data.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            Else
                blndata = True
            End If

            ' The data source and header text are set only when GetReport succeeds, but m_Report
            ' is returned and blndata set True either way.
            If rptReport.GetReport(CType(rptFiles.GetCustNoChangeHistoryReport, Integer), RptFileTypeEnum.CrystalReport, True) = True Then
                'Set data source of report
                rptReport.m_Report.Database.Tables(0).SetDataSource(Data)

                With rptReport.m_Report.ReportDefinition.Areas("PageHeaderArea1")
                    ' If any one text object is missing, the error is swallowed and the header
                    ' lines after it stay unset, while the report is still returned.
                    Try
                        CType(.Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
                        CType(.Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = sTitle
                        CType(.Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & "/" & terminalid

                    Catch ex As Exception
                    End Try
                End With
            End If
            blndata = True
            Return rptReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustNoChangeHistoryReport", g_modName, True)
        Finally
            rptReport = Nothing
            If Data IsNot Nothing Then
                Data.Clear()
                Data.Dispose()
                Data = Nothing
            End If
        End Try


    End Function

    ''' <summary>
    ''' Returns NPA amounts and their percentages of outstanding balance for one branch; mTrnDate is
    ''' not used in the queries.
    ''' </summary>
    Public Function GetNPADetails(ByVal mTrnDate As Date, ByVal mBranchCode As Integer) As DataTable

        Dim Data As DataTable
        Dim sSQL As String
        Dim tmpFridaySub As String

        Try

            ' The # prefix makes this a SQL Server local temp table, visible only to the session
            ' that creates it; the time suffix varies the name between calls.
            tmpFridaySub = "#tmpFridaySub" & Now.ToString("HHmmssDD")

            ' Three single-row subqueries are cross-joined, giving exactly one row; all three skip
            ' accounts with status 9 and security types 2 and 6. Individuals are NPA accounts
            ' whose loan type is not 2, societies are NPA accounts of loan type 2, and
            ' TotalOutstanding covers accounts of every NPA code. For example, 50000 individual
            ' NPA against 1000000 outstanding gives PercToOutStand 5.00.
            sSQL = "select NPAIndividuals,round(((NPAIndividuals * 100)/TotalOutstanding),2) as PercToOutStand," & _
                    "NPASociety,round(((NPASociety * 100)/TotalOutstanding),2) as PercToOutStandSociety,TotalOutstanding " & _
                    " into " & tmpFridaySub & _
                    " from  " & _
                    " (select abs(sum(clearbalance))  as NPAIndividuals from accounts a,accountmaster am,accounttype t " & _
                    "where a.acno=am.acno " & _
                    " and a.actype = t.code" & _
                    " and a.currencycode =t.currencycode " & _
                    " and a.status <> 9" & _
                    " and am.npacode >1 " & _
                    "  and isnull(t.loantype,0) <> 2  " & _
                    " and t.securitytype  not in(2,6)  " & _
                    "and a.branchcode = " & mBranchCode & ") a, " & _
                    " (select abs(sum(clearbalance))  as NPASociety from accounts a,accountmaster am,accounttype t " & _
                    "where a.acno=am.acno " & _
                    " and a.actype = t.code" & _
                    " and a.currencycode =t.currencycode " & _
                    " and a.status <> 9" & _
                    " and am.npacode >1 " & _
                    "  and isnull(t.loantype,0) = 2  " & _
                    " and t.securitytype  not in(2,6)  " & _
                    "and a.branchcode = " & mBranchCode & ") b, " & _
                    " (select abs(sum(clearbalance)) as TotalOutstanding from accounts a,accountmaster am,accounttype t " & _
                    "where a.acno=am.acno " & _
                    " and a.actype = t.code" & _
                    " and a.currencycode =t.currencycode " & _
                    " and a.status <> 9" & _
                    "   and t.securitytype  not in(2,6)  " & _
                    "and a.branchcode = " & mBranchCode & ") c "

            ' SELECT INTO must complete here, before the next query reads the table.
            ExecuteQuery(sSQL, False, 180)


            ' Each branch of the UNION ALL reads the one temp row, so the result has six rows in
            ' this order. The last two add the parts, e.g. 5.00 and 1.25 percent give 6.25.
            sSQL = "select 'NPA Individuals' as Descr,npaindividuals as NPAAmt from " & tmpFridaySub & "  union all" & _
                   " select 'Percentage to Outstanding(excluding Gold loan and Deposit Loan)' as Descr,PercToOutStand as NPAAmt  from " & tmpFridaySub & _
                   "  union all" & _
                   " select 'Societies' as Descr,NPASociety as NPAAmt  from " & tmpFridaySub & _
                   "  union all" & _
                   " select 'Percentage to Outstanding' as Descr,PercToOutstandSociety as NPAAmt  from " & tmpFridaySub & _
                   "  union all" & _
                   " select 'Total NPA' as Descr,npaindividuals + NPASociety  as NPAAmt   from " & tmpFridaySub & _
                   "  union all" & _
                   " select 'Percentage to outstanding' as Descr,PercToOutStand + PercToOutstandSociety as NPAAmt  from " & tmpFridaySub

            Data = OpenDataTable(sSQL, "", True)

            Return Data

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPADetails", g_modName, True)
        End Try

    End Function

End Class
