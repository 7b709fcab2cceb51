' Builds Crystal Reports documents for the bank's reporting screens: a list of logged SQL
' statements, two listings of loan accounts, and three code/description lookups for drop-down
' lists. Each report method turns its filter arguments into a SQL string, loads the rows with
' OpenDataTable, and sets the text objects in the template fetched through clsCallReport. It then
' binds the rows as the report's first table. When the query returns no rows, the method sets the
' ByRef blnData flag to False and returns Nothing. Caught exceptions are rethrown through
' LANVOVEXError with a method label and g_modName.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Partial Public Class clsReport4 : Inherits clsCommon

    ''' <summary>
    ''' Each optional filter becomes a SQL fragment that stays empty when its argument keeps its
    ''' default, so leaving arguments out widens the list. morder is written into every row as
    ''' SelGroup and also picks the report's grouping field.
    ''' </summary>
    Public Function GetSqlQueryListData(ByRef blnData As Boolean, ByVal FUserID As Integer, ByVal TUserID As Integer, ByVal pFIPAdd As String, ByVal pTIPAdd As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal StrTitle As String, ByVal morder As Short, ByVal StrSubTitle As String, Optional ByVal mTablename As String = "", Optional ByVal mFDate As Date = #12:00:00 AM#, Optional ByVal mTDate As Date = #12:00:00 AM#) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strsql As String
        Dim Mdt As New DataTable
        Dim mCallReport As New clsCallReport
        Dim mTableNm As String = String.Empty
        Dim mfdt As String = String.Empty
        Dim mIP As String = String.Empty

        Try
            ' The whole argument becomes one quoted literal inside IN, with embedded quotes
            ' doubled, so a name like O'X is sent as 'O''X' and only one table name is matched.
            If mTablename <> "" Then
                mTableNm = " and SQL.tablename in ('" & Replace(mTablename, "'", "''") & "') "
            End If
            ' The date filter is applied only when mFDate differs from the Date default, and
            ' BETWEEN includes both mFDate and mTDate.
            If mFDate <> #12:00:00 AM# Then
                mfdt = " and sql.WorkingDate between '" & GetDateStringForSQL(mFDate, False) & "'  and  '" & GetDateStringForSQL(mTDate, False) & "' "
            End If
            ' pTIPAdd is read only when pFIPAdd is non-empty, and both bounds are compared against
            ' the stored clientip text.
            If pFIPAdd <> "" Then
                mIP = " and sql.clientip between '" & Replace(pFIPAdd, "'", "''") & "' and '" & Replace(pTIPAdd, "'", "''") & "'  "
            End If
            ' The query runs only after the template loads. If GetReport fails, Mdt stays the
            ' empty table created above, so the row check below reports no data and returns
            ' Nothing.
            If mCallReport.GetReport(CReportIndex.SqlQueryList, RptFileTypeEnum.RPT_File, True) Then

                ' The users join supplies AlphaCode for each operator code, and the operator range
                ' includes both ends. A null RowsAffected is reported as 0, and rows come back in
                ' working-date order.
                strsql = " select " & morder & " as SelGroup, u.AlphaCode,Sql.OpratorOne,SQL.Auto,SQL.Query,SQL.ClientIP,SQL.tablename,SQL.WorkingDate,SQL.Entrytime,sql.EntryNode," & _
                        GetIsNullForSQL & "(sql.RowsAffected ,0) as RowsAffected   from sqlquerylog SQL,users u  where  sql.OpratorOne = u.Code and  sql.OpratorOne between " & FUserID & " and " & TUserID & "  " & _
                        mfdt & " " & mIP & "  " & mTableNm & " order by sql.WorkingDate "

                Mdt = OpenDataTable(strsql, "", True)

            End If
            ' The statement is logged before the empty-result check, so it is recorded even when
            ' nothing is printed.
            AddToLog("GetSqlQueryListData", strsql)
            If Mdt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The header objects are looked up by name in section 0 of the named template areas,
            ' so the template must contain each of these objects or the call throws into the Catch
            ' below.
            CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
            CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = StrTitle
            CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "User Id : " & userid & "\" & terminalid
            ' The footer combines the supplied working date with the machine's current time of
            ' day, formatted as HH:mm.
            CType(mCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mworkingdate & " Time : " & VB.TimeOfDay.ToString("HH:mm")
            CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSubTitle"), TextObject).Text = StrSubTitle

            ' morder values 1, 2 and 3 group the report by date, table name or operator. Any other
            ' value leaves the template's own GrpField1 formula unchanged.
            If morder = 1 Then
                mCallReport.m_Report.DataDefinition.FormulaFields("GrpField1").Text = "{SqlQueryList.WorkingDate}"
            ElseIf morder = 2 Then
                mCallReport.m_Report.DataDefinition.FormulaFields("GrpField1").Text = "{SqlQueryList.tablename}"
            ElseIf morder = 3 Then
                mCallReport.m_Report.DataDefinition.FormulaFields("GrpField1").Text = "{SqlQueryList.OpratorOne}"
            End If
            mCallReport.m_Report.Database.Tables(0).SetDataSource(Mdt)
            blnData = True
            Return mCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSqlQueryListData", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists accounts in the inclusive account-number range whose AccountMaster NPACode is above 1
    ''' and whose status is not 9, with outstanding amounts, overdue figures and dates taken from
    ''' the loan tables.
    ''' </summary>
    Public Function GetLoanOverDueSlabWise(ByRef blnData As Boolean, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mWorkingDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SQL As New System.Text.StringBuilder
        Dim DTReport As DataTable
        Dim report As New clsCallReport
        Dim FY_FromDate As Date
        Dim FY_ToDate As Date
        Dim mMonth As Short
        Try
            mMonth = Month(mWorkingDate)

            ' The financial year runs from April to March. For example, a working date of 15 Feb
            ' 2024 gives 01/04/2023 to 31/03/2024, while 10 Jul 2024 gives 01/04/2024 to
            ' 31/03/2025. The day/month strings become Dates through implicit conversion under the
            ' current culture.
            If mMonth <= 3 Then
                FY_FromDate = "01/04/" & Year(mWorkingDate) - 1
                FY_ToDate = "31/03/" & Year(mWorkingDate)
            Else
                FY_FromDate = "01/04/" & Year(mWorkingDate)
                FY_ToDate = "31/03/" & Year(mWorkingDate) + 1
            End If

            'Fields Reqd for Reports are placed Respective Sequences
            SQL.Append("Select c.ResPhone1,c.ResPhone2," & GetIsNullForSQL() & "(a.Status,0) as status,'" & mWorkingDate.ToString(SQLDATEFORMAT(False)) & "' as WorkingDate, At.AlphaCode, AT.AccountName, ")
            SQL.Append(" At.Code, A.Acno, A.Name, L.Principle, L.InstalmentAmount, L.NumberOfInst, am.ClearBalance as PrincipleOS, ")
            ' Outstanding interest is due minus received plus NPA interest, never below zero. For
            ' example, 500 − 200 + 50 gives 350, while 100 − 300 + 0 gives 0.
            SQL.Append(" case when " & GetIsNullForSQL() & "(DueInterest,0) - " & GetIsNullForSQL() & "(RecInterest,0) + " & GetIsNullForSQL() & "(AM.NPAInterest,0) > 0 then " & GetIsNullForSQL() & "(DueInterest,0) - " & GetIsNullForSQL() & "(RecInterest,0) + " & GetIsNullForSQL() & "(AM.NPAInterest,0) ")
            ' A loan that matured before the working date shows its whole clear balance (made
            ' positive) as overdue; otherwise the stored OverDue5 value is used. DisbDate falls
            ' back to the account's opening date when the loan has no disbursement schedule row.
            SQL.Append(" else 0 end as InterestOS,case when l.LoanMaturityDate < '" & GetDateStringForSQL(mWorkingDate, False) & "'  then abs(clearbalance) else  OverDue5 end as OverDue, LoanMaturityDate, " & GetIsNullForSQL() & "((Select Max(DisbDate) from DisbursementSchedule ")
            SQL.Append(" where Acno = L.Acno), OpeningDate) as DisbDate, (Select Max(LastDtRec) From InterestMaster where IntNature = 1 and ")
            SQL.Append(" Acno = L.Acno) as IntRecDate, (Select Max(paymentDate) From LoanRepaymentsSchedule where Acno = L.Acno) as PrinRecDate, ")
            ' Intrate holds the sum of InterestMaster amounts applied within the financial year
            ' worked out above.
            SQL.Append(" (select sum(Amount) from InterestMaster where Acno = L.Acno and IntApplyDate between '" & GetDateStringForSQL(FY_FromDate, False) & "' and '" & GetDateStringForSQL(FY_ToDate, False) & "' ) as Intrate ")
            ' DueDays multiplies unpaid instalments by InstFrequency. For example, 5 due, 2 paid
            ' and a frequency of 30 give (5 − 2) × 30 = 90.
            SQL.Append(",L.DueInstalment,L.PaidInstalment,L.dueprinciple,L.recprinciple,L.InstFrequency,((" & GetIsNullForSQL() & "(L.DueInstalment,0)-" & GetIsNullForSQL() & "(L.PaidInstalment,0))*L.InstFrequency) DueDays ")
            SQL.Append(" from Accounts A, LoanDetails L, AccountType AT, AccountMaster AM ,customer c where A.Actype = at.code And A.Acno = L.Acno ")
            SQL.Append(" And A.Status <> 9 And A.Acno = AM.Acno and AM.NPACode > 1 and A.Acno Between " & mFromAcno & " and " & mToAcno & " and a.CustomerNumber = c.Code order by L.Acno")
            DTReport = OpenDataTable(SQL.ToString, DTReport, "", True)

            If DTReport.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            ' Header text is set inside its own Try, so a missing text object is ignored and the
            ' report is still returned. If the template cannot be loaded, the method returns
            ' Nothing without touching blnData.
            If report.GetReport(CReportIndex.NPA_Slab_Wise, RptFileTypeEnum.RPTData, True) Then
                Try
                    CType(report.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(report.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "LIST OF NPA - LOANS A/Cs as on " & (mWorkingDate).ToString("dd/MM/yyyy")
                    CType(report.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                    CType(report.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                Catch ex As Exception
                End Try
            Else
                Return Nothing
            End If

            report.m_Report.Database.Tables(0).SetDataSource(DTReport)

            blnData = True
            Return report.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanOverDueSlabWise", g_modName, True)
        Finally
            SQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Before listing loans in the account range, this fills a per-terminal overdue work table,
    ''' then joins each account to it for due and recovered amounts. mSelType filters the list by
    ''' maturity date.
    ''' </summary>
    Public Function GetLoanInformation(ByRef blnData As Boolean, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mWorkingDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, Optional ByVal mOnlyMatured As Boolean = False, Optional ByVal mSelType As Short = 3, Optional ByVal RepTitle As String = "", Optional ByVal pIncludeClosedAc As Boolean = True) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SQL As String
        Dim report As New clsCallReport
        Dim mWhere As String

        Dim ClosingPrinOD As Decimal, ClosingIntOD As Decimal, ClosingPenalLoanWise As Decimal, ClosingOthLoanWise As Decimal, OverDueDays As Decimal, ClosingPrinDue As Decimal, ClosingIntDue As Decimal, ClosingPenalDue As Decimal, ClosingOtherDue As Decimal, DueDays As Decimal, PrevWDate As Date
        Dim mTempTable As String
        Dim DueDaysTemp As Integer = 0
        Dim mOverDueIntAdded As Decimal = 0
        Dim mFDate As Date
        Dim DTReport As DataTable
        Dim mOverDueDate As String = ""
        Dim mYValue As String = "", mYValue1 As String = ""

        Try
            Dim curCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            Dim cultureName As String = curCulture.TextInfo.CultureName
            If Not pIncludeClosedAc Then
                mYValue = " and " & GetIsNullForSQL() & "(A.Status,0) <> 9 "
            End If
            ' The overdue table must be filled before the main query, because that query joins it.
            ' If the call returns False, Exit Function returns Nothing and leaves blnData as the
            ' caller passed it.
            If Not Loan_OverDue_Calculation_Table(mFromAcno, mToAcno, ClosingOthLoanWise, ClosingPenalLoanWise, ClosingIntOD, ClosingPrinOD, ClosingOtherDue, ClosingPenalDue, ClosingIntDue, ClosingPrinDue, OverDueDays, DueDays, DueDaysTemp, PrevWDate, mOverDueIntAdded, mOverDueDate, mWorkingDate, mTerminalId, True, 0) Then Exit Function
            ' mFDate is the same day one year earlier. DateSerial rolls an invalid day forward, so
            ' 29 Feb 2024 gives DateSerial(2023, 2, 29), which is 1 Mar 2023.
            mFDate = DateSerial(mWorkingDate.Year - 1, mWorkingDate.Month, mWorkingDate.Day)
            ' mSelType 3 lists all loans. 2 keeps loans matured on or before the working date, 1
            ' keeps loans matured before mFDate, and 0 keeps loans matured between mFDate and the
            ' working date inclusive.
            If mSelType = 3 Then
                mWhere = ""
            ElseIf mSelType = 2 Then
                mWhere = " And L.LoanMaturityDate <= '" & mWorkingDate.ToString(SQLDATEFORMAT(False)) & "'"
            ElseIf mSelType = 1 Then
                mWhere = " and L.LoanMaturityDate <  '" & mFDate.ToString(SQLDATEFORMAT(False)) & "' "
            ElseIf mSelType = 0 Then
                mWhere = " and L.LoanMaturityDate between  '" & mFDate.ToString(SQLDATEFORMAT(False)) & "'  and '" & mWorkingDate.ToString(SQLDATEFORMAT(False)) & "'"
            End If
            ' The table name must match the one the overdue calculation wrote. On SQL Server the #
            ' prefix makes it a session temporary table, and the terminal id suffix keeps
            ' terminals apart.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                mTempTable = "#LoanOverDue" & mTerminalId
            Else
                mTempTable = "LoanOverDue" & mTerminalId
            End If

            ' Both branches take the first character of the status description, with a null
            ' description replaced by a space. Oracle uses substr because it has no left function.
            If DBType = DataBaseTypeEnum.Oracle Then
                mYValue1 = "Select At.AlphaCode, AT.AccountName, Ac.Health, substr(" & GetIsNullForSQL() & "(accountstatus.Descr,' '),1,1) as AccountStatus,"
            Else
                mYValue1 = "Select At.AlphaCode, AT.AccountName, Ac.Health, left(" & GetIsNullForSQL() & "(accountstatus.Descr,' '),1) as AccountStatus,"

            End If

            ' The left join keeps every account but attaches overdue figures only where
            ' overdueinstall is not negative, loan or limit overdue is positive, and rbal is below
            ' zero. Other accounts show 0 for DueAmt and Recover. The status description comes
            ' from a subquery chosen by the UI culture.
            SQL = mYValue1 & " At.Code, A.Acno, A.Name, L.Principle, L.InstalmentAmount, L.NumberOfInst, abs(am.ClearBalance) as PrincipleOS,  case when " & GetIsNullForSQL() & "(L.DueInterest,0) - " & GetIsNullForSQL() & "(L.RecInterest,0) > 0 then " & GetIsNullForSQL() & "(L.DueInterest,0) - " & GetIsNullForSQL() & "(L.RecInterest,0)  else 0 end as InterestOS, l.OverDue5 as OverDue, L.LoanMaturityDate, " & GetIsNullForSQL() & "((Select Max(DisbDate) from DisbursementSchedule  where Acno = L.Acno), A.OpeningDate) as DisbDate, " & GetIsNullForSQL() & "(l1.TotDue,0) as DueAmt,   " & GetIsNullForSQL() & "(l1.TotRec,0) as Recover,l.NextInstDate,l.NextInstDate nxtInstallmentDate  from Accounts A left outer join  " & mTempTable & " l1 on a.Acno=l1.Acno and l1.overdueinstall >= 0 and (l1.LoanOverDue>0 or l1.LimitOverDue>0) and  l1.rbal <0  Left Outer Join " & GetSubQueryForLang("AccountStatus", cultureName) & " on A.Status = Code , LoanDetails L, AccountType AT, AccountMaster AM , AccountCodes ac where A.Acno = Ac.Acno and A.Actype = at.code And A.Acno = L.Acno  " & mYValue & " And A.Acno = AM.Acno And A.Acno between " & mFromAcno & " And " & mToAcno & "  " & mWhere & " "
            SQL = SQL & " order by L.Acno"
            DTReport = OpenDataTable(SQL, DTReport, "", True)

            If DTReport.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            If report.GetReport(CReportIndex.LoanOverDue, RptFileTypeEnum.RPTData, True) Then
                Try
                    CType(report.m_Report.ReportDefinition.ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    ' The mOnlyMatured flag does not change the title: RepTitle is shown in both
                    ' branches.
                    If mOnlyMatured Then
                        CType(report.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = RepTitle
                    Else
                        CType(report.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = RepTitle
                    End If
                    CType(report.m_Report.ReportDefinition.ReportObjects("txtuserid"), TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId
                    CType(report.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")
                Catch
                End Try
            Else
                Return Nothing
            End If
            report.m_Report.Database.Tables(0).SetDataSource(DTReport)
            blnData = True
            Return report.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanInformation", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' The incoming dt is replaced by the query result, so callers must use the returned table. An
    ''' empty refinance table returns Nothing.
    ''' </summary>
    Public Function FillRefinanceDropDownList(ByVal dt As DataTable) As DataTable
        Try
            Dim strsql As String
            strsql = "Select Distinct Code,Descr From refinance"
            dt = OpenDataTable(strsql, "", True)
            If dt.Rows.Count = 0 Then
                Return Nothing
            End If
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLocationDropDownList", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Name is aliased as Descr so this list has the same Code/Descr columns as the other lookups.
    ''' An empty table returns Nothing.
    ''' </summary>
    Public Function FillDirectorDropDownList(ByVal dt As DataTable) As DataTable
        Try
            Dim strsql As String
            strsql = "Select Distinct Code,Name As Descr From DirectorMaster"
            dt = OpenDataTable(strsql, "", True)
            If dt.Rows.Count = 0 Then
                Return Nothing
            End If
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillDirectorDropDownList", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the distinct authority codes and descriptions, or Nothing when the table is empty.
    ''' The argument is overwritten, as in the other lookups.
    ''' </summary>
    Public Function FillSanctionbyWiseDropDownList(ByVal dt As DataTable) As DataTable
        Try
            Dim strsql As String
            strsql = "Select Distinct Code,Descr From authority"
            dt = OpenDataTable(strsql, "", True)
            If dt.Rows.Count = 0 Then
                Return Nothing
            End If
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillSanctionbyWiseDropDownList", g_modName, True)
        End Try
    End Function

End Class
