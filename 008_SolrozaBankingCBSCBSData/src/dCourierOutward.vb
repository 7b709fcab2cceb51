' Reads, checks, saves and soft-deletes CourierOutward rows, each identified by a courier code and
' a POD number. GetRecord hides rows with Status 9, the mark that DeleteRecord sets. RecordExists
' counts every row with that pair regardless of status.
Option Strict Off
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Public Class dCourierOutward
    Inherits DataCommon

    Private Const TableName As String = "CourierOutward"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCourierOutward"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function GetRecord(ByVal pCourierCode As Integer, ByVal pPODNo As Integer) As DataTable
        Dim dtTemp As DataTable = Nothing
        Dim sQuery As String
        Try
            ' {1} and {2} take the courier code and POD number; both are Integers, so only digits
            ' are inserted.
            Dim sSelect As String = "SELECT " & GetFieldNames(TableName) & " FROM {0} WHERE CourierCode={1} AND PODNo={2} AND " & GetIsNullForSQL() & "(Status,0) <> 9 "
            sQuery = String.Format(sSelect, TableName, pCourierCode, pPODNo)
            dtTemp = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return dtTemp
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim BlnRet As Boolean = False
        Try
            BlnRet = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return BlnRet
    End Function

    Public Function RecordExists(ByVal pCourierCode As Integer, ByVal pPODNo As Integer) As Boolean
        Dim BlnRet As Boolean = False
        Dim strSql As String
        Dim CountVal As Object
        Try
            ' No status filter is applied, so a pair deleted through DeleteRecord still reports
            ' True.
            strSql = String.Format("SELECT COUNT(*) FROM {0} WHERE CourierCode={1} AND PODNo={2} ", TableName, pCourierCode, pPODNo)
            CountVal = ExecuteScalar(strSql, True)
            ' A DBNull scalar leaves the result False; otherwise any count above zero gives True.
            If Not IsDBNull(CountVal) Then
                If CInt(CountVal) > 0 Then BlnRet = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordExists", gModuleName, True)
        End Try
        Return BlnRet
    End Function

    Public Function DeleteRecord(ByVal pCourierCode As Integer, ByVal pPODNo As Integer) As Boolean
        Dim blnRet As Boolean = False
        Dim strSql As String
        Try
            ' Rows are kept and only Status becomes 9. True is returned whenever the update raises
            ' no exception, even if no row matched.
            strSql = String.Format("UPDATE {0} SET Status=9 WHERE CourierCode={1} AND PODNo={2} ", TableName, pCourierCode, pPODNo)
            ExecuteQuery(strSql, True, 180)
            blnRet = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
        Return blnRet
    End Function

End Class
