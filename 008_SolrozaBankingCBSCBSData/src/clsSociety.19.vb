' Builds loan and overdraft reports by querying the database, adding per-account figures and
' binding the result table to Crystal Reports layouts. Each report method picks its SQL by DBType
' (SQL Server or Oracle) and loads it through OpenDataTable. On an empty result it sets blnData
' False and returns Nothing. Otherwise it loads a layout through clsCallReport.GetReport, binds
' the table to the layout's first data table and fills the title, user and branch text objects.
' Two of the reports add a recovery amount and opening and closing balances to each account row
' through dLoanDetails and dBalances before binding. GetAdvanceReconvery and GetAmount return raw
' one-row sums over monthlytransactions, and caller-supplied code lists are pasted straight into
' SQL IN clauses.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine

Imports iCBSReport

Partial Public Class clsSociety
    Inherits clsCommon
    '/////////////////////////////////////////////////////////
    Public Function GetDCBPurposeWiseDisbursement(ByRef blnData As Boolean, ByVal mfordate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mpurpose As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Returns a report of principal and account counts per loan purpose, bucketed by years
        ' from mfordate to maturity. If GetReport fails, the function returns Nothing and blnData
        ' keeps the value the caller passed in.
        Dim myReport As New clsCallReport
        Dim mytable As New DataTable
        Dim mSQL As String
        Try
            Dim mCurrentCulture As System.Globalization.CultureInfo
            Dim strLangid As String = ""
            mCurrentCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
            ' The UI culture name, for example en-US, is compared with purpose.langid, so only
            ' purpose descriptions in the user's language join; a culture with no purpose rows
            ' gives an empty result.
            strLangid = mCurrentCulture.TextInfo.CultureName
            mCurrentCulture = Nothing
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' DATEDIFF(YY, ...) counts calendar-year boundaries crossed, not whole years. A
                ' maturity three calendar years after mfordate gives 3 whatever the months and
                ' lands in bucket 1 (up to 3); 4 to 5 goes to bucket 2, 6 to 7 to bucket 3 and 8
                ' to 9 to bucket 4. A loan more than 9 years out adds zero to every bucket but
                ' still produces a group row. Only loans maturing strictly after mfordate enter
                ' the inner query.
                mSQL = " Select p.Code, Purpose, Sum(Amount1) as Amount1, Sum(Amount2) as Amount2,  " & _
                       " Sum(Amount3) as Amount3, Sum(Amount4) as Amount4, sum(NoOfAc1) as NoOfAc1, " & _
                       " sum(NoOfAc2) as NoOfAc2, sum(NoOfAc3) as NoOfAc3, sum(NoOfAc4) as NoOfAc4 " & _
                       " from " & _
                       " ( select P.Code,p.descr as Purpose, " & _
                       "case when datediff(YY,'" & mfordate.ToString(SQLDATEFORMAT) & "',loanmaturitydate) <= 3 then Principle else 0 end as  Amount1, " & _
                       " case when datediff(YY,'" & mfordate.ToString(SQLDATEFORMAT) & "',loanmaturitydate) > 3 and datediff(YY,'" & mfordate.ToString(SQLDATEFORMAT) & "',loanmaturitydate) <= 5 then Principle else 0 end as  Amount2, " & _
                       "case when datediff(YY,'" & mfordate.ToString(SQLDATEFORMAT) & "',loanmaturitydate) > 5 and datediff(YY,'" & mfordate.ToString(SQLDATEFORMAT) & "',loanmaturitydate) <= 7 then Principle else 0 end as  Amount3, " & _
                       "case when datediff(YY,'" & mfordate.ToString(SQLDATEFORMAT) & "',loanmaturitydate) > 7 and datediff(YY,'" & mfordate.ToString(SQLDATEFORMAT) & "',loanmaturitydate) <= 9 then Principle else 0 end as  Amount4, " & _
                       "case when datediff(YY,'" & mfordate.ToString(SQLDATEFORMAT) & "',loanmaturitydate) <= 3 then 1 else 0 end as  NoOFAc1,  " & _
                       "case when datediff(YY,'" & mfordate.ToString(SQLDATEFORMAT) & "',loanmaturitydate) > 3 and datediff(YY,'" & mfordate.ToString(SQLDATEFORMAT) & "',loanmaturitydate) <= 5 then 1 else 0 end as  NoOfAc2,  " & _
                       "case when datediff(YY,'" & mfordate.ToString(SQLDATEFORMAT) & "',loanmaturitydate) > 5 and datediff(YY,'" & mfordate.ToString(SQLDATEFORMAT) & "',loanmaturitydate) <= 7 then 1 else 0 end as  NoOfAc3,  " & _
                       "case when datediff(YY,'" & mfordate.ToString(SQLDATEFORMAT) & "',loanmaturitydate) > 7 and datediff(YY,'" & mfordate.ToString(SQLDATEFORMAT) & "',loanmaturitydate) <= 9 then 1 else 0 end as  NoOfAc4 " & _
                       "from loandetails l,accounts a,purpose p , Accountcodes ac  " & _
                       "Where a.AcNo = l.AcNo And  P.code in (" & mpurpose & ") and ac.Purpose = p.code and a.acno = ac.acno and p.langid = '" & strLangid & "'  " & _
                       "and l.loanmaturitydate>'" & mfordate.ToString(SQLDATEFORMAT) & "'  )p " & _
                       "group by Code, Purpose"

            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Calendar years from mfordate to the loan's maturity date.
                Dim strYearsToMaturity As String = "CAST(TO_CHAR(loanmaturitydate,'YYYY') AS INT)- CAST(TO_CHAR(CAST('" & GetDateStringForSQL(mfordate) & "' AS DATE),'YYYY') AS INT)"
                ' Oracle has no DATEDIFF, so the same calendar-year difference comes from
                ' subtracting four-digit year strings, and a loan falls in the same bucket under
                ' either database. Each Amount column carries Principle and each NoOfAc column a
                ' 1, so the outer sums give total principal and account count per purpose.
                mSQL = "  Select p.Code, Purpose, Sum(Amount1) as Amount1, Sum(Amount2) as Amount2,  "
                mSQL = mSQL & "  Sum(Amount3) as Amount3, Sum(Amount4) as Amount4, sum(NoOfAc1) as NoOfAc1,  "
                mSQL = mSQL & " sum(NoOfAc2) as NoOfAc2, sum(NoOfAc3) as NoOfAc3, sum(NoOfAc4) as NoOfAc4  "
                mSQL = mSQL & " from  "
                mSQL = mSQL & " ( select P.Code,p.descr as Purpose,  "
                mSQL = mSQL & " case when " & strYearsToMaturity & " <= 3 then Principle else 0 end as  Amount1, "
                mSQL = mSQL & "  case when " & strYearsToMaturity & " > 3 and " & strYearsToMaturity & " <= 5 then Principle else 0 end as  Amount2, "
                mSQL = mSQL & " case when " & strYearsToMaturity & " > 5 and " & strYearsToMaturity & " <= 7 then Principle else 0 end as  Amount3, "
                mSQL = mSQL & " case when " & strYearsToMaturity & " > 7 and " & strYearsToMaturity & " <= 9 then Principle else 0 end as  Amount4, "
                mSQL = mSQL & " case when " & strYearsToMaturity & " <= 3 then 1 else 0 end as  NoOFAc1,  "
                mSQL = mSQL & " case when " & strYearsToMaturity & " > 3 and " & strYearsToMaturity & " <= 5 then 1 else 0 end as  NoOfAc2,  "
                mSQL = mSQL & " case when " & strYearsToMaturity & " > 5 and " & strYearsToMaturity & " <= 7 then 1 else 0 end as  NoOfAc3,  "
                mSQL = mSQL & " case when " & strYearsToMaturity & " > 7 and " & strYearsToMaturity & " <= 9 then 1 else 0 end as  NoOfAc4 "
                mSQL = mSQL & " from loandetails l,accounts a,purpose p , Accountcodes ac  "
                mSQL = mSQL & " Where a.AcNo = l.AcNo  "
                ' mpurpose is inserted unquoted, so it must be a non-empty comma-separated list of
                ' purpose codes; an empty string produces IN (), which the database rejects, and
                ' the error surfaces through the Catch.
                mSQL = mSQL & " And  P.code in (" & mpurpose & ")  "
                mSQL = mSQL & " and ac.Purpose = p.code and a.acno = ac.acno  "
                mSQL = mSQL & " and p.langid = '" & strLangid & "'  "
                mSQL = mSQL & " and l.loanmaturitydate> '" & GetDateStringForSQL(mfordate) & "'  "
                mSQL = mSQL & " )p "
                mSQL = mSQL & " group by Code, Purpose "
            End If

            ' The outer SELECT groups by Code and Purpose, so the table has one row per purpose
            ' that has at least one loan maturing after mfordate.
            mytable = OpenDataTable(mSQL)
            ' With no rows there is nothing to print: no layout is loaded, the caller gets Nothing
            ' and blnData is False.
            If mytable.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            ' The table is bound to the first data table of layout 11121, so the query's column
            ' names (Code, Purpose, Amount1 to Amount4, NoOfAc1 to NoOfAc4) are what the layout's
            ' fields resolve against.
            If myReport.GetReport(11121, Enums.EnumClass.RptFileTypeEnum.ReportCrystal) Then
                myReport.m_Report.Database.Tables(0).SetDataSource(mytable)
                CType(myReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "M.T Normal Purposewise Medium term Normal, Disbursement at the End of '" & mfordate.ToString(SQLDATEFORMAT) & "'"
                CType(myReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), TextObject).Text = "User ID  : " & mUserId & " / " & mTerminalId
                CType(myReport.m_Report.ReportDefinition.ReportObjects.Item("txtBrName"), TextObject).Text = gStrRepHeader

                ' Concatenating mWorkingDate converts it with the current culture's default date
                ' format, unlike the title above, which uses SQLDATEFORMAT.
                CType(myReport.m_Report.ReportDefinition.ReportObjects.Item("txtSelection"), TextObject).Text = "As On date  '" & mWorkingDate & " '"
                GetDCBPurposeWiseDisbursement = myReport.m_Report
                blnData = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBLoanAgainstTermDeposit", g_modName)
        End Try
    End Function

    '/////////////////////////////////////////////////////////
    Public Function GetDetailsOfCashCarnad(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal msummary As Boolean, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mAcType As String, ByVal Purposecode As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Returns a report of insured accounts of the given types and purposes, each with a
        ' recovery amount and opening and closing balances for mFromDate to mToDate.
        Dim myReport As New clsCallReport
        Dim objBal As New dBalances
        Dim objLoan As New dLoanDetails
        Dim mytable As New DataTable
        Dim mSQL As String
        Dim mOpenBal As New DataTable
        Dim mClosBal As New DataTable
        Dim mDrawn As New DataTable
        Dim mRepaid As New DataTable
        Dim mTemp As New DataTable
        Dim i As Integer
        Try

            Dim mCurrentCulture As System.Globalization.CultureInfo
            Dim strLangid As String = ""
            mCurrentCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
            strLangid = mCurrentCulture.TextInfo.CultureName
            mCurrentCulture = Nothing
            ' The inner joins to insurancedetails and InsuranceMaster keep only accounts that have
            ' insurance rows, and l.limitnumber = ins.limitnumber pairs each insurance record with
            ' its own limit. DISTINCT then collapses repeated combinations. The zero columns are
            ' placeholders that the loop below overwrites, and WrDate passes the working date to
            ' the layout as text. Both mAcType and Purposecode must be non-empty comma-separated
            ' code lists, because they are pasted into IN.
            mSQL = " select distinct d.acno ,d.name as PName,  " & _
                   " b.code as Code,b.descr as Descr,c.code as AcCode,c.accountname, " & _
                   " 0 Drawn,0 Repaid,0 Opbal,0 Closebal,Ins.InsuranceAmount, " & _
                   " Im.RenewalDate  , '" & GetDateStringForSQL(mWorkingDate) & "' as WrDate " & _
                   " from accounttype c,accounts d,purpose b,limitAccount l,AccountCodes Ac,insurancedetails Ins,InsuranceMaster Im   " & _
                   " Where c.code = d.Actype And Ac.Purpose =b.code and ac.acno = d.acno and d.acno=l.acno and d.acno=Ins.acno and d.acno=Im.acno   " & _
                   " and b.langid ='" & strLangid & "'  " & _
                   " and ac.purpose in ( " & Purposecode & " )  " & _
                   " and l.limitnumber = ins.limitnumber  and c.code in (" & mAcType & ") order by d.acno"
            mytable = OpenDataTable(mSQL)
            If mytable.Rows.Count > 0 Then
                ' Each account row triggers three more queries, so run time grows with the number
                ' of accounts. Item("Acno") finds the acno column because DataTable column lookup
                ' by name ignores case when the name is unambiguous.
                For i = 0 To mytable.Rows.Count - 1
                    ' GetRecoveryAmount gets the row's account number in both account positions;
                    ' the Amount of its first row goes into Repaid, and an empty result leaves the
                    ' placeholder 0.
                    mDrawn = objLoan.GetRecoveryAmount(mFromDate, mToDate, mytable.Rows(i).Item("Acno"), mytable.Rows(i).Item("Acno"))
                    If mDrawn.Rows.Count > 0 Then
                        mytable.Rows(i).Item("Repaid") = mDrawn.Rows(0).Item("Amount")
                    End If
                    ' The opening and closing balances use the same date range and branch; when a
                    ' lookup returns no rows, the 0 placeholder stays.
                    mOpenBal = objBal.GetOpeningBalForSpecificDates(mytable.Rows(i).Item("Acno"), mFromDate, mToDate, mBranchId)
                    If mOpenBal.Rows.Count > 0 Then
                        mytable.Rows(i).Item("Opbal") = mOpenBal.Rows(0).Item("openingbalance")
                    End If
                    mClosBal = objBal.GetClosingBalanceForDates(mytable.Rows(i).Item("Acno"), mFromDate, mToDate, mBranchId)
                    If mClosBal.Rows.Count > 0 Then
                        mytable.Rows(i).Item("Closebal") = mClosBal.Rows(0).Item("closingbalance")
                    End If
                Next
            End If
            ' The loop never adds or removes rows, so this test reflects only whether the SQL
            ' matched any account.
            If mytable.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            If myReport.GetReport(11110, Enums.EnumClass.RptFileTypeEnum.ReportCrystal) Then
                myReport.m_Report.Database.Tables(0).SetDataSource(mytable)
                If msummary = True Then
                    ' In a custom .NET format the slashes in dd/MM/yyyy are replaced by the
                    ' current culture's date separator, so the title's separator can differ
                    ' between cultures.
                    CType(myReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Details Of Cash Credit and Overdraft as on : - " & mWorkingDate.ToString("dd/MM/yyyy")
                Else
                    CType(myReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Details Of Cash Credit and Overdraft as on : - " & mWorkingDate.ToString("dd/MM/yyyy")
                End If

                CType(myReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), TextObject).Text = "User ID  : " & mUserId & " / " & mTerminalId
                CType(myReport.m_Report.ReportDefinition.ReportObjects.Item("txtBrName"), TextObject).Text = gStrRepHeader
                GetDetailsOfCashCarnad = myReport.m_Report
                blnData = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDetailsOfCashCarnad", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Sums amount for one account over rows with Authorised = 1, status 0 and Type below 26, with
    ''' trndate between the two dates inclusive. Mode 1 takes rows with crdr above 3 and any other
    ''' mode takes rows with crdr below 4, so the two modes split crdr values without overlap. The
    ''' GetIsNullForSQL wrapper turns an empty match into 0, and an aggregate without GROUP BY
    ''' yields exactly one row, so Rows(0)("Advance") is always present.
    ''' </summary>
    Public Function GetAdvanceReconvery(ByVal myacno As Long, ByVal mystdate As Date, ByVal myEnDate As Date, ByVal mode As Integer) As DataTable
        Dim myTable As DataTable
        Dim strSql As String
        Dim MyTableName As String = "monthlytransactions"
        myTable = New DataTable
        Try

            If mode = 1 Then
                strSql = " select " & GetIsNullForSQL() & "(sum(amount),0) as Advance from monthlytransactions where " & _
                                " Authorised = 1 " & _
                                "And status = 0 " & _
                                "And Type < 26 " & _
                                "And crdr > 3 " & _
                                " and trndate between '" & GetDateStringForSQL(mystdate) & "'and '" & GetDateStringForSQL(myEnDate) & "' and acno=" & myacno & ""
            Else
                strSql = "select " & GetIsNullForSQL() & "(sum(amount),0) as Advance from monthlytransactions where " & _
                               " Authorised = 1 " & _
                               "And status = 0 " & _
                               "And Type < 26 " & _
                               "And crdr < 4 " & _
                                " and trndate between '" & GetDateStringForSQL(mystdate) & "'and '" & GetDateStringForSQL(myEnDate) & "' and acno=" & myacno & ""
            End If


            myTable = OpenDataTable(strSql)
            GetAdvanceReconvery = myTable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAdvanceReconvery", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Sums amounts of the transaction types in mcomp for one account over the inclusive date
    ''' range, with the same status, authorised and crdr above 3 filters as mode 1 of
    ''' GetAdvanceReconvery. Without a null wrapper, an empty match still returns one row, but comp
    ''' holds DBNull there and must be checked before converting. mcomp must be a non-empty
    ''' comma-separated list, since it goes into IN.
    ''' </summary>
    Public Function GetAmount(ByVal myacno As Long, ByVal mystdate As Date, ByVal myEnDate As Date, ByVal mcomp As String) As DataTable
        Dim myTable As DataTable
        Dim strSql As String
        Dim MyTableName As String = "monthlytransactions"
        Try
            strSql = " select sum(amount) as comp from monthlytransactions where type in(" & mcomp & ")" & _
                                " and status =0" & _
                                " and authorised =1" & _
                                " and crdr > 3 " & _
                                " and trndate  between '" & GetDateStringForSQL(mystdate) & "' and '" & GetDateStringForSQL(myEnDate) & "' and acno =" & myacno & " "
            myTable = OpenDataTable(strSql)
            GetAmount = myTable

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAmount", g_modName)
        End Try
    End Function
    '-------------------------------------------------------------------------------------------------------------------------
    Public Function GetDCBPurposewiseLoanReport(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mSummary As Boolean, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mAcType As String, ByVal PurposeCode As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Returns a report of accounts of the types in mAcType whose status is not 9. The SQL
        ' supplies the sanctioned limit, the overdrawn amount and the due-from date; recovery and
        ' opening and closing balances are then filled per row, as in GetDetailsOfCashCarnad.
        Dim myReport As New clsCallReport
        Dim objBal As New dBalances
        Dim objLoan As New dLoanDetails
        Dim mytable As New DataTable
        Dim mSQL As String
        Dim mOpenBal As New DataTable
        Dim mClosBal As New DataTable
        Dim mDrawn As New DataTable
        Dim mRepaid As New DataTable
        Dim i As Integer
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' *= is the legacy SQL Server left outer join, so accounts with no loanDetails row
                ' are kept with null ld columns; overdue1 then becomes 0 through the null wrapper
                ' and duefrom is null. Limit sums limitAccount amounts sanctioned between
                ' mFromDate and mToDate, or 0 when none are found. The Limit= and OverDrawnDp=
                ' forms are SQL Server column aliases.
                mSQL = " select distinct a.acno as acno,a.name,b.alphacode,0 as ClosingBalance,0 as OpeningBalance,0 as RecoveryAmount, " & _
                                    "Limit=" & GetIsNullForSQL() & "((select sum(amount) from limitAccount where acno=a.acno and a.status<>9  and Sanctiondate between '" & GetDateStringForSQL(mFromDate) & "' and '" & GetDateStringForSQL(mToDate) & "'),0),  " & _
                                    " OverDrawnDp=case when b.basetype=5 then " & GetIsNullForSQL() & "(ld.overdue1,0) " & _
                                    " WHEN ((SELECT SUM(drawingpower) FROM LimitAccount  WHERE Acno=A.Acno  " & _
                                    " and b.code in  (" & mAcType & ")    and (RenewalDate >'" & GetDateStringForSQL(mFromDate) & "'))-ABS(am.ClearBalance+am.AccumulatedInt+am.Pendingclg)) <0 " & _
                                    " and (am.ClearBalance+am.AccumulatedInt+am.Pendingclg) < 0  THEN Abs(((SELECT SUM(drawingpower) FROM LimitAccount " & _
                                     " WHERE Acno=A.Acno and (RenewalDate<'" & GetDateStringForSQL(mFromDate) & "'))  " & _
                                     "-Abs(am.ClearBalance+am.AccumulatedInt+am.Pendingclg)))else 0 END, " & _
                                    " duefrom=dateadd(mm,(ld.numberofinst-ld.DueInterest),ld.FirstInstDate),b.code " & _
                                    " from accounts a,AccountMaster am,accounttype b,loanDetails ld " & _
                                    " where a.actype=b.code and  a.acno*=ld.acno   " & _
                            "	and A.Acno=am.acno and a.status<>9 " & _
                                    "and b.code in (" & mAcType & ") " & _
                                    " order by b.code,a.acno"
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Oracle form of the same query: NVL replaces the null wrapper, AS aliases replace
                ' name= aliases and (+) marks loanDetails as the optional side, so both databases
                ' return the same columns to the layout.
                mSQL = "  select distinct a.acno as acno,a.name,b.alphacode,0 as ClosingBalance,0 as OpeningBalance,0 as RecoveryAmount, "
                mSQL = mSQL & " NVL ((select sum(amount) from limitAccount where acno=a.acno and a.status<>9  "
                mSQL = mSQL & " and Sanctiondate between '" & GetDateStringForSQL(mFromDate) & "' and '" & GetDateStringForSQL(mToDate) & "'),0) AS Limit,   "
                ' For base type 5 the overdrawn figure is the loan's overdue1. Otherwise the
                ' balance is ClearBalance + AccumulatedInt + Pendingclg. Example: drawing power
                ' 50,000 against a balance of -65,000 gives 50,000 - 65,000 = -15,000, which is
                ' below 0, so the THEN part returns the absolute difference, 15,000 if it sums the
                ' same 50,000. If no limit matches the WHEN sum, that sum is null, the test is not
                ' true and the result is 0.
                mSQL = mSQL & " case when b.basetype=5 then  NVL (ld.overdue1,0)  "
                mSQL = mSQL & " WHEN ((SELECT SUM(drawingpower) FROM LimitAccount  WHERE Acno=A.Acno  "
                mSQL = mSQL & " and b.code in  (" & mAcType & ")   "
                mSQL = mSQL & "  and (RenewalDate >'" & GetDateStringForSQL(mFromDate) & "'))-ABS(am.ClearBalance+am.AccumulatedInt+am.Pendingclg)) <0  "
                mSQL = mSQL & " and (am.ClearBalance+am.AccumulatedInt+am.Pendingclg) < 0  THEN Abs(((SELECT SUM(drawingpower) FROM LimitAccount  "
                ' The THEN part sums drawing power only over limits renewed before mFromDate,
                ' while the WHEN test summed those renewed after it.
                mSQL = mSQL & " WHERE Acno=A.Acno and (RenewalDate<'" & GetDateStringForSQL(mFromDate) & "'))  "
                mSQL = mSQL & " -Abs(am.ClearBalance+am.AccumulatedInt+am.Pendingclg)))else 0 END AS OverDrawnDp,  "
                ' duefrom is FirstInstDate moved forward by numberofinst minus DueInterest months;
                ' for example, 24 instalments with DueInterest 20 give a date four months after
                ' the first instalment.
                mSQL = mSQL & " ADD_MONTHS(ld.FirstInstDate,(ld.numberofinst-ld.DueInterest)) AS duefrom,b.code  "
                mSQL = mSQL & " from accounts a,AccountMaster am,accounttype b,loanDetails ld  "
                mSQL = mSQL & " where a.actype = b.code and  a.acno =ld.acno(+)   "
                mSQL = mSQL & "     and A.Acno=am.acno "
                mSQL = mSQL & " and a.status<>9  "
                mSQL = mSQL & " and b.code in (" & mAcType & ")  "
                mSQL = mSQL & " order by b.code,a.acno "
            End If
            mytable = OpenDataTable(mSQL)
            If mytable.Rows.Count > 0 Then
                ' Fills RecoveryAmount, OpeningBalance and ClosingBalance per account, and each
                ' one keeps its 0 placeholder when its lookup returns no rows.
                For i = 0 To mytable.Rows.Count - 1
                    mDrawn = objLoan.GetRecoveryAmount(mFromDate, mToDate, mytable.Rows(i).Item("Acno"), mytable.Rows(i).Item("Acno"))
                    If mDrawn.Rows.Count > 0 Then
                        mytable.Rows(i).Item("RecoveryAmount") = mDrawn.Rows(0).Item("Amount")
                    End If
                    mOpenBal = objBal.GetOpeningBalForSpecificDates(mytable.Rows(i).Item("Acno"), mFromDate, mToDate, mBranchId)
                    If mOpenBal.Rows.Count > 0 Then
                        mytable.Rows(i).Item("OpeningBalance") = mOpenBal.Rows(0).Item("openingbalance")
                    End If
                    mClosBal = objBal.GetClosingBalanceForDates(mytable.Rows(i).Item("Acno"), mFromDate, mToDate, mBranchId)
                    If mClosBal.Rows.Count > 0 Then
                        mytable.Rows(i).Item("ClosingBalance") = mClosBal.Rows(0).Item("closingbalance")
                    End If
                Next
            End If
            If mytable.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If

            If myReport.GetReport(11019, Enums.EnumClass.RptFileTypeEnum.ReportCrystal) Then
                myReport.m_Report.Database.Tables(0).SetDataSource(mytable)

                ' Both ends of the period use the dd/MM/yyyy pattern, so their separators follow
                ' the current culture, as in the cash credit title.
                CType(myReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "MR No.7 : Purpose-wise Statement Showing the Progress Report under Petty Traders Loan during : :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy") & " "
                CType(myReport.m_Report.ReportDefinition.ReportObjects.Item("txtUser"), TextObject).Text = "User ID  : " & mUserId & " / " & mTerminalId
                CType(myReport.m_Report.ReportDefinition.ReportObjects.Item("txtBrName"), TextObject).Text = gStrRepHeader

                GetDCBPurposewiseLoanReport = myReport.m_Report
                blnData = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDCBPurposewiseLoanReport", g_modName)
        End Try
    End Function

End Class
