' Produces a fiscal-amount register for deposit accounts as a Crystal report. getFiscalInterestReg
' picks one of five SQL queries over Accounts and depositmaster, each filtered by account range,
' branch and nonzero fiscal amount. It loads the rows with OpenDataTable, binds them to report
' 10179, then sets the grouping formula and hides or shows sections according to the option. The
' shared gStrRepHeader is read first as the branch header and is then cleared and reused as the
' option caption inside the title.
Option Strict Off
Option Explicit On

Imports System.data
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CBSFunctions
Imports CBSIData.clsCheckdigit
Imports Solroza.Banking.CBS.CBSData.basGen
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OracleClient
Imports CBSFunctions.basFunctions
Partial Public Class clsReport4
    Inherits clsCommon


    ''' <summary>
    ''' ReportOption 1 and 2 give per-customer and per-account summaries. Option 3 lists every
    ''' deposit with no fiscal range check. Options 4 and 5 list deposits whose account's fiscal
    ''' total lies between mStartDepAmt and mEndDepAmt. blnData is set False when no rows match and
    ''' True once a report is built.
    ''' </summary>
    Public Function getFiscalInterestReg(ByRef blnData As Boolean, ByVal ReportOption As Int16, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mStartDepAmt As Decimal, ByVal mEndDepAmt As Decimal, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalID As Integer) As ReportDocument
        Dim mSqlStr As String = ""
        Dim lCallReport As New clsCallReport
        Dim tmpDataTable As New DataTable
        Dim mRsd As New clsSqlServer
        Dim mIsNull As String
        Dim condn As String
        ' mIsNull holds the function name placed before each "(column,0)" pair in the queries, so
        ' null fiscal amounts, statuses and interest count as zero.
        mIsNull = GetIsNullForSQL()
        Try
            ' For Non Zero Fiscal Amount
            condn = " and d.Acno between " & mStartAcNo & " and " & mEndAcNo & " and " & mIsNull & "(fiscalamount,0) <> 0"
            ' When mBranchCode equals HOBRANCHCODE no branch condition is added, so accounts of
            ' every branch are included.
            If mBranchCode <> HOBRANCHCODE Then
                condn = condn & " and d.branchcode = " & mBranchCode
            End If
            ' Every option keeps deposits with status other than 9. It also keeps status 9
            ' deposits whose ClosingDate is after the latest YearEndDate, so deposits closed since
            ' the last year end still count.
            Select Case ReportOption
                Case 1
                    ' Rows are grouped by customer, account and name, so each row's sum covers one
                    ' account. For example, with a range of 1000 to 5000, fiscal amounts of 800
                    ' and 700 on one account give 1500 and the account is kept. A single 6000 is
                    ' dropped.
                    mSqlStr = "Select a.CustomerNumber, sum(d.fiscalamount) fiscalamount,d.acno,a.name from Accounts a, depositmaster d where d.acno = a.acno " & _
                             "  and ((" & mIsNull & "(d.status,0) <> 9) or (" & mIsNull & "(d.status,0)=9 and D.ClosingDate > (select Max(YearEndDate) from yearenddates)))" & condn & _
                             " group by a.CustomerNumber,d.acno,a.name having sum(d.fiscalamount) between " & _
                              mStartDepAmt & " and " & mEndDepAmt & "order by Customernumber,D.AcNo"
                Case 2
                    ' Same grouping as option 1, with the summed DepositAmount added and ordering
                    ' by account first.
                    mSqlStr = "Select a.CustomerNumber, sum(d.fiscalamount) fiscalamount, sum(d.depositamount) DepositAmount, d.acno,a.name from Accounts a, depositmaster d where d.acno = a.acno " & _
                              "  and ((" & mIsNull & "(d.status,0) <> 9) or (" & mIsNull & "(d.status,0)=9 and D.ClosingDate > (select Max(YearEndDate) from yearenddates))) " & condn & _
                              " group by d.acno,a.CustomerNumber,a.name having sum(d.fiscalamount) between " & _
                              mStartDepAmt & " and " & mEndDepAmt & "order by D.AcNo,Customernumber"
                Case 4
                    ' The correlated subquery totals fiscalamount over the account's qualifying
                    ' deposits, so an account's deposit rows are kept or dropped together. The
                    ' subquery does not repeat condn's branch filter. interestdue is
                    ' interestamount minus interestpaid, e.g. 1200 - 450 = 750.
                    mSqlStr = "Select a.CustomerNumber,d.Acno, D.DepositNumber, D.DepositAmount, D.DepositDate, D.InterestRate,IT.Descr,d.fiscalamount,a.name  ,interestamount,interestpaid," & _
                              "(" & mIsNull & "(interestamount,0)-" & mIsNull & "(interestpaid,0)) interestdue,maturityamount,maturitydate  " & _
                              "from Accounts a, depositmaster d left outer join IncomeTax IT on D.ITCode = IT.Code  where d.acno = a.acno " & condn & " and " & _
                              "((" & mIsNull & "(d.status,0) <> 9) or (" & mIsNull & "(d.status,0)=9 and D.ClosingDate > (select Max(YearEndDate) from yearenddates))) " & _
                              " and (select sum(fiscalamount) from depositmaster b,accounts a where b.acno = a.acno and b.acno=d.acno and ((" & mIsNull & "(b.status,0) <> 9) or (" & mIsNull & "(b.status,0)=9 and b.ClosingDate > (select Max(YearEndDate) from yearenddates))) group by a.customernumber)" & _
                              " between " & mStartDepAmt & " and " & mEndDepAmt & " order by D.AcNo,Customernumber,depositnumber "
                Case 5
                    ' Same as option 4, except that the subquery sums depositmaster alone grouped
                    ' by acno, without the join to Accounts.
                    mSqlStr = "Select a.CustomerNumber,d.Acno, D.DepositNumber, D.DepositAmount, D.DepositDate, D.InterestRate,IT.Descr,d.fiscalamount ,a.name ,interestamount,interestpaid," & _
                              "(" & mIsNull & "(interestamount,0)-" & mIsNull & "(interestpaid,0)) interestdue,maturityamount,maturitydate  " & _
                              "from Accounts a, depositmaster d left outer join IncomeTax IT on D.ITCode = IT.Code  where d.acno = a.acno " & condn & " and " & _
                              "((" & mIsNull & "(d.status,0) <> 9) or (" & mIsNull & "(d.status,0)=9 and D.ClosingDate > (select Max(YearEndDate) from yearenddates))) " & _
                              " and (select sum(fiscalamount) from depositmaster where acno=d.acno and ((" & mIsNull & "(depositmaster.status,0) <> 9) or (" & mIsNull & "(depositmaster.status,0)=9 and depositmaster.ClosingDate > (select Max(YearEndDate) from yearenddates))) group by acno)" & _
                              " between " & mStartDepAmt & " and " & mEndDepAmt & " order by D.AcNo,Customernumber,depositnumber "
                Case 3
                    ' No fiscal range is applied here, so mStartDepAmt and mEndDepAmt have no
                    ' effect on option 3.
                    mSqlStr = "Select a.CustomerNumber,d.Acno, D.DepositNumber, D.DepositAmount, D.DepositDate, D.InterestRate,IT.Descr,d.fiscalamount,a.name  ,interestamount,interestpaid," & _
                              "(" & mIsNull & "(interestamount,0)-" & mIsNull & "(interestpaid,0)) interestdue,maturityamount,maturitydate  " & _
                              "from Accounts a, depositmaster d left outer join IncomeTax IT on D.ITCode = IT.Code  where d.acno = a.acno " & condn & " and " & _
                              "((" & mIsNull & "(d.status,0) <> 9) or (" & mIsNull & "(d.status,0)=9 and D.ClosingDate > (select Max(YearEndDate) from yearenddates)))  order by D.AcNo,Customernumber,depositnumber "
            End Select

            ' The finished SQL is logged before it runs, so the exact text for a given option can
            ' be traced.
            AddToLog("getFiscalInterestReg", mSqlStr)
            tmpDataTable = OpenDataTable(mSqlStr, "", True)
            ' An empty result stops before the report template is loaded, and the caller gets
            ' Nothing with blnData False.
            If tmpDataTable.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' If template 10179 cannot be loaded, Nothing is returned and blnData keeps the value
            ' the caller passed in.
            If Not lCallReport.GetReport(10179, RptFileTypeEnum.CrystalReport, True) Then Return Nothing
            Try
                With lCallReport.m_Report
                    ' The formulas refer to FiscalInterestRep.CustomerNumber and
                    ' FiscalInterestRep.Acno, so the query's column names must match the report
                    ' table's fields.
                    .Database.Tables(0).SetDataSource(tmpDataTable)

                    ' gStrRepHeader is used here as the branch heading and cleared just after, so
                    ' it can carry the option caption into the title.
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtSysDate"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtUserID"), TextObject).Text = "User : " & UserID & "/" & TerminalID
                    gStrRepHeader = ""
                    ' Summary options 1 and 2 hide the detail section, the second page header and
                    ' the group footer, and blank txtGrandtotal2. Detail options 3 to 5 hide
                    ' PageHeaderSection3 and GroupHeaderSection1, show the group footer, and blank
                    ' txtGrandtotal.
                    Select Case ReportOption
                        Case 1
                            .DataDefinition.FormulaFields.Item("GrpField").Text = "{FiscalInterestRep.CustomerNumber}"
                            lCallReport.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                            lCallReport.m_Report.ReportDefinition.Sections("PageHeaderSection2").SectionFormat.EnableSuppress = True
                            lCallReport.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = True
                            CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtGrandtotal2"), TextObject).Text = ""
                            gStrRepHeader = "Customer Wise Summary"
                        Case 2
                            .DataDefinition.FormulaFields.Item("GrpField").Text = "{FiscalInterestRep.Acno}"
                            lCallReport.m_Report.ReportDefinition.Sections("DetailSection1").SectionFormat.EnableSuppress = True
                            lCallReport.m_Report.ReportDefinition.Sections("PageHeaderSection2").SectionFormat.EnableSuppress = True
                            lCallReport.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = True
                            CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtGrandtotal2"), TextObject).Text = ""
                            gStrRepHeader = "A/c Wise Summary"
                        Case 3
                            ' With GrpField empty, option 3 has no grouping key and lists deposits
                            ' in query order.
                            .DataDefinition.FormulaFields.Item("GrpField").Text = ""
                            lCallReport.m_Report.ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = True
                            lCallReport.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                            lCallReport.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = False
                            CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtGrandtotal"), TextObject).Text = ""
                            gStrRepHeader = "Deposit Wise Details"
                        Case 4
                            .DataDefinition.FormulaFields.Item("GrpField").Text = "{FiscalInterestRep.CustomerNumber}"
                            lCallReport.m_Report.ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = True
                            lCallReport.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                            lCallReport.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = False
                            CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtGrandtotal"), TextObject).Text = ""
                            gStrRepHeader = "Customer Wise Details"
                        Case 5
                            .DataDefinition.FormulaFields.Item("GrpField").Text = "{FiscalInterestRep.Acno}"
                            lCallReport.m_Report.ReportDefinition.Sections("GroupHeaderSection1").SectionFormat.EnableSuppress = True
                            lCallReport.m_Report.ReportDefinition.Sections("GroupFooterSection1").SectionFormat.EnableSuppress = False
                            lCallReport.m_Report.ReportDefinition.Sections("PageHeaderSection3").SectionFormat.EnableSuppress = True
                            CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtGrandtotal"), TextObject).Text = ""
                            gStrRepHeader = "A/c Wise Details"
                    End Select
                    ' For option 2 with accounts 100 to 250, the title reads "Fiscal Amount
                    ' Register(A/c Wise Summary) From Account No 100 To 250 as on " followed by
                    ' the working date as dd/MM/yyyy. gStrRepHeader still holds the caption after
                    ' the method returns.
                    CType(.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Fiscal Amount Register(" & gStrRepHeader & ") From Account No " & mStartAcNo & " To " & mEndAcNo & " as on " & mWorkingDate.ToString("dd/MM/yyyy")
                End With
            Catch ex As Exception
            End Try
            ' Exceptions raised while customising the layout are caught just above, so the report
            ' is still returned and blnData is True even if a field or section lookup failed.
            blnData = True
            Return lCallReport.m_Report
        Catch ex As Exception
            ' Errors from the query or report loading are wrapped with the method name and
            ' g_modName and rethrown to the caller.
            Throw LANVOVEXError(ex, "getFiscalInterestReg", g_modName, True)
        End Try
    End Function
End Class
