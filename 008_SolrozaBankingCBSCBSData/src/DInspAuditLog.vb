' Data access for InspAuditLog, compiled with Option Strict On. Unlike the other tables,
' InsertUpdateRecord numbers added rows from GetAutoNo only on Oracle. On any other database type,
' added rows are saved with whatever Auto they already carry. GetList returns one inspection's log
' entries, excluding status 9, in either date order.
Option Strict On
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dInspAuditLog
	Inherits DataCommon
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInspAuditLog"
	Const tablename = "InspAuditLog"
    Public Function GetRecord(ByVal pauto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String
            If IsNothing(sQuery) Then
                strSQL = "select * from " & tablename & " where  auto = " & pauto
            Else
                strSQL = CStr(sQuery)
            End If
            Return OpenDataTable(strSQL, tablename, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim Row As DataRow
            ' Postgress do not support Post CK
            Dim lAuto As Double
            ' Keys are assigned here only on Oracle; on any other database type the Auto column is
            ' left exactly as the caller set it.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                lAuto = Me.GetAutoNo()
                For Each Row In rs.Rows
                    If Row.RowState = DataRowState.Added Then
                        Row.Item("Auto") = lAuto
                        lAuto = lAuto + 1
                    End If
                Next
            End If
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetAutoNo() As Integer
        Dim Strsql As String = ""
        Dim rs As New DataTable
        Try
            ' The query text is set only for Oracle, the only case in which InsertUpdateRecord
            ' calls this method.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                Strsql = " select nvl(max(Auto),0)+1 as Auto from InspAuditLog"

            End If
            rs = OpenDataTable(Strsql, tablename, True)
            ' Under Option Strict On, CInt converts the column value, which is typed Object, to
            ' the Integer result.
            Return CInt(rs.Rows(0).Item("Auto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function
    Public Function GetList(ByVal mInspAuto As Integer, ByVal mOrderAsc As Boolean) As DataTable
        Try
            Dim strSQL As String
            ' mOrderAsc True gives oldest entries first and False gives newest first.
            ' GetIsNullForSQL supplies the current database's null function, so a null status
            ' counts as 0 and the row is kept, while rows with status 9 are dropped.
            If mOrderAsc Then
                strSQL = "select * from " & tablename & " where " & GetIsNullForSQL() & "(status,0)<> 9 and inspauto = " & mInspAuto & " order by EntryDate  "
            Else
                strSQL = "select * from " & tablename & " where " & GetIsNullForSQL() & "(status,0)<> 9 and inspauto = " & mInspAuto & " order by EntryDate  Desc"
            End If
            Return OpenDataTable(strSQL, tablename, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
