' Reads and writes the per-customer document receipt rows in CustomerDocReceived, keyed by
' document code and customer id, and compares them with the CustomerDocument master to show which
' documents a customer still owes. It also lists unauthorised receipts by branch and runs a
' correction workflow. SaveDocumentDetailsBeforeCorrection first snapshots a customer's current
' rows into CustomerDocAuthQueue under a new batch id. PassRejectDocumentDetailsCorrection later
' closes that snapshot, restores it when pAuthoId is 2, authorises the remaining rows and drops
' unreceived ones, so the save must run before the pass or reject for the same customer. Every
' method builds SQL text, runs it through the inherited OpenDataTable, ExecuteQuery or
' UpdateDataTable, and rethrows errors through LANVOVEXError.
Imports System.Web
Imports Solroza.Banking.CBS.Enums

Public Class dCustomerDocReceived
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerDocReceived"

    Private Const TableName As String = "customerDocReceived"

    ''' <summary>
    ''' Matches on both the document code and the customer id; an empty table means the customer has
    ''' no entry for that document.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Int16, ByVal pCustId As Integer) As DataTable
        Try
            Dim sQuery As String = dbHelper.GetSelectQuery(TableName) & " where code = " & pCode & " and CustId=" & pCustId
            GetRecord = OpenDataTable(sQuery, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Pushes the added, changed or deleted rows held in the table through the inherited
    ''' UpdateDataTable and returns its result unchanged.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up a single city by code and inner-joins state and country, so one row carries the
    ''' city, state and country names and codes; a city whose state or country row is absent yields
    ''' an empty table.
    ''' </summary>
    Public Function GetCountry(ByVal pCode As Int32) As DataTable
        Try
            Dim sQuery As String

            sQuery = " select  c.code ,c.Name ," & _
                    "s.Name  as StateName,s.code as statecode , c.PinCode,c.StdCode,co.Descr as countryname,co.code as countryCode " & _
                    "   from cities c, states s ,country co   where(c.state = s.code And s.countryCode = co.code ) and c.Code = " & pCode & "  Order By c.Code "

            GetCountry = OpenDataTable(sQuery, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetReceived(ByVal pCode As Int32, ByVal pCustid As Integer) As DataTable
        Try
            ' CShort narrows the Int32 code; values outside -32768..32767 raise an overflow, which
            ' the Catch rethrows through LANVOVEXError.
            GetReceived = GetRecord(CShort(pCode), pCustid)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetReceived", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Builds a list of active master documents (status 0 or null) for a customer type and country,
    ''' left-joined to the customer's receipts that are live (status 0) and authorised, so a
    ''' received document shows a custid and a pending one shows null.
    ''' </summary>
    Public Function GetPendingDocumentDetails(ByVal pCustNo As Int32, ByVal pCustBaseType As Int16, ByVal pCustCountry As Int16, ByVal blnCategoryWise As Boolean) As DataTable
        Dim sCustTypeStr As String = ""
        Dim sQuery As String
        Try
            ' Base types 1 to 6 each require one type flag column on the master to be 1, with a
            ' null flag counted as 0; any other value adds no type filter, so documents of every
            ' type qualify.
            Select Case pCustBaseType
                Case 1
                    sCustTypeStr = " and " & GetIsNullForSQL() & "(m.Individual,0) = 1 "
                Case 2
                    sCustTypeStr = " and " & GetIsNullForSQL() & "(m.NonResidentCitizen,0) = 1 "
                Case 3
                    sCustTypeStr = " and " & GetIsNullForSQL() & "(m.BusinessHouse,0) = 1 "
                Case 4
                    sCustTypeStr = " and " & GetIsNullForSQL() & "(m.Trust,0) = 1 "
                Case 5
                    sCustTypeStr = " and " & GetIsNullForSQL() & "(m.HighNetWorthIndividual,0) = 1 "
                Case 6
                    sCustTypeStr = " and " & GetIsNullForSQL() & "(m.Society,0) = 1 "
            End Select

            ' A country of 0 or less applies no country filter; for example 5 appends " and
            ' m.Country=5".
            If pCustCountry > 0 Then sCustTypeStr = sCustTypeStr & " and m.Country=" & pCustCountry


            ' Category-wise mode returns received and pending documents together, ordered by
            ' category then code, and leaves out documents whose category is 0 or null.
            If blnCategoryWise Then

                sQuery = "select m.DocumentCategory,m.Code,m.DocumentName,s.custid,s.ReceivedInd,s.status,s.authorised " & _
                    " from CustomerDocument m left outer join CustomerDocReceived s " & _
                        " on s.Custid=" & pCustNo & " and s.code=m.code and " & GetIsNullForSQL() & "(s.Status,0)=0 and " & GetIsNullForSQL() & "(s.Authorised,0)=1 " & _
                        " where " & GetIsNullForSQL() & "(m.status,0) = 0 " & sCustTypeStr & " and " & GetIsNullForSQL() & "(m.DocumentCategory,0) <> 0 order by m.DocumentCategory,m.Code"
                GetPendingDocumentDetails = OpenDataTable(sQuery, TableName)
            Else
                ' The receipt conditions sit in the ON clause so unmatched master rows survive the
                ' join; the "s.custid Is null" test then keeps only documents still pending,
                ' whatever their category.
                sQuery = "select m.Code,m.DocumentName,s.custid,s.ReceivedInd,s.status,s.authorised " & _
                        " from CustomerDocument m left outer join CustomerDocReceived s " & _
                            " on s.Custid=" & pCustNo & " and s.code=m.code and " & GetIsNullForSQL() & "(s.Status,0)=0 and " & GetIsNullForSQL() & "(s.Authorised,0)=1 " & _
                            " where " & GetIsNullForSQL() & "(m.status,0) = 0 " & _
                            " And s.custid Is null " & sCustTypeStr & " order by m.Code"
                GetPendingDocumentDetails = OpenDataTable(sQuery, TableName)
            End If

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetPendingDocumentDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Gives one row per customer of the branch that has at least one receipt with Authorised 0 or
    ''' null. Operator, entry date, node and status are taken as MAX over that customer's rows
    ''' because they can differ per document. The left join to Users keeps rows whose operator has
    ''' no user record.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchCode As Int32) As DataTable
        Try
            Dim sQuery As String

            sQuery = "select s.custid,c.name,max(s.Operator) as Operator,max(u.alphacode) as alphacode,max(s.EntryDate) as EntryDate," & _
                    "max(s.Entrynode) as Entrynode,max(s.Status) as Status " & _
                    " from Customer c, CustomerDocReceived s left outer join Users u " & _
                    " on s.Operator=u.code " & _
                    " where  c.code=s.custid and c.branchcode=" & pBranchCode & " and " & GetIsNullForSQL() & "(s.Authorised,0) = 0 " & _
                    " group by s.custid,c.name order by s.CustId"
            GetListForAuthorisation = OpenDataTable(sQuery, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForAuthorisation", gModuleName)
        End Try
    End Function

#Region "New For Customer Document"
    ''' <summary>
    ''' Returns every receipt row of the customer regardless of status or authorisation.
    ''' </summary>
    Public Function GetCustomerDocumentsReceivedList(ByVal CustCode As Integer) As DataTable
        Dim dt As DataTable
        Try
            dt = New DataTable

            Dim Str As String = "SElect * from customerDocReceived where custId = " & CustCode & ""

            dt = OpenDataTable(Str)

            Return dt
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetCustomerDocumentsReceivedList", gModuleName)
        Finally
            ' Clearing dt here does not affect the caller, who already holds the table reference
            ' returned above.
            dt = Nothing
        End Try
    End Function
#End Region

#Region "BeforeCorrection" 'Added for before and after correction

    ''' <summary>
    ''' Copies the customer's current receipt rows into CustomerDocAuthQueue as the
    ''' before-correction image and stamps them with the correcting operator, node, working date and
    ''' time.
    ''' </summary>
    Public Function SaveDocumentDetailsBeforeCorrection(ByVal pCustId As Long, ByVal pCorrOpr As Int32, ByVal pCorrNode As Int32, ByVal pWorkingDate As Date) As Boolean
        Dim dtFrom As DataTable
        Dim dtTo As DataTable
        Dim dr As DataRow
        Dim drWork As DataRow
        Dim pCorrBatchId As Integer
        Try
            ' The batch id is taken once, so every row copied in this call shares it.
            pCorrBatchId = GetNextAutoNo("CustomerDocAuthQueue", "CorrBatchId")

            ' Drops any earlier snapshot for this customer that is not yet authorised, leaving at
            ' most one pending snapshot; authorised snapshots stay as history.
            ExecuteQuery("Delete From CustomerDocAuthQueue Where CustId=" & pCustId & " and " & GetIsNullForSQL() & "(CorrAuthorised,0)=0")

            dtFrom = OpenDataTable(dbHelper.GetSelectQuery("CustomerDocReceived") & " Where CustId=" & pCustId)
            ' The 1=2 condition returns no rows but supplies the queue's column schema for the new
            ' rows.
            dtTo = OpenDataTable(dbHelper.GetSelectQuery("CustomerDocAuthQueue") & " where 1=2", "CustomerDocAuthQueue")

            For Each drWork In dtFrom.Rows
                dr = dtTo.NewRow
                dtTo.Rows.Add(dr)
                ' Copies only the columns the two tables share by name; the queue-only Corr
                ' columns are filled just below.
                For Each col As DataColumn In dtFrom.Columns
                    If dtTo.Columns.Contains(col.ColumnName) Then
                        dr(col.ColumnName) = drWork(col.ColumnName)
                    End If
                Next
                dr("CorrBatchId") = pCorrBatchId
                dr("CorrOpr") = pCorrOpr
                dr("CorrNode") = pCorrNode
                dr("CorrDate") = pWorkingDate
                dr("CorrTime") = Now
            Next

            ' A customer with no receipt rows inserts nothing, yet the call still returns True
            ' after the earlier pending snapshot has been deleted.
            UpdateDataTable(dtTo)

            Return True
        Catch exp As Exception
            Throw LANVOVEXError(exp, "SaveDocumentDetailsBeforeCorrection", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Closes the pending snapshot taken by SaveDocumentDetailsBeforeCorrection. When pAuthoId is
    ''' 2, it first rebuilds the customer's receipt rows from that snapshot; in both cases it then
    ''' authorises the customer's remaining unauthorised rows and removes those not marked received.
    ''' </summary>
    Public Function PassRejectDocumentDetailsCorrection(ByVal pCustId As Long, ByVal pCorrSpr As Int32, ByVal pCorrAuthNode As Int32, ByVal pWorkingDate As Date, ByVal pAuthoId As EnumClass.TransactionPassRejectEnum) As Boolean
        Dim dtFrom As DataTable
        Dim dtTo As DataTable
        Dim dr As DataRow
        Dim drWork As DataRow
        Dim qUp As String
        Try
            If pAuthoId = 2 Then 'If Correction is Rejected then data in the CUSTOMER DOCUMENT RECEIVED is original data. It should not be changed
                ' Clears the customer's current rows so that the snapshot rows added below replace
                ' them instead of sitting beside them.
                ExecuteQuery("Delete From CustomerDocReceived Where CustId=" & pCustId)
            End If

            ' Returns an empty table that has the CustomerDocReceived schema and collects the
            ' restored rows.
            dtFrom = OpenDataTable(dbHelper.GetSelectQuery("CustomerDocReceived") & " Where 1=2", "CustomerDocReceived")
            ' Selects only the snapshot still awaiting correction authorisation (CorrAuthorised 0
            ' or null).
            dtTo = OpenDataTable(dbHelper.GetSelectQuery("CustomerDocAuthQueue") & " Where CustId=" & pCustId & " and " & GetIsNullForSQL() & "(CorrAuthorised,0)=0" _
                                 , "CustomerDocAuthQueue")

            For Each drWork In dtTo.Rows
                If pAuthoId = 2 Then 'if Correction is Passed then dont change in CustomerDocReceived table
                    dr = dtFrom.NewRow
                    dtFrom.Rows.Add(dr)
                    For Each col As DataColumn In dtTo.Columns
                        If dtFrom.Columns.Contains(col.ColumnName) Then
                            dr(col.ColumnName) = drWork(col.ColumnName)
                        End If
                    Next
                End If
                ' Marks each snapshot row as handled. CorrStatus becomes 0 when pAuthoId is 1 and
                ' 9 for any other value, and each row records the authorising operator, node,
                ' working date and current time.
                drWork("CorrAuthorised") = 1
                If pAuthoId = 1 Then
                    drWork("CorrStatus") = 0
                Else
                    drWork("CorrStatus") = 9
                End If
                drWork("CorrAuthOpr") = pCorrSpr
                drWork("CorrAuthNode") = pCorrAuthNode
                drWork("CorrAuthDate") = pWorkingDate
                drWork("CorrAuthTime") = Now
            Next

            ' Saves the queue first, then the restored rows; when pAuthoId is not 2, dtFrom is
            ' empty and the second save has nothing to write.
            UpdateDataTable(dtTo, True)
            UpdateDataTable(dtFrom, True)

            ' Authorises, with status 0 and the supervisor and node, every row of the customer
            ' whose Authorised is 0 or null. Restored rows keep their snapshot Authorised value,
            ' so they change only if it was 0 or null.
            qUp = "Update CustomerDocReceived set authorised=1,status=0,Supervisor=" & pCorrSpr & ",AuthoNode=" & pCorrAuthNode & ","
            ' The AuthoTime literal depends on the database type. Oracle gets to_Date over
            ' GetDateStringForSQL plus the time with a 'dd-Mon-yyyy HH24:MI:ss' mask; other
            ' databases get a 'dd/MMM/yyyy HH:mm:ss' string. The en-US culture keeps month names
            ' in English whatever the server locale.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                qUp = qUp & "AuthoTime=to_Date('" & GetDateStringForSQL(Now) & " " & TimeOfDay.ToString("HH:mm:ss", New System.Globalization.CultureInfo("en-US")) & "','dd-Mon-yyyy HH24:MI:ss')  where " & GetIsNullForSQL() & "(Authorised,0)=0  and CustId=" & pCustId
            Else
                qUp = qUp & "AuthoTime='" & Now.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US")) & " " & TimeOfDay.ToString("HH:mm:ss", New System.Globalization.CultureInfo("en-US")) & "'  where " & GetIsNullForSQL() & "(Authorised,0)=0  and CustId=" & pCustId
            End If
            ExecuteQuery(qUp)

            ' Rows whose ReceivedInd is 0 or null are removed last, so only documents actually
            ' received remain for the customer.
            qUp = "Delete from CustomerDocReceived Where CustId=" & pCustId & " and " & GetIsNullForSQL() & "(ReceivedInd,0)=0"
            ExecuteQuery(qUp)

            Return True
        Catch exp As Exception
            Throw LANVOVEXError(exp, "PassRejectDocumentDetailsCorrection", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when at least one receipt row of the customer has Authorised 0 or null.
    ''' </summary>
    Public Function IsDocumentDetailsUnAuthorised(ByVal pCustId As Long) As Boolean
        Dim pobjSQLQueryToExecute As String
        Dim objRes As Object = Nothing

        Try

            pobjSQLQueryToExecute = "Select Count(*) From CustomerDocReceived Where CustId=" & pCustId & " and " & _
                GetIsNullForSQL() & "(Authorised,0)=0 "

            objRes = ExecuteScalar(pobjSQLQueryToExecute)

            ' A missing or null scalar counts as 0, so the method then returns False.
            If IsNothing(objRes) OrElse IsDBNull(objRes) Then
                objRes = 0
            End If

            ' objRes is an Object, so this comparison is resolved at run time against the count
            ' the query returned.
            If objRes > 0 Then
                Return True
            Else
                Return False
            End If

        Catch exp As Exception
            Throw LANVOVEXError(exp, "IsDocumentDetailsUnAuthorised", gModuleName)
        Finally
            objRes = Nothing
        End Try
    End Function

#End Region

End Class
