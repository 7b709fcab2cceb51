' Builds Crystal Reports documents from a society's account and transaction tables, and provides
' two small helpers for lookups and for normalising account number lists. Each public report
' method assembles an SQL string, fills a DataTable through OpenDataTable, asks
' clsCallReport.GetReport to load a layout by numeric id, binds the table and fills header text
' objects and formula fields. The ByRef blnData flag tells the caller whether any rows were found,
' and the report is returned through clsCallReport.m_Report. Daily or monthly transaction tables
' are chosen by comparing the requested dates with the working date. Errors in the outer blocks
' are rethrown through LANVOVEXError, tagged with the method name.
#Region "Imports"

Imports System.Transactions
Imports System.Globalization
Imports System.Threading
Imports System.Data.OleDb
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.IO.StringReader

#End Region

Partial Public Class clsSociety
    Inherits clsCommon

    ''' <summary>
    ''' Returns the description for a code from the named table, in the language of the current
    ''' thread's UI culture, or an empty string when no row matches. The culture name, such as
    ''' en-US, is compared with Langid, so a code stored only under other languages still yields an
    ''' empty string. Only the first matching row is read.
    ''' </summary>
    Private Function GetStatisticDescr(ByVal CodeValue As Long, ByVal Tblnm As String) As String
        Dim tblData As New DataTable
        Dim mCultureName As String = ""
        Dim mCultureInfo As System.Globalization.CultureInfo
        mCultureInfo = Thread.CurrentThread.CurrentUICulture
        mCultureName = mCultureInfo.TextInfo.CultureName
        tblData = OpenDataTable("Select Descr from " & Tblnm & " Where Code=" & CodeValue & " and Langid='" & mCultureName & "'", "", True)
        If tblData.Rows.Count > 0 Then
            ' Appending an empty string turns a null Descr into an empty string instead of failing
            ' the String conversion.
            GetStatisticDescr = tblData.Rows(0).Item("Descr") & ""
        Else
            GetStatisticDescr = ""
        End If
        tblData = Nothing
    End Function

    ''' <summary>
    ''' Rebuilds a comma separated list of account numbers in a form that can be placed in an SQL IN
    ''' clause. Each item is trimmed, stripped of surrounding single quotes, parsed as an invariant
    ''' decimal and written back out, so "'101', 102 ,'-3.50'" becomes "101,102,-3.50".
    ''' </summary>
    Private Function GetAccountNumberList(ByVal mList As String) As String
        Dim mParts As New System.Collections.Generic.List(Of String)
        ' Splitting on commas means a thousands separator cannot appear inside one number: "1,000"
        ' is read as two items, 1 and 000, and the second becomes 0.
        For Each mItem As String In mList.Split(","c)
            Dim mValue As Decimal
            ' Trim runs again after the quotes are removed, so " ' 12 ' " still reduces to 12.
            Dim mText As String = mItem.Trim().Trim("'"c).Trim()
            ' The allowed styles admit only a sign, a decimal point and surrounding spaces, so
            ' exponents, currency symbols and group separators fail. An empty list, or an empty
            ' item between two commas, also fails because Split yields an empty string for it.
            If Not Decimal.TryParse(mText, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint Or NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite, CultureInfo.InvariantCulture, mValue) Then
                ' One bad item aborts the whole list and nothing partial is returned. The reported
                ' parameter name is mType, which is the argument name used by
                ' GetDCBCreditDebitTrn.
                Throw New ArgumentException("Invalid account number list.", "mType")
            End If
            ' Decimal keeps its scale, so 5.00 is written back as 5.00, while leading zeros are
            ' dropped and 007 becomes 7.
            mParts.Add(mValue.ToString(CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", mParts.ToArray())
    End Function

    ''' <summary>
    ''' Runs the given query as it stands. Errors are rethrown through LANVOVEXError tagged with this
    ''' class, and mTableName is not used.
    ''' </summary>
    Public Function GetListByQuery(ByVal StrQuery As String, Optional ByVal mTableName As String = "") As DataTable
        Dim tblVouchers As DataTable = Nothing
        Try
            tblVouchers = OpenDataTable(StrQuery, "", True)
        Catch ex As Exception
            ' Callers receive the wrapped exception on a query failure rather than an unset table.
            Throw LANVOVEXError(ex, "GetListByQuery", "clsSociety", True)
        End Try
        Return tblVouchers
    End Function

    ''' <summary>
    ''' Produces a balance register as of mFromDate for every account numbered from mFromAcNo to
    ''' mToAcNo inclusive. Accounts with status 9 are left out, and status is read through
    ''' GetIsNullForSQL, so a null status counts as 0. When no account falls in the range, the
    ''' method returns Nothing and sets blnData to False.
    ''' </summary>
    Public Function GetClosingBalanceRegister(ByRef blnData As Boolean, _
                                            ByVal mFromDate As Date, _
                                            ByVal mFromAcNo As Double, _
                                            ByVal mToAcNo As Double, _
                                            ByVal mPageBreak As Boolean, _
                                            ByVal mUserId As String, _
                                            ByVal mTerminalId As Integer, _
                                            ByVal mBranchId As Integer, _
                                            ByVal mWorkingDate As Date) As ReportDocument
        Dim objClass As New clsCallReport
        Dim tblMain As New DataTable
        Dim tblCBS As New DataTable
        Dim row As DataRow
        Dim mClBal As Double = 0
        Dim mQuery As String
        Dim objbalance As New dBalances


        ' tblCBS is shaped to the columns the report layout binds to. Its column names, not the
        ' query's, are the ones the report sees.
        tblCBS.Columns.Add("actypecode", GetType(System.Int32))
        tblCBS.Columns.Add("actypedesc", GetType(System.String))
        tblCBS.Columns.Add("alphacode", GetType(System.String))
        tblCBS.Columns.Add("BaseType", GetType(System.Int32))
        tblCBS.Columns.Add("acno", GetType(System.Double))
        tblCBS.Columns.Add("baldate", GetType(Date))
        tblCBS.Columns.Add("clbalance", GetType(System.Double))
        Try
            ' Joins accounts, accounttype and accountmaster on account number and type code, and
            ' orders by account number so the rows reach the report in sequence.
            mQuery = "select am.clearbalance,A.acno as acnor,a.actype,t.accountname,t.alphacode,a.acno,a.name,t.basetype from accounts a,accounttype t , accountmaster am where am.acno = a.acno and a.actype = t.code and am.acno >= " & mFromAcNo & " and am.acno <= " & mToAcNo & " and " & GetIsNullForSQL() & "(status,0) <> 9 order By am.acno "
            tblMain = OpenDataTable(mQuery, "", True)
            If tblMain.Rows.Count > 0 Then
                For Each mRow As DataRow In tblMain.Rows
                    row = tblCBS.NewRow
                    row("actypecode") = mRow("actype")
                    row("actypedesc") = mRow("AccountName")
                    row("alphacode") = mRow("alphacode")
                    row("BaseType") = mRow("BaseType")
                    row("acno") = mRow("acno")
                    row("baldate") = mFromDate
                    ' On the working date, the stored clearbalance is used directly. For any other
                    ' date, the balance is recomputed per account through dBalances.
                    If mFromDate = mWorkingDate Then
                        row("clbalance") = mRow("clearbalance")
                    Else
                        ' This is one call per account row. With mFromDate earlier than
                        ' mWorkingDate and 200 accounts in range, GetClosingBalForTheGivenDate
                        ' runs 200 times.
                        mClBal = CType(objbalance.GetClosingBalForTheGivenDate(mRow("Acno"), mFromDate, mBranchId), System.Double)
                        row("clbalance") = mClBal
                    End If
                    tblCBS.Rows.Add(row)
                Next
            End If
            If tblCBS.Rows.Count > 0 Then

                ' If the layout cannot be loaded, the method returns Nothing and leaves blnData at
                ' whatever value the caller passed in.
                If objClass.GetReport(11003, RptFileTypeEnum.Crystal, True) Then
                    ' Exceptions raised while setting text objects, the data source or the page
                    ' break are caught with no action, so the report is still returned and blnData
                    ' is set to True.
                    Try
                        CType(objClass.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                        CType(objClass.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Balance Report As On : " & GetDateStringForSQL(mFromDate, False) & "   ::  From A/c. : " & mFromAcNo & "   To : " & mToAcNo
                        CType(objClass.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = "User ID : " & mUserId & "/" & Trim(mTerminalId)
                        objClass.m_Report.Database.Tables(0).SetDataSource(tblCBS)
                        If mPageBreak Then
                            ' The layout must contain a section named GroupFooterSection1. With
                            ' mPageBreak True, each group footer ends its page.
                            objClass.m_Report.ReportDefinition.Sections.Item("GroupFooterSection1").SectionFormat.EnableNewPageAfter = True
                        Else
                            objClass.m_Report.ReportDefinition.Sections.Item("GroupFooterSection1").SectionFormat.EnableNewPageAfter = False
                        End If
                    Catch ex As Exception

                    End Try
                Else
                    Return Nothing
                End If
                blnData = True
                GetClosingBalanceRegister = objClass.m_Report
                ' Only the local reference is cleared; the report itself stays reachable through
                ' the return value.
                objClass = Nothing
            Else
                blnData = False
                GetClosingBalanceRegister = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClosingBalanceRegister", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Builds one of four transaction reports for the accounts listed in mType, covering mFromDate
    ''' to mToDate. mReportOption picks the layout: 4, 2 and 3 each map to their own report id, and
    ''' any other value maps to a detailed layout with a subreport. mFromAcNo is used only for the
    ''' two balance lookups; the transaction filter comes from mType.
    ''' </summary>
    Public Function GetDCBCreditDebitTrn(ByRef blnData As Boolean, ByVal mFromDate As Date, _
                                         ByVal mToDate As Date, _
                                         ByVal mFromAcNo As Double, _
                                         ByVal mUserId As String, _
                                         ByVal mTerminalId As Integer, _
                                         ByVal mBranchId As Integer, _
                                         ByVal mWorkingDate As Date, _
                                         ByVal mType As String, _
                                         ByVal mReportOption As Integer, _
                                         ByVal AcName() As String, _
                                         ByVal Acno() As String) As ReportDocument


        Dim objclass As New clsCallReport
        Dim objBalances As New dBalances
        Dim mTable As DataTable
        Dim mClosingBal As Double = 0
        Dim mOpeningBal As Double = 0
        Dim mQuery As String = ""
        Dim mTableName As String = ""


        ' This is the balance at the end of the day before mFromDate. It feeds the OpBal and OpBalHo formulas further down.
        mClosingBal = CType(objBalances.GetClosingBalForTheGivenDate(mFromAcNo, mFromDate.AddDays(-1), mBranchId), System.Double)

        ' Only a range that both starts and ends on the working date reads DailyTransactions. Any
        ' other range reads MonthlyTransactions, even one that ends on the working date.
        If mFromDate = mWorkingDate And mToDate = mWorkingDate Then
            mTableName = "DailyTransactions"
        Else
            mTableName = "MonthlyTransactions"
        End If
        Try
            ' mOpeningBal holds the balance at the end of mToDate and feeds the CloseBalHO formula
            ' in the default layout. For a range of the 1st to the 7th, mClosingBal is the balance
            ' at the end of the day before the 1st and mOpeningBal is the balance at the end of
            ' the 7th.
            mOpeningBal = CType(objBalances.GetClosingBalForTheGivenDate(mFromAcNo, mToDate, mBranchId), System.Double)
            ' This runs before any query is built, so a malformed mType raises ArgumentException,
            ' which the catch below wraps through LANVOVEXError.
            Dim mAcnoList As String = GetAccountNumberList(mType)
            ' The two dialects differ only in CASE alias syntax and the null function. Any other
            ' DBType leaves mQuery as an empty string, and that empty string is passed to
            ' OpenDataTable.
            If DBType = DatabaseTypeEnum.SQLSERVER Then
                ' A row with crdr below 4 puts its amount in cramt, and a row with crdr above 3
                ' puts it in dramt, so each row has exactly one non-zero side. Only rows with
                ' status 0 (a null counts as 0), type below 26 and authorised 1 are kept.
                mQuery = "select trndate ,mt.acno as acno,type,crdr,(am.openingbalance) as openingbalance,am.name,cramt = case when crdr <4 then amount else 0 end, dramt = case when crdr >3 then amount else 0 end,particulars,(amount) as Amount from " & mTableName & " mt, Accounts am where " & GetIsNullForSQL() & "(mt.status,0)=0 and mt.type<26 and mt.authorised=1 and mt.acno = am.acno and trndate >='" & GetDateStringForSQL(mFromDate, False) & "' and trndate <= '" & GetDateStringForSQL(mToDate, False) & "' and mt.acno in(" & mAcnoList & ") order by trndate,acno"
            ElseIf DBType = DatabaseTypeEnum.Oracle Then
                ' The selection is the same as the SQL Server query, written with CASE ... AS
                ' aliases and nvl.
                mQuery = " select trndate ,mt.acno as acno,type,crdr,(am.openingbalance) as openingbalance,am.name, "
                mQuery = mQuery & " case when crdr <4 then amount else 0 end as cramt,  "
                mQuery = mQuery & " case when crdr >3 then amount else 0 end as dramt,particulars,(amount) as Amount  "
                mQuery = mQuery & " from  " & mTableName & "  mt, Accounts am where nvl(mt.status,0)=0 and mt.type<26 and mt.authorised=1 "
                mQuery = mQuery & " and mt.acno = am.acno  "
                mQuery = mQuery & " and trndate >='" & GetDateStringForSQL(mFromDate, False) & "' "
                mQuery = mQuery & " and trndate <= '" & GetDateStringForSQL(mToDate, False) & "'  "
                mQuery = mQuery & " and mt.acno in(" & mAcnoList & ")  "
                mQuery = mQuery & " order by trndate,acno "
            End If
            mTable = OpenDataTable(mQuery, "", True)
            If mTable.Rows.Count > 0 Then
                ' Every branch binds the same mTable; they differ in layout id and in which text
                ' objects and formulas they set. If a layout lacks one of these names, the Try
                ' stops there and the later settings in that branch are skipped.
                If mReportOption = 4 Then
                    If objclass.GetReport(11006, RptFileTypeEnum.Crystal, True) Then
                        Try
                            objclass.m_Report.Database.Tables(0).SetDataSource(mTable)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "WS1 SUMMARY"
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Period From " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                        Catch ex As Exception
                        End Try
                    End If

                ElseIf mReportOption = 2 Then
                    If objclass.GetReport(11005, RptFileTypeEnum.Crystal, True) Then
                        Try
                            objclass.m_Report.Database.Tables(0).SetDataSource(mTable)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Statement Of Head Office A/c For then Week Ending As On Date : " & mWorkingDate & " (Statement W.S.1)"
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Period From " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & "/" & mTerminalId

                            ' Acno and AcName are read at indexes 1 through 6, so both arrays need
                            ' at least seven elements; index 0 is never read. Each account number
                            ' is wrapped in quotes so the formula evaluates to a string.
                            objclass.m_Report.DataDefinition.FormulaFields("Acno1").Text = "'" & (CType(Acno(1), String)) & "'"
                            objclass.m_Report.DataDefinition.FormulaFields("Acno2").Text = "'" & (CType(Acno(2), String)) & "'"
                            objclass.m_Report.DataDefinition.FormulaFields("Acno3").Text = "'" & (CType(Acno(3), String)) & "'"
                            objclass.m_Report.DataDefinition.FormulaFields("Acno4").Text = "'" & (CType(Acno(4), String)) & "'"
                            objclass.m_Report.DataDefinition.FormulaFields("Acno5").Text = "'" & (CType(Acno(5), String)) & "'"
                            objclass.m_Report.DataDefinition.FormulaFields("Acno6").Text = "'" & (CType(Acno(6), String)) & "'"
                            ' The balance is passed as quoted text, formatted by the Double to
                            ' String conversion of the current culture.
                            objclass.m_Report.DataDefinition.FormulaFields("OpBal").Text = "'" & mClosingBal & "'"

                            ' The same six names label both the debit captions Dr1 to Dr6 and the
                            ' credit captions Cr1 to Cr6.
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("Dr1"), TextObject).Text = AcName(1)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("Dr2"), TextObject).Text = AcName(2)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("Dr3"), TextObject).Text = AcName(3)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("Dr4"), TextObject).Text = AcName(4)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("Dr5"), TextObject).Text = AcName(5)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("Dr6"), TextObject).Text = AcName(6)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("Cr1"), TextObject).Text = AcName(1)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("Cr2"), TextObject).Text = AcName(2)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("Cr3"), TextObject).Text = AcName(3)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("Cr4"), TextObject).Text = AcName(4)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("Cr5"), TextObject).Text = AcName(5)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("Cr6"), TextObject).Text = AcName(6)
                        Catch ex As Exception
                        End Try
                    End If

                ElseIf mReportOption = 3 Then
                    If objclass.GetReport(11007, RptFileTypeEnum.Crystal, True) Then
                        Try
                            objclass.m_Report.Database.Tables(0).SetDataSource(mTable)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "WS1 SUMMARY As On Date : " & mWorkingDate
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Period From " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & "/" & mTerminalId
                        Catch ex As Exception
                        End Try
                    End If

                Else
                    If objclass.GetReport(11004, RptFileTypeEnum.Crystal, True) Then
                        Try
                            objclass.m_Report.Database.Tables(0).SetDataSource(mTable)
                            ' The subreport rptCrDrDtlSumm is bound to the same table as the main
                            ' report, so both see identical rows.
                            objclass.m_Report.Subreports.Item("rptCrDrDtlSumm").Database.Tables(0).SetDataSource(mTable)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "WS1 DETAILS As On Date : " & mWorkingDate
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Period From " & GetDateStringForSQL(mFromDate, False) & " To " & GetDateStringForSQL(mToDate, False)
                            CType(objclass.m_Report.ReportDefinition.ReportObjects("Text7"), TextObject).Text = mUserId & "/" & mTerminalId
                            ' Val converts the Double to text and reads it back as a number, and
                            ' that number is then quoted for the formula.
                            objclass.m_Report.DataDefinition.FormulaFields("OpBalHo").Text = "'" & Val(mClosingBal) & "'"

                            objclass.m_Report.DataDefinition.FormulaFields("CloseBalHO").Text = "'" & Val(mOpeningBal) & "'"

                        Catch ex As Exception
                        End Try
                    End If

                End If

                ' blnData becomes True whenever rows exist, even if GetReport failed for the
                ' chosen layout. In that case, m_Report is returned as clsCallReport left it.
                blnData = True
                GetDCBCreditDebitTrn = objclass.m_Report
                objclass = Nothing
            Else
                blnData = False
                GetDCBCreditDebitTrn = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBCreditDebitTrn", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists one day's authorised transactions for accounts numbered from mFromAcNo to mToAcNo. It
    ''' reads DailyTransactions when mDate is the working date and MonthlyTransactions otherwise.
    ''' mReportOption 1 keeps rows with crdr below 4, which the query labels Credit; option 2 keeps
    ''' crdr of 4 and above, labelled Debit; any other value keeps both.
    ''' </summary>
    Public Function GetDCBSubsidiaryDayBook(ByRef blnData As Boolean, _
                                            ByVal mDate As Date, _
                                            ByVal mFromAcNo As Double, _
                                            ByVal mToAcNo As Double, _
                                            ByVal mUserId As String, _
                                            ByVal mTerminalId As Integer, _
                                            ByVal mBranchId As Integer, _
                                            ByVal mWorkingDate As Date, _
                                            ByVal mReportOption As Integer) As ReportDocument
        Dim objclass As New clsCallReport
        Dim tblsubsidaryDayBook As New DataTable
        Dim mQuery As String
        Dim mVoucher As String

        If mDate = mWorkingDate Then
            If mReportOption = 1 Then
                ' The Opr and Spr columns look up the Users alphacode for the operator and
                ' supervisor codes, falling back to an empty string when no user matches. Accounts
                ' with status 9 and transactions with status 1 are excluded.
                mQuery = "select a.name,D.acno as acnor,case when d.crdr<4 then 'Credit' else 'Debit' end as creditDebit,d.*,a.actype,t.accountname, " & GetIsNullForSQL() & "((Select Alphacode From Users where Code = d.Operator),'') as Opr, " & GetIsNullForSQL() & "((Select Alphacode From Users where Code = d.Supervisor),'') as Spr from dailytransactions d,accounts a,accounttype t where d.acno = a.acno and a.actype = t.code and " & GetIsNullForSQL() & "(a.status,0) <> 9 and d.type < 26 and d.status <> 1 and d.authorised = 1 and d.acno >= " & mFromAcNo & " and d.acno <= " & mToAcNo & " and d.trndate = '" & GetDateStringForSQL(mDate, False) & "' and d.crdr < 4 order by d.acno,d.trndate"
            ElseIf mReportOption = 2 Then
                mQuery = "select a.name,D.acno as acnor,case when d.crdr<4 then 'Credit' else 'Debit' end as creditDebit,d.*,a.actype,t.accountname, " & GetIsNullForSQL() & "((Select Alphacode From Users where Code = d.Operator),'') as Opr, " & GetIsNullForSQL() & "((Select Alphacode From Users where Code = d.Supervisor),'') as Spr from dailytransactions d,accounts a,accounttype t where d.acno = a.acno and a.actype = t.code and " & GetIsNullForSQL() & "(a.status,0) <> 9 and d.type < 26 and d.status <> 1 and d.authorised = 1 and d.acno >= " & mFromAcNo & " and d.acno <= " & mToAcNo & " and d.trndate = '" & GetDateStringForSQL(mDate, False) & "' and d.crdr >= 4 order by d.acno,d.trndate"
            Else
                mQuery = "select a.name,D.acno as acnor,case when d.crdr<4 then 'Credit' else 'Debit' end as creditDebit,d.*,a.actype,t.accountname, " & GetIsNullForSQL() & "((Select Alphacode From Users where Code = d.Operator),'') as Opr, " & GetIsNullForSQL() & "((Select Alphacode From Users where Code = d.Supervisor),'') as Spr from dailytransactions d,accounts a,accounttype t where d.acno = a.acno and a.actype = t.code and " & GetIsNullForSQL() & "(a.status,0) <> 9 and d.type < 26 and d.status <> 1 and d.authorised = 1 and d.acno >= " & mFromAcNo & " and d.acno <= " & mToAcNo & " and d.trndate = '" & GetDateStringForSQL(mDate, False) & "' order by d.acno,d.trndate"
            End If
        Else
            ' These three queries repeat the working-date ones with MonthlyTransactions as the
            ' source, so any change to a filter has to be made in all six strings.
            If mReportOption = 1 Then
                mQuery = "select a.name,D.acno as acnor,case when d.crdr<4 then 'Credit' else 'Debit' end as creditDebit,d.*,a.actype,t.accountname, " & GetIsNullForSQL() & "((Select Alphacode From Users where Code = d.Operator),'') as Opr, " & GetIsNullForSQL() & "((Select Alphacode From Users where Code = d.Supervisor),'') as Spr from Monthlytransactions d,accounts a,accounttype t where d.acno = a.acno and a.actype = t.code and " & GetIsNullForSQL() & "(a.status,0) <> 9 and d.type < 26 and d.status <> 1 and d.authorised = 1 and d.acno >= " & mFromAcNo & " and d.acno <= " & mToAcNo & " and d.trndate = '" & GetDateStringForSQL(mDate, False) & "' and d.crdr < 4 order by d.acno,d.trndate"
            ElseIf mReportOption = 2 Then
                mQuery = "select a.name,D.acno as acnor,case when d.crdr<4 then 'Credit' else 'Debit' end as creditDebit,d.*,a.actype,t.accountname, " & GetIsNullForSQL() & "((Select Alphacode From Users where Code = d.Operator),'') as Opr, " & GetIsNullForSQL() & "((Select Alphacode From Users where Code = d.Supervisor),'') as Spr from Monthlytransactions d,accounts a,accounttype t where d.acno = a.acno and a.actype = t.code and " & GetIsNullForSQL() & "(a.status,0) <> 9 and d.type < 26 and d.status <> 1 and d.authorised = 1 and d.acno >= " & mFromAcNo & " and d.acno <= " & mToAcNo & " and d.trndate = '" & GetDateStringForSQL(mDate, False) & "' and d.crdr >= 4 order by d.acno,d.trndate"
            Else
                mQuery = "select a.name,D.acno as acnor,case when d.crdr<4 then 'Credit' else 'Debit' end as creditDebit,d.*,a.actype,t.accountname, " & GetIsNullForSQL() & "((Select Alphacode From Users where Code = d.Operator),'') as Opr, " & GetIsNullForSQL() & "((Select Alphacode From Users where Code = d.Supervisor),'') as Spr from Monthlytransactions d,accounts a,accounttype t where d.acno = a.acno and a.actype = t.code and " & GetIsNullForSQL() & "(a.status,0) <> 9 and d.type < 26 and d.status <> 1 and d.authorised = 1 and d.acno >= " & mFromAcNo & " and d.acno <= " & mToAcNo & " and d.trndate = '" & GetDateStringForSQL(mDate, False) & "' order by d.acno,d.trndate"
            End If
        End If

        ' The query and the table load sit outside any Try, so a database error reaches the caller
        ' without LANVOVEXError wrapping.
        tblsubsidaryDayBook = OpenDataTable(mQuery, "", True)
        If tblsubsidaryDayBook.Rows.Count > 0 Then
            ' If the layout is not loaded, the function ends without assigning its result, so it
            ' returns Nothing and blnData stays as the caller passed it.
            If objclass.GetReport(11008, RptFileTypeEnum.Crystal, True) Then
                Try
                    objclass.m_Report.Database.Tables(0).SetDataSource(tblsubsidaryDayBook)

                    CType(objclass.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    ' mVoucher appends a note to the title that matches the filter chosen above:
                    ' option 1 adds the credit note, option 2 the debit note, and any other value
                    ' adds nothing.
                    If mReportOption = 1 Then
                        mVoucher = "  Only Credit Voucher"
                    ElseIf mReportOption = 2 Then
                        mVoucher = "  Only Debit Voucher"
                    Else
                        mVoucher = ""
                    End If


                    CType(objclass.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Subsidiary Day Book As On - " & mDate.ToString("dd/MM/yyyy") & "   ::   From Account : " & mFromAcNo & " To : " & mToAcNo & mVoucher
                    CType(objclass.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = "User ID  : " & mUserId & " / " & mTerminalId
                    ' blnData and the return value are assigned inside the Try, after every text
                    ' object has been filled, so they are only set when those steps succeed.
                    blnData = True
                    GetDCBSubsidiaryDayBook = objclass.m_Report

                Catch ex As Exception
                    Throw LANVOVEXError(ex, "GetDCBSubsidiaryDayBook", g_modName, True)
                End Try
            End If

        Else
            blnData = False
            Return Nothing
        End If

    End Function

End Class
