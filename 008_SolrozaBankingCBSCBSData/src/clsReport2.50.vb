' Builds three Crystal Reports documents for the banking system: a transfer scroll tally, a list
' of large-value transactions with customer details, and an advance/overdraft limit listing. Each
' method first loads its report template through clsCallReport.GetReport and gives up if that
' fails. It then fills a DataTable, either from a stored procedure (Oracle or SQL Server, chosen
' by DBType) or from SQL text built in the method. It binds that table to the report's first
' database table and writes header and footer text objects. The ByRef flag is set True only on the
' path that returns a report, so callers check it before using the result.
Option Strict Off
Option Explicit On
Imports System.Data
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.DAL
Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Returns the transfer tally report, or Nothing when the template cannot be loaded or the
    ''' procedure returns no rows. mBatchTally (1 to 3) picks the title text, and mAuthorised (1 to
    ''' 3) adds a prefix to it. mScrollDate differs from mWorkingDate for past dates, and that
    ''' choice selects the monthly rather than the daily transaction set.
    ''' </summary>
    Public Function GetTrnTallyRep_SP(ByRef blndata As Boolean, ByVal DeptStatus As Int32, _
                                      ByVal DeptSelection As Int32, ByVal DeptVal As Int32, ByVal DeptName As String, _
                                      ByVal pFromCurrency As String, ByVal pTrnType As String, ByVal mBatchTally As Int16, _
                                      ByVal mAuthorised As Int16, ByVal mScrollDate As Date, ByVal mTerminalNo As Int32, _
                                      ByVal mWorkingDate As Date, ByVal mBranchCode As Int32, ByVal userid As String, ByVal terminalid As Int32, Optional ByVal showsecondDate As Boolean = False, _
                                        Optional ByVal sBType As String = "", Optional ByVal sSchType As String = "", _
                                            Optional ByVal mFromBranch As Int32 = 0, Optional ByVal mToBranch As Int32 = 0, _
                        Optional ByVal mScrollDateTo As DateTime = #12:00:00 AM#) As ReportDocument
        'Name: GetTrnTallyRep_SP
        'Purpose: To get Bind Data
        'Return: Get Bind Data

        Dim dt As DataTable
        ' Holds the loaded template; m_Report is the ReportDocument that is filled and returned.
        Dim clsreports As clsCallReport
        Dim cmd As OracleCommand = Nothing
        Try
            Dim sqlParams() As SqlParameter
            ' Cleared first so that every early exit below leaves the caller with False.
            blndata = False

            clsreports = New clsCallReport
            ' Without the template there is nothing to bind to, so the function ends and returns
            ' Nothing.
            If Not clsreports.GetReport(124, EnumClass.RptFileTypeEnum.Reports, True) Then
                Exit Function
            End If

            ' Both branches pass the same inputs, in the same order, to the same procedure. A
            ' parameter added to one branch needs a matching one in the other.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                cmd = New OracleCommand
                cmd.Parameters.Add("p_DeptStatus", OracleType.Int32).Value = DeptStatus
                cmd.Parameters.Add("p_DeptSelection", OracleType.Int32).Value = DeptSelection
                cmd.Parameters.Add("p_DeptVal", OracleType.Int32).Value = DeptVal
                cmd.Parameters.Add("p_DeptName", OracleType.VarChar).Value = DeptName
                cmd.Parameters.Add("p_pFromCurrency", OracleType.VarChar).Value = pFromCurrency
                cmd.Parameters.Add("p_pTrnType", OracleType.VarChar).Value = pTrnType
                cmd.Parameters.Add("p_mBatchTally", OracleType.Int32).Value = mBatchTally
                cmd.Parameters.Add("p_mAuthorised", OracleType.Int32).Value = mAuthorised
                cmd.Parameters.Add("p_mScrollDate", OracleType.DateTime).Value = mScrollDate
                cmd.Parameters.Add("p_mTerminalNo", OracleType.Int32).Value = mTerminalNo
                cmd.Parameters.Add("p_mWorkingDate", OracleType.DateTime).Value = mWorkingDate
                cmd.Parameters.Add("p_mBranchCode", OracleType.Int32).Value = mBranchCode
                cmd.Parameters.Add("p_userid", OracleType.VarChar).Value = userid
                cmd.Parameters.Add("p_sBType", OracleType.VarChar).Value = sBType
                cmd.Parameters.Add("p_sSchType", OracleType.VarChar).Value = sSchType
                ' For example, a scroll date one day before the working date sends
                ' MONTHLYTRANSACTIONS, and equal dates send DAILYTRANSACTIONS. The SQL Server
                ' branch makes the same choice.
                If mScrollDate <> mWorkingDate Then
                    cmd.Parameters.Add("p_strTranTally", OracleType.VarChar).Value = "MONTHLYTRANSACTIONS"
                Else
                    cmd.Parameters.Add("p_strTranTally", OracleType.VarChar).Value = "DAILYTRANSACTIONS"
                End If
                cmd.Parameters.Add("p_mFromBranch", OracleType.Int32).Value = mFromBranch
                cmd.Parameters.Add("p_mToBranch", OracleType.Int32).Value = mToBranch
                cmd.Parameters.Add("p_mScrollDateTo", OracleType.DateTime).Value = mScrollDateTo
                ' The Oracle procedure returns its rows through this output cursor, which
                ' OpenDataTableWithSP_Oracle reads into dt.
                cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                dt = OpenDataTableWithSP_Oracle("VSTL_REPTRANSFERTALLY", cmd, 0)
                cmd = Nothing
            Else

                ' Makes the array 20 slots long (indexes 0 to 19), one for each parameter filled
                ' below, including the return value at index 19.
                ReDim sqlParams(19)
                'Set the Stored Procedure Parameter...
                sqlParams(0) = GetDBParameterWithoutCMD("@DeptStatus", System.Data.DbType.Int16, DeptStatus, ParameterDirection.Input)
                sqlParams(1) = GetDBParameterWithoutCMD("@DeptSelection", System.Data.DbType.Int16, DeptSelection, ParameterDirection.Input)
                sqlParams(2) = GetDBParameterWithoutCMD("@DeptVal", System.Data.DbType.Int16, DeptVal, ParameterDirection.Input)
                sqlParams(3) = GetDBParameterWithoutCMD("@DeptName", System.Data.DbType.String, DeptName, ParameterDirection.Input)
                sqlParams(4) = GetDBParameterWithoutCMD("@pFromCurrency", System.Data.DbType.String, pFromCurrency, ParameterDirection.Input)
                sqlParams(5) = GetDBParameterWithoutCMD("@pTrnType", System.Data.DbType.String, pTrnType, ParameterDirection.Input)
                sqlParams(6) = GetDBParameterWithoutCMD("@mBatchTally", System.Data.DbType.Int16, mBatchTally, ParameterDirection.Input)
                sqlParams(7) = GetDBParameterWithoutCMD("@mAuthorised", System.Data.DbType.Int16, mAuthorised, ParameterDirection.Input)
                sqlParams(8) = GetDBParameterWithoutCMD("@mScrollDate", System.Data.DbType.Date, mScrollDate, ParameterDirection.Input)
                sqlParams(9) = GetDBParameterWithoutCMD("@mTerminalNo", System.Data.DbType.Int32, mTerminalNo, ParameterDirection.Input)
                sqlParams(10) = GetDBParameterWithoutCMD("@mWorkingDate", System.Data.DbType.Date, mWorkingDate, ParameterDirection.Input)
                sqlParams(11) = GetDBParameterWithoutCMD("@mBranchCode ", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                sqlParams(12) = GetDBParameterWithoutCMD("@userid", System.Data.DbType.String, userid, ParameterDirection.Input)
                sqlParams(13) = GetDBParameterWithoutCMD("@sBType", System.Data.DbType.String, sBType, ParameterDirection.Input)
                sqlParams(14) = GetDBParameterWithoutCMD("@sSchType", System.Data.DbType.String, sSchType, ParameterDirection.Input)
                If mScrollDate <> mWorkingDate Then
                    sqlParams(15) = GetDBParameterWithoutCMD("@strTranTally", System.Data.DbType.String, "MONTHLYTRANSACTIONS", ParameterDirection.Input)
                Else
                    sqlParams(15) = GetDBParameterWithoutCMD("@strTranTally", System.Data.DbType.String, "DAILYTRANSACTIONS", ParameterDirection.Input)
                End If
                sqlParams(16) = GetDBParameterWithoutCMD("@mFromBranch", System.Data.DbType.Int32, mFromBranch, ParameterDirection.Input)
                sqlParams(17) = GetDBParameterWithoutCMD("@mToBranch", System.Data.DbType.Int32, mToBranch, ParameterDirection.Input)
                sqlParams(18) = GetDBParameterWithoutCMD("@mScrollDateTo", System.Data.DbType.DateTime, mScrollDateTo, ParameterDirection.Input)
                sqlParams(19) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                dt = OpenDataTableWithStoredProc("vstl_REPTransferTally", sqlParams, False, 0, True)
            End If
            ' An empty or missing result leaves blndata False and returns Nothing. The Finally
            ' block still runs and disposes dt.
            If IsNothing(dt) OrElse dt.Rows.Count <= 0 Then Exit Function

            Dim SbRegionDate As String

            ' The region date text is built from the scroll date and the template's report type,
            ' and is appended to the title further down.
            SbRegionDate = GetRegionDateString(mScrollDate, showsecondDate, clsreports.mByteReportType, "Region Date-", True)

            clsreports.m_Report.Database.Tables(0).SetDataSource(dt)

            CType(clsreports.m_Report.ReportDefinition.Sections(0).ReportObjects.Item("txtbrname"), TextObject).Text = gStrRepHeader
            ' Errors while setting the title are swallowed here, so a template without txtRepTitle
            ' still gets its user and system-date lines and is returned.
            Try
                ' A value outside 1 to 3 leaves the title text that the template already has.
                If mBatchTally = 1 Then
                    CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "Transfer Scroll (Tallied)"
                ElseIf mBatchTally = 2 Then
                    CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "Transfer Scroll (Un-Tallied)"
                ElseIf mBatchTally = 3 Then
                    CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "Transfer Scroll"
                End If
                ' Each branch adds a prefix before the current title, then the scroll date and the
                ' region string. For example, mBatchTally 2 with mAuthorised 1 gives "Authorised
                ' Transfer Scroll (Un-Tallied)" followed directly by the date and region text.
                If mAuthorised = 1 Then
                    CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "Authorised " & CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text & mScrollDate.ToString("dd/MM/yyyy") & SbRegionDate
                ElseIf mAuthorised = 2 Then
                    CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "Un-authorised " & CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text & mScrollDate.ToString("dd/MM/yyyy") & SbRegionDate
                ElseIf mAuthorised = 3 Then
                    CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = "Authorised & Un-authorised " & CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text & mScrollDate.ToString("dd/MM/yyyy") & SbRegionDate
                End If
            Catch ex As Exception
            End Try
            ' The template's header carries user and terminal, and its footer carries the time the
            ' report was run.
            CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuser"), TextObject).Text = "User ID : " & userid & "/" & terminalid
            CType(clsreports.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")

            blndata = True
            Return clsreports.m_Report

        Catch ex As Exception
            ' Any failure is passed through LANVOVEXError along with the method name and module,
            ' and the result is thrown to the caller.
            Throw LANVOVEXError(ex, "GetTrnTallyRep_SP", g_modName, True)
        Finally
            ' Runs on every path, including early exits, so the table is always cleared and
            ' disposed once the report has been bound or abandoned.
            If Not IsNothing(dt) Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            clsreports = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns a report of every qualifying transaction on accounts whose total qualifying
    ''' transactions in the date range exceed 1000000. Each row also carries the account name and
    ''' the customer's address and PAN. pFDate and pTDate are Objects converted with CDate, so they
    ''' must hold values that convert to dates. blnData is assigned only on the success path.
    ''' </summary>
    Public Function GetTranAsciiRep(ByRef blnData As Boolean, ByVal pFAcno As Double, ByVal pTAcno As Double, _
                                                ByVal pFDate As Object, ByVal pTDate As Object, ByVal pFAmt As Decimal, _
                                            ByVal pTAmt As Decimal, ByVal pCrdr As Int32, ByVal WorkingDate As Date, _
                                                        ByVal pUserId As String, ByVal pTerminal As Int32) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim Sql As String
        Dim trntable As String
        Dim dt As New DataTable
        Dim clsreports As New clsCallReport
        Dim SelAcType As Int32
        Dim SelTranType As String = String.Empty
        Dim RepTitle As String
        Try


            SelAcType = CInt(Mid(pFAcno, 1, 4))
            ' pCrdr picks the crdr list that is spliced, parentheses included, into both IN
            ' clauses of the query below.
            If pCrdr = 1 Then '(cashpayments/clearing debit)
                SelTranType = "  (1) "
            ElseIf pCrdr = 2 Then ' (Cash receipts/Clearing Credits)
                SelTranType = "  (4) "
            ElseIf pCrdr = 3 Then '(cash payments / receipts)
                SelTranType = "  (1,4) "
            End If
            ' Both dates on the working date read the daily table; a start in the working month
            ' reads that month's table, and any other range MonthlyTransactions.
            If CDate(pFDate) = WorkingDate And CDate(pTDate) = WorkingDate Then ' as per sir instruction on 16/01/07
                trntable = "Dailytransactions"
            ElseIf Month(pFDate) = Month(WorkingDate) And Year(pFDate) = Year(WorkingDate) Then
                ' For example, when the working date falls in some month and the range starts
                ' earlier in that same month, rows come from the table whose name
                ' GetTrnMonthTableName returns for pFDate.
                trntable = GetTrnMonthTableName(pFDate, True)
            Else
                trntable = "MonthlyTransactions"
            End If

            ' The amount bounds pFAmt and pTAmt appear only in this title text. The query's amount
            ' rule is the fixed total in the HAVING clause.
            RepTitle = "List Of Accounts Done Transaction Amount Between " & pFAmt & " and " & pTAmt & " and Date From : " & CDate(pFDate).ToString("dd-MMM-yyyy") & " and " & CDate(pTDate).ToString("dd-MMM-yyyy") & " With A/c No From " & pFAcno & " and " & pTAcno & ""

            ' The query is built and run only after the template loads; otherwise the function
            ' exits and returns Nothing.
            If clsreports.GetReport(10126, EnumClass.RptFileTypeEnum.Reports, True) Then
                ' The inner select groups the qualifying rows by account and keeps accounts whose
                ' summed Amount exceeds 1000000. The outer select then lists each such account's
                ' individual rows under the same crdr, status, type, authorised, account-range and
                ' date filters. It joins Accounts and Customer for name and address, ordered by
                ' account then date. Dates are written with SQLDATEFORMAT(False) in usCulture, so
                ' the text does not depend on the machine's regional settings.
                Sql = " select x.Acno,x.Auto,x.trnDate,x.crdr ,x.Amount,x.CurrencyCode,x.Particulars," & _
                                               "a.Name,c.Code,c.ResAddress1,  " & _
                      " c.ResAddress2,c.ResAddress3,c.ResCity,c.ResPin,c.Pan  " & _
                       " from " & trntable & " x  ,Accounts a ,Customer c where x.Acno in (select " & _
                       "  Acno from " & trntable & "  " & _
                       " where acno between " & pFAcno & " and " & pTAcno & "  " & _
                       " and trnDate Between '" & CDate(pFDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & CDate(pTDate).ToString(SQLDATEFORMAT(False), usCulture) & "'  " & _
                       " and crdr in " & SelTranType & " and   " & _
                       GetIsNullForSQL() & "(status,0)=0 and type < 26 and authorised= 1    Group by acno Having Sum(Amount) > 1000000)  and x.crdr in" & SelTranType & " and   " & _
                       GetIsNullForSQL() & "(x.status,0)=0 and x.type < 26 and x.authorised= 1 " & _
                       "   and x.acno between " & pFAcno & " and " & pTAcno & " " & _
                       " and x.trnDate Between '" & CDate(pFDate).ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & CDate(pTDate).ToString(SQLDATEFORMAT(False), usCulture) & "'  " & _
                       " and a.acno = x.acno and a.customerNumber = c.code  Order by x.acno,x.trnDate "

                dt = OpenDataTable(Sql, "", True)
                ' No matching transactions means no report, and Nothing is returned.
                If dt.Rows.Count = 0 Then Exit Function

                clsreports.m_Report.Database.Tables(0).SetDataSource(dt)

                ' These field names belong to this template's page header: title, branch header
                ' and user/terminal.
                CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("Text14"), TextObject).Text = RepTitle
                CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("text13"), TextObject).Text = gStrRepHeader
                CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("text16"), TextObject).Text = pUserId & " / " & pTerminal
            Else
                Exit Function
            End If
            blnData = True
            Return clsreports.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTranAsciiRep", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns a report of accounts in the given account-number and account-type ranges for one
    ''' branch that hold at least one LimitAccount row that passes the status and authorised checks.
    ''' mSelType narrows those limits by RenewalDate. The caller supplies the title in RepTitle.
    ''' </summary>
    Public Function GetInformationOfAdvanceOverDraftReport(ByRef blnData As Boolean, _
                    ByVal pFromAcType As Integer, ByVal pToAcType As Integer, ByVal pFromAcNo As Double, ByVal pToAcNo As Double, _
                    ByVal pFromDate As DateTime, ByVal pToDate As Object, ByVal mworkingdate As Date, ByVal mbranchcode As Int16, _
                        ByVal userid As String, ByVal terminalid As Int32, _
                    Optional ByVal mSelType As Int16 = 3, Optional ByVal RepTitle As String = "") _
                    As CrystalDecisions.CrystalReports.Engine.ReportDocument
        'Name: GetInformationOfAdvanceOverDraftReport
        'Purpose: To get Bind Data
        'Return: Get Bind Data

        Dim dt As DataTable
        Dim Sql As String
        Dim clsreports As New clsCallReport
        Dim criteria As String = String.Empty
        Try

            ' mSelType 3, or any value not listed, adds no date rule. 2 keeps limits renewing on
            ' or before pToDate, 1 keeps those renewing strictly before pFromDate, and 0 keeps
            ' those renewing between the two dates inclusive.
            If clsreports.GetReport(10158, EnumClass.RptFileTypeEnum.Reports2, True) Then
                If mSelType = 3 Then
                    criteria = ""
                ElseIf mSelType = 2 Then
                    criteria = " And L.RenewalDate <= '" & CDate(pToDate).ToString(SQLDATEFORMAT(False), usCulture) & "'"
                ElseIf mSelType = 1 Then
                    criteria = " and L.RenewalDate <  '" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "' "
                ElseIf mSelType = 0 Then 'In Between
                    criteria = " and L.RenewalDate between  '" & pFromDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  and '" & CDate(pToDate).ToString(SQLDATEFORMAT(False), usCulture) & "'"
                End If
                ' The criteria text goes only into the IN subquery that chooses accounts.
                ' TotalLimit, the summed DrawingPower, and RenewalDate, the earliest renewal, are
                ' computed over all of the account's limits that pass the status and authorised
                ' checks, whatever the date rule. The outer join on Remarks with Type 7 keeps
                ' accounts that have no such remark, with Remarks left null.
                Sql = " SELECT a.AcNo, a.Name AS AcName,b.ClearBalance, Re.Remarks, " & _
                        "(SELECT " & GetIsNullForSQL() & "(SUM(l.DrawingPower),0) FROM LimitAccount l WHERE l.AcNo=a.AcNo AND " & _
                        GetIsNullForSQL() & "(l.Status,0)<> 9 AND l.Authorised=0) AS TotalLimit , " & _
                        " (SELECT MIN(RenewalDate) FROM LimitAccount l WHERE l.AcNo=a.AcNo AND " & _
                        GetIsNullForSQL() & "(l.Status,0)<> 9 AND l.Authorised=0) AS RenewalDate " & _
                        " FROM Accounts a,AccountMaster b left outer join Remarks Re on b.Acno = Re.Acno and Re.Type = 7 WHERE a.AcNo=b.AcNo AND a.AcNo BETWEEN " & pFromAcNo & " AND " & pToAcNo & " AND a.AcType BETWEEN " & pFromAcType & " AND " & pToAcType & " AND a.BranchCode=" & mbranchcode & " and " & GetIsNullForSQL() & "(a.Status,0)<> 9  " & _
                        " AND a.AcNo IN (SELECT DISTINCT AcNo FROM LimitAccount l WHERE " & GetIsNullForSQL() & "(l.Status,0)<> 9 AND l.Authorised=0 " & _
                        " " & criteria & ")"
            Else
                ' Sql is only built when the template loads, so this exit also stops the unbuilt
                ' query from being logged or run.
                blnData = False
                Exit Function
            End If
            ' The exact SQL text is written to the log before it runs, which lets a failing or
            ' empty query be reproduced.
            AddToLog("GetInformationOfAdvanceOverDraftReport", Sql)
            dt = OpenDataTable(Sql, "", True)
            ' An empty result sets blnData False and returns Nothing instead of a blank report.
            If dt.Rows.Count = 0 Then
                blnData = False
                Exit Function
            End If
            clsreports.m_Report.Database.Tables(0).SetDataSource(dt)
            ' RepTitle defaults to an empty string, which leaves a blank title unless the caller
            ' passes one.
            CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = RepTitle
            CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBrName"), TextObject).Text = gStrRepHeader
            CType(clsreports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUser"), TextObject).Text = userid & " / " & terminalid
            blnData = True
            Return clsreports.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInformationOfAdvanceOverDraftReport", g_modName, True)
        End Try

    End Function
End Class
