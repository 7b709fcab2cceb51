' Builds the TDS register as a Crystal Reports document covering tax deducted on deposit interest.
' getTDSRegister turns its filter arguments into one SQL statement, choosing Oracle syntax or the
' other database's syntax from DBType. It runs the statement through OpenDataTable and binds the
' resulting table to a report layout loaded by clsCallReport. The report order argument sets the
' ORDER BY clause and also chooses which layout number and which header text objects are filled.
' Filters are collected in crSrchCondition and appended last, so any sort clause always ends the
' statement.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Partial Public Class ClsReport1
    Inherits clsCommon

#Region "Reports"

#Region "TDS Reports"

    ''' <summary>
    ''' Returns the filled report, or Nothing in four cases: a range is reversed, no rows match, the
    ''' layout cannot be loaded, or mReportOrder is not 1 to 4. blnData is set True only on success
    ''' and False only on an empty result. On the other early returns it keeps whatever value the
    ''' caller passed in. Date parameters left at Nothing mean no date filter, and a currencyCode
    ''' that is blank or "ALL" means every currency.
    ''' </summary>
    Public Function getTDSRegister(ByRef blnData As Boolean, ByVal mStartAcNo As Double, ByVal mEndAcNo As Double, ByVal mStartDepNo As Integer, ByVal mEndDepNo As Integer, ByVal mStartCustNo As Double, ByVal mEndCustNo As Double, ByVal intSTTdsCode As Short, ByVal intEndTdsCode As Short, ByVal mReportOrder As Short, ByVal mReportType As Short, ByVal mWorkingDate As Date, ByVal mBranchCode As Integer, ByVal UserID As String, ByVal TerminalID As Integer, Optional ByVal mStartTDSAmt As Decimal = 0, Optional ByVal mEndTDSAmt As Decimal = 0, Optional ByVal mStartIntAmt As Decimal = 0, Optional ByVal mEndIntAmt As Decimal = 0, Optional ByVal mStartTrnDt As Date = Nothing, Optional ByVal mEndTrnDt As Date = Nothing, Optional ByVal mStartPayDt As Date = Nothing, Optional ByVal mEndPayDt As Date = Nothing, Optional ByVal mCustWise As Short = 0, Optional ByVal currencyCode As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' cls loads the layout by number and exposes it through m_Report, which is the object this
        ' method returns.
        Dim cls As New clsCallReport
        Dim dtbrpt As New DataTable
        Dim sqlConnection1 As New clsSqlServer
        Dim str As String = String.Empty
        Dim crSrchCondition As String
        Dim strRepHeader As String
        Dim strMainsql As String = ""
        Dim currCriteria As String = ""
        Try
            ' A reversed account, deposit or customer range returns before any SQL runs. Equal
            ' bounds are allowed and select a single value.
            If mStartAcNo > mEndAcNo Then Return Nothing
            If mStartDepNo > mEndDepNo Then Return Nothing
            If mStartCustNo > mEndCustNo Then Return Nothing
            ' Every clause added to crSrchCondition starts with " and " because it is appended
            ' after the WHERE base that ends in "a.Basetype = 6". The branch filter is placed
            ' between the two.
            crSrchCondition = " "
            crSrchCondition = crSrchCondition & " and t.DepositNumber between " & mStartDepNo & " and " & mEndDepNo
            ' The customer range is matched against the customer's TDS group, not t.CustNo. A
            ' missing group is taken as 0 through the null function from GetIsNullForSQL.
            crSrchCondition = crSrchCondition & " and " & GetIsNullForSQL() & "(c.tdsgroup,0) between " & mStartCustNo & " and " & mEndCustNo
            crSrchCondition = crSrchCondition & " and c.itcode between " & intSTTdsCode & " and " & intEndTdsCode
            ' For mReportOrder 3 and mReportType 4 this reads " Report Order  : 3  To Report Type
            ' 4", and it becomes part of the title in every layout.
            strRepHeader = " Report Order  : " & mReportOrder & "  To Report Type " & mReportType
            ' With mCustWise = 1 the account range applies to the customer code instead of the
            ' account number, so 100 to 200 selects customers 100 through 200. The same flag is
            ' emitted as the constant column mCustgroup for the layout to read.
            If mCustWise = 1 Then
                str = " c.code between " & mStartAcNo & " and " & mEndAcNo & " "
            Else
                str = " t.Acno between " & mStartAcNo & " and " & mEndAcNo & " "
            End If

            ' Optional Date parameters default to Nothing, which equals this midnight literal. The
            ' date filter is therefore added only when both ends are supplied, and a single bound
            ' is ignored.
            If mStartTrnDt <> #12:00:00 AM# And mEndTrnDt <> #12:00:00 AM# Then
                crSrchCondition = crSrchCondition & " and t.TrnDate between '" & GetDateStringForSQL(mStartTrnDt, False) & "' and '" & GetDateStringForSQL(mEndTrnDt, False) & "'"
            End If
            If mStartPayDt <> #12:00:00 AM# And mEndPayDt <> #12:00:00 AM# Then
                crSrchCondition = crSrchCondition & " and t.PaymentDate between '" & GetDateStringForSQL(mStartPayDt, False) & "' and '" & GetDateStringForSQL(mEndPayDt, False) & "'"
            End If
            ' currCriteria goes into the ON clause of the Accounts join, not the WHERE clause. An
            ' account in another currency then joins as nulls and is dropped by the a.Basetype = 6
            ' test, so it still works as a filter. Single quotes are doubled to keep the literal
            ' intact.
            If currencyCode.Trim.Length > 0 Then
                If currencyCode <> "ALL" Then
                    currCriteria = " and a.currencycode='" & currencyCode.Replace("'", "''") & "'"
                End If
            End If
            ' Type 2 keeps rows with ReversalInd 9, type 3 keeps rows with 1, and type 4 keeps
            ' rows whose indicator is null or zero. Any other value, such as 1, adds no filter and
            ' lists every row.
            Select Case mReportType
                Case 2
                    crSrchCondition = crSrchCondition & " and t.ReversalInd = 9 "
                Case 3
                    crSrchCondition = crSrchCondition & " and t.ReversalInd = 1 "
                Case 4
                    crSrchCondition = crSrchCondition & " and " & GetIsNullForSQL() & "(t.ReversalInd,0) = 0 "
            End Select

            ' The sort clause has to be the last text in crSrchCondition, because that string is
            ' appended at the very end of the statement. An order outside 1 to 4 adds no ORDER BY.
            Select Case mReportOrder
                Case 1
                    crSrchCondition = crSrchCondition & " Order by at.AlphaCode,c.tdsgroup,t.CustNo,t.DepositNumber "
                Case 2
                    crSrchCondition = crSrchCondition & " Order by at.alphacode,t.DepositNumber "
                Case 3
                    crSrchCondition = crSrchCondition & " Order by t.TrnDate,at.alphacode,t.DepositNumber "
                Case 4
                    crSrchCondition = crSrchCondition & " Order by t.PaymentDate,at.alphacode,t.DepositNumber "
            End Select
            ' Both statements select the same columns. The Oracle version uses nvl and ||
            ' concatenation and leaves out AS before table aliases, which Oracle rejects; the
            ' other uses isnull and +. custaddress joins the five residential address parts with
            ' two spaces between each, treating nulls as empty text.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strMainsql = " SELECT nvl(fiscalamount,0) as fiscalamount, " & mCustWise & " mCustgroup, c.code,c.name As CustName, " & _
                                        " t.Acno, t.DepositNumber, t.TrnDate, t.ProvisionDate, t.DepositAmount, m.DepositDate,m.maturitydate, " & _
                                        "t.InterestRate, t.InterestAmount, t.ITCode, t.TaxRate,  t.TDSAmount, t.TDSMaturityAmount, t.PaymentDate, " & _
                                        "t.PaymentBank, t.PaymentBranch, t.PaymentRemark, t.ReversalDate, t.ReversalAcno, " & _
                                        " t.ReversalRemark, t.ReversalInd, t.ReversalTRNType, t.CustNo, t.Accounting, t.Auto, t.Authorised, " & _
                                        "at.AlphaCode, t.ReversalAcno  RevAcn, a.Name, " & _
                                        " c.TDSGroup, op.AlphaCode  opr, sp.AlphaCode  spr, " & _
                                        "payop.AlphaCode  payopr, paysp.AlphaCode  payspr, " & _
                                        "revop.AlphaCode revopr,   revsp.AlphaCode  revspr, at.CurrencyCode, c.GroupNo,c.PAN  ,nvl(c.resaddress1,'') || '  ' || nvl(c.resaddress2,'') || '  '  || nvl(c.resaddress3,'') || '  ' || nvl(c.rescity,'') || '  ' || nvl(c.respin,'') custaddress " & _
                                        " FROM         TDSMaster t LEFT OUTER JOIN  Customer c ON t.CustNo = c.Code LEFT OUTER JOIN " & _
                                        " Users payop ON t.PaymentOperator = payop.Code LEFT OUTER JOIN  Users  paysp ON " & _
                                        "t.PaymentSupervisor = paysp.Code LEFT OUTER JOIN  Users  revop ON " & _
                                        "t.ReversalOperator = revop.Code LEFT OUTER JOIN  Users  revsp ON " & _
                                        "t.ReversalSupervisor = revsp.Code LEFT OUTER JOIN  DepositMaster  m ON t.Acno = m.Acno AND " & _
                                        "t.DepositNumber = m.DepositNumber LEFT OUTER JOIN  AccountType  at INNER JOIN  Accounts  a ON " & _
                                        "at.CurrencyCode = a.CurrencyCode AND at.Code = a.Actype ON t.Acno = a.Acno AND " & _
                                        "t.BranchCode = a.BranchCode " & currCriteria & " LEFT OUTER JOIN  Users  op ON t.Operator = op.Code LEFT OUTER JOIN  Users  " & _
                                        "sp ON t.Supervisor = sp.Code  where  " & str & " and a.Basetype = 6 "
            Else
                strMainsql = " SELECT isnull(fiscalamount,0) as fiscalamount, " & mCustWise & " mCustgroup, c.code,c.name as CustName,t.Acno, t.DepositNumber, t.TrnDate," & _
                                        " t.ProvisionDate, t.DepositAmount, m.DepositDate,m.maturitydate, t.InterestRate, t.InterestAmount," & _
                                        " t.ITCode, t.TaxRate,  t.TDSAmount, t.TDSMaturityAmount, t.PaymentDate, t.PaymentBank, t.PaymentBranch," & _
                                        " t.PaymentRemark, t.ReversalDate, t.ReversalAcno, " & _
                                        " t.ReversalRemark, t.ReversalInd, t.ReversalTRNType, t.CustNo, t.Accounting, t.Auto, t.Authorised, " & _
                                        "at.AlphaCode, t.ReversalAcno AS RevAcn, a.Name, " & _
                                        " c.TDSGroup, op.AlphaCode AS opr, sp.AlphaCode AS spr, " & _
                                        "payop.AlphaCode AS payopr, paysp.AlphaCode AS payspr, " & _
                                        "revop.AlphaCode AS revopr,   revsp.AlphaCode AS revspr, at.CurrencyCode, c.GroupNo,c.PAN  ,isnull(c.resaddress1,'') + '  ' +isnull(c.resaddress2,'')+ '  '  +isnull(c.resaddress3,'')+ '  ' +isnull(c.rescity,'')+ '  ' +isnull(c.respin,'') custaddress " & _
                                        " FROM         TDSMaster AS t LEFT OUTER JOIN " & _
                                        " Customer AS c ON t.CustNo = c.Code LEFT OUTER JOIN " & _
                                        " Users AS payop ON t.PaymentOperator = payop.Code LEFT OUTER JOIN " & _
                                        " Users AS paysp ON t.PaymentSupervisor = paysp.Code LEFT OUTER JOIN " & _
                                        " Users AS revop ON t.ReversalOperator = revop.Code LEFT OUTER JOIN " & _
                                        " Users AS revsp ON t.ReversalSupervisor = revsp.Code LEFT OUTER JOIN " & _
                                        " DepositMaster AS m ON t.Acno = m.Acno AND " & _
                                        "t.DepositNumber = m.DepositNumber LEFT OUTER JOIN " & _
                                        " AccountType AS at INNER JOIN " & _
                                        " Accounts AS a ON at.CurrencyCode = a.CurrencyCode AND at.Code = a.Actype ON t.Acno = a.Acno AND " & _
                                        "t.BranchCode = a.BranchCode " & currCriteria & " LEFT OUTER JOIN " & _
                                        " Users AS op ON t.Operator = op.Code LEFT OUTER JOIN " & _
                                        " Users AS sp ON t.Supervisor = sp.Code  where  " & str & " and a.Basetype = 6 "
            End If

            ' The head office branch sees every branch; any other branch is limited to its own
            ' rows.
            If mBranchCode <> HOBRANCHCODE Then
                strMainsql = strMainsql & " and t.branchcode = " & mBranchCode
            End If
            ' The conditions are appended after the branch filter so that any ORDER BY stays at
            ' the end. For example, with branch 5, report type 4 and order 3, the statement ends
            ' "a.Basetype = 6 and t.branchcode = 5 and t.DepositNumber between ... = 0 Order by
            ' t.TrnDate,at.alphacode,t.DepositNumber".
            strMainsql = strMainsql & crSrchCondition
            ' The complete SQL is logged under the method name before it runs.
            AddToLog("getTDSRegister", strMainsql)
            dtbrpt = OpenDataTable(strMainsql, "", True)
            ' An empty result is the only case that reports "no data" to the caller through
            ' blnData.
            If dtbrpt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            ' Orders 1 and 2 share layout 102 and differ only in which group sections are hidden.
            ' Orders 3 and 4 use layouts 104 and 103, whose text objects sit in the page header
            ' and page footer areas.
            Select Case mReportOrder
                Case 1
                    ' If the layout cannot be loaded, the method returns Nothing and leaves
                    ' blnData unchanged.
                    If cls.GetReport(102, EnumClass.RptFileTypeEnum.Active, True) Then
                        ' Errors while binding or setting text objects are swallowed here. A
                        ' missing object leaves the rest of the layout as loaded, and the report
                        ' is still returned as successful.
                        Try
                            With cls.m_Report
                                .Database.Tables(0).SetDataSource(dtbrpt)
                                CType(.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                                ' The footer stamp uses the machine's current date and time;
                                ' mWorkingDate appears only in the title.
                                CType(.ReportDefinition.Areas("Area11").Sections(0).ReportObjects("text22"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                                CType(.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("Text23"), TextObject).Text = "User : " & UserID & "/" & TerminalID
                                CType(.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "TDS Register " & strRepHeader & " ,From " & mStartTrnDt.ToString("dd/MM/yyyy") & " To " & mEndTrnDt.ToString("dd/MM/yyyy") & " as on " & mWorkingDate.ToString("dd/MM/yyyy")
                                CType(.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("txtUser"), TextObject).Text = "From Account No " & mStartAcNo & " To " & mEndAcNo & " From Deposit No " & mStartDepNo & " To " & mEndDepNo & " From Customer No " & mStartCustNo & " To " & mEndCustNo
                                ' Order 1 hides group levels 2 to 4, so only the outermost
                                ' grouping prints.
                                .ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = True
                                .ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = True
                                .ReportDefinition.Areas("GroupHeaderArea3").Sections(0).SectionFormat.EnableSuppress = True
                                .ReportDefinition.Areas("GroupFooterArea3").Sections(0).SectionFormat.EnableSuppress = True
                                .ReportDefinition.Areas("GroupHeaderArea4").Sections(0).SectionFormat.EnableSuppress = True
                                .ReportDefinition.Areas("GroupFooterArea4").Sections(0).SectionFormat.EnableSuppress = True
                            End With
                        Catch ex As Exception
                        End Try
                    Else
                        Return Nothing
                    End If
                Case 2
                    If cls.GetReport(102, EnumClass.RptFileTypeEnum.Active, True) Then
                        Try
                            With cls.m_Report
                                .Database.Tables(0).SetDataSource(dtbrpt)
                                CType(.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                                CType(.ReportDefinition.Areas("Area11").Sections(0).ReportObjects("text22"), TextObject).Text = "system date : " & Today.ToString("dd/MM/yyyy") & " time : " & TimeOfDay.ToString("HH:mm")
                                CType(.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("Text23"), TextObject).Text = "user : " & UserID & "/" & TerminalID
                                CType(.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "tds register " & strRepHeader & " ,from " & mStartTrnDt.ToString("dd/MM/yyyy") & " to " & mEndTrnDt.ToString("dd/MM/yyyy") & " as on " & mWorkingDate.ToString("dd/MM/yyyy")
                                CType(.ReportDefinition.Areas("Area2").Sections(0).ReportObjects("txtUser"), TextObject).Text = "From Account No " & mStartAcNo & " To " & mEndAcNo & " From Deposit No " & mStartDepNo & " To " & mEndDepNo & " From Customer No " & mStartCustNo & " To " & mEndCustNo
                                ' Order 2 hides only group levels 2 and 3, so group level 4 still
                                ' prints its header and footer.
                                .ReportDefinition.Areas("GroupHeaderArea2").Sections(0).SectionFormat.EnableSuppress = True
                                .ReportDefinition.Areas("GroupFooterArea2").Sections(0).SectionFormat.EnableSuppress = True
                                .ReportDefinition.Areas("GroupHeaderArea3").Sections(0).SectionFormat.EnableSuppress = True
                                .ReportDefinition.Areas("GroupFooterArea3").Sections(0).SectionFormat.EnableSuppress = True
                            End With
                        Catch ex As Exception
                        End Try
                    Else
                        Return Nothing
                    End If
                Case 3
                    If cls.GetReport(104, EnumClass.RptFileTypeEnum.Active, True) Then
                        With cls.m_Report
                            ' Here SetDataSource sits outside the inner Try. A binding failure
                            ' reaches the outer handler and is rethrown, while failures in setting
                            ' text objects are swallowed.
                            .Database.Tables(0).SetDataSource(dtbrpt)
                            Try
                                CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                                CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("text22"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                                CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text23"), TextObject).Text = "User : " & UserID & "/" & TerminalID
                                CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "TDS Register " & strRepHeader & " ,From " & mStartTrnDt.ToString("dd/MM/yyyy") & " To " & mEndTrnDt.ToString("dd/MM/yyyy") & " as on " & mWorkingDate.ToString("dd/MM/yyyy")
                                CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle1"), TextObject).Text = "From Account No " & mStartAcNo & " To " & mEndAcNo & " From Deposit No " & mStartDepNo & " To " & mEndDepNo & " From Customer No " & mStartCustNo & " To " & mEndCustNo
                            Catch ex As Exception
                            End Try
                        End With
                    Else
                        Return Nothing
                    End If
                Case 4
                    ' This case has no inner Try, so any failure in binding or in setting a text
                    ' object is rethrown by the outer handler. The user text goes into txtUser and
                    ' the ranges into txtRepTitle1, unlike orders 1 and 2.
                    If cls.GetReport(103, EnumClass.RptFileTypeEnum.Active, True) Then
                        With cls.m_Report
                            .Database.Tables(0).SetDataSource(dtbrpt)
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                            CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("text22"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtUser"), TextObject).Text = "User : " & UserID & "/" & TerminalID
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "TDS Register " & strRepHeader & " ,From " & mStartTrnDt.ToString("dd/MM/yyyy") & " To " & mEndTrnDt.ToString("dd/MM/yyyy") & " as on " & mWorkingDate.ToString("dd/MM/yyyy")
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle1"), TextObject).Text = "From Account No " & mStartAcNo & " To " & mEndAcNo & " From Deposit No " & mStartDepNo & " To " & mEndDepNo & " From Customer No " & mStartCustNo & " To " & mEndCustNo
                        End With
                    Else
                        Return Nothing
                    End If
                ' Orders other than 1 to 4 end here with Nothing, after the query has already run,
                ' and blnData keeps the caller's value.
                Case Else
                    Return Nothing
            End Select
            ' blnData is set only after a layout has been loaded and filled.
            blnData = True
            Return cls.m_Report
        Catch ex As Exception
            ' Every failure is rethrown through LANVOVEXError, tagged with the method name and
            ' g_modName.
            Throw LANVOVEXError(ex, "getTDSRegister ", g_modName, True)
        End Try
    End Function

#End Region

#End Region

End Class
