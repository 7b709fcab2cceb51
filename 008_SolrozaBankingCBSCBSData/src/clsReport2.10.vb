' Builds and fills a Crystal Reports ledger of remittance instruments: demand drafts, mail
' transfers or telegraphic transfers. GetDdLedger checks its arguments and then assembles a SQL
' text from shared filter fragments. It reads the monthly transactions table, the daily one, or
' both, depending on how the date range relates to the working date. For drafts it joins up to
' four UNION ALL blocks, each tagged with a remStatus code. It then loads a summary or branch-wise
' report layout, binds the query result to the main report and one subreport, and sets the caption
' text objects before returning the document.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class ClsReport2
    Inherits clsCommon

#Region "DD Ledger & Fee of comission "

    ''' <summary>
    ''' Returns Nothing, without touching blndata, when the arguments are rejected or the layout
    ''' cannot be loaded. Returns Nothing with blndata False when the query yields no rows.
    ''' Otherwise it returns the filled report with blndata True. mStartAcNo and mEndAcNo default to
    ''' 0, which limits the ledger to rows whose instrumentfrom is null.
    ''' </summary>
    Public Function GetDdLedger(ByRef blndata As Boolean, ByVal intBrSel As Short, ByVal mOptType As Short, ByVal mDDLedgerAcNo As Long, ByVal mDDLedgerAcNoTo As Long, ByVal mStartDate As Object, ByVal mEndDate As Object, ByVal mStartBrCode As Short, ByVal mEndBrCode As Short, ByVal mStartChNo As Double, ByVal mEndChNo As Double, ByVal mStartAmt As Double, ByVal mEndAmt As Double, ByVal mLedgerWise As Short, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, Optional ByVal mStartAcNo As Long = 0, Optional ByVal mEndAcNo As Long = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsReportObj As New clsCallReport
        Dim dTable As New DataTable
        Dim brCode As String = ""
        Dim BrSqlDrFail As String = ""
        Dim strDrFailSelect As String = ""
        Dim strDrFailQuery As String = ""
        Dim BrSqlCHCollection As String = ""
        Dim BrSqlDrafts As String = ""
        Dim strDraftSelect As String = ""
        Dim BrSqlDuplicate As String = ""
        Dim strQueryCH As String = ""
        Dim strSQl As String = ""
        Dim StrBrQuery As String = ""
        Dim BrSqlDdPaid As String = ""
        Dim strBrCode As String = ""
        Dim strBrValue As String = ""
        Dim StrTrans As String = ""

        Dim strRemPrio As String = ""
        Dim BrSqlBackInTime As String = ""
        Dim strDupQuery As String = ""
        Dim dailyTable As String ''if startdate and EndDate is WorkingDate then table should be Daily Else transaction should be of Monthly  "


        Try
            ' Starting from Nothing means every early Exit Function hands the caller no report.
            GetDdLedger = Nothing

            ' Only the reversed party range is rejected here; the default pair 0/0 passes.
            If mEndAcNo < mStartAcNo Then
                GetDdLedger = Nothing
                Exit Function
            End If

            ' Only the values 1 to 3 reach the Select below, so StrTrans is always set from here
            ' on.
            If mOptType <= 0 Or mOptType > 3 Then
                GetDdLedger = Nothing
                Exit Function
            End If

            '---mOptType=1 for Draft Report
            '---mOptType=2 for Mail Transfer Report
            '---mOptType=3 for Telegrafic Transfer Report
            '---as in remittransaction table draftalpha is stored in subtrcode in remittransaction table

            Select Case mOptType
                Case 1
                    ' The sub-transaction code and the voucher type must both match the chosen
                    ' instrument kind. StrTrans is appended to every block that follows.
                    StrTrans = StrTrans & " and UPPER(b.subtrcode) ='DD' and a.vouchertype =" & VoucherTypesEnum.DemandDraft
                    ' The print-status filter applies only to drafts. It is added to the issued
                    ' and duplicate blocks through brCode, but not to the failed or cancelled
                    ' blocks.
                    brCode = " and b.printstatus =1 "
                    ' strBrValue starts the caption text that later gets the filter summary added
                    ' to it.
                    strBrValue = " Draft "
                Case 2
                    StrTrans = StrTrans & " and UPPER(b.subtrcode) ='MT' and a.vouchertype =" & VoucherTypeEnum.MailTrf
                    strBrValue = " Mail Transfer "
                Case 3
                    StrTrans = StrTrans & " and UPPER(b.subtrcode) ='TT' and a.vouchertype =" & VoucherTypeEnum.TelTrf
                    strBrValue = " Telegrafic Transfer "
            End Select

            '-------------------
            '----Following blocks of code are used for branch selection
            '------------------
            If mBranchCode <> HOBRANCHCODE Then
                ' Without this filter, the head-office branch sees instruments of every branch.
                strBrCode = " and b.branchcode = " & mBranchCode
            End If

            '' '' CHANGES AS PER NEW SELECTION CRITERIA
            If intBrSel = 1 Then 'Only Own Branch Report
                ' intBrSel 1 keeps only instruments not issued on behalf of a constituent bank.
                ' Any value other than 1 or 2 leaves strQueryCH empty, so there is no constituent
                ' filter at all.
                strQueryCH = " and b.isforconstituentbank is null "
            ElseIf intBrSel = 2 Then 'Print for Constituent Banks
                ' The constituent bank code must fall within mStartBrCode..mEndBrCode. For
                ' example, 5 and 9 select codes 5 to 9.
                strQueryCH = " and b.isforconstituentbank between " & mStartBrCode & " and " & mEndBrCode & " and b.isforconstituentbank is not null "
            End If


            If CDate(mStartDate) = mWorkingDate Then
                dailyTable = "DailyTransactions"
            ElseIf CDate(mStartDate) < mWorkingDate Then
                dailyTable = "MonthlyTransactions"
            End If
            'DRAFTS ISSUED TILL DATE

            strDraftSelect = " select b.rembranchcode as RemBrCode,c.name as RemBrName,b.trndate,b.instrumentnumber, " & _
                            " b.instrumentalpha,b.favouring,a.amount,b.instrumentfrom,b.remmitername,b.commission,b.exchange, " & _
                            " opr.alphacode as operator,spr.alphacode as supervisor,0 as Charges,0 as remStatus "


            ' These are the shared WHERE conditions for issued instruments. They join the
            ' transaction row a to its remittance detail b by Auto, TrnDate and acno, join to the
            ' remitting branch c, and join to the operator and supervisor users. The ledger
            ' account range, date range, instrument number range and amount range are applied to b
            ' and a.
            StrBrQuery = " Where a.Auto = b.Auto And a.TrnDate = b.TrnDate And a.acno = b.acno  and b.rembranchcode = c.code" & _
                         " and a.operator = opr.code and a.supervisor =spr.code  and b.acno Between " & mDDLedgerAcNo & " And " & _
                         mDDLedgerAcNoTo & " and b.trndate between '" & GetDateStringForSQL(CDate(mStartDate), False) & "' and '" & _
                         GetDateStringForSQL(CDate(mEndDate), False) & "' " & strQueryCH & " and b.instrumentnumber between " & _
                         mStartChNo & " and " & mEndChNo & " and a.amount between " & mStartAmt & " and " & mEndAmt

            ' The party range applies only when both bounds are positive. In that case instruments
            ' with no source account (null or 0) are still kept. With the defaults, only rows
            ' where instrumentfrom is null are kept.
            If mStartAcNo > 0 And mEndAcNo > 0 Then
                StrBrQuery = StrBrQuery & " and ((b.instrumentfrom between " & mStartAcNo & "  and " & mEndAcNo & ") Or " & _
                        GetIsNullForSQL() & "(B.instrumentfrom,0) = 0) "
            Else
                StrBrQuery = StrBrQuery & " AND b.instrumentfrom is null "
            End If

            ' Issued rows exclude instruments marked as duplicates, keep only rows whose status is
            ' 0 or null, and take CrDr codes up to 3.
            StrBrQuery = StrBrQuery & " and (b.dupinstrumentstatus<>1 or b.dupinstrumentstatus is null) and " & GetIsNullForSQL() & _
                               "(a.status,0) =0 and a.crdr <= " & 3 & StrTrans & brCode & strBrCode

            ' Any range that starts before the working date needs the monthly table. Example:
            ' working date the 10th, range 1st to 5th gives the monthly table only.
            If CDate(mStartDate) <> mWorkingDate Then
                BrSqlDrafts = strDraftSelect & " from monthlytransactions a, trnremitdetails b,branchmaster c,users opr, users spr " & StrBrQuery
            End If

            ' A range from the 1st to the 10th, with the 10th as working date, spans both tables.
            ' The two halves are joined with UNION ALL.
            If Not (CDate(mStartDate) = mWorkingDate) And CDate(mEndDate) = mWorkingDate Then
                BrSqlDrafts = BrSqlDrafts & " Union all "
            End If
            ' When the range ends on the working date, that day's rows come from the daily table.
            ' A range of the 10th to the 10th gives the daily block alone.
            If CDate(mEndDate) = mWorkingDate Then
                BrSqlDrafts = BrSqlDrafts & strDraftSelect & " from dailytransactions a, trnremitdetails b,branchmaster c,users opr, users spr " & StrBrQuery
            End If

            '---For mOptType=1 for Draft Report else in case of mOptType=2 or 3 brsqldrfail should be ""

            If mOptType = 1 Then
                ' The failed-draft block has the same columns as the issued block. It takes the
                ' amount from ddpaid and tags rows with remStatus 1.
                strDrFailSelect = " select b.rembranchcode as RemBrCode,c.name as RemBrName,b.trndate,b.instrumentnumber, " & _
                                " b.instrumentalpha,b.favouring,d.amount,b.instrumentfrom,b.remmitername,b.commission,b.exchange, " & _
                                " opr.alphacode as operator,spr.alphacode as supervisor,0 as Charges,1 as remStatus "

                ' ddpaid rows are matched to the remittance detail by branch, account,
                ' case-insensitive instrument alpha and instrument number. The amount range is
                ' tested against d.amount instead of a.amount.
                strDrFailQuery = " Where a.Auto = b.Auto And a.TrnDate = b.TrnDate And a.acno = b.acno  and b.rembranchcode = c.code" & _
                            " and a.operator = opr.code and a.supervisor =spr.code  and b.branchcode = d.branchcode" & _
                            " and b.acno= d.acno   and UPPER(b.instrumentalpha) = UPPER(d.alphacode) and b.instrumentnumber =d.instrumentnumber " & _
                            " and b.acno between " & mDDLedgerAcNo & " And " & mDDLedgerAcNoTo & _
                            " and b.trndate between '" & GetDateStringForSQL(CDate(mStartDate), False) & "' and '" & _
                            GetDateStringForSQL(CDate(mEndDate), False) & "' " & strQueryCH & " and b.instrumentnumber between " & _
                            mStartChNo & " and " & mEndChNo & " and d.amount between " & mStartAmt & " and " & mEndAmt

                If mStartAcNo > 0 And mEndAcNo > 0 Then
                    strDrFailQuery = strDrFailQuery & " and ((b.instrumentfrom between " & mStartAcNo & "  and " & mEndAcNo & ") Or " & _
                            GetIsNullForSQL() & "(B.instrumentfrom,0) = 0) "
                Else
                    strDrFailQuery = strDrFailQuery & " AND b.instrumentfrom is null "
                End If

                ' CrDr 4 to 6 separates these rows from the issued block's range up to 3. The
                ' print-status filter in brCode is not added here.
                strDrFailQuery = strDrFailQuery & " and " & GetIsNullForSQL() & "(a.status,0)=0 and a.crdr >=" & 4 & " And a.CrDr <= " & 6 & StrTrans & strBrCode

                ' The table choice follows the same monthly/daily/both rule as the issued block.
                If CDate(mStartDate) <> mWorkingDate Then
                    BrSqlDrFail = strDrFailSelect & " from monthlytransactions a, trnremitdetails b,branchmaster c,users opr, users spr, ddpaid d " & strDrFailQuery
                End If

                If Not (CDate(mStartDate) = mWorkingDate) And CDate(mEndDate) = mWorkingDate Then
                    BrSqlDrFail = BrSqlDrFail & " Union all "
                End If
                If CDate(mEndDate) = mWorkingDate Then
                    BrSqlDrFail = BrSqlDrFail & strDrFailSelect & " from dailytransactions a, trnremitdetails b,branchmaster c,users opr, users spr, ddpaid d " & strDrFailQuery
                End If

            ElseIf mOptType = 2 Or mOptType = 3 Then
                ' Mail and telegraphic transfers have no failed-draft block.
                BrSqlDrFail = ""

            End If

            '-------------------------------------------
            '---For DD  STATUS 2 (Cancel)
            '-------------------------------------------
            If mOptType = 1 Then


                ' The cancelled-draft block takes amount and charges from remittransaction and
                ' tags rows with remStatus 2.
                BrSqlCHCollection = " select b.rembranchcode as RemBrCode,c.name as RemBrName,b.trndate,b.instrumentnumber, " & _
                               " b.instrumentalpha,b.favouring,d.amount,b.instrumentfrom,b.remmitername,b.commission,b.exchange, " & _
                               " opr.alphacode as operator,spr.alphacode as supervisor,d.chargeamount as Charges,2 as remStatus "

                ' StrBrQuery is rebuilt here and replaces the issued-block conditions, which have
                ' already been used. The instrument date and the DD/BC code must also match the
                ' remittransaction row. The date range is applied to d.trndate, so a draft shows
                ' up by its cancellation date rather than its issue date.
                StrBrQuery = " Where a.Auto = b.Auto And a.TrnDate = b.TrnDate And a.acno = b.acno  and b.rembranchcode = c.code" & _
                          " and a.operator = opr.code and a.supervisor =spr.code  and b.branchcode = d.branchcode" & _
                          " and UPPER(b.instrumentalpha) = UPPER(d.instrumentalpha)  and b.instrumentnumber = d.instrumentnumber" & _
                          " and b.trndate = d.instrumentdate  and b.subtrcode = d.ddbc  and b.acno between " & mDDLedgerAcNo & " And " & _
                          mDDLedgerAcNoTo & " and d.trndate between '" & GetDateStringForSQL(CDate(mStartDate), False) & "' and '" & _
                          GetDateStringForSQL(CDate(mEndDate), False) & "' " & strQueryCH & " and b.instrumentnumber between " & _
                          mStartChNo & " and " & mEndChNo & " and d.amount between " & mStartAmt & " and " & mEndAmt

                If mStartAcNo > 0 And mEndAcNo > 0 Then
                    BrSqlBackInTime = StrBrQuery & " and ((b.instrumentfrom between " & mStartAcNo & "  and " & mEndAcNo & ") Or " & _
                            GetIsNullForSQL() & "(B.instrumentfrom,0) = 0) "
                Else
                    BrSqlBackInTime = StrBrQuery & " AND b.instrumentfrom is null "
                End If

                ' Only drafts whose instrument status is 2 and whose cancellation is authorised
                ' appear here.
                BrSqlBackInTime = BrSqlBackInTime & " and " & GetIsNullForSQL() & "(a.status,0) " & _
                                      "=0 and b.instrumentstatus =2 and d.iscancelauthorised =1 " & StrTrans & strBrCode

                If CDate(mStartDate) <> mWorkingDate Then
                    ' The same monthly/daily/both selection applies, and the result lands in
                    ' BrSqlDdPaid.
                    BrSqlDdPaid = BrSqlCHCollection & " from monthlytransactions a, trnremitdetails b,branchmaster c,users opr, users spr, remittransaction d " & BrSqlBackInTime
                End If

                If Not (CDate(mStartDate) = mWorkingDate) And CDate(mEndDate) = mWorkingDate Then
                    BrSqlDdPaid = BrSqlDdPaid & " Union All "
                End If


                If CDate(mEndDate) = mWorkingDate Then
                    BrSqlDdPaid = BrSqlDdPaid & BrSqlCHCollection & " from dailytransactions a, trnremitdetails b,branchmaster c,users opr, users spr, remittransaction d " & BrSqlBackInTime
                End If

            ElseIf mOptType = 2 Or mOptType = 3 Then
                ' Mail and telegraphic transfers have no cancellation block.
                BrSqlDdPaid = ""

            End If

            '--------------------------------------------
            '---For DD duplicate instruments
            '--------------------------------------------
            If mOptType = 1 Then

                ' The duplicate-instrument block is tagged remStatus 3 and takes amount and
                ' charges from remittransaction.
                strRemPrio = " select b.rembranchcode as RemBrCode,c.name as RemBrName,b.trndate,b.instrumentnumber, " & _
                               " b.instrumentalpha,b.favouring,d.amount,b.instrumentfrom,b.remmitername,b.commission,b.exchange, " & _
                               " opr.alphacode as operator,spr.alphacode as supervisor,d.chargeamount as Charges,3 as remStatus "

                ' The join goes through the duplicate instrument alpha and number instead of the
                ' original ones. Operator and supervisor come from the remittransaction row, d,
                ' not the transaction row. The instrument number range still tests the original
                ' b.instrumentnumber.
                StrBrQuery = " Where a.Auto = b.Auto And a.TrnDate = b.TrnDate And a.acno = b.acno  and b.rembranchcode = c.code" & _
                          " and d.operator = opr.code and d.supervisor =spr.code  and b.branchcode = d.branchcode" & _
                          " and UPPER(b.dupinstrumentalpha) = UPPER(d.instrumentalpha)  and b.dupinstrumentnumber = d.instrumentnumber" & _
                          " and b.trndate = d.instrumentdate  and b.subtrcode = d.ddbc  and b.acno between " & mDDLedgerAcNo & _
                          " And " & mDDLedgerAcNoTo & " and d.trndate between '" & GetDateStringForSQL(CDate(mStartDate), False) & "' and '" & _
                          GetDateStringForSQL(CDate(mEndDate), False) & "' " & strQueryCH & " and b.instrumentnumber between " & _
                          mStartChNo & " and " & mEndChNo & " and d.amount between " & mStartAmt & " and " & mEndAmt


                If mStartAcNo > 0 And mEndAcNo > 0 Then
                    strDupQuery = StrBrQuery & " and ((b.instrumentfrom between " & mStartAcNo & "  and " & mEndAcNo & ") Or " & _
                            GetIsNullForSQL() & "(B.instrumentfrom,0) = 0) "
                Else
                    strDupQuery = StrBrQuery & " AND b.instrumentfrom is null "
                End If

                ' Keeps authorised duplicates whose dupinstrumentstatus is 1, the very rows the
                ' issued block excludes. printstatus = 1 appears here and again through brCode.
                strDupQuery = strDupQuery & " and " & GetIsNullForSQL() & "(a.status,0)=0 and b.dupinstrumentstatus " & _
                                    "=1 and d.isduplicateauthorised =1 and b.printstatus =1 " & StrTrans & brCode & strBrCode

                ' The same monthly/daily/both table selection applies.
                If CDate(mStartDate) <> mWorkingDate Then
                    BrSqlDuplicate = strRemPrio & " from monthlytransactions a, trnremitdetails b,branchmaster c,users opr, users spr, remittransaction d " & strDupQuery
                End If


                If Not (CDate(mStartDate) = mWorkingDate) And CDate(mEndDate) = mWorkingDate Then
                    BrSqlDuplicate = BrSqlDuplicate & " Union All "
                End If
                If CDate(mEndDate) = mWorkingDate Then
                    BrSqlDuplicate = BrSqlDuplicate & strRemPrio & " from dailytransactions a, trnremitdetails b,branchmaster c,users opr, users spr, remittransaction d " & strDupQuery
                End If

            ElseIf mOptType = 2 Or mOptType = 3 Then
                BrSqlDuplicate = ""
            End If

            '-------------------------------------------
            '---Combine all the queries
            '------------------------------------------
            If mOptType = 1 Then
                ' A draft ledger is the UNION ALL of the issued, failed, cancelled and duplicate
                ' blocks. The remStatus column tells the report which block each row came from.
                strSQl = BrSqlDrafts & " Union all " & BrSqlDrFail & _
                              "Union all " & BrSqlDdPaid & "Union all " & BrSqlDuplicate
            ElseIf mOptType = 2 Or mOptType = 3 Then
                ' Mail and telegraphic transfers use the issued block only.
                strSQl = BrSqlDrafts
            End If

            ' Adds the applied filters to the caption, with dates in the SQL date format. Example:
            ' "Draft Ledger A/c No 100, Date Between ... and ..., Instrument No Between 1 and
            ' 999999, ...".
            strBrValue = strBrValue & " Ledger A/c No " & mDDLedgerAcNo & ", Date Between " & _
                         GetDateStringForSQL(CDate(mStartDate), False) & " and " & GetDateStringForSQL(CDate(mEndDate), False) & _
                         ", Instrument No Between " & mStartChNo & " and " & mEndChNo & _
                         ", Remit Branch Code Between " & mStartBrCode & " and " & mEndBrCode & ", Amount Between " & _
                         mStartAmt & " and " & mEndAmt

            If mStartAcNo > 0 And mEndAcNo > 0 Then
                ' The party account range is shown only when it was applied as a range filter.
                strBrValue = strBrValue & ", Party A/c No Between " & mStartAcNo & "  and " & mEndAcNo
            End If
            ' The caption ends with today's date, while the title lines below add the working
            ' date.
            strBrValue = strBrValue & " as on Date " & GetDateStringForSQL(Today, False)

            ' mLedgerWise 2 loads report layout 41 with its summary subreport, and 1 loads layout
            ' 50 with its branch-wise subreport. The comparison with a string works because Option
            ' Strict is off.
            If mLedgerWise = "2" Then         'IN CASE OF SUMMARY REPORT
                If clsReportObj.GetReport(41, RptFileTypeEnum.clsreport, True) = True Then
                    ' The final SQL is written to the log before it runs.
                    AddToLog("GetDdLedger", strSQl)
                    dTable = OpenDataTable(strSQl, "", True)
                    ' An empty result releases the loaded report and returns Nothing with blndata
                    ' False. This lets the caller tell "no data" apart from a report that could
                    ' not be loaded.
                    If dTable.Rows.Count <= 0 Then
                        blndata = False
                        clsReportObj.m_Report.Close()
                        clsReportObj.m_Report.Dispose()
                        GetDdLedger = Nothing
                        Exit Function
                    End If
                    ' The same table feeds both the main report and the subreport, so they show
                    ' the same rows.
                    clsReportObj.m_Report.Database.Tables(0).SetDataSource(dTable)
                    clsReportObj.m_Report.Subreports("rptDDLedgerSummary").Database.Tables(0).SetDataSource(dTable)

                    'INSERT REPORT TITLE CAPTION : txtRepTitle
                    Try
                        ' Caption errors are swallowed, so a layout that lacks one of these text
                        ' objects still produces the report.
                        Select Case mOptType
                            Case 1
                                ' The summary layout keeps the column heading Text16 in section 2
                                ' for drafts.
                                CType(clsReportObj.m_Report.ReportDefinition.Sections(2).ReportObjects("Text16"), TextObject).Text = "DD No"
                                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Draft Issue Details " & strBrValue & " Taken As On " & mWorkingDate.ToString("dd/MM/yyyy")
                            Case 3
                                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("Text16"), TextObject).Text = "TT No"
                                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Telegrafic Transfer Issue Details " & strBrValue & " Taken As On " & mWorkingDate.ToString("dd/MM/yyyy")
                            Case 2
                                ' For mail transfers the title is assigned twice, and the second
                                ' line decides the text that remains.
                                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Telegrafic Transfer Issue Details " & strBrValue & " Taken As On " & mWorkingDate.ToString("dd/MM/yyyy")
                                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Mail Transfer Issue Details" & strBrValue & " Taken As On " & mWorkingDate.ToString("dd/MM/yyyy")
                        End Select
                    Catch ex As Exception
                    End Try

                    'INSERT PAGE HEADER CAPTION : txtbk and txtSysDate and txtuser
                    Try

                        ' The header shows the bank heading, the machine's current date and time,
                        ' and the user with the terminal number.
                        CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtbk"), TextObject).Text = gStrRepHeader
                        CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtSysdate"), TextObject).Text = "System Date: " & Now.ToString("dd/MM/yyyy") & " " & TimeOfDay.ToString("HH:mm")
                        CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtuser"), TextObject).Text = "User ID    : " & UserId & " / " & TerminalId
                    Catch ex As Exception
                    End Try
                    ' blndata is set only after the data source is bound, so True always goes with
                    ' a filled report.
                    blndata = True
                Else
                    ' Returns Nothing if report layout 41 cannot be loaded.
                    GetDdLedger = Nothing
                    Exit Function
                End If


            ElseIf mLedgerWise = "1" Then    'ROW AND COLUMN FORMAT
                '----- FOR EACH BRANCH IT WILL SEPARATELY IT WILL GIVE
                'THE INFORMATION

                If clsReportObj.GetReport(50, RptFileTypeEnum.clsreport, True) = True Then
                    AddToLog("GetDdLedger", strSQl)
                    dTable = OpenDataTable(strSQl, "", True)
                    If dTable.Rows.Count <= 0 Then
                        blndata = False
                        clsReportObj.m_Report.Close()
                        clsReportObj.m_Report.Dispose()
                        GetDdLedger = Nothing
                        Exit Function
                    End If
                    ' Binds the result to the branch-wise main report and its rptBrDDLedger
                    ' subreport.
                    clsReportObj.m_Report.Database.Tables(0).SetDataSource(dTable)
                    clsReportObj.m_Report.Subreports("rptBrDDLedger").Database.Tables(0).SetDataSource(dTable)

                    'INSERT REPORT TITLE CAPTION : txtRepTitle, 
                    Try
                        Select Case mOptType
                            Case 1
                                ' In this layout the column heading is text14, and it is labelled
                                ' for all three instrument kinds.
                                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("text14"), TextObject).Text = "DD No"
                                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Draft Issue Details" & strBrValue
                            Case 3
                                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("text14"), TextObject).Text = "TT No"
                                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Telegrafic Transfer Issue Details" & strBrValue
                            Case 2
                                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("text14"), TextObject).Text = "MT No"
                                CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = "Mail Transfer Issue Details" & strBrValue
                        End Select
                    Catch ex As Exception
                    End Try

                    'INSERT PAGE HEADER CAPTION : txtbk and txtSysDate and txtuser
                    Try
                        CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtbk"), TextObject).Text = gStrRepHeader
                        ' Unlike the summary layout, the date shown here is the working date. Only
                        ' the time comes from the machine clock.
                        CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & mWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(clsReportObj.m_Report.ReportDefinition.ReportObjects("txtuser"), TextObject).Text = "User ID    : " & UserId & " / " & TerminalId
                    Catch ex As Exception
                    End Try
                    blndata = True
                Else
                    ' Returns Nothing if report layout 50 cannot be loaded.
                    GetDdLedger = Nothing
                    Exit Function
                End If
            End If

            ' The report is handed back still open, so the caller takes on closing and disposing
            ' it.
            GetDdLedger = clsReportObj.m_Report

        Catch e As Exception
            ' Any failure, whether in building the query, reading the data or binding, is wrapped
            ' with the method and module names and rethrown.
            Throw LANVOVEXError(e, "GetDdLedger", g_modName, True)
        End Try
    End Function


#End Region

End Class
