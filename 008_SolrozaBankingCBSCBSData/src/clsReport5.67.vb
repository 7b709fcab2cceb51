' Finds the accounts whose summed deposit and withdrawal amounts over a date range fall inside an
' amount band. GetAboveTenLackNewBCCB first unions the authorised transactions into the view
' Above1Lacktmp. When the range ends on the working date these come from DailyTransactions, and
' each month's table is added as well. Along the way it fills two numbered work tables. It then
' joins the view to Accounts and to the branch or customer row, writing a temporary table with one
' Deposit and one WithDrawn amount per row. Those statements run here, but the grouped query it
' returns is only text, so the caller must run it while that temporary table still exists.
Option Explicit On

Imports System.Text
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsReport5
    Inherits clsCommon


    ''' <summary>
    ''' Returns the SQL text of the final grouped query, not its rows. Stdate to EnDate bounds every
    ''' transaction select. StCurrentAmount to EnCurrentAmount bounds each account's summed total.
    ''' The account-type and account-number ranges are applied only when both ends are above 0. A
    ''' blank or ALL currency code means no currency filter. pBaseType 1 or 2 takes the address from
    ''' the branch rather than the customer.
    ''' </summary>
    Function GetAboveTenLackNewBCCB(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal StCurrentAmount As Decimal,
                                    ByVal EnCurrentAmount As Decimal, ByVal intCredit As Integer, ByVal intTrn As Integer, ByVal intOptCon As Integer, ByVal intOptInd As Integer,
                                    ByVal stAcno As Double, ByVal EnAcno As Double, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer,
                                         Optional ByVal mCurrencyCode As String = "", Optional ByVal stAcType As Integer = 0, Optional ByVal enAcType As Integer = 0,
                                         Optional ByVal pPO_DD_All As Short = 0, Optional ByVal pBaseType As Short = 0, Optional ByRef pGetDataTableOnly As Boolean = False,
                                         Optional ByVal intOptDaily As Integer = 0) As String
        Dim sSql1 As New StringBuilder
        Dim sSqlRemarks, sSqlAcType, sSqlDr1, sSqlcr, sSqlAcc, sSqlAc, sSqlCond, sSqlTmp, sSqlInto, sSqlIntoFrom, strTmpConsCrInt, strTmpConsCr As String
        Dim sSqlSearch, sSqlPoDd As StringBuilder
        sSqlAc = String.Empty
        sSqlAcType = String.Empty
        sSqlCond = String.Empty
        sSqlDr1 = String.Empty
        sSqlRemarks = String.Empty
        sSqlAcc = String.Empty

        Dim SqlStr As StringBuilder
        Dim StEntryDate As Date
        Dim strExcludeDailyTransactions As Boolean
        Dim strTableName, sSqlTmpQuery As String
        Dim bytCur As Byte
        Dim strSql As String

        Try

            ' Single quotes are doubled because the currency code is pasted into SQL string
            ' literals. The value is trimmed and uppercased here, so every filter built below
            ' uses the same form.
            mCurrencyCode = (mCurrencyCode & "").Trim.ToUpper.Replace("'", "''")
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' The table name is a time stamp plus a random number from 0 to 999, so calls made
                ' close together rarely collide. For example, 03:15:02 with 417 gives
                ' tmpAbTenLac031502417, and its work tables add 1 and 2 to that name.
                sSqlTmp = "tmpAbTenLac" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                sSqlInto = " create table "
                sSqlIntoFrom = " as select * from "
            Else
                ' Other database types get a # name and fill it with SELECT INTO instead of CREATE
                ' TABLE AS.
                sSqlTmp = "#tmpAboveTenLac" & Now.ToString("hhmmss") & Int(Rnd() * 1000)
                sSqlInto = " select * into "
                sSqlIntoFrom = " from "
            End If

            sSqlTmpQuery = ""
            ' The loop starts from the 1st of Stdate's month, so a start date of 15 March still
            ' visits the March table.
            StEntryDate = DateSerial(Stdate.Year, Stdate.Month, 1)

            SqlStr = New StringBuilder
            sSqlSearch = New StringBuilder ' in this table search criteria of transaction will be saved first for all trnmonth table,
            'and then daily trn table later from this table we can take sum of amount of 
            'Consolidatedby CrDr,Description,acno,Name group and compared with input condition
            sSqlPoDd = New StringBuilder
            ' The view name is fixed rather than per call, so any earlier Above1Lacktmp is dropped
            ' before the union below recreates it.
            DropView("Above1Lacktmp", True)
            ' DailyTransactions is read only when the range ends on the working date, and only
            ' that select adds type < 26.
            If EnDate = mWorkingDate Then
                sSqlTmpQuery = "DailyTransactions"
                ' SqlStr builds the view's union, while sSqlSearch and sSqlPoDd feed work tables 1
                ' and 2 and get their own filters.
                SqlStr.Append(" select BranchCode, TransactionCode, TrnDate, TDBatchNumber, CurrencyCode, Acno, " &
                    "Amount, CrDr, AcType, Operator, Supervisor,vouchertype,VoucherTakenFrom, status, authorised from " &
                   sSqlTmpQuery & " where status = 0 and authorised=1 and type <26 " &
                    " and TrnDate between '" & GetDateStringForSQL(Stdate, False) & _
                  "' and '" & GetDateStringForSQL(EnDate, False) & "'  ")
                sSqlSearch.Append(" select BranchCode, TransactionCode, TrnDate, TDBatchNumber, CurrencyCode, Acno, " &
                    "Amount, CrDr, AcType, Operator, Supervisor,vouchertype,VoucherTakenFrom, status, authorised from " &
                   sSqlTmpQuery & " where status = 0 and authorised=1 and type <26 " &
                    " and TrnDate between '" & GetDateStringForSQL(Stdate, False) & _
                  "' and '" & GetDateStringForSQL(EnDate, False) & "'  ")

                sSqlPoDd.Append(" select BranchCode, TransactionCode, TrnDate, TDBatchNumber, CurrencyCode, Acno, " &
                    "Amount, CrDr, AcType, Operator, Supervisor,vouchertype,VoucherTakenFrom, status, authorised from " & sSqlTmpQuery &
                                " where status = 0 and authorised=1 and type <26 " &
                    " and TrnDate between '" & GetDateStringForSQL(Stdate, False) & _
                  "' and '" & GetDateStringForSQL(EnDate, False) & "'  ")

                ' The account-type range narrows only the work-table 1 select, not the view.
                If stAcType > 0 And enAcType > 0 Then
                    sSqlSearch.Append(" and actype between " & stAcType & " and " & enAcType)
                End If
                If stAcno > 0 And EnAcno > 0 Then
                    sSqlSearch.Append(" and acno between " & stAcno & " and " & EnAcno)
                    ' The work-table 2 select also keeps rows for any account listed in the
                    ' branchhoaccounts columns, even outside the range.
                    sSqlPoDd.Append(" and (( acno between " & stAcno & " and " & EnAcno & ")")
                    sSqlPoDd.Append("or (acno in(select hoaccountnumber from branchhoaccounts)) " &
                                    "   or (acno in(select BrHOAcno from branchhoaccounts))  " &
                      " or (acno in(select hoacforinterbranch from branchhoaccounts))  " &
                       " or (acno in(select BranchGLAcNo from branchhoaccounts))  " &
                      " or (acno in(select ImprestGLAc from branchhoaccounts)))")
                End If

                ' Only the view select and the work-table 1 select take the currency filter here.
                If Not (mCurrencyCode = "" Or mCurrencyCode = "ALL") Then
                    SqlStr.Append(" and currencycode = '" & mCurrencyCode & "' ")
                    sSqlSearch.Append(" and currencycode = '" & mCurrencyCode & "' ")
                End If

                ' bytCur counts the batches already written. The first batch creates tables 1
                ' and 2 from its select, and later batches must append with INSERT.
                ' Reordering these steps makes the first INSERT fail because the tables do not
                ' exist yet.
                If bytCur = 0 Then
                    Call ExecuteQuery(sSqlInto & sSqlTmp & "1" & sSqlIntoFrom & vbTab & "( " _
                    & sSqlSearch.ToString & ") ab", False, 60)
                    'Change for PO_DD
                    Call ExecuteQuery(sSqlInto & sSqlTmp & "2" & sSqlIntoFrom & vbTab & "( " _
                    & sSqlPoDd.ToString & ") ab", False, 60)
                Else
                    Call ExecuteQuery("insert into  " & sSqlTmp & "1 select * from ( " _
                    & sSqlSearch.ToString & ") ab", False, 60)
                    'Change for PO_DD
                    Call ExecuteQuery("insert into  " & sSqlTmp & "2 select * from ( " _
                    & sSqlPoDd.ToString & ") ab", False, 60)
                End If
                ' The two builders are cleared so the next month's batch starts empty.
                sSqlSearch.Length = 0
                sSqlPoDd.Length = 0
                ' intCredit 1 keeps crdr 1 to 3 and 2 keeps crdr 4 and above; any other value adds
                ' no filter. This affects only the daily part of the view.
                If intCredit = 1 Then
                    SqlStr.Append(" and crdr < 4 ")
                ElseIf intCredit = 2 Then
                    SqlStr.Append(" and crdr > 3 ")
                End If
                ' Every select is followed by " union All ", and the last one is cut off after the
                ' loop.
                SqlStr.Append(" union All ")
                bytCur = bytCur + 1
            End If
            ' With Stdate 15 March and EnDate 10 May the loop reads March, April and May, then
            ' stops because 1 June is later than 10 May.
            While EnDate >= StEntryDate
                ' StEntryDate is always the first day of a month, but each month's select still
                ' filters on the whole Stdate to EnDate range.
                strTableName = GetTrnMonthTableName(StEntryDate, False)

                ' A working date on the 1st maps to DailyTransactions here too; the daily block above
                ' has read it already (sSqlTmpQuery), so it is not added a second time.
                If strExcludeDailyTransactions = False AndAlso strTableName <> sSqlTmpQuery Then
                    ' The monthly view select carries only the status, authorised and date
                    ' filters. Currency and crdr are applied later, on the joined query.
                    SqlStr.Append(" select BranchCode, TransactionCode, TrnDate, TDBatchNumber, CurrencyCode, Acno, " &
                    "Amount, CrDr, AcType, Operator, Supervisor,vouchertype,VoucherTakenFrom, status, authorised from " &
                   strTableName & " where status = 0 and authorised=1 " &
                    " and TrnDate between '" & GetDateStringForSQL(Stdate, False) & _
                  "' and '" & GetDateStringForSQL(EnDate, False) & "'  ")
                    sSqlSearch.Append(" select BranchCode, TransactionCode, TrnDate, TDBatchNumber, CurrencyCode, Acno, " &
                    "Amount, CrDr, AcType, Operator, Supervisor,vouchertype,VoucherTakenFrom, status, authorised from " &
                   strTableName & " where status = 0 and authorised=1 " &
                    " and TrnDate between '" & GetDateStringForSQL(Stdate, False) & _
                  "' and '" & GetDateStringForSQL(EnDate, False) & "'  ")
                    sSqlPoDd.Append(" select BranchCode, TransactionCode, TrnDate, TDBatchNumber, CurrencyCode, Acno, " &
                    "Amount, CrDr, AcType, Operator, Supervisor,vouchertype,VoucherTakenFrom, status, authorised from " &
                   strTableName & " where status = 0 and authorised=1 " &
                    " and TrnDate between '" & GetDateStringForSQL(Stdate, False) & _
                  "' and '" & GetDateStringForSQL(EnDate, False) & "'  ")
                    'Change actype with account number 
                    If stAcType > 0 And enAcType > 0 Then
                        sSqlSearch.Append(" and actype between " & stAcType & " and " & enAcType)
                    End If
                    If Not (mCurrencyCode = "" Or mCurrencyCode = "ALL") Then
                        sSqlSearch.Append(" and currencycode = '" & mCurrencyCode & "' ")
                    End If

                    If stAcno > 0 And EnAcno > 0 Then
                        sSqlSearch.Append(" and acno between " & stAcno & " and " & EnAcno)
                        sSqlPoDd.Append(" and (( acno between " & stAcno & " and " & EnAcno & ")")
                        sSqlPoDd.Append("or (acno in(select hoaccountnumber from branchhoaccounts)) " &
                                    "   or (acno in(select BrHOAcno from branchhoaccounts))  " &
                                      " or (acno in(select hoacforinterbranch from branchhoaccounts))  " &
                                       " or (acno in(select BranchGLAcNo from branchhoaccounts))  " &
                                      " or (acno in(select ImprestGLAc from branchhoaccounts)))")
                    End If
                    ' In monthly batches work table 1 keeps only crdr 1. Work table 2 keeps crdr 3
                    ' rows whose branchcode differs from the transactioncode.
                    sSqlSearch.Append(" and crdr = 1 ")
                    sSqlPoDd.Append(" and crdr = 3 and branchcode <> transactioncode")
                    If bytCur = 0 Then
                        Call ExecuteQuery(sSqlInto & sSqlTmp & "1" & sSqlIntoFrom & vbTab & "( " _
                        & sSqlSearch.ToString & ") ab", False, 60)
                        'Change for PO_DD
                        Call ExecuteQuery(sSqlInto & sSqlTmp & "2" & sSqlIntoFrom & vbTab & "( " _
                        & sSqlPoDd.ToString & ") ab", False, 60)
                    Else
                        Call ExecuteQuery("insert into  " & sSqlTmp & "1 select * from ( " _
                        & sSqlSearch.ToString & ") ab", False, 60)
                        Call ExecuteQuery("insert into  " & sSqlTmp & "2 select * from ( " _
                        & sSqlPoDd.ToString & ") ab", False, 60)
                    End If
                    sSqlSearch.Length = 0
                    sSqlPoDd.Length = 0
                    SqlStr.Append(" union All ")
                    bytCur = bytCur + 1
                End If


                ' After a table whose name contains MonthlyTrn, the next month's table is skipped.
                ' That next month's own name then sets the flag again.
                If InStr(strTableName, "MonthlyTrn") > 0 Then
                    strExcludeDailyTransactions = True
                Else
                    strExcludeDailyTransactions = False
                End If

                StEntryDate = DateAdd(DateInterval.Month, 1, StEntryDate)
            End While

            ' The trailing " union All " is 11 characters; cutting 10 leaves only its leading
            ' space. If no select was added, SqlStr is empty, Substring throws and the Catch
            ' rethrows.
            strSql = SqlStr.ToString.Substring(0, SqlStr.ToString.Length - 10)
            Call ExecuteQuery("Create View Above1Lacktmp as " + strSql, False, 180)
            SqlStr.Length = 0
            ' Base types 1 and 2 take the address from branchmaster through the branch code of the
            ' account. The remaining columns list the city and pin used in the final grouping.
            If pBaseType = 1 Or pBaseType = 2 Then
                If pPO_DD_All = 1 Then
                    sSqlDr1 = " and m.vouchertype = " & 3 & " "
                    sSqlAcc = " (Select R.favouring from trnremitdetails R where R.Auto = m.auto and " &
                            "r.branchcode=m.branchcode and r.trndate=m.trndate) "

                ElseIf pPO_DD_All = 2 Then
                    sSqlDr1 = " and m.vouchertype = " & 2 & " "
                    sSqlAcc = " (Select R.favouring from trnremitdetails R where R.Auto = m.auto and " &
                            "r.branchcode=m.branchcode and r.trndate=m.trndate) "

                Else
                    sSqlDr1 = ""
                    sSqlAcc = " a.Name "
                End If
                ' Each subquery ends in a comma, so the Deposit column can follow straight after.
                sSqlRemarks = " ( Select b.Address1 from branchmaster b where b.code = a.branchcode )as ResAddress1 , " & _
                      " ( Select b.Address2 from branchmaster b where b.code = a.branchcode ) as ResAddress2 , " & _
                      " ( Select b.Address3 from branchmaster b where b.code = a.branchcode ) as ResAddress3 , " & _
                       " ( Select b.City from branchmaster b where b.code = a.branchcode ) as ResCity , " & _
                      " ( Select b.Pin from branchmaster b where b.code = a.branchcode ) as ResPin , "
                sSqlcr = ",ResCity,ResPin "
                strTmpConsCrInt = ",ResCity,ResPin "
            Else
                sSqlRemarks = " ( Select c.ResAddress1 from Customer c  where c.code = a.Customernumber ) as ResAddress1 , " & _
                           " ( Select c.ResAddress2 from Customer c  where c.code = a.Customernumber ) as ResAddress2 , " & _
                           " ( Select c.ResAddress3 from Customer c  where c.code = a.Customernumber ) as ResAddress3 , " & _
                            " ( Select c.ResCity from Customer c  where c.code = a.Customernumber ) as ResCity , " & _
                  " ( Select c.ResPin from Customer c  where c.code = a.Customernumber ) as ResPin , "
                sSqlAcc = " a.Name "
                sSqlcr = ",ResCity,ResPin "
                strTmpConsCrInt = ",ResCity,ResPin "
            End If

            ' sSqlCond narrows the joined Accounts rows by account type and currency, both on
            ' Oracle and elsewhere.
            If stAcType > 0 And enAcType > 0 Then
                sSqlAcType = " and m.actype between " & stAcType & " and " & enAcType & " "
                sSqlCond = " and a.actype between " & stAcType & " and " & enAcType & " "
            End If
            If Not (mCurrencyCode = "" Or mCurrencyCode = "ALL") Then
                sSqlCond = sSqlCond & " and a.currencycode = '" & mCurrencyCode & "' "
            End If

            strTmpConsCr = ""
            If Stdate = mWorkingDate Then
                sSqlTmpQuery = "DailyTransactions"
            Else
                sSqlTmpQuery = "MonthlyTransactions"
            End If
            Dim BaseDesc As String = "Consolidated Debit All(Cash/Clearing/Transfer)"

            sSql1.Length = 0
            ' The account range is applied unless both ends are 0, which means all
            ' accounts, as in the earlier filters.
            Dim sSqlAcnoWhere As String = If(stAcno = 0 And EnAcno = 0, " where 1 = 1 ", " where m.acno between " & stAcno & " and " & EnAcno & " ")
            ' The name and address columns after Pan: base types 1 and 2 take the branch's address
            ' through sSqlRemarks, the others the joined customer's columns.
            Dim sSqlNameAddress As String = " ,   a.Name  ," & IIf(pBaseType = 1 Or pBaseType = 2, sSqlRemarks, "ResAddress1,ResAddress2,ResAddress3" & sSqlcr & ",")

            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.ORACLE

                    ' TrnDate and crdr are constants, so the grouping at the end collapses each
                    ' account's rows into one line per currency. On Oracle this create-table text
                    ' is run first and the grouped query is returned.
                    sSql1.Append(" create table " & sSqlTmp & " as select " & " m.currencycode, ' ' as TrnDate , m.acno , 0 as crdr, ")
                    ' For base types 1 and 2 Pan is a blank literal (Oracle refuses a created column
                    ' from ''); otherwise it comes from the joined customer.
                    sSql1.Append((IIf((pBaseType = 1 Or pBaseType = 2), " ' ' Pan", " pan")) & sSqlNameAddress)

                    ' On Oracle a crdr 3 or 6 row counts only when VoucherTakenFrom is 13. Such
                    ' rows join crdr 1 and 4 in Deposit and WithDrawn.
                    sSql1.Append(" (case when (m.crdr = 1 or (m.crdr = 3 and m.VoucherTakenFrom = 13)) then m.Amount else 0 end) as Deposit,")
                    sSql1.Append(" (case when (m.crdr = 4 or (m.crdr = 6 and m.VoucherTakenFrom = 13)) then m.Amount else 0 end ) as WithDrawn , a.openingdate ")
                    ' The comma join to Accounts is completed by the m.acno = a.acno and m.actype
                    ' = a.actype conditions further down.
                    sSql1.Append("  from Above1Lacktmp m, Accounts a ")
                    If (pBaseType = 1 Or pBaseType = 2) Then
                        sSql1.Append(" inner join  branchmaster c on c.code = a.branchcode ")
                    Else
                        sSql1.Append(" inner join  customer C on c.code = a.Customernumber ")
                    End If
                    sSql1.Append(sSqlAcnoWhere)
                    sSql1.Append(" and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                    sSql1.Append(" and (m.crdr in (1,4) or (m.crdr in (3,6) and m.VoucherTakenFrom = 13)) ")
                    ' A closed account (status 9) stays in only if its closing date is on or after
                    ' EnDate. A null status counts as 0.
                    sSql1.Append(" and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.authorised = 1 and m.status = 0 and m.acno = a.acno  and m.actype = a.actype  ")
                    sSql1.Append(sSqlAc + sSqlCond)

                Case Else
                    ' The INTO in the first select creates sSqlTmp from the whole union below, so
                    ' both parts need the same column list.
                    sSql1.Append(" select " & " m.currencycode, '' as TrnDate , m.acno , 0 as crdr, ")
                    sSql1.Append((IIf((pBaseType = 1 Or pBaseType = 2), " '' Pan", " pan")) & sSqlNameAddress)

                    ' This first part takes crdr 1 as Deposit and crdr 4 as WithDrawn.
                    sSql1.Append(" (case when m.crdr = 1 then m.Amount else 0 end) as Deposit,")
                    sSql1.Append(" (case when m.crdr = 4 then m.Amount else 0 end ) as WithDrawn , a.openingdate ")
                    sSql1.Append(" into " & sSqlTmp & " from Above1Lacktmp m, Accounts a ")
                    If (pBaseType = 1 Or pBaseType = 2) Then
                        sSql1.Append(" inner join  branchmaster c on c.code = a.branchcode ")

                    Else
                        sSql1.Append(" inner join  customer C on c.code = a.Customernumber ")

                    End If
                    sSql1.Append(sSqlAcnoWhere)
                    sSql1.Append(" and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                    sSql1.Append(" and m.crdr in (1,4) ")

                    sSql1.Append(" and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.acno = a.acno  and m.actype = a.actype ")
                    sSql1.Append(sSqlAc + sSqlCond)
                    ' The second part adds crdr 3 and 6 transfer rows. Within it crdr up to 3
                    ' counts as Deposit and 4 and above as WithDrawn.
                    sSql1.Append(" union all select " & " m.currencycode, '' as TrnDate , m.acno , 0 as crdr, ")
                    sSql1.Append((IIf((pBaseType = 1 Or pBaseType = 2), " '' Pan", " pan")) & sSqlNameAddress)
                    sSql1.Append(" (case when m.crdr <= 3 then m.Amount else 0 end) as Deposit,")
                    sSql1.Append(" (case when m.crdr >= 4 then m.Amount else 0 end ) as WithDrawn, a.openingdate ")
                    ' m2 holds each distinct date and batch that has a crdr 1 or 4 row. Because of
                    ' the distinct, a batch with two such rows still matches each transfer row
                    ' once.
                    sSql1.Append(" from " & "Above1Lacktmp m," & " (select distinct trndate, tdbatchnumber  from Above1Lacktmp m1" & _
                                    " where m1.CrDr in (1,4) and m1.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "'  ) m2, Accounts a ")
                    If (pBaseType = 1 Or pBaseType = 2) Then
                        sSql1.Append(" inner join  branchmaster c on c.code = a.branchcode ")

                    Else
                        sSql1.Append(" inner join  customer C on c.code = a.Customernumber ")

                    End If
                    sSql1.Append(sSqlAcnoWhere)
                    sSql1.Append(" and m.Trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' ")
                    ' A transfer row is kept only when its TransactionCode differs from its
                    ' branchcode and its batch appears in m2.
                    sSql1.Append(" and m.crdr in (3,6)" & " and m.TransactionCode <> m.branchcode " & _
                        "and m.TrnDate = m2.TrnDate and m.TDBatchNumber = m2.TDBatchNumber")
                    sSql1.Append(" and (" & GetIsNullForSQL() & "(a.status,0) <> 9  or a.closingdate>='" & GetDateStringForSQL(EnDate, False) & "') and m.acno = a.acno  and m.actype = a.actype ")
                    sSql1.Append(sSqlAc + sSqlCond)
            End Select

            ' This statement creates sSqlTmp, which the returned query reads.
            ExecuteQuery(sSql1.ToString, False, 180)

            'From the temporary table take the transactions consolidated by account
            'and compare the amount with the input amount condition
            sSql1.Length = 0
            ' TrnDate and crdr are constants in sSqlTmp, so the grouping leaves one row per
            ' account, currency, name, address and opening date.
            sSql1.Append("Select acno ")
            sSql1.Append("from " + sSqlTmp)
            sSql1.Append(" group by currencycode,trndate,acno,name,crdr,pan,ResAddress1,ResAddress2,ResAddress3 " & strTmpConsCrInt & " , openingdate")
            ' Each group's total turnover is tested against the band. With a band of 1000000 to
            ' 5000000, deposits of 600000 and withdrawals of 500000 give 1100000, so the account
            ' is selected.
            sSql1.Append(" having sum(Deposit) + sum(WithDrawn) " & " Between " & StCurrentAmount & " And " & EnCurrentAmount)

            strTmpConsCr = sSql1.ToString
        Catch ex As Exception
            ' Any failure, including a failed ExecuteQuery, is wrapped by LANVOVEXError with this
            ' method's name and rethrown, so nothing is returned.
            Throw LANVOVEXError(ex, "GetAboveTenLackNewBCCB", g_modName, True)
        Finally

        End Try

        ' The text is returned unexecuted. The caller must run it while sSqlTmp exists; a #
        ' temporary table lasts only for the connection that made it.
        Return strTmpConsCr
    End Function
End Class
