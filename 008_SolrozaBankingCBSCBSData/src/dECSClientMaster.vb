' Reads and saves ECSClientMaster rows through the DataCommon helpers. Queries select by Auto, by
' branch for pending entries, or by account number, and InsertUpdateRecord saves a changed table
' as it stands. GetAutoNo gives the next Auto as one more than the current maximum.
' InsertUpdateRecord assigns no key, so a caller adding a row sets Auto itself, for example from
' GetAutoNo.
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dECSClientMaster : Inherits DataCommon

#Region " Class Constants "

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dECSClientMaster"
    Private Const TableName As String = "ECSClientMaster"

#End Region

#Region "Method"

    ''' <summary>
    ''' Because sQuery is an Object, any value other than Nothing replaces the built query,
    ''' including an empty string.
    ''' </summary>
    Public Function GetRecord(ByVal Auto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            If IsNothing(sQuery) Then
                sSQL = dbHelper.GetSelectQuery(TableName) & " where Auto = " & Auto
            Else
                sSQL = sQuery
            End If
            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Dim sSql As String = ""
        Dim ds As New DataTable
        Try
            ' Example: a maximum Auto of 41 gives 42, and an empty table gives 0 + 1 = 1. Val
            ' turns the single result cell into the number returned.
            sSql = " select " & GetIsNullForSQL() & "(max(Auto),0)+1 as Auto from ECSClientMaster "
            ds = OpenDataTable(sSql, TableName, True)
            Return Val(ds.Rows(0).Item("Auto"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        Finally
            ds = Nothing
        End Try

    End Function

    Public Function GetList(ByVal mBranchcode As Integer) As DataTable
        Try
            ' Lists the branch's rows whose status is null or 0 and whose Authorised is exactly 0.
            Dim sSql As String = dbHelper.GetSelectQuery(TableName) & " where branchcode = " & mBranchcode & " and isnull(status,0)=0 and Authorised=0 "
            Return OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetRefAutoList(ByVal acNo As Long) As DataTable
        Try
            ' Returns only Auto and UserDebit for every row with this account number, whatever its
            ' status.
            Dim sSql As String = "select auto,UserDebit from ECSClientMaster where acno=" & acNo
            Return OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRefAutoList", gModuleName, True)
        End Try
    End Function

#End Region

End Class
