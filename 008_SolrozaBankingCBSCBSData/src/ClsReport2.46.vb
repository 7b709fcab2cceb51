' Builds two Crystal reports and two lookup lists for a banking back office from hand-built SQL
' that runs on either Oracle or SQL Server, switching syntax on DBType. The transfer-batch report
' either hands off to a stored-procedure variant or, for a past date, first copies the day's
' qualifying rows from a monthly table into a uniquely named temporary table. It then totals
' credits and debits per scroll and drops that table in Finally. The capital-note lookups supply
' issue numbers and account types, and the auction report combines one row of bid statistics with
' a sorted list of winning rates. Both report methods set the ByRef blnData flag to False and
' return Nothing when their main query gives no rows.
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Common
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Transactions

Partial Public Class ClsReport2
    Inherits clsCommon

#Region "Daily Transactions"

#Region "Reports-Transfer Batches"
    ''' <summary>
    ''' Returns the transfer-batch report for the date in dtSupdate, which is typed Object but must
    ''' convert with CDate; pCurr "ALL" turns off the currency filter. Rows kept are authorised,
    ''' status 0, type below 26, for the branch in mbranchcode, with crdr 3 or 6, outside the listed
    ''' voucher sources and cashier options, not system generated, not on a head-office account from
    ''' branchhoaccounts, and with a positive CurrencyAmount.
    ''' </summary>
    Public Function GetTransferBatches(ByRef blnData As Boolean, ByVal dtSupdate As Object, ByVal pCurr As String, _
    ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim tbl As New DataTable
        Dim mySql As String
        Dim rep As New clsCallReport
        Dim CurrSql As String = ""
        Dim mCurrSql1 As String = ""
        Dim blnTranTable, blnMonthTable As Boolean
        blnTranTable = False
        blnMonthTable = False
        Dim mTmptable As String
        Dim TmpTrnTable As String
        Try

            Dim clsDbInfo As New DataCommon
            ' When the stored-procedure path is switched on for this report, the whole job is
            ' delegated and none of the SQL below runs, so changes to it do not affect that path.
            blnMonthTable = clsDbInfo.ExecuteByStoredProcedure(StoredProcedureType.GetTransferBatches_SP)
            clsDbInfo = Nothing
            If blnMonthTable = True Then
                GetTransferBatches = GetTransferBatches_SP(blnData, dtSupdate, pCurr, mworkingdate, mbranchcode, userid, terminalid)
                Exit Function
            End If

            ' Postings for the working date are read straight from DailyTransactions; only an
            ' earlier date switches to a monthly table below.
            mTmptable = "DailyTransactions"
            ' Both fragments upper-case the code and double any single quote so the value stays
            ' inside a SQL literal; for pCurr "usd", CurrSql becomes " and UPPER(CurrencyCode) =
            ' 'USD'". mCurrSql1 is qualified with t. because it is placed after the join with
            ' users.
            If Not pCurr = "ALL" Then
                CurrSql = " and UPPER(CurrencyCode) = '" & pCurr.ToUpper.Replace("'", "''") & "'"
                mCurrSql1 = " and  UPPER(t.CurrencyCode) = '" & pCurr.ToUpper.Replace("'", "''") & "'"
            End If

            ' For an earlier date the rows sit in the month table named by GetTrnMonthTableName,
            ' and the qualifying ones are copied into a temporary table that the report query
            ' reads in place of the month table through the IIf on blnTranTable.
            If CDate(dtSupdate) < mworkingdate Then
                blnTranTable = True
                mTmptable = GetTrnMonthTableName(CDate(dtSupdate), True)
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' The name joins the 12-hour time as hhmmss, a random number from 0 to 999 and
                    ' the terminal id; 02:05:09 PM, 342 and terminal 7 give
                    ' TmpTransferBatches0205093427. On Oracle this is an ordinary table, so any
                    ' leftover table of that name is dropped first.
                    TmpTrnTable = "TmpTransferBatches" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                    DropTableExist(TmpTrnTable, True)
                Else
                    ' The # prefix makes SELECT INTO create a SQL Server local temporary table
                    ' rather than a permanent one.
                    TmpTrnTable = "#TmpTransferBatches" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                End If

                Dim SQL1 As String

                ' The copy applies the same row filters as the report query, using nvl on Oracle
                ' and Isnull on SQL Server for null status and systemgenerated.
                If DBType = DataBaseTypeEnum.Oracle Then
                    SQL1 = " Create Table " & TmpTrnTable & " AS " & _
                    " select *  from " & mTmptable & " where TrnDate = '" & CDate(dtSupdate).ToString(SQLDATEFORMAT(False), usCulture) & "'  " & _
                       "  and nvl(status,0) = 0 and authorised = 1 and type < 26 and transactioncode = " & mbranchcode & "  and crdr in ( 3 ,6)  " & _
                       " and vouchertakenfrom not in (81, 13) and cashieroption not in (5,8,12,13) and nvl(systemgenerated,0) = 0 " & _
                       "    and (acno not in (select hoaccountnumber from branchhoaccounts))   and CurrencyAmount>0  " & _
                       CurrSql & "  "
                Else
                    SQL1 = "  select  * Into " & _
                            TmpTrnTable & "  from " & mTmptable & " where TrnDate = '" & CDate(dtSupdate).ToString(SQLDATEFORMAT(False), usCulture) & "'  " & _
                       "  and Isnull(status,0) = 0 and authorised = 1 and type < 26 and transactioncode = " & mbranchcode & "  and crdr in ( 3 ,6)  " & _
                       " and vouchertakenfrom not in (81, 13) and cashieroption not in (5,8,12,13) and isnull(systemgenerated,0) = 0 " & _
                       "    and (acno not in (select hoaccountnumber from branchhoaccounts))   and CurrencyAmount>0  " & _
                       CurrSql & "  "
                End If

                ' The copy must finish before the report query, which reads TmpTrnTable whenever
                ' blnTranTable is set.
                If DBType = DataBaseTypeEnum.Oracle Then
                    ExecuteQuery(SQL1, True, 180)
                Else
                    ExecuteQuery(SQL1, False, 180)
                End If
            End If

            ' If report 9143 cannot be loaded no query runs, and the method falls through to set
            ' blnData True and return rep.m_Report unbound.
            If rep.GetReport(9143, RptFileTypeEnum.Crystal, True) Then
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' The inner union gives one credit total row for crdr 3 and one debit total
                    ' row for crdr 6 per scroll, currency, operator, supervisor and entry node,
                    ' and the outer grouping folds them together; a scroll with credits of 100 and
                    ' 50 and one debit of 150 ends with CrAmt 150 and DrAmt 150. Entry and
                    ' authorisation times come from any one matching row, limited by rownum < 2.
                    ' Because mCurrSql1 follows the second users join, it becomes part of that
                    ' join condition.
                    mySql = " select t.CurrencyCode, t.scrollid,sum(t.credits) as CrAmt, sum(t.debits) as DrAmt, u.alphacode as operator, u1.alphacode as supervisor, " & _
                    "  (select entrytime from " & IIf(blnTranTable, TmpTrnTable, mTmptable) & " d where d.scrollid = t.scrollid and d.crdr in (3,6) and TrnDate = '" & GetDateStringForSQL(CDate(dtSupdate), False) & "' " & CurrSql & " and rownum < 2) entrytime, " & _
                    " (select authorisationtime from " & IIf(blnTranTable, TmpTrnTable, mTmptable) & " d where d.scrollid = t.scrollid and d.crdr in (3,6) and authorisationtime is not null and TrnDate = '" & GetDateStringForSQL(CDate(dtSupdate), False) & "' " & CurrSql & " and rownum < 2 ) authorisationtime, " & _
                    " t.entrynode " & _
                    "from (select currencycode, scrollid, operator, supervisor, entrynode, sum(credits) as credits, sum(debits) as debits " & _
                    " from (select scrollid, currencycode, operator, supervisor, entrynode, sum(amount) as credits, cast(0 as number(17,2)) as debits " & _
                    " from " & IIf(blnTranTable, TmpTrnTable, mTmptable) & _
                    " where status = 0 and authorised = 1 and type < 26 and transactioncode = " & mbranchcode & " " & _
                    " and crdr = 3 and vouchertakenfrom not in (81, 13) and cashieroption not in (5,8,12,13) and nvl(systemgenerated,0) = 0 " & _
                    " and (acno not in (select hoaccountnumber from branchhoaccounts)) and CurrencyAmount>0 " & _
                    " and TrnDate = '" & GetDateStringForSQL(CDate(dtSupdate), False) & "' " & CurrSql & " " & _
                    " group by currencycode, scrollid, operator, supervisor, entrynode " & _
                    " union all " & _
                    " select scrollid, currencycode, operator, supervisor, entrynode,  cast(0 as number(17,2)) as credits, sum(amount) as debits " & _
                    " from " & IIf(blnTranTable, TmpTrnTable, mTmptable) & _
                    " where status = 0 and authorised = 1 and type < 26 and transactioncode = " & mbranchcode & " " & _
                    " and crdr = 6 and vouchertakenfrom not in (81, 13) and cashieroption not in (5,8,12,13)  " & _
                    " and nvl(systemgenerated,0) = 0 " & _
                    " and (acno not in (select hoaccountnumber from branchhoaccounts)) and CurrencyAmount>0 " & _
                    " and TrnDate = '" & GetDateStringForSQL(CDate(dtSupdate), False) & "' " & CurrSql & " " & _
                    " group by currencycode, scrollid, operator, supervisor, entrynode " & _
                    " ) a group by currencycode, scrollid, operator, supervisor, entrynode) t " & _
                    " inner join users u on t.operator = u.code inner join users u1 on t.supervisor = u1.code " & _
                    " " & mCurrSql1 & " " & _
                    " group by t.CurrencyCode,scrollid,u.alphacode , u1.alphacode ,t.entryNode Order by scrollid "
                Else
                    ' Same query in SQL Server syntax: top 1 picks the times, and money replaces
                    ' number(17,2) for the zero columns so both unioned branches share one column
                    ' type.
                    mySql = " select t.CurrencyCode, t.scrollid,sum(t.credits) as CrAmt, sum(t.debits) as DrAmt, u.alphacode as operator, u1.alphacode as supervisor, " & _
                    "  entrytime=(select top 1 entrytime from " & IIf(blnTranTable, TmpTrnTable, mTmptable) & " d where d.scrollid = t.scrollid and d.crdr in (3,6) and TrnDate = '" & GetDateStringForSQL(CDate(dtSupdate), False) & "' " & CurrSql & "),   " & _
                    " authorisationtime=(select top 1 authorisationtime from " & IIf(blnTranTable, TmpTrnTable, mTmptable) & " d where d.scrollid = t.scrollid and d.crdr in (3,6) and authorisationtime is not null and TrnDate = '" & GetDateStringForSQL(CDate(dtSupdate), False) & "' " & CurrSql & " ), " & _
                    " t.entrynode " & _
                    "from (select currencycode, scrollid, operator, supervisor, entrynode, sum(credits) as credits, sum(debits) as debits " & _
                    " from (select scrollid, currencycode, operator, supervisor, entrynode, sum(amount) as credits, cast(0 as money) as debits " & _
                    " from " & IIf(blnTranTable, TmpTrnTable, mTmptable) & _
                    " where status = 0 and authorised = 1 and type < 26 and transactioncode = " & mbranchcode & " " & _
                    " and crdr = 3 and vouchertakenfrom not in (81, 13) and cashieroption not in (5,8,12,13) and isnull(systemgenerated,0) = 0 " & _
                    " and (acno not in (select hoaccountnumber from branchhoaccounts)) and CurrencyAmount>0 " & _
                    " and TrnDate = '" & GetDateStringForSQL(CDate(dtSupdate), False) & "' " & CurrSql & " " & _
                    " group by currencycode, scrollid, operator, supervisor, entrynode " & _
                    " union all " & _
                    " select scrollid, currencycode, operator, supervisor, entrynode,  cast(0 as money) as credits, sum(amount) as debits " & _
                    " from " & IIf(blnTranTable, TmpTrnTable, mTmptable) & _
                    " where status = 0 and authorised = 1 and type < 26 and transactioncode = " & mbranchcode & " " & _
                    " and crdr = 6 and vouchertakenfrom not in (81, 13) and cashieroption not in (5,8,12,13)  " & _
                    " and isnull(systemgenerated,0) = 0 " & _
                    " and (acno not in (select hoaccountnumber from branchhoaccounts)) and CurrencyAmount>0 " & _
                    " and TrnDate = '" & GetDateStringForSQL(CDate(dtSupdate), False) & "' " & CurrSql & " " & _
                    " group by currencycode, scrollid, operator, supervisor, entrynode " & _
                    " ) a group by currencycode, scrollid, operator, supervisor, entrynode) t " & _
                    " inner join users u on t.operator = u.code inner join users u1 on t.supervisor = u1.code " & _
                    " " & mCurrSql1 & " " & _
                    " group by t.CurrencyCode,scrollid,u.alphacode , u1.alphacode ,t.entryNode Order by t.scrollid "
                End If

                AddToLog("GetTransferBatches", mySql)
                ' Scrolls whose operator or supervisor code has no users row are dropped by the
                ' inner joins, so they never count toward the row check below.
                tbl = OpenDataTable(mySql, "", True)
                If tbl.Rows.Count = 0 Then
                    blnData = False
                    Return Nothing
                End If
                ' The same table feeds the main report and the TransferBatchesSumm subreport.
                rep.m_Report.Database.Tables(0).SetDataSource(tbl)
                ' A missing subreport or header text object is ignored here, so the report is
                ' still returned with its data.
                Try
                    rep.m_Report.Subreports.Item("TransferBatchesSumm").Database.Tables(0).SetDataSource(tbl)
                    ' dtSupdate is concatenated as passed, so the title shows its own string form
                    ' rather than a fixed date format.
                    DirectCast(rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Transfer Batch Marking as on date " & dtSupdate
                    DirectCast(rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    DirectCast(rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                Catch ex1 As Exception
                End Try
            End If
            blnData = True
            Return rep.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTransferBatches", g_modName, True)
        Finally
            ' TmpTrnTable stays Nothing unless an earlier date was reported, and VB treats Nothing
            ' as equal to "", so the drop runs only when a temporary table name was built.
            If Not TmpTrnTable = "" Then DropTableExist(TmpTrnTable, True)
            rep = Nothing
        End Try
    End Function
#End Region

#End Region

#Region "Reports-Auction"
    ''' <summary>
    ''' Lists the Auto numbers of capital note issues with IsExpired 1 and Status 2, ascending,
    ''' under the column name code.
    ''' </summary>
    Public Function GetCapitalAuto() As DataTable
        Dim mySql As String

        Try
            mySql = "select Auto as code from CapitalNoteIssue where IsExpired=1 and Status=2 order by Auto"
            GetCapitalAuto = OpenDataTable(mySql, "CapitalNoteIssue", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCapitalAuto", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Gives the account type code and its alphacode for one capital note issue; the left outer
    ''' join keeps the issue with a null alphacode when no accounttype matches, and an unknown
    ''' CapAuto yields an empty table.
    ''' </summary>
    Public Function GetCapitalAutoACType(CapAuto As Integer) As DataTable
        Dim mySql As String

        Try
            mySql = "select c.actype,at.alphacode from CapitalNoteIssue c left outer join accounttype at on  at.code=c.actype where c.auto= " & CapAuto & ""
            GetCapitalAutoACType = OpenDataTable(mySql, "OrganizationMaster", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCapitalAuto", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds the auction result for capital note issue code, with Name as the heading.
    ''' </summary>
    Public Function GetAuctionResult(ByRef blnData As Boolean, ByVal code As Integer, ByVal Name As String, _
    ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mySql, myBidSql As String
        Dim mybidRates As String
        Dim tbl As New DataTable
        Dim tbl1 As New DataTable
        Dim eachBidRate As Array
        Dim rep As New clsCallReport
        Dim i As Integer
        Try
            If rep.GetReport(9147, RptFileTypeEnum.Crystal, True) Then
                ' Six single-row subqueries are cross joined into one row: total of amount1 and
                ' amount2 over all bids with nulls as 0, number of bid rows, number with a RecDate
                ' (counted as winners), highest final rates, highest bid rates and the issue's
                ' IssueAmount. If CapitalNoteIssue has no row for code, subquery f is empty and
                ' the cross join returns nothing. BidRates starts as a blank placeholder filled in
                ' below.
                mySql = " select " & code & " as AuctionNo,'" & Replace(Name, "'", "''") & "' as AucHead,' ' as BidRates,a.* ,b.*,c.* ,d.*,e.*,f.* from " & _
                        " (select sum(" & GetIsNullForSQL() & "(amount1,0)) + sum(" & GetIsNullForSQL() & "(amount2,0)) as AmtAuctioned from CapitalNoteBidRec  where capnoteauto=" & code & " )a," & _
                        " (select count(capnoteauto) as NoOFBidders from CapitalNoteBidRec where capnoteauto=" & code & " )b," & _
                        " (select count(recdate) as NoOFWinningBidders from CapitalNoteBidRec where capnoteauto=" & code & " and RecDate is not null )c, " & _
                        " (select max(" & GetIsNullForSQL() & "(finalrate1,0)) as Finalrate1,max(" & GetIsNullForSQL() & "(finalrate2,0)) as FinalRate2 from CapitalNoteBidRec where capnoteauto=" & code & " )d," & _
                        " (select max(" & GetIsNullForSQL() & "(rate1,0)) as Rate1,max(" & GetIsNullForSQL() & "(rate2,0)) as Rate2 from CapitalNoteBidRec where capnoteauto=" & code & " ) e, " & _
                        " (select IssueAmount as AmountAuctioned from CapitalNoteIssue where Auto=" & code & ")f "

                ' Only the title depends on the report having loaded here; the other header fields
                ' are set after the data is bound.
                DirectCast(rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Result Of Capital Notes Auction  As on " & mworkingdate

            End If
            AddToLog("GetAuctionResult", mySql)
            tbl = OpenDataTable(mySql, "", True)

            ' The rate text comes from a cross join of winning finalrate1 labels with winning
            ' finalrate2 labels not already among the finalrate1 values, each label ending in "%
            ' -- "; only the first row returned is used below.
            If DBType = DataBaseTypeEnum.Oracle Then
                myBidSql = "SELECT Substr(c.Name1 || c.name2,1,Length(c.name1 || c.name2)-1) as BidRate  from (select nvl(a.name1,'') name1,nvl(b.name2,'') name2 from (SELECT  to_char(nvl(Finalrate1,0)) || '% -- '  Name1  FROM CapitalNoteBidRec C   WHERE capnoteauto=" & code & " and recdate is not null ) a, (SELECT  to_char(nvl(finalrate2,0)) || '% -- ' Name2 FROM CapitalNoteBidRec C     WHERE capnoteauto = " & code & " And recdate Is Not null And finalrate2  not in (select Finalrate1 from CapitalNoteBidRec C where capnoteauto=" & code & " and recdate is not null)) b) c"

            Else
                ' One variable collects every winning finalrate1 label in rate order, then every
                ' winning finalrate2 not already among the finalrate1 values, each followed by "%
                ' -- "; the batch returns the text minus its last character, or '' when there is
                ' no winner.
                myBidSql = " Declare @Name as Varchar(5000)  Set @Name = ''  SELECT @Name = @Name + convert(nvarchar,isnull(Finalrate1,0)) + '% -- ' FROM CapitalNoteBidRec C  " & _
                            "WHERE capnoteauto=" & code & " and recdate is not null order by Finalrate1  SELECT @Name = @Name + convert(nvarchar,isnull(finalrate2,0)) + '% -- ' FROM CapitalNoteBidRec C   " & _
                            "WHERE capnoteauto=" & code & " and recdate is not null and finalrate2 not in (select Finalrate1 from CapitalNoteBidRec C where capnoteauto=" & code & " and recdate is not null)order by finalrate2 if (@Name <> '' )  SELECT Substring(@Name,1,Len(@Name)-1) as BidRate  else   SELECT '' as BidRate"
            End If
            tbl1 = OpenDataTable(myBidSql, "", True)
            If tbl1.Rows.Count > 0 Then
                ' Splitting on the separator turns the text back into rate pieces. Array.Sort
                ' orders them as strings, so "10" comes before "9", and the loop appends "% -- "
                ' to every piece, the last included.
                eachBidRate = Split(tbl1.Rows(0)(0), "% -- ")
                Array.Sort(eachBidRate)
                mybidRates = ""
                For i = 0 To eachBidRate.Length - 1
                    mybidRates = mybidRates & eachBidRate(i) & "% -- "
                Next

                ' The rates are stored only in the first statistics row; if that query gave no row
                ' they are discarded and the empty check below ends the method.
                If tbl.Rows.Count > 0 Then
                    tbl.Rows(0).Item("BidRates") = mybidRates
                End If
            End If

            If tbl.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            rep.m_Report.Database.Tables(0).SetDataSource(tbl)

            ' These text objects are set outside any inner Try, so a layout without them fails the
            ' whole report through the outer Catch.
            DirectCast(rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            DirectCast(rep.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            blnData = True
            Return rep.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuctionResult", g_modName, True)
        End Try
    End Function

#End Region

#Region "Reports-Capital-Debt-Manage"
    
#End Region

End Class
