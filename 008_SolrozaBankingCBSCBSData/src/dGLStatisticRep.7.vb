' Builds a branch-wise general ledger statement in the temporary table GLPLSTDATA from the report
' lines held in a grid. It runs for each selected report date and each selected branch. For each
' date, the grid rows are split into blocks of consecutive rows that share a report number. Each
' block fills line amounts in a fixed order: balance lines first, then formula lines of type 3,
' then type 0. After that it can add rounding adjustments and recompute the formula lines. The
' class-level field strVTmpTable names the target table only while FillGLPLStBrwise runs, and
' GetRndDiff reads it during that call.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Functions.clsMain
Imports Solroza.Banking.CBS.Enums

Partial Public Class dGLStatisticRep
    Inherits CBSData.DataCommon

    ''' <summary>
    ''' Fills GLPLSTDATA for every date in mrepDate1 and every branch in mBranchSelection, driven by
    ''' the rows of the grid msFlexEntry. Row 0 of the grid is never read. Returns True only after
    ''' all dates finish. Any failed helper call, a date with no NDTLDATA rows, or an exception
    ''' makes it return False, and rows already written stay in the table.
    ''' </summary>
    Public Function FillGLPLStBrwise( _
    ByVal mReportNo As String, _
    ByVal mrepDate1 As Object, _
    ByVal msFlexEntry As Object, _
    ByVal mBranchSelection As String, _
    ByVal mTmpTable As String, _
    ByVal lngRndBy As Integer, _
    ByVal mRepFormat As Object, _
    ByVal mAllowDecimal As Object, _
    ByVal mDoRndAdj As Object) As Boolean
        Try
            Dim mRepCommand As OleDbCommand
            Dim strNTmpTable As String
            ' Index into ReDoLine and FROMRowNum of the block now being filled. It is a Byte, so
            ' at most 256 blocks can be addressed.
            Dim nReSet As Byte
            Dim FirstLine As Boolean
            ' ReDoLine(n) holds the first grid row of block n, and FROMRowNum(n) holds its last
            ' row; the two arrays always have the same length.
            Dim ReDoLine() As Object
            Dim lReDo As Byte
            Dim I As Integer
            Dim J As Integer, k As Byte, nAmtFld As Byte, M As String
            Dim mTmpTrans As DataTable
            Dim NTmpTrans As DataTable
            Dim FROMRowNum() As Object
            Dim lngERValue As Object
            Dim mAmountField As String
            Dim mStr As String
            Dim mDateArr() As String, mBranchArr() As String
            Dim mSQL As String
            Dim mLcount As Byte
            Dim mAmt As Double
            Dim strAmtField As String
            Try
                mRepCommand = New OleDbCommand
                NTmpTrans = New DataTable

                strAmtField = ""
                ' Class-level field read by GetRndDiff. It is cleared in the Finally below, so
                ' GetRndDiff only works while this method is running.
                strVTmpTable = "GLPLSTDATA"
                strNTmpTable = "NDTLDATA"

                With mRepCommand
                    .CommandType = CommandType.Text
                End With

                FirstLine = True

                ReDim ReDoLine(0)
                ReDim FROMRowNum(0)

                ' The first block always starts at grid row 1.
                ReDoLine(0) = 1
                lReDo = 1
                With msFlexEntry
                    ' Closes a block whenever column 0 changes value. Example: column 0 reads
                    ' 5,5,5,6,6 on rows 1 to 5, giving ReDoLine = {1,4} and FROMRowNum = {3,5}.
                    For I = 1 To (.Rows - 1)
                        If I > 1 Then
                            If Val(.TextMatrix(I, 0)) <> Val(.TextMatrix(I - 1, 0)) Then
                                FROMRowNum(lReDo - 1) = I - 1

                                ReDim Preserve ReDoLine(lReDo)
                                ReDim Preserve FROMRowNum(lReDo)

                                ReDoLine(lReDo) = I
                                lReDo = lReDo + 1
                            End If
                        End If
                    Next
                    FROMRowNum(lReDo - 1) = I - 1
                End With


                ' Each comma-separated entry is one report date, and the outer loop below runs
                ' once per entry.
                mDateArr = Split(mrepDate1, ",") 'To separate the Multiple Dates selected

                M = mReportNo

                mBranchArr = Split(mBranchSelection, ",")  'To separate the Muliple Branches selected

                For J = 0 To UBound(mBranchArr)
                    ' The quotes are stripped because every later SQL condition and the GetTBA
                    ' call wrap the branch code in quotes again.
                    mBranchArr(J) = Replace(mBranchArr(J), "'", "")
                Next J

                With msFlexEntry
                    'CREATE A LOOP AS PER NUMBER OF DATES SELECTED
                    For k = 0 To UBound(mDateArr)

                        ' A "Null" entry ends date processing; any entries after it are ignored.
                        If mDateArr(k) = "Null" Then Exit For

                        lngERValue = mDateArr(k)

                        ' Clears rows for this date under the report number passed in, before M is
                        ' reassigned to each block's own report number.
                        mRepCommand.CommandText = "DELETE FROM " & strVTmpTable & " WHERE REPDATE=" & FormatRepDate(lngERValue) & " AND REPNO=" & M
                        ExecuteCommand(mRepCommand, False)


                        If FirstLine Then
                            mTmpTrans = New DataTable
                            ' Rows of NDTLDATA for the date, ordered by ANNX1NO. FirstLine is
                            ' never set to False here, so this check runs for every date.
                            mSQL = "SELECT * FROM " & strNTmpTable & " WHERE ANNX1DT=" & FormatRepDate(lngERValue) & " ORDER BY ANNX1NO"
                            mTmpTrans = OpenDataTable(mSQL, TableName, True)
                            ' No detail rows for a date aborts the whole run through ErrLabel, and
                            ' the function returns False.
                            If mTmpTrans.Rows.Count <= 0 Then GoTo ErrLabel
                        End If

                        ' The base amount column. The first write of each line and branch goes to
                        ' AMOUNT with mode "I", and the four scaled columns follow with mode "U".
                        mAmountField = "AMOUNT"
                        mStr = "I"

                        ' Blocks are visited in the order 1, 2, ..., last, then 0. nReSet is one
                        ' ahead of lReDo except on the final pass, where it wraps to 0. Example:
                        ' three blocks are filled as 1, 2, 0; a single block is filled as 0. The
                        ' final pass leaves nReSet at 0, so the next date starts the same order
                        ' again.
                        For lReDo = 0 To UBound(ReDoLine)

                            If (lReDo = UBound(ReDoLine)) Then
                                nReSet = 0
                            Else
                                nReSet = nReSet + 1
                            End If

                            M = .TextMatrix(ReDoLine(nReSet), 0)

                            ' Clears this block's rows for the date, so rerunning a date replaces
                            ' its lines rather than adding to them.
                            mRepCommand.CommandText = "DELETE FROM " & strVTmpTable & " WHERE REPDATE=" & FormatRepDate(lngERValue) & " AND REPNO=" & M
                            ExecuteCommand(mRepCommand, False)

                            ' Pass 1 writes the balance lines, rows with column 5 equal to 1.
                            ' Formula lines of later passes can then read them from the temporary
                            ' table.
                            For I = ReDoLine(nReSet) To FROMRowNum(nReSet)
                                M = .TextMatrix(I, 0)

                                mAmt = 0
                                ' strPrnFlag is a class-level field, refreshed here from the
                                ' upper-cased first letter of column 4 for each row visited.
                                strPrnFlag = Left(UCase(.TextMatrix(I, 4)), 1)
                                mLcount = Val(.TextMatrix(I, 15))
                                ' Column 5 holds the line type: 1 is a balance line here, 3 and 0
                                ' are formula lines handled in the later passes.
                                Select Case .TextMatrix(I, 5)
                                    Case 1 'TOTAL BALANCE FOR ALL BRANCHES
                                        For J = 0 To UBound(mBranchArr)
                                            'To calculate the Total amount for the Scheme No. selected for all Branches
                                            If Not GetTBA(mAmt, M, lngERValue, .TextMatrix(I, 1), "'" & mBranchArr(J) & "'", "") Then
                                                GoTo ErrLabel
                                            End If
                                            ' Column 6 filters the sign. With "1", only a negative
                                            ' balance is kept, as a positive value: -250 becomes
                                            ' 250 and 400 becomes 0. With "2", negative balances
                                            ' become 0: -250 becomes 0 and 400 stays 400. Any
                                            ' other value keeps the balance as it is.
                                            If .TextMatrix(I, 6) = "1" Then
                                                If mAmt < 0 Then
                                                    mAmt = System.Math.Abs(mAmt)
                                                Else
                                                    mAmt = 0
                                                End If
                                            ElseIf .TextMatrix(I, 6) = "2" Then
                                                If mAmt < 0 Then
                                                    mAmt = 0
                                                End If
                                            End If
                                            ' Writes the AMOUNT figure with mode "I". Columns 1,
                                            ' 2, 16 and 9 of the row, mAllowDecimal and the branch
                                            ' code are passed along with it.
                                            If InsertGLPLSt(M, lngERValue, msFlexEntry.TextMatrix(I, 1), msFlexEntry.TextMatrix(I, 2), mAmt, .TextMatrix(I, 16), mAllowDecimal, msFlexEntry.TextMatrix(I, 9), mAmountField, "I", mBranchArr(J)) = False Then
                                                GoTo ErrLabel
                                            End If
                                        Next J
                                End Select

                            Next I

                            ' Pass 2 evaluates type-3 formula lines. Rows whose column 8 is 7 are
                            ' skipped here and in pass 3.
                            Dim ERow1 As Integer = ReDoLine(nReSet)
                            Dim ERowtill1 As Integer = FROMRowNum(nReSet)
                            For I = ERow1 To ERowtill1
                                M = .TextMatrix(I, 0)
                                If .TextMatrix(I, 8) <> 7 Then
                                    strPrnFlag = Left(UCase(.TextMatrix(I, 4)), 1)
                                    mAmt = 0
                                    If .TextMatrix(I, 5) = 3 Then
                                        For J = 0 To UBound(mBranchArr)
                                            ' CalcFormual evaluates the formula text in column 24
                                            ' over the ALMNO rows of strVTmpTable. It is
                                            ' restricted to this date, this report number and this
                                            ' branch, so only lines already written in this run
                                            ' can contribute.
                                            mAmt = Me.CalcFormual(mAmountField, "ALMNO", strVTmpTable, .TextMatrix(I, 24), "REPDATE=" & FormatRepDate(lngERValue) & " AND REPNO=" & M & " AND BRANCHCODE='" & mBranchArr(J) & "'")


                                            If InsertGLPLSt(M, lngERValue, msFlexEntry.TextMatrix(I, 1), msFlexEntry.TextMatrix(I, 2), mAmt, .TextMatrix(I, 16), mAllowDecimal, msFlexEntry.TextMatrix(I, 9), mAmountField, "I", mBranchArr(J)) = False Then
                                                GoTo ErrLabel
                                            End If
                                            ' The same formula is evaluated again on each of the
                                            ' four scaled amount columns. Each result updates the
                                            ' row just inserted, with mode "U".
                                            For nAmtFld = 2 To 5
                                                Select Case nAmtFld
                                                    Case 2
                                                        strAmtField = "AMOUNTINHN"
                                                    Case 3
                                                        strAmtField = "AMOUNTINTH"
                                                    Case 4
                                                        strAmtField = "AMOUNTINLAC"
                                                    Case 5
                                                        strAmtField = "AMOUNTINCR"
                                                End Select
                                                mAmt = 0
                                                mAmt = Me.CalcFormual(strAmtField, "ALMNO", strVTmpTable, .TextMatrix(I, 24), "REPDATE=" & FormatRepDate(lngERValue) & " AND REPNO=" & M & " AND BRANCHCODE='" & mBranchArr(J) & "'")
                                                If InsertGLPLSt(M, lngERValue, msFlexEntry.TextMatrix(I, 1), msFlexEntry.TextMatrix(I, 2), mAmt, .TextMatrix(I, 16), mAllowDecimal, msFlexEntry.TextMatrix(I, 9), strAmtField, "U", mBranchArr(J)) = False Then
                                                    GoTo ErrLabel
                                                End If
                                            Next nAmtFld
                                        Next J
                                    End If
                                End If
                            Next I

                            ' Pass 3 handles type-0 formula lines. It runs after pass 2, so a
                            ' type-0 formula sees the amounts of balance lines and type-3 lines of
                            ' the same block.
                            Dim ERow2 As Integer = ReDoLine(nReSet)
                            Dim ERowtill2 As Integer = FROMRowNum(nReSet)
                            For I = ERow2 To ERowtill2
                                M = .TextMatrix(I, 0)
                                If .TextMatrix(I, 8) <> 7 Then
                                    strPrnFlag = Left(UCase(.TextMatrix(I, 4)), 1)
                                    mAmt = 0
                                    If .TextMatrix(I, 5) = 0 Then
                                        For J = 0 To UBound(mBranchArr)
                                            mAmt = Me.CalcFormual(mAmountField, "ALMNO", strVTmpTable, .TextMatrix(I, 24), "REPDATE=" & FormatRepDate(lngERValue) & " AND REPNO=" & M & " AND BRANCHCODE='" & mBranchArr(J) & "'")
                                            If InsertGLPLSt(M, lngERValue, msFlexEntry.TextMatrix(I, 1), msFlexEntry.TextMatrix(I, 2), mAmt, .TextMatrix(I, 16), mAllowDecimal, msFlexEntry.TextMatrix(I, 9), mAmountField, "I", mBranchArr(J)) = False Then
                                                GoTo ErrLabel
                                            End If
                                            For nAmtFld = 2 To 5
                                                Select Case nAmtFld
                                                    Case 2
                                                        strAmtField = "AMOUNTINHN"
                                                    Case 3
                                                        strAmtField = "AMOUNTINTH"
                                                    Case 4
                                                        strAmtField = "AMOUNTINLAC"
                                                    Case 5
                                                        strAmtField = "AMOUNTINCR"
                                                End Select
                                                mAmt = 0
                                                mAmt = Me.CalcFormual(strAmtField, "ALMNO", strVTmpTable, .TextMatrix(I, 24), "REPDATE=" & FormatRepDate(lngERValue) & " AND REPNO=" & M & " AND BRANCHCODE='" & mBranchArr(J) & "'")
                                                If InsertGLPLSt(M, lngERValue, msFlexEntry.TextMatrix(I, 1), msFlexEntry.TextMatrix(I, 2), mAmt, .TextMatrix(I, 16), mAllowDecimal, msFlexEntry.TextMatrix(I, 9), strAmtField, "U", mBranchArr(J)) = False Then
                                                    GoTo ErrLabel
                                                End If
                                            Next nAmtFld

                                        Next J
                                    End If
                                End If
                            Next I


                            'FOR ROUNDED ADJUSTMENT OF FIGURES
                            'these section contains code to round up figures to nearest X multiples
                            If mDoRndAdj = 0 Then Continue For

                            ' Declared with an initializer inside the loop, so it is reset to
                            ' False for every block. It becomes True once any rounding adjustment
                            ' is written.
                            Dim flgIsValueCalculated As Boolean = False
                            Dim ERow4 As Integer = ReDoLine(nReSet)
                            Dim ERowtill4 As Integer = FROMRowNum(nReSet)
                            For I = ERow4 To ERowtill4
                                M = .TextMatrix(I, 0)
                                strPrnFlag = Left(UCase(.TextMatrix(I, 4)), 1)


                                mAmt = 0

                                ' Rounding adjustment lines are rows with column 17 equal to 1.
                                ' Columns 19 and 20 hold two line numbers to compare, and both
                                ' must be positive. Adjustments run only when mDoRndAdj is not 0;
                                ' otherwise the block ends after pass 3.
                                If .TextMatrix(I, 17) = 1 Then
                                    If Val(.TextMatrix(I, 19)) > 0 And Val(.TextMatrix(I, 20)) > 0 Then

                                        ' All five amount columns, AMOUNT included, are adjusted
                                        ' independently for each branch.
                                        For nAmtFld = 1 To 5
                                            Select Case nAmtFld
                                                Case 1
                                                    strAmtField = "AMOUNT"
                                                Case 2
                                                    strAmtField = "AMOUNTINHN"
                                                Case 3
                                                    strAmtField = "AMOUNTINTH"
                                                Case 4
                                                    strAmtField = "AMOUNTINLAC"
                                                Case 5
                                                    strAmtField = "AMOUNTINCR"
                                            End Select
                                            For J = 0 To UBound(mBranchArr)

                                                ' mAmt receives the column's total on line column 19
                                                ' minus its total on line column 20, for this
                                                ' branch.
                                                If Not GetRndDiff(mAmt, .TextMatrix(I, 19), .TextMatrix(I, 20), strAmtField, M, lngERValue, "BRANCHCODE='" & mBranchArr(J) & "'") Then
                                                    GoTo ErrLabel
                                                End If
                                                ' A positive difference is written unless column 21
                                                ' is "N", and a negative one unless column 22 is
                                                ' "N". The value is made positive and then negated
                                                ' when the matching flag is "D". Example: 1000.40
                                                ' against 1000.00 gives 0.40, so column 21 "D"
                                                ' writes -0.40 and any other value but "N" writes
                                                ' 0.40. A zero difference writes nothing.
                                                If mAmt > 0 And .TextMatrix(I, 21) <> "N" Then
                                                    flgIsValueCalculated = True
                                                    mAmt = System.Math.Abs(mAmt)
                                                    If .TextMatrix(I, 21) = "D" Then mAmt = mAmt * -1
                                                    If Not InsertGLPLSt(M, lngERValue, msFlexEntry.TextMatrix(I, 1), msFlexEntry.TextMatrix(I, 2), mAmt, .TextMatrix(I, 16), mAllowDecimal, msFlexEntry.TextMatrix(I, 9), strAmtField, "UR", mBranchArr(J)) Then
                                                        GoTo ErrLabel
                                                    End If

                                                ElseIf mAmt < 0 And .TextMatrix(I, 22) <> "N" Then
                                                    flgIsValueCalculated = True
                                                    mAmt = System.Math.Abs(mAmt)
                                                    If .TextMatrix(I, 22) = "D" Then mAmt = mAmt * -1
                                                    If Not InsertGLPLSt(M, lngERValue, msFlexEntry.TextMatrix(I, 1), msFlexEntry.TextMatrix(I, 2), mAmt, .TextMatrix(I, 16), mAllowDecimal, msFlexEntry.TextMatrix(I, 9), strAmtField, "UR", mBranchArr(J)) Then
                                                        GoTo ErrLabel
                                                    End If
                                                End If

                                            Next J

                                        Next nAmtFld
                                    End If
                                End If

                            Next I

                            'finally, reset the values in the ROUNDED value cloumns
                            If Not flgIsValueCalculated Then Continue For

                            ' When any adjustment was written, type-3 formula lines are recomputed
                            ' with mode "U" for all five columns, so their totals include the
                            ' adjustment amounts. Adjustment rows themselves are excluded.
                            For I = ReDoLine(nReSet) To FROMRowNum(nReSet)
                                If .TextMatrix(I, 17) <> 1 Then
                                    M = .TextMatrix(I, 0)
                                    If .TextMatrix(I, 8) <> 7 Then
                                        strPrnFlag = Left(UCase(.TextMatrix(I, 4)), 1)

                                        mAmt = 0
                                        If .TextMatrix(I, 5) = 3 Then
                                            For J = 0 To UBound(mBranchArr)
                                                mAmt = Me.CalcFormual(mAmountField, "ALMNO", strVTmpTable, .TextMatrix(I, 24), "REPDATE=" & FormatRepDate(lngERValue) & " AND REPNO=" & M & " AND BRANCHCODE='" & mBranchArr(J) & "'")
                                                If InsertGLPLSt(M, lngERValue, msFlexEntry.TextMatrix(I, 1), msFlexEntry.TextMatrix(I, 2), mAmt, .TextMatrix(I, 16), mAllowDecimal, msFlexEntry.TextMatrix(I, 9), mAmountField, "U", mBranchArr(J)) = False Then
                                                    GoTo ErrLabel
                                                End If
                                                For nAmtFld = 2 To 5
                                                    Select Case nAmtFld

                                                        Case 2
                                                            strAmtField = "AMOUNTINHN"
                                                        Case 3
                                                            strAmtField = "AMOUNTINTH"
                                                        Case 4
                                                            strAmtField = "AMOUNTINLAC"
                                                        Case 5
                                                            strAmtField = "AMOUNTINCR"
                                                    End Select
                                                    mAmt = 0
                                                    mAmt = Me.CalcFormual(strAmtField, "ALMNO", strVTmpTable, .TextMatrix(I, 24), "REPDATE=" & FormatRepDate(lngERValue) & " AND REPNO=" & M & " AND BRANCHCODE='" & mBranchArr(J) & "'")
                                                    If InsertGLPLSt(M, lngERValue, msFlexEntry.TextMatrix(I, 1), msFlexEntry.TextMatrix(I, 2), mAmt, .TextMatrix(I, 16), mAllowDecimal, msFlexEntry.TextMatrix(I, 9), strAmtField, "U", mBranchArr(J)) = False Then
                                                        GoTo ErrLabel
                                                    End If
                                                Next nAmtFld
                                            Next J
                                        End If
                                    End If
                                End If

                            Next I


                            ' Type-0 formula lines are recomputed last for the same reason, so
                            ' they see the refreshed type-3 results.
                            Dim ERow6 As Integer = ReDoLine(nReSet)
                            Dim ERowtill6 As Integer = FROMRowNum(nReSet)
                            For I = ERow6 To ERowtill6
                                If .TextMatrix(I, 17) <> 1 Then
                                    M = .TextMatrix(I, 0)
                                    If .TextMatrix(I, 8) <> 7 Then
                                        strPrnFlag = Left(UCase(.TextMatrix(I, 4)), 1)

                                        mAmt = 0

                                        If .TextMatrix(I, 5) = 0 Then
                                            For J = 0 To UBound(mBranchArr)
                                                mAmt = Me.CalcFormual(mAmountField, "ALMNO", strVTmpTable, .TextMatrix(I, 24), "REPDATE=" & FormatRepDate(lngERValue) & " AND REPNO=" & M & " AND BRANCHCODE='" & mBranchArr(J) & "'")
                                                If InsertGLPLSt(M, lngERValue, msFlexEntry.TextMatrix(I, 1), msFlexEntry.TextMatrix(I, 2), mAmt, .TextMatrix(I, 16), mAllowDecimal, msFlexEntry.TextMatrix(I, 9), mAmountField, "U", mBranchArr(J)) = False Then
                                                    GoTo ErrLabel
                                                End If
                                                For nAmtFld = 2 To 5
                                                    Select Case nAmtFld
                                                        Case 2
                                                            strAmtField = "AMOUNTINHN"
                                                        Case 3
                                                            strAmtField = "AMOUNTINTH"
                                                        Case 4
                                                            strAmtField = "AMOUNTINLAC"
                                                        Case 5
                                                            strAmtField = "AMOUNTINCR"
                                                    End Select

                                                    mAmt = 0

                                                    mAmt = Me.CalcFormual(strAmtField, "ALMNO", strVTmpTable, .TextMatrix(I, 24), "REPDATE=" & FormatRepDate(lngERValue) & " AND REPNO=" & M & " AND BRANCHCODE='" & mBranchArr(J) & "'")
                                                    If InsertGLPLSt(M, lngERValue, msFlexEntry.TextMatrix(I, 1), msFlexEntry.TextMatrix(I, 2), mAmt, .TextMatrix(I, 16), mAllowDecimal, msFlexEntry.TextMatrix(I, 9), strAmtField, "U", mBranchArr(J)) = False Then
                                                        GoTo ErrLabel
                                                    End If
                                                Next nAmtFld
                                            Next J
                                        End If
                                    End If
                                End If
                            Next I

                        Next lReDo
                    Next k
                End With

                ' Reached only after every date and block has been filled without a failure.
                FillGLPLStBrwise = True
                Exit Function

' Target of every GoTo on failure. The return value is never set to True on this path, so the
' function returns False.
ErrLabel:

                mRepCommand = Nothing

            Catch ex As Exception
                ' Any exception, for example from a late-bound grid call or a database call, also
                ' returns False.
                FillGLPLStBrwise = False
                Exit Function
            End Try
        Finally
            ' Runs on every exit path, so strVTmpTable is only set while this method is running.
            strVTmpTable = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rounding difference for an adjustment line: the strAmtFld amount of line pALMNo1 less that
    ''' of line pALMNo2 in the report's temporary table, for the report date and the branch
    ''' condition WhereCond. Any failure returns False.
    ''' </summary>
    Private Function GetRndDiff(ByRef pDiff As Double, ByVal pALMNo1 As Object, ByVal pALMNo2 As Object, ByVal strAmtFld As String, _
        ByVal mReportNo As String, ByVal mDt As Object, ByVal WhereCond As String) As Boolean
        ' Declared outside the Try so the Finally block can dispose it even when building the
        ' command fails.
        Dim cmd As Common.DbCommand = Nothing
        Try
            ' Parameter markers are written with ":" for an Oracle connection and "@" for any
            ' other database type.
            Dim p As String = IIf(DBType = EnumClass.DataBaseTypeEnum.ORACLE, ":", "@")
            ' Both conditional sums run in one pass over the matching rows, so the result is the
            ' column total on the first line minus that on the second. WhereCond is added to the
            ' SQL text as given, not as a parameter.
            cmd = GetDataCommand("SELECT SUM(CASE WHEN ALMNO=" & p & "ALM1 THEN " & strAmtFld & " ELSE 0 END)-SUM(CASE WHEN ALMNO=" & p & "ALM2 THEN " & strAmtFld & " ELSE 0 END) FROM " & strVTmpTable & _
                                 " WHERE REPNO=" & p & "REPNO AND REPDATE=" & p & "REPDATE AND " & WhereCond)
            ' Line numbers and the report number go through Val, so text that is not numeric is
            ' sent as 0.
            cmd.Parameters.Add(GetDBParameter(cmd, p & "ALM1", System.Data.DbType.Double, Val(pALMNo1)))
            cmd.Parameters.Add(GetDBParameter(cmd, p & "ALM2", System.Data.DbType.Double, Val(pALMNo2)))
            cmd.Parameters.Add(GetDBParameter(cmd, p & "REPNO", System.Data.DbType.Double, Val(mReportNo)))
            ' The date is bound as text in the format produced by FormatRepDate, the same helper
            ' FillGLPLStBrwise uses for REPDATE.
            cmd.Parameters.Add(GetDBParameter(cmd, p & "REPDATE", System.Data.DbType.String, FormatRepDate(mDt)))
            ' Appending "" turns a null or DBNull result into an empty string, and Val of that is
            ' 0. So when no rows match, the difference is 0 rather than an error.
            pDiff = Val(cmd.ExecuteScalar() & "")
            Return True
        Catch ex As Exception
            Return False
        Finally
            ' The command is disposed and cnClose is called whether the query succeeded or failed.
            If cmd IsNot Nothing Then cmd.Dispose()
            cnClose()
        End Try
    End Function

End Class
