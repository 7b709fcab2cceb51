' Stores and reads guarantee extension history rows by building SQL strings and passing them to
' the DataCommon query and update helpers. A row is pending while its validind is 0 or null. New
' rows get sequential auto numbers before they are saved. Pending rows for an account and
' guarantee are later stamped with a validity indicator, an operator and a date. Every failure is
' wrapped by LANVOVEXError and rethrown.
Imports System.Data.OracleClient
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums
Public Class dGuaranteeExtendHistory : Inherits DataCommon
    Private Const TableName As String = "GuaranteeExtendHistory"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGuaranteeExtendHistory"
    Public Function GetRecord(ByRef pAutoNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            ' A non-empty sQuery replaces the default select completely, so pAutoNo is then
            ' ignored.
            If IsNothing(sQuery) OrElse String.IsNullOrEmpty(sQuery) Then
                sSQL = dbHelper.GetSelectQuery(TableName) & " where Auto=" & pAutoNo
            Else
                sSQL = sQuery
            End If
            Return OpenDataTable(sSQL, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordToRestoreOrgData(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer) As DataTable
        Try
            Dim sSQL As String
            ' Returns only pending rows (validind null or 0) for this account and guarantee.
            sSQL = dbHelper.GetSelectQuery(TableName) & " where Acno=" & pAcno & " and GuaranteeNo=" & pGuaranteeNo & " and (validind is null or validind = 0)"
            Return OpenDataTable(sSQL, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecordToRestoreOrgData", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim dr As DataRow
            Dim pAutoNo As Long = 0
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' The first added row takes GetNextAutoNo and each later added row takes the
                    ' previous value plus one, e.g. 50 gives 50, 51, 52 for three new rows.
                    ' Modified or unchanged rows keep their auto.
                    If pAutoNo = 0 Then
                        pAutoNo = GetNextAutoNo(TableName)
                    Else
                        pAutoNo = pAutoNo + 1
                    End If
                    dr.Item("auto") = pAutoNo
                End If
            Next
            ' The auto values are assigned before the save so that inserted rows carry them.
            Return UpdateDataTable(dt, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function UpdateValidIndicator(ByVal pAcno As Double, ByVal pGuaranteeNo As Int64, _
                                ByVal pOperator As Int16, _
                                ByVal pValidInd As Int16, _
                                ByVal pWorkingDate As Object) As Boolean
        Try
            Dim sQuery As String
            ' Only pending rows are stamped, and validated rows stay untouched. pWorkingDate must
            ' convert through CDate or the call throws.
            sQuery = "update guaranteeextendhistory set validind=" & CStr(CInt(pValidInd)) & ",authodate='" & GetDateStringForSQL(CDate(pWorkingDate), False) & "',authospr=" & CStr(CInt(pOperator)) & " where acno=" & pAcno & " and guaranteeno=" & pGuaranteeNo & " and (validind=0 or validind is null)"
            Me.ExecuteQuery(sQuery, True, TRAN.GuaranteeSanctionVerifyReject)
            ' Returns True without checking how many rows were updated, and errors come back as
            ' exceptions.
            Return True
        Catch exp As Exception
            Throw LANVOVEXError(exp, "UpdateValidIndicator", gModuleName, True)
        End Try
    End Function

End Class
