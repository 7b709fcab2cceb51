' Builds two fixed-deposit Crystal Reports: a register of receipts placed in custody or revoked
' from custody, and a register of renew requests. Each function follows the same order. It loads a
' report template through clsCallReport.GetReport, builds a SQL string with filters for account
' range, date range, optional currency and branch, logs it with AddToLog, and fills a DataTable
' with OpenDataTable. That table is bound as the template's first database table, and the header
' and footer text objects are then filled in. The ByRef blndata flag reports whether rows were
' found, and Nothing is returned when the template does not load or no rows match.
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports VB = Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Solroza.Banking.CBS.Enums


Partial Public Class clsReport4
    Inherits clsCommon


    ''' <summary>
    ''' Mode 14319 selects deposits whose custody was authorised within the date range, and mode
    ''' 14320 selects those whose custody revoke was authorised. The two modes differ in the
    ''' authorisation flag, the date column filtered on, and which operator and supervisor columns
    ''' are joined to users.
    ''' </summary>
    Public Function getFDReceiptCustody(ByRef blndata As Boolean, ByVal mintRepNo As Short, ByVal mdblStAcNo As Double, ByVal mdblEnAcNo As Double, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mCurrencyCode As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mRepTable As New DataTable
        Dim objrep As New clsCallReport
        Dim t As New clsSqlServer
        Dim mstrSelect As String = ""
        Dim mstrSQLQueryReport As String = ""
        Dim mstrrepTitle As String = ""

        Try
            ' The template must be loaded before the suppression flags below, because they act on
            ' objrep.m_Report. When loading fails, the function returns Nothing without setting
            ' blndata.
            If Not objrep.GetReport(248, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                Return Nothing
            End If

            ' depositmaster is listed last because the LEFT OUTER JOINs appended after it attach
            ' to alias a. The outer joins keep deposits whose operator or supervisor code has no
            ' users row, and such rows get a null OPR or SPR.
            mstrSelect = " select a.acno,a.depositNumber,b.Name,a.depositAmount,a.receiptNumber,a.custodydate, " & _
                                  " op.alphacode as OPR,sp.Alphacode as SPR,a.CustodyRevokedate,at.AlphaCode,at.CurrencyCode " & _
                                  " from accounts b,AccountType at,depositmaster a "
            ' Both modes drop rows whose status is 9, with a null status read as 0 through the
            ' GetIsNullForSQL prefix. Account numbers are concatenated as numbers and dates as
            ' quoted strings, and BETWEEN includes both ends of each range.
            If mintRepNo = 14319 Then
                mstrSQLQueryReport = mstrSelect & " LEFT OUTER JOIN users op ON a.custodyoperator=op.code" & _
                                      " LEFT OUTER JOIN users sp ON a.custodysupervisor=sp.code" & _
                                     " Where at.Code = a.scheme and at.code = b.Actype and UPPER(at.CurrencyCOde) = UPPER(b.CurrencyCode) and a.Acno = b.Acno  and " & _
                                    GetIsNullForSQL() & "(a.status,0)<>9 and " & GetIsNullForSQL() & "(b.status,0)<>9 and iscustodyauthorised =1  " & _
                                    "and a.acno between " & mdblStAcNo & " and " & mdblEnAcNo & " and a.custodydate between '" & GetDateStringForSQL(mvarStDate, False) & "' " & _
                                    "and '" & GetDateStringForSQL(mvarEnDate, False) & "'"
            ElseIf mintRepNo = 14320 Then
                mstrSQLQueryReport = mstrSelect & " LEFT OUTER JOIN users op ON a.custodyrevokeoperator=op.code" & _
                                      " LEFT OUTER JOIN users sp ON a.custodyrevokesupervisor=sp.code" & _
                                     " Where at.Code = a.scheme and at.code = b.Actype and UPPER(at.CurrencyCOde) = UPPER(b.CurrencyCode) and a.Acno = b.Acno  and " & _
                                    GetIsNullForSQL() & "(a.status,0)<>9 and " & GetIsNullForSQL() & "(b.status,0)<>9 and IsCustodyRevokeAuthorised =1  " & _
                                    "and a.acno between " & mdblStAcNo & " and " & mdblEnAcNo & " and a.custodyrevokedate between '" & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "' "
            End If
            ' The currency match ignores case, because both sides are uppercased, and single
            ' quotes are doubled. For example, an input of ab'c is sent as 'AB''C'. An empty code
            ' leaves every currency in.
            If mCurrencyCode <> "" Then
                mstrSQLQueryReport = mstrSQLQueryReport & " and UPPER(at.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
            End If
            ' Passing the head-office branch code adds no branch filter, so rows from every branch
            ' are returned. Any other code limits the rows to that branch.
            If mBranchCode <> HOBRANCHCODE Then
                mstrSQLQueryReport = mstrSQLQueryReport & " and a.branchcode = " & mBranchCode
            End If
            mstrSQLQueryReport = mstrSQLQueryReport & " order by at.AlphaCode,a.acno,a.depositnumber "

            If mintRepNo = 14319 Then
                mstrrepTitle = "FD Receipt In Custody "
                ' The template's Text4 and field14 objects are hidden in custody mode and shown in
                ' revoke mode. Both flags are set in each branch, so the visibility always follows
                ' the mode.
                objrep.m_Report.ReportDefinition _
        .Areas("PageHeaderArea1").Sections(0).ReportObjects("Text4").ObjectFormat.EnableSuppress = True
                objrep.m_Report.ReportDefinition _
       .Areas("DetailArea1").Sections(0).ReportObjects("field14").ObjectFormat.EnableSuppress = True
            ElseIf mintRepNo = 14320 Then
                mstrrepTitle = "FD Receipt Revoke From Custody "
                objrep.m_Report.ReportDefinition _
        .Areas("PageHeaderArea1").Sections(0).ReportObjects("Text4").ObjectFormat.EnableSuppress = False
                objrep.m_Report.ReportDefinition _
       .Areas("DetailArea1").Sections(0).ReportObjects("field14").ObjectFormat.EnableSuppress = False
            End If
            ' For accounts 100 to 200, the title reads "FD Receipt In Custody  For A/c No : 100 To
            ' 200, Rec Date : start To end". The doubled space comes from the trailing space of
            ' the base title, and the dates use SQLDATEFORMAT(False).
            mstrrepTitle = mstrrepTitle & " For A/c No : " & mdblStAcNo & " To " & mdblEnAcNo & ", Rec Date : " & mvarStDate.ToString(SQLDATEFORMAT(False)) & " To " & mvarEnDate.ToString(SQLDATEFORMAT(False))
            AddToLog("getFDReceiptCustody", mstrSQLQueryReport)

            ' When no rows come back, blndata is set False and Nothing is returned, so callers
            ' must check the flag before using the result.
            mRepTable = OpenDataTable(mstrSQLQueryReport, "", True)
            If mRepTable.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            Else
                objrep.m_Report.Database.Tables(0).SetDataSource(mRepTable)
            End If
            ' Filling the labels is best effort. A missing object name or a failed cast stops the
            ' remaining labels from being set, yet the report is still returned.
            Try

                CType(objrep.m_Report.ReportDefinition _
                                .Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                ' The title ends with the business working date that was passed in, whereas the
                ' footer below uses the machine's current date and time.
                CType(objrep.m_Report.ReportDefinition _
                     .Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = mstrrepTitle & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                CType(objrep.m_Report.ReportDefinition _
                    .Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(objrep.m_Report.ReportDefinition _
                       .Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex As System.Exception
            End Try

            ' Only this path sets blndata to True.
            blndata = True
            getFDReceiptCustody = Nothing
            getFDReceiptCustody = objrep.m_Report

        Catch ex As Exception
            ' Any other failure, including a missing Text4 or field14 during suppression, is
            ' wrapped by LANVOVEXError with the method name and rethrown.
            Throw LANVOVEXError(ex, "getFDReceiptCustody", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists deposits opened within the date range, with their term, rate, maturity and renewal
    ''' settings, using template 249. The filtering, title, binding and label steps run in the same
    ''' order as in getFDReceiptCustody.
    ''' </summary>
    Public Function getFDRenewRequest(ByRef blndata As Boolean, ByVal mdblStAcNo As Double, ByVal mdblEnAcNo As Double, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mCurrencyCode As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mRepTable As New DataTable
        Dim objrep As New clsCallReport
        Dim mstrSQLQueryReport As String = ""
        Dim mstrrepTitle As String = ""

        Try
            If Not objrep.GetReport(249, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                Return Nothing
            End If
            ' All three tables use plain comma joins here. The scheme type must match both the
            ' account's type and, ignoring case, its currency, and the date range applies to
            ' DepositDate.
            mstrSQLQueryReport = "select a.branchcode,b.customerNumber,a.acno,a.depositNumber, " & _
                " a.receiptNumber,b.Name,a.depositAmount,a.PeriodMonth,a.PeriodDays,a.interestRate, " & _
                " a.MaturityAmount,a.MaturityDate,a.InterestCreditToAccount,a.RenewWithInterest, " & _
                " a.DepositDate,At.AlphaCode,at.CurrencyCode " & _
                " from depositmaster a,accounts b,AccountType at Where a.Acno = b.Acno  and at.Code = b.Actype and UPPER(at.CurrencyCode)=UPPER(b.CurrencyCode) and at.code = a.scheme and " & _
                    GetIsNullForSQL() & "(a.status,0)<>9 and " & GetIsNullForSQL() & "(b.status,0)<>9 " & _
                    " and a.acno between " & mdblStAcNo & " and " & mdblEnAcNo & " and a.Depositdate between '" & GetDateStringForSQL(mvarStDate, False) & "' " & _
                    "and '" & GetDateStringForSQL(mvarEnDate, False) & "' "
            ' The branch and currency filters are both ANDed onto the WHERE clause, so their order
            ' here compared with the custody report does not change the result.
            If mBranchCode <> HOBRANCHCODE Then
                mstrSQLQueryReport = mstrSQLQueryReport & " and a.branchcode = " & mBranchCode
            End If
            If mCurrencyCode <> "" Then
                mstrSQLQueryReport = mstrSQLQueryReport & " and UPPER(at.currencycode) = '" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
            End If
            mstrSQLQueryReport = mstrSQLQueryReport & " order by at.AlphaCode,a.acno,a.depositNumber"

            mstrrepTitle = "FD Renew Request Register "

            mstrrepTitle = mstrrepTitle & " For A/c No : " & mdblStAcNo & " To " & mdblEnAcNo & ", Rec Date : " & mvarStDate.ToString(SQLDATEFORMAT(False)) & " To " & mvarEnDate.ToString(SQLDATEFORMAT(False))
            AddToLog("getFDRenewRequest", mstrSQLQueryReport)

            mRepTable = OpenDataTable(mstrSQLQueryReport, "", True)
            If mRepTable.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            Else
                objrep.m_Report.Database.Tables(0).SetDataSource(mRepTable)
            End If
            Try

                CType(objrep.m_Report.ReportDefinition _
                                .Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbankname"), TextObject).Text = gStrRepHeader
                CType(objrep.m_Report.ReportDefinition _
                     .Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = mstrrepTitle & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                ' The footer label here reads "System Date", while the custody report uses just
                ' "Date".
                CType(objrep.m_Report.ReportDefinition _
                    .Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                CType(objrep.m_Report.ReportDefinition _
                       .Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            Catch ex As System.Exception
            End Try


            ' As in the custody report, blndata becomes True only once the rows are bound and the
            ' labels have been attempted.
            blndata = True
            getFDRenewRequest = Nothing
            getFDRenewRequest = objrep.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "", g_modName, True)
        End Try
    End Function

End Class
