' Reads and saves rows of NRBCodeMst, keyed by a numeric ID. InsertUpdateRecord numbers newly
' added rows from GetAutoNo before passing the table to UpdateDataTable. GetRecord fetches one ID
' or runs a caller-supplied query. GetList returns the Id, code, Descr and NPR columns for every
' row.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions
Imports System.Math

Public Class dNRBCode
    Inherits DataCommon


#Region " Constants "


    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dNRBCode"
    Protected Const TableName As String = "NRBCodeMst"


#End Region

#Region " Function For NRBCode "

    Public Function GetRecord(ByVal ID As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String

            If IsNothing(sQuery) Then
                strSQL = dbHelper.GetSelectQuery(TableName) & " where ID = " & ID
            Else
                strSQL = sQuery
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Rows in the Added state get consecutive IDs starting at one more than the current max. For
    ''' example, with a max of 12 and two new rows, they get 13 and 14.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim nextAutoNo As Double
        Try
            nextAutoNo = GetAutoNo()

            For Each row As DataRow In rs.Rows
                If row.RowState = DataRowState.Added Then
                    row("ID") = nextAutoNo
                    nextAutoNo = nextAutoNo + 1
                End If
            Next

            Return UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The max aggregate returns one row even for an empty table, so Rows(0) exists. A null max
    ''' becomes 0, and the first ID is 1.
    ''' </summary>
    Public Function GetAutoNo() As Integer
        Try
            Dim sqlQuery As String = ""
            Dim tblAutoNo As New DataTable

            sqlQuery = " select max(ID) as ID from NRBCodeMst "

            tblAutoNo = OpenDataTable(sqlQuery, TableName, True)
            GetAutoNo = IIf(IsDBNull(tblAutoNo.Rows(0).Item("ID")), 0, tblAutoNo.Rows(0).Item("ID")) + 1
        Catch ex As Exception
            ' The error is tagged "AutoNo" rather than the method's own name.
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim sqlQuery As String = ""
        Try
            sqlQuery = "select Id,code,Descr,NPR from NRBCodeMst "
            ' An empty table name is passed here, unlike the other reads, which pass TableName.
            Return OpenDataTable(sqlQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
#End Region
End Class
