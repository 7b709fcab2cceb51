' Builds Crystal Reports documents from SQL queries and returns them ready to display. Each report
' function asks clsCallReport.GetReport to load a report template, builds a query string from its
' arguments and runs it with OpenDataTable. It then binds the resulting DataTable to the report's
' tables and fills the header text objects. The function returns the loaded ReportDocument, or
' Nothing when the template does not load or the main query returns no rows, and the ByRef blnData
' flag tells the caller which happened. The collection report picks its transaction table from the
' date range and the working date, and BuildInListLiterals turns the points report's
' comma-separated credit lines into SQL literals.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared.TableLogOnInfo
Imports System.Data.OracleClient
Imports CrystalDecisions.Shared
Imports System.Globalization
Imports System.Threading
Imports System.Collections.Generic

Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Loads template 9157 and fills its main table with one row per UtilityMaster account that has
    ''' a refno, joined to that account's transaction counts per date, split at an amount of 5000.
    ''' It fills a subreport with per-refno charge lines: revenue stamp, commission, statement,
    ''' stationery and MICR. Selection = 1 narrows every part to the single Refno, and any other
    ''' value reports all refnos.
    ''' </summary>
    Public Function GetGEBCollection(ByRef blnData As Boolean, ByVal Selection As Integer, ByVal Refno As Integer, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim GEBDT As New DataTable
        Dim GEBSUBDT As New DataTable
        Dim tebname As String
        Dim strsql As String
        Dim rpttype As Integer
        Dim Subwheresql As String
        ' Holds m_Report once GetReport succeeds, and every later bind, close and dispose goes
        ' through it.
        Dim objCallReport As New clsCallReport  'object for the report class

        Try

            'determines the table name based on the date selection

            Subwheresql = ""
            ' Picks the source table and rpttype. If both dates equal the working date,
            ' DailyTransactions is used with type 1. If both dates are in the same month and
            ' neither is the working date, the month table is used with type 1. Otherwise, when
            ' exactly one date equals the working date, MonthlyTransactions is used with type 2,
            ' which later adds a DailyTransactions half. A range spanning months that avoids the
            ' working date uses MonthlyTransactions with type 1. Example: from 15 March to 20
            ' April with working date 20 April gives MonthlyTransactions and type 2.
            If FromDate = mworkingdate And ToDate = mworkingdate Then
                tebname = "DailyTransactions"
                rpttype = 1
            ElseIf Month(FromDate) = Month(ToDate) And Year(FromDate) = Year(ToDate) And FromDate <> mworkingdate And ToDate <> mworkingdate Then
                ' A same-month range that touches the working date does not reach this branch and
                ' falls to the Else below.
                tebname = GetTrnMonthTableName(FromDate, True)
                rpttype = 1
            Else
                If FromDate <> mworkingdate And ToDate = mworkingdate Then
                    tebname = "MonthlyTransactions"
                    rpttype = 2
                End If
                ' Catches any ToDate other than the working date when FromDate equals it, so it
                ' also runs when ToDate is earlier than FromDate.
                If FromDate = mworkingdate And ToDate <> mworkingdate Then
                    tebname = "MonthlyTransactions"
                    rpttype = 2
                End If
                If FromDate <> mworkingdate And ToDate <> mworkingdate Then
                    tebname = "MonthlyTransactions"
                    rpttype = 1
                End If
            End If

            'query form the report is  executed using this tebname which contains the table name on which the query has to be executed

            If objCallReport.GetReport(9157, Enums.EnumClass.RptFileTypeEnum.rptApplReport, True) Then

                ' Set c lists every UtilityMaster account with a refno, and it is left-joined to
                ' b. Set b unions per-account, per-date counts of rows under 5000 (labelled
                ' '<5000') with those of 5000 or more (labelled '>=5000'). Only rows with a null
                ' or zero Status are counted, and each match needs auto, BranchCode and trndate to
                ' agree. Because of the left join, accounts with no transactions in the range
                ' still appear, with nulls in b's columns.
                If rpttype = 1 Then
                    strsql = " select b.* ,c.* from " _
                    & " (select acno,refno " _
                    & " from UtilityMaster U where refno is not null) c Left Outer join " _
                    & " (select TU.Acno,TU.TrnDate, " & GetIsNullForSQL() & "(count(TU.auto),0) as Count1,'<5000' as type " _
                    & " from TrnUtility TU ," & tebname & "  D  where " & GetIsNullForSQL() & " (D.Status,0)  = 0 And  TU.TrnDate is not null and " _
                    & " tu.trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) _
                    & "' and  d.auto=tu.auto and d.BranchCode=tu.BranchCode and d.trndate=tu.trndate and D.Amount<5000 group by TU.Acno,tu.trndate " _
                    & " union  select TU.Acno,TU.TrnDate,count(TU.auto) as Count1 ,'>=5000' as Type  from TrnUtility TU ," & tebname & "  D   where " & GetIsNullForSQL() & " (D.Status,0)  = 0 " _
                    & "And  TU.TrnDate is not null and  tu.trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) _
                    & "' and  d.auto=tu.auto and d.BranchCode=tu.BranchCode and d.trndate=tu.trndate  and D.Amount>=5000 group by TU.Acno,tu.trndate) b " _
                    & " on b.acno=c.acno"
                    ' This WHERE applies to the whole joined result. Subwheresql carries the same
                    ' filter into the page header text.
                    If Selection = 1 Then
                        strsql = strsql & " where c.refno='" & Refno & "' "
                        Subwheresql = Subwheresql & " For Ref No." & Refno
                    End If

                End If
                ' Runs the same query against MonthlyTransactions and then, after UNION ALL,
                ' against DailyTransactions. A range that reaches the working date therefore also
                ' counts that day's postings. Each half lists every matching account, so an
                ' account with no activity appears twice.
                If rpttype = 2 Then
                    strsql = " select b.* ,c.* from " _
                   & " (select acno,refno " _
                   & " from UtilityMaster U where refno is not null) c Left Outer join " _
                   & " (select TU.Acno,TU.TrnDate," & GetIsNullForSQL() & "(count(TU.auto),0) as Count1,'<5000' as type " _
                   & " from TrnUtility TU ," & tebname & "  D  where " & GetIsNullForSQL() & " (D.Status,0)  = 0 And " _
                   & " TU.TrnDate is not null and  tu.trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) _
                   & "' and  d.auto=tu.auto and d.BranchCode=tu.BranchCode and d.trndate=tu.trndate and D.Amount<5000 group by TU.Acno,tu.trndate " _
                   & " union  select TU.Acno,TU.TrnDate,count(TU.auto) as Count1 ,'>=5000' as Type  from TrnUtility TU ," & tebname & "  D  where " & GetIsNullForSQL() & " (D.Status,0)  = 0 " _
                   & "And  TU.TrnDate is not null and  tu.trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) _
                   & "' and  d.auto=tu.auto and d.BranchCode=tu.BranchCode and d.trndate=tu.trndate  and D.Amount>=5000 group by TU.Acno,tu.trndate) b " _
                   & " on b.acno=c.acno"
                    If Selection = 1 Then
                        strsql = strsql & " where c.refno='" & Refno & "' "
                        Subwheresql = Subwheresql & " For Ref No." & Refno
                    End If
                    strsql = strsql & " union all  select b.* ,c.* from " _
                   & " (select acno,refno " _
                   & " from UtilityMaster U where refno is not null) c Left Outer join " _
                   & " (select TU.Acno,TU.TrnDate," & GetIsNullForSQL() & "(count(TU.auto),0) as Count1,'<5000' as type " _
                   & " from TrnUtility TU ,DailyTransactions  D  where " & GetIsNullForSQL() & " (D.Status,0)  = 0 And " _
                   & " TU.TrnDate is not null and  tu.trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) _
                   & "' and  d.auto=tu.auto and d.BranchCode=tu.BranchCode and d.trndate=tu.trndate and D.Amount<5000 group by TU.Acno,tu.trndate " _
                   & " union  select TU.Acno,TU.TrnDate,count(TU.auto) as Count1 ,'>=5000' as Type  from TrnUtility TU ,DailyTransactions  D  where " & GetIsNullForSQL() & " (D.Status,0)  = 0 " _
                   & "And  TU.TrnDate is not null and  tu.trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) _
                   & "' and  d.auto=tu.auto and d.BranchCode=tu.BranchCode and d.trndate=tu.trndate  and D.Amount>=5000 group by TU.Acno,tu.trndate) b " _
                   & " on b.acno=c.acno"
                    ' Subwheresql is not appended again here, so the header names the Ref No only
                    ' once.
                    If Selection = 1 Then
                        strsql = strsql & " where c.refno='" & Refno & "' "

                    End If
                End If
            Else
                ' No template was loaded, so there is no m_Report to release.
                blnData = False
                Return Nothing
            End If

            ' Logs the final main query before it runs.
            AddToLog("GetGEBCollection", strsql)
            GEBDT = OpenDataTable(strsql, "", True)
            ' Because of the left join from UtilityMaster, an empty result means no account with a
            ' (matching) refno exists, not that there were no transactions. The loaded report is
            ' closed and disposed here because the caller receives Nothing.
            If GEBDT.Rows.Count = 0 Then
                blnData = False
                objCallReport.m_Report.Close()
                objCallReport.m_Report.Dispose()
                Return Nothing
            Else
                objCallReport.m_Report.Database.Tables(0).SetDataSource(GEBDT)

                ' Revenue stamp lines count transactions of 5000 or more per refno and date. The
                ' amount condition drops the nulls that the right outer join produces, so only
                ' refnos with such transactions appear. The date range is applied outside the
                ' inner grouping, and the outer GROUP BY gives one row per refno and date without
                ' returning the date.
                strsql = " select refno,sum(count) as count1,'Revenue Stamp' as Type " _
                      & " from  ( " _
                      & " select ut.refno,u.trndate,count(*) as count from " & tebname & " d " _
                      & " inner join trnutility  u on    d.auto = u.auto and d.BranchCode=u.BranchCode and  d.trndate=u.trndate" _
                      & " right outer join utilitymaster ut on  ut.acno=u.acno  where amount >=5000 and " & GetIsNullForSQL() & " (D.Status,0)  = 0 group by u.trndate,ut.refno) b  " _
                      & "             where  trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "
                If Selection = 1 Then
                    strsql = strsql & " and refno = '" & Refno & "' "
                End If
                strsql = strsql & " group by trndate,refno"
                ' For type 2, repeats the revenue stamp block against DailyTransactions so that
                ' the working date is included.
                If rpttype = 2 Then
                    strsql = strsql & " union all " _
                      & " select refno,sum(count) as count1,'Revenue Stamp' as Type " _
                      & " from  ( " _
                      & " select ut.refno,u.trndate,count(*) as count from DailyTransactions d " _
                      & " inner join trnutility  u on    d.auto = u.auto and d.BranchCode=u.BranchCode and  d.trndate=u.trndate" _
                      & " right outer join utilitymaster ut on  ut.acno=u.acno  where  " & GetIsNullForSQL() & " (D.Status,0)  = 0 and amount >=5000 group by u.trndate,ut.refno) b  " _
                      & "             where trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "
                    If Selection = 1 Then
                        strsql = strsql & " and refno = '" & Refno & "' "
                    End If
                    strsql = strsql & " group by trndate,refno"
                End If
                ' Commission lines add the under-5000 and 5000-or-more counts per refno and date,
                ' then multiply by 2. Example: 3 small and 2 large transactions on one date give
                ' (3+2)*2 = 10. UNION ALL keeps both halves even when they are the same row; a
                ' plain UNION would collapse them.
                strsql = strsql & " union all " _
                         & " select refno,sum(count)*2 as count1,'Commission Charges' as Type " _
                         & " from  " _
                         & "(select ut.refno,u.trndate,count(*) as count from " & tebname & " d" _
                         & " inner join trnutility  u on    d.auto = u.auto and d.BranchCode=u.BranchCode and  d.trndate=u.trndate" _
                         & " right outer join utilitymaster ut on  ut.acno=u.acno  where  " & GetIsNullForSQL()
                ' The previous piece ends with the null-replacement function name from
                ' GetIsNullForSQL, so this piece must begin with its argument list.
                strsql = strsql & " (D.Status,0)  = 0 and   amount <5000 group by u.trndate,ut.refno " _
                         & "             union all " _
                         & " select ut.refno,u.trndate,count(*) as count from " & tebname & "  D" _
                         & " inner join trnutility  u on    d.auto = u.auto and d.BranchCode=u.BranchCode and  d.trndate=u.trndate" _
                         & " right outer join utilitymaster ut on  ut.acno=u.acno  where  amount >=5000 and  " & GetIsNullForSQL()
                strsql = strsql & " (D.Status,0)  = 0 group by u.trndate,ut.refno) b " _
                         & "             where  trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "
                If Selection = 1 Then
                    strsql = strsql & " and refno = '" & Refno & "' "
                End If
                strsql = strsql & " group by trndate,refno"
                ' Adds the DailyTransactions commission block for type 2, built the same way.
                If rpttype = 2 Then
                    strsql = strsql & " union all" _
                     & " select refno,sum(count)*2 as count1,'Commission Charges' as Type " _
                     & " from  " _
                     & "(select ut.refno,u.trndate,count(*) as count from DailyTransactions D inner join trnutility  u on    d.auto = u.auto and d.BranchCode=u.BranchCode and  d.trndate=u.trndate" _
                     & " right outer join utilitymaster ut on  ut.acno=u.acno  where  " & GetIsNullForSQL() _
                     & " (D.Status,0)  = 0 and  amount <5000 group by u.trndate,ut.refno " _
                     & "             union all " _
                     & " select ut.refno,u.trndate,count(*) as count from DailyTransactions D " _
                     & " inner join trnutility  u on    d.auto = u.auto and d.BranchCode=u.BranchCode and  d.trndate=u.trndate" _
                     & " right outer join utilitymaster ut on  ut.acno=u.acno  where  " & GetIsNullForSQL() _
                     & " (D.Status,0)  = 0 and  amount >=5000 group by u.trndate,ut.refno) b " _
                     & "             where trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "
                    If Selection = 1 Then
                        strsql = strsql & " and refno = '" & Refno & "' "
                    End If
                    strsql = strsql & " group by trndate,refno"
                End If
                ' Statement charges are a fixed 25 per UtilityMaster account with a refno, with no
                ' date filter or grouping. A refno shared by several accounts therefore gets
                ' several rows. This block is not repeated for type 2.
                strsql = strsql & " union all " _
                        & " select main.refno,25 as count1,'Statement Chages' as Type " _
                        & " from  (select C.* from " _
                        & " (select acno,refno " _
                        & " from UtilityMaster U where refno is not null) c  ) main "
                If Selection = 1 Then
                    strsql = strsql & " where refno = '" & Refno & "' "
                End If
                ' Stationery charges follow the same per-account pattern with a fixed 50.
                strsql = strsql & " union all " _
                        & " select main.refno,50 as count1,'Stationary charges' as Type " _
                        & " from  (select C.* from " _
                        & " (select acno,refno " _
                        & " from UtilityMaster U where refno is not null) c  ) main "
                If Selection = 1 Then
                    strsql = strsql & " where refno = '" & Refno & "' "
                End If
                ' MICR lines use the same all-transaction count as commission, multiplied by 1.70.
                ' Example: 5 transactions on a date give 8.5.
                strsql = strsql & " union all " _
                         & " select refno,sum(count)*1.70 as count1,'MICR Charges' as Type " _
                         & " from  " _
                         & "(select ut.refno,u.trndate,count(*) as count from " & tebname & " D " _
                         & " inner join trnutility  u on    d.auto = u.auto and d.BranchCode=u.BranchCode and  d.trndate=u.trndate" _
                         & " right outer join utilitymaster ut on  ut.acno=u.acno  where  " & GetIsNullForSQL() _
                         & " (D.Status,0)  = 0 and   amount <5000 group by u.trndate,ut.refno " _
                         & "             union all " _
                         & " select ut.refno,u.trndate,count(*) as count from " & tebname & "  D" _
                         & " inner join trnutility  u on    d.auto = u.auto and d.BranchCode=u.BranchCode and  d.trndate=u.trndate" _
                         & " right outer join utilitymaster ut on  ut.acno=u.acno  where  " & GetIsNullForSQL() _
                         & " (D.Status,0)  = 0 and  amount >=5000 group by u.trndate,ut.refno) b " _
                         & "             where trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "
                If Selection = 1 Then
                    strsql = strsql & " and refno = '" & Refno & "' "
                End If
                strsql = strsql & " group by trndate,refno"
                ' Adds the DailyTransactions MICR block for type 2, so the working date's
                ' transactions are also charged.
                If rpttype = 2 Then
                    strsql = strsql & " union all " _
                    & " select refno,sum(count)*1.70 as count1,'MICR Charges' as Type " _
                    & " from  " _
                    & "(select ut.refno,u.trndate,count(*) as count from DailyTransactions D inner join trnutility  u on    d.auto = u.auto and d.BranchCode=u.BranchCode and  d.trndate=u.trndate" _
                    & " right outer join utilitymaster ut on  ut.acno=u.acno  where  " & GetIsNullForSQL() _
                    & " (D.Status,0)  = 0 and   amount <5000 group by u.trndate,ut.refno " _
                    & "             union all " _
                    & " select ut.refno,u.trndate,count(*) as count from DailyTransactions D " _
                    & " inner join trnutility  u on    d.auto = u.auto and d.BranchCode=u.BranchCode and  d.trndate=u.trndate" _
                    & " right outer join utilitymaster ut on  ut.acno=u.acno  where  " & GetIsNullForSQL() _
                    & " (D.Status,0)  = 0 and  amount >=5000 group by u.trndate,ut.refno) b " _
                    & "             where trndate between '" & GetDateStringForSQL(FromDate, False) & "' and '" & GetDateStringForSQL(ToDate, False) & "' "
                    If Selection = 1 Then
                        strsql = strsql & " and refno = '" & Refno & "' "
                    End If
                    strsql = strsql & " group by trndate,refno"
                End If
                ' The charge-line result is not checked for rows, so an empty table still binds
                ' and the report is returned.
                GEBSUBDT = OpenDataTable(strsql, "", True)

                ' Binds the main table to this subreport as well. Any exception is swallowed, so
                ' templates without this subreport still load. The GEBCollectionSub.rpt bind below
                ' is not protected, and a failure there goes to the outer Catch.
                Try
                    objCallReport.m_Report.Subreports("GEBCollectionA4.rpt").Database.Tables(0).SetDataSource(GEBDT)
                Catch exp As Exception
                End Try
                objCallReport.m_Report.Subreports("GEBCollectionSub.rpt").Database.Tables(0).SetDataSource(GEBSUBDT)

                ' Text objects are found by area and object name, so the template must contain
                ' PageHeaderArea1 with Text14, text13 and text16. Subwheresql is empty unless
                ' Selection = 1. The two range dates use dd/MM/yyyy, while the working date is
                ' formatted by CStr in the current culture.
                Dim textObject1 As TextObject = objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14")
                textObject1.Text = "GEB Collection Summary Report " & Subwheresql _
                                & " From date " & FromDate.ToString("dd/MM/yyyy") _
                                & "  To " & ToDate.ToString("dd/MM/yyyy") _
                                & " As on " & CStr(mworkingdate)
                Dim textObj As TextObject = objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13")
                textObj.Text = gStrRepHeader
                Dim textObj2 As TextObject = objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16")
                textObj2.Text = userid & " / " & CStr(terminalid)
                ' blnData becomes True only after every bind and header assignment has succeeded.
                blnData = True
                Return objCallReport.m_Report

            End If
        Catch ex As Exception
            ' Wraps any failure, including a missing text object or subreport, and rethrows it to
            ' the caller.
            Throw LANVOVEXError(ex, "GetBudgetYearwise", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Loads template 9158 and lists TrnPointDetails rows, each filtered by inclusive BETWEEN
    ''' ranges on branch, account type code, calculation date and account number. An optional list
    ''' of credit lines narrows the result further. BranchMaster is right-joined so that each point
    ''' row is kept, but the WHERE on ACType.Code removes rows with no matching account and account
    ''' type. The report returns Nothing with blnData False when the template fails to load or no
    ''' rows match.
    ''' </summary>
    Public Function GetTrnPoints(ByRef blnData As Boolean, ByVal FromBranchcode As Integer, ByVal ToBranchCode As Integer, ByVal FromACType As Integer, _
     ByVal ToACType As Integer, ByVal FromACNo As Double, ByVal ToACNo As Double, ByVal FCalcDate As Date, ByVal TCalcDate As Date, ByVal Creditline As String, _
     ByVal FBRName As String, ByVal TBrname As String, ByVal FACName As String, ByVal TACName As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim dtTrnPointDetails As New DataTable
        Dim strSql As String
        Dim objCallReport As New clsCallReport  'object for the report class

        Try
            'alphacode added to acnames in report
            If objCallReport.GetReport(9158, Enums.EnumClass.RptFileTypeEnum.rptApplReport, True) Then
                strSql = " SELECT  TrnPoint.Auto, TrnPoint.BranchCode, TrnPoint.AcNo, TrnPoint.DepositNumber, TrnPoint.CalcDate, TrnPoint.CrLineNo, TrnPoint.NoOfUnits, " _
                    & " TrnPoint.Balance, TrnPoint.Pointfactor, TrnPoint.Status, AC.Name, ACType.AlphaCode, ACType.AccountName, AC.Actype, " _
                    & " BM.Name AS BranchMaster " _
                    & " FROM         BranchMaster BM RIGHT OUTER JOIN " _
                    & " TrnPointDetails TrnPoint ON BM.Code = TrnPoint.BranchCode LEFT OUTER JOIN " _
                    & " AccountType ACType INNER JOIN " _
                    & " Accounts AC ON ACType.Code = AC.Actype AND ACType.BaseType = AC.BaseType ON TrnPoint.BranchCode = AC.BranchCode AND " _
                    & " TrnPoint.AcNo = AC.Acno  where TrnPoint.BranchCode between " & FromBranchcode & " and " _
                    & ToBranchCode & " and  ACType.Code  between " & FromACType & "  and " & ToACType _
                    & " and TrnPoint.CalcDate between '" & GetDateStringForSQL(FCalcDate, False) & "' and '" & GetDateStringForSQL(TCalcDate, False) _
                    & "' and  TrnPoint.AcNo between " & FromACNo & " and " & ToACNo & " "
                ' An empty Creditline skips the filter. Otherwise a list such as "3, 7" becomes
                ' "in (3,7)", and "A, 'B'" becomes "in ('A','B')".
                If Creditline <> String.Empty Then
                    strSql = strSql & " and  TrnPoint.CrLineNo in (" & BuildInListLiterals(Creditline) & ")"
                End If

            Else
                ' Template not loaded, so nothing needs closing.
                blnData = False
                Return Nothing
            End If
            AddToLog("GetTrnPoints", strSql)
            dtTrnPointDetails = OpenDataTable(strSql, "", True)
            ' The report was loaded but has no data, so it is released before Nothing is returned.
            If dtTrnPointDetails.Rows.Count = 0 Then
                blnData = False
                objCallReport.m_Report.Close()
                objCallReport.m_Report.Dispose()
                Return Nothing
            Else
                objCallReport.m_Report.Database.Tables(0).SetDataSource(dtTrnPointDetails)
                ' The header shows branch codes, account type names and account numbers, and dates
                ' use dd/MM/yyyy.
                Dim textObject1 As TextObject = objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14")
                textObject1.Text = "Points Calculation View Report From Branch " & FromBranchcode _
                    & " To " & ToBranchCode & " From AC Type" & FACName & " To " _
                    & TACName & " From A/C No " & FromACNo & " To " & ToACNo _
                    & " From Date " & FCalcDate.ToString("dd/MM/yyyy") & "  To " _
                    & TCalcDate.ToString("dd/MM/yyyy") & " As on " & CStr(mworkingdate)
                Dim textObj As TextObject = objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13")
                textObj.Text = gStrRepHeader
                Dim textObj2 As TextObject = objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16")
                textObj2.Text = userid & " / " & CStr(terminalid)
                ' Set only after binding and all three header objects succeed.
                blnData = True
                Return objCallReport.m_Report

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCPCSIntProvision", g_modName, True)
        End Try

    End Function

    ''' <summary>
    ''' Splits on commas and trims each item. Plain numbers are kept as they are, and everything
    ''' else becomes a quoted SQL string literal. Example: "12, -3.5, abc, 'O''Neil'" gives
    ''' "12,-3.5,'abc','O''Neil'". An empty item, such as in "1,,2", becomes ''. A quoted value that
    ''' contains a comma is split at that comma like any other.
    ''' </summary>
    Private Function BuildInListLiterals(ByVal values As String) As String
        Dim items As New List(Of String)
        For Each item As String In values.Split(","c)
            Dim value As String = item.Trim()
            Dim number As Decimal
            ' Accepts only an optional sign and decimal point in invariant culture, so "-3.5"
            ' passes while "1e5" or "3,5" in another locale's sense is quoted as text.
            If Decimal.TryParse(value, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, number) Then
                items.Add(value)
            Else
                ' Removes one pair of enclosing quotes and undoes doubled quotes, so a value
                ' already written as a literal is not escaped twice. Example: 'O''Neil' becomes
                ' O'Neil here.
                If value.Length >= 2 AndAlso value.StartsWith("'") AndAlso value.EndsWith("'") Then
                    value = value.Substring(1, value.Length - 2).Replace("''", "'")
                End If
                ' Doubles every remaining single quote before wrapping, so O'Neil becomes
                ' 'O''Neil'.
                items.Add("'" & value.Replace("'", "''") & "'")
            End If
        Next
        Return String.Join(",", items.ToArray())
    End Function

    ''' <summary>
    ''' Returns code and Descr from UtilServiceType in a table of that name. Errors are wrapped by
    ''' LANVOVEXError and rethrown.
    ''' </summary>
    Public Function GetServiceType() As DataTable
        Dim objbycalcadvint As New DataTable
        Dim mculture As CultureInfo
        Dim mcultureName As String = ""
        mculture = Thread.CurrentThread.CurrentUICulture
        mcultureName = mculture.TextInfo.CultureName
        Try
            Dim strsql As String = "select code,Descr from UtilServiceType"
            ' The table is named UtilServiceType, and on failure the wrapped error is rethrown, so
            ' the return below is reached only after a successful query.
            objbycalcadvint = OpenDataTable(strsql, "UtilServiceType", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetServiceType", g_modName, True)
        End Try
        Return objbycalcadvint
    End Function


End Class
