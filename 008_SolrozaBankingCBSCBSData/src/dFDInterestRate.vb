' Reads and writes fixed-deposit interest rate rows of table FDInterestRate. Each row ties a
' pattern number to an effective and expiry date, an amount band (UpToLimit with Operator) and
' twelve term slabs. Rate lookups follow three steps: select the pattern's rows in force on a
' date, let GetAmountBandRow pick the row for the deposit amount, then scan the slabs in order.
' The first slab whose term covers the deposit gives the rate, and RateCompare decides that cover
' by calendar dates. CheckRecord, GetAutoNo and InsertUpdateRecord serve rate maintenance, and the
' list methods feed pattern selection and display. Public methods rethrow errors through
' LANVOVEXError with a method name, except GetRecord, which returns Nothing.
Imports System.Configuration
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Itm.Data
Public Class dFDInterestRate
    Inherits DataCommon
    ''' <summary>
    ''' Module identifier passed to LANVOVEXError in each rethrowing catch block, so rethrown errors
    ''' carry where they came from.
    ''' </summary>
    Protected Const gModuleName = "Solroza.Banking.CBS.CBSData.dFDInterestRate"
    ''' <summary>
    ''' Used for the built select queries and as the result table name given to OpenDataTable;
    ''' several queries name the table literally instead, so a rename must touch those too.
    ''' </summary>
    Protected Const TableName = "FDInterestRate"
    ''' <summary>
    ''' CheckRecord Function checks record is already available or not 
    ''' and returns the datatable with the matching values
    ''' </summary>
    Public Function CheckRecord(ByVal opt As Integer, ByVal EffDt As Date, ByVal PattNo As Integer, Optional ByVal ExpDt As Date = Nothing, Optional ByVal Auto As Integer = 0, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim sSql As String
        Try
            'check effectivedate
            If opt = 1 Then
                ' Option 1: rows of the pattern that start on exactly EffDt, which reveals a
                ' duplicate effective date.
                sSql = dbHelper.GetSelectQuery("FdInterestRate") & " Where PatternNumber=" & PattNo & " AND EffectiveDate='" & EffDt.ToString(SQLDATEFORMAT, usCulture) & "'"
            ElseIf opt = 2 Then
                'check if another pattern exists between effective date and expiry date
                sSql = "Select PatternNumber From FDInterestRate Where "
                ' Option 2: another row of the same pattern whose effective date falls inside
                ' EffDt to ExpDt, both bounds inclusive. ExpDt defaults to Nothing, so callers
                ' must pass it here and in option 3.
                sSql = sSql & "EffectiveDate Between '" & EffDt.ToString(SQLDATEFORMAT, usCulture) & "' And '" & ExpDt.ToString(SQLDATEFORMAT, usCulture) & "' "
                ' Excluding the given Auto keeps the row being edited from matching itself; the
                ' default 0 excludes nothing GetAutoNo hands out, since its keys start at 1.
                sSql = sSql & "And PatternNumber=" & PattNo & " And Auto <> " & Auto
            ElseIf opt = 3 Then
                sSql = dbHelper.GetSelectQuery(TableName) & " Where "
                sSql = sSql & "(ExpiryDate>='" & ExpDt.ToString(SQLDATEFORMAT, usCulture) & "' "
                sSql = sSql & "OR ExpiryDate<='" & ExpDt.ToString(SQLDATEFORMAT, usCulture) & "') "
                ' Option 3 keeps rows of the pattern that started before EffDt, newest first, so
                ' row 0 is the one that began most recently before EffDt.
                sSql = sSql & "And EffectiveDate<'" & EffDt.ToString(SQLDATEFORMAT, usCulture) & "' "
                sSql = sSql & "And PatternNumber=" & PattNo
                sSql = sSql & " ORDER BY EffectiveDate Desc"
                'check deposit pattern overlap with other patterns
            ElseIf opt = 4 Then
                ' Option 4: rows of the pattern still running after EffDt, which a new period
                ' starting on EffDt would overlap.
                sSql = "Select PatternNumber From FDInterestRate Where PatternNumber=" & PattNo & " AND ExpiryDate > '" & EffDt.ToString(SQLDATEFORMAT, usCulture) & "'"
            Else
                ' Any opt other than 1 to 4 is read as an Auto key and returns that row.
                sSql = dbHelper.GetSelectQuery(TableName) & " where auto = " & opt
            End If

            Return OpenDataTable(sSql, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, " CheckRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' InsertUpdateRecord Procedure is used 
    ''' to Insert New values or update values in the table 
    ''' </summary>
    ''' <param name="dt">Datatable with new values or datatable with modified values</param>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Persisting the added or changed rows of dt is left entirely to UpdateDataTable,
            ' whose Boolean is returned unchanged.
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function GetAutoNo() As Integer
        Dim dtTemp As DataTable = New DataTable
        Dim sSQl As String
        Try
            ' Next Auto key: the highest existing Auto plus one, with the null from an empty table
            ' turned into 0 so the first key is 1; a top key of 41 yields 42.
            sSQl = "Select " & GetIsNullForSQL() & "(max(Auto),0)+1  as Code from FDInterestRate "
            dtTemp = OpenDataTable(sSQl)
            Return Val(dtTemp.Rows(0).Item("Code"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function GetRecord(ByVal Auto As Integer) As DataTable
        Dim dtTemp As DataTable = New DataTable
        Dim sSQl As String
        Try
            sSQl = dbHelper.GetSelectQuery(TableName) & " where auto = " & Auto
            Return OpenDataTable(sSQl, dtTemp, TableName)
        Catch ex As Exception
            ' Unlike the other methods, a failure returns Nothing instead of rethrowing, so
            ' callers must test for Nothing before using the table.
            Return Nothing
        End Try
    End Function
    Public Function GetInterestRate(ByVal iPattern As Short, ByVal vDepDate As Date, ByVal crDepAmt As Decimal, ByVal iDays As Short, ByVal iMonth As Short, Optional ByRef pblnGetPrematureRate As Boolean = False) As Decimal
        Dim dt As DataTable = New DataTable
        Dim sSql As String
        Dim vMaturityDate As Date
        Dim iDaysMonths As Integer
        Dim iDaysMonths1 As Integer
        Dim iDayIndex As Short
        Dim iLoopIndex As Short

        Try
            ' An unset deposit date (the Date default) ends the call with the Decimal default of
            ' 0.
            If vDepDate = Nothing Then
                Exit Function
            End If
            ' Rows of the pattern whose period contains the deposit date, bounds inclusive; the
            ' amount band is chosen afterwards in code.
            sSql = dbHelper.GetSelectQuery("fdinterestrate") & " where patternnumber=" & iPattern & " and '" & vDepDate.ToString(SQLDATEFORMAT, usCulture) & "'>=effectivedate and '" & vDepDate.ToString(SQLDATEFORMAT, usCulture) & "'<=expirydate"

            dt = OpenDataTable(sSql, dt, TableName)
            If dt.Rows.Count <> 0 Then
                'put intrst for daily basis if any
                vMaturityDate = DateAdd(DateInterval.Day, CType(iDays, Double), vDepDate)
                ' Maturity adds days first, then months, the same order RateCompare uses for slab
                ' ends, so a deposit whose term equals a slab's term lands exactly on that slab's
                ' end.
                vMaturityDate = DateAdd(DateInterval.Month, CType(iMonth, Double), vMaturityDate)
                Dim oRate As DataRow = GetAmountBandRow(dt, crDepAmt)
                If dt.Rows.Count <> 0 Then
                    ' Optional day-count path, on only when the DayWiseRate app setting is 1 (a
                    ' missing setting counts as empty). Terms are measured in days with every
                    ' month taken as 30, so 2 months 15 days becomes 75.
                    If (ConfigurationManager.AppSettings("DayWiseRate") & "").ToUpper = "1" Then
                        'Get the days+(month*30) as DaysMonth
                        iDaysMonths = iDays + (iMonth * 30)
                        If pblnGetPrematureRate = False Then
                            'find the min term in the pattern
                            For iLoopIndex = 1 To 12
                                ' Slab k occupies five consecutive columns from ordinal 7+5*(k-1):
                                ' days, months, operator, regular rate, and the rate read when
                                ' pblnGetPrematureRate is set. Slab 12 ends at ordinal 66, so
                                ' these lookups depend on the table's column order, not its names.
                                iDayIndex = ((iLoopIndex - 1) * 5) + 7
                                If pblnGetPrematureRate = False Then
                                    ' Slab term in days, with null days or months counting as 0; 0
                                    ' days and 3 months gives 90.
                                    iDaysMonths1 = CType(IIf(IsDBNull(oRate.Item(iDayIndex)), 0, oRate.Item(iDayIndex)) + (IIf(IsDBNull(oRate.Item(iDayIndex + 1)), 0, oRate.Item(iDayIndex + 1)) * 30), Integer)
                                    ' With "=" the slab covers terms up to and including its own,
                                    ' so 75 against 90 returns this slab's regular rate. Any other
                                    ' operator, including null, matches only strictly shorter
                                    ' terms. If no slab matches, the calendar scan below still
                                    ' runs.
                                    If (IIf(IsDBNull(oRate.Item(iDayIndex + 2)), "", oRate.Item(iDayIndex + 2)) = "=") Then
                                        If iDaysMonths > iDaysMonths1 Then
                                            Continue For
                                        Else
                                            GetInterestRate = CType(IIf(IsDBNull(oRate.Item(iDayIndex + 3)), 0, oRate.Item(iDayIndex + 3)), Decimal)
                                            Exit Function
                                        End If
                                    Else
                                        If iDaysMonths < iDaysMonths1 Then
                                            GetInterestRate = CType(IIf(IsDBNull(oRate.Item(iDayIndex + 3)), 0, oRate.Item(iDayIndex + 3)), Decimal)
                                            Exit Function
                                        End If
                                    End If
                                End If
                            Next iLoopIndex
                        End If
                    End If

                    ' Calendar scan: the first slab in column order whose end date covers the
                    ' maturity date gives the rate; if none does, the result stays 0.
                    For iLoopIndex = 1 To 12
                        iDayIndex = ((iLoopIndex - 1) * 5) + 7
                        If pblnGetPrematureRate = False Then
                            If RateCompare(vDepDate, vMaturityDate, CType(IIf(IsDBNull(oRate.Item(iDayIndex)), 0, oRate.Item(iDayIndex)), Short), CType(IIf(IsDBNull(oRate.Item(iDayIndex + 1)), 0, oRate.Item(iDayIndex + 1)), Short), CType(IIf(IsDBNull(oRate.Item(iDayIndex + 2)), "", oRate.Item(iDayIndex + 2)), String)) Then
                                GetInterestRate = CType(IIf(IsDBNull(oRate.Item(iDayIndex + 3)), 0, oRate.Item(iDayIndex + 3)), Decimal)
                                Exit For
                            End If
                        Else
                            If RateCompare(vDepDate, vMaturityDate, CType(IIf(IsDBNull(oRate.Item(iDayIndex)), 0, oRate.Item(iDayIndex)), Short), CType(IIf(IsDBNull(oRate.Item(iDayIndex + 1)), 0, oRate.Item(iDayIndex + 1)), Short), CType(IIf(IsDBNull(oRate.Item(iDayIndex + 2)), "", oRate.Item(iDayIndex + 2)), String)) Then
                                ' With pblnGetPrematureRate set, slabs match the same way, but the
                                ' slab's fifth column is returned instead of the regular rate, and
                                ' the day-count path above is skipped.
                                GetInterestRate = CType(IIf(IsDBNull(oRate.Item(iDayIndex + 4)), 0, oRate.Item(iDayIndex + 4)), Decimal)
                                Exit For
                            End If
                        End If
                    Next iLoopIndex
                End If
            End If
            dt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInterestRate", gModuleName)
        End Try
    End Function
    'get daily interest rate
    Public Function GetDailyDepositInterestRate(ByVal iPattern As Short, ByVal vDepDate As Date) As Single
        Dim dt As DataTable = New DataTable
        Dim sSql As String
        Dim fRate As Single
        Try
            ' Same in-force selection as GetInterestRate, but only the first returned row's
            ' RegularRate1 is used, ignoring amount band and term; a null rate gives 0.
            sSql = dbHelper.GetSelectQuery("fdinterestrate") & " where patternnumber=" & iPattern & " and '" & vDepDate.ToString(SQLDATEFORMAT, usCulture) & "'>=effectivedate and '" & vDepDate.ToString(SQLDATEFORMAT, usCulture) & "'<=expirydate"
            dt = OpenDataTable(sSql, dt, TableName)

            ' If no row is in force on the date, Rows(0) raises an error, which is rethrown
            ' through LANVOVEXError.
            fRate = IIf(IsDBNull(dt.Rows(0).Item("RegularRate1")), 0, dt.Rows(0).Item("RegularRate1"))
            Return fRate
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDailyDepositInterestRate", gModuleName)
        Finally
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The rate row of a pattern for a deposit amount: the first row whose amount band covers it,
    ''' or the first row when none does. A row whose Operator is "=" covers amounts strictly below
    ''' UpToLimit. Any other value, including null, also covers an amount equal to the limit.
    ''' </summary>
    Private Function GetAmountBandRow(ByVal dt As DataTable, ByVal pDepAmt As Decimal) As DataRow
        For Each oRow As DataRow In dt.Rows
            If IIf(IsDBNull(oRow.Item("Operator")), "", oRow.Item("Operator")) = "=" Then
                If pDepAmt < oRow.Item("UpToLimit") Then Return oRow
            Else
                If pDepAmt <= oRow.Item("UpToLimit") Then Return oRow
            End If
        Next
        ' Fallback to the first row. With no rows at all this raises an error; GetInterestRate and
        ' GetFloatIntRate check the count first, while GetMaxRateForOpenEndedFD rethrows it as its
        ' own error.
        Return dt.Rows(0)
    End Function
    Public Function GetMaxRateForOpenEndedFD(ByVal iPattern As Short, ByVal vDepDate As Date, ByVal vCurDepAmt As Decimal) As Single
        Dim dt As DataTable = New DataTable
        Dim sSql As String
        Dim vMaturityDate As Date
        Dim iLoopIndex As Byte
        Dim sPrefix As String
        Dim fRate As Single
        Try
            sSql = dbHelper.GetSelectQuery("fdinterestrate") & " where patternnumber=" & iPattern & " and '" & vDepDate.ToString(SQLDATEFORMAT, usCulture) & "'>=effectivedate and '" & vDepDate.ToString(SQLDATEFORMAT, usCulture) & "'<=expirydate"
            dt = OpenDataTable(sSql, dt, TableName)
            ' After picking the band row like the other lookups, returns the highest of
            ' RegularRate1 to RegularRate12 by column name, skipping nulls; 5.5, null and 6.25
            ' give 6.25. Term slabs are not consulted, and if every rate is null or not above 0
            ' the result is 0.
            Dim oRate As DataRow = GetAmountBandRow(dt, vCurDepAmt)
            sPrefix = "RegularRate"
            fRate = 0
            For iLoopIndex = 1 To 12
                If IsDBNull(oRate.Item(sPrefix & iLoopIndex)) Then
                    Continue For
                End If
                If fRate < oRate.Item(sPrefix & iLoopIndex) Then
                    fRate = oRate.Item(sPrefix & iLoopIndex)
                End If
            Next iLoopIndex
            GetMaxRateForOpenEndedFD = fRate
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMaxRateForOpenEndedFD", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Find Applicable Deposit rate at Integration Date
    ''' </summary>
    Public Function GetFloatIntRate(ByVal iPattern As Short, ByRef vDepDate As Date, ByRef crDepAmt As Decimal, ByRef iDays As Short, ByRef iMonth As Short, ByVal pIntDate As Date) As Single
        Dim dt As DataTable = New DataTable
        Dim sSql As String
        Dim vMaturityDate As Date
        Dim iLoopCnt As Short
        Dim iDayIndex As Short
        Try
            GetFloatIntRate = 0
            ' Rows that had started by the integration date and had not expired before the deposit
            ' date, oldest effective date first. Since GetAmountBandRow stops at the first
            ' covering row, an earlier-effective row wins over a later one for the same amount.
            sSql = dbHelper.GetSelectQuery("fdinterestrate") & " where patternnumber = " & iPattern & " and '" & pIntDate.ToString(SQLDATEFORMAT, usCulture) & "'>=effectivedate and '" & vDepDate.ToString(SQLDATEFORMAT, usCulture) & "'<=expirydate order by effectivedate "
            dt = OpenDataTable(sSql, dt, TableName)
            ' Maturity is built days first, then months, as in GetInterestRate, so slab matching
            ' agrees with it.
            vMaturityDate = DateAdd(DateInterval.Day, CType(iDays, Double), vDepDate)
            vMaturityDate = DateAdd(DateInterval.Month, CType(iMonth, Double), vMaturityDate)
            If dt.Rows.Count <> 0 Then
                Dim oRate As DataRow = GetAmountBandRow(dt, crDepAmt)
                For iLoopCnt = 1 To 12
                    iDayIndex = ((iLoopCnt - 1) * 5) + 7
                    ' Only the regular rate column is read, returned as Single, and the result is
                    ' 0 when no row or slab matches; the ByRef arguments are left unchanged.
                    If RateCompare(vDepDate, vMaturityDate, CType(IIf(IsDBNull(oRate.Item(iDayIndex)), 0, oRate.Item(iDayIndex)), Short), CType(IIf(IsDBNull(oRate.Item(iDayIndex + 1)), 0, oRate.Item(iDayIndex + 1)), Short), CType(IIf(IsDBNull(oRate.Item(iDayIndex + 2)), "", oRate.Item(iDayIndex + 2)), String)) Then
                        GetFloatIntRate = CType(IIf(IsDBNull(oRate.Item(iDayIndex + 3)), 0, oRate.Item(iDayIndex + 3)), Single)
                        Exit For
                    End If
                Next iLoopCnt
            End If
            dt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFloatIntRate", gModuleName)
        End Try
    End Function
    Private Function RateCompare(ByVal vDepDate As Date, ByVal vMatDate As Date, ByVal iDay As Short, ByVal iMonth As Short, ByVal sOperator As String) As Boolean
        Try
            ' Slab end is the deposit date plus the slab's days, then its months, the same order
            ' callers use to build the maturity date.
            vDepDate = DateAdd(DateInterval.Day, CType(iDay, Double), vDepDate)
            vDepDate = DateAdd(DateInterval.Month, CType(iMonth, Double), vDepDate)
            RateCompare = False
            ' With "=" a maturity on or before the slab end matches; any other operator, including
            ' the empty string from a null column, needs maturity strictly before it. A 6-month
            ' deposit against a 0-day 6-month slab therefore matches under "=" but not otherwise.
            If sOperator = "=" Then
                If vMatDate > vDepDate Then
                Else
                    RateCompare = True
                End If
            Else
                If vMatDate < vDepDate Then
                    RateCompare = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RateCompare", gModuleName)
        End Try
    End Function
    Public Function GetCurrentPatternList() As DataTable
        Dim dtBankParam As DataTable = New DataTable
        Dim obj As dBankParameters
        Dim sSql As String
        Dim dWorkingDt As Date
        Try
            obj = New dBankParameters
            dtBankParam = obj.GetRecord(Nothing)
            If dtBankParam IsNot Nothing AndAlso dtBankParam.Rows.Count <> 0 Then
                ' The working date comes from the first bank parameter row; with none it stays the
                ' Date default, and the expiry filter compares against that earliest value.
                dWorkingDt = dtBankParam.Rows(0).Item("WorkingDate")
            End If
            dtBankParam = Nothing
            obj = Nothing
            ' One row per rate row whose expiry is on or after the working date, joined to its
            ' pattern description by code; a pattern with several such rows appears once per row.
            sSql = "select fd.patternnumber,p.descr from fdinterestrate fd,fdratepattern p where p.code=fd.patternnumber and fd.expirydate>='" & dWorkingDt.ToString(SQLDATEFORMAT, usCulture) & "'"
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            ' Any failure is rethrown through LANVOVEXError.
            Throw LANVOVEXError(ex, "GetCurrentPatternList", gModuleName)
        End Try
    End Function
    Public Function GetRateListByAuto(ByVal lngAutoNo As Integer) As DataTable
        Dim sSql As String
        Try
            ' Same Auto lookup as GetRecord, but errors are rethrown instead of yielding Nothing.
            sSql = dbHelper.GetSelectQuery("fdinterestrate") & " where auto=" & lngAutoNo
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRateListByAuto", gModuleName)
        End Try
    End Function
    Public Function GetRateListByPatternNo(ByVal pPatternNo As Integer, ByVal pWorkingDate As Object) As DataTable
        Dim dt As DataTable = Nothing
        Dim sSql As String
        Try
            ' pWorkingDate goes through CDate, so a value that is not a date raises an error that
            ' is rethrown. Rows expiring exactly on the working date are excluded here, while
            ' GetCurrentPatternList keeps them.
            sSql = dbHelper.GetSelectQuery(TableName) & " WHERE PatternNumber=" & pPatternNo & " AND ExpiryDate > '" & CDate(pWorkingDate).ToString(SQLDATEFORMAT, usCulture) & "'"
            dt = OpenDataTable(sSql, TableName)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRateListByPatternNo", gModuleName)
        End Try
    End Function
    Public Function GetUserDefinedList() As DataTable
        Dim dt As DataTable = New DataTable
        Dim sSql As String = ""
        Dim sLang As String = ""
        Dim Cult As Globalization.CultureInfo

        Try
            sSql = ""
            Cult = System.Threading.Thread.CurrentThread.CurrentUICulture
            ' The UI culture name, upper-cased, selects the translated description; LangID is
            ' upper-cased in SQL as well, so the match ignores case.
            sLang = Cult.TextInfo.CultureName.ToUpperInvariant()
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The EN-US pattern row is left-joined to the row in the user's language, falling
                ' back to the English description when no translation exists. Dates and amount
                ' come back as preformatted text, ordered by pattern and then effective date.
                sSql = "Select F.PatternNumber,R.Descr,Convert(Char(11),EffectiveDate,105) aS EffectiveDate,Convert(Char(11),ExpiryDate,105)as ExpiryDate,Convert(Decimal(15,2),UpToLimit) as DepositAmount ,Operator,Auto,R.Applicable From Fdinterestrate F,(SELECT a.Code as Code,isnull(b.Descr,a.Descr) AS Descr,a.Applicable FROM FDRatePattern a LEFT OUTER JOIN FDRatePattern b ON a.Code=b.Code AND UPPER(b.LangID)='" & sLang & "' WHERE UPPER(a.LangID)='EN-US') R  WHERE F.PatternNumber=R.Code Order By F.PatternNumber,cast(F.EffectiveDate as datetime)"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sSql = "Select F.PatternNumber,R.Descr,To_Char(EffectiveDate,'dd/Mon/yyyy') as EffectiveDate,To_Char(ExpiryDate,'dd/Mon/yyyy') as ExpiryDate,To_Char(UpToLimit,'999999999999.00') as DepositAmount,Operator,Auto,R.Applicable From Fdinterestrate F,(SELECT a.Code as Code,nvl(b.Descr,a.Descr) AS Descr,a.Applicable FROM FDRatePattern a LEFT OUTER JOIN FDRatePattern b ON a.Code=b.Code AND UPPER(b.LangID)='" & sLang & "' WHERE UPPER(a.LangID)='EN-US') R WHERE F.PatternNumber=R.Code Order By F.PatternNumber,cast(F.EffectiveDate as date)"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ODBC Then
                ' ODBC joins FDRatePattern without the language filter, so each rate row repeats
                ' once per description row of its pattern code, and the column aliases contain
                ' spaces.
                sSql = "Select F.PatternNumber,R.Descr,Convert(Char(11),EffectiveDate,105)[Effective Date],Convert(Char(11),ExpiryDate,105)[Expiry Date],Convert(Decimal(15,2),UpToLimit)[Deposit Amount],Operator,Auto,R.Applicable From Fdinterestrate F,FDRatePattern  R WHERE F.PatternNumber=R.Code Order By F.PatternNumber,F.EffectiveDate"
            End If
            dt = OpenDataTable(sSql, TableName)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUserDefinedList", gModuleName)
        Finally
            ' Return has already evaluated the table when Finally clears the local, so the caller
            ' still receives it.
            dt = Nothing
            Cult = Nothing
        End Try
    End Function

    Private Function RateCompareNew(ByVal vDepDate As Date, ByVal vMatDate As Date, ByVal iDay As Short, ByVal iMonth As Short, ByVal sOperator As String) As Boolean
        Try
            ' Same test as RateCompare but adds months before days, which can move the slab end
            ' near month ends. Suppose the deposit falls on the 30th of a 31-day month and the
            ' next month is shorter. Days first lands on that next month's last day, while months
            ' first lands on the first of the month after.
            vDepDate = DateAdd(DateInterval.Month, CType(iMonth, Double), vDepDate)
            vDepDate = DateAdd(DateInterval.Day, CType(iDay, Double), vDepDate)
            RateCompareNew = False
            If sOperator = "=" Then
                If vMatDate > vDepDate Then
                Else
                    RateCompareNew = True
                End If
            Else
                If vMatDate < vDepDate Then
                    RateCompareNew = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RateCompareNew", gModuleName)
        End Try
    End Function

End Class
