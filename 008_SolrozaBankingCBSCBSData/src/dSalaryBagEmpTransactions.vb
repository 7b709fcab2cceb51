' Holds per-employee salary bag lines in SalaryBagEmpTransactions, keyed by bag reference and
' employee code, and keeps the SalaryBagEmpMaster employee list in step with them. The upload list
' joins the master list to a bag's lines, and UpdateEmpDetails copies an uploaded bag back into
' the master. The payment lists pick unpaid lines: PayMode 1 for a single bag, or PayMode 2 across
' all due bags. UpdateStatusPosted marks a line paid and stores the DailyAuto and PaymentDate that
' GetRecordByDailyAuto later searches on. UpdateStatusOfSalaryBagDetails moves whole bags to
' Status 1 once their branch working date reaches the ExecutionDate.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.Functions
Public Class dSalaryBagEmpTransactions
    Inherits DataCommon

    Private Const TableName As String = "SalaryBagEmpTransactions"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSalaryBagEmpTransactions"

    ''' <summary>
    ''' Both the bag reference and the employee code are trimmed, upper-cased and quote-doubled, so
    ''' the match ignores case and surrounding spaces.
    ''' </summary>
    Public Function GetRecord(ByVal pOrgCode As Short, ByVal pDeptCode As Integer, ByVal pRefNo As String, ByVal pEmpCode As String) As DataTable
        Dim strSql As String
        Try
            strSql = "Select " & GetFieldNames(TableName) & " from SalaryBagEmpTransactions" & _
                " where OrgCode=" & pOrgCode & _
                " and DeptCode=" & pDeptCode & _
                " and UPPER(BagRefNo)='" & pRefNo.Trim.ToUpper.Replace("'", "''") & "'" & _
                " and UPPER(EmpCode)='" & pEmpCode.Trim.ToUpper.Replace("'", "''") & "' "

            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByAuto(ByVal pAuto As Integer) As DataTable
        Dim strSql As String
        Try
            strSql = "Select " & GetFieldNames(TableName) & " from SalaryBagEmpTransactions" & _
                " where Auto = " & pAuto

            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' DailyAuto is narrowed by the payment date, and by the branch when pBranchCode is above zero,
    ''' to find the line that UpdateStatusPosted stamped with that DailyAuto on that day.
    ''' </summary>
    Public Function GetRecordByDailyAuto(ByVal pDailyAuto As Integer, ByVal pBranchCode As Integer, ByVal pPaymentDate As Date) As DataTable
        Dim strSql As String
        Try
            strSql = "Select " & GetFieldNames(TableName) & " from SalaryBagEmpTransactions" & _
                " where DailyAuto = " & pDailyAuto
            If pBranchCode > 0 Then
                strSql = strSql & " and BranchCode=" & pBranchCode
            End If
            strSql = strSql & " and PaymentDate='" & GetDateStringForSQL(pPaymentDate, False) & "' "

            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same numbering as the bag header class: one GetNextAutoNo call at the first added row, then
    ''' consecutive values, so three new lines get 7, 8 and 9 when it returns 7.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim dr As DataRow
        Dim i As Integer
        Try
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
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

    ''' <summary>
    ''' Starts from the master list so that every employee of the organisation and department
    ''' appears, with TrnEmpCode and Status null when no transaction line matches.
    ''' </summary>
    Public Function GetListForUpload(ByVal pBranchCode As Integer, ByVal pOrgCode As Short, ByVal pDeptCode As Integer, ByVal pRefNo As String) As DataTable
        Dim strSql As String

        Try
            ' The branch, organisation, department and reference filters on ST sit in the ON
            ' clause rather than the WHERE clause. They limit which lines attach without dropping
            ' master employees.
            strSql = "Select SM.OrgCode, SM.DeptCode, SM.EmpCode, SM.EmpName, SM.SalaryAmt, SM.PayMode, st.EmpCode as TrnEmpCode,st.Status " & _
                "from SalaryBagEmpMaster SM left outer join SalaryBagEmpTransactions ST " & _
                "on ST.OrgCode=SM.OrgCode and ST.DeptCode=SM.DeptCode and ST.EmpCode=SM.EmpCode" & _
                " and ST.branchcode = " & pBranchCode & _
                " and ST.OrgCode = " & pOrgCode & _
                " and ST.DeptCode = " & pDeptCode

            ' With a blank reference, lines from any bag may attach, so an employee with lines in
            ' two bags appears twice.
            If pRefNo.Trim <> "" Then
                strSql = strSql & " and ST.BagRefNo='" & pRefNo.Trim.Replace("'", "''") & "' "
            End If

            strSql = strSql & " Where SM.OrgCode = " & pOrgCode & " and SM.DeptCode = " & pDeptCode & " Order by SM.EmpCode"

            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUpload", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the raw lines for one branch, organisation and department; a blank pRefNo returns
    ''' lines from every bag.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, ByVal pOrgCode As Short, ByVal pDeptCode As Integer, ByVal pRefNo As String) As DataTable
        Dim strSql As String

        Try
            strSql = "Select * from SalaryBagEmpTransactions ST" & _
                    " where ST.branchcode = " & pBranchCode & _
                    " and ST.OrgCode = " & pOrgCode & _
                    " and ST.DeptCode = " & pDeptCode

            If pRefNo.Trim <> "" Then
                strSql = strSql & " and ST.BagRefNo='" & pRefNo.Trim.Replace("'", "''") & "' "
            End If

            strSql = strSql & " Order by ST.EmpCode"

            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' When blnUpdate is False, the master list for the organisation and department is rebuilt from
    ''' the bag's lines. When it is True, the name, salary and pay mode are overwritten on master
    ''' rows whose employee code appears in the bag. Other master rows are left alone and no new
    ''' ones are added, but the method falls back to the full rebuild when the update touches no
    ''' row.
    ''' </summary>
    Public Function UpdateEmpDetails(ByVal pOrgCode As Short, ByVal pDeptCode As Integer, ByVal pRefNo As String, ByVal blnUpdate As Boolean) As Boolean
        Dim intCount As Integer
        Dim strSql As String

        Try
            ' The delete runs first so the master ends up holding only this bag's employees. The
            ' following INSERT names no target columns, so it depends on SalaryBagEmpMaster having
            ' OrgCode, DeptCode, EmpCode, EmpName, SalaryAmt and PayMode in that order.
            If blnUpdate = False Then
                '---------------------------------------------- PREPARE SQL ------------------------------------------------------

                strSql = "Delete From SalaryBagEmpMaster" & _
                    " where OrgCode=" & pOrgCode & _
                    " and DeptCode=" & pDeptCode
                '----------------------------------------------- EXECUTE QUERY ---------------------------------------------------
                ExecuteQuery(strSql, True, 180)


                '---------------------------------------------- PREPARE SQL ------------------------------------------------------

                strSql = "Insert Into SalaryBagEmpMaster Select OrgCode,DeptCode,EmpCode,EmpName,SalaryAmt,PayMode" & _
                    " from SalaryBagEmpTransactions where OrgCode=" & pOrgCode & _
                    " and DeptCode=" & pDeptCode & _
                    " and UPPER(BagRefNo)='" & pRefNo.Trim.ToUpper.Replace("'", "''") & "'" & _
                    " Order By Auto"

                '----------------------------------------------- EXECUTE QUERY ---------------------------------------------------
                ExecuteQuery(strSql, True, 180)

            Else

                '---------------------------------------------- PREPARE SQL ------------------------------------------------------
                If DBType = DataBaseTypeEnum.ORACLE Then
                    ' Oracle has no UPDATE ... FROM, so the new values come from a correlated
                    ' subquery. The IN list limits the update to master rows present in the bag;
                    ' without it, unmatched rows would have these columns set to null.
                    strSql = "Update SalaryBagEmpMaster  SM  set (EmpName,SalaryAmt,PayMode) = " & _
                                "(select ST.EmpName, ST.SalaryAmt, ST.PayMode from SalaryBagEmpTransactions  ST " & _
                                "where ST.OrgCode = SM.OrgCode and ST.DeptCode = SM.DeptCode and ST.EmpCode = SM.EmpCode " & _
                                "and UPPER(ST.BagRefNo)='" & pRefNo.Trim.ToUpper.Replace("'", "''") & "') " & _
                                "where (SM.OrgCode, SM.DeptCode, SM.EmpCode) in   " & _
                                " (Select ST.OrgCode,ST.DeptCode,ST.EmpCode   from SalaryBagEmpTransactions  ST   " & _
                                " where ST.OrgCode=" & pOrgCode & _
                                " and ST.DeptCode=" & pDeptCode & _
                                " and UPPER(BagRefNo)='" & pRefNo.Trim.ToUpper.Replace("'", "''") & "')" & _
                                " "
                Else
                    ' Other databases use the joined UPDATE ... FROM form, in which only master
                    ' rows joined to a bag line change.
                    strSql = "Update SM  set EmpName = ST.EmpName, SalaryAmt=ST.SalaryAmt, PayMode=ST.PayMode " & _
                        "from SalaryBagEmpTransactions  ST, SalaryBagEmpMaster SM " & _
                                "where ST.OrgCode = SM.OrgCode and ST.DeptCode=SM.DeptCode and ST.EmpCode=SM.EmpCode and ST.OrgCode=" & pOrgCode & _
                                " and ST.DeptCode=" & pDeptCode & _
                                " and BagRefNo='" & Replace(pRefNo, "'", "''") & "' "
                End If

                '----------------------------------------------- EXECUTE QUERY ---------------------------------------------------
                intCount = ExecuteQuery(strSql, True, 180)


                '------------------------------------------ CHECK IF RECORDS EXIST ---------------------------------------------

                If intCount = 0 Then
                    '---------------------------------------------- PREPARE SQL ------------------------------------------------------

                    strSql = "Delete From SalaryBagEmpMaster" & _
                        " where OrgCode=" & pOrgCode & _
                        " and DeptCode=" & pDeptCode
                    '----------------------------------------------- EXECUTE QUERY ---------------------------------------------------
                    ExecuteQuery(strSql, True, 180)


                    '---------------------------------------------- PREPARE SQL ------------------------------------------------------

                    strSql = "Insert Into SalaryBagEmpMaster Select OrgCode,DeptCode,EmpCode,EmpName,SalaryAmt,PayMode" & _
                        " from SalaryBagEmpTransactions where OrgCode=" & pOrgCode & _
                        " and DeptCode=" & pDeptCode & _
                        " and UPPER(BagRefNo)='" & pRefNo.Trim.ToUpper.Replace("'", "''") & "'" & _
                        " Order By Auto"

                    '----------------------------------------------- EXECUTE QUERY ---------------------------------------------------
                    ExecuteQuery(strSql, True, 180)

                End If
            End If
            ' True is returned whenever no statement throws, including a zero-row update followed
            ' by the rebuild.
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateEmpDetails", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Lists the unpaid PayMode 1 lines (Status 0 or null) of one bag; a branch code of zero or
    ''' less covers all branches.
    ''' </summary>
    Public Function GetListForPayment(ByVal pBranchCode As Integer, ByVal pOrgCode As Short, ByVal pDeptCode As Integer, ByVal pRefNo As String) As DataTable
        Dim strSql As String

        Try
            strSql = "Select * from SalaryBagEmpTransactions ST" & _
                " where ST.Paymode=1 "

            If pBranchCode > 0 Then
                strSql = strSql & " and ST.branchcode = " & pBranchCode
            End If

            strSql = strSql & " and ST.OrgCode = " & pOrgCode & _
                            " and ST.DeptCode = " & pDeptCode & _
                            " and ST.BagRefNo='" & pRefNo.Trim.Replace("'", "''") & "'" & _
                            " and " & GetIsNullForSQL() & "(ST.Status,0)=0 "

            strSql = strSql & " Order by ST.EmpCode"

            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPayment", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gathers unpaid PayMode 2 lines across every branch whose bag is authorised and due by that
    ''' branch's WorkingDate. It adds the working date, currency, debit account and POAccount, with
    ''' 0 when POAccount is null. The sort by branch and debit account keeps lines of the same debit
    ''' account next to each other.
    ''' </summary>
    Public Function GetListForPayOrder() As DataTable
        Dim strSql As String
        Try
            strSql = "Select B.WorkingDate,S.CurrencyCode,S.DebitAcNo," & GetIsNullForSQL() & "(S.POAccount,0) POAccount,ST.* " & _
                "from SalaryBagEmpTransactions ST, SalaryBagDetails S, Branchmaster B " & _
                "where S.BranchCode=B.Code and S.authorised=1 and S.ExecutionDate<=B.WorkingDate " & _
                "and ST.BranchCode=S.BranchCode and ST.OrgCode=S.OrgCode and ST.DeptCode=S.DeptCode " & _
                "and ST.BagRefNo=S.ReferenceNo and  ST.Paymode=2 and " & GetIsNullForSQL() & "(ST.Status,0)=0 " & _
                "Order by S.BranchCode,S.DebitAcNo"

            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPayOrder", gModuleName, True)
        End Try
    End Function

    Public Function UpdateStatusPosted(ByVal pOrgCode As Short, ByVal pDeptCode As Integer, ByVal pRefNo As String, ByVal pEmpCode As String, ByVal pPaidBy As Integer, _
                                         ByVal pWorkingdate As Date, ByVal pDailyAuto As Integer, ByVal pEntryNode As Integer, ByVal pParticular As String, ByVal pBranchCode As Integer) As Boolean
        Dim strSql As String

        Try

            ' Status 1 removes the line from both payment lists, which ask for Status 0 or null;
            ' the PaymentDate and DailyAuto stored here are the keys that GetRecordByDailyAuto
            ' uses.
            strSql = "Update SalaryBagEmpTransactions set status = 1,PaidBy=" & pPaidBy & ",PaymentDate='" & GetDateStringForSQL(pWorkingdate, False) & "',DailyAuto=" & pDailyAuto & ",Particulars='" & pParticular.Trim.Replace("'", "''") & "',EntryNode=" & pEntryNode & _
                    " where BranchCode = " & pBranchCode & _
                    " and OrgCode=" & pOrgCode & _
                    " and DeptCode=" & pDeptCode & _
                    " and BagRefNo='" & pRefNo.Trim.Replace("'", "''") & "' and EmpCode='" & Replace(pEmpCode, "'", "''") & "' "
            ' The affected row count is not read, so an employee code that matches no line still
            ' returns True.
            ExecuteQuery(strSql, True, 180)

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateStatusPosted", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Covers every branch in one statement: each bag whose ExecutionDate is on or before its
    ''' branch's WorkingDate gets Status 1, and repeating the call only sets the same value again.
    ''' </summary>
    Public Function UpdateStatusOfSalaryBagDetails() As Boolean
        Dim strSql As String

        Try
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' Oracle uses EXISTS because it has no UPDATE ... FROM; the other form joins
                ' Branchmaster directly.
                strSql = "Update SalaryBagDetails S set status = 1 where exists (select 1 from Branchmaster B where S.BranchCode=B.Code and S.ExecutionDate<=B.WorkingDate )"
            Else
                strSql = "Update S set status = 1 from SalaryBagDetails S, Branchmaster B where S.BranchCode=B.Code and S.ExecutionDate<=B.WorkingDate "
            End If
            ExecuteQuery(strSql, True, 180)

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateStatusOfSalaryBagDetails", gModuleName, True)
        End Try
    End Function

End Class
