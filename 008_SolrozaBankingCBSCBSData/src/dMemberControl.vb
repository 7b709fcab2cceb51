' Reads and saves MemberControl rows, each holding a society account type (SocAcType) and a member
' account type (MemAcType). It also lists those rows with the names of both account types. Lookups
' go through the inherited OpenDataTable. Saving assigns codes to new rows before UpdateDataTable
' writes them, and failures are wrapped by LANVOVEXError and rethrown.
Imports Solroza.Banking.CBS.Enums
Imports System.Web
Imports System.Data.OracleClient

Public Class dMemberControl : Inherits DataCommon
    Private Const TableName As String = "MemberControl"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMemberControl"

#Region "Interface Methods"

    'Getting a record from the database and returing a DataTable object to the calling function.
    Public Function GetRecord(ByVal Code As Integer, Optional ByRef sQuery As String = "") As DataTable

        Try
            ' A blank sQuery is replaced by the default select for Code. Because sQuery is ByRef,
            ' the caller gets that SQL text back. A non-blank sQuery runs as given and Code is
            ' ignored.
            If sQuery.Trim = "" Then
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from MemberControl where code = " & Code
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordBySocietyType(ByVal pSocAcType As Short) As DataTable
        'This function gets the records for the society account type passed
        Try
            Dim sSQL As String
            sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from MemberControl where SocAcType = " & pSocAcType
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordBySocietyType", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordByMember(ByVal pMemAcType As Short) As DataTable
        'This function gets the records for the member account type passed
        Try
            Dim sSQL As String
            sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from MemberControl where MemAcType = " & pMemAcType
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByMember", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Only rows in the Added state get codes, numbered consecutively from GetNextCodeNo;
            ' modified rows keep theirs. Example: a next code of 40 with two added rows gives them
            ' 40 and 41.
            Dim CodeNo As Long = GetNextCodeNo(TableName)
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Code") = CodeNo
                    CodeNo += 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim sSQL As String
            ' AccountType is joined twice, once per type column, so a MemberControl row whose
            ' SocAcType or MemAcType has no matching AccountType code is left out of the list.
            sSQL = "select m.*, at1.AccountName as SocDescr, at2.AccountName as MemDescr from membercontrol M, AccountType at1, AccountType at2 " & _
                " where m.SocAcType = at1.Code and m.MemAcType = at2.Code Order By m.Code"
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

#End Region
End Class
