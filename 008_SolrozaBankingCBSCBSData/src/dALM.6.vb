' Builds the row and column buckets for an interest-rate by maturity-period grid, as SQL WHERE
' fragments paired with display headings. RowHeadRatePeriod turns the rate thresholds in ArrRow
' into RowCondition/RowHead. ColHeadRatePeriod turns the period thresholds in ArrCol/ArrPeriod
' into ColCondition/ColHead, measured in days from a working date. Both fill slots 0 to 12, so
' each array they write must hold at least 13 entries, and both blank the slots after the last
' nonzero threshold.
Imports Solroza.Banking.CBS.CBSData.basGen
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData.DataCommon

Partial Public Class dALM
    Inherits DataCommon

#Region "Constants"
#End Region

#Region "Variables"

#End Region

#Region "InterestRate"

    ''' <summary>
    ''' Val turns the value into a Double, and formatting with the invariant culture keeps a dot as
    ''' the decimal separator in the SQL text whatever the thread culture is.
    ''' </summary>
    Private Function SqlNumber(ByVal Value As Object) As String
        Return Val(Value).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' An ArrPeriod of 0 means the threshold is already in days. Any other value means months at 30
    ''' days each, so ArrCol = 3 with ArrPeriod = 1 gives "90".
    ''' </summary>
    Private Function PeriodDays(ByVal Index As Integer) As String
        If ArrPeriod(Index) = 0 Then
            Return SqlNumber(ArrCol(Index))
        End If
        Return (Val(ArrCol(Index)) * 30).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Function RowHeadRatePeriod() As Boolean
        Try
            Dim I As Short
            For I = 0 To 11
                If Val(ArrRow(I)) <> 0 Then
                    Select Case I
                        Case 0
                            RowCondition(I) = " InterestRate < " & SqlNumber(ArrRow(I))
                            RowHead(I) = "(" & I & ") Upto " & ArrRow(I)
                            ' A zero in the next threshold means this is the last one, so the next
                            ' slot becomes the open upper band.
                            If Val(ArrRow(I + 1)) = 0 Then
                                RowCondition(I + 1) = " InterestRate >= " & SqlNumber(ArrRow(I))
                                RowHead(I + 1) = "(" & I + 1 & ") More than " & ArrRow(I)
                                ' Skipping the next index stops the zero-threshold branch from
                                ' blanking the open band just written there.
                                I = I + 1
                            End If
                        ' The lower bound comes from the previous threshold. The inner nonzero
                        ' test is already met by the outer If, so the upper bound is always
                        ' appended here.
                        Case 1 To 10
                            RowCondition(I) = " InterestRate >= " & SqlNumber(ArrRow(I - 1))
                            RowHead(I) = ArrRow(I - 1)
                            If Val(ArrRow(I)) <> 0 Then
                                RowCondition(I) = RowCondition(I) & " and InterestRate < " & SqlNumber(ArrRow(I))
                                RowHead(I) = "(" & I & ") " & RowHead(I) & " To " & ArrRow(I)
                            End If
                            If Val(ArrRow(I + 1)) = 0 Then
                                RowCondition(I + 1) = " InterestRate >= " & SqlNumber(ArrRow(I))
                                RowHead(I + 1) = "(" & I + 1 & ") More than " & ArrRow(I)
                                I = I + 1
                            End If
                        ' Slot 11 has no threshold after it, so it always writes both band 11 and
                        ' the open band in slot 12.
                        Case 11
                            RowCondition(I) = " InterestRate >= " & SqlNumber(ArrRow(I - 1)) & " and InterestRate < " & SqlNumber(ArrRow(I))
                            RowHead(I) = "(" & I & ") " & ArrRow(I - 1) & " To " & ArrRow(I)
                            RowCondition(I + 1) = " InterestRate >= " & SqlNumber(ArrRow(I))
                            RowHead(I + 1) = "(" & I + 1 & ") More than " & ArrRow(I)
                    End Select
                Else
                    ' A zero threshold clears its slot, which leaves no stale condition from an
                    ' earlier call.
                    RowCondition(I) = ""
                    RowHead(I) = ""
                    ' Slot 12 gets no loop pass of its own, so it is cleared together with slot
                    ' 11.
                    If I = 11 Then
                        RowCondition(I + 1) = ""
                        RowHead(I + 1) = ""
                    End If
                End If
            Next
            Return True
        Catch ex As Exception
            ' The error is wrapped with the method name and gModuleName and rethrown, so callers
            ' never receive False.
            Throw LANVOVEXError(ex, "RowHeadRatePeriod", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as RowHeadRatePeriod, but compares the day count from WorkingDate to
    ''' MaturityDate with PeriodDays. Headings take a D or M suffix from ArrPeriod. For ArrCol = 7,
    ''' 3 and ArrPeriod = 0, 1 the result is "&lt;= 7" (Upto 7D), "&gt; 7 and &lt;= 90" (7D To 3M)
    ''' and "&gt; 90" (More than 3M).
    ''' </summary>
    Private Function ColHeadRatePeriod(ByVal WorkingDate As Date) As Boolean
        Try
            Dim I As Short
            For I = 0 To 11
                If Val(ArrCol(I)) <> 0 Then
                    Select Case I
                        Case 0
                            ' Oracle subtracts dates directly to get days, with the working date
                            ' parsed by to_date. The other branch uses DateDiff(dd, ...) in SQL
                            ' Server syntax. Both embed WorkingDate as a quoted literal formatted
                            ' by SQLDATEFORMAT(False).
                            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                                ColCondition(I) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) <= " & PeriodDays(I)
                            Else
                                ColCondition(I) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) <= " & PeriodDays(I)
                            End If
                            ColHead(I) = "Upto " & ArrCol(I) & IIf(ArrPeriod(I) = 0, "D", "M")
                            If Val(ArrCol(I + 1)) = 0 Then
                                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                                    ColCondition(I + 1) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) > " & PeriodDays(I)
                                Else
                                    ColCondition(I + 1) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) > " & PeriodDays(I)
                                End If
                                ColHead(I + 1) = "More than " & ArrCol(I) & IIf(ArrPeriod(I) = 0, "D", "M")
                                ' The open band is already written, so the next index is skipped,
                                ' as in the row method.
                                I = I + 1
                            End If
                        ' Bands in the middle are open below and closed above: more than the
                        ' previous period, up to and including the current one.
                        Case 1 To 10
                            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                                ColCondition(I) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) > " & PeriodDays(I - 1)
                            Else
                                ColCondition(I) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) > " & PeriodDays(I - 1)
                            End If
                            ColHead(I) = ArrCol(I - 1) & IIf(ArrPeriod(I - 1) = 0, "D", "M")
                            If Val(ArrCol(I)) <> 0 Then
                                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                                    ColCondition(I) = ColCondition(I) & " and (MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) <= " & PeriodDays(I)
                                Else
                                    ColCondition(I) = ColCondition(I) & " and DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) <= " & PeriodDays(I)
                                End If
                                ColHead(I) = ColHead(I) & " To " & ArrCol(I) & IIf(ArrPeriod(I) = 0, "D", "M")
                            End If
                            If Val(ArrCol(I + 1)) = 0 Then
                                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                                    ColCondition(I + 1) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) > " & PeriodDays(I)
                                Else
                                    ColCondition(I + 1) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) > " & PeriodDays(I)
                                End If
                                ColHead(I + 1) = "More than " & ArrCol(I) & IIf(ArrPeriod(I) = 0, "D", "M")
                                I = I + 1
                            End If
                        ' The last configured slot writes band 11 as ">= previous and < current"
                        ' and slot 12 as ">= current".
                        Case 11
                            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                                ColCondition(I) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) >= " & PeriodDays(I - 1) & " and (MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) < " & PeriodDays(I)
                            Else
                                ColCondition(I) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) >= " & PeriodDays(I - 1) & " and DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) < " & PeriodDays(I)
                            End If
                            ColHead(I) = ArrCol(I - 1) & IIf(ArrPeriod(I - 1) = 0, "D", "M") & " To " & ArrCol(I) & IIf(ArrPeriod(I) = 0, "D", "M")

                            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                                ColCondition(I + 1) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) >= " & PeriodDays(I)
                            Else
                                ColCondition(I + 1) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) >= " & PeriodDays(I)
                            End If
                            ColHead(I + 1) = "More than " & ArrCol(I) & IIf(ArrPeriod(I) = 0, "D", "M")
                    End Select
                Else
                    ColCondition(I) = ""
                    ColHead(I) = ""
                    ' The unused slot 12 is cleared here as well, matching the row method.
                    If I = 11 Then
                        ColCondition(I + 1) = ""
                        ColHead(I + 1) = ""
                    End If
                End If
            Next
            Return True
        Catch ex As Exception
            ' The method name is passed to the error wrapper as the text "COlHeadRatePeriod", so
            ' it appears that way in the wrapped error.
            Throw LANVOVEXError(ex, "COlHeadRatePeriod", gModuleName, True)
        End Try
    End Function

#End Region

End Class
