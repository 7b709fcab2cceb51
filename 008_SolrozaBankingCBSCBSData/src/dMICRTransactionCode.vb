''' <summary>
''' Reads and writes rows of the MICRTransactionCode table and the per-branch last cheque number
''' kept in micrtransactioncodeBr. Reads build SQL text and run it through the inherited
''' OpenDataTable or ExecuteScalar. Writes either hand a caller-edited DataTable to UpdateDataTable
''' or run a single UPDATE through ExecuteQuery. Every method catches any exception, wraps it with
''' LANVOVEXError using gModuleName and a method name, and rethrows it.
''' </summary>
Public Class dMICRTransactionCode
    Inherits DataCommon

#Region "Data handler for table"    
    ''' <summary>
    ''' Module name passed to LANVOVEXError in each Catch to identify where an error came from.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMICRTransactionCode"
    ''' <summary>
    ''' Used to build the column list through dbHelper.GetFieldNames and as the table name given to
    ''' OpenDataTable.
    ''' </summary>
    Protected Const TableName As String = "MICRTransactionCode"
#End Region

#Region "MehodFunction"
    Public Function GetRecord(ByVal intTrnCode As Int16, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSql As String
            '************* Code to generate query string start 
            If IsNothing(sQuery) Then
                ' With no sQuery, the row is selected by transaction code; for example, intTrnCode
                ' 10 gives "... where trncode=10".
                sSql = "Select " & dbHelper.GetFieldNames(TableName) & " from MICRTransactionCode where trncode=" & intTrnCode
            Else
                ' A supplied sQuery runs verbatim and intTrnCode is ignored; a non-string value
                ' fails the cast and is rethrown through LANVOVEXError.
                sSql = CType(sQuery, String)
            End If
            '************* Code to generate query string Stop                                                           


            Return OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim sSql As String

            ' Sorted by TrnCode so callers receive codes in ascending order.
            sSql = "SELECT " & dbHelper.GetFieldNames(TableName) & " FROM MICRTransactionCode Order By TrnCode"
            Return OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function GetLastChequeNumberForBranch(pBranchId As Integer, pTrnCode As Short) As Integer
        Dim objLastChequeNumber As Object
        Try
            ' Reads the single value for the one branch and transaction-code pair.
            objLastChequeNumber = Me.ExecuteScalar("Select LastChequeNumber From micrtransactioncodeBr where BranchCode=" & pBranchId & " and TrnCode=" & pTrnCode, True)
            ' A missing row (Nothing) and a NULL column both give 0. Because IsDBNull(Nothing) is
            ' False, evaluating both sides with Or is harmless.
            If IsNothing(objLastChequeNumber) Or IsDBNull(objLastChequeNumber) Then
                Return 0
            Else
                Return CInt(objLastChequeNumber)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function UpdateLastChequeNumberForBranch(pBranchId As Integer, pTrnCode As Short, pLastChqNo As Integer) As Boolean
        Try
            ' If no row matches the branch and code, nothing is written, yet the method still
            ' returns True because the ExecuteQuery result is not checked.
            ExecuteQuery("Update micrtransactioncodeBr Set LastChequeNumber=" & pLastChqNo & " where BranchCode=" & pBranchId & " and TrnCode=" & pTrnCode, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLastChequeNumberForBranch", gModuleName, True)
        End Try
    End Function

#End Region
End Class
