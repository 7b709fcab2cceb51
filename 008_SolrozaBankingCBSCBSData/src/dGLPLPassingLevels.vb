' Reads and saves passing-level rows keyed by account, level code and currency, and derives the
' limit a user may pass for one kind of transaction. Single rows go through the inherited table
' helpers for loading and updating. The full listing joins level descriptions in the current UI
' language to the account's rows. The per-user limit goes from the operator's Users row to its
' passing level and reads one limit column picked from the transaction nature and inter-branch
' flag. Failures are rethrown wrapped with a method and module name.
Imports Microsoft.VisualBasic
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient
Public Class dGLPLPassingLevels
    Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGLPLPassingLevels"
    Private Const TableName As String = "GLPLPassingLevels"

    Public Function GetRecord(ByVal pAcNo As Long, ByVal pPassingLevel As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim strSQL As String
        Try
            strSQL = dbHelper.GetSelectQuery(TableName) & " WHERE AcNo=" & pAcNo & " and Code = " & pPassingLevel & " AND UPPER(CurrencyCode)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "'"
            Return OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetGLPLAllLevels(ByVal pAcNo As Long, ByVal pCurrencyCode As String) As DataTable
        Dim strSQL As String
        Dim strLang As String
        Try
            strLang = String.Empty
            ' The UI culture name picks the description language; an empty name falls back to
            ' en-US, and the result is upper-cased (en-GB becomes EN-GB) before it is passed to
            ' GetSubQueryForLang.
            strLang = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim
            If String.IsNullOrEmpty(strLang) Then
                strLang = "en-US"
            End If
            strLang = strLang.ToUpper.Trim
            ' The right outer join keeps every level description even where the account has no row
            ' in this currency, giving one row per level with null table columns for unset levels;
            ' the account and currency filters sit in the ON clause rather than a WHERE so they
            ' don't drop those rows.
            strSQL = "SELECT LevelDesc.Code As LevelCode,LevelDesc.Descr AS Name," & _
            dbHelper.GetFieldNames(TableName, "a") & " FROM GLPLPassingLevels a " & _
            "RIGHT OUTER JOIN " & GetSubQueryForLang("LevelDesc", strLang) & _
            "  ON a.Code=LevelDesc.Code AND a.acno={0} AND UPPER(a.CurrencyCode)='{1}' ORDER BY LevelDesc.Code"
            strSQL = String.Format(strSQL, pAcNo, pCurrencyCode.ToUpper.Replace("'", "''"))
            Return OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllLevels", gModuleName)
        End Try
    End Function

    Public Function GetGLPLPassingLimitForUser(ByVal pAcNo As Long, ByVal pCurrency As String _
                                               , ByVal pOperatorId As Integer, ByVal pOption As EnumClass.TransactionNatureEnum _
                                               , ByVal blnIsInterBr As Boolean) As Decimal
        Dim strSQL As String
        Dim str As String = String.Empty
        Dim obj As Object
        Try
            ' Each transaction nature maps to a limit column, with an IB prefix when inter-branch;
            ' for example, TransferDebit with blnIsInterBr True reads IBDebitTransfer. A value not
            ' listed leaves str empty.
            Select Case pOption
                Case EnumClass.TransactionNatureEnum.CashCredit
                    If blnIsInterBr Then str = "IBCreditCash" Else str = "CreditCash"
                Case EnumClass.TransactionNatureEnum.ClearingCredit
                    If blnIsInterBr Then str = "IBCreditClearing" Else str = "CreditClearing"
                Case EnumClass.TransactionNatureEnum.TransferCredit
                    If blnIsInterBr Then str = "IBCreditTransfer" Else str = "CreditTransfer"
                Case EnumClass.TransactionNatureEnum.CashDebit
                    If blnIsInterBr Then str = "IBDebitCash" Else str = "DebitCash"
                Case EnumClass.TransactionNatureEnum.ClearingDebit
                    If blnIsInterBr Then str = "IBDebitClearing" Else str = "DebitClearing"
                Case EnumClass.TransactionNatureEnum.TransferDebit
                    If blnIsInterBr Then str = "IBDebitTransfer" Else str = "DebitTransfer"
            End Select
            strSQL = "SELECT a." & str & " FROM GLPLPassingLevels a " & _
                    " inner join Users u  on u.PassingLevel=a.Code " & _
                    " where u.code=" & pOperatorId & " and a.AcNo=" & pAcNo & " and UPPER(a.currencycode)='" & Replace(UCase(Trim(pCurrency)), "'", "''") & "'"
            obj = ExecuteScalar(strSQL)
            Return CDec(Val(obj))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGLPLPassingLimitForUser", gModuleName)
        End Try
    End Function
End Class
