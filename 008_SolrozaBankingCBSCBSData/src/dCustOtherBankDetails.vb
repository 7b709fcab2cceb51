' Reads and writes a customer's other-bank detail rows, all keyed by customer number. Reads can
' run a query supplied by the caller instead of the default one, and saves pass the table straight
' through with no key assignment. Status changes and deletes act on every row of that customer at
' once.
Imports System.Data
Imports Microsoft.VisualBasic
Imports System
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Imports System.Data.OracleClient

Public Class dCustOtherBankDetails
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustOtherBankDetails"
    Protected Const TableName As String = "CustOtherBankDetails"
    Public Function GetRecord(ByVal CustNo As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            Dim strSQL As String

            ' A non-blank sQuery is run as given, and CustNo is then ignored.
            If sQuery.Trim = "" Then
                strSQL = dbHelper.GetSelectQuery(TableName) & " where CustNo = " & CustNo
            Else
                strSQL = sQuery
            End If

            Return OpenDataTable(strSQL, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function PassRecord(ByVal CustNo As Integer) As Boolean
        Try
            Dim strSQL As String
            ' Sets Status to 1 on all rows of the customer; the True result carries no
            ' information, since a failure comes back as an exception instead.
            strSQL = "Update CustOtherBankDetails Set Status = 1 where CustNo = " & CustNo & ""
            ExecuteQuery(strSQL)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRecord", gModuleName)
        End Try

    End Function

    Public Function RejectRecord(ByVal CustNo As Integer) As Boolean
        Try
            Dim strSQL As String
            ' Follows the same pattern as PassRecord, but writes Status 9.
            strSQL = "Update CustOtherBankDetails Set Status = 9 where CustNo = " & CustNo & ""
            ExecuteQuery(strSQL)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecord", gModuleName)
        End Try
    End Function

    Public Function DeleteRecord(ByVal CustNo As Integer) As Boolean
        Try
            Dim strSQL As String
            strSQL = "delete from CustOtherBankDetails where  CustNo=" & CustNo
            ExecuteQuery(strSQL)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function

End Class
