' Builds the row and column buckets of a two-way loan report as SQL filter fragments plus matching
' caption text, from the threshold arrays ArrRow and ArrCol and the unit flags in ArrPeriod.
' LoanRowHead fills RowCondition and RowHead, and LoanColHead fills ColCondition and ColHead. Each
' one picks interest rate, amount or days to maturity as its dimension from the report type.
' Maturity buckets count days from the working date to MaturityDate, using Oracle date subtraction
' or SQL Server DateDiff. Each method clears all 13 slots of its arrays first, so they hold only
' the latest call's buckets.
Imports Solroza.Banking.CBS.Enums
Partial Public Class dALM
    Inherits DataCommon

    ''' <summary>
    ''' Report types 1 and 2 bucket rows by InterestRate, 3 and 4 by Amount, and 5 and 6 by days to
    ''' maturity; any other type leaves every slot empty.
    ''' </summary>
    Private Sub LoanRowHead(ByVal intRepType As Int16, ByVal WorkingDate As Object)
        Try
            Dim ind As Int16
            ' The 13 slots hold the open-below first bucket, up to 11 closed bands and one
            ' open-ended last bucket.
            For ind = 0 To 12
                RowCondition(ind) = ""
                RowHead(ind) = ""
            Next

            Select Case intRepType
                Case 1, 2
                    ' With ArrRow(0) = "5", this gives " InterestRate < 5" and the heading "Upto
                    ' 5".
                    RowCondition(0) = " InterestRate < " & Val(ArrRow(0))
                    RowHead(0) = "Upto " & ArrRow(0)
                    For ind = 1 To 11
                        ' Val returns 0 for a zero or non-numeric entry, so that entry ends the
                        ' threshold list and any later entries are ignored.
                        If Val(ArrRow(ind)) = 0 Then Exit For
                        RowCondition(ind) = " InterestRate >= " & Val(ArrRow(ind - 1)) & " and InterestRate < " & Val(ArrRow(ind))
                        RowHead(ind) = ArrRow(ind - 1) & " To " & ArrRow(ind)
                    Next
                    ' After Exit For, ind is the index of the first zero threshold; if the loop
                    ' runs to the end, ind is 12. For example, ArrRow = 5, 10, 0 yields < 5, 5–10
                    ' and >= 10 in slots 0, 1 and 2.
                    RowCondition(ind) = " InterestRate >= " & Val(ArrRow(ind - 1))
                    RowHead(ind) = "More than " & ArrRow(ind - 1)
                Case 3, 4
                    RowCondition(0) = " Amount < " & Val(ArrRow(0))
                    RowHead(0) = "Upto " & ArrRow(0)
                    For ind = 1 To 11
                        If Val(ArrRow(ind)) = 0 Then Exit For
                        RowCondition(ind) = " Amount >= " & Val(ArrRow(ind - 1)) & " and Amount < " & Val(ArrRow(ind))
                        RowHead(ind) = ArrRow(ind - 1) & " To " & ArrRow(ind)
                    Next
                    RowCondition(ind) = " Amount >= " & Val(ArrRow(ind - 1))
                    RowHead(ind) = "More than " & ArrRow(ind - 1)
                Case 5, 6
                    Dim DateText As String = QuotedDateText(WorkingDate)
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' An ArrPeriod value of 0 means the threshold is in days; any other value
                        ' means months counted as 30 days. For example, ArrRow(0) = "3" with
                        ' ArrPeriod(0) = 1 gives "< 90" and the heading "Upto 3M".
                        RowCondition(0) = " (MaturityDate - to_date('" & DateText & "')) < " & IIf(ArrPeriod(0) = 0, Val(ArrRow(0)), Val(ArrRow(0)) * 30)
                    Else
                        ' DateDiff(dd, working date, MaturityDate) is negative for loans already
                        ' past maturity, so those loans fall into this first bucket.
                        RowCondition(0) = " DateDiff(dd,'" & DateText & "', MaturityDate) < " & IIf(ArrPeriod(0) = 0, Val(ArrRow(0)), Val(ArrRow(0)) * 30)
                    End If
                    RowHead(0) = "Upto " & ArrRow(0) & IIf(ArrPeriod(0) = 0, "D", "M")
                    For ind = 1 To 11
                        If Val(ArrRow(ind)) = 0 Then Exit For
                        If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                            ' The lower bound takes its unit from ArrPeriod(ind - 1) and the upper
                            ' bound from ArrPeriod(ind), so one band can mix days and months.
                            RowCondition(ind) = " (MaturityDate - to_date('" & DateText & "')) >= " & IIf(ArrPeriod(ind - 1) = 0, Val(ArrRow(ind - 1)), Val(ArrRow(ind - 1)) * 30) & " and (MaturityDate - to_date('" & DateText & "')) < " & IIf(ArrPeriod(ind) = 0, Val(ArrRow(ind)), Val(ArrRow(ind)) * 30)
                        Else
                            RowCondition(ind) = " DateDiff(dd,'" & DateText & "',MaturityDate) >= " & IIf(ArrPeriod(ind - 1) = 0, Val(ArrRow(ind - 1)), Val(ArrRow(ind - 1)) * 30) & " and DateDiff(dd,'" & DateText & "',MaturityDate) < " & IIf(ArrPeriod(ind) = 0, Val(ArrRow(ind)), Val(ArrRow(ind)) * 30)
                        End If
                        RowHead(ind) = ArrRow(ind - 1) & IIf(ArrPeriod(ind - 1) = 0, "D", "M") & " To " & ArrRow(ind) & IIf(ArrPeriod(ind) = 0, "D", "M")
                    Next
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        RowCondition(ind) = " (MaturityDate - to_date('" & DateText & "')) >= " & IIf(ArrPeriod(ind - 1) = 0, Val(ArrRow(ind - 1)), Val(ArrRow(ind - 1)) * 30)
                    Else
                        RowCondition(ind) = " DateDiff(dd,'" & DateText & "',MaturityDate) >= " & IIf(ArrPeriod(ind - 1) = 0, Val(ArrRow(ind - 1)), Val(ArrRow(ind - 1)) * 30)
                    End If
                    RowHead(ind) = "More than " & ArrRow(ind - 1) & IIf(ArrPeriod(ind - 1) = 0, "D", "M")
            End Select
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LoanRowHead", gModuleName,True)
        End Try
    End Sub

    ''' <summary>
    ''' The column dimensions pair with the row ones: types 1, 3 and 7 use maturity, 2 and 6 use
    ''' amount, and 4 and 5 use interest rate. Maturity columns still read their units from
    ''' ArrPeriod, the same array the row maturity buckets use.
    ''' </summary>
    Private Sub LoanColHead(ByVal intRepType As Int16, ByVal WorkingDate As Object)
        Try
            Dim ind As Int16
            For ind = 0 To 12
                ColCondition(ind) = ""
                ColHead(ind) = ""
            Next

            Select Case intRepType
                Case 1, 3, 7
                    Dim DateText As String = QuotedDateText(WorkingDate)
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ColCondition(0) = " (MaturityDate - to_date('" & DateText & "')) < " & IIf(ArrPeriod(0) = 0, Val(ArrCol(0)), Val(ArrCol(0)) * 30)
                    Else
                        ColCondition(0) = " DateDiff(dd,'" & DateText & "', MaturityDate) < " & IIf(ArrPeriod(0) = 0, Val(ArrCol(0)), Val(ArrCol(0)) * 30)
                    End If
                    ColHead(0) = "Upto " & ArrCol(0) & IIf(ArrPeriod(0) = 0, "D", "M")
                    For ind = 1 To 11
                        ' The same zero-terminated rule as for rows limits the closed column bands
                        ' to at most 11.
                        If Val(ArrCol(ind)) = 0 Then Exit For
                        If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                            ColCondition(ind) = " (MaturityDate - to_date('" & DateText & "')) >= " & IIf(ArrPeriod(ind - 1) = 0, Val(ArrCol(ind - 1)), Val(ArrCol(ind - 1)) * 30) & " and (MaturityDate - to_date('" & DateText & "')) < " & IIf(ArrPeriod(ind) = 0, Val(ArrCol(ind)), Val(ArrCol(ind)) * 30)
                        Else
                            ColCondition(ind) = " DateDiff(dd,'" & DateText & "',MaturityDate) >= " & IIf(ArrPeriod(ind - 1) = 0, Val(ArrCol(ind - 1)), Val(ArrCol(ind - 1)) * 30) & " and DateDiff(dd,'" & DateText & "',MaturityDate) < " & IIf(ArrPeriod(ind) = 0, Val(ArrCol(ind)), Val(ArrCol(ind)) * 30)
                        End If
                        ColHead(ind) = ArrCol(ind - 1) & IIf(ArrPeriod(ind - 1) = 0, "D", "M") & " To " & ArrCol(ind) & IIf(ArrPeriod(ind) = 0, "D", "M")
                    Next
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' Here ind again points just past the last closed band, so the open-ended
                        ' column never overwrites one.
                        ColCondition(ind) = " (MaturityDate - to_date('" & DateText & "')) >= " & IIf(ArrPeriod(ind - 1) = 0, Val(ArrCol(ind - 1)), Val(ArrCol(ind - 1)) * 30)
                    Else
                        ColCondition(ind) = " DateDiff(dd,'" & DateText & "',MaturityDate) >= " & IIf(ArrPeriod(ind - 1) = 0, Val(ArrCol(ind - 1)), Val(ArrCol(ind - 1)) * 30)
                    End If
                    ColHead(ind) = "More than " & ArrCol(ind - 1) & IIf(ArrPeriod(ind - 1) = 0, "D", "M")
                Case 2, 6
                    ColCondition(0) = " Amount < " & Val(ArrCol(0))
                    ColHead(0) = "Upto " & ArrCol(0)
                    For ind = 1 To 11
                        If Val(ArrCol(ind)) = 0 Then Exit For
                        ColCondition(ind) = " Amount >= " & Val(ArrCol(ind - 1)) & " and Amount < " & Val(ArrCol(ind))
                        ColHead(ind) = ArrCol(ind - 1) & " To " & ArrCol(ind)
                    Next
                    ' For example, ArrCol = 1000, 5000, 0 yields < 1000, 1000–5000 and >= 5000.
                    ColCondition(ind) = " Amount >= " & Val(ArrCol(ind - 1))
                    ColHead(ind) = "More than " & ArrCol(ind - 1)
                Case 4, 5
                    ColCondition(0) = " InterestRate < " & Val(ArrCol(0))
                    ColHead(0) = "Upto " & ArrCol(0)
                    For ind = 1 To 11
                        If Val(ArrCol(ind)) = 0 Then Exit For
                        ColCondition(ind) = " InterestRate >= " & Val(ArrCol(ind - 1)) & " and InterestRate < " & Val(ArrCol(ind))
                        ColHead(ind) = ArrCol(ind - 1) & " To " & ArrCol(ind)
                    Next
                    ColCondition(ind) = " InterestRate >= " & Val(ArrCol(ind - 1))
                    ColHead(ind) = "More than " & ArrCol(ind - 1)
            End Select
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LoanColHead", gModuleName,True)
        End Try
    End Sub

    Private Function QuotedDateText(ByVal WorkingDate As Object) As String
        ' Concatenating with "" turns Nothing into an empty string before CStr.
        Dim text As String = CStr("" & WorkingDate)
        ' Doubling single quotes keeps the date text inside the quoted SQL literal that both
        ' methods build around it.
        Return text.Replace("'", "''")
    End Function
End Class
