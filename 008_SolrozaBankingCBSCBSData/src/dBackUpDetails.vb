' Reads and writes backup records and backup settings through the shared DataCommon helpers.
' dBackUpDetails loads one backup record by its Auto key, checks whether a backup of a given type
' exists for a date, and saves edited rows. dBackupParameters loads a single settings row, saves
' it, reads the SQL Server engine edition and reads the voucher-print-log flag. Each method passes
' any exception to LANVOVEXError with its own method name and the module name, and throws what
' that returns.
Option Strict Off
Option Explicit On

Imports BelviDorDataTypeGroup.BasicFunctions
Imports BelviDorErrorGroup.Errors
Imports LANVOVEX_dbHelper
Imports Solroza.Banking.CBS.Enums

Public Class dBackUpDetails : Inherits DataCommon
    Private Const TableName As String = "BackUpDetails"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBackUpDetails"
    ''' <summary>
    ''' sQuery is ByRef, so when it comes in blank the built query is handed back to the caller, who
    ''' can pass it again to skip rebuilding it.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = GetSelectQuery(TableName) & " where Auto = " & pAuto
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function IsBackuptaken(ByVal pBackUpdate As Object, ByVal pBackUpType As Short) As Boolean
        Try
            ' CDate accepts any value that converts to a date and then formats it with
            ' SQLDATEFORMAT(False); a value that cannot convert raises an error, which the Catch
            ' wraps.
            Dim psSql As String = "Select * from BackUpDetails where Backupdate = '" & CDate(pBackUpdate).ToString(SQLDATEFORMAT(False)) & "' and BackupType = " & pBackUpType
            Dim RsBackup As DataTable = OpenDataTable(psSql, TableName, True)
            If RsBackup.Rows.Count > 0 Then Return True
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsBackuptaken", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim lSequence As Long = 0
        Try
            ' Only on Oracle, and only when row 0 is newly added, does row 0 get its Auto value
            ' from SEQ_BackUpDetails; any further added rows keep whatever Auto they already hold.
            If dt.Rows.Count <> 0 AndAlso DBType = EnumClass.DataBaseTypeEnum.Oracle AndAlso dt.Rows(0).RowState = DataRowState.Added Then
                lSequence = GetNextSequenceValue("SEQ_BackUpDetails")
                dt.Rows(0)("Auto") = lSequence
            End If
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class

Public Class dBackupParameters : Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBackupParameters"
    Private Const TableName As String = "backupparameters"
    Public Function GetRecord(Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim psSQL As String
            ' When no query is passed, a query returning one row is built; a passed query is used
            ' unchanged on every database type.
            If IsNothing(sQuery) Then
                psSQL = "Select TOP 1 " & GetFieldNames(TableName) & " From backupparameters"
            Else
                psSQL = sQuery
            End If
            ' TOP is not Oracle syntax, so on Oracle the default query is replaced by one filtered
            ' with rowNum < 2, which also returns at most one row.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle AndAlso IsNothing(sQuery) Then
                psSQL = GetSelectQuery(TableName) & " where rowNum < 2"
            End If
            Return OpenDataTable(psSQL, TableName, True)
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
    Public Function GetSQLVersion() As Short
        Try
            Dim lVal As Object = ExecuteScalar("select SERVERPROPERTY('engineedition')", True)
            ' A Nothing or DBNull edition is reported as 0.
            If IsNothing(lVal) OrElse IsDBNull(lVal) Then Return 0
            Return CShort(lVal)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSQLVersion", gModuleName, True)
        Finally

        End Try
    End Function
    Public Function InsertVoucherPrintingLog() As Boolean
        Try

            Dim lVal As Object = ExecuteScalar("select AddVoucherPrintLog from BackUpParameters", True)
            ' A missing or null flag counts as 0, so the result is True only when the stored value
            ' equals 1; 2, for example, gives False.
            If IsNothing(lVal) OrElse IsDBNull(lVal) Then lVal = 0
            If lVal = 1 Then Return True
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertVoucherPrintingLog", gModuleName, True)
        Finally

        End Try
    End Function

End Class
