' Builds a printable listing of the bank parameter settings and returns it as a Crystal report.
' ShowBankParameter reads one row of bankparameters through dControlPara and turns its fields into
' fixed-width text lines grouped under section headings. Each line is passed to StringToRs with a
' two-column table, and that table becomes the data source of the report loaded by clsCallReport.
' The caller learns whether anything was produced through the ByRef flag as well as through a
' Nothing return. Header and footer text boxes are filled after binding, and every local object is
' released in the Finally block.
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Windows.Forms.TextBox
Imports System.Linq
Imports System.Data.SqlClient
Imports VstlCKBarcode128.CKBarCode
Imports System.Data.OracleClient
Imports System.Math
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReportHO
    Inherits clsCommon

    ''' <summary>
    ''' Returns Nothing with blndata False when bankparameters has no rows or the report cannot be
    ''' loaded. It returns the report with blndata True only after binding succeeds. An exception
    ''' from the query or the formatting is rethrown wrapped, leaving blndata as the caller passed
    ''' it.
    ''' </summary>
    Public Function ShowBankParameter(ByRef blndata As Boolean, ByVal lblHd As String, ByVal workingdate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String, ByVal pblTerminalID As Integer) As ReportDocument
        Dim vRepForm As clsCallReport
        Dim dtlist As DataTable
        Dim blnStringToRs As Boolean
        Dim dbPar As New dControlPara
        ' Every text line goes into this table, which has only a RecordNo and a RecordDetail
        ' column and is bound as the report's first table.
        Dim dtable As New DataTable
        Dim strqry As String

        vRepForm = New clsCallReport
        Try
            dtable.Columns.Add("RecordNo", GetType(Int32))
            dtable.Columns.Add("RecordDetail", GetType(String))

            ' All later formatting reads only Rows(0), so any rows after the first are ignored.
            strqry = "select WorkingDate,YearEndDate,QuarterEndingDate,HalfYearEndingDate,SIChgRecAcno, " & _
                    " Chqpg1,Chqpg2,Chqpg3,Chqpg4,Chqpg5,SIMinimumCharges," & _
                    "HOGLAc,DrBalanceTransferToGL, " & _
                    " LapseBCTransferToHO,IBRPrinting,ScheduleAsperTable,IBITAsperTable,GenerateCOTTrn, " & _
                    " NoOfDayForFdToSbTransfer,LastBalTransferDate,NextBalTransferDate,FDStockInventoryInd, " & _
                    " TDCashLimit,ClearingType1GLAc,ClearingType2GLAc,ClearingType3GLAc,ClearingType4GLAc, " & _
                    " ClearingType5GLAc,ClearingType6GLAc,HomeClgGLAc,ReturnChgPLAc,BillsRecvGLAc,LoanRepPattern, " & _
                    " PenalCapRate,TotalLimitForSanction,InwardClgRetGLAc,SystemLock,MutipleCreditGLAcForClg " & _
                    " From bankparameters "
            ' The query text is logged before it runs.
            AddToLog("ShowBankParameter", strqry)
            dtlist = dbPar.GetParaList(strqry)

            With dtlist
                If .Rows.Count > 0 Then
                    ' The order of the StringToRs calls fixes the order of the lines handed to the
                    ' report, so moving a block moves its section in the output.
                    blnStringToRs = StringToRs(dtable, "GENERAL ")
                    blnStringToRs = StringToRs(dtable, "----------------")

                    ' Each date is fitted to exactly 10 characters by appending padding and
                    ' keeping the leftmost 10. A null gives a blank field of the same width.
                    ' WorkingDate uses its default string conversion, while the other three dates
                    ' are formatted with SQLDATEFORMAT(False). The vbCr characters sit inside one
                    ' string, so this single RecordDetail value holds several lines of text rather
                    ' than separate rows.
                    strqry = GetSpace(5) & "Current Trn Date : " & Strings.Left(IIf(IsDBNull(.Rows(0)("WorkingDate")), "", .Rows(0)("WorkingDate")) & GetSpace(10), 10) & GetSpace(3) _
                    & "Qtr Year End Date : " & Strings.Left(If(IsDBNull(.Rows(0)("QuarterEndingDate")), "", CType(.Rows(0)("QuarterEndingDate"), Date).ToString(SQLDATEFORMAT(False))) & GetSpace(10), 10) & GetSpace(3) _
                    & vbCr & "Half Year End Date : " & Strings.Left(If(IsDBNull(.Rows(0)("HalfYearEndingDate")), "", CType(.Rows(0)("HalfYearEndingDate"), Date).ToString(SQLDATEFORMAT(False))) & GetSpace(10), 10) _
                    & GetSpace(3) & vbCr & "Fin Year End Date : " & Strings.Left(If(IsDBNull(.Rows(0)("YearEndDate")), "", CType(.Rows(0)("YearEndDate"), Date).ToString(SQLDATEFORMAT(False))) & GetSpace(10), 10)

                    blnStringToRs = StringToRs(dtable, strqry)

                    strqry = GetSpace(5) & "No Of Pages For Cheque Book  : "
                    ' Each cheque page count takes a 10-character slot: five characters
                    ' right-aligned plus five of padding. A null or zero count writes an empty
                    ' slot of the same width so the later counts keep their columns. For example,
                    ' with five characters of padding ahead of "25", Right keeps the last five
                    ' characters, which are three padding characters followed by "25".
                    If (Not IsDBNull(.Rows(0)("Chqpg1"))) AndAlso .Rows(0)("Chqpg1") <> 0 Then
                        ' Val converts the field to a number and "#0" prints it as a whole number
                        ' with at least one digit. A count longer than five digits would keep only
                        ' its last five.
                        strqry = strqry & Strings.Right(GetSpace(5) & Val(.Rows(0)("Chqpg1")).ToString("#0"), 5) & GetSpace(5)
                    Else
                        strqry = strqry & GetSpace(10)
                    End If
                    If (Not IsDBNull(.Rows(0)("Chqpg2"))) AndAlso .Rows(0)("Chqpg2") <> 0 Then
                        strqry = strqry & Strings.Right(GetSpace(5) & Val(.Rows(0)("Chqpg2")).ToString("#0"), 5) & GetSpace(5)
                    Else
                        strqry = strqry & GetSpace(10)
                    End If
                    If (Not IsDBNull(.Rows(0)("Chqpg3"))) AndAlso .Rows(0)("Chqpg3") <> 0 Then
                        strqry = strqry & Strings.Right(GetSpace(5) & Val(.Rows(0)("Chqpg3")).ToString("#0"), 5) & GetSpace(5)
                    Else
                        strqry = strqry & GetSpace(10)
                    End If
                    If (Not IsDBNull(.Rows(0)("Chqpg4"))) AndAlso .Rows(0)("Chqpg4") <> 0 Then
                        strqry = strqry & Strings.Right(GetSpace(5) & Val(.Rows(0)("Chqpg4")).ToString("#0"), 5) & GetSpace(5)
                    Else
                        strqry = strqry & GetSpace(10)
                    End If
                    If (Not IsDBNull(.Rows(0)("Chqpg5"))) AndAlso .Rows(0)("Chqpg5") <> 0 Then
                        strqry = strqry & Strings.Right(GetSpace(5) & Val(.Rows(0)("Chqpg5")).ToString("#0"), 5) & GetSpace(5)
                    Else
                        strqry = strqry & GetSpace(10)
                    End If
                    blnStringToRs = StringToRs(dtable, strqry)


                    ' A null minimum charge prints as "0.00" and a null account as blank. Both are
                    ' right-aligned, in 12 and 15 characters, so longer values lose their leading
                    ' characters.
                    strqry = GetSpace(5) & "Min SI Charges To Receive : " & _
                        Strings.Right(GetSpace(12) & IIf(IsDBNull(.Rows(0)("SIMinimumCharges")), "0.00", .Rows(0)("SIMinimumCharges")), 12) & GetSpace(5) & vbCr
                    strqry = strqry & " SI Charges Receive PL A/c No : " & _
                    Strings.Right(GetSpace(15) & IIf(IsDBNull(.Rows(0)("SIChgRecAcno")), "", .Rows(0)("SIChgRecAcno")), 15)
                    blnStringToRs = StringToRs(dtable, strqry)
                    blnStringToRs = StringToRs(dtable, "")

                    blnStringToRs = StringToRs(dtable, "HO ")
                    blnStringToRs = StringToRs(dtable, "------")

                    strqry = GetSpace(5) & "HO GL A/c No : " & _
                        Strings.Right(GetSpace(15) & IIf(IsDBNull(.Rows(0)("HOGLAc")), "", .Rows(0)("HOGLAc")), 15)
                    blnStringToRs = StringToRs(dtable, strqry)

                    strqry = GetSpace(5) & "Schedule No As Per Table : "
                    ' A flag equal to 1 prints "YES" and any other non-null value prints "NO ".
                    ' The trailing space makes both answers three characters wide. A null flag
                    ' appends nothing, so the next label follows directly.
                    If Not IsDBNull(.Rows(0)("ScheduleAsperTable")) Then

                        If .Rows(0)("ScheduleAsperTable") = 1 Then
                            strqry = strqry & "YES"
                        Else
                            strqry = strqry & "NO "
                        End If

                    End If
                    ' Three flags share this one line and each is introduced by five characters of
                    ' padding.
                    strqry = strqry & GetSpace(5) & "Debit Bal. Transfer To HO : "

                    If Not IsDBNull(.Rows(0)("DrBalanceTransferToGL")) Then
                        If .Rows(0)("DrBalanceTransferToGL") = 1 Then
                            strqry = strqry & "YES"
                        Else
                            strqry = strqry & "NO "
                        End If
                    End If
                    strqry = strqry & GetSpace(5) & "IBIT Transaction Code From Table : "
                    ' This block writes the first row of HO flags and starts the next row.
                    ' The row is written even when IBITAsperTable is null.
                    If Not IsDBNull(.Rows(0)("IBITAsperTable")) Then
                        If .Rows(0)("IBITAsperTable") = 1 Then
                            strqry = strqry & "YES"
                        Else
                            strqry = strqry & "NO "
                        End If

                    End If
                    blnStringToRs = StringToRs(dtable, strqry)

                    ' The second flag line holds LapseBCTransferToHO, GenerateCOTTrn and
                    ' IBRPrinting.
                    strqry = GetSpace(5) & "Lapse BC Transfer To HO  : "

                    If Not IsDBNull(.Rows(0)("LapseBCTransferToHO")) Then
                        If .Rows(0)("LapseBCTransferToHO") = 1 Then
                            strqry = strqry & "YES"
                        Else
                            strqry = strqry & "NO "
                        End If

                    End If
                    strqry = strqry & GetSpace(5) & "Generate COT Transactions : "
                    If Not IsDBNull(.Rows(0)("GenerateCOTTrn")) Then
                        If .Rows(0)("GenerateCOTTrn") = 1 Then
                            strqry = strqry & "YES"
                        Else
                            strqry = strqry & "NO "
                        End If
                    End If
                    strqry = strqry & GetSpace(5) & "Inter Branch Remittance(IBR) On Line Printing : "

                    ' The second row of flags is written even when IBRPrinting is null.
                    If Not IsDBNull(.Rows(0)("IBRPrinting")) Then
                        If .Rows(0)("IBRPrinting") = 1 Then
                            strqry = strqry & "YES"
                        Else
                            strqry = strqry & "NO "
                        End If

                    End If
                    blnStringToRs = StringToRs(dtable, strqry)


                    blnStringToRs = StringToRs(dtable, "")
                    blnStringToRs = StringToRs(dtable, "FIXED DEPOSIT ")
                    blnStringToRs = StringToRs(dtable, "--------------------------")

                    ' Both values are right-aligned, in 5 and 8 characters, with nulls shown as
                    ' blank. A TDCashLimit longer than 8 characters is cut from the left.
                    strqry = GetSpace(5) & "Min Bays For Convey To FD : " & _
                        Strings.Right(GetSpace(5) & IIf(IsDBNull(.Rows(0)("NoOfDayForFdToSbTransfer")), "", .Rows(0)("NoOfDayForFdToSbTransfer")), 5) & GetSpace(10) & _
                        "Max Limit For Term Deposit : " & _
                        Strings.Right(GetSpace(8) & IIf(IsDBNull(.Rows(0)("TDCashLimit")), "", .Rows(0)("TDCashLimit")), 8)
                    blnStringToRs = StringToRs(dtable, strqry)

                    ' Both transfer dates use default string conversion and are fitted to 10
                    ' characters, in the same way as WorkingDate.
                    strqry = GetSpace(5) & "Last Blance Transfer Date : " & _
                     Strings.Left(IIf(IsDBNull(.Rows(0)("LastBalTransferDate")), "", .Rows(0)("LastBalTransferDate")) & GetSpace(10), 10) & GetSpace(5) & _
                   "Next Blance Transfer Date  : " & _
                    Strings.Left(IIf(IsDBNull(.Rows(0)("NextBalTransferDate")), "", .Rows(0)("NextBalTransferDate")) & GetSpace(10), 10)
                    blnStringToRs = StringToRs(dtable, strqry)

                    strqry = GetSpace(5) & "FD Inventory Scheme Wise  : "
                    ' Unlike the HO flags, this line is written only when FDStockInventoryInd is
                    ' not null, so a null value drops the whole line.
                    If Not IsDBNull(.Rows(0)("FDStockInventoryInd")) Then
                        If .Rows(0)("FDStockInventoryInd") = 1 Then
                            strqry = strqry & "YES"
                        Else
                            strqry = strqry & "NO "
                        End If
                        blnStringToRs = StringToRs(dtable, strqry)

                    End If

                    blnStringToRs = StringToRs(dtable, "")
                    blnStringToRs = StringToRs(dtable, "OUTWARD CLR GL A/C NO ")
                    blnStringToRs = StringToRs(dtable, "--------------------------------------------")

                    ' This heading line pairs with the GL line under it. Assuming GetSpace(n)
                    ' gives n characters, each clearing type number is followed by 20 characters
                    ' and each 13-wide account by 8, so both lines step 21 characters per column
                    ' and the numbers stay aligned over the accounts.
                    strqry = GetSpace(5) & "Clearing Type " & GetSpace(10) & "1" & GetSpace(20) & "2" & GetSpace(20) & "3"
                    blnStringToRs = StringToRs(dtable, strqry)

                    ' Each clearing GL account is right-aligned in 13 characters, and a null
                    ' account gives 13 characters of blank padding.
                    strqry = GetSpace(5) & "GL A/c No     " & GetSpace(4) & _
                        Strings.Right(GetSpace(13) & IIf(IsDBNull(.Rows(0)("ClearingType1GLAc")), "", .Rows(0)("ClearingType1GLAc")), 13) & GetSpace(8) & _
                        Strings.Right(GetSpace(13) & IIf(IsDBNull(.Rows(0)("ClearingType2GLAc")), "", .Rows(0)("ClearingType2GLAc")), 13) & GetSpace(8) & _
                        Strings.Right(GetSpace(13) & IIf(IsDBNull(.Rows(0)("ClearingType3GLAc")), "", .Rows(0)("ClearingType3GLAc")), 13) & GetSpace(8)

                    blnStringToRs = StringToRs(dtable, strqry)

                    blnStringToRs = StringToRs(dtable, "")

                    ' Types 4 to 6 repeat the layout used for types 1 to 3.
                    strqry = GetSpace(5) & "Clearing Type " & GetSpace(10) & "4" & GetSpace(20) & "5" & GetSpace(20) & "6"
                    blnStringToRs = StringToRs(dtable, strqry)

                    strqry = GetSpace(5) & "GL A/c No     " & GetSpace(4) & _
                        Strings.Right(GetSpace(13) & IIf(IsDBNull(.Rows(0)("ClearingType4GLAc")), "", .Rows(0)("ClearingType4GLAc")), 13) & GetSpace(8) & _
                        Strings.Right(GetSpace(13) & IIf(IsDBNull(.Rows(0)("ClearingType5GLAc")), "", .Rows(0)("ClearingType5GLAc")), 13) & GetSpace(8) & _
                        Strings.Right(GetSpace(13) & IIf(IsDBNull(.Rows(0)("ClearingType6GLAc")), "", .Rows(0)("ClearingType6GLAc")), 13) & GetSpace(8)

                    blnStringToRs = StringToRs(dtable, strqry)

                    blnStringToRs = StringToRs(dtable, "")

                    ' These fields read ReturnChgPLAc and BillsRecvGLAc.
                    strqry = GetSpace(5) & "Home : " & _
                        Strings.Right(GetSpace(15) & IIf(IsDBNull(.Rows(0)("HomeClgGLAc")), "", .Rows(0)("HomeClgGLAc")), 15) & GetSpace(10) & _
                        "Return : " & _
                        Strings.Right(GetSpace(15) & IIf(IsDBNull(.Rows(0)("ReturnChgPLAc")), "", .Rows(0)("ReturnChgPLAc")), 15) & GetSpace(10) & _
                        "Bill Root GL A/c No : " & _
                        Strings.Right(GetSpace(15) & IIf(IsDBNull(.Rows(0)("BillsRecvGLAc")), "", .Rows(0)("BillsRecvGLAc")), 15) & GetSpace(10)
                    blnStringToRs = StringToRs(dtable, strqry)
                    blnStringToRs = StringToRs(dtable, "")

                    blnStringToRs = StringToRs(dtable, "LOAN ADVANCE ")
                    blnStringToRs = StringToRs(dtable, "--------------------------")

                    ' Unlike the other fields, LoanRepPattern is appended directly with no
                    ' IsDBNull check or width limit.
                    strqry = GetSpace(5) & "Loan Repayment Pattern : " & GetSpace(2) & .Rows(0)("LoanRepPattern")
                    blnStringToRs = StringToRs(dtable, strqry)

                    ' A null penal rate prints "0.00" in 6 characters, and the sanction limit is
                    ' right-aligned in 15.
                    strqry = GetSpace(5) & "Penal Cap Rate : " & _
                        Strings.Right(GetSpace(6) & IIf(IsDBNull(.Rows(0)("PenalCapRate")), "0.00", .Rows(0)("PenalCapRate")), 6) & GetSpace(10) & _
                        "Total Limit For Sanction : " & _
                        Strings.Right(GetSpace(15) & IIf(IsDBNull(.Rows(0)("TotalLimitForSanction")), "", .Rows(0)("TotalLimitForSanction")), 15)

                    blnStringToRs = StringToRs(dtable, strqry)

                    blnStringToRs = StringToRs(dtable, "")
                End If
            End With

            ' This check runs after the formatting block, which ran only when rows existed, so an
            ' empty table reaches here with no lines built.
            If dtlist.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' A False result from GetReport ends the method with blndata False, and the built
            ' table is never bound.
            If vRepForm.GetReport(10022, RptFileTypeEnum.crptFile, True) Then
                ' The table is bound before the header objects are changed, and it is still bound
                ' when those changes fail.
                vRepForm.m_Report.Database.Tables(0).SetDataSource(dtable)

                ' Errors while setting header and footer text are caught and ignored, so a report
                ' without one of the named text objects is still returned as a success.
                Try
                    ' The title joins lblHd with workingdate in its default date string form.
                    CType(vRepForm.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("ReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = lblHd & " As On Date " & CType(workingdate, Date)
                    CType(vRepForm.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = CType(pblBankName, String) & ", " & CType(pblBranchName, String) & ", " & CType(pblCityName, String)
                    ' The footer shows the machine's current date, not the workingdate parameter.
                    CType(vRepForm.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects.Item("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date " & Now.Date
                    ' The user name and terminal number are joined with a slash, for example
                    ' "name/3".
                    CType(vRepForm.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblUserName & "/" & pblTerminalID


                Catch ex As Exception
                End Try
            Else
                blndata = False
                Return Nothing
            End If

            ' The flag is set to True only after the report has loaded and its data source has
            ' been bound.
            blndata = True


            Return (vRepForm.m_Report)

        Catch ex As Exception
            ' The wrapped exception carries the method name and g_modName, and the Finally block
            ' still runs before it leaves the method.
            Throw LANVOVEXError(ex, "ShowBankParameter", g_modName, True)
        Finally
            ' This Finally block runs on every exit, including the early Nothing returns. Each
            ' local object is checked for Nothing before it is released.
            If Not dtlist Is Nothing Then
                dtlist.Clear()
                dtlist.Dispose()
                dtlist = Nothing
            End If
            If Not dtable Is Nothing Then
                dtable.Clear()
                dtable.Dispose()
                dtable = Nothing
            End If

            If Not vRepForm Is Nothing Then
                vRepForm = Nothing
            End If
            If Not dbPar Is Nothing Then
                dbPar = Nothing
            End If

        End Try

    End Function


End Class
