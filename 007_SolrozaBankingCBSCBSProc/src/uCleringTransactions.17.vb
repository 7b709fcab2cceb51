' Posts released clearing amounts to loan accounts, one loan row at a time. For each row it may
' first apply debit interest up to WorkingDate, then calls GenerateInterestRecPayVoucher with the
' resulting interest amounts. It finally passes the row's amount and its principal, charges,
' interest and penal split to the clearing transaction object.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Functions.DateTimeUtilities
Imports Solroza.Banking.CBS.Functions
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.iCBSEnums.StatusEnum


Partial Public Class uCleringTransactions
    Inherits BusinessCommon

    Public Delegate Sub PostCreditEventEventHandler(ByRef strEventMsg As String)

    ''' <summary>
    ''' The returned value is only the last row's update result, so earlier failures are not
    ''' reflected; an empty table returns False.
    ''' </summary>
    Private Function UpdateLoanFromReleaseClearingNew(ByRef rsLoan As DataTable, _
                                    ByRef TransObj As dClearingTransactions, _
                                    ByVal pInstPaidDate As Object) As Boolean


        Dim LoanRecInterest As Decimal
        Dim LoanRecPenal As Decimal
        Dim LoanRecCharges As Decimal
        Dim LoanRecPrinciple As Decimal

        Dim DebitIntTillDate As Decimal
        Dim DebitPenalIntTillDate As Decimal
        Dim RetunResult As Boolean
        Dim InstallmentType As Int16
        Dim j As IEnumerator
        Dim LoanTransfer As New bLoanRepaymentsSchedule
        Try

            LoanTransfer = New bLoanRepaymentsSchedule

            j = rsLoan.Rows.GetEnumerator



            While j.MoveNext

                Dim rowLoanTable As DataRow = j.Current

                InstallmentType = GetLoanInstallmentType(rowLoanTable("AcNo"))
                ' Reset for every row so that a row skipping interest application never reuses the
                ' previous row's amounts.
                DebitIntTillDate = 0
                DebitPenalIntTillDate = 0

                ' Interest is applied only when appintattran is 1 and either IntOnEMIBasis is 0,
                ' or IntOnEMIBasis is 1 with installment type 1. For example, appintattran 1,
                ' IntOnEMIBasis 1 and type 2 skips it, and zeros flow on.
                If (rowLoanTable("appintattran") = 1 And ((rowLoanTable("IntOnEMIBasis") = 0 Or (rowLoanTable("IntOnEMIBasis") = 1 And InstallmentType = 1)))) Then

                    ' The last two arguments are filled by reference with the interest and penal
                    ' amounts.
                    ApplyDebitInterestTillDate(WorkingDate, rowLoanTable("Acno"), 5, DebitIntTillDate, DebitPenalIntTillDate)

                End If

                GenerateInterestRecPayVoucher(rowLoanTable, DebitIntTillDate, DebitPenalIntTillDate)

                ' DBNull components become 0 so the update always receives numeric values.
                LoanRecPrinciple = IIf(IsDBNull(rowLoanTable("LoanRecPrinciple")) = True, 0, rowLoanTable("LoanRecPrinciple"))
                LoanRecPenal = IIf(IsDBNull(rowLoanTable("LoanRecPenal")) = True, 0, rowLoanTable("LoanRecPenal"))
                LoanRecInterest = IIf(IsDBNull(rowLoanTable("LoanRecInterest")) = True, 0, rowLoanTable("LoanRecInterest"))
                LoanRecCharges = IIf(IsDBNull(rowLoanTable("LoanRecCharges")) = True, 0, rowLoanTable("LoanRecCharges"))
                RetunResult = TransObj.UpdateLoanTrnFromReleaseClearing(rowLoanTable("BranchCode"), rowLoanTable("AcNo"), rowLoanTable("Amount"), LoanRecPrinciple, LoanRecCharges, LoanRecInterest, LoanRecPenal, pInstPaidDate)

            End While

        Catch ex As Exception
            ' Any failure in the loop is rethrown wrapped with this method's name.
            Throw LANVOVEXError(ex, "UpdateLoanFromReleaseClearingNew", g_modName)

        End Try
        Return RetunResult

    End Function

End Class
