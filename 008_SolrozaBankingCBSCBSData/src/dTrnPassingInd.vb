' Reads and saves TrnPassingInd rows, keyed by auto number, transaction date and branch, through
' the inherited DataCommon helpers. Dispose closes the inherited connection with cnClose, so
' instances are meant to be released once the caller's work is finished.
Option Explicit On 

Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dTrnPassingInd
    Inherits DataCommon
    Implements IDisposable

    ''' <summary>
    ''' Callers hold this object in a Using block; leaving the block closes the connection.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        cnClose()
    End Sub

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnPassBook"
    Protected Const TableName As String = "TrnPassingInd"
    ''' <summary>
    ''' Returns the row that matches all three keys. When sQuery is not Nothing, it is run unchanged
    ''' and the keys are ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer, ByVal pTrnDate As Object, ByVal pBranchId As Integer, Optional ByRef sQuery As Object = Nothing) As System.Data.DataTable
        Try
            Dim strQuery As String
            If IsNothing(sQuery) = True Then
                strQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from TrnPassingInd " & _
                "Where Auto=" & pAutoNo & " And TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "' And BranchCode=" & pBranchId
            Else
                strQuery = sQuery
            End If

            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sends the caller's pending row changes to the database through UpdateDataTable. No Auto
    ''' values are assigned here, so new rows keep whatever Auto the caller set.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As System.Data.DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class
