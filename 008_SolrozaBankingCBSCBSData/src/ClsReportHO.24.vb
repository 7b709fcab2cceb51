' Builds Crystal Reports documents that list head-office rate and tax patterns, plus a report of
' branch cash positions. Most Show* methods follow one path. They add an optional IN filter on a
' column named by the caller, fetch a DataTable through dControlPara.GetParaList and load a
' template with clsCallReport.GetReport. They then bind the table to the template's first database
' table and write the title, branch, system date and user/terminal text objects. The ByRef blnData
' flag reports whether a document was produced; when it ends False the function returns Nothing.
' ShowVatPat first turns each row into a fixed-width text line, while GetHOCashPossOfBrnch binds
' tables already prepared by the caller to a main report and one subreport.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.data
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Lists FLDSIQ rate patterns with a readable type label, filtered by mSelection on column
    ''' mFldName. It returns the bound report, or Nothing with blnData False when no rows match or
    ''' the template cannot be loaded.
    ''' </summary>
    Public Function ShowFLDSQI(ByRef blnData As Boolean, ByVal mSelection As String, ByVal mFldName As String, ByVal lblHd As String, ByVal BranchCode As Integer, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As Crystaldecisions.CrystalReports.Engine.ReportDocument
        Dim cControlPara As dControlPara
        Dim rsControlTable As New System.Data.DataTable
        Dim mCond As String = ""
        Dim mSQLStmt As String
        mSQLStmt = String.Empty
        Dim mDr() As DataRow
        Dim rsCon As New DataTable
        Dim rptRate As clsCallReport
        rptRate = New clsCallReport
        Try

            cControlPara = New dControlPara

            ' mSelection is pasted into the SQL as is, so it must already be a valid value list;
            ' for example mFldName "A.FLDSIQType" and mSelection "1,3" give " WHERE A.FLDSIQType
            ' IN (1,3)". An empty string leaves the query unfiltered.
            If mSelection <> "" Then
                mCond = " WHERE " & mFldName & " IN (" & mSelection & ")"
            End If

            ' The CASE maps type codes 1 to 5 to labels in FLDSIQDescr; any other code yields NULL
            ' there, but the row is still listed and the rows are sorted by the raw type code.
            mSQLStmt = "select  case when fldsiqtype = 1 then 'Limit Rate' " & _
                        " when fldsiqtype = 2 then 'Doc.  Rate' " & _
                         " when fldsiqtype = 3 then 'Security  Rate' " & _
                         " when fldsiqtype = 4 then 'Insurance Rate' " & _
                         " when fldsiqtype = 5 then 'QIS Rate' end as FLDSIQDescr ,A.* " & _
                         " from FLDSIQRatePattern A " & mCond & " Order By A.FLDSIQType"
            ' The statement is logged before it runs, so a failing query can still be traced from
            ' the log.
            AddToLog("ShowFLDSQI", mSQLStmt)
            rsControlTable = cControlPara.GetParaList(mSQLStmt)

            ' When nothing matches, the method stops before any template is loaded; Exit Function
            ' leaves the return value as Nothing, so callers must check blnData before using the
            ' result.
            If rsControlTable.Rows.Count <= 0 Then
                blnData = False
                Exit Function
            End If
            ' Only a True result from GetReport lets the method touch m_Report; on False the
            ' caller gets blnData False and Nothing.
            If rptRate.GetReport(enumRptName.RptFLDSIQPat, Enums.EnumClass.RptFileTypeEnum.BaseReport, True) = True Then
                ' The query's columns become the data of the template's first table, so renaming
                ' or dropping a selected column changes what the report fields can show.
                rptRate.m_Report.Database.Tables(0).SetDataSource(rsControlTable)
                ' Errors while setting the header texts are swallowed so that a template missing
                ' one of these objects still produces a report; the assignments after the failing
                ' one are then skipped.
                Try
                    ' WorkingDate is joined into the title using the current culture's default
                    ' date-to-string conversion, not a fixed format.
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = lblHd & " As On Date " & WorkingDate
                    ' The branch line mixes the BranchCode argument with the shared gBankName,
                    ' gBranchState and gBranchCity values, which must be set before this call.
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBr"), TextObject).Text = BranchCode & ", " & gBankName & ", " & gBranchState & ", " & gBranchCity
                    ' Unlike the title, the footer uses the machine clock, so it shows the date
                    ' the report was built rather than the business date.
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date " & Now.Date
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = UserId & "/" & TerminalId
                Catch ex As Exception

                End Try
                blnData = True
            Else
                blnData = False
                Exit Function
            End If

            ' Return works out m_Report before the Finally block runs, so clearing rptRate below
            ' only drops the local reference and the caller still receives the document.
            Return rptRate.m_Report

        Catch ex As Exception
            ' Any failure, including one from GetParaList or GetReport, is wrapped by
            ' LANVOVEXError with the method name and module name and then rethrown, so callers see
            ' a single error type from these methods.
            Throw LANVOVEXError(ex, "ShowFLDSQI", g_modName, True)
        Finally
            ' Finally runs on every exit, including the early Exit Function paths, and releases
            ' the fetched table and the local objects.
            If rsControlTable IsNot Nothing Then
                rsControlTable.Clear()
                rsControlTable.Dispose()
                rsControlTable = Nothing
            End If
            If Not cControlPara Is Nothing Then
                cControlPara = Nothing
            End If
            If rsCon IsNot Nothing Then
                rsCon.Clear()
                rsCon.Dispose()
                rsCon = Nothing
            End If
            If mDr IsNot Nothing Then
                mDr = Nothing
            End If
            If rptRate IsNot Nothing Then
                rptRate = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists income-tax rate patterns ordered by ITAXNo, with the same filter, empty-result and
    ''' header handling as ShowFLDSQI but without logging the statement.
    ''' </summary>
    Public Function ShowITRate(ByRef blnData As Boolean, ByVal mSelection As String, ByVal mFldName As String, ByVal lblHd As String, ByVal BranchCode As Integer, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As Crystaldecisions.CrystalReports.Engine.ReportDocument
        Dim cControlPara As dControlPara
        Dim rsControlTable As New System.Data.DataTable
        Dim mCond As String = ""
        Dim mSQLStmt As String
        mSQLStmt = String.Empty
        Dim mDr() As DataRow
        Dim rsCon As New DataTable
        Dim rptRate As clsCallReport
        rptRate = New clsCallReport
        Try

            cControlPara = New dControlPara


            If mSelection <> "" Then
                mCond = " WHERE " & mFldName & " IN (" & mSelection & ")"
            End If

            ' mCond starts with a space, so it can follow the alias "A" directly; the filter
            ' column should be named against that alias or unqualified.
            mSQLStmt = "select A.* from ITaxRatePattern A" & mCond & " Order By A.ITAXNo"

            rsControlTable = cControlPara.GetParaList(mSQLStmt)

            If rsControlTable.Rows.Count <= 0 Then
                blnData = False
                Exit Function
            End If
            If rptRate.GetReport(enumRptName.RptITRatePat, Enums.EnumClass.RptFileTypeEnum.BaseReport, True) = True Then
                rptRate.m_Report.Database.Tables(0).SetDataSource(rsControlTable)
                Try
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = lblHd & " As On Date " & WorkingDate
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBr"), TextObject).Text = BranchCode & ", " & gBankName & ", " & gBranchState & ", " & gBranchCity
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date " & Now.Date
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = UserId & "/" & TerminalId
                Catch ex As Exception

                End Try
                blnData = True
            Else
                blnData = False
                Exit Function
            End If

            Return rptRate.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowITRate", g_modName, True)
        Finally
            If rsControlTable IsNot Nothing Then
                rsControlTable.Clear()
                rsControlTable.Dispose()
                rsControlTable = Nothing
            End If
            If Not cControlPara Is Nothing Then
                cControlPara = Nothing
            End If
            If rsCon IsNot Nothing Then
                rsCon.Clear()
                rsCon.Dispose()
                rsCon = Nothing
            End If
            If mDr IsNot Nothing Then
                mDr = Nothing
            End If
            If rptRate IsNot Nothing Then
                rptRate = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists fixed-deposit interest rates joined to their pattern description. It can also filter
    ''' by effective date when both optional dates are given.
    ''' </summary>
    Public Function ShowTDRate(ByRef blnData As Boolean, ByVal mSelection As String, ByVal mFldName As String, ByVal lblHd As String, ByVal BranchCode As Integer, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, Optional ByVal fromEffDate As Date = #12:00:00 AM#, Optional ByVal toEffDate As Date = #12:00:00 AM#) As Crystaldecisions.CrystalReports.Engine.ReportDocument
        Dim cControlPara As dControlPara
        Dim rsControlTable As New System.Data.DataTable
        Dim mCond As String = ""
        Dim mSQLStmt As String
        mSQLStmt = String.Empty
        Dim mDr() As DataRow
        Dim rsCon As New DataTable
        Dim rptRate As clsCallReport
        Dim FromDate As String = ""
        rptRate = New clsCallReport

        Try

            cControlPara = New dControlPara

            FromDate = ""


            If mSelection <> "" Then
                ' The filter is joined with AND here because the base query already has a WHERE
                ' clause holding the join condition.
                mCond = " AND " & mFldName & " IN (" & mSelection & ")"
            End If

            ' Both dates must be later than the default midnight value; if only one is supplied,
            ' no date filter is applied at all.
            If fromEffDate > #12:00:00 AM# AndAlso toEffDate > #12:00:00 AM# Then
                ' BETWEEN includes both ends, so rates taking effect exactly on fromEffDate or
                ' toEffDate are listed. Each date is formatted by GetDateStringForSQL and quoted.
                mCond = mCond & " and A.EffectiveDate between '" & GetDateStringForSQL(fromEffDate, False) & "' and '" & GetDateStringForSQL(toEffDate, False) & "'"
            End If

            ' Sorting by pattern and then effective date lists each pattern's rate history in time
            ' order.
            mSQLStmt = "select A.*,B.Descr from FDInterestRate A,FDRatePattern B Where A.PatternNumber=B.Code " & mCond & " Order By A.PatternNumber,A.EffectiveDate"
            rsControlTable = cControlPara.GetParaList(mSQLStmt)

            If rsControlTable.Rows.Count <= 0 Then
                blnData = False
                Exit Function
            End If
            If rptRate.GetReport(enumRptName.RptTDRatePat, Enums.EnumClass.RptFileTypeEnum.BaseReport, True) = True Then
                rptRate.m_Report.Database.Tables(0).SetDataSource(rsControlTable)
                Try
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = lblHd & " As On Date " & WorkingDate
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBr"), TextObject).Text = BranchCode & ", " & gBankName & ", " & gBranchState & ", " & gBranchCity
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date " & Now.Date
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = UserId & "/" & TerminalId
                Catch ex As Exception

                End Try
                blnData = True
            Else
                blnData = False
                Exit Function
            End If

            Return rptRate.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowTDRate", g_modName, True)
        Finally
            If rsControlTable IsNot Nothing Then
                rsControlTable.Clear()
                rsControlTable.Dispose()
                rsControlTable = Nothing
            End If
            If Not cControlPara Is Nothing Then
                cControlPara = Nothing
            End If
            If rsCon IsNot Nothing Then
                rsCon.Clear()
                rsCon.Dispose()
                rsCon = Nothing
            End If
            If mDr IsNot Nothing Then
                mDr = Nothing
            End If
            If rptRate IsNot Nothing Then
                rptRate = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists credit rate patterns ordered by Code, using the select statement that dbHelper
    ''' generates for the table instead of a hand-written one.
    ''' </summary>
    Public Function ShowCrPattern(ByRef blnData As Boolean, ByVal mSelection As String, ByVal mFldName As String, ByVal lblHd As String, ByVal BranchCode As Integer, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As Crystaldecisions.CrystalReports.Engine.ReportDocument
        Dim cControlPara As dControlPara
        Dim rsControlTable As New System.Data.DataTable
        Dim mCond As String = ""
        Dim mSQLStmt As String
        mSQLStmt = String.Empty
        Dim mDr() As DataRow
        Dim rsCon As New DataTable
        Dim rptRate As clsCallReport
        Dim FromDate As String = ""
        rptRate = New clsCallReport

        Try

            cControlPara = New dControlPara

            FromDate = ""


            If mSelection <> "" Then
                mCond = " WHERE " & mFldName & " IN (" & mSelection & ")"
            End If

            ' Because mCond begins with WHERE, this relies on the generated select having no WHERE
            ' clause of its own.
            mSQLStmt = dbHelper.GetSelectQuery("creditratepattern") & "  " & mCond & " Order By Code"

            rsControlTable = cControlPara.GetParaList(mSQLStmt)

            If rsControlTable.Rows.Count <= 0 Then
                blnData = False
                Exit Function
            End If
            If rptRate.GetReport(enumRptName.RptCrREC, Enums.EnumClass.RptFileTypeEnum.BaseReport, True) = True Then
                rptRate.m_Report.Database.Tables(0).SetDataSource(rsControlTable)
                Try
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = lblHd & " As On Date " & WorkingDate
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBr"), TextObject).Text = BranchCode & ", " & gBankName & ", " & gBranchState & ", " & gBranchCity
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date " & Now.Date
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = UserId & "/" & TerminalId
                Catch ex As Exception

                End Try
                blnData = True
            Else
                blnData = False
                Exit Function
            End If

            Return rptRate.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowCrPattern", g_modName, True)
        Finally
            If rsControlTable IsNot Nothing Then
                rsControlTable.Clear()
                rsControlTable.Dispose()
                rsControlTable = Nothing
            End If
            If Not cControlPara Is Nothing Then
                cControlPara = Nothing
            End If
            If rsCon IsNot Nothing Then
                rsCon.Clear()
                rsCon.Dispose()
                rsCon = Nothing
            End If
            If mDr IsNot Nothing Then
                mDr = Nothing
            End If
            If rptRate IsNot Nothing Then
                rptRate = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists other-payment tax patterns ordered by PatternNo. It follows the same fetch, bind and
    ''' header steps as the other pattern reports.
    ''' </summary>
    Public Function ShowTax(ByRef blnData As Boolean, ByVal mSelection As String, ByVal mFldName As String, ByVal lblHd As String, ByVal BranchCode As Integer, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As Crystaldecisions.CrystalReports.Engine.ReportDocument
        Dim cControlPara As dControlPara
        Dim rsControlTable As New System.Data.DataTable
        Dim mCond As String = ""
        Dim mSQLStmt As String
        Dim rsCon As New DataTable
        Dim rptRate As clsCallReport
        rptRate = New clsCallReport

        Try

            cControlPara = New dControlPara


            If mSelection <> "" Then
                mCond = " WHERE " & mFldName & " IN (" & mSelection & ")"
            End If

            ' As in ShowCrPattern, the optional WHERE from mCond is appended straight after the
            ' generated select for the table.
            mSQLStmt = dbHelper.GetSelectQuery("OthPayTaxPattern") & "  " & mCond & " Order By PatternNo"

            rsControlTable = cControlPara.GetParaList(mSQLStmt)

            If rsControlTable.Rows.Count <= 0 Then
                blnData = False
                Exit Function
            End If
            If rptRate.GetReport(enumRptName.RptTaxPatt, Enums.EnumClass.RptFileTypeEnum.BaseReport, True) = True Then
                rptRate.m_Report.Database.Tables(0).SetDataSource(rsControlTable)
                Try
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = lblHd & " As On Date " & WorkingDate
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBr"), TextObject).Text = BranchCode & ", " & gBankName & ", " & gBranchState & ", " & gBranchCity
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date " & Now.Date
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = UserId & "/" & TerminalId
                Catch ex As Exception

                End Try
                blnData = True
            Else
                blnData = False
                Exit Function
            End If

            Return rptRate.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowTax", g_modName, True)
        Finally
            If rsControlTable IsNot Nothing Then
                rsControlTable.Clear()
                rsControlTable.Dispose()
                rsControlTable = Nothing
            End If
            If Not cControlPara Is Nothing Then
                cControlPara = Nothing
            End If
            If rsCon IsNot Nothing Then
                rsCon.Clear()
                rsCon.Dispose()
                rsCon = Nothing
            End If
            If rptRate IsNot Nothing Then
                rptRate = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Prints VAT patterns as preformatted text lines. Each row is turned into one fixed-width
    ''' string, and the report is bound to a two-column table of numbered lines instead of the raw
    ''' query result.
    ''' </summary>
    Public Function ShowVatPat(ByRef blnData As Boolean, ByVal mSelection As String, ByVal mFldName As String, ByVal lblHd As String, ByVal BranchCode As Integer, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As Crystaldecisions.CrystalReports.Engine.ReportDocument
        Dim cControlPara As dControlPara
        Dim rsControlTable As New System.Data.DataTable
        Dim mCond As String = ""
        Dim mRowCnt As Long
        Dim mINdx As Short
        Dim mStr As String
        Dim rsRpt As New System.Data.DataTable
        Dim rptRate As clsCallReport
        rptRate = New clsCallReport

        Try
            cControlPara = New dControlPara


            If mSelection <> "" Then
                mCond = " WHERE " & mFldName & " IN (" & mSelection & ")"
            End If

            rsControlTable = cControlPara.GetParaList(dbHelper.GetSelectQuery("VATPattern") & "  " & mCond & " Order By PatternNo")

            ' rsRpt is the table the template reads; StringToRs adds each line to it, and the
            ' column names must match what the VAT template expects.
            rsRpt.Columns.Add("RecordNo", GetType(Integer))
            rsRpt.Columns.Add("RecordDetail", GetType(String))

            With rsControlTable
                mINdx = 0

                ' A 132-character rule of '=' is made by replacing every space of GetSpace(132).
                mStr = VB.Replace(GetSpace(132), " ", "=")

                StringToRs(rsRpt, mStr)

                ' The heading text is spaced by hand to sit over the columns that the row lines
                ' below produce.
                mStr = "Pattern No Description                                                               Effective From To                  Limit   Rate"

                StringToRs(rsRpt, mStr)

                mStr = VB.Replace(GetSpace(132), " ", "=")

                StringToRs(rsRpt, mStr)

                For mRowCnt = 0 To rsControlTable.Rows.Count - 1
                    ' Each column is padded so the next one starts at a fixed place. For example,
                    ' a 30-character description gets 44 trailing spaces, so the dates always
                    ' begin after 74 description characters. "& """ turns null column values into
                    ' empty text before formatting.
                    mStr = GetNumStr(rsControlTable.Rows(mRowCnt).Item("PATTERNNO") & "", 0, 9) & GetSpace(1) & _
                    rsControlTable.Rows(mRowCnt).Item("PatternDesc") & _
                    GetSpace(74 - FindLen(rsControlTable.Rows(mRowCnt).Item("PatternDesc") & "")) & _
                    GetDate(rsControlTable.Rows(mRowCnt).Item("EffectiveFrom") & "") & GetSpace(5) & _
                    GetDate(rsControlTable.Rows(mRowCnt).Item("EffectiveTo") & "") & _
                    GetNumStr(rsControlTable.Rows(mRowCnt).Item("Limit") & "", 2, 14) & _
                    GetNumStr(rsControlTable.Rows(mRowCnt).Item("Rate") & "", 2, 6)


                    StringToRs(rsRpt, mStr)
                Next mRowCnt


            End With

            ' This check comes after the lines are built, so with no rows the header lines exist
            ' but are discarded, and the caller gets blnData False and Nothing.
            If rsControlTable.Rows.Count <= 0 Then
                blnData = False
                Exit Function
            End If
            If rptRate.GetReport(enumRptName.VATPattern, Enums.EnumClass.RptFileTypeEnum.BaseReport, True) = True Then

                ' The formatted line table, not the raw pattern table, becomes the report data.
                rptRate.m_Report.Database.Tables(0).SetDataSource(rsRpt)

                Try

                    ' This template names its objects differently (ReportTitle, Text1, txtDate),
                    ' so these names cannot be swapped with the ones the other pattern reports
                    ' use.
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " As On Date " & WorkingDate
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = BranchCode & ", " & gBankName & ", " & gBranchState & ", " & gBranchCity
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date " & Now.Date
                    CType(rptRate.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = UserId & "/" & TerminalId

                Catch ex As Exception

                End Try
                blnData = True
            Else
                blnData = False
                Exit Function
            End If

            Return rptRate.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowVatPat", g_modName, True)
        Finally
            If rsControlTable IsNot Nothing Then
                rsControlTable.Clear()
                rsControlTable.Dispose()
                rsControlTable = Nothing
            End If
            If Not cControlPara Is Nothing Then
                cControlPara = Nothing
            End If
            ' rsRpt is released here along with the fetched table on every exit path.
            If rsRpt IsNot Nothing Then
                rsRpt.Clear()
                rsRpt.Dispose()
                rsRpt = Nothing
            End If
            If rptRate IsNot Nothing Then
                rptRate = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the head-office cash position report from two tables that the caller has already
    ''' filled: Dt feeds the main report and dtChild feeds the currency detail subreport. There is
    ''' no blnData flag here, and m_Report is returned whether or not GetReport succeeded.
    ''' </summary>
    Public Function GetHOCashPossOfBrnch(ByVal Dt As DataTable, ByVal dtChild As DataTable, ByVal mBranchCode As Long, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As Crystaldecisions.CrystalReports.Engine.ReportDocument
        Dim strDodDate, strFromDate As String
        strDodDate = ""
        strFromDate = ""
        Dim rsTmp As New DataTable
        Dim rptCnsl As clsCallReport
        rptCnsl = New clsCallReport


        Try

            If rptCnsl.GetReport(enumRptName.RptHoCashPos, Enums.EnumClass.RptFileTypeEnum.BaseReport, True) = True Then

                rptCnsl.m_Report.Database.Tables(0).SetDataSource(Dt)
                ' The subreport is found by its embedded name, so renaming it in the template
                ' stops dtChild from being bound.
                rptCnsl.m_Report.OpenSubreport("CashPositionBrCurrDet.rpt").Database.Tables(0).SetDataSource(dtChild)

                Try

                    ' The bank heading comes from the shared gStrRepHeader, not from the branch
                    ' values used by the pattern reports.
                    CType(rptCnsl.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankTitle"), TextObject).Text = gStrRepHeader
                    ' The "dd/MMM/yyyy" format gives a two-digit day, a month abbreviation from
                    ' the current culture and a four-digit year.
                    CType(rptCnsl.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRptTitle"), TextObject).Text = "Cash Position Of All The Branches On " & WorkingDate.ToString("dd/MMM/yyyy")
                    CType(rptCnsl.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtWorkingDate"), TextObject).Text = WorkingDate.ToString("dd/MMM/yyyy")
                    CType(rptCnsl.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                Catch ex As Exception

                End Try

            End If

            Return rptCnsl.m_Report


        Catch ex As Exception
            ' As in the other methods, failures are wrapped by LANVOVEXError and rethrown with
            ' this method's name.
            Throw LANVOVEXError(ex, "GetHOCashPossOfBrnch", g_modName, True)
        Finally
            If rsTmp Is Nothing = False Then
                rsTmp.Clear()
                rsTmp.Dispose()
                rsTmp = Nothing
            End If

            If rptCnsl Is Nothing = False Then
                rptCnsl = Nothing
            End If


        End Try
    End Function

End Class
