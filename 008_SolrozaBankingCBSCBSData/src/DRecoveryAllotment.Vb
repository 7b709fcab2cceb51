Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dRecoveryAllotment
	Inherits DataCommon
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRecoveryAllotment"
	Const tablename = "RecoveryAllotment"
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
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                Strsql = " select nvl(max(Auto),0)+1 as Auto from RecoveryAllotment"
            End If
            rs = OpenDataTable(Strsql, tablename, True)
            Return CInt(rs.Rows(0).Item("Auto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function
End Class
