' Reads, saves and deletes paid-cheque rows in the ChequePaid table. Rows are found by account
' number and cheque number, optionally narrowed by ChequeAlpha. GetRecord returns matches as a
' DataTable, InsertUpdateRecord writes a changed table back, and DeleteChequePaidRecord removes
' one paid entry by its paid date.
Imports System.Transactions

Public Class dChequePaid
    Inherits DataCommon
    Private Const TableName As String = "ChequePaid"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChequePaid"

    Public Function GetRecord(ByVal AcNo As Double, ByVal ChqNo As Integer, Optional ByRef ChqAlpha As String = "", Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then sQuery = dbHelper.GetSelectQuery("chequepaid") & " where acno=" & AcNo & " and chequeno=" & ChqNo
            ' The ChequeAlpha filter is appended even to a caller-supplied query, so such a query
            ' must already end in a where condition. Quotes are doubled so the value stays inside
            ' the SQL literal.
            If Not ChqAlpha.Trim = "" Then sQuery = sQuery & " and chequealpha='" & ChqAlpha.Replace("'", "''") & "'"
            GetRecord = Me.OpenDataTable(sQuery, dChequePaid.TableName, True)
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

    Public Function DeleteChequePaidRecord(ByVal pAcno As Double, ByVal pChequeNo As Integer, ByVal pPaidDate As Date, ByVal pChequeAlpha As String) As Boolean
        Try
            Dim sqlQuery As String = "Delete From ChequePaid Where Acno=" & pAcno &
                " And ChequeNo=" & pChequeNo & " And PaidDate='" & GetDateStringForSQL(pPaidDate, False) & "'"
            ' String.Concat with an empty string turns a Nothing ChequeAlpha into an empty string,
            ' so null or blank leaves the alpha out of the filter. Both sides are upper-cased, so
            ' the match ignores case.
            If (String.Concat(pChequeAlpha, "").Trim() <> "") Then
                sqlQuery += " and UPPER(ChequeAlpha)='" & String.Concat(pChequeAlpha, "").Trim().ToUpper().Replace("'", "''") & "' "
            End If
            Me.ExecuteQuery(sqlQuery, True, 180)
            ' Returns True whenever the statement runs without throwing, even if no row matched.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteChequePaidRecord", gModuleName, True)
        End Try
    End Function

End Class
