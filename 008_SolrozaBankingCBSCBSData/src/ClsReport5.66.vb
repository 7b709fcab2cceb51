' Builds SQL for several bank reports over transaction, balance, account and limit tables and runs
' it through the data helpers inherited from clsCommon. GetServiceTaxOther creates a caller-named
' temporary table with SELECT INTO, then alters it to add an identity key and empty Rate and
' charges columns. UpdateDatatableForStaxOther later writes a DataTable back under that same table
' name. The three report methods share one pattern: build SQL, open a DataTable, return Nothing
' with the flag False when there are no rows, otherwise bind the rows to a Crystal report, fill
' its header text objects and set the flag True. Errors in every method are wrapped by
' LANVOVEXError and rethrown.
#Region "Imports"
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
#End Region

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Sums service-tax-applicable GL/PL amounts from both the monthly and daily transaction tables
    ''' into a new table named by mTmpTable. Both halves keep only rows in the inclusive date range
    ''' with status 0, authorised 1, crdr below 4 and systemgenerated null or 0. Rows are grouped by
    ''' account, RefNo, date, staxpattern and branch, so two rows sharing all five keys with amounts
    ''' 100 and 50 become one row of 150. SELECT INTO fails if mTmpTable already exists.
    ''' </summary>
    Public Function GetServiceTaxOther(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal Endate As Date, _
                                        ByVal mBranchCode As Long, ByVal WorkingDate As Date, _
                                        ByVal UserId As String, ByVal TerminalId As Integer, ByVal mTmpTable As String) As DataTable
        Dim DtServiceTaxOther As DataTable
        Dim Cls As New clsCallReport
        Dim dt As DataTable = New DataTable
        Dim ssql As String
        Try
            DtServiceTaxOther = Nothing
            ' A branch code of 9999 drops the branch filter so every branch is included; any other
            ' value restricts both halves of the union to that branch.
            If mBranchCode <> 9999 Then
                ' UNION ALL keeps rows that appear in both transaction tables, so the outer SUM
                ' counts each copy.
                ssql = " select a.brcode as BranchCode ,a.acno,trndate,staxpattern,sum(Amount) as Amount,RefNo as RefNo into " & mTmpTable _
                        & " from  (select m.branchcode as Brcode,m.amount,m.TrnDate,m.auto as RefNo,g.* from monthlytransactions m,glpl g" _
                        & " where m.acno=g.acno and staxapplicable =1" _
                        & " and trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(Endate, False) & "' and status = 0" _
                        & " and authorised = 1 and crdr < 4 and isnull(systemgenerated,0)=0 " _
                        & " and m.branchcode = " & mBranchCode _
                        & " union all" _
                        & " select m.branchcode as Brcode,m.amount,m.TrnDate,m.auto as RefNo,g.* from dailytransactions m,glpl g" _
                        & " where m.acno=g.acno and staxapplicable =1" _
                        & " and trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(Endate, False) & "' and status = 0" _
                        & " and authorised = 1 and crdr < 4 and isnull(systemgenerated,0)=0 " _
                        & " and m.branchcode = " & mBranchCode _
                        & ")  a " _
                        & " group by a.acno,RefNo,trndate,staxpattern,a.brcode "
            Else
                ssql = " select a.brcode as BranchCode ,a.acno,trndate,staxpattern,sum(Amount) as Amount,RefNo as RefNo into " & mTmpTable _
                       & " from  (select m.branchcode as Brcode,m.amount,m.TrnDate,m.auto as RefNo,g.* from monthlytransactions m,glpl g" _
                       & " where m.acno=g.acno and staxapplicable =1" _
                       & " and trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(Endate, False) & "' and status = 0" _
                       & " and authorised = 1 and crdr < 4 and isnull(systemgenerated,0)=0  " _
                       & " union all" _
                       & " select m.branchcode as Brcode,m.amount,m.TrnDate,m.auto as RefNo,g.* from dailytransactions m,glpl g" _
                       & " where m.acno=g.acno and staxapplicable =1" _
                       & " and trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(Endate, False) & "' and status = 0" _
                       & " and authorised = 1 and crdr < 4 and isnull(systemgenerated,0)=0 " _
                       & ")  a " _
                       & " group by a.acno,RefNo,trndate,staxpattern,a.brcode "
            End If
            ' The same SQL text is sent for both database types; only the third argument to
            ' OpenDataTable changes.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                dt = OpenDataTable(ssql, mTmpTable, True)
            Else
                dt = OpenDataTable(ssql, mTmpTable, False)
            End If

            ' The identity column is added after the table is filled, so existing rows get Auto
            ' values 1, 2, 3 and so on. The table name is built into the constraint name so each
            ' temporary table gets its own key name.
            ssql = "  alter table " & mTmpTable & " add Auto integer identity(1,1) constraint pk_Auto_" & mTmpTable & " primary key (auto) "

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(ssql, True, 180)
            Else
                ExecuteQuery(ssql, False, 180)
            End If

            ' Rate and charges start out empty on every row; nothing in this method fills them.
            ssql = " alter table " & mTmpTable & " add Rate smallmoney,charges money "
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ExecuteQuery(ssql, True, 180)
            Else
                ExecuteQuery(ssql, False, 180)
            End If
            ' The result is assigned only after both ALTER statements succeed; any failure is
            ' wrapped and rethrown, so no partial result is returned.
            DtServiceTaxOther = dt
        Catch Exp As Exception
            Throw LANVOVEXError(Exp, "GetServiceTaxOther", g_modName, True)
        End Try
        Return DtServiceTaxOther
    End Function

    ''' <summary>
    ''' Renames the DataTable to the temporary table name before calling UpdateDataTableOpenConn,
    ''' and returns that call's result. The caller's DataTable object keeps the new name afterwards.
    ''' </summary>
    Public Function UpdateDatatableForStaxOther(ByRef dt As DataTable, ByVal mTmpTable As String) As Boolean
        Try
            dt.TableName = mTmpTable
            UpdateDatatableForStaxOther = UpdateDataTableOpenConn(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDatatableForStaxOther", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists daily closing balances of loan and advance accounts in the account range that have at
    ''' least one limit record whose status is not 9, within the inclusive date range. It has two
    ''' modes: a transaction-wise filter, or a plain balance-against-limit filter. It returns
    ''' Nothing and sets blnData False when there are no rows or the report cannot be loaded.
    ''' </summary>
    Public Function GetCreditBalanceInLoanAndAdvance(ByRef blnData As Boolean, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mFromDate As Object, _
                                                     ByVal mToDate As Object, ByVal varWorkingDate As Date, ByVal Userid As String, _
                                                     ByVal TerminalId As Integer, ByVal pBalanceGrtThanLimit As Short, _
                                                     ByVal pSingleTransactionWise As Short) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim Crep As clsCallReport
        Dim DtReportData As DataTable
        Dim strSQL As String
        Dim strTrnMonthTable As String
        Dim strState As String = String.Empty
        Try
            ' In transaction-wise mode a CTE named trnMonth supplies transactions whose status is
            ' not 9, authorised 1 and crdr below 4. The month table name is taken from mFromDate.
            If pSingleTransactionWise = 1 Then

                strTrnMonthTable = GetTrnMonthTableName(CDate(mFromDate), True)

                ' The source for trnMonth depends on the working date. If both ends of the range
                ' equal it, the source is the daily table only. If only the end equals it, the
                ' source is the daily table unioned with the month table; for example, working
                ' date 15th with range 1st to 15th. Otherwise the source is the month table only.
                ' UNION here drops duplicate rows.
                If varWorkingDate = mFromDate AndAlso varWorkingDate = mToDate Then
                    strState = "(select acno,amount,trndate,crdr,status,authorised from dailytransactions where status <> 9 and authorised=1 and crdr < 4)"
                ElseIf varWorkingDate <> mFromDate AndAlso varWorkingDate = mToDate Then
                    strState = "(select acno,amount,trndate,crdr,status,authorised from dailytransactions where status <> 9 and authorised=1 and crdr < 4" _
                                & " union select acno,amount,trndate,crdr,status,authorised from " & strTrnMonthTable & " where status <> 9 and authorised=1 and crdr < 4) "
                Else
                    strState = "(select acno,amount,trndate,crdr,status,authorised from " & strTrnMonthTable & " where status <> 9 and authorised=1 and crdr < 4)"
                End If

                strSQL = " with trnMonth as " & strState

                ' EndDate is the next balance date for the same account, or the working date if
                ' there is none, and Days is the gap. For example, with balances on the 3rd and
                ' 7th and working date 10th, the 3rd gets EndDate 7th and Days 4, and the 7th gets
                ' 10th and 3. LA totals each account's limit amounts and takes its earliest
                ' renewal and sanction dates. trn holds each account's largest transaction amount
                ' and the date of a transaction with that amount.
                strSQL = strSQL & " Select B.TrnDate, B.AcNo, A.Name As AccountName, LA.Amount, LA.RenewalDate, LA.SanctionDate, B.ClosingBalance,  " _
                            & GetIsNullForSQL() & "((Select Min(TrnDate) From Balances Where TrnDate > B.TrnDate And AcNo = B.AcNo), '" & GetDateStringForSQL(varWorkingDate, False) & "') As EndDate, " _
                            & " DATEDIFF(Day,B.TrnDate, " & GetIsNullForSQL() & "((Select Min(TrnDate) From Balances Where TrnDate > B.TrnDate And AcNo = B.AcNo), '" & GetDateStringForSQL(varWorkingDate, False) & "')) As Days " _
                            & " From Balances B, Accounts A  left outer join (select acno,max(amount) trnAmount,(select trndate from trnMonth a where a.acno=b.acno and a.amount=max(b.amount)) trndate " _
                            & " from trnMonth b group by acno ) trn on a.acno = trn.acno " _
                            & ", (Select AcNo,SUM(Amount) as Amount,Min(RenewalDate) as RenewalDate, Min(SanctionDate) as SanctionDate From LimitAccount where " _
                            & GetIsNullForSQL() & "(Status,0) <> 9 Group By AcNo) LA " _
                            & " Where B.AcNo = A.AcNo And B.AcNo = LA.AcNo " _
                            & " And A.AcNo = LA.AcNo "
                ' Keeps balance rows dated on or after that largest transaction, only when the
                ' transaction is at least the total limit and falls after the sanction date.
                strSQL = strSQL & " and B.trndate >= trn.trndate and trn.trnamount >= LA.Amount and trn.trndate > la.sanctiondate "

                ' Both ranges are inclusive. The date range applies to the balance date, not to
                ' the transaction date.
                strSQL = strSQL & " And A.AcNo Between " & mFromAcno & " and " & mToAcno & " And B.TrnDate Between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' " _
                                & " Order by B.AcNo "
            Else
                strSQL = " Select B.TrnDate, B.AcNo, A.Name As AccountName, LA.Amount, LA.RenewalDate, LA.SanctionDate, B.ClosingBalance,  " _
                              & GetIsNullForSQL() & "((Select Min(TrnDate) From Balances Where TrnDate > B.TrnDate And AcNo = B.AcNo), '" & GetDateStringForSQL(varWorkingDate, False) & "') As EndDate, " _
                              & " DATEDIFF(Day,B.TrnDate, " & GetIsNullForSQL() & "((Select Min(TrnDate) From Balances Where TrnDate > B.TrnDate And AcNo = B.AcNo), '" & GetDateStringForSQL(varWorkingDate, False) & "')) As Days " _
                              & " From Balances B, Accounts A" _
                              & ", (Select AcNo,SUM(Amount) as Amount,Min(RenewalDate) as RenewalDate, Min(SanctionDate) as SanctionDate From LimitAccount where " _
                              & GetIsNullForSQL() & "(Status,0) <> 9 Group By AcNo) LA " _
                              & " Where B.AcNo = A.AcNo And B.AcNo = LA.AcNo " _
                              & " And A.AcNo = LA.AcNo "
                ' With 0, any closing balance of zero or more is kept, and a null balance counts
                ' as 0. Any other value requires the balance to reach the summed limit. For a
                ' limit of 50000, a balance of 60000 passes in both cases, while 20000 passes only
                ' with 0.
                If pBalanceGrtThanLimit = 0 Then
                    strSQL = strSQL & " And " & GetIsNullForSQL() & "(B.ClosingBalance,0) >= 0 "
                Else
                    strSQL = strSQL & " And " & GetIsNullForSQL() & "(B.ClosingBalance,0) >= LA.Amount "
                End If

                strSQL = strSQL & " And A.AcNo Between " & mFromAcno & " and " & mToAcno & " And B.TrnDate Between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' " _
                                & " Order by B.AcNo "
            End If

            ' The empty check happens before the report is loaded, so no report object is created
            ' when there is no data.
            DtReportData = OpenDataTable(strSQL, "", True)
            If DtReportData.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            Crep = New clsCallReport

            If Crep.GetReport(13494, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                Crep.m_Report.Database.Tables(0).SetDataSource(DtReportData)

                ' Header failures are caught and ignored, so the report is still returned. After
                ' the first failing object, the remaining header assignments are skipped.
                Try
                    CType(Crep.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader

                    CType(Crep.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), TextObject).Text = "Credit Balance In Loan And Advance Account "

                    CType(Crep.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(Crep.m_Report.ReportDefinition.ReportObjects.Item("txtUserId"), TextObject).Text = "User Id : " & Userid & "\" & TerminalId

                Catch exp As Exception
                End Try
                blnData = True
                Return Crep.m_Report

            Else
                blnData = False
                Return Nothing
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCreditBalanceInLoanAndAdvance", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists active accounts (status not 9) with balance-limit fields and account type, filtered by
    ''' chequebook presence according to Type. The account range applies both inside the chequebook
    ''' subquery and to the main query. A Type outside 1 to 4 adds no chequebook filter and leaves
    ''' Heading unset.
    ''' </summary>
    Public Function GetAcWithChequebookandinterbranch(ByRef blndata As Boolean, ByVal stAcno As Double, ByVal EnAcno As Double, _
                                               ByVal mBranchCode As Long, ByVal mWorkingDate As Date, _
                                               ByVal Type As Integer, ByVal BranchAry() As Integer, _
                                                      ByVal userid As String, ByVal terminalid As Integer, _
                                                      ByVal mBasetype As Short, Optional ByVal mCurrenctCode As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        '1.Active Account Having Chequebook Facility
        '2.Active Account Not Having Chequebook Facility
        '3.Chequebook Other Branch
        '4.Inter Branch Facility Not Having Chequebook 

        Dim str As New StringBuilder
        Dim dtRecord As New DataTable
        Dim ObjRepFile As New clsCallReport
        Dim Heading, strSQL As String

        Try
            If ObjRepFile.GetReport(13495, EnumClass.RptFileTypeEnum.CrystalReport, True) Then
                ' Clears the builder so the query starts empty.
                str.Length = 0
                ' The alias a matches chequebook inside the subqueries and accounts when appended
                ' at the end, so the same text filters both.
                strSQL = " and a.acno between " & stAcno & " and " & EnAcno

                str.Append(" select a.BranchCode,a.Acno,a.Name,b.WithBalLimit,b.MonthMinBal,b.clearbalance,t.code,t.alphacode,t.Accountname from accounts a,accountmaster b,accounttype t " _
                    & " where a.acno =b.acno and a.actype =t.code and a.currencycode =  t.currencycode and a.status <> 9 ")

                If Type = 1 Then
                    str.Append(" and a.acno in (select distinct acno from chequebook a where indicator <> 9 " & strSQL & " ) ")
                    Heading = " A/c Having Chequebook Facility "
                ElseIf Type = 2 Then
                    str.Append(" and a.acno Not in (select distinct acno from chequebook a where indicator <> 9 " & strSQL & " ) ")
                    Heading = " A/c does not having Chequebook Facility "
                ElseIf Type = 3 Then
                    ' Types 3 and 4 also require Allowaccessfromotherbranch to be 1, with null
                    ' treated as 0.
                    str.Append(" and " & GetIsNullForSQL() & "(Allowaccessfromotherbranch,0) = 1 and a.acno in (select distinct acno from chequebook a where indicator <> 9 " & strSQL & " ) ")
                    Heading = " A/c Having Chequebook Facility With Inter Branch Facility"
                ElseIf Type = 4 Then
                    str.Append(" and " & GetIsNullForSQL() & "(Allowaccessfromotherbranch,0) = 1 and a.acno not in (select distinct acno from chequebook a where indicator <> 9 " & strSQL & " ) ")
                    Heading = " A/c does not having Chequebook Facility With Inter Branch Facility"
                End If
                str.Append(strSQL)

                ' An empty code or ALL means every currency. Otherwise the code is uppercased and
                ' trimmed, with single quotes doubled, and compared against the uppercased column;
                ' for example, " usd " becomes 'USD'.
                If mCurrenctCode <> "" AndAlso mCurrenctCode <> "ALL" Then
                    str.Append(" and UPPER(a.currencycode) ='" & mCurrenctCode.ToUpper.Trim.Replace("'", "''") & "' ")
                End If

                dtRecord = OpenDataTable(str.ToString, "", True)
                ' The SQL is logged only after OpenDataTable returns without throwing.
                AddToLog("GetAcWithChequebookandinterbranch", str.ToString)

                If dtRecord.Rows.Count <= 0 Then

                    blndata = False
                    Return Nothing
                End If

                ObjRepFile.m_Report.Database.Tables(0).SetDataSource(dtRecord)
                Try
                    CType(ObjRepFile.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBankName"), TextObject).Text = gStrRepHeader
                    ' The working date is joined to the heading using its default string
                    ' conversion.
                    CType(ObjRepFile.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text = Heading & " As On " & mWorkingDate
                    CType(ObjRepFile.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUserId"), TextObject).Text = "User Id : " & userid & " / " & terminalid

                Catch exp As Exception
                End Try
                blndata = True
                Return ObjRepFile.m_Report
            Else
                blndata = False
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcWithChequebookandinterbranch", g_modName, True)

        Finally
            ' Clearing these locals does not affect the report reference already returned to the
            ' caller.
            dtRecord = Nothing
            ObjRepFile = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Lists closing balances of accounts with BASETYPE 1 that appear in GROUPBALANCEACCOUNTS, for
    ''' one branch over an inclusive date range, ordered by account and date. When mZeroBalance is
    ''' True, rows with a zero closing balance are excluded.
    ''' </summary>
    Public Function GetGLPLBankWiseBalance(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mZeroBalance As Boolean, ByVal mBranchCode As Integer, ByVal mworkingdate As Date, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim ObjRepFile As New clsCallReport
        Dim DTRecord As New DataTable
        Dim strSQL As String
        Try
            strSQL = "SELECT A.NAME, B.ACNO, B.BRANCHCODE, B.CLOSINGBALANCE, B.TRNDATE " _
                       & "  FROM ACCOUNTS A, BALANCES B, GROUPBALANCEACCOUNTS C " _
                       & "  WHERE BASETYPE = 1 AND A.ACNO = B.ACNO AND B.ACNO = C.ACNO AND " _
                       & " B.TRNDATE BETWEEN '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "'" _
                       & " AND '" & mToDate.ToString(SQLDATEFORMAT(False)) & "'  AND B.BRANCHCODE = " & mBranchCode

            If mZeroBalance = True Then
                strSQL = strSQL & " And B.CLOSINGBALANCE <> 0 "
            End If

            strSQL = strSQL & " ORDER BY B.ACNO, B.TRNDATE"

            ' The report is loaded before the query runs. If loading fails, the function ends
            ' without assigning a result, so the caller gets Nothing and blnData keeps its
            ' incoming value.
            If ObjRepFile.GetReport(13498, EnumClass.RptFileTypeEnum.CrystalReport, True) Then

                ' The result is checked for both Nothing and zero rows before binding.
                DTRecord = OpenDataTable(strSQL, DTRecord, "", True)
                If DTRecord Is Nothing OrElse DTRecord.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                ObjRepFile.m_Report.Database.Tables(0).SetDataSource(DTRecord)

                ' This header assignment has no inner Try, so a missing text object ends in
                ' LANVOVEXError.
                CType(ObjRepFile.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("tBoxBankTitle"), TextObject).Text = gStrRepHeader

                ' Both dates are shown as dd/MM/yyyy, whatever SQLDATEFORMAT produced for the
                ' query.
                CType(ObjRepFile.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("tBoxReportTitle"), TextObject).Text = "GL/PL BANK WISE BALANCE FROM " & mFromDate.ToString("dd/MM/yyyy") & " TO " & mToDate.ToString("dd/MM/yyyy")

                blnData = True
                Return ObjRepFile.m_Report
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGLPLBankWiseBalance", g_modName, True)
        End Try
    End Function

End Class
