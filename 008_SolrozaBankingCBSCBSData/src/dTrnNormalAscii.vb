' Stores imported transaction rows grouped by branch, batch and primary account, and serves them
' to the entry and authorisation steps. GetNextBatchId and GetNextBatchSrNo derive new keys as the
' stored maximum plus one, and InsertUpdateRecord applies the serial number to newly added rows
' before saving. The list methods share the same filters: Status 9 rows and authorised rows are
' left out, and NULL flags count as 0 through the ISNULL wrapper. The rows are then split by the
' InValid flag into valid and invalid sets. The *ForAutho queries summarise a batch's CrDr=3 rows
' as a count and total, and GetRecordsForUpdationDuringAutho returns the detail rows the
' authorisation step updates.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Public Class dTrnNormalAscii
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnNormalAscii"
    Protected Const TableName As String = "TRNNORMALASCII"
    Public Function GetRecord(ByVal lgBranchId As Integer, ByVal lgBatchId As Integer, ByVal dblPrimaryAcno As Double, ByVal lgBatchSrNo As Integer, Optional ByVal sQuery As String = "") As DataTable
        Dim dtTemp As DataTable
        Try
            ' When the caller passes its own query, it is run as given and the four key arguments
            ' are ignored. Otherwise the row is looked up by branch, batch, primary account and
            ' serial number.
            If sQuery = "" Then
                sQuery = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM TRNNORMALASCII " & _
                                               "WHERE BranchCode=" & lgBranchId & _
                                               " AND BatchId=" & lgBatchId & _
                                               " AND PrimaryAcno=" & dblPrimaryAcno & _
                                               " AND BatchSrNo=" & lgBatchSrNo
            Else
                sQuery = sQuery
            End If
            dtTemp = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return dtTemp
    End Function
    ''' <summary>
    ''' Only rows in the Added state get a new BatchSrNo; modified rows keep theirs. The dictionary
    ''' exists only for this call and is keyed by branch, batch and primary account joined with "|".
    ''' GetNextBatchSrNo is passed in as the database source for each key's number.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim dRow As DataRow
            Dim dictNextSrNo As New System.Collections.Generic.Dictionary(Of String, Integer)
            For Each dRow In rs.Rows
                If dRow.RowState = DataRowState.Added Then
                    dRow("BatchSrNo") = NextNumberInSave(dictNextSrNo, dRow("BranchCode") & "|" & dRow("BatchID") & "|" & dRow("PrimaryAcNo"), Function() GetNextBatchSrNo(dRow("BranchCode"), dRow("BatchID"), dRow("PrimaryAcNo")))
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Private Function GetNextBatchSrNo(ByVal lgBranchId As Integer, ByVal lgBatchNo As Integer, ByVal dblPrimaryAcno As Double) As Integer
        Try
            Dim sQuery As String
            Dim dt As DataTable
            sQuery = ""
            ' MAX over no matching rows is NULL, so a new batch starts at 1. For example, existing
            ' serial numbers 1, 2 and 5 give 6. Gaps are not reused.
            sQuery = "SELECT MAX(BatchSrNo)+ 1 as NewValue FROM TRNNORMALASCII WHERE BranchCode = " & lgBranchId & " AND BatchID = " & lgBatchNo & " AND PrimaryAcno=" & dblPrimaryAcno
            dt = OpenDataTable(sQuery, TableName)
            If dt.Rows.Count <> 0 Then
                Return IIf(IsDBNull(dt.Rows(0).Item(0)), 1, dt.Rows(0).Item(0))
            End If
            Return 1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchSrNo", gModuleName)
        End Try
    End Function
    Public Function GetNextBatchId(ByVal lgBranchId As Integer, ByVal dblPrimaryAcno As Double) As Integer
        Try
            Dim sQuery As String
            Dim dt As DataTable
            sQuery = ""
            ' Batch numbers are counted separately for each branch and primary account pair. The
            ' first batch for a pair gets 1.
            sQuery = "SELECT MAX(BatchID)+ 1 as NewValue FROM TRNNORMALASCII WHERE BranchCode = " & lgBranchId & " AND PrimaryAcno=" & dblPrimaryAcno
            dt = OpenDataTable(sQuery, TableName)
            If dt.Rows.Count <> 0 Then
                Return IIf(IsDBNull(dt.Rows(0).Item(0)), 1, dt.Rows(0).Item(0))
            End If
            Return 1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchId", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns rows that can still be processed: not Status 9, not invalid and not authorised, in
    ''' serial-number order.
    ''' </summary>
    Public Function GetValidListByBatchId(ByVal lgBranchId As Integer, ByVal lgBatchId As Integer, ByVal dblPrimaryAcno As Double) As DataTable
        Dim dtTemp As DataTable
        Dim sQuery As String
        Try
            sQuery = ""
            sQuery = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM TRNNORMALASCII " & _
                                               "WHERE BranchCode=" & lgBranchId & _
                                               " AND BatchId=" & lgBatchId & _
                                               " AND PrimaryAcno=" & dblPrimaryAcno & _
                                               " AND " & GetIsNullForSQL() & "(Status,0)<>9 AND " & GetIsNullForSQL() & "(InValid,0)=0 AND " & GetIsNullForSQL() & "(Authorised,0)=0 ORDER BY BatchSrNo"
            dtTemp = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidListByBatchId", gModuleName)
        End Try
        Return dtTemp
    End Function
    Public Function GetInValidListByBatchId(ByVal lgBranchId As Integer, ByVal lgBatchId As Integer, ByVal dblPrimaryAcno As Double) As DataTable
        Dim dtTemp As DataTable
        Dim sQuery As String
        Try
            ' Unlike the valid list, this query does not filter on Status or Authorised, so
            ' invalid rows show up even after those change.
            sQuery = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM TRNNORMALASCII " & _
                                               "WHERE BranchCode=" & lgBranchId & _
                                               " AND BatchId=" & lgBatchId & _
                                               " AND PrimaryAcno=" & dblPrimaryAcno & _
                                               " AND " & GetIsNullForSQL() & "(InValid,0)=1 ORDER BY BatchSrNo"
            dtTemp = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInValidListByBatchId", gModuleName)
        End Try
        Return dtTemp
    End Function
    Public Function GetListBySpecificBatchIds(ByVal lgBranchId As Integer, ByVal lgBatchId As Integer, ByVal dblPrimaryAcno As Double, ByVal strBatchNos As String) As DataTable
        Dim dtTemp As DataTable
        Dim sQuery As String
        Try
            Dim sBatchNos As String = ""
            ' Keeps only digits, commas and spaces in the serial number list before it is placed
            ' inside IN (...). For example, "3,5;7" becomes "3,57". A Nothing argument leaves the
            ' list empty.
            If strBatchNos IsNot Nothing Then
                sBatchNos = New String(strBatchNos.Where(Function(ch) Char.IsDigit(ch) OrElse ch = ","c OrElse ch = " "c).ToArray())
            End If
            sQuery = ""
            sQuery = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM TRNNORMALASCII " & _
                                               "WHERE BranchCode=" & lgBranchId & _
                                               " AND BatchID=" & lgBatchId & _
                                               " AND BatchSrNo IN (" & sBatchNos & ") AND PrimaryAcno=" & dblPrimaryAcno & _
                                               " AND " & GetIsNullForSQL() & "(Status,0)<>9 AND " & GetIsNullForSQL() & "(Authorised,0)=0 ORDER BY BatchSrNo"
            dtTemp = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return dtTemp
    End Function
    Public Function GetListForAuthorisation(ByVal lgBranchId As Integer) As DataTable
        Dim dt As DataTable
        Dim sQuery As String
        Try
            sQuery = ""
            ' Gives one line per unauthorised batch and primary account, with its name, row count
            ' and summed amount. The ISNULL around SUM turns an all-NULL amount into 0.
            sQuery = "SELECT T.BatchID,A.Acno,A.Name,COUNT(*) As TotRcds," & GetIsNullForSQL() & "(SUM(T.Amount),0) AS TotalAmt " & _
                     "FROM TrnNormalAscii T,Accounts A " & _
                     "WHERE T.BranchCode=" & lgBranchId & _
                     " AND " & GetIsNullForSQL() & "(T.Authorised,0)=0 AND " & GetIsNullForSQL() & "(T.Status,0)<>9 AND T.PrimaryAcno=A.Acno " & _
                     " GROUP BY T.BatchID,A.Acno,A.Name"
            dt = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        End Try
        Return dt
    End Function
    Public Function GetInValidListForAutho(ByVal lgBranchCode As Integer, ByVal lgBatchId As Integer, ByVal dblPrimAcno As Double) As DataTable
        Dim dtTemp As DataTable
        Dim sQuery As String
        Try
            sQuery = ""
            ' Returns at most one row, the count and total of the batch's invalid CrDr=3 rows. No
            ' matching row gives an empty table, not a zero total.
            sQuery = "SELECT T.BatchID,COUNT(*) As TotRcds," & GetIsNullForSQL() & "(SUM(T.Amount),0) AS TotalAmt " & _
                                  "FROM TrnNormalAscii T " & _
                                  "WHERE T.BranchCode=" & lgBranchCode & _
                                  " AND " & GetIsNullForSQL() & "(T.Authorised,0)=0 AND " & GetIsNullForSQL() & "(T.Status,0)<>9 AND T.BatchID=" & lgBatchId & " AND T.PrimaryAcno=" & dblPrimAcno & _
                                  " AND " & GetIsNullForSQL() & "(T.InValid,0)=1 AND T.CrDr=3 GROUP BY T.BatchID"
            dtTemp = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return dtTemp
    End Function
    Public Function GetValidListForAutho(ByVal lgBranchCode As Integer, ByVal lgBatchId As Integer, ByVal dblPrimAcno As Double) As DataTable
        Dim dtTemp As DataTable
        Dim sQuery As String
        Try
            sQuery = ""
            ' The same summary as the invalid query but for InValid NULL or 0, so the two results
            ' together cover every unauthorised, non-Status-9 CrDr=3 row of the batch.
            sQuery = "SELECT T.BatchID,COUNT(*) As TotRcds," & GetIsNullForSQL() & "(SUM(T.Amount),0) AS TotalAmt " & _
                                   "FROM TrnNormalAscii T " & _
                                   "WHERE T.BranchCode=" & lgBranchCode & _
                                   " AND " & GetIsNullForSQL() & "(T.Authorised,0)=0 AND " & GetIsNullForSQL() & "(T.Status,0)<>9 AND T.BatchID=" & lgBatchId & " AND T.PrimaryAcno=" & dblPrimAcno & _
                                   " AND " & GetIsNullForSQL() & "(T.InValid,0)=0 AND T.CrDr=3 GROUP BY T.BatchID"
            dtTemp = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return dtTemp
    End Function
    Public Function GetPrimaryAcRecordForAutho(ByVal lgBranchId As Integer, ByVal dblPrimaryAcno As Double, ByVal lgBatchId As Integer) As DataTable
        Dim dtTemp As DataTable
        Dim sQuery As String
        Try
            sQuery = ""
            ' Unlike the other authorisation queries, this one does not exclude Status 9 rows. It
            ' returns one line per unauthorised batch row with the primary account's number and
            ' name.
            sQuery = "SELECT A.Acno,A.Name,T.Amount FROM TrnNormalAscii T,Accounts A " _
                      & "WHERE T.BatchID =" & lgBatchId _
                      & " And T.BranchCode = " & lgBranchId _
                      & " And PrimaryAcno =" & dblPrimaryAcno _
                      & " AND " & GetIsNullForSQL() & "(T.Authorised,0)=0 AND T.PrimaryAcno=A.Acno"
            dtTemp = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return dtTemp
    End Function
    ''' <summary>
    ''' intValidInd is compared directly with the InValid flag, so 0 selects valid rows and 1
    ''' selects invalid rows.
    ''' </summary>
    Public Function GetRecordsForUpdationDuringAutho(ByVal lgBranchId As Integer, ByVal lgBatchId As Integer, ByVal dblPrimAcno As Double, ByVal intValidInd As Int16, ByVal iCrDrInd As Int16, ByVal blnIsPrimaryAc As Boolean) As DataTable
        Dim dtTemp As DataTable
        Try
            Dim sQuery As String
            Try
                sQuery = ""
                sQuery = "SELECT " & dbHelper.GetFieldNames("TrnNormalAscii") & " " & _
                                       "FROM TrnNormalAscii T " & _
                                       "WHERE T.BranchCode=" & lgBranchId & _
                                       " AND " & GetIsNullForSQL() & "(T.Authorised,0)=0 AND " & GetIsNullForSQL() & "(T.Status,0)<>9 AND T.BatchID=" & lgBatchId & " AND T.PrimaryAcno=" & _
                                       dblPrimAcno & " AND " & GetIsNullForSQL() & "(T.InValid,0) = " & intValidInd
                ' With blnIsPrimaryAc set, only the primary account's own rows (Acno equal to
                ' PrimaryAcno) are returned.
                If blnIsPrimaryAc Then sQuery = sQuery & " AND T.Acno=" & dblPrimAcno
                ' An iCrDrInd of 1 keeps debits and 2 keeps credits; any other value adds no CrDr
                ' filter.
                If iCrDrInd = 1 Then
                    sQuery = sQuery & " AND T.CrDr=" & TransactionNatureEnum.Debit
                ElseIf iCrDrInd = 2 Then
                    sQuery = sQuery & " AND T.CrDr=" & TransactionNatureEnum.Credit
                End If
                sQuery = sQuery & " ORDER BY T.BatchSrNo"
                dtTemp = OpenDataTable(sQuery, TableName)
                Return dtTemp
            Catch ex As Exception
                Throw LANVOVEXError(ex, "GetRecord", gModuleName)
            End Try
        Finally
            ' Return has already taken the table by the time Finally runs, so clearing the local
            ' variable does not change what the caller receives.
            dtTemp = Nothing
        End Try
    End Function
End Class
