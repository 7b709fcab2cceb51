' Builds Crystal Reports documents for three registers: standing instructions, OCC/OBC totals, and
' the deposit due diary. Each method follows the same pattern. It concatenates a SQL string from
' its parameters and logs it with AddToLog. It loads the rows with OpenDataTable and opens a
' report template through clsCallReport.GetReport using a numeric or enum report id. It then binds
' the rows to the template's first database table and writes header text objects such as branch
' name, title and user/terminal. The ByRef flag tells the caller whether rows were found. A
' Nothing result means no data or no template. Errors while filling header objects are swallowed,
' and any other error is wrapped by LANVOVEXError and rethrown.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Functions

Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Lists unauthorised standing instructions. mOptions picks the code/date filter: 1 filters on
    ''' SI date, 2 on last execution date, 3 on instructions due on the working date. mStatus 2
    ''' keeps only indicator 9, mStatus 1 excludes it, and any other value keeps both. blnData is
    ''' set to False only when the query returns no rows; if the template fails to load, the result
    ''' is Nothing and blnData is left as passed.
    ''' </summary>
    Public Function getStandingInstruction(ByRef blnData As Boolean, ByVal mOptions As Short, _
     ByVal mStartSICode As Double, ByVal mEndSICode As Double, _
     ByVal mStartSIDate As Date, ByVal mEndSIDate As Date, ByVal mStatus As Short, _
     ByVal mBranchCode As Integer, ByVal mWorkingDate As Date, _
     ByVal UserID As String, ByVal TerminalId As Integer, _
     Optional ByVal mShowSecondDate As Boolean = False, _
     Optional ByVal FromCreditAcNo As Double = 0, _
     Optional ByVal ToCreditAcNo As Double = 0, _
     Optional ByVal FromDebitAcNo As Double = 0, _
     Optional ByVal ToDebitAcNo As Double = 0 _
      ) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim lStrSql As String = ""
        Dim lObjCall As New clsCallReport
        Dim lTable As New DataTable         '//9-Dec-2008
        Dim lStrBetweenSecDate As String = ""
        Dim lStrWorkingDate As String = ""
        Dim lStrAndSecDate As String = ""
        Try
            ' Setting Nothing up front means the path where GetReport fails falls through to the
            ' end and still returns Nothing.
            getStandingInstruction = Nothing
            ' Report id 105 must load as a Crystal template before any SQL is built; everything
            ' below depends on lObjCall.m_Report.
            If lObjCall.GetReport(105, RptFileTypeEnum.CrystalReport, True) = True Then
                ' The region-date suffixes are filled only when a second date is wanted and the
                ' report type is not 2. Otherwise they stay empty, so the titles built later show
                ' only the dd/MMM/yyyy dates. With the option on, a title reads like "... Between
                ' 01/Jan/2020 ( region date ) And ...".
                If mShowSecondDate = True And lObjCall.mByteReportType <> 2 Then
                    lStrBetweenSecDate = " ( " & GetRegionDateString(mWorkingDate, True, 1, "", True) & " ) "
                    lStrWorkingDate = " ( " & GetRegionDateString(mStartSIDate, True, 1, "", True) & " ) "
                    lStrAndSecDate = " ( " & GetRegionDateString(mEndSIDate, True, 1, "", True) & " ) "
                End If
                ' Account names and charge pattern names come from correlated subqueries. WorkDate
                ' is a literal column so the report can print the working date on every row. The
                ' AlphaCodecr/AlphaCodeDr aliases are reused by the ORDER BY at the end.
                lStrSql = "select s.branchcode, s.code, s.sidate, s.expirydate, s.nextmaturitydate, " & _
                "s.fixedvariable,  s.graceperiod, s.period, s.amount, s.minbalance, s.multipleof, " & _
                "s.ttcharges, s.postage,  s.sicharges, s.creditparticulars, s.debitparticulars, s.indicator, " & _
                "s.lastexecutedon,  accr.alphacode as cactype, s.creditacno as cacno,  (select name from accounts " & _
                "where acno = s.creditacno) as crname,  acdr.alphacode as dactype, s.debitacno as dacno, " & _
                " (select name from accounts where s.debitacno = acno) as dname, " & _
                " (select distinct(paternname) from commission where chargesid=1 and chgtype='SI' and paterncode=s.sichargescode) as sichg, " & _
                " (select distinct(paternname) from commission where  chargesid=2 and chgtype='SI' and paterncode=s.sipostagecode) as sipost, " & _
                " '" & GetDateStringForSQL(mWorkingDate, False) & "' As WorkDate,T.Name As TrnNm, accr.AlphaCode as AlphaCodecr,accr.CurrencyCode as CurrencyCodecr, " & _
                "acdr.AlphaCode as AlphaCodeDr,acdr.CurrencyCode as CurrencyCodeDr "
                ' datediff(mm, ...) is SQL Server syntax, so the pendingInstallmets column exists
                ' only when the database type is SqlServer.
                If DBType = DataBaseTypeEnum.SqlServer Then
                    lStrSql = lStrSql & " , datediff(mm,s.lastexecutedon,'" & GetDateStringForSQL(mWorkingDate, False) & "') pendingInstallmets "
                End If

                ' With a second date, the region dates come from RegionDateMst by matching
                ' EnglishDate. Without it, empty-string columns with the same names are selected
                ' so the template sees the same fields. For report type 2, neither set of columns
                ' is added.
                If mShowSecondDate = True Then
                    If lObjCall.mByteReportType <> 2 Then
                        lStrSql = lStrSql & " , (Select RegionDate from RegionDateMst where EnglishDate = s.sidate) as osidate, " & _
                        " (Select RegionDate from RegionDateMst where EnglishDate = s.expirydate) as oexpirydate, " & _
                        " (Select RegionDate from RegionDateMst where EnglishDate = s.nextmaturitydate) as onextmaturitydate "
                    End If
                Else
                    If lObjCall.mByteReportType <> 2 Then
                        lStrSql = lStrSql & " , '' as osidate, '' as oexpirydate, '' as onextmaturitydate "
                    End If
                End If

                ' The account-range filter is applied only when all four bounds are nonzero, and
                ' the bounds are inclusive. For example, credit 100 to 200 with both debit bounds
                ' left at 0 adds no account filter at all, and every account is listed.
                If FromCreditAcNo <> 0 And ToCreditAcNo <> 0 And FromDebitAcNo <> 0 And ToDebitAcNo <> 0 Then

                    ' Each account is joined to its account type on both type code and currency
                    ' code. The transaction type supplies TrnNm, and only rows with authorised = 0
                    ' are kept.
                    lStrSql = lStrSql & " From StandingInstruction s, accounts acr,accounttype Accr, " & _
                        "accounts adr,accounttype acdr, transactiontype t " & _
                        " Where s.creditacno = acr.acno And acr.AcType = accr.Code " & _
                        "and s.debitacno = adr.acno and adr.actype = acdr.code " & _
                        " and accr.Code = acr.actype and accr.CurrencyCode = acr.CurrencyCode " & _
                        "and acdr.code = adr.actype and acdr.CurrencyCode = adr.CurrencyCode " & _
                        " and s.trntype =t.code and s.authorised =0 and s.CreditAcno>= " & FromCreditAcNo & _
                         " and s.CreditAcno<= " & ToCreditAcNo & " and s.DebitAcno >= " & FromDebitAcNo & _
                         " and s.DebitAcno <= " & ToDebitAcNo & ""
                Else
                    lStrSql = lStrSql & " From StandingInstruction s, accounts acr,accounttype Accr, " & _
                        "accounts adr,accounttype acdr, transactiontype t " & _
                          " Where s.creditacno = acr.acno And acr.AcType = accr.Code " & _
                        "and s.debitacno = adr.acno and adr.actype = acdr.code " & _
                        " and accr.Code = acr.actype and accr.CurrencyCode = acr.CurrencyCode " & _
                        "and acdr.code = adr.actype and acdr.CurrencyCode = adr.CurrencyCode " & _
                        " and s.trntype =t.code and s.authorised =0 "
                End If

                ' The head office branch sees instructions of every branch; any other branch is
                ' limited to its own code.
                If mBranchCode <> HOBRANCHCODE Then
                    lStrSql = lStrSql & " and s.branchcode  =" & mBranchCode
                End If
                If mStatus = 2 Then
                    lStrSql = lStrSql & " and s.indicator=9 "
                ElseIf mStatus = 1 Then
                    lStrSql = lStrSql & " and s.indicator<>9 "
                End If
                ' Values of mOptions other than 1, 2 or 3 add no code or date restriction.
                Select Case mOptions
                    Case 1
                        ' BETWEEN is inclusive at both ends, so an instruction whose code equals
                        ' mEndSICode or whose SI date equals mEndSIDate is included.
                        lStrSql = lStrSql & " and s.code between " & mStartSICode & " and " & _
                                mEndSICode & " and s.sidate between '" & GetDateStringForSQL(mStartSIDate, False) _
                                 & "' and '" & GetDateStringForSQL(mEndSIDate, False) & "'"
                    Case 2
                        lStrSql = lStrSql & " and s.code between " & mStartSICode & " and " & _
                                mEndSICode & " and s.lastexecutedon between '" & GetDateStringForSQL(mStartSIDate, False) _
                                 & "' and '" & GetDateStringForSQL(mEndSIDate, False) & "'"
                    Case 3
                        ' Option 3 keeps instructions not yet expired on the working date whose
                        ' working date falls inside the window from nextmaturitydate to
                        ' nextmaturitydate plus graceperiod. On SQL Server, adding an integer to a
                        ' datetime adds days. For example, maturity on the 10th with grace 5 is
                        ' listed on the 13th but not on the 16th. The start/end SI dates are not
                        ' used by this filter.
                        lStrSql = lStrSql & " and s.expirydate >= '" & GetDateStringForSQL(mWorkingDate, False) & _
                                 "' and '" & GetDateStringForSQL(mWorkingDate, False) & "' between" & _
                                  " s.nextmaturitydate and (s.nextmaturitydate+s.graceperiod)" & _
                            " and s.code between " & mStartSICode & " and " & mEndSICode
                End Select
                ' Sorting uses the select-list aliases AlphaCodecr and AlphaCodeDr rather than
                ' base column names.
                lStrSql = lStrSql & " Order by S.code,AlphaCodecr,AlphaCodeDr"
                ' The query is logged before it runs, so a statement that fails in OpenDataTable
                ' is still recorded.
                AddToLog("getStandingInstruction", lStrSql)
                lTable = OpenDataTable(lStrSql, "", True)
                ' When there are no rows, the caller gets blnData False and no report; the
                ' template loaded above is simply dropped.
                If lTable.Rows.Count <= 0 Then
                    blnData = False
                    getStandingInstruction = Nothing
                    Exit Function
                Else
                    Try

                        ' The DataTable's column names must match the fields of the template's
                        ' first table, which is why the empty-string placeholder columns above
                        ' matter.
                        lObjCall.m_Report.Database.Tables(0).SetDataSource(lTable)
                        ' The header objects are looked up by name in section 0 of Area1. A
                        ' missing name throws inside the inner Try and is ignored, so the report
                        ' is still returned without that header.
                        CType(lObjCall.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtBrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(lObjCall.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserID & " / " & TerminalId
                        ' The printed system date and time come from the machine clock, not from
                        ' mWorkingDate.
                        CType(lObjCall.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtSystemDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")

                        ' The title wording follows mOptions; any other value leaves the
                        ' template's own title text.
                        Select Case mOptions
                            Case 1
                                CType(lObjCall.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Standing Instruction Full Register Between " & mStartSIDate.ToString("dd/MMM/yyyy") & lStrWorkingDate & " And " & mEndSIDate.ToString("dd/MMM/yyyy") & lStrAndSecDate
                            Case 2
                                CType(lObjCall.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Standing Instruction Executed List Between " & mStartSIDate.ToString("dd/MMM/yyyy") & lStrWorkingDate & " And " & mEndSIDate.ToString("dd/MMM/yyyy") & lStrAndSecDate
                            Case 3
                                CType(lObjCall.m_Report.ReportDefinition.Areas("Area1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Standing Instruction Unexecuted List Between " & mStartSIDate.ToString("dd/MMM/yyyy") & lStrWorkingDate & " And " & mEndSIDate.ToString("dd/MMM/yyyy") & lStrAndSecDate
                        End Select
                        'Suppress Detail Sections
                        If mShowSecondDate = True Then
                            ' Detail sections 3 to 5 hold the region-date columns, so they are
                            ' shown only when the second date was selected. For report type 2, the
                            ' template's own suppression is left unchanged.
                            If lObjCall.mByteReportType <> 2 Then
                                lObjCall.m_Report.ReportDefinition.Sections("DetailSection3").SectionFormat.EnableSuppress = False
                                lObjCall.m_Report.ReportDefinition.Sections("DetailSection4").SectionFormat.EnableSuppress = False
                                lObjCall.m_Report.ReportDefinition.Sections("DetailSection5").SectionFormat.EnableSuppress = False

                            End If
                        Else
                            If lObjCall.mByteReportType <> 2 Then
                                lObjCall.m_Report.ReportDefinition.Sections("DetailSection3").SectionFormat.EnableSuppress = True
                                lObjCall.m_Report.ReportDefinition.Sections("DetailSection4").SectionFormat.EnableSuppress = True
                                lObjCall.m_Report.ReportDefinition.Sections("DetailSection5").SectionFormat.EnableSuppress = True
                            End If
                        End If
                    Catch Ex As Exception

                    End Try
                    ' This is reached even if header formatting failed, so blnData True only means
                    ' rows were bound.
                    blnData = True
                    getStandingInstruction = lObjCall.m_Report
                End If

            End If
            lTable = Nothing
            lObjCall = Nothing
        Catch ex As Exception
            ' Wraps every failure, including SQL errors and template binding errors, with the
            ' method name and module before rethrowing.
            Throw LANVOVEXError(ex, "getStandingInstruction", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Produces one row per bill type from occ and one per bill type from obc. Each row has the
    ''' summed bill and realised amounts, combined with UNION ALL and labelled through billscontrol.
    ''' When the query returns no rows, the result is Nothing and blndata is not touched.
    ''' </summary>
    Public Function getOCCOBCTotal(ByRef blndata As Boolean, ByVal blnTodayDate As Boolean, _
       ByVal mWorkingDate As Date, ByVal mbranchcode As Integer, ByVal UserID As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim lStrSql As String = ""
        Dim lObjCalls As New clsCallReport
        Dim ltable As New DataTable         '//9-Dec-2008
        Dim lStrOccDateCondition As String
        Dim lStrObcDateCondition As String

        Try
            ' Today mode compares the occ/obc date for equality with the working date.
            If blnTodayDate = True Then
                lStrOccDateCondition = " And a.occdate ='" & GetDateStringForSQL(mWorkingDate, False) & "'"
                lStrObcDateCondition = " And a.obcdate ='" & GetDateStringForSQL(mWorkingDate, False) & "'"
            Else
                lStrOccDateCondition = " And a.occdate< ='" & GetDateStringForSQL(mWorkingDate, False) & "'"
                lStrObcDateCondition = " And a.obcdate<='" & GetDateStringForSQL(mWorkingDate, False) & "'"
            End If
            ' occ sums occamount while obc sums billamount. Both are aliased ocbctot, so the two
            ' halves of the UNION ALL line up column by column.
            lStrSql = "select a.type as typ, o.callingcode as callcode,o.description as descr,sum(a.occamount) as ocbctot,sum(a.realiseamount) as realtot from occ a,billscontrol o where a.type=o.code "
            ' The date condition is appended only when blnTodayDate is True.
            If blnTodayDate = True Then
                lStrSql = lStrSql & lStrOccDateCondition
            End If
            lStrSql = lStrSql & " group by a.type,o.callingcode,o.description "

            lStrSql = lStrSql & " Union All select a.type as typ,o.callingcode as callcode,o.description as descr,sum(a.billamount) as ocbctot,sum(a.realiseamount) as realtot from obc a,billscontrol o where " & _
                    " a.type=o.code "
            If blnTodayDate = True Then
                lStrSql = lStrSql & lStrObcDateCondition
            End If
            ' The ORDER BY sorts the combined union by the typ alias, so occ and obc rows of the
            ' same type end up next to each other.
            lStrSql = lStrSql & " group by a.type,o.callingcode,o.description  order by typ "
            AddToLog("getOCCOBCTotal", lStrSql)
            ltable = OpenDataTable(lStrSql, "", True)
            ' The empty check runs before the template is loaded, so no report object is opened
            ' when there is nothing to show.
            If ltable.Rows.Count <= 0 Then
                getOCCOBCTotal = Nothing
                Exit Function
            End If
            ' If template 106 cannot be loaded, the function exits without assigning a result, so
            ' it returns Nothing.
            If lObjCalls.GetReport(106, RptFileTypeEnum.CrystalReport, True) = False Then
                Exit Function
            End If
            With lObjCalls.m_Report
                .Database.Tables(0).SetDataSource(ltable)

                Try
                    ' Header objects for this template sit in section index 1 of PageHeaderArea1;
                    ' lookup failures are swallowed by the inner Try.
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader    '//Branch
                    If blnTodayDate = True Then
                        ' mWorkingDate is concatenated directly, so it prints in the current
                        ' culture's default date format rather than a fixed pattern.
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "OCC/OBC Total Summary For Today Date " & mWorkingDate
                    Else
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "OCC/OBC Total Summary As On " & mWorkingDate
                    End If
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserID & " / " & TerminalId

                Catch Ex As Exception

                End Try
            End With
            blndata = True
            Return lObjCalls.m_Report
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "getOCCOBCTotal", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists deposits of one scheme nature whose account number and maturity date fall in the given
    ''' ranges. The nature is daily (D) when blnForDD is set, recurring (R) when blnForRD is set,
    ''' and fixed (F) otherwise. blnFDODActivation switches to the FD/OD template with a joint-names
    ''' subreport. The query shape depends on the bank nature or the BankShortName setting.
    ''' </summary>
    Public Function getDueDiary(ByRef blndata As Boolean, ByVal mStartAcNo As Double, _
           ByVal mEndAcNo As Double, ByVal mStartMaturityDate As Date, _
           ByVal mEndMaturityDate As Date, ByVal mWorkingDate As Date, _
           ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalId As Integer, _
           Optional ByVal mCurrencyCode As String = "", _
              Optional ByVal blnFDODActivation As Boolean = False, _
              Optional ByVal blnDateWise As Boolean = False, _
              Optional ByVal blnForRD As Boolean = False, _
              Optional ByVal mFromDepAmt As Decimal = 0, _
              Optional ByVal mToDepAmt As Decimal = 0, _
              Optional ByVal blnForDD As Boolean = False, _
              Optional ByVal pFromAgent As Integer = 0, Optional ByVal pToAgent As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim lObjCalls As New clsCallReport
        Dim lStrSql As String = ""
        Dim ltable As New DataTable         '//9-Dec-2008
        Dim lStrHead As String = ""
        Dim lCommon As New dBankParameters()
        Dim mBankNature As BankNatureEnum
        Try
            ' A reversed account range returns Nothing at once and leaves blndata as passed; equal
            ' bounds are allowed and select a single account.
            If mStartAcNo > mEndAcNo Then
                getDueDiary = Nothing
                Exit Function
            End If
            mBankNature = lCommon.GetBankNature()
            ' Concatenating "" turns a missing BankShortName setting into an empty string, so
            ' ToUpper does not fail on Nothing.
            If mBankNature = BankNatureEnum.Raldeza_Bank OrElse (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MHC" Then
                If blnForDD = True Then
                    ' Interest is derived as maturity minus principal minus interest already paid.
                    ' For example, 11200 - 10000 - 500 gives 700.
                    lStrSql = " select a.alphacode as alpha,d.acno as acn,a.accountname as aname,op.alphacode as operator, " & _
                        " sp.alphacode as supervisor,ac.name,depositnumber, receiptnumber, depositamount, depositdate, " & _
                " (maturityamount-DepositAmount - interestpaid) as interestamount, maturityamount, maturitydate,a.CurrencyCode,d.InterestPaid  "
                ElseIf blnForRD = False Then
                    lStrSql = " select a.alphacode as alpha,d.acno as acn,a.accountname as aname,op.alphacode as operator, " & _
                    " sp.alphacode as supervisor,ac.name,depositnumber, receiptnumber, depositamount, depositdate, " & _
                " (maturityamount-DepositAmount - interestpaid) as interestamount, maturityamount, maturitydate,a.CurrencyCode,d.InterestPaid  "
                Else
                    ' For recurring deposits, the principal is the installment times the number of
                    ' months, cast to money. For example, 1000 × 12 = 12000, and a maturity of
                    ' 12800 gives 800 interest.
                    lStrSql = " select a.alphacode as alpha,d.acno as acn,a.accountname as aname,op.alphacode as operator, " & _
                    " sp.alphacode as supervisor,ac.name,depositnumber, receiptnumber, cast(InstallmentAmount as money) * cast(periodMonth as money) * 1 as DepositAmount, depositdate, " & _
                " MaturityAmount - cast(InstallmentAmount as money) * cast(periodMonth as money) * 1 as interestamount, maturityamount, maturitydate,a.CurrencyCode,d.InterestPaid  "
                End If

                ' Adds the overdraft account and rate from fdodactivation; its join conditions are
                ' appended further down.
                If blnFDODActivation = True Then
                    lStrSql = lStrSql & " ,f.acno as ODAcNo,f.intrate as odrate,d.DepositNumber "
                End If

                ' The left outer join keeps daily deposits with no matching agent, leaving
                ' agentname null. Other schemes select a 0 agent and an empty name so the column
                ' set matches the daily layout.
                If blnForDD = True Then
                    lStrSql = lStrSql & " ,d.interestrate, d.agent, dailyagent.agentname from depositmaster d left outer join DailyAgent on DailyAgent.code = d.agent,accounts ac,users op,users sp, accounttype a  "
                Else
                lStrSql = lStrSql & " ,d.interestrate, 0 agent, '' as AgentName from depositmaster d,accounts ac,users op,users sp, accounttype a  "
                End If

                If blnFDODActivation = True Then
                    lStrSql = lStrSql & " ,fdodactivation f "
                End If
                ' GetIsNullForSQL supplies the database's null-replacement function, so a null
                ' status counts as 0 and the deposit stays listed; only status 9 is excluded.
                lStrSql = lStrSql & " where a.code =ac.actype and a.CurrencyCode =ac.CurrencyCode and " & _
                       " d.scheme=a.code  and ac.acno=d.acno and d.acno between " & mStartAcNo & _
                       " and " & mEndAcNo & "  " & _
                       "and d.maturitydate between '" & GetDateStringForSQL(mStartMaturityDate, False) & "' and '" & _
                        GetDateStringForSQL(mEndMaturityDate, False) & "'  and  ac.operator=op.code and ac.supervisor=sp.code  and " & GetIsNullForSQL() & "(d.status,0)<>9 "

                ' The agent range is applied only when pFromAgent is positive, and pToAgent is
                ' used as given.
                If blnForDD = True Then
                    If pFromAgent > 0 Then
                        lStrSql = lStrSql & " and a.schemenature='D' And d.agent between " & pFromAgent & " And " & pToAgent & ""
                    Else
                        lStrSql = lStrSql & " and a.schemenature='D'"
                    End If
                ElseIf blnForRD = True Then

                    lStrSql = lStrSql & " and a.schemenature='R'"
                Else
                    lStrSql = lStrSql & " and a.schemenature='F'"
                End If
                ' Links each deposit to its activation row by account and deposit number, ignoring
                ' activations with status 9.
                If blnFDODActivation = True Then
                    lStrSql = lStrSql & " and d.acno = f.depacno and d.depositnumber = f.depositno and f.status <> 9 "
                End If
                ' The amount filter applies when either bound is nonzero. For example, 0 to 50000
                ' keeps deposits up to 50000 inclusive.
                If mFromDepAmt <> 0 Or mToDepAmt <> 0 Then
                    lStrSql = lStrSql & " and d.depositamount between " & mFromDepAmt & " and  " & mToDepAmt & ""
                End If

            Else
                ' In this branch the stored interestamount column is read directly. Among the
                ' optional filters, only blnForDD and the agent bounds shape the query.
                If blnForDD = True Then
                    lStrSql = " select a.alphacode as alpha,d.acno as acn,a.accountname as aname,op.alphacode as operator, " & _
                            " sp.alphacode as supervisor,ac.name,depositnumber, receiptnumber, depositamount, depositdate, " & _
                            " interestamount, maturityamount, maturitydate,a.CurrencyCode,d.InterestPaid, d.agent , dailyagent.agentname " & _
                            " from depositmaster d left outer join DailyAgent on DailyAgent.Code = d.agent,accounts ac,users op, " & _
                            " users sp, accounttype a  where a.code =ac.actype and a.CurrencyCode =ac.CurrencyCode and " & _
                            " d.scheme=a.code  and ac.acno=d.acno and d.acno between " & mStartAcNo & _
                            " and " & mEndAcNo & "  " & _
                            "and d.maturitydate between '" & GetDateStringForSQL(mStartMaturityDate, False) & "' and '" & _
                            GetDateStringForSQL(mEndMaturityDate, False) & "'  and  ac.operator=op.code and ac.supervisor=sp.code  and " & GetIsNullForSQL() & "(d.status,0)<>9 "

                    If pFromAgent > 0 Then
                        lStrSql = lStrSql & " and a.schemenature='D' And d.agent between " & pFromAgent & " And " & pToAgent & ""
                    Else
                        lStrSql = lStrSql & " and a.schemenature='D'"

                    End If


                Else
                    lStrSql = " select a.alphacode as alpha,d.acno as acn,a.accountname as aname,op.alphacode as operator, " & _
                            " sp.alphacode as supervisor,ac.name,depositnumber, receiptnumber, depositamount, depositdate, " & _
                            " interestamount, maturityamount, maturitydate,a.CurrencyCode,d.InterestPaid, 0 As Agent, '' as Agentname " & _
                            " from depositmaster d,accounts ac,users op, " & _
                            " users sp, accounttype a  where a.code =ac.actype and a.CurrencyCode =ac.CurrencyCode and " & _
                            " d.scheme=a.code  and ac.acno=d.acno and d.acno between " & mStartAcNo & _
                            " and " & mEndAcNo & "  " & _
                            "and d.maturitydate between '" & GetDateStringForSQL(mStartMaturityDate, False) & "' and '" & _
                            GetDateStringForSQL(mEndMaturityDate, False) & "'  and  ac.operator=op.code and ac.supervisor=sp.code  and " & GetIsNullForSQL() & "(d.status,0)<>9 "
                End If
            End If

            ' The branch restriction is applied to both query shapes, so the head office sees
            ' every branch.
            If mBranchCode <> HOBRANCHCODE Then
                lStrSql = lStrSql & " and d.branchcode =" & mBranchCode
            End If

            ' Single quotes in the currency code are doubled before it is embedded in the SQL
            ' literal.
            If mCurrencyCode <> "" Then
                lStrSql = lStrSql & " and a.currencycode ='" & mCurrencyCode.Replace("'", "''") & "' "
            End If
            ' Sorting groups rows by account type, currency and base type for the report's
            ' grouping.
            lStrSql = lStrSql & " order by a.alphaCode,a.CurrencyCode,a.basetype,a.code"
            If blnFDODActivation = True Then
                ' CStr renders the account numbers and dates with the current culture's default
                ' formatting in the title.
                lStrHead = "FD/OD Deposit Due Diary Report For A/c Between " & CStr(mStartAcNo) & " And " & CStr(mEndAcNo)
            Else
                lStrHead = "Due Diary Report For A/c Between " & CStr(mStartAcNo) & " And " & CStr(mEndAcNo)
            End If
            lStrHead = lStrHead & " And For Maturity Date Between " & CStr(mStartMaturityDate) & " And " & CStr(mEndMaturityDate)
            AddToLog("getDueDiary", lStrSql)
            ltable = OpenDataTable(lStrSql, "", True)
            ' An empty result sets blndata False before any template is opened.
            If ltable.Rows.Count <= 0 Then
                blndata = False
                getDueDiary = Nothing
                Exit Function
            End If
            If blnFDODActivation = True Then
                ' IIf picks between the date-wise and plain FD/OD templates according to
                ' blnDateWise; a load failure returns Nothing and leaves blndata unchanged.
                If lObjCalls.GetReport(IIf(blnDateWise = True, ReportId.ENT_WEALTH_OF_SYVIRIO_DATEWISELIST, ReportId.ENT_WEALTH_OF_SYVIRIO), RptFileTypeEnum.CrystalReport, True) = False Then
                    getDueDiary = Nothing
                    Exit Function
                End If

                With lObjCalls.m_Report
                    .Database.Tables(0).SetDataSource(ltable)
                    Try

                        Dim dt As New DataTable
                        Dim strquery As String

                        ' The joint holders are fetched for the same account range, but not
                        ' filtered by maturity date. DISTINCT removes the repeats that the join to
                        ' depositmaster produces when an account has several deposits.
                        strquery = "SELECT distinct j.acno,J.custno,J.name,J.birthdate,j.DepositNumber " & _
                            " FROM jointnames j  inner join depositmaster d on d.acno  = j.Acno  where j.acno between " & _
                            mStartAcNo & " and " & mEndAcNo & "  and " & GetIsNullForSQL() & "(j.status,0) <> 9 "

                        dt = OpenDataTable(strquery, "", True)

                        ' The subreport must be named JointNamesSubRep in the template; if it is
                        ' absent, the exception is swallowed and the main report is still
                        ' returned.
                        lObjCalls.m_Report.Subreports("JointNamesSubRep").Database.Tables(0).SetDataSource(dt)

                        'txtbrname
                        CType(lObjCalls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        dt.Rows.Clear()
                        dt = Nothing

                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = lStrHead
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserID & " / " & TerminalId

                    Catch Ex As Exception

                    End Try
                End With
            Else
                ' Template 109 is the plain due diary; if it cannot be loaded, the caller gets
                ' Nothing and blndata stays as passed.
                If lObjCalls.GetReport(109, RptFileTypeEnum.CrystalReport, True) = True Then
                    With lObjCalls.m_Report
                        .Database.Tables(0).SetDataSource(ltable)
                        Try
                            CType(lObjCalls.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = lStrHead
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(1).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserID & " / " & TerminalId

                        Catch Ex As Exception

                        End Try
                    End With
                Else
                    getDueDiary = Nothing
                    Exit Function
                End If

            End If
            ' Both template paths reach here only after the rows were bound, even if header or
            ' subreport setup failed inside its Try.
            blndata = True

            getDueDiary = lObjCalls.m_Report
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetDueDiary", g_modName, True)
        End Try
    End Function

End Class
