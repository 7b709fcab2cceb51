' Builds Crystal Reports documents for three loan statements: advances and recoveries by account
' or customer, gold loan balances with gold weights, and a loan due-date register. Each method
' builds a SQL string in the dialect chosen by DBType (SQL Server or Oracle), fills a DataTable
' through OpenDataTable, loads a numbered layout through clsCallReport.GetReport, binds the table
' to the layout's first database table and writes header text objects by name. The ByRef blnData
' flag is set True only once a report has been filled. BuildCodeListForSQL turns the caller's code
' list into the literal used in the first report's IN clause.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class clsSociety
    Inherits clsCommon

    ''' <summary>
    ''' Rebuilds a comma-separated code list as plain invariant-culture numbers so it can be pasted
    ''' into an SQL IN (...) clause. Each item must parse as a Decimal or the whole call throws
    ''' ArgumentException. An empty string splits into one empty item, which fails to parse, so an
    ''' empty list also throws.
    ''' </summary>
    Private Function BuildCodeListForSQL(ByVal mList As String) As String
        Dim mParts As New System.Collections.Generic.List(Of String)
        For Each mItem As String In mList.Split(","c)
            Dim mValue As Decimal
            ' Spaces are trimmed first and then single quotes, so quoted or padded items are
            ' accepted: "'3', 12 ,'5'" becomes 3, 12 and 5. A leading sign or a decimal point is
            ' allowed by NumberStyles.Number.
            If Not Decimal.TryParse(mItem.Trim().Trim("'"c), System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, mValue) Then
                Throw New ArgumentException("Invalid code list.", "mList")
            End If
            mParts.Add(mValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Next
        ' Joined back with bare commas, so the example above yields "3,12,5". Decimal keeps its
        ' scale, so "1.50" stays "1.50".
        Return String.Join(",", mParts.ToArray())
    End Function

	    ''' <summary>
	    ''' Builds the advances and recoveries statement. mAcType holds the code list, read as
	    ''' account type codes when mOptionWise is 1 and as customer codes when it is 2. mSummary
	    ''' chooses between the two summary layouts and the single detail layout. Returns Nothing,
	    ''' with blnData False, when the query finds no rows.
	    ''' </summary>
	    Public Function GetDCBStatInRespectofAdvRecoveries(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mSummary As Boolean, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mAcType As String, ByVal mOptionWise As Integer) As ReportDocument
        'Function created on 23/01/2006
        'Statement in respect of Advances & Recoveries (W/S 3)
        Dim objRpt As New clsCallReport
        Dim strSql As String
        Dim mTable As New DataTable
        Dim blnReport As Boolean
        Dim mTransTable As String
        ' A range that both starts and ends on the working date reads DailyTransactions. Any other
        ' range reads MonthlyTransactions. With a working date of the 10th, 10th–10th uses the
        ' daily table and 1st–10th uses the monthly one.
        If mFromDate = mWorkingDate And mToDate = mWorkingDate Then
            mTransTable = "DailyTransactions"
        Else
            mTransTable = "MonthlyTransactions"
        End If
        ' Any failure, from the query or from filling the layout, is wrapped by LANVOVEXError with
        ' this method's name and g_modName and then thrown to the caller.
        Try
            If DBType = DataBaseTypeEnum.SQLServer Then
                ' Each of the four Adv columns takes the transaction amount only when the account
                ' type's mapcode matches its number (1, 5, 6 or 4) and 0 otherwise. A row
                ' therefore fills at most one of them. A row with any other mapcode shows 0 in all
                ' four.
                strSql = "select c.acno as Acno, c.name, t.AccountName, b.mapcode, " & _
                         " Advsaoloan=case when b.mapcode=1 then Mt.amount else 0 end, " & _
                         " AdvMTAgril=case when b.mapcode=5 then Mt.amount else 0 end, " & _
                         " AdvMTITDP=case when b.mapcode=6 then MT.amount else 0 end, " & _
                         " AdvMTOther=case when b.mapcode=4 then MT.amount else 0 end, " & _
                         " MT.CRDR, " & _
                         " MT.trndate, " & _
                         " b.alphacode, " & _
                         " LoanOverDue = (ld.dueprinciple + ld.dueinterest + ld.duecharges) -" & _
                         " (ld.Recprinciple + ld.Recinterest + ld.Reccharges) "
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                strSql = " select c.acno as Acno, c.name, t.AccountName, b.mapcode,  "
                strSql = strSql & " case when b.mapcode=1 then Mt.amount else 0 end as Advsaoloan,  "
                strSql = strSql & " case when b.mapcode=5 then Mt.amount else 0 end as AdvMTAgril,  "
                strSql = strSql & " case when b.mapcode=6 then MT.amount else 0 end as AdvMTITDP,  "
                strSql = strSql & " case when b.mapcode=4 then MT.amount else 0 end as AdvMTOther,  "
                strSql = strSql & " MT.CRDR,  "
                strSql = strSql & " MT.trndate,  "
                strSql = strSql & " b.alphacode,  "
                ' LoanOverDue is the total due (principal, interest and charges) minus the total
                ' recovered. Loandetails is outer-joined, so an account with no Loandetails row
                ' keeps its transaction rows, and its LoanOverDue comes back NULL.
                strSql = strSql & " (ld.dueprinciple + ld.dueinterest + ld.duecharges) -  "
                strSql = strSql & " (ld.Recprinciple + ld.Recinterest + ld.Reccharges) as LoanOverDue  "
            End If
            'Selecting Where Condition 
            If mOptionWise = 1 Then
                ' Option 1 filters by the account type codes in mAcType. b.Code is joined to
                ' c.Actype, so the mapping row and the account type row belong to the same type.
                strSql = strSql & " from " & mTransTable & " MT,actypemap b,accounts c,Loandetails ld, ACCOUNTTYPE t " & _
                         " where MT.acno=c.acno and "
                ' Same outer join in each dialect's syntax: SQL Server's *= and Oracle's (+), both
                ' on the Loandetails side.
                If DBType = DataBaseTypeEnum.SQLServer Then
                    strSql = strSql & " c.acno *= ld.acno "
                ElseIf DBType = DataBaseTypeEnum.Oracle Then
                    strSql = strSql & " c.acno = ld.acno (+) "
                End If
                ' Besides the code list and the date range, only transactions with a status of 0
                ' (NULL counted as 0), authorised = 1 and type below 26 are taken.
                strSql = strSql & "  and b.Code in (" & BuildCodeListForSQL(mAcType) & ")  and MT.trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' " & _
                                  " and c.Actype=t.code and b.Code=c.Actype and " & GetIsNullForSQL() & "(MT.status,0)=0 and MT.authorised=1 and MT.type<26"
            ElseIf mOptionWise = 2 Then
                ' Option 2 appends c.customernumber to the select list before the FROM. It also
                ' joins the customer table, so mAcType is matched against customer codes instead
                ' of account types.
                strSql = strSql & ",c.customernumber from " & mTransTable & " MT,actypemap b,accounts c,Loandetails ld,customer d,ACCOUNTTYPE t " & _
                         " where MT.acno=c.acno and c.customernumber=d.code"
                If DBType = DataBaseTypeEnum.SQLServer Then
                    strSql = strSql & " and c.acno *= ld.acno "
                ElseIf DBType = DataBaseTypeEnum.Oracle Then
                    strSql = strSql & " and c.acno = ld.acno(+) "
                End If
                ' Only customers with basetype 2 are kept. The transaction filters are the same as
                ' in option 1.
                strSql = strSql & "  and d.code in (" & BuildCodeListForSQL(mAcType) & ")  and d.basetype = 2  and MT.trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' " & _
                                  " and c.Actype=t.code and b.Code=c.Actype and " & GetIsNullForSQL() & "(MT.status,0)=0 and MT.authorised=1 and MT.type<26"
            End If
            mTable = OpenDataTable(strSql, "", True)
            ' No matching rows: the caller gets Nothing with blnData False, and no layout is
            ' loaded.
            If mTable.Rows.Count <= 0 Then
                blnData = False : Return Nothing
            End If
            ' The summary layout depends on the option: 11009 for account types and 11010 for
            ' customers. The detail branch below always uses 11011, whatever the option.
            If mSummary Then
                If mOptionWise = 1 Then
                    blnReport = objRpt.GetReport(11009, RptFileTypeEnum.Report, True)
                Else
                    blnReport = objRpt.GetReport(11010, RptFileTypeEnum.Report, True)
                End If
                If blnReport Then
                    ' Failures while setting the data source or header text are passed on to the
                    ' caller.
                    objRpt.m_Report.Database.Tables(0).SetDataSource(mTable)
                    ' Text objects are found by name in the layout, so each name must exist in
                    ' every layout this method loads.
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = " Statement in respect of Advances & Recoveries As On : " & mWorkingDate
                    ' The selection line shows both dates as dd/MM/yyyy, followed by the WS-3
                    ' label and Summary or Detail.
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Date Between :  " & mFromDate.ToString("dd/MM/yyyy") & "  To  " & mToDate.ToString("dd/MM/yyyy") & " WS-3 - Summary"
                    ' Trim converts the integer terminal id to text, so user "abc" on terminal 3
                    ' prints "User ID : abc/3".
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = "User ID : " & mUserId & "/" & Trim(mTerminalId)
                Else : Return Nothing
                End If
            Else
                If objRpt.GetReport(11011, RptFileTypeEnum.Report, True) Then
                    objRpt.m_Report.Database.Tables(0).SetDataSource(mTable)
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = " Statement in respect of Advances & Recoveries As On : " & mWorkingDate
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "Date Between :  " & mFromDate.ToString("dd/MM/yyyy") & "  To  " & mToDate.ToString("dd/MM/yyyy") & " WS-3 - Detail"
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = "User ID : " & mUserId & "/" & Trim(mTerminalId)
                Else : Return Nothing
                End If
            End If
            ' blnData is set only after a layout has loaded and been filled. When a layout fails
            ' to load, the function returns Nothing and leaves blnData as it was.
            blnData = True
            GetDCBStatInRespectofAdvRecoveries = objRpt.m_Report
            objRpt = Nothing
        Catch ex As Exception : Throw LANVOVEXError(ex, "GetDCBStatInRespectofAdvRecoveries", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds the gold loan balance report for accounts opened between the two dates, with account
    ''' numbers from mFromAcno to mToAcNo. The detail layout compares these rows with the closing
    ''' balance of account mHoAcNo. The summary layout shows the sum of the selected accounts'
    ''' balances.
    ''' </summary>
    Public Function GetDCBGoldLoanReport(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mFromAcno As Double, ByVal mToAcNo As Double, ByVal mHoAcNo As Double, ByVal mSummary As Boolean, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument
        'Function created on 9/03/2006
        'Gold Loan Detail Balance with Gold Stock
        Dim objRpt As New clsCallReport
        Dim strSql As String
        Dim mTable As New DataTable
        Dim mTable1 As New DataTable, mBranchName As String
        Dim obj As New dBalances
        Dim mTransTable As String
        If mFromDate = mWorkingDate And mToDate = mWorkingDate Then
            mTransTable = "Dailytransactions"
        Else
            mTransTable = "Monthlytransactions"
        End If
        Try
            If DBType = DataBaseTypeEnum.SQLServer Then
                ' One row per account, with its clear balance and its gold net and gross weights.
                ' goldsecurityview is outer-joined, so an account with no gold entry still appears
                ' with weights of 0. Rows are ordered by account type code and then account
                ' number.
                strSql = "select distinct c.acno as acno,Openingbalance=case when (am.clearbalance)<0 then (am.clearbalance) else am.clearbalance end,d.alphacode,  " & GetIsNullForSQL() & "(g.Netweight,0) as Netweight," & GetIsNullForSQL() & "(g.GrossWeight,0) as GrossWeight, " & _
                         " c.name,d.alphacode,d.code,c.acno as AccountNo,d.accountname,d.code " & _
                         " from accounts c,accounttype d,goldsecurityview g , AccountMaster am " & _
                         " Where am.acno = c.acno and c.acno *= g.acno And c.AcType = d.code  and " & GetIsNullForSQL() & "(c.status,0)<>9  and c.Openingdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' " & _
                         " and c.acno between " & mFromAcno & " and " & mToAcNo & "  and c.actype in (select distinct cast(substring(cast(ACNO as varchar(13)),5,3) as integer) as actype from goldsecurity) " & _
                         " order by d.code,c.acno"
            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                strSql = " select distinct c.acno as acno,case when (am.clearbalance)<0 then (am.clearbalance) else am.clearbalance end as Openingbalance, "
                strSql = strSql & "d.alphacode,  " & GetIsNullForSQL() & "(g.Netweight,0) as Netweight," & GetIsNullForSQL() & "(g.GrossWeight,0) as GrossWeight,  "
                strSql = strSql & " c.name,d.alphacode,d.code,c.acno as AccountNo,d.accountname,d.code  "
                strSql = strSql & " from accounts c,accounttype d,goldsecurityview g , AccountMaster am  "
                strSql = strSql & " Where am.acno = c.acno and c.acno = g.acno(+) And c.AcType = d.code  "
                strSql = strSql & " and " & GetIsNullForSQL() & "(c.status,0)<>9  "
                strSql = strSql & " and c.Openingdate between '" & GetDateStringForSQL(mFromDate, False) & "' "
                strSql = strSql & " and '" & GetDateStringForSQL(mToDate, False) & "'  "
                strSql = strSql & " and c.acno between " & mFromAcno & " and " & mToAcNo & "  "
                ' An account qualifies only if its type equals the number read from characters 5
                ' to 7 of some goldsecurity account number. For example, a 13-digit number whose
                ' 5th to 7th digits are 012 matches type 12.
                strSql = strSql & " and c.actype in (select distinct cast(substr(cast(ACNO as varchar(13)),5,3) as integer) as actype  "
                strSql = strSql & " from goldsecurity)  "
                strSql = strSql & " order by d.code,c.acno "
            End If
            mTable = OpenDataTable(strSql, "", True)
            ' An empty selection returns Nothing with blnData False. No balance is looked up and
            ' no layout is loaded.
            If mTable.Rows.Count <= 0 Then
                blnData = False : Return Nothing
            End If
            Dim GlBal As Double = 0.0
            ' Detail mode takes the comparison balance from dBalances: the closing balance of
            ' mHoAcNo on mToDate for mBranchId. The heading text uses that account's Name. If no
            ' such account exists, mBranchName stays Nothing and prints as empty text.
            If mSummary = False Then
                GlBal = obj.GetClosingBalForTheGivenDate(mHoAcNo, mToDate, mBranchId)
                mTable1 = OpenDataTable("Select Name From Accounts where Acno = " & mHoAcNo, "", True)
                If mTable1.Rows.Count > 0 Then
                    mBranchName = mTable1.Rows(0)(0)
                End If
            Else
                ' Summary mode sums clear balances over the same accounts as the main query. The
                ' inner DISTINCT on account number and balance keeps an account with several gold
                ' rows from being counted more than once.
                If DBType = DataBaseTypeEnum.SQLServer Then
                    strSql = "select sum(t.clearbalance) from(select distinct c.acno,am.clearbalance " & _
                             " from accounts c,accounttype d,goldsecurityview g , accountmaster am " & _
                             " Where am.acno = c.acno and c.acno *= g.acno And c.AcType = d.code  and " & GetIsNullForSQL() & "(c.status,0)<>9  and c.Openingdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' " & _
                             " and c.acno between " & mFromAcno & " and " & mToAcNo & "  and c.actype in (select distinct cast(substring(cast(ACNO as varchar(13)),5,3) as integer) as actype from goldsecurity)) t"
                ElseIf DBType = DataBaseTypeEnum.Oracle Then
                    strSql = " select sum(t.clearbalance) from(select distinct c.acno,am.clearbalance  "
                    strSql = strSql & " from accounts c,accounttype d,goldsecurityview g , accountmaster am  "
                    strSql = strSql & " Where am.acno = c.acno and c.acno = g.acno(+) And c.AcType = d.code  "
                    strSql = strSql & " and " & GetIsNullForSQL() & "(c.status,0)<>9  "
                    strSql = strSql & " and c.Openingdate between '" & GetDateStringForSQL(mFromDate, False) & "' "
                    strSql = strSql & " and '" & GetDateStringForSQL(mToDate, False) & "'  "
                    strSql = strSql & " and c.acno between " & mFromAcno & " and " & mToAcNo & "  "
                    strSql = strSql & " and c.actype in (select distinct  cast(substr(cast(ACNO as varchar(13)),5,3) as integer) as actype  "
                    strSql = strSql & " from goldsecurity)) t "
                End If
                mTable1 = OpenDataTable(strSql, "", True)
                ' A NULL sum becomes empty text, and Val turns that into 0, so GlBal never stays
                ' unset.
                If mTable1.Rows.Count > 0 Then GlBal = Val(mTable1.Rows(0)(0).ToString)
            End If
            ' Detail loads layout 11012 and summary loads 11013. Each branch sets blnData and the
            ' return value only after every text object has been written.
            If mSummary = False Then
                Try
                    If objRpt.GetReport(11012, RptFileTypeEnum.Report, True) Then
                        objRpt.m_Report.Database.Tables(0).SetDataSource(mTable)
                        CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Gold Loan Detail Balance and Gold Stock Information From  : " & mFromDate.ToString("dd/MM/yyyy") & " and " & mToDate.ToString("dd/MM/yyyy") & " M.S. 15"
                        CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                        CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                        CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = " "
                        ' The comparison line joins the account name and the balance with " / ",
                        ' with the balance formatted to two decimals, for example "Name /
                        ' 12,345.60".
                        CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtGlBalance"), TextObject).Text = "Gold Loan " & mToDate.ToString("dd/MM/yyyy") & "  Balance Is : " & mBranchName & " / " & FormatNumber(GlBal, 2)
                        CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtGlBal1"), TextObject).Text = "Gold Loan Balance From " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy") & "   "
                        GetDCBGoldLoanReport = objRpt.m_Report
                        blnData = True
                    End If
                Catch ex As Exception
                End Try
            Else
                Try
                    If objRpt.GetReport(11013, RptFileTypeEnum.Report, True) Then
                        objRpt.m_Report.Database.Tables(0).SetDataSource(mTable)
                        CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Gold Loan Balance and Gold Stock Information From  : " & mFromDate.ToString("dd/MM/yyyy") & " and " & mToDate.ToString("dd/MM/yyyy") & " M.S. 15"
                        CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                        CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & "/" & mTerminalId
                        ' The summary layout takes the bare formatted sum in txtGlBalance and the
                        ' end date separately in txtDate.
                        CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtGlBalance"), TextObject).Text = FormatNumber(GlBal, 2)
                        CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtDate"), TextObject).Text = mToDate.ToString("dd/MM/yyyy")
                        GetDCBGoldLoanReport = objRpt.m_Report
                        blnData = True
                    End If
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
            ' Errors from the queries or the balance lookup reach this handler, are wrapped with
            ' this method's name and are thrown to the caller.
            Throw LANVOVEXError(ex, "GetDCBGoldLoanReport", g_modName, True)
         Finally
			  ' Runs on every exit path, including the early return for no rows.
			  mTable1 = Nothing : mTable = Nothing : objRpt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists loan limits whose renewal date falls between the two dates, for account numbers from
    ''' mFromAcno to mToAcNo, on layout 11014. mPrematured widens the selection to closed accounts
    ''' and marks them. IsForGoldLoan only chooses the title; strTitle supplies the title for other
    ''' loans.
    ''' </summary>
    Public Function GetDCBGoldLoanDueDateRegister(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mFromAcno As Double, ByVal mToAcNo As Double, ByVal mSecurityCode As Integer, ByVal mPrematured As Boolean, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal IsForGoldLoan As Boolean, ByVal strTitle As String) As ReportDocument
        'Function created on 9/03/2006
        'Option or summary will not be given
        'Gold Loan DueDate Register	
        Dim objRpt As New clsCallReport
        Dim strSql As String
        Dim mTable As New DataTable

        ' Both IsForGoldLoan branches select the same rows; the flag is read again below only to
        ' pick the title text.
        If IsForGoldLoan Then
            ' Without mPrematured, both the account and the limit must have a status other than 9
            ' (NULL counted as 0). Drawing power and limit amount are negated, so the report shows
            ' them with the opposite sign to the stored values.
            If mPrematured = False Then
                strSql = "select a.acno as Acno,b.alphacode,a.Name, " & _
                         " -c.Drawingpower as Drawingpower,-c.Amount as Limit,c.SanctionDate,c.RenewalDate,c.limitnumber, " & _
                         " c.NoofMember , c.NoofUnit,b.accountname,b.code " & _
                         " from accounts a,accounttype b,limitaccount c " & _
                         " Where a.AcType = b.code And a.acno = c.acno  and " & GetIsNullForSQL() & "(a.status,0)<>9 and " & GetIsNullForSQL() & "(c.status,0)<>9 and a.acno between " & mFromAcno & " and " & mToAcNo & "" & _
                         " and c.renewaldate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' order by a.acno,c.limitNumber"
            Else
                ' With mPrematured, the account status filter is dropped and only the limit status
                ' is checked. Remark is '*' for accounts whose closing date falls within the
                ' report dates and NULL otherwise.
                If DBType = DataBaseTypeEnum.SQLServer Then
                    strSql = "select a.acno as Acno,b.alphacode,a.Name, " & _
                             " -c.Drawingpower as Drawingpower,-c.Amount as Limit,c.SanctionDate,c.RenewalDate,c.limitnumber, " & _
                             " c.NoofMember , c.NoofUnit,b.accountname,b.code, " & _
                             " Remark=case when a.closingdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' then '*' end " & _
                             " from accounts a,accounttype b,limitAccount c " & _
                             " Where a.AcType = b.code And a.acno = c.acno  and " & GetIsNullForSQL() & "(c.status,0)<>9 and a.acno between " & mFromAcno & " and " & mToAcNo & "" & _
                             " and c.renewaldate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' order by a.acno,c.limitNumber"
                ElseIf DBType = DataBaseTypeEnum.Oracle Then
                    strSql = " select a.acno as Acno,b.alphacode,a.Name,  "
                    strSql = strSql & " -c.Drawingpower as Drawingpower,-c.Amount as Limit,c.SanctionDate,c.RenewalDate,c.limitnumber,  "
                    strSql = strSql & " c.NoofMember , c.NoofUnit,b.accountname,b.code,  "
                    strSql = strSql & " case  when   "
                    strSql = strSql & " a.closingdate between  "
                    strSql = strSql & " '" & GetDateStringForSQL(mFromDate, False) & "' "
                    strSql = strSql & " and '" & GetDateStringForSQL(mToDate, False) & "'  "
                    strSql = strSql & " then '*' end as Remark "
                    strSql = strSql & " from accounts a,accounttype b,limitAccount c  "
                    strSql = strSql & " Where a.AcType = b.code And a.acno = c.acno  "
                    strSql = strSql & " and nvl(c.status,0)<>9  "
                    strSql = strSql & " and a.acno between  " & mFromAcno & " and " & mToAcNo & " "
                    strSql = strSql & " and c.renewaldate between '" & GetDateStringForSQL(mFromDate, False) & "' "
                    strSql = strSql & " and '" & GetDateStringForSQL(mToDate, False) & "' "
                    strSql = strSql & " order by a.acno,c.limitNumber "
                End If
            End If
        Else
            If mPrematured = False Then
                strSql = "select a.acno as Acno,b.alphacode,a.Name, " & _
                         " -c.Drawingpower as Drawingpower,-c.Amount as Limit,c.SanctionDate,c.RenewalDate,c.limitnumber, " & _
                         " c.NoofMember , c.NoofUnit,b.accountname,b.code " & _
                         " from accounts a,accounttype b,limitaccount c " & _
                         " Where a.AcType = b.code And a.acno = c.acno  and " & GetIsNullForSQL() & "(a.status,0)<>9 and " & GetIsNullForSQL() & "(c.status,0)<>9 and a.acno between " & mFromAcno & " and " & mToAcNo & "" & _
                         " and c.renewaldate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' order by a.acno,c.limitNumber"
            Else
                strSql = "select a.acno as Acno,b.alphacode,a.Name, " & _
                         " -c.Drawingpower as Drawingpower,-c.Amount as Limit,c.SanctionDate,c.RenewalDate,c.limitnumber, " & _
                         " c.NoofMember , c.NoofUnit,b.accountname,b.code, " & _
                         " case when a.closingdate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' then '*' end as Remark from accounts a,accounttype b,limitaccount c " & _
                         " Where a.AcType = b.code And a.acno = c.acno  and " & GetIsNullForSQL() & "(c.status,0)<>9 and a.acno between " & mFromAcno & " and " & mToAcNo & "" & _
                         " and c.renewaldate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' order by a.acno,c.limitNumber"
            End If
        End If

        ' When no rows come back, the function ends without loading a layout and returns Nothing.
        mTable = OpenDataTable(strSql, "", True)
        If mTable.Rows.Count > 0 Then
            ' One layout serves every combination of the two flags; the Remark column is present
            ' only in prematured selections.
            If objRpt.GetReport(11014, RptFileTypeEnum.Report, True) Then
                objRpt.m_Report.Database.Tables(0).SetDataSource(mTable)
                If IsForGoldLoan Then
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Gold Loan Due Date Register from :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                Else
                    ' Non-gold titles start with strTitle. "Housing" gives "Housing Loan Due Date
                    ' Register from :- " followed by both dates in dd/MM/yyyy.
                    CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = strTitle & " Loan Due Date Register from :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                End If
                CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = mUserId & " / " & mTerminalId
                ' The Double bounds are concatenated as text, so whole account numbers print
                ' without decimals, for example "AccountNo Between 1001 And 1999".
                CType(objRpt.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = "AccountNo Between " & mFromAcno & " And " & mToAcNo
            Else : Return Nothing
            End If
            ' objRpt.m_Report is returned and blnData set True whenever rows exist and the
            ' layout loaded.
            GetDCBGoldLoanDueDateRegister = objRpt.m_Report
            blnData = True
        End If
    End Function
End Class
