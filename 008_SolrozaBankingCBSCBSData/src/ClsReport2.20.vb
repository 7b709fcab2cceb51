' Builds three Crystal Reports registers: deposits filtered by interest rate, account
' interest-rate registers, and lien registers. Each method follows the same path. It loads a
' numbered report template through clsCallReport.GetReport, then builds a SQL query from its
' filter arguments. It logs the query with AddToLog and runs it with OpenDataTable. The resulting
' DataTable is bound to the template's first table, and the header and footer text objects are
' filled. A ByRef flag tells the caller whether rows were found, and Nothing is returned when they
' were not. Exceptions are wrapped by LANVOVEXError and rethrown, and the helpers used
' (gStrRepHeader, HOBRANCHCODE, GetDateStringForSQL, GetIsNullForSQL) come from the inherited
' clsCommon.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports System.Data
Imports System.Data.OracleClient
Partial Public Class ClsReport2
	Inherits clsCommon

    ''' <summary>
    ''' Returns the deposit register for template 45, grouped by scheme then rate when mintScheme is
    ''' 1, or by rate then scheme when it is 2. mShowSecondDate adds a region-calendar date column
    ''' and region dates in the heading, except for report type 2. blndata is written only after the
    ''' template loads; if GetReport fails, the caller's flag keeps its previous value and Nothing
    ''' is returned.
    ''' </summary>
    Public Function GetInterestRate(ByRef blndata As Boolean, ByVal mintExceptionRep As Short, ByVal mintScheme As Short, ByVal mdblStAcNo As Long, ByVal mdblEndAcNo As Long, ByVal mvrstDepDate As Date, ByVal mvrEndDepDate As Date, ByVal mcurStInterestRate As Decimal, ByVal mcurEndInterestRate As Decimal, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal baseType As Short = 0, Optional ByVal currencyCode As String = "") As ReportDocument
        Dim rh As DataTable = New DataTable()
        Dim cbsReport As New clsCallReport()
        Dim lstrName As String = ""
        Dim lstrHeading, lstrSQL As String
        Dim lstrRegionDate As String = ""
        Dim lstrRegionDateStart As String = ""
        Dim lstrRegionDateEnd As String = ""

        Try
            GetInterestRate = Nothing
            ' When template 45 cannot be loaded, every step below is skipped and the Nothing set
            ' above is the result.
            If cbsReport.GetReport(45, EnumClass.RptFileTypeEnum.Crystal, True) Then
                ' These strings stay empty unless region dates are wanted and the report type is
                ' not 2, so the heading then shows only the ordinary dates. Each string is wrapped
                ' in spaced brackets so it can be appended directly after its date.
                If mShowSecondDate = True And cbsReport.mByteReportType <> 2 Then
                    lstrRegionDate = " ( " & GetRegionDateString(mWorkingDate, True, 1, "", True) & " ) "
                    lstrRegionDateStart = " ( " & GetRegionDateString(mvrstDepDate, True, 1, "", True) & " ) "
                    lstrRegionDateEnd = " ( " & GetRegionDateString(mvrEndDepDate, True, 1, "", True) & " ) "
                End If

                ' The aliases here (dacno, schemealpha, schemename, installmentfrequency and so
                ' on) are the field names the template binds to, so renaming one breaks the report
                ' layout.
                lstrSQL = " select a.DepositNumber,a.Acno As dacno,b.alphacode As schemealpha, b.accountname as schemename,c.name,  c.ledger,a.receiptnumber,a.depositamount,a.depositdate,a.periodmonth,a.perioddays,a.interestrate,  a.interestfrequency as installmentfrequency,a.installmentamount,a.dueinstallament,a.installmentpaiddate,a.interestamount,a.interestpaid,a.cummulativetax,b.CurrencyCode "
                ' For report types other than 2, an oDepositDate column is always returned: the
                ' looked-up region date, or an empty string. The row shape therefore stays the
                ' same whichever way the heading option is set.
                If mShowSecondDate = True Then
                    If cbsReport.mByteReportType <> 2 Then
                        lstrSQL = lstrSQL & " , (Select RegionDate from regiondatemst where englishdate = a.depositdate) as oDepositDate"
                    End If
                Else
                    If cbsReport.mByteReportType <> 2 Then
                        lstrSQL = lstrSQL & " , '' as oDepositDate"
                    End If

                End If

                ' Accounts are matched to their scheme on both the code and the currency, with the
                ' currency compared case-insensitively on each side.
                lstrSQL = lstrSQL & " from depositmaster a,accounttype b ,accounts c Where a.Scheme = b.Code And a.acno = c.acno and UPPER(b.CurrencyCode) = UPPER(c.CurrencyCode) And  b.Code = c.Actype "
                lstrSQL = lstrSQL & " and c.basetype=" & baseType
                ' "ALL" drops the currency filter. Otherwise single quotes are doubled so the
                ' value stays inside its SQL literal.
                If currencyCode <> "ALL" Then
                    lstrSQL = lstrSQL & " and c.currencyCode='" & Replace(currencyCode, "'", "''") & "'"
                End If

                ' All three ranges use BETWEEN, so both ends are inclusive. Status 9 is excluded
                ' on both the account and the deposit, and a null status counts as 0 so those rows
                ' are kept.
                lstrSQL = lstrSQL & " and a.acno Between " & mdblStAcNo & " And " & mdblEndAcNo & " and a.depositdate between '" & GetDateStringForSQL(mvrstDepDate, False) _
                & "' and '" & GetDateStringForSQL(mvrEndDepDate, False) & "' and  a.interestrate Between " & mcurStInterestRate & " And " & mcurEndInterestRate & " And " _
                & GetIsNullForSQL() & "(c.status,0) <> 9 And " & GetIsNullForSQL() & "(a.status,0) <> 9 "
                ' The head-office branch code sees deposits from every branch, while any other
                ' branch is limited to its own rows.
                If mBranchCode <> HOBRANCHCODE Then
                    lstrSQL = lstrSQL & " and a.branchcode =" & mBranchCode
                End If
                ' This sort order must match the group sections enabled below. Any other
                ' mintScheme value adds no ORDER BY and leaves the heading prefix empty.
                If mintScheme = 1 Then
                    lstrSQL = lstrSQL & " order by b.alphacode,a.interestrate,a.acno"
                ElseIf mintScheme = 2 Then
                    lstrSQL = lstrSQL & " order by a.interestrate,b.alphacode,a.acno"
                End If

                AddToLog("GetInterestRate", lstrSQL)
                rh = Me.OpenDataTable(lstrSQL, "", True)
                ' With no rows, the flag is cleared and no report is returned, so the caller can
                ' show a no-data message instead.
                If rh.Rows.Count <= 0 Then
                    blndata = False
                    GetInterestRate = Nothing
                    Exit Function
                End If
                ' Only table 0 of the template is fed. The template's fields must therefore all
                ' come from this single query.
                cbsReport.m_Report.Database.Tables(0).SetDataSource(rh)
                ' Group area 1 serves scheme-first grouping and area 2 serves rate-first grouping.
                ' Exactly one pair is shown, so the totals follow the chosen sort order.
                If mintScheme = 1 Then
                    lstrHeading = "Interest Rate Schemewise/Ratewise "
                    cbsReport.m_Report.ReportDefinition.Areas("GroupHeaderArea1").AreaFormat.EnableSuppress = False
                    cbsReport.m_Report.ReportDefinition.Areas("GroupFooterArea1").AreaFormat.EnableSuppress = False
                    cbsReport.m_Report.ReportDefinition.Areas("GroupHeaderArea2").AreaFormat.EnableSuppress = True
                    cbsReport.m_Report.ReportDefinition.Areas("GroupFooterArea2").AreaFormat.EnableSuppress = True
                ElseIf mintScheme = 2 Then
                    lstrHeading = "Interest Rate Ratewise/Schemewise "
                    cbsReport.m_Report.ReportDefinition.Areas("GroupHeaderArea1").AreaFormat.EnableSuppress = True
                    cbsReport.m_Report.ReportDefinition.Areas("GroupFooterArea1").AreaFormat.EnableSuppress = True
                    cbsReport.m_Report.ReportDefinition.Areas("GroupHeaderArea2").AreaFormat.EnableSuppress = False
                    cbsReport.m_Report.ReportDefinition.Areas("GroupFooterArea2").AreaFormat.EnableSuppress = False
                End If
                ' For example, accounts 100 to 200 with rates 5 to 8 give "...Register For A/c
                ' Between 100 200 And DepositDate Between ... And Interest Rate Between 5 And 8 As
                ' On ...". The deposit dates use the default Date-to-string conversion, while the
                ' working date has a fixed format.
                lstrHeading = lstrHeading & "Register For A/c Between " & mdblStAcNo & " " & mdblEndAcNo
                lstrHeading = lstrHeading & " And DepositDate Between " & mvrstDepDate & lstrRegionDateStart & " And " & mvrEndDepDate & lstrRegionDateEnd
                lstrHeading = lstrHeading & " And Interest Rate Between " & mcurStInterestRate & " And " & mcurEndInterestRate
                ' The working date is forced to dd/MM/yyyy with en-US culture, so it reads the
                ' same whatever the machine's regional settings are.
                lstrHeading = lstrHeading & " As On " & mWorkingDate.ToString("dd/MM/yyyy", New System.Globalization.CultureInfo("en-US")) & lstrRegionDate
                CType(cbsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = Me.gStrRepHeader
                CType(cbsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = lstrHeading
                CType(cbsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & userid & "/" & terminalid
                CType(cbsReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Now.ToString("dd/MM/yyyy", New System.Globalization.CultureInfo("en-US")) & " Time : " & Now.ToString("HH:mm")
                ' The oDepositDate1 field is shown or hidden to match whether the query filled it
                ' with real region dates.
                If mShowSecondDate = True Then
                    If cbsReport.mByteReportType <> 2 Then
                        cbsReport.m_Report.ReportDefinition.Sections.Item("DetailSection1").ReportObjects.Item("oDepositDate1").ObjectFormat.EnableSuppress = False
                    End If
                Else
                    If cbsReport.mByteReportType <> 2 Then
                        cbsReport.m_Report.ReportDefinition.Sections.Item("DetailSection1").ReportObjects.Item("oDepositDate1").ObjectFormat.EnableSuppress = True
                    End If
                End If

                ' The flag is set only once the report is fully configured, so a true value always
                ' comes with a non-Nothing document.
                blndata = True
                GetInterestRate = cbsReport.m_Report
            End If
            rh = Nothing
            cbsReport = Nothing
        Catch ex As Exception
            ' Every failure above, including a missing report object name, is rethrown through
            ' LANVOVEXError under this method's name.
            Throw LANVOVEXError(ex, "GetInterestRate", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the rate register from template 53 for accounts mStartAcNo through mEndAcNo, with
    ''' the rates in force on mWorkingDate. When the start account is greater than the end, nothing
    ''' is queried, Nothing is returned and blndata is left untouched. The rate bounds are optional
    ''' filters.
    ''' </summary>
    Public Function GetMRateRegister(ByRef blndata As Boolean, ByVal mStartAcNo As Long, ByVal mEndAcNo As Long, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal baseType As Short = 0, Optional ByVal currencyCode As String = "", Optional ByVal mcurStInterestRate As Decimal = 0, Optional ByVal mcurEndInterestRate As Decimal = 0) As ReportDocument
        Dim cbsReport As New clsCallReport()
        Dim rh As DataTable = New DataTable()
        Dim lstrSQL As String
        Try
            GetMRateRegister = Nothing
            If mStartAcNo <= mEndAcNo Then
                If cbsReport.GetReport(53, EnumClass.RptFileTypeEnum.Crystal, True) Then
                    ' baseType 2 reads one rate from the credit rate pattern linked to the account
                    ' master. Every other base type reads up to five amount and rate slabs from
                    ' intratemaster.
                    Select Case baseType
                        Case 2
                            lstrSQL = " select b.alphacode as alpha, c.name as acname, a.acno,1 ratetype,  cr.amount1 as debitamount1,cr.rate1 as debitrate1,b.CurrencyCode " & _
                                      " from accounttype b, accounts c,accountmaster a  left outer join creditratepattern cr on a.crpattern = cr.code  and cr.startingdate <='" & GetDateStringForSQL(mWorkingDate, False) & "' and cr.endingdate >='" & GetDateStringForSQL(mWorkingDate, False) & "' where a.acno=c.acno and c.actype=b.code and UPPER(b.CurrencyCode) = UPPER(c.CurrencyCode) and a.acno between " & mStartAcNo & " and " & mEndAcNo & " and  " & GetIsNullForSQL() & "(c.status,0) <>9  and c.basetype=2"
                            ' Here both bounds must be non-zero to filter. For example, 0 to 5
                            ' applies no rate filter in this branch, while the branch below would
                            ' filter rate1 through rate5 between 0 and 5.
                            If mcurStInterestRate <> 0 And mcurEndInterestRate <> 0 Then
                                lstrSQL = lstrSQL & " and cr.rate1  between " & mcurStInterestRate & " and " & mcurEndInterestRate
                            End If
                        Case Else
                            ' Only rate rows whose start and end dates enclose the working date
                            ' are used, and rows whose five rates are all zero are skipped.
                            lstrSQL = " select b.alphacode as alpha, c.name as acname, a.acno,a.ratetype,  a.amount1 as debitamount1,a.rate1 as debitrate1,a.amount2 as debitamount2,a.rate2 as debitrate2, " & _
                                      " a.amount3 as debitamount3,a.rate3 as debitrate3,a.amount4 as debitamount4,a.rate4 as debitrate4, " & _
                                      " a.amount5 as debitamount5,a.rate5 as debitrate5,b.CurrencyCode " & _
                                      " from intratemaster a, accounttype b, accounts c " & _
                                      " where a.acno=c.acno and c.actype=b.code and UPPER(b.CurrencyCode) = UPPER(c.CurrencyCode) and a.acno between " & mStartAcNo & " and " & mEndAcNo & " and a.startingdate <='" & GetDateStringForSQL(mWorkingDate, False) & "' " & _
                                      " and a.endingdate >='" & GetDateStringForSQL(mWorkingDate, False) & "'  and  " & GetIsNullForSQL() & "(c.status,0) <>9 " & _
                                      " and (a.rate1 <> 0 or a.rate2 <> 0 or a.rate3 <> 0 or a.rate4 <> 0 or a.rate5 <> 0) "
                            ' An account qualifies if any one of its five slab rates falls inside
                            ' the range.
                            If mcurStInterestRate <> 0 Or mcurEndInterestRate <> 0 Then
                                lstrSQL = lstrSQL & " and (a.rate1 between " & mcurStInterestRate & " and " & mcurEndInterestRate & _
                                                     " or a.rate2 between " & mcurStInterestRate & " and " & mcurEndInterestRate & _
                                                     " or a.rate3 between " & mcurStInterestRate & " and " & mcurEndInterestRate & _
                                                     " or a.rate4 between " & mcurStInterestRate & " and " & mcurEndInterestRate & _
                                                     " or a.rate5 between " & mcurStInterestRate & " and " & mcurEndInterestRate & ")"
                            End If
                            ' This branch adds the base-type filter here because its query text
                            ' does not include one, unlike the baseType 2 query.
                            lstrSQL = lstrSQL & " and c.basetype=" & baseType
                    End Select

                    If currencyCode <> "ALL" Then
                        lstrSQL = lstrSQL & " and c.currencyCode='" & Replace(currencyCode, "'", "''") & "'"
                    End If

                    If mBranchCode <> HOBRANCHCODE Then
                        lstrSQL = lstrSQL & " and a.branchcode =" & mBranchCode
                    End If

                    ' Rows are sorted by scheme base type, then scheme code, then account, which
                    ' gives the grouping order the template expects.
                    lstrSQL = lstrSQL & " order by b.basetype,b.code,a.acno "

                    AddToLog("GetMRateRegister", lstrSQL)
                    rh = OpenDataTable(lstrSQL, "", True)
                    If rh.Rows.Count <= 0 Then
                        blndata = False
                        GetMRateRegister = Nothing
                        Exit Function
                    End If
                    cbsReport.m_Report.Database.Tables(0).SetDataSource(rh)
                    ' Errors while setting the header texts are swallowed, so a template without
                    ' one of these objects still produces the report.
                    Try
                        CType(cbsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBr"), TextObject).Text = Me.gStrRepHeader
                        CType(cbsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Rate Register For A/c Between " & mStartAcNo & " To " & mEndAcNo
                        CType(cbsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & userid & "/" & terminalid
                    Catch ex As Exception
                    End Try
                    blndata = True
                    GetMRateRegister = cbsReport.m_Report
                    rh = Nothing
                    cbsReport = Nothing
                    Exit Function
                End If
                ' Reached only when template 53 fails to load, and the flag is cleared in that
                ' case.
                blndata = False
                GetMRateRegister = Nothing
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMRateREgister", g_modName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the lien register from template 17. mLienType 1 selects liens cancelled in the date
    ''' range, 2 selects liens noted and still open, and 3 selects open liens whose deposit matures
    ''' in the range. Any other value selects liens noted in the range whether cancelled or not. The
    ''' head-office branch can narrow the results with mstBrCode to mEndBrCode.
    ''' </summary>
    Public Function GetLienRegister(ByRef blnDataChk As Boolean, ByVal mLienType As Short, ByVal mStAcNo As Long, ByRef mEndAcNo As Long, ByVal mStDate As Date, ByVal mEndDate As Date, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal mstBrCode As Integer = 0, Optional ByVal mEndBrCode As Integer = 0, Optional ByVal pIncClosed As Short = 0) As ReportDocument
        Dim rh As DataTable = New DataTable()

        Dim lstrSQL, mMatDtSQL, lstrDtSQL, lstrMatDtSQL, lstrRegionDate As String
        Dim strHead, mRepTitle As Object

        Dim objDtChk As Object
        Dim cbsReport As New clsCallReport()
        Dim lstrSQLDtCheck As String
        Try
            GetLienRegister = Nothing
            If cbsReport.GetReport(17, EnumClass.RptFileTypeEnum.Crystal, True) Then
                If mLienType < 0 And mLienType > 2 Then
                    Exit Function
                Else
                    ' Each lien type sets three values that must agree: the report option text,
                    ' the title word, and the date clause appended to the WHERE part of the query.
                    If mLienType = 1 Then
                        strHead = "Lien Canceled between date from " & GetDateStringForSQL(mStDate, False) & " to " & GetDateStringForSQL(mEndDate, False) & ""
                        mRepTitle = "Lien Canceled"
                        lstrDtSQL = " and Canceldate between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "'"
                    ElseIf mLienType = 2 Then
                        strHead = "Lien Noted between date from " & GetDateStringForSQL(mStDate, False) & " to " & GetDateStringForSQL(mEndDate, False) & ""
                        mRepTitle = "Lien Noted"
                        lstrDtSQL = " and notingdate between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "' and canceldate is null"
                    ElseIf mLienType = 3 Then
                        strHead = "Lien Due between date from " & GetDateStringForSQL(mStDate, False) & " to " & GetDateStringForSQL(mEndDate, False) & ""
                        mRepTitle = "Lien Due"
                        lstrDtSQL = " and DM.MaturityDate between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "' and canceldate is null"
                    Else
                        strHead = "Lien Noted/Cancelled between date from " & GetDateStringForSQL(mStDate, False) & " to " & GetDateStringForSQL(mEndDate, False)
                        mRepTitle = "Lien Noted/Cancelled"
                        lstrDtSQL = " and notingdate between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEndDate, False) & "'"
                    End If
                    ' The bank-wide ShowSecondDate setting decides whether region dates are looked
                    ' up. It is also returned as a column so the template can decide what to
                    ' display.
                    lstrSQLDtCheck = "select ShowSecondDate from BankParameters "
                    objDtChk = ExecuteScalar(lstrSQLDtCheck, True)
                    ' A missing row or a null setting is treated the same as 0. The three
                    ' region-date columns are then empty strings so the template fields still
                    ' bind.
                    If IsNothing(objDtChk) OrElse IsDBNull(objDtChk) Then
                        lstrRegionDate = "0 as ShowSecondDate, '' as notingRegionDate,'' as effectiveRegionDate,'' as cancelRegionDate, "
                    Else
                        ' With Option Strict Off, this comparison is late-bound against whatever
                        ' type the database returned.
                        If objDtChk = 0 Then
                            lstrRegionDate = "0 as ShowSecondDate, '' as notingRegionDate,'' as effectiveRegionDate,'' as cancelRegionDate, "
                        Else
                            lstrRegionDate = "1 as ShowSecondDate, (select  regionDate from RegionDateMst where englishdate = a.notingdate) as notingRegionDate,(select  regionDate from RegionDateMst where englishdate = a.effectivedate) as effectiveRegionDate,(select  regionDate from RegionDateMst where englishdate = a.canceldate) as cancelRegionDate, "
                        End If
                    End If
                    ' Only types 0 and 3 return the real maturity date. Type 3 also filters on
                    ' DM.MaturityDate, so the deposit join is needed in every case.
                    If mLienType = 0 Or mLienType = 3 Then
                        lstrMatDtSQL = " DM.MaturityDate "
                    Else
                        lstrMatDtSQL = " '' As MaturityDate "
                    End If

                    ' This clause becomes part of the DepositMaster LEFT JOIN condition. Closed
                    ' deposits therefore still list their liens but with null deposit columns, and
                    ' for type 3 the maturity filter then drops them.
                    If pIncClosed = 0 Then ' 0 -- Exlude Closed A/C
                        mMatDtSQL = mMatDtSQL + " And (DM.status is null or DM.status <> 9) "
                    End If

                    ' The RIGHT and LEFT outer joins keep liens whose noting operator, supervisor
                    ' or deposit record is missing. lactype is the scheme code of the account the
                    ' lien is held for, found with a currency-matched scheme lookup.
                    lstrSQL = " select a.branchcode,b.alphacode as mactype,a.acno as acn,a.depositnumber,a.referancenumber,c.name, a.amount,a.notingdate,a.effectivedate," & lstrRegionDate & "a.remark,op.alphacode as notingopr,sp.alphacode as notingspr," & _
                                "a.canceldate,a.cancelremark,  (select alphacode from users where code = a.cancelopr) as cancelopr, " & _
                                " (select alphacode from users where code = a.cancelspr) as cancelspr,  (select b2.alphacode from accounttype b2, accounts c2 where UPPER(c2.CurrencyCode) = UPPER(b2.CurrencyCode) and " & _
                                " a.lienforaccount=c2.acno and b2.code = c2.actype) as lactype,  a.lienforaccount as lienacno,b.CurrencyCode, " & lstrMatDtSQL & _
                                " From  users op " & _
                                " right outer join " & _
                                " lien a " & _
                                " on a.notingopr = op.code " & _
                                " left outer join users sp  on a.notingspr = sp.code " & _
                                " left outer join  DepositMaster DM  on  a.AcNo = DM.AcNo And a.DepositNumber = DM.DepositNumber " & _
                                " " & mMatDtSQL & " ,accounttype b,accounts c  Where UPPER(b.CurrencyCode) = UPPER(c.CurrencyCode) and a.acno = c.acno  And c.AcType = b.Code " & _
                                " and a.acno between " & mStAcNo & " and " & mEndAcNo & lstrDtSQL

                    ' The head office filters by the given branch range; with the defaults of 0
                    ' and 0, only branch 0 is included.
                    If mBranchCode <> HOBRANCHCODE Then
                        lstrSQL = lstrSQL & " and a.branchcode = " & mBranchCode
                    Else
                        lstrSQL = lstrSQL & " and a.branchcode between " & mstBrCode & " and " & mEndBrCode
                    End If

                    ' Rows are sorted by account and then by reference number, so the liens of one
                    ' account appear together in noting-reference order.
                    lstrSQL = lstrSQL & " order by a.acno,referancenumber"

                    AddToLog("GetLienRegister", lstrSQL)
                    rh = OpenDataTable(lstrSQL, "", True)
                    ' When no lien matches, the flag is cleared and no report is returned.
                    If rh.Rows.Count = 0 Then
                        blnDataChk = False
                        GetLienRegister = Nothing
                        Exit Function
                    End If

                    cbsReport.m_Report.Database.Tables(0).SetDataSource(rh)

                    ' Errors while setting the header and footer texts are ignored, so a template
                    ' missing one of these objects still prints.
                    Try
                        CType(cbsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("BankName"), TextObject).Text = gStrRepHeader
                        CType(cbsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("rptTitle"), TextObject).Text = mRepTitle & " register as on date " & mWorkingDate
                        CType(cbsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("rptoption"), TextObject).Text = "starting A/c from " & mStAcNo & " to " & mEndAcNo & " " & strHead
                        ' This footer uses the current culture's month abbreviation, so its text
                        ' depends on the machine settings.
                        CType(cbsReport.m_Report.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), TextObject).Text = "System Date : " & Today.ToString("dd/MMM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(cbsReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = "User Id : " & userid & "/" & terminalid
                    Catch ex As Exception
                    End Try
                    blnDataChk = True
                    GetLienRegister = cbsReport.m_Report
                End If
            End If
            ' Reached after a successful report and also when the template fails to load. In the
            ' second case the method returns Nothing and blnDataChk is left unchanged.
            rh = Nothing
            cbsReport = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLienRegister", g_modName, True)
        End Try
    End Function
End Class
