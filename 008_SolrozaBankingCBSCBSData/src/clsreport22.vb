' Builds two Crystal Reports documents: a register of rejected transactions with their reasons,
' and a list of accounts held by employees retired on a given date. Each function loads its report
' template through clsCallReport, then builds a SQL string whose syntax depends on DBType. It logs
' that string, fills a DataTable through OpenDataTable, binds the table as the report's first data
' source and sets the header and footer text objects. When the query returns no rows, the ByRef
' flag is set False and Nothing is returned. Other exceptions are rethrown through LANVOVEXError.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class ClsReport2
    Inherits clsCommon
#Region "Rejection Reason Register"
    ''' <summary>
    ''' Returns the loaded report, with blnDataChk True, when rejections exist between StartDate and
    ''' EndDate for Progid values from FromOption to ToOption inclusive. If the template cannot be
    ''' loaded, the function returns Nothing and leaves blnDataChk unchanged.
    ''' </summary>
    Function GetRejectionReasonRegister(ByRef blnDataChk As Boolean, ByVal FromOption As Long, ByVal ToOption As Long, ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal mWorkingDate As DateTime, ByVal mBranchCode As Int32, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim oRptDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSql As String
        Dim strtrnTableName As String
        Dim dtTemp As New DataTable
        Dim cRep As New clsCallReport
        Dim Daily As Boolean = False
        Try
            oRptDoc = Nothing
            If cRep.GetReport(ReportId.REJECTION_REASON_REPORT, RptFileTypeEnum.RPT, True) Then
                ' Picks the transaction table. A range that is exactly the working date uses
                ' DailyTransactions. A range inside one month of the working date's year uses that
                ' month's table, so 3 Mar to 20 Mar with a working date of 25 Jun in the same year
                ' uses March's table. Any other range, such as 3 Mar to 5 Apr, uses
                ' MonthlyTransactions.
                If StartDate = mWorkingDate And EndDate = mWorkingDate Then
                    strtrnTableName = "DailyTransactions"
                Else
                    If (Month(StartDate) = Month(EndDate)) And (Year(StartDate) = Year(EndDate)) And (Year(EndDate) = Year(mWorkingDate)) Then
                        strtrnTableName = GetTrnMonthTableName(StartDate, True)
                    Else
                        strtrnTableName = "MonthlyTransactions"
                    End If
                End If
                ' When the range ends on the working date, rows joined against DailyTransactions
                ' are appended below if the main query used a different table.
                If EndDate = mWorkingDate Then
                    Daily = True
                End If
                ' Every join is a left outer join, so each RejectReasonTrn row survives even
                ' without a matching program, transaction, account or reason. Accounts are matched
                ' on AcNo, or on CustNo against CustomerNumber when AcNo is null or 0. On Oracle,
                ' a reason code matches either exactly or as a ",code," item inside a
                ' comma-separated ReasonCode, so one rejection can yield one row per listed code.
                ' Other databases match exact codes only.
                strSql = " select a.Progid,  b.FunctionName, a.TrnDate " & _
                    " ,c.VoucherType,a.AcNo,a.CustNo " & _
                    " ,d.Name as AccountName,c.Amount, " & _
                    " " & IIf(DBType = DataBaseTypeEnum.Oracle, "Cast(e.Code as varchar2(20)) || ' ' || e.Descr", "Cast(e.Code as varchar) + ' ' + e.Descr") & _
                    " as RejectionDesc,a.Remarks ,KeyField1,KeyField2,a.Reasoncode,a.ReasonAuto,e.Code as ReasonCode1 " & _
                    " from RejectReasonTrn a left Outer Join  " & _
                    " AuthorisationMaster b on(a.Progid = b.ProgId ) " & _
                    " left Outer Join " & strtrnTableName & " c " & _
                    " on(a.Dailyauto = c.Auto and a.TrnDate = c.TrnDate ) " & _
                    " Left Outer Join Accounts  d on " & _
                    " (case " & GetIsNullForSQL() & "(a.AcNo,0) " & _
                    " when 0 then a.CustNo " & _
                    " Else " & _
                    " a.AcNo " & _
                    "    End " & _
                    " ) =  " & _
                    " (case " & GetIsNullForSQL() & "(a.AcNo,0) " & _
                    " when 0 then d.CustomerNumber " & _
                    " else " & _
                    " d.Acno " & _
                    " End " & _
                    " ) left Outer Join RejectReasonMaster e " & _
                    " on " & IIf(DBType = DataBaseTypeEnum.Oracle, " (instr(a.reasoncode,',' || cast(e.Code as varchar2(20)) || ',',1) > 0 OR cast(a.ReasonCode as varchar2(200))=cast(e.Code as varchar2(200))) ", " cast(a.ReasonCode as varchar)=cast(e.Code as varchar) ") & _
                    " where a.TrnDate >= '" & GetDateStringForSQL(StartDate, False) & "' and a.TrnDate <= '" & GetDateStringForSQL(EndDate, False) & "' and a.Progid >= " & FromOption & "  and a.Progid <= " & ToOption & "  "
                ' The second half repeats the same columns and filters against DailyTransactions;
                ' Union all keeps every row from both halves.
                If Daily = True Then
                    If strtrnTableName <> "DailyTransactions" Then
                        strSql = strSql & " Union all  " & _
                        " select a.Progid, " & _
                        " b.FunctionName, a.TrnDate " & _
                        " ,c.VoucherType,a.AcNo,a.CustNo " & _
                        " ,d.Name as AccountName,c.Amount, " & _
                        " " & IIf(DBType = DataBaseTypeEnum.Oracle, "Cast(e.Code as varchar2(20)) || ' ' || e.Descr", "Cast(e.Code as varchar) + ' ' + e.Descr") & " as RejectionDesc,a.Remarks " & _
                        " ,KeyField1,KeyField2,a.Reasoncode,a.ReasonAuto,e.Code as ReasonCode1 " & _
                        " from RejectReasonTrn a left Outer Join  " & _
                        " AuthorisationMaster b on(a.Progid = b.ProgId ) " & _
                        " left Outer Join  DailyTransactions  c " & _
                        " on(a.Dailyauto = c.Auto and a.TrnDate = c.TrnDate ) " & _
                        " Left Outer Join Accounts  d on " & _
                        " (case " & GetIsNullForSQL() & "(a.AcNo,0) " & _
                        " when 0 then a.CustNo " & _
                        " Else " & _
                        " a.AcNo " & _
                        "    End " & _
                        " ) =  " & _
                        " (case " & GetIsNullForSQL() & "(a.AcNo,0) " & _
                        " when 0 then d.CustomerNumber " & _
                        " else " & _
                        " d.Acno " & _
                        " End " & _
                        " ) left Outer Join RejectReasonMaster e " & _
                        " on " & IIf(DBType = DataBaseTypeEnum.Oracle, " (instr(a.reasoncode,',' || cast(e.Code as varchar2(20)) || ',',1) > 0 OR cast(a.ReasonCode as varchar2(200))=cast(e.Code as varchar2(200))) ", " cast(a.ReasonCode as varchar)=cast(e.Code as varchar) ") & _
                        " where a.TrnDate >= '" & GetDateStringForSQL(StartDate, False) & "' and a.TrnDate <= '" & GetDateStringForSQL(EndDate, False) & "' and a.Progid >= " & FromOption & "  and a.Progid <= " & ToOption & "  "
                    End If
                End If
                ' The query text is logged before it runs.
                AddToLog("GetRejectionReasonRegister", strSql)
                dtTemp = OpenDataTable(strSql, "", True)
                ' For urban cooperative banks, rows from comma-separated reason codes are merged
                ' into one row per ReasonAuto. The rows are sorted by ReasonAuto and then
                ' ReasonCode1. When a row shares the previous row's ReasonAuto, it takes the
                ' previous description plus "; " and its own, and the previous row is deleted. For
                ' example, three rows for ReasonAuto 7 reading "1 A", "2 B" and "3 C" leave one
                ' row reading "1 A; 2 B; 3 C".
                If getBankNature() = BankNatureEnum.UrbanCooperativeBank Then
                    Dim Ds As DataRow()
                    Ds = dtTemp.Select("ReasonCode like '%,%'", "ReasonAuto,ReasonCode1")
                    Dim strReasonAuto As String = ""
                    For j As Integer = 0 To Ds.Length - 1
                        If Ds(j)("ReasonAuto").ToString = strReasonAuto Then
                            Ds(j)("RejectionDesc") = Ds(j - 1)("RejectionDesc").ToString & "; " & Ds(j)("RejectionDesc").ToString
                            Ds(j - 1).Delete()
                        End If
                        strReasonAuto = Ds(j)("ReasonAuto").ToString
                    Next
                    ' Commits the deletions so merged-away rows leave the table before the row
                    ' count check and the binding.
                    dtTemp.AcceptChanges()
                End If
                ' An empty result skips report setup, and the function returns Nothing.
                If dtTemp.Rows.Count = 0 Then
                    blnDataChk = False
                    oRptDoc = Nothing
                    Exit Function
                End If
                cRep.m_Report.Database.Tables(0).SetDataSource(dtTemp)
                ' Failures while setting text objects are swallowed, so a template missing one of
                ' these named objects still returns a report. The assignments after the failing
                ' one are skipped.
                Try
                    CType(cRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BankName"), TextObject).Text = gStrRepHeader
                    CType(cRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("rptTitle"), TextObject).Text = "Rejection Reason Register" & " For From Date " & StartDate.ToString("dd/MM/yyyy") & " To " & EndDate.ToString("dd/MM/yyyy") & " "
                    CType(cRep.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(cRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & userid & "/" & terminalid
                Catch ex As Exception

                End Try
                blnDataChk = True
                oRptDoc = cRep.m_Report

            End If
            ' Releases the local references. The report is returned through oRptDoc, which still
            ' points at cRep.m_Report.
            dtTemp = Nothing
            cRep = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRejectionReasonRegister", g_modName, True)
        End Try
        Return oRptDoc
    End Function

#End Region

#Region "Retire Employee Statement "
    ''' <summary>
    ''' Returns the report, with blnData True, listing accounts for employees whose retirement
    ''' history date equals mvarRetireDate. Rows are limited to mbranchcode unless it is the head
    ''' office code.
    ''' </summary>
    Public Function GetRetireEmployeeAcList(ByRef blnData As Boolean, ByVal mvarRetireDate As Date, ByVal mbranchcode As Int16, ByVal mvarWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSql As String
        Dim strcondition As String = ""


        Dim cRep As New clsCallReport
        Dim oRptDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dtTemp As DataTable

        Try
            ' If the template cannot be loaded, the function returns Nothing at once and leaves
            ' blnData unchanged.
            If cRep.GetReport(ReportId.RETIRE_EMPLOYEE_AC_LIST, RptFileTypeEnum.RPT2, True) Then

                ' Head office sees every branch, so the branch condition is added only for other
                ' branches.
                If mbranchcode <> HOBRANCHCODE Then
                    strcondition = " and a.BranchCode = " & (mbranchcode) & " "
                End If

                ' Inner joins through the FROM list keep only retire-account rows whose account
                ' number and customer number both match Accounts and whose customer has retirement
                ' history on that date. Only rows with a null or 0 status are kept. Reason codes 1
                ' to 6 map to text, and any other value gives an empty Reason. Rows are ordered by
                ' customer, account and date.
                strSql = " select a.Customernumber,e.empid,A.Acno,A.name " & _
                " ,r.depositnumber,r.Status,e.workingdate as RetireDate, " & _
                " case  when e.retirereason = 1 then 'VRS'" & _
                " when e.retirereason = 2  then 'SUSPENTION'" & _
                " when e.retirereason = 3 then 'DEATH'" & _
                " when  e.retirereason = 4 then 'DISABILITY'" & _
                " when e.retirereason = 5  then 'RESIGNATION'" & _
                " when e.retirereason = 6 then 'TERMINATION' " & _
                " Else '' end as Reason " & _
                " from retireemployeeac r,accounts a,employeeretirehistory e " & _
                " where r.acno =a.acno and r.custno = a.customernumber " & _
                " and   e.custno = r.custno And " & GetIsNullForSQL() & "(r.status,0) = 0  and e.workingdate = '" & GetDateStringForSQL(mvarRetireDate, False) & "' " & _
                " " & strcondition & " " & _
                " order by a.Customernumber,a.Acno,e.WorkingDate "
            Else
                Return Nothing
            End If

            AddToLog("GetRetireEmployeeAcList", strSql)
            dtTemp = OpenDataTable(strSql, "", True)
            ' An empty result returns Nothing without setting up the report.
            If dtTemp.Rows.Count = 0 Then
                blnData = False
                oRptDoc = Nothing
                Exit Function
            End If
            cRep.m_Report.Database.Tables(0).SetDataSource(dtTemp)

            ' These assignments have no inner Try, so a missing text object reaches the outer
            ' Catch and is rethrown instead of being ignored.
            CType(cRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Retire Employee Register ON " & mvarRetireDate.ToString("dd/MM/yyyy")
            CType(cRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(cRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = userid & " / " & terminalid
            CType(cRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

            ' The flag is set True only after binding and every header assignment succeed.
            blnData = True
            oRptDoc = cRep.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRetireEmployeeAcList", g_modName, True)
        End Try
        Return oRptDoc
    End Function
#End Region

End Class
