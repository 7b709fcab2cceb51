' Reads and saves operator access rights in AcAccessRights, each keyed by operator, account number
' and CrDr side. Each method builds its own SQL and hands it to OpenDataTable, ExecuteScalar or
' UpdateDataTable from DataCommon. GetRecord and IsValidAcForAccess filter on the same three
' values, so a right applies only to that exact combination. Any failure is rethrown through
' LANVOVEXError with the method name and gModuleName.
Imports System.Data
Public Class dAcAccessRights
    Inherits DataCommon

#Region "Class Level Variables & Constants"
    Private Const TableName As String = "AcAccessRights"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAcAccessRights"
#End Region


    ''' <summary>
    ''' Returns the matching rows, which is empty when the operator has no right for that account
    ''' and side.
    ''' </summary>
    Public Function GetRecord(ByVal operatorId As Integer, ByVal acNo As Long, ByVal crDr As Short) As DataTable
        Dim dt As DataTable = Nothing
        Try
            Dim sQuery As String = String.Format("SELECT * FROM {0} WHERE OperatorId={1} and acno={2} and crdr= {3}", TableName, operatorId, acNo, crDr)
            dt = OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return dt
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bResult As Boolean = False
        Try
            bResult = UpdateDataTable(dt)
            InsertUpdateRecord = bResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The inner join with users drops any right whose OperatorId has no users.Code. CrDrDescr is
    ''' 'Credit' for 1, 'Debit' for 2 and null for any other CrDr.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim dt As New DataTable
        Try
            Dim sQuery As String = String.Format("SELECT U.AlphaCode,OperatorId,AcNo,CrDr,case Crdr when 1 then 'Credit' when 2 then 'Debit' end CrDrDescr " & _
                                                 " FROM AcAccessRights A inner join users U on A.OperatorId = U.Code  ")
            dt = OpenDataTable(sQuery)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' ExecuteScalar yields the OperatorId of a matching row, so the result is True only when such
    ''' a row exists and that id is above zero.
    ''' </summary>
    Public Function IsValidAcForAccess(ByVal operatorId As Integer, ByVal acNo As Long, ByVal crDr As Short) As Boolean
        Dim ret As Integer = 0
        Try
            Dim sSql = String.Format("SELECT operatorId FROM {0} WHERE operatorId={1} and acno={2} and crdr= {3}", TableName, operatorId, acNo, crDr)
            ret = ExecuteScalar(sSql)
            If ret > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAcForAccess", gModuleName)
        End Try
    End Function
End Class
