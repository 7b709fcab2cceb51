' Reads, saves and removes PowerOfAttorney entries using DataCommon. Entries are keyed by
' branchcode and auto and are listed by account number. New rows get their auto in
' InsertUpdateRecord, from the per-branch maximum that GetNextPowerOFAttAuto reads, before
' UpdateDataTable writes anything. The account lists skip status 9, and GetValidPOAList also drops
' entries that expired before the given date.
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports System.Data
Public Class dPowerOfAttorney
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPowerOfAttorney"
    Protected Const TableName As String = "PowerOfAttorney"

    ''' <summary>
    ''' Loads one entry by branch and auto. A caller-supplied sQuery replaces the generated query,
    ''' and the key arguments are then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal RecordNumber As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strQuery As String
            If IsNothing(sQuery) Then
                strQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from PowerOfAttorney where branchcode=" & pBranchCode & " and auto = " & RecordNumber
            Else
                strQuery = sQuery
            End If
            GetRecord = OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Modified and deleted rows keep their Auto unchanged. The method returns the result of
    ''' UpdateDataTable.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim row As DataRow
            Dim lastAuto As New System.Collections.Generic.Dictionary(Of Integer, Integer)
            For Each row In rs.Rows
                ' Only new rows get an Auto. The first per branch is taken from rows already saved,
                ' before UpdateDataTable writes anything; further new rows of that branch count up from it.
                If row.RowState = DataRowState.Added Then
                    Dim branch As Integer = CInt(row("BranchCode"))
                    ' The lambda captures branch, which is declared inside the loop, so each
                    ' lookup uses that row's own BranchCode. A null BranchCode makes CInt throw,
                    ' and that error is rethrown wrapped.
                    row("Auto") = NextNumberInSave(lastAuto, branch, Function() GetNextPowerOFAttAuto(branch))
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists one account's entries ordered by auto and leaves out status 9. A null status counts as
    ''' 0, so those entries are kept.
    ''' </summary>
    Public Function GetList(ByRef AcNo As Double) As DataTable
        Try
            Dim strQuery As String
            strQuery = "SELECT Name,Auto,BranchCode,Acno,Limit,Designation,ExpiryDate,Status,EffectiveDate FROM PowerOfAttorney where " & GetIsNullForSQL() & "(Status,0) <> 9 and acno =" & AcNo & " order by Auto"
            GetList = OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Physically deletes every entry of the account, whatever its branch or status.
    ''' </summary>
    Public Function RemoveContents(ByRef AcnoID As Double) As Boolean
        Try
            Dim strQuery As String
            strQuery = "delete from PowerOfAttorney where acno = " & AcnoID
            Call ExecuteQuery(strQuery, True, 180)
            RemoveContents = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Removes one entry by branch and auto. A key that matches nothing deletes nothing and still
    ''' returns True.
    ''' </summary>
    Public Function DeleteRecord(ByVal pBranchCode As Integer, ByVal lgAuto As Integer) As Boolean
        Try
            Dim strSql As String
            strSql = "delete from PowerOfAttorney where branchcode=" & pBranchCode & " and auto=" & lgAuto
            Call ExecuteQuery(strSql, True, 180)
            DeleteRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetNextPowerOFAttAuto(ByVal BranchID As Integer) As Integer
        Try
            Dim rsTemp As DataTable
            Dim strQuery As String
            ' MAX returns null for a branch with no entries, and the null is then mapped to 1.
            ' Example: autos 1 to 7 give 8.
            strQuery = "select max(AUTO)+ 1 as NewValue from PowerOfAttorney where BranchCode = " & BranchID
            rsTemp = OpenDataTable(strQuery, TableName, True)
            If rsTemp.Rows.Count > 0 Then
                GetNextPowerOFAttAuto = IIf(IsDBNull(rsTemp.Rows(0)(0)) = True, 1, rsTemp.Rows(0)(0))
            Else
                GetNextPowerOFAttAuto = 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextPowerOFAttAuto", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the full column list for every entry of the account, with no status or expiry
    ''' filter.
    ''' </summary>
    Public Function GetListOfAllFieldsForAccount(ByVal pAcNo As Long) As DataTable
        Try
            Dim strQuery As String
            strQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from PowerOfAttorney where AcNo=" & pAcNo
            GetListOfAllFieldsForAccount = OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAllFields", gModuleName, True)
        End Try
    End Function

    Public Function GetValidPOAList(ByVal pAcno As Double, ByVal pWDate As Date) As DataTable
        Try
            Dim strQuery As String
            ' Keeps entries that are not status 9 and whose expirydate is on or after pWDate, so
            ' an entry expiring on that very day is included. A null expirydate fails the
            ' comparison, so that entry is left out.
            strQuery = "select name,auto,limit,expirydate," & GetIsNullForSQL() & "(Designation,'') as Designation from PowerOfAttorney where acno=" & pAcno & " and (" & GetIsNullForSQL() & "(status,0)<>9 or status is null) and expirydate >='" & GetDateStringForSQL(pWDate, False) & "'"
            strQuery = strQuery & " order by auto"
            GetValidPOAList = OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidPOAList", gModuleName, True)

        End Try
    End Function
End Class
