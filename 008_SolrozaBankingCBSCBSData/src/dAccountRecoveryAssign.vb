' Data access for the AccountRecoveryMst table. It reads records by their Auto number or by
' account number. It also saves a DataTable, giving each added row the next Auto number.
Imports System.Data
Imports System.Data.OleDb
Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Public Class dAccountRecoveryAssign
    Inherits DataCommon
    Const TableName As String = "AccountRecoveryMst"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAccountRecoveryAssign"
#Region "AccountRecoveryMst"

    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As DataTable
        Try
            Dim pSelectQuery As String = dbHelper.GetSelectQuery(TableName) + " where Auto= " + CStr(pAutoNo)
            GetRecordByAuto = OpenDataTable(pSelectQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim pNextAuto As Integer
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' The next Auto number is fetched only when the first added row is found, and
                    ' later added rows take consecutive numbers.
                    If pNextAuto = 0 Then pNextAuto = GetNextAutoNo(TableName)
                    dr("Auto") = pNextAuto
                    pNextAuto += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' An account number can match several rows, and all of them are returned.
    ''' </summary>
    Public Function GetRecordByAcNo(ByVal pAcNo As Long) As DataTable
        Try
            Dim pQuery As String
            ' Both branches build the same query text, so the result does not depend on the
            ' database type.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                pQuery = "Select " + dbHelper.GetFieldNames(TableName) + " From AccountRecoveryMst where AcNo= " + CStr(pAcNo)
            Else
                pQuery = "Select " + dbHelper.GetFieldNames(TableName) + " From AccountRecoveryMst where AcNo= " + CStr(pAcNo)
            End If
                GetRecordByAcNo = OpenDataTable(pQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName, True)
        End Try
    End Function
#End Region


End Class
