' Builds deposit statement reports. GetNewDeposit binds a prepared DataTable to a Crystal report
' and fills its header text objects. checkDepositReport builds one summary row per checked deposit
' group. To do so it resets the DepositReportDetails table to obtain its empty column layout, then
' reads each group's four mapped numbers (map1 to map4) from depositMapping. From these it fills
' opening counts and balances, receipts, withdrawals and closing counts and balances through
' NoAcOpening, receivedBal, withdrawalBal, NoAcClosing and dBalances. GetAccounttype lists account
' types, optionally with a leading Selected column.
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class dDCBTdStatement
    Inherits clsCommon

    ''' <summary>
    ''' Returns Nothing with blnData untouched when dtData has no rows or the report cannot be
    ''' loaded; blnData becomes True only once the report is bound and about to be returned, so it
    ''' tells the caller whether a report came back.
    ''' </summary>
    Public Function GetNewDeposit(ByRef blnData As Boolean, ByVal dtData As DataTable, _
        ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument

        Dim rptObj As clsCallReport = New clsCallReport
        Try
            If dtData.Rows.Count <= 0 Then
                GetNewDeposit = Nothing
                Exit Function
            End If
            ' GetReport loads report 11178 into rptObj.m_Report; when it returns False nothing is
            ' assigned and the function ends returning Nothing.
            If rptObj.GetReport(11178, Enums.EnumClass.RptFileTypeEnum.CSDisk, True) = True Then

                ' Only the report's first database table is bound, so dtData's columns must match
                ' the fields that table expects.
                rptObj.m_Report.Database.Tables(0).SetDataSource(dtData)
                Dim RepText As TextObject
                RepText = rptObj.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle")
                RepText.Text = "Deposit As On : " & mWorkingDate.ToString("dd/MM/yyyy")
                RepText = rptObj.m_Report.ReportDefinition.ReportObjects.Item("txtBrName")
                RepText.Text = gStrRepHeader
                RepText = rptObj.m_Report.ReportDefinition.ReportObjects.Item("txtUser")
                ' User and terminal are joined by a slash, e.g. user U1 on terminal 3 shows "U1 /
                ' 3".
                RepText.Text = mUserId & " / " & (mTerminalId)

                RepText = rptObj.m_Report.ReportDefinition.ReportObjects.Item("txtSelection")
                ' Set to empty text so no selection description shows on this report.
                RepText.Text = ""
                blnData = True
                GetNewDeposit = rptObj.m_Report
            End If

        Catch ex As Exception
            ' Any failure, including a missing report object name, is wrapped by LANVOVEXError
            ' with the method and module name and rethrown.
            Throw LANVOVEXError(ex, "GetNewDeposit", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns an in-memory table shaped like DepositReportDetails with one row per checked item in
    ''' chklist. mdFDate is the period start used for opening figures, receipts and withdrawals,
    ''' mtxtdate is the period end used for closing figures and the end of the transaction range,
    ''' and mbrCode is the branch passed to the balance lookups. The dt argument is replaced by each
    ''' mapping lookup, so its incoming contents are not used.
    ''' </summary>
    Function checkDepositReport(ByVal chklist As System.Web.UI.WebControls.CheckBoxList, ByVal dt As DataTable, ByVal mdFDate As Date, ByVal mbrCode As Integer, ByVal mtxtdate As Date) As DataTable
        Dim mdtDepschemes As DataTable = New DataTable
        Dim dtGrouph As DataTable = New DataTable
        Dim drgrouph As DataRow
        Dim dBall As dBalances = New dBalances
        Try
            Dim mSql As String
            Dim i As Integer
            Dim opAGENST As Double
            Dim opOTHERCOOP As Double
            Dim opINSTITUTSTION As Double
            Dim opINDIVIDUAL As Double
            Dim j As Integer

            'checking Table exists or not
            mSql = "select * from sysobjects where name = 'DepositReportDetails'"
            ' sysobjects has a row per named database object, so no row here means the report
            ' table must be created first.
            mdtDepschemes = OpenDataTable(mSql, "", True)
            If mdtDepschemes.Rows.Count = 0 Then
                ' Either branch leaves DepositReportDetails present and empty before it is read
                ' below.
                NewDepCreateTable(2)
            Else
                'Truncating Table
                ExecuteQuery("truncate table DepositReportDetails", True, 180)
            End If
            mdtDepschemes = Nothing

            mSql = "select * from DepositReportDetails"
            ' Read only for its columns, since the table is empty here; rows are added to dtGrouph
            ' in memory and returned, not saved back by this method.
            dtGrouph = OpenDataTable(mSql, "", True)

            ' Only checked items get a row; with none checked, an empty table with the report
            ' columns is returned.
            For i = 0 To chklist.Items.Count - 1
                If chklist.Items(i).Selected = True Then
                    'original table contains row for group head
                    dt = OpenDataTable("select * from depositMapping where auto =" & VB.Val(chklist.Items(i).Value), "", True)
                    ' depositMapping must hold a row for the selected value. With no row, Rows(0)
                    ' throws and the error is rethrown through LANVOVEXError. A non-numeric value
                    ' gives Val 0, so the query looks for auto = 0.
                    With dt
                        drgrouph = dtGrouph.NewRow()
                        With drgrouph
                            ' GroupHead prefixes the list index, e.g. index 2 with text Savings
                            ' gives "2 Savings".
                            .Item("GroupHead") = i & " " & chklist.Items(i).Text
                            ' The four passes fill separate column sets of the same row: opening
                            ' (1), received (2), withdrawn (3) and closing (4). Descr is written
                            ' on every pass, so the added row keeps only the closing text.
                            For j = 1 To 4
                                If j = 1 Then
                                    opAGENST = 0
                                    opOTHERCOOP = 0
                                    opINSTITUTSTION = 0
                                    opINDIVIDUAL = 0
                                    .Item("Descr") = "Balance Of The Beginning Of Year"
                                    ' Account counts are fetched only for a positive map value;
                                    ' otherwise that count column keeps the new row's default,
                                    ' while the balance columns are filled for every map value.
                                    If VB.Val(dt.Rows(0)("map1")) > 0 Then
                                        ' IIf evaluates both branches, so NoAcOpening runs twice
                                        ' here and the stored value is the count itself, 0
                                        ' included.
                                        .Item("NoAcOpeningAGENST") = VB.IIf(NoAcOpening(CDbl(dt.Rows(0)("map1")), mdFDate) = 0, 0, NoAcOpening(CDbl(dt.Rows(0)("map1")), mdFDate))
                                    End If
                                    ' The opening balance is the closing balance of the map value
                                    ' as at mdFDate for branch mbrCode.
                                    .Item("OpBalanceAGENST") = dBall.GetClosingBalForTheGivenDate(CDbl(dt.Rows(0)("map1")), mdFDate, mbrCode)
                                    opAGENST = CDbl(dt.Rows(0)("map1"))
                                    If VB.Val(dt.Rows(0)("map2")) > 0 Then
                                        .Item("NoAcOpeningOTHERCOOP") = VB.IIf(NoAcOpening(CDbl(dt.Rows(0)("map2")), mdFDate) = 0, 0, NoAcOpening(CDbl(dt.Rows(0)("map2")), mdFDate))
                                    End If
                                    .Item("OpBalanceOTHERCOOP") = dBall.GetClosingBalForTheGivenDate(CDbl(dt.Rows(0)("map2")), mdFDate, mbrCode)
                                    opOTHERCOOP = CDbl(dt.Rows(0)("map2"))
                                    If VB.Val(dt.Rows(0)("map3")) > 0 Then
                                        .Item("NoAcOpeningINSTITUTION") = VB.IIf(NoAcOpening(CDbl(dt.Rows(0)("map3")), mdFDate) = 0, 0, NoAcOpening(CDbl(dt.Rows(0)("map3")), mdFDate))
                                    End If
                                    .Item("OpBalanceINSTITUTION") = dBall.GetClosingBalForTheGivenDate(CDbl(dt.Rows(0)("map3")), mdFDate, mbrCode)
                                    opINSTITUTSTION = CDbl(dt.Rows(0)("map3"))
                                    If VB.Val(dt.Rows(0)("map4")) > 0 Then
                                        .Item("NoAcOpeningINDIVIDUAL") = VB.IIf(NoAcOpening(CDbl(dt.Rows(0)("map4")), mdFDate) = 0, 0, NoAcOpening(CDbl(dt.Rows(0)("map4")), mdFDate))
                                    End If
                                    .Item("OpBalanceINDIVIDUAL") = dBall.GetClosingBalForTheGivenDate(CDbl(dt.Rows(0)("map4")), mdFDate, mbrCode)
                                    opINDIVIDUAL = CDbl(dt.Rows(0)("map4"))

                                ElseIf j = 2 Then
                                    opAGENST = 0
                                    opOTHERCOOP = 0
                                    opINSTITUTSTION = 0
                                    opINDIVIDUAL = 0
                                    .Item("Descr") = "Deposit Received Up To The Month"
                                    ' sum(amount) yields DBNull when no transaction matches, and
                                    ' IIf then stores 0; both branches are evaluated, so
                                    ' receivedBal runs twice per column.
                                    .Item("ReceivedAGENST") = VB.IIf(IsDBNull(receivedBal(CDbl(dt.Rows(0)("map1")), mdFDate, mtxtdate)) = True, 0, receivedBal(CDbl(dt.Rows(0)("map1")), mdFDate, mtxtdate))
                                    opAGENST = CDbl(dt.Rows(0)("map1"))
                                    .Item("ReceivedOTHERCOOP") = VB.IIf(IsDBNull(receivedBal(CDbl(dt.Rows(0)("map2")), mdFDate, mtxtdate)) = True, 0, receivedBal(CDbl(dt.Rows(0)("map2")), mdFDate, mtxtdate))
                                    opOTHERCOOP = CDbl(dt.Rows(0)("map2"))
                                    .Item("ReceivedINSTITUTION") = VB.IIf(IsDBNull(receivedBal(CDbl(dt.Rows(0)("map3")), mdFDate, mtxtdate)) = True, 0, receivedBal(CDbl(dt.Rows(0)("map3")), mdFDate, mtxtdate))
                                    opINSTITUTSTION = CDbl(dt.Rows(0)("map3"))
                                    .Item("ReceivedINDIVIDUAL") = VB.IIf(IsDBNull(receivedBal(CDbl(dt.Rows(0)("map4")), mdFDate, mtxtdate)) = True, 0, receivedBal(CDbl(dt.Rows(0)("map4")), mdFDate, mtxtdate))
                                    opINDIVIDUAL = CDbl(dt.Rows(0)("map4"))

                                ElseIf j = 3 Then
                                    opAGENST = 0
                                    opOTHERCOOP = 0
                                    opINSTITUTSTION = 0
                                    opINDIVIDUAL = 0
                                    .Item("Descr") = "Deposit Withdrawn"
                                    ' Same pattern as receipts, but withdrawalBal sums the crdr
                                    ' codes above 3.
                                    .Item("WithdrawalAGENST") = VB.IIf(IsDBNull(withdrawalBal(CDbl(dt.Rows(0)("map1")), mdFDate, mtxtdate)) = True, 0, withdrawalBal(CDbl(dt.Rows(0)("map1")), mdFDate, mtxtdate))
                                    opAGENST = CDbl(dt.Rows(0)("map1"))
                                    .Item("WithdrawalOTHERCOOP") = VB.IIf(IsDBNull(withdrawalBal(CDbl(dt.Rows(0)("map2")), mdFDate, mtxtdate)) = True, 0, withdrawalBal(CDbl(dt.Rows(0)("map2")), mdFDate, mtxtdate))
                                    opOTHERCOOP = CDbl(dt.Rows(0)("map2"))
                                    .Item("WithdrawalINSTITUTION") = VB.IIf(IsDBNull(withdrawalBal(CDbl(dt.Rows(0)("map3")), mdFDate, mtxtdate)) = True, 0, withdrawalBal(CDbl(dt.Rows(0)("map3")), mdFDate, mtxtdate))
                                    opINSTITUTSTION = CDbl(dt.Rows(0)("map3"))
                                    .Item("WithdrawalINDIVIDUAL") = VB.IIf(IsDBNull(withdrawalBal(CDbl(dt.Rows(0)("map4")), mdFDate, mtxtdate)) = True, 0, withdrawalBal(CDbl(dt.Rows(0)("map4")), mdFDate, mtxtdate))
                                    opINDIVIDUAL = CDbl(dt.Rows(0)("map4"))

                                ElseIf j = 4 Then
                                    opAGENST = 0
                                    opOTHERCOOP = 0
                                    opINSTITUTSTION = 0
                                    opINDIVIDUAL = 0
                                    .Item("Descr") = "Balance At The End Of The Month"
                                    If VB.Val(dt.Rows(0)("map1")) > 0 Then
                                        ' NoAcClosing counts up to mtxtdate instead of mdFDate, so
                                        ' accounts opened within the period are included in the
                                        ' closing count.
                                        .Item("NoAcClosingAGENST") = VB.IIf(NoAcClosing(CDbl(dt.Rows(0)("map1")), mtxtdate) = 0, 0, NoAcClosing(CDbl(dt.Rows(0)("map1")), mtxtdate))
                                    End If
                                    .Item("CLBalanceAGENST") = dBall.GetClosingBalForTheGivenDate(CDbl(dt.Rows(0)("map1").ToString), mtxtdate, mbrCode)
                                    opAGENST = CDbl(dt.Rows(0)("map1"))
                                    If VB.Val(dt.Rows(0)("map2")) > 0 Then
                                        .Item("NoAcClosingOTHERCOOP") = VB.IIf(NoAcClosing(CDbl(dt.Rows(0)("map2")), mtxtdate) = 0, 0, NoAcClosing(CDbl(dt.Rows(0)("map2")), mtxtdate))
                                    End If
                                    .Item("CLBalanceOTHERCOOP") = dBall.GetClosingBalForTheGivenDate(CDbl(dt.Rows(0)("map2").ToString), mtxtdate, mbrCode)
                                    opOTHERCOOP = CDbl(dt.Rows(0)("map2"))
                                    If VB.Val(dt.Rows(0)("map3")) > 0 Then
                                        .Item("NoAcClosingINSTITUTION") = VB.IIf(NoAcClosing(CDbl(dt.Rows(0)("map3")), mtxtdate) = 0, 0, NoAcClosing(CDbl(dt.Rows(0)("map3")), mtxtdate))
                                    End If
                                    .Item("CLBalanceINSTITUTION") = dBall.GetClosingBalForTheGivenDate(CDbl(dt.Rows(0)("map3").ToString), mtxtdate, mbrCode)
                                    If VB.Val(dt.Rows(0)("map4")) > 0 Then
                                        .Item("NoAcClosingINDIVIDUAL") = VB.IIf(NoAcClosing(CDbl(dt.Rows(0)("map4")), mtxtdate) = 0, 0, NoAcClosing(CDbl(dt.Rows(0)("map4")), mtxtdate))
                                    End If
                                    .Item("CLBalanceINDIVIDUAL") = dBall.GetClosingBalForTheGivenDate(CDbl(dt.Rows(0)("map4").ToString), mtxtdate, mbrCode)
                                    opINSTITUTSTION = CDbl(dt.Rows(0)("map4"))

                                End If
                            Next
                        End With
                        ' The row is added once, after all four passes have filled it.
                        dtGrouph.Rows.Add(drgrouph)
                    End With
                End If
            Next i
            Return dtGrouph

        Catch ex As Exception
            Throw LANVOVEXError(ex, "checkDepositReport", g_modName, True)
        Finally
            mdtDepschemes = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts accounts whose type is linked to map through accounttype.glaccountnumber, excluding
    ''' status 9 and opened on or before mdFDate. With no matching account type the count query is
    ''' skipped and 0, the Integer default, is returned.
    ''' </summary>
    Private Function NoAcOpening(ByVal map As Double, ByVal mdFDate As Date) As Integer
        Dim dt As DataTable = New DataTable
        Dim dtAcno As DataTable = New DataTable
        dt = OpenDataTable("select * from accounttype where glaccountnumber = " & map, "", True)
        Dim mActypeCode As String
        If dt.Rows.Count > 0 Then
            Dim drActypeCode As DataRow
            If dt.Rows.Count > 1 Then
                ' Codes are joined with commas for the IN list, e.g. codes 5 and 7 give "5,7" and
                ' "actype in (5,7)". No comma precedes the first code because an unset String
                ' compares equal to "".
                For Each drActypeCode In dt.Rows
                    If mActypeCode <> "" Then mActypeCode = mActypeCode & ","
                    mActypeCode = mActypeCode & drActypeCode.Item("Code")
                Next
            Else
                mActypeCode = dt.Rows(0)("Code")
            End If
            dtAcno = OpenDataTable("select count(*) from accounts where actype in (" & mActypeCode & ") and status <> 9 and openingdate <= '" & mdFDate.ToString(SQLDATEFORMAT(False)) & "'", "", True)
            ' count(*) returns exactly one row, so Rows(0) always exists here.
            NoAcOpening = dtAcno.Rows(0).Item(0)
        End If
        dt = Nothing
        dtAcno = Nothing
    End Function

    ''' <summary>
    ''' Runs the same count as NoAcOpening, up to the date passed (checkDepositReport passes the period end).
    ''' </summary>
    Private Function NoAcClosing(ByVal map As Double, ByVal mdFDate As Date) As Integer
        ' As in NoAcOpening, 0 is returned when accounttype has no row for map.
        Dim dt As DataTable = New DataTable
        Dim dtAcno As DataTable = New DataTable
        dt = OpenDataTable("select * from accounttype where glaccountnumber = " & map, "", True)
        Dim mActypeCode As String
        If dt.Rows.Count > 0 Then
            Dim drActypeCode As DataRow
            If dt.Rows.Count > 1 Then
                For Each drActypeCode In dt.Rows
                    If mActypeCode <> "" Then mActypeCode = mActypeCode & ","
                    mActypeCode = mActypeCode & drActypeCode.Item("Code")
                Next
            Else
                mActypeCode = dt.Rows(0)("Code")
            End If
            dtAcno = OpenDataTable("select count(*) from accounts where actype in (" & mActypeCode & ") and status <> 9 and openingdate <= '" & mdFDate.ToString(SQLDATEFORMAT(False)) & "'", "", True)
            NoAcClosing = dtAcno.Rows(0).Item(0)
        End If
        dt = Nothing
        dtAcno = Nothing
    End Function

    ''' <summary>
    ''' Sums authorised transactions on account number map from mdFDate to mDate inclusive,
    ''' excluding status 1, for Type below 26 and crdr below 4. The result is returned as Object
    ''' because a sum over no rows is DBNull, which the caller turns into 0.
    ''' </summary>
    Private Function receivedBal(ByVal map As Double, ByVal mdFDate As Date, ByVal mDate As Date) As Object
        Dim dtRecodBalance As DataTable = New DataTable
        dtRecodBalance = OpenDataTable("select sum(amount) from monthlytransactions where acno = " & map & " and trndate >= '" & mdFDate.ToString(SQLDATEFORMAT(False)) & "' and trndate <= '" & mDate.ToString(SQLDATEFORMAT(False)) & "' and status <> 1 and authorised = 1 and Type < 26 and crdr < 4", "", True)
        receivedBal = dtRecodBalance.Rows(0).Item(0)
    End Function

    ''' <summary>
    ''' Same filter as receivedBal except crdr above 3, so for whole-number crdr codes the two sums
    ''' cover the transactions without overlap.
    ''' </summary>
    Private Function withdrawalBal(ByVal map As Double, ByVal mdFDate As Date, ByVal mDate As Date) As Object
        Dim dtwithdraw As DataTable = New DataTable
        dtwithdraw = OpenDataTable("select sum(amount) from monthlytransactions where acno = " & map & " and trndate >= '" & mdFDate.ToString(SQLDATEFORMAT(False)) & "' and trndate <= '" & mDate.ToString(SQLDATEFORMAT(False)) & "' and status <> 1 and authorised = 1 and Type < 26 and crdr > 3", "", True)
        withdrawalBal = dtwithdraw.Rows(0).Item(0)
    End Function

    ''' <summary>
    ''' With mSelected True the query becomes "Select 0 as Selected, Code, AlphaCode as Descr From
    ''' Accounttype Order By Code"; rows come back ordered by Code either way.
    ''' </summary>
    Function GetAccounttype(Optional ByVal mSelected As Boolean = False) As DataTable

        Try
            Dim mSql As String = "Select "
            If mSelected Then mSql += " 0 as Selected ,"
            mSql += " Code , AlphaCode as Descr From Accounttype Order By Code"
            GetAccounttype = OpenDataTable(mSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccounttype", g_modName, True)
        End Try
    End Function

End Class
