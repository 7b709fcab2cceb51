' Reads and saves TDLink rows by account number, and deactivates a link by moving its rows into
' TDLinkDeActivate. DeActivateFlexi copies the rows first and runs the delete only after the copy
' has written rows, so nothing is removed unless a copy was made.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dTDLink
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTDLink"
    Protected Const TableName As String = "TDLink"

    Public Function GetRecord(ByVal AcNo As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            ' Only Nothing selects the default query by Acno. Any other value, including an empty
            ' string, is used as the SQL text itself.
            If IsNothing(sQuery) Then
                sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from TDLink where Acno = " & AcNo
            Else
                sSQL = sQuery
            End If
            GetRecord = OpenDataTable(sSQL, TableName, True)
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function DeActivateFlexi(ByVal acno As Object) As Boolean
        Dim nSQL As String = ""
        Try
            ' CDec with the invariant culture writes the account number without grouping and with
            ' a dot as the decimal separator, whatever the server's locale, so the SQL text reads
            ' the same everywhere.
            Dim nAcNo As String = CDec(acno).ToString(Globalization.CultureInfo.InvariantCulture)
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.Oracle
                    ' On Oracle the sequence value is inserted as the first column, ahead of all
                    ' TDLink columns. On SQL Server the TDLink columns are copied as they are.
                    nSQL = "insert into TDLinkDeActivate select SEQ_TDLinkDeActivate.nextval,T.* from TDLink T where T.acno=" & nAcNo
                Case EnumClass.DataBaseTypeEnum.SQLServer
                    nSQL = "insert into TDLinkDeActivate select * from TDLink where acno=" & nAcNo
            End Select
            If ExecuteQuery(nSQL, True, 180) > 0 Then
                nSQL = "delete from TDLink where acno=" & nAcNo
                ' True is returned only when both the copy and the delete affected rows. Otherwise
                ' the function ends without a Return and yields False.
                If ExecuteQuery(nSQL, True, 180) > 0 Then
                    Return True
                End If
            End If
        Catch e As Exception
            Throw basGen.LANVOVEXError(e, "DeActivateFlexi", gModuleName, True)
        End Try
    End Function
End Class
