Imports Solroza.Banking.CBS.Enums
''' <summary>
''' Holds each customer's death entry and a later authority-to-operate entry, each with its own
''' authorised flag and status. Every list here skips rows whose status is 9.
''' </summary>
Public Class dCustomerDeathHistory
    Inherits DataCommon
    Const TableName As String = "CustomerDeathHistory"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerDeathHistory"

    Public Function GetRecord(ByVal lngAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        'Indent Level : 1
        'Is Major : Y
        'Note : This function gets the details of a CustomerDeathHistory recoords from the table CustomerDeathHistory
        'Arguments : All the fields of the CustomerDeathHistory Table
        'Created On : Tue, Feb 08 2005

        Try
            ' A blank sQuery builds a select by Auto. Any other text runs as given. Because sQuery
            ' is ByRef, the caller gets the built query back.
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where auto=" & lngAuto
            End If

            Return OpenDataTable(sQuery, TableName, True)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        'Indent Level : 1
        'Is Major : Y
        'Note : This function is used for Insert and Update Operations in the table CustomerDeathHistory
        'Created On : Tue, Feb 08 2005

        Try
            Dim auto As Integer

            auto = GetNextAutoNo(TableName)

            Dim Adr As DataRow
            For Each Adr In dt.Rows
                ' Only Added rows get a new Auto, fetched once per row, so modified rows keep
                ' their key.
                If Adr.RowState = DataRowState.Added Then
                    Adr.Item("Auto") = GetNextAutoNo(TableName)
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetListForDeathEntryAuthorisation(ByVal lngBranchId As Integer, ByVal intMarkInd As Short, Optional ByVal pSpr As Integer = 0) As DataTable
        'Indent Level : 1
        'Is Major : N
        'Note : This function returns a resultset to display the unauthorised entry info of Death in CustomerDeathHistory table
        '       When the branch uses department-wise authorisation, only entries of the user's department are listed
        'Created On : Thu, Feb 10 2005

        Dim rst As New DataTable
        Dim objBrn As New dBranchMaster
        Dim intDeptCode As Integer

        Dim sQuery As String = ""
        Dim addCondn As String = ""
        Try
            ' Expects the branch to exist. An empty branch result throws at Rows(0), and the error
            ' is rethrown through LANVOVEXError.
            rst = objBrn.GetRecord(lngBranchId, Nothing)
            ' A null UserDeptWiseAutho is treated like "off", so no department filter is added.
            If Not IsDBNull(rst.Rows(0).Item("UserDeptWiseAutho")) Then
                If rst.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    ' A user with no department maps to 0. With department-wise authorisation that
                    ' gives an empty table, not an unfiltered list.
                    intDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If intDeptCode > 0 Then
                        addCondn &= " and u.userdeptcode=" & intDeptCode & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If

            ' Lists only unauthorised death entries for this branch and MarkInd, with each
            ' customer's name joined in.
            sQuery = "select c.custno,cm.name,cm.rescity,cm.sex,u.alphacode,c.auto,c.deathdate,c.remarks," & _
            "c.entryopr from customerdeathhistory c,users u,customer cm " & _
                     "where u.code=c.entryopr and c.branchcode=" & lngBranchId & _
                     " and c.entryauthorised=0 and " & GetIsNullForSQL() & "(c.entrystatus,0)<>9 and " & _
                     "cm.code=c.custno and c.MarkInd=" & intMarkInd

            sQuery &= addCondn

            Return OpenDataTable(sQuery, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForDeathEntryAuthorisation", gModuleName, True)
        End Try
    End Function

    Public Function GetAuthorityToOperateListForAutho(ByVal lngBranchId As Integer) As DataTable
        'Indent Level : 1
        'Is Major : N
        'Note : This function returns a resultset to display the unauthorised authority entries of Death in CustomerDeathHistory table
        'Created On : Thu, Feb 18 2005

        Dim sQuery As String
        Try
            ' Lists unauthorised authority entries of the branch in Auto order.
            sQuery = "select c.auto,c.custno,c1.name,c1.rescity,c1.deathdate,c.authorityentrydate,u.alphacode " & _
                    "from  customer c1,customerdeathhistory c,users u " & _
                            "where u.code=c.authorityentryopr  and c.branchcode=" & lngBranchId & _
                             " and c.authorityentryauthorised=0  and " & GetIsNullForSQL() & "(c.authorityentrystatus,0)<>9 " & _
                            "and c1.code=c.custno order by c.auto"

            Return OpenDataTable(sQuery, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetAuthorityToOperateListForAutho", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordForAuthorityByCustNo(ByVal lngBranchId As Integer, ByVal lngCustID As Integer) As DataTable
        'Indent Level : 1
        'Is Major : N
        'Note : This function returns the first authorised death entry of a customer that awaits authority to operate
        'Created On : Thu, Feb 18 2005
        Dim sQuery As String
        Try

            ' Oracle has no TOP, so RowNum<2 limits the result to one row. Neither query has ORDER
            ' BY, so when several entries match, the database picks the row.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                sQuery = "select cd.Auto,c.code,c.name,c.rescity,cd.deathdate,cd.entrydate, " & _
                        " (select alphacode from users where code=cd.entryopr) As operator " & _
                        " from customerdeathhistory cd,customer c where cd.branchcode=" & lngBranchId & _
                          " and c.Code = cd.custno And cd.custno = " & lngCustID & _
                            " And cd.authorityentryauthorised = 0  and " & GetIsNullForSQL() & "(cd.authorityentrystatus,0)<>9" & _
                            " and cd.entryauthorised=1 and " & GetIsNullForSQL() & "(cd.entrystatus,0) = 0" & _
                            " And cd.markind = 1 And RowNum<2 "

            Else

                sQuery = "select top 1 cd.auto,c.code,c.name,c.rescity,cd.deathdate,cd.entrydate," & _
                         "operator=(select alphacode from users where code=cd.entryopr)" & _
                         " from customerdeathhistory cd,customer c where cd.branchcode=" & lngBranchId & _
                         " and c.code=cd.custno and cd.custno=" & lngCustID & " and cd.authorityentryauthorised=0" & _
                         " and IsNull(cd.authorityentrystatus,0)<>9 and cd.entryauthorised=1 and IsNull(cd.entrystatus,0)=0 and cd.markind=1"

            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecordForAuthorityByCustNo", gModuleName, True)
        End Try
    End Function

    'Indent Level : 1
    'Is Major : N
    'Note : This function marks the authorised death entry without an authority entry as dirty
    'Arguments : Customer number
    'Created On : Thu, Aug 04 2005
    Public Function MakeDeathEntryDirty(ByVal pCustNo As Integer) As Boolean
        Dim sQuery As String

        Try
            ' Status 9 removes the entry from every list above, since they all filter on
            ' status<>9. Entries that already have an authority date are left alone.
            sQuery = "Update CustomerDeathHistory Set EntryStatus=9 Where CustNo=" & pCustNo & _
                     " And EntryAuthorised=1 And " & GetIsNullForSQL() & "(EntryStatus,0)<>9" & _
                     " And MarkInd=1 And AuthorityEntryDate Is Null"

            ' There is no branch condition, so matching entries of this customer are marked in
            ' every branch.
            ExecuteQuery(sQuery, True, 180)
            ' Always True when the update runs. A failure throws instead of returning False.
            Return True
        Catch excp As Exception
            Throw LANVOVEXError(excp, "MakeDeathEntryDirty", gModuleName, True)
        End Try
    End Function

    Public Function GetListToMarkAuthorityToOperate(ByVal pBranchId As Integer) As DataTable
        'Function to get list of deceased customers awaiting authority to operate..

        Dim sQuery As String
        Try
            ' Uses the same conditions as GetRecordForAuthorityByCustNo, but for all customers of
            ' the branch. It also requires that no authority date is set yet.
            sQuery = "select cd.auto,c.code,c.name,c.rescity,cd.deathdate,cd.entrydate," & _
                      "(select alphacode from users where code=cd.entryopr) as operator" & _
                      " from customerdeathhistory cd,customer c where cd.branchcode=" & pBranchId & _
                                          " and c.code=cd.custno and cd.authorityentryauthorised=0 and " & GetIsNullForSQL() & _
                      "(cd.authorityentrystatus,0)<>9 and cd.entryauthorised=1 and " & GetIsNullForSQL() & "(cd.entrystatus,0)=0 " & _
                      "and cd.markind=1 and cd.authorityentrydate is null"

            Return OpenDataTable(sQuery, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListToMarkAuthorityToOperate", gModuleName, True)
        End Try
    End Function

End Class
