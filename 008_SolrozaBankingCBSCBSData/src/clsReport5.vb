' Builds Crystal Reports scroll documents for the core banking data layer. The constructors fill
' the bank and branch values and compose a one-line report header. GetScrolls maps a scroll report
' number to a builder method and passes its filters through. GetTrnScroll shows the builder
' pattern: it loads a report template through clsCallReport, turns the date, branch, account and
' amount filters into SQL, stamps header text onto the template, and binds the query rows as the
' report's data source. Callers learn through the ByRef blndata flag whether rows were found. A
' Nothing result means either no rows or an unknown report or template.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Text

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData.modGlobal
Partial Public Class clsReport5
    Inherits clsCommon

    Public gOuterJoin As String
    ''' <summary>
    ''' The constructors set this parser's database type from DBaseName before any other member of
    ''' the class runs.
    ''' </summary>
    Public SqP As New clsSqlParser

    '05-Sep-2013
    Public g_modName As String

    '01-Mar-2014
    Private strViewerDetail As String

    '04-Mar-2014
    Private strError As String = ""

    Private Const CURRENCYCONVERSION = 0
    ''' <summary>
    ''' Holds "bank, branch, city, state" as composed by a constructor. GetTrnScroll writes it into
    ''' the template's txtbk object.
    ''' </summary>
    Private gStrRepHeader As String

    ''' <summary>
    ''' Reads every identity value from the NewHeader built for the iCBS product in the application
    ''' base directory. ClientName1 gives the bank name and ClientName2 the branch name; the state
    ''' and city also come from the header.
    ''' </summary>
    Public Sub New(ByVal pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
        ' Set before any SQL is produced so that helpers such as GetIsNullForSQL and
        ' GetDateStringForSQL can match the database in use.
        SqP.RDBMSType = DBaseName()

        Dim H As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.iCBS, System.AppDomain.CurrentDomain.BaseDirectory)
        gBankName = H.ClientName1
        gBranchState = H.State
        gBranchCity = H.City
        gBranchName = H.ClientName2
        ' The header uses a comma and a space as separators, so bank "X" with branch "B", city "C"
        ' and state "S" gives "X, B, C, S".
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState

        H = Nothing
    End Sub

    ''' <summary>
    ''' This parameterless form never uses the reporting server.
    ''' </summary>
    Public Sub New()
        Me.New(False)
    End Sub

    ''' <summary>
    ''' Only the bank name comes from NewHeader here. The branch, city and state are taken from the
    ''' caller, which lets one bank name sit in front of any branch's details.
    ''' </summary>
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String, ByVal pUseReportingServer As Boolean)
        MyBase.New(pUseReportingServer)
        SqP.RDBMSType = DBaseName()

        Dim H As New Solroza.General.NewHeader(Solroza.General.NewHeader.Products.iCBS, System.AppDomain.CurrentDomain.BaseDirectory)
        gBankName = H.ClientName1
        gBranchState = strBranchState
        gBranchCity = strBranchCity
        gBranchName = strBranchName
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState

        H = Nothing
    End Sub
    ''' <summary>
    ''' Same as the four-argument form, with the reporting server turned off.
    ''' </summary>
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String)
        Me.New(strBranchName, strBranchCity, strBranchState, False)
    End Sub

    ''' <summary>
    ''' The start and end dates arrive as Object. Some cases convert them with CDate before
    ''' dispatch, so a value that is not a date fails there rather than in the builder. blndata is
    ''' handed through ByRef, so the caller sees the flag the chosen builder sets. mIntTableCode
    ''' reaches only the correction and deposit builders. MainHead is used only by report 85.
    ''' </summary>
    Public Function GetScrolls(ByRef blndata As Boolean, ByVal mbranchcode As String, ByVal mintScrollRep As Short, ByVal StlngBranchCode As Integer, ByVal EnlngBranchCode As Integer, ByVal mvarStDate As Object, ByVal mvarEnDate As Object, ByVal mWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer, Optional ByVal mdblStAcNo As Double = 0, Optional ByVal mdblEndAcNo As Double = 0, Optional ByVal mcurStAmt As Decimal = 0, Optional ByVal mcurEnAmt As Decimal = 0, Optional ByVal mIntTableCode As Short = 0, Optional ByRef MainHead As Object = Nothing, Optional ByRef SubHead As Object = Nothing) As ReportDocument
        Try
            ' Dispatch is on the scroll report number, and unknown numbers return Nothing.
            ' CInt(mbranchcode) is passed as the login branch code, so mbranchcode must be numeric
            ' or the call fails through LANVOVEXError.
            Select Case mintScrollRep
                ' Reports 1 and 3 share one builder, which tells them apart by intRepNo.
                ' ExportType is fixed at 0 here.
                Case 1, 3
                    Return GetTrnScroll(blndata, mbranchcode, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId, 0)
                Case 2
                    Return GetCrClearingScroll(blndata, mbranchcode, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 4
                    Return GetBankWiseScroll(blndata, mbranchcode, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 6, 9
                    Return GetAcCorrScrolls(blndata, mbranchcode, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mIntTableCode, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 7, 8
                    ' The account-opened and customer scrolls get the branch code only as the
                    ' string mbranchcode. They receive no numeric login branch code, so
                    ' CInt(mbranchcode) is not evaluated on these paths.
                    Return GetAccOpenedScroll(blndata, mbranchcode, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, Userid, TerminalId)
                Case 5, 16, 17
                    Return GetCustomerScroll(blndata, mbranchcode, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, Userid, TerminalId)
                Case 12
                    Return GetRejTranScroll(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 13
                    Return GetTODScroll(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 14
                    Return GetMinBalScroll(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 15
                    ' Here and in the limit, deposit and cashier cases, the dates are converted
                    ' before the call, because those builders take typed Date parameters.
                    Return GetWithLooseChq(blndata, mbranchcode, mintScrollRep, StlngBranchCode, EnlngBranchCode, CDate(mvarStDate), CDate(mvarEnDate), mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 18, 19
                    Return GetChqIssueScroll(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 20, 21
                    Return GetStopPaymentScroll(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 22, 23
                    Return GetLimitIssueScroll(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, CDate(mvarStDate), CDate(mvarEnDate), mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 24, 27, 28, 30
                    Return GetDepositScroll(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, CDate(mvarStDate), CDate(mvarEnDate), mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mIntTableCode, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 25, 26
                    Return GetDepositCloseScroll(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, CDate(mvarStDate), CDate(mvarEnDate), mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mIntTableCode, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 31, 97
                    Return GetIntReport(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 32
                    Return GetCashDenomScroll(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 33
                    Return GetCashierSummaryScroll(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, CDate(mvarStDate), CDate(mvarEnDate), mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 34, 35, 36
                    Return getlockerallotscroll(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 37, 38, 39, 40
                    Return GetDDScroll(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 41, 42, 43, 44, 45
                    Return GetBCPOScroll(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 46, 47, 48, 49, 50, 51, 52, 53
                    Return GetTTMTScroll(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 54, 55, 56, 57, 58, 59
                    Return GetOCCScrolls(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 60, 61, 62, 63, 64, 65
                    Return GetOBCScrolls(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 66, 67, 68
                    Return GetICCScrolls(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 69, 70, 71, 72
                    Return GetIBCScrolls(blndata, mintScrollRep, StlngBranchCode, EnlngBranchCode, mvarStDate, mvarEnDate, mdblStAcNo, mdblEndAcNo, mcurStAmt, mcurEnAmt, mWorkingDate, CInt(mbranchcode), Userid, TerminalId)
                Case 85
                    ' Report 85 uses neither the account nor the amount filters. It takes MainHead
                    ' converted to Short instead.
                    Return getutilitytranscroll(blndata, mintScrollRep, mvarStDate, mvarEnDate, mWorkingDate, CInt(mbranchcode), CShort(MainHead), Userid, TerminalId)
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            ' Failures are not turned into a Nothing result. They are rethrown wrapped with this
            ' method's name, so callers must handle exceptions and Nothing separately.
            Throw basGen.LANVOVEXError(ex, "GetScrolls", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the bound report, or Nothing when the template cannot be loaded or the query returns
    ''' no rows. Only the outcomes that reach the query set blndata. When the template fails to
    ''' load, the caller's value is left unchanged.
    ''' </summary>
    Public Function GetTrnScroll(ByRef blndata As Boolean, ByVal mbranchcode As String, ByVal intRepNo As Short, ByVal lngStrBranchCode As Integer, ByVal lngEndBranchCode As Integer, ByVal varStrDate As Object, ByVal varEndDate As Object, ByVal dblStrAcNo As Double, ByVal dblEndAcNo As Double, ByVal curStrAmt As Decimal, ByVal curEndAmt As Decimal, ByVal VarWorkingDate As Date, ByVal lngLoginBranchCode As Integer, ByVal Userid As String, ByVal TerminalId As Integer, Optional ByVal ExportType As Short = 0) As ReportDocument
        Dim strCrDrCond As String, strHeading As String
        Dim objCallRep As clsCallReport
        Dim dtData As New DataTable
        objCallRep = New clsCallReport
        strHeading = ""
        strCrDrCond = ""
        Dim strAcNoCond As String, strAmtCond As String, strBranchCond As String
        Dim sbSql As New StringBuilder
        Dim strTable As String
        Try
            ' The source table for the past-dates part depends on the start date alone. A range
            ' starting on the working date reads DailyTransactions; any other start reads
            ' MonthlyTransactions.
            If CDate(varStrDate) = VarWorkingDate Then
                strTable = "DailyTransactions "
            Else
                strTable = "MonthlyTransactions "
            End If
            objCallRep = New clsCallReport
            ' Report 1 keeps crdr 1, 3, 4 and 6. Report 3 keeps only crdr 5 rows whose transaction
            ' type is flagged as clearing. Any other number adds no crdr filter and leaves the
            ' heading empty.
            If intRepNo = 1 Then
                strCrDrCond = " and a.crdr in(1,3,4,6) "
                strHeading = "Transaction Scroll Between period : " & CDate(varStrDate).ToString("dd/MM/yyyy") & " To " & CDate(varEndDate).ToString("dd/MM/yyyy")
            ElseIf intRepNo = 3 Then
                strCrDrCond = " and a.crdr =5 and t.clearing =1"
                strHeading = "Inward Clearing Scroll Between period : " & CDate(varStrDate).ToString("dd/MM/yyyy") & " To " & CDate(varEndDate).ToString("dd/MM/yyyy")
            End If
            ' A login from any branch other than the head office is limited to its own branch, and
            ' the requested range is ignored. The head office uses the inclusive range
            ' lngStrBranchCode to lngEndBranchCode.
            If lngLoginBranchCode <> HOBRANCHCODE Then
                strBranchCond = " and a.branchcode = " & lngLoginBranchCode
            Else
                strBranchCond = " and a.branchCode between " & lngStrBranchCode & " and " & lngEndBranchCode
            End If
            ' The filter is active when either bound is above zero, and both bounds go into
            ' BETWEEN. A start of 100 with an end of 0 gives "between 100 and 0", which matches no
            ' rows.
            If dblStrAcNo > 0 Or dblEndAcNo > 0 Then
                strAcNoCond = " and a.acno between " & dblStrAcNo & " and " & dblEndAcNo
                strHeading = strHeading & "A/c No Between " & dblStrAcNo & " To " & dblEndAcNo
            Else
                strAcNoCond = ""
            End If
            ' Same rule as the account filter. An amount range of 500 to 0 selects nothing, so
            ' callers must supply both bounds.
            If curStrAmt > 0 Or curEndAmt > 0 Then
                strAmtCond = " and a.amount between " & curStrAmt & " and " & curEndAmt
                strHeading = strHeading & " Amount Between " & curStrAmt & " To " & curEndAmt
            Else
                strAmtCond = ""
            End If
            ' The Scroll template with id 78 must load first. If it does not, nothing is queried
            ' and the method falls through to return Nothing.
            If objCallRep.GetReport(78, EnumClass.RptFileTypeEnum.Scroll, True) Then
                ' The past part is built only when the range starts before the working date. It
                ' covers the whole start-to-end span from strTable, which is MonthlyTransactions
                ' on this path.
                If CDate(varStrDate) < VarWorkingDate Then
                    sbSql.Length = 0
                    sbSql.Append("select a.trndate,a.branchcode,a.acno as acn, a.actype as atype,p.alphacode as alpha, am.name, t.name as tname,a.tokenid,a.scrollid,a.auto as autono,a.vouchernumber,a.particulars,a.chequenumber,a.chequedate, (select alphacode from users where code = a.operator) as optr,  (select alphacode from users where code = a.supervisor) as super, (a.currencyamount) as amount,a.entrynode as node,p.basetype as base,a.depositnumber as dpno,t.code as tcode,a.crdr as crdr, a.CurrencyCode from " & strTable & " a, accounts am,accounttype p,transactiontype t  where am.actype = p.code and Upper(am.currencycode) = Upper(p.currencycode) and am.acno = a.acno and t.code = a.type  and a.type<26 and a.type>0 AND  " & GetIsNullForSQL() & "(A.Status,0)=0 AND A.Authorised in(1) AND ((a.actype=P.code and a.actype>2) or (a.actype=P.code and a.actype<=2 and Upper(a.currencycode)=Upper(P.currencycode))) and A.TrnDate  between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' AND  '" & GetDateStringForSQL(CDate(varEndDate), False) & "'")
                    sbSql.Append(strCrDrCond & strBranchCond & strAmtCond & strAcNoCond)
                End If
                ' UNION ALL joins the two parts only when both exist. For example, with start
                ' 01/03, end 05/03 and working date 05/03, the monthly part is followed by the
                ' daily part. With start and end both 05/03, only the daily part is built.
                If Not (CDate(varStrDate) = VarWorkingDate) And CDate(varEndDate) = VarWorkingDate Then
                    sbSql.Append(" Union All ")
                End If
                If CDate(varStrDate) = VarWorkingDate Or CDate(varEndDate) = VarWorkingDate Then
                    ' The same column list and aliases as the past part are required, because
                    ' UNION ALL lines up the two selects by position.
                    sbSql.Append(" select a.trndate,a.branchcode,a.acno as acn, a.actype as atype,p.alphacode as alpha, am.name, t.name as tname,a.tokenid,a.scrollid,a.auto as autono,a.vouchernumber,a.particulars,a.chequenumber,a.chequedate, (select alphacode from users where code = a.operator) as optr,  (select alphacode from users where code = a.supervisor) as super, (a.currencyamount) as amount,a.entrynode as node,p.basetype as base,a.depositnumber as dpno,t.code as tcode,a.crdr as crdr, a.CurrencyCode from dailytransactions  a, accounts am,accounttype p,transactiontype t  where am.actype = p.code and Upper(am.currencycode) = Upper(p.currencycode) and am.acno = a.acno and t.code = a.type  and a.type<26 and a.type>0 AND   " & GetIsNullForSQL() & "(A.Status,0)=0 AND A.Authorised =1 AND ((a.actype=P.code and a.actype>2) or (a.actype=P.code and a.actype<=2 and Upper(a.currencycode)=Upper(P.currencycode))) AND A.TrnDate  between '" & GetDateStringForSQL(CDate(varStrDate), False) & "' AND  '" & GetDateStringForSQL(CDate(varEndDate), False) & "'")
                    sbSql.Append(strCrDrCond & strBranchCond & strAmtCond & strAcNoCond)
                End If
                ' Sorts the combined result by crdr, then currency, then voucher auto number. This
                ' groups the scroll by credit/debit kind.
                sbSql.Append(" order BY crdr,a.currencycode,AutoNo")
                ' The final SQL is logged before it runs, so the exact filters used can be seen in
                ' the log.
                AddToLog("GetTrnScroll", sbSql.ToString())
                ' Any failure in template customisation is swallowed so that the data is still
                ' bound. The first missing or renamed object stops the remaining label and section
                ' settings in this block.
                Try
                    CType(objCallRep.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbk"), TextObject).Text = gStrRepHeader
                    CType(objCallRep.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuser"), TextObject).Text = "User ID : " & Userid & "/" & TerminalId
                    CType(objCallRep.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), TextObject).Text = strHeading & ", As On " & VarWorkingDate.ToString("dd/MM/yyyy")
                    ' The footer shows the local machine's date and time of printing, which is
                    ' separate from the working date shown in the title.
                    CType(objCallRep.m_Report.ReportDefinition.Sections(13).ReportObjects("text24"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    If intRepNo = 1 Then
                        CType(objCallRep.m_Report.ReportDefinition.Sections(1).ReportObjects("Text9"), TextObject).Text = "Token Id"
                    ElseIf intRepNo = 3 Then
                        CType(objCallRep.m_Report.ReportDefinition.Sections(1).ReportObjects("Text9"), TextObject).Text = "Scroll Id"
                        objCallRep.m_Report.ReportDefinition.Sections(1).ReportObjects("Text16").ObjectFormat.EnableSuppress = True
                        objCallRep.m_Report.ReportDefinition.Sections(6).ReportObjects("Field31").ObjectFormat.EnableSuppress = True
                    End If
                    ' These visibility settings are applied for both report numbers. Sections 11
                    ' and 12 are hidden, and sections 3 and 9 are shown.
                    objCallRep.m_Report.ReportDefinition.Sections(11).SectionFormat.EnableSuppress = True
                    objCallRep.m_Report.ReportDefinition.Sections(12).SectionFormat.EnableSuppress = True
                    objCallRep.m_Report.ReportDefinition.Sections(3).SectionFormat.EnableSuppress = False
                    objCallRep.m_Report.ReportDefinition.Sections(9).SectionFormat.EnableSuppress = False
                Catch exInner As Exception
                End Try
                dtData = OpenDataTable(sbSql.ToString(), "", True)
                ' With no rows, the caller gets blndata False and no report object, so an empty
                ' scroll is never rendered.
                If dtData.Rows.Count <= 0 Then
                    blndata = False
                    Return Nothing
                End If
                ' The aliased column names in the SELECT, such as acn, atype, alpha, optr, super
                ' and node, are the names the template's first table receives.
                objCallRep.m_Report.Database.Tables(0).SetDataSource(dtData)
                blndata = True
                Return objCallRep.m_Report
            End If
            Return Nothing
        Catch ex As Exception
            ' Rethrown wrapped, with an empty string where GetScrolls passes its method name.
            Throw basGen.LANVOVEXError(ex, "", g_modName, True)
        End Try
    End Function

End Class
