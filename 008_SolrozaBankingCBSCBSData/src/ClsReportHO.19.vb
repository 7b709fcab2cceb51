' Four functions turn bank setup and master data into plain-text Crystal Reports listings. Each
' one reads rows through dControlPara.GetParaList and writes fixed-layout text lines into a
' two-column table (RecordNo, RecordDetail) by calling StringToRs. Each then loads report 10022
' through clsCallReport, binds the table, and fills the title, bank/branch/city, system date and
' user/terminal text objects. The ByRef blndata flag is set to True only when a report is
' returned. When there are no rows or the report cannot be loaded, the function returns Nothing
' with blndata False, and other errors are wrapped by basGen.LANVOVEXError.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data
Imports System.Math
Imports System
Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.DBData
Imports Solroza.Banking.CBS.DBEngine
Imports Solroza.Banking.CBS.Common
Imports Solroza.Banking.CBS.Utils
Imports System.Linq

Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Lists the daily deposit control parameters as label and value lines, one block of four lines
    ''' for each parameter row.
    ''' </summary>
    Public Function ShowDailyDepo(ByRef blndata As Boolean, ByVal lblHd As String, ByVal workingdate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String, ByVal pblTerminalID As Integer) As ReportDocument
        Const cMod As String = "DailyDepositControl"
        Dim mStQuery As String = ""
        Dim objpara As New dControlPara
        Dim mdtPara As DataTable
        Dim mDtOut As New DataTable
        Dim objReport As New clsCallReport
        Dim mStDetail As String

        Try
            ' The bound table needs these two columns before any StringToRs call, and report 10022
            ' reads its first table from this layout in every function here.
            mDtOut.Columns.Add("RecordNo", Type.GetType("System.Int32"))
            mDtOut.Columns.Add("RecordDetail", Type.GetType("System.String"))

            mdtPara = objpara.GetParaList(dbHelper.GetSelectQuery("DailyDepositControl"))

            If Not IsNothing(mdtPara) Then
                If mdtPara.Rows.Count > 0 Then
                    For Each mrow As DataRow In mdtPara.Rows
                        ' Appending "" makes a null column print as a blank value after the colon
                        ' instead of failing the concatenation.
                        mStDetail = "Commission Paid PL A/c No.           : " & mrow("PLCommissionAc") & ""
                        StringToRs(mDtOut, mStDetail)
                        mStDetail = "Penalty (%) On PreMature Closure     : " & mrow("PenaltyOnPremCl") & ""
                        StringToRs(mDtOut, mStDetail)
                        mStDetail = "PreMature Penalty Rec. A/c No.       : " & mrow("PremPtyRecPLAc") & ""
                        StringToRs(mDtOut, mStDetail)
                        mStDetail = "PreMature Penalty Stationary Charges : " & mrow("PremPtyStChg") & ""
                        StringToRs(mDtOut, mStDetail)
                    Next
                End If
            End If

            ' The decision rests on the output lines here, because this method writes no header
            ' lines, so an empty parameter result leaves the output table empty.
            If mDtOut.Rows.Count > 0 Then
                ' If report 10022 cannot be loaded, the caller gets Nothing and blndata False,
                ' just as it does when there is no data.
                If objReport.GetReport(10022, EnumClass.RptFileTypeEnum.RPT, True) = True Then

                    ' The data source is set before the header text objects are filled, and all
                    ' four functions use the same order.
                    objReport.m_Report.Database.Tables(0).SetDataSource(mDtOut)
                    ' Failures while setting the header and footer text are swallowed, so a layout
                    ' that lacks one of these named objects still returns the bound report.
                    Try
                        ' The title reads as lblHd, then "As On Date", then the working date in
                        ' the default date-to-string format, for example "Deposit Control As On
                        ' Date 31-03-2024".
                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " " & "As On Date" & " " & workingdate
                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = _
                        pblBankName + ", " + pblBranchName + ", " + pblCityName

                        ' The footer shows the machine's current date, which is separate from the
                        ' business workingdate shown in the title.
                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date" & " " & Now.Date
                        ' Shows the user and terminal joined by a slash, for example "ADMIN/3".
                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID
                    Catch ex As System.Exception

                    End Try
                Else
                    blndata = False
                    Return Nothing

                End If
            Else
                blndata = False
                Return Nothing

            End If
            ' This line is reached only after the report has loaded and the data source is bound.
            blndata = True
            Return objReport.m_Report
        Catch ex As Exception
            ' The exception is wrapped with the method name and g_modName and rethrown, and the
            ' Finally block still runs first.
            Throw basGen.LANVOVEXError(ex, "ShowDailyDepo", g_modName, True)
        Finally
            ' Runs on every exit, including the data and no-data returns. It clears and disposes
            ' the parameter and output tables and drops the helper references.
            If mdtPara IsNot Nothing Then
                mdtPara.Clear()
                mdtPara.Dispose()
                mdtPara = Nothing
            End If
            If objpara IsNot Nothing Then
                objpara = Nothing
            End If
            If mDtOut IsNot Nothing Then
                mDtOut.Clear()
                mDtOut.Dispose()
                mDtOut = Nothing
            End If
            If objReport IsNot Nothing Then
                objReport = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists guarantee control settings grouped by guarantee type. Each type gets a heading and
    ''' then three detail lines for each of its rows. mSelection, when given, limits the types
    ''' through an IN list on column mfldname.
    ''' </summary>
    Public Function ShowBGC(ByRef blndata As Boolean, ByVal mSelection As String, ByVal mfldname As String, ByVal lblHd As String, ByVal workingdate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String, ByVal pblTerminalID As Integer) As ReportDocument
        Const cMod As String = "Guarantee Ctrl"
        Dim mStSelection As String
        Dim objpara As New dControlPara
        Dim mdtPara As DataTable
        Dim mDtOut As New DataTable
        Dim objReport As New clsCallReport
        Dim mStDetail As String
        Dim mOldVal As String
        Dim mRowLen As Integer
        Dim i As Integer
        Dim mTmpRow() As DataRow

        Try
            mDtOut.Columns.Add("RecordNo", Type.GetType("System.Int32"))
            mDtOut.Columns.Add("RecordDetail", Type.GetType("System.String"))

            ' mSelection is placed inside IN (...) verbatim, so the caller must pass a
            ' ready-formatted list (quoted values for text columns). When it is empty,
            ' mStSelection stays Nothing, which concatenates as an empty string, so the query has
            ' no filter.
            If mSelection <> "" Then
                mStSelection = " Where " & mfldname & " IN (" & mSelection & ")"
            End If
            ' Sorting by GuaranteeType keeps rows of one type together, which the change-of-type
            ' check below needs in order to print each heading once.
            mdtPara = objpara.GetParaList(dbHelper.GetSelectQuery("GuaranteeCtrl") + "  " + mStSelection + " Order By GuaranteeType")

            If Not IsNothing(mdtPara) Then
                With mdtPara
                    mRowLen = 0
                    ' A rule line of 132 "=" characters frames the column heading line.
                    StringToRs(mDtOut, Replace(GetSpace(132), " ", "="))
                    mStDetail = "    Start-Date End-Date   Min-PLR-Rate Max-PLR-Rate PLR-Rate Remark                         Correction Remark"
                    StringToRs(mDtOut, mStDetail)
                    StringToRs(mDtOut, Replace(GetSpace(132), " ", "="))
                    For Each mrow As DataRow In mdtPara.Rows
                        mRowLen = 0
                        ' mOldVal starts as Nothing, and VB string comparison treats Nothing as
                        ' equal to String.Empty, so the first row always takes this branch.
                        If mOldVal = String.Empty Then
                            mOldVal = mrow("GuaranteeType") & ""
                        ElseIf mOldVal <> Trim(mrow("GuaranteeType") & "") Then
                            mOldVal = mrow("GuaranteeType") & ""
                        Else
                            ' A later row of a type that has already been printed is skipped,
                            ' because the Select below has already printed every row of that type.
                            Continue For
                        End If

                        StringToRs(mDtOut, "Guarantee Type : " & mOldVal)
                        StringToRs(mDtOut, "")
                        mRowLen = 4
                        ' Filters the whole parameter table for the current type. Quotes are
                        ' doubled so that a type containing an apostrophe still works in the
                        ' DataTable filter expression. Example: rows A, A, B print a heading for A
                        ' with two detail blocks, skip the second A, then print B with one block.
                        mTmpRow = mdtPara.Select(" GuaranteeType = '" & Replace(mOldVal, "'", "''") & "'")
                        For i = 0 To mTmpRow.Length - 1


                            ' The margin percentages are formatted by GetNumStr with arguments 2
                            ' and 6, and a fixed 14-space gap separates the minimum from the
                            ' maximum.
                            mStDetail = "Min Margin %         : " & GetNumStr(mTmpRow(i)("MinMarginPct") & "", 2, 6) & (GetSpace(14)) & _
                            "Max Margin %     : " & GetNumStr(mTmpRow(i)("MaxMarginPct") & "", 2, 6)
                            StringToRs(mDtOut, mStDetail)


                            ' The three GL account numbers each go through GetNumStr with
                            ' arguments 0 and 15, separated by five-space gaps.
                            mStDetail = "Liability GL A/c No. : " & GetNumStr(mTmpRow(i)("LiabilityAcNo") & "", 0, 15) & (GetSpace(5)) & _
                            "Asset GL A/c No. : " & GetNumStr(mTmpRow(i)("AssetAcNo") & "", 0, 15) & (GetSpace(5)) & _
                            "Margin GL A/c No. : " & GetNumStr(mTmpRow(i)("MarginAcNo") & "", 0, 15)
                            StringToRs(mDtOut, mStDetail)

                            ' Each pattern number is padded to 20 positions as measured by
                            ' FindLen, so the next label starts at the same column on every row.
                            ' For example, a 4-character pattern number gets 16 spaces.
                            mStDetail = "Commission Pattern   : " & mTmpRow(i)("CommPatternNo") & GetSpace(20 - FindLen(mTmpRow(i)("CommPatternNo") & "")) & _
                                  "Charges Pattern : " & mTmpRow(i)("ChargesPatternNo") & GetSpace(20 - FindLen(mTmpRow(i)("ChargesPatternNo") & "")) & _
                                 "Exchange Pattern : " & mTmpRow(i)("ExchangePatternNo")
                            StringToRs(mDtOut, mStDetail)
                        Next

                        ' A blank line separates one guarantee type group from the next.
                        StringToRs(mDtOut, "")

                    Next
                End With
            End If

            ' The check uses the source rows and not the output table, because the rule and
            ' heading lines above are always written, so the output is never empty.
            If Not IsNothing(mdtPara) AndAlso mdtPara.Rows.Count > 0 Then
                If objReport.GetReport(10022, EnumClass.RptFileTypeEnum.RPT, True) = True Then

                    objReport.m_Report.Database.Tables(0).SetDataSource(mDtOut)
                    Try
                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " " & "As On Date" & " " & workingdate
                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = _
                        pblBankName + ", " + pblBranchName + ", " + pblCityName

                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date" & " " & Now.Date
                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID
                    Catch ex As System.Exception

                    End Try
                Else
                    blndata = False
                    Return Nothing

                End If
            Else
                blndata = False
                Return Nothing

            End If
            blndata = True
            Return objReport.m_Report
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "ShowBGC", g_modName, True)
        Finally
            If mdtPara IsNot Nothing Then
                mdtPara.Clear()
                mdtPara.Dispose()
                mdtPara = Nothing
            End If
            If objpara IsNot Nothing Then
                objpara = Nothing
            End If
            If mDtOut IsNot Nothing Then
                mDtOut.Clear()
                mDtOut.Dispose()
                mDtOut = Nothing
            End If
            If objReport IsNot Nothing Then
                objReport = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists the code and description of every row in a caller-named table, optionally limited by
    ''' an IN list on mfldname, in Code order.
    ''' </summary>
    Public Function ShowStatistic(ByRef blndata As Boolean, ByVal mStTableName As String, ByVal mSelection As String, ByVal mfldname As String, ByVal lblHd As String, ByVal workingdate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String, ByVal pblTerminalID As Integer) As ReportDocument
        Const cMod As String = "Statistic File"
        Dim mStSelection As String = ""
        Dim objpara As New dControlPara
        Dim mdtPara As DataTable
        Dim mDtOut As New DataTable
        Dim objReport As New clsCallReport
        Dim mStDetail As String

        Try
            mDtOut.Columns.Add("RecordNo", Type.GetType("System.Int32"))
            mDtOut.Columns.Add("RecordDetail", Type.GetType("System.String"))

            If mSelection <> "" Then
                mStSelection = " Where " & mfldname & " IN (" & mSelection & ")"
            End If
            ' The table name and filter are concatenated straight into the SQL text. The table
            ' must have the columns Code and Descr that are read below.
            mdtPara = objpara.GetParaList("Select * from " & mStTableName & mStSelection & " Order By Code")

            ' If GetSpace(n) yields n spaces, this heading is 4+4+2+11+50 = 71 characters, so the
            ' rule lines below are 71 "=" characters and match the heading width.
            mStDetail = GetSpace(4) & "Code" & GetSpace(2) & "Description" & GetSpace(50)
            StringToRs(mDtOut, Replace(GetSpace(CInt(FindLen(mStDetail))), " ", "="))
            StringToRs(mDtOut, mStDetail)
            StringToRs(mDtOut, Replace(GetSpace(CInt(FindLen(mStDetail))), " ", "="))

            ' The returned table is used without a Nothing check here, so a missing result
            ' surfaces through the Catch as a wrapped exception.
            For Each mrow As DataRow In mdtPara.Rows
                ' The code is formatted by GetNumStr with arguments 0 and 7, and two spaces
                ' separate it from the description.
                mStDetail = GetNumStr(mrow("code") & "", 0, 7) & GetSpace(2) & mrow("Descr")
                StringToRs(mDtOut, mStDetail)
            Next

            ' The heading lines are always written, so the no-data decision counts the source
            ' rows.
            If mdtPara.Rows.Count > 0 Then
                If objReport.GetReport(10022, EnumClass.RptFileTypeEnum.RPT, True) = True Then

                    objReport.m_Report.Database.Tables(0).SetDataSource(mDtOut)
                    Try
                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " " & "As On Date" & " " & workingdate
                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = _
                        pblBankName + ", " + pblBranchName + ", " + pblCityName

                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date" & " " & Now.Date
                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID
                    Catch ex As System.Exception

                    End Try
                Else
                    blndata = False
                    Return Nothing

                End If
            Else
                blndata = False
                Return Nothing

            End If
            blndata = True
            Return objReport.m_Report
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "ShowStatistic", g_modName, True)
        Finally
            If mdtPara IsNot Nothing Then
                mdtPara.Clear()
                mdtPara.Dispose()
                mdtPara = Nothing
            End If
            If objpara IsNot Nothing Then
                objpara = Nothing
            End If
            If mDtOut IsNot Nothing Then
                mDtOut.Clear()
                mDtOut.Dispose()
                mDtOut = Nothing
            End If
            If objReport IsNot Nothing Then
                objReport = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists operation modes with their age limits and the joint and minor flags, aligned under a
    ''' fixed-width heading. The rows come from the OperationMode select query, filtered optionally
    ''' and ordered by Code.
    ''' </summary>
    Public Function ShowStOpMode(ByRef blndata As Boolean, ByVal mStTableName As String, ByVal mSelection As String, ByVal mfldname As String, ByVal lblHd As String, ByVal workingdate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String, ByVal pblTerminalID As Integer) As ReportDocument
        Const cMod As String = "Statistic-OpMode"
        Dim mStSelection As String = ""
        Dim objpara As New dControlPara
        Dim mdtPara As DataTable
        Dim mDtOut As New DataTable
        Dim objReport As New clsCallReport
        Dim mStDetail As String

        Try
            mDtOut.Columns.Add("RecordNo", Type.GetType("System.Int32"))
            mDtOut.Columns.Add("RecordDetail", Type.GetType("System.String"))

            If mSelection <> "" Then
                mStSelection = " Where " & mfldname & " IN (" & mSelection & ")"
            End If

            ' Without a selection, the query is the base OperationMode select followed only by the
            ' Order By clause.
            mdtPara = objpara.GetParaList(dbHelper.GetSelectQuery("OperationMode") + "  " + mStSelection + " Order By Code")

            ' If GetSpace(n) yields n spaces, the heading is 89 characters wide, and the two rule
            ' lines repeat that width in "=" characters.
            mStDetail = GetSpace(4) & "Code" & GetSpace(2) & "Description" & GetSpace(31) & "Lower Age" & GetSpace(2) & "Higher Age" & GetSpace(2) & "Joint?" & GetSpace(2) & "Minor?"
            StringToRs(mDtOut, Replace(GetSpace(CInt(FindLen(mStDetail))), " ", "="))
            StringToRs(mDtOut, mStDetail)
            StringToRs(mDtOut, Replace(GetSpace(CInt(FindLen(mStDetail))), " ", "="))

            For Each mrow As DataRow In mdtPara.Rows
                ' The description is padded to 41 positions, so the age columns line up. For
                ' example, a 6-character description gets 35 spaces. Joint and Minor print "Y"
                ' only when Val gives exactly 1, so a blank, null or any other value prints "N".
                mStDetail = GetNumStr(mrow("code") & "", 0, 7) & GetSpace(2) & mrow("Descr") & GetSpace(41 - FindLen(mrow("Descr") & "")) & _
                GetNumStr(mrow("LowerAge") & "", 0, 3) & GetSpace(8) & _
                GetNumStr(mrow("HigherAge") & "", 0, 3) & GetSpace(9) & IIf(Val(mrow("Joint") & "") = 1, "Y", "N") & GetSpace(7) & IIf(Val(mrow("Minor") & "") = 1, "Y", "N")
                StringToRs(mDtOut, mStDetail)
            Next

            ' As in ShowStatistic, the decision uses the source row count, because the heading
            ' lines are always present in the output table.
            If mdtPara.Rows.Count > 0 Then
                If objReport.GetReport(10022, EnumClass.RptFileTypeEnum.RPT, True) = True Then

                    objReport.m_Report.Database.Tables(0).SetDataSource(mDtOut)
                    Try
                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " " & "As On Date" & " " & workingdate
                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = _
                        pblBankName + ", " + pblBranchName + ", " + pblCityName

                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date" & " " & Now.Date
                        DirectCast(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID
                    Catch ex As System.Exception

                    End Try
                Else
                    blndata = False
                    Return Nothing

                End If
            Else
                blndata = False
                Return Nothing

            End If
            ' blndata is set to True only on this path, after the report has loaded and its data
            ' source is bound.
            blndata = True
            Return objReport.m_Report
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "ShowStOpMode", g_modName, True)
        Finally
            If mdtPara IsNot Nothing Then
                mdtPara.Clear()
                mdtPara.Dispose()
                mdtPara = Nothing
            End If
            If objpara IsNot Nothing Then
                objpara = Nothing
            End If
            If mDtOut IsNot Nothing Then
                mDtOut.Clear()
                mDtOut.Dispose()
                mDtOut = Nothing
            End If
            If objReport IsNot Nothing Then
                objReport = Nothing
            End If
        End Try

    End Function

End Class
