' Reads and saves rows of IWChqImage, looked up by auto number, transaction date and branch, the
' same key shape dIWChqDetails uses. GetRecord builds that query unless sQuery is supplied.
' InsertUpdateRecord hands the table to UpdateDataTable without numbering new rows, so added rows
' keep whatever auto value the caller set.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dIWChqImage
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIWChqImage"

    Protected Const TableName As String = "IWChqImage"

#Region "Select commands"

    Public Function GetRecord(ByVal pAuto As Integer, ByVal pTrnDate As Object, ByVal pBranchCode As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sPQuery As String

            If IsNothing(sQuery) Then
                ' pTrnDate goes through CDate, so a value that cannot convert raises an error,
                ' which is wrapped by LANVOVEXError.
                sPQuery = dbHelper.GetSelectQuery(TableName) & " where auto=" & pAuto & " and trndate='" & CDate(pTrnDate).ToString(SQLDATEFORMAT(False)) & "' and branchcode=" & pBranchCode
            Else
                sPQuery = CStr(sQuery)
            End If

            GetRecord = OpenDataTable(sPQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
#End Region

#Region "Update commands"

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

#End Region

End Class
