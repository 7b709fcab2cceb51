' Builds three Crystal Reports documents: internet banking PIN generation or print history,
' password reset history, and a transfer batch summary. Each method loads a stored report layout
' by number through clsCallReport and fetches rows with either a SQL string or a stored procedure.
' It binds the resulting table to the layout's first table and fills the PageHeaderArea1 text
' objects with a title, the shared gStrRepHeader text and the user and terminal. The first two
' methods set the ByRef flag to False and return Nothing when the query finds no rows; the batch
' summary returns Nothing on no rows. Exceptions are wrapped by LANVOVEXError and rethrown.
Imports Solroza.Banking.CBS
Imports System.Globalization

Partial Public Class ClsReport2
    Inherits clsCommon

#Region "REPORT FUNCTIONS"

    ''' <summary>
    ''' RptSelected picks the source table, and PinSelected both filters PinType and is echoed back
    ''' as a constant PinStatus column. The time window is half-open on GenerateTime or PrintTime,
    ''' so the end date's whole day is included.
    ''' </summary>
    Public Function GetInternetBankingReport(ByRef blnData As Boolean, ByVal RptSelected As Integer, ByVal PinSelected As Integer, ByVal PinText As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSQLstring As String
        Dim dTable As New DataTable
        Dim dPINHistoryTable As New DataTable
        Dim clscallreport As New clsCallReport
        Dim todate1 As Date

        Try
            'If the report is In the database and has to be laoded from the database then use as follows
            If clscallreport.GetReport(9128, Enums.EnumClass.RptFileTypeEnum.RptLayout, True) = True Then
                ' The query window runs from the start date up to, but not including, the day
                ' after the end date. For example, 10-Mar to 12-Mar searches from 10-Mar up to
                ' 13-Mar, so every time on 12-Mar is covered.
                todate1 = DateAdd(DateInterval.Day, 1, ToDate)

                ' A value of 0 reads PIN generation history; any other value reads PIN print
                ' history.
                If RptSelected = 0 Then
                    ' The LEFT OUTER JOIN keeps history rows whose operator code has no matching
                    ' Users row; OPR is then null for those rows.
                    strSQLstring = " SELECT " & PinSelected & " AS PinStatus, IBPinGenerateHistory.Auto, IBPinGenerateHistory.PinType, IBPinGenerateHistory.CustId, IBPinGenerateHistory.UserID, " & _
                                   " IBPinGenerateHistory.OldPin, IBPinGenerateHistory.NewPin, IBPinGenerateHistory.GenerateTime, IBPinGenerateHistory.WorkingDate, " & _
                                   " IBPinGenerateHistory.Oprerator, IBPinGenerateHistory.TerminalID, IBPinGenerateHistory.ClientIP, Users.AlphaCode AS OPR " & _
                                   " FROM IBPinGenerateHistory LEFT OUTER JOIN " & _
                                   " Users ON IBPinGenerateHistory.Oprerator = Users.Code   where GenerateTime >= '" & GetDateStringForSQL(FromDate, False) & "' and GenerateTime < '" & GetDateStringForSQL(todate1, False) & "' "
                Else
                    ' PrintTime is aliased as GenerateTime so the same layout field binds in both
                    ' branches; this branch returns no OldPin or NewPin columns.
                    strSQLstring = " SELECT " & PinSelected & " AS PinStatus,  IPH.Auto, IPH.PinType, IPH.CustId, IPH.UserID, IPH.PrintTime as GenerateTime, IPH.WorkingDate, IPH.Oprerator, IPH.TerminalID, IPH.ClientIP, " & _
                                   " Users.AlphaCode AS OPR " & _
                                   " FROM IBPinPrintHistory  IPH LEFT OUTER JOIN " & _
                                   " Users ON IPH.Oprerator = Users.Code  where PrintTime >=  '" & GetDateStringForSQL(FromDate, False) & "' and PrintTime < '" & GetDateStringForSQL(todate1, False) & "'"
                End If

                ' Appended after either branch. Both queries already end in a where clause, so "
                ' and" extends it to the chosen PIN type only.
                strSQLstring = strSQLstring & " and Pintype = " & PinSelected & ""
                Dim txtReportTitle As CrystalDecisions.CrystalReports.Engine.TextObject
                ' Text14, text13 and text16 must exist in the first section of PageHeaderArea1 of
                ' the stored layout; a missing name throws and ends in the catch block.
                txtReportTitle = clscallreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14")
                ' Dates are formatted with the en-US culture, so month abbreviations are English
                ' three-letter names whatever the machine culture is.
                txtReportTitle.Text = "Internet Banking For " & PinText & " For Period Of " & FromDate.ToString("dd-MMM-yyyy", New CultureInfo("en-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New CultureInfo("en-US")) & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New CultureInfo("en-US"))
            End If

            ' The SQL text is logged under the method name before it is executed.
            AddToLog("GetInternetBankingReport", strSQLstring)

            dTable = OpenDataTable(strSQLstring, "", True)

            ' The loaded layout is discarded here, so callers must check for Nothing as well as
            ' the flag.
            If dTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' Rows are bound only after the empty check, so a report is returned only with data in
            ' it.
            clscallreport.m_Report.Database.Tables(0).SetDataSource(dTable)
            Dim txtReportHeader As CrystalDecisions.CrystalReports.Engine.TextObject
            txtReportHeader = clscallreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13")
            ' gStrRepHeader is shared header text set outside these methods and used by all three
            ' reports.
            txtReportHeader.Text = gStrRepHeader

            Dim txtUserID As CrystalDecisions.CrystalReports.Engine.TextObject
            txtUserID = clscallreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16")
            ' Joins the user and terminal with a slash, e.g. user ABC on terminal 7 shows "ABC /
            ' 7".
            txtUserID.Text = userid & " / " & terminalid

            blnData = True

            GetInternetBankingReport = clscallreport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIMFReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists password resets filtered on WorkingDate with BETWEEN. That range includes both ends
    ''' directly, so no day is added to ToDate as in the internet banking report.
    ''' </summary>
    Public Function GetPasswordHistotyLog(ByRef blnData As Boolean, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSQLstring As String
        Dim dTable As New DataTable
        Dim dPINHistoryTable As New DataTable
        Dim clscallreport As New clsCallReport

        Try
            'If the report is In the database and has to be laoded from the database then use as follows
            If clscallreport.GetReport(9129, Enums.EnumClass.RptFileTypeEnum.RptLayout, True) = True Then
                ' Operator codes are joined to Users to show their alpha code as OPR; resets by
                ' unknown operators still appear with OPR null.
                strSQLstring = " SELECT PRH.Auto, PRH.UserAlpha, PRH.UserCode, " & _
                               "PRH.ResetTime, PRH.WorkingDate, PRH.Operator, PRH.TerminalID, PRH.ClientIP, " & _
                               " Users.AlphaCode AS OPR " & _
                               " FROM  PasswordResetHistory  PRH LEFT OUTER JOIN " & _
                               " Users ON PRH.Operator = Users.Code  where PRH.WorkingDate" & _
                               " between '" + GetDateStringForSQL(FromDate, False) + "' and '" + GetDateStringForSQL(ToDate, False) + "' "

                Dim txtReportTitle As CrystalDecisions.CrystalReports.Engine.TextObject
                txtReportTitle = clscallreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14")
                txtReportTitle.Text = "Password Reset History Printlog " & " For Period Of " & FromDate.ToString("dd-MMM-yyyy", New CultureInfo("en-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New CultureInfo("en-US")) & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New CultureInfo("en-US"))


            End If


            AddToLog("GetPasswordHistotyLog", strSQLstring)

            dTable = OpenDataTable(strSQLstring, "", True)

            ' On no rows the flag is set to False and Nothing is returned, matching the internet
            ' banking report.
            If dTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            clscallreport.m_Report.Database.Tables(0).SetDataSource(dTable)
            Dim txtReportHeader As CrystalDecisions.CrystalReports.Engine.TextObject
            txtReportHeader = clscallreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13")
            txtReportHeader.Text = gStrRepHeader

            Dim txtUserID As CrystalDecisions.CrystalReports.Engine.TextObject
            txtUserID = clscallreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16")
            txtUserID.Text = userid & " / " & terminalid

            blnData = True

            GetPasswordHistotyLog = clscallreport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPasswordHistotyLog", g_modName, True)
        End Try
    End Function
   
    ''' <summary>
    ''' Unlike the other two methods, this fetches the data before loading layout 9143. DBType
    ''' chooses between an Oracle procedure returning a ref cursor and a SQL Server procedure called
    ''' with a parameter array. Both procedures receive the same inputs.
    ''' </summary>
    Public Function GetTransferBatches_SP(ByRef blnData As Boolean, ByVal dtSupdate As Object, ByVal pCurr As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim clscallreport As New clsCallReport
        Dim cmd As OracleClient.OracleCommand = Nothing
        Dim sparam() As SqlClient.SqlParameter

        Try


            Dim dTable As DataTable
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Drops any existing table named TmpTransferBatches plus the terminal id, e.g.
                ' TmpTransferBatches12 for terminal 12, before the procedure runs; each terminal
                ' has its own name.
                DropTableExist("TmpTransferBatches" & terminalid, True)

                cmd = New OracleClient.OracleCommand
                ' dtSupdate is an Object passed through as given; it is converted with CDate only
                ' for the date comparison below.
                cmd.Parameters.Add("p_dtSupdate", OracleClient.OracleType.DateTime).Value = dtSupdate
                cmd.Parameters.Add("p_pCurr", OracleClient.OracleType.VarChar).Value = pCurr
                cmd.Parameters.Add("p_mworkingdate", OracleClient.OracleType.DateTime).Value = mworkingdate
                cmd.Parameters.Add("p_mbranchcode", OracleClient.OracleType.Number).Value = mbranchcode
                cmd.Parameters.Add("p_Terminal", OracleClient.OracleType.Number).Value = terminalid
                ' A requested date other than the working date reads the month table named by
                ' GetMonthTableName; the working date itself reads DAILYTRANSACTIONS. The
                ' comparison is exact, time part included.
                If CDate(dtSupdate) <> mworkingdate Then
                    cmd.Parameters.Add("p_sTableName", OracleClient.OracleType.VarChar).Value = GetMonthTableName(dtSupdate)
                Else
                    cmd.Parameters.Add("p_sTableName", OracleClient.OracleType.VarChar).Value = "DAILYTRANSACTIONS"
                End If

                ' The procedure's result set comes back through this output cursor parameter
                ' rather than as a direct result.
                cmd.Parameters.Add("io_cv1", OracleClient.OracleType.Cursor).Direction = ParameterDirection.Output
                dTable = OpenDataTableWithSP_Oracle("LANVOVEX_TRANSFERBATCHSUMM", cmd, 0)
                cmd = Nothing
            Else


                ' ReDim with upper bound 6 gives seven slots. Indices 0 to 4 are inputs, 5 is the
                ' table name and 6 is the return value.
                ReDim sparam(6)
                sparam(0) = GetDBParameterWithoutCMD("@dtSupdate", System.Data.DbType.DateTime, dtSupdate, ParameterDirection.Input)
                sparam(1) = GetDBParameterWithoutCMD("@pCurr", System.Data.DbType.String, pCurr, ParameterDirection.Input)
                sparam(2) = GetDBParameterWithoutCMD("@mworkingdate", System.Data.DbType.DateTime, mworkingdate, ParameterDirection.Input)
                sparam(3) = GetDBParameterWithoutCMD("@mbranchcode", System.Data.DbType.Int32, mbranchcode, ParameterDirection.Input)
                sparam(4) = GetDBParameterWithoutCMD("@Terminal", System.Data.DbType.Int32, terminalid, ParameterDirection.Input)
                If CDate(dtSupdate) <> mworkingdate Then
                    sparam(5) = GetDBParameterWithoutCMD("@sTableName", System.Data.DbType.String, GetMonthTableName(dtSupdate), ParameterDirection.Input)
                Else
                    sparam(5) = GetDBParameterWithoutCMD("@sTableName", System.Data.DbType.String, "DAILYTRANSACTIONS", ParameterDirection.Input)
                End If


                ' The return value slot lets the procedure's status come back alongside the rows.
                sparam(6) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                dTable = OpenDataTableWithStoredProc("VSTL_TransferBatchSumm", sparam, False, 0, True)
                sparam = Nothing
            End If

            ' Checked before the layout is loaded, so an empty result skips the report load
            ' entirely.
            If dTable.Rows.Count <= 0 Then
                Return Nothing
            End If

            If clscallreport.GetReport(9143, Enums.EnumClass.RptFileTypeEnum.RptLayout, True) = True Then

                clscallreport.m_Report.Database.Tables(0).SetDataSource(dTable)

                ' The TransferBatchesSumm subreport is fed the same table as the main report, so
                ' both show the same rows.
                clscallreport.m_Report.Subreports("TransferBatchesSumm").Database.Tables(0).SetDataSource(dTable)
                Dim txtReportTitle As CrystalDecisions.CrystalReports.Engine.TextObject
                txtReportTitle = clscallreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14")
                ' dtSupdate is concatenated as an Object, so its text uses the default conversion
                ' of the current culture rather than the en-US format used above.
                txtReportTitle.Text = "Transfer Batch Summary as on date " & dtSupdate
                Dim txtReportHeader As CrystalDecisions.CrystalReports.Engine.TextObject
                txtReportHeader = clscallreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13")
                txtReportHeader.Text = gStrRepHeader
                Dim txtUserID As CrystalDecisions.CrystalReports.Engine.TextObject
                txtUserID = clscallreport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16")
                txtUserID.Text = userid & " / " & terminalid
            End If

            blnData = True

            GetTransferBatches_SP = clscallreport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransferBatches_SP", g_modName, True)
        Finally
            ' Runs on success and on error, releasing the report helper reference either way.
            clscallreport = Nothing
        End Try
    End Function


#End Region

End Class
