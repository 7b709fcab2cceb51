' Builds the Crystal Reports document for credit clearing slips, covering booked, cleared or
' posted transactions. On SQL Server, when DataCommon reports that a stored procedure should be
' used, all work goes to GetSlipClgBooking_SP. Otherwise it loads report template 46 and builds a
' detail query by joining filter strings together. It derives a per-account-type summary query
' from that detail query by exact text replacement. It then binds both result tables to the main
' report and its subreports. The shared report object lives in clsReport.m_Report, so GetReport
' must succeed before any heading text or data source is set.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class clsReport5
    Inherits clsCommon


    ''' <summary>
    ''' Returns the filled report, or Nothing when the template fails to load or no rows match.
    ''' blndata is set to False on a template failure and to True only when rows are bound; with no
    ''' rows it keeps the caller's value.
    ''' </summary>
    Public Function GetSlipClgBooking(ByRef blndata As Boolean, ByVal Fromuser As Integer, ByVal touser As Integer, ByVal Fusernm As String, ByVal Tousernm As String,
           ByVal TrnType As Integer, ByVal DeptStatus As Integer,
           ByVal DeptSelection As Integer, ByVal DeptVal As Integer, ByVal DeptName As String, ByVal pFromCurrency As String,
           ByVal pToCurrency As String, ByVal mSacno As Double, ByVal mEacno As Double, ByVal mSAmt As Double, ByVal mEAmt As Double,
           ByVal mClgTypeCond As String, ByVal mintClgType As Short,
           ByVal mMonthly As Boolean, ByVal BookingCreditNormal As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer,
           ByRef mDateStr As String, ByVal mAccountwise As Short,
           ByVal mSRec As Double, ByVal mERec As Double, ByVal mSMonth As Object,
           ByVal mEMonth As Object, ByVal mSelType As Short,
              ByVal mTerminal As Short,
           ByVal mDetail As Short, ByVal Userid As String, ByVal TerminalId As Integer, Optional byval mblnBnkWiseTotal as Boolean = False, Optional byval mblnAcWise as boolean = false, optional byval mblnTrnTypeWise as boolean = false, optional byval mblnBankWise as boolean = false, Optional ByVal pDayEB As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mClgtypestr As String = ""
        Dim mfleStatus As Boolean
        Dim mReportTitle As String
        Dim mReport As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mCityCode As Integer
        Dim mBankNature As Short
        Dim mfromCurr, mToCurr As String
        Dim FCurrCode As String = ""
        Dim CollReasontionDate, mPresentationdate As Date
        Dim dtSummary, dtmain As New System.Data.DataTable
        Dim mhead As String
        Dim Main_Query As New StringBuilder
        Dim ClgTypeHead As String
        Dim ClgTypeCodeForMCC As String
        Dim Mactypecond, Macno, SubQueryString, Minorcond, pMCC, pRecCond As String
        Dim mclhead As String = ""
        Dim mClgTypeCodeAllowed As String = "", mClgTypeCode As String = ""
        Dim TransactionNumber As Integer
        Dim strQuery As String
        Dim strMainQuery As String = ""
        Dim mClgTypeCondAC As String = ""

        Dim clsReport As clsCallReport = New clsCallReport
        Dim clssql As New clsSqlServer
        'SQL Server Change
        Dim spblnData As Boolean = False
        'SQL Server Change End
        'SQL Server Change
        Dim objparaBank As New dBankParameters
        Dim objbranch As New dBranchMaster
        'SQL Server Change End

        Dim mClgTypeCodeToCheck As String
        ' Keeps the raw clearing-type list, such as "(3)", before mClgTypeCond is rewritten into
        ' an SQL fragment; the presentation-date check further down needs the raw form.
        mClgTypeCodeToCheck = mClgTypeCond

        Try

            'SQL Server Change
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                Dim objClg As New DataCommon
                ' When the stored-procedure path applies, the function returns here, and none of
                ' the query building below runs.
                spblnData = objClg.ExecuteByStoredProcedure(StoredProcedureType.GetSlipClgBooking)
                objClg = Nothing
                If spblnData Then
                    Return GetSlipClgBooking_SP(blndata, Fromuser, touser, Fusernm, Tousernm, TrnType, DeptStatus, DeptSelection, DeptVal, DeptName, pFromCurrency, pToCurrency, mSacno, mEacno, mSAmt, mEAmt, mClgTypeCond, mintClgType, mMonthly, BookingCreditNormal, mWorkingDate, mBranchCode, mDateStr, mAccountwise, mSRec, mERec, mSMonth, mEMonth, mSelType, mTerminal, mDetail, Userid, TerminalId, mblnBnkWiseTotal, mblnAcWise, mblnTrnTypeWise, mblnBankWise, pDayEB)
                End If
            End If
            'SQL Server Change End
            If UCase(pFromCurrency) <> "ALL" Or UCase(pToCurrency) <> "ALL" Then
                ' If either bound is not ALL, a case-insensitive range filter is built; for
                ' example, "inr" to "usd" becomes between 'INR' and 'USD'. Otherwise the condition
                ' is always true, so it can still follow the " and " added later without breaking
                ' the SQL.
                FCurrCode = " UPPER(t.Currencycode) between '" & pFromCurrency.ToUpper.Trim & "' and '" & pToCurrency.ToUpper.Trim & "'"
            Else
                FCurrCode = " Upper(t.CurrencyCode) = Upper(t.CurrencyCode) "
            End If

            ' Loads template 46 into clsReport.m_Report; every later heading and data-source
            ' assignment depends on this.
            If clsReport.GetReport(46, RptFileTypeEnum.CRPrintingFile, True) = False Then
                blndata = False
                Return Nothing
            Else
                mClgTypeCodeAllowed = mClgTypeCond
                ' A non-empty list filters on t.type when BookingCreditNormal is 2 and on
                ' t.clgtype otherwise. ClgTypeCodeForMCC keeps the padded raw list for the posted
                ' case and for the heading.
                If mClgTypeCond <> "" Then
                    ClgTypeCodeForMCC = "  " & mClgTypeCond & " "
                    If BookingCreditNormal <> 2 Then
                        mClgTypeCond = " and t.clgtype in " & mClgTypeCond
                    Else
                        mClgTypeCond = " and t.type in " & mClgTypeCond & ""
                    End If
                End If

                ' The branch's city code, or 0 when it is null, limits clearing banks to that city
                ' in the main query.
                mCityCode = ExecuteScalar("select " & GetIsNullForSQL() & "(citycode,0) from branchmaster where code=" & mBranchCode, True)

                'Collection
                Main_Query.Length = 0

                ' SummaryDetail and ACTrn come back as constant columns taken from mDetail and
                ' mAccountwise. The left joins keep transactions that have no slip booking, inward
                ' return or multiple-credit row. The select list and from clause must stay
                ' character-for-character equal to the literals in the summary replacements below,
                ' or those replacements silently do nothing.
                Main_Query.Append(" select " & mDetail & " as SummaryDetail," &
                        mAccountwise &
                        " as ACTrn, t.auto,c.BatchAuto,t.BranchCode,t.acno,t.acno as macno,at.alphacode mactype,t.Amount as SlipAmount,t.chequeNumber as Totalcheques ,  t.Type as trnType ,t.clgType,t.Amount,t.BankCode,t.ClgBranch,t.ClgBranch branch,t.ChequeAlpha,t.ChequeNumber,t.ChequeDate,  t.Particulars,t.DrawerName,1 as isposted,t.TrnDate,t.Auto,0 as dailyAuto,'' as DailyTrnDate,  b.name as BankName,b.name cname,cb.name as BranchName,cb.name bname,(select Name from Accounts where acno = t.acno) as Name,c.otherbranchcode as ctrbrcode,ctb.branchname as ctrbrname  , rr.reasonhead  ,t.CurrencyCode,t.actype,t.actype as atype,t.entrynode ," & GetIsNullForSQL() & "(h.creditsingleslip,'') as creditsingleslip , h.creditvoucherrefer,t.clgtype as type,t.creditmultiindicator," & GetIsNullForSQL() & "(h.amount,0) as MultiCrAmt,0 DepartmentStatus,0 as DepartmentSelection,0 as DeptCode,' ' as DeptName,tt.name as tname,c.slipamount TotAmount  " &
                        "from Clearingtransactions t  left outer join InwardReturn I on t.trndate=I.TrnDate and t.ValueAuto=I.DailyAuto and t.branchcode=I.BranchCode left outer join clearingslipbooking c on t.acno = c.acno and t.trndate = c.trndate and t.auto = c.clgauto left outer join  returnreason rr on I.Reason1 = rr.Code and rr.langid='en-US' left outer join controllingbranchmaster ctb on  c.otherbranchcode=ctb.branchcode LEFT OUTER JOIN trnclgmultiplecredit h ON t.auto=h.auto AND t.trndate=h.trndate AND t.branchcode=h.branchcode , clearingbranches cb,clearingbanks b,accounts a, accounttype at,transactiontype tt  " &
                        "where t.acno = a.acno and at.currencyCode = a.CurrencyCode and  at.code = a.actype and tt.code = t.type and cb.bankcode = b.code and cb.citycode = b.citycode and t.clgbranch = cb.code   and (t.bankcode = b.code ) and " & GetIsNullForSQL() & "(b.citycode,0)=" & mCityCode)

                mhead = "Credit Clearing "

                ' Limits rows to types 1 to 25. The exact text "t.type<26" is rewritten to
                ' "t.type<27" for TrnType 2, so it must not be reformatted.
                mclhead = mclhead & " and t.type<26  and t.type>0 "

                ' Filters on currency amount, batch range and account range, and keeps credits
                ' only (crdr=2). A null batchAuto passes the batch range, so transactions without
                ' a slip booking still appear.
                mclhead = mclhead & " and t.CurrencyAmount>=" & mSAmt & " and t.Currencyamount<=" & mEAmt & " and ( c.batchAuto>=" & mSRec & " and c.batchAuto<=" & mERec & "  or c.batchAuto is null ) and t.acno>=" & mSacno & " and t.acno <=" & mEacno & " and t.crdr=2 "

                ' Filters by terminal only below HOBRANCHCODE; the value HOBRANCHCODE itself means
                ' all terminals, matching the heading text further down.
                If mTerminal < HOBRANCHCODE Then
                    mclhead = mclhead & " and t.entrynode=" & mTerminal
                End If


                ' BookingCreditNormal picks the status: 3 gives status 3 and 1 gives status 0,
                ' both limited to the mSMonth to mEMonth date range; 2 gives status 2 with no date
                ' limit. For 2, the clearing-type list is applied here on t.ClgType, because the
                ' prepared mClgTypeCond is appended only for 1 and 3.
                If BookingCreditNormal = 3 Then
                    'Clearing
                    mhead = mhead & " (Clearing) "

                    'Maintable
                    mclhead = mclhead & " and " & GetIsNullForSQL() & "(t.status,0)=3 and t.trndate >='" & GetDateStringForSQL(CDate(mSMonth), False) & "' and  t.trndate<='" & GetDateStringForSQL(CDate(mEMonth), False) & "'"

                ElseIf BookingCreditNormal = 1 Then
                    'booking
                    mhead = mhead & " (Booking) "

                    'Maintable
                    mclhead = mclhead & "and " & GetIsNullForSQL() & "(t.status,0)=0 and t.trndate >='" & GetDateStringForSQL(CDate(mSMonth), False) & "' and  t.trndate<='" & GetDateStringForSQL(CDate(mEMonth), False) & "'"

                ElseIf BookingCreditNormal = 2 Then
                    'normal
                    mhead = mhead & " (Normal-Posted) "

                    'maintable
                    mclhead = mclhead & " and " & GetIsNullForSQL() & "(t.status,0)=2 "
                    If ClgTypeCodeForMCC <> "" Then
                        mclhead = mclhead & " and t.ClgType in " & ClgTypeCodeForMCC & "  "
                    End If
                End If

                ' Values outside 1 to 6 add no clearing name to the heading.
                Select Case mintClgType
                    Case 1
                        mhead = mhead & ("Normal Clearing")
                    Case 2
                        mhead = mhead & ("Second Clearing")
                    Case 3
                        mhead = mhead & ("High Value Clearing")
                    Case 4
                        mhead = mhead & ("Instrument Clearing")
                    Case 5
                        mhead = mhead & ("Special Clearing")
                    Case 6
                        mhead = mhead & ("Return Clearing")
                End Select

                mhead = mhead & (" As on Date ") & mWorkingDate & (" For Account Between ") & mSacno & (" And ") & mEacno


                ' Head office sees all branches; any other branch sees only its own rows.
                If mBranchCode <> HOBRANCHCODE Then
                    mclhead = mclhead & " and t.branchcode = " & mBranchCode
                End If

                ' mSelType 0 means every transaction type allowed by the range above.
                If mSelType <> 0 Then
                    mclhead = mclhead & " and t.type=" & mSelType
                End If
                mclhead = mclhead & " and t.authorised = 1 "
                mclhead = mclhead & " and " & FCurrCode


                ' The shared condition block is appended once here; later appends only repeat or
                ' add AND conditions.
                Main_Query.Append(mclhead)


                ' For booking and clearing, the clearing-type condition is added. With mMonthly
                ' the condition block is repeated after it. Within this branch the inner test is
                ' always true, so the clearing-type condition appears twice. Repeated AND
                ' conditions do not change which rows match. When mClgTypeCond is empty, nothing
                ' is added.
                If BookingCreditNormal = 1 Or BookingCreditNormal = 3 Then
                    If mMonthly = True Then
                        Main_Query.Append(mClgTypeCond & mclhead)
                    Else
                        Main_Query.Append(mClgTypeCond & " ")
                    End If

                    If BookingCreditNormal <> 2 Then
                        Main_Query.Append(mClgTypeCond & " ")
                    End If
                End If

                mhead = mhead & " And Date Selected is " & mDateStr

                If mTerminal = HOBRANCHCODE Then
                    mhead = mhead & ", For All Terminals"
                Else
                    mhead = mhead & ", For Terminal No: " & mTerminal
                End If

                ' Only single-code lists get a name; a list such as "(1,2)" is labelled ALL.
                If ClgTypeCodeForMCC <> "" Then
                    If ClgTypeCodeForMCC.ToString.Trim = "(1)" Then
                        ClgTypeHead = "Normal"
                    ElseIf ClgTypeCodeForMCC.ToString.Trim = "(2)" Then
                        ClgTypeHead = "Second Clearing"
                    ElseIf ClgTypeCodeForMCC.ToString.Trim = "(3)" Then
                        ClgTypeHead = "High Value"
                    ElseIf ClgTypeCodeForMCC.ToString.Trim = "(4)" Then
                        ClgTypeHead = "Instrument"
                    ElseIf ClgTypeCodeForMCC.ToString.Trim = "(5)" Then
                        ClgTypeHead = "Special"
                    ElseIf ClgTypeCodeForMCC.ToString.Trim = "(6)" Then
                        ClgTypeHead = "Return"
                    Else
                        ClgTypeHead = "ALL"
                    End If
                    mhead = mhead & " Clearing Type: " & ClgTypeHead
                End If


                ' For bank nature 10, the heading shows a presentation date. A list of exactly
                ' "(3)" uses the working date; any other list uses the branch's stored
                ' presentation date.
                mBankNature = objparaBank.GetBankNature

                If mBankNature = 10 Then
                    CollReasontionDate = objbranch.GetPresentationDate(mBranchCode)
                    If mClgTypeCodeToCheck = "(3)" Then
                        mhead = mhead & " , Clearing Presentation Date: " & mWorkingDate.ToString("dd/MM/yyyy")
                    Else
                        mhead = mhead & " , Clearing Presentation Date: " & CollReasontionDate.ToString("dd/MM/yyyy")
                    End If
                End If

                ' StringBuilder.Replace changes every copy of "t.type<26", including the repeated
                ' condition blocks. It runs before the history copy is made, so the union half is
                ' widened as well. pDayEB 0 adds no VoucherTakenFrom filter.
                If TrnType = 2 Then
                    Main_Query = Main_Query.Replace("t.type<26", "t.type<27")
                    If pDayEB = 1 Then
                        Main_Query.Append(" and t.VoucherTakenFrom = 195 ")
                    ElseIf pDayEB = 2 Then
                        Main_Query.Append(" and t.VoucherTakenFrom in (191,192 ) ")
                    End If
                End If

                ' Errors from text objects missing in the template are ignored, so the report
                ' still renders without these headings.
                Try
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtBrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mhead
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Sys Dt:" & Today.ToString("dd/MM/yyyy") & " - " & TimeOfDay.ToString("HH:mm")
                    CType(clsReport.m_Report.ReportDefinition.ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & Userid & "/" & TerminalId
                Catch ex As Exception
                End Try

                ' Copied before the Union and the order by, so the summary reads only
                ' Clearingtransactions and never the history table.
                Dim tempstrquery As New StringBuilder
                tempstrquery.Length = 0
                tempstrquery.Append(Main_Query.ToString())

                If BookingCreditNormal = 3 Then
                    'History
                    Dim tempstrQuery2 As New StringBuilder
                    tempstrQuery2.Length = 0
                    tempstrQuery2.Append(Main_Query.ToString())
                    ' The history half repeats every condition against ClearingTrnHistory. UNION
                    ' removes rows that are identical across the two halves.
                    tempstrQuery2 = tempstrQuery2.Replace("Clearingtransactions", "ClearingTrnHistory")

                    Main_Query.Append(" Union " & tempstrQuery2.ToString)
                End If

                ' DB2 gets unqualified order-by names, and other databases get t./c.-qualified
                ' names. The copy for the summary always gets the qualified text, because that
                ' exact text is the marker replaced below.
                If mAccountwise = 1 Then
                    If DBType = DataBaseTypeEnum.DB2 Then
                        Main_Query.Append("order by acno,CurrencyCode,actype")
                    Else
                        Main_Query.Append("order by t.acno,t.CurrencyCode,t.actype")
                    End If
                    tempstrquery.Append("order by t.acno,t.CurrencyCode,t.actype")
                Else
                    If DBType = DataBaseTypeEnum.DB2 Then
                        Main_Query.Append("order by batchAuto,CurrencyCode,actype,entrynode")
                    Else
                        Main_Query.Append("order by c.batchAuto,t.CurrencyCode,t.actype,t.entrynode")
                    End If

                    tempstrquery.Append("order by c.batchAuto,t.CurrencyCode,t.actype,t.entrynode")
                End If

                dtmain = OpenDataTable(Main_Query.ToString, "", True)

                'Summary
                strQuery = tempstrquery.ToString

                ' The whole detail column list is swapped for per-account-type aggregates. For
                ' example, three vouchers of 100, 250 and 50 under one account type give a single
                ' row with NoofVoucher 3 and Amount 400.
                strQuery = Replace(strQuery, "t.auto,c.BatchAuto,t.BranchCode,t.acno,t.acno as macno,at.alphacode mactype,t.Amount as SlipAmount,t.chequeNumber as Totalcheques ,  t.Type as trnType ,t.clgType,t.Amount,t.BankCode,t.ClgBranch,t.ClgBranch branch,t.ChequeAlpha,t.ChequeNumber,t.ChequeDate,  t.Particulars,t.DrawerName,1 as isposted,t.TrnDate,t.Auto,0 as dailyAuto,'' as DailyTrnDate,  b.name as BankName,b.name cname,cb.name as BranchName,cb.name bname,(select Name from Accounts where acno = t.acno) as Name,c.otherbranchcode as ctrbrcode,ctb.branchname as ctrbrname  , rr.reasonhead  ,t.CurrencyCode,t.actype,t.actype as atype,t.entrynode ," & GetIsNullForSQL() & "(h.creditsingleslip,'') as creditsingleslip , h.creditvoucherrefer,t.clgtype as type,t.creditmultiindicator," & GetIsNullForSQL() & "(h.amount,0) as MultiCrAmt,0 DepartmentStatus,0 as DepartmentSelection,0 as DeptCode,' ' as DeptName,tt.name as tname,c.slipamount TotAmount ", "at.Code,at.AlphaCode , Count(t.Auto) as NoofVoucher, Sum(t.Amount) as Amount")
                ' The summary from clause drops the InwardReturn and returnreason joins, which the
                ' aggregate columns do not use, and keeps the joins that the filters need.
                strQuery = Replace(strQuery, "from Clearingtransactions t  left outer join InwardReturn I on t.trndate=I.TrnDate and t.ValueAuto=I.DailyAuto and t.branchcode=I.BranchCode left outer join clearingslipbooking c on t.acno = c.acno and t.trndate = c.trndate and t.auto = c.clgauto left outer join  returnreason rr on I.Reason1 = rr.Code and rr.langid='en-US' left outer join controllingbranchmaster ctb on  c.otherbranchcode=ctb.branchcode LEFT OUTER JOIN trnclgmultiplecredit h ON t.auto=h.auto AND t.trndate=h.trndate AND t.branchcode=h.branchcode , clearingbranches cb,clearingbanks b,accounts a, accounttype at,transactiontype tt ", " from Clearingtransactions t   left outer join clearingslipbooking c on " & "   t.acno = c.acno and t.trndate = c.trndate and t.auto = c.clgauto left outer join controllingbranchmaster ctb on  c.otherbranchcode=ctb.branchcode LEFT OUTER JOIN trnclgmultiplecredit h ON t.auto=h.auto AND t.trndate=h.trndate AND t.branchcode=h.branchcode " & ",clearingbranches cb,clearingbanks b ,AccountType at ,Accounts a,transactiontype tt ")

                ' The order-by marker turns into the final join conditions plus GROUP BY. This
                ' works only because the marker is the last text in the query, after every WHERE
                ' condition.
                If mAccountwise = 1 Then
                    strQuery = Replace(strQuery, "order by t.acno,t.CurrencyCode,t.actype", " and a.actype = at.code and a.acno = t.acno Group by At.Code,At.AlphaCode")
                Else
                    strQuery = Replace(strQuery, "order by c.batchAuto,t.CurrencyCode,t.actype,t.entrynode", " and a.actype = at.code and a.acno = t.acno  Group by At.Code,At.AlphaCode")
                End If
                dtSummary = OpenDataTable(strQuery, "", True)

                ' The main query is logged under the name GetCreditClearing.
                AddToLog("GetCreditClearing", Main_Query.ToString)

                ' Subreports bind only when detail rows exist. The two detail subreports share
                ' dtmain, and a missing subreport name is ignored without failing the report.
                If dtmain.Rows.Count > 0 Then
                    Try
                        clsReport.m_Report.Subreports("SlipBookingSummary").Database.Tables(0).SetDataSource(dtSummary)
                    Catch ex As Exception

                    End Try

                    Try
                        clsReport.m_Report.Subreports("AccountSummaryA4").Database.Tables(0).SetDataSource(dtmain)
                        clsReport.m_Report.Subreports("RecordwiseSummaryA4").Database.Tables(0).SetDataSource(dtmain)
                    Catch ex As Exception

                    End Try
                    clsReport.m_Report.Database.Tables(0).SetDataSource(dtmain)

                    GetSlipClgBooking = clsReport.m_Report
                    blndata = True
                Else
                    ' With no rows, Nothing is returned and blndata keeps whatever value the
                    ' caller passed in.
                    GetSlipClgBooking = Nothing
                End If
            End If
        Catch ex As Exception
            ' Every failure, including a failure inside the stored-procedure path, is rethrown
            ' wrapped under the name GetCreditClearing.
            Throw LANVOVEXError(ex, "GetCreditClearing", g_modName, True)
        Finally
            ' Both tables are cleared and disposed on every path, including after they have been
            ' bound to the report.
            If Not IsNothing(dtmain) Then
                dtmain.Clear()
                dtmain.Dispose()
                dtmain = Nothing
            End If

            If Not IsNothing(dtSummary) Then
                dtSummary.Clear()
                dtSummary.Dispose()
                dtSummary = Nothing
            End If
        End Try
    End Function

End Class
