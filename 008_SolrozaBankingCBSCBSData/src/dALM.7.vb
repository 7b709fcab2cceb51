' Builds a fixed-deposit ALM cross-tab report and returns it as a loaded Crystal Reports document.
' The report has row bands labelled as rates and column bands labelled as amounts, and each scheme
' in the requested account and scheme ranges is tabulated against them. The pipe-separated head
' strings are copied into ArrRow and ArrCol, RowHeadRatePeriod runs, and then every scheme is
' walked against each non-blank RowCondition and ColCondition pair, issuing one Oracle or SQL
' Server query per cell. All results gather in one DataTable whose column layout comes from a
' template query: a 13-amount, 13-count summary layout when intIndividual is 1, or a per-deposit
' detail layout when it is 0. That table feeds the main report and, for the summary, two
' grand-total subreports; blndata tells the caller whether a document came back.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient

Partial Public Class dALM
    Inherits DataCommon

#Region "ALM Fixed Deposit Amount Based On Rates Report"

    ''' <summary>
    ''' Returns the filled report, or Nothing with blndata set to False when no scheme matches or
    ''' the report file cannot be loaded, so callers must check blndata before using the result.
    ''' intODue chooses overdue deposits (0), non-overdue deposits (1) or both added together (2).
    ''' Overdue parts always filter columns with ColConditionOvd and non-overdue parts with
    ''' ColCondition. In summary mode, ColHead is read at indexes 0 through 12 for titles, so it
    ''' needs at least 13 elements. trnDate is an optional as-of date that only some SQL Server
    ''' branches honour.
    ''' </summary>
    Public Function GetALMFDRateAmount(ByRef blndata As Boolean, ByVal lngStBranch As Integer, ByVal lngEnBranch As Integer, ByVal intStAcType As Short, ByVal intEnAcType As Short, ByVal dblStAcno As Double, ByVal dblEnAcNo As Double, ByVal varRowHead As Object, ByRef varColHead As Object, ByVal intDepAmt As Short, ByVal intIntDue As Short, ByVal intIntPaid As Short, ByVal IntPartWithdrawal As Short, ByVal intCummulative As Short, ByVal intMatAmt As Short, ByVal intODue As Short, ByVal intIndividual As Short, ByVal WorkingDate As Date, ByVal ColHead() As String, ByVal ColConditionOvd() As String, ByVal ColCondition() As String, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal pblUserName As String, ByVal pblTerminalID As Integer, ByVal OverDueTitle As String, Optional ByVal trnDate As Object = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Set True when a summary row built from a cell's results still has to be added to
        ' adoTemp1 after the result loop; detail rows are added inside the loop and reset it to
        ' False.
        Dim blnAdd As Boolean
        Dim rowVar As DataRow
        Dim rowNew As DataRow
        ' Scheme rows from adoTemp2 matching the current scheme, used to label a zero row when a
        ' summary cell query returns nothing.
        Dim depVar() As DataRow
        Dim mAcFilter, strIntDueVar, strIntRecVar As String
        ' adoTemp1 is the output table that every cell appends to and that becomes the report data
        ' source; adoTemp2 holds the distinct schemes that drive the outer loop.
        Dim adoTemp1 As DataTable
        Dim adoTemp2 As DataTable
        ' Receives the rows of one cell query; it is recreated for every row band and column band
        ' pair.
        Dim adoTable1 As DataTable
        Dim RowIndex As Short
        Dim ColIndex As Short
        ' Holds the pieces of the row head string first, then is reused for the column head
        ' string.
        Dim varArr As Object

        ' strtrn is the as-of date already formatted for SQL and quoted inside the SQL Server date
        ' filters. intMonth stays 0 unless a separate as-of date is requested, and it is passed on
        ' to MakeAmountString and gates the SQL Server as-of summary path.
        Dim strtrn As String = ""
        Dim intMonth As Short = 0

        Dim dtTable As DataTable
        adoTemp1 = New DataTable
        adoTemp2 = New DataTable
        Dim strfil, strSQL As String
        ' Loads the report file by id and exposes the loaded document as m_Report, which every
        ' later step fills and finally returns.
        Dim clsCallReport As New clsCallReport

        Try
            strfil = ""
            strIntDueVar = ""
            strIntRecVar = ""
            strSQL = ""
            ' Account-range filter appended to every query. SQL BETWEEN is inclusive, so start
            ' 1001 and end 1050 keep both end accounts. The numbers are concatenated straight into
            ' the text.
            mAcFilter = " a.acno between " & dblStAcno & " and " & dblEnAcNo

            ' strfil ends in "and" so it can sit directly in front of RowCondition. For mode 2 it
            ' is a blank, because the union queries below write their own OverdueDate tests into
            ' each half instead of using strfil.
            Select Case intODue
                Case 0
                    strfil = " a.OverdueDate is not null and "
                Case 1
                    strfil = " a.OverdueDate is null and "
                Case 2
                    'Show both overdue and non-overdue
                    strfil = " "
            End Select

            ' The separate as-of date is used only when trnDate is supplied and differs from
            ' WorkingDate. Passing trnDate equal to WorkingDate behaves exactly like omitting it:
            ' intMonth stays 0 and strtrn is the working date.
            If Not IsNothing(trnDate) AndAlso WorkingDate <> trnDate Then
                intMonth = 1
                strtrn = GetDateStringForSQL(trnDate, False)
            Else
                ' Even without trnDate, strtrn is filled, because the SQL Server detail queries
                ' always compare deposit and closing dates against it.
                strtrn = GetDateStringForSQL(WorkingDate, False)
            End If

            'Call Generating Array for Rows
            varArr = Split(varRowHead, "|")

            ' Copies pieces 0 through UBound-1, so the piece at UBound is not copied. With
            ' "5|10|15|" that is the empty tail, and ArrRow(0..2) become "5", "10" and "15".
            For RowIndex = 0 To UBound(varArr) - 1
                ArrRow(RowIndex) = varArr(RowIndex)
            Next

            ' Zeroes every slot from UBound up to 12, so ArrRow ends with exactly indexes 0 to 12
            ' set. In the example, slots 3 through 12 become 0. ArrRow must therefore have room
            ' for 13 entries.
            For RowIndex = UBound(varArr) To 12
                ArrRow(RowIndex) = 0
            Next

            ' Same copy-then-zero pattern for the column head string into ArrCol. For example,
            ' "1000|5000|" copies two values and zeroes slots 2 through 12.
            varArr = Split(varColHead, "|")
            For ColIndex = 0 To UBound(varArr) - 1
                ArrCol(ColIndex) = varArr(ColIndex)
            Next

            For ColIndex = UBound(varArr) To 12
                ArrCol(ColIndex) = 0
            Next

            ' RowCondition and RowHead are read only after this call, so it must stay ahead of the
            ' scheme loop and after ArrRow and ArrCol are filled.
            Call RowHeadRatePeriod()

            ' Summary template whose column ordinals matter. col0 to col12 sit at ordinals 0 to
            ' 12, then RwHead, scheme, AccountName and repindex at 13 to 16, and sum0 to sum12 at
            ' 17 to 29. This is why later code writes amounts at ColIndex and counts at ColIndex +
            ' 17. The accounts.acno = 0 filter limits what rows the query brings back, so it
            ' serves mainly for its column layout.
            If intIndividual = 1 Then
                strSQL = "select depositamount as col0,depositamount as col1,depositamount as col2, " & _
                    " depositamount as col3,depositamount as col4,depositamount as col5, " & _
                    " depositamount as col6,depositamount as col7,depositamount as col8, " & _
                    " depositamount as col9,depositamount as col10,depositamount as col11, " & _
                    " depositamount as col12,accounts.name as RwHead, scheme, accounts.name as AccountName, " & _
                    " scheme as repindex,accounts.branchcode as sum0,accounts.branchcode as sum1,accounts.branchcode as sum2," & _
                    "accounts.branchcode as sum3, " & _
                    " accounts.branchcode as sum4,accounts.branchcode as sum5,accounts.branchcode as sum6,accounts.branchcode as sum7, " & _
                    " accounts.branchcode as sum8,accounts.branchcode as sum9,accounts.branchcode as sum10,accounts.branchcode as sum11, " & _
                    " accounts.branchcode as sum12 from depositmaster, accounts where depositmaster.acno = accounts.acno and accounts.acno =0  "

            ElseIf intIndividual = 0 Then
                ' Detail template: one output row per deposit, with account, deposit number,
                ' dates, amounts and balance, plus RwHead and ClHead labels so the report can
                ' group by band. The a.Acno = 0 filter again limits which rows come back.
                strSQL = "select " & " b.name as RwHead, b.name as ClHead,a.scheme,c.accountname,a.scheme as repindex, " & _
                    " a.acno as acn,c.alphacode,a.depositnumber as DepNo ," & _
                    " a.depositdate as DepDate, " & _
                    " a.depositamount as DepAmount,a.maturitydate as MatDate," & _
                    "a.maturityamount as MatAmount, " & _
                    " a.depositamount as balance" & _
                    " from depositmaster a, accounts b, accounttype c " & _
                    " Where a.Acno = b.Acno " & _
                    " and c.currencycode = b.currencycode" & _
                    " And b.AcType = c.Code" & _
                    " and a.Acno =0 "
            End If

            ' The table is loaded once here and then only appended to. It becomes the data source
            ' for the main report and, in summary mode, both subreports.
            adoTemp1 = OpenDataTable(strSQL, adoTemp1, TableName, True)

            ' Distinct schemes that have deposits in the account range and whose scheme code lies
            ' in the requested range. The currency codes are compared case-insensitively, and
            ' ordering by scheme fixes the order in which schemes are processed and rows are
            ' appended.
            strSQL = "Select distinct a.Scheme,b.AccountName " & _
                  "From DepositMaster a, AccountType b , accounts c " & _
                  " Where b.code = a.Scheme and a.acno = c.acno and UPPER(c.currencycode) = UPPER(b.currencycode) and " & mAcFilter & _
                  " and a.scheme between " & intStAcType & " and " & intEnAcType & _
                  " order by a.Scheme "
            adoTemp2 = OpenDataTable(strSQL, adoTemp2, TableName, True)

            'Exit Function for No Records
            If adoTemp2.Rows.Count <= 0 Then
                blndata = False
                GetALMFDRateAmount = Nothing
                Exit Function
            End If

            ' Each scheme gets its own full pass over all row and column bands, so the number of
            ' queries grows as schemes × row bands × column bands. For example, 3 schemes × 4 × 5
            ' bands gives 60 cell queries.
            For Each rowVar In adoTemp2.Rows
                ' strIntDueVar and strIntRecVar start empty and are only spliced into SQL after
                ' this call. The call receives them together with the scheme, the amount-component
                ' flags, intMonth and trnDate. The due expression is used for non-overdue parts
                ' and the received expression for overdue parts.
                MakeAmountString(rowVar("Scheme"), strIntDueVar, strIntRecVar, intDepAmt, intIntDue, intIntPaid, IntPartWithdrawal, intCummulative, intMatAmt, intMonth, trnDate)
                ' Runs once per scheme, with that scheme's two expressions, before any of its cell
                ' queries.
                Call MakeColHead(strIntDueVar, strIntRecVar)

                ' At most 13 row bands (0 to 12). The loop stops at the first blank RowCondition,
                ' so bands must be contiguous from index 0. If RowCondition(4) is blank, only
                ' bands 0 to 3 are queried, even if later entries are filled.
                For RowIndex = 0 To 12
                    If Trim(RowCondition(RowIndex)) = "" Then
                        Exit For
                    End If

                    dtTable = adoTemp1
                    rowNew = adoTemp1.NewRow

                    If intIndividual = 1 Then
                        For ColIndex = 0 To 12
                            rowNew(ColIndex) = 0
                            rowNew(ColIndex + 17) = 0
                        Next
                    End If

                    ' At most 13 column bands, ending at the first blank ColCondition. Only
                    ' ColCondition is tested here, even when the query for this column uses
                    ' ColConditionOvd, so the two arrays must be blank at the same positions.
                    For ColIndex = 0 To 12
                        If Trim(ColCondition(ColIndex)) = "" Then Exit For

                        ' Chooses the SQL dialect. Oracle branches use nvl and compare currency
                        ' codes with UPPER. SQL Server branches use IsNull and compare currency
                        ' codes directly. The Oracle branches apply no as-of date filters.
                        If DBType = DataBaseTypeEnum.Oracle Then

                            If intIndividual = 1 Then

                                ' Overdue summary cell: sums the received expression and counts
                                ' deposits for this scheme, row band and overdue column band. Both
                                ' the account and the deposit must have a status other than 9,
                                ' with a null status counted as 0.
                                If intODue = 0 Then

                                    'the deposit account is overdue(inspite of overdue calculation parameter)
                                    strSQL = " select nvl(sum(" & strIntRecVar & "),0) as DepAmt, nvl(count(*),0) as TotRec, a.scheme, " & _
                                           " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                           " Where a.Acno = b.Acno and UPPER(c.currencycode) = UPPER(b.currencycode) And a.scheme = c.Code And nvl(b.Status,0) <> 9 And nvl(a.status,0) <>9 " & _
                                           " and " & mAcFilter & " and " & strfil & RowCondition(RowIndex) & " and " & ColConditionOvd(ColIndex) & " and scheme = " & rowVar("Scheme") & " group by a.scheme, c.AccountName "


                                    'the deposit account not is overdue(inspite of overdue calculation parameter)
                                ElseIf intODue = 1 Then
                                    ' Non-overdue summary cell: same shape as the overdue one, but
                                    ' it sums the due expression and uses ColCondition.
                                    strSQL = " select nvl(sum(" & strIntDueVar & "),0) as DepAmt, nvl(count(*),0) as TotRec, a.scheme, " & _
                                      " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                      " Where a.Acno = b.Acno and UPPER(c.currencycode) = UPPER(b.currencycode) And a.scheme = c.Code And nvl(b.Status,0) <> 9 And nvl(a.status,0) <>9 " & _
                                      " and " & mAcFilter & " and " & strfil & RowCondition(RowIndex) & " and " & ColCondition(ColIndex) & " and scheme = " & rowVar("Scheme") & " group by a.scheme, c.AccountName "


                                    'Overdue and NonOverDue
                                ElseIf intODue = 2 Then
                                    ' Mode 2 builds two grouped selects: overdue rows with
                                    ' ColConditionOvd and the received expression, and non-overdue
                                    ' rows with ColCondition and the due expression. Up to two
                                    ' result rows can come back, and the result loop adds them
                                    ' together.
                                    strSQL = " select nvl(sum(" & strIntRecVar & "),0) as DepAmt, nvl(count(*),0) as TotRec, a.scheme, " & _
                                      " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                      " Where a.Acno = b.Acno and UPPER(c.currencycode) = UPPER(b.currencycode) And a.scheme = c.Code And nvl(b.Status,0) <> 9 And nvl(a.status,0) <>9 " & _
                                      " and " & mAcFilter & " and OverdueDate is not null and " & RowCondition(RowIndex) & " and " & ColConditionOvd(ColIndex) & " and scheme = " & rowVar("Scheme") & " group by a.scheme, c.AccountName "


                                    ' UNION ALL keeps both halves even when they return identical
                                    ' amounts and counts. Plain UNION would collapse equal rows
                                    ' and lose one half from the total.
                                    strSQL = strSQL & " Union all "


                                    strSQL = strSQL & " select nvl(sum(" & strIntDueVar & "),0) as DepAmt, nvl(count(*),0) as TotRec, a.scheme, " & _
                                       " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                       " Where a.Acno = b.Acno and UPPER(c.currencycode) = UPPER(b.currencycode) And a.scheme = c.Code And nvl(b.Status,0) <> 9 And nvl(a.status,0) <>9 " & _
                                       " and " & mAcFilter & " and OverdueDate is null and " & RowCondition(RowIndex) & " and " & ColCondition(ColIndex) & " and scheme = " & rowVar("Scheme") & " group by a.scheme, c.AccountName "
                                End If


                            ElseIf intIndividual = 0 Then

                                ' Detail rows for overdue deposits. Balance is DepositAmount +
                                ' InterestAmount − (InterestPaid + PartWithdrawal +
                                ' CummulativeTax), with nulls read as 0. For example, 10000 + 800
                                ' − (300 + 0 + 80) = 10420.
                                If intODue = 0 Then

                                    strSQL = "Select a.acno as acn, a.acno, a.depositnumber as SerialNumber, a.DepositDate, " & _
                                            " a.DepositAmount, a.MaturityDate, a.MaturityAmount, " & _
                                            " (nvl(a.DepositAmount,0)+nvl(a.InterestAmount,0))- " & _
                                            " (nvl(a.InterestPaid,0)+nvl(a.PartWithdrawal,0)+nvl(a.CummulativeTax,0)) as Balance, " & _
                                            " a.Scheme , b.AlphaCode, b.AccountName " & _
                                            " from DepositMaster a, accounttype b, accounts c " & _
                                            " Where a.Scheme = b.Code And a.Acno = c.Acno and UPPER(c.currencycode) = UPPER(b.currencycode) and " & mAcFilter & _
                                            " and " & strfil & RowCondition(RowIndex) & " and " & ColConditionOvd(ColIndex) & " and nvl(c.status,0)<>9 and nvl(a.status,0) <>9 " & _
                                            " and a.scheme= " & rowVar("Scheme") & " order by a.acno"

                                ElseIf intODue = 1 Then

                                    ' Non-overdue detail rows: same balance formula, with
                                    ' ColCondition in place of ColConditionOvd.
                                    strSQL = "Select a.acno as acn, a.acno, a.depositnumber as SerialNumber, a.DepositDate, " & _
                                           " a.DepositAmount, a.MaturityDate, a.MaturityAmount, " & _
                                           " (nvl(a.DepositAmount,0)+nvl(a.InterestAmount,0))- " & _
                                           " (nvl(a.InterestPaid,0)+nvl(a.PartWithdrawal,0)+nvl(a.CummulativeTax,0)) as Balance, " & _
                                           " a.Scheme , b.AlphaCode, b.AccountName " & _
                                           " from DepositMaster a, accounttype b, accounts c " & _
                                           " Where a.Scheme = b.Code and UPPER(c.currencycode) = UPPER(b.currencycode) And a.Acno = c.Acno and " & mAcFilter & _
                                           " and " & strfil & RowCondition(RowIndex) & " and " & ColCondition(ColIndex) & " and nvl(c.status,0)<>9 and nvl(a.status,0) <>9 " & _
                                           " and a.scheme= " & rowVar("Scheme") & " order by a.acno"

                                ElseIf intODue = 2 Then

                                    ' Overdue half of the combined detail listing. It has no ORDER
                                    ' BY, because the order-by clause on the second half applies
                                    ' to the whole UNION ALL result.
                                    strSQL = "Select a.acno as acn, a.acno, a.depositnumber as SerialNumber, a.DepositDate," & _
                                            "a.DepositAmount, a.MaturityDate, a.MaturityAmount, (nvl(a.DepositAmount,0)+nvl(a.InterestAmount,0))- (nvl(a.InterestPaid,0)+nvl(a.PartWithdrawal,0)+nvl(a.CummulativeTax,0)) as" & _
                                            " Balance, a.Scheme , b.AlphaCode, b.AccountName " & _
                                            " from DepositMaster a, accounttype b, accounts c " & _
                                            " Where a.Scheme = b.Code And a.Acno = c.Acno and UPPER(c.currencycode) = UPPER(b.currencycode) and " & mAcFilter & _
                                            " and a.OverdueDate is not null and " & RowCondition(RowIndex) & " and " & ColConditionOvd(ColIndex) & " and nvl(c.status,0)<>9 and nvl(a.status,0) <>9 " & _
                                            " and a.scheme= " & rowVar("Scheme")

                                    strSQL = strSQL & " union all "

                                    ' Non-overdue half. Its closing "order by a.acno" sorts the
                                    ' combined set, so overdue and non-overdue deposits of one
                                    ' account come out interleaved by account number.
                                    strSQL = strSQL & " Select a.acno as acn, a.acno, a.depositnumber as SerialNumber, a.DepositDate," & _
                                            "a.DepositAmount, a.MaturityDate, a.MaturityAmount,(nvl(a.DepositAmount,0)+nvl(a.InterestAmount,0))-(nvl(a.InterestPaid,0)+nvl(a.PartWithdrawal,0)+nvl(a.CummulativeTax,0)) as" & _
                                            " Balance,a.Scheme , b.AlphaCode, b.AccountName " & _
                                            " from DepositMaster a, accounttype b, accounts c " & _
                                            " Where a.Scheme = b.Code And a.Acno = c.Acno and UPPER(c.currencycode) = UPPER(b.currencycode) and " & mAcFilter & _
                                            " and OverdueDate is null and " & RowCondition(RowIndex) & " and " & ColCondition(ColIndex) & " and nvl(c.status,0)<>9 and nvl(a.status,0) <>9 " & _
                                            " and a.scheme= " & rowVar("Scheme") & " order by a.acno"
                                End If
                            End If


                        ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
                            ' SQL Server summary cells. There are two paths: an as-of path when a
                            ' separate as-of date was requested (intMonth not 0), and a
                            ' current-state path otherwise.
                            If intIndividual = 1 Then

                                If intMonth <> 0 Then
                                    ' The CTE named temp computes one amount per deposit (acno
                                    ' plus depositnumber). The outer select then joins back on
                                    ' both keys to sum and count only the deposits that passed the
                                    ' as-of filters.
                                    strSQL = " with temp as ( select a.acno,a.depositnumber,"
                                    ' IIf picks the due expression only for mode 1. Modes 0 and 2
                                    ' put the received expression into temp, so both halves of a
                                    ' mode 2 union sum that same column.
                                    strSQL = strSQL & IIf(intODue = 1, strIntDueVar, strIntRecVar) & " as DepAmt "

                                    ' As-of filters: the deposit date and any renewal date are on
                                    ' or before strtrn, and the deposit is either open with a
                                    ' status other than 9 or has status 9 with a closing date
                                    ' after strtrn. A deposit closed after the as-of date is
                                    ' therefore still counted as live on that date.
                                    strSQL = strSQL & _
                                          "from DepositMaster a,accounts b, accounttype c " & _
                                          " Where a.Acno = b.Acno and c.currencycode = b.currencycode  And a.scheme = c.Code And IsNull(b.Status,0) <> 9  and " & mAcFilter & " and " & strfil & _
                                          RowCondition(RowIndex) & " and " & ColConditionOvd(ColIndex) & " and scheme = " & rowVar("Scheme") & _
                                          " and a.dateofdeposit<='" & strtrn & "'" & _
                                          " and (a.Renewaldate<='" & strtrn & "'  or a.renewaldate is null ) " & _
                                          " and ((IsNull(a.Status,0)=9 and (a.closingdate>'" & strtrn & "')) or (a.closingdate is null and IsNull(a.status,0)<>9))) "

                                    ' Overdue as-of summary: the outer query repeats the band,
                                    ' scheme and date filters and groups by scheme and name, so
                                    ' one row per scheme comes back with the summed temp amounts.
                                    If intODue = 0 Then
                                        strSQL = strSQL & _
                                        " select isnull(sum(temp.DepAmt),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                        " c.AccountName from DepositMaster a inner join temp on a.acno = temp.acno and a.depositnumber= temp.depositnumber,accounts b, accounttype c " & _
                                        " Where a.Acno = b.Acno and c.currencycode = b.currencycode " & _
                                        " And a.scheme = c.Code And IsNull(b.Status,0) <> 9 " & _
                                        " and " & mAcFilter & " and " & strfil & _
                                        RowCondition(RowIndex) & _
                                        " and " & ColConditionOvd(ColIndex) & _
                                        " and a.dateofdeposit<='" & strtrn & "'" & _
                                        " and (a.Renewaldate<='" & strtrn & "'  or a.renewaldate is null ) " & _
                                        " and ((IsNull(a.Status,0)=9 and (a.closingdate>'" & strtrn & "')) or (a.closingdate is null and IsNull(a.status,0)<>9)) " & _
                                        " and scheme = " & rowVar("Scheme") & " group by a.scheme, c.AccountName "

                                    ElseIf intODue = 1 Then
                                        ' Non-overdue as-of summary: the same outer query with
                                        ' ColCondition in place of ColConditionOvd.
                                        strSQL = strSQL & _
                                           " select isnull(sum(temp.DepAmt),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                           " c.AccountName from DepositMaster a inner join temp on a.acno = temp.acno and a.depositnumber= temp.depositnumber,accounts b, accounttype c " & _
                                           " Where a.Acno = b.Acno and c.currencycode = b.currencycode " & _
                                           " And a.scheme = c.Code And IsNull(b.Status,0) <> 9 and " & mAcFilter & " and " & strfil & _
                                           RowCondition(RowIndex) & _
                                           " and " & ColCondition(ColIndex) & _
                                           " and scheme = " & rowVar("Scheme") & _
                                           " and a.dateofdeposit<='" & strtrn & "'" & _
                                           " and (a.Renewaldate<='" & strtrn & "'  or a.renewaldate is null ) " & _
                                           " and ((IsNull(a.Status,0)=9 and (a.closingdate>'" & strtrn & "')) or (a.closingdate is null and IsNull(a.status,0)<>9)) " & _
                                    " group by a.scheme, c.AccountName "

                                    ElseIf intODue = 2 Then
                                        'Overdue

                                        strSQL = strSQL & " select isnull(sum(temp.DepAmt),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                        " c.AccountName from DepositMaster a inner join temp on a.acno = temp.acno and a.depositnumber= temp.depositnumber,accounts b, accounttype c " & _
                                        " Where a.Acno = b.Acno and c.currencycode = b.currencycode " & _
                                        " And a.scheme = c.Code And IsNull(b.Status,0) <> 9  and " & mAcFilter & " and OverdueDate is not null and " & _
                                        RowCondition(RowIndex) & _
                                        " and " & ColConditionOvd(ColIndex) & _
                                        " and scheme = " & rowVar("Scheme") & _
                                        " and a.dateofdeposit<='" & strtrn & "'" & _
                                        " and (a.Renewaldate<='" & strtrn & "'  or a.renewaldate is null ) " & _
                                        " and ((IsNull(a.Status,0)=9 and (a.closingdate>'" & strtrn & "')) or (a.closingdate is null and IsNull(a.status,0)<>9)) " & _
                                        " group by a.scheme, c.AccountName "
                                        ' Joins the overdue and non-overdue as-of halves. Both
                                        ' reference the same temp CTE, which was itself built with
                                        ' ColConditionOvd and the strfil prefix.
                                        strSQL = strSQL & " Union all "

                                        'NonOverdue
                                        strSQL = strSQL & " select isnull(sum(temp.DepAmt),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                         " c.AccountName from DepositMaster a inner join temp on a.acno = temp.acno and a.depositnumber= temp.depositnumber,accounts b, accounttype c " & _
                                         " Where a.Acno = b.Acno and c.currencycode = b.currencycode" & _
                                         " And a.scheme = c.Code And IsNull(b.Status,0) <> 9 " & _
                                         " and " & mAcFilter & _
                                         " and OverdueDate is null and " & RowCondition(RowIndex) & _
                                         " and " & ColCondition(ColIndex) & _
                                         " and scheme = " & rowVar("Scheme") & _
                                         " and a.dateofdeposit<='" & strtrn & "'" & _
                                         " and (a.Renewaldate<='" & strtrn & "'  or a.renewaldate is null ) " & _
                                         " and ((IsNull(a.Status,0)=9 and (a.closingdate>'" & strtrn & "')) or (a.closingdate is null and IsNull(a.status,0)<>9)) " & _
                                         " group by a.scheme, c.AccountName "


                                    End If

                                Else
                                    ' Current-state SQL Server summaries mirror the Oracle ones
                                    ' with IsNull, excluding status 9 on both the account and the
                                    ' deposit and applying no date filters.
                                    If intODue = 0 Then
                                        strSQL = " select isnull(sum(" & strIntRecVar & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                                 " c.AccountName from DepositMaster a ,accounts b, accounttype c " & _
                                                 " Where a.Acno = b.Acno and c.currencycode = b.currencycode  And a.scheme = c.Code And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                                 " and " & mAcFilter & " and " & strfil & RowCondition(RowIndex) & " and " & ColConditionOvd(ColIndex) & " and scheme = " & rowVar("Scheme") & " group by a.scheme, c.AccountName "

                                    ElseIf intODue = 1 Then
                                        strSQL = " select isnull(sum(" & strIntDueVar & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                                 " c.AccountName from DepositMaster a ,accounts b, accounttype c " & _
                                                 " Where a.Acno = b.Acno and c.currencycode = b.currencycode  And a.scheme = c.Code And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                                 " and " & mAcFilter & " and " & strfil & RowCondition(RowIndex) & " and " & ColCondition(ColIndex) & " and scheme = " & rowVar("Scheme") & " group by a.scheme, c.AccountName "


                                    ElseIf intODue = 2 Then
                                        ' Overdue half of the current-state mode 2 summary. The
                                        ' received expression pairs with ColConditionOvd here, and
                                        ' the due expression pairs with ColCondition in the second
                                        ' half.
                                        strSQL = " select isnull(sum(" & strIntRecVar & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                                " c.AccountName from DepositMaster a ,accounts b, accounttype c " & _
                                                " Where a.Acno = b.Acno and c.currencycode = b.currencycode  And a.scheme = c.Code And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                                " and " & mAcFilter & " and OverdueDate is not null and " & RowCondition(RowIndex) & " and " & ColConditionOvd(ColIndex) & " and scheme = " & rowVar("Scheme") & " group by a.scheme, c.AccountName "


                                        ' UNION ALL keeps both halves even when their totals and
                                        ' counts are equal.
                                        strSQL = strSQL & " Union all "

                                        strSQL = strSQL & " select isnull(sum(" & strIntDueVar & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                                " c.AccountName from DepositMaster a ,accounts b, accounttype c " & _
                                                " Where a.Acno = b.Acno and c.currencycode = b.currencycode And a.scheme = c.Code And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                                " and " & mAcFilter & " and OverdueDate is null and " & RowCondition(RowIndex) & " and " & ColCondition(ColIndex) & " and scheme = " & rowVar("Scheme") & " group by a.scheme, c.AccountName "

                                    End If

                                End If

                            ElseIf intIndividual = 0 Then

                                ' SQL Server detail rows differ from Oracle: Balance is the
                                ' received expression rather than the fixed formula. The date
                                ' filters always apply, using strtrn, which is the working date
                                ' when no as-of date was given. Deposit status is filtered only
                                ' through the closing-date test.
                                If intODue = 0 Then
                                    strSQL = "Select a.acno as acn, a.acno, a.depositnumber as SerialNumber, a.DepositDate, " & _
                                            " a.DepositAmount, a.MaturityDate, a.MaturityAmount, " & _
                                            " " & strIntRecVar & " as Balance, " & _
                                            " a.Scheme , b.AlphaCode, b.AccountName " & _
                                            " from DepositMaster a, accounttype b, accounts c " & _
                                            " Where a.Scheme = b.Code and c.currencycode = b.currencycode And a.Acno = c.Acno " & _
                                            " and " & mAcFilter & " and " & strfil & RowCondition(RowIndex) & " and " & ColConditionOvd(ColIndex) & " and isNull(c.status,0)<>9 and a.scheme= " & rowVar("Scheme") & _
                                            " and a.depositdate<='" & strtrn & "'" & _
                                            " and ((IsNull(a.Status,0)=9 and (a.closingdate>'" & strtrn & "')) or (a.closingdate is null and IsNull(a.status,0)<>9)) " & _
                                            " order by a.acno"

                                ElseIf intODue = 1 Then
                                    ' Non-overdue detail rows. Balance is still taken from the
                                    ' received expression, not the due expression, and the filter
                                    ' uses ColCondition.
                                    strSQL = "Select a.acno as acn, a.acno, a.depositnumber as SerialNumber, a.DepositDate, " & _
                                          " a.DepositAmount, a.MaturityDate, a.MaturityAmount, " & _
                                          " " & strIntRecVar & " as Balance, " & _
                                          " a.Scheme , b.AlphaCode, b.AccountName " & _
                                          " from DepositMaster a, accounttype b, accounts c " & _
                                          " Where a.Scheme = b.Code and c.currencycode = b.currencycode And a.Acno = c.Acno " & _
                                          " and " & mAcFilter & " and " & strfil & RowCondition(RowIndex) & " and " & ColCondition(ColIndex) & " and IsNull(c.status,0)<>9 and a.scheme= " & rowVar("Scheme") & _
                                          " and a.depositdate<='" & strtrn & "'" & _
                                          " and ((IsNull(a.Status,0)=9 and (a.closingdate>'" & strtrn & "')) or (a.closingdate is null and IsNull(a.status,0)<>9)) " & _
                                          " order by a.acno"

                                ElseIf intODue = 2 Then
                                    ' Overdue half of the combined SQL Server detail listing. It
                                    ' is unordered, because the trailing ORDER BY of the second
                                    ' half sorts the whole union.
                                    strSQL = "Select a.acno as acn, a.acno, a.depositnumber as SerialNumber, a.DepositDate, " & _
                                           " a.DepositAmount, a.MaturityDate, a.MaturityAmount, " & _
                                           " " & strIntRecVar & " as Balance, " & _
                                           " a.Scheme , b.AlphaCode, b.AccountName " & _
                                           " from DepositMaster a, accounttype b, accounts c " & _
                                           " Where a.Scheme = b.Code And a.Acno = c.Acno and c.currencycode = b.currencycode " & _
                                           " and " & mAcFilter & " and a.OverdueDate is not null and " & RowCondition(RowIndex) & " and " & ColConditionOvd(ColIndex) & " and IsNull(c.status,0)<>9 and a.scheme= " & rowVar("Scheme") & _
                                           " and a.depositdate<='" & strtrn & "'" & _
                                           " and ((IsNull(a.Status,0)=9 and (a.closingdate>'" & strtrn & "')) or (a.closingdate is null and IsNull(a.status,0)<>9)) "

                                    strSQL = strSQL & " union all "

                                    ' Non-overdue half of the combined listing. It carries the
                                    ' same as-of filters and the order-by clause for the union.
                                    strSQL = strSQL & " Select a.acno as acn, a.acno, a.depositnumber as SerialNumber, a.DepositDate, " & _
                                           " a.DepositAmount, a.MaturityDate, a.MaturityAmount, " & _
                                           " " & strIntRecVar & " as Balance, a.Scheme , b.AlphaCode, b.AccountName " & _
                                           " from DepositMaster a, accounttype b, accounts c " & _
                                           " Where a.Scheme = b.Code And a.Acno = c.Acno and c.currencycode = b.currencycode " & _
                                           " and " & mAcFilter & " and OverdueDate is null and " & RowCondition(RowIndex) & " and " & ColCondition(ColIndex) & " and IsNull(c.status,0)<>9 and a.scheme= " & rowVar("Scheme") & _
                                           " and a.depositdate<='" & strtrn & "'" & _
                                           " and ((IsNull(a.Status,0)=9 and (a.closingdate>'" & strtrn & "')) or (a.closingdate is null and IsNull(a.status,0)<>9)) " & _
                                           " order by a.acno"

                                End If
                            End If
                        ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
                            If intIndividual = 1 Then

                                If intODue = 0 Then
                                    strSQL = " select isnull(sum(" & strIntRecVar & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                           " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                           " Where a.Acno = b.Acno and c.currencycode = b.currencycode And a.scheme = c.Code And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                           " and " & mAcFilter & " and " & strfil & _
                                           RowCondition(RowIndex) & " and " & ColConditionOvd(ColIndex) & " and scheme = " & _
                                           rowVar("Scheme") & " group by a.scheme, c.AccountName "

                                ElseIf intODue = 1 Then
                                    strSQL = " select isnull(sum(" & strIntDueVar & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                                " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                                " Where a.Acno = b.Acno and c.currencycode = b.currencycode And a.scheme = c.Code And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                                " and " & mAcFilter & " and " & strfil & _
                                                RowCondition(RowIndex) & " and " & ColCondition(ColIndex) & " and scheme = " & _
                                                rowVar("Scheme") & " group by a.scheme, c.AccountName "


                                ElseIf intODue = 2 Then
                                    strSQL = " select isnull(sum(" & strIntRecVar & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                              " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                              " Where a.Acno = b.Acno and c.currencycode = b.currencycode And a.scheme = c.Code And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                              " and " & mAcFilter & " and OverdueDate is not null and " & _
                                              RowCondition(RowIndex) & " and " & ColConditionOvd(ColIndex) & " and scheme = " & _
                                              rowVar("Scheme") & " group by a.scheme, c.AccountName "


                                    strSQL = strSQL & " Union all "

                                    strSQL = strSQL & " select isnull(sum(" & strIntDueVar & "),0) as DepAmt, isnull(count(*),0) as TotRec, a.scheme, " & _
                                                 " c.AccountName from DepositMaster a,accounts b, accounttype c " & _
                                                 " Where a.Acno = b.Acno and c.currencycode = b.currencycode And a.scheme = c.Code And IsNull(b.Status,0) <> 9 And IsNull(a.status,0) <>9 " & _
                                                 " and " & mAcFilter & " and OverdueDate is null and " & _
                                                 RowCondition(RowIndex) & " and " & ColCondition(ColIndex) & " and scheme = " & _
                                                 rowVar("Scheme") & " group by a.scheme, c.AccountName "

                                End If


                            ElseIf intIndividual = 0 Then
                                If intODue = 0 Then
                                    strSQL = "Select a.acno as acn, a.acno, a.depositnumber as SerialNumber, a.DepositDate, " & _
                                            " a.DepositAmount, a.MaturityDate, a.MaturityAmount, " & _
                                            " (isnull(a.DepositAmount,0)+isnull(a.InterestAmount,0))- " & _
                                            " (isnull(a.InterestPaid,0)+isnull(a.PartWithdrawal,0)+isnull(a.CummulativeTax,0)) as Balance, " & _
                                            " a.Scheme , b.AlphaCode, b.AccountName " & _
                                            " from DepositMaster a, accounttype b, accounts c " & _
                                            " Where a.Scheme = b.Code And a.Acno = c.Acno and c.currencycode = b.currencycode " & _
                                            " and " & mAcFilter & " and " & strfil & _
                                            RowCondition(RowIndex) & " and " & ColConditionOvd(ColIndex) & " and IsNull(c.status,0)<>9 and IsNull(a.status,0) <>9 " & _
                                            " and a.scheme= " & rowVar("Scheme") & " order by a.acno"


                                ElseIf intODue = 1 Then
                                    strSQL = "Select a.acno as acn, a.acno, a.depositnumber as SerialNumber, a.DepositDate, " & _
                                          " a.DepositAmount, a.MaturityDate, a.MaturityAmount, " & _
                                          " (isnull(a.DepositAmount,0)+isnull(a.InterestAmount,0))- " & _
                                          " (isnull(a.InterestPaid,0)+isnull(a.PartWithdrawal,0)+isnull(a.CummulativeTax,0)) as Balance, " & _
                                          " a.Scheme , b.AlphaCode, b.AccountName " & _
                                          " from DepositMaster a, accounttype b, accounts c " & _
                                          " Where a.Scheme = b.Code And a.Acno = c.Acno and c.currencycode = b.currencycode " & _
                                          " and " & mAcFilter & " and " & strfil & _
                                          RowCondition(RowIndex) & " and " & ColCondition(ColIndex) & " and IsNull(c.status,0)<>9 and IsNull(a.status,0) <>9 " & _
                                          " and a.scheme= " & rowVar("Scheme") & " order by a.acno"


                                ElseIf intODue = 2 Then
                                    strSQL = "Select a.acno as acn, a.acno, a.depositnumber as SerialNumber, a.DepositDate, " & _
                                                " a.DepositAmount, a.MaturityDate, a.MaturityAmount, " & _
                                                " (isnull(a.DepositAmount,0)+isnull(a.InterestAmount,0))- " & _
                                                " (isnull(a.InterestPaid,0)+isnull(a.PartWithdrawal,0)+isnull(a.CummulativeTax,0)) as Balance, " & _
                                                " a.Scheme , b.AlphaCode, b.AccountName " & _
                                                " from DepositMaster a, accounttype b, accounts c " & _
                                                " Where a.Scheme = b.Code And a.Acno = c.Acno and c.currencycode = b.currencycode " & _
                                                " and " & mAcFilter & " and a.OverdueDate is not null and " & _
                                                RowCondition(RowIndex) & " and " & ColConditionOvd(ColIndex) & " and IsNull(c.status,0)<>9 and IsNull(a.status,0) <>9 " & _
                                                " and a.scheme= " & rowVar("Scheme")

                                    strSQL = strSQL & " union all "

                                    strSQL = strSQL & " Select a.acno as acn, a.acno, a.depositnumber as SerialNumber, a.DepositDate, " & _
                                                " a.DepositAmount, a.MaturityDate, a.MaturityAmount, " & _
                                                " (isnull(a.DepositAmount,0)+isnull(a.InterestAmount,0))- " & _
                                                " (isnull(a.InterestPaid,0)+isnull(a.PartWithdrawal,0)+isnull(a.CummulativeTax,0)) as Balance, " & _
                                                " a.Scheme , b.AlphaCode, b.AccountName " & _
                                                " from DepositMaster a, accounttype b, accounts c " & _
                                                " Where a.Scheme = b.Code And a.Acno = c.Acno and c.currencycode = b.currencycode " & _
                                                " and " & mAcFilter & " and OverdueDate is null and " & _
                                                RowCondition(RowIndex) & " and " & ColCondition(ColIndex) & " and IsNull(c.status,0)<>9 and IsNull(a.status,0) <>9 " & _
                                                " and a.scheme= " & rowVar("Scheme") & " order by a.acno"

                                End If
                            End If

                        End If

                        ' A fresh table per cell, so results from the previous cell cannot leak
                        ' into this one.
                        adoTable1 = New DataTable
                        ' Every query passes through ReplaceIsNull before it runs, whichever
                        ' dialect branch built it.
                        strSQL = ReplaceIsNull(strSQL)
                        adoTable1 = OpenDataTable(strSQL, adoTable1, TableName, True)

                        ' A cell with results adds either one summary row or one detail row per
                        ' deposit. A cell with no results is handled in the Else branch.
                        If adoTable1.Rows.Count > 0 Then
                            For Each dtrow As System.Data.DataRow In adoTable1.Rows
                                ' A new row is made for each result row. In summary mode only the
                                ' row made on the last pass is kept for adding after the loop, and
                                ' its values cover the whole result table.
                                rowNew = adoTemp1.NewRow
                                If intIndividual = 1 Then
                                    blnAdd = True
                                    rowNew("RwHead") = RowHead(RowIndex)
                                    rowNew("Scheme") = dtrow("Scheme")
                                    rowNew("AccountName") = dtrow("AccountName")
                                    rowNew("RepIndex") = RowIndex
                                    ' Compute sums DEPAMT across all rows of the cell result, so
                                    ' the two halves of a mode 2 union become one figure. For
                                    ' example, an overdue half of 1000 from 2 deposits and a
                                    ' non-overdue half of 500 from 1 deposit give col 1500 here
                                    ' and sum 3 at ColIndex + 17.
                                    rowNew(ColIndex) = adoTable1.Compute("SUM(DEPAMT)", "")
                                    ' The offset 17 maps column band n to sumN in the template.
                                    ' For example, band 3 writes the amount to col3 (ordinal 3)
                                    ' and the count to sum3 (ordinal 20). Other band slots in this
                                    ' row are left unset.
                                    rowNew(ColIndex + 17) = adoTable1.Compute("Sum(totrec)", "")

                                Else
                                    ' Detail mode copies each deposit straight across and adds it
                                    ' at once, labelled with its row and column band heads so the
                                    ' report can group by both.
                                    blnAdd = True
                                    rowNew("RwHead") = RowHead(RowIndex)
                                    rowNew("ClHead") = ColHead(ColIndex)
                                    rowNew("Scheme") = dtrow("Scheme")
                                    rowNew("AccountName") = dtrow("AccountName")
                                    rowNew("AlphaCode") = dtrow("AlphaCode")
                                    rowNew("RepIndex") = RowIndex
                                    rowNew("acn") = dtrow("acn")
                                    rowNew("DepNo") = dtrow("SerialNumber")
                                    rowNew("depdate") = dtrow("depositdate")
                                    rowNew("DepAmount") = dtrow("DepositAmount")
                                    rowNew("MatDate") = dtrow("maturitydate")
                                    rowNew("MatAmount") = dtrow("MaturityAmount")
                                    rowNew("Balance") = dtrow("Balance")
                                    adoTemp1.Rows.Add(rowNew)
                                    ' Cleared so the post-loop check does not add a second copy of
                                    ' the last detail row.
                                    blnAdd = False
                                End If

                            Next
                            ' Adds the single summary row for this cell. In detail mode blnAdd is
                            ' already False, so nothing more is added.
                            If blnAdd = True Then adoTemp1.Rows.Add(rowNew)
                        Else

                            ' An empty summary cell still gets a row with zero amount and count,
                            ' so every row band appears for the scheme even when it has no
                            ' deposits.
                            If intIndividual = 1 Then
                                rowNew = adoTemp1.NewRow
                                rowNew("RwHead") = RowHead(RowIndex)
                                ' Looks up the current scheme in the scheme list to label the zero
                                ' row. The filter text is built from the scheme value, so scheme
                                ' must be numeric for this expression to parse.
                                depVar = adoTemp2.Select("Scheme=" & rowVar("Scheme"))

                                If Not IsNothing(depVar) AndAlso depVar.Length > 0 Then
                                    rowNew("Scheme") = depVar(0).Item("Scheme")
                                    rowNew("AccountName") = depVar(0).Item("AccountName")
                                Else
                                    ' Falls back to the first scheme in the list when the lookup
                                    ' finds nothing. adoTemp2 is known to have rows here because
                                    ' the empty case exited earlier.
                                    rowNew("Scheme") = adoTemp2.Rows(0).Item("Scheme")
                                    rowNew("AccountName") = adoTemp2.Rows(0).Item("AccountName")
                                    rowNew("Scheme") = adoTemp2.Rows(0).Item("Scheme") : rowNew("AccountName") = adoTemp2.Rows(0).Item("AccountName")
                                End If
                                rowNew("RepIndex") = RowIndex
                                rowNew(ColIndex) = 0
                                rowNew(ColIndex + 17) = 0
                                adoTemp1.Rows.Add(rowNew)
                                blnAdd = True
                            Else
                                ' Detail mode adds nothing for an empty cell, so bands with no
                                ' deposits simply do not appear in the listing.
                                blnAdd = False
                            End If

                        End If

                    Next

                    dtTable = Nothing

                Next
            Next

            ' Summary mode loads the summary report and fills its header text objects. The named
            ' objects Title0 to Title12, HorTitle and VerTitle must exist in section 0 of the
            ' first area, or the CType lookup throws.
            Dim rptDef As CrystalDecisions.CrystalReports.Engine.ReportDefinition

            If intIndividual = 1 Then
                If clsCallReport.GetReport(ReportId.ALMFDRATEAMOUNTHOA, RptFileTypeEnum.rptHOA, True) Then
                    ' The whole accumulated table becomes the main report's first data table.
                    clsCallReport.m_Report.Database.Tables(0).SetDataSource(adoTemp1)

                    rptDef = clsCallReport.m_Report.ReportDefinition
                    ' IIf evaluates both branches, so ColHead(n) is read even when it is Nothing,
                    ' and the index must exist. A Nothing head shows as an empty title, and a
                    ' column band with no head still prints a blank title slot.
                    CType(rptDef.Areas(0).Sections(0).ReportObjects("Title0"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(0)) = True, "", ColHead(0))
                    CType(rptDef.Areas(0).Sections(0).ReportObjects("Title1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(1)) = True, "", ColHead(1))
                    CType(rptDef.Areas(0).Sections(0).ReportObjects("Title2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(2)) = True, "", ColHead(2))
                    CType(rptDef.Areas(0).Sections(0).ReportObjects("Title3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(3)) = True, "", ColHead(3))
                    CType(rptDef.Areas(0).Sections(0).ReportObjects("Title4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(4)) = True, "", ColHead(4))
                    CType(rptDef.Areas(0).Sections(0).ReportObjects("Title5"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(5)) = True, "", ColHead(5))
                    CType(rptDef.Areas(0).Sections(0).ReportObjects("Title6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(6)) = True, "", ColHead(6))
                    CType(rptDef.Areas(0).Sections(0).ReportObjects("Title7"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(7)) = True, "", ColHead(7))
                    CType(rptDef.Areas(0).Sections(0).ReportObjects("Title8"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(8)) = True, "", ColHead(8))
                    CType(rptDef.Areas(0).Sections(0).ReportObjects("Title9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(9)) = True, "", ColHead(9))
                    CType(rptDef.Areas(0).Sections(0).ReportObjects("Title10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(10)) = True, "", ColHead(10))
                    CType(rptDef.Areas(0).Sections(0).ReportObjects("Title11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(11)) = True, "", ColHead(11))
                    CType(rptDef.Areas(0).Sections(0).ReportObjects("Title12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(12)) = True, "", ColHead(12))
                    CType(rptDef.Areas(0).Sections(0).ReportObjects("HorTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Amounts -->"
                    CType(rptDef.Areas(0).Sections(0).ReportObjects("VerTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Rate"
                    rptDef = Nothing
                Else
                    blndata = False
                    GetALMFDRateAmount = Nothing
                    Exit Function
                End If
            Else
                ' Detail mode uses a different report with no title slots to fill. It only binds
                ' the same accumulated table.
                If clsCallReport.GetReport(ReportId.ALMFDRATEAMOUNTSCH4, RptFileTypeEnum.rptHOA, True) Then
                    clsCallReport.m_Report.Database.Tables(0).SetDataSource(adoTemp1)
                Else
                    blndata = False
                    GetALMFDRateAmount = Nothing
                    Exit Function
                End If
            End If


            Dim rptDef1 As CrystalDecisions.CrystalReports.Engine.ReportDefinition
            ' The common header text objects (Text10, Text11, Text15 and Text16) are filled for
            ' both report layouts. Text16 combines the fixed title, WorkingDate and the caller's
            ' OverDueTitle.
            rptDef1 = clsCallReport.m_Report.ReportDefinition
            CType(rptDef1.Areas(0).Sections(0).ReportObjects("Text10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
            ' The header shows WorkingDate even when the SQL Server queries filtered as of
            ' trnDate.
            CType(rptDef1.Areas(0).Sections(0).ReportObjects("Text11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & WorkingDate
            CType(rptDef1.Areas(0).Sections(0).ReportObjects("Text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID :" & pblUserName & "/" & pblTerminalID
            CType(rptDef1.Areas(0).Sections(0).ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "ALM FD Rate / Amount Report As On " & WorkingDate & OverDueTitle
            rptDef1 = Nothing
            If intIndividual = 1 Then
                ' Both grand-total subreports get the same accumulated table as the main report,
                ' so any change to adoTemp1's columns affects all three.
                clsCallReport.m_Report.Subreports("AlmFdGrandTotalHOA4.rpt").Database.Tables(0).SetDataSource(adoTemp1)

                Dim rptDef2 As CrystalDecisions.CrystalReports.Engine.ReportDefinition
                ' The first subreport's titles mirror the main report's, with "Rates" as the
                ' vertical caption.
                rptDef2 = clsCallReport.m_Report.OpenSubreport("AlmFdGrandTotalHOA4.rpt").ReportDefinition
                CType(rptDef2.Areas(0).Sections(0).ReportObjects("Title0"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(0)) = True, "", ColHead(0))
                CType(rptDef2.Areas(0).Sections(0).ReportObjects("Title1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(1)) = True, "", ColHead(1))
                CType(rptDef2.Areas(0).Sections(0).ReportObjects("Title2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(2)) = True, "", ColHead(2))
                CType(rptDef2.Areas(0).Sections(0).ReportObjects("Title3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(3)) = True, "", ColHead(3))
                CType(rptDef2.Areas(0).Sections(0).ReportObjects("Title4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(4)) = True, "", ColHead(4))
                CType(rptDef2.Areas(0).Sections(0).ReportObjects("Title5"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(5)) = True, "", ColHead(5))
                CType(rptDef2.Areas(0).Sections(0).ReportObjects("Title6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(6)) = True, "", ColHead(6))
                CType(rptDef2.Areas(0).Sections(0).ReportObjects("Title7"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(7)) = True, "", ColHead(7))
                CType(rptDef2.Areas(0).Sections(0).ReportObjects("Title8"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(8)) = True, "", ColHead(8))
                CType(rptDef2.Areas(0).Sections(0).ReportObjects("Title9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(9)) = True, "", ColHead(9))
                CType(rptDef2.Areas(0).Sections(0).ReportObjects("Title10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(10)) = True, "", ColHead(10))
                CType(rptDef2.Areas(0).Sections(0).ReportObjects("Title11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(11)) = True, "", ColHead(11))
                CType(rptDef2.Areas(0).Sections(0).ReportObjects("Title12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(12)) = True, "", ColHead(12))
                CType(rptDef2.Areas(0).Sections(0).ReportObjects("HorTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Amounts -->"
                CType(rptDef2.Areas(0).Sections(0).ReportObjects("VerTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Rates"
                rptDef2 = Nothing

                ' The second subreport is bound to the same table and titled the same way, except
                ' that its vertical caption reads "Scheme".
                clsCallReport.m_Report.Subreports("AlmFdGrandTotalsHOA4.rpt").Database.Tables(0).SetDataSource(adoTemp1)

                Dim rptDef21 As CrystalDecisions.CrystalReports.Engine.ReportDefinition
                rptDef21 = clsCallReport.m_Report.OpenSubreport("AlmFdGrandTotalsHOA4.rpt").ReportDefinition
                CType(rptDef21.Areas(0).Sections(0).ReportObjects("Title0"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(0)) = True, "", ColHead(0))
                CType(rptDef21.Areas(0).Sections(0).ReportObjects("Title1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(1)) = True, "", ColHead(1))
                CType(rptDef21.Areas(0).Sections(0).ReportObjects("Title2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(2)) = True, "", ColHead(2))
                CType(rptDef21.Areas(0).Sections(0).ReportObjects("Title3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(3)) = True, "", ColHead(3))
                CType(rptDef21.Areas(0).Sections(0).ReportObjects("Title4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(4)) = True, "", ColHead(4))
                CType(rptDef21.Areas(0).Sections(0).ReportObjects("Title5"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(5)) = True, "", ColHead(5))
                CType(rptDef21.Areas(0).Sections(0).ReportObjects("Title6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(6)) = True, "", ColHead(6))
                CType(rptDef21.Areas(0).Sections(0).ReportObjects("Title7"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(7)) = True, "", ColHead(7))
                CType(rptDef21.Areas(0).Sections(0).ReportObjects("Title8"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(8)) = True, "", ColHead(8))
                CType(rptDef21.Areas(0).Sections(0).ReportObjects("Title9"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(9)) = True, "", ColHead(9))
                CType(rptDef21.Areas(0).Sections(0).ReportObjects("Title10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(10)) = True, "", ColHead(10))
                CType(rptDef21.Areas(0).Sections(0).ReportObjects("Title11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(11)) = True, "", ColHead(11))
                CType(rptDef21.Areas(0).Sections(0).ReportObjects("Title12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = IIf(IsNothing(ColHead(12)) = True, "", ColHead(12))
                CType(rptDef21.Areas(0).Sections(0).ReportObjects("HorTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Amounts -->"
                CType(rptDef21.Areas(0).Sections(0).ReportObjects("VerTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Scheme"
                rptDef21 = Nothing
            End If

            ' Reached only after the report was loaded and fully bound, which is the only path
            ' that sets blndata True.
            blndata = True
            GetALMFDRateAmount = clsCallReport.m_Report

        Catch ex As Exception
            ' Any failure, including a missing report object name, is rethrown through
            ' LANVOVEXError, tagged "GetALMRateAmount" and gModuleName, so callers see that
            ' wrapped exception rather than a Nothing result.
            Throw LANVOVEXError(ex, "GetALMRateAmount", gModuleName, True)
        End Try
    End Function

#End Region

End Class
