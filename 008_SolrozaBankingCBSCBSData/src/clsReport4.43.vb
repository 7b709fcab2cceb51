' Produces six monthly statement reports as Crystal Reports documents through one function that
' turns a statement number, a report date or month range, an amount divisor and a layout choice
' into SQL text for Oracle or SQL Server. The steps run in a fixed order: titles and divisor, then
' period dates, then loading the report file and building its query, then the fetch, and finally
' sections, header text and data binding on the loaded document. The period dates, the divisor and
' the lookup language are computed once and spliced into whichever query branch runs. The function
' reads DBType, gStrRepHeader and g_modName without setting them.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports ICBSUtilsFuncs.ICBSBasic
Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Builds the SQL for statement NRBRepNo 1 to 6, fetches it, then sets the titles, headings and
    ''' visible sections on the loaded report. On success it returns the report with blnData True.
    ''' With no rows it returns Nothing and sets blnData False. On an exception, blnData is left
    ''' unchanged.
    ''' </summary>
    Public Function GetNRBData(ByRef blnData As Boolean, ByVal mDate As Date, _
                               ByVal NRBRepNo As Short, ByVal RepType As Byte, ByVal CurrencyType As Short, _
                               ByVal mworkingdate As Date, _
                               ByVal mbranchcode As Short, _
                               ByVal userid As String, ByVal terminalid As Integer, _
                               Optional ByVal monthFirstDate As Date = Nothing, Optional ByVal monthLastDate As Date = Nothing, _
                               Optional ByVal StatMonthYear As String = "", Optional ByVal nepaliFont As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' cnt keeps its default of 0 unless CurrencyType is 1, 2 or 3. Whatever it holds becomes
        ' the divisor in the query text, so callers are expected to pass one of those three types.
        Dim cnt As Double
        ' strSQL is assigned only inside a branch whose report file loaded, and it is read only
        ' when ReportFound is True, so it is never executed unassigned.
        Dim strSQL As String
        ' LMonth and LYear end up as the month and year of the month before mDate. On the
        ' month-range path they are never set.
        Dim LMonth As Integer
        ' LDate closes the period. It is the last day of the month before mDate, or monthLastDate
        ' on the range path, and every historical "as of" test in the queries compares against it.
        Dim LDate As Date
        Dim LYear As Integer
        ' dtGen starts as an empty table rather than Nothing, so the row-count check further down
        ' works even when no query ran.
        Dim dtGen As New DataTable

        ' obj loads the report file chosen for each statement and keeps it in m_Report. Every
        ' section, text object and the data source are set on that one document, and that same
        ' document is what the function returns.
        Dim obj As New clsCallReport
        ' ReportFound turns True only when GetReport succeeds for the requested statement, and it
        ' alone decides whether strSQL is executed.
        Dim ReportFound As Boolean = False
        ' All title strings start empty, so every header object still receives a valid string when
        ' no branch fills its title.
        Dim RptTitle As String = ""
        Dim SecondRptTitle As String = ""
        Dim FormName As String = ""
        ' DBFirstMonthDate opens the period: day 1 of mDate's month, or monthFirstDate on the
        ' range path. The disbursement and transaction windows of statements 1 and 2 start at it.
        Dim DBFirstMonthDate As Date

        ' RepTitle is filled from the fourth nepaliFont part under FontType 2 with RepType 1, or
        ' by statements 1 and 2 under FontType 1. In every other case it stays empty.
        Dim RepTitle As String = ""
        ' FontType is always reassigned by the nepaliFont test below. The only values it ever
        ' holds are 1 and 2, which the later Select Case blocks rely on.
        Dim FontType As Short = 1

        ' Report loading, query building, fetching and formatting all sit inside this Try. Any
        ' exception therefore reaches the caller only as the wrapped error raised in the Catch.
        Try
            ' FontType 2 takes the titles from nepaliFont and, in grouped layouts, switches to the
            ' RegDescr and RegDispCode columns. Passing Nothing here throws, and the error
            ' surfaces through the Catch.
            If nepaliFont.Length <> 0 Then
                ' Any non-empty nepaliFont, even a single space, selects FontType 2. The text is
                ' not checked for separators until the split below.
                FontType = 2
            Else
                FontType = 1
            End If

            Dim langName As String = ""
            ' The UI culture name is what GetSubQueryForLang and GetSubQueryForLang1 receive for
            ' the lookup joins.
            Dim cultInfo As Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            ' TextInfo.CultureName gives a name such as en-US. The same string is passed to every
            ' GetSubQueryForLang and GetSubQueryForLang1 call in this run.
            langName = cultInfo.TextInfo.CultureName
            ' Setting the local to Nothing only drops this reference; the thread's UI culture is
            ' unchanged.
            cultInfo = Nothing

            ' cnt divides every amount expression in reports 1, 2, 5 and 6; report 3 and 4 amounts
            ' are never divided. Example: 2500000 with CurrencyType 2 shows as 2500. cnt is always
            ' a whole number, so its text in the SQL carries no decimal separator.
            If CurrencyType = 1 Then
                ' With a divisor of 1, figures appear in their stored units.
                cnt = 1
            ElseIf CurrencyType = 2 Then
                cnt = 1000
            ElseIf CurrencyType = 3 Then
                ' A divisor of 100000 turns 2500000 into 25 on the report, unless RepType 0 resets
                ' it to 1 just below.
                cnt = 100000
                ' With RepType 0, the third currency type keeps full amounts. The first two types
                ' scale whatever the RepType.
                If RepType = 0 Then
                    cnt = 1
                End If
            End If

            ' Title text comes from the caller's nepaliFont under FontType 2, or from fixed
            ' English strings chosen by statement number under FontType 1. No later step changes
            ' RptTitle, FormName or RepTitle.
            If FontType = 2 Then
                ' Under FontType 2 the titles do not depend on NRBRepNo: every statement takes the
                ' same four parts in the same order.
                If RepType = 1 Then
                    ' When RepType is 1, nepaliFont needs at least four "*"-separated parts; fewer
                    ' throws IndexOutOfRangeException, which is reported through the Catch. Extra
                    ' parts are ignored. With RepType 0, all four titles stay empty.
                    RptTitle = Split(nepaliFont, "*")(0)
                    ' SecondRptTitle is never written to a report object. It appears only inside
                    ' StatMonthYear on the month-range path, and only when RepType is 1.
                    SecondRptTitle = Split(nepaliFont, "*")(1)
                    ' FormName is written to txtFormName for every statement, whichever font path
                    ' filled it.
                    FormName = Split(nepaliFont, "*")(2)
                    RepTitle = Split(nepaliFont, "*")(3)
                End If
            Else
                ' For an NRBRepNo outside 1 to 6 no case matches, and all four titles stay empty.
                Select Case NRBRepNo
                    ' Under FontType 1 each statement's title and form label are fixed strings;
                    ' RepType has no effect on them.
                    Case 1
                        RptTitle = "STATEMENT OF LOAN SECTOR (PURPOSE) WISE (MONTHLY)"
                        ' The trailing space in each FormName is kept and written to the header
                        ' exactly as it stands.
                        FormName = "Form No. 9.3 "
                        RepTitle = "Industry / Sectors"
                    Case 2
                        RptTitle = "STATEMENT OF LOAN SECURITY WISE (MONTHLY)"
                        FormName = "Form No. 9.4 "
                        RepTitle = "Securities"
                    Case 3
                        RptTitle = "STATEMENT OF FIXED DEPOSITS INTEREST RATE AND AMOUNT WISE (MONTHLY)"
                        FormName = "Form No. 9.11 "
                    Case 4
                        RptTitle = "STATEMENT OF FIXED DEPOSITS (MONTHLY)"
                        FormName = "Form No. 9.8 "
                    Case 5
                        RptTitle = "STATEMENT OF LARGER BORROWERS (MONTHLY)"
                        FormName = "Form No. 9.12 "
                    Case 6
                        RptTitle = "STATEMENT OF OVERDUE LOANS & ADVANCES PERIOD WISE(MONTHLY)"
                        FormName = "Form No. 9.13 "
                End Select
            End If

            ' A Date left as Nothing has year 1, so a year before 1900 means no report date was
            ' passed. The period then comes from monthFirstDate and monthLastDate. mDate becomes
            ' the first date, and that is the value the current-day checks compare with
            ' mworkingdate.
            If mDate.Year < 1900 Then
                ' LDate is the caller's monthLastDate as passed. If that argument was also
                ' omitted, LDate keeps the year-1 default and every "as of" test compares against
                ' that.
                LDate = monthLastDate
                DBFirstMonthDate = monthFirstDate
                ' Because mDate now equals monthFirstDate, the live branches of statements 1, 2
                ' and 4 run only when the working date matches that first date. Any other working
                ' date sends a range request down the historical queries.
                mDate = DBFirstMonthDate
                If FontType = 2 Then
                    ' Example: a caller text of ABCDEFG with a second title part of XY gives the
                    ' heading ABCDXY.
                    If RepType = 1 Then
                        ' Left keeps the first four characters of the caller's text, or all of it
                        ' when shorter, and the second title part is appended. With FontType 2 and
                        ' RepType 0, the caller's text is used unchanged.
                        StatMonthYear = Left(StatMonthYear, 4) & SecondRptTitle
                    End If
                Else
                    ' On FontType 1 the caller's text is kept whole and prefixed, with two spaces
                    ' after "of". A caller value of Jan gives "Statement for the Month of  Jan".
                    StatMonthYear = "Statement for the Month of  " & StatMonthYear
                End If
            Else
                LMonth = mDate.Month
                LYear = mDate.Year
                ' DateAdd clamps the day when the earlier month is shorter, so the 31st of a month
                ' that follows a 30-day month lands on the 30th. Only the month and year of the
                ' result are used next, so the clamp does not change LDate.
                LDate = DateAdd(DateInterval.Month, -1, mDate)
                ' Month and year are taken from the shifted date, so an mDate in January gives
                ' December of the previous year.
                LMonth = LDate.Month
                LYear = LDate.Year
                Dim numberDay As Integer
                ' DaysInMonth accounts for leap years, so February yields 28 or 29 and LDate is
                ' always a real date.
                numberDay = System.DateTime.DaysInMonth(LYear, LMonth)
                ' DateSerial yields midnight, so on this path LDate carries no time part. Example:
                ' an mDate in March gives the last day of February.
                LDate = DateSerial(LYear, LMonth, numberDay) 'First Month Last Date
                ' LMonth + 1 is 13 when the previous month is December, and DateSerial rolls that
                ' into January of the next year. So DBFirstMonthDate is always day 1 of mDate's
                ' own month. Example: an mDate on the 15th gives LDate as the last day of the
                ' month before and DBFirstMonthDate as the 1st of mDate's month.
                DBFirstMonthDate = DateSerial(LYear, LMonth + 1, 1)
                ' In a .NET custom format, "/" stands for the current culture's date separator, so
                ' this heading can show a separator other than a slash.
                StatMonthYear = "Statement For The Date " & mDate.ToString("dd/MM/yyyy")
            End If

            ' strBalField holds the opening of the select list for statements 1, 2, 5 and 6. It
            ' always ends with a comma, so the rest of the column list can be appended directly.
            Dim strBalField As String
            If NRBRepNo = 1 Then
                ' Queries are built only when the report file loads, and ReportFound then gates
                ' the fetch. Reports 1 and 2 load the same report code, so both must supply its
                ' fields under the same aliases: Code, SectorName, Disbursement, TrnAmount,
                ' Lastbalance, CurrentBalance, CurrentInterest, ODPrinciple and ODInterest.
                If obj.GetReport(9196, RptFileTypeEnum.ReportFile, True) Then
                    ' The live form sums DisbAmount from DisbursementSchedule for Disbursement,
                    ' while the historical form further down sums ActualAmount. The live form also
                    ' reads interest and overdue principal straight from LoanDetails instead of
                    ' rebuilding them from repayment schedules and loan transactions.
                    ReportFound = True
                    ' Both dates are formatted to the day, so a time part on either one is
                    ' ignored. When the report date is the working date, the query reads live
                    ' figures from AccountMaster and LoanDetails. Any other date rebuilds the
                    ' position from Balances and loan transactions up to LDate.
                    If mworkingdate.ToString("dd/MM/yyyy") = mDate.ToString("dd/MM/yyyy") Then
                        ' The dialect branches differ in NVL versus isnull and in how the first
                        ' ordered row is taken. Column lists must be kept in step, because the
                        ' same report binds to either.
                        If DBType = DataBaseTypeEnum.ORACLE Then
                            ' For base type 4, LastBalance is the Balances closing on the latest
                            ' date up to DBFirstMonthDate; for base type 5 it is the
                            ' OverDueHistory balance on LDate. For base type 4, ODPrinciple is the
                            ' overdraft beyond the summed active limits: a balance of -120000
                            ' against a 100000 limit gives 20000 before dividing by cnt. With no
                            ' active limit row, Limit is NULL, the test is not true and 0 is
                            ' shown. Only accounts with a purpose code and a debit clear balance
                            ' are listed, and a closed account counts only if it closed after
                            ' LDate.
                            strSQL = "Select purpose.Code as Code, purpose.Descr as SectorName , a.BranchCode, a.Acno, a.Name," & _
                                     "1 as RecNo, " & _
                                     " nvl(DS.Disbursement,0)/" & cnt & " as Disbursement, nvl(Trn.TrnAmount,0)/" & cnt & " as TrnAmount , " & _
                                     "nvl((case when basetype = 4 then  bal.ClosingBalance  Else  OH.Clearbalance  end),0)/" & cnt & " as LastBalance, " & _
                                     " nvl(AM.ClearBalance,0)/" & cnt & " as CurrentBalance, ((nvl(OHN.DueInterest,0) - nvl(OHN.RecInterest,0)))/" & _
                                     cnt & " as CurrentInterest, " & _
                                     " Case when A.Basetype = 4 then " & _
                                     " case when AM.Clearbalance < 0 and abs(AM.ClearBalance) > Limit then (Abs(AM.Clearbalance) - Limit)/" & cnt & " else " & _
                                     " 0 end " & _
                                     " Else " & _
                                     " (nvl(OHN.DuePrinciple,0) - nvl(OHN.RecPrinciple,0))/" & cnt & " end as ODPrinciple, " & _
                                     " (nvl(OHN.DueInterest,0) - nvl(OHN.RecInterest,0))/" & cnt & " as ODInterest" & _
                                     " from accounts  a " & _
                                     " left outer Join AccountMaster AM on a.acno = AM.acno " & _
                                     " left outer Join AccountCodes acs on a.acno = acs.acno" & _
                                     " Left Outer Join " & GetSubQueryForLang("purpose", langName) & " on acs.purpose = purpose.Code  " & _
                                     " Left Outer Join (Select a.Acno, a.ClosingBalance From Balances a , Accounts b " & _
                                     "where a.acno = b.acno and b.basetype in (4,5) and trndate = (Select Max(TrnDate) " & _
                                     "From Balances where a.acno =acno and Trndate <= '" & GetDateStringForSQL(DBFirstMonthDate, False) & "')) bal on bal.acno =a.acno " & _
                                     " Left Outer Join (Select Acno, nvl(Sum(DisbAmount),0) as Disbursement From DisbursementSchedule " & _
                                     " Where DisbDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & _
                                     "' and ' " & GetDateStringForSQL(mDate, False) & " ' group by Acno) DS on DS.Acno = a.acno " & _
                                     " Left Outer Join (Select Acno, nvl(Sum(Amount),0) as TrnAmount From " & GetTrnMonthTableName(mDate, True) & "  where CrDr < 4 and Status = 0" & _
                                     " and TrnDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & "' and ' " & GetDateStringForSQL(mDate, False) & " '  Group By Acno) " & _
                                     "Trn on Trn.Acno = A.Acno " & _
                                     " Left Outer Join (Select Acno, Sum(Amount) as Limit From LimitAccount where Status <> 9 " & _
                                     "Group By Acno) L on L.Acno = A.Acno " & _
                                     " left outer Join OverDueHistory OH on a.acno = OH.acno and TrnDate = '" & GetDateStringForSQL(LDate, False) & "' " & _
                                     " left outer Join LoanDetails OHN on a.acno = OHN.acno " & _
                                     " where Basetype in (4,5) and (a.status <> 9 or (a.closingdate > '" & _
                                     GetDateStringForSQL(LDate, False) & "' and a.status = 9)) and nvl(Acs.purpose,0)<>0 and nvl(Am.ClearBalance,0) < 0 " & _
                                     "order by code "
                        Else
                            ' SQL Server form of the same query. Here the base type 4 LastBalance
                            ' takes the latest closing dated before DBFirstMonthDate, while the
                            ' Oracle text takes one on or before it. TrnAmount in both sums rows
                            ' with CrDr below 4 and Status 0 from the table GetTrnMonthTableName
                            ' gives for mDate.
                            strSQL = "Select purpose.Code as Code, purpose.Descr as SectorName , a.BranchCode, a.Acno, a.Name," & _
                                     "1 as RecNo, " & _
                                     " isnull(DS.Disbursement,0)/" & cnt & " as Disbursement, isnull(Trn.TrnAmount,0)/" & cnt & " as TrnAmount , " & _
                                     "isnull((case when basetype = 4 then (Select Top 1 ClosingBalance From Balances where Acno = a.acno and trndate < '" & GetDateStringForSQL(DBFirstMonthDate, False) & "'  " & _
                                     "order by trndate desc)  Else  OH.Clearbalance  end),0)/" & cnt & " as LastBalance, " & _
                                     " isnull(AM.ClearBalance,0)/" & cnt & " as CurrentBalance, ((isnull(OHN.DueInterest,0) - isnull(OHN.RecInterest,0)))/" & _
                                     cnt & " as CurrentInterest, " & _
                                     " Case when A.Basetype = 4 then " & _
                                     " case when AM.Clearbalance < 0 and abs(AM.ClearBalance) > Limit then (Abs(AM.Clearbalance) - Limit)/" & cnt & " else " & _
                                     " 0 end " & _
                                     " Else " & _
                                     " (IsNull(OHN.DuePrinciple,0) - isNull(OHN.RecPrinciple,0))/" & cnt & " end as ODPrinciple, " & _
                                     " (isnull(OHN.DueInterest,0) - isnull(OHN.RecInterest,0))/" & cnt & " as ODInterest" & _
                                     " from accounts  a " & _
                                     " left outer Join AccountMaster AM on a.acno = AM.acno " & _
                                     " left outer Join AccountCodes acs on a.acno = acs.acno" & _
                                     " Left Outer Join " & GetSubQueryForLang("purpose", langName) & " on acs.purpose = purpose.Code  " & _
                                     " Left Outer Join (Select Acno, isnull(Sum(DisbAmount),0) as Disbursement From DisbursementSchedule " & _
                                     " Where DisbDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & _
                                     "' and ' " & GetDateStringForSQL(mDate, False) & " ' group by Acno) DS on DS.Acno = a.acno " & _
                                     " Left Outer Join (Select Acno, isnull(Sum(Amount),0) as TrnAmount From " & GetTrnMonthTableName(mDate, True) & "  where CrDr < 4 and Status = 0" & _
                                     " and TrnDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & "' and ' " & GetDateStringForSQL(mDate, False) & " '  Group By Acno) " & _
                                     "Trn on Trn.Acno = A.Acno " & _
                                     " Left Outer Join (Select Acno, Sum(Amount) as Limit From LimitAccount where Status <> 9 " & _
                                     "Group By Acno) L on L.Acno = A.Acno " & _
                                     " left outer Join OverDueHistory OH on a.acno = OH.acno and TrnDate = '" & GetDateStringForSQL(LDate, False) & "' " & _
                                     " left outer Join LoanDetails OHN on a.acno = OHN.acno " & _
                                     " where Basetype in (4,5) and (a.status <> 9 or (a.closingdate > '" & _
                                     GetDateStringForSQL(LDate, False) & "' and a.status = 9)) and isnull(Acs.purpose,0)<>0 and isnull(Am.ClearBalance,0) < 0 " & _
                                     "order by code "
                        End If
                    Else
                        ' The historical form rebuilds each figure from LoanDetails principal,
                        ' trnloandetails, LoanRepaymentsSchedule and DisbursementSchedule, each
                        ' bounded by dates. No figure is read from AccountMaster or from the due
                        ' and received columns of LoanDetails.
                        If DBType = DataBaseTypeEnum.ORACLE Then

                            ' RepType 1 groups by purpose, then subpurpose; any other RepType
                            ' lists by subpurpose alone. FontType is only ever 1 or 2, so the
                            ' Select Case always sets strBalField.
                            If RepType = 1 Then
                                Select Case FontType
                                    Case 1
                                        ' Code is the purpose code and subCode the subpurpose
                                        ' code, and the query ends by sorting on these same two
                                        ' codes.
                                        strBalField = "Select purpose.Code as Code, purpose.Descr as SectorName ,subpurpose.Code as subCode, subpurpose.Descr as subSectorName ,"
                                        strBalField = strBalField & "subpurpose.displaycode as subDispCode, purpose.displaycode as DispCode,"

                                    Case 2
                                        strBalField = "Select purpose.Code as Code, purpose.RegDescr as SectorName ,subpurpose.Code as subCode, subpurpose.RegDescr as subSectorName ,"
                                        strBalField = strBalField & "subpurpose.RegDispCode as subDispCode, purpose.RegDispCode as DispCode,"
                                End Select
                            Else
                                ' The sub-level columns are constants, so the select still carries
                                ' subCode and subSectorName. This form always uses Descr, whatever
                                ' the FontType.
                                strBalField = "Select subpurpose.Code as Code, subpurpose.Descr as SectorName ,0 as subCode, '' as subSectorName ,"
                                ' This single-level select has DispCode but no subDispCode column;
                                ' subDispCode exists only in the RepType 1 form.
                                strBalField = strBalField & "subpurpose.displaycode as DispCode, "
                            End If

                            ' Disbursement sums ActualAmount between DBFirstMonthDate and LDate.
                            ' TrnAmount sums principal recovered in the same range on transactions
                            ' whose Status is 0 or NULL. CurrentBalance is fixed at 0 in this
                            ' branch.
                            strSQL = strBalField & "a.BranchCode, a.Acno, a.Name, NVL(DS.Disbursement,0)/" & cnt & "  as Disbursement , NVL(Trn.TrnAmount,0)/" & cnt & " as TrnAmount , 1 as RecNo, "
                            ' Lastbalance is LoanDetails principal on accounts opened before
                            ' DBFirstMonthDate, less principal recovered up to the day before it,
                            ' less disbursements dated after one month before LDate. Example with
                            ' cnt 1000: 900000 sanctioned, 300000 recovered and nothing disbursed
                            ' later gives 600. ODPrinciple is instalment principal due by LDate
                            ' less principal recovered by LDate, floored at 0: due 300000 with
                            ' 250000 recovered gives 50000, and with 320000 recovered gives 0,
                            ' never a negative. ODInterest works the same way on DueInterest less
                            ' RecInterest, and CurrentInterest repeats it.
                            strSQL = strSQL & "(NVL(LM.LimitPrincipal,0)-NVL(OSPrinc.OSPrinciple,0)- NVL(DS1.Disbursementnew,0))/" & cnt & " Lastbalance, 0 CurrentBalance, " & _
                                     " (case when (NVL(OverDuePrin1.OverDueInterest1,0)-NVL(TrnPrin.RecInterest,0)) > 0 then (NVL(OverDuePrin1.OverDueInterest1,0)-" & _
                                     "NVL(TrnPrin.RecInterest,0)) else 0 end )/" & cnt & "CurrentInterest, " & _
                                     "(case when (NVL(OverDuePrin.OverDuePrinciple,0)-NVL(TrnPrin.RecPrinciple,0)) > 0 then " & _
                                     "(NVL(OverDuePrin.OverDuePrinciple,0)-NVL(TrnPrin.RecPrinciple,0)) else 0 end )/" & cnt & _
                                     " as ODPrinciple, (case when (NVL(OverDuePrin1.OverDueInterest1,0)-NVL(TrnPrin.RecInterest,0)) > 0 then (NVL(OverDuePrin1.OverDueInterest1,0)-" & _
                                     "NVL(TrnPrin.RecInterest,0)) else 0 end )/" & cnt & " as ODInterest" & _
                                     " from accounts  a " & _
                                     " left outer Join AccountMaster AM on a.acno = AM.acno" & _
                                     " left outer Join AccountCodes acs on a.acno = acs.acno "

                            ' The lookup sources must come back under the names purpose and
                            ' subpurpose, because the select list and ON clauses refer to them.
                            If RepType = 1 Then
                                ' GetSubQueryForLang1 supplies the lookups for the historical
                                ' sector queries, and GetSubQueryForLang is used only in the live
                                ' statement 1 queries. Both receive the same langName.
                                strSQL = strSQL & "Left Outer Join " & GetSubQueryForLang1("purpose", langName) & " on acs.purpose = purpose.Code "
                                ' subpurpose is joined in both layouts. The RepType 1 form reads
                                ' it for subCode and subSectorName, and the single-level form
                                ' reads it for Code and SectorName.
                                strSQL = strSQL & "Left Outer Join " & GetSubQueryForLang1("subpurpose", langName) & " on acs.subpurpose = subpurpose.Code "
                            Else
                                ' In the single-level form purpose is not joined at all, so its
                                ' select list must not name any purpose column. That is why
                                ' strBalField for this form uses subpurpose only.
                                strSQL = strSQL & "Left Outer Join " & GetSubQueryForLang1("subpurpose", langName) & " on acs.subpurpose = subpurpose.Code "
                            End If

                            ' Rows kept: base types 4 and 5 that are open and opened by LDate, or
                            ' closed after one month before LDate. AND binds before OR in that
                            ' test. The balance one month before LDate must also be below zero,
                            ' and at least one reported figure must be non-zero. DateAdd keeps the
                            ' day number, so an LDate of 30 April checks 30 March, not 31 March.
                            strSQL = strSQL & "Left Outer Join (Select Acno, NVL(Sum(ActualAmount),0) as Disbursement " & _
                                    "From DisbursementSchedule Where DisbDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & "' and '" & GetDateStringForSQL(LDate, False) & "' group by Acno) " & _
                                    "DS on DS.Acno = a.acno " & _
                                    "Left Outer Join (Select TL.Acno, NVL(Sum(RecPrinciple),0) " & _
                                    "as TrnAmount From trnloandetails TL where NVL(TL.Status,0) = 0 " & _
                                    "and TL.trnDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & "' and '" & GetDateStringForSQL(LDate, False) & "' " & _
                                    "Group By TL.Acno) Trn on Trn.Acno = A.Acno " & _
                             " left outer join (select acno,sum(Principle) as LimitPrincipal from loandetails l where (select Openingdate from accounts where l.acno=acno) <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -1, DBFirstMonthDate), False) & "' group by acno) LM on a.Acno = LM.AcNo " & _
                            " Left Outer Join (Select TL.Acno, NVL(Sum(RecPrinciple),0) as OSPrinciple From trnloandetails TL where NVL(TL.Status,0) = 0 and TL.trnDate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -1, DBFirstMonthDate), False) & "' Group By TL.Acno) OSPrinc on OSPrinc.Acno = A.Acno " & _
                                    " Left Outer Join (Select TL.Acno, NVL(Sum(RecPrinciple),0) as RecPrinciple,NVL(Sum(RecInterest),0) as RecInterest From trnloandetails TL where NVL(TL.Status,0) = 0 and TL.trnDate <= '" & GetDateStringForSQL(LDate, False) & "' Group By TL.Acno) TrnPrin on TrnPrin.Acno = A.Acno " & _
                                   " left outer join (select AcNo,NVL(sum(PrincipleBreakup),0) OverDuePrinciple,NVL(sum(Interest),0) OverDueInterest from LoanRepaymentsSchedule where NVL(status,0) <> 9 and instalmentdate <= '" & GetDateStringForSQL(LDate, False) & "' group by AcNo) OverDuePrin on a.AcNo = OverDuePrin.AcNo " & _
                                  " Left Outer Join (Select Acno, NVL(Sum(ActualAmount),0) as DisbursementNew From DisbursementSchedule Where DisbDate > '" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & "' group by Acno) DS1 on DS1.Acno = a.acno " & _
                              " left outer join (select AcNo,NVL(sum(DueInterest),0) OverDueInterest1 from trnloandetails where Trndate <= '" & GetDateStringForSQL(LDate, False) & "' group by AcNo) OverDuePrin1 on a.AcNo = OverDuePrin1.AcNo " & _
                              " where Basetype in (4,5) and (a.status <> 9 and a.openingdate <= '" & GetDateStringForSQL(LDate, False) & "' or (a.closingdate > '" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & "' and a.status = 9)) and " & _
                              " NVL((select NVL(closingbalance,0) from balances where acno=a.Acno and a.branchcode=" & mbranchcode & " and trndate='" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & _
                              "'), NVL(( Select * From (select openingbalance from balances where acno=a.acno and a.openingdate <> trndate  and a.branchcode=" & mbranchcode & " and trndate>'" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & "' order by trndate)Where RowNum<=1), (select openingbalance from accounts where acno=a.acno))) < 0 and not " & _
                              "((NVL(LM.LimitPrincipal,0)-NVL(OSPrinc.OSPrinciple,0)) = 0 and NVL(DS.Disbursement,0) = 0 and NVL(Trn.TrnAmount,0)=0 and (NVL(OverDuePrin1.OverDueInterest1,0)-NVL(TrnPrin.RecInterest,0))=0 and (NVL(OverDuePrin.OverDuePrinciple,0)-NVL(TrnPrin.RecPrinciple,0))=0) "
                            ' Accounts without a code at the level being reported are left out; a
                            ' NULL code counts as 0.
                            If RepType = 1 Then
                                ' Under RepType 1 only the purpose code is required. An account
                                ' with a purpose but no subpurpose is kept, with NULL subCode and
                                ' subSectorName.
                                strSQL = strSQL & " and NVL(Acs.purpose,0)<>0 "
                            Else
                                ' Under other RepTypes only the subpurpose code is required, so an
                                ' account with a subpurpose but no purpose is kept.
                                strSQL = strSQL & " and NVL(Acs.subpurpose,0)<>0 "
                            End If

                            ' Both layouts use the same order: purpose code, then subpurpose code,
                            ' then account number. Rows that share both codes therefore come out
                            ' in account-number order.
                            strSQL = strSQL & " order by acs.purpose,acs.subpurpose,a.acno "
                        Else
                            ' The SQL Server historical sector query below is the Oracle text
                            ' above with isnull for NVL, top 1 for the RowNum wrapper and the
                            ' closingbalance alias form in the balance test. A change to either
                            ' text must be copied to the other.
                            If RepType = 1 Then
                                Select Case FontType
                                    Case 1
                                        strBalField = "Select purpose.Code as Code, purpose.Descr as SectorName ,subpurpose.Code as subCode, subpurpose.Descr as subSectorName ,"
                                        strBalField = strBalField & "subpurpose.displaycode as subDispCode, purpose.displaycode as DispCode,"

                                    Case 2
                                        strBalField = "Select purpose.Code as Code, purpose.RegDescr as SectorName ,subpurpose.Code as subCode, subpurpose.RegDescr as subSectorName ,"
                                        strBalField = strBalField & "subpurpose.RegDispCode as subDispCode, purpose.RegDispCode as DispCode,"
                                End Select
                            Else
                                strBalField = "Select subpurpose.Code as Code, subpurpose.Descr as SectorName ,0 as subCode, '' as subSectorName ,"
                                strBalField = strBalField & "subpurpose.displaycode as DispCode, "
                            End If

                            strSQL = strBalField & "a.BranchCode, a.Acno, a.Name, isnull(DS.Disbursement,0)/" & cnt & "  as Disbursement , isnull(Trn.TrnAmount,0)/" & cnt & " as TrnAmount , 1 as RecNo, "
                            ' isnull on each part keeps a missing LM, OSPrinc or DS1 row from
                            ' turning the whole Lastbalance difference NULL. An account with none
                            ' of the three rows shows 0.
                            strSQL = strSQL & "(isnull(LM.LimitPrincipal,0)-isnull(OSPrinc.OSPrinciple,0)- isnull(DS1.Disbursementnew,0))/" & cnt & " Lastbalance, 0 CurrentBalance, " & _
                                     " (case when (isnull(OverDuePrin1.OverDueInterest1,0)-isnull(TrnPrin.RecInterest,0)) > 0 then (isnull(OverDuePrin1.OverDueInterest1,0)-" & _
                                     "isnull(TrnPrin.RecInterest,0)) else 0 end )/" & cnt & "CurrentInterest, " & _
                                     "(case when (isnull(OverDuePrin.OverDuePrinciple,0)-isnull(TrnPrin.RecPrinciple,0)) > 0 then " & _
                                     "(isnull(OverDuePrin.OverDuePrinciple,0)-isnull(TrnPrin.RecPrinciple,0)) else 0 end )/" & cnt & _
                                     " as ODPrinciple, (case when (isnull(OverDuePrin1.OverDueInterest1,0)-isnull(TrnPrin.RecInterest,0)) > 0 then (isnull(OverDuePrin1.OverDueInterest1,0)-" & _
                                     "isnull(TrnPrin.RecInterest,0)) else 0 end )/" & cnt & " as ODInterest" & _
                                     " from accounts  a " & _
                                     " left outer Join AccountMaster AM on a.acno = AM.acno" & _
                                     " left outer Join AccountCodes acs on a.acno = acs.acno "

                            If RepType = 1 Then
                                strSQL = strSQL & "Left Outer Join " & GetSubQueryForLang1("purpose", langName) & " on acs.purpose = purpose.Code "
                                strSQL = strSQL & "Left Outer Join " & GetSubQueryForLang1("subpurpose", langName) & " on acs.subpurpose = subpurpose.Code "
                            Else
                                strSQL = strSQL & "Left Outer Join " & GetSubQueryForLang1("subpurpose", langName) & " on acs.subpurpose = subpurpose.Code "
                            End If

                            ' The balance test reads the day one month before LDate. It takes the
                            ' closing balance of that exact day, else the opening balance of the
                            ' earliest later row, else the account's own opening balance. A later
                            ' row dated on the account's opening date is skipped. The lookups
                            ' carry the branch test, so an account of another branch falls through
                            ' to its opening balance.
                            strSQL = strSQL & "Left Outer Join (Select Acno, isnull(Sum(ActualAmount),0) as Disbursement " & _
                                     "From DisbursementSchedule Where DisbDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & "' and '" & GetDateStringForSQL(LDate, False) & "' group by Acno) " & _
                                     "DS on DS.Acno = a.acno " & _
                                     "Left Outer Join (Select TL.Acno, isnull(Sum(RecPrinciple),0) " & _
                                     "as TrnAmount From trnloandetails TL where isnull(TL.Status,0) = 0 " & _
                                     "and TL.trnDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & "' and '" & GetDateStringForSQL(LDate, False) & "' " & _
                                     "Group By TL.Acno) Trn on Trn.Acno = A.Acno " & _
                             " left outer join (select acno,sum(Principle) as LimitPrincipal from loandetails l where (select Openingdate from accounts where l.acno=acno) <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -1, DBFirstMonthDate), False) & "' group by acno) LM on a.Acno = LM.AcNo " & _
                             " Left Outer Join (Select TL.Acno, isnull(Sum(RecPrinciple),0) as OSPrinciple From trnloandetails TL where isnull(TL.Status,0) = 0 and TL.trnDate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -1, DBFirstMonthDate), False) & "' Group By TL.Acno) OSPrinc on OSPrinc.Acno = A.Acno " & _
                             " Left Outer Join (Select TL.Acno, isnull(Sum(RecPrinciple),0) as RecPrinciple,isnull(Sum(RecInterest),0) as RecInterest From trnloandetails TL where isnull(TL.Status,0) = 0 and TL.trnDate <= '" & GetDateStringForSQL(LDate, False) & "' Group By TL.Acno) TrnPrin on TrnPrin.Acno = A.Acno " & _
                             " left outer join (select AcNo,isnull(sum(PrincipleBreakup),0) OverDuePrinciple,isnull(sum(Interest),0) OverDueInterest from LoanRepaymentsSchedule where isnull(status,0) <> 9 and instalmentdate <= '" & GetDateStringForSQL(LDate, False) & "' group by AcNo) OverDuePrin on a.AcNo = OverDuePrin.AcNo " & _
                             " Left Outer Join (Select Acno, isnull(Sum(ActualAmount),0) as DisbursementNew From DisbursementSchedule Where DisbDate > '" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & "' group by Acno) DS1 on DS1.Acno = a.acno " & _
                              " left outer join (select AcNo,isnull(sum(DueInterest),0) OverDueInterest1 from trnloandetails where Trndate <= '" & GetDateStringForSQL(LDate, False) & "' group by AcNo) OverDuePrin1 on a.AcNo = OverDuePrin1.AcNo " & _
                              " where Basetype in (4,5) and (a.status <> 9 and a.openingdate <= '" & GetDateStringForSQL(LDate, False) & "' or (a.closingdate > '" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & "' and a.status = 9)) and " & _
                              " (select closingbalance= isnull((select isnull(closingbalance,0) from balances where acno=a.Acno and a.branchcode=" & mbranchcode & " and trndate='" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & _
                              "'), isnull((select top 1 openingbalance from balances where acno=a.acno and a.openingdate <> trndate  and a.branchcode=" & mbranchcode & " and trndate>'" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & "' order by trndate), (select openingbalance from accounts where acno=a.acno)))) < 0 and not " & _
                              "((isnull(LM.LimitPrincipal,0)-isnull(OSPrinc.OSPrinciple,0)) = 0 and isnull(DS.Disbursement,0) = 0 and isnull(Trn.TrnAmount,0)=0 and (isnull(OverDuePrin1.OverDueInterest1,0)-isnull(TrnPrin.RecInterest,0))=0 and (isnull(OverDuePrin.OverDuePrinciple,0)-isnull(TrnPrin.RecPrinciple,0))=0) "
                            If RepType = 1 Then
                                strSQL = strSQL & " and isnull(Acs.purpose,0)<>0 "
                            Else
                                strSQL = strSQL & " and isnull(Acs.subpurpose,0)<>0 "
                            End If

                            strSQL = strSQL & " order by acs.purpose,acs.subpurpose,a.acno "
                        End If

                    End If
                End If
            ElseIf NRBRepNo = 2 Then
                ' Statement 2 fills the same report fields as statement 1. Here Code and
                ' SectorName come from the SecurityNature lookup on the account's LimitAccount
                ' rows instead of from the purpose code.
                If obj.GetReport(9196, RptFileTypeEnum.ReportFile, True) Then
                    ReportFound = True
                    ' In the live form, CurrentInterest and ODInterest are the same unfloored
                    ' difference, DueInterest less RecInterest, from LoanDetails. For example,
                    ' 12000 due with 15000 received shows -3000 before dividing by cnt, whereas
                    ' the historical form floors such a figure at 0.
                    If mworkingdate.ToString("dd/MM/yyyy") = mDate.ToString("dd/MM/yyyy") Then
                        ' No code filter applies here. An account with no LimitAccount row is
                        ' still listed, with NULL Code and SectorName, as long as its clear
                        ' balance is below zero.
                        If DBType = DataBaseTypeEnum.ORACLE Then
                            ' LimitAccount is joined row by row. An account with several limit
                            ' rows appears once per row, each time under that row's SecurityCode
                            ' and with its full amounts. The L subquery sums active limits
                            ' separately for the overdraft test.
                            strSQL = "Select SecurityNature.DisplayCode as Code, SecurityNature.Descr as SectorName , a.BranchCode, a.Acno, a.Name," & _
                                     "1 as RecNo, nvl(DS.Disbursement,0)/" & cnt & "  as Disbursement , nvl(Trn.TrnAmount,0)/" & cnt & " as TrnAmount, " & _
                                     "nvl((case when basetype = 4 then  bal.closingbalance  Else  OH.Clearbalance  end),0)/" & cnt & " as LastBalance, " & _
                                     " nvl(AM.ClearBalance,0)/" & cnt & " as CurrentBalance, ((nvl(OHN.DueInterest,0) - nvl(OHN.RecInterest,0)))/" & _
                                     cnt & " as CurrentInterest, " & _
                                     " Case when A.Basetype = 4 then " & _
                                     " case when AM.Clearbalance < 0 and abs(AM.ClearBalance) > Limit then (Abs(AM.Clearbalance) - Limit)/" & cnt & " else " & _
                                     " 0 end " & _
                                     " Else " & _
                                     " ((nvl(OHN.DuePrinciple,0) - nvl(OHN.RecPrinciple,0)))/" & cnt & " end as ODPrinciple, " & _
                                     " ((nvl(OHN.DueInterest,0) - nvl(OHN.RecInterest,0)))/" & cnt & " as ODInterest" & _
                                     " from accounts  a " & _
                                     " left outer Join AccountMaster AM on a.acno = AM.acno " & _
                                     " left outer Join LimitAccount LM on a.acno = LM.acno " & _
                                     " Left Outer Join " & GetSubQueryForLang1("SecurityNature", langName) & " on LM.SecurityCode = SecurityNature.Code " & _
                                     " Left Outer Join (Select b.Acno, b.ClosingBalance From Accounts A, Balances b where a.acno = b.acno and a.basetype in (4,5) and b.Trndate = (Select Max(TrnDate) From balances where Acno = a.acno and trndate <= '" & GetDateStringForSQL(DBFirstMonthDate, False) & "')) bal on bal.acno = a.acno" & _
                                     " Left Outer Join (Select Acno, nvl(Sum(DisbAmount),0) as Disbursement From DisbursementSchedule " & _
                                     " Where DisbDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & _
                                     "' and ' " & GetDateStringForSQL(mDate, False) & " ' group by Acno) DS on DS.Acno = a.acno " & _
                                     " Left Outer Join (Select Acno, nvl(Sum(Amount),0) as TrnAmount From " & GetTrnMonthTableName(mDate, True) & "  where CrDr < 4 and Status = 0" & _
                                     " and TrnDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & "' and ' " & GetDateStringForSQL(mDate, False) & " '  Group By Acno) " & _
                                     "Trn on Trn.Acno = A.Acno " & _
                                     " Left Outer Join (Select Acno, Sum(Amount) as Limit From LimitAccount where Status <> 9 " & _
                                     "Group By Acno) L on L.Acno = A.Acno " & _
                                     " left outer Join OverDueHistory OH on a.acno = OH.acno and TrnDate = '" & GetDateStringForSQL(LDate, False) & "' " & _
                                     " left outer Join LoanDetails OHN on a.acno = OHN.acno " & _
                                     " where Basetype in (4,5) and (a.Status <> 9 or (a.closingdate > '" & _
                                     GetDateStringForSQL(LDate, False) & "' and a.Status = 9)) and nvl(Am.ClearBalance,0) < 0 " & _
                                     "order by code "
                        Else
                            ' In the SQL Server form, LastBalance for base type 4 takes the latest
                            ' Balances closing dated before DBFirstMonthDate, found with top 1 and
                            ' a descending order, instead of the bal join used on Oracle.
                            strSQL = "Select SecurityNature.DisplayCode as Code, SecurityNature.Descr as SectorName , a.BranchCode, a.Acno, a.Name," & _
                                     "1 as RecNo, isnull(DS.Disbursement,0)/" & cnt & "  as Disbursement , isnull(Trn.TrnAmount,0)/" & cnt & " as TrnAmount, " & _
                                     "isnull((case when basetype = 4 then (Select Top 1 ClosingBalance From Balances where Acno = a.acno and trndate < '" & GetDateStringForSQL(DBFirstMonthDate, False) & "'  " & _
                                     "order by trndate desc)  Else  OH.Clearbalance  end),0)/" & cnt & " as LastBalance, " & _
                                     " isnull(AM.ClearBalance,0)/" & cnt & " as CurrentBalance, ((isnull(OHN.DueInterest,0) - isnull(OHN.RecInterest,0)))/" & _
                                     cnt & " as CurrentInterest, " & _
                                     " Case when A.Basetype = 4 then " & _
                                     " case when AM.Clearbalance < 0 and abs(AM.ClearBalance) > Limit then (Abs(AM.Clearbalance) - Limit)/" & cnt & " else " & _
                                     " 0 end " & _
                                     " Else " & _
                                     " ((IsNull(OHN.DuePrinciple,0) - isNull(OHN.RecPrinciple,0)))/" & cnt & " end as ODPrinciple, " & _
                                     " ((isnull(OHN.DueInterest,0) - isnull(OHN.RecInterest,0)))/" & cnt & " as ODInterest" & _
                                     " from accounts  a " & _
                                     " left outer Join AccountMaster AM on a.acno = AM.acno" & _
                                     " left outer Join LimitAccount LM on a.acno = LM.acno" & _
                                     " Left Outer Join " & GetSubQueryForLang1("SecurityNature", langName) & " on LM.SecurityCode = SecurityNature.Code " & _
                                     " Left Outer Join (Select Acno, isnull(Sum(DisbAmount),0) as Disbursement From DisbursementSchedule " & _
                                     " Where DisbDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & _
                                     "' and ' " & GetDateStringForSQL(mDate, False) & " ' group by Acno) DS on DS.Acno = a.acno " & _
                                     " Left Outer Join (Select Acno, isnull(Sum(Amount),0) as TrnAmount From " & GetTrnMonthTableName(mDate, True) & "  where CrDr < 4 and Status = 0" & _
                                     " and TrnDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & "' and ' " & GetDateStringForSQL(mDate, False) & " '  Group By Acno) " & _
                                     "Trn on Trn.Acno = A.Acno " & _
                                     " Left Outer Join (Select Acno, Sum(Amount) as Limit From LimitAccount where Status <> 9 " & _
                                     "Group By Acno) L on L.Acno = A.Acno " & _
                                     " left outer Join OverDueHistory OH on a.acno = OH.acno and TrnDate = '" & GetDateStringForSQL(LDate, False) & "' " & _
                                     " left outer Join LoanDetails OHN on a.acno = OHN.acno " & _
                                     " where Basetype in (4,5) and (a.Status <> 9 or (a.closingdate > '" & _
                                     GetDateStringForSQL(LDate, False) & "' and a.Status = 9)) and isnull(Am.ClearBalance,0) < 0 " & _
                                     "order by code "
                        End If
                    Else
                        ' RepType 1 groups by security base type (sb), then SecurityNature.
                        ' SecurityBasetype is joined directly, not through the language lookup.
                        If DBType = DataBaseTypeEnum.ORACLE Then
                            If RepType = 1 Then
                                Select Case FontType
                                    Case 1
                                        strBalField = "Select sb.Code as Code, sb.Descr as SectorName ,SecurityNature.Code as subCode, SecurityNature.Descr as subSectorName ,"
                                        strBalField = strBalField & "SecurityNature.displaycode as subDispCode, sb.displaycode as DispCode,"

                                    Case 2
                                        strBalField = "Select sb.Code as Code, sb.RegDescr as SectorName ,SecurityNature.Code as subCode, SecurityNature.RegDescr as subSectorName ,"
                                        strBalField = strBalField & "SecurityNature.RegDispCode as subDispCode, sb.RegDispCode as DispCode,"

                                End Select

                            Else
                                ' As with sectors, the single-level form fills subCode and
                                ' subSectorName with constants and always uses Descr.
                                strBalField = "Select SecurityNature.Code as Code, SecurityNature.Descr as SectorName ,0 as subCode, '' as subSectorName ,"
                                strBalField = strBalField & "SecurityNature.displaycode as DispCode, "
                            End If

                            ' Same figures as the historical sector query, keyed by the
                            ' LimitAccount security codes instead of purpose codes, so the
                            ' one-row-per-limit-row repetition applies here too.
                            strSQL = strBalField & "a.BranchCode, a.Acno, a.Name, NVL(DS.Disbursement,0)/" & cnt & "  as Disbursement , NVL(Trn.TrnAmount,0)/" & cnt & " as TrnAmount ,1 as RecNo,  "
                            ' The LoanDetails principal sum is aliased LimitPrin here because LM
                            ' already names the LimitAccount join, and two sources cannot share
                            ' one alias in the same FROM.
                            strSQL = strSQL & "(NVL(LimitPrin.LimitPrincipal,0)-NVL(OSPrinc.OSPrinciple,0)- NVL(DS1.Disbursementnew,0))/" & cnt & " Lastbalance, 0 CurrentBalance, " & _
                                     " (case when (NVL(OverDuePrin1.OverDueInterest1,0)-NVL(TrnPrin.RecInterest,0)) > 0 then (NVL(OverDuePrin1.OverDueInterest1,0)-" & _
                                     "NVL(TrnPrin.RecInterest,0)) else 0 end ) /" & cnt & "CurrentInterest, " & _
                                     " (case when (NVL(OverDuePrin.OverDuePrinciple,0)-NVL(TrnPrin.RecPrinciple,0)) > 0 then " & _
                                     "(NVL(OverDuePrin.OverDuePrinciple,0)-NVL(TrnPrin.RecPrinciple,0)) else 0 end )/" & cnt & _
                                     " as ODPrinciple, " & _
                                     " (case when (NVL(OverDuePrin1.OverDueInterest1,0)-NVL(TrnPrin.RecInterest,0)) > 0 then " & _
                                     "(NVL(OverDuePrin1.OverDueInterest1,0)-NVL(TrnPrin.RecInterest,0)) else 0 end )/" & cnt & " as ODInterest" & _
                                     " from accounts  a " & _
                                     " left outer Join AccountMaster AM on a.acno = AM.acno" & _
                                     " left outer Join LimitAccount LM on a.acno = LM.acno "

                            ' SecurityBasetype is joined only in the RepType 1 form, so the sb
                            ' columns may appear only in that form's select list.
                            If RepType = 1 Then
                                ' sb is matched on each LimitAccount row's SecurityBaseCode, so an
                                ' account with several limit rows can fall under several base
                                ' types.
                                strSQL = strSQL & "Left Outer Join SecurityBasetype SB on LM.SecurityBaseCode = sb.Code "
                                strSQL = strSQL & "Left Outer Join " & GetSubQueryForLang1("SecurityNature", langName) & " on LM.SecurityCode = SecurityNature.Code "
                            Else
                                strSQL = strSQL & "Left Outer Join " & GetSubQueryForLang1("SecurityNature", langName) & " on LM.SecurityCode = SecurityNature.Code "
                            End If

                            ' Unlike statement 1, there is no code filter here. An account without
                            ' a LimitAccount row stays in the result, with NULL security codes,
                            ' whenever it passes the balance and non-zero tests.
                            strSQL = strSQL & "Left Outer Join (Select Acno, NVL(Sum(ActualAmount),0) as Disbursement " & _
                                    "From DisbursementSchedule Where DisbDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & "' and '" & GetDateStringForSQL(LDate, False) & "' group by Acno) " & _
                                    "DS on DS.Acno = a.acno " & _
                                    "Left Outer Join (Select TL.Acno, NVL(Sum(RecPrinciple),0) " & _
                                    "as TrnAmount From trnloandetails TL where NVL(TL.Status,0) = 0 " & _
                                    "and TL.trnDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & "' and '" & GetDateStringForSQL(LDate, False) & "' " & _
                                    "Group By TL.Acno) Trn on Trn.Acno = A.Acno " & _
                            " left outer join (select acno,sum(principle) as LimitPrincipal from loandetails l where (select" & _
                            " Openingdate from accounts where l.acno=acno) <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -1, DBFirstMonthDate), False) & "' group by acno) LimitPrin on a.Acno = LimitPrin.AcNo " & _
                                    " Left Outer Join (Select TL.Acno, NVL(Sum(RecPrinciple),0) as OSPrinciple From trnloandetails TL where NVL(TL.Status,0) = 0 and TL.trnDate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -1, DBFirstMonthDate), False) & "' Group By TL.Acno) OSPrinc on OSPrinc.Acno = A.Acno " & _
                                   " Left Outer Join (Select TL.Acno, NVL(Sum(RecPrinciple),0) as RecPrinciple,NVL(Sum(RecInterest),0) as RecInterest From trnloandetails TL where NVL(TL.Status,0) = 0 and TL.trnDate <= '" & GetDateStringForSQL(LDate, False) & "' Group By TL.Acno) TrnPrin on TrnPrin.Acno = A.Acno " & _
                                   " left outer join (select AcNo,NVL(sum(PrincipleBreakup),0) OverDuePrinciple,NVL(sum(Interest),0) OverDueInterest from LoanRepaymentsSchedule where NVL(status,0) <> 9 and instalmentdate <= '" & GetDateStringForSQL(LDate, False) & "' group by AcNo) OverDuePrin on a.AcNo = OverDuePrin.AcNo " & _
                                    " Left Outer Join (Select Acno, NVL(Sum(ActualAmount),0) as DisbursementNew From DisbursementSchedule Where DisbDate > '" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & "' group by Acno) DS1 on DS1.Acno = a.acno " & _
                                   " left outer join (select AcNo,NVL(sum(DueInterest),0) OverDueInterest1 from trnloandetails where Trndate <= '" & GetDateStringForSQL(LDate, False) & "' group by AcNo) OverDuePrin1 on a.AcNo = OverDuePrin1.AcNo " & _
                                    " where Basetype in (4,5) and (a.Status <> 9 and a.openingdate <= '" & GetDateStringForSQL(LDate, False) & "' or (a.closingdate > '" & _
                                   GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & "' and a.Status = 9)) and  " & _
                                   "NVL((select NVL(closingbalance,0) from balances where acno=a.Acno and a.branchcode=" & mbranchcode & " and " & _
                                   "trndate='" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & "'), NVL((Select * From (select  " & _
                                   "openingbalance from balances where acno=a.acno and a.openingdate <> trndate and a.branchcode=" & mbranchcode & " and " & _
                                   "trndate>'" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & "' order by trndate)Where " & _
                                   "RowNum<=1), (select openingbalance from accounts where acno=a.acno))) < 0 " & _
                                   "and not ((NVL(LimitPrin.LimitPrincipal,0)-NVL(OSPrinc.OSPrinciple,0)) = 0 and NVL(DS.Disbursement,0) = 0 and NVL(Trn.TrnAmount,0)=0 and (NVL(OverDuePrin1.OverDueInterest1,0)-NVL(TrnPrin.RecInterest,0))=0 and (NVL(OverDuePrin.OverDuePrinciple,0)-NVL(TrnPrin.RecPrinciple,0))=0) "
                            ' RepType 1 sorts first on SecurityNature.RegDispCode, whatever the
                            ' FontType.
                            If RepType = 1 Then
                                ' After RegDispCode the rows follow base code, security code and
                                ' account number. An account's rows for different LimitAccount
                                ' entries therefore come out in security-code order.
                                strSQL = strSQL & "order by SecurityNature.RegDispCode,LM.SecurityBaseCode,LM.SecurityCode,a.acno "
                            Else
                                ' The single-level order is security base code, then security
                                ' code, then account number.
                                strSQL = strSQL & "order by LM.SecurityBaseCode,LM.SecurityCode,a.acno "
                            End If
                        Else
                            ' This is the SQL Server mirror of the historical security query. Its
                            ' select list, joins and filters must stay in step with the Oracle
                            ' text above.
                            If RepType = 1 Then
                                Select Case FontType
                                    Case 1
                                        strBalField = "Select sb.Code as Code, sb.Descr as SectorName ,SecurityNature.Code as subCode, SecurityNature.Descr as subSectorName ,"
                                        strBalField = strBalField & "SecurityNature.displaycode as subDispCode, sb.displaycode as DispCode,"

                                    Case 2
                                        strBalField = "Select sb.Code as Code, sb.RegDescr as SectorName ,SecurityNature.Code as subCode, SecurityNature.RegDescr as subSectorName ,"
                                        strBalField = strBalField & "SecurityNature.RegDispCode as subDispCode, sb.RegDispCode as DispCode,"

                                End Select

                            Else
                                strBalField = "Select SecurityNature.Code as Code, SecurityNature.Descr as SectorName ,0 as subCode, '' as subSectorName ,"
                                strBalField = strBalField & "SecurityNature.displaycode as DispCode, "
                            End If

                            strSQL = strBalField & "a.BranchCode, a.Acno, a.Name, isnull(DS.Disbursement,0)/" & cnt & "  as Disbursement , isnull(Trn.TrnAmount,0)/" & cnt & " as TrnAmount ,1 as RecNo,  "
                            strSQL = strSQL & "(isnull(LimitPrin.LimitPrincipal,0)-isnull(OSPrinc.OSPrinciple,0)- isnull(DS1.Disbursementnew,0))/" & cnt & " Lastbalance, 0 CurrentBalance, " & _
                                     " (case when (isnull(OverDuePrin1.OverDueInterest1,0)-isnull(TrnPrin.RecInterest,0)) > 0 then (isnull(OverDuePrin1.OverDueInterest1,0)-" & _
                                     "isnull(TrnPrin.RecInterest,0)) else 0 end ) /" & cnt & "CurrentInterest, " & _
                                     " (case when (isnull(OverDuePrin.OverDuePrinciple,0)-isnull(TrnPrin.RecPrinciple,0)) > 0 then " & _
                                     "(isnull(OverDuePrin.OverDuePrinciple,0)-isnull(TrnPrin.RecPrinciple,0)) else 0 end )/" & cnt & _
                                     " as ODPrinciple, " & _
                                     " (case when (isnull(OverDuePrin1.OverDueInterest1,0)-isnull(TrnPrin.RecInterest,0)) > 0 then " & _
                                     "(isnull(OverDuePrin1.OverDueInterest1,0)-isnull(TrnPrin.RecInterest,0)) else 0 end )/" & cnt & " as ODInterest" & _
                                     " from accounts  a " & _
                                     " left outer Join AccountMaster AM on a.acno = AM.acno" & _
                                     " left outer Join LimitAccount LM on a.acno = LM.acno "


                            If RepType = 1 Then
                                strSQL = strSQL & "Left Outer Join SecurityBasetype SB on LM.SecurityBaseCode = sb.Code "
                                strSQL = strSQL & "Left Outer Join " & GetSubQueryForLang1("SecurityNature", langName) & " on LM.SecurityCode = SecurityNature.Code "
                            Else
                                strSQL = strSQL & "Left Outer Join " & GetSubQueryForLang1("SecurityNature", langName) & " on LM.SecurityCode = SecurityNature.Code "
                            End If

                            ' Apart from top 1 ordered by trndate for the earliest later row and
                            ' the closingbalance alias form, this filter matches the Oracle text
                            ' clause for clause.
                            strSQL = strSQL & "Left Outer Join (Select Acno, isnull(Sum(ActualAmount),0) as Disbursement " & _
                                    "From DisbursementSchedule Where DisbDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & "' and '" & GetDateStringForSQL(LDate, False) & "' group by Acno) " & _
                                    "DS on DS.Acno = a.acno " & _
                                    "Left Outer Join (Select TL.Acno, isnull(Sum(RecPrinciple),0) " & _
                                    "as TrnAmount From trnloandetails TL where isnull(TL.Status,0) = 0 " & _
                                    "and TL.trnDate between '" & GetDateStringForSQL(DBFirstMonthDate, False) & "' and '" & GetDateStringForSQL(LDate, False) & "' " & _
                                    "Group By TL.Acno) Trn on Trn.Acno = A.Acno " & _
                            " left outer join (select acno,sum(principle) as LimitPrincipal from loandetails l where (select" & _
                            " Openingdate from accounts where l.acno=acno) <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -1, DBFirstMonthDate), False) & "' group by acno) LimitPrin on a.Acno = LimitPrin.AcNo " & _
                                    " Left Outer Join (Select TL.Acno, isnull(Sum(RecPrinciple),0) as OSPrinciple From trnloandetails TL where isnull(TL.Status,0) = 0 and TL.trnDate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -1, DBFirstMonthDate), False) & "' Group By TL.Acno) OSPrinc on OSPrinc.Acno = A.Acno " & _
                                   " Left Outer Join (Select TL.Acno, isnull(Sum(RecPrinciple),0) as RecPrinciple,isnull(Sum(RecInterest),0) as RecInterest From trnloandetails TL where isnull(TL.Status,0) = 0 and TL.trnDate <= '" & GetDateStringForSQL(LDate, False) & "' Group By TL.Acno) TrnPrin on TrnPrin.Acno = A.Acno " & _
                                   " left outer join (select AcNo,isnull(sum(PrincipleBreakup),0) OverDuePrinciple,isnull(sum(Interest),0) OverDueInterest from LoanRepaymentsSchedule where isnull(status,0) <> 9 and instalmentdate <= '" & GetDateStringForSQL(LDate, False) & "' group by AcNo) OverDuePrin on a.AcNo = OverDuePrin.AcNo " & _
                                    " Left Outer Join (Select Acno, isnull(Sum(ActualAmount),0) as DisbursementNew From DisbursementSchedule Where DisbDate > '" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & "' group by Acno) DS1 on DS1.Acno = a.acno " & _
                                   " left outer join (select AcNo,isnull(sum(DueInterest),0) OverDueInterest1 from trnloandetails where Trndate <= '" & GetDateStringForSQL(LDate, False) & "' group by AcNo) OverDuePrin1 on a.AcNo = OverDuePrin1.AcNo " & _
                                    " where Basetype in (4,5) and (a.Status <> 9 and a.openingdate <= '" & GetDateStringForSQL(LDate, False) & "' or (a.closingdate > '" & _
                                   GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & "' and a.Status = 9)) and  " & _
                                   "(select closingbalance= isnull((select isnull(closingbalance,0) from balances where acno=a.Acno and a.branchcode=" & mbranchcode & " and " & _
                                   "trndate='" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & "'), isnull((select top 1 " & _
                                   "openingbalance from balances where acno=a.acno and a.openingdate <> trndate and a.branchcode=" & mbranchcode & " and " & _
                                   "trndate>'" & GetDateStringForSQL(DateAdd(DateInterval.Month, -1, LDate), False) & "' order by trndate), (select openingbalance from accounts where acno=a.acno)))) < 0 " & _
                                   "and not ((isnull(LimitPrin.LimitPrincipal,0)-isnull(OSPrinc.OSPrinciple,0)) = 0 and isnull(DS.Disbursement,0) = 0 and isnull(Trn.TrnAmount,0)=0 and (isnull(OverDuePrin1.OverDueInterest1,0)-isnull(TrnPrin.RecInterest,0))=0 and (isnull(OverDuePrin.OverDuePrinciple,0)-isnull(TrnPrin.RecPrinciple,0))=0) "
                            If RepType = 1 Then
                                strSQL = strSQL & "order by SecurityNature.RegDispCode,LM.SecurityBaseCode,LM.SecurityCode,a.acno "
                            Else
                                strSQL = strSQL & "order by LM.SecurityBaseCode,LM.SecurityCode,a.acno "
                            End If
                        End If
                    End If
                End If
            ElseIf NRBRepNo = 4 Then
                ' RepType 0 lists each account under its code, and any other RepType sums per
                ' code. The two layouts load different report files.
                Dim repCode As Integer
                If RepType = 0 Then
                    repCode = 9197
                Else
                    repCode = 9195
                End If
                If obj.GetReport(repCode, RptFileTypeEnum.ReportFile, True) Then
                    ReportFound = True
                    ' strBal is written in terms of the alias AC, so every subquery that embeds it
                    ' must name its Accounts table ac. It is built once and placed into all three
                    ' historical column subqueries, with mbranchcode and LDate already inside the
                    ' text.
                    Dim strBal As String = ""

                    ' strBal is an account's balance as of LDate, tried in this order: the
                    ' Balances closing on exactly LDate; else the opening balance of the earliest
                    ' later Balances row; else Accounts.OpeningBalance. An account with no
                    ' Balances row on or after LDate falls back to its opening balance.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        ' Oracle applies ROWNUM before ORDER BY at the same query level. The
                        ' ordered select is therefore wrapped, and RowNum<=1 is applied outside it
                        ' to get the earliest later row. The branch test sits inside the lookups,
                        ' so for an account of another branch both Balances lookups return nothing
                        ' and only Accounts.OpeningBalance counts.
                        strBal = "NVL((select NVL(closingbalance,0) from balances" & _
                                 " where acno=AC.Acno and ac.branchcode=" & mbranchcode & " and trndate='" & _
                                 GetDateStringForSQL(LDate, False) & "'), NVL((Select * From(select openingbalance from balances" & _
                                 " where acno=AC.acno and ac.branchcode=" & mbranchcode & " and trndate>'" & _
                                 GetDateStringForSQL(LDate, False) & "' order by trndate)Where RowNum<=1), (select openingbalance from accounts" & _
                                 " where acno=ac.acno)))"
                    Else
                        ' "closingbalance = expr" is the SQL Server alias form, and top 1 with
                        ' order by trndate picks the earliest later row. The fallback order must
                        ' stay the same as in the Oracle text, because the same report binds to
                        ' either.
                        strBal = "(select closingbalance= isnull((select isnull(closingbalance,0) from balances" & _
                                " where acno=AC.Acno and ac.branchcode=" & mbranchcode & " and trndate='" & _
                               GetDateStringForSQL(LDate, False) & "'), isnull((select top 1 openingbalance from balances" & _
                                " where acno=AC.acno and ac.branchcode=" & mbranchcode & " and trndate>'" & _
                               GetDateStringForSQL(LDate, False) & "' order by trndate), (select openingbalance from accounts" & _
                               " where acno=ac.acno))))"
                    End If

                    ' In the live per-account list no account filter applies. Accounts with status
                    ' 9, or of a base type other than 2, 3 or 6, are still listed under their code
                    ' with all three columns 0. Accounts whose NrbCode has no nrbcodeMst row are
                    ' not listed.
                    If RepType = 0 Then
                        ' Reports 1 and 2 compare formatted days, but this compares whole Date
                        ' values. A time part on either argument sends the request down the
                        ' historical branch.
                        If mDate = mworkingdate Then
                            ' Fixed is DepositAmount + InterestAmount - InterestPaid -
                            ' PartWithDrawal, for example 100000 + 8000 - 5000 - 20000 = 83000.
                            ' Each account fills only the column of its base type: 3 for Currentt,
                            ' 2 for Saving, 6 for Fixed; the other two read 0. Starting from
                            ' nrbcodeMst keeps codes without accounts as rows of zeros.
                            strSQL = "  select  a.Acno,a.name,n.Id,n.COde,n.Descr," & _
                                    GetIsNullForSQL() & "(SB.Saving,0) as Saving, " & GetIsNullForSQL() & "(cu.Currentt,0) as  Currentt," & _
                                    GetIsNullForSQL() & "(FD.Fixed,0) as Fixed   from nrbcodeMst n left Outer join Accounts a on n.Id = a.NrbCode  " & _
                                     "  left outer join (select am.CLearbalance as Currentt ,nr.Id ,ac.acno from AccountMaster am ,Accounts ac,NrbCodeMst nr  " & _
                                     "  where am.acno = ac.acno and ac.status <> 9  " & _
                                     "  and ac.Basetype = 3 and  ac.NrbCode = nr.Id ) CU on cu.Id = a.Nrbcode and a.acno = cu.acno  " & _
                                     "  left outer join (select am.CLearbalance as Saving ,nr.Id ,ac.acno from AccountMaster am ,Accounts ac,NrbCodeMst nr  " & _
                                     "  where am.acno = ac.acno and ac.status <> 9  " & _
                                     "  and ac.Basetype = 2 and  ac.NrbCode = nr.Id ) SB on SB.Id = a.Nrbcode and a.acno = SB.acno  " & _
                                     "   left Outer Join (select (" & GetIsNullForSQL() & "(DepositAmount,0) +  " & GetIsNullForSQL() & "(InterestAMount,0)  -" & GetIsNullForSQL() & "(interestPaid,0) -" & GetIsNullForSQL() & "(PartWithDrawal,0) ) as Fixed ,nr.Id ,ac.acno  " & _
                                     " from DepositMaster d ,Accounts ac,NrbCodeMst nr  " & _
                                     "  where d.acno = ac.acno and ac.status <> 9  " & _
                                     "  and ac.Basetype = 6 and  ac.NrbCode = nr.Id ) FD on FD.Id = a.Nrbcode and a.acno = FD.acno  " & _
                                     "  Order by n.code "
                        Else
                            ' All three columns use the strBal balance as of LDate. Fixed accounts
                            ' are selected on DepositMaster status and DepositDate; the other two
                            ' on Accounts. Rows where all three are zero are dropped, including
                            ' codes with no accounts.
                            strSQL = "  select  a.Acno,a.name,n.Id,n.COde,n.Descr," & _
                                    GetIsNullForSQL() & "(SB.Saving,0) as Saving, " & GetIsNullForSQL() & "(cu.Currentt,0) as  Currentt," & _
                                    GetIsNullForSQL() & "(FD.Fixed,0) as Fixed   " & _
                                    " from nrbcodeMst n left Outer join Accounts a on n.Id = a.NrbCode  " & _
                                     "  left outer join (select nr.Id ,ac.acno," & strBal & " Currentt from Accounts ac,NrbCodeMst nr  " & _
                                     "  where ((ac.status <> 9 and ac.openingdate <= '" & _
                                     GetDateStringForSQL(LDate, False) & "') or (ac.closingdate > '" & GetDateStringForSQL(LDate, False) & "' and ac.status = 9)) " & _
                                     "  and ac.Basetype = 3 and  ac.NrbCode = nr.Id ) CU on cu.Id = a.Nrbcode and a.acno = cu.acno  " & _
                                     "  left outer join (select " & strBal & " Saving ,nr.Id ,ac.acno from Accounts ac,NrbCodeMst nr  " & _
                                     "  where ((ac.status <> 9 and ac.openingdate <= '" & _
                                     GetDateStringForSQL(LDate, False) & "') or (ac.closingdate > '" & GetDateStringForSQL(LDate, False) & "' and ac.status = 9)) " & _
                                     "  and ac.Basetype = 2 and  ac.NrbCode = nr.Id) SB on SB.Id = a.Nrbcode and a.acno = SB.acno   " & _
                                     "  left Outer Join (select " & strBal & " Fixed ,nr.Id ,ac.acno " & _
                                     "  from NrbCodeMst nr,Accounts ac left outer join Depositmaster D on Ac.acno = D.Acno  " & _
                                     "  where ((D.status <> 9 and D.Depositdate <= '" & _
                                     GetDateStringForSQL(LDate, False) & "') or (D.closingdate > '" & GetDateStringForSQL(LDate, False) & "' and D.status = 9)) " & _
                                     "  and ac.Basetype = 6 and  ac.NrbCode = nr.Id) FD on FD.Id = a.Nrbcode and a.acno = FD.acno " & _
                                     "  where not (" & GetIsNullForSQL() & "(SB.Saving,0) = 0 and " & GetIsNullForSQL() & "(cu.Currentt,0) =0 and " & _
                                     GetIsNullForSQL() & "(FD.Fixed,0)=0)   Order by n.code,a.Acno "
                        End If

                    Else
                        ' The live summary always takes n.COde and n.Descr, whatever the FontType;
                        ' only the historical summary switches to RegDispCode and RegDescr. Only
                        ' accounts with a status other than 9 enter its sums.
                        If mDate = mworkingdate Then
                            ' Distinct is needed because the per-code sums are joined back through
                            ' every account of the code, which would repeat the same row once per
                            ' account.
                            strSQL = "  select Distinct n.Id,n.COde,n.Descr," & _
                                     GetIsNullForSQL() & "(SB.Saving,0) as Saving, " & GetIsNullForSQL() & "(cu.Currentt,0) as  Currentt," & _
                                     GetIsNullForSQL() & "(FD.Fixed,0) as Fixed   from nrbcodeMst n left Outer join Accounts a on n.Id = a.NrbCode" & _
                                     " left outer join " & _
                                     "   (select Sum(am.CLearbalance) as Currentt ,nr.Id from AccountMaster am ,Accounts ac,NrbCodeMst nr " & _
                                     "   where am.acno = ac.acno and ac.status <> 9 " & _
                                     "   and ac.Basetype = 3 and  ac.NrbCode = nr.Id group by nr.Id )  CU on cu.Id = a.Nrbcode" & _
                                     " left outer join " & _
                                     "   (select Sum(am.CLearbalance) as Saving ,nr.Id from AccountMaster am ,Accounts ac,NrbCodeMst nr " & _
                                     "   where am.acno = ac.acno and ac.status <> 9 " & _
                                     "   and ac.Basetype = 2 and  ac.NrbCode = nr.Id group by nr.Id )  SB on SB.Id = a.Nrbcode" & _
                                     " left Outer Join " & _
                                     "  (select Sum(" & GetIsNullForSQL() & "(DepositAmount,0) +  " & GetIsNullForSQL() & "(InterestAMount,0)  -" & GetIsNullForSQL() & "(interestPaid,0) -" & GetIsNullForSQL() & "(PartWithDrawal,0) ) as Fixed ,nr.Id " & _
                                     "   from DepositMaster d ,Accounts ac,NrbCodeMst nr " & _
                                     "  where d.acno = ac.acno and ac.status <> 9 " & _
                                     "   and ac.Basetype = 6 and  ac.NrbCode = nr.Id group by nr.Id )  FD on FD.Id = a.Nrbcode " & _
                                     "  Order by n.code "
                        Else
                            ' FontType is only ever 1 or 2, so repField is always set.
                            Dim repField As String
                            ' repField opens the select list only for the historical summary; the
                            ' live summary above writes its own fixed head.
                            Select Case FontType
                                Case 1 : repField = "  select n.Id,n.COde,n.Descr, "
                                Case 2 : repField = "  select n.Id,n.RegDispCode COde,n.RegDescr Descr,"
                            End Select
                            ' Per-account balances as of LDate are summed per code. FontType 2
                            ' puts RegDispCode and RegDescr under the aliases COde and Descr, so
                            ' the same report fields bind either way.
                            strSQL = repField & "" & _
                                       "" & GetIsNullForSQL() & "(sum(SB.Saving),0) as Saving, " & GetIsNullForSQL() & "(sum(cu.Currentt),0) as  Currentt," & _
                                       "" & GetIsNullForSQL() & "(sum(FD.Fixed),0) as Fixed   from nrbcodeMst n left Outer join Accounts a on n.Id = a.NrbCode" & _
                                       " left outer join " & _
                                       "   (select " & strBal & " as Currentt ,nr.Id,ac.acno from Accounts ac,NrbCodeMst nr  " & _
                                        "  where ((ac.status <> 9 and ac.openingdate <= '" & GetDateStringForSQL(LDate, False) & "') or (ac.closingdate > '" & GetDateStringForSQL(LDate, False) & "' and ac.status = 9))" & _
                                       "   and ac.Basetype = 3 and  ac.NrbCode = nr.Id  )  CU on cu.Id = a.Nrbcode and a.acno = CU.AcNo " & _
                                       " left outer join " & _
                                       "   (select " & strBal & " as Saving ,nr.Id,ac.acno from Accounts ac,NrbCodeMst nr " & _
                                        "  where ((ac.status <> 9 and ac.openingdate <= '" & GetDateStringForSQL(LDate, False) & "') or (ac.closingdate > '" & GetDateStringForSQL(LDate, False) & "' and ac.status = 9))" & _
                                        "   and ac.Basetype = 2 and  ac.NrbCode = nr.Id ) SB on SB.Id = a.Nrbcode and a.acno = SB.AcNo " & _
                                       " left Outer Join " & _
                                       "  (select " & strBal & " as Fixed ,nr.Id,ac.acno    from NrbCodeMst nr,Accounts ac left outer join Depositmaster D on Ac.Acno = D.Acno " & _
                                       "   where ((D.status <> 9 and D.Depositdate <= '" & GetDateStringForSQL(LDate, False) & "') or (D.closingdate > '" & GetDateStringForSQL(LDate, False) & "' and D.status = 9)) " & _
                                       "  and ac.Basetype = 6 and  ac.NrbCode = nr.Id )  FD on FD.Id = a.Nrbcode and a.acno = FD.AcNo "
                            ' The group by must list the same code and description columns the
                            ' select used. FontType 1 orders by Id, FontType 2 by RegDispCode.
                            Select Case FontType
                                ' No filter drops zero rows in this summary, so every code in
                                ' nrbcodeMst is listed. A code with no qualifying account shows 0
                                ' in all three columns, because the sum of no values is NULL and
                                ' is then replaced by 0.
                                Case 1 : strSQL = strSQL & " " & _
                                                    " group by n.Id,n.COde,n.Descr Order by n.Id "
                                Case 2 : strSQL = strSQL & _
                                                    "  group by n.Id,n.RegDispCode,n.RegDescr Order by n.RegDispCode "
                            End Select

                        End If
                    End If
                End If
            ElseIf NRBRepNo = 3 Then
                ' Report 3 amounts are not divided by cnt and not restricted to mbranchcode. A
                ' deposit counts when open and dated by LDate, using DateofDeposit when present
                ' and DepositDate otherwise, or when closed after LDate.
                If obj.GetReport(10188, RptFileTypeEnum.MapPath, True) Then
                    ' RepType plays no part in the statement 3 query and changes only the section
                    ' settings later. The raw Depositamount column is reported, with nothing
                    ' subtracted for interest paid or part withdrawals as in statement 4's live
                    ' Fixed figure.
                    ReportFound = True
                    ' Tenor buckets from PeriodMonth and PeriodDays, with NULL read as 0. Days 1-7
                    ' give 7, days 8-15 give 15, and exactly 1 month or days 16-31 give 30. 1
                    ' month plus days, 2 months or exactly 3 give 90. 3 months plus days, 4-5 or
                    ' exactly 6 give 180. 6 months plus days, 7-11 or exactly 12 give 360. 12
                    ' months plus days, 13-23 or exactly 24 give 720, and anything beyond 24
                    ' months gives 750. Example: 3 months 10 days lands in 180. Zero months with
                    ' zero days, or with more than 31 days, matches no branch and leaves Days
                    ' NULL.
                    strSQL = "select Periodmonth,PeriodDays,Depositamount,DepositDate,DateofDeposit,interestrate,A.acno,A.Name, " & _
                             " Case when " & GetIsNullForSQL() & "(PeriodMonth,0)=0 and " & GetIsNullForSQL() & "(PeriodDays,0) <> 0 and " & GetIsNullForSQL() & "(PeriodDays,0) <= 7 then 7  " & _
                            " when " & GetIsNullForSQL() & "(PeriodMonth,0)=0 and " & GetIsNullForSQL() & "(PeriodDays,0) <> 0 and " & GetIsNullForSQL() & "(PeriodDays,0) between 8 and 15 then 15  " & _
                            "when ((" & GetIsNullForSQL() & "(PeriodMonth,0)=1 and " & GetIsNullForSQL() & "(PeriodDays,0) = 0) or (" & GetIsNullForSQL() & "(PeriodMonth,0)=0 and " & GetIsNullForSQL() & "(PeriodDays,0) between 16 and 31)) then 30  " & _
                            "when ((" & GetIsNullForSQL() & "(PeriodMonth,0)=1 and " & GetIsNullForSQL() & "(PeriodDays,0) <> 0) or (" & GetIsNullForSQL() & "(PeriodMonth,0)=2) or (" & GetIsNullForSQL() & "(PeriodMonth,0)=3 and " & GetIsNullForSQL() & "(PeriodDays,0)=0)) then 90  " & _
                            "when ((" & GetIsNullForSQL() & "(PeriodMonth,0)=3 and " & GetIsNullForSQL() & "(PeriodDays,0) <> 0) or (" & GetIsNullForSQL() & "(PeriodMonth,0) between 4 and 5) or (" & GetIsNullForSQL() & "(PeriodMonth,0)=6 and " & GetIsNullForSQL() & "(PeriodDays,0)=0)) then 180  " & _
                            "when ((" & GetIsNullForSQL() & "(PeriodMonth,0)=6 and " & GetIsNullForSQL() & "(PeriodDays,0) <> 0) or (" & GetIsNullForSQL() & "(PeriodMonth,0) between 7 and 11) or (" & GetIsNullForSQL() & "(PeriodMonth,0)=12 and " & GetIsNullForSQL() & "(PeriodDays,0)=0)) then 360  " & _
                            "when ((" & GetIsNullForSQL() & "(PeriodMonth,0)=12 and " & GetIsNullForSQL() & "(PeriodDays,0) <> 0) or (" & GetIsNullForSQL() & "(PeriodMonth,0) between 13 and 23) or (" & GetIsNullForSQL() & "(PeriodMonth,0)=24 and " & GetIsNullForSQL() & "(PeriodDays,0)=0)) then 720  " & _
                            "when ((" & GetIsNullForSQL() & "(PeriodMonth,0)=24 and " & GetIsNullForSQL() & "(PeriodDays,0) <> 0) or (" & GetIsNullForSQL() & "(PeriodMonth,0) > 24)) then 750 end Days  from Accounts a,depositmaster D where A.Acno = D.Acno " & _
                            " and (d.Status <> 9 and (case when DateofDeposit is null then DepositDate else DateofDeposit end) <= '" & _
                            GetDateStringForSQL(LDate, False) & "' or (d.closingdate > '" & GetDateStringForSQL(LDate, False) & "' and d.Status = 9)) order by d.acno "
                End If
            ElseIf NRBRepNo = 5 Then
                ' Statement 5 has a single query form whatever RepType is passed, and its section
                ' settings do not depend on RepType either.
                If obj.GetReport(9198, RptFileTypeEnum.ReportFile, True) Then
                    ' The customer table is joined by a comma after the last outer join, and the
                    ' where clause matches a.Customernumber to C.Code. An account without a
                    ' matching customer row is therefore dropped.
                    ReportFound = True

                    ' Only the Sector and DispCode sources change with FontType; the aliases stay
                    ' fixed for the report fields.
                    If FontType = 1 Then
                        ' The description alias here is Sector, not the SectorName used by
                        ' statements 1 and 2, so the statement 5 report fields bind to Sector.
                        strBalField = "Select subpurpose.Code as Code, subpurpose.Descr as Sector ,0 as subCode, '' as subSectorName ,subpurpose.displaycode as DispCode,"
                    Else
                        ' Under FontType 2 only Sector and DispCode switch to RegDescr and
                        ' RegDispCode; Code stays the subpurpose code.
                        strBalField = "Select subpurpose.Code as Code, subpurpose.RegDescr as Sector ,0 as subCode, '' as subSectorName ,subpurpose.RegDispCode as DispCode,"
                    End If


                    ' Interest and ODInterest are the same floored expression, so both columns
                    ' always hold the same value. For example, 50000 due interest with 30000
                    ' received and cnt 1000 shows 20 in each. The two dialect texts differ in the
                    ' balance lookup and in how LDate is formatted inside TrnPrin and OverDuePrin.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        ' A borrower group qualifies when any of its live accounts has summed
                        ' LoanDetails principal of at least 5000000. The threshold is in raw
                        ' units, so cnt does not change it. Every subpurpose-coded loan of a
                        ' qualifying group is listed, not only the large account. A customer with
                        ' a NULL groupno never matches IN, so it is left out even when its own
                        ' loans pass the threshold.
                        strSQL = strBalField & " a.BranchCode, a.Acno, a.Name, " & _
                             " 1 as RecNo, " & _
                             GetIsNullForSQL() & "(LM.LimitPrincipal,0)/" & cnt & " TotalPrinciple," & _
                             "(case when " & GetIsNullForSQL() & "(TrnPrin.RecPrinciple,0) > " & GetIsNullForSQL() & "(OverDuePrin.OverDuePrinciple,0) then (" & GetIsNullForSQL() & "(LM.LimitPrincipal,0)-" & GetIsNullForSQL() & "(TrnPrin.RecPrinciple,0)) else " & _
                             " (" & GetIsNullForSQL() & "(LM.LimitPrincipal,0)-" & GetIsNullForSQL() & "(OverDuePrin.OverDuePrinciple,0)) end)/" & cnt & " Principle, " & _
                             " (case when (" & GetIsNullForSQL() & "(TrnPrin.OverDueInterest1,0)-" & GetIsNullForSQL() & "(TrnPrin.RecInterest,0)) > 0 then (" & _
                             "" & GetIsNullForSQL() & "(TrnPrin.OverDueInterest1,0)-" & GetIsNullForSQL() & "(TrnPrin.RecInterest,0)) else 0 end)/" & cnt & " as Interest, " & _
                             " (case when (" & GetIsNullForSQL() & "(OverDuePrin.OverDuePrinciple,0)-" & GetIsNullForSQL() & "(TrnPrin.RecPrinciple,0)) > 0 then (" & _
                             "" & GetIsNullForSQL() & "(OverDuePrin.OverDuePrinciple,0)-" & GetIsNullForSQL() & "(TrnPrin.RecPrinciple,0)) else 0 end)/" & cnt & _
                             " as ODPrinciple,(case when (" & GetIsNullForSQL() & "(TrnPrin.OverDueInterest1,0)-" & GetIsNullForSQL() & "(TrnPrin.RecInterest,0)) > 0 then (" & _
                             "" & GetIsNullForSQL() & "(TrnPrin.OverDueInterest1,0)-" & GetIsNullForSQL() & "(TrnPrin.RecInterest,0)) else 0 end)/" & cnt & _
                             " as ODInterest " & _
                             " from accounts  a " & _
                             " left outer Join AccountMaster AM on a.acno = AM.acno" & _
                             " left outer Join AccountCodes acs on a.acno = acs.acno " & _
                             " Left Outer Join " & GetSubQueryForLang1("subpurpose", langName) & " on acs.subpurpose = subpurpose.Code " & _
                             " left outer join (Select acno,sum(" & GetIsNullForSQL() & "(principle,0)) as LimitPrincipal from loandetails group by acno) LM on a.Acno = LM.AcNo " & _
                             " Left Outer Join (Select TL.Acno, " & GetIsNullForSQL() & "(Sum(RecPrinciple),0) as RecPrinciple," & GetIsNullForSQL() & "(Sum(RecInterest),0) as RecInterest," & GetIsNullForSQL() & "(sum(DueInterest),0) OverDueInterest1 From trnloandetails TL where " & GetIsNullForSQL() & "(TL.Status,0) = 0 and TL.trnDate <= '" & GetDateStringForSQL(LDate, False) & "' Group By TL.Acno) TrnPrin on TrnPrin.Acno = A.Acno  " & _
                             " left outer join (select AcNo," & GetIsNullForSQL() & "(sum(PrincipleBreakup),0) OverDuePrinciple," & GetIsNullForSQL() & "(sum(Interest),0) OverDueInterest from LoanRepaymentsSchedule where " & GetIsNullForSQL() & "(status,0) <> 9 and instalmentdate <= '" & GetDateStringForSQL(LDate, False) & "' group by AcNo) OverDuePrin on a.AcNo = OverDuePrin.AcNo ,customer c " & _
                             " where a.Basetype in (4,5) and a.Customernumber = C.Code " & _
                             " and (a.status <> 9 and a.openingdate <= '" & GetDateStringForSQL(LDate, False) & "' or (a.closingdate > '" & GetDateStringForSQL(LDate, False) & "' and a.status = 9)) and " & _
                             "" & GetIsNullForSQL() & "(Acs.subpurpose,0)<>0 " & _
                             " and c.groupno in (Select C.groupno from accounts a, Customer c, " & _
                             " (Select acno,sum(" & GetIsNullForSQL() & "(principle,0)) as LimitPrincipal from loandetails group by acno) l " & _
                             " where(a.acno = l.acno And L.LimitPrincipal >= 5000000 And a.Customernumber = c.code) " & _
                             " and (a.status <> 9 and a.openingdate <= '" & GetDateStringForSQL(LDate, False) & "' or (a.closingdate > '" & GetDateStringForSQL(LDate, False) & "' and a.status = 9)) ) " & _
                             " and " & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(closingbalance,0) from balances where acno=a.Acno and branchcode=" & mbranchcode & " and trndate='" & GetDateStringForSQL(LDate, False) & "'), " & GetIsNullForSQL() & "((Select * From (select openingbalance from balances where acno=a.acno and branchcode=" & mbranchcode & " and trndate>'" & GetDateStringForSQL(LDate, False) & "' order by trndate)Where RowNum<=1), (select openingbalance from accounts where acno=a.acno))) < 0 order by a.name  "
                    Else
                        ' Principle is sanctioned principal less the larger of principal recovered
                        ' and instalment principal due by LDate. Example: 6000000 sanctioned with
                        ' 1000000 due gives 4800000 when 1200000 was recovered, and 5000000 when
                        ' 800000 was recovered. TotalPrinciple sums all LoanDetails principal with
                        ' no date limit. The balance test here uses LDate itself.
                        strSQL = strBalField & " a.BranchCode, a.Acno, a.Name, " & _
                          " 1 as RecNo, " & _
                          GetIsNullForSQL() & "(LM.LimitPrincipal,0)/" & cnt & " TotalPrinciple," & _
                          "(case when " & GetIsNullForSQL() & "(TrnPrin.RecPrinciple,0) > " & GetIsNullForSQL() & "(OverDuePrin.OverDuePrinciple,0) then (" & GetIsNullForSQL() & "(LM.LimitPrincipal,0)-" & GetIsNullForSQL() & "(TrnPrin.RecPrinciple,0)) else " & _
                          " (" & GetIsNullForSQL() & "(LM.LimitPrincipal,0)-" & GetIsNullForSQL() & "(OverDuePrin.OverDuePrinciple,0)) end)/" & cnt & " Principle, " & _
                          " (case when (" & GetIsNullForSQL() & "(TrnPrin.OverDueInterest1,0)-" & GetIsNullForSQL() & "(TrnPrin.RecInterest,0)) > 0 then (" & _
                          "" & GetIsNullForSQL() & "(TrnPrin.OverDueInterest1,0)-" & GetIsNullForSQL() & "(TrnPrin.RecInterest,0)) else 0 end)/" & cnt & " as Interest, " & _
                          " (case when (" & GetIsNullForSQL() & "(OverDuePrin.OverDuePrinciple,0)-" & GetIsNullForSQL() & "(TrnPrin.RecPrinciple,0)) > 0 then (" & _
                          "" & GetIsNullForSQL() & "(OverDuePrin.OverDuePrinciple,0)-" & GetIsNullForSQL() & "(TrnPrin.RecPrinciple,0)) else 0 end)/" & cnt & _
                          " as ODPrinciple,(case when (" & GetIsNullForSQL() & "(TrnPrin.OverDueInterest1,0)-" & GetIsNullForSQL() & "(TrnPrin.RecInterest,0)) > 0 then (" & _
                          "" & GetIsNullForSQL() & "(TrnPrin.OverDueInterest1,0)-" & GetIsNullForSQL() & "(TrnPrin.RecInterest,0)) else 0 end)/" & cnt & _
                          " as ODInterest " & _
                          " from accounts  a " & _
                          " left outer Join AccountMaster AM on a.acno = AM.acno" & _
                          " left outer Join AccountCodes acs on a.acno = acs.acno " & _
                          " Left Outer Join " & GetSubQueryForLang1("subpurpose", langName) & " on acs.subpurpose = subpurpose.Code " & _
                          " left outer join (Select acno,sum(" & GetIsNullForSQL() & "(principle,0)) as LimitPrincipal from loandetails group by acno) LM on a.Acno = LM.AcNo " & _
                          " Left Outer Join (Select TL.Acno, " & GetIsNullForSQL() & "(Sum(RecPrinciple),0) as RecPrinciple," & GetIsNullForSQL() & "(Sum(RecInterest),0) as RecInterest," & GetIsNullForSQL() & "(sum(DueInterest),0) OverDueInterest1 From trnloandetails TL where " & GetIsNullForSQL() & "(TL.Status,0) = 0 and TL.trnDate <= '" & LDate.ToString(SQLDATEFORMAT(False)) & "' Group By TL.Acno) TrnPrin on TrnPrin.Acno = A.Acno  " & _
                          " left outer join (select AcNo," & GetIsNullForSQL() & "(sum(PrincipleBreakup),0) OverDuePrinciple," & GetIsNullForSQL() & "(sum(Interest),0) OverDueInterest from LoanRepaymentsSchedule where " & GetIsNullForSQL() & "(status,0) <> 9 and instalmentdate <= '" & LDate.ToString(SQLDATEFORMAT(False)) & "' group by AcNo) OverDuePrin on a.AcNo = OverDuePrin.AcNo ,customer c " & _
                          " where a.Basetype in (4,5) and a.Customernumber = C.Code " & _
                          " and (a.status <> 9 and a.openingdate <= '" & GetDateStringForSQL(LDate, False) & "' or (a.closingdate > '" & GetDateStringForSQL(LDate, False) & "' and a.status = 9)) and " & _
                          "" & GetIsNullForSQL() & "(Acs.subpurpose,0)<>0 " & _
                          " and c.groupno in (Select C.groupno from accounts a, Customer c, " & _
                          " (Select acno,sum(" & GetIsNullForSQL() & "(principle,0)) as LimitPrincipal from loandetails group by acno) l " & _
                          " where(a.acno = l.acno And L.LimitPrincipal >= 5000000 And a.Customernumber = c.code) " & _
                          " and (a.status <> 9 and a.openingdate <= '" & GetDateStringForSQL(LDate, False) & "' or (a.closingdate > '" & GetDateStringForSQL(LDate, False) & "' and a.status = 9)) ) " & _
                          " and (select closingbalance= " & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(closingbalance,0) from balances where acno=a.Acno and branchcode=" & mbranchcode & " and trndate='" & GetDateStringForSQL(LDate, False) & "'), " & GetIsNullForSQL() & "((select top 1 openingbalance from balances where acno=a.acno and branchcode=" & mbranchcode & " and trndate>'" & GetDateStringForSQL(LDate, False) & "' order by trndate), (select openingbalance from accounts where acno=a.acno)))) < 0 order by a.name  "
                    End If

                End If

            ElseIf NRBRepNo = 6 Then
                ' The purpose join carries no filter, so a loan with no purpose code is still
                ' listed. Its NULL code sorts last on Oracle and first on SQL Server.
                If obj.GetReport(10113, RptFileTypeEnum.ReportFile, True) Then
                    ' LoanDetails LD is joined row by row, so an account with several LoanDetails
                    ' rows appears once per row. Each row repeats the summed principal and
                    ' recoveries but uses its own LoanMaturityDate. A NULL maturity fails every
                    ' bucket test, so all five bucket columns show 0 while LoanAmount still
                    ' carries the outstanding amount.
                    ReportFound = True
                    ' The Sector and DisplayCode aliases are the same for both fonts, so the
                    ' report fields bind either way.
                    If FontType = 1 Then
                        ' Sector and DisplayCode come through AccountCodes, so both are NULL for
                        ' an account without an AccountCodes row or with an unmatched purpose.
                        strBalField = " Select Purpose.Descr as Sector,Purpose.DisplayCode,"

                    Else
                        strBalField = " Select Purpose.RegDescr as Sector,Purpose.RegDispCode DisplayCode,"

                    End If

                    ' Bucket boundaries, traced: maturity on LDate itself gives a difference of 0
                    ' and falls in OverDueUpTo3, not NotOverDue; 179 days falls in OverDueUpTo6,
                    ' 180 in OverDueUpTo1 and 365 in OverDueUpTo12. LoanFranctionAmt leaves DS1
                    ' out. Principal 1000000, recoveries 400000 and a later disbursement of 100000
                    ' with cnt 1000 give LoanAmount 500 and LoanFranctionAmt 0.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        ' Outstanding is LoanDetails principal, less principal recovered on
                        ' transactions whose status is not 9 up to LDate, less disbursements dated
                        ' after LDate. Only base type 5 accounts of mbranchcode count, and only
                        ' when principal less recoveries is above zero and the balance at LDate is
                        ' below zero. Buckets are counted in days past maturity at LDate with
                        ' inclusive lower bounds. A maturity 100 days back lands in OverDueUpTo6,
                        ' exactly 90 days also goes there, and a maturity after LDate goes to
                        ' NotOverDue. LoanFranctionAmt is the remainder left after dividing by
                        ' cnt: 1234567 with cnt 1000 gives 567, and with cnt 1 it is always 0.
                        strSQL = strBalField & "M.Acno, M.Name,LM.LimitPrinciple,LTRN.TrnPrinciple,(" & _
                        "" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0)-" & GetIsNullForSQL() & "(DS1.DisbursementNew,0))/" & cnt & " as LoanAmount," & _
                            "MOD(" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0)," & cnt & ") as LoanFranctionAmt,LD.LoanMaturityDate," & _
                            "(Case " & _
                            "when LoanMaturityDate > '" & GetDateStringForSQL(LDate, False) & "' then (" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0)-" & GetIsNullForSQL() & "(DS1.DisbursementNew,0)) Else 0 end)/" & cnt & " as NotOverDue," & _
                            "to_Date('" & GetDateStringForSQL(LDate, False) & "') - to_Date(LoanMaturityDate)," & _
                            "(Case " & _
                            "when abs(to_date('" & GetDateStringForSQL(LDate, False) & "')- to_date(LoanMaturityDate)) < 90 and LoanMaturityDate <= '" & GetDateStringForSQL(LDate, False) & "' then (" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0)-" & GetIsNullForSQL() & "(DS1.DisbursementNew,0)) Else 0 end)/" & cnt & " as OverDueUpTo3," & _
                            "  (Case " & _
                            "when abs(to_date( '" & GetDateStringForSQL(LDate, False) & "')-to_Date(LoanMaturityDate)) >= 90 and LoanMaturityDate <= '" & GetDateStringForSQL(LDate, False) & "' and abs(to_Date('" & GetDateStringForSQL(LDate, False) & "') - to_Date(LoanMaturityDate)) < 180 then (" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0)-" & GetIsNullForSQL() & "(DS1.DisbursementNew,0)) Else 0 end) /" & cnt & " as OverDueUpTo6," & _
                            "  (Case " & _
                            "when abs(to_date( '" & GetDateStringForSQL(LDate, False) & "')- to_Date(LoanMaturityDate)) >= 180 and LoanMaturityDate <= '" & GetDateStringForSQL(LDate, False) & "' and abs(to_Date('" & GetDateStringForSQL(LDate, False) & "') - to_Date(LoanMaturityDate)) < 365 then (" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0)-" & GetIsNullForSQL() & "(DS1.DisbursementNew,0)) Else 0 end) /" & cnt & " as OverDueUpTo1," & _
                            "  (Case " & _
                            "when abs(to_date( '" & GetDateStringForSQL(LDate, False) & "')- to_Date(LoanMaturityDate)) >= 365 and LoanMaturityDate <= '" & GetDateStringForSQL(LDate, False) & "' then (" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0)-" & GetIsNullForSQL() & "(DS1.DisbursementNew,0)) Else 0 end) /" & cnt & " as OverDueUpTo12 " & _
                            " From Accounts M Left Outer Join AccountCodes acs on acs.acno = M.Acno  Left Outer Join " & _
                            GetSubQueryForLang1("purpose", langName) & " on acs.Purpose = purpose.Code  " & _
                            " left outer join (Select acno,sum(" & GetIsNullForSQL() & "(principle,0)) as LimitPrinciple from loandetails group by acno) LM on M.Acno = LM.AcNo " & _
                            " Left Outer Join (Select Acno, " & GetIsNullForSQL() & "(sum(ActualAmount),0) as DisbursementNew From DisbursementSchedule Where DisbDate >  '" & GetDateStringForSQL(LDate, False) & "'  group by Acno) DS1 on DS1.Acno = m.acno " & _
                            " left outer join (select AcNo," & GetIsNullForSQL() & "(sum(RecPrinciple),0) TrnPrinciple from TrnLoanDetails where " & GetIsNullForSQL() & "(status,0) <> 9 and trndate <= '" & GetDateStringForSQL(LDate, False) & "' group by AcNo) LTRN on M.AcNo = LTRN.AcNo, LoanDetails LD " & _
                            " Where M.Acno = LD.Acno and M.Basetype = 5 and M.branchcode = " & mbranchcode & " And (" & GetIsNullForSQL() & "(M.Status,0) <> 9 and M.openingdate <= '" & GetDateStringForSQL(LDate, False) & "' or (" & GetIsNullForSQL() & "(M.Status,0) =9 and M.ClosingDate > '" & GetDateStringForSQL(LDate, False) & "')) and (" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0)) > 0  and " & _
                            GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(closingbalance,0) from balances where acno=LD.Acno and branchcode=" & mbranchcode & " and trndate='" & GetDateStringForSQL(LDate, False) & "'), " & GetIsNullForSQL() & "((Select * from (select " & _
                            " openingbalance from balances where acno=LD.acno and branchcode=" & mbranchcode & " and trndate>'" & GetDateStringForSQL(LDate, False) & "' order by trndate) Where RowNum<=1)," & _
                            " (select openingbalance from accounts where acno=LD.acno))) < 0 order by purpose.Code,M.Acno "
                    Else
                        ' Datediff(Day, LDate, LoanMaturityDate) is maturity minus LDate. Because
                        ' every bucket applies abs() together with maturity on or before LDate,
                        ' the direction does not matter there.
                        strSQL = strBalField & "M.Acno, M.Name,LM.LimitPrinciple,LTRN.TrnPrinciple,(" & _
                        "" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0)-" & GetIsNullForSQL() & "(DS1.DisbursementNew,0))/" & cnt & " as LoanAmount," & _
                            "(" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0))%" & cnt & " as LoanFranctionAmt,LD.LoanMaturityDate," & _
                            "(Case " & _
                            "when LoanMaturityDate > '" & GetDateStringForSQL(LDate, False) & "' then (" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0)-" & GetIsNullForSQL() & "(DS1.DisbursementNew,0)) Else 0 end)/" & cnt & " as NotOverDue," & _
                            "Datediff(Day,'" & GetDateStringForSQL(LDate, False) & "',LoanMaturityDate)," & _
                            "(Case " & _
                            "when abs(Datediff(Day, '" & GetDateStringForSQL(LDate, False) & "',LoanMaturityDate)) < 90 and LoanMaturityDate <= '" & GetDateStringForSQL(LDate, False) & "' then (" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0)-" & GetIsNullForSQL() & "(DS1.DisbursementNew,0)) Else 0 end)/" & cnt & " as OverDueUpTo3," & _
                            "  (Case " & _
                            "when abs(Datediff(Day, '" & GetDateStringForSQL(LDate, False) & "',LoanMaturityDate)) >= 90 and LoanMaturityDate <= '" & GetDateStringForSQL(LDate, False) & "' and abs(Datediff(Day, '" & GetDateStringForSQL(LDate, False) & "',LoanMaturityDate)) < 180 then (" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0)-" & GetIsNullForSQL() & "(DS1.DisbursementNew,0)) Else 0 end) /" & cnt & " as OverDueUpTo6," & _
                            "  (Case " & _
                            "when abs(Datediff(Day, '" & GetDateStringForSQL(LDate, False) & "',LoanMaturityDate)) >= 180 and LoanMaturityDate <= '" & GetDateStringForSQL(LDate, False) & "' and abs(Datediff(Day, '" & GetDateStringForSQL(LDate, False) & "',LoanMaturityDate)) < 365 then (" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0)-" & GetIsNullForSQL() & "(DS1.DisbursementNew,0)) Else 0 end) /" & cnt & " as OverDueUpTo1," & _
                            "  (Case " & _
                            "when abs(Datediff(Day, '" & GetDateStringForSQL(LDate, False) & "',LoanMaturityDate)) >= 365 and LoanMaturityDate <= '" & GetDateStringForSQL(LDate, False) & "' then (" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0)-" & GetIsNullForSQL() & "(DS1.DisbursementNew,0)) Else 0 end) /" & cnt & " as OverDueUpTo12 " & _
                            " From Accounts M Left Outer Join AccountCodes acs on acs.acno = M.Acno  Left Outer Join " & _
                            GetSubQueryForLang1("purpose", langName) & " on acs.Purpose = purpose.Code  " & _
                            " left outer join (Select acno,sum(" & GetIsNullForSQL() & "(principle,0)) as LimitPrinciple from loandetails group by acno) LM on M.Acno = LM.AcNo " & _
                            " Left Outer Join (Select Acno, " & GetIsNullForSQL() & "(sum(ActualAmount),0) as DisbursementNew From DisbursementSchedule Where DisbDate >  '" & GetDateStringForSQL(LDate, False) & "'  group by Acno) DS1 on DS1.Acno = m.acno " & _
                            " left outer join (select AcNo," & GetIsNullForSQL() & "(sum(RecPrinciple),0) TrnPrinciple from TrnLoanDetails where " & GetIsNullForSQL() & "(status,0) <> 9 and trndate <= '" & GetDateStringForSQL(LDate, False) & "' group by AcNo) LTRN on M.AcNo = LTRN.AcNo, LoanDetails LD " & _
                            " Where M.Acno = LD.Acno and M.Basetype = 5 and M.branchcode = " & mbranchcode & " And (" & GetIsNullForSQL() & "(M.Status,0) <> 9 and M.openingdate <= '" & GetDateStringForSQL(LDate, False) & "' or (" & GetIsNullForSQL() & "(M.Status,0) =9 and M.ClosingDate > '" & GetDateStringForSQL(LDate, False) & "')) and (" & GetIsNullForSQL() & "(LM.LimitPrinciple,0)-" & GetIsNullForSQL() & "(LTRN.TrnPrinciple,0)) > 0  and (select closingbalance= " & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(closingbalance,0) from balances where acno=LD.Acno and branchcode=" & mbranchcode & " and trndate='" & GetDateStringForSQL(LDate, False) & "'), " & GetIsNullForSQL() & "((select top 1 " & _
                            "openingbalance from balances where acno=LD.acno and branchcode=" & mbranchcode & " and trndate>'" & GetDateStringForSQL(LDate, False) & "' order by trndate), (select openingbalance from accounts where acno=LD.acno)))) < 0 order by purpose.Code,M.Acno "
                    End If

                End If
            End If


            ' The query is logged only after OpenDataTable returns. A failing query goes straight
            ' to the Catch and is not logged here.
            If ReportFound Then
                ' OpenDataTable replaces the empty starting table with the fetched rows.
                dtGen = OpenDataTable(strSQL, "", True)
                AddToLog("GetNRBData", strSQL)
            End If


            ' When ReportFound is False, dtGen is still the empty table from its declaration. An
            ' unknown NRBRepNo or a report file that fails to load therefore also ends here, with
            ' blnData False and Nothing returned.
            If dtGen.Rows.Count = 0 Then
                ' blnData is False here both when the query returned no rows and when no query
                ' ran, so the caller cannot tell the two cases apart from the result.
                blnData = False
                Return Nothing
            End If

            ' Sections and text objects are looked up by name, so each name must exist in the
            ' loaded report file or the lookup throws. RepType 1 suppresses the detail section,
            ' leaving only group headers and the footers enabled per report.
            Select Case NRBRepNo
                Case 1
                    If RepType = 1 Then
                        obj.m_Report.ReportDefinition.Sections.Item("DetailSection1").SectionFormat.EnableSuppress = True
                        obj.m_Report.ReportDefinition.Sections.Item("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                        obj.m_Report.ReportDefinition.Sections.Item("GroupFooterSection1").SectionFormat.EnableSuppress = True
                        obj.m_Report.ReportDefinition.Sections.Item("GroupHeaderSection2").SectionFormat.EnableSuppress = False
                        obj.m_Report.ReportDefinition.Sections.Item("GroupFooterSection2").SectionFormat.EnableSuppress = True

                    Else
                        ' In the detail form only the first group's sections are set.
                        ' GroupHeaderSection2 and GroupFooterSection2 are not touched, so they
                        ' keep the suppression saved in the report file.
                        obj.m_Report.ReportDefinition.Sections.Item("DetailSection1").SectionFormat.EnableSuppress = False
                        obj.m_Report.ReportDefinition.Sections.Item("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                        obj.m_Report.ReportDefinition.Sections.Item("GroupFooterSection1").SectionFormat.EnableSuppress = True
                    End If
                    ' Only reports 1 and 2 set txtTitle, taking it from RepTitle.
                    CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RepTitle
                    CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RptTitle
                    CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtFormName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FormName
                ' Statement 2 differs from statement 1 only in showing GroupFooterSection1 under
                ' RepType 1.
                Case 2
                    If RepType = 1 Then
                        obj.m_Report.ReportDefinition.Sections.Item("DetailSection1").SectionFormat.EnableSuppress = True
                        obj.m_Report.ReportDefinition.Sections.Item("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                        obj.m_Report.ReportDefinition.Sections.Item("GroupFooterSection1").SectionFormat.EnableSuppress = False
                        obj.m_Report.ReportDefinition.Sections.Item("GroupHeaderSection2").SectionFormat.EnableSuppress = False
                        obj.m_Report.ReportDefinition.Sections.Item("GroupFooterSection2").SectionFormat.EnableSuppress = True
                    Else
                        obj.m_Report.ReportDefinition.Sections.Item("DetailSection1").SectionFormat.EnableSuppress = False
                        obj.m_Report.ReportDefinition.Sections.Item("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                        obj.m_Report.ReportDefinition.Sections.Item("GroupFooterSection1").SectionFormat.EnableSuppress = True
                    End If
                    CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RepTitle
                    CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RptTitle
                    CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtFormName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FormName
                ' Statement 3 is the only statement that shows GroupFooterSection2 under RepType
                ' 1.
                Case 3
                    If RepType = 1 Then
                        obj.m_Report.ReportDefinition.Sections.Item("DetailSection1").SectionFormat.EnableSuppress = True
                        obj.m_Report.ReportDefinition.Sections.Item("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                        obj.m_Report.ReportDefinition.Sections.Item("GroupFooterSection1").SectionFormat.EnableSuppress = False
                        obj.m_Report.ReportDefinition.Sections.Item("GroupHeaderSection2").SectionFormat.EnableSuppress = False
                        obj.m_Report.ReportDefinition.Sections.Item("GroupFooterSection2").SectionFormat.EnableSuppress = False
                    Else
                        ' For statement 3 in detail form only DetailSection1 and
                        ' GroupHeaderSection1 are set; both footers keep their saved state.
                        obj.m_Report.ReportDefinition.Sections.Item("DetailSection1").SectionFormat.EnableSuppress = False
                        obj.m_Report.ReportDefinition.Sections.Item("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                    End If
                    CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RptTitle
                    CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtFormName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FormName
                ' Statement 4 sets no sections. Its layout comes from the report file chosen by
                ' repCode together with the FDetSum formula.
                Case 4
                    ' The report formula FDetSum receives "0" or "1" from RepType to switch
                    ' between its layouts.
                    obj.m_Report.DataDefinition.FormulaFields.Item("FDetSum").Text = CStr(RepType)
                    CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RptTitle
                    CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtFormName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FormName
                ' Statement 5 changes no sections for any RepType, so its layout is the one saved
                ' in report 9198.
                Case 5
                    CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RptTitle
                    CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtFormName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FormName
                ' Under RepType 1, statement 6 hides the detail and shows the first group's header
                ' and footer; it has no setting for a second group.
                Case 6
                    If RepType = 1 Then
                        obj.m_Report.ReportDefinition.Sections.Item("DetailSection1").SectionFormat.EnableSuppress = True
                        obj.m_Report.ReportDefinition.Sections.Item("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                        obj.m_Report.ReportDefinition.Sections.Item("GroupFooterSection1").SectionFormat.EnableSuppress = False
                    Else
                        obj.m_Report.ReportDefinition.Sections.Item("DetailSection1").SectionFormat.EnableSuppress = False
                        obj.m_Report.ReportDefinition.Sections.Item("GroupHeaderSection1").SectionFormat.EnableSuppress = False
                    End If
                    CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RptTitle
                    CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtFormName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = FormName
            End Select
            ' These three header objects are set for every report, so every report file loaded
            ' here must contain them.
            CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            ' txtSubHead shows StatMonthYear as prepared on whichever date path ran.
            CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtSubHead"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = StatMonthYear
            ' Example: a user text of ops and terminal 12 give "UserID : ops / 12".
            CType(obj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = _
                                            "UserID : " & userid & " / " & terminalid
            ' Every tenor bucket gets at least one row, so the report lists all eight even when no
            ' deposit falls in one. A padded row carries only Days and a Depositamount of 0. This
            ' runs after the empty check, so a month with no deposits at all still returns
            ' Nothing.
            If NRBRepNo = 3 Then
                ' rows receives the matches of each bucket test in turn.
                Dim rows As DataRow()
                Dim Row7, Row15, Row30, Row90, Row180, Row360, Row720, Row750 As DataRow
                ' "Days=" & 7 builds the filter text Days=7 for DataTable.Select. Rows whose Days
                ' is NULL never match any bucket test.
                rows = dtGen.Select("Days=" & 7)

                If rows.Length = 0 Then
                    ' NewRow gives a row with the table's columns, all DBNull, that is not yet
                    ' part of the table; only the Rows.Add call adds it.
                    Row7 = dtGen.NewRow
                    Row7("Depositamount") = 0
                    Row7("Days") = 7
                    ' Added rows go to the end of the table, after the fetched rows that the query
                    ' sorted by acno.
                    dtGen.Rows.Add(Row7)
                End If
                ' Clearing rows only resets it before the next Select reassigns it.
                rows = Nothing

                ' Each later test also sees rows added by earlier ones. A padded row holds only
                ' its own Days value, so it can never satisfy a different bucket's test.
                rows = dtGen.Select("Days=" & 15)
                If rows.Length = 0 Then
                    Row15 = dtGen.NewRow
                    Row15("Depositamount") = 0
                    Row15("Days") = 15
                    dtGen.Rows.Add(Row15)

                End If
                rows = Nothing

                rows = dtGen.Select("Days=" & 30)
                If rows.Length = 0 Then
                    Row30 = dtGen.NewRow
                    Row30("Depositamount") = 0
                    Row30("Days") = 30
                    dtGen.Rows.Add(Row30)

                End If
                rows = Nothing


                rows = dtGen.Select("Days=" & 90)
                If rows.Length = 0 Then
                    Row90 = dtGen.NewRow
                    Row90("Depositamount") = 0
                    Row90("Days") = 90
                    dtGen.Rows.Add(Row90)

                End If
                rows = Nothing

                ' The eight values padded here are exactly the values the query's Days CASE can
                ' return, so each padded row matches a bucket the query itself produces.
                rows = dtGen.Select("Days=" & 180)
                If rows.Length = 0 Then
                    Row180 = dtGen.NewRow
                    Row180("Depositamount") = 0
                    Row180("Days") = 180
                    dtGen.Rows.Add(Row180)

                End If
                rows = Nothing

                rows = dtGen.Select("Days=" & 360)
                If rows.Length = 0 Then
                    Row360 = dtGen.NewRow
                    Row360("Depositamount") = 0
                    Row360("Days") = 360
                    dtGen.Rows.Add(Row360)

                End If
                rows = Nothing

                rows = dtGen.Select("Days=" & 720)
                If rows.Length = 0 Then
                    Row720 = dtGen.NewRow
                    Row720("Depositamount") = 0
                    Row720("Days") = 720
                    dtGen.Rows.Add(Row720)

                End If
                rows = Nothing

                ' 750 is padded last, so when no fetched row falls in any bucket the padded rows
                ' follow in ascending Days order, from 7 to 750.
                rows = dtGen.Select("Days=" & 750)
                If rows.Length = 0 Then
                    Row750 = dtGen.NewRow
                    Row750("Depositamount") = 0
                    Row750("Days") = 750
                    dtGen.Rows.Add(Row750)

                End If
            End If

            ' Binding must come after the bucket padding so the added rows reach the report. Only
            ' table 0 is bound, so each report file must take all its fields from that one table.
            obj.m_Report.Database.Tables(0).SetDataSource(dtGen)
            ' blnData is set True only here, after binding succeeded.
            blnData = True
            ' The returned document is obj.m_Report itself, the same object GetReport loaded, now
            ' with its rows bound.
            Return obj.m_Report
        Catch ex As Exception
            ' Every failure, including the title split and bad section names, is rethrown through
            ' LANVOVEXError with the method name and g_modName.
            Throw LANVOVEXError(ex, "GetNRBData", g_modName, True)
        End Try
    End Function

End Class
