' Turns NPA parameter rows into a fixed-width text listing and returns it as a Crystal report
' document. ShowNPA reads the rows through dControlPara, optionally filtered by a caller-supplied
' IN list. It writes a two-line heading framed by rule lines, then one padded line per row, into a
' two-column table. That table becomes the data source of report 10022, whose header and footer
' texts are then filled in. BlnData tells the caller whether a report was produced; Nothing is
' returned when no rows match or the report cannot be loaded.
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class ClsReportHO : Inherits clsCommon

    Public Function ShowNPA(ByRef BlnData As Boolean, ByVal mSelection As String, mFldName As String, ByVal lblHd As String, ByVal BranchCode As Integer, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim [CObj] As dControlPara
        Dim rsRep As New DataTable
        Dim Counter As Long
        Dim mHeader As Short, CriteriaStr As String
        Dim rsNPA As DataTable, mSQL As String
        Dim Head As String, ObjRep As clsCallReport
        Dim Ex As Exception
        CriteriaStr = ""


        rsNPA = New DataTable
        ObjRep = New clsCallReport

        Try
            [CObj] = New dControlPara

            ' An empty mSelection adds no filter, so every row is listed; otherwise mFldName and
            ' mSelection are inserted as written, e.g. mFldName "Code" and mSelection "1,3" give "
            ' WHERE Code IN (1,3)".
            If mSelection <> "" Then
                CriteriaStr = " WHERE " & mFldName & " IN (" & mSelection & ")"
            End If
            mSQL = dbHelper.GetSelectQuery("npaparameter") & " " & CriteriaStr & " Order By Code"
            rsRep = [CObj].GetParaList(mSQL)


            ' Each printed line is passed to StringToRs for this table, whose RecordNo and
            ' RecordDetail columns are the only ones defined.
            rsNPA.Columns.Add("RecordNo", System.Type.GetType("System.Int32"))
            rsNPA.Columns.Add("RecordDetail", System.Type.GetType("System.String"))

            With rsRep
                mHeader = 0


                ' A row of "=" characters is made by replacing the spaces from GetSpace(132), and
                ' it frames the two heading lines.
                StringToRs(rsNPA, Replace(GetSpace(132), " ", "="))
                Head = "Code Classification       Int Due Int Due Inst Due Inst Due Loan Amt Prov Loan Int Advance Range Advance Range Adv Amt Prov Adv Int"
                StringToRs(rsNPA, Head)
                Head = "                             From      To     From       To                   Prov          From            To                 Prov"
                StringToRs(rsNPA, Head)
                StringToRs(rsNPA, Replace(GetSpace(132), " ", "="))


                For Counter = 0 To .Rows.Count - 1

                    ' Builds one fixed-width line: the code, then the classification padded by
                    ' GetSpace(21 - FindLen(...)). An 8-character classification gets 13 padding
                    ' characters. The GetNumStr calls pass 0 for the interest and instalment
                    ' ranges and 2 for the amount and rate columns, each with its own width.
                    Head = GetNumStr(.Rows(Counter)("code") & "", 0, 3) & GetSpace(1) _
                            & .Rows(Counter)("Classification") _
                            & GetSpace(21 - FindLen(.Rows(Counter)("Classification") & "")) _
                            & GetNumStr(.Rows(Counter)("StartRangeLoanInterest") & "", 0, 6) _
                            & GetNumStr(.Rows(Counter)("EndRangeLoanInterest") & "", 0, 7) _
                            & GetNumStr(.Rows(Counter)("StartRangeLoanInstallment") & "", 0, 8) _
                            & GetNumStr(.Rows(Counter)("EndRangeLoanInstallment") & "", 0, 8) _
                            & GetNumStr(.Rows(Counter)("AmtProRateLoan") & "", 2, 13) _
                            & GetNumStr(.Rows(Counter)("IntProRateLoan") & "", 2, 8) _
                            & GetNumStr(.Rows(Counter)("StartRangeAdvavce") & "", 2, 13) _
                            & GetNumStr(.Rows(Counter)("EndRangeAdvance") & "", 2, 13) _
                            & GetNumStr(.Rows(Counter)("AmtProRateAdvance") & "", 2, 12) _
                            & GetNumStr(.Rows(Counter)("IntProRateAdvance") & "", 2, 7)
                    StringToRs(rsNPA, Head)

                Next Counter
            End With


            ' This check runs only after the heading lines have been built. An empty result still
            ' leaves BlnData False and returns Nothing rather than a headings-only report.
            If rsRep.Rows.Count <= 0 Then
                BlnData = False
                Return Nothing
            End If

            ' rsNPA is bound to the first database table only when report 10022 loads.
            If ObjRep.GetReport(10022, EnumClass.RptFileTypeEnum.crppPath, True) = True Then
                ObjRep.m_Report.Database.Tables(0).SetDataSource(rsNPA)
                ' Errors from setting the four text objects, such as a missing object name, are
                ' caught and ignored. The report is still returned with BlnData True.
                Try
                    CType(ObjRep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("ReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = lblHd & " " & "As On Date " & WorkingDate
                    CType(ObjRep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = BranchCode & ", " & gBankName & ", " & gBranchState & ", " & gBranchCity
                    CType(ObjRep.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects.Item("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date " & Now.Date
                    CType(ObjRep.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserId & "/" & TerminalId
                Catch Ex
                End Try

                BlnData = True
            Else
                BlnData = False
                Return Nothing
            End If
            Return ObjRep.m_Report
        Catch ex1 As Exception
            ' Any other failure is wrapped by basGen.LANVOVEXError with the method name and
            ' g_modName, then rethrown.
            Throw basGen.LANVOVEXError(ex1, "ShowNPA", g_modName, True)
        Finally

            ' Runs on every exit, including the early Return Nothing paths. It clears and disposes
            ' both tables and drops the helper references.
            If Not rsRep Is Nothing Then
                rsRep.Clear()
                rsRep.Dispose()
                rsRep = Nothing
            End If

            If Not rsNPA Is Nothing Then
                rsNPA.Clear()
                rsNPA.Dispose()
                rsNPA = Nothing
            End If

            If Not [CObj] Is Nothing Then
                [CObj] = Nothing
            End If
            If Not ObjRep Is Nothing Then
                ObjRep = Nothing
            End If
        End Try
    End Function

End Class
