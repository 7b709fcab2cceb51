' Builds SQL text for branch day-end reports, runs it through OpenDataTable and binds the
' resulting tables to Crystal report documents loaded by clsCallReport, and also provides lookups
' and a rebuild of the daily statement-print account list. Each report function first runs its
' main query; when that returns no rows or the report layout cannot be loaded, it sets the ByRef
' blndata flag to False and returns Nothing. On success it sets blndata to True and returns the
' populated ReportDocument. Exceptions in any method are wrapped by LANVOVEXError and rethrown.
' Date literals are always formatted through GetDateStringForSQL or SQLDATEFORMAT, and null
' handling through GetIsNullForSQL, so the same text can run on Oracle and on the other database
' type.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dBranchDayEnd
    Inherits DataCommon

    ''' <summary>
    ''' Returns a report whose first subreport holds each branch's GL balance for account type code
    ''' 1. The other subreports hold balances of base-type-1 accounts listed in
    ''' groupbalanceaccounts, one subreport per applyby letter. Balances are read from Branchglpl
    ''' when pRepDate equals WorkingDate, and otherwise from the Balances history for that date.
    ''' </summary>
    Public Function BranchWiseDABAndCashOnHand(ByRef blndata As Boolean, ByVal mBranchCode As Long, ByVal pRepDate As Date,
    ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sb As New System.Text.StringBuilder
        Dim dtCash As DataTable
        ' One builder per applyby letter (C, B, A, X, D). All five share the same select list and
        ' joins, so every subreport receives the same columns.
        Dim sbCashBal, sbDABBal, sbAxisBal, sbAktifBal, sbNostroBal As New System.Text.StringBuilder
        Dim cls As clsCallReport
        cls = New clsCallReport
        Try
            ' Main query, limited to the GL account of account type code 1. For example, if
            ' pRepDate equals WorkingDate the source table is Branchglpl with no date filter. If
            ' pRepDate is any other day, the source is Balances, and a trndate filter is appended
            ' below.
            sb.Append("select bm.code as BranchCode,at.CurrencyCode,bm.name as BrName," _
                    & "bg.closingbalance,ac.Name as AcName,GLaccountnumber from " _
                    & "branchmaster bm, " & IIf(pRepDate = WorkingDate, "Branchglpl", "Balances") & " bg, " _
                    & "Accounttype at,Accounts ac " _
                    & " where bg.branchcode=bm.code and at.Code=1 " _
                    & "and bg.acno=at.GLaccountnumber and bg.acno=ac.acno ")

            ' Selects base-type-1 accounts whose currency matches their account type and that are
            ' registered in groupbalanceaccounts with applyby 'C'. The four queries that follow
            ' differ only in that letter.
            sbCashBal.Append("select bm.code as BranchCode,at.CurrencyCode,bm.name as BrName," _
                & "bg.closingbalance,ac.Name as AcName,ac.acno from " _
                & "branchmaster bm, " & IIf(pRepDate = WorkingDate, "Branchglpl", "Balances") & " bg, " _
                & "Accounttype at,Accounts ac,groupbalanceaccounts gb " _
                & " where bg.branchcode=bm.code and ac.basetype=1 and at.code = ac.actype " _
                & " and at.currencycode = ac.currencycode and bg.acno=ac.acno and bg.acno=gb.acno and gb.applyby='C' ")

            sbDABBal.Append("select bm.code as BranchCode,at.CurrencyCode,bm.name as BrName," _
                & "bg.closingbalance,ac.Name as AcName,ac.acno from " _
                & "branchmaster bm, " & IIf(pRepDate = WorkingDate, "Branchglpl", "Balances") & " bg, " _
                & "Accounttype at,Accounts ac,groupbalanceaccounts gb " _
                & " where bg.branchcode=bm.code and ac.basetype=1 and at.code = ac.actype " _
                & " and at.currencycode = ac.currencycode and bg.acno=ac.acno and bg.acno=gb.acno and gb.applyby='B' ")

            sbAxisBal.Append("select bm.code as BranchCode,at.CurrencyCode,bm.name as BrName," _
               & "bg.closingbalance,ac.Name as AcName,ac.acno from " _
               & "branchmaster bm, " & IIf(pRepDate = WorkingDate, "Branchglpl", "Balances") & " bg, " _
               & "Accounttype at,Accounts ac,groupbalanceaccounts gb " _
               & " where bg.branchcode=bm.code and ac.basetype=1 and at.code = ac.actype " _
               & " and at.currencycode = ac.currencycode and bg.acno=ac.acno and bg.acno=gb.acno and gb.applyby='A' ")

            sbNostroBal.Append("select bm.code as BranchCode,at.CurrencyCode,bm.name as BrName," _
             & "bg.closingbalance,ac.Name as AcName,ac.acno from " _
             & "branchmaster bm, " & IIf(pRepDate = WorkingDate, "Branchglpl", "Balances") & " bg, " _
             & "Accounttype at,Accounts ac,groupbalanceaccounts gb " _
             & " where bg.branchcode=bm.code and ac.basetype=1 and at.code = ac.actype " _
             & " and at.currencycode = ac.currencycode and bg.acno=ac.acno and bg.acno=gb.acno and gb.applyby='X' ")

            sbAktifBal.Append("select bm.code as BranchCode,at.CurrencyCode,bm.name as BrName," _
          & "bg.closingbalance,ac.Name as AcName,ac.acno from " _
          & "branchmaster bm, " & IIf(pRepDate = WorkingDate, "Branchglpl", "Balances") & " bg, " _
          & "Accounttype at,Accounts ac,groupbalanceaccounts gb " _
          & " where bg.branchcode=bm.code and ac.basetype=1 and at.code = ac.actype " _
          & " and at.currencycode = ac.currencycode and bg.acno=ac.acno and bg.acno=gb.acno and gb.applyby='D' ")

            ' Historical runs need a trndate filter, because Balances holds one row per account
            ' per day. Branch 9999 is also excluded here, while the current-day source keeps it
            ' unless a branch filter applies.
            If pRepDate <> WorkingDate Then
                sb.Append(" and bg.branchcode<>9999 and bg.trndate='" & GetDateStringForSQL(pRepDate, False) & "' ")
                sbCashBal.Append(" and bg.branchcode<>9999 and bg.trndate='" & GetDateStringForSQL(pRepDate, False) & "' ")
                sbDABBal.Append(" and bg.branchcode<>9999 and bg.trndate='" & GetDateStringForSQL(pRepDate, False) & "' ")
                sbAxisBal.Append(" and bg.branchcode<>9999 and bg.trndate='" & GetDateStringForSQL(pRepDate, False) & "' ")
                sbAktifBal.Append(" and bg.branchcode<>9999 and bg.trndate='" & GetDateStringForSQL(pRepDate, False) & "' ")
                sbNostroBal.Append(" and bg.branchcode<>9999 and bg.trndate='" & GetDateStringForSQL(pRepDate, False) & "' ")
            End If

            ' Codes 0 and 9999 both mean all branches. Any other code, for example 12, appends "
            ' and bm.code=12" to all six queries.
            If mBranchCode <> 0 And mBranchCode <> 9999 Then
                sb.Append(" and bm.code=" & mBranchCode)
                sbCashBal.Append(" and bm.code=" & mBranchCode)
                sbDABBal.Append(" and bm.code=" & mBranchCode)
                sbAxisBal.Append(" and bm.code=" & mBranchCode)
                sbAktifBal.Append(" and bm.code=" & mBranchCode)
                sbNostroBal.Append(" and bm.code=" & mBranchCode)
            End If
            ' The applyby 'X' builder receives no order by, so its rows come back in whatever
            ' order the database returns.
            sb.Append(" order by bm.code, at.CurrencyCode ")
            sbCashBal.Append(" order by bm.code, at.CurrencyCode  ")
            sbDABBal.Append(" order by bm.code, at.CurrencyCode  ")
            sbAxisBal.Append(" order by bm.code, at.CurrencyCode  ")
            sbAktifBal.Append(" order by bm.code, at.CurrencyCode  ")

            ' Only the main query decides whether a report is produced at all. Empty group queries
            ' later are padded instead of stopping the report.
            dtCash = OpenDataTable(sb.ToString, "", True)
            If dtCash.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' GetReport returning False means the layout could not be loaded. The caller then gets
            ' blndata False, even though data exists.
            If cls.GetReport(ReportId.BranchWiseDABandCashOnHand, RptFileTypeEnum.Crystal, True) Then
                Try
                    ' Each subreport binding sits in its own Try with an empty Catch. A missing
                    ' subreport name or a failed query leaves that subreport unbound, and the
                    ' remaining subreports are still processed.
                    cls.m_Report.OpenSubreport("Report1.rpt").Database.Tables(0).SetDataSource(dtCash)
                Catch ex As Exception
                End Try
                Try
                    ' Empties the table that was bound to the previous subreport before the
                    ' variable is pointed at the next query's result.
                    dtCash.Rows.Clear()
                    dtCash.Clear()
                    dtCash = OpenDataTable(sbCashBal.ToString, "", True)
                    ' When the group query returns no rows, one row with only BranchCode = 1 set
                    ' is added. The subreport then receives one row rather than an empty table.
                    If IsNothing(dtCash) OrElse dtCash.Rows.Count = 0 Then
                        Dim dr As DataRow = dtCash.NewRow
                        dr("BranchCode") = 1
                        dtCash.Rows.Add(dr)
                    End If
                    ' The applyby 'C' rows are bound to this subreport.
                    cls.m_Report.OpenSubreport("DABBalances").Database.Tables(0).SetDataSource(dtCash)
                Catch ex As Exception
                End Try
                Try
                    dtCash.Rows.Clear()
                    dtCash.Clear()
                    dtCash = OpenDataTable(sbDABBal.ToString, "", True)
                    If IsNothing(dtCash) OrElse dtCash.Rows.Count = 0 Then
                        Dim dr As DataRow = dtCash.NewRow
                        dr("BranchCode") = 1
                        dtCash.Rows.Add(dr)
                    End If
                    ' The applyby 'B' rows are bound to this subreport.
                    cls.m_Report.OpenSubreport("NostroBalances").Database.Tables(0).SetDataSource(dtCash)
                Catch ex As Exception
                End Try

                Try
                    dtCash.Rows.Clear()
                    dtCash.Clear()
                    dtCash = OpenDataTable(sbAxisBal.ToString, "", True)
                    If IsNothing(dtCash) OrElse dtCash.Rows.Count = 0 Then
                        Dim dr As DataRow = dtCash.NewRow
                        dr("BranchCode") = 1
                        dtCash.Rows.Add(dr)
                    End If
                    ' The applyby 'A' rows are bound to this subreport.
                    cls.m_Report.OpenSubreport("AktifBalances").Database.Tables(0).SetDataSource(dtCash)
                Catch ex As Exception
                End Try

                Try
                    dtCash.Rows.Clear()
                    dtCash.Clear()
                    dtCash = OpenDataTable(sbNostroBal.ToString, "", True)
                    If IsNothing(dtCash) OrElse dtCash.Rows.Count = 0 Then
                        Dim dr As DataRow = dtCash.NewRow
                        dr("BranchCode") = 1
                        dtCash.Rows.Add(dr)
                    End If

                    ' The applyby 'X' rows are bound to this subreport.
                    cls.m_Report.OpenSubreport("AxisBalance.rpt").Database.Tables(0).SetDataSource(dtCash)
                Catch ex As Exception
                End Try
                Try
                    ' This subreport is only filled when the report's Subreports collection holds
                    ' an entry with this name. If the lookup throws, the Catch skips it, and the
                    ' applyby 'D' query is never run.
                    If cls.m_Report.Subreports.Item("ZirratBalances").IsSubreport Then
                        dtCash.Rows.Clear()
                        dtCash.Clear()
                        dtCash = OpenDataTable(sbAktifBal.ToString, "", True)
                        If IsNothing(dtCash) OrElse dtCash.Rows.Count = 0 Then
                            Dim dr As DataRow = dtCash.NewRow
                            dr("BranchCode") = 1
                            dtCash.Rows.Add(dr)
                        End If

                        cls.m_Report.OpenSubreport("ZirratBalances").Database.Tables(0).SetDataSource(dtCash)
                    End If

                Catch ex As Exception
                End Try
                Try
                    ' Text objects are located by name in the report definition. If any name is
                    ' absent, the remaining header texts after it are not set, but the report is
                    ' still returned. Dates use the dd/MMM/yyyy pattern.
                    DirectCast(cls.m_Report.ReportDefinition.ReportObjects("txtBankTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ""
                    DirectCast(cls.m_Report.ReportDefinition.ReportObjects("txtRptTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Branch Wise DAB And Cash On Hand Report As On " & pRepDate.ToString("dd/MMM/yyyy")
                    DirectCast(cls.m_Report.ReportDefinition.ReportObjects("txtWorkingDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = WorkingDate.ToString("dd/MMM/yyyy")
                    DirectCast(cls.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                Catch ex As Exception
                End Try
            Else
                blndata = False
                Return Nothing
            End If

            blndata = True
            Return cls.m_Report

        Catch ex As Exception
            ' Errors raised outside the inner Try blocks, such as a failing main query, reach the
            ' caller wrapped by LANVOVEXError.
            Throw LANVOVEXError(ex, "BranchWiseDABAndCashOnHand", gModuleName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns a deposit-position report with one row per base type (2, 3 and 6) and currency. Each
    ''' row holds the summed opening balances, an added bank-deposit figure for types 3 and 6, and a
    ''' converted total using the currency's notrate. Rates and balances come from history tables
    ''' when trnDate is not the working date.
    ''' </summary>
    Public Function DailyDepositPositionBMA(ByRef blndata As Boolean, ByVal trnDate As Date, ByVal WorkingDate As Date,
          ByVal UserId As String, ByVal TerminalId As Integer, Optional ByVal branchCode As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim dtRptDet As DataTable
        Dim header As Solroza.General.NewHeader
        Dim cls As clsCallReport
        Dim realBal, unclrBal As String
        Dim query As New System.Text.StringBuilder
        cls = New clsCallReport
        header = New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.Banking, System.AppDomain.CurrentDomain.BaseDirectory)
        ' Holds the database-specific null-replacement function name. It is spliced into the SQL
        ' wherever sums or rates may be null.
        Dim IsNullForSQL As String = GetIsNullForSQL()
        realBal = ""
        unclrBal = ""

        Dim curRate As String
        Dim trnDateSql As String = GetDateStringForSQL(trnDate, False)

        Try
            ' A past date needs both the rate and the balance as of that day, so both are built as
            ' subqueries instead of plain column references.
            If trnDate <> WorkingDate Then
                ' Derived table holding every CurrencyHistory row whose ApplCableRateDate is the
                ' latest one on or before trnDate. It is joined below in place of the Currency
                ' table.
                curRate = "(select * from CurrencyHistory where ApplCableRateDate=" _
                    & "(select max(ApplCableRateDate) from CurrencyHistory where " _
                    & "ApplCableRateDate <= '" & trnDateSql & "'))"

                ' Oracle form: uses the Balances row dated exactly trnDate. If there is none, it
                ' uses the row at the earliest trndate after trnDate. If that is also missing, it
                ' falls back to the account's current Openingbalance.
                If DBType = DataBaseTypeEnum.Oracle Then
                    realBal = "  NVL((select Openingbalance from balances where acno=a.acno and trndate ='" & trnDateSql & "'),   " _
                        & " NVL((Select Openingbalance from balances b1 where acno=a.acno and trndate = (Select Min(Trndate) From Balances b2 where b1.acno = b2.acno and trndate >'" & trnDateSql & "')) ," _
                        & "    a.Openingbalance ))" : unclrBal = "  NVL((select Openingbalance from balances where acno=b.acno and " _
                        & "trndate ='" & trnDateSql & "'),  " _
                        & "  NVL((Select Openingbalance from balances b1 where acno=b.acno" _
                        & " and trndate = (Select Min(Trndate) From Balances b2 where b1.acno = b2.acno and trndate >'" & trnDateSql & "')) , " _
                        & "   b.Openingbalance ))"

                Else
                    ' Other-database form: uses the latest Balances row on or before trnDate. If
                    ' there is none, it uses the earliest row after it, and then falls back to the
                    ' account's Openingbalance. Unlike the Oracle form, an earlier date can
                    ' satisfy the first lookup.
                    realBal = "  IsNull((select top 1 Openingbalance from balances where acno=a.acno and trndate<='" & trnDateSql & "' order by trndate desc)," _
                        & "    isnull((select top 1 Openingbalance from balances where acno=a.acno and trndate>'" & trnDateSql & "' order by trndate)," _
                        & "    a.Openingbalance ))" : unclrBal = "  IsNull((select top 1 Openingbalance from balances where acno=b.acno and trndate<='" & trnDateSql & "' order by trndate desc)," _
                        & "    isnull((select top 1 Openingbalance from balances where acno=b.acno and trndate>'" & trnDateSql & "' order by trndate)," _
                        & "    b.Openingbalance))"
                End If

            Else
                ' On the working date, the live Currency rates and the accounts' own opening
                ' balances are used directly.
                curRate = "Currency"
                realBal = "a.openingbalance"
                unclrBal = "b.openingbalance"
            End If

            ' First block covers base type 2. bankDeposit is fixed at 0, so Net equals the
            ' opening-balance sum.
            query.Append(" select sum(" & realBal & ") opBal,a.basetype,a.currencycode,0 bankDeposit," & IsNullForSQL & "(sum(" & realBal & "),0) Net, ")
            ' A null notrate is treated as 1. For example, a rate of 80 with a sum of 1000 gives
            ' BalInAFA 80000.
            query.Append(" c.notrate,(" & IsNullForSQL & "(c.notrate,1) * " & IsNullForSQL & "(sum(" & realBal & "),0)) BalInAFA, ")
            ' CurrOrder sorts AFN, USD, EUR, GBP and PKR as 1 to 5. Every other currency shares 6.
            query.Append(" case a.currencycode when 'AFN' then 1 when 'USD' then 2 when 'EUR' then 3 when 'GBP' then 4 when 'PKR' then 5 else 6 end CurrOrder ")
            query.Append(" from accounts a inner join " & curRate & " c on a.currencycode = c.code ")
            query.Append(" where a.basetype = 2 and a.status <> 9 ")

            ' Only 9999 removes the branch filter. Any other value, including the default 0, is
            ' applied as a branch code.
            If branchCode <> 9999 Then query.Append(" and a.branchcode = " & branchCode)

            query.Append(" group by a.basetype,a.currencycode,c.notrate ")
            query.Append(" union all ")
            ' The joined ca subquery has one row per base type and currency, and that row repeats
            ' for every account in the group. Taking avg returns that single value instead of
            ' multiplying it by the account count. For example, a bankDeposit of 500 with an opBal
            ' of 1000 gives Net 1500.
            query.Append(" select " & IsNullForSQL & "(sum(" & realBal & "),0) opBal,a.basetype,a.currencycode," & IsNullForSQL & "(avg(ca.caBankDeposit),0) bankDeposit," _
                & "(" & IsNullForSQL & "(avg(ca.caBankDeposit),0)+" & IsNullForSQL & "(sum(" & realBal & "),0)) Net, ")
            query.Append(" c.notrate,(" & IsNullForSQL & "(c.notrate,1) * (" & IsNullForSQL & "(avg(ca.caBankDeposit),0)+" & IsNullForSQL & "(sum(" & realBal & "),0))) BalInAFA, ")
            query.Append(" case a.currencycode when 'AFN' then 1 when 'USD' then 2 when 'EUR' then 3 when 'GBP' then 4 when 'PKR' then 5 else 6 end CurrOrder ")
            query.Append(" from accounts a inner join " & curRate & " c on a.currencycode = c.code ")
            ' Sums the opening balance of the listed account numbers per base type and currency.
            ' It uses unclrBal, which applies the same date logic as realBal but to alias b.
            query.Append(" left outer join (select sum(" & unclrBal & ") caBankDeposit,basetype,currencycode ")
            query.Append(" from accounts b where acno in (1001201030300,1001201032619,1001201032761,1001201032771,1001201032814,1001202038229,1001202095843," _
                & "1001203050034,1001202038532, ")
            query.Append(" 1001202048277,1001204039115,1001202095733,1001202095310,1001201032770,1001202048120,1001202095742,1001201030236,1001201030275,1001202095327) ")
            query.Append(" group by basetype,currencycode) ca on a.basetype =ca.basetype and a.CURRENCYCODE =  ca.currencycode ")
            query.Append(" where a.basetype = 3 and a.status <> 9 ")

            If branchCode <> 9999 Then query.Append(" and a.branchcode = " & branchCode)

            query.Append(" group by a.basetype,a.currencycode,c.notrate ")
            query.Append(" union all ")
            ' Third block covers base type 6. It uses the same avg-over-join pattern, with the
            ' deposit taken from its own two-account list.
            query.Append(" select " & IsNullForSQL & "(sum(" & realBal & "),0) opBal,a.basetype,a.currencycode," & IsNullForSQL & "(avg(fd.fdBankDeposit),0) bankDeposit," _
                & "(" & IsNullForSQL & "(avg(fd.fdBankDeposit),0)+" & IsNullForSQL & "(sum(" & realBal & "),0)) Net, ")
            query.Append(" c.notrate,(" & IsNullForSQL & "(c.notrate,1) * (" & IsNullForSQL & "(avg(fd.fdBankDeposit),0)+" & IsNullForSQL & "(sum(" & realBal & "),0))) BalInAFA, ")
            query.Append(" case a.currencycode when 'AFN' then 1 when 'USD' then 2 when 'EUR' then 3 when 'GBP' then 4 when 'PKR' then 5 else 6 end CurrOrder ")
            query.Append(" from accounts a inner join " & curRate & " c on a.currencycode = c.code ")
            query.Append(" left outer join (select sum(" & unclrBal & ") fdBankDeposit,basetype,currencycode ")
            query.Append(" from accounts b where acno in ( 1001021036574,1001021236574) ")
            query.Append(" group by basetype,currencycode) fd on a.basetype =fd.basetype and a.CURRENCYCODE =  fd.currencycode ")
            query.Append(" where a.basetype = 6 and a.status <> 9 ")

            If branchCode <> 9999 Then query.Append(" and a.branchcode = " & branchCode)

            query.Append(" group by a.basetype,a.currencycode,c.notrate ")
            dtRptDet = OpenDataTable(query.ToString, "", True)

            ' No qualifying accounts in any of the three blocks means no report is returned.
            If dtRptDet.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            If cls.GetReport(ReportId.DailyDepositPositionBMA, RptFileTypeEnum.Crystal, True) Then
                Try
                    Dim BankName As String = ""
                    ' The four header parts are joined without separators.
                    BankName = header.ClientName1 + header.State + header.City + header.ClientName2
                    cls.m_Report.Database.Tables(0).SetDataSource(dtRptDet)
                    DirectCast(cls.m_Report.ReportDefinition.ReportObjects("txtBankTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = BankName
                    ' The title shows branchCode as passed, including 0 or 9999.
                    DirectCast(cls.m_Report.ReportDefinition.ReportObjects("txtRptTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Daily Deposit Position Of Bank As On " & trnDate.ToString("dd/MMM/yyyy") & " , Branch Code " & branchCode
                    DirectCast(cls.m_Report.ReportDefinition.ReportObjects("txtWorkingDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = WorkingDate.ToString("dd/MMM/yyyy")
                    DirectCast(cls.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                Catch ex As Exception
                End Try
            Else
                blndata = False
                Return Nothing
            End If
            blndata = True
            Return cls.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DailyDepositPositionBMA", gModuleName, True)
        Finally
            ' The Finally block runs on both the success and error paths. It clears and disposes
            ' the detail table whenever one was loaded.
            header = Nothing
            query = Nothing
            If Not IsNothing(dtRptDet) Then dtRptDet.Rows.Clear() : dtRptDet.Clear() : dtRptDet.Dispose() : dtRptDet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns distinct charge and account-type pairs from BrGradeAcTypeCharges whose lastapplDate
    ''' is before pDate and whose frequency is in pFreq. Rows are ordered by account type and then
    ''' by last application date.
    ''' </summary>
    Public Function GetAcTypeListForPendingChargesCalcAlert(ByVal pFreq As String, ByVal pDate As Date) As DataTable
        Dim dt As DataTable
        Dim sql As String
        Try
            ' pFreq is inserted as-is inside the IN (...) list, so it must already be a valid SQL
            ' value list, for example "1,3". An empty string yields invalid SQL, and the resulting
            ' error is rethrown.
            sql = "select distinct cm.description chargesdescr,ac.alphacode AcTypeDescr,bg.lastapplDate," _
                & "bg.frequency,bg.actype  from BrGradeAcTypeCharges bg " _
                & "  inner join chargesmaster cm on bg.chargesno = cm.chargesno " _
                & " inner join accounttype ac on bg.actype=ac.code " _
                & " where bg.lastapplDate < '" & GetDateStringForSQL(pDate, False) & "' and frequency in (" & pFreq & ")" _
                & " order by bg.actype,bg.lastapplDate "
            dt = OpenDataTable(sql, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcTypeListForPendingChargesCalcAlert", gModuleName, True)
        Finally
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Counts TDSMaster rows for one branch that have ReversalInd 7 and no ReversalSupervisor.
    ''' </summary>
    Private Function GetECSReversalUnauthoRec(ByVal BranchID As Integer) As Integer
        Dim sql As String
        Try
            sql = " Select count(*) from TDSMaster where ReversalInd = " & 7 & " and ReversalSupervisor is null " & " and branchcode = " & BranchID
            Return GetRecordCount(sql, False)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetECSReversalUnauthoRec", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds TodayStmtPrnAcs with the accounts whose statements fall due by pWorkingDate. Each
    ''' inserted row gets status 0. It rebuilds either the whole table or one branch's slice,
    ''' depending on whether pBranchCode is given. It returns True whenever both statements
    ''' complete, and errors are rethrown.
    ''' </summary>
    Public Function GetTodayStmtPrnAcsForMHC(ByVal pWorkingDate As Date, Optional ByVal pBranchCode As Object = Nothing) As Boolean
        Dim sql As String
        Try
            ' Without a branch, the whole table is emptied before being refilled. Running it twice
            ' on the same day therefore does not duplicate rows.
            If IsNothing(pBranchCode) Then
                sql = "Delete TodayStmtPrnAcs"
                ExecuteQuery(sql, True, 180)
                ' Eligible accounts have StatementInd 1, StmtMode 1 or 2, a positive
                ' StatementFrequency, BaseType above 1, a status other than 9 (a null status
                ' counts as 0), and NextStmtDate on or before the working date. A null StmtMode
                ' becomes 0 and is excluded.
                sql = "Insert into TodayStmtPrnAcs(custid, acno, status) " _
                    & "(Select CustomerNumber, Acno, 0 " _
                    & "from Accounts Where StatementInd = 1 and " & GetIsNullForSQL() & "(StmtMode,0) in(1,2) " _
                    & "And StatementFrequency > 0 And BaseType > 1 And " & GetIsNullForSQL() & "(Status,0) <> 9 " _
                    & "And NextStmtDate <= '" & pWorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "')"
                ExecuteQuery(sql, True, 180)
                Return True
            End If
            ' The branch delete matches on the first four characters of acno. For example,
            ' pBranchCode 1001 removes every row whose acno starts with "1001". Oracle treats a
            ' substr start of 0 as 1.
            If DBType = DataBaseTypeEnum.Oracle Then
                sql = "Delete TodayStmtPrnAcs where substr(acno,0,4) = " & pBranchCode
            Else
                sql = "Delete TodayStmtPrnAcs where left(acno,4) = " & pBranchCode
            End If
            ExecuteQuery(sql, True, 180)
            ' The branch insert selects on the Accounts.BranchCode column, whereas the delete
            ' above uses the acno prefix. Both must name the same accounts for the rebuild to
            ' replace exactly that branch's rows.
            sql = "Insert into TodayStmtPrnAcs " _
                & "Select CustomerNumber, Acno, 0 " _
                & "from Accounts Where StatementInd = 1 and " & GetIsNullForSQL() & "(StmtMode,0) in(1,2) " _
                & "And StatementFrequency > 0 And BaseType > 1 And " & GetIsNullForSQL() & "(Status,0) <> 9 " _
                & "And NextStmtDate <= '" & pWorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "' " _
                & "and BranchCode = " & pBranchCode
            ExecuteQuery(sql, True, 180)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTodayStmtPrnAcsForMHC", gModuleName, True)
        End Try
    End Function

End Class
