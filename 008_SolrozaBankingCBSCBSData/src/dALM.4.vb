' Builds SQL arithmetic fragments that compute a deposit's outstanding amount and returns them
' through the two ByRef strings of MakeAmountString. The columns that go into amountstr are chosen
' by flags read from the almschemeparameters row for report code 2 and the given scheme. When no
' such row exists, the caller's own flags are used instead. AmountStrOvd gets a fixed expression,
' and the backdated path replaces plain column reads with fdbalances subqueries taken as of the
' transaction date. The fragments name columns of an outer query, aliased a in the backdated case,
' so callers must splice them into such a query.
Imports Solroza.Banking.CBS.Enums
Imports System.Data
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Partial Public Class dALM
    Inherits DataCommon

    'MODULE    : dALM
    'TABLE     : ALM


#Region "Constants"

#End Region

    ''' <summary>
    ''' The Boolean result says nothing, since every completed call returns True. SchmType is
    ''' concatenated unquoted into the lookup SQL, so it must already be a valid SQL literal.
    ''' </summary>
    Private Function MakeAmountString(ByRef SchmType As String, ByRef amountstr As String, ByRef AmountStrOvd As String, _
                                     ByVal intDepAmt As Int16, ByVal intIntDue As Int16, ByVal intIntPaid As Int16, ByVal IntPartWithdrawal As Int16, _
                                     ByVal intCummulative As Int16, ByVal intMatAmt As Int16, _
                                     Optional ByVal isBackDated As Int16 = 0, Optional ByVal trnDate As Object = Nothing) As Boolean

        Try
            ' Slot order fixes the order in which terms are emitted: 0 deposit, 1 interest due, 2
            ' interest paid, 3 part withdrawal, 4 cumulative tax. A flag value of 1 includes that
            ' term.
            Dim intReportArray(0 To 4) As Int16
            Dim intMatCommon As Int16, Ctr As Int16, strRepQuery As String, dt As New DataTable, strColOperand As String, strbkTrnDate As String = ""

            ' The date is formatted for SQL only when a real date above Date.MinValue is passed.
            ' Only the backdated subqueries use it.
            If Not IsNothing(trnDate) AndAlso trnDate > Date.MinValue Then strbkTrnDate = GetDateStringForSQL(trnDate, False)

            ' Only the first matching row is read, so duplicate scheme rows have no effect.
            strRepQuery = dbHelper.GetSelectQuery("almschemeparameters") & " where reportcode = 2 and scheme = " & SchmType
            dt = OpenDataTable(strRepQuery, dt, TableName, True)
            With dt
                If .Rows.Count > 0 Then
                    ' A DBNull flag cannot convert to Int16, so it raises an exception that the
                    ' handler rethrows.
                    intMatCommon = .Rows(0).Item("MaturityAmount")
                    intReportArray(0) = .Rows(0).Item("DepositAmount")
                    intReportArray(1) = .Rows(0).Item("INTERESTDUE")
                    intReportArray(2) = .Rows(0).Item("INTERESTPAID")
                    intReportArray(3) = .Rows(0).Item("PARTWITHDRAWAL")
                    intReportArray(4) = .Rows(0).Item("cummulativetds")
                Else
                    ' With no configured row, the caller's flags decide the same choices.
                    intMatCommon = intMatAmt
                    intReportArray(0) = intDepAmt
                    intReportArray(1) = intIntDue
                    intReportArray(2) = intIntPaid
                    intReportArray(3) = IntPartWithdrawal
                    intReportArray(4) = intCummulative
                End If
            End With

            If isBackDated = 1 Then
                ' Each term first takes the fdbalances value on exactly the transaction date, then
                ' the latest earlier row, and finally the account's current column.
                AmountStrOvd = "isnull((select f.depositamount from fdbalances f where f.acno=a.acno and f.depositnumber=a.depositnumber and trndate='" & strbkTrnDate & "'),"
                AmountStrOvd += "isnull((select top 1 f.depositamount from fdbalances f where f.acno=a.acno and f.depositnumber=a.depositnumber and trndate<'" & strbkTrnDate & "' order by trndate DESC),a.depositamount))+"
                AmountStrOvd += "isnull((select f.InterestAmount from fdbalances f where f.acno=a.acno and f.depositnumber=a.depositnumber and trndate='" & strbkTrnDate & "'), "
                AmountStrOvd += "isnull((select top 1 f.InterestAmount from fdbalances f where f.acno=a.acno and f.depositnumber=a.depositnumber and trndate<'" & strbkTrnDate & "' order by trndate DESC),a.InterestAmount))- "
                AmountStrOvd += "isnull((select f.InterestPaid from fdbalances f where f.acno=a.acno and f.depositnumber=a.depositnumber and trndate='" & strbkTrnDate & "'), "
                AmountStrOvd += "isnull((select top 1 f.InterestPaid from fdbalances f where f.acno=a.acno and f.depositnumber=a.depositnumber and trndate<'" & strbkTrnDate & "' order by trndate DESC),a.InterestPaid))"

                ' The maturity flag overrides every other flag, so the whole amount becomes
                ' MaturityAmount alone.
                If intMatCommon = 1 Then
                    amountstr = " " & GetIsNullForSQL() & "(MaturityAmount,0) "
                Else
                    ' This backdated loop handles only slots 0 to 2, so the part-withdrawal and
                    ' tax flags add nothing here.
                    For Ctr = 0 To 4
                        If intReportArray(Ctr) = 1 Then
                            Select Case Ctr
                                Case 0
                                    ' Case 0 assigns rather than appends. When slot 0 is off,
                                    ' later terms append to whatever amountstr held on entry.
                                    amountstr = "isnull((select f.depositamount from fdbalances f where f.acno=a.acno and f.depositnumber=a.depositnumber and trndate='" & strbkTrnDate & "'),"
                                    amountstr += "isnull((select top 1 f.depositamount from fdbalances f where f.acno=a.acno and f.depositnumber=a.depositnumber and trndate<'" & strbkTrnDate & "' order by trndate DESC),a.depositamount))"
                                    strColOperand = "="
                                Case 1
                                    strColOperand = "+"
                                    amountstr = amountstr & Trim(strColOperand) & "isnull((select f.InterestAmount from fdbalances f where f.acno=a.acno and f.depositnumber=a.depositnumber and trndate='" & strbkTrnDate & "'), "
                                    amountstr += "isnull((select top 1 f.InterestAmount from fdbalances f where f.acno=a.acno and f.depositnumber=a.depositnumber and trndate<'" & strbkTrnDate & "' order by trndate DESC),a.InterestAmount)) "
                                Case 2
                                    strColOperand = "-"
                                    amountstr = amountstr & Trim(strColOperand) & "isnull((select f.InterestPaid from fdbalances f where f.acno=a.acno and f.depositnumber=a.depositnumber and trndate='" & strbkTrnDate & "'), "
                                    amountstr += "isnull((select top 1 f.InterestPaid from fdbalances f where f.acno=a.acno and f.depositnumber=a.depositnumber and trndate<'" & strbkTrnDate & "' order by trndate DESC),a.InterestPaid))"

                            End Select
                        End If
                    Next
                End If
            Else
                ' Without backdating, the override always subtracts all three deductions, whatever
                ' the scheme flags say.
                AmountStrOvd = " " & GetIsNullForSQL() & "(DepositAmount,0) + " & GetIsNullForSQL() & "(InterestAmount,0) - " & GetIsNullForSQL() & "(InterestPaid,0) - " & GetIsNullForSQL() & "(PartWithdrawal,0) - " & GetIsNullForSQL() & "(CummulativeTax,0) "
                If intMatCommon = 1 Then
                    amountstr = " " & GetIsNullForSQL() & "(MaturityAmount,0) "
                Else
                    ' For example, flags 1,1,0,1,0 give deposit + interest - part withdrawal, each
                    ' wrapped in GetIsNullForSQL's null-coalescing function with a default of 0.
                    For Ctr = 0 To 4
                        If intReportArray(Ctr) = 1 Then
                            Select Case Ctr
                                Case 0
                                    amountstr = " " & GetIsNullForSQL() & "(DepositAmount,0) "
                                    strColOperand = ""
                                Case 1
                                    strColOperand = "+"
                                    amountstr = amountstr & Trim(strColOperand) & " " & GetIsNullForSQL() & "(InterestAmount,0) "
                                Case 2
                                    strColOperand = "-"
                                    amountstr = amountstr & Trim(strColOperand) & " " & GetIsNullForSQL() & "(InterestPaid,0) "
                                Case 3
                                    strColOperand = "-"
                                    amountstr = amountstr & Trim(strColOperand) & " " & GetIsNullForSQL() & "(PartWithdrawal,0) "
                                Case 4
                                    strColOperand = "-"
                                    amountstr = amountstr & Trim(strColOperand) & " " & GetIsNullForSQL() & "(CummulativeTax,0) "
                                    strColOperand = "-"
                            End Select
                        End If
                    Next
                End If
                ' For bank nature 11, the override is replaced by the scheme-driven expression, so
                ' both outputs match. This happens only on the non-backdated path.
                If getBankNature() = 11 Then
                    AmountStrOvd = amountstr
                End If
            End If
            Return True
        Catch ex As Exception
            ' Any failure, including a bad lookup, is wrapped with the method and module names and
            ' rethrown, so callers never see False.
            Throw LANVOVEXError(ex, "MakeAmountString", gModuleName, True)
        End Try
    End Function

End Class
