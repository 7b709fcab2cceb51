' Reads and saves GLPLHeadMapping rows by Acno, and queries the account and user group mappings.
' The group queries work as a drill-down: distinct groups, then the subgroups of one group, then
' the members of a group and subgroup pair, then one member's mapping row. Group and subgroup
' arguments are trimmed and upper-cased, and the columns are upper-cased too, so matches ignore
' case and outer spaces. Every method passes its own name and gModuleName to LANVOVEXError, so a
' rethrown error shows which query failed.
Option Explicit On

Imports System.Data.SqlClient
Public Class dGLPLHeadMapping
    Inherits DataCommon


    Private Const TableName As String = "GLPLHeadMapping"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGLPLHeadMapping"

    Public Function GetRecord(ByVal pAcno As Long) As DataTable
        Dim vdt As DataTable = Nothing
        Try
            ' The column list comes from dbHelper.GetFieldNames, and the numeric Acno is put in
            ' unquoted, e.g. 1001 gives "WHERE Acno=1001". An Acno with no row yields an empty
            ' result rather than an error.
            Dim vsql As String = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE Acno={1} ", TableName, pAcno)
            vdt = OpenDataTable(vsql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return vdt
    End Function

    ''' <summary>
    ''' No key is assigned here, unlike dGLPLHeadMaster.InsertUpdateRecord, so new rows must already
    ''' hold their Acno. The whole table, with its row states, goes to the inherited
    ''' UpdateDataTable.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim vRetVal As Boolean = False
        Try
            vRetVal = UpdateDataTable(dt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
        Return vRetVal
    End Function

    Public Function GetList() As DataTable
        Dim dt As DataTable = Nothing
        Try
            ' Unfiltered: every mapping row, with only the three listed columns.
            Dim vsql As String = " SELECT Acno,HeadCode,Status FROM GLPLHEADMAPPING  "
            dt = Me.OpenDataTable(vsql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return dt
    End Function

    Public Function GetAccountSubGroupList(ByVal pGroupName As String) As DataTable
        Try
            ' Group names are trimmed and compared upper-cased on both sides, so " loans " matches
            ' "LOANS". Doubled quotes let a name containing an apostrophe match literally. A
            ' Nothing name fails in Trim and is rethrown through LANVOVEXError.
            Return Me.OpenDataTable("Select distinct SubGroupName from AccountGroupMapping where UPPER(GroupName)='" & pGroupName.Trim.ToUpper.Replace("'", "''") & "'")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountSubGroupList", gModuleName)
        End Try
    End Function

    Public Function GetAcListForGroupSubGroup(ByVal pGroupName As String, ByVal pSubGroupName As String) As DataTable
        Try
            ' The join to Accounts adds each account's name. A mapping whose AcNo has no Accounts
            ' row is left out.
            Return Me.OpenDataTable("Select m.AcNo, a.name from AccountGroupMapping m,Accounts a where m.acno=a.acno and UPPER(m.GroupName)='" & pGroupName.Trim.ToUpper.Replace("'", "''") & "' and UPPER(m.SubGroupName)='" & pSubGroupName.Trim.ToUpper.Replace("'", "''") & "'")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcListForGroupSubGroup", gModuleName)
        End Try
    End Function

    Public Function GetAccountGroupRecord(ByVal pAcNo As Long, ByVal pGroupName As String, ByVal pSubGroupName As String) As DataTable
        Try
            ' The AcNo is matched exactly and both names are matched like the list queries, so
            ' this returns the mapping row, if any, for that exact account, group and subgroup.
            Return Me.OpenDataTable("Select AcNo,GroupName,SubGroupName from AccountGroupMapping where AcNo=" & pAcNo & " and UPPER(GroupName)='" & pGroupName.Trim.ToUpper.Replace("'", "''") & "' and UPPER(SubGroupName)='" & pSubGroupName.Trim.ToUpper.Replace("'", "''") & "'", "AccountGroupMapping")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountGroupRecord", gModuleName)
        End Try
    End Function


    Public Function GetUserGroupList() As DataTable
        Try
            ' Distinct group names, unfiltered; they are the values the subgroup and member
            ' lookups below expect.
            Return Me.OpenDataTable("Select distinct GroupName from UserGroupMapping")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUserGroupList", gModuleName)
        End Try
    End Function

    Public Function GetUserSubGroupList(ByVal pGroupName As String) As DataTable
        Try
            Return Me.OpenDataTable("Select distinct SubGroupName from UserGroupMapping where UPPER(GroupName)='" & pGroupName.Trim.ToUpper.Replace("'", "''") & "'")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUserSubGroupList", gModuleName)
        End Try
    End Function

    Public Function GetUserListForGroupSubGroup(ByVal pGroupName As String, ByVal pSubGroupName As String) As DataTable
        Try
            ' The join to Users adds AlphaCode and Name; a mapping whose Code has no Users row is
            ' dropped.
            Return Me.OpenDataTable("Select m.Code, u.AlphaCode, u.Name from UserGroupMapping m,Users u where m.code=u.code and UPPER(m.GroupName)='" & pGroupName.Trim.ToUpper.Replace("'", "''") & "' and UPPER(m.SubGroupName)='" & pSubGroupName.Trim.ToUpper.Replace("'", "''") & "'")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUserListForGroupSubGroup", gModuleName)
        End Try
    End Function

    Public Function GetUserGroupRecord(ByVal pCode As Integer, ByVal pGroupName As String, ByVal pSubGroupName As String) As DataTable
        Try
            ' Works like GetAccountGroupRecord, but keyed on the integer user Code.
            Return Me.OpenDataTable("Select Code,GroupName,SubGroupName from UserGroupMapping where Code=" & pCode & " and UPPER(GroupName)='" & pGroupName.Trim.ToUpper.Replace("'", "''") & "' and UPPER(SubGroupName)='" & pSubGroupName.Trim.ToUpper.Replace("'", "''") & "'", "UserGroupMapping")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUserGroupRecord", gModuleName)
        End Try
    End Function
End Class
