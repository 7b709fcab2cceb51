' Produces one exception report, picked by a numeric code, as a Crystal Reports document for a
' branch or branch range on a report date. GetExceptionalReport first works out inputs that
' several cases share: the daily or month transaction table, the second-date suffix and flag, and
' renewal-condition SQL fragments that depend on a bank parameter. Some codes hand off to other
' report methods and return their result directly. The rest load a report file through
' clsCallReport, fetch rows from an Oracle or SQL Server procedure or from inline SQL, bind them
' to table 0 and fill the header text. BlnData tells the caller whether data was found, and the
' Finally block uses it to decide whether the loaded report is disposed.
Imports Solroza.Banking.Core
Imports Solroza.Banking.BLL
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.DAL.dataClasses
Imports Solroza.Banking.CBS.DAL.Jagged
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.BLL.Common
Imports Solroza.Banking.CBS.DAL

Partial Public Class ClsReport2
    Inherits clsCommon


    'Report for all Exceptional transactions   
    '* 57 Hold Document List 
    '* 58 Duplicate Account opened List
    '* 61 OverDrwan Without Cash
    '* 62 Credit Rating Change Report
    '* 63 Employee Retire Report
    '* 64 Retired Employee A/c List
    Public Function GetExceptionalReport(ByRef BlnData As Boolean, ByVal mintExceptionRep As Int16, ByVal mvrReportFor As DateTime, ByVal mCityCode As Integer, ByVal mintRepOnPrinter As Int16, ByVal mintUpdateUnder As Int16, ByVal mIntTableCode As Int16, ByVal mWorkingDate As DateTime, ByVal mBranchCode As Integer, ByVal terminalid As Integer, ByVal userid As String, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mToBrCode As Integer = 0, Optional ByVal mIstodateForMinor As Boolean = False, Optional ByVal pMinorToDate As Date = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' mintExceptionRep selects the report. mvrReportFor is the date reported on and
        ' mWorkingDate is today's business date; the two are compared to decide between the daily
        ' and month tables.
        Dim objReportExcep As clsCallReport
        ' Numeric copy of mShowSecondDate, set once before the Select. Cases 7, 17, 19, 28 and 42
        ' pass this variable to their procedures. Cases 9, 23 and 30 work out the same 1 or 0
        ' inline with IIf.
        Dim ShowSecondDate As Int16
        Dim StopPayReversalChg As Int16
        ' Result table that the inline cases share. Each of those cases fills it from a procedure,
        ' an inline query or dFriTrans, then tests its row count. When rows exist, it binds the
        ' table to table 0 of the loaded report.
        Dim dssharetransactions As DataTable
        Dim strWorkingDate As String
        Dim strStartDate As String

        ' Starts as Nothing. Each Oracle branch assigns a new OracleCommand before adding
        ' parameters, and only one case runs per call, so parameters from different reports never
        ' pile up on one command.
        Dim oraReportCmd As OracleCommand = Nothing
        ' Empty unless CheckDPRenewal is True. Only case 3 reads it, sending it to its procedure
        ' as strDPChkCond or @strDPChkCond. With renewal checking off, that procedure therefore
        ' receives an empty condition string.
        Dim strDPRenewalCond As String = "" '10-mar-2015
        ' Empty in every case but 46. The Finally block drops a table only when this variable
        ' holds non-blank text, so no other case reaches DropTableExist.
        Dim strTempTable As String = "" '10-mar-2015
        ' Each SQL Server branch re-dimensions this array to exactly the number of parameters it
        ' sends, so no slot is left over from an earlier ReDim. The highest index is the count
        ' minus one: ReDim SpParam(3) holds four parameters.
        Dim SpParam() As SqlParameter '25-sep-2017
        Dim strSqlCond As String = "" ' 19-feb-2018
        ' Holds the SQL text that cases 49 to 54, 56, 68 and 69 build in code instead of calling a
        ' procedure. The same text is what those cases pass to AddToLog.
        Dim sqlstr As String
        ' Table-name text, decided once before the Select. Procedures receive it as p_TableName or
        ' @TableName, and case 53 splices it straight into the FROM clauses of its query.
        Dim dtsrting As String


        ' Case 53 can skip its query when GetReport fails. The empty table created here then
        ' reaches its row-count check, so that path returns Nothing instead of failing on a null
        ' table.
        dssharetransactions = New DataTable
        ' One clsCallReport serves the whole call. GetReport loads a report file into its
        ' m_Report, which the inline cases bind and fill, and the Finally block disposes it
        ' through this same reference. Its mByteReportType is also read before the Select, before
        ' any report file has been loaded.
        objReportExcep = New clsCallReport

        strStartDate = ""
        Dim strSecondDateString As String
        strSecondDateString = ""
        Dim objsqlServer As clsSqlServer = New clsSqlServer
        ' Read once here for the renewal check and its grace period.
        Dim bankpara As dBankParameters = New dBankParameters
        Dim strDPRenewalCond13 As String = ""
        Dim strDPRenewalCond124 As String = ""
        Dim strDPRenewalCond_15 As String = ""
        ' Unlike the renewal fragments, strSqlAirTravel is filled on every call, whatever
        ' CheckDPRenewal says. Case 35 therefore always sends an i.renewaldate equality test on
        ' the report date.
        Dim strSqlAirTravel As String = ""
        Dim strDPRenewalCond10 As String = ""
        Dim strCondParam As String = ""
        ' Everything after this point runs inside one Try. Any failure is rethrown through
        ' LANVOVEXError, and the Finally cleanup runs on every exit, including the many Exit
        ' Function paths inside the Select.
        Try
            ' Zero as the upper branch means a single-branch run. The procedures receive mToBrCode
            ' as the top of the branch range, and case 49 uses it as a BETWEEN bound. So 0 becomes
            ' mBranchCode: mBranchCode 12 with mToBrCode 0 gives the range 12 to 12.
            If mToBrCode = 0 Then mToBrCode = mBranchCode
            'Initialize the variables
            GetExceptionalReport = Nothing
            ' Rows for the working date are read from Dailytransactions. Any other date is read
            ' from the month table that GetTrnMonthTableName gives for mvrReportFor. The
            ' comparison uses the full DateTime, so a report date that carries a time part does
            ' not match the working date and goes to the month table. The value keeps its
            ' surrounding spaces when passed to the procedures as the table name.
            If mvrReportFor = mWorkingDate Then
                'Dailytransactions
                dtsrting = " Dailytransactions "
            Else
                'monthtransactions
                dtsrting = GetTrnMonthTableName(mvrReportFor, True)
            End If
            ' The second-date suffix is built only when it is requested and the report type is not
            ' 2. Otherwise it stays empty, and the titles of cases 7, 17, 19, 23, 28, 30 and 42
            ' and the footer of case 9 are unchanged by it. When built, it has the shape " (
            ' <region date> ) ".
            If mShowSecondDate And objReportExcep.mByteReportType <> 2 Then
                ' No report file has been loaded in this call yet, so mByteReportType is read from
                ' the new clsCallReport as it stands. The suffix is computed once here and
                ' appended later by whichever case uses it.
                strSecondDateString = " ( " & GetRegionDateString(mvrReportFor, True, 1, "", True) & " ) "

            End If
            ' The procedures take this flag as a number, so the Boolean is turned into 1 or 0.
            If mShowSecondDate = True Then
                ShowSecondDate = 1
            Else
                ShowSecondDate = 0
            End If
            'Update the conditional string for deposits
            If bankpara.CheckDPRenewal = True Then
                ' The grace period is a count of days added to each renewal date before it is
                ' compared with the report or working date.
                Dim Limitgraceperiod As Integer = bankpara.GetLimitGracePeriod()
                ' DBtype comes from the base class. Only the value oracle takes the date + n form;
                ' any other value gets the DATEADD form in the Else.
                If DBtype = DataBaseTypeEnum.oracle Then
                    ' Dates are quoted literals from GetDateStringForSQL, and the grace period is
                    ' added as whole days. Example: a limit renewed on day D with a 15-day grace
                    ' period passes this test while the report date is before D+15. It drops out
                    ' on D+15 itself, because the test is strictly greater-than. A null renewal
                    ' date passes. Both renewaldate and docrenewaldate must pass for a row to be
                    ' kept.
                    strDPRenewalCond = " and (l.renewaldate is null or (l.renewaldate + " & Limitgraceperiod & ") >'" & GetDateStringForSQL(mvrReportFor, False) & "')  and (l.docrenewaldate is null or (l.docrenewaldate + " & Limitgraceperiod & ") >'" & GetDateStringForSQL(mvrReportFor, False) & "') "
                    ' This picks only rows whose grace period ends exactly on the report date, by
                    ' either the limit renewal date or the document renewal date. Example: renewal
                    ' on day D with a 15-day grace period is listed only when the report date is
                    ' D+15.
                    strDPRenewalCond13 = " and (((l.renewaldate + " & Limitgraceperiod & ") = '" & GetDateStringForSQL(mvrReportFor, False) & "'  or (l.docrenewaldate + " & Limitgraceperiod & ") ='" & GetDateStringForSQL(mvrReportFor, False) & "')) "
                    ' This one is measured against mWorkingDate, not the report date, and uses
                    ' lm.RenewalDate alone. Case 34 passes it as the condition parameter.
                    strDPRenewalCond_15 = " and (lm.RenewalDate + " & Limitgraceperiod & ") = '" & GetDateStringForSQL(mWorkingDate, False) & "' "
                    ' No grace period applies here. Case 37 passes it as the condition parameter.
                    strDPRenewalCond10 = " and a.renewaldate is not null "

                Else 'For Sql Server
                    ' This is the SQL Server form of the Oracle text above, using DATEADD(day, n,
                    ' date) where Oracle uses date + n. Both forms must select the same rows, so a
                    ' change to one needs the same change in the other.
                    strDPRenewalCond = " and (l.renewaldate is null or DATEADD(day," & Limitgraceperiod & ",l.renewaldate) >'" & GetDateStringForSQL(mvrReportFor, False) & "')  and (l.docrenewaldate is null or DATEADD(day," & Limitgraceperiod & ",l.docrenewaldate) >'" & GetDateStringForSQL(mvrReportFor, False) & "') "
                    ' SQL Server form of the exact-match test: a row is picked when either renewal
                    ' date plus the grace period equals the report date. Example: with a 10-day
                    ' grace period and renewaldate on day D, the row is picked only when the
                    ' report date is D+10.
                    strDPRenewalCond13 = " and ((DATEADD(day," & Limitgraceperiod & ",l.renewaldate) = '" & GetDateStringForSQL(mvrReportFor, False) & "'  or DATEADD(day," & Limitgraceperiod & ",l.docrenewaldate) ='" & GetDateStringForSQL(mvrReportFor, False) & "')) "
                    ' SQL Server form of the case 34 test. Keep it in step with the Oracle string
                    ' above: same alias lm, same working date and same grace period.
                    strDPRenewalCond_15 = " and DATEADD(day," & Limitgraceperiod & ",lm.RenewalDate) = '" & GetDateStringForSQL(mWorkingDate, False) & "' "
                    ' The text is the same for both databases, because IS NOT NULL needs no
                    ' dialect change.
                    strDPRenewalCond10 = " and a.renewaldate is not null "

                End If
            End If
            '----End----

            strSqlAirTravel = " and i.renewaldate ='" & GetDateStringForSQL(mvrReportFor, False) & "' "
            ' Each case either hands off to another method and exits at once, or loads a report
            ' file, reads rows, binds them and fills text objects before falling through to the
            ' end of the Select.
            Select Case mintExceptionRep
                ' Report file 34. The two databases call procedures with different prefixes,
                ' LANVOVEX_ on Oracle and VSTL_ on SQL Server. Both take the same four inputs:
                ' branch, report date, table name and upper branch.
                Case 1 'slip/loose cheque Payment
                    ' If GetReport returns False, the function returns Nothing and leaves BlnData
                    ' as it was.
                    If objReportExcep.GetReport(34, RptFileTypeEnum.File, True) = False Then Exit Function
                    ' This test appears in each procedure-based case and decides the call style.
                    ' Oracle parameters go on an OracleCommand and the rows come back through a
                    ' cursor, while SQL Server parameters are built into the SpParam array.
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        ' The Oracle parameter is named p_WorkingDate but carries the report date
                        ' mvrReportFor, the same value the SQL Server side sends as @WorkingDate.
                        oraReportCmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_TableName", OracleType.VarChar).Value = dtsrting
                        ' mToBrCode has already been replaced by mBranchCode if it came in as 0,
                        ' so a single-branch run sends the same code twice.
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        ' The output cursor io_cv1 carries the result rows back. The parameter
                        ' names and types must match the Oracle procedure.
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output


                        ' The trailing 0 is the same in every OpenDataTableWithSP_Oracle call in
                        ' this method; only the procedure name and the command change.
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPWITHBYLOOSECHEQUE", oraReportCmd, 0)
                    Else

                        ' ReDim SpParam(4) gives five slots, numbered 0 to 4. The last one
                        ' receives the procedure's return value. Adding an input parameter means
                        ' raising this bound by one.
                        ReDim SpParam(4)

                        ' GetDBParameterWithoutCMD builds each parameter from a name, a DbType, a
                        ' value and a direction, without a command object. The finished array goes
                        ' to OpenDataTableWithStoredProc in a single call.
                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TableName ", System.Data.DbType.String, dtsrting, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        ' The return-value slot is declared Int16 with a placeholder value of 0.
                        ' Its direction is ReturnValue, so it sends no input to the procedure.
                        SpParam(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)


                        ' Me.OpenDataTableWithStoredProc and the unqualified form used in other
                        ' cases call the same inherited method. The arguments False, 0, True are
                        ' identical in every SQL Server call in this method.
                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPWITHBYLOOSECHEQUE", SpParam, False, 0, True)

                    End If

                    ' An empty result sets BlnData to False, so the Finally block closes and
                    ' disposes the report file loaded by GetReport.
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    ' Table 0 of the report file is bound to the whole result, so the returned
                    ' column names must match the fields the file was designed with.
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    ' Objects are found by name in the first section of Area1. If an object is
                    ' renamed in the report file, Item throws and the whole call fails through the
                    ' Catch.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

                    ' In a custom format, / is replaced by the current culture's date separator.
                    ' Under a culture that uses a dot, the date prints as dd.MM.yyyy. The same
                    ' holds for each dd/MM/yyyy or dd/MMM/yyyy pattern in this method that is
                    ' formatted without an explicit culture.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Payment made by Slip/Loose Cheque FOR the Date " & mvrReportFor.ToString("dd/MM/yyyy")
                    ' TimeOfDay holds only a time, so the default conversion prints the time in
                    ' the current culture's format. Later cases use ToString("HH:mm") to get a
                    ' fixed 24-hour form.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("SystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay
                    ' terminalid is an Integer joined with &, which turns it into its digits,
                    ' while userid goes in as passed. Example: a userid of ab and terminal 7 give
                    ' "User Id : ab / 7".
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("UserNode"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & " / " & terminalid
                    If mintRepOnPrinter = 1 Then
                    End If
                    BlnData = True

                ' The delegate's report and BlnData are returned as they are; the common ending
                ' below is skipped.
                Case 2, 11
                    ' mCityCode reaches only this call and case 57. mintExceptionRep is passed
                    ' along so that one method can build either report 2 or report 11.
                    GetExceptionalReport = GetInWardReturn(BlnData, mintExceptionRep, mvrReportFor, mWorkingDate, mCityCode, mBranchCode, userid, terminalid, mToBrCode)
                    ' Leaving here skips the common ending. No GetReport has run on objReportExcep
                    ' in this path, and the Finally block decides its cleanup from the BlnData
                    ' that GetInWardReturn set.
                    Exit Function

                ' Report file 108, vouchers passed under discretion. This is the one procedure
                ' call that receives strDPRenewalCond, so the renewal filter built before the
                ' Select affects this report alone.
                Case 3
                    If objReportExcep.GetReport(108, RptFileTypeEnum.File, True) = False Then Exit Function
                    ' The SQL Server call sits under an explicit ElseIf. If DBtype matched neither
                    ' value, no query would run and dssharetransactions would stay the empty table
                    ' made at the start, so the row check would return Nothing. Cases 31, 33, 34,
                    ' 38 and 46 have the same shape.
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("P_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("P_TableName", OracleType.VarChar).Value = dtsrting
                        oraReportCmd.Parameters.Add("strDPChkCond", OracleType.VarChar).Value = strDPRenewalCond '10-mar-2015
                        oraReportCmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPTrnPassUnderDisc", oraReportCmd, 0)
                    ElseIf Me.DBtype = DataBaseTypeEnum.sqlserver Then
                        ' Six slots: five inputs and the return value. The SQL Server names differ
                        ' from the Oracle ones (@TrnDate against P_WorkingDate), so each side must
                        ' match its own procedure.
                        ReDim SpParam(5)
                        'SP Name: LANVOVEX_REPEXCPTrnPassUnderDiscretion 
                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TableName", System.Data.DbType.String, dtsrting, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@strDPChkCond", System.Data.DbType.String, strDPRenewalCond, ParameterDirection.Input) '10-mar-2015
                        SpParam(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = OpenDataTableWithStoredProc("VSTL_REPEXCPTrnPassUnderDiscretion", SpParam, False, 0, True)

                    End If
                    ' This exit does not set BlnData. The Finally block's cleanup then follows the
                    ' caller's incoming value.
                    If dssharetransactions.Rows.Count <= 0 Then
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    ' The With block is present, but each line inside still names
                    ' objReportExcep.m_Report in full. The With has no effect on what is set.
                    With objReportExcep.m_Report
                        objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)

                        ' Report file 108 names its branch object txtBrName, where file 34 uses
                        ' txtBr. Each case uses the object names of its own file, and a wrong name
                        ' makes Item throw into the Catch.
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' CStr of a String returns the same text, so the title is the fixed prefix
                        ' followed by the formatted report date.
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Voucher passed under descreation as on " & CStr(mvrReportFor.ToString("dd/MM/yyyy"))
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("SystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & CStr(Today.ToString("dd/MM/yyyy")) & " Time : " & TimeOfDay
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & CStr(userid) & "/" & terminalid
                    End With
                    If mintRepOnPrinter = 1 Then
                    End If

                Case 4  '3 for Operative Account  '4 for InOperative Account -newly opened
                    ' The zeros and the trailing 0 are passed as the called method expects. The
                    ' report date and working date go in separately.
                    GetExceptionalReport = GetNewAccountOpenHD(BlnData, mBranchCode, userid, terminalid, 0, 0, 0, mWorkingDate, True, mvrReportFor, mShowSecondDate, mToBrCode, 0)
                    ' Exiting before the common ending means the report and BlnData are exactly
                    ' those returned by GetNewAccountOpenHD.
                    Exit Function

                ' Report file 68. Both databases call a procedure named
                ' LANVOVEX_REPEXCPACCOUNTCLOSED, and neither receives the table name, so the
                ' choice between the daily and month tables plays no part here.
                Case 5
                    If objReportExcep.GetReport(68, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_trndate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPACCOUNTCLOSED", oraReportCmd, 0)

                    Else

                        ' Four slots: branch, report date, upper branch and return value.
                        ReDim SpParam(3)
                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPACCOUNTCLOSED", SpParam, False, 0, True)


                    End If


                    ' This exit does not set BlnData, and the return value is still Nothing from
                    ' the start of the function.
                    If dssharetransactions.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

                    ' The title date uses the fixed dd/MM/yyyy pattern, whatever the report type
                    ' or second-date setting.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Account closed as on " & mvrReportFor.ToString("dd/MM/yyyy")
                    ' The footer date for this report file is in Area5, in object Text7.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area5").Sections.Item(0).ReportObjects.Item("Text7"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay
                    ' Str puts a leading space before a positive number, so Str(5) gives " 5";
                    ' Trim removes it.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Trim(userid) & "/" & Trim(Str(terminalid))

                    If mintRepOnPrinter = 1 Then
                    End If

                Case 6, 16
                    ' Case 6 and case 16 share one method, which tells them apart by
                    ' mintExceptionRep.
                    GetExceptionalReport = GetChequeBookIssue(BlnData, mintExceptionRep, mvrReportFor, mWorkingDate, mBranchCode, userid, terminalid, mToBrCode)
                    Exit Function

                ' Report file 32, stop payment instructions. The procedure is named
                ' LANVOVEX_REPEXCPPAYMENTINSTRECV on both databases. Besides the branch range, it
                ' receives the numeric second-date flag and the report type.
                Case 7
                    If objReportExcep.GetReport(32, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        ' ShowSecondDate and the report type are passed so the procedure can
                        ' return the extra second-date rows that this detail section shows.
                        oraReportCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = ShowSecondDate
                        oraReportCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = objReportExcep.mByteReportType
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPPAYMENTINSTRECV", oraReportCmd, 0)

                    Else

                        ' Six slots: branch, date, second-date flag, report type, upper branch and
                        ' return value, matching the Oracle inputs one for one.
                        ReDim SpParam(5)
                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@ShowSecondDate ", System.Data.DbType.Int16, ShowSecondDate, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@ByteReportType ", System.Data.DbType.Int16, objReportExcep.mByteReportType, ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("LANVOVEX_REPEXCPPAYMENTINSTRECV", SpParam, False, 0, True)


                    End If
                    ' As in case 3, the empty result returns Nothing without setting BlnData.
                    If dssharetransactions.Rows.Count <= 0 Then
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Stop Payment Instruction received as on " & mvrReportFor.ToString("dd/MM/yyyy") & strSecondDateString

                    ' This object receives userid and terminal without the "User Id :" prefix that
                    ' most other cases add.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                    ' The detail section shows only when the second date is requested. For report
                    ' type 2 the section keeps the suppression saved in the report file.
                    If mShowSecondDate = True Then
                        ' The section is named, not indexed, so it must exist in report file 32
                        ' under this name.
                        If (objReportExcep.mByteReportType <> 2) Then objReportExcep.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                    Else
                        ' Setting True explicitly, instead of leaving the saved value, hides the
                        ' section whenever no second date is asked for, whatever the report file
                        ' was saved with.
                        If (objReportExcep.mByteReportType <> 2) Then objReportExcep.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                    End If
                    If mintRepOnPrinter = 1 Then
                    End If

                ' Report file 107. On both databases, mIstodateForMinor picks between a one-date
                ' procedure and a date-range one. The same flag also decides the title wording
                ' below.
                Case 8
                    If objReportExcep.GetReport(107, RptFileTypeEnum.File, True) = False Then Exit Function
                    strWorkingDate = GetDateStringForSQL(mvrReportFor, False)
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_workingdate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        ' Two procedures are used here; the NEW one also takes an end date.
                        ' pMinorToDate defaults to Nothing, which is Date.MinValue for a Date. If
                        ' the flag is set without a date, that value is passed and printed in the
                        ' title.
                        If mIstodateForMinor = True Then
                            oraReportCmd.Parameters.Add("p_Todate", OracleType.DateTime).Value = pMinorToDate
                            ' The range form adds p_Todate to the command after the cursor
                            ' parameter; the one-date form sends the command without it.
                            dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPMINOTATTNMAJORNEW", oraReportCmd, 0)
                        Else
                            dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPMINOTATTNMAJOR", oraReportCmd, 0)
                        End If

                    Else

                        ' Same flag test as on the Oracle side, so both databases take the
                        ' matching one-date or range procedure.
                        If mIstodateForMinor = True Then

                            ' Five slots, one more than the one-date form in the Else, to carry
                            ' the end date.
                            ReDim SpParam(4)
                            SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                            SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                            SpParam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                            SpParam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                            ' @ToDate sits after @ReturnVal in the array. The array holds five
                            ' slots, 0 to 4.
                            SpParam(4) = GetDBParameterWithoutCMD("@ToDate", System.Data.DbType.DateTime, pMinorToDate, ParameterDirection.Input)

                            dssharetransactions = Me.OpenDataTableWithStoredProc("LANVOVEX_REPEXCPMINOTATTNMAJORNEW", SpParam, False, 0, True)

                        Else

                            ' Four slots for the one-date form: branch, report date, upper branch
                            ' and return value.
                            ReDim SpParam(3)
                            SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)

                            SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)

                            SpParam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                            SpParam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                            dssharetransactions = Me.OpenDataTableWithStoredProc("LANVOVEX_REPEXCPMINOTATTNMAJOR", SpParam, False, 0, True)
                        End If


                    End If
                    ' Like cases 3, 5 and 7, this exit leaves BlnData unset.
                    If dssharetransactions.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("SystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Trim(userid) & "/" & Trim(Str(terminalid))
                    If mIstodateForMinor = True Then
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Minor Account holders becoming Major between  " & mvrReportFor.ToString("dd/MM/yyyy") & " and " & pMinorToDate.ToString("dd/MM/yyyy")
                    Else
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Minor Account holders becoming Major As On " & mvrReportFor.ToString("dd/MM/yyyy")

                    End If

                    If mintRepOnPrinter = 1 Then
                    End If

                ' Report file 257, charges leakage. Oracle calls
                ' LANVOVEX_REPEXCPChargesLeakageInfo and SQL Server calls
                ' VSTL_REPEXCPChargesLeakageInforMation. Both read the table name, so they see
                ' daily or month rows depending on the report date.
                Case 9
                    If objReportExcep.GetReport(257, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("P_TrnDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_TableName", OracleType.VarChar).Value = dtsrting
                        ' Oracle receives the report type reduced to 1 or 0, while the SQL Server
                        ' call below passes the value unchanged.
                        oraReportCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = IIf(mShowSecondDate = True, 1, 0)
                        oraReportCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = IIf(objReportExcep.mByteReportType <> 0, 1, 0)
                        oraReportCmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPChargesLeakageInfo", oraReportCmd, 0)

                    Else

                        ' Seven slots: branch, date, table name, second-date flag, report type,
                        ' upper branch and return value.
                        ReDim SpParam(6)

                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TableName", System.Data.DbType.String, dtsrting, ParameterDirection.Input)
                        ' IIf evaluates both of its results and returns Object. With the constants
                        ' 1 and 0, this only means the value reaches the parameter boxed: True
                        ' gives 1 and False gives 0.
                        SpParam(3) = GetDBParameterWithoutCMD("@ShowSecondDate", System.Data.DbType.Int32, IIf(mShowSecondDate = True, 1, 0), ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@ByteReportType", System.Data.DbType.Int32, objReportExcep.mByteReportType, ParameterDirection.Input)
                        SpParam(5) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(6) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        ' The two databases use different procedure names here, as in several
                        ' other cases. Keep each pair in step when one is changed.
                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPChargesLeakageInforMation", SpParam, False, 0, True)


                    End If
                    ' As in case 8, an empty result exits without setting BlnData.
                    If dssharetransactions.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    ' This report file keeps its header in PageHeaderArea1 and footer in
                    ' PageFooterArea1. The second-date suffix goes into the footer date text, not
                    ' into the title.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & strSecondDateString & " Time : " & TimeOfDay
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Trim(userid) & "/" & Trim(Str(terminalid))
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Charges Leakage information As On " & mvrReportFor.ToString("dd/MM/yyyy")
                    ' The same show/hide rule as the other second-date reports applies, here on
                    ' DetailSection2.
                    If mShowSecondDate = True Then
                        If (objReportExcep.mByteReportType <> 2) Then
                            objReportExcep.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = False
                        End If
                    Else
                        If (objReportExcep.mByteReportType <> 2) Then
                            objReportExcep.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = True
                        End If
                    End If
                    If mintRepOnPrinter = 1 Then
                    End If
                ' Report file 177, customer information changes. The procedure has the same name
                ' on both databases. It takes no table name, only the branch range and the report
                ' date.
                Case 10
                    If objReportExcep.GetReport(177, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then

                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("P_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPCUSTINFOCHG", oraReportCmd, 0)

                    Else

                        ' Four slots: branch, report date, upper branch and return value.
                        ReDim SpParam(3)
                        'SP Name: LANVOVEX_REPEXCPCUSTINFOCHG
                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPCUSTINFOCHG", SpParam, False, 0, True)

                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    ' Report file 177 also serves cases 14 and 31. Each case sets which group
                    ' header shows, so changing the layout for one must keep the switches the
                    ' others set.
                    objReportExcep.m_Report.ReportDefinition.Areas.Item("GroupHeaderArea1").Sections.Item(0).SectionFormat.EnableSuppress = False
                    ' Case 10 shows GroupHeaderArea1 and hides GroupHeaderArea2. Case 31 sets the
                    ' opposite pair by section name, and case 14 switches areas by position, so
                    ' the three share one file but not one grouping.
                    objReportExcep.m_Report.ReportDefinition.Areas.Item("GroupHeaderArea2").Sections.Item(0).SectionFormat.EnableSuppress = True

                    ' text2 is hidden in this layout, and report type 2 also hides text15 and
                    ' text16.
                    objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text2").ObjectFormat.EnableSuppress = True
                    ' Report type 2 hides two more header labels. For any other type, text15 and
                    ' text16 keep the visibility saved in file 177.
                    If objReportExcep.mByteReportType = 2 Then
                        objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text15").ObjectFormat.EnableSuppress = True
                        objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text16").ObjectFormat.EnableSuppress = True
                    End If

                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Customer Information Change As On " & mvrReportFor.ToString("dd/MM/yyyy")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id " & userid & "/" & terminalid
                    ' "MMM" takes its month abbreviation from the current culture, and "HH:mm"
                    ' gives a 24-hour time.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Sys Dt " & Today.ToString("dd/MMM/yyyy") & " Time " & TimeOfDay.ToString("HH:mm")
                    If mintRepOnPrinter = 1 Then
                    End If
                ' Report file 67, limits or documents due for renewal. The thread's UI culture
                ' name is read before the report is loaded and sent to the procedure as its
                ' language argument.
                Case 12
                    Dim strlang As String = ""
                    Dim objCulturInfo As System.Globalization.CultureInfo
                    ' The UI culture name, for example "en-US", is passed to the procedure as the
                    ' language, so the text it returns follows the thread's UI culture.
                    objCulturInfo = System.Threading.Thread.CurrentThread.CurrentUICulture

                    strlang = objCulturInfo.TextInfo.CultureName
                    If objReportExcep.GetReport(67, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_TrnDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_sLang", OracleType.VarChar).Value = strlang
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        ' Oracle and SQL Server use different procedure names here.
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPLimitDocRenewalDue", oraReportCmd, 0)
                    Else
                        ' Five slots. The SQL Server array puts @sLang second and @TrnDate third,
                        ' where the Oracle command adds p_TrnDate before p_sLang.
                        ReDim SpParam(4)

                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@sLang", System.Data.DbType.String, strlang, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPLimitDocumentRenewalDue", SpParam, False, 0, True)


                    End If
                    ' An empty result exits without setting BlnData.
                    If dssharetransactions.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' HH:mm gives a 24-hour clock, so five past two in the afternoon prints as
                    ' 14:05. Cases 1, 3, 5, 8 and 9 use the default TimeOfDay text instead.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("SystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Trim(userid) & "/" & Trim(Str(terminalid))
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Limit/Document Expired (Renewal Due) As On " & mvrReportFor.ToString("dd/MM/yyyy")
                    If mintRepOnPrinter = 1 Then
                    End If

                ' Case 13 hands both dates and the branch range to GetOverDrawnDiscretion and
                ' returns its report and BlnData unchanged.
                Case 13
                    GetExceptionalReport = GetOverDrawnDiscretion(BlnData, mvrReportFor, mWorkingDate, mBranchCode, userid, terminalid, mToBrCode)
                    Exit Function

                ' Report file 177 again, this time for account master changes. Oracle calls
                ' LANVOVEX_REPEXCPACCOUNTSINFOCHG and SQL Server calls
                ' VSTL_REPEXCPAccountsInformationChange, each with the branch range and report
                ' date.
                Case 14
                    If objReportExcep.GetReport(177, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_trndate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPACCOUNTSINFOCHG", oraReportCmd, 0)
                    Else

                        ReDim SpParam(3)
                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPAccountsInformationChange", SpParam, False, 0, True)


                    End If
                    ' In this case the empty-result exit sets BlnData False, which makes the
                    ' Finally block close and dispose the loaded file 177.
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing

                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    ' Areas are picked by position: Item(1) and Item(2) are the second and third
                    ' areas of report file 177. Reordering areas in that file changes which
                    ' sections these lines hide and show.
                    objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).SectionFormat.EnableSuppress = True
                    objReportExcep.m_Report.ReportDefinition.Areas.Item(2).Sections.Item(0).SectionFormat.EnableSuppress = False
                    ' For report type 2, text22 is hidden and text2 is shown in the second area.
                    ' Other types hide lblCustomerNo wherever it sits in the report.
                    If objReportExcep.mByteReportType = 2 Then
                        objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("text22").ObjectFormat.EnableSuppress = True
                        objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("text2").ObjectFormat.EnableSuppress = False
                    Else

                        ' lblCustomerNo is looked up across the whole report, not within one
                        ' section.
                        objReportExcep.m_Report.ReportDefinition.ReportObjects.Item("lblCustomerNo").ObjectFormat.EnableSuppress = True

                    End If


                    ' These four objects are looked up in the second area by position, the same
                    ' area used for the suppression switches above.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Account Master Change As On " & mvrReportFor.ToString("dd/MM/yyyy")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id:" & userid & "/" & terminalid
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date:" & Today.ToString("dd/MM/yyyy") & " Time " & TimeOfDay.ToString("HH:mm")
                    If mintRepOnPrinter = 1 Then
                    End If

                ' Case 15 passes mintExceptionRep and mShowSecondDate on to GetTrnDeletion and
                ' exits with its result.
                Case 15
                    GetExceptionalReport = GetTrnDeletion(BlnData, mintExceptionRep, mvrReportFor, mWorkingDate, mBranchCode, userid, terminalid, mShowSecondDate, mToBrCode)
                    Exit Function

                ' Report file 33, stop payment reversals. The procedure name is the same on both
                ' databases, and this is the one call that also sends StopPayReversalChg.
                Case 17
                    If objReportExcep.GetReport(33, RptFileTypeEnum.File, True) = False Then Exit Function
                    ' The value 17 is passed to the procedure as its reversal-charge switch.
                    StopPayReversalChg = 17
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = ShowSecondDate
                        oraReportCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = objReportExcep.mByteReportType
                        oraReportCmd.Parameters.Add("p_StopPayReversalChg", OracleType.Number).Value = StopPayReversalChg
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output

                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPPAYMENTREVERSAL", oraReportCmd, 0)

                    Else 'for sql server
                        ' Seven slots: branch, date, second-date flag, report type, reversal
                        ' switch, upper branch and return value.
                        ReDim SpParam(6)
                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@ShowSecondDate ", System.Data.DbType.Int16, ShowSecondDate, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@ByteReportType ", System.Data.DbType.Int16, objReportExcep.mByteReportType, ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@StopPayReversalChg", System.Data.DbType.Int16, StopPayReversalChg, ParameterDirection.Input)
                        SpParam(5) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(6) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("LANVOVEX_REPEXCPPAYMENTREVERSAL", SpParam, False, 0, True)

                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)


                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

                    ' mvrReportFor is joined without a format, so the date follows the current
                    ' culture's default conversion. No space separates it from the text before it.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "StopPaymet Reversal AS On Date" & mvrReportFor & strSecondDateString
                    ' Text4 gets the system date with MMM, the current culture's abbreviated month
                    ' name, and the 24-hour time, separated by a single space.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("Text4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System date: " & Today.ToString("dd/MMM/yyyy") & " " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "user id : " & userid & " / " & terminalid
                    If mShowSecondDate = True Then
                        ' The show/hide rule for the second date applies here to DetailSection2 of
                        ' report file 33.
                        If (objReportExcep.mByteReportType <> 2) Then objReportExcep.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = False
                    Else
                        If (objReportExcep.mByteReportType <> 2) Then objReportExcep.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = True
                    End If
                    If mintRepOnPrinter = 1 Then
                    End If
                Case 18, 21 '---21 for Cash Transaction InOperative  Account
                    ' Case 18 and case 21 share one method, which tells them apart by
                    ' mintExceptionRep.
                    GetExceptionalReport = GetInOperativeAccount(BlnData, mvrReportFor, mWorkingDate, mBranchCode, userid, terminalid, mShowSecondDate, mintExceptionRep, mToBrCode)
                    Exit Function

                ' Report file 105, unexecuted standing instructions. Oracle calls
                ' LANVOVEX_REPEXCPUNEXECUTE and SQL Server calls VSTL_REPEXCPUNEXECUTE, each with
                ' the second-date flag and the report type.
                Case 19
                    If objReportExcep.GetReport(105, RptFileTypeEnum.File, True) = False Then Exit Function
                    StopPayReversalChg = 17
                    If Me.DBtype = DataBaseTypeEnum.oracle Then

                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = ShowSecondDate
                        oraReportCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = objReportExcep.mByteReportType
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPUNEXECUTE", oraReportCmd, 0)
                    Else ' for sqlserver
                        ' Six slots: branch, date, second-date flag, report type, upper branch and
                        ' return value.
                        ReDim SpParam(5)

                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@ShowSecondDate", System.Data.DbType.Int16, ShowSecondDate, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@ByteReportType", System.Data.DbType.Int16, objReportExcep.mByteReportType, ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPUNEXECUTE", SpParam, False, 0, True)

                    End If

                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)


                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & " / " & terminalid
                    ' The title shows mWorkingDate, while the procedure reads mvrReportFor.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Standing Instruction Unexecuted List As On " & mWorkingDate.ToString("dd/MMM/yyyy") & strSecondDateString
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("Area1").Sections.Item(0).ReportObjects.Item("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                    ' For report type 2, all three sections stay as saved in file 105. For any
                    ' other type, mShowSecondDate shows or hides them together.
                    If mShowSecondDate = True Then
                        If (objReportExcep.mByteReportType <> 2) Then
                            ' The three detail sections are shown or hidden together. For report
                            ' type 2 they keep their saved settings.
                            objReportExcep.m_Report.ReportDefinition.Sections("DetailSection3").SectionFormat.EnableSuppress = False
                            objReportExcep.m_Report.ReportDefinition.Sections("DetailSection4").SectionFormat.EnableSuppress = False
                            objReportExcep.m_Report.ReportDefinition.Sections("DetailSection5").SectionFormat.EnableSuppress = False
                        End If
                    Else
                        If (objReportExcep.mByteReportType <> 2) Then
                            objReportExcep.m_Report.ReportDefinition.Sections("DetailSection3").SectionFormat.EnableSuppress = True
                            objReportExcep.m_Report.ReportDefinition.Sections("DetailSection4").SectionFormat.EnableSuppress = True
                            objReportExcep.m_Report.ReportDefinition.Sections("DetailSection5").SectionFormat.EnableSuppress = True
                        End If
                    End If
                    If mintRepOnPrinter = 1 Then
                    End If

                ' Cases 22 and 71 share GetMinBal, which receives mintExceptionRep as its last
                ' argument to tell them apart.
                Case 22, 71

                    ' The arguments are passed in the order GetMinBal expects, with terminalid
                    ' before userid and mBranchCode given twice.
                    GetExceptionalReport = GetMinBal(BlnData, mvrReportFor, mWorkingDate, mBranchCode, terminalid, userid, mBranchCode, mToBrCode, mintExceptionRep)
                    Exit Function
                ' Report file 216, new accounts with over-limit transactions. It sends the report
                ' date, the table name, the second-date flag and the unchanged report type. The
                ' Oracle and SQL Server procedure names differ.
                Case 23
                    If objReportExcep.GetReport(216, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_TrnDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_TableName", OracleType.VarChar).Value = dtsrting
                        oraReportCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = IIf(mShowSecondDate = True, 1, 0)
                        oraReportCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = objReportExcep.mByteReportType
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPNewAcHavingOvLmTrn", oraReportCmd, 0)
                    Else ' for sqlserver
                        ' Seven slots: branch, date, table name, second-date flag, report type,
                        ' upper branch and return value.
                        ReDim SpParam(6)
                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TableName", System.Data.DbType.String, dtsrting, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@ShowSecondDate", System.Data.DbType.Int32, IIf(mShowSecondDate = True, 1, 0), ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@ByteReportType", System.Data.DbType.Int32, objReportExcep.mByteReportType, ParameterDirection.Input)
                        SpParam(5) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(6) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPNewAcHavingOverLimitTrn", SpParam, False, 0, True)


                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing

                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' The title adds the second-date suffix, but this case shows or hides no
                    ' detail section, unlike cases 7, 9, 17, 19, 28 and 42.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "New Account having over limit transaction From " & mvrReportFor.ToString("dd/MMM/yyyy") & strSecondDateString
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    ' The formula field receives text: the date converted with the current
                    ' culture's default format and wrapped in single quotes. The formula therefore
                    ' sees a string literal, not a date value.
                    objReportExcep.m_Report.DataDefinition.FormulaFields("1FromDate").Text = "'" & mvrReportFor & "'"

                    If mintRepOnPrinter = 1 Then
                    End If


                ' Report file 237, accounts re-activated or instructed by the holder. Oracle uses
                ' LANVOVEX_REPEXCPACREACINSTBYACHLD and SQL Server uses
                ' LANVOVEX_REPEXCPACREACINSTBYACHOLDER. Both take the second-date flag and the
                ' report type.
                Case 28
                    If objReportExcep.GetReport(237, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = ShowSecondDate
                        oraReportCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = objReportExcep.mByteReportType
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPACREACINSTBYACHLD", oraReportCmd, 0)
                    Else ' for sqlserver
                        ' Six slots, in the same order as the Oracle inputs.
                        ReDim SpParam(5)
                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@ShowSecondDate ", System.Data.DbType.Int16, ShowSecondDate, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@ByteReportType ", System.Data.DbType.Int16, objReportExcep.mByteReportType, ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("LANVOVEX_REPEXCPACREACINSTBYACHOLDER", SpParam, False, 0, True)


                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    ' File 237 names its heading object txtbankname, not txtbrname. The shared
                    ' header text gStrRepHeader goes there.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Account Re-Active/ Instruction By A/c Holder as on Date : " & mvrReportFor.ToString("dd/MMM/yyyy") & strSecondDateString
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Now.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    If mShowSecondDate = True Then
                        If (objReportExcep.mByteReportType <> 2) Then objReportExcep.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                    Else
                        If (objReportExcep.mByteReportType <> 2) Then objReportExcep.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                    End If
                    If mintRepOnPrinter = 1 Then
                    End If

                ' Report file 238, all types of charges. Besides the report date, it sends
                ' mWorkingDate, the table name, the second-date flag and the report type.
                Case 30
                    If objReportExcep.GetReport(238, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_TrnDate", OracleType.DateTime).Value = mvrReportFor
                        ' The working date goes to the procedure along with the transaction date,
                        ' so it can tell current rows from archived ones.
                        oraReportCmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mWorkingDate 'For Archive logic
                        oraReportCmd.Parameters.Add("p_TableName", OracleType.VarChar).Value = dtsrting
                        oraReportCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = IIf(mShowSecondDate = True, 1, 0)
                        oraReportCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = objReportExcep.mByteReportType
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPAllTypeOfCharges", oraReportCmd, 0)

                    Else ' for sqlserver
                        ' Eight slots, the most of any call in this method: branch, transaction
                        ' date, working date, table name, second-date flag, report type, upper
                        ' branch and return value.
                        ReDim SpParam(7)

                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mWorkingDate, ParameterDirection.Input) 'For Archive
                        SpParam(3) = GetDBParameterWithoutCMD("@TableName", System.Data.DbType.String, dtsrting, ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@ShowSecondDate", System.Data.DbType.Int32, IIf(mShowSecondDate = True, 1, 0), ParameterDirection.Input)
                        SpParam(5) = GetDBParameterWithoutCMD("@ByteReportType", System.Data.DbType.Int32, objReportExcep.mByteReportType, ParameterDirection.Input)
                        SpParam(6) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(7) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPAllTypeOfCharges", SpParam, False, 0, True)

                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "All Type of Charges as on Date : " & mvrReportFor.ToString("dd/MMM/yyyy") & strSecondDateString
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Now.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid

                    If mintRepOnPrinter = 1 Then
                    End If

                ' Report file 245, stock statements not received. Oracle calls
                ' LANVOVEX_REPEXCPSOCKSTMTNOTRECV with p_trndate, and SQL Server calls a
                ' longer-named procedure with @WorkingDate. Both receive the same report date
                ' value.
                Case 33
                    If objReportExcep.GetReport(245, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_trndate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPSOCKSTMTNOTRECV", oraReportCmd, 0)

                    ElseIf Me.DBtype = DataBaseTypeEnum.sqlserver Then
                        ' Four slots: branch, report date, upper branch and return value.
                        ReDim SpParam(3)
                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        ' The SQL Server procedure name is longer than the Oracle one; keep both
                        ' in step.
                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPSOCKSTMTNOTRECVWITHEMARKPERIOD", SpParam, False, 0, True)

                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing

                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Stock Statement Not Received Within Enmark Period as on Date : " & mvrReportFor.ToString("dd/MMM/yyyy")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Now.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    If mintRepOnPrinter = 1 Then
                        ' When printing, the report is dropped here, so the function returns
                        ' Nothing with BlnData True.
                        objReportExcep.m_Report = Nothing
                    End If

                ' Report file 177 a third time, for second or joint names added. The lookups below
                ' mix section names and area positions, so both must hold true in the file.
                Case 31
                    If objReportExcep.GetReport(177, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("P_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPSecOrJointNameAdd", oraReportCmd, 0)

                    ElseIf Me.DBtype = DataBaseTypeEnum.sqlserver Then
                        ' Four slots, as in case 14.
                        ReDim SpParam(3)
                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPSecondOrJointNameAdded", SpParam, False, 0, True)

                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)

                    ' This case switches group headers by section name, where case 14 uses area
                    ' positions in the same report file 177.
                    objReportExcep.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                    objReportExcep.m_Report.ReportDefinition.Sections("GroupHeaderSection2").SectionFormat.EnableSuppress = False

                    ' The report type 2 switch is the same as in case 14: text22 hidden and text2
                    ' shown in the second area, otherwise lblCustomerNo hidden.
                    If objReportExcep.mByteReportType = 2 Then
                        objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("text22").ObjectFormat.EnableSuppress = True
                        objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("text2").ObjectFormat.EnableSuppress = False
                    Else

                        objReportExcep.m_Report.ReportDefinition.ReportObjects.Item("lblCustomerNo").ObjectFormat.EnableSuppress = True

                    End If


                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Second or Joint Name Added On " & mvrReportFor.ToString("dd/MM/yyyy")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id:" & userid & "/" & terminalid
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date:" & Today.ToString("dd/MM/yyyy") & " Time " & TimeOfDay.ToString("HH:mm")
                    If mintRepOnPrinter = 1 Then
                    End If
                ' Report file 178, temporary overdraft dates expired. No date parameter is sent.
                ' The only date the procedure receives is inside strDPRenewalCond_15, and that
                ' string is empty when renewal checking is off.
                Case 34
                    If objReportExcep.GetReport(178, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        ' The condition is empty when renewal checking is off. Otherwise it holds
                        ' the working-date grace test built earlier.
                        oraReportCmd.Parameters.Add("p_condparam", OracleType.VarChar).Value = strDPRenewalCond_15
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPTEMPODDTEXP", oraReportCmd, 0)

                    ElseIf Me.DBtype = DataBaseTypeEnum.sqlserver Then
                        ' Four slots: branch, condition text, upper branch and return value.
                        ReDim SpParam(3)
                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@CondParam ", System.Data.DbType.String, strDPRenewalCond_15, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPTEMPODDTEXP", SpParam, False, 0, True)

                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtreptitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Temporary OD Date Expired Due as on Date : " & mvrReportFor.ToString("dd/MMM/yyyy")
                    ' mWorkingDate is joined without a format, so its text follows the current
                    ' culture.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtsysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    If mintRepOnPrinter = 1 Then
                    End If

                ' Report file 239, insurance due dates. It sends the report date, the
                ' i.renewaldate condition built before the Select, and the UI culture name read
                ' just below.
                Case 35
                    Dim strLangid As String = ""
                    Dim objCulturInfo As System.Globalization.CultureInfo
                    objCulturInfo = System.Threading.Thread.CurrentThread.CurrentUICulture

                    ' The culture name is read before GetReport, so it is set even when the report
                    ' file then fails to load and the case exits.
                    strLangid = objCulturInfo.TextInfo.CultureName
                    If objReportExcep.GetReport(239, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_workingdate", OracleType.DateTime).Value = mvrReportFor
                        ' The i.renewaldate condition built before the Select is passed through
                        ' here unchanged.
                        oraReportCmd.Parameters.Add("p_condparam", OracleType.VarChar).Value = strSqlAirTravel
                        oraReportCmd.Parameters.Add("p_langid", OracleType.VarChar).Value = strLangid
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPINSURANCEDUEDT", oraReportCmd, 0)
                    Else  ' for sqlserver
                        ' Six slots: branch, date, condition, language, upper branch and return
                        ' value.
                        ReDim SpParam(5)

                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@CondParam ", System.Data.DbType.String, strSqlAirTravel, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@LangID", System.Data.DbType.String, strLangid, ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPINSURANCEDUEDT", SpParam, False, 0, True)


                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Insurance Date Due as on Date : " & mvrReportFor.ToString("dd/MM/yyyy")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    If mintRepOnPrinter = 1 Then
                    End If
                ' Report file 240, inspections due or stock revaluation. With renewal checking
                ' off, the procedure receives an empty condition.
                Case 37
                    If objReportExcep.GetReport(240, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_workingdate", OracleType.DateTime).Value = mvrReportFor
                        ' This passes the renewal-date-not-null condition. It is empty when
                        ' renewal checking is off.
                        oraReportCmd.Parameters.Add("p_condparam", OracleType.VarChar).Value = strDPRenewalCond10
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPINSPDUEREVOFSTOCK", oraReportCmd, 0)
                    Else ' for sqlserver

                        ' Five slots: branch, date, condition, upper branch and return value.
                        ReDim SpParam(4)
                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@CondParam ", System.Data.DbType.String, strDPRenewalCond10, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPINSPDUEREVOFSTOCK", SpParam, False, 0, True)


                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Inspection Due/ Revaluation of Stock as on Date : " & mvrReportFor.ToString("dd/MM/yyyy")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Now.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    BlnData = True
                    If mintRepOnPrinter = 1 Then
                    End If
                ' Report file 217, transactions in NPA accounts. Both procedures take the table
                ' name, so daily or month rows follow the report date.
                Case 38

                    If objReportExcep.GetReport(217, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("P_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("P_TableName", OracleType.VarChar).Value = dtsrting
                        oraReportCmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPTransactionInNpaAc", oraReportCmd, 0)
                    ElseIf Me.DBtype = DataBaseTypeEnum.sqlserver Then
                        ' Five slots: branch, date, table name, upper branch and return value.
                        ReDim SpParam(4)
                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TableName ", System.Data.DbType.String, dtsrting, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPTransactionInNpaAc", SpParam, False, 0, True)

                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "transaction in n.p.a. as on date " & mvrReportFor.ToString("dd/MMM/yyyy")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "date : " & Now.ToString("dd/MM/yyyy") & " time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtUserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "userid : " & userid & " / " & terminalid
                    BlnData = True
                    If mintRepOnPrinter = 1 Then
                    End If

                ' Report file 256, customer-linked accounts having NPA. Only the branch range and
                ' report date are sent, with no table name.
                Case 39
                    If objReportExcep.GetReport(256, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("P_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPCUSTLNKACHVNPA", oraReportCmd, 0)
                    Else ' for sqlserver
                        ReDim SpParam(3)

                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPCUSTLNKACHVNPA", SpParam, False, 0, True)


                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Customer Link A/c Having NPA on Date " & mvrReportFor.ToString("dd/MM/yyyy")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    If mintRepOnPrinter = 1 Then
                    End If
                    BlnData = True
                Case 40
                    ' Report file choice follows the same date test as the table name: 253 for the
                    ' working date, 9127 for other dates.
                    If mvrReportFor = mWorkingDate Then
                        If objReportExcep.GetReport(253, RptFileTypeEnum.File, True) = False Then Exit Function
                    Else
                        If objReportExcep.GetReport(9127, RptFileTypeEnum.File, True) = False Then Exit Function
                    End If
                    ' Files 253 and 9127 are both fed by the same procedure. Only the layout
                    ' loaded depends on the date.
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("P_TrnDate", OracleType.DateTime).Value = mvrReportFor
                        ' The working date is passed along with the transaction date so the
                        ' procedure can choose between current and archived data.
                        oraReportCmd.Parameters.Add("P_WorkingDate", OracleType.DateTime).Value = mWorkingDate 'for Archive
                        oraReportCmd.Parameters.Add("P_TableName", OracleType.VarChar).Value = dtsrting
                        oraReportCmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPOtherBranchTrans", oraReportCmd, 0)


                    Else ' for sqlserver
                        ' Six slots: branch, transaction date, working date, table name, upper
                        ' branch and return value.
                        ReDim SpParam(5)
                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mWorkingDate, ParameterDirection.Input) 'for archive
                        SpParam(3) = GetDBParameterWithoutCMD("@TableName ", System.Data.DbType.String, dtsrting, ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPOtherBranchTransaction", SpParam, False, 0, True)

                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Other Branch Transaction (ABB) as on Date " & mvrReportFor.ToString("dd/MM/yyyy")
                    ' The footer date here is the working date in a fixed format, not the system
                    ' date.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    If mintRepOnPrinter = 1 Then
                    End If
                    BlnData = True
                ' Report file 255, transactions of tie-up banks or branches. The table name goes
                ' to the procedure along with the branch range.
                Case 41
                    If objReportExcep.GetReport(255, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("P_WorkingDate", OracleType.DateTime).Value = mWorkingDate
                        oraReportCmd.Parameters.Add("P_TableName", OracleType.VarChar).Value = dtsrting
                        oraReportCmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPTRNTIEUPBANKBRANCH", oraReportCmd, 0)

                    Else ' for sqlserver
                        ReDim SpParam(4)

                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TableName ", System.Data.DbType.String, dtsrting, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPTRNTIEUPBANKBRANCH", SpParam, False, 0, True)


                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Transaction of Tie-up Bank/Branch as on Date " & mvrReportFor.ToString("dd/MM/yyyy")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    If mintRepOnPrinter = 1 Then
                    End If
                    BlnData = True
                ' Report file 242, temporary in-active marking. Oracle calls
                ' LANVOVEX_REPEXCPACTEMPINACTIVEMARK and SQL Server calls
                ' LANVOVEX_REPEXCPACTEMPINACTIVEMARKING, each with the second-date flag and the
                ' report type.
                Case 42
                    If objReportExcep.GetReport(242, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_ShowSecondDate", OracleType.Number).Value = ShowSecondDate
                        oraReportCmd.Parameters.Add("p_ByteReportType", OracleType.Number).Value = objReportExcep.mByteReportType
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPACTEMPINACTIVEMARK", oraReportCmd, 0)
                    Else ' not for oracle but for sqlserver
                        ' Six slots, in the same order as the Oracle inputs.
                        ReDim SpParam(5)

                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@ShowSecondDate ", System.Data.DbType.Int16, ShowSecondDate, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@ByteReportType ", System.Data.DbType.Int16, objReportExcep.mByteReportType, ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("LANVOVEX_REPEXCPACTEMPINACTIVEMARKING", SpParam, False, 0, True)


                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "A/c Temperary In-Active Marking on Date " & mvrReportFor.ToString("dd/MM/yyyy") & strSecondDateString
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    If mShowSecondDate = True Then
                        If (objReportExcep.mByteReportType <> 2) Then objReportExcep.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = False
                    Else
                        If (objReportExcep.mByteReportType <> 2) Then objReportExcep.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                    End If
                    If mintRepOnPrinter = 1 Then
                    End If
                    BlnData = True
                ' Report file 286, rejected transactions. The table name is passed, so a past
                ' report date reads the month table.
                Case 43


                    If objReportExcep.GetReport(286, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_TrnDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_TableName", OracleType.VarChar).Value = dtsrting
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPRejectedTrnList", oraReportCmd, 0)
                    Else ' for sqlserver
                        ' Five slots: branch, date, table name, upper branch and return value.
                        ReDim SpParam(4)

                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TableName", System.Data.DbType.String, dtsrting, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPRejectedTransactionList", SpParam, False, 0, True)

                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "List of Rejected Transactions For The Date:" & mvrReportFor.ToString("dd/MM/yyyy")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    If mintRepOnPrinter = 1 Then
                    End If
                    BlnData = True

                ' Report file 287, new customers opened. Besides the procedure rows, it reads one
                ' bank parameter below to set a formula field.
                Case 44
                    If objReportExcep.GetReport(287, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPNEWCUSTOMEROPENED", oraReportCmd, 0)
                    Else ' for sqlserver
                        ReDim SpParam(3)

                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPNEWCUSTOMEROPENED", SpParam, False, 0, True)

                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    ' The rows are bound before the bankparameters read, so the formula handling
                    ' that follows only adjusts a report that already has its data.
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    'check bankpara
                    Dim RsTemp1 As DataTable

                    ' This reads one bank parameter that decides the BankPara formula value.
                    RsTemp1 = OpenDataTable(" select custaditionalinfo from bankparameters ", RsTemp1, "", True)

                    Try
                        ' If the table has no row, or the value is DBNull, the line throws. The
                        ' empty Catch then leaves all three formula fields as the report file
                        ' defines them.
                        If RsTemp1.Rows(0)("custaditionalinfo") = 1 Then
                            ' The Integer is converted to the formula text "1" or "0". IndCust and
                            ' BussCust below are fixed at 1 and 3 for this report.
                            objReportExcep.m_Report.DataDefinition.FormulaFields.Item("BankPara").Text = 1
                        Else
                            objReportExcep.m_Report.DataDefinition.FormulaFields.Item("BankPara").Text = 0
                        End If
                        objReportExcep.m_Report.DataDefinition.FormulaFields.Item("IndCust").Text = 1
                        objReportExcep.m_Report.DataDefinition.FormulaFields.Item("BussCust").Text = 3
                    Catch ex As Exception
                    End Try
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "List of New Customers Opened On:" & mvrReportFor.ToString("dd/MM/yyyy")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    If mintRepOnPrinter = 1 Then
                    End If
                    BlnData = True


                ' Report file 105, standing instructions opened, shared with case 19. Its text
                ' objects are found in the second area by position, and the title uses
                ' mWorkingDate rather than the report date.
                Case 45
                    If objReportExcep.GetReport(105, RptFileTypeEnum.File, True) = False Then Exit Function
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPNEWSIOPENED", oraReportCmd, 0)

                    Else 'for sqlserver
                        ReDim SpParam(3)

                        SpParam(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPNEWSIOPENED", SpParam, False, 0, True)

                    End If
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & " / " & terminalid
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Standing Instruction Open As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                    If mintRepOnPrinter = 1 Then
                    End If
                    BlnData = True

                ' Report file 9009, signatures or photographs not received. A scratch table name
                ' is generated first and sent as the first parameter on both databases.
                Case 46
                    If objReportExcep.GetReport(9009, RptFileTypeEnum.File, True) = False Then Exit Function
                    ' The name is "tmpSign", the time as hhmmss on the 12-hour clock, then a
                    ' random whole number from 0 to 999. Example: at 2:05:09 in the afternoon with
                    ' Rnd giving 0.4273, the name is tmpSign020509427. Two runs in the same clock
                    ' second with the same random value would get the same name.
                    strTempTable = "tmpSign" & CStr(Now.ToString("hhmmss")) & CStr(Int(Rnd() * 1000))
                    ' The Oracle call sends the report date as p_WorkingDate, while SQL Server
                    ' names the same value @TrnDate.
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        oraReportCmd = New OracleCommand
                        ' Oracle receives the scratch table name as P_TemTable and SQL Server as
                        ' @TemTable. The Finally block drops the table by the same name.
                        oraReportCmd.Parameters.Add("P_TemTable", OracleType.VarChar).Value = strTempTable
                        oraReportCmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPSignPhotoNotRecvd", oraReportCmd, 0)

                    ElseIf Me.DBtype = DataBaseTypeEnum.sqlserver Then
                        ' Five slots: scratch table, date, branch, upper branch and return value.
                        ReDim SpParam(4)
                        SpParam(0) = GetDBParameterWithoutCMD("@TemTable", System.Data.DbType.String, strTempTable, ParameterDirection.Input)
                        SpParam(1) = GetDBParameterWithoutCMD("@TrnDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        SpParam(2) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        SpParam(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        SpParam(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPSignaturesPhotoNotRecevied", SpParam, False, 0, True)

                    End If
                    ' An empty result still leaves through the Finally block, which drops the
                    ' scratch table by name just as on success.
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & " / " & terminalid
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Signatures /PhotoGraph not Recevied As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item(1).Sections.Item(0).ReportObjects.Item("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                    If mintRepOnPrinter = 1 Then
                    End If
                    BlnData = True

                ' Report file 9071, visa expiry. Like cases 48, 50, 51 and 52, this case wraps its
                ' whole body in the If on GetReport instead of exiting early.
                Case 47
                    Dim strLangid As String
                    strLangid = GetLangId()
                    ' A failed GetReport returns Nothing explicitly; BlnData is not changed.
                    If objReportExcep.GetReport(9071, RptFileTypeEnum.File, True) Then
                        If Me.DBtype = DataBaseTypeEnum.oracle Then
                            oraReportCmd = New OracleCommand
                            oraReportCmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                            oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                            oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                            oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                            dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPVISAEXPIRYDT", oraReportCmd, 0)
                        Else
                            ReDim SpParam(3)
                            SpParam(0) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                            SpParam(1) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                            SpParam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                            SpParam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                            dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPVISAEXPIRYDT", SpParam, False, 0, True)
                        End If
                        ' An empty result returns Nothing without setting BlnData.
                        If dssharetransactions.Rows.Count <= 0 Then
                            GetExceptionalReport = Nothing
                            Exit Function
                        End If
                        objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                        ' ReportDefinition.ReportObjects searches every section. Any missing
                        ' object is ignored by the empty Catch, and its saved text stays.
                        Try
                            DirectCast(objReportExcep.m_Report.ReportDefinition.ReportObjects.Item("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            DirectCast(objReportExcep.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Visa Expiry Report As On   " & mvrReportFor.ToString("dd/MMM/yyyy")
                            DirectCast(objReportExcep.m_Report.ReportDefinition.ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                        Catch ex As Exception
                        End Try
                        ' The return value and BlnData are set here, and the common ending then
                        ' sets the same two values again.
                        GetExceptionalReport = objReportExcep.m_Report
                        BlnData = True
                    Else
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If

                ' Report file 9073, passport expiry, built the same way as case 47 with its own
                ' procedures.
                Case 48
                    If objReportExcep.GetReport(9073, RptFileTypeEnum.File, True) Then
                        If Me.DBtype = DataBaseTypeEnum.oracle Then
                            oraReportCmd = New OracleCommand
                            oraReportCmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                            oraReportCmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                            oraReportCmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                            oraReportCmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                            dssharetransactions = OpenDataTableWithSP_Oracle("LANVOVEX_REPEXCPPASSPORTEXPIRYDT", oraReportCmd, 0)
                        Else
                            ReDim SpParam(3)
                            SpParam(0) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                            SpParam(1) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                            SpParam(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                            SpParam(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                            dssharetransactions = Me.OpenDataTableWithStoredProc("VSTL_REPEXCPPASSPORTEXPIRYDT", SpParam, False, 0, True)
                        End If
                        If dssharetransactions.Rows.Count <= 0 Then
                            GetExceptionalReport = Nothing
                            Exit Function
                        End If
                        objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                        ' Missing text objects in report file 9073 are tolerated in the same way
                        ' as in case 47.
                        Try
                            DirectCast(objReportExcep.m_Report.ReportDefinition.ReportObjects.Item("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            DirectCast(objReportExcep.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Passport Expiry Report As On   " & mvrReportFor.ToString("dd/MMM/yyyy")
                            DirectCast(objReportExcep.m_Report.ReportDefinition.ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                        Catch ex As Exception
                        End Try
                        GetExceptionalReport = objReportExcep.m_Report
                        BlnData = True
                    Else
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If

                Case 50
                    ' rptFileQuery is used here and in cases 51 and 54, where the SQL is built in
                    ' code instead of calling a procedure.
                    If objReportExcep.GetReport(9191, RptFileTypeEnum.rptFileQuery, True) Then
                        ' The two SELECTs of the UNION ALL must keep the same column count and
                        ' order. The 'BC' half fills OldBranch and NewBranch with empty strings
                        ' where the 'DD' half joins constituentbranch twice. h.* comes last in
                        ' both halves, so a change to historyofremitcorr changes both alike. The
                        ' date is formatted with SQLDATEFORMAT and usCulture, so the thread
                        ' culture does not change the literal.
                        sqlstr = "select U.alphacode as Epr ,U1.alphacode as Opr,Ac.Name,t.remconstituentbankcode,OldFavouring,newfavouring,c.name as OldBranch, c1.name  as NewBranch,h.* from historyofremitcorr h,trnremitdetails t ,users U,users U1, constituentbranch c, constituentbranch c1,accounts Ac where t.auto = h.trnremdetauto and t.trndate = h.trndate and c.cbcode = t.remconstituentbankcode and c.cbrcode = oldremconstituentbranchcode and c1.cbcode = t.remconstituentbankcode  and c1.cbrcode = Newremconstituentbranchcode  and h.subtrcode ='DD' and u.code=h.EntryOpr and u1.code =h.AuthoOpr and Ac.acno=h.acno  and EntryDate = '" & mvrReportFor.ToString(SQLDATEFORMAT(False), usCulture) & "'"
                        ' The date literal ends with a closing quote, and "union all" follows it
                        ' with no space. The quote itself separates the two tokens, so the SQL
                        ' still parses.
                        sqlstr = sqlstr & "union all  select  U.alphacode as Epr ,U1.alphacode as Opr,Ac.Name,t.remconstituentbankcode,OldFavouring,newfavouring, '' as OldBranch,''  as NewBranch,  h.* from historyofremitcorr h,trnremitdetails t,users U,users U1,accounts Ac  where t.auto = h.trnremdetauto and t.trndate = h.trndate  and h.subtrcode ='BC' and u.code=h.EntryOpr and u1.code =h.AuthoOpr and Ac.acno=h.acno and  EntryDate = '" & mvrReportFor.ToString(SQLDATEFORMAT(False), usCulture) & "'"
                        ' Only SQL Server gets an ORDER BY. On Oracle the rows come back in no
                        ' defined order.
                        If Me.DBtype = DataBaseTypeEnum.sqlserver Then
                            sqlstr &= " order by h.Acno "
                        End If
                        dssharetransactions = OpenDataTable(sqlstr, "", True)
                        If dssharetransactions.Rows.Count <= 0 Then
                            GetExceptionalReport = Nothing
                            Exit Function
                        End If
                        ' The query is logged only when it returned rows, because the empty-result
                        ' exit comes first.
                        AddToLog("GetExceptionalReport", sqlstr)
                        objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                        Try
                            DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Inter Branch Transaction as on Date " & mvrReportFor.ToString("dd/MM/yyyy")
                            DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                        Catch ex As Exception
                        End Try
                        GetExceptionalReport = objReportExcep.m_Report
                        BlnData = True
                    Else
                        ' A failed GetReport returns Nothing without touching BlnData.
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If

                ' Case 49 builds its SQL inline and picks report file 253 or 9127 by the same date
                ' test as case 40.
                Case 49
                    If mvrReportFor = mWorkingDate Then
                        If objReportExcep.GetReport(253, RptFileTypeEnum.File, True) = False Then Exit Function
                        ' The daily version selects pendingclg and draftclg; the month-table
                        ' version below does not. Each column list must match its own report file,
                        ' 253 or 9127, which are chosen by the same date test.
                        sqlstr = "SELECT  a.FundsTrf, a.TrnDate, a.BranchCode, b.CustomerNumber, a.Acno, b.Name, a.CrDr, a.TDBatchNumber, CASE WHEN (a.vouchertype = 13 AND Type = 3)  THEN 'Cash' ELSE T .Name END AS Type, a.ChequeNumber, a.CurrencyAmount AS Amount, a.Particulars, OP.AlphaCode AS OPR,  sp.AlphaCode AS SPR, AM.ClearBalance,am.pendingclg,am.draftclg,a.currencycode,a.TransactionCode  FROM  dailytransactions  a INNER JOIN  Accounts b ON a.Acno = b.Acno INNER JOIN  TransactionType t ON a.Type = t.Code LEFT OUTER JOIN  AccountMaster AM ON a.BranchCode = AM.BranchCode AND a.Acno = AM.Acno LEFT OUTER JOIN  Users OP ON OP.Code = a.Operator LEFT OUTER JOIN  Users sp ON sp.Code = a.Supervisor  WHERE (" & GetIsNullForSQL() & "(a.Status, 0) = 0) AND (a.Type < 26)  AND (a.Authorised = 1) AND ( a.trndate = '" & GetDateStringForSQL(mvrReportFor, False) & "' )  AND (a.BranchCode <> a.TransactionCode) AND (a.Acno NOT IN  (SELECT HOAccountNumber  FROM BranchHOAccounts))"
                    Else
                        ' This gives the same month table name as the start of the function,
                        ' without the padding used for the procedures.
                        dtsrting = GetTrnMonthTableName(mvrReportFor, True)
                        If objReportExcep.GetReport(9127, RptFileTypeEnum.File, True) = False Then Exit Function
                        sqlstr = "SELECT  a.FundsTrf, a.TrnDate, a.BranchCode, b.CustomerNumber, a.Acno, b.Name, a.CrDr, a.TDBatchNumber, CASE WHEN (a.vouchertype = 13 AND Type = 3)  THEN 'Cash' ELSE T .Name END AS Type, a.ChequeNumber, a.CurrencyAmount AS Amount, a.Particulars, OP.AlphaCode AS OPR,  sp.AlphaCode AS SPR, AM.ClearBalance,a.currencycode,a.TransactionCode  FROM  " & dtsrting & "  a INNER JOIN  Accounts b ON a.Acno = b.Acno INNER JOIN  TransactionType t ON a.Type = t.Code LEFT OUTER JOIN  AccountMaster AM ON a.BranchCode = AM.BranchCode AND a.Acno = AM.Acno LEFT OUTER JOIN  Users OP ON OP.Code = a.Operator LEFT OUTER JOIN  Users sp ON sp.Code = a.Supervisor  WHERE (" & GetIsNullForSQL() & "(a.Status, 0) = 0) AND (a.Type < 26)  AND (a.Authorised = 1) AND ( a.trndate = '" & GetDateStringForSQL(mvrReportFor, False) & "' )  AND (a.BranchCode <> a.TransactionCode) AND (a.Acno NOT IN  (SELECT HOAccountNumber  FROM BranchHOAccounts))"
                    End If
                    ' BETWEEN includes both ends: branches 10 and 12 give rows for 10, 11 and 12.
                    ' If mToBrCode is below mBranchCode, the range holds no rows and the report
                    ' comes back empty.
                    sqlstr = sqlstr & " and a.branchcode between  " & mBranchCode & " and " & mToBrCode & " "
                    ' For any branch other than head office, rows whose TransactionCode is the
                    ' selected branch itself are left out.
                    If mBranchCode <> HOBRANCHCODE Then
                        ' Example: when mBranchCode is 12 and differs from HOBRANCHCODE, the text
                        ' gains " and A.transactioncode <> 12". For the head office branch, no
                        ' such condition is added.
                        sqlstr = sqlstr & " and A.transactioncode <> " & mBranchCode
                    End If
                    ' The ORDER BY is appended last, after both branch filters, so any new
                    ' condition must be added before this line.
                    sqlstr &= " Order By A.Acno"
                    ' The log key carries the case number, giving GetExceptionalReport-49.
                    AddToLog("GetExceptionalReport-" & CInt(mintExceptionRep), sqlstr)
                    ' The query runs after it is logged, so the log holds the text even if the
                    ' query fails.
                    dssharetransactions = OpenDataTable(sqlstr, "", True)
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Inter Branch Transaction as on Date " & mvrReportFor.ToString("dd/MM/yyyy")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    If mintRepOnPrinter = 1 Then
                    End If
                    BlnData = True

                ' Report file 9200, loaded as a query-type report. The query joins Accounttype,
                ' Accounts and IntRateMasterDefault, orders by account number, and applies no
                ' branch filter.
                Case 51
                    If objReportExcep.GetReport(9200, RptFileTypeEnum.rptFileQuery, True) Then
                        ' Accounts are picked by OpeningDate equal to mWorkingDate, not the report
                        ' date.
                        sqlstr = "Select AlphaCode, A.Acno, Name, RateType, DefRate, NewRate From Accounttype at, Accounts A, IntRateMasterDefault I where at.code = a.actype and A.Acno = I.Acno and A.OpeningDate = '" & mWorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "' Order By A.Acno"
                        ' The query runs before logging. An empty result returns Nothing with no
                        ' log entry and with BlnData untouched.
                        dssharetransactions = OpenDataTable(sqlstr, "", True)
                        If dssharetransactions.Rows.Count <= 0 Then
                            GetExceptionalReport = Nothing
                            Exit Function
                        End If
                        AddToLog("GetExceptionalReport", sqlstr)
                        objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                        Try
                            DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Inter Branch Transaction as on Date " & mvrReportFor.ToString("dd/MM/yyyy")
                            DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                        Catch ex As Exception
                        End Try
                        GetExceptionalReport = objReportExcep.m_Report
                        BlnData = True
                    Else
                        ' Here too a failed GetReport returns Nothing and leaves BlnData as
                        ' passed.
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If

                ' The UI culture name is read before GetReport and passed to GetSubQueryForLang,
                ' whose result is spliced into the FROM clause as the SecurityNature source.
                Case 52
                    Dim strlang As String = ""
                    Dim objCulturInfo As System.Globalization.CultureInfo
                    objCulturInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
                    strlang = objCulturInfo.TextInfo.CultureName
                    ' The multi-language report file is used, and the same UI culture name selects
                    ' the SecurityNature text.
                    If objReportExcep.GetReport(10195, RptFileTypeEnum.rptFileMultiLang, True) Then
                        ' The language subquery is aliased SecurityNature, so the join and select
                        ' refer to it by that name. Only mBranchCode is used, accounts with status
                        ' 9 are left out, and rows with Auto of zero or less are skipped.
                        sqlstr = "select dl.AcNo,ac.Name,dl.BranchCode,dl.LimitNo,dl.DocumentCode,dm.description as DocDescr,dl.SecurityNature,SecurityNature.Descr as SecNatureDescr,dl.EntryDate,ac.Actype,at.alphacode,dl.Reason    from  documentnotrecvlog dl  left outer join  " & GetSubQueryForLang("SecurityNature", strlang) & " on dl.SecurityNature = SecurityNature.code  inner join documentmaster dm on dl.DocumentCode = dm.auto  inner join accounts ac on dl.AcNo = ac.acno  inner join accounttype at on ac.actype = at.code   where dl.BranchCode = ac.branchcode and  " & GetIsNullForSQL() & "(ac.status,0) <> 9 and dl.EntryDate = '" & GetDateStringForSQL(mvrReportFor, False) & "' and dl.BranchCode = " & mBranchCode & "  and dl.Auto > 0 "
                        ' The query runs before logging, and the empty-result exit comes before
                        ' the log too, so only a query that returned rows is logged.
                        dssharetransactions = OpenDataTable(sqlstr, "", True)
                        If dssharetransactions.Rows.Count <= 0 Then
                            GetExceptionalReport = Nothing
                            Exit Function
                        End If
                        AddToLog("GetExceptionalReport", sqlstr)
                        objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                        Try
                            DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Document Not Received As On Date " & mvrReportFor.ToString("dd/MM/yyyy")
                            DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                        Catch ex As Exception
                        End Try
                        GetExceptionalReport = objReportExcep.m_Report
                        BlnData = True
                    Else
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If

                Case 53
                    ' When GetReport returns False, no query runs. dssharetransactions is still
                    ' the empty table from the start, so the check below returns Nothing with
                    ' BlnData False.
                    If objReportExcep.GetReport(10169, RptFileTypeEnum.File, True) Then
                        If Me.DBtype = DataBaseTypeEnum.oracle Then
                            ' DATE is a reserved word in Oracle, so the alias is written as the
                            ' quoted identifier "Date". The inner ORDER BY with rownum < 2 takes
                            ' the earliest credit by entrytime; the SQL Server query does the same
                            ' with TOP 1. The first credit must be at least 100000, and so must
                            ' the grouped amount. The BETWEEN has the same date at both ends, so
                            ' it covers one opening day. dr."Date" = ac.OpeningDate keeps accounts
                            ' whose earliest credit falls on that opening day. Only mBranchCode is
                            ' used; mToBrCode is ignored.
                            sqlstr = "select ac.acno,dr.amount,dr.""Date"", ac.Name, C.ResAddress1,C.ResAddress2,C.ResAddress3,C.ResCity,C.ResPhone1,C.ResPin  from Accounts Ac, Customer C,  (select a.acno as acno,d.amount as amount, min(d.trndate) as ""Date"" from  " & dtsrting & " D,Accounts a where d.CrDr = 1 and a.Acno=d.Acno  and a.openingdate between '" & GetDateStringForSQL(mvrReportFor, False) & "' and '" & GetDateStringForSQL(mvrReportFor, False) & "'  and a.branchcode = " & mBranchCode & "  and d.authorised=1 and nvl(d.status,0)=0 and d.TrnDate >= '" & GetDateStringForSQL(mvrReportFor, False) & "'  and (select * from (select Amount from  " & dtsrting & "  where acno = d.Acno and crdr=1 and  authorised=1  and nvl(status,0)=0 and type<26 order by entrytime) where rownum < 2)>= 100000 and a.basetype in (2,3,4)  group by a.Acno,d.amount) dr where dr.acno=ac.acno and ac.customernumber =c.Code and dr.""Date""=ac.OpeningDate and dr.amount >= 100000 order by  ac.OpeningDate,ac.Acno "
                        Else
                            ' This is the SQL Server form of the Oracle text above: isnull instead
                            ' of nvl, TOP 1 instead of rownum, and Date unquoted. The two must
                            ' stay in step so both databases list the same accounts.
                            sqlstr = "select ac.acno,dr.amount,dr.Date, ac.Name, C.ResAddress1,C.ResAddress2,C.ResAddress3,C.ResCity,C.ResPhone1,C.ResPin  from Accounts Ac, Customer C,  (select a.acno as acno,d.amount as amount, min(d.trndate) as Date from  " & dtsrting & " D,Accounts a where d.CrDr = 1 and a.Acno=d.Acno  and a.openingdate between '" & GetDateStringForSQL(mvrReportFor, False) & "' and '" & GetDateStringForSQL(mvrReportFor, False) & "'  and a.branchcode = " & mBranchCode & "  and d.authorised=1 and isnull (d.status,0)=0 and d.TrnDate >= '" & GetDateStringForSQL(mvrReportFor, False) & "'  and (select top 1 Amount from  " & dtsrting & "  where acno = d.Acno and crdr=1 and  authorised=1  and isnull (status,0)=0 and type<26 order by entrytime) >= 100000 and a.basetype in (2,3,4)  group by a.Acno,d.amount)as dr where dr.acno=ac.acno and ac.customernumber =c.Code and dr.Date=ac.OpeningDate and dr.amount >= 100000 order by  ac.OpeningDate,ac.Acno "
                        End If
                        ' This is the only place case 53 fills dssharetransactions. The row check
                        ' below covers both the loaded and the not-loaded paths.
                        dssharetransactions = OpenDataTable(sqlstr, "", True)
                    End If
                    ' sqlstr is logged whether or not GetReport succeeded, and before the
                    ' empty-result check.
                    AddToLog("GetListAcAboveOneLac", sqlstr)
                    ' Count = 0 behaves the same as the <= 0 used elsewhere, since a row count is
                    ' never negative.
                    If dssharetransactions.Rows.Count = 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    ' These two text objects are looked up without a Try, so if they are missing
                    ' from the report file the whole call fails. The subtitle below is guarded and
                    ' may be missing.
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                    Try
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("RepSubTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Accounts Opening By Cash Above One Lac on " & mvrReportFor.ToString("dd/MM/yyyy")
                    Catch ex As Exception
                    End Try
                    ' Here the rows are bound after the text objects are set, the reverse of most
                    ' cases. Both steps act on the same m_Report before it is returned.
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)

                Case 54
                    ' A failed GetReport returns Nothing.
                    If objReportExcep.GetReport(10176, RptFileTypeEnum.rptFileQuery, True) = False Then
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    ' No branch filter is applied; every rejection on the report date is listed.
                    sqlstr = "select AR.Acno,A.Name,A.Customernumber,A.BaseType,A.AcType,AR.Reason,AR.Spr,AR.RejectDate, U.AlphaCode, AT.Accountname  from accountrejectreasons AR,Accounts A,users U,Accounttype AT  where AR.Acno = A.Acno  and U.Code = AR.Spr  and A.AcType = AT.Code  and AR.RejectDate = '" & GetDateStringForSQL(mvrReportFor, False) & "'"
                    ' Logging comes before the query runs here, so the text is recorded even if
                    ' the query fails.
                    AddToLog("GetAcRejectReasonReg", sqlstr)
                    dssharetransactions = OpenDataTable(sqlstr, "", True)
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    Try
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' The EN-US culture keeps the month abbreviation in English whatever the
                        ' thread culture is.
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Rejected Account List AS On " & mvrReportFor.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    Catch ex As Exception
                    End Try

                Case 56
                    Dim objFriTrans As dFriTrans = New dFriTrans
                    ' Report file 10305, unclaimed accounts. A failed load returns Nothing with
                    ' BlnData untouched.
                    If objReportExcep.GetReport(10305, RptFileTypeEnum.File, True) = False Then
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    If mvrReportFor = mWorkingDate Then
                        ' For the working date the rows come from dFriTrans. For other dates they
                        ' come from AcTypeTransfer, matched on the account's LastOperationDate,
                        ' and rows with status 9 are left out.
                        dssharetransactions = objFriTrans.GetRecordsForUnclaimedAccounts(mvrReportFor)
                    Else
                        ' vbTab is the whitespace between From and AcTypeTransfer. Removing it
                        ' would join the keyword and the table name.
                        sqlstr = " SElect a.BranchCode ,a.FromAcNo ," & GetIsNullForSQL() & "(b.Name,'') as AccountName,  b.Actype as AcType ,b.CurrencyCode ,c.LastOperationDate,  a.Amount as ClearBalance   From" & vbTab & "AcTypeTransfer a , accounts b ,AccountMaster c   where(a.FromAcNo = b.acno And " & GetIsNullForSQL() & "(a.status, 0) <> 9)  and b.Acno = c.acno and  c.LastOperationDate = '" & GetDateStringForSQL(mvrReportFor, False) & "' "
                        dssharetransactions = OpenDataTable(sqlstr, "", True)
                    End If
                    ' sqlstr is set only on the past-date path; for the working date it holds
                    ' whatever an earlier assignment left.
                    AddToLog("GetUnClaimedReg", sqlstr)
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    Try
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' The fixed EN-US culture gives an English month abbreviation here too.
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UnClaimed Account List AS On " & mvrReportFor.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    Catch ex As Exception
                    End Try

                ' Cases 57 to 64 place the called method's report in objReportExcep.m_Report. If
                ' an exception then sets BlnData False, the Finally block closes and disposes that
                ' report as well.
                Case 57
                    Dim objReportHO As ClsReportHO = New ClsReportHO
                    ' The report date is passed as both the start and end of the range, and the
                    ' branch code is passed as a string.
                    objReportExcep.m_Report = objReportHO.getCustomerDocumentReceived(BlnData, 0, vbNullChar, mvrReportFor, mvrReportFor, 0, 0, userid, terminalid, CStr(mBranchCode), mWorkingDate, mCityCode, 1, 0, Date.MinValue, Date.MinValue)

                Case 58
                    ' CShort raises OverflowException for a branch code above 32767. The Catch
                    ' then wraps it and throws it again.
                    objReportExcep.m_Report = GetDuplicateCustOpenedList(BlnData, mvrReportFor, CShort(mBranchCode), mWorkingDate, userid, terminalid, Nothing)

                Case 61
                    Dim objReport5 As clsReport5 = New clsReport5
                    ' The fixed argument 2 is passed to the called method as it stands.
                    objReportExcep.m_Report = objReport5.GetLimitOverDrawnCashInTransit(BlnData, mvrReportFor, 2, mWorkingDate, CShort(mBranchCode), userid, terminalid)

                Case 62
                    ' mvrReportFor is passed as both dates, so the change report covers one day.
                    objReportExcep.m_Report = GetCreditRatingRateChange(BlnData, mBranchCode, mvrReportFor, mvrReportFor, 0, 0, mWorkingDate, userid, terminalid)

                Case 63
                    ' mWorkingDate fills all three date arguments, so the report date chosen for
                    ' this run does not reach this report.
                    objReportExcep.m_Report = GetEmployeeRetireRegister(BlnData, mWorkingDate, mWorkingDate, mWorkingDate, userid, terminalid)

                Case 64
                    ' The same CShort narrowing as in case 58 applies: a branch code above 32767
                    ' raises OverflowException into the Catch.
                    objReportExcep.m_Report = GetRetireEmployeeAcList(BlnData, mvrReportFor, CShort(mBranchCode), mWorkingDate, userid, terminalid)

                ' Report file 13452. It lists authorised, status-0 transactions with CrDr 1 or 4
                ' on basetype-1 accounts for the report date, taken from the daily or month table.
                Case 68
                    Dim strTbName As String = ""
                    If objReportExcep.GetReport(13452, RptFileTypeEnum.File, True) = False Then
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    ' This uses the same date test as the start of the function, so the working
                    ' date reads dailytransactions and other dates read the month table.
                    If mvrReportFor = mWorkingDate Then
                        strTbName = "dailytransactions"
                    Else
                        strTbName = GetTrnMonthTableName(mvrReportFor, True)
                    End If
                    ' With an inner join, the filters in the ON clause act as WHERE filters would.
                    ' Rows are limited to the selected branch through TransactionCode, and
                    ' mToBrCode is not used. The table name is written without the spaces that
                    ' dtsrting carries.
                    sqlstr = " select a.trnDate,a.branchcode,a.acno as acn, a.actype as atype,  am.name,a.tokenid,a.scrollid,a.auto as autono,a.vouchernumber,a.particulars,  a.chequenumber,a.chequedate, a.transactionCode,OPR.AlphaCode OprName,SPR.AlphaCode SprName,     a.currencyAmount as amount,a.entrynode as node,a.depositnumber as Depno,a.crdr,a.CurrencyCode    from " & strTbName & " a inner join accounts am on am.basetype=1 AND A.Status=0 AND A.Authorised = 1 AND (A.Crdr=1 or A.Crdr=4)  and a.trnDate = '" & GetDateStringForSQL(mvrReportFor, False) & "'  and am.acno = a.acno and am.status <> 9 and a.type<26 and a.type>0  And a.VoucherTakenFrom not in (1038)    and a.TransactionCode = " & mBranchCode & " left outer join users OPR on OPR.code = a.operator  left outer join users SPR on SPR.code = a.supervisor  order BY a.actype,a.transactionCode, a.acno "
                    ' The query runs before logging. Since logging comes before the row check, an
                    ' empty result is still logged.
                    dssharetransactions = OpenDataTable(sqlstr, "", True)
                    AddToLog("GetExceptionalReport", sqlstr)
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    Try
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' The title uses the fixed EN-US month abbreviation, matching cases 54 and
                        ' 56.
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "GL/PL Cash Transaction Register AS On " & mvrReportFor.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    Catch ex As Exception
                    End Try

                ' Report file 13454. The operator column is chosen per database before the rest of
                ' the SQL is assembled around it.
                Case 69
                    Dim strOprColumn As String = ""
                    If objReportExcep.GetReport(13454, RptFileTypeEnum.File, True) = False Then
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    ' The Oracle form with rownum < 2 and the SQL Server form with TOP 1 each
                    ' return one operator per account. Neither has an ORDER BY, so when several
                    ' operators qualify, which one appears is not fixed.
                    If Me.DBtype = DataBaseTypeEnum.oracle Then
                        strOprColumn = "(select U.AlphaCode from dailytransactions D inner join users U on D.operator = U.code where acno=a.acno and status=0 and rownum<2) Opr "
                    ElseIf Me.DBtype = DataBaseTypeEnum.sqlserver Then
                        strOprColumn = "(select top 1 U.AlphaCode from dailytransactions D inner join users U on D.operator = U.code where acno=a.acno and status=0) Opr "
                    End If
                    ' This reads dailytransactions whatever mvrReportFor is. It lists accounts
                    ' with a zero clear balance that have status-0 entries in the daily table.
                    sqlstr = " select a.acno,a.name,a.actype,ac.accountname,a.basetype, " & strOprColumn & " from accountmaster am   inner join accounts a on am.acno = a.acno     inner join accounttype ac on a.basetype= ac.basetype and a.actype = ac.code    where am.clearbalance=0  and a.acno in (select acno from dailytransactions where status=0)  order by a.basetype,a.acno "
                    dssharetransactions = OpenDataTable(sqlstr, "", True)
                    ' As in case 68, the text is logged after the query runs and before the
                    ' empty-result check.
                    AddToLog("GetExceptionalReport", sqlstr)
                    If dssharetransactions.Rows.Count <= 0 Then
                        BlnData = False
                        GetExceptionalReport = Nothing
                        Exit Function
                    End If
                    objReportExcep.m_Report.Database.Tables(0).SetDataSource(dssharetransactions)
                    Try
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' The title uses mWorkingDate, in line with the daily-only query.
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Zero Balance A/c List AS On " & mWorkingDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        DirectCast(objReportExcep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & userid & " / " & terminalid
                    Catch ex As Exception
                    End Try

                ' Numbers with no case return Nothing and leave BlnData as passed.
                Case Else
                    GetExceptionalReport = Nothing
                    Exit Function
            End Select

            ' Control reaches this point from the cases that build their report inline and from
            ' cases 57 to 64. The delegating cases (2, 4, 6, 11, 13, 15, 16, 18, 21, 22 and 71)
            ' leave earlier with their own return value and BlnData. For cases 57 to 64, this line
            ' replaces the BlnData value the called method returned with True.
            BlnData = True
            ' In case 33 with mintRepOnPrinter = 1, m_Report has already been set to Nothing. This
            ' line then returns Nothing while BlnData is True, and the Finally block finds nothing
            ' to dispose.
            GetExceptionalReport = objReportExcep.m_Report

        Catch ex As Exception
            ' Any failure is wrapped with the method and module name and thrown again. This
            ' includes a report object name missing from a report file, a failed DirectCast, and
            ' an OverflowException from CShort. The Finally block runs before the exception leaves
            ' the function.
            BlnData = False
            ' BlnData was just set False, so before the wrapped exception reaches the caller the
            ' Finally block disposes any report held in m_Report. That includes a delegate's
            ' report stored by cases 57 to 64.
            Throw LANVOVEXError(ex, "GetExceptionalReport", g_modName, True)
        Finally
            ' Only case 46 gives strTempTable a value. Dropping it here runs after success, after
            ' an empty result and after an exception. This keeps the scratch table from outliving
            ' the call.
            If strTempTable.Trim <> "" Then DropTableExist(strTempTable, True)
            ' The cleanup here depends on BlnData alone. Some paths leave without setting it: a
            ' failed GetReport, and the empty-result exits of cases 3, 5, 7, 8, 9, 10, 12, 47, 48,
            ' 50, 51 and 52. On those paths it keeps the value the caller passed in. So the loaded
            ' report is closed and disposed only if that value, or one set earlier in this call,
            ' is False. Success paths set it to True first, which leaves the report open for the
            ' caller.
            If BlnData = False Then
                ' The check skips disposal on paths where no report was stored in m_Report.
                If objReportExcep.m_Report IsNot Nothing Then
                    Try
                        ' Close sits in its own Try so that a failure there still lets Dispose run
                        ' and the field be cleared. An exception thrown by Dispose is not caught
                        ' here; it would take the place of any exception already leaving the Try
                        ' block.
                        objReportExcep.m_Report.Close()
                    Catch
                    End Try
                    ' Dispose runs after Close whether or not Close threw, releasing the report
                    ' document's resources.
                    objReportExcep.m_Report.Dispose()
                    ' Clearing the field after disposal leaves objReportExcep with no reference to
                    ' the disposed document.
                    objReportExcep.m_Report = Nothing
                    objReportExcep = Nothing

                End If
            End If
        End Try

    End Function


End Class
