Partial Public NotInheritable Class dbHelper

    ''' <summary>
    ''' The field list the queries use for a table. Select queries take every field, so this returns
    ''' "*" (and GetFieldNames(table, "a") gives "a.*"); LoanRepaySchHistory's fields are named, as
    ''' dTrnWrittenOff.SaveLoanRepaySchHistory lists them for its insert from LoanRepaymentsSchedule
    ''' (the fields and order of dLimitAccount's copy into it).
    ''' </summary>
    Public Shared Function GetFieldNames(ByVal sTableName As String) As String
        If String.Equals(sTableName, "LoanRepaySchHistory", StringComparison.OrdinalIgnoreCase) Then
            Return "BranchCode,Acno,SerialNo,InstalmentDate,Amount,BalancePrincipal,OverdueOnDueDate,PaymentDate,InstalmentType," &
                "ActiveIndicator,Operator,Status,Interest,CreditAmount,RepaySchdNo,PrincipleBreakUp,Principlerecv,InterestRecv"
        End If
        Return "*"
    End Function

End Class
