' Reads and writes statement print log rows and the per-print detail rows linked to them. Lookups
' go by account, optionally narrowed by deposit number and statement date, or by the Auto key. New
' log rows are saved in one of two ways. On Oracle, Auto values are assigned first and then the
' table is saved in bulk. Otherwise, each new row is inserted directly and marked unchanged before
' the bulk save. After printing, AddInStatementPrintDtl records the page range against a log row's
' Auto value.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Public Class dStatementPrintLog
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dStatementPrintLog"
    Protected Const TableName As String = "StatementPrintLog"

    ''' <summary>
    ''' A supplied sQuery is run verbatim and every other argument is ignored. Otherwise the filter
    ''' is built from Acno, plus DepositNo if given, plus StatementDate if the date is not null. For
    ''' example, pAcno 1001 with pDepositNo "5" and a set date yields "where Acno = 1001 and
    ''' DepositNo = 5 and StatementDate = '...'".
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Double, ByVal pStmtDate As Object, Optional ByVal pDepositNo As Object = Nothing, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim strSQL As String

        Try
            If IsNothing(sQuery) = True Then
                If IsNothing(pDepositNo) Then
                    strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from StatementPrintLog where Acno = " & pAcno
                Else
                    ' Val turns a non-numeric deposit number into 0 instead of raising an error.
                    strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from " & TableName & " where Acno = " & pAcno & " and DepositNo = " & Val(pDepositNo.ToString())
                End If
                If IsDateNull(pStmtDate) = False Then strSQL = strSQL & " and StatementDate = '" & CDate(pStmtDate).ToString(SQLDATEFORMAT(False)) & "'"
            Else
                strSQL = sQuery
            End If
            GetRecord = OpenDataTable(strSQL, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName, True)
        End Try

    End Function

    Public Function GetRecordByAuto(ByVal pAuto As Integer) As DataTable
        Dim strSQL As String

        Try
            strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from StatementPrintLog where Auto = " & pAuto
            GetRecordByAuto = OpenDataTable(strSQL, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Only rows in the Added state are handled here. Modified and deleted rows are left for
    ''' UpdateDataTable. The return value is whatever UpdateDataTable reports.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim dr As DataRow
        Dim strSQL As String
        Dim nextNo As Double
        Try
            ' The next number is fetched once, before the loop. Added rows then get consecutive
            ' values: if it returns 40, three new rows get 40, 41 and 42.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then nextNo = GetNextAutoNo(TableName)

            For Each dr In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        dr("auto") = nextNo
                        nextNo = nextNo + 1
                    Else
                        ' StatementDate is always the server's current time from getdate(), not
                        ' the row's value. Val of a DBNull field's empty text gives 0, so missing
                        ' numbers are stored as 0. Missing dates become SQL null. Quotes in
                        ' ClientIP are doubled so they stay inside the string literal.
                        strSQL = "insert into StatementPrintLog (CustNo,Acno,DepositNo,StatementDate,TotalRecords,ChargesApplied,Operator,StartDate,EndDate,NodeId,ClientIP,BranchCode,NoOfTimePrinted) values (" & Val(dr("CustNo").ToString()) & "," _
                                                          & Val(dr("Acno").ToString()) & "," _
                                                          & Val(dr("DepositNo").ToString()) & ",getdate()," _
                                                          & Val(dr("TotalRecords").ToString()) & " ," _
                                                          & Val(dr("ChargesApplied").ToString()) & "," _
                                                          & Val(dr("Operator").ToString()) & " ," _
                                                          & If(IsDBNull(dr("StartDate")), "null", "'" & GetDateStringForSQL(CDate(dr("StartDate")), False) & "'") & "," _
                                                          & If(IsDBNull(dr("EndDate")), "null", "'" & GetDateStringForSQL(CDate(dr("EndDate")), False) & "'") & " ," _
                                                          & Val(dr("NodeId").ToString()) & ",'" _
                                                          & Replace(dr("ClientIP").ToString(), "'", "''") & "'," _
                                                          & Val(dr("BranchCode").ToString()) & "," _
                                                          & Val(dr("NoOfTimePrinted").ToString()) & ")"

                        ' The insert and the SCOPE_IDENTITY query run as one batch, so the
                        ' identity read back belongs to this insert.
                        nextNo = Val(ExecuteScalar(strSQL & ";SELECT SCOPE_IDENTITY()", True) & "")

                        ' Marking the row unchanged stops UpdateDataTable from inserting it a
                        ' second time.
                        dr.AcceptChanges()
                    End If

                End If
            Next

            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch exp As Exception
            LANVOVEXError(exp, "InsertUpdateRecord", gModuleName, True)

        End Try
    End Function

    ''' <summary>
    ''' pOption 1 selects charged rows, 2 uncharged rows and 3 all rows. A pAcno narrows any of
    ''' these to one account. Any other option leaves strSQL empty, and that empty string is passed
    ''' to OpenDataTable as is.
    ''' </summary>
    Public Function GetList(ByVal pOption As Short, Optional ByVal pAcno As Object = Nothing) As DataTable
        Dim strSQL As String = ""
        Try

            If IsNothing(pAcno) Then
                Select Case pOption
                    Case 1
                        strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from StatementPrintLog where ChargesApplied = 1"
                    Case 2
                        strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from StatementPrintLog where ChargesApplied = 0"
                    Case 3
                        strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from StatementPrintLog "
                End Select
            Else
                Select Case pOption
                    Case 1
                        strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from " & TableName & " where ChargesApplied = 1 and Acno = " & Val(pAcno.ToString())
                    Case 2
                        strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from " & TableName & " where ChargesApplied = 0 and Acno = " & Val(pAcno.ToString())
                    Case 3
                        strSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from " & TableName & " where Acno = " & Val(pAcno.ToString())
                End Select
            End If

            GetList = OpenDataTable(strSQL, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' pLogAuto is the Auto value of the parent StatementPrintLog row. The function returns True
    ''' only when the insert runs without an exception. Errors are rethrown.
    ''' </summary>
    Public Function AddInStatementPrintDtl(ByVal pLogAuto As Integer, ByVal pStartPage As Integer, ByVal pEndPage As Integer, ByVal pPrintType As Short, ByVal pPrintFormat As String) As Boolean

        Dim strSQL As String
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                ' The timestamp is built on the client in en-US month-name form, such as
                ' "05/Mar/2024 14:30:00", so the text does not depend on the machine's culture.
                strSQL = "Insert Into StatementPrintLogDetail (LogAuto,StartPage,EndPage,PrintTime,PrintType,PrintFormat) " & _
                         "Values (" & pLogAuto & "," & pStartPage & "," & pEndPage & ",'" & Now.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US")) & " " & TimeOfDay.ToString("HH:mm:ss") & "'," & pPrintType & ",'" & Replace(pPrintFormat, "'", "''") & "')"
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle takes the detail key from its sequence and the time from the database's
                ' sysdate.
                strSQL = "Insert Into StatementPrintLogDetail (Auto, LogAuto,StartPage,EndPage,PrintTime,PrintType,PrintFormat) " & _
                         "Values (" & GetNextSequenceValue("seq_StatementPrintLogDetail") & " , " & pLogAuto & "," & pStartPage & "," & pEndPage & ",sysdate," & pPrintType & ",'" & Replace(pPrintFormat, "'", "''") & "')"
            End If

            ExecuteQuery(strSQL, True, 180)

            AddInStatementPrintDtl = True

        Catch exp As Exception
            Throw LANVOVEXError(exp, "AddInStatementPrintDtl", gModuleName, True)
        End Try
    End Function
End Class
