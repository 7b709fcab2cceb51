''' <summary>
''' Reads and saves overdue-charge history rows, and lists loan overdues that are due a fresh
''' charge. GetPendingOverdueDetails takes the latest overduehistory date and joins that day's
''' overdue rows to accounts, account types and LoanChargePattern. Each account's charge period
''' starts at its last LastApplyDate in this history table, or at the account's opening date if it
''' has none. Rows saved through InsertUpdateRecord therefore push later runs forward. Queries are
''' spelled separately for Oracle and SQL Server, chosen by DBType.
''' </summary>
Public Class dLoanODChargesHistory
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Protected Const gModuleName = "Solroza.Banking.CBS.CBSData.dLoanODChargesHistory"
    Protected Const TableName = "LoanODChargesHistory"

    ''' <summary>
    ''' When sQuery is Nothing, empty or blank, this selects the row whose auto equals iAuto, with
    ''' columns from dbHelper.GetFieldNames. Otherwise the caller's text runs as given and iAuto
    ''' plays no part. dt is passed to OpenDataTable together with the SQL.
    ''' </summary>
    Public Function GetRecord(ByVal iAuto As Integer, Optional ByRef sQuery As String = Nothing, Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) OrElse sQuery.Trim = "" Then
                sSql = "Select " & dbHelper.GetFieldNames(TableName) & " from LoanODChargesHistory where auto = " & iAuto
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' GetNextAutoNo is called once, and each added row takes the next number in row order.
            ' For example, a start of 41 and three added rows give 41, 42 and 43. Modified rows
            ' keep their auto.
            Dim iNewAuto As Integer = GetNextAutoNo(TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = iNewAuto
                    iNewAuto = iNewAuto + 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns overdue rows from the latest overduehistory date where more installments are due
    ''' than paid. That count must fall inside an inclusive FromInst to ToInst band of
    ''' LoanChargePattern with a positive Percentage for the account type. The account type needs a
    ''' nonzero ChargeReceivedAccount, and the account needs basetype 5, status other than 9 and
    ''' authorised 0. The branch and account-type ranges are inclusive.
    ''' </summary>
    Public Function GetPendingOverdueDetails(ByVal pFromBranch As Integer, ByVal pToBranch As Integer, ByVal pFromAcType As Short, ByVal pToAcType As Short) As DataTable
        Try
            ' On an empty overduehistory, max returns a null, CDate throws, and the error surfaces
            ' through LANVOVEXError.
            Dim TrnDate As Date = CDate(ExecuteScalar("select max(trndate) from overduehistory ", True))
            Dim sSql As String
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' NetDue is the total due principal, interest and charges minus the total
                ' received, with nulls counted as 0. Oracle compares currency codes
                ' case-insensitively through UPPER, while SQL Server compares them as stored.
                sSql = "select nvl((select max(LastApplyDate) from LoanODChargesHistory where acno=a.acno),a.openingdate) FromDate " & _
                  ", o.dueinstalment - o.paidinstalment as DueInst,o.instfrequency, L.Percentage as Perc," & _
                  " o.trndate,o.acno,a.actype,ac.ChargeReceivedAccount as PLAcNo, " & _
                  "(nvl(o.dueprinciple,0)+nvl(o.dueinterest,0)+nvl(o.duecharges,0)) -  " & _
                  "(nvl(o.recPrinciple,0)+nvl(o.RecInterest,0)+nvl(o.RecCharges,0)) as NetDue " & _
                  "from overduehistory o, accounts a, AccountType ac, LoanChargePattern L  " & _
                  "where a.actype=ac.code and UPPER(a.currencycode)=UPPER(ac.currencycode) and nvl(ac.ChargeReceivedAccount,0) <> 0 " & _
                  "and L.actype=a.actype and o.dueinstalment-o.paidinstalment between L.FromInst and L.ToInst " & _
                  "and L.Percentage > 0 and o.dueinstalment>o.paidinstalment and a.actype between " & pFromAcType & " and " & pToAcType & _
                  " and a.branchcode between " & pFromBranch & " and " & pToBranch & " and a.acno = o.acno " & _
                  "And a.basetype = 5 And nvl(a.status,0) <> 9 And a.authorised = 0 " & _
                  "and o.trndate = '" & GetDateStringForSQL(TrnDate, False) & "' " & _
                  "and o.NextInstDate - nvl((select max(LastApplyDate) from LoanODChargesHistory where acno=a.acno),a.openingdate) > o.InstFrequency order by o.acno  "
            Else


                ' The last filter keeps an account only when more days than o.InstFrequency lie
                ' between its FromDate and o.NextInstDate. Example: FromDate 1 January and
                ' NextInstDate 15 February are 45 days apart, so an InstFrequency of 30 qualifies.
                ' Oracle gets the same day count by subtracting the dates.
                sSql = "select FromDate=ISNULL((select max(LastApplyDate) from LoanODChargesHistory where acno=a.acno),a.openingdate)" & _
                  ", o.dueinstalment - o.paidinstalment as DueInst,o.instfrequency, L.Percentage as Perc," & _
                  " o.trndate,o.acno,a.actype,ac.ChargeReceivedAccount as PLAcNo, " & _
                  "(isnull(o.dueprinciple,0)+isnull(o.dueinterest,0)+isnull(o.duecharges,0)) -  " & _
                  "(isnull(o.recPrinciple,0)+isnull(o.RecInterest,0)+isnull(o.RecCharges,0)) as NetDue " & _
                  "from overduehistory o, accounts a, AccountType ac, LoanChargePattern L  " & _
                  "where a.actype=ac.code and a.currencycode=ac.currencycode and IsNull(ac.ChargeReceivedAccount,0) <> 0 " & _
                  "and L.actype=a.actype and o.dueinstalment-o.paidinstalment between L.FromInst and L.ToInst " & _
                  "and L.Percentage > 0 and o.dueinstalment>o.paidinstalment and a.actype between " & pFromAcType & " and " & pToAcType & _
                  " and a.branchcode between " & pFromBranch & " and " & pToBranch & " and a.acno = o.acno " & _
                  "And a.basetype = 5 And IsNull(a.status,0) <> 9 And a.authorised = 0 " & _
                  "and o.trndate = '" & TrnDate.ToString(SQLDATEFORMAT(False)) & "' " & _
                  "and datediff(day,ISNULL((select max(LastApplyDate) from LoanODChargesHistory where acno=a.acno),a.openingdate),o.NextInstDate) > o.InstFrequency order by o.acno  "

            End If


            Return OpenDataTable(sSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingOverdueDetails", gModuleName, True)
        End Try
    End Function

End Class
