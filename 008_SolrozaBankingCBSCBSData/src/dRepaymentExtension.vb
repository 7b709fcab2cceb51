' Reads and saves RepaymentExtension rows keyed by an Auto number, filling in that number for
' newly added rows just before they are written.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSDatamaster
Public Class dRepaymentExtension
	Inherits DataCommon
	
	Private Const TableName As String = "RepaymentExtension"
	
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRepaymentExtension"
	
    ''' <summary>
    ''' sQuery is ByRef, so when it is blank the generated query by mAuto is written back into the
    ''' caller's variable.
    ''' </summary>
    Public Function GetRecord(ByRef mAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = "select * from RepaymentExtension where Auto = " & mAuto
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim Len_Renamed As Integer
            ' GetNextAutoNo supplies the starting number once, and each Added row takes the next
            ' value in turn. Starting at 17 with two new rows gives 17 and 18, while modified rows
            ' keep their Auto.
            Len_Renamed = GetNextAutoNo(TableName, "Auto")

            Dim row As DataRow

            For Each row In dt.Rows
                If row.RowState = DataRowState.Added Then
                    row("Auto") = Len_Renamed
                    Len_Renamed = Len_Renamed + 1
                End If
            Next row
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
	
	
End Class
