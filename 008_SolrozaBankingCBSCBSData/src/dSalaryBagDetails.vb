' Reads and writes SalaryBagDetails rows through the DataCommon helpers, one row per salary bag
' identified by organisation, department and reference number. Single bags are fetched by key or
' by Auto, and InsertUpdateRecord numbers new rows before saving them. The list queries split
' authorised bags by ExecutionDate against a working date and by Status. Status 0 with a future
' date feeds employee upload, and Status 1 with a reached date feeds payment.
' GetListForAuthorisation narrows unauthorised bags to the entering operator's user department
' when the branch asks for that.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.Functions

Public Class dSalaryBagDetails
    Inherits DataCommon

    Private Const TableName As String = "SalaryBagDetails"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSalaryBagDetails"

    ''' <summary>
    ''' The reference match ignores case and surrounding spaces: both sides are upper-cased, the
    ''' argument is trimmed, and single quotes are doubled so a value like O'NEIL stays inside the
    ''' SQL literal.
    ''' </summary>
    Public Function GetRecord(ByVal pOrgCode As Short, ByVal pDeptCode As Integer, ByVal pRefNo As String) As DataTable
        Dim strSql As String
        Try
            strSql = "Select " & GetFieldNames(TableName) & " from SalaryBagDetails" & _
                " where OrgCode = " & pOrgCode & _
                " and DeptCode = " & pDeptCode & _
                " and UPPER(ReferenceNo) = '" & pRefNo.Trim.ToUpper.Replace("'", "''") & "' "

            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByAuto(ByVal pAuto As Integer) As DataTable
        Dim strSql As String
        Try
            strSql = "Select " & GetFieldNames(TableName) & " from SalaryBagDetails" & _
                " where Auto = " & pAuto

            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Added rows get consecutive Auto values that start from one GetNextAutoNo result, and rows in
    ''' other states keep their Auto. If GetNextAutoNo returns 41 and the table holds one edited row
    ''' and three added rows, the added rows become 41, 42 and 43. The numbers are written into dt's
    ''' rows, so the caller's table holds them after the save.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim dr As DataRow
        Dim i As Integer
        Try
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' i is 0 until the first added row, so the next number is fetched there and
                    ' counted upward locally after that; a save with no added rows never calls
                    ' GetNextAutoNo.
                    If i = 0 Then
                        i = GetNextAutoNo(TableName)
                    End If
                    dr.Item("Auto") = i
                    i = i + 1
                End If
            Next

            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal pBranchCode As Integer, ByVal pOrgCode As Short, ByVal pAuthoInd As Short) As DataTable
        Dim strSql As String
        Dim strExtra As String = ""

        Try
            strSql = "Select " & GetFieldNames(TableName) & " from SalaryBagDetails" & _
                " where branchcode = " & pBranchCode

            ' An OrgCode of zero or less lists every organisation in the branch.
            If pOrgCode > 0 Then
                strExtra = " and OrgCode = " & pOrgCode
            End If

            ' pAuthoInd 1 keeps authorised bags and 2 keeps bags whose Authorised is 0 or null;
            ' any other value applies no authorisation filter.
            If pAuthoInd = 1 Then '------------------------ AUTHO AUTHO

                strExtra = strExtra & " and Authorised = 1"
            ElseIf pAuthoInd = 2 Then '---------------------------- UN AUTHO
                strExtra = strExtra & " and " & GetIsNullForSQL() & "(Authorised,0) = 0"
            End If

            strSql = strSql & strExtra & " Order by auto"

            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the three-argument overload, organisation and department are always filtered, so an
    ''' OrgCode of 0 matches only rows stored with OrgCode 0.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, ByVal pDeptCode As Integer, ByVal pOrgCode As Short, ByVal pAuthoInd As Short) As DataTable
        Dim strSql As String
        Dim strExtra As String = ""

        Try
            strSql = "Select " & GetFieldNames(TableName) & " from SalaryBagDetails" & _
                " where branchcode = " & pBranchCode & _
                " and OrgCode = " & pOrgCode & _
                " and DeptCode = " & pDeptCode


            If pAuthoInd = 1 Then '------------------------ AUTHO AUTHO

                strExtra = strExtra & " and Authorised = 1"
            ElseIf pAuthoInd = 2 Then '---------------------------- UN AUTHO
                strExtra = strExtra & " and " & GetIsNullForSQL() & "(Authorised,0) = 0"
            End If

            strSql = strSql & strExtra & " Order by auto"

            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer, ByVal pSpr As Integer) As DataTable
        Dim strSql As String
        Dim strExtra As String = ""
        Dim dt As New DataTable
        Dim objBM As New dBranchMaster
        Dim strUserWise As String = ""
        Try
            ' The branch row decides whether authorisation is limited by user department; a branch
            ' code with no row makes Rows(0) throw, and that error is rethrown through
            ' LANVOVEXError.
            dt = objBM.GetRecord(pBranchCode)

            If Not IsDBNull(dt.Rows(0)("UserDeptWiseAutho")) Then
                If dt.Rows(0)("UserDeptWiseAutho") = 1 Then
                    ' pSpr is looked up as a user code, and a null department reads as 0; under
                    ' the department rule that returns an empty table instead of every bag.
                    Dim intDeptCode As Integer = CType(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True), Integer)
                    If intDeptCode > 0 Then  ' userwise autho
                        strUserWise = " and u.userdeptcode=" & intDeptCode & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If

            ' Users is joined on the bag's operator so that the department filter applies to
            ' whoever entered the bag; the department and organisation descriptions are added for
            ' display.
            strSql = "Select S.*, D.Descr as Dept, O.Descr as Org,u.Alphacode" & _
                " from SalaryBagDetails S, Users U, DepartmentMaster D, OrganizationMaster O" & _
                " where D.Code=S.DeptCode and O.Code=S.OrgCode and S.branchcode = " & pBranchCode & _
                " and s.operator = u.code and " & _
            GetIsNullForSQL() & "(S.Authorised,0) = 0 " & strUserWise

            strSql = strSql & strExtra & " Order by S.auto"

            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        Finally
            ' Only the branch lookup table is disposed here; the returned table comes from
            ' OpenDataTable.
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
            objBM = Nothing
        End Try
    End Function

    ''' <summary>
    ''' These bags are authorised, still at Status 0, and due strictly after the working date, which
    ''' leaves them open for employee uploads.
    ''' </summary>
    Public Function GetListForUploadEmpDetails(ByVal pBranchCode As Integer, ByVal pDeptCode As Integer, ByVal pOrgCode As Short, ByVal pWorkingDate As Date) As DataTable
        Dim strSql As String
        Dim strExtra As String = ""
        Try
            strSql = "Select  " & GetFieldNames(TableName) & " from SalaryBagDetails" & _
                " where authorised = 1 and ExecutionDate > '" & GetDateStringForSQL(pWorkingDate, False) & "' " & _
                " and branchcode = " & pBranchCode & _
                " and OrgCode = " & pOrgCode & _
                " and DeptCode = " & pDeptCode & _
                " and " & GetIsNullForSQL() & "(Status,0)=0"

            strSql = strSql & strExtra & " Order by auto"

            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUploadEmpDetails", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' This is the reverse of the upload list: ExecutionDate on or before the working date and
    ''' Status 1, the value that UpdateStatusOfSalaryBagDetails sets once the date is reached. A
    ''' branch code of zero or less covers all branches.
    ''' </summary>
    Public Function GetListForPayment(ByVal pBranchCode As Integer, ByVal pDeptCode As Integer, ByVal pOrgCode As Short, ByVal pWorkingDate As Date) As DataTable
        Dim strSql As String
        Dim strExtra As String = ""
        Try
            strSql = "Select " & GetFieldNames(TableName) & " from SalaryBagDetails" & _
                " where authorised = 1 and ExecutionDate <= '" & GetDateStringForSQL(pWorkingDate, False) & "' "

            If pBranchCode > 0 Then
                strSql = strSql & " and branchcode = " & pBranchCode
            End If

            strSql = strSql & " and OrgCode = " & pOrgCode & _
                " and DeptCode = " & pDeptCode & _
                " and " & GetIsNullForSQL() & "(Status,0)=1"

            strSql = strSql & strExtra & " Order by auto"

            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPayment", gModuleName, True)
        End Try
    End Function

End Class
