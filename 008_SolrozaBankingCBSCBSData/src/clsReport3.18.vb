' Builds a cash flow statement as a Crystal report for a date range and branch by summing credits
' and debits per balance sheet subgroup and binding the rows to the report file loaded for report
' number 10190. The source transaction table is picked from the date range and the working date.
' On SQL Server, CreateUnionForTrn first fills a temporary table for the range. Rows with crdr
' below 4 count as credits and rows with crdr above 3 as debits. A final union row adds an opening
' figure for cash flow 5, and the ByRef flag blnData tells the caller whether data was bound.
Imports System.Data.SqlClient
Imports System.Transactions
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport3
    Inherits clsCommon

#Region " REPORT10: Get Cash Flow Statement "
    Public Function GetCashFlowStatement(ByRef blnData As Boolean, ByVal mOpeningdate As Date, _
        ByVal mClosingDate As Date, ByVal RepTitle As String, ByVal mworkingdate As Date, _
        ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) _
        As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' The table starts empty, so when GetReport fails the row-count check below sees zero rows
        ' and the function returns Nothing with blnData False.
        Dim rsData As New DataTable
        Dim cReport As New clsCallReport
        Dim strSql, strDescr As String
        Dim sqlNull, strBr, mFrmDate As String, mToDate As String
        Dim isTmpTrn As Boolean
        Dim mTrnTable As String
        Dim trnTable As String = String.Empty
        strBr = String.Empty
        ' sqlNull is placed directly before each "(column,0)" pair in the SQL, so it acts as the
        ' null-to-zero function for the current database.
        sqlNull = GetIsNullForSQL()
        strDescr = ""

        Try
            If cReport.GetReport(10190, RptFileTypeEnum.Crystal, True) Then

                ' Example: opening and closing both equal the working date gives
                ' Dailytransactions; the 3rd to the 20th of one month gives that month's table; a
                ' range crossing months gives MonthlyTransactions.
                If mOpeningdate = mworkingdate And mClosingDate = mworkingdate Then
                    trnTable = "Dailytransactions"

                ElseIf (Month(mOpeningdate) = Month(mClosingDate)) And (Year(mOpeningdate) = Year(mClosingDate)) Then
                    trnTable = GetTrnMonthTableName(mOpeningdate, True)
                Else
                    trnTable = "MonthlyTransactions"
                End If

                Try
                    ' These region-formatted strings become literal FRegionDate and TRegionDate
                    ' columns on every period row.
                    mFrmDate = GetRegionDateString(mOpeningdate, True, 1, "", True)
                    mToDate = GetRegionDateString(mClosingDate, True, 1, "", True)

                Catch ex As Exception

                End Try

                If DBType = DataBaseTypeEnum.SqlServer Then
                    ' The temporary table name is suffixed with the current time. Only a
                    ' multi-month range switches trnTable to it, but the opening row below reads
                    ' it whenever it exists.
                    mTrnTable = "#tmpMonthTrn" & Now.ToString("DDMMyyyyhhmmss")
                    isTmpTrn = True
                    If Not CreateUnionForTrn(mOpeningdate, mClosingDate, mbranchcode, mTrnTable) Then
                        blnData = False

                        Return Nothing
                    End If
                    If trnTable = "MonthlyTransactions" Then
                        trnTable = mTrnTable
                    End If

                Else
                    isTmpTrn = False

                End If


                ' Head office gets a blank filter and so sums every branch. Any other branch gets
                ' an equality test on BranchCode appended after the date range.
                If mbranchcode = HOBRANCHCODE Then
                    strBr = " "
                Else
                    strBr = " and BranchCode = " & mbranchcode & "  "

                End If

                ' Descr is read through to_char on Oracle and read directly on SQL Server.
                Select Case DBType
                    Case DataBaseTypeEnum.Oracle
                        strDescr = " to_char(bsf.Descr) as Descr "
                    Case DataBaseTypeEnum.SqlServer
                        strDescr = " bsf.Descr "
                End Select

                ' When the range ends on the working date but starts earlier, rows for the same
                ' dates are also read from dailytransactions. The two per-account sums are
                ' unioned, regrouped by acno, and then joined to the GL mapping. Example: first of
                ' the month to today reads the month table plus the daily table.
                If mClosingDate = mworkingdate And mOpeningdate <> mworkingdate Then
                    strSql = "select sum(" & sqlNull & "(g.credit,0)) as credit ,sum(" & sqlNull & "(g.debit,0)) as debit , " _
                    & "bsf.SubGroupCode, Bsf.CashFlow, " _
                    & strDescr & ", bm.BalanceSheetType  " _
                    & ", '" & mFrmDate & "' as FRegionDate  " _
                    & ", '" & mToDate & "' as TRegionDate  " _
                    & "from  BalanceSheetSubGrpEntry  Bsf , BalanceSheetHeadEntry BM, " _
                    & "GLHeadFinalMapping GM,  " _
                    & "( " _
                    & vbTab & vbTab & "select p.acno, sum(" & sqlNull & "(p.credit1,0)) as credit ," _
                    & "sum(" & sqlNull & "(p.debit1,0)) as debit from " _
                    & vbTab & vbTab & " (select acno, sum(case when crdr < 4 then amount else 0 end) as credit1, " _
                    & vbTab & vbTab & vbTab & "sum(case when crdr> 3 then amount else 0 end) as debit1 " _
                    & "from " & trnTable & "  " _
                    & "where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) _
                    & "' and '" & GetDateStringForSQL(mClosingDate, False) & "'  " & strBr & " and  " _
                    & sqlNull & "(authorised,0) = 1 and " & sqlNull & "(status,0) = 0 and " _
                    & sqlNull & "(type,0) between 0 and 25 group by acno " _
                    & "    union all " _
                    & "      select acno, sum(case when crdr < 4 then amount else 0 end) as credit1, " _
                    & "           sum(case when crdr> 3 then amount else 0 end) as debit1 " _
                    & "from dailytransactions  " _
                    & "where TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) _
                    & "' and '" & GetDateStringForSQL(mClosingDate, False) & "'  " & strBr & " and  " _
                    & sqlNull & "(authorised,0) = 1 and " & sqlNull & "(status,0) = 0 and " _
                    & sqlNull & "(type,0) between 0 and 25 group by acno " _
                      & vbTab & ") p " _
                      & "group by p.acno  )g  " _
                    & "where  g.acno = gm.glacno " _
                    & "and bsf.SubGroupCode = gm.SubGroupCode " _
                    & "and bsf.CashFlow in (1,2,3,4,5) " _
                      & "and Bsf.GroupID = bm.code  " _
                    & "group by bsf.SubGroupCode,Bsf.CashFlow,bsf.Descr,bm.BalanceSheetType "
                Else
                    ' Otherwise one table covers the range, so transactions join the mapping
                    ' directly and are summed per subgroup, cash flow, description and sheet type
                    ' for cash flows 1 to 5.
                    strSql = "select " & sqlNull & "(sum(case when m.crdr < 4  then m.amount else 0 end),0) as credit, " & sqlNull & "(sum(case when m.crdr > 3 then m.amount else 0 end),0) as debit, " _
                    & " bsf.SubGroupCode, Bsf.CashFlow, " _
                    & strDescr & ", bm.BalanceSheetType, " _
                    & " '" & mFrmDate & "' as FRegionDate  " _
                    & ", '" & mToDate & "' as TRegionDate  " _
                    & "from  BalanceSheetSubGrpEntry  Bsf ,GLHeadFinalMapping GM , BalanceSheetHeadEntry BM  , " _
                    & trnTable & " m " _
                    & " where bsf.SubGroupCode = gm.SubGroupCode " _
                      & "and m.Acno = gm.GLAcNo " _
                      & "and bsf.CashFlow in (1,2,3,4,5) " _
                      & "and Bsf.GroupID = bm.code  " _
                    & "and m.TrnDate between '" & GetDateStringForSQL(mOpeningdate, False) _
                    & "' and '" & GetDateStringForSQL(mClosingDate, False) & "'  " & strBr & " and  " _
                    & sqlNull & "(m.authorised,0) = 1 and " & sqlNull & "(m.status,0) = 0 and " _
                    & sqlNull & "(m.type,0) between 0 and 25  " _
                    & "group by bsf.SubGroupCode,Bsf.CashFlow,bsf.Descr,bm.BalanceSheetType "
                End If


                ' This appended row has no group by, so it always yields exactly one row with code
                ' 6 as SubGroupCode and CashFlow and fixed literal region date strings. The null
                ' wrapping turns empty sums into 0.
                strSql = strSql & " Union all Select " & sqlNull & "(sum(case when m.crdr < 4  then m.amount else 0 end),0) as credit,  " _
                            & sqlNull & "(sum(case when m.crdr > 3 then m.amount else 0 end),0) as debit  ,  6 as SubGroupCode,6 as CashFlow,'Begining' as Descr, 0 as BalanceSheetType,  ' 2066-03-25' as FRegionDate  , " _
                   & "' 2066-03-25' as TRegionDate   " _
                   & "from BalanceSheetSubGrpEntry  Bsf ,GLHeadFinalMapping GM , BalanceSheetHeadEntry BM ,"
                ' The opening row ignores trnTable and counts postings before the closing date.
                ' For example, closing on the 15th sums everything through the 14th, from the
                ' temporary table on SQL Server or from MonthlyTransactions otherwise.
                If isTmpTrn = True Then
                    strSql = strSql & " " & mTrnTable & " m "

                Else
                    strSql = strSql & " MonthlyTransactions m "

                End If
                ' Like the period rows, this row filters on the branch code except for head office,
                ' and accepts types 0 to 27.
                strSql = strSql & "  where bsf.SubGroupCode = gm.SubGroupCode " _
                      & "and m.Acno = gm.GLAcNo " _
                      & "and bsf.CashFlow in (5) " _
                      & "and Bsf.GroupID = bm.code  " _
                    & "and m.TrnDate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -1, mClosingDate), False) _
                    & "' " & strBr & " and  " _
                    & sqlNull & "(m.authorised,0) = 1 and " & sqlNull & "(m.status,0) = 0 and " _
                    & sqlNull & "(m.type,0) between 0 and 27  "

                ' The order by applies to the whole union. Oracle orders by the output aliases,
                ' while SQL Server uses the qualified columns of the first select.
                Select Case DBType
                    Case DataBaseTypeEnum.Oracle : strSql = strSql & " order by CashFlow ,BalanceSheetType "
                    Case DataBaseTypeEnum.SqlServer : strSql = strSql & " order by Bsf.CashFlow ,bm.BalanceSheetType "
                End Select
                AddToLog("GetTrialBalanceNepal", strSql)
                ' The complete statement is logged before it runs, which makes the exact SQL for a
                ' run available in the log.
                rsData = OpenDataTable(strSql, "", False)
            End If

            ' Because the opening row always returns, zero rows here in practice means the report
            ' was not loaded. Exit Function then returns Nothing.
            If rsData.Rows.Count = 0 Then
                blnData = False
                Exit Function
            End If

            ' Text objects are looked up by name in the first section of PageHeaderArea1. A
            ' missing name throws and reaches the catch below. The subtitle shows both dates in
            ' their default string form.
            CType(cReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RepTitle
            CType(cReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtSubTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " For the Period From                  " & mOpeningdate & "           To          " & mClosingDate
            CType(cReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader


            ' The data table is bound to the report's first table, so its column names must match
            ' the report's fields.
            cReport.m_Report.Database.Tables(0).SetDataSource(rsData)

            blnData = True

            Return cReport.m_Report

        Catch ex As Exception

            ' The exception is wrapped with the method and module name and rethrown. The Finally
            ' block still runs before it leaves.
            Throw LANVOVEXError(ex, "GetCashFlowStatement", g_modName, True)

        Finally
            ' The SQL Server connection is closed on every exit path, including the early Return
            ' Nothing and the rethrow.
            If DBType = DataBaseTypeEnum.SqlServer Then cnClose()

        End Try

    End Function
#End Region

End Class
