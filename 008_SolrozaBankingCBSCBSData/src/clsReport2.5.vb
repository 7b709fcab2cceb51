' Builds the Crystal Reports issue register for remittance instruments: drafts, mail transfers or
' telegraphic transfers, in either an own-bank or an other-bank layout. getddissueregister first
' assembles WHERE fragments for branch and instrument type that both query halves share. When the
' date range starts before the working date, it copies the matching MonthlyTrnView rows into a
' temporary table. It then builds one SELECT over dailytransactions and one over that copy from
' the same column list, joins them with UNION ALL when both apply, sorts the result, loads it into
' a DataTable and binds it to the report. Header texts, captions, grouping and suppression are set
' afterwards, and the Finally block releases the temporary table or the connection on every exit.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class ClsReport2
    Inherits clsCommon
    ' Instrument types of the remittance registers (mopttype): draft, mail transfer, telegraphic transfer.
    Private Const rddraft As Short = 1
    ''' <summary>
    ''' rdMT and rdtt are matched only by Select Case mopttype and by equality tests. A mopttype
    ''' other than 1, 2 or 3 therefore adds no instrument filter and leaves mstrReportTitle empty.
    ''' </summary>
    Private Const rdMT As Short = 2
    Private Const rdtt As Short = 3

    ''' <summary>
    ''' Returns Nothing in three cases: when mregistertype is 0, when the report file cannot be
    ''' loaded, or when the register type is neither 1 nor a cancel register. blnData is set False
    ''' only for an empty mail or telegraphic transfer result and True once the data is bound. In
    ''' every other case the caller's value is left unchanged.
    ''' </summary>
    Public Function getddissueregister(ByRef blnData As Boolean, ByVal progid As Int32, ByVal GLACNM As String, ByVal intbrsel As Int16, ByVal mopttype As Int16, ByVal macno As Long, ByVal vrddissuestdate As Object, ByVal vrddissueendate As Object, ByVal mstregdate As Object, ByVal menregdate As Object, ByVal lngddstbranch As Integer, ByVal lngddenbranch As Integer, ByVal mregistertype As Short, ByVal mbranchcode As Integer, ByVal mworkingdate As Object, ByVal UserId As String, ByVal TerminalId As Integer, Optional ByVal Tacno As Double = 0, Optional ByVal groupBy As Short = 0, Optional ByVal intMultipleType As Short = 0, Optional ByVal printAllBranchDDs As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' mstrSql collects the finished statement in order: the daily half, then ' union all '
        ' when needed, then the history half, and finally the ORDER BY.
        Dim mstrSql As String = ""
        ' mstrMainSql holds only the SELECT column list. It is built once per layout and reused
        ' for both halves, so the two UNION ALL branches return the same columns in the same
        ' order. A column added to it appears in both halves and must resolve in both FROM
        ' clauses.
        Dim mstrMainSql As String = ""
        ' m_RepUtil loads the report file in GetReport and keeps the ReportDocument in m_Report,
        ' which is both the binding target and the returned value.
        Dim m_RepUtil As New clsCallReport
        ' rsDDissue receives the combined rows and becomes the report's data source, so its column
        ' aliases must match the fields the report file reads.
        Dim rsDDissue As DataTable = New DataTable
        Dim mrsTmp As DataTable = New DataTable
        ' mstrWhereClause is built before either half and appended unchanged to both. The branch,
        ' instrument and range filters therefore apply equally to today's rows and to the copied
        ' history rows.
        Dim mstrWhereClause As String = ""
        ' The title is built in two pieces: the instrument word from the mopttype switch, then the
        ' register wording from the layout branch. For example, mopttype 2 with intbrsel 1 gives
        ' 'Mail Transfer  issue register (own bank) ', with two spaces because both pieces carry
        ' one.
        Dim mstrReportTitle As String = ""
        Dim mcon As New clsSqlServer
        Dim mPar As New dBankParameters
        Dim strCreate As String = ""
        ' tmpTableName stays empty unless the range starts before the working date. It is read by
        ' the history half's FROM clause and by the Finally block.
        Dim tmpTableName As String = ""
        Dim mTableName As String
        Try
            ' Nothing is the result for every early Exit Function path.
            Getddissueregister = Nothing

            Select Case mregistertype
                Case Is <> 0
                    If CDate(mstregdate) = mworkingdate Then
                        mTableName = "Dailytransactions"
                    Else
                        mTableName = "Monthlytransactions"
                    End If
                    ' A non-head-office user is limited to its own branch. For other-bank
                    ' remittances with mopttype 1, the branch code is matched against
                    ' a.transactioncode instead of a.branchcode.
                    If Not (mbranchcode = HOBRANCHCODE) Then
                        ' The Chennai program ignores both the other-bank rule and
                        ' printAllBranchDDs, so its non-head-office users always see only rows
                        ' whose a.branchcode is their own branch.
                        If progid = ProgIdEnum.prgidDDIssueRegChennai Then
                            mstrWhereClause = " and a.branchcode = " & mbranchcode
                        Else
                            If intbrsel = 2 And mopttype = 1 Then
                                mstrWhereClause = " and a.transactioncode = " & mbranchcode
                            Else
                                mstrWhereClause = " and a.branchcode = " & mbranchcode
                            End If
                            ' printAllBranchDDs 1 discards the branch restriction just built, so a
                            ' non-head-office user of the other programs sees every branch. The
                            ' temporary copy below skips its branch filter under the same
                            ' condition, which keeps the two filters in step.
                            If printAllBranchDDs = 1 Then mstrWhereClause = ""
                        End If
                    End If
                    Dim blnDDCancelRegister As Boolean
                    ' Cancel ("All") registers are only draft registers under prgidddissueregister
                    ' with mopttype 1: register type 8 for own bank, or type 4 for other bank. The
                    ' flag lets execution pass the register-type check below. It also adds the
                    ' printstatus filter and removes the paid/instrument-status filter.
                    If progid = ProgIdEnum.prgidddissueregister And mopttype = 1 And ((intbrsel = 1 And mregistertype = 8) Or (intbrsel = 2 And mregistertype = 4)) Then
                        blnDDCancelRegister = True
                    End If


                    ' mstrWhereClause is appended as the last condition of both union halves, so
                    ' every fragment must start with " and".
                    Select Case mopttype 'instrument type
                        Case rddraft
                            ' UPPER on subtrcode lets the instrument code match regardless of the
                            ' case it is stored in, and the vouchertype test narrows the rows to
                            ' the draft voucher type.
                            mstrWhereClause = mstrWhereClause & " and UPPER(f.subtrcode) ='DD' and a.vouchertype =" & CurrencyEnum.DraftVoucher
                            ' Printed status is required only for register types 1 and 5 and for
                            ' cancel registers.
                            If mregistertype = 1 Or mregistertype = 5 Or blnDDCancelRegister Then
                                mstrWhereClause = mstrWhereClause & " and f.printstatus =1 "
                            End If
                            mstrReportTitle = "Draft "

                        Case rdmt
                            ' Mail transfers never get the printstatus filter, whatever the
                            ' register type.
                            mstrWhereClause = mstrWhereClause & " and UPPER(f.subtrcode) ='MT' and a.vouchertype =" & CurrencyEnum.MailTransferVoucher
                            mstrReportTitle = "Mail Transfer "

                        Case rdtt
                            ' The direction of crdr for telegraphic transfers is set per half
                            ' further down, and it differs between the other-bank daily and
                            ' history halves.
                            mstrWhereClause = mstrWhereClause & " and UPPER(f.subtrcode) ='TT' and a.vouchertype =" & CurrencyEnum.TelegrafTransferVoucher
                            mstrReportTitle = "Telegrafic Transfer "

                    End Select

                    ' Only the head office can choose a range, and each register filters a
                    ' different column. Own-bank registers filter on the issuing branch code.
                    ' Other-bank registers filter on the constituent bank code.
                    If intbrsel = 1 Then 'osn branch
                        ' Example: a head-office run with lngddstbranch 1 and lngddenbranch 20
                        ' appends ' and a.branchcode between 1 and 20', and BETWEEN includes both
                        ' ends. Branch users get no range, because their own-branch filter above
                        ' already applies.
                        If mbranchcode = HOBRANCHCODE Then
                            mstrWhereClause = mstrWhereClause & " and a.branchcode between " & lngddstbranch & " and " & lngddenbranch
                        End If
                    ElseIf intbrsel = 2 Then 'other branch
                        If mbranchcode = HOBRANCHCODE Then
                            ' For other-bank registers the same two bounds are read as constituent
                            ' bank codes, so 1 to 20 selects f.remconstituentbankcode 1 through
                            ' 20.
                            mstrWhereClause = mstrWhereClause & " and f.remconstituentbankcode between " & lngddstbranch & " and " & lngddenbranch
                        End If
                    End If

                    'Main query for daily/monthly updation
                    If CDate(mstregdate) <> CDate(mworkingdate) Then
                        Select Case DBType
                            Case DataBaseTypeEnum.SqlServer
                                ' Builds the name from the 12-hour clock time hhmmss, a random
                                ' number from 0 to 999 and the terminal id. At 10:15:30, with Rnd
                                ' giving 0.4237 on terminal 7, the name is
                                ' #tmpMothlyTrnV1015304237. The # prefix makes it a SQL Server
                                ' local temporary table that only the creating session can see and
                                ' that the server drops when that session ends. The Finally block
                                ' closes the connection and never drops this table.
                                tmpTableName = "#tmpMothlyTrnV" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                                ' The copy must carry every column of a that the history SELECT,
                                ' its joins or its filters read, including transactioncode and
                                ' vouchertype, which mstrWhereClause uses. A new reference to a
                                ' column of a in the history half needs that column added here and
                                ' in the Oracle list.
                                strCreate = "select acno,vouchernumber,trndate,currencyamount,crdr,particulars,status,currencycode, branchcode,Auto,actype,operator,supervisor,transactioncode,vouchertype,type "
                                strCreate = strCreate & " into " & tmpTableName
                                strCreate = strCreate & "  from MonthlyTrnView a where  "
                                ' Tacno 0 means a single remittance account, and any other value
                                ' means an inclusive range. macno 5001 with Tacno 0 gives 'a.acno
                                ' = 5001', and with Tacno 5005 it gives 'a.acno betWeen 5001 and
                                ' 5005'. The same IIf recurs in every half, so the copy and the
                                ' queries select the same accounts.
                                strCreate = strCreate & IIf(Tacno = 0, "  a.acno = " & macno, "  a.acno betWeen " & macno & " and " & Tacno)
                                ' Both dates are formatted by GetDateStringForSQL and quoted.
                                ' BETWEEN keeps rows on the start date and on the end date.
                                strCreate = strCreate & "  and a.trndate between '" & GetDateStringForSQL(CDate(mstregdate), False) & "' and '" & GetDateStringForSQL(CDate(menregdate), False) & "'  "
                                ' The copy already keeps only crdr up to 3, status null or 0, and
                                ' vouchertype 2. The outer query still reapplies the status, date,
                                ' account and crdr filters on the copied rows.
                                strCreate = strCreate & "  and a.crdr<=3  "
                                ' ISNULL keeps rows whose status is null as well as those whose
                                ' status is 0.
                                strCreate = strCreate & "  and ISNULL(a.status,0)=0  "
                                strCreate = strCreate & "  and a.vouchertype =2  "

                                ' This branch restriction repeats the rules that built
                                ' mstrWhereClause above, so the copy holds no rows for the wrong
                                ' branch that the outer filter would later reject. Keep the two in
                                ' step when changing either.
                                If Not (mbranchcode = HOBRANCHCODE) Then
                                    If progid = ProgIdEnum.prgidDDIssueRegChennai Then
                                        strCreate = strCreate & "  and a.branchcode =" & mbranchcode
                                    Else
                                        ' GoTo L1 jumps straight to the execute step, skipping the
                                        ' branch filter exactly when printAllBranchDDs is 1.
                                        If printAllBranchDDs = 1 Then GoTo L1
                                        If intbrsel = 2 And mopttype = 1 Then
                                            strCreate = strCreate & "  and a.transactioncode =" & mbranchcode
                                        Else
                                            strCreate = strCreate & "  and a.branchcode =" & mbranchcode
                                        End If
                                    End If
                                End If
L1:
                                ' The copy must run before OpenDataTable below and on the same
                                ' session, because a # table is visible only to the session that
                                ' created it.
                                ExecuteQuery(strCreate, False, 180)
                            Case DataBaseTypeEnum.Oracle
                                ' Oracle gets a permanent table here, created with CREATE TABLE AS
                                ' SELECT. It outlives the session, so DropTableExist in the
                                ' Finally block must remove it.
                                tmpTableName = "tmpMothlyTrnV" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                                strCreate = "create table " & tmpTableName & " as select acno,vouchernumber,trndate,currencyamount,crdr,particulars,status,currencycode, branchcode,Auto,actype,operator,supervisor,transactioncode,vouchertype,type"
                                strCreate = strCreate & "  from MonthlyTrnView a where  "
                                strCreate = strCreate & IIf(Tacno = 0, "  a.acno = " & macno, "  a.acno betWeen " & macno & " and " & Tacno)
                                strCreate = strCreate & "  and a.trndate between '" & GetDateStringForSQL(CDate(mstregdate), False) & "' and '" & GetDateStringForSQL(CDate(menregdate), False) & "'  "
                                strCreate = strCreate & "  and a.crdr<=3  "
                                ' nvl plays the role here that ISNULL plays in the SQL Server
                                ' copy, keeping rows whose status is null.
                                strCreate = strCreate & "  and nvl(a.status,0)=0  "
                                strCreate = strCreate & "  and a.vouchertype =2  "

                                If Not (mbranchcode = HOBRANCHCODE) Then
                                    If progid = ProgIdEnum.prgidDDIssueRegChennai Then
                                        strCreate = strCreate & "  and a.branchcode =" & mbranchcode
                                    ElseIf printAllBranchDDs <> 1 Then
                                        If intbrsel = 2 And mopttype = 1 Then
                                            strCreate = strCreate & "  and a.transactioncode =" & mbranchcode
                                        Else
                                            strCreate = strCreate & "  and a.branchcode =" & mbranchcode
                                        End If
                                    End If
                                End If

                                ExecuteQuery(strCreate, True, 180)
                        End Select
                    End If

                    Dim mintBranchNature As Short
                    ' The bank nature decides whether ControllingBranchName shows t.BranchName or
                    ' the literal 'NotDisplay', and which branch column is joined to branchmaster
                    ' c.
                    mintBranchNature = mPar.GetBankNature
                    ' Only register type 1 and cancel registers build a report. Any other non-zero
                    ' register type reaches Exit Function, returns Nothing and leaves blnData
                    ' unchanged.
                    If mregistertype = 1 Or blnDDCancelRegister Then
                        ' GetReport loads the Chennai layout for the Chennai program and the
                        ' general register layout otherwise. A False result takes the matching
                        ' Else further down, which exits with Nothing and leaves blnData as it
                        ' was.
                        If m_RepUtil.GetReport(IIf(progid = ProgIdEnum.prgidDDIssueRegChennai, ReportId.rptDDIssueRegChennai, ReportId.rptddissuereg), RptFileTypeEnum.File, True) Then
                            ' intbrsel 1 selects the own-bank query and title, and 2 selects the
                            ' other-bank one.
                            If (intbrsel = 1) Then
                                ' Tacno and intMultipleType are inserted as literal columns so
                                ' that the report can read them from every row.
                                ' ControllingBranchName is t.BranchName only for a district
                                ' central cooperative bank and the constant 'NotDisplay'
                                ' otherwise.
                                mstrMainSql = " select a.acno,ac.Name," & Tacno & " as TAcno, a.auto,f.instrumentfrom ,e.alphacode as actype," _
                                        & "a.vouchernumber,f.instrumentnumber as instrumentnumber,a.trndate as issuedt, " _
                                        & " f.protectionnumber as protno,a.currencyamount as amount,a.crdr,F.rembranchcode as rembrcode,c.name as rembrname, " _
                                        & " f.commission,f.exchange,a.particulars,f.favouring,u.alphacode as oprname, u1.alphacode as supname, " _
                                        & " f.printstatus,a.status,f.instrumentalpha, " & GetIsNullForSQL() & "(f.instrumentstatus,0) as instrumentstatus , 0 as vchtype,a.trndate as pdt,a.currencycode,f.RemmiterName, " & IIf(mintBranchNature = BankNatureEnum.DistrictCentralCooperativeBank, " t.BranchName ", " 'NotDisplay' ") & "  as ControllingBranchName "
                                ' For drafts RemBranchname repeats c.name. Mail and telegraphic
                                ' transfers get an empty string, so the column still exists for
                                ' the UNION and for the report.
                                If mopttype = 1 Then
                                    mstrMainSql = mstrMainSql & ",c.name as RemBranchname "
                                Else
                                    mstrMainSql = mstrMainSql & ",'' as RemBranchname "
                                End If
                                mstrMainSql = mstrMainSql & ",TM.BatchAuto, " & intMultipleType & " as MultipleType,ib.name issueingbranchname,f.branchcode issueingbranchcode "
                                ' CancelDAte is the trndate of a RemitTransaction row with the
                                ' same instrument date, alpha and number. It stays null when no
                                ' row matches, because r is a left join. inst is the customer
                                ' account behind f.instrumentfrom, and a null instrumentfrom is
                                ' looked up as account 0.
                                mstrMainSql = mstrMainSql & " ,f.Paymentdate,inst.acno custacno,inst.customernumber,inst.name custname,a.type ,r.trndate as CancelDAte "

                                ' Today's rows come from dailytransactions only when the range
                                ' ends on the working date.
                                If CDate(menregdate) = CDate(mworkingdate) Then
                                    ' The multiple-pay-order link matches on date, branch and the
                                    ' daily auto number. A transaction outside any batch keeps its
                                    ' row, with BatchAuto null.
                                    mstrSql = mstrMainSql & " from dailytransactions a " _
                                                & " left outer join TrnMultiplePayOrders TM on a.trndate = TM.trndate and a.branchcode=TM.BranchCode and a.Auto=TM.DDPODailyAuto, " _
                                                & " branchmaster c,branchmaster ib, accounttype e, "

                                    If (mopttype = rddraft) Then
                                    End If

                                    If DBType = DataBaseTypeEnum.Oracle Then
                                        ' The Oracle and SQL Server blocks differ only in
                                        ' to_char/nvl versus convert/isnull, so a change to one
                                        ' must be repeated in the other. The comma-listed tables
                                        ' are inner joins, so a transaction with no matching
                                        ' branchmaster, accounttype, users or accounts row is left
                                        ' out. Only r, t and inst are optional.
                                        mstrSql = mstrSql & " trnremitdetails f " _
                                                & " left outer join RemitTransaction r on  r.InstrumentDate =f.TrnDate and r.InstrumentAlpha =f.InstrumentAlpha and  r.instrumentnumber= f.instrumentnumber " _
                                                & " left Outer Join ControllingBranchMaster t on ((to_char(f.MtAcNo) =  to_char(t.BranchCode))) " _
                                                & " left outer join accounts inst on inst.acno = nvl(f.instrumentfrom,0) , users u, users u1,accounts ac where ac.acno=a.acno and UPPER(ac.currencycode) = UPPER(e.currencycode) and " _
                                            & IIf(mintBranchNature = BankNatureEnum.DistrictCentralCooperativeBank And Not (mopttype = 1),
                                                  " a.BranchCode  = c.code ", " f.rembranchcode = c.code ") _
                                            & " and  f.branchcode = ib.code  and a.actype = e.code and a.operator = u.code " _
                                            & " and a.supervisor = u1.code and a.branchcode = f.branchcode and a.trndate = f.trndate " _
                                            & " and a.auto = f.auto and a.acno = f.acno " _
                                            & " and " & GetIsNullForSQL() & "(a.status,0)=0 and a.trndate between '" & GetDateStringForSQL(CDate(mstregdate), False) & "' and '" & GetDateStringForSQL(CDate(menregdate), False) & "' and " & IIf(Tacno = 0, " a.acno = " & macno, " a.acno betWeen " & macno & " and " & Tacno) & ""
                                    Else
                                        ' c is branchmaster matched on the issuing branch
                                        ' a.BranchCode for a district central cooperative bank
                                        ' with mail or telegraphic transfers, and on the remitting
                                        ' branch f.rembranchcode in every other case, so a
                                        ' district bank's draft still joins on f.rembranchcode.
                                        ' Each transaction pairs with its remittance detail
                                        ' through branch, date, auto number and account.
                                        mstrSql = mstrSql & " trnremitdetails f " _
                                                & " left outer join RemitTransaction r on  r.InstrumentDate =f.TrnDate and r.InstrumentAlpha =f.InstrumentAlpha and  r.instrumentnumber= f.instrumentnumber " _
                                                & " left Outer Join ControllingBranchMaster t on ((convert(varchar,f.MtAcNo) =  convert(varchar,t.BranchCode))) " _
                                                & " left outer join accounts inst on inst.acno = isnull(f.instrumentfrom,0) , users u, users u1,accounts ac where ac.acno=a.acno and UPPER(ac.currencycode) = UPPER(e.currencycode) and " _
                                            & IIf(mintBranchNature = BankNatureEnum.DistrictCentralCooperativeBank And Not (mopttype = 1),
                                                  " a.BranchCode  = c.code ", " f.rembranchcode = c.code ") _
                                            & " and  f.branchcode = ib.code  and a.actype = e.code and a.operator = u.code " _
                                            & " and a.supervisor = u1.code and a.branchcode = f.branchcode and a.trndate = f.trndate " _
                                            & " and a.auto = f.auto and a.acno = f.acno " _
                                            & " and " & GetIsNullForSQL() & "(a.status,0)=0 and a.trndate between '" & GetDateStringForSQL(CDate(mstregdate), False) & "' and '" & GetDateStringForSQL(CDate(menregdate), False) & "' and " & IIf(Tacno = 0, " a.acno = " & macno, " a.acno betWeen " & macno & " and " & Tacno) & ""
                                    End If

                                    ' intMultipleType 1 keeps only rows that belong to a
                                    ' multiple-pay-order batch, and 2 keeps only rows outside one.
                                    ' 0 or any other value applies no batch filter.
                                    If intMultipleType = 1 Then
                                        mstrSql = mstrSql & " and TM.BatchAuto > 0"
                                    ElseIf intMultipleType = 2 Then
                                        ' The null test catches rows with no TrnMultiplePayOrders
                                        ' match at all, because the left join leaves BatchAuto
                                        ' null for them.
                                        mstrSql = mstrSql & " and (TM.BatchAuto is null or TM.BatchAuto = 0) "
                                    End If
                                    ' The conditions in this block apply to drafts only. Mail and
                                    ' telegraphic transfers pass without any duplicate or payment
                                    ' check.
                                    If mopttype = rddraft Then
                                        ' Rows marked as duplicate instruments
                                        ' (dupinstrumentstatus 1) are excluded, and a null status
                                        ' is treated as not a duplicate.
                                        mstrSql = mstrSql & " and (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) "
                                        If blnDDCancelRegister = False Then
                                            ' For ordinary registers this drops a draft whose
                                            ' Paymentdate falls before the end date and whose
                                            ' instrumentstatus is non-zero. If the end date is the
                                            ' 31st, a draft paid on the 15th with status 1 is
                                            ' dropped, while one paid on the 5th of the next month
                                            ' is still listed. A null Paymentdate makes the
                                            ' comparison unknown, so the CASE falls to ELSE 0 and
                                            ' the draft is kept. Cancel registers skip this filter
                                            ' and list every draft.
                                            mstrSql = mstrSql & " and (case when f.Paymentdate <  '" & GetDateStringForSQL(CDate(menregdate), False) & "' then (" & GetIsNullForSQL() & "(f.instrumentstatus,0)) else 0 end) = 0 "
                                        End If
                                    End If
                                    ' The crdr bound comes from CurrencyEnum.DebitCurrency_Base.
                                    ' The shared fragments follow it, so they become the last
                                    ' conditions of the daily half.
                                    mstrSql = mstrSql & " and a.crdr<=" & CurrencyEnum.DebitCurrency_Base & mstrWhereClause
                                End If

                                ' Only the history half is added when the range starts before the
                                ' working date. A range that also ends on the working date gets
                                ' both halves joined with UNION ALL. A range that ends earlier
                                ' gets the history half alone, and mstrSql then starts directly
                                ' with mstrMainSql. A range that lies entirely on the working date
                                ' uses only the daily half.
                                If CDate(mstregdate) <> CDate(mworkingdate) Then
                                    ' mstregdate is already known to differ from the working date
                                    ' here, so this test only asks whether the daily half was
                                    ' built. The UNION ALL is added exactly when a daily half
                                    ' precedes it.
                                    If CDate(mstregdate) <> mworkingdate And CDate(menregdate) = mworkingdate Then
                                        mstrSql = mstrSql & " union all "
                                    End If
                                    ' The history half reads the copied rows under the alias a, so
                                    ' its join and filter text matches the daily half apart from
                                    ' the source table.
                                    mstrSql = mstrSql & mstrMainSql _
                                               & " from " & tmpTableName & " a " _
                                                & " left outer join TrnMultiplePayOrders TM on a.trndate = TM.trndate and a.branchcode=TM.BranchCode and a.Auto=TM.DDPODailyAuto, " _
                                                & " branchmaster c,branchmaster ib, accounttype e,  "

                                    If (mopttype = rddraft) Then
                                    End If

                                    ' Unlike the daily half, this half compares e.currencycode
                                    ' with the copied row's own a.currencycode instead of the
                                    ' account's ac.currencycode.
                                    If DBType = DataBaseTypeEnum.Oracle Then
                                        mstrSql = mstrSql & " trnremitdetails f " _
                                            & " left outer join RemitTransaction r on  r.InstrumentDate =f.TrnDate and r.InstrumentAlpha =f.InstrumentAlpha and  r.instrumentnumber= f.instrumentnumber " _
                                            & " left Outer Join ControllingBranchMaster t on ((to_char(f.MtAcNo) =  to_char(t.BranchCode))) " _
                                            & " left outer join accounts inst on inst.acno = nvl(f.instrumentfrom,0) , users u, users u1,accounts ac where ac.acno = a.acno and UPPER(a.currencycode) = UPPER(e.currencycode) and " _
                                            & IIf(mintBranchNature = BankNatureEnum.DistrictCentralCooperativeBank And Not (mopttype = 1),
                                                  " a.BranchCode  = c.code ", " f.rembranchcode = c.code ") _
                                            & " and  f.branchcode = ib.code  and a.actype = e.code and a.operator = u.code " _
                                            & " and a.supervisor = u1.code and a.branchcode = f.branchcode and a.trndate = f.trndate " _
                                            & " and a.auto = f.auto and a.acno = f.acno  and " _
                                            & GetIsNullForSQL() & "(a.status,0)=0 and a.trndate between '" & GetDateStringForSQL(CDate(mstregdate), False) & "' and '" & GetDateStringForSQL(CDate(menregdate), False) & "' and " & IIf(Tacno = 0, " a.acno = " & macno, " a.acno betWeen " & macno & " and " & Tacno) & ""
                                    Else
                                        mstrSql = mstrSql & " trnremitdetails f " _
                                            & " left outer join RemitTransaction r on  r.InstrumentDate =f.TrnDate and r.InstrumentAlpha =f.InstrumentAlpha and  r.instrumentnumber= f.instrumentnumber " _
                                            & " left Outer Join ControllingBranchMaster t on ((convert(varchar,f.MtAcNo) =  convert(varchar,t.BranchCode))) " _
                                            & " left outer join accounts inst on inst.acno = isnull(f.instrumentfrom,0) , users u, users u1,accounts ac where ac.acno = a.acno and UPPER(a.currencycode) = UPPER(e.currencycode) and " _
                                            & IIf(mintBranchNature = BankNatureEnum.DistrictCentralCooperativeBank And Not (mopttype = 1),
                                                  " a.BranchCode  = c.code ", " f.rembranchcode = c.code ") _
                                            & "  and  f.branchcode = ib.code and a.actype = e.code and a.operator = u.code " _
                                            & " and a.supervisor = u1.code and a.branchcode = f.branchcode and a.trndate = f.trndate " _
                                            & " and a.auto = f.auto and a.acno = f.acno  and " _
                                            & GetIsNullForSQL() & "(a.status,0)=0 and a.trndate between '" & GetDateStringForSQL(CDate(mstregdate), False) & "' and '" & GetDateStringForSQL(CDate(menregdate), False) & "' and " & IIf(Tacno = 0, " a.acno = " & macno, " a.acno betWeen " & macno & " and " & Tacno) & ""
                                    End If

                                    ' These filters repeat the daily half's, so both halves select
                                    ' rows under the same batch, duplicate, payment and crdr
                                    ' rules.
                                    If intMultipleType = 1 Then
                                        mstrSql = mstrSql & " and TM.BatchAuto > 0"
                                    ElseIf intMultipleType = 2 Then
                                        mstrSql = mstrSql & " and (TM.BatchAuto is null or TM.BatchAuto = 0) "
                                    End If
                                    If mopttype = rddraft Then
                                        mstrSql = mstrSql & " and (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) "
                                        If blnDDCancelRegister = False Then
                                            mstrSql = mstrSql & " and (case when f.Paymentdate <  '" & GetDateStringForSQL(CDate(menregdate), False) & "' then (" & GetIsNullForSQL() & "(f.instrumentstatus,0)) else 0 end) = 0 "
                                        End If
                                    End If
                                    mstrSql = mstrSql & " and a.crdr<=" & CurrencyEnum.DebitCurrency_Base & mstrWhereClause
                                End If

                                ' A cancel register adds '(All)' to its title. A draft cancel
                                ' register for the own bank therefore reads 'Draft  issue (All)
                                ' register (own bank) '.
                                If blnDDCancelRegister Then
                                    mstrReportTitle = mstrReportTitle & " issue (All) register (own bank) "
                                Else
                                    mstrReportTitle = mstrReportTitle & " issue register (own bank) "
                                End If
                            ElseIf (intbrsel = 2) Then

                                ' For another bank, rembrcode holds the constituent bank code.
                                ' rembrname is the bank name, and RemBranchname is the constituent
                                ' branch name.
                                mstrMainSql = " select ac.Name,a.auto,f.acno as acno,e.alphacode as actype,a.vouchernumber, " _
                                        & "f.instrumentnumber as instrumentnumber,a.trndate as issuedt, " _
                                        & " f.protectionnumber as protno,a.currencyamount as amount,a.crdr,f.remconstituentbankcode as rembrcode, c.name as rembrname, " _
                                        & " f.commission,f.exchange,a.particulars,f.favouring,u.alphacode as oprname, u1.alphacode as supname, " _
                                        & " f.printstatus,a.status,f.instrumentalpha, " & GetIsNullForSQL() _
                                        & "(f.instrumentstatus,0) as instrumentstatus , 0 as vchtype,a.trndate as pdt,a.currencycode,f.RemmiterName , " & IIf(mintBranchNature = BankNatureEnum.DistrictCentralCooperativeBank, " t.BranchName ", " 'NotDisplay' ") & "  as ControllingBranchName "

                                ' C1 is the constituent branch, and its name is null when the
                                ' branch has no match. Drafts are the exception, because WHERE
                                ' conditions appended later require that match.
                                mstrMainSql = mstrMainSql & ",C1.name as RemBranchname "

                                ' The other-bank list starts with ac.Name, auto and f.acno and has
                                ' no TAcno or instrumentfrom column, so the two layouts return
                                ' different column sets.
                                mstrMainSql = mstrMainSql & ",TM.BatchAuto, " & intMultipleType & " as MultipleType,ib.name issueingbranchname,f.branchcode issueingbranchcode  "
                                mstrMainSql = mstrMainSql & " ,f.Paymentdate,inst.acno custacno,inst.customernumber,inst.name custname,a.type ,r.trndate as CancelDAte "

                                If CDate(menregdate) = CDate(mworkingdate) Then

                                    ' The other-bank daily half has no branchmaster c; the only
                                    ' branchmaster it joins is ib, the issuing branch.
                                    mstrSql = mstrMainSql & " from dailytransactions a " _
                                            & " left outer join TrnMultiplePayOrders TM on a.trndate = TM.trndate and a.branchcode=TM.BranchCode and a.Auto=TM.DDPODailyAuto, "

                                    ' Here c is the constituent bank from the left join below, not
                                    ' branchmaster as in the own-bank query.
                                    mstrSql = mstrSql & " accounttype e,branchmaster ib, "

                                    ' For drafts the WHERE clause repeats the constituent bank
                                    ' match, so a draft without a constituentbank row is dropped.
                                    ' Mail and telegraphic transfers keep such rows with null bank
                                    ' names. Drafts also exclude f.instrumentnumber 1.
                                    If DBType = DataBaseTypeEnum.Oracle Then
                                        mstrSql = mstrSql & " trnremitdetails f " _
                                               & " left outer join RemitTransaction r on  r.InstrumentDate =f.TrnDate and r.InstrumentAlpha =f.InstrumentAlpha and  r.instrumentnumber= f.instrumentnumber " _
                                               & "  left outer join constituentbank c on f.remconstituentbankcode = c.bankcode  left outer join constituentbranch c1 on c1.cbcode = C.Bankcode and f.remconstituentbranchcode = c1.cbrcode  left Outer Join ControllingBranchMaster t on ((to_char(f.MtAcNo) =  to_char(t.BranchCode))) " _
                                               & " left outer join accounts inst on inst.acno = nvl(f.instrumentfrom,0) , users u, users u1,accounts ac " _
                                               & " where ac.acno = a.acno and UPPER(ac.currencycode) = UPPER(e.currencycode) " _
                                               & IIf(mopttype = rddraft, " and f.remconstituentbankcode = c.bankcode ", " ") _
                                               & " and  f.branchcode = ib.code  and a.actype = e.code and a.operator = u.code " _
                                               & " and a.supervisor = u1.code and a.branchcode = f.branchcode and a.trndate = f.trndate " _
                                               & " and a.auto = f.auto and a.acno = f.acno and " _
                                               & GetIsNullForSQL() & "(a.status,0)=0  " & IIf(mopttype = rddraft, " and f.instrumentnumber<>1 ", " ") & " " _
                                               & " and a.trndate between '" & GetDateStringForSQL(CDate(mstregdate), False) & "' and '" & GetDateStringForSQL(CDate(menregdate), False) & "' and " & IIf(Tacno = 0, " a.acno = " & macno, " a.acno betWeen " & macno & " and " & Tacno) & ""
                                    Else
                                        mstrSql = mstrSql & " trnremitdetails f " _
                                                & " left outer join RemitTransaction r on  r.InstrumentDate =f.TrnDate and r.InstrumentAlpha =f.InstrumentAlpha and  r.instrumentnumber= f.instrumentnumber " _
                                                & "  left outer join constituentbank c on f.remconstituentbankcode = c.bankcode  left outer join constituentbranch c1 on c1.cbcode = C.Bankcode and f.remconstituentbranchcode = c1.cbrcode  left Outer Join ControllingBranchMaster t on ((convert(varchar,f.MtAcNo) =  convert(varchar,t.BranchCode))) " _
                                                & " left outer join accounts inst on inst.acno = isnull(f.instrumentfrom,0) , users u, users u1,accounts ac " _
                                                & " where ac.acno = a.acno and UPPER(ac.currencycode) = UPPER(e.currencycode) " _
                                                & IIf(mopttype = rddraft, " and f.remconstituentbankcode = c.bankcode ", " ") _
                                                & " and  f.branchcode = ib.code  and a.actype = e.code and a.operator = u.code " _
                                                & " and a.supervisor = u1.code and a.branchcode = f.branchcode and a.trndate = f.trndate " _
                                                & " and a.auto = f.auto and a.acno = f.acno and " _
                                               & GetIsNullForSQL() & "(a.status,0)=0  " & IIf(mopttype = rddraft, " and f.instrumentnumber<>1 ", " ") & " " _
                                               & " and a.trndate between '" & GetDateStringForSQL(CDate(mstregdate), False) & "' and '" & GetDateStringForSQL(CDate(menregdate), False) & "' and " & IIf(Tacno = 0, " a.acno = " & macno, " a.acno betWeen " & macno & " and " & Tacno) & ""
                                    End If

                                    If intMultipleType = 1 Then
                                        mstrSql = mstrSql & " and TM.BatchAuto > 0"
                                    ElseIf intMultipleType = 2 Then
                                        mstrSql = mstrSql & " and (TM.BatchAuto is null or TM.BatchAuto = 0) "
                                    End If
                                    If mopttype = rddraft Then
                                        mstrSql = mstrSql & " and (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) "
                                        If blnDDCancelRegister = False Then
                                            mstrSql = mstrSql & " and (case when f.Paymentdate <  '" & GetDateStringForSQL(CDate(menregdate), False) & "' then (" & GetIsNullForSQL() & "(f.instrumentstatus,0)) else 0 end) = 0 "
                                        End If
                                    End If

                                    ' In the daily half, telegraphic transfers take rows with crdr
                                    ' above CreditCurrency_Base, while every other instrument
                                    ' takes rows at or below DebitCurrency_Base.
                                    mstrSql = mstrSql & IIf(Not (mopttype = rdtt), " and a.crdr<=" & CurrencyEnum.DebitCurrency_Base, " and a.crdr > " & CurrencyEnum.CreditCurrency_Base) & "  " & mstrWhereClause

                                    If mopttype = rddraft Then
                                        ' Placing the constituent branch conditions in WHERE makes
                                        ' the c1 left join act as an inner join for drafts. A
                                        ' draft whose remconstituentbranchcode has no
                                        ' constituentbranch row under its bank is left out.
                                        mstrSql = mstrSql & "  and c1.cbcode = C.Bankcode and f.remconstituentbranchcode = c1.cbrcode "
                                    End If
                                End If

                                ' The decision matches the own-bank block: history rows come from
                                ' the temporary copy whenever the range starts before the working
                                ' date.
                                If CDate(mstregdate) <> CDate(mworkingdate) Then
                                    ' The UNION ALL is added only when the daily other-bank half
                                    ' has been built ahead of it.
                                    If CDate(mstregdate) <> mworkingdate And CDate(menregdate) = mworkingdate Then
                                        mstrSql = mstrSql & " union all "
                                    End If
                                    ' Like the daily half, the history half joins constituentbank
                                    ' c and constituentbranch c1 rather than branchmaster c.
                                    mstrSql = mstrSql & mstrMainSql _
                                            & " from " & tmpTableName & " a  " _
                                            & " left outer join TrnMultiplePayOrders TM on a.trndate = TM.trndate and a.branchcode=TM.BranchCode and a.Auto=TM.DDPODailyAuto, "

                                    mstrSql = mstrSql & " accounttype e,branchmaster ib, "

                                    ' For drafts the history half also requires f.printstatus 1
                                    ' directly in its text, while the daily half gets that
                                    ' condition only through mstrWhereClause.
                                    If DBType = DataBaseTypeEnum.Oracle Then
                                        mstrSql = mstrSql & " trnremitdetails f " _
                                               & " left outer join RemitTransaction r on  r.InstrumentDate =f.TrnDate and r.InstrumentAlpha =f.InstrumentAlpha and  r.instrumentnumber= f.instrumentnumber " _
                                               & "  left outer join constituentbank c on f.remconstituentbankcode = c.bankcode  left outer join constituentbranch c1 on c1.cbcode = C.Bankcode and f.remconstituentbranchcode = c1.cbrcode  left Outer Join ControllingBranchMaster t on ((to_char(f.MtAcNo) =  to_char(t.BranchCode))) " _
                                               & " left outer join accounts inst on inst.acno = nvl(f.instrumentfrom,0) , users u, users u1,accounts ac where ac.acno = a.acno and UPPER(ac.currencycode) = UPPER(e.currencycode) " _
                                               & IIf(mopttype = rddraft, " and f.remconstituentbankcode = c.bankcode ", " ") _
                                               & " and  f.branchcode = ib.code  and a.actype = e.code and a.operator = u.code " _
                                               & " and a.supervisor = u1.code and a.branchcode = f.branchcode and a.trndate = f.trndate " _
                                               & " and a.auto = f.auto and a.acno = f.acno  and " _
                                               & GetIsNullForSQL() & "(a.status,0)=0  " & IIf(mopttype = rddraft, " and f.printstatus =1 and f.instrumentnumber<>1 ", " ") & " " _
                                               & " and a.trndate between '" & GetDateStringForSQL(CDate(mstregdate), False) & "' and '" & GetDateStringForSQL(CDate(menregdate), False) & "' and " & IIf(Tacno = 0, " a.acno = " & macno, " a.acno betWeen " & macno & " and " & Tacno) & ""
                                    Else
                                        mstrSql = mstrSql & " trnremitdetails f " _
                                                & " left outer join RemitTransaction r on  r.InstrumentDate =f.TrnDate and r.InstrumentAlpha =f.InstrumentAlpha and  r.instrumentnumber= f.instrumentnumber " _
                                                & "  left outer join constituentbank c on f.remconstituentbankcode = c.bankcode  left outer join constituentbranch c1 on c1.cbcode = C.Bankcode and f.remconstituentbranchcode = c1.cbrcode  left Outer Join ControllingBranchMaster t on ((convert(varchar,f.MtAcNo) =  convert(varchar,t.BranchCode))) " _
                                                & " left outer join accounts inst on inst.acno = isnull(f.instrumentfrom,0) , users u, users u1,accounts ac where ac.acno = a.acno and UPPER(ac.currencycode) = UPPER(e.currencycode) " _
                                                & IIf(mopttype = rddraft, " and f.remconstituentbankcode = c.bankcode ", " ") _
                                                & " and  f.branchcode = ib.code  and a.actype = e.code and a.operator = u.code " _
                                                & " and a.supervisor = u1.code and a.branchcode = f.branchcode and a.trndate = f.trndate " _
                                                & " and a.auto = f.auto and a.acno = f.acno  and " _
                                               & GetIsNullForSQL() & "(a.status,0)=0 " & IIf(mopttype = rddraft, " and f.printstatus =1 and f.instrumentnumber<>1 ", " ") & " " _
                                               & " and a.trndate between '" & GetDateStringForSQL(CDate(mstregdate), False) & "' and '" & GetDateStringForSQL(CDate(menregdate), False) & "' and " & IIf(Tacno = 0, " a.acno = " & macno, " a.acno betWeen " & macno & " and " & Tacno) & ""
                                    End If

                                    If intMultipleType = 1 Then
                                        mstrSql = mstrSql & " and TM.BatchAuto > 0"
                                    ElseIf intMultipleType = 2 Then
                                        mstrSql = mstrSql & " and (TM.BatchAuto is null or TM.BatchAuto = 0) "
                                    End If
                                    If mopttype = rddraft Then
                                        mstrSql = mstrSql & " and (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) "
                                        If blnDDCancelRegister = False Then
                                            mstrSql = mstrSql & " and (case when f.Paymentdate <  '" & GetDateStringForSQL(CDate(menregdate), False) & "' then (" & GetIsNullForSQL() & "(f.instrumentstatus,0)) else 0 end) = 0 "
                                        End If
                                    End If

                                    ' Here crdr is bounded by DebitCurrency_Base for every
                                    ' instrument type, telegraphic transfers included.
                                    mstrSql = mstrSql & " and a.crdr<=" & CurrencyEnum.DebitCurrency_Base & mstrWhereClause

                                    If mopttype = rddraft Then
                                        mstrSql = mstrSql & "  and c1.cbcode = C.Bankcode and f.remconstituentbranchcode = c1.cbrcode "
                                    End If
                                End If

                                ' The other-bank title follows the same pattern as the own-bank
                                ' one, ending in '(other bank)' instead.
                                If blnDDCancelRegister Then
                                    mstrReportTitle = mstrReportTitle & " issue (All) register (other bank) "
                                Else
                                    mstrReportTitle = mstrReportTitle & " issue register (other bank) "
                                End If
                            End If
                        Else
                            Exit Function
                        End If
                        ' ORDER BY follows the whole UNION ALL and sorts on output column aliases,
                        ' so both halves are sorted together. Multiple-pay-order runs group by
                        ' BatchAuto first.
                        If intMultipleType = 0 Then
                            'Rem 19/09/2011 Sorting donot work properly hence "a.currencycode" is replaced with "currencycode"
                            mstrSql = mstrSql & " order by issuedt," & IIf(DBType = DataBaseTypeEnum.Oracle, "currencycode", "a.currencycode") & ", rembrcode,instrumentnumber "
                        Else
                            ' With batches, rows of one BatchAuto stay together. Within a batch
                            ' they are ordered by currency, bank or branch code, instrument number
                            ' and issue date, and rows with a null BatchAuto sort together as one
                            ' group.
                            mstrSql = mstrSql & " order by BatchAuto," & IIf(DBType = DataBaseTypeEnum.Oracle, "currencycode", "a.currencycode") & ", rembrcode,instrumentnumber,issuedt "
                        End If
                        ' The final SQL is written to the log before it runs, so a failing
                        ' statement can be read back from there.
                        AddToLog("getddissueregister", mstrSql)
                        ' This read happens while the temporary copy still exists, because the
                        ' Finally block removes it only after the function leaves.
                        rsDDissue = OpenDataTable(mstrSql, "", True)
                        ' For mail and telegraphic transfers an empty result returns Nothing with
                        ' blnData False. Drafts continue and produce a report from an empty table
                        ' with blnData True.
                        If mopttype <> rddraft Then
                            If rsDDissue.Rows.Count <= 0 Then
                                blnData = False
                                Exit Function
                            End If
                        End If
                        ' The result is bound to the first table of the report, which must be the
                        ' De_DDIssuereg dataset used by the formulas.
                        m_RepUtil.m_Report.Database.Tables(0).SetDataSource(rsDDissue)
                        Dim strSQl As String
                        ' Reads the remittance account description for the title. The title lines
                        ' below read Rows(0), so when no remitparameters row exists for macno they
                        ' throw, the outer Catch swallows the error, and the affected title keeps
                        ' its design-time text.
                        strSQl = " select description as remitacnm from remitparameters where accountcode = " & macno
                        mrsTmp = OpenDataTable(strSQl, "", True)

                        ' Every change to a report object sits inside this Try, whose Catch is
                        ' empty. A missing object or value never stops the report from being
                        ' returned with blnData True.
                        Try
                            ' The Excel layout has different objects, so it only receives the
                            ' page-header texts for other-bank drafts below.
                            If Not m_RepUtil.mByteReportType = RptFileTypeEnum.Excel Then
                                If progid = ProgIdEnum.prgidDDIssueRegChennai Then
                                    ' Each group of header settings has its own empty Catch, so an
                                    ' object missing from one layout does not stop the remaining
                                    ' settings.
                                    Try
                                        ' Sections(1) and Sections(4) are picked by index, so
                                        ' these named objects must sit in those sections of the
                                        ' Chennai report file.
                                        CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("txtDearSir"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Dear Sir, "
                                        CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("txtFind"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Find enclosed list of Demand Draft issued by us "
                                        CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSub"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "SUB: Draft Issued Under a/c. No"
                                        CType(m_RepUtil.m_Report.ReportDefinition.Sections(4).ReportObjects("txtbankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gBankName
                                        CType(m_RepUtil.m_Report.ReportDefinition.Sections(4).ReportObjects("TxtOfficeMgr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "OFFICER/MANAGER" & vbTab
                                        CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("TXTGLACNM"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = GLACNM
                                    Catch ex As Exception
                                    End Try
                                End If
                                If mopttype = rddraft AndAlso progid = ProgIdEnum.prgidDDIssueRegChennai Then
                                    ' For Chennai drafts this end-date text is replaced later by a
                                    ' working-date text in the title step. If that step throws
                                    ' first on a missing remitparameters row, this text remains.
                                    CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("text21"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Draft Memo For Date " & CDate(menregdate).ToString("dd/MM/yyyy")
                                End If

                                Try
                                    CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("text20"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                                    ' text22 shows the machine's clock date and its 24-hour time,
                                    ' not the banking working date.
                                    CType(m_RepUtil.m_Report.ReportDefinition.Sections(4).ReportObjects("text22"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "system date : " & Now.ToString("dd/MM/yyyy") & "  " & TimeOfDay.ToString("HH:mm")
                                    CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("text23"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "user id     : " & UserId & " / " & TerminalId
                                Catch ex As Exception
                                End Try

                                Try
                                    ' The grouping formula follows groupBy: 1 groups by account
                                    ' number and shows acno1, and anything else groups by issue
                                    ' date and shows IssueDt1. The field not used for grouping is
                                    ' suppressed.
                                    If mopttype = rdMT AndAlso progid = ProgIdEnum.prgidddissueregister Then
                                        ' Example: groupBy 1 groups mail transfer rows by
                                        ' {De_DDIssuereg.AcNo}, so each remittance account gets
                                        ' its own group.
                                        If groupBy = 1 Then
                                            m_RepUtil.m_Report.DataDefinition.FormulaFields("mGrpField").Text = "{De_DDIssuereg.AcNo}"
                                            m_RepUtil.m_Report.ReportDefinition.ReportObjects("acno1").ObjectFormat.EnableSuppress = False
                                            m_RepUtil.m_Report.ReportDefinition.ReportObjects("IssueDt1").ObjectFormat.EnableSuppress = True
                                        Else
                                            m_RepUtil.m_Report.DataDefinition.FormulaFields("mGrpField").Text = "{De_DDIssuereg.IssueDt}"
                                            m_RepUtil.m_Report.ReportDefinition.ReportObjects("IssueDt1").ObjectFormat.EnableSuppress = False
                                            m_RepUtil.m_Report.ReportDefinition.ReportObjects("acno1").ObjectFormat.EnableSuppress = True
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try

                                ' The exchange columns and their total are made visible in every
                                ' layout except the Chennai one.
                                If progid <> ProgIdEnum.prgidDDIssueRegChennai Then
                                    Try
                                        ' These objects are also addressed by section index: text4
                                        ' and sumofexchange1 must sit in Sections(1) and field4 in
                                        ' Sections(2).
                                        m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("text4").ObjectFormat.EnableSuppress = False
                                        m_RepUtil.m_Report.ReportDefinition.Sections(2).ReportObjects("field4").ObjectFormat.EnableSuppress = False
                                        m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("sumofexchange1").ObjectFormat.EnableSuppress = False

                                    Catch ex As Exception
                                    End Try

                                End If
                                Try
                                    If (intbrsel = 1) Then
                                        ' Own-bank registers caption the code column 'br code',
                                        ' because rembrcode then holds the remitting branch.
                                        ' Other-bank registers caption it 'bk code' for the
                                        ' constituent bank code. text26 reads the same in both.
                                        CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("brcode"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "br code"
                                        CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("text26"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "rem br name"
                                    ElseIf (intbrsel = 2) Then
                                        CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("brcode"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "bk code"
                                        CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("text26"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "rem br name"

                                    End If
                                Catch ex As Exception
                                End Try

                                If mopttype = rddraft Then
                                    CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "dd no."
                                    ' Example: an own-bank draft register for account 5001 and
                                    ' branches 1 to 20 reads 'Draft  issue register (own bank)
                                    ' from date <start> to <end> a/c no 5001 <remitacnm> remit
                                    ' branch 1 to 20 taken as on <working date>', with each date
                                    ' in dd/MM/yyyy.
                                    CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("text21"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mstrReportTitle & " from date " & CDate(mstregdate).ToString("dd/MM/yyyy") & " to " & CDate(menregdate).ToString("dd/MM/yyyy") & " a/c no " & macno & " " & mrsTmp.Rows(0).Item("remitacnm") & " remit branch " & lngddstbranch & " to " & lngddenbranch & " taken as on " & CDate(mworkingdate).ToString("dd/MM/yyyy")
                                    If progid = ProgIdEnum.prgidDDIssueRegChennai Then
                                        ' For the Chennai program this replaces the title just
                                        ' set, so its drafts show only the working date.
                                        CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("text21"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Draft Memo For Date " & CDate(mworkingdate).ToString("dd/MM/yyyy")
                                    End If
                                ElseIf mopttype = rdMT Then
                                    CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "MT No"
                                    CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("text21"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mstrReportTitle & " from date " & CDate(mstregdate).ToString("dd/MM/yyyy") & " to " & CDate(menregdate).ToString("dd/MM/yyyy") & " a/c no " & macno & " " & mrsTmp.Rows(0).Item("remitacnm") & " remit branch " & lngddstbranch & " to " & lngddenbranch & " taken as on " & CDate(mworkingdate).ToString("dd/MM/yyyy")
                                ElseIf mopttype = rdtt Then
                                    CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "tt no"
                                    ' The telegraphic transfer title inserts ' register' before '
                                    ' from date', so an own-bank run reads 'Telegrafic Transfer
                                    ' issue register (own bank)  register from date ...'.
                                    CType(m_RepUtil.m_Report.ReportDefinition.Sections(1).ReportObjects("text21"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mstrReportTitle & " register from date " & CDate(mstregdate).ToString("dd/MM/yyyy") & " to " & CDate(menregdate).ToString("dd/MM/yyyy") & " a/c no " & macno & " " & mrsTmp.Rows(0).Item("remitacnm") & " remit branch " & lngddstbranch & " to " & lngddenbranch & " taken as on " & CDate(mworkingdate).ToString("dd/MM/yyyy")
                                End If

                            Else
                                If intbrsel = 2 AndAlso mopttype = rddraft Then
                                    ' mworkingdate is an Object, so it is concatenated in its
                                    ' default string form, not dd/MM/yyyy.
                                    CType(m_RepUtil.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRep"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Constituent Bank DD Report As on Date : " & mworkingdate
                                    ' These objects are reached by area name and section index, so
                                    ' the Excel layout must have a PageHeaderArea1 whose first
                                    ' section holds txtRep, txtBank and txtUser.
                                    CType(m_RepUtil.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                                    CType(m_RepUtil.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserId & " / " & TerminalId
                                End If

                            End If
                        Catch ex As Exception
                        End Try

                        ' This line is reached after binding even when a draft result is empty or
                        ' a header step failed. blnData True means the report was bound, not that
                        ' rows exist.
                        blnData = True


                    Else : Exit Function
                    End If
                    ' The ReportDocument returned here is the one m_RepUtil holds, already bound
                    ' to rsDDissue and carrying the texts set above.
                    Getddissueregister = m_RepUtil.m_Report

                ' mregistertype 0 falls here, builds nothing and returns Nothing, though the
                ' Finally block still runs.
                Case Else

            End Select

        Catch ex As Exception
            ' Any failure is wrapped and rethrown. The Finally block still removes the temporary
            ' table or closes the connection.
            Throw LANVOVEXError(ex, "getddissueregister", g_modName, True)
        Finally
            ' Runs on every exit, including the early Exit Function paths and thrown errors. On
            ' Oracle the temporary table is a real table, so it is dropped here. On SQL Server the
            ' connection is closed instead, which ends the session that owns the # table.
            Select Case DBType
                Case DataBaseTypeEnum.Oracle
                    DropTableExist(tmpTableName, True)
                Case DataBaseTypeEnum.SqlServer
                    ' cnClose runs on every SQL Server exit, whether or not a # table was created.
                    Call cnClose()
            End Select
        End Try

    End Function

End Class
