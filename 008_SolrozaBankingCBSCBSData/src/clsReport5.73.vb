' Builds two Crystal Reports: a list of users who have not yet logged out, and a per-account
' profitability statement over a date and account range. Each method loads a report template by
' numeric id through clsCallReport, fills a DataTable, binds it to the report's first database
' table and writes header text objects. The ByRef flag tells the caller whether rows were found.
' The profitability method first copies filtered transactions into a temporary table, then
' aggregates them per account. Its Finally block drops that table on Oracle or closes the
' connection on SQL Server, and failures are rethrown through basGen.LANVOVEXError.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Controls.basCentralized
Imports System.Data
Imports VB = Microsoft.VisualBasic
Imports System.io
Imports System.String
Imports Solroza.Banking.CBS.Controls.basGeneral
Imports Solroza.Banking.CBS.Controls
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports VB6 = Microsoft.VisualBasic.Compatibility

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Returns the loaded report, or Nothing when the template cannot be loaded or no rows come
    ''' back. Only the empty-data path sets blnData to False; a template failure leaves it as the
    ''' caller passed it.
    ''' </summary>
    Public Function GetWorkingHousrAlerts(ByRef blnData As Boolean, ByVal mBranchCode As Integer, ByVal mworkingdate As Date, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim rptName As String '' file name
        Dim SWhere As String '' select query's where clause.
        Dim dt As DataTable = New DataTable

        Dim objRep As clsCallReport = New clsCallReport
        Dim objUser As dUsers = New dUsers '' contains all function. 
        Try
            ' Returning here skips all data access, so the caller gets Nothing with blnData
            ' unchanged.
            If Not objRep.GetReport(13572, RptFileTypeEnum.CrystalReport, True) Then
                GetWorkingHousrAlerts = Nothing
                Exit Function
            End If
            ' Rows come straight from dUsers.GetWorkingHoursAlert; none of this method's
            ' parameters filter them.
            dt = objUser.GetWorkingHoursAlert
            ' Both a Nothing table and an empty table count as no data.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                blnData = False
                GetWorkingHousrAlerts = Nothing
                Exit Function
            End If

            ' The report reads its records from this DataTable instead of querying the database
            ' itself.
            objRep.m_Report.Database.Tables(0).SetDataSource(dt)
            DirectCast(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("tBoxBankTitle"), TextObject).Text = gStrRepHeader
            ' The working date is formatted as dd/MM/yyyy, so day and month are always two digits.
            DirectCast(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("tBoxReportTitle"), TextObject).Text = "Working User List (Yet Not Logged Out) As On " & mworkingdate.ToString("dd/MM/yyyy")
            ' For example, user "ADMIN" on terminal 4 gives "User Id : ADMIN / 4".
            DirectCast(objRep.m_Report.ReportDefinition.ReportObjects("txtUserId"), TextObject).Text = "User Id : " & userid & " / " & terminalid
            blnData = True
            Return objRep.m_Report
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetWorkingHousrAlerts", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' The statement covers accounts of one base type within the branch range
    ''' fBranchCode..tBranchCode and the account range stAcno..EnAcno. Each account gets cash,
    ''' transfer, charge and interest totals for fromDate..toDate. If the template fails to load,
    ''' the method exits with Nothing and blndata unchanged, and the Finally cleanup still runs.
    ''' </summary>
    Public Function GetProfitabilityStatement(ByRef blndata As Boolean, ByVal fBranchCode As Integer, ByVal tBranchCode As Integer, ByVal currencyCode As String, ByVal baseType As Short, ByVal stAcno As Double, ByVal EnAcno As Double, ByVal fromDate As Date, ByVal toDate As Date, ByVal mBranchCode As Integer, ByVal workingdate As Date, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim wclause As String '' select query's where clause.
        Dim dt As DataTable = New DataTable

        Dim objRep As clsCallReport = New clsCallReport
        Dim SWhere As String = String.Empty
        Dim stDate As String
        Dim trnTaleName As String
        Dim tmpTrnMonth As String
        Dim mNatureOfAcc As String = ""
        Dim trnTempMonthRecTable As String = ""
        Dim endDate As String
        tmpTrnMonth = ""
        trnTempMonthRecTable = ""
        ' These two SQL date strings are reused by every subquery in the aggregation query below.
        stDate = GetDateStringForSQL(fromDate, False)
        endDate = GetDateStringForSQL(toDate, False)
        Try
            Dim CrDrValue As String
            If objRep.GetReport(13575, RptFileTypeEnum.CrystalReport, True) Then
                ' SWhere is applied to every source that feeds the temporary table. It keeps only
                ' unreversed, authorised rows with type 1 to 25 inside both the date range and the
                ' account range.
                SWhere = " Where status=0 and authorised=1 and type is not null and type > 0 and type<26 and trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' and Acno between " & stAcno & " and " & EnAcno & ""
                ' The view is preferred when it exists, and it serves every range that is not
                ' confined to one month.
                If CheckTableExists("Monthlytrnview") Then trnTaleName = "Monthlytrnview" Else trnTaleName = "monthlytransactions"
                Select Case DBType
                    Case DataBaseTypeEnum.SqlServer
                        ' The # prefix makes a session-local SQL Server temp table. The name joins
                        ' the 12-hour time hhmmss, a random number from 0 to 999 and the terminal
                        ' id, so time 103015, random 427 and terminal 4 give
                        ' "#tmpTrnMonth1030154274".
                        trnTempMonthRecTable = "#tmpTrnMonth" & VB.Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                        ' The five branches choose the source by range. Only the working date uses
                        ' dailytransactions. One month ending before the working date uses that
                        ' month's table, and one month ending on the working date uses the month
                        ' table plus dailytransactions. Several months ending on the working date
                        ' use the view or table plus dailytransactions, and any other range uses
                        ' the view or table alone.
                        If (fromDate = workingdate AndAlso toDate = workingdate) Then
                            ' Credit type 3 and debit type 6 become 1 and 4 (crdr-2) when the
                            ' voucher came from source 13. The same happens when their batch
                            ' number appears on the same date in a crdr 1 or 4 row of the same
                            ' source. Such rows then count as cash deposits or withdrawals instead
                            ' of transfers.
                            CrDrValue = "case when crdr in (3,6) and vouchertakenfrom=13 then crdr-2 when crdr in (3,6) and tdbatchnumber in (select tdbatchnumber from dailytransactions d where d.trndate=m.trndate and d.crdr in (1,4)) then crdr-2 Else crdr End crdr "
                            mNatureOfAcc = " select acno,amount,Type,status,authorised,trndate," & CrDrValue & " into " & trnTempMonthRecTable & " from dailytransactions m " & SWhere & ""
                        ElseIf fromDate.Month = toDate.Month AndAlso fromDate.Year = toDate.Year AndAlso toDate <> workingdate Then
                            ' The range lies within a single month here, so the table named for
                            ' fromDate holds every row in it.
                            tmpTrnMonth = GetTrnMonthTableName(fromDate, True)
                            CrDrValue = "case when crdr in (3,6) and vouchertakenfrom=13 then crdr-2 when crdr in (3,6) and tdbatchnumber in (select tdbatchnumber from " & tmpTrnMonth & " d where d.trndate=m.trndate and d.crdr in (1,4)) then crdr-2 Else crdr End crdr "
                            mNatureOfAcc = "select acno,amount,Type,status,authorised,trndate," & CrDrValue & " into " & trnTempMonthRecTable & " from " & tmpTrnMonth & " m " & SWhere & ""
                        ElseIf fromDate.Month = toDate.Month AndAlso fromDate.Year = toDate.Year AndAlso toDate = workingdate Then
                            tmpTrnMonth = GetTrnMonthTableName(fromDate, True)
                            CrDrValue = "case when crdr in (3,6) and vouchertakenfrom=13 then crdr-2 when crdr in (3,6) and tdbatchnumber in (select tdbatchnumber from " & tmpTrnMonth & " d where d.trndate=m.trndate and d.crdr in (1,4)) then crdr-2 Else crdr End crdr "
                            ' Each half of the union checks batch numbers only against its own
                            ' source table, so month rows are matched against month rows and daily
                            ' rows against daily rows.
                            mNatureOfAcc = " select * into " & trnTempMonthRecTable & " from (select acno,amount,Type,status,authorised,trndate," & CrDrValue & " from " & tmpTrnMonth & " m " & SWhere
                            CrDrValue = "case when crdr in (3,6) and vouchertakenfrom=13 then crdr-2 when crdr in (3,6) and tdbatchnumber in (select tdbatchnumber from dailytransactions d where d.trndate=m.trndate and d.crdr in (1,4)) then crdr-2 Else crdr End crdr "
                            mNatureOfAcc = mNatureOfAcc & " union all  select acno,amount,Type,status,authorised,trndate," & CrDrValue & " from dailytransactions m " & SWhere & ") a"
                        ElseIf (fromDate.Month <> toDate.Month OrElse fromDate.Year <> toDate.Year) AndAlso toDate = workingdate Then
                            CrDrValue = "case when crdr in (3,6) and vouchertakenfrom=13 then crdr-2 when crdr in (3,6) and tdbatchnumber in (select tdbatchnumber from " & trnTaleName & " d where d.trndate=m.trndate and d.crdr in (1,4)) then crdr-2 Else crdr End crdr "
                            mNatureOfAcc = " select * into " & trnTempMonthRecTable & " from (select acno,amount,Type,status,authorised,trndate," & CrDrValue & " from " & trnTaleName & "  m " & SWhere
                            CrDrValue = "case when crdr in (3,6) and vouchertakenfrom=13 then crdr-2 when crdr in (3,6) and tdbatchnumber in (select tdbatchnumber from dailytransactions d where d.trndate=m.trndate and d.crdr in (1,4)) then crdr-2 Else crdr End crdr "
                            mNatureOfAcc = mNatureOfAcc & " union all  select acno,amount,Type,status,authorised,trndate," & CrDrValue & " from dailytransactions m " & SWhere & ") a"
                        Else
                            CrDrValue = "case when crdr in (3,6) and vouchertakenfrom=13 then crdr-2 when crdr in (3,6) and tdbatchnumber in (select tdbatchnumber from " & trnTaleName & " d where d.trndate=m.trndate and d.crdr in (1,4)) then crdr-2 Else crdr End crdr "
                            mNatureOfAcc = "select acno,amount,Type,status,authorised,trndate," & CrDrValue & "  into " & trnTempMonthRecTable & " from " & trnTaleName & " m " & SWhere & " "
                        End If
                        ' The temporary table must exist before the aggregation query runs,
                        ' because that query reads only from trnTempMonthRecTable.
                        ExecuteQuery(mNatureOfAcc, False, 180)
                    Case DataBaseTypeEnum.Oracle
                        ' Oracle has no # tables, so this is an ordinary table created with CREATE
                        ' TABLE ... AS SELECT. The Finally block drops it by name.
                        trnTempMonthRecTable = "tmpTrnMonth" & VB.Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                        If (fromDate = workingdate AndAlso toDate = workingdate) Then
                            CrDrValue = "case when crdr in (3,6) and vouchertakenfrom=13 then crdr-2 when crdr in (3,6) and tdbatchnumber in (select tdbatchnumber from dailytransactions d where d.trndate=m.trndate and d.crdr in (1,4)) then crdr-2 Else crdr End crdr "
                            mNatureOfAcc = " create table " & trnTempMonthRecTable & " as select acno,amount,Type,status,authorised,trndate," & CrDrValue & " from dailytransactions m " & SWhere & ""
                        ElseIf fromDate.Month = toDate.Month AndAlso fromDate.Year = toDate.Year AndAlso toDate <> workingdate Then
                            tmpTrnMonth = GetTrnMonthTableName(fromDate, True)
                            CrDrValue = "case when crdr in (3,6) and vouchertakenfrom=13 then crdr-2 when crdr in (3,6) and tdbatchnumber in (select tdbatchnumber from " & tmpTrnMonth & " d where d.trndate=m.trndate and d.crdr in (1,4)) then crdr-2 Else crdr End crdr "
                            mNatureOfAcc = "create table " & trnTempMonthRecTable & " as select acno,amount,Type,status,authorised,trndate," & CrDrValue & " from " & tmpTrnMonth & " m " & SWhere & ""
                        ElseIf fromDate.Month = toDate.Month AndAlso fromDate.Year = toDate.Year AndAlso toDate = workingdate Then
                            tmpTrnMonth = GetTrnMonthTableName(fromDate, True)
                            CrDrValue = "case when crdr in (3,6) and vouchertakenfrom=13 then crdr-2 when crdr in (3,6) and tdbatchnumber in (select tdbatchnumber from " & tmpTrnMonth & " d where d.trndate=m.trndate and d.crdr in (1,4)) then crdr-2 Else crdr End crdr "
                            mNatureOfAcc = "create table " & trnTempMonthRecTable & " as select * from (select acno,amount,Type,status,authorised,trndate," & CrDrValue & " from " & tmpTrnMonth & " m " & SWhere
                            CrDrValue = "case when crdr in (3,6) and vouchertakenfrom=13 then crdr-2 when crdr in (3,6) and tdbatchnumber in (select tdbatchnumber from dailytransactions d where d.trndate=m.trndate and d.crdr in (1,4)) then crdr-2 Else crdr End crdr "
                            ' The derived table needs an alias here, just as the SQL Server
                            ' branches use "a".
                            mNatureOfAcc = mNatureOfAcc & " union all select acno,amount,Type,status,authorised,trndate," & CrDrValue & " from dailytransactions m " & SWhere & ") dual "
                        ElseIf (fromDate.Month <> toDate.Month OrElse fromDate.Year <> toDate.Year) AndAlso toDate = workingdate Then
                            CrDrValue = "case when crdr in (3,6) and vouchertakenfrom=13 then crdr-2 when crdr in (3,6) and tdbatchnumber in (select tdbatchnumber from " & trnTaleName & " d where d.trndate=m.trndate and d.crdr in (1,4)) then crdr-2 Else crdr End crdr "
                            mNatureOfAcc = "create table " & trnTempMonthRecTable & " as select * from (select acno,amount,Type,status,authorised,trndate," & CrDrValue & " from " & trnTaleName & " m " & SWhere
                            CrDrValue = "case when crdr in (3,6) and vouchertakenfrom=13 then crdr-2 when crdr in (3,6) and tdbatchnumber in (select tdbatchnumber from dailytransactions d where d.trndate=m.trndate and d.crdr in (1,4)) then crdr-2 Else crdr End crdr "
                            mNatureOfAcc = mNatureOfAcc & " union all select acno,amount,Type,status,authorised,trndate," & CrDrValue & " from dailytransactions m " & SWhere & ") dual "
                        Else
                            CrDrValue = "case when crdr in (3,6) and vouchertakenfrom=13 then crdr-2 when crdr in (3,6) and tdbatchnumber in (select tdbatchnumber from " & trnTaleName & " d where d.trndate=m.trndate and d.crdr in (1,4)) then crdr-2 Else crdr End crdr "
                            mNatureOfAcc = "create table " & trnTempMonthRecTable & " as select acno,amount,Type,status,authorised,trndate," & CrDrValue & " from " & trnTaleName & " m " & SWhere & ""
                        End If
                        ExecuteQuery(mNatureOfAcc, True, 180)
                End Select

                ' The query starts from accounts joined to their account type on code, currency
                ' and base type. Left joins add per-account sums: crdr 1 is cash deposited, 4 is
                ' cash withdrawn and 3 is transfer credit. Crdr 6 with type 15 is a charge, and
                ' crdr 6 with any other type below 21 is a transfer debit. Interest comes from
                ' interestmaster. An account with no matching rows still appears, with null
                ' totals.
                wclause = " select a.branchcode,a.acno,a.name,a.actype,ac.accountname actypename,cd.cashdeposited,cw.cashwithdrawal,tc.transfercredit ,c.charge,ir.interestreceived ,ip.interestpending,td.transferdebit  from accounts a " & _
                          "  inner join accounttype ac on a.actype = ac.code and a.currencycode = ac.currencycode and a.basetype=ac.basetype" & _
                          "  left outer join (select acno,sum(amount) cashdeposited from " & trnTempMonthRecTable & " where authorised=1 and status= 0 and crdr=1 " & _
                          "  and trndate between '" & stDate & "' and '" & endDate & "' and acno between " & stAcno & " and " & EnAcno & " group by acno) cd on a.acno= cd.acno " & _
                          "  left outer join (select acno,sum(amount) cashwithdrawal from " & trnTempMonthRecTable & " where authorised=1 and status= 0 and crdr=4 " & _
                          "  and trndate between '" & stDate & "' and '" & endDate & "' and acno between " & stAcno & " and " & EnAcno & " group by acno) cw on a.acno= cw.acno " & _
                          "  left outer join (select acno,sum(amount) transfercredit from " & trnTempMonthRecTable & " where authorised=1 and status= 0 and crdr=3 " & _
                          "  and trndate between '" & stDate & "' and '" & endDate & "' and acno between " & stAcno & " and " & EnAcno & " group by acno) tc on a.acno= tc.acno " & _
                          "  left outer join (select acno,sum(amount) charge from " & trnTempMonthRecTable & " where authorised=1 and status= 0 and crdr=6 and type=15 " & _
                          "  and trndate between '" & stDate & "' and '" & endDate & "' and acno between " & stAcno & " and " & EnAcno & " group by acno) c on a.acno= c.acno " & _
                          "  left outer join (select acno,sum(amount) transferdebit from " & trnTempMonthRecTable & " where authorised=1 and status= 0 and crdr=6 and type < 21 and type <> 15 " & _
                          " and trndate between '" & stDate & "' and '" & endDate & "' and acno between " & stAcno & " and " & EnAcno & " group by acno) td on a.acno= td.acno " & _
                          "  left outer join (select acno,sum(amountrec) interestreceived from interestmaster  " & _
                          "  where lastdtrec between '" & stDate & "' and '" & endDate & "'  " & _
                          "  and acno between " & stAcno & " and " & EnAcno & " group by acno) ir on a.acno = ir.acno " & _
                          "  left outer join (select acno,sum(amount)-sum(amountrec) interestpending from interestmaster  " & _
                          "  where intapplydate between '" & stDate & "' and '" & endDate & "'  " & _
                          "  and acno between " & stAcno & " and " & EnAcno & " group by acno) ip on a.acno = ip.acno  " & _
                          " where a.basetype=" & baseType & " and a.branchcode between " & fBranchCode & " and " & tBranchCode & ""

                ' "ALL" skips the currency filter. Any single quotes in a real code are doubled
                ' before it is placed in the SQL literal.
                If currencyCode <> "ALL" Then
                    wclause = wclause & " and a.currencycode='" & VB.Replace(currencyCode, "'", "''") & "'"
                End If
                ' Closed accounts (status 9) stay in the report only if they closed on or after
                ' the start date, so activity before closure still shows.
                wclause = wclause & " and (a.status <> 9 or (a.status = 9 and a.closingdate >='" & stDate & "'))"

                ' The account range is applied again on the accounts table itself, and rows are
                ' sorted by account number for the report.
                wclause = wclause & " and a.acno between " & stAcno & " and " & EnAcno & " order by a.acno "
            Else
                Exit Function
            End If

            ' The query text is logged after it executes.
            dt = OpenDataTable(wclause.ToString, "", True)
            AddToLog("GetProfitabilityStatement", wclause.ToString)
            ' With no rows the caller gets Nothing and blndata False, and the temporary table is
            ' still cleaned up in Finally.
            If dt.Rows.Count <= 0 Then
                blndata = False
                GetProfitabilityStatement = Nothing
                Exit Function
            End If

            objRep.m_Report.Database.Tables(0).SetDataSource(dt)

            ' Any failure while setting these header texts is ignored, so the report is still
            ' returned with its data bound.
            Try
                DirectCast(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                ' The account bounds are Doubles joined as they are, so 1001 and 1999 read "AcNo
                ' between 1001 and 1999".
                DirectCast(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Profitability Statement for the From Date " & fromDate.ToString("dd/MM/yyyy") & " To " & toDate.ToString("dd/MM/yyyy") & " ,AcNo between " & stAcno & " and " & EnAcno
                DirectCast(objRep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id : " & userid & " / " & terminalid
            Catch exp As Exception

            End Try
            blndata = True
            Return objRep.m_Report

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetProfitabilityStatement", g_modName, True)
        Finally
            ' The Finally block runs on success, on the early exits and on errors alike. On Oracle
            ' the physical temp table must be dropped explicitly. On SQL Server it calls cnClose
            ' instead, because the # table belongs to the session.
            dt = Nothing
            objRep = Nothing
            Select Case DBType
                Case DataBaseTypeEnum.Oracle
                    Call DropTableExist(trnTempMonthRecTable, True)
                Case DataBaseTypeEnum.SqlServer
                    Call cnClose()
            End Select
        End Try
    End Function

End Class
