' Builds three Crystal Reports documents from transaction data: cash receipts and payments per
' account, commission charges over a date range, and currency receipt/payment deals. Each method
' loads a report layout by its numeric identifier through clsCallReport, builds SQL text from the
' dates and filters, reads the rows with OpenDataTable, binds them to the layout's first table and
' then fills the header text objects. The transaction source is chosen by comparing the requested
' dates with the working date: the daily table for the current day, a per-month table from
' GetTrnMonthTableName for a range inside one month, and monthlytrnview otherwise. When the query
' returns no rows, blndata is set False and Nothing is returned. Otherwise blndata is set True and
' the loaded ReportDocument is returned.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport5
    Inherits clsCommon

#Region "Registered Reports"

    '= 13606
    Public Function GetCashTransactionRep(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal ProgId As Long, ByVal pBranchid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim lstrsql As String = ""
        Dim MasterNo As String = ""
        Dim lRowCtr As Long
        Dim lColCtr As Long
        Dim lTbl As New DataTable
        Dim tbltmp As New DataTable
        Dim objData As New clsCallReport
        Dim lRow As DataRow
        Dim lArrRows() As DataRow
        Dim lintErrNo As Long
        Dim lstrErrSource As String
        Dim lstrErrDesc As String
        Dim strISNULL As String
        Dim StrTrnNewTable As String = ""

        ' Holds the account number of the last output row; because the query sorts by acno, this
        ' lets one output row be made per account.
        Dim LoopAcNo As Long = 0

        strISNULL = GetIsNullForSQL()

        ' The outer Catch is empty, so a failure returns Nothing and leaves blndata as the caller
        ' passed it.
        Try

            ' Source choice, for example: all three dates equal gives DailyTransactions; the 3rd
            ' to the 20th of a past month gives the month table for Stdate; a range across two
            ' months gives monthlytrnview. A range starting on the working date but ending on
            ' another day also falls to the view.
            If objData.GetReport(13606, RptFileTypeEnum.RPTXml, True) = True Then
                '2. If date is currect day then get trans tables as accounttrn
                If Stdate = EnDate And Stdate = WorkingDate Then
                    'Default Current day
                    StrTrnNewTable = "DailyTransactions"
                ElseIf Stdate <> WorkingDate And Stdate.Month = EnDate.Month And Stdate.Year = EnDate.Year Then
                    'if month and enddate is under same month then getmonthtabledate else monthlytrnview 
                    StrTrnNewTable = GetTrnMonthTableName(Stdate, True)
                Else
                    StrTrnNewTable = "monthlytrnview"
                End If

                ' Sums amounts per account and crdr, keeping only accounts listed in
                ' GROUPBALANCEACCOUNTS and crdr values 1 and 4. Sorting by acno and then crdr
                ' keeps each account's rows together, which the de-duplicating loop below relies
                ' on.
                lstrsql = " select applyby,a.currencycode,a.acno,sum(amount) amount,crdr  from " & _
                          StrTrnNewTable & " d inner join GROUPBALANCEACCOUNTS g on d.acno = g.acno and crdr in (1,4) " & _
                           " and d.trndate between '" & GetDateStringForSQL(Stdate, False) & "' and '" & GetDateStringForSQL(EnDate, False) & "' " & _
                           " inner join accounts a on d.acno = a.acno " & _
                          " group by g.applyby,a.currencycode,a.acno,d.crdr " & _
                          " order by a.acno,d.crdr  "


                lTbl = OpenDataTable(lstrsql, "", True)
                ' AddToLog records the SQL text that was just run under this method's name.
                AddToLog("GetCashTransactionRep", lstrsql)

                ' On no rows, the Finally block still runs before Nothing reaches the caller.
                If lTbl.Rows.Count = 0 Then
                    blndata = False
                    Return Nothing
                End If
                ' The report's first table expects this shape: one row per account, with crdr 1
                ' totals in Receipt and crdr 4 totals in Payment.
                tbltmp.Columns.Add(New DataColumn("GroupOrder", GetType(System.Int16)))
                tbltmp.Columns.Add(New DataColumn("GroupType", GetType(System.String)))
                tbltmp.Columns.Add(New DataColumn("CurrencyCode", GetType(System.String)))
                tbltmp.Columns.Add(New DataColumn("AcNo", GetType(System.Int64)))
                tbltmp.Columns.Add(New DataColumn("Receipt", GetType(System.Decimal)))
                tbltmp.Columns.Add(New DataColumn("Payment", GetType(System.Decimal)))

                For Each pRow As DataRow In lTbl.Rows

                    ' Pivot example: source rows (100, crdr 1, 500), (100, crdr 4, 200) and (101,
                    ' crdr 4, 50) become the output rows (100, Receipt 500, Payment 200) and (101,
                    ' Receipt 0, Payment 50).
                    If pRow("acno") <> LoopAcNo Then

                        lRow = tbltmp.NewRow()

                        ' Maps applyby to a sort order and a group label. Any other value leaves
                        ' GroupOrder and GroupType as DBNull.
                        Select Case pRow("applyby")
                            Case "B"
                                lRow("GroupOrder") = 1
                                lRow("GroupType") = "GL/PL"
                            Case "I"
                                lRow("GroupOrder") = 2
                                lRow("GroupType") = "MOF"
                            Case "C"
                                lRow("GroupOrder") = 3
                                lRow("GroupType") = "BANKS"
                            Case "A"
                                lRow("GroupOrder") = 4
                                lRow("GroupType") = "OTHERS"
                        End Select

                        lRow("CurrencyCode") = pRow("currencycode")
                        lRow("AcNo") = pRow("acno")

                        ' Item(3) is the summed amount, taken by its position in the select list
                        ' (applyby, currencycode, acno, amount, crdr).
                        lArrRows = lTbl.Select("Acno=" & pRow("acno") & " and crdr = 1")
                        If lArrRows.Length > 0 Then
                            lRow("Receipt") = lArrRows(0).Item(3) & ""
                        Else
                            lRow("Receipt") = 0
                        End If
                        lArrRows = Nothing

                        ' The same lookup for crdr 4 fills Payment, and 0 is used when the account
                        ' had no such rows.
                        lArrRows = lTbl.Select("Acno=" & pRow("acno") & " and crdr = 4")

                        If lArrRows.Length > 0 Then
                            lRow("Payment") = lArrRows(0).Item(3) & ""
                        Else
                            lRow("Payment") = 0
                        End If

                        tbltmp.Rows.Add(lRow)

                        ' Recorded only after the row is added, so later source rows for the same
                        ' account are skipped.
                        LoopAcNo = pRow("acno")
                    End If
                Next

            End If

            ' Replaces the layout's stored data with the pivoted table.
            objData.m_Report.Database.Tables(0).SetDataSource(tbltmp)

            ' Any exception while setting these text objects is discarded, so the report is still
            ' returned when the layout lacks one of these names.
            Try

                'For Excel Missing Fields
                CType(objData.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' Dates are shown as dd/MM/yyyy regardless of the SQL date format.
                CType(objData.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Cash Transaction Report For From Date " & _
                        Stdate.ToString("dd/MM/yyyy") & " To " & _
                        EnDate.ToString("dd/MM/yyyy")
                CType(objData.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                ' The system date and time come from the local machine clock, not from
                ' WorkingDate.
                CType(objData.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date :" & _
                                                                                                                    Today().ToString("dd/MM/yyyy") & _
                                                                                                                    " Time :" & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception

            End Try

            ' Reached only when no exception occurred.
            blndata = True
            GetCashTransactionRep = objData.m_Report

        Catch ex As Exception

        Finally
            ' Runs on every exit, including the early return for no rows.
            lTbl = Nothing
            tbltmp = Nothing
            lArrRows = Nothing
            lRow = Nothing
            objData = Nothing
        End Try
    End Function

    '= 13613
    Public Function GetYearlyCommissionChargeRep(ByRef blndata As Boolean, ByVal fromDate As Date, ByVal toDate As Date, ByVal mworkingdate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal ProgId As Long, ByVal pBranchid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim lstrsql As String = ""
        Dim MasterNo As String = ""
        Dim lRowCtr As Long
        Dim lColCtr As Long
        Dim lTbl As New DataTable
        Dim objData As New clsCallReport
        Dim lRow As DataRow
        Dim lintErrNo As Long
        Dim lstrErrSource As String
        Dim lstrErrDesc As String
        Dim strISNULL As String
        Dim StrTrnNewTable As String = ""

        Dim LoopAcNo As Long = 0
        ' The temporary table name is shared by the creation step, the main query and the cleanup
        ' in Finally.
        Dim mstrtmpTable As String = ""
        Dim mstrsql As String = ""
        Dim strUnionSQL As String = ""

        strISNULL = GetIsNullForSQL()

        Try

            If objData.GetReport(13613, RptFileTypeEnum.RPTXml, True) = True Then

                ' A common WHERE clause used by every source subquery: the date range, fixed
                ' voucher, type, status and authorisation values, and the branch when the caller
                ' is not the head office branch.
                strUnionSQL = " where trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' " & _
                           " and vouchertakenfrom=1039 and type=15 and status=0 and authorised=1 "
                If pBranchid <> HOBRANCHCODE Then
                    strUnionSQL = strUnionSQL + " and BRANCHCODE=" & pBranchid
                End If

                ' Both branches load matching transactions into a uniquely named table, and the
                ' reporting query below then joins that table.
                Select Case DBType
                    Case DataBaseTypeEnum.ORACLE

                        ' Name example: at 02:15:30 with Rnd giving 0.4567 and terminal 7, this is
                        ' "#tmpTrnMonth" & "021530" & "456" & "7". The "hh" format is a 12-hour
                        ' clock.
                        mstrtmpTable = "#tmpTrnMonth" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                        ' Five cases. Both dates on the working day use the daily table. Within
                        ' one month and ending before the working day uses the month table. Within
                        ' one month and ending on the working day uses the month table united with
                        ' the daily table. Across months and ending on the working day uses the
                        ' view united with the daily table. All other ranges use the view alone.
                        If fromDate = mworkingdate AndAlso toDate = mworkingdate Then
                            mstrsql = " select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom" & _
                                      " into " & mstrtmpTable & " from dailytransactions d " & strUnionSQL
                        ElseIf fromDate.Month = toDate.Month AndAlso fromDate.Year = toDate.Year AndAlso Not toDate = mworkingdate Then
                            mstrsql = GetTrnMonthTableName(fromDate, False)
                            mstrsql = "select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom into " & _
                                      mstrtmpTable & " from " & mstrsql & " d " & strUnionSQL
                        ElseIf fromDate.Month = toDate.Month AndAlso fromDate.Year = toDate.Year AndAlso toDate = mworkingdate Then
                            mstrsql = GetTrnMonthTableName(fromDate, False)

                            mstrsql = " select acno,amount,Type,status,authorised,trndate,crdr,vouchertakenfrom" & _
                                      " into " & mstrtmpTable & " from " & _
                                      "(select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom" & _
                                      " from " & mstrsql & " d " & strUnionSQL

                            ' UNION ALL keeps duplicate rows, and the combined set is wrapped as
                            ' derived table "a" so a single INTO target receives both parts.
                            mstrsql = mstrsql & " union all select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom" & _
                                                " from dailytransactions d " & strUnionSQL & ") a"
                        ElseIf (fromDate.Month <> toDate.Month OrElse fromDate.Year <> toDate.Year) AndAlso toDate = mworkingdate Then

                            mstrsql = " select acno,amount,Type,status,authorised,trndate,crdr,vouchertakenfrom into " & _
                                    mstrtmpTable & " from " & _
                                    "(select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom " & _
                                    "from monthlytrnview d " & strUnionSQL
                            mstrsql = mstrsql & " union all select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom " & _
                                                "from dailytransactions d " & strUnionSQL & ") a"
                        Else
                            mstrsql = "select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom into " & _
                                     mstrtmpTable & " from monthlytrnview d " & strUnionSQL & " "
                        End If

                        ' Runs the SELECT INTO statement, which creates and fills the temporary
                        ' table.
                        ExecuteQuery(mstrsql, False, 180)

                    Case DataBaseTypeEnum.SQLSERVER


                        ' Same naming scheme without the "#" prefix. The same five source cases
                        ' follow, written as plain SELECTs.
                        mstrtmpTable = "tmpTrnMonth" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                        If fromDate = mworkingdate AndAlso toDate = mworkingdate Then
                            mstrsql = " select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom " & _
                                      " from dailytransactions d " & strUnionSQL
                        ElseIf fromDate.Month = toDate.Month AndAlso fromDate.Year = toDate.Year AndAlso Not toDate = mworkingdate Then
                            mstrsql = GetTrnMonthTableName(fromDate, False)
                            mstrsql = "select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom " & _
                                      " from " & mstrsql & " d " & strUnionSQL
                        ElseIf fromDate.Month = toDate.Month AndAlso fromDate.Year = toDate.Year AndAlso toDate = mworkingdate Then
                            mstrsql = GetTrnMonthTableName(fromDate, False)

                            mstrsql = " select acno,amount,Type,status,authorised,trndate,crdr,vouchertakenfrom " & _
                                      " from " & _
                                      "(select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom" & _
                                      " from " & mstrsql & " d " & strUnionSQL
                            mstrsql = mstrsql & " union all select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom" & _
                                                " from dailytransactions d " & strUnionSQL & ") a"

                        ElseIf (fromDate.Month <> toDate.Month OrElse fromDate.Year <> toDate.Year) AndAlso toDate = mworkingdate Then

                            mstrsql = " select acno,amount,Type,status,authorised,trndate,crdr,vouchertakenfrom" & _
                                        " from " & _
                                    "(select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom" & _
                                    " from monthlytrnview d " & strUnionSQL
                            mstrsql = mstrsql & " union all select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom " & _
                                                "from dailytransactions d " & strUnionSQL & ") a"
                        Else
                            mstrsql = "select d.acno,d.amount,d.Type,d.status,d.authorised,d.trndate,d.crdr,vouchertakenfrom" & _
                                     " from monthlytrnview d " & strUnionSQL & " "
                        End If

                        ' Wraps whichever SELECT was chosen into a CREATE TABLE ... AS statement.
                        mstrsql = " create table " & mstrtmpTable & " as " & mstrsql

                        ExecuteQuery(mstrsql, True, 180)


                End Select

                ' RunningNo is characters 10 to 13 of the account number and sets the report's
                ' sort order. The null wrapper returned by GetIsNullForSQL turns a missing charged
                ' account or amount into 0.
                lstrsql = " SELECT A.Branchcode,A.Actype,substr( a.aCNO,10,4) RunningNo," & GetIsNullForSQL() & _
                          "(B.Acno,0) Charged_Acno,A.Name,A.Currencycode,b.crdr,  " & GetIsNullForSQL() & _
                          "(B.Amount,0) ChargedAmt,am.clearbalance CLosingBal,ac.glaccountnumber,ac.code actype,ac.alphacode,ab.name glaccountname " & _
                          " From Accounts a inner join " & mstrtmpTable & " b on a.acno=b.acno "

                If pBranchid <> HOBRANCHCODE Then
                    strUnionSQL = strUnionSQL + " and a.BRANCHCODE=" & pBranchid
                End If


                ' Keeps accounts with basetype 3 whose status is not 9, and joins the account
                ' type, the balance master and the GL account name. The voucher, type, status and
                ' date filters are applied again to the temporary table rows.
                lstrsql = lstrsql & " inner join accounttype ac on a.basetype = ac.basetype" & _
                          " and a.currencycode = ac.currencycode and a.actype = ac.code  inner join accountmaster am on a.acno = am.acno" & _
                          " left outer join accounts ab on ac.glaccountnumber = ab.acno" & _
                          "  where  a.basetype=3  and " & _
                          GetIsNullForSQL() & "(a.status,0) <>9  and b.vouchertakenfrom=1039 and b.type=15 and b.status=0 and b.authorised=1 " & _
                          " and b.trndate between '" & GetDateStringForSQL(fromDate, False) & "' and '" & GetDateStringForSQL(toDate, False) & "' " & _
                          " Order by RunningNo "

                lTbl = OpenDataTable(lstrsql, "", True)
                AddToLog("GetYearlyCommissionChargeRep", lstrsql)

                ' An empty result still reaches Finally, where the temporary table is removed.
                If lTbl.Rows.Count = 0 Then
                    blndata = False
                    Return Nothing
                End If


            End If

            'Override the Report Source 

            objData.m_Report.Database.Tables(0).SetDataSource(lTbl)

            Try

                'For Excel Missing Fields
                CType(objData.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' The title shows the range twice: in dd/MM/yyyy and in the form produced by
                ' GetRegionDateString.
                CType(objData.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " Yearly Commission Charges " & _
                        "From " & fromDate.ToString("dd/MM/yyyy") & " To " & toDate.ToString("dd/MM/yyyy") & _
                        " , RegionDate " & GetRegionDateString(fromDate, True, 1, "", True) & " to " & GetRegionDateString(toDate, True, 1, "", True)


                CType(objData.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                CType(objData.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date :" & _
                                                                                                                    Today().ToString("dd/MM/yyyy") & _
                                                                                                                    " Time :" & TimeOfDay.ToString("HH:mm")

                ' When the layout has a subreport, its first table is bound to the same result set
                ' as the main report.
                If objData.m_Report.Subreports.Count > 0 Then

                    objData.m_Report.Subreports(0).Database.Tables(0).SetDataSource(lTbl)

                End If

            Catch ex As Exception

            End Try


            blndata = True
            GetYearlyCommissionChargeRep = objData.m_Report
        Catch ex As Exception

            ' Errors are rethrown wrapped by LANVOVEXError with the method name and g_modName, and
            ' Finally still runs first.
            Throw LANVOVEXError(ex, "GetYearlyCommissionChargeRep", g_modName, True)
        Finally
            lTbl = Nothing
            objData = Nothing

            ' SQL Server drops the temporary table created earlier, while Oracle closes the
            ' connection through cnClose.
            Select Case DBType
                Case DataBaseTypeEnum.SQLSERVER
                    DropTableExist(mstrtmpTable, True)
                Case DataBaseTypeEnum.ORACLE
                    cnClose()
            End Select

        End Try
    End Function

    '= 13619
    Public Function GetMoneyExchangeTransactions(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal pFromBranchCode As Integer, ByVal pToBranchCode As Integer, _
                                                 ByVal pFromCurrencyCode As String, ByVal pToCurrencyCode As String, ByVal pReportType As Integer, _
                                                 ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal pBranchid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim strSQL As String = ""
        Dim MasterNo As String = ""
        Dim lRowCtr As Long
        Dim lColCtr As Long
        Dim lTbl As New DataTable
        Dim objData As New clsCallReport
        Dim lRow As DataRow
        Dim lintErrNo As Long
        Dim lstrErrSource As String
        Dim lstrErrDesc As String
        Dim strISNULL As String
        Dim StrTrnNewTable As String = ""
        Dim LoopAcNo As Long = 0
        ' Layout identifier chosen from pReportType.
        Dim pRptAlias As Integer = 0
        Dim strReportHeader As String = ""

        strISNULL = GetIsNullForSQL()

        Try

            ' Report type 0 uses layout 13619, and any other value uses 13630.
            If pReportType = 0 Then
                pRptAlias = 13619
            Else
                pRptAlias = 13630
            End If

            If objData.GetReport(pRptAlias, RptFileTypeEnum.RPTXml, True) = True Then

                ' Pairs each header row f with its detail rows f1 on currencydate and refno.
                ' buyAmount carries Amount only for rptype 0, and sellAmount carries netequal only
                ' for rptype 1, so each row fills at most one of them. Operator and supervisor
                ' codes come from outer joins, so a deal without a matching user still appears.
                strSQL = " select " & pReportType & " as TrnType,f.currencydate, f.refno, f.branchcode, f.acno," & _
                         " f.partyname, f1.rate, f1.rptype, f1.currencycode, " & _
                         " case when f1.rptype = 0 then f1.Amount end as buyAmount," & _
                         " case when f1.rptype = 1 then f1.netequal end as sellAmount, " & _
                         " a.alphacode as operatorid, b.alphacode as supervisorid,f1.commission " & _
                         "  from freceiptpaymentdet f1, freceiptpayment f left outer join users a on f.operator = a.code " & _
                         " left outer join users b on f.Supervisor = b.code " & _
                         " where  " & GetIsNullForSQL() & "(f.status,0) <> 9" & _
                         " and f.currencydate = f1.currencydate and f.refno = f1.refno" & _
                         " And  f.currencydate between '" & Stdate.ToString(SQLDATEFORMAT(False)) & _
                         "' And '" & EnDate.ToString(SQLDATEFORMAT(False)) & "'"

                ' The branch range applies only when both codes are positive and in order. For
                ' example, 0 to 5 or 7 to 3 adds no branch filter and no header text.
                If pFromBranchCode > 0 AndAlso pToBranchCode > 0 AndAlso pToBranchCode >= pFromBranchCode Then
                    strSQL = strSQL & " and f.BranchCode between " & pFromBranchCode & " and " & pToBranchCode & ""
                    strReportHeader = strReportHeader & " |From Branch : " & pFromBranchCode.ToString & " To Branch : " & pToBranchCode.ToString
                End If

                If pFromCurrencyCode.Trim <> "" AndAlso pToCurrencyCode.Trim <> "" Then
                    ' Currency bounds are trimmed, upper-cased and have quotes doubled for the
                    ' SQL. The header below shows the values as the caller typed them.
                    strSQL = strSQL & " and f1.CurrencyCode between '" & pFromCurrencyCode.Trim.ToUpper.Replace("'", "''") & "' and '" & pToCurrencyCode.Trim.ToUpper.Replace("'", "''") & "'"
                    strReportHeader = strReportHeader & " |From Currency : " & pFromCurrencyCode & " To Currency : " & pToCurrencyCode
                End If

                ' Report type 1 keeps rptype 0 rows, any other positive type keeps rptype 1 rows,
                ' and type 0 keeps both.
                If pReportType > 0 Then
                    strSQL = strSQL & " and f1.rptype = " & IIf(pReportType = 1, 0, 1) & ""
                End If

                ' Sorting by date, reference and rptype keeps the detail lines of each deal
                ' together.
                strSQL = strSQL & " order by f.currencydate, f.refno, f1.rptype"

                lTbl = OpenDataTable(strSQL, "", True)
                AddToLog("GetMoneyExchangeTransactions", strSQL)

                ' With no matching rows the caller gets Nothing and blndata False.
                If lTbl.Rows.Count = 0 Then
                    blndata = False
                    Return Nothing
                End If

            End If

            'Override the Report Source 

            objData.m_Report.Database.Tables(0).SetDataSource(lTbl)

            Try

                'For Excel Missing Fields
                CType(objData.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' strReportHeader adds the branch and currency ranges, each starting with " |",
                ' only when those filters were applied.
                CType(objData.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Currency Receipt / Payment Transactions From Date " & _
                        Stdate.ToString("dd/MM/yyyy") & " To " & _
                        EnDate.ToString("dd/MM/yyyy") & strReportHeader

                CType(objData.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & " / " & TerminalId
                CType(objData.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date :" & _
                                                                                                                    Today().ToString("dd/MM/yyyy") & _
                                                                                                                    " Time :" & TimeOfDay.ToString("HH:mm")

            Catch ex As Exception

            End Try

            ' blndata becomes True only after the data is bound and the header text is set.
            blndata = True
            GetMoneyExchangeTransactions = objData.m_Report
        Catch ex As Exception

            ' Errors are rethrown wrapped by LANVOVEXError, carrying the method name and
            ' g_modName.
            Throw LANVOVEXError(ex, "GetMoneyExchangeTransactions", g_modName, True)
        Finally
            ' Releases the local references on every exit path.
            lTbl = Nothing
            objData = Nothing

        End Try
    End Function

#End Region


End Class
