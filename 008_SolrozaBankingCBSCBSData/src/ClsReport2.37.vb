' Builds Crystal Reports documents for three branch exception reports: cheque books issued or
' deleted, term deposits due for notice, and term-deposit liens noted or cancelled. Each function
' follows the same path. It loads a report template by id through clsCallReport, then runs a
' stored procedure chosen by the shared DBType setting. Oracle procedures return rows through an
' output cursor, while SQL Server procedures take a parameter array that ends with a return-value
' slot. Finally it binds the resulting DataTable to the report's first table and fills header text
' objects. The ByRef blndata flag tells the caller whether a populated report came back.
Imports System.Transactions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Partial Public Class ClsReport2
    Inherits clsCommon

#Region "Cheque Book Issue"
    ''' <summary>
    ''' Returns the loaded report when rows exist, or Nothing otherwise. A mintExceptionRep of 6
    ''' selects the issued procedure and 16 selects the deleted one. For any other value neither
    ''' query runs, and the template comes back with blndata True and no data bound.
    ''' </summary>
    Private Function GetChequeBookIssue(ByRef blndata As Boolean _
                                        , ByVal mintExceptionRep As Int16 _
                                        , ByVal mvrReportFor As Date _
                                        , ByVal mWorkingDate As Object _
                                        , ByVal mBranchCode As Integer _
                                        , ByVal userid As String _
                                        , ByVal terminalid As Integer _
                                        , Optional ByVal mToBrCode As Integer = 0) As ReportDocument

        Dim BlnGet As Boolean
        Dim objCallReports As clsCallReport

        objCallReports = New clsCallReport
        Dim OraCmd As OracleCommand
        Dim RecDt As New DataTable
        OraCmd = Nothing
        Try
            ' Pre-set so that every early Exit Function returns Nothing. If GetReport fails,
            ' blndata keeps whatever value the caller passed in.
            GetChequeBookIssue = Nothing
            ' Template 125 serves both the issued and deleted variants. Only the procedure and the
            ' title text differ between the two branches.
            BlnGet = objCallReports.GetReport(125, EnumClass.RptFileTypeEnum.PrimaryFile, True)
            If BlnGet = True Then
                If mintExceptionRep = 6 Then
                    ' If DBType is neither Oracle nor SqlServer, RecDt stays the empty table
                    ' created above, and the row check treats that as no data.
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        OraCmd = New OracleCommand
                        OraCmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        OraCmd.Parameters.Add("P_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        OraCmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        ' The Oracle procedure hands back its result set through this ref-cursor
                        ' output parameter, so the parameter must be added for the table to be
                        ' filled.
                        OraCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        RecDt = OpenDataTableWithSP_Oracle("VSTL_REPEXCPCHEQUEBOOKISSUED", OraCmd, 0)
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                        ' A bound of 3 gives four slots: three inputs and the @ReturnVal
                        ' return-value parameter.
                        Dim sqlparam(3) As SqlParameter
                        sqlparam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        sqlparam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        sqlparam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        sqlparam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        RecDt = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPCHEQUEBOOKISSUED", sqlparam, False, 0, True)
                    End If

                    ' An empty result sets blndata False before exiting. The Finally block then
                    ' closes and disposes the unused template.
                    If RecDt.Rows.Count <= 0 Then
                        blndata = False
                        GetChequeBookIssue = Nothing
                        Exit Function
                    End If
                    ' Binding to table 0 assumes the template has a single database table whose
                    ' fields match the procedure's columns.
                    objCallReports.m_Report.Database.Tables(0).SetDataSource(RecDt)

                    ' The header writes are guarded, so a template missing any of these named text
                    ' objects still produces a report with data.
                    Try
                        DirectCast(objCallReports.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                        ' Str puts a leading space before a non-negative number, which the Trim
                        ' removes. For example, user "ab " on terminal 7 prints "User Id : ab/7".
                        DirectCast(objCallReports.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtUser"), TextObject).Text = "User Id : " & Trim(userid) & "/" & Trim(Str(terminalid))
                        ' The title uses the report date with an abbreviated month name, which
                        ' follows the current culture. The system-date line below uses the machine
                        ' clock instead.
                        DirectCast(objCallReports.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Cheque Books Issued As On " & mvrReportFor.ToString("dd/MMM/yyyy")
                        DirectCast(objCallReports.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay
                    Catch ex As Exception
                    End Try
                ElseIf mintExceptionRep = 16 Then
                    ' Same parameters as the issued branch. Only the procedure name differs.
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        OraCmd = New OracleCommand
                        OraCmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        OraCmd.Parameters.Add("P_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        OraCmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        OraCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        RecDt = OpenDataTableWithSP_Oracle("VSTL_REPEXCPCHEQUEBOOKDELETED", OraCmd, 0)
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                        Dim sqlparam(3) As SqlParameter
                        sqlparam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        sqlparam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        sqlparam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        sqlparam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        RecDt = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPCHEQUEBOOKDELETED", sqlparam, False, 0, True)
                    End If
                    ' The deleted branch applies the same empty-result rule: blndata becomes False
                    ' and the Finally block releases the template.
                    If RecDt.Rows.Count <= 0 Then
                        blndata = False
                        GetChequeBookIssue = Nothing
                        Exit Function
                    End If
                    objCallReports.m_Report.Database.Tables(0).SetDataSource(RecDt)
                    Try
                        DirectCast(objCallReports.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                        ' Unlike the issued branch, userid and terminalid are concatenated without
                        ' trimming.
                        DirectCast(objCallReports.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtUser"), TextObject).Text = "User Id : " & userid & "/" & terminalid
                        DirectCast(objCallReports.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Cheque Books Deleted On " & mvrReportFor.ToString("dd/MMM/yyyy")
                        DirectCast(objCallReports.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay
                    Catch ex As Exception
                    End Try
                End If
            Else
                Exit Function
            End If

            ' Reached on success and also when mintExceptionRep matched neither 6 nor 16.
            blndata = True
            GetChequeBookIssue = objCallReports.m_Report

        Catch ex As Exception
            ' Set to False before rethrowing so that the Finally block disposes the report even
            ' when an exception occurs.
            blndata = False
            ' Wraps the exception with this function's name and g_modName and then throws the
            ' wrapped error.
            Throw LANVOVEXError(ex, "GetChequeBookIssue", g_modName, True)
        Finally
            ' Cleanup depends only on blndata. A successful call keeps the report alive because
            ' the caller now owns it.
            If blndata = False Then
                If objCallReports.m_Report IsNot Nothing Then
                    Try
                        ' Close is guarded separately, so a failure there does not stop Dispose
                        ' from running.
                        objCallReports.m_Report.Close()
                    Catch ex As Exception
                    End Try
                    objCallReports.m_Report.Dispose()
                    objCallReports.m_Report = Nothing
                    objCallReports = Nothing
                End If
            End If
        End Try
    End Function
#End Region
#Region "TD Notice "
    ''' <summary>
    ''' Loads template 24 and lists deposits whose notice is due. It queries by mExpDate but prints
    ''' mWorkingDate in the title. An empty result returns Nothing and leaves blndata as the caller
    ''' passed it.
    ''' </summary>
    Public Function GetTdNotice(ByRef blndata As Boolean _
                                , ByVal mBranchCode As Integer _
                                , ByVal mExpDate As Date _
                                , ByVal mWorkingDate As Date _
                                , ByVal userid As String _
                                , ByVal terminalid As Integer _
                                , Optional ByVal mToBrCode As Integer = 0) As ReportDocument
        Dim RecDt As New DataTable
        Dim ObjSql As SqlParameter()
        Dim BlnGet As Boolean
        Dim objCallReports As New clsCallReport
        Dim oraCmd As OracleCommand = Nothing
        Try
            GetTdNotice = Nothing
            BlnGet = objCallReports.GetReport(24, EnumClass.RptFileTypeEnum.PrimaryFile, True)
            If BlnGet = True Then
                Try
                    ' Here the labels are written before the data query, inside their own Try, so
                    ' a missing text object is ignored.
                    DirectCast(objCallReports.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBr"), TextObject).Text = gStrRepHeader
                    DirectCast(objCallReports.m_Report.ReportDefinition.Sections(1).ReportObjects("text7"), TextObject).Text = "Deposit list for notice to be send as on date " & mWorkingDate.ToString("dd/MM/yyyy")
                    ' The format "hh" is a 12-hour clock and no AM/PM marker is printed.
                    DirectCast(objCallReports.m_Report.ReportDefinition.Sections(1).ReportObjects("Text13"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("hh:mm:ss")
                    DirectCast(objCallReports.m_Report.ReportDefinition.Sections(1).ReportObjects("text14"), TextObject).Text = "User Id : " & userid & "/" & terminalid
                Catch ex As Exception
                End Try
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    oraCmd = New OracleCommand
                    oraCmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                    ' The procedure's working-date parameter receives the expiry date, not
                    ' mWorkingDate.
                    oraCmd.Parameters.Add("P_WorkingDate", OracleType.DateTime).Value = mExpDate
                    oraCmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                    oraCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                    RecDt = OpenDataTableWithSP_Oracle("VSTL_REPEXCPDepNoticetobeSent", oraCmd, 0)
                Else
                    ' Any non-Oracle DBType takes the SQL Server path. ReDim with bound 3
                    ' allocates four parameters, the last being the return value.
                    ReDim ObjSql(3)
                    ObjSql(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                    ' The SQL Server procedure names this date parameter @mvrReportFor, while the
                    ' Oracle procedure names it P_WorkingDate.
                    ObjSql(1) = GetDBParameterWithoutCMD("@mvrReportFor", System.Data.DbType.DateTime, mExpDate, ParameterDirection.Input)
                    ObjSql(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                    ObjSql(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                    RecDt = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositNoticetobeSent", ObjSql, False, 0, True)
                    ObjSql = Nothing
                End If
                If RecDt.Rows.Count <= 0 Then
                    ' This jumps past the rest of the Try to the label at the end. The Finally
                    ' block still runs, and the function returns Nothing without touching blndata.
                    GoTo CleanUp
                End If

                ' Rows are bound only after the labels, so the header is in place whether or not
                ' the data has arrived.
                objCallReports.m_Report.Database.Tables(0).SetDataSource(RecDt)

                blndata = True
                GetTdNotice = objCallReports.m_Report
            End If
            RecDt = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTdNotice", g_modName, True)
        Finally
            ' This clears only the local reference. The returned ReportDocument stays alive
            ' through the return value.
            objCallReports = Nothing
        End Try
CleanUp:
    End Function
#End Region
#Region "TD Lien"
    ''' <summary>
    ''' Loads template 23 and lists liens for mExpDate, filtered by mLienNotingCancel, which
    ''' defaults to 0. An empty result sets blndata False and returns Nothing.
    ''' </summary>
    Public Function GetTdLien(ByRef blndata As Boolean _
                              , ByVal mExpDate As Date _
                              , ByVal mBranchCode As Integer _
                              , ByVal userid As String _
                              , ByVal terminalid As Integer _
                              , Optional ByVal mLienNotingCancel As Integer = 0 _
                            , Optional ByVal mToBrCode As Integer = 0) As ReportDocument
        Dim objCallReports As New clsCallReport
        Dim BlnGet As Boolean
        Dim oraCmd As OracleCommand = Nothing
        Dim dtSource As New DataTable
        Dim objsql As SqlParameter()
        Dim objSqlServer As New clsSqlServer
        Dim mLienNotingCancell As Integer

        Try
            GetTdLien = Nothing
            ' The filter is copied into a local, and that local is what both database branches
            ' pass.
            mLienNotingCancell = mLienNotingCancel
            BlnGet = objCallReports.GetReport(23, EnumClass.RptFileTypeEnum.PrimaryFile, True)
            If BlnGet = True Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    oraCmd = New OracleCommand
                    oraCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                    oraCmd.Parameters.Add("p_workingdate", OracleType.DateTime).Value = mExpDate
                    ' Oracle receives the status as a VarChar, while SQL Server receives it as
                    ' Int32. Both get the same integer value.
                    oraCmd.Parameters.Add("p_Status", OracleType.VarChar).Value = mLienNotingCancell
                    oraCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                    oraCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                    dtSource = OpenDataTableWithSP_Oracle("VSTL_REPEXCPLIENNOTHING", oraCmd, 0)
                Else
                    ' A bound of 4 gives five slots here because of the extra status parameter.
                    ReDim objsql(4)
                    objsql(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                    objsql(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mExpDate, ParameterDirection.Input)
                    objsql(2) = GetDBParameterWithoutCMD("@Status", System.Data.DbType.Int32, mLienNotingCancell, ParameterDirection.Input)
                    objsql(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                    objsql(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                    dtSource = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPLIENNOTHING", objsql, False, 0, True)
                End If
                ' Unlike the cheque-book report, this function releases nothing on the empty path.
                ' It only clears the flag and the return value.
                If dtSource.Rows.Count <= 0 Then
                    blndata = False
                    GetTdLien = Nothing
                    Exit Function
                End If

                objCallReports.m_Report.Database.Tables(0).SetDataSource(dtSource)
                ' These label writes are not guarded. A missing text object raises an error that
                ' is wrapped by LANVOVEXError, and no report is returned.
                DirectCast(objCallReports.m_Report.ReportDefinition.Sections(1).ReportObjects("Text20"), TextObject).Text = gStrRepHeader
                ' The title shows the queried date in day/month/year order.
                DirectCast(objCallReports.m_Report.ReportDefinition.Sections(1).ReportObjects("text2"), TextObject).Text = "Lien noted/cancell for the date " & mExpDate.ToString("dd/MM/yyyy")
                DirectCast(objCallReports.m_Report.ReportDefinition.Sections(1).ReportObjects("text7"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("hh:mm:ss")
                DirectCast(objCallReports.m_Report.ReportDefinition.Sections(1).ReportObjects("Text12"), TextObject).Text = "User Id : " & userid & "/" & terminalid
                ' Reached only after all four labels have been written successfully.
                blndata = True
                GetTdLien = objCallReports.m_Report

            End If
            ' Only local references are cleared here. If GetReport failed, the function returns
            ' Nothing and leaves blndata unchanged.
            dtSource = Nothing
            objCallReports = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTdLien", g_modName, True)
        End Try
    End Function
#End Region
End Class
