' Reads GeneralLedger rows by account number, or with a query supplied by the caller, and saves
' changes through UpdateDataTable. Errors are rethrown through LANVOVEXError with the method name
' and gModuleName.
Imports Solroza.Banking.General
Imports Solroza.Banking.CBS.Enums

Public Class dGeneralLedger
    Inherits DataCommon

#Region "Private Vars"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGeneralLedger"
    Protected Const TableName As String = "GeneralLedger"
#End Region

#Region "Class Specific Functions"
    'Class Specific Functions

    Public Function GetRecord(ByRef AccountID As Double, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        '  Get Single Record based on A Primary Key
        'Optional argument sQuery , if passed can execute a general run query
        Try
            Dim SQry As String
            ' A blank sQuery selects by Acno, and a Nothing sQuery makes Trim throw. A supplied
            ' query replaces the lookup and AccountID is ignored.
            If sQuery.Trim = "" Then
                SQry = dbHelper.GetSelectQuery(TableName) & " where Acno = " & AccountID
            Else
                SQry = sQuery
            End If

            Return OpenDataTable(SQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' No key is assigned here, so rows are saved exactly as their RowState and values
            ' stand.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
#End Region

End Class
