''' <summary>
''' Reads and saves remittance rows in the ICCReceive table by branch and batch number, and issues
''' remittance batch numbers per branch from the BranchRunningNumbers table under the running-number
''' code "Remt Batch No". A new batch number can come from two paths. fGetBatchNumber hands the
''' table and code to the inherited GetNextBatchNumber. SetNextBatchNumber reads the branch's
''' counter row, increments it or creates it, and saves it before returning the number. The other
''' methods count unauthorised batches and read one bill's credit amount, each filtered by branch
''' code.
''' </summary>
Public Class dICCRemittance : Inherits DataCommon

#Region "Declarations"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dICCRemittance"
    Protected Const TableName As String = "ICCReceive"
    Private Const vcBatchNoBranchTable As String = "BranchRunningNumbers"
    Private Const vcRunningNoCode As String = "Remt Batch No"

    Private Const VcFieldDelimiter As String = "^"
    Private Const VcRecordDelimiter As String = "|"
    Private Const vcfOCCNumberLen As Byte = 6
    Private Const vcOccOBCRecTable As String = "ICCReceive"
    Private Const vcBillsCtrlTable As String = "billscontrol"
    Private Const vcBillsCtrlBranchTable As String = "billscontrolbranch"
#End Region

#Region "Methods"

    ''' <summary>
    ''' When sQuery is supplied it becomes the whole query text, so pBranchCode and pBatchNo are
    ''' ignored; otherwise the rows of the given batch in the given branch are returned.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pBatchNo As Integer, Optional ByVal sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            If IsNothing(sQuery) Then
                sSQL = dbHelper.GetSelectQuery(TableName) & " where BatchNo = " & pBatchNo
                sSQL = sSQL & " and branchcode = " & pBranchCode
            Else
                sSQL = CStr(sQuery)
            End If
            GetRecord = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' pBatchNo defaults to 0, so a call without a batch number returns the rows stored with
    ''' batchno 0, not every batch of the branch.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, Optional ByVal pBatchNo As Integer = 0) As DataTable

        Try
            Dim sSQL As String
            Dim rs As DataTable
            sSQL = dbHelper.GetSelectQuery(TableName) & " where batchno = " & pBatchNo & " and branchcode = " & pBranchCode
            rs = OpenDataTable(sSQL, TableName)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' The table is saved as it stands and UpdateDataTable's result is returned; no key
            ' values are filled in here before saving.
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function fGetBatchNumber(ByVal pBranchCode As Integer) As Integer
        Try
            ' Uses the same table and running-number code as SetNextBatchNumber, so both draw on
            ' the same branch counter.
            fGetBatchNumber = GetNextBatchNumber(vcBatchNoBranchTable, pBranchCode, vcRunningNoCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetBatchNumber", gModuleName)
        End Try
    End Function

    Public Function SetNextBatchNumber(ByRef pBranchCode As Integer) As Integer
        Dim rs As DataTable
        Dim rsBranch As DataRow
        Try
            Dim sSQL As String
            ' The stored code is compared in upper case against "REMT BATCH NO", so a row saved
            ' with any letter case is matched.
            sSQL = dbHelper.GetSelectQuery(vcBatchNoBranchTable) & " WHERE BranchCode = " & pBranchCode & " AND UPPER(RunningNoCode) = '" & vcRunningNoCode.ToUpper & "'"
            rs = OpenDataTable(sSQL, vcBatchNoBranchTable)
            Dim lgLastAutono As Integer

            ' Example: a stored lastrunningno of 41 becomes 42, which is written back and
            ' returned; a null lastrunningno counts as 0, so the result is 1.
            If rs.Rows.Count > 0 Then
                rsBranch = rs.Rows(0)
                If rsBranch.IsNull("lastrunningno") Then lgLastAutono = 0 Else lgLastAutono = rsBranch("lastrunningno")
                lgLastAutono = lgLastAutono + 1
                rsBranch.Item("lastrunningno") = lgLastAutono
            Else
                ' The branch has no counter row yet, so one is created starting at 1, with the
                ' code stored in upper case so the UPPER comparison above finds it next time.
                lgLastAutono = 1
                rsBranch = rs.NewRow
                rsBranch.Item("branchcode") = pBranchCode
                rsBranch.Item("RunningNoCode") = vcRunningNoCode.ToUpper
                rsBranch.Item("lastrunningno") = lgLastAutono
                rs.Rows.Add(rsBranch)
            End If
            ' The number is returned only after the counter row is saved; if the save throws, the
            ' caller gets the error and no number.
            UpdateDataTable(rs)
            SetNextBatchNumber = lgLastAutono
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetNextBatchNumber", gModuleName)
        Finally
            ' rs stays Nothing when the query itself failed, so it is checked before the table is
            ' cleared and disposed.
            If Not rs Is Nothing Then
                rs.Clear()
                rs.Dispose()
                rs = Nothing
            End If
            rsBranch = Nothing
        End Try
    End Function

    Public Function GetUnAuthoList(ByVal pBranchId As Integer) As Integer
        Dim rs As DataTable
        Try
            Dim sSQL As String
            ' Counting distinct BatchNo makes a batch with several unauthorised rows count once;
            ' for example, batch 5 with three such rows and batch 6 with one give 2.
            sSQL = "select count(distinct BatchNo) from iccreceive a where receiveauthorised = 0 and a.branchcode = " & pBranchId
            rs = OpenDataTable(sSQL, "ICCReceive")
            If rs.Rows.Count <= 0 Then
                Return 0
            Else
                ' A DBNull count is returned as 0.
                GetUnAuthoList = IIf(IsDBNull(rs.Rows(0).Item(0)), 0, rs.Rows(0).Item(0))
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoList", gModuleName)
        Finally
            rs = Nothing
        End Try
    End Function

    Public Function GetICCRecAmt(ByVal pBranchCode As Integer, ByVal pBillType As Int16, ByVal ICCNumber As Integer, ByVal pyear As Integer) As Decimal
        Try
            Dim lvAmount As Object
            Dim pQuery As String
            pQuery = "select CREDITAMOUNT from ICCRECEIVE where iccno =" & ICCNumber & " and billyear =" & pyear & " and billtype  =" & pBillType & " and branchcode = " & pBranchCode
            ' A DBNull result from ExecuteScalar gives an amount of 0; any other result is
            ' converted with CDec.
            lvAmount = ExecuteScalar(pQuery)
            If Not IsDBNull(lvAmount) Then
                Return CDec(lvAmount)
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetICCRecAmt", gModuleName)
        End Try
    End Function

#End Region

End Class
