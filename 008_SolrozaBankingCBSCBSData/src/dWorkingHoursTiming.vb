' Reads and maintains Processtime rows keyed by Code. New rows get their Code values from
' GetNextAutoNo when saved. DeleteRecord marks a row with status 9 instead of removing it, while
' GetRecord and GetList read rows without any status filter, so marked rows are still returned.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Imports System.Data
Imports System.Data.OracleClient
Public Class dWorkingHoursTiming
    Inherits DataCommon

#Region "Module Level Constants Declaration Section"

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dWorkingHoursTiming"

#End Region

    Protected Const TableName As String = "Processtime"
    Public Function GetRecord(ByVal intcode As Integer) As DataTable
        Try
            Dim sQuery As String
            sQuery = "select * from Processtime where code =" & intcode

            ' The table is returned with an empty name; InsertUpdateRecord sets the name before
            ' saving.
            Return OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim isAdded As Boolean = False
        Dim DeptCode As Long

        Try
            dt.TableName = TableName
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' The next number is fetched once, for the first added row, and then counted
                    ' up locally: if it is 5, three added rows get 5, 6 and 7, each written to
                    ' both Code and auto.
                    If DeptCode = 0 Then DeptCode = GetNextAutoNo(TableName, "Code")
                    dr("Code") = DeptCode
                    dr("auto") = DeptCode
                    DeptCode = DeptCode + 1
                End If
            Next

            isAdded = UpdateDataTable(dt, True)
            Return isAdded
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    Public Function DeleteRecord(ByVal pCode As Integer) As Boolean
        Try
            Dim sQuery As String
            sQuery = "update Processtime set status = 9 where Code = " & pCode & " "

            ' Whatever ExecuteQuery returns is discarded; the method reports True once the
            ' statement runs without an error.
            ExecuteQuery(sQuery, True, 180)
            Return True
        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "DeleteRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetNextCode() As Integer
        Try
            Return GetNextAutoNo(TableName, "Code")

        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetNextCode", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim dt As DataTable = Nothing

        Try
            Dim sQuery As String = String.Format("SELECT * FROM Processtime ORDER BY Code")
            dt = OpenDataTable(sQuery, TableName, True)

        Catch Excep As Exception
            Throw LANVOVEXError(Excep, "GetList", gModuleName, True)
        End Try
        Return dt
    End Function


End Class
