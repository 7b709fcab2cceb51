' Reads and saves rows of the DPGRePaymentSchd table. GetRecord fetches one row by Auto or runs a
' query the caller supplies, GetRecords fetches every row of one account and guarantee number, and
' InsertUpdateRecord numbers added rows before saving them with UpdateDataTable.
Imports Solroza.Banking.CBS.Enums

Public Class dDPGRePaymentSchd
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDPGRePaymentSchd"
    Protected Const TableName As String = "DPGRePaymentSchd"

    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim subquery As String
        Try
            ' A non-blank sQuery is run as given and pAuto is ignored. sQuery must not be Nothing,
            ' since Trim is called on it.
            If sQuery.Trim = "" Then
                subquery = GetSelectQuery("DPGRepaymentSchd") + " where Auto = " + CStr(pAuto)
            Else
                subquery = sQuery
            End If
            Return OpenDataTable(subquery, dt, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bSuccess As Boolean
        Dim nAutoNo As Integer
        Try
            ' GetNextAutoNo is called even when no row is added. Added rows then take consecutive
            ' numbers starting from its result.
            nAutoNo = GetNextAutoNo(TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = nAutoNo
                    nAutoNo += 1
                End If
            Next
            bSuccess = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
        Return bSuccess
    End Function

    Public Function GetRecords(ByVal pAcno As Long, ByVal pGuarNo As Integer) As DataTable
        Try
            ' No Status filter is applied, so every row for the account and guarantee number is
            ' returned.
            Dim subquery As String = GetSelectQuery("DPGRepaymentSchd") + " where AcNo = " + CStr(pAcno) + " And GuaranteeNo = " + CStr(pGuarNo)
            Return OpenDataTable(subquery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", gModuleName)
        End Try
    End Function

End Class
