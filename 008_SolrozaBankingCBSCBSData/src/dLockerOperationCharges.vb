''' <summary>
''' Stores charges raised for locker operations in LockerOperationCharges. New rows are numbered
''' from GetNextAutoNo. It lists unauthorised charges for a branch with the account name and
''' operator code, and separately adds extra operation counts onto LockerAccount. Failures are
''' rethrown through LANVOVEXError.
''' </summary>
Public Class dLockerOperationCharges
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLockerOperationCharges"
    Protected Const TableName As String = "LockerOperationCharges"

    Public Function GetRecord(ByVal pAuto As Integer) As DataTable
        Try
            Dim sSelQry As String
            sSelQry = GetSelectQuery(TableName) & " where Auto = " & pAuto
            GetRecord = OpenDataTable(sSelQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim MaxAuto As Integer
        Dim dr As DataRow
        Try
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    ' The number is fetched lazily on the first added row. For example, if it
                    ' returns 10, two new rows get 10 and 11.
                    If MaxAuto = 0 Then MaxAuto = GetNextAutoNo(TableName)
                    dr("Auto") = MaxAuto
                    MaxAuto += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer) As DataTable
        Dim sSelQry As New System.Text.StringBuilder
        Try
            ' The Accounts match is an inner join, so a charge whose LockerAcno has no account row
            ' is left out. The users join is outer, so a charge with an unknown OperatorId still
            ' appears, with AlphaCode null.
            sSelQry.Append("Select L.Auto,L.LockerAcno,A.Name,L.LockerType,L.LockerNumber,L.DebitAcno,L.TrnDate,L.Amount,L.AdditionalOpr,L.Particulars, U.AlphaCode from " & _
            " Accounts A, LockerOperationCharges L left outer join users u on L.OperatorId=U.Code  where l.branchcode=" & pBranchCode & " and a.acno=l.LockerAcno and " _
            & GetIsNullForSQL() & "(l.authorised,0)=0 ")
            GetListForAuthorisation = OpenDataTable(sSelQry.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function
    Public Function UpdateLockerAccountAdditionalOpr(ByVal pAcNo As Long, ByVal pOperations As Int16) As Boolean
        Dim sUpdateQry As String
        Try
            ' Adds to the stored count with null treated as 0: a null becomes 2 when pOperations
            ' is 2, and 3 becomes 5. True is returned whenever no exception occurs, even if no
            ' account row matched.
            sUpdateQry = "Update LockerAccount set AdditionalOpr=" & GetIsNullForSQL() & "(AdditionalOpr,0)+" & pOperations & " where AcNo=" & pAcNo
            ExecuteQuery(sUpdateQry, True, 180)
            UpdateLockerAccountAdditionalOpr = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLockerAccountAdditionalOpr", gModuleName, True)
        End Try
    End Function

End Class
