''' <summary>
''' Posting of cashier vouchers with their daily leg (rest of dCashierTransactions).
''' </summary>
Partial Public Class dCashierTransactions

    ''' <summary>
    ''' Posts a cash voucher: the daily leg through dDailytransactions.Proc_InsertTrans_SP, then,
    ''' in one database transaction, the cashier voucher (its Auto goes back in CashierAuto), the
    ''' teller's drawer and the CashierAuto of the daily leg. Returns False with ErrorStr set when
    ''' the daily leg is refused.
    ''' </summary>
    Public Function Proc_InsertTrans_SP(ByRef pobjDB As dTransactions) As Boolean
        Try
            Return PostCashierVoucher(pobjDB)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Proc_InsertTrans_SP", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Posts a teller-to-teller transfer leg in the same way as Proc_InsertTrans_SP; IsReversed
    ''' is stored on the cashier voucher.
    ''' </summary>
    Public Function Proc_TellerToTellerTrf_SP(ByRef pobjDB As dTransactions) As Boolean
        Try
            Return PostCashierVoucher(pobjDB)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Proc_TellerToTellerTrf_SP", gModuleName, True)
        End Try
    End Function

    Private Function PostCashierVoucher(ByRef pobjDB As dTransactions) As Boolean
        Dim cn As Common.DbConnection = Nothing
        Dim trn As Common.DbTransaction = Nothing
        Dim iAuto As Integer
        pobjDB.CashierAuto = 0
        If Not New dDailytransactions().Proc_InsertTrans_SP(pobjDB) Then Return False
        Try
            cn = cnOpenSP()
            trn = cn.BeginTransaction
            With pobjDB
                iAuto = GetNextCashierAuto(.BranchCode, .TrnDate, cn, trn)
                Dim sDen() As String = {"C10000", "C5000", "C2000", "C1000", "C500", "C200", "C100", "C50", "C25", "C20", "C10", "C5", "C2", "C1", "Coins", "C250", "Coin1", "Coin2", "Coin5", "Coin10"}
                Dim oDen() As Object = {.C10000, .C5000, .C2000, .C1000, .C500, .C200, .C100, .C50, .C25, .C20, .C10, .C5, .C2, .C1, .Coins, .C250, .Coin1, .Coin2, .Coin5, .Coin10}
                Dim sNames As New List(Of String)(New String() {"Auto", "TrnDate", "BranchCode", "Acno", "DepositNumber", "CashierNumber", "CashierID", "TokenID", "Amount", "C99", "OptionId", _
                    "Status", "Authorised", "EntryNode", "ToCashierNo", "RecdByCashier", "CurrencyCode", "CurrencyRate", "CurrencyAmount", "IsReversed", "DailyAuto", "ScrollID"})
                Dim oValues As New List(Of Object)(New Object() {iAuto, .TrnDate, .BranchCode, .Acno, .DepositNumber, .CashierNumber, .CashierID, (.TokenID & "").Trim(), .Amount, .C99, .OptionID, _
                    .Status, .Authorised, .EntryNode, .ToCashierNo, .RecdByCashier, .CurrencyCode, .CurrencyRate, .CurrencyAmount, .IsReversed, .dlyAuto, .dlyScrollID})
                sNames.AddRange(sDen)
                oValues.AddRange(oDen)
                ExecParam("insert into " & TableName & " (" & String.Join(",", sNames.ToArray()) & ") values (@" & String.Join(",@", sNames.ToArray()) & ")", _
                          sNames.ToArray(), oValues.ToArray(), cn, trn)
                ' The drawer: a receipt (CrDr 1, options 5, 6, 14) adds notes and amount, a payment
                ' (CrDr 4, options 8, 15) takes them out; any other voucher leaves it as it is.
                Dim iX As Integer = CashierDrawerSign(.CrDr, .OptionID)
                If iX <> 0 Then
                    Dim sNull As String = GetIsNullForSQL()
                    Dim sParams As New List(Of String)(sDen)
                    sParams.AddRange(New String() {"Credit", "Debit", "Receipt", "Payment"})
                    Dim sSet As New System.Text.StringBuilder
                    For Each s As String In sParams
                        sSet.Append(s & "=" & sNull & "(" & s & ",0)+@" & s & ",")
                    Next
                    sSet.Append("ClosingBalance=" & sNull & "(ClosingBalance,0)+@Credit-@Debit")
                    Dim oSigned As New List(Of Object)
                    For Each o As Object In oDen
                        oSigned.Add(o * iX)
                    Next
                    oSigned.AddRange(New Object() {If(iX > 0, .Amount, 0D), If(iX < 0, .Amount, 0D), If(iX > 0, 1, 0), If(iX < 0, 1, 0)})
                    sParams.AddRange(New String() {"Code", "BranchCode", "CurrencyCode"})
                    oSigned.AddRange(New Object() {CInt(.CashierNumber), .BranchCode, .CurrencyCode})
                    ExecParam("update Cashier set " & sSet.ToString() & " where Code=@Code and BranchCode=@BranchCode and CurrencyCode=@CurrencyCode", _
                              sParams.ToArray(), oSigned.ToArray(), cn, trn)
                End If
                ExecParam("update DailyTransactions set CashierAuto=@CashierAuto where Auto=@Auto and TrnDate=@TrnDate and BranchCode=@BranchCode", _
                          New String() {"CashierAuto", "Auto", "TrnDate", "BranchCode"}, New Object() {iAuto, .dlyAuto, .dlyTrnDate, .dlyBranchCode}, cn, trn)
            End With
            trn.Commit()
            pobjDB.CashierAuto = iAuto
            Return True
        Catch
            If trn IsNot Nothing Then trn.Rollback()
            Throw
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Function

End Class
