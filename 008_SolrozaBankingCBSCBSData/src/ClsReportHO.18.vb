' Builds two plain-text Crystal Reports for the head office: one lists print (PRT) definitions
' grouped by type, the other lists transaction types. Both methods follow the same path. An
' optional IN filter is appended to a stored select query, and the rows fetched through
' dControlPara are formatted into fixed-width text lines. Each line goes to StringToRs along with
' a two-column table (RecordNo, RecordDetail). When that table has rows, report 10022 is loaded
' through clsCallReport, the table becomes its data source and the header and footer text objects
' are filled in; otherwise Nothing is returned and the ByRef blndata flag is set False.
Option Strict Off
Option Explicit On

Imports VT.Banking.Functions
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Returns the PRT listing as a report document, or Nothing with blndata False when no rows
    ''' match or the report cannot be loaded. Each distinct PrtType gets a three-line banner,
    ''' followed by a block of detail lines for every PRT definition of that type.
    ''' </summary>
    Public Function ShowPRT(ByRef blndata As Boolean, ByVal mSelection As String, ByVal mfldname As String _
                            , ByVal lblHd As String, ByVal workingdate As DateTime, ByVal pblBankName As String _
                            , ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String _
                            , ByVal pblTerminalID As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim iCnt As Integer
        Dim dtrTmp As DataRow
        Dim mPrtType As String
        Dim mSubTitle As String
        Dim mWhere As String = ""
        Dim dt As New DataTable
        Dim objRpt As New clsCallReport
        Dim dtPayInfo As DataTable
        Dim obj As dControlPara
        Dim dr() As DataRow
        Dim i As Integer

        Try
            dt.Columns.Add("RecordNo", GetType(System.Int32))
            dt.Columns.Add("RecordDetail", GetType(System.String))

            ' mSelection is inserted verbatim as the IN list, so it must already be a
            ' comma-separated list in SQL form. For example, mfldname "PrtType" with mSelection
            ' "1,3" gives " Where PrtType IN (1,3)". An empty selection adds no filter and lists
            ' every row.
            If mSelection <> "" Then
                mWhere = " Where " & mfldname & " IN (" & mSelection & ")"
            End If

            obj = New dControlPara
            ' Ordering by PrtType keeps each type's rows together, which the control-break loop
            ' below relies on to print each banner once.
            dtPayInfo = obj.GetParaList(dbHelper.GetSelectQuery("PrtDetails") & "  " & mWhere & " Order By PrtType")

            If IsNothing(dtPayInfo) = False Then

                If dtPayInfo.Rows.Count > 0 Then

                    ' Example with rows of types 1, 1, 2: the first row prints the type-1 banner
                    ' and both type-1 definitions through Select. The second row matches mPrtType
                    ' and jumps to NxtRecord. The third row switches mPrtType to 2 and prints that
                    ' group.
                    For Each dtrTmp In dtPayInfo.Rows
                        iCnt = 0
                        ' mPrtType is declared without a value, and VB compares a Nothing string
                        ' as equal to "", so the first row always takes this branch.
                        If mPrtType = "" Then
                            mPrtType = dtrTmp("PrtType") & ""
                        Else
                            If mPrtType = dtrTmp("PrtType") Then
                                GoTo NxtRecord
                            Else
                                mPrtType = dtrTmp("PrtType") & ""
                            End If
                        End If
                        mSubTitle = "PRT Type : " & dtrTmp("PrtType") & GetSpace(5) & "Description : "
                        ' PrtType values other than 1 to 4 leave the text after "Description : "
                        ' blank.
                        Select Case Val(dtrTmp("PrtType") & "")
                            Case 1
                                mSubTitle = mSubTitle & "Letter"
                            Case 2
                                mSubTitle = mSubTitle & "Alerts"
                            Case 3
                                mSubTitle = mSubTitle & "Advice"
                            Case 4
                                mSubTitle = mSubTitle & "Voucher"
                        End Select
                        ' Replacing every space of a padding string as long as the subtitle with
                        ' "=" draws a rule line of the subtitle's width, placed above and below
                        ' it.
                        StringToRs(dt, Replace(GetSpace(FindLen(mSubTitle)), " ", "="))
                        StringToRs(dt, mSubTitle)
                        StringToRs(dt, Replace(GetSpace(FindLen(mSubTitle)), " ", "="))
                        ' Every definition of the current type is fetched here at once, which is
                        ' why later rows of the same type are skipped by the outer loop.
                        dr = dtPayInfo.Select("PrtType = " & mPrtType)

                        For i = 0 To dr.Length - 1
                            iCnt = 2
                            ' The name is padded to 15 characters so the "Description" labels line
                            ' up across definitions.
                            mSubTitle = "Prt Name : " & dr(i)("PrtName") & GetSpace(15 - FindLen(dr(i)("PrtName") & "")) & "Description : " & dr(i)("Description")
                            StringToRs(dt, mSubTitle)
                            iCnt = 12
                            mSubTitle = "Forward Month  : " & GetNumStr(dr(i)("ForwardMonth") & "", 0, 3) & GetSpace(5) & _
                                        "Forward Days : " & GetNumStr(dr(i)("ForwardDays") & "", 0, 3) & GetSpace(5) & _
                                        "Back Start Month : " & GetNumStr(dr(i)("BackStartMonth") & "", 0, 3) & GetSpace(5) & _
                                        "Back Start Days : " & GetNumStr(dr(i)("BackStartDays") & "", 0, 3)
                            StringToRs(dt, mSubTitle)
                            mSubTitle = "Back End Days  : " & GetNumStr(dr(i)("BackEndDays") & "", 0, 3) & GetSpace(5) & _
                                        "Branch Grade : " & GetNumStr(dr(i)("BranchGrade") & "", 0, 3) & GetSpace(5) & _
                                        "Print            : " & dr(i)("PrintWhen")
                            StringToRs(dt, mSubTitle)

                            ' Each flag column prints Y when its text compares equal to True,
                            ' otherwise N, and contributes only when it is not DBNull. The label
                            ' for the next flag is written at the end of the previous check, so
                            ' the Advance and Fixed labels come from the Saving and Locker checks.
                            If IsDBNull(dr(i)("SavingAc")) = False Then
                                mSubTitle = "Saving Account : " & IIf(dr(i)("SavingAc") & "" = True, "Y", "N") & GetSpace(5) & _
                                            "Current Account : " & IIf(dr(i)("CurrentAc") & "" = True, "Y", "N") & GetSpace(5) & _
                                            "Advance Account : "
                            End If
                            If IsDBNull(dr(i)("AdvanceAc")) = False Then
                                mSubTitle = mSubTitle & IIf(dr(i)("AdvanceAc") & "" = True, "Y", "N") & GetSpace(5) & _
                                            "Loan Account : "
                            End If

                            If IsDBNull(dr(i)("LoanAc")) = False Then
                                mSubTitle = mSubTitle & IIf(dr(i)("LoanAc") & "" = True, "Y", "N")
                            End If
                            StringToRs(dt, mSubTitle)
                            If IsDBNull(dr(i)("Locker")) = False Then
                                mSubTitle = "Locker         : " & IIf(dr(i)("Locker") & "" = True, "Y", "N") & GetSpace(5) & _
                                            "Fixed Account   : "
                            End If

                            If IsDBNull(dr(i)("FixedAc")) = False Then
                                mSubTitle = mSubTitle & IIf(dr(i)("FixedAc") & "" = True, "Y", "N") & GetSpace(5)
                            End If
                            If IsDBNull(dr(i)("OCC")) = False Then
                                mSubTitle = mSubTitle & "OCC             : " & IIf(dr(i)("OCC") & "" = True, "Y", "N") & GetSpace(5)
                            End If
                            If IsDBNull(dr(i)("OBC")) = False Then
                                mSubTitle = mSubTitle & "OBC          : " & IIf(dr(i)("OBC") & "" = True, "Y", "N")
                            End If
                            StringToRs(dt, mSubTitle)
                            If IsDBNull(dr(i)("IBC")) = False Then
                                mSubTitle = "IBC            : " & IIf(dr(i)("IBC") & "" = True, "Y", "N") & GetSpace(5)
                            End If
                            If IsDBNull(dr(i)("ICC")) = False Then
                                mSubTitle = mSubTitle & "ICC             : " & IIf(dr(i)("ICC") & "" = True, "Y", "N")
                            End If
                            If IsDBNull(dr(i)("BGLC")) = False Then
                                mSubTitle = mSubTitle & GetSpace(5) & "BGLC            : " & IIf(dr(i)("BGLC") & "" = True, "Y", "N")
                            End If
                            StringToRs(dt, mSubTitle)

                            ' The amount-range line is emitted only when a start amount exists.
                            ' Amounts go through GetNumStr with 2 and 16, whereas the month and
                            ' day counts use 0 and 3.
                            If IsDBNull(dr(i)("AmountStartRange")) = False Then
                                mSubTitle = "Start Amount   : " & GetNumStr(dr(i)("AmountStartRange") & "", 2, 16) & GetSpace(5) & _
                                                                            "End Amount : " & _
                                                                            GetNumStr(dr(i)("AmountEndRange") & "", 2, 16) & GetSpace(5) & _
                                                                            "Remark : " & dr(i)("Remark")
                                StringToRs(dt, mSubTitle)
                            End If
                        Next
' Target of the GoTo for repeated types; reaching it moves on to the next row.
NxtRecord:
                    Next

                End If
            End If

            ' An empty text table, whether from no matching rows or a missing parameter table,
            ' yields Nothing rather than an empty report.
            If dt.Rows.Count > 0 Then
                If objRpt.GetReport(10022, RptFileTypeEnum.FileCrystal, True) Then
                    objRpt.m_Report.Database.Tables(0).SetDataSource(dt)
                    ' The inner Try swallows errors from setting the header and footer text
                    ' objects. A layout lacking one of these named objects is therefore still
                    ' returned with its data bound and blndata True.
                    Try
                        ' The title combines the caller's heading with the working date, while the
                        ' footer text uses the machine's current date from Now.Date.
                        CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text() = lblHd & " As On Date " & workingdate

                        CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text() = pblBankName & ", " & _
                                                                                                                                                               pblBranchName & ", " & _
                                                                                                                                                               pblCityName

                        CType(objRpt.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text() = "System Date " & Now.Date
                        ' The user slot shows the user name and terminal ID joined by a slash.
                        CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text() = pblUserName & "/" & pblTerminalID
                    Catch ex As Exception
                    End Try
                    blndata = True
                    Return objRpt.m_Report
                Else
                    blndata = False
                    Return Nothing
                End If
            Else
                blndata = False
                Return Nothing
            End If

        Catch ex As Exception
            ' Any failure while querying, formatting or loading is wrapped by LANVOVEXError with
            ' the method name and g_modName, then rethrown.
            Throw LANVOVEXError(ex, "ShowPRT", g_modName, True)
        Finally
            ' Runs on every path, including after the Return statements, clearing and disposing
            ' the local tables and dropping the local references.
            If Not (dtPayInfo Is Nothing) Then
                dtPayInfo.Clear()
                dtPayInfo.Dispose()
                dtPayInfo = Nothing
            End If
            If Not obj Is Nothing Then
                obj = Nothing
            End If
            If Not dr Is Nothing Then
                dr = Nothing
            End If
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not (objRpt Is Nothing) Then
                objRpt = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns a transaction-type listing: a single banner followed by one line per code. It uses
    ''' the same filter, text-table and report-binding steps as ShowPRT, with blndata reporting
    ''' whether a document came back.
    ''' </summary>
    Public Function ShowTrnType(ByRef blndata As Boolean, ByVal mSelection As String, ByVal mfldname As String _
                            , ByVal lblHd As String, ByVal workingdate As DateTime, ByVal pblBankName As String _
                            , ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String _
                            , ByVal pblTerminalID As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dtStatus As DataTable
        Dim objPara As New dControlPara
        Dim dtrTmp As DataRow
        Dim mWhere As String = ""
        Dim mSubTitle As String
        Dim dt As New DataTable
        Dim objRpt As New clsCallReport

        Try
            dt.Columns.Add("RecordNo", GetType(System.Int32))
            dt.Columns.Add("RecordDetail", GetType(System.String))

            ' The filter follows the same rules as in ShowPRT: mSelection is placed verbatim
            ' inside IN, and an empty value lists every transaction type.
            If mSelection <> "" Then
                mWhere = " Where " & mfldname & " IN (" & mSelection & ")"
            End If

            ' Ordering by Code makes the listing read in code order.
            dtStatus = objPara.GetParaList(dbHelper.GetSelectQuery("TransactionType") & "  " & mWhere & " Order By Code")

            If IsNothing(dtStatus) = False Then
                If dtStatus.Rows.Count > 0 Then
                    With dtStatus
                        ' The header widths match the row layout. "Code" is four characters, like
                        ' the code field. "Name" plus 48 spaces spans the 52 columns the name is
                        ' padded to. "Type" plus 6 spaces spans the 8-character type text and its
                        ' 2-space gap.
                        mSubTitle = "Code" & GetSpace(2) & "Name" & GetSpace(48) & "Type" & GetSpace(6) & "Advice Flag"
                        StringToRs(dt, Replace(GetSpace(FindLen(mSubTitle)), " ", "="))
                        StringToRs(dt, mSubTitle)
                        StringToRs(dt, Replace(GetSpace(FindLen(mSubTitle)), " ", "="))
                        For Each dtrTmp In .Rows
                            ' The name is padded to 52 characters minus its length, so the type
                            ' column starts at the same position on every line.
                            mSubTitle = GetNumStr(dtrTmp("code") & "", 0, 4) & GetSpace(2) & _
                                        dtrTmp("Name") & GetSpace(52 - FindLen(dtrTmp("Name") & ""))
                            ' Cash is checked before Clearing and Transfer, so the first flag
                            ' equal to 1 decides the label. Every branch yields 8 characters
                            ' ("Cash" plus four spaces, or eight spaces when no flag is set),
                            ' which keeps the Advice Flag column aligned.
                            If Val(dtrTmp("Cash") & "") = 1 Then
                                mSubTitle = mSubTitle & "Cash    "
                            ElseIf Val(dtrTmp("Clearing") & "") = 1 Then
                                mSubTitle = mSubTitle & "Clearing"
                            ElseIf Val(dtrTmp("Transfer") & "") = 1 Then
                                mSubTitle = mSubTitle & "Transfer"
                            Else
                                mSubTitle = mSubTitle & GetSpace(8)
                            End If
                            mSubTitle = mSubTitle & GetSpace(2)
                            ' AdviceFlag 1, 2 and 9 map to Credit, Debit and Both; any other value
                            ' leaves the column blank.
                            Select Case Val(dtrTmp("AdviceFlag") & "")
                                Case 1
                                    mSubTitle = mSubTitle & "Credit"
                                Case 2
                                    mSubTitle = mSubTitle & "Debit"
                                Case 9
                                    mSubTitle = mSubTitle & "Both"
                            End Select
                            StringToRs(dt, mSubTitle)
                        Next
                    End With
                End If
            End If

            ' Report loading, data binding and header filling repeat the ShowPRT steps, including
            ' the inner Try that ignores errors from missing text objects.
            If dt.Rows.Count > 0 Then
                If objRpt.GetReport(10022, RptFileTypeEnum.FileCrystal, True) Then
                    objRpt.m_Report.Database.Tables(0).SetDataSource(dt)
                    Try
                        CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text() = lblHd & " As On Date " & workingdate

                        CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text() = pblBankName & ", " & _
                                                                                                                                                               pblBranchName & ", " & _
                                                                                                                                                               pblCityName

                        CType(objRpt.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text() = "System Date " & Now.Date
                        CType(objRpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text() = pblUserName & "/" & pblTerminalID
                    Catch ex As Exception
                    End Try
                    blndata = True
                    Return objRpt.m_Report
                Else
                    blndata = False
                    Return Nothing
                End If
            Else
                blndata = False
                Return Nothing
            End If
        Catch ex As Exception
            ' Errors are wrapped with this method's name so the rethrown exception identifies
            ' which listing failed.
            Throw LANVOVEXError(ex, "ShowTrnType", g_modName, True)
        Finally
            ' The cleanup runs on success, on the Nothing returns and on a rethrown error alike.
            If Not (dtStatus Is Nothing) Then
                dtStatus.Clear()
                dtStatus.Dispose()
                dtStatus = Nothing
            End If
            If Not (objPara Is Nothing) Then
                objPara = Nothing
            End If
            If Not (dt Is Nothing) Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            If Not (objRpt Is Nothing) Then
                objRpt = Nothing
            End If
        End Try

    End Function

End Class
