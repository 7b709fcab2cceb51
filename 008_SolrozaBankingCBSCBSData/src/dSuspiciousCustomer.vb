' Stores entries in SuspiciousCustomer and answers whether a customer is flagged. New entries get
' AutoId values from GetNextCode, starting one past the highest in the whole table, before
' UpdateDataTable saves them. GetListForSuspEntryAuthorisation lists a branch's unauthorised
' entries for one mark kind, narrowed to the approver's user department when the branch master
' asks for it. IsSuspiciousCustomer reads the flag on the customer row, while
' IsSuspiciousMarkCustomer looks for mark-kind 1 entries in this table.
Imports Solroza.Banking.CBS.Enums
Public Class dSuspiciousCustomer
    Inherits DataCommon
    Private Const TableName As String = "SuspiciousCustomer"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSuspiciousCustomer"
    Public Function GetRecord(ByVal AutoId As Integer, Optional ByRef sQuery As String = "") As DataTable

        Try
            ' A blank sQuery is replaced by the built query and, because sQuery is ByRef, returned
            ' to the caller.
            If sQuery.Trim = "" Then
                sQuery = "Select * from SuspiciousCustomer where Autoid = " & AutoId
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Both the inner and the outer handler wrap the error, so a failure passes through
            ' LANVOVEXError twice.
            Try
                Dim lgAuto As Long = GetNextCode()
                ' AutoId runs across all branches. Added rows take consecutive values starting at
                ' GetNextCode: when the highest AutoId is 14, three added rows get 15, 16 and 17.
                For Each dr As DataRow In dt.Rows
                    If dr.RowState = DataRowState.Added Then
                        dr("AutoId") = lgAuto
                        lgAuto += 1
                    End If
                Next
                Return UpdateDataTable(dt, True)
            Catch ex As Exception
                Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
            End Try
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Private Function GetNextCode() As Integer
        Dim rs As DataTable
        Try
            rs = OpenDataTable("select max(AutoId)+ 1 as NewValue from SuspiciousCustomer", TableName, True)
            If Not rs Is Nothing AndAlso rs.Rows.Count <> 0 Then
                ' An empty table gives null for max, so numbering starts at 1. A missing result
                ' table also gives 1.
                Return IIf(IsDBNull(rs.Rows(0).Item(0)), 1, rs.Rows(0).Item(0))
            End If
            Return 1
        Catch ex As Exception
            GetNextCode = 0
            Throw LANVOVEXError(ex, "GetNextCode", gModuleName, True)
        Finally
            rs = Nothing
        End Try
    End Function
    Public Function GetListForSuspEntryAuthorisation(ByVal lngBranchId As Integer, ByVal intMark As Short, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rs As New DataTable
        Dim lngSprDept As Integer
        Dim dtBranchMaster As New dBranchMaster
        Dim strQuery As String
        Dim strCond As String = ""
        Try
            ' The branch must have a branch-master row, because the first row of the result is
            ' read.
            rs = dtBranchMaster.GetRecord(lngBranchId, Nothing)
            ' When UserDeptWiseAutho is 1, only entries made by operators in pSpr's user
            ' department are listed. If pSpr's department reads as 0 or less, an empty table is
            ' returned instead.
            If Not IsDBNull(rs.Rows(0)("UserDeptWiseAutho")) AndAlso rs.Rows(0)("UserDeptWiseAutho") = 1 Then
                lngSprDept = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                If lngSprDept > 0 Then
                    strCond = " and u.userdeptcode=" & lngSprDept & " "
                Else
                    rs = New DataTable
                    Return rs
                End If
            End If

            ' Lists entries of this branch that are not yet authorised, not Status 9 and of mark
            ' kind intMark. Each row carries the customer's name, city and sex and the operator's
            ' alphacode.
            strQuery = "select c.custno,cm.name,cm.rescity,cm.sex,u.alphacode,c.autoid,c.SuspDate,c.remarks,c.Operator from SuspiciousCustomer c,users u,customer cm where u.code=c.Operator and " _
                        & "c.branchcode=" & lngBranchId & " and " & GetIsNullForSQL() & "(c.Authorised,0) = 0 and " & GetIsNullForSQL() & "(c.status,0)<>9 and cm.code=c.custno " _
                        & "and c.markind=" & intMark
            strQuery = strQuery & strCond
            rs = OpenDataTable(strQuery, TableName, True)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForSuspEntryAuthorisation", gModuleName, True)
        End Try
    End Function
    Public Function IsSuspiciousCustomer(ByVal pCustNo As Long) As Boolean
        Try
            Dim objIsSusp As Object
            ' A customer with no row or a null result counts as not suspicious. Otherwise the
            ' value must equal CustomerTypeEnum.IsSuspiciousCustomer for the method to return
            ' True.
            objIsSusp = ExecuteScalar("select " & GetIsNullForSQL() & "(issuspicious,0) from customer where code = " & pCustNo, True)
            If IsNothing(objIsSusp) OrElse IsDBNull(objIsSusp) Then
                Return False
            End If
            If CShort(objIsSusp) = EnumClass.CustomerTypeEnum.IsSuspiciousCustomer Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsSuspiciousCustomer", gModuleName, True)
        Finally
        End Try
    End Function
    Public Function IsSuspiciousMarkCustomer(ByVal pCustNo As Long) As Boolean
        Dim rs As New DataTable
        Dim dtBranchMaster As New dBranchMaster
        Dim strQuery As String
        Dim strCond As String = ""
        Try

            ' Counts mark-kind 1 entries of any authorisation or status, so an unauthorised or
            ' Status 9 entry still makes this True.
            strQuery = "select count(*) from SuspiciousCustomer where custno = " & pCustNo & " and markind =1 "
            rs = OpenDataTable(strQuery, TableName, True)
            If rs.Rows.Count > 0 Then
                If rs.Rows(0)(0) > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsSuspiciousMarkCustomer", gModuleName, True)
        End Try
    End Function
End Class
