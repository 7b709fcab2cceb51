''' <summary>
''' Reads and saves PendingCharges rows through DataCommon, with each new row given its auto key
''' from GetNextAutoNo at save time. The lookups select charges not yet collected (IsCollected null
''' or 0), dated on or before a given day, for one account or for all of them. They return either
''' the rows, with Nothing in place of an empty result, or a summed amount. Errors are handled in
''' different ways: lookups rethrow them wrapped by LANVOVEXError, InsertUpdateRecord returns False,
''' and GetNextAutoForPendingCharges returns 0.
''' </summary>
Public Class dPendingCharges
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPendingCharges"
    Protected Const TableName As String = "PendingCharges"

    Public Function GetRecord(ByRef pAuto As Int32, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            ' When sQuery is given, it is used as the whole SQL statement and pAuto is ignored.
            ' The result table is still named PendingCharges.
            If IsNothing(sQuery) Then
                sSQL = " Select " & _
                   GetFieldNames(TableName) & _
                    " from PendingCharges where auto = " & pAuto
            Else
                sSQL = sQuery
            End If
            Dim dt As DataTable = Me.OpenDataTable(sSQL, TableName)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        ' to update the table, following steps required for saving...
        ' 1. check if data row is added, get next code
        ' 2. assign to code field
        ' 3. move to next code for multiple added rows if any
        Try
            Dim dr As DataRow
            ' The next number is fetched before the loop, even when no rows were added. For
            ' example, with 50 returned and two added rows, they get auto 50 and 51.
            Dim lngNextCode As Double = GetNextAutoNo(TableName)
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = lngNextCode  ' assign code value
                    lngNextCode = lngNextCode + 1  ' increment code value if more added rows
                End If
            Next
            Return Me.UpdateDataTable(rs)
        Catch ex As Exception
            ' Any failure, including fetching the key, comes back as False with the exception
            ' discarded, so callers must check the result.
            Return False
        End Try

    End Function

    Public Function GetNextAutoForPendingCharges() As Int32
        Try
            Return Me.GetNextAutoNo(TableName)
        Catch ex As Exception
            ' A result of 0 stands for failure here, and callers cannot tell it apart from a real
            ' key.
            Return 0
        End Try
    End Function
    Public Function GetPendingChargesAsOnForAcNo(ByVal pAsOn As Object, ByVal pAcno As Double) As Decimal
        Dim rs As DataTable
        Try
            ' SUM over no matching rows gives null, and the DBNull check below turns that into 0.
            Dim sSQL As String = " Select sum(amount) from PendingCharges where (iscollected is null or iscollected = 0) and AcNo  = " & pAcno & " and ChargesDate <= '" & GetDateStringForSQL(pAsOn) & "' "
            rs = Me.OpenDataTable(sSQL, TableName)
            If rs Is Nothing Then Return 0D
            If rs.Rows.Count <= 0 Then Return 0D
            Return CDec(IIf(IsDBNull(rs.Rows(0).Item(0)), 0, rs.Rows(0).Item(0)))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingChargesAsOnForAcNo", gModuleName)
        End Try
    End Function
    Public Function GetListOfPendingChgForAcNo(ByVal pAsOn As Object, ByVal pAcno As Double) As DataTable
        Dim rs As DataTable
        Try
            Dim sSQL As String
            ' Lists each uncollected charge of the account dated on or before pAsOn, with its auto
            ' key and amount.
            sSQL = " Select Auto , AcNo, amount from PendingCharges where (iscollected is null or iscollected = 0) and AcNo  = " & pAcno & " and ChargesDate <= '" & GetDateStringForSQL(pAsOn) & "' "
            rs = Me.OpenDataTable(sSQL, TableName)
            ' Returns Nothing when no rows match.
            If rs Is Nothing Then Return Nothing
            If rs.Rows.Count <= 0 Then Return Nothing
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfPendingChgForAcNo", gModuleName)
        End Try
    End Function
    Public Function GetListOfPendingChgForDate(ByVal pAsOn As Object) As DataTable
        Dim rs As DataTable
        Try
            ' The same uncollected-and-dated filter is applied across all accounts, and the date
            ' and ChargesNo of each charge are added.
            Dim sSQL As String = " Select Auto , AcNo,chargesDate ,Amount,ChargesNo  from PendingCharges where (iscollected is null or iscollected = 0) and ChargesDate <= '" & GetDateStringForSQL(pAsOn) & "' "
            rs = Me.OpenDataTable(sSQL, TableName)
            If rs Is Nothing Then Return Nothing
            If rs.Rows.Count <= 0 Then Return Nothing
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfPendingChgForDate", gModuleName)
        End Try
    End Function


    Public Function GetTotalPendingChargesForAcNo(ByVal pAcNo As Double) As Double
        Dim RetVal As Double
        Dim sSQL As String
        Try
            ' Sums Pendingamount, not amount, with no date limit. Unlike some of the methods above, errors
            ' are thrown here.
            sSQL = " Select " & GetIsNullForSQL() & "(sum(Pendingamount),0) from PendingCharges where AcNo  = " & pAcNo & " and (iscollected is null or iscollected = 0) "
            ' Wrapping the sum in the null-replacing function makes the scalar 0 when nothing
            ' matches, so CDbl gets a number rather than null.
            RetVal = CDbl(ExecuteScalar(sSQL))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalPendingChargesForAcNo", gModuleName)
        End Try
        Return RetVal
    End Function
End Class
