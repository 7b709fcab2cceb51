' Keeps records of users moved between branches in UserTransferMst. New rows get consecutive Auto
' numbers from GetAutoNo before InsertUpdateRecord writes the table back. The list methods select
' transfers by source branch, destination branch, status and alpha code. Rows whose Status is null
' or 0 appear in the send list, Status 0 rows in the per-user list, and Status 1 rows in the
' accept list. All methods rethrow errors wrapped by basGen.LANVOVEXError.
Imports System
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Public Class dUserTransferMst
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dUserTransferMst"
    Private Const TableName As String = "UserTransferMst"
    Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Get records for User Transfer master 
    ''' </summary>
    ''' <param name="sQuery">if you want to pass full query then pass it here</param>
    ''' <returns>Database records matching the criteria</returns>
    Public Function GetRecord(ByVal PAuto As Short, ByVal PUsCode As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sQueryString As String

            ' Any non-Nothing sQuery replaces the whole statement, so PAuto and PUsCode are then
            ' ignored.
            If IsNothing(sQuery) Then
                sQueryString = "select " & dbHelper.GetFieldNames(TableName) & " from " & TableName & " where Auto = " & PAuto & " and  UserCode = " & PUsCode & ""
            Else
                sQueryString = sQuery
            End If
            'Open the data from database into a data table
            Return OpenDataTable(sQueryString, TableName, True)
        Catch excp As Exception
            Throw basGen.LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try

            Dim pAuto As Double
            Dim pRow As DataRow
            ' GetAutoNo returns the highest Auto plus one, and each added row takes the next
            ' number in turn: with a highest Auto of 7 and two new rows they get 8 and 9. Modified
            ' and deleted rows keep their existing Auto.
            pAuto = GetAutoNo()
            For Each pRow In rs.Rows
                If pRow.RowState = DataRowState.Added Then
                    pRow.Item("Auto") = pAuto
                    pAuto = pAuto + 1
                End If
            Next

            Return UpdateDataTable(rs, True)
        Catch excp As Exception
            Throw basGen.LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList() As DataTable
        Dim dt As New DataTable
        Dim SQL As String = ""
        Try
            ' Every transfer row is returned, with no branch or status filter.
            SQL = "select BranchCode,UserCode,AlphaCode,ToBranchCode from UserTransferMst  "
            Return OpenDataTable(SQL, TableName, True)
        Catch excp As Exception
            Throw basGen.LANVOVEXError(excp, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function GetAutoNo() As Integer
        Try
            Dim SQL As String = ""
            Dim dt As New DataTable
            SQL = " select " + GetIsNullForSQL()
            SQL = SQL + "(max(Auto),0)+1 as Auto from UserTransferMst "
            dt = OpenDataTable(SQL, TableName, True)
            ' Val turns the fetched value into a number; on an empty table max(Auto) is null, so
            ' the result is 0 + 1 = 1.
            Return Val(dt.Rows(0).Item("Auto"))
        Catch excp As Exception
            Throw basGen.LANVOVEXError(excp, "AutoNo", gModuleName, True)
        End Try
    End Function
    Public Function GetListSendUser(ByVal pFromBr As Integer, ByVal pToBr As Integer) As DataTable
        Dim dt As New DataTable
        Dim SQL As String = ""
        Dim Wnd1, Wnd2 As String
        ' A zero branch code leaves its filter out. Each fragment ends with "and" so that it joins
        ' the status test that always closes the WHERE clause. With both codes zero the fragments
        ' stay Nothing, which concatenates as empty text, and only the status test remains.
        If pFromBr <> 0 Then
            Wnd1 = "BranchCode = " & pFromBr & " and "
        End If
        If pToBr <> 0 Then
            Wnd2 = "ToBranchCode = " & pToBr & " and"
        End If
        Try
            SQL = " select  " & dbHelper.GetFieldNames(TableName) & " from UserTransferMst " & "" & " where  " & Wnd1 & "   " & Wnd2 & "  " & GetIsNullForSQL() & "(Status,0) = 0"
            Return OpenDataTable(SQL, TableName, True)
        Catch excp As Exception
            Throw basGen.LANVOVEXError(excp, "GetListSendUser", gModuleName, True)
        End Try
    End Function

    Public Function GetListAcceptUser(ByVal pTOBr As Integer, ByVal pUseCode As String) As DataTable
        Dim dt As New DataTable
        Dim SQL As String = ""
        Dim SqlAcc As String
        ' An empty code, or Nothing, which VB compares equal to "", skips the alpha code filter,
        ' so every Status 1 transfer to the branch is listed.
        If pUseCode <> "" Then
            SqlAcc = "and Alphacode = '" & pUseCode.Replace("'", "''") & "'"
        End If
        Try

            SQL = " select  " & dbHelper.GetFieldNames(TableName) & " from UserTransferMst " & "" & " where tobranchcode = " & pTOBr & " and Status = 1 " & SqlAcc & " "
            Return OpenDataTable(SQL, TableName, True)
        Catch excp As Exception
            Throw basGen.LANVOVEXError(excp, "GetListSendUser", gModuleName, True)
        End Try
    End Function
    Public Function GetListUserTrA(ByVal pAlphaCode As String) As DataTable
        Dim SQL As String
        Try
            ' Both sides are upper-cased so the match ignores case, and only rows with Status
            ' exactly 0 are returned; unlike GetListSendUser, a null Status does not match here.
            SQL = " select  " & dbHelper.GetFieldNames(TableName) & " from UserTransferMst " & "" & " where Upper(Alphacode) = '" & pAlphaCode.ToString.ToUpper().Replace("'", "''") & "' and Status = 0 "
            Return OpenDataTable(SQL, TableName, True)
        Catch excp As Exception
            Throw basGen.LANVOVEXError(excp, "GetListSendUser", gModuleName, True)
        End Try
    End Function
End Class
