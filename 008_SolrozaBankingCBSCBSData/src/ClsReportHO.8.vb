' Formats two parameter tables into fixed-width text lines and prints them through one Crystal
' report template: a credit-line listing and a share capital shortfall pattern table. Each report
' method follows the same path. It reads rows through dControlPara with an optional IN filter,
' turns every row into text lines, and hands each line to StringToRs with a two-column table. It
' then binds that table to template 10022 and fills the header and footer text objects. GetDate
' and gStatisticsDescr support the credit-line layout by rendering dates and resolving purpose,
' industry and scheme codes to descriptions.
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Returns the bound report, or Nothing with blnData False when no credit lines match or the
    ''' template cannot be loaded. Each source row becomes a block: a title line, amount and date
    ''' lines, wrapped remarks, three from/to description tables, and a dashed separator.
    ''' </summary>
    Public Function ShowBCL(ByRef blnData As Boolean, ByVal mSelection As String, ByVal mFldName As String, ByVal lblHd As String, ByVal BranchCode As Integer, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument
        Dim mTblBCL As Data.DataTable = New Data.DataTable : Dim mTblRS As Data.DataTable
        Dim flagNewRec As Int16 : Dim sWork As String : Dim mStr As String
        Dim mCntStr As String = ""
        Dim i As Integer
        Dim mDac As dControlPara = Nothing
        mTblRS = New System.Data.DataTable
        Dim mrptCr As clsCallReport = New clsCallReport
        Try
            mDac = New dControlPara
            ' mSelection is inserted inside the IN parentheses as given, so it must already be a
            ' comma list in the column's literal format. For example, mFldName "Auto" with
            ' mSelection "1,3" yields " Where Auto IN (1,3)". An empty selection lists every
            ' credit line.
            If mSelection <> "" Then
                mCntStr = " Where " + mFldName + " IN (" + mSelection + ")"
            End If
            ' Ordering by Auto makes the printed serial numbers ascend.
            mTblBCL = mDac.GetParaList(dbHelper.GetSelectQuery("BANKCREDITLINE") & "  " & mCntStr & " Order By Auto")
            ' The report's first table is bound to this two-column layout, and every formatted
            ' line goes through StringToRs into it.
            With mTblRS
                .Columns.Add("RecordNo", GetType(Integer))
                .Columns.Add("RecordDetail", GetType(String))
            End With
            With mTblBCL
                For i = 0 To mTblBCL.Rows.Count - 1
                    flagNewRec = 0
                    ' Concatenating & "" turns DBNull column values into empty strings before
                    ' formatting, so null fields print blank instead of throwing.
                    sWork = "Serial No : " + _
                           GetNumStr(.Rows(i).Item("Auto") & "", 0, 3) + _
                           GetSpace(2) + _
                           "Title : " & _
                           .Rows(i)("TITLE") & ""
                    Call StringToRs(mTblRS, sWork)
                    Call StringToRs(mTblRS, "")
                    flagNewRec = 2
                    sWork = "Funded Amount     : " + GetNumStr(.Rows(i).Item("Amount") & "", 2, 19) + GetSpace(5) + _
                        "Used Funded Amount     : " + GetNumStr(.Rows(i).Item("UsedAmount") & "", 2, 19)
                    Call StringToRs(mTblRS, sWork)
                    sWork = "Non-Funded Amount : " + GetNumStr(.Rows(i).Item("NonFundAmount") & "", 2, 19) + GetSpace(5) + _
                        "Used Non-Funded Amount : " + GetNumStr(.Rows(i).Item("UsedNonFundAmt") & "", 2, 19)
                    Call StringToRs(mTblRS, sWork)
                    ' A blank date becomes 10 spaces from GetDate, the same width as dd/MM/yyyy,
                    ' so the End Date column stays aligned whether or not Start Date is set.
                    sWork = "Start Date        : " + GetDate(.Rows(i).Item("StartDate") & "") + GetSpace(14) + "End Date                : " + GetDate(.Rows(i).Item("EndDate") & "")
                    Call StringToRs(mTblRS, sWork)
                    sWork = "Sanction Date     : " + GetDate(.Rows(i).Item("SanctionDate") & "") + GetSpace(14) + _
                        "Margin(%)               : " + GetNumStr(.Rows(i).Item("Margin") & "", 2, 6)
                    Call StringToRs(mTblRS, sWork)
                    ' The 20-character label is used only on the first remarks line; continuation
                    ' lines get 20 spaces of indent instead, so wrapped text sits under the first
                    ' line's text.
                    sWork = "Remarks           : "
                    mStr = Trim(.Rows(i).Item("Remarks") & "")
                    ' Wrap trace for a 300-character remark: line one is the label plus characters
                    ' 1–132. The rest, 168 characters, gets 20 spaces prepended, making 188, which
                    ' is over 132. Line two is those 20 spaces plus 112 characters. The remaining
                    ' 56 characters become a 76-character last line.
                    While True
                        If FindLen(mStr) > 132 Then
                            sWork = sWork & Left(mStr, 132)
                            Call StringToRs(mTblRS, sWork)
                            mStr = GetSpace(20) & Mid(mStr, 132 + 1)
                        Else
                            sWork = sWork & mStr
                            Call StringToRs(mTblRS, sWork)
                            Exit While
                        End If
                        ' Clearing sWork keeps the label from being repeated on continuation
                        ' lines.
                        sWork = ""
                    End While
                    flagNewRec = 5
                    ' 13 characters of "Purpose From " plus 47 spaces put "To" at column 61. This
                    ' matches the 60-character width of the From column below. The Industry
                    ' (14+46) and Scheme (12+48) headers use the same total.
                    sWork = "Purpose From " + GetSpace(47) + "To " + GetSpace(47)
                    Call StringToRs(mTblRS, "")
                    Call StringToRs(mTblRS, sWork)
                    ' The dotted underline takes the header's length, so it always spans the full
                    ' header.
                    Call StringToRs(mTblRS, Replace(GetSpace(FindLen(sWork)), " ", "."))
                    ' Val turns an empty or null code into 0, which is then looked up like any
                    ' other code. The description is cut to 50 characters and padded to 60, so the
                    ' To description always starts in column 61.
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Purpose, Val(.Rows(i).Item("Purpose1From") & "")), 50)
                    sWork = mStr + GetSpace(60 - FindLen(mStr))
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Purpose, Val(.Rows(i).Item("Purpose1To") & "")), 50)
                    sWork = sWork & mStr
                    ' When both descriptions are empty, sWork is 60 spaces and trims to nothing,
                    ' so unused purpose slots print no line.
                    If Trim(sWork) <> "" Then
                        Call StringToRs(mTblRS, sWork)
                    End If
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Purpose, Val(.Rows(i).Item("Purpose2From") & "")), 50)
                    sWork = mStr + GetSpace(60 - FindLen(mStr))
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Purpose, Val(.Rows(i).Item("Purpose2To") & "")), 50)
                    sWork = sWork & mStr
                    If Trim(sWork) <> "" Then
                        Call StringToRs(mTblRS, sWork)
                    End If
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Purpose, Val(.Rows(i).Item("Purpose3From") & "")), 50)
                    sWork = mStr + GetSpace(60 - FindLen(mStr))
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Purpose, Val(.Rows(i).Item("Purpose3To") & "")), 50)
                    sWork = sWork & mStr
                    If Trim(sWork) <> "" Then
                        Call StringToRs(mTblRS, sWork)
                    End If
                    flagNewRec = 5
                    sWork = "Industry From " + GetSpace(46) + "To " + GetSpace(47)
                    Call StringToRs(mTblRS, "")
                    Call StringToRs(mTblRS, sWork)
                    Call StringToRs(mTblRS, Replace(GetSpace(FindLen(sWork)), " ", "."))
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Industry, Val(.Rows(i).Item("Industry1From") & "")), 50)
                    sWork = mStr + GetSpace(60 - FindLen(mStr))
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Industry, Val(.Rows(i).Item("Industry1To") & "")), 50)
                    sWork = sWork & mStr
                    If Trim(sWork) <> "" Then
                        Call StringToRs(mTblRS, sWork)
                    End If
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Industry, Val(.Rows(i).Item("Industry2From") & "")), 50)
                    sWork = mStr + GetSpace(60 - FindLen(mStr))
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Industry, Val(.Rows(i).Item("Industry2To") & "")), 50)
                    sWork = sWork & mStr
                    If Trim(sWork) <> "" Then
                        Call StringToRs(mTblRS, sWork)
                    End If
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Industry, Val(.Rows(i).Item("Industry3From") & "")), 50)
                    sWork = mStr + GetSpace(60 - FindLen(mStr))
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Industry, Val(.Rows(i).Item("Industry3To") & "")), 50)
                    sWork = sWork & mStr
                    If Trim(sWork) <> "" Then
                        Call StringToRs(mTblRS, sWork)
                    End If
                    flagNewRec = 5
                    sWork = "Scheme From " + GetSpace(48) + "To " + GetSpace(47)
                    Call StringToRs(mTblRS, "")
                    Call StringToRs(mTblRS, sWork)
                    Call StringToRs(mTblRS, Replace(GetSpace(FindLen(sWork)), " ", "."))
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Scheme, Val(.Rows(i).Item("Scheme1From") & "")), 50)
                    sWork = mStr + GetSpace(60 - FindLen(mStr))
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Scheme, Val(.Rows(i).Item("Scheme1To") & "")), 50)
                    sWork = sWork & mStr
                    If Trim(sWork) <> "" Then
                        Call StringToRs(mTblRS, sWork)
                    End If
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Scheme, Val(.Rows(i).Item("Scheme2From") & "")), 50)
                    sWork = mStr + GetSpace(60 - FindLen(mStr))
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Scheme, Val(.Rows(i).Item("Scheme2To") & "")), 50)
                    sWork = sWork & mStr
                    If Trim(sWork) <> "" Then
                        Call StringToRs(mTblRS, sWork)
                    End If
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Scheme, Val(.Rows(i).Item("Scheme3From") & "")), 50)
                    sWork = mStr + GetSpace(60 - FindLen(mStr))
                    mStr = Left(gStatisticsDescr(iEnumClass.spStatictics.Scheme, Val(.Rows(i).Item("Scheme3To") & "")), 50)
                    sWork = sWork & mStr
                    If Trim(sWork) <> "" Then
                        Call StringToRs(mTblRS, sWork)
                    End If
                    flagNewRec = 0
                    ' A 132-dash rule closes each credit line's block.
                    Call StringToRs(mTblRS, Replace(GetSpace(132), " ", "-"))
                Next
            End With
            ' The loop has already run, but with zero rows it added nothing, so the caller just
            ' gets Nothing.
            If mTblBCL.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            ' ShowShrCapital uses the same template number and file type, so both reports share
            ' this page layout.
            If mrptCr.GetReport(10022, RptFileTypeEnum.rptFileA4PortraitFont10, True) Then
                mrptCr.m_Report.Database.Tables(0).SetDataSource(mTblRS)
                ' Errors while setting title objects are swallowed, so a template lacking one of
                ' these named objects still produces the report.
                Try
                    ' WorkingDate is concatenated with the default Date-to-string conversion, not
                    ' the dd/MM/yyyy format GetDate uses.
                    CType(mrptCr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " As On Date " & WorkingDate
                    CType(mrptCr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = BranchCode & ", " & gBankName & ", " & gBranchState & ", " & gBranchCity
                    CType(mrptCr.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date " & Now.Date
                    CType(mrptCr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = UserId & "/" & TerminalId
                Catch ex As Exception
                End Try
                blnData = True
            Else
                blnData = False
                Return Nothing
            End If
            ' Setting mrptCr to Nothing in Finally clears only the local variable; the document
            ' already returned stays referenced by the caller.
            Return mrptCr.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowBCL", "ShoeBCL", True)
        Finally
            ' Finally runs on every exit, including both early Nothing returns, so the source
            ' table is always cleared and disposed.
            If Not mTblBCL Is Nothing Then
                mTblBCL.Clear() : mTblBCL.Dispose() : mTblBCL = Nothing
            End If
            If Not mDac Is Nothing Then
                mDac = Nothing
            End If
            If Not mrptCr Is Nothing Then
                mrptCr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns 10 spaces for an empty value so date columns keep a fixed width. Otherwise CDate
    ''' parses the text with the current culture, which throws on unparseable input, and formats the
    ''' result as dd/MM/yyyy.
    ''' </summary>
    Public Function GetDate(ByVal vVal As String) As String
        If vVal = "" Then
            GetDate = GetSpace(10)
        Else
            GetDate = CDate(vVal).ToString("dd/MM/yyyy")
        End If
    End Function

    ''' <summary>
    ''' Returns the Descr of the first record for the given statistics type and code, or an empty
    ''' string when no table comes back, the table has no rows, or Descr is null. A new dStatistics
    ''' is created on every call, so one credit line in ShowBCL triggers 18 lookups (3 groups × 3
    ''' pairs × 2 ends).
    ''' </summary>
    Public Function gStatisticsDescr(ByVal gStatTp As iEnumClass.spStatictics, ByVal intcode As Integer) As String
        Dim gTable As Data.DataTable = Nothing
        Dim dstat As dStatistics = Nothing
        Try
            dstat = New dStatistics
            ' Presetting the result covers the case where GetRecord returns Nothing and neither
            ' inner branch runs.
            gStatisticsDescr = ""
            gTable = dstat.GetRecord(gStatTp, intcode, Nothing, "")
            If Not IsNothing(gTable) Then
                If gTable.Rows.Count > 0 Then
                    ' IIf evaluates both branches, which is harmless here because reading a DBNull
                    ' item does not throw; only the null check picks the result.
                    gStatisticsDescr = IIf(IsDBNull(gTable.Rows(0)("Descr")), "", gTable.Rows(0)("Descr"))
                Else
                    gStatisticsDescr = ""
                End If
            End If
        Catch ex As Exception
            dstat = Nothing
            ' The failure is rethrown wrapped; the Finally block still disposes the lookup table.
            Throw LANVOVEXError(ex, "gStatisticDesc", g_modName, True)
        Finally
            If Not dstat Is Nothing Then
                dstat = Nothing
            End If
            If Not gTable Is Nothing Then
                gTable.Clear()
                gTable.Dispose()
                gTable = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Prints the share capital shortfall patterns as a single table with one line per pattern. It
    ''' uses the same filter, binding, header and blnData rules as ShowBCL.
    ''' </summary>
    Public Function ShowShrCapital(ByRef blnData As Boolean, ByVal mSelection As String, ByVal mFldName As String, ByVal lblHd As String, ByVal BranchCode As Integer, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As ReportDocument
        Dim mTblSCR As Data.DataTable = New Data.DataTable : Dim mTblRS As Data.DataTable
        Dim flagNewRec As Int16 : Dim sWork As String
        Dim mCntStr As String = ""
        Dim icnt As Long
        Dim mDac As dControlPara = Nothing
        mTblRS = New Data.DataTable
        Dim mrptCr As clsCallReport = New clsCallReport
        Try
            mDac = New dControlPara
            If mSelection <> "" Then
                mCntStr = " Where " + mFldName + " IN (" + mSelection + ")"
            End If
            ' Rows come in pattern-number order, so the printed table is sorted by PATTERNNO.
            mTblSCR = mDac.GetParaList(dbHelper.GetSelectQuery("ShareCapitalShortFall") & "  " & mCntStr & " Order By patternno")
            With mTblRS
                .Columns.Add("RecordNo", GetType(Integer))
                .Columns.Add("RecordDetail", GetType(String))
            End With
            With mTblSCR
                flagNewRec = 0
                ' The heading and its two "=" rules are added before the rows are counted. With no
                ' rows they are never printed, because the method returns Nothing first.
                sWork = "Pattern#" + GetSpace(6) + "Limit From" + GetSpace(8) + "Limit To" + GetSpace(9) + "Minimum" + GetSpace(1) + "Percentage" + GetSpace(10) + "Direct" + GetSpace(8) + "Round Off"
                ' The rule lines take the heading's length, so they match its width exactly.
                Call StringToRs(mTblRS, Replace(GetSpace(FindLen(sWork)), " ", "="))
                Call StringToRs(mTblRS, sWork)
                Call StringToRs(mTblRS, Replace(GetSpace(FindLen(sWork)), " ", "="))
                For icnt = 0 To .Rows.Count - 1
                    ' Each field is right-sized by GetNumStr with widths 7, 15, 15, 15, 10, 15 and
                    ' 16, giving 93 characters per pattern line. Pattern number uses 0 as its
                    ' second argument; the other fields use 2.
                    sWork = GetNumStr(.Rows(icnt)("PATTERNNO") & "", 0, 7) + GetNumStr(.Rows(icnt)("LIMITFROM") & "", 2, 15) + GetNumStr(.Rows(icnt)("LIMITTO") & "", 2, 15) + _
                        GetNumStr(.Rows(icnt)("MINIMUM") & "", 2, 15) + GetNumStr(.Rows(icnt)("PERCENTAGE") & "", 2, 10) + GetNumStr(.Rows(icnt)("DIRECT") & "", 2, 15) + GetNumStr(.Rows(icnt)("ROUNDOFF") & "", 2, 16)
                    Call StringToRs(mTblRS, sWork)
                Next
            End With
            If mTblSCR.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            If mrptCr.GetReport(10022, RptFileTypeEnum.rptFileA4PortraitFont10, True) Then
                mrptCr.m_Report.Database.Tables(0).SetDataSource(mTblRS)
                ' As in ShowBCL, a missing or mistyped text object in the template is ignored, so
                ' the data still prints.
                Try
                    CType(mrptCr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " As On Date " & WorkingDate
                    CType(mrptCr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = BranchCode & ", " & gBankName & ", " & gBranchState & ", " & gBranchCity
                    CType(mrptCr.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date " & Now.Date
                    CType(mrptCr.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = UserId & "/" & TerminalId
                Catch ex As Exception
                End Try
                blnData = True
            Else
                blnData = False
                Return Nothing
            End If
            Return mrptCr.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowShrCapital", "ShowShrCapital", True)
        Finally
            ' Finally clears and disposes both the source table and the formatted-line table on
            ' every exit path.
            If Not mTblSCR Is Nothing Then
                mTblSCR.Clear() : mTblSCR.Dispose() : mTblSCR = Nothing
            End If
            If Not mTblRS Is Nothing Then
                mTblRS.Clear() : mTblRS.Dispose() : mTblRS = Nothing
            End If
            If Not mDac Is Nothing Then
                mDac = Nothing
            End If
            If Not mrptCr Is Nothing Then
                mrptCr = Nothing
            End If
        End Try
    End Function
End Class
