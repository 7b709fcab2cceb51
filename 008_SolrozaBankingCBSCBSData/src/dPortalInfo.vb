' Reads, saves and confirms rows of the PortalInfo table through the shared DataCommon helpers,
' building each SQL statement as a string. GetMaxCode supplies the next code for a new row,
' InsertUpdateRecord writes a DataTable back, and PortalRequestConfirmation sets a row's status.
' Every method rethrows failures wrapped by basGen.LANVOVEXError.
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Public Class dPortalInfo
    Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dUsers"
    Private Const TableName As String = "PortalInfo"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function GetRecord(ByVal intcode As Integer) As DataTable
        Try
            Dim sQueryString As String

            ' The rows are loaded first and then deleted by the same code, so the returned table
            ' is the only remaining copy and a second call for that code comes back empty.
            sQueryString = "select * from " & TableName & " where code = " & intcode
            GetRecord = OpenDataTable(sQueryString, TableName, True)
            sQueryString = "Delete from " & TableName & " where code = " & intcode
            ExecuteQuery(sQueryString, True, 180)
        Catch Excp As Exception
            Throw basGen.LANVOVEXError(Excp, "GetRecord", TableName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch Excp As Exception
            Throw basGen.LANVOVEXError(Excp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetMaxCode() As Integer
        Try
            Dim sQueryString As String
            
            ' When the table is empty Max(Code) is null and is replaced by 1000, giving 1001; with
            ' a highest code of 1005 the result is 1006.
            sQueryString = "select " & GetIsNullForSQL() & "(Max(Code),1000) + 1 From " & TableName & " "
            GetMaxCode = ExecuteScalar(sQueryString, True)
        Catch Excp As Exception
            Throw basGen.LANVOVEXError(Excp, "GetRecord", TableName, True)
        End Try
    End Function
    Public Function PortalRequestConfirmation(ByVal pCode As Integer) As Integer
        Try
            Dim sQueryString As String
            ' Status 1 is set for the given code, and the function returns ExecuteQuery's result
            ' as an Integer.
            sQueryString = "update PortalInfo set Status = 1 where Code = " & pCode & ""
            PortalRequestConfirmation = ExecuteQuery(sQueryString, True, 180)
        Catch Excp As Exception
            Throw basGen.LANVOVEXError(Excp, "PortalRequestConfirmation", TableName, True)
        End Try

    End Function
End Class
