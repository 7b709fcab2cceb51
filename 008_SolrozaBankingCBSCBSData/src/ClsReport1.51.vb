' Builds Crystal Reports documents for several banking reports: daily branch totals, guarantee
' margin changes, balances by account type and cheque-book print or reprint registers, plus a
' lookup of borrower account types. Each report method writes its SQL as text, using Oracle syntax
' (|| and varchar2) when DBType is 2 and the other dialect's syntax otherwise. It fetches the rows
' with OpenDataTable, loads a template by numeric id through clsCallReport.GetReport, binds the
' rows to the template's first table and fills header text objects by name. The ByRef blnData flag
' is False when there are no rows to show, and the method then returns Nothing. Errors in the
' outer blocks are passed to LANVOVEXError with the method name and rethrown.
Imports VB = Microsoft.VisualBasic
Imports System.Text
Imports System.Data.OracleClient
Imports System.IO
Imports System.Web.HttpContext
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class ClsReport1
    Inherits clsCommon
  
    ''' <summary>
    ''' Gives one row per branch code from mFrBrcode to mToBrcode, inclusive. Each row holds AFN and
    ''' USD debit and credit totals, plus totals for charges, loans given out, loan interest and
    ''' loan collections on mTrnDate.
    ''' </summary>
    Public Function GetDailyReoprtOfProvincesList(ByRef blnData As Boolean, ByVal mFrBrcode As Int16, ByVal mToBrcode As Int16, ByVal mDetail As Int16, _
                     ByVal mTrnDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Integer, ByVal mRepTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim dt As New DataTable
        Dim objReport As New clsCallReport
        Dim mBrcode As Integer = 0
        Dim sqlstr As String = ""
        Dim mBrcodeStr() As String
        Dim dtb As DataTable
        Dim rb As DataRow
        Dim strSql As New StringBuilder
        Dim mTableName As String = ""

        Try
            ' The template loads before any query runs. If GetReport returns False, nothing is
            ' queried and dt stays the empty table created above, so the row-count check returns
            ' Nothing with blnData False.
            If objReport.GetReport(10320, RptFileTypeEnum.CrystalReport, True) = True Then
                ' A date equal to the working date reads the live dailytransactions table. Any
                ' other date reads the month table that GetTrnMonthTableName names for mTrnDate.
                If mTrnDate = mworkingdate Then
                    mTableName = "dailytransactions"
                Else
                    mTableName = GetTrnMonthTableName(mTrnDate, True)
                End If
                ' In both branches each code is followed by a comma. Oracle returns one row per
                ' code, which the loop joins together. The other path uses FOR XML PATH('') so the
                ' server returns the whole list as one string.
                If DBType = 2 Then
                    sqlstr = "select cast(code as varchar2(20)) || ',' from branchmaster where code between " & mFrBrcode & " and " & mToBrcode & " order by code "
                    dtb = New DataTable
                    dtb = OpenDataTable(sqlstr, dtb, "BranchMaster", True)
                    sqlstr = ""
                    For Each rb In dtb.Rows
                        sqlstr = sqlstr & rb(0)
                    Next
                Else
                    sqlstr = "select cast(code as varchar) + ',' from branchmaster where code between " _
                            & mFrBrcode & " and " & mToBrcode & " order by code  for xml path ('')"
                    ' Convert.ToString turns a null scalar into an empty string, which the length
                    ' check below then catches.
                    sqlstr = Convert.ToString(ExecuteScalar(sqlstr, True))
                End If

                ' The branch list always ends in a comma, which Left drops before the split. For
                ' example, "101,102,105," gives the codes 101, 102 and 105. If no branch lies in
                ' the range the string is empty, and the caller gets Nothing with blnData False.
                If sqlstr.Length = 0 Then
                    blnData = False
                    Return Nothing
                End If
                mBrcodeStr = VB.Split(VB.Left(sqlstr, sqlstr.Length - 1), ",")
                For mBrcode = 0 To mBrcodeStr.Length - 1
                    ' For each branch, eight scalar subqueries are cross-joined into a single row.
                    ' crdr above 3 counts as a debit and below 4 as a credit. Only rows with
                    ' status 0 and authorised 1 count. The currency comes from the joined account,
                    ' and the null-replacement function turns an empty sum into 0.
                    strSql.Append("select (select name from branchmaster where code=" & mBrcodeStr(mBrcode) & ") brName, DebitAf.*, CreditAf.*, DebitUSD.*,CreditUSD.*, Charges.*, DistributedLoans.*, InterestofLoans.*, LoansColl.* from ")
                    strSql.Append("(select " & GetIsNullForSQL() & "(sum(Amount),0) DebitAf from " & mTableName & " d,accounts a where d.acno = a.acno and d.branchcode=" & mBrcodeStr(mBrcode) & " and d.crdr > 3 and d.status =0 and d.authorised=1 and a.CurrencyCode='AFN') DebitAf,")
                    strSql.Append("(select " & GetIsNullForSQL() & "(sum(Amount),0) CreditAf from " & mTableName & " d,accounts a where d.acno = a.acno and d.branchcode=" & mBrcodeStr(mBrcode) & " and d.crdr < 4 and d.status =0 and d.authorised=1 and a.CurrencyCode='AFN') CreditAf,")
                    strSql.Append("(select " & GetIsNullForSQL() & "(sum(Amount),0) DebitUSD from " & mTableName & " d,accounts a where d.acno = a.acno and d.branchcode=" & mBrcodeStr(mBrcode) & " and d.crdr > 3 and d.status =0 and d.authorised=1 and a.CurrencyCode='USD') DebitUSD,")
                    strSql.Append("(select " & GetIsNullForSQL() & "(sum(Amount),0) CreditUSD from " & mTableName & " d,accounts a where d.acno = a.acno and d.branchcode=" & mBrcodeStr(mBrcode) & " and d.crdr < 4 and d.status =0 and d.authorised=1 and a.CurrencyCode='USD') CreditUSD,")
                    ' These four totals filter only by the transaction type code (15, 31, 21 or
                    ' 32) and branch. They do not join to accounts, so they add up amounts in
                    ' every currency.
                    strSql.Append("(select " & GetIsNullForSQL() & "(sum(Amount),0) Charges from " & mTableName & " where type=15 and branchcode=" & mBrcodeStr(mBrcode) & " and status =0 and authorised=1) Charges,")
                    strSql.Append("(select " & GetIsNullForSQL() & "(sum(Amount),0) DistributedLoans from " & mTableName & " where type=31 and branchcode=" & mBrcodeStr(mBrcode) & "  and status =0 and authorised=1) DistributedLoans,")
                    strSql.Append("(select " & GetIsNullForSQL() & "(sum(Amount),0) InterestofLoans from " & mTableName & " where type=21 and branchcode=" & mBrcodeStr(mBrcode) & " and status =0 and authorised=1) InterestofLoans,")
                    strSql.Append("(select " & GetIsNullForSQL() & "(sum(Amount),0) LoansColl from " & mTableName & " where type=32 and branchcode=" & mBrcodeStr(mBrcode) & " and status =0 and authorised=1) LoansColl")
                    ' Union All is left off only after the last code in the list, which is the
                    ' final select.
                    If mBrcode < mBrcodeStr.Length - 1 Then
                        strSql.Append(" Union All ")
                    End If

                Next
                ' The query returns one row per branch code in the list, including branches with
                ' no transactions, whose totals are all 0.
                dt = OpenDataTable(strSql.ToString, "", True)
            End If
            ' The log line is written even when the template failed to load; the logged SQL is
            ' then empty.
            AddToLog("GetDailyReoprtOfProvincesList", strSql.ToString)
            strSql = Nothing
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The header objects are looked up by name in the first section of PageHeaderArea1. A
            ' name missing from the template makes the lookup throw, and the outer Catch then
            ' wraps the error.
            CType(objReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("Text2"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mRepTitle
            CType(objReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("rptTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            CType(objReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid
            CType(objReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txttrnDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mTrnDate.ToString("dd-MM-yyyy")

            ' The DataTable's column names must match the fields of the template's first table for
            ' the values to appear.
            objReport.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            Return objReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDailyReoprtOfProvincesList", g_modName, True)
        Finally
            ' Only the local references are cleared. The ReportDocument that was returned stays
            ' alive through the caller's reference.
            objReport = Nothing
            dt = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Lists authorised margin changes on guarantees of BaseType 12 accounts in branch mbranchcode.
    ''' The rows are filtered by inclusive account, guarantee-number and transaction-date ranges and
    ''' sorted by account number.
    ''' </summary>
    Public Function GetBankGuarnteeMarginChange(ByRef blnData As Boolean, ByVal FromAcNumber As Int64, ByVal ToAcNumber As Int64, ByVal FromDate As Date, ByVal ToDate As Date, ByVal FromGuarnteeNo As Int64, ByVal ToGuarnteeNo As Int64, ByVal mworkingdate As Date, ByVal mbranchcode As Int16, ByVal userid As String, ByVal terminalid As Integer, ByVal mRepTitle As String, Optional ByVal margin As Int16 = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sqlstr As String

        Dim dt As New DataTable
        Dim objReport As New clsCallReport
        Try

            ' If GetReport returns False, sqlstr is never set and dt stays empty, so the method
            ' logs an empty statement and returns Nothing with blnData False.
            If objReport.GetReport(10314, RptFileTypeEnum.CrystalReport, True) = True Then

                ' b is the guarantee account, e the reference account, c the operator and f the
                ' issue record matched on both AcNo and GuaranteeNo. DiffMargin is OldMarAmount
                ' minus NewMarAmount: for example, 500 - 300 = 200 when the margin was lowered,
                ' and a negative value when it was raised.
                sqlstr = " SElect a.BranchCode, b.AcNo as AccountNo,b.Name as AccountName,a.GuaranteeNo, " & _
                    " a.Amount as GuaranteeAmount,a.OldMargin,a.OldMarAmount, a.NewMargin," & _
                    " a.NewMarAmount, (a.OldMarAmount - a.NewMarAmount)  as DiffMargin , " & _
                    IIf(DBType = 2, "(cast(c.Code as varchar2(20)) || '-' || c.AlphaCode)",
                                    "(cast(c.Code as Nvarchar) + '-' + c.AlphaCode)") & _
                    " as Operator, e.Acno as ReferenceAcNo,e.Name as  ReferenceAcName,a.TrnDate as TransactionDate " & _
                    " ,f.IssueDate from GuaranteeMarginChange a ,Accounts b, Users c,Accounts e,GuaranteeIssue f " & _
                    " where a.Acno = b.AcNo And " & GetIsNullForSQL() & "(a.Authorised, 0) = 1  " & _
                    " and " & GetIsNullForSQL() & "(a.Status,0) = 0 and a.Operator = c.Code " & _
                    " and a.RefAcNo = e.Acno and " & GetIsNullForSQL() & "(a.Status,0) <> 9 " & _
                    " and " & GetIsNullForSQL() & "(e.Status,0) <> 9 and a.Acno = f.Acno and  " & _
                    " a.GuaranteeNo = f.GuaranteeNo and a.GuaranteeNo >= " & FromGuarnteeNo & " and a.GuaranteeNo <= " & ToGuarnteeNo & _
                    " and a.TrnDate >= '" & GetDateStringForSQL(FromDate, False) & "' and a.TrnDate <= '" & GetDateStringForSQL(ToDate, False) & "'" & _
                    " and b.BaseType = 12 and b.AcNo >= " & FromAcNumber & " and b.AcNo <= " & ToAcNumber & _
                    " and b.BranchCode = " & mbranchcode
                ' margin 0 (the default), or any value other than 1 or 2, adds no filter, so both
                ' raised and lowered margins are listed.
                Select Case margin
                    Case 1  ' OldMargin > NewMargin
                        sqlstr = sqlstr & " and " & GetIsNullForSQL() & "(a.oldmargin,0) > " & GetIsNullForSQL() & "(a.newmargin,0) "
                    Case 2  ' OldMargin < NewMargin
                        sqlstr = sqlstr & " and " & GetIsNullForSQL() & "(a.oldmargin,0) < " & GetIsNullForSQL() & "(a.newmargin,0) "
                End Select

                sqlstr = sqlstr + "  Order by b.AcNo "

                dt = OpenDataTable(sqlstr, "", True)
            End If
            AddToLog("GetBankGuarnteeMarginChange", sqlstr)
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' Here the header objects are read from the first section of the first area, by name.
            With objReport
                CType(.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects.Item("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mRepTitle
                CType(.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects.Item("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects.Item("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & " / " & terminalid

                .m_Report.Database.Tables(0).SetDataSource(dt)
            End With
            blnData = True

            Return objReport.m_Report


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBankGuarnteeMarginChange", g_modName, True)

        End Try

    End Function


    ''' <summary>
    ''' Lists each account whose type code lies in mStartAcType to mEndAcType, with its GL number,
    ''' currency and clear balance (0 when null). The query runs before the template loads, so an
    ''' empty result never loads a template.
    ''' </summary>
    Public Function GetBankBalanceReport(ByRef blnData As Boolean, ByVal mStartAcType As Int64, ByVal mEndAcType As Int64, _
    ByVal userid As String, ByVal terminalid As Integer, ByVal RepTitle As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sqlstr As String
        Dim dt As DataTable
        Dim objReport As clsCallReport
        Try
            sqlstr = " Select a.GlAccountNumber,a.Code,a.AccountName,b.Name," & _
                    "b.CurrencyCode , " & GetIsNullForSQL() & "(d.ClearBalance,0) as Balance from AccountType  a, " & _
                    " accounts b ,accountMaster d  where b.AcType = a.Code and " & _
                     GetIsNullForSQL() & "(status,0) <> 9 and a.Code >= " & mStartAcType & _
                      "  and a.Code <= " & mEndAcType & " and b.AcNo = d.AcNo  "

            dt = New DataTable
            dt = OpenDataTable(sqlstr, "", True)
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If
            objReport = New clsCallReport
            If objReport.GetReport(13340, RptFileTypeEnum.CrystalReport, True) = True Then

                ' SetDataSource runs first inside this inner Try. If a header object is missing,
                ' the error is swallowed, and the report is still returned with its data bound but
                ' with the template's default header text.
                Try
                    With objReport.m_Report
                        .Database.Tables(0).SetDataSource(dt)

                        CType(.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(1).ReportObjects.Item("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(1).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = RepTitle
                        CType(.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(1).ReportObjects.Item("UserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid

                    End With
                Catch ex As Exception

                End Try
                blnData = True
            Else
                ' When the template fails to load, Nothing is returned without setting blnData, so
                ' the flag keeps whatever value the caller passed in.
                Return Nothing
            End If
            blnData = True
            Return objReport.m_Report

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetBankBalanceReport", g_modName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns the Code and AlphaCode of account types marked as borrower types (a null
    ''' ISBORROWERTYPE counts as 0), ordered by code. The table is empty if there are none.
    ''' </summary>
    Public Function GetAccountTypeForBorrower() As DataTable
        Dim sqlstr As String
        Dim dt As DataTable
        Try
            dt = New DataTable

            sqlstr = "SElect Code,AlphaCode From AccountType where " & GetIsNullForSQL() & "(ISBORROWERTYPE,0) = 1 " & _
                "Order by Code"


            dt = OpenDataTable(sqlstr, "", True)
            Return dt
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetAccountTypeForBorrower", g_modName, True)
        Finally
            ' The Return value has already been taken by this point, so clearing the local does
            ' not affect the table the caller receives.
            dt = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds a register of cheque books printed (printStatus 1) or reprinted (any other value)
    ''' within an account range and a print-date range. groupBy chooses whether the report groups by
    ''' account type or by print date.
    ''' </summary>
    Public Function GetChqBookPrintReport(ByRef blnData As Boolean, _
                                          ByVal mStartAcNo As Int64, _
                                          ByVal mEndAcNo As Int64, _
                                          ByVal mFromDate As Date, _
                                          ByVal mToDate As Date, _
                                          ByVal printStatus As Int16, _
                                          ByVal groupBy As Int16, _
                                          ByVal mWorkingDate As Date, _
                                          ByVal userId As String, _
                                          ByVal terminalId As Int16) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt As DataTable
        Dim objReport As clsCallReport

        Dim strSql As New StringBuilder
        Try
            strSql.Append("Select A.Acno,A.Name,CB.ChequeAlpha,CB.ChequeNumber,CB.PrintStatus,CB.Pages," & _
                          "CB.PrintOpr,CB.PrintDate,U.AlphaCode PrintOprName,A.Basetype,A.ACtype,ACT.AccountName AcTypeName ")
            ' The reprint columns and their joins are added together under the same condition,
            ' because those columns refer to the CP and UR aliases. The left outer joins keep
            ' books that have no reprint row or no matching operator.
            If printStatus <> 1 Then
                strSql.Append(" ,cp.RePrintDateTime,CP.RePrintNode,RePrintOpr,UR.AlphaCode RePrintOprName ")
            End If
            strSql.Append(" from ChequeBook CB left outer join users U on CB.PrintOpr = U.Code ")
            If printStatus <> 1 Then
                strSql.Append(" left outer join ChequeBookRePrint CP on CB.BranchCode=CP.BranchCode and CB.acno=CP.acno and CB.ChequeAlpha = CP.ChequeAlpha and CB.ChequeNumber = CP.ChequeNumber ")
                strSql.Append(" left outer join users UR on CP.RePrintOpr = UR.Code ")
            End If
            ' Accounts and AccountType are joined with commas after the ANSI joins, so the
            ' conditions in the WHERE clause below are what link them. Only accounts with
            ' ProcessOver 1, Authorised 0 and a status other than 9 are included.
            strSql.Append(" ,Accounts A,AccountType ACT ")
            strSql.Append(" where CB.Authorised=1 and CB.Indicator<>9 ")
            strSql.Append("  and CB.Acno=A.Acno and A.AcType=ACT.Code And A.ProcessOver=1 ")
            strSql.Append(" And A.Authorised=0 And " & GetIsNullForSQL() & "(A.Status,0)<>9 ")
            strSql.Append(" and CB.AcNo between " & mStartAcNo & "  and " & mEndAcNo)
            strSql.Append(" and CB.PrintDate Between '" & GetDateStringForSQL(mFromDate, False) & "' and '" & GetDateStringForSQL(mToDate, False) & "'")


            ' The appended text has no leading space. It parses only because the previous fragment
            ' ends in a quote, so any clause inserted between them must start with a space.
            If printStatus = 1 Then
                strSql.Append("and " & GetIsNullForSQL() & "(PrintStatus,0) = 1")
            Else
                strSql.Append("and " & GetIsNullForSQL() & "(PrintStatus,0) > 1")
            End If
            dt = New DataTable
            dt = OpenDataTable(strSql.ToString, "", True)

            ' As in GetBankBalanceReport, an empty result returns before any template is loaded.
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            objReport = New clsCallReport
            Dim repDef As ReportDefinition

            If objReport.GetReport(13341, RptFileTypeEnum.CrystalReport, True) = True Then
                objReport.m_Report.Database.Tables(0).SetDataSource(dt)

                repDef = objReport.m_Report.ReportDefinition
                ' Errors while setting the headers, formulas or sections are swallowed here, so
                ' the bound report is still returned with blnData True.
                Try
                    CType(repDef.ReportObjects.Item("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' The title repeats the chosen ranges in dd-MMM-yyyy form. For example,
                    ' printStatus 1 gives "Cheque Book Print Register For AcNo between …".
                    CType(repDef.ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Cheque Book " & IIf(printStatus = 1, "Print", "RePrint") & " Register For AcNo between " & mStartAcNo & " and " & mEndAcNo & " and Print Date between " & mFromDate.ToString("dd-MMM-yyyy") & " and " & mToDate.ToString("dd-MMM-yyyy")
                    CType(repDef.ReportObjects.Item("txtSysDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mWorkingDate.ToString("dd-MMM-yyyy")
                    CType(repDef.ReportObjects.Item("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id/Terminal Id : " & userId & "/" & terminalId
                    ' groupBy 1 groups on ACtype and sets supDate to 1 and supActype to 0. Any
                    ' other value groups on PrintDate with the two flags reversed. The formula
                    ' text refers to the template's ChequeBookPrintReg fields, which are the
                    ' ACtype and PrintDate columns selected above.
                    If groupBy = 1 Then
                        objReport.m_Report.DataDefinition.FormulaFields.Item("mGrpField").Text = "{ChequeBookPrintReg.ACtype}"
                        objReport.m_Report.DataDefinition.FormulaFields.Item("supDate").Text = 1
                        objReport.m_Report.DataDefinition.FormulaFields.Item("supActype").Text = 0

                    Else
                        objReport.m_Report.DataDefinition.FormulaFields.Item("mGrpField").Text = "{ChequeBookPrintReg.PrintDate}"
                        objReport.m_Report.DataDefinition.FormulaFields.Item("supDate").Text = 0
                        objReport.m_Report.DataDefinition.FormulaFields.Item("supActype").Text = 1

                    End If
                    ' The reprint register shows the third group header and the detail section,
                    ' where the reprint columns appear. The print register hides the detail
                    ' section, because its query did not fetch those columns.
                    If printStatus <> 1 Then
                        objReport.m_Report.ReportDefinition.Areas.Item("GroupHeaderArea3").Sections(0).SectionFormat.EnableSuppress = False
                        objReport.m_Report.ReportDefinition.Sections.Item("DetailSection1").SectionFormat.EnableSuppress = False
                    Else
                        objReport.m_Report.ReportDefinition.Sections.Item("DetailSection1").SectionFormat.EnableSuppress = True


                    End If

                Catch ex As Exception

                End Try
                repDef = Nothing

            Else
                ' A template that fails to load returns Nothing without setting blnData, the same
                ' as in GetBankBalanceReport.
                Return Nothing
            End If
            blnData = True
            Return objReport.m_Report
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetChqBookPrintReport", g_modName, True)
        Finally
            ' Only the StringBuilder is released here. The report and the DataTable stay with the
            ' caller.
            strSql = Nothing
        End Try

    End Function


End Class
