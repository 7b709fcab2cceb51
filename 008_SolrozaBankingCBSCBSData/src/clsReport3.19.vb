' Builds a seven-day liquidity report for one branch as a Crystal Reports document.
' GetLiquidityRep loads template 10191 and fills a work table with general-ledger closing balances
' per liquidity group for seven days. It then adds three ratio rows computed from those balances,
' reads the table back and binds it to the template with the header texts filled in. SQL Server
' and Oracle each get their own parallel SQL at every step, chosen by DBType, so a change to one
' must be made in the other too. The work table is created, filled, updated and read in that
' order, and the Finally block drops it.
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Transactions
Imports System.Data.SqlClient
Imports LanvovexCKBarcode128
Imports System.Drawing.Printing
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport3
    Inherits clsCommon

    ''' <summary>
    ''' Returns the loaded report with its data source set, or Nothing with blnData False when the
    ''' work table reads back empty. mOpeningdate is the last of the seven reported days.
    ''' mbranchcode limits every balance lookup. mRepType 1 labels the ratio rows with fixed text in
    ''' LiqDescr; any other value takes three labels from mDescr, split on "|", into regdescr. Every
    ''' exception, including a template that fails to load, leaves through the outer Catch.
    ''' </summary>
    Public Function GetLiquidityRep(ByRef blnData As Boolean, ByVal mOpeningdate As Date, ByVal RepTitle As String, ByVal mworkingdate As Date, _
                                  ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Int32, _
                                  ByVal mRepType As Int16, ByVal mDescr As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Holds the final read of the work table, which becomes the report's data source.
        Dim dtReturned As New DataTable
        ' Owns the report document; its m_Report is what the method returns.
        Dim objCallReport As New clsCallReport
        ' Receives the string array from Split, so its indexing is late-bound.
        Dim strBranchCode As Object
        Dim strAcCondtn As String = String.Empty
        Dim strCondtn As String
        Dim strSqlString As String = ""
        Dim sRep As String
        ' Starts as "" so the Finally block can tell whether a work-table name was ever built and
        ' skip the drop if not.
        Dim strTmpCompBal As String = ""
        Dim intInnerCntr As Int16
        Dim strGrpDescr As String
        Dim strReptypCondtn As String
        Dim strGrpColTyp As String
        Dim strToDate As String
        Dim strFromDate As String
        Dim sSql As String

        Try

            ' Only when GetReport returns True is m_Report filled in and used below; otherwise the
            ' method throws.
            If objCallReport.GetReport((10191), RptFileTypeEnum.pdf, True) Then

                Try
                    ' Both header dates go through GetRegionDateString. The From date is six days
                    ' before the opening date, so the span covers seven days. A failure here is
                    ' swallowed and leaves the string Nothing, which VB's & operator prints as
                    ' empty text in the subtitle.
                    strToDate = GetRegionDateString(mOpeningdate, True, 1, "", True)
                    strFromDate = GetRegionDateString(DateAdd(DateInterval.Day, -6, mOpeningdate), True, 1, "", True)
                Catch ex As Exception
                End Try

                ' Appended inside every balance subquery so each lookup reads only this branch.
                ' mbranchcode is an Int16, so it is concatenated as a bare number.
                strAcCondtn = " and BranchCode = " & mbranchcode & "  "
                ' Oracle gets a real table, created by CREATE TABLE AS and removed later by
                ' DropTableExist; SQL Server gets a # local temporary table.
                If DBType = DataBaseTypeEnum.ORACLE Then


                    ' The name joins time, a random number and the terminal to keep concurrent
                    ' runs apart. For example, 02:15:30 with Rnd giving 0.4567 and terminal 12
                    ' yields TmpCompBal02153045612.
                    strTmpCompBal = "TmpCompBal" & Now.ToString("hhmmss") & Int((Rnd() * 1000)) & terminalid
                    ' Clears any leftover table of the same name, because CREATE TABLE AS fails if
                    ' the name already exists.
                    DropTableExist(strTmpCompBal, True)

                Else
                    ' The # prefix makes a session-local temporary table, so the later insert,
                    ' update and read only see it when they run in the same database session.
                    strTmpCompBal = "#TmpCompBal" & Now.ToString("hhmmss") & Int((Rnd() * 1000)) & terminalid
                End If
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' The first half of the union gives one row per mapped GL account for every
                    ' LiqCode except 1. Each day column is that account's closing balance on its
                    ' latest transaction date on or before the day, or 0 if it has none.
                    ' Saturdaybal uses the opening date D, Fridaydaybal D-1, and so on down to
                    ' Sundaybal at D-6. The second half builds the LiqCode 1 rows from D-14 to
                    ' D-20, not D to D-6. It sums balances per final group and takes the absolute
                    ' value of each group total, since both branches of the group 51 case give
                    ' abs. It then sums those totals per LiqCode and description.
                    sSql = " Create Table " & strTmpCompBal & " As select BFG.LiqCode,BFG.LiqDescr,bfg.regdescr, " & GetIsNullForSQL() & _
"((select closingbalance  from Balances a1 where Acno = gm.GLAcNo and trndate = (Select Max(TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchCode = a1.BranchCode " & _
"and trndate <= '" & GetDateStringForSQL(mOpeningdate, False) & "')  " & strAcCondtn & " )," & "0) as Saturdaybal,  " & _
GetIsNullForSQL() & "((select closingbalance  from Balances a1 where Acno = gm.GLAcNo and trndate = (Select Max(TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchCode = a1.BranchCode " & _
"and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -1, mOpeningdate), False) & "')  " & strAcCondtn & " )," & "0) as Fridaydaybal, " & _
GetIsNullForSQL() & "((select closingbalance  from Balances a1 where Acno = gm.GLAcNo and trndate = (Select Max(TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchCode = a1.BranchCode " & _
"and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -2, mOpeningdate), False) & "')  " & strAcCondtn & " )," & "0) as Thursdaybal, " & _
GetIsNullForSQL() & "((select closingbalance  from Balances a1 where Acno = gm.GLAcNo and trndate = (Select Max(TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchCode = a1.BranchCode " & _
"and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -3, mOpeningdate), False) & "')  " & strAcCondtn & " )," & "0) as Wednesdaybal, " & _
GetIsNullForSQL() & "((select closingbalance  from Balances a1 where Acno = gm.GLAcNo and trndate = (Select Max(TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchCode = a1.BranchCode " & _
"and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -4, mOpeningdate), False) & "')  " & strAcCondtn & " )," & "0) as Tuesdaybal, " & _
GetIsNullForSQL() & "((select closingbalance  from Balances a1 where Acno = gm.GLAcNo and trndate = (Select Max(TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchCode = a1.BranchCode " & _
"and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -5, mOpeningdate), False) & "') " & strAcCondtn & " )," & "0) as Mondaybal, " & _
GetIsNullForSQL() & "((select closingbalance  from Balances a1 where Acno = gm.GLAcNo and trndate = (Select Max(TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchCode = a1.BranchCode " & _
"and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -6, mOpeningdate), False) & "') " & strAcCondtn & " )," & "0) as Sundaybal " & _
" from  BalanceSheetFinalGroup BFG,GLHeadFinalMapping GM " & _
" where BFG.FinalGroupCode = GM.FinalGroupCode And BFG.LiqCode Is Not null And bfg.LiqCode <> 1 " & _
 " union " & _
" select t.LiqCode,t.LiqDescr,t.regdescr,sum(t.Saturdaybal) as Saturdaybal,sum(t.Fridaydaybal) as Fridaydaybal,sum(t.Thursdaybal) as Thursdaybal ," & _
"sum(t.Wednesdaybal) as Wednesdaybal,sum(t.Tuesdaybal) as Tuesdaybal,sum(t.mONDAYBAL) as mONDAYBAL,sum(t.Sundaybal) as Sundaybal " & _
" from (select g.FinalGroupCode,g.LiqCode,g.LiqDescr,g.regdescr, " & _
"	sum(case when g.FinalGroupCode = 51 then abs(g.Saturdaybal) else abs(g.saturdaybal)end) as saturdaybal, " & _
"	sum(case when g.FinalGroupCode = 51 then abs(g.Fridaydaybal) else abs(g.Fridaydaybal) end) as Fridaydaybal, " & _
"	sum(case when g.FinalGroupCode = 51 then abs(g.Thursdaybal) else abs(g.Thursdaybal) end) as Thursdaybal, " & _
"	sum(case when g.FinalGroupCode = 51 then abs(g.Wednesdaybal) else abs(g.Wednesdaybal) end) as Wednesdaybal, " & _
"	sum(case when g.FinalGroupCode = 51 then abs(g.Tuesdaybal) else abs(g.Tuesdaybal) end) as Tuesdaybal, " & _
"	sum(case when g.FinalGroupCode = 51 then abs(g.mONDAYBAL) else abs(g.mONDAYBAL) end) as MONDAYBAL, " & _
"	sum(case when g.FinalGroupCode = 51 then abs(g.sundaybal) else abs(g.sundaybal) end) as sundaybal " & _
" from " & _
" (select p.FinalGroupCode,p.LiqCode,p.LiqDescr,p.regdescr,sum(p.Saturdaybal) as Saturdaybal,sum(p.Fridaydaybal) as Fridaydaybal,sum(p.Thursdaybal) as Thursdaybal " & _
" ,sum(p.Wednesdaybal) as Wednesdaybal,sum(p.Tuesdaybal) as Tuesdaybal,sum(p.mONDAYBAL) as mONDAYBAL,sum(p.Sundaybal) as Sundaybal  " & _
" from " & _
" (select bfg.FinalGroupCode, BFG.LiqCode,BFG.LiqDescr,bfg.regdescr,gm.GLAcNo,   " & _
GetIsNullForSQL() & "((select closingbalance  from Balances a1 where Acno = gm.GLAcNo and trndate = (Select Max(TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchCode = a1.BranchCode " & _
"and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -14, mOpeningdate), False) & "') " & strAcCondtn & " )," & "0) as Saturdaybal,   " & _
GetIsNullForSQL() & "((select closingbalance  from Balances a1 where Acno = gm.GLAcNo and trndate = (Select Max(TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchCode = a1.BranchCode " & _
"and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -15, mOpeningdate), False) & "') " & strAcCondtn & " )," & "0) as Fridaydaybal,  " & _
GetIsNullForSQL() & "((select closingbalance  from Balances a1 where Acno = gm.GLAcNo and trndate = (Select Max(TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchCode = a1.BranchCode " & _
"and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -16, mOpeningdate), False) & "') " & strAcCondtn & " )," & "0) as Thursdaybal,  " & _
GetIsNullForSQL() & "((select closingbalance  from Balances a1 where Acno = gm.GLAcNo and trndate = (Select Max(TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchCode = a1.BranchCode " & _
"and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -17, mOpeningdate), False) & "') " & strAcCondtn & " )," & "0) as Wednesdaybal,  " & _
GetIsNullForSQL() & "((select closingbalance  from Balances a1 where Acno = gm.GLAcNo and trndate = (Select Max(TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchCode = a1.BranchCode " & _
"and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -18, mOpeningdate), False) & "') " & strAcCondtn & " )," & "0) as Tuesdaybal,   " & _
GetIsNullForSQL() & "((select closingbalance  from Balances a1 where Acno = gm.GLAcNo and trndate = (Select Max(TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchCode = a1.BranchCode " & _
"and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -19, mOpeningdate), False) & "') " & strAcCondtn & " )," & "0) as Mondaybal,   " & _
GetIsNullForSQL() & "((select closingbalance  from Balances a1 where Acno = gm.GLAcNo and trndate = (Select Max(TrnDate) From Balances a2 where a2.acno = a1.acno and a2.branchCode = a1.BranchCode " & _
"and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -20, mOpeningdate), False) & "') " & strAcCondtn & " )," & "0) as Sundaybal " & _
" from  BalanceSheetFinalGroup BFG,GLHeadFinalMapping GM" & _
" where BFG.FinalGroupCode = GM.FinalGroupCode and BFG.LiqCode is not null and bfg.LiqCode  =  1 ) p group by p.FinalGroupCode,p.LiqCode,p.LiqDescr,p.regdescr )g" & _
" group by g.FinalGroupCode,g.LiqCode,g.LiqDescr,g.regdescr  )t" & _
" group by t.LiqCode,t.LiqDescr,t.regdescr  order by LiqCode "

                Else
                    ' Same result as the Oracle statement, but the latest balance comes from TOP 1
                    ' ordered by trndate descending rather than a MAX(TrnDate) subquery. SELECT
                    ' INTO on the first branch of the union creates the temporary table from the
                    ' union's result columns.
                    sSql = "select BFG.LiqCode,BFG.LiqDescr,bfg.regdescr, " & GetIsNullForSQL() & _
"((select top 1 closingbalance  from Balances where Acno = gm.GLAcNo and trndate <= '" & GetDateStringForSQL(mOpeningdate, False) & "'  " & strAcCondtn & " order by trndate desc),0) as Saturdaybal,  " & _
GetIsNullForSQL() & "((select top 1 closingbalance  from Balances where Acno = gm.GLAcNo and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -1, mOpeningdate), False) & "'  " & strAcCondtn & " order by trndate desc),0) as Fridaydaybal, " & _
GetIsNullForSQL() & "((select top 1 closingbalance  from Balances where Acno = gm.GLAcNo and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -2, mOpeningdate), False) & "'  " & strAcCondtn & " order by trndate desc),0) as Thursdaybal, " & _
GetIsNullForSQL() & "((select top 1 closingbalance  from Balances where Acno = gm.GLAcNo and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -3, mOpeningdate), False) & "'  " & strAcCondtn & " order by trndate desc),0) as Wednesdaybal, " & _
GetIsNullForSQL() & "((select top 1 closingbalance  from Balances where Acno = gm.GLAcNo and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -4, mOpeningdate), False) & "'  " & strAcCondtn & " order by trndate desc),0) as Tuesdaybal, " & _
GetIsNullForSQL() & "((select top 1 closingbalance  from Balances where Acno = gm.GLAcNo and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -5, mOpeningdate), False) & "' " & strAcCondtn & " order by trndate desc),0) as Mondaybal, " & _
GetIsNullForSQL() & "((select top 1 closingbalance  from Balances where Acno = gm.GLAcNo and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -6, mOpeningdate), False) & "' " & strAcCondtn & " order by trndate desc),0) as Sundaybal into " & strTmpCompBal & " " & _
" from  BalanceSheetFinalGroup BFG,GLHeadFinalMapping GM " & _
" where BFG.FinalGroupCode = GM.FinalGroupCode And BFG.LiqCode Is Not null And bfg.LiqCode <> 1 " & _
 " union   " & _
" select t.LiqCode,t.LiqDescr,t.regdescr,sum(t.Saturdaybal) as Saturdaybal,sum(t.Fridaydaybal) as Fridaydaybal,sum(t.Thursdaybal) as Thursdaybal ," & _
"sum(t.Wednesdaybal) as Wednesdaybal,sum(t.Tuesdaybal) as Tuesdaybal,sum(t.mONDAYBAL) as mONDAYBAL,sum(t.Sundaybal) as Sundaybal " & _
" from (select g.FinalGroupCode,g.LiqCode,g.LiqDescr,g.regdescr, " & _
"	sum(case when g.FinalGroupCode = 51 then abs(g.Saturdaybal) else abs(g.saturdaybal)end) as saturdaybal, " & _
"	sum(case when g.FinalGroupCode = 51 then abs(g.Fridaydaybal) else abs(g.Fridaydaybal) end) as Fridaydaybal, " & _
"	sum(case when g.FinalGroupCode = 51 then abs(g.Thursdaybal) else abs(g.Thursdaybal) end) as Thursdaybal, " & _
"	sum(case when g.FinalGroupCode = 51 then abs(g.Wednesdaybal) else abs(g.Wednesdaybal) end) as Wednesdaybal, " & _
"	sum(case when g.FinalGroupCode = 51 then abs(g.Tuesdaybal) else abs(g.Tuesdaybal) end) as Tuesdaybal, " & _
"	sum(case when g.FinalGroupCode = 51 then abs(g.mONDAYBAL) else abs(g.mONDAYBAL) end) as MONDAYBAL, " & _
"	sum(case when g.FinalGroupCode = 51 then abs(g.sundaybal) else abs(g.sundaybal) end) as sundaybal " & _
" from " & _
" (select p.FinalGroupCode,p.LiqCode,p.LiqDescr,p.regdescr,sum(p.Saturdaybal) as Saturdaybal,sum(p.Fridaydaybal) as Fridaydaybal,sum(p.Thursdaybal) as Thursdaybal " & _
" ,sum(p.Wednesdaybal) as Wednesdaybal,sum(p.Tuesdaybal) as Tuesdaybal,sum(p.mONDAYBAL) as mONDAYBAL,sum(p.Sundaybal) as Sundaybal  " & _
" from " & _
" (select bfg.FinalGroupCode, BFG.LiqCode,BFG.LiqDescr,bfg.regdescr,gm.GLAcNo,   " & _
GetIsNullForSQL() & "((select top 1 closingbalance  from Balances where Acno = gm.GLAcNo and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -14, mOpeningdate), False) & "' " & strAcCondtn & "   order by trndate desc),0) as Saturdaybal,   " & _
GetIsNullForSQL() & "((select top 1 closingbalance  from Balances where Acno = gm.GLAcNo and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -15, mOpeningdate), False) & "' " & strAcCondtn & "   order by trndate desc),0) as Fridaydaybal,  " & _
GetIsNullForSQL() & "((select top 1 closingbalance  from Balances where Acno = gm.GLAcNo and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -16, mOpeningdate), False) & "' " & strAcCondtn & "   order by trndate desc),0) as Thursdaybal,  " & _
GetIsNullForSQL() & "((select top 1 closingbalance  from Balances where Acno = gm.GLAcNo and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -17, mOpeningdate), False) & "' " & strAcCondtn & "   order by trndate desc),0) as Wednesdaybal,  " & _
GetIsNullForSQL() & "((select top 1 closingbalance  from Balances where Acno = gm.GLAcNo and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -18, mOpeningdate), False) & "' " & strAcCondtn & "   order by trndate desc),0) as Tuesdaybal,   " & _
GetIsNullForSQL() & "((select top 1 closingbalance  from Balances where Acno = gm.GLAcNo and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -19, mOpeningdate), False) & "' " & strAcCondtn & "   order by trndate desc),0) as Mondaybal,   " & _
GetIsNullForSQL() & "((select top 1 closingbalance  from Balances where Acno = gm.GLAcNo and trndate <= '" & GetDateStringForSQL(DateAdd(DateInterval.Day, -20, mOpeningdate), False) & "' " & strAcCondtn & "   order by trndate desc),0) as Sundaybal " & _
" from  BalanceSheetFinalGroup BFG,GLHeadFinalMapping GM    " & _
" where BFG.FinalGroupCode = GM.FinalGroupCode and BFG.LiqCode is not null and bfg.LiqCode  =  1 ) p group by p.FinalGroupCode,p.LiqCode,p.LiqDescr,p.regdescr )g" & _
" group by g.FinalGroupCode,g.LiqCode,g.LiqDescr,g.regdescr  )t" & _
" group by t.LiqCode,t.LiqDescr,t.regdescr  order by BFG.LiqCode "

                End If
            Else
                ' Thrown inside the outer Try, so the caller receives it as wrapped by
                ' LANVOVEXError.
                Throw New Exception("Report template 10191 could not be loaded.")
            End If

            ' Records the full creation statement before it runs.
            AddToLog("GetLiquidityRep", sSql)

            ' Must run before the loop, because the inserts and updates below target the table
            ' this statement creates. Only the second argument differs between the two database
            ' types.
            If DBType = DataBaseTypeEnum.ORACLE Then
                ExecuteQuery(sSql, True, 180)
            Else
                ExecuteQuery(sSql, False, 180)

            End If

            sSql = String.Empty
            sSql = String.Empty
            ' When mRepType is not 1, mDescr needs at least three "|"-separated parts. Fewer makes
            ' the index below fail, and the error reaches the outer Catch.
            strBranchCode = Split(mDescr, "|")

            ' Adds ratio rows with liqcode 6, 7 and 8, one per pass. Each pass inserts a zero row
            ' and then overwrites its seven day columns with a percentage of the liqcode 1 totals.
            For intInnerCntr = 6 To 8
                If mRepType = 1 Then
                    If intInnerCntr = 6 Then
                        strGrpDescr = "(E) Ratio of Balance in Nepal Rastra Bank"
                    ElseIf intInnerCntr = 7 Then
                        strGrpDescr = "(F) Ratio of Balance in other Banks and Fin.Institutions"
                    Else
                        strGrpDescr = "(G) Ratio of Cash in Vault"

                    End If
                    ' Picks the column that carries the label, matching the one the report reads
                    ' for the chosen report type.
                    strReptypCondtn = "liqdescr"
                    strGrpColTyp = ""
                Else
                    If intInnerCntr = 6 Then
                        strGrpDescr = strBranchCode(0)
                    ElseIf intInnerCntr = 7 Then
                        strGrpDescr = strBranchCode(1)
                    Else
                        strGrpDescr = strBranchCode(2)
                    End If
                    strReptypCondtn = "regdescr"
                    ' The N prefix turns the quoted label into a national (Unicode) string
                    ' literal, so labels taken from mDescr keep non-ASCII characters.
                    strGrpColTyp = "N"
                End If
                ' Replace doubles each apostrophe so a label stays one SQL literal; Bank's becomes
                ' 'Bank''s'. For mRepType 1 on the first pass, the values are 6, the (E) label and
                ' seven zeros. The column not named in the list stays null.
                sSql = " insert into " & strTmpCompBal & " (liqcode," & strReptypCondtn & ",saturdaybal,fridaydaybal,thursdaybal,wednesdaybal,tuesdaybal,mondaybal,sundaybal) values (" & intInnerCntr & "," & strGrpColTyp & "'" & Replace(strGrpDescr, "'", "''") & "',0,0,0,0,0,0,0) "

                ' The work table's column widths were taken from the source query. A
                ' description longer than LiqDescr or regdescr makes this insert fail. The
                ' error reaches the outer Catch, so the run fails instead of returning a
                ' report without this ratio row.
                ExecuteQuery(sSql, False, 180)
                ' Divides each day total of the numerator group b by the liqcode 1 total a, both
                ' as absolute values, times 100. The IIf picks liqcode 2 for row 6, 4 for row 7
                ' and 5 for row 8. For example, a Saturday total of 200000 for liqcode 1 and 15000
                ' for liqcode 2 gives 7.5 in row 6. A zero liqcode 1 total is replaced by 1 to
                ' avoid division by zero, so it yields b times 100. The join updates every row
                ' with the current liqcode; if either side has no rows, nothing is updated and the
                ' zeros stay.
                If DBType = DataBaseTypeEnum.SQLSERVER Then
                    sSql = " update " & strTmpCompBal & " set saturdaybal = abs(b.SatBal) * 100 / abs(a.satbal)," & _
" Fridaydaybal = abs(b.FriBal) * 100 / abs(a.fribal)," & _
" thursdaybal=abs(b.ThurBal) * 100 / abs(a.ThurBal)," & _
" wednesdaybal=abs(b.wedbal) * 100 / abs(a.wedbal)," & _
" Tuesdaybal=abs(b.tuesBal) * 100 / abs(a.tuesBal)," & _
" Mondaybal=abs(b.MonBal) * 100 / abs(a.Monbal)," & _
" Sundaybal = abs(b.SunBal) * 100 / abs(a.Sunbal) " & _
" from " & _
" (select LiqCode,LiqDescr,case  when sum(saturdaybal)  = 0 then 1 else sum(saturdaybal) end  as SatBal,case when sum(Fridaydaybal) = 0 then 1 else sum(Fridaydaybal)  end as FriBal," & _
" case  when  sum(Thursdaybal) = 0 then 1 else sum(Thursdaybal) end  as ThurBal,case  when  sum(Wednesdaybal) = 0 then 1 else sum(Wednesdaybal)end as WedBal, " & _
" case  when  sum(Tuesdaybal) = 0 then 1 else sum(Tuesdaybal) end  as TuesBal," & _
" case when sum(MondayBal) = 0 then  1 else sum(MondayBal) end as MonBal,case when sum(SundayBal) = 0 then 1 else sum(SundayBal) end as SunBal from " & strTmpCompBal & " where liqcode = 1 group by LiqCode,LiqDescr ) a," & _
" (select LiqCode,LiqDescr,sum(saturdaybal) as SatBal,sum(Fridaydaybal)as FriBal,sum(Thursdaybal)as ThurBal,sum(Wednesdaybal)as WedBal,sum(Tuesdaybal)as TuesBal,sum(MondayBal)as MonBal,sum(SundayBal)as SunBal from " & strTmpCompBal & _
         " where liqcode = " & IIf(intInnerCntr = 6, intInnerCntr - 4, intInnerCntr - 3) & " group by LiqCode,LiqDescr ) b " & _
          " where " & strTmpCompBal & ".liqcode = " & intInnerCntr & "  "
                ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                    ' Oracle has no UPDATE ... FROM, so each of the seven columns gets its own
                    ' scalar subquery that repeats the a and b derived tables. An edit to the
                    ' ratio must be made in all seven of them and in the SQL Server statement. If
                    ' a or b returns no row, the subquery yields null and that column is set to
                    ' null instead of staying 0.
                    sSql = " update " & strTmpCompBal & " set saturdaybal =  (Select abs(b.SatBal) * 100 / abs(a.satbal)   from (select LiqCode,LiqDescr,case  when sum(saturdaybal)  = 0 then 1 else sum(saturdaybal) end  as SatBal,case when sum(Fridaydaybal) = 0 then 1 else sum(Fridaydaybal)  end as FriBal," & _
" case  when  sum(Thursdaybal) = 0 then 1 else sum(Thursdaybal) end  as ThurBal,case  when  sum(Wednesdaybal) = 0 then 1 else sum(Wednesdaybal)end as WedBal, " & _
" case  when  sum(Tuesdaybal) = 0 then 1 else sum(Tuesdaybal) end  as TuesBal," & _
" case when sum(MondayBal) = 0 then  1 else sum(MondayBal) end as MonBal,case when sum(SundayBal) = 0 then 1 else sum(SundayBal) end as SunBal from " & strTmpCompBal & " where liqcode = 1 group by LiqCode,LiqDescr ) a," & _
" (select LiqCode,LiqDescr,sum(saturdaybal) as SatBal,sum(Fridaydaybal)as FriBal,sum(Thursdaybal)as ThurBal,sum(Wednesdaybal)as WedBal,sum(Tuesdaybal)as TuesBal,sum(MondayBal)as MonBal,sum(SundayBal)as SunBal from " & strTmpCompBal & _
        " where liqcode = " & IIf(intInnerCntr = 6, intInnerCntr - 4, intInnerCntr - 3) & " group by LiqCode,LiqDescr ) b) " & _
       " , Fridaydaybal = (Select abs(b.FriBal) * 100 / abs(a.fribal)  from (select LiqCode,LiqDescr,case  when sum(saturdaybal)  = 0 then 1 else sum(saturdaybal) end  as SatBal,case when sum(Fridaydaybal) = 0 then 1 else sum(Fridaydaybal)  end as FriBal," & _
" case  when  sum(Thursdaybal) = 0 then 1 else sum(Thursdaybal) end  as ThurBal,case  when  sum(Wednesdaybal) = 0 then 1 else sum(Wednesdaybal)end as WedBal, " & _
" case  when  sum(Tuesdaybal) = 0 then 1 else sum(Tuesdaybal) end  as TuesBal," & _
" case when sum(MondayBal) = 0 then  1 else sum(MondayBal) end as MonBal,case when sum(SundayBal) = 0 then 1 else sum(SundayBal) end as SunBal from " & strTmpCompBal & " where liqcode = 1 group by LiqCode,LiqDescr ) a," & _
" (select LiqCode,LiqDescr,sum(saturdaybal) as SatBal,sum(Fridaydaybal)as FriBal,sum(Thursdaybal)as ThurBal,sum(Wednesdaybal)as WedBal,sum(Tuesdaybal)as TuesBal,sum(MondayBal)as MonBal,sum(SundayBal)as SunBal from " & strTmpCompBal & _
        " where liqcode = " & IIf(intInnerCntr = 6, intInnerCntr - 4, intInnerCntr - 3) & " group by LiqCode,LiqDescr ) b) " & _
       " , thursdaybal=  (Select abs(b.ThurBal) * 100 / abs(a.ThurBal) from (select LiqCode,LiqDescr,case  when sum(saturdaybal)  = 0 then 1 else sum(saturdaybal) end  as SatBal,case when sum(Fridaydaybal) = 0 then 1 else sum(Fridaydaybal)  end as FriBal," & _
" case  when  sum(Thursdaybal) = 0 then 1 else sum(Thursdaybal) end  as ThurBal,case  when  sum(Wednesdaybal) = 0 then 1 else sum(Wednesdaybal)end as WedBal, " & _
" case  when  sum(Tuesdaybal) = 0 then 1 else sum(Tuesdaybal) end  as TuesBal," & _
" case when sum(MondayBal) = 0 then  1 else sum(MondayBal) end as MonBal,case when sum(SundayBal) = 0 then 1 else sum(SundayBal) end as SunBal from " & strTmpCompBal & " where liqcode = 1 group by LiqCode,LiqDescr ) a," & _
" (select LiqCode,LiqDescr,sum(saturdaybal) as SatBal,sum(Fridaydaybal)as FriBal,sum(Thursdaybal)as ThurBal,sum(Wednesdaybal)as WedBal,sum(Tuesdaybal)as TuesBal,sum(MondayBal)as MonBal,sum(SundayBal)as SunBal from " & strTmpCompBal & _
        " where liqcode = " & IIf(intInnerCntr = 6, intInnerCntr - 4, intInnerCntr - 3) & " group by LiqCode,LiqDescr ) b )" & _
       " , wednesdaybal= (Select abs(b.wedbal) * 100 / abs(a.wedbal) from (select LiqCode,LiqDescr,case  when sum(saturdaybal)  = 0 then 1 else sum(saturdaybal) end  as SatBal,case when sum(Fridaydaybal) = 0 then 1 else sum(Fridaydaybal)  end as FriBal," & _
" case  when  sum(Thursdaybal) = 0 then 1 else sum(Thursdaybal) end  as ThurBal,case  when  sum(Wednesdaybal) = 0 then 1 else sum(Wednesdaybal)end as WedBal, " & _
" case  when  sum(Tuesdaybal) = 0 then 1 else sum(Tuesdaybal) end  as TuesBal," & _
" case when sum(MondayBal) = 0 then  1 else sum(MondayBal) end as MonBal,case when sum(SundayBal) = 0 then 1 else sum(SundayBal) end as SunBal from " & strTmpCompBal & " where liqcode = 1 group by LiqCode,LiqDescr ) a," & _
" (select LiqCode,LiqDescr,sum(saturdaybal) as SatBal,sum(Fridaydaybal)as FriBal,sum(Thursdaybal)as ThurBal,sum(Wednesdaybal)as WedBal,sum(Tuesdaybal)as TuesBal,sum(MondayBal)as MonBal,sum(SundayBal)as SunBal from " & strTmpCompBal & _
        " where liqcode = " & IIf(intInnerCntr = 6, intInnerCntr - 4, intInnerCntr - 3) & " group by LiqCode,LiqDescr ) b) " & _
       " , Tuesdaybal= (Select abs(b.tuesBal) * 100 / abs(a.tuesBal) from (select LiqCode,LiqDescr,case  when sum(saturdaybal)  = 0 then 1 else sum(saturdaybal) end  as SatBal,case when sum(Fridaydaybal) = 0 then 1 else sum(Fridaydaybal)  end as FriBal," & _
" case  when  sum(Thursdaybal) = 0 then 1 else sum(Thursdaybal) end  as ThurBal,case  when  sum(Wednesdaybal) = 0 then 1 else sum(Wednesdaybal)end as WedBal, " & _
" case  when  sum(Tuesdaybal) = 0 then 1 else sum(Tuesdaybal) end  as TuesBal," & _
" case when sum(MondayBal) = 0 then  1 else sum(MondayBal) end as MonBal,case when sum(SundayBal) = 0 then 1 else sum(SundayBal) end as SunBal from " & strTmpCompBal & " where liqcode = 1 group by LiqCode,LiqDescr ) a," & _
" (select LiqCode,LiqDescr,sum(saturdaybal) as SatBal,sum(Fridaydaybal)as FriBal,sum(Thursdaybal)as ThurBal,sum(Wednesdaybal)as WedBal,sum(Tuesdaybal)as TuesBal,sum(MondayBal)as MonBal,sum(SundayBal)as SunBal from " & strTmpCompBal & _
        " where liqcode = " & IIf(intInnerCntr = 6, intInnerCntr - 4, intInnerCntr - 3) & " group by LiqCode,LiqDescr ) b )" & _
       " , Mondaybal= (Select abs(b.MonBal) * 100 / abs(a.Monbal) from (select LiqCode,LiqDescr,case  when sum(saturdaybal)  = 0 then 1 else sum(saturdaybal) end  as SatBal,case when sum(Fridaydaybal) = 0 then 1 else sum(Fridaydaybal)  end as FriBal," & _
" case  when  sum(Thursdaybal) = 0 then 1 else sum(Thursdaybal) end  as ThurBal,case  when  sum(Wednesdaybal) = 0 then 1 else sum(Wednesdaybal)end as WedBal, " & _
" case  when  sum(Tuesdaybal) = 0 then 1 else sum(Tuesdaybal) end  as TuesBal," & _
" case when sum(MondayBal) = 0 then  1 else sum(MondayBal) end as MonBal,case when sum(SundayBal) = 0 then 1 else sum(SundayBal) end as SunBal from " & strTmpCompBal & " where liqcode = 1 group by LiqCode,LiqDescr ) a," & _
" (select LiqCode,LiqDescr,sum(saturdaybal) as SatBal,sum(Fridaydaybal)as FriBal,sum(Thursdaybal)as ThurBal,sum(Wednesdaybal)as WedBal,sum(Tuesdaybal)as TuesBal,sum(MondayBal)as MonBal,sum(SundayBal)as SunBal from " & strTmpCompBal & _
        " where liqcode = " & IIf(intInnerCntr = 6, intInnerCntr - 4, intInnerCntr - 3) & " group by LiqCode,LiqDescr ) b )" & _
       " , Sundaybal =  (Select abs(b.SunBal) * 100 / abs(a.Sunbal) from (select LiqCode,LiqDescr,case  when sum(saturdaybal)  = 0 then 1 else sum(saturdaybal) end  as SatBal,case when sum(Fridaydaybal) = 0 then 1 else sum(Fridaydaybal)  end as FriBal," & _
" case  when  sum(Thursdaybal) = 0 then 1 else sum(Thursdaybal) end  as ThurBal,case  when  sum(Wednesdaybal) = 0 then 1 else sum(Wednesdaybal)end as WedBal, " & _
" case  when  sum(Tuesdaybal) = 0 then 1 else sum(Tuesdaybal) end  as TuesBal," & _
" case when sum(MondayBal) = 0 then  1 else sum(MondayBal) end as MonBal,case when sum(SundayBal) = 0 then 1 else sum(SundayBal) end as SunBal from " & strTmpCompBal & " where liqcode = 1 group by LiqCode,LiqDescr ) a," & _
" (select LiqCode,LiqDescr,sum(saturdaybal) as SatBal,sum(Fridaydaybal)as FriBal,sum(Thursdaybal)as ThurBal,sum(Wednesdaybal)as WedBal,sum(Tuesdaybal)as TuesBal,sum(MondayBal)as MonBal,sum(SundayBal)as SunBal from " & strTmpCompBal & _
        " where liqcode = " & IIf(intInnerCntr = 6, intInnerCntr - 4, intInnerCntr - 3) & " group by LiqCode,LiqDescr ) b ) " & _
          " where " & strTmpCompBal & ".liqcode = " & intInnerCntr & "  "
                End If
                ' Runs the update built for this pass before the next pass inserts its own row.
                ' The ratio rows read only liqcodes 1, 2, 4 and 5, so the passes do not affect
                ' each other.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ExecuteQuery(sSql, True, 180)
                Else
                    ExecuteQuery(sSql, False, 180)
                End If

            Next
            sSql = String.Empty

            ' Puts mRepType in front of every row as RepType, so the template can tell which label
            ' column to show.
            sSql = "Select " & mRepType & " as RepType, a.* From " & strTmpCompBal & " a"
            dtReturned = OpenDataTable(sSql, "", True)
            ' Exiting here still runs the Finally block, so the work table is dropped, and the
            ' function returns Nothing.
            If dtReturned.Rows.Count = 0 Then
                blnData = False
                Exit Function
            End If
            ' The object names must match text objects in the first section of the template's
            ' PageHeaderArea1. The CType casts each object to TextObject so its Text can be set.
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RepTitle
            ' Shows each end of the seven-day span twice: once as the region string from above and
            ' once as the raw Date, which concatenation formats with the current culture. With
            ' opening date D, it reads From (D-6) To (D).
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtSubTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "From           " & strFromDate & "    ( " & DateAdd(DateInterval.Day, -6, mOpeningdate) & "  )        To      " & strToDate & " ( " & mOpeningdate & " )"
            CType(objCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections.Item(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            ' Binds the DataTable to the template's first table, so the template's fields must
            ' match the work table's column names, including RepType.
            objCallReport.m_Report.Database.Tables(0).SetDataSource(dtReturned)
            blnData = True

            ' The Finally block runs after this value is taken, so clearing objCallReport there
            ' does not affect the document handed back.
            Return objCallReport.m_Report

        Catch ex As Exception
            ' Every failure in the method, including the missing-template exception, is passed to
            ' LANVOVEXError, and the exception it returns is what the caller sees.
            Throw LANVOVEXError(ex, "GetCashFlowStatement", g_modName, True)
        Finally
            ' Runs on success, early exit and failure alike, so the Oracle table, which is a
            ' permanent table, does not outlive the call. The check skips the drop when the method
            ' failed before a name was assigned.
            If strTmpCompBal <> "" Then
                DropTableExist(strTmpCompBal, True)
            End If
            objCallReport = Nothing
        End Try
    End Function

End Class
