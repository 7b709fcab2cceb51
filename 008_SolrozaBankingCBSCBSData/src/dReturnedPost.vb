' Reads and saves ReturnedPost records and lists them for each step of a return at one branch. The
' steps are return entries awaiting authorisation, authorised returns awaiting a reverse entry,
' and reverse entries awaiting authorisation. The three list methods share one branch check. When
' the branch's UserDeptWiseAutho flag is 1, a list only shows entries by operators in the user
' department of pSpr. Every list excludes rows whose Status is 9, a null status counting as 0.
' Only Option Explicit is set, so the late-bound comparison of the branch flag compiles.
Option Explicit On
''' <summary>
'''     Summary description for dReturnedPost.
''' </summary>
Public Class dReturnedPost
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dReturnedPost"
    Protected Const TableName As String = "ReturnedPost"
    Public Function GetRecord(ByVal pAutoNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim pQuery As String
            If IsNothing(sQuery) Then
                ' A non-null sQuery is run instead of the Auto lookup.
                pQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from ReturnedPost Where Auto=" & pAutoNo
            Else
                pQuery = CStr(sQuery)
            End If
            Return OpenDataTable(pQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim lgAuto As Double
            ' Added rows get consecutive auto values from GetNextAutoNo in row order. Other rows
            ' keep their value.
            lgAuto = GetNextAutoNo(TableName)
            For Each dr As DataRow In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = lgAuto
                    lgAuto = lgAuto + 1
                End If
            Next
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists return entries not yet authorised (ReturnAuthorised=0, ReverseAuthorised=0), joined to
    ''' the account name and to the operator who entered the return.
    ''' </summary>
    Public Function GetListToAuthoriseReturnPost(ByVal pBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dt As New DataTable
        Dim dtBranch As DataTable
        Dim objBranch As New dBranchMaster
        Dim lnUsrDeptCode As Integer
        Dim pQuery As String
        Dim strWhere As String = ""
        Try
            dt = objBranch.GetRecord(pBranchId)
            ' The branch record must exist. An empty result makes Rows(0) throw, and that error is
            ' rethrown through LANVOVEXError.
            If Not (IsDBNull(dt.Rows(0)("UserDeptWiseAutho"))) Then
                ' With department-wise authorisation on, the department of user pSpr is looked up,
                ' a null department reading as 0. A department of 4 appends " and u.userdeptcode=4
                ' ". A department of 0 returns an empty DataTable with no columns, so the caller
                ' gets no rows. With the default pSpr of 0, the lookup is for user code 0.
                If dt.Rows(0)("UserDeptWiseAutho") = 1 Then
                    lnUsrDeptCode = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    If lnUsrDeptCode > 0 Then
                        strWhere = " and u.userdeptcode=" & lnUsrDeptCode & " "
                    Else
                        dtBranch = New DataTable
                        Return dtBranch
                    End If
                End If
            End If
            pQuery = "Select R.Auto,A.Acno,A.Name,R.PostDate,R.ReturnedDate,U.AlphaCode,U.Code From ReturnedPost R,Accounts A,Users U Where R.ReturnAuthorised=0 And R.ReverseAuthorised=0 And " _
            & GetIsNullForSQL() & "(R.Status,0)<>9 And A.Acno=R.Acno And U.Code=R.ReturnEntryOpr And R.BranchCode=" & pBranchId & strWhere & " Order By R.Auto"
            Return OpenDataTable(pQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToAuthoriseReturnPost", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists reverse entries that follow an authorised return (ReturnAuthorised=1, ReverseEntryDate
    ''' set) and still need authorising. The operator shown, and the one the department filter
    ''' tests, is the one who made the reverse entry.
    ''' </summary>
    Public Function GetListToAuthoriseReverseEntries(ByVal pBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dt As New DataTable
        Dim dtBranch As DataTable
        Dim objBranch As New dBranchMaster
        Dim lnUsrDeptCode As Integer
        Dim pQuery As String
        Dim strWhere As String = ""
        Try
            dt = objBranch.GetRecord(pBranchId)
            ' The same department rule as in GetListToAuthoriseReturnPost applies, and the branch
            ' record must exist here too.
            If Not (IsDBNull(dt.Rows(0)("UserDeptWiseAutho"))) Then
                If dt.Rows(0)("UserDeptWiseAutho") = 1 Then
                    lnUsrDeptCode = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    If lnUsrDeptCode > 0 Then
                        strWhere = " and u.userdeptcode=" & lnUsrDeptCode & " "
                    Else
                        dtBranch = New DataTable
                        Return dtBranch
                    End If
                End If
            End If
            pQuery = "Select R.Auto,A.Acno,A.Name,R.ReturnedDate,R.ReverseEntryDate,U.AlphaCode,U.Code From ReturnedPost R,Accounts A,Users U Where R.ReturnAuthorised=1 And R.ReverseAuthorised=0 And " _
            & GetIsNullForSQL() & "(R.Status,0)<>9 And A.Acno=R.Acno And U.Code=R.ReverseEntryOpr And R.ReverseEntryDate Is Not Null And R.BranchCode=" & pBranchId & strWhere & " Order By R.Auto"
            Return OpenDataTable(pQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToAuthoriseReverseEntries", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists authorised returns that have no reverse entry yet. The operator shown, and the
    ''' department filter, refer to whoever entered the return.
    ''' </summary>
    Public Function GetListForReverseEntries(ByVal pBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dt As New DataTable
        Dim dtBranch As DataTable
        Dim objBranch As New dBranchMaster
        Dim lnUsrDeptCode As Integer
        Dim pQuery As String
        Dim strWhere As String = ""
        Try
            dt = objBranch.GetRecord(pBranchId)
            If Not (IsDBNull(dt.Rows(0)("UserDeptWiseAutho"))) Then
                If dt.Rows(0)("UserDeptWiseAutho") = 1 Then
                    lnUsrDeptCode = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))
                    If lnUsrDeptCode > 0 Then
                        strWhere = " and u.userdeptcode=" & lnUsrDeptCode & " "
                    Else
                        dtBranch = New DataTable
                        Return dtBranch
                    End If
                End If
            End If
            ' Compared with the first list, this adds ReturnReason in place of ReturnedDate and
            ' also requires ReverseEntryDate to be null.
            pQuery = "Select R.Auto,A.Acno,A.Name,R.PostDate,R.ReturnReason,U.AlphaCode,U.Code From ReturnedPost R,Accounts A,Users U Where R.ReturnAuthorised=1 And R.ReverseEntryDate Is Null And R.ReverseAuthorised=0 And " _
            & GetIsNullForSQL() & "(R.Status,0)<>9 And A.Acno=R.Acno And U.Code=R.ReturnEntryOpr And R.BranchCode=" & pBranchId & strWhere & " Order By R.Auto"
            Return OpenDataTable(pQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReverseEntries ", gModuleName, True)
        End Try
    End Function
End Class
