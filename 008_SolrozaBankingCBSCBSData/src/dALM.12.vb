' Maintains the almmastermaping, almreport and almnote tables and builds the Crystal report that
' reads from them. Inserts and updates load a table with OpenDataTable, change rows in memory and
' save them with one UpdateDataTable call, while deletes send a delete string to ExecuteQuery.
' GetALMReport picks a reference date from the balances table, then runs getAutoEntry,
' getDepositRec, getLoanRec, getBillsRec, getCCODRec and CalculateFormula in that order, stopping
' at the first failure, and finally binds the almreport rows for the report number to report
' 10062. Every method wraps its exceptions with LANVOVEXError and gModuleName and rethrows them.
Imports System.Math
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Partial Public Class dALM
    Inherits DataCommon
#Region " Class Member Declarations "

#End Region


    ''' <summary>
    ''' Adds or updates almmastermaping rows from dt, but only when intInsert is 1; any other value
    ''' saves nothing and still returns True. Only the eight bucket columns from B1_15 to B2_3 are
    ''' copied. The return value is False only when the final save fails.
    ''' </summary>
    Public Function GetALMMapingInsertUpdate1(ByVal intInsert As Short, ByRef dt As DataTable) As Boolean
        Dim dtm As DataTable
        Dim dr As DataRow
        Dim drM() As DataRow
        Dim i As Integer

        Try
            dtm = New DataTable
            ' The whole mapping table is loaded so that matching can be done in memory with
            ' DataTable.Select, and the same table object must be passed to UpdateDataTable so
            ' that its changed and added rows are written back.
            dtm = OpenDataTable(dbHelper.GetSelectQuery("almmastermaping"), "almmastermaping", True)
            GetALMMapingInsertUpdate1 = True
            If intInsert = 1 Then
                For i = 0 To dt.Rows.Count - 1
                    With dt
                        ' The filter is built by concatenation without quotes, so almrepno and
                        ' almno must be numeric; for example, 3 and 12 give "almrepno = 3 and
                        ' almno=12". If more than one row matches, only the first is overwritten.
                        drM = dtm.Select("almrepno = " & dt.Rows(i)("almrepno") & " and almno=" & dt.Rows(i)("almno"))
                        If drM.Length > 0 Then
                            drM(0)("ALMNo") = .Rows(i)("ALMNO")
                            drM(0)("Description") = .Rows(i)("DESCRIPTION")
                            drM(0)("entryflag") = .Rows(i)("ENTRYFLAG")
                            drM(0)("FORMULAfield") = .Rows(i)("FORMULAFIELD")
                            drM(0)("BaseType") = .Rows(i)("BASETYPE")
                            drM(0)("ACNO") = .Rows(i)("ACNO")
                            ' An empty string in a bucket is stored as 0, and any other value is
                            ' passed through for the column to convert. For example, "" becomes 0
                            ' and "250" stays "250".
                            drM(0)("B1_15") = IIf(.Rows(i)("B1_15") = "", 0, .Rows(i)("B1_15"))
                            drM(0)("B16_30") = IIf(.Rows(i)("B16_30") = "", 0, .Rows(i)("B16_30"))
                            drM(0)("B31_60") = IIf(.Rows(i)("B31_60") = "", 0, .Rows(i)("B31_60"))
                            drM(0)("B61_90") = IIf(.Rows(i)("B61_90") = "", 0, .Rows(i)("B61_90"))
                            drM(0)("B91_180") = IIf(.Rows(i)("B91_180") = "", 0, .Rows(i)("B91_180"))
                            drM(0)("B181_365") = IIf(.Rows(i)("B181_365") = "", 0, .Rows(i)("B181_365"))
                            drM(0)("B1_2") = IIf(.Rows(i)("B1_2") = "", 0, .Rows(i)("B1_2"))
                            drM(0)("B2_3") = IIf(.Rows(i)("B2_3") = "", 0, .Rows(i)("B2_3"))
                        Else
                            ' No stored row has this almrepno and almno pair, so a new row is
                            ' built. ALMREPNO is set only on this branch because on the update
                            ' branch the matched row already holds the same value.
                            dr = dtm.NewRow
                            With dt
                                dr("ALMREPNO") = .Rows(i)("ALMREPNO")
                                dr("ALMNo") = .Rows(i)("ALMNO")
                                dr("Description") = .Rows(i)("DESCRIPTION")
                                dr("entryflag") = .Rows(i)("ENTRYFLAG")
                                dr("FORMULAfield") = .Rows(i)("FORMULAFIELD")
                                dr("BaseType") = .Rows(i)("BASETYPE")
                                dr("ACNO") = .Rows(i)("ACNO")
                                dr("B1_15") = IIf(.Rows(i)("B1_15") = "", 0, .Rows(i)("B1_15"))
                                dr("B16_30") = IIf(.Rows(i)("B16_30") = "", 0, .Rows(i)("B16_30"))
                                dr("B31_60") = IIf(.Rows(i)("B31_60") = "", 0, .Rows(i)("B31_60"))
                                dr("B61_90") = IIf(.Rows(i)("B61_90") = "", 0, .Rows(i)("B61_90"))
                                dr("B91_180") = IIf(.Rows(i)("B91_180") = "", 0, .Rows(i)("B91_180"))
                                dr("B181_365") = IIf(.Rows(i)("B181_365") = "", 0, .Rows(i)("B181_365"))
                                dr("B1_2") = IIf(.Rows(i)("B1_2") = "", 0, .Rows(i)("B1_2"))
                                dr("B2_3") = IIf(.Rows(i)("B2_3") = "", 0, .Rows(i)("B2_3"))
                            End With
                            dtm.Rows.Add(dr)
                        End If
                    End With
                Next
                ' All the upserts from the loop are saved in this one call rather than row by row.
                If Not UpdateDataTable(dtm, True) Then
                    GetALMMapingInsertUpdate1 = False
                    Exit Function
                End If
            End If
            GetALMMapingInsertUpdate1 = True


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMMappingInsertUpdate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The row to delete is chosen by the auto column compared with OldALMNo, not by almno. The
    ''' method returns True once ExecuteQuery returns, and a failure reaches the caller as a thrown
    ''' exception.
    ''' </summary>
    Public Function GetALMMapingDelete(ByVal ALMRepNo As Integer, ByVal OldALMNo As Integer) As Boolean

        Dim strSQL As String
        Try
            GetALMMapingDelete = False
            strSQL = "delete from almmastermaping where auto = " & OldALMNo & " and almrepno = " & ALMRepNo
            ExecuteQuery(strSQL, True, 180)
            GetALMMapingDelete = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMMAppingdelete", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the notes for one report number ordered by the no column, so rows saved by
    ''' GetALMNoteInsert come back as notes 1 to 6. The result table takes the class's TableName.
    ''' </summary>
    Public Function GetALMNoteList(ByVal intRepNo As Short) As DataTable

        Dim dt As New DataTable
        Dim strsql As String
        Try
            strsql = dbHelper.GetSelectQuery("almnote") & " where almrepno =" & intRepNo & " order by no"
            dt = OpenDataTable(strsql, TableName, True)
            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMNotelist", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Appends exactly one almreport row and returns the result of UpdateDataTable, setting
    ''' strError when the save fails. Note that cur1_15 is written to the b0_15 column.
    ''' </summary>
    Public Function GetALMReportInsert(ByVal ALMNo As Integer, ByVal ALMRepNo As Integer, ByVal strDesc As String, Optional ByVal cur1_15 As Object = Nothing, Optional ByVal cur16_30 As Object = Nothing, Optional ByVal cur31_60 As Object = Nothing, Optional ByVal cur61_90 As Object = Nothing, Optional ByVal cur91_180 As Object = Nothing, Optional ByVal cur181_365 As Object = Nothing, Optional ByVal cur1_2 As Object = Nothing, Optional ByVal cur2_3 As Object = Nothing, Optional ByVal cur3_4 As Object = Nothing, Optional ByVal cur4_5 As Object = Nothing, Optional ByVal cur5ABOVE As Object = Nothing) As Boolean
        Dim dtr As DataRow
        Dim dt As DataTable

        Try
            Dim strSelectSQL As String
            strSelectSQL = dbHelper.GetSelectQuery("almreport")
            ' The loaded table supplies the column layout for NewRow, and it is also the table
            ' that UpdateDataTable saves.
            dt = OpenDataTable(strSelectSQL, "almreport", True)

            dtr = dt.NewRow
            dtr("ALMNo") = ALMNo
            dtr("ALMRepNo") = ALMRepNo
            dtr("Description") = strDesc
            dtr("b0_15") = cur1_15
            dtr("b16_30") = cur16_30
            dtr("b31_60") = cur31_60
            dtr("b61_90") = cur61_90
            dtr("b91_180") = cur91_180
            dtr("b181_365") = cur181_365
            dtr("b1_2") = cur1_2
            dtr("b2_3") = cur2_3
            dtr("b3_4") = cur3_4
            dtr("b4_5") = cur4_5
            dtr("b5above") = cur5ABOVE
            dt.Rows.Add(dtr)
            GetALMReportInsert = UpdateDataTable(dt, True)
            If Not GetALMReportInsert Then
                strError = " Record Not Inserted "
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMReportInsert", gModuleName, True)


        Finally
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Replaces all notes for a report. Existing almnote rows for ALMRepNo are deleted first, so
    ''' saving again never duplicates note numbers 1 to 6. Then six rows are always inserted, one
    ''' for each parameter, whether or not it was supplied.
    ''' </summary>
    Public Function GetALMNoteInsert(ByVal ALMRepNo As Integer, Optional ByVal strNote1 As Object = Nothing, Optional ByVal strNote2 As Object = Nothing, Optional ByVal strNote3 As Object = Nothing, Optional ByVal strNote4 As Object = Nothing, Optional ByVal strNote5 As Object = Nothing, Optional ByVal strNote6 As Object = Nothing) As Boolean
        Dim dtr As DataRow
        Dim dt As DataTable

        Try
            Dim strSelectSQL As String
            strSelectSQL = " delete from almnote where almrepno =" & ALMRepNo 'this statement is added for delete the notes information
            ExecuteQuery(strSelectSQL, True, 180)
            strSelectSQL = dbHelper.GetSelectQuery("almnote")
            dt = OpenDataTable(strSelectSQL, "almnote", True)

            dtr = dt.NewRow
            dtr("No") = 1
            ' Val(CStr(...)) gives back the same number as a Double; for example, 7 becomes "7"
            ' and then 7.0.
            dtr("ALMRepNo") = Val(CStr(ALMRepNo))
            ' Trim turns an omitted note (Nothing) into an empty string, so a note that was not
            ' supplied is still saved as a row with empty text.
            dtr("Description") = Trim(strNote1)
            dt.Rows.Add(dtr)

            dtr = Nothing
            dtr = dt.NewRow
            dtr("No") = 2
            dtr("ALMRepNo") = Val(CStr(ALMRepNo))
            dtr("Description") = Trim(strNote2)
            dt.Rows.Add(dtr)

            dtr = Nothing
            dtr = dt.NewRow
            dtr("No") = 3
            dtr("ALMRepNo") = Val(CStr(ALMRepNo))
            dtr("Description") = Trim(strNote3)
            dt.Rows.Add(dtr)

            dtr = Nothing
            dtr = dt.NewRow
            dtr("No") = 4
            dtr("ALMRepNo") = Val(CStr(ALMRepNo))
            dtr("Description") = Trim(strNote4)
            dt.Rows.Add(dtr)

            dtr = Nothing
            dtr = dt.NewRow
            dtr("No") = 5
            dtr("ALMRepNo") = Val(CStr(ALMRepNo))
            dtr("Description") = Trim(strNote5)
            dt.Rows.Add(dtr)

            dtr = Nothing
            dtr = dt.NewRow
            dtr("No") = 6
            dtr("ALMRepNo") = Val(CStr(ALMRepNo))
            dtr("Description") = Trim(strNote6)
            dt.Rows.Add(dtr)

            ' All six note rows are saved in one UpdateDataTable call, and a failure is reported
            ' through strError as well as the return value.
            GetALMNoteInsert = UpdateDataTable(dt, True)
            If Not GetALMNoteInsert Then
                strError = " Record Not Inserted "
            End If
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMNoteInsert", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes every almreport row for the report number and returns True. Failures are thrown
    ''' rather than returned as False.
    ''' </summary>
    Public Function GetALMReportDelete(ByVal ALMRepNo As Integer) As Boolean

        Try

            Dim strSelectSQL As String
            strSelectSQL = " delete from almreport where almrepno = " & ALMRepNo
            ExecuteQuery(strSelectSQL, True, 180)
            GetALMReportDelete = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMReportNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Produces the report document, or Nothing. blndata is set to False when no almreport rows
    ''' exist or the report file cannot be loaded, and to True on success. When one of the
    ''' preparation steps fails, the method returns Nothing and leaves blndata unchanged.
    ''' </summary>
    Public Function GetALMReport(ByRef blndata As Boolean, ByVal RepDate As Object, ByVal ALMRepNo As Integer, ByVal intResMatDate As Short, ByVal note1 As String, ByVal note2 As String, ByVal note3 As String, ByVal note4 As String, ByVal note5 As String, ByVal note6 As String, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal workingdate As Date, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim dtMain, dtSchedule As DataTable
        Dim Rpt As New Solroza.Banking.CBS.CBSData.clsCallReport
        Dim strSQL As String
        Try
            dtMain = New DataTable
            ' Both queries fetch the single latest trndate. The Oracle form sorts inside a
            ' subquery and then keeps the first row with RowNum < 2, because RowNum is assigned
            ' before an outer ORDER BY would take effect.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                strSQL = "select * from (select trndate from balances order by trndate desc) where RowNum < 2  "
            Else

                strSQL = "select top 1 trndate from balances order by trndate desc "
            End If
            dtSchedule = OpenDataTable(strSQL, TableName, True)

            Dim rdate As Object
            Dim reddate As Object
            ' rdate is the latest balances date, or RepDate when balances has no rows, while
            ' reddate is always RepDate. Both are passed to the steps as strings formatted with
            ' SQLDATEFORMAT(False).
            If dtSchedule.Rows.Count > 0 Then
                rdate = CDate(dtSchedule.Rows(0)("TrnDate")).ToString(SQLDATEFORMAT(False))

            Else
                rdate = CDate(RepDate).ToString(SQLDATEFORMAT(False))
            End If
            reddate = CDate(RepDate).ToString(SQLDATEFORMAT(False))
            ' The steps run in a fixed order and each one can end the method. CalculateFormula
            ' runs only after all five record-gathering steps have succeeded.
            If Not getAutoEntry(rdate, reddate, ALMRepNo) Then Return Nothing
            If Not getDepositRec(rdate, reddate, ALMRepNo) Then Return Nothing
            If Not getLoanRec(rdate, reddate, ALMRepNo, intResMatDate) Then Return Nothing
            If Not getBillsRec(rdate, reddate, ALMRepNo) Then Return Nothing
            If Not getCCODRec(rdate, reddate, ALMRepNo) Then Return Nothing
            If Not CalculateFormula(ALMRepNo) Then Return Nothing
            ' Sorting by almno sets the order of the lines in the report.
            strSQL = dbHelper.GetSelectQuery("almreport") & " where almrepno = " & ALMRepNo & " order by almrepno,almno "
            dtMain = OpenDataTable(strSQL, TableName, True)
            If dtMain.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' The first table in the report gets dtMain as its data source, and named text objects
            ' in the header and footer are filled in. If any object name is missing from the
            ' report definition, the lookup throws, and the error is wrapped by the catch below.
            If Rpt.GetReport(10062, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                Rpt.m_Report.Database.Tables(0).SetDataSource(dtMain)
                CType(Rpt.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtNote1"), TextObject).Text = note1
                CType(Rpt.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtNote2"), TextObject).Text = note2
                CType(Rpt.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtNote3"), TextObject).Text = note3
                CType(Rpt.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtNote4"), TextObject).Text = note4
                CType(Rpt.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtNote5"), TextObject).Text = note5
                CType(Rpt.m_Report.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtNote6"), TextObject).Text = note6
                ' The date in the title is written as ddMMyyyy, with no separators.
                CType(Rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Asset Liability Profile Report As On Date " & CDate(RepDate).ToString("ddMMyyyy")
                CType(Rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = pblBankName & " " & pblBranchName & "  " & pblCityName
                ' workingdate is converted implicitly from Date to the text of the object.
                CType(Rpt.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = workingdate
                CType(Rpt.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = "User ID : " & userid & "/" & terminalid
            Else
                blndata = False
                Return Nothing
            End If
            blndata = True
            GetALMReport = Rpt.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMReport", gModuleName, True)

        Finally
            dtSchedule = Nothing
        End Try
    End Function

End Class
