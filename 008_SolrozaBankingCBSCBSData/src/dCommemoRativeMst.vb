' Maintains the CommemoRativeMst master of commemorative items, looked up either by Auto or by
' Code. It also joins the master with stock and branch tables to build a balance view. Deletion is
' soft: DeleteRecord sets Status to 9, GetList shows only status 0, and the view hides status 9.
' InsertUpdateRecord does not set Auto, so any key on added rows must come from the caller, for
' example from GetAutoNo.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OracleClient
Imports System.Transactions
Public Class dCommemoRativeMst : Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCommemoRativeMst"
    Private Const TableName As String = "CommemoRativeMst"
    Public Function GetRecord(ByVal pAuto As Integer, _
                              Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSql As String
        Dim rs As DataTable
        Try
            If IsNothing(sQuery) Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where " & _
                        " Auto = " & pAuto
            Else
                sSql = sQuery
            End If
            rs = OpenDataTable(sSql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' The table is saved exactly as given, with no key assignment.
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetAutoNo() As Integer
        Try
            Dim SqlStr As String = ""
            Dim rs As New DataTable
            ' Returns one more than the largest Auto. An empty table gives 1, and a maximum of 7
            ' gives 8.
            SqlStr = " select " & GetIsNullForSQL() & "(max(Auto),0)+1 as Auto from CommemoRativeMst "
            rs = OpenDataTable(SqlStr, TableName, True)
            GetAutoNo = Val(rs.Rows(0).Item("Auto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)
        End Try
    End Function
    Public Function GetList() As DataTable
        Dim rs As DataTable
        Try
            Dim strsql As String = dbHelper.GetSelectQuery(TableName) & " where " & _
                                        GetIsNullForSQL() & "(status,0) = 0 "
            rs = OpenDataTable(strsql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function DeleteRecord(pAuto As Integer) As Boolean
        Try
            Dim sSQL As String
            ' The row is kept and only marked as Status 9, which GetList and GetCommemorativeView
            ' then leave out.
            sSQL = "update CommemoRativeMst set status = 9 where Auto = " & pAuto & " "
            ExecuteQuery(sSQL, True, 180)
            ' Returns True whenever ExecuteQuery did not throw, even if no row had this Auto.
            DeleteRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordCode(ByVal pCode As String, _
                                 Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSql As String
        Dim rs As DataTable
        Try
            If IsNothing(sQuery) Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where " & _
                        " UPPER(Code) = '" & pCode.ToUpper.Replace("'", "''") & "'"
            Else
                sSql = sQuery
            End If
            rs = OpenDataTable(sSql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordCode", gModuleName, True)
        End Try
    End Function
    'CommemorativeView
    Public Function GetCommemorativeView(ByVal pBranchCode As Integer, ByVal pCurrencyCode As String) As DataTable
        Dim rsView As DataTable = Nothing
        Try
            ' These are implicit inner joins, so a stock row appears only when both its
            ' commemorative code and its branch exist.
            Dim strSQL As String = "SELECT cd.BranchCode,B.Name AS BranchName,c.Currency,cd.CommemoCode,c.Description,c.FaceValue,c.SellValue,cd.Balance "
            strSQL = strSQL & " FROM CommemoStockdtl cd,CommemoRativeMst c,BranchMaster B "
            strSQL = strSQL & " WHERE cd.CommemoCode = c.Code AND " & GetIsNullForSQL() & "(c.Status,0) <> 9 AND B.Code=cd.BranchCode "
            ' A pBranchCode of 0 or less leaves the branch unfiltered, so every branch is listed.
            If pBranchCode > 0 Then
                strSQL = strSQL & " AND cd.BranchCode=" & pBranchCode
            End If
            ' A Nothing or blank currency adds no currency filter. Otherwise the trimmed code is
            ' compared upper-cased.
            If Not pCurrencyCode Is Nothing AndAlso pCurrencyCode.Trim.Length > 0 Then
                strSQL = strSQL & " AND UPPER(c.Currency)='" & pCurrencyCode.Trim.ToUpper.Replace("'", "''") & "'"
            End If
            strSQL = strSQL & " ORDER BY cd.BranchCode,c.Currency "
            rsView = OpenDataTable(strSQL, "CommemorativeView", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCommemorativeView", gModuleName, True)
        End Try
        ' rsView keeps its Nothing value only if the query never ran, and in that case the handler
        ' has already thrown.
        Return rsView
    End Function

End Class
