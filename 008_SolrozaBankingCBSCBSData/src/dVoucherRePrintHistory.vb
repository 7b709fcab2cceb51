' Reads and writes voucher reprint history in VOUCHERREPRINTHISTORY, and print-log rows in
' KYCPrintHistory or VoucherPrintHistory, through the DataCommon helpers. Reads build a SELECT
' from the dbHelper field list of the table. Writes number the newly added rows, then hand the
' whole table to UpdateDataTable. In both print-log methods, pType 1 means the KYC table and 2
' means the document table. Exceptions are rethrown through LANVOVEXError with the method and
' module name.
Option Strict Off
Option Explicit On

Imports System.Data
Imports iCBSEnums.eCBSEnums
Imports iCBSEnums.eCBSEnums.eTransactionBelongsTo


Public Class dVoucherRePrintHistory
    Inherits DataCommon

    Private Const TableName As String = "VOUCHERREPRINTHISTORY"

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dVoucherRePrintHistory"

    Public Function GetRecord(ByVal pAuto As Long) As DataTable
        'Language=StoredProcedure
        Dim pSQL As String
        Dim pDT As DataTable = Nothing

        Try
            ' pAuto is formatted straight into the WHERE clause on the Auto column.
            pSQL = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} WHERE Auto={1} ", TableName, pAuto)
            pDT = OpenDataTable(pSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

        Return pDT
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim lblnRetunVal As Boolean = False
        Dim iAutoNo As Integer
        Dim dr As DataRow
        Try

            ' Only Added rows get a key. GetNextAutoNo is called once, on the first added row, and
            ' the number is then incremented for each later added row. For example, three added
            ' rows with a first value of 41 become 41, 42 and 43. Rows in any other state keep
            ' their Auto.
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If iAutoNo = 0 Then
                        iAutoNo = GetNextAutoNo(TableName, "Auto")
                    End If

                    dr("Auto") = iAutoNo
                    iAutoNo += 1
                End If
            Next
            ' Every row, whatever its state, goes to UpdateDataTable in one call, and that call's
            ' result is returned.
            lblnRetunVal = UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return lblnRetunVal
    End Function
    Public Function GetList() As DataTable
        'Language=StoredProcedure
        Dim pSQL As String
        Dim pDT As DataTable = Nothing

        Try
            pSQL = String.Format("SELECT " & dbHelper.GetFieldNames(TableName) & " FROM {0} ", TableName)
            pDT = OpenDataTable(pSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

        Return pDT
    End Function
    Public Function GetAutoNo() As Integer
        'Language=StoredProcedure  
        Try

            Dim strSQL As String = ""
            Dim pDt As New DataTable
            ' The function named by GetIsNullForSQL turns the null MAX of an empty table into 0,
            ' giving 1. A highest Auto of 17 gives 18.
            strSQL = " select " & GetIsNullForSQL() & "(max(Auto),0)+1 as Auto from VOUCHERREPRINTHISTORY "
            pDt = OpenDataTable(strSQL, TableName, True)

            Return Val(pDt.Rows(0).Item("Auto"))
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordPrintLog(ByVal pAuto As Integer, ByVal pType As Short) As DataTable
        'Language=StoredProcedure
        Dim pSQL As String
        Dim TableName1 As String
        Try
            ' These print-log tables are keyed by AutoNo rather than Auto.
            If pType = 1 Then
                'KYC
                TableName1 = "KYCPrintHistory"
            ElseIf pType = 2 Then
                'Document
                TableName1 = "VoucherPrintHistory"
            End If
            pSQL = String.Format("SELECT " & dbHelper.GetFieldNames(TableName1) & " FROM {0} WHERE AutoNo={1} ", TableName1, pAuto)
            Return OpenDataTable(pSQL, TableName1, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordPrintLog", gModuleName, True)
        End Try
    End Function

    Public Function AddRecordToPrintLog(ByRef dt As DataTable, ByVal pType As Short) As Boolean
        Dim lblnRetunVal As Boolean = False
        Dim iAutoNo As Integer
        Dim dr As DataRow
        Try
            ' The new table name is visible to the caller and is the table that GetNextAutoNo
            ' numbers against. Any other pType leaves the current name in place.
            If pType = 1 Then
                'KYC
                dt.TableName = "KYCPrintHistory"
            ElseIf pType = 2 Then
                'Document
                dt.TableName = "VoucherPrintHistory"
            End If


            ' Numbers rows the same way as InsertUpdateRecord, but on the AutoNo column.
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If iAutoNo = 0 Then
                        iAutoNo = GetNextAutoNo(dt.TableName, "AutoNo")
                    End If

                    dr("AutoNo") = iAutoNo
                    iAutoNo += 1
                End If
            Next
            lblnRetunVal = UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddRecordToPrintLog", gModuleName, True)
        End Try
        Return lblnRetunVal
    End Function
End Class
