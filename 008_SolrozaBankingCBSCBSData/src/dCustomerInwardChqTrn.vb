' Reads, saves and counts cheque book records in the inward cheque table and lists those awaiting
' authorisation. Rows are split by where they were entered. Entries with entryfrom 'HO' go to the
' head-office list and to the day-end count for branch id 9999. All other entries go to the
' branch-level lists, the per-account check and the day-end count for any other branch id. The
' branch lists also honour the branch's department-wise authorisation setting and separate teller
' entries through byteller. Every query except the delete excludes status 9, reading a null status
' as 0.
Option Strict Off
Option Explicit On
Public Class dCustomerInwardChqTrn
    Inherits DataCommon
    Private Const TableName As String = "CustomerInwardChqTrn"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerInwardChqTrn"


    ''' <summary>
    ''' A blank sQuery is replaced by a select on Auto and handed back to the caller through ByRef;
    ''' otherwise the given query runs as it is.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where auto=" & lgAuto
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetRecord", gModuleName, True)

        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Numbers only rows in the Added state, counting up from this value, so two new rows
            ' after a value of 12 become 12 and 13 while existing rows keep their Auto.
            Dim lngNextAutoNo As Integer = GetNextAutoNo(dCustomerInwardChqTrn.TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = lngNextAutoNo
                    lngNextAutoNo = lngNextAutoNo + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "InsertUpdateRecord", gModuleName, True)

        End Try
    End Function
    Public Function GetListForDespatchAuthoFORHO() As DataTable
        Dim sQuery As String
        Try
            ' Lists every unauthorised head-office entry regardless of branch, in Auto order, with
            ' the account name and the entering user's alphacode; a null entryfrom does not match
            ' 'HO', so such rows are left out here.
            sQuery = "select a.auto,a.acno,b.name,a.pages,a.series,a.startno,a.noofbooks,u.alphacode,a.branchcode,a.dispatchthru,a.dispatchregno from CustomerInwardChqTrn a,accounts b,users u where a.authorised=0 and  " & GetIsNullForSQL() & "(a.status,0)<>9 and a.acno=b.acno and u.code=a.operator and UPPER(a.entryfrom)='HO' order by a.auto"
            Return OpenDataTable(sQuery, TableName, True)
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetListForDespatchAuthoFORHO", gModuleName, True)

        End Try
    End Function
    Public Function GetListForCustomerDespatchAuthoForBr_Teller(ByVal lgBranchId As Integer, ByVal lgUserId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dtBranch As New DataTable  '-- to address department wise authentication
        Dim dtResult As DataTable
        Dim iDeptCode As Integer
        Dim oBranchMaster As New dBranchMaster
        Dim sQuery As String
        Dim strAppend As String = ""
        Try
            '-- check for department wise authentication
            With oBranchMaster
                dtBranch = .GetRecord(lgBranchId, Nothing)
            End With
            ' With department-wise authorisation set to 1 on the branch, the list is limited to
            ' entries by users of pSpr's department; if that user has no department code the
            ' method returns an empty table with no columns. Row 0 of the branch lookup must
            ' exist.
            If Not IsDBNull(dtBranch.Rows(0)("UserDeptWiseAutho")) Then
                If dtBranch.Rows(0)("UserDeptWiseAutho") = 1 Then
                    iDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If iDeptCode > 0 Then
                        strAppend = " and u.userdeptcode=" & iDeptCode & " "
                    Else
                        dtResult = New DataTable
                        Return dtResult
                    End If
                End If
            End If

            ' Non-HO entries are found by reading a null entryfrom as a blank, so rows with no
            ' entryfrom count as branch entries; the department filter is appended after the join
            ' conditions.
            sQuery = "select ci.auto,ci.acno,a.name,ci.pages, ci.series,ci.startno,ci.noofbooks,u.alphacode, ci.dispatchthru,ci.dispatchregno,ci.branchcode,ci.currencycode,ci.chequetype from customerinwardchqtrn ci,accounts a,users u where ci.branchcode=" & lgBranchId & " and ci.authorised=0 and " & GetIsNullForSQL() & "(ci.status,0)<>9 and UPPER(" & GetIsNullForSQL() & "(ci.entryfrom,' '))<>'HO' and ci.acno=a.acno and ci.operator=u.code" & strAppend
            ' A positive lgUserId lists teller entries (byteller=1); zero or less lists entries
            ' with byteller 0 or null.
            If lgUserId > 0 Then
                sQuery = sQuery & " and ci.byteller=1"
            Else
                sQuery = sQuery & " and (ci.byteller=0 or ci.byteller is null)"
            End If
            dtResult = OpenDataTable(sQuery, TableName, True)
            Return dtResult
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetListForCustomerDespatchAuthoForBr_Teller", gModuleName, True)

        End Try
    End Function
    Public Function GetListForCustomerDespatchAuthoForBrIssue(ByVal lgBranchId As Integer, ByVal lgUserId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dtBranch As New DataTable  '-- to address department wise authentication
        Dim dtResult As DataTable
        Dim iDeptCode As Integer
        Dim oBranchMaster As New dBranchMaster
        Dim sQuery As String
        Dim strAppend As String = ""
        Try
            '-- check for department wise authentication
            With oBranchMaster
                dtBranch = .GetRecord(lgBranchId, Nothing)
            End With
            ' Runs the same department-wise check as the teller list: under that setting, a user
            ' without a department gets an empty table.
            If Not IsDBNull(dtBranch.Rows(0)("UserDeptWiseAutho")) Then
                If dtBranch.Rows(0)("UserDeptWiseAutho") = 1 Then
                    iDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If iDeptCode > 0 Then
                        strAppend = " and u.userdeptcode=" & iDeptCode & " "
                    Else
                        dtResult = New DataTable
                        Return dtResult
                    End If
                End If
            End If

            ' Builds the same branch-level query as the teller list, with the department filter
            ' appended.
            sQuery = "select ci.auto,ci.acno,a.name,ci.pages, ci.series,ci.startno,ci.noofbooks,u.alphacode, ci.dispatchthru,ci.dispatchregno,ci.branchcode,ci.currencycode,ci.chequetype from customerinwardchqtrn ci,accounts a,users u where ci.branchcode=" & lgBranchId & " and ci.authorised=0 and " & GetIsNullForSQL() & "(ci.status,0)<>9 and UPPER(" & GetIsNullForSQL() & "(ci.entryfrom,' '))<>'HO' and ci.acno=a.acno and ci.operator=u.code" & strAppend
            '-- For CTS Tallying else teller query is used
            If lgUserId > 0 Then
                sQuery = sQuery & " and ci.byteller=1"
            Else
                sQuery = sQuery & " and ci.byteller=1"
            End If
            dtResult = OpenDataTable(sQuery, TableName, True)
            Return dtResult
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetListForCustomerDespatchAuthoForBrIssue", gModuleName, True)

        End Try
    End Function
    Public Function GetUnAuthorisedListForDayEnd(ByVal pBranchId As Integer) As Integer
        Dim oDataTable As New DataTable
        Dim pSQLStr As String
        Try
            pSQLStr = "select count(*) from customerinwardchqtrn where authorised=0 and " & GetIsNullForSQL() & "(status,0)<>9"
            ' For branch id 9999 the count covers head-office entries across all branches; any
            ' other id counts that branch's non-HO entries, reading a null entryfrom as empty.
            If pBranchId = 9999 Then
                pSQLStr = pSQLStr & " and UPPER(" & GetIsNullForSQL() & "(entryfrom,''))='HO'"
            Else
                pSQLStr = pSQLStr & " and UPPER(" & GetIsNullForSQL() & "(entryfrom,''))<>'HO' and branchcode=" & pBranchId
            End If
            oDataTable = OpenDataTable(pSQLStr, TableName, True)

            ' The count is converted with Val and returned only when it is above 0; otherwise the
            ' Integer result stays at its default of 0.
            If oDataTable.Rows.Count <> 0 Then
                If Val(oDataTable.Rows(0)(0) & "") > 0 Then GetUnAuthorisedListForDayEnd = Val(oDataTable.Rows(0)(0) & "")
            End If
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetUnAuthorisedListForDayEnd", gModuleName, True)

        End Try
    End Function
    Public Function DeleteChequeBookAuthorised(ByVal pBranchId As Integer, ByVal pAcno As Double, ByVal pPages As Short, ByVal pSeries As String, ByVal pStartNo As Integer) As Boolean
        '-- to delete record if it is authorised
        Dim pSQLStr As String
        Try
            ' Deletes only authorised rows with status null or 0 that match branch, account, page
            ' count, start number and series. The series is compared in upper case with single
            ' quotes doubled, so it stays one SQL literal.
            pSQLStr = "delete from customerinwardchqtrn where branchcode=" & pBranchId & " and acno=" & pAcno & " and UPPER(series)='" & pSeries.ToUpper.Replace("'", "''") & "' and pages=" & pPages & " and startno=" & pStartNo & " and authorised=1 and " & GetIsNullForSQL() & "(status,0)=0"
            ExecuteQuery(pSQLStr, True, 180)
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "DeleteChequeBookAuthorised", gModuleName, True)

        End Try
    End Function
    Public Function IsChequebookRecordUnauthorised(ByVal pAcNo As Long) As Boolean
        ' Check for the Given Account No Whether Chequebook Unauthorised
        Dim pSQLStr As String
        Dim pResult
        Try
            ' Counts unauthorised non-HO entries for the account in any branch; a null entryfrom
            ' counts as non-HO.
            pSQLStr = "select Count(*) from customerinwardchqtrn ci where ci.authorised=0 and " & GetIsNullForSQL() & "(ci.status,0)<>9 and UPPER(" & GetIsNullForSQL() & "(ci.entryfrom,' '))<>'HO' and ci.acno=" & pAcNo

            pResult = ExecuteScalar(pSQLStr, True)
            ' pResult is an untyped Object compared late-bound under Option Strict Off; a DBNull
            ' result is treated as no pending record.
            If Not IsDBNull(pResult) Then
                If pResult > 0 Then
                    IsChequebookRecordUnauthorised = True
                Else
                    IsChequebookRecordUnauthorised = False
                End If
            Else
                IsChequebookRecordUnauthorised = False
            End If
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "IsChequebookRecordUnauthorised", gModuleName, True)
        Finally
            pResult = Nothing
        End Try
    End Function

End Class
