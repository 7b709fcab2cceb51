' Reads and saves DepartmentMaster rows, where a department is identified by its code together
' with its organization code. GetList joins each department to OrganizationMaster for its
' description, optionally limited to one organization. Saving passes the table straight to
' UpdateDataTable with no number assignment.
Imports Solroza.Banking.CBS.Enums
Public Class dDepartmentMaster
    Inherits DataCommon

    Private Const TableName As String = "DepartmentMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDepartmentMaster"

    Public Function GetRecord(ByVal pCode As Integer, ByVal pOrgCode As Integer, Optional ByVal sQuery As String = "") As DataTable

        Try
            ' sQuery is passed ByVal, so replacing it with the default query does not change the
            ' caller's string.
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where code = " & pCode & " and OrgCode = " & pOrgCode
            End If
            GetRecord = Me.OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            ' Code and OrgCode are not generated here, so new rows must already carry both before
            ' saving.
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    Public Function GetList(ByVal pOrgCode As Integer) As DataTable

        Try
            Dim sSelect As String
            Dim sWhere As String
            ' When pOrgCode is 0, sWhere stays Nothing, which concatenates as an empty string and
            ' lists departments of all organizations.
            If Not pOrgCode = 0 Then
                sWhere = " and D.OrgCode = " & pOrgCode
            End If
            ' The comma join keeps only departments whose OrgCode has a matching
            ' OrganizationMaster row.
            sSelect = "Select D.Code, D.Descr, O.Code as OrgCode, O.Descr as OrgDescr" & _
                    " from DepartmentMaster D, OrganizationMaster O" & _
                    " where D.OrgCode = O.Code " & sWhere & _
                    " Order By D.OrgCode, D.Code"
            GetList = Me.OpenDataTable(sSelect, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function
End Class
