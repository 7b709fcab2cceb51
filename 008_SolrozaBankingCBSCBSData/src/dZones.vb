Imports System.Data.Common
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Data access for Zones (Code, Name), used by bZones; laid out like dRegions.
''' </summary>
Public Class dZones
    Inherits DataCommon

    Private Const TableName As String = "Zones"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dZones"

    ''' <summary>
    ''' The zone of this code (an empty table with the columns when there is none). When sQuery is
    ''' given, it replaces the lookup by ZoneID.
    ''' </summary>
    Public Function GetRecord(ByRef ZoneID As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim cmd As DbCommand
            If IsNothing(sQuery) Then
                cmd = GetDataCommand(dbHelper.GetSelectQuery(TableName) & " WHERE Code=@Code")
                cmd.Parameters.Add(GetDBParameter(cmd, "@Code", System.Data.DbType.Int16, ZoneID))
            Else
                cmd = GetDataCommand(CStr(sQuery))
            End If
            Return OpenCommandTable(cmd, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>A new row gets the next Code before it is saved.</summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            For Each dr As DataRow In rs.Rows
                If dr.RowState = DataRowState.Added Then dr.Item("Code") = GetNextCodeNo(TableName)
            Next
            rs.TableName = TableName
            Return UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>The integer list gives the codes in code order; any other option code and trimmed name in name order.</summary>
    Public Function GetList(ByRef intListOpt As EnumClass.myListOptions) As DataTable
        Try
            If intListOpt = EnumClass.myListOptions.mIntegerList Then
                Return OpenDataTable("SELECT Code FROM Zones ORDER BY Code", TableName)
            End If
            Return OpenDataTable("SELECT Code, LTRIM(RTRIM(Name)) AS Name FROM Zones ORDER BY Name", TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class
