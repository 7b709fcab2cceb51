' Reads, lists and saves PatternMaster rows, which are keyed by pattern type and code. GetRecord
' and GetList filter on the type. VB writes the enum into the SQL as its numeric value.
' InsertUpdateRecord numbers newly added rows from GetNextCodeNo before UpdateDataTable persists
' the whole table.
Imports System.Data
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums
Public Class dPatternMaster
    Inherits DataCommon

    Protected Shadows Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dPatternMaster"
    Protected Shadows Const TableName As String = "PatternMaster"

    ''' <summary>
    ''' A caller-supplied sQuery replaces the built query, and both key arguments are then unused.
    ''' </summary>
    Public Function GetRecord(ByVal iPatternType As EnumClass.PatternTypeEnum, ByVal iPatternCode As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String
            If IsNothing(sQuery) Then
                strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from PatternMaster where type=" & iPatternType & " and code=" & iPatternCode
            Else
                strSQL = sQuery
            End If
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Codes run consecutively from the value GetNextCodeNo returns. For example, if it
            ' returns 15 and the table holds two Added rows and one Modified row, the added rows
            ' get 15 and 16 in row order. The modified row keeps its existing Code.
            Dim tCode As Double = GetNextCodeNo(TableName)
            For Each dr As DataRow In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Code") = tCode
                    tCode = tCode + 1
                End If
            Next
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns only code and description for one pattern type, sorted by code.
    ''' </summary>
    Public Function GetList(ByVal ePatternType As EnumClass.PatternTypeEnum) As DataTable
        Try
            Dim strSQL As String = "select code,description from PatternMaster where type=" & ePatternType & " order by code"
            Return OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class
