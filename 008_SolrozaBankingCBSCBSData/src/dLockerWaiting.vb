''' <summary>
''' Keeps locker waiting-list entries in LockerWaiting, with Auto numbered separately within each
''' branch. GetNextAuto finds the next free number, InsertUpdateRecord assigns it to new rows before
''' saving, and GetRecord fetches one entry by branch and Auto or by a custom query.
''' </summary>
Public Class dLockerWaiting
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLockerWaiting"
    Protected Const TableName As String = "LockerWaiting"

    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pAuto As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            Dim sSelQry As String
            If sQuery.Trim = "" Then
                sSelQry = "Select " & GetFieldNames(TableName) & " from LockerWaiting where BranchCode = " & pBranchCode & " and Auto = " & pAuto
            Else
                sSelQry = sQuery
            End If
            GetRecord = OpenDataTable(sSelQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim iNewAuto As Integer
        Dim dr As DataRow
        Try
            ' The branch comes from the first row only, so every added row is numbered in that
            ' branch's sequence. An empty table fails here, and the error is rethrown through
            ' LANVOVEXError.
            iNewAuto = GetNextAuto(CInt(rs.Rows(0)("BranchCode")))
            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = iNewAuto
                    iNewAuto += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Private Function GetNextAuto(ByVal pBranchCode As Integer) As Integer
        Dim rsMax As New DataTable
        Dim sSelQry As String
        Try
            sSelQry = "Select Max(Auto) As AutoNo From LockerWaiting where BranchCode = " & pBranchCode
            rsMax = OpenDataTable(sSelQry, "", True)
            ' A branch with no entries gets a null maximum, so numbering starts at 1. Otherwise
            ' the next number is one more than the maximum: with a highest Auto of 7, new rows get
            ' 8, 9 and so on.
            If IsDBNull(rsMax.Rows(0)("AutoNo")) = True Then
                GetNextAuto = 1
            Else
                GetNextAuto = rsMax.Rows(0)("AutoNo") + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAuto", gModuleName, True)
        Finally
            rsMax = Nothing
        End Try
    End Function
End Class
