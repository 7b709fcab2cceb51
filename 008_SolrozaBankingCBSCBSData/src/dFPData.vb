' Data access for the FPData table and, in a second class, the listenermaster table, built on the
' DataCommon helpers. dFPData reads rows by Auto, BatchId or CustNo, numbers newly added rows
' before saving a DataTable, finds and authorises a customer's unauthorised rows, and writes one
' TransWithDeviceAccessLog row per call. dListenerMaster treats Status 9 as deleted: its reads
' exclude such rows, and DeleteRecord sets 9 instead of removing the row. Each method rethrows any
' failure through LANVOVEXError, tagged with its method name and module name.
Imports Solroza.Banking.CBS.Enums
Public Class dFPData
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFPData"
    Protected Const TableName As String = "FPData"

    Public Function GetRecord(ByVal pAuto As Int32) As DataTable
        Try
            Dim cSQL As String = "Select " & dbHelper.GetFieldNames(TableName) & " from FPData where Auto = " & pAuto
            Return OpenDataTable(cSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Assigns consecutive Auto values to rows in the Added state, starting from the value
    ''' GetNextAutoNo returns, then saves every pending change in one UpdateDataTable call. Modified
    ''' and deleted rows keep their existing key. For example, a next number of 50 and three added
    ''' rows gives Auto values 50, 51 and 52.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Fetched even when no row is added, unlike dListenerMaster, which fetches it lazily.
            ' nID is a Double, so the key column receives a floating value.
            Dim nID As Double = GetNextAutoNo(TableName)
            Dim row As DataRow
            For Each row In rs.Rows
                If row.RowState = DataRowState.Added Then
                    row("auto") = nID
                    nID += 1
                End If
            Next

            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetListByBatchId(ByVal pBatchId As Int32) As DataTable
        Try
            Dim cSQL As String = "Select " & dbHelper.GetFieldNames(TableName) & " from FPData where BatchId = " & pBatchId
            Return OpenDataTable(cSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByBatchId", gModuleName, True)
        End Try
    End Function

    Public Function GetNextBatchId() As Int32
        Try
            Return GetNextAutoNo(TableName, "BatchId")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchId", gModuleName, True)
        End Try
    End Function

    Public Function GetListForCustomer(ByVal pCustNo As Int32) As DataTable
        Try
            Dim cSQL As String = "Select " & dbHelper.GetFieldNames(TableName) & " from FPData where CustNo = " & pCustNo
            Return OpenDataTable(cSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCustomer", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns True and sets pUnAuthoBatchNo to the highest BatchId among the customer's rows whose
    ''' Authorised is null or 0. When no such row exists, Max yields NULL, the function returns its
    ''' default False and pUnAuthoBatchNo keeps the value the caller passed in.
    ''' </summary>
    Public Function IsCustomerFPUnAuthorised(ByVal pCustNo As Int32, ByRef pUnAuthoBatchNo As Int32) As Boolean
        Try
            Dim sql As String = "SELECT Max(BatchId) FROM FPData WHERE CustNo =" & pCustNo & " AND " + GetIsNullForSQL + "(Authorised,0)=0 "
            Dim obj As Object = ExecuteScalar(sql, True)
            ' A BatchId of 0 or below also counts as not found. The comparison obj > 0 relies on
            ' late binding of the Object result.
            If Not IsDBNull(obj) AndAlso obj > 0 Then
                IsCustomerFPUnAuthorised = True
                pUnAuthoBatchNo = obj
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsCustomerFPUnAuthorised", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Authorises all of the customer's pending rows in one statement, stamping the supervisor and
    ''' node. AuthorisedDateTime gets today's date without a time part because Now.Date is passed.
    ''' The result is ExecuteQuery's, called with a 180 timeout argument.
    ''' </summary>
    Public Function UpdateUnAuthoriseEntry(ByVal custNo As Int64, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Dim sSQL As String = ""
        Try
            sSQL = "Update FPData set Supervisor=" & pSpr & ",Authorised=1,AuthoNode=" & pAuthoNode & ",AuthorisedDateTime='" & GetDateStringForSQL(Now.Date, False) & "' where custno=" & custNo & " and " + GetIsNullForSQL + "(Authorised,0)=0"
            Return ExecuteQuery(sSQL, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUnAuthoriseEntry", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Inserts by column position, so the value order must match the table's column order: transBy,
    ''' branch, customer, account, transFor, operator, timestamp, node. Single quotes in the two
    ''' text fields are doubled. Time parts are not zero-padded, so 09:05:07 is written as 9:5:7.
    ''' </summary>
    Public Function TransWithDeviceAccessLog(ByVal transBy As String, ByVal branchCode As Integer, ByVal custNo As Int64, ByVal acNo As Int64, ByVal transFor As String, ByVal opr As Integer, ByVal nodeId As Integer) As Boolean
        Dim sSql As New Text.StringBuilder
        Try
            sSql.Append("Insert into TransWithDeviceAccessLog values( ")
            ' Now is read once so that the date and the time parts come from the same instant.
            Dim dtNow As Date = Now
            sSql.Append("'" & Replace(transBy, "'", "''") & "'," & branchCode & "," & custNo & "," & acNo & ",'" & Replace(transFor, "'", "''") & "'," & opr & ",'" & GetDateStringForSQL(dtNow.Date, False) & " " & dtNow.Hour & ":" & dtNow.Minute & ":" & dtNow.Second & "'," & nodeId & ")")
            Return ExecuteQuery(sSql.ToString(), True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "TransWithDeviceAccessLog", gModuleName, True)
        Finally
            sSql = Nothing
        End Try
    End Function
End Class

Public Class dListenerMaster
    Inherits DataCommon
    Private Const TableName As String = "listenermaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dListenerMaster"

    ''' <summary>
    ''' A row whose Status is 9 counts as deleted, so asking for a deleted Auto returns an empty
    ''' table rather than that row.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Long) As DataTable
        Dim dtData As DataTable = Nothing
        Try
            Dim SQL As String = "SELECT *  FROM {0} WHERE Auto={1} AND " + GetIsNullForSQL + "(Status,0) <> 9 "
            SQL = String.Format(SQL, TableName, pCode)
            dtData = OpenDataTable(SQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return dtData
    End Function

    ''' <summary>
    ''' The next number is fetched only when the first added row is met, so nothing is fetched for a
    ''' table holding only edits. Later added rows then count up from that number.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim ret As Boolean = False
        Try
            Dim nID As Long
            For Each row As DataRow In dt.Rows
                If row.RowState = DataRowState.Added Then
                    If nID = 0 Then nID = GetNextAutoNo(TableName, "Auto")
                    row("Auto") = nID
                    nID += 1
                End If
            Next
            ret = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return ret
    End Function

    Public Function GetList() As DataTable
        Dim dtData As DataTable = Nothing
        Try
            ' Lists the live rows in ascending Auto order.
            Dim sql As String = String.Format("SELECT * FROM {0} WHERE " + GetIsNullForSQL + "(Status,0) <> 9 ORDER BY Auto", TableName)
            dtData = OpenDataTable(sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
        Return dtData
    End Function

    ''' <summary>
    ''' Soft delete: sets Status 9, which hides the row from GetRecord and GetList. It returns True
    ''' regardless of ExecuteQuery's result or whether any row matched.
    ''' </summary>
    Public Function DeleteRecord(ByVal pCode As Int32) As Boolean
        Try
            Dim SQL As String = "update listenermaster set status = 9 where Auto = " & pCode & " "
            ExecuteQuery(SQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function
End Class
