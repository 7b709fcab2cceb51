' Fills a temporary report table with GL statistic amounts and expands the placeholder tokens in
' report headings. InsertGLPLSt inserts or updates rows in the table named by strVTmpTable,
' choosing the SQL by a mode code, and reports success as a Boolean instead of raising. GetHdrFtr
' loads one STREPORTMST row and passes its title, description, header and footer through
' DecodeFormat, storing the results in the shared fields strRTitle, strRDescr, strRepHd and
' strRepFtr. DecodeFormat replaces $-tokens with report-date, system-date, name and financial-year
' text; the financial-year text comes from helpers that treat April to March as one financial
' year.
Imports System
Imports System.Data
Imports System.Data.Common

Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Utils
Imports Solroza.Banking.CBS.Utils.Mapper
Imports Solroza.Banking.CBS.ClientContract


Partial Public Class dGLStatisticRep
    Inherits DataCommon

    ''' <summary>
    ''' Writes one amount row to strVTmpTable. Mode "I" inserts a new row that also carries the
    ''' amount in hundreds, thousands, lakhs and crores. Mode "U" overwrites the column named by
    ''' strAmtFld on the matching row. Mode "UR" adds to that column only where it is already
    ''' nonzero. Rows are matched on report number, ALM number, description, formatted date and
    ''' branch. Any exception, including a failed execution, returns False.
    ''' </summary>
    Private Function InsertGLPLSt(ByVal mReportNo As String, _
        ByVal mDt As Object, ByVal mALMNo As Object, ByVal malmDesc As Object, ByVal mAmt As Object, ByVal mWoRnding As Object, _
    ByVal mWoDecimal As Object, ByVal RefNo As Object, ByVal strAmtFld As String, ByVal AddUpd As String, Optional ByRef BrCode As String = "") As Boolean

        Try
            Dim pComm As OleDb.OleDbCommand
            pComm = New OleDb.OleDbCommand()
            Dim oComm As OleDbCommand
            Dim mRoundTo As Byte
            oComm = pComm
            With oComm
                .CommandType = CommandType.Text
                If AddUpd = "I" Then
                    .CommandText = "INSERT INTO " & strVTmpTable & "(REPNO,ALMNO,ALMDESC,REPDATE,AMOUNT,AMOUNTINHN,AMOUNTINTH,AMOUNTINLAC,AMOUNTINCR,REFNO,BRANCHCODE) VALUES(?,?,?,?,?,?,?,?,?,?,?)"
                    ' OleDb binds ? placeholders by position, so the eleven parameters must stay
                    ' in the same order as the column list. Adding a column means adding a
                    ' parameter at the matching index.
                    For intPrm As Integer = 0 To 10
                        .Parameters.Add(New OleDbParameter())
                    Next
                    .Parameters(0).Value = Val(mReportNo)
                    .Parameters(1).Value = Val(mALMNo)
                    .Parameters(2).Value = malmDesc
                    .Parameters(3).Value = FormatRepDate(mDt)
                    .Parameters(4).Value = mAmt
                    ' When mWoRnding is 0, the four scaled columns are divided and rounded to 0
                    ' places, or to 2 places when mWoDecimal is nonzero. For 1234567 with 2 places
                    ' this gives 12345.67, 1234.57, 12.35 and 0.12; with 0 places it gives 12346,
                    ' 1235, 12 and 0. Otherwise the unscaled amount is copied to all four columns.
                    If mWoRnding = 0 Then
                        If mWoDecimal = 0 Then
                            mRoundTo = 0
                        Else
                            mRoundTo = 2
                        End If
                        .Parameters(5).Value = Math.Round(mAmt / 100, mRoundTo)
                        .Parameters(6).Value = Math.Round(mAmt / 1000, mRoundTo)
                        .Parameters(7).Value = Math.Round(mAmt / 100000, mRoundTo)
                        .Parameters(8).Value = Math.Round(mAmt / 10000000, mRoundTo)
                    Else
                        .Parameters(5).Value = mAmt
                        .Parameters(6).Value = mAmt
                        .Parameters(7).Value = mAmt
                        .Parameters(8).Value = mAmt
                    End If
                    .Parameters(9).Value = Val(RefNo)
                    ' An empty branch code is stored as "HO". Both update modes use the same
                    ' substitution, so they match rows inserted this way.
                    If BrCode = "" Then
                        .Parameters(10).Value = "HO"
                    Else
                        .Parameters(10).Value = BrCode
                    End If
                ElseIf AddUpd = "U" Then
                    ' The column name in strAmtFld is concatenated into the SQL text rather than
                    ' bound, so it must name an existing column of the table; only the value and
                    ' the key fields are parameters.
                    .CommandText = "UPDATE " & strVTmpTable & " SET " & strAmtFld & "=" & "? WHERE REPNO=? AND ALMNO=? AND ALMDESC=? AND REPDATE=? AND BRANCHCODE=?"
                    For intPrm As Integer = 0 To 5
                        .Parameters.Add(New OleDbParameter())
                    Next
                    .Parameters(0).Value = mAmt
                    .Parameters(1).Value = mReportNo
                    .Parameters(2).Value = mALMNo
                    .Parameters(3).Value = malmDesc
                    .Parameters(4).Value = FormatRepDate(mDt)
                    If BrCode = "" Then
                        .Parameters(5).Value = "HO"
                    Else
                        .Parameters(5).Value = BrCode
                    End If
                ElseIf AddUpd = "UR" Then
                    ' The "<>0" condition leaves a row unchanged while its target column is still
                    ' zero, so this mode only accumulates onto amounts that were set earlier.
                    .CommandText = "UPDATE " & strVTmpTable & " SET " & strAmtFld & "=" & strAmtFld & "+? WHERE REPNO=? AND ALMNO=? AND ALMDESC=? AND REPDATE=? AND " & strAmtFld & "<>0 AND BRANCHCODE=?"
                    For intPrm As Integer = 0 To 5
                        .Parameters.Add(New OleDbParameter())
                    Next
                    .Parameters(0).Value = mAmt
                    .Parameters(1).Value = mReportNo
                    .Parameters(2).Value = mALMNo
                    .Parameters(3).Value = malmDesc
                    .Parameters(4).Value = FormatRepDate(mDt)
                    If BrCode = "" Then
                        .Parameters(5).Value = "HO"
                    Else
                        .Parameters(5).Value = BrCode
                    End If
                End If
                ExecuteCommand(pComm, False)
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    'Reading Report Header and Footer
    Private Function GetHdrFtr(ByRef myRepNo As String, ByVal RepDate As Object, ByRef mBankNm As Object, ByRef mBranchnm As Object) As Boolean
        Try
            Dim Dt As DataTable
            Dt = New DataTable
            Dt = OpenDataTable(dbHelper.GetSelectQuery("STREPORTMST") & " WHERE REPNO=" & Val(myRepNo), "", True)

            If Dt.Rows.Count > 0 Then
                With Dt
                    'Fetching Report Title & Sub Title
                    strRTitle = (DecodeFormat(.Rows(0)("Title") & "", RepDate, mBankNm, mBranchnm))
                    strRDescr = (DecodeFormat(.Rows(0)("Descr") & "", RepDate, mBankNm, mBranchnm))
                    strRepHd = (DecodeFormat(.Rows(0)("REPHEADER") & "", RepDate, mBankNm, mBranchnm))
                    strRepFtr = (DecodeFormat(.Rows(0)("REPFOOTER") & "", RepDate, mBankNm, mBranchnm))
                End With
            End If
            Dt = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Expands tokens written as $NAME,N followed by a space, where NAME is a recognised keyword
    ''' and N is a number. Each pass finds the first "$" in the current text, takes the name up to
    ''' the next comma, replaces the "$", name, comma and digits with the value, and then searches
    ''' again. An unknown name, or a "$" with no comma after it, stops expansion and leaves the
    ''' remaining text as it is. An exception returns an empty string.
    ''' </summary>
    Public Function DecodeFormat(ByVal strDesc As String, ByVal mRepDate As Object, ByRef mBankNm As Object, ByRef mBranchnm As Object) As String
        Try
            DecodeFormat = "Err"
            Dim i As Integer
            Dim intNum As Integer
            Dim k As Integer
            Dim strTemp As String
            Dim strField As String
            Dim j As Integer
            Dim strDescTemp As String
            strDescTemp = strDesc
            j = InStr(1, strDesc, "$")
            If j > 0 Then
                Do
                    i = InStr(j, strDescTemp, ",")
                    If i = 0 Then Exit Do
                    ' k ends at the first space after the comma, which closes the number; the loop
                    ' skips any spaces that lie between the "$" and the comma.
                    k = InStr(j, strDescTemp, " ")
                    Do While k < i
                        k = InStr(k + 1, strDescTemp, " ")
                        If k <= 0 Or k >= Len(strDescTemp) Then Exit Do
                    Loop
                    ' Because the loop already exits when i is 0, this branch always applies and
                    ' the field name always ends at the comma.
                    If i > 0 Then
                        strField = Mid(strDescTemp, j, i - j)
                    Else
                        strField = Mid(strDescTemp, j, k - j)
                    End If
                    ' For example, in "For $REPMONTH,5 only" the "$" is at 5, the comma at 14 and
                    ' the closing space at 16. So strField is "$REPMONTH" and intNum is 5.
                    If k > 0 Then
                        intNum = CInt(Val(Mid(strDescTemp, i + 1, k - i - 1)))
                    Else
                        intNum = CInt(Val(Mid(strDescTemp, i + 1, i - 1)))
                    End If
                    ' Mid(strField, 2) drops the leading "$", and UCase makes the keyword match
                    ' case-insensitive.
                    If UCase(Mid(strField, 2)) = "REPDATE" Then
                        strTemp = GetDateStringForSQL(CDate(mRepDate), False)
                        strDescTemp = Left(strDescTemp, j - 1) & strTemp & Mid(strDescTemp, i + Len(Trim(CStr(intNum))) + 1)

                    ElseIf UCase(Mid(strField, 2)) = "REPMONTH" Then
                        strTemp = Format(CDate(mRepDate), "MMMM")
                        ' The cut resumes after the comma plus as many characters as intNum has
                        ' digits. In the example above, under an English culture, the text becomes
                        ' "For March only" with the space kept; intNum serves only this length.
                        strDescTemp = Left(strDescTemp, j - 1) & strTemp & Mid(strDescTemp, i + Len(Trim(CStr(intNum))) + 1)
                    ElseIf UCase(Mid(strField, 2)) = "REPYEAR" Then
                        strTemp = Format(CDate(mRepDate), "yyyy")
                        strDescTemp = Left(strDescTemp, j - 1) & strTemp & Mid(strDescTemp, i + Len(Trim(CStr(intNum))) + 1)

                    ElseIf UCase(Mid(strField, 2)) = "REPMONYR" Then
                        strTemp = Format(CDate(mRepDate), "MMMM-yyyy")
                        strDescTemp = Left(strDescTemp, j - 1) & strTemp & Mid(strDescTemp, i + Len(Trim(CStr(intNum))) + 1)
                    ElseIf UCase(Mid(strField, 2)) = "FIRSTFINDT" Then
                        strTemp = Get1stFinDt(mRepDate)
                        strDescTemp = Left(strDescTemp, j - 1) & strTemp & Mid(strDescTemp, i + Len(Trim(CStr(intNum))) + 1)
                    ElseIf UCase(Mid(strField, 2)) = "LASTFINDT" Then
                        strTemp = GetLstFinDt(mRepDate)
                        strDescTemp = Left(strDescTemp, j - 1) & strTemp & Mid(strDescTemp, i + Len(Trim(CStr(intNum))) + 1)
                    ElseIf UCase(Mid(strField, 2)) = "PRVLASTFINDT" Then
                        strTemp = GetPrvLstFinDt(mRepDate)
                        strDescTemp = Left(strDescTemp, j - 1) & strTemp & Mid(strDescTemp, i + Len(Trim(CStr(intNum))) + 1)
                    ElseIf UCase(Mid(strField, 2)) = "PRVMONLASTDT" Then
                        strTemp = GetPrvMonthLstDt(mRepDate)
                        strDescTemp = Left(strDescTemp, j - 1) & strTemp & Mid(strDescTemp, i + Len(Trim(CStr(intNum))) + 1)
                    ElseIf UCase(Mid(strField, 2)) = "BRANCHNAME" Then
                        strTemp = mBranchnm
                        strDescTemp = Left(strDescTemp, j - 1) & strTemp & Mid(strDescTemp, i + Len(Trim(CStr(intNum))) + 1)
                    ElseIf UCase(Mid(strField, 2)) = "BANKNAME" Then
                        strTemp = mBankNm
                        strDescTemp = Left(strDescTemp, j - 1) & strTemp & Mid(strDescTemp, i + Len(Trim(CStr(intNum))) + 1)
                    ElseIf UCase(Mid(strField, 2)) = "SYSDATE" Then
                        ' SYSDATE and SYSMONTH use the machine's current date, not mRepDate.
                        strTemp = Format(Today, "dd-MM-yyyy")
                        strDescTemp = Left(strDescTemp, j - 1) & strTemp & Mid(strDescTemp, i + Len(Trim(CStr(intNum))) + 1)
                    ElseIf UCase(Mid(strField, 2)) = "SYSMONTH" Then
                        strTemp = Format(Today, "MMMM-yyyy")
                        strDescTemp = Left(strDescTemp, j - 1) & strTemp & Mid(strDescTemp, i + Len(Trim(CStr(intNum))) + 1)
                    ElseIf UCase(Mid(strField, 2)) = "FINYR1" Then
                        strTemp = Get1stFinYr(mRepDate)
                        strDescTemp = Left(strDescTemp, j - 1) & strTemp & Mid(strDescTemp, i + Len(Trim(CStr(intNum))) + 1)
                    ElseIf UCase(Mid(strField, 2)) = "FINYR2" Then
                        strTemp = GetLstFinYr(mRepDate)
                        strDescTemp = Left(strDescTemp, j - 1) & strTemp & Mid(strDescTemp, i + Len(Trim(CStr(intNum))) + 1)
                    Else
                        Exit Do
                    End If
                    ' Searching again from position 1 works because each replacement removes its
                    ' token's "$".
                    j = InStr(1, strDescTemp, "$")
                Loop While j > 0
            End If
            Return strDescTemp

        Catch myex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the start date of the April-to-March financial year containing the date: 15-Feb-2024
    ''' gives "01-Apr-2023" and 10-May-2024 gives "01-Apr-2024". An empty string, or a value that
    ''' cannot be converted, gives "".
    ''' </summary>
    Public Function Get1stFinDt(ByVal DtValue As Object) As String
        Try
            If DtValue = "" Then
                Return ""
            End If
            If Month(CDate(DtValue)) < 4 Then
                ' Str puts a leading space before a positive number, which Trim removes.
                Return "01-Apr-" & Trim(Str(Year(CDate(DtValue)) - 1))
            End If
            Return "01-Apr-" & Trim(Str(Year(CDate(DtValue))))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the end date of the financial year containing the date: 15-Feb-2024 gives
    ''' "31-Mar-2024" and 10-May-2024 gives "31-Mar-2025".
    ''' </summary>
    Public Function GetLstFinDt(ByVal DtValue As Object) As String
        Try
            If DtValue = "" Then
                Return ""
            End If
            If Month(CDate(DtValue)) < 4 Then
                Return "31-Mar-" & Trim(Str(Year(CDate(DtValue))))
            End If
            Return "31-Mar-" & Trim(Str(Year(CDate(DtValue)) + 1))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the end of the previous financial year, the day before Get1stFinDt's date:
    ''' 15-Feb-2024 gives "31-Mar-2023" and 10-May-2024 gives "31-Mar-2024".
    ''' </summary>
    Public Function GetPrvLstFinDt(ByVal DtValue As Object) As String
        Try
            If DtValue = "" Then
                Return ""
            End If
            If Month(CDate(DtValue)) < 4 Then
                Return "31-Mar-" & Trim(Str(Year(CDate(DtValue)) - 1))
            End If
            Return "31-Mar-" & Trim(Str(Year(CDate(DtValue))))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the calendar year in which the financial year starts, the same year Get1stFinDt
    ''' uses, so 15-Feb-2024 gives "2023".
    ''' </summary>
    Public Function Get1stFinYr(ByVal DtValue As Object) As String
        Try
            If DtValue = "" Then
                Return ""
            End If
            If Month(CDate(DtValue)) < 4 Then
                Return Trim(Str(Year(CDate(DtValue)) - 1))
            End If
            Return Trim(Str(Year(CDate(DtValue))))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function GetLstFinYr(ByVal DtValue As Object) As String
        Try
            If DtValue = "" Then
                Return ""
            End If
            ' Returns the calendar year in which the financial year ends, so 15-Feb-2024 gives
            ' 2024 and 10-May-2024 gives 2025.
            If Month(CDate(DtValue)) < 4 Then
                Return Trim(Str(Year(CDate(DtValue))))
            End If
            Return Trim(Str(Year(CDate(DtValue)) + 1))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the last day of the previous month in dd-MMM-yyyy form. Empty or unconvertible input
    ''' gives "".
    ''' </summary>
    Public Function GetPrvMonthLstDt(ByVal DtValue As Object) As String
        Try
            If DtValue = "" Then
                Return ""
            End If
            ' Day 0 of the month is the last day of the month before, so 15-Mar-2024 gives
            ' 29-Feb-2024.
            Return Format(DateSerial(Year(CDate(DtValue)), Month(CDate(DtValue)), 0), "dd-MMM-yyyy")
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Class
