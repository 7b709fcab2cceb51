' Maintains the stored data behind a GL statistic report. It replaces the manual amounts for a
' report number and date with rows from a grid, computes a weighted balance total for one mapping
' entry, and rewrites the report's header row with its rounding, decimal setting and dates. Both
' writers delete first, then insert with the same OleDbCommand, setting its positional parameters
' by index, so the order in which parameters are added matters. Every method catches exceptions
' and returns False instead of throwing.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums

Partial Public Class dGLStatisticRep
    Inherits DataCommon


    ''' <summary>
    ''' Delegates to UpdateMData. When that returns False, Exit Function leaves the default False,
    ''' and any exception also yields False.
    ''' </summary>
    Public Function UpdateManualData(ByVal mReportNo As String, ByVal mrepDate1 As Object, ByVal msFlexEntry As Object, ByVal mBranchSelection As String, ByVal AmtColNo As Byte) As Boolean
        Try
            If Not (UpdateMData(mReportNo, mrepDate1, msFlexEntry, AmtColNo, mBranchSelection)) Then
                Exit Function
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function UpdateMData(ByVal mReportNo As String, ByVal mrepDate1 As Object, ByVal msFlexEntry As Object,
                                 ByVal AmtColNo As Byte, ByVal mBranchSelection As String) As Boolean
        Dim mTrans As OleDbTransaction

        Dim mTranStarted As Boolean = True

        Dim mCmdSTMAPDET As OleDbCommand

        Dim I As Integer

        Dim ex As Exception

        Try
            mCmdSTMAPDET = New OleDbCommand
            With mCmdSTMAPDET
                .CommandType = CommandType.Text
                ' Deletes the existing manual rows for this report and date first, so the grid's
                ' rows replace them rather than adding duplicates.
                .CommandText = "DELETE FROM RPTGLSTMANUAL WHERE REPNO=? AND REPDATE=?"
                .Parameters.Clear()
                .Parameters.AddWithValue("?", mReportNo)
                .Parameters.AddWithValue("?", FormatRepDate(mrepDate1))
                Me.ExecuteCommand(mCmdSTMAPDET, False)
                ' The insert below reuses this command and sets values by position, so four
                ' parameters are created here with placeholder values; positions 2 and 3 are
                ' overwritten for each row.
                .Parameters.Clear()
                .Parameters.AddWithValue("?", mReportNo)
                .Parameters.AddWithValue("?", FormatRepDate(mrepDate1))
                .Parameters.AddWithValue("?", "")
                .Parameters.AddWithValue("?", 0.0)
            End With
            With msFlexEntry

                For I = 0 To .Rows - 1
                    ' Only grid rows whose column 5 evaluates to 2 are saved; Val turns
                    ' non-numeric text into 0, so such rows are skipped.
                    If Val(.TextMatrix(I, 5)) = 2 Then
                        ' Blank amount cells are skipped, so clearing a cell removes its stored
                        ' value instead of saving zero.
                        If Trim(.TextMatrix(I, AmtColNo)) <> "" Then
                            mCmdSTMAPDET.CommandText = "INSERT INTO RPTGLSTMANUAL VALUES(?,?,?,?)"
                            mCmdSTMAPDET.Parameters(0).Value = mReportNo
                            mCmdSTMAPDET.Parameters(1).Value = FormatRepDate(mrepDate1)
                            mCmdSTMAPDET.Parameters(2).Value = .TextMatrix(I, 1)
                            ' Column 1 supplies the value for the third column; the amount is
                            ' parsed with Val, so text such as 12abc stores 12.
                            mCmdSTMAPDET.Parameters(3).Value = Val(Trim(.TextMatrix(I, AmtColNo)))
                            Me.ExecuteCommand(mCmdSTMAPDET, False)
                        End If
                    End If
                Next I
            End With
            mTranStarted = False
            Return True
        Catch exp As Exception
            ex = exp
            If mTranStarted Then
                If Not mTrans Is Nothing AndAlso Not mTrans.Connection Is Nothing Then
                    mTrans.Rollback()
                End If
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Accumulates into TBAMT over each STMAPACNO row for this report and mALMNo. Each row's listed
    ''' accounts have their balances summed, the sum is scaled by the row's percentage and then
    ''' added or subtracted by its debit/credit flag. Returns True with TBAMT at 0 when no rows
    ''' match.
    ''' </summary>
    Private Function GetTBA(ByRef TBAMT As Double, ByVal mReportNo As String, ByVal mRepDate As Object, ByVal mALMNo As Object, ByVal mBranchSelection As String,
                            Optional ByVal ForspecificBranch As String = "") As Boolean
        Dim mCmdSTATMAPDET As OleDbCommand
        Dim I As Integer
        Dim J As Short
        Dim rsTBAMT As DataTable

        Dim AcNos() As String
        Dim ACTYPE01, ACTYPE02 As String
        Dim strSQL, strSQLTmp As String
        Dim strBranches As String

        Try
            rsTBAMT = New DataTable
            mCmdSTATMAPDET = New OleDbCommand

            Dim RsTbaAcc As DataTable
            Dim RsTbaAccRow As DataRow

            Dim rsAccAllBR As Boolean

            strSQLTmp = ""
            strBranches = ""
            strSQL = ""
            ' Each item of an explicit branch list is quoted, with embedded quotes doubled, so
            ' 01,02 becomes '01','02'; otherwise mBranchSelection goes into IN (...) unchanged.
            If ForspecificBranch <> "" Then
                AcNos = Split(ForspecificBranch, ",")
                For J = 0 To UBound(AcNos)
                    strBranches = strBranches & "'" & Replace(AcNos(J), "'", "''") & "',"
                Next

                If strBranches <> "" Then strBranches = Left(strBranches, Len(strBranches) - 1)

            Else
                strBranches = mBranchSelection
            End If


            RsTbaAcc = Nothing
            RsTbaAcc = New DataTable
            RsTbaAcc = OpenDataTable(dbHelper.GetSelectQuery("STMAPACNO") & " WHERE REPNO=" & mReportNo & " AND ALMNO=" & mALMNo, "", True)
            With mCmdSTATMAPDET
                .CommandTimeout = 360
                .CommandType = CommandType.Text
            End With

            TBAMT = 0
            With RsTbaAcc
                For Each RsTbaAccRow In .Rows
                    If RsTbaAccRow.Item("AcNos") & "" <> "" Then
                        AcNos = Split(RsTbaAccRow.Item("AcNos") & "", ",")
                        ACTYPE01 = ""
                        ACTYPE02 = ""
                        For I = 0 To UBound(AcNos)
                            ' The first character of each account entry selects its type: 1 goes
                            ' to the type 01 list and anything else to type 02, with the prefix
                            ' dropped; 1100,2200,1300 gives 100,300 and 200.
                            If Left(AcNos(I), 1) = "1" Then
                                ACTYPE01 = ACTYPE01 & IIf(ACTYPE01 = "", "", ",") & Mid(AcNos(I), 2)
                            Else
                                ACTYPE02 = ACTYPE02 & IIf(ACTYPE02 = "", "", ",") & Mid(AcNos(I), 2)
                            End If
                        Next
                        If ACTYPE01 <> "" Then
                            ' An entry that is only a prefix, or an empty one, adds an empty item
                            ' and so leaves a trailing comma, which is trimmed to keep the IN list
                            ' valid.
                            If Right(ACTYPE01, 1) = "," Then ACTYPE01 = Left(ACTYPE01, Len(ACTYPE01) - 1)
                        End If

                        If ACTYPE02 <> "" Then
                            If Right(ACTYPE02, 1) = "," Then ACTYPE02 = Left(ACTYPE02, Len(ACTYPE02) - 1)
                        End If
                        ' strSQLTmp ends in AND so it can be spliced before the remaining join
                        ' conditions; when both types exist they are OR-ed inside one
                        ' parenthesised group.
                        If ACTYPE01 <> "" And ACTYPE02 <> "" Then
                            strSQLTmp = "((B.ACTYPE =01 AND B.ACNO IN (" & ACTYPE01 & ")) OR " &
                                        " (B.ACTYPE =02 AND B.ACNO IN (" & ACTYPE02 & "))) AND"
                        ElseIf ACTYPE01 <> "" Then
                            strSQLTmp = "B.ACTYPE =01 AND B.ACNO IN (" & ACTYPE01 & ") AND"
                        ElseIf ACTYPE02 <> "" Then
                            strSQLTmp = "B.ACTYPE =02 AND B.ACNO IN (" & ACTYPE02 & ") AND"
                        End If
                        ' Dates before varWDate read the closing balance from BALANCES as of the
                        ' report date; dates on or after it read the clear balance from GLPL with
                        ' no date filter.
                        If CDate(mRepDate) < CDate(varWDate) Then

                            ' The CASE negates type 1 accounts above one account-number limit and
                            ' type 2 accounts at or below the other, so those balances count with
                            ' the opposite sign.
                            strSQL = "SELECT SUM(CASE WHEN (B.ACTYPE =1 AND A.acno >9999001050000) OR" &
                            " (B.ACTYPE =2 AND A.acno <=999002050000)  THEN " & GetIsNullForSQL() & "(A.CLOSINGBALANCE,0) * -1 ELSE " & GetIsNullForSQL() & "(A.CLOSINGBALANCE,0) END) AS AMOUNT " &
                        " FROM BALANCES A, ACCOUNTS B Where a.AcNo = B.AcNo And a.BranchCode = B.BranchCode and " & strSQLTmp & " A.TRNDATE <='" & GetDateStringForSQL(CDate(mRepDate), False) & "'"
                        ElseIf CDate(mRepDate) >= CDate(varWDate) Then
                            strSQL = "SELECT SUM(CASE WHEN (B.ACTYPE =1 AND A.acno >9999001050000) OR " &
                               "(B.ACTYPE =2 AND A.acno <=999002050000)  THEN " & GetIsNullForSQL() & "(A.CLEARBALANCE,0) * -1 ELSE " &
                               GetIsNullForSQL() & "(A.CLEARBALANCE,0) END) AS AMOUNT " &
                               " FROM GLPL A, ACCOUNTS B Where a.AcNo = B.AcNo And " & strSQLTmp & " a.BranchCode = B.BranchCode "

                        End If

                        ' While rsAccAllBR is False, the sum is limited to the selected branches.
                        If rsAccAllBR = False Then
                            strSQL = strSQL & " AND A.BRANCHCODE IN (" & strBranches & ")"
                        End If

                        mCmdSTATMAPDET.CommandText = strSQL

                        rsTBAMT = Me.OpenDataTable(strSQL, TableName, True)
                        ' SUM returns one row, and a NULL sum becomes 0 through & "" and Val. The
                        ' amount is scaled by ACPERCN as a percentage, subtracted for D and added
                        ' otherwise: an Amount of 5000 with ACPERCN 40 and flag D lowers TBAMT by
                        ' 2000.
                        If RsTbaAccRow.Item("BALCRDR") & "" = "D" Then
                            TBAMT = TBAMT - (Val(rsTBAMT.Rows(0).Item("Amount") & "") * Val(RsTbaAccRow.Item("aCPERCN") & "")) / 100
                        Else
                            TBAMT = TBAMT + (Val(rsTBAMT.Rows(0).Item("Amount") & "") * Val(RsTbaAccRow.Item("aCPERCN") & "")) / 100
                        End If
                    End If
                Next
            End With

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the header row for the report: every RPTGLSTATISTIC row for mReportNo is deleted
    ''' regardless of date, then one row is inserted.
    ''' </summary>
    Public Function UpdateRepInfo(ByVal mReportNo As String, ByVal mrepDate1 As Object, ByVal mRndOff As String, ByRef strDtArr2 As String, ByRef mDecimalAllow As Object) As Boolean
        Dim mCmdSTM As OleDbCommand
        Dim I As Byte
        Dim strDtArr() As String
        Try
            mCmdSTM = New OleDbCommand

            With mCmdSTM
                ' strDtArr2 is split on commas; element 0 is ignored, and elements 1 onward fill
                ' REPDATE2 upward.
                strDtArr = Split(strDtArr2, ",")
                .CommandType = CommandType.Text
                .CommandText = "DELETE FROM RPTGLSTATISTIC WHERE REPNO=?"
                .Parameters.AddWithValue("?", mReportNo)
                Me.ExecuteCommand(mCmdSTM, False)
                .CommandText = "INSERT INTO RPTGLSTATISTIC(REPNO,REPDATE,ROUNDOFF,WITHDECIMAL,REPDATE2," &
                                "REPDATE3,REPDATE4,REPDATE5,REPDATE6,REPDATE7,REPDATE8,REPDATE9,REPDATE10) VALUES(?," &
                                "?,?,?,?,?,?,?,?,?,?,?,?)"
                ' Parameter 0 was added for the delete and is reused here for REPNO; the next
                ' three are appended in column order.
                .Parameters(0).Value = mReportNo
                .Parameters.AddWithValue("?", FormatRepDate(mrepDate1))
                .Parameters.AddWithValue("?", mRndOff)
                .Parameters.AddWithValue("?", mDecimalAllow)
                ' Parameters 4 to 12 (REPDATE2 to REPDATE10) default to NULL, so dates not
                ' supplied are stored empty.
                For I = 4 To 12
                    .Parameters.AddWithValue("?", DBNull.Value)
                Next I
                For I = 1 To UBound(strDtArr)

                    ' The literal text Null marks a date to store as empty.
                    If strDtArr(I) = "Null" Then
                        .Parameters(I + 3).Value = DBNull.Value
                    Else
                        .Parameters(I + 3).Value = FormatRepDate(strDtArr(I))
                    End If
                Next I
                Me.ExecuteCommand(mCmdSTM, False)
            End With

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
