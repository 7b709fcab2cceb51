' Reads and saves the FxPolicyParameter rows and reads the TrfFxPLInBaseCurrency flag from that
' table. GetRecord returns every row. IsTrfFxPLAcnoinBaseCurrency reads only the first value the
' scalar query returns.
Imports Solroza.Banking.General
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dFxPolicyParameter
    Inherits DataCommon

#Region "Class Specific variables "
    'Class Specific variables 
    Private Const TableName As String = "FxPolicyParameter"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFxPolicyParameter"
    Private Const vcBillsCtrlTable As String = "BillsControl"

#End Region

#Region "Class Specific Functions"
    Public Function GetRecord() As DataTable
        Try
            Dim SQry As String
            SQry = "Select * from FxPolicyParameter"
            Return OpenDataTable(SQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        '  For saving a new or updating an existing record available in the data table
        Try

            If dt.Rows.Count <> 0 Then
                ' On Oracle every row in the table, not only the added ones, gets a fresh Auto
                ' from SEQ_FXPOLICYPARAMETER before saving. On other databases Auto is left as it
                ' is.
                If DBType = DataBaseTypeEnum.Oracle Then
                    For Each r As DataRow In dt.Rows
                        r("Auto") = GetNextSequenceValue("SEQ_FXPOLICYPARAMETER")
                    Next
                End If
            End If

            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function IsTrfFxPLAcnoinBaseCurrency() As Boolean
        Dim obj As Object

        Try
            Dim sSql As String

            If DBType = DataBaseTypeEnum.Oracle Then
                sSql = "select  nvl(TrfFxPLInBaseCurrency,0) from FxPolicyParameter"
            Else
                sSql = "select  isnull(TrfFxPLInBaseCurrency,0) from FxPolicyParameter"
            End If

            ' If the table has no rows, Nothing comes back and the result is False. A null flag is
            ' read as 0 and so gives False, and any nonzero value gives True.
            obj = ExecuteScalar(sSql, True)
            If IsNothing(obj) Then Return False
            Return CBool(obj)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsTrfFxPLAcnoinBaseCurrency", gModuleName, True)
        Finally
            obj = Nothing
        End Try
    End Function

#End Region

End Class
