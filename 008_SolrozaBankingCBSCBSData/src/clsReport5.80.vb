' Builds Crystal Reports documents for four banking reports. Each function calls
' clsCallReport.GetReport with a fixed report id, obtains a DataTable (by query, or from the
' caller in one case), binds it to table 0 of m_Report, fills header text objects, sets its ByRef
' flag to True and returns the report. When GetReport returns False or no rows come back, the flag
' is set False and Nothing is returned. The credit card analysis stages its data in per-call
' tables that its Finally block drops or releases, and every function wraps errors with
' LANVOVEXError and rethrows them.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Partial Public Class clsReport5
    Inherits clsCommon
    ''' <summary>
    ''' Counts card accounts per customer type and totals their utilised amounts for cards whose
    ''' request date falls in Stdate..EnDate. It builds two staging tables in order: the cards in
    ''' range, then per-account utilised sums joined to those cards. The final query then reads both
    ''' staging tables.
    ''' </summary>
    Public Function GetAnalysisOfCreditCards(ByRef blndata As Boolean, ByVal Stdate As Date, ByVal EnDate As Date, ByVal fromBranchCode As Integer, ByVal toBranchCode As Integer, ByVal WorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, ByVal pBranchid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strQry As String = ""
        Dim strSelect As String = ""
        Dim rsTemp As New Data.DataTable()
        Dim strCustomerCard As String = ""
        Dim strTrnUtilisedAmt As String = ""
        Dim clsCallReport As New clsCallReport
        Dim FromDate As String = ""
        Dim ToDate As String = ""
        Try
            If clsCallReport.GetReport(13658, 1, True) = False Then
                blndata = False
                Return Nothing
            Else
                ' Both dates become quoted SQL literals used in BETWEEN, so both ends of the range
                ' are included.
                FromDate = GetDateStringForSQL(Stdate, False)
                ToDate = GetDateStringForSQL(EnDate, False)
                Select Case DBType
                    Case CBS.Enums.EnumClass.DataBaseTypeEnum.Oracle
                        'Oracle
                        strCustomerCard = "custcard" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                        ' The table name joins a 12-hour hhmmss stamp, a random 0–999 and the
                        ' terminal id to keep concurrent runs apart; at 14:05:09 with Rnd() =
                        ' 0.4567 on terminal 12 it is custcard02050945612.
                        strQry = " create table " & strCustomerCard & " as select branchcode,custno,acno,reqrecorddate from customercards where reqrecorddate between '" + FromDate + "' and '" + ToDate + "'"
                        ExecuteQuery(strQry, True, 180)
                        strTrnUtilisedAmt = "trnutilisedamt" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                        ' Sums each card account's amounts from MonthlyTrnView, keeping only rows
                        ' with status 0, crdr above 3, vouchertakenfrom 1008 and a date in range,
                        ' so each account gets one row.
                        strQry = " create table " & strTrnUtilisedAmt & " as select m.acno,sum(m.amount) utilisedamount  from MonthlyTrnView m inner join " & strCustomerCard & " c on m.acno = c.acno and m.vouchertakenfrom = 1008 and m.crdr > 3 and m.status = 0  and m.trndate between '" + FromDate + "' and '" + ToDate + "' group by m.acno "
                        ExecuteQuery(strQry, True, 180)
                    Case CBS.Enums.EnumClass.DataBaseTypeEnum.SQLSERVER
                        'Sybase
                        strCustomerCard = "#custcard" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                        ' On SQL Server, SELECT INTO a #-prefixed name creates a session-local
                        ' temporary table, which is why the Finally block calls cnClose here
                        ' instead of dropping tables.
                        strQry = " select branchcode,custno,acno,reqrecorddate into " & strCustomerCard & " from customercards where reqrecorddate between '" + FromDate + "' and '" + ToDate + "'"
                        ExecuteQuery(strQry, False, 180)

                        strTrnUtilisedAmt = "#trnutilisedamt" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                        strQry = " select m.acno,sum(m.amount) utilisedamount  into " & strTrnUtilisedAmt & " from MonthlyTrnView m inner join " & strCustomerCard & " c on m.acno = c.acno and m.vouchertakenfrom = 1008 and m.crdr > 3 and m.status = 0  and m.trndate between '" + FromDate + "' and '" + ToDate + "' group by m.acno "
                        ExecuteQuery(strQry, False, 180)
                        ' When the range ends on the working date, the day's rows in
                        ' dailytransactions are appended. An account can then have two rows, so
                        ' the final query regroups by acno before joining.
                        If EnDate = WorkingDate Then
                            strQry = " insert into " & strTrnUtilisedAmt & " select m.acno,sum(m.amount) utilisedamount   from dailytransactions m inner join " & strCustomerCard & " c on m.acno = c.acno and m.vouchertakenfrom = 1008 and m.crdr > 3 and m.status = 0  and m.trndate between '" + FromDate + "' and '" + ToDate + "' group by m.acno "
                            ExecuteQuery(strQry, False, 180)
                        End If
                End Select
                ' The branch filter is added to the ON clause of the inner customer join, so it
                ' removes cards exactly as a WHERE would.
                strQry = " select c.customertype,ct.description,count(cc.acno) noofaccounts,sum(utilisedamount) utilisedamt " & _
                         " from " + strCustomerCard + " cc  inner join customer c on cc.custno = c.code "
                ' A head office caller gets the fromBranchCode..toBranchCode range. Any other
                ' branch sees only its own cards, so pBranchid 5 gives cc.BranchCode = 5 and the
                ' range is ignored.
                If pBranchid = HOBRANCHCODE Then
                    strQry = strQry + " and cc.BranchCode between " & fromBranchCode & " and " & toBranchCode
                Else
                    strQry = strQry + " and cc.BranchCode = " & pBranchid
                End If
                ' The left outer join keeps cards with no usage; their utilisedamount is null, so
                ' they count in noofaccounts but add nothing to utilisedamt.
                strQry = strQry + " inner join CustomerTypeControl ct on c.basetype = ct.basetype and c.customertype = ct.customertype " + _
                        " left outer join (select acno,sum(utilisedamount) utilisedamount from " + strTrnUtilisedAmt + " group by acno) m on cc.acno = m.acno " + _
                        " group by c.customertype,ct.description "
                strQry = strQry + " order by c.customertype "
                rsTemp = OpenDataTable(strQry, "", True)
                AddToLog("GetAnalysisOfCreditCards", strQry)
                ' Returning here still runs the Finally block, so the staging tables are cleaned
                ' up even when the report is empty.
                If rsTemp.Rows.Count = 0 Then
                    blndata = False
                    Return Nothing
                End If
            End If
            clsCallReport.m_Report.Database.Tables(0).SetDataSource(rsTemp)
            ' Failures while setting header text are swallowed, so a layout lacking one of these
            ' objects still yields the report.
            Try
                CType(clsCallReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Analysis of Credit Card For Date " + Stdate.ToString("dd/MM/yyyy") + " To " + EnDate.ToString("dd/MM/yyyy")
                CType(clsCallReport.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " + UserId + " / " & TerminalId
                CType(clsCallReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date :" + Today.ToString("dd/MM/yyyy") + " Time :" + TimeOfDay.ToString("HH:mm")
            Catch ex As Exception
            End Try
            blndata = True
            Return clsCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAnalysisOfCreditCards", g_modName, True)
        Finally
            rsTemp = Nothing
            clsCallReport = Nothing
            ' Runs on every exit, including the early returns. On Oracle the two staging tables
            ' are real tables and must be dropped explicitly.
            Select Case DBType
                Case CBS.Enums.EnumClass.DataBaseTypeEnum.Oracle
                    DropTableExist(strCustomerCard, True) : DropTableExist(strTrnUtilisedAmt, True)
                Case CBS.Enums.EnumClass.DataBaseTypeEnum.SQLSERVER
                    cnClose()
            End Select
        End Try
    End Function

    ''' <summary>
    ''' Binds a caller-supplied table to report 13661 with a fixed title. It runs no query of its
    ''' own. A table with no rows gives False and Nothing, while a Nothing table skips that check
    ''' and goes straight to SetDataSource.
    ''' </summary>
    Public Function GetBankChargesReport(ByRef blnData As Boolean, ByRef rs As DataTable, ByVal mWorkingDate As Date, _
                                       ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsCallReport As New clsCallReport
        Try
            If clsCallReport.GetReport(13661, 1, True) = False Then
                blnData = False
                Return Nothing
            Else
                If rs IsNot Nothing Then
                    If rs.Rows.Count = 0 Then
                        blnData = False
                        Return Nothing
                    End If
                End If
                clsCallReport.m_Report.Database.Tables(0).SetDataSource(rs)
                Try
                    CType(clsCallReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(clsCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Delivery Charges Details"
                Catch ex As Exception
                End Try
            End If
            blnData = True
            Return clsCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBankChargesReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Totals closing balances per branch, account and currency over Stdate..EnDate for an
    ''' average-balance layout. The query uses SQL Server's DATEDIFF and TOP whatever DBType is.
    ''' </summary>
    Public Function GetGeneralAverageBalRep(ByRef BlnDataChk As Boolean, ByVal dblSAcNo As Double, ByVal dblEAcNo As Double, _
              ByVal Stdate As Date, ByVal EnDate As Date, ByVal strFromCurrency As String, ByVal dblDicgAmt1 As Double, _
              ByVal dblDicgAmt2 As Double, ByVal dblDicgAmt3 As Double, ByVal dblDicgAmt4 As Double, ByVal dblDicgAmt5 As Double, _
              ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Int32, _
              Optional ByVal bytBaseType As Byte = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim clsCallReport As New clsCallReport
        Dim strSql As String = ""
        Dim rsTemp As Data.DataTable
        Dim strQry As String = ""
        Dim strSelect As String = ""
        Dim FilterStr As String = ""
        Try
            If clsCallReport.GetReport(13666, 1, True) = False Then
                BlnDataChk = False
                Return Nothing
            Else
                'BranchWise and Acno Wise Data
                '@Rate calculated based enddate as on 10/NOV/2010
                strSql = "select b.Branchcode,a.CurrencyCode,b.acno,sum(ClosingBalance)  as DailyBalTotal,DATEDIFF(d,'" + GetDateStringForSQL(Stdate, False) + "','" + GetDateStringForSQL(EnDate, False) + "') +1 as Days" & _
                         ",(select top 1 NotRate from CurrencyHistory where applcableratedate >='" + GetDateStringForSQL(EnDate, False) + "'" & _
                         " and code = a.CurrencyCode order by applcableratedate) as Rate" & _
                         ",(select top 1 NotRate from CurrencyHistory where applcableratedate >='" + GetDateStringForSQL(EnDate, False) + "'" & _
                         " and code = 'USD' order by applcableratedate) as USDRate " & _
                         "  from balances b,accounts a  where a.acno=b.acno and  b.acno between " & dblSAcNo & " and  " & dblEAcNo & " and trndate between '" + GetDateStringForSQL(Stdate, False) + "' and " & _
                         "'" + GetDateStringForSQL(EnDate, False) + "' " & _
                         " and b.BranchCode in (select code from BranchMaster where CoreBankingStatus = 1) " & _
                         " and b.branchcode <> 9999"

                ' HAVING drops accounts whose summed closing balance is zero. Only branches with
                ' CoreBankingStatus 1 other than 9999 were kept above.
                strSql = strSql & " group by b.branchcode,b.acno,a.CurrencyCode having sum(ClosingBalance) <> 0 order by b.Branchcode,b.acno "


                rsTemp = OpenDataTable(strSql, "", True)
                AddToLog("GetGeneralAverageBalRep", strSql)
                ' Returning Nothing here leaves the report unbound, and the caller must check
                ' BlnDataChk before using the result.
                If rsTemp.Rows.Count <= 0 Then
                    BlnDataChk = False : Return Nothing
                End If

                With clsCallReport.m_Report
                    .Database.Tables(0).SetDataSource(rsTemp)
                    Try
                        ' These objects are found through their area and section rather than the
                        ' top-level ReportObjects collection. mWorkingDate is appended with the
                        ' default date-to-string conversion, not the dd/MM/yyyy format used for
                        ' the range.
                        CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "General Average Balance Reprot for Date between " & Stdate.ToString("dd/MM/yyyy") & " and " & EnDate.ToString("dd/MM/yyyy") & " As On  Date " & mWorkingDate

                        CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

                        CType(clsCallReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("Text15"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mWorkingDate

                        CType(clsCallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Userid & " / " & TerminalId


                    Catch ex As Exception
                    End Try
                End With

                BlnDataChk = True
                Return clsCallReport.m_Report
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGeneralAverageBalRep", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists KYC (option 1) or voucher (option 2) print history for accounts matching the base
    ''' type, branch, account number, account type, print date and optional currency filters. The
    ''' voucher query also carries the function name through menulist_net.
    ''' </summary>
    Public Function GetKYCVoucherPrintHistoryReport(ByRef blndata As Boolean, ByVal reportOption As Int16, ByVal pCurrency As String, ByVal pBaseType As Integer, ByVal fromBrCode As Integer, ByVal ToBrCode As Integer, ByVal pFromAcType As Integer, ByVal pToAcType As Integer, ByVal stAcNo As Long, ByVal EnAcNo As Long, ByVal mfromDate As Date, ByVal mtoDate As Date, ByVal mBranchCode As Long, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sbQry As New System.Text.StringBuilder
        Dim rsRpt As New Data.DataTable
        Dim strSelect As String = ""
        Dim clsCallReport As New clsCallReport
        Dim FilterStr As String = ""
        Dim StrFromDate As String = ""
        Dim StrToDate As String = ""
        Dim strOrderBy As String = ""
        Dim reportId As Integer = 0
        Dim strReportName As String = ""
        Try
            ' Only options 1 and 2 set a report id, title and base SELECT. The filters added
            ' afterward are shared by both.
            Select Case reportOption
                Case 1
                    reportId = 13672
                    strReportName = "KYC Print History Report"
                    sbQry.Append(" select k.* ,u.alphacode ")
                    sbQry.Append(" from kycprinthistory k  left outer join users u on k.oprid = u.code  ")
                Case 2
                    reportId = 13673
                    strReportName = "Voucher Print History Report"
                    sbQry.Append(" select k.* ,u.alphacode,m.functionname ")
                    sbQry.Append(" from voucherprinthistory k  left outer join users u on k.oprid = u.code  ")
                    sbQry.Append(" left outer join menulist_net m on k.functionid = m.progid  ")
            End Select
            ' Exit Function returns Nothing without assigning blndata, so the caller's flag keeps
            ' whatever value it already had.
            If clsCallReport.GetReport(reportId, 1, True) = False Then
                Exit Function
            End If
            ' The filters go into the ON clause of an inner join, so they restrict rows just as a
            ' WHERE clause would; the print date range is inclusive.
            sbQry.Append(" inner join accounts a on k.acno = a.acno ")
            sbQry.Append(" and k.printDate between '" + GetDateStringForSQL(mfromDate, False) + "' and '" + GetDateStringForSQL(mtoDate, False) + "' ")
            sbQry.Append(" and a.basetype = " & pBaseType)
            sbQry.Append(" and a.branchcode between " & fromBrCode & " and " & ToBrCode)
            sbQry.Append(" and k.acno between " & stAcNo & " and " & EnAcNo)
            sbQry.Append(" and a.actype between " & pFromAcType & " and " & pToAcType)
            ' A blank value or "ALL" in any case means every currency. Otherwise the value is
            ' trimmed, uppercased and has quotes doubled, so " usd " matches UPPER(a.CurrencyCode)
            ' = 'USD'.
            If pCurrency.Trim() <> "" Then
                If pCurrency.Trim().ToUpper() <> "ALL" Then
                    sbQry.Append(" and UPPER(a.CurrencyCode)='" & pCurrency.Trim().ToUpper().Replace("'", "''") & "' ")
                End If
            End If
            sbQry.Append(" order by k.printdate,k.acno ")

            rsRpt = OpenDataTable(sbQry.ToString, "", True)
            AddToLog("GetKYCVoucherPrintHistoryReport", sbQry.ToString)
            If rsRpt.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If
            clsCallReport.m_Report.Database.Tables(0).SetDataSource(rsRpt)
            ' As in the other reports, a missing header object does not stop the report from being
            ' returned.
            Try
                CType(clsCallReport.m_Report.ReportDefinition.ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(clsCallReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strReportName & " From Date " & mfromDate.ToString("dd/MM/yyyy") & " To " & mtoDate.ToString("dd/MM/yyyy")
                CType(clsCallReport.m_Report.ReportDefinition.ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & " / " & terminalid
                CType(clsCallReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = " System Date :" + Today.ToString("dd/MM/yyyy") + " Time :" + TimeOfDay.ToString("HH:mm")
            Catch ex As Exception
            End Try
            blndata = True
            Return clsCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetKYCVoucherPrintHistoryReport", g_modName, True)
        Finally
            ' Runs after every return, including the empty-result path, and drops the local
            ' references to the table and report wrapper.
            rsRpt = Nothing : clsCallReport = Nothing
        End Try
    End Function

End Class
