' Builds plain-text master listings for head-office reports: one for states, and one for regions
' grouped under their zones. Each Show method reads master rows through dControlPara.GetParaList
' and turns each row into a fixed-layout text line, which StringToRs writes into a two-column
' table (RecordNo, RecordDetail). That table is then bound to Crystal report 10022, loaded through
' clsCallReport, and the header and footer text objects are filled with the title,
' bank/branch/city, system date and user/terminal. A False blndata with a Nothing return tells the
' caller no report was produced; other errors are wrapped by LANVOVEXError and rethrown.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Imports VstlCKBarcode128
Imports Solroza.Banking.Functions
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class ClsReportHO
    Inherits clsCommon


#Region " Start - States for General Purpose "

    ''' <summary>
    ''' Returns the state listing, or Nothing with blndata False when no state matches or report
    ''' 10022 cannot be loaded. mSelection is placed verbatim inside an IN list on column mfldname,
    ''' so it must already be SQL list text: mfldname "Code" with mSelection "1,5" gives WHERE Code
    ''' IN (1,5), and an empty mSelection lists every state.
    ''' </summary>
    Public Function ShowState(ByRef blndata As Boolean, ByVal mStTableName As String, ByVal mSelection As String, ByVal mfldname As String, ByVal lblHd As String, ByVal workingdate As Date, ByVal pblBankName As String, _
                                     ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String, ByVal pblTerminalID As Integer) As ReportDocument
        Dim cntr As Integer

        Dim objRpt As clsCallReport
        Dim dtSearchList As DataTable
        Dim objPara As dControlPara
        Dim dt As DataTable

        Dim mStQueryString As String
        Dim mStKey As String

        mStQueryString = ""

        objPara = New dControlPara
        dt = New DataTable
        objRpt = New clsCallReport

        Try

            ' Both Show methods bind this same two-column shape to layout 10022; every StringToRs
            ' call below passes one text line to it.
            dt.Columns.Add("RecordNo", GetType(System.Int32))
            dt.Columns.Add("RecordDetail", GetType(System.String))

            If mSelection <> "" Then
                mStQueryString = " WHERE " & mfldname & " IN (" & mSelection & ")"
            End If

            ' GetSelectQuery supplies the base SELECT for States; the optional WHERE is appended
            ' before ordering by Code so the listing runs in code order.
            dtSearchList = objPara.GetParaList(dbHelper.GetSelectQuery("States") & "  " & mStQueryString & " Order By Code")

            If Not IsNothing(dtSearchList) AndAlso dtSearchList.Rows.Count > 0 Then

                cntr = 0
                ' Replacing each space from GetSpace(60) with '=' draws the rule line that frames
                ' the column heading above and below.
                StringToRs(dt, Replace(GetSpace(60), " ", "="))

                mStKey = " Code       Name"

                StringToRs(dt, mStKey)

                StringToRs(dt, Replace(GetSpace(60), " ", "="))

                For Each dataRow As DataRow In dtSearchList.Rows
                    If Not IsDBNull(dataRow("code")) Then
                        ' A detail line is the code passed through GetNumStr(…, 0, 4), then ten
                        ' spaces, then the name, so names line up under the heading's Name column.
                        mStKey = GetNumStr(CType(dataRow("code") & "", String), 0, 4) & GetSpace(10) & dataRow("Name") & ""

                    End If
                    StringToRs(dt, mStKey)

                Next

            End If

            ' dt stays empty only when the query returned nothing, which leads to the no-data
            ' branch below.
            If dt.Rows.Count > 0 Then
                If objRpt.GetReport(10022, RptFileTypeEnum.Crystal, True) Then
                    objRpt.m_Report.Database.Tables(0).SetDataSource(dt)

                    ' Heading texts are cosmetic; if a named text object is missing from the
                    ' layout, the exception is swallowed and the report is still returned with its
                    ' data bound.
                    Try
                        CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("ReportTitle"), TextObject).Text = lblHd & " As On Date " & workingdate

                        CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("Text1"), TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName

                        CType(objRpt.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtDate"), TextObject).Text = "System Date " & Now.Date

                        CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID

                    Catch ex As Exception

                    End Try

                Else
                    blndata = False
                    Return Nothing
                End If

                blndata = True
                ShowState = objRpt.m_Report

            Else
                blndata = False
                Return Nothing

            End If

            objPara = Nothing

        Catch ex As Exception
            ' Any failure, from the query or the report engine, is wrapped with the method name
            ' and module name before being rethrown; the Finally block still runs.
            Throw LANVOVEXError(ex, "ShowState", g_modName, True)
        Finally
            ' Cleanup runs on every exit, including the early Return Nothing branches.
            If Not dtSearchList Is Nothing Then
                dtSearchList.Clear()
                dtSearchList.Dispose()
                dtSearchList = Nothing
            End If

            If Not objPara Is Nothing Then
                objPara = Nothing
            End If

            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If

            If Not objRpt Is Nothing Then
                objRpt = Nothing
            End If
        End Try

    End Function

#End Region

#Region "Start - Region Master"

    ''' <summary>
    ''' Returns a zone-grouped region listing, or Nothing with blndata False when nothing matches or
    ''' layout 10022 will not load. The left join keeps regions whose zone has no Zones row.
    ''' mSelection forms the WHERE condition on mfldname, such as "A.Code" with "3,4".
    ''' </summary>
    Public Function ShowRegion(ByRef blndata As Boolean, ByVal mStTableName As String, ByVal mSelection As String, ByVal mfldname As String, ByVal lblHd As String, ByVal workingdate As Date, ByVal pblBankName As String, _
                                     ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String, ByVal pblTerminalID As Integer) As ReportDocument
        Dim cntr As Integer
        Dim objRpt As New clsCallReport

        Dim objPara As New dControlPara
        Dim dtSearchList As DataTable

        Dim dr() As DataRow
        Dim mStKey As String
        Dim mStSelect As String
        Dim cntRow As Integer
        Dim mzone As String

        Dim dt As New DataTable

        Try

            dt.Columns.Add("RecordNo", GetType(System.Int32))
            dt.Columns.Add("RecordDetail", GetType(System.String))

            If mSelection <> "" Then
                mStSelect = mfldname & " IN (" & mSelection & ")"
            End If

            ' Ordering by zone, then code, keeps each zone's regions adjacent and in code order.
            dtSearchList = objPara.GetParaList("select A.*,B.Name from regions A left outer join Zones B  on a.zone=b.code where " & mStSelect & " Order By A.Zone,A.Code")
            If Not IsNothing(dtSearchList) AndAlso dtSearchList.Rows.Count > 0 Then

                With dtSearchList
                    cntr = 0
                    StringToRs(dt, Replace(GetSpace(60), " ", "="))

                    cntr = 2
                    mStKey = " Code       Name"
                    StringToRs(dt, mStKey)

                    cntr = 0

                    StringToRs(dt, Replace(GetSpace(60), " ", "="))

                    For Each dataRow As DataRow In dtSearchList.Rows
                        cntr = 0
                        mzone = CType(dataRow("Zone") & "", String)

                        ' Each source row starts a block with a "Zone : name (zone)" line followed
                        ' by a blank line.
                        mStKey = "Zone : " & dataRow("Name") & " (" & dataRow("Zone") & ")"

                        StringToRs(dt, mStKey)
                        StringToRs(dt, "")

                        cntr = 2
                        If mzone = "" Then
                            mzone = CType(dataRow("Zone"), String)
                        Else
                            ' mzone is compared with this row's zone value; on a match, control
                            ' jumps to NextRecord and no region lines are written for this row.
                            If CType(mzone, Object) = dataRow("Zone") Then
                                GoTo NextRecord
                            Else
                                mzone = CType(dataRow("Zone"), String)
                            End If
                        End If

                        ' mzone is not quoted in the filter, so the zone is compared as a number:
                        ' zone 2 gives "Zone = 2" and returns every region in that zone.
                        dr = dtSearchList.Select("Zone = " & mzone)

                        For cntRow = 0 To dr.Length - 1
                            If Not IsDBNull(dr(cntRow)("code")) Then
                                ' Region lines use the same layout as state lines: the code
                                ' through GetNumStr(…, 0, 4), ten spaces, then the name.
                                mStKey = GetNumStr(CType(dr(cntRow)("code") & "", String), 0, 4) & GetSpace(10) & dr(cntRow)("Name") & ""

                                StringToRs(dt, mStKey)
                            End If
                        Next
' Every block ends here with a 60-character dashed rule, whether or not region lines were written.
NextRecord:
                        cntr = 0

                        StringToRs(dt, Replace(GetSpace(60), " ", "-"))


                    Next
                End With
            End If
            ' An empty dt means the query found no regions, which takes the no-data branch.
            If dt.Rows.Count > 0 Then
                If objRpt.GetReport(10022, RptFileTypeEnum.Crystal, True) Then
                    objRpt.m_Report.Database.Tables(0).SetDataSource(dt)

                    ' As in ShowState, a missing heading object is ignored so the data-bound
                    ' report is still returned.
                    Try
                        CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("ReportTitle"), TextObject).Text = lblHd & " As On Date " & workingdate

                        CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("Text1"), TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName

                        CType(objRpt.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtDate"), TextObject).Text = "System Date " & Now.Date

                        CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID

                    Catch ex As Exception

                    End Try

                Else
                    blndata = False
                    Return Nothing
                End If

                blndata = True
                ShowRegion = objRpt.m_Report

            Else
                blndata = False
                Return Nothing

            End If

            objPara = Nothing

        Catch ex As Exception
            ' Errors are tagged with "ShowRegion" and the module name, then rethrown after the
            ' Finally cleanup.
            Throw LANVOVEXError(ex, "ShowRegion", g_modName, True)
        Finally

            If Not dtSearchList Is Nothing Then
                dtSearchList.Clear()
                dtSearchList.Dispose()
                dtSearchList = Nothing
            End If

            If Not objPara Is Nothing Then
                objPara = Nothing
            End If

            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If

            ' dr holds only the last Select result; clearing it releases those row references
            ' along with the tables above.
            If Not dr Is Nothing Then
                dr = Nothing
            End If

            If Not objRpt Is Nothing Then
                objRpt = Nothing
            End If

        End Try

    End Function

#End Region
End Class
