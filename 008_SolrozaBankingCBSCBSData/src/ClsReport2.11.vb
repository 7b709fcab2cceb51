' Builds the deposits-opened check list as a Crystal report for a branch code and an optional
' second branch code. GetDepCheckList loads report definition 126 through clsCallReport and
' fetches the main rows from a stored procedure, choosing Oracle or SQL Server calls by DBType.
' When rows come back, it makes four more calls to a companion procedure and binds their results
' to four subreports. It then fills the header text objects and hands back the loaded
' ReportDocument. blndata and the return value are the only results; any other outcome returns
' Nothing.
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Returns the filled report and sets blndata to True only when the main query yields rows.
    ''' blndata is never set to False here, so its prior value survives a Nothing result and callers
    ''' should reset it first. mToBrCode defaults to 0 and is passed unchanged to every procedure
    ''' call.
    ''' </summary>
    Public Function GetDepCheckList(ByRef blndata As Boolean, _
                                                    ByVal mExpDate As Date, _
                                                    ByVal mWorkingDate As Date, _
                                                    ByVal mBranchCode As Int32, _
                                    ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mToBrCode As Int32 = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim clsCallReport As clsCallReport
        Dim dtReport As DataTable
        Dim dtGuardian As DataTable
        Dim dtJtNames As DataTable
        Dim dtNoms As DataTable
        Dim dtRemarks As DataTable
        ' One variable is reused for every Oracle call, but each call builds a new command, so no
        ' parameters carry over from the previous query.
        Dim cmdOracle As OracleCommand = Nothing

        dtReport = New DataTable
        clsCallReport = New clsCallReport

        Try

            Dim params As SqlParameter()

            ' Starting from Nothing means two paths return Nothing: a report definition that fails
            ' to load and an empty main result.
            GetDepCheckList = Nothing

            ' Nothing is queried unless GetReport returns True for report 126 of the Crystal type;
            ' the loaded document is then read through clsCallReport.m_Report.
            If clsCallReport.GetReport(126, RptFileTypeEnum.Crystal, True) = True Then

                '---Deposit Open
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' The Oracle procedure returns its rows through the io_cv1 output cursor, so
                    ' that parameter must be added alongside the four inputs.
                    cmdOracle = New OracleCommand
                    cmdOracle.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                    cmdOracle.Parameters.Add("p_mWorkingDate", OracleType.DateTime).Value = mWorkingDate
                    cmdOracle.Parameters.Add("p_mExpDate", OracleType.DateTime).Value = mExpDate
                    cmdOracle.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                    cmdOracle.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                    dtReport = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPDEPOSITOPENED", cmdOracle, 0)
                Else

                    ' ReDim params(4) makes five slots, indices 0 to 4: four inputs plus a
                    ' return-value slot.
                    ReDim params(4)
                    params(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                    params(1) = GetDBParameterWithoutCMD("@mWorkingDate", System.Data.DbType.DateTime, mWorkingDate, ParameterDirection.Input)
                    params(2) = GetDBParameterWithoutCMD("@mExpDate ", System.Data.DbType.DateTime, mExpDate, ParameterDirection.Input)
                    params(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                    params(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                    dtReport = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositOpened", params, False, 0, True)
                    ' Clearing params is harmless because each later ReDim without Preserve
                    ' allocates a new array anyway.
                    params = Nothing
                End If


                ' The four subreport queries run only when the main query has at least one row.
                ' With zero rows the report is loaded but never bound or returned.
                If (dtReport.Rows.Count > 0) Then

                    '-- Join Names

                    If DBType = DataBaseTypeEnum.ORACLE Then
                        ' Sub code 1 fills the joint-names table. The four sub-queries differ only
                        ' in this code and the table they fill: 1 dtJtNames, 2 dtGuardian, 3
                        ' dtRemarks, 4 dtNoms. Each passes only the two branch codes, not the
                        ' dates.
                        cmdOracle = New OracleCommand
                        cmdOracle.Parameters.Add("p_SubCode", OracleType.Number).Value = 1
                        cmdOracle.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        cmdOracle.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        cmdOracle.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dtJtNames = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPDEPOSITOPENEDSUB", cmdOracle, 0)
                    Else
                        ' Four slots here, with the return value at index 1 rather than last.
                        ReDim params(3)
                        params(0) = GetDBParameterWithoutCMD("@SubCode", System.Data.DbType.Int32, 1, ParameterDirection.Input)
                        params(1) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        params(2) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        params(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        dtJtNames = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositOpenedSub", params, False, 0, True)
                        params = Nothing
                    End If

                    ' Sub code 2 fills the guardian table.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        cmdOracle = New OracleCommand
                        cmdOracle.Parameters.Add("p_SubCode", OracleType.Number).Value = 2
                        cmdOracle.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        cmdOracle.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        cmdOracle.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dtGuardian = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPDEPOSITOPENEDSUB", cmdOracle, 0)
                    Else
                        ReDim params(3)
                        params(0) = GetDBParameterWithoutCMD("@SubCode", System.Data.DbType.Int32, 2, ParameterDirection.Input)
                        params(1) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        params(2) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        params(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        dtGuardian = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositOpenedSub", params, False, 0, True)
                        params = Nothing
                    End If

                    ' Sub code 3 fills the remarks table.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        cmdOracle = New OracleCommand
                        cmdOracle.Parameters.Add("p_SubCode", OracleType.Number).Value = 3
                        cmdOracle.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        cmdOracle.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        cmdOracle.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dtRemarks = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPDEPOSITOPENEDSUB", cmdOracle, 0)
                    Else
                        ReDim params(3)
                        params(0) = GetDBParameterWithoutCMD("@SubCode", System.Data.DbType.Int32, 3, ParameterDirection.Input)
                        params(1) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        params(2) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        params(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        dtRemarks = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositOpenedSub", params, False, 0, True)
                        params = Nothing
                    End If

                    ' Sub code 4 fills the nominees table.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        cmdOracle = New OracleCommand
                        cmdOracle.Parameters.Add("p_SubCode", OracleType.Number).Value = 4
                        cmdOracle.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        cmdOracle.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        cmdOracle.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dtNoms = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPDEPOSITOPENEDSUB", cmdOracle, 0)
                    Else
                        ReDim params(3)
                        params(0) = GetDBParameterWithoutCMD("@SubCode", System.Data.DbType.Int32, 4, ParameterDirection.Input)
                        params(1) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        params(2) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        params(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        dtNoms = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositOpenedSub", params, False, 0, True)
                        params = Nothing
                    End If
                    ' Subreports are bound by name before the main table. Any exception is
                    ' swallowed, so a failure on one binding skips every binding after it,
                    ' including the main report's, and the report is still returned.
                    Try
                        clsCallReport.m_Report.Subreports("rptDepJtNames").Database.Tables(0).SetDataSource(dtJtNames)
                        clsCallReport.m_Report.Subreports("rptDepNominees").Database.Tables(0).SetDataSource(dtNoms)
                        clsCallReport.m_Report.Subreports("rptDepRemarks").Database.Tables(0).SetDataSource(dtRemarks)
                        clsCallReport.m_Report.Subreports("rptDepGuardian").Database.Tables(0).SetDataSource(dtGuardian)
                        clsCallReport.m_Report.Database.Tables(0).SetDataSource(dtReport)
                    Catch ex As Exception

                    End Try

                    Try
                        ' Header text objects are looked up by name and cast to TextObject. A
                        ' missing name or a wrong object type throws inside this Try, which
                        ' silently skips the remaining header assignments.
                        CType(clsCallReport.m_Report.ReportDefinition.ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

                        ' Uses the machine's current date and time, not mWorkingDate, formatted as
                        ' day/month/year and 24-hour hours:minutes.
                        CType(clsCallReport.m_Report.ReportDefinition.ReportObjects("Text48"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        ' The terminal number is appended after a slash; user "u1" on terminal 3
                        ' gives "User Id : u1/3".
                        CType(clsCallReport.m_Report.ReportDefinition.ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                        ' The title shows mExpDate, so the printed "as on" date is the expiry-date
                        ' argument rather than the working date.
                        CType(clsCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "New Deposit open as on date " & mExpDate.ToString("dd/MM/yyyy")
                    Catch ex As Exception

                    End Try

                    ' Reached only after a non-empty main result, whether or not the swallowed
                    ' binding and header steps succeeded.
                    blndata = True
                    GetDepCheckList = clsCallReport.m_Report
                End If

            End If

        Catch ex As Exception

            ' Failures outside the inner Try blocks, such as report loading or any of the five
            ' queries, are wrapped with the method name and g_modName and rethrown, so no partial
            ' report is returned.
            Throw LANVOVEXError(ex, "GetDepCheckList", g_modName, True)

        End Try

    End Function

End Class
