' Spreads outstanding bill amounts over maturity buckets for one ALM report and saves one weighted
' row per mapping entry. getBillsRec reads the mapping rows for the report. For each row it
' queries occ and obc bills that are not yet received or realised and are marked purchased, joined
' to the balances snapshot taken at the ALM report date and filtered by that row's account. Each
' bill's amount is added to a bucket chosen by the days from the reporting date to its due date.
' Each nonempty bucket is then weighted by the mapping row's percentage for that band, and the row
' is appended to almreport and saved before the next mapping row.
Imports Solroza.Banking.CBS.Enums
Imports System.Web
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Functions
Imports System.Math

Partial Public Class dALM
    Inherits DataCommon

    ''' <summary>
    ''' varALMRepDate picks the balances snapshot (trndate) that bills are joined to, while
    ''' varRepDate is the base date for counting days to maturity. Returns True when every mapping
    ''' row was saved or there were none, and False when a save fails.
    ''' </summary>
    Private Function getBillsRec(ByVal varALMRepDate As Object, ByVal varRepDate As Object, ByVal ALMRepNo As Integer) As Boolean
        ' lTransDS holds the mapping rows that drive the outer loop, and lDT is rebuilt for each
        ' mapping row with the matching bills.
        Dim lTransDS As New DataTable
        Dim lDT As New DataTable
        Dim lRepDT As DataTable
        ' Bucket totals, reset for each mapping row so no amount carries over from one mapping
        ' entry to the next.
        Dim varLessThan14 As Decimal
        Dim varLessThan30 As Decimal
        Dim varLessThan60 As Decimal
        Dim varLessThan90 As Decimal
        Dim varLessThan180 As Decimal
        Dim varLessThan365 As Decimal
        Dim varLessThan730 As Decimal
        Dim varLessThan1095 As Decimal
        Dim varLessThan1460 As Decimal
        Dim varLessThan1825 As Decimal
        Dim varAbove1825 As Decimal

        Try
            getBillsRec = False
            ' Only mapping rows with entryflag 3 and basetype 7 for this report are processed, in
            ' almno order, so report rows are added in that order.
            Dim strSQL As String = dbHelper.GetSelectQuery("almmastermaping") & " where entryflag =3 and basetype in(7) AND ALMREPNO =" & ALMRepNo & " order by almno "
            lTransDS = OpenDataTable(strSQL, lTransDS, TableName, True)
            ' With no mapping rows there is nothing to write, so this counts as success and the
            ' function returns True through CleanUp.
            If lTransDS.Rows.Count <= 0 Then
                getBillsRec = True
                GoTo CleanUp
            End If
            For Each lDR As DataRow In lTransDS.Rows
                varLessThan14 = 0
                varLessThan30 = 0
                varLessThan60 = 0
                varLessThan90 = 0
                varLessThan180 = 0
                varLessThan365 = 0
                varLessThan730 = 0
                varLessThan1095 = 0
                varLessThan1460 = 0
                varLessThan1825 = 0
                varAbove1825 = 0
                ' The account filter from the mapping row is appended to the where clause of both
                ' union branches, so each mapping entry sees only its own bills.
                Dim acnostr As String = AcNoLoanStr(lDR.Item("AcNo"))
                ' The two dialects build the same result set. Oracle picks the purchased or
                ' discounted amount with decode, SQL Server with a case expression. occ bills get
                ' their due date as purchasedate plus days, and obc bills use their stored
                ' duedate.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    strSQL = " select b.callingcode as charcode,a.type,a.occno as o_number,a.year, a.occamount as amount, a.purchaseamount as purdiscamt, " & _
                    " a.purchasedate+a.days as duedate,a.rate as interestrate " & _
                    " from balances c,billscontrol b, occ a  Where b.purchaseglac = c.acno" & _
                    " and a.type=b.code and a.received =0 and a.realised = 0 and a.ispurchased <> 0 " & _
                    " and c.trndate = '" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' " & acnostr & _
                    " Union All  select b.callingcode as charcode,a.type,a.obcno as o_number,a.year, a.billamount as amount, " & _
                    " decode(a.ispurchased ,1 ,a.purchaseamount, " & _
                    " decode(a.isdiscounted ,1 ,a.discountamount ,0)) as purdiscamt , a.duedate as duedate, a.interestrate as interestrate " & _
                    " from obc a,billscontrol b,balances c " & _
                    " Where b.purchaseglac = c.acno  and a.type=b.code and a.isreceived =0 and a.isrealised = 0 and a.ispurchased <> 0 and a.isdiscounted <> 0 " & _
                    " and c.trndate = '" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' " & acnostr & " order by duedate "
                ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    strSQL = " select b.callingcode as charcode,a.type,a.occno as o_number,a.year, a.occamount as amount, a.purchaseamount as purdiscamt, " & _
                    " a.purchasedate+a.days as duedate,a.rate as interestrate " & _
                    " from balances c,billscontrol b, occ a  Where b.purchaseglac = c.acno " & _
                    " and a.type=b.code and a.received =0 and a.realised = 0 and a.ispurchased <> 0 " & _
                    " and c.trndate = '" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' " & acnostr & _
                    " Union All  select b.callingcode as charcode,a.type,a.obcno as o_number,a.year, a.billamount as amount, " & _
                    " purdiscamt = case when a.ispurchased = 1 then a.purchaseamount " & _
                    " when a.isdiscounted = 1 then a.discountamount else 0 end, a.duedate as duedate, a.interestrate as interestrate " & _
                    " from obc a,billscontrol b,balances c " & _
                    " Where b.purchaseglac = c.acno  and a.type=b.code and a.isreceived =0 and a.isrealised = 0 and a.ispurchased <> 0 and a.isdiscounted <> 0 " & _
                    " and c.trndate = '" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' " & acnostr & " order by duedate "
                ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    strSQL = " select b.callingcode as charcode,a.type,a.occno as o_number,a.year, a.occamount as amount, a.purchaseamount as purdiscamt, " & _
                    " a.purchasedate+a.days as duedate,a.rate as interestrate " & _
                    " from balances c,billscontrol b, occ a  Where b.purchaseglac = c.acno " & _
                    " and a.type=b.code and a.received =0 and a.realised = 0 and a.ispurchased <> 0 " & _
                    " and c.trndate = '" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' " & acnostr & _
                    " Union All  select b.callingcode as charcode,a.type,a.obcno as o_number,a.year, a.billamount as amount, " & _
                    " purdiscamt = case when a.ispurchased = 1 then a.purchaseamount " & _
                    " when a.isdiscounted = 1 then a.discountamount else 0 end, a.duedate as duedate, a.interestrate as interestrate " & _
                    " from obc a,billscontrol b,balances c " & _
                    " Where b.purchaseglac = c.acno  and a.type=b.code and a.isreceived =0 and a.isrealised = 0 and a.ispurchased <> 0 and a.isdiscounted <> 0 " & _
                    " and c.trndate = '" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' " & acnostr & " order by duedate "
                End If
                lDT = New DataTable
                ' Only the Amount and DueDate columns of these rows are read below.
                lDT = OpenDataTable(strSQL, lDT, TableName, True)
                If lDT.Rows.Count > 0 Then
                    For Each lDRdue As DataRow In lDT.Rows
                        With lDT
                            ' Bills due after the reporting date are placed by days remaining.
                            ' Bills due on or before it fall to the else branch.
                            If lDRdue.Item("DueDate") > CDate(varRepDate) Then
                                ' The day count is at least 1 here because DueDate is strictly
                                ' later than varRepDate.
                                Dim RowCnt As Integer = DateDiff(DateInterval.Day, CDate(varRepDate), CDate(lDRdue.Item("DueDate")))
                                ' Cases are tested in order, so each upper bound is exclusive. For
                                ' example, 15 days goes to the first bucket, 16 goes to the
                                ' second, 45 goes to the 31 to 60 bucket, and 1825 or more goes to
                                ' the last one.
                                Select Case RowCnt
                                    Case Is < 16
                                        ' Amounts are taken as absolute values and divided by
                                        ' 100000. An amount of 2500000 adds 25, and -500000 adds
                                        ' 5.
                                        varLessThan14 = varLessThan14 + IIf(lDRdue.Item("Amount") = 0, 0, Abs(lDRdue.Item("Amount")) / 100000)
                                    Case Is < 31
                                        varLessThan30 = varLessThan30 + IIf(lDRdue.Item("Amount") = 0, 0, Abs(lDRdue.Item("Amount")) / 100000)
                                    Case Is < 61
                                        varLessThan60 = varLessThan60 + IIf(lDRdue.Item("Amount") = 0, 0, Abs(lDRdue.Item("Amount")) / 100000)
                                    Case Is < 91
                                        varLessThan90 = varLessThan90 + IIf(lDRdue.Item("Amount") = 0, 0, Abs(lDRdue.Item("Amount")) / 100000)
                                    Case Is < 181
                                        varLessThan180 = varLessThan180 + IIf(lDRdue.Item("Amount") = 0, 0, Abs(lDRdue.Item("Amount")) / 100000)
                                    Case Is < 365
                                        varLessThan365 = varLessThan365 + IIf(lDRdue.Item("Amount") = 0, 0, Abs(lDRdue.Item("Amount")) / 100000)
                                    Case Is < 730
                                        varLessThan730 = varLessThan730 + IIf(lDRdue.Item("Amount") = 0, 0, Abs(lDRdue.Item("Amount")) / 100000)
                                    Case Is < 1095
                                        varLessThan1095 = varLessThan1095 + IIf(lDRdue.Item("Amount") = 0, 0, Abs(lDRdue.Item("Amount")) / 100000)
                                    Case Is < 1460
                                        varLessThan1460 = varLessThan1460 + IIf(lDRdue.Item("Amount") = 0, 0, Abs(lDRdue.Item("Amount")) / 100000)
                                    Case Is < 1825
                                        varLessThan1825 = varLessThan1825 + IIf(lDRdue.Item("Amount") = 0, 0, Abs(lDRdue.Item("Amount")) / 100000)
                                    Case Is >= 1825
                                        varAbove1825 = varAbove1825 + IIf(lDRdue.Item("Amount") = 0, 0, Abs(lDRdue.Item("Amount")) / 100000)
                                End Select
                            Else
                                ' Overdue bills and bills due on the reporting date are counted in
                                ' the shortest bucket.
                                varLessThan14 = varLessThan14 + IIf(lDRdue.Item("Amount") = 0, 0, Abs(lDRdue.Item("Amount")) / 100000)
                            End If
                        End With
                    Next
                End If

                ' Each positive bucket is scaled by the mapping row's percentage for that band. A
                ' bucket of 25 with b1_15 equal to 40 becomes 25 * 40 / 100 = 10. Zero buckets are
                ' left at zero without reading the percentage column.
                If varLessThan14 > 0 Then
                    varLessThan14 = (varLessThan14 * lDR.Item("b1_15")) / 100
                End If
                If varLessThan30 > 0 Then
                    varLessThan30 = (varLessThan30 * lDR.Item("b16_30")) / 100
                End If
                If varLessThan60 > 0 Then
                    varLessThan60 = (varLessThan60 * lDR.Item("b31_60")) / 100
                End If
                If varLessThan90 > 0 Then
                    varLessThan90 = (varLessThan90 * lDR.Item("b61_90")) / 100
                End If
                If varLessThan180 > 0 Then
                    varLessThan180 = (varLessThan180 * lDR.Item("b91_180")) / 100
                End If
                If varLessThan365 > 0 Then
                    varLessThan365 = (varLessThan365 * lDR.Item("b181_365")) / 100
                End If

                ' Buckets from here on cover whole years, so the mapping columns are named by year
                ' ranges rather than days.
                If varLessThan730 > 0 Then
                    varLessThan730 = (varLessThan730 * lDR.Item("b1_2")) / 100
                End If
                If varLessThan1095 > 0 Then
                    varLessThan1095 = (varLessThan1095 * lDR.Item("b2_3")) / 100
                End If

                If varLessThan1460 > 0 Then
                    varLessThan1460 = (varLessThan1460 * lDR.Item("b3_4")) / 100
                End If
                If varLessThan1825 > 0 Then
                    varLessThan1825 = (varLessThan1825 * lDR.Item("b4_5")) / 100
                End If
                If varAbove1825 > 0 Then
                    varAbove1825 = (varAbove1825 * lDR.Item("b5above")) / 100
                End If

                ' The report table is reloaded for this ALMRepNo on every mapping row, so each new
                ' row is added to a fresh table and saved on its own.
                strSQL = dbHelper.GetSelectQuery("almreport") & _
                    " where almrepno =" & ALMRepNo
                lRepDT = OpenDataTable(strSQL, "almreport", True)

                ' The first bucket is weighted by the mapping column b1_15 but written to the
                ' report column b0_15. The other column names match between the two tables.
                Dim newRow As DataRow = lRepDT.NewRow
                newRow.Item("ALMNo") = CInt(lDR.Item("ALMNo"))
                ' Val of the string form gives the same report number back as a numeric value.
                newRow.Item("ALMRepNo") = Val(CStr(ALMRepNo))
                newRow.Item("Description") = lDR.Item("Description")
                newRow.Item("b0_15") = varLessThan14
                newRow.Item("b16_30") = varLessThan30
                newRow.Item("b31_60") = varLessThan60
                newRow.Item("b61_90") = varLessThan90
                newRow.Item("b91_180") = varLessThan180
                newRow.Item("b181_365") = varLessThan365
                newRow.Item("b1_2") = varLessThan730
                newRow.Item("b2_3") = varLessThan1095
                newRow.Item("b3_4") = varLessThan1460
                newRow.Item("b4_5") = varLessThan1825
                newRow.Item("b5above") = varAbove1825
                lRepDT.Rows.Add(newRow)
                ' If a save fails, the function leaves with getBillsRec still False. Rows already
                ' saved for earlier mapping entries stay in almreport.
                If Not UpdateDataTable(lRepDT, True) Then
                    GoTo CleanUp
                End If
            Next

            ' Exit Function skips the CleanUp block on the success path, so the locals are simply
            ' left to go out of scope.
            getBillsRec = True
            Exit Function
' CleanUp is reached for the empty mapping case (returning True) and for a failed save (returning
' False). It only drops the table references.
CleanUp:
            lDT = Nothing
            lTransDS = Nothing
            lRepDT = Nothing
        Catch ex As Exception
            ' Any exception is wrapped by basGen.LANVOVEXError with this method's name and the
            ' module name, then thrown to the caller rather than returning False.
            Throw basGen.LANVOVEXError(ex, "getBillsRec", gModuleName, True)
        End Try
    End Function

End Class
