' Turns account-type settings from the accounttype table into a fixed-width text listing and
' returns it as a Crystal report. ShowAcType reads the account types, optionally limited to an IN
' list, and groups them by base type. For each group it writes a heading framed by '=' lines and
' passes every account type of that base type to a formatter chosen by base type. It then binds
' the collected lines to a report and fills its header and footer text. Every line is a row of a
' two-column DataTable; StringToRs adds each shown row, capping the text at 132 characters.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums


Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Adds one report line to rs as a new row, filling only RecordDetail. It returns True once the
    ''' row is added; any failure is rethrown wrapped, never returned as False.
    ''' </summary>
    Private Function StringToRs(ByRef rs As DataTable, ByVal PrintStr As String) As Boolean
        Dim NewRow As DataRow
        Try
            StringToRs = False
            NewRow = rs.NewRow
            ' Text longer than the report width is cut, e.g. a 140-character line keeps only its
            ' first 132 characters.
            If FindLen(PrintStr) > 132 Then
                NewRow.Item("RecordDetail") = Left(PrintStr, 132)
            Else
                NewRow.Item("RecordDetail") = PrintStr
            End If

            rs.Rows.Add(NewRow)
            StringToRs = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "StringToRs", g_modName, True)
        Finally
            NewRow = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the bound report, or Nothing when there is nothing to print or the report cannot be
    ''' loaded. blndata tells the caller which case happened: it is True only when a report is
    ''' returned.
    ''' </summary>
    Public Function ShowAcType(ByRef blndata As Boolean, ByVal mSelection As String, ByVal mFldName As String, ByVal lblHd As String, ByVal workingdate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String, ByVal pblTerminalID As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim iRtn As Boolean
        Dim rsAcountType As DataTable
        Dim li_cnt As Integer
        Dim li_type As Integer
        Dim pType As String
        Dim mWhere As String = ""
        Dim mPassStr, mQuery, mFields As String
        Dim rsData As New DataTable
        Dim rs As DataRow
        Dim rsView As DataRow()
        Dim cr As ReportDocument
        Dim Para As New dControlPara
        Dim oRpt As New clsCallReport

        Try
            rsData.Columns.Add("RecordNo", GetType(Integer))
            rsData.Columns.Add("RecordDetail", GetType(String))

            ' mSelection is placed into the IN list as given, e.g. mFldName "basetype" and
            ' mSelection "2,3" give " Where basetype IN (2,3)". An empty selection lists every
            ' account type.
            If mSelection <> "" Then
                mWhere = " Where " & mFldName & " IN (" & mSelection & ")"
            End If

            ' Sorting by basetype keeps each base type's rows together. Because of this, the skip
            ' logic below meets each base type's first row only once and prints each heading once.
            mPassStr = dbHelper.GetSelectQuery("accounttype") & "  " & mWhere & " order by basetype,Alphacode"
            AddToLog("ShowAcType", mPassStr)
            rsAcountType = Para.GetParaList(mPassStr)

            li_type = 0

            For Each rs In rsAcountType.Rows
                li_cnt = 0

                ' li_type holds the base type of the group last printed. The first row of a new
                ' base type starts its group. Later rows of the same base type jump to ExitNow,
                ' since the whole group was already written from its first row.
                If li_type = 0 Then
                    li_type = Val(rs("baseType") & "")
                Else
                    If li_type <> rs("baseType") Then
                        li_type = rs("baseType")
                    Else
                        GoTo ExitNow
                    End If
                End If


                ' Base types 1 to 6 get a heading; any other value gets an empty heading and
                ' matches no formatter below.
                Select Case Val(rs("baseType"))
                    Case 1
                        pType = "GL / PL "
                    Case 2
                        pType = "SAVING"
                    Case 3
                        pType = "CURRENT"
                    Case 4
                        pType = "ADVANCE"
                    Case 5
                        pType = "LOAN "
                    Case 6
                        pType = "FD / RD "
                    Case Else
                        pType = ""
                End Select

                ' The heading is framed above and below by '=' as long as its text, e.g. "SAVING"
                ' sits between two "======" lines.
                iRtn = StringToRs(rsData, Replace(GetSpace(FindLen(pType)), " ", "="))
                iRtn = StringToRs(rsData, pType)
                iRtn = StringToRs(rsData, Replace(GetSpace(FindLen(pType)), " ", "="))


                ' Collects every account type of the current base type so that the whole group is
                ' written in one pass.
                rsView = rsAcountType.Select("basetype =" & li_type)
                For li_cnt = 0 To rsView.Length - 1
                    Select Case li_type
                        Case 1 ' GL / PL

                            If Not getGLPL(rsView(li_cnt), rsData) Then Exit Function

                        Case 2 ' SAVING

                            If Not getSaving(rsView(li_cnt), rsData) Then Exit Function

                        Case 3, 4, 5 ' CURRENT / ADVANCE / LOAN

                            If Not GetCurrentAcType(rsView(li_cnt), rsData, li_type) Then Exit Function

                        Case 6 ' FD 

                            If Not GetFDAcType(rsView(li_cnt), rsData, li_type) Then Exit Function

                    End Select
                Next li_cnt
ExitNow:
            Next rs

            ' Each processed group adds at least its three heading rows, so rsData stays empty
            ' only when the query returned no account types.
            If rsData.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' The collected lines become the report's only data source.
            If oRpt.GetReport(10022, EnumClass.RptFileTypeEnum.Standard, True) = True Then
                oRpt.m_Report.Database.Tables(0).SetDataSource(rsData)
                ' Errors while setting these text objects are caught and ignored, so the report is
                ' still returned without them.
                Try
                    CType(oRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = lblHd & " As On Date " & workingdate
                    CType(oRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName
                    CType(oRpt.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date " & Now.Date
                    CType(oRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblUserName & "/" & pblTerminalID
                Catch ex As Exception
                End Try
            Else
                blndata = False
                Return Nothing
            End If

            blndata = True
            Return oRpt.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowAcType", g_modName, True)
        Finally

            If rsAcountType IsNot Nothing Then
                rsAcountType.Clear()
                rsAcountType.Dispose()
                rsAcountType = Nothing
            End If

            If Para IsNot Nothing Then
                Para = Nothing
            End If

            If rs IsNot Nothing Then
                rs = Nothing
            End If

            If rsView IsNot Nothing Then
                rsView = Nothing
            End If

            If rsData IsNot Nothing Then
                rsData.Clear()
                rsData.Dispose()
                rsData = Nothing
            End If

            If oRpt IsNot Nothing Then
                oRpt = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Appends the settings of one current (iType 3), advance (4) or loan (5) account type to rs,
    ''' one report line per StringToRs call, in the layout of getSaving: the framed title, then the
    ''' main and the interest / charges accounts. Returns True or throws.
    ''' </summary>
    Private Function GetCurrentAcType(ByVal RsCur As DataRow, ByRef rs As DataTable, ByVal iType As Integer) As Boolean
        Dim sRow As String
        Try
            ' The alpha code is padded to 10 characters so that the descriptions line up, e.g.
            ' "CA1" is followed by 7 spaces before " Description : ". The row is then framed by
            ' '-' lines of its own length.
            sRow = "Alpha Code : " & RsCur("AlphaCode") & GetSpace(10 - FindLen(RsCur("AlphaCode") & "")) & " Description : " & RsCur("AccountName") & ""
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "-"))
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "-"))
            StringToRs(rs, "")

            ' iType 3 gives "Current", 4 gives "Advance", and any other value gives "Loan".
            sRow = IIf(iType = 3, "Current", IIf(iType = 4, "Advance", "Loan")) & " : Main / Period"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "-"))
            ' Each account number is padded with spaces or cut to exactly 15 characters, e.g.
            ' "1001" becomes "1001" plus 11 spaces, so the second label starts in the same column
            ' on every line.
            StringToRs(rs, "Contra GL A/c No : " & Left(RsCur("ContraGLAccount") & GetSpace(15), 15) & GetSpace(5) & _
                           "A/c Type Total Updation GL A/c No : " & Left(RsCur("GLAccountNumber") & GetSpace(15), 15))
            StringToRs(rs, "A/c Type / Scheme Starting Date : " & Left(RsCur("StartingFromDate") & GetSpace(10), 10) & GetSpace(5) & _
                           "Ending Date : " & Left(RsCur("EndingDate") & GetSpace(10), 10))
            ' The count is right-aligned in 5 columns, e.g. 2 prints as four spaces then "2".
            StringToRs(rs, "No Of Joint Names : " & Right(GetSpace(5) & RsCur("NoOfJointNames"), 5))
            StringToRs(rs, "")

            sRow = "Interest / Charges Accounts"
            StringToRs(rs, sRow)
            StringToRs(rs, Replace(GetSpace(FindLen(sRow)), " ", "-"))
            StringToRs(rs, "Interest Paid PL A/c No : " & Left(RsCur("InterestPaidAccount") & GetSpace(15), 15) & GetSpace(5) & _
                           "Interest Received PL A/c No : " & Left(RsCur("InterestReceivedAccount") & GetSpace(15), 15))
            StringToRs(rs, "Penal Interest Received PL A/c No : " & Left(RsCur("PenalInterestAccount") & GetSpace(15), 15) & GetSpace(5) & _
                           "Charges Received PL A/c No : " & Left(RsCur("ChargeReceivedAccount") & GetSpace(15), 15))
            StringToRs(rs, "")
            ' Reaching this line means every line was added; the only other outcome is the wrapped
            ' exception.
            GetCurrentAcType = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrentAcType", g_modName, True)
        End Try
    End Function

End Class
