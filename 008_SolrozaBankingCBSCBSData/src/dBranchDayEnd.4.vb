' Builds a branch's day-end figures from the database. GetBusinessHourEODTotals reads credit-side
' and then debit-side totals through GetCrDrTotals. It writes voucher counts and amounts into a
' caller-supplied array and into ^ and | delimited strings. It then gets per-currency rows from
' dSupple and turns them into an opening, credit, debit and closing cash listing.
' GetBrCashAndDenomBalTotal runs one query, in the dialect chosen by DBType, comparing each
' currency's computed cash with the cashier or vault balance.
Imports Solroza.Banking.CBS.Enums

Partial Public Class dBranchDayEnd
    Inherits DataCommon

    ''' <summary>
    ''' All results come back through the ByRef parameters. myArr must be a two-dimensional array
    ''' indexable up to (6, 1). Each output string and each myArr slot is left as the caller passed
    ''' it when its source table has no rows.
    ''' </summary>
    Public Function GetBusinessHourEODTotals(ByRef strRtnCrTotals As String, ByRef strRtnDrTotals As String, ByRef strRtnCashTotals As String, ByRef myArr As Object, Optional ByVal lgBranchId As Object = Nothing, Optional ByRef FillTotals4HO As Object = Nothing) As Boolean
        Dim dtCrDr As DataTable = Nothing
        Dim dtD As DataTable = Nothing
        Try
            ' The result is set to True up front. Failures are rethrown through LANVOVEXError and are
            ' never returned as False.
            GetBusinessHourEODTotals = True

            ' Pass 1 fills the credit side: its sums go to myArr rows 0 to 2 and to
            ' strRtnCrTotals.
            If IsNothing(lgBranchId) Then
                dtCrDr = GetCrDrTotals(1, Nothing)
            Else
                dtCrDr = GetCrDrTotals(1, lgBranchId)
            End If

            Dim tCr, tOpCash, tCrTrfr As Decimal
            Dim tDr, tDrJv, tDrTrfr As Decimal
            Dim tCrTotal, tDrTotal, tOpening As Decimal
            Dim tCrV, tCrJvV, tTrfrV As Integer
            tCrV = 0 : tCrJvV = 0 : tTrfrV = 0
            tCr = 0 : tOpCash = 0 : tCrTrfr = 0

            If dtCrDr.Rows.Count > 0 Then
                Dim rDr As DataRow

                For Each rDr In dtCrDr.Rows
                    ' Concatenating with "" turns a DBNull cell into an empty string, and Val of
                    ' an empty string gives 0, so missing columns add nothing instead of throwing.
                    ' Fields ending in v are voucher counts and are summed as integers; the rest
                    ' are amounts summed as Decimal.
                    tCrV += Val(rDr("crdrcashv") & "")
                    tCrJvV += Val(rDr("crdrclrgv") & "")
                    tTrfrV += Val(rDr("crdrtrfrv") & "")

                    tCr += Val(rDr("crdrcash") & "")
                    tOpCash += Val(rDr("CrdrClrg") & "")
                    tCrTrfr += Val(rDr("crdrtrfr") & "")
                    ' Each row's totals are written back before GetStrings runs, so the serialised
                    ' string carries them. For example, counts of 3 cash, 1 clearing and 2
                    ' transfer give crdrtotalv 6.
                    rDr("crdrtotalv") = Val(rDr("crdrcashv") & "") + Val(rDr("crdrclrgv") & "") + Val(rDr("crdrtrfrv") & "")
                    rDr("crdrtotalamt") = Val(rDr("crdrcash") & "") + Val(rDr("CrdrClrg") & "") + Val(rDr("crdrtrfr") & "")
                Next

                ' Layout of myArr: the first index picks cash, clearing or transfer; column 0
                ' holds the voucher count and column 1 the amount.
                myArr(0, 0) = tCrV
                myArr(0, 1) = tCr
                myArr(1, 0) = tCrJvV
                myArr(1, 1) = tOpCash
                myArr(2, 0) = tTrfrV
                myArr(2, 1) = tCrTrfr

                tCrTotal = tCr + tOpCash + tCrTrfr
                strRtnCrTotals = GetStrings(dtCrDr, "^", "|")
            End If

            tCrTotal += tOpening
            ' The count accumulators are reused for the debit pass, so they must be zeroed here or
            ' debit counts would include the credit counts.
            tCrV = 0 : tCrJvV = 0 : tTrfrV = 0
            tDr = 0 : tDrJv = 0 : tDrTrfr = 0

            ' Pass 2 fills the debit side: myArr rows 3 to 5 with the same count/amount columns,
            ' and strRtnDrTotals.
            If IsNothing(lgBranchId) Then
                dtCrDr = GetCrDrTotals(2, Nothing)
            Else
                dtCrDr = GetCrDrTotals(2, lgBranchId)
            End If
            If dtCrDr.Rows.Count > 0 Then
                Dim rDr As DataRow

                For Each rDr In dtCrDr.Rows
                    tCrV += Val(rDr("crdrcashv") & "")
                    tCrJvV += Val(rDr("crdrclrgv") & "")
                    tTrfrV += Val(rDr("crdrtrfrv") & "")

                    tDr += Val(rDr("crdrcash") & "")
                    tDrJv += Val(rDr("CrdrClrg") & "")
                    tDrTrfr += Val(rDr("crdrtrfr") & "")
                    rDr("crdrtotalv") = Val(rDr("crdrcashv") & "") + Val(rDr("crdrclrgv") & "") + Val(rDr("crdrtrfrv") & "")
                    rDr("crdrtotalamt") = Val(rDr("crdrcash") & "") + Val(rDr("CrdrClrg") & "") + Val(rDr("crdrtrfr") & "")
                Next

                myArr(3, 0) = tCrV
                myArr(3, 1) = tDr
                myArr(4, 0) = tCrJvV
                myArr(4, 1) = tDrJv
                myArr(5, 0) = tTrfrV
                myArr(5, 1) = tDrTrfr
                myArr(6, 0) = tOpening

                tDrTotal = tDr + tDrJv + tDrTrfr
                strRtnDrTotals = GetStrings(dtCrDr, "^", "|")
            End If

            dtD = New DataTable
            Dim obj As New dSupple
            ' dtCrDr still holds the debit-pass table here. dtD is created first so the call has a
            ' table to fill with the per-currency rows read below.
            obj.GetAcTypeCurrencyWiseTotal(lgBranchId, dtCrDr, dtD)

            Dim mySQL As String
            mySQL = ""

            Dim i As Integer

            Dim rCash As DataRow

            If Not dtD Is Nothing Then
                If dtD.Rows.Count > 0 Then
                    i = 0
                    Dim iC As Integer = 0
                    Dim strCurr As String = ""
                    Dim tOpCashV As Decimal
                    Dim tCashCrV, tCashCrJvV, tCashTrfrV, tCashCrTotal As Decimal
                    Dim tCashDrV, tCashDrJvV, tCashDrTrfrV, tCashDrTotal As Decimal

                    ' The loop relies on dtD row order: within the running count iC, odd rows are
                    ' read as a currency's credit line and even rows as its debit line. Each
                    ' currency therefore needs a credit row followed by a debit row.
                    For Each rCash In dtD.Rows
                        i += 1 : iC += 1
                        ' When the currency changes, a header record "Curr^^^^^|" is emitted
                        ' before that currency's lines. Fields are separated by ^ and records by
                        ' |.
                        If strCurr <> rCash("Curr") & "" Then
                            mySQL = mySQL & rCash("Curr") & "^^^^^|"
                            i += 1
                        End If
                        If iC Mod 2 = 0 Then mySQL &= "|"
                        If iC Mod 2 = 1 Then
                            mySQL &= "^Opening Cash"
                            ' The stored opening cash is negated for display. An OpCash of -5000
                            ' prints as 5000.00 and is kept in tOpCashV for the closing line.
                            mySQL &= "^" & (Val(rCash("OpCash") & "") * -1).ToString("0.00") & "^^^"
                            tOpCashV = Val(rCash("OpCash") & "") * -1

                            i += 1
                            mySQL &= "|"
                            mySQL &= "^Credit Total"
                            mySQL &= "^" & Val(rCash("crdrcash") & "").ToString("0.00")
                            mySQL &= "^" & Val(rCash("CrdrClrg") & "").ToString("0.00")
                            mySQL &= "^" & Val(rCash("crdrtrfr") & "").ToString("0.00")
                            tCashCrV = Val(rCash("crdrcash") & "")
                            tCashCrJvV = Val(rCash("CrdrClrg") & "")
                            tCashTrfrV = Val(rCash("crdrtrfr") & "")
                            tCashCrTotal = Val(rCash("crdrcash") & "") + Val(rCash("CrdrClrg") & "") + Val(rCash("crdrtrfr") & "")
                            ' After the total, the record carries the cash, clearing and transfer
                            ' voucher counts, giving the same field order as the debit record.
                            mySQL &= "^" & tCashCrTotal.ToString("0.00") & "^" & Val(rCash("crdrcashCount") & "") & "^" & Val(rCash("CrdrClrgCount") & "") & "^" & Val(rCash("crdrtrfrCount") & "")
                        Else
                            mySQL &= "^Debit Total"
                            mySQL &= "^" & Val(rCash("crdrcash") & "").ToString("0.00")
                            mySQL &= "^" & Val(rCash("CrdrClrg") & "").ToString("0.00")
                            mySQL &= "^" & Val(rCash("crdrtrfr") & "").ToString("0.00")
                            tCashDrV = Val(rCash("crdrcash") & "")
                            tCashDrJvV = Val(rCash("CrdrClrg") & "")
                            tCashDrTrfrV = Val(rCash("crdrtrfr") & "")
                            tCashDrTotal = Val(rCash("crdrcash") & "") + Val(rCash("CrdrClrg") & "") + Val(rCash("crdrtrfr") & "")
                            mySQL &= "^" & tCashDrTotal.ToString("0.00") & "^" & Val(rCash("crdrcashCount") & "") & "^" & Val(rCash("CrdrClrgCount") & "") & "^" & Val(rCash("crdrtrfrCount") & "")

                            'this pattern continues for Clrg CB and Trfr CB
                            i += 1
                            mySQL &= "|"
                            mySQL &= "^Closing Cash"
                            ' Closing cash is opening plus cash credits minus cash debits. An
                            ' opening of 5000, credits of 1200 and debits of 700 print 5500.00.
                            mySQL &= "^" & (tOpCashV + tCashCrV - tCashDrV).ToString("0.00")
                            ' The clearing, transfer and overall differences are written only when
                            ' non-zero; otherwise an empty field keeps the column positions
                            ' aligned.
                            If CDec(tCashCrJvV - tCashDrJvV) <> 0 Then mySQL &= "^" & (tCashCrJvV - tCashDrJvV).ToString("0.00") Else mySQL &= "^"
                            If CDec(tCashTrfrV - tCashDrTrfrV) <> 0 Then mySQL &= "^" & (tCashTrfrV - tCashDrTrfrV).ToString("0.00") Else mySQL &= "^"
                            If CDec(tCashCrTotal - tCashDrTotal) <> 0 Then mySQL &= "^" & (tCashCrTotal - tCashDrTotal).ToString("0.00") Else mySQL &= "^"
                            mySQL &= "|"
                        End If

                        strCurr = CStr(rCash("Curr"))
                    Next

                    ' An odd final count means the last currency had a credit row but no debit
                    ' row. A zero debit record is appended and the closing line is built with the
                    ' debit values reset to 0.
                    If iC Mod 2 = 1 Then
                        i += 1
                        mySQL &= "|"
                        mySQL &= "^Debit Total^0^0^0^0"

                        'this pattern continues for Clrg CB and Trfr CB
                        tCashDrV = 0 : tCashDrJvV = 0 : tCashDrTrfrV = 0 : tCashDrTotal = 0
                        i += 1
                        mySQL &= "|"
                        mySQL &= "^Closing Cash"
                        mySQL &= "^" & (tOpCashV + tCashCrV - tCashDrV).ToString("0.00")
                        If CDec(tCashCrJvV - tCashDrJvV) <> 0 Then mySQL &= "^" & (tCashCrJvV - tCashDrJvV).ToString("0.00") Else mySQL &= "^"
                        If CDec(tCashTrfrV - tCashDrTrfrV) <> 0 Then mySQL &= "^" & (tCashTrfrV - tCashDrTrfrV).ToString("0.00") Else mySQL &= "^"
                        If CDec(tCashCrTotal - tCashDrTotal) <> 0 Then mySQL &= "^" & (tCashCrTotal - tCashDrTotal).ToString("0.00") Else mySQL &= "^"
                    End If
                End If
                ' strRtnCashTotals keeps the caller's value when nothing was built.
                If mySQL <> "" Then strRtnCashTotals = mySQL
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBusinessHourEODTotals", gModuleName, True)
        Finally
            ' Both tables are disposed here whether the method succeeded or threw.
            If Not dtCrDr Is Nothing Then
                dtCrDr.Dispose()
                dtCrDr = Nothing
            End If
            If Not dtD Is Nothing Then
                dtD.Dispose()
                dtD = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns one row per currency, giving opening cash, authorised cash credits (CrDr = 1) and
    ''' debits (CrDr = 4) for the branch, the computed cash balance, the denomination balance and
    ''' their difference. Only currencies whose difference is non-zero are returned. Opening cash is
    ''' the negated opening balance in branchglpl of the GL account linked to account type code 1
    ''' for that currency.
    ''' </summary>
    Public Function GetBrCashAndDenomBalTotal(ByVal pBranchCode As Integer, ByVal shVaultMaintanance As Short) As DataTable
        Try
            Dim mySQL As String
            Dim cashier As String
            ' The fragment ends in "and" or "where" so that the currency and branch conditions
            ' appended after it complete the clause. With vault maintenance the denomination
            ' balance comes from VaultBalances joined to VaultMaster, otherwise from the cashier
            ' table. Either way it is the sum of opening plus credit minus debit.
            If shVaultMaintanance = 1 Then
                cashier = " VaultBalances, VaultMaster where VaultBalances.VaultCode = VaultMaster.code and "
            Else
                cashier = " cashier where "
            End If
            ' The Oracle text uses nvl and compares currency codes through UPPER, so the match
            ' ignores case. The other text uses isnull, alias=expression column syntax and plain
            ' equality. Both compute the same columns and filter. For example, opening 10000,
            ' credits 2000 and debits 500 give CashBalance 11500; against a DenoBalance of 11000
            ' the diff is 500 and the row is returned.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mySQL = "select ab.Curr, ab.OpCash, ab.crcash, ab.drcash, ab.OpCash+ab.crcash-ab.drcash as CashBalance," _
                        & "ab.cashierbal as DenoBalance, ab.OpCash + ab.crcash-ab.drcash - ab.cashierbal as diff " _
                        & "from (select c.code as curr, " _
                        & "nvl((select nvl(a1.openingbalance,0) from branchglpl a1 " & vbTab & "where a1.branchcode=" & pBranchCode & " " _
                        & "and a1.acno=(select glaccountnumber from accounttype a2 " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab _
                        & "where a2.code=1 and UPPER(a2.currencycode)=UPPER(c.code))),0) * -1 opcash, " _
                        & "(select nvl(sum(d.amount),0) as amount from dailytransactions d,accounts a " & vbTab & "Where d.vouchertype<>1038 and d.AcNo = a.AcNo " _
                        & "And d.AcType = a.AcType And d.CrDr = 1 " & vbTab & "And d.Authorised = 1 And d.Status = 0 and d.branchcode=" & pBranchCode & " " _
                        & "and d.type>0 and d.type<26 " & vbTab & "and nvl(d.fritransindicator,0)<1 and UPPER(a.currencycode)=UPPER(c.code)) crcash, " _
                        & "nvl((select sum((nvl(openingbalance, 0) + nvl(credit, 0) - nvl(debit, 0))) " & vbTab _
                        & "From " & cashier & " UPPER(currencycode)=UPPER(c.code) " _
                        & "and BranchCode=" & pBranchCode & "),0) cashierbal, " _
                        & "(select nvl(sum(d.amount),0) as amount from dailytransactions d,accounts a " & vbTab & "Where d.vouchertype<>1038 and d.AcNo = a.AcNo " _
                        & "And d.AcType = a.AcType And d.CrDr = 4 " & vbTab & "And d.Authorised = 1 And d.Status = 0 and d.branchcode=" & pBranchCode & " " _
                        & "and d.type>0 and d.type<26 " & vbTab & "and nvl(d.fritransindicator,0)<1 and UPPER(a.currencycode)=UPPER(c.code)) drcash from currency c) ab " _
                        & "where ab.OpCash + ab.crcash-ab.drcash - ab.cashierbal <> 0 " _
                        & "Order by ab.Curr"
            Else
                mySQL = "select ab.Curr, ab.OpCash, ab.crcash, ab.drcash, ab.OpCash+ab.crcash-ab.drcash as CashBalance, " _
                        & "ab.cashierbal as DenoBalance, ab.OpCash + ab.crcash-ab.drcash - ab.cashierbal as diff " _
                        & "from (select c.code as curr, " _
                        & "opcash=isnull((select isnull(a1.openingbalance,0) from branchglpl a1 " & vbTab _
                        & "where a1.branchcode=" & pBranchCode & " " _
                        & "and a1.acno=(select glaccountnumber from accounttype a2 " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab _
                        & "where a2.code=1 and a2.currencycode=c.code)),0) * -1, " _
                        & "crcash=(select isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a " & vbTab _
                        & "Where d.vouchertype<>1038 and d.AcNo = a.AcNo " _
                        & "And d.AcType = a.AcType And d.CrDr = 1 " & vbTab _
                        & "And d.Authorised = 1 And d.Status = 0 and d.branchcode=" & pBranchCode & " " _
                        & "and d.type>0 and d.type<26 " & vbTab _
                        & "and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code ), " _
                        & "cashierbal=isnull((select sum((isnull(openingbalance, 0) + isnull(credit, 0) - isnull(debit, 0))) " & vbTab _
                        & "From " & cashier & " currencycode=c.code " _
                        & "and BranchCode=" & pBranchCode & "),0), " _
                        & "drcash=(select isnull(sum(d.amount),0) as amount from dailytransactions d,accounts a " & vbTab _
                        & "Where d.vouchertype<>1038 and d.AcNo = a.AcNo " _
                        & "And d.AcType = a.AcType And d.CrDr = 4 " & vbTab _
                        & "And d.Authorised = 1 And d.Status = 0 and d.branchcode=" & pBranchCode & " " _
                        & "and d.type>0 and d.type<26 " & vbTab _
                        & "and isnull(d.fritransindicator,0)<1 and a.currencycode=c.code " _
                        & ") " _
                        & "from currency c) ab " _
                        & "where ab.OpCash + ab.crcash-ab.drcash - ab.cashierbal <> 0 " _
                        & "Order by ab.Curr"
            End If
            ' A currency whose balances agree produces no row, so a table with no rows means every
            ' currency matched.
            Return OpenDataTable(mySQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBusinessHourEODTotals", gModuleName, True)
        Finally
        End Try
    End Function

End Class
