' Reads, lists, saves and deletes the instructing authorities, one row per Code, and lists the
' black-listed customers whose InstructingAuthority matches a given Code. Each method builds one
' command, with Code and the authority id passed as parameters, and any error is rethrown through
' LANVOVEXError with the method name. InsertUpdateRecord fills in missing codes through
' GetNextCode before the whole table is saved in one call.
Imports System.Data.Common
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Data access for InstructingAuthority (Code, Descr), the bodies that ask for customers to be
''' black-listed. BlackListedCustomers.InstructingAuthority points at Code.
''' </summary>
Public Class dInstructingAuthority
    Inherits DataCommon

    Private Const TableName As String = "InstructingAuthority"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInstructingAuthority"

    Public Function GetRecord(ByRef pCode As Short) As DataTable
        Try
            Dim cmd As DbCommand = GetDataCommand(dbHelper.GetSelectQuery(TableName) & " WHERE Code=@Code")
            cmd.Parameters.Add(GetDBParameter(cmd, "@Code", System.Data.DbType.Int16, pCode))
            Return OpenCommandTable(cmd, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' A new row saved without a Code gets the next free one.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Only added rows whose Code is null get a code, so modified rows and new rows that
            ' already carry a Code keep theirs; codes set here stay in the caller's table even if
            ' the save then fails.
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added AndAlso IsDBNull(dr.Item("Code")) Then dr.Item("Code") = GetNextCode()
            Next
            ' The table name is set here, whatever name the caller's table carried, before the
            ' save.
            dt.TableName = TableName
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Return OpenDataTable(dbHelper.GetSelectQuery(TableName) & " ORDER BY Code", TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Black-listed customers entered for this authority, without deleted ones (Status 9).
    ''' </summary>
    Public Function GetBlackListedCutomers(ByVal pInstrAuthoId As Short) As DataTable
        Try
            ' ISNULL on Status treats a row with no Status as live, so only Status 9 is left out.
            Dim cmd As DbCommand = GetDataCommand("SELECT * FROM BlackListedCustomers WHERE InstructingAuthority=@InstrAutho AND " & _
                                                  GetIsNullForSQL() & "(Status,0)<>9 ORDER BY FirstName")
            cmd.Parameters.Add(GetDBParameter(cmd, "@InstrAutho", System.Data.DbType.Int16, pInstrAuthoId))
            ' The result table carries the InstructingAuthority name although its rows come from
            ' BlackListedCustomers.
            Return OpenCommandTable(cmd, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBlackListedCutomers", gModuleName)
        End Try
    End Function

    Public Function GetNextCode() As Long
        Try
            Return GetNextCodeNo(TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCode", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' True when a row was deleted.
    ''' </summary>
    Public Function DeleteInstrAuthority(ByVal pCode As Long) As Boolean
        Try
            Dim cmd As DbCommand = GetDataCommand("DELETE FROM " & TableName & " WHERE Code=@Code")
            cmd.Parameters.Add(GetDBParameter(cmd, "@Code", System.Data.DbType.Int64, pCode))
            ' Deleting a Code that does not exist affects no rows and so returns False rather than
            ' failing.
            Return ExecuteCommand(cmd, True) > 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteInstrAuthority", gModuleName)
        End Try
    End Function

End Class
