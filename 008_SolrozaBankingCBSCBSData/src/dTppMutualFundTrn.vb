' Reads and writes rows of the TppMutualFundTrn table through the inherited DataCommon helpers.
' The two lookups follow one pattern: they build a SELECT for a single transaction date and one
' key column unless the caller supplies the SQL, then open it as a DataTable. Saving gives new
' rows consecutive Auto values and then passes the table to UpdateDataTable.
Option Strict Off
Option Explicit On

Imports System.Data.Common
Public Class dTPPMutualFundTrn
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
   
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTppMutualFundTrn"
    Protected Const TableName As String = "TppMutualFundTrn"
    
    Public Function GetRecordByDailyAuto(ByVal pDailyAuto As Integer, ByVal pTrnDate As Object, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String
            ' When the caller passes its own query, it runs as given and both key arguments are
            ' ignored. CDate throws on a value that cannot convert to a date, and that error lands
            ' in the Catch.
            If IsNothing(sQuery) Then
                strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from TppMutualFundTrn Where TrnDate='" & CDate(pTrnDate).ToString(SQLDATEFORMAT(False)) & "' And DailyAuto=" & pDailyAuto
            Else
                strSQL = sQuery
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByTPPAuto(ByVal pTPPAuto As Integer, ByVal pTrnDate As Object, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String
            If IsNothing(sQuery) Then
                strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from TppMutualFundTrn Where  TrnDate='" & CDate(pTrnDate).ToString(SQLDATEFORMAT(False)) & "' And TPPAuto=" & pTPPAuto
            Else
                strSQL = sQuery
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByTPPAuto", gModuleName, True)
        End Try

    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim NextAuto As Integer
            ' The next number is fetched once, and only Added rows take consecutive values. For
            ' example, a start of 41 with three new rows gives 41, 42 and 43, while Modified and
            ' Unchanged rows keep their Auto.
            NextAuto = GetNextAutoNo(TableName)
            For Each NewTableRow As DataRow In dt.Rows
                If NewTableRow.RowState = DataRowState.Added Then
                    NewTableRow("Auto") = NextAuto
                    NextAuto += 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            ' Any failure, including one during numbering, comes back as False instead of being
            ' rethrown, so callers must check the result.
            Return False
        End Try
    End Function
    Public Function GetList() As DataTable
        Try
            Dim strSQL As String
            strSQL = "select Code from TppMutualFundTrn order by code"
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
