' Builds three Crystal Reports documents: a deposit history, a TDS tally and a
' below-minimum-balance list. Each builder has clsCallReport load a layout by numeric id into its
' m_Report, binds DataTables to the report's tables, then overwrites named header and footer text
' objects. Errors while setting labels are swallowed, and other errors are rethrown through
' LANVOVEXError with the method name and g_modName. GetMinBal fetches its own rows from a stored
' procedure, choosing the procedure by date and by DBType. The other two builders bind tables the
' caller supplies. Where a ByRef blndata flag exists, False with a Nothing result means there was
' no data, while a real failure throws.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.SqlClient

Partial Public Class ClsReport2 : Inherits clsCommon

#Region "GetDepositHistory"
    ''' <summary>
    ''' Returns the deposit history report with mMainrs bound to the main report and mSubrs to the
    ''' subreport. Only mMainrs is checked for rows, so an empty mSubrs still produces a report.
    ''' </summary>
    Public Function GetDepositHistory(ByRef blndata As Boolean, ByVal mMainrs As DataTable, ByVal mSubrs As DataTable, ByVal mStBranchcode As Integer, ByVal mEnBranchCode As Integer, ByVal mStDate As Date, ByVal mEnDate As Date, ByVal dblStAcNo As Long, ByVal dblEnAcNo As Long, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim m_Report As ReportDocument
        Dim objCallReport As clsCallReport
        Dim mintBrANCH As Long
        Dim mstrBranchAddress As String = ""
        Dim rsReport As New DataTable

        objCallReport = New clsCallReport
        Try
            ' An empty main table is reported through blndata = False and a Nothing result rather
            ' than an exception, so callers can tell "no data" from a failure.
            If mMainrs.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            m_Report = Nothing

            ' Layout id 175 is loaded into objCallReport.m_Report. If loading fails, Nothing is
            ' returned and blndata keeps the value the caller passed in.
            If objCallReport.GetReport(175, RptFileTypeEnum.CrystalReport, True) = False Then Return Nothing

            'setting the subreport datasource
            Try
                ' The subreport name must match the layout. Any exception in this inner Try is
                ' swallowed, so a missing subreport or text object leaves the report partly bound
                ' but still returned with blndata True.
                objCallReport.m_Report.Subreports("rptDepHistorySubReport").Database.Tables(0).SetDataSource(mSubrs)
                objCallReport.m_Report.Database.Tables(0).SetDataSource(mMainrs)


                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                ' The date shown is the working date passed in, while the time is the machine's
                ' current clock time formatted as HH:mm.
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtsystem"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                ' User and terminal are joined with " / ", e.g. userid "u1" and terminal 3 give
                ' "User Id : u1 / 3".
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "User Id : " & userid & " / " & terminalid
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Deposit History List As On Date " & mWorkingDate.ToString("dd/MM/yyyy")
                ' These labels pair the main report's table (mMainrs) with the active list and the
                ' subreport's table (mSubrs) with the closed list.
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text8"), TextObject).Text = "Active Deposit List"
                CType(objCallReport.m_Report.Subreports("rptDepHistorySubReport").ReportDefinition.Areas("ReportHeaderArea1").Sections(0).ReportObjects("text7"), TextObject).Text = "Close Deposit List"

            Catch ex As Exception
            End Try

            ' The flag is set True even if some labels above failed to be set.
            blndata = True
            GetDepositHistory = objCallReport.m_Report
            rsReport = Nothing
            objCallReport = Nothing
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepositHistory", g_modName, True)
        End Try
    End Function

#End Region

#Region "GetTdsTallyRep"
    ''' <summary>
    ''' Builds the TDS tally report from a caller-supplied table. There is no blndata flag and no
    ''' row-count check, so an empty table still yields a report.
    ''' </summary>
    Public Function GetTdsTallyRep(ByVal mMainrs As DataTable, ByVal curBalance As Decimal, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim m_Report As ReportDocument
        Dim objCallReport As New clsCallReport
        Dim mintBrANCH As Long
        Dim mstrBranchAddress As String = ""
        Dim rsReport As New DataTable

        Try

            m_Report = Nothing

            ' Exit Function here returns Nothing, because the function's return value has not been
            ' assigned yet.
            If objCallReport.GetReport(176, RptFileTypeEnum.CrystalReport, True) = False Then Exit Function

            objCallReport.m_Report.Database.Tables(0).SetDataSource(mMainrs)

            Try
                ' This layout is addressed through ReportDefinition.Sections(0) rather than named
                ' areas, so all four text objects must sit in the first section.
                CType(objCallReport.m_Report.ReportDefinition.Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                ' Unlike the deposit history, the system date here is today's date, not
                ' mWorkingDate, and user and terminal share the footer line.
                CType(objCallReport.m_Report.ReportDefinition.Sections(0).ReportObjects("txtsystem"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm") & " User Id : " & userid & " / " & terminalid
                CType(objCallReport.m_Report.ReportDefinition.Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "TDS Tally Report As On Date " & mWorkingDate.ToString("dd/MM/yyyy")
                ' curBalance is concatenated with default Decimal-to-string conversion and no
                ' format, e.g. 1234.5 gives "Closing Balance 1234.5".
                CType(objCallReport.m_Report.ReportDefinition.Sections(0).ReportObjects("Text11"), TextObject).Text = "Closing Balance " & curBalance
            Catch ex As Exception
            End Try

            GetTdsTallyRep = objCallReport.m_Report
            rsReport = Nothing
            objCallReport = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTdsTallyRep", g_modName, True)
        End Try
    End Function
#End Region

#Region "GetMinBal"
    ''' <summary>
    ''' Queries accounts below their minimum balance for varReportDate and binds them to layout 285.
    ''' The Finally block disposes the loaded report whenever blndata ends False, so only a
    ''' populated report escapes to the caller.
    ''' </summary>
    Public Function GetMinBal(ByRef blndata As Boolean, ByVal varReportDate As Date, ByVal VarWorkingDate As Date, ByVal lngLoginBranchCode As Integer, ByVal terminalid As Integer, ByVal userid As String, Optional ByVal mFBrCode As Integer = 0, Optional ByVal mToBrCode As Integer = 0, Optional ByVal splAcType As Int16 = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim rsRecptpayHdr As New DataTable
        Dim rsRecptPayDtl As New DataTable
        Dim rs As New DataTable
        Dim objCallReport As New clsCallReport
        Dim TmpQryStr As String
        Dim TmpQryStr1 As String
        Dim Pintflag As Integer
        Dim StrMainSql As String
        Dim TmpCondition As String = ""
        Dim TmpCondition1 As String = ""
        Dim TmpCondition2 As String = ""
        Dim PTmpBrowse As String
        Dim PDailyBrowse As String
        Dim StrReportRange As String
        Dim OraCmd As OracleClient.OracleCommand = Nothing
        Dim ObjCmpRemoveDailyint As New dMinBalanceAcMapping

        Dim rsRemovedailyInt As New DataTable
        Dim tmpRemoveDailyIntCond As String = ""
        Dim objrow As DataRow
        Try
            ' Every early Exit Function below returns Nothing because of this assignment.
            GetMinBal = Nothing

            StrReportRange = "Transaction Date : " & GetDateStringForSQL(varReportDate, False)

            ' For a non-HO login the SQL fragment restricts rows to the login branch, treats a
            ' null status as 0 and excludes status 9, and keeps base types 2 to 5. HO logins start
            ' with an empty fragment. The fragment begins with " and" so it can follow other
            ' conditions.
            If lngLoginBranchCode <> HOBRANCHCODE Then
                TmpCondition1 = "  and " & GetIsNullForSQL() & "(a.status,0) <> 9 and a.basetype in(2,3,4,5)  and a.branchcode = " & lngLoginBranchCode
            End If

            ' The layout is loaded before any query runs, so a load failure skips the database
            ' call entirely.
            If Not objCallReport.GetReport(285, RptFileTypeEnum.CrystalReport, True) Then
                Exit Function
            End If
            StrReportRange = "Balance Below Minimum Scroll " & StrReportRange
            ' Account type 71 adds an actype filter built from the dMinBalanceAcMapping list. Rows
            ' with codes 11 and 12 build "11,12,", which is trimmed to "11,12" and gives " and
            ' a.actype in (11,12)". An empty or failed lookup adds no filter, since errors here
            ' are swallowed.
            If splAcType = 71 Then
                Try
                    rsRemovedailyInt = ObjCmpRemoveDailyint.GetList()

                    If Not IsNothing(rsRemovedailyInt) Then
                        If rsRemovedailyInt.Rows.Count <> 0 Then
                            For Each objrow In rsRemovedailyInt.Rows
                                tmpRemoveDailyIntCond = tmpRemoveDailyIntCond & (objrow("actypecode") & ",")
                            Next
                            ' This trim is reached only when at least one row was appended, so the
                            ' string is never empty here.
                            tmpRemoveDailyIntCond = Left(tmpRemoveDailyIntCond, tmpRemoveDailyIntCond.Length - 1)
                            TmpCondition1 = TmpCondition1 & " and a.actype in (" & tmpRemoveDailyIntCond & ")"
                        Else
                            tmpRemoveDailyIntCond = ""
                        End If

                    End If

                Catch ex As Exception

                End Try
            End If
            ' A past report date uses the procedures that take a date parameter. When the report
            ' date equals the working date, the procedures without a date are used.
            If varReportDate <> VarWorkingDate Then

                ' On Oracle the rows come back through the io_cv1 ref-cursor output. Other
                ' databases use the SQL Server procedure with a return-value parameter.
                If DBType = DataBaseTypeEnum.Oracle Then
                    OraCmd = New OracleClient.OracleCommand
                    OraCmd.Parameters.Add("p_workingdate", OracleClient.OracleType.DateTime).Value = varReportDate
                    OraCmd.Parameters.Add("p_condparam", OracleClient.OracleType.VarChar).Value = TmpCondition1
                    OraCmd.Parameters.Add("p_branchcode", OracleClient.OracleType.Number).Value = mFBrCode
                    OraCmd.Parameters.Add("p_tobranchcode", OracleClient.OracleType.Number).Value = mToBrCode

                    OraCmd.Parameters.Add("io_cv1", OracleClient.OracleType.Cursor).Direction = ParameterDirection.Output

                    rs = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPMINBALNOTMANTNTWDT", OraCmd, 0)
                Else
                    ' VB array bounds are inclusive, so sqlparam(4) holds five parameters, indexes
                    ' 0 to 4.
                    Dim sqlparam(4) As SqlParameter

                    sqlparam(0) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, varReportDate, ParameterDirection.Input)
                    sqlparam(1) = GetDBParameterWithoutCMD("@CondParam ", System.Data.DbType.String, TmpCondition1, ParameterDirection.Input)
                    sqlparam(2) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mFBrCode, ParameterDirection.Input)
                    sqlparam(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                    sqlparam(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                    rs = OpenDataTableWithStoredProc("VSTL_REPEXCPMINBALNOTMANTNTWDT", sqlparam, False, 0, True)
                End If

            Else

                If DBType = DataBaseTypeEnum.Oracle Then
                    OraCmd = New OracleClient.OracleCommand

                    OraCmd.Parameters.Add("p_branchcode", OracleClient.OracleType.Number).Value = mFBrCode
                    OraCmd.Parameters.Add("p_condparam", OracleClient.OracleType.VarChar).Value = TmpCondition1
                    OraCmd.Parameters.Add("p_tobranchcode", OracleClient.OracleType.Number).Value = mToBrCode

                    OraCmd.Parameters.Add("io_cv1", OracleClient.OracleType.Cursor).Direction = ParameterDirection.Output

                    rs = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPMINBALNOTMANTWDT", OraCmd, 0)
                Else
                    ' Four parameters, indexes 0 to 3. This is the same set as the dated call
                    ' minus @WorkingDate.
                    Dim sqlparam(3) As SqlParameter

                    sqlparam(0) = GetDBParameterWithoutCMD("@CondParam ", System.Data.DbType.String, TmpCondition1, ParameterDirection.Input)
                    sqlparam(1) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mFBrCode, ParameterDirection.Input)
                    sqlparam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                    sqlparam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                    rs = OpenDataTableWithStoredProc("VSTL_REPEXCPMINBALNOTMANTWDT", sqlparam, False, 0, True)
                End If

            End If

            ' No rows sets blndata False. The Finally block then closes and disposes the report
            ' that was already loaded.
            If rs.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            Else


                objCallReport.m_Report.Database.Tables(0).SetDataSource(rs)

                Try
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = StrReportRange
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & userid & "/" & terminalid
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                Catch ex As Exception

                End Try

                ' blndata True makes the Finally block skip disposal, so the caller now owns the
                ' report. Clearing objCallReport afterwards is harmless because Finally checks
                ' blndata before touching it.
                blndata = True
                GetMinBal = objCallReport.m_Report
                objCallReport = Nothing

            End If


        Catch ex As Exception
            ' The flag is forced False before rethrowing, so Finally releases the report even when
            ' an exception escapes.
            blndata = False
            Throw LANVOVEXError(ex, "GetMinBal", g_modName, True)
        Finally
            ' Cleanup runs on every exit path. Close is wrapped in its own Try so that a Close
            ' failure does not stop Dispose and the reset of m_Report.
            If blndata = False Then
                If objCallReport.m_Report IsNot Nothing Then
                    Try
                        objCallReport.m_Report.Close()
                    Catch ex As Exception
                    End Try
                    objCallReport.m_Report.Dispose()
                    objCallReport.m_Report = Nothing
                    objCallReport = Nothing
                End If
            End If
        End Try
    End Function
#End Region

End Class
