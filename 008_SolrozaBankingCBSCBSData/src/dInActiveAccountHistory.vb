''' <summary>
''' Keeps the history of accounts marked inactive in InActiveAccountHistory. Saving gives each newly
''' added row a consecutive Auto value. Status drives the lists: rows with status 0 or null await
''' authorisation of the marking, and rows with status 1 await authorisation of a reversal. When the
''' branch's UserDeptWiseAutho is 1, the authorisation list is narrowed to the department of the
''' supervisor passed in. Separate methods check whether an account has an unreversed entry still
''' covering a date, and list inactive accounts that can be reversed.
''' </summary>
Public Class dInActiveAccountHistory : Inherits DataCommon
#Region "Declarations"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInActiveAccountHistory"
    Protected Const TableName As String = "InActiveAccountHistory"
#End Region
#Region "Methods"
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            If IsNothing(sQuery) Then
                ' A supplied sQuery replaces the whole query, so lgAuto is then ignored.
                sSQL = dbHelper.GetSelectQuery(TableName) & " where auto=" & lgAuto
            Else
                sSQL = CStr(sQuery)
            End If
            GetRecord = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' The first added row takes the value returned by GetNextAutoNo and later added rows
            ' follow in order: if it returns 120, three added rows get 120, 121 and 122. Rows that
            ' are not new keep their Auto.
            Dim lgAuto As Long = GetNextAutoNo(TableName)

            For Each CurrentRow As DataRow In rs.Rows
                If CurrentRow.RowState = DataRowState.Added Then
                    CurrentRow.Item("Auto") = lgAuto : lgAuto = lgAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetListForAuthorisation(ByVal lgBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rs As New DataTable
        Dim rs1 As DataTable
        Dim pSupervisor As Integer
        Dim objBranch As New dBranchMaster
        Dim sSQL As String
        Dim sDeptCode As String = ""
        Try
            With objBranch
                ' The branch record must exist, because Rows(0) is read without a row check.
                rs = .GetRecord(lgBranchId)
                ' The department filter applies only when UserDeptWiseAutho is non-null and equals
                ' 1; otherwise every pending row of the branch is listed.
                If Not IsDBNull(rs.Rows(0).Item("UserDeptWiseAutho")) Then
                    If rs.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                        ' The supervisor's userdeptcode is read with null treated as 0. With the
                        ' default pSpr of 0, the user with code 0 is looked up.
                        pSupervisor = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr)
                        If pSupervisor > 0 Then
                            sDeptCode = " and u.userdeptcode=" & pSupervisor & " "
                        Else
                            ' A supervisor without a department gets an empty table and no list
                            ' query is run.
                            Return (New DataTable)
                        End If
                    End If
                End If
            End With
            ' Pending rows have authorised 0 and status 0 or null. They are joined to users on the
            ' operator code to show the entering user's alphacode, and ordered by auto.
            sSQL = "select i.auto,a.acno,a.name,i.entrydate,u.alphacode from accounts a,InActiveAccountHistory i,users u " & _
                    " where a.acno=i.acno and i.authorised=0 and (" & GetIsNullForSQL & "(i.status,0)=0 or i.status is null)" & _
                    " and u.code=i.operator  and i.branchcode=" & lgBranchId & sDeptCode & " order by i.auto"
            rs1 = OpenDataTable(sSQL, TableName)
            Return rs1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        End Try
    End Function

    Public Function GetListForReversalAuthorisation(ByVal lgBranchId As Integer) As DataTable
        Dim rs As DataTable
        Try
            Dim sSQL As String
            ' Differs from the pending list only in requiring status 1, with null counting as 0
            ' and so excluded, and it has no department filter.
            sSQL = "select i.auto,a.acno,a.name,i.entrydate,u.alphacode from accounts a,InActiveAccountHistory i,users u" & _
                    " where a.acno=i.acno and i.authorised=0 and " & GetIsNullForSQL & "(i.status,0)=1 and u.code=i.operator and i.branchcode=" & lgBranchId & " order by i.auto"
            rs = OpenDataTable(sSQL, TableName)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReversalAuthorisation", gModuleName)
        End Try
    End Function

    Public Function CheckEntryExistsofTheAccount(ByVal pAcno As Double, ByVal pWorkingDate As Object) As Boolean
        Try
            Dim rs As DataTable
            Dim sSQL As String
            ' An entry counts when InActiveUpTo is on or after the working date and its status is
            ' 0 or null. For example, an entry running to the 31st matches a working date of the
            ' 30th or the 31st, but not the 1st of the next month.
            sSQL = "Select Acno From InActiveAccountHistory Where Acno=" & pAcno & " And InActiveUpTo >= '" & GetDateStringForSQL(pWorkingDate) & "' And (" & GetIsNullForSQL & "(Status,0)=0 Or Status Is Null)"
            rs = OpenDataTable(sSQL, TableName)
            If rs.Rows.Count > 0 Then Return True
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckEntryofTheAccount", gModuleName)
        End Try
    End Function

    Public Function GetListForReversal(ByVal pBranchId As Integer) As DataTable
        Try
            Dim sSQL As String
            ' Lists accounts flagged IsInActive = 1 with Authorised 0 in the branch that have a
            ' history row with status 0 or null, ordered by account number; an account with
            ' several such rows appears once per row.
            sSQL = "Select IA.Auto,A.Acno,A.Name,A.InActiveDate,A.InActiveUptoDate From Accounts A,InActiveAccountHistory IA " & _
                    "Where A.Authorised=0 And A.IsInActive=1 And A.BranchCode=" & pBranchId & " And A.Acno=IA.Acno And " & GetIsNullForSQL & "(IA.Status,0)=0 " & _
                    "Order By A.Acno"
            GetListForReversal = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReversal", gModuleName)
        End Try
    End Function

#End Region
End Class
