' Builds report queries for a banking back office and returns each result as a DataTable: agent
' commission listings, audit query registers, bill purchase payment and interest lists, limit
' renewal notices, security letters and cheque clearing certificates. Each public function
' concatenates an SQL string from its parameters, adds optional filters only when a flag or range
' is supplied, and passes the text to OpenDataTable. Dates go through GetDateStringForSQL and null
' substitution goes through GetIsNullForSQL, so the SQL text follows the helpers' database
' conventions. Every failure is rethrown through LANVOVEXError with the function's name, so
' callers see one error path.
Imports iCBSLoan.LoanClass

Imports Solroza.Banking.BaseApplication
Imports Solroza.Banking.CBS.LoanClass
Imports Solroza.Banking.BaseApplication.Functions
Imports Solroza.Banking.CBS.Enums
Imports iCBSSQL.OracleServer.SQLClass

Partial Public Class dPRTProcess
    Inherits clsCommon

    '************************************************************************************************
    '* Purpose macro     : FOR PPFAgentCommision
    '* Description       : NONE
    '* Purpose auto      : NONE
    '* Purpose others    : Master & Other Parameters
    '************************************************************************************************
    Function PPFAgentCommision(ByVal Ind As Short, ByVal closeInd As Short, ByVal StAgent As Double, ByVal EnAgent As Double, ByVal StDate As Object, ByVal Endate As Object) As DataTable
        Dim sql As String
        Try
            ' Ind picks the result shape: 1 returns one row per commission transaction, 2 returns
            ' one total row per agent. Any other value builds no query.
            If Ind = 1 Then
                ' Commission rows come from joining a daily transaction to its TrnIncomeLekage
                ' record by DailyAuto and TrnDate. The agent code is stored in the transaction's
                ' LoanAdjIndicator. Both the agent range and the date range are inclusive, through
                ' BETWEEN.
                sql = " select   b.code,b.Descr , t.trnAmount,d.Amount as ComminAmt,d.TrnDate  from brokerMaster b,Dailytransactions d,TrnIncomeLekage t " & _
                      " where d.Auto = t.DailyAuto AND b.BrokerType = 3 and t.isInComeLekage = 2   " & _
                      " and T.CommChargesNo = 9016 and d.TrnDate = t.TrnDate  " & _
                      " and b.Code = d.LoanAdjIndicator  and b.code between " & StAgent & " and  " & EnAgent & _
                      " and  d.TrnDate between '" & GetDateStringForSQL(CDate(StDate), False) & "' and '" & GetDateStringForSQL(CDate(Endate), False) & "' "
                ' When closeInd is 1, transactions with status 9 are dropped. A null status counts
                ' as 0, so those rows are kept.
                If closeInd = 1 Then
                    sql = sql & " and " & GetIsNullForSQL() & "(d.status,0)<>9"
                End If
            ElseIf Ind = 2 Then
                ' The totals query selects Null as TrnDate, so both shapes have the same column
                ' names and one report layout can bind to either.
                sql = " select   b.code,b.Descr , sum(t.trnAmount) as trnAmount ,sum(d.Amount) as ComminAmt,Null as TrnDate  " & _
                      " from brokerMaster b,Dailytransactions d,TrnIncomeLekage t " & _
                      " where d.Auto = t.DailyAuto AND b.BrokerType = 3 and t.isInComeLekage = 2   " & _
                      " and T.CommChargesNo = 9016 and d.TrnDate = t.TrnDate  " & _
                      " and b.Code = d.LoanAdjIndicator  and b.code between " & StAgent & " and  " & EnAgent & _
                      " and  d.TrnDate between '" & GetDateStringForSQL(CDate(StDate), False) & "' and '" & GetDateStringForSQL(CDate(Endate), False) & "' "
                If closeInd = 1 Then
                    sql = sql & " and " & GetIsNullForSQL() & "(d.status,0)<>9"
                End If
                ' Grouping is by code and description together; both are in the select list, so
                ' the database accepts the aggregate.
                sql = sql & " group by b.code,b.descr"
            End If
            ' The result table takes the TableName member as its name.
            Return (OpenDataTable(sql, TableName, True))
        Catch ex As Exception
            ' Any failure, including a bad date conversion, is rethrown through LANVOVEXError
            ' tagged with this method's name.
            Throw LANVOVEXError(ex, "PPFAgentCommision", gModuleName, True)
        End Try
    End Function
    '************************************************************************************************
    '* Purpose macro     : FOR RBIAgentCommision
    '* Description       : NONE
    '* Purpose auto      : NONE
    '* Purpose others    : Master & Other Parameters
    '************************************************************************************************
    Function RBIAgentCommision(ByVal Ind As Short, ByVal closeInd As Short, ByVal StAgent As Double, ByVal EnAgent As Double, ByVal StDate As Object, ByVal Endate As Object) As DataTable
        Dim sql As String
        Try
            ' Same structure as PPFAgentCommision. Only the broker type (2 instead of 3) and the
            ' CommChargesNo (9017 instead of 9016) differ, so any change to one function probably
            ' belongs in the other as well.
            If Ind = 1 Then
                sql = " select   b.code,b.Descr , t.trnAmount,d.Amount as ComminAmt,d.TrnDate  from brokerMaster b,Dailytransactions d,TrnIncomeLekage t " & _
                      " where d.Auto = t.DailyAuto AND b.BrokerType = 2 and t.isInComeLekage = 2   " & _
                      " and T.CommChargesNo = 9017 and d.TrnDate = t.TrnDate  " & _
                      " and b.Code = d.LoanAdjIndicator  and b.code between " & StAgent & " and  " & EnAgent & _
                      " and  d.TrnDate between '" & GetDateStringForSQL(CDate(StDate), False) & "' and '" & GetDateStringForSQL(CDate(Endate), False) & "' "
                If closeInd = 1 Then
                    sql = sql & " and " & GetIsNullForSQL() & "(d.status,0)<>9"
                End If
            ElseIf Ind = 2 Then
                sql = " select   b.code,b.Descr , sum(t.trnAmount) as trnAmount ,sum(d.Amount) as ComminAmt,Null as TrnDate  " & _
                      " from brokerMaster b,Dailytransactions d,TrnIncomeLekage t " & _
                      " where d.Auto = t.DailyAuto AND b.BrokerType = 2 and t.isInComeLekage = 2   " & _
                      " and T.CommChargesNo = 9017 and d.TrnDate = t.TrnDate  " & _
                      " and b.Code = d.LoanAdjIndicator  and b.code between " & StAgent & " and  " & EnAgent & _
                      " and  d.TrnDate between '" & GetDateStringForSQL(CDate(StDate), False) & "' and '" & GetDateStringForSQL(CDate(Endate), False) & "' "
                If closeInd = 1 Then
                    sql = sql & " and " & GetIsNullForSQL() & "(d.status,0)<>9"
                End If
                sql = sql & " group by b.code,b.descr"
            End If
            Return (OpenDataTable(sql, TableName, True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RBIAgentCommision", gModuleName, True)
        End Try
    End Function
    '************************************************************************************************
    '* Purpose macro     : For Getting Audit Query 03 02 2012
    '* Description       : NONE
    '* Purpose auto      : NONE
    '* Purpose others    : Master & Other Parameters
    '************************************************************************************************
    Function GetAuditQueryPRT(ByVal AuditQuery As Integer, ByVal Querywise As Integer _
                              , ByVal FromDate As Date, ByVal ToDate As Date, ByVal QueryStatus As Integer, Optional ByVal fromBankOfficer As Integer = 0, Optional ByVal toBankOfficer As Integer = 0, Optional ByVal fromCustNo As Integer = 0, Optional ByVal toCustNo As Integer = 0, Optional ByVal fromAcNo As Long = 0, Optional ByVal toAcNo As Long = 0, Optional ByVal bytAuditType As Byte = 0) As DataTable
        Dim strQry As String
        Try
            ' Querywise 1 lists queries raised against accounts. Inner joins to Accounts and
            ' AccountType keep only queries whose account and account type exist. LimitAccount is
            ' left-joined, so Amount and SanctionDate are null for accounts with no limit.
            If Querywise = 1 Then
                strQry = " SELECT 1 AS QueryStatus, CQM.Auto, CQM.BranchCode, CQM.AcNo, CQM.CustomerNo, CQM.Remarks, CQM.EntryDateTime, CQM.EntryNode, CQM.QueryDate, " & _
                         " CQM.SolveDate, CQM.Opr, CQM.SolveBy, CQM.OptionID, OPR.AlphaCode AS Operator, SPR.AlphaCode AS Supervisor, Accounts.Name, " & _
                         " Cust.ResPhone1, AccountType.AlphaCode AS Type, Cust.ResAddress1, Cust.ResAddress2, Cust.ResAddress3, Cust.ResCity, Cust.ResPin, LA.Amount, " & _
                         " LA.SanctionDate,case CQM.audittype when 1 then 'SPL Audit' when 2 then 'RBI Audit' when 3 then 'Concurrent Audit' end AuditDescr " & _
                         " FROM Customer Cust INNER JOIN " & _
                         " Accounts ON Cust.Code = Accounts.CustomerNumber INNER JOIN " & _
                         " AccountType ON Accounts.Actype = AccountType.Code and Accounts.basetype = AccountType.basetype INNER JOIN " & _
                         " ClientQueryMst CQM ON Accounts.Acno = CQM.AcNo and " & GetIsNullForSQL() & "(CQM.status,0)<>9 LEFT OUTER JOIN " & _
                         " LimitAccount LA ON Accounts.BranchCode = LA.Branchcode AND Accounts.Acno = LA.AcNo and LA.status <> 9 LEFT OUTER JOIN " & _
                         " Users SPR ON CQM.SolveBy = SPR.Code LEFT OUTER JOIN " & _
                         " Users OPR ON CQM.Opr = OPR.Code " & _
                         " where CQM.Acno Is Not null and CQM.QueryDate between '" & GetDateStringForSQL(FromDate, False) & _
                         "' and '" & GetDateStringForSQL(ToDate, False) & "' "
                ' Each range filter applies only when both bounds are above 0. If a single bound
                ' is given, the range is ignored and all accounts are returned.
                If fromAcNo > 0 AndAlso toAcNo > 0 Then
                    strQry = strQry & " and CQM.Acno between " & fromAcNo & " and " & toAcNo
                End If
                ' QueryStatus 1 keeps unsolved queries (no SolveDate) and 2 keeps solved ones. Any
                ' other value keeps both. The selected QueryStatus column is always the constant
                ' 1, whatever filter is used.
                If QueryStatus = 1 Then
                    strQry = strQry & " and CQM.SolveDate is null "
                End If
                If QueryStatus = 2 Then
                    strQry = strQry & " and CQM.SolveDate is not null "
                End If
                ' AuditQuery 1 to 3 restricts OptionID to that value. Any other value, including
                ' the default 0, applies no option filter.
                If AuditQuery = 1 Then
                    strQry = strQry & " and CQM.Optionid=1 "
                ElseIf AuditQuery = 2 Then
                    strQry = strQry & " and CQM.Optionid=2 "
                ElseIf AuditQuery = 3 Then
                    strQry = strQry & " and CQM.Optionid=3 "
                End If
                ' Only audit types 1 and 2 can be filtered. Type 3 still gets a description from
                ' the CASE in the select list, but passing 3 applies no filter.
                If bytAuditType = 1 Then
                    strQry = strQry & " and CQM.audittype=1 "
                ElseIf bytAuditType = 2 Then
                    strQry = strQry & " and CQM.audittype=2 "
                End If
                ' ORDER BY is added only inside this branch, and it must stay last because later
                ' text would follow it. Without an officer range, the query has no ORDER BY clause
                ' and row order is left to the database.
                If fromBankOfficer > 0 AndAlso toBankOfficer > 0 Then
                    strQry = strQry & " and CQM.BankOfficer between " & fromBankOfficer & " and " & toBankOfficer
                    strQry = strQry & " Order by CQM.BankOfficer "
                End If
            ElseIf Querywise = 2 Then
                ' Querywise 2 lists queries raised against customers. The RIGHT OUTER JOIN keeps
                ' queries whose customer number has no Customer row, with null name and address
                ' columns. The Cust.code range below removes those rows whenever it is applied.
                strQry = " SELECT 1 AS QueryStatus, CQM.Auto, CQM.BranchCode, CQM.AcNo, CQM.CustomerNo, CQM.Remarks, CQM.EntryDateTime, CQM.EntryNode, CQM.QueryDate, " & _
                         " CQM.SolveDate, CQM.Opr, CQM.SolveBy, CQM.OptionID, OPR.AlphaCode AS Operator, SPR.AlphaCode AS Supervisor, Cust.Name, Cust.ResPhone1, " & _
                         " Cust.ResAddress1, Cust.ResAddress2, Cust.ResAddress3, Cust.ResCity, Cust.ResPin,case CQM.audittype when 1 then 'SPL Audit' when 2 then 'RBI Audit' when 3 then 'Concurrent Audit' end AuditDescr  " & _
                         " FROM Customer Cust RIGHT OUTER JOIN " & _
                         " ClientQueryMst CQM ON Cust.Code = CQM.CustomerNo LEFT OUTER JOIN " & _
                         " Users SPR ON CQM.SolveBy = SPR.Code LEFT OUTER JOIN " & _
                         " Users OPR ON CQM.Opr = OPR.Code " & _
                         " where " & GetIsNullForSQL() & "(CQM.status,0)<>9 and CQM.CustomerNo Is Not null and CQM.QueryDate between '" & GetDateStringForSQL(FromDate, False) & _
                         "' and '" & GetDateStringForSQL(ToDate, False) & "' "

                ' The customer range works like the account range in the first branch: both bounds
                ' must be positive.
                If fromCustNo > 0 AndAlso toCustNo > 0 Then
                    strQry = strQry & " and Cust.code between " & fromCustNo & " and " & toCustNo
                End If
                If QueryStatus = 1 Then
                    strQry = strQry & " and CQM.SolveDate is null "
                End If
                If QueryStatus = 2 Then
                    strQry = strQry & " and CQM.SolveDate is not null "
                End If
                If AuditQuery = 1 Then
                    strQry = strQry & " and CQM.Optionid=1 "
                ElseIf AuditQuery = 2 Then
                    strQry = strQry & " and CQM.Optionid=2 "
                ElseIf AuditQuery = 3 Then
                    strQry = strQry & " and CQM.Optionid=3 "
                End If
                If bytAuditType = 1 Then
                    strQry = strQry & " and CQM.audittype=1 "
                ElseIf bytAuditType = 2 Then
                    strQry = strQry & " and CQM.audittype=2 "
                End If
                If fromBankOfficer > 0 AndAlso toBankOfficer > 0 Then
                    strQry = strQry & " and CQM.BankOfficer between " & fromBankOfficer & " and " & toBankOfficer
                    strQry = strQry & " Order by CQM.BankOfficer "
                End If
            End If
            Return OpenDataTable(strQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuditQueryPRT", gModuleName, True)
        End Try
    End Function
    '' For CPCS Payment Query
    Function GetCPCSQueryPRT(ByVal PaymentDate As Date, ByVal FromAcNo As Double, ByVal ToACNo As Double, ByVal Branchid As Integer) As DataTable
        Dim strQry As String
        Try
            ' Selects bills with PaymentDate equal to the given day, status 1 and authorised. The
            ' RIGHT OUTER JOIN on CPCSBills keeps a bill even when its mapping, current account or
            ' customer is missing; in that case the customer columns are null. The CPCS account
            ' range is inclusive.
            strQry = " SELECT CPCSB.AutoNo, CPCSB.BranchCode, CPCSB.CPCSAcNo, CPCSB.BillNo, CPCSB.BillAmount, CPCSB.BillDate, CPCSB.ChequeNo, CPCSB.ChequeDate, " & _
                    " CPCSB.NoOfDays, CPCSB.MarginPer, CPCSB.MarginAmount, CPCSB.PurchaseAmount, CPCSB.DueDate, CPCSB.PaymentDate, CPCSM.CurrentAcNo, " & _
                    " CPCSB.PaymentScrollID, AC.CustomerNumber, Cust.Name, Cust.ResAddress1, Cust.ResAddress2, Cust.ResAddress3, Cust.ResCity, Cust.ResPin, " & _
                    " Cust.ResPhone1, Cust.OfficeAddress1, Cust.OfficeAddress2, Cust.OfficeAddress3, Cust.OffCity, Cust.OffPin, Cust.OffPhone1 " & _
                    " FROM Accounts AC INNER JOIN " & _
                    " CPCSAccountsMapping CPCSM ON AC.Acno = CPCSM.CurrentAcNo INNER JOIN " & _
                    " Customer Cust ON AC.CustomerNumber = Cust.Code RIGHT OUTER JOIN " & _
                    " CPCSBills CPCSB ON CPCSM.CPCSAcNo = CPCSB.CPCSAcNo where CPCSB.PaymentDate='" & _
                    GetDateStringForSQL(PaymentDate, False) & "' and CPCSB.status=1 and CPCSB.authorised=1 " & _
                    " and CPCSB.BranchCode=" & Branchid & " and CPCSB.CPCSAcNo between " & FromAcNo & _
                    " and " & ToACNo & " "
            Return OpenDataTable(strQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCPCSQueryPRT", gModuleName, True)
        End Try
    End Function
    Function GetCPCSINTQueryPRT(ByVal ReceiveDate As Date, ByVal Branchid As Integer) As DataTable
        Dim strQry As String
        Try
            ' Interest list for bills with status 2 received on ReceiveDate at the branch. It uses
            ' the same join chain as the payment list and adds the interest days, rate and amount
            ' columns.
            strQry = " SELECT CPCSB.AutoNo, CPCSB.BranchCode, CPCSB.CPCSAcNo, CPCSB.BillNo, CPCSB.BillAmount, CPCSB.BillDate, CPCSB.ChequeNo, CPCSB.ChequeDate, " & _
                    " CPCSB.NoOfDays, CPCSB.MarginPer, CPCSB.MarginAmount, CPCSB.PurchaseAmount, CPCSB.DueDate, CPCSB.PaymentDate, CPCSM.CurrentAcNo, " & _
                    " CPCSB.PaymentScrollID, AC.CustomerNumber, Cust.Name, Cust.ResAddress1, Cust.ResAddress2, Cust.ResAddress3, Cust.ResCity, Cust.ResPin, " & _
                    " Cust.ResPhone1, Cust.OfficeAddress1, Cust.OfficeAddress2, Cust.OfficeAddress3, Cust.OffCity, Cust.OffPin, Cust.OffPhone1, CPCSB.IntDays, cpcsb.IntRate, cpcsb.IntAmount, cpcsb.PurchaseAmount " & _
                    " FROM Accounts AC INNER JOIN " & _
                    " CPCSAccountsMapping CPCSM ON AC.Acno = CPCSM.CurrentAcNo INNER JOIN " & _
                    " Customer Cust ON AC.CustomerNumber = Cust.Code RIGHT OUTER JOIN " & _
                    " CPCSBills CPCSB ON CPCSM.CPCSAcNo = CPCSB.CPCSAcNo " & _
                    " where CPCSB.status = 2 And CPCSB.authorised = 1 and CPCSB.ReceiveDate='" & _
                    GetDateStringForSQL(ReceiveDate, False) & "' and CPCSB.BranchCode=" & Branchid & " "
            Return OpenDataTable(strQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCPCSINTQueryPRT", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' CustInd decides what StAcno and EndAcno mean: "A" (any case, through UCase) makes them
    ''' account numbers, and any other value makes them customer codes.
    ''' </summary>
    Function GETCCRENEW(ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date, ByVal WorkingDate As Object, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Dim strQry As String
        Try
            strQry = ""
            ' Lists limit accounts whose RenewalDate is in the inclusive range, with customer and
            ' surety details. The surety joins are left outer joins, so an account appears once
            ' per linked active surety, or once with a null SuretyName if it has none. The WHERE
            ' test on AC.status is not true for rows with no matching account, so the right join
            ' to LimitAccount keeps no unmatched limits. Rows are sorted by account number.
            strQry = " SELECT     LA.Branchcode, LA.AcNo, LA.Amount, LA.SanctionDate, LA.RenewalDate, AC.Name, " & _
                     " Customer.Name AS CustName, Customer.ShortName,Customer.BirthDate, Customer.ResAddress1, Customer.ResAddress2, Customer.ResAddress3, Customer.ResCity, Customer.ResPin, " & _
                     " Customer.ResPhone1, Customer.ResPhone2, Customer.ResFax," & _
                     " am.interestind7, am.penalInterestind7,am.clearbalance,cs.name SuretyName " & _
                     " FROM Customer INNER JOIN " & _
                     " Accounts AC ON Customer.BranchCode = AC.BranchCode AND Customer.Code = AC.CustomerNumber  INNER JOIN Accountmaster am on ac.acno=am.acno " & _
                     " left outer join SuretyAccount sa on sa.Acno = ac.Acno and isnull(sa.status,0)<>9  " & _
                     " left outer join SuretyMaster s on s.auto = sa.SuretyCode " & _
                     " left outer join customer cs on cs.code = s.CustNo " & _
                     " RIGHT OUTER JOIN LimitAccount LA ON AC.BranchCode = LA.Branchcode AND AC.Acno = LA.AcNo " & _
                     " where AC.status<>9 and LA.RenewalDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' and " & _
                     IIf(UCase(CustInd) = "A", " AC.acno", "Customer.code") & " Between " & StAcno & " and " & EndAcno & _
                     " order by AC.acno "
            Return OpenDataTable(strQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GETCCRENEW", gModuleName, True)
        End Try
    End Function
    Function GetSecurityLetterPRT(ByVal FromACType As Integer, ByVal ToACtype As Integer, ByVal FromACNo As Double, ByVal ToACNo As Double) As DataTable
        Dim dCulture As System.Globalization.CultureInfo
        Dim LangCode As String = ""
        Dim strQry As String
        Try
            ' The UI culture of the calling thread, such as "en-US", decides which language
            ' SecurityNature descriptions are shown in.
            dCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
            LangCode = dCulture.TextInfo.CultureName
            ' Security rows with status other than 9 in the inclusive account range. Accounts is
            ' left-joined and its null status counts as 0, so securities whose account row is
            ' missing are still listed. SecurityNature is the translated derived table from
            ' GetSubQueryForLang, aliased with its own name.
            strQry = " SELECT AdSecu.Acno, ac.name as ACName, AdSecu.SecurityId, AdSecu.SerialNumber, AdSecu.LimitNumber," & _
                     " AdSecu.Securitycode, AdSecu.Branchcode, AdSecu.status, AdSecu.Name, AdSecu.Add1, " & _
                     " AdSecu.Add2, AdSecu.Add3, AdSecu.CitySurveyNo, AdSecu.WardNumber, AdSecu.TPSchemeNo, AdSecu.FinalPlotNo, AdSecu.SubPlotNo, " & _
                     " AdSecu.RevenueSurveyNo, AdSecu.BlockNo, AdSecu.TitleDate, AdSecu.TitleRectNo, AdSecu.ValuerName, AdSecu.ValuationDate,  " & _
                     " AdSecu.ValuationAmount, AdSecu.InsurableAmount, AdSecu.SecurityValue, AdSecu.AdvocateName, LA.Amount, La.DocumentDate,SecurityNature.Descr " & _
                     " FROM   AdvanceSecurity AdSecu INNER JOIN  " & GetSubQueryForLang("SecurityNature", LangCode) & _
                     " on AdSecu.securitycode = SecurityNature.code LEFT OUTER JOIN " & _
                     " LimitAccount LA ON AdSecu.Branchcode = LA.Branchcode AND AdSecu.Acno = LA.AcNo " & _
                     " left outer join accounts Ac on Ac.acno = AdSecu.Acno " & _
                     " WHERE AdSecu.Status<>9 and AdSecu.Acno between " & FromACNo & " and " & ToACNo & " and " & GetIsNullForSQL() & "(ac.status,0)<>9  "
            Return OpenDataTable(strQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityLetterPRT", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The TableName parameter here shadows the TableName member used by the other queries. Inside
    ''' this function, it always means the lookup table to translate.
    ''' </summary>
    Private Function GetSubQueryForLang(ByVal TableName As String, ByVal LangCode As String) As String
        If String.IsNullOrEmpty(TableName) Then Return ""
        TableName = TableName.Trim
        ' A null, empty or blank language falls back to EN-US. The join then matches the English
        ' rows to themselves, and descriptions come out unchanged.
        If String.IsNullOrEmpty(LangCode) Then LangCode = "EN-US"
        If LangCode.Trim = "" Then LangCode = "EN-US"
        LangCode = LangCode.Trim
        ' Returns a derived table aliased as the table name, so the outer query can still write
        ' SecurityNature.Code and SecurityNature.Descr. The base rows are the EN-US ones. Each
        ' description is replaced by the row with the same code in the requested language when one
        ' exists. For example, "hi-IN" becomes 'HI-IN' through ToUpper, and codes with no such row
        ' keep their English text.
        Return "(SELECT a.Code as Code," & GetIsNullForSQL() & "(b.Descr,a.Descr) AS Descr FROM " & TableName & _
            " a LEFT OUTER JOIN " & TableName & " b ON a.Code=b.Code AND UPPER(b.LangID)='" & LangCode.ToUpper & _
            "' WHERE UPPER(a.LangID)='EN-US') " & TableName
    End Function
    '************************************************************************************************
    '* Programmed on		: 11/09/2006
    '* Purpose macro     : For getting cheque/pay order clearing certificates
    '* Description       : None.
    '* Purpose others    : Master & Other Parameters
    '************************************************************************************************
    Function GetChequeClearingCertificates(ByVal pBranchCode As Short, ByVal pCustInd As String, _
                                          ByVal pStAcno As Long, ByVal pEndAcno As Long, _
                                          ByVal pStDate As Date, ByVal pEndDate As Date, ByVal pShowSecondDate As Boolean, _
                                          ByVal pFromAmt As Double, ByVal pToAmt As Double, ByVal pWorkingDate As Date, _
                                          ByVal pStartChqNo As Integer, ByVal pEndChqNo As Integer) As DataTable
        Dim pTable As DataTable = Nothing
        Dim sqlstr As String = ""
        Dim sqlstr_select As String
        Dim sqlstr_where As String
        Dim sqlstr_union As String
        Dim pTableName As String
        Try
            ' The clearing bank name comes from a correlated subquery matching the branch's city
            ' and the bank code from the clearing details. If no bank matches, ClgBank is null.
            sqlstr_select = "SELECT a.ChequeNumber,a.ChequeDate,a.Particulars,a.Amount,b.BankCode,a.TrnDate,e.AccountName AS AcTypeDesc,a.AcNo,c.Name AS AcName " _
                            & ",(SELECT g.NAME FROM ClearingBanks g WHERE g.CityCode=f.CityCode AND g.Code=b.BankCode ) AS ClgBank "

            ' The WHERE part is kept separate from the FROM table. The same joins and filters can
            ' then be applied to a monthly table and to DailyTransactions in the UNION below.
            sqlstr_where = ", TrnClgDetails b ,Accounts c, Customer d,AccountType e,BranchMaster f " & _
                           " WHERE a.Status=0 AND a.CrDr=5 AND a.Authorised=1 AND a.Type < 25 AND a.BranchCode=" & pBranchCode & _
                           " AND a.Auto=b.Auto AND a.TrnDate=b.TrnDate AND a.BranchCode=b.BranchCode " & _
                           " AND a.AcNo=c.AcNo AND c.CustomerNumber=d.Code AND a.AcType=e.Code AND UPPER(a.CurrencyCode)=UPPER(e.CurrencyCode) " & _
                           " AND a.BranchCode=f.Code "

            ' Only an exact, upper-case "C" filters by customer code; every other value filters by
            ' account number. Min and Max reverse a backwards range: bounds 500 and 100 become
            ' BETWEEN 100 AND 500.
            If pCustInd = "C" Then
                sqlstr_where = sqlstr_where & " AND d.Code BETWEEN " & Math.Min(pStAcno, pEndAcno) & " AND " & Math.Max(pStAcno, pEndAcno)
            Else
                sqlstr_where = sqlstr_where & " AND a.AcNo BETWEEN " & Math.Min(pStAcno, pEndAcno) & " AND " & Math.Max(pStAcno, pEndAcno)
            End If

            ' The amount range applies only when both bounds are positive, and it is put in order
            ' the same way.
            If pFromAmt > 0 AndAlso pToAmt > 0 Then
                sqlstr_where = sqlstr_where & " AND a.Amount BETWEEN " & Math.Min(pFromAmt, pToAmt) & " AND " & Math.Max(pFromAmt, pToAmt)
            End If

            ' A single day uses equality; otherwise both dates are included through BETWEEN. The
            ' date range is not reordered, so pStDate after pEndDate matches nothing.
            If pStDate = pEndDate Then
                sqlstr_where = sqlstr_where & " AND a.TrnDate = '" & GetDateStringForSQL(pStDate, False) & "'"
            Else
                sqlstr_where = sqlstr_where & " AND a.TrnDate BETWEEN '" & GetDateStringForSQL(pStDate, False) & "' AND '" & GetDateStringForSQL(pEndDate, False) & "'"
            End If
            ' A null cheque number counts as 0. Such rows are included only when the cheque range
            ' covers 0.
            sqlstr_where = sqlstr_where & " AND " & GetIsNullForSQL() & "(a.ChequeNumber,0) BETWEEN " & pStartChqNo & " AND " & pEndChqNo & " "


            ' When both dates are the working date, only DailyTransactions is read.
            If pStDate = pWorkingDate AndAlso pEndDate = pWorkingDate Then
                sqlstr = sqlstr_select & " FROM DailyTransactions a" & sqlstr_where
            Else
                ' A range inside one calendar month reads that month's table, named "Trn" followed
                ' by the month name from GetMonthName and the year. For example, 5 March and 20
                ' March 2012 give the same name from both dates. A range across months, even in
                ' the same year, falls back to MonthlyTransactions.
                pTableName = "Trn" & GetMonthName(pStDate.Month, True) & pStDate.Year
                If pTableName <> "Trn" & GetMonthName(pEndDate.Month, True) & pEndDate.Year Then
                    pTableName = "MonthlyTransactions"
                End If

                sqlstr = sqlstr_select & " FROM " & pTableName & " a" & sqlstr_where

                ' If one end of the range is the working date, today's rows are added from
                ' DailyTransactions. UNION drops duplicate rows that appear in both sources.
                If pStDate = pWorkingDate OrElse pEndDate = pWorkingDate Then
                    sqlstr_union = sqlstr_select & " FROM DailyTransactions a" & sqlstr_where
                    sqlstr = sqlstr & " UNION " & sqlstr_union
                End If
            End If
            ' The result table is named after the function, not the TableName member that the
            ' other queries use.
            pTable = OpenDataTable(sqlstr, "GetChequeClearingCertificates", True)

            Return (pTable)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChequeClearingCertificates", gModuleName, True)
        End Try
    End Function

End Class
