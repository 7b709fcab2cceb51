' Builds three head-office listings as Crystal Reports documents: users grouped by branch, the
' holiday code master, and the holiday calendar grouped by branch. Each function follows the same
' path. It composes an optional SQL filter from the caller's selection and fetches rows through
' dControlPara.GetParaList. It then renders the rows as fixed-width text lines, handed to
' StringToRs with a two-column table (RecordNo, RecordDetail). Finally it loads report 10022
' through clsCallReport, binds that table as the report's first data source and fills the header
' and footer text objects. The ByRef BlnData flag tells the caller whether a report was produced;
' when it is False the function returns Nothing.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.BaseClasses.Data

Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Lists users branch by branch: a branch heading, then two text lines per user. mSelection is
    ''' a comma-separated list placed inside an IN clause on mFldName, so it must already be valid
    ''' SQL; an empty selection lists every user.
    ''' </summary>
    Public Function ShowUser(ByRef BlnData As Boolean, ByVal mSelection As String, ByVal mFldName As String,
                                    ByVal lblHd As String, ByVal BranchCode As Integer, ByVal WorkingDate As Date,
                                    ByVal UserId As String,
                                    ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dataTable As New DataTable
        Dim strQuery As String = ""
        Dim intCnt As Long
        Dim intRecCnt As Integer
        Dim intAddlCnt As Short
        Dim rptFileName As New clsCallReport
        Dim LogOn As String = String.Empty
        Dim objControlPara As dControlPara
        Dim rTable As New DataTable
        Dim Recs As DataRow()
        Dim strRecDtl As String

        Try
            objControlPara = New dControlPara
            ' Oracle and SQL Server build the same IN filter; any other DBType leaves strQuery
            ' empty, so no WHERE clause is added.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                If mSelection <> "" Then
                    strQuery = mFldName + " IN (" + mSelection + ")"
                End If
            ElseIf (DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER) Then
                If mSelection <> "" Then
                    strQuery = mFldName + " IN (" + mSelection + ")"
                End If
            End If
            strQuery = IIf(strQuery = "", "", " where " + strQuery)

            ' The right outer join keeps users whose branch code has no BranchMaster row, so
            ' BranchName can be null. The left join to the description subquery supplies LevelDesc
            ' from PassingLevel. Ordering by BranchCode is what lets the loop below treat each
            ' branch as one block.
            dataTable = objControlPara.GetParaList("Select A.*,B.Name as BranchName,C.Name as LevelDesc from BranchMaster B right outer join users A on a.branchcode=b.code left outer join (" + GetSubQueryForLangDesc("LevelDesc", "Descr", "Name", "Code") + ") C on A.PassingLevel=C.Code " + strQuery + " Order By A.BranchCode")
            rTable.Columns.Add("RecordNo", GetType(Integer))
            rTable.Columns.Add("RecordDetail", GetType(String))

            With dataTable
                ' A 132-character ruler of "=" frames the two-line column heading; the widths used
                ' below (51, 21, 51) line up with these heading texts.
                StringToRs(rTable, Replace(GetSpace(132), " ", "="))

                intAddlCnt = 2
                strRecDtl = "Name                                               Initial              Designation                                        Multi"
                StringToRs(rTable, strRecDtl)
                strRecDtl = "Inditification       TimeOut(Sec) Create Date Due Date   Enable? Level                                                     Login?"
                StringToRs(rTable, strRecDtl)

                intAddlCnt = 0
                StringToRs(rTable, Replace(GetSpace(132), " ", "="))

                For intCnt = 0 To .Rows.Count - 1
                    ' LogOn holds the last branch code handled, so only the first row of each
                    ' branch emits a block and later rows of that branch jump to NextRec. For
                    ' example, rows with branch codes 1, 1, 2 give a block for branch 1 listing
                    ' both users, a skip, then a block for branch 2.
                    If LogOn = String.Empty Then
                        LogOn = .Rows(intCnt)("BranchCode") & ""
                    ElseIf LogOn = Trim(.Rows(intCnt)("BranchCode") & "") Then
                        GoTo NextRec
                    Else
                        LogOn = .Rows(intCnt)("BranchCode") & ""
                    End If
                    intAddlCnt = 0
                    strRecDtl = "Branch Code : " + GetNumStr(.Rows(intCnt)("BranchCode") & "", 0, 8) + GetSpace(1) + "Name : " & .Rows(intCnt)("BranchName") & ""
                    StringToRs(rTable, strRecDtl)
                    StringToRs(rTable, "")
                    intAddlCnt = 2
                    ' Pulls every user of the current branch from the already fetched table, so
                    ' the block is complete even though only the branch's first row reaches this
                    ' point.
                    Recs = dataTable.Select(" BranchCode = " & LogOn)
                    If Recs.Length > 0 Then
                        For intRecCnt = 0 To Recs.Length - 1
                            ' First user line: Name padded to column 51, AlphaCode padded to 21,
                            ' Designation padded to 51, then Y when MultipleLogin is 1 and N
                            ' otherwise. Val of an empty value is 0, so a null flag prints N.
                            strRecDtl = Recs(intRecCnt)("Name") & GetSpace(51 - FindLen(Recs(intRecCnt)("Name") & "")) & Recs(intRecCnt)("AlphaCode") & GetSpace(21 - FindLen(Recs(intRecCnt)("AlphaCode") & "")) & Recs(intRecCnt)("Designation") & GetSpace(51 - FindLen(Recs(intRecCnt)("Designation") & "")) & IIf(Val(Recs(intRecCnt)("MultipleLogin") & "") = 1, "Y", "N")
                            StringToRs(rTable, strRecDtl)
                            ' Second user line: IdentityNumber padded to 21, LogOutTime through
                            ' GetNumStr, the two dates, then the Enable column. It is the inverse
                            ' of Disabled: Disabled = 1 prints N, anything else prints Y.
                            ' LevelDesc comes last.
                            strRecDtl = Recs(intRecCnt)("IdentityNumber") & "" & GetSpace(21 - FindLen(Recs(intRecCnt)("IdentityNumber") & "")) & GetNumStr(Recs(intRecCnt)("LogOutTime") & "", 0, 10) & GetSpace(2) & GetDate(Recs(intRecCnt)("CreationDate") & "") & GetSpace(2) & GetDate(Recs(intRecCnt)("DueDate") & "") & GetSpace(2) & IIf(Val(Recs(intRecCnt)("Disabled") & "") = 1, "N", "Y") & GetSpace(6) & Recs(intRecCnt)("LevelDesc") & ""
                            StringToRs(rTable, strRecDtl)
                            StringToRs(rTable, "")
                        Next intRecCnt

                        intAddlCnt = 0
                        ' A "-" ruler closes each branch block; it is written only when the Select
                        ' found rows.
                        StringToRs(rTable, Replace(GetSpace(132), " ", "-"))
                    End If
NextRec:
                Next intCnt
            End With

            ' The empty check comes after the rendering loop, so with no rows the ruler and
            ' heading lines are built but discarded. BlnData becomes False, the function returns
            ' Nothing, and the Finally block still runs.
            If dataTable.Rows.Count <= 0 Then
                BlnData = False
                Exit Function
            End If
            ' When the report layout cannot be loaded, BlnData is False and Nothing is returned,
            ' the same as with no data.
            If rptFileName.GetReport(10022, RptFileTypeEnum.Normal, True) = True Then
                rptFileName.m_Report.Database.Tables(0).SetDataSource(rTable)
                ' Failures while setting header and footer text, such as a named object missing
                ' from the layout, are swallowed so the report is still returned with its data
                ' bound.
                Try
                    CType(rptFileName.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " As On Date " & WorkingDate
                    ' Text1 combines the BranchCode argument with the global bank name, state and
                    ' city, not any branch from the data.
                    CType(rptFileName.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = BranchCode & ", " & gBankName & ", " & gBranchState & ", " & gBranchCity
                    CType(rptFileName.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date " & Now.Date
                    CType(rptFileName.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = UserId & "/" & TerminalId
                Catch ex As Exception

                End Try
                BlnData = True
            Else
                BlnData = False
                Exit Function
            End If
            ShowUser = rptFileName.m_Report
            Exit Function
        Catch ex As Exception
            ' Any other failure is rethrown as the exception that LANVOVEXError returns, tagged
            ' with the function name.
            Throw LANVOVEXError(ex, "ShowUser", "ShowUser", True)
        Finally
            ' The Finally runs on every exit, including the early Exit Function paths. It empties
            ' and disposes both tables and drops the helper references.
            If Not dataTable Is Nothing Then
                dataTable.Clear()
                dataTable.Dispose()
                dataTable = Nothing
            End If
            If Not rTable Is Nothing Then
                rTable.Clear()
                rTable.Dispose()
                rTable = Nothing
            End If
            If Not objControlPara Is Nothing Then
                objControlPara = Nothing
            End If
            If Not rptFileName Is Nothing Then
                rptFileName = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Lists holiday codes with their descriptions, 60 characters wide, with no branch grouping.
    ''' mSelection and mFldName form the same IN filter as in ShowUser, but here it is applied
    ''' whatever DBType is.
    ''' </summary>
    Public Function ShowHolidayMst(ByRef BlnData As Boolean, ByVal mSelection As String, ByVal mFldName As String,
                                    ByVal lblHd As String, ByVal BranchCode As Integer, ByVal WorkingDate As Date, ByVal UserId As String,
                                    ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dataTable As New DataTable
        Dim strQuery As String
        Dim intCnt As Long
        Dim intAddlCnt As Short
        Dim rptFileName As New clsCallReport
        Dim strCode As String = ""
        Dim objControlPara As dControlPara
        Dim rTable As New DataTable
        Dim strRecDtl As String

        Try
            objControlPara = New dControlPara
            If mSelection <> "" Then
                strCode = " WHERE " & mFldName & " IN (" & mSelection & ")"
            End If

            ' The base SELECT comes from dbHelper.GetSelectQuery for the Holiday table. strCode
            ' carries its own WHERE keyword, so an empty selection leaves the query unfiltered.
            dataTable = objControlPara.GetParaList(dbHelper.GetSelectQuery("Holiday") & "  " & strCode & " Order By Code")
            rTable.Columns.Add("RecordNo", GetType(Integer))
            rTable.Columns.Add("RecordDetail", GetType(String))
            With dataTable
                intAddlCnt = 0
                StringToRs(rTable, Replace(GetSpace(60), " ", "="))
                strRecDtl = " Code       Description"
                StringToRs(rTable, strRecDtl)

                StringToRs(rTable, Replace(GetSpace(60), " ", "="))

                For intCnt = 0 To .Rows.Count - 1
                    ' Each code goes through GetNumStr with 0 and 7, followed by ten spaces and
                    ' then the description. This puts the description under the "Description"
                    ' heading.
                    strRecDtl = GetNumStr(.Rows(intCnt)("code") & "", 0, 7) + GetSpace(10) & .Rows(intCnt)("Description") & ""
                    StringToRs(rTable, strRecDtl)
                Next intCnt
            End With

            ' With no holiday rows, BlnData is False and Nothing is returned, as in ShowUser.
            If dataTable.Rows.Count <= 0 Then
                BlnData = False
                Exit Function
            End If
            If rptFileName.GetReport(10022, RptFileTypeEnum.Normal, True) = True Then
                rptFileName.m_Report.Database.Tables(0).SetDataSource(rTable)
                Try
                    CType(rptFileName.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " As On Date " & WorkingDate
                    CType(rptFileName.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = BranchCode & ", " & gBankName & ", " & gBranchState & ", " & gBranchCity
                    CType(rptFileName.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date " & Now.Date
                    CType(rptFileName.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = UserId & "/" & TerminalId
                Catch ex As Exception

                End Try
                BlnData = True
            Else
                BlnData = False
                Exit Function
            End If
            ShowHolidayMst = rptFileName.m_Report

        Catch ex As Exception
            ' Unlike ShowUser, the error is tagged with the module name g_modName rather than the
            ' function name.
            Throw LANVOVEXError(ex, "ShowHolidayMst", g_modName, True)
        Finally
            If Not dataTable Is Nothing Then
                dataTable.Clear()
                dataTable.Dispose()
                dataTable = Nothing
            End If
            If Not rTable Is Nothing Then
                rTable.Clear()
                rTable.Dispose()
                rTable = Nothing
            End If
            If Not objControlPara Is Nothing Then
                objControlPara = Nothing
            End If
            If Not rptFileName Is Nothing Then
                rptFileName = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Lists calendar holidays per branch with their descriptions and dates. fromDate and todate
    ''' are Object, and with Option Strict Off they are compared late-bound against Date.MinValue.
    ''' </summary>
    Public Function ShowHolidaySetup(ByRef BlnData As Boolean, ByVal mSelection As String, ByVal mFldName As String,
                ByVal lblHd As String, ByVal BranchCode As Integer, ByVal WorkingDate As Date, ByVal UserId As String,
                ByVal TerminalId As Integer, Optional ByVal fromDate As Object = Nothing, Optional ByVal todate As Object = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dataTable As New DataTable
        Dim strQuery As String = ""
        Dim intCnt As Long
        Dim intRecCnt As Integer
        Dim intAddlCnt As Short
        Dim rptFileName As New clsCallReport
        Dim LogOn As String = String.Empty

        Dim objControlPara As dControlPara
        Dim rTable As New DataTable
        Dim Recs As DataRow()

        Dim strRecDtl As String

        Try
            objControlPara = New dControlPara
            ' The base query already has a WHERE, so every extra condition here starts with AND.
            ' On Oracle the selection filter and the date range are independent; the range is
            ' added only when both dates are later than Date.MinValue.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                If mSelection <> "" Then
                    strQuery = " AND " + mFldName + " IN (" + mSelection + ")"
                End If
                If fromDate > Date.MinValue AndAlso todate > Date.MinValue Then
                    strQuery = strQuery + " and a.holidaydate between '" + GetDateStringForSQL(fromDate, False) + "' and '" + GetDateStringForSQL(todate, False) + "'"
                End If
            ElseIf (DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER) Then
                If mSelection <> "" Then
                    strQuery = " and  " + mFldName + " IN (" + mSelection + ")"
                    ' On SQL Server with a selection, the date range follows the same both-dates
                    ' rule as Oracle.
                    If fromDate > Date.MinValue AndAlso todate > Date.MinValue Then
                        strQuery = strQuery + " and a.holidaydate between '" + GetDateStringForSQL(fromDate, False) + "' and '" + GetDateStringForSQL(todate, False) + "'"
                    End If
                Else
                    ' On SQL Server without a selection, the date range is always appended,
                    ' without checking the two dates. Both dates are formatted by
                    ' GetDateStringForSQL and wrapped in quotes.
                    strQuery = strQuery + " and a.holidaydate between '" + GetDateStringForSQL(fromDate, False) + "' and '" + GetDateStringForSQL(todate, False) + "'"
                End If
            End If
            ' GetIsNullForSQL supplies the database's null-replacement function. A null
            ' HolidayCode therefore counts as 0 and is kept, while code 999 is excluded. The join
            ' to Holiday supplies Description, and ordering by BranchCode groups the rows for the
            ' loop.
            dataTable = objControlPara.GetParaList("select A.*,B.Name as BranchName,C.Description from BranchMaster B right outer join calender A on a.branchcode=b.code left outer join Holiday C on  A.HolidayCode=C.Code where " + GetIsNullForSQL() & "(a.HolidayCode,0) <> 999 " + strQuery + " Order By A.BranchCode")
            rTable.Columns.Add("RecordNo", GetType(Integer))
            rTable.Columns.Add("RecordDetail", GetType(String))
            With dataTable
                intAddlCnt = 0
                StringToRs(rTable, Replace(GetSpace(80), " ", "="))
                intAddlCnt = 2
                strRecDtl = "Holiday" & GetSpace(44) & "Date"
                StringToRs(rTable, strRecDtl)
                intAddlCnt = 0
                StringToRs(rTable, Replace(GetSpace(80), " ", "="))

                ' Grouping works as in ShowUser: LogOn tracks the last branch code, and repeat
                ' rows of a branch jump to NextRec.
                For intCnt = 0 To .Rows.Count - 1
                    If LogOn = String.Empty Then
                        LogOn = .Rows(intCnt)("BranchCode") & ""
                    ElseIf LogOn = Trim(.Rows(intCnt)("BranchCode") & "") Then
                        GoTo NextRec
                    Else
                        LogOn = .Rows(intCnt)("BranchCode") & ""
                    End If
                    intAddlCnt = 0
                    strRecDtl = "Branch Code : " + GetNumStr(.Rows(intCnt)("BranchCode") & "", 0, 8) + GetSpace(1) + "Name : " & .Rows(intCnt)("BranchName") & ""

                    StringToRs(rTable, strRecDtl)
                    StringToRs(rTable, "")
                    intAddlCnt = 2
                    Recs = dataTable.Select(" BranchCode = " & LogOn)
                    If Recs.Length > 0 Then
                        For intRecCnt = 0 To Recs.Length - 1
                            ' Each holiday line pads Description to column 51 so the date falls
                            ' under the "Date" heading, which sits 44 spaces after "Holiday".
                            strRecDtl = Recs(intRecCnt)("Description") & GetSpace(51 - FindLen(Recs(intRecCnt)("Description") & "")) & GetDate(Recs(intRecCnt)("HolidayDate") & "")
                            StringToRs(rTable, strRecDtl)
                        Next intRecCnt
                    End If
                    ' Here the closing "-" ruler is written for every branch block, even when the
                    ' Select returned no rows.
                    intAddlCnt = 0
                    StringToRs(rTable, Replace(GetSpace(80), " ", "-"))
NextRec:
                Next intCnt
            End With

            ' The empty-data and missing-layout paths set BlnData to False and return Nothing, as
            ' in the other two listings.
            If dataTable.Rows.Count <= 0 Then
                BlnData = False
                Exit Function
            End If
            If rptFileName.GetReport(10022, RptFileTypeEnum.Normal, True) = True Then
                rptFileName.m_Report.Database.Tables(0).SetDataSource(rTable)
                Try
                    CType(rptFileName.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " As On Date " & WorkingDate
                    CType(rptFileName.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = BranchCode & ", " & gBankName & ", " & gBranchState & ", " & gBranchCity
                    CType(rptFileName.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date " & Now.Date
                    CType(rptFileName.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = UserId & "/" & TerminalId
                Catch ex As Exception

                End Try
                BlnData = True
            Else
                BlnData = False
                Exit Function
            End If
            ShowHolidaySetup = rptFileName.m_Report
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowHolidaySetup", g_modName, True)
        Finally
            If Not dataTable Is Nothing Then
                dataTable.Clear()
                dataTable.Dispose()
                dataTable = Nothing
            End If
            If Not rTable Is Nothing Then
                rTable.Clear()
                rTable.Dispose()
                rTable = Nothing
            End If
            If Not objControlPara Is Nothing Then
                objControlPara = Nothing
            End If
            If Not rptFileName Is Nothing Then
                rptFileName = Nothing
            End If
            ' The Select result array is also released in this function's Finally, alongside the
            ' tables and helpers.
            If Not Recs Is Nothing Then
                Recs = Nothing
            End If
        End Try
    End Function
End Class
