' Reads and writes customer credit lines, which are per-customer limits linked to a bank credit
' line through BankCrLineNo = BankCreditLine.Auto. Each line carries a funded pair (Amount,
' UsedAmount) and a non-funded pair (NonFundAmount, UsedNonFundAmt). Most reads keep only rows
' with Authorised = 0 and an IsNull-wrapped Status other than 9; the pending-approval list asks
' for Authorised = 1 instead. Every query is built as SQL text, with GetIsNullForSQL and
' GetDateStringForSQL supplying database-specific pieces, and is run through OpenDataTable. Saving
' numbers new rows through GetNextCrLineNo before UpdateDataTable writes them, and one method
' feeds a matching query into a report document.
#Region "Imports"
Imports Solroza.Banking.CBS.CBSData.dbHelper
Imports Solroza.Banking.CBS.CBSData.DataCommon
Imports Solroza.Banking.CBS.CBSData.basGen
Imports Solroza.Banking.CBS.CBSData.clsData
Imports Solroza.Banking.CBS.CBSData.RptFileCalling
Imports CrystalDecisions.CrystalReports.Engine
#End Region

''' <summary>
''' Data access for the CustomerCreditLine table. Every method rethrows failures through
''' LANVOVEXError, passing its own name and gModuleName.
''' </summary>
Public Class dCustomerCreditLine
    Inherits DataCommon
#Region "GlobelDeclaration"
    ''' <summary>
    ''' Passed to GetSelectQuery and used as the name of most returned DataTables, so callers can
    ''' refer to the table by this name.
    ''' </summary>
    Private Const TableName As String = "CustomerCreditLine"
    ''' <summary>
    ''' Passed with every rethrown error so the failure can be traced to this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerCreditLine"
#End Region

#Region "Functions"
    ''' <summary>
    ''' A line is keyed by customer and line number together, so both are needed to find one record.
    ''' </summary>
    Public Function GetRecord(ByVal lgCustCrLineNo As Integer, ByVal lgCustNo As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' A blank or whitespace-only sQuery means the query is built here, and ByRef hands the
            ' built text back to the caller. Any other text runs exactly as given, and both key
            ' arguments are then ignored.
            If sQuery.Trim = "" Then
                sQuery = GetSelectQuery(TableName) & " where crlineno=" & lgCustCrLineNo & " and custno=" & lgCustNo
            End If
            ' The result may hold zero rows when no line matches; no exception is raised in that
            ' case.
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Only rows in the Added state get a line number. Modified and deleted rows keep their keys
    ''' and pass straight to UpdateDataTable.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Created once per call and shared by every added row, keyed by customer number, so
            ' that NextNumberInSave can see earlier rows of the same save for the same customer.
            Dim nextNos As New System.Collections.Generic.Dictionary(Of Integer, Integer)
            For Each dr As DataRow In dt.Rows
                If (dr.RowState = DataRowState.Added) Then
                    Dim custNo As Integer = CInt(dr.Item("CustNo"))
                    ' GetNextCrLineNo is passed as a lambda rather than called here, so
                    ' NextNumberInSave decides whether the database lookup runs. custNo is
                    ' declared inside the loop, so each lambda captures that row's own customer.
                    dr.Item("crlineno") = NextNumberInSave(nextNos, custNo, Function() GetNextCrLineNo(custNo))
                End If
            Next
            ' Numbers are assigned before the update because crlineno is part of the key that
            ' GetRecord and the other lookups use.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Type 1 returns funded lines and any other value returns non-funded lines. Both selections
    ''' keep lines that are unauthorised-flag 0, not status 9, and whose EndDate is on or after
    ''' workingdate.
    ''' </summary>
    Public Function GetAvailableData(ByVal Custno As Integer, ByVal workingdate As Date, Optional ByVal Type As Integer = 0) As DataTable
        Try
            Dim dCustCrLine As New dCustomerCreditLine
            Dim sQuery As String = ""
            If Type = 1 Then
                ' Funded lines are those with a non-zero Amount. They return Amount and UsedAmount
                ' in the value positions.
                sQuery = "select BranchCode,BankCrLineNo,Purpose1From,Purpose1To,Purpose2From,Purpose2To,Purpose3From,Purpose3To,Industry1From,Industry1To,Industry2From,Industry2To,Industry3From,Industry3To,Scheme1From,Scheme1To,Scheme2From,Scheme2To,Scheme3From,Scheme3To,Amount,StartDate,EndDate,UsedAmount,CrLineNo from customercreditline where custno = " & Custno & " and amount <> 0 and authorised = 0 AND " & GetIsNullForSQL() & "(status,0) <> 9 AND ENDDATE >= '" & GetDateStringForSQL(workingdate, False) & "' "
            Else
                ' Non-funded lines are those with Amount exactly 0, so a row matches only one of
                ' the two branches. The same column positions carry NonFundAmount and
                ' UsedNonFundAmt. For example, a row with Amount 0 and NonFundAmount 5000 appears
                ' only when Type is not 1.
                sQuery = "select BranchCode,BankCrLineNo,Purpose1From,Purpose1To,Purpose2From,Purpose2To,Purpose3From,Purpose3To,Industry1From,Industry1To,Industry2From,Industry2To,Industry3From,Industry3To,Scheme1From,Scheme1To,Scheme2From,Scheme2To,Scheme3From,Scheme3To,NonFundAmount,StartDate,EndDate,UsedNonFundAmt,CrLineNo from customercreditline where custno = " & Custno & " and amount = 0 and authorised = 0 AND " & GetIsNullForSQL() & "(status,0) <> 9 AND ENDDATE >= '" & GetDateStringForSQL(workingdate, False) & "' "
            End If
            ' The date comparison uses the string from GetDateStringForSQL with its second
            ' argument False, which keeps it consistent with the other date filters in this class.
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableData", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns one more than the highest CrLineNo stored for the customer, so the numbering is per
    ''' customer and not global.
    ''' </summary>
    Public Function GetNextCrLineNo(ByVal lgCustNo As Integer) As Integer
        '******************************************************************************
        'Functionality              : This function returns the next credit line number
        '                             of the customer, to add a record in the database
        '                             table, CustomerCreditLine.
        'Parameters                 : - Customer No
        'Return values              : - next CrLineNo
        'Functions called           : None
        '******************************************************************************
        Dim dt As New DataTable
        Try
            ' MAX over no matching rows still returns one row holding NULL, so the Else branch
            ' below runs only if the provider returns no row at all.
            dt = OpenDataTable("select max(CrLineNo) as NewValue from customercreditline where Custno=" & lgCustNo, "", True)
            If dt.Rows.Count <> 0 Then
                ' Appending "" turns a DBNull into an empty string, and Val("") is 0, so a
                ' customer with no lines gets 1. A customer whose highest line is 4 gets 5.
                Return CInt(Val(dt.Rows(0).Item(0) & "") + 1)
            Else
                Return 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCrLineNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' pCurrencyCode limits the lines to one bank-line currency, and an empty or blank value
    ''' returns every currency. A non-blank sQuery bypasses both filters and runs as given.
    ''' </summary>
    Public Function GetListByCustNo(ByVal lgCustNo As Integer, Optional ByRef pCurrencyCode As String = "", Optional ByRef sQuery As String = "") As DataTable
        Dim sCur As String = ""
        Try
            If pCurrencyCode.Trim <> "" Then
                sCur = pCurrencyCode
            End If
            If sQuery.Trim = "" Then
                ' The comma join on c.bankcrlineno = b.auto drops any customer line whose bank
                ' line is missing, and it adds the bank line's CurrencyCode to each row.
                sQuery = "Select c.*,b.CurrencyCode from CustomerCreditLine c,bankcreditline b where custno=" & lgCustNo & " and c.bankcrlineno=b.auto "
                If Trim$(sCur) <> "" Then
                    ' Single quotes in the currency code are doubled so the value stays inside its
                    ' SQL string literal.
                    sQuery = sQuery & " and b.currencycode='" & sCur.Replace("'", "''") & "'"
                End If
                sQuery = sQuery & " order by crlineno"
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists lines awaiting approval (Authorised = 1) for one branch. pAuthoOpt 1 selects lines
    ''' with GuaranteeMode 0 and funded amounts; any other value selects lines with non-zero
    ''' GuaranteeMode and non-funded amounts. pSpr is a user code used only when the branch approves
    ''' by department.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal lngBranchId As Integer, ByVal pAuthoOpt As Int16, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim sQuery As String
        Dim dt As New DataTable
        Dim lngDeptCode As Integer
        Dim DBranchMaster As New dBranchMaster
        Dim strJoin As String = ""

        Try
            ' The branch must exist. Rows(0) on an empty result throws, and that error is rethrown
            ' through LANVOVEXError.
            dt = DBranchMaster.GetRecord(lngBranchId)
            ' A NULL UserDeptWiseAutho is treated as "not department-wise", so no department
            ' filter is added.
            If Not IsDBNull(dt.Rows(0).Item("UserDeptWiseAutho")) Then
                If dt.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    ' Reads the department of user pSpr. A NULL department becomes 0 through the
                    ' IsNull wrapper.
                    lngDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    ' With department-wise approval on, a user with no department (0) gets an
                    ' empty table rather than an unfiltered list.
                    If lngDeptCode > 0 Then
                        ' Filters on u, which is joined to C.operator, so only lines entered by
                        ' operators in the same department as pSpr are listed.
                        strJoin = " and u.userdeptcode=" & lngDeptCode & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If
            If pAuthoOpt = 1 Then
                ' The Users join is on the operator, so alphacode is the entering user's code.
                ' Rows whose customer or operator has no match in Customer or Users are dropped by
                ' the inner joins.
                sQuery = "SELECT C.CrLineNo,C.CustNo,C.BankCrLineNo,C.Amount,C.StartDate,C.EndDate,C.UsedAmount,cm.name,u.alphacode,C.operator,BC.CurrencyCode FROM  BankCreditLine BC, CustomerCreditLine C,Customer cm,Users u WHERE" & _
                "  BC.Auto=C.BankCrLineNo And C.Authorised=1 And " & GetIsNullForSQL() & "(GuaranteeMode,0) = 0 AND " & GetIsNullForSQL() & "(C.Status,0) <> 9 AND C.BranchCode = " & lngBranchId & " and C.custno=cm.code and C.operator=u.code"
            Else
                sQuery = "SELECT C.CrLineNo,C.CustNo,C.BankCrLineNo,C.NonFundAmount,C.StartDate,C.EndDate,C.UsedNonFundAmt,cm.name,u.alphacode,C.operator,BC.CurrencyCode FROM  BankCreditLine BC, CustomerCreditLine C,Customer cm,Users u WHERE" & _
                " BC.Auto=C.BankCrLineNo And C.Authorised=1 And " & GetIsNullForSQL() & "(GuaranteeMode,0) <> 0 AND " & GetIsNullForSQL() & "(C.Status,0) <> 9 AND C.BranchCode = " & lngBranchId & " and C.custno=cm.code and C.operator=u.code"
            End If
            ' The department condition is appended last, so it must begin with " and ", which
            ' strJoin does, or be empty.
            sQuery = sQuery & strJoin
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns one row per active line (Authorised = 0, status not 9) of the customer.
    ''' Customer-level totals drawn from LimitAccount and AccountMaster are repeated on every line
    ''' of the same customer.
    ''' </summary>
    Public Function GetListForCustomer(ByVal lngCustNo As Integer) As DataTable
        Dim sQuery As String
        Try
            ' TotalBalance adds only negative ClearBalance values, so an overdrawn total such as
            ' -300 appears while credit balances are ignored. AmtUtilised divides UsedAmount by
            ' FundedCapital times that negative total, and falls back to dividing by 1 when the
            ' product is NULL. For example, UsedAmount 500, FundedCapital 100 and balances -50
            ' give 500 / (100 * -50) = -0.1. With no negative balances the sum is NULL and
            ' AmtUtilised is 500. A FundedCapital of 0 is filtered out, so the sum is NULL and the
            ' divisor becomes 1.
            sQuery = "Select a.CustNo,(select Name from Customer c where a.CustNo=c.code)as name," & _
            GetIsNullForSQL() & "((select FundedCapital from Customer c where a.CustNo=c.code),0)as Funded," & _
            GetIsNullForSQL() & "((select NonFundedCapital from Customer c where a.CustNo=c.code),0)as NonFunded," & _
            "(select count(distinct e.Acno) from LimitAccount e where e.AcNo in (select d.Acno from Accounts d where a.CustNo = d.CustomerNumber) ) as NoOfAccounts," & _
            GetIsNullForSQL() & "((select sum(e.Amount) from LimitAccount e where e.AcNo in (select d.Acno from Accounts d where a.CustNo = d.CustomerNumber)),0) as TotalLimits," & _
            GetIsNullForSQL() & "((select sum(f.ClearBalance) from AccountMaster f where f.AcNo in (select d.Acno from Accounts d where a.CustNo = d.CustomerNumber) and f.ClearBalance<0),0) as TotalBalance, " & _
            "a.CrLineNo,a.BankCrLineNo,(Select b.Title from bankCreditLine b where b.Auto = a.BankCrLineNo) as Title,a.Amount as AmtSanctioned," & _
            GetIsNullForSQL() & "(a.UsedAmount,0)as AmtAlloted,(a.UsedAmount/" & _
            GetIsNullForSQL() & "((select sum(FundedCapital) from Customer c where a.CustNo=c.code and c.fundedcapital <> 0 ) * (select sum(f.ClearBalance) from AccountMaster f where f.AcNo in (select d.Acno from Accounts d where a.CustNo = d.CustomerNumber) and f.ClearBalance<0),1) ) as AmtUtilised,a.EndDate as ExpiryDate,BC.CurrencyCode from BankCreditLine BC, CustomerCreditLine a " & _
            "Where BC.Auto=a.BankCrLineNo and a.CustNo =" & lngCustNo & " and a.Authorised=0 and " & GetIsNullForSQL() & "(a.Status,0)<>9 "

            ' An empty table name is passed here, unlike most methods in this class, so the
            ' returned DataTable is not named after TableName.
            Return OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCustomer", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns, per account of the customer, the summed LimitAccount amounts tied to credit line
    ''' intCrLineNo, and the same sum divided by FundedCapital times the customer's total negative
    ''' clear balance. Only accounts with Authorised = 0 and Processover = 1 are counted.
    ''' </summary>
    Public Function GetListForCustomerAcWise(ByVal lngCustNo As Integer, ByVal intCrLineNo As Int16) As DataTable
        Dim sQuery As String = ""
        Try
            ' The two statements compute the same figures. Oracle runs correlated subqueries
            ' inside nvl.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sQuery = "select A.Acno,Sum(L.Amount),(Sum(L.Amount)/nvl((select FundedCapital from Customer c where c.code=" & lngCustNo & ") * (select sum(f.ClearBalance) from AccountMaster f where f.AcNo in (select d.Acno from Accounts d where d.Authorised=0 And d.Processover=1 And d.CustomerNumber=" & lngCustNo & ") and f.ClearBalance<0),1) ) as AmtUtilised,A.CurrencyCode from LimitAccount L,Accounts A where CustCrLineNo= " & intCrLineNo & " And A.Acno=L.Acno And A.CustomerNumber=" & lngCustNo & " And A.Authorised=0 And A.Processover=1 Group By A.Acno,A.CurrencyCode Order By A.Acno"
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                ' SQL Server cross-joins two single-row derived tables, B for capital and C for
                ' the negative balance total. It wraps their columns in max() so they can appear
                ' next to the grouped sums. When the product is NULL, for example because there
                ' are no negative balances, the divisor is 1.
                sQuery = " select A.Acno,Sum(L.Amount),(sum(L.Amount)/isNull(max(B.FundedCapital) * max(C.ClearBalance),1)) as AmtUtilised,A.CurrencyCode from LimitAccount L,Accounts A,(select FundedCapital from Customer c where c.code=" & lngCustNo & ") B,(select sum(f.ClearBalance) as ClearBalance from AccountMaster f where f.AcNo in (select d.Acno from Accounts d where d.Authorised=0 And d.Processover=1 And d.CustomerNumber=" & lngCustNo & ") and f.ClearBalance<0) C Where CustCrLineNo = " & intCrLineNo & " And A.Acno=L.Acno And A.CustomerNumber=" & lngCustNo & " And A.Authorised=0 And A.Processover=1 Group By A.Acno,A.CurrencyCode Order By A.Acno"
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCustomerAcWise", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Builds a credit-line register report for customers StCustno to EnCustno whose lines start
    ''' between StDate and Endate. blndata reports whether any rows were found. ind chooses which of
    ''' three detail sections are shown.
    ''' </summary>
    Public Function RsCustCrLineForReport(ByRef blndata As Boolean, ByVal StDate As Date, ByVal Endate As Date, ByVal CatIndx As Int16, ByRef StCustno As Integer, ByRef EnCustno As Integer, ByVal userid As String, ByVal terminalid As Integer, ByVal ind As Integer) As ReportDocument
        Const ModName As String = "RsCustCrLineForReport"

        Dim dt As DataTable
        Dim rptObj As ReportDocument
        Dim sqlStmt As String = ""
        Dim objclsCallReport As New clsCallReport
        Dim objCulture As System.Globalization.CultureInfo
        Dim CurrentCulturename As String

        Try
            ' The current thread culture picks which language's descriptions the Purpose, Industry
            ' and Scheme subqueries return.
            objCulture = System.Threading.Thread.CurrentThread.CurrentCulture
            CurrentCulturename = objCulture.TextInfo.CultureName
            ' Any casing of en-US is normalised to the literal 'en-US'. Other culture names are
            ' embedded as they are. Both sides of the comparison are wrapped in UPPER, so langid
            ' matches regardless of case.
            If (CurrentCulturename.Trim.ToUpper <> "EN-US") Then
                CurrentCulturename = "UPPER('" & CurrentCulturename & "')"
            Else
                CurrentCulturename = "UPPER('en-US')"
            End If
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Each credit line is joined to all of the customer's accounts. The filter on
                ' b.basetype (3, 4 or 5) then drops customers without such accounts, even though
                ' the join is written as an outer join. The result has one row per line and
                ' account, with the account's summed drawing power. Each Purpose, Industry and
                ' Scheme range boundary gets its description in the current language, or NULL if
                ' there is no match.
                sqlStmt = "select a.custno,b.acNo,c.Name,a.bankcrlineNo,a.Startdate,a.EndDate, a.Amount as SancAmount" & _
                               ",(select sum(drawingpower) from limitaccount where acno=b.acno) drawinpwr, " & _
                               "a.purpose1from, " & _
                               "(select descr from purpose where code=a.purpose1from and UPPER(langid) = " & CurrentCulturename & ") as Purpose1FromDes, " & _
                               "a.purpose1To, " & _
                               "(select descr from purpose where code=a.purpose1To and UPPER(langid) = " & CurrentCulturename & ")  as Purpose1ToDes, " & _
                               "a.purpose2from, " & _
                               "(select descr from purpose where code=a.purpose2from and UPPER(langid) = " & CurrentCulturename & ") as Purpose2FromDes, " & _
                               "a.purpose2To, " & _
                               "(select descr from purpose where code=a.purpose2To and UPPER(langid) = " & CurrentCulturename & ") as Purpose2ToDes, " & _
                               "a.purpose3from, " & _
                               "(select descr from purpose where code=a.purpose3from and UPPER(langid) = " & CurrentCulturename & ") as Purpose3FromDes, " & _
                               "a.purpose3To, " & _
                               "(select descr from purpose where code=a.purpose3To and UPPER(langid) = " & CurrentCulturename & ") as Purpose3ToDes, " & _
                               " a.Industry1from,(select descr from Industry where code=a.Industry1from and UPPER(langid) = " & CurrentCulturename & ") as Industry1FromDes, " & _
                               "a.Industry1To, " & _
                               "(select descr from Industry where code=a.Industry1To and UPPER(langid) = " & CurrentCulturename & ") as Industry1ToDes, " & _
                               "a.Industry2from, " & _
                               "(select descr from Industry where code=a.Industry2from and UPPER(langid) = " & CurrentCulturename & ") as Industry2FromDes, " & _
                               "a.Industry2To, " & _
                               "(select descr from Industry where code=a.Industry2To and UPPER(langid) = " & CurrentCulturename & ") as Industry2ToDes, " & _
                               "a.Industry3from, " & _
                               "(select descr from Industry where code=a.Industry3from and UPPER(langid) = " & CurrentCulturename & ") as Industry3FromDes, " & _
                               "a.Industry3To, " & _
                               "(select descr from Industry where code=a.Industry3To and UPPER(langid) = " & CurrentCulturename & ") as Industry3ToDes, " & _
                               " a.Scheme1from, " & _
                               "(select descr from Scheme where code=a.Scheme1from and UPPER(langid) = " & CurrentCulturename & ") as Scheme1FromDes, " & _
                               "a.Scheme1To, " & _
                               "(select descr from Scheme where code=a.Scheme1To and UPPER(langid) = " & CurrentCulturename & ") as Scheme1ToDes, " & _
                               "a.Scheme2from, " & _
                               "(select descr from Scheme where code=a.Scheme2from and UPPER(langid) = " & CurrentCulturename & ") as Scheme2FromDes, " & _
                               "a.Scheme2To, " & _
                               "(select descr from Scheme where code=a.Scheme2To and UPPER(langid) = " & CurrentCulturename & ") as Scheme2ToDes, " & _
                               "a.Scheme3from, " & _
                               "(select descr from Scheme where code=a.Scheme3from and UPPER(langid) = " & CurrentCulturename & ") as Scheme3FromDes, " & _
                               "a.Scheme3To, " & _
                               "(select descr from Scheme where code=a.Scheme3To and UPPER(langid) = " & CurrentCulturename & ") as Scheme3ToDes, " & _
                               " a.usedAmount,a.remarks,op.alphacode as OPR,sp.alphacode as SPR,BC.CurrencyCode  from BankCreditLine BC,customercreditline a  LEFT OUTER JOIN customer c ON a.custno=c.code  LEFT OUTER JOIN users OP ON a.Operator=op.code  LEFT OUTER JOIN users SP ON a.supervisor=sp.code  LEFT OUTER JOIN accounts b ON a.custno=b.customerNumber where BC.Auto=A.BankCrLineNo  and b.basetype in (3,4,5)  and a.custno between " & StCustno & " and " & EnCustno & " and a.startdate between '" & GetDateStringForSQL(StDate, False) & "' and   '" & GetDateStringForSQL(Endate, False) & "'and a.authorised=0 " & _
                               "Order by a.custno,b.acno "
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                ' Same column list, joins and filters as the Oracle statement, so the report
                ' layout receives identical fields from either database.
                sqlStmt = " select a.custno,b.acNo,c.Name,a.bankcrlineNo,a.Startdate,a.EndDate, a.Amount as SancAmount,(select sum(drawingpower) from limitaccount where acno=b.acno) drawinpwr, " & _
                             "a.purpose1from, " & _
                             "(select descr from purpose where code=a.purpose1from and UPPER(langid) = " & CurrentCulturename & ") as Purpose1FromDes, " & _
                             "a.purpose1To, " & _
                             "(select descr from purpose where code=a.purpose1To and UPPER(langid) = " & CurrentCulturename & ")  as Purpose1ToDes, " & _
                             "a.purpose2from, " & _
                             "(select descr from purpose where code=a.purpose2from and UPPER(langid) = " & CurrentCulturename & ") as Purpose2FromDes, " & _
                             "a.purpose2To, " & _
                             "(select descr from purpose where code=a.purpose2To and UPPER(langid) = " & CurrentCulturename & ") as Purpose2ToDes,  " & _
                             "a.purpose3from, " & _
                             "(select descr from purpose where code=a.purpose3from and UPPER(langid) = " & CurrentCulturename & ") as Purpose3FromDes, " & _
                             "a.purpose3To, " & _
                             "(select descr from purpose where code=a.purpose3To and UPPER(langid) = " & CurrentCulturename & ") as Purpose3ToDes, " & _
                             " a.Industry1from,(select descr from Industry where code=a.Industry1from and UPPER(langid) = " & CurrentCulturename & ") as Industry1FromDes, " & _
                             "a.Industry1To, " & _
                             "(select descr from Industry where code=a.Industry1To and UPPER(langid) = " & CurrentCulturename & ") as Industry1ToDes, " & _
                             "a.Industry2from, " & _
                             "(select descr from Industry where code=a.Industry2from and UPPER(langid) = " & CurrentCulturename & ") as Industry2FromDes, " & _
                             "a.Industry2To, " & _
                             "(select descr from Industry where code=a.Industry2To and UPPER(langid) = " & CurrentCulturename & ") as Industry2ToDes, " & _
                             "a.Industry3from, " & _
                             "(select descr from Industry where code=a.Industry3from  and UPPER(langid) = " & CurrentCulturename & ") as Industry3FromDes, " & _
                             "a.Industry3To, " & _
                             "(select descr from Industry where code=a.Industry3To and UPPER(langid) = " & CurrentCulturename & ") as Industry3ToDes, " & _
                             " a.Scheme1from, " & _
                             "(select descr from Scheme where code=a.Scheme1from and UPPER(langid) = " & CurrentCulturename & ") as Scheme1FromDes, " & _
                             "a.Scheme1To, " & _
                             "(select descr from Scheme where code=a.Scheme1To and UPPER(langid) = " & CurrentCulturename & ") as Scheme1ToDes, " & _
                             "a.Scheme2from, " & _
                             "(select descr from Scheme where code=a.Scheme2from and UPPER(langid) = " & CurrentCulturename & ") as Scheme2FromDes, " & _
                             "a.Scheme2To, " & _
                             "(select descr from Scheme where code=a.Scheme2To and UPPER(langid) = " & CurrentCulturename & ") as Scheme2ToDes, " & _
                             "a.Scheme3from, " & _
                             "(select descr from Scheme where code=a.Scheme3from and UPPER(langid) = " & CurrentCulturename & ") as Scheme3FromDes, " & _
                             "a.Scheme3To, " & _
                             "(select descr from Scheme where code=a.Scheme3To and UPPER(langid) = " & CurrentCulturename & ") as Scheme3ToDes, " & _
                             " a.usedAmount,a.remarks,op.alphacode as OPR,sp.alphacode as SPR,BC.CurrencyCode  from BankCreditLine BC,customercreditline a  LEFT OUTER JOIN customer c ON a.custno=c.code  LEFT OUTER JOIN users OP ON a.Operator=op.code  LEFT OUTER JOIN users SP ON a.supervisor=sp.code  LEFT OUTER JOIN accounts b ON a.custno=b.customerNumber where BC.Auto=A.BankCrLineNo  and b.basetype in (3,4,5)  and a.custno between " & StCustno & " and " & EnCustno & " and a.startdate between '" & GetDateStringForSQL(StDate, False) & "' and   '" & GetDateStringForSQL(Endate, False) & "'and a.authorised=0 " & _
                             "Order by a.custno,b.acno "
            End If
            ' The table is named TableName, and its columns must match the report's first table,
            ' which receives it as data source below.
            dt = OpenDataTable(sqlStmt, TableName, True)
            ' With no rows the report is never loaded: the caller gets Nothing and blndata =
            ' False, and must check the flag before using the result.
            If dt.Rows.Count <= 0 Then
                blndata = False
                Return (Nothing)
            End If
            ' The report is located through clsCallReport by its number and file type. The fields
            ' below are set only when that lookup succeeds.
            If objclsCallReport.GetReport(9052, Enums.EnumClass.RptFileTypeEnum.csr, True) = True Then
                objclsCallReport.m_Report.Database.Tables(0).SetDataSource(DirectCast(dt, System.Data.DataTable))
                ' Header and footer text objects are looked up by name, so renaming them in the
                ' report layout makes these lines throw. The error is then rethrown with ModName.
                CType(objclsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = ""
                ' The print stamp uses the local date in day/month/year form, followed by the
                ' current time.
                CType(objclsCallReport.m_Report.ReportDefinition.Areas.Item("PageFooterArea1").Sections(0).ReportObjects.Item("txtDate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Today.ToString("dd/MM/yyyy") & " " & TimeOfDay
                CType(objclsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Customer Credit Line Regiter As On Date : - " & Today.ToString("dd/MM/yyyy")
                CType(objclsCallReport.m_Report.ReportDefinition.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUserID"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = userid & "/" & terminalid
                ' ind 0 shows detail section 1 only, 1 shows section 2 only, 2 shows section 3
                ' only, and any other value shows all three. Each branch sets all three flags, so
                ' nothing depends on the layout's stored suppress settings.
                If ind = 0 Then
                    objclsCallReport.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(3).SectionFormat.EnableSuppress = True
                    objclsCallReport.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(2).SectionFormat.EnableSuppress = True
                    objclsCallReport.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(1).SectionFormat.EnableSuppress = False
                ElseIf ind = 1 Then
                    objclsCallReport.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(3).SectionFormat.EnableSuppress = True
                    objclsCallReport.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(2).SectionFormat.EnableSuppress = False
                    objclsCallReport.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(1).SectionFormat.EnableSuppress = True

                ElseIf ind = 2 Then
                    objclsCallReport.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(3).SectionFormat.EnableSuppress = False
                    objclsCallReport.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(2).SectionFormat.EnableSuppress = True
                    objclsCallReport.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(1).SectionFormat.EnableSuppress = True
                Else
                    objclsCallReport.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(3).SectionFormat.EnableSuppress = False
                    objclsCallReport.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(2).SectionFormat.EnableSuppress = False
                    objclsCallReport.m_Report.ReportDefinition.Areas.Item("DetailArea1").Sections(1).SectionFormat.EnableSuppress = False
                End If
            End If
            ' The flag is set True whenever rows exist, including when GetReport returned False
            ' and the report fields were left untouched.
            blndata = True
            Return objclsCallReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, ModName, gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists every purpose code that falls inside any of the line's three inclusive ranges, each
    ''' with its description and the bank line's currency.
    ''' </summary>
    Public Function GetPurposeListByCustCrLine(ByVal lgCustNo As Integer, ByVal iCrLineNo As Int16) As DataTable
        Dim sqlStr As String
        Try
            ' BETWEEN includes both ends, so a range from 10 to 12 yields codes 10, 11 and 12. A
            ' NULL range boundary yields no rows for that range.
            sqlStr = "select p.code as pcode,p.descr,BC.CurrencyCode from BankCreditLine BC,customercreditline c,purpose p where BC.Auto=c.BankCrLineNo And p.code between c.purpose1from and c.purpose1to and c.custno=" & lgCustNo & " and c.crlineno=" & iCrLineNo
            ' UNION, not UNION ALL, removes duplicates when ranges overlap. For example, ranges
            ' 10-12 and 11-14 return codes 10 through 14 once each.
            sqlStr = sqlStr & " Union select p.code as pcode,p.descr,BC.CurrencyCode from BankCreditLine BC,customercreditline c,purpose p where BC.Auto=c.BankCrLineNo And p.code between c.purpose2from and c.purpose2to and c.custno=" & lgCustNo & " and c.crlineno=" & iCrLineNo
            ' The ORDER BY is attached to the last SELECT but sorts the whole union by pcode.
            sqlStr = sqlStr & " Union select p.code as pcode,p.descr,BC.CurrencyCode from BankCreditline BC,customercreditline c,purpose p where BC.Auto=c.BankCrLineNo And p.code between c.purpose3from and c.purpose3to and c.custno = " & lgCustNo & " and c.crlineno = " & iCrLineNo & " order by pcode"

            Return OpenDataTable(sqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPurposeListByCustCrLine", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same three-range union as the purpose list, applied to the Scheme table and the Scheme1 to
    ''' Scheme3 bounds.
    ''' </summary>
    Public Function GetSchemeListByCustCrLine(ByVal lgCustNo As Integer, ByVal iCrLineNo As Int16) As DataTable
        Dim sqlStr As String
        Try
            sqlStr = "select p.code as pcode,p.descr,BC.CurrencyCode from BankCreditLine BC,customercreditline c,Scheme p where BC.Auto=c.BankCrLineNo and p.code between c.Scheme1from and c.Scheme1to and c.custno=" & lgCustNo & " and c.crlineno=" & iCrLineNo
            sqlStr = sqlStr & " Union select p.code as pcode,p.descr,BC.CurrencyCode from BankCreditLine BC,customercreditline c,Scheme p where BC.Auto=c.BankCrLineNo and p.code between c.Scheme2from and c.Scheme2to and c.custno=" & lgCustNo & " and c.crlineno=" & iCrLineNo
            sqlStr = sqlStr & " Union select p.code as pcode,p.descr,BC.CurrencyCode from BankCreditLine BC,customercreditline c,Scheme p where BC.Auto=c.BankCrLineNo and p.code between c.Scheme3from and c.Scheme3to and c.custno = " & lgCustNo & " and c.crlineno = " & iCrLineNo & " order by pcode"

            Return OpenDataTable(sqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSchemeListByCustCrLine", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same three-range union as the purpose list, applied to the Industry table and the Industry1
    ''' to Industry3 bounds.
    ''' </summary>
    Public Function GetIndustryListByCustCrLine(ByVal lgCustNo As Integer, ByVal iCrLineNo As Int16) As DataTable
        Dim sqlStr As String
        Try
            sqlStr = "select p.code as pcode,p.descr,BC.CurrencyCode from BankCreditLine BC,customercreditline c,Industry p where BC.Auto=c.BankCrLineNo And p.code between c.Industry1from and c.Industry1to and c.custno=" & lgCustNo & " and c.crlineno=" & iCrLineNo
            sqlStr = sqlStr & " Union select p.code as pcode,p.descr,BC.CurrencyCode from BankCreditLine BC,customercreditline c,Industry p where BC.Auto=c.BankCrLineNo And p.code between c.Industry2from and c.Industry2to and c.custno=" & lgCustNo & " and c.crlineno=" & iCrLineNo
            sqlStr = sqlStr & " Union select p.code as pcode,p.descr,BC.CurrencyCode from BankCreditLine BC,customercreditline c,Industry p where BC.Auto=c.BankCrLineNo And p.code between c.Industry3from and c.Industry3to and c.custno = " & lgCustNo & " and c.crlineno = " & iCrLineNo & " order by pcode"

            Return OpenDataTable(sqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIndustryListByCustCrLine", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Checks by bank credit line rather than by CrLineNo, so any one qualifying line of the
    ''' customer under that bank line is enough. The function reaches its end without a Return when
    ''' nothing qualifies, and a VB Boolean function then returns False.
    ''' </summary>
    Public Function CheckCustCrLineExists(ByVal pCustNo As Integer, ByVal pBankCrLine As Integer, ByVal pIsGuaranteeLine As Boolean) As Boolean
        '******************************************************************************
        'Functionality              : Checks whether the passed Customer Credit Line
        '                             exists in the database with balance available
        '                             (i.e. Amount - UsedAmount >0), and it is not
        '                             closed (i.e. Status <> 9).
        'Parameters                 : Customer No, BankCrLineNo, IsGuaranteeLine
        'Return values              : True indicates the Customer CrLine exists and is valid.
        'Functions called           : none
        '******************************************************************************
        Dim sQuery As String = ""
        ' Replaced by the table OpenDataTable returns, so the empty instance created here is never
        ' read.
        Dim dt As New DataTable

        Try
            sQuery = "select count(*) from customercreditline where custno=" & pCustNo & " and BankCrLineNo=" & pBankCrLine
            ' Guarantee lines are measured on the non-funded pair and other lines on the funded
            ' pair. NULLs count as 0, so an Amount of 1000 with NULL UsedAmount has 1000
            ' remaining.
            If pIsGuaranteeLine Then
                sQuery = sQuery & " and " & GetIsNullForSQL() & "(nonfundamount,0)-" & GetIsNullForSQL() & "(usednonfundamt,0)>0"
            Else
                ' The remaining balance must be strictly positive: Amount 1000 with UsedAmount
                ' 1000 leaves 0, which does not count.
                sQuery = sQuery & " and " & GetIsNullForSQL() & "(amount,0)-" & GetIsNullForSQL() & "(usedamount,0)>0"
            End If
            ' The status test is added after the balance test, so a line with a positive balance
            ' but status 9 is still excluded.
            sQuery = sQuery & " and " & GetIsNullForSQL() & "(status,0)<>9"

            dt = OpenDataTable(sQuery, TableName, True)
            If dt.Rows.Count <> 0 Then
                ' COUNT(*) always returns one row, and its value decides the result. Appending ""
                ' and calling Val also tolerate a NULL, which reads as 0.
                If Val(dt.Rows(0).Item(0) & "") > 0 Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckCustCrLineExists", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns one row per active customer line under bank credit line lngBankCrNo, grouped by
    ''' customer, with account count, summed limits and summed clear balance.
    ''' </summary>
    Public Function GetListBankCrLineForCustomer(ByVal lngBankCrNo As Integer) As DataTable
        Dim sQuery As String
        Try
            ' Every join is an inner join through Accounts, LimitAccount and AccountMaster, so
            ' only customers with at least one account present in all three tables appear. Counts
            ' and sums are taken over the joined rows, so a customer with two qualifying lines
            ' under this bank line has each account counted once per line. Unlike
            ' GetListForCustomer, TotalBalance here adds positive and negative balances together.
            sQuery = " Select a.CustNo,c.Name , " & GetIsNullForSQL() & "(c.FundedCapital,0) as Funded, " & GetIsNullForSQL() & _
            "(c.NonFundedCapital,0) as NonFunded, " & GetIsNullForSQL() & _
            "(count(e.Acno),0) as NoOfAccounts, " & GetIsNullForSQL() & _
            "(sum(e.Amount),0) as TotalLimits, " & GetIsNullForSQL() & _
            "(sum(f.ClearBalance),0) as TotalBalance from BankCreditLine BC, CustomerCreditLine a,Customer c,Accounts d, LimitAccount e, AccountMaster f Where BC.Auto = a.BankCrLineNo And A.CustNo=c.Code and c.code=d.customernumber And d.acno = e.acno And e.acno = f.acno and a.Authorised=0 and " & GetIsNullForSQL() & "(a.Status,0)<>9 and bc.Auto = " & lngBankCrNo & "group by a.CustNo,c.Name,c.FundedCapital,c.NonFundedCapital order by a.custNo"

            ' The returned table is unnamed, as in GetListForCustomer, because the rows are
            ' per-customer aggregates and not CustomerCreditLine records.
            Return OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCustomer", gModuleName, True)
        End Try
    End Function
#End Region


End Class
