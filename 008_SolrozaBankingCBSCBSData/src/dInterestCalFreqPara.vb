' Reads, saves and deletes interest calculation frequency parameter rows keyed by account type and
' currency code, and looks up an account type's base type. The lookups and the delete trim the
' currency code, upper-case it and double its single quotes, then compare it with the upper-cased
' column, so stored case does not matter. Each method rethrows any failure wrapped by
' LANVOVEXError with its own name and the module name.
Option Strict On
Option Explicit On


Imports System.data
Public Class dInterestCalFreqPara
    Inherits DataCommon
    Private Const TableName As String = "INTERESTCALCFREQPARA"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInterestCalFreqPara"

    Public Function GetRecord(ByVal AcType As Long, ByVal CurrenyCode As String) As DataTable
        Try
            Dim sQuery As String

            ' The match is case-insensitive on both sides: " usd" and "USD" both become USD, and a
            ' code such as O'X becomes O''X inside the literal.
            sQuery = dbHelper.GetSelectQuery(TableName) _
                    & " where AcType =" & AcType _
                    & " and Upper(CurrencyCode) = '" & CStr(CurrenyCode & "").Trim.ToUpper().Replace("'", "''") & "' "
            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' The table goes straight to UpdateDataTable, and because it is passed ByRef, any
            ' change the helper makes to it reaches the caller.
            Return UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetBaseType(ByVal AcType As Long, ByVal CurrencyCode As String) As Long

        Try
            Dim DT1 As New DataTable
            ' Reads BaseType from AccountType, where the account type is matched on Code rather
            ' than on AcType, with the same case-insensitive currency match.
            DT1 = OpenDataTable("SElect BaseType from AccountType where Code = " & AcType & " and UPPER(CurrencyCode) = '" & CStr(CurrencyCode & "").Trim.ToUpper().Replace("'", "''") & "' ", "", True)
            ' Only the first row is read. With no match, or with a value Val cannot read as a
            ' number, the result is 0.
            If DT1.Rows.Count <> 0 Then
                Return CLng(Val(DT1.Rows(0)(0).ToString()))
            End If
            Return 0

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseType", gModuleName, True)
        End Try
    End Function

    Public Function DeleteRecord(ByVal AcType As Long, ByVal CurrencyCode As String) As Boolean
        Try
            ' The column is upper-cased here too, so stored case does not matter. Returns
            ' True only when ExecuteQuery reports a nonzero result.
            If ExecuteQuery("Delete from INTERESTCALCFREQPARA where AcType = " & AcType & " and Upper(CurrencyCode) = '" & CStr(CurrencyCode & "").Trim.ToUpper().Replace("'", "''") & "' ", True, 180S) <> 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function
End Class
