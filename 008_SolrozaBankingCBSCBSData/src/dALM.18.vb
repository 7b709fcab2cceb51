' Builds almreport rows by evaluating per-row formulas, and separately maintains FRIDAYDATE rows
' keyed by BASEDT. For one report number, CalculateFormula walks the mapping rows in ALMNO order
' and computes eleven bucket values for each row. For each bucket, intTotAmt replaces every
' F<number> token with that bucket's value from almreport. strFormula then reduces parentheses
' innermost first, and Calc evaluates each flat expression strictly left to right. Each row is
' saved before the next is evaluated, so later formulas can read it. dAltFriday reads, inserts,
' updates and deletes FRIDAYDATE rows.
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums


#Region "ALM"
''' <summary>
'''   Summary of dALM.
''' </summary>
Partial Public Class dALM
    Inherits DataCommon

#Region "Decelaration"

    ' Local copies of data
#End Region


    ''' <summary>
    ''' Returns True when there are no mapping rows or when every row was computed and saved. It
    ''' returns False, the function's default, as soon as any intTotAmt or UpdateDataTable call
    ''' fails; rows saved earlier in the loop are not undone here.
    ''' </summary>
    Private Function CalculateFormula(ByVal ALMRepNo As Integer) As Boolean
        Try
            Dim DtTemp As New DataTable
            Dim dTbl As New DataTable
            Dim row, rw As DataRow
            Dim strSQL As String
            Dim dAmt, dAmt1, dAmt2, dAmt3, dAmt4, dAmt5, dAmt6, dAmt7, dAmt8, dAmt10, dAmt11 As Double
            ' Ascending ALMNO order matters because each row is saved before the next one is
            ' evaluated. intTotAmt reads almreport by ALMNO, so a formula can use rows with a
            ' lower number that were written earlier in this run.
            strSQL = GetSelectQuery("almmastermaping") & " where entryflag =2 AND ALMREPNO =" & ALMRepNo & " ORDER BY ALMNO "
            dTbl = OpenDataTable(strSQL, dTbl, TableName, True)
            If dTbl.Rows.Count <= 0 Then Return True
            For Each row In dTbl.Rows
                '---reset variables
                dAmt = 0 : dAmt1 = 0 : dAmt2 = 0 : dAmt3 = 0 : dAmt4 = 0 : dAmt5 = 0
                dAmt6 = 0 : dAmt7 = 0 : dAmt8 = 0 : dAmt10 = 0 : dAmt11 = 0

                ' Each bucket is evaluated separately from the same formula text, and the bucket
                ' name chooses which almreport column the F tokens read. The variables pair with
                ' columns as assigned below, for example dAmt10 goes to b1_2 and dAmt6 goes to
                ' b3_4.
                If Not intTotAmt(Convert.ToString(row.Item("FORMULAfield")), "B0_15", CShort(row.Item("ALMNo")), dAmt) Then Exit Function
                If Not intTotAmt(Convert.ToString(row.Item("FORMULAfield")), "B16_30", CShort(row.Item("ALMNo")), dAmt1) Then Exit Function
                If Not intTotAmt(Convert.ToString(row.Item("FORMULAfield")), "B31_60", CShort(row.Item("ALMNo")), dAmt2) Then Exit Function
                If Not intTotAmt(Convert.ToString(row.Item("FORMULAfield")), "B61_90", CShort(row.Item("ALMNo")), dAmt3) Then Exit Function
                If Not intTotAmt(Convert.ToString(row.Item("FORMULAfield")), "B91_180", CShort(row.Item("ALMNo")), dAmt4) Then Exit Function
                If Not intTotAmt(Convert.ToString(row.Item("FORMULAfield")), "B181_365", CShort(row.Item("ALMNo")), dAmt5) Then Exit Function

                If Not intTotAmt(Convert.ToString(row.Item("FORMULAfield")), "B1_2", CShort(row.Item("ALMNo")), dAmt10) Then Exit Function
                If Not intTotAmt(Convert.ToString(row.Item("FORMULAfield")), "B2_3", CShort(row.Item("ALMNo")), dAmt11) Then Exit Function
                If Not intTotAmt(Convert.ToString(row.Item("FORMULAfield")), "B3_4", CShort(row.Item("ALMNo")), dAmt6) Then Exit Function
                If Not intTotAmt(Convert.ToString(row.Item("FORMULAfield")), "B4_5", CShort(row.Item("ALMNo")), dAmt7) Then Exit Function
                If Not intTotAmt(Convert.ToString(row.Item("FORMULAfield")), "B5ABOVE", CShort(row.Item("ALMNo")), dAmt8) Then Exit Function
                '----Insert into Report table
                strSQL = GetSelectQuery("almreport") & " WHERE ALMREPNO =" & Val(ALMRepNo)
                ' The report table is reopened on every pass, and the new row is added and saved
                ' immediately by UpdateDataTable below.
                DtTemp = OpenDataTable(strSQL, DtTemp, "almreport", True)
                rw = DtTemp.NewRow
                rw.Item("ALMNo") = CInt(row.Item("ALMNo"))
                rw.Item("ALMRepNo") = Val(ALMRepNo)
                rw.Item("Description") = row.Item("Description")
                rw.Item("b0_15") = dAmt
                rw.Item("b16_30") = dAmt1
                rw.Item("b31_60") = dAmt2
                rw.Item("b61_90") = dAmt3
                rw.Item("b91_180") = dAmt4
                rw.Item("b181_365") = dAmt5

                rw.Item("b1_2") = dAmt10
                rw.Item("b2_3") = dAmt11
                rw.Item("b3_4") = dAmt6
                rw.Item("b4_5") = dAmt7
                rw.Item("b5above") = dAmt8
                DtTemp.Rows.Add(rw)
                If Not UpdateDataTable(DtTemp, True) Then Exit Function
            Next row
            CalculateFormula = True
            DtTemp = Nothing
            dTbl = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CalculateFormula", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Evaluates one innermost parenthesised group per pass and splices its value back into the
    ''' text, until no ')' remains and the rest is evaluated whole. For example, '2*(3+4)' becomes
    ''' '2*7' and then gives 14, which is left in Amt.
    ''' </summary>
    Private Function strFormula(ByVal str As String, ByRef Amt As Double) As Boolean
        Try
            Dim strTmp As String
            Dim i, j, k As Short
            Dim strWork As String
            Dim iLeft As Short
            Dim Formula As Boolean
            Formula = False
            strFormula = False
            strWork = Trim(str)
            Do
                k = Len(strWork)
                iLeft = 1
                j = 0
                For i = 1 To k
                    ' iLeft keeps the last '(' seen before the first ')', which opens an innermost
                    ' pair; it stays 1 when there is none.
                    If Mid(strWork, CInt(i), 1) = "(" Then iLeft = i
                    If Mid(strWork, CInt(i), 1) = ")" Then
                        Formula = True
                        j = i
                        Exit For
                    End If
                    j = i
                Next
                If Formula Then
                    ' Takes the text strictly between the pair; for '2*(3+4)', iLeft is 3 and j is
                    ' 7, which yields '3+4'.
                    strTmp = Mid$(strWork, iLeft + 1, j - (iLeft + 1))
                Else
                    strTmp = strWork
                End If
                Formula = False
                If Not Calc(strTmp, Amt) Then
                    Exit Function
                End If
                ' The loop ends when the scan passed the end of the text without finding a
                ' closing parenthesis.
                If i > k Then Exit Do
                ' Replaces the whole group, including both parentheses, with its value, turning
                ' '2*(3+4)' into '2*7'.
                strWork = Left(strWork, iLeft - 1) & Amt & Right(strWork, Len(strWork) - j)
            Loop
            strFormula = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "strFormula", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Evaluates +, -, * and / strictly left to right with no precedence, folding the first two
    ''' operands into a running total each pass. For example, '2+3*4' gives 5 on the first pass, is
    ''' rebuilt as ' 5*4', and ends at 20.
    ''' </summary>
    Private Function Calc(ByVal strCal As String, ByRef FinVal As Double) As Boolean
        Dim i As Short
        Dim lCnt, lp As Short
        Dim bFirst As Boolean
        Dim strSign As String
        Dim dLeft, dRight As Double

        Try
            Calc = False
            strSign = ""

            Do
                lCnt = 1
                bFirst = True
                For i = 1 To Len(strCal)

                    If Mid(strCal, CInt(i), 1) = "+" Or Mid(strCal, CInt(i), 1) = "-" Or _
                    Mid(strCal, CInt(i), 1) = "*" Or Mid(strCal, CInt(i), 1) = "/" Then
                        ' An operator at position 1 is skipped, so a leading minus stays part of
                        ' the left number, including the one Str gives for a negative running
                        ' total.
                        If i = 1 Then
                        ElseIf bFirst Then
                            dLeft = Val(Mid(strCal, 1, i - 1))
                            strSign = Mid(strCal, CInt(i), 1)
                            bFirst = False
                            lp = CShort(i)
                        ElseIf i = lp + 1 Then
                            ' An operator right after another one is the sign of the right operand.
                        Else
                            ' Stops at the second operator and sets lp just before it, so the
                            ' rebuilt string starts with that operator.
                            dRight = Val(Mid(strCal, lp + 1, i - (lp + 1)))
                            lp = CShort(i - 1)
                            Exit For
                        End If
                    End If
                Next
                ' When the scan ran off the end, everything after the last operator is the right
                ' operand. With no operator at all, lp is still 0 and the whole string is taken,
                ' so '250' yields 250 through Case Else.
                If i > Len(strCal) Then dRight = Val(Mid(strCal, lp + 1, Len(strCal) - lp))
                Select Case strSign
                    Case "+"
                        FinVal = dLeft + dRight
                    Case "-"
                        FinVal = dLeft - dRight
                    Case "*"
                        ' A zero operand makes both * and / yield 0, so a zero divisor never
                        ' reaches the division.
                        If dLeft <> 0 And dRight <> 0 Then
                            FinVal = dLeft * dRight
                        Else
                            FinVal = 0
                        End If
                    Case "/"
                        If dLeft <> 0 And dRight <> 0 Then
                            FinVal = dLeft / dRight
                        Else
                            FinVal = 0
                        End If
                    Case Else
                        FinVal = dRight
                End Select
                ' Ends once the scan reached or passed the last character, meaning no further
                ' operator remains.
                If i >= Len(strCal) Then Exit Do
                dLeft = 0
                dRight = 0
                ' Str gives a leading space for positive values, which Val ignores on the next
                ' pass; for '2+3*4' this produces ' 5*4'.
                strCal = Str(FinVal) & Right(strCal, Len(strCal) - lp)
            Loop
            Calc = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Calc", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Resolves every F&lt;number&gt; token in strText to the strField column of the almreport row
    ''' with that ALMNO, then evaluates the result into dAmt. For example, 'F12+F3' becomes '250+40'
    ''' and then 290. It returns False only when strFormula fails.
    ''' </summary>
    Private Function intTotAmt(ByVal strText As String, ByVal strField As String, ByVal iNo As Short, ByRef dAmt As Double) As Boolean
        Dim sQty As DataTable
        Try

            Dim strSQL, strWork As String
            Dim Qty As DataRow
            Dim j, i, k As Short

            intTotAmt = True
            strWork = strText
            k = 0
            Do
                If Trim(strWork) <> "" Then
                    For i = 1 To Len(strWork)
                        ' An F marks a reference; the digits after it, up to the next operator or
                        ' parenthesis, are the ALMNO to look up.
                        If Mid(strWork, CInt(i), 1) = "F" Then
                            For j = i To Len(strWork)
                                If Mid(strWork, CInt(j), 1) = "+" Or _
                                   Mid(strWork, CInt(j), 1) = "-" Or _
                                   Mid(strWork, CInt(j), 1) = "*" Or _
                                   Mid(strWork, CInt(j), 1) = "/" Or _
                                   Mid(strWork, CInt(j), 1) = "(" Or _
                                   Mid(strWork, CInt(j), 1) = ")" Then
                                    k = j
                                    Exit For
                                End If
                            Next
                            ' If no delimiter follows the token, the finished For leaves j at
                            ' Len+1, so the number runs to the end of the text.
                            k = j
                            ' The lookup filters only on almNO and does not filter on report
                            ' number.
                            strSQL = "SELECT " & strField & " FROM almreport" & " WHERE almNO = " & CLng(Mid(strWork, i + 1, k - (i + 1)))
                            sQty = OpenDataTable(strSQL, TableName, True)

                            ' A missing referenced row ends the evaluation with True without
                            ' setting dAmt here, so the caller keeps the 0 it reset.
                            If sQty.Rows.Count <= 0 Then
                                Return True
                            End If
                            Qty = sQty.Rows(0)
                            ' Splices in the value, or '0' for a null column, in place of the
                            ' token, turning 'F12+F3' into '250+F3'. Continue Do rescans from the
                            ' start until no F remains.
                            strWork = Left(strWork, i - 1) & CStr(IIf(IsDBNull(Qty.Item(0)), "0", Qty.Item(0))) & Right(strWork, Len(strWork) - (j - 1))
                            Continue Do
                        End If
                    Next i
                    If Not strFormula(strWork, dAmt) Then
                        intTotAmt = False : Exit Function
                    End If
                Else
                    ' Blank formula text gives 0 for the bucket.
                    dAmt = 0
                End If
                Exit Do
            Loop
        Catch ex As Exception
            Throw LANVOVEXError(ex, "intTotAmt", gModuleName, True)
        Finally
            sQty = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Loads the report name and title for lngALMRepMasterNo into class fields. When no row
    ''' matches, it sets strError and returns False, leaving the fields unchanged.
    ''' </summary>
    Public Function GetALMRepMasterRec() As Boolean
        Try
            Dim strSQL As String
            Dim TblTemp As New System.Data.DataTable
            GetALMRepMasterRec = False
            strSQL = "select almrepno,repname,title from almrepmaster where almrepno = " & lngALMRepMasterNo & " order by almrepno"
            TblTemp = OpenDataTable(strSQL, TblTemp, TableName, True)
            If TblTemp.Rows.Count > 0 Then
                lngALMRepMasterNo = CInt(TblTemp.Rows(0).Item("ALMRepNo"))
                strALMRepName = CStr(TblTemp.Rows(0).Item("repname"))
                strALMRepTitle = CStr(TblTemp.Rows(0).Item("Title"))
            Else
                strError = "No Data Found "
                Exit Function
            End If
            GetALMRepMasterRec = True
            TblTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMRepMasterRec", gModuleName, True)
        End Try
    End Function

End Class
#End Region

#Region "Alt_Friday_Date"

''' <summary>
''' Keeps FRIDAYDATE rows, each holding a BASEDT with a FROMDT–TODATE range and an amount.
''' </summary>
Public Class dAltFriday
    Inherits DataCommon

#Region "declaration for Alt_Friday_date"

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAltFriday"
    Private Const TableName As String = "FRIDAYDATE"

    ' Local copies of data
    Private strError As String
    Private Const EMPTYDATE As String = "12:00:00 AM"
    Const THOUSAND As Short = 1000

#End Region

    ''' <summary>
    ''' Accepts every input: it returns True without reading any parameter and leaves mBranchString
    ''' unchanged.
    ''' </summary>
    Public Function ValidateFields(ByVal vDt1 As Date, ByVal mDt2 As Date, ByVal mDt3 As Date, _
                                   ByVal mBranchSelection As String, ByVal mFromDate As Date, _
                                   ByRef mBranchString As String) As Boolean

        Try

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidateFields", gModuleName, True)
        End Try
    End Function

    Public Function DeleteBaseFriday(ByVal mP1 As Date) As Boolean
        Try
            Dim strSQL As String
            ' Here BASEDT is matched as a quoted date string in SQLDATEFORMAT, while
            ' InsertUpdateData and FillFridayDateGrid compare it with a bare number.
            strSQL = "DELETE FROM FRIDAYDATE WHERE BASEDT = '" & Format(mP1, SQLDATEFORMAT(False)) & "'"
            ExecuteQuery(strSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteBaseFriday", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Updates the row for nBASEDate when exactly one exists; any other count, including none,
    ''' falls through to an INSERT of a new row. The update path returns UpdateDataTable's result,
    ''' and the insert path returns True.
    ''' </summary>
    Public Function InsertUpdateData(ByVal nBASEDate As Integer, ByVal nFromDate As Integer, ByVal nToDate As Integer, ByVal nAmount As Double) As Boolean
        Dim PTbl As New DataTable

        Try
            Dim strSQL As String
            strSQL = GetSelectQuery(TableName) & " Where BASEDT=" & nBASEDate
            PTbl = OpenDataTable(strSQL, TableName, True)
            If PTbl.Rows.Count = 1 Then
                PTbl.Rows(0).Item("FROMDT") = nFromDate
                PTbl.Rows(0).Item("ToDate") = nToDate
                PTbl.Rows(0).Item("Amount") = nAmount
                InsertUpdateData = UpdateDataTable(PTbl, True)
                Exit Function
            Else
                strSQL = " INSERT INTO FRIDAYDATE (BASEDT, FROMDT, TODATE, AMOUNT) VALUES(" & nBASEDate & "," & nFromDate & "," & nToDate & "," & nAmount & ") "
                ExecuteQuery(strSQL, True, 180)
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateData", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' With no argument, returns every row ordered by BASEDT; otherwise it converts BaseDate with
    ''' CLng and returns only the rows with that BASEDT.
    ''' </summary>
    Public Function FillFridayDateGrid(Optional ByVal BaseDate As Object = Nothing) As DataTable
        Dim PTbl As New DataTable
        Dim strSQL As String

        Try
            If IsNothing(BaseDate) Then
                strSQL = GetSelectQuery(TableName) & " ORDER BY BASEDT"
            Else
                strSQL = GetSelectQuery(TableName) & " WHERE BASEDT =" & CLng(BaseDate) & " ORDER BY BASEDT"
            End If
            PTbl = OpenDataTable(strSQL, TableName, True)
            FillFridayDateGrid = PTbl
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillFridayDateGrid", gModuleName, True)
        End Try
    End Function

    Private Function IsExistFromToDate(ByVal FromDate As Date, ByRef ToDate As Date) As Boolean
        Dim dGL As New dGLStatisticRep
        Dim strSQL As String

        Try
            ' The date goes on the left of each comparison, so the query matches rows whose
            ' FROMDT–TODATE range contains FromDate; the result is whatever
            ' dGLStatisticRep.ChkDuplicate reports for the query.
            strSQL = GetSelectQuery(TableName) & " WHERE " & FromDate.ToString(SQLDATEFORMAT(False)) & ">=FROMDT AND " & FromDate.ToString(SQLDATEFORMAT(False)) & "<=TODATE"
            If dGL.ChkDuplicate(strSQL) Then Return True
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillFridayDateGrid", gModuleName, True)
        End Try
    End Function
End Class

#End Region 'End of Alt_Friday_Date
