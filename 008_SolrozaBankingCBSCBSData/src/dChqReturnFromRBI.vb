' Reads and saves rows of returned cheques, keyed by Auto, return date and branch code. Saving
' numbers every Added row consecutively from GetNextAutoNo, then hands the whole table to
' UpdateDataTable. The private GetNextAuto computes a per-branch, per-day number instead.
Option Explicit On


Imports VB = Microsoft.VisualBasic
Public Class dChqReturnFromRBI
    Inherits DataCommon
    Const TableName As String = "ChqReturnFromRBI"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChqReturnFromRBI"
    Public Function GetRecord(ByVal pAuto As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim SQL As String
        Try
            ' The date is matched against returndate, not a transaction date, and is formatted
            ' with SQLDATEFORMAT(False). A non-blank sQuery replaces the whole query.
            If sQuery.Trim = "" Then
                SQL = GetSelectQuery("ChqReturnFromRBI") & " where auto=" & pAuto & " and returndate='" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "' and branchcode=" & pBranchCode
            Else
                SQL = sQuery
            End If
            Return OpenDataTable(SQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim nxt As Integer
        Dim dr As DataRow
        Try
            nxt = GetNextAutoNo(TableName)
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = nxt
                    nxt = nxt + 1
                End If
            Next dr
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Private Function GetNextAuto(ByVal BranchID As Integer, ByVal TrnDate As Date) As Integer
        Dim rs As New DataTable
        Dim mcmd As String
        Try
            mcmd = "select max(AUTO)+ 1 as NewValue from ChqReturnFromRBI where BranchCode = " & BranchID & " and returndate = '" & TrnDate.ToString(SQLDATEFORMAT(False)) & "'"
            rs = OpenDataTable(mcmd, TableName)
            ' Rows.Count is used as a condition, so any non-empty result counts as True. The
            ' aggregate gives NULL when the branch has no return on that date, which is mapped to
            ' 1. If no row came back, the function returns its default of 0.
            If rs.Rows.Count Then
                If IsDBNull(rs.Rows(0).Item(0)) Then
                    GetNextAuto = 1
                Else
                    GetNextAuto = CType(rs.Rows(0).Item(0), Integer)
                End If
            End If
            rs = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAuto", gModuleName)
        End Try
    End Function

End Class
