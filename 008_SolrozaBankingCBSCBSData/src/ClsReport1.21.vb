' Builds figures and Crystal reports for bank accounts from the database. CountDrCrDays reads an
' account's opening details and its authorised transactions for a period, then walks them in date
' order to count how many days the balance sat on each side. When the period has no transactions,
' dhDaysInMonth supplies a whole-month count instead. GetBillsLiability loads a report template
' and builds one of three SQL queries over purchased cheques and bills that were still outstanding
' on a given date. It then binds the rows to the report and fills its header and footer texts.
' Both methods query through OpenDataTable, log their SQL through AddToLog and rethrow failures
' wrapped by LANVOVEXError.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports iCBSEnums.GLOBALS
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient

Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Returns True and puts the day count in intDrCrDays. Any failure is rethrown rather than
    ''' returned as False, including an account with no row in accounts, which makes Rows(0) fail.
    ''' The result is the Cr counter when status is the debit-conditions status, and the Dr counter
    ''' otherwise.
    ''' </summary>
    Private Function CountDrCrDays(ByVal acno As Double, ByVal FrDate As Object, ByVal vToDate As Object, ByVal status As Short, ByRef intDrCrDays As Short, ByVal mWorkingDate As Object) As Boolean
        Dim gblnDr As Boolean
        Dim gblnCr As Boolean
        Dim gblnfinished As Boolean
        Dim intCurtransCr As Short
        Dim intCurtransDr As Short
        Dim cdFromDate As Date
        Dim dblPrvLimit As Double
        Dim tmpFirstLimit As Object
        Dim IntCurCount As Short
        Dim DtTotCount As Short
        Dim rstemp1 As New DataTable
        Dim dtAcDetails As New DataTable
        Dim drTrans As DataRow
        Dim i As Integer
        Dim sql As String = ""
        Dim s As String = ""
        Try
            gblnfinished = False
            ' The account's opening date bounds the start of the count, and its opening balance is
            ' the one used when the period has no transactions.
            s = "select openingdate, openingbalance from accounts where acno=" & acno & ""
            dtAcDetails = OpenDataTable(s, "", True)
            ' Postings of the working date are read from dailytransactions, so that table is
            ' queried only when the period ends on the working date; if the period also starts
            ' then, it is the only table read.
            If CDate(vToDate) = CDate(mWorkingDate) Then
                sql = "select a.OpeningBalance ,m.TrnDate from  dailytransactions m ,accounts a " & _
                     " where m.acno = a.acno and m.acno = " & acno & " and m.trndate between '" & GetDateStringForSQL(CDate(FrDate), False) & "' and '" & GetDateStringForSQL(CDate(vToDate), False) & "'" & _
                     " and " & GetIsNullForSQL() & "(m.status,0)=0 and m.authorised=1 "
                ' A period that also starts on the working date ends here with its order by; one
                ' that starts on another day gets the union all with the monthly query below.
                If CDate(FrDate) = CDate(mWorkingDate) Then
                    sql = sql & " order by m.trndate "
                Else
                    sql = sql & " union all "
                End If
            End If

            ' When the period starts on a day other than the working date, the monthly
            ' transactions query is appended to sql.
            If CDate(FrDate) <> CDate(mWorkingDate) Then
                ' The order by here closes the whole union, so rows from both tables reach the
                ' loop in date order, which the gap counting below depends on.
                sql = sql & "select OpeningBalance, TrnDate from monthlytransactions where acno = " & acno & " and trndate between '" & GetDateStringForSQL(CDate(FrDate), False) & "' and '" & GetDateStringForSQL(CDate(vToDate), False) & "'" & _
                                                        " and " & GetIsNullForSQL() & "(status,0)=0 and authorised=1 order by trndate "
            End If
            ' The statement is logged before it runs, so a failing query can be found in the log.
            AddToLog("CountDrCrDays", sql)
            rstemp1 = OpenDataTable(sql, "", True)

            ' Counting starts at the later of the opening date and FrDate, so days before the
            ' account existed are not counted.
            If dtAcDetails.Rows(0)("OpeningDate") > FrDate Then
                cdFromDate = dtAcDetails.Rows(0)("OpeningDate")
            Else
                cdFromDate = FrDate
            End If
            If rstemp1.Rows.Count > 0 Then
                ' The first row's opening balance sets the starting side: below zero starts the Cr
                ' counter at 1, and zero or above starts the Dr counter at 1.
                If rstemp1.Rows(0)("OpeningBalance") < 0 Then
                    intCurtransDr = 0
                    intCurtransCr = 1
                    gblnCr = True
                Else
                    intCurtransCr = 0
                    intCurtransDr = 1
                    gblnDr = True
                End If
                For Each drTrans In rstemp1.Rows
                    ' Rows dated the same as the last counted date are skipped. Several postings
                    ' on one day therefore count once, and only the first row of that day decides
                    ' the side.
                    If cdFromDate <> drTrans("TrnDate") Then
                        If drTrans("OpeningBalance") < 0 Then
                            If gblnCr Then
                                ' The side did not change, so the whole gap is added. From day 1
                                ' to day 5 adds 4. The counters are Short, so a total over 32767
                                ' raises an overflow, which is rethrown through LANVOVEXError.
                                IntCurCount = DateDiff(DateInterval.Day, cdFromDate, drTrans("TrnDate"))
                                intCurtransCr = intCurtransCr + IntCurCount
                            Else
                                ' On a switch of side the gap is split: the days before the new
                                ' date stay on the old side, and the new date goes to the new
                                ' side. From day 1 on Dr to a negative balance on day 5 adds 3 to
                                ' Dr and 1 to Cr.
                                intCurtransDr = intCurtransDr + DateDiff(DateInterval.Day, cdFromDate, drTrans("TrnDate")) - 1
                                intCurtransCr = intCurtransCr + 1
                            End If
                            gblnCr = True
                            gblnDr = False
                        Else
                            If gblnDr Then
                                ' Zero or positive balances count toward Dr, mirroring the
                                ' negative-balance branch above, including the gap-minus-one split
                                ' on a switch.
                                IntCurCount = DateDiff(DateInterval.Day, cdFromDate, drTrans("TrnDate"))
                                intCurtransDr = intCurtransDr + IntCurCount
                            Else
                                intCurtransCr = intCurtransCr + DateDiff(DateInterval.Day, cdFromDate, drTrans("TrnDate")) - 1
                                intCurtransDr = intCurtransDr + 1
                            End If
                            gblnCr = False
                            gblnDr = True
                        End If
                        ' The date just counted becomes the start of the next gap, so each day
                        ' between postings is counted once.
                        cdFromDate = drTrans("TrnDate")
                    End If
                Next
                dblPrvLimit = IIf(IsDBNull(rstemp1.Rows(0)("OpeningBalance")), 0, rstemp1.Rows(0)("OpeningBalance"))
                '-----------------OPENING BALANCE-------

                If gblnCr Then
                    ' The days after the last counted date up to vToDate are added to the side
                    ' reached last, on top of the per-transaction counts.
                    intCurtransCr = intCurtransCr + DateDiff(DateInterval.Day, cdFromDate, vToDate)
                Else
                    intCurtransDr = intCurtransDr + DateDiff(DateInterval.Day, cdFromDate, vToDate)
                End If
                If status = ACStatus.gconAcStaDebitConditions Then
                    intDrCrDays = intCurtransCr
                Else
                    intDrCrDays = intCurtransDr
                End If
            Else
                ' With no transactions in the period, the account's opening balance decides the
                ' whole answer: either the full length of FrDate's month or zero. A zero balance
                ' gives zero under either status.
                dblPrvLimit = IIf(IsDBNull(dtAcDetails.Rows(0)("OpeningBalance")), 0, dtAcDetails.Rows(0)("OpeningBalance"))
                If status = ACStatus.gconAcStaDebitConditions Then
                    If dblPrvLimit < 0 Then
                        ' Example: a negative opening balance under debit conditions with FrDate
                        ' in April returns 30.
                        intDrCrDays = dhDaysInMonth(FrDate)
                    Else
                        intDrCrDays = 0
                    End If
                Else
                    If dblPrvLimit > 0 Then
                        intDrCrDays = dhDaysInMonth(FrDate)
                    Else
                        intDrCrDays = 0
                    End If
                End If
            End If
            CountDrCrDays = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CountDrCrDays", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Counts the days in dtmDate's month as the gap between the OLE Automation dates of the first
    ''' of the next month and the first of this month. DateSerial rolls month 13 into January of the
    ''' following year, so December gives 31. An unset date is taken as today, and because the
    ''' parameter is ByRef that assignment also reaches a variable the caller passed.
    ''' </summary>
    Private Function dhDaysInMonth(Optional ByRef dtmDate As Date = Nothing) As Short
        Try
            If dtmDate = Nothing Then dtmDate = Today
            dhDaysInMonth = DateSerial(Year(dtmDate), Month(dtmDate) + 1, 1).ToOADate - DateSerial(Year(dtmDate), Month(dtmDate), 1).ToOADate
        Catch ex As Exception
            Throw LANVOVEXError(ex, "dhDaysInMonth", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the filled report and sets blndata True, or returns Nothing with blndata False when
    ''' the template cannot be loaded or the query finds no rows. mBills chooses the query. The
    ''' range parameters are inclusive bounds on account number, instrument type and instrument
    ''' number. mAsOnDate decides which items count as outstanding, while mWorkingDate only appears
    ''' in the title.
    ''' </summary>
    Public Function GetBillsLiability(ByRef blndata As Boolean, ByVal mBills As Short, _
                                ByVal mStartOCCType As Short, ByVal mEndOCCType As Short, _
                                ByVal mStartOCCNumber As Double, ByVal mEndOCCNumber As Double,
                                ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, _
                                ByVal mAsOnDate As Date, ByVal mWorkingDate As Date, _
                                ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim stSql As String = ""
        Dim rep As New clsCallReport
        Dim objdetails As DataTable = New DataTable
        Dim sqltxn As New clsSqlServer
        Try
            ' Template 101 is loaded first so the titles set inside the Select Case have a report
            ' definition to write into.
            If rep.GetReport(101, EnumClass.RptFileTypeEnum.DataReport, True) = False Then
                blndata = False
                GetBillsLiability = Nothing
                Exit Function
            End If

            Select Case mBills
                ' Selects cheques from occ that are authorised, purchased with a positive purchase
                ' amount, and dated on or before mAsOnDate. They must still be open on that date:
                ' received after it, realised after it, or never received.
                Case 12305
                    ' Each of the five subqueries sums sanctionLimit in BillsLimit for one
                    ' LimitType of the same account; an account with no limit of that type gets
                    ' null. Columns that occ lacks are filled with constants so the row shape
                    ' matches the obc query and the report fields.
                    stSql = "select c.callingcode, o.occno as onumber, t.alphacode, m.name, o.acno, o.occdate, o.occamount, " & _
                            " o.purchaseamount, o.purchasedate,o.realiseamount, o.realisedate, o.returndate, o.recdate, " & _
                            " o.returned as isreturned, o.received as isreceived, o.realised as isrealised , o.recchqddind, o.sendamount, " & _
                            " o.ispurchased, 0 isdiscounted, 0 discountamount, null discountdate, 0 billamount,0 tmpocc, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 0 and x.acno=o.acno) as comblimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 2 and x.acno=o.acno) as cplimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 3 and x.acno=o.acno) as lcplimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 5 and x.acno=o.acno) as bplimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 6 and x.acno=o.acno) as bdlimit " & _
                            " from occ o, billscontrol c, accounttype t, accounts m " & _
                            " Where o.Type = c.Code And o.entryauthorised = 1 And o.ispurchased = 1 " & _
                            " and m.acno = o.acno and t.code = m.actype And t.CurrencyCode = m.CurrencyCode" & _
                            " and o.occdate <= '" & GetDateStringForSQL(mAsOnDate, False) & "' " & _
                            " and (o.recdate > '" & GetDateStringForSQL(mAsOnDate, False) & "' or o.realisedate > '" & GetDateStringForSQL(mAsOnDate, False) & "' or o.recdate is null ) " & _
                            " and o.acno between " & mStartAcNo & " and " & mEndAcNo & _
                            " and o.type between " & mStartOCCType & " and " & mEndOCCType & _
                            " and o.occno between " & mStartOCCNumber & " and " & mEndOCCNumber & _
                            " and o.purchaseamount is not null and o.purchaseamount >0 "
                    ' A branch other than the head office sees only its own items; the head office
                    ' sees all branches.
                    If mBranchCode <> HOBRANCHCODE Then
                        stSql = stSql & " and o.branchcode =" & mBranchCode
                    End If
                    stSql = stSql & " order by o.acno,o.year,o.type,o.occno "
                    Try
                        ' Title failures are swallowed, so a template lacking this text object
                        ' still produces data.
                        CType(rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text10"), TextObject).Text = "Cheque Purchased Liability report as on " & mWorkingDate.ToString("dd/MM/yyyy")
                    Catch ex As Exception
                    End Try
                Case 12306
                    ' Selects bills from obc with the same filters. The obc columns are aliased to
                    ' the occ names (obcdate as occdate, billamount as occamount, recamount as
                    ' sendamount), so one report layout reads both.
                    stSql = "select c.callingcode, o.obcno as onumber, t.alphacode, m.name, o.acno, o.obcdate as occdate, " & _
                            " o.billamount as occamount, " & _
                            " o.purchaseamount, o.purchasedate,o.realiseamount, o.realisedate, " & _
                            " o.returndate, o.recdate, " & _
                            " o.isreturned, o.isreceived, o.isrealised, o.chqddindicator as recchqddind, " & _
                            " o.recamount as sendamount, o.ispurchased, o.isdiscounted, 0 discountamount, " & _
                            " o.discountdate, 0 billamount,0 tmpocc, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 0 and x.acno=o.acno) as comblimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 2 and x.acno=o.acno) as cplimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 3 and x.acno=o.acno) as lcplimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 5 and x.acno=o.acno) as bplimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 6 and x.acno=o.acno) as bdlimit " & _
                            " from obc o, billscontrol c, accounttype t, accounts m " & _
                            " where o.type = c.code and o.entryauthorised = 1 and o.ispurchased = 1 " & _
                            " and m.acno = o.acno and t.code = m.actype And t.CurrencyCode = m.CurrencyCode" & _
                            " and o.obcdate <= '" & GetDateStringForSQL(mAsOnDate, False) & "' " & _
                            " and (o.recdate > '" & GetDateStringForSQL(mAsOnDate, False) & "' or o.realisedate > '" & GetDateStringForSQL(mAsOnDate, False) & "' or o.recdate is null ) " & _
                            " and o.acno between " & mStartAcNo & " and " & mEndAcNo & _
                            " and o.type between " & mStartOCCType & " and " & mEndOCCType & _
                            " and o.obcno between " & mStartOCCNumber & " and " & mEndOCCNumber & _
                            " and o.purchaseamount is not null and o.purchaseamount >0 "
                    If mBranchCode <> HOBRANCHCODE Then
                        stSql = stSql & " and o.branchcode =" & mBranchCode
                    End If
                    stSql = stSql & " order by o.acno,o.year,o.type,o.obcno"
                    Try
                        CType(rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text10"), TextObject).Text = "Bills Purchased Liability report as on " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text5"), TextObject).Text = "Purchase/Disc." & vbCrLf & "Amount"
                    Catch ex As Exception
                    End Try
                Case 12307
                    ' Selects the same cheque rows as code 12305, here as the first half of a
                    ' union with the bills query.
                    stSql = "select c.callingcode, o.occno as onumber, t.alphacode, m.name, o.acno, o.occdate, o.occamount, " & _
                            " o.purchaseamount, o.purchasedate,o.realiseamount, o.realisedate, o.returndate, o.recdate, " & _
                            " o.returned as isreturned, o.received as isreceived, o.realised as isrealised, o.recchqddind, o.sendamount, " & _
                            " o.ispurchased, 0 isdiscounted, 0 discountamount, " & _
                            " null discountdate, 0 billamount,0 tmpocc, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 0 and x.acno=o.acno) as comblimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 2 and x.acno=o.acno) as cplimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 3 and x.acno=o.acno) as lcplimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 5 and x.acno=o.acno) as bplimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 6 and x.acno=o.acno) as bdlimit " & _
                            " from occ o, billscontrol c, accounttype t, accounts m " & _
                            " Where o.Type = c.Code And o.entryauthorised = 1 And o.ispurchased = 1 " & _
                            " and m.acno = o.acno and t.code = m.actype And t.CurrencyCode = m.CurrencyCode" & _
                            " and o.occdate <= '" & GetDateStringForSQL(mAsOnDate, False) & "' " & _
                            " and (o.recdate > '" & GetDateStringForSQL(mAsOnDate, False) & "' or o.realisedate > '" & GetDateStringForSQL(mAsOnDate, False) & "' or o.recdate is null ) " & _
                            " and o.acno between " & mStartAcNo & " and " & mEndAcNo & _
                            " and o.type between " & mStartOCCType & " and " & mEndOCCType & _
                            " and o.occno between " & mStartOCCNumber & " and " & mEndOCCNumber & _
                            " and o.purchaseamount is not null and o.purchaseamount >0 "
                    If mBranchCode <> HOBRANCHCODE Then
                        stSql = stSql & " and o.branchcode =" & mBranchCode
                    End If
                    ' Both halves list the same columns in the same order, which union all
                    ' requires. This combined query adds no order by, so row order is left to the
                    ' database.
                    stSql = stSql & " union all "

                    stSql = stSql & " select c.callingcode, o.obcno as onumber, t.alphacode, m.name, o.acno, o.obcdate as occdate, " & _
                            " o.billamount as occamount, " & _
                            " o.purchaseamount, o.purchasedate,o.realiseamount, o.realisedate, " & _
                            " o.returndate, o.recdate, " & _
                            " o.isreturned, o.isreceived, o.isrealised, o.chqddindicator as recchqddind, " & _
                            " o.recamount as sendamount, o.ispurchased, o.isdiscounted, 0 discountamount, " & _
                            " o.discountdate, " & _
                            " 0 billamount,0 tmpocc, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 0 and x.acno=o.acno) as comblimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 2 and x.acno=o.acno) as cplimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 3 and x.acno=o.acno) as lcplimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 5 and x.acno=o.acno) as bplimit, " & _
                            " (select sum(sanctionLimit) from BillsLimit x where x.LimitType = 6 and x.acno=o.acno) as bdlimit " & _
                            " from obc o, billscontrol c, accounttype t, accounts m " & _
                            " where o.type = c.code and o.entryauthorised = 1 and o.ispurchased = 1 " & _
                            " and m.acno = o.acno and t.code = m.actype And t.CurrencyCode = m.CurrencyCode" & _
                            " and o.obcdate <= '" & GetDateStringForSQL(mAsOnDate, False) & "' " & _
                            " and (o.recdate > '" & GetDateStringForSQL(mAsOnDate, False) & "' or o.realisedate > '" & GetDateStringForSQL(mAsOnDate, False) & "' or o.recdate is null ) " & _
                            " and o.acno between " & mStartAcNo & " and " & mEndAcNo & _
                            " and o.type between " & mStartOCCType & " and " & mEndOCCType & _
                            " and o.obcno between " & mStartOCCNumber & " and " & mEndOCCNumber & _
                            " and o.purchaseamount is not null and o.purchaseamount >0 "
                    ' The branch filter is added again because each half of the union needs its
                    ' own where clause.
                    If mBranchCode <> HOBRANCHCODE Then
                        stSql = stSql & " and o.branchcode =" & mBranchCode
                    End If
                    Try
                        CType(rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text10"), TextObject).Text = "Cheques & Bills Liability report as on " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text5"), TextObject).Text = "Purchase/Disc." & vbCrLf & "Amount"
                    Catch ex As Exception
                    End Try
            End Select
            ' The log entry carries the mBills code, so the three query shapes can be told apart
            ' in the log.
            AddToLog("GetBillsLiability-" & mBills, stSql)
            objdetails = OpenDataTable(stSql, "", True)
            ' An empty result is reported through blndata and Nothing rather than as an empty
            ' report.
            If objdetails.Rows.Count <= 0 Then
                blndata = False
                GetBillsLiability = Nothing
                Exit Function
            End If
            With rep.m_Report

                ' The rows feed the report's first table, so the template's fields read the column
                ' names produced by the query.
                .Database.Tables(0).SetDataSource(objdetails)
                Try
                    ' Header, print-time and user/terminal texts are set in order inside one Try.
                    ' A missing object skips the texts after it, but the report is still returned.
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text13"), TextObject).Text = Me.gStrRepHeader
                    CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("Text11"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text12"), TextObject).Text = "User Id : " & Trim(userid) & "/" & Trim(terminalid)
                Catch ex As Exception
                End Try
            End With
            blndata = True
            GetBillsLiability = rep.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBillsLiability", g_modName, True)
        End Try
    End Function


End Class
