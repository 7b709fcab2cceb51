' Builds Crystal Reports documents for branch reports. Each public method asks
' clsCallReport.GetReport for a report by number, binds DataTables to the main report and its
' subreports, fills header and footer text objects, and returns the loaded ReportDocument. The
' business-hour totals method also queries the database itself: it builds a one-row header table
' and a per-vault table of credit and debit sums by denomination for the working date. The
' commission and inter-branch methods only bind tables the caller has already filled. Failures are
' rethrown through LANVOVEXError, and the Finally blocks clear and dispose several tables, some of
' them passed in by the caller, so callers must not reuse those tables after the call.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports LANVOVEXCoreClassNet
Imports System.IO
Imports System.Web
Imports System.Configuration
Imports System.Web.UI
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI.WebControls
Imports Solroza.Banking.CBS.Enums
Partial Public Class ClsReportBr1
    Inherits clsCommon

    ''' <summary>
    ''' Returns the business-hour end totals report. The caller supplies the credit, debit and
    ''' summary tables for three subreports, and this method builds the vault summary table itself.
    ''' The vault summary is filled only when vaultmain is 1; any other value yields an empty vault
    ''' table but still binds the other subreports.
    ''' </summary>
    Public Function GetBusinessHourEODTotals(vaultmain As Short, dtCr As DataTable, DtDr As DataTable, _
                            dtSum As DataTable, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, _
                           ByVal mWorkingDate As Date, Optional ByVal showsecondDate As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim clsCall As New clsCallReport
        Dim strQuery As String
        ' The two locally built tables are disposed in Finally once the report has received them;
        ' dtCr, DtDr and dtSum belong to the caller and are left untouched.
        Dim DtVtl As DataTable = Nothing
        Dim DtrepHeader As DataTable = Nothing
        Try
            ' Everything below, including the queries, runs only when GetReport succeeds.
            ' Otherwise the method falls through and still returns whatever clsCall.m_Report
            ' holds.
            If clsCall.GetReport(10000, EnumClass.RptFileTypeEnum.rpt, True) Then
                ' Oracle needs a FROM clause even for a constant select, hence dual. Other
                ' database types accept a bare select, giving one row with one column, Vaultmain,
                ' equal to the passed value.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strQuery = "select " & vaultmain & " as Vaultmain from dual "
                Else
                    strQuery = "select " & vaultmain & " as Vaultmain "
                End If
                DtrepHeader = OpenDataTable(strQuery, "", True)
                ' The one-row header table becomes the data source of the main report's first
                ' table, so the report layout can read Vaultmain from it.
                clsCall.m_Report.Database.Tables(0).SetDataSource(DtrepHeader)
                ' Each vault balance row for the working date gets one correlated subquery per
                ' denomination and direction. Rows with optionid 1 are summed into the cr columns
                ' and rows with optionid 2 into the dr columns. Only rows marked authorised=1 for
                ' the same vault, branch and date count, and their status, passed through the
                ' function named by GetIsNullForSQL with default 0, must be 0 or 5. For example,
                ' if vault 3 has two optionid 1 rows with c500 of 4 and 6, at statuses 0 and 5,
                ' then cr500 is 10; a third row at status 1 is ignored. A SUM over no matching
                ' rows is NULL.
                strQuery = "select b.vaultcode as cashiernumber,b.p10000,b.p5000,b.p2000,b.p1000,b.p500,b.p200,b.p250,b.p100,b.p50,b.p25,b.p20,b.p10," & _
                "  b.p5,b.p2,b.p1,b.pcoins, m.currencycode,  " & _
                "(Select Sum(D.c1000) from vaulttransactions D where D.vaultcode=b.vaultcode and   (d.optionid =1 ) and d.authorised=1   and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and  d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as cr1000, " & _
                "   (Select Sum(D.c500) from vaulttransactions D  where D.vaultcode=b.vaultcode and (d.optionid =1 )   and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as cr500, " & _
                "   (Select Sum(D.c100) from vaulttransactions D where D.vaultcode=b.vaultcode and   (d.optionid =1 )   and d.authorised=1 and   (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode    and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as cr100, " & _
                "   (Select Sum(D.c50) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =1   ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as cr50, " & _
                "   (Select Sum(D.c20)   from vaulttransactions D where D.vaultcode=b.vaultcode and   (d.optionid =1) and d.authorised=1   and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as cr20, " & _
                "   (Select Sum(D.c10) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =1   ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as cr10, " & _
                "   (Select Sum(D.c5)   from vaulttransactions D where D.vaultcode=b.vaultcode and   (d.optionid =1 ) and   d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as cr5, " & _
                "   (Select Sum(D.c2) from   vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =1   ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or   " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') " & _
                "  as cr2,  (Select Sum(D.c1) from vaulttransactions D where D.vaultcode=b.vaultcode and   (d.optionid =1 ) and d.authorised=1   and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as cr1, " & _
                " (Select Sum(D.coins) from vaulttransactions D where   D.vaultcode=b.vaultcode and (d.optionid =1)   and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as crcoins, " & _
                "   (Select Sum(D.c1000)   from vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =2    ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or    " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & mWorkingDate.ToString(SQLDATEFORMAT(False)) & "') as dr1000, " & _
                "   (Select Sum(D.c500) from vaulttransactions D where D.vaultcode=b.vaultcode   and (d.optionid =2) and d.authorised=1   and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as dr500, " & _
                "   (Select Sum(D.c100) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =2    ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as dr100, " & _
                "   (Select Sum(D.c50)   from vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =2   ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or   " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as dr50, " & _
                "   (Select Sum(D.c20) from vaulttransactions D where D.vaultcode=b.vaultcode and   (d.optionid =2) and d.authorised=1 and   (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as dr20, " & _
                "   (Select Sum(D.c10) from vaulttransactions D where   D.vaultcode=b.vaultcode and (d.optionid =2 )   and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as dr10, " & _
                "   (Select Sum(D.c5) from   vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =2   ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or   " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as  dr5, " & _
                "   (Select Sum(D.c2) from vaulttransactions D where D.vaultcode=b.vaultcode and   (d.optionid =2 ) and d.authorised=1   and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as dr2,  " & _
                " (Select Sum(D.c1) from vaulttransactions D where   D.vaultcode=b.vaultcode and (d.optionid =2 )   and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as dr1, " & _
                " (Select Sum(D.coins)   from vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =2 ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or   " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as   drcoins,  " & _
                " (Select Sum(D.c10000) from vaulttransactions D where D.vaultcode=b.vaultcode and   (d.optionid =1) and d.authorised=1   and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and   d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as cr10000, " & _
                "   (Select Sum(D.c5000) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =1   ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as cr5000, " & _
                "   (Select Sum(D.c2000) from vaulttransactions D where D.vaultcode=b.vaultcode and   (d.optionid =1 ) and d.authorised=1   and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and  d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as cr2000, " & _
                "  (Select Sum(D.c200) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =1   ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5)   and  d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as cr200, " & _
                "  (Select Sum(D.c250) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =1   ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5)   and  d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as cr250, " & _
                "  (Select Sum(D.c25)   from vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =1    ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or   " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as cr25, " & _
                "  (Select Sum(D.c10000) from vaulttransactions D where D.vaultcode=b.vaultcode and   (d.optionid =2 ) and d.authorised=1 and   (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or  " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as dr10000, " & _
                " (Select Sum(D.c5000) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =2   ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as dr5000, " & _
                "  (Select Sum(D.c2000)   from vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =2    ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or   " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as dr2000, " & _
                "  (Select Sum(D.c250)   from vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =2    ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or   " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as dr250, " & _
                "  (Select Sum(D.c200) from vaulttransactions D where D.vaultcode=b.vaultcode and   (d.optionid =2 ) and d.authorised=1   and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as dr200, " & _
                "  (Select Sum(D.c25) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =2    ) and d.authorised=1 and (" & _
                GetIsNullForSQL() & "(d.status,0)=0 or " & GetIsNullForSQL() & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & GetDateStringForSQL(mWorkingDate, False) & "') as dr25 " & _
                " from vaultbalances B   ,vaultmaster m  where b.vaultcode between 1 And 9999 and (b.openingbalance<>0   or b.closingbalance<>0) and b.balancedate = '" & GetDateStringForSQL(mWorkingDate, False) & "'  " & _
                "and m.code=b.vaultcode  and m.branchcode = " & mBranchCode & ""
                ' Appending an always-false condition keeps the column layout but returns no rows.
                ' The vault summary subreport is thus bound to an empty table of the right shape
                ' when vaultmain is not 1.
                If vaultmain <> 1 Then
                    strQuery += " and 1=2 "
                End If
                ' The vault query only runs after the main report was loaded. Any database error
                ' here is caught below and rethrown with this method's name.
                DtVtl = OpenDataTable(strQuery, "", True)
                ' Subreports are opened by name, so the names must match those saved in the report
                ' file. A missing name throws and aborts the whole method through the Catch block.
                clsCall.m_Report.OpenSubreport("BrDayEndTotalCr.rpt").Database.Tables(0).SetDataSource(dtCr)
                clsCall.m_Report.OpenSubreport("BrDayEndTotalDr.rpt").Database.Tables(0).SetDataSource(DtDr)
                clsCall.m_Report.OpenSubreport("BrDayEndTotalSum.rpt").Database.Tables(0).SetDataSource(dtSum)
                ' DtVtl is bound here and then cleared and disposed in Finally. The report must
                ' have taken what it needs from it by the time this method returns.
                clsCall.m_Report.OpenSubreport("SubVaultSummaryA4").Database.Tables(0).SetDataSource(DtVtl)
                With clsCall.m_Report
                    ' The footer shows the server's current date and 24-hour time when the report
                    ' is built, not the working date. The title below uses mWorkingDate in
                    ' dd/MM/yyyy form.
                    CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Business Hour End Totals As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' Str puts a leading space before a non-negative number, so Trim is needed to
                    ' keep the output as, for example, "User ID : ABC/7" rather than "ABC/ 7".
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & Trim(UserID) & "/" & Trim(Str(TerminalId))
                End With
            End If
            ' The document is handed back to the caller, who owns it from here. Setting clsCall to
            ' Nothing in Finally only drops the local reference.
            Return clsCall.m_Report
        Catch ex As Exception
            ' The original exception is rethrown as the exception that LANVOVEXError builds from
            ' it, tagged with this method's name and g_modName.
            Throw LANVOVEXError(ex, "GetBusinessHourEODTotals", g_modName, True)
        Finally
            ' Clearing and disposing the local tables runs on success and on failure alike. Each
            ' check guards the case where the failure came before the table was assigned.
            If DtVtl IsNot Nothing Then
                DtVtl.Clear()
                DtVtl.Dispose()
                DtVtl = Nothing
            End If
            If DtrepHeader IsNot Nothing Then
                DtrepHeader.Clear()
                DtrepHeader.Dispose()
                DtrepHeader = Nothing
            End If
            If clsCall IsNot Nothing Then
                clsCall = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Appends a function name and query text to ClsReportBr1.log, but only while MQuery equals
    ''' "Query"; for any other value the method does nothing.
    ''' </summary>
    Private Sub AddToLog(pFunctionName As String, pQuery As String)
        If MQuery = "Query" Then
            Dim lintFile As Short
            Dim strPath As String
            ' FreeFile supplies an unused file number for the legacy VB file functions below. It
            ' must be closed with FileClose, or the number stays taken.
            lintFile = FreeFile()
            ' The folder comes from the QueryType app setting mapped through the current web
            ' request. Called outside a request, HttpContext.Current is Nothing and this line
            ' throws.
            strPath = System.Web.HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("QueryType"))
            ' A missing folder is created before opening the file, since FileOpen with Append
            ' creates the file but not its folder.
            If Directory.Exists(strPath) Then
            Else
                Directory.CreateDirectory(strPath)
            End If
            FileOpen(lintFile, strPath & "\" & "ClsReportBr1" & ".log", OpenMode.Append)
            ' Each entry is a dashed separator line, the current timestamp, the function name and
            ' then the query, each on its own line.
            PrintLine(lintFile, "--------" + vbCrLf & Now() & vbCrLf & pFunctionName + vbCrLf + pQuery)
            FileClose(lintFile)
        End If
    End Sub


    ''' <summary>
    ''' Binds a caller-filled table to report 9086 and sets its title, bank name and user/terminal
    ''' texts. blnData tells the caller whether a report was produced.
    ''' </summary>
    Public Function PPFAgentCommision(ByRef blnData As Boolean, DT As DataTable, mWorkingDate As Date, mBranchCode As Integer, UserID As String, TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsCall As New clsCallReport
        Try
            ' An empty table returns Nothing with blnData False, before any report is loaded. A DT
            ' of Nothing throws here and is rethrown through LANVOVEXError.
            If DT.Rows.Count <= 0 Then
                blnData = False
                Exit Function
            End If
            ' When GetReport fails, Nothing is returned and blnData is left exactly as the caller
            ' passed it in.
            If clsCall.GetReport(9086, EnumClass.RptFileTypeEnum.rpt, True) Then
                clsCall.m_Report.Database.Tables(0).SetDataSource(DT)
                With clsCall.m_Report
                    ' The date is joined using the default Date-to-String conversion, so its
                    ' format follows the current culture, unlike the fixed dd/MM/yyyy used in the
                    ' totals report.
                    CType(clsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "PPF Agent Commission Report as on date " & mWorkingDate
                    CType(clsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(clsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserID & " / " & TerminalId
                End With
                ' blnData is set to True only on this path, after every text object has been
                ' found. A missing object name throws before this point.
                blnData = True
                Return clsCall.m_Report
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Failures, including a DT of Nothing, come back as the exception built by
            ' LANVOVEXError for this method. DT itself is not disposed here, unlike in the next
            ' method.
            Throw LANVOVEXError(ex, "PPFAgentCommision", g_modName, True)
        Finally
            If clsCall IsNot Nothing Then
                clsCall = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Has the same flow as the PPF method but loads report 9087 and uses the RBI title. In
    ''' addition, Finally clears and disposes the caller's DT on every path, including the
    ''' empty-table early exit.
    ''' </summary>
    Public Function RBIAgentCommision(ByRef blnData As Boolean, DT As DataTable, mWorkingDate As Date, mBranchCode As Integer, UserID As String, TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsCall As New clsCallReport
        Try
            ' With no rows, Exit Function returns the default Nothing with blnData False. The
            ' Finally block still disposes DT first.
            If DT.Rows.Count <= 0 Then
                blnData = False
                Exit Function
            End If
            ' The report is bound to DT here, while DT is cleared and disposed in Finally before
            ' the caller gets the document.
            If clsCall.GetReport(9087, EnumClass.RptFileTypeEnum.rpt, True) Then
                clsCall.m_Report.Database.Tables(0).SetDataSource(DT)
                With clsCall.m_Report
                    CType(clsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "RBI Agent Commission Report as on date " & mWorkingDate
                    CType(clsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(clsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserID & " / " & TerminalId
                End With
                ' blnData becomes True only when the report loaded and all three text objects were
                ' set.
                blnData = True
                Return clsCall.m_Report
            Else
                ' A failed GetReport gives Nothing without touching blnData. The caller's DT is
                ' still disposed in Finally.
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RBIAgentCommision", g_modName, True)
        Finally
            If clsCall IsNot Nothing Then
                clsCall = Nothing
            End If
            ' DT is ByVal, so setting it to Nothing changes only the local copy. The Clear and
            ' Dispose calls, however, act on the caller's own table object.
            If DT IsNot Nothing Then
                DT.Clear()
                DT.Dispose()
                DT = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Loads report 9088, binds DT to the main report, and binds dtSub and dtOnUs to whichever
    ''' named subreports can be found. All three caller tables are cleared and disposed in Finally
    ''' on every path.
    ''' </summary>
    Public Function InterBranchTranRep(ByRef blnData As Boolean, DT As DataTable, dtSub As DataTable, dtOnUs As DataTable, mWorkingDate As Date,
                                       mBranchCode As Integer, UserID As String, TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsCall As New clsCallReport
        Try
            ' This method returns Nothing explicitly on an empty table, with the same result as
            ' Exit Function in the two methods above.
            If DT.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            ' Only DT is checked for rows. Empty or Nothing dtSub and dtOnUs tables still reach
            ' the subreport bindings.
            If clsCall.GetReport(9088, EnumClass.RptFileTypeEnum.rpt, True) Then
                clsCall.m_Report.Database.Tables(0).SetDataSource(DT)

                ' A failure in this block, such as a missing subreport name, is swallowed
                ' silently. If the first lookup throws, the second subreport in the pair is not
                ' bound either.
                Try
                    clsCall.m_Report.Subreports("rptInterBranchSub").Database.Tables(0).SetDataSource(dtSub)
                    clsCall.m_Report.Subreports("rptInterBranchOnUs").Database.Tables(0).SetDataSource(dtOnUs)
                Catch ex As Exception
                End Try

                ' This second pair is tried independently of the first, with dtSub again feeding
                ' the first subreport and dtOnUs the second. Whether or not either pair exists in
                ' the loaded file, the report is still returned.
                Try
                    clsCall.m_Report.Subreports("IntiatedBySummary").Database.Tables(0).SetDataSource(dtSub)
                    clsCall.m_Report.Subreports("IntiatedFromSummary").Database.Tables(0).SetDataSource(dtOnUs)
                Catch ex As Exception
                End Try


                With clsCall.m_Report
                    CType(clsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Inter-Branch Report as on date " & mWorkingDate
                    CType(clsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(clsCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserID & " / " & TerminalId
                End With
                ' Reaching this line means the main table and all three header texts were set.
                ' Subreport binding may still have failed silently above.
                blnData = True
                Return clsCall.m_Report
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InterBranchTranRep", g_modName, True)
        Finally
            If clsCall IsNot Nothing Then
                clsCall = Nothing
            End If
            ' Disposal runs even when DT had no rows. It covers each of the three tables, so a
            ' caller that binds or reads them afterwards gets cleared, disposed objects.
            If DT IsNot Nothing Then
                DT.Clear()
                DT.Dispose()
                DT = Nothing
            End If
            If dtSub IsNot Nothing Then
                dtSub.Clear()
                dtSub.Dispose()
                dtSub = Nothing
            End If
            If dtOnUs IsNot Nothing Then
                dtOnUs.Clear()
                dtOnUs.Dispose()
                dtOnUs = Nothing
            End If
        End Try
    End Function

End Class
