' Looks up, saves and lists ConstituentUsers rows, each keyed by a bank code and a user ID.
' IsDuplicate reuses the GetRecord lookup with unauthorised users included, so a user ID that is
' pending authorisation already blocks a second entry for the same bank. Built queries leave out
' rows with Status 9, and a null Status or Authorised counts as 0.
Option Strict Off

Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSObjects
Imports Solroza.Banking.CBS.Functions.frmMessage.eMsgType
Public Class dConstituentUsers : Inherits DataCommon

    Public Sub New()
        MyBase.New()
    End Sub

    Private Const TableName As String = "ConstituentUsers"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dConstituentUsers"

    ''' <summary>
    ''' A non-blank sQuery is run as given, and the other arguments are ignored. A blank one is
    ''' replaced with the built query, and because sQuery is ByRef the caller receives that text
    ''' back.
    ''' </summary>
    Public Function GetRecord(ByVal pConstBank As Short, ByVal pUserID As String, Optional ByVal GetUnAuthorisedUserAlso As Boolean = False, Optional ByRef sQuery As String = "") As DataTable
        Try

            If sQuery.Trim() = "" Then
                If GetUnAuthorisedUserAlso = True Then
                    ' Single quotes in the user ID are doubled so it stays one SQL string literal;
                    ' for example, ab'c becomes 'ab''c'.
                    sQuery = GetSelectQuery(TableName) & " where " & GetIsNullForSQL() & "(Status,0) <> 9 and BankCode = " & pConstBank & " and UserID = '" & Replace(pUserID, "'", "''") & "'"
                Else
                    sQuery = GetSelectQuery(TableName) & " where " & GetIsNullForSQL() & "(Authorised,0) = 1 and " & GetIsNullForSQL() & "(Status,0) <> 9 and BankCode = " & pConstBank & " and UserID = '" & Replace(pUserID, "'", "''") & "'"
                End If

            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function IsDuplicate(ByVal pConstBank As Short, ByVal pUserID As String) As Boolean
        Dim dtTempTable As New DataTable
        Try
            ' Includes users who are not yet authorised, so pending users are counted as duplicates.
            dtTempTable = GetRecord(pConstBank, pUserID, True)
            ' Any nonzero row count converts to True. With no rows the function ends without
            ' assigning a result, so it returns False.
            If dtTempTable.Rows.Count Then Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDuplicate", gModuleName, True)
        End Try
    End Function

    Public Function GetUnauthorisedUsersList(Optional ByVal pConstBank As String = "") As DataTable
        Dim sQuery As String
        Dim dtTemp As New DataTable
        Try
            ' Joins ConstituentBank to add the bank name. A null Authorised counts as 0, so those
            ' users are listed as unauthorised.
            sQuery = " Select b.Name as BankName, u.* from ConstituentBank B, ConstituentUsers U where B.BankCode = U.BankCode and " & GetIsNullForSQL() & "(U.Authorised,0) = 0 And " & GetIsNullForSQL() & "(U.Status,0) <> 9 "
            If pConstBank.Trim() <> "" Then
                ' CLng throws on non-numeric text, and the error is rethrown through
                ' LANVOVEXError.
                sQuery = sQuery & " and U.BankCode = " & CLng(pConstBank)
            End If
            dtTemp = OpenDataTable(sQuery, TableName, True)
            Return dtTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnauthorisedUsersList", gModuleName, True)
        End Try
    End Function

End Class
