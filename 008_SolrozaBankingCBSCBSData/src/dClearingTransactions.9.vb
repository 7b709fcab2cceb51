' Applies clearing outcomes to loan, ledger and clearing tables by building SQL as strings and
' running it through the inherited ExecuteQuery, OpenDataTable and UpdateDataTable helpers. The
' loan method adds received amounts to the LoanDetails row, recomputes paid instalments, and marks
' the oldest open repayment schedule rows as paid. The other methods adjust ClearBalance, set
' status 9 on an InwardReturn row, or set status (optionally with value date and auto) on a
' clearingtransactions row. The methods share no state beyond the inherited connection and DBType,
' and each wraps any failure with LANVOVEXError and rethrows, so True is only ever returned on
' success.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Partial Public Class dClearingTransactions
    Inherits DataCommon
#Region "Loan Application"
    ''' <summary>
    ''' Works in two phases: it changes the LoanDetails row in memory and runs schedule updates
    ''' directly, then saves the row at the end.
    ''' </summary>
    Public Function UpdateLoanTrnFromReleaseClearing(ByVal pBranchId As Integer, ByVal pAcno As Double, ByVal pTrnAmt As Decimal, ByVal pRecPrin As Decimal, ByVal pRecChg As Decimal, ByVal pRecInt As Decimal, ByVal pRecPen As Decimal, ByVal pInstPaidDate As Object) As Boolean
        Dim ldt As DataTable
        Dim lAmount As Decimal
        Dim lDueAmount As Decimal
        Dim lRecAmt As Decimal
        Dim lInstype As Short
        Dim lInstal As Integer
        Dim lCount As Integer
        Dim lRemainAmt As Decimal
        Dim lQry As String
        Try
            ' The lookup uses only Acno; if no row comes back nothing is changed, yet the method
            ' still returns True.
            lQry = dbHelper.GetSelectQuery("LoanDetails") & " Where Acno=" & pAcno
            ldt = OpenDataTable(lQry, "LoanDetails", True)
            If ldt.Rows.Count > 0 Then
                lAmount = IIf(IsDBNull(ldt.Rows(0).Item("InstalmentAmount")), 0, ldt.Rows(0).Item("InstalmentAmount"))
                lInstype = IIf(IsDBNull(ldt.Rows(0).Item("InstallmentType")), 0, ldt.Rows(0).Item("InstallmentType"))
                lInstal = IIf(IsDBNull(ldt.Rows(0).Item("DueInstalment")), 0, ldt.Rows(0).Item("DueInstalment"))
                ' The receipts are added into the row before the totals below are read, so lRecAmt
                ' already includes this payment.
                ldt.Rows(0).Item("RecPrinciple") = IIf(IsDBNull(ldt.Rows(0).Item("RecPrinciple")), 0, ldt.Rows(0).Item("RecPrinciple")) + pRecPrin
                ldt.Rows(0).Item("RecCharges") = IIf(IsDBNull(ldt.Rows(0).Item("RecCharges")), 0, ldt.Rows(0).Item("RecCharges")) + pRecChg
                ldt.Rows(0).Item("RecInterest") = IIf(IsDBNull(ldt.Rows(0).Item("RecInterest")), 0, ldt.Rows(0).Item("RecInterest")) + pRecInt
                ldt.Rows(0).Item("RecPenal") = IIf(IsDBNull(ldt.Rows(0).Item("RecPenal")), 0, ldt.Rows(0).Item("RecPenal")) + pRecPen
                ' InstallmentType 0 compares the full due amount (principal, interest, penal,
                ' charges) with everything received; any other type compares principal only.
                If lInstype = 0 Then
                    lDueAmount = IIf(IsDBNull(ldt.Rows(0).Item("DuePrinciple")), 0, ldt.Rows(0).Item("DuePrinciple")) + IIf(IsDBNull(ldt.Rows(0).Item("DueInterest")), 0, ldt.Rows(0).Item("DueInterest")) + IIf(IsDBNull(ldt.Rows(0).Item("DuePenal")), 0, ldt.Rows(0).Item("DuePenal")) + IIf(IsDBNull(ldt.Rows(0).Item("DueCharges")), 0, ldt.Rows(0).Item("DueCharges"))
                    lRecAmt = IIf(IsDBNull(ldt.Rows(0).Item("RecPrinciple")), 0, ldt.Rows(0).Item("RecPrinciple")) + IIf(IsDBNull(ldt.Rows(0).Item("RecCharges")), 0, ldt.Rows(0).Item("RecCharges")) + IIf(IsDBNull(ldt.Rows(0).Item("RecPenal")), 0, ldt.Rows(0).Item("RecPenal")) + IIf(IsDBNull(ldt.Rows(0).Item("RecInterest")), 0, ldt.Rows(0).Item("RecInterest"))
                Else
                    lDueAmount = IIf(IsDBNull(ldt.Rows(0).Item("DuePrinciple")), 0, ldt.Rows(0).Item("DuePrinciple"))
                    lRecAmt = IIf(IsDBNull(ldt.Rows(0).Item("RecPrinciple")), 0, ldt.Rows(0).Item("RecPrinciple"))
                End If
                ' A zero instalment amount skips all instalment and schedule work and avoids
                ' dividing by zero. Example: DueInstalment 10, instalment 1000, due 10000,
                ' received 7500 gives Int(10 - 2.5) = 7; received 12000 gives Int(10 + 2) = 12.
                If lAmount <> 0 Then
                    If lDueAmount >= lRecAmt Then
                        ldt.Rows(0).Item("PaidInstalment") = Int(lInstal - (lDueAmount - lRecAmt) / lAmount)
                    Else
                        ldt.Rows(0).Item("PaidInstalment") = Int(lInstal + (lRecAmt - lDueAmount) / lAmount)
                    End If
                    ' A receipt smaller than one instalment leaves the schedule untouched.
                    If pTrnAmt >= lAmount Then
                        ' Oracle wraps the ordered subquery and uses rownum < n+1, which selects
                        ' the same rows as Top n. Example: 2500 paid with instalment 1000 marks
                        ' the two lowest open SerialNo rows (ActiveIndicator and Status not 9) as
                        ' paid with creditamount = amount.
                        If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                            lQry = "Update LoanRepaymentsSchedule Set PaymentDate='" & GetDateStringForSQL(CDate(pInstPaidDate), False) & "',creditamount = amount Where Acno = " & pAcno & _
                                        " And Serialno in (select * from (Select  A.SerialNo From LoanRepaymentsSchedule A Where A.Acno=" & pAcno _
                                        & " And A.PaymentDate Is Null And A.ActiveIndicator<>9 And NVL(A.Status,0)<>9 Order By A.SerialNo) where rownum< " _
                                        & Int(pTrnAmt / lAmount) + 1 & " ) "
                        Else
                            lQry = "Update LoanRepaymentsSchedule Set PaymentDate='" & GetDateStringForSQL(CDate(pInstPaidDate), False) & "',creditamount = amount Where Acno = " & pAcno _
                                        & " And Serialno in (Select Top " & Int(pTrnAmt / lAmount) & " A.SerialNo From LoanRepaymentsSchedule A Where A.Acno=" & pAcno _
                                        & " And A.PaymentDate Is Null And A.ActiveIndicator<>9 And isNull(A.Status,0)<>9 Order By A.SerialNo)"
                        End If
                        ' The row count is not checked, so fewer open rows than whole instalments
                        ' is not an error.
                        lCount = ExecuteQuery(lQry, True, 180)
                        ' The leftover after whole instalments, e.g. 2500 - 1000 * 2 = 500.
                        lRemainAmt = pTrnAmt - lAmount * Int(pTrnAmt / lAmount)
                        If lRemainAmt > 0 Then
                            ' This must run after the first update: those rows now have a
                            ' PaymentDate, so the "PaymentDate Is Null" filter picks the next open
                            ' row. It gets only a creditamount and stays unpaid.
                            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                                lQry = "Update LoanRepaymentsSchedule Set creditamount = " & lRemainAmt & " Where Acno = " & pAcno _
                                                  & " And Serialno in (select * from (Select  A.SerialNo From LoanRepaymentsSchedule A Where A.Acno=" & pAcno _
                                                  & " And A.PaymentDate Is Null And A.ActiveIndicator<>9 And NVL(A.Status,0)<>9 Order By A.SerialNo) where rownum< " _
                                                  & "2) "
                            Else
                                lQry = "Update LoanRepaymentsSchedule Set creditamount = " & lRemainAmt & " Where Acno = " & pAcno _
                                                  & " And Serialno in (Select Top 1 A.SerialNo From LoanRepaymentsSchedule A Where A.Acno=" & pAcno _
                                                  & " And A.PaymentDate Is Null And A.ActiveIndicator<>9 And isNull(A.Status,0)<>9 Order By A.SerialNo)"
                            End If

                            lCount = ExecuteQuery(lQry, True, 180)
                        End If
                    End If
                End If
                ' Saves the recovered totals and PaidInstalment, including when no schedule rows
                ' were updated.
                UpdateDataTable(ldt, True)

            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLoanTrnFromReleaseClearing", gModuleName, True)
        Finally
            If ldt IsNot Nothing Then
                ldt = Nothing
            End If

        End Try
    End Function

#End Region
    ''' <summary>
    ''' pAcType below 3 targets GLPL, otherwise AccountMaster. pCrDr is matched without regard to
    ''' case: "CR" adds the amount, "DR" subtracts it.
    ''' </summary>
    Public Function RevertBalance_InwdRtn_Deletion(ByVal pAcno As Double, ByVal pAcType As Short, ByVal pAmount As Decimal, ByVal pCrDr As String) As Boolean
        Dim lSQL As String
        Dim lCount As Short
        Try
            If pAcType < 3 Then
                lSQL = "Update GLPL Set ClearBalance=ClearBalance"
            Else
                lSQL = "Update AccountMaster Set ClearBalance=ClearBalance"
            End If
            ' Any other pCrDr value leaves "ClearBalance=ClearBalance", so the update runs but
            ' changes nothing, and True is still returned.
            If UCase(pCrDr) = "CR" Then
                lSQL = lSQL & " + " & pAmount
            ElseIf UCase(pCrDr) = "DR" Then
                lSQL = lSQL & " - " & pAmount
            End If
            lSQL = lSQL & " Where Acno=" & pAcno
            ' The number of affected rows is not checked; an unknown Acno also returns True.
            lCount = ExecuteQuery(lSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RevertBalance_InwdRtn_Deletion", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' The row is identified by branch, daily auto number and transaction date; status 9 is written
    ''' without checking the current status.
    ''' </summary>
    Public Function MarkDeleteStatusInInwardReturn(ByVal pBranchId As Integer, ByVal pDailyAuto As Integer, ByVal pTrnDate As Object) As Boolean
        Dim lCount As Integer
        Dim lQry As String
        Try
            ' The date goes through CDate, so a value that cannot be converted throws and is
            ' reported through LANVOVEXError.
            lQry = "Update InwardReturn Set Status=9 Where BranchCode=" & pBranchId & " And DailyAuto=" & pDailyAuto & " And TrnDate='" & GetDateStringForSQL(CDate(pTrnDate), False) & "'"
            lCount = ExecuteQuery(lQry, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkDeleteStatusInInwardReturn", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sets the given status on the clearing transaction identified by branch code, transaction
    ''' date and auto number.
    ''' </summary>
    Public Function MarkTransStatus(ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByVal pAuto As Integer, ByVal pStatus As Short) As Boolean
        Dim lCount As Integer
        Dim lQry As String
        Try
            lQry = "update clearingtransactions set status=" & pStatus & " where branchcode=" & pBranchCode & " and trndate='" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and auto=" & pAuto
            lCount = ExecuteQuery(lQry, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkTransStatus", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same key as MarkTransStatus, but also records the value date and value auto number in the
    ''' same update.
    ''' </summary>
    Public Function MarkStatusFromPosting(ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByVal pAuto As Integer, ByVal pStatus As Short, ByVal pValueDate As Object, ByVal pValueAuto As Integer) As Boolean
        Dim lCount As Integer
        Dim lQry As String
        Try
            ' Both dates go through CDate; if either cannot be converted, nothing is sent to the
            ' database.
            lQry = "update clearingtransactions set status=" & pStatus & ",valueauto=" & pValueAuto & ",valuedate='" & GetDateStringForSQL(CDate(pValueDate), False) & "' where branchcode=" & pBranchCode & " and trndate='" & GetDateStringForSQL(CDate(pTrnDate), False) & "' and auto=" & pAuto
            lCount = ExecuteQuery(lQry, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkStatusFromPosting", gModuleName, True)
        End Try
    End Function


End Class
