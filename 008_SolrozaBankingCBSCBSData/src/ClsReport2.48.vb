' Builds a Crystal Reports document that lists advance and loan accounts grouped by account type
' and interest rate, and holds a private helper that reads limit, drawing power and rate changes
' for one account from ChangeHistory. The report method loads a template through clsCallReport,
' builds two SQL queries with the same filters, runs them through the inherited OpenDataTable, and
' binds the results to the main report and a summary subreport. The helper is separate and picks
' its SQL dialect from the inherited DBType. The two methods do not call each other.
#Region "Imports"
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region

''' <summary>
''' Data Layer Class for ClsReport : Common class to genearte all reports,
''' It will call respective handlers to process the various transactions like party,advaceloan,deposit,other etc reports      
''' </summary>
''' <remarks></remarks>
Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Returns the filled report only after the template loads and the detail query finds rows. In
    ''' those cases blnData is set True. Every other path returns Nothing with blnData False. Any
    ''' exception is wrapped by LANVOVEXError and thrown again.
    ''' </summary>
    Public Function GetRateWiseAdvanceandLoan(ByRef blnData As Boolean, _
                                                ByVal pFAcType As Integer, _
                                                ByVal PTAcType As Integer, _
                                                ByVal mworkingdate As Date, _
                                                 ByVal mbranchcode As Short, _
                                                  ByVal userid As String, _
                                                ByVal terminalid As Integer, _
                                                Optional ByVal pAsOnDate As Object = Nothing, _
                                                Optional ByVal pOption As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mdt As DataTable
        Dim mdtSummary As DataTable
        Dim mAsOnDate As Date
        Dim oCallReport As clsCallReport = Nothing

        Dim mSB As New Text.StringBuilder
        Dim mSBSummary As New Text.StringBuilder

        oCallReport = New clsCallReport
        Try

            ' When GetReport returns False, no query runs.
            If oCallReport.GetReport(9175, RptFileTypeEnum.Crpt, True) Then

                ' pAsOnDate is typed Object so callers can leave it out. If it is missing or not a
                ' date, the working date is used. For example, Nothing with a working date of
                ' 31-Mar filters interest rates on 31-Mar.
                If IsDate(pAsOnDate) = False Then
                    mAsOnDate = mworkingdate
                Else
                    mAsOnDate = pAsOnDate
                End If

                ' The outer query gives, for each type, name and rate, the summed clear balance
                ' and the account count. It joins derived table l, which holds the summed
                ' LimitAccount amounts for each type and rate. pOption is embedded as a constant
                ' column so the report can read it.
                mSB.Append("  select  a.actype ,at.AccountName, i.rate1, l.AdvanceAmount, Sum(am.ClearBalance) as OutBal,COUNT(a.acno) as TotAc  ")
                mSB.Append(" ," & pOption & " as pOption ")
                mSB.Append("  from IntRateMaster i,AccountMaster am,Accounts a ,AccountType at  ,   ")
                ' The filters in l repeat the outer filters, so the join on rate and type matches
                ' the same set of accounts.
                mSB.Append("  ( select a.actype,at.AccountName,i.rate1, Sum(l.Amount) as AdvanceAmount ")
                mSB.Append("  from IntRateMaster i,AccountMaster am,Accounts a,AccountType at   ,LimitAccount l ")
                mSB.Append("  where l.acno = am.acno ")
                mSB.Append("  and l.BranchCode  = am.BranchCOde  and   ")
                ' The branch filter is added only for non-head-office branches, so head office
                ' sees all branches. The trailing "and" keeps the clause valid because the next
                ' append begins with a condition.
                If mbranchcode <> HOBRANCHCODE Then
                    mSB.Append(" a.BranchCode = " & mbranchcode & " and ")

                End If
                mSB.Append("  a.acno = am.acno and i.acno = a.acno and a.status <> 9   ")
                ' The type range is inclusive: 20 to 25 selects types 20 through 25.
                mSB.Append("  and actype between " & pFAcType & " and " & PTAcType & " and a.BaseType in (4,5)  ")
                mSB.Append("  and a.actype = at.code ")
                ' The rate row whose start and end dates enclose the as-on date is chosen. If an
                ' account has more than one such row, each row joins and adds to the sums.
                mSB.Append("  and i.RateType = 2 and '" & GetDateStringForSQL(mAsOnDate, False) & "' between i.startingdate and i.endingdate ")
                mSB.Append("  Group by a.actype,at.AccountName,i.rate1) l ")
                mSB.Append("  where a.acno = am.acno and i.acno = a.acno and a.status <> 9   ")
                If mbranchcode <> HOBRANCHCODE Then
                    ' Here the filter is prefixed with "and" because the preceding append ends
                    ' with a complete condition.
                    mSB.Append(" and a.BranchCode = " & mbranchcode)

                End If
                mSB.Append("  and a.actype between " & pFAcType & " and " & PTAcType & " and a.BaseType in (4,5) ")
                mSB.Append("  and a.actype = at.code and i.RateType = 2  and '" & GetDateStringForSQL(mAsOnDate, False) & "' between i.startingdate and i.endingdate ")
                mSB.Append("  and l.rate1 = i.rate1  and a.actype = l.acType ")
                mSB.Append("  Group by a.actype,at.AccountName,i.rate1,l.AdvanceAmount ")

                ' The summary repeats the same joins and filters but groups only by rate and
                ' advance sum. Two types merge only when both match. For example, types 20 and 21
                ' at rate 12 with advance sums of 500 and 800 stay as two rows.
                mSBSummary.Append("  select   i.rate1, l.AdvanceAmount, Sum(am.ClearBalance) as OutBal,COUNT(a.acno) as TotAc  ")
                mSBSummary.Append("  from IntRateMaster i,AccountMaster am,Accounts a ,AccountType at  ,   ")
                mSBSummary.Append("  ( select a.actype,at.AccountName,i.rate1, Sum(l.Amount) as AdvanceAmount ")
                mSBSummary.Append("  from IntRateMaster i,AccountMaster am,Accounts a,AccountType at   ,LimitAccount l ")
                mSBSummary.Append("  where l.acno = am.acno ")
                mSBSummary.Append("  and l.BranchCode  = am.BranchCOde  and   ")
                If mbranchcode <> HOBRANCHCODE Then
                    mSBSummary.Append(" a.BranchCode = " & mbranchcode & " and ")

                End If
                mSBSummary.Append("  a.acno = am.acno and i.acno = a.acno and a.status <> 9   ")
                mSBSummary.Append("  and actype between " & pFAcType & " and " & PTAcType & " and a.BaseType in (4,5)  ")
                mSBSummary.Append("  and a.actype = at.code ")
                mSBSummary.Append("  and i.RateType = 2 and '" & GetDateStringForSQL(mAsOnDate, False) & "' between i.startingdate and i.endingdate ")
                mSBSummary.Append("  Group by a.actype,at.AccountName,i.rate1) l ")
                mSBSummary.Append("  where a.acno = am.acno and i.acno = a.acno and a.status <> 9   ")
                If mbranchcode <> HOBRANCHCODE Then
                    mSBSummary.Append(" and a.BranchCode = " & mbranchcode)

                End If
                mSBSummary.Append("  and a.actype between " & pFAcType & " and " & PTAcType & " and a.BaseType in (4,5) ")
                mSBSummary.Append("  and a.actype = at.code and i.RateType = 2 and '" & GetDateStringForSQL(mAsOnDate, False) & "' between i.startingdate and i.endingdate ")
                mSBSummary.Append("  and l.rate1 = i.rate1 and a.actype = l.acType ")
                mSBSummary.Append("  Group by i.rate1,l.AdvanceAmount ")

                ' Only the detail SQL is logged.
                AddToLog("GetRateWiseAdvanceandLoan", mSB.ToString)
                mdt = OpenDataTable(mSB.ToString, "", True)
                ' The summary query runs even when the detail result later turns out to be empty.
                mdtSummary = OpenDataTable(mSBSummary.ToString, "", True)
                ' An empty detail table ends the method, and the summary result is discarded.
                If mdt.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                ' The subreport is bound only when the template contains one named "Summary.rpt".
                If IsNothing(oCallReport.m_Report.Subreports("Summary.rpt")) = False Then
                    oCallReport.m_Report.Subreports("Summary.rpt").Database.Tables(0).SetDataSource(mdtSummary)
                End If

                oCallReport.m_Report.Database.Tables(0).SetDataSource(mdt)

                ' The text objects are looked up by name in the first section of PageHeaderArea1,
                ' so these names must exist in the template. If one is missing, the lookup throws
                ' and ends up in the Catch.
                DirectCast(oCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "  Advance And Loan RateWise Report For Date :" & mAsOnDate & "As on date " & mworkingdate
                DirectCast(oCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                DirectCast(oCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

            Else
                blnData = False
                Return Nothing
            End If

            blnData = True
            Return oCallReport.m_Report
        Catch ex As Exception
            ' Finally releases both builders whether the method returns or throws.
            Throw LANVOVEXError(ex, "GetRateWiseAdvanceandLoan", g_modName, True)
        Finally
            mSB = Nothing
            mSBSummary = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns, for one account and one correction-date range, the ChangeHistory rows with table
    ''' codes 218 or 235 whose descriptions mention the old limit, the old drawing power or a new
    ''' rate. For base types 1 and 6 it returns an empty table with the same columns instead.
    ''' </summary>
    Private Function GetPartyStaChangeHis _
(ByVal pStaDate As Date, _
ByVal pEndDate As Date, _
ByVal pAcno As Double, _
Optional ByVal mShowSecondDate As Boolean = False, _
Optional ByVal mBankNature As Boolean = False, _
Optional ByVal intBaseType As Int16 = 0) As DataTable

        Dim mdt As DataTable = Nothing
        Dim mSQL As String = String.Empty
        Dim mCorrDate As String
        Dim mEffectiveDate As String

        Try

            ' Only when both flags are True are the two dates replaced by the RegionDate matched
            ' on Englishdate in RegionDateMst. The aliases keep the column names the same either
            ' way.
            If mShowSecondDate = True Then
                If mBankNature = True Then
                    mCorrDate = "  (Select RegionDate from RegionDateMst where Englishdate = CorrDate) as CorrDate "
                    mEffectiveDate = "  (Select RegionDate from RegionDateMst where Englishdate = EffectiveDate) as EffectiveDate "
                Else
                    mCorrDate = "  CorrDate  "
                    mEffectiveDate = "  EffectiveDate  "
                End If
            Else
                mCorrDate = "  CorrDate  "
                mEffectiveDate = "  EffectiveDate  "
            End If


            ' Both dialects cut NewDesc to the text before its first colon, so "New Rate:12"
            ' becomes "New Rate". If there is no colon, the SQL Server branch returns an empty
            ' string and Oracle returns null. Oracle compares upper-cased text, while the other
            ' branch matches the mixed-case patterns as given.
            If intBaseType <> 1 And intBaseType <> 6 Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    mSQL = "select Acno ," & mCorrDate & " , substr(NewDesc ,0, instr(NewDesc, ':') - 1) as NewDesc,  OldValue,NewValue, " & mEffectiveDate & "  from ChangeHistory  " & _
                    " where CorrDate between '" & GetDateStringForSQL(pStaDate, False) & "' and  '" & GetDateStringForSQL(pEndDate, False) & "'" & _
                    " and TableCode  in (218,235)  " & _
                    " and acno = " & pAcno & " " & _
                    "  AND (UPPER(OldDesc) LIKE '%OLD LIMIT AMT%' OR UPPER(OldDesc) LIKE '%OLD DRAWINGPOWER%' or UPPER(NewDesc) like '%NEW RATE%'  )" & _
                    " order by acno ,NewDesc ,TableCode"
                Else
                    mSQL = "select Acno ," & mCorrDate & " , SUBSTRING(NewDesc ,0, CHARINDEX(':', NewDesc)) as NewDesc,  OldValue,NewValue, " & mEffectiveDate & "  from ChangeHistory  " & _
                    " where CorrDate between '" & GetDateStringForSQL(pStaDate, False) & "' and  '" & GetDateStringForSQL(pEndDate, False) & "'" & _
                    " and TableCode  in (218,235)  " & _
                    " and acno = " & pAcno & " " & _
                    "  AND (OldDesc LIKE '%Old Limit Amt%' OR OldDesc LIKE '%Old DrawingPower%' or NewDesc like '%New Rate%'  )" & _
                    " order by acno ,NewDesc ,TableCode"
                End If
            Else
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Because 1=2 is never true, no rows come back. The casts fix the column types
                    ' so callers get the same schema as the real query. Oracle needs dual as a
                    ' FROM source.
                    mSQL = "select cast(0 as numeric(15,0)) as Acno,cast('01-jan-2009' as date) as CorrDate ,' ' as NewDesc,'' as OldValue, ' ' as NewValue, cast('01-jan-2009' as date) as EffectiveDate from dual where 1=2"
                Else
                    mSQL = "select cast(0 as numeric(15,0)) as Acno,cast('01-jan-2009' as datetime) as CorrDate ,' ' as NewDesc,'' as OldValue, ' ' as NewValue, cast('01-jan-2009' as datetime) as EffectiveDate where 1=2"
                End If

            End If
            mdt = OpenDataTable(mSQL, "", True)
        Catch ex As Exception
            ' Errors are wrapped with the module name and thrown again, so mdt is returned only
            ' after the query succeeds.
            Throw LANVOVEXError(ex, "GetRTGSBankList", g_modName, True)
        End Try

        Return mdt
    End Function
End Class
