' Works out, for one customer at one branch, the limit and overdue figures of the accounts in
' three liability groups, and hands each group back as a DataTable copy. Each pass asks dCustomer
' for the rows of group code 1, 2 or 3. It sets Lmt from dLimitAccount, then derives OverDueAmt
' and OverDueInst: term-loan accounts use their limit and clear balance, and other accounts use
' their dLoanDetails record. For loan records, GetBankNature chooses between ClsReport1's overdue
' calculation (regional rural and primary agricultural co-op banks) and instalment arithmetic (all
' other banks). The three passes share the DueAmnt, RecAmnt and loanDetails locals, and any
' exception is rewrapped by LANVOVEXError.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
#Region "bCustomer Class"

Partial Public Class bCustomer : Inherits BusinessCommon : Implements IDisposable

#Region "GetMembersLiabilityDtls"
    ''' <summary>
    ''' Results come back only through the three ByRef tables; the function value itself is always
    ''' Nothing. If a group returns no rows, its ByRef table is not assigned and keeps whatever the
    ''' caller passed in.
    ''' </summary>
    Function GetMembersLiabilityDtls(ByVal lgCustID As Integer, ByVal lgBranchId As Integer, ByVal vrWorkingDate As Object, ByRef sRtnOwnAcs As DataTable, ByRef sRtnJtAcs As DataTable, ByRef sRtnSuretyAcs As DataTable)
        ' Index 0, 1 and 2 hold three due and received components; the sum of the due slots minus
        ' the sum of the received slots gives OverDueAmt in the rural and co-op branch. DueAmnt(1)
        ' is never assigned here, so it adds 0.
        Dim DueAmnt(2) As Decimal, RecAmnt(2) As Decimal
        Dim dIntPerDay As Decimal, dOverDueInt As Decimal, iOverDueInterest As Decimal
        Dim OwnInsDue As Integer, JtInsDue As Integer, SuretyInsDue As Integer
        Dim loanDetails As DataTable
        Dim vInst As Short, sInst As Short
        Dim dt As DataTable
        Dim dCustomer As dCustomer
        Dim dLimitAccount As dLimitAccount
        Dim dLoanDetails As dLoanDetails
        Dim utilStr As String
        Dim sAmt As Object
        Dim drpl As DataRow
        Dim repObj As ClsReport1
        Try
            dCustomer = New dCustomer
            dLimitAccount = New dLimitAccount
            dLoanDetails = New dLoanDetails
            ' Group code 1 fills sRtnOwnAcs; codes 2 and 3 below fill sRtnJtAcs and sRtnSuretyAcs
            ' from the same kind of rows.
            dt = dCustomer.GetMembersLiabilityDtls(1, lgCustID, lgBranchId)

            If dt.Rows.Count > 0 Then
                For Each drpl In dt.Rows
                    ' Every row is reset before it is computed, so a branch that sets nothing
                    ' leaves a limit of 0 and an overdue of 0 rather than the values read from the
                    ' database.
                    drpl.Item("Lmt") = 0
                    drpl.Item("OverDueAmt") = 0
                    drpl.Item("OverDueInst") = 0

                    ' GetLimitDetailsList returns a "^"-separated string, and only its first field
                    ' is used as the limit. An empty string leaves Lmt at 0, and Val turns a
                    ' non-numeric first field into 0.
                    utilStr = dLimitAccount.GetLimitDetailsList(drpl("AcNo"), lgBranchId, vrWorkingDate)

                    If utilStr <> "" Then
                        sAmt = Split(utilStr, "^")
                        If UBound(sAmt) >= 0 Then
                            drpl.Item("Lmt") = Val(sAmt(0))
                        End If
                    End If

                    ' For term-loan accounts the overdue is the shortfall of the clear balance
                    ' below the limit, with a null balance read as 0. For example, Lmt 50000 and
                    ' ClearBalance 42000 give OverDueAmt 8000, and a balance of 50000 or more
                    ' leaves it at 0. OverDueInst stays 0, and no loan record is read.
                    If drpl("BaseType") = BaseTypeEnum.TermLoanAc Then

                        If IIf(IsDBNull(drpl.Item("ClearBalance")), 0, drpl.Item("ClearBalance")) < (drpl.Item("Lmt")) Then
                            drpl.Item("OverDueAmt") = (drpl.Item("Lmt")) - IIf(IsDBNull(drpl.Item("ClearBalance")), 0, drpl.Item("ClearBalance"))
                        End If
                        GoTo ExisTLoan
                    Else
                        ' This jump-around means loanDetails is always assigned for the current
                        ' row before it is tested below.
                        loanDetails = dLoanDetails.GetRecord(drpl("AcNo"))
                    End If

                    ' An account with no loan record keeps the zeros set at the top of the loop.
                    If loanDetails.Rows.Count > 0 Then
                        ' GetBankNature is checked once or twice per row, so rows can take
                        ' different branches only if it changes between rows.
                        If GetBankNature() = BankNatureEnum.RegionalRuralBank OrElse GetBankNature() = BankNatureEnum.PrimaryAgriculturalCoOpBank Then
                            repObj = New ClsReport1
                            ' The account number is passed as both range bounds, so the
                            ' calculation covers this single account. The due and received
                            ' components, the overdue interest and the instalment counter are then
                            ' read back from the variables handed to the call.
                            repObj.Loan_OverDue_Calculation_Table(drpl("AcNo"), drpl("AcNo"), 0, 0, DueAmnt(0), RecAmnt(0), DueAmnt(2), RecAmnt(2), 0, dOverDueInt, dIntPerDay, iOverDueInterest, OwnInsDue, Nothing, 0, "", vrWorkingDate, 999, False)
                            ' Overdue interest counts on the received side, so it lowers
                            ' OverDueAmt.
                            RecAmnt(1) = dOverDueInt
                            ' This applies once all instalments have fallen due and the balance is
                            ' negative. The principal due is then rebuilt from the outstanding
                            ' balance. And, not AndAlso, means both tests always run, and Val of a
                            ' null field joined with "" gives 0. Example: ClearBalance -12000,
                            ' DueAmnt(2) 1500, RecAmnt(2) 500 and RecAmnt(0) 2000 give DueAmnt(0)
                            ' = 12000 - 1000 + 2000 = 13000.
                            If Val(loanDetails.Rows(0).Item("DueInstalment") & "") >= Val(loanDetails.Rows(0).Item("NumberOfInst") & "") And Val(drpl.Item("ClearBalance") & "") < 0 Then
                                DueAmnt(0) = (Math.Abs(drpl.Item("ClearBalance")) - (DueAmnt(2) - RecAmnt(2))) + RecAmnt(0)
                            End If
                            DueAmnt(2) = DueAmnt(2)
                            RecAmnt(2) = RecAmnt(2)
                            ' Continuing the example with overdue interest 300: 13000 + 0 + 1500 -
                            ' (2000 + 300 + 500) = 11700.
                            drpl.Item("OverDueAmt") = DueAmnt(0) + DueAmnt(1) + DueAmnt(2) - (RecAmnt(0) + RecAmnt(1) + RecAmnt(2))

                            ' The instalment count is whatever the calculation left in OwnInsDue.
                            drpl.Item("OverDueInst") = OwnInsDue
                            repObj = Nothing

                        Else

                            ' A null instalment count is taken as 0. A count above the Short
                            ' range raises an overflow, which reaches the caller through
                            ' LANVOVEXError.
                            If IsDBNull(loanDetails.Rows(0).Item("DueInstalment")) Then
                                vInst = 0
                            Else
                                vInst = loanDetails.Rows(0).Item("DueInstalment")
                            End If

                            If IsDBNull(loanDetails.Rows(0).Item("PaidInstalment")) Then
                                sInst = 0
                            Else
                                sInst = loanDetails.Rows(0).Item("PaidInstalment")
                            End If

                            ' Overdue instalments are due minus paid, only when due is larger, so
                            ' paid at or above due keeps the count at 0. For example, 7 due and 4
                            ' paid give 3.
                            If vInst > sInst Then
                                drpl.Item("OverDueInst") = (vInst - sInst)
                            End If
                            ' With no overdue instalment, the charges, interest and penal amounts
                            ' are not counted either, and the row is finished.
                            If drpl.Item("OverDueInst") = 0 Then
                                drpl.Item("OverDueAmt") = 0
                                GoTo ExisTLoan
                            End If


                            ' Line-of-credit accounts at commercial banks take the full
                            ' due-minus-received difference over principal, charges, interest and
                            ' penal, with GetDecimalValue converting each field.
                            If drpl("BaseType") = BaseTypeEnum.LineOfCredit AndAlso GetBankNature() = BankNatureEnum.CommercialBank Then

                                drpl.Item("OverDueAmt") =
                                  (GetDecimalValue(loanDetails.Rows(0).Item("DuePrinciple")) + GetDecimalValue(loanDetails.Rows(0).Item("DueCharges")) + GetDecimalValue(loanDetails.Rows(0).Item("DueInterest")) + GetDecimalValue(loanDetails.Rows(0).Item("DuePenal"))) -
                                (GetDecimalValue(loanDetails.Rows(0).Item("RecPrinciple")) + GetDecimalValue(loanDetails.Rows(0).Item("RecCharges")) + GetDecimalValue(loanDetails.Rows(0).Item("RecInterest")) + GetDecimalValue(loanDetails.Rows(0).Item("RecPenal")))
                            Else
                                ' Other accounts price the overdue instalments at InstalmentAmount
                                ' and add unpaid charges, interest and penal, with nulls read as
                                ' 0; received principal is not subtracted. Example: 3 instalments
                                ' of 1000, DueCharges 50, DueInterest 200, DuePenal 10, RecCharges
                                ' 20, RecPenal 0 and RecInterest 100 give 3000 + 260 - 120 = 3140.
                                drpl.Item("OverDueAmt") =
                                      (loanDetails.Rows(0).Item("InstalmentAmount") * drpl.Item("OverDueInst")) +
                                      IIf(IsDBNull(loanDetails.Rows(0).Item("DueCharges")), 0, loanDetails.Rows(0).Item("DueCharges")) +
                                      IIf(IsDBNull(loanDetails.Rows(0).Item("DueInterest")), 0, loanDetails.Rows(0).Item("DueInterest")) +
                                      IIf(IsDBNull(loanDetails.Rows(0).Item("DuePenal")), 0, loanDetails.Rows(0).Item("DuePenal")) -
                                      (IIf(IsDBNull(loanDetails.Rows(0).Item("RecCharges")), 0, loanDetails.Rows(0).Item("RecCharges")) +
                                       IIf(IsDBNull(loanDetails.Rows(0).Item("RecPenal")), 0, loanDetails.Rows(0).Item("RecPenal")) +
                                       IIf(IsDBNull(loanDetails.Rows(0).Item("RecInterest")), 0, loanDetails.Rows(0).Item("RecInterest")))
                            End If
                        End If
                    End If
ExisTLoan:
                    ' The copy is taken at the end of every row, so after the last row the caller
                    ' holds a table with every row computed.
                    sRtnOwnAcs = dt.Copy
                Next
            End If

            ' The joint pass repeats the group 1 rules row for row, with JtInsDue as the
            ' instalment counter and ExisTLoan1 as the exit point.
            dt = dCustomer.GetMembersLiabilityDtls(2, lgCustID, lgBranchId)
            If dt.Rows.Count > 0 Then
                For Each drpl In dt.Rows
                    drpl.Item("Lmt") = 0
                    drpl.Item("OverDueAmt") = 0
                    drpl.Item("OverDueInst") = 0

                    utilStr = dLimitAccount.GetLimitDetailsList(drpl("AcNo"), lgBranchId, vrWorkingDate)

                    If utilStr <> "" Then
                        sAmt = Split(utilStr, "^")
                        If UBound(sAmt) >= 0 Then
                            drpl.Item("Lmt") = Val(sAmt(0))
                        End If
                    End If

                    If drpl("BaseType") = BaseTypeEnum.TermLoanAc Then
                        If IIf(IsDBNull(drpl.Item("ClearBalance")), 0, drpl.Item("ClearBalance")) < (drpl.Item("Lmt")) Then
                            drpl.Item("OverDueAmt") = (drpl.Item("Lmt")) - IIf(IsDBNull(drpl.Item("ClearBalance")), 0, drpl.Item("ClearBalance"))
                        End If
                        GoTo ExisTLoan1
                    Else
                        loanDetails = dLoanDetails.GetRecord(drpl("AcNo"))
                    End If
                    If loanDetails.Rows.Count > 0 Then

                        If GetBankNature() = BankNatureEnum.RegionalRuralBank OrElse GetBankNature() = BankNatureEnum.PrimaryAgriculturalCoOpBank Then
                            repObj = New ClsReport1
                            ' DueAmnt and RecAmnt are not cleared between rows or passes, so their
                            ' values here are only those the call and the statements below leave
                            ' in them.
                            repObj.Loan_OverDue_Calculation_Table(drpl("AcNo"), drpl("AcNo"), 0, 0, DueAmnt(0), RecAmnt(0), DueAmnt(2), RecAmnt(2), 0, dOverDueInt, dIntPerDay, iOverDueInterest, JtInsDue, Nothing, 0, "", vrWorkingDate, 999, False)
                            RecAmnt(1) = dOverDueInt
                            If Val(loanDetails.Rows(0).Item("DueInstalment") & "") >= Val(loanDetails.Rows(0).Item("NumberOfInst") & "") And Val(drpl.Item("ClearBalance") & "") < 0 Then
                                DueAmnt(0) = (Math.Abs(drpl.Item("ClearBalance")) - (DueAmnt(2) - RecAmnt(2))) + RecAmnt(0)
                            End If
                            DueAmnt(2) = DueAmnt(2)
                            RecAmnt(2) = RecAmnt(2)
                            drpl.Item("OverDueAmt") = DueAmnt(0) + DueAmnt(1) + DueAmnt(2) - (RecAmnt(0) + RecAmnt(1) + RecAmnt(2))


                            ' The instalment count is whatever the calculation left in JtInsDue.
                            drpl.Item("OverDueInst") = JtInsDue
                            repObj = Nothing

                        Else

                            If IsDBNull(loanDetails.Rows(0).Item("DueInstalment")) Then
                                vInst = 0
                            Else
                                vInst = loanDetails.Rows(0).Item("DueInstalment")
                            End If

                            If IsDBNull(loanDetails.Rows(0).Item("PaidInstalment")) Then
                                sInst = 0
                            Else
                                sInst = loanDetails.Rows(0).Item("PaidInstalment")
                            End If

                            If vInst > sInst Then
                                drpl.Item("OverDueInst") = (vInst - sInst)
                            End If
                            If drpl.Item("OverDueInst") = 0 Then
                                drpl.Item("OverDueAmt") = 0
                                GoTo ExisTLoan1
                            End If


                            If drpl("BaseType") = BaseTypeEnum.LineOfCredit AndAlso GetBankNature() = BankNatureEnum.CommercialBank Then

                                drpl.Item("OverDueAmt") =
                                    (GetDecimalValue(loanDetails.Rows(0).Item("DuePrinciple")) + GetDecimalValue(loanDetails.Rows(0).Item("DueCharges")) + GetDecimalValue(loanDetails.Rows(0).Item("DueInterest")) + GetDecimalValue(loanDetails.Rows(0).Item("DuePenal"))) -
                                  (GetDecimalValue(loanDetails.Rows(0).Item("RecPrinciple")) + GetDecimalValue(loanDetails.Rows(0).Item("RecCharges")) + GetDecimalValue(loanDetails.Rows(0).Item("RecInterest")) + GetDecimalValue(loanDetails.Rows(0).Item("RecPenal")))
                            Else
                                drpl.Item("OverDueAmt") =
                                        (loanDetails.Rows(0).Item("InstalmentAmount") * drpl.Item("OverDueInst")) +
                                        IIf(IsDBNull(loanDetails.Rows(0).Item("DueCharges")), 0, loanDetails.Rows(0).Item("DueCharges")) +
                                        IIf(IsDBNull(loanDetails.Rows(0).Item("DueInterest")), 0, loanDetails.Rows(0).Item("DueInterest")) +
                                        IIf(IsDBNull(loanDetails.Rows(0).Item("DuePenal")), 0, loanDetails.Rows(0).Item("DuePenal")) -
                                        (IIf(IsDBNull(loanDetails.Rows(0).Item("RecCharges")), 0, loanDetails.Rows(0).Item("RecCharges")) +
                                         IIf(IsDBNull(loanDetails.Rows(0).Item("RecPenal")), 0, loanDetails.Rows(0).Item("RecPenal")) +
                                         IIf(IsDBNull(loanDetails.Rows(0).Item("RecInterest")), 0, loanDetails.Rows(0).Item("RecInterest")))
                            End If
                        End If
                    End If
ExisTLoan1:
                Next
                ' Unlike the own pass, this copy is taken once after the loop, with every row
                ' already updated.
                sRtnJtAcs = dt.Copy
            End If

            ' The surety pass applies the same rules again, with SuretyInsDue as the counter and
            ' ExisTLoan2 as the exit point.
            dt = dCustomer.GetMembersLiabilityDtls(3, lgCustID, lgBranchId)
            If dt.Rows.Count > 0 Then
                For Each drpl In dt.Rows

                    drpl.Item("Lmt") = 0
                    drpl.Item("OverDueAmt") = 0
                    drpl.Item("OverDueInst") = 0

                    utilStr = dLimitAccount.GetLimitDetailsList(drpl("AcNo"), lgBranchId, vrWorkingDate)
                    If utilStr <> "" Then
                        sAmt = Split(utilStr, "^")
                        If UBound(sAmt) >= 0 Then
                            drpl.Item("Lmt") = Val(sAmt(0))
                        End If
                    End If

                    If drpl("BaseType") = BaseTypeEnum.TermLoanAc Then
                        If IIf(IsDBNull(drpl.Item("ClearBalance")), 0, drpl.Item("ClearBalance")) < (drpl.Item("Lmt")) Then
                            drpl.Item("OverDueAmt") = (drpl.Item("Lmt")) - IIf(IsDBNull(drpl.Item("ClearBalance")), 0, drpl.Item("ClearBalance"))
                        End If
                        GoTo ExisTLoan2
                    Else
                        loanDetails = dLoanDetails.GetRecord(drpl("AcNo"))
                    End If
                    If loanDetails.Rows.Count > 0 Then

                        If GetBankNature() = BankNatureEnum.RegionalRuralBank OrElse GetBankNature() = BankNatureEnum.PrimaryAgriculturalCoOpBank Then
                            repObj = New ClsReport1
                            ' The surety accounts use the same single-account range and the same
                            ' shared variables as the other two passes.
                            repObj.Loan_OverDue_Calculation_Table(drpl("AcNo"), drpl("AcNo"), 0, 0, DueAmnt(0), RecAmnt(0), DueAmnt(2), RecAmnt(2), 0, dOverDueInt, dIntPerDay, iOverDueInterest, SuretyInsDue, Nothing, 0, "", vrWorkingDate, 999, False)
                            RecAmnt(1) = dOverDueInt
                            If Val(loanDetails.Rows(0).Item("DueInstalment") & "") >= Val(loanDetails.Rows(0).Item("NumberOfInst") & "") And Val(drpl.Item("ClearBalance") & "") < 0 Then
                                DueAmnt(0) = (Math.Abs(drpl.Item("ClearBalance")) - (DueAmnt(2) - RecAmnt(2))) + RecAmnt(0)
                            End If
                            DueAmnt(2) = DueAmnt(2)
                            RecAmnt(2) = RecAmnt(2)
                            drpl.Item("OverDueAmt") = DueAmnt(0) + DueAmnt(1) + DueAmnt(2) - (RecAmnt(0) + RecAmnt(1) + RecAmnt(2))


                            ' The instalment count is whatever the calculation left in
                            ' SuretyInsDue.
                            drpl.Item("OverDueInst") = SuretyInsDue
                            repObj = Nothing

                        Else
                            If IsDBNull(loanDetails.Rows(0).Item("DueInstalment")) Then
                                vInst = 0
                            Else
                                vInst = loanDetails.Rows(0).Item("DueInstalment")
                            End If

                            If IsDBNull(loanDetails.Rows(0).Item("PaidInstalment")) Then
                                sInst = 0
                            Else
                                sInst = loanDetails.Rows(0).Item("PaidInstalment")
                            End If

                            If vInst > sInst Then
                                drpl.Item("OverDueInst") = (vInst - sInst)
                            End If

                            ' The same zero-instalment exit as the other passes, so accounts with
                            ' nothing overdue keep an overdue of 0.
                            If drpl.Item("OverDueInst") = 0 Then
                                drpl.Item("OverDueAmt") = 0
                                GoTo ExisTLoan2
                            End If

                            If drpl("BaseType") = BaseTypeEnum.LineOfCredit AndAlso GetBankNature() = BankNatureEnum.CommercialBank Then

                                drpl.Item("OverDueAmt") =
                                    (GetDecimalValue(loanDetails.Rows(0).Item("DuePrinciple")) + GetDecimalValue(loanDetails.Rows(0).Item("DueCharges")) + GetDecimalValue(loanDetails.Rows(0).Item("DueInterest")) + GetDecimalValue(loanDetails.Rows(0).Item("DuePenal"))) -
                                (GetDecimalValue(loanDetails.Rows(0).Item("RecPrinciple")) + GetDecimalValue(loanDetails.Rows(0).Item("RecCharges")) + GetDecimalValue(loanDetails.Rows(0).Item("RecInterest")) + GetDecimalValue(loanDetails.Rows(0).Item("RecPenal")))
                            Else
                                drpl.Item("OverDueAmt") =
                                  (loanDetails.Rows(0).Item("InstalmentAmount") * drpl.Item("OverDueInst")) +
                                  IIf(IsDBNull(loanDetails.Rows(0).Item("DueCharges")), 0, loanDetails.Rows(0).Item("DueCharges")) +
                                  IIf(IsDBNull(loanDetails.Rows(0).Item("DueInterest")), 0, loanDetails.Rows(0).Item("DueInterest")) +
                                  IIf(IsDBNull(loanDetails.Rows(0).Item("DuePenal")), 0, loanDetails.Rows(0).Item("DuePenal")) -
                                  (IIf(IsDBNull(loanDetails.Rows(0).Item("RecCharges")), 0, loanDetails.Rows(0).Item("RecCharges")) +
                                  IIf(IsDBNull(loanDetails.Rows(0).Item("RecPenal")), 0, loanDetails.Rows(0).Item("RecPenal")) +
                                  IIf(IsDBNull(loanDetails.Rows(0).Item("RecInterest")), 0, loanDetails.Rows(0).Item("RecInterest")))
                            End If
                        End If
                    End If
ExisTLoan2:
                Next
                ' The surety table is copied once after all its rows are computed.
                sRtnSuretyAcs = dt.Copy
            End If
            GetMembersLiabilityDtls = Nothing
        Catch ex As Exception
            ' Any failure in the three passes is wrapped with the method name and gModuleName and
            ' rethrown, so a ByRef table already filled by an earlier pass stays set for the
            ' caller.
            Throw LANVOVEXError(ex, "GetMembersLiabilityDtls", gModuleName)
        Finally
            ' Releasing the references here runs whether the passes finished or threw.
            dt = Nothing
            dCustomer = Nothing
            dLimitAccount = Nothing
            dLoanDetails = Nothing
            repObj = Nothing
        End Try
    End Function

#End Region

End Class


#End Region
