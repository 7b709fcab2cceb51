''' <summary>
''' Reads, numbers and lists CapitalBidderMst rows keyed by account number. InsertUpdateRecord takes
''' the next Auto from GetAutoNo, hands consecutive values to Added rows only, and then writes the
''' table back. Getlist joins each row with Accounts to add the name.
''' </summary>
Public Class dCapitalBidderMst
    Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCapitalBidderMst"
    Private Const TableName = "CapitalBidderMst"

    Public Function GetRecord(ByRef AccountID As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim lsQuery As String
            ' Only Nothing builds the Acno query; any other object, even an empty string, is run
            ' as text through CStr.
            If IsNothing(sQuery) Then
                lsQuery = GetSelectQuery(TableName) & " where Acno = " & AccountID
            Else
                lsQuery = CStr(sQuery)
            End If
            Return Me.OpenDataTable(lsQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim ldAutoNO As Double = GetAutoNo()
            For Each row As DataRow In rs.Rows
                If row.RowState = DataRowState.Added Then
                    row("Auto") = ldAutoNO
                    ldAutoNO += 1
                End If
            Next
            Return Me.UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Try
            Dim lsSQL As String = ""
            Dim ds As New DataTable
            ' The GetIsNullForSQL function gets 0 as its fallback for max(Auto), so an empty table
            ' gives 1 and a maximum of 15 gives 16, after which two Added rows take 16 and 17.
            lsSQL = " select " & GetIsNullForSQL() & "(max(Auto),0)+1 as Auto from CapitalBidderMst "
            ds = OpenDataTable(lsSQL, TableName)
            GetAutoNo = Val(ds.Rows(0)("Auto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Function

    Public Function Getlist() As DataTable
        Try
            ' No ORDER BY is given, so the row order is not fixed.
            Dim lsSQL As String = "select C.Auto, C.Acno,A.Name from CapitalBidderMst C,Accounts A where c.acno = a.acno "
            Return OpenDataTable(lsSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Function

End Class 'dCapitalBidderMst class
