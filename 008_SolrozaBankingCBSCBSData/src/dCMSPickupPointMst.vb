' Reads and writes pickup-point master rows in CMSPickupPointMst, keyed by Code, in the same
' pattern as the collection-agent master. Status 9 marks removal and GetList returns rows whose
' status is null or 0. GetAutoNo gives max Code plus one, and GetListAuthorised returns
' unauthorised rows, narrowed to a user's department when the branch's UserDeptWiseAutho flag
' equals UsedFor. Failures are rethrown via LANVOVEXError with the method name.
Option Explicit On

Imports System.Data
Imports System.Data.OracleClient
Imports System.Drawing.Printing


Public Class dCMSPickupPointMst
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
    Protected Const gModuleName = "Solroza.Banking.CBS.CBSData.dCMSPickupPointMst"
    Private Const TableName = "CMSPickupPointMst"

    ''' <summary>
    ''' A supplied sQuery replaces the Code lookup entirely, so pCode is ignored in that case.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As Integer, Optional ByRef sQuery As Object = Nothing) As System.Data.DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where  Code = " & pCode
            Else
                sSql = CStr(sQuery)
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' No Code is assigned here; new rows are saved with whatever Code they already carry.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As System.Data.DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Try
            Dim sSql As String = ""
            Dim rs As DataTable
            rs = New DataTable
            ' On an empty table the max is null and becomes 0, so the first Code is 1.
            sSql = " select " & GetIsNullForSQL() & "(max(Code),0)+1 as Code from CMSPickupPointMst "
            rs = OpenDataTable(sSql, TableName, True)
            Return Val(rs.Rows(0).Item("Code"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim sSql As String = dbHelper.GetSelectQuery(TableName) & " where " & GetIsNullForSQL() & "(status,0) = 0  "
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function DeleteRecord(ByVal pCode As Integer) As Boolean
        Try
            ' Soft delete: the row stays but no longer appears in GetList.
            Dim sSql As String = "update CMSPickupPointMst set status = 9 where Code = " & pCode & " "
            ExecuteQuery(sSql, True, 180)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' If department filtering is on and user pSpr's department code is 0 (a null department counts
    ''' as 0), an empty table with no columns is returned and pickup points are not queried.
    ''' </summary>
    Public Function GetListAuthorised(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rsBnk As New DataTable
        Dim rs As DataTable
        Dim dUsers As Integer
        Dim objBranch As dBranchMaster = New dBranchMaster

        Dim sSql As String
        Dim AlphaCode As String = ""
        Try
            rsBnk = objBranch.GetRecord(pBranchCode, Nothing)
            ' Expects the branch to exist. With no branch row, Rows(0) throws and the error is
            ' rethrown through LANVOVEXError.
            If Not IsDBNull(rsBnk.Rows(0).Item("UserDeptWiseAutho")) Then
                If rsBnk.Rows(0).Item("UserDeptWiseAutho") = EnumClass.UserDeptWiseAutho.UsedFor Then
                    dUsers = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If dUsers > 0 Then
                        AlphaCode = " and u.userdeptcode=" & dUsers & " "
                    Else
                        rs = New DataTable
                        Return rs
                    End If
                End If
            End If

            ' Pending rows are those with Authorised null or 0, including ones marked 9; the left
            ' joins give a null Opr or CorrectionOpr when the user code has no Users row.
            sSql = " select c.code,c.Name,c.Add1,c.Add2,c.Add3 ,u.AlphaCode as Opr,c.EntryNode ," & GetIsNullForSQL() & "(c.Status,0) as status ,u1.AlphaCode as CorrectionOpr " & _
                        "  from CMSPickupPointMst c LEFT OUTER JOIN Users u ON c.Operator = u.Code " & _
                    "    LEFT OUTER JOIN Users u1 ON c.CorrectionOpr = u1.Code" & _
                    "    Where " & GetIsNullForSQL() & "(c.Authorised, 0) = 0 " & AlphaCode

            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAuthorised", gModuleName, True)
        End Try
        GetListAuthorised = rs
    End Function

End Class
