' Rebuilds the TodayStmtPrnAcs work table with the accounts whose statement falls due on or before
' a working date. GetTodayStmtPrnAcs first deletes the existing rows, either the whole table or
' one branch's rows, then inserts each qualifying account from Accounts with status 0. When the
' BankShortName setting is MHC, accounts must also have a StmtMode of 1 or 2.
Partial Public Class dBranchDayEnd
    Inherits DataCommon

    Public Function GetTodayStmtPrnAcs(ByVal pWorkingDate As Date, Optional ByVal pBranchCode As Object = Nothing) As Boolean
        Dim UpQuery As String

        Try

            ' Appending an empty string stops a missing setting from failing in ToUpper. Any other
            ' bank name takes the path without the StmtMode filter. On this path a null StmtMode
            ' counts as 0, so those accounts are left out.
            If (System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "").ToUpper = "MHC" Then
                If IsNothing(pBranchCode) Then
                    UpQuery = "Delete TodayStmtPrnAcs"
                    ExecuteQuery(UpQuery)
                    ' An account qualifies when StatementInd is 1, StatementFrequency is positive,
                    ' BaseType is above 1 and Status is not 9. A null Status is read as 0 and so
                    ' kept. The date is formatted with usCulture so the literal does not follow
                    ' the thread culture.
                    UpQuery = "Insert into TodayStmtPrnAcs(custid, acno, status) " & _
                                "(Select CustomerNumber, Acno, 0 from Accounts " & _
                                "Where StatementInd = 1 and " & GetIsNullForSQL() & "(StmtMode,0) in(1,2) And StatementFrequency > 0 And BaseType > 1 And " & _
                                GetIsNullForSQL() & "(Status,0) <> 9 And NextStmtDate <= '" & pWorkingDate.ToString(SQLDATEFORMAT(), usCulture) & "')"
                    ExecuteQuery(UpQuery)
                Else
                    ' Both forms match the first four characters of acno against the branch
                    ' number. Oracle treats a substr start of 0 as 1, so for branch 1234 an
                    ' account numbered 1234000567 is removed.
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        UpQuery = "Delete TodayStmtPrnAcs where substr(acno,0,4) = " & CLng(pBranchCode)
                    Else
                        UpQuery = "Delete TodayStmtPrnAcs where left(acno,4) = " & CLng(pBranchCode)
                    End If
                    ExecuteQuery(UpQuery)
                    ' With no column list, the three selected values fill the table's columns in
                    ' their declared order.
                    UpQuery = "Insert into TodayStmtPrnAcs " & _
                                "Select CustomerNumber, Acno, 0 from Accounts " & _
                                "Where StatementInd = 1 and " & _
                                GetIsNullForSQL() & "(StmtMode,0) in(1,2) And " & _
                                "StatementFrequency > 0 And BaseType > 1 And " & _
                                GetIsNullForSQL() & "(Status,0) <> 9 And NextStmtDate <= '" & pWorkingDate.ToString(SQLDATEFORMAT(), usCulture) & "' " & _
                                "and BranchCode = " & CLng(pBranchCode)
                    ExecuteQuery(UpQuery)
                End If
            Else
                If IsNothing(pBranchCode) Then
                    UpQuery = "Delete TodayStmtPrnAcs"
                    ExecuteQuery(UpQuery)
                    UpQuery = "Insert into TodayStmtPrnAcs(custid, acno, status) " & _
                                "(Select CustomerNumber, Acno, 0 from Accounts " & _
                                "Where StatementInd = 1 And StatementFrequency > 0 And BaseType > 1 And " & _
                                GetIsNullForSQL() & "(Status,0) <> 9 And NextStmtDate <= '" & pWorkingDate.ToString(SQLDATEFORMAT(), usCulture) & "')"
                    ExecuteQuery(UpQuery)
                Else
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        UpQuery = "Delete TodayStmtPrnAcs where substr(acno,0,4) = " & CLng(pBranchCode)
                    Else
                        UpQuery = "Delete TodayStmtPrnAcs where left(acno,4) = " & CLng(pBranchCode)
                    End If
                    ExecuteQuery(UpQuery)
                    UpQuery = "Insert into TodayStmtPrnAcs " & _
                                "Select CustomerNumber, Acno, 0 from Accounts " & _
                                "Where StatementInd = 1 And StatementFrequency > 0 And BaseType > 1 And " & _
                                GetIsNullForSQL() & "(Status,0) <> 9 And NextStmtDate <= '" & pWorkingDate.ToString(SQLDATEFORMAT(), usCulture) & "' " & _
                                "and BranchCode = " & CLng(pBranchCode)
                    ExecuteQuery(UpQuery)
                End If
            End If
            Return True
        Catch ex As Exception
            ' Any failure is wrapped and rethrown, so the method never returns False.
            Throw LANVOVEXError(ex, "GetTodayStmtPrnAcs", gModuleName)
        End Try

    End Function

End Class
