' Builds Crystal Reports documents for an FD or loan interest tally, for the interest details of
' zero-balance accounts and for customer share details, and builds day-band headings and SQL
' conditions for inoperative or dormant account reports. Each report method loads a preformatted
' report by numeric id through clsCallReport.GetReport, binds a DataTable to the report's first
' table, fills header and footer text objects, and returns clsCallReport.m_Report. The text
' objects take the branch header from gStrRepHeader, the working date, the current clock time, and
' the user and terminal. GetCustShareDetReg runs its own query, while the other two report methods
' bind the table the caller passes in. Exceptions are rethrown through LANVOVEXError with the
' method name and g_modName.
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Web
Imports System.Security.Cryptography
Imports System.Data.OracleClient
Imports System.Xml.Serialization
Imports Solroza.Banking.CBS.DBFields
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport4
    Inherits clsCommon
#Region "InOpRecords"

#Region "Interest Tally Report"

    ''' <summary>
    ''' intRepType picks the report: 14312 loads report 210 (FD tally) and 14313 loads report 274
    ''' (loan tally). Any other value skips both branches, leaves blndata unchanged, and returns
    ''' m_Report of a clsCallReport on which GetReport was never called.
    ''' </summary>
    Public Function GetFDLoanIntTally(ByRef blndata As Boolean, ByVal mMainrs As DataTable, ByVal intRepType As Short, ByVal lngStAcType As Double, ByVal lngEnAcType As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mCurrencyCode As String = "", Optional ByVal mRptHeader As String = "") As ReportDocument
        Dim clsCallReport As New clsCallReport
        Dim mCleaingRs As New DataTable
        Dim RsBal As New DataTable
        Dim strQuery As String
        Try
            ' In the FD branch the report is loaded before the row check, so the empty-data path
            ' further down has to close and dispose it.
            If intRepType = 14312 Then
                If clsCallReport.GetReport(210, RptFileTypeEnum.Preformatted, True) = False Then
                    blndata = False
                    Exit Function
                End If
                ' Adds pending clearing, draft clearing and clear balance for every account whose
                ' type is in the range, with GetIsNullForSQL supplying the database's null
                ' function so that nulls count as zero. Accounts are matched to AccountType on
                ' code and on case-insensitive currency.
                strQuery = " select sum(" & GetIsNullForSQL() & "(a.pendingclg, 0) + " & GetIsNullForSQL() & "(a.draftclg, 0) + " & GetIsNullForSQL() & "(a.clearbalance, 0)) as Balance " & _
                                  "  from accountmaster a, accounts b,AccountType at where at.Code = b.Actype and UPPER(at.CurrencyCode) = UPPER(b.CurrencyCode) and a.acno = b.acno" & _
                                  " and b.actype between " & lngStAcType & " and " & lngEnAcType
                If mCurrencyCode <> "" Then
                    ' The currency is uppercased and its single quotes are doubled so the value
                    ' stays inside the SQL literal.
                    strQuery = strQuery & " and UPPER(at.currencycode) = '" & mCurrencyCode.ToUpper.Replace("'", "''") & "'"
                End If
                AddToLog("GetFDLoanIntTally", strQuery)
                RsBal = OpenDataTable(strQuery, "", True)
                Dim curBal As Decimal = 0
                If RsBal.Rows.Count > 0 Then
                    curBal = IIf(IsDBNull(RsBal.Rows(0).Item("Balance")), 0, RsBal.Rows(0).Item("Balance"))
                End If
                ' With no rows, blndata is set False and the loaded report is released; the
                ' function then returns Nothing.
                If mMainrs.Rows.Count <= 0 Then
                    blndata = False
                    clsCallReport.m_Report.Close()
                    clsCallReport.m_Report.Dispose()
                    Exit Function
                End If
                clsCallReport.m_Report.Database.Tables(0).SetDataSource(CType(mMainrs, DataTable))
                ' This inner Try swallows failures, so a report file that lacks any of these text
                ' objects is still returned with its data bound.
                Try
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    ' The date comes from mWorkingDate in dd/MM/yyyy form and the time from the
                    ' machine clock, giving for example "System Date : <working date> 14:07 User
                    ' Id : U1 / 3".
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " " & TimeOfDay.ToString("HH:mm") & " User Id : " & UserID & " / " & TerminalId
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "FD Interest Tally Report for Actype between" & mRptHeader
                Catch ex As Exception
                End Try
                blndata = True
            ElseIf intRepType = 14313 Then
                ' In the loan branch rows are checked before the report is loaded, so nothing
                ' needs disposing on empty input.
                If mMainrs.Rows.Count <= 0 Then
                    blndata = False
                    Exit Function
                End If
                ' blndata is set True before the text assignments, which have no inner Try here.
                ' If a text object is missing, the exception propagates with blndata already True.
                If clsCallReport.GetReport(274, RptFileTypeEnum.Preformatted, True) Then
                    clsCallReport.m_Report.Database.Tables(0).SetDataSource(CType(mMainrs, DataTable))
                    blndata = True
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " " & TimeOfDay.ToString("HH:mm") & " User Id : " & UserID & " / " & TerminalId
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Loan Interest Tally Report for Actype between " & lngStAcType & " and " & lngEnAcType
                Else
                    blndata = False
                    Exit Function
                End If
            End If
            GetFDLoanIntTally = clsCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDLoanIntTally", g_modName, True)
        End Try
    End Function

#End Region

#Region "View Inop Account"

    ''' <summary>
    ''' This method has no blndata flag and does not check for empty input, so an empty mMainrs
    ''' yields a report with no detail rows. If the report fails to load, the method returns
    ''' Nothing.
    ''' </summary>
    Public Function GetIntAcWithZeroBal(ByVal mMainrs As DataTable, ByVal varStDate As Date, ByVal varEnDate As Date, ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument
        Dim clsCallReport As New clsCallReport
        Dim mInoperativeAcrs As New DataTable
        Dim mTempRs As New DataTable
        Try
            If clsCallReport.GetReport(211, RptFileTypeEnum.Preformatted, True) = False Then
                Exit Function
            End If
            clsCallReport.m_Report.Database.Tables(0).SetDataSource(CType(mMainrs, DataTable))
            ' These assignments are not wrapped in their own Try, so a missing text object makes
            ' the whole call fail through LANVOVEXError.
            CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
            CType(clsCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " " & TimeOfDay.ToString("HH:mm")
            ' The account bounds are Doubles and print without decimals when they are whole, so
            ' 1001 and 1050 give ", A/c No 1001 To 1050".
            CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Interest Details of A/c With Zero Balance for Date " & varStDate.ToString("dd/MM/yyyy") & " To " & varEnDate.ToString("dd/MM/yyyy") & _
                                                                                                              ", A/c No " & dblStAcNo & " To " & dblEnAcNo
            CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "UserID : " & UserID & " / " & TerminalId
            GetIntAcWithZeroBal = clsCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntAcWithZeroBal", g_modName, True)
        End Try
    End Function

#End Region

#Region "PHase2"
#Region "Registration of Shares"

    ''' <summary>
    ''' The method queries the rows itself and sets blndata False when none match.
    ''' </summary>
    Public Function GetCustShareDetReg(ByRef blndata As Boolean, ByVal mStAcNo As Double, ByVal mEnAcNo As Double, ByVal mStScriptCode As String, ByVal mEnScriptCode As String, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument
        Dim clsCallReport As New clsCallReport
        Dim mMainrs As New DataTable
        Dim strQuery As String
        Try
            ' Share holdings are joined to the script master by script code, to limit accounts by
            ' limit number and account, and to accounts and AccountType by code and currency.
            ' Script codes are compared uppercased as strings, so bounds "a" and "c" become 'A'
            ' and 'C', and 'BX' falls between them.
            strQuery = " select a.limitno,a.acno,d.name,b.scriptcode,b.companyname, " & _
                            " a.totalshares,b.lastprice,b.margin,c.Amount,at.AlphaCode,at.CurrencyCode " & _
                            " from customersharesdetails a, sharescriptmaster b, limitaccount c, accounts d,AccountType at " & _
                            " Where at.code =d.Actype and UPPER(at.CurrencyCOde) =UPPER(d.CurrencyCode) and a.scriptcode = b.scriptcode and a.limitno = c.limitnumber and a.acno = c.acno " & _
                            " and a.acno = d.acno and a.acno between " & mStAcNo & " and  " & mEnAcNo & " and UPPER(b.scriptcode) between '" & mStScriptCode.ToUpper.Replace("'", "''") & "' and '" & mEnScriptCode.ToUpper.Replace("'", "''") & "' "
            ' The head-office branch sees rows from all branches, and any other branch sees only
            ' its own branchcode.
            If mBranchCode <> HOBRANCHCODE Then
                strQuery = strQuery & " and a.branchcode =" & mBranchCode
            End If
            strQuery = strQuery & " order by at.AlphaCode,a.acno,a.limitno,b.scriptcode "

            AddToLog("GetCustShareDetReg", strQuery)
            mMainrs = OpenDataTable(strQuery, "", True)
            ' An empty result returns Nothing before any report is loaded.
            If mMainrs.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If
            ' A failed load returns Nothing but leaves blndata at whatever value the caller passed
            ' in.
            If clsCallReport.GetReport(229, RptFileTypeEnum.Preformatted, True) = False Then

                Exit Function
            End If
            With clsCallReport.m_Report
                .Database.Tables(0).SetDataSource(CType(mMainrs, DataTable))
                ' Failures while setting the text objects are swallowed, so blndata still becomes
                ' True and the report is returned.
                Try
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Share Detail Report for A/c No " & mStAcNo & " To " & _
                                                                                                               mEnAcNo & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), TextObject).Text = " User Id : " & UserID & " / " & TerminalId
                Catch ex As Exception
                End Try
            End With
            blndata = True
            GetCustShareDetReg = clsCallReport.m_Report


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustShareDetReg", g_modName, True)
        End Try
    End Function

#End Region


#End Region
#End Region
#Region "Other Functions"

    ''' <summary>
    ''' Splits varDays on "|" into day thresholds and, for each band, writes a label into RowHead
    ''' and an SQL fragment into RowCondition. The caller must size both arrays to hold at least
    ''' UBound of the split result, or an index error is rethrown. The fragments refer to the
    ''' aliases a, m and lo, so the query that uses them must define those aliases.
    ''' </summary>
    Public Function InOprativeRowHead(ByVal varRepDate As Date, ByVal varDays As Object, ByRef RowHead() As Object, ByRef RowCondition() As Object, ByVal mRepType As String) As Boolean
        '************************************************************************************************************
        '   Dont use this function. Instead use common gnrlSetReportCriteria or lcStrArCriteria
        '*************************************************************************************************************
        Dim i As Short
        Dim varDaysArr As Object
        Dim mSysdate As String
        Dim lastOpDiff As String
        Dim mcls As New clsSqlServer
        Try
            InOprativeRowHead = False
            ' The loop stops at UBound - 1, so the last element is never used. For example
            ' "30|60|90|" splits into "30", "60", "90" and "", giving " Equal To 30", "30 - 60"
            ' and "60 - 90". Without the trailing "|", the last threshold would be dropped.
            varDaysArr = Split(CStr(varDays), "|")

            ' mSysdate is the report date as a quoted SQL literal, and every condition measures
            ' days from the last operation up to it.
            mSysdate = "'" & GetDateStringForSQL(varRepDate, False) & "'"

            ' mRepType "1" subtracts a.InoperativePeriod and "2" subtracts a.DormentPeriod from
            ' the day count. Any other value leaves lastOpDiff as Nothing, which concatenates as
            ' empty, so no period is subtracted.
            Select Case mRepType
                Case 1
                    lastOpDiff = " - a.InoperativePeriod "
                Case 2
                    lastOpDiff = " - a.DormentPeriod "
            End Select
            ' An empty first element, as when varDays is empty, returns False without writing to
            ' either array.
            If varDaysArr(0) <> "" Then
                For i = 0 To UBound(varDaysArr) - 1
                    ' A zero threshold leaves its slot unwritten, but the next band still uses the
                    ' zero as its lower bound. A non-numeric element throws here during
                    ' conversion.
                    If varDaysArr(i) <> 0 Then
                        If i = 0 Then
                            RowHead(i) = " Equal To " & varDaysArr(i).ToString()

                            ' On Oracle the dates are subtracted directly using
                            ' m.lastoperationdate. Other databases use clsSqlServer.DateDiff over
                            ' a CASE that takes lo.lastoprdate when a.basetype is 11.
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                RowCondition(i) = " and to_date(" & mSysdate & ") - to_date(m.lastoperationdate) " & lastOpDiff & " = " & varDaysArr(i)
                            Else
                                RowCondition(i) = " and " & mcls.DateDiff("D", "case a.basetype when 11 then lo.lastoprdate else  m.lastoperationdate end ", mSysdate, strError) & lastOpDiff & " = " & varDaysArr(i)
                            End If


                        Else
                            ' Each later band excludes its lower bound and includes its upper one,
                            ' so the "30 - 60" band matches more than 30 and at most 60 days.
                            RowHead(i) = varDaysArr(i - 1).ToString() & " - " & varDaysArr(i).ToString()
                            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                RowCondition(i) = " and to_date(" & mSysdate & ") - to_date(m.lastoperationdate) " & lastOpDiff & " > " & varDaysArr(i - 1) & " and to_date(" & mSysdate & ") - to_date(m.lastoperationdate) " & lastOpDiff & " <= " & varDaysArr(i)
                            Else
                                RowCondition(i) = " and " & mcls.DateDiff("D", "case a.basetype when 11 then lo.lastoprdate else  m.lastoperationdate end ", mSysdate, strError) & lastOpDiff & " > " & varDaysArr(i - 1) & " and " & mcls.DateDiff("D", "case a.basetype when 11 then lo.lastoprdate else  m.lastoperationdate end ", mSysdate, strError) & lastOpDiff & " <= " & varDaysArr(i)
                            End If

                        End If
                    End If
                Next
                ' True is returned even when every threshold was zero and no array slot was
                ' written.
                InOprativeRowHead = True
            Else
                InOprativeRowHead = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InOperativeRowHead", g_modName, True)
        End Try

    End Function



#End Region
End Class
