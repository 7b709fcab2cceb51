' Maintains CourierBranchMaster rows, each identified by a courier Code plus a BrCode numbered
' within that courier. GetAutoNo proposes the next BrCode for a courier, and InsertUpdateRecord
' saves through UpdateDataTable. DeleteRecord marks a row with status 9, which both GetList
' overloads and GetDescList leave out. GetDescList also joins CourierMaster to add the company
' name.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Compatibility
Imports Functions.clsDateOperations
Imports Microsoft.VisualBasic
Public Class dCourierBranchMaster : Inherits DataCommon

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCourierBranchMaster"

    Private Const TableName As String = "CourierBranchMaster"

    Public Function GetRecord(ByVal pBrCode As Integer, ByVal pCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSql As String
            ' Only Nothing selects the built query. Any other value, even an empty string, is used
            ' as the SQL text.
            If IsNothing(sQuery) Then
                strSql = GetSelectQuery(TableName) & " where  BrCode = " & pBrCode & " and  Code = " & pCode & ""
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

    Public Function GetAutoNo(ByVal pCode As Integer) As Integer
        Try

            Dim strSql As String = ""
            Dim rsResumes As New DataTable

            ' Numbers branches per courier: the result is the highest BrCode for pCode plus one,
            ' or 1 when the courier has none. For BrCodes 1, 2 and 5 the result is 6, and rows
            ' with status 9 still count.
            strSql = " select " & GetIsNullForSQL() & "(max(BrCode),0)+1 as BrCode from CourierBranchMaster Where Code =  " & pCode & " "
            rsResumes = OpenDataTable(strSql, TableName, True)
            GetAutoNo = Val(rsResumes.Rows(0)("BrCode"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function


    Public Function GetList(ByVal CourierCode As Integer) As DataTable
        Try
            Dim sQuery As String
            ' A null status counts as 0 here, so such rows are included; the list is ordered by
            ' BrCode.
            sQuery = GetSelectQuery(TableName) & " where " & GetIsNullForSQL() & "(status,0) <> 9 AND Code= " & CourierCode & " ORDER BY BrCode"
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim sQuery As String
            ' Unlike the other overload, this matches status 0 exactly across all couriers, so
            ' rows with a null status are not returned.
            sQuery = GetSelectQuery(TableName) & " where status = 0 "
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function DeleteRecord(ByVal pBrCode As Integer, ByVal pCode As Integer) As Boolean
        Try
            Dim strSQL As String
            ' True is returned whenever the update runs without an exception, whether or not a row
            ' matched.
            strSQL = "update CourierBranchMaster set status = 9 where BrCode = " & pBrCode & "  and Code = " & pCode & " "
            ExecuteQuery(strSQL, True, 180)
            DeleteRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetDescList(ByVal pCode As Integer) As DataTable
        Try
            Dim strSQL As String
            strSQL = " select cb.BrCode,cm.CompanyName,cb.Code,cb.BranchName,cb.add1,cb.phone1  " & _
                         "from CourierBranchMaster cb,CourierMaster cm   " & _
                                "where cb.status = 0  and cm.Code = cb.Code and cb.code = " & pCode & " "
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDescList", gModuleName, True)
        End Try
    End Function

End Class
