' Produces a Crystal Reports document that lists unauthorised new accounts, working against Oracle
' or SQL Server according to DBType. It first loads the layout through clsCallReport. It then
' fills each subreport in turn from its own stored procedure, giving an empty result a single
' placeholder row before binding it. Next it sets the header and footer texts, copies the selected
' accounts with their looked-up descriptions into a uniquely named staging table, and passes that
' table's name to the main procedure, whose rows feed the main report. The layout must be loaded
' before its report type can be sent to the procedures, and the staging table must exist before
' the main procedure runs; the Finally block drops it afterwards. The report object is shared
' through objCall.m_Report, and the ByRef blnData decides whether Finally closes that report or
' leaves it open for the caller.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient
Partial Public Class ClsReport2
    Inherits clsCommon

#Region " New Account Opening Report"

    ''' <summary>
    ''' Builds the new account opening report for unauthorised accounts. Accounts are selected by
    ''' account range, or by opening date when mExceptionReport is True, and limited to one branch
    ''' unless mBranchCode is head office. blnData is set to False when the main data is empty, and
    ''' True when the report is returned.
    ''' </summary>
    Public Function GetNewAccountOpenHD( _
            ByRef blnData As Boolean, _
            ByVal mBranchCode As Integer, _
            ByVal userid As String, _
            ByVal terminalid As Integer, _
            Optional ByVal mStartAcNo As Long = 0, _
            Optional ByVal mEndAcNo As Long = 0, _
            Optional ByVal mLoanRepayment As Short = 0, _
            Optional ByVal mWorkingDate As Date = #12:00:00 AM#, _
            Optional ByVal mExceptionReport As Boolean = False, _
            Optional ByVal mExceptionDate As Date = #12:00:00 AM#, _
            Optional ByVal showsecondDate As Boolean = False, _
            Optional ByVal mToBrCode As Integer = 0, Optional ByVal pBaseType As Short = 0 _
            ) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' objCall carries the loaded layout in m_Report and the layout's report type in
        ' mByteReportType. Every later step reads one or both of them, and the Finally block
        ' releases m_Report through objCall when the report is not handed back.
        Dim objCall As New clsCallReport
        Dim clssql As New clsSqlServer
        ' SqlCmd is replaced by a fresh OracleCommand before each Oracle fetch. On SQL Server it
        ' stays Nothing, and SqlParameters carries the parameters instead.
        Dim SqlCmd As OracleCommand = Nothing
        ' strSecondTable is declared before the Try block so that the Finally block can still read
        ' it, because a variable declared inside Try is out of scope in Finally.
        Dim strSecondTable As String = ""
        ' SqlParameters is declared without a size and is given one with ReDim just before each
        ' SQL Server call, because the procedures take different numbers of parameters.
        Dim SqlParameters() As SqlClient.SqlParameter
        ' Each of these tables starts empty. It is then replaced by the table a procedure returns
        ' or, for the two loan tables when the base type is not 5, by a table built in this
        ' function.
        Dim dtbLimitDetails As New DataTable
        Dim dtbSuretyDetails As New DataTable
        Dim dtbJointname As New DataTable
        Dim dtbNominee As New DataTable
        Dim dtbSignatories As New DataTable
        Dim dtbGuardian As New DataTable
        Dim dtbRemarks As New DataTable
        Dim dtbLoanDetail As New DataTable
        Dim dtbLoanRepayment As New DataTable
        Dim dtbAllBranchData As New DataTable
        ' Every step that can fail sits inside this Try, so the Finally block always gets the
        ' chance to drop the staging table and to release the report when it is not returned.
        Try
            Dim strQuery As String
            Dim strDateRegion As String = ""
            Dim strCondi As String
            Dim strTemp As String
            Dim strLangNm As String
            Dim sRenewalDateCondition As String = ""
            Dim GracePeriod As Integer
            Dim objParm As dBankParameters
            Dim strStatusAlertMsg As String
            Dim strBranchAlertMsg As String
            Dim strRenewalAlertParamVal As String
            ' rw, rwTemp, rwTemp1 and rwTemp2 are reused for the placeholder rows. A row made by
            ' NewRow can be added only to the table that created it, so each variable is refilled
            ' from the current table before it is used.
            Dim rw As DataRow
            Dim rwTemp As DataRow
            Dim rwTemp1 As DataRow
            Dim rwTemp2 As DataRow
            ' The result stays Nothing on every path that does not reach the end of the Try block.
            GetNewAccountOpenHD = Nothing
            strStatusAlertMsg = ""
            strBranchAlertMsg = ""
            strRenewalAlertParamVal = ""
            ' objParm is read again later, when the limit-details parameters are built.
            objParm = New dBankParameters()
            If objParm.CheckDPRenewal = True Then
                GracePeriod = objParm.GetLimitGracePeriod
                If DBType = DataBaseTypeEnum.Oracle Then
                    sRenewalDateCondition = " and (" _
                     & "renewaldate" _
                     & " + " & GracePeriod _
                     & ") >='" & GetDateStringForSQL(mWorkingDate, False) & "' "
                Else
                    sRenewalDateCondition = " and DATEADD(day," _
                     & "" & GracePeriod _
                     & ",renewaldate) >='" & GetDateStringForSQL(mWorkingDate, False) & "' "
                End If
            End If
            ' GetReport loads the layout into objCall.m_Report. When it fails, the function
            ' returns Nothing and leaves blnData unchanged.
            If objCall.GetReport(ReportId.NewAccountOpeningHD, RptFileTypeEnum.MainReport, True) = True Then
                ' The region date is added to the title only when the caller asks for it and the
                ' layout's report type is not 2.
                If showsecondDate = True And objCall.mByteReportType <> 2 Then
                    ' GetRegionDateString is called here with fixed arguments, True and 1. Its
                    ' result, wrapped in parentheses, is appended to the title text set further
                    ' down. With showsecondDate False or report type 2, the title shows only the
                    ' working date.
                    strDateRegion = " ( " & GetRegionDateString(mWorkingDate, True, 1) & " ) "
                End If
                If mExceptionReport = False Then
                    strCondi = " where acno between " & mStartAcNo & " and " & mEndAcNo & " and "
                Else
                    strCondi = " where "
                End If
                If mBranchCode <> HOBRANCHCODE Then
                    strTemp = " branchcode =" & mBranchCode
                Else
                    strTemp = ""
                End If

                ' On Oracle, each procedure returns its rows through the io_cv1 output cursor. A
                ' new command is created for every fetch because each procedure takes its own
                ' parameter list.
                If DBType = DataBaseTypeEnum.Oracle Then
                    SqlCmd = New OracleCommand
                    ' Boolean options are sent as 1 or 0 numbers on both databases.
                    SqlCmd.Parameters.Add("p_ExceptionReport", OracleType.Number).Value = IIf(mExceptionReport = True, 1, 0)
                    SqlCmd.Parameters.Add("p_BranchCode", OracleType.Number).Value = mBranchCode
                    SqlCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = IIf(showsecondDate = True, 1, 0)
                    ' mByteReportType is read from objCall, so these parameter lists can only be
                    ' built after GetReport has succeeded. The same value goes to every procedure
                    ' that takes a report type.
                    SqlCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = objCall.mByteReportType
                    ' The account range is sent even when mExceptionReport is True. The procedure
                    ' receives both the range and the flag.
                    SqlCmd.Parameters.Add("p_StAcno", OracleType.Number).Value = mStartAcNo
                    SqlCmd.Parameters.Add("p_EnAcno", OracleType.Number).Value = mEndAcNo
                    SqlCmd.Parameters.Add("p_TOBranchCode", OracleType.Number).Value = mToBrCode
                    SqlCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                    ' The placeholder step below writes BranchCode and acno into this table, so
                    ' the procedure's cursor must return columns with those names. Otherwise the
                    ' assignment throws and the error reaches the outer handler.
                    dtbJointname = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPNewAcOpnSubJntNm", SqlCmd, 0)
                Else
                    ' ReDim with 7 gives eight elements, indexes 0 to 7. The last one receives the
                    ' procedure's return value.
                    ReDim SqlParameters(7)
                    ' Each parameter name must match the SQL Server procedure's own parameter
                    ' names. Adding or removing a parameter on the procedure also means changing
                    ' the ReDim size and the index of the return value.
                    SqlParameters(0) = GetDBParameterWithoutCMD("@ExceptionReport", System.Data.DbType.Int32, IIf(mExceptionReport = True, 1, 0), ParameterDirection.Input)
                    SqlParameters(1) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                    SqlParameters(2) = GetDBParameterWithoutCMD("@ShowSecondDate", System.Data.DbType.Int32, IIf(showsecondDate = True, 1, 0), ParameterDirection.Input)
                    SqlParameters(3) = GetDBParameterWithoutCMD("@ByteReportType", System.Data.DbType.Int32, objCall.mByteReportType, ParameterDirection.Input)
                    ' Account numbers are sent as Double. A Double holds every whole number up to
                    ' 9,007,199,254,740,992 exactly, so Long values in that range, including
                    ' 9999999999999, arrive unchanged.
                    SqlParameters(4) = GetDBParameterWithoutCMD("@StAcno", System.Data.DbType.Double, mStartAcNo, ParameterDirection.Input)
                    SqlParameters(5) = GetDBParameterWithoutCMD("@EnAcno", System.Data.DbType.Double, mEndAcNo, ParameterDirection.Input)
                    SqlParameters(6) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                    SqlParameters(7) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                    ' The SQL Server procedure name differs from the Oracle one, but the same
                    ' subreport consumes the table from either, so both must return the columns
                    ' the layout reads.
                    dtbJointname = OpenDataTableWithStoredProc("VSTL_REPEXCPNewAcOpeningSubJointName", SqlParameters, False, 0, True)
                End If
                ' The array is cleared so the next fetch builds a fresh list with its own size.
                SqlParameters = Nothing
                ' The count check only skips layouts that have no subreports at all. A layout that
                ' has subreports but none with this name raises an error on the lookup, and that
                ' error reaches the outer handler.
                If objCall.m_Report.Subreports.Count > 0 Then
                    ' The subreport is looked up by its name each time it is used, so this name
                    ' must match the layout exactly. IsSubreport must be True for the binding
                    ' below to run.
                    If objCall.m_Report.Subreports("rptJointNames").IsSubreport = True Then
                        ' An empty result is given one placeholder row so the subreport always
                        ' receives at least one row. The row links to no printed account as long
                        ' as no real account number equals 9999999999999. The same pattern is used
                        ' for every subreport below.
                        If dtbJointname.Rows.Count = 0 Then
                            rwTemp = dtbJointname.NewRow
                            ' Only BranchCode and acno are filled in the placeholder. Every other
                            ' column stays DBNull, so layout fields other than these print nothing
                            ' for that row.
                            rwTemp("BranchCode") = HOBRANCHCODE
                            ' 9999999999999 does not fit in an Integer, so Visual Basic types this
                            ' literal as Long.
                            rwTemp("acno") = 9999999999999
                            dtbJointname.Rows.Add(rwTemp)
                        End If
                        ' Only the subreport's first table, Tables(0), is bound, so this
                        ' subreport's layout must draw its data from a single table.
                        objCall.m_Report.Subreports("rptJointNames").Database.Tables(0).SetDataSource(dtbJointname)
                    End If
                End If

                ' The guardian, signatory, remarks and surety procedures take five inputs, without
                ' the date-display and report-type parameters. Each list must match its own
                ' procedure.
                If DBType = DataBaseTypeEnum.Oracle Then
                    SqlCmd = New OracleCommand
                    SqlCmd.Parameters.Add("p_ExceptionReport", OracleType.Number).Value = IIf(mExceptionReport = True, 1, 0)
                    SqlCmd.Parameters.Add("p_BranchCode", OracleType.Number).Value = mBranchCode
                    SqlCmd.Parameters.Add("p_StAcno", OracleType.Number).Value = mStartAcNo
                    SqlCmd.Parameters.Add("p_EnAcno", OracleType.Number).Value = mEndAcNo
                    SqlCmd.Parameters.Add("p_TOBranchCode", OracleType.Number).Value = mToBrCode
                    SqlCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                    ' Guardian rows go into dtbGuardian. If it is empty, it gets its placeholder
                    ' through rwTemp1 below.
                    dtbGuardian = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPNewAcOpnSubGuard", SqlCmd, 0)
                Else
                    ' ReDim SqlParameters(5) gives six elements: five inputs at indexes 0 to 4,
                    ' and the return value at index 5.
                    ReDim SqlParameters(5)
                    SqlParameters(0) = GetDBParameterWithoutCMD("@ExceptionReport", System.Data.DbType.Int32, IIf(mExceptionReport = True, 1, 0), ParameterDirection.Input)
                    SqlParameters(1) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                    SqlParameters(2) = GetDBParameterWithoutCMD("@StAcno", System.Data.DbType.Double, mStartAcNo, ParameterDirection.Input)
                    SqlParameters(3) = GetDBParameterWithoutCMD("@EnAcno", System.Data.DbType.Double, mEndAcNo, ParameterDirection.Input)
                    SqlParameters(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                    SqlParameters(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                    ' The guardian result is used only if the layout has subreports. Otherwise the
                    ' fetched table is simply discarded.
                    dtbGuardian = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPNewAcOpeningSubguardian", SqlParameters, False, 0, True)
                End If
                SqlParameters = Nothing
                If objCall.m_Report.Subreports.Count > 0 Then
                    If objCall.m_Report.Subreports("RptGuardian").IsSubreport = True Then
                        If dtbGuardian.Rows.Count = 0 Then
                            rwTemp1 = dtbGuardian.NewRow
                            rwTemp1("BranchCode") = HOBRANCHCODE
                            rwTemp1("acno") = 9999999999999
                            ' rwTemp1 serves only this guardian placeholder, so no other step
                            ' depends on its value.
                            dtbGuardian.Rows.Add(rwTemp1)
                        End If
                        ' Binding happens after the placeholder has been added, so the subreport
                        ' never receives an empty guardian table.
                        objCall.m_Report.Subreports("RptGuardian").Database.Tables(0).SetDataSource(dtbGuardian)
                    End If
                End If
                If DBType = DataBaseTypeEnum.Oracle Then
                    SqlCmd = New OracleCommand
                    SqlCmd.Parameters.Add("p_ExceptionReport", OracleType.Number).Value = IIf(mExceptionReport = True, 1, 0)
                    SqlCmd.Parameters.Add("p_BranchCode", OracleType.Number).Value = mBranchCode
                    SqlCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = IIf(showsecondDate = True, 1, 0)
                    SqlCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = objCall.mByteReportType
                    SqlCmd.Parameters.Add("p_StAcno", OracleType.Number).Value = mStartAcNo
                    SqlCmd.Parameters.Add("p_EnAcno", OracleType.Number).Value = mEndAcNo
                    SqlCmd.Parameters.Add("p_TOBranchCode", OracleType.Number).Value = mToBrCode
                    SqlCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                    ' The nominee procedure takes the same seven Oracle inputs as the joint-name
                    ' one, including the date-display flag and the report type.
                    dtbNominee = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPNewAcOpnSubNom", SqlCmd, 0)
                Else
                    ' Seven inputs plus the return value need eight elements, so the array is
                    ' sized with 7.
                    ReDim SqlParameters(7)
                    SqlParameters(0) = GetDBParameterWithoutCMD("@ExceptionReport", System.Data.DbType.Int32, IIf(mExceptionReport = True, 1, 0), ParameterDirection.Input)
                    SqlParameters(1) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                    SqlParameters(2) = GetDBParameterWithoutCMD("@ShowSecondDate", System.Data.DbType.Int32, IIf(showsecondDate = True, 1, 0), ParameterDirection.Input)
                    SqlParameters(3) = GetDBParameterWithoutCMD("@ByteReportType", System.Data.DbType.Int32, objCall.mByteReportType, ParameterDirection.Input)
                    SqlParameters(4) = GetDBParameterWithoutCMD("@StAcno", System.Data.DbType.Double, mStartAcNo, ParameterDirection.Input)
                    SqlParameters(5) = GetDBParameterWithoutCMD("@EnAcno", System.Data.DbType.Double, mEndAcNo, ParameterDirection.Input)
                    SqlParameters(6) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                    SqlParameters(7) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                    dtbNominee = OpenDataTableWithStoredProc("VSTL_REPEXCPNewAcOpeningSubNominees", SqlParameters, False, 0, True)
                End If
                SqlParameters = Nothing
                If objCall.m_Report.Subreports.Count > 0 Then
                    ' Nominee rows are bound to rptNominees. Their placeholder uses rwTemp2, which
                    ' is reused later for the limit-details placeholder.
                    If objCall.m_Report.Subreports("rptNominees").IsSubreport = True Then
                        If dtbNominee.Rows.Count = 0 Then
                            rwTemp2 = dtbNominee.NewRow
                            rwTemp2("BranchCode") = HOBRANCHCODE
                            rwTemp2("acno") = 9999999999999
                            dtbNominee.Rows.Add(rwTemp2)
                        End If

                        objCall.m_Report.Subreports("rptNominees").Database.Tables(0).SetDataSource(dtbNominee)
                    End If

                End If
                If DBType = DataBaseTypeEnum.Oracle Then
                    SqlCmd = New OracleCommand
                    SqlCmd.Parameters.Add("p_ExceptionReport", OracleType.Number).Value = IIf(mExceptionReport = True, 1, 0)
                    SqlCmd.Parameters.Add("p_BranchCode", OracleType.Number).Value = mBranchCode
                    SqlCmd.Parameters.Add("p_StAcno", OracleType.Number).Value = mStartAcNo
                    SqlCmd.Parameters.Add("p_EnAcno", OracleType.Number).Value = mEndAcNo
                    SqlCmd.Parameters.Add("p_TOBranchCode", OracleType.Number).Value = mToBrCode
                    SqlCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                    ' Signatories use the five-input list, the same one as guardians.
                    dtbSignatories = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPNewAcOpnSubSign", SqlCmd, 0)
                Else
                    ReDim SqlParameters(5)
                    SqlParameters(0) = GetDBParameterWithoutCMD("@ExceptionReport", System.Data.DbType.Int32, IIf(mExceptionReport = True, 1, 0), ParameterDirection.Input)
                    SqlParameters(1) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                    SqlParameters(2) = GetDBParameterWithoutCMD("@StAcno", System.Data.DbType.Double, mStartAcNo, ParameterDirection.Input)
                    SqlParameters(3) = GetDBParameterWithoutCMD("@EnAcno", System.Data.DbType.Double, mEndAcNo, ParameterDirection.Input)
                    SqlParameters(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                    SqlParameters(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                    ' The signatory table must also contain BranchCode and acno, because the
                    ' placeholder writes both.
                    dtbSignatories = OpenDataTableWithStoredProc("VSTL_REPEXCPNewAcOpeningSubSignatories", SqlParameters, False, 0, True)
                End If
                SqlParameters = Nothing
                If objCall.m_Report.Subreports.Count > 0 Then
                    If objCall.m_Report.Subreports("rptSignatories").IsSubreport = True Then
                        If dtbSignatories.Rows.Count = 0 Then
                            ' From this placeholder on, rw is the row variable used, except for
                            ' the limit and surety steps.
                            rw = dtbSignatories.NewRow
                            rw("BranchCode") = HOBRANCHCODE
                            rw("acno") = 9999999999999
                            dtbSignatories.Rows.Add(rw)
                        End If
                        ' The signatory subreport is bound regardless of how many real rows came
                        ' back, because the placeholder has already guaranteed at least one.
                        objCall.m_Report.Subreports("rptSignatories").Database.Tables(0).SetDataSource(dtbSignatories)
                    End If
                End If
                If DBType = DataBaseTypeEnum.Oracle Then
                    SqlCmd = New OracleCommand
                    SqlCmd.Parameters.Add("p_ExceptionReport", OracleType.Number).Value = IIf(mExceptionReport = True, 1, 0)
                    SqlCmd.Parameters.Add("p_BranchCode", OracleType.Number).Value = mBranchCode
                    SqlCmd.Parameters.Add("p_StAcno", OracleType.Number).Value = mStartAcNo
                    SqlCmd.Parameters.Add("p_EnAcno", OracleType.Number).Value = mEndAcNo
                    SqlCmd.Parameters.Add("p_TOBranchCode", OracleType.Number).Value = mToBrCode
                    SqlCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                    ' Remarks also use the five-input list, without the date flag or report type.
                    dtbRemarks = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPNewAcOpnSubRem", SqlCmd, 0)
                Else
                    ReDim SqlParameters(5)
                    SqlParameters(0) = GetDBParameterWithoutCMD("@ExceptionReport", System.Data.DbType.Int32, IIf(mExceptionReport = True, 1, 0), ParameterDirection.Input)
                    SqlParameters(1) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                    SqlParameters(2) = GetDBParameterWithoutCMD("@StAcno", System.Data.DbType.Double, mStartAcNo, ParameterDirection.Input)
                    SqlParameters(3) = GetDBParameterWithoutCMD("@EnAcno", System.Data.DbType.Double, mEndAcNo, ParameterDirection.Input)
                    SqlParameters(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                    SqlParameters(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                    dtbRemarks = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPNewAcOpeningSubRemarks", SqlParameters, False, 0, True)
                End If
                SqlParameters = Nothing
                If objCall.m_Report.Subreports.Count > 0 Then
                    If objCall.m_Report.Subreports("rptRemarks").IsSubreport = True Then
                        ' The remarks placeholder follows the same rule as the others, with head
                        ' office as the branch and 9999999999999 as the account.
                        If dtbRemarks.Rows.Count = 0 Then
                            rw = dtbRemarks.NewRow
                            rw("BranchCode") = HOBRANCHCODE
                            rw("acno") = 9999999999999
                            dtbRemarks.Rows.Add(rw)
                        End If
                        objCall.m_Report.Subreports("rptRemarks").Database.Tables(0).SetDataSource(dtbRemarks)
                    End If
                End If

                ' Loan details and repayments are fetched only for base type 5. For every other
                ' base type, both subreports get a locally built single placeholder row instead.
                If pBaseType = 5 Then
                    If DBType = DataBaseTypeEnum.Oracle Then
                        SqlCmd = New OracleCommand
                        SqlCmd.Parameters.Add("p_ExceptionReport", OracleType.Number).Value = IIf(mExceptionReport = True, 1, 0)
                        SqlCmd.Parameters.Add("p_BranchCode", OracleType.Number).Value = mBranchCode
                        SqlCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = IIf(showsecondDate = True, 1, 0)
                        SqlCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = objCall.mByteReportType
                        SqlCmd.Parameters.Add("p_StAcno", OracleType.Number).Value = mStartAcNo
                        SqlCmd.Parameters.Add("p_EnAcno", OracleType.Number).Value = mEndAcNo
                        SqlCmd.Parameters.Add("p_TOBranchCode", OracleType.Number).Value = mToBrCode
                        SqlCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        ' For base type 5, loan details are fetched with the seven-input list,
                        ' which includes the date flag and the report type.
                        dtbLoanDetail = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPNewAcOpnSublndtl", SqlCmd, 0)
                    Else
                        ReDim SqlParameters(7)
                        SqlParameters(0) = GetDBParameterWithoutCMD("@ExceptionReport", System.Data.DbType.Int32, IIf(mExceptionReport = True, 1, 0), ParameterDirection.Input)
                        SqlParameters(1) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SqlParameters(2) = GetDBParameterWithoutCMD("@ShowSecondDate", System.Data.DbType.Int32, IIf(showsecondDate = True, 1, 0), ParameterDirection.Input)
                        SqlParameters(3) = GetDBParameterWithoutCMD("@ByteReportType", System.Data.DbType.Int32, objCall.mByteReportType, ParameterDirection.Input)
                        SqlParameters(4) = GetDBParameterWithoutCMD("@StAcno", System.Data.DbType.Double, mStartAcNo, ParameterDirection.Input)
                        SqlParameters(5) = GetDBParameterWithoutCMD("@EnAcno", System.Data.DbType.Double, mEndAcNo, ParameterDirection.Input)
                        SqlParameters(6) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SqlParameters(7) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        dtbLoanDetail = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPNewAcOpeningSubloandetails", SqlParameters, False, 0, True)
                    End If
                    SqlParameters = Nothing
                    If objCall.m_Report.Subreports.Count > 0 Then
                        ' RptLoanDetails is bound here only for base type 5. The other branch
                        ' binds the same subreport to a table built in code, so the subreport gets
                        ' a data source in both cases when it exists.
                        If objCall.m_Report.Subreports("RptLoanDetails").IsSubreport = True Then
                            If dtbLoanDetail.Rows.Count = 0 Then
                                rw = dtbLoanDetail.NewRow
                                rw("BranchCode") = HOBRANCHCODE
                                rw("acno") = 9999999999999
                                ' The loan placeholder also sets installmenttype, principle and
                                ' prinamt to 0, so these fields are not null in the layout.
                                rw("installmenttype") = 0
                                rw("principle") = 0
                                rw("prinamt") = 0
                                dtbLoanDetail.Rows.Add(rw)
                            End If
                            ' The bound table holds either the procedure's rows or the placeholder
                            ' with zeroed loan fields.
                            objCall.m_Report.Subreports("RptLoanDetails").Database.Tables(0).SetDataSource(dtbLoanDetail)
                        End If
                    End If
                    If DBType = DataBaseTypeEnum.Oracle Then
                        SqlCmd = New OracleCommand
                        SqlCmd.Parameters.Add("p_ExceptionReport", OracleType.Number).Value = IIf(mExceptionReport = True, 1, 0)
                        SqlCmd.Parameters.Add("p_BranchCode", OracleType.Number).Value = mBranchCode
                        SqlCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = IIf(showsecondDate = True, 1, 0)
                        SqlCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = objCall.mByteReportType
                        SqlCmd.Parameters.Add("p_StAcno", OracleType.Number).Value = mStartAcNo
                        SqlCmd.Parameters.Add("p_EnAcno", OracleType.Number).Value = mEndAcNo
                        SqlCmd.Parameters.Add("p_TOBranchCode", OracleType.Number).Value = mToBrCode
                        SqlCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        ' Loan repayments use the same seven inputs as loan details.
                        dtbLoanRepayment = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPNewAcOpSublnrepay", SqlCmd, 0)
                    Else
                        ReDim SqlParameters(7)
                        SqlParameters(0) = GetDBParameterWithoutCMD("@ExceptionReport", System.Data.DbType.Int32, IIf(mExceptionReport = True, 1, 0), ParameterDirection.Input)
                        SqlParameters(1) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SqlParameters(2) = GetDBParameterWithoutCMD("@ShowSecondDate", System.Data.DbType.Int32, IIf(showsecondDate = True, 1, 0), ParameterDirection.Input)
                        SqlParameters(3) = GetDBParameterWithoutCMD("@ByteReportType", System.Data.DbType.Int32, objCall.mByteReportType, ParameterDirection.Input)
                        SqlParameters(4) = GetDBParameterWithoutCMD("@StAcno", System.Data.DbType.Double, mStartAcNo, ParameterDirection.Input)
                        SqlParameters(5) = GetDBParameterWithoutCMD("@EnAcno", System.Data.DbType.Double, mEndAcNo, ParameterDirection.Input)
                        SqlParameters(6) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SqlParameters(7) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        dtbLoanRepayment = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPNewAcOpeningSubloanrepayment", SqlParameters, False, 0, True)
                    End If
                    SqlParameters = Nothing
                    If objCall.m_Report.Subreports.Count > 0 Then
                        If objCall.m_Report.Subreports("RptLoanRepayment").IsSubreport = True Then
                            ' Unlike the loan details placeholder, the repayment placeholder sets
                            ' only BranchCode and acno.
                            If dtbLoanRepayment.Rows.Count = 0 Then
                                rw = dtbLoanRepayment.NewRow
                                rw("BranchCode") = HOBRANCHCODE
                                rw("acno") = 9999999999999
                                dtbLoanRepayment.Rows.Add(rw)
                            End If
                            objCall.m_Report.Subreports("RptLoanRepayment").Database.Tables(0).SetDataSource(dtbLoanRepayment)
                        End If
                    End If
                Else
                    ' Each of the two loan subreports is checked on its own. Once the layout has
                    ' any subreports, looking up a missing name still throws, and that error
                    ' reaches the outer handler.
                    If objCall.m_Report.Subreports.Count > 0 Then
                        If objCall.m_Report.Subreports("RptLoanDetails").IsSubreport = True Then
                            ' This table is built by hand with only the columns the placeholder
                            ' fills. AcNo and BranchCode are the link fields, and the three loan
                            ' fields are set to 0 as in the fetched case.
                            dtbLoanDetail = New DataTable
                            ' The column is named AcNo, but the rows write acno. DataTable looks
                            ' up columns by name without regard to case when only one column
                            ' matches, so both names refer to the same column.
                            dtbLoanDetail.Columns.Add(New DataColumn("AcNo", GetType(Long)))
                            dtbLoanDetail.Columns.Add(New DataColumn("BranchCode", GetType(Integer)))
                            dtbLoanDetail.Columns.Add(New DataColumn("installmenttype", GetType(Short)))
                            ' principle and prinamt are typed Short here. Only the placeholder
                            ' row, with 0 in both, is ever written to this table.
                            dtbLoanDetail.Columns.Add(New DataColumn("principle", GetType(Short)))
                            dtbLoanDetail.Columns.Add(New DataColumn("prinamt", GetType(Short)))
                            rw = dtbLoanDetail.NewRow
                            rw("acno") = 9999999999999
                            rw("BranchCode") = HOBRANCHCODE
                            rw("installmenttype") = 0
                            rw("principle") = 0
                            rw("prinamt") = 0
                            dtbLoanDetail.Rows.Add(rw)

                            ' This table replaces the empty dtbLoanDetail declared at the top. For
                            ' any base type other than 5, the subreport therefore receives no real
                            ' loan rows, only this single row.
                            objCall.m_Report.Subreports("RptLoanDetails").Database.Tables(0).SetDataSource(dtbLoanDetail)
                        End If
                    End If
                    If objCall.m_Report.Subreports.Count > 0 Then
                        If objCall.m_Report.Subreports("RptLoanRepayment").IsSubreport = True Then
                            ' The repayment placeholder needs only the AcNo and BranchCode
                            ' columns.
                            dtbLoanRepayment = New DataTable
                            ' The types match the loan details placeholder. Long is needed for the
                            ' account number, because 9999999999999 does not fit in an Integer,
                            ' and Integer is used for the branch code.
                            dtbLoanRepayment.Columns.Add(New DataColumn("AcNo", GetType(Long)))
                            dtbLoanRepayment.Columns.Add(New DataColumn("BranchCode", GetType(Integer)))
                            rw = dtbLoanRepayment.NewRow
                            rw("acno") = 9999999999999
                            rw("BranchCode") = HOBRANCHCODE
                            dtbLoanRepayment.Rows.Add(rw)
                            ' The repayment subreport is bound to this one-row table, so no
                            ' repayment procedure is called for base types other than 5.
                            objCall.m_Report.Subreports("RptLoanRepayment").Database.Tables(0).SetDataSource(dtbLoanRepayment)

                        End If
                    End If

                End If

                ' The limit-details procedure takes the longest parameter list of any fetch here:
                ' the common inputs plus the DP renewal flag and the working date.
                If DBType = DataBaseTypeEnum.Oracle Then
                    SqlCmd = New OracleCommand
                    SqlCmd.Parameters.Add("p_ExceptionReport", OracleType.Number).Value = IIf(mExceptionReport = True, 1, 0)
                    SqlCmd.Parameters.Add("p_BranchCode", OracleType.Number).Value = mBranchCode
                    SqlCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = IIf(showsecondDate = True, 1, 0)
                    SqlCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = objCall.mByteReportType
                    SqlCmd.Parameters.Add("p_StAcno", OracleType.Number).Value = mStartAcNo
                    SqlCmd.Parameters.Add("p_EnAcno", OracleType.Number).Value = mEndAcNo
                    ' The limit-details procedure also gets the DP renewal setting as 1 or 0,
                    ' together with the working date.
                    SqlCmd.Parameters.Add("p_strDPChkLmtCond", OracleType.Number).Value =
                                    IIf(objParm.CheckDPRenewal = True, 1, 0)
                    ' mWorkingDate is sent here as a typed date value, while the SQL text further
                    ' down embeds it as a string from GetDateStringForSQL. Its optional default,
                    ' #12:00:00 AM#, is Date.MinValue, so a caller that omits it sends that value.
                    SqlCmd.Parameters.Add("p_TrnDate", OracleType.DateTime).Value = mWorkingDate
                    SqlCmd.Parameters.Add("p_TOBranchCode", OracleType.Number).Value = mToBrCode
                    SqlCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                    ' The limit table comes back through the same io_cv1 cursor pattern and must
                    ' contain acno and BranchCode for the placeholder.
                    dtbLimitDetails = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPNewAcOpSubLimAcc", SqlCmd, 0)
                Else
                    ReDim SqlParameters(9)
                    SqlParameters(0) = GetDBParameterWithoutCMD("@ExceptionReport", System.Data.DbType.Int32, IIf(mExceptionReport = True, 1, 0), ParameterDirection.Input)
                    SqlParameters(1) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                    SqlParameters(2) = GetDBParameterWithoutCMD("@ShowSecondDate", System.Data.DbType.Int32, IIf(showsecondDate = True, 1, 0), ParameterDirection.Input)
                    SqlParameters(3) = GetDBParameterWithoutCMD("@ByteReportType", System.Data.DbType.Int32, objCall.mByteReportType, ParameterDirection.Input)
                    SqlParameters(4) = GetDBParameterWithoutCMD("@StAcno", System.Data.DbType.Double, mStartAcNo, ParameterDirection.Input)
                    SqlParameters(5) = GetDBParameterWithoutCMD("@EnAcno", System.Data.DbType.Double, mEndAcNo, ParameterDirection.Input)
                    ' The SQL Server limit procedure takes ten parameters, indexes 0 to 9,
                    ' including the DP renewal flag and the working date.
                    SqlParameters(6) = GetDBParameterWithoutCMD("@strDPChkLmtCond", System.Data.DbType.Int32, IIf(objParm.CheckDPRenewal = True, 1, 0), ParameterDirection.Input)
                    ' @TrnDate is the only DateTime parameter in these lists. The other inputs are
                    ' integers or doubles, as in the earlier lists.
                    SqlParameters(7) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mWorkingDate, ParameterDirection.Input)
                    SqlParameters(8) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                    SqlParameters(9) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                    dtbLimitDetails = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPNewAcOpeningSubLimitAccount", SqlParameters, False, 0, True)
                End If
                SqlParameters = Nothing
                If objCall.m_Report.Subreports.Count > 0 Then
                    If objCall.m_Report.Subreports("rptLimitDetailsForNewAc").IsSubreport = True Then
                        If dtbLimitDetails.Rows.Count = 0 Then
                            ' rwTemp2 was last set to a row of dtbNominee. It is refilled from
                            ' dtbLimitDetails here before being added, so it belongs to the right
                            ' table.
                            rwTemp2 = dtbLimitDetails.NewRow
                            rwTemp2("acno") = 9999999999999
                            rwTemp2("BranchCode") = HOBRANCHCODE
                            dtbLimitDetails.Rows.Add(rwTemp2)
                        End If
                        ' The limit subreport is bound before the surety step, so a failure in the
                        ' surety step cannot undo this binding.
                        objCall.m_Report.Subreports("rptLimitDetailsForNewAc").Database.Tables(0).SetDataSource(dtbLimitDetails)
                    End If
                End If
                ' Errors while fetching or binding surety details are swallowed, so the report is
                ' still produced without them. Every other subreport step fails the whole report.
                Try
                    ' This fetch sits in its own Try. A missing surety procedure, a missing acno
                    ' or BranchCode column, or a missing rptSuretyDetailsForNewAc subreport
                    ' therefore leaves that subreport unbound instead of failing the report.
                    If DBType = DataBaseTypeEnum.Oracle Then
                        SqlCmd = New OracleCommand
                        SqlCmd.Parameters.Add("p_ExceptionReport", OracleType.Number).Value = IIf(mExceptionReport = True, 1, 0)
                        SqlCmd.Parameters.Add("p_BranchCode", OracleType.Number).Value = mBranchCode
                        SqlCmd.Parameters.Add("p_StAcno", OracleType.Number).Value = mStartAcNo
                        SqlCmd.Parameters.Add("p_EnAcno", OracleType.Number).Value = mEndAcNo
                        SqlCmd.Parameters.Add("p_TOBranchCode", OracleType.Number).Value = mToBrCode
                        SqlCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        ' The surety procedure uses the five-input list, the same one as
                        ' guardians, signatories and remarks.
                        dtbSuretyDetails = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPNewAcOpSubSurety", SqlCmd, 0)
                    Else
                        ReDim SqlParameters(5)
                        SqlParameters(0) = GetDBParameterWithoutCMD("@ExceptionReport", System.Data.DbType.Int32, IIf(mExceptionReport = True, 1, 0), ParameterDirection.Input)
                        SqlParameters(1) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SqlParameters(2) = GetDBParameterWithoutCMD("@StAcno", System.Data.DbType.Double, mStartAcNo, ParameterDirection.Input)
                        SqlParameters(3) = GetDBParameterWithoutCMD("@EnAcno", System.Data.DbType.Double, mEndAcNo, ParameterDirection.Input)
                        SqlParameters(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SqlParameters(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        ' If this call throws, SqlParameters is not cleared at this point, but
                        ' every later SQL Server call sizes the array again with ReDim before
                        ' filling it.
                        dtbSuretyDetails = OpenDataTableWithStoredProc("VSTL_REPEXCPNewAcOpeningSubSuretyAccount", SqlParameters, False, 0, True)
                    End If
                    SqlParameters = Nothing
                    If objCall.m_Report.Subreports.Count > 0 Then
                        If objCall.m_Report.Subreports("rptSuretyDetailsForNewAc").IsSubreport = True Then
                            If dtbSuretyDetails.Rows.Count = 0 Then
                                ' rwTemp was last used for the joint-name placeholder. It is
                                ' refilled from dtbSuretyDetails before being added.
                                rwTemp = dtbSuretyDetails.NewRow
                                rwTemp("acno") = 9999999999999
                                rwTemp("BranchCode") = HOBRANCHCODE
                                dtbSuretyDetails.Rows.Add(rwTemp)
                            End If
                            objCall.m_Report.Subreports("rptSuretyDetailsForNewAc").Database.Tables(0).SetDataSource(dtbSuretyDetails)
                        End If
                    End If
                Catch

                End Try

                If DBType = DataBaseTypeEnum.Oracle Then
                    ' The Oracle table is a real table, so its name has to differ between
                    ' concurrent runs. The name joins a 12-hour time, a random number from 0 to
                    ' 999 and, after an underscore, the terminal id. For example, 14:25:30 with a
                    ' random value of 417 on terminal 12 gives "Acc022530417_12". Because "hh" is a
                    ' 12-hour format, 02:25:30 and 14:25:30 give the same time part.
                    strSecondTable = "Acc" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & "_" & terminalid
                    ' CREATE TABLE fails if the name already exists, so any leftover table with
                    ' this name is removed first.
                    DropTableExist(strSecondTable, True)
                Else
                    ' The leading # makes this a SQL Server local temporary table. The SELECT ...
                    ' INTO below creates it, and it belongs to the creating session.
                    strSecondTable = "#Acc" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                End If

                ' The header text objects are found by their names in the layout. Renaming Text81,
                ' Text83 or Text86 in the layout makes these lines throw, and the error reaches
                ' the outer handler.
                CType(objCall.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text81"), TextObject).Text = gStrRepHeader
                ' The title date uses the dd/MM/yyyy format. The footer below uses dd/MMM/yyyy.
                CType(objCall.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text83"), TextObject).Text = "New Account Opening  printing as on " & mWorkingDate.ToString("dd/MM/yyyy") & strDateRegion
                ' The user line joins the user id and the terminal id with a slash. For user id
                ' OPR1 on terminal 12, it reads "User ID : OPR1/12".
                CType(objCall.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text86"), TextObject).Text = "User ID : " & userid & "/" & terminalid

                ' These labels are renamed only for this bank nature. An error when a label is
                ' missing from the layout is ignored.
                Try
                    ' The two label texts are replaced only when the bank nature matches this
                    ' value. For every other bank nature, the layout's own label texts stay as
                    ' they are.
                    If getBankNature() = BankNatureEnum.FenranixBank Then
                        ' ReportDefinition.ReportObjects covers objects across the whole report,
                        ' so these labels are found in whatever section holds them. The header
                        ' objects, in contrast, are looked up in Area1, section 0.
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("lbl20pt"), TextObject).Text = "Action Code"
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("lblGovtGuarantee"), TextObject).Text = "Weaker Code"
                    End If
                Catch
                End Try
                ' strDate is declared outside the Try so that it stays in scope for the footer
                ' statement. It holds the region date text that is placed after the system date.
                Dim strDate As String
                ' Errors while building or setting the footer text are ignored, so the report is
                ' still produced without it.
                Try
                    ' Unlike the title, this call passes showsecondDate and the layout's report
                    ' type, along with a "Region Date-" prefix. The footer's region date therefore
                    ' follows the caller's settings.
                    strDate = GetRegionDateString(mWorkingDate, showsecondDate, objCall.mByteReportType, "Region Date-", True)
                    ' In these custom formats, / is replaced by the current culture's date
                    ' separator, MMM is the abbreviated month name, and HH is the 24-hour clock,
                    ' unlike the 12-hour hh used in the staging table name. TimeOfDay gives the
                    ' current time, so the footer shows when the report was built.
                    CType(objCall.m_Report.ReportDefinition.Areas("Area3").Sections(0).ReportObjects("Text61"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MMM/yyyy") & strDate & " Time : " & TimeOfDay.ToString("HH:mm")
                Catch
                End Try
                ' The current UI culture name, such as "en-US", is passed to GetSubQueryForLang
                ' for each description lookup table joined below.
                strLangNm = ""
                ' The culture read is the current thread's UI culture, so the description language
                ' follows whatever culture is set on the calling thread.
                Dim cInfo As System.Globalization.CultureInfo
                cInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
                ' TextInfo.CultureName gives the name of the culture that owns the TextInfo, and
                ' that name is passed to every GetSubQueryForLang call below.
                strLangNm = cInfo.TextInfo.CultureName

                If DBType = DataBaseTypeEnum.Oracle Then
                    strQuery = " create table " & strSecondTable & " AS " _
                    & "select distinct a.acno, a.alphacode, a.macno, a.custno, a.name, a.ledger, a.statusdesc, a. opmodedesc,  " _
                    & " a.classdesc, " _
                    & " a.segmentdesc, a.freezinginddesc, a.intratecr, a.efdatecr, a.intratedr , a.efdatedr, a.penalrate, " _
                    & " a.efdatepnl, a.intrateag, a.efdateag, a.intindcr, a.intinddr, a.intindpnl, a.intcr, a.intapldatecr, " _
                    & " a.intdr,  a.intapldatedr, a.intpnl, a.intag, a.intapldateag, a.intaccum, a.intind7, a.intnpa, a.pnlforcible, " _
                    & " a.pnllmtren, a.pnldocren, a.pnlstkdue, a.pnlqisdue, a.pnlinsren, a.pnlnpa, a.closechg, a.chqisschg, " _
                    & " a.stoppaychg, a.stmtchg, a.clgrtnchg, a.ddisuchg, a.bcchg, a.occchg, a.obcchg, a.foliochg, a.categorydesc, " _
                    & " a.constitutiondesc, a.occupationdesc, a.dicgcdesc, a.premium as dicgcfees, a.npadescr, a.npadate, a.authoritydesc, " _
                    & " a.mrtpdesc, a.ssidesc, a.industrydesc, a.refinancedesc, a.healthdesc, a.twentypointdesc, a.purposedesc, " _
                    & " a.sccdesc, a.sccclassdesc, a.sectordesc, a.govnguarndesc, a.fdon, a.status, a.modeofop, " _
                    & " a.segment, a.freezind, a.category, a.consitution, a.occupation, a.passind, a.agentcode as dicgc, a.authority, a.mrtp, a.ssi, a.industry, a.refinance, a.health, a.twentypoint, a.purpose, a.scc, a.sccclassification, a.prioritysector, " _
                    & " a.govtguarantee,a.operator,a.supervisor,a.authorised,a.branchcode,a.opendate,a.premium,a.agentcode,a.alphacode as ialpha,a.CurrencyCode,a.basetype " _
                    & " into " & strSecondTable & " from accountchecklist a " _
                    & " where " _
                    & " a.authorised = 0 "
                Else
                    strQuery = " select distinct a.acno, a.alphacode, a.macno, a.custno, a.name, a.ledger, a.statusdesc, a. opmodedesc,  " _
                    & " a.classdesc, " _
                    & " a.segmentdesc, a.freezinginddesc, a.intratecr, a.efdatecr, a.intratedr , a.efdatedr, a.penalrate, " _
                    & " a.efdatepnl, a.intrateag, a.efdateag, a.intindcr, a.intinddr, a.intindpnl, a.intcr, a.intapldatecr, " _
                    & " a.intdr,  a.intapldatedr, a.intpnl, a.intag, a.intapldateag, a.intaccum, a.intind7, a.intnpa, a.pnlforcible, " _
                    & " a.pnllmtren, a.pnldocren, a.pnlstkdue, a.pnlqisdue, a.pnlinsren, a.pnlnpa, a.closechg, a.chqisschg, " _
                    & " a.stoppaychg, a.stmtchg, a.clgrtnchg, a.ddisuchg, a.bcchg, a.occchg, a.obcchg, a.foliochg, a.categorydesc, " _
                    & " a.constitutiondesc, a.occupationdesc, a.dicgcdesc, a.premium as dicgcfees, a.npadescr, a.npadate, a.authoritydesc, " _
                    & " a.mrtpdesc, a.ssidesc, a.industrydesc, a.refinancedesc, a.healthdesc, a.twentypointdesc, a.purposedesc, " _
                    & " a.sccdesc, a.sccclassdesc, a.sectordesc, a.govnguarndesc, a.fdon, a.status, a.modeofop, " _
                    & " a.segment, a.freezind, a.category, a.consitution, a.occupation, a.passind, a.agentcode as dicgc, a.authority, a.mrtp, a.ssi, a.industry, a.refinance, a.health, a.twentypoint, a.purpose, a.scc, a.sccclassification, a.prioritysector, " _
                    & " a.govtguarantee,a.operator,a.supervisor,a.authorised,a.branchcode,a.opendate,a.premium,a.agentcode,a.alphacode as ialpha,a.CurrencyCode,a.basetype " _
                    & " into " & strSecondTable & " from accountchecklist a " _
                    & " where " _
                    & " a.authorised = 0 "
                End If

                ' On Oracle, CREATE TABLE ... AS SELECT builds a permanent table. This is why the
                ' name is dropped before creation and again in the Finally block.
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' On Oracle, macno uses trunc, so it is acno modulo 10000000 whatever the
                    ' column's numeric type. All rate dates come from the single
                    ' ratemaster.effectivedate. Each description join refers to the text from
                    ' GetSubQueryForLang by the table's own name, because the ON clauses use that
                    ' name. The where clause compares accounttype.currencycode, so accounts with
                    ' no matching account type row are left out despite the outer join. This list
                    ' has no STAFF, VIP, CUSTTYPE, subsector, subpurpose, director, activity or
                    ' BankNature columns, which the SQL Server list adds.
                    strQuery = "create table " & strSecondTable & " AS select " _
                     & " accountmaster.acno, accounttype.basetype, accounttype.alphacode, accountmaster.acno - trunc(accountmaster.acno / 10000000) * 10000000 as macno, accounts.openingdate as opendate, " _
                     & " accounts.customernumber as custno, accounts.name, accounts.ledger, accountstatus.descr as statusdesc, operationmode.descr as opmodedesc, " _
                     & " classification.descr as classdesc, segment.descr as segmentdesc, freezingind.descr as freezinginddesc, ratemaster.creditrate as intratecr, " _
                     & " ratemaster.effectivedate as efdatecr, ratemaster.debitrate1 as intratedr , ratemaster.effectivedate as efdatedr, ratemaster.penalrate, " _
                     & " ratemaster.effectivedate as efdatepnl, ratemaster.againstclearingrate as intrateag, ratemaster.effectivedate as efdateag, " _
                     & " accountmaster.interestindcr as intindcr, accountmaster.interestinddr as intinddr,  " _
                     & " accountmaster.interestindpenal as intindpnl, " _
                     & " accountmaster.crinterest as intcr, accountmaster.crinterestappldate as intapldatecr, accountmaster.drinterest as intdr, " _
                     & " accountmaster.drinterestappldate as intapldatedr, accountmaster.penalinterest as intpnl, accountmaster.agclginterest as intag, " _
                     & " accountmaster.agclginterestappldate as intapldateag, accountmaster.accumulatedint as intaccum, accountmaster.interestind7 as intind7, " _
                     & " accountmaster.npainterest as intnpa, accountmaster.penalforcible as pnlforcible, accountmaster.penalonlimitren as pnllmtren, " _
                     & " accountmaster.penalondocren as pnldocren, accountmaster.penalonstockren as pnlstkdue, accountmaster.penalonqisren as pnlqisdue, " _
                     & " accountmaster.penaloninsuranceren as pnlinsren, accountmaster.penalonnpa as pnlnpa, accountmaster.closingcharges as closechg, " _
                     & " accountmaster.chequebookissuecharges as chqisschg, accountmaster.stoppaymentcharges as stoppaychg, accountmaster.statementcharges as stmtchg, " _
                     & " accountmaster.clgreturncharges as clgrtnchg, accountmaster.ddissuecharges as ddisuchg, accountmaster.bcissuecharges as bcchg, " _
                     & " accountmaster.occcharges as occchg, accountmaster.obccharges as obcchg, accountmaster.foliocharges as foliochg, category.descr as categorydesc, " _
                     & " constitution.descr as constitutiondesc, occupation.descr as occupationdesc, dicgc.descr as dicgcdesc, accountmaster.premium , " _
                     & " npa.descr as npadescr, accountmaster.npadate, authority.descr as authoritydesc, mrtp.descr as mrtpdesc, ssi.descr as ssidesc, " _
                     & " industry.descr as industrydesc, refinance.descr as refinancedesc, health.descr as healthdesc, twentypoint.descr as twentypointdesc, " _
                     & " purpose.descr as purposedesc, scc.descr as sccdesc, sccclassification.descr as sccclassdesc, sector.descr as sectordesc, " _
                     & " govtguarantee.descr as govnguarndesc, tdlink.fdon, accounts.status as status, accounts.operationmode as modeofop, " _
                     & " accountcodes.segment, accountcodes.freezingind as freezind, customer.category, customer.constitution as consitution, " _
                     & " customer.occupation,  accountcodes.passingindicator as passind, accountcodes.agentcode, accountcodes.authority, accountcodes.mrtp, " _
                     & " accountcodes.ssi, accountcodes.industry, accountcodes.refinance, accountcodes.health, accountcodes.twentypoint, accountcodes.purpose, " _
                     & " accountcodes.scc, accountcodes.sccclassification, accountcodes.prioritysector, accountcodes.govtguarantee, accounts.branchcode, accounttype.currencycode, accounts.operator, accounts.supervisor,accountcodes.CreditGrade,grademaster.Descr CreditGradeDescr, " _
                     & " case RiskcategoryType when 1 then 'Y' else 'N' end RiskCatogeryDocType," _
                     & "case RiskCategoryTypeTran when 1 then 'Y' else 'N' end RiskCatogeryTranType " _
                     & " from accountmaster " _
                     & " left outer join npa on accountmaster.npacode = npa.code " _
                     & " ,accountcodes " _
                     & " left outer join " & GetSubQueryForLang("industry", strLangNm) & " on accountcodes.industry = industry.code " _
                     & " left outer join " & GetSubQueryForLang("refinance", strLangNm) & " on accountcodes.refinance = refinance.code " _
                     & " left outer join " & GetSubQueryForLang("health", strLangNm) & " on accountcodes.health = health.code " _
                     & " left outer join " & GetSubQueryForLang("twentypoint", strLangNm) & " on accountcodes.twentypoint = twentypoint.code " _
                     & " left outer join " & GetSubQueryForLang("purpose", strLangNm) & " on accountcodes.purpose = purpose.code " _
                     & " left outer join " & GetSubQueryForLang("scc", strLangNm) & " on accountcodes.scc = scc.code " _
                     & " left outer join " & GetSubQueryForLang("sccclassification", strLangNm) & " on accountcodes.sccclassification = sccclassification.code " _
                     & " left outer join " & GetSubQueryForLang("sector", strLangNm) & " on accountcodes.prioritysector = sector.code " _
                     & " left outer join " & GetSubQueryForLang("govtguarantee", strLangNm) & " on accountcodes.govtguarantee = govtguarantee.code " _
                     & " left outer join " & GetSubQueryForLang("authority", strLangNm) & " on accountcodes.authority = authority.code " _
                     & " left outer join dicgc on accountcodes.agentcode = dicgc.code " _
                     & " left outer join " & GetSubQueryForLang("mrtp", strLangNm) & " on accountcodes.mrtp = mrtp.code " _
                     & " left outer join " & GetSubQueryForLang("ssi", strLangNm) & " on accountcodes.ssi = ssi.code " _
                     & " left outer join " & GetSubQueryForLang("freezingind", strLangNm) & " on accountcodes.freezingind = freezingind.code " _
                     & " left outer join " & GetSubQueryForLang("segment", strLangNm) & " on accountcodes.segment = segment.code " _
                     & " left outer join " & GetSubQueryForLang("grademaster", strLangNm) & " on accountcodes.CreditGrade = grademaster.code " _
                     & " ,accounts " _
                     & " left outer join accounttype on accounts.actype = accounttype.code " _
                     & " left outer join " & GetSubQueryForLang("operationmode", strLangNm) & " on accounts.operationmode = operationmode.code " _
                     & " left outer join " & GetSubQueryForLang("accountstatus ", strLangNm) & " on accounts.status = accountstatus.code " _
                     & " left outer join ratemaster on accounts.acno = ratemaster.acno " _
                     & " left outer join tdlink on accounts.acno = tdlink.acno " _
                     & " left outer join passbook on accounts.acno = passbook.acno " _
                     & " ,customer " _
                     & " left outer join " & GetSubQueryForLang("constitution", strLangNm) & " on customer.constitution = constitution.code " _
                     & " left outer join " & GetSubQueryForLang("classification", strLangNm) & " on customer.classification = classification.code " _
                     & " left outer join " & GetSubQueryForLang("category", strLangNm) & " on customer.category = category.code " _
                     & " left outer join " & GetSubQueryForLang("occupation", strLangNm) & " on customer.occupation = occupation.code " _
                     & " where " _
                     & " accounts.acno = accountcodes.acno and " _
                     & " accounts.acno = accountmaster.acno and " _
                     & " accounts.customernumber = customer.code " _
                     & " and accounts.currencycode = accounttype.currencycode " _
                     & " and accounts.authorised = 0 "
                    'The following If condition is very important to avoiding the duplicate entries in New account Opening
                    If mBranchCode <> HOBRANCHCODE Then
                        ' The branch filter applies only to a branch other than head office. For
                        ' head office, unauthorised accounts of all branches are included.
                        strQuery = strQuery & " and accounts.branchcode=" & mBranchCode
                    End If
                    ' The exception report selects accounts by opening date and ignores the
                    ' account range in this query. The subreport procedures still receive the
                    ' range together with the exception flag.
                    If mExceptionReport = True Then
                        ' The exception date comes from mExceptionDate, not the working date. It
                        ' is embedded as a quoted literal built by GetDateStringForSQL.
                        strQuery = strQuery & " and accounts.openingdate='" & GetDateStringForSQL(mExceptionDate, False) & "'"
                    Else
                        ' between includes both ends: a range of 100 to 200 includes accounts 100
                        ' and 200. With the optional defaults of 0 and 0, only account number 0
                        ' can match, so a call that is not an exception report needs a real range.
                        strQuery = strQuery & " and accounts.acno between " & mStartAcNo & " and " & mEndAcNo
                    End If

                    ' The order by has to close the statement, so any new filter must be appended
                    ' before this line.
                    strQuery = strQuery & " order by accounts.acno"
                Else
                    ' SELECT ... INTO creates the #table from the result, so its columns are
                    ' exactly the aliases listed here. The current getBankNature value is stored
                    ' in every row as the BankNature column. When acno is an integer type, the
                    ' division truncates, so macno is acno modulo 10000000. For example,
                    ' 1023000045 gives 1023000045 - 102 * 10000000 = 45.
                    strQuery = "select " _
                     & " accountmaster.acno, accounttype.basetype, accounttype.alphacode, accountmaster.acno - (accountmaster.acno / 10000000) * 10000000 as macno, accounts.openingdate as opendate, " _
                     & " accounts.customernumber as custno, accounts.name, accounts.ledger, accountstatus.descr as statusdesc, operationmode.descr as opmodedesc, " _
                     & " classification.descr as classdesc, segment.descr as segmentdesc, freezingind.descr as freezinginddesc, ratemaster.creditrate as intratecr, " _
                     & " ratemaster.effectivedate as efdatecr, ratemaster2.rate1 as intratedr , " _
                     & " ratemaster2.StartingDate as efdatedr,  " _
                     & " ratemaster3.Rate1 as penalrate,  " _
                     & " ratemaster3.StartingDate as efdatepnl,  " _
                     & " ratemaster4.Rate1 as intrateag, " _
                     & " ratemaster4.StartingDate as efdateag, " _
                     & " accountmaster.interestindcr as intindcr, accountmaster.interestinddr as intinddr,  " _
                     & " accountmaster.interestindpenal as intindpnl, " _
                     & " accountmaster.crinterest as intcr, accountmaster.crinterestappldate as intapldatecr, accountmaster.drinterest as intdr, " _
                     & " accountmaster.drinterestappldate as intapldatedr, accountmaster.penalinterest as intpnl, accountmaster.agclginterest as intag, " _
                     & " accountmaster.agclginterestappldate as intapldateag, accountmaster.accumulatedint as intaccum, accountmaster.interestind7 as intind7, " _
                     & " accountmaster.npainterest as intnpa, accountmaster.penalforcible as pnlforcible, accountmaster.penalonlimitren as pnllmtren, " _
                     & " accountmaster.penalondocren as pnldocren, accountmaster.penalonstockren as pnlstkdue, accountmaster.penalonqisren as pnlqisdue, " _
                     & " accountmaster.penaloninsuranceren as pnlinsren, accountmaster.penalonnpa as pnlnpa, accountmaster.closingcharges as closechg, " _
                     & " accountmaster.chequebookissuecharges as chqisschg, accountmaster.stoppaymentcharges as stoppaychg, accountmaster.statementcharges as stmtchg, " _
                     & " accountmaster.clgreturncharges as clgrtnchg, accountmaster.ddissuecharges as ddisuchg, accountmaster.bcissuecharges as bcchg, " _
                     & " accountmaster.occcharges as occchg, accountmaster.obccharges as obcchg, accountmaster.foliocharges as foliochg, category.descr as categorydesc, " _
                     & " constitution.descr as constitutiondesc, occupation.descr as occupationdesc, dicgc.descr as dicgcdesc, accountmaster.premium , " _
                     & " npa.descr as npadescr, accountmaster.npadate, authority.descr as authoritydesc, mrtp.descr as mrtpdesc, ssi.descr as ssidesc, " _
                     & " industry.descr as industrydesc, refinance.descr as refinancedesc, health.descr as healthdesc, twentypoint.descr as twentypointdesc, " _
                     & " purpose.descr as purposedesc, scc.descr as sccdesc, sccclassification.descr as sccclassdesc, sector.descr as sectordesc, " _
                     & " govtguarantee.descr as govnguarndesc, tdlink.fdon, accounts.status as status, accounts.operationmode as modeofop, " _
                     & " accountcodes.segment, accountcodes.freezingind as freezind, customer.category, customer.constitution as consitution, " _
                     & " customer.occupation, accountcodes.passingindicator as passind, accountcodes.agentcode, accountcodes.authority, accountcodes.mrtp, " _
                     & " ISNULL(customer.STAFF,0) STAFF, ISNULL(customer.VIP,0) VIP,CUSTOMERTYPECONTROL.DESCRIPTION CUSTTYPE,  " _
                     & " accountcodes.ssi, accountcodes.industry, accountcodes.refinance, accountcodes.health, accountcodes.twentypoint, accountcodes.purpose, " _
                     & " accountcodes.scc, accountcodes.sccclassification, accountcodes.prioritysector, accountcodes.govtguarantee, accounts.branchcode, accounttype.currencycode, accounts.operator, accounts.supervisor,accountcodes.CreditGrade,grademaster.Descr CreditGradeDescr, " _
                     & " case RiskcategoryType when 1 then 'Y' else 'N' end RiskCatogeryDocType," _
                     & "case RiskCategoryTypeTran when 1 then 'Y' else 'N' end RiskCatogeryTranType " _
                     & " ,accountcodes.subsector, accountcodes.Subpurpose, accountcodes.activitycode,accountcodes.Directorcode," _
                     & "subsector.descr as subsectordesc,subpurpose.descr as subpurposedesc,DirectorMaster.name as DirectorMasterdesc,activitycode.descr as activitycodedesc ," _
                     & getBankNature() & " as BankNature  into " & strSecondTable _
                     & " from accountmaster " _
                     & " left outer join dbo.npa on dbo.accountmaster.npacode = dbo.npa.code " _
                     & " ,dbo.accountcodes " _
                     & " left outer join " & GetSubQueryForLang("industry", strLangNm) & " on dbo.accountcodes.industry = industry.code " _
                     & " left outer join " & GetSubQueryForLang("refinance", strLangNm) & " on dbo.accountcodes.refinance = refinance.code " _
                     & " left outer join " & GetSubQueryForLang("health", strLangNm) & " on dbo.accountcodes.health = health.code " _
                     & " left outer join " & GetSubQueryForLang("twentypoint", strLangNm) & " on dbo.accountcodes.twentypoint = twentypoint.code " _
                     & " left outer join " & GetSubQueryForLang("purpose", strLangNm) & " on dbo.accountcodes.purpose = purpose.code " _
                     & " left outer join " & GetSubQueryForLang("scc", strLangNm) & " on dbo.accountcodes.scc = scc.code " _
                     & " left outer join " & GetSubQueryForLang("sccclassification", strLangNm) & " on dbo.accountcodes.sccclassification = sccclassification.code " _
                     & " left outer join " & GetSubQueryForLang("sector", strLangNm) & " on dbo.accountcodes.prioritysector = sector.code " _
                     & " left outer join " & GetSubQueryForLang("govtguarantee", strLangNm) & " on dbo.accountcodes.govtguarantee = govtguarantee.code " _
                     & " left outer join " & GetSubQueryForLang("authority", strLangNm) & " on dbo.accountcodes.authority = authority.code " _
                     & " left outer join dbo.dicgc on dbo.accountcodes.agentcode = dicgc.code " _
                     & " left outer join " & GetSubQueryForLang("mrtp", strLangNm) & " on dbo.accountcodes.mrtp = mrtp.code " _
                     & " left outer join " & GetSubQueryForLang("ssi", strLangNm) & " on dbo.accountcodes.ssi = ssi.code " _
                     & " left outer join " & GetSubQueryForLang("freezingind", strLangNm) & " on dbo.accountcodes.freezingind = freezingind.code " _
                     & " left outer join " & GetSubQueryForLang("segment", strLangNm) & " on dbo.accountcodes.segment = segment.code " _
                     & " left outer join " & GetSubQueryForLang("grademaster", strLangNm) & " on dbo.accountcodes.CreditGrade = grademaster.code " _
                     & " left outer join " & GetSubQueryForLang("subsector", strLangNm) & " on dbo.accountcodes.subsector = subsector.code " _
                     & " left outer join " & GetSubQueryForLang("subpurpose", strLangNm) & " on dbo.accountcodes.subpurpose = subpurpose.code " _
                     & " left outer join " & GetSubQueryForLangForName("DirectorMaster", strLangNm) & " on dbo.accountcodes.Directorcode = DirectorMaster.code " _
                     & " left outer join " & GetSubQueryForLang("activitycode", strLangNm) & " on dbo.accountcodes.activitycode = activitycode.code " _
                     & " ,dbo.accounts " _
                     & " left outer join dbo.accounttype on dbo.accounts.actype = dbo.accounttype.code " _
                     & " left outer join " & GetSubQueryForLang("operationmode", strLangNm) & " on dbo.accounts.operationmode = operationmode.code " _
                     & " left outer join " & GetSubQueryForLang("accountstatus ", strLangNm) & " on dbo.accounts.status = accountstatus.code " _
                     & " left outer join dbo.ratemaster on dbo.accounts.acno = dbo.ratemaster.acno " _
                     & " left outer join dbo.IntRatemaster Ratemaster2 on dbo.accounts.acno = Ratemaster2.acno  and Ratemaster2.Ratetype = 2 and '" & GetDateStringForSQL(mWorkingDate, False) & "' between Ratemaster2.startingdate and Ratemaster2.endingdate " _
                     & " left outer join dbo.IntRatemaster Ratemaster3 on dbo.accounts.acno = Ratemaster3.acno  and Ratemaster3.Ratetype = 3 and '" & GetDateStringForSQL(mWorkingDate, False) & "' between Ratemaster3.startingdate and Ratemaster3.endingdate " _
                     & " left outer join dbo.IntRatemaster Ratemaster4 on dbo.accounts.acno = Ratemaster4.acno  and Ratemaster4.Ratetype = 4 and '" & GetDateStringForSQL(mWorkingDate, False) & "' between Ratemaster4.startingdate and Ratemaster4.endingdate " _
                     & " left outer join dbo.tdlink on dbo.accounts.acno = dbo.tdlink.acno " _
                     & " left outer join dbo.passbook on dbo.accounts.acno = dbo.passbook.acno " _
                     & " ,dbo.customer " _
                     & " left outer join " & GetSubQueryForLang("constitution", strLangNm) & " on dbo.customer.constitution = constitution.code " _
                     & " left outer join " & GetSubQueryForLang("classification", strLangNm) & " on dbo.customer.classification = classification.code " _
                     & " left outer join " & GetSubQueryForLang("category", strLangNm) & " on dbo.customer.category = category.code " _
                     & " left outer join " & GetSubQueryForLang("occupation", strLangNm) & " on dbo.customer.occupation = occupation.code " _
                     & " left outer join CUSTOMERTYPECONTROL on customer.CUSTOMERTYPE = CUSTOMERTYPECONTROL.CUSTOMERTYPE " _
                     & " where " _
                     & " dbo.accounts.acno = dbo.accountcodes.acno and " _
                     & " dbo.accounts.acno = dbo.accountmaster.acno and " _
                     & " dbo.accounts.customernumber = dbo.customer.code " _
                     & " and dbo.accounts.currencycode = dbo.accounttype.currencycode " _
                     & " and dbo.accounts.authorised = 0 "
                    ' The filters are the same as on the Oracle path: the branch applies only when
                    ' it is not head office, and the opening date replaces the account range for
                    ' the exception report.
                    If mBranchCode <> HOBRANCHCODE Then
                        strQuery = strQuery & " and accounts.branchcode=" & mBranchCode
                    End If
                    If mExceptionReport = True Then
                        strQuery = strQuery & " and accounts.openingdate='" & GetDateStringForSQL(mExceptionDate, False) & "'"
                    Else
                        ' The same rule holds here as on Oracle: unless the caller passes a range,
                        ' only account 0 is selected.
                        strQuery = strQuery & " and accounts.acno between " & mStartAcNo & " and " & mEndAcNo
                    End If
                    strQuery = strQuery & " order by accounts.acno"
                End If
                ' The full query text is written to the log before it runs.
                AddToLog("getnewaccountopenhd", strQuery)
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' This statement only creates and fills the staging table and reads nothing
                    ' back. The report rows are fetched afterwards through the main procedure.
                    ExecuteQuery(strQuery, True, 180)
                Else
                    ExecuteQuery(strQuery, False, 180)
                End If

                ' The main procedure gets the staging table only by its name, so it must run after
                ' ExecuteQuery has created the table and before the Finally block drops it. On SQL
                ' Server a #table is visible only to the session that created it, so this call can
                ' only see the table if it runs on the same connection as ExecuteQuery.
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' The main Oracle procedure receives no account range or exception flag.
                    ' Selection by range or date has already been applied when the staging table
                    ' was filled.
                    SqlCmd = New OracleCommand
                    SqlCmd.Parameters.Add("p_BranchCode", OracleType.Number).Value = mBranchCode
                    SqlCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = IIf(showsecondDate = True, 1, 0)
                    SqlCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = objCall.mByteReportType
                    ' The staging table's name is passed as plain text, typed VarChar, not as data
                    ' rows.
                    SqlCmd.Parameters.Add("p_TemTable", OracleType.VarChar).Value = strSecondTable
                    SqlCmd.Parameters.Add("p_TOBranchCode", OracleType.Number).Value = mToBrCode
                    SqlCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                    dtbAllBranchData = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPNewAcOpeningMain", SqlCmd, 0)
                Else
                    ReDim SqlParameters(5)
                    SqlParameters(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                    SqlParameters(1) = GetDBParameterWithoutCMD("@ShowSecondDate", System.Data.DbType.Double, IIf(showsecondDate = True, 1, 0), ParameterDirection.Input)
                    SqlParameters(2) = GetDBParameterWithoutCMD("@ByteReportType", System.Data.DbType.Double, objCall.mByteReportType, ParameterDirection.Input)
                    ' @TemTable carries the #table name as a String, including its leading #.
                    SqlParameters(3) = GetDBParameterWithoutCMD("@TemTable", System.Data.DbType.String, strSecondTable, ParameterDirection.Input)
                    SqlParameters(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                    SqlParameters(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                    ' The main SQL Server procedure takes five inputs and the return value, so the
                    ' array is sized with 5.
                    dtbAllBranchData = OpenDataTableWithStoredProc("VSTL_REPEXCPNewAcOpeningMain", SqlParameters, False, 0, True)
                End If
                SqlParameters = Nothing
                ' When the main procedure returns no rows, the caller gets Nothing with blnData
                ' set to False. The Finally block then closes and disposes of the loaded report.
                If dtbAllBranchData.Rows.Count = 0 Then
                    blnData = False
                    GetNewAccountOpenHD = Nothing
                    Exit Function
                End If
                Try
                    ' The two risk category fields are shown only for this bank nature. Errors
                    ' when they are missing from the layout are ignored.
                    If getBankNature() = BankNatureEnum.BridafenBank Then
                        ' Setting EnableSuppress to False lets these two fields print. Their names
                        ' match the Y or N columns that the staging query builds from the two risk
                        ' category types.
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("RiskCatogeryDocType"), TextObject).ObjectFormat.EnableSuppress = False
                        CType(objCall.m_Report.ReportDefinition.ReportObjects("RiskCatogeryTranType"), TextObject).ObjectFormat.EnableSuppress = False
                    End If
                Catch
                End Try


                ' The main table is bound last, after every subreport source has been set.
                objCall.m_Report.Database.Tables(0).SetDataSource(dtbAllBranchData)
                ' blnData must be True before the function returns, because the Finally block
                ' closes and disposes of the report whenever blnData is False. Without this line,
                ' the caller would receive a disposed document.
                blnData = True
            Else
                ' When the layout fails to load, no staging table name has been built yet, so the
                ' Finally block has nothing to drop.
                GetNewAccountOpenHD = Nothing
                Exit Function
            End If
            ' On success, the caller receives the live report document and is responsible for
            ' closing it.
            GetNewAccountOpenHD = objCall.m_Report
        Catch ex As Exception
            ' Errors are rethrown wrapped through LANVOVEXError. The Finally block still drops the
            ' staging table.
            Throw LANVOVEXError(ex, "GetNewAccountOpenHD", g_modName, True)
        Finally
            ' The staging table is dropped on every exit: normal return, the early exit when the
            ' main procedure returns no rows, and after an exception. strSecondTable starts as an
            ' empty string, so if a failure comes before the name is built, no drop is attempted.
            If strSecondTable <> "" Then
                ' On SQL Server the name starts with #, so the drop targets the session's
                ' temporary table. On Oracle it removes the permanent table created by CREATE
                ' TABLE ... AS SELECT.
                DropTableExist(strSecondTable, True)
            End If
            ' blnData is ByRef and is set only on the paths that reach the main procedure. On the
            ' GetReport failure path, and when an exception is thrown before that point, whether
            ' the report is closed here depends on the value the caller passed in.
            If blnData = False Then
                ' The Nothing check covers the case where no report object was ever created, so
                ' Close and Dispose are called only on a real document.
                If Not objCall.m_Report Is Nothing Then
                    ' A failure in Close is ignored so that Dispose and the release of the report
                    ' reference still run.
                    Try
                        objCall.m_Report.Close()
                    Catch
                    End Try
                    objCall.m_Report.Dispose()
                    ' Clearing m_Report and objCall drops this function's references to the
                    ' disposed report, so neither can be used by mistake afterwards.
                    objCall.m_Report = Nothing
                    objCall = Nothing
                End If
            End If
        End Try
    End Function
#End Region


End Class
