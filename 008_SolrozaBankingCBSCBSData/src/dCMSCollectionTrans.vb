' Manages collection vouchers in CMSCollectionTrans, each tied to a batch header in
' CMSDailyCollection by BatchID and grouped by TrnType. Reads skip vouchers with status 9, and
' InsertUpdateRecord gives new vouchers Auto keys before saving. PassRejectBatch authorises all
' vouchers of one batch and type together and then calls UpdateStatusForBatch to set the matching
' per-type status column on the header. GetUnAuthorisedEntryList reads those header columns back,
' one row per batch and type whose status is 1. UpdateUserID rewrites the operator on vouchers and
' Occ rows through a parameter list built by GetInListCommand.
Imports System.Data
Imports System.Data.Common

Public Class dCMSCollectionTrans
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Private Const TableName As String = "CMSCollectionTrans"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCMSCollectionTrans"


    ''' <summary>
    ''' Rows with status 9 are excluded, so a removed voucher reads the same as a missing one.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Long) As DataTable
        Dim rs As DataTable = Nothing

        Try
            Dim sSql As String
            sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE Auto={1} AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            sSql = String.Format(sSql, TableName, pAutoNo)

            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

        Return rs
    End Function

    Public Function GetList(ByVal pBatchID As Long, ByVal pTrnType As Int16, ByVal pBranchCode As Integer) As DataTable
        Dim rs As DataTable = Nothing

        Try
            Dim sSql As String

            ' The join to CMSDailyCollection only restricts by the batch's BranchCode; only
            ' voucher columns (a.*) are returned.
            sSql = "SELECT a.* FROM {0} a,CMSDailyCollection b WHERE a.BatchID=b.BatchID AND a.BatchID={1}" & _
                   " AND a.TrnType={2} AND b.BranchCode={3} AND " & GetIsNullForSQL() & "(a.Status,0) <> 9 "
            sSql = String.Format(sSql, TableName, pBatchID, pTrnType, pBranchCode)

            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

        Return rs
    End Function
    Public Function GetNameList(ByVal pBatchID As Long, ByVal pTrnType As Int16, ByVal pBranchCode As Integer) As DataTable
        Dim rs As DataTable = Nothing

        Try
            Dim sSql As String

            ' Adds the account name; the inner join to Accounts drops any voucher whose Acno has
            ' no account row or whose account has status 9, so this can return fewer rows than
            ' GetList for the same arguments.
            sSql = "SELECT a.*, ac.name FROM {0} a,CMSDailyCollection b ,Accounts ac  WHERE ac.Acno = a.acno and " & GetIsNullForSQL() & "(ac.status,0) <> 9 and  a.BatchID=b.BatchID AND a.BatchID={1}" & _
                   " AND a.TrnType={2} AND b.BranchCode={3} AND " & GetIsNullForSQL() & "(a.Status,0) <> 9 "
            sSql = String.Format(sSql, TableName, pBatchID, pTrnType, pBranchCode)

            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNameList", gModuleName, True)
        End Try

        Return rs
    End Function

    ''' <summary>
    ''' Added rows get consecutive Auto values from a single GetNextAutoNo call on the first added
    ''' row, e.g. 50 with three new rows gives 50, 51 and 52; modified and deleted rows keep their
    ''' keys. Keys are written into the rows before UpdateDataTable so the save carries them.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Dim okay As Boolean = False
        Try
            Dim pAutoNo As Long
            Dim row As DataRow
            For Each row In dt.Rows
                If row.RowState = DataRowState.Added Then
                    If pAutoNo = 0 Then
                        pAutoNo = GetNextAutoNo(TableName, "Auto")
                    End If
                    row("Auto") = pAutoNo
                    pAutoNo += 1
                End If
            Next
            okay = UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

        Return okay
    End Function

    Public Function Delete(ByVal pAutoNo As Long) As Boolean

        Dim okay As Boolean = False
        Try
            Dim sSql As String
            ' Unlike the status-9 marking used by the master classes, this removes the voucher row
            ' outright.
            sSql = "DELETE FROM {0} WHERE Auto= {1}"
            sSql = String.Format(sSql, TableName, pAutoNo)

            ExecuteQuery(sSql, True, 180)

            okay = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", gModuleName, True)
        End Try

        Return okay
    End Function

    ''' <summary>
    ''' Only TrnType 1 to 3 and 9 are acted on; any other type returns True with no row touched.
    ''' PassReject 1 passes (status 0) and any other value rejects (status 9); either way every
    ''' voucher of the batch and type gets Authorised=1 with the authorising user, node and time.
    ''' </summary>
    Public Function PassRejectBatch(ByVal PassReject As Int16, ByVal pBatchID As Int32, ByVal pTrnType As Int16, ByVal pSpr As Integer, ByVal pAuthoNode As Integer, ByVal pAuthoTime As DateTime) As Boolean

        Try
            If Not (pTrnType >= 1 AndAlso pTrnType <= 3) AndAlso pTrnType <> 9 Then
                Return True
            End If

            Dim sSql As String
            Dim lStatus As Int16
            If PassReject = 1 Then
                lStatus = 0
            Else
                lStatus = 9
            End If

            sSql = "UPDATE {0} SET Status=@Status,Spr=@Spr,Authorised=1,AuthoNode=@AuthoNode,AuthoTime=@AuthoTime WHERE BatchID=@BatchID AND TrnType=@TrnType"
            sSql = String.Format(sSql, TableName)
            Dim cmdToExecute As Common.DbCommand = GetDataCommand(sSql)
            Dim pName As String

            pName = "@Status"
            cmdToExecute.Parameters.Add(GetDBParameter(cmdToExecute, pName, System.Data.DbType.Int16, lStatus, ParameterDirection.Input))


            pName = "@Spr"
            cmdToExecute.Parameters.Add(GetDBParameter(cmdToExecute, pName, System.Data.DbType.Int16, pSpr, ParameterDirection.Input))

            pName = "@AuthoNode"
            cmdToExecute.Parameters.Add(GetDBParameter(cmdToExecute, pName, System.Data.DbType.Int16, pAuthoNode, ParameterDirection.Input))


            pName = "@AuthoTime"
            cmdToExecute.Parameters.Add(GetDBParameter(cmdToExecute, pName, System.Data.DbType.DateTime, pAuthoTime, ParameterDirection.Input))

            pName = "@BatchID"
            cmdToExecute.Parameters.Add(GetDBParameter(cmdToExecute, pName, System.Data.DbType.Int32, pBatchID, ParameterDirection.Input))

            pName = "@TrnType"
            cmdToExecute.Parameters.Add(GetDBParameter(cmdToExecute, pName, System.Data.DbType.Int16, pTrnType, ParameterDirection.Input))

            ExecuteCommand(cmdToExecute, False)
            ' Runs after the voucher update; the header's column for this type is set to Postive
            ' on both pass and reject, and that method's True becomes the result.
            Return CBool(UpdateStatusForBatch(pBatchID, pTrnType, CInt(EnumClass.CollTrnStatus.Postive)))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectBatch", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Counts and sums a batch's unauthorised vouchers of one type that are not marked 9, returning
    ''' them through the ByRef arguments. Both are reset to 0 first, so unsupported types and
    ''' batches with no matches report 0 and 0; SUM over no rows is null, which is why the amount is
    ''' copied only when column 1 is not null.
    ''' </summary>
    Public Function GetTotalVouchersAndTotalAmount(ByVal pBatchID As Integer, ByVal pTrnType As Int16, _
                ByRef pNoOfVouchers As Integer, ByRef pTotalAmount As Decimal) As Boolean
        Dim rs As DataTable
        Try
            pNoOfVouchers = 0
            pTotalAmount = 0
            If Not (pTrnType >= 1 AndAlso pTrnType <= 3) AndAlso pTrnType <> 9 Then
                Return True
            End If

            Dim sSql As String = " SELECT Count(*),SUM(Amount) FROM CMSCollectionTrans " & _
                                "  WHERE " & GetIsNullForSQL() & "(Authorised,0)=0 AND " & GetIsNullForSQL() & "(Status,0)<>9 AND BatchID=" & pBatchID & " AND TrnType=" & pTrnType

            rs = OpenDataTable(sSql, "", True)
            If Not rs Is Nothing AndAlso rs.Rows.Count > 0 Then
                pNoOfVouchers = rs.Rows(0)(0)
                If Not rs.Rows(0).IsNull(1) Then
                    pTotalAmount = rs.Rows(0)(1)
                End If
            End If
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalVouchersAndTotalAmount", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Each transaction type has its own status column on the batch header; the update touches only
    ''' that column of the batch row, leaving the other types' statuses as they are.
    ''' </summary>
    Public Function UpdateStatusForBatch(ByVal pBatchId As Integer, ByVal pTrnType As Int16, ByVal pStatus As Int16)
        Dim okay As Boolean = False
        Try
            Dim sFieldName As String
            Select Case pTrnType
                Case EnumClass.CollTrnType.Cash
                    sFieldName = "CashStatus"
                Case EnumClass.CollTrnType.Clearing
                    sFieldName = "ClgStatus"
                Case EnumClass.CollTrnType.Transfer
                    sFieldName = "TrfStatus"
                Case EnumClass.CollTrnType.OCC
                    sFieldName = "OCCStatus"
                Case Else
                    sFieldName = ""
            End Select

            ' With the Clearing type, status 2 and batch 14 this gives UPDATE CMSDailyCollection
            ' SET ClgStatus=2 WHERE BatchID=14.
            Dim sSql As String = "UPDATE CMSDailyCollection SET " & sFieldName & "=" & CInt(pStatus) & " WHERE BatchID=" & pBatchId

            ExecuteQuery(sSql, True, 180)

            okay = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateStatusForBatch", gModuleName, True)
        End Try

        Return okay
    End Function
    ''' <summary>
    ''' Lists each batch and type of the branch whose header has Authorised=1 but whose per-type
    ''' status is still 1, with TrnType 1, 2, 3 and 9 matching the values PassRejectBatch accepts; a
    ''' batch with several pending types appears once per type.
    ''' </summary>
    Public Function GetUnAuthorisedEntryList(ByVal pBranchCode As Integer) As DataTable

        Dim rs As DataTable
        Dim sSql As String = ""

        Try


            ' The inner joins to CMSCollAgentMst, Customer and users leave out any batch whose
            ' agent, the agent's customer or its entry operator has no matching row. UNION also
            ' drops exact duplicate rows, and the final ORDER BY sorts the combined set.
            sSql = " SELECT a.BatchID,a.CashVouchers AS Vouchers,a.CashAmount AS Amount,1 AS TrnType,a.CollAgentCode AS AgentCode,c.Name AS AgentName,'Cash' AS TrnTypeDesc  ,u.alphacode as opr " & _
                    "  FROM CMSDailyCollection a, CMSCollAgentMst b,Customer c ,users u WHERE a.CollAgentCode=b.CollectionAgentCode AND b.CustomerNumber=c.Code  " & _
                    " And u.code = a.EntryOpr And " & GetIsNullForSQL() & "(a.CashStatus, 0) = 1 And " & GetIsNullForSQL() & "(a.Authorised, 0) = 1 And " & _
                    GetIsNullForSQL() & "(a.Status, 0) <> 9 And a.BranchCode = " & pBranchCode & _
                     " UNION " & _
                     " SELECT a.BatchID,a.ClgVouchers AS Vouchers,a.ClgAmount AS Amount,2 AS TrnType,a.CollAgentCode AS AgentCode,c.Name AS AgentName,'Clearing' AS TrnTypeDesc,u.alphacode as opr " & _
                    " FROM CMSDailyCollection a, CMSCollAgentMst b,Customer c ,users u WHERE a.CollAgentCode=b.CollectionAgentCode AND b.CustomerNumber=c.Code  " & _
                    " and u.code =  a.EntryOpr  AND " & GetIsNullForSQL() & "(a.ClgStatus,0)=1 AND " & GetIsNullForSQL() & "(a.Authorised,0)=1 AND " & _
                    GetIsNullForSQL() & "(a.Status,0)<> 9 AND a.BranchCode=" & pBranchCode & _
                    " UNION " & _
                    " SELECT a.BatchID,a.TrfVouchers AS Vouchers,a.TrfAmount AS Amount,3 AS TrnType,a.CollAgentCode AS AgentCode,c.Name AS AgentName,'Transfer' AS TrnTypeDesc ,u.alphacode as opr " & _
                    " FROM CMSDailyCollection a, CMSCollAgentMst b,Customer c ,users u WHERE a.CollAgentCode=b.CollectionAgentCode AND b.CustomerNumber=c.Code  " & _
                    " and u.code =  a.EntryOpr AND " & GetIsNullForSQL() & "(a.TrfStatus,0)=1 AND " & GetIsNullForSQL() & "(a.Authorised,0)=1 AND " & _
                    GetIsNullForSQL() & "(a.Status,0)<> 9 AND a.BranchCode=" & pBranchCode & _
                    " UNION " & _
                    " SELECT a.BatchID,a.OCCVouchers AS Vouchers,a.OCCAmount AS Amount,9 AS TrnType,a.CollAgentCode AS AgentCode,c.Name AS AgentName,'OCC' AS TrnTypeDesc ,u.alphacode as opr  " & _
                     " FROM CMSDailyCollection a, CMSCollAgentMst b,Customer c ,users u WHERE a.CollAgentCode=b.CollectionAgentCode AND b.CustomerNumber=c.Code  " & _
                     " and u.code =  a.EntryOpr AND " & GetIsNullForSQL() & "(a.OCCStatus,0)=1 AND " & GetIsNullForSQL() & "(a.Authorised,0)=1 AND " & _
                     GetIsNullForSQL() & "(a.Status,0)<> 9 AND a.BranchCode=" & pBranchCode & _
                    " ORDER BY BatchID "
            rs = OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedEntryList", gModuleName, True)
        End Try

        GetUnAuthorisedEntryList = rs
    End Function


    ''' <summary>
    ''' pOccno is a comma-separated list; the same list updates CMsCollectionTrans by ChequeNo and
    ''' then Occ by OccNo, each with its own command, and if the first update throws the second is
    ''' not attempted.
    ''' </summary>
    Public Function UpdateUserID(ByVal pOccno As String, ByVal pUserId As Integer) As Boolean

        Dim okay As Boolean = False

        Dim sSql As String
        Try
            sSql = " update CMsCollectionTrans set opr = @UserId  where ChequeNo  in ({0}) "

            ExecuteCommand(GetInListCommand(sSql, pOccno, pUserId), False)

            sSql = " update Occ set operator  = @UserId where OccNo in ({0}) "

            ExecuteCommand(GetInListCommand(sSql, pOccno, pUserId), False)

            okay = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUserID", gModuleName, True)
        End Try

        Return okay
    End Function

    Private Function GetInListCommand(ByVal sSqlFormat As String, ByVal pValues As String, ByVal pUserId As Integer) As Common.DbCommand
        Dim sItems() As String = pValues.Split(","c)
        Dim sNames(sItems.Length - 1) As String
        Dim i As Integer
        For i = 0 To sItems.Length - 1
            sNames(i) = "@Occ" & i
        Next
        Dim cmdToExecute As Common.DbCommand = GetDataCommand(String.Format(sSqlFormat, String.Join(",", sNames)))
        cmdToExecute.Parameters.Add(GetDBParameter(cmdToExecute, "@UserId", System.Data.DbType.Int32, pUserId, ParameterDirection.Input))
        For i = 0 To sItems.Length - 1
            Dim sValue As String = sItems(i).Trim()
            ' Items are trimmed, one pair of enclosing single quotes is stripped and doubled
            ' quotes inside become one, so quoted and bare items give the same value; the length
            ' check keeps a lone ' from counting as both quotes.
            If sValue.Length >= 2 AndAlso sValue.StartsWith("'") AndAlso sValue.EndsWith("'") Then
                sValue = sValue.Substring(1, sValue.Length - 2).Replace("''", "'")
            End If
            cmdToExecute.Parameters.Add(GetDBParameter(cmdToExecute, sNames(i), System.Data.DbType.String, sValue, ParameterDirection.Input))
        Next
        Return cmdToExecute
    End Function
End Class
