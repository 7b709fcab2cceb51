' Builds two Crystal Reports documents for loan accounts in an account-number range: an annual
' return of NPA-classified assets, and an asset-classification summary grouped by account type.
' Each method composes SQL text for either Oracle or SQL Server depending on DBType and loads rows
' through the inherited OpenDataTable helpers. It shapes those rows into a DataTable, then loads a
' numbered report template through clsCallReport and binds the table and header texts to it. The
' ByRef blnData flag is set to True only when a report is actually returned; when no rows qualify,
' the function returns Nothing and leaves the flag as the caller passed it. Errors are rethrown
' after being wrapped with the method name and g_modName.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class clsVELTAZOReport
    Inherits clsCommon

    ''' <summary>
    ''' Returns the annual NPA return for accounts mFromAcno to mToAcno whose account type has base
    ''' type 4 or 5. When mForDate is the working date, figures come straight from current balances
    ''' and limit records. For any other date, a candidate is kept only if it has an NpaAcMaster
    ''' entry for mNPACode and an overduehistory snapshot dated exactly mForDate, and its limit,
    ''' limit date and balance come from that snapshot. mReportCode picks the caption and type
    ''' label, and mClassification goes into the heading.
    ''' </summary>
    Public Function GETDCBAnnualReturnNPA(ByRef blnData As Boolean, _
                                          ByVal mFromAcno As Long, ByVal mToAcno As Long, _
                                          ByVal mNPACode As Integer, ByVal mForDate As Date, _
                                          ByVal mUserId As String, ByVal mTerminalId As Integer, _
                                          ByVal mBranchId As Integer, ByVal mWorkingDate As Date, _
                                          ByVal mReportCode As Integer, _
                                          ByVal mClassification As String) As ReportDocument

        Dim bStr As String
        Try

            Dim CallReport As New clsCallReport
            Dim dt As DataTable = New DataTable
            Dim dtacno As DataTable
            Dim dtNPA As DataTable
            Dim dtold As DataTable
            Dim dtInt As DataTable


            ' The comparison is exact on the Date values, so a mForDate whose time part differs
            ' from mWorkingDate's falls into the historical path.
            If mForDate = mWorkingDate Then

                ' Both dialect branches yield the same columns. Oracle uses a ROWNUM-limited
                ' subquery and (+) for the outer join to purpose, where SQL Server uses TOP 1 and
                ' *=, so an edit to one text must be mirrored in the other.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                    ' OpenDate and Limit come from the LimitAccount row with the latest
                    ' Effectivedate, so an account with several limit revisions reports only the
                    ' newest, and one with none gets nulls. Interest is total charged minus total
                    ' received in InterestMaster up to mForDate. The NPACODE CASE maps null and 0
                    ' to 1, so only accounts with code null, 0 or 1 pass, and status 9 accounts
                    ' are dropped.
                    bStr = "select ltrim(rtrim (t.alphacode)) actype , " & _
                                "a.acno as ACNo2 , " & _
                                "a.acno,a.name," _
                                & " b.descr as purpose" _
                                & " , (SElect * From (SELECT l.Effectivedate FROM LimitAccount as l" _
                                                & " WHERE l.acno = a.acno" _
                                                & " ORDER BY Effectivedate dESC)Where RowNum <=1) as OpenDate" _
                                & " , (Select * From (SELECT l.Amount FROM LimitAccount as l" _
                                            & " WHERE l.acno = a.acno" _
                                            & " ORDER BY Effectivedate dESC)Where RowNum <=1) as Limit" _
                                & ", " _
                                & " am.Clearbalance as rbal,cast( (SELECT Sum(i.Amount) - Sum(i.AmountRec) as Interest" _
                                 & " FROM InterestMaster as i " _
                                & " WHERE i.acno = a.acno" _
                                & " And i.EffDate <= '" & GetDateStringForSQL(CDate(mForDate)) & "') as numeric(15,2)) as Interest " _
                                & " from accounts a, accounttype t, purpose b ," _
                                & " Accountmaster am," _
                                & " AccountCodes ac" _
                                & " where a.acno = am.acno " _
                                & " and am.acno = ac.acno" _
                                & " and a.actype=t.code" _
                                & " And ac.purpose = b.code(+)" _
                                & " and a.status<>9 And " _
                                & " CASE WHEN NVL(Am.NPACODE ,1)=0 THEN 1 ELSE NVL(Am.NPACODE ,1) END = 1" _
                                & " and a.Acno  Between " & mFromAcno & " And " & mToAcno _
                                & " and t.basetype in (4,5)" _
                                & " order by a.acno "


                Else

                    ' SQL Server form of the same query; here mForDate is formatted with
                    ' SQLDATEFORMAT instead of going through GetDateStringForSQL.
                    bStr = "select ltrim(rtrim (t.alphacode)) actype , a.acno as ACNo2 , a.acno,a.name," _
                                & " b.descr as purpose" _
                                & " , (SELECT  Top 1 l.Effectivedate FROM LimitAccount as l" _
                                             & " WHERE l.acno = a.acno" _
                                             & " ORDER BY Effectivedate dESC) as OpenDate" _
                                & " , (SELECT  Top 1 l.Amount FROM LimitAccount as l" _
                                             & " WHERE l.acno = a.acno" _
                                             & " ORDER BY Effectivedate dESC) as Limit" _
                                & ", " _
                                & " am.Clearbalance as rbal,CONVERT(money, (SELECT Sum(i.Amount) - Sum(i.AmountRec) as Interest" _
                                 & " FROM InterestMaster as i " _
                                & " WHERE i.acno = a.acno" _
                                & " And i.EffDate <= '" & mForDate.ToString(SQLDATEFORMAT) & "')) as Interest " _
                                & " from accounts a, accounttype t, purpose b ," _
                                & " Accountmaster am," _
                                & " AccountCodes ac" _
                                & " where a.acno = am.acno " _
                                & " and am.acno = ac.acno" _
                                & " and a.actype=t.code" _
                                & " And ac.purpose *= b.code" _
                                & " and a.status<>9 And " _
                                & " CASE WHEN ISNULL(Am.NPACODE ,1)=0 THEN 1 ELSE ISNULL(Am.NPACODE ,1) END = 1" _
                                & " and a.Acno  Between " & mFromAcno & " And " & mToAcno _
                                & " and t.basetype in (4,5)" _
                                & " order by a.acno "

                End If
                dt = OpenDataTable(bStr, dt)

            Else

                ' Historical path: this query only collects candidate accounts under the same
                ' filters. Interest is a zero placeholder, and the OpeningDate and Limit read here
                ' are not copied to the output, because each output row is rebuilt below from
                ' dated records.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                    bStr = "select ltrim(rtrim (t.alphacode)) actype ," & _
                            "a.acno as ACNo2 , " & _
                            "a.acno,a.name," & _
                            " ac.purpose as PurposeCode," & _
                            " b.descr as purpose" & _
                            " ,a.OpeningDate," & _
                            " (Select * From (SELECT l.Amount FROM LimitAccount as l" & _
                                        " WHERE l.acno = a.acno" & _
                                        " ORDER BY Effectivedate dESC)Where RowNum<=1) as Limit, " & _
                            " am.Clearbalance as rbal," & _
                            " convert ( 0.00 as numeric(15,2)) as Interest" & _
                            " from accounts a, accounttype t, purpose b , " & _
                            " accountmaster am, accountcodes ac" & _
                            " where a.acno = am.acno and am.acno = ac.acno" & _
                            " and a.actype=t.code" & _
                            " And  ac.purpose = b.code(+)" & _
                            " and a.status<>9 And" & _
                            " CASE WHEN NVL(Am.NPACODE ,1)=0 THEN 1 ELSE NVL(Am.NPACODE ,1) " & _
                            " END = 1" & _
                            " and a.Acno Between " & mFromAcno & " And " & mToAcno & _
                            " and t.basetype in (4,5)" & _
                            " order by a.acno "

                Else

                    bStr = "select ltrim(rtrim (t.alphacode)) actype ," & _
                            "a.acno as ACNo2 , " & _
                            "a.acno,a.name," & _
                            " ac.purpose as PurposeCode," & _
                            " b.descr as purpose" & _
                            " ,a.OpeningDate," & _
                            " (SELECT  Top 1 l.Amount FROM LimitAccount as l" & _
                                        " WHERE l.acno = a.acno" & _
                                        " ORDER BY Effectivedate dESC) as Limit, " & _
                            " am.Clearbalance as rbal," & _
                            " convert ( money ,0.00) as Interest" & _
                            " from accounts a, accounttype t, purpose b , " & _
                            " accountmaster am, accountcodes ac" & _
                            " where a.acno = am.acno and am.acno = ac.acno" & _
                            " and a.actype=t.code" & _
                            " And  ac.purpose *= b.code" & _
                            " and a.status<>9 And" & _
                            " CASE WHEN ISNULL(Am.NPACODE ,1)=0 THEN 1 ELSE ISNULL(Am.NPACODE ,1) " & _
                            " END = 1" & _
                            " and a.Acno Between " & mFromAcno & " And " & mToAcno & _
                            " and t.basetype in (4,5)" & _
                            " order by a.acno "

                End If

                Dim lstr As String
                dtold = New DataTable
                dtacno = New DataTable
                dtNPA = New DataTable
                dtInt = New DataTable
                dtold = OpenDataTable(bStr, dtold)

                ' With no candidates, dt stays the empty table created at the top, and the
                ' function exits below without a report.
                If dtold.Rows.Count > 0 Then
                    ' These column names match the aliases produced by the current-date query, so
                    ' both paths hand a table of the same shape to the same report template.
                    dt = New DataTable
                    dt.Columns.Add("Actype", GetType(String))
                    dt.Columns.Add("acno2", GetType(String))
                    dt.Columns.Add("Acno", GetType(Long))
                    dt.Columns.Add("Name", GetType(String))
                    dt.Columns.Add("Purpose", GetType(String))
                    dt.Columns.Add("Opendate", GetType(Date))
                    dt.Columns.Add("Limit", GetType(Double))
                    dt.Columns.Add("rbal", GetType(Double))
                    dt.Columns.Add("interest", GetType(Double))

                    ' Each candidate costs up to three more queries (NPA lookup, dated snapshot,
                    ' interest), so the work grows with the size of the account range.
                    For Each OldRow As DataRow In dtold.Rows
                        Dim lDR As DataRow
                        If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                            ' Only the newest NpaAcMaster row for the requested NpaCode is
                            ' fetched. Its presence is all that is checked; DateofCal itself is
                            ' never compared with mForDate.
                            lstr = "Select * From (select  DateofCal, a.acno" & _
                                    " from NpaAcMaster a" & _
                                    " where Acno = " & OldRow.Item("Acno") & _
                                    " and NpaCode = " & mNPACode & _
                                    " Order by DateofCal Desc) Where RowNum<=1"

                        Else
                            lstr = "select Top 1 DateofCal, a.acno" & _
                                    " from NpaAcMaster a" & _
                                    " where Acno = " & OldRow.Item("Acno") & _
                                    " and NpaCode = " & mNPACode & _
                                    " Order by DateofCal Desc"

                        End If
                        dtacno = OpenDataTable(lstr, dtacno)
                        If dtacno.Rows.Count > 0 Then
                            ' The snapshot must have trndate equal to mForDate. An account that
                            ' matched the NPA code but has no snapshot for that exact day is left
                            ' out of the report.
                            lstr = "select a.acno ,a.Openingdate as limitdate, a.limitAmount ,a.Clearbalance as Rbal" & _
                                    " from overduehistory a" & _
                                    " where a.Acno = " & OldRow.Item("Acno") & _
                                    " And a.trndate = '" & GetDateStringForSQL(CDate(mForDate)) & "'"
                            dtNPA = OpenDataTable(lstr, dtNPA)
                            If dtNPA.Rows.Count > 0 Then
                                lDR = dt.NewRow

                                lDR.Item("Acno") = OldRow.Item("Acno")
                                lDR.Item("Acno2") = OldRow.Item("Acno2")
                                lDR.Item("Actype") = OldRow.Item("Actype")
                                lDR.Item("Name") = OldRow.Item("Name")
                                lDR.Item("Purpose") = OldRow.Item("Purpose")
                                ' When the snapshot has no limit date, Opendate is simply not
                                ' assigned and stays DBNull in the new row.
                                If IsDBNull(dtNPA.Rows(0).Item("LimitDate")) Then
                                Else
                                    lDR.Item("Opendate") = dtNPA.Rows(0).Item("LimitDate")
                                End If
                                lDR.Item("Limit") = dtNPA.Rows(0).Item("LimitAmount")
                                lDR.Item("rbal") = dtNPA.Rows(0).Item("rbal")
                                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                                    ' An aggregate without GROUP BY returns one row even when no
                                    ' InterestMaster rows match, so Rows(0) below exists. For an
                                    ' account with no interest entries, Interest arrives as DBNull
                                    ' rather than 0.
                                    lstr = "SELECT Cast ( Sum(i.Amount) - Sum(i.AmountRec) as numeric(15,2)) as Interest" & _
                                            " FROM InterestMaster as i " & _
                                            "WHERE i.acno = " & OldRow.Item("Acno") & _
                                            " And i.EffDate <= '" & GetDateStringForSQL(CDate(mForDate)) & "'"
                                Else

                                    lstr = "SELECT CONVERT ( money, Sum(i.Amount) - Sum(i.AmountRec)) as Interest" & _
                                            " FROM InterestMaster as i " & _
                                            "WHERE i.acno = " & OldRow.Item("Acno") & _
                                            " And i.EffDate <= '" & mForDate.ToString(SQLDATEFORMAT) & "'"
                                End If
                                dtInt = OpenDataTable(lstr, dtInt)
                                lDR("Interest") = dtInt.Rows(0).Item("Interest")
                                dt.Rows.Add(lDR)

                            End If
                        End If
                    Next
                End If
            End If

            Dim lClassification As String
            Dim lType As String
            ' Codes 1 to 7 each set an applicability caption and a short asset-type label. Any
            ' other code leaves both strings Nothing, which concatenates as empty text, so formula
            ' fields 7 and 8 receive ''.
            Select Case mReportCode
                Case 1
                    lClassification = "(APPLICABLE TO LIVE LEDGER ACCOUNTS ONLY)"
                    lType = "SA"

                Case 2
                    lClassification = "(APPLICABLE TO LIVE LEDGER ACCOUNTS ONLY)"
                    lType = "SSA"

                Case 3
                    lClassification = "(APPLICABLE TO LIVE LEDGER & PROTESTED BILLS ACCOUNTS ONLY)"
                    lType = "DA-1"

                Case 4
                    lClassification = "(APPLICABLE TO LIVE LEDGER & PROTESTED BILLS ACCOUNTS ONLY)"
                    lType = "DA-2"

                Case 5
                    lClassification = "(APPLICABLE TO LIVE LEDGER & PROTESTED BILLS ACCOUNTS ONLY)"
                    lType = "DA-3(A)"

                Case 6
                    lClassification = "(APPLICABLE TO LIVE LEDGER & PROTESTED BILLS ACCOUNTS ONLY)"
                    lType = "DA-3(B)"

                Case 7
                    lClassification = "(APPLICABLE TO LIVE LEDGER & PROTESTED BILLS ACCOUNTS CONDIERED LOSS ASSETS ONLY)"
                    lType = "LA"

            End Select

            ' Exit Function returns Nothing and leaves blnData untouched, which lets callers tell
            ' an empty result from a built report.
            If dt.Rows.Count <= 0 Then Exit Function

            ' When GetReport returns False, nothing is bound, and the function also returns
            ' Nothing with blnData unchanged.
            If CallReport.GetReport(11077, RptFileTypeEnum.FILE_RPT) Then
                ' Only the first database table of the template receives data, so the template
                ' must be built on a single table with dt's columns.
                CallReport.m_Report.Database.Tables(0).SetDataSource(dt)

                DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = "Annual Return Of " & mClassification & " Assets As On : " & mForDate.ToString("dd/MM/yyyy")
                DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "From : " & mFromAcno & " To " & mToAcno

                ' Formula fields are addressed by position, so reordering formulas in the template
                ' changes which field gets these texts. The values are wrapped in single quotes so
                ' that Crystal reads them as string literals.
                CallReport.m_Report.DataDefinition.FormulaFields(7).Text = "'" & lClassification & "'"
                CallReport.m_Report.DataDefinition.FormulaFields(8).Text = "'" & lType & "'"

                GETDCBAnnualReturnNPA = CallReport.m_Report
                blnData = True
            End If

        Catch ex As Exception
            ' Any failure, including SQL errors and missing report objects, is rethrown wrapped
            ' with the method name and g_modName, and no partial report is returned.
            Throw LANVOVEXError(ex, "GETDCBAnnualReturnNPA", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Summarises, per account type, the outstanding balance, limit, DICGC cover and unsecured
    ''' portion for NPA codes 1 to 6 as of mForDate. Qualifying accounts are staged in a scratch
    ''' table, and each row's figures are filled in code and written back. SQL then groups and sums
    ''' the rows before the result is bound to the report.
    ''' </summary>
    Public Function GETDCBAssetClassification( _
                    ByRef blnData As Boolean, _
                    ByVal mFromAcno As Long, ByVal mToAcno As Long, _
                    ByVal mForDate As Date, _
                    ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, _
                    ByVal mWorkingDate As Date) As ReportDocument

        Dim dt As DataTable
        Dim lstr, DumTable As String
        Dim dBal As dBalances

        ' Starting empty lets the Finally block skip the drop when an error occurs before the
        ' scratch table name is assigned.
        DumTable = ""
        Try

            Dim CallReport As New clsCallReport
            Dim dtacType As DataTable

            Try

                dtacType = New DataTable()

                ' Suffixing the terminal id gives each terminal its own scratch table, so runs
                ' from different terminals do not overwrite each other's rows.
                DumTable = "tmpAssetClassification" & mTerminalId

                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Only authorised accounts with NPA code 1 to 6 are taken. Closed accounts
                    ' (status 9) are kept only if ClosingDate is after mForDate.
                    ExecuteQuery("Create Table into " & DumTable & " Select NPACODE as NPACODE, A.Acno, Actype," & _
                        " 0 as OutStanding1, 0 as Limit1 , 0 as DICGC1, 0 as Unsecured1," & _
                        " 0 as OutStanding2, 0 as Limit2 , 0 as DICGC2, 0 as Unsecured2," & _
                        " 0 as OutStanding3, 0 as Limit3 , 0 as DICGC3, 0 as Unsecured3," & _
                        " 0 as OutStanding4, 0 as Limit4 , 0 as DICGC4, 0 as Unsecured4," & _
                        " 0 as OutStanding5, 0 as Limit5 , 0 as DICGC5, 0 as Unsecured5," & _
                        " 0 as OutStanding6, 0 as Limit6 , 0 as DICGC6, 0 as Unsecured6" & _
                        " from AccountMaster am, Accounts a" & _
                        " where a.acno = am.acno and a.acno between " & mFromAcno & " and " & mToAcno & _
                        " and  authorised = 0 and  npacode in (1,2,3,4,5,6)" & _
                        " and (status <> 9 or (status = 9 and ClosingDate >'" & GetDateStringForSQL(CDate(mForDate)) & "' ))")
                Else
                    ' SELECT INTO creates the scratch table with NPACODE, Acno, Actype and 24 zero
                    ' columns. These are four figures (outstanding, limit, DICGC, unsecured) for
                    ' each NPA code 1 to 6.
                    ExecuteQuery("Select NPACODE as NPACODE, A.Acno, Actype," & _
                        " 0 as OutStanding1, 0 as Limit1 , 0 as DICGC1, 0 as Unsecured1," & _
                        " 0 as OutStanding2, 0 as Limit2 , 0 as DICGC2, 0 as Unsecured2," & _
                        " 0 as OutStanding3, 0 as Limit3 , 0 as DICGC3, 0 as Unsecured3," & _
                        " 0 as OutStanding4, 0 as Limit4 , 0 as DICGC4, 0 as Unsecured4," & _
                        " 0 as OutStanding5, 0 as Limit5 , 0 as DICGC5, 0 as Unsecured5," & _
                        " 0 as OutStanding6, 0 as Limit6 , 0 as DICGC6, 0 as Unsecured6 into " & DumTable & _
                        " from AccountMaster am, Accounts a" & _
                        " where a.acno = am.acno and a.acno between " & mFromAcno & " and " & mToAcno & _
                        " and  authorised = 0 and  npacode in (1,2,3,4,5,6)" & _
                        " and (status <> 9 or (status = 9 and ClosingDate >'" & mForDate.ToString(SQLDATEFORMAT) & "' ))")
                End If
                ' The scratch table name is passed with the query, and the rows loaded here are
                ' the ones UpdateDataTable later writes back.
                dtacType = OpenDataTable("Select * from " & DumTable, dtacType, DumTable)

                Dim lDR As DataRow
                If dtacType.Rows.Count > 0 Then
                    dBal = New dBalances()
                    For Each lDR In dtacType.Rows

                        ' Only the column group numbered like the row's NPACODE is filled; the
                        ' other five groups stay zero, so per-column sums later split totals by
                        ' NPA code. For example, an NPACODE 3 account with closing balance 50000
                        ' and limit 30000 gets OutStanding3 50000, Limit3 30000, DICGC3 0 and
                        ' Unsecured3 20000.
                        Select Case lDR("NPACODE")
                            Case 1
                                ' Outstanding is the closing balance on mForDate from dBalances
                                ' for mBranchId, not the current clear balance held in
                                ' AccountMaster.
                                lDR("OutStanding1") = dBal.GetClosingBalForTheGivenDate(lDR("Acno"), mForDate, mBranchId)
                                lDR("Limit1") = GetLimit(lDR("Acno"), 1, mWorkingDate, mForDate)
                                ' DICGC is set to 0 in every case, so unsecured reduces to
                                ' outstanding minus limit and goes negative whenever the limit
                                ' exceeds the balance.
                                lDR("DICGC1") = 0
                                lDR("UNSECURED1") = lDR("OutStanding1") - lDR("Limit1") - lDR("DICGC1")

                            Case 2
                                lDR("OutStanding2") = dBal.GetClosingBalForTheGivenDate(lDR("Acno"), mForDate, mBranchId)
                                lDR("Limit2") = GetLimit(lDR("Acno"), 1, mWorkingDate, mForDate)
                                lDR("DICGC2") = 0
                                lDR("UNSECURED2") = lDR("OutStanding2") - lDR("Limit2") - lDR("DICGC2")

                            Case 3
                                lDR("OutStanding3") = dBal.GetClosingBalForTheGivenDate(lDR("Acno"), mForDate, mBranchId)
                                lDR("Limit3") = GetLimit(lDR("Acno"), 1, mWorkingDate, mForDate)
                                lDR("DICGC3") = 0
                                lDR("UNSECURED3") = lDR("OutStanding3") - lDR("Limit3") - lDR("DICGC3")

                            Case 4
                                lDR("OutStanding4") = dBal.GetClosingBalForTheGivenDate(lDR("Acno"), mForDate, mBranchId)
                                lDR("Limit4") = GetLimit(lDR("Acno"), 1, mWorkingDate, mForDate)
                                lDR("DICGC4") = 0
                                lDR("UNSECURED4") = lDR("OutStanding4") - lDR("Limit4") - lDR("DICGC4")

                            Case 5
                                lDR("OutStanding5") = dBal.GetClosingBalForTheGivenDate(lDR("Acno"), mForDate, mBranchId)
                                lDR("Limit5") = GetLimit(lDR("Acno"), 1, mWorkingDate, mForDate)
                                lDR("DICGC5") = 0
                                lDR("UNSECURED5") = lDR("OutStanding5") - lDR("Limit5") - lDR("DICGC5")

                            Case 6
                                lDR("OutStanding6") = dBal.GetClosingBalForTheGivenDate(lDR("Acno"), mForDate, mBranchId)
                                lDR("Limit6") = GetLimit(lDR("Acno"), 1, mWorkingDate, mForDate)
                                lDR("DICGC6") = 0
                                lDR("UNSECURED6") = lDR("OutStanding6") - lDR("Limit6") - lDR("DICGC6")
                        End Select


                    Next
                    ' Writes the computed figures back to the scratch table. The grouping query
                    ' below reads from the database, so without this step every summed column
                    ' would be zero.
                    UpdateDataTable(dtacType)
                End If

                ' Joining to accounttype and grouping by alphacode gives one report row per
                ' account type, with the six NPA-code groups side by side. Accounts whose Actype
                ' has no accounttype entry drop out of the totals.
                lstr = " select t.alphacode, " & _
                    " sum(outstanding1) O1,sum(limit1) L1,sum(dicgc1) D1,sum(unsecured1) U1," & _
                    " sum(outstanding2) O2,sum(limit2) L2,sum(dicgc2) D2,sum(unsecured2) U2," & _
                    " sum(outstanding3) O3,sum(limit3) L3,sum(dicgc3) D3,sum(unsecured3) U3," & _
                    " sum(outstanding4) O4,sum(limit4) L4,sum(dicgc4) D4,sum(unsecured4) U4," & _
                    " sum(outstanding5) O5,sum(limit5) L5,sum(dicgc5) D5,sum(unsecured5) U5," & _
                    " sum(outstanding6) O6,sum(limit6) L6,sum(dicgc6) D6,sum(unsecured6) U6" & _
                    " from " & DumTable & " a,accounttype t" & _
                    " Where a.AcType = t.code" & _
                    " group by t.alphacode"

                dt = OpenDataTable(lstr, dt)
                ' The scratch table is removed as soon as the totals are read, and the Finally
                ' block below drops it again if it still exists.
                DeleteDummyTable(DumTable)

                ' Exit Try skips loading the report. The Finally block still drops the scratch
                ' table, the function returns Nothing, and blnData stays unchanged.
                If dt.Rows.Count <= 0 Then Exit Try

                If CallReport.GetReport(11084, RptFileTypeEnum.FILE_RPT) Then
                    CallReport.m_Report.Database.Tables(0).SetDataSource(dt)

                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader

                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId

                    ' Here the account range is folded into the txtBrName heading, whereas the
                    ' annual return puts it in txtRepTitle.
                    DirectCast(CallReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = "Annexure - I Para - A   :: Assets Clasification As On : " & mForDate.ToString("dd/MM/yyyy") & " From : " & mFromAcno & " To : " & mToAcno

                    GETDCBAssetClassification = CallReport.m_Report
                    blnData = True
                End If

            Catch ex As Exception
                ' Inner failures are wrapped and rethrown, and the outer Finally still runs, so
                ' the scratch table is dropped on error too.
                Throw LANVOVEXError(ex, "GETDCBAssetClassification", g_modName)
            End Try
        Finally
            ' Runs after success, an empty result or an error alike. The empty initial value of
            ' DumTable prevents a drop call with no table name.
            If DumTable.Trim.Length <> 0 Then DropTableExist(DumTable)
        End Try
    End Function

End Class
