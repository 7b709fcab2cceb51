' Reads and saves WaiveCharges rows through the DataCommon helpers. New keys come from GetAutoNo
' as the highest Auto plus 1. InsertUpdateRecord applies those keys to added rows before
' UpdateDataTable saves the table. GetUnauthorisedList joins waivers with accounts and users, so
' pending waivers in a branch can be shown with the account name and the operator's code.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dWaiveCharges
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dWaiveCharges"
    Const tablename = "WaiveCharges"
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
            If True Then
                Dim lAuto As Double
                ' If max Auto is 12, three added rows become 13, 14 and 15 in row order, and rows
                ' in any other state keep their keys.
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
            ' Oracle uses nvl and every other database type uses isnull, so an empty table gives 1
            ' as the first key.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                Strsql = " select nvl(max(Auto),0)+1 as Auto from WaiveCharges"
            Else
                Strsql = " select isnull(max(Auto),0)+1 as Auto from WaiveCharges"
            End If
            rs = OpenDataTable(Strsql, tablename, True)
            Return CInt(rs.Rows(0).Item("Auto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function
    Public Function GetUnauthorisedList(ByVal mBranchCode As Integer) As DataTable
        Try
            Dim strSQL As String
            ' Lists each waiver whose authorised value is null or 0 in the branch. Because of the
            ' inner joins, a waiver whose AcNo has no match in accounts, or whose opr has no match
            ' in users, is left out of the list.
            strSQL = "select Auto,w.AcNo,a.Name,RevChgAmt,Remarks,u.alphacode from WaiveCharges w,accounts a,users u where w.Acno =a.acno and W.opr = u.code and " & GetIsNullForSQL() & "(w.authorised,0) = 0 and w.branchcode =  " & mBranchCode
            Return OpenDataTable(strSQL, tablename, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnauthorisedList", gModuleName, True)
        End Try
    End Function
End Class
