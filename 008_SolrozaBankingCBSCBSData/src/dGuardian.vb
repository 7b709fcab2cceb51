''' <summary>
''' Stores guardian rows that are numbered separately within each branch. GetNextGuardianAuto gives
''' the next Auto for a branch, and InsertUpdateRecord applies it to new rows before saving.
''' GetRecord reads a row back by branch and Auto. GetList and RemoveContents work on the guardians
''' of one account and deposit number.
''' </summary>
Public Class dGuardian
#Region "CBS Base subs and Functions"
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGuardian"
    ' Table related Constants
    Protected Const TableName As String = "Guardian"
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal RecordNumber As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim sSql As String
            If sQuery.Trim = "" Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where branchcode=" & pBranchCode & " and Auto = " & RecordNumber
            Else
                sSql = sQuery
            End If
            GetRecord = OpenDataTable(sSql, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' When the first row is Deleted, the branch is read from its Original version, because
            ' a deleted row's current values cannot be read. All Added rows are then numbered
            ' upward from that branch's next Auto.
            Dim nAuto As Integer : nAuto = GetNextGuardianAuto(dt.Rows(0)("BranchCode", If(dt.Rows(0).RowState = DataRowState.Deleted, DataRowVersion.Original, DataRowVersion.Default)))
            For Each oRow As DataRow In dt.Rows
                If oRow.RowState = DataRowState.Added Then
                    oRow!auto = nAuto
                    nAuto = nAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList(ByVal AcNo As Long, ByVal SerialNumber As Short) As DataTable
        Try

            Dim sSql As String
            ' A null depositnumber is compared as 0, so SerialNumber 0 also returns guardians
            ' stored without a deposit number. Results come in Auto order.
            sSql = "SELECT auto, branchcode, acno, name, depositnumber FROM Guardian" & _
               " Where acno = " & AcNo & " and " & GetIsNullForSQL() & "(depositnumber,0) = " & SerialNumber & " order by auto"
            Return Me.OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function RemoveContents(ByVal AcnoID As Double, ByVal SerialNumber As Short) As Boolean
        Dim Deposit As New DataTable
        Try
            ' Unlike GetList, this filter has no null substitution, so rows with a null
            ' depositnumber are not matched. True is returned whenever the statement does not
            ' throw.
            Dim Query As String = "delete from Guardian where acno = " & AcnoID & " and depositnumber = " & SerialNumber
            Me.ExecuteQuery(Query, True)
            RemoveContents = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName)
        End Try
    End Function

    Public Function GetNextGuardianAuto(ByVal BranchID As Integer) As Integer
        Dim dtCheque As New DataTable
        Try
            ' Numbering is per branch: if branch 5 holds Auto values up to 12, the next is 13. A
            ' branch with no rows makes MAX yield NULL, and 1 is returned.
            Dim Query As String = "select max(AUTO)+ 1 as NewValue from guardian where BranchCode = " & BranchID

            dtCheque = OpenDataTable(Query, TableName)
            If dtCheque.Rows.Count <> 0 Then
                GetNextGuardianAuto = IIf(IsDBNull(dtCheque.Rows(0)(0)), 1, dtCheque.Rows(0)(0))
            Else
                dtCheque = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextGuardianAuto", gModuleName)
        End Try
    End Function
#End Region
End Class
