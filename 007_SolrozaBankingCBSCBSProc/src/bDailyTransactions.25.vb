' Moves money into one account by debiting a ranked list of source accounts and crediting the
' total to it, plus any sweep charge. getFundsForVchPassing decides how much each source account
' can give and returns the plan in vFromAcnos as "AcNo,amount|" pairs.
' GenerateFundsSweepingVouchers reads that string and posts the vouchers by setting the inherited
' voucher properties and calling InsertUpdateRecord once per leg. Because those properties are
' shared, each leg keeps the settings of the last leg unless it overwrites them.
Imports Solroza.Banking.CBS.Common
Imports Solroza.Banking.CBS.Enums

Partial Public Class bDailyTransactions
    Inherits BusinessCommon

#Region "Funds Sweeping"
    ''' <summary>
    ''' Returns True only once the amounts chosen cover the request plus charges. It appends to
    ''' vFromAcnos without clearing it, so callers pass an empty string. If the rows run out first,
    ''' it falls off the end and returns False, but entries already appended stay in vFromAcnos.
    ''' </summary>
    Private Function getFundsForVchPassing(ByVal dblAcNo As Double, ByVal lgBranchId As Integer, ByVal crHowMuchMoney As Decimal, ByVal vTrnDate As Object, ByRef vFromAcnos As String) As Boolean
        'This function gets the a/c for funds transfer which are to be debited

        Dim dFs As New CBSData.dFundsSweeping
        Dim dt As New DataTable
        Dim dR As DataRow

        Dim lgProcessed As Decimal  'To keep track of amount processed in transfer
        Dim lgProcessing As Decimal  'Amount to be transferred from single AC
        Dim TransferChgs As Decimal
        Dim lgTempTransferChgs As Double
        Dim TotalLimitInQue As Decimal    'To keep track of total a/c balance as transfer chgs are deducted
        Dim ClrBal As Decimal    'Clear balance in CR a/c
        Dim DrSi As Decimal  'Tot shadow dr in destination a/c
        Dim DestMinBal As Decimal   'Mim balance in transfer a/c
        Dim InMultipleOf As Decimal      'Transfer in multiples. It checks here whether to transfer X multiple

        Try
            dFs = New CBSData.dFundsSweeping
            ' Rows are taken in the order the data layer returns them, so that order decides which
            ' accounts are drained first.
            dt = dFs.GetValidListForTrf(CLng(dblAcNo), vTrnDate)

            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                Return False
            End If

            ' Charges are added to the target, so the sources must also fund the fee that
            ' GenerateFundsSweepingVouchers later debits from the credit account.
            TransferChgs = getFundsSweepChgs(dblAcNo, lgBranchId, vTrnDate, crHowMuchMoney, lgTempTransferChgs)
            If TransferChgs > 0 Then
                crHowMuchMoney = crHowMuchMoney + TransferChgs
            End If

            For Each dR In dt.Rows
                ClrBal = IIf(IsDBNull(dR("ClearBalance")), 0, dR("ClearBalance"))
                DrSi = IIf(IsDBNull(dR("ShadowDr")), 0, dR("ShadowDr"))
                DestMinBal = IIf(IsDBNull(dR("DestMinBal")), 0, dR("DestMinBal"))

                ' Spendable amount is the clear balance less pending debits and the required
                ' minimum, e.g. 5000 - (700 + 1000) = 3300.
                TotalLimitInQue = ClrBal - (DrSi + DestMinBal)

                If IsDBNull(dR("InMultipleOf")) Then
                    InMultipleOf = 0
                Else
                    InMultipleOf = dR("InMultipleOf")
                End If

                ' Both branches give the amount still needed, since subtracting a zero processed
                ' total changes nothing.
                lgProcessing = IIf(lgProcessed = 0, crHowMuchMoney, crHowMuchMoney - lgProcessed)
                If InMultipleOf > 0 Then
                    Dim AmtRem As Decimal    'This store the amount greater than min transfer X
                    ' Rounds the need up to the next multiple, e.g. need 1060 in multiples of 500:
                    ' 1060 Mod 500 = 60, so 1060 - 60 + 500 = 1500. A need already on a multiple
                    ' is left alone.
                    AmtRem = lgProcessing Mod InMultipleOf 'This extract the amount from total bal which is greater than X 
                    If AmtRem > 0 Then
                        lgProcessing = ((lgProcessing - AmtRem) + InMultipleOf)
                    End If
                End If

                ' An account that cannot cover the whole rounded need is skipped entirely and
                ' never partly drained.
                If TotalLimitInQue < lgProcessing Then
                    'do nothing
                Else
                    ' The per-account cap applies here, e.g. need 1500 with a cap of 1000 takes
                    ' 1000 and leaves 60 of a 1060 target for later rows.
                    If lgProcessing >= dR("MaxAmtForTrf") Then
                        TotalLimitInQue = dR("MaxAmtForTrf")
                    Else
                        TotalLimitInQue = lgProcessing
                    End If

                    ' The trailing "|" leaves an empty last piece when the string is split, which
                    ' the voucher loop skips.
                    vFromAcnos = vFromAcnos & dR("AcNo") & "," & TotalLimitInQue & "|"
                    lgProcessed = lgProcessed + TotalLimitInQue
                    ' The total can pass the target because of the rounding to multiples, so the
                    ' check uses >= and not equality.
                    If lgProcessed >= crHowMuchMoney Then
                        Return True
                    End If
                End If

            Next

            dFs = Nothing
            dt = Nothing


        Catch ex As Exception
            Throw LANVOVEXError(ex, "getFundsForVchPassing", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Posts one debit per source pair, one credit of their sum to dblCrAcno, then an optional
    ''' charge debit and a matching credit to the charge account. It returns True only after all of
    ''' these succeed. It returns False on any failed insert, and also when no pair has both a
    ''' positive account and a positive amount.
    ''' </summary>
    Private Function GenerateFundsSweepingVouchers(ByVal dblCrAcno As Long, ByVal lgOpr As Integer, ByVal lgEntryNode As Integer, _
                                         ByVal lgBranchCode As Integer, ByVal vTrnDate As Object, ByVal vrFundsTrfThruAcs As String) As Boolean
        Dim dblDrAcno As Double

        Dim varTemp As Object
        Dim i As Short
        Dim k As Integer
        Dim TakeAllFromAcs As Object ' E.g is 101,5000|103,1000|104,2000
        Dim lgTakeFromAcill As Decimal
        Dim lgTotTakeFromAcs As Decimal

        Dim vNarration As String = ""
        Dim lgTempTransferChgs As Double
        Dim lgFundSweepChgs As Decimal

        Try
            TakeAllFromAcs = Split(vrFundsTrfThruAcs, "|")
            ' ScrollID is reset so the first successful insert supplies the batch number captured
            ' in k.
            ScrollID = 0

            ' Stops one short of UBound to skip the empty piece after the final "|".
            For i = 0 To UBound(TakeAllFromAcs) - 1
                varTemp = Split(TakeAllFromAcs(i), ",")
                ' Val gives 0 for text it cannot read, so such pairs fail the positive check below
                ' and are skipped.
                dblDrAcno = Val(varTemp(0))
                lgTakeFromAcill = CDec(Val(varTemp(1)))

                If dblDrAcno > 0 And lgTakeFromAcill > 0 Then
                    AcNo = dblDrAcno
                    Amount = lgTakeFromAcill
                    CrDr = EnumClass.TransactionNatureEnum.DrLocalAcs
                    BranchCode = lgBranchCode
                    TrnDate = vTrnDate
                    TrnType = EnumClass.TransactionTypeEnum.Other
                    Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0368"), dblCrAcno, lgTakeFromAcill)
                    TrnProcessType = EnumClass.TransProcessEnum.CBSGenerated
                    SystemGenerated = EnumClass.SystemGeneratedEnum.SystemGenerated
                    VoucherType = EnumClass.VoucherTypesEnum.TransferVoucher
                    VoucherTakenFrom = EnumClass.ModuleTypesEnum.FundsSweeping
                    OperatorID = lgOpr
                    Supervisor = lgOpr
                    EntryNode = lgEntryNode

                    lgTotTakeFromAcs = lgTotTakeFromAcs + lgTakeFromAcill

                    vNarration = vNarration & dblDrAcno & ","

                    ' A failed debit stops the run at once, but debits already inserted in this
                    ' loop are not reversed here.
                    If InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) = False Then
                        GenerateFundsSweepingVouchers = False
                        RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0369"))  'In funds sweeping module
                        Exit Function
                    Else
                        ' k keeps only the first scroll number so the final message reports the
                        ' batch start.
                        If k = 0 Then k = ScrollID
                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0370"), dblDrAcno, lgTakeFromAcill, TrnAuto))
                    End If
                    ' TrnDate is cleared after each debit and set again before the next insert
                    ' that needs it.
                    TrnDate = 0
                End If
            Next

            ' The credit leg reuses TrnType, VoucherType, operator and the other properties left
            ' by the last debit, resetting only those assigned here.
            If lgTotTakeFromAcs > 0 Then
                AcNo = dblCrAcno
                TrnDate = vTrnDate
                CrDr = EnumClass.TransactionNatureEnum.CrLocalAcs
                Amount = lgTotTakeFromAcs
                TrnProcessType = EnumClass.TransProcessEnum.CBSGenerated
                ' Left caps the narration of debited accounts at 100 characters, so a long list is
                ' cut short.
                Particulars = Left(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0371"), vNarration), 100)

                If InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) = False Then
                    GenerateFundsSweepingVouchers = False
                    RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0372"))
                    Exit Function
                Else
                    RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0373"), dblCrAcno, lgTotTakeFromAcs, TrnAuto))
                End If

                ' TrnAuto is cleared so the next insert does not reuse the credit voucher's
                ' number.
                TrnAuto = 0

                'Fund sweep charges deduction
                lgFundSweepChgs = getFundsSweepChgs(dblCrAcno, lgBranchCode, vTrnDate, lgTotTakeFromAcs, lgTempTransferChgs)
                ' The charge is computed again on the amount actually swept. The ByRef value is
                ' used below as the account that receives the charge, so both must be positive
                ' before either leg is posted.
                If lgFundSweepChgs > 0 And lgTempTransferChgs > 0 Then
                    AcNo = dblCrAcno
                    Amount = lgFundSweepChgs
                    CrDr = EnumClass.TransactionNatureEnum.DrLocalAcs
                    TrnType = EnumClass.TransactionTypeEnum.Other
                    Particulars = GetBusinessMessage(BusinessResource.TransResource, "Trn0374")
                    TrnProcessType = EnumClass.TransProcessEnum.CBSGenerated
                    If InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0375"), lgFundSweepChgs, TrnAuto))

                        ' The charge account number comes back as a Double from getFundsSweepChgs
                        ' and is assigned to AcNo for the matching credit.
                        AcNo = lgTempTransferChgs
                        CrDr = EnumClass.TransactionNatureEnum.CrLocalAcs
                        Amount = lgFundSweepChgs
                        Particulars = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0376"), dblCrAcno, TrnAuto)
                        TrnAuto = 0
                        TrnProcessType = EnumClass.TransProcessEnum.CBSGenerated
                        If InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert) Then
                            RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0376"), lgFundSweepChgs, TrnAuto))
                        Else
                            GenerateFundsSweepingVouchers = False
                            RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0378"))
                            Exit Function
                        End If
                    Else
                        GenerateFundsSweepingVouchers = False
                        RaiseEvent NotifyEventMsg(GetBusinessMessage(BusinessResource.TransResource, "Trn0379"))
                        Exit Function
                    End If
                End If

                ' Reports the first scroll number of the batch; reaching here is the only path
                ' that returns True.
                RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0359"), k))
                GenerateFundsSweepingVouchers = True
                Exit Function
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateFundsSweepingVouchers", g_modName)
        End Try

    End Function
#End Region

End Class
