' Builds a plain-text listing of city master records and hands it to a Crystal Reports template
' for display. The one method queries Cities together with the names of their state, region and
' service branch, then walks the rows state by state and region by region. Each line of text is
' written through StringToRs into a two-column DataTable, which becomes the report's data source.
' Report text objects are then filled with the heading, bank and user details, and the caller
' learns through a ByRef flag whether any report was produced.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.ControlData.ControlData
Imports Solroza.Banking.clsdynamic

Partial Public Class ClsReportHO
    Inherits clsCommon

#Region "Cities"

    ''' <summary>
    ''' Returns the loaded report and sets blndata True when at least one line was written and the
    ''' template loaded. Otherwise it sets blndata False and returns Nothing. mSelection is a
    ''' comma-separated list that is pasted into an IN clause on the column named by mfldname.
    ''' </summary>
    Public Function ShowCity(ByRef blndata As Boolean, ByVal mStTableName As String, ByVal mSelection As String, ByVal mfldname As String, ByVal lblHd As String, ByVal workingdate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String, ByVal pblTerminalID As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rs As DataTable
        Dim objReports As clsCallReport
        Dim mCtrlPara As New dControlPara
        Dim rs1 As DataTable
        Dim StatePrvStr As String
        Dim RegionPrvStr As String
        Dim mWhr As String
        Dim i As Integer, j As Integer
        Dim strOut As String
        Dim drArray() As DataRow
        Dim drArray1() As DataRow
        Dim lCount As Integer

        rs = New DataTable
        objReports = New clsCallReport

        Try

            ' These two columns form the row shape that StringToRs fills and that the report's
            ' first table is bound to further down; StringToRs is the only code here that adds
            ' rows to rs.
            rs.Columns.Add("RecordNo", GetType(Integer))
            rs.Columns.Add("RecordDetail", GetType(String))

            If mSelection <> "" Then mWhr = " AND A." & mfldname & " IN (" & mSelection & ")"

            ' When a selection is given, this assignment replaces the one above, so mWhr ends up
            ' as a WHERE clause. For example, mfldname "Code" and mSelection "1,2" give "where
            ' A.Code IN (1,2)". An empty selection leaves mWhr Nothing, which concatenates as
            ' empty text, so every city is read.
            If mSelection <> "" Then mWhr = "where  A." & mfldname & " IN (" & mSelection & ")"

            ' The ORDER BY on state, then region, then code lets the loop below spot a new state
            ' by comparing each row only with the previous state value.
            rs1 = mCtrlPara.GetParaList("SELECT  A.*,B.Name as StateName,C.Name as RegionName,D.Name as BranchName  FROM Cities A LEFT OUTER JOIN BranchMaster D ON A.NodalBranchCode = D.Code LEFT OUTER JOIN Regions C ON A.Region = C.Code LEFT OUTER JOIN States B ON A.State = B.Code " & mWhr & " Order By A.state,A.region,A.code")

            If IsNothing(rs1) = False AndAlso rs1.Rows.Count > 0 Then

                lCount = 0

                For Each dr As DataRow In rs1.Rows

                    ' StatePrvStr starts as Nothing, and VB treats Nothing as equal to "", so the
                    ' first row always takes this branch. With states 1, 1, 2 the first row prints
                    ' state 1, the second is skipped, and the third prints state 2.
                    If StatePrvStr = "" Then

                        StatePrvStr = dr("state") & ""

                    Else

                        If StatePrvStr = dr("state") Then

                            GoTo Next_Record

                        Else

                            StatePrvStr = dr("state") & ""

                        End If

                    End If

                    lCount = 0
                    strOut = "State Code : " & GetNumStr(dr("state") & "", 0, 4) & GetSpace(1) & "Name : " & dr("StateName") & ""

                    Call StringToRs(rs, strOut)

                    Call StringToRs(rs, "")

                    ' DataTable.Select runs in memory on rs1, and it returns every row of the
                    ' current state in the table's existing order.
                    drArray = rs1.Select("State= " & StatePrvStr)

                    For i = 0 To drArray.Length - 1

                        lCount = 2

                        ' Rows whose region matches the region printed last are skipped, so each
                        ' region header appears once for each run of equal regions. The label it
                        ' jumps to sits at the end of this loop.
                        If RegionPrvStr IsNot Nothing AndAlso RegionPrvStr = drArray(i)("Region") & "" Then

                            GoTo Next_Record_1

                        End If

                        ' A DBNull region becomes "" through the & "" concatenation. That empty
                        ' key is then used to choose the IS NULL filter below.
                        RegionPrvStr = drArray(i)("Region") & ""

                        strOut = ""

                        If Not IsDBNull(drArray(i)("Region")) Then

                            strOut = "Region Code : " & GetNumStr(drArray(i)("Region") & "", 0, 4) & GetSpace(5)

                        End If

                        If Not IsDBNull(drArray(i)("RegionName")) Then

                            strOut = strOut & "Name : " & drArray(i)("RegionName") & ""

                        End If

                        Call StringToRs(rs, strOut)

                        ' An empty key cannot be written as "Region = ", so rows without a region
                        ' are picked with IS NULL instead.
                        If RegionPrvStr = "" Then
                            drArray1 = rs1.Select("Region IS NULL")
                        Else
                            ' The filter tests Region alone, so drArray1 holds every row of rs1
                            ' with this region code, in rs1's order.
                            drArray1 = rs1.Select("Region = " & RegionPrvStr)
                        End If

                        ' Each city prints as one block: a blank line, a code and name line, a
                        ' blank line, seven detail lines, a blank line and a dashed rule.
                        For j = 0 To drArray1.Length - 1

                            Call StringToRs(rs, "")
                            lCount = 5

                            If Not IsDBNull(drArray1(j)("code")) Then

                                strOut = "Code :" & GetNumStr(drArray1(j)("code") & "", 0, 4) & GetSpace(5)

                            End If

                            If Not IsDBNull(drArray1(j)("Name")) Then

                                ' This pads the name out to a 51-column slot so that "Service
                                ' Branch" lines up. If FindLen returns 11 for the name, 40 is
                                ' passed to GetSpace.
                                strOut = strOut & "Name : " & drArray1(j)("Name") & "" & GetSpace(51 - FindLen(drArray1(j)("Name") & ""))

                            End If

                            If Not IsDBNull(drArray1(j)("BranchName")) Then

                                strOut = strOut & "Service Branch : " & drArray1(j)("BranchName") & ""

                            End If

                            Call StringToRs(rs, strOut)

                            Call StringToRs(rs, "")
                            lCount = 7

                            strOut = ""

                            If Not IsDBNull(drArray1(j)("RefDistCode")) Then

                                strOut = "Ref Dist Code    :" & GetNumStr(drArray1(j)("RefDistCode") & "", 0, 4) & GetSpace(5)

                            End If

                            If Not IsDBNull(drArray1(j)("PostingByServiceBr")) Then

                                strOut = strOut & "Posting By Service Br : " & GetYN(drArray1(j)("PostingByServiceBr") & "") & GetSpace(5)

                            End If

                            If Not IsDBNull(drArray1(j)("CreditByServiceBr")) Then

                                strOut = strOut & "Credit By Service Br : " & GetYN(drArray1(j)("CreditByServiceBr") & "") & GetSpace(5)

                            End If

                            If Not IsDBNull(drArray1(j)("InwardClgByServiceBr")) Then

                                strOut = strOut & "Inward Clg By Service Br : " & GetYN(drArray1(j)("InwardClgByServiceBr") & "")

                            End If

                            Call StringToRs(rs, strOut)

                            strOut = ""

                            If Not IsDBNull(drArray1(j)("TeleBankPh1")) Then

                                ' Each of the first four phone numbers is padded to a 21-column
                                ' slot. The fifth closes the line unpadded, and null phones leave
                                ' no slot at all, so later numbers shift left.
                                strOut = "Tele-Bank Ph     : " & drArray1(j)("TeleBankPh1") & GetSpace(21 - FindLen(drArray1(j)("TeleBankPh1") & ""))

                            End If

                            If Not IsDBNull(drArray1(j)("TeleBankPh2")) Then

                                strOut = strOut & drArray1(j)("TeleBankPh2") & GetSpace(21 - FindLen(drArray1(j)("TeleBankPh2") & ""))

                            End If

                            If Not IsDBNull(drArray1(j)("TeleBankPh3")) Then

                                strOut = strOut & drArray1(j)("TeleBankPh3") & GetSpace(21 - FindLen(drArray1(j)("TeleBankPh3") & ""))

                            End If

                            If Not IsDBNull(drArray1(j)("TeleBankPh4")) Then

                                strOut = strOut & drArray1(j)("TeleBankPh4") & GetSpace(21 - FindLen(drArray1(j)("TeleBankPh4") & ""))

                            End If

                            If Not IsDBNull(drArray1(j)("TeleBankPh5")) Then

                                strOut = strOut & drArray1(j)("TeleBankPh5") & ""

                            End If

                            Call StringToRs(rs, strOut)

                            strOut = ""

                            If Not IsDBNull(drArray1(j)("MobileBankPh1")) Then

                                strOut = "Mobile-Bank Ph   : " & drArray1(j)("MobileBankPh1") & GetSpace(21 - FindLen(drArray1(j)("MobileBankPh1") & ""))

                            End If

                            If Not IsDBNull(drArray1(j)("MobileBankPh2")) Then

                                strOut = strOut & drArray1(j)("MobileBankPh2") & GetSpace(21 - FindLen(drArray1(j)("MobileBankPh2") & ""))

                            End If

                            If Not IsDBNull(drArray1(j)("MobileBankPh3")) Then

                                strOut = strOut & drArray1(j)("MobileBankPh3") & GetSpace(21 - FindLen(drArray1(j)("MobileBankPh3") & ""))

                            End If

                            If Not IsDBNull(drArray1(j)("MobileBankPh4")) Then

                                strOut = strOut & drArray1(j)("MobileBankPh4") & GetSpace(21 - FindLen(drArray1(j)("MobileBankPh4") & ""))

                            End If

                            If Not IsDBNull(drArray1(j)("MobileBankPh5")) Then

                                strOut = strOut & drArray1(j)("MobileBankPh5") & ""

                            End If

                            Call StringToRs(rs, strOut)

                            strOut = ""

                            ' All six lot sizes share one label and are joined with no separator
                            ' text; each goes through GetNumStr with 4 as its last argument.
                            If Not IsDBNull(drArray1(j)("ClgType1Lotsize")) Then

                                strOut = "Clg Type Lotsize :" & GetNumStr(drArray1(j)("ClgType1Lotsize") & "", 0, 4)

                            End If

                            If Not IsDBNull(drArray1(j)("ClgType2Lotsize")) Then

                                strOut = strOut & GetNumStr(drArray1(j)("ClgType2Lotsize") & "", 0, 4)

                            End If

                            If Not IsDBNull(drArray1(j)("ClgType3Lotsize")) Then

                                strOut = strOut & GetNumStr(drArray1(j)("ClgType3Lotsize") & "", 0, 4)

                            End If

                            If Not IsDBNull(drArray1(j)("ClgType4Lotsize")) Then

                                strOut = strOut & GetNumStr(drArray1(j)("ClgType4Lotsize") & "", 0, 4)

                            End If

                            If Not IsDBNull(drArray1(j)("ClgType5Lotsize")) Then

                                strOut = strOut & GetNumStr(drArray1(j)("ClgType5Lotsize") & "", 0, 4)

                            End If

                            If Not IsDBNull(drArray1(j)("ClgType6Lotsize")) Then

                                strOut = strOut & GetNumStr(drArray1(j)("ClgType6Lotsize") & "", 0, 4)

                            End If

                            Call StringToRs(rs, strOut)

                            strOut = ""

                            If Not IsDBNull(drArray1(j)("HOClearingGLAc")) Then

                                ' The GL account values use a last argument of 19 or 15 for
                                ' GetNumStr, wider than the 4 used for codes and counts.
                                strOut = "HO Clearing GL A/c    :" & GetNumStr(drArray1(j)("HOClearingGLAc") & "", 0, 19) & GetSpace(5)

                            End If

                            If Not IsDBNull(drArray1(j)("ClearingGLAc")) Then

                                strOut = strOut & "Clearing GL A/c :" & GetNumStr(drArray1(j)("ClearingGLAc") & "", 0, 15) & GetSpace(5)

                            End If

                            If Not IsDBNull(drArray1(j)("BrClgGLAcForServBr")) Then

                                strOut = strOut & "BrClgGLAcForServBr :" & GetNumStr(drArray1(j)("BrClgGLAcForServBr") & "", 0, 15)

                            End If

                            Call StringToRs(rs, strOut)

                            strOut = ""

                            If Not IsDBNull(drArray1(j)("IndBrClgGLAcForServBr")) Then

                                strOut = "IndBrClgGLAcForServBr :" & GetNumStr(drArray1(j)("IndBrClgGLAcForServBr") & "", 0, 15) & GetSpace(5)

                            End If

                            If Not IsDBNull(drArray1(j)("RBIClgGLAc")) Then

                                strOut = strOut & "RBI Clg GL A/c  :" & GetNumStr(drArray1(j)("RBIClgGLAc") & "", 0, 15)

                            End If

                            Call StringToRs(rs, strOut)

                            strOut = ""

                            If Not IsDBNull(drArray1(j)("InstrAllowedInClgType1")) Then

                                strOut = "Max Instr In Clg Type :" & GetNumStr(drArray1(j)("InstrAllowedInClgType1") & "", 0, 4)

                            End If

                            If Not IsDBNull(drArray1(j)("InstrAllowedInClgType2")) Then

                                strOut = strOut & GetNumStr(drArray1(j)("InstrAllowedInClgType2") & "", 0, 4)

                            End If

                            If Not IsDBNull(drArray1(j)("InstrAllowedInClgType3")) Then

                                strOut = strOut & GetNumStr(drArray1(j)("InstrAllowedInClgType3") & "", 0, 4)

                            End If

                            If Not IsDBNull(drArray1(j)("InstrAllowedInClgType4")) Then

                                strOut = strOut & GetNumStr(drArray1(j)("InstrAllowedInClgType4") & "", 0, 4)

                            End If

                            If Not IsDBNull(drArray1(j)("InstrAllowedInClgType5")) Then

                                strOut = strOut & GetNumStr(drArray1(j)("InstrAllowedInClgType5") & "", 0, 4)

                            End If

                            If Not IsDBNull(drArray1(j)("InstrAllowedInClgType6")) Then

                                strOut = strOut & GetNumStr(drArray1(j)("InstrAllowedInClgType6") & "", 0, 4)

                            End If

                            Call StringToRs(rs, strOut)

                            strOut = ""

                            If Not IsDBNull(drArray1(j)("ClearingSuspenseGLAc")) Then

                                ' The value of InstrAllowedInClgType2 is appended again after the
                                ' suspense account, as the next check shows.
                                strOut = "Clg Suspense GL A/c   :" & GetNumStr(drArray1(j)("ClearingSuspenseGLAc") & "", 0, 15)

                            End If

                            If Not IsDBNull(drArray1(j)("InstrAllowedInClgType2")) Then

                                strOut = strOut & GetNumStr(drArray1(j)("InstrAllowedInClgType2") & "", 0, 4)

                            End If

                            If Not IsDBNull(drArray1(j)("ServiceBrGLAc")) Then

                                strOut = strOut & GetSpace(5) & "Service Br GL A/c :" & GetNumStr(drArray1(j)("ServiceBrGLAc") & "", 0, 15) & GetSpace(7)

                            End If

                            If Not IsDBNull(drArray1(j)("SelfBankCode")) Then

                                strOut = strOut & "Self Bank Code   :" & GetNumStr(drArray1(j)("SelfBankCode") & "", 0, 4)

                            End If

                            Call StringToRs(rs, strOut)
                            strOut = ""
                            Call StringToRs(rs, strOut)
                            lCount = 5
                            ' Replacing the spaces of GetSpace(132) with dashes gives a
                            ' 132-character rule that closes each city block.
                            strOut = Replace(GetSpace(132), " ", "-")
                            Call StringToRs(rs, strOut)

                        Next

                        ' This line runs only after a region's city loop finishes normally. A
                        ' skipped region jumps past it to Next_Record_1.
                        lCount = 0

' Because the label sits just before Next, the GoTo above acts like Continue For on the region
' loop.
Next_Record_1:
                    Next

' The same pattern applies here: GoTo Next_Record moves on to the next row of rs1 when the state
' has not changed.
Next_Record:
                Next

            End If

            ' rs stays empty when the query returned Nothing or no rows, and that case ends with
            ' blndata False and Nothing.
            If rs.Rows.Count > 0 Then

                ' GetReport with id 10022 is expected to load the template into
                ' objReports.m_Report. If it returns False, the function leaves with blndata False
                ' and returns Nothing, and the Finally block still runs.
                If objReports.GetReport(10022, EnumClass.RptFileTypeEnum.ReportFile, True) Then

                Else

                    blndata = False
                    Exit Function

                End If

                ' The text lines are bound to the first table of the report before the report
                ' object is returned.
                objReports.m_Report.Database.Tables(0).SetDataSource(rs)

                ' The text objects are found by name. If one is missing or is not a TextObject,
                ' the rest of these assignments are skipped, yet the report is still returned with
                ' blndata True.
                Try

                    ' workingdate is joined to the heading through VB's implicit Date-to-String
                    ' conversion, so its format follows the current culture.
                    CType(objReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("ReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = lblHd & " As On Date " & workingdate
                    CType(objReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName
                    CType(objReports.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date " & Now.Date
                    ' The user line shows the user name and terminal id separated by a slash, for
                    ' example "name/12".
                    CType(objReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblUserName & "/" & pblTerminalID

                Catch ex As Exception

                End Try

                blndata = True
                Return objReports.m_Report

            Else

                blndata = False
                Return Nothing

            End If

        Catch ex As Exception

            ' Any failure is wrapped by LANVOVEXError with the method name and g_modName and then
            ' thrown. blndata is not set on this path, so the caller's value stays as it was.
            Throw LANVOVEXError(ex, "ShowCity", g_modName, True)

        Finally

            ' Finally runs on every exit, including the Exit Function after a failed GetReport and
            ' both Return statements.
            If Not rs1 Is Nothing Then

                rs1.Clear()
                rs1.Dispose()
                rs1 = Nothing

            End If

            If Not mCtrlPara Is Nothing Then

                mCtrlPara = Nothing

            End If

            ' rs is cleared and disposed here even when it has already been bound to the report at
            ' the SetDataSource call.
            If Not rs Is Nothing Then

                rs.Clear()
                rs.Dispose()
                rs = Nothing

            End If

            If Not drArray Is Nothing Then

                drArray = Nothing

            End If

            If Not drArray1 Is Nothing Then

                drArray1 = Nothing

            End If

            ' Only the local reference is dropped; the returned m_Report is still held by the
            ' caller.
            If Not objReports Is Nothing Then

                objReports = Nothing

            End If

        End Try

    End Function

#End Region 'Cities

End Class
