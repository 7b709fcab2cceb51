' Builds and saves CurrencyChestBalance data and produces a currency chest register report with
' Crystal Reports. GetRecord and InsertUpdateRecord read and save rows through OpenDataTable and
' UpdateDataTable. GetCurrencyChestRep creates a scratch table named after the terminal. It merges
' the day's rows from currencychestmast and currencychesttrans into a single row of that table,
' reads the row back, and runs a second aggregate query joined to CurrencyChestBalance for a
' subreport. Both tables are then bound to a loaded report, header texts are filled in, and the
' scratch table is dropped before the report is returned.
Option Explicit On

Imports System.Data
Imports Solroza.Banking.CBS.Enums
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine


''' <summary>
''' Declares no fields of its own beyond the two constants, so each method works only from its
''' arguments and the members it inherits or calls.
''' </summary>
Public Class dCurrencyChestBalance : Inherits DataCommon

    ''' <summary>
    ''' Passed to LANVOVEXError so wrapped errors name this class as their source.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCurrencychestBalance"
    ''' <summary>
    ''' Used as the table name in GetRecord's select. Also passed to OpenDataTable for the record
    ''' and transaction queries of GetCurrencyChestRep.
    ''' </summary>
    Private Const TableName As String = "CurrencyChestBalance"


    ''' <summary>
    ''' Returns the CurrencyChestBalance rows for one date, or the result of a caller-supplied query
    ''' when sQuery is given. Any exception is swallowed and Nothing is returned, including a
    ''' TrnDate that CDate cannot convert, so callers must test the result before use.
    ''' </summary>
    Public Function GetRecord(ByVal TrnDate As Object, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            ' sQuery takes priority. When it is set, TrnDate is ignored and the text runs as
            ' given. When it is Nothing, a TrnDate filter is appended to the select built by
            ' dbHelper.GetSelectQuery.
            If IsNothing(sQuery) = True Then
                sSQL = dbHelper.GetSelectQuery(TableName) & " where TrnDate = '" & GetDateStringForSQL(CDate(TrnDate), False) & "'"
            Else
                ' CStr must be able to turn sQuery into text; if it cannot, the exception ends in
                ' the Nothing return below.
                sSQL = CStr(sQuery)
            End If

            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Return Nothing

        End Try
    End Function
    ''' <summary>
    ''' Saves the added and changed rows of rs through UpdateDataTable. Errors are wrapped by
    ''' LANVOVEXError and rethrown, not swallowed.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Builds the currency chest register for pDate and returns it ready to show, or Nothing when
    ''' there is nothing to show or the report cannot be loaded; blndata tells the caller which case
    ''' happened. The steps run in this order: create a fresh scratch table, merge the day's
    ''' transactions into one row of it, read that row back, run the subreport query, then load the
    ''' report, bind both tables and drop the scratch table. Any exception is wrapped by
    ''' LANVOVEXError and rethrown.
    ''' </summary>
    Public Function GetCurrencyChestRep(ByRef blndata As Boolean, ByVal pDate As Date, ByVal pBranchCode As Integer, ByVal pUserID As Integer, ByVal pTerminalId As Integer, ByVal pWorkingDate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim rptCalled As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim m_rs, RepTable, Repoutput As New DataTable
        Dim m_rsrep As DataTable

        Dim Var As String = ""
        RepTable = New DataTable
        Dim sCreate As String
        Dim rpo As New clsCallReport
        Dim m_rsBalance As New DataTable
        Dim RowFetched, rowrepoutput As DataRow
        Dim sSQL As String
        Dim sSQLComplete As String
        Try
            ' The scratch table name is keyed by terminal, so runs from different terminals use
            ' different tables. Str puts a leading space before a non-negative number and Trim
            ' removes it. For example, pTerminalId 7 gives " 7" and then "TmpCurrencyChest7".
            Var = "TmpCurrencyChest" & Trim(Str(pTerminalId))
            ' Both branches create the same columns in the same order: six groups, each with a
            ' leading total, counts for 2, 5, 10, 20, 50, 100, 500 and 1000, a TotaPie column and
            ' a closing total. Only the column type differs, NUMBER(19,4) here and money
            ' otherwise. The loop below writes into the Rp, Dp, RSp and WSp groups and their
            ' leading totals.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sCreate = " CREATE TABLE [" & Var & "]  " & _
                            " (OpeningBalanceTot NUMBER(19,4) ,Op2 NUMBER(19,4),Op5 NUMBER(19,4),Op10 NUMBER(19,4),op20 NUMBER(19,4),  " & _
                            "p50 Number(19,4),p100 Number(19,4),p500 Number(19,4),p1000 Number(19,4),pTotaPie Number(19,4),pTotalValue Number(19,4),  " & _
                            "RemittanceReceiveTot Number(19,4),Rp2 Number(19,4),Rp5 Number(19,4),Rp10 Number(19,4),Rp20 Number(19,4),  " & _
                            "Rp50 Number(19,4),Rp100 Number(19,4),Rp500 Number(19,4),Rp1000 Number(19,4),RpTotaPie Number(19,4),RpTotalValue Number(19,4),  " & _
                            "Deposit Number(19,4),Dp2 Number(19,4),Dp5 Number(19,4),Dp10 Number(19,4),Dp20 Number(19,4),  " & _
                            "Dp50 Number(19,4),Dp100 Number(19,4),Dp500 Number(19,4),Dp1000 Number(19,4),DpTotaPie Number(19,4),DpTotalValue Number(19,4),  " & _
                            "RemittanceSentToa Number(19,4),RSp2 Number(19,4),RSp5 Number(19,4),RSp10 Number(19,4),RSp20 Number(19,4),  " & _
                            "RSp50 Number(19,4),RSp100 Number(19,4),RSp500 Number(19,4),RSp1000 Number(19,4),RSpTotaPie Number(19,4),RSpTotalValue Number(19,4),  " & _
                            "WithdrawalSentToa Number(19,4),WSp2 Number(19,4),WSp5 Number(19,4),WSp10 Number(19,4),WSp20 Number(19,4),  " & _
                            "WSp50 Number(19,4),WSp100 Number(19,4),WSp500 Number(19,4),WSp1000 Number(19,4),WSpTotaPie Number(19,4),WSpTotalValue Number(19,4),  " & _
                            "CloTot Number(19,4),Clop2 Number(19,4),Clop5 Number(19,4),Clop10 Number(19,4),Clop20 Number(19,4),  " & _
                            "Clop50 Number(19,4),Clop100 Number(19,4),Clop500 Number(19,4),Clop1000 Number(19,4),CloTotaPie Number(19,4),ClopTotapie Number(19,4)) "

            Else
                sCreate = " CREATE TABLE [" & Var & "]  " & _
                " ([OpeningBalanceTot] [money] Null,[Op2] [money] Null,[Op5] [money] Null,[Op10] [money] Null,[op20] [money] Null,  " & _
                "[p50] [money] Null,[p100] [money] Null,[p500] [money] Null,[p1000] [money] Null,[pTotaPie] [money] Null,[pTotalValue] [money] Null,  " & _
                "[RemittanceReceiveTot] [money] Null,[Rp2] [money] Null,[Rp5] [money] Null,[Rp10] [money] Null,[Rp20] [money] Null,  " & _
                "[Rp50] [money] Null,[Rp100] [money] Null,[Rp500] [money] Null,[Rp1000] [money] Null,[RpTotaPie] [money] Null,[RpTotalValue] [money] Null,  " & _
                "[Deposit] [money] Null,[Dp2] [money] Null,[Dp5] [money] Null,[Dp10] [money] Null,[Dp20] [money] Null,  " & _
                "[Dp50] [money] Null,[Dp100] [money] Null,[Dp500] [money] Null,[Dp1000] [money] Null,[DpTotaPie] [money] Null,[DpTotalValue] [money] Null,  " & _
                "[RemittanceSentToa] [money] Null,[RSp2] [money] Null,[RSp5] [money] Null,[RSp10] [money] Null,[RSp20] [money] Null,  " & _
                "[RSp50] [money] Null,[RSp100] [money] Null,[RSp500] [money] Null,[RSp1000] [money] Null,[RSpTotaPie] [money] Null,[RSpTotalValue] [money] Null,  " & _
                "[WithdrawalSentToa] [money] Null,[WSp2] [money] Null,[WSp5] [money] Null,[WSp10] [money] Null,[WSp20] [money] Null,  " & _
                "[WSp50] [money] Null,[WSp100] [money] Null,[WSp500] [money] Null,[WSp1000] [money] Null,[WSpTotaPie] [money] Null,[WSpTotalValue] [money] Null,  " & _
                "[CloTot] [money] Null,[Clop2] [money] Null,[Clop5] [money] Null,[Clop10] [money] Null,[Clop20] [money] Null,  " & _
                "[Clop50] [money] Null,[Clop100] [money] Null,[Clop500] [money] Null,[Clop1000] [money] Null,[CloTotaPie] [money] Null,[ClopTotapie] [money] Null) "
            End If

            ' Dropping first means a table left by an earlier run on the same terminal cannot make
            ' the CREATE fail. This includes a table left by an early return further down. It also
            ' means the table starts empty.
            DropTableExist(Var, True)
            ExecuteQuery(sCreate, True, 180)
            ' Selecting from the new, empty table gives a DataTable with the scratch columns and
            ' no rows. RowFetched is built from it, and it is renamed after the scratch table
            ' before it is handed to UpdateDataTable.
            m_rsrep = OpenDataTable("Select * from " & Var, "", True)
            m_rsrep.TableName = Var

            'Opening balance
            sSQL = " select  OpBalance,p2,p5,p10,p20,p50,p100,p500,p1000 from CurrencyChestBalance " & _
                        "where TrnDate = '" & GetDateStringForSQL(pDate, False) & "' "

            ' Reads OpBalance and the p-denomination columns stored for pDate into m_rsBalance.
            m_rsBalance = OpenDataTable(sSQL, TableName, True)


            ' Eight SELECTs are joined by UNION ALL, two for each pair of c.ownothr and indicator
            ' values. Ownothr 2 with indicator 1 fills RemiRecOthTotal and RemNotes. Ownothr 1
            ' with indicator 1 fills DepositOwn and DepositNotes. Ownothr 2 with indicator 2 fills
            ' RemiSentOth and RemiSentNotes. Ownothr 1 with indicator 2 fills WithOwn and
            ' WithOwnNotes. In each pair the first SELECT has no GROUP BY, so it yields one total
            ' row, which HAVING drops when the total is zero. The second yields one row per
            ' t.denomination with its summed notes. All other columns are zero placeholders.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sSQLComplete = " select to_char(0) as denominationRemRec,0 as RemNotes, " & GetIsNullForSQL() & "(sum(Trnamount),0) as RemiRecOthTotal ,  to_char(0) as denominationDep ,0 as DepositNotes,0 as DepositOwn ,  to_char(0) as denominationRemsent,0 as RemiSentNotes, 0 as  RemiSentOth,  to_char(0) as denominationWith,0 as WithOwnNotes, 0 as WithOwn   " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 2 and indicator = 1   and trndate ='" & GetDateStringForSQL(pDate, False) & "' " & _
                        "  Having " & GetIsNullForSQL() & "(sum(Trnamount),0) <> 0    union all  " & _
                        " select t.denomination as denominationRemRec ," & GetIsNullForSQL() & "(sum(t.notes),0) as RemNotes ,0 as RemiRecOthTotal ,  to_char(0) as denominationDep ,0 as DepositNotes,0 as DepositOwn ,  to_char(0) as denominationRemsent,0 as RemiSentNotes, 0 as  RemiSentOth,  to_char(0) as denominationWith,0 as WithOwnNotes, 0 as WithOwn   " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 2 and indicator = 1  and trndate ='" & GetDateStringForSQL(pDate, False) & "'  group by t.denomination " & _
                        " union all  select to_char(0) as denominationRemRec,0 as RemNotes,0 as RemiRecOthTotal,  to_char(0) as denominationDep ,0 as DepositNotes, " & GetIsNullForSQL() & "(sum(Trnamount),0) as DepositOwn  ,  to_char(0) as denominationRemsent,0 as RemiSentNotes, 0 as  RemiSentOth,  to_char(0) as denominationWith,0 as WithOwnNotes, 0 as WithOwn   " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 1 and indicator = 1   and trndate ='" & GetDateStringForSQL(pDate, False) & "' Having " & GetIsNullForSQL() & "(sum(Trnamount),0) <> 0  " & _
                        " Union all   select to_char(0) as denominationRemRec,0 as RemNotes,0 as RemiRecOthTotal,  t.denomination as denominationDep," & GetIsNullForSQL() & "(sum(t.notes),0) as DepositNotes ,0 as DepositOwn   ,  to_char(0) as denominationRemsent,0 as RemiSentNotes, 0 as  RemiSentOth,  to_char(0) as denominationWith,0 as WithOwnNotes, 0 as WithOwn   " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 1 and indicator = 1   and trndate ='" & GetDateStringForSQL(pDate, False) & "'  group by t.denomination " & _
                        " union all  select to_char(0) as denominationRemRec,0 as RemNotes,0 as RemiRecOthTotal,  to_char(0) as denominationDep ,0 as DepositNotes, 0 as  DepositOwn  ,  to_char(0) as denominationRemsent,0 as RemiSentNotes, " & GetIsNullForSQL() & "(sum(Trnamount),0) as RemiSentOth  ,  to_char(0) as denominationWith,0 as WithOwnNotes, 0 as WithOwn   " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 2 and indicator = 2  and trndate ='" & GetDateStringForSQL(pDate, False) & "' having " & GetIsNullForSQL() & "(sum(Trnamount),0) <> 0  " & _
                        " Union all   select to_char(0) as denominationRemRec,0 as RemNotes,0 as RemiRecOthTotal,  to_char(0) as denominationDep ,0 as DepositNotes, 0 as  DepositOwn  ,  t.denomination as denominationRemsent , " & GetIsNullForSQL() & "(sum(t.notes) ,0 ) as RemiSentNotes, 0 as RemiSentOth ,  to_char(0) as denominationWith,0 as WithOwnNotes, 0 as WithOwn  " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 2 and indicator = 2  and trndate ='" & GetDateStringForSQL(pDate, False) & "'  group by t.denomination " & _
                        " Union all  select to_char(0) as denominationRemRec,0 as RemNotes,0 as RemiRecOthTotal,  to_char(0) as denominationDep ,0 as DepositNotes, 0 as  DepositOwn  ,  to_char(0) as denominationRemsent , 0 as RemiSentNotes, 0 as RemiSentOth ,  to_char(0) as denominationWith,0 as WithOwnNotes, " & GetIsNullForSQL() & "(sum(Trnamount),0) as WithOwn   " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 1 and indicator = 2  and trndate ='" & GetDateStringForSQL(pDate, False) & "' having " & GetIsNullForSQL() & "(sum(Trnamount),0) <> 0 " & _
                        " Union all   select to_char(0) as denominationRemRec,0 as RemNotes,0 as RemiRecOthTotal,  to_char(0) as denominationDep ,0 as DepositNotes, 0 as  DepositOwn  ,  to_char(0) as denominationRemsent , 0 as RemiSentNotes, 0 as RemiSentOth ,  t.denomination as denominationWith," & GetIsNullForSQL() & "(sum(t.notes),0) as WithOwnNotes ,0 as WithOwn   " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 1 and indicator = 2  and trndate ='" & GetDateStringForSQL(pDate, False) & "'  group by t.denomination  "
            Else
                ' Same eight SELECTs with the same column order as the Oracle text. Here the
                ' placeholders are plain 0, and the date is written with
                ' pDate.ToString(SQLDATEFORMAT(False)) instead of GetDateStringForSQL.
                sSQLComplete = " select 0 as denominationRemRec,0 as RemNotes, " & GetIsNullForSQL() & "(sum(Trnamount),0) as RemiRecOthTotal ,  0 as denominationDep ,0 as DepositNotes,0 as DepositOwn ,  0 as denominationRemsent,0 as RemiSentNotes, 0 as  RemiSentOth,  0 as denominationWith,0 as WithOwnNotes, 0 as WithOwn   " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 2 and indicator = 1   and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                        "  Having " & GetIsNullForSQL() & "(sum(Trnamount),0) <> 0    union all  " & _
                        " select t.denomination as denominationRemRec ," & GetIsNullForSQL() & "(sum(t.notes),0) as RemNotes ,0 as RemiRecOthTotal ,  0 as denominationDep ,0 as DepositNotes,0 as DepositOwn ,  0 as denominationRemsent,0 as RemiSentNotes, 0 as  RemiSentOth,  0 as denominationWith,0 as WithOwnNotes, 0 as WithOwn   " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 2 and indicator = 1  and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "'  group by t.denomination " & _
                        " union all  select 0 as denominationRemRec,0 as RemNotes,0 as RemiRecOthTotal,  0 as denominationDep ,0 as DepositNotes, " & GetIsNullForSQL() & "(sum(Trnamount),0) as DepositOwn  ,  0 as denominationRemsent,0 as RemiSentNotes, 0 as  RemiSentOth,  0 as denominationWith,0 as WithOwnNotes, 0 as WithOwn   " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 1 and indicator = 1   and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "' Having " & GetIsNullForSQL() & "(sum(Trnamount),0) <> 0  " & _
                        " Union all   select 0 as denominationRemRec,0 as RemNotes,0 as RemiRecOthTotal,  t.denomination as denominationDep," & GetIsNullForSQL() & "(sum(t.notes),0) as DepositNotes ,0 as DepositOwn   ,  0 as denominationRemsent,0 as RemiSentNotes, 0 as  RemiSentOth,  0 as denominationWith,0 as WithOwnNotes, 0 as WithOwn   " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 1 and indicator = 1   and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "'  group by t.denomination " & _
                        " union all  select 0 as denominationRemRec,0 as RemNotes,0 as RemiRecOthTotal,  0 as denominationDep ,0 as DepositNotes, 0 as  DepositOwn  ,  0 as denominationRemsent,0 as RemiSentNotes, " & GetIsNullForSQL() & "(sum(Trnamount),0) as RemiSentOth  ,  0 as denominationWith,0 as WithOwnNotes, 0 as WithOwn   " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 2 and indicator = 2  and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "' having " & GetIsNullForSQL() & "(sum(Trnamount),0) <> 0  " & _
                        " Union all   select 0 as denominationRemRec,0 as RemNotes,0 as RemiRecOthTotal,  0 as denominationDep ,0 as DepositNotes, 0 as  DepositOwn  ,  t.denomination as denominationRemsent , " & GetIsNullForSQL() & "(sum(t.notes) ,0 ) as RemiSentNotes, 0 as RemiSentOth ,  0 as denominationWith,0 as WithOwnNotes, 0 as WithOwn  " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 2 and indicator = 2  and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "'  group by t.denomination " & _
                        " Union all  select 0 as denominationRemRec,0 as RemNotes,0 as RemiRecOthTotal,  0 as denominationDep ,0 as DepositNotes, 0 as  DepositOwn  ,  0 as denominationRemsent , 0 as RemiSentNotes, 0 as RemiSentOth ,  0 as denominationWith,0 as WithOwnNotes, " & GetIsNullForSQL() & "(sum(Trnamount),0) as WithOwn   " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 1 and indicator = 2  and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "' having " & GetIsNullForSQL() & "(sum(Trnamount),0) <> 0 " & _
                        " Union all   select 0 as denominationRemRec,0 as RemNotes,0 as RemiRecOthTotal,  0 as denominationDep ,0 as DepositNotes, 0 as  DepositOwn  ,  0 as denominationRemsent , 0 as RemiSentNotes, 0 as RemiSentOth ,  t.denomination as denominationWith," & GetIsNullForSQL() & "(sum(t.notes),0) as WithOwnNotes ,0 as WithOwn   " & _
                        " from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 1 and indicator = 2  and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "'  group by t.denomination  "
            End If
            ' m_rs holds the total rows and per-denomination rows mixed together. Their order does
            ' not matter, because each kind of row writes to its own columns of the merged row,
            ' apart from the TotaPie case noted below.
            m_rs = OpenDataTable(sSQLComplete, TableName, True)

            ' One row holds the whole day. Every row of m_rs is merged into RowFetched, which is
            ' added to m_rsrep only after the loop.
            RowFetched = m_rsrep.NewRow

            ' Example for the remittance-received group: the rows (RemiRecOthTotal 5000),
            ' (denominationRemRec 500, RemNotes 8) and (denominationRemRec 100, RemNotes 10) leave
            ' RemittanceReceiveTot 5000, Rp500 8, Rp100 10 and RpTotalValue 18. Placeholder fields
            ' carry denomination 0 and totals of 0, so they match no test and change no column.
            For Each rowrepoutput In m_rs.Rows
                RowFetched.BeginEdit()

                ' A total is copied only when it is positive. A negative total passes the HAVING
                ' <> 0 filter but leaves RemittanceReceiveTot null here; the same holds for the
                ' other three totals.
                If rowrepoutput("RemiRecOthTotal") > 0 Then
                    RowFetched("RemittanceReceiveTot") = rowrepoutput("RemiRecOthTotal")
                End If
                ' Denominations are matched one value at a time. A denomination not in the list
                ' and not above 1000, such as 1, matches no test, and its notes are not recorded
                ' in any column.
                If rowrepoutput("denominationRemRec") = 2 Then
                    RowFetched("Rp2") = rowrepoutput("RemNotes")
                End If
                If rowrepoutput("denominationRemRec") = 5 Then
                    RowFetched("Rp5") = rowrepoutput("RemNotes")
                End If
                If rowrepoutput("denominationRemRec") = 10 Then
                    RowFetched("Rp10") = rowrepoutput("RemNotes")
                End If
                If rowrepoutput("denominationRemRec") = 20 Then
                    RowFetched("Rp20") = rowrepoutput("RemNotes")
                End If
                If rowrepoutput("denominationRemRec") = 50 Then
                    RowFetched("Rp50") = rowrepoutput("RemNotes")
                End If
                If rowrepoutput("denominationRemRec") = 100 Then
                    RowFetched("Rp100") = rowrepoutput("RemNotes")
                End If
                If rowrepoutput("denominationRemRec") = 500 Then
                    RowFetched("Rp500") = rowrepoutput("RemNotes")
                End If
                If rowrepoutput("denominationRemRec") = 1000 Then
                    RowFetched("Rp1000") = rowrepoutput("RemNotes")
                End If
                ' Every denomination above 1000 shares RpTotaPie, and each such row overwrites the
                ' previous one. With two such denominations, only the later row's count stays.
                If rowrepoutput("denominationRemRec") > 1000 Then
                    RowFetched("RpTotaPie") = rowrepoutput("RemNotes")
                End If
                ' This is recomputed on every pass, so the value left after the last row covers
                ' every Rp column filled by then. Columns of a new row start as DBNull, so the IIf
                ' guards count an unset column as 0. The sum adds note counts, not note values: 8
                ' notes of 500 and 10 of 100 give 18.
                RowFetched("RpTotalValue") = IIf(IsDBNull(RowFetched("Rp2")) = True, 0, RowFetched("Rp2")) + IIf(IsDBNull(RowFetched("Rp5")) = True, 0, RowFetched("Rp5")) + IIf(IsDBNull(RowFetched("Rp10")) = True, 0, RowFetched("Rp10")) + _
                 IIf(IsDBNull(RowFetched("Rp20")) = True, 0, RowFetched("Rp20")) + IIf(IsDBNull(RowFetched("Rp50")) = True, 0, RowFetched("Rp50")) + IIf(IsDBNull(RowFetched("Rp100")) = True, 0, RowFetched("Rp100")) + _
                 IIf(IsDBNull(RowFetched("Rp500")) = True, 0, RowFetched("Rp500")) + IIf(IsDBNull(RowFetched("Rp1000")) = True, 0, RowFetched("Rp1000")) + IIf(IsDBNull(RowFetched("RpTotaPie")) = True, 0, RowFetched("RpTotaPie"))
                ' Same pattern as the remittance-received group, for the DepositOwn and
                ' DepositNotes fields of the ownothr 1, indicator 1 rows, filling the Dp columns.
                If rowrepoutput("DepositOwn") > 0 Then
                    RowFetched("Deposit") = rowrepoutput("DepositOwn")
                End If
                If rowrepoutput("denominationDep") = 2 Then
                    RowFetched("Dp2") = rowrepoutput("DepositNotes")
                End If
                If rowrepoutput("denominationDep") = 5 Then
                    RowFetched("Dp5") = rowrepoutput("DepositNotes")
                End If
                If rowrepoutput("denominationDep") = 10 Then
                    RowFetched("Dp10") = rowrepoutput("DepositNotes")
                End If
                If rowrepoutput("denominationDep") = 20 Then
                    RowFetched("Dp20") = rowrepoutput("DepositNotes")
                End If
                If rowrepoutput("denominationDep") = 50 Then
                    RowFetched("Dp50") = rowrepoutput("DepositNotes")
                End If
                If rowrepoutput("denominationDep") = 100 Then
                    RowFetched("Dp100") = rowrepoutput("DepositNotes")
                End If
                If rowrepoutput("denominationDep") = 500 Then
                    RowFetched("Dp500") = rowrepoutput("DepositNotes")
                End If
                If rowrepoutput("denominationDep") = 1000 Then
                    RowFetched("Dp1000") = rowrepoutput("DepositNotes")
                End If
                ' Denominations above 1000 share DpTotaPie, and the last such row wins.
                If rowrepoutput("denominationDep") > 1000 Then
                    RowFetched("DpTotaPie") = rowrepoutput("DepositNotes")
                End If
                ' Sum of the Dp note counts, with unset columns counted as 0, as for RpTotalValue.
                RowFetched("DpTotalValue") = IIf(IsDBNull(RowFetched("Dp2")) = True, 0, RowFetched("Dp2")) + IIf(IsDBNull(RowFetched("Dp5")) = True, 0, RowFetched("Dp5")) + IIf(IsDBNull(RowFetched("Dp10")) = True, 0, RowFetched("Dp10")) + _
                 IIf(IsDBNull(RowFetched("Dp20")) = True, 0, RowFetched("Dp20")) + IIf(IsDBNull(RowFetched("Dp50")) = True, 0, RowFetched("Dp50")) + IIf(IsDBNull(RowFetched("Dp100")) = True, 0, RowFetched("Dp100")) + _
                 IIf(IsDBNull(RowFetched("Dp500")) = True, 0, RowFetched("Dp500")) + IIf(IsDBNull(RowFetched("Dp1000")) = True, 0, RowFetched("Dp1000")) + IIf(IsDBNull(RowFetched("DpTotaPie")) = True, 0, RowFetched("DpTotaPie"))
                ' Same pattern for the ownothr 2, indicator 2 rows, filling RemittanceSentToa and
                ' the RSp columns.
                If rowrepoutput("RemiSentOth") > 0 Then
                    RowFetched("RemittanceSentToa") = rowrepoutput("RemiSentOth")
                End If
                If rowrepoutput("denominationRemsent") = 2 Then
                    RowFetched("RSp2") = rowrepoutput("RemiSentNotes")
                End If
                If rowrepoutput("denominationRemsent") = 5 Then
                    RowFetched("RSp5") = rowrepoutput("RemiSentNotes")
                End If
                If rowrepoutput("denominationRemsent") = 10 Then
                    RowFetched("RSp10") = rowrepoutput("RemiSentNotes")
                End If
                If rowrepoutput("denominationRemsent") = 20 Then
                    RowFetched("RSp20") = rowrepoutput("RemiSentNotes")
                End If
                If rowrepoutput("denominationRemsent") = 50 Then
                    RowFetched("RSp50") = rowrepoutput("RemiSentNotes")
                End If
                If rowrepoutput("denominationRemsent") = 100 Then
                    RowFetched("RSp100") = rowrepoutput("RemiSentNotes")
                End If
                If rowrepoutput("denominationRemsent") = 500 Then
                    RowFetched("RSp500") = rowrepoutput("RemiSentNotes")
                End If
                If rowrepoutput("denominationRemsent") = 1000 Then
                    RowFetched("RSp1000") = rowrepoutput("RemiSentNotes")
                End If
                If rowrepoutput("denominationRemsent") > 1000 Then
                    RowFetched("RSpTotaPie") = rowrepoutput("RemiSentNotes")
                End If
                ' Sum of the RSp note counts, with unset columns counted as 0.
                RowFetched("RSpTotalValue") = IIf(IsDBNull(RowFetched("RSp2")) = True, 0, RowFetched("RSp2")) + IIf(IsDBNull(RowFetched("RSp5")) = True, 0, RowFetched("RSp5")) + IIf(IsDBNull(RowFetched("RSp10")) = True, 0, RowFetched("RSp10")) + _
                 IIf(IsDBNull(RowFetched("RSp20")) = True, 0, RowFetched("RSp20")) + IIf(IsDBNull(RowFetched("RSp50")) = True, 0, RowFetched("RSp50")) + IIf(IsDBNull(RowFetched("RSp100")) = True, 0, RowFetched("RSp100")) + _
                 IIf(IsDBNull(RowFetched("RSp500")) = True, 0, RowFetched("RSp500")) + IIf(IsDBNull(RowFetched("RSp1000")) = True, 0, RowFetched("RSp1000")) + IIf(IsDBNull(RowFetched("RSpTotaPie")) = True, 0, RowFetched("RSpTotaPie"))
                ' Same pattern for the ownothr 1, indicator 2 rows, filling WithdrawalSentToa and
                ' the WSp columns.
                If rowrepoutput("WithOwn") > 0 Then
                    RowFetched("WithdrawalSentToa") = rowrepoutput("WithOwn")
                End If
                If rowrepoutput("denominationWith") = 2 Then
                    RowFetched("WSp2") = rowrepoutput("WithOwnNotes")
                End If
                If rowrepoutput("denominationWith") = 5 Then
                    RowFetched("WSp5") = rowrepoutput("WithOwnNotes")
                End If
                If rowrepoutput("denominationWith") = 10 Then
                    RowFetched("WSp10") = rowrepoutput("WithOwnNotes")
                End If
                If rowrepoutput("denominationWith") = 20 Then
                    RowFetched("WSp20") = rowrepoutput("WithOwnNotes")
                End If
                If rowrepoutput("denominationWith") = 50 Then
                    RowFetched("WSp50") = rowrepoutput("WithOwnNotes")
                End If
                If rowrepoutput("denominationWith") = 100 Then
                    RowFetched("WSp100") = rowrepoutput("WithOwnNotes")
                End If
                If rowrepoutput("denominationWith") = 500 Then
                    RowFetched("WSp500") = rowrepoutput("WithOwnNotes")
                End If
                If rowrepoutput("denominationWith") = 1000 Then
                    RowFetched("WSp1000") = rowrepoutput("WithOwnNotes")
                End If
                If rowrepoutput("denominationWith") > 1000 Then
                    RowFetched("WSpTotaPie") = rowrepoutput("WithOwnNotes")
                End If
                ' Sum of the WSp note counts, with unset columns counted as 0.
                RowFetched("WSpTotalValue") = IIf(IsDBNull(RowFetched("WSp2")) = True, 0, RowFetched("WSp2")) + IIf(IsDBNull(RowFetched("WSp5")) = True, 0, RowFetched("WSp5")) + IIf(IsDBNull(RowFetched("WSp10")) = True, 0, RowFetched("WSp10")) + _
                 IIf(IsDBNull(RowFetched("WSp20")) = True, 0, RowFetched("WSp20")) + IIf(IsDBNull(RowFetched("WSp50")) = True, 0, RowFetched("WSp50")) + IIf(IsDBNull(RowFetched("WSp100")) = True, 0, RowFetched("WSp100")) + _
                 IIf(IsDBNull(RowFetched("WSp500")) = True, 0, RowFetched("WSp500")) + IIf(IsDBNull(RowFetched("WSp1000")) = True, 0, RowFetched("WSp1000")) + IIf(IsDBNull(RowFetched("WSpTotaPie")) = True, 0, RowFetched("WSpTotaPie"))

                RowFetched.BeginEdit()
            Next

            ' The row is added after the loop. So when m_rs has no rows, m_rsrep still gets one
            ' row with every column null.
            m_rsrep.Rows.Add(RowFetched)
            ' Writes the merged row into the scratch table in the database. Reading it back into
            ' RepTable gives the report a table built from the stored row.
            UpdateDataTable(m_rsrep)
            RepTable = OpenDataTable("Select * from " & Var & " ", "", True)
            Dim m_Bal As String


            ' The subreport query's inner union z again has two SELECTs per ownothr and indicator
            ' pair. One is a total row, dropped when zero. The other returns the master columns
            ' c1, c2, c5, c10, cother and cotherAmt, renamed with Rc, Dc, RSc or Wc, as one row
            ' per distinct combination. z is joined without a condition to the
            ' CurrencyChestBalance rows for pDate, and the outer GROUP BY sums z for each balance
            ' row's OpBalance and pc values. With no balance row for pDate, or an empty z, the
            ' result has no rows.
            m_Bal = " select Sum(RemiRecOthTotal) as RemiRecOthTotal,sum(Rc1 ) as Rc1,sum(Rc2 ) as Rc2 ,sum(Rc5 ) as Rc5 ,sum(Rc10 ) as Rc10 ,sum(Rcother ) as Rcother ,sum(RcotherAmt ) as RcotherAmt , sum(DepositOwn  ) as DepositOwn  , sum(Dc1  ) as Dc1 ,sum(Dc2  ) as Dc2 , sum(Dc5  ) as Dc5 ,sum(Dc10   ) as Dc10 , sum(Dcother  ) as  Dcother,sum(DcotherAmt  ) as  DcotherAmt,  " & _
               "   sum(RemiSentOth  ) as  RemiSentOth,sum(RSc1 ) as RSc1 , sum(RSc2  ) as RSc2 , sum(RSc5  ) as RSc5  , sum(RSc10  ) as RSc10 , sum(RScother  ) as RScother ,sum(RScotherAmt ) as RScotherAmt  ,sum(WithOwn  ) as  WithOwn ,   " & _
               "sum(Wc1  ) as Wc1 , sum(Wc2  ) as  Wc2,  sum(Wc5  ) as Wc5 , sum(Wc10  ) as Wc10 , sum(Wcother  ) as  Wcother ,  sum(WcotherAmt ) as WcotherAmt ,c.OpBalance,c.pc1,c.pc2,c.pc5,c.pc10,c.pcother from ( " & _
               " select isnull(sum(Trnamount),0) as RemiRecOthTotal ,0 as Rc1,0 as Rc2,0 as Rc5,0 as Rc10,0 as Rcother,0 as RcotherAmt,  0 as DepositOwn,0 as Dc1,0 as Dc2,0 as Dc5,0 as Dc10,0 as Dcother,0 as DcotherAmt,  0 as RemiSentOth ,0 as RSc1,0 as RSc2,0 as RSc5,0 as RSc10,0 as RScother,0 as RScotherAmt, " & _
               " 0 as WithOwn ,0 as Wc1,0 as Wc2,0 as Wc5,0 as Wc10,0 as Wcother,0 as WcotherAmt  from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 2 and indicator = 1 and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "' " & _
               "  Having isnull(sum(Trnamount),0) <> 0   union all  " & _
               "  select 0 as RemiRecOthTotal ,c.c1 as Rc1,c.c2 as Rc2,c.c5 as Rc5,c.c10 as Rc10,c.cother as Rcother,c.cotherAmt as RcotherAmt,  0 as DepositOwn,0 as Dc1,0 as Dc2,0 as Dc5,0 as Dc10,0 as Dcother,0 as DcotherAmt,  0 as RemiSentOth ,0 as RSc1,0 as RSc2,0 as RSc5,0 as RSc10,0 as RScother,0 as RScotherAmt, " & _
               " 0 as WithOwn ,0 as Wc1,0 as Wc2,0 as Wc5,0 as Wc10,0 as Wcother,0 as WcotherAmt  from currencychestmast c,currencychesttrans t  where c.chestauto=t.chestauto and c.ownothr = 2 and indicator = 1   and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "' group by c.c1,c.c2,c.c5,c.c10,c.cother,c.cotherAmt " & _
               " union all select 0 as RemiRecOthTotal ,0 as Rc1,0 as Rc2,0 as Rc5,0 as Rc10,0 as Rcother,0 as RcotherAmt,  isnull(sum(Trnamount),0) as DepositOwn ,0 as Dc1,0 as Dc2,0 as Dc5,0 as Dc10,0 as Dcother,0 as DcotherAmt,  0 as RemiSentOth ,0 as RSc1,0 as RSc2,0 as RSc5,0 as RSc10,0 as RScother,0 as RScotherAmt, " & _
               " 0 as WithOwn ,0 as Wc1,0 as Wc2,0 as Wc5,0 as Wc10,0 as Wcother,0 as WcotherAmt  from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 1 and indicator = 1 and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "' " & _
               "  Having isnull(sum(Trnamount),0) <> 0   union all  " & _
               "  select 0 as RemiRecOthTotal ,0 as Rc1,0 as Rc2,0 as Rc5,0 as Rc10,0 as Rcother,0 as RcotherAmt,  0 as DepositOwn ,c.c1 as Dc1,c.c2 as Dc2,c.c5 as Dc5,c.c10 as Dc10,c.cother as Dcother,c.cotherAmt as DcotherAmt,  0 as RemiSentOth ,0 as RSc1,0 as RSc2,0 as RSc5,0 as RSc10,0 as RScother,0 as RScotherAmt, " & _
               " 0 as WithOwn ,0 as Wc1,0 as Wc2,0 as Wc5,0 as Wc10,0 as Wcother,0 as WcotherAmt  from currencychestmast c,currencychesttrans t  where c.chestauto=t.chestauto and c.ownothr = 1 and indicator = 1   and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "' group by c.c1,c.c2,c.c5,c.c10,c.cother,c.cotherAmt " & _
               " union all select 0 as RemiRecOthTotal ,0 as Rc1,0 as Rc2,0 as Rc5,0 as Rc10,0 as Rcother,0 as RcotherAmt,  0 as DepositOwn,0 as Dc1,0 as Dc2,0 as Dc5,0 as Dc10,0 as Dcother,0 as DcotherAmt,  isnull(sum(Trnamount),0) as RemiSentOth ,0 as RSc1,0 as RSc2,0 as RSc5,0 as RSc10,0 as RScother,0 as RScotherAmt, " & _
               " 0 as WithOwn ,0 as Wc1,0 as Wc2,0 as Wc5,0 as Wc10,0 as Wcother,0 as WcotherAmt  from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 2 and indicator = 2 and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "' " & _
               "  Having isnull(sum(Trnamount),0) <> 0   union all  " & _
               "  select 0 as RemiRecOthTotal ,0 as Rc1,0 as Rc2,0 as Rc5,0 as Rc10,0 as Rcother,0 as RcotherAmt,  0 as DepositOwn,0 as Dc1,0 as Dc2,0 as Dc5,0 as Dc10,0 as Dcother,0 as DcotherAmt,  0 as RemiSentOth ,c.c1 as RSc1,c.c2 as RSc2,c.c5 as RSc5,c.c10 as RSc10,c.cother as RScother,c.cotherAmt as RScotherAmt, " & _
               " 0 as WithOwn ,0 as Wc1,0 as Wc2,0 as Wc5,0 as Wc10,0 as Wcother,0 as WcotherAmt  from currencychestmast c,currencychesttrans t  where c.chestauto=t.chestauto and c.ownothr = 2 and indicator = 2   and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "' group by c.c1,c.c2,c.c5,c.c10,c.cother,c.cotherAmt " & _
               " union all select 0 as RemiRecOthTotal ,0 as Rc1,0 as Rc2,0 as Rc5,0 as Rc10,0 as Rcother,0 as RcotherAmt,  0 as DepositOwn,0 as Dc1,0 as Dc2,0 as Dc5,0 as Dc10,0 as Dcother,0 as DcotherAmt,  0 as RemiSentOth ,0 as RSc1,0 as RSc2,0 as RSc5,0 as RSc10,0 as RScother,0 as RScotherAmt, " & _
               " isnull(sum(Trnamount),0) as WithOwn ,0 as Wc1,0 as Wc2,0 as Wc5,0 as Wc10,0 as Wcother,0 as WcotherAmt  from currencychestmast c,currencychesttrans t   where c.chestauto=t.chestauto and c.ownothr = 1 and indicator = 2 and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "' " & _
               "  Having isnull(sum(Trnamount),0) <> 0   union all  " & _
               "  select 0 as RemiRecOthTotal ,0 as Rc1,0 as Rc2,0 as Rc5,0 as Rc10,0 as Rcother,0 as RcotherAmt,  0 as DepositOwn,0 as Dc1,0 as Dc2,0 as Dc5,0 as Dc10,0 as Dcother,0 as DcotherAmt,  0 as RemiSentOth ,0 as RSc1,0 as RSc2,0 as RSc5,0 as RSc10,0 as RScother,0 as RScotherAmt, " & _
               " 0 as WithOwn ,c.c1 as Wc1,c.c2 as Wc2,c.c5 as Wc5,c.c10 as Wc10,c.cother as Wcother,c.cotherAmt as WcotherAmt  from currencychestmast c,currencychesttrans t  where c.chestauto=t.chestauto and c.ownothr = 1 and indicator = 2   and trndate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "' group by c.c1,c.c2,c.c5,c.c10,c.cother,c.cotherAmt ) z " & _
               " ,CurrencyChestBalance c where c.TrnDate ='" & pDate.ToString(SQLDATEFORMAT(False)) & "' group by c.OpBalance,c.pc1,c.pc2,c.pc5,c.pc10,c.pcother "


            ' Example for the Rc columns: two masters behind the day's ownothr 2, indicator 1
            ' transactions, both with c1 3 and all other master values equal, form one z row, so
            ' Rc1 comes out as 3, not 6. With c1 values of 3 and 4 they form two rows and Rc1 is
            ' 7.
            Repoutput = OpenDataTable(m_Bal, "", True)

            ' This returns before the drop further down, so the scratch table stays until the next
            ' call drops it at the start.
            If RepTable.Rows.Count <= 0 Then
                blndata = False
                rptCalled = Nothing
                Return rptCalled
            ElseIf rpo.GetReport(9089, EnumClass.RptFileTypeEnum.CrystalReport, True) = True Then
                blndata = True
                ' The main report's first table takes the merged row. The subreport named
                ' rptCurrencyChestSub takes the m_Bal result, and that name must match a subreport
                ' in the loaded report.
                rpo.m_Report.Database.Tables(0).SetDataSource(RepTable)
                rpo.m_Report.Subreports("rptCurrencyChestSub").Database.Tables(0).SetDataSource(Repoutput)

                ' pWorkingDate is joined as text through the default Date-to-String conversion, so
                ' the header follows the current culture's date format.
                CType(rpo.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "Currency Chest Register as on date " & pWorkingDate
                CType(rpo.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = ""
                ' Shows user and terminal, for example pUserID 12 and pTerminalId 7 give "12 / 7".
                CType(rpo.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = pUserID & " / " & pTerminalId

            Else
                blndata = False
                DropTableExist(Var, True)
                Return Nothing
            End If
            ' The report was handed the in-memory RepTable and Repoutput, so the scratch table can
            ' be dropped once they are bound.
            DropTableExist(Var, True)
            m_rsrep = Nothing
            ' rptCalled is set only on the success path; both early exits above return Nothing
            ' themselves.
            rptCalled = rpo.m_Report
        Catch ex As Exception
            ' Errors from any step, including the SQL, the report load and the named object
            ' lookups, are wrapped with this method's name and rethrown. On this path the scratch
            ' table is not dropped, so the drop at the start of the next call removes it.
            Throw LANVOVEXError(ex, "GetCurrencyChestRep", gModuleName, True)
        End Try

        ' This is Nothing when the work table was empty or the report did not load. Otherwise
        ' it is rpo.m_Report.
        Return rptCalled
    End Function


End Class
