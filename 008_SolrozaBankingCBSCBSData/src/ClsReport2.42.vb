' Builds Crystal Reports documents for two listings: customer accounts grouped by classification,
' and bond deposit reports in three modes. Both methods follow the same path.
' clsCallReport.GetReport loads a report definition by number, and a SQL string is built from the
' filters. The SQL is logged with AddToLog, run through OpenDataTable and bound to the report's
' first table. Page-header text objects then get gStrRepHeader, a title, and the user and
' terminal. Branch filtering is skipped for HOBRANCHCODE. The bond payment mode first fills a
' short-lived table of qualifying transactions, which the main query joins and Finally drops.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Transactions
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Partial Public Class ClsReport2
    Inherits clsCommon

#Region "Classification Wise Report"

    ''' <summary>
    ''' Returns the classification report, listing each account with its customer, classification
    ''' and balance. Non-deposit balances come from AccountMaster and deposit balances are computed
    ''' from DepositMaster. blnData is set False and Nothing returned only when GetReport succeeds
    ''' but the query finds no rows. If GetReport returns False, no query runs, yet blnData is set
    ''' True and modRepairs.m_Report is returned.
    ''' </summary>
    Public Function GetClassificationRep(ByRef blnData As Boolean, ByVal pBrCode As Integer, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal pClassi As Integer, ByVal mworkingdate As Date, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strQry As String
        Dim strQry1 As String
        Dim mBrCode As String
        Dim mClasCode As String
        Dim rsRepData As New DataTable
        Dim modRepairs = New clsCallReport
        Try
            ' A pClassi of 0 leaves mClasCode unset, which concatenates as an empty string, so
            ' every classification is included.
            If pClassi <> 0 Then
                mClasCode = "and ca.code = " & pClassi & ""
            End If

            ' Only a non-head-office branch code narrows the query to one branch; the head office
            ' sees all branches.
            If pBrCode <> HOBRANCHCODE Then
                mBrCode = " and a.BranchCOde = " & pBrCode & " "
            End If

            If modRepairs.GetReport(9079, EnumClass.RptFileTypeEnum.CrystalReport, True) = True Then

                ' The first half of the union reads the stored ClearBalance from AccountMaster.
                ' Its seven columns must stay in the same order and count as the deposit half
                ' below, or the UNION ALL fails.
                strQry = " select  c.code,a.acno,c.Name,am.ClearBalance,a.OpeningDate,ca.code as ClaCode,ca.descr  " & _
                         " from Customer c,Accounts a,AccountMaster am,Classification ca  " & _
                         " where c.code = a.CustomerNumber and a.acno = am.acno   " & _
                         " and c.Classification = ca.code   " & _
                         mBrCode & _
                         "   and a.Actype between " & pFAcType & " and " & pTAcType & _
                         "   and a.acno between  " & pFAcno & " and " & pTAcno & _
                         "   and UPPER(ca.LangId) = 'EN-US' and " & GetIsNullForSQL() & "(a.Status,0) <> 9   " & _
                         mClasCode & "  "

                ' The deposit half derives a balance per account and sums it over the group. The
                ' formula is (deposit - partwithdrawal) + (interest - PartwithdrawalDue) -
                ' (interestpaid - partwithdrawalpaid) - (CummulativeTax - PartwithdrawalTax) +
                ' Excessinterest. Example: 10000, 2000, 500, 100, 200, 50, 30, 10 and 5 give 8000
                ' + 400 - 150 - 20 + 5 = 8235. Nulls count as 0, and deposits with status 9 are
                ' left out.
                strQry1 = strQry & " Union All " & _
                         " select  c.code,a.acno,c.Name,  " & _
                         " Sum((" & GetIsNullForSQL() & "(depositamount,0)-" & GetIsNullForSQL() & "(partwithdrawal,0))+(" & GetIsNullForSQL() & "(interestamount,0)-" & GetIsNullForSQL() & "(PartwithdrawalDue,0))  " & _
                         " -(" & GetIsNullForSQL() & "(interestpaid,0)-" & GetIsNullForSQL() & "(partwithdrawalpaid,0))-(" & GetIsNullForSQL() & "(CummulativeTax,0)-" & GetIsNullForSQL() & "(PartwithdrawalTax,0))  " & _
                         " +" & GetIsNullForSQL() & "(Excessinterest,0)) as ClearBalance, " & _
                         " a.OpeningDate,ca.code as ClaCode,ca.descr  " & _
                         " from Customer c,Accounts a,DepositMaster am,Classification ca  " & _
                         " where c.code = a.CustomerNumber and a.acno = am.acno and  " & GetIsNullForSQL() & "(am.status,0) <> 9  " & _
                         " and c.Classification = ca.code and am.Scheme = a.AcType   " & _
                         mBrCode & _
                         "   and a.Actype between " & pFAcType & " and " & pTAcType & _
                         "   and a.acno between  " & pFAcno & " and " & pTAcno & _
                         "   and UPPER(ca.LangId) = 'EN-US' and " & GetIsNullForSQL() & "(a.Status,0) <> 9   " & _
                         mClasCode & _
                         "   Group by  c.code,a.acno,c.Name,a.OpeningDate,ca.code ,ca.descr  "


                ' The final SQL is logged before it runs, so the exact text sent to the database
                ' can be traced.
                AddToLog("GetClassificationRep", strQry1) '-----Add To Log

                rsRepData = OpenDataTable(strQry1, "", True)

                ' An empty result signals "no data" to the caller through blnData instead of
                ' returning an empty report.
                If rsRepData.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If
                modRepairs.m_Report.Database.Tables(0).SetDataSource(rsRepData)
                ' Any failure while setting these header labels is swallowed, so the bound report
                ' is still returned.
                Try
                    CType(modRepairs.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Classification Wise Report as on date " & mworkingdate
                    CType(modRepairs.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(modRepairs.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                Catch ex As Exception

                End Try

            End If
            blnData = True
            Return modRepairs.m_Report
        Catch ex As Exception
            ' Every other error is wrapped by LANVOVEXError with the method and module name and
            ' rethrown.
            Throw LANVOVEXError(ex, "GetClassificationRep", g_modName, True)
        End Try

    End Function

#End Region
#Region "Bond Report"

    ''' <summary>
    ''' Returns one of three bond reports chosen by mintExceptionRep. Mode 1 uses report 21 and
    ''' lists bonds deposited in the date range. Mode 2 uses report 144 and lists maturities. Mode 3
    ''' uses report 39 and lists bond part-withdrawal payments. For any other mode no report is
    ''' loaded, but blndata is still set True and m_Report returned. If a mode's query finds no
    ''' rows, Exit Function returns Nothing and leaves blndata as the caller passed it.
    ''' </summary>
    Public Function GetBondMaturityReport(ByRef blndata As Boolean, ByVal mdblStAcNo As Long, ByVal mdblEndAcNo As Long, ByVal mvrstDepostiDate As Date, ByVal mvrEndDepositDate As Date, ByVal mvrStMatureDate As Date, ByVal mvrEndMatureDate As Date, ByVal mintCloseAccount As Short, ByVal mintExceptionRep As Integer, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mCurrencyCode As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument '21,144,39
        Dim strInClause As String
        Dim strQuery As String
        Dim rsRepData As New DataTable
        Dim mContraBranch As String = ""
        Dim modRepairs = New clsCallReport

        Dim strTitle As String
        Dim mdetails As String
        Dim mTmpTable As String
        Dim mBranch As String
        Try
            ' strInClause closes the bracket opened in the status filters of modes 1 and 3. With
            ' mintCloseAccount = 1, the mode 1 filter reads "(a.status = 1 and c.status = 1 or
            ' a.status = 9)", so closed accounts are listed too. Without it, the filter is just
            ' "(a.status = 1 and c.status = 1)".
            If mintCloseAccount = 1 Then
                strInClause = " or " & GetIsNullForSQL() & "(a.status,0)=9)"
            Else
                strInClause = ")"
            End If
            ' Mode 1 covers bonds opened in the deposit date range. Bonds are accounts whose type
            ' has SchemeNature 'B'.
            If mintExceptionRep = 1 Then

                If modRepairs.GetReport(21, EnumClass.RptFileTypeEnum.CrystalReport, True) = True Then

                    ' mContraBranch gathers the optional branch and maturity-date conditions,
                    ' which are appended to the end of the WHERE clause.
                    If mBranchCode <> HOBRANCHCODE Then
                        mContraBranch = " and a.branchcode = " & mBranchCode
                    End If

                    ' The maturity filter and its title text are added only when both maturity
                    ' dates' trimmed string forms are non-empty.
                    If Not Trim(mvrStMatureDate) = "" And Not Trim(mvrEndMatureDate) = "" Then
                        mContraBranch = mContraBranch & " and A.MaturityDate between '" & GetDateStringForSQL(mvrStMatureDate, False) & "' and '" & GetDateStringForSQL(mvrEndMatureDate, False) & "'"
                        mdetails = " Bond matured between date " & GetDateStringForSQL(mvrStMatureDate, False) & " And " & GetDateStringForSQL(mvrEndMatureDate, False)
                    End If


                    ' Deposits join to their account, the account type and two users tables. The
                    ' users give the operator's and supervisor's alphacodes. The account type must
                    ' match both the deposit's scheme and the account's currency.
                    strQuery = " select a.acno as macno, a.branchcode,b.alphacode as mactype, c.customernumber,c.name, a.periodmonth, a.perioddays, " & _
                               " a.depositamount, a.interestrate,a.maturityamount, a.maturitydate, a.receiptnumber, a.DepositNumber ,  u1.alphacode as Operator, u2.alphacode as Supervisor, c.OpeningDate, a.DepositDate, c.Ledger,b.COde,  b.CurrencyCode " & _
                               " from depositmaster a,accounttype b , accounts c, users u1, users u2" & _
                               " where (a.acno = c.acno  And c.actype = b.code And b.Code = a.scheme)" & _
                               " and c.operator = u1.code and c.supervisor = u2.code  And UPPER(b.SchemeNature) = 'B' And a.Acno between " & mdblStAcNo & " and " & mdblEndAcNo & "" & _
                               " and UPPER(b.CurrencyCOde) = UPPER(c.CurrencyCOde)  And a.DepositDate Between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " & mContraBranch

                    If mCurrencyCode <> "" Then
                        ' The currency code is upper-cased and single quotes are doubled before it
                        ' is embedded in the SQL literal.
                        strQuery = strQuery & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                    End If

                    strQuery = strQuery & " and (" & GetIsNullForSQL() & "(a.Status,0) =1 " & " and " & GetIsNullForSQL() & "(c.status,0)=1" & strInClause & " order by b.AlphaCode,a.DepositDate,a.acno"

                    AddToLog("GetScrollReport-" & mintExceptionRep, strQuery)

                    rsRepData = OpenDataTable(strQuery, "", True)

                    ' Exit Function skips the rest of the Try. The Finally block still runs, but
                    ' with no temporary table it only clears modRepairs.
                    If rsRepData.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    modRepairs.m_Report.Database.Tables(0).SetDataSource(rsRepData)
                    ' In this layout the header objects sit in Sections(1) of PageHeaderArea1,
                    ' unlike modes 2 and 3.
                    Try
                        CType(modRepairs.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(modRepairs.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "New Bond Opened from the date : " & mvrstDepostiDate.ToString("dd/MMM/yyyy") & " up to " & mvrEndDepositDate.ToString("dd/MMM/yyyy") & mdetails & ", Taken As On " & mWorkingDate.ToString("dd/MMM/yyyy")
                        CType(modRepairs.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(modRepairs.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                    Catch ex As Exception

                    End Try
                End If
            ElseIf mintExceptionRep = 2 Then

                ' Mode 2 lists bonds deposited in the range with an amount still due. Rows with
                ' status 9 are always excluded here, because strInClause is not used.
                If modRepairs.GetReport(144, EnumClass.RptFileTypeEnum.CrystalReport, True) = True Then
                    If mBranchCode <> HOBRANCHCODE Then
                        mContraBranch = " and a.branchcode = " & mBranchCode
                    End If

                    If Not Trim(mvrStMatureDate) = "" And Not Trim(mvrEndMatureDate) = "" Then
                        mContraBranch = mContraBranch & " and a.maturityDate between '" & GetDateStringForSQL(mvrStMatureDate, False) & "' and '" & GetDateStringForSQL(mvrEndMatureDate, False) & "' "
                        mdetails = "Bond to be Matured  Between " & GetDateStringForSQL(mvrStMatureDate, False) & " To " & GetDateStringForSQL(mvrEndMatureDate, False)
                    End If

                    ' NetAmt is maturityAmount + InterestAmount - InterestPaid, with nulls as 0.
                    ' For example, 11000 + 300 - 200 = 11100.
                    strQuery = " select a.branchcode,b.customerNumber,a.acno,a.depositnumber,a.receiptnumber,b.name as Dname, " & _
                               " a.maturitydate,a.interestrate,a.depositamount,a.depositdate,a.periodmonth,a.perioddays, " & _
                               " a.maturityAmount,a.InterestAmount,a.InterestPaid, " & _
                               " ((" & GetIsNullForSQL() & "(a.maturityAmount, 0) + " & GetIsNullForSQL() & "(a.InterestAmount, 0))- " & GetIsNullForSQL() & "(a.InterestPaid, 0)) as NetAmt, " & _
                               " op.Alphacode as Opr,Sp.Alphacode as SPR,at.AlphaCode,at.CurrencyCode " & _
                               " from depositmaster a,accounts b,users Op,users Sp,AccountType at " & _
                               " Where a.scheme = at.code and at.Code = b.Actype and UPPER(at.CurrencyCode) = UPPER(b.CurrencyCode) and a.acno = b.acno  And UPPER(at.SchemeNature) = 'B'" & _
                               " And b.Operator = op.Code And b.Supervisor = Sp.Code " & _
                               " and " & GetIsNullForSQL() & "(a.status,0)<>9 and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo & " and a.depositdate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " & mContraBranch
                    ' In this query alias b is the accounts table, so the currency filter applies
                    ' to the account's currency.
                    If mCurrencyCode <> "" Then
                        strQuery = strQuery & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                    End If

                    strQuery = strQuery & " order by a.branchcode,at.AlphaCode,at.CurrencyCode,b.customernumber,a.acno "

                    AddToLog("GetBondMaturityReport", strQuery)

                    rsRepData = OpenDataTable(strQuery, "", True)

                    If rsRepData.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    modRepairs.m_Report.Database.Tables(0).SetDataSource(rsRepData)
                    Try
                        CType(modRepairs.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(modRepairs.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mdetails & " Bond Maturity period between date " & mvrstDepostiDate.ToString("dd/MMM/yyyy") & " To " & mvrEndDepositDate.ToString("dd/MMM/yyyy") & ", Taken As On " & mWorkingDate.ToString("dd/MMM/yyyy")
                        ' The system date and time go into the page footer in this layout, with a
                        ' numeric month format.
                        CType(modRepairs.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                        CType(modRepairs.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                    Catch ex As Exception

                    End Try
                End If
            ElseIf mintExceptionRep = 3 Then
                ' Mode 3 lists bond payments. It first collects qualifying transactions into a
                ' named table, then joins that table to the deposits.
                If modRepairs.GetReport(39, EnumClass.RptFileTypeEnum.CrystalReport, True) = True Then

                    ' mBranch is a second branch filter without a table alias, for the
                    ' single-table MonthlyTransactions query.
                    If mBranchCode <> HOBRANCHCODE Then
                        mContraBranch = " and a.branchcode = " & mBranchCode
                        mBranch = " and branchcode = " & mBranchCode
                    End If

                    If Not Trim(mvrStMatureDate) = "" And Not Trim(mvrEndMatureDate) = "" Then
                        mContraBranch = mContraBranch & " and a.maturityDate between '" & GetDateStringForSQL(mvrStMatureDate, False) & "' and '" & GetDateStringForSQL(mvrEndMatureDate, False) & "' "
                    End If

                    ' The table name joins a 12-hour hhmmss time, a random 0-999 value and the
                    ' terminal id. For example, 02:15:30, Rnd 0.4567 and terminal 12 give
                    ' BondDepositPreMatu02153045612. On Oracle it is an ordinary table, and any
                    ' table left with the same name is dropped first.
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        mTmpTable = "BondDepositPreMatu" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                        DropTableExist(mTmpTable, True)
                    Else
                        ' On other databases the # prefix makes a SQL Server local temporary
                        ' table, which only this connection can see.
                        mTmpTable = "#BondDepositPreMatu" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                    End If

                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        ' Oracle builds the table with CREATE TABLE AS SELECT. It keeps authorised
                        ' transactions with status 0, crdr above 3, and a Type other than 21 or
                        ' 26, within the deposit date range.
                        strQuery = " Create Table " & mTmpTable & " AS select acno,Supervisor,Operator,Depositnumber,Actype,CrDr " & _
                                   " from MonthlyTransactions d where d.crdr > 3 " & _
                                   " and acno between " & mdblStAcNo & " and " & mdblEndAcNo & " " & mBranch & _
                                   "  and TrnDate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " & _
                                   " and " & GetIsNullForSQL() & "(Status,0) = 0 and Authorised = 1 and crdr > 3 and Type not in (21,26) "
                        If mCurrencyCode <> "" Then
                            strQuery = strQuery & " and UPPER(currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                        End If
                    Else
                        ' The SQL Server form uses SELECT INTO with the same filters. It writes
                        ' IsNull directly and compares the currency without upper-casing.
                        strQuery = " select acno,Supervisor,Operator,Depositnumber,Actype,CrDr into " & mTmpTable & " " & _
                                   " from MonthlyTransactions d where d.crdr > 3 " & _
                                   " and acno between " & mdblStAcNo & " and " & mdblEndAcNo & " " & mBranch & _
                                   "  and TrnDate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' " & _
                                   " and IsNull(Status,0) = 0 and Authorised = 1 and crdr > 3 and Type not in (21,26) "
                        If mCurrencyCode <> "" Then
                            strQuery = strQuery & " and currencycode ='" & mCurrencyCode.Replace("'", "''") & "' "
                        End If
                    End If

                    ' The table must exist before the main query below, which joins it as d.
                    If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                        ExecuteQuery(strQuery, True, 180)
                    Else
                        ExecuteQuery(strQuery, False, 180)
                    End If

                    ' DISTINCT collapses the duplicates that arise when one deposit has several
                    ' qualifying transactions in d. The outer joins keep rows whose operator or
                    ' supervisor has no users entry, leaving Opr or Spr null. Here the
                    ' deposit-date range filters partwithdrawaldate. Without the closed-account
                    ' option the status test is (status <> 9).
                    strQuery = " select  DISTINCT a.branchcode,c.customernumber,a.acno,a.depositnumber," & _
                               " a.receiptnumber,c.name, c.openingdate,a.depositamount,a.depositdate,a.periodmonth,a.perioddays, " & _
                               " a.partwithdrawaldate,a.partwithdrawal,a.interestrate,a.interestpaid, a.maturityamount,a.maturitydate, u1.alphacode as Opr, u2.alphacode as Spr,b.Code,b.AlphaCode,b.CurrencyCode ," & _
                               " a.PrematureRate,a.PrematureAmount " & _
                               " from depositmaster a,accounttype b,accounts c, users u1 right outer join " & mTmpTable & " d on D.operator=u1.code" & _
                               " left outer join users u2  on  D.supervisor=u2.code " & _
                               " Where b.CurrencyCode = c.CurrencyCode and b.Code = c.Actype and a.Scheme = b.Code And a.acno = c.acno  and a.acno = d.acno" & _
                               " and c.acno = d.acno and d.Depositnumber = a.depositnumber  and a.scheme = d.Actype " & _
                               " and d.crdr > 3 and UPPER(b.SchemeNature) = 'B' and a.partwithdrawaldate between '" & GetDateStringForSQL(mvrstDepostiDate, False) & "' and '" & GetDateStringForSQL(mvrEndDepositDate, False) & "' and a.partwithdrawaldate is not null" & _
                               " and (" & GetIsNullForSQL() & "(a.status,0)<>9" & strInClause & " " & _
                               " and a.acno between " & mdblStAcNo & " and " & mdblEndAcNo & mContraBranch

                    If mCurrencyCode <> "" Then
                        strQuery = strQuery & " and UPPER(b.currencycode) ='" & mCurrencyCode.ToUpper.Replace("'", "''") & "' "
                    End If

                    ' Here mintCloseAccount = 1 adds a filter for status 9; strInClause lets those
                    ' rows past the status <> 9 condition above.
                    If mintCloseAccount = 1 Then
                        strQuery = strQuery & " and " & GetIsNullForSQL() & "(a.status,0)=9 "
                    End If

                    strQuery = strQuery & " order by a.branchcode,b.AlphaCode,b.CurrencyCode,a.acno"

                    AddToLog("GetScrollReport-" & mintExceptionRep, strQuery)

                    rsRepData = OpenDataTable(strQuery, "", True)

                    ' If this exits, the temporary table is still dropped in Finally.
                    If rsRepData.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    modRepairs.m_Report.Database.Tables(0).SetDataSource(rsRepData)

                    ' These header settings are not wrapped in a Try, so a missing text object
                    ' raises through LANVOVEXError.
                    CType(modRepairs.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(modRepairs.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(modRepairs.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & "/" & terminalid
                    ' This title uses the maturity dates even when no maturity filter was added.
                    CType(modRepairs.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Bond Payment the period " & mvrstDepostiDate.ToString("dd/MM/yyyy") & " To " & mvrEndDepositDate.ToString("dd/MM/yyyy") & " Matured Between Period " & mvrStMatureDate.ToString("dd/MM/yyyy") & " To " & mvrEndMatureDate.ToString("dd/MM/yyyy") & ", Taken As On " & mWorkingDate.ToString("dd/MM/yyyy")

                    ' These two column captions are overwritten so the shared layout reads as
                    ' part-withdrawal date and amount.
                    CType(modRepairs.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Part With Dt."
                    CType(modRepairs.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("text3"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Part With Amt"
                End If
            End If
            ' Return takes the report reference before Finally sets modRepairs to Nothing, so the
            ' caller still receives the report.
            blndata = True
            Return modRepairs.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBondMaturityReport", g_modName, True)
        Finally
            ' An unset mTmpTable is Nothing, which VB compares equal to "", so only mode 3 drops a
            ' table here.
            If mTmpTable <> "" Then
                DropTableExist(mTmpTable, True)
            End If
            modRepairs = Nothing
        End Try
    End Function

#End Region

End Class
