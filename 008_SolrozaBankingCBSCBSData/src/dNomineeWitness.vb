''' <summary>
''' Reads and writes NomineeWitness rows through the data helpers inherited from DataCommon, keyed
''' by branch code plus a per-branch Auto number. InsertUpdateRecord calls GetNextNomineeWitnessAuto
''' to number newly added rows before passing the table to UpdateDataTable, so callers add rows
''' without setting Auto. GetList filters by account, DeleteRecord removes one row by key and
''' RemoveContents removes all rows of an account. Every failure is rethrown through
''' basGen.LANVOVEXError with the method and module name.
''' </summary>
Public Class dNomineeWitness
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dNomineeWitness"
    Protected Const TableName As String = "NomineeWitness"
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal RecordNumber As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            GetRecord = Nothing
            Dim lgSQL As String
            ' When sQuery is supplied it replaces the built statement entirely, and the branch and
            ' record arguments are ignored.
            If IsNothing(sQuery) Then
                lgSQL = "Select " & dbHelper.GetFieldNames("NOMINEEWITNESS") & " from NOMINEEWITNESS where branchcode=" & pBranchCode & " and auto = " & RecordNumber
            Else
                lgSQL = CStr(sQuery)
            End If
            GetRecord = OpenDataTable(lgSQL, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' An empty table returns the default False without touching the database.
            If rs.Rows.Count <= 0 Then Exit Function
            ' The first row's branch seeds the numbering for every added row; a deleted first row
            ' has to be read through its Original version, because reading the current version of
            ' a deleted DataRow throws.
            Dim Auto As Integer = GetNextNomineeWitnessAuto(rs.Rows(0).Item("BranchCode", If(rs.Rows(0).RowState = DataRowState.Deleted, DataRowVersion.Original, DataRowVersion.Default)))
            For Each rw As DataRow In rs.Rows
                ' Only Added rows get keys, and they get them consecutively: with a next value of
                ' 42, two added rows receive 42 and 43, while modified or deleted rows keep their
                ' Auto.
                If rw.RowState = DataRowState.Added Then
                    rw("Auto") = Auto
                    Auto = Auto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function GetList(ByVal AcNo As Double, ByVal SerialNumber As Short) As DataTable
        Try
            ' Rows whose status is 9 are left out, with a null status compared as 0; SerialNumber
            ' plays no part in this query.
            Dim lgSQL As String = "SELECT auto, branchcode, acno, name, Status,CreatedOn,Address1,PhoneNo,ModifiedOn,Flag,Status" & _
                                  " FROM NomineeWitness where " & GetIsNullForSQL() & "(status,0) <> 9 and acno = " & AcNo
            lgSQL += " order by auto"

            GetList = OpenDataTable(lgSQL, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    Public Function RemoveContents(ByVal AcnoID As Double) As Boolean
        Try
            ' Deletes every witness of the account in all branches, rather than marking rows with
            ' status 9 as GetList expects.
            Dim lgSQL As String = "delete from NomineeWitness where acno = " & AcnoID
            ExecuteQuery(lgSQL)

            RemoveContents = True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "RemoveContents", gModuleName)
        End Try
    End Function

    Public Function DeleteRecord(ByVal pBranchCode As Integer, ByVal lgAuto As Integer) As Boolean
        Try
            Dim lgsql As String = "delete from NomineeWitness where branchcode=" & pBranchCode & " and auto=" & lgAuto
            ExecuteQuery(lgsql)
            DeleteRecord = True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function

    Public Function GetNextNomineeWitnessAuto(ByVal BranchID As Integer) As Integer
        Dim ds As DataTable
        Try
            ' The null substitution makes a branch with no rows yield 0 + 1 = 1, and a branch
            ' whose highest Auto is 41 yields 42.
            Dim lgSQL As String = "select " & GetIsNullForSQL() & "(max(AUTO),0)+ 1 as NewValue from NOMINEEWITNESS where BranchCode = " & BranchID
            ds = OpenDataTable(lgSQL, TableName)
            If ds.Rows.Count > 0 Then
                GetNextNomineeWitnessAuto = IIf(IsDBNull(ds.Rows(0).Item(0)) = True, 1, ds.Rows(0).Item(0))
            Else
                GetNextNomineeWitnessAuto = 0
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetNextNomineeWitnessAuto", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function
End Class
