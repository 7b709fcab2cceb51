' Builds the branch cash-denomination reports as Crystal report documents: cashier and vault
' transaction listings with note and coin counts, listings of the day's cash and vault
' transactions without denominations, and cashier and vault positions for the working day.
' GetCashDenomination picks one block from the mDenomination and mTypeScroll pair, writes SQL text
' for the current database dialect, and loads rows with OpenDataTable. It binds them to the
' document that clsCallReport loads, and that document is what it returns. Every currency filter
' gets its codes through BuildCurrencyInList. The cashier-position blocks first copy the working
' day's CashierTransactions into a working table that all their later queries read, so that copy
' must come first; the Finally block then drops the Oracle copy or closes the SQL Server
' connection. blndata is set True when a report is returned and False on most empty results.
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports System.Web
Imports System.Text
Imports VB = Microsoft.VisualBasic
Imports System.Data.OracleClient

Partial Public Class ClsReport1
    Inherits clsCommon

#Region "Report11097 - Cash Denomination"

    'This a day end Report
    'Denomination type :
    '   -> Cash Received
    '   -> Cash Paid
    '   -> Cash Counter Status
    'Type Of Scroll  1 -> Denomination 
    '                2 -> Custodian 
    '                3 -> Vault 

    '   Used in 
    '1.Cash Denomination Charge   Form =>  Report Option - 11097

    Public Function GetCashDenomination(ByRef blndata As Boolean, ByVal mDenomination As Short, ByVal mTypeScroll As Short, _
                                        ByVal mDenoDate As Date, ByVal mBranchCode As Integer, _
                                        ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal mDenoType As Integer = 0, Optional ByVal mStCashierNo As Integer = 0, Optional ByVal mEnCashierNo As Integer = 0, Optional ByVal pCustTeller As Integer = 0, Optional ByVal pBankNature As Short = 0, Optional ByVal DisplayCoins As Integer = 0, Optional ByVal CurrencyCode As String = "", Optional ByVal cashierType As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Each supported mDenomination and mTypeScroll pair has its own block. Cashier listing is
        ' (1,1), vault listing (1,3), without-denomination transactions (2,1),
        ' without-denomination vault (2,3), cashier position (1 or 2, 2) and vault position (1 or
        ' 2, 4). The pairs exclude each other, so at most one block runs. Every block loads its
        ' report through this crport, and crport.m_Report is what the function returns. The local
        ' report variables only bind data and set header text.
        Dim crport As New clsCallReport
        ' Holds the rows the main report is bound to. The cashier listing fills the empty table
        ' created here column by column. Every other block replaces it with the result of
        ' OpenDataTable, so the schema built below matters only to the cashier listing.
        Dim dtTemp As New DataTable
        ' Holds the data for a subreport. In the cashier listing it is the same-cashierauto
        ' sub-listing. In the zone-office position it holds the three MOF, BANK and OTHER subtotal
        ' rows, and there it starts as a schema copy of dtTemp, so its columns follow whatever the
        ' position query returns.
        Dim dtTempCR As New DataTable
        ' Receives the raw cashier-listing query result. Its rows are never bound to a report.
        ' They are read once and copied into dtTemp with a computed crdr, and the table is
        ' disposed in Finally.
        Dim dtTempDR As New DataTable
        ' Receives the vault-listing query result, which is bound to the vault report exactly as
        ' it comes back, with no copying and no added columns.
        Dim dtGrand As New DataTable 'Vault
        ' SQL predicate on the daily table's CrDr, chosen from mDenoType and spliced into the
        ' sub-listing's inner query. It uses the alias d of that inner query, not the c alias of
        ' the main cashier listing.
        Dim strDr As String
        ' SQL text of the cashier listing's sub-listing. It is built and run only after the main
        ' rows are loaded and, for paid or received, filtered.
        Dim strSQLSubRep As String
        ' Name of the working copy made for the cashier-position reports. Only the two
        ' cashier-position forms assign it, and the Finally block uses it to find the Oracle table
        ' to drop.
        Dim strTmpTable As String = ""
        ' Currency predicate appended to whichever query a block builds. Each block rebuilds it
        ' with its own table alias (c, d1, a or B) before the query that uses it. Without a
        ' currency list it adds nothing to the SQL.
        Dim sqlStrInclude As String = ""
        ' Main query text. Most blocks assign it outright. The cashier listing appends to it while
        ' it is still unassigned, and the non-zone position path builds it in several appended
        ' pieces.
        Dim strSQLGetData As String
        ' The working date as SQL date text. Every position query, both working-table copies and
        ' the zone-office subqueries read it.
        Dim strSqldenoDate As String
        ' Name of the daily-transaction table read by the cashier sub-listing and the
        ' without-denomination listing. It is chosen once, just below, from the report date.
        Dim strDailytranstab As String
        ' Name of the database's null-replacement function, written into the SQL text as a
        ' function name followed by (column,0). Reading it once keeps every query of this call on
        ' the same dialect.
        Dim IsNullForSQL As String = GetIsNullForSQL()

        ' The closing-position reports and their working tables use the working date, not
        ' mDenoDate. A position run for an earlier mDenoDate still reads and titles the working
        ' day.
        strSqldenoDate = GetDateStringForSQL(mWorkingDate, False)

        ' Everything below runs inside this one Try. The Finally block therefore cleans up after a
        ' normal return, after each early Return of Nothing, and after an exception.
        Try
            ' The report date picks the source for the queries built on strDailytranstab: the
            ' month table from GetTrnMonthTableName for a past date, the live table for the
            ' working date. Joins that name dailytransactions literally always read the live
            ' table, whatever the report date.
            If mDenoDate <> mWorkingDate Then
                ' The returned name is spliced directly into the FROM clauses of the sub-listing
                ' and the without-denomination listing, so those queries read whatever table it
                ' names.
                strDailytranstab = GetTrnMonthTableName(mDenoDate, True)
            Else
                ' For the working date, the live daily table is used. This is the same table the
                ' cashier-position working copies link to when they rewrite OptionId.
                strDailytranstab = "DailyTransactions"
            End If

            ' Denomination at Cashier
            '-------------------
            If mDenomination = 1 And mTypeScroll = 1 Then
                ' dtTemp gets a fixed schema instead of the query's own, because rows are copied
                ' in by hand so that crdr can be set per row. Every column assigned in the loop
                ' below must exist here, or that assignment throws.
                dtTemp.Columns.Add("DisplayCoins", GetType(System.Int32))
                dtTemp.Columns.Add("auto", GetType(System.Int32))
                dtTemp.Columns.Add("amount", GetType(System.Decimal))
                dtTemp.Columns.Add("scrollid", GetType(System.Int32))
                dtTemp.Columns.Add("tokenid", GetType(String))
                dtTemp.Columns.Add("cashiernumber", GetType(System.Int32))
                dtTemp.Columns.Add("actype", GetType(String))
                ' Account numbers are held as Double in this table, so each value read from the
                ' query is converted to a floating-point number when it is assigned.
                dtTemp.Columns.Add("acno", GetType(System.Double))
                dtTemp.Columns.Add("name", GetType(System.String))
                dtTemp.Columns.Add("c1000", GetType(System.Int32))
                dtTemp.Columns.Add("c500", GetType(System.Int32))
                dtTemp.Columns.Add("c100", GetType(System.Int32))
                dtTemp.Columns.Add("c50", GetType(System.Int32))
                dtTemp.Columns.Add("c20", GetType(System.Int32))
                dtTemp.Columns.Add("c10", GetType(System.Int32))
                dtTemp.Columns.Add("c5", GetType(System.Int32))
                dtTemp.Columns.Add("c2", GetType(System.Int32))
                dtTemp.Columns.Add("c1", GetType(System.Int32))
                ' coins is Decimal, unlike the whole-number note columns, so a fractional coin
                ' value copied from the query keeps its fraction.
                dtTemp.Columns.Add("coins", GetType(System.Decimal))
                ' crdr has no source column in the copy. It is filled by the OptionId mapping
                ' inside the row loop, and the paid and received filters test it afterwards.
                dtTemp.Columns.Add("crdr", GetType(System.Int32))
                dtTemp.Columns.Add("optionid", GetType(System.Int32))
                dtTemp.Columns.Add("status", GetType(System.Int32))
                dtTemp.Columns.Add("CurrencyCode", GetType(System.String))
                ' The higher and less common denominations are added after CurrencyCode. Column
                ' order does not matter to the copy, which assigns every value by name.
                dtTemp.Columns.Add("c10000", GetType(System.Int32))
                dtTemp.Columns.Add("c5000", GetType(System.Int32))
                dtTemp.Columns.Add("c2000", GetType(System.Int32))
                dtTemp.Columns.Add("c200", GetType(System.Int32))
                dtTemp.Columns.Add("c25", GetType(System.Int32))
                ' AlphaCode receives the code of the Users row joined on the cashier number.
                dtTemp.Columns.Add("AlphaCode", GetType(System.String))
                ' C250 and the four Coin columns complete the schema. They are copied by name like
                ' the note columns.
                dtTemp.Columns.Add("C250", GetType(System.Int32))
                dtTemp.Columns.Add("Coin1", GetType(System.Int32))
                dtTemp.Columns.Add("Coin2", GetType(System.Int32))
                dtTemp.Columns.Add("Coin5", GetType(System.Int32))
                dtTemp.Columns.Add("Coin10", GetType(System.Int32))

                ' With no currency list, sqlStrInclude keeps its initial value and the listing
                ' query gets no currency condition.
                If CurrencyCode <> "" Then
                    ' BuildCurrencyInList formats each code for the IN list. For example,
                    ' CurrencyCode "1, 'USD'" gives " and c.currencyCode in (1,'USD') ". The alias
                    ' is c because the listing reads CashierTransactions as c.
                    sqlStrInclude = " and c.currencyCode in (" & BuildCurrencyInList(CurrencyCode) & ") "
                End If

                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' strSQLGetData is still Nothing here, and VB's & treats that as an empty
                    ' string. The comma join to Users requires a Users row for the cashier number,
                    ' so transactions without one are dropped. Status 5 rows are kept together
                    ' with status 0.
                    strSQLGetData = strSQLGetData & "Select c.auto,c.amount,c.scrollid,c.tokenid,c.CashierNumber,a.AcType,c.Acno,a.name, " & _
                                      " c.C1000,c.C500,c.c100,c.c50,c.c20,c.c10,c.c5,c.c2,c.c1,c.Coins,99 as crdr,c.optionid,c.status,c.currencyCode,c.c10000,c.c5000,c.c2000,c.c200,c.c25,u.AlphaCode" & _
                                      " ,c.C250,c.Coin1,c.Coin2,c.Coin5,c.Coin10" & _
                                      ",d.crdr as dcrdr  From Users u,cashiertransactions c left outer join dailytransactions d on d.auto  =c.dailyauto and d.trndate =c.trndate " & _
                                      " left outer join  accounts a on  c.acno = a.acno " & _
                                      " Where c.CashierNumber between " & mStCashierNo & " and " & mEnCashierNo & _
                                      " And (NVL(c.status,0)=0 or NVL(c.status,0)=5) and c.authorised=1 and u.code = c.CashierNumber " & sqlStrInclude & " "
                Else
                    ' This matches the Oracle text except that the null replacement comes from
                    ' IsNullForSQL instead of NVL. A change to one dialect must be made in both.
                    strSQLGetData = strSQLGetData & " Select c.auto,c.amount,c.scrollid,c.tokenid,c.CashierNumber,a.AcType,c.Acno,a.name, " & _
                                    " c.C1000,c.C500,c.c100,c.c50,c.c20,c.c10,c.c5,c.c2,c.c1,c.Coins,99 as crdr,c.optionid,c.status,c.currencyCode,c.c10000,c.c5000,c.c2000,c.c200,c.c25,u.AlphaCode " & _
                                    " ,c.C250,c.Coin1,c.Coin2,c.Coin5,c.Coin10 ,d.crdr as dcrdr From users u, cashiertransactions c left outer join dailytransactions d on d.auto  =c.dailyauto and d.trndate =c.trndate " & _
                                    " Left Outer Join accounts a On c.acno = a.acno" & _
                                    " Where c.CashierNumber between " & mStCashierNo & " and " & mEnCashierNo & _
                                    " And (" & IsNullForSQL & "(c.status,0)=0 or " & IsNullForSQL & "(c.status,0)=5) and c.authorised=1 and u.code = c.CashierNumber " & sqlStrInclude & " "
                End If

                ' A head-office run adds no branch condition, so cashiers of every branch inside
                ' the number range are listed. Any other branch code restricts c.branchcode to
                ' that branch.
                If mBranchCode <> HOBRANCHCODE Then
                    strSQLGetData = strSQLGetData & " and c.branchcode = " & mBranchCode
                End If

                ' All three report types add the same date filter. The paid and received split
                ' happens after loading, through crdr. Any other mDenoType adds no date filter to
                ' this query.
                Select Case mDenoType
                    Case 1
                        ' The listing reads CashierTransactions directly for mDenoDate, whatever
                        ' table was chosen above. Only the sub-listing and the
                        ' without-denomination listing use strDailytranstab.
                        strSQLGetData = strSQLGetData & " and c.trndate='" & GetDateStringForSQL(mDenoDate, False) & "'  "
                    Case 2
                        strSQLGetData = strSQLGetData & " and c.trndate='" & GetDateStringForSQL(mDenoDate, False) & "'  "
                    Case 3
                        strSQLGetData = strSQLGetData & " and  c.trndate='" & GetDateStringForSQL(mDenoDate, False) & "'  "
                End Select

                ' The pCustTeller lists are fixed OptionId sets. For any value other than 1 or 2,
                ' every OptionId except 3 is kept. The crdr mapping below still decides which rows
                ' reach a paid or received report.
                If pCustTeller = 1 Then
                    ' Example: with pCustTeller 1, rows with OptionId 5 or 8 are dropped here, so
                    ' the Head Cashier label set below never appears in that run, while OptionId 6
                    ' rows can still show Cash Exchange.
                    strSQLGetData = strSQLGetData & " and c.optionid  in (1,2,4,6,7,9,10,14,15,16,17,18,19,20) "
                ElseIf pCustTeller = 2 Then
                    ' Example: with pCustTeller 2, OptionIds 5 and 13 map to crdr 1 below and 8
                    ' and 12 map to crdr 4. OptionId 11 has no mapping and leaves crdr empty.
                    strSQLGetData = strSQLGetData & " and c.optionid  in (5,11,12,13,8) "
                Else
                    ' The default pCustTeller of 0 takes this branch, so a call that omits it
                    ' lists every OptionId except 3.
                    strSQLGetData = strSQLGetData & " and c.optionid not in (3) "
                End If
                ' The complete SQL text is passed to AddToLog under this function's name before it
                ' runs. Each block does the same for its main query, though the sub-listing query
                ' further down is not logged.
                AddToLog("GetCashDenomination", strSQLGetData)
                ' The result is only read and never bound. Each of its rows is copied into dtTemp
                ' so that crdr can be derived.
                dtTempDR = OpenDataTable(strSQLGetData, "", True)

                ' An empty cashier query returns Nothing without touching blndata, unlike the
                ' other empty-result paths.
                If dtTempDR.Rows.Count > 0 Then
                    ' The loop adds exactly one dtTemp row per source row and skips none, so
                    ' dtTemp ends with the same row count as dtTempDR.
                    For Each currRow As DataRow In dtTempDR.Rows
                        Dim NewRow As DataRow
                        ' NewRow returns a detached row with dtTemp's schema. The row joins the
                        ' table only at Rows.Add, after all its columns are set.
                        NewRow = dtTemp.NewRow()
                        ' Every row carries the caller's DisplayCoins value. The vault and
                        ' position queries do the same by selecting it as a literal column.
                        NewRow("DisplayCoins") = DisplayCoins
                        ' Values are copied by column name. Lookup in currRow ignores case, so
                        ' names such as cashiernumber and actype match the query's CashierNumber
                        ' and AcType.
                        NewRow("auto") = currRow("auto")
                        NewRow("amount") = currRow("amount")
                        NewRow("scrollid") = currRow("scrollid")
                        NewRow("tokenid") = currRow("tokenid")
                        NewRow("cashiernumber") = currRow("cashiernumber")
                        NewRow("actype") = currRow("actype")
                        ' acno comes from the transaction row, not from Accounts, so it is present
                        ' even when the outer join to Accounts found no row and actype and name
                        ' are NULL.
                        NewRow("acno") = currRow("acno")
                        ' A row without an account name gets a fixed label only for OptionId 5, 6
                        ' and 8. Other nameless rows keep DBNull in name.
                        If VB.IIf(IsDBNull(currRow("name")) = True, "", currRow("name")) = "" Or IsDBNull(currRow("name")) = True Then
                            If currRow("optionid") = 5 Or currRow("optionid") = 8 Then
                                ' Example: a row with OptionId 8 and no account name shows Head
                                ' Cashier in the name column.
                                NewRow("name") = "Head Cashier"
                            ElseIf currRow("optionid") = 6 Then
                                ' A nameless OptionId 6 row shows Cash Exchange instead. Nameless
                                ' rows of any other OptionId leave name unset.
                                NewRow("name") = "Cash Exchange"
                            End If
                        Else
                            ' Only non-empty names reach this arm, so here the IIf returns the
                            ' stored name itself.
                            NewRow("name") = VB.IIf(IsDBNull(currRow("name")) = True, "", currRow("name"))
                        End If

                        ' Note counts are copied unchanged. A NULL count in CashierTransactions
                        ' stays DBNull in dtTemp.
                        NewRow("c1000") = currRow("c1000")
                        NewRow("c500") = currRow("c500")
                        NewRow("c100") = currRow("c100")
                        NewRow("c50") = currRow("c50")
                        NewRow("c20") = currRow("c20")
                        NewRow("c10") = currRow("c10")
                        NewRow("c5") = currRow("c5")
                        NewRow("c2") = currRow("c2")
                        NewRow("c1") = currRow("c1")
                        ' The coin value is copied as stored. The Decimal column type is the only
                        ' conversion applied.
                        NewRow("coins") = currRow("coins")
                        ' crdr is derived here; the constant 99 selected into the query is never
                        ' copied. By the report titles, 1 means received and 4 means paid, and
                        ' OptionId 4 follows its linked daily transaction. OptionIds not listed,
                        ' such as 7 or 16 to 20 that pCustTeller 1 lets through, leave crdr as
                        ' DBNull. Such rows survive only when mDenoType is 1, because the paid and
                        ' received filters compare crdr with 4 or 1.
                        If currRow("optionid") = 1 Or currRow("optionid") = 5 Or currRow("optionid") = 6 Or currRow("optionid") = 9 Or currRow("Optionid") = 13 Or currRow("Optionid") = 14 Then
                            ' Example: an OptionId 9 row gets crdr 1. The CASH RECEIVED filter
                            ' (mDenoType 3) keeps it, and the CASH PAID filter (mDenoType 2) drops
                            ' it.
                            NewRow("crdr") = 1
                        ElseIf currRow("optionid") = 2 Or currRow("optionid") = 8 Or currRow("OptionId") = 10 Or currRow("OptionId") = 12 Or currRow("OptionId") = 15 Then
                            ' Example: an OptionId 12 row gets crdr 4. It therefore appears under
                            ' CASH PAID and in the status report, but never under CASH RECEIVED.
                            NewRow("crdr") = 4
                        ElseIf currRow("optionid") = 4 AndAlso Not IsDBNull(currRow("dcrdr")) Then
                            ' dcrdr comes from the daily transaction joined on dailyauto and
                            ' trndate. CrDr above 3 counts as paid, which is the same split the
                            ' closing-position branch uses when it rewrites OptionId.
                            If currRow("dcrdr") > 3 Then
                                ' Example: a linked daily row with CrDr 4 gives crdr 4, and so
                                ' does any larger CrDr.
                                NewRow("crdr") = 4
                            Else
                                ' CrDr 1, 2 or 3 on the linked daily row gives crdr 1. An OptionId
                                ' 4 row whose daily row was not found has dcrdr NULL and skips
                                ' this arm entirely, so its crdr stays empty.
                                NewRow("crdr") = 1
                            End If
                        End If
                        ' The stored OptionId is copied unchanged. The listing does not rewrite
                        ' options the way the non-zone position working table does.
                        NewRow("optionid") = currRow("optionid")
                        NewRow("status") = currRow("status")
                        ' CurrencyCode comes from the transaction row itself. It is the same
                        ' column the optional currency filter tested.
                        NewRow("CurrencyCode") = currRow("CurrencyCode")
                        NewRow("c10000") = currRow("c10000")
                        NewRow("c5000") = currRow("c5000")
                        NewRow("c2000") = currRow("c2000")
                        NewRow("c200") = currRow("c200")
                        NewRow("c25") = currRow("c25")
                        ' AlphaCode comes from the Users row joined on u.code = c.CashierNumber.
                        ' Because that join is an inner comma join, every listed row has a Users
                        ' match.
                        NewRow("AlphaCode") = currRow("AlphaCode")
                        ' DataTable column lookup ignores case, so "c250" finds the C250 column
                        ' added above.
                        NewRow("c250") = currRow("c250")
                        ' The four Coin columns are copied by name, exactly like the note counts
                        ' above.
                        NewRow("Coin1") = currRow("Coin1")
                        NewRow("Coin2") = currRow("Coin2")
                        NewRow("Coin5") = currRow("Coin5")
                        NewRow("Coin10") = currRow("Coin10")
                        ' The row is added fully populated. The query has no ORDER BY, so dtTemp
                        ' keeps whatever order the database returned.
                        dtTemp.Rows.Add(NewRow)
                    Next
                Else
                    Return Nothing
                End If
                ' blndata is cleared here because every source row became a row in dtTemp.
                If dtTemp.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                End If

                ' strDr must hold a crdr condition before the sub-listing query is built, and it
                ' is assigned only for mDenoType 1 to 3. For 2 and 3, dtTemp is replaced by a
                ' filtered copy, and that copy is the table bound to the report.
                Dim dv As DataView
                Select Case mDenoType
                    Case 1
                        ' Here d is the daily table of the sub-listing's inner query, so this
                        ' tests the stored CrDr of daily transactions, not dtTemp's derived crdr.
                        strDr = " ( d.crdr = 1 Or d.crdr = 4 )"
                    Case 2
                        strDr = " (d.crdr = 4) "
                        ' DefaultView belongs to dtTemp. ToTable below copies only the rows
                        ' visible through the filter into a new table with the same columns.
                        dv = dtTemp.DefaultView
                        ' RowFilter drops rows whose crdr is DBNull as well as those holding the
                        ' other value.
                        dv.RowFilter = "crdr = 4"
                        ' Example: rows with crdr 4, 1 and 4 leave a two-row table here. Once
                        ' dtTemp is reassigned, the unfiltered table is no longer referenced.
                        dtTemp = dv.ToTable()
                    Case 3
                        ' Received tests CrDr 1 in the daily table, which matches the crdr 1
                        ' RowFilter applied to dtTemp below.
                        strDr = " (d.crdr = 1)"
                        dv = dtTemp.DefaultView
                        dv.RowFilter = "crdr = 1"
                        ' Example: rows with crdr 4, 1 and 4 leave a one-row table for the
                        ' received report.
                        dtTemp = dv.ToTable()
                End Select
                ' Clears the view reference. For mDenoType 1 the variable was never assigned, so
                ' this has no effect there.
                dv = Nothing

                ' sqlStrInclude is rebuilt for the alias d1 before this query. The value built for
                ' the main listing refers to c, which this query does not have.
                If CurrencyCode <> "" Then
                    ' Example: CurrencyCode "USD" gives " and d1.currencyCode in ('USD') ". That
                    ' filters the listed daily rows only; the inner query that counts cashierauto
                    ' values does not include it.
                    sqlStrInclude = " and d1.currencyCode in (" & BuildCurrencyInList(CurrencyCode) & ") "
                End If

                ' The sub-listing reads strDailytranstab, so for a past date it comes from the
                ' month table, while the main listing above reads CashierTransactions directly.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' This sub-listing first finds each cashierauto that appears on more than one
                    ' qualifying daily transaction for the day, using the same crdr filter as the
                    ' main listing. It then lists every daily row for those cashierauto values.
                    ' For example, cashierauto 17 with rows of 300 and 200 shows both rows, while
                    ' a cashierauto with a single row shows nothing. Only the inner query checks
                    ' crdr, status and authorisation, so the listed rows themselves are not
                    ' filtered on those columns.
                    strSQLSubRep = " select d1.acno,a.name,d1.amount,d1.cashierauto from " & _
                            " (select d.cashierauto from " & strDailytranstab & " d " & _
                            "  where d.trndate='" & GetDateStringForSQL(mDenoDate, False) & "' and " & strDr & " and NVL(d.status,0)=0 and d.authorised=1 " & _
                            " and d.cashierauto>0 and d.branchcode = " & mBranchCode & " " & _
                            " group by d.cashierauto having count(d.cashierauto)>1 " & _
                            "  )a1, " & strDailytranstab & " d1 left outer join accounts a " & _
                            " on d1.acno=a.acno where d1.trndate='" & GetDateStringForSQL(mDenoDate, False) & "' and " & _
                            " d1.cashierauto=a1.cashierauto  and d1.branchcode = " & mBranchCode & "  " & sqlStrInclude & " "
                Else

                    ' In both dialects, the sub-listing filters d.branchcode and d1.branchcode on
                    ' mBranchCode without the head-office exception the main listing uses.
                    strSQLSubRep = " select d1.acno,a.name,d1.amount,d1.cashierauto from " & _
                            " (select d.cashierauto from " & strDailytranstab & " d " & _
                            "  where d.trndate='" & GetDateStringForSQL(mDenoDate, False) & "' and " & strDr & " and " & IsNullForSQL & "(d.status,0)=0 and d.authorised=1 " & _
                            " and d.cashierauto>0 and d.branchcode = " & mBranchCode & " " & _
                            " group by d.cashierauto having count(d.cashierauto)>1 " & _
                            "  )a1, " & strDailytranstab & " d1 Left Outer Join accounts a" & _
                            " On d1.acno = a.acno where d1.trndate='" & GetDateStringForSQL(mDenoDate, False) & "' and " & _
                            " d1.cashierauto=a1.cashierauto and d1.branchcode = " & mBranchCode & " " & sqlStrInclude & " "
                End If

                ' No empty check follows. An empty sub-listing is bound as it is, and the main
                ' listing is still returned.
                dtTempCR = OpenDataTable(strSQLSubRep, "", True)

                Dim rptCashDenoWith As CrystalDecisions.CrystalReports.Engine.ReportDocument
                ' The with-denomination listing is requested. crport.m_Report is read and bound
                ' only when GetReport returns True.
                If crport.GetReport(ReportId.RepCashDeno_With, Enums.EnumClass.RptFileTypeEnum.Crystal, True) = True Then
                    ' The local variable refers to the same document as crport.m_Report, so
                    ' everything bound or set through it is on the document returned at the end.
                    rptCashDenoWith = (crport.m_Report)
                    ' At this point dtTemp is the filtered copy for mDenoType 2 or 3, or the full
                    ' table otherwise. The CType only restates its existing type.
                    rptCashDenoWith.Database.Tables().Item(0).SetDataSource(CType(dtTemp, System.Data.DataTable))
                    ' If the report file has no subreport by this name, the error is ignored and
                    ' the main listing is still returned without the sub-listing.
                    Try
                        rptCashDenoWith.Subreports("WithCashDenosubRep").Database.Tables().Item(0).SetDataSource(CType(dtTempCR, System.Data.DataTable))
                    Catch ex As Exception
                    End Try
                    ' These assignments share one Try. When one report object is missing, every
                    ' assignment after it is skipped. A missing txtbrname therefore also leaves
                    ' the user and title text at the file's defaults.
                    Try
                        ' gStrRepHeader is a shared header string set outside this function. It
                        ' fills the branch-name object in the page header.
                        CType(rptCashDenoWith.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' Today and TimeOfDay read the local machine clock, not the bank's working
                        ' date.
                        CType(rptCashDenoWith.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        ' Example: UserID "ABC" on terminal 3 prints "User ID : ABC/3".
                        CType(rptCashDenoWith.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & UserID & "/" & TerminalId
                        ' The titles follow the crdr filters above. mDenoType 3 kept crdr 1 and is
                        ' titled received, 2 kept crdr 4 and is titled paid, and 1 kept both. Any
                        ' other mDenoType leaves the title object unchanged.
                        Select Case mDenoType
                            Case 3
                                ' The received title shows mDenoDate, the same date the trndate
                                ' condition used, in dd/MM/yyyy form.
                                CType(rptCashDenoWith.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "CASH RECEIVED" & " as on " & mDenoDate.ToString("dd/MM/yyyy")
                            Case 2
                                ' The paid title likewise shows mDenoDate in dd/MM/yyyy form.
                                CType(rptCashDenoWith.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "CASH PAID" & " as on " & mDenoDate.ToString("dd/MM/yyyy")
                            Case 1
                                CType(rptCashDenoWith.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "CASHIER DENOMATION STATUS" & " as on " & mDenoDate.ToString("dd/MM/yyyy")
                        End Select

                    Catch ex As Exception
                    End Try
                    ' Only the local reference is released. crport still holds the report, and it
                    ' is returned at the end.
                    rptCashDenoWith = Nothing
                Else
                    ' Reached when the report file cannot be loaded. The loaded rows are
                    ' discarded, and the Finally block still runs.
                    Return Nothing
                End If

            End If

            'Vault
            '--------
            If mDenomination = 1 And mTypeScroll = 3 Then
                ' In the vault listing, crdr is the raw OptionId, 1 or 2. It is not the 1 and 4
                ' used by the cashier listing. The cashier range parameters are applied to vault
                ' codes here. Users is inner-joined on c.UserID, so a transaction without a
                ' matching user is dropped. The right join keeps a transaction whose vault code
                ' has no VaultMaster or GL account row, with VaultName NULL.
                strSQLGetData = "SELECT " & DisplayCoins & " as DisplayCoins , c.Auto, c.Amount, c.ScrollId, c.VaultCode, a.Actype, c.AcNo, a.Name, c.C1000, c.C500, c.C100, c.C50, " & _
                                "c.C20, c.C10, c.C5, c.C2, c.C1, c.Coins, c.OptionId AS crdr, " & _
                                " c.Status, c.CurrencyCode, c.C10000, c.C5000, c.C2000, " & _
                                "c.C200, c.C25, u.AlphaCode, m.GLAcNo, A1.Name AS VaultName" & _
                                " ,c.c250,c.Coin1,c.Coin2,c.Coin5,c.Coin10 " & _
                                " FROM  Accounts A1 INNER JOIN  VaultMaster  m ON A1.Acno = m.GLAcNo" & _
                                " RIGHT OUTER JOIN  VaultTransactions  c INNER JOIN " & _
                                " Users  u ON c.UserID = u.Code LEFT OUTER JOIN   " & _
                                " Accounts  a ON c.AcNo = a.Acno ON m.Code = c.VaultCode " & _
                                " WHERE     (c.VaultCode BETWEEN " & mStCashierNo & " and " & mEnCashierNo & " ) AND (" & IsNullForSQL & "(c.Status, 0) = 0) "

                ' As in the cashier listing, a head-office run lists the vaults of every branch
                ' inside the code range.
                If mBranchCode <> HOBRANCHCODE Then
                    strSQLGetData = strSQLGetData & " and c.branchcode = " & mBranchCode
                End If

                ' OptionId 1 is titled received and 2 paid, matching the titles set below. Any
                ' other mDenoType adds neither a date nor an option filter.
                Select Case mDenoType
                    Case 1
                        ' Example: with mDenoType 1, a day with one OptionId 1 vault row and one
                        ' OptionId 2 vault row lists both, with crdr 1 and 2 taken straight from
                        ' OptionId.
                        strSQLGetData = strSQLGetData & " and c.trndate='" & GetDateStringForSQL(mDenoDate, False) & "' and c.optionid  in (1,2) "
                    Case 2
                        ' Paid is OptionId 2 only, so crdr is 2 on every row of this report.
                        strSQLGetData = strSQLGetData & " and c.trndate='" & GetDateStringForSQL(mDenoDate, False) & "' and c.optionid in (2) "
                    Case 3
                        ' Received is OptionId 1 only, so crdr is 1 on every row of this report.
                        strSQLGetData = strSQLGetData & " and  c.trndate='" & GetDateStringForSQL(mDenoDate, False) & "' and c.optionid in (1) "
                End Select

                AddToLog("GetCashDenomination", strSQLGetData)
                ' Rows are limited by the vault-code range, status, branch, the mDenoType
                ' conditions and the inner join to Users. This query has no authorisation test
                ' like the one in the cashier listing.
                dtGrand = OpenDataTable(strSQLGetData, "", True)

                If dtGrand.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                End If

                Dim rptCashDenoWith As CrystalDecisions.CrystalReports.Engine.ReportDocument
                ' The vault listing uses its own report id. It is loaded only after the query has
                ' returned rows.
                If crport.GetReport(ReportId.RepCashDenoVault, Enums.EnumClass.RptFileTypeEnum.Crystal, True) = True Then
                    rptCashDenoWith = (crport.m_Report)
                    ' dtGrand's columns are exactly the SELECT list above, including VaultCode,
                    ' GLAcNo and VaultName. There is no crdr mapping or copying step.
                    rptCashDenoWith.Database.Tables().Item(0).SetDataSource(CType(dtGrand, System.Data.DataTable))

                    Try
                        CType(rptCashDenoWith.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' HH:mm uses the 24-hour clock, so a quarter past two in the afternoon
                        ' prints as 14:15, and the date prints day first.
                        CType(rptCashDenoWith.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(rptCashDenoWith.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & UserID & "/" & TerminalId
                        Select Case mDenoType
                            ' The titles keep the mDenoType meanings of the cashier listing: 1 for
                            ' paid and received, 2 for paid and 3 for received.
                            Case 1
                                CType(rptCashDenoWith.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Vault Paid And RECEIVED as on " & mDenoDate.ToString("dd/MM/yyyy")
                            Case 2
                                CType(rptCashDenoWith.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Vault PAID as on " & mDenoDate.ToString("dd/MM/yyyy")
                            Case 3
                                CType(rptCashDenoWith.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Vault Received STATUS as on " & mDenoDate.ToString("dd/MM/yyyy")

                        End Select
                    Catch ex As Exception
                    End Try
                    rptCashDenoWith = Nothing
                Else
                    Return Nothing
                End If

            End If
            ' Denomination at Transaction
            '-------------------
            If mDenomination = 2 And mTypeScroll = 1 Then
                ' This branch reads strDailytranstab, so a past date is listed from its month
                ' table. The currency filter is rebuilt for the alias a.
                If CurrencyCode <> "" Then
                    ' Example: CurrencyCode "1,2" gives " and a.currencyCode in (1,2) ". Here a is
                    ' the daily table, so the filter tests the transaction's own currency.
                    sqlStrInclude = " and a.currencyCode in (" & BuildCurrencyInList(CurrencyCode) & ") "
                End If

                ' Both forms join AccountType b on the daily row's AcType and report b.alphacode
                ' as actype, not the account's own type code.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    ' b.CurrencyCode = c.CurrencyCode sits in the WHERE clause. That drops rows
                    ' whose account has no Accounts row, even though Accounts is outer-joined.
                    ' Voucher type 1038 is always excluded.
                    strSQLGetData = " select a.auto,a.tokenid,a.scrollid,b.alphacode as actype, a.acno, c.Name, a.Amount," & _
                                    " a.Type, a.CrDr,a.CurrencyCode  from accounttype b," & strDailytranstab & " a" & _
                                    " left outer join   accounts c on a.acno = c.acno  " & _
                                    " Where a.AcType = b.Code And b.CurrencyCode = c.CurrencyCode   " & _
                                       " And a.Authorised = 1   and a.vouchertype <> " & 1038 & _
                                       " and a.trndate='" & GetDateStringForSQL(mDenoDate, False) & "' and " & _
                                       IsNullForSQL & "(a.status,0) = 0 " & sqlStrInclude & " "

                    ' cashierType 0 keeps both CrDr 1 and 4, 1 keeps only 1, and 2 keeps only 4.
                    ' Any other value adds no CrDr condition.
                    Select Case cashierType
                        ' cashierType is optional, so a call that omits it keeps both CrDr 1 and
                        ' CrDr 4 rows.
                        Case 0
                            strSQLGetData = strSQLGetData & " And (a.CrDr = 1 Or a.CrDr = 4)"
                        Case 1
                            ' Example: cashierType 1 lists only CrDr 1 rows, and any CrDr 4 row of
                            ' the same day is left out.
                            strSQLGetData = strSQLGetData & " And a.CrDr = 1 "
                        Case 2
                            strSQLGetData = strSQLGetData & " And a.CrDr = 4 "
                    End Select
                Else
                    ' The dialects differ beyond syntax. Only this query returns operator and
                    ' supervisor codes and excludes type 45. The same report file therefore gets
                    ' different columns and rows on each database.
                    strSQLGetData = " select a.auto,a.tokenid,a.scrollid,b.alphacode as actype, a.acno, c.Name, a.Amount," & _
                                " a.Type, a.CrDr,a.CurrencyCode,a.operator,a.supervisor,oprUser.Alphacode OprAlphaCode,sprUser.Alphacode SprAlphaCode  from accounttype b, " & strDailytranstab & " a" & _
                                " Left Outer Join accounts c On a.acno = c.acno   left outer join users oprUser on a.operator = oprUser.code " & _
                                " left outer join users sprUser on a.supervisor = sprUser.code " & _
                                " Where a.AcType = b.Code And b.CurrencyCode = c.CurrencyCode And a.Authorised = 1  and a.vouchertype <> " & 1038 & _
                                " and a.trndate='" & GetDateStringForSQL(mDenoDate, False) & "' and " & _
                                IsNullForSQL & "(a.status,0) = 0  " & sqlStrInclude & "  "

                    strSQLGetData = strSQLGetData & " and a.type <> 45 "
                    Select Case cashierType
                        Case 0
                            ' The mapping matches the Oracle form: 0 keeps both, 1 keeps CrDr 1
                            ' only and 2 keeps CrDr 4 only.
                            strSQLGetData = strSQLGetData & " And (a.CrDr = 1 Or a.CrDr = 4) "
                        Case 1
                            strSQLGetData = strSQLGetData & " And a.CrDr = 1 "
                        Case 2
                            strSQLGetData = strSQLGetData & " And a.CrDr = 4 "
                    End Select
                End If

                ' This is appended after the CrDr filter in either dialect. Both texts alias the
                ' daily table a, so this one statement serves both.
                If mBranchCode <> HOBRANCHCODE Then
                    strSQLGetData = strSQLGetData & " and a.branchcode = " & mBranchCode
                End If

                ' ORDER BY must come after every WHERE condition, so it is appended only after the
                ' branch filter.
                strSQLGetData = strSQLGetData & " order by a.acno"

                AddToLog("GetCashDenomination", strSQLGetData)
                Dim rptCashDeno_Without As CrystalDecisions.CrystalReports.Engine.ReportDocument
                ' The query result replaces the empty dtTemp built at the start. Its columns are
                ' the SELECT list of whichever dialect ran, so on SQL Server it also carries the
                ' operator and supervisor columns.
                dtTemp = OpenDataTable(strSQLGetData, "", True)

                ' An empty result clears blndata. A failed GetReport returns Nothing and leaves it
                ' as it was.
                If dtTemp.Rows.Count > 0 Then
                    ' The report file is loaded only after rows were found, so an empty day never
                    ' loads it.
                    If crport.GetReport(ReportId.RepCashDeno_Without, Enums.EnumClass.RptFileTypeEnum.Crystal, True) = True Then
                        rptCashDeno_Without = (crport.m_Report)
                        ' The whole result is bound to the report's first table. No subreport is
                        ' bound in this block.
                        rptCashDeno_Without.Database.Tables().Item(0).SetDataSource(CType(dtTemp, System.Data.DataTable))

                        Try
                            CType(rptCashDeno_Without.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            ' The title uses mDenoDate, the same date the trndate condition used.
                            CType(rptCashDeno_Without.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Cash Transaction Without Denomination Listing For " & mDenoDate.ToString("dd/MM/yyyy")
                            ' This report file names its footer date object Text11 and its user
                            ' object Text12. These names differ from the txtSystemDate and txtuser
                            ' of the listing reports.
                            CType(rptCashDeno_Without.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("Text11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            CType(rptCashDeno_Without.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("Text12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID: " & UserID & "/" & TerminalId
                        Catch ex As Exception
                        End Try
                        rptCashDeno_Without = Nothing
                    Else
                        Return Nothing
                    End If
                Else
                    blndata = False
                    Return Nothing
                End If
            End If

            'Vault
            If mDenomination = 2 And mTypeScroll = 3 Then
                ' The without-denomination vault listing keeps every status except 9 and applies
                ' no vault-code range. crdr is again the raw OptionId. AccountType is matched on
                ' type, base type and currency, and an unmatched type leaves actype NULL.
                strSQLGetData = "SELECT a.Auto,a.vaultcode, a.ScrollID, b.AlphaCode AS actype, a.Acno, c.Name, a.Amount,a.optionid as crdr, a.CurrencyCode  FROM         vaulttransactions  a LEFT OUTER JOIN  Accounts  c ON a.Acno = c.Acno LEFT OUTER JOIN  AccountType  b ON c.AcType = b.Code and c.BaseType=b.BaseType and c.CurrencyCode=b.CurrencyCode  WHERE     (a.Authorised = 1) AND  (a.TrnDate = '" & GetDateStringForSQL(mDenoDate, False) & "') AND (" & IsNullForSQL & "(a.Status, 0) <> 9)  "

                ' A head-office run lists vault transactions of all branches. The condition tests
                ' the vault transaction's own branchcode.
                If mBranchCode <> HOBRANCHCODE Then
                    strSQLGetData = strSQLGetData & " and a.branchcode = " & mBranchCode
                End If

                ' Appended last for the same reason as the ORDER BY in the transaction listing.
                strSQLGetData = strSQLGetData & " order by a.auto"

                AddToLog("GetCashDenomination", strSQLGetData)
                ' The result is bound as it comes back: Auto, vaultcode, ScrollID, actype, Acno,
                ' Name, Amount, crdr and CurrencyCode.
                dtTemp = OpenDataTable(strSQLGetData, "", True)

                ' Checked before the report is loaded, as in the other listings, so an empty day
                ' never loads a report file.
                If dtTemp.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                End If

                Dim rptCashDeno_Without As CrystalDecisions.CrystalReports.Engine.ReportDocument
                ' Uses the vault form of the without-denomination report. Its columns differ from
                ' the cashier form: vaultcode and crdr appear instead of type, CrDr and the
                ' operator columns.
                If crport.GetReport(ReportId.RepCashDeno_Without_Vault, Enums.EnumClass.RptFileTypeEnum.Crystal, True) = True Then
                    rptCashDeno_Without = (crport.m_Report)
                    ' dtTemp is bound whole to the report's first table, with no subreport.
                    rptCashDeno_Without.Database.Tables().Item(0).SetDataSource(CType(dtTemp, System.Data.DataTable))
                    Try
                        CType(rptCashDeno_Without.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' The title and the Text11 and Text12 object names match those of the
                        ' cashier without-denomination report.
                        CType(rptCashDeno_Without.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Vault Transaction Without Denomination Listing For " & mDenoDate.ToString("dd/MM/yyyy")
                        CType(rptCashDeno_Without.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects.Item("Text11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(rptCashDeno_Without.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects.Item("Text12"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID: " & UserID & "/" & TerminalId
                    Catch ex As Exception
                    End Try
                    rptCashDeno_Without = Nothing
                Else
                    Return Nothing
                End If
            End If

            'Denomination at Position after EOD
            '-------------------
            If (mDenomination = 1 Or mDenomination = 2) And mTypeScroll = 2 Then
                ' The zone-office form splits each cashier's day into MOF, BANK and OTHER rows and
                ' adds a subtotal subreport per group. Other bank natures produce one row per
                ' cashier.
                If pBankNature = BankNatureEnum.Bank_ZoneOffice Then
                    ' Holds the MOF part of the UNION. Its finished text is the template from
                    ' which the BANK and OTHER parts are cloned.
                    Dim strSqlMOF As New StringBuilder
                    ' Collects the whole statement: the MOF part, the two cloned parts joined by
                    ' UNION, and the final ORDER BY.
                    Dim strSqlOther As New StringBuilder
                    Dim sqlMOFInclude As String = ""
                    Dim sqlBankInclude As String = ""
                    Dim sqlOtherInclude As String = ""
                    Dim sqlMOFAcno As String = ""
                    Dim sqlBankAcno As String = ""
                    Dim sqlOtherAcno As String = ""
                    ' Both dialects take the same snapshot of the working date. Only the copy
                    ' statement and the name prefix differ.
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        ' The name joins the terminal id with a timestamp: ddMMyy, then hhmmss on
                        ' the 12-hour clock, hundredths of a second, and the culture's AM/PM
                        ' designator. Runs from different terminals never share a name. Two runs
                        ' from one terminal share it only within the same hundredth of a second.
                        strTmpTable = "tmpCshScr" & TerminalId & Now.ToString("ddMMyyhhmmssfftt")
                        ' On Oracle this creates a permanent table. That is why the Finally block
                        ' drops it whenever strTmpTable was set, including after early Returns and
                        ' exceptions. The copy holds only authorised rows for the working date,
                        ' and branch and currency are applied later in each subquery.
                        ExecuteQuery("Create Table " & strTmpTable & " As Select * from cashierTransactions where authorised=1 and Trndate = '" & strSqldenoDate & "'", True, 180)
                    Else
                        ' The # prefix makes this a SQL Server local temporary table. It exists
                        ' only for the connection session that created it, so every later query
                        ' that reads it must run on that same connection.
                        strTmpTable = "#tmpCshScr" & TerminalId & Now.ToString("ddMMyyhhmmssfftt")
                        ' SELECT INTO creates the # table and fills it in one statement. It takes
                        ' the same authorised working-date rows as the Oracle copy.
                        ExecuteQuery("Select * Into " & strTmpTable & " from cashierTransactions where authorised=1 and Trndate = '" & strSqldenoDate & "'", False, 180)
                    End If
                    ' The zone-office currency filter tests the Cashier row B, so it decides which
                    ' cashier rows appear. Each subquery separately matches D.CurrencyCode to
                    ' B.CurrencyCode.
                    If CurrencyCode <> "" Then
                        ' Example: CurrencyCode "USD" gives " and B.currencyCode in ('USD') ".
                        sqlStrInclude = " and B.currencyCode in (" & BuildCurrencyInList(CurrencyCode) & ") "
                    End If
                    ' The MOF query is written once, and the BANK and OTHER queries are made from
                    ' it by plain text Replace of these exact strings. Replace changes every
                    ' occurrence. Any edit must keep sqlMOFInclude and sqlMOFAcno unique within
                    ' the built query, or unrelated text will be swapped too.
                    sqlMOFInclude = "'MOF' as Type,"
                    sqlBankInclude = "'BANK' as Type,"
                    sqlOtherInclude = "'OTHER' as Type,"
                    ' sqlMOFAcno ends in "and" because each subquery continues straight on with "
                    ' D.CurrencyCode=...". The BANK and OTHER forms must end the same way so the
                    ' spliced text stays valid SQL.
                    sqlMOFAcno = strTmpTable & " D, Accounts A where D.AcNo=A.AcNo and A.IsMOF=1 and"
                    ' The MOF and BANK predicates do not exclude each other. An account with
                    ' IsMOF=1 and an AcType in this list is summed in both groups. OTHER takes
                    ' rows matching neither, including rows with no Accounts row at all, because
                    ' of the outer join and the null replacement.
                    sqlBankAcno = strTmpTable & " D, Accounts A where D.AcNo=A.AcNo and A.AcType in (205,206,217) and"
                    ' Example: an account with IsMOF 0 and AcType 300 goes to OTHER, and one with
                    ' IsMOF 0 and AcType 206 goes to BANK.
                    sqlOtherAcno = strTmpTable & " D Left Outer Join Accounts A on D.AcNo=a.acno where " & IsNullForSQL & "(A.IsMOF,0) <> 1 and " & IsNullForSQL & "(a.actype,0) not in (205,206,217) and "

                    ' Cashier B provides the opening p columns unchanged in each of the three
                    ' parts. Every group row of a cashier carries the same openings, and the day's
                    ' sums differ only by account group.
                    strSqlMOF.Append("Select " & DisplayCoins & " as DisplayCoins , " & sqlMOFInclude & " b.code as cashiernumber,u.AlphaCode,b.p1000,b.p500, b.p250,b.p100,b.p50,b.p20,b.p10,b.p5,b.p2,b.p1,b.pcoins,b.pcoin1 as  pcoins1,b.pcoin2 as pcoins2,b.pcoin5 as pcoins5,b.pcoin10 as pcoins10, " & _
                                        " (Select sum(d.c1000) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr1000Tak, " & _
                                        " (Select sum(d.c500) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr500Tak, " & _
                                        " (Select sum(d.c100) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr100Tak, " & _
                                        " (Select sum(d.c50) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr50Tak, " & _
                                        " (Select sum(d.c20) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr20Tak, " & _
                                        " (Select sum(d.c10) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr10Tak, " & _
                                        " (Select sum(d.c5) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr5Tak, " & _
                                        " (Select sum(d.c2) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr2Tak, " & _
                                        " (Select sum(d.c1) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr1Tak, " & _
                                        " (Select sum(d.coins) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as crCoinsTak, " & _
                                       " (Select sum(d.C250) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr250Tak, " & _
                                       " (Select sum(d.Coin1) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr1CoinsTak, " & _
                                       " (Select sum(d.Coin2) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr2CoinsTak, " & _
                                       " (Select sum(d.Coin5) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr5CoinsTak, " & _
                                       " (Select sum(d.Coin10) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr10CoinsTak,  ")

                    ' Received sums count OptionId 1, 9, 5 and 13, paid sums count 2, 10, 8 and
                    ' 12, and the Tak sums count 6. No OptionId rewrite is done on this working
                    ' table, so each row counts by its stored option. Options such as 4, 14 or 15
                    ' fall into none of these columns.
                    strSqlMOF.Append(" (Select Sum(D.c1000) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr1000, " & _
                                                    " (Select Sum(D.c500) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr500, " & _
                                                    " (Select Sum(D.c100) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr100, " & _
                                                    " (Select Sum(D.c50) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr50, " & _
                                                    " (Select Sum(D.c20) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr20, " & _
                                                    " (Select Sum(D.c10) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr10, " & _
                                                    " (Select Sum(D.c5) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr5, " & _
                                                    " (Select Sum(D.c2) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr2, " & _
                                                    " (Select Sum(D.c1) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr1, " & _
                                                    " (Select Sum(D.coins) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as crcoins, " & _
                                                    " (Select Sum(D.C250) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr250, " & _
                                                    " (Select Sum(D.Coin1) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr1coins, " & _
                                                    " (Select Sum(D.Coin2) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr2coins, " & _
                                                    " (Select Sum(D.Coin5) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr5coins, " & _
                                                    " (Select Sum(D.Coin10) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr10coins, " & _
                                                    " (Select Sum(D.c1000) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr1000, " & _
                                                    " (Select Sum(D.c500) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr500, " & _
                                                    " (Select Sum(D.c100) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr100, " & _
                                                    " (Select Sum(D.c50) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr50, " & _
                                                    " (Select Sum(D.c20) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr20, " & _
                                                    " (Select Sum(D.c10) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr10, " & _
                                                    " (Select Sum(D.c5) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr5, ")

                    ' The column list continues in the same pattern. b.currencyCode comes from the
                    ' Cashier row, so every group row of a cashier shows that cashier's currency.
                    strSqlMOF.Append(" (Select Sum(D.c2) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr2, " & _
                                                    " (Select Sum(D.c1) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr1, " & _
                                                    " (Select Sum(D.coins) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as drcoins, " & _
                                                    " (Select Sum(D.C250) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr250, " & _
                                                    " (Select Sum(D.Coin1) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr1coins, " & _
                                                    " (Select Sum(D.Coin2) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr2coins, " & _
                                                    " (Select Sum(D.Coin5) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr5coins, " & _
                                                    " (Select Sum(D.Coin10) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr10coins, " & _
                                                    " b.currencyCode, " & _
                                                    " (Select sum(d.c10000) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr10000Tak, " & _
                                                    " (Select sum(d.c5000) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr5000Tak, " & _
                                                    " (Select sum(d.c2000) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr2000Tak, " & _
                                                    " (Select sum(d.c200) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr200Tak, " & _
                                                    " (Select sum(d.c25) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr25Tak, " & _
                                                    "(Select sum(d.C250) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr250Tak, " & _
                                                    "(Select Sum(D.c10000) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr10000, ")


                    ' Only cashiers whose Cashier row for the working date has a non-zero opening
                    ' or closing balance are listed. A cashier with both at zero gets no rows
                    ' here, even with transactions that day. The non-zone form below has no such
                    ' balance condition.
                    strSqlMOF.Append(" (Select Sum(D.c5000) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr5000, " & _
                                                    " (Select Sum(D.c2000) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr2000, " & _
                                                    "(Select Sum(D.c200) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr200, " & _
                                                    "(Select Sum(D.c25) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr25, " & _
                                                    "(Select Sum(D.c250) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as cr250, " & _
                                                    "(Select Sum(D.c10000) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr10000, " & _
                                                    "(Select Sum(D.c5000) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr5000, " & _
                                                    "(Select Sum(D.c2000) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr2000, " & _
                                                    "(Select Sum(D.c200) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr200, " & _
                                                    "(Select Sum(D.c25) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr25 , " & _
                                                    " (Select Sum(D.c250) from " & sqlMOFAcno & " D.CurrencyCode=B.CurrencyCode and D.CashierNumber=B.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "') as dr250 " & _
                                                    " from Cashier B ,users u where u.code = b.code and b.code between " & mStCashierNo & " And " & mEnCashierNo & " and (b.openingbalance<>0 or b.closingbalance<>0) and b.balancedate = '" & strSqldenoDate & "' " & sqlStrInclude & " ")
                    ' The branch filter is appended before the text is cloned into the BANK and
                    ' OTHER forms. This is what carries it into all three parts of the UNION.
                    ' Appending it after the clone would restrict only the last part.
                    If mBranchCode <> HOBRANCHCODE Then
                        strSqlMOF.Append(" and b.branchcode = " & mBranchCode)
                    End If
                    ' strSqlOther starts with the MOF text as it stands, so the MOF part is the
                    ' first part of the UNION.
                    strSqlOther.Append(strSqlMOF.ToString)
                    ' UNION removes only exact duplicate rows. Each part selects a different Type
                    ' literal, so a cashier's MOF, BANK and OTHER rows are never merged. Each
                    ' cashier yields up to three rows.
                    strSqlOther.Append(" UNION " & strSqlMOF.ToString.Replace(sqlMOFInclude, sqlBankInclude).Replace(sqlMOFAcno, sqlBankAcno))
                    ' Each Replace chain starts again from the unchanged MOF text, never from the
                    ' BANK text, so the OTHER part swaps the MOF pieces directly for the OTHER
                    ' pieces.
                    strSqlOther.Append(" UNION " & strSqlMOF.ToString.Replace(sqlMOFInclude, sqlOtherInclude).Replace(sqlMOFAcno, sqlOtherAcno))
                    ' The whole UNION is sorted by cashier and then by Type. Each cashier's MOF,
                    ' BANK and OTHER rows come together in that text order.
                    strSqlOther.Append(" order by cashiernumber ,type")
                    AddToLog("GetCashDenomination", strSqlOther.ToString)
                    ' The detail rows loaded here are bound to the main report. The same table is
                    ' also the source for the group sums computed below.
                    dtTemp = OpenDataTable(strSqlOther.ToString, "", True)

                    ' An empty result can mean, for example, that no cashier in the range had a
                    ' Cashier row with a non-zero balance for the working date.
                    If dtTemp.Rows.Count <= 0 Then
                        blndata = False
                        Return Nothing
                    End If

                    ' Copy keeps the schema and the group subtotal table starts with no rows. Its
                    ' data type checks and column names match the detail rows, so the same Compute
                    ' expressions work on both tables.
                    dtTempCR = dtTemp.Copy
                    dtTempCR.Rows.Clear()
                    ' cashiernumber is numeric. If it stayed, the loop below would add cashier
                    ' codes together into each group row. alphaCode is dropped because it names a
                    ' single cashier. DataTable column lookup ignores case, so "alphaCode" finds
                    ' the AlphaCode column.
                    dtTempCR.Columns.Remove("cashiernumber")
                    dtTempCR.Columns.Remove("alphaCode")
                    ' The same variable is reused for each of the three group rows. Each NewRow
                    ' call starts a fresh row with no values set.
                    Dim drowVDS As DataRow
                    drowVDS = dtTempCR.NewRow
                    ' Type is a string column, so it is set by hand; the loop below skips string
                    ' columns.
                    drowVDS.Item("Type") = "MOF"
                    Dim iForCol As Short
                    For iForCol = 0 To (dtTempCR.Columns.Count - 1)
                        ' Only non-string columns are summed; Type is set by hand and currencyCode
                        ' stays empty in the group rows. DisplayCoins is numeric and is summed
                        ' like the counts. With DisplayCoins 1 and three MOF cashier rows, the MOF
                        ' group row carries 3.
                        If dtTempCR.Columns.Item(iForCol).DataType.ToString <> "System.String" Then
                            ' Compute returns DBNull when no detail row of that Type exists, or
                            ' when every value is NULL. Otherwise NULLs are skipped. For example,
                            ' cr1000Tak values of 3 and NULL in two MOF rows give 3.
                            drowVDS.Item(iForCol) = dtTemp.Compute("SUM(" & dtTempCR.Columns.Item(iForCol).ColumnName & ")", "TYPE='MOF'")
                        End If
                    Next
                    ' The MOF group row is added before the BANK row is started, so the subreport
                    ' table holds the groups in MOF, BANK, OTHER order.
                    dtTempCR.Rows.Add(drowVDS)
                    drowVDS = dtTempCR.NewRow
                    ' BANK is written in the same case the query's Type literal uses, which the
                    ' Compute filter below matches.
                    drowVDS.Item("Type") = "BANK"
                    For iForCol = 0 To (dtTempCR.Columns.Count - 1)
                        If dtTempCR.Columns.Item(iForCol).DataType.ToString <> "System.String" Then
                            ' Example: BANK rows for two cashiers with dr100 of 5 and 7 give dr100
                            ' 12 in the BANK group row.
                            drowVDS.Item(iForCol) = dtTemp.Compute("SUM(" & dtTempCR.Columns.Item(iForCol).ColumnName & ")", "TYPE='BANK'")
                        End If
                    Next
                    dtTempCR.Rows.Add(drowVDS)
                    drowVDS = dtTempCR.NewRow
                    ' OTHER is set by hand for the last group row, like the other two.
                    drowVDS.Item("Type") = "OTHER"
                    For iForCol = 0 To (dtTempCR.Columns.Count - 1)
                        If dtTempCR.Columns.Item(iForCol).DataType.ToString <> "System.String" Then
                            ' Example: crcoins values of 2.5 and 4 in two OTHER rows give 6.5 in
                            ' the OTHER group row.
                            drowVDS.Item(iForCol) = dtTemp.Compute("SUM(" & dtTempCR.Columns.Item(iForCol).ColumnName & ")", "TYPE='OTHER'")
                        End If
                    Next
                    dtTempCR.Rows.Add(drowVDS)
                    ' The three group rows are the entire subreport table, and they are committed
                    ' before binding.
                    dtTempCR.AcceptChanges()

                    Dim rptCashPaid As CrystalDecisions.CrystalReports.Engine.ReportDocument
                    ' The zone-office position uses its own summary report id, the one that
                    ' carries the subtotal subreport bound below.
                    If crport.GetReport(ReportId.Cash_PaidSummary, Enums.EnumClass.RptFileTypeEnum.Crystal, True) = True Then
                        rptCashPaid = (crport.m_Report)
                        ' The detail rows go to the main report's first table, and the group rows
                        ' go to the subreport on the next line.
                        rptCashPaid.Database.Tables().Item(0).SetDataSource(CType(dtTemp, System.Data.DataTable))
                        ' This subreport binding sits outside any Try. If the report file has no
                        ' subreport by this name, the error goes to the outer handler and no
                        ' report is returned, unlike the cashier listing branch, which ignores a
                        ' missing subreport.
                        rptCashPaid.Subreports("CashPaidSummaryDABSubA4.rpt").Database.Tables().Item(0).SetDataSource(CType(dtTempCR, System.Data.DataTable))
                        Try
                            ' Areas are addressed by index here. These lines depend on the area
                            ' order inside the report file, not on names.
                            CType(rptCashPaid.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("txtHeader"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Cashier wise Summary for the date " & mWorkingDate.ToString("dd/MM/yyyy")
                            ' txtTitle receives the shared header string, while txtHeader above
                            ' carries the summary title with the working date.
                            CType(rptCashPaid.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            ' The system date and time go to Text23 in area 6, and the user line
                            ' goes to Text25 in area 1.
                            CType(rptCashPaid.ReportDefinition.Areas(6).Sections(0).ReportObjects.Item("Text23"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            CType(rptCashPaid.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Text25"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & UserID & "/" & TerminalId
                        Catch ex As Exception
                        End Try
                        rptCashPaid = Nothing
                    Else
                        Return Nothing
                    End If
                Else
                    ' Creating This table to Avoid multiple reference for the table 
                    ' in a single select statement
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        ' This name uses a different prefix from the zone-office copy, so the two
                        ' forms never collide on one terminal.
                        strTmpTable = "TMPCashier" & TerminalId & Now.ToString("ddMMyyhhmmssfftt")
                    Else
                        strTmpTable = "#TMPCashierTransactions" & TerminalId & Now.ToString("ddMMyyhhmmssfftt")
                    End If
                    ' This currency filter also tests the Cashier row B, while every subquery
                    ' matches d.currencycode to b.currencycode.
                    If CurrencyCode <> "" Then
                        sqlStrInclude = " and B.currencyCode in (" & BuildCurrencyInList(CurrencyCode) & ") "
                    End If
                    ' This form drops any working table of its name before creating one. The
                    ' zone-office form creates its copy without this step.
                    Try
                        ' Any leftover table of the same name is dropped first, so the create that
                        ' follows does not fail on a name clash. Errors from the drop are ignored
                        ' because the table usually does not exist.
                        Call DropTableExist(strTmpTable, True)
                    Catch ex As Exception
                    End Try
                    ' The working copy gets its OptionId rewritten from the linked daily
                    ' transaction before any sums run. A row is linked when TrnDate, DailyAuto and
                    ' Acno all match, and the copy is changed while CashierTransactions itself is
                    ' left alone. Every sum below filters on OptionId, so this rewrite decides
                    ' which column each row is counted in. For example, a row stored with OptionId
                    ' 14 whose daily transaction has CrDr 4 becomes OptionId 2 and is counted in
                    ' the dr columns. If the linked CrDr is 1, the same row becomes OptionId 1 and
                    ' is counted in the cr columns.
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                        ' This copy takes every row for the working date, authorised or not.
                        ' Authorisation and status are checked in each subquery instead. The
                        ' zone-office copy filters authorised rows when it creates the table.
                        strSQLGetData = " SELECT * INTO " & strTmpTable & " FROM CashierTransactions  WHERE Trndate = '" & strSqldenoDate & "';"
                        ' The added crdr column is NULL on every copied row until one of the two
                        ' updates below sets it.
                        strSQLGetData = strSQLGetData & " alter table " & strTmpTable & " add crdr smallint ;"
                        ' The first update marks rows linked to a daily transaction with CrDr
                        ' below 4 as OptionId 1 and stores that CrDr in crdr.
                        strSQLGetData = strSQLGetData & " UPDATE T SET T.OptionId=1,crdr =d.CrDr  FROM " & strTmpTable & " T, Dailytransactions D "
                        ' CrDr < 4 and CrDr > 3 split every integer CrDr into exactly one group,
                        ' so the two updates never touch the same row and their order does not
                        ' matter. Rows with no matching daily transaction keep their stored
                        ' OptionId and leave crdr NULL. Only those unlinked rows can feed the
                        ' option-specific sums for 5, 6, 8, 12 and 13 below, and the coinsDiff
                        ' columns.
                        strSQLGetData = strSQLGetData & " WHERE T.TrnDate=D.TrnDate AND T.DailyAuto=D.Auto AND T.Acno=D.Acno and d.CrDr < 4 ; "
                        ' The second update marks linked rows with CrDr above 3 as OptionId 2,
                        ' again storing the CrDr in crdr.
                        strSQLGetData = strSQLGetData & " UPDATE T SET T.OptionId=2,crdr =d.CrDr FROM " & strTmpTable & " T, Dailytransactions D "
                        strSQLGetData = strSQLGetData & " WHERE T.TrnDate=D.TrnDate AND T.DailyAuto=D.Auto AND T.Acno=D.Acno and d.CrDr > 3; "
                        ' All five statements are sent together in one ExecuteQuery call,
                        ' separated by semicolons.
                        ExecuteQuery(strSQLGetData, False, 180)
                    ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        ' The Oracle copy is also permanent and is dropped in Finally. It gains a
                        ' crdr column that stays NULL; OptionId alone marks the linked rows here.
                        strSQLGetData = " create table " & strTmpTable & " as select * FROM CashierTransactions  where  Trndate = '" & strSqldenoDate & "'"
                        ' The Oracle copy takes every row of the working date, authorised or not,
                        ' the same as the SQL Server copy.
                        ExecuteQuery(strSQLGetData, True, 180)
                        ' crdr is added so that the coinsDiff subqueries, which test d.crdr, find
                        ' the column on both databases.
                        ExecuteQuery("alter table " & strTmpTable & " add crdr smallint", True, 180)

                        ' The Oracle updates, like the SQL Server form, rewrite only the copied
                        ' row that itself matches on TrnDate, DailyAuto and Acno.
                        strSQLGetData = " UPDATE " & strTmpTable & " T SET OptionId= 1 where exists "
                        strSQLGetData = strSQLGetData & " (select 1 FROM Dailytransactions D "
                        strSQLGetData = strSQLGetData & " WHERE T.TrnDate=D.TrnDate AND T.DailyAuto=D.Auto AND T.Acno=D.Acno and d.CrDr < 4) "
                        ' Runs the received update. On Oracle, each statement goes through its own
                        ' ExecuteQuery call.
                        ExecuteQuery(strSQLGetData, True, 180)
                        strSQLGetData = " UPDATE " & strTmpTable & " T SET OptionId= 2 where exists "
                        strSQLGetData = strSQLGetData & " (select 1 FROM Dailytransactions D "
                        strSQLGetData = strSQLGetData & " WHERE T.TrnDate=D.TrnDate AND T.DailyAuto=D.Auto AND T.Acno=D.Acno and d.CrDr > 3) "

                        ' Runs the paid update. Together with the update above, every copied row
                        ' with a matching daily transaction whose CrDr is not NULL ends with
                        ' OptionId 1 or 2.
                        ExecuteQuery(strSQLGetData, True, 180)
                    End If

                    ' For this bank nature, opening counts are not read from the stored p columns.
                    ' They are summed from the day's OptionId 5 rows that remained after the
                    ' rewrite above. Each subquery is tied to the cashier's branch and currency,
                    ' and an empty sum yields NULL, not 0.
                    If pBankNature = BankNatureEnum.Cooperative_Specified_Bank Then
                        ' Example: two unlinked OptionId 5 rows with c500 of 4 and 6 give p500 =
                        ' 10 for that cashier.
                        strSQLGetData = "select " & DisplayCoins & " as DisplayCoins , b.code as cashiernumber,u.AlphaCode, (Select sum(d.c1000) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 5 and d.authorised=1 and " & _
                                        "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                        " and d.currencycode=b.currencycode) as p1000, " & _
                                        " (Select sum(d.c500) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 5 and d.authorised=1 and " & _
                                        "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                        " and d.currencycode=b.currencycode) as p500, " & _
                                        " (Select sum(d.c250) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 5 and d.authorised=1 and " & _
                                        "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                        " and d.currencycode=b.currencycode) as p250, " & _
                                        " (Select sum(d.c100) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 5 and d.authorised=1 and " & _
                                        "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                        " and d.currencycode=b.currencycode) as p100, " & _
                                        " (Select sum(d.c50) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 5 and d.authorised=1 and " & _
                                        "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                        " and d.currencycode=b.currencycode) as p50, " & _
                                        " (Select sum(d.c20) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 5 and d.authorised=1 and " & _
                                        "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                        " and d.currencycode=b.currencycode) as p20, " & _
                                        " (Select sum(d.c10) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 5 and d.authorised=1 and " & _
                                        "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                        " and d.currencycode=b.currencycode) as p10, " & _
                                        " (Select sum(d.c5) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 5 and d.authorised=1 and " & _
                                        "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                        " and d.currencycode=b.currencycode) as p5, " & _
                                        " (Select sum(d.c2) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 5 and d.authorised=1 and " & _
                                        "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' and d.currencycode=b.currencycode) as p2, " & _
                                        " (Select sum(d.c1) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 5 and d.authorised=1 and " & _
                                        "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                        " and d.currencycode=b.currencycode) as p1, " & _
                                        " (Select sum(d.coins) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 5 and d.authorised=1 and " & _
                                        "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                        " and d.currencycode=b.currencycode) as pcoins, " & _
                                        " (Select sum(d.Coin1) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 5 and d.authorised=1 and " & _
                                        "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                        " and d.currencycode=b.currencycode) as pcoins1, " & _
                                        " (Select sum(d.Coin2) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 5 and d.authorised=1 and " & _
                                        "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                        " and d.currencycode=b.currencycode) as pcoins2, " & _
                                        " (Select sum(d.Coin5) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 5 and d.authorised=1 and " & _
                                        "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                        " and d.currencycode=b.currencycode) as pcoins5, " & _
                                        " (Select sum(d.Coin10) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 5 and d.authorised=1 and " & _
                                        "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' and d.currencycode=b.currencycode) as pcoins10, "
                    Else
                        ' The other bank natures take opening counts from the Cashier row for the
                        ' balance date. Position and day figures then come from different tables.
                        strSQLGetData = "select " & DisplayCoins & " as DisplayCoins , b.code as cashiernumber,u.AlphaCode,b.p1000,b.p500,b.p250,b.p100,b.p50,b.p20,b.p10,b.p5,b.p2,b.p1,b.pcoins,b.pcoin1 as  pcoins1,b.pcoin2 as pcoins2,b.pcoin5 as pcoins5,b.pcoin10 as pcoins10, "
                    End If

                    ' The Tak columns sum OptionId 6 rows separately from the received and paid
                    ' columns. The rewrite above removes 6 from any row it linked.
                    strSQLGetData = strSQLGetData & " (Select sum(d.c1000) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr1000Tak, " & _
                                      " (Select sum(d.c500) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr500Tak, " & _
                                      " (Select sum(d.c100) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr100Tak, " & _
                                      " (Select sum(d.c50) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr50Tak, " & _
                                      " (Select sum(d.c20) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr20Tak, " & _
                                      " (Select sum(d.c10) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr10Tak, " & _
                                      " (Select sum(d.c5) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr5Tak, " & _
                                      " (Select sum(d.c2) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr2Tak, " & _
                                      " (Select sum(d.c1) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' and d.currencycode=b.currencycode) as cr1Tak, " & _
                                      " (Select sum(d.coins) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as crCoinsTak, " & _
                                       " (Select sum(d.C250) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr250Tak, " & _
                                      " (Select sum(d.Coin1) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr1CoinsTak, " & _
                                         " (Select sum(d.Coin2) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr2CoinsTak, " & _
                                         " (Select sum(d.Coin5) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr5CoinsTak, " & _
                                         " (Select sum(d.Coin10) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' and d.currencycode=b.currencycode) as cr10CoinsTak, "

                    ' The received predicate is chosen once and reused by every cr column,
                    ' including cr10000 to cr250 further down, so all received denominations
                    ' follow the same bank-nature rule.
                    Dim strCrOptionFilter As String
                    ' OptionId 5 is left out of the received filter for this bank nature because
                    ' those rows already form the opening columns. With it included, 10 notes of
                    ' 1000 on an OptionId 5 row would show both as p1000 = 10 and as 10 more in
                    ' cr1000.
                    If pBankNature = BankNatureEnum.Cooperative_Specified_Bank Then
                        ' Example: for this bank nature, an unlinked OptionId 5 row counts only in
                        ' the p columns, and a rewritten OptionId 1 row counts only in the cr
                        ' columns.
                        strCrOptionFilter = " and (d.optionid =1 or d.optionid =9 or d.optionid=13) "
                    Else
                        ' The other bank natures also count unlinked OptionId 5 rows as received,
                        ' together with 1, 9 and 13.
                        strCrOptionFilter = " and (d.optionid =1 or d.optionid =9 or d.optionid =5 or d.optionid=13) "
                    End If

                    ' Every cr subquery applies the same cashier, branch, date, currency,
                    ' authorisation and status conditions as the p and Tak subqueries. Only the
                    ' option predicate and the summed column change.
                    strSQLGetData = strSQLGetData & " (Select Sum(D.c1000) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as cr1000, " & _
                                    " (Select Sum(D.c500) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as cr500, " & _
                                    " (Select Sum(D.c100) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as cr100, " & _
                                    " (Select Sum(D.c50) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as cr50, " & _
                                    " (Select Sum(D.c20) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as cr20, " & _
                                    " (Select Sum(D.c10) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as cr10, " & _
                                    " (Select Sum(D.c5) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as cr5, " & _
                                    " (Select Sum(D.c2) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as cr2, " & _
                                    " (Select Sum(D.c1) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as cr1, " & _
                                    " (Select Sum(D.coins) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as crcoins, " & _
                                     " (Select Sum(D.C250) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as cr250, " & _
                                    " (Select Sum(D.Coin1) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as cr1coins, " & _
                                     " (Select Sum(D.Coin2) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as cr2coins, " & _
                                     " (Select Sum(D.Coin5) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as cr5coins, " & _
                                     " (Select Sum(D.Coin10) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as cr10coins, "
                    ' Paid sums take OptionId 2, 10, 8 and 12 after the rewrite. Rows rewritten to
                    ' 2 land here along with the unlinked rows of the other three options.
                    strSQLGetData = strSQLGetData & " (Select Sum(D.c1000) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as dr1000, " & _
                                    " (Select Sum(D.c500) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as dr500, " & _
                                    " (Select Sum(D.c100) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as dr100, " & _
                                    " (Select Sum(D.c50) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as dr50, " & _
                                    " (Select Sum(D.c20) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as dr20, " & _
                                    " (Select Sum(D.c10) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as dr10, " & _
                                    " (Select Sum(D.c5) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as dr5, "


                    ' The paid list continues with the same predicate as dr1000, followed by the
                    ' Tak and cr sums for the higher denominations.
                    strSQLGetData = strSQLGetData & " (Select Sum(D.c2) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as dr2, " & _
                                    " (Select Sum(D.c1) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as dr1, " & _
                                    " (Select Sum(D.coins) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as drcoins, " & _
                                    " (Select Sum(D.C250) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as dr250, " & _
                                       " (Select Sum(D.Coin1) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as dr1coins, " & _
                                    " (Select Sum(D.Coin2) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as dr2coins, " & _
                                    " (Select Sum(D.Coin5) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as dr5coins, " & _
                                    " (Select Sum(D.Coin10) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                    "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                    " and d.currencycode=b.currencycode) as dr10coins, " & _
                                    " b.currencyCode, " & _
                                     " (Select sum(d.c10000) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr10000Tak, " & _
                                      " (Select sum(d.c5000) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr5000Tak, " & _
                                      " (Select sum(d.c2000) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr2000Tak, " & _
                                      " (Select sum(d.c200) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr200Tak, " & _
                                      " (Select sum(d.c25) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr25Tak, " & _
                                      "(Select sum(d.c250) from " & strTmpTable & " D where D.CashierNumber=B.code and d.optionid = 6 and d.authorised=1 and " & _
                                      "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                      " and d.currencycode=b.currencycode) as cr250Tak, " & _
                                      "(Select Sum(D.c10000) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                   "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                   " and d.currencycode=b.currencycode) as cr10000, "

                    ' coinsDiff and coinsDiffCR sum only Coin1, and only from OptionId 12 and 13
                    ' rows whose crdr is NULL or 0. These are rows the rewrite above did not link
                    ' to a daily transaction. All other rows of those options were turned into 1
                    ' or 2.
                    strSQLGetData = strSQLGetData & " (Select Sum(D.c5000) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                   "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                   " and d.currencycode=b.currencycode) as cr5000, " & _
                                   " (Select Sum(D.c2000) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                   "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                   " and d.currencycode=b.currencycode) as cr2000, " & _
                                   "(Select Sum(D.c200) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                   "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                   " and d.currencycode=b.currencycode) as cr200, " & _
                                   "(Select Sum(D.c25) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                   "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                   " and d.currencycode=b.currencycode) as cr25, " & _
                                   "(Select Sum(D.c250) from " & strTmpTable & " D where D.CashierNumber=b.code " & strCrOptionFilter & " and d.authorised=1 and " & _
                                   "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                   " and d.currencycode=b.currencycode) as cr250, " & _
                                   "(Select Sum(D.c10000) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                   "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                   " and d.currencycode=b.currencycode) as dr10000, " & _
                                   "(Select Sum(D.c5000) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                   "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                   " and d.currencycode=b.currencycode) as dr5000, " & _
                                   "(Select Sum(D.c2000) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                   "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                   " and d.currencycode=b.currencycode) as dr2000, " & _
                                   "(Select Sum(D.c200) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                   "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                   " and d.currencycode=b.currencycode) as dr200, " & _
                                   "(Select Sum(D.c25) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                   "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                   " and d.currencycode=b.currencycode) as dr25 , " & _
                                   " (Select Sum(D.c250) from " & strTmpTable & " D where D.CashierNumber=b.code and (d.optionid =2 or d.optionid =10 or d.optionid =8 or d.optionid=12) and d.authorised=1 and " & _
                                   "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                   " and d.currencycode=b.currencycode) as dr250, " & _
                                  " (Select Sum(D.Coin1) from " & strTmpTable & " D where D.CashierNumber=b.code and (" & IsNullForSQL & "(d.crdr,0) = 0 and d.optionid =12 ) and d.authorised=1 and " & _
                                  "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                  " and d.currencycode=b.currencycode) as coinsDiff, " & _
                                    " (Select Sum(D.Coin1) from " & strTmpTable & " D where D.CashierNumber=b.code and (" & IsNullForSQL & "(d.crdr,0) = 0 and d.optionid =13 ) and d.authorised=1 and " & _
                                  "(" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5) and d.branchcode =b.branchcode and d.Trndate = '" & strSqldenoDate & "' " & _
                                  " and d.currencycode=b.currencycode) as coinsDiffCR " & _
                                  " from Cashier B ,users u where u.code = b.code and b.code between " & mStCashierNo & " And " & mEnCashierNo & _
                                  " and b.balancedate = '" & strSqldenoDate & "' " & sqlStrInclude & "  "

                    ' A head-office run skips this filter and lists cashiers from all branches in
                    ' the range.
                    If mBranchCode <> HOBRANCHCODE Then
                        strSQLGetData = strSQLGetData & " and b.branchcode = " & mBranchCode
                    End If

                    AddToLog("GetCashDenomination", strSQLGetData)
                    ' Position rows are read from Cashier B. Each Cashier row in the range for the
                    ' working date gives one row, even if every sum in it is NULL.
                    dtTemp = OpenDataTable(strSQLGetData, "", True)

                    ' An empty result means no Cashier row in the range matched the working date,
                    ' Users, branch and currency conditions.
                    If dtTemp.Rows.Count <= 0 Then
                        blndata = False
                        Return Nothing
                    End If

                    Dim rptCashPaid As CrystalDecisions.CrystalReports.Engine.ReportDocument
                    ' The non-zone position uses the Cash_Paid report. Only its main table is
                    ' bound; no subreport is bound here.
                    If crport.GetReport(ReportId.Cash_Paid, Enums.EnumClass.RptFileTypeEnum.Crystal, True) = True Then
                        rptCashPaid = (crport.m_Report)
                        ' The whole position result is bound to the report's first table.
                        rptCashPaid.Database.Tables().Item(0).SetDataSource(CType(dtTemp, System.Data.DataTable))

                        Try
                            ' Areas 3 and 4 are shown whatever the row count, since both arms set
                            ' the same flags.
                            If dtTemp.Rows.Count <= 1 Then
                                rptCashPaid.ReportDefinition.Areas(3).Sections(0).SectionFormat.EnableSuppress = False
                                rptCashPaid.ReportDefinition.Areas(4).Sections(0).SectionFormat.EnableSuppress = False
                            Else
                                rptCashPaid.ReportDefinition.Areas(3).Sections(0).SectionFormat.EnableSuppress = False
                                rptCashPaid.ReportDefinition.Areas(4).Sections(0).SectionFormat.EnableSuppress = False
                            End If
                            ' The header shows the working date, which is also the date every
                            ' position query used.
                            CType(rptCashPaid.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("txtHeader"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Cashier wise Summary for the date " & mWorkingDate.ToString("dd/MM/yyyy")
                            CType(rptCashPaid.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(rptCashPaid.ReportDefinition.Areas(6).Sections(0).ReportObjects.Item("Text23"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            CType(rptCashPaid.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Text25"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & UserID & "/" & TerminalId
                        Catch ex As Exception
                        End Try
                        rptCashPaid = Nothing
                    Else
                        Return Nothing
                    End If
                End If
            ElseIf (mDenomination = 1 Or mDenomination = 2) And mTypeScroll = 4 Then
                ' The vault position ignores the cashier range: it always takes vault codes 1 to
                ' 9999 and filters by the vault's branch even for head office. Users is joined on
                ' the vault code. Received is OptionId 1 and paid is 2, with no rewrite step. Any
                ' sum with no rows is NULL.
                strSQLGetData = "select " & DisplayCoins & " as DisplayCoins , b.vaultcode as cashiernumber,u.AlphaCode,b.p1000,b.p500,b.p250,b.p100,b.p50,b.p20,b.p10,   b.p5,b.p2,b.p1,b.pcoins, b.p250,b.PCoin1,b.PCoin2,b.PCoin5,b.PCoin10,  m.currencycode,   " & _
                                "(Select Sum(D.c1000) from vaulttransactions D where D.vaultcode=b.vaultcode and    (d.optionid =1 ) and d.authorised=1   and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode   and  d.Trndate = '" & strSqldenoDate & "') as cr1000,    " & _
                                "(Select Sum(D.c500) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =1 )    and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as cr500,     " & _
                                "(Select Sum(D.c100) from vaulttransactions D where D.vaultcode=b.vaultcode and    (d.optionid =1 )   and d.authorised=1 and   (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as cr100,    " & _
                                "(Select Sum(D.c50) from vaulttransactions D    where D.vaultcode=b.vaultcode and (d.optionid =1     ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as cr50,     " & _
                                "(Select Sum(D.c20)    from vaulttransactions D where D.vaultcode=b.vaultcode and    (d.optionid =1) and d.authorised=1    and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as cr20,    " & _
                                "(Select Sum(D.c10) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =1    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as cr10,     " & _
                                "(Select Sum(D.c5)   from vaulttransactions D where D.vaultcode=b.vaultcode and   (d.optionid =1 ) and    d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as cr5,     " & _
                                "(Select Sum(D.c2) from   vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =1    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or   " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "')   as cr2,  " & _
                                "(Select Sum(D.c1) from vaulttransactions D where D.vaultcode=b.vaultcode and   (d.optionid =1 ) and d.authorised=1   and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as cr1,  " & _
                                "(Select Sum(D.coins) from vaulttransactions D where    D.vaultcode=b.vaultcode and (d.optionid =1)   and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as crcoins,    " & _
                                "(Select Sum(D.c250) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =1    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as cr250,     " & _
                                "(Select Sum(D.Coin1) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =1    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as cr1coins,     " & _
                                "(Select Sum(D.Coin2) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =1    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as cr2coins,     " & _
                                "(Select Sum(D.Coin5) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =1    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as cr5coins,     " & _
                                "(Select Sum(D.Coin10) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =1    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as cr10coins,     " & _
                                "(Select Sum(D.c1000)    from vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =2    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or    " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as dr1000,     " & _
                                "(Select Sum(D.c500) from vaulttransactions D where D.vaultcode=b.vaultcode    and (d.optionid =2) and d.authorised=1   and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as dr500,   " & _
                                "(Select Sum(D.c100) from vaulttransactions D    where D.vaultcode=b.vaultcode and (d.optionid =2    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as dr100,    " & _
                                "(Select Sum(D.c50)    from vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =2    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or   " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as dr50,    " & _
                                "(Select Sum(D.c20) from vaulttransactions D where D.vaultcode=b.vaultcode and    (d.optionid =2) and d.authorised=1 and   (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as dr20,    " & _
                                "(Select Sum(D.c10) from vaulttransactions D where    D.vaultcode=b.vaultcode and (d.optionid =2 )   and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as dr10,     " & _
                                "(Select Sum(D.c5) from    vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =2    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or   " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as  dr5,     " & _
                                "(Select Sum(D.c2) from vaulttransactions D where D.vaultcode=b.vaultcode and    (d.optionid =2 ) and d.authorised=1    and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as dr2,   " & _
                                "(Select Sum(D.c1) from vaulttransactions D where    D.vaultcode=b.vaultcode and (d.optionid =2 )   and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as dr1,  " & _
                                "(Select Sum(D.coins)   from vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =2 ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or   " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as    drcoins,    " & _
                                "(Select Sum(D.C250) from vaulttransactions D where    D.vaultcode=b.vaultcode and (d.optionid =2 )   and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as dr250,     " & _
                                "(Select Sum(D.Coin1)   from vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =2 ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or   " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as    drcoins1,   " & _
                                "(Select Sum(D.Coin2)   from vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =2 ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or   " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as    drcoins2,   " & _
                                "(Select Sum(D.Coin5)   from vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =2 ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or   " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as    drcoins5,   " & _
                                "(Select Sum(D.Coin10)   from vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =2 ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or    " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as    drcoins10,   " & _
                                "(Select Sum(D.c10000) from vaulttransactions D where D.vaultcode=b.vaultcode and    (d.optionid =1) and d.authorised=1    and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode   and    d.Trndate = '" & strSqldenoDate & "') as cr10000,    " & _
                                "(Select Sum(D.c5000) from vaulttransactions D    where D.vaultcode=b.vaultcode and (d.optionid =1   ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as cr5000,    " & _
                                "(Select Sum(D.c2000) from vaulttransactions D where D.vaultcode=b.vaultcode and   (d.optionid =1 ) and d.authorised=1    and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and  d.Trndate = '" & strSqldenoDate & "') as cr2000,   " & _
                                "(Select Sum(D.c200) from vaulttransactions D   where D.vaultcode=b.vaultcode and (d.optionid =1    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and  d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as cr200,   " & _
                                "(Select Sum(D.c25)    from vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =1     ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or   " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as cr25,   " & _
                                "(Select Sum(D.c10000) from vaulttransactions D where D.vaultcode=b.vaultcode and    (d.optionid =2 ) and d.authorised=1 and   (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as dr10000,   " & _
                                "(Select Sum(D.c5000) from vaulttransactions D    where D.vaultcode=b.vaultcode and (d.optionid =2    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as dr5000,    " & _
                                "(Select Sum(D.c2000)    from vaulttransactions D where D.vaultcode=b.vaultcode and (d.optionid =2    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or   " & IsNullForSQL & "(d.status,0)=5)    and d.branchcode =m.branchcode    and d.Trndate = '" & strSqldenoDate & "') as dr2000,    " & _
                                "(Select Sum(D.c200) from vaulttransactions D where D.vaultcode=b.vaultcode and   (d.optionid =2 ) and d.authorised=1   and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as dr200,   " & _
                                "(Select Sum(D.c25) from vaulttransactions D    where D.vaultcode=b.vaultcode and (d.optionid =2    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as dr25 ,  " & _
                                "(Select Sum(D.c250) from vaulttransactions D    where D.vaultcode=b.vaultcode and (d.optionid =2    ) and d.authorised=1 and (" & IsNullForSQL & "(d.status,0)=0 or " & IsNullForSQL & "(d.status,0)=5)   and d.branchcode =m.branchcode   and d.Trndate = '" & strSqldenoDate & "') as dr250  from vaultbalances B    ,users u ,vaultmaster m   where u.code = b.vaultcode and b.vaultcode between 1 And 9999 and (b.openingbalance<>0    or b.closingbalance<>0) and b.balancedate = '" & strSqldenoDate & _
                                "'  and m.code=b.vaultcode   and m.branchcode = " & mBranchCode & ""
                AddToLog("GetCashDenomination", strSQLGetData)
                ' Gives one row per vault balance row of the working date that has a non-zero
                ' opening or closing balance, a Users row and a VaultMaster row in the branch.
                dtTemp = OpenDataTable(strSQLGetData, "", True)
                ' Checked before the vault summary report is loaded.
                If dtTemp.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                End If
                Dim rptCashPaid As CrystalDecisions.CrystalReports.Engine.ReportDocument
                ' The vault position has its own report id. As in the non-zone cashier position,
                ' only the main table is bound.
                If crport.GetReport(ReportId.Cash_PaidVault, Enums.EnumClass.RptFileTypeEnum.Crystal, True) = True Then
                    rptCashPaid = (crport.m_Report)
                    ' dtTemp goes to the first table of the vault summary report, with no
                    ' subreport.
                    rptCashPaid.Database.Tables().Item(0).SetDataSource(CType(dtTemp, System.Data.DataTable))
                    Try
                        ' As in the cashier position report, both arms leave areas 3 and 4 shown.
                        If dtTemp.Rows.Count <= 1 Then
                            rptCashPaid.ReportDefinition.Areas(3).Sections(0).SectionFormat.EnableSuppress = False
                            rptCashPaid.ReportDefinition.Areas(4).Sections(0).SectionFormat.EnableSuppress = False
                        Else
                            rptCashPaid.ReportDefinition.Areas(3).Sections(0).SectionFormat.EnableSuppress = False
                            rptCashPaid.ReportDefinition.Areas(4).Sections(0).SectionFormat.EnableSuppress = False
                        End If
                        ' The vault summary title also uses the working date.
                        CType(rptCashPaid.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("txtHeader"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Vault Summary for the date " & mWorkingDate.ToString("dd/MM/yyyy")
                        CType(rptCashPaid.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("txtTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(rptCashPaid.ReportDefinition.Areas(6).Sections(0).ReportObjects.Item("Text23"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(rptCashPaid.ReportDefinition.Areas(1).Sections(0).ReportObjects.Item("Text25"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & UserID & "/" & TerminalId
                    Catch ex As Exception
                    End Try
                    rptCashPaid = Nothing
                Else
                    Return Nothing
                End If
            End If
            ' This line is reached after a block loaded its report, or when no block matched at
            ' all. In both cases blndata becomes True. Early Returns of Nothing set blndata to
            ' False only on the empty-result paths. A failed GetReport or an empty cashier query
            ' leaves the caller's value as it was.
            blndata = True
            ' If a block ran, this is the document its GetReport call loaded. If no block matched,
            ' GetReport was never called, and this returns whatever crport.m_Report holds on a new
            ' clsCallReport.
            Return crport.m_Report
        Catch ex As Exception
            ' Every failure not caught by an inner Try, including errors from the report engine,
            ' is rethrown as the exception LANVOVEXError builds, tagged with this function's name
            ' and g_modName.
            Throw LANVOVEXError(ex, "GetCashDenomination", g_modName, True)
        Finally
            ' Finally also runs on every early Return. dtTemp is not disposed here because it was
            ' bound to the returned report.
            If Not IsNothing(dtTempDR) Then
                ' Each table is emptied, disposed and released. The IsNothing test only skips a
                ' variable that is already Nothing.
                dtTempDR.Clear()
                dtTempDR.Dispose()
                dtTempDR = Nothing
            End If
            ' dtGrand is filled only by the vault listing. In every other block it is the empty
            ' table created at the start, and it is disposed the same way.
            If Not IsNothing(dtGrand) Then
                dtGrand.Clear()
                dtGrand.Dispose()
                dtGrand = Nothing
            End If
            ' dtTempCR is filled by the cashier sub-listing or the zone-office group rows.
            ' Otherwise it is the empty table created at the start.
            If Not IsNothing(dtTempCR) Then
                dtTempCR.Clear()
                dtTempCR.Dispose()
                dtTempCR = Nothing
            End If
            ' Only the Oracle working tables are permanent, so only they are dropped by name.
            ' strTmpTable stays empty unless a cashier-position run built one. On SQL Server the
            ' connection is closed instead.
            Select Case DBType
                Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                    If strTmpTable <> "" Then
                        ' strTmpTable is set only in the cashier-position blocks, the only ones
                        ' that create a working table, so only their Oracle copies are dropped
                        ' here.
                        DropTableExist(strTmpTable, True)
                    End If
                Case Enums.EnumClass.DataBaseTypeEnum.SQLServer
                    ' No DROP is issued on SQL Server. cnClose runs for every SQL Server call,
                    ' whichever block ran.
                    Call cnClose()
            End Select
        End Try

    End Function

    ''' <summary>
    ''' Builds the text inside an SQL IN (...) from a comma-separated list. Items are trimmed. An
    ''' item of ASCII digits only is emitted bare, and anything else is quoted with inner quotes
    ''' doubled. One pair of surrounding single quotes is removed first, so callers may pass codes
    ''' quoted or not. For example, " 1, 'USD' ,A'B" becomes 1,'USD','A''B'.
    ''' </summary>
    Private Function BuildCurrencyInList(ByVal codes As String) As String
        ' Collects the formatted items in input order. Duplicates are kept, so "1,1" yields 1,1.
        Dim items As New System.Collections.Generic.List(Of String)
        ' Splits on commas only, so a comma inside a quoted code also splits it. For example,
        ' "A,,B" gives three items, with an empty one in the middle.
        For Each part As String In codes.Split(","c)
            ' Trimming happens before the digit test and the quote test, so " 12 " counts as the
            ' number 12.
            Dim item As String = part.Trim()
            ' An empty item is not counted as a number, so it is never emitted as a bare value.
            Dim isNumber As Boolean = item.Length > 0
            ' An item made only of digits, such as "840", stays bare. "84a" fails the test at its
            ' last character.
            For Each ch As Char In item
                ' Only ASCII 0 to 9 count as digits, so other Unicode digits are quoted.
                If ch < "0"c OrElse ch > "9"c Then
                    isNumber = False
                    Exit For
                End If
            Next
            ' Example: "840" is added as 840, with no quotes.
            If isNumber Then
                items.Add(item)
            Else
                ' The length check keeps a lone quote character from being stripped to nothing by
                ' Substring.
                If item.Length >= 2 AndAlso item.StartsWith("'") AndAlso item.EndsWith("'") Then
                    ' Example: 'USD' becomes USD here and is quoted again below as 'USD'. A lone '
                    ' is not stripped and ends up as four quote characters.
                    item = item.Substring(1, item.Length - 2)
                End If
                ' Doubling every remaining quote keeps an item as one SQL string literal.
                items.Add("'" & item.Replace("'", "''") & "'")
            End If
        Next
        ' Example: the items 1 and 'USD' give 1,'USD', ready to sit between the parentheses of an
        ' IN clause.
        Return String.Join(",", items.ToArray())
    End Function
#End Region
End Class
