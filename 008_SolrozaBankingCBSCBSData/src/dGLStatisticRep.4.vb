' Builds the daily figures of an annexure report into the NDTLDATA table, one date at a time over
' an inclusive date range. For each date it clears that date's rows, then walks the grid rows
' three times: first fetched or entered amounts, then total rows, then simple-figure rows. This
' order lets later passes evaluate formulas over rows already written for the same date. Each
' figure is stored through InsertAnnx1, and flagged rows are also passed to UpdateFriday. A
' failing helper or any exception ends the run with False.
Imports System.Data.OleDb
Imports System.Data.Common

Partial Public Class dGLStatisticRep
    Inherits DataCommon
    ''' <summary>
    ''' Grid columns read here: 1 and 2 are passed to InsertAnnx1, 5 chooses how the amount is
    ''' found, 6 chooses the asset or liability sign rule, 8 marks Friday rows, and 10 goes to
    ''' GetTBA. Column 24 holds a formula, or from 24 onward one entered amount per day. The
    ''' function returns True only when every date in the range is written.
    ''' </summary>
    Public Function FillAnnx1(ByVal mReportNo As String, ByVal mrepDate1 As Object, ByVal mrepDate2 As Object, ByVal msFlexEntry As Object, ByVal mBranchSelection As String, ByVal mTmpTable As String, ByVal lngRndBy As Integer, ByVal mWoDecimal As Object) As Boolean
        Dim dblAmt As Double
        Dim dblAmtRound As Double
        Dim mCmd As OleDb.OleDbCommand
        Dim mCurrDate As Date
        Dim intCounter As Integer
        ' Day index within the range, starting at 0; as a Byte it overflows on the increment after
        ' the 256th day, so such a range ends in the Catch with False.
        Dim bytCounter As Byte
        Dim i As Integer
        Dim mColumn, mFigure, mQuery As String
        Try
            mColumn = ""
            mQuery = ""
            ' A start date after the end date leaves the Try with no Return, so the function gives
            ' back False.
            If mrepDate1 > mrepDate2 Then Exit Try
            ' The mTmpTable argument is replaced here, so every delete, insert and formula reads
            ' "NDTLDATA" whatever the caller passed. That table keeps the figures of every date and
            ' is not dropped.
            mTmpTable = "NDTLDATA"
            With msFlexEntry
                mCurrDate = mrepDate1
                bytCounter = 0
                While mCurrDate <= mrepDate2
                    mCmd = New OleDb.OleDbCommand
                    With mCmd
                        .CommandType = CommandType.Text
                    End With
                    ' Deleting this date's rows first keeps a rerun over the same dates from
                    ' doubling the figures; the date is written as eight digits, year then month
                    ' then day, the same key the formulas below filter on.
                    mCmd.CommandText = "DELETE FROM " & mTmpTable & " WHERE ANNX1DT=" & Format(mCurrDate, "yyyyMMdd")
                    ExecuteCommand(mCmd, False)
                    mFigure = "AMOUNT"
                    For i = 1 To .Rows - 1
                        dblAmt = 0
                        ' The first letter of column 4, upper-cased, is kept in strPrnFlag before
                        ' the row is written, and it is set again on each row of every pass.
                        strPrnFlag = Left(UCase(.TextMatrix(i, 4)), 1)
                        ' First-level figures are written with column code I; the scaled copies of
                        ' totals and simple figures below use UR instead.
                        mColumn = "I"
                        Select Case .TextMatrix(i, 5)
                            Case 1
                                ' Type 1 takes a balance from GetTBA using the row's column 1 and
                                ' column 10 values and the branch selection.
                                If GetTBA(dblAmt, mReportNo, mCurrDate, .TextMatrix(i, 1), mBranchSelection, .TextMatrix(i, 10)) = False Then Exit Try
                                If (.TextMatrix(i, 6)) = "1" Then ''Assets
                                    ' Assets keep only a negative balance, turned positive: -500
                                    ' becomes 500 and 300 becomes 0. Liabilities drop negatives to
                                    ' 0, and any other column 6 value leaves the balance
                                    ' unchanged.
                                    If dblAmt < 0 Then dblAmt = Math.Abs(dblAmt) Else dblAmt = 0
                                ElseIf .TextMatrix(i, 6) = "2" Then ''Liabilities
                                    If dblAmt < 0 Then dblAmt = 0
                                End If
                                dblAmtRound = dblAmt
                                If InsertAnnx1(mTmpTable, msFlexEntry.TextMatrix(i, 1), msFlexEntry.TextMatrix(i, 2), dblAmt, mCurrDate, dblAmtRound, mColumn, mFigure, mWoDecimal) = False Then Exit Try
                            Case 2
                                ' Type 2 uses entered amounts, one grid column per day: the first
                                ' date reads column 24 and the third reads column 26. Val turns
                                ' text that does not start with a number into 0.
                                dblAmt = Val(.TextMatrix(i, 24 + bytCounter))
                                dblAmtRound = dblAmt
                                If InsertAnnx1(mTmpTable, msFlexEntry.TextMatrix(i, 1), msFlexEntry.TextMatrix(i, 2), dblAmt, mCurrDate, dblAmtRound, mColumn, mFigure, mWoDecimal) = False Then Exit Try
                            Case 4 ''Current Week Figures
                                ' Type 4 takes its amount from GetFridayAmt for the current date.
                                If GetFridayAmt(dblAmt, mCurrDate) = False Then Exit Try
                                dblAmtRound = dblAmt
                                If InsertAnnx1(mTmpTable, msFlexEntry.TextMatrix(i, 1), msFlexEntry.TextMatrix(i, 2), dblAmt, mCurrDate, dblAmtRound, mColumn, mFigure, mWoDecimal) = False Then Exit Try
                        End Select
                        If .TextMatrix(i, 8) = 8 Then ''Friday Performance & Todays Figure is Copied to Fridays
                            If UpdateFriday(dblAmtRound, mCurrDate) = False Then Exit Try
                        End If
                    Next i
                    ' Totals run only after every type 1, 2 and 4 row of the date is inserted,
                    ' because their column 24 formulas are evaluated over rows already stored for
                    ' this date.
                    For i = 1 To .Rows - 1
                        strPrnFlag = Left(UCase(.TextMatrix(i, 4)), 1)
                        Select Case .TextMatrix(i, 5)
                            Case 3 ''Total Figures
                                ' The first pass evaluates the formula over AMOUNT and
                                ' AMOUNTWORND; passes 2 to 5 evaluate it over AMOUNTINHN,
                                ' AMOUNTINTH, AMOUNTINLAC and AMOUNTINCR.
                                For intCounter = 1 To 5
                                    dblAmt = 0
                                    dblAmtRound = 0
                                    If intCounter = 1 Then
                                        dblAmt = CalcFormual(mFigure, "ANNX1NO", mTmpTable, .TextMatrix(i, 24), "ANNX1DT=" & Format(mCurrDate, "yyyyMMdd"))
                                        dblAmtRound = CalcFormual("AMOUNTWORND", "ANNX1NO", mTmpTable, .TextMatrix(i, 24), "ANNX1DT=" & Format(mCurrDate, "yyyyMMdd"))
                                    Else
                                        Select Case intCounter
                                            Case 2 : mQuery = "AMOUNTINHN"
                                            Case 3 : mQuery = "AMOUNTINTH"
                                            Case 4 : mQuery = "AMOUNTINLAC"
                                            Case 5 : mQuery = "AMOUNTINCR"
                                        End Select
                                        ' For passes 2 to 5 dblAmtRound stays 0, so only the value
                                        ' read from that column is passed on.
                                        dblAmt = CalcFormual(mQuery, "ANNX1NO", mTmpTable, .TextMatrix(i, 24), "ANNX1DT=" & Format(mCurrDate, "yyyyMMdd"))
                                    End If
                                    If .TextMatrix(i, 6) = "1" Then ''Assets
                                        ' Same sign rule as the first pass, applied to both
                                        ' values; on the asset side the Else clears both, so a
                                        ' positive total of 300 is stored as 0 in each.
                                        If dblAmt < 0 Then dblAmt = Math.Abs(dblAmt) : dblAmtRound = Math.Abs(dblAmtRound) Else dblAmt = 0 : dblAmtRound = 0
                                    ElseIf .TextMatrix(i, 6) = "2" Then ''Liabilities
                                        If dblAmt < 0 Then dblAmt = 0
                                        If dblAmtRound < 0 Then dblAmtRound = 0
                                    End If
                                    If intCounter = 1 Then
                                        If InsertAnnx1(mTmpTable, msFlexEntry.TextMatrix(i, 1), msFlexEntry.TextMatrix(i, 2), dblAmt, mCurrDate, dblAmtRound, mColumn, mFigure, mWoDecimal) = False Then Exit Try
                                        If .TextMatrix(i, 8) = 8 Then ''Friday Performance & Todays Figure is Copied to Fridays
                                            If UpdateFriday(dblAmtRound, mCurrDate) = False Then Exit Try
                                        End If
                                    Else
                                        If InsertAnnx1(mTmpTable, msFlexEntry.TextMatrix(i, 1), msFlexEntry.TextMatrix(i, 2), dblAmt, mCurrDate, dblAmtRound, "UR", mQuery, mWoDecimal) = False Then Exit Try
                                    End If
                                Next intCounter
                        End Select
                    Next i
                    ' Simple figures come last, so their formulas can read both the first-pass
                    ' rows and the totals written just above for the same date.
                    For i = 1 To .Rows - 1
                        strPrnFlag = Left(UCase(.TextMatrix(i, 4)), 1)
                        Select Case .TextMatrix(i, 5)
                            Case 0 ''Simple Figures
                                For intCounter = 1 To 5
                                    dblAmt = 0
                                    dblAmtRound = 0
                                    If intCounter = 1 Then
                                        ' An empty formula leaves the first-pass amount at 0 but
                                        ' still writes the row; passes 2 to 5 evaluate the formula
                                        ' without this check.
                                        If .TextMatrix(i, 24) <> "" Then
                                            dblAmt = CalcFormual(mFigure, "ANNX1NO", mTmpTable, .TextMatrix(i, 24), "ANNX1DT=" & Format(mCurrDate, "yyyyMMdd"))
                                            dblAmtRound = CalcFormual("AMOUNTWORND", "ANNX1NO", mTmpTable, .TextMatrix(i, 24), "ANNX1DT=" & Format(mCurrDate, "yyyyMMdd"))
                                        End If
                                    Else
                                        Select Case intCounter
                                            Case 2 : mQuery = "AMOUNTINHN"
                                            Case 3 : mQuery = "AMOUNTINTH"
                                            Case 4 : mQuery = "AMOUNTINLAC"
                                            Case 5 : mQuery = "AMOUNTINCR"
                                        End Select
                                        dblAmt = CalcFormual(mQuery, "ANNX1NO", mTmpTable, .TextMatrix(i, 24), "ANNX1DT=" & Format(mCurrDate, "yyyyMMdd"))
                                    End If
                                    If .TextMatrix(i, 6) = "1" Then ''Assets
                                        If dblAmt < 0 Then dblAmt = Math.Abs(dblAmt) : dblAmtRound = Math.Abs(dblAmtRound) Else dblAmt = 0 : dblAmtRound = 0
                                    ElseIf .TextMatrix(i, 6) = "2" Then ''Liabilities
                                        If dblAmt < 0 Then dblAmt = 0
                                        If dblAmtRound < 0 Then dblAmtRound = 0
                                    End If
                                    If intCounter = 1 Then
                                        If InsertAnnx1(mTmpTable, msFlexEntry.TextMatrix(i, 1), msFlexEntry.TextMatrix(i, 2), dblAmt, mCurrDate, dblAmtRound, mColumn, mFigure, mWoDecimal) = False Then Exit Try
                                        If .TextMatrix(i, 8) = 8 Then ''Friday Performance & Todays Figure is Copied to Fridays
                                            If UpdateFriday(dblAmtRound, mCurrDate) = False Then Exit Try
                                        End If
                                    Else
                                        If InsertAnnx1(mTmpTable, msFlexEntry.TextMatrix(i, 1), msFlexEntry.TextMatrix(i, 2), dblAmt, mCurrDate, dblAmtRound, "UR", mQuery, mWoDecimal) = False Then Exit Try
                                    End If
                                Next intCounter
                        End Select
                    Next i
                    ' Advancing the date also advances the entered-amount column used by type 2
                    ' rows; dates already finished stay written even if a later date fails.
                    mCurrDate = DateAdd(DateInterval.Day, 1, mCurrDate)
                    bytCounter += 1
                End While
            End With
            Return True
        Catch ex As Exception
            ' Any exception, including the Byte overflow, gives False; rows already written for
            ' earlier dates, and those written so far for the current date, remain in the table.
            Return False
        End Try
    End Function
End Class
