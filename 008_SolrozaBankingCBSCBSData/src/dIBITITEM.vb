' Reads and saves IBITITEM rows, lists them as code, alphacode and descr ordered by code, and
' proposes the next free code. All access goes through DataCommon's OpenDataTable and
' UpdateDataTable, and errors are wrapped by LANVOVEXError.
Imports System.Data.OracleClient
Public Class dIBITITEM
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

#Region "Constants"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData" & "." & "dIBITITEM"
    Protected Const TableName As String = "IBITITEM"
    Private Const VcFieldDelimiter As String = "^"
    Private Const VcRecordDelimiter As String = "|"
#End Region

#Region "Public Methods"
    Public Function GetRecord(ByVal pCode As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            Dim iQuery As String = ""

            ' Either Nothing or an empty string selects the default lookup by code. Any other text
            ' is run exactly as given.
            If IsNothing(sQuery) OrElse sQuery = "" Then
                iQuery = dbHelper.GetSelectQuery(TableName)
                iQuery = iQuery & " where code = " & pCode
            Else
                iQuery = sQuery
            End If

            Return OpenDataTable(iQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList() As DataTable
        Try
            Dim iQuery As String = "select code,alphacode,descr from ibititem order by code"
            Return OpenDataTable(iQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetAutoNo() As Integer
        Dim rsTemp As DataTable
        Try
            ' Proposes one more than the highest existing Code, so a maximum of 7 yields 8.
            Dim iQuery As String = "SELECT MAX(Code) + 1 FROM  IBITITEM"
            rsTemp = OpenDataTable(iQuery, TableName, True)
            ' On an empty table MAX returns NULL, so numbering starts at 1.
            If IsDBNull(rsTemp.Rows(0).Item(0)) Then Return 1
            Return rsTemp.Rows(0).Item(0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function
#End Region

End Class
