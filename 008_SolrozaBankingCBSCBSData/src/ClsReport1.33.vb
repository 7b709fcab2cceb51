' Builds a Crystal report of demand drafts issued by one branch within a date range that are still
' outstanding. GetDDIssueQry picks the monthly and/or daily transaction table by comparing the
' range ends with the working date. It joins the chosen rows to remittance details and branch
' names, then runs the SQL through the inherited data helpers. The resulting rows are bound to
' report 134, and the header text objects are filled in.
Option Strict Off
Option Explicit On

Imports System
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports Solroza.Banking.CBS.Common
Imports Solroza.Banking.CBS.Enums
Imports System.Convert
Imports Solroza.Banking.CBS.Functions
Imports Microsoft.VisualBasic


Partial Public Class ClsReport1
    Inherits clsCommon


    ''' <summary>
    ''' blndata is an out flag, set False when no rows match and True once the report is bound. The
    ''' returned ReportDocument is Nothing when no rows match or report 134 cannot be loaded.
    ''' </summary>
    Public Function GetDDIssueQry(ByRef blndata As Boolean, ByVal varStDate As Date, ByVal varEnDate As Date, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer) As ReportDocument
        Dim strSql As String = ""
        Dim objListOut As clsCallReport = New clsCallReport
        Dim rsTemp As DataTable = New DataTable
        Try
            Dim Tbl_Name As String
            ' Tbl_Name is only read inside the next block, which runs only when the start date
            ' differs from the working date, so there it always resolves to monthlytransactions.
            If DateTime.Compare(varStDate, mWorkingDate) <> 0 Then
                Tbl_Name = "monthlytransactions"
            Else
                Tbl_Name = "dailytransactions"
            End If

            ' Keeps DD rows with status 0, crdr up to 3, voucher type 2 and PrintStatus 1. A row
            ' is dropped if any ddpaid row matches its remitting branch, instrument number,
            ' account and alpha code, or if it is flagged duplicate or has a non-zero instrument
            ' status.
            If DateTime.Compare(varStDate, mWorkingDate) <> 0 Then
                strSql = "select f.instrumentnumber as instrumentnumber,f.instrumentalpha,a.amount, f.trndate,c.name " & _
                         " From " & Tbl_Name & " A, branchmaster c, trnremitdetails f " & _
                         " Where a.branchcode = c.Code and a.branchcode = f.branchcode and a.trndate = f.trndate and " & _
                         " a.auto = f.auto and a.acno = f.acno and " & GetIsNullForSQL() & "(a.status,0)=0 and " & _
                         " a.TrnDate Between '" & GetDateStringForSQL(varStDate, False) & "' and '" & GetDateStringForSQL(varEnDate, False) & "' and " & _
                         " (select count(*) from ddpaid where f.rembranchcode = branchcode  and f.instrumentnumber = instrumentnumber and f.acno = acno  and f.instrumentalpha = alphacode) <=0 and " & _
                         " (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) and " & _
                         " (f.instrumentstatus is null or " & GetIsNullForSQL() & "(f.instrumentstatus,0) =0) and  " & _
                         " a.crdr<=3 and a.branchcode = " & mBranchCode & " and f.subtrcode ='DD' and " & _
                         " a.VoucherType = " & 2 & " And " & GetIsNullForSQL() & "(f.PrintStatus,0) = 1 "
            End If

            ' Example: start 01/03, end 15/03, working date 15/03 gives monthly rows, then UNION
            ' ALL, then daily rows. Both selects filter on the same full date range.
            If DateTime.Compare(varStDate, mWorkingDate) <> 0 And DateTime.Compare(varEnDate, mWorkingDate) = 0 Then
                strSql = strSql & " Union all "
            End If

            ' The current working day's transactions are read from dailytransactions, so this
            ' block runs whenever the range ends on the working date.
            If DateTime.Compare(varEnDate, mWorkingDate) = 0 Then
                strSql = strSql & " select f.instrumentnumber as instrumentnumber,f.instrumentalpha,a.amount, f.trndate,c.name " & _
                         " From dailytransactions A, branchmaster c, trnremitdetails f " & _
                         " Where  a.branchcode = c.Code and " & _
                         " a.branchcode = f.branchcode and a.trndate = f.trndate and " & _
                         " a.auto = f.auto and a.acno = f.acno and " & GetIsNullForSQL() & "(a.status,0)=0 and " & _
                         " a.TrnDate Between '" & GetDateStringForSQL(varStDate, False) & "' and '" & GetDateStringForSQL(varEnDate, False) & "' and " & _
                         " (select count(*) from ddpaid where f.rembranchcode = branchcode  and f.instrumentnumber = instrumentnumber and f.acno = acno  and f.instrumentalpha = alphacode) <=0 and " & _
                         " (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) and " & _
                         " (f.instrumentstatus is null or " & GetIsNullForSQL() & "(f.instrumentstatus,0) =0) and  " & _
                         " a.crdr<=3 and a.branchcode = " & mBranchCode & " and f.subtrcode ='DD' and " & _
                         " a.VoucherType = " & 2 & " And " & GetIsNullForSQL() & "(f.PrintStatus,0) = 1 "

            End If

            ' Appended after the last select, this ORDER BY sorts the combined union by the
            ' instrumentnumber alias.
            strSql = strSql & " order by instrumentnumber "

            AddToLog("GetDDIssueQry", strSql)
            ' Writing the SQL to the log first means the exact statement is recorded even if
            ' OpenDataTable throws.
            rsTemp = OpenDataTable(strSql, "", True)
            If rsTemp.Rows.Count = 0 Then
                blndata = False
                Return Nothing
            Else
                ' If report 134 fails to load, Nothing is returned and blndata keeps whatever
                ' value the caller passed in.
                If objListOut.GetReport(134, EnumClass.RptFileTypeEnum.rpt, True) Then
                    With objListOut.m_Report
                        ' The report's first table takes the query rows directly, so the column
                        ' names selected above must match that table's fields.
                        .Database.Tables(0).SetDataSource(rsTemp)
                        ' Each header object is looked up by name, and any failure here is
                        ' swallowed so the report is still returned with its data. The system date
                        ' and time come from the machine clock, not from the working date.
                        Try
                            CType(.ReportDefinition.ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.ReportObjects.Item("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            CType(.ReportDefinition.ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User : " & Trim(UserID) & "/" & Trim(Str(TerminalId))
                            CType(.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "DD Issue Query From " & varStDate.ToString("dd/MM/yyyy") & " To " & varEnDate.ToString("dd/MM/yyyy") & " as on " & mWorkingDate.ToString("dd/MM/yyyy") & _
                                                    ", Taken As On " & mWorkingDate.ToString("dd/MM/yyyy")
                        Catch ex As Exception
                        End Try
                    End With
                    blndata = True
                Else
                    Return Nothing
                End If
            End If

            Return (objListOut.m_Report)
        Catch Excp As Exception
            ' Any exception from building, querying or binding is wrapped with the method and
            ' module names and then rethrown to the caller.
            Throw basGen.LANVOVEXError(Excp, "GetDDIssueQry", g_modName, True)
        End Try
    End Function
End Class
