' Reads, saves and lists lost inward cheque entries in the LostInwardChqTrn table.
' InsertUpdateRecord numbers new rows from GetNextAutoNo before UpdateDataTable writes them. Two
' lists split the pending entries by where they were raised: GetListForHOAuthorisation returns
' head-office entries, with an optional user-department filter, and
' GetListForBranchLevelAuthorisation returns the remaining entries for one branch.
Imports System.Data
Public Class dLostInwardChqTrn
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLostInwardChqTrn"
    Protected Const TableName As String = "LostInwardChqTrn"

    ''' <summary>
    ''' A supplied sQuery replaces the default query on auto, and lgAuto is then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            GetRecord = OpenDataTable(If(IsNothing(sQuery), "Select " & dbHelper.GetFieldNames(TableName) & " from LostInwardChqTrn where auto=" & lgAuto, CStr(sQuery)), TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim lgNextAuto As Double
            Dim lrRow As DataRow

            ' With a starting value of 8 and three Added rows, the rows get 8, 9 and 10; other
            ' rows are left as loaded.
            lgNextAuto = GetNextAutoNo(TableName)

            For Each lrRow In rs.Rows
                If lrRow.RowState = DataRowState.Added Then
                    lrRow.Item("auto") = lgNextAuto
                    lgNextAuto += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetListForHOAuthorisation(ByVal intHOInd As Short, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rsData As New DataTable
        Dim lgUserDeptCode As Integer
        Dim lobjDBranchMaster As New dBranchMaster
        Dim sQuery As String
        Dim strUserSql As String = ""
        Try
            ' pBranchCode only picks the branch settings row; with its default of 0 the row for
            ' code 0 is read, and Rows(0) needs that row to exist.
            rsData = lobjDBranchMaster.GetRecord(pBranchCode, Nothing)
            If Not IsDBNull(rsData.Rows(0).Item("UserDeptWiseAutho")) Then
                ' When the flag is 1, the caller pSpr must have a department code above 0, or an
                ' empty table is returned; otherwise the department clause stays empty.
                If rsData.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    lgUserDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    'Is Specialisation Check Required.
                    If lgUserDeptCode > 0 Then
                        strUserSql = " and u.userdeptcode=" & lgUserDeptCode & " "
                    Else
                        Return New DataTable
                    End If
                End If

            End If

            ' Head-office entries need ishoentry=1 exactly and a matching hoind, while status and
            ' authorised go through GetIsNullForSQL so that a null counts as 0; no branch filter
            ' is applied here.
            sQuery = "select l.auto,l.branchcode,l.pages,l.series,l.startno,l.noofbooks,u.alphacode,l.operator from LostInwardChqTrn l,users u where u.code=l.operator and " _
            & GetIsNullForSQL() & "(l.status,0)<>9 and " & GetIsNullForSQL() & "(l.authorised,0)=0 and l.ishoentry=1 and l.hoind=" & intHOInd
            sQuery += strUserSql
            GetListForHOAuthorisation = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForHOAuthorisation", gModuleName, True)
        End Try
    End Function

    Public Function GetListForBranchLevelAuthorisation(ByVal lgBranchId As Integer) As DataTable
        Dim sQuery As String
        Try
            ' Here a null ishoentry counts as 0, so entries never marked as head-office ones fall
            ' into this branch list, and no department filter is applied.
            sQuery = "select l.auto,l.branchcode,l.pages,l.series,l.startno,l.noofbooks,u.alphacode,l.operator from LostInwardChqTrn l,users u where u.code=l.operator and " _
            & GetIsNullForSQL() & "(l.status,0)<>9 and " & GetIsNullForSQL() & "(l.authorised,0)=0 and " & GetIsNullForSQL() _
            & "(l.ishoentry,0)=0  and l.branchcode=" & lgBranchId
            GetListForBranchLevelAuthorisation = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForBranchLevelAuthorisation", gModuleName, True)
        End Try
    End Function

End Class
