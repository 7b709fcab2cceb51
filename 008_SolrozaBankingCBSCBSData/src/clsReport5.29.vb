' Builds Crystal account reports for a banking system by loading a report template, filling it
' from SQL queries and returning the filled ReportDocument. Each public function follows the same
' sequence: obtain the template through clsCallReport.GetReport, build the SQL text from the
' caller's filters, load it with OpenDataTable and log it with AddToLog. It then binds the
' resulting DataTable to the report's first table, sets the header text objects and returns
' m_Report. The ByRef Boolean argument tells the caller whether any rows were found. On no rows it
' is False and the function returns Nothing; errors are rethrown through LANVOVEXError with
' g_modName.
Imports System.Data.OracleClient
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Common.Functions

Partial Public Class clsReport5
    Inherits clsCommon

    ''' <summary>
    ''' Produces the account opening register for accounts opened between StDate and EnDate whose
    ''' BaseType lies in FrmBase..ToBase, with counts and limit amounts summed from LimitAccount.
    ''' mWorkingDate is accepted but not read here.
    ''' </summary>
    Public Function getAccountOpenCloseRegisterNew(ByRef blnData As Boolean, ByVal StDate As Date, ByVal EnDate As Date, ByVal FrmBase As Int16, ByVal ToBase As Int16, ByVal mWorkingDate As Date, ByVal Userid As String, ByVal TerminalId As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim strSql As String = ""
        Dim strSqlSub1 As String = ""
        Dim StrSqlSub2 As String = ""
        Dim dtTable As New DataTable
        Dim dtSummary As New DataTable
        Dim dtAcTypeSummary As New DataTable

        ' The wrapper holds the loaded template in m_Report, and every data binding below goes
        ' through it.
        Dim objRepDoc As clsCallReport
        objRepDoc = New clsCallReport

        Try

            ' If the template cannot be loaded, dtTable stays the empty table created above, so
            ' the row check below returns Nothing with blnData False.
            If objRepDoc.GetReport(13406, RptFileTypeEnum.Crystal, True) Then
                ' Detail rows are grouped per branch and account type. Accounts with status 9 are
                ' kept only when ClosingDate is on or or after StDate. For example, an account
                ' opened inside the range with status 9 and ClosingDate one day before StDate is
                ' dropped; one with a null status counts as 0 and is kept.
                strSql = " Select A.BranchCode, A.AcType, B.Name As BranchName, AT.AccountName As AcTypeName, Count(A.AcNo)As AcNoCount, Sum(L.Amount) As Amount " & _
                         " From Accounts A, LimitAccount L, BranchMaster B, AccountType AT " & _
                         " Where A.Acno = L.AcNo " & _
                         " And A.BranchCode = B.Code " & _
                         " And A.AcType = AT.Code " & _
                         " And A.BaseType Between " & FrmBase & " And " & ToBase & _
                         " And A.OpeningDate Between '" & GetDateStringForSQL(StDate, False) & "' And '" & GetDateStringForSQL(EnDate, False) & "' And " & _
                         " (" & _
                         GetIsNullForSQL() & "(A.Status,0) <> 9 Or " & _
                         "(" & GetIsNullForSQL() & "(A.Status,0) = 9 And A.ClosingDate >= '" & GetDateStringForSQL(StDate, False) & "')" & _
                         ") Group By A.BranchCode, A.AcType, B.Name, AT.AccountName " & _
                         " Order By A.BranchCode, A.AcType "

                ' The inner joins to LimitAccount, BranchMaster and AccountType mean an account
                ' without a matching row in any of them is left out of the counts.
                dtTable = OpenDataTable(strSql, "", True)
            End If

            ' Logging runs even when GetReport failed, in which case the logged text is empty.
            AddToLog("getAccountOpenCloseRegisterNew", strSql)

            ' Only the detail query decides whether there is data; the two summary queries are run
            ' only after this check passes.
            If dtTable.Rows.Count = 0 Then
                blnData = False
                getAccountOpenCloseRegisterNew = Nothing
                Exit Function
            End If

            ' Uses the same filters as the detail query but groups only by branch, so each branch
            ' total equals the sum of that branch's detail rows.
            strSqlSub1 = " Select A.BranchCode, B.Name As BranchName, Count(A.AcNo)As AcNoCount, Sum(L.Amount) As Amount " & _
                         " From Accounts A, LimitAccount L, BranchMaster B " & _
                         " Where A.Acno = L.AcNo " & _
                         " And A.BranchCode = B.Code " & _
                         " And A.BaseType Between " & FrmBase & " And " & ToBase & _
                         " And A.OpeningDate Between '" & GetDateStringForSQL(StDate, False) & "' And '" & GetDateStringForSQL(EnDate, False) & "' And " & _
                         " (" & _
                         GetIsNullForSQL() & "(A.Status,0) <> 9 Or " & _
                         "(" & GetIsNullForSQL() & "(A.Status,0) = 9 And A.ClosingDate >= '" & GetDateStringForSQL(StDate, False) & "')" & _
                         ") Group By A.BranchCode, B.Name " & _
                         " Order By A.BranchCode "

            ' Uses the same filters again, grouped only by account type across all branches, to
            ' feed the account-type summary subreport.
            StrSqlSub2 = " Select A.AcType, AT.AccountName As AcTypeName, Count(A.AcNo)As AcNoCount, Sum(L.Amount) As Amount " & _
                         " From Accounts A, LimitAccount L, AccountType AT " & _
                         " Where A.Acno = L.AcNo " & _
                         " And A.AcType = AT.Code " & _
                         " And A.BaseType Between " & FrmBase & " And " & ToBase & _
                         " And A.OpeningDate Between '" & GetDateStringForSQL(StDate, False) & "' And '" & GetDateStringForSQL(EnDate, False) & "' And " & _
                         " (" & _
                         GetIsNullForSQL() & "(A.Status,0) <> 9 Or " & _
                         "(" & GetIsNullForSQL() & "(A.Status,0) = 9 And A.ClosingDate >= '" & GetDateStringForSQL(StDate, False) & "')" & _
                         ") Group By A.AcType, AT.AccountName " & _
                         " Order By A.AcType "

            ' The two summary tables are independent of each other, so the order of these calls
            ' does not matter.
            dtAcTypeSummary = OpenDataTable(StrSqlSub2, "", True)
            dtSummary = OpenDataTable(strSqlSub1, "", True)

            ' The header objects are looked up in the first section of the first area by name.
            ' StDate and EnDate are turned into text with Visual Basic's default date-to-string
            ' conversion.
            DirectCast((objRepDoc.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtRepTitle")), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Account Open Register For Date Between " & StDate & " And " & EnDate
            DirectCast((objRepDoc.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtBankName")), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
            DirectCast((objRepDoc.m_Report.ReportDefinition.Areas(0).Sections(0).ReportObjects("txtUserID")), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Userid & " / " & TerminalId

            ' The main report receives the detail rows, and each subreport below receives its own
            ' summary table.
            objRepDoc.m_Report.Database.Tables(0).SetDataSource(dtTable)

            ' These names must match the subreports embedded in report 13406, or the lookup
            ' throws and the error goes through LANVOVEXError.
            objRepDoc.m_Report.Subreports("AcOpenCloseBranchSummA4.rpt").Database.Tables(0).SetDataSource(dtSummary)
            objRepDoc.m_Report.Subreports("AcOpenCloseAcTypeSummA4.rpt").Database.Tables(0).SetDataSource(dtAcTypeSummary)

            ' The caller gets the report document held by the wrapper, and blnData is set only
            ' after every binding has succeeded.
            getAccountOpenCloseRegisterNew = objRepDoc.m_Report
            blnData = True

        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError with the method and module name.
            Throw LANVOVEXError(ex, "getAccountOpenCloseRegisterNew", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds one of four account reports selected by RepType, each with its own template, always
    ''' limited to mBranchCode, an opening-date range and an inclusive account-number range.
    ''' intCashOpt only changes which balance column is visible after the data is bound.
    ''' </summary>
    Public Function GetBakhtRep(ByRef blndata As Boolean, _
                            ByVal intCashOpt As Integer, _
                            ByVal pFromCurrency As String, _
                            ByVal FAcNo As Double, ByVal eAcno As Double, _
                            ByVal FDate As Date, ByVal EDate As Date, _
                            ByVal FTrnDate As Date, ByVal eTrndate As Date, _
                            ByVal RepType As Integer, ByVal mWorkingDate As Date, _
                            ByVal mBranchCode As Long, ByVal userid As String, ByVal terminalid As Integer) As ReportDocument

        Dim strSQL As String
        Dim dtTable As New DataTable
        Dim strFilter As String = ""
        ' strHead2 is read only by RepType 2. strCrCur is built here for the AccountType alias and
        ' is rebuilt for RepType 3, which filters on the Accounts alias instead.
        Dim strHead2, strCrCur As String
        Dim objRepDoc As clsCallReport
        objRepDoc = New clsCallReport
        Try

            ' Single quotes in the currency code are doubled before it is placed into the SQL
            ' literal.
            If UCase(pFromCurrency) <> "ALL" Then
                strCrCur = " and c.CurrencyCode   = '" & Replace(pFromCurrency, "'", "''") & "'"
            Else
                ' With "ALL" the predicate compares the column with itself, so the later
                ' concatenation always has a clause to append.
                strCrCur = " and c.CurrencyCode  = c.CurrencyCode  "
            End If
            ' Converts ClearBalance into an equivalent in USD by way of the USD NotRate. For
            ' example, ClearBalance 1000 with NotRate 2 and a USD NotRate of 4 gives 1000*2/4 =
            ' 500. If NotRate is 1 the balance is divided directly. If NotRate is null, both WHEN
            ' tests are unknown, so the ELSE branch returns the raw balance.
            If UCase(pFromCurrency) <> "USD" Then
                strHead2 = " ( Case " & _
                           " When Cu.NotRate = 1 Then (Am.ClearBalance / (select notrate from currency where Code = 'usd')) " & _
                           " When Cu.Notrate <> 1 Then ((Am.ClearBalance*Cu.NotRate)/(select notrate from currency where Code = 'usd')) " & _
                           " Else am.CLearBalance " & _
                           " End " & _
                           " ) as EQINDOL "
            Else
                ' When the filter currency is USD the column is left empty.
                strHead2 = " '' as EQINDOL"
            End If
            ' A RepType outside 1 to 4 matches no case, so strSQL is never assigned.
            Select Case RepType
                Case 1
                    ' On every case, a template that fails to load leaves the function with
                    ' blndata False and the default return value Nothing. The Finally block still
                    ' runs.
                    If objRepDoc.GetReport(9036, RptFileTypeEnum.Crystal, True) Then
                        ' Opening register for base type 2 only, joined to Customer for contact
                        ' details and to Users twice to show the operator and supervisor codes.
                        strSQL = "select A.CustomerNumber,a.Acno,a.Name,a.Openingdate,C1.Emailid , C1.Cellno1 as cell1,C1.Cellno2 as cell2, " & _
                                " c.CurrencyCode,op.alphacode as opr,sp.alphacode as sup " & _
                                " from Accounts a,AccountMaster b,accounttype c,users op,users sp , Customer C1 " & _
                                " Where a.Branchcode = " & mBranchCode & _
                                " and c.UnitsApplicable  = 1 and   a.Actype = c.Code and a.CurrencyCode=c.CurrencyCode And a.CustomerNumber = C1.Code " & _
                                " and a.acno=b.acno and a.operator=op.code " & _
                                " and a.supervisor=sp.code and a.basetype between 2 and 2 " & _
                                " and a.openingdate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(EDate, False) & "' " & _
                                " and a.acno between " & Val(FAcNo) & " and " & Val(eAcno) & " and " & GetIsNullForSQL() & "(a.status,0)<>9 " & strCrCur & " " & _
                                " order by a.acno "
                        strFilter = "Bakht Account Opening Register "
                    Else
                        ' This early exit happens before any query runs or anything is logged.
                        blndata = False
                        Exit Function
                    End If
                Case 2
                    If objRepDoc.GetReport(9038, RptFileTypeEnum.Crystal, True) Then
                        strFilter = "Balance Report "
                        ' Balance report that joins Currency so the EQINDOL expression can read
                        ' the account currency's NotRate.
                        strSQL = "select  a.acno ,a.Name , am.ClearBalance , '' as NOOFUNIT, a.BranchCode , cu.Code,cu.NotRate , " & _
                                 strHead2 & _
                                 "  from  Accounts a,AccountMaster am, Currency cu , AccountType c " & _
                                 " where A.Branchcode = " & mBranchCode & " and a.acno = am.acno and " & _
                                 " a.actype = c.Code and a.CurrencyCode=c.CurrencyCode and  c.UnitsApplicable  = 1 " & _
                                 " and a.openingdate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(EDate, False) & "'  and a.acno between " & Val(FAcNo) & " and " & Val(eAcno) & " and " & GetIsNullForSQL() & "(a.status,0)<>9  " & strCrCur & " and a.CurrencyCode = cu.Code "
                    Else
                        blndata = False
                        Exit Function
                    End If
                Case 3
                    If objRepDoc.GetReport(9049, RptFileTypeEnum.Crystal, True) Then
                        strFilter = "Minumum Balance Report"
                        ' strNoOfUNit ends with a comma because it is spliced into the select list
                        ' just before the currency column.
                        Dim strNoOfUNit As String
                        If UCase(pFromCurrency) = "ALL" Then
                            ' Each currency's minimum balance is turned into units by converting
                            ' it to USD and dividing by 100. For example, a USD balance of 2500
                            ' gives 25. An AFA balance of 10000 with a USD NotRate of 50 gives
                            ' 10000/50/100 = 2. Any currency not listed yields null.
                            strNoOfUNit = " Case aa.curr " & _
                                            " when 'AFA' then " & GetIsNullForSQL() & "((aa.minbalance/(SELECT NOTRATE FROM CURRENCY WHERE CODE='USD')/100),0) " & _
                                            " when 'USD' then (" & GetIsNullForSQL() & "(aa.minbalance,0)/100) " & _
                                            " when 'PKR' then " & GetIsNullForSQL() & "(((aa.minbalance*(select notrate from currency where code ='pkr'))/(SELECT NOTRATE FROM CURRENCY WHERE CODE='USD')/100),0) " & _
                                            " when 'EUR' then " & GetIsNullForSQL() & "(((aa.minbalance*(select notrate from currency where code ='EUR'))/(SELECT NOTRATE FROM CURRENCY WHERE CODE='USD')/100),0)  " & _
                                            " when 'TST' then " & GetIsNullForSQL() & "(((aa.minbalance*(select notrate from currency where code ='TST'))/(SELECT NOTRATE FROM CURRENCY WHERE CODE='USD')/100),0)  " & _
                                            " end as 'No. of Units', "
                        ElseIf UCase(pFromCurrency) = "USD" Then
                            ' For a single currency, only that currency's WHEN branch is kept, and
                            ' the strCrCur filter below limits the rows to that currency as well.
                            strNoOfUNit = " Case aa.curr " & _
                                            " when 'USD' then (" & GetIsNullForSQL() & "(aa.minbalance,0)/100) " & _
                                            " end as 'No. of Units', "
                        ElseIf UCase(pFromCurrency) = "AFA" Then
                            strNoOfUNit = " Case aa.curr " & _
                                            " when 'AFA' then " & GetIsNullForSQL() & "((aa.minbalance/(SELECT NOTRATE FROM CURRENCY WHERE CODE='USD')/100),0) " & _
                                            " end as 'No. of Units', "
                        ElseIf UCase(pFromCurrency) = "PKR" Then
                            strNoOfUNit = " Case aa.curr " & _
                                            " when 'PKR' then " & GetIsNullForSQL() & "(((aa.minbalance*(select notrate from currency where code ='pkr'))/(SELECT NOTRATE FROM CURRENCY WHERE CODE='USD')/100),0) " & _
                                            " end as 'No. of Units', "
                        ElseIf UCase(pFromCurrency) = "EUR" Then
                            strNoOfUNit = " Case aa.curr " & _
                                            " when 'EUR' then " & GetIsNullForSQL() & "(((aa.minbalance*(select notrate from currency where code ='EUR'))/(SELECT NOTRATE FROM CURRENCY WHERE CODE='USD')/100),0)  " & _
                                            " end as 'No. of Units', "
                        ElseIf UCase(pFromCurrency) = "TST" Then
                            strNoOfUNit = " Case aa.curr " & _
                                            " when 'TST' then " & GetIsNullForSQL() & "(((aa.minbalance*(select notrate from currency where code ='TST'))/(SELECT NOTRATE FROM CURRENCY WHERE CODE='USD')/100),0) " & _
                                            " end as 'No. of Units', "
                        End If
                        ' Unlike the earlier filter, this one uses the Accounts alias because the
                        ' query below has no AccountType join.
                        If UCase(pFromCurrency) <> "ALL" Then
                            strCrCur = " and a.CurrencyCode = '" & Replace(pFromCurrency, "'", "''") & "'"
                        Else
                            strCrCur = " and a.CurrencyCode = a.CurrencyCode "
                        End If
                        ' The two query forms differ only in dialect: NVL against ISNULL, ROWNUM <
                        ' 2 against TOP 1, and how the Location column is aliased.
                        If DBType = DataBaseTypeEnum.Oracle Then
                            ' Oracle needs a double-quoted identifier for an alias that contains
                            ' spaces, so the single-quoted alias is rewritten. minbalance falls
                            ' back in a fixed order. First comes the lowest non-negative closing
                            ' balance between FTrnDate and eTrndate. Next comes a non-negative
                            ' opening balance from a day after eTrndate, then the account's own
                            ' opening balance, and finally 0.
                            strSQL = " select Branchcode,(Select City from branchmaster b1 where b1.code = aa.branchcode) as Location,  " & _
                                            " Acno,Custno,Name,(Minbalance),Minor ,MOBILENO,  " & _
                                            Replace(strNoOfUNit, "'No. of Units'", """No. of Units""") & _
                                            "  curr as currency " & _
                                            " from " & _
                                            " (select  a.acno,a.name, " & _
                                            " NVL((select min(closingbalance) from balances b where b.trndate  Between '" & GetDateStringForSQL(FTrnDate, False) & "' and  '" & GetDateStringForSQL(eTrndate, False) & "' and b.acno = a.acno AND NVL(CLOSINGBALANCE,0) >= 0), " & _
                                            " NVL((select openingbalance from balances b where b.trndate > '" & GetDateStringForSQL(eTrndate, False) & "'  and b.acno = a.acno AND NVL(OPENINGBALANCE,0) >= 0 and rownum < 2), " & _
                                            " NVL((select Openingbalance from accounts m where m.acno = a.acno AND NVL(OpeningBALANCE,0) >= 0 ),0))) as minbalance, " & _
                                            " c.code as custno, c.cellphone as MOBILENO, a.currencycode as Curr, A.Branchcode , c.Minor " & _
                                            " From accounts a , customer C " & _
                                            " where a.acno between " & Val(FAcNo) & " and " & Val(eAcno) & " " & _
                                            " and a.customernumber = c.code " & _
                                            " and a.openingdate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(EDate, False) & "' and a.branchcode = " & mBranchCode & " " & strCrCur & " " & _
                                            " and (NVL(a.status,0)<>9 or (a.status = 9 and a.closingdate>= '" & GetDateStringForSQL(eTrndate, False) & "')) " & _
                                            " ) aa " & _
                                            " Where aa.minbalance >= 0 " & _
                                            " Order by acno "
                        Else
                            ' Same fallback chain as the Oracle query. Accounts with status 9 are
                            ' kept only if ClosingDate is on or after eTrndate.
                            strSQL = " select Branchcode,Location = (Select City from branchmaster b1 where b1.code = aa.branchcode),  " & _
                                            " Acno,Custno,Name,(Minbalance),Minor ,MOBILENO,  " & _
                                            strNoOfUNit & _
                                            "  curr as currency " & _
                                            " from " & _
                                            " (select  a.acno,a.name, " & _
                                            " isnull((select min(closingbalance) from balances b where b.trndate  Between '" & GetDateStringForSQL(FTrnDate, False) & "' and  '" & GetDateStringForSQL(eTrndate, False) & "' and b.acno = a.acno AND ISNULL(CLOSINGBALANCE,0) >= 0), " & _
                                            " isnull((select top 1 openingbalance from balances b where b.trndate > '" & GetDateStringForSQL(eTrndate, False) & "'  and b.acno = a.acno AND ISNULL(OPENINGBALANCE,0) >= 0), " & _
                                            " isnull((select Openingbalance from accounts m where m.acno = a.acno AND ISNULL(OpeningBALANCE,0) >= 0 ),0))) as minbalance, " & _
                                            " c.code as custno, c.cellphone as MOBILENO, a.currencycode as Curr, A.Branchcode , c.Minor " & _
                                            " From accounts a , customer C " & _
                                            " where a.acno between " & Val(FAcNo) & " and " & Val(eAcno) & " " & _
                                            " and a.customernumber = c.code " & _
                                            " and a.openingdate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(EDate, False) & "' and a.branchcode = " & mBranchCode & " " & strCrCur & " " & _
                                            " and (IsNull(a.status,0)<>9 or (a.status = 9 and a.closingdate>= '" & GetDateStringForSQL(eTrndate, False) & "')) " & _
                                            " ) aa " & _
                                            " Where aa.minbalance >= 0 " & _
                                            " Order by acno "
                        End If
                    Else
                        blndata = False
                        Exit Function
                    End If

                Case 4
                    If objRepDoc.GetReport(9040, RptFileTypeEnum.Crystal, True) Then
                        strFilter = "Summary Report "

                        ' The summary report fetches only branch, account, balance and currency
                        ' per account; any totalling is left to the template.
                        strSQL = " select a.BranchCode ,a.acno , am.ClearBalance,c.CurrencyCode from Accounts a ,AccountMaster am, Accounttype c  " & _
                                " where A.Branchcode = " & mBranchCode & " and a.acno = am.acno and a.actype = c.code" & _
                                " and a.CurrencyCode = c.CurrencyCode  and a.openingdate between '" & GetDateStringForSQL(FDate, False) & "' and  '" & GetDateStringForSQL(EDate, False) & "' " & _
                                " and a.acno between " & Val(FAcNo) & " and " & Val(eAcno) & " and " & GetIsNullForSQL() & "(a.status,0)<>9 " & strCrCur & ""
                    Else
                        blndata = False
                        Exit Function
                    End If

            End Select

            ' OpenDataTable runs for all four report types, and the SQL is logged under a name
            ' that includes RepType.
            dtTable = OpenDataTable(strSQL, "", True)

            AddToLog("GetBakhtRep-" & RepType, strSQL)

            ' An empty result returns Nothing with blndata False, while the Finally block below
            ' still releases the local references.
            If dtTable.Rows.Count <= 0 Then
                blndata = False
                GetBakhtRep = Nothing
                Exit Function
            End If

            ' Data is bound before the header objects are changed, so failures inside the inner
            ' Try cannot stop the report from having its rows.
            objRepDoc.m_Report.Database.Tables(0).SetDataSource(dtTable)
            ' Any exception while setting headers or suppression is swallowed, so a template that
            ' lacks one of these named objects still comes back with its data.
            Try
                DirectCast(objRepDoc.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                DirectCast(objRepDoc.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strFilter & "As On " & mWorkingDate
                DirectCast(objRepDoc.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & " / " & terminalid
                ' Only option 2 changes visibility; any other value leaves the template's own
                ' suppression settings as they are.
                Select Case intCashOpt
                    Case 2 'By Currency
                        If UCase(pFromCurrency) = "USD" Then
                            ' When the filter currency is USD, the USD1 field is shown and Other1
                            ' is hidden.
                            objRepDoc.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(0).ReportObjects("Other1").ObjectFormat.EnableSuppress = True
                            objRepDoc.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(0).ReportObjects("USD1").ObjectFormat.EnableSuppress = False
                        Else
                            ' For any other currency, including "ALL", the visibility is the
                            ' reverse: Other1 is shown and USD1 is hidden.
                            objRepDoc.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(0).ReportObjects("Other1").ObjectFormat.EnableSuppress = False
                            objRepDoc.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(0).ReportObjects("USD1").ObjectFormat.EnableSuppress = True
                        End If

                End Select
            Catch ex As Exception

            End Try
            ' The return value is taken from the wrapper before Finally clears the wrapper
            ' variable, so the caller still receives the report.
            blndata = True
            GetBakhtRep = objRepDoc.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBakhtRep", g_modName, True)
        Finally

            ' Only the local references are cleared here; the report document handed back to the
            ' caller is not touched.
            objRepDoc = Nothing

            dtTable = Nothing

        End Try
    End Function


End Class
