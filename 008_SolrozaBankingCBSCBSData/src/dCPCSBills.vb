' Reads and writes rows of the CPCSBills table through the DataCommon base helpers. GetRecord
' fetches one bill by AutoNo, and InsertUpdateRecord gives new rows their AutoNo keys before
' saving the whole DataTable. The query methods choose bills by their Status and Authorised flags:
' unauthorised entries for a branch, authorised bills with Status 0 for payment, and authorised
' bills with Status 1 for receiving. Every method passes a failure through LANVOVEXError and
' throws the result, so callers get an exception instead of Nothing.
Imports System.Data
Imports System.Data.OracleClient
Public Class dCPCSBills
    Inherits DataCommon
    Const TableName As String = "CPCSBills"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCPCSBills"
#Region " Methods "
    Public Function GetRecord(ByVal pAutoNo As Long) As DataTable
        Dim dtRecord As DataTable = Nothing
        Try
            ' The null wrapper from GetIsNullForSQL treats a missing Status as 0, so only rows
            ' explicitly marked 9 are left out.
            Dim strSQL As String = dbHelper.GetSelectQuery(TableName) & " WHERE AutoNo=" & pAutoNo & " AND " & _
                    GetIsNullForSQL() & "(Status,0) <> 9"
            dtRecord = OpenDataTable(strSQL, TableName, True)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName, True)
        End Try
        Return dtRecord
    End Function
#Region " Insert, Update Methods "
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim lRetVal As Boolean = False
        Try
            Dim lngAutoNo As Long
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' GetNextAutoNo is called only for the first added row, and later added rows
                    ' take the following numbers. For example, if it returns 500, three new rows
                    ' get 500, 501 and 502. Rows in any other state keep their AutoNo.
                    If lngAutoNo = 0 Then
                        lngAutoNo = GetNextAutoNo(TableName, "AutoNo")
                    End If
                    dr.Item("AutoNo") = lngAutoNo
                    lngAutoNo += 1
                End If
            Next
            ' Keys are set before this call, so new rows already carry their AutoNo when the table
            ' is saved.
            lRetVal = UpdateDataTable(dt, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return lRetVal
    End Function
#End Region
#Region "Select CPCS Queries"
    Public Function GetUnAuthoEntryList(ByVal pBranchCode As Integer) As DataTable
        Dim dtUnAuthoRecords As DataTable = Nothing
        Try
            Dim strSQL As String = "SELECT a.AutoNo,a.CPCSAcNo,b.Name AS CPCSAcName,a.ChequeNo,a.ChequeDate,a.BillAmount,c.AlphaCode AS Opr,a.EntryNode AS Node"
            ' The inner join drops bills whose CPCSAcNo has no Accounts row. The left join keeps
            ' bills whose EntryOpr has no Users row, and Opr is then null.
            strSQL &= " FROM CPCSBills a INNER JOIN Accounts b ON a.CPCSAcNo=b.AcNo LEFT OUTER JOIN Users c ON a.EntryOpr=c.Code WHERE a.Status=0 AND a.Authorised=0 AND a.BranchCode=" & pBranchCode
            dtUnAuthoRecords = OpenDataTable(strSQL, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetUnAuthoEntryList", gModuleName, True)
        End Try
        Return dtUnAuthoRecords
    End Function
    Public Function GetBillsForPayment(ByVal CPCSAcNo As Long) As DataTable
        Dim dtUnAuthoRecords As DataTable = Nothing
        Try
            Dim strSQL As String = "SELECT AutoNo,BillNo,BillAmount,ChequeNo,ChequeDate,MarginAmount,PurchaseAmount,EntryDate FROM CPCSBills " & _
                                   " WHERE Status=0 AND Authorised=1 AND CPCSAcNo=" & CPCSAcNo & " ORDER BY ChequeNo"
            dtUnAuthoRecords = OpenDataTable(strSQL, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetBillsForPayment", gModuleName, True)
        End Try
        Return dtUnAuthoRecords
    End Function
    Public Function GetBillsForReceive(ByVal CPCSAcNo As Long) As DataTable
        Dim dtUnAuthoRecords As DataTable = Nothing
        Try
            Dim strSQL As String = "SELECT AutoNo,BillNo,BillAmount,ChequeNo,ChequeDate,MarginAmount,PurchaseAmount,EntryDate FROM CPCSBills " & _
                                   " WHERE Status=1 AND Authorised=1 AND CPCSAcNo=" & CPCSAcNo & " ORDER BY ChequeNo"
            dtUnAuthoRecords = OpenDataTable(strSQL, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetBillsForReceive", gModuleName, True)
        End Try
        Return dtUnAuthoRecords
    End Function
    Public Function GetRecordForPayment(ByVal CPCSAcNo As Long, ByVal ChequeNo As Integer) As DataTable
        Dim dtRecord As DataTable = Nothing
        Try
            Dim strSQL As String = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM CPCSBills " & _
                                   " WHERE Status=0 AND Authorised=1 AND CPCSAcNo=" & CPCSAcNo & " AND ChequeNo=" & ChequeNo & " ORDER BY ChequeNo"
            dtRecord = OpenDataTable(strSQL, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecordForPayment", gModuleName, True)
        End Try
        Return dtRecord
    End Function
#End Region
#End Region
End Class
