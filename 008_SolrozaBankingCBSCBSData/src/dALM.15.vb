' Builds the loan part of an asset-liability maturity report. For each mapping row of a report,
' getLoanRec selects the loan accounts whose balances account falls in that row's account ranges.
' It sorts each loan's outstanding amount, in units of 100000, into day bands by time to maturity,
' scales each band by the row's percentage and appends one almreport row. AcNoLoanStr turns the
' row's range list into the SQL filter, and AcNoLiteral reduces every range bound to numeric text.
' MakeAmtStr and AcnoStr build an amount expression and a '|'-separated range filter in the same
' style, but getLoanRec does not call them.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports System.Globalization
Imports Microsoft.VisualBasic.Compatibility
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums

Partial Public Class dALM
    Inherits DataCommon

    ''' <summary>
    ''' Builds an SQL arithmetic expression over amount columns from six flags, where only the value
    ''' 1 counts as on. Deposit stands alone, interest due is joined by '+' only when deposit is
    ''' also on, and each later column is joined by '-' only when an earlier flag is on, so the
    ''' expression never starts with an operator. Example: deposit=1, interest due=1, tds=1 gives '
    ''' depositamount + interestamount - CummulativeTax '.
    ''' </summary>
    Private Function MakeAmtStr(ByVal intdepositamount As Short, ByVal intinterestdue As Short, ByVal IntInterestPaid As Short, ByVal IntPartWithdrawal As Short, ByVal IntTds As Short, ByVal IntMaturityAmount As Short) As String
        Try
            Dim AmtStr As String = ""

            If intdepositamount = 1 Then
                AmtStr = AmtStr & " depositamount "
            End If
            If intinterestdue = 1 Then
                If intdepositamount = 1 Then AmtStr = AmtStr & "+"
                AmtStr = AmtStr & " interestamount "
            End If
            If IntInterestPaid = 1 Then
                If intdepositamount = 1 Or intinterestdue = 1 Then AmtStr = AmtStr & "-"
                AmtStr = AmtStr & " interestpaid "
            End If
            If IntPartWithdrawal = 1 Then
                If intdepositamount = 1 Or intinterestdue = 1 Or IntInterestPaid = 1 Then AmtStr = AmtStr & "-"
                AmtStr = AmtStr & " PartWithdrawal "
            End If
            If IntTds = 1 Then
                If intdepositamount = 1 Or intinterestdue = 1 Or IntInterestPaid = 1 Or IntPartWithdrawal = 1 Then AmtStr = AmtStr & "-"
                AmtStr = AmtStr & " CummulativeTax "
            End If
            ' The maturity flag discards everything built above, so the result is the maturity
            ' column alone.
            If IntMaturityAmount = 1 Then
                AmtStr = " MaturityAmount "
            End If
            ' When no flag is 1, whether they are all zero or hold other values, the expression
            ' falls back to the deposit column alone.
            If intdepositamount <> 1 And intinterestdue <> 1 And IntInterestPaid <> 1 And IntPartWithdrawal <> 1 And IntTds <> 1 And IntMaturityAmount <> 1 Then
                AmtStr = AmtStr & " depositamount "
            End If

            Return AmtStr

        Catch ex As Exception
            ' Any failure is rethrown through LANVOVEXError, tagged with this method's name and
            ' the module name.
            Throw LANVOVEXError(ex, "MakeAmtStr", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reduces an account-number bound to invariant numeric text before it goes into SQL.
    ''' Surrounding spaces, a sign and thousands commas are accepted, so ' 1,200 ' becomes '1200'.
    ''' Text that is not a number makes Decimal.Parse throw, and the caller's catch handles the
    ''' exception.
    ''' </summary>
    Private Function AcNoLiteral(ByVal varAcNo As Object) As String
        Return Decimal.Parse(CStr(varAcNo).Trim(), NumberStyles.Number, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Turns '100^199|300^399|' into ' where ( acno between 100 and 199 or acno between 300 and
    ''' 399)'. Every 'low^high' range must be followed by '|', because the loop stops one short of
    ''' the last split element; any text after the final '|' is ignored. An empty string yields an
    ''' empty result, so no WHERE clause is added.
    ''' </summary>
    Private Function AcnoStr(ByVal strAcNo As String) As String
        Try
            Dim i As Short, varReturnStr As String = ""

            Dim varAcForm As Object = Split(strAcNo, "|")

            For i = 0 To UBound(varAcForm) - 1
                ' A range without '^' has no second element, so reading varAcForm1(1) throws.
                Dim varAcForm1 As Object = Split(varAcForm(i), "^")
                If i = 0 Then
                    varReturnStr = varReturnStr & " where "
                    varReturnStr = varReturnStr & "("
                    varReturnStr = varReturnStr & " acno between " & AcNoLiteral(varAcForm1(0)) & " and " & AcNoLiteral(varAcForm1(1))
                Else
                    varReturnStr = varReturnStr & " or acno between " & AcNoLiteral(varAcForm1(0)) & " and " & AcNoLiteral(varAcForm1(1))
                End If
            Next
            ' The closing parenthesis is added only when at least one range opened one.
            If UBound(varAcForm) - 1 >= 0 Then
                varReturnStr = varReturnStr & ")"
            End If
            Return varReturnStr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AcnoStr", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Parses ranges the same way as AcnoStr, but with ';' between ranges and ':' inside each
    ''' range. The result starts with ' and (' on c.acno, so it extends an existing WHERE clause.
    ''' Example: '500:599;' gives ' and ( c.acno between 500 and 599)'. A missing trailing ';' drops
    ''' the last range, and an empty string adds no filter.
    ''' </summary>
    Private Function AcNoLoanStr(ByVal strAcNo As String) As String
        Dim varAcForm As Object = Nothing, varAcForm1 As Object = Nothing
        Try
            Dim i As Short, varReturnStr As String = ""

            varAcForm = Split(strAcNo, ";")

            For i = 0 To UBound(varAcForm) - 1
                varAcForm1 = Split(varAcForm(i), ":")
                If i = 0 Then
                    varReturnStr = varReturnStr & " and ( c.acno between " & AcNoLiteral(varAcForm1(0)) & " and " & AcNoLiteral(varAcForm1(1))
                Else
                    varReturnStr = varReturnStr & " or c.acno between " & AcNoLiteral(varAcForm1(0)) & " and " & AcNoLiteral(varAcForm1(1))
                End If
            Next
            If UBound(varAcForm) - 1 >= 0 Then
                varReturnStr = varReturnStr & ")"
            End If
            Return varReturnStr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AcnoLoanStr", gModuleName, True)
        Finally
            varAcForm = Nothing
            varAcForm1 = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appends one almreport row per loan mapping row of report ALMRepNo. Returns True when every
    ''' row is saved or when there are no mapping rows, and returns False as soon as one save fails.
    ''' varALMRepDate selects the balances snapshot, and varRepDate is the date that maturities are
    ''' measured from. When intResMatDate is 1, each loan's overdue amount is also added to the
    ''' first band.
    ''' </summary>
    Private Function getLoanRec(ByVal varALMRepDate As Object, ByVal varRepDate As Object, ByVal ALMRepNo As Integer, ByVal intResMatDate As Short) As Boolean
        Dim odtALM As DataTable, odrALM, odrALM1 As DataRow, odtAlmm As New DataTable, odtlm As New DataTable, mSelSQL As String, intPeriod As Integer
        Dim c2 As Decimal, c16_30 As Decimal, c31_60 As Decimal, c61_90 As Decimal, c91_180 As Decimal, c181_365 As Decimal, c1_2 As Decimal, c2_3 As Decimal, c3_4 As Decimal, c4_5 As Decimal, c5above As Decimal
        Dim AmtStr As String
        Dim i As Short, DueInst As Short, InstFrequency As Short, InstallmentAmount As Decimal, NumberOfInst As Short
        Dim varLoanMaturityDate As Object, varFirstInstDate As Object, varNextInstDate As Object, varNewMaturityDate As Object
        Dim varDueAmt As Decimal, DuePrinciple As Decimal, varPrinciple As Decimal, varInstDueAmt As Decimal, varLoanPrinciple As Decimal, RecPrinciple As Decimal
        Try
            getLoanRec = False
            ' Only mapping rows with entryflag 3 and basetype 5 are read. Ordering by almno sets
            ' the order in which report rows are appended.
            mSelSQL = dbHelper.GetSelectQuery("almmastermaping") & " where entryflag =3 and basetype in(5) AND ALMREPNO =" & Val(ALMRepNo) & " order by almno "

            odtAlmm = OpenDataTable(mSelSQL, odtAlmm, TableName, True)
            ' Having no mapping rows is not an error: the method reports success without writing
            ' anything.
            If odtAlmm.Rows.Count <= 0 Then
                getLoanRec = True
            Else
                For Each odr As DataRow In odtAlmm.Rows
                    ' Band totals restart for each mapping row, so each report row holds only that
                    ' row's accounts.
                    c2 = 0
                    c16_30 = 0
                    c31_60 = 0
                    c61_90 = 0
                    c91_180 = 0
                    c181_365 = 0
                    c1_2 = 0
                    c2_3 = 0
                    c3_4 = 0
                    c4_5 = 0
                    c5above = 0

                    ' The range list comes from the mapping row's AcNo. Its filter applies to
                    ' c.acno, the balances account that the query joins to the account type's GL
                    ' account number, not to the loan account itself.
                    AmtStr = AcNoLoanStr(odr("AcNo"))
                    ' Both branches drop accounts with status 9 and loans with no maturity date,
                    ' and read balances at the trndate equal to varALMRepDate. Oracle compares
                    ' currency codes through UPPER, while the other branch compares them directly.
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        mSelSQL = " select d.acno,nvl(d.InstalmentAmount,0) as installmentamount, nvl(d.Principle,0) as principle, " & _
                                  " nvl(d.DuePrinciple,0) as DuePrinciple, nvl(d.DueInterest,0) as DueInterest, nvl(d.DueCharges,0) as DueCharges, " & _
                                   " nvl(d.RecPrinciple,0) as RecPrinciple, nvl(d.RecInterest,0) as RecInterest, nvl(d.RecCharges,0) as RecCharges, " & _
                                    " d.firstinstdate,d.nextinstdate, " & _
                                     " nvl(d.NumberOfInst,0) as NumberOfInst, nvl(d.DueInstalment,0) as DueInst, nvl(d.paidinstalment,0) as PaidInst, " & _
                                      " nvl(d.instfrequency,0) as instfreq,d.installmenttype,d.loanmaturitydate, " & _
                                       " a.clearbalance as rbal,A.pendingclg as pclg,A.accumulatedint as IntAccum, " & _
                                        " e.openingdate as OPENDATE " & _
                                        " from accountmaster a, accounttype b, balances c, loandetails d, accounts e " & _
                                        " Where AcType = b.code And b.glaccountnumber = c.acno and a.acno = e.acno " & _
                                        " and UPPER(e.currencycode) = UPPER(b.currencycode) " & _
                                        " and a.acno = d.acno and nvl(e.status,0) <>9 and d.loanmaturitydate is not null " & AmtStr & _
                                     " and c.trndate ='" & varALMRepDate.ToString(SQLDATEFORMAT(False)) & "' order by d.acno "
                    Else
                        mSelSQL = " select d.acno,isnull(d.InstalmentAmount,0) as installmentamount, isnull(d.Principle,0) as principle, " & _
                                  " isnull(d.DuePrinciple,0) as DuePrinciple, isnull(d.DueInterest,0) as DueInterest, isnull(d.DueCharges,0) as DueCharges, " & _
                                   " isnull(d.RecPrinciple,0) as RecPrinciple, isnull(d.RecInterest,0) as RecInterest, isnull(d.RecCharges,0) as RecCharges, " & _
                                    " d.firstinstdate,d.nextinstdate, " & _
                                     " isnull(d.NumberOfInst,0) as NumberOfInst, isnull(d.DueInstalment,0) as DueInst, isnull(d.paidinstalment,0) as PaidInst, " & _
                                      " isnull(d.instfrequency,0) as instfreq,d.installmenttype,d.loanmaturitydate, " & _
                                       " a.clearbalance as rbal,A.pendingclg as pclg,A.accumulatedint as IntAccum, " & _
                                        " e.openingdate as OPENDATE " & _
                                        " from accountmaster a, accounttype b, balances c, loandetails d, accounts e " & _
                                        " Where AcType = b.code And b.glaccountnumber = c.acno and a.acno = e.acno " & _
                                        " and e.currencycode = b.currencycode " & _
                                        " and a.acno = d.acno and IsNull(e.status,0) <>9 and d.loanmaturitydate is not null " & AmtStr & _
                                        " and c.trndate ='" & varALMRepDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                                        " order by d.acno "

                    End If

                    mSelSQL = ReplaceIsNull(mSelSQL)
                    odtlm = New DataTable
                    odtlm = OpenDataTable(mSelSQL, odtlm, TableName, True)
                    If odtlm.Rows.Count > 0 Then
                        For Each odrALM In odtlm.Rows
                            varDueAmt = 0
                            varPrinciple = 0
                            InstFrequency = 0
                            RecPrinciple = 0
                            varFirstInstDate = 0
                            varNextInstDate = 0
                            NumberOfInst = 0
                            DueInst = 0
                            InstallmentAmount = 0
                            varLoanPrinciple = 0
                            varLoanMaturityDate = 0
                            varInstDueAmt = 0
                            DuePrinciple = 0
                            varNewMaturityDate = 0
                            intPeriod = 0
                            ' The outstanding amount is the absolute sum of clear balance, pending
                            ' clearing and accumulated interest. The bands receive this amount,
                            ' not the due amount.
                            varPrinciple = Math.Abs(odrALM("rbal") + odrALM("pclg") + odrALM("IntAccum"))

                            varFirstInstDate = odrALM("FirstInstDate")
                            varNextInstDate = odrALM("NextInstDate")

                            InstallmentAmount = odrALM("InstallmentAmount")
                            NumberOfInst = odrALM("NumberOfInst")
                            DueInst = odrALM("dueinst")
                            InstFrequency = odrALM("instfreq")
                            DuePrinciple = odrALM("DuePrinciple")
                            varLoanPrinciple = odrALM("Principle")
                            RecPrinciple = odrALM("RecPrinciple")
                            ' Overdue instalments are valued at instalment amount times due count,
                            ' capped at the loan's principle, and DuePrinciple is raised to at
                            ' least that value. Example: 5000 x 4 due = 20000 against a principle
                            ' of 15000 gives 15000.
                            varInstDueAmt = odrALM("InstallmentAmount") * odrALM("dueinst")
                            varLoanMaturityDate = odrALM("LoanMaturitydate")
                            If varInstDueAmt > odrALM("Principle") Then varInstDueAmt = odrALM("Principle")
                            If varInstDueAmt > DuePrinciple Then DuePrinciple = varInstDueAmt
                            ' The overdue total is due principle, interest and charges less what
                            ' was recovered, floored at zero. Once every instalment is due, the
                            ' whole outstanding is overdue, and the total never exceeds the
                            ' outstanding.
                            varDueAmt = DuePrinciple + odrALM("DueInterest") + odrALM("DueCharges") - odrALM("RecPrinciple") - odrALM("RecInterest") - odrALM("RecCharges")
                            If varDueAmt <= 0 Then varDueAmt = 0
                            If odrALM("dueinst") >= odrALM("NumberOfInst") Then varDueAmt = varPrinciple
                            If varDueAmt > varPrinciple Then varDueAmt = varPrinciple

                            ' An unusable maturity date falls back to the next instalment date,
                            ' then to the first instalment date. It is then stepped forward
                            ' InstFrequency days for each instalment after the due ones. Example:
                            ' DueInst 3, NumberOfInst 5 and frequency 30 move it 60 days.
                            If IsDBNull(varLoanMaturityDate) Or varLoanMaturityDate = 0 Then
                                varLoanMaturityDate = varNextInstDate
                                If IsDBNull(varLoanMaturityDate) Or varLoanMaturityDate = 0 Then
                                    varLoanMaturityDate = varFirstInstDate
                                    If IsDBNull(varLoanMaturityDate) Or varLoanMaturityDate = 0 Then
                                        varLoanMaturityDate = odrALM("FirstInstDate")
                                    End If
                                End If
                                For i = (DueInst + 1) To NumberOfInst
                                    'Go to specified number of times to get actual due date
                                    varLoanMaturityDate = DateAdd(DateInterval.Day, InstFrequency, CDate(varLoanMaturityDate))
                                Next i
                            End If

                            ' Loans maturing after varRepDate are banded by days remaining. Loans
                            ' maturing on or before that date go whole into the first band.
                            If CDate(varLoanMaturityDate) > CDate(varRepDate) Then
                                intPeriod = DateDiff(DateInterval.Day, CDate(varRepDate), CDate(varLoanMaturityDate))
                                ' The overdue amount goes into the first band in addition to, not
                                ' instead of, the full outstanding that the Select below places.
                                If intResMatDate = 1 Then
                                    c2 = c2 + IIf(varDueAmt = 0, 0, Math.Abs(varDueAmt) / 100000)
                                End If
                                ' Band limits are exclusive upper day counts of 16, 31, 61, 91,
                                ' 181, 365, 730, 1095, 1460 and 1825, with 1825 or more last.
                                ' Example: an outstanding of 250000 maturing in 45 days adds 2.5
                                ' to c31_60.
                                Select Case intPeriod

                                    Case Is < 16
                                        c2 = c2 + IIf(varPrinciple = 0, 0, Math.Abs(varPrinciple) / 100000)
                                    Case Is < 31
                                        c16_30 = c16_30 + IIf(varPrinciple = 0, 0, Math.Abs(varPrinciple) / 100000)
                                    Case Is < 61
                                        c31_60 = c31_60 + IIf(varPrinciple = 0, 0, Math.Abs(varPrinciple) / 100000)
                                    Case Is < 91
                                        c61_90 = c61_90 + IIf(varPrinciple = 0, 0, Math.Abs(varPrinciple) / 100000)
                                    Case Is < 181
                                        c91_180 = c91_180 + IIf(varPrinciple = 0, 0, Math.Abs(varPrinciple) / 100000)
                                    Case Is < 365
                                        c181_365 = c181_365 + IIf(varPrinciple = 0, 0, Math.Abs(varPrinciple) / 100000)
                                    Case Is < 730
                                        c1_2 = c1_2 + IIf(varPrinciple = 0, 0, Math.Abs(varPrinciple) / 100000)
                                    Case Is < 1095
                                        c2_3 = c2_3 + IIf(varPrinciple = 0, 0, Math.Abs(varPrinciple) / 100000)
                                    Case Is < 1460
                                        c3_4 = c3_4 + IIf(varPrinciple = 0, 0, Math.Abs(varPrinciple) / 100000)
                                    Case Is < 1825
                                        c4_5 = c4_5 + IIf(varPrinciple = 0, 0, Math.Abs(varPrinciple) / 100000)
                                    Case Is >= 1825
                                        c5above = c5above + IIf(varPrinciple = 0, 0, Math.Abs(varPrinciple) / 100000)
                                End Select
                            Else
                                c2 = c2 + IIf(varPrinciple = 0, 0, Math.Abs(varPrinciple) / 100000)
                            End If
                        Next
                    End If

                    ' Each positive band is scaled by the mapping row's percentage for that band.
                    ' The first band reads column b1_15 but is stored in b0_15. Example: 2.5 with
                    ' b31_60 = 40 becomes 1.0.
                    If c2 > 0 Then c2 = (c2 * odr("b1_15")) / 100
                    If c16_30 > 0 Then c16_30 = (c16_30 * odr("b16_30")) / 100
                    If c31_60 > 0 Then c31_60 = (c31_60 * odr("b31_60")) / 100
                    If c61_90 > 0 Then c61_90 = (c61_90 * odr("b61_90")) / 100
                    If c91_180 > 0 Then c91_180 = (c91_180 * odr("b91_180")) / 100
                    If c181_365 > 0 Then c181_365 = (c181_365 * odr("b181_365")) / 100
                    If c1_2 > 0 Then c1_2 = (c1_2 * odr("b1_2")) / 100
                    If c2_3 > 0 Then c2_3 = (c2_3 * odr("b2_3")) / 100
                    If c3_4 > 0 Then c3_4 = (c3_4 * odr("b3_4")) / 100
                    If c4_5 > 0 Then c4_5 = (c4_5 * odr("b4_5")) / 100
                    If c5above > 0 Then c5above = (c5above * odr("b5above")) / 100

                    ' The existing almreport rows for this report are loaded so the new row can be
                    ' added to that table and saved through UpdateDataTable.
                    mSelSQL = dbHelper.GetSelectQuery("almreport") & " where almrepno =" & ALMRepNo
                    odtALM = OpenDataTable(mSelSQL, "almreport", True)

                    odrALM1 = odtALM.NewRow
                    odrALM1("ALMNo") = CInt(odr("ALMNo"))
                    odrALM1("ALMRepNo") = Val(ALMRepNo)
                    odrALM1("Description") = odr("Description")
                    odrALM1("b0_15") = c2
                    odrALM1("b16_30") = c16_30
                    odrALM1("b31_60") = c31_60
                    odrALM1("b61_90") = c61_90
                    odrALM1("b91_180") = c91_180
                    odrALM1("b181_365") = c181_365
                    odrALM1("b1_2") = c1_2
                    odrALM1("b2_3") = c2_3
                    odrALM1("b3_4") = c3_4
                    odrALM1("b4_5") = c4_5
                    odrALM1("b5above") = c5above
                    odtALM.Rows.Add(odrALM1)

                    ' A failed save exits at once with the False set at entry, and later mapping
                    ' rows are left unprocessed.
                    If Not UpdateDataTable(odtALM, True) Then Exit Function
                Next
                getLoanRec = True
                Exit Function
            End If
            ' This point is reached only on the no-mapping path, because the loop branch exits
            ' above.
            odtAlmm = Nothing
            odtlm = Nothing
            odtALM = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getLoanRec", gModuleName, True)
        End Try
    End Function

End Class
