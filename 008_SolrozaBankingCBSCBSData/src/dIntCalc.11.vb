' Builds SQL text for loan repayment schedules, account masters, receivable products and monthly
' transactions, and runs it through the data helpers ExecuteQuery, OpenDataTable and ExecuteScalar
' to feed and record interest and penal-interest calculations. Each method stands alone: it
' concatenates its arguments into a query, uses GetIsNullForSQL, GetDateStringForSQL or
' SQLDATEFORMAT to fit the database's syntax, and rethrows any failure through LANVOVEXError with
' the module name. The Get and sGetRs methods return rows or totals for a caller to compute on,
' and the Update methods write the results back. The only state used across calls is the database
' type and table name, and several methods branch on DBType to choose Oracle or SQL Server syntax.
Option Strict Off
Option Explicit On

Imports System.Text
Imports Microsoft.VisualBasic.Compatibility

Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums


Partial Public Class dIntCalc

    Inherits DataCommon
#Region " Functions Declarations "
#Region "Page Var Declarations"

    '
    'Table Refferd in the Page
    '
#End Region

    ' Page Public Functions

    Public Sub UpdateLoanIntApplyAmt(ByVal pdblAcNo As Double, ByVal intSrNo As Integer, ByVal decIntApplyAmt As Decimal)
        Dim strSql As New StringBuilder
        Try
            With strSql
                ' Adds decIntApplyAmt onto the stored IntAppAmt, with null counted as 0, so
                ' repeated calls accumulate. For example, a null value plus 150.25 stores 150.25,
                ' and a later call with 50 makes it 200.25. Only the row matching both the account
                ' number and the serial number changes.
                .Append("Update loanrepaymentsschedule set IntAppAmt=" & GetIsNullForSQL() & "(IntAppAmt,0) + " & decIntApplyAmt & " where acno =" & pdblAcNo & " and serialno=" & intSrNo)
            End With
            ExecuteQuery(strSql.ToString, True)

        Catch ex As Exception
            ' The original exception is wrapped with the method and module names before it reaches
            ' the caller.
            Throw LANVOVEXError(ex, "UpdateLoanIntApplyAmt", gModuleName)
        Finally
            strSql = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Returns every unpaid instalment due on or before the working date for one account, oldest
    ''' first, so a caller can walk overdue instalments in order. Each row also carries the loan's
    ''' last penal calculation date and the account opening date. Because the three tables are
    ''' inner-joined, an account missing its LoanDetails or accounts row yields no rows.
    ''' </summary>
    Public Function GetLoanRepayForPenal(ByVal dblacno As Double, ByVal dtWorkingdate As Date) As DataTable
        Dim strSQL As String
        Try
            strSQL = "select LR.*,LD.LastPenalcalcdate ,a.OpeningDate from LoanRepaymentsSchedule LR ,LoanDetails LD ,accounts a where LD.acno = LR.acno and LD.acno=a.acno and LR.acno =a.acno and LR.Acno = " & dblacno & " and "
            strSQL = strSQL & " LR.PaymentDate is null  and LR.InstalmentDate <= '" & GetDateStringForSQL(dtWorkingdate, False) & "' order by InstalmentDate"
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanRepayForPenal", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Selects the same unpaid, due instalments as GetLoanRepayForPenal, but joins accountmaster
    ''' for Clearbalance instead of LoanDetails. Any last penal date therefore comes from the
    ''' schedule rows themselves, which UpdatePenalIntDtFORBMA stamps one serial number at a time.
    ''' </summary>
    Public Function GetLoanRepayForPenalFORBMA(ByVal dblacno As Double, ByVal dtWorkingdate As Date) As DataTable
        Dim strSQL As String
        Try
            strSQL = "select LR.*,a.Clearbalance from LoanRepaymentsSchedule LR ,accountmaster a where LR.acno=a.acno and LR.Acno = " & dblacno & " and "
            strSQL = strSQL & " LR.PaymentDate is null  and LR.InstalmentDate <= '" & GetDateStringForSQL(dtWorkingdate, False) & "' order by InstalmentDate"
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanRepayForPenal", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Performs exactly one of two updates. When blnIntApply is True, it only stamps the loan's
    ''' last penal calculation date and ignores decPenalInt. Otherwise it overwrites
    ''' accountmaster.penalinterest with decPenalInt, without adding to it, and ignores the date.
    ''' </summary>
    Public Sub UpdatePenalInt(ByVal pdblAcNo As Double, ByVal decPenalInt As Decimal, ByVal dtPenalAppDate As Date, ByVal blnIntApply As Boolean)
        Dim strSql As New StringBuilder
        Try
            If blnIntApply Then
                With strSql
                    ' A fresh builder is assigned, so the statement sent to ExecuteQuery holds
                    ' only the chosen update.
                    strSql = New StringBuilder
                    strSql.Append("Update loandetails  set  lastpenalcalcdate='" & GetDateStringForSQL(dtPenalAppDate, False) & "' where acno =" & pdblAcNo)
                End With
            Else
                With strSql
                    strSql = New StringBuilder
                    strSql.Append("Update accountmaster set penalinterest=" & decPenalInt & " where acno =" & pdblAcNo)
                End With
            End If
            ExecuteQuery(strSql.ToString, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoanIntApplyAmt", gModuleName)
        Finally
            strSql = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites the account's penalinterest with decPenalInt, matching the False branch of
    ''' UpdatePenalInt. The value replaces the stored amount rather than adding to it.
    ''' </summary>
    Public Sub UpdatePenalIntFORBMA(ByVal pdblAcNo As Double, ByVal decPenalInt As Decimal)
        Dim strSql As String
        Try

            strSql = "Update accountmaster set penalinterest=" & decPenalInt & " where acno =" & pdblAcNo
            ExecuteQuery(strSql, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePenalIntFORBMA", gModuleName)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Stamps the penal calculation date on a single schedule row, found by account number and
    ''' serial number. UpdatePenalInt stamps the date on loandetails for the whole account instead.
    ''' </summary>
    Public Sub UpdatePenalIntDtFORBMA(ByVal pdblAcNo As Double, ByVal intSrNo As Integer, ByVal dtPenalAppDate As Date)
        Dim strSql As String
        Try

            strSql = "Update loanrepaymentsschedule set lastpenalcalcdate='" & GetDateStringForSQL(dtPenalAppDate, False) & "' where acno =" & pdblAcNo & " and serialno=" & intSrNo
            ExecuteQuery(strSql, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdatePenalIntFORBMA", gModuleName)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns one schedule row to drive debit-interest calculation. With blnInstalmentDate True,
    ''' it takes the unpaid instalment with the lowest serial number. If none remains, it falls back
    ''' to serial 1, provided that instalment falls no later than 30 days after the working date;
    ''' otherwise the table is empty. With blnInstalmentDate False, it takes the first instalment in
    ''' the half-open month starting at the working date. For example, 15 Mar covers instalments
    ''' from 15 Mar up to, but not including, 15 Apr.
    ''' </summary>
    Public Function GetLoanRepaymentForDrIntCalc(ByVal dblAcno As Double, ByVal dtWorkingDate As Date, ByVal blnInstalmentDate As Boolean) As DataTable
        Dim dt As DataTable
        Dim strSQL As String
        Try
            ' For a DBType other than Oracle or SQLServer, neither case runs, dt is never
            ' assigned, and Nothing is returned.
            Select Case DBType

                Case EnumClass.DataBaseTypeEnum.Oracle
                    If blnInstalmentDate Then
                        ' Oracle has no TOP, so rownum < 2 limits the result to a single row.
                        strSQL = "select * from loanrepaymentsschedule where acno =" & dblAcno & " and PaymentDate is null and rownum < 2 order by SerialNo "
                    Else
                        strSQL = "select * from loanrepaymentsschedule where acno =" & dblAcno & " and instalmentdate >= '" & GetDateStringForSQL(dtWorkingDate, False) & "' and instalmentdate < '" & GetDateStringForSQL(dtWorkingDate.AddMonths(1), False) & "' and rownum < 2 order by instalmentdate"
                    End If
                    dt = OpenDataTable(strSQL, "", True)
                    If blnInstalmentDate Then
                        If dt.Rows.Count = 0 Then
                            ' Worked case: with a working date of 1 Jan, a serial-1 instalment
                            ' dated 25 Jan qualifies because it is on or before 31 Jan, while one
                            ' dated 5 Feb does not. Any earlier date also qualifies.
                            strSQL = "select  * from loanrepaymentsschedule where acno =" & dblAcno & " and serialno = 1 And instalmentdate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, 30, dtWorkingDate), False) & "' and rownum < 2 "
                            dt = OpenDataTable(strSQL, "", True)
                        End If
                    End If

                Case EnumClass.DataBaseTypeEnum.SQLServer
                    If blnInstalmentDate Then
                        ' Same selection rules as the Oracle branch, with TOP 1 limiting the
                        ' result to one row.
                        strSQL = "select  top 1 * from loanrepaymentsschedule where acno =" & dblAcno & " and PaymentDate is null order by SerialNo "
                    Else
                        strSQL = "select top 1 * from loanrepaymentsschedule where acno =" & dblAcno & " and instalmentdate >= '" & GetDateStringForSQL(dtWorkingDate, False) & "' and instalmentdate < '" & GetDateStringForSQL(dtWorkingDate.AddMonths(1), False) & "' order by instalmentdate"
                    End If
                    dt = OpenDataTable(strSQL, "", True)
                    If blnInstalmentDate Then
                        If dt.Rows.Count = 0 Then
                            strSQL = "select  top 1 * from loanrepaymentsschedule where acno =" & dblAcno & " and serialno = 1 And instalmentdate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, 30, dtWorkingDate), False) & "'"
                            dt = OpenDataTable(strSQL, "", True)
                        End If
                    End If
            End Select
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanRepaymentForDrIntCalc", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Adds the five receivable components from the ReceivableProduct row whose year and quarter
    ''' start and end dates match exactly. bytQuarterNumber plays no part in the query. When no row
    ''' matches, ExecuteScalar gives Nothing and 0 is returned.
    ''' </summary>
    Public Function getReceivableProductForAcno(ByVal dblAcno As Double, ByVal bytQuarterNumber As Byte, ByVal intYear As Integer, ByVal dtQutStDate As Date, ByVal dtQutEndDate As Date) As Decimal
        Dim strSQL As String
        Dim objData As Object
        Try
            strSQL = "select InterestInd7 + InterestInd7Penal + UnrecoverCharg + InsuranceChg + NPAInterest  as ReceivableProduct from ReceivableProduct where acno =" & dblAcno & " and IntYear=" & intYear & " and QuarterStDate='" & GetDateStringForSQL(dtQutStDate, False) & "' and QuarterEndDate='" & GetDateStringForSQL(dtQutEndDate, False) & "'"
            objData = ExecuteScalar(strSQL, True)
            If IsNothing(objData) Then
                Return 0
            Else
                Return CDec(objData)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getReceivableProductForAcno", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Selects accounts within inclusive ranges of branch, account number and account type. Each
    ''' row carries the product code and the last credit and debit interest application dates, and
    ''' rows are ordered by type and then account number. Accounts with status 9 are left out, while
    ''' a null status counts as 0 and is kept.
    ''' </summary>
    Public Function sGetRsForIntCalCFA(ByVal pFromBr As Integer, ByVal pToBr As Integer, ByVal pFromAcNo As Double, ByVal pToAcNo As Double, ByVal pFrAcType As Short, ByVal pToAcType As Short) As DataTable
        Dim strSQL As String
        Try
            strSQL = " Select a.*,b.productcode,am.crinterestappldate,am.drinterestappldate from " & _
            "accounts a,accounttypebranchparameters b,accountmaster am " & _
            "where a.acno=am.acno and a.actype = b.code and a.currencycode=b.currencycode " & _
            "and a.branchcode = b.branchcode and a.branchcode between " & pFromBr & " and " & pToBr & _
            " and a.acno between " & pFromAcNo & " and " & pToAcNo & _
            " and a.AcType between " & CStr(pFrAcType) & " and " & CStr(pToAcType) & ""
            strSQL = strSQL & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "

            strSQL = strSQL & " order by a.AcType,a.acno "
            ' The result table takes the name held in TableName.
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sGetRsForIntCalCFA", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' mAcType is placed as-is inside IN (...), so it must already be a SQL list such as "101,102".
    ''' Unlike sGetRsForIntCalCFA, this method has no account-number range. It also drops accounts
    ''' whose debit interest indicator is 9.
    ''' </summary>
    Public Function sGetRsForCFAIntCal(ByVal pFromBr As Integer, ByVal pToBr As Integer, ByVal mAcType As String) As DataTable
        Dim strSQL As String
        Try
            strSQL = " Select a.*,b.productcode,am.crinterestappldate,am.drinterestappldate from " & _
            "accounts a,accounttypebranchparameters b,accountmaster am " & _
            "where a.acno=am.acno and a.actype = b.code and a.currencycode=b.currencycode " & _
            "and a.branchcode = b.branchcode and a.branchcode between " & pFromBr & " and " & pToBr & _
            " and a.AcType in (" & mAcType & ")"
            strSQL = strSQL & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
            strSQL = strSQL & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 "
            strSQL = strSQL & " order by a.AcType,a.acno "
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sGetRsForCFAIntCal", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Filters on the part of the mapped old account number before its first hyphen, upper-cased;
    ''' for example, "sb-00123" gives "SB". mAcType must therefore hold quoted upper-case codes such
    ''' as 'SB','CA'. mIsBorrowing selects either borrower-type products or accounts that have a
    ''' borrower account type. SUBSTRING and CHARINDEX are SQL Server functions.
    ''' </summary>
    Public Function sGetRsForCFAIntCalSubtype(ByVal pFromBr As Integer, ByVal pToBr As Integer, ByVal mAcType As String, ByVal mIsBorrowing As Boolean) As DataTable
        Dim strSQL As String
        Try
            strSQL = " Select a.*,b.productcode,am.crinterestappldate,am.drinterestappldate from " & _
            "accounts a,accounttypebranchparameters b,accountmaster am,accountmapping ap,accounttype t " & _
            " where a.acno=am.acno and a.actype = b.code and a.currencycode=b.currencycode" & _
            " and a.branchcode = b.branchcode and a.acno=ap.acno and a.branchcode between " & pFromBr & " and " & pToBr
            strSQL = strSQL & " and t.code = a.actype and t.code = b.code and t.currencycode = a.currencycode "
            strSQL = strSQL & " and upper(Substring(ap.OldAcNo,1,charindex('-',ap.OldAcNo)-1)) in(" & mAcType & ") "
            If mIsBorrowing = True Then
                strSQL = strSQL & " and ISBORROWERTYPE = 1 "
            Else
                strSQL = strSQL & " and borroweractype is not null "
            End If
            strSQL = strSQL & " and " & GetIsNullForSQL() & "(a.status,0) <> 9 "
            strSQL = strSQL & " and " & GetIsNullForSQL() & "(am.interestinddr,0)  <> 9 "
            strSQL = strSQL & " order by a.AcType,a.acno "
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "sGetRsForCFAIntCalSubtype", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Copies monthly transactions into a new table named vTblName. Only authorised transactions
    ''' with status 0 or null, a non-null value date inside [pFromDt, pToDt] that differs from the
    ''' transaction date, and an account type in the given range are copied. Oracle uses CREATE
    ''' TABLE ... AS SELECT, and SQL Server uses SELECT ... INTO. Both forms create the table, so a
    ''' table with that name must not already exist. The method returns whatever ExecuteQuery
    ''' returns.
    ''' </summary>
    Public Function GenerateTempTableForValueDate(ByVal pFromDt As Date, ByVal pToDt As Date, ByVal vTblName As String, ByVal pStAcType As Integer, ByVal pEndAcType As Integer) As Integer
        Dim strQuery As String
        Try
            strQuery = ""
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Dates are formatted with usCulture, so the literal does not change with the
                ' current culture.
                strQuery = " Create table " & vTblName & " as Select acno,branchcode,crdr,amount,valuedate," & _
                "trndate,authorised,status from monthlytransactions where valuedate between '" & pFromDt.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & pToDt.ToString(SQLDATEFORMAT(False), usCulture) & "' and valuedate <> trndate and " & _
                "valuedate is not null and authorised=1 and " & GetIsNullForSQL() & "(status,0)=0 and actype between " & pStAcType & " and " & pEndAcType
                Return ExecuteQuery(strQuery, True)
            Else
                strQuery = " Select acno,branchcode,crdr,amount,valuedate," & _
                "trndate,authorised,status into " & vTblName & " from monthlytransactions where valuedate between '" & pFromDt.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & pToDt.ToString(SQLDATEFORMAT(False), usCulture) & "' and valuedate <> trndate and " & _
                "valuedate is not null and authorised=1 and " & GetIsNullForSQL() & "(status,0)=0 and actype between " & pStAcType & " and " & pEndAcType
                ' This call passes only the query, without the second argument used in the Oracle
                ' branch.
                Return ExecuteQuery(strQuery)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateTempTableForValueDate", gModuleName)
        End Try
    End Function

    Public Function getInterestAmountForAB(ByVal dblacno As Double, ByVal dtWorkingDate As Date) As Decimal
        Dim strSQL As String
        Dim objData As Object
        Try
            ' Sums the interest still to be applied on unpaid instalments due strictly before the
            ' working date, treating nulls as 0. For example, rows with interest 100 and IntAppAmt
            ' 40, and interest 80 with IntAppAmt null, give 60 + 80 = 140. The isnull function is
            ' written directly rather than taken from GetIsNullForSQL.
            strSQL = "select sum(isnull(interest,0) -isnull(IntAppAmt,0)) as interest from LoanRepaymentsSchedule where Acno=" & dblacno & " and InstalmentDate < '" & dtWorkingDate.ToString(SQLDATEFORMAT(False)) & "' and PaymentDate is null"
            objData = ExecuteScalar(strSQL, True)
            ' SUM over no matching rows yields DBNull, so both Nothing and DBNull map to 0.
            If IsNothing(objData) Then
                Return 0
            ElseIf IsDBNull(objData) Then
                Return 0
            Else
                Return CDec(objData)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getInterestAmountForAB", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    Public Function getLastPayInstDate(ByVal dblacno As Double, ByVal dtWorkingDate As Date) As Date
        Dim strSQL As String
        Dim objData As Object
        Try
            ' Finds the latest paid instalment dated before the working date.
            strSQL = "select MAX(InstalmentDate) as interest from LoanRepaymentsSchedule where Acno=" & dblacno & " and InstalmentDate < '" & dtWorkingDate.ToString(SQLDATEFORMAT(False)) & "' and PaymentDate is not null"
            objData = ExecuteScalar(strSQL, True)
            ' When no paid instalment exists, the query falls back to the account's earliest
            ' instalment date. IsDateNull decides whether the first result counts as empty.
            If IsNothing(objData) Then
                strSQL = "select min(InstalmentDate) as InstalmentDate from LoanRepaymentsSchedule where Acno=" & dblacno
                objData = ExecuteScalar(strSQL, True)
            ElseIf IsDateNull(objData) Then
                strSQL = "select min(InstalmentDate) as InstalmentDate from LoanRepaymentsSchedule where Acno=" & dblacno
                objData = ExecuteScalar(strSQL, True)
            End If
            ' An account with no schedule rows gives DBNull from MIN, and Date.MinValue is
            ' returned.
            If IsDBNull(objData) Then Return Date.MinValue
            ' With Option Strict Off, the object is converted implicitly to Date on return.
            Return objData
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getLastPayInstDate", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Reads the same ReceivableProduct row as getReceivableProductForAcno, but returns each
    ''' component as its own column plus dailyrecproduct with null shown as 0. A caller can then
    ''' handle each null separately. The table is empty when no row matches, and bytQuarterNumber is
    ''' not used.
    ''' </summary>
    Public Function getReceivableProductForAcnoNew(ByVal dblAcno As Double, ByVal bytQuarterNumber As Byte, ByVal intYear As Integer, ByVal dtQutStDate As Date, ByVal dtQutEndDate As Date) As DataTable
        Dim strSQL As String
        Try
            strSQL = "select InterestInd7 , InterestInd7Penal , UnrecoverCharg , InsuranceChg , NPAInterest,"

            strSQL = strSQL & GetIsNullForSQL() & "(dailyrecproduct,0) as dailyrecproduct "
            strSQL = strSQL & " from ReceivableProduct where acno =" & dblAcno & " and IntYear=" & intYear & " and QuarterStDate='" & GetDateStringForSQL(dtQutStDate, False) & "' and QuarterEndDate='" & GetDateStringForSQL(dtQutEndDate, False) & "'"
            Return OpenDataTable(strSQL, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getReceivableProductForAcnoNew", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the latest instalment date on the whole schedule, paid or not. An account with no
    ''' rows gives DBNull from MAX, which becomes Date.MinValue.
    ''' </summary>
    Public Function GetMaxInstDateForAc(ByVal dblacno As Double) As Date
        Dim strSQL As String
        Dim objData As Object
        Try
            strSQL = "select MAX(InstalmentDate) as InstalmentDate from LoanRepaymentsSchedule where Acno=" & dblacno
            objData = ExecuteScalar(strSQL, True)
            If IsDBNull(objData) Then
                GetMaxInstDateForAc = Date.MinValue
            Else
                GetMaxInstDateForAc = objData
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMaxInstDateForAc", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function


    Public Function GetLoanRepayForPenalForEMI(ByVal dblacno As Double, ByVal dtWorkingdate As Date) As DataTable
        Dim strSQL As String
        Try
            ' BalanceAmt is the instalment amount minus the amount credited so far, with null
            ' credit counted as 0. For example, 1000 with 400 credited gives 600.
            strSQL = "select amount-" & GetIsNullForSQL() & "(creditamount,0) as BalanceAmt,LR.*,a.OpeningDate from LoanRepaymentsSchedule LR ,LoanDetails LD ,accounts a where LD.acno = LR.acno and LD.acno=a.acno and LR.acno =a.acno and LR.Acno = " & dblacno & " and "
            ' Instalments whose amount equals the credited amount are left out, along with paid
            ' instalments and those due after the working date.
            strSQL = strSQL & " lr.Amount <>  lr.creditamount  and  LR.PaymentDate is null  and LR.InstalmentDate <= '" & GetDateStringForSQL(dtWorkingdate, False) & "' order by InstalmentDate"
            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanRepayForPenalForEMI", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Loads interest fields for accounts that are on EMI-based account types with installment type
    ''' 0 and have an instalment dated after pLastWorkDate and on or before pWorkingDate. At least
    ''' one of debit interest or penal interest must be non-zero. The schedule is joined without
    ''' grouping, so one row is returned per matching instalment. If both dates are left at their
    ''' default of 1 Jan 0001, the window is empty and no rows come back.
    ''' </summary>
    Public Function gDataTableForAcMstIntApplForEMI(ByVal pFromAcno As Double, ByVal pToAcno As Double, ByVal pBrCode As Integer, ByVal pAcType As Short, ByVal pCurrencyCode As String, Optional ByVal pLastWorkDate As Date = #12:00:00 AM#, Optional ByVal pWorkingDate As Date = #12:00:00 AM#, Optional ByVal mTmpTable As String = "") As DataTable
        Dim strSQLBuilder As New StringBuilder
        Dim strSQLExclBuilder As New StringBuilder
        Try
            strSQLBuilder.Append("select a.branchcode,a.acno,a.name,a.basetype,a.currencycode,am.interestinddr,am.drinterestappldate, " &
                                 "am.drinterest,am.interestindcr,am.crinterestappldate,am.crinterest,am.penalinterest, " &
                                 "am.agclginterestappldate,am.agclginterest,am.accumulatedint,am.intcalcstdate,am.taxondrint, " &
                                 "am.interestindpenal,am.interestindfldsiq,am.fldsiqinterest,am.interestind7,am.taxoncrint, " &
                                 "am.intfromdate,am.inttodate,am.npacode,am.npadate,am.npa,am.npainterest, " &
                                 " am.PenalOnNPA,am.PenalInterestInd7,")
            strSQLBuilder.Append("am.silentinterest from accounts a,accountmaster am ,loanrepaymentsschedule ls,accounttype t,loandetails l  " &
                                 " where a.acno = am.acno  and  a.acno =ls.acno and am.acno =ls.acno and t.code = a.actype and t.currencycode =a.currencycode and a.acno = l.acno and l.installmenttype = 0 and t.IntOnEMIBasis = 1 and " &
                                 " ls.instalmentdate > '" & pLastWorkDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and " &
                                 " ls.instalmentdate <='" & pWorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "'  and " & GetIsNullForSQL() & "(a.status,0)<>9 ")

            strSQLBuilder.Append(" and ((am.drinterest is not null and am.drinterest <> 0)  or  (am.penalinterest is not null and am.penalinterest <> 0)) ")

            ' A branch code or account type of 0 or less applies no filter.
            If pBrCode > 0 Then strSQLBuilder.Append(" and a.branchcode = " & pBrCode)
            If pAcType > 0 Then strSQLBuilder.Append(" and a.actype=" & pAcType)
            ' The account range is used only when both bounds are positive. Otherwise a non-blank
            ' mTmpTable, which must have an acno column, limits the accounts. With neither, all
            ' accounts are considered.
            If pFromAcno > 0 And pToAcno > 0 Then
                strSQLBuilder.Append(" and a.acno between " & pFromAcno & " and " & pToAcno)
            ElseIf mTmpTable.Trim() <> "" Then
                strSQLBuilder.Append(" and a.acno in (select acno from " & mTmpTable & ")")
            End If
            ' The currency is compared upper-case on both sides, and embedded quotes are doubled.
            If pCurrencyCode <> "" Then strSQLBuilder.Append(" and upper(a.currencycode)='" & pCurrencyCode.ToUpper().Replace("'", "''") & "'")

            strSQLBuilder.Append(" and " & GetIsNullForSQL() & "(am.interestinddr,0) <> 9 ")

            strSQLBuilder.Append(" order by a.acno")
            Return OpenDataTable(strSQLBuilder.ToString, "AccountMaster", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "gDataTableForAcMstIntAppl", gModuleName)
        Finally
            strSQLBuilder.Length = 0
            strSQLBuilder = Nothing
            strSQLExclBuilder.Length = 0
            strSQLExclBuilder = Nothing
        End Try
    End Function
#End Region
End Class
