' Checks that daily report data exists, builds and fills temporary report tables, and reads and
' writes the stored Friday amount and the per-report GL format. Every method returns a Boolean
' success flag instead of throwing: an exception is caught and returned as False, and each "Exit
' Try" also ends in False, because control leaves the Try block and reaches End Function without
' setting a result. Dates reach SQL as yyyyMMdd numbers, either through FormatRepDate or through
' Format directly. FillSect1824 stores its table name in the shared strVTmpTable, and InsertAnnx1
' writes the shared strPrnFlag into every row it inserts.
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums

Partial Public Class dGLStatisticRep
    Inherits DataCommon

    ''' <summary>
    ''' Turns a date into its yyyyMMdd report key, which is also spliced directly into SQL.
    ''' NumberStyles.None accepts only digits, with no sign, spaces or separators, so anything else
    ''' throws FormatException, which the callers catch and return as False.
    ''' </summary>
    Private Function FormatRepDate(ByVal vDt As Object) As String
        ' CDate goes through the current culture, so a string date such as "03/04/2024" is read by
        ' the machine's date order before it is reformatted.
        Dim strRepDt As String = Format(CDate(vDt), "yyyyMMdd")
        Dim lngDt As Long
        If Not Long.TryParse(strRepDt, Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, lngDt) Then
            Throw New FormatException()
        End If
        Return strRepDt
    End Function

    ''' <summary>
    ''' Looks up the amount for the date band that contains vFDT and returns it through TBAMT as a
    ''' rounded, unsigned whole number.
    ''' </summary>
    Private Function GetFridayAmt(ByRef TBAMT As Double, ByVal vFDT As Object) As Boolean
        Try
            Dim dtFriday As New DataTable
            Dim strSQL As String = "SELECT Amount FROM FRIDAYDATE WHERE FROMDT <= " & FormatRepDate(vFDT) & " AND TODATE >= " & FormatRepDate(vFDT)
            dtFriday = New DataTable
            dtFriday = OpenDataTable(strSQL, TableName, True)

            ' No matching band gives False, and TBAMT keeps its value.
            If dtFriday.Rows.Count <= 0 Then Exit Try
            With dtFriday
                ' If two or more bands overlap the date, TBAMT is left as it was but the function
                ' still returns True.
                If .Rows.Count = 1 Then
                    ' Val of an empty or null cell gives 0, and -1234.6 becomes 1235 after
                    ' rounding and Math.Abs.
                    TBAMT = Math.Abs(Math.Round(Val(.Rows(0).Item("Amount") & ""), 0))
                End If
            End With

            Return True
        Catch exp As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes TBAMT, rounded to a whole number, into the FRIDAYDATE row whose BASEDT equals vFDT.
    ''' </summary>
    Private Function UpdateFriday(ByRef TBAMT As Double, ByVal vFDT As Object) As Boolean
        Try
            Dim cmdUpdate As New OleDbCommand

            ' The amount is concatenated into the SQL text rather than passed as a parameter.
            Dim strSQL As String = "UPDATE FRIDAYDATE SET AMOUNT = " & Math.Round(TBAMT, 0) _
                & " WHERE BASEDT = " & FormatRepDate(vFDT) & " "

            With cmdUpdate
                .CommandType = CommandType.Text
                .CommandText = strSQL
                ExecuteCommand(cmdUpdate, False)
            End With

            Return True
        Catch exp As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' AddUpd "I" inserts a full annexure row with the amount scaled into several units, and "UR"
    ''' overwrites the single column named in strAmtFld on the row matched by number, description
    ''' and date; any other code leaves CommandText empty, so the execute fails and the function
    ''' returns False.
    ''' </summary>
    Private Function InsertAnnx1(ByVal strVTmpTable As String, ByVal mALMNo As Object, ByVal malmDesc As Object, ByVal mAmt As Object, _
                                 ByVal AnnxDt As Object, ByVal ForFriAmtWoRndAmt As Object, ByVal AddUpd As String, ByVal strAmtFld As String, ByVal mWoDecimal As Object) As Boolean

        Try
            Dim cmd As New OleDbCommand
            Dim lngRndingBy As Byte

            With cmd
                .CommandType = CommandType.Text
                If AddUpd = "I" Then
                    .CommandText = "INSERT INTO " & strVTmpTable & "(ANNX1NO,DESCR,ANNX1DT,AMOUNT,ANNX1FLAG,AMOUNTWORND,AMOUNTINHN,AMOUNTINTH,AMOUNTINLAC,AMOUNTINCR)" _
                        & " VALUES(?,?,?,?,?,?,?,?,?,?)"
                    ' OleDb parameters are positional, so the ten parameters must follow the order
                    ' of the ten "?" markers.
                    For intP As Integer = 0 To 9
                        .Parameters.Add(New OleDbParameter)
                    Next

                    .Parameters(0).Value = mALMNo
                    .Parameters(1).Value = malmDesc
                    .Parameters(2).Value = Format(AnnxDt, "yyyyMMdd")
                    .Parameters(3).Value = Math.Round(Val(mAmt), 0)
                    .Parameters(4).Value = strPrnFlag
                    .Parameters(5).Value = ForFriAmtWoRndAmt

                    ' mWoDecimal picks the decimals kept in the scaled amounts: 0 gives whole
                    ' numbers, and any other value gives two places.
                    If mWoDecimal = 0 Then
                        lngRndingBy = 0
                    Else
                        lngRndingBy = 2
                    End If

                    ' With mAmt 12345678 and whole numbers, these store 123457, 12346, 123 and 1,
                    ' and with two places they store 123456.78, 12345.68, 123.46 and 1.23.
                    ' Math.Round sends exact halves to the even digit.
                    .Parameters(6).Value = Math.Round(mAmt / 100, lngRndingBy)
                    .Parameters(7).Value = Math.Round(mAmt / 1000, lngRndingBy)
                    .Parameters(8).Value = Math.Round(mAmt / 100000, lngRndingBy)
                    .Parameters(9).Value = Math.Round(mAmt / 10000000, lngRndingBy)

                ElseIf AddUpd = "UR" Then
                    ' Column and table names cannot be OleDb parameters, so they are spliced into
                    ' the SQL text, while the values are bound.
                    .CommandText = "UPDATE " & strVTmpTable & " SET " & strAmtFld & "=? WHERE ANNX1NO=? AND DESCR=? AND ANNX1DT=?"
                    For intP As Integer = 0 To 3
                        .Parameters.Add(New OleDbParameter)
                    Next

                    ' The "UR" path stores mAmt unrounded.
                    .Parameters(0).Value = mAmt
                    .Parameters(1).Value = mALMNo
                    .Parameters(2).Value = malmDesc
                    .Parameters(3).Value = Format(AnnxDt, "yyyyMMdd")
                End If
                ExecuteCommand(cmd, False)
            End With
            Return True
        Catch exp As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' vDt1 is a comma-separated list of dates, with "Null" entries skipped. Each date must have a
    ''' GLPLSTDATA row for the report number and, when blnNDTLRequired is set, an NDTLDATA row as
    ''' well. The first date that is missing either row makes the function return False.
    ''' </summary>
    Public Function ValidateFields(ByVal vDt1 As Object, ByVal mBranchSelection As String, ByRef mBranchString As String, ByRef strNDTL As String, ByRef blnNDTLRequired As Boolean, ByVal mRepNo As String, ByRef strGLPLDataE As Object) As Boolean
        Try
            Dim intI As Byte
            Dim strCost As String = ""
            Dim dtTempTable As DataTable

            Dim strDt As String() = Split(vDt1, ",")


            For intI = 0 To UBound(strDt)
                If strDt(intI) = "Null" Then Continue For

                ' A line is appended for each non-null date before that date is checked, so
                ' mBranchString may already hold the failing date when False is returned.
                mBranchString = mBranchString & vbCr & "For Date " & strDt(intI) & " : " & strCost

                If blnNDTLRequired = True Then
                    dtTempTable = New DataTable
                    ' Only existence matters, so one row is fetched, with rownum on Oracle and TOP
                    ' 1 on the other databases.
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        dtTempTable = OpenDataTable("Select * from (SELECT * FROM NDTLDATA WHERE ANNX1DT=" & FormatRepDate(strDt(intI)) & ") where rownum <2", "", True)
                    Else
                        dtTempTable = OpenDataTable("SELECT TOP 1 * FROM NDTLDATA WHERE ANNX1DT=" & FormatRepDate(strDt(intI)), "", True)
                    End If
                    If dtTempTable.Rows.Count <= 0 Then Exit Try
                End If

                dtTempTable = New DataTable

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Val turns a non-numeric report number into 0, so the SQL stays numeric.
                    dtTempTable = OpenDataTable("Select * From (SELECT * FROM GLPLSTDATA WHERE REPDATE=" & FormatRepDate(strDt(intI)) & " AND REPNO=" & Val(mRepNo) & ") where Rownum < 2", "", True)
                Else
                    dtTempTable = OpenDataTable("SELECT TOP 1 * FROM GLPLSTDATA WHERE REPDATE=" & FormatRepDate(strDt(intI)) & " AND REPNO=" & Val(mRepNo), "", True)
                End If

                If dtTempTable.Rows.Count <= 0 Then Exit Try
            Next intI


            Return True
        Catch exp As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Recreates mTmpTable with one row per day from mrepDate1 to mrepDate2. For each day, every
    ''' grid row whose column 5 is 5 supplies the AMOUNTWORND value of the NDTLDATA entry named in
    ''' its column 9, scaled by lngRndBy.
    ''' </summary>
    Public Function FillSect1824(ByVal mReportNo As String, ByVal mrepDate1 As Object, ByVal mrepDate2 As Object, _
                                 ByVal msFlexEntry As Object, ByVal mBranchSelection As String, ByVal mTmpTable As String, lngRndBy As Integer) As Boolean

        Try
            Dim intJ As Integer
            Dim strMemTable As String
            Dim mfldAmt As String
            Dim cmd1824 As OleDbCommand
            Dim dblAmt1824 As Double
            Dim rsExistingRec As DataTable
            Dim strAddUpd As String
            Dim dtDate As DateTime

            cmd1824 = New OleDbCommand
            ' A reversed range returns False before any table is touched.
            If mrepDate1 > mrepDate2 Then Exit Function
            ' Stores the table name in the shared field so other methods in the class can use it.
            strVTmpTable = mTmpTable

            ' Any earlier copy is dropped first, so the CREATE below does not fail on an existing
            ' name.
            If CheckTableExists(mTmpTable) Then DropTableExist(mTmpTable, True)

            strMemTable = "NDTLDATA"
            With cmd1824
                .CommandType = CommandType.Text
                ' ANNX1DT is the primary key, so each date has exactly one row, inserted by grid
                ' row 1 and updated by the rows after it.
                .CommandText = "Create table " & mTmpTable & " (  ANNX1DT INT Not Null, " _
                    & " AMOUNT1 Numeric(19,4) Default 0, AMOUNT2 Numeric(19,4) Default 0, " _
                    & "Constraint PK_" & mTmpTable & " PRIMARY KEY(ANNX1DT))"
                ExecuteCommand(cmd1824, False)
            End With

            With msFlexEntry
                dtDate = mrepDate1
                Do While dtDate <= mrepDate2
                    rsExistingRec = New DataTable
                    rsExistingRec = OpenDataTable("SELECT * FROM " & strMemTable & " WHERE ANNX1DT=" & Format(dtDate, "yyyyMMdd") & " ORDER BY ANNX1NO", "", True)
                    ' A day with no NDTLDATA rows aborts the whole fill and drops the partial
                    ' table.
                    If rsExistingRec.Rows.Count <= 0 Then
                        DropTableExist(mTmpTable, True)
                        Exit Try
                    End If
                    ' Grid row intJ writes column "AMOUNT" & intJ, so row 1 fills AMOUNT1 and row
                    ' 2 fills AMOUNT2.
                    For intJ = 1 To .Rows - 1
                        mfldAmt = "AMOUNT" & Trim(Str(intJ))
                        If intJ = 1 Then
                            strAddUpd = "I"
                        Else
                            strAddUpd = "U"
                        End If
                        dblAmt1824 = 0
                        Select Case .TextMatrix(intJ, 5)
                            Case 5  ' AMOUNT (WITHOUT FRIDAY CALCULATION)
                                dblAmt1824 = 0
                                ' If no entry matches, or column 9 is blank, the amount stays 0,
                                ' and if several entries match, the last one wins.
                                If Trim(.TextMatrix(intJ, 9)) <> "" Then
                                    If rsExistingRec.Rows.Count > 0 Then
                                        For Each rsExistingRec_Row As DataRow In rsExistingRec.Rows
                                            If rsExistingRec_Row("ANNX1NO") = .TextMatrix(intJ, 9) Then
                                                dblAmt1824 = Val(rsExistingRec_Row("AMOUNTWORND") & "")
                                            End If
                                        Next
                                    End If
                                End If

                                ' lngRndBy is the display unit, so 2500000 with lngRndBy 100000 is
                                ' stored as 25.
                                dblAmt1824 = Math.Round(dblAmt1824 / lngRndBy, 0)
                                ' A failed write also drops the table, so callers never see a
                                ' partly filled table.
                                If InsertSect1824(mTmpTable, dblAmt1824, dtDate, strAddUpd, mfldAmt) = False Then
                                    DropTableExist(mTmpTable, True)
                                    Exit Try
                                End If
                        End Select
                    Next
                    rsExistingRec = Nothing
                    dtDate = DateAdd(DateInterval.Day, 1, dtDate)
                Loop
            End With
            Return True
        Catch exp As Exception
            ' Cleanup on an exception drops the table as well, whether or not it was created.
            If mTmpTable <> "" Then DropTableExist(mTmpTable, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' AddUpd "I" inserts the date row with one amount, and any other value updates InAmountFld on
    ''' that date's row.
    ''' </summary>
    Private Function InsertSect1824(ByVal strVTmpTable As String, ByVal mAmt As Object, ByVal AnnxDt As Object, _
                            ByVal AddUpd As String, ByVal InAmountFld As String) As Boolean

        Dim cmd As OleDbCommand
        Dim strSQL As String
        Try

            cmd = New OleDbCommand
            strSQL = ""
            With cmd
                .CommandType = CommandType.Text
                ' The two parameters are added once, and each branch assigns them in its own "?"
                ' order.
                .Parameters.Add(New OleDbParameter)
                .Parameters.Add(New OleDbParameter)
                If AddUpd = "I" Then
                    .CommandText = "INSERT INTO " & strVTmpTable & "(ANNX1DT," & InAmountFld & ") VALUES(?,?)"
                    .Parameters(0).Value = Format(AnnxDt, "yyyyMMdd")
                    .Parameters(1).Value = Math.Round(Val(mAmt), 0)

                Else
                    .CommandText = "UPDATE " & strVTmpTable & " SET " & InAmountFld & "=? WHERE ANNX1DT=?"
                    .Parameters(0).Value = Math.Round(Val(mAmt), 0)
                    .Parameters(1).Value = Format(AnnxDt, "yyyyMMdd")
                End If
                ExecuteCommand(cmd, False)
            End With
            Return True
        Catch exp As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the stored format for repNo by deleting and then inserting, so at most one row per
    ''' report is left by this method.
    ''' </summary>
    Public Function UpdateSelGL(ByVal repNo As Short, ByVal RepFormat As Short) As Boolean
        Dim cmd As OleDbCommand
        Try
            cmd = New OleDbCommand

            With cmd
                .CommandType = CommandType.Text
                ' The delete runs before any parameters are added, so it executes with an empty
                ' parameter list, and the insert then reuses the same command.
                .CommandText = "DELETE FROM RPTGLPLST WHERE REPNO=" & repNo
                ExecuteCommand(cmd, False)
                .CommandText = "INSERT INTO RPTGLPLST(REPNO,RPTFORMAT) VALUES(?,?)"
                .Parameters.Add(New OleDbParameter)
                .Parameters.Add(New OleDbParameter)
                .Parameters(0).Value = repNo
                .Parameters(1).Value = RepFormat
                ExecuteCommand(cmd, False)
            End With
            Return True
        Catch exp As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False when repNo has no stored row and leaves RepFormat unchanged.
    ''' </summary>
    Public Function FillSelGL(ByVal repNo As Short, ByRef RepFormat As Short) As Boolean
        Dim dt As DataTable
        Try
            dt = New DataTable

            dt = OpenDataTable(dbHelper.GetSelectQuery("RPTGLPLST") & " WHERE REPNO=" & repNo, "", True)
            If dt.Rows.Count > 0 Then
                With dt
                    If .Rows.Count > 0 Then
                        ' An empty cell reads as 0 through Val.
                        RepFormat = CShort(Val(.Rows(0).Item("RPTFormat") & ""))
                    End If
                End With
            Else
                Exit Try
            End If
            Return True
        Catch exp As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' strNDTL is always cleared. When blnNDTLRequired is False this returns True at once, and
    ''' otherwise every day from mStartDt to mEndDt inclusive must have at least one NDTLDATA row.
    ''' </summary>
    Public Function CheckNDTLData(ByVal mRepNo As String, ByVal mStartDt As Object, ByVal mEndDt As Object, ByRef strNDTL As String, ByRef blnNDTLRequired As Boolean) As Boolean
        Try
            strNDTL = ""

            If Not blnNDTLRequired Then
                Return True
            End If

            ' A start date after the end date is treated as a failure.
            If mStartDt > mEndDt Then Exit Try
            Dim dtTable As DataTable
            Dim baseDt As DateTime

            baseDt = mStartDt
            Do While baseDt <= mEndDt
                dtTable = New DataTable
                Dim strSQL As String

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strSQL = "Select * from (SELECT * FROM NDTLDATA WHERE ANNX1DT=" & Format(baseDt, "yyyyMMdd") & ") where Rownum < 2"
                Else
                    strSQL = "SELECT TOP 1 * FROM NDTLDATA WHERE ANNX1DT=" & Format(baseDt, "yyyyMMdd")
                End If

                dtTable = OpenDataTable(strSQL, TableName, True)

                ' The first day without data stops the scan and returns False.
                If dtTable.Rows.Count <= 0 Then Exit Try
                baseDt = DateAdd(DateInterval.Day, 1, baseDt)
            Loop
            Return True
        Catch exp As Exception
            Return False
        End Try
    End Function
End Class
