' Builds Crystal Reports documents for three banking reports: a day-begin register of
' fixed-deposit interest credits (detail or per-type summary), a statement of current, savings and
' fixed balances per code from NrbCodeMst, and a list of ATM switch transactions from TrnAudit.
' Each method follows the same path: clsCallReport.GetReport loads the template into m_Report, a
' SQL string is built, OpenDataTable runs it, and the rows are bound to the report's first table.
' Header text objects are then filled from gStrRepHeader, the user and the terminal. The ByRef
' flag tells the caller whether rows were found, and any exception is passed to LANVOVEXError and
' rethrown.
#Region "Imports"

Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums

#End Region

Partial Public Class clsReport5
    Inherits clsCommon

#Region "Module Constants"

#End Region

    ''' <summary>
    ''' Returns the interest register for one transaction date and an inclusive account-number range
    ''' in one branch. pSummary picks either the per-deposit detail report or the per-account-type
    ''' summary. The detail layout is further chosen by mPayToAcWIse. blndata is False when the
    ''' query returns no rows; in that case the loaded but unbound report is still returned, not
    ''' Nothing.
    ''' </summary>
    Public Function GetFDInterestRegDayBegin(ByRef blndata As Boolean, ByVal pSummary As Boolean, ByVal pBranchCode As Integer, ByVal pFAcno As Double, ByVal pTAcno As Double, ByVal pTrnDate As Date, ByVal pWorkingdate As Date, ByVal pUserID As String, ByVal pTerminalId As Integer, Optional ByVal mPayToAcWIse As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dtResult As DataTable = Nothing
        Dim strTitle As String
        Dim strTrnTable As String
        Dim cReport As New clsCallReport
        Dim strQuery As New StringBuilder

        Try

            ' Detail branch: one row per matching interest transaction, with deposit, account type
            ' and pay-to account details.
            If Not pSummary Then

                ' IIf evaluates both enum arguments and returns Object, which GetReport receives
                ' as the report id; only the chosen one is used.
                If cReport.GetReport(
                    IIf(mPayToAcWIse = True, EnumClass.ReportId.IntPayoutFDSumPayToAcWise,
                        EnumClass.ReportId.IntPayoutFDDetPayToAcWise),
                    EnumClass.RptFileTypeEnum.Cr, True) Then

                    ' Transactions for the current working date are read from DailyTransactions;
                    ' any other date reads a per-month table named "Trn" + GetMonthName(month,
                    ' True) + the four-digit year, so the report can only find past dates whose
                    ' monthly table exists.
                    If pTrnDate = pWorkingdate Then
                        strTrnTable = "DailyTransactions"
                    Else
                        strTrnTable = "Trn" & GetMonthName(pTrnDate.Month, True) & pTrnDate.Year
                    End If

                    ' Clears the builder so the query text starts empty before the parts are
                    ' appended.
                    strQuery.Length = 0

                    strQuery.Append(" select m.auto, m.DepositNumber, m.trndate, m.branchcode,")
                    strQuery.Append(" m.AcNo, a.name as Depname, m.Amount, ")
                    strQuery.Append(" i.PayToAcno, a1.name as PaytoName,")


                    strQuery.Append("d.interestfrequency,d.interestrate, A.AcType, AT.AlphaCode,")
                    strQuery.Append(" AT.AccountName, AT.CurrencyCode,d.ReceiptNumber, at1.Code as PayAcType ,at1.AlphaCode as PayAlphacode,at1.AccountName as PayAccName  ,d.depositamount ")
                    strQuery.Append("from Accounts A, Depositmaster D, AccountType AT, ")
                    strQuery.Append(strTrnTable)
                    strQuery.Append(" m, InterestPaymentDetail I ")


                    ' Outer joins keep deposits whose PayToAcno has no matching account; PaytoName
                    ' and the pay account-type columns then come back null rather than dropping
                    ' the row.
                    strQuery.Append("Left Outer Join Accounts A1 on I.PayToAcno = A1.AcNo ")

                    strQuery.Append(" Left Outer Join AccountType At1 on ")
                    strQuery.Append("a1.actype = at1.code ")
                    ' Keeps only accounts whose type has BaseType 6, the same base type the
                    ' statement report pairs with DepositMaster. Both code and currency must match
                    ' AccountType.
                    strQuery.Append(" where A.AcType = AT.Code and A.CurrencyCode = AT.CurrencyCode and AT.BaseType=6 ")
                    strQuery.Append(" and a.acno = d.acno ")
                    ' The account range is inclusive at both ends; the Double values are appended
                    ' as text, so 1001 and 1999 give "between 1001 and 1999".
                    strQuery.Append("and a.acno between ")
                    strQuery.Append(pFAcno)
                    strQuery.Append(" and ")
                    strQuery.Append(pTAcno)
                    strQuery.Append(" and a.branchcode=")
                    strQuery.Append(pBranchCode)
                    strQuery.Append(" and D.acno=I.acno and D.depositNumber=I.depositNumber ")
                    ' The null test is needed because "intmat=0" alone would not match rows where
                    ' intmat is null.
                    strQuery.Append(" and (i.intmat=0 or i.intmat is null) ")
                    strQuery.Append(" and D.acno=m.acno and D.depositNumber=m.depositNumber ")
                    ' Only authorised transaction rows with these fixed crdr, source and
                    ' voucher-type codes are taken, and type may be either of two values.
                    strQuery.Append(" and m.crdr=3 and (m.type=26  or m.type = 21) and m.vouchertakenfrom=201 and m.vouchertype=1 " &
                                    " and m.authorised=1 and ")
                    ' GetIsNullForSQL supplies the database's null-replacement function name, so
                    ' this forms e.g. FUNC(m.status,0)=0 and a null status counts as 0.
                    strQuery.Append(GetIsNullForSQL)
                    strQuery.Append("(m.status,0)=0 ")
                    ' The date is compared as a quoted string built by GetDateStringForSQL, so the
                    ' match depends on that format agreeing with how TrnDate is stored.
                    strQuery.Append(" and m.TrnDate  = '")
                    strQuery.Append(GetDateStringForSQL(pTrnDate, False))
                    strQuery.Append("' ")


                    dtResult = OpenDataTable(strQuery.ToString, "", True)
                    ' No rows: the flag is cleared and the template returned without data; the
                    ' Finally block still disposes the table.
                    If dtResult.Rows.Count <= 0 Then
                        blndata = False
                        Return cReport.m_Report
                    End If

                    cReport.m_Report.Database.Tables(0).SetDataSource(dtResult)
                    ' When the template contains subreports, the subreport of this exact name is
                    ' bound to the same result table as the main report.
                    If cReport.m_Report.Subreports.Count > 0 Then
                        cReport.m_Report.Subreports("FDIntDayBeginPaytoAcWiseSumm.rpt").Database.Tables(0).SetDataSource(
                            dtResult)
                    End If
                    ' Concatenating the Double bounds uses their default string form, e.g. 1001
                    ' prints as "1001".
                    strTitle = "FD Interest Register For Date " & pTrnDate.ToString("dd/MM/yyyy") & ", A/c No Between " &
                               pFAcno & " And " & pTAcno

                    ' Header fields are found by name in section 0 of area index 1; DirectCast
                    ' throws InvalidCastException if an object of that name is not a TextObject.
                    DirectCast(cReport.m_Report.ReportDefinition.Areas.Item(1).Sections(0).ReportObjects.Item("txtBrName"), TextObject).Text = gStrRepHeader
                    DirectCast(cReport.m_Report.ReportDefinition.Areas.Item(1).Sections(0).ReportObjects.Item("txtUser"), TextObject).Text =
                        "User ID : " & pUserID & "/" & Trim(pTerminalId)
                    ' Uses the local machine's clock at the moment the report is built, not the
                    ' banking working date.
                    DirectCast(cReport.m_Report.ReportDefinition.Areas.Item(1).Sections(0).ReportObjects.Item("txtSysDate"), TextObject).Text =
                        "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(cReport.m_Report.ReportDefinition.Areas.Item(1).Sections(0).ReportObjects.Item("txtReptitle"), TextObject).Text = strTitle
                End If
            Else
                ' Summary branch: the same filters as the detail query, aggregated per account
                ' type, without the pay-to account joins.
                If cReport.GetReport(EnumClass.ReportId.IntPayoutFDSumm, EnumClass.RptFileTypeEnum.Cr, True) Then
                    If pTrnDate = pWorkingdate Then
                        strTrnTable = "DailyTransactions"
                    Else
                        strTrnTable = "Trn" & GetMonthName(pTrnDate.Month, True) & pTrnDate.Year
                    End If

                    strQuery.Length = 0
                    ' Count(*) counts matching transaction rows, not distinct accounts: two
                    ' interest credits to one deposit on the day give TotalAccounts 2 for that
                    ' type.
                    strQuery.Append(
                        " select sum(m.Amount) as Amount,  A.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode,Count(*) as TotalAccounts  from Accounts A, Depositmaster D, AccountType AT, ")
                    strQuery.Append(strTrnTable)
                    strQuery.Append(
                        " m, InterestPaymentDetail I  where A.AcType = AT.Code and A.CurrencyCode = AT.CurrencyCode and AT.BaseType=6  and a.acno = d.acno ")
                    strQuery.Append("and a.acno between ")
                    strQuery.Append(pFAcno)
                    strQuery.Append(" and ")
                    strQuery.Append(pTAcno)
                    strQuery.Append(" and a.branchcode=")
                    strQuery.Append(pBranchCode)
                    strQuery.Append(" and D.acno=I.acno and D.depositNumber=I.depositNumber ")
                    strQuery.Append(
                        " and (i.intmat=0 or i.intmat is null)  and D.acno=m.acno and D.depositNumber=m.depositNumber ")
                    strQuery.Append(
                        " and m.crdr=3 and (m.type=26  or m.type = 21) and m.vouchertakenfrom=201 and m.vouchertype=1  and m.authorised=1 and ")
                    strQuery.Append(GetIsNullForSQL)
                    strQuery.Append("(m.status,0)=0  and m.TrnDate  = '")
                    strQuery.Append(GetDateStringForSQL(pTrnDate, False))
                    strQuery.Append("' ")
                    ' Every non-aggregated column in the select list is repeated here, as GROUP BY
                    ' requires.
                    strQuery.Append("Group by A.AcType, AT.AlphaCode, AT.AccountName, AT.CurrencyCode ")
                    dtResult = OpenDataTable(strQuery.ToString, "", True)
                    ' Same empty-result handling as the detail branch: flag cleared and the
                    ' unbound report returned.
                    If dtResult.Rows.Count <= 0 Then
                        blndata = False
                        Return cReport.m_Report
                    End If
                    cReport.m_Report.Database.Tables(0).SetDataSource(dtResult)
                    strTitle = "FD Interest Summry For Date " & pTrnDate.ToString("dd/MM/yyyy") & ", A/c No Between " &
                               pFAcno & " And " & pTAcno

                    DirectCast(cReport.m_Report.ReportDefinition.Areas.Item(1).Sections(0).ReportObjects.Item("txtBrName"), TextObject).Text = gStrRepHeader
                    DirectCast(cReport.m_Report.ReportDefinition.Areas.Item(1).Sections(0).ReportObjects.Item("txtUser"), TextObject).Text =
                        "User ID : " & pUserID & "/" & Trim(pTerminalId)
                    DirectCast(cReport.m_Report.ReportDefinition.Areas.Item(1).Sections(0).ReportObjects.Item("txtSysDate"), TextObject).Text =
                        "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    DirectCast(cReport.m_Report.ReportDefinition.Areas.Item(1).Sections(0).ReportObjects.Item("txtReptitle"), TextObject).Text = strTitle
                End If

            End If
            ' Reached after either branch has bound its data and filled the header.
            blndata = True
            Return cReport.m_Report
        Catch ex As Exception
            ' Wraps the exception with the method and module name and rethrows it; the Finally
            ' block still runs.
            Throw LANVOVEXError(ex, "GetFDInterestRegDayBegin", g_modName, True)
        Finally
            ' Runs on every exit, including the early returns, so the DataTable is cleared and
            ' disposed whichever path was taken.
            If dtResult IsNot Nothing Then
                dtResult.Clear()
                dtResult.Dispose()
                dtResult = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns balances grouped by NrbCodeMst code. PDetSum 0 lists each account with its savings,
    ''' current and fixed balance; any other value gives one summed row per code. For the working
    ''' date, live balances are read; for any other date, the Balances and FDBalances rows for that
    ''' exact date are read. blnData is False and Nothing is returned when no rows are found.
    ''' </summary>
    Public Function GetSatementOfFixedDeposit(ByRef blnData As Boolean, ByVal pFDate As Object, ByVal PDetSum As Integer, ByVal mworkingdate As Date,
                                   ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim dtDepositdata As New DataTable
        Dim cReport As New clsCallReport
        Dim mStrQry As String
        Dim RepID As Integer

        Try
            ' Template id follows PDetSum: 0 gives 9197, any other value 9195.
            If PDetSum = 0 Then
                RepID = 9197
            Else
                RepID = 9195
            End If

            If cReport.GetReport(RepID, EnumClass.RptFileTypeEnum.Cr, True) Then

                If PDetSum = 0 Then
                    ' pFDate arrives as Object; CDate throws if it cannot be converted to a date.
                    If CDate(pFDate) = mworkingdate Then

                        ' Starts from nrbcodeMst with outer joins, so a code with no accounts
                        ' still appears, with null account columns and zero balances. Accounts
                        ' with status 9 are excluded. Fixed is computed live: deposit 10000,
                        ' interest 500, interest paid 200 and a null part withdrawal give 10000 +
                        ' 500 - 200 - 0 = 10300.
                        mStrQry = "  select  a.Acno,a.name,n.Id,n.COde,n.Descr," &
                        GetIsNullForSQL() & "(SB.Saving,0) as Saving, " &
                        GetIsNullForSQL() & "(cu.Currentt,0) as  Currentt," &
                        GetIsNullForSQL() & "(FD.Fixed,0) as Fixed  " &
                       " from nrbcodeMst n left Outer join Accounts a on n.Id = a.NrbCode   " &
                       " left outer join " &
                       "(select am.CLearbalance as Currentt ,nr.Id ,ac.acno from AccountMaster am ,Accounts ac,NrbCodeMst nr   " &
                       " where am.acno = ac.acno and ac.status <> 9   " &
                       " and ac.Basetype = 3 and  ac.NrbCode = nr.Id ) CU on cu.Id = a.Nrbcode and a.acno = cu.acno   " &
                       " left outer join " &
                       "(select am.CLearbalance as Saving ,nr.Id ,ac.acno from AccountMaster am ,Accounts ac,NrbCodeMst nr   " &
                       " where am.acno = ac.acno and ac.status <> 9   " &
                       " and ac.Basetype = 2 and  ac.NrbCode = nr.Id ) SB on SB.Id = a.Nrbcode and a.acno = SB.acno    " &
                       " left Outer Join (select (" & GetIsNullForSQL() & "(DepositAmount,0) +  " &
                       GetIsNullForSQL() & "(InterestAMount,0)  -" &
                       GetIsNullForSQL() & "(interestPaid,0) -" &
                       GetIsNullForSQL() & "(PartWithDrawal,0) ) as Fixed ,nr.Id ,ac.acno   from DepositMaster d ,Accounts ac,NrbCodeMst nr   " &
                       " where d.acno = ac.acno and ac.status <> 9   " &
                       " and ac.Basetype = 6 and  ac.NrbCode = nr.Id ) FD on FD.Id = a.Nrbcode and a.acno = FD.acno   " &
                       " Order by n.Id "
                    Else

                        ' Historical detail: closing balances are taken only from rows dated
                        ' exactly pFDate, so an account with no row that day shows 0 through the
                        ' null replacement.
                        mStrQry = "  select  a.Acno,a.name,n.Id,n.COde,n.Descr," &
                        GetIsNullForSQL() & "(SB.Saving,0) as Saving, " &
                        GetIsNullForSQL() & "(cu.Currentt,0) as  Currentt," &
                        GetIsNullForSQL() & "(FD.Fixed,0) as Fixed   " &
                       " from nrbcodeMst n left Outer join Accounts a on n.Id = a.NrbCode   " &
                       " left outer join " &
                       "(select b.ClosingBalance as Currentt ,nr.Id ,ac.acno from Balances b ,Accounts ac,NrbCodeMst nr   " &
                       " where b.acno = ac.acno and ac.status <> 9   " &
                       " and ac.Basetype = 3 and  ac.NrbCode = nr.Id  and b.TrnDate = '" & GetDateStringForSQL(pFDate, False) & "' ) CU on cu.Id = a.Nrbcode and a.acno = cu.acno   " &
                       " left outer join " &
                       "(select b.ClosingBalance as Saving ,nr.Id ,ac.acno from Balances b ,Accounts ac,NrbCodeMst nr   " &
                       " where b.acno = ac.acno and ac.status <> 9   " &
                       " and ac.Basetype = 2 and  ac.NrbCode = nr.Id  and b.TrnDate = '" & GetDateStringForSQL(pFDate, False) & "' ) SB on SB.Id = a.Nrbcode and a.acno = SB.acno    " &
                       " left Outer Join (select (" & GetIsNullForSQL() & "(d.ClosingBalance,0)) as Fixed ,nr.Id ,ac.acno   from FDBalances d ,Accounts ac,NrbCodeMst nr   " &
                       " where d.acno = ac.acno and ac.status <> 9   " &
                       " and ac.Basetype = 6 and  ac.NrbCode = nr.Id and d.TrnDate = '" & GetDateStringForSQL(pFDate, False) & "' ) FD on FD.Id = a.Nrbcode and a.acno = FD.acno   " &
                       " Order by n.Id "
                    End If

                Else
                    ' Summary with live balances: each subquery sums per code. Because the join to
                    ' Accounts still yields one row per account, Distinct collapses them; a code
                    ' with three accounts would otherwise repeat three identical rows.
                    If CDate(pFDate) = mworkingdate Then
                        mStrQry = "  select Distinct n.Id,n.COde,n.Descr," &
                          GetIsNullForSQL() & "(SB.Saving,0) as Saving, " &
                          GetIsNullForSQL() & "(cu.Currentt,0) as  Currentt," &
                           GetIsNullForSQL() & "(FD.Fixed,0) as Fixed  " &
                       " from nrbcodeMst n left Outer join Accounts a on n.Id = a.NrbCode" &
                       " left outer join   " &
                       " (select Sum(am.CLearbalance) as Currentt ,nr.Id from AccountMaster am ,Accounts ac,NrbCodeMst nr   " &
                       " where am.acno = ac.acno and ac.status <> 9   " &
                       " and ac.Basetype = 3 and  ac.NrbCode = nr.Id group by nr.Id )  CU on cu.Id = a.Nrbcode" &
                       " left outer join   " &
                       " (select Sum(am.CLearbalance) as Saving ,nr.Id from AccountMaster am ,Accounts ac,NrbCodeMst nr   " &
                       " where am.acno = ac.acno and ac.status <> 9   " &
                       " and ac.Basetype = 2 and  ac.NrbCode = nr.Id group by nr.Id )  SB on SB.Id = a.Nrbcode" &
                       " left Outer Join  " &
                       " (select Sum(" & GetIsNullForSQL() & "(DepositAmount,0) +  " &
                       GetIsNullForSQL() & "(InterestAMount,0)  -" &
                       GetIsNullForSQL() & "(interestPaid,0) -" &
                       GetIsNullForSQL() & "(PartWithDrawal,0) ) as Fixed ,nr.Id   " &
                       " from DepositMaster d ,Accounts ac,NrbCodeMst nr  " &
                       " where d.acno = ac.acno and ac.status <> 9   " &
                       " and ac.Basetype = 6 and  ac.NrbCode = nr.Id group by nr.Id )  FD on FD.Id = a.Nrbcode  " &
                       " Order by n.Id "
                    Else
                        ' Historical summary: the same per-code sums taken from the Balances and
                        ' FDBalances rows dated pFDate.
                        mStrQry = "  select Distinct n.Id,n.COde,n.Descr," &
                       GetIsNullForSQL() & "(SB.Saving,0) as Saving, " &
                        GetIsNullForSQL() & "(cu.Currentt,0) as  Currentt," &
                        GetIsNullForSQL() & "(FD.Fixed,0) as Fixed  " &
                       " from nrbcodeMst n left Outer join Accounts a on n.Id = a.NrbCode" &
                       " left outer join   " &
                       " (select Sum(b.ClosingBalance) as Currentt ,nr.Id from Balances b ,Accounts ac,NrbCodeMst nr   " &
                       " where b.acno = ac.acno and ac.status <> 9   " &
                       " and ac.Basetype = 3 and  ac.NrbCode = nr.Id  and b.TrnDate = '" & GetDateStringForSQL(pFDate, False) & "' Group by nr.Id)  CU on cu.Id = a.Nrbcode" &
                       " left outer join   " &
                       " (select Sum(b.ClosingBalance) as Saving ,nr.Id from Balances b ,Accounts ac,NrbCodeMst nr   " &
                       " where b.acno = ac.acno and ac.status <> 9   " &
                       " and ac.Basetype = 2 and  ac.NrbCode = nr.Id and b.TrnDate = '" & GetDateStringForSQL(pFDate, False) & "' Group by nr.Id )  SB on SB.Id = a.Nrbcode" &
                       " left Outer Join  " &
                       " (select Sum(" & GetIsNullForSQL() & "(ClosingBalance,0)) " &
                       " as Fixed ,nr.Id   " &
                       " from FDBalances d ,Accounts ac,NrbCodeMst nr   " &
                       " where d.acno = ac.acno and ac.status <> 9   " &
                       " and ac.Basetype = 6 and  ac.NrbCode = nr.Id  and d.TrnDate = '" & GetDateStringForSQL(pFDate, False) & "' Group by nr.Id )  FD on FD.Id = a.Nrbcode  " &
                       " Order by n.Id "

                    End If

                End If

                ' The final query text is written to the log under this method's name before it is
                ' run.
                AddToLog("GetSatementOfFixedDeposit", mStrQry)
                dtDepositdata = OpenDataTable(mStrQry, "", True)
                ' Unlike the interest register, an empty result closes and disposes the report and
                ' returns Nothing, so callers must check blnData or test for Nothing before use.
                If dtDepositdata.Rows.Count = 0 Then
                    blnData = False
                    cReport.m_Report.Close()
                    cReport.m_Report.Dispose()
                    Return Nothing
                End If

                cReport.m_Report.Database.Tables(0).SetDataSource(dtDepositdata)

                ' The date is turned into text by CDate and default string conversion, so its
                ' format follows the current culture.
                DirectCast(cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), TextObject).Text =
                "Satements Of Fixed Deposits As on date " & CDate(pFDate)
                DirectCast(cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtbrname"), TextObject).Text = gStrRepHeader
                DirectCast(cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtuserid"), TextObject).Text =
                   userid & " / " & terminalid

                ' The formula field receives PDetSum as text, e.g. "0" for detail, so the template
                ' can tell the two layouts apart.
                cReport.m_Report.DataDefinition.FormulaFields("FDetSum").Text = PDetSum
            End If

            ' Also reached when GetReport returns False, in which case no query runs and m_Report
            ' is returned as loaded.
            blnData = True
            Return cReport.m_Report

        Catch ex As Exception
            ' Wraps the exception with the method and module name and rethrows it.
            Throw LANVOVEXError(ex, "GetSatementOfFixedDeposit", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns the ATM switch transaction report for TrnAudit rows whose Trndate lies between
    ''' pFDate and pTDate, both ends included. blnData is False and Nothing is returned when no rows
    ''' match.
    ''' </summary>
    Public Function GetATMNimbus(ByRef blnData As Boolean, ByVal pFDate As Object, ByVal pTDate As Object, ByVal mworkingdate As Date,
                                 ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) _
                                 As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim dtResult As New DataTable
        Dim cReport As New clsCallReport
        Dim mStrQry As String

        Try

            If cReport.GetReport(EnumClass.ReportId.ATMNimbus, EnumClass.RptFileTypeEnum.Cr, True) Then

                ' Pan and Stan are selected as empty string literals, so the template's fields
                ' exist but print blank.
                mStrQry = " select   Trndate,BusinessDate,'' as Pan ,TerminalType ,TrnOption,'' as Stan, " &
                            " RetrievalRefNo,Acno,Crdr,Amount,ActionCode from TrnAudit where   Trndate between '" &
                            GetDateStringForSQL(pFDate, False) & "'  and '" & GetDateStringForSQL(pTDate, False) & "' "

                AddToLog("GetATMNimbus", mStrQry)
                dtResult = OpenDataTable(mStrQry, "", True)
                ' No rows: the report is closed and disposed and Nothing is returned, as in the
                ' fixed-deposit statement.
                If dtResult.Rows.Count = 0 Then
                    blnData = False
                    cReport.m_Report.Close()
                    cReport.m_Report.Dispose()
                    Return Nothing
                End If

                cReport.m_Report.Database.Tables(0).SetDataSource(dtResult)

                ' The title shows both range ends, converted to text through CDate, and the
                ' working date on which the report was run.
                DirectCast(cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).
                    ReportObjects.Item("txtRep"),
                           TextObject).Text =
                    "Nimbus - Switch Transaction  From Date:" & CDate(pFDate) & " TO : " & CDate(pTDate) & "  As on date " &
                    mworkingdate
                DirectCast(cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).
                    ReportObjects.Item("txtBank"),
                           TextObject).Text = gStrRepHeader
                DirectCast(cReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).
                    ReportObjects.Item("txtUser"),
                           TextObject).Text = userid & " / " & terminalid
            End If
            blnData = True
            Return cReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetATMNimbus", g_modName, True)
        End Try
    End Function

End Class
