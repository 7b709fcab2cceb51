' Builds three Crystal Reports documents from customer and loan data: a duplicate-customer list, a
' due-instalment register and a per-account-type loan summary. Each report method first loads its
' template through clsCallReport.GetReport, then builds SQL for the active DBType (Oracle with
' NVL, otherwise isnull/TOP), logs it with AddToLog, fills a DataTable with OpenDataTable, binds
' that table to the report's first table and writes the page-header text objects. An empty result
' sets the ByRef blnData to False and returns Nothing; otherwise blnData becomes True and
' RepCall.m_Report is returned. Any exception is wrapped by LANVOVEXError and rethrown. ToCodeList
' rewrites caller-supplied account-type lists into plain integers before they are placed in IN
' clauses.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' Pairs each customer A with every other customer B opened in the date range when they share a
    ''' PAN, a passport number or a citizen id, or share both birth date and name. Because A is not
    ''' limited to the range, an older customer can appear matched to a new one. Two new customers
    ''' that match each other produce two rows, (A,B) and (B,A).
    ''' </summary>
    Public Function GetDuplicateCustOpenedList(ByRef blnData As Boolean, _
       ByVal mvarOpenDate As Date, _
      ByVal mbranchcode As Int16, _
      ByVal mvarWorkingDate As Date, _
      ByVal userid As String, _
      ByVal terminalid As Integer, _
  Optional ByVal toDate As Object = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim SQLStr As String
        Dim RepCall As New clsCallReport
        Dim mtable As DataTable
        Dim mOnDateStr As String = ""
        Try

            ' toDate is optional. When it is omitted, the range collapses to the open date alone,
            ' so both ends of the BETWEEN use mvarOpenDate and the title takes the single-day form
            ' below.
            If toDate = Nothing Then
                toDate = mvarOpenDate
            End If

            ' The SQL text is only built when template 10215 loads.
            If RepCall.GetReport(10215, RptFileTypeEnum.Normal, True) = True Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Each by* column holds the shared value when A and B agree on that field and
                    ' an empty string otherwise, so the report can show which rule caused the
                    ' pairing. A.Code <> B.Code stops a customer matching itself. The unqualified
                    ' Status resolves to A, because the B subquery exposes no Status column. A
                    ' rows whose trimmed PAN is 'FORM60' are dropped, as are A rows with status 9.
                    SQLStr = " select A.Code,B.Code duplicateCode,A.CustomerType,A.Name,A.ResAddress1,A.ResAddress2,A.ResAddress3,A.ResCity,A.Pan,A.BirthDate,A.PASSPORTnumber, " & _
                    " case when A.Name = B.Name then A.Name else '' end byname," & _
                    " CASE WHEN A.PAN = B.PAN THEN A.PAN else '' end bypanno," & _
                    " CASE WHEN A.BIRTHDATE = B.BIRTHDATE THEN A.BIRTHDATE else '' end bybirthdate," & _
                    " case when A.citizenid = B.citizenid then A.citizenid else '' end bycitizenid," & _
                    " CASE WHEN A.PASSPORTnumber = B.PASSPORTnumber THEN A.PASSPORTnumber else '' END byPassportNo " & _
                    " from customer a , " & _
                    "(select Code,Name,Pan,BirthDate,PASSPORTnumber,citizenid from customer where opendate  between '" & GetDateStringForSQL(mvarOpenDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "') B  where A.Code <> B.Code " & _
                    " AND (A.PAN = B.PAN OR (A.BIRTHDATE = B.BIRTHDATE AND A.NAME = B.NAME) OR (A.PASSPORTnumber = B.PASSPORTnumber) OR (A.citizenid = B.citizenid) )" & _
                    " AND LTRIM(RTRIM(NVL(A.PAN,''))) <> 'FORM60' AND NVL(Status,0) <> 9 Order by A.Code"

                Else
                    ' Mirrors the Oracle text with isnull in place of NVL, so any change to the
                    ' matching rules must be made in both strings.
                    SQLStr = " select A.Code,B.Code duplicateCode,A.CustomerType,A.Name,A.ResAddress1,A.ResAddress2,A.ResAddress3,A.ResCity,A.Pan,A.BirthDate,A.PASSPORTnumber, " & _
                     " case when A.Name = B.Name then A.Name else '' end byname," & _
                     " CASE WHEN A.PAN = B.PAN THEN A.PAN else '' end bypanno," & _
                     " CASE WHEN A.BIRTHDATE = B.BIRTHDATE THEN A.BIRTHDATE else '' end bybirthdate," & _
                     " case when A.citizenid = B.citizenid then A.citizenid else '' end bycitizenid," & _
                     " CASE WHEN A.PASSPORTnumber = B.PASSPORTnumber THEN A.PASSPORTnumber else '' END byPassportNo " & _
                     " from customer a , " & _
                     "(select Code,Name,Pan,BirthDate,PASSPORTnumber,citizenid from customer where opendate between '" & GetDateStringForSQL(mvarOpenDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "') B  where A.Code <> B.Code " & _
                     " AND (A.PAN = B.PAN OR (A.BIRTHDATE = B.BIRTHDATE AND A.NAME = B.NAME) OR (A.PASSPORTnumber = B.PASSPORTnumber) OR (A.citizenid = B.citizenid) )" & _
                     " AND LTRIM(RTRIM(isnull(A.PAN,''))) <> 'FORM60' AND isnull(Status,0) <> 9 Order by A.Code"
                End If
            End If

            ' The query is logged before it runs, so a query that fails still leaves its text in
            ' the log.
            AddToLog("GetDuplicateCustOpenedList", SQLStr)

            mtable = OpenDataTable(SQLStr, "", True)
            ' On no rows, the header text objects are left untouched. Callers must test blnData or
            ' the returned Nothing.
            If mtable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            If mvarOpenDate = toDate Then
                ' A single-day run shows the open date in the title.
                mOnDateStr = " ON " & mvarOpenDate.ToString("dd/MM/yyyy")
            Else
                ' toDate is typed Object, so CDate is needed before formatting. The title then
                ' reads " For dd/MM/yyyy - dd/MM/yyyy".
                mOnDateStr = " For " & mvarOpenDate.ToString("dd/MM/yyyy") & " - " & CDate(toDate).ToString("dd/MM/yyyy")
            End If

            ' Binding uses the template loaded by GetReport, so it must come after that call has
            ' succeeded.
            RepCall.m_Report.Database.Tables(0).SetDataSource(mtable)


            ' These four object names must exist in section 0 of PageHeaderArea1 of the template.
            ' None of these lookups is shielded by its own Try.
            DirectCast(RepCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "DUPLICATE CUSTOMER OPENED REGISTER " & mOnDateStr
            DirectCast(RepCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
            DirectCast(RepCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = userid & " / " & terminalid
            ' The print timestamp uses the shared SQLDATEFORMAT(False) pattern with usCulture, so
            ' it does not depend on the machine's regional settings.
            DirectCast(RepCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = Now.ToString(SQLDATEFORMAT(False), usCulture)
            blnData = True
            Return RepCall.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDuplicateCustOpenedList", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists loan accounts (basetype 5) of one branch within an account-number range, or an
    ''' employee-id range, with an optional account-type filter. Instalment dates are filtered only
    ''' when mProgid is 79391. Balances and interest are read as of mDtpFor, or as of mworkingdate
    ''' when mDtpFor is left at its default.
    ''' </summary>
    Public Function GetDueInstallmentRegister( _
    ByRef blnData As Boolean, _
    ByVal pFAcType As Integer, _
    ByVal pTAcType As Integer, _
    ByVal pFAcno As Double, _
    ByVal pTAcno As Double, _
    ByVal mvarStDate As Date, _
    ByVal mvarEnDate As Date, _
    ByVal mProgid As Integer, _
    ByVal mworkingdate As Date, _
    ByVal mbranchcode As Int16, _
    ByVal userid As String, _
    ByVal terminalid As Integer, _
    ByVal BankNature As Integer, _
    Optional ByVal RepSubTitle As String = "", _
    Optional ByVal mEmployeeWise As Boolean = False, _
    Optional ByVal mDtpFor As Date = Nothing, _
    Optional strSelection As String = "" _
    ) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim sqlStr As New StringBuilder
        Dim strMidCashAcType, strMidLrmAcType, strMidFacAcType, strMidScmAcType As String
        Dim mtable As New DataTable
        Dim RepCall As New clsCallReport
        Dim ReportCode As Integer

        strMidCashAcType = ""
        strMidLrmAcType = ""
        strMidFacAcType = ""
        strMidScmAcType = ""

        Try

            ' mEmployeeWise picks the template (10234 instead of 10217). Further down, it also
            ' switches the range filter from l.acno to c.empid.
            If mEmployeeWise = False Then
                ReportCode = 10217
            Else
                ReportCode = 10234
            End If

            If RepCall.GetReport(ReportCode, RptFileTypeEnum.PasbookSAll, True) = True Then
                ' An empty strSelection means no account-type filter. A non-empty one is
                ' normalised by ToCodeList, which throws on any non-numeric entry.
                If strSelection.Trim.Length > 0 Then
                    strSelection = ToCodeList(strSelection)
                End If
                If DBType = DataBaseTypeEnum.Oracle Then

                    ' The Oracle query is wrapped in the derived table ab. This lets the computed
                    ' clearbalance1 also be exposed as clearbalance, the name the non-Oracle query
                    ' returns directly.
                    sqlStr.Append("select ab.*,ab.clearbalance1 as clearbalance from ( ")
                    ' IntRateMst keeps the ratetype 2 rates. Int7appldt adds drinterest and
                    ' ind7interest per applied-interest row, treating nulls as 0.
                    sqlStr.Append("With IntRateMst as (select rate1,acno from intratemaster where ratetype=2 order by auto desc),")
                    sqlStr.Append("Int7appldt as (select acno,nvl(drinterest,0)  + nvl(ind7interest,0) as Int7,intapplydate  from intapplieddetails   order by intapplydate desc)")

                    ' BankNature and mProgid are written in as constant columns, so the report can
                    ' branch on them for every row.
                    sqlStr.Append("Select l.FirstInstDate as IssueDate,l.LoanMaturityDate as ExpireDate , lm.DrawingPower,lm.LimitAmount , c.ChmName,c.SecName , " & _
                    BankNature & " as BankNature, nvl(c.EmpID,0) as EmpID,at.AccountName , " & mProgid & " as PID, " & _
                    "at.code,at.alphacode,l.Principle, a.acno,c.code as CustNo,c.Name,nvl(l.instalmentAmount,0) as instalmentAmount ," & _
                    " nvl(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal, ")

                    ' For mProgid 79391 the real l.nextInstDate is returned. Otherwise
                    ' a.Openingdate is aliased to the same name, so the column set does not
                    ' change. IntOutstanding is DueInterest minus RecInterest with nulls as 0; for
                    ' example, 500 due and 200 received gives 300.
                    sqlStr.Append(" " & IIf(mProgid = 79391, "l.nextInstDate", " a.Openingdate as nextInstDate") & " " & _
                    ",nvl(l.Dueinstalment,0) as Dueinstalment ,nvl(l.PaidInstalment,0) as PaidInstalment,(nvl(l.DueInterest,0) - nvl(l.RecInterest,0)) IntOutstanding, nvl(l.duesilentinterest,0) duesilentinterest, ")

                    ' Takes the closing balance of the earliest Balances row dated on or after the
                    ' as-of date. mDtpFor's default of Nothing equals #12:00:00 AM#, which selects
                    ' mworkingdate instead. With no such row, abs(am.clearbalance) is used.
                    sqlStr.Append(" nvl((Select  bl.Closingbalance From Balances bl  ")
                    sqlStr.Append(" where bl.BranchCode = " & mbranchcode & " And bl.Acno = a.acno and bl.trndate = (Select Min(TrnDate) From Balances b2 where b2.acno = bl.acno and b2.BranchCode = bl.BranchCode and Trndate >=  " & IIf(mDtpFor <> #12:00:00 AM#, "'" & GetDateStringForSQL(mDtpFor, False) & "'", " '" & GetDateStringForSQL(mworkingdate, False) & "'") & ")),abs(am.clearbalance)) as clearbalance1,")

                    ' Keeps one row from the CTE through rownum < 2. The result is 0 when no
                    ' interest was applied on or before the as-of date.
                    sqlStr.Append("nvl((select int7 from Int7appldt where acno=a.acno and intapplydate < ='" & GetDateStringForSQL(If(mDtpFor <> #12:00:00 AM#, mDtpFor, mworkingdate), False) & "' and rownum < 2),0) as int7int,")
                    ' PN and VPN are customer rows whose code, as text, matches c.chmname and
                    ' c.secname. Being left joins, they yield null names when nothing matches.
                    sqlStr.Append("PN.Name as PresidentNM,VPN.Name as VicePresidentNM,")

                    ' rownum < 2 keeps a single rate row per account, so the scalar subquery
                    ' cannot return several rows.
                    sqlStr.Append("(select rate1 from IntRateMst where acno = a.acno and rownum < 2) rate1 ")

                    ' The lm join attaches to loandetails l. It totals DrawingPower and Amount per
                    ' account from LimitAccount rows not at status 9. Loans with no limit rows
                    ' keep null DrawingPower and LimitAmount.
                    sqlStr.Append(" from accounts a ,customer c left outer join customer PN on c.chmname = to_char(PN.code) left outer join customer VPN on c.secname = to_char(VPN.code) ,accountmaster am,accounttype at,loandetails l ")
                    sqlStr.Append(" left outer join (select acno ,sum(DrawingPower) DrawingPower,sum(Amount) as LimitAmount from LimitAccount where nvl(status,0) <> 9 group by acno) lm on l.AcNo = lm.AcNo ")
                    sqlStr.Append(" where a.acno = l.acno and a.branchcode = l.branchcode AND a.customernumber = c.code  ")
                    sqlStr.Append(" AND am.acno = a.acno and am.branchcode = a.branchcode and at.code = a.actype  ")

                    ' When mProgid is not 79391, mvarStDate and mvarEnDate play no part in the
                    ' query.
                    sqlStr.Append(" and nvl(a.status,0) <> 9 " & IIf(mProgid = 79391, " and l.nextInstDate between '" _
                    & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'", "") & "  ")

                    sqlStr.Append(" and l.branchcode = " & mbranchcode & " and a.basetype   = 5 ")
                    ' The range is inclusive at both ends. With mEmployeeWise, bounds 100 and 120
                    ' select loans of customers whose EmpID is 100 through 120.
                    sqlStr.Append(" and " & IIf(mEmployeeWise = False, " l.acno ", " c.empid ") & " between " & pFAcno & " and " & pTAcno & "   ")

                    If strSelection.Trim.Length > 0 Then
                        sqlStr.Append(" and at.code in (" & strSelection & ") ")
                    End If

                    ' The sort direction is chosen by getBankNature(), not by the BankNature
                    ' argument: descending by first instalment date when that call returns 14,
                    ' ascending otherwise.
                    If getBankNature() = 14 Then
                        sqlStr.Append(" order by l.FirstInstDate desc ) ab ")
                    Else
                        sqlStr.Append(" order by l.FirstInstDate ) ab ")
                    End If
                Else
                    ' Unlike the Oracle text, this query selects no int7int, PresidentNM or
                    ' VicePresidentNM columns and applies no ORDER BY.
                    sqlStr.Append(" with IntRateMst as (select rate1,acno,auto from intratemaster where ratetype=2) ")

                    sqlStr.Append("Select l.FirstInstDate as IssueDate,l.LoanMaturityDate as ExpireDate , lm.DrawingPower,lm.LimitAmount , c.ChmName,c.SecName , " & _
                    BankNature & " as BankNature, isnull(c.EmpID,0) as EmpID,at.AccountName , " & mProgid & " as PID, " & _
                    "at.code,at.alphacode,l.Principle, a.acno,c.code as CustNo,c.Name,isnull(l.instalmentAmount,0) as instalmentAmount ," & _
                    " isnull(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal, ")
                    sqlStr.Append(" " & IIf(mProgid = 79391, "l.nextInstDate", " a.Openingdate as nextInstDate") & " " & _
                      ",isnull(l.Dueinstalment,0) as Dueinstalment ,isnull(l.PaidInstalment,0) as PaidInstalment,(isnull(l.DueInterest,0) - isnull(l.RecInterest,0)) IntOutstanding,isnull(l.duesilentinterest,0) duesilentinterest, ")
                    ' TOP 1 with ORDER BY TrnDate picks the earliest Balances row on or after the
                    ' as-of date, matching the Min(TrnDate) lookup in the Oracle text.
                    sqlStr.Append(" isnull((Select Top 1 bl.Closingbalance From Balances bl  ")
                    sqlStr.Append(" where bl.BranchCode = " & mbranchcode & " And bl.Acno = a.acno and bl.trndate >=  " & IIf(mDtpFor <> #12:00:00 AM#, "'" & GetDateStringForSQL(mDtpFor, False) & "'", " '" & GetDateStringForSQL(mworkingdate, False) & "'") & " Order By TrnDate),abs(am.clearbalance)) as clearbalance ")

                    ' The rate comes from the IntRateMst row with the highest auto value for the
                    ' account.
                    sqlStr.Append(" ,(select top 1 rate1 from IntRateMst where acno=a.acno order by auto desc) rate1 ")
                    sqlStr.Append(" from loandetails l ")
                    sqlStr.Append(" inner join accounts a on a.acno = l.acno and a.branchcode = l.branchcode ")
                    sqlStr.Append(" inner join customer c on a.customernumber = c.code ")
                    sqlStr.Append(" inner join accountmaster am on am.acno = a.acno and am.branchcode = a.branchcode ")
                    sqlStr.Append(" inner join accounttype at on at.code = a.actype ")
                    sqlStr.Append(" left outer join (select acno ,sum(DrawingPower) DrawingPower,sum(Amount) as LimitAmount from LimitAccount where isnull(status,0) <> 9 group by acno) lm on l.AcNo = lm.AcNo ")
                    sqlStr.Append(" where isnull(a.status,0) <> 9 " & IIf(mProgid = 79391, " and l.nextInstDate between '" _
                    & GetDateStringForSQL(mvarStDate, False) & "' and '" & GetDateStringForSQL(mvarEnDate, False) & "'", "") & "  ")
                    sqlStr.Append(" and l.branchcode = " & mbranchcode & " and a.basetype   = 5 ")
                    sqlStr.Append(" and " & IIf(mEmployeeWise = False, " l.acno ", " c.empid ") & " between " & pFAcno & " and " & pTAcno & "   ")

                    If strSelection.Trim.Length > 0 Then
                        sqlStr.Append(" and at.code in (" & strSelection & ") ")
                    End If


                End If

                ' Here the query runs before it is logged, so a failing query reaches the Catch
                ' without being logged.
                mtable = OpenDataTable(sqlStr.ToString, "", True)

                AddToLog("GetDueInstallmentRegister", sqlStr.ToString)
            End If

            ' If GetReport returned False, mtable is still the empty DataTable created at
            ' declaration, so the method reports no data instead of using a null table.
            If mtable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            DirectCast(RepCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
            DirectCast(RepCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid
            ' RepTitle is set inside its own empty Catch, so a template without that object still
            ' renders. txtBnkName and txtUseID are not shielded this way.
            Try
                DirectCast(RepCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), TextObject).Text = RepSubTitle
            Catch ex As Exception

            End Try

            ' The data is bound only after the header text is set, the reverse of the order in
            ' GetDuplicateCustOpenedList.
            RepCall.m_Report.Database.Tables(0).SetDataSource(mtable)

            blnData = True
            Return RepCall.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDueInstallmentRegister", g_modName, True)
        Finally
            ' Clearing the locals does not affect the returned document, which is held by
            ' RepCall.m_Report.
            sqlStr = Nothing
            mtable = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Totals loan outstanding and interest outstanding per account type for one branch. When iDate
    ''' is omitted or equals mworkingdate, the live balances in accountmaster are used. Otherwise
    ''' the totals are rebuilt as of iDate from the Balances and OverDueHistory history tables.
    ''' </summary>
    Public Function GetLoanSummaryRegister(ByRef blnData As Boolean, _
          ByVal mAcType As String, _
          ByVal mworkingdate As Date, _
          ByVal mbranchcode As Int16, _
          ByVal userid As String, _
          ByVal terminalid As Integer, _
          Optional ByVal RepSubTitle As String = "", _
          Optional ByVal iDate As Object = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument


        Dim mSqlStr As String
        Dim mtable As New DataTable
        Dim RepCall As New clsCallReport

        Try

            If RepCall.GetReport(10219, RptFileTypeEnum.PasbookSAll, True) = True Then
                ' mAcType must list at least one code. An empty list yields "in ()", which the
                ' database rejects, and that error is rethrown through LANVOVEXError.
                mAcType = ToCodeList(mAcType)
                ' Or does not short-circuit, so CDate(iDate) is evaluated even when iDate is
                ' Nothing. That is harmless here, because CDate(Nothing) gives the default date.
                If iDate = Nothing Or CDate(iDate) = mworkingdate Then
                    mSqlStr = "Select at.code,at.alphacode," & GetIsNullForSQL() & _
                                "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal, sum((am.clearbalance)) as LoanOS, sum(" & GetIsNullForSQL() & "(silentinterest,0)) as IntOS  " & _
                                "from accounts a,accountmaster am ,accounttype at  where " & GetIsNullForSQL() & "(a.status, 0) <> 9  and am.acno = a.acno and at.code = a.actype  " & _
                                " and a.branchcode = " & mbranchcode & " and a.basetype   = 5 and at.code in (" & mAcType & ")   " & _
                                "group by at.code,at.alphacode,at.NoofAutomaticRenewal "
                Else
                    ' LoanOS takes the OpeningBalance of each account's earliest Balances row
                    ' dated strictly after iDate, which is the balance carried out of iDate.
                    ' Without such a row, it falls back to the accounts row's OpeningBalance.
                    ' Interest uses the earliest OverDueHistory row on or after iDate (>= rather
                    ' than >), computed as DueSilentInterest minus RecSilentInterest.
                    mSqlStr = "Select at.code,at.alphacode," & GetIsNullForSQL() & _
                                "(at.NoofAutomaticRenewal,999) as NoofAutomaticRenewal, Sum(" & GetIsNullForSQL() & "(B.OpeningBalance, A.OpeningBalance)) As LoanOS, " & _
                                "Sum(" & GetIsNullForSQL() & "(P.OSInt, 0)) As IntOS " & _
                                " from accounts a " & _
                                " Left Outer Join (Select Acno, OpeningBalance" & _
                                " From Balances A Where TrnDate = (Select Min(TrnDate)" & _
                                " From Balances B Where A.AcNo = B.AcNo And B.TrnDate > '" & GetDateStringForSQL(iDate, False) & "'" & _
                                " And B.BranchCode = " & mbranchcode & " )) B On B.AcNo = A.AcNo " & _
                                " Left Outer Join (select Acno, " & GetIsNullForSQL() & "(O.DueSilentInterest,0) - " & _
                                " " & GetIsNullForSQL() & "(O.RecSilentInterest,0) As OSInt" & _
                                " From OverDueHistory O Where O.TrnDate = (Select Min(O2.TrnDate)" & _
                                " From OverDueHistory O2 Where O2.AcNo = O.AcNo And O2.TrnDate >= '" & GetDateStringForSQL(iDate, False) & "' ) ) P On P.AcNo = A.AcNo, " & _
                                " accountmaster am ,accounttype at  where " & GetIsNullForSQL() & "(a.status, 0) <> 9  and am.acno = a.acno and at.code = a.actype  " & _
                                " and a.branchcode = " & mbranchcode & " and a.basetype   = 5 and at.code in (" & mAcType & ")   " & _
                                "group by at.code,at.alphacode,at.NoofAutomaticRenewal "
                End If

                mtable = OpenDataTable(mSqlStr, "", True)
                AddToLog("GetLoanSummaryRegister", mSqlStr)
            End If

            ' If the template failed to load, mtable is still the empty table created at
            ' declaration, so this path returns Nothing with blnData False.
            If mtable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            DirectCast(RepCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
            DirectCast(RepCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid
            Try
                DirectCast(RepCall.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), TextObject).Text = RepSubTitle
            Catch ex As Exception

            End Try

            ' The first table of the template receives one row per account type, grouped by code,
            ' alphacode and renewal count.
            RepCall.m_Report.Database.Tables(0).SetDataSource(mtable)
            blnData = True
            Return RepCall.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLoanSummaryRegister", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Splits on commas, trims spaces and single quotes, skips empty entries and parses each entry
    ''' as a Long in the invariant culture, allowing a leading sign. Any entry that does not parse
    ''' raises ArgumentException. For example, " '5', 12 ,,'007'" becomes "5,12,7", and "1 2" or
    ''' "abc" throws.
    ''' </summary>
    Private Shared Function ToCodeList(ByVal codes As String) As String
        Dim items As New System.Collections.Generic.List(Of String)
        For Each part As String In codes.Split(","c)
            Dim item As String = part.Trim().Trim("'"c).Trim()
            If item.Length = 0 Then Continue For
            Dim code As Long
            If Not Long.TryParse(item, Globalization.NumberStyles.AllowLeadingSign, Globalization.CultureInfo.InvariantCulture, code) Then
                Throw New ArgumentException("Invalid account type list.", "codes")
            End If
            items.Add(code.ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", items.ToArray())
    End Function
End Class
