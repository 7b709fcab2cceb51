' Fills Crystal Reports documents for two accounting reports, the trial balance and the
' supplementary or transaction listing report. Each one gets a DataTable supplied by the caller
' and captions built from dates, currency, branch and user details. The branch-aware constructors
' read the bank name from a header object and take branch, city and state either from that object
' or from their arguments. They join these into gStrRepHeader, which both report methods write
' into the report header. Each report method either loads its template through clsCallReport or,
' when pIsDirectReport is set, works on the ReportDocument the caller passes in, then binds data
' and sets text objects and formula fields by name. Most caption work sits inside Try blocks with
' empty Catch clauses, so only errors outside those blocks are rethrown, wrapped with the method
' and module name.
Imports System
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.General
Imports System.Transactions

Imports System.Data.OracleClient

Imports Solroza.Banking.CBS.CBSData.basGen
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports LanvovexCKBarcode128
Imports VB = Microsoft.VisualBasic

Partial Public Class ClsReportBr1 : Inherits clsCommon
    Public gOuterJoin As String
    ''' <summary>
    ''' Parser whose RDBMSType is set from DBaseName() by the constructors that take branch details
    ''' or the reporting-server flag; the parameterless constructor leaves it Nothing.
    ''' </summary>
    Public SqP As clsSqlParser
    ''' <summary>
    ''' Module name passed along with the method name when errors are rethrown from the report
    ''' methods.
    ''' </summary>
    Public g_modName As String = "ClsTReportBr1.vb"
    Dim strViewerDetail As String
    Dim strError As String
    ''' <summary>
    ''' Header text joined once in the constructor as bank, branch, city and state separated by ",
    ''' ", e.g. "Bank, Main, City, State", and written into each report's header text object.
    ''' </summary>
    Dim gStrRepHeader As String
#Region "New Sub"

    ''' <summary>
    ''' Takes the bank name and the branch name, city and state all from the header object, which is
    ''' built for the CBS product from the application base directory.
    ''' </summary>
    Public Sub New(ByVal pUseReportingServer As Boolean)

        MyBase.New(pUseReportingServer)
        strError = ""
        SqP = New clsSqlParser : SqP.RDBMSType = DBaseName()
        Dim objNewHeader1 As New NewHeader(NewHeader.Products.CBS, AppDomain.CurrentDomain.BaseDirectory)

        gBankName = objNewHeader1.ClientName1
        gBranchState = objNewHeader1.State
        gBranchCity = objNewHeader1.City
        gBranchName = objNewHeader1.ClientName2
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        objNewHeader1 = Nothing
    End Sub

    ''' <summary>
    ''' Runs only the base constructor, so SqP stays Nothing and gStrRepHeader is never assigned by
    ''' this overload.
    ''' </summary>
    Public Sub New()
        MyBase.New(False)

    End Sub

    ''' <summary>
    ''' Works like the reporting-server constructor except that branch name, city and state come
    ''' from the arguments; only the bank name is read from the header object.
    ''' </summary>
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String, ByVal pUseReportingServer As Boolean)

        MyBase.New(pUseReportingServer)
        strError = ""
        SqP = New clsSqlParser : SqP.RDBMSType = DBaseName()
        Dim objNewHeader1 As New NewHeader(NewHeader.Products.CBS, AppDomain.CurrentDomain.BaseDirectory)

        gBankName = objNewHeader1.ClientName1
        gBranchState = strBranchState
        gBranchCity = strBranchCity
        gBranchName = strBranchName
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        objNewHeader1 = Nothing
    End Sub
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String)

        ' Delegates to the four-argument overload with pUseReportingServer set to False.
        Me.New(strBranchName, strBranchCity, strBranchState, False)
    End Sub

#End Region

#Region "Get Trial Balance (Accounts Report)"

    'Get Trial Balance (Accounts Report)
    Public Function getTrialBalance(ByVal BlnData As Boolean _
                                  , ByVal DtDate As Date _
                                  , ByVal StrCmbCurrency As String _
                                  , ByVal CurrencyAmt As Decimal _
                                  , ByVal IntOptAll As Boolean _
                                  , ByVal IntOptSelect As Boolean _
                                  , ByVal intFiguresIn As Short _
                                  , ByVal mWorkingDate As Date _
                                  , ByVal mBranchCode As Integer _
                                  , ByVal UserID As String _
                                  , ByVal TerminalId As Integer _
                                  , Optional ByVal cboBranch As Integer = 0 _
                                  , Optional ByVal cboStrBranch As String = "" _
                                  , Optional ByVal Dt As DataTable = Nothing _
                                  , Optional ByVal strOutPutCur As String = "" _
                                  , Optional ByVal pIndexed As Boolean = False _
                                  , Optional ByVal showsecondDate As Boolean = False _
                                  , Optional ByVal blnLandscape As Boolean = False _
                                  , Optional ByVal dtPL As DataTable = Nothing _
                                  , Optional ByVal pWithPL As Boolean = False _
                                  , Optional ByVal pIsDirectReport As Boolean = False _
                                  , Optional ByVal mReport As ReportDocument = Nothing, Optional ByVal mByteReportType As Byte = ReportTypeEnum.Horizontal) As ReportDocument

        ' Control-ledger code read from accounttype in the plain landscape layout and kept out of
        ' the reverse-liability rows.
        Dim intLiabilityCode As Double = 0
        Dim dtrev As DataTable
        Dim LiabilityDt As DataTable
        Dim dv As DataView
        Dim cmdString As String
        Dim dtTemp As DataTable = New DataTable
        Dim strBranchHead As String = ""
        Dim strExchangeRate As String = ""
        ' Loads the report template; its m_Report and mByteReportType replace the arguments unless
        ' pIsDirectReport is set.
        Dim RepObject As New clsCallReport

        Try

            Dim ReportNo As Integer

            ' Picks the template: pWithPL overrides the other flags; otherwise blnLandscape and
            ' pIndexed choose among four layouts, e.g. landscape and not indexed gives
            ' Trial_Balance_Landscape.
            If pWithPL Then
                ReportNo = ReportId.Trial_Balance_With_PL
            Else
                If blnLandscape Then
                    If pIndexed Then ReportNo = ReportId.TrialBalanceIndex_Landscape Else ReportNo = ReportId.Trial_Balance_Landscape
                Else
                    If Not pIndexed Then ReportNo = ReportId.Trial_Balance Else ReportNo = ReportId.Trial_Balance_Indexed
                End If
            End If

            Dim blnGetReport As Boolean
            ' With pIsDirectReport no template is loaded and the caller's mReport and
            ' mByteReportType are used unchanged.
            If pIsDirectReport Then
                blnGetReport = True
            Else
                ' Only the plain landscape layout passes False as the third GetReport argument;
                ' every other layout passes True.
                If ReportNo = ReportId.Trial_Balance_Landscape Then
                    blnGetReport = RepObject.GetReport(ReportNo, RptFileTypeEnum.STIMULSOFT, False)
                Else
                    blnGetReport = RepObject.GetReport(ReportNo, RptFileTypeEnum.STIMULSOFT, True)
                End If
                mReport = RepObject.m_Report
                mByteReportType = RepObject.mByteReportType
            End If

            ' If the template cannot be loaded, captions and data binding are skipped, but the P&L
            ' block and the return still run, so whatever mReport holds is returned rather than
            ' Nothing.
            If blnGetReport = True Then


                Dim StrS As String
                ' IntOptAll gives e.g. " For ALL Currency Converted To INR". Otherwise a non-blank
                ' strOutPutCur that differs case-insensitively from StrCmbCurrency gives " For
                ' Currency USD Converted To INR", and a blank or equal one gives " For Currency
                ' USD".
                If IntOptAll = True Then
                    StrS = " For ALL Currency Converted To " & StrCmbCurrency.Trim
                Else
                    If strOutPutCur.Trim <> "" AndAlso StrCmbCurrency.Trim.ToUpper <> strOutPutCur.Trim.ToUpper Then
                        StrS = " For Currency " & StrCmbCurrency.Trim.ToUpper & " Converted To " & strOutPutCur.Trim.ToUpper
                    Else
                        StrS = " For Currency " & StrCmbCurrency.Trim.ToUpper
                    End If
                End If

                With mReport
                    ' Empty Catch: the first missing area or text object silently stops the rest
                    ' of this block. Because SetDataSource follows the title in each branch, a
                    ' missing title object also leaves Dt unbound.
                    Try
                        Dim varogRegionDate As Object
                        Dim varRegionDate As Object
                        Dim strRegionDate1 As String = ""
                        Dim strRegionDate As String = ""

                        ' Region dates are looked up only when requested and the layout is not
                        ' landscape; a missing row or DBNull leaves the matching caption piece
                        ' empty.
                        If showsecondDate And mByteReportType <> ReportTypeEnum.Landscape Then

                            ' The first lookup is for the report date and is captioned " Region
                            ' Date ( ... ) ". The second is for the working date, shown only as "
                            ' ( ... ) " after the printed-on date.
                            cmdString = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(DtDate, False) & "'"
                            AddToLog("getTrialBalance", cmdString)
                            varogRegionDate = ExecuteScalar(cmdString, True)

                            If Not IsNothing(varogRegionDate) Then
                                If Not IsDBNull(varogRegionDate) Then
                                    strRegionDate1 = " Region Date ( " & varogRegionDate & " ) "
                                End If
                            End If
                            cmdString = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(mWorkingDate, False) & "'"
                            AddToLog("getTrialBalance", cmdString)
                            varRegionDate = ExecuteScalar(cmdString, True)

                            If Not IsNothing(varRegionDate) Then
                                If Not IsDBNull(varRegionDate) Then
                                    strRegionDate = " ( " & varRegionDate & " ) "
                                End If
                            End If
                        End If

                        ' Head-office users can title the report for the branch chosen in
                        ' cboBranch; any other branch gets a title for its own mBranchCode.
                        If mBranchCode = HOBRANCHCODE Then

                            ' The P&L layout exposes its objects at report-definition level, while
                            ' the other layouts are reached through the first section of Area1.
                            If pWithPL Then
                                ' strExchangeRate keeps its empty initial value in this method, so
                                ' this blanks the rate box.
                                CType(.ReportDefinition.ReportObjects("txtCurRate"), TextObject).Text = strExchangeRate
                                ' cboBranch equal to HOBRANCHCODE gives "Consolidated Trial
                                ' Balance" and -1 gives "...of All Branches". Any other value
                                ' names cboStrBranch with its code, e.g. "Trial Balance of Town
                                ' (12) for ...".
                                If cboBranch = HOBRANCHCODE Then
                                    CType(.ReportDefinition.ReportObjects("Text17"), TextObject).Text = "Consolidated Trial Balance for " & DtDate.ToString("dd/MMM/yyyy") & strRegionDate1 & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & strRegionDate & StrS
                                Else
                                    If cboBranch = -1 Then
                                        CType(.ReportDefinition.ReportObjects("Text17"), TextObject).Text = "Consolidated Trial Balance of All Branches for " & DtDate.ToString("dd/MMM/yyyy") & strRegionDate1 & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & strRegionDate & StrS
                                    Else
                                        CType(.ReportDefinition.ReportObjects("Text17"), TextObject).Text = "Trial Balance of " & cboStrBranch & " (" & cboBranch & ") for " & DtDate.ToString("dd/MMM/yyyy") & strRegionDate1 & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & strRegionDate & StrS
                                    End If
                                End If
                                mReport.Database.Tables(0).SetDataSource(Dt)
                            Else
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtCurRate"), TextObject).Text = strExchangeRate
                                If cboBranch = HOBRANCHCODE Then
                                    CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text17"), TextObject).Text = "Consolidated Trial Balance for " & DtDate.ToString("dd/MMM/yyyy") & strRegionDate1 & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & strRegionDate & StrS
                                Else
                                    If cboBranch = -1 Then
                                        CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text17"), TextObject).Text = "Consolidated Trial Balance of All Branches for " & DtDate.ToString("dd/MMM/yyyy") & strRegionDate1 & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & strRegionDate & StrS
                                    Else
                                        CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text17"), TextObject).Text = "Trial Balance of " & cboStrBranch & " (" & cboBranch & ") for " & DtDate.ToString("dd/MMM/yyyy") & strRegionDate1 & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & strRegionDate & StrS
                                    End If
                                End If
                                mReport.Database.Tables(0).SetDataSource(Dt)
                            End If

                        Else
                            If pWithPL Then
                                ' strBranchHead is not filled in this method, so the title
                                ' identifies the branch by mBranchCode.
                                CType(.ReportDefinition.ReportObjects("Text17"), TextObject).Text = "Trial Balance of " & strBranchHead & " (" & mBranchCode & ") for " & DtDate.ToString("dd/MMM/yyyy") & strRegionDate1 & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & strRegionDate & StrS
                            Else
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text17"), TextObject).Text = "Trial Balance of " & strBranchHead & " (" & mBranchCode & ") for " & DtDate.ToString("dd/MMM/yyyy") & strRegionDate1 & " printed on " & mWorkingDate.ToString("dd/MMM/yyyy") & strRegionDate & StrS
                            End If
                            mReport.Database.Tables(0).SetDataSource(Dt)
                        End If

                        If pWithPL Then
                            CType(.ReportDefinition.ReportObjects("Text2"), TextObject).Text = gStrRepHeader
                            ' Shows "User ID : <user>/<terminal>"; Str puts a leading space before
                            ' non-negative numbers, which Trim removes.
                            CType(.ReportDefinition.ReportObjects("Text20"), TextObject).Text = "User ID : " & Trim(UserID) & "/" & Trim(Str(TerminalId))
                            ' intFiguresIn 1 or 2 unsuppresses the scale caption; any other value
                            ' leaves txtFiguresIn as the layout defines it.
                            If intFiguresIn = 1 Then
                                .ReportDefinition.ReportObjects("txtFiguresIn").ObjectFormat.EnableSuppress = False
                                CType(.ReportDefinition.ReportObjects("txtFiguresIn"), TextObject).Text = "Figures In Thousands"
                            ElseIf intFiguresIn = 2 Then
                                .ReportDefinition.ReportObjects("txtFiguresIn").ObjectFormat.EnableSuppress = False
                                CType(.ReportDefinition.ReportObjects("txtFiguresIn"), TextObject).Text = "Figures In Millions"
                            End If
                        Else
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text2"), TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text20"), TextObject).Text = "User ID : " & Trim(UserID) & "/" & Trim(Str(TerminalId))
                            If intFiguresIn = 1 Then
                                .ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtFiguresIn").ObjectFormat.EnableSuppress = False
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtFiguresIn"), TextObject).Text = "Figures In Thousands"
                            ElseIf intFiguresIn = 2 Then
                                .ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtFiguresIn").ObjectFormat.EnableSuppress = False
                                CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtFiguresIn"), TextObject).Text = "Figures In Millions"
                            End If
                            ' Total labels in the third section of Area3 are set only for the
                            ' portrait layouts.
                            If Not blnLandscape Then
                                CType(.ReportDefinition.Areas("Area3").Sections(2).ReportObjects("txtLE"), TextObject).Text = "Total Of Liabilities :"
                                CType(.ReportDefinition.Areas("Area3").Sections(2).ReportObjects("txtAI"), TextObject).Text = "Total Of Assets :"
                                CType(.ReportDefinition.Areas("Area3").Sections(2).ReportObjects("Text13"), TextObject).Text = "Difference :"
                            End If
                        End If
                    Catch Ex As Exception
                    End Try
                End With

                ' Extra setup for the plain landscape layout: empties the ProfitOrLoss formula,
                ' relabels the columns and feeds the ReverseLiability subreport with debit-balance
                ' liability rows.
                If ReportNo = ReportId.Trial_Balance_Landscape Then
                    With mReport
                        Try

                            .DataDefinition.FormulaFields("ProfitOrLoss").Text = ""
                            CType(.ReportDefinition.Areas("Area4").Sections(0).ReportObjects("Text15"), TextObject).Text = "Total Of Liabilities"
                            CType(.ReportDefinition.Areas("Area4").Sections(0).ReportObjects("Text16"), TextObject).Text = "Total Of Assets"
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text1"), TextObject).Text = "Liabilities"
                            CType(.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("Text6"), TextObject).Text = "Assets"

                            ' Only the first row's GLAccountNumber is used; DBNull or no row keeps
                            ' the code at 0.
                            LiabilityDt = OpenDataTable("select GLAccountNumber from accounttype where Code=2", "", True)
                            If LiabilityDt.Rows.Count > 0 Then
                                intLiabilityCode = IIf(IsDBNull(LiabilityDt.Rows(0).Item(0)), 0, LiabilityDt.Rows(0).Item(0))
                            End If
                            ' The fixed offset is subtracted only from a positive code; with code
                            ' 0 the filter below excludes only rows whose AcNo is 0.
                            If intLiabilityCode > 0 Then
                                intLiabilityCode = intLiabilityCode - 9999001000000
                            End If

                            'Debit Balance (Negative Amount) of Liability
                            dv = Dt.DefaultView
                            'AcNo <> intLiabilityCode - Exclude CTLLEDGER
                            dv.RowFilter = "Amount < 0 and AcNo <> " & intLiabilityCode
                            ' The RowFilter is set on Dt's own DefaultView, so it stays applied to
                            ' Dt. When no row matches, the section at index 1 of the fourth area
                            ' is suppressed.
                            If dv.Count = 0 Then
                                mReport.ReportDefinition.Areas(3).Sections(1).SectionFormat.EnableSuppress = True
                            End If
                            ' ToTable copies the filtered rows into a new table, which becomes the
                            ' subreport's data source.
                            dtrev = dv.ToTable()

                            .Subreports("ReverseLiability.rpt").Database.Tables(0).SetDataSource(dtrev)


                        Catch Ex As Exception
                        End Try
                    End With
                End If
            End If

            ' P&L figures apply only to indexed layouts without pWithPL; errors here are
            ' swallowed, so the report is still returned.
            Try
                If Not pWithPL Then
                    If pIndexed Then
                        ' Row 0 of dtPL holds expense in column 0 and income in column 1; profit
                        ' is income minus expense, e.g. expense 1500 and income 2000 give
                        ' "500.00".
                        If Not dtPL Is Nothing AndAlso dtPL.Rows.Count > 0 Then
                            mReport.DataDefinition.FormulaFields("f_ExpenseAmtInTB").Text = CDbl(dtPL.Rows(0)(0)).ToString("0.00")
                            mReport.DataDefinition.FormulaFields("f_IncomeAmtInTB").Text = CDbl(dtPL.Rows(0)(1)).ToString("0.00")
                            mReport.DataDefinition.FormulaFields("f_PLAmtInTB").Text = CDbl(dtPL.Rows(0)(1) - dtPL.Rows(0)(0)).ToString("0.00")
                        Else
                            ' With no P&L data, the expense and income captions and all the P&L
                            ' formulas are blanked.
                            CType(mReport.ReportDefinition.ReportObjects("txtExpenseInTrialBalance"), TextObject).Text = ""
                            CType(mReport.ReportDefinition.ReportObjects("txtIncomeInTrialBalance"), TextObject).Text = ""
                            mReport.DataDefinition.FormulaFields("f_ProfitOrLossinTB").Text = ""
                            mReport.DataDefinition.FormulaFields("f_ExpenseAmtInTB").Text = ""
                            mReport.DataDefinition.FormulaFields("f_IncomeAmtInTB").Text = ""
                            mReport.DataDefinition.FormulaFields("f_PLAmtInTB").Text = ""
                        End If
                    End If
                End If
            Catch Ex As Exception
            End Try


            Try
                ' Appending "" turns a missing BankShortName setting into an empty string before
                ' ToUpper. For one configured short name, the title reads Balance Sheet instead of
                ' Trial Balance.
                If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") + "").ToUpper = "LANLAZO" Then

                    CType(mReport.ReportDefinition.ReportObjects("Text17"), TextObject).Text = _
                    CType(mReport.ReportDefinition.ReportObjects("Text17"), TextObject).Text.Replace("Trial Balance", "Balance Sheet")
                End If
            Catch ex As Exception

            End Try


            Return mReport

        Catch ex As Exception
            ' Any error outside the inner Try blocks is rethrown wrapped with the method and
            ' module names.
            Throw LANVOVEXError(ex, "getTrialBalance", g_modName, True)
        Finally
            ' Releases the method's own tables; Dt, dtPL and mReport come from the caller and are
            ' not disposed here.
            If Not IsNothing(LiabilityDt) Then LiabilityDt.Clear() : LiabilityDt.Dispose() : LiabilityDt = Nothing
            If Not IsNothing(dtrev) Then dtrev.Clear() : dtrev.Dispose() : dtrev = Nothing
            If Not IsNothing(dv) Then dv.Dispose() : dv = Nothing
            If Not dtTemp Is Nothing Then dtTemp.Clear() : dtTemp.Dispose() : dtTemp = Nothing
            If Not RepObject Is Nothing Then RepObject = Nothing
        End Try
    End Function

#End Region

#Region "Get Supplementary Balance (Accounts Report)"

    'Get Supplementary Balance (Accounts Report)
    Public Function getSupplementary(ByVal DT As DataTable, ByVal DrCr As eSupplimentryOpt, ByVal PgBrk As Boolean, ByVal varDate As Date _
                    , ByVal mWorkingDate As Date _
                    , ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal BrCode As Integer = 0, Optional ByVal BrName As String = "", Optional ByVal showsecondDate As Boolean = False _
                    , Optional ByVal pIsDirectReport As Boolean = False, Optional ByVal mReport As ReportDocument = Nothing, Optional ByVal mByteReportType As Byte = ReportTypeEnum.Horizontal, Optional ByVal pForListing As Short = 0) As ReportDocument
        Dim RepObject As New clsCallReport
        Dim blnGetReport As Boolean

        Try

            Dim mDrCr As String = ""
            ' With pIsDirectReport the caller's report is used as passed; otherwise the
            ' Supplementary template is loaded and its report type replaces the argument.
            If pIsDirectReport Then
                blnGetReport = True
            Else
                blnGetReport = RepObject.GetReport(ReportId.Supplementary, _
                                RptFileTypeEnum.STIMULSOFT, True)
                mReport = RepObject.m_Report
                mByteReportType = RepObject.mByteReportType
            End If

            If blnGetReport = True Then
                ' Data is bound before the captions, so a missing text object in the Try below
                ' still leaves the rows bound.
                mReport.Database.Tables(0).SetDataSource(DT)
                Try
                    Dim varRegionDate As Object
                    Dim strRegionDate As String = ""
                    ' The region date is looked up for varDate only, and only when requested on a
                    ' non-landscape layout; no row or DBNull leaves it empty.
                    If showsecondDate And mByteReportType <> ReportTypeEnum.Landscape Then

                        Dim cmdString As String = "select  regionDate from RegionDateMst where englishdate = '" & GetDateStringForSQL(varDate, False) & "'"
                        AddToLog("getSupplementary", cmdString)
                        varRegionDate = ExecuteScalar(cmdString, True)

                        If IsNothing(varRegionDate) OrElse IsDBNull(varRegionDate) Then
                            strRegionDate = ""
                        Else
                            strRegionDate = " Region Date ( " & varRegionDate & " ) "
                        End If

                    End If

                    ' Both branches write the same captions and differ only in the branch shown:
                    ' head office shows BrCode (0 if omitted), any other branch shows its own
                    ' mBranchCode.
                    If mBranchCode = HOBRANCHCODE Then
                        With mReport
                            CType(.ReportDefinition.ReportObjects("Text10"), TextObject).Text = gStrRepHeader
                            ' CR, DR and CrAndDr each add a transaction-type suffix; any other
                            ' option leaves mDrCr empty.
                            If DrCr = eSupplimentryOpt.CR Then
                                mDrCr = ", Trn Type : Credit"
                            End If
                            If DrCr = eSupplimentryOpt.DR Then
                                mDrCr = ", Trn Type : Debit"
                            End If
                            If DrCr = eSupplimentryOpt.CrAndDr Then
                                mDrCr = ", Trn Type : Credit & Debit (Both)"
                            End If
                            ' pForListing 1 titles the page as a transaction listing and any other
                            ' value as the supplementary report, with the date in dd/MM/yyyy form.
                            If pForListing = 1 Then
                                Dim strTXT As String = "Transaction Listing Report - Date : " & varDate.ToString("dd/MM/yyyy") & strRegionDate & mDrCr
                                CType(.ReportDefinition.ReportObjects("Text23"), TextObject).Text = strTXT
                            Else
                                CType(.ReportDefinition.ReportObjects("Text23"), TextObject).Text = "Supplementry Report - Date : " & varDate.ToString("dd/MM/yyyy") & strRegionDate & mDrCr
                            End If
                            CType(.ReportDefinition.ReportObjects("Text24"), TextObject).Text = "User ID :" + UserID + "/" + CStr(TerminalId)
                            ' The branch caption reads "Branch : <code>  : <name>", with the name
                            ' from GetBranchName.
                            Dim BNAME As String = GetBranchName(BrCode)
                            CType(.ReportDefinition.ReportObjects("txtBranch"), TextObject).Text = "Branch : " & CStr(BrCode) & "  :" & " " & BNAME
                            ' Setting the formula to "1" turns on a page break per account type;
                            ' when PgBrk is False the layout's own formula value stays.
                            If PgBrk Then .DataDefinition.FormulaFields("NewPageAcType").Text = "1"

                        End With

                    Else

                        With mReport
                            CType(.ReportDefinition.ReportObjects("Text10"), TextObject).Text = gStrRepHeader
                            If DrCr = eSupplimentryOpt.CR Then
                                mDrCr = ", Trn Type : Credit"
                            End If
                            If DrCr = eSupplimentryOpt.DR Then
                                mDrCr = ", Trn Type : Debit"
                            End If
                            If DrCr = eSupplimentryOpt.CrAndDr Then
                                mDrCr = ", Trn Type : Credit & Debit (Both)"
                            End If
                            If pForListing = 1 Then
                                Dim strTXT As String = "Transaction Listing Report - Date : " & varDate.ToString("dd/MM/yyyy") & strRegionDate & mDrCr
                                CType(.ReportDefinition.ReportObjects("Text23"), TextObject).Text = strTXT
                            Else
                                CType(.ReportDefinition.ReportObjects("Text23"), TextObject).Text = "Supplementry Report - Date : " & varDate.ToString("dd/MM/yyyy") & strRegionDate & mDrCr
                            End If
                            CType(.ReportDefinition.ReportObjects("Text24"), TextObject).Text = "User ID :" + UserID + "/" + CStr(TerminalId)
                            Dim BNAME As String = GetBranchName(mBranchCode)
                            CType(.ReportDefinition.ReportObjects("txtBranch"), TextObject).Text = "Branch : " & CStr(mBranchCode) & "  :" & " " & BNAME
                            If PgBrk Then .DataDefinition.FormulaFields("NewPageAcType").Text = "1"
                        End With
                    End If
                Catch ex As Exception

                End Try


                Return mReport
            Else
                ' If the template was not loaded, Nothing is returned, unlike getTrialBalance.
                Return Nothing
            End If

        Catch ex As Exception
            ' Errors outside the caption Try block are rethrown wrapped with the method and module
            ' names.
            Throw LANVOVEXError(ex, "getSupplementary", g_modName, True)
        Finally

        End Try

    End Function

#End Region

End Class
