' Builds a security-register report line from the rows of a security-register table. For each row
' it computes a combined balance (clear balance plus accumulated interest plus pending clearing)
' and loads that account's limit-account rows. It then writes limit, overdue, outstanding, excess
' and credit/debit fields into the first row of the caller's result table. Four Boolean flags and
' the running values last, dpamt and lim carry state from one row to the next, and all of them are
' reset when the account number changes. Any exception is wrapped by basGen.LANVOVEXError and
' rethrown.
Option Strict Off
Option Explicit On

Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' rsset is passed ByRef and only its first row is written, so the caller must supply at least
    ''' one row with every column named below; otherwise DataTable indexing throws and the Catch
    ''' block rethrows the error.
    ''' </summary>
    Private Function FillSecRegRs(ByVal rsSecurityReg As DataTable, ByRef rsset As DataTable) As Boolean
        Dim dtLimitAccount As DataTable
        dtLimitAccount = New DataTable
        Dim acno As Double
        Dim abal As Double, lim As Double
        Dim Mismatch As Object
        ' These flags mark first occurrences within an account: b gates the first credit diffout,
        ' c the single countCrDr, e the debit excess tracking, and G the first combined SumLimit.
        Dim b, c, e, G As Boolean
        Dim dpamt As Object
        ' CountCrDr is 1 for a debit (negative) combined balance and 2 for credit or zero, and it
        ' is emitted only once per account through flag c.
        Dim CountCrDr As Short
        ' last accumulates the dp amounts already matched against a debit balance, so that the
        ' absolute balance can be compared with the drawing power used so far.
        Dim last As Object
        Dim dp, overdrawndp, co_rec As Double
        Dim oddday As Object
        Dim sumdp As Double
        ' Mismatch is declared as Object so that it can start as a string and later hold a
        ' Boolean.
        Mismatch = ""
        Try
            FillSecRegRs = False
            dpamt = 0

            b = True
            G = True
            c = True
            e = True
            If rsSecurityReg.Rows.Count > 0 Then
                ' Worked example: a ClearBalance of -5000, AccumulatedInt of -200 and PendingClg
                ' of 1000 give an abal of -4200, a debit, so CountCrDr becomes 1.
                abal = rsSecurityReg.Rows(0)("CLearBalance") + rsSecurityReg.Rows(0)("AccumulatedInt") + rsSecurityReg.Rows(0)("PendingClg")
                acno = rsSecurityReg.Rows(0)("acno")
                ' These are the limit-account rows for the account, and their row count decides
                ' below whether a SecurityNature 0 record is written.
                dtLimitAccount = OpenDataTable(dbHelper.GetSelectQuery("limitaccount") & " where acno=" & acno, "", True)
                ' lim is only taken for SecurityNature 0; for any other nature it stays 0 until a
                ' later reset.
                If rsSecurityReg.Rows(0)("SecurityNature") = 0 Then
                    lim = rsSecurityReg.Rows(0)("Limit")
                End If
                If abal < 0 Then
                    CountCrDr = 1
                Else : CountCrDr = 2
                End If
                Dim record As DataRow
                last = 0
                oddday = 0
                For Each record In rsSecurityReg.Rows
                    abal = rsSecurityReg.Rows(0)("CLearBalance") + rsSecurityReg.Rows(0)("AccumulatedInt") + rsSecurityReg.Rows(0)("PendingClg")
                    If acno <> rsSecurityReg.Rows(0)("acno") Then
                        ' When the account changes, the limit rows are reloaded and every
                        ' per-account flag and running total is cleared before the record is
                        ' processed.
                        acno = rsSecurityReg.Rows(0)("acno")
                        dtLimitAccount = OpenDataTable(dbHelper.GetSelectQuery("limitaccount") & " where acno=" & record("acno"), "", True)
                        b = True
                        G = True
                        c = True
                        e = True
                        last = 0
                        dp = 0
                        oddday = 0
                        lim = 0
                        overdrawndp = 0
                        dpamt = 0
                        If abal < 0 Then
                            CountCrDr = 1
                        Else : CountCrDr = 2
                        End If
                        If rsSecurityReg.Rows(0)("SecurityNature") = 0 Then
                            lim = record("Limit")
                        End If
                    End If
                    With rsset
                        ' A record is written when its SecurityNature is nonzero, or when it is 0
                        ' and the account has exactly one limit-account row.
                        If (dtLimitAccount.Rows.Count = 1 And record("SecurityNature") = 0) Or record("SecurityNature") <> 0 Then
                            dtLimitAccount.Rows.Add()
                            .Rows(0)("acno") = record("acno")
                            .Rows(0)("Name") = record("Name")
                            .Rows(0)("SecurityNature") = record("SecurityNature")
                            .Rows(0)("Descr") = record("Descr")
                            .Rows(0)("rbal") = abal
                            .Rows(0)("AlphaCode") = record("AlphaCode")
                            .Rows(0)("dp") = record("dp")
                            .Rows(0)("LimitDate") = record("SanctionDate")
                            If record("SecurityNature") = 0 And dtLimitAccount.Rows.Count <> 1 Then
                                .Rows(0)("SumLimit") = lim
                            Else
                                ' For the first written record (G True) with a nonzero nature, lim
                                ' 50000 and Limit 20000 give a SumLimit of 70000, while a
                                ' single-row register gives 20000; after that, G is False and
                                ' SumLimit is just lim.
                                If G Then
                                    If record("SecurityNature") = 0 Then
                                        .Rows(0)("SumLimit") = lim
                                    Else
                                        If rsSecurityReg.Rows.Count = 1 And record("SecurityNature") <> 0 Then
                                            .Rows(0)("SumLimit") = record("Limit")
                                        Else
                                            .Rows(0)("SumLimit") = lim + record("Limit")
                                        End If
                                    End If
                                Else : .Rows(0)("SumLimit") = lim
                                End If
                            End If
                            ' The total due less the total recovered gives the overdue amount,
                            ' with DBNull counted as 0; for example, dues of 3000+500+0 and
                            ' recoveries of 1000+500+0 leave 2000.
                            sumdp = IIf(IsDBNull(record("DuePrinciple")), 0, record("DuePrinciple"))
                            sumdp = sumdp + IIf(IsDBNull(record("DueInterest")), 0, record("DueInterest"))
                            sumdp = sumdp + IIf(IsDBNull(record("DueCharges")), 0, record("DueCharges"))
                            co_rec = IIf(IsDBNull(record("RecPrinciple")), 0, record("RecPrinciple"))
                            co_rec = co_rec + IIf(IsDBNull(record("RecInterest")), 0, record("RecInterest"))
                            co_rec = co_rec + IIf(IsDBNull(record("RecCharges")), 0, record("RecCharges"))
                            overdrawndp = sumdp - co_rec
                            ' A negative result means recoveries exceeded dues, so the overdue
                            ' amount is clamped to 0.
                            If overdrawndp < 0 Then overdrawndp = 0
                            ' While instalments are due, the overdue amount cannot exceed the
                            ' absolute balance: with abal -1500, an overdue of 2000 is cut to
                            ' 1500.
                            If overdrawndp > 0 And record("DueInstalment") <> 0 Then
                                If overdrawndp > Math.Abs(abal) Then overdrawndp = Math.Abs(abal)
                            End If
                            ' Once the due instalments reach the total number of instalments, the
                            ' whole debit balance becomes overdue; for example, an abal of -4200
                            ' gives 4200.
                            If record("DueInstalment") >= record("NumberOfInst") Then
                                overdrawndp = abal * (-1)
                            End If
                            .Rows(0)("Limit") = record("Limit")
                            .Rows(0)("LimitRenewalDate") = record("LimitRenewalDate")
                            If record("BaseType") = 5 Then
                                .Rows(0)("overdrawndp") = overdrawndp
                            Else
                                If record("outdp") < 0 And Math.Abs(abal) < 0 Then
                                    .Rows(0)("overdrawndp") = record("outdp") - Math.Abs(abal)
                                ElseIf record("out") < 0 And Math.Abs(abal) < 0 Then
                                    .Rows(0)("overdrawndp") = record("out") - Math.Abs(abal)
                                End If
                            End If

                            ' The outstanding branches are tested in order and the first match
                            ' wins. With abal -4200: outdp 5000 gives 5000-4200>0, so 0;
                            ' otherwise, out 3000 gives 3000-4200<0, so 4200.
                            If record("BaseType") = 5 Then
                                .Rows(0)("outstanding") = 0
                            Else
                                If abal > 0 Then
                                    .Rows(0)("outstanding") = abal
                                ElseIf record("outdp") - Math.Abs(abal) > 0 And abal < 0 Then
                                    .Rows(0)("outstanding") = 0
                                ElseIf record("out") - Math.Abs(abal) < 0 And abal < 0 Then
                                    .Rows(0)("outstanding") = Math.Abs(abal)
                                ElseIf record("outdp") - Math.Abs(abal) < 0 And abal < 0 Then
                                    If IsDBNull(record("outdp")) Then
                                        .Rows(0)("outstanding") = Math.Abs(abal)
                                    Else : .Rows(0)("outstanding") = Math.Abs(abal) - record("outdp")
                                    End If

                                ElseIf abal - record("outdp") < 0 Then
                                    .Rows(0)("outstanding") = 0
                                End If
                            End If
                            .Rows(0)("Code") = record("Code")
                            .Rows(0)("limitno") = record("limitnumber")
                            .Rows(0)("BaseType") = record("BaseType")
                            .Rows(0)("installmentamount") = record("InstalmentAmount")
                            ' Overdue instalments equal the overdue amount divided by the
                            ' instalment amount (2000/500 = 4); the test on both being nonzero
                            ' avoids dividing by zero.
                            If overdrawndp <> 0 And record("InstalmentAmount") <> 0 Then
                                .Rows(0)("OverDueInstall") = overdrawndp / record("InstalmentAmount")
                            End If
                            .Rows(0)("SecBaseType") = record("SecBaseType")
                            .Rows(0)("secbasecode") = record("secbasecode")
                            .Rows(0)("CurrentDate") = record("WorkingDate")
                            ' For a debit with e still True: with dp 10000, abal -4200 and last 0,
                            ' 4200 < 10000, so diffout is -4200 and e turns False, and later
                            ' records of the account get zeros. With abal -15000, last grows to
                            ' 10000 and diffout is -10000.
                            If abal < 0 Then
                                If e Then
                                    If Math.Abs(abal) > last Then
                                        If Math.Abs(abal) < record("dp") And last = 0 Then
                                            .Rows(0)("diffexc") = 0
                                            .Rows(0)("diffout") = (abal)
                                            e = False
                                        Else
                                            last = last + record("dp")
                                            .Rows(0)("diffexc") = 0
                                            .Rows(0)("diffout") = 0 - record("dp")
                                        End If
                                    ElseIf Math.Abs(abal) < last Then
                                        last = last + record("dp")
                                        .Rows(0)("diffexc") = 0
                                        .Rows(0)("diffout") = (abal)
                                    ElseIf Math.Abs(abal) = last Then
                                        .Rows(0)("diffout") = 0
                                        .Rows(0)("diffexc") = 0
                                    Else : .Rows(0)("diffexc") = (abal)
                                    End If
                                Else
                                    .Rows(0)("diffexc") = 0
                                    .Rows(0)("diffout") = 0

                                End If
                            Else
                                ' For a credit balance, only the first written record of the
                                ' account carries the balance in diffout; diffexc is always 0
                                ' here.
                                If b Then
                                    .Rows(0)("diffout") = (abal)
                                    b = False
                                Else : .Rows(0)("diffout") = 0
                                End If
                                .Rows(0)("diffexc") = 0
                            End If
                            ' countCrDr is written for the first record of an account and as 0
                            ' afterwards, so summing the column counts each account once.
                            If c Then
                                .Rows(0)("countCrDr") = CountCrDr
                                c = False
                            Else : .Rows(0)("countCrDr") = 0
                            End If
                            ' dpamt counts the records written for the current account; the dpamt
                            ' = 1 and dpamt >= 2 tests below rely on it.
                            dpamt = dpamt + 1
                            If rsSecurityReg.Rows.Count <> 0 Then

                                ' From here, abal is taken from the current record rather than
                                ' from the first register row.
                                abal = record("CLearBalance") + record("AccumulatedInt") + record("PendingClg")
                                If e Then
                                    If rsSecurityReg.Rows.Count = 0 Then
                                        Mismatch = True
                                        If abal < 0 Then
                                            If Math.Abs(abal) > last Then
                                                .Rows(0)("diffexc") = 0 - (Math.Abs(abal) - last)
                                            ElseIf Math.Abs(abal) < last And dpamt = 1 Then
                                                .Rows(0)("diffexc") = 0
                                                .Rows(0)("diffout") = (abal)
                                            ElseIf Math.Abs(abal) < last And dpamt >= 2 Then
                                                .Rows(0)("diffexc") = 0
                                                .Rows(0)("diffout") = 0 - (Math.Abs(abal) - (last - record("dp")))
                                            Else : .Rows(0)("diffexc") = 0
                                            End If
                                        End If
                                    ElseIf acno <> record("acno") Then
                                        Mismatch = True
                                        If abal < 0 Then
                                            If Math.Abs(abal) > last Then
                                                .Rows(0)("diffexc") = 0 - (Math.Abs(abal) - last)
                                            ElseIf Math.Abs(abal) < last And dpamt = 1 Then
                                                .Rows(0)("diffexc") = 0
                                                .Rows(0)("diffout") = (abal)
                                            ElseIf Math.Abs(abal) < last And dpamt >= 2 Then
                                                .Rows(0)("diffexc") = 0
                                                .Rows(0)("diffout") = 0 - (Math.Abs(abal) - (last - record("dp")))
                                            Else : .Rows(0)("diffexc") = 0
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If Mismatch = True Then
                                Mismatch = False
                            End If
                            ' Clearing G after the first written record makes every later record
                            ' take SumLimit = lim.
                            G = False
                        End If
                    End With
                Next

            Else
                FillSecRegRs = False
            End If
            Exit Function
        Catch ex As Exception
            ' The error is wrapped with the module name and rethrown, so callers receive the
            ' wrapped exception rather than a False result.
            Throw basGen.LANVOVEXError(ex, "", g_modName, True)
        End Try

    End Function

End Class
