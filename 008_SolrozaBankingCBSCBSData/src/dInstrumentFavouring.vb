Imports System.Data.Common
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Data access for InstrumentFavouring, the payee names kept per branch for cheques and drafts,
''' keyed by Auto.
''' </summary>
Public Class dInstrumentFavouring
    Inherits DataCommon

    Private Const TableName As String = "InstrumentFavouring"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInstrumentFavouring"

    Public Function GetRecord(ByVal intAuto As Integer) As DataTable
        Try
            Dim cmd As DbCommand = GetDataCommand(dbHelper.GetSelectQuery(TableName) & " WHERE Auto=@Auto")
            cmd.Parameters.Add(GetDBParameter(cmd, "@Auto", System.Data.DbType.Int32, intAuto))
            Return OpenCommandTable(cmd, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' A new row comes with Auto 0 from the business class; it gets the next Auto here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added AndAlso (IsDBNull(dr.Item("Auto")) OrElse CInt(dr.Item("Auto")) = 0) Then
                    dr.Item("Auto") = GetNextAutoNo(TableName)
                End If
            Next
            dt.TableName = TableName
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Favourings of the branch that the business class has not marked deleted.
    ''' </summary>
    Public Function GetList(ByVal BranchCode As Integer) As DataTable
        Try
            Dim cmd As DbCommand = GetDataCommand(dbHelper.GetSelectQuery(TableName) & " WHERE BranchCode=@BranchCode AND " & _
                                                  GetIsNullForSQL() & "(Status,0)<>@Deleted ORDER BY Favouring")
            cmd.Parameters.Add(GetDBParameter(cmd, "@BranchCode", System.Data.DbType.Int32, BranchCode))
            cmd.Parameters.Add(GetDBParameter(cmd, "@Deleted", System.Data.DbType.Int32, CInt(enumStatus.statusDeleted)))
            Return OpenCommandTable(cmd, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

End Class
