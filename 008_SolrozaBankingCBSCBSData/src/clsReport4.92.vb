' Builds one of four Crystal report documents on loan and advance accounts, chosen by progId:
' limits sanctioned in a period with transaction turnover (80081), the same limits with instalment
' data (80082), loan accounts with nothing overdue in their repayment schedule (80084), or
' accounts closed in a period (any other id). Each branch loads its template through
' clsCallReport.GetReport and builds a SQL string. The shared tail runs that query, binds the rows
' to the template's first table and fills its header text objects. Report 80081 first fills a
' turnover table from the daily and/or monthly transaction tables, and its main query joins to
' that table by name. blnData tells the caller whether any rows were found.
Imports Solroza.Banking.CBS.Enums
Imports System.Globalization
Imports System.Threading
Imports Solroza.Banking.CBS.Views

Partial Public Class clsReport4
    Inherits clsCommon


#Region " Return Branch Name"


#End Region


#Region "Accounts Reports"


    ''' <summary>
    ''' blnData is set to True only when the query returns rows; on an empty result it is set to
    ''' False and Nothing is returned. limitAmount is compared with &gt;= against single
    ''' limitaccount rows, not against their totals. mworkingdate decides whether the live
    ''' dailytransactions table is read for report 80081.
    ''' </summary>
    Public Function GetClosedLoanAdvLimitAbove5Lakh(ByRef blnData As Boolean, ByVal baseType As Short, ByVal Currencycode As String, ByVal mFromBrcode As Integer, ByVal mToBrcode As Integer, ByVal mFromAcType As Integer, ByVal mToAcType As Integer, ByVal FromACNo As Double, ByVal ToACNo As Double, ByVal FromDate As Date, ByVal ToDate As Date, ByVal limitAmount As Decimal, ByVal mworkingdate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal progId As Long) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim stSql As String
        Dim mCond As String
        Dim thisculture As System.Globalization.CultureInfo
        Dim mDt As New DataTable
        Dim mRepDt As New DataTable
        Dim callRpt As New clsCallReport
        Dim subTitle As String = ""
        Dim lstrSQL As New DataTable
        Dim tblName As String = ""
        Dim repTitle As String = ""
        ' Holds the database-specific null-replacement function name, which is spliced in front of
        ' "(column,0)" so the same SQL text works on either database type.
        Dim isNullFunction As String = GetIsNullForSQL()
        Dim trnTypeTB As String = ""
        Dim mTrnYear As String = ""
        Dim mCond1 As String = ""

        thisculture = Thread.CurrentThread.CurrentUICulture
        subTitle = thisculture.TextInfo.CultureName

        Try
            ' Ids 80081, 80082 and 80084 each pick a template and query in the inner Select; every
            ' other id falls through to the closed-accounts report.
            Select Case progId
                Case 80081, 80082, 80084
                    Select Case progId
                        Case 80081

                            ' The SQL for this case is built only when GetReport loads template
                            ' 13607; repTitle below is set either way.
                            If callRpt.GetReport(13607, RptFileTypeEnum.Crystal, True) Then
                                ' Shared WHERE clause for the transaction tables: status 0,
                                ' authorised 1, type from 1 to 25, crdr above 3, trndate within
                                ' the period and acno within the account range. Both halves of
                                ' every union below reuse it.
                                mCond1 = " Where status=0 and authorised=1 and type is not null and type > 0 and type<26 and crdr > 3 and trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' and Acno between " & FromACNo & " and " & ToACNo & ""


                                Select Case DBType
                                    Case DataBaseTypeEnum.SQLServer
                                        ' The leading '#' makes this a SQL Server local temporary
                                        ' table. The name adds a 12-hour hhmmss time, a random 0
                                        ' to 999 and the terminal id. At 02:15:07 with Rnd 0.4567
                                        ' on terminal 12, it is "#tmpTrnMonth02150745612".
                                        mTrnYear = "#tmpTrnMonth" & Now.ToString("hhmmss") & Int((Rnd() * 1000)) & terminalid
                                        ' The source tables depend on where the period falls
                                        ' against the working date. Take a working date of 15 Mar.
                                        ' 15 Mar to 15 Mar reads only dailytransactions. 1 Feb to
                                        ' 20 Feb reads that month's table. 1 Mar to 15 Mar reads
                                        ' that month's table plus dailytransactions. 10 Feb to 15
                                        ' Mar reads monthlytransactions plus dailytransactions.
                                        ' Any other period reads monthlytransactions alone.
                                        If FromDate = mworkingdate And ToDate = mworkingdate Then
                                            trnTypeTB = " select acno,amount,Type,status,authorised,trndate,crdr into " & mTrnYear & " from dailytransactions" & mCond1
                                        Else
                                            If FromDate.Month = ToDate.Month AndAlso FromDate.Year = ToDate.Year AndAlso ToDate <> mworkingdate Then
                                                ' The single-month table is named from FromDate,
                                                ' which is valid here because both dates fall in the
                                                ' same month and year.
                                                trnTypeTB = GetTrnMonthTableName(FromDate, True)
                                                trnTypeTB = "select acno,amount,Type,status,authorised,trndate,crdr  into " & mTrnYear & " from " & trnTypeTB & mCond1
                                            Else
                                                If FromDate.Month = ToDate.Month AndAlso FromDate.Year = ToDate.Year AndAlso ToDate = mworkingdate Then
                                                    trnTypeTB = GetTrnMonthTableName(FromDate, True)
                                                    trnTypeTB = " select acno,amount,Type,status,authorised,trndate,crdr into " & mTrnYear & " from (select acno,amount,Type,status,authorised,trndate,crdr from " & trnTypeTB & mCond1
                                                    ' UNION ALL keeps every row from both sources, so
                                                    ' turnover sums all qualifying amounts from both
                                                    ' tables.
                                                    trnTypeTB = trnTypeTB & " union all select acno,amount,Type,status,authorised,trndate,crdr from dailytransactions " & mCond1 & ") a"
                                                Else

                                                    If (FromDate.Month <> ToDate.Month OrElse FromDate.Year <> ToDate.Year) AndAlso ToDate = mworkingdate Then
                                                        trnTypeTB = " select acno,amount,Type,status,authorised,trndate,crdr into " & mTrnYear & " from (select acno,amount,Type,status,authorised,trndate,crdr from monthlytransactions " & mCond1
                                                        trnTypeTB = trnTypeTB & " union all select acno,amount,Type,status,authorised,trndate,crdr from dailytransactions" & mCond1 & ") a"
                                                    Else
                                                        trnTypeTB = "select acno,amount,Type,status,authorised,trndate,crdr  into " & mTrnYear & " from monthlytransactions" & mCond1 & " "
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' The temporary table must exist and be filled before the
                                        ' main query joins to it by name.
                                        ExecuteQuery(trnTypeTB, False, 180)

                                    Case DataBaseTypeEnum.Oracle
                                        ' There is no '#' prefix on Oracle, so the turnover data
                                        ' goes into an ordinary table made with CREATE TABLE ...
                                        ' AS SELECT.
                                        mTrnYear = "tmpTrnMonth" & Now.ToString("hhmmss") & Int((Rnd() * 1000)) & terminalid
                                        If FromDate = mworkingdate And ToDate = mworkingdate Then
                                            trnTypeTB = " create table " & mTrnYear & " as select acno,amount,Type,status,authorised,trndate,crdr from dailytransactions" & mCond1
                                        Else
                                            If FromDate.Month = ToDate.Month AndAlso FromDate.Year = ToDate.Year AndAlso ToDate <> mworkingdate Then
                                                trnTypeTB = GetTrnMonthTableName(FromDate, True)
                                                trnTypeTB = "create table " & mTrnYear & " as select acno,amount,Type,status,authorised,trndate,crdr from " & trnTypeTB & mCond1
                                            Else
                                                If FromDate.Month = ToDate.Month AndAlso FromDate.Year = ToDate.Year AndAlso ToDate = mworkingdate Then
                                                    trnTypeTB = GetTrnMonthTableName(FromDate, True)
                                                    ' The derived table of the union is given the alias
                                                    ' "dual" here.
                                                    trnTypeTB = "create table " & mTrnYear & " as select * from (select acno,amount,Type,status,authorised,trndate,crdr from " & trnTypeTB & mCond1
                                                    trnTypeTB = trnTypeTB & " union all select acno,amount,Type,status,authorised,trndate,crdr from dailytransactions " & mCond1 & ") dual "
                                                Else
                                                    If (FromDate.Month <> ToDate.Month OrElse FromDate.Year <> ToDate.Year) AndAlso ToDate = mworkingdate Then
                                                        trnTypeTB = "create table " & mTrnYear & " as select * from (select acno,amount,Type,status,authorised,trndate,crdr from monthlytransactions " & mCond1
                                                        trnTypeTB = trnTypeTB & " union all select acno,amount,Type,status,authorised,trndate,crdr from dailytransactions" & mCond1 & ") dual "
                                                    Else
                                                        trnTypeTB = "create table " & mTrnYear & " as select acno,amount,Type,status,authorised,trndate,crdr from monthlytransactions" & mCond1 & ""
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ExecuteQuery(trnTypeTB, True, 180)

                                End Select

                                ' mCond is appended to the ON clause of the inner join with
                                ' accounttype, where it filters like a WHERE clause. Accounts with
                                ' status 9 stay in if their closing date is on or after ToDate.
                                ' With ToDate 15 Mar, an account closed 20 Mar is listed and one
                                ' closed 10 Mar is not.
                                mCond = " and a.basetype=" & baseType & " And a.BranchCode between " & mFromBrcode & " and " & mToBrcode & " and a.actype between " & mFromAcType & " and " & mToAcType & " And a.AcNo Between " & FromACNo & " And " & ToACNo & " And ((a.status<> 9) or (a.status=9 and a.closingdate >= '" & GetDateStringForSQL(ToDate, False) & "')) "

                                ' The limitaccount subquery keeps only single limit rows of at
                                ' least limitAmount sanctioned in the period, then sums them per
                                ' account. With a 500000 threshold, rows of 600000 and 100000 give
                                ' a sanctionamount of 600000, and two rows of 300000 drop the
                                ' account. The left joins leave securityvalue and turnoveramt null
                                ' where no row matches. A missing lien count makes the CASE yield
                                ' 'N'.
                                stSql = " select at.code,at.AlphaCode,a.basetype,a.branchcode ,a.acno,a.name,la.sanctiondate,la.renewaldate, " & _
                                 "   la.sanctionamount,am.clearbalance,am.interestind7,am.currentbd,st.descr SecurityDescr,sd.securityvalue," & _
                                 "case when l.liencount > 0 then 'Y' else 'N' end lienonsecurity,trn.turnoveramt " & _
                                 " from accounts a inner join accounttype at on a.actype = at.code and a.basetype= at.basetype and a.currencycode = at.currencycode " & mCond & _
                                 " inner join accountmaster am on a.acno = am.acno " & _
                                 " inner join (select la.acno,min(la.sanctiondate) sanctiondate,min(la.renewaldate) renewaldate,sum(la.amount) sanctionamount " & _
                                 " from limitaccount la where la.status <> 9 And la.sanctiondate Between '" & GetDateStringForSQL(FromDate, False) & "' And '" & GetDateStringForSQL(ToDate, False) & "' " & _
                                 " and la.AcNo Between " & FromACNo & " And " & ToACNo & " and la.amount >= " & limitAmount & " group by la.acno) la on a.acno = la.acno " & _
                                 " inner join securitybasetype st on at.securitytype = st.code " & _
                                 " left outer join (select acno,sum(valuen) securityvalue from securitydata where fieldnumber=99 and " & isNullFunction & "(status,0) <> 9 and AcNo Between " & FromACNo & " And " & ToACNo & " group by acno) sd on la.acno = sd.acno " & _
                                 " left outer join (select lienforaccount,count(*) liencount from lien where " & isNullFunction & "(indicator,0)<>9  and lienforaccount Between " & FromACNo & " And " & ToACNo & " group by lienforaccount) l on la.acno = l.lienforaccount  " & _
                                 " left outer join (select acno,sum(amount) turnoveramt from " & mTrnYear & " group by acno) trn on a.acno = trn.acno" & _
                                 " order by a.acno  "


                            End If
                            repTitle = "Information of Cash Credit 20 Lakh & above"

                        ' This report uses the same account and limit filters as 80081 but needs
                        ' no turnover table, and it adds loan details.
                        Case 80082


                            If callRpt.GetReport(13608, RptFileTypeEnum.Crystal, True) Then
                                mCond = " and a.basetype=" & baseType & " And a.BranchCode between " & mFromBrcode & " and " & mToBrcode & " and a.actype between " & mFromAcType & " and " & mToAcType & " And a.AcNo Between " & FromACNo & " And " & ToACNo & " And ((a.status<> 9) or (a.status=9 and a.closingdate >= '" & GetDateStringForSQL(ToDate, False) & "')) "
                                ' The inner join on loandetails drops accounts without a
                                ' loan-details row. dueinst treats nulls as 0, so 12 due and 9
                                ' paid gives 3, and 12 due with a null paid gives 12.
                                stSql = " select at.code,at.AlphaCode,a.basetype,a.branchcode ,a.acno,a.name,la.sanctiondate,la.renewaldate, " & _
                                 "   la.sanctionamount,am.clearbalance,am.interestind7,am.currentbd,st.descr SecurityDescr,sd.securityvalue," & _
                                 "case when l.liencount > 0 then 'Y' else 'N' end lienonsecurity,ld.overdue5," & isNullFunction & "(ld.dueinstalment,0)-" & isNullFunction & "(ld.paidinstalment,0) dueinst,ld.firstinstdate " & _
                                 " from accounts a inner join accounttype at on a.actype = at.code and a.basetype= at.basetype and a.currencycode = at.currencycode " & mCond & _
                                 " inner join accountmaster am on a.acno = am.acno " & _
                                 " inner join (select la.acno,min(la.sanctiondate) sanctiondate,min(la.renewaldate) renewaldate,sum(la.amount) sanctionamount " & _
                                 " from limitaccount la where la.status <> 9 And la.sanctiondate Between '" & GetDateStringForSQL(FromDate, False) & "' And '" & GetDateStringForSQL(ToDate, False) & "' " & _
                                 " and la.AcNo Between " & FromACNo & " And " & ToACNo & " and la.amount >= " & limitAmount & " group by la.acno) la on a.acno = la.acno " & _
                                 " inner join loandetails ld on la.acno = ld.acno " & _
                                 " inner join securitybasetype st on at.securitytype = st.code " & _
                                 " left outer join (select acno,sum(valuen) securityvalue from securitydata where fieldnumber=99 and " & isNullFunction & "(status,0) <> 9 and AcNo Between " & FromACNo & " And " & ToACNo & " group by acno) sd on la.acno = sd.acno " & _
                                 " left outer join (select lienforaccount,count(*) liencount from lien where " & isNullFunction & "(indicator,0)<>9  and lienforaccount Between " & FromACNo & " And " & ToACNo & " group by lienforaccount) l on la.acno = l.lienforaccount  " & _
                                 " order by a.acno "

                            End If
                            repTitle = "Information of Term Loan 20 Lakh & above"

                        Case 80084


                            If callRpt.GetReport(13609, RptFileTypeEnum.Crystal, True) Then
                                ' This report excludes every status-9 account and applies no date
                                ' filter. FromDate and ToDate only appear in the printed title.
                                mCond = " and a.basetype=" & baseType & " And a.BranchCode between " & mFromBrcode & " and " & mToBrcode & " and a.actype between " & mFromAcType & " and " & mToAcType & " And a.AcNo Between " & FromACNo & " And " & ToACNo & " And a.status<> 9 "


                                ' An account qualifies when its repayment-schedule rows sum
                                ' overdueonduedate to exactly 0. Accounts with no schedule rows
                                ' are not in the IN list.
                                stSql = " select a.branchcode,a.actype,at.AlphaCode,a.acno,a.name,ld.instalmentamount,ld.numberofinst,ld.dueinstalment,ld.paidinstalment,ld.recprinciple,ld.recinterest " & _
                                " from accounts a inner join accounttype at on a.actype = at.code and a.basetype= at.basetype and a.currencycode = at.currencycode " & mCond & _
                                " inner join accountmaster am on a.acno = am.acno " & _
                                " inner join loandetails ld on a.acno = ld.acno and a.acno in " & _
                                " ( select acno from loanrepaymentsschedule group by acno having sum(overdueonduedate) = 0) " & _
                                " order by a.acno "
                            End If
                            repTitle = "Not Defaulter "

                    End Select


                Case Else

                    ' Here the period applies to the account's closing date instead of the
                    ' sanction date.
                    If callRpt.GetReport(13603, RptFileTypeEnum.Crystal, True) Then
                        mCond = " and a.basetype=" & baseType & " And a.BranchCode between " & mFromBrcode & " and " & mToBrcode & " and a.actype between " & mFromAcType & " and " & mToAcType & " And a.AcNo Between " & FromACNo & " And " & ToACNo & " And a.closingdate Between '" & GetDateStringForSQL(FromDate, False) & "' And '" & GetDateStringForSQL(ToDate, False) & "'"
                        ' limitaccount is joined row by row, so an account with two limit rows at
                        ' or above limitAmount appears twice. The close reason is looked up only
                        ' for langid en-US; a reason not found there leaves acclosereason null.
                        stSql = " select at.code,at.AlphaCode,a.basetype,a.branchcode ,a.acno,a.name,a.openingdate,a.closingdate , " & _
                                " la.amount sanctionamount,ac.closingamount,ar.descr acclosereason " & _
                                " from accounts a inner join accounttype at on a.actype = at.code and a.basetype= at.basetype and a.currencycode = at.currencycode " & mCond & _
                                " inner join limitaccount la on a.acno = la.acno and la.amount >= " & limitAmount & _
                                " inner join acclosing ac on a.acno  = ac.acno   " & _
                                " left outer join acclosereason ar  on ac.closereason = ar.code and ar.langid='en-US' " & _
                                " order by a.acno "
                    End If
                    repTitle = " Closed Loan and Advances Limit 5 Lakh & above"

            End Select
            ' The final SQL string is written to the log under this method's name before it runs.
            AddToLog("GetClosedLoanAdvLimitAbove5Lakh", stSql)
            mDt = OpenDataTable(stSql, "", True)
            ' On an empty result the loaded template is not returned. The Finally block still
            ' runs, so the Oracle turnover table is dropped.
            If mDt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' Binds the rows to the template's first table, so the column names in each query must
            ' match the fields the template uses.
            callRpt.m_Report.Database.Tables(0).SetDataSource(mDt)

            ' The header objects are set one after another in a single Try. If one object is
            ' missing from a template, the later ones are skipped, but the report is still
            ' returned.
            Try
                CType(callRpt.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' Account numbers are printed as passed in, and both dates use the dd/MM/yyyy
                ' pattern.
                CType(callRpt.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = repTitle & " Report For AcNo From " & FromACNo & " to " & ToACNo & ", Date : " & FromDate.ToString("dd/MM/yyyy") & " to " & ToDate.ToString("dd/MM/yyyy")
                CType(callRpt.m_Report.ReportDefinition.ReportObjects("txtUserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "user id     : " & userid & " / " & terminalid
                ' The printed date and time come from the machine clock, not from mworkingdate.
                CType(callRpt.m_Report.ReportDefinition.ReportObjects("SystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try
            blnData = True
            Return callRpt.m_Report


        Catch ex As Exception
            ' Any failure, from the turnover table through report loading, is passed with this
            ' method's and the module's names to basGen.LANVOVEXError, and what that returns is
            ' thrown.
            Throw basGen.LANVOVEXError(ex, "GetClosedLoanAdvLimitAbove5Lakh", g_modName, True)
        Finally
            ' On Oracle the turnover table of report 80081 is a real table, so it is dropped on
            ' every exit, an error included.
            If DBType = DataBaseTypeEnum.Oracle AndAlso mTrnYear <> "" Then DropTableExist(mTrnYear, True)
        End Try
    End Function
#End Region

End Class
