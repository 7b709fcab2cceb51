' Reads, saves, lists, checks and soft-deletes controllingbranchmaster rows keyed by BranchCode.
' Saving adds two steps around UpdateDataTable. On Oracle, a newly added first row gets its SrNo
' from a database sequence before the save. After a successful save, when getBankNature returns
' 10, a matching bankmaster row is created if none exists. DeleteRecord sets status to 9 instead
' of removing the row.
Option Strict Off
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Math

Public Class dControllingBranchMaster
    Inherits DataCommon

    Public Sub New()
        MyBase.New()
    End Sub

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dControllingBranchMaster"
    Protected Const TableName As String = "controllingbranchmaster"

#Region "Methods"

    ''' <summary>
    ''' A blank sQuery is replaced with a lookup by BranchCode that has no status filter, and
    ''' because sQuery is ByRef the caller sees that text. A non-blank sQuery is run unchanged.
    ''' </summary>
    Public Function GetRecord(ByRef BranchCode As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim() = "" Then
                sQuery = "Select " & GetFieldNames(TableName) & " from controllingbranchmaster where BranchCode = " & BranchCode & ""
            Else
                sQuery = sQuery
            End If

            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Dim useBrachSql As Boolean
        Dim tmpSQLID As Long = 0

        Try
            If rs.Rows.Count <> 0 Then
                ' Only the first row is checked, and only on Oracle, where SrNo is filled from
                ' SEQ_CONTROLLINGBRANCHMASTER before UpdateDataTable writes the row.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                    If rs.Rows(0).RowState = DataRowState.Added Then
                        tmpSQLID = GetNextSequenceValue("SEQ_CONTROLLINGBRANCHMASTER")
                        rs.Rows(0)("SrNo") = tmpSQLID
                    End If
                End If
            End If
            useBrachSql = UpdateDataTable(rs, True)
            If useBrachSql = True Then
                If getBankNature() = 10 Then
                    'Group Company is Treated as Branch
                    Dim intBranch As Integer = ExecuteScalar("select " & GetIsNullForSQL() & "(Code,0) from bankmaster where Code=" & rs.Rows(0)("BranchCode"), True)
                    If intBranch = 0 Then
                        ' Copies the branch into bankmaster, taking the bank name from the linked
                        ' account and the address from that account's customer. Because of the
                        ' left outer join, the row is still inserted, with null address fields,
                        ' when no customer matches.
                        ExecuteQuery(" insert into bankmaster(Code,BankName,BranchName,Address1,Address2,Address3,City,Pin) " _
                                    & "select i.branchcode,a.name BankName,i.BranchName, C.ResAddress1, C.ResAddress2, C.ResAddress3, C.ResCity, C.ResPin " _
                                    & " from controllingbranchmaster i inner join accounts a on i.acno = a.acno " _
                                    & " Left Outer join Customer C on a.CustomerNumber = C.Code " _
                                    & " Where i.branchcode=" & rs.Rows(0)("BranchCode"), True, 180)
                    End If
                End If
            End If

            Return useBrachSql
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByRef BranchCode As Integer) As DataTable
        Dim strSQL As String = ""
        Try
            strSQL = "select BranchCode from controllingbranchmaster Where BranchCode=" & BranchCode & " Order By BranchCode"

            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function

    Public Function CheckDuplicate(ByRef BranchCode As Integer, ByRef TokenNum As String) As Boolean

        Try
            Dim strsql As String = ""
            Dim intCount As Integer
            intCount = 0
            CheckDuplicate = False
            strsql = "SELECT Count(*) FROM controllingbranchmaster WHERE BranchCode=" & BranchCode & ""

            ' A count that is not numeric, such as a null, is treated as 0. IIf evaluates both
            ' branches, so ExecuteScalar runs twice on every call.
            If IIf(Not IsNumeric(ExecuteScalar(strsql, True)), 0, ExecuteScalar(strsql, True)) > 0 Then
                CheckDuplicate = True
            Else
                CheckDuplicate = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicate", gModuleName, True)
        End Try

    End Function

    Public Function DeleteRecord(ByVal BranchCode As Integer) As Boolean
        Try
            Dim strsql As String = ""

            ' Marks the row with status 9 instead of deleting it. True is returned whenever no
            ' exception occurs, even if no row matched.
            strsql = "Update controllingbranchmaster set status = 9 where BranchCode = " & BranchCode
            ExecuteScalar(strsql, True)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function

#End Region

End Class
