' Builds the deposit rows of an ALM maturity report. For each mapping row of the requested report
' number, getDepositRec sums deposit amounts per maturity date, or per overdue date once one is
' set, and sorts each sum by days left into eleven time buckets. It then weights the bucket totals
' by that mapping row's percentages and appends one almreport row. The function returns False when
' the report number has no matching mapping rows, True once every mapping row is handled, and
' rethrows any error wrapped.
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Runtime.InteropServices
Imports CrystalDecisions.Shared
Imports Functions
Imports Solroza.Banking.CBS.Enums
Partial Public Class dALM
    Inherits DataCommon

    ''' <summary>
    ''' varALMRepDate selects the balances snapshot (trndate), varRepDate is the date days left are
    ''' counted from, and ALMRepNo picks the mapping rows and is stamped on every row written.
    ''' </summary>
    Private Function getDepositRec(ByVal varALMRepDate As Object, ByVal varRepDate As Object, ByVal ALMRepNo As Integer) As Boolean
        Dim varSQL As String
        Dim Rs_Rep As New DataTable
        Dim Rs_ALM As DataTable
        Dim R As DataRow
        Dim X As DataRow
        Dim Y As DataRow
        Dim Rs_AlmRep As New DataTable

        ' Holds the text returned by MakeAmtStr, which is placed inside sum(...) of the first
        ' query part, so it must be a valid SQL expression.
        Dim varmatamount As String
        Dim varidA As Decimal
        Dim varidB As Decimal
        Dim varidD As Decimal
        Dim varidE As Decimal
        Dim varidF As Decimal
        Dim varidG As Decimal
        Dim varidH As Decimal
        Dim varidI As Decimal
        Dim varidJ As Decimal
        Dim varidK As Decimal
        Dim varidL As Decimal
        ' These six take the numeric values of the same-named mapping columns and are only passed
        ' on to MakeAmtStr.
        Dim varDepositAmount As Short
        Dim varINTERESTDUE As Short
        Dim varINTERESTPAID As Short
        Dim varMaturityAmount As Short
        Dim varPARTWITHDRAWAL As Short
        Dim varTDS As Short
        Dim varAcClause As String
        Dim varUpdated As Boolean

        Try
            getDepositRec = False

            ' Each row gives one report row, with its own ALMNo, Description and bucket
            ' percentages.
            varSQL = dbHelper.GetSelectQuery("almmastermaping") & " where entryflag =3 and basetype in(6) AND ALMREPNO =" & ALMRepNo & " order by almno "

            Rs_Rep = OpenDataTable(varSQL, Rs_Rep, TableName, True)

            ' With no mapping rows nothing is queried or written and the function reports False.
            If Rs_Rep.Rows.Count <= 0 Then
                getDepositRec = False
                Exit Function
            End If

            For Each X In Rs_Rep.Rows
                ' Totals are reset for each mapping row so one row's amounts never carry into the
                ' next.
                varidA = 0 : varidB = 0 : varidD = 0 : varidE = 0 : varidF = 0 : varidG = 0
                varidH = 0 : varidI = 0 : varidJ = 0 : varidK = 0 : varidL = 0
                ' Val turns the column text into a number, which is then narrowed to Short.
                varDepositAmount = Val(X("DepositAmount"))
                varINTERESTDUE = Val(X("INTERESTDUE"))
                varINTERESTPAID = Val(X("INTERESTPAID"))
                varPARTWITHDRAWAL = Val(X("PARTWITHDRAWAL"))
                varTDS = Val(X("TDS"))
                varMaturityAmount = Val(X("MaturityAmount"))

                varmatamount = MakeAmtStr(varDepositAmount, varINTERESTDUE, varINTERESTPAID, varPARTWITHDRAWAL, varTDS, varMaturityAmount)

                ' The returned text is spliced into both query parts between the join conditions
                ' and the status filter, so it is what limits the deposits to this mapping row.
                varAcClause = AcNoLoanStr(X("AcNo"))

                ' Both parts join deposits to their scheme, account and the branch 9999 balance
                ' row dated varALMRepDate, skipping accounts with status 9 or authorised not 0.
                ' Deposits without an overdue date are summed with the MakeAmtStr expression per
                ' maturity date; overdue ones sum maturityamount per overdue date. leftPeriodDay
                ' is that date minus varRepDate in days.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    varSQL = " select nvl(sum(" & varmatamount & "),0) as depamt" _
                    & " ,a.maturitydate as depdate," _
                    & " (a.maturitydate-to_date('" & CDate(varRepDate).ToString(SQLDATEFORMAT(False)) & "'))" _
                    & " as leftPeriodDay " _
                    & " from depositmaster a, accounttype b, balances c, accounts d " _
                    & " Where b.glaccountnumber = c.acno and a.acno = d.acno" _
                    & " and UPPER(b.currencycode) = UPPER(d.currencycode) " _
                    & " and a.scheme = b.code " _
                    & varAcClause _
                    & " and nvl(d.status,0) <>9 and d.authorised =0 " _
                    & " and c.trndate ='" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' and c.branchcode =9999 " _
                    & " and a.overduedate is null and a.maturitydate is not null" _
                    & " group by a.maturitydate " _
                    & " Union All " _
                    & " select nvl(sum(a.maturityamount),0) as depamt ,a.overduedate as depdate," _
                    & "(a.overduedate-to_date('" & CDate(varRepDate).ToString(SQLDATEFORMAT(False)) & "')) as leftPeriodDay " _
                    & " from depositmaster a, accounttype b, balances c, accounts d " _
                    & " Where b.glaccountnumber = c.acno and a.acno = d.acno " _
                    & " and b.currencycode = d.currencycode " _
                    & " and a.scheme = b.code " _
                    & varAcClause _
                    & " and nvl(d.status,0) <>9 and d.authorised =0 " _
                    & " and c.TRNdate ='" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' and c.branchcode =9999 " _
                    & " and a.overduedate is not null" _
                    & " group by a.overduedate "
                ElseIf DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                    ' datediff(dd, repdate, date) gives the same signed day count as the Oracle
                    ' subtraction, positive when the date is after varRepDate.
                    varSQL = " select isnull(sum(" & varmatamount & "),0) as depamt" _
                    & " ,a.maturitydate as depdate, " _
                    & " datediff(dd,'" & CDate(varRepDate).ToString(SQLDATEFORMAT(False)) & "',a.maturitydate)" _
                    & " as leftPeriodDay " _
                    & " from depositmaster a, accounttype b, balances c, accounts d " _
                    & " Where b.glaccountnumber = c.acno and a.acno = d.acno and d.currencycode = b.currencycode " _
                    & " and a.scheme = b.code " _
                    & varAcClause _
                    & " and IsNull(d.status,0) <>9 and d.authorised =0 " _
                    & " and c.trndate ='" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' and c.branchcode =9999 " _
                    & " and a.overduedate is null and a.maturitydate is not null" _
                    & " group by a.maturitydate " _
                    & " Union All " _
                    & " select isnull(sum(a.maturityamount),0) as depamt ,a.overduedate as depdate, datediff(dd,'" & CDate(varRepDate).ToString(SQLDATEFORMAT(False)) & "',a.overduedate) as leftPeriodDay " _
                    & " from depositmaster a, accounttype b, balances c, accounts d " _
                    & " Where b.glaccountnumber = c.acno and a.acno = d.acno and d.currencycode = b.currencycode " _
                    & " and a.scheme = b.code " _
                    & varAcClause _
                    & " and IsNull(d.status,0) <>9 and d.authorised =0 " _
                    & " and c.TRNdate ='" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' and c.branchcode =9999 " _
                    & " and a.overduedate is not null" _
                    & " group by a.overduedate "
                ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    varSQL = " select isnull(sum(" & varmatamount & "),0) as depamt" _
                    & " ,a.maturitydate as depdate, " _
                    & " datediff(dd,'" & CDate(varRepDate).ToString(SQLDATEFORMAT(False)) & "',a.maturitydate)" _
                    & " as leftPeriodDay " _
                    & " from depositmaster a, accounttype b, balances c, accounts d " _
                    & " Where b.glaccountnumber = c.acno and a.acno = d.acno and b.currencycode = d.currencycode " _
                    & " and a.scheme = b.code " _
                    & varAcClause _
                    & " and IsNull(d.status,0) <>9 and d.authorised =0 " _
                    & " and c.trndate ='" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' and c.branchcode =9999 " _
                    & " and a.overduedate is null and a.maturitydate is not null" _
                    & " group by a.maturitydate " _
                    & " Union All " _
                    & " select isnull(sum(a.maturityamount),0) as depamt ,a.overduedate as depdate, datediff(dd,'" & CDate(varRepDate).ToString(SQLDATEFORMAT(False)) & "',a.overduedate) as leftPeriodDay " _
                    & " from depositmaster a, accounttype b, balances c, accounts d " _
                    & " Where b.glaccountnumber = c.acno and a.acno = d.acno " _
                    & " and b.currencycode = d.currencycode " _
                    & " and a.scheme = b.code " _
                    & varAcClause _
                    & " and IsNull(d.status,0) <>9 and d.authorised =0 " _
                    & " and c.TRNdate ='" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' and c.branchcode =9999 " _
                    & " and a.overduedate is not null" _
                    & " group by a.overduedate "

                End If
                ' The order by applies to the whole union, so matured and overdue groups are
                ' interleaved by date.
                varSQL = varSQL & " order by depdate "
                varSQL = ReplaceIsNull(varSQL)

                ' A fresh table each pass keeps this mapping row's query results apart from the
                ' previous one's.
                Rs_AlmRep = New DataTable
                Rs_AlmRep = OpenDataTable(varSQL, Rs_AlmRep, TableName, True)

                ' When the query returns nothing every total stays zero, and a row of zeros is
                ' still written below.
                If Rs_AlmRep.Rows.Count > 0 Then
                  For Each Y In Rs_AlmRep.Rows
                    ' Dates on or before varRepDate, whether matured or overdue, all fall into the
                    ' first bucket whatever their day count.
                    If CDate(Y("depdate")) > CDate(varRepDate) Then
                        ' Boundaries are exclusive upper limits: 15 days goes to the first bucket,
                        ' 16 to b16_30, 364 to b181_365, 365 to b1_2 and 1825 or more to b5above.
                        ' An amount of -2,500,000 due in 45 days adds 25 to varidG.
                        Select Case Y("leftperiodday")
                            Case Is < 16
                                ' Each amount is taken without its sign and divided by 100000; a
                                ' zero sum adds nothing.
                                varidD = varidD + IIf(Y("depamt") = 0, 0, Math.Abs(Y("depamt")) / 100000)
                            Case Is < 31
                                varidL = varidL + IIf(Y("depamt") = 0, 0, Math.Abs(Y("depamt")) / 100000)
                            Case Is < 61
                                varidG = varidG + IIf(Y("depamt") = 0, 0, Math.Abs(Y("depamt")) / 100000)
                            Case Is < 91
                                varidK = varidK + IIf(Y("depamt") = 0, 0, Math.Abs(Y("depamt")) / 100000)
                            Case Is < 181
                                varidJ = varidJ + IIf(Y("depamt") = 0, 0, Math.Abs(Y("depamt")) / 100000)
                            Case Is < 365
                                varidA = varidA + IIf(Y("depamt") = 0, 0, Math.Abs(Y("depamt")) / 100000)
                            Case Is < 730
                                varidB = varidB + IIf(Y("depamt") = 0, 0, Math.Abs(Y("depamt")) / 100000)
                            Case Is < 1095
                                varidE = varidE + IIf(Y("depamt") = 0, 0, Math.Abs(Y("depamt")) / 100000)
                            Case Is < 1460
                                varidF = varidF + IIf(Y("depamt") = 0, 0, Math.Abs(Y("depamt")) / 100000)
                            Case Is < 1825
                                varidH = varidH + IIf(Y("depamt") = 0, 0, Math.Abs(Y("depamt")) / 100000)
                            Case Is >= 1825
                                varidI = varidI + IIf(Y("depamt") = 0, 0, Math.Abs(Y("depamt")) / 100000)
                        End Select
                    Else
                        ' Past-dated amounts use the same absolute value divided by 100000.
                        varidD = varidD + IIf(Y("depamt") = 0, 0, Math.Abs(Y("depamt")) / 100000)
                    End If
                  Next
                End If
                ' Each positive bucket total is weighted by its percentage from this mapping
                ' row. A total of 25 with b1_15 = 40 becomes 10. Totals of zero or below are left
                ' as they are. The first bucket takes its percentage from b1_15 but is written to
                ' b0_15.
                If varidD > 0 Then varidD = (varidD * X("b1_15")) / 100
                If varidL > 0 Then varidL = (varidL * X("b16_30")) / 100
                If varidG > 0 Then varidG = (varidG * X("b31_60")) / 100
                If varidK > 0 Then varidK = (varidK * X("b61_90")) / 100
                If varidJ > 0 Then varidJ = (varidJ * X("b91_180")) / 100
                If varidA > 0 Then varidA = (varidA * X("b181_365")) / 100
                If varidB > 0 Then varidB = (varidB * X("b1_2")) / 100
                If varidE > 0 Then varidE = (varidE * X("b2_3")) / 100
                If varidF > 0 Then varidF = (varidF * X("b3_4")) / 100
                If varidH > 0 Then varidH = (varidH * X("b4_5")) / 100
                If varidI > 0 Then varidI = (varidI * X("b5above")) / 100

                ' Loads the almreport rows for this report number so that NewRow gives a row with
                ' that table's columns; the load is repeated for every mapping row.
                varSQL = dbHelper.GetSelectQuery("almreport") & " WHERE ALMREPNO =" & ALMRepNo
                Rs_ALM = OpenDataTable(varSQL, "almreport", True)
                R = Rs_ALM.NewRow
                ' The row takes its ALMNo and Description from this mapping row, the same row
                ' that gave the percentages.
                R("ALMNo") = CInt(X("ALMNo"))
                ' The report number is stored as the numeric value Val gives for it.
                R("ALMRepNo") = Val(ALMRepNo)
                R("Description") = X("Description")
                ' Totals written here are the weighted values from above, in units of 100000.
                R("b0_15") = varidD
                R("b16_30") = varidL
                R("b31_60") = varidG
                R("b61_90") = varidK
                R("b91_180") = varidJ
                R("b181_365") = varidA
                R("b1_2") = varidB
                R("b2_3") = varidE
                R("b3_4") = varidF
                R("b4_5") = varidH
                R("b5above") = varidI

                ' The new row is added and passed to UpdateDataTable inside the loop, so each
                ' mapping row's output is saved before the next mapping row is queried.
                Rs_ALM.Rows.Add(R)
                varUpdated = UpdateDataTable(Rs_ALM, True)
            Next
            ' Reached only after every mapping row has produced and saved its row.
            getDepositRec = True
        Catch ex As Exception
            ' Any exception is rethrown wrapped by LANVOVEXError, so a failure never returns
            ' False.
            Throw LANVOVEXError(ex, "ProcAcNoString", gModuleName, True)
        Finally
            ' The table references are released whether the function ends normally or by an
            ' exception.
            Rs_ALM = Nothing
            Rs_Rep = Nothing
            Rs_AlmRep = Nothing
        End Try
    End Function


End Class
