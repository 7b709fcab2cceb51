' Builds four Crystal Reports documents from banking data: an interest-rate-wise register, an
' overdraft interest register, an ACSS transaction report and a change-history report for day end.
' Each method assembles SQL text in a StringBuilder, logs or runs it through OpenDataTable, binds
' the resulting DataTable to table 0 of a report loaded by clsCallReport.GetReport, and sets
' header text objects from the title, gStrRepHeader and the user and terminal. The ByRef data flag
' tells the caller whether rows were found; when the query returns no rows the method exits with
' blnData False and the function returns Nothing. Exceptions from the outer block are wrapped by
' LANVOVEXError and rethrown.
#Region "Imports"

Imports System.Data
Imports System.Data.OracleClient
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass

#End Region

Partial Public Class ClsReport2 : Inherits clsCommon

#Region "Modular Variables"

#End Region

#Region "Interest Wise Report"

    ''' <summary>
    ''' Returns a rate-wise register that combines running accounts with a fixed rate (base types 2
    ''' and 3) and deposit accounts (base type 6). detSumm = 2 loads the summary layout and any
    ''' other value loads the detail layout. pFAcType to PTAcType is an inclusive account-type
    ''' range. CummuNoncummulative 1 or 2 narrows deposits by interest indicator, and any other
    ''' value leaves them unfiltered. The three maturity flags only filter the deposit half of the
    ''' query.
    ''' </summary>
    Function GetIntRateWiseRegister(ByRef blnData As Boolean, ByVal pFAcType As Integer, _
                                    ByVal PTAcType As Integer, ByVal mworkingdate As Date, _
                                    ByVal mbranchcode As Int16, ByVal userid As String, _
                                    ByVal terminalid As Integer, Optional ByVal detSumm As Int16 = 1, _
                                    Optional ByVal pBaseType As Int16 = 0, _
                                    Optional ByVal CummuNoncummulative As Int16 = 0, _
                                    Optional ByVal pUnMatured As Boolean = False, _
                                    Optional ByVal pMaturedButNotPaid As Boolean = False, _
                                    Optional ByVal pMaturedAndOverdue As Boolean = False) _
                                    As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mSql As New StringBuilder
        Dim mDt As DataTable
        Dim rptObj As clsCallReport
        Dim mIsNullStr As String
        rptObj = New clsCallReport
        ' The returned text is placed directly before "(column,0)", so it must be the database's
        ' null-replacement function name.
        mIsNullStr = GetIsNullForSQL()
        Try
            ' The report is loaded before the query runs, so a load failure skips the query and
            ' sets blnData to False.
            If rptObj.GetReport(IIf(detSumm = 2, ReportId.FdcbsrateMaturitySumm, ReportId.FdcbsrateMaturityDet), RptFileTypeEnum.CrystalRptFile, True) Then
                ' detSumm is emitted as a literal column so that every row carries the chosen mode
                ' to the report. The outer alias names come from this first branch. The deposit
                ' branch fills them by position: at.code becomes actype, interestrate becomes
                ' rate1 and Amount becomes OutBal.
                mSql.Append(" select " & detSumm & " detSumm,a.* from (select a.basetype,a.acno,a.name,a.actype ,at.AccountName, i.rate1,  am.ClearBalance as OutBal,0.0 as DueInterest,0 as interestindicator ")
                mSql.Append(" from IntRateMaster i,AccountMaster am,Accounts a ,AccountType at ")
                ' Branch filtering is added only when the branch is not the head-office code, so
                ' the head office sees all branches.
                mSql.Append(" where a.acno = am.acno and i.acno = a.acno " & IIf(mbranchcode <> HOBRANCHCODE, " and a.branchcode= " & mbranchcode, ""))
                ' Accounts with status 9 are still listed if their closing date falls after the
                ' working date, so the register reflects accounts that were open on that date.
                mSql.Append(" and (" & mIsNullStr & "(a.status,0)<>9  or (" & mIsNullStr & "(a.status,0) = 9 and a.closingdate >'" & GetDateStringForSQL(mworkingdate, False) & "'))  ")
                mSql.Append(" and a.BaseType in (2,3)  and a.actype = at.code and a.currencycode = at.currencycode ")
                mSql.Append(" and a.actype between " & pFAcType & " and " & PTAcType)
                If pBaseType <> 0 Then mSql.Append(" and a.basetype = " & pBaseType)
                ' Only rate type 2 rows with a non-zero rate feed the first branch.
                mSql.Append(" and i.RateType = 2  and " & mIsNullStr & "(i.rate1,0) <> 0 ")
                mSql.Append(" union all ")
                ' Deposit rows report the deposit amount as the outstanding balance and the
                ' interest amount as DueInterest. The first branch has no such data, so it
                ' supplies 0.0 and indicator 0 instead.
                mSql.Append(" select a.basetype,a.acno,a.name,at.code ,at.accountname,d.interestrate," & mIsNullStr & "(d.DepositAmount,0) as Amount," & mIsNullStr & "(d.InterestAmount,0) as DueInterest,d.interestindicator ")
                mSql.Append(" from depositmaster d  ,Accounts a ,AccountType at ")
                mSql.Append(" where d.acno = a.acno and a.basetype=6 " & IIf(mbranchcode <> HOBRANCHCODE, " and a.branchcode= " & mbranchcode, "") & " and a.actype = at.code and a.currencycode = at.currencycode  ")
                mSql.Append(" and a.actype between " & pFAcType & " and " & PTAcType)
                If pBaseType <> 0 Then mSql.Append(" and a.basetype = " & pBaseType)
                mSql.Append(" and (" & mIsNullStr & "(d.status,0)<>9  or (" & mIsNullStr & "(d.status,0) = 9 and d.closingdate >'" & GetDateStringForSQL(mworkingdate, False) & "'))  ")
                mSql.Append(" and d.interestrate > 0 ")
                If CummuNoncummulative = 1 Then       'Cummullative
                    mSql.Append(" and d.interestindicator = 1 ")
                ElseIf CummuNoncummulative = 2 Then   'NonCummullative
                    mSql.Append(" and d.interestindicator = 2 ")
                End If
                ' The maturity flags are joined with AND. Setting pUnMatured together with either
                ' matured flag therefore requires both maturitydate > date and maturitydate <=
                ' date, which leaves no deposit rows.
                If pUnMatured Then
                    mSql.Append(" and d.maturitydate > '" & GetDateStringForSQL(mworkingdate, False) & "' ")
                End If
                If pMaturedButNotPaid Then
                    mSql.Append(" and d.maturitydate <= '" & GetDateStringForSQL(mworkingdate, False) & "' and d.overduedate is null")
                End If
                If pMaturedAndOverdue Then
                    mSql.Append(" and d.maturitydate <= '" & GetDateStringForSQL(mworkingdate, False) & "' and d.overduedate is not null ")
                End If
                ' With no maturity flag set, a deposit is kept only if it has no overdue date,
                ' whatever its maturity.
                If pUnMatured = False And pMaturedButNotPaid = False And pMaturedAndOverdue = False Then
                    mSql.Append(" and d.overduedate is null")
                End If
                ' The ORDER BY uses the first branch's column names, which apply to the whole
                ' union.
                mSql.Append(" ) a order by basetype,actype ,accountname,rate1 ")
                AddToLog("GetIntRateWiseRegister", mSql.ToString)
                mDt = OpenDataTable(mSql.ToString, "", True)

                If mDt.Rows.Count = 0 Then
                    blnData = False : Exit Function
                End If
                rptObj.m_Report.Database.Tables(0).SetDataSource(mDt)
                ' The title says "Detail" only when detSumm = 1, while the layout choice above
                ' tests detSumm = 2.
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "  Interest RateWise Report (" & IIf(detSumm = 1, "Detail", "Summary") & ") As on date " & mworkingdate
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True : GetIntRateWiseRegister = rptObj.m_Report
            Else
                blnData = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntRateWiseRegister", g_modName, True)
        Finally
            ' Clearing the locals after Return or Exit Function does not affect the value already
            ' assigned to the function name.
            mSql = Nothing : mDt = Nothing
        End Try
    End Function

#End Region

#Region "Interest In ODWise Report"

    ''' <summary>
    ''' Returns an advance register for accounts of base types 4 and 5 that had interest applied
    ''' between fromDate and toDate. Each account shows the summed interest, its current rate type 2
    ''' rate, any open limits and its balance as of the working date.
    ''' </summary>
    Function GetODInterestRegister(ByRef blnData As Boolean, ByVal pFAcType As Integer, _
                                    ByVal PTAcType As Integer, ByVal fromDate As Date, ByVal toDate As Date, _
                                    ByVal mworkingdate As Date, ByVal mbranchcode As Int16, _
                                   ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mSql As New StringBuilder
        Dim mDt As DataTable
        Dim rptObj As clsCallReport
        ' Stays empty unless DBType is Oracle or SQL Server. The SELECT relies on it for the
        ' trailing openingbalance column.
        Dim mIsNullOpenBal As String = ""
        rptObj = New clsCallReport
        Try
            If rptObj.GetReport(ReportId.ODInterestWiseAnalysis, RptFileTypeEnum.CrystalRptFile, True) Then

                Select Case DBType
                    Case DataBaseTypeEnum.ORACLE
                        ' The opening balance is found in three steps. First, the closing balance
                        ' on the working date is used. If there is none, the opening balance of
                        ' the earliest later balances row is used. If that is also missing, the
                        ' account's own opening balance is used, and a null there becomes 0.
                        mIsNullOpenBal = "nvl((select closingbalance from balances b where b.branchcode=a.branchcode and b.acno=a.acno and b.trndate='" & GetDateStringForSQL(mworkingdate, False) & "' and rownum < 2),nvl((select openingbalance from balances b where b.branchcode=a.branchcode and b.acno = a.acno and b.trndate = (select min(b2.trndate) from balances b2 where b2.branchcode=a.branchcode and b2.acno = a.acno and b2.trndate>'" & GetDateStringForSQL(mworkingdate, False) & "') and rownum < 2),nvl(a.openingbalance,0))) as openingbalance "
                    Case DataBaseTypeEnum.SQLSERVER
                        ' Same fallback chain in SQL Server syntax. TOP 1 with ORDER BY trndate
                        ' picks the earliest later row, where the Oracle form uses MIN(trndate).
                        mIsNullOpenBal = "isnull((select top 1 closingbalance from balances b where b.branchcode=a.branchcode and b.acno=a.acno and b.trndate='" & GetDateStringForSQL(mworkingdate, False) & "' ),isnull((select top 1 openingbalance from balances b where b.branchcode=a.branchcode and b.trndate>'" & GetDateStringForSQL(mworkingdate, False) & "'  and b.acno = a.acno order by b.trndate),isnull(a.openingbalance,0))) as openingbalance "
                End Select

                mSql.Append(" select a.acno,a.name,ir.rate1,im.amount InterestAmount,Lm.Amount LimitAmount,Lm.SanctionDate,Lm.RenewalDate,lm.effectivedate,Lm.DrawingPower,a.actype,act.accountname AcTypeName, ")
                mSql.Append(mIsNullOpenBal)
                ' Interest is pre-aggregated per account over the inclusive apply-date range. The
                ' inner join below therefore drops accounts with no interest in that period.
                mSql.Append(" from (select acno,sum(amount) amount from interestmaster where intApplyDate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' group by acno) im ")
                ' Closed accounts are kept only if they closed on or after fromDate.
                mSql.Append(" inner join Accounts a on im.acno = a.acno and (a.status <> 9 or (a.status = 9 and a.closingdate >='" & GetDateStringForSQL(fromDate, False) & "')) and a.basetype in (4,5) ")
                mSql.Append(" inner join accounttype act on  a.actype=act.code and a.currencycode = act.currencycode and a.basetype = act.basetype ")
                ' Of the rate type 2 rows whose start-to-end range covers the working date, the
                ' one with the highest auto value wins. Accounts without such a row drop out
                ' because this is an inner join.
                mSql.Append(" inner join intratemaster ir on a.acno = ir.acno and ir.Auto=(select MAX(ir1.auto) from IntRateMaster ir1 where ir1.Acno=ir.Acno and ir1.ratetype=2 and '" & GetDateStringForSQL(mworkingdate, False) & "' between ir1.startingdate and ir1.endingdate) ")
                ' Limits are summed per account, using only rows with Todatint 0 and status not 9.
                ' For sanction, renewal and effective dates the earliest value is kept. The left
                ' join keeps accounts that have no limit, with null limit columns.
                mSql.Append(" left outer join (select acno,sum(amount) amount,min(sanctiondate) sanctiondate,min(RenewalDate) RenewalDate,sum(DrawingPower) DrawingPower,min(effectivedate) effectivedate from LimitAccount where " & GetIsNullForSQL() & "(Todatint,0)=0 and " & GetIsNullForSQL() & "(status,0)<>9  group by AcNo) lm on a.Acno=lm.AcNo ")
                ' Unlike the rate-wise report, the branch filter here is always applied, even for
                ' the head-office code.
                mSql.Append(" where a.branchcode = " & mbranchcode & " and  a.actype between " & pFAcType & " and " & PTAcType)
                mSql.Append(" order by a.acno ")

                AddToLog("GetODInterestRegister", mSql.ToString)
                mDt = OpenDataTable(mSql.ToString, "", True)

                If mDt.Rows.Count = 0 Then
                    blnData = False : Exit Function
                End If
                rptObj.m_Report.Database.Tables(0).SetDataSource(mDt)
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Advance Register for period of " & fromDate.ToString("dd/MM/yyyy") & " and " & toDate.ToString("dd/MM/yyyy") & " AS on " & mworkingdate.ToString("dd/MM/yyyy")
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True : GetODInterestRegister = rptObj.m_Report
            Else
                blnData = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetODInterestRegister", g_modName, True)
        Finally
            mSql = Nothing : mDt = Nothing
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Returns authorised, non-cancelled transactions whose VoucherTakenFrom is 1065, for a date
    ''' range and an inclusive range of transactioncode values taken from the branch parameters. The
    ''' query runs before the report is loaded.
    ''' </summary>
    Function GetACSSTransactionReport(ByRef blndata As Boolean, _
                                        ByVal pCurrencyCode As String, _
                                        ByVal pFromDate As Date, _
                                        ByVal pToDate As Date, _
                                        ByVal pFromBranch As Integer, _
                                        ByVal pToBranch As Integer, _
                                        ByVal pWorkingDate As Date, _
                                        ByVal pUserId As String, _
                                        ByVal pNode As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mSQl As New StringBuilder
        Dim rptObj As clsCallReport
        Dim mDt As New DataTable
        Dim tblName As String
        Dim strChoice As New StringBuilder
        Try
            ' The source table depends on the dates. A from date on or after the working date
            ' reads Dailytransactions. An earlier range within one calendar month reads that
            ' month's Trn table, named from the month name and year. An earlier range that crosses
            ' months reads MonthlyTrnView.
            tblName = "Dailytransactions"
            If pFromDate < pWorkingDate Then
                If pFromDate.Month = pToDate.Month And pFromDate.Year = pToDate.Year Then
                    tblName = "Trn" & GetMonthName(pFromDate.Month, True) & pFromDate.Year
                Else
                    tblName = "MonthlyTrnView"
                End If
            End If

            mSQl.Append("select d.trndate,d.branchcode,d.transactioncode,d.currencycode,d.auto,d.tdbatchnumber,  d.scrollid,d.entrytime,d.AuthorisationTime,d.acno,a.name,d.type,d.crdr,d.amount,d.currencyamount,d.particulars,  d.operator,u1.AlphaCode as OprAlpha  from accounts a," & tblName & " d   left outer join Users u1 on d.Operator=u1.code  where d.acno = a.acno And d.status = 0 And d.authorised = 1  and d.VoucherTakenFrom=" & 1065 & " and d.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'  and d.transactioncode between " & pFromBranch & " and " & pToBranch)
            ' The currency filter is skipped for an empty string or "ALL". Otherwise the code is
            ' trimmed, upper-cased and has single quotes doubled, then compared with the
            ' upper-cased column.
            If pCurrencyCode <> "" And pCurrencyCode <> "ALL" Then mSQl.Append(" and UPPER(d.currencycode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "'")

            ' When the range starts before the working date and reaches it, the same query is
            ' appended a second time with every occurrence of the table name replaced by
            ' Dailytransactions. This covers the days not yet moved out of the daily table. The
            ' ORDER BY added next applies to the whole union.
            If pFromDate < pWorkingDate And pToDate >= pWorkingDate Then
                mSQl.Append(" UNION ALL " & mSQl.ToString.Replace(tblName, "Dailytransactions"))
            End If

            mSQl.Append(" order by tdbatchnumber,auto")
            mDt = OpenDataTable(mSQl.ToString, "", True)
            If mDt.Rows.Count <= 0 Then
                blndata = False : Exit Function
            End If
            rptObj = New clsCallReport
            If rptObj.GetReport(CInt(ReportOnScreenApproach.AcssTransactionReport), RptFileTypeEnum.CrystalRptFile, True) Then
                rptObj.m_Report.Database.Tables(0).SetDataSource(mDt)
                ' Header text failures are swallowed, so a missing text object still lets the
                ' bound report be returned.
                Try

                    ' The title shows a single branch when both ends of the range match, and a
                    ' "from to" range otherwise.
                    If pFromBranch <> pToBranch Then
                        strChoice.Append(" For Branch " & pFromBranch & " to " & pToBranch)
                    Else
                        strChoice.Append(" For Branch " & pFromBranch)
                    End If
                    CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " ACSS Transaction Report For Date " & pFromDate.ToString("dd/MM/yyyy") & " to " & pToDate.ToString("dd/MM/yyyy") & strChoice.ToString
                    CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & pUserId & "/" & pNode
                    CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                Catch ex As Exception
                End Try
            Else
                Exit Function
            End If
            blndata = True : Return rptObj.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetACSSTransactionReport", g_modName, True)
        Finally
            mDt = Nothing
            rptObj = Nothing
            If mSQl IsNot Nothing Then mSQl.Length = 0 : mSQl = Nothing
            If strChoice IsNot Nothing Then strChoice.Length = 0 : strChoice = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns change-history rows from pFromDate to pToDate inclusive, joined to their table and
    ''' field descriptions. The operator, supervisor and verifier codes are each resolved to an
    ''' alpha code by a scalar subquery on USERS.
    ''' </summary>
    Public Function GetChangeHistoryReportForDayend(ByRef blndata As Boolean, _
                                         ByVal pReportType As Int16, _
                                         ByVal pFromDate As Date, _
                                         ByVal pToDate As Date, _
                                         ByVal pWorkingDate As Date, _
                                         ByVal pUserId As String, _
                                         ByVal pNode As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim mSQl As New StringBuilder
        Dim rptObj As clsCallReport
        Dim mDt As New DataTable
        Dim strChoice As New StringBuilder
        Try
            ' Only field descriptions with tabletype 2 are matched. Rows are ordered by correction
            ' date, then table name, then field code.
            mSQl.Append("select T.TABLENAME,C.BRANCHCODE,C.TABLECODE,C.FIELDCODE,T.FIELDNAME,T.FIELDDESCRIPTION,  C.OLDVALUE,C.NEWVALUE,C.OLDDESC,C.NEWDESC,C.ACNO,C.DEPOSITNUMBER,C.CORRDATE,C.OPERATOR,  C.SUPERVISOR,C.NODE,C.VERIFYBY , (SELECT ALPHACODE FROM USERS WHERE code =c.operator) as Opr,  (SELECT ALPHACODE FROM USERS WHERE code =c.Supervisor) as Spr, (SELECT ALPHACODE FROM USERS WHERE code =c.VERIFYBY) as verify  from changehistory  c,TableAndFieldNames t   where c.tablecode = t.tablenumber And t.fieldnumber = c.fieldcode And t.tabletype = 2  and c.CORRDATE between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' order by CORRDATE,Tablename,fieldcode ")
            mDt = OpenDataTable(mSQl.ToString, "", True)
            If mDt.Rows.Count <= 0 Then
                blndata = False : Exit Function
            End If
            rptObj = New clsCallReport
            If rptObj.GetReport(CInt(ReportOnScreenApproach.ChangeHistoryDayEndReport), RptFileTypeEnum.CrystalRptFile, True) Then
                rptObj.m_Report.Database.Tables(0).SetDataSource(mDt)
                ' strChoice is never appended to in this method, so the title ends after the date
                ' range.
                Try
                    CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txttitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " History Of Control Change For Date " & pFromDate.ToString("dd/MM/yyyy") & " to " & pToDate.ToString("dd/MM/yyyy") & strChoice.ToString
                    CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(rptObj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtUID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & pUserId & "/" & pNode

                Catch ex As Exception
                End Try
            Else
                Exit Function
            End If
            ' rptObj is set to Nothing in Finally after this Return has already evaluated
            ' m_Report, so the caller still receives the document.
            blndata = True : Return rptObj.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChangeHistoryReportForDayend", g_modName, True)
        Finally
            mDt = Nothing
            rptObj = Nothing
            If mSQl IsNot Nothing Then mSQl.Length = 0 : mSQl = Nothing
            If strChoice IsNot Nothing Then strChoice.Length = 0 : strChoice = Nothing
        End Try
    End Function

End Class
