' Stores TRNCLGMULTIPLECREDIT rows, each identified by Auto, branch, transaction date and a
' CreditID that counts up within those three. InsertUpdateRecord numbers added rows through
' GetNextCreditSrNo before writing the table. GetList returns the CreditIDs already used under one
' Auto, branch and date.
Option Explicit On

Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.CBSFunctions


Public Class dTrnClgMultipleCredit
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnClgMultipleCredit"
    Protected Const TableName As String = "TRNCLGMULTIPLECREDIT"

    'To get the Za List of Cheques
    Public Function GetRecord(ByRef ClgAuto As Integer, ByRef TrnDate As Object, ByRef BranchCode As Integer, ByRef CreditSrNo As Short, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                ' TrnDate arrives as Object and must convert with CDate. All four key parts are
                ' matched, with CreditSrNo compared against creditid.
                sQuery = "select " & dbHelper.GetFieldNames(TableName) & " from TRNCLGMULTIPLECREDIT where auto=" & ClgAuto & " and trndate='" & GetDateStringForSQL(CDate(TrnDate), False) & "' and branchcode=" & BranchCode & " and creditid=" & CreditSrNo
            Else
                sQuery = sQuery
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetRecord", gModuleName, True)
        End Try

    End Function
    Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim sClgBatchId As Integer, sTrnDate As Object = Nothing
        Dim sBranchCode As Integer
        Dim rsRows As DataRow
        Dim blnok As Boolean
        Dim dicNextCredit As New System.Collections.Generic.Dictionary(Of String, Integer)
        Try
            For Each rsRows In rs.Rows
                If rsRows.RowState = DataRowState.Added Then
                    sClgBatchId = CInt(rsRows("Auto")) : sTrnDate = rsRows("TrnDate") : sBranchCode = CInt(rsRows("BranchCode"))
                    ' The key joins Auto, branch and the SQL date text, so Auto 15 at branch 3
                    ' gives "15|3|" followed by the date, and credits are numbered separately per
                    ' Auto, branch and date. The lambda reads the loop variables just set to query
                    ' that group's next CreditID.
                    rsRows("CreditID") = NextNumberInSave(dicNextCredit, sClgBatchId & "|" & sBranchCode & "|" & GetDateStringForSQL(CDate(sTrnDate), False), Function() GetNextCreditSrNo(sClgBatchId, sBranchCode, CDate(sTrnDate)))
                End If
            Next
            blnok = UpdateDataTable(rs, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return blnok
    End Function
    Private Function GetNextCreditSrNo(ByVal ClgAuto As Integer, ByVal BranchID As Integer, ByVal TrnDate As Date) As Short
        Dim rs As DataTable, sSql As String
        Try
            sSql = ""
            ' MAX is NULL-guarded, so a group with no credits gets 1 and one with credits up to 2
            ' gets 3. The result is narrowed to Short by CShort.
            sSql = "select " & GetIsNullForSQL() & "(max(creditid),0)+ 1 as NewValue from TRNCLGMULTIPLECREDIT where auto=" & ClgAuto & " and branchcode = " & BranchID & " and trndate = '" & GetDateStringForSQL(TrnDate, False) & "' "
            rs = OpenDataTable(sSql, TableName, True)
            GetNextCreditSrNo = CShort(IIf(IsDBNull(rs.Rows(0)(0)), 1, rs.Rows(0)(0)))
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetNextCreditSrNo", gModuleName, True)
        End Try
    End Function
    Function GetList(ByVal BranchID As Integer, ByVal iRecNo As Integer, ByVal vTrnDate As Object) As DataTable
        Dim sSql As String = ""
        Try
            ' Only the creditid column is returned, for one Auto, branch and date.
            sSql = "select creditid from TRNCLGMULTIPLECREDIT where branchcode=" & BranchID & " and auto=" & iRecNo & " and trndate='" & GetDateStringForSQL(CDate(vTrnDate), False) & "'"
            GetList = OpenDataTable(sSql, TableName, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetList", gModuleName, True)
        End Try
    End Function
End Class
