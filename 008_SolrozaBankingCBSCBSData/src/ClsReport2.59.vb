' Builds Crystal report documents and supporting tables for a banking system by assembling SQL
' text, loading it through OpenDataTable and binding the result to a report definition. Each
' report method first loads a layout through clsCallReport.GetReport, then builds and runs its
' query, stamps page-header text objects and binds the table to the report's first database table.
' When the report cannot be loaded or the query returns no rows, the caller gets Nothing with
' blnData set to False. The lookup method returns a raw DataTable of batch details without any
' report.
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class ClsReport2
    Inherits clsCommon

    Public Function GetIntrestRegister(ByRef blnData As Boolean, ByVal pFAcType As Integer, ByVal pTAcType As Integer, ByVal pFAcno As Double, _
                              ByVal pTAcno As Double, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mProgid As Integer, _
                               ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, _
                               ByVal FromCustId As Double, ByVal ToCustId As Double, ByVal BankNature As Double, _
                              Optional ByVal RepSubTitle As String = "", Optional ByVal mEmployeeWise As Boolean = False, Optional ByVal mDtpFor As Date = Nothing, Optional ByVal strSelection As String = "") As ReportDocument
        Dim mySqlstring As String
        Dim dtData As DataTable = New DataTable
        Dim myReports As clsCallReport = New clsCallReport
        Dim emp_name As String = String.Empty
        Dim Status As String = String.Empty
        Dim Acno As String = String.Empty
        Dim ledcode As String = String.Empty
        Dim BankParameter As New dBankParameters

        Dim CustCondn As String = ""
        Try
            ' The report layout must load before any query runs; if GetReport fails, dtData stays
            ' the empty table created above, so the row check below returns Nothing with blnData
            ' False.
            Dim reportid As Integer = 10307
            If myReports.GetReport(reportid, RptFileTypeEnum.Crystal, True) = True Then

                ' A customer-number range is used only when both bounds are nonzero; for example,
                ' FromCustId 100 with ToCustId 0 falls back to the account-number range.
                If FromCustId <> 0 And ToCustId <> 0 Then
                    CustCondn = " and a.customernumber >= " & FromCustId & " and a.customernumber <= " & ToCustId
                Else
                    CustCondn = " and a.acno >= " & pFAcno & " and a.acno <= " & pTAcno & ""
                End If

                ' A blank or whitespace-only selection adds no account-type filter; otherwise each
                ' comma-separated value is validated into a numeric IN list.
                If strSelection.Trim.Length > 0 Then
                    CustCondn &= " and a.actype in (" & BuildNumericInList(strSelection) & ") "
                End If

                Dim mMonth As Integer
                Dim mYear As Integer
                Dim PMonth As Integer
                Dim PYear As Integer
                Dim ytDate As Date
                ' The previous month is this month minus one, except in January, which rolls back
                ' to December of the prior year. For example, a January date in year Y gives
                ' mMonth 1, PMonth 12 and PYear Y-1, while a March date gives PMonth 2 in the same
                ' year.
                mMonth = Month(mDtpFor)
                mYear = Year(mDtpFor)
                PMonth = Month(mDtpFor) - 1
                PYear = Year(mDtpFor)
                If Month(mDtpFor) = 1 Then
                    PMonth = 12
                    PYear = Year(mDtpFor) - 1
                End If
                ytDate = New Date(PYear, PMonth, Date.DaysInMonth(PYear, PMonth))

                ' When DBType is 2, the query is written with nvl, to_char and to_number;
                ' otherwise it uses isnull, Month and Year. Both forms return the same columns and
                ' use the same filters and ordering.
                If DBType = 2 Then
                    ' Each account row carries interest summed for the previous and current months
                    ' up to mDtpFor, or 0 when none exists, and its rate from the left-joined
                    ' IntRateMaster, or 0 when no rate row matches. MonthEndOutStanding takes the
                    ' closing balance on mDtpFor. If there is none, it takes the opening balance
                    ' of the first later Balances row, and failing that, the account's clear
                    ' balance in AccountMaster.
                    mySqlstring = " Select a.Acno,a.Name as AcName,a.status as status , " & _
                            " nvl((SElect sum(nvl(p.Amount,0)) from InterestMaster p where " & _
                            " to_number(to_char(p.intapplydate,'MM')) = " & PMonth & " And to_number(to_char(p.intapplydate,'yyyy')) = " & PYear & " and p.intapplydate<='" & GetDateStringForSQL(mDtpFor, False) & "'" & _
                            " And p.acno = a.Acno  ),0) as PrevMonthInterest, " & _
                            " nvl((SElect sum(nvl(p.Amount,0)) from InterestMaster p where " & _
                            " to_number(to_char(p.intapplydate,'MM')) = " & mMonth & " And to_number(to_char(p.intapplydate,'yyyy')) = " & mYear & " and p.intapplydate<='" & GetDateStringForSQL(mDtpFor, False) & "'" & _
                            " And p.acno = a.Acno  ),0) as CurrentInterest ," & _
                            "nvl(i.Rate1,0) as InterestRate, " & _
                             " nvl((select a1.closingbalance from balances a1 where a1.acno=a.acno and a1.branchcode=a.branchcode and a1.trndate='" & GetDateStringForSQL(mDtpFor, False) & "')," & _
                            " nvl((select a1.openingbalance from balances a1 where a1.acno=a.acno and a1.branchcode=a.branchcode and a1.trndate = (Select Min(a2.TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchcode = a1.branchCode and a2.trndate>'" & GetDateStringForSQL(mDtpFor, False) & "'))," & _
                            "(select am.clearbalance from accountmaster am where am.acno=a.acno))) MonthEndOutStanding " & _
                            " from Accounts a left outer join IntRateMaster i  " & _
                            " on a.acno = i.acno and nvl(a.status,0) <>9 And i.ratetype = 2 and  i.EndingDate > '" & GetDateStringForSQL(mworkingdate, False) & "' " & _
                            " and i.branchcode = " & CInt(mbranchcode) & _
                            " where a.branchcode = " & CInt(mbranchcode) & _
                            " and nvl(a.status,0) <>9 "

                    ' The customer or account range and the optional type list are appended after
                    ' the fixed status filter, so each condition starts with "and".
                    mySqlstring = mySqlstring & CustCondn


                    mySqlstring = mySqlstring & " Order By a.Acno "
                Else
                    ' In this form, the interest-month filters test p.EffDate, and the later
                    ' opening balance is found with top 1 ordered by trndate instead of a Min
                    ' subquery.
                    mySqlstring = " SElect a.Acno,a.Name as AcName,a.status as status , " & _
                           " isnull((SElect sum(isnull(p.Amount,0)) from InterestMaster p where " & _
                           " Month(p.EffDate) = " & PMonth & " And Year(p.EffDate) = " & PYear & " and p.intapplydate<='" & GetDateStringForSQL(mDtpFor, False) & "'" & _
                           " And p.acno = a.Acno  ),0) as PrevMonthInterest, " & _
                           " isnull((SElect sum(isnull(p.Amount,0)) from InterestMaster p where " & _
                           " Month(p.EffDate) = " & mMonth & " And Year(p.EffDate) = " & mYear & " and p.intapplydate<='" & GetDateStringForSQL(mDtpFor, False) & "'" & _
                           " And p.acno = a.Acno  ),0) as CurrentInterest ," & _
                           "isnull(i.Rate1,0) as InterestRate, " & _
                            " isnull((select closingbalance from balances where acno=a.acno and branchcode=a.branchcode and trndate='" & GetDateStringForSQL(mDtpFor, False) & "')," & _
                           " isnull((select top 1 openingbalance from balances where acno=a.acno and branchcode=a.branchcode and trndate>'" & GetDateStringForSQL(mDtpFor, False) & "' order by trndate),(select clearbalance from AccountMaster where acno=a.acno))) as MonthEndOutStanding " & _
                           " from Accounts a left outer join IntRateMaster i  " & _
                           " on a.acno = i.acno  and isnull(a.status,0) <> 9 And i.ratetype = 2 and  i.EndingDate > '" & GetDateStringForSQL(mworkingdate, False) & "' " & _
                           " and i.branchcode = " & CInt(mbranchcode) & _
                           " where a.branchcode = " & CInt(mbranchcode) & _
                           " and isnull(a.status,0) <>9 "
                    mySqlstring = mySqlstring & CustCondn
                    mySqlstring = mySqlstring & " Order By a.Acno"
                End If

                dtData = OpenDataTable(mySqlstring, "", True)
                AddToLog("GetIntrestRegister", mySqlstring)
            End If

            ' With no rows, no header text is set and the report is not returned.
            If dtData.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                ' Bank name and the "user / terminal" pair are written into the page header's
                ' first section, and each text object is looked up by name.
                CType(myReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
                CType(myReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid
                ' Any exception while setting the subtitle is swallowed, so the report is still
                ' returned even if this step fails.
                Try
                    CType(myReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), TextObject).Text = RepSubTitle
                Catch ex As Exception

                End Try

            End If

            ' The table is bound to the report's first database table, so its column names must
            ' match the fields the layout expects.
            myReports.m_Report.Database.Tables(0).SetDataSource(dtData)
            blnData = True
            Return myReports.m_Report
        Catch ex As Exception
            ' Every failure, including an ArgumentException from a bad type selection, is wrapped
            ' by LANVOVEXError and rethrown.
            Throw LANVOVEXError(ex, "GetIntrestRegister", g_modName, True)
        End Try
    End Function 'GetIntrestRegister

    ''' <summary>
    ''' Turns text such as " 3, 12" into "3,12". Each comma-separated part is trimmed and must parse
    ''' as an invariant-culture integer, then is written back out with invariant formatting. Input
    ''' such as "3,x" or "3,,4" throws, because an empty or non-numeric part fails TryParse. As a
    ''' result, only digits, an optional sign and commas reach the SQL.
    ''' </summary>
    Private Shared Function BuildNumericInList(ByVal selection As String) As String
        Dim items As New List(Of String)
        For Each part As String In selection.Split(","c)
            Dim value As Long
            If Not Long.TryParse(part.Trim, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, value) Then
                Throw New ArgumentException("Invalid account type selection.", "strSelection")
            End If
            items.Add(value.ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", items.ToArray())
    End Function



    Public Function GetDistrictMemberResList(ByRef blnData As Boolean, _
                               ByVal memberName As String, _
                              ByVal mworkingdate As Date, _
                              ByVal mbranchcode As Short, _
                              ByVal userid As String, _
                              ByVal terminalid As Integer) As ReportDocument
        Dim sbQuery As New System.Text.StringBuilder
        Dim dtData As New DataTable
        Dim myReports As New clsCallReport
        Try

            Dim reportid As Integer = 10311
            If myReports.GetReport(reportid, RptFileTypeEnum.Crystal, True) = True Then
                ' The member's own account is left-joined to its society account through
                ' SocietyAcno, so the district columns are null when there is no match. The comma
                ' joins to accountmaster, limitaccount and loandetails act as inner joins, so an
                ' account missing from any of them is excluded.
                sbQuery.Append("select a.acno,a.name,a.SocietyAcno distacno ,dist.name distname," & GetIsNullForSQL() & "(resolutionno,'') as resolutionno,resolutiondate,l.Amount as limit")
                ' WorkingBal adds clear balance, pending clearing, accumulated interest and
                ' accumulated penal interest.
                sbQuery.Append(" ,(c.ClearBalance + c.PendingClg + c.AccumulatedInt + c.PenalAccumulatedInt) as WorkingBal ,  ")
                sbQuery.Append(" ld.InstalmentAmount as InstAmount, recprinciple, LD.PaidInstalment ")
                sbQuery.Append(" from   Accounts a left outer join accounts dist on a.societyacno = dist.acno ,accountmaster c,limitaccount L,loandetails LD ")
                sbQuery.Append(" where(a.acno = c.acno And a.acno = l.acno And a.acno = ld.acno) ")
                sbQuery.Append(" and a.authorised=0 and a.status <> 9 and a.societymember=2 ")
                ' The name must match exactly, and single quotes are doubled so that a name such
                ' as O'Neil stays inside the SQL literal.
                sbQuery.Append(" and a.name ='" & Replace(memberName, "'", "''") & "'")


                dtData = OpenDataTable(sbQuery.ToString, "", True)
                AddToLog("GetDistrictMemberResList", sbQuery.ToString)
            End If

            If dtData.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                CType(myReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBnkName"), TextObject).Text = gStrRepHeader
                CType(myReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUseID"), TextObject).Text = userid & " / " & terminalid
                ' Unlike the interest register, the title here is not wrapped in its own Try, so a
                ' failure here goes to the outer handler and no report is returned.
                CType(myReports.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepTitle"), TextObject).Text = "Member Wise Resoution Search As On " & mworkingdate.ToString("dd/MM/yyyy")
            End If

            myReports.m_Report.Database.Tables(0).SetDataSource(dtData)
            blnData = True
            Return myReports.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDistrictMemberResList", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns, for one account on one date, its authorised and non-reversed transaction lines
    ''' whose batch number meets a condition chosen by Type, along with the operator's AlphaCode
    ''' from users.
    ''' </summary>
    Public Function GetRecordForDividendAndSociety(ByVal AcNo As Long, _
                                     ByVal TransactionDate As DateTime, ByVal Type As Integer, ByVal mworkingdate As DateTime) As DataTable

        Dim strSQL As String = ""
        Dim trnTable As String = ""
        Dim rsTemp As DataTable

        Try
            ' Dates are compared as formatted strings, so any time part is ignored; a transaction
            ' on the working date is read from Dailytransactions.
            If TransactionDate.ToString(SQLDATEFORMAT(False), usCulture) = mworkingdate.ToString(SQLDATEFORMAT(False), usCulture) And TransactionDate.ToString(SQLDATEFORMAT(False), usCulture) = mworkingdate.ToString(SQLDATEFORMAT(False), usCulture) Then
                trnTable = " Dailytransactions "
            ElseIf GetTrnMonthTableName(TransactionDate, True) = GetTrnMonthTableName(TransactionDate, True) Then
                trnTable = GetTrnMonthTableName(TransactionDate, True)
            Else
                trnTable = " monthlytransactions "
            End If

            rsTemp = New DataTable
            If Type = 1 Then


                ' Type 1 keeps lines whose batch number also appears on a row whose account type
                ' has SocOrMemType 1 or 2.
                strSQL = " select d.tdbatchnumber as BatchNo,d.chequenumber as ChequeNumber ,d.amount as Amount , a.AlphaCode AS Operator,d.ScrollID   from " & trnTable & " d , users a where d.tdbatchnumber in( select tdbatchnumber " & _
             " from " & trnTable & " d,accounttype a where a.code=d.actype   and a.SocOrMemType in (1,2)   )    and d.acno=" & AcNo & " and d.trndate='" & GetDateStringForSQL(TransactionDate, False) & "' and d.OPerator = a.Code  and " & GetIsNullForSQL() & "(d.status,0)=0 and " & GetIsNullForSQL() & "(d.authorised,0)=1"
            ElseIf Type = 2 Then

                ' Type 2 keeps lines whose batch holds an authorised, status-0 posting to any
                ' account type's member dividend GL account, and it leaves out account type 1 from
                ' the result.
                strSQL = " select d.tdbatchnumber as BatchNo,d.chequenumber as ChequeNumber ,d.amount as Amount , a.AlphaCode AS Operator,d.ScrollID     from " & trnTable & " d , users a  where d.tdbatchnumber  in (select tdbatchnumber from " & trnTable & "  where status=0 and authorised=1 and acno in " & _
              " (select memberdividendglacno from accounttype  where " & GetIsNullForSQL() & "(memberdividendglacno,0)>0) and " & GetIsNullForSQL() & "(d.status,0) =0 and " & GetIsNullForSQL() & "(d.authorised,0)=1) and d.acno=" & AcNo & " and d.trndate='" & GetDateStringForSQL(TransactionDate, False) & "' and d.OPerator = a.Code  and d.actype<>1 "
            End If

            rsTemp = OpenDataTable(strSQL, "", True)
            Return rsTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForDividendAndSociety", g_modName, True)
        Finally
            rsTemp = Nothing
        End Try
    End Function
End Class
