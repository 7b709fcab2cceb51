' Gives data access to the CommemoStockReturn table through the DataCommon helpers OpenDataTable,
' UpdateDataTable and ExecuteScalar. GetRecord and GetList read rows, and InsertUpdateRecord saves
' a DataTable after GetAutoNo numbers its new rows. GetListAuthorised lists a branch's
' unauthorised rows, narrowed to the operator's department when the branch record asks for that.
' Every method rethrows failures through LANVOVEXError with a method label and gModuleName.
Option Strict Off
Option Explicit On

Imports System

Public Class dCommemoStockReturn
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCommemoStockReturn"

    Private Const TableName As String = "CommemoStockReturn"

    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable

        Try

            Dim sSql As String

            ' A caller-supplied query replaces the default lookup entirely, so pAuto is ignored
            ' whenever sQuery is given.
            If IsNothing(sQuery) Then
                sSql = dbHelper.GetSelectQuery(TableName) & " where  Auto = " & pAuto
            Else
                sSql = sQuery
            End If

            Return OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Try

            Dim AutoNo As Double
            Dim ds As DataRow

            ' Numbering starts one above the current maximum Auto. For example, with a maximum of
            ' 41 and two Added rows, those rows get 42 and 43, while Modified or Deleted rows keep
            ' their Auto.
            AutoNo = GetAutoNo()

            For Each ds In rs.Rows
                If ds.RowState = DataRowState.Added Then
                    ds("Auto") = AutoNo
                    AutoNo += 1
                End If

            Next
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)

        End Try
    End Function

    Public Function GetList() As DataTable

        Try
            Dim sSql As String
            ' Lists rows whose Status is 0, with a null Status replaced by 0 so that it also
            ' passes.
            sSql = dbHelper.GetSelectQuery(TableName) & " Where " & GetIsNullForSQL() & "(Status,0) = 0 "

            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function


    Public Function GetAutoNo() As Integer

        Try
            Dim p_sSQL As String = ""
            Dim rs As New DataTable

            ' On an empty table max(Auto) is null, so the default 0 gives 1 as the first number.
            p_sSQL = " select " & GetIsNullForSQL() & "(max(Auto),0)+1 as Auto from CommemoStockReturn "
            rs = OpenDataTable(p_sSQL, TableName, True)

            GetAutoNo = Val(rs.Rows(0).Item("Auto"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName, True)

        End Try
    End Function

    Public Function GetListAuthorised(ByVal pBranchCode As Int32, Optional ByVal pSpr As Integer = 0) As DataTable

        Dim rs As New DataTable
        Dim oBrk As New dBranchMaster
        Dim sSql As String
        Dim psubAdd As String = ""
        Dim iDeptCode As Integer

        Try
            rs = oBrk.GetRecord(pBranchCode, Nothing)
            ' When the branch record sets UserDeptWiseAutho to 1, only entries by operators in
            ' pSpr's department are listed.
            If Not IsDBNull(rs.Rows(0).Item("UserDeptWiseAutho")) Then
                If rs.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    'Get Department code
                    iDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If iDeptCode > 0 Then
                        psubAdd = " and u.userdeptcode=" & iDeptCode & " "
                    Else
                        ' An operator with no department code gets an empty DataTable with no
                        ' columns rather than the whole branch list.
                        rs = New DataTable
                        Return rs
                    End If
                End If
            End If


            ' Selects the branch's rows where Status and Authorised are both 0 or null. The LEFT
            ' JOIN keeps rows whose Opr matches no user, showing Opr as null, unless the
            ' department filter in psubAdd applies.
            sSql = " select c.Auto,c.CommemoCode,c.BranchCode,c.TrnDate,c.NoOfUnits,u.AlphaCode as Opr,c.EntryNode  from CommemoStockReturn c LEFT OUTER JOIN Users u ON c.Opr = u.Code    Where " _
            & GetIsNullForSQL() & "(c.Status,0) = 0 and " _
            & GetIsNullForSQL() & "(c.Authorised,0) = 0  " _
            & " and c.BranchCode = " & pBranchCode & " " & psubAdd
            rs = OpenDataTable(sSql, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAuthorised", gModuleName, True)
        End Try

    End Function

End Class
