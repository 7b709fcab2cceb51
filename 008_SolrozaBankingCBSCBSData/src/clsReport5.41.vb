' Builds Crystal report documents and one data table for banking listings by composing SQL text
' for either Oracle or SQL Server, chosen by DBType. The credit cash transfer report stages
' matching transactions in a per-call scratch table and reads it back for the main report. It
' fills a voucher sub-report from a second query and drops the scratch tables in Finally. The
' staff loan balance report runs one query into its report, and the FD interest method returns its
' rows directly. Each method rethrows failures through LANVOVEXError.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.OracleClient

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Imports System.Data.SqlClient
Imports System.Text

Partial Public Class clsReport5
	Inherits clsCommon

   

    ''' <summary>
    ''' Returns the loaded report 9183 filled with authorised transactions that pass the user,
    ''' amount, record, account, currency, Crdr, terminal, branch, department and (for monthly runs)
    ''' date filters. A SubVoucher sub-report gets same-period rows whose Crdr is the counterpart
    ''' code. Returns Nothing when the report file cannot be loaded or no main rows match; blndata
    ''' is set True only on success and otherwise left as the caller passed it.
    ''' </summary>
    Public Function GetCreditCashTransfer(ByRef blndata As Boolean, ByVal Fromuser As Integer, ByVal touser As Integer, ByVal DeptStatus As Integer, ByVal DeptSelection As Integer, ByVal DeptVal As Integer, ByVal DeptName As String, ByVal pFromCurrency As String, ByVal pToCurrency As String, ByVal mMonthly As Boolean, ByVal mSAmt As Decimal, ByVal mEAmt As Decimal, ByVal mSacno As Double, ByVal mEacno As Double, ByVal mSRec As Double, ByVal mERec As Double, ByVal mRepind As Short, ByVal mTerminal As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal mSDate As Date, ByVal mEDate As Date, ByVal Userid As String, ByVal TerminalId As Integer, ByVal Type As String, Optional ByVal mShowSecondDate As Boolean = False) As ReportDocument

        Dim strHedOff As String
        Dim strSQLCond As String
        Dim strCurrencyCond As String
        Dim strDeptCond As String
        Dim mRepTitle As String
        Dim ds As DataTable = New DataTable
        Dim DSSub As DataTable
        Dim dt As DataTable = New DataTable
        Dim objReport As New clsCallReport
        Dim strSQL As New StringBuilder
        strDeptCond = ""
        Dim TempTableName As String
        Dim SubMonthlyTempTable As String
        Dim Sqlquery As String
        Dim strtblName As String
        Dim strsql1 As New StringBuilder
        ' Crdr code for the sub-report query; it stays 0 unless Type is exactly "1,3" or "4,6"
        ' after trimming.
        Dim DrDr As Byte

        Try

            ' On Oracle the name is a real table, so a stale one with the same name is dropped
            ' before creation; on SQL Server the # prefix makes it a session-local temp table. The
            ' name mixes the clock time, a random number and the terminal id so concurrent runs
            ' are unlikely to collide.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                TempTableName = "TempCrCashTransfer" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                Call DropTableExist(TempTableName, True)
            Else
                TempTableName = "#TempCrCashTransfer" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
            End If

            ' A bound other than ALL (in any case) switches to a range filter, with both bounds
            ' uppercased, trimmed and their single quotes doubled; for example "inr" to "usd"
            ' gives between 'INR' and 'USD'. Otherwise a condition that is always true keeps the
            ' SQL shape the same.
            If UCase(pFromCurrency) <> "ALL" Or UCase(pToCurrency) <> "ALL" Then
                strCurrencyCond = " and  UPPER(a.Currencycode) between '" & pFromCurrency.ToUpper.Trim().Replace("'", "''") & "' and '" & pToCurrency.ToUpper.Trim().Replace("'", "''") & "'"
            Else
                strCurrencyCond = "and Upper(a.CurrencyCode) = Upper(a.CurrencyCode) "
            End If

            ' Daily reports read the day table. Monthly reports read one month table when both
            ' dates map to the same one, and otherwise the combined MonthlyTransactions table,
            ' which also decides how the sub-report is built below.
            If mMonthly = False Then
                strtblName = "dailytransactions"
            Else
                'Monthly 
                If GetTrnMonthTableName(mSDate, True) = GetTrnMonthTableName(mEDate, True) Then
                    strtblName = GetTrnMonthTableName(mSDate, True)
                Else
                    strtblName = "MonthlyTransactions"
                End If
            End If
            ' Everything below depends on this load succeeding; if it fails the function falls
            ' through and returns Nothing.
            If objReport.GetReport(9183, Enums.EnumClass.RptFileTypeEnum.CR, True) Then

                ' Both branches select the same columns; Oracle needs CREATE TABLE AS while SQL
                ' Server takes an INTO clause before FROM, so the statement is assembled twice.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                    strsql1.Length = 0
                    strsql1.Append("Create table " & TempTableName & " as select a.branchcode,a.acno as acn,p.basetype, a.actype as atype,p.alphacode as alpha,am.name, t.name as tname,a.tokenid,a.scrollid,")
                    strsql1.Append("a.auto as autono,a.vouchernumber,a.particulars,a.chequenumber")
                    ' With second dates on, trnDate and chequedate hold the RegionDateMst value
                    ' for the English date while TemTrnDate and TemChequeDate keep the originals,
                    ' so the report sees the same column names in both modes.
                    If mShowSecondDate = True Then
                        strsql1.Append(" , (Select RegionDate from RegionDateMst where Englishdate = a.trnDate) as trnDate,a.trnDate as TemTrnDate ")
                        strsql1.Append(" , (Select RegionDate from RegionDateMst where Englishdate = a.chequedate) as chequedate,a.chequedate as TemChequeDate ,")
                    Else
                        strsql1.Append(" , a.trnDate, a.chequedate ,a.trnDate as TemTrnDate, a.chequedate as TemChequeDate , ")
                    End If
                    
                    ' Department columns come from the BrnDept join only when DeptStatus is 1;
                    ' otherwise constant placeholders keep the column list identical for the
                    ' report.
                    If DeptStatus = 1 Then
                        strsql1.Append(" " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName, ")

                    Else
                        strsql1.Append(" " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName, ")

                    End If

                    strsql1.Append(" u2.AlphaCode as optr,u.AlphaCode as super,a.currencyAmount as amount,a.entrynode as node,p.basetype as base,a.depositnumber as Depno,a.crdr,a.CurrencyCode from " & strtblName & " a  Left outer Join Users u2 on a.operator = u2.Code Left outer Join Users u on a.supervisor = u.Code , accounts am,accounttype p,transactiontype t ")
                Else
                    strsql1.Length = 0
                    strsql1.Append("select a.branchcode,a.acno as acn,p.basetype, a.actype as atype,p.alphacode as alpha,am.name, t.name as tname,a.tokenid,a.scrollid,")
                    strsql1.Append("a.auto as autono,a.vouchernumber,a.particulars,a.chequenumber")
                    If mShowSecondDate = True Then
                        strsql1.Append(" , (Select RegionDate from RegionDateMst where Englishdate = a.trnDate) as trnDate,a.trnDate as TemTrnDate ")
                        strsql1.Append(" , (Select RegionDate from RegionDateMst where Englishdate = a.chequedate) as chequedate,a.chequedate as TemChequeDate ,")
                    Else
                        strsql1.Append(" , a.trnDate, a.chequedate ,a.trnDate as TemTrnDate, a.chequedate as TemChequeDate , ")
                    End If

                    If DeptStatus = 1 Then
                        strsql1.Append(" " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,BrnDept.code as DeptCode,BrnDept.descr as DeptName, ")

                    Else
                        strsql1.Append(" " & DeptStatus & " as DepartmentStatus," & DeptSelection & " as DepartmentSelection,0 as DeptCode,' ' as DeptName, ")

                    End If


                    strsql1.Append(" u2.AlphaCode as optr,u.AlphaCode as super,a.currencyAmount as amount,a.entrynode as node,p.basetype as base,a.depositnumber as Depno,a.crdr,a.CurrencyCode Into " & TempTableName & " from " & strtblName & " a  Left outer Join Users u2 on a.operator = u2.Code Left outer Join Users u on a.supervisor = u.Code , accounts am,accounttype p,transactiontype t ")
                End If

                ' These extra tables are tied to the rows only through strDeptCond, which is added
                ' under the same DeptStatus test.
                If DeptStatus = 1 Then
                    strsql1.Append(", branchdepartments BrnDept,users U1")

                End If

                ' Transaction types are limited to 1 through 25 and operators to the inclusive
                ' Fromuser to touser range.
                strsql1.Append(" where am.actype = p.code and p.currencyCode = am.currencycode and a.actype=p.code  and  am.acno = a.acno and  am.acno = a.acno and t.code = a.type and a.type<26 and a.type>0  and a.operator between " & Fromuser & " and " & touser & " ")

                strSQLCond = " and a.Currencyamount>=" & mSAmt & " and a.Currencyamount<=" & mEAmt & " and a.auto>=" & mSRec & " and a.auto<=" & mERec & " " & strCurrencyCond & " and a.acno between " & mSacno & " and " & mEacno
                ' strHedOff starts as Nothing, which VB concatenation treats as an empty string,
                ' so the title ends with " As On" and the working date.
                strHedOff = strHedOff & " As On " & mWorkingDate.ToString("dd/MM/yyyy")
                ' Type is stripped of everything except digits and commas before going into the IN
                ' list, so "4,6" yields Crdr in (4,6); a null Type becomes an empty list.
                strSQLCond = strSQLCond & " AND A.Crdr in (" & System.Text.RegularExpressions.Regex.Replace(If(Type, ""), "[^0-9,]", "") & ") And a.vouchertype <> " & 1038 & " "

                mRepTitle = "Credit Cash Transfer " & strHedOff
                ' Both replacements are case-sensitive and match the exact spellings used above,
                ' turning the selected column and the amount bounds into a.Amount instead of
                ' a.currencyAmount.
                strsql1 = strsql1.Replace("currencyAmount", "Amount")
                strSQLCond = Replace(strSQLCond, "Currencyamount", "Amount")

                ' Only rows with a null or zero status that are authorised are kept.
                strSQLCond = strSQLCond & " AND " & GetIsNullForSQL() & "(A.Status,0)=0 AND A.Authorised = 1"

                ' A terminal number below HOBRANCHCODE limits rows to that entry node; otherwise
                ' all nodes are included.
                If mTerminal < HOBRANCHCODE Then
                    strSQLCond = strSQLCond & " AND A.entryNode=" & CInt(mTerminal)
                End If


                ' Daily tables get no date filter here; monthly runs bound TrnDate by whichever of
                ' the start and end dates is not Date.MinValue.
                If mMonthly = True Then
                    If mSDate <> Date.MinValue Then strSQLCond = strSQLCond & " AND  A.TrnDate >= '" & GetDateStringForSQL(mSDate, False) & "'"
                    If mEDate <> Date.MinValue Then strSQLCond = strSQLCond & " AND  A.TrnDate <= '" & GetDateStringForSQL(mEDate, False) & "'"
                End If


                If mBranchCode <> HOBRANCHCODE Then
                    strSQLCond = strSQLCond & " and a.branchcode = " & mBranchCode
                End If

                ' The department filter ties the operator to a user row and that user's
                ' department; DeptSelection 1 further narrows it to department DeptVal.
                If DeptStatus = 1 Then
                    strDeptCond = strDeptCond & " and userdeptcode=BrnDept.Code  and U1.code = a.operator"
                    If DeptSelection = 1 Then

                        strDeptCond = strDeptCond & " and BrnDept.Code =" & DeptVal & ""

                    End If

                End If

                ' The ordering belongs to the staging statement; the read-back built below has no
                ' ORDER BY of its own.
                strsql1.Append(strSQLCond & strDeptCond)
                strsql1.Append(" order BY a.currencycode,AutoNo")
                ' The scratch table is created here and must exist before the main read further
                ' down.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                    Call ExecuteQuery(strsql1.ToString, True, 180)
                Else
                    Call ExecuteQuery(strsql1.ToString, False, 180)
                End If

                strsql1.Length = 0
                strsql1.Append(" Select * from " & TempTableName & " ")

                ' Maps the requested Crdr pair to the single Crdr code shown in the sub-report:
                ' "1,3" gives 6 and "4,6" gives 3; any other value leaves 0.
                If Type.Trim = "1,3" Then
                    DrDr = 6
                ElseIf Type.Trim = "4,6" Then
                    DrDr = 3
                End If


                ' For the combined monthly table the candidate rows are first copied into a second
                ' scratch table, named like the first and dropped beforehand on Oracle, and the
                ' sub-report query reads that table instead.
                If strtblName = "MonthlyTransactions" Then
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                        SubMonthlyTempTable = "SubMonthlyTempTable" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                        Call DropTableExist(SubMonthlyTempTable, True)
                    Else
                        SubMonthlyTempTable = "#SubMonthlyTempTable" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                    End If

                    If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                        Sqlquery = " Create table " & SubMonthlyTempTable & " as select * from " & strtblName & " a where  a.crdr = " & DrDr & "  and NVL(a.status,0)=0 and (A.type<27 or A.type is null)   and a.Authorised = 1 and a.TrnDate between '" & GetDateStringForSQL(mSDate, False) & "' and '" & GetDateStringForSQL(mEDate, False) & "' And a.vouchertype <> " & 1038 & " "
                    Else
                        Sqlquery = " select * into " & SubMonthlyTempTable & " from " & strtblName & " a where  a.crdr = " & DrDr & "  and IsNull(a.status,0)=0 and (A.type<27 or A.type is null)   and a.Authorised = 1 and a.TrnDate between '" & GetDateStringForSQL(mSDate, False) & "' and '" & GetDateStringForSQL(mEDate, False) & "' And a.vouchertype <> " & 1038 & " "
                    End If

                    If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                        Call ExecuteQuery(Sqlquery, True, 180)
                    Else
                        Call ExecuteQuery(Sqlquery, False, 180)
                    End If
                    ' The sub-report repeats the Crdr, status, type, authorised and date filters,
                    ' adds branch and account names, and skips accounts with status 9.
                    strSQL.Length = 0
                    strSQL.Append("  select m.Auto,  m.ScrollId,m.Amount,m.Crdr,m.BranchCode,b.Name,m.acno,a.Name as AcName    from " & SubMonthlyTempTable & "  m, BranchMaster b ,Accounts a where     m.crdr  = " & DrDr & "    and " & GetIsNullForSQL() & "(m.status,0)=0 and (m.type<27 or m.type is null)     and  m.Authorised = 1    and m.BranchCode = b.Code and a.Acno = m.acno and a.status <> 9    and m.TrnDate between '" & GetDateStringForSQL(mSDate, False) & "' and '" & GetDateStringForSQL(mEDate, False) & "'  ")
                Else
                    strSQL.Length = 0
                    strSQL.Append("  select m.Auto,   m.ScrollId,m.Amount,m.Crdr,m.BranchCode,b.Name,m.acno,a.Name as AcName    from " & strtblName & "  m,BranchMaster b ,Accounts a where     m.crdr =  " & DrDr & "   and " & GetIsNullForSQL() & "(m.status,0)=0 and (m.type<27 or m.type is null)     and m.Authorised = 1    and m.BranchCode = b.Code and a.Acno = m.acno and a.status <> 9     and m.TrnDate between '" & GetDateStringForSQL(mSDate, False) & "' and '" & GetDateStringForSQL(mEDate, False) & "'   and " & GetIsNullForSQL() & "(m.status,0)=0 and (m.type<27 or m.type is null)   and m.Authorised = 1  And m.vouchertype <> " & 1038 & " ")
                    strSQL = strSQL.Replace("a.CurrencyCode", "m.CurrencyCode")
                End If

                If mMonthly = True Then
                    If mSDate <> Date.MinValue Then strSQL.Append(" AND  m.TrnDate >= '" & GetDateStringForSQL(mSDate, False) & "'")
                    If mEDate <> Date.MinValue Then strSQL.Append(" AND  m.TrnDate <= '" & GetDateStringForSQL(mEDate, False) & "'")
                End If


                If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                    DSSub = OpenDataTable(strSQL.ToString, "", True)
                Else
                    DSSub = OpenDataTable(strSQL.ToString, "", False)
                End If

                Call AddToLog("GetCreditCashTransfer", strsql1.ToString)
                ' The main rows come from the scratch table built above.
                dt = OpenDataTable(strsql1.ToString, "", True)

                ' With no rows the function returns Nothing without setting blndata; Finally still
                ' drops the scratch tables.
                If dt.Rows.Count <= 0 Then

                    GetCreditCashTransfer = Nothing

                    Exit Function

                End If

                ' Header texts are set on objects in the second report area's first section,
                ' looked up by name, so a renamed object in the report file makes these lookups
                ' fail.
                CType(objReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbk"), TextObject).Text = gStrRepHeader

                CType(objReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuser"), TextObject).Text = "User ID : " & Userid & "/" & TerminalId
                CType(objReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text24"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                ' With second dates on, the title shows the region date strings of the start and
                ' end dates; otherwise it shows mRepTitle followed by the working date.
                If mShowSecondDate Then
                    CType(objReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = " Credit Cash Transfer " & " From Date " & GetRegionDateString(mSDate, True, 1, "", True) & " To Date : " & GetRegionDateString(mEDate, True, 1, "", True)
                Else
                    CType(objReport.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = mRepTitle & ", Taken As on " & mWorkingDate.ToString("dd/MM/yyyy")
                End If

                ' The sub-report data is bound to the first table of SubVoucher.rpt and the main
                ' rows to the main report's first table before the document is returned.
                objReport.m_Report.Subreports("SubVoucher.rpt").Database.Tables(0).SetDataSource(DSSub)

                objReport.m_Report.Database.Tables(0).SetDataSource(dt)
                blndata = True
                GetCreditCashTransfer = objReport.m_Report

            End If

        Catch ex As Exception

            ' The wrapped error is rethrown, so callers get an exception rather than Nothing.
            Throw LANVOVEXError(ex, "GetCreditCashTransfer", g_modName, True)    '<ERROR TRAP>

        Finally

            ' Scratch tables are dropped on every exit path, including the early return for no
            ' rows.
            If TempTableName.Trim() <> "" Then
                Call DropTableExist(TempTableName, True)
            End If
            Call DropTableExist(SubMonthlyTempTable, True)
            objReport = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Loads report 9189 and lists accounts in the inclusive pFAcno to PTAcno range whose master
    ''' row has InterestIndDr 1, with status not 9 and authorised null or 0, showing accumulated
    ''' interest and clear balance. Returns Nothing with blnData False when no rows match, and
    ''' Nothing with blnData unchanged when the report cannot be loaded.
    ''' </summary>
    Public Function GetStaffLoanBal(ByRef blnData As Boolean, ByVal pFAcno As Double, ByVal PTAcno As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim strSQL As String
        Dim dt As New DataTable
        Dim objReport As New clsCallReport

        Try

            If objReport.GetReport(9189, Enums.EnumClass.RptFileTypeEnum.CR, True) Then
                strSQL = " select   a.acno ,a.Name,am.AccumulatedInt,am.ClearBalance   from Accounts a,AccountMaster am where a.acno = am.acno and " & GetIsNullForSQL() & "(a.status,0) <> 9 and " & GetIsNullForSQL() & "(a.authorised,0) = 0   and a.acno between " & pFAcno & " and " & PTAcno & "  and am.InterestIndDr = 1 Order by a.acno  "
                Call AddToLog("GetStaffLoanBal", strSQL)
                dt = OpenDataTable(strSQL, "", True)

                If dt.Rows.Count = 0 Then
                    blnData = False
                    GetStaffLoanBal = Nothing
                    Exit Function
                End If


                objReport.m_Report.Database.Tables(0).SetDataSource(dt)

                ' The date is appended by VB's default string conversion, so its format follows
                ' the current culture rather than the fixed dd/MM/yyyy used in the other report.
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRep"), TextObject).Text = "Staff Loan A/c Balance Listing:  As on date " & mworkingdate
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                CType(objReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = userid & " / " & terminalid
                blnData = True
                GetStaffLoanBal = objReport.m_Report
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStaffLoanBal", g_modName, True)    '<ERROR TRAP>
        End Try

    End Function

    ''' <summary>
    ''' Returns TDSlabWiseIntCalc rows for accounts in pFAcno to pTAcno whose TrnDate falls between
    ''' the two dates. The name of the account matched on i.acno is returned as PayToName, with type
    ''' details from left joins, so rows without a matching account still appear with null names.
    ''' pFDate and pTDate are converted with CDate, so they must hold a date or a string CDate can
    ''' read.
    ''' </summary>
    Public Function GetFDInterestCalc(ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal pFDate As Object, ByVal pTDate As Object, Optional ByVal mCheckActype As Boolean = False, Optional ByVal mStActype As Integer = 0, Optional ByVal mEnAcType As Integer = 0) As DataTable
        Dim strsql As String
        Try
            strsql = " select  i.AcNo, i.Acname,i.DepositNumber,i.ReceiptNo,i.FromDate,ToDate,i.DepositAmount,  i.RateOfInt,i.PeriodinDays,i.InterestAmount,i.TDS,i.PayToAcno, a.name as PayToName,i.AcType,i.Alphacode,i.InterestAmt,at.alphacode as FDAlphacode,a.currencycode,at.accountname AcTypeName  ,i.Partwithdrawal from TDSlabWiseIntCalc i  left outer join accounts a on i.acno = a.acno left outer join accounttype at on a.actype=at.code and a.currencycode=at.currencycode  where i.acno between " & pFAcno & " and " & pTAcno & "  and i.TrnDate between '" & GetDateStringForSQL(CDate(pFDate), False) & "' and '" & GetDateStringForSQL(CDate(pTDate), False) & "' "
            ' When mCheckActype is True the rows are also limited to account types mStActype to
            ' mEnAcType inclusive; the zero defaults only matter if the flag is set.
            If mCheckActype Then
                strsql = strsql & " and i.actype between " & mStActype & " and " & mEnAcType
            End If
            GetFDInterestCalc = OpenDataTable(strsql, "", True)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetFDInterestCalc", g_modName, True)    '<ERROR TRAP>
        End Try
    End Function
End Class
