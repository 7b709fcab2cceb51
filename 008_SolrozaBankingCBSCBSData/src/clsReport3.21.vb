' Builds Crystal Reports documents and their data for account reporting: a GL/PL revaluation
' listing queried directly with SQL, a funds management grid with a matching update, and a set of
' budget reports whose rows come from dBudgetPraposal. Each report method loads a template by
' number through clsCallReport.GetReport, writes text into named header objects, binds one
' DataTable to the template's first table, and uses its ByRef flag to tell the caller whether any
' rows were found. GetFundsMgmtView and UpdateFundsMgmtValue share the ReqCash and ReqBank columns
' of BranchCashLimit: the update writes them and the view subtracts them from the available funds.
' All SQL is built by string concatenation, and DBType picks the dialect where the revaluation
' query differs.
#Region "Imports"

Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports VstlCKBarcode128
Imports System.Windows.Forms
Imports System.Web
Imports System.Drawing

#End Region

'All reports pertaining to Accounts.
Partial Public Class clsReport3
    Inherits clsCommon

#Region "GLPL Revaluation Report"

    ''' <summary>
    ''' Returns the revaluation report for one exact StartDate/EndDate period, optionally narrowed
    ''' by branch range, currency range and account type. blnData is True only when the query
    ''' returned rows. Whenever the function returns Nothing, the flag is False.
    ''' </summary>
    Public Function getGLPLRevaluation(ByRef blnData As Boolean, _
                                      ByVal pStartDate As Date, ByVal pEndDate As Date, _
                                      ByVal pAcType As Integer, _
                                      ByVal pFromBranch As Integer, ByVal pToBranch As Integer, _
                                      ByVal pFromCurrencyCode As String, ByVal pToCurrencyCode As String, _
                                      ByVal userid As String, ByVal terminalid As Integer, ByVal mRepTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim sqlStr As String
        Dim dt As New System.Data.DataTable
        Dim oSysReport As New clsCallReport

        Try

            ' If the template cannot be loaded, no query runs and dt stays the empty table created
            ' above. The row check below then sets blnData to False and returns Nothing instead of
            ' failing.
            If oSysReport.GetReport(10308, Enums.EnumClass.RptFileTypeEnum.ReportDocument, True) Then

                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then

                    ' GLPLTYPE reads characters 5 to 7 of the account number as text. For example,
                    ' acno 1234001567 gives '001' and is labelled GL, while 1234002567 gives '002'
                    ' and is labelled PL. The period match is exact equality on both dates, so
                    ' rows from overlapping periods are not returned.
                    sqlStr = "select a.Name as AcName,c.Name as CurrencyName,b.Name as BranchName, " _
                            & " case substr(cast(r.acno as varchar(15)),5,3) " _
                            & " when '001' then 'GL' ELSE 'PL' END GLPLTYPE,r.* from GLRevaluation r " _
                            & " inner join BranchMaster b on r.BranchCode = b.Code " _
                            & " inner join Currency c on c.Code = r.CurrencyCode " _
                            & " inner join Accounts a on a.Acno = r.AcNo " _
                            & " where r.StartDate = '" + GetDateStringForSQL(pStartDate, False) + "' " _
                            & " and r.EndDate = '" + GetDateStringForSQL(pEndDate, False) + "'"
                Else
                    ' Same query in the non-Oracle dialect: substring instead of substr, and a
                    ' cast to varchar with no length, which SQL Server treats as 30 characters in
                    ' CAST.
                    sqlStr = "select a.Name as AcName,c.Name as CurrencyName,b.Name as BranchName, " _
                           & " case substring(cast(r.acno as varchar),5,3) " _
                           & " when '001' then 'GL' ELSE 'PL' END GLPLTYPE,r.* from GLRevaluation r " _
                           & " inner join BranchMaster b on r.BranchCode = b.Code " _
                           & " inner join Currency c on c.Code = r.CurrencyCode " _
                           & " inner join Accounts a on a.Acno = r.AcNo " _
                           & " where r.StartDate = '" + GetDateStringForSQL(pStartDate, False) + "' " _
                           & " and r.EndDate = '" + GetDateStringForSQL(pEndDate, False) + "'"
                End If

                ' The branch filter needs both bounds above zero. If either is 0, every branch is
                ' kept. BETWEEN is inclusive, so 3 and 3 selects branch 3 alone.
                If pFromBranch > 0 AndAlso pToBranch > 0 Then
                    sqlStr += " and r.BranchCode between " & pFromBranch & " and " & pToBranch & ""
                End If

                ' The currency range applies only when both codes are non-blank, and embedded
                ' quotes are doubled so they stay inside the SQL literals. A Nothing code throws
                ' at Trim, and the Catch below wraps that error.
                If pFromCurrencyCode.Trim <> "" AndAlso pToCurrencyCode.Trim <> "" Then
                    sqlStr += " and r.CurrencyCode between '" + pFromCurrencyCode.Replace("'", "''") + "' and '" + pToCurrencyCode.Replace("'", "''") + "'"
                End If

                ' The account type is zero-padded to three digits and compared with the same acno
                ' slice used for GLPLTYPE. For example, pAcType 7 becomes '007', and pAcType 1
                ' keeps only the rows labelled GL. A value of 0 or less disables this filter.
                If pAcType > 0 Then
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        sqlStr += " and substr(cast(r.acno as varchar2(15)),5,3) = '" & pAcType.ToString.PadLeft(3, "0"c) & "'"
                    Else
                        sqlStr += " and substring(cast(r.acno as varchar),5,3) = '" & pAcType.ToString.PadLeft(3, "0"c) & "'"

                    End If
                End If

                ' Rows come back sorted by branch, then currency, then account number, so the
                ' report receives them already in that order.
                sqlStr += " ORDER BY r.BranchCode,r.CurrencyCode,r.acno"

                dt = OpenDataTable(sqlStr, "", True)
            End If
            ' The SQL text is logged after the query, whether or not any rows were found.
            AddToLog("getGLPLRevaluation", sqlStr)

            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else

                ' The page header objects are found by name, and the title and user sit in section
                ' 1 while the branch name sits in section 0. A renamed or moved object in the
                ' template makes the cast fail, and the error is then wrapped by LANVOVEXError.
                CType(oSysReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = mRepTitle

                CType(oSysReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrname"), TextObject).Text = gStrRepHeader

                CType(oSysReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtUser"), TextObject).Text = userid & " / " & terminalid

                ' Only the template's first database table receives data, so the report's fields
                ' must all come from this single result set.
                oSysReport.m_Report.Database.Tables(0).SetDataSource(dt)
                blnData = True
                Return oSysReport.m_Report
            End If

        Catch ex As Exception
            ' Every failure, including a missing header object in the template, reaches the caller
            ' through LANVOVEXError with this method's name attached.
            Throw LANVOVEXError(ex, "getGLPLRevaluation", g_modName, True)
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Returns one row per branch and currency showing available funds against required amounts.
    ''' mAllbranch, mBranchCode and mCurrency only narrow the rows that come back.
    ''' </summary>
    Public Function GetFundsMgmtView(ByVal mTrnDate As Date, ByVal mAllbranch As Boolean, ByVal mBranchCode As Integer, ByVal mCurrency As String) As DataTable

        Dim strSQL As String
        Try
            ' Subquery a takes the closing balance of the GL account linked to AccountType code 1
            ' for each branch and currency. BalanceAtBanks is the summed closing balance of that
            ' branch's same-currency accounts that are in GroupBalanceAccounts with ApplyBy 'C'
            ' and are not any account type's GL account, with 0 when none exist. TotalFund adds
            ' abs(ClosingBalance), BalanceAtBanks and FavOrAgst. For example, -5000, 2000 and 300
            ' give 7300. With ReqCash 4000 and no ReqBank value, ExcessOrShort is 3300.
            strSQL = " select a.BranchCode,a.Name as BranchName,a.CurrencyCode,abs(a.ClosingBalance) as ClosingBalance,a.BalanceAtBanks,b.FavOrAgst, " _
                   & " abs(a.ClosingBalance) + a.BalanceAtBanks + b.FavOrAgst as TotalFund," _
                   & GetIsNullForSQL() & "(ReqCash,0) as RequirementCash, " _
                   & " " & GetIsNullForSQL() & "(ReqBank,0) as RequirementBank," _
                   & "abs(a.ClosingBalance) + a.BalanceAtBanks + b.FavOrAgst - " _
                   & "" & GetIsNullForSQL() & "(ReqCash,0)- " _
                   & "" & GetIsNullForSQL() & "(ReqBank,0) as ExcessOrShort " _
                   & " from (SELECT d.BranchCode,e.Name,c.CurrencyCode, d.ClosingBalance , " _
                   & " " & GetIsNullForSQL() & "((SELECT SUM(g.ClosingBalance)  FROM BranchGLPL G, Accounts A,GroupBalanceAccounts GB  " _
                   & " WHERE G.AcNo=A.Acno and GB.AcNo=A.AcNo and GB.BranchCode=G.BranchCode " _
                   & " And g.BranchCode = d.BranchCode and a.CurrencyCode=c.CurrencyCode and GB.ApplyBy='C' " _
                   & " And G.AcNo not in (Select " & GetIsNullForSQL() & "(GLAccountNumber,0) from AccountType)),0) As BalanceAtBanks" _
                   & " FROM  CurrWiseBranchDtl b,AccountType c,BranchGLPL d,BranchMaster e, Accounts A  " _
                   & " WHERE b.currencycode=c.CurrencyCode and b.BranchCode=d.BranchCode " _
                   & " AND c.GLAccountNumber=d.AcNo and d.acno=a.acno " _
                   & " And c.Code=1 and b.branchcode=e.code ) a, " _
                   & " (select a.Code as BranchCode,a.name,a.currencycode,a.Outward,b.inward,Outward-inward as FavOrAgst from " _
                   & " (select b.Code,b.name,b.currencycode ,"

            ' Subquery b totals status-0 DailyTransactions amounts in each branch's own currency:
            ' crdr 2 gives Outward and crdr 5 gives Inward, and FavOrAgst is Outward minus Inward.
            ' The left outer joins keep branches with no matching transactions, and their sums
            ' fall back to 0. Currencies are compared through the same null substitution, so two
            ' missing codes still pair up.
            strSQL = strSQL _
            & "" & GetIsNullForSQL() & "(Sum(Amount),0) as Outward " _
            & " from branchmaster b left outer join  dailytransactions d on d.branchcode = b.code " _
            & " and crdr = 2 " _
            & " and status = 0 " _
            & " and b.currencycode = d.currencycode " _
            & " group by Code,Name,b.currencycode) a, " _
            & " (select b.Code,b.name,b.currencycode, " & GetIsNullForSQL() & "(Sum(Amount),0)  as Inward " _
            & " from branchmaster b left outer join  dailytransactions d on d.branchcode = b.code " _
            & " and crdr = 5 " _
            & " and status = 0  " _
            & " and b.currencycode = d.currencycode " _
            & " group by Code,Name,b.currencycode) b " _
            & " where a.code = b.code " _
            & " and " & GetIsNullForSQL() & "(a.currencycode,'')= " & GetIsNullForSQL() & "(b.currencycode,'')) b " _
            & " ,BranchCashLimit C" _
                & " where a.Branchcode= b.branchcode and a.currencycode= b.currencycode" _
                & " and a.Branchcode = c.branchcode and a.currencycode = c.currencycode "

            ' A single branch is selected only when mAllbranch is False and mBranchCode is
            ' non-zero. A code of 0 returns all branches even when mAllbranch is False.
            If Not mAllbranch And mBranchCode <> 0 Then
                strSQL = strSQL & " and a.branchcode =" & mBranchCode
            End If
            ' A blank currency returns all currencies. Otherwise embedded quotes are doubled
            ' before the code is placed in the literal.
            If mCurrency.Trim <> "" Then
                strSQL = strSQL & " and a.currencycode= '" & mCurrency.Replace("'", "''") & "'"
            End If

            Dim mDt As DataTable
            ' The table from OpenDataTable is returned as it is, with no rows added or removed
            ' here.
            mDt = OpenDataTable(strSQL, "", True)

            Return mDt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFundsMgmtView", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Stores the required cash and bank amounts that GetFundsMgmtView subtracts when it computes
    ''' ExcessOrShort. Only the row for the given branch and currency is targeted, and mTrnDate
    ''' plays no part in the statement.
    ''' </summary>
    Public Function UpdateFundsMgmtValue(ByVal mCashAmt As Decimal, ByVal mBankAmt As Decimal, ByVal mTrnDate As Date, ByVal mBranchCode As Integer, ByVal mCurrencyCode As String) As DataTable

        Dim strSQL As String
        Try
            ' The amounts go into the SQL unquoted as numbers, while the currency code is quoted
            ' with embedded quotes doubled. A branch and currency pair that has no BranchCashLimit
            ' row matches nothing, so no value is stored.
            strSQL = " update BranchCashLimit set" _
                & " ReqCash = " & mCashAmt & "," _
                & "ReqBank = " & mBankAmt _
                & " where BranchCode = " & mBranchCode _
                & " and Currencycode='" & Replace(mCurrencyCode, "'", "''") & "'"

            ExecuteQuery(strSQL, False, 180)

        Catch ex As Exception
            ' Database errors come back wrapped by LANVOVEXError under this method's name.
            Throw LANVOVEXError(ex, "UpdateFundsMgmtValue", g_modName, True)
        End Try
    End Function

#Region "Budgeting report Functions"

    ''' <summary>
    ''' Yearly budget report. Like the other budget reports here, it fills the header, asks
    ''' dBudgetPraposal for rows and binds them. It has no Try block, so template or data errors
    ''' reach the caller unwrapped. An omitted Branchcode or BudgetGroupId arrives as 0, and it is
    ''' the optional Branchcode, not mBranchCode, that is passed on.
    ''' </summary>
    Public Function GetBudgetYearlyReport(ByRef blndata As Boolean, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, ByVal ReportTitle As String,
                                          ByVal BudgetYear As Long, ByVal StartDate As Date, ByVal EndDate As Date, Optional ByVal Branchcode As Long = Nothing, Optional ByVal BudgetGroupId As Long = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim MissDt As DataTable
        Dim oreport As clsCallReport = New clsCallReport

        Dim dBudget As New dBudgetPraposal

        ' When the template fails to load, nothing below runs, so blndata keeps whatever value the
        ' caller passed in and the result is Nothing.
        If (oreport.GetReport(10327, Enums.EnumClass.RptFileTypeEnum.ReportDocument, True)) Then
            ' The header objects are looked up by name in the first section of the first area. A
            ' renamed object or one that is not a TextObject throws here, before any data is
            ' fetched.
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = ReportTitle
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtUserID"), TextObject).Text = UserId & " / " & TerminalId
            ' The date shown is the working date passed in, while the time is the machine's
            ' current clock time, for example "Time : 14:05".
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate & " Time : " & TimeOfDay.ToString("HH:mm")

            ' Row selection by year, date range, branch and group is done entirely inside
            ' GetBudgetYearlyDate.
            MissDt = dBudget.GetBudgetYearlyDate(BudgetYear, StartDate, EndDate, Branchcode, BudgetGroupId)
            If MissDt.Rows.Count > 0 Then
                oreport.m_Report.Database.Tables(0).SetDataSource(MissDt)
                blndata = True
                Return oreport.m_Report

            End If
            ' With no rows, the flag is cleared and the function ends without a Return, so the
            ' caller receives Nothing.
            blndata = False


        End If
    End Function


    ''' <summary>
    ''' Half-yearly budget report. It differs from the quarterly and monthly versions only in its
    ''' template number and the period letter passed to GetBudgetViewData.
    ''' </summary>
    Public Function GetBudgetHalfYearlyReport(ByRef blndata As Boolean, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, ByVal ReportTitle As String,
                                          ByVal BudgetYear As Long, ByVal StartDate As Date, Optional ByVal Branchcode As Long = Nothing, Optional ByVal BudgetGroupId As Long = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim MissDt As DataTable

        Dim oreport As clsCallReport = New clsCallReport

        Dim dBudget As New dBudgetPraposal

        ' This template is requested in BinaryFormat, whereas the yearly report asks for
        ' ReportDocument.
        If (oreport.GetReport(10328, Enums.EnumClass.RptFileTypeEnum.BinaryFormat, True)) Then
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = ReportTitle
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtUserID"), TextObject).Text = UserId & " / " & TerminalId
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate & " Time : " & TimeOfDay.ToString("HH:mm")

            ' "H" selects half-year periods in GetBudgetViewData. The quarterly and monthly
            ' reports pass "Q" and "M" to the same call.
            MissDt = dBudget.GetBudgetViewData(BudgetYear, StartDate, Branchcode, BudgetGroupId, "H")
            If MissDt.Rows.Count > 0 Then
                oreport.m_Report.Database.Tables(0).SetDataSource(MissDt)
                blndata = True
                Return oreport.m_Report

            End If
            blndata = False


        End If
    End Function

    ''' <summary>
    ''' Budget proposal report by group. Branchcode and BudgetGroups are passed as strings to
    ''' GetPraposalData, and IsSummary switches the template's detail or summary layout through a
    ''' formula.
    ''' </summary>
    Public Function GetBudgetPraposalGroupWise(ByRef blndata As Boolean, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, ByVal ReportTitle As String,
                                          ByVal BudgetYear As Long, Optional ByVal Branchcode As String = "", Optional ByVal BudgetGroups As String = "", Optional IsSummary As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim MissDt As DataTable

        Dim oreport As clsCallReport = New clsCallReport

        Dim dBudget As New dBudgetPraposal

        If (oreport.GetReport(13361, Enums.EnumClass.RptFileTypeEnum.BinaryFormat, True)) Then
            ' The empty Catch means a missing header object or formula field is skipped. The
            ' report still goes on to load data, and any header or formula set before the failure
            ' keeps its value.
            Try
                CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = ReportTitle
                CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtUserID"), TextObject).Text = UserId & " / " & TerminalId
                CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate & " Time : " & TimeOfDay.ToString("HH:mm")

                If IsSummary Then
                    ' Formula text is evaluated by Crystal Reports, so the single quotes make
                    ' Which a string literal 'S' or 'D' rather than a field reference.
                    oreport.m_Report.DataDefinition.FormulaFields("Which").Text = "'S'"
                Else
                    oreport.m_Report.DataDefinition.FormulaFields("Which").Text = "'D'"
                End If

                ' NextYear holds the year after BudgetYear as formula text, for example 100
                ' becomes "101".
                oreport.m_Report.DataDefinition.FormulaFields("NextYear").Text = CStr(BudgetYear + 1)

            Catch ex As Exception

            End Try

            ' This report and the consolidated one read the same GetPraposalData result. They
            ' differ in template, and only this one sets NextYear.
            MissDt = dBudget.GetPraposalData(BudgetYear, BudgetGroups, Branchcode)
            If MissDt.Rows.Count > 0 Then
                oreport.m_Report.Database.Tables(0).SetDataSource(MissDt)
                blndata = True
                Return oreport.m_Report

            End If
            blndata = False


        End If
    End Function


    ''' <summary>
    ''' Consolidated budget proposal report. It shares data and the Which switch with the group-wise
    ''' report but has no Try block, so a template that lacks Which or any of the header objects
    ''' throws to the caller.
    ''' </summary>
    Public Function GetBudgetPraposalConsolidated(ByRef blndata As Boolean, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, ByVal ReportTitle As String,
                                     ByVal BudgetYear As Long, Optional ByVal Branchcode As String = "", Optional ByVal BudgetGroups As String = "", Optional ByVal IsSummary As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim MissDt As DataTable

        Dim oreport As clsCallReport = New clsCallReport

        Dim dBudget As New dBudgetPraposal

        If (oreport.GetReport(13362, Enums.EnumClass.RptFileTypeEnum.BinaryFormat, True)) Then
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = ReportTitle
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtUserID"), TextObject).Text = UserId & " / " & TerminalId
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate & " Time : " & TimeOfDay.ToString("HH:mm")

            ' 'S' or 'D' is written as a quoted formula literal, as in the group-wise report.
            If IsSummary Then
                oreport.m_Report.DataDefinition.FormulaFields("Which").Text = "'S'"
            Else
                oreport.m_Report.DataDefinition.FormulaFields("Which").Text = "'D'"
            End If


            MissDt = dBudget.GetPraposalData(BudgetYear, BudgetGroups, Branchcode)
            If MissDt.Rows.Count > 0 Then
                oreport.m_Report.Database.Tables(0).SetDataSource(MissDt)
                blndata = True
                Return oreport.m_Report

            End If
            blndata = False


        End If
    End Function


    ''' <summary>
    ''' Budget account details report. The date range, currency range, branch range and ReportType
    ''' are passed unchanged to dBudgetPraposal.GetBudgetAccountDetails, which applies all of the
    ''' filtering.
    ''' </summary>
    Public Function GetBudgetAccountDetails(ByRef blndata As Boolean, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, ByVal ReportTitle As String,
                                       ByVal StartDate As Date, ByVal EndDate As Date, FromCurrency As String, ToCurrency As String, FromBranch As Integer, ToBranch As Integer, ReportType As Short) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim MissDt As DataTable

        Dim oreport As clsCallReport = New clsCallReport

        Dim dBudget As New dBudgetPraposal

        If (oreport.GetReport(13365, Enums.EnumClass.RptFileTypeEnum.BinaryFormat, True)) Then
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = ReportTitle
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtUserID"), TextObject).Text = UserId & " / " & TerminalId
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate & " Time : " & TimeOfDay.ToString("HH:mm")

            ' How ReportType changes the rows is decided inside GetBudgetAccountDetails, and this
            ' method only binds whatever comes back.
            MissDt = dBudget.GetBudgetAccountDetails(StartDate, EndDate, FromCurrency, ToCurrency, FromBranch, ToBranch, ReportType)
            If MissDt.Rows.Count > 0 Then
                oreport.m_Report.Database.Tables(0).SetDataSource(MissDt)
                blndata = True
                Return oreport.m_Report

            End If
            blndata = False


        End If
    End Function


    ''' <summary>
    ''' Budget proposal increase or decrease report. IsIncrease chooses only the template, and it
    ''' defaults to the increase version.
    ''' </summary>
    Public Function GetBudgetPraposalIncreaeDecrease(ByRef blndata As Boolean, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, ByVal ReportTitle As String,
                                     ByVal BudgetYear As Long, Optional ByVal IsIncrease As Boolean = True) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim MissDt As DataTable

        Dim oreport As clsCallReport = New clsCallReport

        Dim dBudget As New dBudgetPraposal

        Dim ReportNo As Enums.EnumClass.ReportId

        ' The template number comes from the ReportId enum rather than a numeric literal, with one
        ' member for each direction.
        If IsIncrease Then
            ReportNo = Enums.EnumClass.ReportId.BudgetPraposalIncrease
        Else
            ReportNo = Enums.EnumClass.ReportId.BudgetPraposalDecrease
        End If

        If (oreport.GetReport(ReportNo, Enums.EnumClass.RptFileTypeEnum.BinaryFormat, True)) Then
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = ReportTitle
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtUserID"), TextObject).Text = UserId & " / " & TerminalId
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate & " Time : " & TimeOfDay.ToString("HH:mm")


            ' The same GetPraposalIncreaseDecreaseData rows feed both templates, so any split
            ' between increases and decreases has to come from the data or the template.
            MissDt = dBudget.GetPraposalIncreaseDecreaseData(BudgetYear)
            If MissDt.Rows.Count > 0 Then
                oreport.m_Report.Database.Tables(0).SetDataSource(MissDt)
                blndata = True
                Return oreport.m_Report

            End If
            blndata = False


        End If
    End Function



    ''' <summary>
    ''' Quarterly budget report, built the same way as the half-yearly one but with its own template
    ''' number and the period letter "Q".
    ''' </summary>
    Public Function GetBudgetQuarterlyReport(ByRef blndata As Boolean, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, ByVal ReportTitle As String,
                                    ByVal BudgetYear As Long, ByVal StartDate As Date, Optional ByVal Branchcode As Long = Nothing, Optional ByVal BudgetGroupId As Long = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim MissDt As DataTable

        Dim oreport As clsCallReport = New clsCallReport

        Dim dBudget As New dBudgetPraposal

        If (oreport.GetReport(10329, Enums.EnumClass.RptFileTypeEnum.BinaryFormat, True)) Then
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = ReportTitle
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtUserID"), TextObject).Text = UserId & " / " & TerminalId
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate & " Time : " & TimeOfDay.ToString("HH:mm")

            ' An omitted Branchcode or BudgetGroupId reaches GetBudgetViewData as 0.
            MissDt = dBudget.GetBudgetViewData(BudgetYear, StartDate, Branchcode, BudgetGroupId, "Q")
            If MissDt.Rows.Count > 0 Then
                oreport.m_Report.Database.Tables(0).SetDataSource(MissDt)
                blndata = True
                Return oreport.m_Report

            End If
            blndata = False


        End If
    End Function


    ''' <summary>
    ''' Monthly budget report, built the same way as the half-yearly one but with its own template
    ''' number and the period letter "M".
    ''' </summary>
    Public Function GetBudgetMonthlyReport(ByRef blndata As Boolean, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserId As String, ByVal TerminalId As Integer, ByVal ReportTitle As String,
                                    ByVal BudgetYear As Long, ByVal StartDate As Date, Optional ByVal Branchcode As Long = Nothing, Optional ByVal BudgetGroupId As Long = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim MissDt As DataTable

        Dim oreport As clsCallReport = New clsCallReport

        Dim dBudget As New dBudgetPraposal

        If (oreport.GetReport(10330, Enums.EnumClass.RptFileTypeEnum.BinaryFormat, True)) Then
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = ReportTitle
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtUserID"), TextObject).Text = UserId & " / " & TerminalId
            CType(oreport.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate & " Time : " & TimeOfDay.ToString("HH:mm")

            ' Any empty result clears blndata and returns Nothing, just as in the other budget
            ' reports.
            MissDt = dBudget.GetBudgetViewData(BudgetYear, StartDate, Branchcode, BudgetGroupId, "M")
            If MissDt.Rows.Count > 0 Then
                oreport.m_Report.Database.Tables(0).SetDataSource(MissDt)
                blndata = True
                Return oreport.m_Report

            End If
            blndata = False


        End If
    End Function
#End Region

End Class
