' Reads TRNCASHDETAILS rows by token or by branch, date and Auto, and saves changed tables through
' UpdateDataTable. Failures are rethrown wrapped by LANVOVEXError.
Option Explicit On

Imports Solroza.Banking.CBS.CBSFunctions
Imports Solroza.Banking.CBS.Enums
Public Class dTrnCashDetails
    Inherits DataCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnCashDetails"
    Protected Const TableName As String = "TRNCASHDETAILS"

    ''' <summary>
    ''' Matches the token ID case-insensitively on one date and branch. It returns only rows whose
    ''' cashiernumber is NULL or 0.
    ''' </summary>
    Public Function GetRecordByTokenId(ByVal sTokenId As String, ByVal iBranchId As Integer, ByVal vTrnDate As Object) As DataTable
        Try
            Dim sSelectString As String = ""
            sSelectString = "select " & GetFieldNames(TableName) & " from TRNCASHDETAILS where UPPER(tokenid)='" & Replace(sTokenId.ToUpper, "'", "''") & "' and trndate='" & CDate(vTrnDate).ToString(SQLDATEFORMAT(False)) & "' and" & " branchcode=" & iBranchId & " and" & " (cashiernumber is null or cashiernumber=0)"
            GetRecordByTokenId = OpenDataTable(sSelectString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByTokenId", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' sQuery is ByRef. When it is blank, the built query is written back to the caller. When it is
    ''' not blank, it runs as given and the other arguments are ignored.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal TrnDate As Date, ByVal auto_Renamed As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = "Select " & GetFieldNames(TableName) & " from TRNCASHDETAILS where BranchCode = " & BranchID & " and trndate = '" & TrnDate.ToString(SQLDATEFORMAT(False)) & "' and auto = " & auto_Renamed
            Else
                sQuery = sQuery
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Saves all pending row changes as they are, without assigning any Auto values.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
