' Builds Crystal Reports documents for four banking listings: customer base-type account balances,
' GL/PL final head mappings, GL accounts that lack a mapping, and accounts with clearing limits
' grouped by renewal date. Each method composes a SQL string, loads the rows with OpenDataTable
' and loads a report template by number through clsCallReport.GetReport. When no rows come back or
' the template fails to load, the method sets blnData to False and returns Nothing. Otherwise it
' binds the table to the report's first database table, fills header text objects from
' gStrRepHeader and the caller's user and terminal, sets blnData to True and returns
' clsCallReport.m_Report. Exceptions are rethrown through LANVOVEXError together with g_modName.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Math
Imports System.Text
Imports System.Transactions

Partial Public Class clsReport5
    Inherits clsCommon


    ''' <summary>
    ''' Returns one row per customer account, with its balance as of mDate. mOrder selects the
    ''' filter set: 2 filters by base types, account range and currency, and any other value filters
    ''' by customer range. The Balance column feeds the optional zero filter and the choice of
    ''' report layout.
    ''' </summary>
    Public Function GetCustBaseBalanceReport(ByRef blnData As Boolean, ByVal mFromBaseType As Integer, ByVal mToBaseType As Integer, _
                    ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mDate As Date, ByVal mOrder As Integer, ByVal mBranchCode As Integer, _
                    ByVal varWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer, Optional ByVal iWithZero As Boolean = False, _
                    Optional ByVal iFromBaseType As Integer = 0, Optional ByVal iToBaseType As Integer = 0, Optional ByVal gender As Integer = 0, _
                    Optional ByVal strCurrency As String = "", Optional ByVal mFromCustno As Long = 0, Optional ByVal mToCustno As Long = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        '===============================================================================================
        'Purpose      : To get Customer Base Type Wise Balance in Report Format  
        'Description  : This function fetches all  Deposits of all  Customer Of Base Type As Passed. It gets 
        '               All Base Types When entered base type is 0 Then it gets Records relating To 
        '               the Base Types Entered in the form hence and postive Balance Cases.

        Dim dtReptData As DataTable
        Dim myDataView As DataView
        Dim mReportNo As Integer
        Dim clsReport As clsCallReport
        Dim mSQlStr As New System.Text.StringBuilder
        Dim bnkNature As Byte

        ' getBankNature is read once, and its value controls both the CTE prefix and the report
        ' number chosen later.
        Try
            bnkNature = CByte(getBankNature())
            ' An empty currency becomes "ALL", and "ALL" means no currency condition is appended
            ' anywhere in the query.
            If strCurrency = "" Then strCurrency = "ALL"
            ' The npaBal and acBal CTEs are emitted only when the bank nature is 15 and mDate
            ' differs from the working date. The balance expression near the end of the select
            ' list tests the same condition, so the two tests must stay identical, or the select
            ' will reference CTEs that were never defined.
            If bnkNature = 15 AndAlso Not varWorkingDate = mDate Then
                ' Order 2 narrows both CTEs to the account base type, account range and currency.
                Dim strCteFilter As String = ""
                If mOrder = 2 Then
                    strCteFilter = " and a.BaseType between " & iFromBaseType & " And " & iToBaseType & " and A.Acno Between " & mFromAcno & " and " & mToAcno
                    If strCurrency <> "ALL" Then strCteFilter = strCteFilter & " and A.CurrencyCode='" & Replace(strCurrency, "'", "''") & "'"
                End If
                ' For each account that has OverDueHistory rows, npacode comes from the row dated
                ' mDate. If there is none, it comes from the latest row dated before mDate. For
                ' example, with no row on mDate and a row on the previous day with npacode 3, the
                ' value is 3.
                mSQlStr.Append(" with npaBal as (select distinct a.acno, " & GetIsNullForSQL() & "((select " & GetIsNullForSQL() & "(npacode,0) from OverDueHistory where trndate = '" & GetDateStringForSQL(mDate, False) & "' " & _
                               "and acno = a.acno), ")
                mSQlStr.Append(" (select " & GetIsNullForSQL() & "(npacode,0) from OverDueHistory where acno = a.acno ")
                mSQlStr.Append(" and trndate = (select max(trndate) from OverDueHistory where trndate < '" & GetDateStringForSQL(mDate, False) & "' and acno = a.acno))) npacode ")
                mSQlStr.Append(" from accounts a,OverDueHistory O where 1 = 1")
                mSQlStr.Append(strCteFilter)
                ' For each account, acBal takes that day's closing balance on mDate at the
                ' account's branch. If there is none, it takes the opening balance of the first
                ' Balances row after mDate. Failing both, it takes the account's opening balance.
                mSQlStr.Append(" and a.Acno = o.acno), acBal as (select acno, ")
                mSQlStr.Append(GetIsNullForSQL() & "((Select " & GetIsNullForSQL() & "(Closingbalance,0) From Balances where Acno = A.Acno and TrnDate = '")
                mSQlStr.Append(GetDateStringForSQL(mDate, False) & "' and BranchCode = A.BranchCode), " & GetIsNullForSQL())
                mSQlStr.Append("((Select " & GetIsNullForSQL() & "(Openingbalance,0) From Balances b1 where Acno = A.Acno and TrnDate = (Select Min(TrnDate) ")
                mSQlStr.Append(" From Balances b2 where b1.Acno = b2.Acno and b1.BranchCode = b2.BranchCode and Trndate > '")
                mSQlStr.Append(GetDateStringForSQL(mDate, False) & "') and BranchCode = A.BranchCode),a.openingbalance)) balance ")
                mSQlStr.Append(" from accounts a where 1 = 1")
                mSQlStr.Append(strCteFilter)
                mSQlStr.Append(" )")
            End If
            ' ReportOrder repeats mOrder on every row. Customer base types 1 to 6 and account base
            ' types 2 to 5 are mapped to labels, and codes outside those sets produce NULL in the
            ' label column.
            mSQlStr.Append(" Select " & mOrder & " as ReportOrder, c.code as CustNo, case when c.BaseType = 1 then 'Individual' " & _
                " when c.BaseType = 2 ")
            mSQlStr.Append(" then 'Non Resident Citizen' when c.BaseType = 3 then 'Business House' when c.BaseType = 4 then 'Trust' ")
            mSQlStr.Append(" when c.BaseType = 5 then 'High Net Worth Individual' when c.BaseType = 6 then 'Society' end as CustBaseType, ")
            mSQlStr.Append(" C1.Description CustomerType, at1.AccountName, case when at1.BaseType = 2 then 'Savings' when at1.BaseType = 3 ")
            mSQlStr.Append(" then 'Current' when at1.BaseType = 4 then 'Advances' when at1.BaseType = 5 then 'Loan' end  as BaseType, ")
            mSQlStr.Append(" A.Name, at1.alphacode, a.Acno, A.CurrencyCode, ")
            If bnkNature = 15 AndAlso Not varWorkingDate = mDate Then
                ' An account whose npaBal code is greater than 1 reports a zero balance. For
                ' example, npacode 3 gives 0, while npacode 1 gives the acBal balance.
                mSQlStr.Append(" case when (select isnull(npacode,0) from npaBal where acno = a.acno) > 1 then 0 ")
                mSQlStr.Append(" else (select isnull(balance,0) from acBal where acno = a.acno ) end ")
            Else
                ' This uses the same closing balance, next opening balance and account opening
                ' balance fallback chain as acBal, without the NPA override. It serves the working
                ' date and every bank nature other than 15.
                mSQlStr.Append(GetIsNullForSQL() & "((Select Closingbalance From Balances where Acno = A.Acno and TrnDate = '")
                mSQlStr.Append(GetDateStringForSQL(mDate, False) & "' and BranchCode = A.BranchCode), " & GetIsNullForSQL())
                mSQlStr.Append("((Select Openingbalance From Balances b1 where Acno = A.Acno and TrnDate = (Select Min(TrnDate) ")
                mSQlStr.Append(" From Balances b2 where b1.Acno = b2.Acno and b1.BranchCode = b2.BranchCode and Trndate > '")
                mSQlStr.Append(GetDateStringForSQL(mDate, False) & "') and BranchCode = A.BranchCode),a.openingbalance)) ")
            End If
            mSQlStr.Append(" as Balance From customer c inner join  CustomerTypeControl c1 on c1.customertype = c.customertype " & _
                          "inner join Accounts A on c.code = a.CustomerNumber inner join Accounttype at1 ")
            mSQlStr.Append(" on  at1.code = a.actype ")
            mSQlStr.Append(" inner join AccountMaster am on am.Acno = a.Acno ")

            ' This condition sits in the ON clause of the inner join with AccountMaster, so
            ' accounts that fail it drop out entirely. For past dates it requires the latest
            ' closing balance on or before mDate to be nonzero. For the working date it requires
            ' ClearBalance plus accumulatedint to be nonzero, for example 0 + 0 excludes the
            ' account.
            If Not varWorkingDate = mDate Then
                mSQlStr.Append(" and (" & GetIsNullForSQL() & "((SELECT ClosingBalance FROM balances where acno = am.Acno ")
                mSQlStr.Append(" and TrnDate = (select max(TrnDate) from balances where acno = am.Acno and TrnDate <= '" & GetDateStringForSQL(mDate, False) & "')),0)) <> 0   ")
            Else
                mSQlStr.Append(" and (" & GetIsNullForSQL() & "(am.ClearBalance,0)+" & GetIsNullForSQL() & "(am.accumulatedint,0)) <> 0 ")

            End If

            ' Status 9 accounts are kept only when their ClosingDate is on or after mDate, so an
            ' account closed after the report date still appears for that date.
            mSQlStr.Append(" where (A.Status <> 9 or (A.Status = 9 and A.ClosingDate >= '")
            mSQlStr.Append(GetDateStringForSQL(mDate, False) & "'))")

            ' With order 2 every range is inclusive through Between. With any other order, only
            ' customer codes between mFromCustno and mToCustno match, so leaving both at their
            ' default of 0 matches only customer code 0.
            If mOrder = 2 Then
                mSQlStr.Append(" and at1.BaseType Between " & iFromBaseType & " And " & iToBaseType & " And c.BaseType between ")
                mSQlStr.Append(mFromBaseType & " And " & mToBaseType & " And A.Acno Between " & mFromAcno & " and " & mToAcno)
                If strCurrency <> "ALL" Then mSQlStr.Append(" and A.CurrencyCode='" & Replace(strCurrency, "'", "''") & "'")
            Else
                mSQlStr.Append(" And c.Code Between " & mFromCustno & " and " & mToCustno)
            End If
            ' Customers who own a teller GL account listed in CashierAccounts with Status 0 and
            ' Authorised 0 are excluded from the report.
            mSQlStr.Append(" And C.Code Not In (Select " & GetIsNullForSQL() & "(A.CustomerNumber,0) From Accounts A, CashierAccounts CA Where A.AcNo = CA.TellerGLACNo And CA.Status = 0 And CA.Authorised = 0) ")
            ' A gender of 0, or any value other than 1 or 2, adds no condition on C.sex.
            Select Case gender
                Case 0 'Nothing to do
                Case 1 'Male
                    mSQlStr.Append(" And C.sex = 'M'")
                Case 2 'Female
                    mSQlStr.Append(" And C.sex = 'F'")
            End Select

            ' For order 1, when the bank nature is 15 or 14, customers are limited to those with
            ' more than one account under the same status, range, cashier and gender conditions.
            ' The subquery repeats these conditions and does not reference the outer query.
            If mOrder = 1 Then
                If bnkNature = 15 OrElse bnkNature = 14 Then
                    mSQlStr.Append("and c.Code in (")
                    mSQlStr.Append(" select CustomerNumber from (")
                    mSQlStr.Append(" SELECT a.CustomerNumber,count(a.AcNo) as NoofAccounts FROM accounts a")
                    mSQlStr.Append(" inner join customer c on c.code = a.CustomerNumber ")
                    mSQlStr.Append(" inner join  CustomerTypeControl c1 on c1.customertype = c.customertype ")
                    mSQlStr.Append(" inner join Accounttype at1  on  at1.code = a.actype ")
                    ' For past dates, account types listed as ProvisionAcType in NPAProvisionAcCtl
                    ' are left out of the join, so they do not count toward a customer's number of
                    ' accounts.
                    If Not varWorkingDate = mDate Then
                        mSQlStr.Append(" and at1.code not in (Select ProvisionAcType from NPAProvisionAcCtl) ")
                    End If
                    mSQlStr.Append(" where (A.Status <> 9 or (A.Status = 9 and A.ClosingDate >= '")
                    mSQlStr.Append(GetDateStringForSQL(mDate, False) & "'))")

                    If mOrder = 2 Then
                        mSQlStr.Append(" and at1.BaseType Between " & iFromBaseType & " And " & iToBaseType & " And c.BaseType between ")
                        mSQlStr.Append(mFromBaseType & " And " & mToBaseType & " And A.Acno Between " & mFromAcno & " and " & mToAcno)
                        If strCurrency <> "ALL" Then mSQlStr.Append(" and A.CurrencyCode='" & Replace(strCurrency, "'", "''") & "'")
                    Else
                        mSQlStr.Append(" And c.Code Between " & mFromCustno & " and " & mToCustno)
                    End If
                    mSQlStr.Append(" And C.Code Not In (Select " & GetIsNullForSQL() & "(A.CustomerNumber,0) From Accounts A, CashierAccounts CA Where A.AcNo = CA.TellerGLACNo And CA.Status = 0 And CA.Authorised = 0) ")
                    Select Case gender
                        Case 0 'Nothing to do
                        Case 1 'Male
                            mSQlStr.Append(" And C.sex = 'M'")
                        Case 2 'Female
                            mSQlStr.Append(" And C.sex = 'F'")
                    End Select

                    ' The grouping yields customer numbers with a count of accounts greater than
                    ' 1. For example, a customer with two qualifying accounts passes, and a
                    ' customer with one does not.
                    mSQlStr.Append(" group by CustomerNumber")
                    mSQlStr.Append(" having count(AcNo) > 1) tab)")
                End If
            End If
            ' Rows are sorted by customer and then account, so each customer's accounts appear
            ' together in the bound table.
            mSQlStr.Append(" Order by c.Code, A.Acno ")

            ' When iWithZero is False, the DefaultView filter drops rows whose computed Balance is
            ' 0, including NPA accounts zeroed above. ToTable then copies only the visible rows
            ' into a new table for binding.
            dtReptData = OpenDataTable(mSQlStr.ToString, "", True)
            myDataView = dtReptData.DefaultView
            If iWithZero = False Then myDataView.RowFilter = " Balance <> 0 "
            dtReptData = Nothing
            dtReptData = myDataView.ToTable()
            ' The emptiness check runs after the zero filter, so a query whose rows all have zero
            ' balances still reports no data.
            If dtReptData.Rows.Count <= 0 Then blnData = False : Return Nothing

            clsReport = New clsCallReport
            ' Banks of nature 15 or 14 use report 13400 for order 2 and 13394 for any other order.
            ' All other banks use 10340 whatever the order.
            If bnkNature = 15 OrElse bnkNature = 14 Then
                If mOrder = 2 Then
                    mReportNo = 13400
                Else
                    mReportNo = 13394
                End If
            Else
                mReportNo = 10340
            End If
            If clsReport.GetReport(mReportNo, RptFileTypeEnum.RPT_FILE, True) Then
                clsReport.m_Report.Database.Tables(0).SetDataSource(dtReptData)
                ' Errors while setting the header text objects are swallowed, so a template
                ' without one of these objects is still returned with blnData True.
                Try
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    ' The title always shows the account range and mDate, followed by the working
                    ' date, even when order 1 filters by customer range instead.
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = _
                       "Customer Base Type Wise A/c Balance Report : From A/c " & mFromAcno & " To " & mToAcno & _
                        " For Date : " & mDate.ToString("dd/MM/yyyy") & " As On " & varWorkingDate.ToString("dd/MM/yyyy")
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtWorkingDate"), TextObject).Text = _
                        "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtuserId"), TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                Catch ex As Exception
                End Try
                blnData = True
                GetCustBaseBalanceReport = clsReport.m_Report
            Else
                blnData = False
                Return Nothing
            End If
        Catch ex As Exception
            ' Every failure surfaces through LANVOVEXError tagged with this method name.
            Throw LANVOVEXError(ex, "GetCustBaseBalanceReport", g_modName, True)
        Finally
            mSQlStr = Nothing
        End Try
    End Function

#Region "GLPLFinalHeadMapping"

    ''' <summary>
    ''' Lists GL accounts mapped to balance sheet final groups, filtered by inclusive ranges of
    ''' balance sheet type, group and subgroup.
    ''' </summary>
    Function GLPLFinalHeadMappingReport(ByRef blnData As Boolean, ByVal sBalanceType As Integer, ByVal eBalanceType As Integer, ByVal sBalanceGroupType As Integer, _
                                        ByVal eBalanceGroupType As Integer, ByVal sBalanceSubGroupType As Integer, ByVal eBalancesubGroupType As Integer, _
                                        ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsReport As clsCallReport
        Dim dtReptData As DataTable
        Dim strReportSQL As String
        Try
            ' The chain joins head entry, subgroup entry, final group, GLHeadFinalMapping, GLPL
            ' and Accounts, then joins currency on the account's currency code. AFSTotal is
            ' ClearBalance times notrate, so a clear balance of 1000 with notrate 2 gives 2000.
            ' Results are ordered by final group code.
            strReportSQL = "Select BSHE.BalanceSheetType, BSHE.Code As BalanceSheetGroup, BSHE.Descr As BalanceSheetGroupDesc,   " & _
                           "BSSGE.GroupId As BalanceSheetSubGroup, BSSGE.Descr As BalanceSheetSubGroupDesc,   BSFG.FinalGroupCode,BSFG.Descr As FinalGroupDesc, " & _
                           "GLHFM.GLAcNo, G.ClearBalance,  C.notrate,G.ClearBalance*C.notrate As AFSTotal,  A.Name As AccountName, A.CurrencyCode  From " & _
                           "BalanceSheetHeadEntry BSHE, BalanceSheetSubGrpEntry BSSGE, BalanceSheetFinalGroup BSFG,   GLHeadFinalMapping GLHFM, GLPL G, Accounts A  " & _
                           "inner join currency c on c.code=a.currencycode  Where BSHE.Code = BSSGE.GroupId   And BSSGE.SubGroupCode = BSFG.SubGroupCode  And BSSGE.GroupId = BSFG.GroupId   And BSFG.FinalGroupCode = GLHFM.FinalGroupCode  And BSFG.SubGroupCode = GLHFM.SubGroupCode  " & _
                           "And GLHFM.GLAcNo = G.AcNo  And G.AcNo = A.AcNo  And BSHE.BalanceSheetType Between " & sBalanceType & " And " & eBalanceType & " " & _
                           "And BSSGE.GroupId Between " & sBalanceGroupType & " And " & eBalanceGroupType & " And BSSGE.SubGroupCode Between " & sBalanceSubGroupType & " And " & eBalancesubGroupType & " order by BSFG.FinalGroupCode "

            dtReptData = OpenDataTable(strReportSQL, "", True)
            ' No matching rows leaves the template unloaded, and the caller receives Nothing with
            ' blnData False.
            If dtReptData.Rows.Count <= 0 Then blnData = False : Return Nothing
            clsReport = New clsCallReport
            If clsReport.GetReport(13352, RptFileTypeEnum.RPT_FILE, True) Then
                clsReport.m_Report.Database.Tables(0).SetDataSource(dtReptData)
                ' Missing header objects are ignored here, as in the other report methods.
                Try
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "GL PL Head Mapping Report "
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtuserId"), TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                Catch ex As Exception
                End Try
                blnData = True
                GLPLFinalHeadMappingReport = clsReport.m_Report
            Else
                blnData = False : Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GLPLFinalHeadMappingReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists accounts at branch code 9999 that have a nonzero opening balance and no entry in
    ''' GLHeadFinalMapping. Each row shows the opening balance converted by the currency's notrate,
    ''' ordered by currency and then account.
    ''' </summary>
    Function GLPLFinalHeadNonMappedAcReport(ByRef blnData As Boolean, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Try
            Dim strReportSql As String
            Dim dtReptData As DataTable
            Dim clsReport As clsCallReport

            ' AfsTotal multiplies the opening balance by notrate, so an opening balance of 500
            ' with notrate 3 gives 1500.
            strReportSql = "select a.Acno,a.Name,a.Currencycode,a.Openingbalance,C.notrate, " & _
                            "a.Openingbalance*C.notrate AfsTotal  from Accounts a inner join currency c on c.code=a.currencycode  where a.acno not in (select glacno from GLHeadFinalMapping)  " & _
                            "and a.branchcode=9999 and a.openingbalance<>0  Order by CurrencyCode,Acno "
            dtReptData = OpenDataTable(strReportSql, "", True)

            If dtReptData.Rows.Count <= 0 Then blnData = False : Return Nothing

            clsReport = New clsCallReport
            ' This method uses report 13428 and sets the same three header objects as the mapping
            ' report, inside a catch that ignores failures.
            If clsReport.GetReport(13428, RptFileTypeEnum.RPT_FILE, True) Then
                clsReport.m_Report.Database.Tables(0).SetDataSource(dtReptData)
                Try
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "GL PL Head Non Mapped A/c Report "
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtuserId"), TextObject).Text = "User Id : " & Userid & "\" & TerminalId
                Catch ex As Exception
                End Try
                blnData = True
                Return clsReport.m_Report
            Else
                blnData = False
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GLPLFinalHeadMappingReport", g_modName, True)
        End Try
    End Function

#End Region

#Region "Expired Limit A/cs"
    ''' <summary>
    ''' Lists non-closed accounts whose clearing limit has a renewal date, optionally split by
    ''' whether that date has passed relative to iWorkingDate. The caller supplies the report title.
    ''' </summary>
    Function GetAccountClgExpire(ByRef blnData As Boolean, ByVal pFAcno As Double, ByVal PTAcno As Double, ByVal iExpireNotExpire As Short, _
                                 ByVal iWorkingDate As Date, ByVal iReportTitle As String, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As Engine.ReportDocument
        Dim dtDate As New DataTable, clsReport As New clsCallReport, mSql As String
        Try
            ' The template is loaded before any query runs, so if it fails to load, the method
            ' returns Nothing without touching the database.
            If clsReport.GetReport(13374, RptFileTypeEnum.RPT_FILE, True) = True Then
                ' Only accounts with a non-null AgainstClgLmtRenewDate whose status, with NULL
                ' counted as 0, is not 9 are selected.
                mSql = " Select A.AcNo, A.Name, AM.AgainstClgLimit, Am.AgainstClgLmtRenewDate, AM.ClearBalance " & _
                       " From AccountMaster AM, Accounts A " & _
                       " Where A.AcNo = AM.AcNO And " & GetIsNullForSQL() & "(A.Status,0) <> 9 " & _
                       " And AM.AgainstClgLmtRenewDate Is Not Null "

                ' The account range is applied only when both bounds are nonzero. For example,
                ' pFAcno 0 with PTAcno 500 applies no range and lists all accounts.
                If pFAcno <> 0 And PTAcno <> 0 Then
                    mSql = mSql & " And AM.AcNo Between " & pFAcno & " And " & PTAcno
                End If
                ' A value of 1 keeps renewal dates before the working date, and 2 keeps dates on
                ' or after it. Any other value keeps both.
                If iExpireNotExpire = 1 Then
                    mSql = mSql & " And AM.AgainstClgLmtRenewDate < '" & GetDateStringForSQL(iWorkingDate, False) & "'"
                ElseIf iExpireNotExpire = 2 Then
                    mSql = mSql & " And AM.AgainstClgLmtRenewDate >= '" & GetDateStringForSQL(iWorkingDate, False) & "'"
                End If
                ' The final SQL text is passed to AddToLog under this method's name before it is
                ' executed.
                AddToLog("GetAccountClgExpire", mSql)
                dtDate = OpenDataTable(mSql, "", True)
                If dtDate.Rows.Count() = 0 Then
                    blnData = False
                    Return Nothing
                End If
                ' The table is bound only after the empty check, so an empty result returns
                ' Nothing with blnData False, even though the template was already loaded.
                clsReport.m_Report.Database.Tables(0).SetDataSource(dtDate)
                ' These objects are looked up in the first section of PageHeaderArea1 with no
                ' surrounding catch, so a missing object raises an error through LANVOVEXError.
                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("ReportTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = iReportTitle
            Else
                blnData = False
                Return Nothing
            End If
            ' Reaching this line means the rows were bound and both header objects were found,
            ' since any earlier failure has already returned or thrown.
            blnData = True
            Return clsReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountClgExpire", g_modName, True)
        End Try
    End Function

#End Region

End Class
