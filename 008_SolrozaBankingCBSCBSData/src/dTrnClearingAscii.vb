' Manages TRNCLEARINGASCII rows grouped by branch and batch. It loads a batch or one entry,
' numbers new rows, lists valid, invalid and awaiting-authorisation entries, and builds a report
' set. GetNextBatchId issues batch ids per branch, and InsertUpdateRecord fills each added row's
' BatchSrNo from the highest existing serial in that branch and batch. The valid and authorisation
' lists share one filter: Status not 9, InValid 0 and Authorised 0, with NULL counted as 0.
Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.CBSFunctions


Public Class dTrnClearingAscii
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnClearingAscii"
    Protected Const TableName As String = "TRNCLEARINGASCII"

    'To get the Za List of Cheques
    Function GetRecord(ByVal lgBranchId As Integer, ByVal lgBatchId As Integer, ByVal lgBatchSrNo As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' A blank sQuery is replaced by the branch, batch and serial query, and because the
            ' parameter is ByRef the built text is handed back to the caller. Any other text is
            ' run unchanged.
            If sQuery.Trim = "" Then
                sQuery = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM TRNCLEARINGASCII WHERE BranchCode=" & _
                lgBranchId & " AND BatchId=" & lgBatchId & " AND BatchSrNo=" & lgBatchSrNo
            Else
                sQuery = sQuery
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetRecord", gModuleName, True)
        End Try

    End Function
    Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim blnSaved As Boolean
        Dim rsRows As DataRow
        Dim dictNextSrNo As New System.Collections.Generic.Dictionary(Of String, Integer)
        Try
            For Each rsRows In rs.Rows
                If rsRows.RowState = DataRowState.Added Then
                    ' Each added row's serial is keyed by "BranchCode|BatchID", for example
                    ' "3|12", with one dictionary shared over the whole loop. The lambda asks the
                    ' database for that batch's next serial through GetNextBatchSrNo.
                    rsRows("BatchSrNo") = NextNumberInSave(dictNextSrNo, CInt(rsRows("BranchCode")) & "|" & CInt(rsRows("BatchID")), Function() GetNextBatchSrNo(CInt(rsRows("BranchCode")), CInt(rsRows("BatchID"))))
                End If
            Next
            ' Serials are set on the rows before this single update writes every pending insert
            ' and change.
            blnSaved = UpdateDataTable(rs, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "InsertUpdateRecord", gModuleName, True)
        End Try
        InsertUpdateRecord = blnSaved
    End Function
    'To generate the seq. no for the Seq. details
    Private Function GetNextBatchSrNo(ByVal lgBranchId As Integer, ByVal lgBatchNo As Integer) As Integer
        Try
            Dim rs As DataTable
            Dim sSql As String = ""
            ' MAX is taken without a NULL guard, so for a batch with no rows MAX+1 is NULL and the
            ' IIf below yields 1. With serials up to 4 the result is 5.
            sSql = "SELECT MAX(BatchSrNo)+ 1 as NewValue FROM TRNCLEARINGASCII WHERE BranchCode = " & lgBranchId & " AND " & _
            "BatchID=" & lgBatchNo
            rs = OpenDataTable(sSql, TableName, True)

            If rs.Rows.Count > 0 Then
                GetNextBatchSrNo = CInt(IIf(IsDBNull(rs.Rows(0)(0)), 1, rs.Rows(0)(0)))
            Else
                rs = Nothing
            End If

        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetNextBatchSrNo", gModuleName, True)
        End Try
    End Function
    'To generate the seq. no for the Batch details
    Function GetNextBatchId(ByVal lgBranchId As Integer) As Integer
        Try
            Dim rs As New DataTable
            Dim sSql As String = ""
            ' Here the NULL guard is in the SQL, so a branch with no batches gives 0+1 = 1, and
            ' one whose highest BatchID is 7 gives 8.
            sSql = "SELECT " & GetIsNullForSQL() & "(MAX(BatchID),0)+ 1 as NewValue FROM TRNCLEARINGASCII WHERE BranchCode = " & lgBranchId
            rs = OpenDataTable(sSql, TableName, True)
            If rs.Rows.Count > 0 Then
                GetNextBatchId = CInt(IIf(IsDBNull(rs.Rows(0)(0)), 1, rs.Rows(0)(0)))
            Else
                rs = Nothing
            End If

        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetNextBatchId", gModuleName, True)
        End Try
    End Function

    Function GetValidListByBatchId(ByVal lgBranchId As Integer, ByVal lgBatchId As Integer) As DataTable
        Try
            Dim sSql As String = ""
            ' Returns the batch's still-open entries in serial order. Status, InValid and
            ' Authorised are wrapped in the NULL function, so unset columns count as 0 and pass
            ' the filter.
            sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM TRNCLEARINGASCII WHERE BranchCode=" & _
            lgBranchId & " AND BatchId=" & lgBatchId & " AND " & GetIsNullForSQL() & "(Status,0)<>9 AND " & _
            GetIsNullForSQL() & "(InValid,0)=0 AND " & GetIsNullForSQL() & "(Authorised,0)=0 ORDER BY BatchSrNo"
            GetValidListByBatchId = OpenDataTable(sSql, TableName, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetValidListByBatchId", gModuleName, True)
        End Try
    End Function

    Function GetInValidListByBatchId(ByVal lgBranchId As Integer, ByVal lgBatchId As Integer) As DataTable
        Try
            Dim sSql As String = ""
            ' Only rows with InValid exactly 1 are listed; a NULL InValid does not match, unlike
            ' the 0 test in the valid list.
            sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM TRNCLEARINGASCII WHERE BranchCode=" & _
            lgBranchId & " AND BatchId=" & lgBatchId & " AND InValid=1 ORDER BY BatchSrNo"
            GetInValidListByBatchId = OpenDataTable(sSql, TableName, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetInValidListByBatchId", gModuleName, True)
        End Try
    End Function

    'To get the Za List of Cheques for authorisation
    Function GetListForAuthorisation(ByVal lgBranchId As Integer) As DataTable
        Try
            Dim sSql As String = ""
            ' Gives one row per BatchId in the branch, with the count of open entries and their
            ' summed Amount, using the same open-entry filter as GetValidListByBatchId.
            sSql = "SELECT BatchId,COUNT(*) As TotalRcds,SUM(Amount) AS TotalAmt FROM TRNCLEARINGASCII WHERE " & _
            GetIsNullForSQL() & "(Authorised,0)=0 AND " & GetIsNullForSQL() & "(Status,0)<>9 And " & _
            GetIsNullForSQL() & "(Invalid,0)=0 AND " & "BranchCode=" & lgBranchId & " GROUP BY BatchId"
            GetListForAuthorisation = OpenDataTable(sSql, TableName, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function
    Function BuildRsForAsciiRpt(ByVal pBranchId As Integer, ByVal pFClgType As Short, ByVal pTClgType As Short, ByVal pFClgDate As Date, ByVal pTClgDate As Date) As DataTable
        Try
            Dim sQuery As String = ""
            ' Joins each entry to its account and branch, and looks up bank and branch names
            ' within the branch's CityCode. Both the date range and the clearing-type range
            ' include their ends because of BETWEEN. Rows are ordered by Invalid, so entries with
            ' the lower flag come first.
            sQuery = "Select T.*,A.Name,(Select ReasonHead From ReturnReason Where Code=T.ReturnReason) as ReasonHead, " & _
                    "(Select Name From ClearingBanks Where Code=T.ClgBankCode And CityCode=B.CityCode) as BNKName, " & _
                    "(Select Cbr.Name From ClearingBranches Cbr,ClearingBanks Cbk Where Cbr.Code=T.ClgBranchCode And Cbr.CityCode=B.CityCode And Cbr.BankCode=Cbk.Code And Cbr.CityCode=Cbk.CityCode And Cbr.BankCode=T.ClgBankCode) as BrName " & _
                    "From TrnClearingAscii T,Accounts A,BranchMaster B Where " & _
                    "A.Acno=T.Acno And T.TrnDate Between '" & GetDateStringForSQL(pFClgDate, False) & "' And '" & GetDateStringForSQL(pTClgDate, False) & "' " & _
                    " And T.Branchcode =" & pBranchId & " And T.Clgtype Between " & pFClgType & " And " & pTClgType & " And T.BranchCode = B.Code Order by T.Invalid"
            Return OpenDataTable(sQuery, TableName, True)

        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "BuildRsForAsciiRpt", gModuleName, True)
        End Try

    End Function

End Class
