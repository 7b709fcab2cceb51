' Builds two plain-text head office parameter listings, one line per record. getGLPL appends a GL
' description block to a caller-supplied table. ShowRemit queries the remittance parameters and
' writes one block per row, grouped by instrument type, into a two-column line table through
' StringToRs. It then binds that table to report template 10022 and fills in the header and footer
' text. The template is loaded through clsCallReport, and failures in either method are rethrown
' through LANVOVEXError.
Imports System.Transactions
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports VstlCKBarcode128.VstlBarcode128
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging



Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Appends the GL description block to rs, one StringToRs call per line. The intermediate
    ''' StringToRs results are overwritten, so the method returns True unless an exception is
    ''' rethrown.
    ''' </summary>
    Private Function getGLPL(ByVal rspara As DataRow, ByRef rs As DataTable) As Boolean

        Try
            Dim lineSp As Integer = 0
            Dim retdata As String
            retdata = "Description : " & rspara("AccountName") & ""
            ' The rule line is GetSpace output with each space turned into a dash, so it matches
            ' the width FindLen reports for the caption.
            getGLPL = StringToRs(rs, Replace(GetSpace(FindLen(retdata)), " ", "-"))
            getGLPL = StringToRs(rs, retdata)
            getGLPL = StringToRs(rs, Replace(GetSpace(FindLen(retdata)), " ", "-"))
            getGLPL = StringToRs(rs, "")

            lineSp = 5
            ' Each account number gets 15 spaces appended and is then cut to 15 characters, giving
            ' a fixed column. For example, "1001" becomes "1001" followed by 11 spaces. A null
            ' account becomes an empty string with no padding.
            retdata = "Account No Update GL A/c No : " & Left(IIf(IsDBNull(rspara("GLAccountNumber")), "", rspara("GLAccountNumber") & GetSpace(15)), 15) + GetSpace(5) + "Contra GL A/c No : " & Left(IIf(IsDBNull(rspara("ContraGLAccount")), "", rspara("ContraGLAccount") & GetSpace(15)), 15)
            getGLPL = StringToRs(rs, retdata)


            retdata = "Product Code  : " & GetSpace(10) & GetSpace(24) & "Account Type Scheme Live : NO "
            getGLPL = StringToRs(rs, retdata)
            getGLPL = StringToRs(rs, "")

            getGLPL = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getGLPL", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the loaded report with blndata set to True. When no lines are produced or the
    ''' template does not load, it sets blndata to False and returns Nothing.
    ''' </summary>
    Public Function ShowRemit(ByRef blndata As Boolean, ByVal mSelection As String, ByVal mfldname As String, ByVal lblHd As String,
                              ByVal workingdate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String,
        ByVal pblUserName As String, ByVal pblTerminalID As Integer) As ReportDocument

        Dim dtReport As New DataTable
        Dim lineSp As Integer
        Dim recData As String
        Dim where As String
        ' ##0d 24.07.2003
        Dim mypara As New dControlPara
        Dim rstemp As New DataTable
        Dim mpara As DataRow
        Dim rspara As DataRow()
        Dim ctsold As String
        Dim i As Integer
        Dim Report As New clsCallReport

        Try
            ' RecordNo and RecordDetail are the two columns that StringToRs fills and that the
            ' template's first table is bound to.
            rstemp.Columns.Add("RecordNo", GetType(Integer))
            rstemp.Columns.Add("RecordDetail", GetType(String))


            where = ""
            ' mSelection is placed as-is inside IN (...), so it must already be a comma-separated
            ' list suited to mfldname. An empty selection lists every row.
            If mSelection <> "" Then
                where = " Where " & mfldname & " IN (" & mSelection & ")"
            End If


            ' The query is ordered by SubTrCode, so rows sharing a code are adjacent. The skip
            ' test below depends on this order.
            dtReport = mypara.GetParaList(GetSelectQuery("remitparameters") + "  " & where & " Order By SubTrCode,Description")

            If Not IsNothing(dtReport) Then
                With dtReport
                    lineSp = 0
                    For Each mpara In dtReport.Rows
                        lineSp = 0
                        ' ctsold holds the last code printed, and it starts as Nothing, which
                        ' equals String.Empty in VB. A row whose trimmed code matches ctsold is
                        ' skipped because its whole group was already printed through the Select
                        ' below.
                        If ctsold = String.Empty Then
                            ctsold = mpara("SubTrCode") & ""
                        ElseIf ctsold = Trim(mpara("SubTrCode") & "") Then
                            Continue For
                        Else
                            ctsold = mpara("SubTrCode") & ""
                        End If
                        ' Single quotes are doubled so that a code containing an apostrophe still
                        ' forms a valid DataTable filter literal.
                        rspara = dtReport.Select(" SubTrCode = '" + Replace(ctsold, "'", "''") + "'")

                        For i = 0 To rspara.Length - 1
                            ' The boxed Instrument Type heading is written for each row in the
                            ' group, not just once per group.
                            recData = "Instrument Type : " & rspara(i)("SubTrCode") & ""
                            StringToRs(rstemp, Replace(GetSpace(FindLen(recData)), " ", "="))
                            StringToRs(rstemp, recData)
                            StringToRs(rstemp, Replace(GetSpace(FindLen(recData)), " ", "="))
                            lineSp = 2
                            If Not IsDBNull(rspara(i)("Description")) Then
                                ' The description is padded to 45 characters before the GL Code
                                ' column. A 20-character description gets 25 spaces.
                                recData = "Description : " & rspara(i)("Description") & "" & GetSpace(45 - FindLen(rspara(i)("Description") & "")) & "GL Code : " & GetNumStr(rspara(i)("AccountCode") & "", 0, 13) & GetSpace(5) & "Commission PL A/c No : " & GetNumStr(rspara(i)("CommissionPLAC") & "", 0, 13)
                            Else
                                recData = "Description : " & rspara(i)("Description") & "" & GetSpace(45 - FindLen(rspara(i)("Description") & "")) & "GL Code : " & GetNumStr(rspara(i)("AccountCode") & "", 0, 13) & GetSpace(5) & "Commission PL A/c No : " & GetNumStr(rspara(i)("CommissionPLAC") & "", 0, 13)
                            End If

                            StringToRs(rstemp, recData)
                            recData = "Exchange PL A/c No : " & GetNumStr(rspara(i)("ExchangePLAC") & "", 0, 13) & GetSpace(5) & "Cancel GL A/c No : " & GetNumStr(rspara(i)("CancelAccountNo") & "", 0, 13) & GetSpace(5) & "Cancel Charges PL A/c No : " & GetNumStr(rspara(i)("CancelChargesPLAc") & "", 0, 13)
                            StringToRs(rstemp, recData)
                            recData = "Maximum Cash DD Amount For PAN Number : " & GetNumStr(rspara(i)("PANforCashAmount") & "", 2, 15) & GetSpace(5) & "Dafault DD Cancel Charges : " & GetNumStr(rspara(i)("CancelCharges") & "", 2, 15)
                            StringToRs(rstemp, recData)
                            ' AndAlso keeps a null GenerateCancelEntry from being compared, and
                            ' any non-zero value prints Y.
                            recData = "Generate Today Cancel DD Entry : " & IIf(Not IsDBNull(rspara(i)("GenerateCancelEntry")) AndAlso rspara(i)("GenerateCancelEntry") <> 0, "Y", "N") & GetSpace(3)
                            ' Each of these three flags is left off the line when null, and prints
                            ' Y only when it equals exactly 1.
                            If Not IsDBNull(rspara(i)("BranchwiselimitCheck")) Then
                                recData = recData & "BranchWise Limit Check : " & IIf(rspara(i)("BranchwiselimitCheck") = 1, "Y", "N") & GetSpace(3)
                            End If
                            If Not IsDBNull(rspara(i)("ProtectionNoApplicable")) Then
                                recData = recData & " Protection No. Applicable : " & IIf(rspara(i)("ProtectionNoApplicable") = 1, "Y", "N") & GetSpace(3)
                            End If
                            If Not IsDBNull(rspara(i)("HYBaltransferToHO")) Then
                                recData = recData & " HY Balance Transfer To HO : " & IIf(rspara(i)("HYBaltransferToHO") = 1, "Y", "N")
                            End If
                            StringToRs(rstemp, recData)
                            recData = "Credit Schedule No : " & rspara(i)("CreditSchNo") & GetSpace(40 - FindLen(rspara(i)("CreditSchNo") & "")) & "Debit Schedule No : " & rspara(i)("DebitSchNo")
                            StringToRs(rstemp, recData)
                            recData = "BC Lapse Period : " & GetNumStr(rspara(i)("BCLapsePeriod") & "", 0, 6) & " Days" & GetSpace(5) & "BC Lapse GL A/c No : " & rspara(i)("BCLapseGLAccountNo")
                            StringToRs(rstemp, recData)
                        Next
                        ' A blank line separates one instrument-type group from the next.
                        StringToRs(rstemp, "")
                    Next
                End With
            End If


            ' If no line was written, the method jumps straight to CloseLine, so no template is
            ' loaded.
            If rstemp.Rows.Count <= 0 Then
                blndata = False
                GoTo CloseLine
            End If

            ' Loads template 10022 from the head office report files. Its first database table
            ' receives the line table.
            If Report.GetReport(10022, RptFileTypeEnum.HeadOffice, True) Then
                Report.m_Report.Database.Tables(0).SetDataSource(rstemp)
                ' Any failure while setting the title, bank line, date or user text is ignored
                ' here, so the report is still returned without those texts.
                Try


                    With Report.m_Report
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), TextObject).Text = lblHd + " As On Date " & workingdate

                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = pblBankName & ", " & pblBranchName & ", " & pblCityName
                        CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtDate"), TextObject).Text = "System Date " & Now.Date

                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = pblUserName & "/" & pblTerminalID

                    End With
                Catch ex As Exception
                End Try
            Else
                blndata = False
                GoTo CloseLine
            End If
            blndata = True
            Return Report.m_Report




' Exit Function returns Nothing here, because the function value was never assigned on this path.
CloseLine:
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ShowRemit", g_modName, True)
        Finally
            ' The Finally block runs on every exit, including the Return above and the CloseLine
            ' path. It clears and disposes both DataTables and drops the other references.
            If Not dtReport Is Nothing Then
                dtReport.Clear()
                dtReport.Dispose()
                dtReport = Nothing
            End If

            If Not mypara Is Nothing Then
                mypara = Nothing
            End If
            If Not mpara Is Nothing Then
                mpara = Nothing
            End If
            If Not rstemp Is Nothing Then
                rstemp.Clear()
                rstemp.Dispose()
                rstemp = Nothing
            End If
            If Not rspara Is Nothing Then
                rspara = Nothing
            End If
            If Not Report Is Nothing Then
                Report = Nothing
            End If

        End Try
    End Function

End Class
