' Builds the data for a Crystal report of deposit figures per country, each split into a
' 6-to-12-month term bucket and a 12-month-and-over bucket. GetNreReport first passes the caller's
' country list through ToCountryCodeList and reads the matching Country rows. For each country it
' then runs a fixed series of aggregate queries against depositmaster and writes the results into
' one row of an in-memory DataTable. That table becomes the data source of the report loaded
' through clsCallReport, and the ByRef flag tells the caller whether a report was produced. Every
' SQL statement is assembled by concatenation from GetIsNullForSQL and GetDateStringForSQL and is
' handed to AddToLog before OpenDataTable runs it.
Option Strict Off
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions
Imports VstlCKBarcode128

Partial Public Class ClsReport1
    Inherits clsCommon
#Region "GetNreReport"
    ''' <summary>
    ''' Returns the loaded report with its first table bound to the built grid, or Nothing when no
    ''' Country row matches the list or the report cannot be loaded. blndata is set True when the
    ''' report loads and False when it does not; on the no-country path it keeps whatever value the
    ''' caller passed in. Opening figures are taken at mStDate, flows between mStDate and mEnDate
    ''' inclusive, and closing figures at mEnDate.
    ''' </summary>
    Public Function GetNreReport(ByRef blndata As Boolean, ByVal mStDate As Date, ByVal mEnDate As Date, ByVal mCountryId As String, ByVal mWorkingDate As Date, ByVal mbranchcode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objCallRpt As New clsCallReport
        Dim dtGrid As New DataTable
        Dim dtBal As DataTable, dtOp As DataTable
        Dim strsql, strWhere, StrClBal1, strOpeningBal1, strOpeningbal, strOpBal, strSQL6, strSql1 As String
        Dim rowInsert, rowBal, rowOp As DataRow
        Dim decClBal As Decimal
        Dim objSql As New clsSqlServer
        Try
            ' The list is rebuilt before it is placed into any SQL text, so only digits, an
            ' optional sign and commas reach the query. A bad list throws here and the catch below
            ' passes it through LANVOVEXError.
            mCountryId = ToCountryCodeList(mCountryId)
            strSQL6 = "country in (" & mCountryId & ")"

            ' Filter for the 12-month-and-over bucket, matched on either term field; for example,
            ' a deposit with PeriodDays 400 and PeriodMonth 0 falls here. Both filters begin with
            ' AND so they can be appended straight after a country condition.
            strSql1 = "AND (PeriodMonth>=12 OR PeriodDays>=365)"
            ' Filter for the 6-to-12-month bucket: PeriodDays 200 gives 200/30, about 6.7, and
            ' matches, and so does PeriodMonth 9. A 400-day deposit gives about 13.3 and matches
            ' only the longer filter above.
            strOpeningbal = "AND ((PeriodDays/30>=6 AND PeriodDays/30<12) OR (PeriodMonth>=6 AND PeriodMonth<12))"

            ' Only the first two columns, code and descr, are read from this result. Each listed
            ' code that exists in Country yields one report row, and codes with no Country row
            ' produce nothing.
            strsql = "SELECT code, descr,  0.00 as OPBal6Less,0.00 as OPBal1Above,0.00 as OPBalSBCur, " _
                    & " 0.00 as InFlow6Less,0.00 as InFlow1Above,0.00 as InFlowSBCur, " _
                    & " 0.00 as IntCredit6Less,0.00 as IntCredit1Above,0.00 as IntCreditSBCur, " _
                    & " 0.00 as OtherCredit6Less,0.00 as OtherCredit1Above,0.00 as OtherCreditSBCur, " _
                    & " 0.00 as RemtAbrd6Less,0.00 as RemtAbrd1Above,0.00 as RemtAbrdSBCur, " _
                    & " 0.00 as IntPaid6Less,0.00 as IntPaid1Above,0.00 as IntPaidSBCur, " _
                    & " 0.00 as OtherDebit6Less,0.00 as OtherDebit1Above,0.00 as OtherDebitSBCur, " _
                    & " 0.00 as ClBal6Less,0.00 as ClBal1Above,0.00 as ClBalSBCur, " _
                    & " 0.00 as IntAccur6Less,0.00 as IntAccur1Above,0.00 as IntAccurSBCur " _
                    & " FROM Country where code in (" & mCountryId & ")"
            AddToLog("GetNreReport", strsql)
            dtBal = OpenDataTable(strsql)

            ' An empty result leaves before any report is loaded, and blndata is not touched on
            ' this path.
            If dtBal.Rows.Count <= 0 Then
                Return Nothing
            End If
            ' This schema is what SetDataSource hands to the report at the end, so column names
            ' and types here are what the report receives.
            dtGrid.Columns.Add("code", GetType(Integer))
            dtGrid.Columns.Add("descr", GetType(String))
            dtGrid.Columns.Add("OPBal6Less", GetType(Decimal))
            dtGrid.Columns.Add("OPBal1Above", GetType(Decimal))
            dtGrid.Columns.Add("OPBalSBCur", GetType(Decimal))
            dtGrid.Columns.Add("InFlow6Less", GetType(Decimal))
            dtGrid.Columns.Add("InFlow1Above", GetType(Decimal))
            dtGrid.Columns.Add("InFlowSBCur", GetType(Decimal))
            dtGrid.Columns.Add("IntCredit6Less", GetType(Decimal))
            dtGrid.Columns.Add("IntCredit1Above", GetType(Decimal))
            dtGrid.Columns.Add("IntCreditSBCur", GetType(Decimal))
            dtGrid.Columns.Add("OtherCredit6Less", GetType(Decimal))
            dtGrid.Columns.Add("OtherCredit1Above", GetType(Decimal))
            dtGrid.Columns.Add("OtherCreditSBCur", GetType(Decimal))
            dtGrid.Columns.Add("RemtAbrd6Less", GetType(Decimal))
            dtGrid.Columns.Add("RemtAbrd1Above", GetType(Decimal))
            dtGrid.Columns.Add("RemtAbrdSBCur", GetType(Decimal))
            dtGrid.Columns.Add("IntPaid6Less", GetType(Decimal))
            dtGrid.Columns.Add("IntPaid1Above", GetType(Decimal))
            dtGrid.Columns.Add("IntPaidSBCur", GetType(Decimal))
            dtGrid.Columns.Add("OtherDebit6Less", GetType(Decimal))
            dtGrid.Columns.Add("OtherDebit1Above", GetType(Decimal))
            dtGrid.Columns.Add("OtherDebitSBCur", GetType(Decimal))
            dtGrid.Columns.Add("ClBal6Less", GetType(Decimal))
            dtGrid.Columns.Add("ClBal1Above", GetType(Decimal))
            dtGrid.Columns.Add("ClBalSBCur", GetType(Decimal))
            dtGrid.Columns.Add("IntAccur6Less", GetType(Decimal))
            dtGrid.Columns.Add("IntAccur1Above", GetType(Decimal))
            dtGrid.Columns.Add("IntAccurSBCur", GetType(Decimal))
            For Each rowBal In dtBal.Rows
                rowInsert = dtGrid.NewRow
                ' DataTable column lookup ignores case when no exact match exists, so "Code" and
                ' "Descr" reach the lowercase columns added above.
                rowInsert("Code") = rowBal.Item(0)
                rowInsert("Descr") = rowBal.Item(1)
                ' Opening amount for the short bucket covers two groups of deposits dated before
                ' mStDate: those whose status is not 9 (a null status counts as 0), and those with
                ' status 9 whose closing date is on or after mStDate. The country code from the
                ' Country row is concatenated into the text unquoted.
                strsql = " select " & GetIsNullForSQL() & "(sum(depositamount),0)/100000 from depositmaster " _
                         & " where ((depositdate<'" & GetDateStringForSQL(mStDate) & "' and " & GetIsNullForSQL() & "(status,0) <>9) or " _
                         & " (closingdate>='" & GetDateStringForSQL(mStDate) & "' " _
                         & " and depositdate <'" & GetDateStringForSQL(mStDate) & "' and " _
                         & GetIsNullForSQL() & "(status,0) =9)) " _
                         & " and country = " & rowBal.Item("Code") & strOpeningbal
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)
                ' The sum is wrapped in the null replacement and the query has no GROUP BY, so
                ' exactly one row comes back and it is never DBNull. ToString("0.00") rounds to
                ' two places, and the column converts the text back to Decimal; for example,
                ' 1.23456 is stored as 1.23.
                rowInsert("OPBal6Less") = CDec(dtOp.Rows(0).Item(0)).ToString("0.00")
                ' The long-bucket opening query compares with <= on the deposit date and > on the
                ' closing date against mStDate.
                strsql = " select " & GetIsNullForSQL() & "(sum(depositamount),0)/100000 from depositmaster " _
                         & " where ((depositdate<='" & GetDateStringForSQL(mStDate) & "' and " & GetIsNullForSQL() & "(status,0)<>9) or " _
                         & " (closingdate>'" & GetDateStringForSQL(mStDate) & "' " _
                         & " and depositdate<='" & GetDateStringForSQL(mStDate) & "' and " _
                         & GetIsNullForSQL() & "(status,0)=9)) " _
                         & " and country = " & rowBal.Item("Code") & strSql1
                dtOp = New DataTable
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)
                rowInsert("OPBal1Above") = CDec(dtOp.Rows(0).Item(0)).ToString("0.00")

                ' Inflow counts deposits dated from mStDate to mEnDate inclusive whose status is 1
                ' or 9; rows with a null status count as 0 and are left out.
                strsql = "select " & GetIsNullForSQL() & "(sum(depositamount),0)/100000 from depositmaster " _
                & " where depositdate >='" & GetDateStringForSQL(mStDate) & "' " _
                & " and depositdate <= '" & GetDateStringForSQL(mEnDate) & "' " _
                & " and (" & GetIsNullForSQL() & "(status,0)=1 OR " & GetIsNullForSQL() & "(status,0)=9) " _
                & " and country =" & rowBal.Item("Code") & strOpeningbal
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)
                rowInsert("InFlow6Less") = CDec(dtOp.Rows(0).Item(0)).ToString("0.00")

                strsql = "select " & GetIsNullForSQL() & "(sum(depositamount),0)/100000 from depositmaster " _
                         & " where depositdate >='" & GetDateStringForSQL(mStDate) & "' " _
                         & " and depositdate <= '" & GetDateStringForSQL(mEnDate) & "' " _
                         & " and (" & GetIsNullForSQL() & "(status,0)=1 or " & GetIsNullForSQL() & "(status,0)=9) " _
                         & " and country = " & rowBal.Item("Code") & strSql1
                dtOp = New DataTable
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)
                rowInsert("InFlow1Above") = CDec(dtOp.Rows(0).Item(0)).ToString("0.00")
                ' Counts deposits live at some point in the range: dated by mEnDate and either
                ' closed within the range or still open at mEnDate (no closing date, or closing on
                ' or after mEnDate). The short and long buckets differ only in the filter appended.
                Dim strIntCredit As String = "select " & GetIsNullForSQL() & "(sum(interestamount),0)/100000 from depositmaster " _
                                   & " where ((depositdate <= '" & GetDateStringForSQL(mEnDate) & "' " _
                                   & " and closingdate >='" & GetDateStringForSQL(mStDate) & "' and closingdate <='" & GetDateStringForSQL(mEnDate) & "') " _
                                   & " or (depositdate <= '" & GetDateStringForSQL(mEnDate) & "' " _
                                   & " and (closingdate >='" & GetDateStringForSQL(mEnDate) & "' or closingdate is null))) " _
                                   & " and (" & GetIsNullForSQL() & "(status,0)=1 or " & GetIsNullForSQL() & "(status,0)=9) " _
                                   & " and country = " & rowBal.Item("Code")
                ' The shared base text is used with the short filter and then with the long
                ' filter, so both buckets use identical date and status conditions.
                strsql = strIntCredit & strOpeningbal
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)

                rowInsert("IntCredit6Less") = CDec(dtOp.Rows(0).Item(0)).ToString("0.00")
                strsql = strIntCredit & strSql1
                dtOp = New DataTable
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)
                rowInsert("IntCredit1Above") = CDec(dtOp.Rows(0).Item(0)).ToString("0.00")

                'Other Credit
                strsql = "select (" & GetIsNullForSQL() & "(sum(nd.depositamount),0)-" & GetIsNullForSQL() & "(sum(od.depositamount),0)) " _
                        & "/100000 from depositmaster nd,depositmaster od " _
                        & " Where nd.oldacno = od.acno And nd.olddepositnumber = od.DepositNumber " _
                        & " and nd.depositdate >='" & GetDateStringForSQL(mStDate) & "' and nd.depositdate <='" & GetDateStringForSQL(mEnDate) & "' and " & GetIsNullForSQL() & "(od.status,0) =9 " _
                        & " and nd.country = " & rowBal.Item("Code") & " AND ((nd.PeriodDays/30>=6 AND nd.PeriodDays/30<12) OR (nd.PeriodMonth>=6 AND nd.PeriodMonth<12))"
                dtOp = New DataTable
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)
                ' The self-join pairs each deposit dated in the range (nd) with the status-9
                ' deposit named by its oldacno and olddepositnumber (od). The value is the sum of
                ' the nd amounts minus the sum of the od amounts, bucketed by nd's term. Example:
                ' a 150000 deposit replacing a 100000 one gives (150000-100000)/100000 = 0.50.
                rowInsert("OtherCredit6Less") = CDec(dtOp.Rows(0).Item(0)).ToString("0.00")

                'Other Credit
                strsql = "select (" & GetIsNullForSQL() & "(sum(nd.depositamount),0)-" & GetIsNullForSQL() & "(sum(od.depositamount),0)) " _
                        & "/100000 from depositmaster nd,depositmaster od " _
                        & " Where nd.oldacno = od.acno And nd.olddepositnumber = od.DepositNumber " _
                        & " and nd.depositdate >='" & GetDateStringForSQL(mStDate) & "' and nd.depositdate <='" & GetDateStringForSQL(mEnDate) & "' and " & GetIsNullForSQL() & "(od.status,0) =9 " _
                        & " and nd.country = " & rowBal.Item("Code") & " AND (nd.PeriodMonth>=12 OR nd.PeriodDays>=365)"
                dtOp = New DataTable
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)
                ' Same pairing with the longer term filter on nd; a replacement smaller than the
                ' deposit it names makes the value negative.
                rowInsert("OtherCredit1Above") = CDec(dtOp.Rows(0).Item(0)).ToString("0.00")

                dtOp = Nothing

                ' The select expression comes from objSql.CaseWhenThen on interestindicator, with
                ' the maturity-amount sum given for 1 and the deposit-amount sum for 2. Rows must
                ' have status 9 and a closing date in the range. The NOT IN clause drops any
                ' deposit whose DepositNumber + Acno matches an oldDepositNumber + oldAcNo on a
                ' row with extconvrenind 1.
                Dim StrMatAmt As String = GetIsNullForSQL() & "(sum(maturityamount), 0) /100000"
                Dim StrDepAmt As String = GetIsNullForSQL() & "(SUM(DepositAmount),0)/100000"
                strsql = "select " & objSql.CaseWhenThen("interestindicator", 1, StrMatAmt, 2, StrDepAmt, "", "", "") _
                     & " as remit " _
                     & " from depositmaster where " & GetIsNullForSQL() & "(status,0) =9 " _
                     & " and country = " & rowBal.Item("Code") & strOpeningbal & " and closingdate >='" & GetDateStringForSQL(mStDate) & "' and closingdate <='" & GetDateStringForSQL(mEnDate) & "' " _
                     & " and DepositNumber + Acno not in (select oldDepositNumber + oldAcNo " _
                     & " from DepositMaster where extconvrenind =1) group by interestindicator "
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)
                Dim decsumOth As Decimal
                decsumOth = 0
                ' GROUP BY interestindicator can return one row per indicator value, or none, so
                ' the rows are added up here. DBNull counts as zero and no rows gives 0; for
                ' example, rows of 2.50 and 1.25 give 3.75.
                If dtOp.Rows.Count > 0 Then
                    For Each rowOp In dtOp.Rows
                        decsumOth = CDec(decsumOth + IIf(IsDBNull(rowOp.Item(0)), 0, rowOp.Item(0)))
                    Next
                End If
                rowInsert("RemtAbrd6Less") = decsumOth.ToString("0.00")
                StrMatAmt = ""
                StrDepAmt = ""
                StrMatAmt = GetIsNullForSQL() & "(sum(maturityamount),0)/100000 "
                StrDepAmt = GetIsNullForSQL() & "(SUM(DepositAmount), 0) /100000"
                ' Same remittance query with the longer term filter, summed the same way.
                strsql = "select " & objSql.CaseWhenThen("interestindicator", 1, StrMatAmt, 2, StrDepAmt, "", "", "") _
                     & " as remit " _
                     & " from depositmaster where " & GetIsNullForSQL() & "(status,0) =9 " _
                     & " and country = " & rowBal.Item("Code") & strSql1 & " and closingdate >='" & GetDateStringForSQL(mStDate) & "' and closingdate <='" & GetDateStringForSQL(mEnDate) & "' " _
                     & " and DepositNumber + Acno not in (select oldDepositNumber + oldAcNo " _
                     & " from DepositMaster where extconvrenind =1) group by interestindicator "
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)
                decsumOth = 0
                If dtOp.Rows.Count > 0 Then
                    For Each rowOp In dtOp.Rows
                        decsumOth = CDec(decsumOth + IIf(IsDBNull(rowOp.Item(0)), 0, rowOp.Item(0)))
                    Next
                End If
                rowInsert("RemtAbrd1Above") = decsumOth.ToString("0.00")

                ' Interest paid uses the same live-in-range window as the interest credit query,
                ' but sums interestpaid.
                strsql = "select " & GetIsNullForSQL() & "(sum(interestpaid), 0) /100000 from depositmaster " _
                                   & " where ((depositdate <= '" & GetDateStringForSQL(mEnDate) & "' " _
                                   & " and closingdate >='" & GetDateStringForSQL(mStDate) & "' and closingdate <='" & GetDateStringForSQL(mEnDate) & "') " _
                                   & " or (depositdate <= '" & GetDateStringForSQL(mEnDate) & "' " _
                                   & " and (closingdate >='" & GetDateStringForSQL(mEnDate) & "' or closingdate is null))) " _
                                   & " and (" & GetIsNullForSQL() & "(status,0)=1 or " & GetIsNullForSQL() & "(status,0)=9) " _
                                   & " and country = " & rowBal.Item("Code") & strOpeningbal
                dtOp = New DataTable
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)
                rowInsert("IntPaid6Less") = CDec(dtOp.Rows(0).Item(0)).ToString("0.00")

                strsql = "select " & GetIsNullForSQL() & "(sum(interestpaid),0) /100000 from depositmaster " _
                                   & " where ((depositdate <= '" & GetDateStringForSQL(mEnDate) & "' " _
                                   & " and closingdate >='" & GetDateStringForSQL(mStDate) & "' and closingdate <='" & GetDateStringForSQL(mEnDate) & "') " _
                                   & " or (depositdate <= '" & GetDateStringForSQL(mEnDate) & "' " _
                                   & " and (closingdate >='" & GetDateStringForSQL(mEnDate) & "' or closingdate is null))) " _
                                   & " and (" & GetIsNullForSQL() & "(status,0)=1 or " & GetIsNullForSQL() & "(status,0)=9) " _
                                   & " and country = " & rowBal.Item("Code") & strSql1
                dtOp = New DataTable
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)
                rowInsert("IntPaid1Above") = CDec(dtOp.Rows(0).Item(0)).ToString("0.00")


                ' Accrued interest sums InterestProvision over that same window and status filter.
                strsql = "select " & GetIsNullForSQL() & "(sum(InterestProvision), 0) /100000 from depositmaster " _
                                   & " where ((depositdate <= '" & GetDateStringForSQL(mEnDate) & "' " _
                                   & " and closingdate >='" & GetDateStringForSQL(mStDate) & "' and closingdate <='" & GetDateStringForSQL(mEnDate) & "') " _
                                   & " or (depositdate <= '" & GetDateStringForSQL(mEnDate) & "' " _
                                   & " and (closingdate >='" & GetDateStringForSQL(mEnDate) & "' or closingdate is null))) " _
                                   & " and (" & GetIsNullForSQL() & "(status,0)=1 or " & GetIsNullForSQL() & "(status,0)=9) " _
                                   & " and country = " & rowBal.Item("Code") & strOpeningbal
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)
                rowInsert("IntAccur6Less") = CDec(dtOp.Rows(0).Item(0)).ToString("0.00")

                strsql = "select " & GetIsNullForSQL() & "(sum(InterestProvision), 0)/100000 from depositmaster " _
                                   & " where ((depositdate <= '" & GetDateStringForSQL(mEnDate) & "' " _
                                   & " and closingdate >='" & GetDateStringForSQL(mStDate) & "' and closingdate <='" & GetDateStringForSQL(mEnDate) & "') " _
                                   & " or (depositdate <= '" & GetDateStringForSQL(mEnDate) & "' " _
                                   & " and (closingdate >='" & GetDateStringForSQL(mEnDate) & "' or closingdate is null))) " _
                                   & " and (" & GetIsNullForSQL() & "(status,0)=1 or " & GetIsNullForSQL() & "(status,0)=9) " _
                                   & " and country = " & rowBal.Item("Code") & strSql1
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)
                rowInsert("IntAccur1Above") = CDec(dtOp.Rows(0).Item(0)).ToString("0.00")


                ' Closing amount takes deposits dated on or before mEnDate with no closing date or
                ' one after mEnDate. There is no status condition here, so a deposit closing
                ' exactly on mEnDate is excluded.
                strsql = " select " & GetIsNullForSQL() & "(sum(depositamount),0)/100000 from depositmaster " _
                         & " where (depositdate<='" & GetDateStringForSQL(mEnDate) & "' and " _
                         & " (closingdate is null or closingdate >'" & GetDateStringForSQL(mEnDate) & "'))" _
                         & " and country = " & rowBal.Item("Code") & strOpeningbal
                dtOp = New DataTable
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)
                rowInsert("ClBal6Less") = CDec(dtOp.Rows(0).Item(0)).ToString("0.00")

                strsql = " select " & GetIsNullForSQL() & "(sum(depositamount),0)/100000 from depositmaster " _
                         & " where (depositdate<='" & GetDateStringForSQL(mEnDate) & "' and " _
                         & " (closingdate is null or closingdate >'" & GetDateStringForSQL(mEnDate) & "')) " _
                         & " and country = " & rowBal.Item("Code") & strSql1
                dtOp = New DataTable
                AddToLog("GetNreReport", strsql)
                dtOp = OpenDataTable(strsql)
                rowInsert("ClBal1Above") = CDec(dtOp.Rows(0).Item(0)).ToString("0.00")


                ' The row is added only after all sixteen per-country queries succeed. Any failure
                ' throws out of the loop, and the partly built grid is discarded with it.
                dtGrid.Rows.Add(rowInsert)
            Next
            ' GetReport loads the report layout. Its first table is bound to the grid only when
            ' the load succeeds; otherwise the caller gets Nothing with blndata False.
            If objCallRpt.GetReport(115, RptFileTypeEnum.CrystalReport) Then
                objCallRpt.m_Report.Database.Tables(0).SetDataSource(dtGrid)
                blndata = True
            Else
                blndata = False
                Return Nothing
            End If
            ' The returned ReportDocument belongs to objCallRpt; the caller receives that same
            ' instance.
            Return objCallRpt.m_Report
        Catch Ex As Exception
            ' Every failure, including the ArgumentException from the code list, leaves through
            ' LANVOVEXError.
            Throw LANVOVEXError(Ex, "GetNreReport", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Turns a comma-separated country list into a canonical comma-separated list of integers, or
    ''' throws ArgumentException if any item is not an integer. Example: " '91', +07 " becomes
    ''' "91,7". Order and duplicates are kept.
    ''' </summary>
    Private Function ToCountryCodeList(ByVal codes As String) As String
        Dim parts As New List(Of String)
        ' A null list is treated as an empty string. Splitting that gives one empty item, which
        ' fails to parse, so a null or empty list throws rather than producing an empty IN ().
        For Each item As String In If(codes, "").Split(","c)
            Dim value As Long
            ' Whitespace is trimmed, then single quotes, then whitespace again, so " ' 12 ' "
            ' becomes "12". NumberStyles.Integer accepts a leading sign and nothing else, so
            ' "1.5", "abc", and the empty item after a trailing comma all throw.
            If Not Long.TryParse(item.Trim().Trim("'"c).Trim(), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, value) Then
                Throw New ArgumentException("Invalid country code list.", "mCountryId")
            End If
            ' Rendering the parsed Long, instead of the input text, means only digits and an
            ' optional minus sign are returned; "007" becomes "7" and "+3" becomes "3".
            parts.Add(value.ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        ' Joined without spaces, so the result can go straight inside an IN (...) list.
        Return String.Join(",", parts.ToArray())
    End Function
#End Region

End Class
