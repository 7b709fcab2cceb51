' Builds the SQL for several report queries and runs it through OpenDataTable. Three methods
' return a Crystal Reports document, one returns a raw DataTable and one returns a single branch
' value. Each report method works in the same order: load a numbered template through
' clsCallReport.GetReport, compose the query from its arguments, write a title into the "Text14"
' header object, log the SQL, then run it. On an empty result they return Nothing with blnData
' False; otherwise they bind the table and fill the "text13" and "text16" header objects. Null
' checks use the function name GetIsNullForSQL supplies, and dates are rendered by
' GetDateStringForSQL.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports System.Web
Imports Functions
Partial Public Class clsReport4
    Inherits clsCommon

#Region "Nri And ocb Trasnaction Report"

    ''' <summary>
    ''' Returns the credit and debit totals of authorised daily transactions on each branch's
    ''' head-office account, per currency, transaction code and branch. The "ALL" default and the
    ''' zero branch defaults each leave their filter off.
    ''' </summary>
    Public Function GetInterBranchTrasactionOnUsSubRep(Optional ByVal pFromBr As Integer = 0, Optional ByVal pToBr As Integer = 0, Optional ByVal pCurr As String = "ALL") As DataTable
        Dim strSQL As String
        Dim strCurr As String = ""
        Try
            ' The currency filter is added only when the trimmed, upper-cased argument is not
            ' "ALL". Single quotes are doubled so the value stays inside the literal; for example
            ' "usd " becomes and d.CurrencyCode = 'USD'.
            If pCurr.Trim.ToUpper <> "ALL" Then
                strCurr = " and d.CurrencyCode = '" & pCurr.Trim.ToUpper.Replace("'", "''") & "' "
            End If
            ' The branch range is applied only when both bounds are nonzero, so a 0 in either one
            ' reports every branch. BETWEEN includes both ends: 5 and 9 covers branches 5 through
            ' 9, and a lower bound above the upper bound matches no row.
            If pFromBr <> 0 And pToBr <> 0 Then
                strCurr &= " and d.BranchCode between  " & pFromBr & " and " & pToBr
            End If
            ' A crdr below 4 counts as credit and one above 3 as debit. For example, crdr 2 with
            ' Amount 500 adds 500 to Credit; the debit CASE yields null, and the null function
            ' turns it into 0. Rows must be authorised, have a null or 0 status and a type below
            ' 26, and belong to an account with a nonzero opening or closing balance. That account
            ' must also be the hoAccountNumber of the same branch. Grouping also by account and
            ' balances means one currency, code and branch can appear in several rows.
            strSQL = " select a.CurrencyCode,d.transactionCode ,d.BranchCode,  sum(" & GetIsNullForSQL() & "(case " & _
                     " when  d.crdr < 4 then d.Amount end ,0) ) Credit, " & _
                     " sum(" & GetIsNullForSQL() & "(case " & _
                     " when  d.crdr > 3 then d.Amount  end ,0) ) Debit " & _
                     " from branchglpl b, DailyTransactions d,Accounts a,BranchHoAccounts br " & _
                     " where (b.openingbalance<>0 or b.closingbalance <> 0) " & _
                     " and b.acno = d.acno and d.BranchCode = b.Branchcode " & _
                     " and " & GetIsNullForSQL() & "(d.status,0) = 0" & _
                     " and d.authorised = 1" & _
                     " and d.type < 26 " & _
                     " and a.acno = d.acno and br.hoAccountNumber = a.acno and br.branchcode = d.branchcode " & _
                     strCurr & _
                     " group by a.CurrencyCode,a.acno, b.openingbalance, " & _
                     " b.closingbalance, d.transactionCode,d.BranchCOde " & _
                     " Order by  a.CurrencyCode, d.transactionCode "

            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            ' Any failure is rethrown as the exception LANVOVEXError builds, labelled with this
            ' method's name.
            Throw LANVOVEXError(ex, "GetInterBranchTrasactionOnUsSubRep", "", True)
        End Try
    End Function

    ''' <summary>
    ''' Builds the NRI/OCB share transaction report over an inclusive LECDate range. SelectionCri 0
    ''' loads template 9091 with a detail title, and 1 loads template 9092 with a summary title.
    ''' blnData tells the caller whether a filled report came back.
    ''' </summary>
    Public Function GetNRIOCBTrnDtl(ByRef blnData As Boolean, ByVal SelectionCri As Integer, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim obj As New clsCallReport
        Dim _SQL As String
        Dim dt As New DataTable
        Try
            If SelectionCri = 0 Then
                If obj.GetReport(9091, Enums.EnumClass.RptFileTypeEnum.Regular, True) = True Then
                    ' CustPISTransaction drives the outer joins, but the WHERE tests on
                    ' InvestorType.LangId and scripttransaction.LangId reject rows where those
                    ' joins found nothing. Only transactions with a matching investor type and
                    ' transaction nature in that language are kept. This variant upper-cases
                    ' LangId before comparing, so any casing of the stored value matches.
                    _SQL = " SELECT CustPISTransaction.Auto, CustPISTransaction.DailyAuto, CustPISTransaction.TrnDate, CustPISTransaction.BranchCode,  " & _
                    "CustPISTransaction.CustomerCode, CustPISTransaction.ScriptCode, CustPISTransaction.LECNo, CustPISTransaction.LECDate,  " & _
                    "CustPISTransaction.RefrenceNo, CustPISTransaction.Remarks, CustPISTransaction.Qty, CustPISTransaction.Rate, CustPISTransaction.Amount,  " & _
                    "CustPISTransaction.TransactionCode, Customer.Name AS CustomerName, InvestorType.Descr AS InvestorType, ShareScriptMaster.CompanyName,  " & _
                    "ShareScriptMaster.ShareNature, scripttransaction.Descr AS NatureOfTransaction,ShareSecurityNature.Descr as InvestmentType, CustPISTransaction.SelPurc  " & _
                    "FROM         ShareScriptMaster LEFT OUTER JOIN  ShareSecurityNature ON ShareScriptMaster.SecNature = ShareSecurityNature.Code RIGHT OUTER JOIN  " & _
                    "scripttransaction RIGHT OUTER JOIN  CustPISTransaction ON scripttransaction.Code = CustPISTransaction.TransactionCode ON  " & _
                    "ShareScriptMaster.ScriptCode = CustPISTransaction.ScriptCode LEFT OUTER JOIN  " & _
                    "CustomerPISDetails INNER JOIN  InvestorType ON CustomerPISDetails.InvestorType = InvestorType.Code ON  " & _
                    "CustPISTransaction.CustomerCode = CustomerPISDetails.CustNo LEFT OUTER JOIN  " & _
                    "Customer ON CustPISTransaction.CustomerCode = Customer.Code " & _
                    " WHERE     (UPPER(InvestorType.LangId) = 'EN-US') AND (UPPER(scripttransaction.LangId) = 'EN-US')  " & _
                    "and CustPISTransaction.LECDate > = '" & GetDateStringForSQL(FromDate, False) & "' " & _
                    "and CustPISTransaction.LECDate <= '" & GetDateStringForSQL(ToDate, False) & "'  "
                    ' Dates are formatted with an explicit en-US culture so month names stay
                    ' English whatever the thread culture is. For example, the fifth of March
                    ' prints as 05-Mar followed by the four-digit year.
                    CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "NRI/OCB Transaction Report " & _
                    "LEC Date From " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US")) & _
                    " Running Date " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US"))
                End If
            ElseIf SelectionCri = 1 Then
                ' Same query as the detail variant, except that LangId is compared with 'en-US'
                ' exactly as stored, without upper-casing.
                If obj.GetReport(9092, Enums.EnumClass.RptFileTypeEnum.Regular, True) = True Then
                    _SQL = " SELECT CustPISTransaction.Auto, CustPISTransaction.DailyAuto, CustPISTransaction.TrnDate, CustPISTransaction.BranchCode,  " & _
                      "CustPISTransaction.CustomerCode, CustPISTransaction.ScriptCode, CustPISTransaction.LECNo, CustPISTransaction.LECDate,  " & _
                      "CustPISTransaction.RefrenceNo, CustPISTransaction.Remarks, CustPISTransaction.Qty, CustPISTransaction.Rate, CustPISTransaction.Amount,  " & _
                      "CustPISTransaction.TransactionCode, Customer.Name AS CustomerName, InvestorType.Descr AS InvestorType, ShareScriptMaster.CompanyName,  " & _
                      "ShareScriptMaster.ShareNature, scripttransaction.Descr AS NatureOfTransaction,ShareSecurityNature.Descr as InvestmentType, CustPISTransaction.SelPurc  " & _
                      "FROM         ShareScriptMaster LEFT OUTER JOIN  ShareSecurityNature ON ShareScriptMaster.SecNature = ShareSecurityNature.Code RIGHT OUTER JOIN  " & _
                      "scripttransaction RIGHT OUTER JOIN  CustPISTransaction ON scripttransaction.Code = CustPISTransaction.TransactionCode ON  " & _
                      "ShareScriptMaster.ScriptCode = CustPISTransaction.ScriptCode LEFT OUTER JOIN  " & _
                      "CustomerPISDetails INNER JOIN  InvestorType ON CustomerPISDetails.InvestorType = InvestorType.Code ON  " & _
                      "CustPISTransaction.CustomerCode = CustomerPISDetails.CustNo LEFT OUTER JOIN  " & _
                      "Customer ON CustPISTransaction.CustomerCode = Customer.Code " & _
                      " WHERE     (InvestorType.LangId = 'en-US') AND (scripttransaction.LangId = 'en-US')  " & _
                      "and CustPISTransaction.LECDate > = '" & GetDateStringForSQL(FromDate, False) & "' " & _
                      "and CustPISTransaction.LECDate <= '" & GetDateStringForSQL(ToDate, False) & "'  "
                    CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "NRI/OCB Transaction Summary Report " & _
                    "LEC Date From " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US")) & _
                    " Running Date " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US"))
                End If
            End If
            ' The SQL is logged before it runs, so the text is recorded even when execution
            ' throws.
            AddToLog("GetNRIOCBTrnDtl", _SQL)
            dt = OpenDataTable(_SQL, "", True)
            ' With no rows the loaded template is closed and Nothing is returned. Callers must
            ' check blnData or the Nothing return before using the result.
            If dt.Rows.Count = 0 Then
                obj.m_Report.Close()
                blnData = False
                Return Nothing
            Else
                ' The DataTable is bound to the report's first table, so the column aliases in the
                ' SELECT must match the field names the template expects.
                obj.m_Report.Database.Tables(0).SetDataSource(dt)
                CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                ' The footer-style header shows user and terminal joined by " / ", for example
                ' ADMIN / 12.
                CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True
            End If
            Return obj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNRIOCBTrnDtl", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds the salary bag received report from template 9093 over an inclusive ReceiveDate
    ''' range. Records with status 9 are dropped, and a null status counts as 0, so it passes.
    ''' Status 1 reports a branch range; any other value reports the single branch Branchid.
    ''' </summary>
    Public Function GetSalaryBagReceivedDtl(ByRef blnData As Boolean, ByVal Status As Integer, ByVal Branchid As Integer, ByVal FromBranchCode As Integer, ByVal ToBranchCode As Integer, ByVal FromBranchName As String, ByVal ToBranchName As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim obj As New clsCallReport
        Dim _SQL As String
        Dim dt As New DataTable
        Try
            If obj.GetReport(9093, Enums.EnumClass.RptFileTypeEnum.Regular, True) = True Then
                ' Status is also written into the select list as the literal column LoginUser, so
                ' the template can read which mode produced the data.
                _SQL = " SELECT SalaryBagDetails.Auto, SalaryBagDetails.BranchCode, SalaryBagDetails.OrgCode, SalaryBagDetails.DeptCode, SalaryBagDetails.ReferenceNo,  " & _
                "SalaryBagDetails.ReceiveDate, SalaryBagDetails.CurrencyCode, SalaryBagDetails.DebitAcNo, SalaryBagDetails.Amount,  " & _
                "SalaryBagDetails.ExecutionDate, SalaryBagDetails.Remarks, SalaryBagDetails.Operator, SalaryBagDetails.EntryNode, SalaryBagDetails.EntryDate,  " & _
                "SalaryBagDetails.Authorised, SalaryBagDetails.Status, SalaryBagDetails.Supervisor, SalaryBagDetails.AuthoNode, SalaryBagDetails.AuthoDateTime,  " & _
                "SalaryBagDetails.TotalEmp, BranchMaster.Name AS BranchName, DepartmentMaster.Descr AS DepartmentName,  " & _
                "OrganizationMaster.Descr AS OrganizationName, OPRUser.AlphaCode AS OperatorUser, SPRUser.AlphaCode AS Superviser," & Status & " as LoginUser " & _
                "FROM         SalaryBagDetails LEFT OUTER JOIN  Users SPRUser ON SalaryBagDetails.Supervisor = SPRUser.Code LEFT OUTER JOIN  " & _
                "Users OPRUser ON SalaryBagDetails.Operator = OPRUser.Code LEFT OUTER JOIN  OrganizationMaster ON SalaryBagDetails.OrgCode = OrganizationMaster.Code LEFT OUTER JOIN  " & _
                "BranchMaster ON SalaryBagDetails.BranchCode = BranchMaster.Code LEFT OUTER JOIN  " & _
                "DepartmentMaster ON SalaryBagDetails.DeptCode = DepartmentMaster.Code AND " & _
                "SalaryBagDetails.OrgCode = DepartmentMaster.OrgCode  " & _
                "where SalaryBagDetails.ReceiveDate > = '" & GetDateStringForSQL(FromDate, False) & "' and SalaryBagDetails.ReceiveDate <= '" & GetDateStringForSQL(ToDate, False) & "' and " & GetIsNullForSQL() & "(SalaryBagDetails.status,0)<>9 "
                ' This block and the Status = 1 block below exclude each other, so exactly one
                ' filter, ordering and title is applied. This title prints FromDate.Date and
                ' mworkingdate with default formatting, unlike the fixed en-US format used for the
                ' range title.
                If Status <> 1 Then
                    _SQL &= " and SalaryBagDetails.BranchCode=" & Branchid & " order by SalaryBagDetails.ReceiveDate "
                    CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Salary Bag Received Report For " & _
                    "For Branch Code: " & Branchid & " " & gBranchName & _
                    "  For The Period Of  " & FromDate.Date & " To " & ToDate.Date & " As on " & mworkingdate
                End If
                If Status = 1 Then
                    ' The branch range includes both ends: From 10 and To 20 keeps branches 10
                    ' through 20.
                    _SQL = _SQL & " and SalaryBagDetails.BranchCode >=  " & FromBranchCode & " and SalaryBagDetails.BranchCode <= " & ToBranchCode & " order by SalaryBagDetails.ReceiveDate  "
                    CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Salary Bag Received Report For, " & _
                    "From Branch: " & FromBranchCode & " " & FromBranchName & " To " & ToBranchCode & " " & ToBranchName & _
                    " For The Period Of  " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US")) & _
                    " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US"))
                End If
            End If
            AddToLog("GetSalaryBagReceivedDtl", _SQL)
            dt = OpenDataTable(_SQL, "", True)
            ' With no rows the method returns Nothing with blnData False before any header text is
            ' set.
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                obj.m_Report.Database.Tables(0).SetDataSource(dt)
                CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True
            End If
            Return obj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNRIOCBTrnDtl", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds the employee-level salary bag payment report from template 9094, limited to
    ''' organisation codes FromOrg through ToOrg. Type 0 selects All, 1 Paid and 2 Outstanding.
    ''' Status 1 selects a branch range and any other value the single branch Branchid. As in the
    ''' received report, Status is also returned as the LoginUser column.
    ''' </summary>
    Public Function GetSalaryBagEmpDtl(ByRef blnData As Boolean, ByVal Status As Integer, ByVal Branchid As Integer, ByVal Type As Integer, ByVal FromBranchCode As Integer, ByVal ToBranchCode As Integer, ByVal FromBranchName As String, ByVal ToBranchName As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal FromOrg As Integer, ByVal ToOrg As Integer, ByVal FromOrgNm As String, ByVal ToorgNm As String, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim obj As New clsCallReport
        Dim _SQL As String
        Dim dt As New DataTable
        Dim _Type As String
        Try
            If obj.GetReport(9094, Enums.EnumClass.RptFileTypeEnum.Regular, True) = True Then
                ' SalaryBagEmpTransactions drives the joins. The bag record is matched on branch,
                ' organisation, department and bag reference, and the employee master on employee,
                ' department and organisation. The ReceiveDate IS NOT NULL test then drops any
                ' transaction without a matching bag. Transactions with status 9 are excluded, and
                ' a null status counts as 0.
                _SQL = " SELECT SalaryBagEmpMaster.OrgCode, SalaryBagEmpMaster.DeptCode, SalaryBagEmpMaster.EmpCode, SalaryBagEmpMaster.EmpName,  " & _
                "SalaryBagEmpMaster.SalaryAmt, SalaryBagEmpMaster.PayMode, SalaryBagEmpTransactions.PaymentDate, PaidBranch.Name AS BranchName,  " & _
                "OrganizationMaster.Descr AS OrganizationName, DepartmentMaster.Descr AS DepartmentName, SalaryBagEmpTransactions.BagRefNo,  " & _
                "SalaryBagEmpTransactions.EmpCode AS TrnEmpCode, SalaryBagEmpTransactions.EmpName AS TrnEmpName,  " & _
                "SalaryBagEmpTransactions.SalaryAmt AS TrnSalaryAmt, SalaryBagEmpTransactions.EntryNode, SalaryBagEmpTransactions.EntryDate,  " & _
                "SalaryBagEmpTransactions.Particulars, SalaryBagEmpTransactions.DailyAuto, UOperator.AlphaCode AS OperatorUSer,  " & _
                "USuperviser.AlphaCode AS SuperviserUSer, " & GetIsNullForSQL() & "(SalaryBagEmpTransactions.Status, 0) AS status, SalaryBagDetails.ReferenceNo,  " & _
                "ReceivedBranch.Name AS ReceivedBranch, SalaryBagDetails.CurrencyCode, SalaryBagDetails.ReceiveDate,  " & _
                "SalaryBagEmpTransactions.PayMode AS SalaryBagTrnPaymode," & Status & " AS LoginUser, SalaryBagEmpTransactions.BranchCode " & _
                " FROM         OrganizationMaster RIGHT OUTER JOIN  " & _
                "DepartmentMaster RIGHT OUTER JOIN  SalaryBagDetails INNER JOIN  " & _
                "BranchMaster ReceivedBranch ON SalaryBagDetails.BranchCode = ReceivedBranch.Code RIGHT OUTER JOIN  " & _
                "Users UOperator RIGHT OUTER JOIN  BranchMaster PaidBranch RIGHT OUTER JOIN  " & _
                "SalaryBagEmpTransactions ON PaidBranch.Code = SalaryBagEmpTransactions.PaidFromBranch ON  " & _
                "UOperator.Code = SalaryBagEmpTransactions.PaidBy LEFT OUTER JOIN  " & _
                "Users USuperviser ON SalaryBagEmpTransactions.Supervisor = USuperviser.Code LEFT OUTER JOIN  " & _
                "SalaryBagEmpMaster ON SalaryBagEmpTransactions.EmpCode = SalaryBagEmpMaster.EmpCode AND  " & _
                "SalaryBagEmpTransactions.DeptCode = SalaryBagEmpMaster.DeptCode AND  " & _
                "SalaryBagEmpTransactions.OrgCode = SalaryBagEmpMaster.OrgCode ON  " & _
                "SalaryBagDetails.BranchCode = SalaryBagEmpTransactions.BranchCode AND SalaryBagDetails.OrgCode = SalaryBagEmpTransactions.OrgCode AND  " & _
                "SalaryBagDetails.DeptCode = SalaryBagEmpTransactions.DeptCode AND SalaryBagDetails.ReferenceNo = SalaryBagEmpTransactions.BagRefNo ON  " & _
                "DepartmentMaster.Code = SalaryBagEmpMaster.DeptCode AND DepartmentMaster.OrgCode = SalaryBagEmpMaster.OrgCode ON  " & _
                "OrganizationMaster.Code = SalaryBagEmpMaster.OrgCode  " & _
                "where SalaryBagDetails.ReceiveDate is not null and   SalaryBagEmpTransactions.orgCode >=  " & FromOrg & " and SalaryBagEmpTransactions.orgCode <= " & ToOrg & " and " & GetIsNullForSQL() & "(SalaryBagEmpTransactions.status,0)<>9 "
                ' Types 0 and 1 both restrict ReceiveDate to the inclusive FromDate to ToDate
                ' period. Type 1 also runs the next block, so Paid means within the period and
                ' status exactly 1.
                If Type = 0 Or Type = 1 Then
                    If Type = 0 Then
                        _Type = "All"
                    End If
                    _SQL = _SQL & " and SalaryBagDetails.ReceiveDate > = '" & GetDateStringForSQL(FromDate, False) & "' and SalaryBagDetails.ReceiveDate <= '" & GetDateStringForSQL(ToDate, False) & "'   "
                End If
                ' A null status is never 1, so unpaid transactions with no status recorded are
                ' left out of Paid.
                If Type = 1 Then
                    _Type = "Paid"
                    _SQL &= " and SalaryBagEmpTransactions.status  = 1"
                End If
                ' Outstanding ignores ToDate. It keeps bags received on or before FromDate whose
                ' transaction status is not 1, treating null as 0. For example, a bag received
                ' earlier with a null status is listed. Any Type other than 0, 1 or 2 adds no date
                ' or status filter at all.
                If Type = 2 Then
                    _Type = "Outstanding"
                    _SQL &= " and SalaryBagDetails.ReceiveDate < = '" & GetDateStringForSQL(FromDate, False) & "' and " & GetIsNullForSQL() & "(SalaryBagEmpTransactions.Status,0) <>1  "
                End If

                If Status <> 1 Then
                    ' In single-branch mode only bags received at Branchid are kept, and the title
                    ' uses the global gBranchName for that branch.
                    _SQL &= " and SalaryBagDetails.BranchCode=" & Branchid
                    ' Outstanding has no period, so its header shows a single date. That date is
                    ' the FromDate cut-off, here and in the branch-range header below.
                    If Type <> 2 Then
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Salary Bag Employee " & _Type & " Transaction Report For " & _
                        "Branch: " & Branchid & " " & gBranchName & _
                        " For The Period Of  " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US")) & _
                    " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US"))
                    ElseIf Type = 2 Then
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Salary Bag Employee " & _Type & " Transaction Report For " & _
                        "Branch: " & Branchid & " " & gBranchName & " As On Date  " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US"))
                    End If
                End If
                If Status = 1 Then
                    ' The branch range is inclusive and applies to the receiving branch of the
                    ' bag, not to the paying branch shown as BranchName.
                    _SQL &= " and SalaryBagDetails.BranchCode between " & FromBranchCode & " and " & ToBranchCode & " "
                    If Type <> 2 Then
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Salary Bag Employee " & _Type & " Transaction Report For " & _
                        "From Branch: " & FromBranchCode & " " & FromBranchName & " To " & ToBranchCode & " " & ToBranchName & _
                        " For The Period Of  " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US")) & " To " & ToDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US")) & _
                        " As on " & mworkingdate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US"))
                    ElseIf Type = 2 Then
                        CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Salary Bag Employee " & _Type & " Transaction Report For " & _
                        "From Branch: " & FromBranchCode & " " & FromBranchName & " To " & ToBranchCode & " " & ToBranchName & _
                        " As On Date " & FromDate.ToString("dd-MMM-yyyy", New System.Globalization.CultureInfo("en-US"))
                    End If
                End If
            End If
            AddToLog("GetSalaryBagEmpDtl", _SQL)
            dt = OpenDataTable(_SQL, "", True)
            ' With no rows the method returns Nothing with blnData False, and the caller shows
            ' nothing.
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            Else
                ' The table is bound to the report's first table, so the SELECT aliases such as
                ' TrnEmpCode and SalaryBagTrnPaymode must match the template's fields.
                obj.m_Report.Database.Tables(0).SetDataSource(dt)
                CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(obj.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
                blnData = True
            End If
            Return obj.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSalaryBagEmpDtl", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads the BranchType column of the branchmaster row whose code equals BranchID and returns
    ''' it as an Integer.
    ''' </summary>
    Public Function GetBranchType(ByVal BranchID As Integer) As Integer
        Try
            Dim _SQL As String
            _SQL = "select BranchType from branchmaster where code=" & BranchID & ""
            Dim blnHO As Integer
            ' The scalar from ExecuteScalar is converted to Integer implicitly on assignment.
            blnHO = ExecuteScalar(_SQL, True)
            Return blnHO
        Catch ex As Exception
            ' Any failure is rethrown as the exception LANVOVEXError builds, labelled
            ' GetBranchType.
            Throw LANVOVEXError(ex, "GetBranchType", g_modName, True)
        End Try
    End Function

#End Region


End Class
