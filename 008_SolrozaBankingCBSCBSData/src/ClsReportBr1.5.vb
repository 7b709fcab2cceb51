' Builds Crystal Reports documents for branch-level listings: customers by group with their
' account and deposit balances, TDS payment and party summaries, the cheque book stock and
' despatch registers, and the other-payment and supplier registers. It also exposes pass-through
' properties for the branch and bank names. Each report method follows the same path: get a
' DataTable, either from its own SQL or from a data class, and stop with blndata False if the
' table has no rows. It then loads the layout through clsCallReport.GetReport, binds the table to
' the report's first database table and writes title, branch and user text into named text
' objects. On success blndata is set True and the loaded ReportDocument is returned; every early
' exit returns Nothing, so callers must check blndata first. Errors are wrapped by LANVOVEXError
' with the method name and g_modName and rethrown, after the Finally block has released the
' fetched tables.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine

Imports Solroza.Banking.CBS.Utils
Imports Solroza.Banking.CBS.Utils.GenFun
Imports Solroza.Banking.CBS.Structures
Imports Solroza.Banking.CBS.Enums

Partial Public Class ClsReportBr1
    Inherits clsCommon

    ''' <summary>
    ''' Lists the customers of one group, or of every group when pgroupid is 0. It gives one row per
    ''' qualifying account with its balance, sorted by customer code and then account number.
    ''' </summary>
    Public Function getCustomerGrpWise(ByRef blndata As Boolean, ByVal pgroupid As Integer, ByVal StrBranchName As String, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim m_Report As clsCallReport
        Dim m_Rs As DataTable
        Dim strSQL As String = ""
        m_Report = New clsCallReport
        Try
            ' The SQL Server text uses CASE and IsNull, while the Oracle text below builds the
            ' same columns with DECODE and nvl, so a column added to one must be added to the
            ' other.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then

                ' First half covers ordinary accounts, with Balance taken from
                ' AccountMaster.ClearBalance. A row is kept only when account and customer Status
                ' are not 9 (null counts as 0) and Authorised is 0 on both. The account type's
                ' currency must also match the account's. A BaseType of 3 gives 'Current', and a
                ' value outside 1 to 6 has no CASE arm, so ABaseType is NULL.
                strSQL = " select C.Code, C.Name, C.GroupNo, CM.Description as GDescription," & _
                            "CM.GroupLimit, C.Basetype as CBaseType, " & _
                            " ABaseType = case A.BaseType when 1 then 'GLPL' when 2 then 'Savings' " & _
                            " when 3 then 'Current' when 4 then 'Advances' when 5 then 'Loans' when 6 then 'Term Deposits' end, " & _
                            " AT.Alphacode, A.AcNo, A.CurrencyCode, AM.ClearBalance as Balance  " & _
                            " from Customer C, CustomerGroupMaster CM, Accounts A, AccountType AT, AccountMaster AM" &
                             " where C.GroupNo = CM.Code and C.Code = A.CustomerNumber and A.AcType = AT.Code and AM.AcNo = A.AcNo " & _
                            " And isnull(A.Status,0)<>9 And A.Authorised=0 And IsNull(C.Status,0)<>9 And  IsNull(C.Authorised,0)=0 " & _
                            " and AT.CurrencyCode = A.CurrencyCode "

            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' Same columns and filters as the SQL Server half, but the currency codes are
                ' compared through Upper, so 'abc' and 'ABC' match. DECODE has no default, so an
                ' unlisted BaseType also yields NULL.
                strSQL = " select C.Code, C.Name, C.GroupNo, CM.Description as GDescription," & _
                            "CM.GroupLimit, C.Basetype as CBaseType, " & _
                            " decode(A.BaseType ,1,'GLPL',2,'Savings',3,'Current',4,'Advances',5,'Loans',6,'Term Deposits') as ABaseType , " & _
                            " AT.Alphacode, A.AcNo, A.CurrencyCode, AM.ClearBalance as Balance  " & _
                            " from Customer C, CustomerGroupMaster CM, Accounts A, AccountType AT, AccountMaster AM" & _
                            " where C.GroupNo = CM.Code and C.Code = A.CustomerNumber and A.AcType = AT.Code and AM.AcNo = A.AcNo " & _
                            " And  nvl(A.Status,0)<>9 And A.Authorised=0 And nvl(C.Status,0)<>9 And  nvl(C.Authorised,0)=0 " & _
                            " and Upper(AT.CurrencyCode) = Upper(A.CurrencyCode) "

            End If

            ' Each SELECT in a UNION has its own WHERE clause, so the group filter is appended to
            ' each half separately. For pgroupid 5 this adds ' And CM.Code = 5'; 0 adds nothing
            ' and every group is listed.
            If pgroupid <> 0 Then
                strSQL = strSQL & " And CM.Code = " & pgroupid
            End If

            ' UNION ALL keeps every row from both halves, so an account found in both
            ' AccountMaster and Depositmaster is listed twice. Both SELECT lists must keep the
            ' same column count and order for the union to line up.
            strSQL = strSQL & " UNION ALL "

            'For Deposits

            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then

                ' Second half covers deposit accounts, with Balance taken from
                ' Depositmaster.DepositAmount. It filters on the deposit record's Status in place
                ' of the customer's Status and Authorised.
                strSQL = strSQL & " select C.Code, C.Name, C.GroupNo, CM.Description as GDescription," & _
                "CM.GroupLimit, C.Basetype as CBaseType, " & _
                " ABaseType = case A.BaseType when 1 then 'GLPL' when 2 then 'Savings' " & _
                " when 3 then 'Current' when 4 then 'Advances' when 5 then 'Loans' when 6 then 'Term Deposits' end, " & _
                " AT.Alphacode, A.AcNo, A.CurrencyCode, AM.DepositAmount as Balance " & _
                " from Customer C, CustomerGroupMaster CM, Accounts A, AccountType AT, Depositmaster AM " & _
                " Where C.GroupNo = CM.Code And C.Code = a.CustomerNumber And a.AcType = AT.Code  and AM.AcNo = A.AcNo" & _
                " And IsNull(A.Status,0)<>9 And A.Authorised=0 And IsNull(AM.Status,0)<>9 " & _
                " and AT.CurrencyCode = A.CurrencyCode "

            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                strSQL = strSQL & " select C.Code, C.Name, C.GroupNo, CM.Description as GDescription," & _
                            "CM.GroupLimit, C.Basetype as CBaseType, " & _
                             " decode(A.BaseType ,1,'GLPL',2,'Savings',3,'Current',4,'Advances',5,'Loans',6,'Term Deposits') as ABaseType , " & _
                            " AT.Alphacode, A.AcNo, A.CurrencyCode, AM.DepositAmount as Balance " & _
                            " from Customer C, CustomerGroupMaster CM, Accounts A, AccountType AT, Depositmaster AM " & _
                            " Where C.GroupNo = CM.Code And C.Code = a.CustomerNumber And a.AcType = AT.Code " & _
                            " and AM.AcNo = A.AcNo And nvl(A.Status,0)<>9 And  nvl(A.Authorised,0)=0 And nvl(AM.Status,0)<>9 " & _
                            " and AT.CurrencyCode = A.CurrencyCode "


            End If

            If pgroupid <> 0 Then
                strSQL = strSQL & " And CM.Code = " & pgroupid
            End If

            ' ORDER BY after a UNION sorts the combined result. The Oracle form names the output
            ' columns Code and AcNo unqualified; the SQL Server form uses the table-qualified
            ' names.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSQL = strSQL & " ORDER BY CODE, ACNO "
            Else
                strSQL = strSQL & " ORDER BY C.CODE, A.ACNO "
            End If

            Call AddToLog("getCustomerGrpWise", strSQL)

            m_Rs = OpenDataTable(strSQL, "", True)

            ' With no rows the report file is never loaded: blndata is cleared and the function
            ' returns Nothing.
            If m_Rs.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If

            ' GetReport loads the CustomerGrpWise layout into m_Report.m_Report. A False result
            ' ends with blndata False, and the Finally block then closes and disposes any report
            ' object that was created.
            If m_Report.GetReport(VSForReports.CustomerGrpWise, EnumClass.RptFileTypeEnum.Normal, True) Then
                m_Report.m_Report.Database.Tables(0).SetDataSource(m_Rs)

                With m_Report.m_Report

                    Try

                        ' All three header texts share one Try that swallows errors. If a named
                        ' object is missing from the layout, the texts after it are skipped
                        ' silently and the report is still returned.
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = StrBranchName
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Customer Group Wise List"
                        ' Str puts a leading space before a positive number, which Trim removes.
                        ' UserID 'ADMIN ' with TerminalId 7 gives 'User ID : ADMIN/7'.
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text1"), TextObject).Text = "User ID : " & (Trim(UserID) & "/" & Trim(Str(TerminalId)))

                    Catch ex As Exception

                    End Try

                End With

            Else
                blndata = False
                Exit Function
            End If
            ' blndata becomes True only after every step above has succeeded, and the Finally
            ' block reads it to decide whether to keep the report.
            blndata = True
            getCustomerGrpWise = m_Report.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getCustomerGrpWise", g_modName, True)
        Finally
            ' Only a run that ends with blndata False releases the report; on success the same
            ' ReportDocument is the return value and is left to the caller. Close is wrapped so
            ' that an error from it does not stop Dispose.
            If blndata = False Then
                If m_Report.m_Report IsNot Nothing Then
                    Try

                        m_Report.m_Report.Close()
                    Catch ex As Exception

                    End Try
                    m_Report.m_Report.Dispose()
                    m_Report.m_Report = Nothing
                    m_Report = Nothing

                End If
            End If

            ' The DataTable is cleared and disposed on every path, success included.
            If m_Rs Is Nothing = False Then
                m_Rs.Clear()
                m_Rs.Dispose()
                m_Rs = Nothing
            End If
        End Try

    End Function

    ''TDS Payment Summary and Party Summary
    Public Function getBrTDSSummary(ByRef blndata As Boolean, ByVal optrec As Integer, _
        ByVal vfdate As Date, ByVal vtdate As Date, ByVal strbrName As String, _
        ByVal mworkingdate As Date, ByVal UserID As String, ByVal TerminalId As Integer, _
        Optional ByVal StAcno As Double = 0, Optional ByVal EnAcno As Double = 0) _
        As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Builds either the TDS payment summary (optrec 1) or the TDS party summary for an account
        ' range (optrec 2). Any other optrec returns Nothing with blndata False. StAcno and EnAcno
        ' default to 0 and are used only by option 2.
        Dim m_Rs As DataTable
        Dim m_Report As clsCallReport
        Dim objTDS As dTDSMaster

        m_Report = New clsCallReport
        objTDS = New dTDSMaster

        Const PROC_NAME As String = "getBrTDSSummary"

        Try

            ' The two options run in opposite orders. Option 1 loads the report before fetching
            ' data, so an empty result must close and dispose the loaded report. Option 2 fetches
            ' first and loads the report only when rows exist.
            If optrec = 1 Then

                If m_Report.GetReport(VSForReports.bTaxDeductedSummary, EnumClass.RptFileTypeEnum.Normal, True) Then

                    ' The payment summary is filtered by the date range only.
                    m_Rs = objTDS.GetTDSPaymentSummary(vfdate, vtdate)

                    If m_Rs.Rows.Count <= 0 Then
                        blndata = False
                        m_Report.m_Report.Close()
                        m_Report.m_Report.Dispose()
                        Exit Function
                    End If

                    m_Report.m_Report.Database.Tables(0).SetDataSource(m_Rs)

                    With m_Report.m_Report
                        ' The dd/MMM/yyyy pattern shows the month as its abbreviated name.
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "TDS Payment Summary between Period " & Format$(vfdate, "dd/MMM/yyyy") & " to " & Format$(vtdate, "dd/MMM/yyyy")

                    End With

                Else
                    blndata = False
                    Exit Function
                End If

            ElseIf optrec = 2 Then


                ' The range bounds go straight to TDSPartySummary; if the caller leaves the
                ' defaults, both bounds are 0.
                m_Rs = objTDS.TDSPartySummary(vfdate, vtdate, CDbl(StAcno), CDbl(EnAcno))

                If m_Rs.Rows.Count <= 0 Then
                    blndata = False
                    Exit Function
                End If

                If m_Report.GetReport(VSForReports.bTDSPartySummary, EnumClass.RptFileTypeEnum.Normal, True) Then


                    m_Report.m_Report.Database.Tables(0).SetDataSource(m_Rs)

                    With m_Report.m_Report



                        ' The account bounds are Doubles joined into the text in their default
                        ' string form, so 1001 prints as '1001'.
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = _
                            "TDS Party Summary between Period " & Format$(vfdate, "dd/MMM/yyyy") & " to " & Format$(vtdate, "dd/MMM/yyyy") _
                            & " A/c No Between " & StAcno & " to " & EnAcno

                    End With
                Else
                    blndata = False
                    Exit Function
                End If

            Else
                blndata = False
                Exit Function
            End If

            ' This block runs for both options once the title is set. It writes gStrRepHeader into
            ' txtBrName and the working date into the page-footer txtSysDate. As elsewhere, one
            ' missing object skips the remaining texts.
            With m_Report.m_Report


                Try
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader   'Branch Name
                    CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date " & Format$(mworkingdate, "dd/MMM/yyyy")
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = "User Id " _
                            & UserID & "/" & CType(TerminalId, String)
                Catch ex As Exception

                End Try

            End With

            ' The report is handed back only after both the title and the shared header block were
            ' applied.
            blndata = True
            getBrTDSSummary = m_Report.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName, True)
        Finally
            ' Finally drops the data-class reference and releases the table; the report object is
            ' not touched here.
            If objTDS Is Nothing = False Then
                objTDS = Nothing
            End If

            If m_Rs Is Nothing = False Then
                m_Rs.Clear()
                m_Rs.Dispose()
                m_Rs = Nothing
            End If
        End Try

    End Function



    ''Property of Branch City
    Public Property gBranchCity() As String
        Get
            ' Get and Set pass straight through to gblBranchCity, with no checks or trimming.
            gBranchCity = gblBranchCity
        End Get
        Set(ByVal value As String)
            gblBranchCity = value
        End Set
    End Property

    ''Property of Bank Name
    Public Property gBankName() As String
        Get
            ' Reads gblBankName directly, so it returns whatever value was last assigned through
            ' the setter or elsewhere.
            gBankName = gblBankName
        End Get
        Set(ByVal value As String)
            gblBankName = value
        End Set
    End Property

    ''Property of Branch State
    Public Property gBranchState() As String
        Get
            ' Passes straight through to gblBranchState, with no validation of the value.
            gBranchState = gblBranchState
        End Get
        Set(ByVal value As String)
            gblBranchState = value
        End Set
    End Property

    ''Property of Branch Name
    Public Property gBranchName() As String
        Get
            ' Passes straight through to gblBranchName, with no validation of the value.
            gBranchName = gblBranchName
        End Get
        Set(ByVal value As String)
            gblBranchName = value
        End Set
    End Property
    ''' <summary>
    ''' Builds one branch's cheque book stock register from two tables: detail rows bound to the
    ''' main report and summary rows bound to the ChkBkSummary subreport. intype selects the variant
    ''' and title, and summary 1 hides the detail sections.
    ''' </summary>
    Public Function GetChqStockRegister(ByRef blndata As Boolean, ByVal summary As Integer, ByVal intype As Integer, ByVal intstdeno As Integer, ByVal intendeno As Integer, _
                                ByVal pblBankName As String, ByVal Branchid As Integer, ByVal userid As String, _
                                ByVal terminalid As Integer, ByVal workingdate As Date, ByVal pblCityName As String, _
                                ByVal pblBranchName As String, ByVal frmdate As Date, ByVal todate As Date) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim m_Rs As New DataTable
        Dim m_RsSummary As New DataTable
        Dim m_Report As New clsCallReport
        Dim objCBS As New dChequeBookStockTrnBr
        Const PROC_NAME As String = "GetChqStockRegister"
        Try
            ' Both tables are fetched with the same filter before the report is loaded. Only the
            ' detail table is checked for rows, so an empty summary still gives a report, while
            ' summary rows with no detail rows give none.
            m_Rs = objCBS.BrChqBookRegReport(intype, intstdeno, intendeno, Branchid, frmdate, todate)
            m_RsSummary = objCBS.BrChqBookSummaryReport(intype, intstdeno, intendeno, Branchid, frmdate, todate)

            If m_Rs.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If

            If m_Report.GetReport(VSForReports.ChequeBkStockReg, EnumClass.RptFileTypeEnum.Normal, True) Then

                ' The detail rows feed the main report's first table; the summary rows are bound
                ' separately to the subreport below.
                m_Report.m_Report.Database.Tables(0).SetDataSource(m_Rs)

                With m_Report.m_Report
                    ' The subreport binding is inside the swallowing Try. A layout without a
                    ' ChkBkSummary subreport therefore skips every section and text setting below
                    ' and still returns the report.
                    Try

                        ''Incase this report has subreports, set data for subreport here
                        .OpenSubreport("ChkBkSummary").Database.Tables(0).SetDataSource(m_RsSummary)

                        ' summary 1 suppresses the detail area, the report footer and the second
                        ' page-header section. Any other value sets all three explicitly visible.
                        If summary = 1 Then
                            .ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = True
                            .ReportDefinition.Areas("ReportFooterArea1").Sections(0).SectionFormat.EnableSuppress = True
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(1).SectionFormat.EnableSuppress = True
                        Else
                            .ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = False
                            .ReportDefinition.Areas("ReportFooterArea1").Sections(0).SectionFormat.EnableSuppress = False
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(1).SectionFormat.EnableSuppress = False
                        End If
                        ' intype 1, 2 and 3 each get their own title, and any other value leaves
                        ' txtRepTitle as stored in the layout. Now.Date has no time part, so
                        ' concatenation shows the date alone. That date comes from the machine
                        ' clock, not from workingdate.
                        If intype = 1 Then


                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Cheque Book Stock Register As on Date :" & Now.Date
                        ElseIf intype = 2 Then
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Cheque Book Stock Register (Issued) as on Date :" & Now.Date

                        ElseIf intype = 3 Then
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Cheque Book Stock Register (UnIssued) As on Date :" & Now.Date

                        End If
                        ' Bank, branch and city names are joined with single spaces into
                        ' txtBrName.
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
                        ' Trim$ turns terminalid into text, so 'ADMIN' and 7 give ' User ADMIN/7'.
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = " User " & (Trim$(userid) & "/" & Trim$(terminalid))

                        ' This stamp also comes from the machine clock and uses 24-hour time: a
                        ' run at 2:05 pm shows 'Time : 14:05'.
                        CType(.ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today().ToString("dd/MM/yyyy") & " Time : " & Now().ToString("HH:mm")
                    Catch ex As Exception

                    End Try
                End With
            Else
                blndata = False
                Exit Function
            End If

            blndata = True
            GetChqStockRegister = m_Report.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName, True)
        Finally
            ' Finally releases both the detail and the summary tables on every path.
            If objCBS Is Nothing = False Then
                objCBS = Nothing
            End If

            If m_Rs Is Nothing = False Then
                m_Rs.Clear()
                m_Rs.Dispose()
                m_Rs = Nothing
            End If

            If m_RsSummary Is Nothing = False Then
                m_RsSummary.Clear()
                m_RsSummary.Dispose()
                m_RsSummary = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Lists cheque books despatched to customers in an account-number range between two dates, for
    ''' one branch. mShowSecondDate goes to the data call. It also controls whether a
    ''' region-formatted second date appears in the title and whether DetailSection2 is shown.
    ''' </summary>
    Public Function getDespatchToCust(ByRef blndata As Boolean, ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, ByVal varstdate As Date, ByVal varendate As Date, ByVal branchid As Integer, ByVal bankname As String, ByVal branchname As String, ByVal cityname As String, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mShowSecondDate As Boolean = False) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objcbs As New dChequeBookStockTrnBr
        Dim m_Rs As New DataTable
        Dim m_Report As clsCallReport
        Dim m_RsFooter As New DataTable
        Dim stRD1 As String
        Dim stRD2 As String

        m_Report = New clsCallReport
        Const PROC_NAME As String = "getDespatchToCust"


        ' Both strings start empty, so without a second date the title carries only the plain
        ' dates.
        stRD1 = ""
        stRD2 = ""
        Try
            m_Rs = objcbs.DispatchToCustomerByBrReport(dblStAcNo, dblEnAcNo, varstdate, varendate, branchid, mShowSecondDate)

            If m_Rs.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If


            If m_Report.GetReport(VSForReports.ChkBkDespatch, EnumClass.RptFileTypeEnum.Normal, True) Then

                ' The region date strings are built only when mShowSecondDate is True and
                ' mByteReportType is not 2. Each becomes ' ( text ) ' and is placed right after
                ' its matching date in the title.
                If mShowSecondDate Then
                    If Not m_Report.mByteReportType = 2 Then
                        stRD1 = " ( " & GetRegionDateString(varstdate, True, 1, "", True) & " ) "
                        stRD2 = " ( " & GetRegionDateString(varendate, True, 1, "", True) & " ) "
                    End If
                End If
                m_Report.m_Report.Database.Tables(0).SetDataSource(m_Rs)
                With m_Report.m_Report
                    Try

                        ' Dates and account bounds use VB's default conversions. Without second
                        ' dates the title ends '... A/c No Between 100 To 200' for bounds 100 and
                        ' 200.
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Cheque Book Despatched to Customer between Date " & varstdate & stRD1 & " To " & varendate & stRD2 & " A/c No Between " & dblStAcNo & " To " & dblEnAcNo
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = "User Id " & userid & "/" & terminalid

                        ' DetailSection2 is turned on or off to match mShowSecondDate, but only
                        ' when mByteReportType is not 2. For type 2 the section keeps the setting
                        ' stored in the layout.
                        If mShowSecondDate Then
                            If m_Report.mByteReportType <> 2 Then
                                .ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = False
                            End If
                        Else
                            If Not m_Report.mByteReportType = 2 Then
                                .ReportDefinition.Sections("DetailSection2").SectionFormat.EnableSuppress = True
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                End With
            Else
                blndata = False
                Exit Function
            End If

            blndata = True
            getDespatchToCust = m_Report.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName, True)
        Finally
            ' Setting m_Report to Nothing drops only the wrapper reference; the ReportDocument
            ' already assigned as the return value stays with the caller.
            If objcbs Is Nothing = False Then
                objcbs = Nothing
            End If

            If m_Rs Is Nothing = False Then
                m_Rs.Clear()
                m_Rs.Dispose()
                m_Rs = Nothing
            End If

            If m_RsFooter Is Nothing = False Then
                m_RsFooter.Clear()
                m_RsFooter.Dispose()
                m_RsFooter = Nothing
            End If

            If m_Report Is Nothing = False Then
                m_Report = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Builds the other-payment register for one branch, filtered by account range, period and tax
    ''' pattern code. taxpatternname is used only in the title.
    ''' </summary>
    Public Function getBrOtherPayReg(ByRef blndata As Boolean, ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, ByVal varstdate As Date, ByVal varendate As Date, ByVal taxpattern As Integer, ByVal branchid As Integer, ByVal bankname As String, ByVal branchname As String, ByVal cityname As String, ByVal userid As String, ByVal terminalid As Integer, ByVal workingdate As Date, ByVal taxpatternname As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objcbs As New dChequeBookStockTrnBr
        Dim objOtherpay As New dTrnOthPayment
        Dim m_Rs As New DataTable
        Dim m_Report As New clsCallReport

        Const PROC_NAME As String = "getBrOtherPayReg"
        Try
            m_Rs = objOtherpay.RsForBankPayRegister(dblStAcNo, dblEnAcNo, varstdate, varendate, taxpattern, branchid)

            ' An empty result stops before the layout is loaded, leaving blndata False and the
            ' return value Nothing.
            If m_Rs.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If

            If m_Report.GetReport(VSForReports.NonBankingPayReg, EnumClass.RptFileTypeEnum.Normal, True) Then
                m_Report.m_Report.Database.Tables(0).SetDataSource(m_Rs)
                With m_Report.m_Report
                    Try

                        ' Bounds 1 and 99999 give 'Other Payment Register From A/c No.: 1 To A/c
                        ' No: 99999', followed by the period and the tax pattern name.
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Other Payment Register From A/c No.: " & dblStAcNo & " To A/c No: " & dblEnAcNo & _
                        " And Period From " & varstdate & " To :" & varendate & _
                        " Of Tax Pattern " & taxpatternname
                        ' Here the header object is txtBankName rather than txtBrName, and
                        ' txtUserId shows only 'user/terminal' with no label.
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = (userid & "/" & terminalid)

                    Catch ex As Exception

                    End Try
                End With
            Else
                blndata = False
                Exit Function
            End If

            blndata = True
            getBrOtherPayReg = m_Report.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName, True)
        Finally
            ' Finally drops the data-class and wrapper references and disposes the table; the
            ' returned report is not affected.
            If objcbs Is Nothing = False Then
                objcbs = Nothing
            End If
            If objOtherpay Is Nothing = False Then
                objOtherpay = Nothing
            End If
            If m_Report Is Nothing = False Then
                m_Report = Nothing
            End If
            If m_Rs Is Nothing = False Then
                m_Rs.Clear()
                m_Rs.Dispose()
                m_Rs = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as getBrOtherPayReg, but the supplier register spans the branch range
    ''' fromBranchId to toBranchId.
    ''' </summary>
    Public Function getSupplierReg(ByRef blndata As Boolean, ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, ByVal varstdate As Date, ByVal varendate As Date, ByVal taxpattern As Integer, ByVal fromBranchId As Integer, ByVal toBranchId As Integer, ByVal bankname As String, ByVal branchname As String, ByVal cityname As String, ByVal userid As String, ByVal terminalid As Integer, ByVal workingdate As Date, ByVal taxpatternname As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objcbs As New dChequeBookStockTrnBr
        Dim objOtherpay As New dTrnOthPayment
        Dim m_Rs As New DataTable
        Dim m_Report As New clsCallReport

        Const PROC_NAME As String = "getSupplierReg"
        Try
            ' workingdate is passed to the data call along with the period, but the title shows
            ' only varstdate and varendate.
            m_Rs = objOtherpay.RsForSupplierRegister(dblStAcNo, dblEnAcNo, workingdate, varstdate, varendate, taxpattern, fromBranchId, toBranchId)

            ' No supplier rows means no report: blndata stays False and Nothing is returned.
            If m_Rs.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If

            If m_Report.GetReport(VSForReports.mSupplierReg, EnumClass.RptFileTypeEnum.Normal, True) Then
                m_Report.m_Report.Database.Tables(0).SetDataSource(m_Rs)
                With m_Report.m_Report
                    Try

                        ' The range is labelled 'No.' rather than 'A/c No.', so bounds 1 and 500
                        ' read 'Supplier Register From No.: 1 To No: 500'.
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Supplier Register From No.: " & dblStAcNo & " To No: " & dblEnAcNo & _
                        " And Period From " & varstdate & " To :" & varendate & _
                        " Of Tax Pattern " & taxpatternname
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), TextObject).Text = gStrRepHeader
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), TextObject).Text = (userid & "/" & terminalid)

                    Catch ex As Exception

                    End Try
                End With
            Else
                blndata = False
                Exit Function
            End If

            ' Success is signalled only after binding and the header texts; a missing header
            ' object does not change this.
            blndata = True
            getSupplierReg = m_Report.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, PROC_NAME, g_modName, True)
        Finally
            If objcbs Is Nothing = False Then
                objcbs = Nothing
            End If
            If objOtherpay Is Nothing = False Then
                objOtherpay = Nothing
            End If
            If m_Report Is Nothing = False Then
                m_Report = Nothing
            End If
            ' The result table is cleared and disposed on every path, including the early exits
            ' above.
            If m_Rs Is Nothing = False Then
                m_Rs.Clear()
                m_Rs.Dispose()
                m_Rs = Nothing
            End If
        End Try
    End Function

End Class
