' Reads and saves BGReceive rows and builds the branch work lists that move a received guarantee
' through its stages. A row with Status 1 and Authorised 0 awaits entry authorisation. Once
' Authorised is 1, it is dispatch pending while Dispatch is null or 0, and receive pending once
' Dispatch is 1. A row with Status 2, Authorised 1 and ReceiveAuthorised 0 awaits receive
' authorisation. Both authorisation lists read the branch through dBranchMaster first, and when
' department-wise authorisation is on they keep only rows whose operator shares the supervisor's
' department.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dBGReceive
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBGReceive"
    Protected Const TableName As String = "BGReceive"

    ''' <summary>
    ''' A non-blank sQuery replaces the whole query and pAuto is then ignored. Otherwise the select
    ''' built by dbHelper is narrowed to the one Auto. dt is handed to OpenDataTable unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strQuery As String
        Try
            If sQuery.Trim = "" Then
                strQuery = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAuto
            Else
                strQuery = sQuery
            End If
            Return (OpenDataTable(strQuery, dt, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Auto for a newly added first row comes from dRunningNumbers on every database type. An empty
    ''' table fails on Rows(0) and is raised through LANVOVEXError.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim obj As New dRunningNumbers
            If dt.Rows(0).RowState = DataRowState.Added Then
                dt.Rows(0)("Auto") = obj.GetNextAutoNo(TableName)
            End If
            Return (UpdateDataTable(dt))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists entries not yet authorised in the branch, joined only to Accounts rows whose
    ''' authorised flag is 0. A branch id with no BranchMaster row fails at Rows(0), and the error
    ''' is raised through LANVOVEXError. When UserDeptWiseAutho is 1, the department of user pSpr is
    ''' looked up. A result of 0 or less returns an empty DataTable with no columns, and the main
    ''' query never runs.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchId As Integer, Optional pSpr As Integer = 0) As DataTable
        Dim strQuery As String = ""
        Dim dt As New DataTable
        Dim obj As New dBranchMaster
        Dim strWhere As String = ""
        Try
            dt = obj.GetRecord(pBranchId)
            If (Not IsDBNull(dt.Rows(0)("UserDeptWiseAutho"))) AndAlso dt.Rows(0)("UserDeptWiseAutho") = 1 Then    '1 ==> 'YES'
                Dim iDeptno As Integer = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                If iDeptno > 0 Then
                    ' The filter applies to the department of the entering operator, joined on
                    ' G.operator. Rows whose operator matches no user carry a null userdeptcode,
                    ' so once this filter is appended they drop out despite the left join.
                    strWhere = " and u.userdeptcode=" & iDeptno & " "
                Else
                    Return New DataTable
                End If
            End If
            strQuery = "Select g.Acno, g.Auto GuaranteeNo, g.Amount, g.IssueBank Favouring, u.Alphacode as Name " _
                        & "from Accounts Ac, BGReceive G Left Outer Join Users U On u.Code = G.operator " _
                        & "Where g.acno=ac.acno and ac.authorised=0 and " & GetIsNullForSQL() & "(G.Status,0) = 1 And " _
                        & GetIsNullForSQL() & "(G.Authorised,0) = 0 And G.BranchCode = " & pBranchId
            strQuery = strQuery & strWhere

            Return (OpenDataTable(strQuery, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same branch and department checks as GetUnAuthorisedList, but for the second stage:
    ''' rows at Status 2 already authorised on entry whose receive is not yet authorised. Here the
    ''' department filter applies to G.Receiveoperator, and receiveamount is returned as well.
    ''' </summary>
    Public Function GetReceiveUnAuthorisedList(ByVal pBranchId As Integer, Optional pSpr As Integer = 0) As DataTable
        Dim strQuery As String = ""
        Dim dt As New DataTable
        Dim obj As New dBranchMaster
        Dim strWhere As String = ""
        Try
            dt = obj.GetRecord(pBranchId)
            If (Not IsDBNull(dt.Rows(0)("UserDeptWiseAutho"))) AndAlso dt.Rows(0)("UserDeptWiseAutho") = 1 Then    '1 ==> 'YES'
                Dim iDeptno As Integer = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                If iDeptno > 0 Then
                    strWhere = " and u.userdeptcode=" & iDeptno & " "
                Else
                    Return New DataTable
                End If
            End If

            strQuery = "Select g.Acno, g.Auto GuaranteeNo, g.Amount, g.IssueBank Favouring, u.Alphacode as Name, g.receiveamount " _
                        & "from Accounts Ac, BGReceive G Left Outer Join Users U On u.Code = G.Receiveoperator " _
                        & "Where g.acno=ac.acno and ac.authorised=0 and " & GetIsNullForSQL() & "(G.Status,0) = 2 And " _
                        & GetIsNullForSQL() & "(G.Authorised,0) = 1 And G.BranchCode = " & pBranchId _
                        & " And " & GetIsNullForSQL() & "(g.receiveauthorised,0) = 0"
            strQuery = strQuery & strWhere

            Return (OpenDataTable(strQuery, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReceiveUnAuthorisedList", gModuleName)
        End Try
    End Function

    Public Function GetRecordsByQuery(ByVal strQuery As String) As DataTable
        Try
            Return (OpenDataTable(strQuery, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsByQuery", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns authorised Status 1 rows whose Dispatch flag is null or 0, ordered by Auto. Unlike
    ''' the authorisation lists, it applies no department filter.
    ''' </summary>
    Public Function GetDispatchPendingList(ByVal pBranchId As Integer, Optional pSpr As Integer = 0) As DataTable
        Dim strQuery As String = ""
        Try
            strQuery = "SELECT A.AUTO, A.ACNO, B.NAME, A.REFNO, A.ISSUEBANK, A.AMOUNT, A.ENTRYDATE FROM BGRECEIVE A, " _
                        & "ACCOUNTS B WHERE A.ACNO = B.ACNO AND A.AUTHORISED = 1 AND A.STATUS = 1 AND A.BRANCHCODE = " & pBranchId & " AND " _
                        & GetIsNullForSQL() & "(DISPATCH,0) = 0 ORDER BY A.AUTO"

            Return (OpenDataTable(strQuery, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDispatchPendingList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Selects the same rows as GetDispatchPendingList except that Dispatch must be 1. Setting that
    ''' flag moves a row off the dispatch list and onto this one.
    ''' </summary>
    Public Function GetReceivePendingList(ByVal pBranchId As Integer, Optional pSpr As Integer = 0) As DataTable
        Dim strQuery As String = ""
        Try
            strQuery = "SELECT A.AUTO, A.ACNO, B.NAME, A.REFNO, A.ISSUEBANK, A.AMOUNT, A.ENTRYDATE FROM BGRECEIVE A, " _
                        & "ACCOUNTS B WHERE A.ACNO = B.ACNO AND A.AUTHORISED = 1 AND A.STATUS = 1 AND A.BRANCHCODE = " & pBranchId & " AND " _
                        & GetIsNullForSQL() & "(DISPATCH,0) = 1 ORDER BY A.AUTO"

            Return (OpenDataTable(strQuery, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReceivePendingList", gModuleName)
        End Try
    End Function
End Class
