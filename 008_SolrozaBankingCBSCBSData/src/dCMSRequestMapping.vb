' Stores and queries the mapping of queued recurring-deposit requests to collection agents in
' batches, kept in the CMSRequestMapping table. Each row moves through states held in its
' Authorised and Status columns. Unmapped requests are listed, mapped into a batch numbered by
' GetNextBatchId and saved through InsertUpdateRecord, then a whole batch is authorised or
' rejected, and a rejection sets Status to 9. Authorised rows that are not rejected drive the
' customer and agent alerts, and authorised rows still at Status 0 can be marked collected (Status
' 1). Every method builds SQL text, runs it through inherited DataCommon helpers, and rethrows any
' exception through LANVOVEXError with its own name and gModuleName.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dCMSRequestMapping
    Inherits DataCommon
    ''' <summary>
    ''' Passed to the select-query builder, and used as the name of the DataTable returned by
    ''' GetRecord and GetNextBatchId.
    ''' </summary>
    Private Const TableName As String = "CMSRequestMapping"
    ''' <summary>
    ''' Identifies this class in every error rethrown through LANVOVEXError.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCMSRequestMapping"

    ''' <summary>
    ''' Returns the mapping rows for one request within one batch. The select list comes from
    ''' dbHelper.GetSelectQuery for the table, and both keys are appended as the where clause. An
    ''' empty table means the request is not mapped in that batch.
    ''' </summary>
    Public Function GetRecord(ByVal pBatchId As Integer, ByVal pRequestNo As Integer) As DataTable
        Try
            Dim SQL As String = dbHelper.GetSelectQuery(TableName) & " where BatchId = " & pBatchId & " and RequestNo = " & pRequestNo
            Return OpenDataTable(SQL, TableName, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Saves the added or changed rows of a mapping table through UpdateDataTable and returns the
    ''' Boolean that call reports.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Computes the next batch number as the current maximum plus one. For example, with batches up
    ''' to 41 present the query returns 42. On an empty table max() yields null and the first batch
    ''' becomes 1. The value is only computed here and nothing is written.
    ''' </summary>
    Public Function GetNextBatchId() As Integer
        Dim dt As DataTable
        Try
            dt = OpenDataTable("select max(BatchId)+ 1 as NewValue from CMSRequestMapping", TableName, True)
            If (Not (dt Is Nothing)) AndAlso (dt.Rows.Count > 0) Then
                ' A DBNull cell (no batches yet) falls back to 1. Otherwise the cell value is
                ' converted to Integer on return.
                Return IIf(IsDBNull(dt.Rows(0).Item(0)), 1, dt.Rows(0).Item(0))
            Else
                Return 1
            End If
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetNextBatchId", gModuleName, True)
        Finally
            ' Releases the local table reference on every exit path, including the rethrow.
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Authorises every not-yet-authorised row of a batch, stamping the supervisor, the node and
    ''' the database time. A rejection also sets Status to 9, which the other queries treat as
    ''' taking the row out of the mapping. Returns True when at least one row changed, so False
    ''' means the batch matched no unauthorised rows.
    ''' </summary>
    Public Function PassRejectMappingBatch(ByVal pAuthType As EnumClass.TransactionPassRejectEnum, ByVal pBatchId As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Try
            Dim SQL As String
            ' The time function is chosen per database: getdate() for SQL Server, sysdate
            ' otherwise. The Authorised filter makes a repeated call change nothing. Rejected rows
            ' are also stored with Authorised=1, so only Status tells a pass from a reject.
            SQL = "Update CMSRequestMapping set Supervisor=" & pSpr & ",AuthoNode=" & _
                        pAuthoNode & ",Authorised=1, " & _
                        "AuthoTime=" & IIf(DBType = EnumClass.DataBaseTypeEnum.SQLSERVER, "getdate()", _
                                           "sysdate") & IIf(pAuthType = EnumClass.TransactionPassRejectEnum.Reject, ",Status=9 ", _
                          " ") & " Where BatchId=" & pBatchId & " and (Authorised=0 or Authorised is null)"
            If ExecuteQuery(SQL, True, 180) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "PassRejectMappingBatch", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists the requests of one batch with customer contact details and the batch's SMS flags.
    ''' Only rows at Status 0 after null defaulting are returned, so rejected and collected rows are
    ''' left out. pAuthoType picks pending (0) or authorised (1) rows. RefNo, DDFavouring and
    ''' DDAmount are aliased as CurrencyCode, Remarks and RequestAmount, and callers read those
    ''' names.
    ''' </summary>
    Public Function GetListByBatchId(ByVal pBatchId As Integer, ByVal pAuthoType As Short) As DataTable
        Try
            Dim SQL As String
            SQL = "Select R.Code,R.CustId,R.AcNo,R.WorkingDate as ReqRecDate,R.RefNo as CurrencyCode," & _
                        "R.DDFavouring as Remarks,R.DDAmount as RequestAmount, Cu.Name, " & _
                        "cu.ResAddress1,cu.ResAddress2,cu.ResAddress3,cu.ResCity,cu.ResPhone1,cu.CellPhone,cu.CellNo1,M.SendSMStoCust,M.SendSMStoAgent" & _
                        " from RequestQueue R, Customer cu, CMSRequestMapping M" & _
                        " where R.CustID=cu.Code and R.RequestID=" & EnumUserTransactions.RecurringDepositMapping & _
                        " and R.Code=M.RequestNo and " & GetIsNullForSQL() & "(M.Status,0)=0 and " & GetIsNullForSQL() & "(M.Authorised,0)=" & pAuthoType & _
                        " and BatchId=" & pBatchId & " Order by R.Code"
            Return OpenDataTable(SQL, "", True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetListByBatchId", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists a branch's recurring-deposit requests that are in no live mapping. A request whose
    ''' only mappings are rejected (Status 9) shows up here again and can be mapped into a new
    ''' batch. A request mapped in any other state stays out.
    ''' </summary>
    Public Function GetRequestListForMapping(ByVal pBranchCode As Integer) As DataTable
        Try
            Dim SQL As String
            SQL = "Select R.Code,R.CustId,R.AcNo,R.WorkingDate as ReqRecDate,R.RefNo as CurrencyCode," & _
                        "R.DDFavouring as Remarks,R.DDAmount as RequestAmount, Cu.Name, " & _
                        "cu.ResAddress1,cu.ResAddress2,cu.ResAddress3,cu.ResCity,cu.ResPhone1,cu.CellPhone,cu.CellNo1" & _
                        " from RequestQueue R, Customer cu" & _
                        " where R.CustID=cu.Code and R.RequestID=" & EnumUserTransactions.RecurringDepositMapping & _
                        " and R.Code not in (Select RequestNo from CMSRequestMapping Where " & GetIsNullForSQL() & "(Status,0)<>9)" & _
                        " and R.BranchCode=" & pBranchCode & " Order by R.Code"
            Return OpenDataTable(SQL, "", True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRequestListForMapping", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Summarises a branch's unauthorised batches, one row per currency, agent, batch and operator,
    ''' with the request count and the amount total. The agent name is reached through
    ''' CMSCollAgentMst to the agent's customer record. The left outer join to users keeps batches
    ''' whose operator has no user row, with OprAlpha null.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer) As DataTable
        Try
            Dim SQL As String
            SQL = "Select R.RefNo as CurrencyCode,M.CMSAgentCode, " & _
                        "cu.Name as CMSAgentName,M.BatchId,Count(R.Code) as TotRequest," & _
                        "SUM(R.DDAmount) as TotRequestAmount,M.Operator as OprId, u.AlphaCode as OprAlpha " & _
                        " from CMSRequestMapping M left outer join users u on M.Operator=u.code, " & _
                        "RequestQueue R, CMSCollAgentMst A, Customer cu " & _
                        " where M.RequestNo=R.Code and M.CMSAgentCode=A.CollectionAgentCode and A.CustomerNumber=cu.Code " & _
                        " and R.RequestID=" & EnumUserTransactions.RecurringDepositMapping & _
                        " and " & GetIsNullForSQL() & "(M.Authorised,0)=0 and R.BranchCode=" & pBranchCode & _
                        " Group by R.RefNo,M.CMSAgentCode, cu.Name,M.BatchId,M.Operator,u.AlphaCode" & _
                        " Order by M.BatchId"
            Return OpenDataTable(SQL, "", True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Has the same summary shape as GetListForAuthorisation, limited to authorised rows still at
    ''' Status 0. A batch drops out once all its rows are collected (Status 1) or rejected (Status
    ''' 9).
    ''' </summary>
    Public Function GetListForDailyCollectionEntry(ByVal pBranchCode As Integer) As DataTable
        Try
            Dim SQL As String
            SQL = "Select R.RefNo as CurrencyCode,M.CMSAgentCode, " & _
                        "cu.Name as CMSAgentName,M.BatchId,Count(R.Code) as TotRequest," & _
                        "SUM(R.DDAmount) as TotRequestAmount,M.Operator as OprId, u.AlphaCode as OprAlpha " & _
                        " from CMSRequestMapping M left outer join users u on M.Operator=u.code, " & _
                        "RequestQueue R, CMSCollAgentMst A, Customer cu " & _
                        " where M.RequestNo=R.Code and M.CMSAgentCode=A.CollectionAgentCode and A.CustomerNumber=cu.Code " & _
                        " and R.RequestID=" & EnumUserTransactions.RecurringDepositMapping & " and " & GetIsNullForSQL() & _
                        "(M.Authorised,0)=1 and " & GetIsNullForSQL() & "(M.Status,0)=0  and R.BranchCode=" & pBranchCode & _
                        " Group by R.RefNo,M.CMSAgentCode, cu.Name,M.BatchId,M.Operator,u.AlphaCode" & _
                        " Order by M.BatchId"
            Return OpenDataTable(SQL, "", True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetListForDailyCollectionEntry", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Marks the listed requests as collected under a collection batch. mRequestNoList is
    ''' comma-separated and its items may be quoted. Each item is trimmed, stripped of single quotes
    ''' and parsed as a Long, so "'12', 15," becomes "12,15". Blank items are skipped, and a
    ''' non-numeric item raises ArgumentException, which the catch rewraps.
    ''' </summary>
    Public Function UpdateRequestAsCollected(ByVal pCollectionBatchId As Integer, ByVal mRequestNoList As String, ByVal pAgentCode As Integer, ByVal pCurrencyCode As String) As Boolean
        Try
            Dim mSafeList As New List(Of String)
            For Each mItem As String In If(mRequestNoList, "").Split(","c)
                mItem = mItem.Trim.Trim("'"c).Trim
                If mItem.Length = 0 Then Continue For
                Dim mValue As Long
                If Not Long.TryParse(mItem, mValue) Then Throw New ArgumentException("Invalid request number list.", "mRequestNoList")
                mSafeList.Add(mValue.ToString)
            Next
            Dim SQL As String
            ' Only authorised rows still at Status 0 change, so a request already collected keeps
            ' its first CollectionBatchId.
            SQL = "Update CMSRequestMapping Set Status=1,CollectionBatchId=" & pCollectionBatchId & " where RequestNo in (" & _
                        String.Join(",", mSafeList) & ") and Authorised=1 and " & GetIsNullForSQL() & "(Status,0)=0"
            ' True means at least one row moved to Status 1.
            Return ExecuteQuery(SQL, True, 180) > 0
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "UpdateRequestAsCollected", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Builds SMS and email alert rows for each authorised, non-rejected request of a batch and
    ''' saves them together through dAlerts. blnCustAlert adds a customer alert naming the agent.
    ''' blnAgentAlert adds an agent alert saying what to collect and from whom. A candidate row is
    ''' kept only if at least one channel is usable.
    ''' </summary>
    Public Function GenerateAlerts(ByVal pBatchId As Integer, ByVal pWorkingDate As Date, ByVal pNode As Integer, ByVal pOpr As Integer, ByVal blnCustAlert As Boolean, ByVal blnAgentAlert As Boolean) As Boolean
        Try
            Dim dr As DataRow, dt As DataTable, dtAlerts As DataTable
            Dim strSQL As String, mBankShortName As String, i As Integer
            strSQL = "Select R.Code,R.CustId,R.AcNo,R.WorkingDate as ReqRecDate,R.RefNo as CurrencyCode," & _
                        "R.DDFavouring as Remarks,R.DDAmount as RequestAmount, Cu.Name, " & _
                        "cu.ResAddress1,cu.ResAddress2,cu.ResAddress3,cu.ResCity,cu.ResPhone1,cu.CellPhone,cu.cellprovider1,cu.cellno1,cu.EmailID, " & _
                        " CuA.Name as AgentName,CuA.cellprovider1 as AgentCellProvider,CuA.CellNo1 as AgentCellNo,CuA.EmailId as AgentEmail " & _
                        " from RequestQueue R, Customer cu, CMSRequestMapping M, Customer cuA,CMSCollAgentMst A " & _
                        " where  M.RequestNo=R.Code and M.CMSAgentCode=A.CollectionAgentCode and A.CustomerNumber=cuA.Code " & _
                        " and R.CustID=cu.Code and R.RequestID=" & EnumUserTransactions.RecurringDepositMapping & _
                        " and M.Authorised=1 and " & GetIsNullForSQL() & "(M.Status,0)<>9 and M.Batchid = " & pBatchId & " Order by R.Code"
            dt = OpenDataTable(strSQL, "", True)
            If dt.Rows.Count > 0 Then
                ' Email subjects use the AlertBankShortName setting, falling back to BankShortName
                ' when that setting is missing or empty.
                If Not IsNothing(System.Configuration.ConfigurationManager.AppSettings("AlertBankShortName")) AndAlso System.Configuration.ConfigurationManager.AppSettings("AlertBankShortName").ToString.Length > 0 Then
                    mBankShortName = System.Configuration.ConfigurationManager.AppSettings.Item("AlertBankShortName")
                Else
                    mBankShortName = System.Configuration.ConfigurationManager.AppSettings.Item("BankShortName")
                End If
                Dim dAlerts As New dAlerts
                ' The table returned by dAlerts.GetRecord gives the columns for NewRow. Rows are
                ' only added in the loop, and the table is saved once after it.
                dtAlerts = dAlerts.GetRecord(-1, Nothing, Nothing)
                For i = 0 To dt.Rows.Count - 1
                    If blnCustAlert Then
                        dr = dtAlerts.NewRow
                        dr!AcNo = dt.Rows(i)!AcNo
                        dr!CustomerNumber = dt.Rows(i)!CustId
                        dr!MobileNumber = dt.Rows(i)!cellno1
                        dr!Message = "Your Cash Deposit Request For Account " & dt.Rows(i)!AcNo & ", Ref No " & dt.Rows(i)!Code & " is Assigned to Agent " & dt.Rows(i)!AgentName
                        ' Val gives 0 for empty or non-numeric text, so the agent number is
                        ' appended only when it reads as a nonzero number.
                        If Val(dt.Rows(i)!AgentCellNo.ToString) <> 0 Then
                            dr!Message &= ", Agent Mobile Number is " & dt.Rows(i)!AgentCellNo
                        End If
                        dr!MobileAlert = 1
                        dr!Priority = 1
                        dr!ProviderID = dt.Rows(i)!cellprovider1
                        dr!EntryDate = pWorkingDate
                        dr!NodeID = pNode
                        dr!UserID = pOpr
                        dr!AlertType = EnumClass.AlertType.InwardRequestByCMS

                        ' An empty address or a bare "@" turns email off. Otherwise the address is
                        ' set, along with a subject carrying the account and bank name.
                        If dt.Rows(i)!EmailID.ToString.Trim.Length = 0 Or dt.Rows(i)!EmailID.ToString.Trim = "@" Then
                            dr.Item("EmailAlert") = 0
                        Else
                            dr!Email = dt.Rows(i)!EmailID.ToString.Trim
                            dr!EmailAlert = 1
                            dr!EmailSubject = "Cash Deposit For Account " & dt.Rows(i)!AcNo & " " & mBankShortName
                        End If
                        ' Mobile delivery needs both a number and a provider that read as nonzero,
                        ' so either one failing switches off the MobileAlert set to 1 above.
                        If Val(dt.Rows(i)!cellno1.ToString) = 0 OrElse Val(dt.Rows(i)!cellprovider1.ToString) = 0 Then
                            dr!MobileAlert = 0
                        End If
                        ' Drops the row when neither channel is on, for example a customer with no
                        ' cell number and email "@".
                        If Not (dr!MobileAlert = 0 AndAlso dr!EmailAlert = 0) Then
                            dtAlerts.Rows.Add(dr)
                        End If
                    End If
                    If blnAgentAlert Then
                        dr = dtAlerts.NewRow
                        dr!AcNo = dt.Rows(i)!AcNo
                        dr!CustomerNumber = dt.Rows(i)!CustId
                        dr!MobileNumber = dt.Rows(i)!AgentCellNo
                        ' For example, with CurrencyCode "USD" and RequestAmount 500 the message
                        ' starts "Please Collect USD 500 For Account ...", followed by the
                        ' customer's name.
                        dr!Message = "Please Collect " & dt.Rows(i)!CurrencyCode & " " & dt.Rows(i)!RequestAmount & " For Account " & _
                             dt.Rows(i)!AcNo & ", Ref No " & dt.Rows(i)!Code & " From " & dt.Rows(i)!Name
                        ' Each address and phone part is appended after a comma only when it is
                        ' neither blank nor "0", with its own outer commas stripped. For example,
                        ' ResAddress1 ",12 Main St," adds ",12 Main St".
                        If (dt.Rows(i)!ResAddress1.ToString.Trim <> "") And (dt.Rows(i)!ResAddress1.ToString.Trim <> "0") Then
                            dr!Message = dr!Message & "," & dt.Rows(i)!ResAddress1.ToString.Trim.Trim(","c).Trim
                        End If
                        If (dt.Rows(i)!ResAddress2.ToString.Trim <> "") And (dt.Rows(i)!ResAddress2.ToString.Trim <> "0") Then
                            dr!Message = dr!Message & "," & dt.Rows(i)!ResAddress2.ToString.Trim.Trim(","c).Trim
                        End If
                        If (dt.Rows(i)!ResAddress3.ToString.Trim <> "") And (dt.Rows(i)!ResAddress3.ToString.Trim <> "0") Then
                            dr!Message = dr!Message & "," & dt.Rows(i)!ResAddress3.ToString.Trim.Trim(","c).Trim
                        End If
                        If (dt.Rows(i)!ResCity.ToString.Trim <> "") And (dt.Rows(i)!ResCity.ToString.Trim <> "0") Then
                            dr!Message = dr!Message & "," & dt.Rows(i)!ResCity.ToString.Trim.Trim(","c).Trim
                        End If
                        If (dt.Rows(i)!cellno1.ToString.Trim <> "") And (dt.Rows(i)!cellno1.ToString.Trim <> "0") Then
                            dr!Message = dr!Message & "," & dt.Rows(i)!cellno1.ToString.Trim.Trim(","c).Trim
                        End If
                        If (dt.Rows(i)!CellPhone.ToString.Trim <> "") And (dt.Rows(i)!CellPhone.ToString.Trim <> "0") Then
                            dr!Message = dr!Message & "," & dt.Rows(i)!CellPhone.ToString.Trim.Trim(","c).Trim
                        End If
                        If (dt.Rows(i)!ResPhone1.ToString.Trim <> "") And (dt.Rows(i)!ResPhone1.ToString.Trim <> "0") Then
                            dr!Message = dr!Message & "," & dt.Rows(i)!ResPhone1.ToString.Trim.Trim(","c).Trim
                        End If
                        ' Trims any stray outer commas or spaces left on the assembled message.
                        dr!Message = dr!Message.ToString.Trim.Trim(","c).Trim
                        dr!MobileAlert = 1
                        dr!Priority = 1
                        dr!ProviderID = dt.Rows(i)!AgentCellProvider
                        dr!EntryDate = pWorkingDate
                        dr!NodeID = pNode
                        dr!UserID = pOpr
                        dr!AlertType = EnumClass.AlertType.InwardRequestByCMS
                        ' Uses the same email rule as the customer alert, but with the agent's
                        ' address and a collection subject.
                        If dt.Rows(i)!AgentEmail.ToString.Trim.Length = 0 Or dt.Rows(i)!AgentEmail.ToString.Trim = "@" Then
                            dr.Item("EmailAlert") = 0
                        Else
                            dr.Item("Email") = dt.Rows(i)!AgentEmail.ToString.Trim
                            dr.Item("EmailAlert") = 1
                            dr.Item("EmailSubject") = "Cash Collection For Account " & dt.Rows(i)!AcNo & " " & mBankShortName
                        End If
                        ' The agent's mobile channel depends on the agent's own number and
                        ' provider, not the customer's.
                        If Val(dt.Rows(i)!AgentCellNo.ToString) = 0 OrElse Val(dt.Rows(i)!AgentCellProvider.ToString) = 0 Then
                            dr!MobileAlert = 0
                        End If
                        If Not (dr!MobileAlert = 0 AndAlso dr!EmailAlert = 0) Then
                            dtAlerts.Rows.Add(dr)
                        End If
                    End If
                Next
                ' Runs once after the loop, even when both alert flags were off and no row was
                ' added.
                dAlerts.InsertUpdateRecord(dtAlerts)
            End If
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GenerateAlerts", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists recurring-deposit requests whose working date falls between the two dates, both ends
    ''' included, for the view chosen by pViewType. View 0 shows all such requests with any mapping
    ''' and agent. View 1 shows requests in no live mapping, with the mapping columns returned as
    ''' null so every view has the same columns. View 2 shows mapped rows at Status 0, and view 3
    ''' shows collected rows (Status 1). The dates are formatted by GetDateStringForSQL and quoted.
    ''' </summary>
    Public Function GetListForView(ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pViewType As Short) As DataTable
        Try
            Dim SQL As String
            If pViewType = 0 Then
                ' The outer joins keep requests with no mapping. A request mapped more than once,
                ' such as rejected and then remapped, appears once per mapping row.
                SQL = "Select R.Code,R.CustId, R.AcNo, AC.Name,R.WorkingDate as ReqRecDate,R.RefNo as CurrencyCode, R.RequestId, R.DDAmount, M.CMSAgentCode,M.RequestNo,M.Status,CuA.Name as AgentName " & _
                    " From Accounts AC, RequestQueue R left outer join CMSRequestMapping M on R.Code=M.RequestNo left outer join CMSCollAgentMst AM on M.CMSAgentCode=AM.CollectionAgentCode left outer join Customer CuA on AM.CustomerNumber=CuA.Code " & _
                         " where Ac.AcNo=R.AcNo and R.RequestID=" & EnumUserTransactions.RecurringDepositMapping & _
                        " and R.WorkingDate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'"
            ElseIf pViewType = 1 Then
                SQL = "Select R.Code,R.CustId, R.AcNo, AC.Name,R.WorkingDate as ReqRecDate,R.RefNo as CurrencyCode, R.RequestId, R.DDAmount, null as CMSAgentCode,null as RequestNo,null as Status,null as AgentName " & _
                    " From Accounts AC, RequestQueue R " & _
                         " where Ac.AcNo=R.AcNo and R.RequestID=" & EnumUserTransactions.RecurringDepositMapping & " and R.Code not in (Select RequestNo from CMSRequestMapping Where " & GetIsNullForSQL() & "(Status,0)<>9)" & _
                        " and R.WorkingDate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'"
            ElseIf pViewType = 2 Then
                ' The inner join to the mapping keeps only mapped requests, and Status 0 covers
                ' both authorised and unauthorised rows.
                SQL = "Select R.Code,R.CustId, R.AcNo, AC.Name,R.WorkingDate as ReqRecDate,R.RefNo as CurrencyCode, R.RequestId, R.DDAmount, M.CMSAgentCode,M.RequestNo,M.Status,CuA.Name as AgentName " & _
                    " From Accounts AC, RequestQueue R, CMSRequestMapping M left outer join CMSCollAgentMst AM on M.CMSAgentCode=AM.CollectionAgentCode left outer join Customer CuA on AM.CustomerNumber=CuA.Code " & _
                         " where Ac.AcNo=R.AcNo and R.Code=M.RequestNo and " & GetIsNullForSQL() & "(M.Status,0)=0 and R.RequestID=" & EnumUserTransactions.RecurringDepositMapping & _
                        " and R.WorkingDate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'"
            ElseIf pViewType = 3 Then
                SQL = "Select R.Code,R.CustId, R.AcNo, AC.Name,R.WorkingDate as ReqRecDate,R.RefNo as CurrencyCode, R.RequestId, R.DDAmount, M.CMSAgentCode,M.RequestNo,M.Status,CuA.Name as AgentName " & _
                    " From Accounts AC, RequestQueue R, CMSRequestMapping M left outer join CMSCollAgentMst AM on M.CMSAgentCode=AM.CollectionAgentCode left outer join Customer CuA on AM.CustomerNumber=CuA.Code " & _
                         " where Ac.AcNo=R.AcNo and R.Code=M.RequestNo and " & GetIsNullForSQL() & "(M.Status,0)=1 and R.RequestID=" & EnumUserTransactions.RecurringDepositMapping & _
                        " and R.WorkingDate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "'"
            End If
            Return OpenDataTable(SQL, "", True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetListForView", gModuleName, True)
        End Try
    End Function
End Class
