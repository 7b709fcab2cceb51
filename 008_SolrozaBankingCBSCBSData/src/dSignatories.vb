' Stores account signatories in the Signatories table, where each row is identified by branch code
' plus an Auto number counted separately per branch. GetNextSignatoriesAuto supplies the starting
' number that InsertUpdateRecord uses for new rows before the table is saved. Lists by account can
' be narrowed by deposit number and leave out rows with Status 9. The two delete methods remove
' rows either by account and deposit number or by branch and Auto.
Option Strict On
Option Explicit On

Public Class dSignatories
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSignatories"
    Protected Const TableName As String = "Signatories"

    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal auto_Renamed As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sQueryToExecute As String

            If IsNothing(sQuery) = True Then
                ' Both branchcode and Auto are needed, because the same Auto can occur in
                ' different branches.
                sQueryToExecute = "Select " & dbHelper.GetFieldNames(TableName) & " from Signatories where branchcode=" & pBranchCode & " and Auto = " & auto_Renamed
            Else
                sQueryToExecute = CType(sQuery, String)
            End If
            GetRecord = OpenDataTable(sQueryToExecute, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim nextAuto As New System.Collections.Generic.Dictionary(Of Integer, Integer)
            For Each row As DataRow In rs.Rows
                If row.RowState = DataRowState.Added Then
                    ' The number is max(Auto)+1 over rows already saved for that branch. Rows
                    ' added later in this loop for the same branch continue from that number.
                    Dim branch As Integer = CType(row.Item("BranchCode"), Integer)
                    row.Item("Auto") = NextNumberInSave(nextAuto, branch, Function() GetNextSignatoriesAuto(branch))
                End If
            Next
            ' Runs only after every Added row has its Auto. A BranchCode that cannot convert to
            ' Integer, such as a null, throws before anything is saved.
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal AcNo As Double, ByVal SerialNumber As Integer) As DataTable
        Try

Dim strQuery As String = "SELECT auto, branchcode, acno, name, designation, limit,expirydate,status, depositnumber,effectivedate,CustNo " & _
            " FROM Signatories where  " & Me.GetIsNullForSQL() & "(Status,0) <> 9 and acno =" & AcNo

            ' A SerialNumber of 0 or less lists signatories for every deposit number on the
            ' account.
            If SerialNumber > 0 Then
                strQuery = strQuery & " and depositnumber = " & SerialNumber
            End If
            strQuery = strQuery & " order by auto"

            GetList = OpenDataTable((strQuery), TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Deletes every signatory of the account and deposit number, whatever its Status. The method
    ''' returns True or throws; it never returns False.
    ''' </summary>
    Public Function RemoveContents(ByVal AcnoID As Double, ByVal SerialNumber As System.Int16) As Boolean
        Try
            Dim strQuery As String

            strQuery = "delete from Signatories where acno = " & AcnoID & " and depositnumber = " & SerialNumber

            ExecuteQuery(strQuery, True, 180S)

            RemoveContents = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName, True)
        End Try
    End Function

    Public Function DeleteRecord(ByVal pBranchCode As Integer, ByVal lgAuto As Integer) As Boolean
        Try
            Dim strQuery As String

            ' Removes a single row, because branch code and Auto together identify it.
            strQuery = "delete from Signatories where branchcode=" & pBranchCode & " and auto=" & lgAuto

            ExecuteQuery(strQuery, True, 180S)

            DeleteRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetValidSignatoriesList(ByVal pAcno As Double, ByVal pDepNo As System.Int16) As DataTable
        Dim strSQL As String
        Try
            ' A null Designation comes back as an empty string, so callers can treat it as text.
            strSQL = "select name,auto,limit,expirydate," & Me.GetIsNullForSQL() & "(Designation,'') as Designation,CustNo" & _
                    " from Signatories where acno=" & pAcno & " and (" & _
                    Me.GetIsNullForSQL() & "(status,0)<>9 or status is null)"
            ' As in GetList, a pDepNo of 0 or less keeps every deposit number.
            If pDepNo > 0 Then
                strSQL = strSQL & " and depositnumber=" & pDepNo
            End If
            strSQL = strSQL & " order by auto"

            GetValidSignatoriesList = OpenDataTable((strSQL), TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidSignatoriesList", gModuleName, True)
        End Try
    End Function

    Public Function GetNextSignatoriesAuto(ByVal BranchID As Integer) As Integer
        Dim strSql As String
        Dim rsNextTo As DataTable
        Try
            ' Takes the maximum Auto within the branch and adds one. A branch holding Auto 1 to 7
            ' gives 8, while an empty branch yields null, which becomes 1.
            strSql = "select max(AUTO)+ 1 as NewValue from Signatories" & _
                     " where BranchCode = " & BranchID

            rsNextTo = OpenDataTable(strSql, TableName, True)
            If rsNextTo.Rows.Count > 0 Then
                GetNextSignatoriesAuto = CType(IIf(IsDBNull(rsNextTo.Rows(0).Item(0)), 1, rsNextTo.Rows(0).Item(0)), Integer)
            Else
                GetNextSignatoriesAuto = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSignatoriesAuto", gModuleName, True)
        End Try
    End Function

    Public Function GetListOfAllFieldsForAccount(ByVal pAcNo As Long) As DataTable
        Try
            Dim strQuery As String

            ' Unlike GetList, this reads every column across all branches and keeps rows with
            ' Status 9.
            strQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from Signatories where AcNo=" & pAcNo
            GetListOfAllFieldsForAccount = OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAllFields", gModuleName, True)
        End Try
    End Function

End Class
