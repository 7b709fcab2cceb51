' Reads and saves cheque image rows keyed by Auto, transaction date and branch code. The caller
' can replace the key lookup with its own SQL.
Option Strict On
Option Explicit On


Imports VB = Microsoft.VisualBasic
Public Class dChqImage
    Inherits DataCommon
    Const TableName As String = "ChequePaid"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChqImage"
    Public Function GetRecord(ByVal pAuto As Integer, ByVal pTrnDate As Date, ByVal pBranchCode As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim SQL As String
        Try
            If sQuery.Trim = "" Then
                SQL = GetSelectQuery("ChqImage") & " where auto=" & pAuto & " and trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "' and branchcode=" & pBranchCode
            Else
                SQL = sQuery
            End If
            Return OpenDataTable(SQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Unlike the other savers in these classes, this one assigns no Auto values, so added
            ' rows must already carry their key when passed in.
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
End Class
