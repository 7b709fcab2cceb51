' Builds an aging report of inoperative or dormant accounts and returns it as a Crystal Reports
' document. The function first assembles WHERE fragments for the account-type range, the branches
' and the currency. InOprativeRowHead then supplies two parallel arrays: pCode gives each slab's
' label, and pLiability gives each slab's extra condition. One query runs per slab, at most six,
' and every result row goes into a single shared DataTable tagged with its slab label and index.
' That table feeds both the main report and its summary subreport before the header and footer
' texts are set.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility
Imports CBSDLL
Imports System.Transactions
Imports System.Data.SqlClient
Imports CbsReportClass
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport4
    Inherits clsCommon
    ''' <summary>
    ''' Returns Nothing when slab setup fails, when no rows are found, or when the report layout
    ''' cannot be loaded. blndata is set False only in the no-rows case and True on success; in the
    ''' other two cases it keeps whatever value the caller passed in.
    ''' </summary>
    Public Function GetInoperativeSlabRep(ByRef blndata As Boolean, ByVal mRepType As Short, ByVal mRepDate As Date, _
                                         ByVal mStAcType As Integer, ByVal mEnAcType As Integer, ByVal mstrDays As Object, _
                                         ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal BranchAry() As Integer, _
                                         ByVal Type As Integer, ByVal UserID As String, ByVal TerminalId As Integer, _
                                         Optional ByVal mShowSecondDate As Boolean = False, _
                                         Optional ByVal mCurrencyCode As String = "", _
                                         Optional ByVal mReportHeader As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strSql As String
        Dim rsRep As DataTable
        Dim pCode() As Object
        Dim pLiability() As Object
        ' Both arrays get slots 0 to 13, but the slab loop below reads only indices 0 to 5.
        ReDim pCode(13)
        ReDim pLiability(13)
        Dim objcbsms As New clsSqlServer
        Dim strBranch As String = ""
        Dim rs1 As DataTable
        Dim rowHead As DataRow
        rs1 = New DataTable
        rsRep = New DataTable
        Dim clsCall As New clsCallReport
        Dim strEndDate As String
        Dim strLastOprDateFilter As String = ""
        Dim strAccCategory As String
        Dim dttemp As DataTable : dttemp = New DataTable
        Dim sewhereClause As String
        Dim RegionWorkingDate As String = ""
        Dim RegionRepDate As String = ""
        Try

            Dim drrep As DataRow
            Dim I As Short
            Dim intii As Integer
            Select Case mRepType
                Case 1
                    sewhereClause = " and ac.status =2"
                Case 2
                    sewhereClause = " and ac.status =3"
            End Select
            ' BETWEEN is inclusive, so a range of 10 to 20 includes account types 10 and 20
            ' themselves.
            strAccCategory = " and a.code between " & mStAcType & " and " & mEnAcType
            ' A non-head-office branch sees only its own accounts. At head office, Type 1 applies
            ' no branch filter, and any other Type builds an IN list from the non-zero BranchAry
            ' entries.
            If mBranchCode <> HOBRANCHCODE Then
                strBranch = " and ac.branchcode = " & mBranchCode
            Else
                If Type <> 1 Then
                    intii = 0
                    ' Zero entries are skipped. For example, {0,3,0,7} yields " and ac.branchcode
                    ' in( 3,7)": 3 opens the list, 7 is appended, and the closing bracket is added
                    ' at the end. If every entry is zero, strBranch stays empty and no filter is
                    ' applied.
                    For intBr As Integer = 0 To BranchAry.Length - 1
                        If BranchAry(intBr) <> 0 Then
                            If intii = 0 Then
                                strBranch = " and ac.branchcode in( " & BranchAry(intBr)
                            Else
                                strBranch = strBranch & "," & BranchAry(intBr)
                            End If
                            intii = intii + 1
                        End If
                    Next
                    If intii <> 0 Then
                        strBranch = strBranch & ")"
                    End If
                End If

            End If
            If mCurrencyCode <> "" Then
                ' The currency is compared case-insensitively with single quotes doubled. It is
                ' appended to strBranch, so it reaches every slab query.
                strBranch = strBranch & " and UPPER(a.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
            End If

            ' The loop below uses pCode entries as row labels and pLiability entries as extra
            ' WHERE conditions, so both arrays must be filled before any query runs.
            If InOprativeRowHead(mRepDate, mstrDays, pCode, pLiability, mRepType) = False Then
                Return Nothing
            End If
            ' These column names are what SetDataSource binds to the report and the subreport
            ' further down.
            rs1.Columns.Add("RowHead", GetType(System.String))
            rs1.Columns.Add("Acn", GetType(System.Double))
            rs1.Columns.Add("branchcode", GetType(System.Double))
            rs1.Columns.Add("Name", GetType(System.String))
            rs1.Columns.Add("Balance", GetType(System.Decimal))
            rs1.Columns.Add("LastOpDate", GetType(System.DateTime))
            rs1.Columns.Add("InOpSinceDays", GetType(System.Int32))
            rs1.Columns.Add("RepIndex", GetType(System.Int16))
            rs1.Columns.Add("AlphaCode", GetType(System.String))
            rs1.Columns.Add("CurrencyCode", GetType(System.String))
            ' This column exists only when the second date is requested, and the row assignment
            ' further down is guarded by the same flag.
            If mShowSecondDate = True Then
                rs1.Columns.Add("olastoperationdate", GetType(System.String))
            End If

            ' The quoted date literal is the end point for the day-difference calculation in both
            ' SQL dialects.
            strEndDate = "'" & Me.GetDateStringForSQL(mRepDate, False) & "'"
            I = 0
            ' Runs once per slab and stops at the first blank pLiability entry or after index 5,
            ' whichever comes first.
            Do
                If Trim(pLiability(I)) = "" Then
                    Exit Do
                End If
                ' In Oracle, DiffDays is a plain date subtraction from the last operation date.
                ' The balance is the closing balance on the report date, or failing that the
                ' opening balance on the next later balance date, or failing both the account's
                ' opening balance.
                If Me.DBType = DataBaseTypeEnum.Oracle Then

                    strSql = "select  ac.branchcode ,a.alphacode, m.acno as acn, ac.name, ac.ledger, m.lastoperationdate," _
                            & "a.inoperativeperiod,  a.DormentPeriod,m.pendingclg,m.draftclg,m.accumulatedint, " _
                            & " a.Code , a.AccountName, to_date(" & strEndDate & ") - to_date(m.LastOperationDate)  as DiffDays,a.AlphaCode,a.CurrencyCode, " _
                            & " nvl((select closingbalance from balances where acno=ac.acno and trndate='" & Me.GetDateStringForSQL(mRepDate, False) & "' and rownum < 2),  " _
                            & "nvl((select openingbalance from balances where acno=ac.acno and trndate=(select min(trndate) from balances where acno=ac.acno and trndate>'" & Me.GetDateStringForSQL(mRepDate, False) & "') and rownum < 2 ),  " _
                            & "(nvl(ac.openingbalance,0)))) clearbalance "
                Else
                    ' The SQL Server form takes the same balance fallbacks. Its DiffDays comes
                    ' from objcbsms.DateDiff, and for base type 11 it counts from the latest
                    ' locker operation time instead of the last operation date.
                    strSql = "select ac.branchcode ,a.alphacode, m.acno as acn, ac.name, ac.ledger, m.lastoperationdate," _
                            & "a.inoperativeperiod,  a.DormentPeriod,m.pendingclg,m.draftclg,m.accumulatedint, " _
                            & " a.Code , a.AccountName, " & objcbsms.DateDiff("D", "case a.basetype when 11 then lo.lastoprdate else " & " m.lastoperationdate end ", strEndDate, strLastOprDateFilter) _
                            & " as DiffDays,a.AlphaCode,a.CurrencyCode, " _
                            & "(select closingbalance= isnull((select top 1 closingbalance from balances where acno=ac.acno and trndate='" & Me.GetDateStringForSQL(mRepDate, False) & "'), " _
                            & "isnull((select top 1 openingbalance from balances where acno=ac.acno and trndate>'" & Me.GetDateStringForSQL(mRepDate, False) & "' order by trndate), " _
                            & "(isnull(ac.openingbalance,0))))) clearbalance "
                End If
                If mShowSecondDate Then
                    ' The regional date is looked up in RegionDateMst by matching the account's
                    ' last operation date.
                    strSql = strSql & " , (Select RegionDate From RegionDateMst where Englishdate = m.lastoperationdate) as olastoperationdate "
                End If
                ' The LockerOperation subquery gives the latest intime per account. Rows must be
                ' unauthorised-flag 0 or null, status not 9, currency-matched to their type, base
                ' type above 1 and have a last operation date. The range, branch, currency and
                ' slab fragments are appended after those conditions.
                strSql = strSql _
                                & " from accountmaster m  left outer join " _
                                & "(select acno,max(intime) lastoprdate " _
                                & " from LockerOperation " _
                                & " group by acno) lo on m.acno = lo.acno , accounttype a, accounts ac" _
                                & " where (ac.Authorised=0 or ac.Authorised is null) and " & Me.GetIsNullForSQL() & "(ac.status,0)<>9 and  UPPER(a.CurrencyCode)=UPPER(ac.CurrencyCode) and m.acno=ac.acno and ac.actype= a.code " _
                                & " and a.basetype >1 and m.lastoperationdate is not null " _
                                & strAccCategory & strBranch & pLiability(I) _
                                & " order by m.acno "
                AddToLog("GetInoperativeSlabRep", strSql)
                ' The slab's rows are fetched into a fresh table on each pass, and only rs1
                ' accumulates across slabs.
                rsRep = Me.OpenDataTable(strSql, "", True)
                If rsRep.Rows.Count > 0 Then
                    For Each drrep In rsRep.Rows
                        rowHead = rs1.NewRow
                        ' Every row carries its slab label here and its slab index in RepIndex, so
                        ' the report can group and order by slab.
                        rowHead("RowHead") = pCode(I)
                        rowHead("Acn") = IIf(IsDBNull(drrep("Acn")), 0, drrep("Acn"))
                        rowHead("branchcode") = IIf(IsDBNull(drrep("branchcode")), 0, drrep("branchcode"))
                        rowHead("Name") = IIf(IsDBNull(drrep("Name")), "", drrep("Name"))
                        rowHead("Balance") = IIf(IsDBNull(drrep("Clearbalance")), 0, drrep("Clearbalance"))
                        rowHead("LastOpdate") = drrep("LastOperationDate")
                        ' Days since the account became inoperative or dormant are counted past
                        ' the type's threshold. For example, DiffDays 400 with InoperativePeriod
                        ' 365 gives 35, and a null value counts as 0. For any other mRepType the
                        ' column is left null.
                        Select Case mRepType
                            Case 1
                                rowHead("InOpSinceDays") = IIf(IsDBNull(drrep("diffDays")), 0, drrep("diffDays")) - IIf(IsDBNull(drrep("InoperativePeriod")), 0, drrep("InoperativePeriod"))
                            Case 2
                                rowHead("InOpSinceDays") = IIf(IsDBNull(drrep("diffDays")), 0, drrep("diffDays")) - IIf(IsDBNull(drrep("DormentPeriod")), 0, drrep("DormentPeriod"))
                        End Select
                        rowHead("AlphaCode") = IIf(IsDBNull(drrep("AlphaCode")), "", drrep("AlphaCode"))
                        rowHead("currencycode") = IIf(IsDBNull(drrep("currencycode")), "", drrep("currencycode"))
                        rowHead("RepIndex") = I
                        If mShowSecondDate = True Then
                            rowHead("olastoperationdate") = drrep("oLastOperationDate")
                        End If
                        rs1.Rows.Add(rowHead)
                    Next
                End If
                I = I + 1
            Loop While I <= 5
            ' An empty result across all slabs returns Nothing with blndata False.
            If rs1.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            ' Loads report 232 into clsCall.m_Report, and m_Report is used below.
            If clsCall.GetReport(232, RptFileTypeEnum.PDF, True) = False Then
                Return Nothing
            End If

            ' Regional dates are appended to the title only when the second date is requested and
            ' the output is not Excel.
            If mShowSecondDate And clsCall.mByteReportType <> ReportTypeEnum.Excel Then
                RegionWorkingDate = " ( " & Me.GetRegionDateString(mWorkingDate, True, 1, "", True) & " ) "
                RegionRepDate = " ( " & Me.GetRegionDateString(mRepDate, True, 1, "", True) & " ) "
            End If

            With clsCall.m_Report

                ' The same rs1 table is bound to the main report and to the rptinOpSummary
                ' subreport, so both show identical data.
                .Database.Tables(0).SetDataSource(rs1)
                .Subreports.Item("rptinOpSummary").Database.Tables(0).SetDataSource(rs1)
                DirectCast(clsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader
                ' The footer shows the working date, the current clock time, the user and the
                ' terminal.
                DirectCast(clsCall.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " " & TimeOfDay.ToString("HH:mm") & "     User Id : " & UserID & " / " & TerminalId
                ' Failures while setting the title or the section suppression are caught and
                ' ignored, so the report is still returned.
                Try
                    Select Case mRepType
                        Case 1
                            DirectCast(clsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "InOperative Aging wise Report For A/c Type " & mReportHeader & " as on Date " & mRepDate.ToString("dd/MM/yyyy") & RegionRepDate
                        Case 2
                            DirectCast(clsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Dormant Aging wise Report For A/c Type " & mReportHeader & " as on Date " & mRepDate.ToString("dd/MM/yyyy") & RegionRepDate
                    End Select
                    ' DetailSection2 is shown when the second date is requested and suppressed
                    ' otherwise. For Excel output it is left as the layout loaded it.
                    If mShowSecondDate Then
                        If clsCall.mByteReportType = ReportTypeEnum.Excel Then
                        Else
                            clsCall.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = False
                        End If
                    Else
                        If clsCall.mByteReportType = ReportTypeEnum.Excel Then
                        Else
                            clsCall.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = True
                        End If

                    End If
                Catch ex As Exception
                End Try
            End With
            blndata = True
            GetInoperativeSlabRep = clsCall.m_Report
        Catch ex As Exception
            ' Any failure is wrapped by LANVOVEXError with this module's name and rethrown, so the
            ' caller gets an exception rather than Nothing.
            Throw LANVOVEXError(ex, "GetInoperativeSlapRep", Me.g_modName, True)
        Finally
        End Try

    End Function
End Class
