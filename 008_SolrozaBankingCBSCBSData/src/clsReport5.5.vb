' Builds two Crystal Reports "scroll" reports: one lists transactions that pushed an account's
' running balance below its minimum-balance limit, and the other lists cheque books issued or
' deleted within a date range. Each method builds a SQL string from branch, date and
' account-number filters and loads the rows through OpenDataTable. It logs the SQL with AddToLog,
' binds a DataTable to a template loaded by clsCallReport.GetReport, and fills the page-header
' text objects. When no rows qualify, blndata is set False and Nothing is returned. Errors while
' setting header text are swallowed, and every other error is wrapped by LANVOVEXError and
' rethrown.
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Uses report template 241. It replays each account's transactions in date order from the
    ''' previous closing balance and keeps only the rows whose resulting balance is below the
    ''' account's withballimit.
    ''' </summary>
    Public Function GetMinBalScroll(ByRef blndata As Boolean, ByVal intRepNo As Short, _
                   ByVal lngStrBranchCode As Integer, ByVal lngEndBranchCode As Integer, _
                   ByVal varStrDate As Object, ByVal varEndDate As Object, _
                   ByVal dblStrAcNo As Double, ByVal dblEndAcNo As Double, _
                   ByVal curStrAmt As Decimal, ByVal curEndAmt As Decimal, _
                   ByVal VarWorkingDate As Date, ByVal lngLoginBranchCode As Integer, _
                   ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dtData As New DataTable
        Dim dtReportData As New DataTable
        Dim dtBalData As New DataTable
        Dim lngStrVchNo As Integer
        Dim strFrmTbl, strTblHdr, strTitle As String
        Dim strCriteria As String
        Dim strOrderBy As String
        Dim strSQL As String
        Dim dblAcNo As Double
        Dim curBalance, clsbal As Decimal
        Dim curBalAmt As Decimal
        Dim objReport As New clsCallReport
        Dim strPeriod As String = ""
        Dim dtTransDate As Date
        Dim Rpttable As String
        Dim DrTmp, DrNew As DataRow
        Try
            ' The transaction table is chosen only by the start date. If the start date equals the
            ' working date, dailytransactionS is read even when the end date is later; any other
            ' start date reads monthlytransactions.
            If CDate(varStrDate) <> VarWorkingDate Then
                Rpttable = "monthlytransactions"
            Else
                Rpttable = "dailytransactionS"
            End If
            ' strCriteria is still Nothing here, and VB's & treats it as an empty string. The date
            ' BETWEEN is inclusive at both ends.
            strCriteria = strCriteria & " and t.trndate between '" & _
                        GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & _
                        GetDateStringForSQL(CDate(varEndDate), False) & "'"

            strPeriod = "between period : " & CDate(varStrDate).ToString("dd/MM/yyyy") & " To " & _
                            CDate(varEndDate).ToString("dd/MM/yyyy")
            'Earlier the following condition was put inside outer condition
            'this was changed on 12 Apr 2012 so that only the Scroll for logged in branch
            'should be printed when the logged in Branch is other than HO
            If lngLoginBranchCode <> HOBRANCHCODE Then
                ' A non-HO login is limited to its own branch, and the requested branch range is
                ' ignored. Only an HO login uses lngStrBranchCode to lngEndBranchCode.
                strCriteria = strCriteria & " and t.branchcode = " & lngLoginBranchCode
            Else
                'This Else part was added as above code is not written here which was causing error when 
                'scroll is run for All branches
                strCriteria = strCriteria & " and t.branchcode between " & _
                                        lngStrBranchCode & " and " & lngEndBranchCode
            End If
            ' The account filter is applied when either bound is positive. For example, 0 and 500
            ' gives "between 0 and 500", while 0 and 0 adds no account filter.
            If dblStrAcNo > 0 Or dblEndAcNo > 0 Then
                strCriteria = strCriteria & " and a.acno between " & dblStrAcNo & _
                                        " and " & dblEndAcNo
                strPeriod = strPeriod & " A/c No Between " & dblStrAcNo & _
                                        " To " & dblEndAcNo
            End If
            ' The template is loaded before any query runs. If loading fails, the method returns
            ' Nothing without touching blndata.
            If objReport.GetReport(241, EnumClass.RptFileTypeEnum.Report, True) = False Then
                Return Nothing
            End If
            strPeriod = "Balance Below Minimum Scroll " & strPeriod
            strFrmTbl = " from " & Rpttable & " t, accountmaster a, accounts b, " & _
                   " users opr, users spr,AccountType at "
            ' withballimit is aliased monthminbal and crdr is aliased type. The loop below reads
            ' these aliases, and the DataRow lookups ignore case.
            strSQL = " select t.trndate, t.auto, a.acno, t.vouchernumber, t.branchcode, b.customernumber, " & _
                     " b.name party_name, t.amount trn_amt, a.withballimit as monthminbal, t.crdr as type, t.scrollid, " & _
                     "t.entrynode, " & _
                     " opr.alphacode opr, spr.alphacode spr,a.clearbalance as Balance,at.Alphacode,t.CurrencyCOde "
            ' Account type is matched on actype alone when actype is greater than 2, and on actype
            ' plus currency when it is less than 2. Rows with actype exactly 2 meet neither branch
            ' and are excluded.
            strTitle = " Where t.acno = a.acno" & _
                   " and ((t.actype = at.code and t.actype>2 ) or " & _
                   "(t.actype =at.code and t.actype<2 and Upper(at.currencycode) = Upper(t.CurrencyCode)))" & _
                   "and at.code = b.actype and Upper(at.currencycode)=Upper(b.currencycode) " & _
                   " and   t.operator = opr.code " & _
                   " and   t.supervisor = spr.code " & _
                   " and   a.acno = b.acno "

            ' This ordering is required by the loop below. It fetches the opening balance only
            ' when the account or date changes from the previous row, so unordered rows would
            ' reset the running balance in the middle of a day.
            strTblHdr = " order by a.acno, t.trndate, t.auto "
            strSQL = strSQL & strFrmTbl & strTitle & strCriteria & strTblHdr
            dtData = OpenDataTable(strSQL, "", True)
            AddToLog("GetMinBalScroll", strSQL)

            ' dtReportData holds only the breaching rows, and its columns are the fields that
            ' report 241's first table binds to.
            With dtReportData
                .Columns.Add("VoucherNumber", Type.GetType("System.Int32"))
                .Columns.Add("BranchCode", Type.GetType("System.Int32"))
                .Columns.Add("CustomerNumber", Type.GetType("System.Int32"))
                .Columns.Add("AcNo", Type.GetType("System.Double"))
                .Columns.Add("Party_Name", Type.GetType("System.String"))
                .Columns.Add("trn_Amt", Type.GetType("System.Decimal"))
                .Columns.Add("monthminbal", Type.GetType("System.Double"))
                .Columns.Add("Balance", Type.GetType("System.Double"))
                .Columns.Add("EntryNode", Type.GetType("System.Int32"))
                .Columns.Add("ScrollId", Type.GetType("System.Int32"))
                .Columns.Add("Opr", Type.GetType("System.String"))
                .Columns.Add("Spr", Type.GetType("System.String"))
                .Columns.Add("CrDr", Type.GetType("System.Int32"))
                .Columns.Add("AlphaCode", Type.GetType("System.String"))
                .Columns.Add("CurrencyCode", Type.GetType("System.String"))
            End With

            If dtData.Rows.Count > 0 Then
                For Each DrTmp In dtData.Rows
                    ' dblAcNo starts at 0 and dtTransDate at Date.MinValue, so the first row
                    ' always fetches a balance. After that, a fetch happens once per new (account,
                    ' date) pair, and the balance keeps accumulating across rows of the same day.
                    If (dblAcNo <> DrTmp("acno")) Or (dtTransDate <> DrTmp("TrnDate")) Then
                        dblAcNo = DrTmp("acno")
                        dtTransDate = DrTmp("TrnDate")
                        ' The first row of a descending sort is the latest closing balance
                        ' strictly before the transaction date.
                        strSQL = "select closingbalance from balances where acno = " & dblAcNo & _
                            " and trndate < '" & GetDateStringForSQL(dtTransDate, False) & _
                            "' order by trndate desc"
                        dtBalData = OpenDataTable(strSQL, "", True)
                        ' If there is no earlier balance row, or its ClosingBalance is null, the
                        ' day starts from 0.
                        If dtBalData.Rows.Count <> 0 Then
                            curBalance = IIf(IsDBNull(dtBalData.Rows(0).Item("ClosingBalance")), _
                                0, dtBalData.Rows(0).Item("ClosingBalance"))
                        Else
                            curBalance = 0
                        End If
                    End If
                    ' Type codes 1–3 add the amount and 4–6 subtract it; any other code leaves the
                    ' balance unchanged. Example: opening 1000, a type-5 row of 300 gives 700, and
                    ' with a monthminbal of 800 that row is reported.
                    If DrTmp("Type") >= 1 And DrTmp("Type") <= 3 Then
                        curBalance = curBalance + CDec(DrTmp("trn_amt"))
                    ElseIf DrTmp("Type") >= 4 And DrTmp("Type") <= 6 Then
                        curBalance = curBalance - CDec(DrTmp("trn_amt"))
                    End If

                    ' An account with a null minimum-balance limit is never reported.
                    If Not IsDBNull(DrTmp.Item("MonthMinBal")) AndAlso _
                           curBalance < DrTmp.Item("MonthMinBal") Then
                        DrNew = dtReportData.NewRow
                        With DrNew
                            .Item("VoucherNumber") = IIf(IsDBNull( _
                                DrTmp.Item("VoucherNumber")), 0, DrTmp.Item("VoucherNumber"))
                            .Item("BranchCode") = DrTmp.Item("BranchCode")
                            .Item("CustomerNumber") = DrTmp.Item("CustomerNumber")
                            .Item("acno") = DrTmp.Item("acno")
                            .Item("party_name") = DrTmp.Item("party_name")
                            .Item("trn_amt") = DrTmp.Item("trn_amt")
                            .Item("MonthMinBal") = DrTmp.Item("MonthMinBal")
                            ' The reported Balance is the running balance computed here, not the
                            ' clearbalance selected by the query.
                            .Item("Balance") = curBalance
                            ' A null ScrollID becomes 0, and so does a null VoucherNumber above,
                            ' because those columns are typed Int32.
                            .Item("ScrollID") = IIf(IsDBNull(DrTmp.Item("ScrollID")), _
                                                                    0, DrTmp.Item("ScrollID"))
                            .Item("opr") = DrTmp.Item("opr")
                            .Item("spr") = DrTmp.Item("spr")
                            .Item("CrDr") = DrTmp.Item("Type")
                            .Item("AlphaCode") = DrTmp.Item("AlphaCode")
                            .Item("currencycode") = DrTmp.Item("currencycode")
                        End With
                        dtReportData.Rows.Add(DrNew)
                    End If
                Next
            End If
            ' If no row breached its limit, blndata is False and no report is returned, even
            ' though the template was loaded.
            If dtReportData.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            ' The built rows are bound to the template's first table only.
            objReport.m_Report.Database.Tables(0).SetDataSource(dtReportData)
            ' Header objects are looked up by name in PageHeaderArea1 and PageFooterArea1. If any
            ' of them is missing, the exception is discarded and the report is still returned.
            Try
                CType(objReport.m_Report.ReportDefinition.Areas( _
                    "PageHeaderArea1").Sections(0).ReportObjects( _
                    "txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(objReport.m_Report.ReportDefinition.Areas( _
                      "PageHeaderArea1").Sections(0).ReportObjects( _
                      "txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                      strPeriod & ", As On " & VarWorkingDate.ToString("dd/MM/yyyy")
                CType(objReport.m_Report.ReportDefinition.Areas( _
                    "PageHeaderArea1").Sections(0).ReportObjects( _
                    "txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                        "User Id : " & Userid & "\" & TerminalId
                CType(objReport.m_Report.ReportDefinition.Areas( _
                      "PageFooterArea1").Sections(0).ReportObjects( _
                      "txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                      "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try

            blndata = True
            Return objReport.m_Report
        Catch ex As Exception
            ' The error is tagged with the method name text "GetMinBallScroll" before it is
            ' rethrown.
            Throw LANVOVEXError(ex, "GetMinBallScroll", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Uses report template 160. intRepNo 18 lists cheque books issued and 19 lists cheque books
    ''' deleted, both filtered by branch, account and date. The raw query rows are bound to the
    ''' report.
    ''' </summary>
    Public Function GetChqIssueScroll(ByRef blndata As Boolean, ByVal intRepNo As Short, _
                              ByVal lngStrBranchCode As Integer, ByVal lngEndBranchCode As Integer, _
                              ByVal varStrDate As Object, ByVal varEndDate As Object, _
                              ByVal dblStrAcNo As Double, ByVal dblEndAcNo As Double, _
                              ByVal curStrAmt As Decimal, ByVal curEndAmt As Decimal, _
                              ByVal VarWorkingDate As Date, ByVal lngLoginBranchCode As Integer, ByVal Userid As String, _
                              ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dtData As New DataTable

        Dim strFrmTbl, strTblHdr, strTitle As String
        Dim strCriteria As String
        Dim strOrderBy As String
        Dim strSQL As String
        Dim ObjReport As New clsCallReport
        Dim strPeriod As String = ""
        Dim strAcType As String = ""
        Dim Rpttable As String
        Dim objSQLHelper As New clsSqlServer
        Dim strSelFld As String = ""
        Try

            strPeriod = "between period : " & CDate(varStrDate).ToString("dd/MM/yyyy") & " To " & _
                                     CDate(varEndDate).ToString("dd/MM/yyyy")
            ' Here strCriteria is assigned rather than appended, so the branch condition starts
            ' the criteria. The non-HO rule is the same as in GetMinBalScroll.
            If lngLoginBranchCode <> HOBRANCHCODE Then
                strCriteria = " and cb.branchcode = " & lngLoginBranchCode
            Else
                strCriteria = " and cb.branchcode between " & lngStrBranchCode & _
                                        " and " & lngEndBranchCode
            End If
            If dblStrAcNo > 0 Or dblEndAcNo > 0 Then
                strCriteria = strCriteria & " and cb.acno between " & dblStrAcNo & _
                                        " and " & dblEndAcNo
                strPeriod = strPeriod & " A/c No Between " & dblStrAcNo & _
                                        " To " & dblEndAcNo
            End If
            'This scroll would be same as the Posting Scroll.
            '--> This means there is no need of Supvisor Date Nor no need of 
            'Loading stock logged out amount, withdraw amt for cash and transfer values

            If ObjReport.GetReport(160, _
                        EnumClass.RptFileTypeEnum.Report, True) = False Then
                Return Nothing
            End If
            With ObjReport
                ' Only cases 18 and 19 set the select, from and where parts. Each case also adds
                ' its own date column filter.
                Select Case intRepNo
                    Case 18
                        ' The issue scroll leaves out cheque books whose indicator is 9.
                        strCriteria = strCriteria & " and cb.indicator <> 9 "
                        strPeriod = "Cheque Book Issue Scroll " & strPeriod
                        strAcType = " Where m.AcType = a.Code and Upper(m.currencycode) = Upper(a.currencycode) And m.acno = cb.acno"
                        ' The users are joined with a left outer join, so a cheque book with no
                        ' matching operator or supervisor still appears, with null refopr or
                        ' refsup.
                        strFrmTbl = " from accounts m, accounttype a, chequebook cb left outer join users u1 " & _
                                    "on cb.IssuedOperator=u1.Code left outer join users u2 on cb.IssuedSupervisor=u2.Code "
                        strSelFld = " select m.branchcode, m.customernumber, m.acno as macno,a.alphacode as mactype," & _
                                    "m.name, " & _
                                    " cb.chequenumber,cb.pages,cb.issueddate,u1.alphacode as refopr, " & _
                                    " u2.alphacode as refsup,a.currencyCode "
                        strCriteria = strCriteria & " and cb.issueddate between '" & _
                                GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & _
                                GetDateStringForSQL(CDate(varEndDate), False) & "'"
                        ' The column heading text6 is set outside the inner Try. If the object is
                        ' missing, the error reaches the outer Catch and is rethrown rather than
                        ' ignored.
                        CType(ObjReport.m_Report.ReportDefinition.Areas( _
                        1).Sections(0).ReportObjects( _
                        "text6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Issue Dt"

                    Case 19
                        strCriteria = strCriteria & " "
                        strPeriod = "Cheque Book Delete Scroll " & strPeriod
                        strAcType = " where m.AcType = a.Code and Upper(m.currencycode) = Upper(a.currencycode)" & _
                                    " And m.acno = cb.acno "
                        strFrmTbl = " from accounts m, accounttype a, chequebookdeletehistory cb " & _
                                    "left outer join users u1 " & _
                            "on cb.DelOpr=u1.Code left outer join users u2 on cb.DelSpr=u2.Code "
                        ' The delete-history columns are aliased to the same names as the issue
                        ' query (chequenumber, issueddate), so template 160 binds either result
                        ' unchanged.
                        strSelFld = " select m.branchcode, m.customernumber, m.acno as macno,a.alphacode as mactype," & _
                                    "m.name, " & _
                                    " cb.StartNo as chequenumber,cb.pages,cb.trndate as issueddate,u1.alphacode as refopr, " & _
                                    " u2.alphacode as refsup,a.CurrencyCode "
                        CType(ObjReport.m_Report.ReportDefinition.Areas( _
                                   1).Sections(0).ReportObjects( _
                                   "text6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Delete Dt"

                        ' The delete scroll filters on the history row's TrnDate, while the issue
                        ' scroll filters on issueddate.
                        strCriteria = strCriteria & " and cb.TrnDate between '" & _
                                GetDateStringForSQL(CDate(varStrDate), False) & "' and '" & _
                                GetDateStringForSQL(CDate(varEndDate), False) & "'"

                End Select
                ' Both cases sort only by page count, so rows with equal pages come in whatever
                ' order the database returns them.
                strOrderBy = " order by cb.pages"
                strSQL = strSelFld & strFrmTbl & strAcType & strCriteria & strOrderBy
                dtData = OpenDataTable(strSQL, "", True)
            End With
            ' The SQL is logged after the query runs, so a query that throws is never logged.
            AddToLog("GetChqIssueScroll", strSQL)
            If dtData.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' Unlike GetMinBalScroll, the query result is bound directly with no reshaping.
            ObjReport.m_Report.Database.Tables(0).SetDataSource(dtData)
            Try
                ' Areas are addressed by index 1 here instead of by name, so the header and footer
                ' objects must sit in the area at that position of template 160.
                CType(ObjReport.m_Report.ReportDefinition.Areas( _
                      1).Sections(0).ReportObjects( _
                      "txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(ObjReport.m_Report.ReportDefinition.Areas( _
                      1).Sections(0).ReportObjects( _
                      "txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                      strPeriod & ", As On " & VarWorkingDate.ToString("dd/MM/yyyy")
                CType(ObjReport.m_Report.ReportDefinition.Areas( _
                      1).Sections(0).ReportObjects( _
                      "txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                      "User Id : " & Userid & "\" & TerminalId
                CType(ObjReport.m_Report.ReportDefinition.Areas( _
                      1).Sections(0).ReportObjects( _
                      "txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                      "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try
            'Following line of code was not written so the grid view was showing no values
            blndata = True
            ' The report is returned only after blndata is set True.
            Return ObjReport.m_Report
        Catch ex As Exception
            ' The same wrap-and-rethrow is used, tagged with this method's name.
            Throw LANVOVEXError(ex, "GetChqIssueScroll", g_modName, True)
        End Try
    End Function

End Class
