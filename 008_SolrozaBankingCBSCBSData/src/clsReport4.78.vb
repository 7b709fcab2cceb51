' Builds Crystal report documents for a bank's transaction data by composing SQL text, loading the
' result into a DataTable with OpenDataTable and binding it to the first table of a report
' template loaded through clsCallReport. Each report method chooses its source tables from how the
' requested dates relate to the working date: current-day rows come from DailyTransactions and
' older rows from month tables or a monthly view. Each report method returns the ready
' ReportDocument and sets the ByRef blnData flag, or returns Nothing when the template is not
' found. Failures are wrapped by LANVOVEXError and rethrown. GetGLAccountnumber is a separate
' scalar lookup from accounttype.
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data
Imports System.Data.OracleClient
Imports System.Data.SqlClient

Imports Functions

Partial Public Class clsReport4
    Inherits clsCommon
    ''' <summary>
    ''' Returns the credit advice report for one account and branch over a date range. blnData is
    ''' set True whenever a report is returned, even if the query found no rows. pForHDFC only
    ''' becomes a constant FORHDFC column of 1 or 0, and UserID and TerminalId are not read.
    ''' </summary>
    Public Function GetCreditAdvice(ByRef blnData As Boolean, ByVal mFromDt As Date, ByVal mToDt As Date, _
    ByVal fromGLAcNo As Long, ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal pForHDFC As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mTable As DataTable = New DataTable
        Dim mRptCls As clsCallReport = New clsCallReport
        Dim StrSql As New System.Text.StringBuilder
        Dim mMonthName As String
        Dim mOccNoExpr As String
        Try
            If mRptCls.GetReport(ReportId.Rep_CreditAdvice, EnumClass.RptFileTypeEnum.Rpt, True) = False Then
                Return Nothing
            End If
            ' A single day equal to the working date reads Dailytransactions. Any other range
            ' reads the month table chosen from mFromDt alone, so mToDt plays no part in picking
            ' the table.
            If mFromDt = mToDt AndAlso mFromDt = mWorkingDate Then
                mMonthName = "Dailytransactions"
            Else
                mMonthName = GetTrnMonthTableName(mFromDt, True)
            End If
            ' The expression takes 7 characters starting 7 positions after the start of 'OCC No'
            ' in particulars. For example, in "OCC No 0012345" the match is at position 1, so the
            ' text is read from position 8 and gives "0012345", which is then joined to occ.OccNo.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mOccNoExpr = "substr(particulars,instr(particulars,'OCC No')+7,7)"
            Else
                mOccNoExpr = "substring(particulars,CHARINDEX('OCC No',particulars)+7,7)"
            End If
            ' When the range covers several days and ends on the working date, that day's postings
            ' are still in dailytransactions. Two legs are therefore read from it first and joined
            ' by union all to the two legs built below.
            If mFromDt <> mToDt AndAlso mToDt = mWorkingDate Then
                ' Oracle needs to_char and SQL Server needs cast as varchar so that both arms of
                ' the CASE yield text for PartyRemark.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    StrSql.Append(" select d.acno,d.amount,d.trndate,0 Commission,0 Sendcommission,case d.crdr when 2 then to_char(d.chequenumber) else d.particulars end as PartyRemark,'' Remark ,Crdr,0 OccNo,a.name," & IIf(pForHDFC, 1, 0) & " as FORHDFC,d.particulars ,0 as postage")
                Else
                    StrSql.Append(" select d.acno,d.amount,d.trndate,0 Commission,0 Sendcommission,case d.crdr when 2 then cast(d.chequenumber as varchar) else d.particulars end as PartyRemark,'' Remark ,Crdr,0 OccNo,a.name," & IIf(pForHDFC, 1, 0) & " as FORHDFC,d.particulars ,0 as postage")
                End If
                StrSql.Append(" from dailytransactions d ,accounts a ")
                ' First leg of each pair: rows that are not vouchertype 106, with Crdr 2, status
                ' 0, authorised 1 and type outside 15 and 21. Commission, remark, OccNo and
                ' postage are zero or blank, and the cheque number is shown as PartyRemark.
                StrSql.Append(" where d.acno =a.acno and  d.acno=" & fromGLAcNo & " and d.vouchertype<> 106 and D.status=0 and D.authorised=1 and D.Crdr=2 and D.type not in (15,21) ")
                StrSql.Append(" and d.trndate between '" & GetDateStringForSQL(mFromDt, False) & "' and '" & GetDateStringForSQL(mToDt, False) & "' and d.transactioncode= " & mBranchCode)
                StrSql.Append(" union all ")
                ' Second leg: vouchertype 106 rows matched to occ on account, realise date, amount
                ' and the extracted OCC number, which supply commission, remark and postage. The
                ' column order must match the other legs because they are joined by union all.
                StrSql.Append(" select D.acno,D.amount,trndate,O.Commission,O.Sendcommission,O.PartyRemark,O.Remark  ,Crdr,O.OccNo ,a.name," & IIf(pForHDFC, 1, 0) & " as FORHDFC,d.particulars ,o.postage ")
                StrSql.Append(" from accounts a,dailytransactions D inner join occ O on D.acno = O.acno and D.trndate = O.realiseDate and D.amount = O.OccAmount and " & mOccNoExpr & " = O.OccNo ")
                StrSql.Append(" where d.acno = a.acno and D.status=0 and D.authorised=1 and D.Crdr < 4 and D.type not in (15,21) ")
                StrSql.Append(" and D.acno=" & fromGLAcNo & " and D.vouchertype= 106 ")
                StrSql.Append(" and d.trndate between '" & GetDateStringForSQL(mFromDt, False) & "' and '" & GetDateStringForSQL(mToDt, False) & "' and d.transactioncode= " & mBranchCode)
                StrSql.Append(" union all ")
            End If
            ' The month-table or Dailytransactions pair is always added, so the query holds either
            ' two legs or four.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                StrSql.Append(" select d.acno,d.amount,d.trndate,0 Commission,0 Sendcommission,case d.crdr when 2 then to_char(d.chequenumber)  else d.particulars end as PartyRemark,'' Remark ,Crdr,0 OccNo ,a.name," & IIf(pForHDFC, 1, 0) & " as FORHDFC,d.particulars ,0 as postage ")
            Else
                StrSql.Append(" select d.acno,d.amount,d.trndate,0 Commission,0 Sendcommission,case d.crdr when 2 then cast(d.chequenumber as varchar) else d.particulars end as PartyRemark,'' Remark ,Crdr,0 OccNo ,a.name," & IIf(pForHDFC, 1, 0) & " as FORHDFC,d.particulars ,0 as postage ")
            End If
            StrSql.Append(" from " & mMonthName & " d, accounts a")
            StrSql.Append(" where d.acno=a.acno and  d.acno=" & fromGLAcNo & " and d.vouchertype<> 106 and D.status=0 and D.authorised=1 and D.Crdr =2 and D.type not in (15,21) ")
            StrSql.Append(" and d.trndate between '" & GetDateStringForSQL(mFromDt, False) & "' and '" & GetDateStringForSQL(mToDt, False) & "' and d.transactioncode= " & mBranchCode)
            StrSql.Append(" union all ")
            StrSql.Append(" select D.acno,D.amount,trndate,O.Commission,O.Sendcommission,O.PartyRemark,O.Remark  ,Crdr,O.OccNo ,a.name," & IIf(pForHDFC, 1, 0) & " as FORHDFC,d.particulars ,o.postage")
            StrSql.Append(" from accounts a, " & mMonthName & " D inner join occ O on D.acno = O.acno and D.trndate = O.realiseDate  and D.amount = O.OccAmount and " & mOccNoExpr & " = O.OccNo ")
            StrSql.Append(" where d.acno = a.acno and  D.status=0 and D.authorised=1 and D.Crdr < 4 and D.type not in (15,21) ")
            StrSql.Append(" and D.acno=" & fromGLAcNo & " and D.vouchertype= 106 ")
            StrSql.Append(" and d.trndate between '" & GetDateStringForSQL(mFromDt, False) & "' and '" & GetDateStringForSQL(mToDt, False) & "' and d.transactioncode= " & mBranchCode)
            AddToLog("GetCreditAdvice", StrSql.ToString)
            mTable = OpenDataTable(StrSql.ToString, "", True)
            ' Only the first table of the template is bound, so every column the report uses must
            ' come from this single union.
            mRptCls.m_Report.Database.Tables(0).SetDataSource((mTable))
            ' The branch label is set in its own Try so that a template without txtBranchName
            ' still returns the report.
            Try
                CType(mRptCls.m_Report.ReportDefinition.ReportObjects("txtBranchName"), TextObject).Text = gBranchName & " Branch"
            Catch ex As Exception
            End Try
            blnData = True
            Return mRptCls.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCreditAdvice", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns clearing slip bookings for one transaction date, an inclusive account range and an
    ''' inclusive batch range. Only slips whose clearing transaction is authorised with status 0 are
    ''' kept. pRptType, TerminalId and the other unused parameters do not affect the query.
    ''' </summary>
    Public Function GetSlipBookingTransData(ByRef blnData As Boolean, ByVal iTrnDate As Date, ByVal sAcNo As Long, ByVal eAcNo As Long, _
        ByVal sBatchNo As Long, ByVal eBatchNo As Long, ByVal iWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer, _
        ByVal pRptType As Short) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim StrSql As New System.Text.StringBuilder
        Dim mTable As DataTable
        Try
            StrSql.Append(" select CS.Auto,CS.BatchAuto,CS.ACno,CS.SlipAmount,CS.TotalCheques,CS.Amount,CS.ChequeNumber,CS.Particulars,A.Name ")
            StrSql.Append(" from ClearingSlipBooking CS inner join clearingtransactions CT on  ")
            ' The date and range filters sit in the ON clause of the inner join, which for an
            ' inner join keeps the same rows as a WHERE clause. If sAcNo is greater than eAcNo, no
            ' rows match.
            StrSql.Append(" CS.TrnDate='" & GetDateStringForSQL(iTrnDate, False) & "' and CS.AcNo Between " & sAcNo & " And " & eAcNo)
            StrSql.Append(" and CS.BatchAuto Between " & sBatchNo & " And " & eBatchNo)
            ' A slip is linked to its clearing transaction by branch, account, clgauto equal to
            ' CT.Auto, and the same transaction date.
            StrSql.Append(" and CS.branchcode= CT.BranchCode and CS.ACNo = CT.ACNo and CS.clgauto = CT.Auto ")
            StrSql.Append(" and CT.Status = 0 and CT.Authorised=1 ")
            StrSql.Append(" and CS.TrnDate = CT.TrnDate ")
            StrSql.Append(" inner join accounts a on CS.ACno = A.acno ")
            ' Rows are ordered by account, then batch, then slip entry, so the report lists them
            ' in that sequence.
            StrSql.Append(" Order By CS.AcNo,CS.BatchAuto,CS.Auto ")

            mTable = OpenDataTable(StrSql.ToString, "", True)
            ' An empty result returns before any template is loaded, so no report object is
            ' created in that case.
            If mTable.Rows.Count <= 0 Then
                blnData = False
                Return Nothing
            End If
            With Me
                Dim objReportClass As New clsCallReport
                If objReportClass.GetReport(ReportId.Rep_SlipBookingData, EnumClass.RptFileTypeEnum.Rpt, True) Then
                    objReportClass.m_Report.Database.Tables(0).SetDataSource((mTable))
                    Dim txtEName As TextObject
                    ' All three heading objects share one Try. If one object is missing, the ones
                    ' after it are left unset, but the report is still returned.
                    Try
                        txtEName = objReportClass.m_Report.ReportDefinition.ReportObjects("txtBankName")
                        txtEName.Text = gStrRepHeader
                        Dim txtTitle As TextObject
                        txtTitle = objReportClass.m_Report.ReportDefinition.ReportObjects("txtTitle")
                        txtTitle.Text = "Slip Booking Transactions For AcNo between " & sAcNo & " and " & eAcNo & " , Trn Date " & iTrnDate.ToString("dd/MM/yyyy")
                        Dim txtSysdate As TextObject
                        txtSysdate = objReportClass.m_Report.ReportDefinition.ReportObjects("txtSysDate")
                        ' The footer is the user id followed directly by the working date in
                        ' dd/MM/yyyy form, with nothing between them.
                        txtSysdate.Text = Userid & iWorkingDate.ToString("dd/MM/yyyy")
                    Catch ex As Exception
                    End Try
                    blnData = True
                    Return objReportClass.m_Report
                Else
                    blnData = False
                    Return Nothing
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSlipBookingTransData", g_modName, True)
        Finally
            StrSql = Nothing
            mTable = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns transactions for one branch, account-type range and date range that carry a non-zero
    ''' cheque number in trnspl, matched by t.auto = trnno on the same date. When the template is
    ''' missing, strError is set and Nothing is returned.
    ''' </summary>
    Public Function GetMofGlobalChequeReport(ByRef blnData As Boolean, ByVal pBranchCode As Integer, ByVal pWorkingDate As Date, ByVal pCurrencyCode As String, _
    ByVal pFromAcType As Integer, ByVal pToAcType As Integer, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim StrSql As New System.Text.StringBuilder
        Dim mTable As DataTable
        Dim mTableNames As String = ""
        Dim mRptCls As New clsCallReport
        Dim strCriteria As String = ""
        Try
            If mRptCls.GetReport(ReportId.Rep_MofGlobalchqReport, EnumClass.RptFileTypeEnum.Rpt, True) = False Then
                strError = "Report Not Found"
                blnData = False
                Return Nothing
            End If
            ' The currency filter compares uppercase values and doubles any quote in the code, so
            ' a mixed-case argument still matches.
            If pCurrencyCode <> "" Then
                strCriteria = " and UPPER(a.CurrencyCode)='" & pCurrencyCode.ToUpper().Trim().Replace("'", "''") & "'"
            End If
            ' The historical leg runs only when the range starts before the working date. If both
            ' dates fall in the same month and year, it reads a single table named Trn plus the
            ' month name plus the year. Otherwise, such as a range from January into February, it
            ' reads MonthlyTrnView. The full date range is still applied as a filter.
            If pFromDate < pWorkingDate Then
                If pFromDate.Month = pToDate.Month AndAlso pFromDate.Year = pToDate.Year Then
                    mTableNames = "Trn" & GetMonthName(pFromDate.Month, True) & pFromDate.Year
                Else
                    mTableNames = "MonthlyTrnView"
                End If
                StrSql.Append("select TR.chequeno MOFGLOBALCHEQUE,t.Auto,t.TrnDate,t.AcNo,t.Amount,t.Scrollid,a.name,a.actype,a.currencycode,at.AlphaCode from " & mTableNames & " t " & _
                    " inner join accounts a on t.acno =a.acno " & _
             " inner join accounttype at on at.code =a.actype and at.currencycode=a.currencycode " & _
             " inner join trnspl tr on t.auto=tr.trnno " & _
             " where tr.trndate=t.trndate and  t.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & _
             GetDateStringForSQL(pToDate, False) & "' and t.branchCode=" & pBranchCode & _
             "  and  (t.status = 0 or t.status is null) and t.authorised=1  and (TR.chequeno is not null and TR.chequeno<>0) " & _
             " " & strCriteria & "" & _
              " and A.actype between " & pFromAcType & " and " & pToAcType & " ")
            End If
            ' The current-day leg runs when the range reaches the working date. Union all is added
            ' only if the historical leg was already written.
            If pToDate >= pWorkingDate Then
                If pFromDate < pWorkingDate Then
                    StrSql.Append(" Union all ")
                End If
                StrSql.Append(" select TR.chequeno MOFGLOBALCHEQUE,t.Auto,t.TrnDate,t.AcNo,t.Amount,t.Scrollid,a.name,a.actype,a.currencycode,at.AlphaCode from DailyTransactions t " & _
                    " inner join accounts a on t.acno =a.acno " & _
             " inner join accounttype at on at.code =a.actype and at.currencycode=a.currencycode " & _
             " inner join trnspl tr on t.auto=tr.trnno " & _
             " where tr.trndate=t.trndate " & _
             " and t.trndate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' and t.branchCode=" & pBranchCode & _
             "  and  (t.status = 0 or t.status is null) and t.authorised=1  and (TR.chequeno is not null and TR.chequeno<>0) " & _
             " " & strCriteria & "" & _
              " and A.actype between " & pFromAcType & " and " & pToAcType & " ")
            End If
            ' The ORDER BY comes after the last leg, so it sorts the combined rows by date and
            ' then cheque number.
            StrSql.Append(" Order by t.Trndate,TR.chequeno ")
            AddToLog("GetCapitalIssue", StrSql.ToString)
            mTable = OpenDataTable(StrSql.ToString, "", True)


            ' With no rows, the loaded template is closed and disposed here because the caller
            ' receives nothing to release.
            If mTable.Rows.Count = 0 Then
                blnData = False
                mRptCls.m_Report.Close()
                mRptCls.m_Report.Dispose()
                Return Nothing
            End If

            mRptCls.m_Report.Database.Tables(0).SetDataSource((mTable))
            strCriteria = " From Type " & pFromAcType & " to " & pToAcType
            If pCurrencyCode <> "" Then
                strCriteria = strCriteria & " (Currency " & pCurrencyCode & ")"
            Else
                strCriteria = strCriteria & " (All Currency) "
            End If
            Try
                ' Dates are formatted with usCulture so the '/' separator does not change with the
                ' thread's culture.
                CType(mRptCls.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = " MOF Global Cheque Report From Date " & pFromDate.ToString("dd/MM/yyyy", usCulture) & "  To " & pToDate.ToString("dd/MM/yyyy", usCulture)

                CType(mRptCls.m_Report.ReportDefinition.ReportObjects("txtBank"), TextObject).Text = gStrRepHeader
                CType(mRptCls.m_Report.ReportDefinition.ReportObjects("txtUser"), TextObject).Text = userid & " / " & terminalid
                ' The system date and time come from the local clock, not from pWorkingDate.
                CType(mRptCls.m_Report.ReportDefinition.ReportObjects("txtSysDate"), TextObject).Text = "System Date" & Now.ToString("dd/MM/yyyy", usCulture) & " Time " & TimeOfDay.ToString("HH:mm")
            Catch ex As Exception
            End Try

            blnData = True
            Return mRptCls.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMofGlobalChequeReport", g_modName, True)
        Finally
            ' This Finally block runs on every exit, including the early returns, and clears the
            ' query text and disposes the DataTable.
            If StrSql IsNot Nothing Then
                StrSql.Length = 0
                StrSql = Nothing
            End If
            If mTable IsNot Nothing Then
                mTable.Rows.Clear()
                mTable.Clear()
                mTable.Dispose()
                mTable = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Looks up the GL account number for an account type code and returns it as a Double.
    ''' </summary>
    Public Function GetGLAccountnumber(mAcType As Integer) As Double

        Dim mSql As String
        Dim mDba As Object

        Try
            mSql = "select glaccountnumber from accounttype where code = " & mAcType

            mDba = ExecuteScalar(mSql, True)

            ' A missing row or a NULL column both map to 0, so the caller cannot tell them apart
            ' from a stored 0.
            If IsNothing(mDba) OrElse IsDBNull(mDba) Then
                Return 0
            Else
                Return CDbl(mDba)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGLAccountnumber", g_modName, True)
        Finally
            mDba = Nothing
        End Try
    End Function
End Class
