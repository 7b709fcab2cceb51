' Builds three Crystal Reports for the banking data layer: an inward or outward register of type-2
' transactions, a list of customers who hold more than one loan account, and an NPA balance
' summary by account type. Each method composes SQL text, loads the rows with OpenDataTable,
' fetches a numbered report template through clsCallReport.GetReport, binds the DataTable and
' fills header text objects. Each method reports through its ByRef flag whether data was found.
' The first two methods build scratch tables or views named after the terminal or the current
' time, and drop them in Finally blocks on every exit. Errors are rethrown through LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.Threading
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text
Imports System.Math
Partial Public Class clsReport4
    Inherits clsCommon
   
    ''' <summary>
    ''' Returns the register for credits when Type is 1 and for debits otherwise, or Nothing with
    ''' blndata False when there are no rows or no template. The blnIsClearintThroughServiceBranch
    ''' flag decides whether rows are limited by branch code range or by account number range, and
    ''' the same choice is applied in every query built below.
    ''' </summary>
    Public Function GetInwardOutwardRegister(ByRef blndata As Boolean, ByVal mWorkingDate As Object, ByVal mFromBranchCode As Integer, ByVal mToBranchCode As Integer, ByVal mBranchCode As Integer, ByVal baseType As Short, ByVal FromDate As Date, ByVal ToDate As Date, ByVal fromAcType As Integer, ByVal toAcType As Integer, ByVal FromAcNo As Long, ByVal ToAcNo As Long, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal Type As Integer = 0, Optional ByVal blnIsClearintThroughServiceBranch As Boolean = False) As ReportDocument
        Dim m_StrQuery As New System.Text.StringBuilder
        Dim mTmpTbl As DataTable
        Dim m_tableName As String = ""
        Dim strCrDr As String = ""
        ' The terminal id suffix gives each terminal its own view and scratch table, so two
        ' terminals running this report at once do not drop each other's objects.
        Dim strInOutView As String = "InOutWardView" & terminalid
        Dim strInOutTbl As String = "tmpInOutWardTbl" & terminalid
        Try
            ' Type is reused: on entry it selects the direction, then it is overwritten with the
            ' crdr code used in every filter below. Any value other than 1, including the default
            ' 0, gives the outward (crdr 2) register.
            If Type = 1 Then
                strCrDr = "InWard"
                Type = 5 'Credit
            Else
                strCrDr = "OutWard"
                Type = 2 'Debit
            End If
            ' Picks the source table. A range that is exactly the working date reads
            ' DailyTransactions, and a range within one calendar month reads that month's table.
            ' Any wider range is merged from all monthly tables into a scratch table.
            If FromDate = mWorkingDate AndAlso ToDate = mWorkingDate Then
                m_tableName = "DailyTransactions"
            ElseIf FromDate.Month = ToDate.Month AndAlso FromDate.Year = ToDate.Year Then
                m_tableName = GetTrnMonthTableName(FromDate, True)
            Else
                ' Removes objects left by an earlier run on this terminal; failures are ignored
                ' because the objects may not exist.
                Try
                    DropTableExist(strInOutTbl, True)
                    DropView(strInOutView, True)
                Catch ex As Exception
                End Try
                Dim SQLQuery As String = ""
                Dim dtTmp As DateTime
                Dim stbSQL As System.Text.StringBuilder


                ' Starts at the first day of FromDate's month so the loop visits every month up to
                ' ToDate. For example, 15 March to 10 May gives 1 March, 1 April and 1 May; 1 June
                ' is past ToDate, so three SELECTs are built.
                dtTmp = DateSerial(FromDate.Year, FromDate.Month, 1)
                stbSQL = New System.Text.StringBuilder


                While dtTmp <= ToDate

                    ' Monthly table names are TRN followed by the abbreviated month name and the
                    ' year.
                    SQLQuery = "TRN" & MonthName(dtTmp.Month, True) & dtTmp.Year & " "
                    stbSQL.Append(" select acno,branchcode,Auto,trnDate,crdr,Amount,CurrencyCode,Particulars,authorised,type,status from ")
                    stbSQL.Append(SQLQuery)
                    ' No date filter is applied per month; the main query restricts trndate to the
                    ' requested range once the months are merged.
                    stbSQL.Append(" where crdr =" & Type & " and Type=2 and status = 0 and authorised=1 ")
                    If blnIsClearintThroughServiceBranch Then
                        stbSQL.Append("and branchcode between " & mFromBranchCode & " and " & mToBranchCode)
                    Else
                        stbSQL.Append(" and acno between " & FromAcNo & " and " & ToAcNo)
                    End If
                    ' Each SELECT is followed by " union ", and the trailing "union " (six
                    ' characters) is cut off after the loop so the SQL ends cleanly. UNION also
                    ' removes duplicate rows across months.
                    stbSQL.Append(" union ")
                    dtTmp = DateAdd(DateInterval.Month, 1, dtTmp)
                End While
                SQLQuery = stbSQL.ToString.Substring(0, stbSQL.ToString.Length - 6)
                ' The view is materialised into a real table, using CREATE TABLE AS on Oracle and
                ' SELECT INTO on SQL Server. On SQL Server it is then indexed on trndate, Acno and
                ' (Type, status) to support the joins and filters below.
                ExecuteQuery("Create View " & strInOutView & " as " & SQLQuery, True, 180)
                Select Case DBType
                    Case DataBaseTypeEnum.Oracle
                        ExecuteQuery("Create table " & strInOutTbl & " as select * from " & strInOutView & " ", True, 180)
                    Case DataBaseTypeEnum.SqlServer
                        ExecuteQuery("Select * into " & strInOutTbl & "  from " & strInOutView & " ", True, 180)
                        ExecuteQuery(" create index ix_tmpInOutWardTbl_trndate on " & strInOutTbl & " (trndate);create index ix_tmpInOutWardTbl_Acno on " & strInOutTbl & " (Acno);create index ix_tmpInOutWardTbl_type on " & strInOutTbl & " (Type,status); ", True, 180)
                End Select
                m_tableName = strInOutTbl
                stbSQL = Nothing
            End If
            ' When the range starts earlier but ends on the working date, the working day's rows
            ' from DailyTransactions are added by a union. That branch has no date filter, and its
            ' column list matches the main query so the union lines up.
            If FromDate <> mWorkingDate AndAlso ToDate = mWorkingDate Then
                m_StrQuery.Append(" select D.AcNo acno,A.Name,D.TrnDate trndate,D.Amount,A.Basetype,A.Actype ")
                m_StrQuery.Append(" from dailytransactions d inner join Accounts A on A.Basetype=" & baseType & " and d.type=2 ")
                m_StrQuery.Append(" and d.crdr = " & Type & " and d.status = 0 and d.authorised=1 and d.acno = a.acno ")
                m_StrQuery.Append(" and a.actype between " & fromAcType & " and " & toAcType)
                If blnIsClearintThroughServiceBranch Then
                    m_StrQuery.Append("and d.branchcode between " & mFromBranchCode & " and " & mToBranchCode)
                Else
                    m_StrQuery.Append(" and d.acno between " & FromAcNo & " and " & ToAcNo)
                End If
                ' Closed accounts (status 9) stay in the report only if they were closed after
                ' FromDate.
                m_StrQuery.Append(" and (a.status <> 9 or (a.status = 9 and a.closingdate > '" & GetDateStringForSQL(FromDate, False) & "')) ")
                m_StrQuery.Append(" union ")
            End If

            ' Main query over the chosen source; its ORDER BY applies to the whole union.
            m_StrQuery.Append(" select D.AcNo acno,A.Name,D.TrnDate trndate,D.Amount,A.Basetype,A.Actype ")
            m_StrQuery.Append(" from " & m_tableName & " d inner join Accounts A on A.Basetype=" & baseType & " and d.type=2 ")
            m_StrQuery.Append(" and d.crdr = " & Type & " and d.status = 0 and d.authorised=1 and d.acno = a.acno ")
            m_StrQuery.Append(" and d.acno = a.acno ")
            m_StrQuery.Append(" and d.trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "'")
            m_StrQuery.Append(" and a.actype between " & fromAcType & " and " & toAcType)
            If blnIsClearintThroughServiceBranch Then
                m_StrQuery.Append("and d.branchcode between " & mFromBranchCode & " and " & mToBranchCode)
            Else
                m_StrQuery.Append(" and d.acno between " & FromAcNo & " and " & ToAcNo)
            End If
            m_StrQuery.Append(" and (a.status <> 9 or (a.status = 9 and a.closingdate > '" & GetDateStringForSQL(FromDate, False) & "')) ")
            m_StrQuery.Append(" order by acno,trnDate ")

            ' An empty result returns early; the Finally block still drops the scratch view and
            ' table.
            mTmpTbl = OpenDataTable(m_StrQuery.ToString, "", True)
            If mTmpTbl.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            Dim objCallReport As New clsCallReport
            ' Template 13446 is bound to the rows. If it cannot be loaded, the method returns
            ' Nothing with blndata False.
            If objCallReport.GetReport(13446, RptFileTypeEnum.CrystalReport, True) Then
                objCallReport.m_Report.Database.Tables(0).SetDataSource(mTmpTbl)
                ' Header texts are set inside a Try that swallows errors, so a template lacking
                ' one of these objects still yields a report.
                Try
                    CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
                    If blnIsClearintThroughServiceBranch Then
                        CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtTitle"), TextObject).Text = strCrDr & " Register For Date between " & FromDate.ToString("dd/MM/yyyy") & " and " & ToDate.ToString("dd/MM/yyyy")
                    Else
                        CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtTitle"), TextObject).Text = strCrDr & " Register For AcNo between " & FromAcNo & " and " & ToAcNo & " , Date between " & FromDate.ToString("dd/MM/yyyy") & " and " & ToDate.ToString("dd/MM/yyyy")
                    End If
                    ' The user id and the formatted working date are joined with no separator.
                    CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), TextObject).Text = userid & CDate(mWorkingDate).ToString("dd/MM/yyyy")
                Catch ex As Exception
                End Try
                blndata = True
                Return objCallReport.m_Report
            Else
                blndata = False
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInwardOutwardRegister", g_modName, True)

        Finally
            ' Runs on every exit, including early returns and exceptions, so the per-terminal
            ' objects never outlive the call; drop failures are ignored.
            Try
                DropView(strInOutView, True)
                DropTableExist(strInOutTbl, True)
            Catch ex As Exception
            End Try
            m_StrQuery = Nothing
            mTmpTbl = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies every matching loan account with customer, balance and account type details into a
    ''' scratch table, then returns only the rows of customers who appear there with more than one
    ''' account. The result is ordered by customer, currency and account.
    ''' </summary>
    Public Function GetCustHavingTwoOrMoreLoanAccount(ByRef blnData As Boolean, ByVal currencyCode As String, _
                                        ByVal mFAcNo As Double, ByVal mTAcNo As Double, _
                                        ByVal mbranchcode As Short, ByVal mworkingdate As Date, ByVal userid As String, _
                                        ByVal terminalid As Integer, ByVal blnIncludeClosed As Boolean) As ReportDocument
        Dim mTmpTbl As New DataTable
        Dim objCallReport As New clsCallReport
        Dim StrQry As New System.Text.StringBuilder
        Dim strTempLoanTbl As String
        Dim mCultureinfo As CultureInfo
        Dim strLangId As String = ""
        Try
            ' The UI culture name, upper-cased, is the language id used to pick localized
            ' occupation descriptions.
            mCultureinfo = Thread.CurrentThread.CurrentUICulture
            strLangId = String.Concat(mCultureinfo.TextInfo.CultureName, "").Trim.ToUpper
            mCultureinfo = Nothing
            ' After trimming and upper-casing, "ALL" or an empty code means no currency filter.
            currencyCode = String.Concat(currencyCode, "").Trim.ToUpper

            If objCallReport.GetReport(13459, RptFileTypeEnum.CrystalReport, True) Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' The name combines a timestamp with the terminal id so concurrent runs get
                    ' distinct tables; on SQL Server the # prefix makes it a session temporary
                    ' table.
                    strTempLoanTbl = "tmpLoan" & Now.ToString("ddmmyyhhmmssfftt") & terminalid
                Else
                    strTempLoanTbl = "#tmpLoan" & Now.ToString("ddmmyyhhmmssfftt") & terminalid
                End If

                ' Oracle needs the CREATE TABLE AS prefix, while SQL Server needs INTO after the
                ' column list, so the same SELECT text serves both engines.
                If DBType = DataBaseTypeEnum.Oracle Then
                    StrQry.Append("Create Table " & strTempLoanTbl & " As ")
                End If
                StrQry.Append(" select a.customernumber, a.acno, c.Name,c.ShortName,c.FatherName,c.PassportNumber,oc.descr as occup ,c.Designation, ")
                StrQry.Append(" c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResCity,c.respin, ")
                StrQry.Append(" c.ResPhone1,c.ResPhone2,c.CellNo1,c.CellNo2,c.CellPhone,c.BaseType,c.CustomerType,c.EmailID, l.principle,l.loanmaturitydate,am.clearbalance,at.code as actype,at.alphacode,at.currencycode ")
                If DBType <> DataBaseTypeEnum.Oracle Then
                    StrQry.Append(" Into " & strTempLoanTbl & " ")
                End If
                StrQry.Append(" from accounts a,loandetails l,accountmaster am, accounttype at, customer c left outer join  ")
                ' For each EN-US occupation row, the description in the current language is used
                ' when one exists, and the English text otherwise, via the ISNULL-style function.
                StrQry.Append(" (select oc1.code," & GetIsNullForSQL() & "(oc2.descr,oc1.descr) as descr from Occupation oc1 left outer join Occupation oc2  ")
                StrQry.Append("    on oc1.code=oc2.code and UPPER(oc2.langid)='" & strLangId.Replace("'", "''") & "' where UPPER(oc1.langid)='EN-US') oc on c.occupation=oc.code ")
                StrQry.Append(" where a.acno=l.acno and a.acno=am.acno and a.CustomerNumber=c.Code and a.actype=at.code and a.currencycode=at.currencycode ")
                StrQry.Append(" and l.acno  between " & mFAcNo & " and " & mTAcNo)
                If currencyCode <> "ALL" AndAlso currencyCode <> "" Then
                    StrQry.Append(" and UPPER(a.CurrencyCode)='" & currencyCode.Replace("'", "''") & "' ")
                End If
                ' Head office sees all branches; any other branch sees only its own accounts.
                If mbranchcode <> HOBRANCHCODE Then
                    StrQry.Append(" and a.branchcode=" & mbranchcode)
                End If
                ' Status 9 is treated as closed; accounts with a null status are kept.
                If Not blnIncludeClosed Then
                    StrQry.Append(" and (a.status is null or a.status <> 9) ")
                End If
                If DBType = DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(StrQry.ToString, True, 180)
                    ' The indexes on customernumber, currencycode and acno support the grouping
                    ' and ordering in the next query.
                    Me.ExecuteQuery("Create Index ix_" & strTempLoanTbl & "1 on " & strTempLoanTbl & " (customernumber) ", True, 180)
                    Me.ExecuteQuery("Create Index ix_" & strTempLoanTbl & "2 on " & strTempLoanTbl & " (currencycode) ", True, 180)
                    Me.ExecuteQuery("Create Index ix_" & strTempLoanTbl & "3 on " & strTempLoanTbl & " (acno) ", True, 180)
                Else
                    ExecuteQuery(StrQry.ToString, False, 180)
                    Me.ExecuteQuery("Create Index ix_" & strTempLoanTbl & "1 on " & strTempLoanTbl & " (customernumber) ", False, 180)
                    Me.ExecuteQuery("Create Index ix_" & strTempLoanTbl & "2 on " & strTempLoanTbl & " (currencycode) ", False, 180)
                    Me.ExecuteQuery("Create Index ix_" & strTempLoanTbl & "3 on " & strTempLoanTbl & " (acno) ", False, 180)
                End If

                StrQry.Length = 0
                ' Keeps customers with count(acno) above 1, counted across all currencies. For
                ' example, a customer with loans 101 and 205 keeps both rows, while one with a
                ' single loan is dropped.
                StrQry.Append(" Select * From " & strTempLoanTbl & " Where customernumber in (Select customernumber from " & strTempLoanTbl & " group by customernumber having count(acno) > 1)")
                StrQry.Append(" order by customernumber,currencycode,acno ")
                mTmpTbl = OpenDataTable(StrQry.ToString, "", True)
            End If
            ' If the template failed to load, mTmpTbl is still the empty table created above, so
            ' the row check below returns Nothing.
            AddToLog("GetCustHavingTwoOrMoreLoanAccount", StrQry.ToString)
            If mTmpTbl.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Customer Having more than one Loan Accounts As On Date " & mworkingdate.ToString("dd/MM/yyyy")
            CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
            CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtuserid"), TextObject).Text = userid & " / " & terminalid
            CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & _
                                                       " Time : " & TimeOfDay.ToString("HH:mm")

            objCallReport.m_Report.Database.Tables(0).SetDataSource(mTmpTbl)
            blnData = True
            Return objCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustHavingTwoOrMoreLoanAccount", g_modName, True)
        Finally
            ' Drops the scratch table whether the method returns or throws.
            DropTableExist(strTempLoanTbl, True)
            If StrQry IsNot Nothing Then
                StrQry.Length = 0
                StrQry = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns, for each NPA-flagged account type and currency, the total clear balance and the
    ''' part held by accounts whose NPA code exceeds 2. Returns Nothing with blnData False when
    ''' there are no rows or no template.
    ''' </summary>
    Public Function GetNPABalanceReport(ByRef blnData As Boolean, ByVal basetype As Short, _
                                        ByVal pFAcType As Integer, ByVal PTAcType As Integer, _
                                        ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
                                        ByVal mbranchName As String, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim mTmpTbl As DataTable
        Dim objCallReport As New clsCallReport
        Dim StrQry As New System.Text.StringBuilder
        Try
            If objCallReport.GetReport(13462, RptFileTypeEnum.CrystalReport, True) Then
                ' The inner query sums ClearBalance per account type and currency over base types
                ' 4 and 5, treating a null NPACode as 0. For example, balances 100, 200 and 300
                ' with NPA codes 0, 3 and 5 give balance 600 and npabalance 500. A basetype of 0
                ' or less keeps both base types. The outer query limits rows to types listed in
                ' inpaintindicator and maps missing sums to 0.
                StrQry.Append(" select at.accountname,at.alphacode,at.BaseType,at.code,at.currencycode, " & _
                              " " & GetIsNullForSQL() & "(ac.balance,0) as balance," & GetIsNullForSQL() & "(ac.npabalance,0) npabalance " & _
                              " from " & _
                              "   (Select  a.Actype,a.CurrencyCode,SUM(am.ClearBalance) as balance, " & _
                              "   SUM(case when " & GetIsNullForSQL() & "(am.NPACode,0) > 2 then am.ClearBalance else 0 end) as npabalance " & _
                              "   from accounts a, accountmaster am " & _
                              "   where a.Acno=am.Acno and a.status<>9 and a.Authorised=0 and a.basetype in (4,5) " & _
                              IIf(basetype > 0, " and a.basetype=" & basetype, "") & _
                              "   and a.actype between " & pFAcType & " and " & PTAcType & _
                              "   and a.branchcode= " & mbranchcode & _
                              "   group by a.Actype,a.CurrencyCode) ac, AccountType at " & _
                              " where at.Code=ac.Actype and at.CurrencyCode=ac.CurrencyCode " & _
                              " and at.Code in (select AcType from inpaintindicator)" & _
                              " order by  at.BaseType,at.code,at.currencycode")
                AddToLog("GetNPABalanceReport", StrQry.ToString)
                mTmpTbl = OpenDataTable(StrQry.ToString, "", True)
                If mTmpTbl.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If
                objCallReport.m_Report.Database.Tables(0).SetDataSource(mTmpTbl)
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Account TypeWise NPA Balance Report As On " & mworkingdate.ToString("dd/MM/yyyy")
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtBankTitle"), TextObject).Text = gStrRepHeader
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtUserId"), TextObject).Text = userid & " / " & terminalid
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtBranchName"), TextObject).Text = "Name of Branch : " & mbranchName
                ' The working date is turned into text with default formatting here, unlike the
                ' dd/MM/yyyy format used in the title.
                CType(objCallReport.m_Report.ReportDefinition.ReportObjects.Item("txtSysdate"), TextObject).Text = "System Date : " & mworkingdate & " Time : " & TimeOfDay.ToString("HH:mm")

                blnData = True
                Return objCallReport.m_Report
            End If
            ' Reached only when template 13462 could not be loaded.
            blnData = False
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPABalanceReport", g_modName, True)
        End Try

    End Function


End Class
