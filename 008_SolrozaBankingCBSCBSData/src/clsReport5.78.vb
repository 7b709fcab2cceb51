' Builds Crystal report documents for the banking system's money-exchange buy/sell volume,
' exchange-rate approvals, operator work summary, Form 26Q TDS details and member liability. Each
' method first asks clsCallReport.GetReport to load a layout by its numeric report id. Four of the
' methods then assemble SQL text from dates, branch codes and optional code ranges, fill a
' DataTable through OpenDataTable and log the SQL with AddToLog. The member liability method
' instead takes tables the caller has already built. The table is bound to the report's first
' database table, header text objects are filled, and the ByRef blndata flag tells the caller
' whether any rows were found. Errors are rethrown through LANVOVEXError, tagged with the method
' name and g_modName.
Imports System.Data
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums
Imports eCBS = Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Produces one row per branch, currency date and currency code, with buy and sell totals and
    ''' counts. A caller whose pBranchid is not HOBRANCHCODE is limited to its own branch. The
    ''' optional branch and currency ranges narrow the result further and are echoed in the report
    ''' title through ParamStr.
    ''' </summary>
    Public Function GetMoneyExchangeVolumeBuySell(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal pFromBranchCode As Integer, ByVal pToBranchCode As Integer, ByVal pFromCurrencyCode As String, ByVal pToCurrencyCode As String, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal pBranchid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim SQLstring As String = ""
        Dim tSQLstring As String = ""
        Dim dtable As New DataTable
        Dim RptLoad As New clsCallReport
        Dim ParamStr As String = ""

        Try
            If RptLoad.GetReport(13622, eCBS.RptFileTypeEnum.Crystal, True) Then
                ' Rows are classed by rptype, where 0 is a buy and 1 is a sell. For example,
                ' detail rows for one currency on one date with rptype 0 amounts 100 and 50 and an
                ' rptype 1 amount of 30 give Buy 150, Sell 30, BuyCnt 2 and SellCnt 1. A group
                ' with no sell rows gets NULL, not zero, for Sell and SellCnt. Status is wrapped
                ' with the GetIsNullForSQL function and 0, so rows with status 9 are dropped.
                ' Dates are quoted in the SQLDATEFORMAT(False) layout.
                SQLstring = "select f.branchcode, br.name, f1.currencydate, f1.CurrencyCode, " & _
                                    " Sum( case when rptype = 0 then f1.Amount end)  as Buy , " & _
                                    " Sum( case when rptype = 1 then f1.Amount end)  as Sell, " & _
                                    " Sum( case when rptype = 0 then 1 end)  as BuyCnt, " & _
                                    " Sum( case when rptype = 1 then 1 end)  as SellCnt " & _
                                    " from freceiptpaymentdet f1, BranchMaster br, freceiptpayment f  " & _
                                    " left outer join users a on f.operator = a.code " & _
                                    " left outer join users b on f.Supervisor = b.code " & _
                                    " where " & GetIsNullForSQL() & "(f.status,0) <> 9 and f.currencydate = f1.currencydate and f.refno = f1.refno and f.branchcode = br.code " & IIf(pBranchid <> HOBRANCHCODE, " And br.code = " & pBranchid, "") & " And f1.currencydate between '" & Stdate.ToString(SQLDATEFORMAT(False)) & "' and '" & EnDate.ToString(SQLDATEFORMAT(False)) & "'"

                'Paramstring for excel Export option
                If pFromBranchCode > 0 AndAlso pToBranchCode > 0 AndAlso pToBranchCode >= pFromBranchCode Then
                    ' The branch range is applied only when both bounds are positive and in order;
                    ' a reversed range such as 10 to 5 is ignored without error, leaving only the
                    ' pBranchid limit.
                    SQLstring = SQLstring & " and f.BranchCode between " & pFromBranchCode & " and " & pToBranchCode & ""
                    ParamStr = ParamStr & " |From Branch : " & pFromBranchCode.ToString() & " To Branch : " & pToBranchCode.ToString()
                End If
                ' The currency filter needs both codes to be non-blank. The codes are trimmed,
                ' upper-cased and have single quotes doubled before being embedded in the SQL,
                ' while the title text shows them as they were passed.
                If Not pFromCurrencyCode.Trim = "" AndAlso Not pToCurrencyCode.Trim = "" Then
                    SQLstring = SQLstring & " and f1.CurrencyCode between '" & pFromCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' and '" & pToCurrencyCode.Trim.ToUpper.Replace("'", "''") & "'"
                    ParamStr = ParamStr & " |From Currency : " & pFromCurrencyCode & " To Currency : " & pToCurrencyCode
                End If

                ' The grouping lists every non-aggregated column of the select, one group per
                ' branch, date and currency.
                SQLstring = SQLstring & " group by f.branchcode, br.name, f1.currencydate, f1.CurrencyCode"
                dtable = OpenDataTable(SQLstring, "", True)
                AddToLog("GetMoneyExchangeVolumeBuySell", SQLstring)
                ' With no rows, the caller gets Nothing and blndata False; the Finally block still
                ' runs.
                If dtable.Rows.Count = 0 Then blndata = False : Return Nothing
            End If
            ' Only the first table of the report's database is bound, so the layout must expect
            ' the columns selected above.
            RptLoad.m_Report.Database.Tables(0).SetDataSource(dtable)
            ' Errors while filling header fields are swallowed, so a layout that lacks one of
            ' these named text objects still returns a report.
            Try
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Currency Volume Report From Date " & Stdate.ToString("dd/MM/yyyy") & " To " & EnDate.ToString("dd/MM/yyyy") & ParamStr
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date :" & Today.ToString("dd/MM/yyyy") & " Time :" & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception
            End Try
            blndata = True
            Return RptLoad.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMoneyExchangeVolumeBuySell", g_modName, True)

        Finally
            ' Runs on every exit path, including the early empty-result return and a rethrown
            ' error.
            dtable = Nothing
            RptLoad = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists individual rate-approval records, with current, suggested and approved buying and
    ''' selling rates, and with the operator and supervisor alpha codes taken from users. The outer
    ''' joins keep records whose user codes have no match, leaving those names NULL. It uses the
    ''' same branch, date and status rules as the volume report, but does no grouping.
    ''' </summary>
    Public Function GetMoneyExchangeRateApproval(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal pFromBranchCode As Integer, ByVal pToBranchCode As Integer, ByVal pFromCurrencyCode As String, ByVal pToCurrencyCode As String, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal pBranchid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim SQLstring As String = ""
        Dim tSQLstring As String = ""
        Dim dtable As New DataTable
        Dim RptLoad As New clsCallReport
        Dim ParamStr As String = ""

        Try
            If RptLoad.GetReport(13623, eCBS.RptFileTypeEnum.Crystal, True) Then
                SQLstring = "select f.trndate, f.acno, f.partyname, f.reccurrency, f.paycurrency, f.currbuyingrate, " & _
                                  "f.currsellingrate, f.suggestedbuyingrate, f.suggestedsellingrate, f.approvebuyingrate, " & _
                                  "f.approvesellingrate, f.amount, a.alphacode as operator, b.alphacode as supervisor " & _
                                  " from frateapproval f  " & _
                                  " left outer join users a on f.oprUserId = a.code " & _
                                  " left outer join users b on f.Supuserid = b.code " & _
                                  " left outer join BranchMaster br on f.branchcode = br.code" & _
                                  " where " & GetIsNullForSQL() & "(f.status,0) <> 9 " & IIf(pBranchid <> HOBRANCHCODE, " And f.BranchCode = " & pBranchid, "") & " And f.Trndate between '" & Stdate.ToString(SQLDATEFORMAT(False)) & "' and '" & EnDate.ToString(SQLDATEFORMAT(False)) & "'"

                'Paramstring for excel Export option
                If pFromBranchCode > 0 AndAlso pToBranchCode > 0 AndAlso pToBranchCode >= pFromBranchCode Then
                    SQLstring = SQLstring & " and f.BranchCode between " & pFromBranchCode & " and " & pToBranchCode & ""
                    ParamStr = ParamStr & " |From Branch : " & pFromBranchCode.ToString() & " To Branch : " & pToBranchCode.ToString()
                End If
                If Not pFromCurrencyCode.Trim = "" AndAlso Not pToCurrencyCode.Trim = "" Then
                    ' Only the receipt currency is tested against the range; the pay currency is
                    ' not filtered.
                    SQLstring = SQLstring & " and f.reccurrency between '" & pFromCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' and '" & pToCurrencyCode.Trim.ToUpper.Replace("'", "''") & "'"
                    ParamStr = ParamStr & " |From Currency : " & pFromCurrencyCode & " To Currency : " & pToCurrencyCode
                End If

                dtable = OpenDataTable(SQLstring, "", True)
                AddToLog("GetMoneyExchangeRateApproval", SQLstring)
                If dtable.Rows.Count = 0 Then blndata = False : Return Nothing
            End If
            RptLoad.m_Report.Database.Tables(0).SetDataSource(dtable)
            Try
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' The title carries the dd/MM/yyyy date range followed by any branch and currency
                ' text collected in ParamStr.
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Rate Approval Report From Date " & Stdate.ToString("dd/MM/yyyy") & " To " & EnDate.ToString("dd/MM/yyyy") & ParamStr
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date :" & Today.ToString("dd/MM/yyyy") & " Time :" & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception
            End Try
            blndata = True
            Return RptLoad.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMoneyExchangeRateApproval", g_modName, True)
        Finally
            dtable = Nothing
            RptLoad = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Counts, per user, the customers opened, customer corrections, accounts opened and account
    ''' corrections in the date range. Change history is first copied into a per-run scratch table,
    ''' which later joins read twice, and which is removed or released in Finally.
    ''' </summary>
    Public Function GetOperatorWorkSummary(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal fromBranchCode As Integer, ByVal toBranchCode As Integer, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal pBranchid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim SQLstring As String = ""
        Dim tSQLstring As String = ""
        Dim dtable As New DataTable

        Dim tmpTable As String = ""
        Dim RptLoad As New clsCallReport
        Dim DtIn As String = "", DtEn As String = ""
        Try
            If RptLoad.GetReport(13628, eCBS.RptFileTypeEnum.Crystal, True) Then
                ' Both bounds are converted once and reused in the scratch-table query and in the
                ' customer and account subqueries.
                DtIn = GetDateStringForSQL(Stdate, False)
                DtEn = GetDateStringForSQL(EnDate, False)
                Select Case DBType
                    Case eCBS.DataBaseTypeEnum.Oracle
                        ' On Oracle a real table is created, so its name must not clash between
                        ' concurrent runs. It joins the 12-hour hhmmss time, a random 0 to 999
                        ' value and the terminal id. For example, 02:15:30 with Rnd 0.4567 and
                        ' terminal 12 gives OprWorkSummary02153045612.
                        tmpTable = "OprWorkSummary" & Now.ToString("hhmmss") & Int((Rnd() * 1000)) & TerminalId
                        ' DISTINCT keeps one row per batch, operator, date and table code, so a
                        ' batch that wrote many history rows for one table counts once.
                        SQLstring = " create table " & tmpTable & " as select distinct batchid,operator,corrdate,tablecode from changehistory where tablecode in (50,3,4,93,112,133) and corrdate between '" & DtIn & "' and '" & DtEn & "'"
                        ExecuteQuery(SQLstring, True, 180)

                    Case eCBS.DataBaseTypeEnum.SQLSERVER
                        ' The # prefix makes this a SQL Server local temporary table, visible only
                        ' to the session that created it. The later OpenDataTable call must
                        ' therefore run on the same connection, and closing that connection in
                        ' Finally discards the table.
                        tmpTable = "#OprWorkSummary" & Now.ToString("hhmmss") & Int((Rnd() * 1000)) & TerminalId
                        SQLstring = " select distinct batchid,operator,corrdate,tablecode into  " & tmpTable & " from changehistory where tablecode in (50,3,4,93,112,133) and corrdate between '" & DtIn & "' and '" & DtEn & "'"
                        ExecuteQuery(SQLstring, False, 180)
                End Select

                ' Left joins from users keep every user, and a user with no activity in a category
                ' gets a NULL count. Customer corrections come from table code 50, and account
                ' corrections from codes 3, 4, 93, 112 and 133.
                SQLstring = " select u.code,custopencount,custcorrcount,acopencount,accorrcount,u.branchcode,u.alphacode " & _
                            " from users u left outer join " & _
                            " (select operator,count(operator) custopencount from customer where opendate between '" & DtIn & "' and '" & DtEn & "' group by operator) custopen" & _
                            " on u.code = custopen.operator " & _
                            " left outer join (select operator,count(operator) custcorrcount from " & tmpTable & " where tablecode=50 group by operator) custcorr" & _
                            " on u.code = custcorr.operator " & _
                             " left outer join (select operator,count(operator) acopencount  " & _
                            " from accounts where openingdate between '" & DtIn & "' and '" & DtEn & "' group by operator ) acopen" & _
                            " on u.code = acopen.operator " & _
                            " left outer join (select operator,count(operator) accorrcount from " & tmpTable & " where tablecode in (3,4,93,112,133) group by operator) accorr" & _
                            " on u.code = accorr.operator "

                ' A head-office caller uses the from/to branch range, while any other caller is
                ' limited to its own branch and the range is ignored.
                If pBranchid = HOBRANCHCODE Then
                    SQLstring = SQLstring & " where u.BranchCode between " & fromBranchCode & " and " & toBranchCode

                Else
                    SQLstring &= " where u.BranchCode = " & pBranchid

                End If
                ' A comparison against a NULL count is never true, so only users with at least one
                ' non-zero count in some category remain.
                SQLstring &= " and (custopencount > 0 or custcorrcount> 0 or acopencount >0  or accorrcount >0) "
                SQLstring &= " order by u.code  "

                dtable = OpenDataTable(SQLstring, "", True)
                AddToLog("GetOperatorWorkSummary", SQLstring)
                ' Returning here still runs Finally, so the scratch table is cleaned up even when
                ' nothing was found.
                If dtable.Rows.Count = 0 Then
                    blndata = False
                    Return Nothing
                End If
            End If
            RptLoad.m_Report.Database.Tables(0).SetDataSource(dtable)
            Try
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Operator Work Summary Report From Date " & Stdate.ToString("dd/MM/yyyy") & " To " & EnDate.ToString("dd/MM/yyyy")
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date :" & Today.ToString("dd/MM/yyyy") & " Time :" & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception
            End Try
            blndata = True

            Return RptLoad.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOperatorWorkSummary", g_modName, True)


        Finally
            dtable = Nothing
            RptLoad = Nothing

            ' Cleanup depends on the database: Oracle needs the created table dropped, while on
            ' SQL Server closing the connection ends the session that owns the temporary table.
            Select Case DBType
                Case eCBS.DataBaseTypeEnum.Oracle
                    DropTableExist(tmpTable, True)
                Case eCBS.DataBaseTypeEnum.SQLSERVER
                    cnClose()
            End Select

        End Try

    End Function

    ''' <summary>
    ''' Lists TDS entries that have a payment date, for one branch, a customer number range and
    ''' transaction dates within the range, joined to deposit, account type and branch BSR details.
    ''' The TAN number is returned as a constant column on every row.
    ''' </summary>
    Public Function GetForm26Q(ByRef blndata As Boolean, ByVal stCust As Integer, ByVal EnCust As Integer, ByVal stDate As Date, ByVal EnDate As Date, ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, ByVal TANNo As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim SQLstring As String = ""
        Dim dtable As New DataTable
        Dim RptLoad As New clsCallReport
        Try
            ' If the layout does not load, the function returns Nothing and leaves blndata as the
            ' caller passed it.
            If RptLoad.GetReport(13637, eCBS.RptFileTypeEnum.Crystal, True) = False Then Exit Function
            ' The TAN value has its single quotes doubled before being embedded. AccountType is
            ' inner-joined to Accounts, and the pair is outer-joined to the TDS row on account
            ' number and branch. However, the WHERE tests on a.Basetype = 6 and on c.code drop any
            ' row whose account or customer did not match, so those joins act as inner joins.
            SQLstring = " SELECT '" & Replace(TANNo, "'", "''") & "' TANNo, c.code,c.name as CustName,t.Acno, t.DepositNumber, t.TrnDate, t.ProvisionDate, " & _
                        "t.DepositAmount, m.DepositDate,m.maturitydate, t.InterestRate, t.InterestAmount, t.ITCode, t.TaxRate, " & _
                        "  t.TDSAmount, t.TDSMaturityAmount, t.PaymentDate, t.PaymentBank, t.PaymentBranch, t.PaymentRemark, " & _
                        "at.AlphaCode, at.CurrencyCode, c.GroupNo,c.PAN,bm.bsrcode  " & _
                         " FROM         TDSMaster AS t LEFT OUTER JOIN " & _
                        "  Customer AS c ON t.CustNo = c.Code " & _
                        "  LEFT OUTER JOIN " & _
                        " DepositMaster AS m ON t.Acno = m.Acno AND t.DepositNumber = m.DepositNumber " & _
                        "  LEFT OUTER JOIN " & _
                        " AccountType AS at INNER JOIN " & _
                        " Accounts AS a ON at.CurrencyCode = a.CurrencyCode AND at.Code = a.Actype  " & _
                        " ON t.Acno = a.Acno AND t.BranchCode = a.BranchCode " & _
                        " inner join branchmaster bm on t.branchcode = bm.code " & _
                        " where  a.Basetype = 6 and  t.branchCode = " & mBranchCode & " and " & _
                        "  c.code  between " & stCust & " and " & EnCust & " and  " & _
                        " t.trndate between '" & GetDateStringForSQL(stDate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' and t.paymentdate is not null   " & _
                        " order by t.trndate "
            dtable = OpenDataTable(SQLstring, "", True)
            AddToLog("GetForm26QA", SQLstring)
            ' The check is "<= 0" rather than "= 0", but the effect is the same: no rows gives
            ' Nothing and blndata False.
            If dtable.Rows.Count <= 0 Then blndata = False : Return Nothing
            RptLoad.m_Report.Database.Tables(0).SetDataSource(dtable)
            Try
                ' In this layout the bank header goes into the object named Text75 rather than
                ' txtBankName.
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("Text75"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Details of amounts paid / credited during  " & stDate.ToString("dd/MM/yyyy") & "-" & EnDate.ToString("dd/MM/yyyy")
                ' The period also goes into a separate txtFromToDate field, in the form
                ' dd/MM/yyyy-dd/MM/yyyy.
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtFromToDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = stDate.ToString("dd/MM/yyyy") & "-" & EnDate.ToString("dd/MM/yyyy")
            Catch ex As Exception
            End Try
            blndata = True
            Return RptLoad.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetForm26Q", g_modName, True)


        Finally
            dtable = Nothing
            RptLoad = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Runs no query of its own; the caller supplies the main member table and the tables for the
    ''' account-details and liability subreports.
    ''' </summary>
    Public Function GetMembersLiablility(ByRef blndata As Boolean, ByVal dtMain As DataTable, ByVal dtAcDet As DataTable, ByVal dtLiability As DataTable, ByVal mCustNo As Integer, ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        '****************************************************************************************
        'Purpose    : Get Members Liability Report
        'outPuts    : ReportDocument class
        '****************************************************************************************

        Dim SQLstring As String = ""
        Dim dtable As New DataTable
        Dim RptLoad As New clsCallReport
        Try
            ' A layout that fails to load returns Nothing without changing blndata.
            If RptLoad.GetReport(13647, eCBS.RptFileTypeEnum.Crystal, True) = False Then Exit Function

            ' Only the main table decides whether data exists; empty subreport tables still
            ' produce a report.
            If dtMain.Rows.Count <= 0 Then blndata = False : Return Nothing
            RptLoad.m_Report.Database.Tables(0).SetDataSource(dtMain)
            Try
                ' Each subreport is bound in its own Try, so a layout that lacks one of them, or a
                ' failed binding, leaves the rest of the report intact.
                RptLoad.m_Report.Subreports("rptAcDetailsSub").Database.Tables(0).SetDataSource(dtAcDet)
            Catch ex As Exception
            End Try
            Try
                RptLoad.m_Report.Subreports("rptMemLiabilitySub").Database.Tables(0).SetDataSource(dtLiability)
            Catch ex As Exception
            End Try
            Try
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' The title names the customer number and shows the working date as dd/MM/yyyy.
                CType(RptLoad.m_Report.ReportDefinition.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Mambers Liability Report For Customer/Member No : " & mCustNo & " as On " & mWorkingDate.ToString("dd/MM/yyyy")
            Catch ex As Exception
            End Try
            blndata = True
            Return RptLoad.m_Report

        Catch ex As Exception
            ' Failures outside the swallowed subreport and header blocks are rethrown under this
            ' method's name.
            Throw LANVOVEXError(ex, "GetMembersLiablility", g_modName, True)
        Finally
            dtable = Nothing
            RptLoad = Nothing
        End Try

    End Function


End Class
