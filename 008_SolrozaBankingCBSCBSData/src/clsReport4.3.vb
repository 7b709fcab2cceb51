' Builds three Crystal Reports registers over an inclusive span of account numbers: temporarily
' inactive accounts, frozen limit amounts, and flexi (TD link) activation settings. Each function
' follows the same path. It loads a report definition by number through clsCallReport, then
' concatenates a SQL SELECT and runs it with OpenDataTable. It binds the resulting table as the
' report's first data source and fills the header and footer text objects. The ByRef blndata flag
' is False whenever Nothing is returned, whether the report failed to load or the query found no
' rows. Other failures are rethrown wrapped by LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Microsoft.VisualBasic.CompilerServices
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data
Imports System.Data.OracleClient
Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Lists inactive-account history rows for accounts between mStAcNo and mEnAcNo. Optionally it
    ''' adds region-calendar dates beside the English dates in the title and in the oEntryDate,
    ''' oInActiveFrom and oInActiveUpto columns.
    ''' </summary>
    Public Function GetTempInActiveAcList(ByRef blndata As Boolean, ByVal mStAcNo As Double, ByVal mEnAcNo As Double, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mShowSecondDate As Boolean = False) As ReportDocument
        Dim mCallReport As New clsCallReport
        Dim mRs As New DataTable
        Dim lsql As String = ""
        Dim mStrSecondDate As String = ""
        Try
            If mCallReport.GetReport(188, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                If mShowSecondDate Then
                    ' The bracketed region date is appended to the report title further down, so
                    ' it is only built when the second date is requested.
                    mStrSecondDate = " ( " & GetRegionDateString(mWorkingDate, True, 1, "", True) & " ) "
                End If
                lsql = "select B.CustomerNumber,A.Acno," & _
                        "C.Name,A.EntryDate, A.InActiveFrom,A.InActiveUpto,D.AlphaCode as Opr," & _
                        " E.AlphaCode as Sup,at.AlphaCode,at.CurrencyCode"
                If mShowSecondDate Then
                    ' The o-columns are only added when the report type is not 2, and
                    ' DetailSection2 is only toggled under the same test, so the column list and
                    ' the section that shows them stay in step.
                    If mCallReport.mByteReportType <> 2 Then
                        lsql = lsql & " , (Select RegionDate From RegionDateMst where Englishdate = A.EntryDate) as oEntryDate " & _
                                " , (Select RegionDate From RegionDateMst where Englishdate = A.InActiveFrom) as oInActiveFrom " & _
                                " , (Select RegionDate From RegionDateMst where Englishdate = A.InActiveUpto) as oInActiveUpto "
                    End If
                Else
                    If mCallReport.mByteReportType <> 2 Then
                        ' Blank placeholder columns keep the result shape the same as the
                        ' region-date variant, so report fields bound to oEntryDate and the others
                        ' still resolve.
                        lsql = lsql & " , ' ' as oEntryDate , ' ' as oInActiveFrom, ' ' as oInActiveUpto "
                    End If
                End If
                lsql = lsql & " from InActiveAccounthistory A," & _
                        "Accounts B, Customer C, Users D,Users E,AccountType at " & _
                        "Where at.Code = B.Actype and UPPER(at.CurrencyCode) = UPPER(B.CurrencyCode) and  A.Acno=B.Acno and B.CustomerNumber=C.Code and A.Operator=D.Code and A.Supervisor=E.Code" & _
                        " and a.status <>" & 4 & " and a.authorised =1"
                ' The head office branch code sees every branch; any other branch is limited to
                ' its own rows.
                If mBranchCode <> HOBRANCHCODE Then
                    lsql = lsql & " and A.branchcode = " & mBranchCode
                End If
                ' BETWEEN is inclusive, so 100 to 200 includes both 100 and 200; a start above the
                ' end matches nothing and leads to the empty-result exit.
                lsql = lsql & " and a.acno between " & mStAcNo & " and " & mEnAcNo
                lsql = lsql & " Order By at.AlphaCode,B.CustomerNumber,a.acno"
                AddToLog("GetTempInActiveAcList", lsql)
                mRs = OpenDataTable(lsql, "", True)
                ' An empty result returns before anything is bound, so the caller must check
                ' blndata rather than expect an empty report.
                If mRs.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                End If
                ' The DataTable's column names must match the fields of table 0 in the report file
                ' for the data to show.
                mCallReport.m_Report.Database.Tables(0).SetDataSource(mRs)
                ' Errors while setting text objects are swallowed. If a named object is missing
                ' from the report file, the remaining assignments are skipped, but the report is
                ' still returned with blndata True.
                Try
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "In Active Account Listing for A/c No Between " & mStAcNo & " To " & mEnAcNo & ", As on " & mWorkingDate.ToString("dd/MM/yyyy") & mStrSecondDate
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
                    If mShowSecondDate Then
                        If mCallReport.mByteReportType <> 2 Then
                            ' DetailSection2 is shown only when second dates were requested and
                            ' suppressed otherwise.
                            mCallReport.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = False
                        End If
                    Else
                        If mCallReport.mByteReportType <> 2 Then
                            mCallReport.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = True
                        End If
                    End If
                Catch ex As Exception
                End Try
                blndata = True
                Return mCallReport.m_Report
            End If
            ' Reached only when report 188 could not be loaded.
            blndata = False
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTempInActiveAcList", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists frozen amounts on limit accounts in the account range. For the head office, rows come
    ''' from the inclusive branch span mstBrCode to mEndBrCode; other branches see only their own.
    ''' </summary>
    Public Function GetFrozenLimitRegister(ByRef blndata As Boolean, ByVal mStAcNo As Double, ByVal mEnAcNo As Double, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mstBrCode As Integer = 1001, Optional ByVal mEndBrCode As Integer = 0) As ReportDocument
        Dim mCallReport As New clsCallReport
        Dim mRs As New DataTable
        Dim lsql As String = ""
        Try
            If mCallReport.GetReport(187, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                ' FrozenLimit is joined to limitaccount on branch, account and limit number. Each
                ' frozen entry is therefore paired with the sanctioned amount, drawing power and
                ' sanction date of that exact limit.
                lsql = "select A.BranchCode,A.ACNo,C.Name, B.Amount,B.Drawingpower,B.SanctionDate, A.FrozenAmount, A.FrozenFrom,A.FrozenUpto, E.AlphaCode as Opr, F.alphaCode as Sup,at.AlphaCode,at.CurrencyCode" & _
                " from FrozenLimit A,limitaccount B ,Accounts C, Users E,Users F,AccountType at " & _
                "where at.Code = C.AcType and UPPER(at.CurrencyCode) = UPPER(C.CurrencyCode) and A.BranchCode=B.BranchCode and A.Acno=B.Acno and A.LimitNo=B.LimitNumber and A.Acno=C.Acno and A.Operator=E.Code and A.Supervisor=F.Code"
                If mBranchCode <> HOBRANCHCODE Then
                    lsql = lsql & " and A.branchcode = " & mBranchCode
                Else
                    ' Unlike the other two reports, the head office path here filters by a branch
                    ' range instead of taking every branch.
                    lsql = lsql & " and A.branchcode  between " & mstBrCode & " and " & mEndBrCode
                End If
                lsql = lsql & " and a.acno between " & mStAcNo & " and " & mEnAcNo
                ' Sorting by branch first groups the register by branch, then by account type and
                ' account number.
                lsql = lsql & "  order by a.branchcode,at.AlphaCode,A.AcNo"
                AddToLog("GetFrozenLimitRegister", lsql)
                mRs = OpenDataTable(lsql, "", True)
                If mRs.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                End If
                mCallReport.m_Report.Database.Tables(0).SetDataSource(mRs)
                ' As in the inactive listing, a missing text object only stops the header filling;
                ' the bound report is still returned.
                Try
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Frozen Limit Register For A/c No Between " & mStAcNo & " and " & mEnAcNo & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
                Catch ex As Exception

                End Try
                blndata = True
                Return mCallReport.m_Report
            End If
            ' Reached only when report 187 could not be loaded.
            blndata = False
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFrozenLimitRegister", g_modName, True)
        End Try
       
    End Function

    ''' <summary>
    ''' Lists flexi deposit settings from TDLink for the account range, optionally narrowed to one
    ''' currency.
    ''' </summary>
    Public Function GetFlexiActivation(ByRef blndata As Boolean, ByVal mStAcNo As Double, ByVal mEnAcNo As Double, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mCurrencyCode As String = "") As ReportDocument
        Dim mCallReport As New clsCallReport
        Dim mSqlData As New clsSqlServer
        Dim mRs As New DataTable
        Dim lsql As String = ""
        Try
            ' Returns at once when report 189 cannot be loaded, so the rest of the function runs
            ' only with a loaded report.
            If mCallReport.GetReport(189, EnumClass.RptFileTypeEnum.CrystalReport, True) = False Then blndata = False : Return Nothing
            lsql = "select A.Acno,B.Name,A.TDLinkAccount,A.BalanceOver as MinBal," +
              " A.PeriodDaysForFD,A.PeriodMonthsForFD,A.MinBalForWithdrawal, A.Autorenewal," +
              "C.AlphaCode as Opr,D.AlphaCode as Sup,at.AlphaCode,at.CurrencyCode" +
              " From TDLink A  LEFT OUTER JOIN Users C ON A.FlexiOperator = c.code LEFT OUTER JOIN Users D ON A.FlexiSupervisor = d.code ,Accounts B,AccountType at " +
              " where at.Code = B.Actype and UPPER(At.CurrencyCode) = UPPER(B.CurrencyCOde) and A.Acno=B.Acno "
            If mBranchCode <> HOBRANCHCODE Then
                lsql = lsql & " and A.branchcode = " & mBranchCode
            End If
            lsql = lsql & " and a.acno between " & mStAcNo & " and " & mEnAcNo
            ' An empty currency code means all currencies. Otherwise the comparison is
            ' case-insensitive, so "usd" becomes 'USD', and any single quote is doubled before it
            ' is placed in the literal.
            If mCurrencyCode <> "" Then
                lsql = lsql & " and UPPER(at.currencycode) ='" & Replace(mCurrencyCode.ToUpper(), "'", "''") & "' "
            End If
            lsql = lsql & " Order By at.AlphaCode,A.Acno"
            AddToLog("GetFlexiActivation", lsql)
            mRs = OpenDataTable(lsql, "", True)
            ' As in the other reports, no rows means Nothing with blndata False.
            If mRs.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            mCallReport.m_Report.Database.Tables(0).SetDataSource(mRs)
            Try
                CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Flexi Activation Report From A/c No Between " & mStAcNo & " To " & mEnAcNo & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(mCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(mCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex As Exception
            End Try
            ' Reached only after a successful load and a non-empty result, so blndata True always
            ' comes with a bound report.
            blndata = True
            Return mCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFlexiActivation", g_modName, True)
        End Try
    End Function

End Class
