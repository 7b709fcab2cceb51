' Reads and writes the RESEACHCODEACMAPPING table, which pairs account numbers with research
' codes. GetRecord fetches the rows of one account, and GetList fetches every pair with only those
' two columns. InsertUpdateRecord saves a DataTable the caller has edited through the inherited
' UpdateDataTable. Each method rethrows failures through LANVOVEXError with its own name.
Option Strict On
Option Explicit On
''' <summary>
'''     Summary description for dReseachcodeAcMapping.
''' </summary>
Public Class dReseachcodeAcMapping
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dReseachcodeAcMapping"
    Protected Const TableName As String = "RESEACHCODEACMAPPING"
    ''' <summary>
    ''' A non-null sQuery replaces the built query entirely, and pAcNo is then ignored. The result
    ''' is still opened under the mapping table name.
    ''' </summary>
    Public Function GetRecord(ByVal pAcNo As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim pQuery As String
            If IsNothing(sQuery) Then
                pQuery = dbHelper.GetSelectQuery(TableName) & " where Acno = " & pAcNo & ""
            Else
                pQuery = CStr(sQuery)
            End If
            Return OpenDataTable(pQuery, TableName, True)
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
        Dim pQuery As String = String.Empty
        Try
            ' The table is opened with an empty table name, unlike GetRecord, and every mapping
            ' row is returned with no filter.
            pQuery = "select AcNo,ResearchCode from RESEACHCODEACMAPPING "
            Return OpenDataTable(pQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
