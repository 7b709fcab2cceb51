' Reads, saves and lists loose cheque queue entries in the LooseChequeQueue table. New rows are
' numbered from GetNextAutoNo before UpdateDataTable writes the table. GetListForAuthorisation
' first reads the branch settings through dBranchMaster, and when department-wise authorisation is
' on, it limits the pending list to operators in the same user department as pSpr.
Imports System.Data
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Public Class dLooseChequeQueue
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLooseChequeQueue"
    Protected Const TableName As String = "LooseChequeQueue"

    ''' <summary>
    ''' A supplied sQuery replaces the default single-row query on Auto.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            GetRecord = OpenDataTable(If(IsNothing(sQuery), _
                                "Select " & dbHelper.GetFieldNames(TableName) & " From LooseChequeQueue Where Auto=" & pAutoNo, CStr(sQuery)), TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim lgNextAuto As Double
            Dim lrRow As DataRow

            ' Added rows take consecutive numbers from the starting value in row order, and rows
            ' in any other state keep their auto.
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

    Public Function GetListForAuthorisation(ByVal pBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rsData As New DataTable
        Dim lgUserDeptCode As Integer
        Dim lobjDBranchMaster As New dBranchMaster
        Dim sQuery As String
        Dim strUserSql As String = ""
        Try
            ' pBranchId is used only to fetch this settings row, and Rows(0) expects the branch to
            ' exist.
            rsData = lobjDBranchMaster.GetRecord(pBranchId, Nothing)
            If Not IsDBNull(rsData.Rows(0).Item("UserDeptWiseAutho")) Then
                ' With the flag at 1, a user whose department code is 0 or null gets an empty
                ' table instead of an unfiltered list; a null flag or any other value leaves the
                ' list unfiltered.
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

            ' Pending entries are those with Authorised=0 and a Status other than 9, with a null
            ' Status counting as 0; they are joined to Users for the operator's AlphaCode and
            ' returned in ascending Auto order.
            sQuery = "Select L.Auto,L.Pages,L.Series,L.StartNo,L.NoofBooks,L.EntryDate,U.AlphaCode,L.Operator From LooseChequeQueue L,Users U " & _
                    "Where U.Code=L.Operator And L.Authorised=0 And " & GetIsNullForSQL() & "(L.Status,0)<>9 " & strUserSql & " Order By L.Auto"
            GetListForAuthorisation = OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function

End Class
