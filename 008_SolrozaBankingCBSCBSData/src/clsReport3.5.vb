' Builds the data for a Crystal Reports customer alert report. It loads a report definition,
' collects the customer's account numbers and then runs one query per alert category over those
' accounts, appending the matches to a single DataTable in which sr holds the category number. A
' category with no matches still adds one placeholder row carrying only sr and Descr. The table
' takes its columns from a first query filtered to account 0, so every later row must fit that
' layout, and the orenewaldate column exists only when the loaded report's type is not 2. Once
' every category has run, the table is bound to the report, the header and footer text objects are
' filled, one detail section is shown or suppressed, and the report object is returned; any error
' is wrapped and rethrown.
Option Strict Off
Option Explicit On

Imports System.Diagnostics.CodeAnalysis
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport3
    Inherits Solroza.Banking.CBS.CBSData.clsCommon

    'FUNCTION NAME: getCustAlert
    'DATE CREATED:  Monday, 28 Jan 2002
    'PARAMETERS:    ByRef blndata - Returns whether any record is got
    '               ByRef stcustno - Specifies customer code
    '               ByRef stDate- Starting date of the renewal date range
    '               ByRef enddate - Ending date of the renewal date range
    '               ByRef workingdate- current workingday
    'PURPOSE:       Returns CrystalReport object for the Customer Alert Report.
    '               Shows the next Renewal Date for pre-decided no of days
    Public Function getCustAlert(ByRef blndata As Boolean, ByRef stCustNo As Integer, ByRef StDate As Date, ByRef Enddate As Date, ByRef WorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mShowSecondDate As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' dtData points at three tables in turn: first the account list, then the result table
        ' that every category appends to, and last the customer name row, which is fetched after
        ' the result table has been bound to the report.
        Dim dtData As New DataTable
        ' dtData2 receives each category query's result in turn; only the values copied out of it
        ' reach dtData.
        Dim dtData2 As New DataTable
        ' mRepObj supplies the report document (m_Report) and mByteReportType, and the latter
        ' decides throughout the method whether orenewaldate is queried and copied.
        Dim mRepObj As New clsCallReport
        Dim dtTemp As New DataTable
        Dim mSqlQuery As String
        Dim strAccNos As String
        Dim strtDate As String = ""
        Dim strEndDate As String = ""
        ' strRegCDate is appended to the report title near the end; it stays empty unless region
        ' dates are built just below.
        Dim strRegCDate As String = ""
        Try
            Dim drNewRow As DataRow
            ' The report definition is loaded before any query runs. If GetReport reports failure,
            ' the function returns Nothing and blndata keeps the value the caller passed in.
            If mRepObj.GetReport(206, RptFileTypeEnum.CrystalReport, True) = False Then
                getCustAlert = Nothing
                Exit Function
            End If

            ' Region-calendar strings are built only when the second date is wanted and the report
            ' type is not 2. Each one is wrapped in spaced parentheses, so it reads as " ( region
            ' date ) " after the English date.
            If mShowSecondDate = True And mRepObj.mByteReportType <> 2 Then
                strRegCDate = " ( " & Me.GetRegionDateString(WorkingDate, True, 1, "", True) & " ) "
                strtDate = " ( " & Me.GetRegionDateString(StDate, True, 1, "", True) & " ) "
                strEndDate = " ( " & Me.GetRegionDateString(Enddate, True, 1, "", True) & " ) "
            End If

            ' stCustNo is an Integer, so the text joined into the SQL consists only of its digits.
            mSqlQuery = "select acno from accounts where customernumber =" & stCustNo
            dtData = OpenDataTable(mSqlQuery, "", True)
            ' A customer with no accounts has nothing to alert on, so the function returns Nothing
            ' here and leaves blndata as the caller passed it.
            If dtData.Rows.Count > 0 Then
                strAccNos = ""
                For Each dr As DataRow In dtData.Rows
                    ' Builds the comma list used by every IN clause below. For example, account
                    ' rows 101 and 205 give "101,205"; the first pass starts from an empty string,
                    ' so the list never begins with a comma.
                    strAccNos = IIf(strAccNos = "", "", strAccNos & ",") & dr("acno")
                Next
            Else
                getCustAlert = Nothing
                Exit Function
            End If
            ' Second guard: if the list is still empty after the loop, every later query would
            ' contain an empty IN (), which the database rejects.
            If strAccNos = "" Then
                getCustAlert = Nothing
                Exit Function
            End If
            'Flow1 Table
            mSqlQuery = " select actype as sr,name as descr ," & stCustNo & " as custno ,am.acno,  LastOperationDate as renewaldate,name as ref ,clearbalance as amount,at.code,at.alphacode,at.currencyCode  "
            ' For report types other than 2, orenewaldate is looked up in RegionDateMst by the
            ' English date when mShowSecondDate is set, and is an empty string otherwise, so the
            ' column exists either way. For type 2 the column is not selected at all. The dated
            ' category queries below repeat this same choice so that their rows line up with
            ' dtData.
            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = LastOperationDate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If
            ' The am.acno = 0 condition makes this query mainly a template. dtData takes its
            ' columns from it (sr, descr, custno, acno, renewaldate, ref, amount, code, alphacode,
            ' currencyCode, plus orenewaldate when the type is not 2), and every row added later
            ' must fit those columns.
            mSqlQuery = mSqlQuery & "from accountmaster am,accounts s,accounttype at where am.acno =s.acno and am.acno =0"
            ' Each query is logged under the method name before it runs, so the SQL behind any
            ' category can be found in the log.
            AddToLog("getCustAlert", mSqlQuery)
            ' Replacing dtData here is safe because strAccNos already holds everything needed from
            ' the account list.
            dtData = OpenDataTable(mSqlQuery, "", True)


            'Flow 2
            'sanction limit
            mSqlQuery = "select 1 as sr ,l.acno, l.renewaldate, l.limitnumber as ref "

            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = renewaldate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' These are three filter fragments for the limit-based queries. mstrtDate is for
            ' sanction limits, mEndDate is for documents and may also carry the stock clause, and
            ' StockEndate is reused by the insurance and mortgage queries. They start empty, so
            ' with both bank flags off those queries run with no date filter.
            Dim mstrtDate, mEndDate, StockEndate As String
            Dim limitdefamount As Boolean
            Dim limitstock As Boolean
            Dim alertday As Integer
            mEndDate = ""
            mstrtDate = ""
            StockEndate = ""

            Dim objbankpar As New dBankParameters
            ' The three values used below are whatever this call leaves in them. If they stay at
            ' their defaults (False, False, 0), no filter fragment is built.
            objbankpar.GetDPChekingDetails(limitdefamount, limitstock, alertday)

            ' When limitdefamount is on, sanction and document dates are shifted by the account's
            ' grace period before being tested against the range, while StockEndate tests the
            ' plain renewaldate. For example, a renewaldate 5 days before StDate with
            ' limitgraceperiod 10 lands 5 days inside the range and is listed; with a null grace
            ' period, which counts as 0, the same row is left out.
            If limitdefamount = True Then
                ' The Oracle branch adds days with date + number and nvl, while the other branch
                ' uses DATEADD and isnull. The two branches also format the bounds differently:
                ' GetDateStringForSQL here, SQLDATEFORMAT in the Else branch.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    mstrtDate = " and (renewaldate + nvl(limitgraceperiod,0)) between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' "
                    StockEndate = " and renewaldate  between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' "
                    mEndDate = " and (docrenewaldate + nvl(limitgraceperiod,0)) between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' "
                Else
                    mstrtDate = " and DATEADD(day,isnull(limitgraceperiod,0),renewaldate) between '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "' "
                    StockEndate = " and renewaldate between '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "' "
                    mEndDate = " and DATEADD(day,isnull(limitgraceperiod,0),docrenewaldate) between '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "' "
                End If
            End If

            ' The stock clause is appended only to mEndDate, so it narrows the document query and
            ' not the sanction query. A row passes when stockrenewaldate is null, or when that
            ' date plus alertday days falls in the range and todatint is null or 0. For example,
            ' with alertday 15, a stockrenewaldate 10 days before StDate becomes 5 days into the
            ' range, so the row passes if todatint is 0.
            If limitstock = True Then
                If DBType = DataBaseTypeEnum.ORACLE Then
                    mEndDate = mEndDate & " AND (stockrenewaldate IS NULL or ((stockrenewaldate + " & alertday & ") between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                Else
                    ' When limitdefamount is off, mEndDate is empty before this point, so the
                    ' fragment then starts with AND right after the join conditions, which still
                    ' forms a complete WHERE clause.
                    mEndDate = mEndDate & " AND (stockrenewaldate IS NULL or (DATEADD(DAY," & alertday & ",stockrenewaldate) between '" & StDate.ToString(SQLDATEFORMAT(False)) & "' and '" & Enddate.ToString(SQLDATEFORMAT(False)) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                End If
            End If

            ' Sanction limits are joined to their accounts and to account types on code and
            ' currency, so a limit whose account has no matching type row drops out. If mstrtDate
            ' is empty, every limit on the customer's accounts is listed.
            mSqlQuery = mSqlQuery & " from limitaccount l,accounttype t ,accounts a where l.acno in( " & strAccNos & ") and t.code = a.actype and t.currencycode = a.currencycode and a.acno = l.acno " & mstrtDate
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)

            ' Each matching limit becomes a row with sr 1. When none match, one placeholder with
            ' only sr and Descr is added, so category 1 is always present in dtData, with acno,
            ' the date and ref left DBNull.
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    ' NewRow returns a row with dtData's columns. DataTable column lookup ignores
                    ' case, so names such as Descr and renewalDate reach the descr and renewaldate
                    ' columns created by the template query.
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 1
                    drNewRow("Descr") = "Limit Sanction "
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")

                    drNewRow("ref") = dr("ref")
                    ' Both branches copy orenewaldate the same way; whether it holds a region date
                    ' or an empty string was already decided in the query. The copy is skipped for
                    ' report type 2 because neither the query nor dtData then has that column, and
                    ' writing to it would throw.
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 1
                drNewRow("Descr") = "Limit Sanction "
                dtData.Rows.Add(drNewRow)
            End If


            ' Documents read the same limitaccount rows as category 1, but they are dated by
            ' docrenewaldate and filtered by mEndDate, which may include the stock clause.
            mSqlQuery = "select 2 as sr ,l.acno, l.docrenewaldate as renewaldate, l.limitnumber as ref "

            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = docrenewaldate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            mSqlQuery = mSqlQuery & " from limitaccount l, accounttype t ,accounts a where l.acno in(" & strAccNos & ") and t.code = a.actype and t.currencycode = a.currencycode and a.acno = l.acno " & mEndDate
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)

            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    ' sr is taken from the query here; the query selects 2, so the value matches
                    ' the fixed numbers the other categories assign.
                    drNewRow("sr") = dr("sr")
                    drNewRow("Descr") = "Document "
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")

                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 2
                drNewRow("Descr") = "Document"
                dtData.Rows.Add(drNewRow)
            End If

            ' Stock statements come from securitydetails and are always filtered by the report
            ' range, whatever the bank flags say.
            mSqlQuery = "select 3 as sr ,acno, stockrenewaldate as renewaldate, limitno as ref "
            If mShowSecondDate = True Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = stockrenewaldate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' BETWEEN includes both bounds, so a stockrenewaldate equal to StDate or to Enddate is
            ' listed.
            mSqlQuery = mSqlQuery & " from securitydetails where acno in( " & strAccNos & ") and stockrenewaldate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "'"
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 3
                    drNewRow("Descr") = "Stock Statment"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")

                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 3
                drNewRow("Descr") = "Stock Statment "
                dtData.Rows.Add(drNewRow)

            End If

            ' Insurance rows are filtered only through StockEndate, which is empty unless
            ' limitdefamount is on; in that case every insurance row of the customer's accounts
            ' appears.
            mSqlQuery = "select 4 as sr ,acno, renewaldate as renewaldate, limitno as ref "
            If mShowSecondDate = True Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = renewaldate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            mSqlQuery = mSqlQuery & " from InsuranceMaster where acno in( " & strAccNos & ") " & StockEndate
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 4
                    drNewRow("Descr") = "Insurance"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")

                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 4
                drNewRow("Descr") = "Insurance"
                dtData.Rows.Add(drNewRow)

            End If

            ' The mortgage category runs the same InsuranceMaster query and filter as category 4,
            ' so the same rows appear again under sr 5.
            mSqlQuery = "select 5 as sr ,acno, renewaldate as renewaldate, limitno as ref "

            If mShowSecondDate = True Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = renewaldate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            mSqlQuery = mSqlQuery & " from InsuranceMaster where acno in( " & strAccNos & ") " & StockEndate
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 5
                    drNewRow("Descr") = "Mortgage"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")

                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 5
                drNewRow("Descr") = "Mortgage"
                dtData.Rows.Add(drNewRow)

            End If


            'Flow 6 QIS
            mSqlQuery = "select 6 as sr ,acno, duedate as renewaldate, qismth +qisyr as ref "

            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = duedate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' QIS rows are selected by due date within the range; ref is whatever the database
            ' returns for qismth + qisyr.
            mSqlQuery = mSqlQuery & " from qISTransaction where acno in( " & strAccNos & ") and duedate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "'"
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 6
                    drNewRow("Descr") = "Q I S Statment "
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")

                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 6
                drNewRow("Descr") = "Q I S Statment "
                dtData.Rows.Add(drNewRow)

            End If


            'Flow 7 ol
            mSqlQuery = "select 7 as sr ,acno, nextinstdate as renewaldate, dueinstalment as ref "

            If mShowSecondDate = True Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = nextinstdate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' Loan rows are listed when their next instalment date falls in the range, with the
            ' due instalment shown as ref.
            mSqlQuery = mSqlQuery & " from loandetails where acno in( " & strAccNos & ") and nextinstdate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "'"
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 7
                    drNewRow("Descr") = "Loan Installment"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")

                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 7
                drNewRow("Descr") = "Loan Installment"
                dtData.Rows.Add(drNewRow)

            End If


            'Flow 8 BG
            mSqlQuery = "select 8 as sr ,acno, expirydate as renewaldate, guaranteeno as ref "

            If mShowSecondDate = True Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = expirydate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' Guarantees are listed when their expiry date falls in the range, with the guarantee
            ' number as ref.
            mSqlQuery = mSqlQuery & " from GuaranteeIssue where acno in( " & strAccNos & ") and expirydate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "'"
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 8
                    drNewRow("Descr") = "Bank Guarantee"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 8
                drNewRow("Descr") = "Bank Guarantee"
                dtData.Rows.Add(drNewRow)
            End If
            ' Category 9 has no query; a single row with only sr and Descr is added on every run.
            drNewRow = dtData.NewRow()
            drNewRow("sr") = 9
            drNewRow("Descr") = "Letter Credit"
            dtData.Rows.Add(drNewRow)

            'Flow 10 ac limit exceed
            mSqlQuery = " select 10 as sr, acno, null as renewaldate,(select sum(amount) from limitaccount where " & GetIsNullForSQL() & "(status,0) <> 9 and acno =am.acno) as ref  from accountmaster am where acno in( " & strAccNos & ") and clearbalance > (select sum(amount) from limitaccount where " & GetIsNullForSQL() & "(status,0) <> 9 and acno =am.acno) "
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            ' Category 10 lists accounts whose clearbalance exceeds the sum of their limit
            ' amounts, leaving out limit rows with status 9 (a null status counts as 0); the sum
            ' is shown as ref. An account with no counted limits has a null sum, and a comparison
            ' with null is never true, so such an account is not listed. No date or orenewaldate
            ' is selected, so both stay DBNull in these rows.
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 10
                    drNewRow("Descr") = "Ac Limit Exceed "
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 10
                drNewRow("Descr") = "Ac Limit Exceed "
                dtData.Rows.Add(drNewRow)
            End If

            ' flow 11 RD and TD
            mSqlQuery = "select 11 as sr ,acno, installmentduedate as renewaldate, depositnumber as ref "
            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = installmentduedate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' Deposit rows are listed when their instalment due date falls in the range, with the
            ' deposit number as ref.
            mSqlQuery = mSqlQuery & " from depositmaster where acno in( " & strAccNos & ") and installmentduedate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "'"

            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 11
                    drNewRow("Descr") = "RD/CTD Installment  Due"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 11
                drNewRow("Descr") = "RD/CTD Installment  Due"
                dtData.Rows.Add(drNewRow)

            End If

            ' flow 12
            mSqlQuery = "select 12 as sr, code as acno ,null as renewaldate, pan as ref from customer where code =" & stCustNo
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            ' Category 12 adds one row for each customer record found, whatever pan holds, with
            ' the customer code in acno and pan as ref; no date filter applies.
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows

                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 12
                    drNewRow("Descr") = "PAN GIR Number require"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    dtData.Rows.Add(drNewRow)

                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 12
                drNewRow("Descr") = "PAN GIR Number require"
                dtData.Rows.Add(drNewRow)
            End If


            'flow 13
            mSqlQuery = "select 13 as sr, acno,null as renewaldate, tdlinkprocess as ref from accounts where acno in (select acno from tdlink where fdon =1 and acno in(" & strAccNos & ")) "
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            ' Category 13 lists accounts that have a tdlink row with fdon = 1 and shows
            ' tdlinkprocess as ref; there is no date filter.
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows

                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 13
                    drNewRow("Descr") = "Flexi Deposit NIL"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    dtData.Rows.Add(drNewRow)

                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 13
                drNewRow("Descr") = "Flexi Deposit NIL"
                dtData.Rows.Add(drNewRow)
            End If


            ' Categories 14 and 15 select accounts by their status value from AccountStatusEnum
            ' (dormantAccounts here, WithdrawalStopped next) and show clearbalance as ref, with no
            ' date.
            mSqlQuery = "select 14 as sr,acno,null as renewaldate,clearbalance as ref from accountmaster where acno in (select acno from accounts where acno in(" & strAccNos & ") and status =" & AccountStatusEnum.dormantAccounts & ")"
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows

                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 14
                    drNewRow("Descr") = "Account operation stoped "
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    dtData.Rows.Add(drNewRow)

                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 14
                drNewRow("Descr") = "Account operation stoped "
                dtData.Rows.Add(drNewRow)
            End If


            mSqlQuery = "select 15 as sr,acno,null as renewaldate,clearbalance as ref from accountmaster where acno in (select acno from accounts where acno in(" & strAccNos & ") and status =" & AccountStatusEnum.WithdrawalStopped & ")"
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows

                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 15
                    drNewRow("Descr") = "Account withdrowal stoped "
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    dtData.Rows.Add(drNewRow)

                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 15
                drNewRow("Descr") = "Account withdrawal stoped "
                dtData.Rows.Add(drNewRow)
            End If

            mSqlQuery = "select 16 as sr,am.acno,LastOperationDate as renewaldate,clearbalance as ref "

            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = LastOperationDate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' clearbalance is compared with the minimumamount of the account's type, matched on
            ' type code and on currency code regardless of case. The subquery must yield at most
            ' one value per account, or the query fails. For example, with minimumamount 500 and
            ' clearbalance 320, the account is listed with ref 320.
            mSqlQuery = mSqlQuery & " from accountmaster am,accounts s where am.acno =s.acno and am.acno in(" & strAccNos & ") and clearbalance < (select minimumamount from accounttype where code = s.actype And UPPER(CurrencyCode)=UPPER(s.CurrencyCode))"
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 16
                    drNewRow("Descr") = "Balance less than minimum balance "
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 16
                drNewRow("Descr") = "Balance less than minimum balance "
                dtData.Rows.Add(drNewRow)
            End If


            mSqlQuery = "select 17 as sr,am.acno,LastOperationDate as renewaldate,average as ref "

            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = LastOperationDate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' This is the same test using the average column in place of clearbalance; ref shows
            ' the average.
            mSqlQuery = mSqlQuery & " from accountmaster am,accounts s where am.acno =s.acno and am.acno in(" & strAccNos & ") and average < (select minimumamount from accounttype where code = s.actype And UPPER(CurrencyCode)=UPPER(s.CurrencyCode))"
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 17
                    drNewRow("Descr") = "Average Balance Below"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 17
                drNewRow("Descr") = "Average Balance Below"
                dtData.Rows.Add(drNewRow)
            End If

            mSqlQuery = "select 18 as sr,creditacno as acno,expirydate as renewaldate,nextmaturitydate as ref "

            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = expirydate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' Standing instructions are matched on the credit account and filtered by
            ' nextmaturitydate. The row's date and its region date, however, come from expirydate,
            ' and nextmaturitydate goes into ref.
            mSqlQuery = mSqlQuery & " from StandingInstruction where creditacno in(" & strAccNos & ") and nextmaturitydate between  '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "'"
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 18
                    drNewRow("Descr") = "S I Not Execute"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 18
                drNewRow("Descr") = "S I Not Execute"
                dtData.Rows.Add(drNewRow)
            End If

            mSqlQuery = "select 20 as sr,acno,duedate as renewaldate,refacno as ref "

            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = duedate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' Locker rows are listed when their due date falls in the range, with refacno as ref.
            mSqlQuery = mSqlQuery & " from lockeraccount where acno in(" & strAccNos & ") and duedate between  '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "'"
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 20
                    drNewRow("Descr") = "Locker Rent Due "
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 20
                drNewRow("Descr") = "Locker Rent Due "
                dtData.Rows.Add(drNewRow)
            End If

            mSqlQuery = "select 21 as sr,acno,duedate as renewaldate,billnumber as ref "

            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = duedate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' This picks obc bills that are still unrealised (null realisedate), fall due within
            ' the range, and have any type other than 5 or 6.
            mSqlQuery = mSqlQuery & " from obc where acno in(" & strAccNos & ") and realisedate is null  and duedate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "'and type not in(5,6)"

            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 21
                    drNewRow("Descr") = "OBC Overdue "
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 21
                drNewRow("Descr") = "OBC Overdue "
                dtData.Rows.Add(drNewRow)

            End If


            'flow 22 bill purchase/dcounting
            mSqlQuery = "select 22 as sr,acno,duedate as renewaldate,billnumber as ref "

            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = duedate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' Category 22 runs the same obc filter as category 21, so the same bills are listed
            ' again under sr 22.
            mSqlQuery = mSqlQuery & " from obc where acno in(" & strAccNos & ") and realisedate is null and duedate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "'and type not in(5,6)"

            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)

            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 22
                    drNewRow("Descr") = "BP / BD Overdue "
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 22
                drNewRow("Descr") = "BP / BD Overdue "
                dtData.Rows.Add(drNewRow)

            End If


            'flow 23
            mSqlQuery = "select 23 as sr,acno,occdate as renewaldate,occno as ref "

            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = occdate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' occ rows are listed when occdate falls in the range, realisedate is null, and both
            ' received and realised differ from 1. A null in either flag fails the <> test in SQL,
            ' so such a row is left out.
            mSqlQuery = mSqlQuery & " from occ where acno in(" & strAccNos & ") and realisedate is null  and occdate between  '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "'  and received <> 1 and realised <> 1 "
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)

            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 23
                    drNewRow("Descr") = "OCC overdue"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 23
                drNewRow("Descr") = "OCC overdue"
                dtData.Rows.Add(drNewRow)
            End If


            'flow 24
            mSqlQuery = "select 24 as sr,acno,duedate as renewaldate,billnumber as ref "

            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = duedate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' This uses the same unrealised, in-range obc base as category 21 but excludes only
            ' type 3, so bills of types 5 and 6 can appear here.
            mSqlQuery = mSqlQuery & " from obc where acno in(" & strAccNos & ") and realisedate is null  and duedate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' and type not in(3)"

            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)

            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 24
                    drNewRow("Descr") = "CP overdue"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 24
                drNewRow("Descr") = "CP overdue"
                dtData.Rows.Add(drNewRow)

            End If

            'flow 25
            mSqlQuery = "select 25 as sr,acno,ibcdate as renewaldate,billnumber as ref "

            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = ibcdate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' ibc items that are neither realised nor returned are listed with no date filter, so
            ' they appear whatever the report range.
            mSqlQuery = mSqlQuery & " from ibc where acno in(" & strAccNos & ") and  ischqrealised <> 1 and ischqreturned <>1 "
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 25
                    drNewRow("Descr") = "IBC Not Realised"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 25
                drNewRow("Descr") = "IBC Not Realised"
                dtData.Rows.Add(drNewRow)

            End If

            'flow 26
            mSqlQuery = "select 26 as sr,accountnumber as acno,iccdate as renewaldate,iccnumber as ref  "

            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = iccdate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' icc keys its rows on accountnumber, which is returned as acno so that it fits the
            ' template column.
            mSqlQuery = mSqlQuery & " from icc where  accountnumber in(" & strAccNos & ") and  ischqrealised <> 1 and ischqreturned <>1 "
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 26
                    drNewRow("Descr") = "ICC Not Realised"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")
                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 26
                drNewRow("Descr") = "ICC Not Realised"
                dtData.Rows.Add(drNewRow)
            End If

            mSqlQuery = "select 27 as sr,acno,trndate as renewaldate,chequeno as ref,amount "

            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = trndate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' Outward returns are listed by trndate within the range, with the cheque number as
            ' ref.
            mSqlQuery = mSqlQuery & " from OutwardReturn where acno in(" & strAccNos & ") and trndate between  '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' "
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 27
                    drNewRow("Descr") = "O/W Clearing Return"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")

                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 27
                drNewRow("Descr") = "O/W Clearing Return"
                dtData.Rows.Add(drNewRow)

            End If

            mSqlQuery = "select 28 as sr,acno,trndate as renewaldate,dailyauto as ref ,amount  "

            If mShowSecondDate Then
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , (Select RegionDate From RegionDateMst where EnglishDate = trndate) as orenewaldate "
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mSqlQuery = mSqlQuery & " , '' as orenewaldate "
                End If
            End If

            ' Inward returns are listed by trndate within the range, with dailyauto as ref.
            mSqlQuery = mSqlQuery & " from InwardReturn where acno in(" & strAccNos & ") and trndate between  '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(Enddate, False) & "' "
            AddToLog("getCustAlert", mSqlQuery)
            dtData2 = OpenDataTable(mSqlQuery, "", True)
            If dtData2.Rows.Count > 0 Then
                For Each dr As DataRow In dtData2.Rows
                    drNewRow = dtData.NewRow()
                    drNewRow("sr") = 28
                    drNewRow("Descr") = "I/W Clearing Return"
                    drNewRow("acno") = dr("acno")
                    drNewRow("renewalDate") = dr("renewalDate")

                    drNewRow("ref") = dr("ref")
                    If mShowSecondDate = True Then
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    Else
                        If mRepObj.mByteReportType <> 2 Then
                            drNewRow("orenewalDate") = dr("orenewalDate")
                        End If
                    End If
                    dtData.Rows.Add(drNewRow)
                Next
            Else
                drNewRow = dtData.NewRow()
                drNewRow("sr") = 28
                drNewRow("Descr") = "I/W Clearing Return"
                dtData.Rows.Add(drNewRow)
            End If


            If (dtData.Rows.Count <= 0) Then
                blndata = False
                getCustAlert = Nothing
                Exit Function
            End If

            'placing data in crystal report object and readyt to return
            mRepObj.m_Report.Database.Tables(0).SetDataSource(dtData)
            With mRepObj.m_Report
                .Database.Tables(0).SetDataSource(dtData)
            End With

            'customer name and address are being set here
            mSqlQuery = "select name,ResAddress1, ResAddress2, ResAddress3, ResCity from customer where code =" & stCustNo
            AddToLog("getCustAlert", mSqlQuery)
            ' If no customer record is found, the name and address text objects keep whatever text
            ' the report definition gives them.
            dtData = OpenDataTable(mSqlQuery, "", True)
            If dtData.Rows.Count > 0 Then
                ' Text objects are found by area, section and object name in the loaded
                ' definition. A name missing from the definition raises an error that ends in the
                ' Catch.
                Dim txtCustomerNo As CrystalDecisions.CrystalReports.Engine.TextObject = mRepObj.m_Report.ReportDefinition.Areas.Item("GroupHeaderArea1").Sections(0).ReportObjects("lblCustomerNo")
                ' Str puts a leading space before a non-negative number, so customer 42 shows as
                ' "Customer No :  42 " followed by the name.
                txtCustomerNo.Text = "Customer No : " & Str(stCustNo) & " " & dtData.Rows(0).Item("Name")

                Dim txtAddress As CrystalDecisions.CrystalReports.Engine.TextObject = mRepObj.m_Report.ReportDefinition.Areas.Item("GroupHeaderArea1").Sections(0).ReportObjects("Text10")
                ' The address lines are joined with no separator between them, null lines are
                ' skipped, and ResCity is appended as it comes.
                txtAddress.Text = "Address : " & IIf(IsDBNull(dtData.Rows(0).Item("ResAddress1")), "", dtData.Rows(0).Item("ResAddress1")) & IIf(IsDBNull(dtData.Rows(0).Item("ResAddress2")), "", dtData.Rows(0).Item("ResAddress2")) & IIf(IsDBNull(dtData.Rows(0).Item("ResAddress3")), "", dtData.Rows(0).Item("ResAddress3")) & dtData.Rows(0).Item("ResCity")
            End If


            'Shows the Current Date and Time
            Dim txtGenDate As CrystalDecisions.CrystalReports.Engine.TextObject = mRepObj.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects("txtDate")
            ' The generation time comes from the machine clock, not from WorkingDate.
            txtGenDate.Text = Now.ToString("dd/MMM/yyyy hh:mm tt")

            Dim txtuser As CrystalDecisions.CrystalReports.Engine.TextObject = mRepObj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtuser")
            ' Shows the user and terminal; for example, user ADM on terminal 3 gives "ADM/3".
            txtuser.Text = userid & "/" & terminalid

            'Shows the Bank name Address
            Dim txtGenParam As CrystalDecisions.CrystalReports.Engine.TextObject = mRepObj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("Text1")
            txtGenParam.Text = gStrRepHeader

            'Shows the Date upto which the Report was run
            Dim txtSDate As CrystalDecisions.CrystalReports.Engine.TextObject = mRepObj.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("text2")
            ' When strRegCDate is empty, the title ends at the English working date.
            txtSDate.Text = "Customer Alert Report as on " & WorkingDate.ToString("dd/MMM/yyyy") & strRegCDate
            ' DetailSection2 is shown when region dates are wanted and suppressed when they are
            ' not; for report type 2 its setting is left as the definition has it.
            If mShowSecondDate = True Then
                If mRepObj.mByteReportType <> 2 Then
                    mRepObj.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = False
                End If
            Else
                If mRepObj.mByteReportType <> 2 Then
                    mRepObj.m_Report.ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = True
                End If
            End If

            ' blndata is set to True only on this path, after everything above has succeeded.
            blndata = True
            getCustAlert = mRepObj.m_Report

        Catch ex As Exception
            ' Any error is wrapped with the method name and g_modName and then rethrown, so
            ' callers receive an exception rather than Nothing.
            Throw LANVOVEXError(ex, "getCustAlert", g_modName, True)
        End Try
    End Function

End Class
