''' <summary>
''' Reads and saves Haj account parameters for each currency, and checks account numbers against
''' Accounts. CheckHajAcNo and CheckBankHajAcNo differ only in the BaseType they require,
''' HajBaseType or BankBaseType.
''' </summary>
Public Class dHajAcParameter
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dHajAcParameter"
    ' Table related Constants
    Protected Const TableName As String = "HajAccountParameter"
    Protected Const HajBaseType As Integer = 3
    Protected Const BankBaseType As Integer = 1
    Public Function GetRecord(ByVal CurrencyCode As String) As DataTable
        Try
            ' Both sides are upper-cased, so the currency match ignores case. Single quotes are
            ' doubled so the value stays inside the SQL literal.
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) & " where upper(CurrencyCode)='" & CurrencyCode.ToUpper.Replace("'", "''") & "'"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' No keys are assigned here; the table's row states alone decide what UpdateDataTable
            ' writes.
            Return UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function CheckHajAcNo(ByVal AcNo As Double, ByVal CurrencyCode As String) As DataTable
        Try
            Dim sSql As String
            ' Returns the account's name when the number belongs to an account of the Haj base
            ' type in that currency whose status is not 9 (a null counts as 0). An empty table
            ' means one of these tests failed.
            sSql = "SELECT  Name " & _
                   " FROM  Accounts " & _
                    " WHERE   Acno = " & AcNo & _
                    " AND BaseType = " & HajBaseType & _
                    " and upper(CurrencyCode)='" & CurrencyCode.ToUpper.Replace("'", "''") & "'" & _
                    " and   " & GetIsNullForSQL() & "(status,0)<>9"

            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckHajAcNo", gModuleName)
        End Try
    End Function

    Public Function CheckBankHajAcNo(ByVal AcNo As Double, ByVal CurrencyCode As String) As DataTable
        Try
            Dim sSql As String
            ' Same test as CheckHajAcNo, but the account must have the bank base type instead.
            sSql = "SELECT  Name " & _
                   " FROM  Accounts " & _
                    " WHERE   Acno = " & AcNo & _
                    " AND BaseType = " & BankBaseType & _
                    " and upper(CurrencyCode)='" & CurrencyCode.ToUpper.Replace("'", "''") & "'" & _
                    " and   " & GetIsNullForSQL() & "(status,0)<>9"

            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckBankHajAcNo", gModuleName)
        End Try
    End Function

End Class
