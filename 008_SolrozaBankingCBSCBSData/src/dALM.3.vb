' Turns configured boundary lists into SQL condition fragments and captions for a grid of bands,
' with days to maturity as rows and amounts as columns. Both routines walk twelve boundary slots
' held in class-level arrays (ArrRow with ArrPeriod, and ArrCol). They write into parallel output
' arrays (RowCondition/RowHead, ColCondition/ColConditionOvd/ColHead), which also use a thirteenth
' slot for the open-ended top band. Each band's lower bound comes from the previous slot, so the
' slots are read in ascending order. A zero in a slot after a set one makes the preceding band the
' last, open-ended one.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dALM
    Inherits DataCommon

#Region " Module Level Variables & Const "

#End Region


#Region " Subroutines "

    ''' <summary>
    ''' Builds one maturity band per non-zero ArrRow slot, measured in days from WorkingDate to
    ''' MaturityDate; a slot whose ArrPeriod is 0 counts in days, otherwise in months of 30 days.
    ''' Example: ArrRow = 7, 3, 0 with ArrPeriod = 0, 1 gives row 0 "Upto 7D" (&lt; 7), row 1 "7D To
    ''' 3M" (&gt;= 7 and &lt; 90) and row 2 "More than 3M" (&gt;= 90).
    ''' </summary>
    Public Sub MakeRowHead(ByVal WorkingDate As Date)

        Try

            Dim Counter As Short

            ' Counter may be advanced inside the body, so the open band written into slot
            ' Counter+1 is not blanked by the zero test on the next pass.
            For Counter = 0 To 11
                If Val(ArrRow(Counter)) <> 0 Then
                    Select Case Counter
                        Case 0
                            ' Oracle gets the day count by subtracting dates directly; other
                            ' database types use DateDiff in days, with the working date embedded
                            ' as a quoted literal in the SQL text.
                            If DBType = DataBaseTypeEnum.ORACLE Then
                                ' The upper bound is exclusive; a day value is inserted as
                                ' written, while a month value goes through Val and is multiplied
                                ' by 30, e.g. "2" months gives < 60.
                                RowCondition(Counter) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) < " & IIf(ArrPeriod(Counter) = 0, ArrRow(Counter), Val(ArrRow(Counter)) * 30)
                            Else
                                RowCondition(Counter) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) < " & IIf(ArrPeriod(Counter) = 0, ArrRow(Counter), Val(ArrRow(Counter)) * 30)
                            End If
                            RowHead(Counter) = "Upto " & ArrRow(Counter) & IIf(ArrPeriod(Counter) = 0, "D", "M")
                            ' A zero in the next slot means there is no further boundary, so that
                            ' slot becomes the open band at or beyond this one.
                            If Val(ArrRow(Counter + 1)) = 0 Then
                                If DBType = DataBaseTypeEnum.ORACLE Then
                                    RowCondition(Counter + 1) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) >= " & IIf(ArrPeriod(Counter) = 0, ArrRow(Counter), Val(ArrRow(Counter)) * 30)
                                Else
                                    RowCondition(Counter + 1) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) >= " & IIf(ArrPeriod(Counter) = 0, ArrRow(Counter), Val(ArrRow(Counter)) * 30)
                                End If
                                RowHead(Counter + 1) = "More than " & ArrRow(Counter) & IIf(ArrPeriod(Counter) = 0, "D", "M")
                                Counter = Counter + 1
                            End If

                        ' Middle slots take an inclusive lower bound from the previous slot, so
                        ' with exclusive upper bounds adjacent bands meet on the same whole day
                        ' count.
                        Case 1 To 10

                            If DBType = DataBaseTypeEnum.ORACLE Then
                                RowCondition(Counter) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) >= " & IIf(ArrPeriod(Counter - 1) = 0, ArrRow(Counter - 1), Val(ArrRow(Counter - 1)) * 30)
                            Else
                                RowCondition(Counter) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) >= " & IIf(ArrPeriod(Counter - 1) = 0, ArrRow(Counter - 1), Val(ArrRow(Counter - 1)) * 30)
                            End If

                            ' The caption starts with the previous boundary and its unit suffix; "
                            ' To " and this slot's boundary are appended below.
                            RowHead(Counter) = ArrRow(Counter - 1) & IIf(ArrPeriod(Counter - 1) = 0, "D", "M")

                            If Val(ArrRow(Counter)) <> 0 Then
                                If DBType = DataBaseTypeEnum.ORACLE Then
                                    RowCondition(Counter) = RowCondition(Counter) & " and (MaturityDate - to_date('" & _
                                                            WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) < " & IIf(ArrPeriod(Counter) = 0, ArrRow(Counter), Val(ArrRow(Counter)) * 30)
                                Else
                                    RowCondition(Counter) = RowCondition(Counter) & " and DateDiff(dd,'" & _
                                                            WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) < " & IIf(ArrPeriod(Counter) = 0, ArrRow(Counter), Val(ArrRow(Counter)) * 30)
                                End If
                                RowHead(Counter) = RowHead(Counter) & " To " & ArrRow(Counter) & IIf(ArrPeriod(Counter) = 0, "D", "M")
                            End If
                            ' Same open-band step as for slot 0, using this slot as the lower
                            ' bound of slot Counter+1.
                            If Val(ArrRow(Counter + 1)) = 0 Then
                                If DBType = DataBaseTypeEnum.ORACLE Then
                                    RowCondition(Counter + 1) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) >= " & IIf(ArrPeriod(Counter) = 0, ArrRow(Counter), Val(ArrRow(Counter)) * 30)
                                Else
                                    RowCondition(Counter + 1) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) >= " & IIf(ArrPeriod(Counter) = 0, ArrRow(Counter), Val(ArrRow(Counter)) * 30)
                                End If

                                RowHead(Counter + 1) = "More than " & ArrRow(Counter) & IIf(ArrPeriod(Counter) = 0, "D", "M")
                                Counter = Counter + 1
                            End If

                        ' Slot 11 always gets both bounds, and slot 12 always receives the open
                        ' band because it has no boundary of its own to test, so RowCondition and
                        ' RowHead need at least 13 elements.
                        Case 11
                            If DBType = DataBaseTypeEnum.ORACLE Then
                                RowCondition(Counter) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) >= " & IIf(ArrPeriod(Counter - 1) = 0, ArrRow(Counter - 1), Val(ArrRow(Counter - 1)) * 30) & _
                                                        " and (MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) < " & IIf(ArrPeriod(Counter) = 0, ArrRow(Counter), Val(ArrRow(Counter)) * 30)
                            Else
                                RowCondition(Counter) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) >= " & IIf(ArrPeriod(Counter - 1) = 0, ArrRow(Counter - 1), Val(ArrRow(Counter - 1)) * 30) & _
                                                        " and DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) < " & IIf(ArrPeriod(Counter) = 0, ArrRow(Counter), Val(ArrRow(Counter)) * 30)
                            End If

                            RowHead(Counter) = ArrRow(Counter - 1) & IIf(ArrPeriod(Counter - 1) = 0, "D", "M") & " To " & ArrRow(Counter) & IIf(ArrPeriod(Counter) = 0, "D", "M")

                            If DBType = DataBaseTypeEnum.ORACLE Then
                                RowCondition(Counter + 1) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "')) >= " & IIf(ArrPeriod(Counter) = 0, ArrRow(Counter), Val(ArrRow(Counter)) * 30)
                            Else
                                RowCondition(Counter + 1) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False)) & "',MaturityDate) >= " & IIf(ArrPeriod(Counter) = 0, ArrRow(Counter), Val(ArrRow(Counter)) * 30)
                            End If
                            RowHead(Counter + 1) = "More than " & ArrRow(Counter) & IIf(ArrPeriod(Counter) = 0, "D", "M")

                    End Select

                Else
                    ' A zero slot reached here gets empty text, so values left in these
                    ' class-level arrays by an earlier call do not survive.
                    RowCondition(Counter) = ""
                    RowHead(Counter) = ""
                    ' Slot 12 is only ever written from slot 11, so it is cleared here when slot
                    ' 11 is unused.
                    If Counter = 11 Then
                        RowCondition(Counter + 1) = ""
                        RowHead(Counter + 1) = ""
                    End If
                End If
            Next

        Catch ex As Exception
            ' The exception is passed with the routine name and gModuleName to LANVOVEXError, and
            ' its result is thrown.
            Throw LANVOVEXError(ex, "MakeRowHead", gModuleName, True)
        End Try

    End Sub

    ''' <summary>
    ''' Builds amount bands from ArrCol. Each condition is produced twice: once against amountstr as
    ''' given, and once against AmountStrOvd in parentheses so that a compound expression compares
    ''' as a whole. Bounds are inclusive, and the next band starts at the previous boundary plus 1.
    ''' Example: ArrCol = 10000, 50000, 0 gives "(0) Upto 10000" (&lt;= 10000), "(1) 10001 To 50000"
    ''' and "(2) More than 50001" (&gt;= 50001).
    ''' </summary>
    Public Sub MakeColHead(ByVal amountstr As String, ByVal AmountStrOvd As String)

        Try

            Dim Counter As Short

            For Counter = 0 To 11
                If Val(ArrCol(Counter)) <> 0 Then
                    Select Case Counter
                        Case 0
                            ' Upper bounds insert the ArrCol text as written, while derived lower
                            ' bounds go through Val and add 1.
                            ColCondition(Counter) = amountstr & " <= " & ArrCol(Counter)
                            ColConditionOvd(Counter) = "(" & AmountStrOvd & ")" & " <= " & ArrCol(Counter)
                            ColHead(Counter) = "(" & Counter & ")" & " Upto " & ArrCol(Counter)
                            ' As in MakeRowHead, a zero next slot turns that slot into the open
                            ' top band, and Counter skips past it.
                            If Val(ArrCol(Counter + 1)) = 0 Then
                                ColCondition(Counter + 1) = amountstr & " >= " & Val(ArrCol(Counter)) + 1
                                ColConditionOvd(Counter + 1) = "(" & AmountStrOvd & ")" & " >= " & Val(ArrCol(Counter)) + 1
                                ColHead(Counter + 1) = "(" & Counter + 1 & ") More than " & Val(ArrCol(Counter)) + 1
                                Counter = Counter + 1
                            End If
                        Case 1 To 10
                            ColCondition(Counter) = amountstr & " >= " & Val(ArrCol(Counter - 1)) + 1
                            ColConditionOvd(Counter) = "(" & AmountStrOvd & ")" & " >= " & Val(ArrCol(Counter - 1)) + 1
                            ' Val returns a Double, so the caption starts as that number converted
                            ' to text; the "(n) " index prefix is added only when the upper bound
                            ' is appended below.
                            ColHead(Counter) = Val(ArrCol(Counter - 1)) + 1
                            If Val(ArrCol(Counter)) <> 0 Then
                                ColCondition(Counter) = ColCondition(Counter) & " and " & amountstr & " <= " & ArrCol(Counter)
                                ColConditionOvd(Counter) = ColConditionOvd(Counter) & " and " & "(" & AmountStrOvd & ")" & " <= " & ArrCol(Counter)
                                ColHead(Counter) = "(" & Counter & ") " & ColHead(Counter) & " To " & ArrCol(Counter)
                            End If
                            If Val(ArrCol(Counter + 1)) = 0 Then
                                ColCondition(Counter + 1) = amountstr & " >= " & Val(ArrCol(Counter)) + 1
                                ColConditionOvd(Counter + 1) = "(" & AmountStrOvd & ")" & " >= " & Val(ArrCol(Counter)) + 1
                                ColHead(Counter + 1) = "(" & Counter + 1 & ") More than " & Val(ArrCol(Counter)) + 1
                                Counter = Counter + 1
                            End If
                        Case 11
                            ' Slot 11 always closes with an upper bound and writes the open band
                            ' into slot 12, so the column arrays also need 13 elements.
                            ColCondition(Counter) = amountstr & " >= " & Val(ArrCol(Counter - 1)) + 1 & " and " & amountstr & " <= " & ArrCol(Counter)
                            ColConditionOvd(Counter) = "(" & AmountStrOvd & ")" & " >= " & Val(ArrCol(Counter - 1)) + 1 & " and (" & AmountStrOvd & ") <= " & ArrCol(Counter)
                            ColHead(Counter) = "(" & Counter & ") " & Val(ArrCol(Counter - 1)) + 1 & " To " & ArrCol(Counter)
                            ColCondition(Counter + 1) = amountstr & " >= " & Val(ArrCol(Counter)) + 1
                            ColConditionOvd(Counter + 1) = "(" & AmountStrOvd & ")" & " >= " & Val(ArrCol(Counter)) + 1
                            ColHead(Counter + 1) = "(" & Counter + 1 & ") More than " & Val(ArrCol(Counter)) + 1
                    End Select
                Else
                    ' Clears all three outputs for an unused slot, and also slot 12 when slot 11
                    ' is unused.
                    ColCondition(Counter) = ""
                    ColConditionOvd(Counter) = ""
                    ColHead(Counter) = ""
                    If Counter = 11 Then
                        ColCondition(Counter + 1) = ""
                        ColConditionOvd(Counter + 1) = ""
                        ColHead(Counter + 1) = ""
                    End If
                End If
            Next

        Catch ex As Exception
            ' The exception is passed to LANVOVEXError in the same way as in MakeRowHead, tagged
            ' with this routine's name.
            Throw LANVOVEXError(ex, "MakecolHead", gModuleName, True)
        End Try

    End Sub

#End Region


End Class
