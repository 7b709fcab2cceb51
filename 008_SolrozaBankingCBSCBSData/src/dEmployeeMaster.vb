' Reads and saves EmployeeMaster rows. GetRecord looks up one employee by code within a department
' and organisation. GetList returns employees, optionally filtered by organisation and department,
' sorted by code.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.Data.SqlClient

Public Class dEmployeeMaster : Inherits DataCommon
#Region "Class Data Members"
    Private Const TableName As String = "EmployeeMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dEmployeeMaster"
#End Region

#Region "Class Methods"
    ''' <summary>
    ''' The code is matched case-insensitively by upper-casing both the column and the trimmed
    ''' argument, with quotes doubled. A non-blank sQuery is used as is, and the three key arguments
    ''' are then ignored. Unlike the other classes here, sQuery is ByVal, so the built text stays
    ''' local.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As String, ByVal pDepCode As Integer, ByVal pOrgCode As Integer, Optional ByVal sQuery As String = "") As DataTable

        Try
            If sQuery.Trim = "" Then
                sQuery = GetSelectQuery(TableName) & " where UPPER(code) = '" & pCode.Trim.ToUpper.Replace("'", "''") & "' And DepartmentCode = " & pDepCode & " And OrgCode = " & pOrgCode
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            Return UpdateDataTable(dt, True)

        Catch Ex As Exception

            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' A value of 0 for either code drops that filter. "where 1=1" lets each optional clause start
    ''' with "and", so pOrgCode 3 and pDepCode 0 give "where 1=1  and OrgCode = 3 Order By Code".
    ''' </summary>
    Public Function GetList(ByVal pDepCode As Integer, ByVal pOrgCode As Integer) As DataTable
        Dim sQuery As String
        Dim lcode As String = ""
        Try
            If pOrgCode <> 0 Then
                lcode = " and OrgCode = " & pOrgCode
            End If
            If pDepCode <> 0 Then
                lcode = lcode & " and DepartmentCode = " & pDepCode
            End If
            sQuery = GetSelectQuery(TableName) & " where 1=1 " & lcode & " Order By Code"
            Return OpenDataTable(sQuery, TableName, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetList", gModuleName, True)
        End Try
    End Function
#End Region

End Class
