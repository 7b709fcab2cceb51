' Maintains CourierInward entries keyed by a single Auto number, each tied to a branch through
' BranchCode. GetAutoNo proposes the next Auto, and InsertUpdateRecord saves through
' UpdateDataTable. DeleteRecord sets status to 9. The two list methods return only status 0
' entries for one branch, but they treat a null status differently.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Compatibility
Imports Functions.clsDateOperations
Imports Microsoft.VisualBasic
Public Class dCourierInward : Inherits DataCommon

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCourierInward"

    Private Const TableName As String = "CourierInward"

    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable

        Try
            Dim strSql As String
            ' Any non-Nothing sQuery is executed as the SQL text in place of the lookup by Auto,
            ' and that lookup applies no status filter.
            If IsNothing(sQuery) Then
                strSql = GetSelectQuery(TableName) & " where  Auto = " & pAuto
            Else
                strSql = sQuery
            End If
            Return OpenDataTable(strSql, TableName, True)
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
        Try
            Dim strSql As String = ""
            Dim rsResumes As New DataTable
            ' Auto is numbered across the whole table, not per branch: the result is the highest
            ' existing Auto plus one, or 1 for an empty table. Rows with status 9 count as well.
            strSql = " select " & GetIsNullForSQL() & "(max(Auto),0)+1 as Auto from CourierInward "
            rsResumes = OpenDataTable(strSql, TableName, True)
            GetAutoNo = Val(rsResumes.Rows(0)("Auto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal pBrCode As Integer) As DataTable
        Try
            Dim sQuery As String
            ' Status defaults to 0 before the comparison, so entries with a null status are listed
            ' as active.
            sQuery = GetSelectQuery(TableName) & " where " & GetIsNullForSQL() & "(status,0) = 0  and BranchCode = " & pBrCode & " "
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function DeleteRecord(ByVal pAuto As Integer) As Boolean
        Try
            Dim strSQL As String
            strSQL = "update CourierInward set status = 9 where Auto = " & pAuto & ""
            ExecuteQuery(strSQL, True, 180)
            DeleteRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetDescList(ByVal pBrCode As Integer) As DataTable
        Try
            Dim strSQL As String
            ' Here status is compared without a default, so null-status entries drop out. The
            ' courier's CompanyName is returned under the column name CourierCode.
            strSQL = " select C.Auto ,C.InwDate,c.PodNumber,cm.CompanyName as CourierCode ,c.NoOfPcs,c.ChargesPaid  " & _
                        "from CourierInward c,CourierMaster cm  " & _
                        "where c.status = 0  and c.BranchCode = " & pBrCode & " and cm.Code = c.CourierCode "
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDescList", gModuleName, True)
        End Try
    End Function


End Class
