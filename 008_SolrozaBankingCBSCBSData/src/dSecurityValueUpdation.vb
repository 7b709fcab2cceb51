' Reads and saves SecurityValueUpdate rows for a branch, either by account and limit or by account
' and security type. InsertUpdateRecord numbers added rows with BatchId values counting up from
' GetAutoNo, then hands the table to UpdateDataTable.
Option Strict Off
Option Explicit On 

Public Class dSecurityValueUpdation : Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSecurityValueUpdation"
    Protected Const TableName As String = "SecurityValueUpdate"

    Public Function GetRecord(ByRef BranchID As Integer, ByRef pAcno As Double, ByRef pLimitNo As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' sQuery is ByRef, so when it is blank the built statement is written back into the
            ' caller's variable. A non-blank value is run unchanged.
            If sQuery.Trim = "" Then
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from SecurityValueUpdate where BranchCode = " & BranchID & " and Acno = " & pAcno & " and LimitNo = " & pLimitNo & " "
            Else
                sQuery = sQuery
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    'GetList Function for Retriving all Security
    'Signature GetList(ByRef BranchCode as Integer) as Datatable
    Public Function GetList(ByRef BranchCode As Integer) As DataTable
        Dim sSQLSt As String = ""
        Try
            ' Returns every row of the branch, in no set order.
            sSQLSt = "select " & dbHelper.GetFieldNames(TableName) & " from SecurityValueUpdate Where BranchCode=" & BranchCode & " "
            GetList = OpenDataTable(sSQLSt, TableName, True)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    'Insert Update Delete Function for data Manipulation using DataTable
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim dblCode As Double
        Dim dr As DataRow
        Try
            ' Each added row gets its own BatchId, counting up from GetAutoNo in table order, so
            ' with a current maximum of 7 two added rows get 8 and 9. Rows in any other state keep
            ' their BatchId.
            dblCode = GetAutoNo()
            For Each dr In rs.Rows
                With dr
                    If .RowState = DataRowState.Added Then
                        .Item("BatchId") = dblCode
                        dblCode = dblCode + 1
                    End If
                End With
            Next

            InsertUpdateRecord = UpdateDataTable(rs, True)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        'Return the next BatchId of SecurityValueUpdate
        Dim sSQLSt As String = ""
        Dim rsTemp As DataTable
        rsTemp = New DataTable
        Try

            ' The function named by GetIsNullForSQL turns the MAX of an empty table into 0, so the
            ' first BatchId is 1. Val then converts the returned value to a number.
            sSQLSt = " select  " & GetIsNullForSQL() & "(max(BatchId),0)+1 as BatchId from  SecurityValueUpdate"
            rsTemp = OpenDataTable(sSQLSt, "", True)
            GetAutoNo = Val(rsTemp.Rows(0).Item("BatchId"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetValuationRecord(ByRef BranchID As Integer, ByRef pAcno As Double, ByRef pSecurityType As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' Follows the same pattern as GetRecord but filters by SecurityType in place of
            ' LimitNo. A blank sQuery is likewise replaced in the caller's variable.
            If sQuery.Trim = "" Then
                sQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from SecurityValueUpdate where BranchCode = " & BranchID & " and Acno = " & pAcno & " and SecurityType = " & pSecurityType & " "
            Else
                sQuery = sQuery
            End If
            GetValuationRecord = OpenDataTable(sQuery, TableName, True)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValuationRecord", gModuleName, True)
        End Try
    End Function
End Class
