' Reads and writes rows of the AcOpenBulkDetails table through the DataCommon helpers it inherits.
' GetRecord and GetRS build SELECT text on top of GetSelectQuery and load it with OpenDataTable.
' InsertUpdateRecord numbers newly added rows from GetNextAutoNo before saving them with
' UpdateDataTable. GetNextBatchId reads the highest BatchId and adds one. Every method rethrows
' any failure through LANVOVEXError with its own name and the module constant.
Option Strict Off

Imports System.Data

Public Class dAcOpenBulkDetails
    Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAcClosing"
    Private Const TableName As String = "AcOpenBulkDetails"

    ''' <summary>
    ''' A non-empty sQuery is run as given and auto_Renamed is then ignored; otherwise the single
    ''' row with that Auto value is selected.
    ''' </summary>
    Public Function GetRecord(ByVal auto_Renamed As Short, Optional ByRef sQuery As String = "") As DataTable
        Dim strSQL As String
        Try
            If sQuery = "" Then
                strSQL = GetSelectQuery(TableName) & " where Auto = " & auto_Renamed
            Else
                strSQL = sQuery
            End If
            GetRecord = OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim iAuto As Integer
            ' Only one number is fetched, and later added rows take consecutive values from it.
            ' For example, a start of 40 and three added rows gives 40, 41 and 42, while rows that
            ' were already loaded keep their Auto.
            iAuto = GetNextAutoNo(TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = iAuto
                    iAuto = iAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Each filter is ANDed after the fixed Auto &gt; 0 clause, so any mix of them, or none, still
    ''' gives valid SQL. A branch code of 0 means all branches. A missing, non-date or default-date
    ''' bound leaves that end of the OpeningDate range open, and both bounds are inclusive.
    ''' </summary>
    Public Function GetRS(ByVal pBranchCode As Short, Optional ByVal StDate As Object = Nothing, Optional ByVal EndDate As Object = Nothing) As DataTable
        Dim sSQy As String
        Dim strQuery As String = ""
        Try
            If pBranchCode <> 0 Then
                strQuery = strQuery & " and BranchCode = " & pBranchCode & " "
            End If
            If StDate IsNot Nothing AndAlso IsDate(StDate) AndAlso StDate <> CDate(Nothing) Then
                strQuery = strQuery & " and OpeningDate >= '" & CDate(StDate).ToString(SQLDATEFORMAT) & "' "
            End If
            If EndDate IsNot Nothing AndAlso IsDate(EndDate) AndAlso EndDate <> CDate(Nothing) Then
                strQuery = strQuery & " and OpeningDate <= '" & CDate(EndDate).ToString(SQLDATEFORMAT) & "' "
            End If
            sSQy = GetSelectQuery(TableName) & " Where Auto > 0 " & strQuery
            GetRS = OpenDataTable(sSQy, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRS", gModuleName)
        End Try
    End Function
    Public Function GetNextBatchId() As Integer
        Dim dt As DataTable
        Try
            ' MAX over an empty table yields NULL, which the DBNull check below turns into 1, so
            ' the first batch ever created is 1.
            dt = OpenDataTable("select max(BatchId)+ 1 as NewValue from AcOpenBulkDetails", TableName)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                GetNextBatchId = IIf(IsDBNull(dt.Rows(0)(0)), 1, dt.Rows(0)(0))
            Else
                GetNextBatchId = 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchId", gModuleName)
        Finally
            dt = Nothing
        End Try
    End Function
End Class
