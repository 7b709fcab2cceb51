' Builds account-specific SQL against the account master, balance and transaction tables, runs it
' through OpenDataTable and returns either the resulting DataTable or values pulled from its first
' row into ByRef arguments. FindSBCATODInt picks one of several queries from the database type and
' three flags, then reads clear balance and pending clearing. The other four methods return raw
' rows for one account in a date window. Each method renders its dates with SQLDATEFORMAT and
' usCulture and wraps any exception in LANVOVEXError before rethrowing, relying on inherited
' members such as DBType, dbHelper and TableName.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports iCBSEnums.EnumInt.eValueDtTrn
Imports iCBSEnums.enumCommon

Imports Solroza.Banking.CBS.Enums
Imports VB = Microsoft.VisualBasic
Partial Public Class dIntCalc
    Inherits DataCommon

#Region "Constats / Enums"
#End Region

#Region "Methods"
    Public Function FindSBCATODInt(ByVal pdblAcNo As Double, ByRef pCurClrBal As Decimal, ByRef pCurPndClg As Decimal, Optional ByVal pTODIntDailyBasis As Boolean = False, Optional ByVal pTODFromDayBegin As Boolean = False, Optional ByVal pWorkingDate As Date = Nothing, Optional ByVal blnDailyCredit As Boolean = False) As Boolean
        Dim dt As DataTable
        Try
            Dim strSQL As String = ""

            Dim pTODIntDailyBasis1 As Boolean = pTODIntDailyBasis

            ' The Oracle and non-Oracle branches build the same filters; only the null function
            ' (NVL versus IsNull) and the date arithmetic differ.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                If pTODIntDailyBasis1 = False And blnDailyCredit = False Then 'Not fix days,monthwise
                    strSQL = " select distinct am.acno ,am.clearbalance,am.pendingclg from accountmaster am, accounts aa,accounttypebranchparameters at where " & _
                           " am.acno = aa.acno  and aa.actype = at.code and aa.currencycode=at.currencycode and nvl(aa.Status, 0) <> 9 " & _
                           " And nvl(at.TODoption, 0) = 1  and at.branchcode=aa.branchcode and  am.clearbalance > 0 " & _
                           " and aa.AcNo = " & pdblAcNo & "  order by am.acno  "
                End If
                If pTODIntDailyBasis1 = True Then    'Fix Days Calc.....
                    If pTODFromDayBegin = False Then
                        If blnDailyCredit = False Then 'origional code
                            strSQL = " select distinct am.acno,am.clearbalance,am.pendingclg from accountmaster am, " & _
                                     " accounts aa,accounttypebranchparameters at " & _
                                     " where am.acno = aa.acno  and aa.actype = at.code and aa.currencycode=at.currencycode  and NVL(aa.Status, 0) <> 9 " & _
                                     " And NVL(at.TODoption, 0) = 4  and at.branchcode=aa.branchcode and  am.clearbalance < 0 " & _
                                     " and aa.AcNo = " & pdblAcNo & "  order by am.acno  "
                        Else  'only for Daily Abstrubt Credit System option is true
                            strSQL = " select am.acno,am.clearbalance,am.pendingclg from accountmaster am, " & _
                                    " accounts aa,accounttypebranchparameters at " & _
                                    " where am.acno = aa.acno  And aa.actype = at.code and aa.currencycode=at.currencycode and NVL(aa.Status, 0) <> 9 " & _
                                    " And NVL(at.TODoption, 0) = 5  and at.branchcode=aa.branchcode and  am.clearbalance > 0 " & _
                                    " and aa.AcNo = " & pdblAcNo & "  order by am.acno  "
                        End If
                    Else 'When want to calc from TodOption=4
                        'Reverse taken as there will not b fix HO days.
                        If blnDailyCredit = False Then 'Original Code
                            ' Debit side, from day begin: the sign is tested on aa.openingbalance
                            ' rather than am.clearbalance.
                            strSQL = " select distinct am.acno,am.clearbalance,am.pendingclg from accountmaster am, " & _
                                     " accounts aa,accounttypebranchparameters at where " & _
                                     " am.acno = aa.acno  and aa.actype = at.code and aa.currencycode=at.currencycode" & _
                                     " and NVL(aa.Status, 0) <> 9 " & _
                                     " And NVL(at.TODoption, 0) = 4  and at.branchcode=aa.branchcode and " & _
                                     " aa.openingbalance < 0 " & _
                                     " and aa.AcNo = " & pdblAcNo
                            ' pWorkingDate is typed Date, so this test passes for any value,
                            ' including the default when the argument is omitted. The clause keeps
                            ' an account only if debit interest was never applied or was applied
                            ' more than one day before the working date. For example, with a
                            ' working date of the 10th, an application date of the 9th (difference
                            ' 1) drops the row, while the 8th (difference 2) keeps it.
                            If IsDate(pWorkingDate) Then
                                strSQL = strSQL & " and (am.DrInterestApplDate is null or (am.DrInterestApplDate is not null and  (to_date('" & pWorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "') - am.DrInterestApplDate)>1))"
                            End If
                        Else 'only for Daily Abstrubt Credit System option is true
                            strSQL = " select am.acno,am.clearbalance,am.pendingclg from accountmaster am, " & _
                                    " accounts aa,accounttypebranchparameters at where " & _
                                    " am.acno = aa.acno  and aa.actype = at.code and aa.currencycode=at.currencycode" & _
                                    " and NVL(aa.Status, 0) <> 9 " & _
                                    " And NVL(at.TODoption, 0) = 5  and at.branchcode=aa.branchcode and " & _
                                    " aa.openingbalance > 0 " & _
                                    " and aa.AcNo = " & pdblAcNo
                            ' Credit-side counterpart of the filter above, applied to
                            ' CrInterestApplDate.
                            If IsDate(pWorkingDate) Then
                                strSQL = strSQL & " and (am.CrInterestApplDate is null or (am.CrInterestApplDate is not null and  (to_date('" & pWorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "')-am.CrInterestApplDate)>1))"
                            End If
                        End If
                        ' The ordering is appended only after the optional date clause so that
                        ' ORDER BY stays at the end of the statement.
                        strSQL = strSQL & " order by am.acno"
                    End If
                End If
            Else

                If pTODIntDailyBasis1 = False And blnDailyCredit = False Then 'Not fix days,monthwise
                    strSQL = " select distinct am.acno ,am.clearbalance,am.pendingclg from accountmaster am, accounts aa,accounttypebranchparameters at where " & _
                           " am.acno = aa.acno  and aa.actype = at.code and aa.currencycode=at.currencycode and IsNull(aa.Status, 0) <> 9 " & _
                           " And IsNull(at.TODoption, 0) = 1  and at.branchcode=aa.branchcode and  am.clearbalance > 0 " & _
                           " and aa.AcNo = " & pdblAcNo & "  order by am.acno  "
                End If
                If pTODIntDailyBasis1 = True Then    'Fix Days Calc.....
                    If pTODFromDayBegin = False Then
                        If blnDailyCredit = False Then 'origional code
                            strSQL = " select distinct am.acno,am.clearbalance,am.pendingclg from accountmaster am, " & _
                                     " accounts aa,accounttypebranchparameters at " & _
                                     " where am.acno = aa.acno  and aa.actype = at.code and aa.currencycode=at.currencycode  and IsNull(aa.Status, 0) <> 9 " & _
                                     " And IsNull(at.TODoption, 0) = 4  and at.branchcode=aa.branchcode and  am.clearbalance < 0 " & _
                                     " and aa.AcNo = " & pdblAcNo & "  order by am.acno  "
                        Else  'only for Daily Abstrubt Credit System option is true
                            strSQL = " select am.acno,am.clearbalance,am.pendingclg from accountmaster am, " & _
                                     " accounts aa,accounttypebranchparameters at " & _
                                     " where am.acno = aa.acno  And aa.actype = at.code and aa.currencycode=at.currencycode and IsNull(aa.Status, 0) <> 9 " & _
                                     " And IsNull(at.TODoption, 0) = 5  and at.branchcode=aa.branchcode and  am.clearbalance > 0 " & _
                                     " and aa.AcNo = " & pdblAcNo & "  order by am.acno  "
                        End If
                    Else 'When want to calc from TodOption=4
                        'Reverse taken as there will not b fix HO days.
                        If blnDailyCredit = False Then 'Origional Code
                            ' GetIsNullForSQL supplies the null-replacement function name here,
                            ' whereas the sibling branches above write IsNull literally.
                            strSQL = " select distinct am.acno,am.clearbalance,am.pendingclg from accountmaster am, " & _
                                     " accounts aa,accounttypebranchparameters at where " & _
                                     " am.acno = aa.acno  and aa.actype = at.code and aa.currencycode=at.currencycode" & _
                                     " and " & GetIsNullForSQL() & "(aa.Status, 0) <> 9 " & _
                                     " And " & GetIsNullForSQL() & "(at.TODoption, 0) = 4  and at.branchcode=aa.branchcode and " & _
                                     " aa.openingbalance < 0 " & _
                                     " and aa.AcNo = " & pdblAcNo
                            If IsDate(pWorkingDate) Then
                                ' DateDiff(d, application date, working date) > 1 gives the same
                                ' "more than one day apart" rule as the Oracle date subtraction.
                                strSQL = strSQL & " and (am.DrInterestApplDate is null or (am.DrInterestApplDate is not null and DateDiff(d,am.DrInterestApplDate,'" & pWorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "')>1))"
                            End If
                        Else 'only for Daily Abstrubt Credit System option is true
                            strSQL = " select am.acno,am.clearbalance,am.pendingclg from accountmaster am, " & _
                                     " accounts aa,accounttypebranchparameters at where " & _
                                     " am.acno = aa.acno  and aa.actype = at.code and aa.currencycode=at.currencycode" & _
                                     " and " & GetIsNullForSQL() & "(aa.Status, 0) <> 9 " & _
                                     " And " & GetIsNullForSQL() & "(at.TODoption, 0) = 5  and at.branchcode=aa.branchcode and " & _
                                     " aa.openingbalance > 0 " & _
                                     " and aa.AcNo = " & pdblAcNo
                            If IsDate(pWorkingDate) Then
                                ' Same rule for the credit interest application date.
                                strSQL = strSQL & " and (am.CrInterestApplDate is null or (am.CrInterestApplDate is not null and DateDiff(d,am.CrInterestApplDate,'" & pWorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "')>1))"
                            End If
                        End If
                        strSQL = strSQL & " order by am.acno"
                    End If
                End If
            End If
            dt = OpenDataTable(strSQL, TableName, True)

            ' A missing table and an empty table are treated alike: both balances are zeroed so
            ' the caller never sees stale ByRef values, and the function returns False.
            If dt Is Nothing Then
                pCurClrBal = 0
                pCurPndClg = 0
                Return False
            ElseIf dt.Rows.Count <= 0 Then
                pCurClrBal = 0
                pCurPndClg = 0
                Return False
            End If

            ' Only the first row is read. DBNull becomes 0, and DataTable column lookup ignores
            ' case, so "CLearBalance" finds the clearbalance column.
            pCurClrBal = IIf(IsDBNull(dt.Rows(0)("CLearBalance")), 0, dt.Rows(0)("CLearBalance"))
            pCurPndClg = IIf(IsDBNull(dt.Rows(0)("PendingClg")), 0, dt.Rows(0)("PendingClg"))

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FindSBCATODInt", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns at most one balances row for the account: the earliest whose TrnDate is strictly
    ''' after pForDt. Oracle applies ROWNUM before ORDER BY, so the ordered query is wrapped in a
    ''' subselect and ROWNUM &lt; 2 is applied outside it; other databases use TOP 1 directly.
    ''' </summary>
    Public Function GetTop1Bal(ByVal pForDt As Date, ByVal pdblAcNo As Double) As DataTable
        Try
            Dim strSQL As String = ""
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                strSQL = " select * from (" & dbHelper.GetSelectQuery("balances") & " where  acno = " & pdblAcNo & " and" &
                        " TrnDate > '" & pForDt.ToString(SQLDATEFORMAT(False), usCulture) & "'  order by trndate) where rownum < 2 "
            Else
                strSQL = " Select top 1 " & dbHelper.GetFieldNames("balances") & " from balances where acno = " & pdblAcNo & " and TrnDate > '" & pForDt.ToString(SQLDATEFORMAT(False), usCulture) & "' order by trndate "
            End If

            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTop1Bal", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' BETWEEN is inclusive at both ends, so the start is moved forward one day to leave pStDt
    ''' itself out. For example, pStDt 31 Mar and pEndDt 30 Apr select balances dated 1 Apr through
    ''' 30 Apr.
    ''' </summary>
    Public Function GetBalForAcNoNDate(ByVal pdblAcNo As Double, ByVal pStDt As Date, pEndDt As Date) As DataTable
        Try
            Dim strSQL As String = dbHelper.GetSelectQuery("balances") & " where acno = " & pdblAcNo & " and trnDate between " &
                                   "'" & pStDt.AddDays(1).ToString(SQLDATEFORMAT(False), usCulture) & "'  and '" & pEndDt.ToString(SQLDATEFORMAT(False), usCulture) & "' "

            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBalForAcNoNDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The dates arrive as Object and are converted with CDate, so a value that cannot be read as a
    ''' date raises an error, which is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetIntPaidTrnForAcNoNDate(ByVal pdblAcNo As Double, pStDt As Object, pEndDt As Object) As DataTable
        Try
            Dim strSQL As String = ""
            ' Adding 1 to the OLE Automation date value moves the start one whole day forward,
            ' excluding pStDt as in GetBalForAcNoNDate. Rows are further limited to
            ' VoucherTakenFrom 999 and Type 221.
            strSQL = dbHelper.GetSelectQuery("monthlytransactions") & " where acno = " & pdblAcNo & "  and trnDate between " &
                                   "'" & DateTime.FromOADate(CDate(pStDt).ToOADate() + 1).ToString(SQLDATEFORMAT(False), usCulture) & "'  and '" & CDate(pEndDt).ToString(SQLDATEFORMAT(False), usCulture) &
                                   "'  and VoucherTakenFrom = 999 " &
                                   " and  Type = 221 And TrnDate <= '" & CDate(pEndDt).ToString(SQLDATEFORMAT(False), usCulture) & "' "

            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntPaidTrnForAcNoNDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the account's transactions whose value date falls in the window but differs from the
    ''' transaction date, keeping only authorised rows with a null or zero status. The source is
    ''' monthlytrnview unless the caller names a table in pStrTempTable.
    ''' </summary>
    Public Function GetValueDtTrn(pFromDt As Date, pToDt As Date, pAcOpenDt As Date, ByVal pdblAcNo As Double, Optional ByVal pStrTempTable As String = "") As DataTable
        Try
            Dim strSQL As String = "", strTable As String
            If pStrTempTable.Trim = "" Then
                strTable = "monthlytrnview"
            Else
                strTable = pStrTempTable
            End If

            ' When both dates fall in the same calendar month and year, the per-month table name
            ' replaces either source, including a caller-supplied temp table. For example, 5 Mar
            ' and 20 Mar of the same year read from "Trn" followed by GetMonthName(3, True) and
            ' the year.
            If VB.Month(pFromDt) = VB.Month(pToDt) And VB.Year(pFromDt) = VB.Year(pToDt) Then
                strTable = "Trn" & GetMonthName(pFromDt.Month, True) & pFromDt.Year
            End If

            ' The valuedate <> trndate and valuedate is not null conditions keep only back- or
            ' forward-valued entries; the window is applied to valuedate, not trndate.
            strSQL = " Select acno,branchcode,crdr,amount,valuedate,trndate from " _
                        & strTable & " where acno=" & pdblAcNo & " and valuedate between '" _
                        & pFromDt.ToString(SQLDATEFORMAT(False), usCulture) & "' and '" & pToDt.ToString(SQLDATEFORMAT(False), usCulture) & "' and valuedate <> trndate and valuedate is not null and authorised=1 and " & GetIsNullForSQL() & "(status,0)=0"

            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValueDtTrn", gModuleName, True)
        End Try
    End Function

#End Region

End Class
