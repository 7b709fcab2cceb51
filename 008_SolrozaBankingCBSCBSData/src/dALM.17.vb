' For each ALM mapping row with entry flag 3 and base type 4 under the given report number,
' getCCODRec reads the matching limit accounts and takes the earliest of each account's limit,
' stock and document renewal dates. It spreads each account's drawing power, divided by 100000,
' into maturity buckets chosen by the days to that date, weighted by the mapping row's percentage
' for the bucket. Each mapping row then gets one new almreport row holding its bucket totals,
' saved before the next mapping row is read. The result is False when a save fails and True
' otherwise; exceptions are wrapped and rethrown.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Utility
Imports Solroza.Banking.CBS.Enums

Partial Public Class dALM
    Inherits DataCommon

    ''' <summary>
    ''' varALMRepDate is both the balance date the accounts must match and the start point for every
    ''' day count; ALMRepNo selects the mapping rows and the almreport rows the results join.
    ''' </summary>
    Private Function getCCODRec(ByVal varALMRepDate As Object, ByVal varRepDate As Object, ByVal ALMRepNo As Integer) As Boolean
        Dim rsALMMapping As New DataTable, rs As New DataTable, newRow, RowToUpdate, oRow As DataRow
        Dim SQLStr As String, WhereStr As String, AcNoS As String
        ' These eleven running totals belong to one mapping row and are cleared at the top of each
        ' pass through it.
        Dim One2Fourteen, Fifteen2ThirtyAmount, Thirty2SixtyAmount, Sixty2NinetyAmount, Ninety2OneEightyAmount, OneEighty2ThreeSixtyFiveAmount As Decimal
        Dim OneYear2TwoYearsAmount, TwoYear2ThreeYearsAmount, ThreeYear2FourYearsAmount, FourYear2FiveYearsAmount, FiveYearsAboveAmount As Decimal
        Dim instDate As Object, oReData As DataTable
        Dim Days As Integer
        Dim AmountPerc As Decimal
        Dim RenewalDateCondition As String
        Try

            getCCODRec = False
            ' An empty string marks that no renewal date has been found yet; the comparisons below
            ' depend on this check.
            instDate = ""

            SQLStr = dbHelper.GetSelectQuery("almmastermaping")
            ' Ordering by almno makes report rows get added and saved in ALMNo order.
            WhereStr = " where entryflag =3 and basetype in(4) AND ALMREPNO =" & ALMRepNo & " order by almno "

            rsALMMapping = OpenDataTable(SQLStr & WhereStr, "", True)

            RenewalDateCondition = ""

            ' Accounts with all three renewal dates null are left out, so every returned row has
            ' at least one date to turn into instDate.
            RenewalDateCondition = " and (d.renewaldate is not null or d.stockrenewaldate is not null  or d.docrenewaldate is not null )"

            If rsALMMapping.Rows.Count > 0 Then


                For Each RowToUpdate In rsALMMapping.Rows

                    Fifteen2ThirtyAmount = 0
                    One2Fourteen = 0
                    Thirty2SixtyAmount = 0
                    Sixty2NinetyAmount = 0
                    Ninety2OneEightyAmount = 0
                    OneEighty2ThreeSixtyFiveAmount = 0
                    OneYear2TwoYearsAmount = 0
                    TwoYear2ThreeYearsAmount = 0
                    ThreeYear2FourYearsAmount = 0
                    FourYear2FiveYearsAmount = 0
                    FiveYearsAboveAmount = 0


                    ' The text from AcNoLoanStr is pasted straight into the WHERE clause after the
                    ' account join, narrowing the accounts to those listed on the mapping row.
                    AcNoS = AcNoLoanStr(RowToUpdate("AcNo"))

                    ' Only balances on the report date are joined, and accounts with status 9 are
                    ' left out; a null status counts as 0 and is kept. The ORDER BY does not
                    ' change the totals, since every row is summed.
                    SQLStr = " select d.drawingpower,d.renewaldate as limitrenewaldate," & _
                    "d.stockrenewaldate, " & _
                    " d.docrenewaldate as documentrenewaldate from accountmaster a, accounttype b, balances c, limitaccount d, accounts e " & _
                    " Where AcType = b.code And b.glaccountnumber = c.acno and a.acno = e.acno " & _
                    " and UPPER(e.currencycode) = UPPER(b.currencycode) " & _
                    " and " & GetIsNullForSQL() & "(e.status,0) <>9 and a.acno =d.acno " & AcNoS & _
                    " and c.trndate = '" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' " & RenewalDateCondition & " order by d.renewaldate,d.stockrenewaldate,d.docrenewaldate"

                    rs = OpenDataTable(SQLStr, "", True)

                    If rs.Rows.Count > 0 Then
                        For Each oRow In rs.Rows
                            ' Cleared for each account so one account's date never leaks into the
                            ' next.
                            Days = 0
                            instDate = ""
                            With rs
                                ' The three checks keep the earliest date. For example, a limit
                                ' renewal 90 days out and a stock renewal 40 days out leave
                                ' instDate at the stock date, 40 days out.
                                If IsDate(oRow("LimitRenewalDate")) Then
                                    instDate = CDate(oRow("LimitRenewalDate")).ToString(SQLDATEFORMAT(False))
                                End If
                                ' With Option Strict Off, the field is compared late-bound against
                                ' the date parsed back from the formatted string in instDate.
                                If IsDate(oRow("stockrenewalDate")) AndAlso (instDate = "" OrElse oRow("stockrenewalDate") < CDate(instDate)) Then
                                    instDate = CDate(oRow("stockrenewalDate")).ToString(SQLDATEFORMAT(False))
                                End If
                                If IsDate(oRow("documentrenewaldate")) AndAlso (instDate = "" OrElse oRow("documentrenewaldate") < CDate(instDate)) Then
                                    instDate = CDate(oRow("documentrenewaldate")).ToString(SQLDATEFORMAT(False))
                                End If

                                ' DateDiff counts day boundaries, so a renewal date on or before
                                ' the report date gives zero or a negative count.
                                Days = DateDiff(DateInterval.Day, varALMRepDate, CDate(instDate))

                                ' Dates on or before the report date skip the bucket choice and go
                                ' to the Else branch.
                                If CDate(instDate) > CDate(varALMRepDate) Then

                                    ' The ranges leave no gap: under 16 days, then 16–30, 31–60,
                                    ' 61–90, 91–180, 181–364, 365–729, 730–1094, 1095–1459,
                                    ' 1460–1824 and 1825 or more. For example, 40 days lands in 31
                                    ' To 60.
                                    Select Case Days
                                        Case Is < 16
                                            ' AmountPerc is the absolute drawing power over
                                            ' 100000. For example, a drawing power of 2500000
                                            ' gives 25, and with b31_60 at 40 the 31–60 total
                                            ' grows by 25 × 40 / 100 = 10. Zero drawing power, or
                                            ' a percentage that Val reads as zero or less, adds
                                            ' nothing.
                                            AmountPerc = IIf(oRow("DrawingPower") = 0, 0, Math.Abs(oRow("DrawingPower")) / 100000)
                                            If AmountPerc > 0 Then
                                                If Val(RowToUpdate("b1_15")) > 0 Then
                                                    ' Fifteen2ThirtyAmount gathers the b1_15 share and
                                                    ' is later written to column b0_15.
                                                    Fifteen2ThirtyAmount = Fifteen2ThirtyAmount + (AmountPerc * RowToUpdate("b1_15") / 100)
                                                End If
                                            End If
                                        Case 16 To 30
                                            AmountPerc = IIf(oRow("DrawingPower") = 0, 0, Math.Abs(oRow("DrawingPower")) / 100000)
                                            If AmountPerc > 0 Then
                                                If Val(RowToUpdate("b16_30")) > 0 Then
                                                    ' One2Fourteen gathers the b16_30 share and is later
                                                    ' written to column b16_30.
                                                    One2Fourteen = One2Fourteen + (AmountPerc * RowToUpdate("b16_30") / 100)
                                                End If
                                            End If
                                        Case 31 To 60
                                            AmountPerc = IIf(oRow("DrawingPower") = 0, 0, Math.Abs(oRow("DrawingPower")) / 100000)
                                            If AmountPerc > 0 Then
                                                If Val(RowToUpdate("b31_60")) > 0 Then
                                                    Thirty2SixtyAmount = Thirty2SixtyAmount + (AmountPerc * RowToUpdate("b31_60") / 100)
                                                End If
                                            End If
                                        Case 61 To 90
                                            AmountPerc = IIf(oRow("DrawingPower") = 0, 0, Math.Abs(oRow("DrawingPower")) / 100000)
                                            If AmountPerc > 0 Then
                                                If Val(RowToUpdate("b61_90")) > 0 Then
                                                    Sixty2NinetyAmount = Sixty2NinetyAmount + (AmountPerc * RowToUpdate("b61_90") / 100)
                                                End If
                                            End If
                                        Case 91 To 180
                                            AmountPerc = IIf(oRow("DrawingPower") = 0, 0, Math.Abs(oRow("DrawingPower")) / 100000)
                                            If AmountPerc > 0 Then
                                                If Val(RowToUpdate("b91_180")) > 0 Then
                                                    Ninety2OneEightyAmount = Ninety2OneEightyAmount + (AmountPerc * RowToUpdate("b91_180") / 100)
                                                End If
                                            End If
                                        Case 181 To 364
                                            AmountPerc = IIf(oRow("DrawingPower") = 0, 0, Math.Abs(oRow("DrawingPower")) / 100000)
                                            If AmountPerc > 0 Then
                                                If Val(RowToUpdate("b181_365")) > 0 Then
                                                    OneEighty2ThreeSixtyFiveAmount = OneEighty2ThreeSixtyFiveAmount + (AmountPerc * RowToUpdate("b181_365") / 100)
                                                End If
                                            End If
                                        Case 365 To 729
                                            AmountPerc = IIf(oRow("DrawingPower") = 0, 0, Math.Abs(oRow("DrawingPower")) / 100000)
                                            If AmountPerc > 0 Then
                                                If Val(RowToUpdate("b1_2")) > 0 Then
                                                    OneYear2TwoYearsAmount = OneYear2TwoYearsAmount + (AmountPerc * RowToUpdate("b1_2") / 100)
                                                End If
                                            End If
                                        Case 730 To 1094
                                            AmountPerc = IIf(oRow("DrawingPower") = 0, 0, Math.Abs(oRow("DrawingPower")) / 100000)
                                            If AmountPerc > 0 Then
                                                If Val(RowToUpdate("b2_3")) > 0 Then
                                                    TwoYear2ThreeYearsAmount = TwoYear2ThreeYearsAmount + (AmountPerc * RowToUpdate("b2_3") / 100)
                                                End If
                                            End If
                                        Case 1095 To 1459
                                            AmountPerc = IIf(oRow("DrawingPower") = 0, 0, Math.Abs(oRow("DrawingPower")) / 100000)
                                            If AmountPerc > 0 Then
                                                If Val(RowToUpdate("b3_4")) > 0 Then
                                                    ThreeYear2FourYearsAmount = ThreeYear2FourYearsAmount + (AmountPerc * RowToUpdate("b3_4") / 100)
                                                End If
                                            End If
                                        Case 1460 To 1824
                                            AmountPerc = IIf(oRow("DrawingPower") = 0, 0, Math.Abs(oRow("DrawingPower")) / 100000)
                                            If AmountPerc > 0 Then
                                                If Val(RowToUpdate("b4_5")) > 0 Then
                                                    FourYear2FiveYearsAmount = FourYear2FiveYearsAmount + (AmountPerc * RowToUpdate("b4_5") / 100)
                                                End If
                                            End If
                                        Case Is >= 1825
                                            AmountPerc = IIf(oRow("DrawingPower") = 0, 0, Math.Abs(oRow("DrawingPower")) / 100000)
                                            If AmountPerc > 0 Then
                                                If Val(RowToUpdate("b5above")) > 0 Then
                                                    FiveYearsAboveAmount = FiveYearsAboveAmount + (AmountPerc * RowToUpdate("b5above") / 100)
                                                End If
                                            End If
                                    End Select
                                Else
                                    ' A renewal date already reached is treated as due at once:
                                    ' the full weighted amount goes into the b1_15 share, however
                                    ' far back the date is.
                                    AmountPerc = IIf(oRow("DrawingPower") = 0, 0, Math.Abs(oRow("DrawingPower")) / 100000)
                                    If AmountPerc > 0 Then
                                        If Val(RowToUpdate("b1_15")) > 0 Then
                                            Fifteen2ThirtyAmount = Fifteen2ThirtyAmount + ((AmountPerc * RowToUpdate("b1_15")) / 100)
                                        End If
                                    End If
                                End If

                            End With

                        Next
                    End If

                    ' The almreport rows for this report number are read again for each mapping
                    ' row, so each new row is added to a fresh table before it is saved.
                    SQLStr = dbHelper.GetSelectQuery("almreport")
                    WhereStr = " WHERE ALMREPNO =" & ALMRepNo

                    oReData = OpenDataTable(SQLStr & WhereStr, "almreport", True)

                    ' ALMNo comes from the mapping row, so the report row can be traced back to
                    ' its mapping line; Description is copied unchanged.
                    newRow = oReData.NewRow()
                    newRow("ALMNo") = CInt(RowToUpdate("ALMNo"))
                    ' Val(CStr(...)) turns the integer report number into a Double before storing
                    ' it.
                    newRow("ALMRepNo") = Val(CStr(ALMRepNo))
                    newRow("Description") = RowToUpdate("Description")
                    newRow("b0_15") = Fifteen2ThirtyAmount
                    newRow("b16_30") = One2Fourteen
                    newRow("b31_60") = Thirty2SixtyAmount
                    newRow("b61_90") = Sixty2NinetyAmount
                    newRow("b91_180") = Ninety2OneEightyAmount
                    newRow("b181_365") = OneEighty2ThreeSixtyFiveAmount
                    newRow("b1_2") = OneYear2TwoYearsAmount
                    newRow("b2_3") = TwoYear2ThreeYearsAmount
                    newRow("b3_4") = ThreeYear2FourYearsAmount
                    newRow("b4_5") = FourYear2FiveYearsAmount
                    newRow("b5above") = FiveYearsAboveAmount
                    oReData.Rows.Add(newRow)
                    ' A failed save jumps to ExitRoutine, returns False and skips the remaining
                    ' mapping rows. Rows saved for earlier mapping rows stay in place.
                    If UpdateDataTable(oReData, True) = False Then GoTo ExitRoutine


                Next
            End If

            ' This also runs when no mapping rows matched, so an empty mapping still returns True.
            getCCODRec = True
            Exit Function
ExitRoutine:
            getCCODRec = False
        Catch ex As Exception
            ' Database or conversion errors come back to the caller as a wrapped exception, not as
            ' a False result.
            Throw LANVOVEXError(ex, "getCCODRec", gModuleName, True)
        Finally
            ' The Finally block runs on the normal exit, on the failed-save exit and on the
            ' exception path.
            rsALMMapping = Nothing
            rs = Nothing
            oReData = Nothing
        End Try
    End Function


End Class
