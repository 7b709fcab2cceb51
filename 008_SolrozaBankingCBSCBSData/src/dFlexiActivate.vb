' Loads and saves flexi activation data for accounts, and lists TDLink records that are awaiting
' authorisation or belong to one customer. GetRecord either joins the account master with its
' flexi operator user or runs a query supplied by the caller, and edited rows go back through
' InsertUpdateRecord. GetUnAuthorisedList first reads the branch record to decide whether the list
' is limited to the approving user's department, then filters TDLink rows by branch and flexi
' status. Every method rethrows failures wrapped by LANVOVEXError with its own name and the module
' name.
Imports iCBSEnum = Solroza.Banking.CBS.Enums.EnumClass
Public Class dFlexiActivate
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFlexiActivate"
    Protected Const TableName As String = "FlexiActivate"

    Public Function GetRecord(ByRef pAcno As Double, _
                        Optional ByRef sQuery As String = "", _
                Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim sSql As String = ""
        Try
            ' An empty or whitespace-only sQuery selects the default join; any other text replaces
            ' it entirely, and pAcno is then ignored.
            If sQuery.Trim() = "" Then
                ' The left outer join keeps the account row even when flexioperator matches no
                ' user, leaving the user columns null.
                sSql = "Select *  from accountmaster a left outer join Users b on  a.flexioperator = b.code where a.acno = " & pAcno
            Else
                sSql = sQuery
            End If
            GetRecord = OpenDataTable(sSql, dt, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0, Optional ByVal flexiActive As Integer = 1) As DataTable
        Dim oDT As New DataTable
        Dim oDT1 As New DataTable
        Dim oBranchMaster As New dBranchMaster
        Dim intUserDeptCode As Integer
        Dim sCondition As String = ""

        Try
            oDT1 = oBranchMaster.GetRecord(pBranchCode)
            ' Only a branch whose UserDeptWiseAutho is 1 limits the list to the department of user
            ' pSpr; a null or any other value leaves the list unrestricted by department.
            If (Not IsDBNull(oDT1.Rows(0).Item("UserDeptWiseAutho"))) Then
                If (oDT1.Rows(0).Item("UserDeptWiseAutho") = 1) Then

                    intUserDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr)
                    ' A user whose department is null or 0 gets an empty table rather than an
                    ' unrestricted list.
                    If intUserDeptCode > 0 Then
                        sCondition = " and u.userdeptcode=" & intUserDeptCode & " "
                    Else
                        Return New DataTable
                    End If

                End If

            End If

            Dim sSelectString As String
            sSelectString = " Select a.acno,a.TDLinkAccount, u.alphacode as FlexiOperator " & _
              "  from TDLink a, accounts b, users u " & _
              " where  a.acno =b.acno  and  a.flexioperator = u.code  and a.branchCode = " & pBranchCode
            ' A flexiActive of 2 lists records with status 8; any other value, including the
            ' default 1, lists records whose status is null or 0.
            If flexiActive = 2 Then
                sSelectString = sSelectString & " and a.flexistatus = 8 "
            Else
                sSelectString = sSelectString & " and (Flexistatus is null or Flexistatus = 0) "
            End If
            ' sCondition is empty unless department-wise authorisation applies, so appending it
            ' last changes nothing in the unrestricted case.
            sSelectString = sSelectString & sCondition

            oDT = OpenDataTable(sSelectString, TableName)
            Return oDT
        Catch exp As Exception

            Throw LANVOVEXError(exp, "GetUnAuthorisedList", gModuleName)
        Finally
            ' Clearing the local reference does not affect the caller, because Return has already
            ' handed back the table.
            oDT = Nothing
        End Try
    End Function

    Public Function GetFDListForCustId(ByVal pCustId As Double) As DataTable
        Dim oDT As New DataTable
        Try
            Dim sSelectString As String
            sSelectString = " Select a.acno,a.TDLinkAccount,b.name,a.tdlinkdate from TDLINK a, accounts b " & _
              " where a.acno = b.acno and b.customernumber = " & pCustId & " and b.tdlinkprocess = 1 "
            oDT = OpenDataTable(sSelectString, TableName)
            Return oDT
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetFDListForCustId", gModuleName)
        Finally
            oDT = Nothing
        End Try
    End Function

End Class
