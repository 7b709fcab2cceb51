' Builds Crystal Reports documents for branch cash balances against cash limits, borrower limit
' account details, customer outstanding balances on chosen dates, and loan demand and recovery
' totals by loan term. Each public method follows the same path. It loads a numbered report
' template through clsCallReport, builds a SQL string, fills a DataTable with OpenDataTable, and
' logs the SQL. It then writes the header text objects, binds the table as the template's first
' data source, and returns the template. blnData tells the caller whether rows were found, and a
' Nothing return means no report. Account type selections pass through GetCodeList before they are
' placed in an IN clause.
Option Strict Off
Option Explicit On


Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data
Imports System.Data.OleDb
Imports System.Text
Imports System.Collections.Generic
Imports System.Globalization
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports VB = Microsoft.VisualBasic
Partial Public Class clsReport3
    Inherits clsCommon
#Region "Variable"
    ''' <summary>
    ''' Module name passed to LANVOVEXError in each catch block, so that wrapped exceptions identify
    ''' where they came from.
    ''' </summary>
    Public g_modName$
#End Region

    ''' <summary>
    ''' Returns Nothing with blnData False when the query yields no rows. If the template fails to
    ''' load, tb stays the empty table created below, so that case also returns Nothing.
    ''' </summary>
    Public Function GetExcessCashLimit(ByRef blnData As Boolean, ByVal pFrDate As Date, ByVal pTodate As Date, ByVal RepTitle As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mFromBr As Integer = 0, Optional ByVal mTobr As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSQL As String
        Dim tb As DataTable
        Dim rptObj As clsCallReport
        Dim strbranch As String
        tb = New DataTable
        rptObj = New clsCallReport
        strbranch = String.Empty

        Try
            ' Outside HOBRANCHCODE the rows are limited to the caller's own branch. At
            ' HOBRANCHCODE every branch is included except branch code 9999.
            If mbranchcode <> HOBRANCHCODE Then
                strbranch = " and bl.Branchcode = " & mbranchcode & " "
            Else
                strbranch = " and bl.Branchcode <> 9999 "

            End If

            If rptObj.GetReport(10202, CInt(RptFileTypeEnum.Excel), True) Then

                ' The date range decides which tables are read. A range that starts before the
                ' working date reads stored daily balances. A range that ends on the working date
                ' also adds current rows from branchglpl. A range that starts on the working date
                ' reads only branchglpl.
                If pFrDate <> mworkingdate Then
                    ' Historical rows come from balances for account type code 1, whose GL account
                    ' number links balances, accounts and accounttype. The correlated subquery
                    ' attaches the branch's MaxCashLimit for the same currency, with null limits
                    ' read as 0.
                    strSQL = " select a.currencycode,bl.Trndate, bl.Branchcode,bm.Name as branchName," & _
                    " at.GLaccountnumber,abs(bl.ClosingBalance) as ClosingBal,(SELECT " & GetIsNullForSQL() & _
                    "(brl.MaxCashLimit,0) as  MaxCashLimit  FROM branchcashlimit BrL Where bl.Branchcode =brl.BranchCode " & _
                    " AND a.currencycode = brl.currencycode ) MaxCashLimit " & _
                    " from Accounts a,accounttype at,balances bl  " & _
                    " left outer join branchmaster bm on bl.branchcode = bm.code " & _
                    " where at.Code = 1  and at.GLaccountnumber = bl.Acno and a.acno = at.glaccountnumber " & _
                    strbranch & "  and bl.TrnDate between  '" & GetDateStringForSQL(pFrDate, False) & "'  and '" & GetDateStringForSQL(pTodate, False) & "' "

                    ' branchglpl rows carry no transaction date, so each one is stamped with the
                    ' working date to line up with the dated balances rows in the UNION ALL.
                    If pTodate = mworkingdate Then
                        ' On Oracle the date literal is cast to Date so that the column type
                        ' matches trndate from balances in the first half of the union. The other
                        ' branch passes the literal string as it is.
                        If DBType = DataBaseTypeEnum.ORACLE Then
                            strSQL = strSQL & " Union All  select  a.currencycode,cast('" & GetDateStringForSQL(mworkingdate, False) & "' as Date) as trndate, bl.Branchcode,bm.Name as branchName," & _
                            " at.GLaccountnumber,abs(bl.ClosingBalance) as ClosingBal,(SELECT " & GetIsNullForSQL() & _
                            "(brl.MaxCashLimit,0) as  MaxCashLimit  FROM branchcashlimit BrL Where bl.Branchcode =brl.BranchCode " & _
                            " AND a.currencycode = brl.currencycode ) MaxCashLimit " & _
                            " from Accounts a,accounttype at,branchglpl bl " & _
                            " left outer join branchmaster bm on bl.branchcode = bm.code " & _
                            " where  at.Code = 1  and at.GLaccountnumber = bl.Acno and a.acno = at.glaccountnumber  " & _
                            strbranch & " "
                        Else
                            strSQL = strSQL & " Union All  select a.currencycode,'" & GetDateStringForSQL(mworkingdate, False) & "' as trndate, bl.Branchcode,bm.Name as branchName," & _
                            " at.GLaccountnumber,abs(bl.ClosingBalance) as ClosingBal, (SELECT " & GetIsNullForSQL() & _
                            "(brl.MaxCashLimit,0) as  MaxCashLimit  FROM branchcashlimit BrL Where bl.Branchcode =brl.BranchCode " & _
                            " AND a.currencycode = brl.currencycode ) MaxCashLimit " & _
                            " from Accounts a,accounttype at,branchglpl bl " & _
                            " left outer join branchmaster bm on bl.branchcode = bm.code " & _
                            " where  at.Code = 1  and at.GLaccountnumber = bl.Acno and a.acno = at.glaccountnumber  " & _
                            strbranch & " "
                        End If
                    End If
                Else
                    ' Only today's position is needed here, so the query reads branchglpl alone
                    ' and stamps the working date.
                    strSQL = " select a.currencycode,'" & GetDateStringForSQL(mworkingdate, False) & "' as trndate, bl.Branchcode,bm.Name as branchName," & _
                   " at.GLaccountnumber,abs(bl.ClosingBalance) as ClosingBal,(SELECT " & GetIsNullForSQL() & _
                   "(brl.MaxCashLimit,0) as  MaxCashLimit  FROM branchcashlimit BrL Where bl.Branchcode =brl.BranchCode " & _
                   " AND a.currencycode = brl.currencycode ) MaxCashLimit " & _
                   " from Accounts a,accounttype at,branchglpl bl " & _
                   " left outer join branchmaster bm on bl.branchcode = bm.code " & _
                   " where  at.Code = 1  and at.GLaccountnumber = bl.Acno and a.acno = at.glaccountnumber  " & _
                  strbranch & " "

                End If
                ' Wraps the row query to convert each closing balance with its currency's note
                ' rate, then divides by a reference currency's note rate. Example: ClosingBal
                ' 1000, c.notrate 1, c1.notrate 80 gives ConvertedAmt 1000 and ConvertedUSDAmt
                ' 12.5. Both branches give identical column names, so the same template binds
                ' either way.
                Select Case getBankNature()
                    Case BankNatureEnum.ES, BankNatureEnum.Nepal, BankNatureEnum.PRIRIBEX, BankNatureEnum.SELRETOR
                        strSQL = " Select c.Notrate,c.IsBasecurrency,(tab.ClosingBal*c.notrate) as ConvertedAmt, c1.notrate as USDNotRate,(tab.ClosingBal*c.notrate/c1.notrate) as ConvertedUSDAmt, tab.* from (" & strSQL & ") tab, Currency c, Currency c1 " & _
                                 " where tab.currencycode =c.code AND C1.CODE='USD' order by tab.branchcode,tab.TrnDate"
                    ' The reference currency is INR here, though the output columns keep the
                    ' USDNotRate and ConvertedUSDAmt names that the template expects.
                    Case Else
                        strSQL = " Select c.Notrate,c.IsBasecurrency,(tab.ClosingBal*c.notrate) as ConvertedAmt, c1.notrate as USDNotRate,(tab.ClosingBal*c.notrate/c1.notrate) as ConvertedUSDAmt, tab.* from (" & strSQL & ") tab, Currency c, Currency c1 " & _
                           " where tab.currencycode =c.code AND C1.CODE='INR' order by tab.branchcode,tab.TrnDate"
                End Select

                tb = OpenDataTable(strSQL, "", True)
            End If


            AddToLog("GetExcessCashLimit", strSQL)
            If tb.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' Area, section and object names must match the template exactly. A mismatch throws,
            ' and the outer catch wraps the exception.
            DirectCast(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = RepTitle
            DirectCast(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            DirectCast(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = userid & " / " & terminalid
            rptObj.m_Report.Database.Tables(0).SetDataSource(tb)
            blnData = True
            Return rptObj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetExcessCashLimit", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists limit accounts in an account number range, with each one's current rate and an expiry
    ''' flag. The data query runs before the template is loaded, so an empty result returns Nothing
    ''' without opening the template.
    ''' </summary>
    Public Function GetEVBEFENBorrLimitDetails(ByRef blnData As Boolean, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mWorkingDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mRptType As Integer, ByVal mRptSubType As Integer, Optional ByVal pFromDate As Object = Nothing, Optional ByVal pToDate As Object = Nothing, Optional ByVal mAdvanceBorro As Short = 0, Optional ByVal mFActype As Short = 0, Optional ByVal mTActype As Short = 0, Optional ByVal strSelection As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim tbAcDetails As DataTable = Nothing
        Dim strSQL As StringBuilder = New StringBuilder
        Dim rptObj As clsCallReport
        Dim strAdvanceBorro As String
        rptObj = New clsCallReport
        strAdvanceBorro = ""
        Try
            ' Validated before any SQL is built, so a malformed selection throws through the outer
            ' catch as a wrapped ArgumentException.
            strSelection = GetCodeList(strSelection)

            ' mAdvanceBorro 1 keeps account types that have a nonzero borroweractype. A value of 2
            ' keeps those flagged isborrowertype = 1. Any other value adds no filter.
            If mAdvanceBorro = 1 Then
                strAdvanceBorro = " and " & GetIsNullForSQL() & "(at.borroweractype,0) <> 0 "
            ElseIf mAdvanceBorro = 2 Then
                strAdvanceBorro = " and " & GetIsNullForSQL() & "(at.isborrowertype,0) = 1"
            End If

            strSQL.Append(" select " & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal,at.code ,a.acno,a.Name,")

            ' Picks the rate1 of ratetype 2 whose period covers the working date. When several
            ' periods overlap, the row with the highest auto wins.
            strSQL.Append(" (select top 1 rate1 from intratemaster im where ratetype=2 and l.acno = im.acno and startingdate <='" & GetDateStringForSQL(mWorkingDate, False) & "' and endingdate >= '" & GetDateStringForSQL(mWorkingDate, False) & "' order by auto desc) Rate ")
            strSQL.Append(" ,Amount,SanctionDate,RenewalDate,ResolutionNo,ResolutionDate,ApexBankToCFALetterNo, ")
            ' Expire is 1 when the renewal date has already passed the working date. For example,
            ' a renewal on the 10th with a working date of the 12th gives 1.
            strSQL.Append(" ApexBankToCFALetterDate,CFAToNabardLetterNo,CFAToNabardLetterDate,DocRenewalDate,at.alphacode,at.accountName,case when renewaldate < '" & GetDateStringForSQL(mWorkingDate, False) & "' then 1 else 0 end as Expire ")
            strSQL.Append(" ,DocEffectivedate from limitaccount l ,accounts a,accounttype at")
            ' Accounts with status 9 are excluded. A null status counts as 0, so those accounts
            ' stay in.
            strSQL.Append(" where l.Acno between " & mFromAcno & " and " & mToAcno & " and a.acno = l.acno and " & GetIsNullForSQL() & "(a.status,0)<>9 and a.actype = at.code " & strAdvanceBorro & IIf(strSelection <> "", " and at.code in (" & strSelection & ") ", " "))

            ' mRptType 1 splits by renewal state. Subtype 1 keeps limits not yet due for renewal
            ' whose limit status is not 9. Subtype 2 keeps limits already past renewal.
            If mRptType = 1 Then
                If mRptSubType = 1 Then
                    strSQL.Append(" and RenewalDate >= '" & GetDateStringForSQL(mWorkingDate, False) & "' and l.status  <> 9 ")
                ElseIf mRptSubType = 2 Then
                    strSQL.Append(" and RenewalDate < '" & GetDateStringForSQL(mWorkingDate, False) & "' ")
                End If

            ElseIf mRptType = 2 Then
                ' mRptType 2 filters by a date window only when both optional dates are valid
                ' dates. Otherwise no date condition is added and the whole account range is
                ' returned.
                If IsDate(pFromDate) AndAlso IsDate(pToDate) Then
                    If mRptSubType = 1 Then
                        strSQL.Append(" and SanctionDate between ")
                    ElseIf mRptSubType = 2 Then
                        strSQL.Append(" and RenewalDate between ")
                    End If

                    strSQL.Append("'" & GetDateStringForSQL(CDate(pFromDate), False) & "' and  ")
                    strSQL.Append(" '" & GetDateStringForSQL(CDate(pToDate), False) & "'")
                End If

            End If
            ' Every variant is limited to rows whose Authorised column is 0.
            strSQL.Append("  and l.Authorised  = 0 ")
            strSQL.Append(" Order by l.receiptref,Amount")
            tbAcDetails = OpenDataTable(strSQL.ToString, tbAcDetails, "", True)


            If tbAcDetails.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            ' The template is loaded only after the data is known to be non-empty.
            If Not rptObj.GetReport(10227, CInt(RptFileTypeEnum.PDF), True) Then
                Return Nothing
            Else
                ' Errors while setting header text are swallowed here so that the data is still
                ' bound and the report returned.
                Try
                    DirectCast(rptObj.m_Report.ReportDefinition.ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' Only mAdvanceBorro 1 gets the advance title. Values 0 and 2 both use the
                    ' borrower title.
                    If mAdvanceBorro = 1 Then
                        DirectCast(rptObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Advance A/c Sanction Date Wise Limit Details Report"
                    Else
                        DirectCast(rptObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Borrower A/c Sanction Date Wise Limit Details Report"
                    End If
                    DirectCast(rptObj.m_Report.ReportDefinition.ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserId & "/" & mTerminalId

                    DirectCast(rptObj.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy")

                Catch ex As Exception
                End Try
            End If
            rptObj.m_Report.Database.Tables(0).SetDataSource(tbAcDetails)
            blnData = True
            GetEVBEFENBorrLimitDetails = rptObj.m_Report
            tbAcDetails = Nothing
            rptObj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEVBEFENBorrLimitDetails", g_modName, True)
        Finally
            strSQL = Nothing
        End Try


    End Function


    ''' <summary>
    ''' Reports each customer's summed account balance, grouped by account type, for each date in
    ''' mSlab. Each date becomes one UNION ALL branch.
    ''' </summary>
    Public Function GETDATEWISEOUTSTANDINGBALANCE(ByRef blnData As Boolean, ByVal mAdvanceBorro As Short, ByVal mFCust As Double, ByVal mTCust As Double, ByVal mFAcType As Short, ByVal mTAcType As Short, ByVal mSlab As Object, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mRepTitle As String = "", Optional ByVal strSelection As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSQL As String
        Dim tb As DataTable
        Dim rptObj As clsCallReport
        Dim strAdvanceBorro As String
        tb = New DataTable
        rptObj = New clsCallReport
        strAdvanceBorro = ""
        Dim strSQLNew As String
        Dim tbNew As New DataTable
        Try
            strSelection = GetCodeList(strSelection)

            If rptObj.GetReport(10254, CInt(RptFileTypeEnum.Excel), True) Then
                If mAdvanceBorro = 1 Then
                    strAdvanceBorro = " and " & GetIsNullForSQL() & "(at.borroweractype,0) <> 0 "
                ElseIf mAdvanceBorro = 2 Then
                    strAdvanceBorro = " and " & GetIsNullForSQL() & "(at.isborrowertype,0) = 1"
                End If

                ' This customer lookup is the table tested for emptiness below, while the slab
                ' query result in tbNew is what the report binds.
                strSQLNew = " Select c.code,c.Name from customer c where c.code between " & mFCust & " and " & mTCust & " "
                tb = OpenDataTable(strSQLNew, "", True)

                strSQL = ""
                ' The loop runs indices 0 through UBound - 1 and skips entries equal to Nothing.
                ' With dates at 0, 1 and 2, UBound is 2, so indices 0 and 1 give two SELECTs
                ' joined by one UNION ALL.
                For i As Short = 0 To UBound(mSlab) - 1
                    If mSlab(i) <> Nothing Then
                        ' A balance on a slab date is taken as the opening balance of the first
                        ' balances row after that date. When no later row exists, the account's
                        ' own OpeningBalance is used. Oracle finds the row through min(trndate)
                        ' and RowNum. Other databases use TOP 1 with ORDER BY trndate.
                        If DBType = DataBaseTypeEnum.ORACLE Then
                            strSQL = " " & strSQL & " " & IIf(strSQL <> "", " Union ALL ", " ") & " Select p.customernumber as code,p.name ,p.actype,p.alphacode,p.accountName,sum(p.balance) as balance,p.SelDate,p.NoofAutomaticRenewal from " & _
                           " (select a.customernumber, a.acno,a.Name ,a.actype, cast('" & GetDateStringForSQL(CDate(mSlab(i)), False) & "' as datetime)  as SelDate,at.AlphaCode,at.AccountName, " & _
                           " " & GetIsNullForSQL() & "((select openingbalance from balances where acno = a.acno and trndate = (select min(b2.trndate) from balances b2 where b2.acno = a.acno and b2.trndate > '" & GetDateStringForSQL(CDate(mSlab(i)), False) & "') And RowNum = 1),a.OpeningBalance) as Balance," & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal " & _
                           " from accounts a ,accounttype at " & _
                           " where a.actype = at.code " & _
                           strAdvanceBorro & _
                           " And a.customernumber between " & mFCust & " and " & mTCust & " " & IIf(strSelection <> "", " and actype in (" & strSelection & ") ", "") & ") p " & _
                           " group by p.actype,p.alphacode,p.accountName,p.NoofAutomaticRenewal,p.SelDate,p.customernumber,p.name "

                        Else
                            strSQL = " " & strSQL & " " & IIf(strSQL <> "", " Union ALL ", " ") & " Select p.customernumber as code,p.name ,p.actype,p.alphacode,p.accountName,sum(p.balance) as balance,p.SelDate,p.NoofAutomaticRenewal from " & _
                           " (select a.customernumber, a.acno,a.Name ,a.actype, cast('" & GetDateStringForSQL(CDate(mSlab(i)), False) & "' as datetime)  as SelDate,at.AlphaCode,at.AccountName, " & _
                           " " & GetIsNullForSQL() & "((select top 1 openingbalance from balances where acno = a.acno and trndate > '" & GetDateStringForSQL(CDate(mSlab(i)), False) & "' order by trndate),a.OpeningBalance) as Balance," & GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal " & _
                           " from accounts a ,accounttype at " & _
                           " where a.actype = at.code " & _
                           strAdvanceBorro & _
                           " And a.customernumber between " & mFCust & " and " & mTCust & " " & IIf(strSelection <> "", " and actype in (" & strSelection & ") ", "") & ") p " & _
                           " group by p.actype,p.alphacode,p.accountName,p.NoofAutomaticRenewal,p.SelDate,p.customernumber,p.name "
                        End If

                    End If
                Next i
                ' The ORDER BY follows the last union branch, so it sorts the combined result. If
                ' every slab entry is Nothing, strSQL holds only this clause.
                strSQL = strSQL & " Order By p.NoofAutomaticRenewal"

                tbNew = OpenDataTable(strSQL, "", True)

            End If
            AddToLog("GETDATEWISEOUTSTANDINGBALANCE", strSQL)
            ' The check is against the customer lookup in tb, so blnData is True whenever a
            ' customer code falls in the range.
            If tb.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            DirectCast(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtTitle"), TextObject).Text = mRepTitle
            DirectCast(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            DirectCast(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserID"), TextObject).Text = userid & " / " & terminalid
            rptObj.m_Report.Database.Tables(0).SetDataSource(tbNew)
            blnData = True
            Return rptObj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GETDATEWISEOUTSTANDINGBALANCE", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Totals scheduled and received principal for instalments due in a date window, grouped by
    ''' loan term and account type. Only account types that have a nonzero borrowerActype are
    ''' included.
    ''' </summary>
    Public Function getDemandSheetTermWiseP(ByRef blnData As Boolean, ByVal pFAcType As Int32, ByVal pTAcType As Int32, ByVal mFromTerm As Integer, ByVal mToTerm As Integer, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal mRepTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSQL As String
        Dim tb As DataTable
        Dim rptObj As clsCallReport
        tb = New DataTable
        rptObj = New clsCallReport

        Try
            If rptObj.GetReport(10258, CInt(RptFileTypeEnum.Excel), True) Then
                ' Both sums are divided by 100000, so a scheduled total of 2,500,000 shows as 25.
                ' The interest and extension columns are fixed at 0 so that every field the
                ' template expects is present.
                strSQL = " select lt.code as TermCOde,lt.descr,at.accountName, at.code,at.alphacode," & _
                         GetIsNullForSQL() & "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal,sum(l.amount)/100000 as DemPrincipal,sum(l.creditamount)/100000 as RecPrincipal " & _
                         " ,0 as DemInterest, 0 as RecInterest, 0 as Extention " & _
                         " from LoanRepaymentsSchedule l,accounts a,accounttype at,loanterm lt " & _
                         " where l.acno =a.acno and  l.instalmentDate between '" & GetDateStringForSQL(mFromDate, False) & "' And '" & GetDateStringForSQL(mToDate, False) & "' " & _
                         " and at.loanterm = lt.code and at.borrowerActype <> 0 and at.loanterm between " & mFromTerm & " and  " & mToTerm & " " & _
                         "  and a.actype = at.code and at.code between " & pFAcType & " and " & pTAcType & _
                         " group by lt.code,lt.descr,at.accountName,at.code,at.alphacode,at.NoofAutomaticRenewal order by at.NoofAutomaticRenewal,at.code "

                ' If the template fails to load, tb stays the empty table created above and the
                ' method returns Nothing with blnData False.
                tb = OpenDataTable(strSQL, "", True)
            End If
            AddToLog("getDemandSheetTermWiseP", strSQL)
            If tb.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If


            DirectCast(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtTitle"), TextObject).Text = mRepTitle
            DirectCast(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            DirectCast(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserID"), TextObject).Text = userid & " / " & terminalid
            rptObj.m_Report.Database.Tables(0).SetDataSource(tb)

            blnData = True
            Return rptObj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getDemandSheetTermWiseP", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Turns a comma-separated list into canonical integer text so that only digits and commas
    ''' reach the IN clauses that callers build by concatenation. Null or empty input returns an
    ''' empty string, which callers treat as "no filter".
    ''' </summary>
    Private Function GetCodeList(ByVal pList As String) As String
        If String.IsNullOrEmpty(pList) Then Return String.Empty
        Dim codes As New List(Of String)
        For Each part As String In pList.Split(","c)
            Dim code As Long
            ' Each part is trimmed and must parse as an integer under the invariant culture. An
            ' empty part, as in "1,,2", fails the parse and throws.
            If Not Long.TryParse(part.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, code) Then
                Throw New ArgumentException("Invalid account type list.", "strSelection")
            End If
            ' Reformatting normalises the values, so " 12, 007 ,3" becomes "12,7,3".
            codes.Add(code.ToString(CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", codes.ToArray())
    End Function

End Class
