' Reads and saves rows of the DDStock table through the shared DataCommon helpers, reports whether
' that table holds any rows, and bulk-copies deposit-interest transactions into Dailytransactions.
' Reads build a select from dbHelper unless the caller passes its own query. Saves hand a changed
' DataTable to UpdateDataTable. Every method wraps any exception with LANVOVEXError, tagged with a
' method name and gModuleName, and rethrows it.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS

Public Class dDDStock
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDDStock"
    Protected Const TableName As String = "DDStock"

    ''' <summary>
    ''' Looks up one stock row by branch and starting number. A non-blank sQuery replaces the built
    ''' query entirely, so the two key arguments are then ignored. The optional dt is passed on to
    ''' OpenDataTable together with the table name.
    ''' </summary>
    Public Function GetRecord(ByRef BranchCode As Integer, ByRef StartingNo As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim qry As String

        Try
            If sQuery.Trim = "" Then
                ' The keys are concatenated as bare numbers, so BranchCode 3 and StartingNo 1001
                ' add " where branchcode=3 and startingnumber=1001" to the generated select.
                qry = dbHelper.GetSelectQuery("ddstock") & " where branchcode=" & BranchCode & " and startingnumber=" & StartingNo
            Else
                qry = sQuery
            End If

            Return OpenDataTable(qry, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try
    End Function

    ''' <summary>
    ''' Writes whatever inserts, edits and deletions dt carries in one UpdateDataTable call and
    ''' returns its result. Unlike dDelChnlAccessLog, no key values are assigned here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Counts the DDStock rows; the result stays False unless one of the checks below sets it to
    ''' True.
    ''' </summary>
    Public Function IsDDStockEmpty() As Boolean
        Dim dt As New DataTable
        Try
            IsDDStockEmpty = False
            Dim Qry As String = "select count(*) from ddstock"
            dt = OpenDataTable(Qry, dt, TableName, True)

            ' The count query yields a single row, so a count of 0 returns True, while a count of
            ' 5 skips this branch and leaves the result False.
            If dt.Rows.Count <> 0 AndAlso CInt(dt.Rows(0)(0)) = 0 Then
                IsDDStockEmpty = True
                Exit Function
            End If

            If dt.Rows.Count <= 0 AndAlso IsDBNull((dt.Rows(0))) Then
                IsDDStockEmpty = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Streams the rows of GenerateDepositInterestDailytransactions into Dailytransactions with
    ''' SqlBulkCopy, reading through an open data reader while the bulk copy writes on a second
    ''' connection variable. It returns True once WriteToServer completes, and any failure is
    ''' rethrown wrapped.
    ''' </summary>
    Public Function GenerateVoucherForDepositInterest() As Boolean
        Dim oDestConnection As SqlConnection
        Dim oSourceConnection As SqlConnection
        Dim oCommand As SqlCommand
        Dim reader As SqlDataReader = Nothing
        Dim sQuery As String = String.Empty

        oCommand = Nothing
        oSourceConnection = New SqlConnection()
        oDestConnection = New SqlConnection()

        Try
            oSourceConnection = cnOpenSP
            oCommand = New SqlCommand("SELECT * FROM GenerateDepositInterestDailytransactions", oSourceConnection)
            reader = oCommand.ExecuteReader()

            oDestConnection = cnOpenSP

            ' Set up the bulk copy object. 
            Using bulkCopy As New SqlBulkCopy(oDestConnection)

            bulkCopy.DestinationTableName = "Dailytransactions"
            ' Each mapping pairs a source column with the destination column of the same name.
            ' Destination columns that are not listed are not filled by the copy, and a mapped
            ' name missing from the source makes WriteToServer fail.
            bulkCopy.ColumnMappings.Add("Auto", "Auto")
            bulkCopy.ColumnMappings.Add("TrnDate", "TrnDate")
            bulkCopy.ColumnMappings.Add("BranchCode", "BranchCode")
            bulkCopy.ColumnMappings.Add("Acno", "Acno")
            bulkCopy.ColumnMappings.Add("DepositNumber", "DepositNumber")
            bulkCopy.ColumnMappings.Add("Status", "Status")
            bulkCopy.ColumnMappings.Add("Type", "Type")
            bulkCopy.ColumnMappings.Add("CrDr", "CrDr")
            bulkCopy.ColumnMappings.Add("Amount", "Amount")
            bulkCopy.ColumnMappings.Add("Particulars", "Particulars")
            bulkCopy.ColumnMappings.Add("AcType", "AcType")
            bulkCopy.ColumnMappings.Add("VoucherTakenFrom", "VoucherTakenFrom")
            bulkCopy.ColumnMappings.Add("VoucherType", "VoucherType")
            bulkCopy.ColumnMappings.Add("ScrollID", "ScrollID")
            bulkCopy.ColumnMappings.Add("TDBatchNumber", "TDBatchNumber")
            bulkCopy.ColumnMappings.Add("DenominationFlag", "DenominationFlag")
            bulkCopy.ColumnMappings.Add("SystemGenerated", "SystemGenerated")
            bulkCopy.ColumnMappings.Add("ValueDate", "ValueDate")
            bulkCopy.ColumnMappings.Add("EntryTime", "EntryTime")
            bulkCopy.ColumnMappings.Add("EntryNode", "EntryNode")
            bulkCopy.ColumnMappings.Add("AuthorisationTime", "AuthorisationTime")
            bulkCopy.ColumnMappings.Add("AuthorisationNode", "AuthorisationNode")
            bulkCopy.ColumnMappings.Add("Operator", "Operator")
            bulkCopy.ColumnMappings.Add("Supervisor", "Supervisor")
            bulkCopy.ColumnMappings.Add("Authorised", "Authorised")
            bulkCopy.ColumnMappings.Add("TransactionCode", "TransactionCode")
            bulkCopy.ColumnMappings.Add("CurrencyCode", "CurrencyCode")
            bulkCopy.ColumnMappings.Add("CurrencyRate", "CurrencyRate")
            bulkCopy.ColumnMappings.Add("CurrencyAmount", "CurrencyAmount")

            ' Rows go to the server in batches of up to 50000, and the whole operation may run for
            ' 480 seconds before timing out.
            bulkCopy.BatchSize = 50000
            bulkCopy.BulkCopyTimeout = 480

            ' Write from the source to the destination. 
            bulkCopy.WriteToServer(reader)
            Return True
            End Using

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateVoucherForDepositInterest", gModuleName, True)
        Finally
            ' Runs on success and on failure alike, closing both connections and disposing the
            ' reader before any wrapped exception leaves the method.
            oSourceConnection.Close()
            oDestConnection.Close()
            oCommand = Nothing
            If reader IsNot Nothing Then reader.Dispose()
            oCommand = Nothing

        End Try
    End Function
End Class
