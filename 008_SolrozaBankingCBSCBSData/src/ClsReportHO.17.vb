' Builds plain-text listings of customer type control records, delivery channel parameters, locker
' parameters and MICR transaction codes, and returns each one as a Crystal ReportDocument. Each
' Show method reads a parameter table through dControlPara.GetParaList, using a query from
' dbHelper.GetSelectQuery. It formats every record into fixed-width text lines and passes each
' line to StringToRs along with a two-column DtReport (RecordNo, RecordDetail). DtReport then
' becomes the data source of the first table of report 10022, loaded through clsCallReport, and
' the page header and footer text objects are filled from the caller's bank, branch, city, user
' and terminal values. GetNumStr supplies the right-aligned number columns, and the ByRef blndata
' flag tells the caller whether a report came back.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine


Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReportHO
    Inherits clsCommon


    ''' <summary>
    ''' Converts strNo to a number with Val, formats it without digit grouping, then left-pads it
    ''' with GetSpace to TotLen + 1 characters so numbers line up on the right. With
    ''' DigitAfterDecimal 0, a zero value becomes an empty string and prints as padding only.
    ''' Example: "1234.5" with 2 decimals and TotLen 10 gives "1234.50" (7 characters) preceded by
    ''' GetSpace(11 - 7 = 4).
    ''' </summary>
    Public Function GetNumStr(ByVal strNo As String, ByVal DigitAfterDecimal As Byte, ByVal TotLen As Byte) As String

        Dim strValue As String
        Dim Str As String
        If DigitAfterDecimal > 0 Then
            ' TriState.True keeps a leading zero before the decimal point (0.50, not .50), and
            ' TriState.False turns off group separators, so the width depends only on the digits.
            strValue = FormatNumber(Val(strNo), DigitAfterDecimal, TriState.True, TriState.UseDefault, TriState.False)
        Else
            ' Only the whole-number branch blanks zeros; when decimals are requested, zero still
            ' prints as 0.00 and so on.
            If Val(strNo) = 0 Then
                strValue = ""
            Else
                strValue = FormatNumber(Val(strNo), 0, TriState.True, TriState.UseDefault, TriState.False)
            End If
        End If
        ' The field width is TotLen + 1. A string exactly that long gets GetSpace(0), and a longer
        ' one is returned whole rather than cut, which pushes any later text on the line to the
        ' right.
        If (TotLen + 1) < FindLen(strValue) Then
            Str = strValue
        Else
            Str = GetSpace(TotLen + 1 - FindLen(strValue)) + strValue
        End If
        GetNumStr = Str
    End Function

    ''' <summary>
    ''' Lists customer type control records grouped by base type. Each base type gets a heading
    ''' framed by two '=' rule lines, followed by three lines per record: the description, the
    ''' series range, and the current series number with the create date. When mSelection is given,
    ''' it is placed inside an IN list on column mFldName. Returns Nothing with blndata False when
    ''' no lines were produced or the report could not be loaded.
    ''' </summary>
    Public Function ShowCustType(ByRef blndata As Boolean, _
                            ByVal mSelection As String, _
                            ByVal mFldName As String, _
                            ByVal lblHd As String, _
                            ByVal workingdate As Date, _
                            ByVal pblBankName As String, _
                            ByVal pblBranchName As String, _
                            ByVal pblCityName As String, _
                            ByVal pblUserName As String, _
                            ByVal pblTerminalID As Integer) As ReportDocument
        'Function To Show CUSTOMER TYPE CONTROL
        Dim mRow As Integer
        Dim I As Integer
        Dim rsTemp As DataRow
        Dim mBaseTyp As String
        Dim StrTemp As String
        Dim DrTmp() As DataRow
        Dim DtParameter As DataTable
        Dim mCriteria As String = ""
        Dim clsPara As New dControlPara
        Dim DtReport As New DataTable
        Dim RecordNo As Integer
        Dim clsReport As New clsCallReport
        Try

            DtReport.Columns.Add("RecordNo", GetType(Integer))
            DtReport.Columns.Add("RecordDetail", GetType(String))
            If mSelection <> "" Then
                mCriteria = " Where " & mFldName & " IN (" & mSelection & ")"
            End If
            ' The ORDER BY makes the grouping below work: records of one base type arrive
            ' together, so comparing each row's base type with the previous one is enough to
            ' detect a new group.
            DtParameter = clsPara.GetParaList(dbHelper.GetSelectQuery("CustomerTypeControl") & "  " & mCriteria & " Order By BaseType,Description")
            If Not IsNothing(DtParameter) Then
                If DtParameter.Rows.Count > 0 Then
                    For Each rsTemp In DtParameter.Rows
                        RecordNo = 0
                        ' StrTemp starts as Nothing, which VB compares equal to an empty string,
                        ' so the first row opens the first group. A later row with the same base
                        ' type as the current group is skipped, because that group's records were
                        ' already written in full through the Select below.
                        If StrTemp = "" Then
                            StrTemp = rsTemp!baseType
                        ElseIf StrTemp = rsTemp!baseType Then
                            Continue For
                        Else
                            StrTemp = rsTemp!baseType
                        End If
                        mBaseTyp = "Base Type : " & rsTemp!baseType
                        ' The heading is framed above and below by a rule of FindLen(mBaseTyp)
                        ' characters, made by replacing the spaces of GetSpace's result with '='.
                        StringToRs(DtReport, Replace(GetSpace(FindLen(mBaseTyp)), " ", "="))
                        StringToRs(DtReport, mBaseTyp)
                        StringToRs(DtReport, Replace(GetSpace(FindLen(mBaseTyp)), " ", "="))
                        RecordNo = 2
                        ' Fetches every record of the current base type from the already loaded
                        ' table, so each group is written once, in one pass, when its first row is
                        ' met in the outer loop.
                        DrTmp = DtParameter.Select("baseType =" & StrTemp)
                        For I = 0 To DrTmp.Length - 1
                            mBaseTyp = ""
                            ' Each record adds exactly three lines, even when fields are null: a
                            ' null field only drops its own text, which can leave a line empty.
                            ' The description is followed by GetSpace(55 - its length), filling
                            ' the field out to 55 characters.
                            If Not IsDBNull(DrTmp(I)("Description")) Then
                                mBaseTyp = "Description : " & DrTmp(I)("Description") & GetSpace((55 - FindLen(DrTmp(I)("Description") & "")))
                            End If
                            StringToRs(DtReport, mBaseTyp)
                            mBaseTyp = ""
                            If Not IsDBNull(DrTmp(I)("SeriesFrom")) Then
                                ' Series numbers go through GetNumStr with no decimals and TotLen
                                ' 10, so they are right-aligned in 11 characters and a zero prints
                                ' as padding only. The trailing GetSpace(5) separates the start
                                ' value from the end value on the same line.
                                mBaseTyp = "Start Series No.   : " & GetNumStr(DrTmp(I)("SeriesFrom") & "", 0, 10) & GetSpace(5)
                            End If
                            If Not IsDBNull(DrTmp(I)("SeriesTo")) Then
                                mBaseTyp = mBaseTyp & "End Series No. : " & GetNumStr(DrTmp(I)("SeriesTo") & "", 0, 10)
                            End If
                            StringToRs(DtReport, mBaseTyp)
                            mBaseTyp = ""
                            If Not IsDBNull(DrTmp(I)("CurrentSeriesNo")) Then
                                mBaseTyp = "Current Series No. : " & GetNumStr(DrTmp(I)("CurrentSeriesNo") & "", 0, 10) & GetSpace(5)
                            End If
                            If Not IsDBNull(DrTmp(I)("CreateDate")) Then
                                ' CreateDate is appended through VB's default date-to-string
                                ' conversion, so its format follows the current culture.
                                mBaseTyp = mBaseTyp & "Create Date    : " & DrTmp(I)("CreateDate")
                            End If
                            StringToRs(DtReport, mBaseTyp)
                        Next
                    Next
                End If

            End If
            ' An empty DtReport means no records matched, so the caller is told through blndata
            ' and no report is loaded.
            If DtReport.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            ' When GetReport returns False there is no template in m_Report to bind, so the method
            ' returns Nothing with blndata False.
            If clsReport.GetReport(10022, RptFileTypeEnum.Crystal, True) Then
                ' Binds the whole text listing, with its RecordNo and RecordDetail columns, to the
                ' first table of the loaded template.
                clsReport.m_Report.Database.Tables(0).SetDataSource(DtReport)
                ' The header and footer objects are looked up by name. If one is absent or is not
                ' a TextObject, the exception is swallowed and the assignments after it in this
                ' block are skipped, but the report is still returned with blndata True.
                Try


                    ' The title uses the passed workingdate while the footer uses the machine's
                    ' current date, so the two differ whenever the working date is not today.
                    CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " As On Date " & workingdate
                    CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName
                    CType(clsReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date " & Now.Date
                    CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID
                Catch ex As Exception
                End Try
            Else
                blndata = False
                Return Nothing
            End If
            blndata = True
            Return clsReport.m_Report
        Catch ex As Exception
            ' Any other failure is passed to LANVOVEXError with the method name and g_modName, and
            ' what it returns is thrown. In that case blndata keeps the value it had on entry.
            Throw LANVOVEXError(ex, "ShowCustType", g_modName, True)
        Finally
            ' Finally runs on every exit path, including the early returns above: it clears and
            ' disposes the working tables and drops the local references.
            If DtParameter IsNot Nothing Then
                DtParameter.Clear()
                DtParameter.Dispose()
                DtParameter = Nothing
            End If
            If clsPara IsNot Nothing Then
                clsPara = Nothing
            End If
            If rsTemp IsNot Nothing Then
                rsTemp = Nothing
            End If
            If DtReport IsNot Nothing Then
                DtReport.Clear()
                DtReport.Dispose()
                DtReport = Nothing
            End If
            If clsReport IsNot Nothing Then
                clsReport = Nothing
            End If
            If DrTmp IsNot Nothing Then
                DrTmp = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes seven label lines per delivery channel parameter row: the DD issue GL account,
    ''' crossing, schedule type and commission pattern, then the pay order GL account, crossing and
    ''' commission pattern. mSelection and mFldName are not used here; the DelChnlParameters query
    ''' runs as returned, with no filter or sort added.
    ''' </summary>
    Public Function ShowDeliveryChallan(ByRef blndata As Boolean, _
                            ByVal mSelection As String, _
                            ByVal mFldName As String, _
                            ByVal lblHd As String, _
                            ByVal workingdate As Date, _
                            ByVal pblBankName As String, _
                            ByVal pblBranchName As String, _
                            ByVal pblCityName As String, _
                            ByVal pblUserName As String, _
                            ByVal pblTerminalID As Integer) As ReportDocument
        'Function To Show Delivery Channel Parameters
        Dim mRow As Integer
        Dim I As Integer
        Dim rsTemp As DataRow
        Dim mBaseTyp As String
        Dim StrTemp As String
        Dim DrTmp() As DataRow
        Dim DtParameter As DataTable
        Dim clsPara As New dControlPara
        Dim DtReport As New DataTable
        Dim RecordNo As Integer
        Dim clsReport As New clsCallReport
        Try

            DtReport.Columns.Add("RecordNo", GetType(Integer))
            DtReport.Columns.Add("RecordDetail", GetType(String))
            DtParameter = clsPara.GetParaList(dbHelper.GetSelectQuery("DelChnlParameters"))
            If Not IsNothing(DtParameter) Then
                If DtParameter.Rows.Count > 0 Then
                    For Each rsTemp In DtParameter.Rows
                        ' Labels are padded to a common width so the colons line up in the
                        ' listing; a null field leaves the text after the colon empty.
                        mBaseTyp = "DD Issue Gl A/c No           : " & rsTemp!DDIssuAcno & ""
                        StringToRs(DtReport, mBaseTyp)
                        mBaseTyp = "DD Crossing                  : " & rsTemp!DDCrossing & ""
                        StringToRs(DtReport, mBaseTyp)
                        mBaseTyp = "DD Schedule Type             : " & rsTemp!DDSchdType & ""
                        StringToRs(DtReport, mBaseTyp)
                        mBaseTyp = "DD Commission Pattern        : " & rsTemp!DDCommPattern & ""
                        StringToRs(DtReport, mBaseTyp)
                        mBaseTyp = "Pay Order GL A/c No.         : " & rsTemp!POIssuAcNo & ""
                        StringToRs(DtReport, mBaseTyp)
                        mBaseTyp = "Pay Order Crossing           : " & rsTemp!POCrossing & ""
                        StringToRs(DtReport, mBaseTyp)
                        mBaseTyp = "Pay Order Commission Pattern : " & rsTemp!POCommPattern & ""
                        StringToRs(DtReport, mBaseTyp)
                    Next
                End If

            End If

            ' Only the row count of DtReport decides the outcome: no parameter rows means no
            ' lines, which means Nothing with blndata False.
            If DtReport.Rows.Count > 0 Then
                If clsReport.GetReport(10022, RptFileTypeEnum.Crystal, True) Then
                    clsReport.m_Report.Database.Tables(0).SetDataSource(DtReport)
                    Try


                        CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " As On Date " & workingdate
                        CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName
                        CType(clsReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date " & Now.Date
                        CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID


                    Catch ex As Exception
                    End Try
                Else
                    blndata = False
                    Return Nothing
                End If
                blndata = True
                Return clsReport.m_Report
            Else
                blndata = False
                Return Nothing
            End If
        Catch ex As Exception
            ' Errors are wrapped and rethrown exactly as in ShowCustType, tagged with this
            ' method's name.
            Throw LANVOVEXError(ex, "ShowDeliveryChallan", g_modName, True)
        Finally
            ' Runs on every exit, disposing the fetched and built tables whether a report was
            ' returned or not.
            If DtParameter IsNot Nothing Then
                DtParameter.Clear()
                DtParameter.Dispose()
                DtParameter = Nothing
            End If
            If clsPara IsNot Nothing Then
                clsPara = Nothing
            End If
            If rsTemp IsNot Nothing Then
                rsTemp = Nothing
            End If
            If DtReport IsNot Nothing Then
                DtReport.Clear()
                DtReport.Dispose()
                DtReport = Nothing
            End If
            If clsReport IsNot Nothing Then
                clsReport = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes four lines per locker parameter row: the GL rent appropriation account, the PL rent
    ''' received account, the rent round-off amount and the swap key setting. mSelection and
    ''' mfldname are ignored, and the LockerParameter query runs as returned.
    ''' </summary>
    Public Function ShowLocker(ByRef blndata As Boolean, _
                           ByVal mSelection As String, _
                           ByVal mfldname As String, _
                           ByVal lblHd As String, _
                           ByVal workingdate As Date, _
                           ByVal pblBankName As String, _
                           ByVal pblBranchName As String, _
                           ByVal pblCityName As String, _
                           ByVal pblUserName As String, _
                           ByVal pblTerminalID As Integer) As ReportDocument
        'Function To Show Locker Parameter 
        Dim rsTemp As DataRow
        Dim DtParameter As DataTable
        Dim mBaseTyp As String
        Dim clsPara As New dControlPara
        Dim DtReport As New DataTable
        Dim RecordNo As Integer
        Dim clsReport As New clsCallReport
        Try

            DtReport.Columns.Add("RecordNo", GetType(Integer))
            DtReport.Columns.Add("RecordDetail", GetType(String))
            DtParameter = clsPara.GetParaList(dbHelper.GetSelectQuery("LockerParameter"))
            If Not IsNothing(DtParameter) Then
                If DtParameter.Rows.Count > 0 Then
                    For Each rsTemp In DtParameter.Rows
                        mBaseTyp = "GL Rent Appropriation A/c No : " & rsTemp!GLAccountNumber & ""
                        StringToRs(DtReport, mBaseTyp)
                        mBaseTyp = "PL Rent Received A/c No      : " & rsTemp!PLAccountNumber & ""
                        StringToRs(DtReport, mBaseTyp)
                        ' RentRoundOff is printed through the field's own string conversion, not
                        ' through GetNumStr, so it is neither right-aligned nor blanked when zero.
                        mBaseTyp = "Rent Round Off Amount        : " & rsTemp!RentRoundOff & ""
                        StringToRs(DtReport, mBaseTyp)
                        mBaseTyp = "Swap Key ?                   : " & rsTemp!Swapkey & ""
                        StringToRs(DtReport, mBaseTyp)
                    Next
                End If

            End If

            ' With no locker parameter rows, nothing was written and the method returns Nothing
            ' with blndata False.
            If DtReport.Rows.Count > 0 Then

                If clsReport.GetReport(10022, RptFileTypeEnum.Crystal, True) Then
                    clsReport.m_Report.Database.Tables(0).SetDataSource(DtReport)
                    Try


                        CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " As On Date " & workingdate
                        CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName
                        CType(clsReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date " & Now.Date
                        CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID


                    Catch ex As Exception
                    End Try
                Else
                    blndata = False
                    Return Nothing
                End If
                blndata = True
                Return clsReport.m_Report
            Else
                blndata = False
                Return Nothing
            End If
        Catch ex As Exception
            ' Wrapped and rethrown through LANVOVEXError with this method's name; blndata is not
            ' changed on this path.
            Throw LANVOVEXError(ex, "ShowLocker", g_modName, True)
        Finally
            If DtParameter IsNot Nothing Then
                DtParameter.Clear()
                DtParameter.Dispose()
                DtParameter = Nothing
            End If
            If clsPara IsNot Nothing Then
                clsPara = Nothing
            End If
            If rsTemp IsNot Nothing Then
                rsTemp = Nothing
            End If
            If DtReport IsNot Nothing Then
                DtReport.Clear()
                DtReport.Dispose()
                DtReport = Nothing
            End If
            If clsReport IsNot Nothing Then
                clsReport = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Lists MICR transaction codes as one table: a heading framed by '=' rules, then one
    ''' fixed-width line per code with its transaction code, description and inward clearing by
    ''' service branch value. When mSelection is given, it filters column mfldname, and rows come
    ''' sorted by TrnCode and then Description.
    ''' </summary>
    Public Function ShowMICR(ByRef blndata As Boolean, _
                        ByVal mSelection As String, _
                        ByVal mfldname As String, _
                        ByVal lblHd As String, _
                        ByVal workingdate As Date, _
                        ByVal pblBankName As String, _
                        ByVal pblBranchName As String, _
                        ByVal pblCityName As String, _
                        ByVal pblUserName As String, _
                        ByVal pblTerminalID As Integer) As ReportDocument
        'Function To Show MICR Transactions
        Dim mRow As Integer
        Dim rsTemp As DataRow
        Dim mBaseTyp As String
        Dim DtParameter As DataTable
        Dim mCriteria As String = ""
        Dim clsPara As New dControlPara
        Dim DtReport As New DataTable
        Dim RecordNo As Integer
        Dim clsReport As New clsCallReport
        Try

            DtReport.Columns.Add("RecordNo", GetType(Integer))
            DtReport.Columns.Add("RecordDetail", GetType(String))
            If mSelection <> "" Then
                mCriteria = " Where " & mfldname & " IN (" & mSelection & ")"
            End If
            DtParameter = clsPara.GetParaList(dbHelper.GetSelectQuery("MICRTransactionCode") & "  " & mCriteria & " Order By TrnCode,Description")
            With DtParameter
                RecordNo = 0
                ' The heading and its two rule lines are written before the fetched data is
                ' checked, so DtReport always holds at least three rows; that is why the later
                ' test looks at DtParameter instead.
                mBaseTyp = "Base Type" & GetSpace(2) & "Description" & GetSpace(44) & "Inward Clg. By Service Branch"
                StringToRs(DtReport, Replace(GetSpace(FindLen(mBaseTyp)), " ", "="))
                StringToRs(DtReport, mBaseTyp)
                StringToRs(DtReport, Replace(GetSpace(FindLen(mBaseTyp)), " ", "="))
                If Not IsNothing(DtParameter) Then
                    If DtParameter.Rows.Count > 0 Then
                        For Each rsTemp In DtParameter.Rows
                            ' TrnCode is right-aligned by GetNumStr with TotLen 8, so it fills 9
                            ' characters and a zero code prints as blanks. Two spaces follow, then
                            ' the description plus GetSpace(56 - its length), then the inward
                            ' clearing value. Example: code 45 becomes 7 pad characters and "45",
                            ' so every description starts at the same column.
                            mBaseTyp = GetNumStr(rsTemp!TrnCode & "", 0, 8) & GetSpace(2) & rsTemp!Description & GetSpace((56 - FindLen(rsTemp!Description & ""))) & rsTemp!InwdClgByServiceBr & ""
                            StringToRs(DtReport, mBaseTyp)

                        Next
                    End If
                End If
            End With
            ' Tests the fetched rows rather than DtReport, because the heading lines are always
            ' present. With no matching codes, the report is not loaded and blndata is False.
            If Not IsNothing(DtParameter) AndAlso DtParameter.Rows.Count > 0 Then
                If clsReport.GetReport(10022, RptFileTypeEnum.Crystal, True) Then
                    clsReport.m_Report.Database.Tables(0).SetDataSource(DtReport)
                    Try


                        CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd & " As On Date " & workingdate
                        CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName
                        CType(clsReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date " & Now.Date
                        CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID

                    Catch ex As Exception
                    End Try
                Else
                    blndata = False
                    Return Nothing
                End If
                blndata = True
                Return clsReport.m_Report
            Else
                blndata = False
                Return Nothing
            End If

        Catch ex As Exception
            ' Wrapped and rethrown through LANVOVEXError with this method's name.
            Throw LANVOVEXError(ex, "ShowMICR", g_modName, True)
        Finally
            ' Runs on every exit, so the tables are cleared and disposed after the report
            ' reference has already been handed back to the caller.
            If DtParameter IsNot Nothing Then
                DtParameter.Clear()
                DtParameter.Dispose()
                DtParameter = Nothing
            End If
            If clsPara IsNot Nothing Then
                clsPara = Nothing
            End If
            If rsTemp IsNot Nothing Then
                rsTemp = Nothing
            End If
            If DtReport IsNot Nothing Then
                DtReport.Clear()
                DtReport.Dispose()
                DtReport = Nothing
            End If
            If clsReport IsNot Nothing Then
                clsReport = Nothing
            End If
        End Try
    End Function

End Class
