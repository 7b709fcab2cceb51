' Builds Crystal Reports documents for two branch reports, a listing of DD remittances and a list
' of pending CPCS bills, and looks up one account name. Each report method follows the same path.
' It loads a report template by numeric id through clsCallReport.GetReport, then assembles Oracle
' SQL text with the caller's filters concatenated in, logs it, and runs it through OpenDataTable.
' It then binds the resulting DataTable to the report's first table, fills page-header text
' objects, and sets the ByRef blnData flag before returning the ReportDocument. Exceptions are
' rethrown through LANVOVEXError with g_modName, so callers receive that wrapped exception.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports VB = Microsoft.VisualBasic

Partial Public Class clsReport3
    Inherits clsCommon

    ''' <summary>
    ''' Returns the loaded report 9159 bound to DD remittance rows, or Nothing when the template
    ''' cannot be loaded or the query returns no rows. The join table depends on how FromDate and
    ''' ToDate relate to mworkingdate: Dailytransactions, a single month table, MonthlyTransactions,
    ''' or a union of one of these with Dailytransactions.
    ''' </summary>
    Public Function GetDraftSBMDtl(ByRef blnData As Boolean, _
        ByVal FromDate As Date, ByVal ToDate As Date, _
        ByVal FromACNo As Double, ByVal ToACNo As Double, ByVal Fromacname As String, ByVal toacname As String, ByVal Comm As Short, _
        ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, _
        Optional ByVal pFDDNo As Integer = 0, Optional ByVal pTDDNo As Integer = 0) As ReportDocument
        Dim dt As New DataTable
        Dim CallReport As New clsCallReport
        Dim sDDCode As String
        Dim SQ As String
        Dim DDType As Integer
        Dim TableName As String
        Dim MonYr As String
        Dim arrFrom, arrTo As Object
        Dim lFromMonth, lFromyear, lToMonth, lToYr As String

        Try
            ' All query building happens only after the template loads, because the header text
            ' object written below lives in CallReport.m_Report.
            If CallReport.GetReport(9159, Enums.EnumClass.RptFileTypeEnum.rptDReport, True) Then
                ' When both ends equal the working date, only Dailytransactions is read, and the
                ' month parts below are never computed.
                If FromDate = mworkingdate And ToDate = mworkingdate Then
                    TableName = "Dailytransactions"
                    DDType = 1
                Else
                    ' GetMonYearForDate returns a '|'-separated string. Its first part goes into
                    ' the *Month variable and its second part into the *year variable, and the two
                    ' pairs are compared below.
                    MonYr = GetMonYearForDate(FromDate)
                    arrFrom = VB.Split(MonYr, "|")
                    lFromMonth = arrFrom(0)
                    lFromyear = arrFrom(1)

                    MonYr = GetMonYearForDate(ToDate)
                    arrTo = VB.Split(MonYr, "|")
                    lToMonth = arrTo(0)
                    lToYr = arrTo(1)

                    ' With neither end on the working date, one table is read: that month's table
                    ' when both dates are in the same month and year, MonthlyTransactions for a
                    ' range that crosses a month or year boundary. Any other case leaves DDType at
                    ' 0 and takes the union path below.
                    If FromDate <> mworkingdate And ToDate <> mworkingdate Then
                        ' Both parts must match. If they share the first part but differ in the
                        ' second, the range still falls to MonthlyTransactions.
                        If lFromyear = lToYr And lFromMonth = lToMonth Then
                            TableName = GetTrnMonthTableName(FromDate, True)
                        Else
                            TableName = "MonthlyTransactions"
                        End If
                        DDType = 1
                    End If
                End If
                ' When pFDDNo is 0, sDDCode stays Nothing and concatenates as an empty string, so
                ' no instrument-number filter is applied. pTDDNo is only used as the upper bound
                ' when pFDDNo is nonzero.
                If pFDDNo <> 0 Then
                    sDDCode = " and TrnRemit.InstrumentNumber between " & pFDDNo & " and " & pTDDNo & " "
                End If
                ' DDType is 1 when a single table covers the whole range. Otherwise it is still 0
                ' here and the union query is built.
                If DDType = 1 Then
                    ' Each remittance row must match the transaction row on Auto, Acno, TrnDate
                    ' and BranchCode. That transaction row must be authorised (1) with a status of
                    ' null or 0. Comm is placed in every row as a constant column for the report
                    ' to use.
                    SQ = " SELECT " & Comm & " as Comm, TrnRemit.Auto, TrnRemit.TrnDate, TrnRemit.BranchCode, TrnRemit.Acno, TrnRemit.SubTrCode, TrnRemit.RemBankCode, TrnRemit.RemBranchCode, " & _
                        " TrnRemit.ScheduleType, TrnRemit.ScheduleNumber, TrnRemit.Favouring, TrnRemit.BCRemarks, TrnRemit.AdviceNumber, TrnRemit.AdviceDate, " & _
                        " TrnRemit.ProtectionNumber, TrnRemit.COTNumber, TrnRemit.Commission, TrnRemit.Exchange, TrnRemit.InstrumentFrom, TrnRemit.CrossMarking, " & _
                        " TrnRemit.RemmiterName, TrnRemit.DraftDetailCode, TrnRemit.PrintStatus, TrnRemit.PrintedBy, TrnRemit.PrintedFromNode, " & _
                        " TrnRemit.InstrumentNumber, TrnRemit.InstrumentAlpha, TrnRemit.InstrumentStatus, TrnRemit.DupInstrumentNumber, TrnRemit.DupInstrumentAlpha, " & _
                        " TrnRemit.DupInstrumentStatus, TrnRemit.CommPattern, TrnRemit.ExchPattern, TrnRemit.DDPANNo, TrnRemit.RemConstituentBankCode, " & _
                        " TrnRemit.RemConstituentBranchCode, ConstBranch.Name AS Place, DT.Amount as DDAmount,DT.TrnDate as DDate,DT.Particulars  " & _
                        " FROM  TrnRemitDetails TrnRemit INNER JOIN  " & TableName & " DT ON TrnRemit.Auto = DT.Auto AND TrnRemit.Acno = DT.Acno LEFT OUTER JOIN " & _
                        " ConstituentBranch ConstBranch ON TrnRemit.RemConstituentBranchCode = ConstBranch.CBrcode AND " & _
                        "  TrnRemit.RemConstituentBankCode = ConstBranch.CBCode " & _
                        " WHERE UPPER(TrnRemit.SubTrCode) = 'DD' and TrnRemit.TrnDate" & _
                        " between '" & Me.GetDateStringForSQL(FromDate, False) & "' and '" & Me.GetDateStringForSQL(ToDate, False) & "' and " & _
                        " TrnRemit.Acno between " & FromACNo & " and " & ToACNo & " and TrnRemit.TrnDate = dt.TrnDate " & sDDCode & " " & _
                        " and " & GetIsNullForSQL() & "(DT.status,0) = 0 and DT.authorised=1 " & _
                        " and TrnRemit.BranchCode =Dt.BranchCode and TrnRemit.branchcode=" & mbranchcode

                Else
                    ' Reached when one end of the range is the working date. The month table
                    ' of the other end (MonthlyTransactions when the range spans months) is
                    ' queried, together with Dailytransactions.
                    DDType = 2
                    ' In this branch exactly one end equals the working date, so only one of the
                    ' two If blocks below sets TableName.
                    If FromDate <> mworkingdate Then
                        TableName = GetTrnMonthTableName(FromDate, True)
                        ' Example: FromDate in an earlier month than a ToDate equal to the working
                        ' date gives differing parts, so MonthlyTransactions replaces the month
                        ' table.
                        If lFromyear <> lToYr Or lFromMonth <> lToMonth Then TableName = "MonthlyTransactions"
                    End If
                    If ToDate <> mworkingdate Then
                        ' When ToDate is the end off the working date, its own month table is used
                        ' with no month-span check.
                        TableName = GetTrnMonthTableName(ToDate, True)
                    End If
                    ' The UNION joins the same filters against TableName and against
                    ' Dailytransactions. Because it is a UNION and not a UNION ALL, rows returned
                    ' by both halves appear once.
                    SQ = " SELECT " & Comm & " as Comm, TrnRemit.Auto, TrnRemit.TrnDate, TrnRemit.BranchCode, TrnRemit.Acno, TrnRemit.SubTrCode, TrnRemit.RemBankCode, TrnRemit.RemBranchCode, " & _
                               " TrnRemit.ScheduleType, TrnRemit.ScheduleNumber, TrnRemit.Favouring, TrnRemit.BCRemarks, TrnRemit.AdviceNumber, TrnRemit.AdviceDate, " & _
                               " TrnRemit.ProtectionNumber, TrnRemit.COTNumber, TrnRemit.Commission, TrnRemit.Exchange, TrnRemit.InstrumentFrom, TrnRemit.CrossMarking, " & _
                               " TrnRemit.RemmiterName, TrnRemit.DraftDetailCode, TrnRemit.PrintStatus, TrnRemit.PrintedBy, TrnRemit.PrintedFromNode, " & _
                               " TrnRemit.InstrumentNumber, TrnRemit.InstrumentAlpha, TrnRemit.InstrumentStatus, TrnRemit.DupInstrumentNumber, TrnRemit.DupInstrumentAlpha, " & _
                               " TrnRemit.DupInstrumentStatus, TrnRemit.CommPattern, TrnRemit.ExchPattern, TrnRemit.DDPANNo, TrnRemit.RemConstituentBankCode, " & _
                               " TrnRemit.RemConstituentBranchCode, ConstBranch.Name AS Place, DT.Amount as DDAmount,DT.TrnDate as DDate,DT.Particulars " & _
                               " FROM TrnRemitDetails TrnRemit INNER JOIN  " & TableName & " DT ON TrnRemit.Auto = DT.Auto AND TrnRemit.Acno = DT.Acno LEFT OUTER JOIN " & _
                               " ConstituentBranch ConstBranch ON TrnRemit.RemConstituentBranchCode = ConstBranch.CBrcode AND  " & _
                               " TrnRemit.RemConstituentBankCode = ConstBranch.CBCode " & _
                               " WHERE UPPER(TrnRemit.SubTrCode) = 'DD' and TrnRemit.TrnDate" & _
                               " between '" & Me.GetDateStringForSQL(FromDate, False) & "' and '" & Me.GetDateStringForSQL(ToDate, False) & "' and TrnRemit.TrnDate = dt.TrnDate " & _
                               " And TrnRemit.Acno between " & FromACNo & " and " & ToACNo & " " & sDDCode & " " & _
                               " and " & GetIsNullForSQL() & "(DT.status,0) = 0 and DT.authorised=1" & _
                               " and TrnRemit.BranchCode =Dt.BranchCode and TrnRemit.branchcode=" & mbranchcode & " Union " & _
                               " SELECT " & Comm & " as Comm, TrnRemit.Auto, TrnRemit.TrnDate, TrnRemit.BranchCode, TrnRemit.Acno, TrnRemit.SubTrCode, TrnRemit.RemBankCode, TrnRemit.RemBranchCode, " & _
                               " TrnRemit.ScheduleType, TrnRemit.ScheduleNumber, TrnRemit.Favouring, TrnRemit.BCRemarks, TrnRemit.AdviceNumber, TrnRemit.AdviceDate, " & _
                               " TrnRemit.ProtectionNumber, TrnRemit.COTNumber, TrnRemit.Commission, TrnRemit.Exchange, TrnRemit.InstrumentFrom, TrnRemit.CrossMarking, " & _
                               " TrnRemit.RemmiterName, TrnRemit.DraftDetailCode, TrnRemit.PrintStatus, TrnRemit.PrintedBy, TrnRemit.PrintedFromNode, " & _
                               " TrnRemit.InstrumentNumber, TrnRemit.InstrumentAlpha, TrnRemit.InstrumentStatus, TrnRemit.DupInstrumentNumber, TrnRemit.DupInstrumentAlpha, " & _
                               " TrnRemit.DupInstrumentStatus, TrnRemit.CommPattern, TrnRemit.ExchPattern, TrnRemit.DDPANNo, TrnRemit.RemConstituentBankCode, " & _
                               " TrnRemit.RemConstituentBranchCode, ConstBranch.Name AS Place, DT.Amount as DDAmount,DT.TrnDate as DDate,DT.Particulars  " & _
                               " FROM TrnRemitDetails TrnRemit INNER JOIN  Dailytransactions DT ON TrnRemit.Auto = DT.Auto AND TrnRemit.Acno = DT.Acno LEFT OUTER JOIN " & _
                               " ConstituentBranch ConstBranch ON TrnRemit.RemConstituentBranchCode = ConstBranch.CBrcode AND  " & _
                               " TrnRemit.RemConstituentBankCode = ConstBranch.CBCode " & _
                               " WHERE UPPER(TrnRemit.SubTrCode) = 'DD' and TrnRemit.TrnDate" & _
                               " between '" & Me.GetDateStringForSQL(FromDate, False) & "' and '" & Me.GetDateStringForSQL(ToDate, False) & "' and " & _
                               " TrnRemit.Acno between " & FromACNo & " and " & ToACNo & " and TrnRemit.TrnDate = dt.TrnDate " & sDDCode & " " & _
                               " and " & GetIsNullForSQL() & "(DT.status,0) = 0 and DT.authorised=1" & _
                               " and TrnRemit.BranchCode =Dt.BranchCode and TrnRemit.branchcode=" & mbranchcode
                End If

                ' The title is written before the query runs. The dates use Date's default string
                ' form, and the text has no space before "From A/C No".
                CType(CallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = " Draft SBM Report  For The Period Of  " & FromDate.Date & " To " & ToDate.Date & "From A/C No " & FromACNo & " To " & ToACNo & " As on " & mworkingdate
            Else
                ' On template failure the function returns Nothing, and blnData keeps whatever
                ' value the caller passed in.
                GetDraftSBMDtl = Nothing
                Exit Function
            End If
            AddToLog("GetDraftSBMDtl", SQ)
            dt = OpenDataTable(SQ, "", True)
            ' When no rows match, the loaded report is closed before Nothing is returned, so
            ' callers must test blnData or the result for Nothing.
            If dt.Rows.Count = 0 Then
                blnData = False
                CallReport.m_Report.Close()
                GetDraftSBMDtl = Nothing
                Exit Function
            End If

            ' The report's first database table takes the DataTable as its data, so the report's
            ' field names must match the column aliases above.
            Call CallReport.m_Report.Database.Tables(0).SetDataSource(dt)
            CType(CallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
            CType(CallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
            ' This uses the machine clock, not mworkingdate, which appears only in the title.
            CType(CallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text24"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            blnData = True
            GetDraftSBMDtl = CallReport.m_Report
        Catch ex As Exception
            ' Every failure leaves as the exception built by LANVOVEXError, tagged with the
            ' function and module names.
            Throw LANVOVEXError(ex, "GetDraftSBMDtl", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the Name of the first account whose GLPL row has AccountNature 5 and the given acno,
    ''' or "" when none matches.
    ''' </summary>
    Public Function GetOnlyAccName(ByVal dblAcNo As Double) As String
        Dim strQuery As String
        Dim dt As New DataTable
        Try
            strQuery = "select a.Name from GLPL G,accounts a where G.acno = a.acno and G.AccountNature=5 and G.acno=" & dblAcNo
            dt = OpenDataTable(strQuery, "accounts", True)
            ' Under Option Strict Off, a nonzero row count converts to True.
            If dt.Rows.Count Then
                GetOnlyAccName = dt.Rows(0)("Name").ToString
            Else
                GetOnlyAccName = ""
            End If
        Catch ex As Exception
            dt = Nothing
            Throw LANVOVEXError(ex, "GetOnlyAcName", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns report 9172 with pending CPCS bills in its main section and per-account totals in
    ''' the rptCPCSBillsPendingSum subreport. It returns Nothing, with blnData set to False, when
    ''' the template fails to load or no detail rows match.
    ''' </summary>
    Public Function GetCPCSBiilsPending(ByRef blnData As Boolean, _
        ByVal dtFDate As Object, ByVal dtTDate As Object, ByVal pFAcno As Double, ByVal PTAcno As Double, _
        ByVal pFAcType As Integer, ByVal pTAcType As Integer, _
        ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument
        Dim dt As New DataTable
        Dim dtTotal As New DataTable
        Dim strQuery, strQuerySum As String

        Dim CallReport As New clsCallReport
        Try
            If CallReport.GetReport(9172, Enums.EnumClass.RptFileTypeEnum.rptDReport, True) Then
                ' Selects bills with status 1 and authorised 1, whose account status is not 9,
                ' that fall within both the account-type and account-number ranges and the
                ' PaymentDate range. A null supplier is shown as 0, and rows are ordered by
                ' account so bills of one account stay together.
                strQuery = " select  a.AcType ,at.AlphaCode ,a.acno ,c.paymentdate, " & _
                            " c.cpcsacno as CPCSacno, a.name, c.billno, c.billamount, c.billdate, c.chequeno, c.chequedate,  " & _
                            " c.marginamount, c.purchaseamount, c.duedate, " & GetIsNullForSQL() & "(c.supplier,0) as supplier  from cpcsbills c inner join accounts a on c.cpcsacno = a.acno ,AccountType at  where" & _
                            " c.status = 1 and c.authorised = 1 and a.status <> 9  and a.AcType between  " & _
                            pFAcType & " and " & pTAcType & " and a.acno between   " & pFAcno & " and " & PTAcno & " " & _
                            " and c.PaymentDate between   '" & Me.GetDateStringForSQL(dtFDate, False) & "' and '" & Me.GetDateStringForSQL(dtTDate, False) & "' " & _
                            " and at.code = a.acType  " & _
                            " order by c.cpcsacno "

                ' Uses the same filters as the detail query but groups by account, summing
                ' billamount and purchaseamount. This keeps the subreport totals over exactly the
                ' bills listed in the main section.
                strQuerySum = " select a.Actype,at.AlphaCode , c.cpcsacno as acno, a.name, sum(c.billamount) as billtotal, " & _
                              " sum(c.purchaseamount) as purchasetotal  from cpcsbills c inner join accounts a on c.cpcsacno = a.acno ,AccountType at  where" & _
                              " c.status = 1 and c.authorised = 1 and a.status <> 9  and a.AcType between  " & pFAcType & " and " & pTAcType & " and a.acno between   " & pFAcno & " and " & PTAcno & "  " & _
                              " and c.PaymentDate between   '" & Me.GetDateStringForSQL(dtFDate, False) & "' and '" & Me.GetDateStringForSQL(dtTDate, False) & "' " & _
                              " and at.code  = a.Actype group by a.AcType,at.AlphaCode, c.cpcsacno, a.name " & _
                              " order by c.cpcsacno "

                AddToLog("GetCPCSBiilsPending", strQuery)
                dt = OpenDataTable(strQuery, "", True)
                ' Both queries run before the detail count is checked, so the totals query runs
                ' even when nothing will be shown.
                dtTotal = OpenDataTable(strQuerySum, "", True)
                ' Only the detail table decides whether the report has data.
                If dt.Rows.Count = 0 Then
                    blnData = False
                    GetCPCSBiilsPending = Nothing
                    Exit Function
                End If
                Call CallReport.m_Report.Database.Tables(0).SetDataSource(dt)
                ' The subreport is bound separately by name, because binding the main report's
                ' table does not feed it.
                Call CallReport.m_Report.Subreports("rptCPCSBillsPendingSum").Database.Tables(0).SetDataSource(dtTotal)
                ' dtFDate and dtTDate are Objects, so they are converted to strings implicitly
                ' under Option Strict Off.
                CType(CallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), TextObject).Text = "CPCS Bills Pending From Date : - " & dtFDate & " To Date :- " & dtTDate & "  As on date " & mworkingdate
                CType(CallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                CType(CallReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
                blnData = True
                GetCPCSBiilsPending = CallReport.m_Report
            Else
                ' No value is assigned on this path, so the function returns Nothing.
                blnData = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCPCSBiilsPending", g_modName, True)
        End Try
    End Function
End Class
