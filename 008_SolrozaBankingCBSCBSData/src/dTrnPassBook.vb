' Reads and saves TrnPassBook rows keyed by branch, transaction date and auto number, marks a row
' as printed, and passes arbitrary statements to the inherited ExecuteQuery. Implementing
' IDisposable lets callers release the inherited connection through cnClose.
Option Explicit On 

Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dTrnPassBook
    Inherits DataCommon
    Implements IDisposable

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnPassBook"
    Protected Const TableName As String = "TrnPassBook"
    ''' <summary>
    ''' When sQuery is not Nothing, it is run unchanged instead of the keyed select.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal TrnDate As Date, ByVal auto_Renamed As Integer, Optional ByRef sQuery As Object = Nothing) As System.Data.DataTable

        Try
            Dim strQuery As String
            If IsNothing(sQuery) = True Then
                strQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from TrnPassBook where BranchCode = " & BranchID & " and trndate = '" & GetDateStringForSQL(TrnDate, False) & "' and auto = " & auto_Renamed
            Else
                strQuery = sQuery
            End If

            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As System.Data.DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sets printed to 1 on the matching row. The row count stored in i is not checked, so True is
    ''' returned even when no row matched.
    ''' </summary>
    Public Function MarkPrintStatus(ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByVal pAutoNo As Integer) As Boolean
        Try
            Dim i As Integer
            Dim strQuery As String = "update TrnPassBook set printed=1 where branchcode=" & pBranchCode & " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and auto=" & pAutoNo

            i = ExecuteQuery(strQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkPrintStatus", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The parameter has no declared type, so the value is handed straight to ExecuteQuery and its
    ''' integer result is returned.
    ''' </summary>
    Public Function ExecuteStringQuery(ByVal strQuery) As Integer
        Return ExecuteQuery(strQuery, True, 180)

    End Function
    ''' <summary>
    ''' Callers hold this object in a Using block; leaving the block closes the connection.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        cnClose()
    End Sub
End Class
