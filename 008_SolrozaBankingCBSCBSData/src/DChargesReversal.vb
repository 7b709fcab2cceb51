' Reads and saves ChargesReversal rows through the DataCommon helpers, and also hands out batch
' numbers. Auto keys and batch ids both come from max-plus-one queries. InsertUpdateRecord gives
' each added row an Auto key before UpdateDataTable saves the table. GetNextBatchid only returns a
' number and writes nothing, so the caller puts it on the rows of a batch. GetUnauthorisedList
' then shows those batches while they are still waiting for authorisation.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Public Class dChargesReversal
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChargesReversal"
    Const tablename = "ChargesReversal"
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
                ' If max Auto is 7, two added rows get 8 and 9, and rows that were already loaded
                ' keep their keys.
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
            ' Oracle uses nvl for the null case and every other database type uses isnull; either
            ' way an empty table yields 1.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                Strsql = " select nvl(max(Auto),0)+1 as Auto from ChargesReversal"
            Else
                Strsql = " select isnull(max(Auto),0)+1 as Auto from ChargesReversal"
            End If
            rs = OpenDataTable(Strsql, tablename, True)
            Return CInt(rs.Rows(0).Item("Auto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns one more than the highest Batchid, or 1 when no rows exist.
    ''' </summary>
    Public Function GetNextBatchid() As Integer
        Dim Strsql As String = ""
        Dim rs As New DataTable
        Try
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                Strsql = " select nvl(max(Batchid),0)+1 as Batchid from ChargesReversal"
            Else
                Strsql = " select isnull(max(Batchid),0)+1 as Batchid from ChargesReversal"
            End If
            rs = OpenDataTable(Strsql, tablename, True)
            Return CInt(rs.Rows(0).Item("Batchid"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchid", gModuleName, True)
        End Try
    End Function
    Public Function GetUnauthorisedList(ByVal mBranchCode As Integer) As DataTable
        Try
            Dim strSQL As String
            ' Unauthorised rows are those with authorised null or 0. They are grouped by batch,
            ' date and the operator's alphacode from users, and TotalAc counts the rows in each
            ' group: a batch of five rows entered by one operator gives one line with TotalAc 5.
            strSQL = "select Batchid,TrnDate,count(*) as TotalAc, u.Alphacode,min(opr) as Opr  from ChargesReversal c,users u where  c.opr = u.code and isnull(c.authorised,0) = 0 and c.branchcode =  " & mBranchCode & " group by  Batchid,TrnDate,u.Alphacode "
            Return OpenDataTable(strSQL, tablename, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnauthorisedList", gModuleName, True)
        End Try
    End Function
End Class
