' Builds Crystal Reports documents and small lookup tables for the banking system's user,
' change-log and capital-note reports. The SQL works on Oracle or, in the other branch, in T-SQL
' syntax, chosen by DBType. Each report method loads a template through clsCallReport.GetReport
' and builds SQL text from its filter arguments. It logs the SQL with AddToLog, fills a DataTable
' with OpenDataTable, binds that table as the template's first data source and writes the page
' header text objects. Report methods signal "nothing to show" by setting the ByRef blnData to
' False and returning Nothing. Errors are rethrown through LANVOVEXError tagged with the method
' name.
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport4
    Inherits clsCommon


    ''' <summary>
    ''' Returns the user login report, or with pIsForLimit the user passing-limit report, for
    ''' branches FromBranchCode to ToBranchCode inclusive. With ReportFor = 2 it lists users who
    ''' logged in on the current database date. Any other value lists users whose last activity
    ''' falls before mDate. mDays appears only in the header wording; the row filter uses mDate
    ''' alone.
    ''' </summary>
    Public Function GetUserLastLoggingRep(ByRef blnData As Boolean, ByVal ReportFor As Short, ByVal mDate As Date, _
                                    ByVal mDays As Integer, ByVal FromBranchCode As Integer, ByVal ToBranchCode As Integer, _
                                    ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
                                    ByVal userid As String, ByVal terminalid As Integer, Optional ByVal pIsForLimit As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SQlStr As String
        Dim dtReport As New DataTable
        Dim objCallReport As New clsCallReport
        Dim ReportId As Integer

        Try
            ' The flag picks the template here, and the query and header text below follow the
            ' same flag.
            If pIsForLimit = False Then
                ReportId = 13366
            Else
                ReportId = 13676
            End If

            ' If the template cannot be loaded, the method leaves with blnData False before any
            ' SQL is built or run.
            If objCallReport.GetReport(ReportId, RptFileTypeEnum.Pdf_File, True) = True Then

                If DBType = DataBaseTypeEnum.Oracle Then
                    If pIsForLimit = False Then
                        ' The scalar subquery takes one passing-level name per user. The rownum <
                        ' 2 condition keeps it to a single row, so Oracle raises no error when
                        ' several passinglevel_net rows share a code.
                        SQlStr = " with PassingLvl  as (select  Code,Name from passinglevel_net where name is not null  order by code asc,name desc)  " & _
                       "select BranchCode,Code,AlphaCode,Name,Designation,PassingLevel,Login,Logout,passinglevel,  " & _
                       "(select name from PassingLvl where U.passinglevel = Code and rownum < 2) PassingDescr" & _
                       "  from users U  where U.branchcode between " & FromBranchCode & " and " & ToBranchCode
                        If ReportFor = 2 Then
                            ' Both sides are turned into 'DD/MM/YYYY' text, so a login at any time
                            ' of day on the current database date matches, while one from the
                            ' previous evening does not.
                            SQlStr = SQlStr & " and to_char(U.Login,'DD/MM/YYYY') = to_char(sysdate,'DD/MM/YYYY') "
                        Else
                            ' Last activity is LogOut if set, else Login, else creationdate. A
                            ' user who never logged in is therefore judged by creation date and
                            ' still appears once that date is older than mDate.
                            SQlStr = SQlStr & " and NVL(NVL(U.LogOut,U.Login),U.creationdate) < '" & GetDateStringForSQL(mDate, False) & "'"
                        End If
                    Else
                        ' The limit query joins each non-deleted user (INDICATOR<>9) to the
                        ' passinglevel_net rows of its passing level. A user gets one output row
                        ' per matching row, for example one per currency code. Numeric flags are
                        ' turned into the text labels the template shows: 0 in a balview column
                        ' becomes 'YES'. Missing limit amounts are shown as 0 through nvl.
                        SQlStr = " SELECT B.ALPHACODE,B.NAME,B.BRANCHCODE,CASE  b.indicator WHEN 9 THEN 'DELETED' ELSE 'ACTIVE' END STATUS , " & _
                                "case b.disabled  when 1 then 'Disable' else 'Enable' end MOOD,b.designation,b.Logouttime, " & _
                                "case b.multiplelogin when 1 then 'YES' ELSE 'NO' END MULTILOGIN, " & _
                                "CASE b.balviewonentry WHEN 0 THEN 'YES' ELSE 'NO' END balviewonentry," & _
                                " CASE b.balviewonautho WHEN 0 THEN 'YES' ELSE 'NO' END balviewonautho, " & _
                                "CASE b.balviewonenq WHEN 0 THEN 'YES' ELSE 'NO' END balviewonenq, " & _
                                "CASE b.reportrights WHEN 0 THEN 'VIEW/PRINT/EXPORT' WHEN 1 THEN 'VIEW/PRINT' WHEN 2 THEN 'VIEW' END reportrights, " & _
                                "CASE b.stopcrosscurrencycashtrn WHEN 0 THEN 'YES' when NULL THEN 'YES' ELSE 'NO' END CrossCurrency, " & _
                                "B.Code,B.PASSINGLEVEL,(SELECT Max(descr) FROM LEVELDESC WHERE code=a.code) as PassingDescr, " & _
                                "A.CURRENCYCODE Currency,nvl(A.CREDITCASH,0) CREDITCASH,nvl(A.DEBITCASH,0)DEBITCASH,nvl(A.CREDITTRANSFER,0)CREDITTRANSFER," & _
                                " nvl(A.DEBITTRANSFER,0)DEBITTRANSFER,nvl(A.APPROVALLIMIT,0) APPROVALLIMIT,b.Login,b.Logout " & _
                                " from PASSINGLEVEL_NET a,USERS B WHERE B.PASSINGLEVEL=A.CODE AND B.INDICATOR<>9 and " & _
                                "B.branchcode between " & FromBranchCode & " and " & ToBranchCode
                    End If

                Else
                    ' T-SQL counterpart of the login query: top 1 replaces rownum < 2, and the
                    ' date tests follow.
                    SQlStr = "select BranchCode,Code,AlphaCode,Name,Designation,PassingLevel,Login,Logout,passinglevel, " & _
                    "(select top 1 Name from passinglevel_net PN where U.passinglevel = PN.Code) PassingDescr " & _
                    " from users U  " & _
                    " where U.branchcode between " & FromBranchCode & " and " & ToBranchCode
                    If ReportFor = 2 Then
                        ' Style 103 formats as dd/mm/yyyy, giving the same date-only comparison
                        ' with the current date as the Oracle to_char test.
                        SQlStr = SQlStr & " and convert(varchar(10),U.Login,103) = convert(varchar(10),getdate(),103) "
                    Else
                        ' Same fallback order as the Oracle NVL chain: LogOut, then Login, then
                        ' creationdate.
                        SQlStr = SQlStr & " and isnull(isnull(U.LogOut,U.Login),U.creationdate) < '" & GetDateStringForSQL(mDate, False) & "'"
                    End If
                End If


                ' Text14 is the title object. The date is formatted with an EN-US culture, so the
                ' month abbreviation in dd-MMM-yyyy is English whatever the thread culture is.
                If pIsForLimit = False Then
                    If ReportFor = 2 Then
                        CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Today's LoggedIn Users Register  For BranchCode Between  " & FromBranchCode & " and " & ToBranchCode & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                    Else
                        CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "User Last Logging Register  For Users Not Logged In Last " & mDays & " Days , BranchCode Between  " & FromBranchCode & " and " & ToBranchCode & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                    End If
                Else
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "User Passing Limit Register  For BranchCode Between  " & FromBranchCode & " and " & ToBranchCode & " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                End If
            Else
                blnData = False
                Return Nothing
            End If

            ' The SQL text is logged before it runs, so a failing statement can be found in the
            ' log.
            AddToLog("GetUserLastLoggingRep", SQlStr)
            dtReport = OpenDataTable(SQlStr, "", True)
            ' An empty result gives no report rather than a blank one; callers check blnData.
            If dtReport.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The template's first table takes the DataTable as it is, so the column names in the
            ' SELECT must match the fields the template uses.
            objCallReport.m_Report.Database.Tables(0).SetDataSource(dtReport)

            ' text13 carries the global report header gStrRepHeader, and text16 shows "userid /
            ' terminalid".
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            blnData = True
            Return objCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUserLastLoggingRep", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns a one-row table holding the lowest account number of basetype 6. It covers one
    ''' branch, or every branch when BranchID is HOBRANCHCODE. An aggregate without GROUP BY, so the
    ''' row exists even when no account matches, with acno then DBNull.
    ''' </summary>
    Public Function GetFAcNo(ByVal BranchID As Integer) As DataTable
        Dim dtDetail As DataTable
        Dim SQLStr As String
        Try
            If BranchID <> HOBRANCHCODE Then
                SQLStr = "select min(acno)as acno from accounts where basetype=6 and branchcode=" & BranchID & ""
            Else
                SQLStr = "select min(acno)as acno from accounts where basetype=6"
            End If
            dtDetail = OpenDataTable(SQLStr, "accounts", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFAcNo", g_modName, True)
        End Try
        Return dtDetail
    End Function
    ''' <summary>
    ''' Upper-bound counterpart of GetFAcNo: highest basetype 6 account number, with the same
    ''' HOBRANCHCODE rule and the same DBNull row when nothing matches.
    ''' </summary>
    Public Function GetTAcNo(ByVal BranchID As Integer) As DataTable
        Dim dtDetail As DataTable
        Dim SQLStr As String
        Try
            If BranchID <> HOBRANCHCODE Then
                SQLStr = "select max(acno)as acno from accounts where basetype=6 and branchcode=" & BranchID & ""
            Else
                SQLStr = "select max(acno)as acno from accounts where basetype=6"
            End If
            dtDetail = OpenDataTable(SQLStr, "accounts", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTAcNo", g_modName, True)
        End Try
        Return dtDetail
    End Function
    ''' <summary>
    ''' Lowest account number among basetypes 3, 4 and 5, with the HOBRANCHCODE rule and DBNull
    ''' behaviour of GetFAcNo.
    ''' </summary>
    Public Function GetDueFAcNo(ByVal BranchID As Integer) As DataTable
        Dim dtDetail As DataTable
        Dim SQLStr As String
        Try
            If BranchID <> HOBRANCHCODE Then
                SQLStr = "select min(acno)as acno from accounts where basetype in(3,4,5) and branchcode=" & BranchID & ""
            Else
                SQLStr = "select min(acno)as acno from accounts where basetype in(3,4,5)"
            End If
            dtDetail = OpenDataTable(SQLStr, "accounts", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFAcNo", g_modName, True)
        End Try
        Return dtDetail
    End Function
    ''' <summary>
    ''' Highest account number among basetypes 3, 4 and 5; together with GetDueFAcNo it gives the
    ''' full range for one branch or all of them.
    ''' </summary>
    Public Function GetDueTAcNo(ByVal BranchID As Integer) As DataTable
        Dim dtDetail As DataTable
        Dim SQLStr As String
        Try
            If BranchID <> HOBRANCHCODE Then
                SQLStr = "select max(acno)as acno from accounts where basetype in(3,4,5) and branchcode=" & BranchID & ""
            Else
                SQLStr = "select max(acno)as acno from accounts where basetype in(3,4,5)"
            End If
            dtDetail = OpenDataTable(SQLStr, "accounts", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTAcNo", g_modName, True)
        End Try
        Return dtDetail
    End Function

    ''' <summary>
    ''' Returns the transaction particulars change-log report. Each filter applies only when its
    ''' "from" value is nonzero, or Datesele for dates, so 0 means no limit on that dimension. Each
    ''' filter also adds a matching phrase to HeaderStr, so the title lists exactly the filters in
    ''' force.
    ''' </summary>
    Public Function GetParticularChgLog(ByRef blnData As Boolean, ByVal FromBranchCode As Integer, _
                                    ByVal ToBranchCode As Integer, ByVal FromBranchName As String, _
                                    ByVal ToBranchName As String, ByVal Datesele As Integer, _
                                    ByVal FromDate As Date, ByVal ToDate As Date, ByVal FromTerminal As Integer, _
                                    ByVal ToTerminal As Integer, ByVal FromTrnNo As Double, _
                                    ByVal ToTrnNo As Double, ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
                                    ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim HeaderStr, SQlStr As String
        Dim dtReport As New DataTable
        Dim objCallReport As New clsCallReport
        Try
            Dim mtodate As Date
            If objCallReport.GetReport(9144, RptFileTypeEnum.Pdf_File, True) = True Then
                HeaderStr = "Transaction Particular Change Log Report "
                ' The WHERE condition on Users.Code drops change-log rows whose EntryOperator has
                ' no Users match, even though Users is outer joined. The account name is aliased
                ' ACName so it does not clash with the branch Name column.
                SQlStr = "SELECT PChgLog.Auto, PChgLog.TrnAuto, PChgLog.TrnDate, PChgLog.BranchCode, PChgLog.Particulars, " & _
                     "PChgLog.NewParticulars, PChgLog.EntryDateTime, " & _
                     " PChgLog.EntryNode, PChgLog.EntryOperator, Users.AlphaCode, BranchMaster.Name,PChgLog.acno,a.Name as ACName " & _
                     " FROM         ParticularChangeLog PChgLog LEFT OUTER JOIN " & _
                     " BranchMaster ON PChgLog.BranchCode = BranchMaster.Code LEFT OUTER JOIN " & _
                     " Users ON PChgLog.EntryOperator = Users.Code left outer join accounts a on pchglog.acno=a.acno " & _
                     " where PChgLog.EntryOperator = Users.Code"

                ' Example: FromBranchCode 3 and ToBranchCode 7 add "between 3 and 7" and the
                ' header phrase "From Branch 3 <name> To 7 <name>".
                If FromBranchCode <> 0 Then
                    SQlStr = SQlStr & " and PChgLog.BranchCode between  " & FromBranchCode & " and " & ToBranchCode & ""
                    HeaderStr = HeaderStr & " From Branch " & FromBranchCode & " " & FromBranchName & " To " & ToBranchCode & " " & ToBranchName
                End If
                If FromTerminal <> 0 Then
                    SQlStr = SQlStr & " and PChgLog.EntryNode between  " & FromTerminal & " and " & ToTerminal & ""
                    HeaderStr = HeaderStr & " From Terminal ID " & FromTerminal & "  To " & ToTerminal
                End If
                ' Transaction numbers are Double, so a range is written into the SQL as decimal
                ' text.
                If FromTrnNo <> 0 Then
                    SQlStr = SQlStr & " and PChgLog.TrnAuto between  " & FromTrnNo & " and " & ToTrnNo & ""
                    HeaderStr = HeaderStr & " From Transaction No ID " & FromTrnNo & "  To " & ToTrnNo
                End If
                If Datesele <> 0 Then
                    Dim Todate_v1 As Date
                    ' The date range is widened one day on each side before the inclusive BETWEEN:
                    ' FromDate on the 10th and ToDate on the 12th query the 9th to the 13th. The
                    ' header still shows the dates as chosen.
                    mtodate = DateAdd(DateInterval.Day, -1, FromDate)
                    Todate_v1 = DateAdd(DateInterval.Day, 1, ToDate)
                    SQlStr = SQlStr & " and PChgLog.TrnDate between '" & GetDateStringForSQL(mtodate, False) & "' and '" & GetDateStringForSQL(Todate_v1, False) & "'"
                    HeaderStr = HeaderStr & " From Date " & GetDateStringForSQL(FromDate, False) & " To " & GetDateStringForSQL(ToDate, False)
                End If
            End If
            AddToLog("GetParticularChgLog", SQlStr)
            dtReport = OpenDataTable(SQlStr, "", True)
            If dtReport.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            objCallReport.m_Report.Database.Tables(0).SetDataSource(dtReport)
            ' The title joins the accumulated filter phrases with the working date in EN-US
            ' dd-MMM-yyyy form.
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = HeaderStr & " As On Date " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            blnData = True
            Return objCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetParticularChgLog", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the capital-note transaction details for issue pCapAuto on the bid receipt date
    ''' dtSupdate, converted with CDate. Only received bids (RecDate set) of an issue with status 2
    ''' and isExpired 1 are listed. Deposits are matched on scheme and either of the two
    ''' account/number pairs. Bidder accounts must not have status 9 and must have Authorised 0,
    ''' with null counted as 0 through GetIsNullForSQL.
    ''' </summary>
    Public Function GetCapitalNotesTranDt(ByRef blnData As Boolean, _
                         ByVal dtSupdate As Object, ByVal pCapAuto As Integer, _
                         ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
                         ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SQLStr As String
        Dim dtReport As New DataTable
        Dim objCallReport As New clsCallReport

        Try
            If objCallReport.GetReport(9145, RptFileTypeEnum.Pdf_File, True) = True Then
                ' Distinct collapses the repeated rows that the OR conditions on the two deposit
                ' account/number pairs can produce.
                SQLStr = "  select Distinct   cb.BidderAcno, d.DepositNumber , c.Auto,cb.RecDate,a.Name,cb.DepositAcno1,d.MaturityAMount,d.DepositAmount , " & _
                    " d.InterestRate,d.DepositDate,d.MaturityDate,(d.MaturityAmount - d.DepositAmount ) as InterestMaturity,at.Alphacode" & _
                    "  from CapitalNoteIssue c left outer join CapitalNoteBidRec cb on c.Auto = cb.CapNoteAuto" & _
                        "   left Outer Join DepositMaster d on c.Actype = d.Scheme " & _
                        "   and (cb.Depositacno1 = d.acno  or cb.Depositacno2 = d.acno ) " & _
                        " and ( cb.DepositNo1 = d.DepositNumber or cb.DepositNo2 = d.DepositNumber )" & _
                        "  left Outer Join Accounts a on  cb.Bidderacno = a.acno " & _
                        " left Outer Join AccountType at on at.code = d.scheme" & _
                        "  where  " & _
                        " cb.RecDate is not null  and  c.status = 2 and c.isExpired = 1  " & _
                        " and " & GetIsNullForSQL() & "(a.status,0)  <> 9 and " & GetIsNullForSQL() & "(a.Authorised,0) = 0 " & _
                        " and cb.recdate = '" & GetDateStringForSQL(CDate(dtSupdate), False) & "' and c.auto = " & pCapAuto & " "

                ' The statement is logged under the tag GetTransferBatchesDeletion, so that is the
                ' name to search for in the log.
                AddToLog("GetTransferBatchesDeletion", SQLStr)
                dtReport = OpenDataTable(SQLStr, "", True)
                If dtReport.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If

                objCallReport.m_Report.Database.Tables(0).SetDataSource(dtReport)
                ' Header failures are swallowed here, so the report is still returned with its
                ' data bound even if a text object is missing.
                Try
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Capital Notes Transaction Details as on date " & CDate(dtSupdate).ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("EN-US"))
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                    CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
                Catch ex As Exception

                End Try

            End If
            blnData = True
            Return objCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCapitalNotesTranDt", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the one-row auction summary for capital-note issue code, plus the list of winning
    ''' bid rates. Name is embedded with quotes doubled, so a title such as O'Neil stays a valid
    ''' string literal.
    ''' </summary>
    Public Function GetAuctionResult(ByRef blnData As Boolean, ByVal code As Integer, ByVal Name As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, _
                           ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SQLStr, SQLStr1 As String
        Dim dtReport, dtBidRates As New DataTable
        Dim objCallReport As New clsCallReport
        Dim strArr As Array
        Dim BidRatesAll, StrResult As String

        Dim I1 As Integer
        Dim cmd As OracleCommand

        Try
            If objCallReport.GetReport(9147, RptFileTypeEnum.Pdf_File, True) = True Then
                ' Subqueries a to e are aggregates without GROUP BY over CapitalNoteBidRec, so
                ' each yields exactly one row. The cross join's row count therefore depends on f
                ' alone: no CapitalNoteIssue row with Auto = code gives an empty result and no
                ' report. BidRates starts as a blank placeholder filled below.
                SQLStr = " select " & code & " as AuctionNo,'" & Replace(Name, "'", "''") & "' as AucHead,' ' as BidRates,a.* " & _
                            ",b.*,c.* ,d.*,e.*,f.* from " & _
                            " (select sum(" & GetIsNullForSQL() & "(amount1,0))+ sum(" & GetIsNullForSQL() & "(amount2,0)) as AmtAuctioned from CapitalNoteBidRec " & _
                            " where capnoteauto=" & code & " )a, " & _
                            "(select count(capnoteauto) as NoOFBidders from CapitalNoteBidRec " & _
                            "where capnoteauto=" & code & " )b, " & _
                            "(select count(recdate) as NoOFWinningBidders from CapitalNoteBidRec " & _
                            "where capnoteauto=" & code & " and RecDate is not null )c, " & _
                            " (select max(" & GetIsNullForSQL() & "(finalrate1,0)) as Finalrate1,max(" & GetIsNullForSQL() & "(finalrate2,0)) as FinalRate2 " & _
                            "from CapitalNoteBidRec where capnoteauto=" & code & " )d," & _
                            " (select max(" & GetIsNullForSQL() & "(rate1,0)) as Rate1,max(" & GetIsNullForSQL() & "(rate2,0)) as Rate2" & _
                            " from CapitalNoteBidRec where capnoteauto=" & code & " ) e, " & _
                            " (select IssueAmount as AmountAuctioned from CapitalNoteIssue" & _
                            " where Auto=" & code & ")f "

                ' Unlike the other headers, the working date here uses VB's default date-to-string
                ' conversion, so its format follows the current culture.
                CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Result Of Capital Notes Auction  As on " & mworkingdate
            End If

            AddToLog("GetAuctionResult", SQLStr)
            dtReport = OpenDataTable(SQLStr, "", True)

            ' On Oracle the rate list comes from the vstl_AutionBidRates procedure through an
            ' output parameter of up to 4000 characters. A null result becomes the text "BLANK".
            If DBType = DataBaseTypeEnum.Oracle Then
                cmd = New OracleCommand
                cmd.CommandText = "vstl_AutionBidRates"
                cmd.CommandType = CommandType.StoredProcedure
                cmd.Connection = getConnObj()
                cmd.Parameters.Add("p_Code", OracleType.Number).Value = code
                cmd.Parameters.Add("p_Result", OracleType.VarChar, 4000).Direction = ParameterDirection.Output
                cmd.ExecuteNonQuery()
                StrResult = IIf(IsDBNull(cmd.Parameters("p_Result").Value), "BLANK", cmd.Parameters("p_Result").Value)
                ' The text is split on "% -- ", sorted and rejoined with "% -- " after every
                ' piece. Array.Sort compares the pieces as strings, so "10" sorts before "7.5".
                strArr = Split(StrResult, "% -- ")
                Array.Sort(strArr)
                BidRatesAll = ""
                For I1 = 0 To strArr.Length - 1
                    BidRatesAll = BidRatesAll & strArr(I1) & "% -- "
                Next I1
            Else
                ' T-SQL batch: appends each received bid's Finalrate1, then each Finalrate2 not
                ' already among the Finalrate1 values, each followed by '% -- '. It returns
                ' 'BLANK' when nothing was appended.
                SQLStr1 = " Declare @Name as Varchar(5000)  Set @Name = '' " & _
                " SELECT @Name = @Name + convert(nvarchar,isnull(Finalrate1,0)) + '% -- ' FROM CapitalNoteBidRec C" & _
                "  WHERE capnoteauto=" & code & " and recdate is not null order by Finalrate1 " & _
                " SELECT @Name = @Name + convert(nvarchar,isnull(finalrate2,0)) + '% -- ' FROM CapitalNoteBidRec C  " & _
                " WHERE capnoteauto=" & code & " and recdate is not null and finalrate2 not in (select Finalrate1 from CapitalNoteBidRec C where capnoteauto=" & code & " and recdate is not null)order by finalrate2 if (@Name <> '' )  SELECT Substring(@Name,1,Len(@Name)-1) as BidRate  else   SELECT 'BLANK' as BidRate"
                dtBidRates = OpenDataTable(SQLStr1, "", True)

                ' Only the first column of the first row is used. If the batch returns no row,
                ' BidRatesAll stays unset.
                If dtBidRates.Rows.Count > 0 Then
                    strArr = Split(dtBidRates.Rows(0).Item(0), "% -- ")
                    Array.Sort(strArr)
                    BidRatesAll = ""
                    For I1 = 0 To strArr.Length - 1
                        BidRatesAll = BidRatesAll & strArr(I1) & "% -- "
                    Next I1
                End If
            End If

            ' The rate list is written into the placeholder column of the single summary row
            ' before binding.
            If dtReport.Rows.Count > 0 Then
                dtReport.Rows(0).Item("BidRates") = BidRatesAll
            End If
            If dtReport.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            objCallReport.m_Report.Database.Tables(0).SetDataSource(dtReport)
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            blnData = True
            Return objCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuctionResult", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns code and shortname for every row of the currency table. Failures are reported under
    ''' the name GetCurrency.
    ''' </summary>
    Public Function GetCurrencyCode() As DataTable
        Dim dtCurrency As DataTable
        Dim SQLStr As String
        Try
            SQLStr = "select code,shortname from currency"
            dtCurrency = OpenDataTable(SQLStr, "currency", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrency", g_modName, True)
        End Try
        Return dtCurrency
    End Function


End Class
