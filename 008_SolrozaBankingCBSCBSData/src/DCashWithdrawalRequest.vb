' Reads and saves rows of the CashWithdrawalRequest table through the OpenDataTable and
' UpdateDataTable helpers inherited from DataCommon. GetRecord fetches one row by its Auto key or
' runs a query text the caller supplies. InsertUpdateRecord asks GetAutoNo for the next free key,
' numbers the newly added rows from it and then saves the whole table. GetList returns the rows
' whose Status is not 9. Each method wraps a failure with LANVOVEXError, giving its own name and
' the module name, and rethrows it.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dCashWithdrawalRequest
	Inherits DataCommon
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCashWithdrawalRequest"
	Const tablename = "CashWithdrawalRequest"
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String
            ' With no query given, the lookup is on the Auto key; otherwise the caller's text runs
            ' as is and pAuto is ignored.
            If IsNothing(sQuery) Then
                strSQL = "select * from " & tablename & " where  Auto = " & pAuto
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
            If True Then
            
                ' Added rows are numbered upward from the next free key: if max Auto is 41 and
                ' three rows were added, they get 42, 43 and 44 in row order, while rows in other
                ' states keep their keys.
                Dim lAuto As Double
                lAuto = Me.GetAutoNo()
                For Each Row In rs.Rows
                    If Row.RowState = DataRowState.Added Then
                        Row.Item("Auto") = lAuto
                        lAuto = lAuto + 1
                    End If
                Next
            End If
            ' The result is whatever UpdateDataTable reports for the whole table, which covers
            ' modified and deleted rows as well as added ones.
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetAutoNo() As Integer
        Dim Strsql As String = ""
        Dim rs As New DataTable
        Try
            ' SQL Server and Oracle use their own null functions; other types use coalesce. All
            ' return max Auto plus 1, or 1
            ' on an empty table.
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Strsql = " select isnull(max(Auto),0)+1 as Auto from CashWithdrawalRequest"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                Strsql = " select nvl(max(Auto),0)+1 as Auto from CashWithdrawalRequest"
            Else
                Strsql = " select coalesce(max(Auto),0)+1 as Auto from CashWithdrawalRequest"
            End If
            rs = OpenDataTable(Strsql, tablename, True)
            ' An aggregate query returns a single row even on an empty table, so Rows(0) is
            ' present.
            Return CInt(rs.Rows(0).Item("Auto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function
    Public Function GetList() As DataTable
        Try
            Dim strSQL As String
            strSQL = "select * from CashWithdrawalRequest where Status <> 9 order by auto "
            Return OpenDataTable(strSQL, tablename, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class
