' Builds four master-data listings as fixed-width text lines and shows each through a Crystal
' report: banks with branch and address, government heads, government sub-heads grouped under
' their head, and utility service types. Each report method follows the same path. It adds an
' optional IN filter, runs the query through dControlPara.GetParaList, and writes header lines
' plus lines per record with StringToRs into a two-column DataTable. It then loads layout 10022
' through clsCallReport.GetReport and binds it to that table. The ByRef blndata flag is set True
' when a report is returned, and False with a Nothing result when no lines were written or the
' layout failed to load.
Imports Solroza.Banking.CBS.DBCommand
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.OracleClient


Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Writes two to four lines per bank, then a blank line. The first line holds the code, bank
    ''' name and Address1. The second holds the branch name and the first of the remaining address
    ''' parts. Any leftover address parts go on extra lines under the address column.
    ''' </summary>
    Public Function ShowBillBank(ByRef blndata As Boolean, _
                             ByVal mStTableName As String, _
                             ByVal mSelection As String, _
                             ByVal mfldname As String, _
                             ByVal lblHd As String, _
                             ByVal workingdate As Date, _
                             ByVal pblBankName As String, _
                             ByVal pblBranchName As String, _
                             ByVal pblCityName As String, _
                             ByVal pblUserName As String, _
                             ByVal pblTerminalID As Integer) As ReportDocument


        Dim ObjclsCallReport As New clsCallReport
        Dim dt As DataTable
        Dim objControlPara As New dControlPara
        Dim DtReport As New DataTable
        Dim mRowCounter As Integer
        Dim mAddress As String
        Dim mAddress2 As String
        Dim mAddress3 As String
        Dim mRecord As String
        Dim mRdr As DataRow
        Dim mSel As String = ""
        Try
            ' With mSelection "1,2" and mfldname "Code" this gives " WHERE Code IN (1,2)", which
            ' sits between the base select and the ORDER BY. An empty selection lists every row.
            If mSelection <> "" Then
                mSel = " WHERE " & mfldname & " IN (" & mSelection & ")"
            End If
            ' Ordering by Code makes the listing follow the bank code.
            dt = objControlPara.GetParaList(GetSelectQuery("bankmaster") & "  " & mSel & " Order By Code")

            ' Each method builds the same RecordNo/RecordDetail shape, and the report layout is
            ' bound to it.
            DtReport.Columns.Add("RecordNo", GetType(Integer))
            DtReport.Columns.Add("RecordDetail", GetType(String))

            With dt
                mRowCounter = 0
                ' Header lines are written only when rows exist, so an empty query leaves DtReport
                ' empty and ends in the blndata False branch below.
                If dt.Rows.Count > 0 Then
                    ' This rule is 132 "=" characters, the full width of the bank listing.
                    StringToRs(DtReport, GetSpace(132).Replace(" ", "="))
                    mRecord = GetSpace(5) & "Code Name / Branch Name                       Address"
                    StringToRs(DtReport, mRecord)
                    StringToRs(DtReport, GetSpace(132).Replace(" ", "="))
                End If

                For Each mRdr In dt.Rows
                    mAddress = ""
                    mAddress2 = ""
                    mAddress3 = ""

                    If Not IsDBNull(mRdr("code")) Then
                        ' GetNumStr formats the code to width 8 before the " / " separator.
                        mRecord = GetNumStr(mRdr("code").ToString(), 0, 8) & " / "
                    End If
                    If Not IsDBNull(mRdr("BankName")) Then
                        ' Pads the name up to 39 characters so Address1 lines up on every first
                        ' line. A name FindLen measures as 10 gets 29 spaces.
                        mRecord = mRecord & mRdr("BankName") _
                                    & GetSpace(39 - CDbl(FindLen(mRdr("BankName").ToString())))
                    End If
                    If Not IsDBNull(mRdr("Address1")) Then
                        mRecord = mRecord & mRdr("Address1") & ""
                    End If
                    ' The first line is written before the remaining address parts are collected,
                    ' because those go on the following lines.
                    StringToRs(DtReport, mRecord)
                    ' Address2, Address3 and City-Pin are packed into mAddress, mAddress2 and
                    ' mAddress3 in that order, each part taking the first empty slot. For example,
                    ' with Address2 null, Address3 "Market Rd", City "Pune" and Pin 411001,
                    ' mAddress is "Market Rd" and mAddress2 is "Pune-411001".
                    If Not IsDBNull(mRdr("Address2")) Then
                        mAddress = mRdr("Address2") & ""
                    End If

                    If Not IsDBNull(mRdr("Address3")) Then
                        If mAddress = "" Then
                            mAddress = mRdr("Address3") & ""
                        Else
                            mAddress2 = mRdr("Address3") & ""
                        End If
                    End If

                    ' The City-Pin part is built when either field is present, and the "-" is
                    ' added only when Pin is not null.
                    If Not IsDBNull(mRdr("City")) Or Not IsDBNull(mRdr("Pin")) Then
                        If mAddress = "" Then
                            mAddress = mRdr("City") & IIf(IsDBNull(mRdr("Pin")), "", "-") & mRdr("Pin") & ""
                        Else
                            If mAddress2 = "" Then
                                mAddress2 = mRdr("City") & IIf(IsDBNull(mRdr("Pin")), "", "-") & mRdr("Pin") & ""
                            Else
                                mAddress3 = mRdr("City") & IIf(IsDBNull(mRdr("Pin")), "", "-") & mRdr("Pin") & ""
                            End If
                        End If
                    End If
                    ' Ten spaces plus the branch name padded to 41 put the address at column 51,
                    ' the same indent used for the extra address lines below.
                    mRecord = GetSpace(10) & mRdr("BranchName") & GetSpace(41 - CDbl(FindLen(mRdr("BranchName").ToString())))
                    If mAddress <> "" Then mRecord = mRecord & mAddress
                    StringToRs(DtReport, mRecord)
                    If mAddress2 <> "" Then
                        StringToRs(DtReport, GetSpace(51) & mAddress2)
                    End If
                    If mAddress3 <> "" Then
                        StringToRs(DtReport, GetSpace(51) & mAddress3)
                    End If
                    ' A blank line separates one bank from the next.
                    StringToRs(DtReport, "")
                Next
            End With
            ' No lines means there is nothing to print, so the caller gets Nothing and blndata
            ' False.
            If DtReport.Rows.Count > 0 Then

                ' If the layout cannot be loaded, the method returns Nothing with blndata False
                ' instead of raising an error. All four methods use the same layout id.
                If ObjclsCallReport.GetReport(10022, RptFileTypeEnum.CrystalReport, True) = False Then
                    blndata = False
                    Return Nothing
                End If

                ' The text lines feed the report's first table, one detail row per line.
                ObjclsCallReport.m_Report.Database.Tables(0).SetDataSource(DtReport)
                ' A failure here is swallowed, so the report is still returned. Any header or
                ' footer text after the failing assignment is left as it is in the layout.
                Try
                    ' The title shows the caller's heading and the working date. The footer at
                    ' txtDate shows the machine's current date instead.
                    CType(ObjclsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("ReportTitle"), TextObject).Text = lblHd & " As On Date " & workingdate
                    CType(ObjclsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("Text1"), TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName
                    CType(ObjclsCallReport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtDate"), TextObject).Text = "System Date " & System.DateTime.Now.Date
                    CType(ObjclsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID
                Catch ex As Exception

                End Try
                blndata = True
                Return ObjclsCallReport.m_Report
            Else
                blndata = False
                Return Nothing
            End If
            objControlPara = Nothing
        Catch ex As Exception
            ' Any other failure, including a failed query, is wrapped by LANVOVEXError with the
            ' method and module names and then rethrown. On that path blndata is not set.
            Throw LANVOVEXError(ex, "ShowBillBank", g_modName, True)
        Finally
            ' Finally runs on every exit, including the Return statements above and the rethrow,
            ' so both tables are cleared and disposed each time.
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not objControlPara Is Nothing Then
                objControlPara = Nothing
            End If
            If Not DtReport Is Nothing Then
                DtReport.Clear()
                DtReport.Dispose()
                DtReport = Nothing
            End If
            If Not ObjclsCallReport Is Nothing Then
                ObjclsCallReport = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Val reads the leading number, so "1" and "1abc" give "Y", while "", "0", "2" and "abc" give
    ''' "N".
    ''' </summary>
    Function GetYN(ByVal vVal As String) As String
        If Val(vVal) = 1 Then
            GetYN = "Y"
        Else
            GetYN = "N"
        End If
    End Function

    ''' <summary>
    ''' Lists government heads one line each, code then description, under a 60-character header. It
    ''' uses the same filter, binding and header/footer steps as ShowBillBank.
    ''' </summary>
    Public Function ShowGovtHead(ByRef blndata As Boolean, _
                             ByVal mSelection As String, _
                             ByVal mfldname As String, _
                             ByVal lblHd As String, _
                             ByVal workingdate As Date, _
                             ByVal pblBankName As String, _
                             ByVal pblBranchName As String, _
                             ByVal pblCityName As String, _
                             ByVal pblUserName As String, _
                             ByVal pblTerminalID As Integer) As ReportDocument

        Dim ObjclsCallReport As New clsCallReport
        Dim dt As DataTable
        Dim objControlPara As New dControlPara
        Dim DtReport As New DataTable
        Dim mRowCounter As Integer
        Dim mRecord As String
        Dim mRdr As DataRow
        Dim mSel As String = ""
        Try
            DtReport.Columns.Add("RecordNo", GetType(Integer))
            DtReport.Columns.Add("RecordDetail", GetType(String))
            If mSelection <> "" Then
                mSel = " WHERE " & mfldname & " IN (" & mSelection & ")"
            End If
            ' Filtering and ordering follow the same rules as the bank listing, here applied to
            ' the GovernmentHead select.
            dt = objControlPara.GetParaList(GetSelectQuery("GovernmentHead") & "  " & mSel & " Order By Code")

            ' A Nothing or empty result writes no lines, so the method returns Nothing with
            ' blndata False.
            If Not IsNothing(dt) Then
                If dt.Rows.Count > 0 Then
                    mRowCounter = 0
                    StringToRs(DtReport, GetSpace(60).Replace(" ", "="))
                    mRecord = " Code       Name"
                    StringToRs(DtReport, mRecord)
                    StringToRs(DtReport, GetSpace(60).Replace(" ", "="))
                    For Each mRdr In dt.Rows
                        ' The code is formatted to width 4, followed by ten spaces and the
                        ' description column, spelled "discription" as in the query result.
                        mRecord = GetNumStr(mRdr("code").ToString(), 0, 4) & GetSpace(10) & mRdr("discription") & ""
                        StringToRs(DtReport, mRecord)
                    Next

                End If
            End If

            If DtReport.Rows.Count > 0 Then

                ' The same layout and failure handling as the other listings apply here.
                If ObjclsCallReport.GetReport(10022, RptFileTypeEnum.CrystalReport, True) = False Then
                    blndata = False
                    Return Nothing
                End If

                ObjclsCallReport.m_Report.Database.Tables(0).SetDataSource(DtReport)
                Try
                    CType(ObjclsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("ReportTitle"), TextObject).Text = lblHd & " As On Date " & workingdate
                    CType(ObjclsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("Text1"), TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName
                    CType(ObjclsCallReport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtDate"), TextObject).Text = "System Date " & System.DateTime.Now.Date
                    CType(ObjclsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID
                Catch ex As Exception

                End Try

                blndata = True
                Return ObjclsCallReport.m_Report
            Else
                blndata = False
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowGovtHead", g_modName, True)
        Finally
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not objControlPara Is Nothing Then
                objControlPara = Nothing
            End If
            If Not DtReport Is Nothing Then
                DtReport.Clear()
                DtReport.Dispose()
                DtReport = Nothing
            End If
            If Not ObjclsCallReport Is Nothing Then
                ObjclsCallReport = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Lists sub-heads grouped by their government head. Each group has a head line, a blank line,
    ''' one line per sub-head with its GL account number, and a closing dashed rule.
    ''' </summary>
    Public Function ShowGovtSubHead(ByRef blndata As Boolean, _
                             ByVal mSelection As String, _
                             ByVal mfldname As String, _
                             ByVal lblHd As String, _
                             ByVal workingdate As Date, _
                             ByVal pblBankName As String, _
                             ByVal pblBranchName As String, _
                             ByVal pblCityName As String, _
                             ByVal pblUserName As String, _
                             ByVal pblTerminalID As Integer) As ReportDocument

        Dim objclscallReport As New clsCallReport
        Dim dt As DataTable
        Dim objControlPara As New dControlPara
        Dim DtReport As New DataTable
        Dim Counter As Long
        Dim rowcount As Integer
        Dim mHeadCode As String
        Dim mGovtSubHeadRows() As DataRow
        Dim mselect As String


        Try

            DtReport.Columns.Add("RecordNo", GetType(Integer))
            DtReport.Columns.Add("RecordDetail", GetType(String))
            ' The filter is applied to the joined query, and both tables have a Code column. An
            ' unqualified Code in mfldname would therefore be ambiguous, so a qualified name such
            ' as A.Code is needed.
            If mSelection <> "" Then
                mselect = " where " & mfldname & " IN (" & mSelection & ")"
            End If
            ' The left outer join supplies the head's description as HeadName, which stays null
            ' for a sub-head with no matching head. Ordering by HeadCode keeps each head's rows
            ' together, which the grouping loop below depends on.
            dt = objControlPara.GetParaList("select A.*,B.Discription as HeadName from GovernmentSubHead A left outer join GovernmentHead B  " & _
                                            "on (A.HeadCode=B.Code)   " & mselect & " Order By A.HeadCode,A.Code")


            If Not IsNothing(dt) Then
                If dt.Rows.Count > 0 Then

                    rowcount = 0
                    StringToRs(DtReport, GetSpace(80).Replace(" ", "="))
                    Dim mRecord As String = GetSpace(4) & "Code Name" & GetSpace(47) & "GL A/c No."
                    StringToRs(DtReport, mRecord)
                    StringToRs(DtReport, GetSpace(80).Replace(" ", "="))
                    ' The loop acts once per distinct HeadCode. Later rows with the same head are
                    ' skipped, because the whole group is printed from dt.Select on the first row
                    ' of that head.
                    For Each mRow As DataRow In dt.Rows
                        rowcount = 0

                        ' mHeadCode starts as Nothing, which VB's string comparison treats as
                        ' equal to "", so the first row always starts a group.
                        If mHeadCode = "" Then
                            mHeadCode = mRow("HeadCode")
                        Else
                            If mHeadCode = mRow("HeadCode") Then
                                Continue For
                            Else
                                mHeadCode = mRow("HeadCode")
                            End If

                        End If


                        mHeadCode = mRow("HeadCode") & ""
                        ' The head code is formatted to width 3 before the head name.
                        mRecord = "Government Head : " & GetNumStr(mRow("HeadCode").ToString(), 0, 3) & " " & mRow("Headname") & ""
                        StringToRs(DtReport, mRecord)
                        StringToRs(DtReport, "")
                        ' The filter is unquoted, so it compares HeadCode as a number. Head code 5
                        ' gives "HeadCode = 5" and returns every sub-head row of that head.
                        mGovtSubHeadRows = dt.Select("HeadCode = " & mHeadCode)

                        For Counter = 0 To mGovtSubHeadRows.Length - 1
                            rowcount = 4
                            ' Each sub-head line has the code (width 4), one space, and the
                            ' description padded to 51 characters, so every GL account number
                            ' starts in the same column.
                            mRecord = GetNumStr(mGovtSubHeadRows(Counter)("code").ToString(), 0, 4) & GetSpace(1) & mGovtSubHeadRows(Counter)("Descr") & "" & GetSpace(51 - CDbl(FindLen(mGovtSubHeadRows(Counter)("Descr") & ""))) & mGovtSubHeadRows(Counter)("GLACNO") & ""
                            StringToRs(DtReport, mRecord)
                        Next
                        rowcount = 0
                        ' A dashed 80-character rule closes each head's group.
                        StringToRs(DtReport, GetSpace(80).Replace(" ", "-"))
                    Next
                End If
            End If

            If DtReport.Rows.Count > 0 Then

                ' The layout, data binding, header/footer texts and the empty-result handling are
                ' the same as in the other listings.
                If objclscallReport.GetReport(10022, RptFileTypeEnum.CrystalReport, True) = False Then
                    blndata = False
                    Return Nothing
                End If

                objclscallReport.m_Report.Database.Tables(0).SetDataSource(DtReport)
                Try
                    CType(objclscallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("ReportTitle"), TextObject).Text = lblHd & " As On Date " & workingdate

                    CType(objclscallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("Text1"), TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName

                    CType(objclscallReport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtDate"), TextObject).Text = "System Date " & System.DateTime.Now.Date
                    CType(objclscallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID

                Catch ex As Exception

                End Try

                blndata = True
                Return objclscallReport.m_Report
            Else
                blndata = False
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowGovtSubHead", g_modName, True)
        Finally
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not objControlPara Is Nothing Then
                objControlPara = Nothing
            End If
            If Not DtReport Is Nothing Then
                DtReport.Clear()
                DtReport.Dispose()
                DtReport = Nothing
            End If
            If Not mGovtSubHeadRows Is Nothing Then
                mGovtSubHeadRows = Nothing
            End If
            If Not objclscallReport Is Nothing Then
                objclscallReport = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Lists utility service types one line each, code then description, in the same format and
    ''' with the same report handling as ShowGovtHead.
    ''' </summary>
    Public Function ShowUtlSrv(ByRef blndata As Boolean, _
                             ByVal mSelection As String, _
                             ByVal mfldname As String, _
                             ByVal lblHd As String, _
                             ByVal workingdate As Date, _
                             ByVal pblBankName As String, _
                             ByVal pblBranchName As String, _
                             ByVal pblCityName As String, _
                             ByVal pblUserName As String, _
                             ByVal pblTerminalID As Integer) As ReportDocument


        Dim ObjclsCallReport As New clsCallReport
        Dim dt As DataTable
        Dim objControlPara As New dControlPara
        Dim DtReport As New DataTable
        Dim mRowCounter As Integer
        Dim mRecord As String
        Dim mRdr As DataRow
        Dim mSel As String

        Try
            DtReport.Columns.Add("RecordNo", GetType(Integer))
            DtReport.Columns.Add("RecordDetail", GetType(String))

            ' When no selection is given, mSel stays Nothing, and the & operator treats it as an
            ' empty string, so the query runs with no WHERE clause.
            If mSelection <> "" Then
                mSel = " WHERE " & mfldname & " IN (" & mSelection & ")"
            End If

            ' The UtilServiceType select is sorted by Code, after any IN filter.
            dt = objControlPara.GetParaList(GetSelectQuery("UtilServiceType") & "  " & mSel & " Order By Code")

            If Not IsNothing(dt) Then
                If dt.Rows.Count > 0 Then
                    mRowCounter = 0
                    StringToRs(DtReport, GetSpace(60).Replace(" ", "="))
                    mRecord = " Code       Name"
                    StringToRs(DtReport, mRecord)
                    StringToRs(DtReport, GetSpace(60).Replace(" ", "="))
                    For Each mRdr In dt.Rows
                        ' The description comes from the Descr column; the code is formatted to
                        ' width 4 and followed by ten spaces.
                        mRecord = GetNumStr(mRdr("code").ToString(), 0, 4) & GetSpace(10) & mRdr("Descr") & ""
                        StringToRs(DtReport, mRecord)
                    Next
                End If
            End If

            If DtReport.Rows.Count > 0 Then

                ' A layout load failure returns Nothing with blndata False, matching the other
                ' listings.
                If ObjclsCallReport.GetReport(10022, RptFileTypeEnum.CrystalReport, True) = False Then
                    blndata = False
                    Return Nothing
                End If

                ObjclsCallReport.m_Report.Database.Tables(0).SetDataSource(DtReport)
                Try
                    CType(ObjclsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("ReportTitle"), TextObject).Text = lblHd & " As On Date " & workingdate
                    CType(ObjclsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("Text1"), TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName
                    CType(ObjclsCallReport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections.Item(0).ReportObjects.Item("txtDate"), TextObject).Text = "System Date " & System.DateTime.Now.Date
                    CType(ObjclsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID
                Catch ex As Exception

                End Try

                blndata = True
                Return ObjclsCallReport.m_Report
            Else
                blndata = False
                Return Nothing
            End If

        Catch ex As Exception
            ' Errors are wrapped under this method's name and rethrown. The Finally block still
            ' clears and disposes both tables.
            Throw LANVOVEXError(ex, "ShowUtlSrv", g_modName, True)
        Finally
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not objControlPara Is Nothing Then
                objControlPara = Nothing
            End If
            If Not DtReport Is Nothing Then
                DtReport.Clear()
                DtReport.Dispose()
                DtReport = Nothing
            End If
            If Not ObjclsCallReport Is Nothing Then
                ObjclsCallReport = Nothing
            End If
        End Try
    End Function

End Class
