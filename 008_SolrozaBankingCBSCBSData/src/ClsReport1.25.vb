' Builds Crystal Reports documents that list IBIT records from the database, filtered by ranges of
' year, number, branch, amount and date. getibitregister checks the ranges first. For type 3 it
' builds an outstanding-register query with its own header. For any other type it builds a joined
' query whose filter and title depend on the type and status. getIBITOSRegister follows the same
' flow for an as-on-date outstanding register: log the SQL, fill a DataTable, load report 111
' through clsCallReport, bind the table, then set the header, title and operator/terminal text
' objects. blnData tells the caller whether rows were found, and Nothing is returned when no
' document is produced.
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System
Imports System.Data
Imports System.Math
Imports System.Transactions
Imports System.Windows.Forms
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReport1
    Inherits clsCommon

   'IBIT REGISTER #___

    Function getibitregister(ByRef blnData As Boolean, _
        ByVal mbranchcode As Integer, _
        ByVal mIbitType As Short, _
        ByVal mibitacno As Short, _
        ByVal mibitacnotxt As String, _
        ByVal mstyear As Double, _
        ByVal menyear As Double, _
        ByVal mstno As Double, _
        ByVal menno As Double, _
        ByVal mstbranch As Double, _
        ByVal menbranch As Double, _
        ByVal mstamt As Decimal, _
        ByVal menamt As Decimal, _
        ByVal mworkingdate As Date, _
         ByVal userid As Integer, _
        ByVal terminalid As Integer, _
        Optional ByVal mosregdate As Object = Nothing, _
        Optional ByVal mstdate As Date = Nothing, _
        Optional ByVal mendate As Date = Nothing, _
        Optional ByVal mstresponddate As Date = Nothing, _
        Optional ByVal menresponddate As Date = Nothing, _
        Optional ByVal mstatus As Short = 0 _
        ) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsCallRpt As New clsCallReport
        Dim mosdate As Date
        Dim rsrec As New DataTable
        Dim sqlBranchCode As String
        Dim strdata As String
        Dim strrepsubtitle As String
        Dim strsql As String = ""
        Dim mscheme As String = ""


        sqlBranchCode = ""
        strrepsubtitle = ""

        Try
            ' A reversed year, number or amount range returns Nothing at once without touching
            ' blnData, so the caller keeps whatever value it passed in. The branch range is not
            ' checked here.
            If mstyear > menyear Then
                getibitregister = Nothing
                Exit Function
            End If
            If mstno > menno Then
                getibitregister = Nothing
                Exit Function
            End If
            If mstamt > menamt Then
                getibitregister = Nothing
                Exit Function
            End If
            mosdate = CDate(mosregdate)

            ' Type 3 is the outstanding register. A record issued between mstdate and mendate
            ' counts as outstanding if it has no respond date and status 1 or 2, or if it has
            ' status 3 and was responded after mendate. For example, with mendate 31/03, a
            ' status-3 record responded on 05/04 is still listed.
            If mIbitType = 3 Then
                If mbranchcode <> HOBRANCHCODE Then
                    sqlBranchCode = " and a.branchcode = " & mbranchcode
                End If
                If IsNothing(mibitacno) Then mibitacno = 1
                If mibitacno <> 1 Then
                    strdata = " "
                End If
                sqlBranchCode = sqlBranchCode & " And a.ibitdate between '" & GetDateStringForSQL(mstdate, False) & "' and '" & GetDateStringForSQL(mendate, False) & "' and ((a.responddate is null and a.status in (" & 2 & "," & 1 & ")) or (" & GetIsNullForSQL() & "(a.status,0)  = 3 and a.responddate > '" & GetDateStringForSQL(mendate, False) & "' ) )  "
                ' Rows flagged as split entries (isEntrySplit = 1) are left out. Null is treated
                ' like 0.
                sqlBranchCode = sqlBranchCode & " And (a.isEntrySplit is null or a.isEntrySplit=0) "
                strsql = " select a.ibitno as ibitnumber, a.year, a.ibitdate, a.amount, a.dailyauto as vouchernumber, a.trndate, a.scrollnumber, a.schtype, a.schnumber, a.issueoperator, a.issuesupervisor, a.branchcode, b.name, a.ibitcode,id.description,a.issueremark1,a.respondremark1,a.favouring, op.alphacode as iopr, sp.alphacode as ispr,Ac.CurrencyCode,"

                ' DueSince is the age in days from the IBIT date to the working date, written per
                ' database dialect. With a working date of 10 Jan and an IBIT date of 1 Jan, both
                ' forms yield 9.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    strsql = strsql & " to_date('" & GetDateStringForSQL(mworkingdate, False) & "','dd-Mon-yyyy') - IBITDate DueSince "
                Else
                    strsql = strsql & " DateDiff(day,IBITDate,'" & GetDateStringForSQL(mworkingdate, False) & "') DueSince "
                End If
                ' The comma joins are inner joins, so a record whose issue operator, issue
                ' supervisor, details code or account has no match is dropped. Only authorised
                ' records are kept. The branch range is compared as quoted text, and rows are
                ' sorted by branch, then number, then year.
                strsql = strsql & " from ibit a, branchmaster b, ibitdetails id, users op, users sp ,Accounts Ac where id.acno = ac.acno  and a.refbranch = b.code and a.ibitcode = id.code and a.issuesupervisor = sp.code and a.issueoperator =  op.code  and a.ibitcode = " & mibitacno & " and a.year between " & mstyear & " and " & menyear & " and a.ibitno between " & mstno & " and " & menno & " and a.branchcode between '" & mstbranch & "' and '" & menbranch & "' and a.amount between " & mstamt & " and " & menamt & " and a.authorised=1 " & sqlBranchCode & " Order by a.branchcode, a.ibitno, a.year "
                strrepsubtitle = "IBIT O/s Register For The Account " & mibitacnotxt
                strrepsubtitle = strrepsubtitle & " And For The Branch Between " & mstbranch & " And " & menbranch
                strrepsubtitle = strrepsubtitle & " And Date Between " & mstdate.ToString("dd/MM/yyyy") & " And " & mendate.ToString("dd/MM/yyyy")
                strrepsubtitle = strrepsubtitle & " As On " & mworkingdate.ToString("dd/MM/yyyy")

                ' The query is logged before it runs, so the exact SQL of each report can be
                ' traced.
                AddToLog("GetIBITOSRegister", strsql)
                rsrec = OpenDataTable(strsql, "", True)
                ' An empty result sets blnData to False and returns Nothing, which lets the caller
                ' tell "no data" apart from a produced report.
                If rsrec.Rows.Count = 0 Then
                    blnData = False
                    getibitregister = Nothing
                    Exit Function
                End If
                ' Report layout 111 is loaded for every path in this code. If it cannot be loaded,
                ' Nothing is returned and blnData is left unchanged.
                If clsCallRpt.GetReport(111, RptFileTypeEnum.CrystalReports, True) Then
                    With clsCallRpt.m_Report
                        .Database.Tables(0).SetDataSource(rsrec)
                        ' The header text joins bank name, branch name, city and state, with a
                        ' period before the state.
                        CType(.ReportDefinition.ReportObjects.Item("txtbrname"), TextObject).Text = gBankName & gBranchName & gBranchCity & "." & gBranchState
                        CType(.ReportDefinition.ReportObjects.Item("txtreptitle"), TextObject).Text = strrepsubtitle
                        CType(.ReportDefinition.ReportObjects.Item("txtopr"), TextObject).Text = userid & " / " & terminalid

                    End With
                Else
                    getibitregister = Nothing
                    Exit Function
                End If
                blnData = True
                getibitregister = clsCallRpt.m_Report
                Exit Function
            End If

            ' The register for the other types uses explicit joins. The user lookups are left
            ' outer joins, so records not yet responded (no respond operator or supervisor) still
            ' appear. This path filters on transaction date and reference branch, unlike type 3,
            ' which filters on IBIT date and branch code.
            strsql = " SELECT a.IBITNo AS ibitnumber, a.Year, a.IBITdate, a.Amount, a.DailyAuto AS vouchernumber, a.TrnDate, a.ScrollNumber, a.SchType, a.SchNumber,  a.IssueOperator, a.IssueSupervisor, a.RespondOperator, a.RespondSupervisor, a.BranchCode, b.Name, a.IBITCode, id.Description, a.IssueRemark1,  a.RespondRemark1, a.Favouring, op.AlphaCode AS iopr, sp.AlphaCode AS ispr, resop.AlphaCode AS ropr, ressp.AlphaCode AS rspr , a.responddate" & _
                  " FROM         IBIT a INNER JOIN " & _
                  " BranchMaster  b ON a.RefBranch = b.Code INNER JOIN " & _
                  " IBITDetails  id ON a.IBITCode = id.Code LEFT OUTER JOIN " & _
                  " Users  ressp ON a.RespondSupervisor = ressp.Code LEFT OUTER JOIN " & _
                  " Users  sp ON a.IssueSupervisor = sp.Code LEFT OUTER JOIN " & _
                  " Users  resop ON a.RespondOperator = resop.Code LEFT OUTER JOIN " & _
                  " Users  op ON a.IssueOperator = op.Code " & _
                  " where  a.ibitcode = " & mibitacno & " and a.year between " & mstyear & " and " & menyear & " and a.ibitno between " & mstno & " and " & menno & " " & _
                         " and a.trndate between '" & GetDateStringForSQL(mstdate, False) & "' and '" & GetDateStringForSQL(mendate, False) & "' " & _
                         "  and a.refbranch between " & mstbranch & " and " & menbranch & " and a.amount between " & mstamt & " and " & menamt
            ' Outside the head office branch, only that branch's own records are shown.
            If mbranchcode <> HOBRANCHCODE Then strsql = strsql & " and a.branchcode = " & mbranchcode
            ' This default title stays whenever neither the type nor the status below supplies its
            ' own, for example type 1 with status 4.
            mscheme = "ibit register as on " & mworkingdate.ToString("dd/MM/yyyy")
            If mIbitType = 1 Then
                ' Status selects record states: 1 keeps status 1 or 2 (issued), 2 keeps status 3
                ' or 4 (responded) within the respond-date window, 3 keeps status 5 or 6
                ' (cancelled), and 4 keeps all six. Any other value adds no status filter.
                Select Case mstatus
                    Case 1
                        strsql = strsql & " and a.status in (" & 2 & "," & 1 & ")"
                        mscheme = "IBIT Issue Register From " & mstdate.ToString("dd/MM/yyyy") & " To " & mendate.ToString("dd/MM/yyyy") & " As On " & mworkingdate.ToString("dd/MM/yyyy")
                    Case 2 ' Responded
                        strsql = strsql & "and a.responddate between  '" & GetDateStringForSQL(mstresponddate, False) & "' and  '" & GetDateStringForSQL(menresponddate, False) & "' "
                        strsql = strsql & " and a.status in (" & 4 & "," & 3 & ")"
                        mscheme = "IBIT Responded Register From " & mstdate.ToString("dd/MM/yyyy") & " To " & mendate.ToString("dd/MM/yyyy") & " As On " & mworkingdate.ToString("dd/MM/yyyy")
                    Case 3 ' Cancelled
                        strsql = strsql & " and a.status in (" & 5 & "," & 6 & ")"
                        mscheme = "IBIT Cancelled Register From " & mstdate.ToString("dd/MM/yyyy") & " To " & mendate.ToString("dd/MM/yyyy") & " As on " & mworkingdate.ToString("dd/MM/yyyy")
                    Case 4
                        strsql = strsql & " and a.status in(" & 2 & "," & 1 & "," & 4 & "," & 3 & "," & 5 & "," & 6 & ")"
                    Case Else
                        ' no change
                End Select
            ElseIf mIbitType = 2 Then
                ' Type 2 keeps only the entries flagged as split.
                strsql = strsql & " and " & GetIsNullForSQL() & "(a.isEntrySplit,0)=1 "
                mscheme = "IBIT Splitted Register From " & mstdate.ToString("dd/MM/yyyy") & " To " & mendate.ToString("dd/MM/yyyy") & " As On " & mworkingdate.ToString("dd/MM/yyyy")
            ElseIf mIbitType = 4 Then
                ' Type 4 keeps entries that are not themselves flagged as split but carry a
                ' non-zero splitibitnumber, that is, the sub-entries produced by a split.
                strsql = strsql & " and " & GetIsNullForSQL() & "(a.isEntrySplit,0)<>1 and " & GetIsNullForSQL() & "(splitibitnumber,0) <> 0 "
                mscheme = "IBIT Sub Splitted Register From " & mstdate.ToString("dd/MM/yyyy") & " To " & mendate.ToString("dd/MM/yyyy") & " As On " & mworkingdate.ToString("dd/MM/yyyy")
            End If
            ' The log key carries the type, so each register variant can be told apart in the log.
            AddToLog("getibitregister-" & mIbitType, strsql)
            rsrec = OpenDataTable(strsql, "", True)
            If rsrec.Rows.Count = 0 Then
                blnData = False
                getibitregister = Nothing
                Exit Function
            End If
            If clsCallRpt.GetReport(111, RptFileTypeEnum.CrystalReports, True) Then
                With clsCallRpt.m_Report
                    .Database.Tables(0).SetDataSource(rsrec)
                    ' This path uses the shared report header string rather than the bank and
                    ' branch concatenation used for type 3.
                    CType(.ReportDefinition.ReportObjects.Item("txtbrname"), TextObject).Text = gStrRepHeader
                    CType(.ReportDefinition.ReportObjects.Item("txtreptitle"), TextObject).Text = mscheme
                    CType(.ReportDefinition.ReportObjects.Item("txtopr"), TextObject).Text = userid & " / " & terminalid
                End With
            Else
                getibitregister = Nothing
                Exit Function
            End If
            blnData = True
            getibitregister = clsCallRpt.m_Report
        Catch ex As Exception
            ' Any failure in building, querying or binding is rethrown wrapped with the method
            ' name and module name.
            Throw LANVOVEXError(ex, "getibitregister", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds an outstanding register as on mOsRegDate from authorised records with status 6, using
    ''' the same report layout and text objects as getibitregister.
    ''' </summary>
    Private Function getIBITOSRegister(ByRef blnData As Boolean, ByVal mOsRegDate As Date, ByVal mIBITAcNo As Short, ByVal mIBITAcNoTxt As String, ByVal mStYear As Double, ByVal mEnYear As Double, ByVal mStNo As Double, ByVal mEnNo As Double, ByVal mStBranch As Double, ByVal mEnBranch As Double, ByVal mStAmt As Double, ByVal mEnAmt As Double, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As Integer, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsCallRpt As clsCallReport
        Dim rsrec As DataTable
        Dim sqlBranchCode As String = ""
        Dim strrepheader As String
        Dim strrepsubtitle As String
        Dim strsql As String = ""
        strrepsubtitle = ""
        rsrec = New DataTable
        clsCallRpt = New clsCallReport
        Try

            If mBranchCode <> HOBRANCHCODE Then
                sqlBranchCode = " and a.branchcode = " & mBranchCode

            End If
            ' Same account-code handling as in getibitregister. Account 1 is the default when no
            ' value is given.
            If IsNothing(mIBITAcNo) Then mIBITAcNo = 1
            If mIBITAcNo <> 1 Then
                strrepheader = " "
            End If


            ' The date test is wrapped in parentheses so its OR does not escape the AND chain of
            ' the main query. A record is kept if it was issued on or before the register date, or
            ' if it was responded after that date. For example, with a date of 31/03, a record
            ' dated 10/03 passes through the first test.
            sqlBranchCode = sqlBranchCode & " and ((a.ibitdate <='" & GetDateStringForSQL(mOsRegDate, False) & "')"
            sqlBranchCode = sqlBranchCode & " Or ( a.responddate >'" & GetDateStringForSQL(mOsRegDate, False) & "'))"


            strsql = " select a.ibitno as ibitnumber, a.year, a.ibitdate, a.amount, a.dailyauto as vouchernumber, a.trndate, " & _
                    " a.scrollnumber, a.schtype, a.schnumber, a.issueoperator, a.issuesupervisor, a.branchcode, b.name, a.ibitcode," & _
                    "id.description,a.issueremark1,a.respondremark1,a.favouring, " & _
                    " op.alphacode as iopr, sp.alphacode as ispr,Ac.CurrencyCode " & _
                    " from ibit a, branchmaster b, ibitdetails id, users op, users sp ,Accounts Ac where id.acno = ac.acno and a.status = 6 and a.refbranch = b.code and a.ibitcode = id.code" & _
                    " and a.issuesupervisor = sp.code " & _
                    " and a.issueoperator =  op.code " & _
                    " and a.ibitcode = " & mIBITAcNo & _
                    " and a.year between " & mStYear & " and " & mEnYear & _
                    " and a.ibitno between " & mStNo & " and " & mEnNo & _
                    " and a.branchcode between '" & mStBranch & "' and '" & mEnBranch & "'" & _
                    " and a.amount between " & mStAmt & " and " & mEnAmt & " and a.authorised=1 " & sqlBranchCode & " Order by a.branchcode, a.ibitno, a.year "

            strrepsubtitle = "IBIT O/s Register For The Account " & mIBITAcNoTxt
            strrepsubtitle = strrepsubtitle & " And For The Branch Between " & mStBranch & " And " & mEnBranch

            ' Unlike the type 3 title, this subtitle shows only the account, the branch range and
            ' the working date, with no date range.
            strrepsubtitle = strrepsubtitle & " As On " & mWorkingDate.ToString("dd/MM/yyyy")

            AddToLog("GetIBITOSRegister", strsql)
            rsrec = OpenDataTable(strsql, "", True)
            If rsrec.Rows.Count = 0 Then
                blnData = False
                getIBITOSRegister = Nothing
                Exit Function
            End If
            If clsCallRpt.GetReport(111, RptFileTypeEnum.CrystalReports, True) Then
                With clsCallRpt.m_Report
                    .Database.Tables(0).SetDataSource(rsrec)
                    CType(.ReportDefinition.ReportObjects.Item("txtbrname"), TextObject).Text = gBankName & gBranchName & gBranchCity & "." & gBranchState
                    CType(.ReportDefinition.ReportObjects.Item("txtreptitle"), TextObject).Text = strrepsubtitle
                    CType(.ReportDefinition.ReportObjects.Item("txtopr"), TextObject).Text = UserID & " / " & TerminalId
                End With
            Else
                getIBITOSRegister = Nothing
                Exit Function
            End If
            ' Lets the Windows Forms message loop handle pending UI events before the report is
            ' returned.
            Application.DoEvents()
            Application.DoEvents()

            blnData = True
            getIBITOSRegister = clsCallRpt.m_Report
        Catch ex As Exception
            ' Failures are rethrown wrapped with this method's name, in the same way as
            ' getibitregister.
            Throw LANVOVEXError(ex, "getIBITOSRegister", g_modName, True)
        End Try
    End Function

End Class
