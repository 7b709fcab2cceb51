' Builds a Crystal Reports document for loan accounts that are in NPA status, showing the interest
' on up to three overdue instalments after the last paid one. One SQL query returns, for each
' account, the next three due instalments, an NPA start date taken from the fourth instalment and
' a few extra totals. The loop then replaces the raw interest columns with day-prorated amounts
' and fills totalDays. The edited table becomes the report's data source, and header and footer
' text objects are set from the selection values.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports System.Globalization

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns Nothing with blnData False when the query finds no rows. When the report template
    ''' cannot be loaded it returns Nothing and leaves blnData unchanged. Otherwise it returns the
    ''' populated report and sets blnData to True.
    ''' </summary>
    Public Function getLoanNPAInterestReceivableForArian(ByRef blnData As Boolean, ByVal pCurrencyCode As String, ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objReport As New clsCallReport
        Dim dtbl As DataTable
        Dim sqlStr As New StringBuilder
        Dim sqlStrRestrict As New StringBuilder
        Dim sqlStrSelection As New StringBuilder
        Dim countDays_FirstRange As Integer = 0
        Dim countDays_SecondRange As Integer = 0
        Dim countDays_ThirdRange As Integer = 0
        Dim workingDayFirst As Decimal = 0
        Dim workingDaySecond As Decimal = 0
        Dim workingDayThird As Decimal = 0
        Dim tempWorkingDay As Decimal = 0
        Dim actualWorkingDays As Integer = 0
        Try
            ' Only non-head-office branches are restricted, so a head-office run covers every
            ' branch.
            If mBranchCode <> HOBRANCHCODE Then
                sqlStrRestrict.Append(" and a.branchcode =" & mBranchCode)
            End If

            ' Appending "" turns a Nothing argument into an empty string before Trim. An empty
            ' value or "ALL" adds no currency filter.
            pCurrencyCode = (pCurrencyCode & "").Trim
            If pCurrencyCode = "" Or pCurrencyCode.ToUpper = "ALL" Then
            Else
                sqlStrRestrict.Append(" and a.CurrencyCode='" & pCurrencyCode.ToUpper.Replace("'", "''") & "'")
            End If
            ' The account range is inclusive at both ends, as SQL BETWEEN is.
            sqlStrRestrict.Append(" And a.acno between " & dblStAcNo & " and " & dblEnAcNo)

            ' Loads report template 13468. A failed load exits before blnData is assigned.
            If objReport.GetReport(13468, EnumClass.RptFileTypeEnum.Loan, True) = False Then Return Nothing

            sqlStrSelection.Append("Loan NPA Interest Report For A/c No From : " & dblStAcNo & " To " & dblEnAcNo)
            sqlStrSelection.Append(", As on Date : " & mWorkingDate.ToString("dd-MMM-yyyy", New CultureInfo("EN-US")))

            ' The inner query joins instalments PaidInstalment+1 to +4 that fall on or before the
            ' working date. l2 to l4 join on l1.acno, so they stay null when l1 is null. npadate
            ' is the day after the fourth instalment. otherinterst sums interest on instalments
            ' beyond the third unpaid one. NPARevDate is the latest matching voucher-301
            ' transaction on or after npadate, or else the latest at any date. It is matched by
            ' the account number in characters 48 to 60 of particulars. totalDays is a placeholder
            ' of 0 that the loop fills in.
            sqlStr.Append(" select br.name as branchname,at.alphacode,ab.branchcode,ab.actype,ab.Acno,ab.Name,ab.CurrencyCode,ab.revinterestind7,ab.npadate,ab.interest1,ab.interest2,ab.interest3,ab.InstDuefirstDate,ab.InstDueSecondDate,ab.InstDueThirdDate,0 totalDays , " & _
                " (select " & GetIsNullForSQL() & "(SUM(" & GetIsNullForSQL() & "(interest,0)),0) from LoanRepaymentsSchedule where Acno=ab.Acno " & _
                " and SerialNo>" & GetIsNullForSQL() & "(ab.PaidInstalment,0)+3 and InstalmentDate<='" & GetDateStringForSQL(mWorkingDate, False) & "') as otherinterst,interestind7,datediff(d,ab.npadate,'" & GetDateStringForSQL(mWorkingDate, False) & "') npaTotalDays,  " & _
                "" & GetIsNullForSQL() & "((select top 1 trndate from monthlytrnview where vouchertakenfrom = 301 and len(particulars)>=60 and convert(numeric(15),substring(particulars,48,13) ) = ab.acno and actype = 1 and branchcode = ab.branchcode and authorised = 1 and crdr <=3 and status = 0 and type <26 and trndate >= ab.npadate order by trndate desc),(Select top 1 trndate from monthlytrnview where vouchertakenfrom = 301 and len(particulars)>=60 and convert(numeric(15),substring(particulars,48,13) ) = ab.acno  and actype = 1 and branchcode = ab.branchcode and authorised = 1 and crdr <=3 and status = 0 and type <26 order by trndate desc)) as NPARevDate  " & _
                " from  (select ld.PaidInstalment,a.branchcode,a.acno,a.name,a.actype,a.currencycode,am.revinterestind7," & GetIsNullForSQL() & "(l1.interest,0) as interest1," & _
                "" & GetIsNullForSQL() & "(l2.interest,0) as interest2," & _
                "" & GetIsNullForSQL() & "(l3.interest,0) as interest3  " & _
                ",dateadd(day,1,l4.InstalmentDate) npadate,l1.InstalmentDate InstDuefirstDate,l2.InstalmentDate InstDueSecondDate,l3.InstalmentDate InstDueThirdDate" & _
                ",am.interestind7 " & _
                " from accountmaster am, accounts a " & _
                " inner Join loandetails ld on a.acno=ld.acno  left outer join LoanRepaymentsSchedule l1 on a.Acno=l1.acno " & _
                " and l1.SerialNo=" & GetIsNullForSQL() & "(ld.PaidInstalment,0)+1 and l1.InstalmentDate<='" & GetDateStringForSQL(mWorkingDate, False) & "' " & _
                " left outer join LoanRepaymentsSchedule l2 on l2.Acno=l1.acno " & _
                " and l2.SerialNo=" & GetIsNullForSQL() & "(ld.PaidInstalment,0)+2 and l2.InstalmentDate<='" & GetDateStringForSQL(mWorkingDate, False) & "' " & _
                " left outer join LoanRepaymentsSchedule l3 on l3.Acno=l1.acno " & _
                 " and l3.SerialNo=" & GetIsNullForSQL() & "(ld.PaidInstalment,0)+3 and l3.InstalmentDate<='" & GetDateStringForSQL(mWorkingDate, False) & "' " & _
                " left outer join LoanRepaymentsSchedule l4 on l4.Acno=l1.acno " & _
                 " and l4.SerialNo=" & GetIsNullForSQL() & "(ld.PaidInstalment,0)+4 and l4.InstalmentDate<='" & GetDateStringForSQL(mWorkingDate, False) & "' " & _
                " where a.acno=am.acno and (a.Status is null or a.Status<>9) and (a.Authorised is null or a.Authorised=0) " & _
                sqlStrRestrict.ToString() & " and am.npacode>=(select code from inpaparameter " & _
                " where StartRangeInstallment is not null and EndRangeInstallment is not null " & _
                " and 91 between StartRangeInstallment and EndRangeInstallment)  ) ab, accounttype at, BranchMaster br " & _
                " where ab.Actype=at.Code and ab.CurrencyCode=at.CurrencyCode and ab.BranchCode=br.code  order by ab.acno ")

            dtbl = New DataTable
            AddToLog("getLoanNPAInterestReceivableForArian", sqlStr.ToString())
            dtbl = OpenDataTable(sqlStr.ToString, "", True)
            ' An empty result is reported through blnData rather than by returning an empty
            ' report.
            If dtbl.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            For Each dr As DataRow In dtbl.Rows
                dr.BeginEdit()
                ' Per-row accumulators are reset so that a row which exits early writes zeros, not
                ' values left over from the previous row.
                countDays_FirstRange = 0
                countDays_SecondRange = 0
                countDays_ThirdRange = 0
                actualWorkingDays = 0
                workingDayFirst = 0
                workingDaySecond = 0
                workingDayThird = 0
                tempWorkingDay = 0
                ' With no first overdue instalment, all three interest columns and totalDays are
                ' written as 0.
                If IsDBNull(dr!InstDuefirstDate) Then
                    GoTo Continue_Loop
                End If
                ' Days are counted as the distance from day 21 plus one. For example, an
                ' instalment on the 5th gives |5-21|+1 = 17, one on the 25th gives 5, and one on
                ' the 21st gives 1.
                countDays_FirstRange = Math.Abs(DatePart(DateInterval.Day, CDate(dr!InstDuefirstDate)) - 21) + 1
                actualWorkingDays += countDays_FirstRange
                ' Prorates on a fixed 30-day month, and CInt rounds to a whole number. For
                ' example, 3000/30*17 = 1700.
                workingDayFirst = CInt((dr!interest1 / 30) * countDays_FirstRange)
                If IsDBNull(dr!InstDueSecondDate) Then
                    GoTo Continue_Loop
                End If
                countDays_SecondRange = Math.Abs(DatePart(DateInterval.Day, CDate(dr!InstDueSecondDate)) - 21) + 1
                actualWorkingDays += countDays_SecondRange
                ' Code added for 29,30,31 th day calculation
                tempWorkingDay = CInt((dr!interest1 / 30) * (30 - countDays_FirstRange))
                ' The unused part of the first month (30 - 17 = 13 days) is added, so totalDays
                ' becomes 17+17+13 = 47 when both instalments fall on the 5th.
                actualWorkingDays += (30 - countDays_FirstRange)
                workingDaySecond = CInt((dr!interest2 / 30) * countDays_SecondRange)
                ' The second figure carries the leftover of the first. With interest1 = interest2
                ' = 3000, it is 1700 + 1300 = 3000.
                workingDaySecond = workingDaySecond + tempWorkingDay
                If IsDBNull(dr!InstDueThirdDate) Then
                    GoTo Continue_Loop
                End If
                countDays_ThirdRange = Math.Abs(DatePart(DateInterval.Day, CDate(dr!InstDueThirdDate)) - 21) + 1
                actualWorkingDays += countDays_ThirdRange
                ' Code added for 29,30,31 th day calculation
                tempWorkingDay = CInt((dr!interest2 / 30) * (30 - countDays_SecondRange))
                ' As for the second instalment, the leftover days of the second month are added to
                ' the day total before the third month's days are prorated.
                actualWorkingDays += (30 - countDays_SecondRange)
                workingDayThird = CInt((dr!interest3 / 30) * countDays_ThirdRange)
                workingDayThird = workingDayThird + tempWorkingDay
' Every path reaches this label, so the interest columns are always overwritten with prorated
' values. Ranges skipped by GoTo keep their reset value of 0.
Continue_Loop:
                dr!interest1 = workingDayFirst
                dr!interest2 = workingDaySecond
                dr!interest3 = workingDayThird
                dr!totalDays = actualWorkingDays
                dr.EndEdit()
            Next
            ' The edited DataTable is bound to the report's first table, so rows are passed in as
            ' they stand after the loop.
            objReport.m_Report.Database.Tables(0).SetDataSource(dtbl)
            ' Errors while setting text objects are ignored, for example when the template lacks
            ' one of the named objects. The report is still returned.
            Try
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = sqlStrSelection.ToString()
                ' The footer shows the machine's current date and time, not mWorkingDate.
                CType(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch objex As Exception

            End Try
            blnData = True
            Return objReport.m_Report
        Catch ex As Exception
            ' The builders are emptied before the error is rethrown in the form returned by
            ' LANVOVEXError.
            If sqlStr IsNot Nothing Then
                sqlStr.Length = 0
                sqlStr = Nothing
            End If
            If sqlStrRestrict IsNot Nothing Then
                sqlStrRestrict.Length = 0
                sqlStrRestrict = Nothing
            End If
            If sqlStrSelection IsNot Nothing Then
                sqlStrSelection.Length = 0
                sqlStrSelection = Nothing
            End If
            Throw LANVOVEXError(ex, "getLoanNPAInterestReceivableForArian", g_modName, True)
        Finally
        End Try
    End Function

End Class
