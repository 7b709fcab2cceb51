' Builds Crystal Reports documents for several banking reports: cash remittances for a month,
' suspense-account details, sanctioned limit accounts, loans advanced and recovered, and a
' limit-wise register. Each public Get method builds a SQL string with dates from
' GetDateStringForSQL and comma-separated code lists checked by SafeCodeList, loads it through the
' inherited OpenDataTable, and, when rows come back, asks clsCallReport.GetReport for a numbered
' template, binds the table and fills its header text objects. Two methods build their own
' DataTable row by row from several queries before binding. The constructors fill the bank and
' branch properties and compose gStrRepHeader, which every report writes into txtBrName. Callers
' learn that a report was produced when blnData becomes True; no method sets it False, and
' otherwise the function returns Nothing.
Option Explicit On
Imports CrystalDecisions
Imports System.Data
Imports System.Data.OleDb
Imports System.Configuration
Imports System.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums

Public Class clsAlrorenReport
    Inherits clsCommon
    Public gOuterJoin As String 'Keeps Outerjoin for Oracle
    ''' <summary>
    ''' Both constructors set RDBMSType from DBaseName() before any report method runs.
    ''' </summary>
    Public SqP As New clsSqlParser
    Public g_modName As String

    Private strViewerDetail As String
    Private strError As String = ""

    Private Const CURRENCYCONVERSION As Integer = 0
    Private Const POINTERREP As Integer = 9014
    Private Const POINTERREPSUM As Integer = 9016
    ''' <summary>
    ''' Composed once by the constructors as "bank, branch, city, state", e.g. "A, B, C, D"; setting
    ''' the properties later does not rebuild it.
    ''' </summary>
    Private gStrRepHeader As String

#Region "Properties Section "

    ''' <summary>
    ''' These four properties store nothing themselves; get and set go straight through to the gbl
    ''' fields, so every reader of those fields sees the change.
    ''' </summary>
    Public Property gBranchName() As String
        Get
            gBranchName = gblBranchName
        End Get

        Set(ByVal Value As String)
            gblBranchName = Value
        End Set
    End Property

    Public Property gBranchCity() As String
        Get
            gBranchCity = gblBranchCity
        End Get

        Set(ByVal Value As String)
            gblBranchCity = Value
        End Set
    End Property

    Public Property gBankName() As String
        Get
            gBankName = gblBankName
        End Get

        Set(ByVal Value As String)
            gblBankName = Value
        End Set
    End Property

    Public Property gBranchState() As String
        Get
            gBranchState = gblBranchState
        End Get

        Set(ByVal Value As String)
            gblBranchState = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Appends one entry to ClsSociety.log in the folder mapped from the "QueryType" app setting,
    ''' creating the folder first if needed. It needs HttpContext.Current, so it only works inside a
    ''' web request. Each entry is a dashed line, the current time, the function name and the query,
    ''' separated by CRLF.
    ''' </summary>
    Private Sub AddToLog(ByVal pFunctionName As String, ByVal pQuery As String)
        Dim fileno As Short
        Dim strDestFolder As String
        ' FreeFile hands out an unused file number; FileClose releases it so the next call can
        ' reuse one.
        fileno = FreeFile() 'next file number
        strDestFolder = HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("QueryType"))
        If Not IO.Directory.Exists(strDestFolder) Then
            IO.Directory.CreateDirectory(strDestFolder)
        End If

        FileOpen(fileno, strDestFolder & "\ClsSociety.log", OpenMode.Append)
        PrintLine(fileno, "--------" & vbCrLf & Now & vbCrLf & pFunctionName & vbCrLf & pQuery)
        FileClose(fileno)
    End Sub

    ''' <summary>
    ''' Used to check the code lists that are pasted into SQL IN clauses. Every comma-separated item
    ''' must parse as a Long after trimming, otherwise ArgumentException is thrown: "3, 7,12"
    ''' passes, while "3,a" and "3,,4" throw because "a" and the empty item fail TryParse. Nothing
    ''' or a blank string is returned as is without checking. A valid list is returned unchanged,
    ''' not trimmed.
    ''' </summary>
    Private Function SafeCodeList(ByVal pList As String) As String
        If pList Is Nothing OrElse pList.Trim() = "" Then
            Return pList
        End If
        For Each strItem As String In pList.Split(","c)
            Dim lngValue As Long
            If Not Long.TryParse(strItem.Trim(), lngValue) Then
                Throw New ArgumentException("Invalid code list.")
            End If
        Next
        Return pList
    End Function

    ''' <summary>
    ''' Takes bank name, state, city and branch name from the banking header that NewHeader reads
    ''' from the application base directory; ClientName1 becomes the bank and ClientName2 the
    ''' branch.
    ''' </summary>
    Public Sub New()
        SqP.RDBMSType = DBaseName()

        Dim objHeaderInfo As New General.NewHeader(General.NewHeader.Products.Banking, System.AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objHeaderInfo.ClientName1
        gBranchState = objHeaderInfo.State
        gBranchCity = objHeaderInfo.City
        gBranchName = objHeaderInfo.ClientName2
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        objHeaderInfo = Nothing
    End Sub

    ''' <summary>
    ''' Only the bank name comes from the header; branch name, city and state come from the
    ''' arguments, and they go into gStrRepHeader.
    ''' </summary>
    Public Sub New(ByVal strBranchName As String, ByVal strBranchCity As String, ByVal strBranchState As String)
        SqP.RDBMSType = DBaseName()

        Dim objHeaderInfo As New General.NewHeader(General.NewHeader.Products.Banking, System.AppDomain.CurrentDomain.BaseDirectory)
        gBankName = objHeaderInfo.ClientName1
        gBranchState = strBranchState
        gBranchCity = strBranchCity
        gBranchName = strBranchName
        gStrRepHeader = gBankName & ", " & gBranchName & ", " & gBranchCity & ", " & gBranchState
        objHeaderInfo = Nothing
    End Sub

    ''' <summary>
    ''' Reports cash remittance credits for the whole calendar month that contains mDate. Rows come
    ''' from two sources: the month table named by GetTrnMonthTableName and dailytransactions. Both
    ''' parts use the same filters, and each is joined to branchmaster for branch columns.
    ''' </summary>
    Public Function GetCashRemittanceReport(ByRef blnData As Boolean, ByVal mDate As Date, _
                  ByVal mUserId As String, ByVal mTerminalId As Integer, _
                  ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument
        Try

            Dim m_Dt As New DataTable
            Dim mFromDate, mToDate As Date
            Dim objTariff As New clsCallReport
            Dim strQuery As String
            ' For mDate = 15 Feb 2024 the range runs from 1 Feb 2024 to 29 Feb 2024, since
            ' DaysInMonth accounts for the leap year.
            mFromDate = DateSerial(mDate.Year, mDate.Month, 1)
            mToDate = DateSerial(mDate.Year, mDate.Month, Date.DaysInMonth(mDate.Year, mDate.Month))
            ' Both halves of the UNION ALL keep voucher type 2 taken from 2, credit side crdr=1,
            ' authorised rows, status other than 1 and type below 26. The final ORDER BY trndate,
            ' auto sorts the combined result.
            strQuery = "select a.*,c.* from " & GetTrnMonthTableName(mDate, True) & " A,branchmaster c " & _
                        "Where a.branchcode = c.code And  vouchertype = 2 And vouchertakenfrom = 2 and trndate between '" & GetDateStringForSQL(mFromDate, False) & _
                         "' and '" & GetDateStringForSQL(mToDate, False) & _
                         "' and Status<>1 and type<26 and crdr=1 and authorised=1 " & _
                         "Union All  " & _
                         "select a.*,c.* from dailytransactions A,branchmaster c   Where a.branchcode = c.code " & _
                         "And vouchertype = 2 And vouchertakenfrom = 2  and  trndate between '" & GetDateStringForSQL(mFromDate, False) & _
                         "' and '" & GetDateStringForSQL(mToDate, False) & _
                         "' and Status<>1 and type<26 and crdr=1 and  authorised=1 order by trndate,auto"
            m_Dt = Me.OpenDataTable(strQuery, m_Dt, "", True)
            ' With no rows, or when GetReport returns False, nothing is assigned: the function
            ' returns Nothing and blnData keeps the caller's value.
            If m_Dt.Rows.Count > 0 Then
                ' Template 11085 is also used by the non-reconciliation branch of
                ' GetSuspenseDetails.
                If objTariff.GetReport(11085, 2, True) = True Then
                    ' Only the first table of the template is bound; all report fields must come
                    ' from this one DataTable.
                    objTariff.m_Report.Database.Tables(0).SetDataSource(m_Dt)  'Set Dataset to report
                    CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' Shown as "user / terminal", e.g. "admin / 4".
                    CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    ' For February 2024 the title ends "February-2024"; the month name comes from
                    ' MonthName.
                    CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Cash Remmitance For The month of  " & MonthName(mDate.Month).ToString() & "-" & mDate.Year.ToString()
                    GetCashRemittanceReport = objTariff.m_Report
                    blnData = True
                End If
            End If
        Catch excp As Exception
            ' Any error is rethrown through LANVOVEXError with the method name and g_modName,
            ' so callers get that exception rather than the raw one.
            Throw LANVOVEXError(excp, "GetCashRemittanceReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists ibit entries for code mAcno, matched to daily and monthly transactions on dailyauto =
    ''' auto and the same trndate. Only rows with status 0, voucher type 6, authorised and dated
    ''' within the range are kept. OpeningBalance and ClosingBalance are literal 0 columns, so the
    ''' template finds those fields but they always hold 0.
    ''' </summary>
    Public Function GetSuspenseDetails(ByRef blnData As Boolean, ByVal mAcno As Long, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mReportOption As Integer, _
                   ByVal mUserId As String, ByVal mTerminalId As Integer, _
                   ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument
        Try
            Dim m_Dt As New DataTable
            Dim objTariff As New clsCallReport
            Dim strQuery As String

            ' Option 2 is the reconciliation layout, which has no branchmaster join and uses
            ' template 11086.
            If mReportOption = 2 Then
                'Reconcilation Report 
                strQuery = "select d.*,i.* , 0 as OpeningBalance, 0 as ClosingBalance from dailytransactions d, ibit i " & _
                            " Where i.dailyauto = d.auto And i.trndate = d.trnDate And d.status = 0 And vouchertype = 6  and i.authorised=1" & _
                            " and i.ibitcode = " & mAcno & " and d.trnDate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & _
                            "'  Union All select d.*,i.* , 0 as OpeningBalance, 0 as ClosingBalance from monthlytransactions d, ibit i " & _
                           " Where i.dailyauto = d.auto And i.trndate = d.trnDate And d.status = 0 And vouchertype = 6  and i.authorised=1 and i.ibitcode = " & mAcno & _
                           " and d.trnDate between '" & GetDateStringForSQL(mFromDate, False) & _
                           "' and '" & GetDateStringForSQL(mToDate, False) & "' order by i.trndate"
            Else
                ' Any other option also joins branchmaster on d.branchcode, adding branch columns,
                ' and later uses template 11085.
                strQuery = "select d.*,i.*,c.* , 0 as OpeningBalance, 0 as ClosingBalance from dailytransactions d,  ibit i,branchmaster c" & _
                           " Where i.dailyauto = d.auto And i.trndate = d.trnDate And  d.status = 0 And d.branchcode = c.code and vouchertype=6 and i.authorised=1 and " & _
                           " i.ibitcode = " & mAcno & " and d.trnDate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & _
                           "' Union All " & _
                           " select d.*,i.*,c.* , 0 as OpeningBalance, 0 as ClosingBalance from monthlytransactions d, ibit i,branchmaster c " & _
                           " Where i.dailyauto = d.auto And i.trndate = d.trnDate And d.status = 0 And vouchertype = 6 and i.authorised=1 and i.ibitcode = " & mAcno & _
                            " and d.branchcode = c.code and " & _
                           " d.trnDate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "' order by i.trndate"
            End If

            m_Dt = Me.OpenDataTable(strQuery, m_Dt, "", True)
            If m_Dt.Rows.Count > 0 Then
                If mReportOption = 2 Then   ' for Reconcilation
                    If objTariff.GetReport(11086, 2, True) = True Then
                        objTariff.m_Report.Database.Tables(0).SetDataSource(m_Dt)     'Set Dataset to report
                        CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                        ' The account code mAcno is shown in the title; txtRepTitle1 carries the
                        ' date range in dd/MM/yyyy.
                        CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Statement No. : 17   Suspence Account Of : " & mAcno
                        CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtRepTitle1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Details of suspence account as the date from : " & mFromDate.ToString("dd/MM/yyyy") & " To : " & mToDate.ToString("dd/MM/yyyy")
                        GetSuspenseDetails = objTariff.m_Report
                        blnData = True
                    End If
                    ' Jumps to AtEnd, the last statement before Catch, which ends the Try block.
                    GoTo AtEnd
                Else
                    If objTariff.GetReport(11085, 2, True) = True Then
                        objTariff.m_Report.Database.Tables(0).SetDataSource(m_Dt)     'Set Dataset to report
                        CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                        ' Combines the from-date's month and year with the to-date's year: 1 Apr
                        ' 2023 to 31 Mar 2024 gives "April-2023-2024".
                        CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Cash Remmitance For The month of  " & MonthName(mFromDate.Month).ToString() & "-" & mFromDate.Year.ToString() & "-" & mToDate.Year.ToString()
                        GetSuspenseDetails = objTariff.m_Report
                        blnData = True
                    End If
                End If
            End If
AtEnd:
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetSuspenseDetails", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists limit accounts sanctioned between the two dates. The customer code must be in mCode,
    ''' the purpose in mPurpose and the sub-purpose in mSubPurpose; all three lists pass through
    ''' SafeCodeList first, so a non-numeric item throws before any query runs.
    ''' </summary>
    Public Function GetIRDSGSYReport(ByRef blnData As Boolean, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mCode As String, ByVal mPurpose As String, _
                                     ByVal mSubPurpose As String, ByVal mReportOption As Integer, _
                                      ByVal mUserId As String, ByVal mTerminalId As Integer, _
                                     ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument
        Try
            Dim m_Dt As New DataTable
            Dim objTariff As New clsCallReport
            Dim strQuery As String

            ' Accounts with status 9 are excluded. b.Amount is negated and returned as both Limit
            ' and Amount, so a stored -50000 shows as 50000 in both fields.
            strQuery = "select c.alphacode,b.acno as Acno,e.Name as Society, " & _
                        " b.Sanctiondate as limitdate, " & _
                        " -b.Amount as Limit," & _
                        "ac.Purpose as PurpCode, p.descr as Purposedesc," & _
                        "b.noofunit, " & _
                        " -b.Amount as Amount,b.noofmember, b.Sanctiondate as sancdate, " & _
                        " c.AccountName ,  ac.subpurpose,m.descr as SubPurposeDesc" & _
                        " from accounts a,limitaccount b,accounttype c,  customer e" & _
                        ",purpose p,subpurpose m , AccountCodes ac" & _
                        " Where a.acno = ac.acno And  a.customernumber = e.code And a.acno = b.acno" & _
                        " And a.AcType = c.code And ac.Purpose = p.code  And a.Status <> 9" & _
                        " and ac.purpose in (" & SafeCodeList(mPurpose) & ") and e.code in (" & SafeCodeList(mCode) & ") " & _
                        " and b.sanctiondate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & _
                        "' and m.code=ac.subpurpose and ac.subpurpose in (" & SafeCodeList(mSubPurpose) & ")"

            m_Dt = Me.OpenDataTable(strQuery, m_Dt, "", True)

            If m_Dt.Rows.Count > 0 Then
                If objTariff.GetReport(11087, 2, True) = True Then
                    objTariff.m_Report.Database.Tables(0).SetDataSource(m_Dt)     'Set Dataset to report
                    CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    ' The title carries the working date, while txtSelection shows the sanction
                    ' date range that was actually queried.
                    CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loan Advance Register As On Date : " & mWorkingDate.ToString("dd/MM/yyyy")
                    CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtSelection"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date During :- " & mFromDate.ToString("dd/MM/yyyy") & " To " & mToDate.ToString("dd/MM/yyyy")
                    GetIRDSGSYReport = objTariff.m_Report
                    blnData = True
                End If
            End If

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetIRDSGSYReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' For each account of the types in mAcType that is open on mDate and not in status 9, one row
    ''' is built. It holds the balance at the fiscal-year start (1 April) and the receipts and
    ''' payments from then to mDate. Only monthlytransactions are summed for these totals. mSummary
    ''' changes only the title.
    ''' </summary>
    Public Function GetLoanAdvanceReport(ByRef blnData As Boolean, ByVal mDate As Date, _
                                ByVal mAcType As String, ByVal mSummary As Boolean, _
                                ByVal mUserId As String, ByVal mTerminalId As Integer, _
                                     ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument
        Try
            Dim strQuery As String
            Dim m_DtClosing As New DataTable
            Dim mFromDate As Date
            Dim objTariff As New clsCallReport
            Dim m_dBal As dBalances
            Dim row, rowType As DataRow
            ' January to March belong to the fiscal year that began the previous April: mDate 10
            ' Feb 2024 gives 1 Apr 2023, while 10 May 2024 gives 1 Apr 2024.
            If mDate.Month >= 1 And mDate.Month <= 3 Then
                mFromDate = CDate("01-Apr" & mDate.Year - 1)
            Else
                mFromDate = CDate("01-Apr" & mDate.Year)
            End If
            ' These column names are the fields template 11088 reads. Later Item lookups such as
            ' "Actype" and "ActypeCd" still resolve because DataTable column lookup falls back to
            ' case-insensitive matching.
            m_DtClosing.Columns.Add("Acno", GetType(Long))
            m_DtClosing.Columns.Add("Acnor", GetType(Long))
            m_DtClosing.Columns.Add("AcTypeCd", GetType(Integer))
            m_DtClosing.Columns.Add("AcType", GetType(Integer))
            m_DtClosing.Columns.Add("AcTypeName", GetType(String))
            m_DtClosing.Columns.Add("Accountname", GetType(String))
            m_DtClosing.Columns.Add("AlphaCode", GetType(String))
            m_DtClosing.Columns.Add("SanctionLimit", GetType(Double))
            m_DtClosing.Columns.Add("monthopeningbal", GetType(Double))
            m_DtClosing.Columns.Add("Debit", GetType(Double))
            m_DtClosing.Columns.Add("Credit", GetType(Double))

            'Fetch all the account of the society which are active as on date
            Dim m_Dt As New DataTable
            strQuery = "select a.acno as Acnr,a.acno,a.actype,t.accountname,a.customernumber,a.name, " & _
                            " a.openingdate,a.status,t.basetype,t.alphacode" & _
                            " from accounts a,accounttype t " & _
                            " where a.actype = t.code and a.actype in (" & SafeCodeList(mAcType) & ") and a.status <> 9 " & _
                            " and openingdate <= '" & GetDateStringForSQL(mDate, False) & "'"
            m_Dt = Me.OpenDataTable(strQuery, m_Dt, "", True)

            Dim dtFyTrn As DataTable

            ' One dBalances instance serves every account in the loop.
            m_dBal = New dBalances

            'For each account calculate Next Fiscal Year opening
            For Each row In m_Dt.Rows
                rowType = m_DtClosing.NewRow()
                rowType.Item("Acno") = row.Item("Acno")
                rowType.Item("Acnor") = row.Item("Acno")
                rowType.Item("Actype") = row.Item("Actype")
                rowType.Item("ActypeCd") = row.Item("Actype")
                rowType.Item("Actypename") = row.Item("Accountname")
                rowType.Item("AccountName") = row.Item("Name")
                rowType.Item("AlphaCode") = row.Item("AlphaCode")
                ' Stores what GetClosingBalForTheGivenDate returns for the fiscal-year start date
                ' and branch mBranchId.
                rowType.Item("monthopeningbal") = m_dBal.GetClosingBalForTheGivenDate(rowType.Item("Acno"), mFromDate, mBranchId)
                ' The outer query groups by acno so each account yields a single row carrying two
                ' correlated sums. Receipts are crdr below 4 and payments are crdr 4 or above,
                ' both limited to status 0 and type below 26 within the period. An account with no
                ' such transactions yields no row at all.
                strQuery = "Select acno,(select sum(amount) from monthlytransactions where crdr < 4 and " & _
                                " trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mDate, False) & "' and acno = m.acno and status = 0 and type < 26) as receipt, " & _
                                "  (select sum(amount) from monthlytransactions where crdr >= 4 and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mDate, False) & "' " & _
                                " and acno = m.acno and status = 0 and type < 26) as payment from monthlytransactions m where acno = " & (rowType.Item("Acno")) & " and trndate between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mDate, False) & "' and status = 0 And Type < 26 group by acno"
                dtFyTrn = Me.OpenDataTable(strQuery, New DataTable, "", True)
                ' With no row, SanctionLimit, Debit and Credit stay DBNull for that account, but
                ' the account is still added.
                If dtFyTrn.Rows.Count > 0 Then
                    ' SanctionLimit takes the raw payment sum, DBNull included, before Debit is
                    ' derived from the same value.
                    rowType.Item("SanctionLimit") = dtFyTrn.Rows(0).Item("Payment")

                    ' Only a positive sum is kept, so a payment of 5000 gives Debit 5000, while a
                    ' null or 0 total gives 0; Credit below follows the same rule with receipts.
                    If Not IsDBNull(dtFyTrn.Rows(0).Item("Payment")) AndAlso dtFyTrn.Rows(0).Item("Payment") > 0 Then
                        rowType.Item("Debit") = dtFyTrn.Rows(0).Item("Payment")
                    Else
                        rowType.Item("Debit") = 0
                    End If
                    If Not IsDBNull(dtFyTrn.Rows(0).Item("Receipt")) AndAlso dtFyTrn.Rows(0).Item("Receipt") > 0 Then
                        rowType.Item("Credit") = dtFyTrn.Rows(0).Item("Receipt")
                    Else
                        rowType.Item("Credit") = 0
                    End If
                End If
                m_DtClosing.Rows.Add(rowType)
            Next
            ' Rows exist whenever any account matched the first query, even if none had
            ' transactions.
            If m_DtClosing.Rows.Count > 0 Then
                If objTariff.GetReport(11088, 2, True) = True Then
                    objTariff.m_Report.Database.Tables(0).SetDataSource(m_DtClosing)     'Set Dataset to report
                    CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    If mSummary = True Then
                        CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loans Advanced / Recoverd / Balance Summary at the End of day : " & mDate.ToString("dd/MM/yyyy")
                    Else
                        CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Loans Advanced / Recoverd / Balance at the End of day : " & mDate.ToString("dd/MM/yyyy")
                    End If
                    GetLoanAdvanceReport = objTariff.m_Report
                    blnData = True
                End If
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetLoanAdvanceReport", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Merges per-account transaction totals up to mForDate with limit details for society
    ''' customers whose customer number is in mCode and whose purpose is in mPurpose. Accounts must
    ''' be opened on or before the date. Each limit account becomes one row; a missing transaction
    ''' total leaves Payment and Trdate empty.
    ''' </summary>
    Public Function GetLimitWiseRegister(ByRef blnData As Boolean, ByVal mForDate As Date, ByVal mCode As String, ByVal mPurpose As String, _
                                ByVal mUserId As String, ByVal mTerminalId As Integer, _
                                     ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument
        Try
            Dim dtData, m_DtFYInfo, dtRptData As New DataTable
            Dim objTariff As New clsCallReport
            Dim strQuery As String
            Dim row, rowType As DataRow
            dtRptData.Columns.Add("Acno", GetType(Integer))
            dtRptData.Columns.Add("Customerid", GetType(Integer))
            dtRptData.Columns.Add("Actype", GetType(String))
            dtRptData.Columns.Add("Alphacode", GetType(String))
            dtRptData.Columns.Add("Payment", GetType(Double))
            dtRptData.Columns.Add("Trdate", GetType(Date))
            dtRptData.Columns.Add("Societyname", GetType(String))
            dtRptData.Columns.Add("Purpose", GetType(String))
            dtRptData.Columns.Add("Limitdate", GetType(Date))
            dtRptData.Columns.Add("Limitrenewaldate", GetType(Date))
            dtRptData.Columns.Add("Limit", GetType(Double))
            dtRptData.Columns.Add("Drawingpower", GetType(Double))
            dtRptData.Columns.Add("Stockvalue", GetType(Double))
            dtRptData.Columns.Add("Margin", GetType(Double))
            dtRptData.Columns.Add("Insurance", GetType(Double))
            dtRptData.Columns.Add("Mortgage", GetType(Double))


            ' Sums all Amounts and takes the latest TrnDate per account in each table, then
            ' combines the two. For example, daily 200 on 5 Mar plus monthly 1000 last dated 28
            ' Feb gives Amount 1200 and TrnDate 5 Mar. GetIsNullForSQL supplies the function name
            ' that turns a null sum into 0.
            strQuery = "Select " & GetIsNullForSQL() & "(Sum(Amount),0) as Amount, Max(TrnDate) as TrnDate , Acno " & _
                        " from (select Sum(Amount) as Amount, Max(TrnDate) as TrnDate, Acno from dailytransactions d " & _
                        " Where d.trndate <= '" & GetDateStringForSQL(mForDate, False) & "' group by acno " & _
                        " Union All select Sum(Amount) as Amount, Max(TrnDate) as TrnDate, Acno " & _
                        " from monthlytransactions d Where d.trndate <= '" & GetDateStringForSQL(mForDate, False) & "' group by acno) a " & _
                        " group by acno"
            dtData = Me.OpenDataTable(strQuery, dtData, "", True)

            ' Aliases such as MarginValue, purdescr, ccode and climit keep columns apart that
            ' share names across the joined tables pulled in with *. Only customers whose basetype
            ' equals CustomerTypesEnum.Society are included.
            strQuery = "SELECT l.margin as MarginValue,a.acno as Acn,a.acno as acnum,p.descr as purdescr,p.*,A.*,l.*,i.*," & _
                            "c.code as ccode,  c.limit as climit,c.*,t.* FROM ACCOUNTS A,CUSTOMER C,limitAccount l,limitnature i, " & _
                            " Accounttype t ,purpose p , AccountCodes ac WHERE A.Acno = ac.Acno And a.customernumber = c.code " & _
                            " And a.AcNo = l.AcNo And a.actype = t.code and ac.purpose = p.code and l.LimitNature = i.code " & _
                            " and a.openingdate <= '" & GetDateStringForSQL(mForDate, False) & "' and c.basetype = " & CustomerTypesEnum.Society & " and a.custno in (" & SafeCodeList(mCode) & ") and  ac.purpose in (" & SafeCodeList(mPurpose) & ") order by a.acno"
            m_DtFYInfo = Me.OpenDataTable(strQuery, m_DtFYInfo, "", True)

            For Each row In m_DtFYInfo.Rows
                rowType = dtRptData.NewRow()
                ' dtData is grouped by acno, so this filter such as "Acno=101" matches at most one
                ' row.
                Dim foundRows() As DataRow = dtData.Select("Acno=" & row.Item("Acno"))
                rowType.Item("Acno") = row.Item("Acno")
                rowType.Item("CustomerId") = row.Item("ccode")
                rowType.Item("Actype") = row.Item("Actype")
                rowType.Item("AlphaCode") = row.Item("AlphaCode")
                If foundRows.Length > 0 Then
                    rowType.Item("Payment") = foundRows(0).Item("Amount")
                    rowType.Item("Trdate") = foundRows(0).Item("TrnDate")
                End If
                rowType.Item("Societyname") = row.Item("Name")
                rowType.Item("Purpose") = row.Item("purdescr")

                rowType.Item("Limitdate") = row.Item("SanctionDate")
                rowType.Item("Limitrenewaldate") = row.Item("renewalDate")
                ' Limit takes the customer's limit (c.limit), while drawing power, stock value and
                ' margin come from the limit account row.
                rowType.Item("Limit") = row.Item("climit")
                rowType.Item("Drawingpower") = row.Item("DrawingPower")
                rowType.Item("Stockvalue") = row.Item("Stockvalue")
                rowType.Item("Margin") = row.Item("MarginValue")
                ' Insurance and Mortgage are fixed at 0 for every row.
                rowType.Item("Insurance") = 0
                rowType.Item("Mortgage") = 0

                dtRptData.Rows.Add(rowType)
            Next

            If dtRptData.Rows.Count > 0 Then
                If objTariff.GetReport(11089, 2, True) = True Then
                    objTariff.m_Report.Database.Tables(0).SetDataSource(dtRptData)     'Set Dataset to report
                    CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    ' The title carries mForDate, the same cut-off used for the transaction
                    ' totals.
                    CType(objTariff.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Non Credit Society Statement of Limit Wise position at End of day : " & mForDate.ToString("dd/MM/yyyy")

                    GetLimitWiseRegister = objTariff.m_Report
                    blnData = True
                End If

            End If

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetLimitWiseRegister", g_modName, True)
        End Try
    End Function

End Class
